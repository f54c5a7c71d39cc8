' Finds the polygons that meet each end of the member SHSA and returns them as side-tagged
' connection records. A first pass over ShasID polygons matches an end node to a column's top
' node, or places it on the vertical line of a column spanning more than one floor. A second pass,
' run only if an end is still unmatched, matches end nodes to bottom nodes instead. A third pass
' tests SharID polygons by clipping SHSA's end boxes against their boxes, with an
' endpoint-distance fallback. The method reads FileFormat.GirderGroupHatch and overwrites the
' shared FileFormat.ColumnCoreHatch as it goes.
Imports CoordTool
Imports System.Math
Imports SCLib4

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' Returns columns (LineID 3002) and pipes (LineID 3102) touching each end of member SHSA. n is
    ''' the member's own index, which is skipped. CCH is searched from index 1 by GroupId matching
    ''' HaiRec.
    ''' </summary>
    Friend Shared Function FindAdjacentPolygonConnects(ByVal n As Integer, ByVal SHSA As FileFormat.Polygon3DArrayxStructure, ByVal GGU() As FileFormat.GGGHAIxStructure _
                                             , ByVal CCH() As FileFormat.CCCHAIxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
        ' Index 0 of Connects is an empty placeholder and real records are appended from index 1,
        ' so a result whose UBound is 0 means no connections were found.
        Dim Connects() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(0) {}
        Dim SX, SY, SZ, EX, EY, EZ As Double

        ' These zero-sized arrays are only placeholders; GetShariBoxCoordinate and the ReDim-style
        ' reallocations below replace them before any element is read.
        Dim C3DShariX9(,) As Double = New Double(0, 0) {}
        Dim C3DShariY9(,) As Double = New Double(0, 0) {}
        Dim C3DShariZ9(,) As Double = New Double(0, 0) {}

        Dim TMPP9X() As Double = New Double(0) {}
        Dim TMPP9Y() As Double = New Double(0) {}
        Dim TMPP9Z() As Double = New Double(0) {}
        Dim TMPP9KX() As Double = New Double(0) {}
        Dim TMPP9KY() As Double = New Double(0) {}
        Dim TMPP9KZ() As Double = New Double(0) {}

        ' Start (S) and end (E) points of SHSA, used for the nearest-box search and for the
        ' bounding-box tests against other polygons.
        SX = SHSA.SinSx
        SY = SHSA.SinSy
        SZ = SHSA.SinSz
        EX = SHSA.SinEx
        EY = SHSA.SinEy
        EZ = SHSA.SinEz

        ' Fills one row per box with eight corner columns (1 to 8), which the loops below read
        ' from index 1.
        Call GetShariBoxCoordinate(GGU, SHSA, C3DShariX9, C3DShariY9, C3DShariZ9)

        Dim SHSY As Integer
        Dim SHEY As Integer
        Dim SCHSA() As Integer
        Dim ECHSA() As Integer

        ' Node ids come from the shared FileFormat.GirderGroupHatch, not from SHSA, so the result
        ' depends on what that field holds when this method is called.
        Dim SNODEID As Integer = FileFormat.GirderGroupHatch.SNodeID
        Dim ENODEID As Integer = FileFormat.GirderGroupHatch.ENodeID
        ' Redirects a node to its group node when the group id is a valid index: with SNODEID 12,
        ' PolyNodes(12).Node.GroupID 5 and UBound 40, SNODEID becomes 5; a group id of 0 or 41
        ' leaves it at 12.
        If 0 < Poly3D.PolyNodes(SNODEID).Node.GroupID And Poly3D.PolyNodes(SNODEID).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
            SNODEID = Poly3D.PolyNodes(SNODEID).Node.GroupID
        End If
        If 0 < Poly3D.PolyNodes(ENODEID).Node.GroupID And Poly3D.PolyNodes(ENODEID).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
            ENODEID = Poly3D.PolyNodes(ENODEID).Node.GroupID
        End If

        ' Nine slots, with index 0 unused, hold corners 1 to 8 of the box chosen for each end:
        ' TMPP9 for the start and TMPP9K for the end.
        TMPP9X = New Double(8) {}
        TMPP9Y = New Double(8) {}
        TMPP9Z = New Double(8) {}
        TMPP9KX = New Double(8) {}
        TMPP9KY = New Double(8) {}
        TMPP9KZ = New Double(8) {}

        Dim MidX, MidY, MidZ As Double
        Dim dist As Double
        Dim dist0 As Double = Double.MaxValue
        Dim dist1 As Double = Double.MaxValue
        ' For each box, the midpoint of corners 3 and 4 is compared with the start point and the
        ' midpoint of corners 7 and 8 with the end point. The nearest row wins, and the strict
        ' comparison keeps the earlier row on ties. With no rows, the TMPP arrays stay all zero.
        For i As Integer = 1 To UBound(C3DShariX9, 1)
            MidX = (C3DShariX9(i, 3) + C3DShariX9(i, 4)) / 2
            MidY = (C3DShariY9(i, 3) + C3DShariY9(i, 4)) / 2
            MidZ = (C3DShariZ9(i, 3) + C3DShariZ9(i, 4)) / 2
            dist = CoordTool.PointPointDist3D(SX, SY, SZ, MidX, MidY, MidZ)
            If dist0 > dist Then
                dist0 = dist
                For j As Integer = 1 To 8
                    TMPP9X(j) = C3DShariX9(i, j)
                    TMPP9Y(j) = C3DShariY9(i, j)
                    TMPP9Z(j) = C3DShariZ9(i, j)
                Next
            End If
            MidX = (C3DShariX9(i, 7) + C3DShariX9(i, 8)) / 2
            MidY = (C3DShariY9(i, 7) + C3DShariY9(i, 8)) / 2
            MidZ = (C3DShariZ9(i, 7) + C3DShariZ9(i, 8)) / 2
            dist = CoordTool.PointPointDist3D(EX, EY, EZ, MidX, MidY, MidZ)
            If dist1 > dist Then
                dist1 = dist
                For j As Integer = 1 To 8
                    TMPP9KX(j) = C3DShariX9(i, j)
                    TMPP9KY(j) = C3DShariY9(i, j)
                    TMPP9KZ(j) = C3DShariZ9(i, j)
                Next
            End If
        Next
        Call CoordTool.PointPointDegree(SX, SY, EX, EY)

        Dim NextHNO As Integer
        Dim PrevHNO As Integer
        ' SHSY and SHEY hold the matched ShasID polygon index for the start and end. They stay 0
        ' when no match is found.
        SHSY = 0
        SHEY = 0
        ' SCHSA and ECHSA also leave index 0 as a dummy 0. Since KNO is at least 1, the Contains
        ' checks below never hit that slot.
        SCHSA = New Integer(0) {}
        ECHSA = New Integer(0) {}
        ' SCCH maps a polygon index to its CCH index for reuse in the second pass. An entry stays
        ' 0 when no CCH GroupId matched.
        Dim SCCH(Poly3D.PolygonCount) As Integer
        ' Each flag is set once. After that the end is no longer tested, so the lowest-index
        ' matching polygon wins for that end.
        Dim SJOINT As Boolean = False
        Dim EJOINT As Boolean = False
        ' Integer copies of both end nodes' coordinates, compared exactly with a column's top node
        ' X and Y in the spanning test.
        Dim X0 As Integer = Poly3D.PolyNodes(SNODEID).X
        Dim Y0 As Integer = Poly3D.PolyNodes(SNODEID).Y
        Dim Z0 As Integer = Poly3D.PolyNodes(SNODEID).Z
        Dim X1 As Integer = Poly3D.PolyNodes(ENODEID).X
        Dim Y1 As Integer = Poly3D.PolyNodes(ENODEID).Y
        Dim Z1 As Integer = Poly3D.PolyNodes(ENODEID).Z
        ' First pass: every polygon other than SHSA itself, but only ShasID polygons, can produce
        ' a match.
        For hno As Integer = 1 To Poly3D.PolygonCount
            If hno <> n Then

                Select Case Poly3D.AllData.PolygonArray(hno).LineID
                    Case CadLineID.ShasID
                        ' Both of SHSA's floors must lie within the polygon's floor range. For a
                        ' polygon on floors 2 to 5, SHSA on floors 3 to 4 passes, while SHSA on
                        ' floors 1 to 4 is skipped by this first check.
                        If Poly3D.AllData.PolygonArray(hno).FloorFrom > SHSA.FloorFrom Or SHSA.FloorFrom > Poly3D.AllData.PolygonArray(hno).FloorTo Then
                            Continue For
                        End If
                        If Poly3D.AllData.PolygonArray(hno).FloorFrom > SHSA.FloorTo Or SHSA.FloorTo > Poly3D.AllData.PolygonArray(hno).FloorTo Then
                            Continue For
                        End If
                        For i As Integer = 1 To UBound(CCH)
                            If CCH(i).GroupId = Poly3D.AllData.PolygonArray(hno).HaiRec Then
                                ' Writes to the shared FileFormat.ColumnCoreHatch field. The node
                                ' ids read just below come from it, and after the method returns
                                ' it holds the last column loaded.
                                FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(CCH(i))
                                SCCH(hno) = i
                                Exit For
                            End If
                        Next i
                        ' A polygon with no matching CCH record is skipped here and again in the
                        ' second pass, which relies on the same SCCH entry.
                        If SCCH(hno) = 0 Then
                            Continue For
                        End If

                        ' Top node (TNodeID) and bottom node (BNodeID) of the column, each
                        ' redirected to its group node by the same rule used for the member's end
                        ' nodes.
                        PrevHNO = FileFormat.ColumnCoreHatch.TNodeID
                        NextHNO = FileFormat.ColumnCoreHatch.BNodeID
                        If 0 < Poly3D.PolyNodes(PrevHNO).Node.GroupID And Poly3D.PolyNodes(PrevHNO).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
                            PrevHNO = Poly3D.PolyNodes(PrevHNO).Node.GroupID
                        End If
                        If 0 < Poly3D.PolyNodes(NextHNO).Node.GroupID And Poly3D.PolyNodes(NextHNO).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
                            NextHNO = Poly3D.PolyNodes(NextHNO).Node.GroupID
                        End If

                        If SJOINT = False Then
                            ' The start matches directly when its node is the column's top node.
                            If SNODEID = PrevHNO Then
                                SJOINT = True
                                SHSY = hno
                            ElseIf Abs(Poly3D.AllData.PolygonArray(hno).FloorTo - Poly3D.AllData.PolygonArray(hno).FloorFrom) > 1 Then
                                Dim BZ As Integer = Poly3D.PolyNodes(NextHNO).Z
                                Dim TX As Integer = Poly3D.PolyNodes(PrevHNO).X
                                Dim TY As Integer = Poly3D.PolyNodes(PrevHNO).Y
                                Dim TZ As Integer = Poly3D.PolyNodes(PrevHNO).Z

                                If X0 = TX And Y0 = TY And Z0 >= BZ And Z0 <= TZ Then
                                    SJOINT = True
                                    SHSY = hno
                                End If
                            End If
                        End If
                        If EJOINT = False Then
                            ' When both ends resolve to the same node, the direct top-node match
                            ' is refused for the end, so only the spanning test can assign that
                            ' column to it.
                            If SNODEID <> ENODEID And ENODEID = PrevHNO Then
                                EJOINT = True
                                SHEY = hno
                            ElseIf Abs(Poly3D.AllData.PolygonArray(hno).FloorTo - Poly3D.AllData.PolygonArray(hno).FloorFrom) > 1 Then
                                Dim BZ As Integer = Poly3D.PolyNodes(NextHNO).Z
                                Dim TX As Integer = Poly3D.PolyNodes(PrevHNO).X
                                Dim TY As Integer = Poly3D.PolyNodes(PrevHNO).Y
                                Dim TZ As Integer = Poly3D.PolyNodes(PrevHNO).Z

                                If X1 = TX And Y1 = TY And Z1 >= BZ And Z1 <= TZ Then
                                    EJOINT = True
                                    SHEY = hno
                                End If
                            End If
                        End If
                End Select
                ' Stopping early is sound for the second pass: it runs only when this loop did not
                ' stop early, so SCCH has been filled for every polygon it will read.
                If SJOINT And EJOINT Then Exit For
            End If
        Next
        ' Second pass: keeps any end already matched and tries the remaining end against column
        ' bottom nodes, reusing the CCH indexes cached in SCCH.
        If SJOINT = False Or EJOINT = False Then
            For hno As Integer = 1 To Poly3D.PolygonCount
                If hno <> n Then

                    Select Case Poly3D.AllData.PolygonArray(hno).LineID
                        Case CadLineID.ShasID

                            If Poly3D.AllData.PolygonArray(hno).FloorFrom > SHSA.FloorFrom Or SHSA.FloorFrom > Poly3D.AllData.PolygonArray(hno).FloorTo Then
                                Continue For
                            End If
                            If Poly3D.AllData.PolygonArray(hno).FloorFrom > SHSA.FloorTo Or SHSA.FloorTo > Poly3D.AllData.PolygonArray(hno).FloorTo Then
                                Continue For
                            End If
                            If SCCH(hno) = 0 Then
                                Continue For
                            End If
                            ' Reloads the shared field for this column, because after the first
                            ' pass it holds whichever column was loaded last.
                            FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(CCH(SCCH(hno)))
                            PrevHNO = FileFormat.ColumnCoreHatch.TNodeID
                            NextHNO = FileFormat.ColumnCoreHatch.BNodeID
                            If 0 < Poly3D.PolyNodes(PrevHNO).Node.GroupID And Poly3D.PolyNodes(PrevHNO).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
                                PrevHNO = Poly3D.PolyNodes(PrevHNO).Node.GroupID
                            End If
                            If 0 < Poly3D.PolyNodes(NextHNO).Node.GroupID And Poly3D.PolyNodes(NextHNO).Node.GroupID <= UBound(Poly3D.PolyNodes) Then
                                NextHNO = Poly3D.PolyNodes(NextHNO).Node.GroupID
                            End If

                            If SJOINT = False Then
                                ' Only an exact bottom-node match counts here; the spanning-column
                                ' test is not repeated in this pass.
                                If SNODEID = NextHNO Then
                                    SJOINT = True
                                    SHSY = hno
                                End If
                            End If
                            If EJOINT = False Then
                                If SNODEID <> ENODEID And ENODEID = NextHNO Then
                                    EJOINT = True
                                    SHEY = hno
                                End If
                            End If

                    End Select
                    If SJOINT And EJOINT Then Exit For
                End If
            Next

        End If

        Dim KX1, KY1, KZ1, KL1, KX2, KY2, KZ2, KL2 As Double
        Dim KX3, KY3, KZ3, KL3, KX4, KY4, KZ4, KL4 As Double
        Dim HKX1, HKY1, HKZ1 As Double
        Dim CenX, CenY, CenZ As Double
        Dim CX_L, CY_L, CZ_L, CHA_L As Double
        Dim CX_R, CY_R, CZ_R, CHA_R As Double
        ' SHIN9 and EHIN9 name the two corners of one edge of SHSA's end box. They run from corner
        ' K9 to K9 + 4, linking the start face (1 to 4) to the end face (5 to 8).
        Dim SHIN9_L, EHIN9_L As Integer
        Dim SHIN9_R, EHIN9_R As Integer
        Dim RegionX() As Double
        Dim RegionY() As Double
        ' Third pass: SharID polygons whose floor range contains either of SHSA's floors are
        ' tested against each end separately.
        For KNO As Integer = 1 To Poly3D.PolygonCount
            If KNO <> n Then
                Dim GLF As Boolean = False
                Dim GRF As Boolean = False
                Select Case Poly3D.AllData.PolygonArray(KNO).LineID
                    Case CadLineID.SharID
                        ' Unlike the ShasID filter, one shared floor is enough. For a polygon on
                        ' floors 2 to 3, SHSA on floors 3 to 6 passes.
                        If Not ((Poly3D.AllData.PolygonArray(KNO).FloorFrom <= SHSA.FloorFrom And SHSA.FloorFrom <= Poly3D.AllData.PolygonArray(KNO).FloorTo) Or
                                (Poly3D.AllData.PolygonArray(KNO).FloorFrom <= SHSA.FloorTo And SHSA.FloorTo <= Poly3D.AllData.PolygonArray(KNO).FloorTo)) Then
                            Continue For
                        End If
                        Dim X9(,) As Double = New Double(0, 0) {}
                        Dim Y9(,) As Double = New Double(0, 0) {}
                        Dim Z9(,) As Double = New Double(0, 0) {}
                        Dim LeftBBOXHON9_X() As Double = New Double(0) {}
                        Dim LeftBBOXHON9_Y() As Double = New Double(0) {}
                        Dim LeftBBOXHON9_Z() As Double = New Double(0) {}
                        Dim RightBBOXHON9_X() As Double = New Double(0) {}
                        Dim RightBBOXHON9_Y() As Double = New Double(0) {}
                        Dim RightBBOXHON9_Z() As Double = New Double(0) {}
                        Dim LeftBoNineXY As CoordTool.BoundingBox3D = New CoordTool.BoundingBox3D()
                        Dim HINTOK9_L As Boolean = False
                        Dim HINTOK9_R As Boolean = False

                        Dim KPSX As Double = Poly3D.AllData.PolygonArray(KNO).SinSx
                        Dim KPSY As Double = Poly3D.AllData.PolygonArray(KNO).SinSy
                        Dim KPSZ As Double = Poly3D.AllData.PolygonArray(KNO).SinSz
                        Dim KPEX As Double = Poly3D.AllData.PolygonArray(KNO).SinEx
                        Dim KPEY As Double = Poly3D.AllData.PolygonArray(KNO).SinEy
                        Dim KPEZ As Double = Poly3D.AllData.PolygonArray(KNO).SinEz

                        ' Box rows for the candidate polygon, laid out with the same eight corners
                        ' as SHSA's boxes.
                        Call GetShariBoxCoordinate(GGU, Poly3D.AllData.PolygonArray(KNO), X9, Y9, Z9)

                        LeftBBOXHON9_X = New Double(8) {}
                        LeftBBOXHON9_Y = New Double(8) {}
                        LeftBBOXHON9_Z = New Double(8) {}
                        RightBBOXHON9_X = New Double(8) {}
                        RightBBOXHON9_Y = New Double(8) {}
                        RightBBOXHON9_Z = New Double(8) {}
                        ' dist0 and dist1 are reused from the SHSA search, so they are reset
                        ' before choosing the candidate's boxes nearest its own start and end.
                        dist0 = Double.MaxValue
                        dist1 = Double.MaxValue
                        For i As Integer = 1 To UBound(X9, 1)
                            MidX = (X9(i, 3) + X9(i, 4)) / 2
                            MidY = (Y9(i, 3) + Y9(i, 4)) / 2
                            MidZ = (Z9(i, 3) + Z9(i, 4)) / 2
                            dist = CoordTool.PointPointDist3D(KPSX, KPSY, KPSZ, MidX, MidY, MidZ)
                            If dist0 > dist Then
                                dist0 = dist
                                For j As Integer = 1 To 8
                                    LeftBBOXHON9_X(j) = X9(i, j)
                                    LeftBBOXHON9_Y(j) = Y9(i, j)
                                    LeftBBOXHON9_Z(j) = Z9(i, j)
                                Next
                            End If
                            MidX = (X9(i, 7) + X9(i, 8)) / 2
                            MidY = (Y9(i, 7) + Y9(i, 8)) / 2
                            MidZ = (Z9(i, 7) + Z9(i, 8)) / 2
                            dist = CoordTool.PointPointDist3D(KPEX, KPEY, KPEZ, MidX, MidY, MidZ)
                            If dist1 > dist Then
                                dist1 = dist
                                For j As Integer = 1 To 8
                                    RightBBOXHON9_X(j) = X9(i, j)
                                    RightBBOXHON9_Y(j) = Y9(i, j)
                                    RightBBOXHON9_Z(j) = Z9(i, j)
                                Next
                            End If
                        Next

                        ' A rough envelope of the candidate: start-box corners 1 to 4, end-box
                        ' corners 5 to 8 and both endpoints, each added through MinMax3D with
                        ' Tolerance.
                        LeftBoNineXY = New CoordTool.BoundingBox3D()
                        For z As Integer = 1 To 4
                            CoordTool.MinMax3D(New CoordTool.Point3D(LeftBBOXHON9_X(z), LeftBBOXHON9_Y(z), LeftBBOXHON9_Z(z)), Tolerance, LeftBoNineXY)
                        Next
                        For z As Integer = 5 To 8
                            CoordTool.MinMax3D(New CoordTool.Point3D(RightBBOXHON9_X(z), RightBBOXHON9_Y(z), RightBBOXHON9_Z(z)), Tolerance, LeftBoNineXY)
                        Next
                        CoordTool.MinMax3D(New CoordTool.Point3D(KPSX, KPSY, KPSZ), Tolerance, LeftBoNineXY)
                        CoordTool.MinMax3D(New CoordTool.Point3D(KPEX, KPEY, KPEZ), Tolerance, LeftBoNineXY)

                        ' GLF is set when SHSA's start floor lies in the candidate's floors and
                        ' either the start point or one of start-box corners 1 to 4 falls inside
                        ' the envelope in plan. Z is not compared.
                        If Poly3D.AllData.PolygonArray(KNO).FloorFrom <= SHSA.FloorFrom And SHSA.FloorFrom <= Poly3D.AllData.PolygonArray(KNO).FloorTo Then
                            If LeftBoNineXY.Xmin <= SX And SX <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= SY And SY <= LeftBoNineXY.Ymax Then
                                GLF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9X(1) And TMPP9X(1) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9Y(1) And TMPP9Y(1) <= LeftBoNineXY.Ymax Then
                                GLF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9X(2) And TMPP9X(2) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9Y(2) And TMPP9Y(2) <= LeftBoNineXY.Ymax Then
                                GLF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9X(3) And TMPP9X(3) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9Y(3) And TMPP9Y(3) <= LeftBoNineXY.Ymax Then
                                GLF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9X(4) And TMPP9X(4) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9Y(4) And TMPP9Y(4) <= LeftBoNineXY.Ymax Then
                                GLF = True
                            End If
                        End If

                        ' GRF applies the same plan test to the end point and end-box corners 5 to
                        ' 8, gated on SHSA's end floor.
                        If Poly3D.AllData.PolygonArray(KNO).FloorFrom <= SHSA.FloorTo And SHSA.FloorTo <= Poly3D.AllData.PolygonArray(KNO).FloorTo Then
                            If LeftBoNineXY.Xmin <= EX And EX <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= EY And EY <= LeftBoNineXY.Ymax Then
                                GRF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9KX(5) And TMPP9KX(5) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9KY(5) And TMPP9KY(5) <= LeftBoNineXY.Ymax Then
                                GRF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9KX(6) And TMPP9KX(6) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9KY(6) And TMPP9KY(6) <= LeftBoNineXY.Ymax Then
                                GRF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9KX(7) And TMPP9KX(7) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9KY(7) And TMPP9KY(7) <= LeftBoNineXY.Ymax Then
                                GRF = True
                            ElseIf LeftBoNineXY.Xmin <= TMPP9KX(8) And TMPP9KX(8) <= LeftBoNineXY.Xmax And LeftBoNineXY.Ymin <= TMPP9KY(8) And TMPP9KY(8) <= LeftBoNineXY.Ymax Then
                                GRF = True
                            End If
                        End If

                        If GLF = True Or GRF = True Then
                            ' Only candidates whose envelope caught an end reach this loop. Each
                            ' of the four edges is tried against every box row Q of the candidate
                            ' until every flagged end is resolved.
                            For K9 As Integer = 1 To 4
                                SHIN9_L = K9
                                EHIN9_L = K9 + 4
                                EHIN9_R = K9 + 4
                                SHIN9_R = K9
                                For Q As Integer = 1 To UBound(X9, 1)
                                    ' The plan region is the quadrilateral of corners 3, 4, 8 and
                                    ' 7 of box Q, used for the in-region tests below.
                                    ReDim RegionX(4)
                                    ReDim RegionY(4)
                                    RegionX(1) = X9(Q, 3)
                                    RegionY(1) = Y9(Q, 3)
                                    RegionX(2) = X9(Q, 4)
                                    RegionY(2) = Y9(Q, 4)
                                    RegionX(3) = X9(Q, 8)
                                    RegionY(3) = Y9(Q, 8)
                                    RegionX(4) = X9(Q, 7)
                                    RegionY(4) = Y9(Q, 7)
                                    ' Newell plane coefficients for four faces of box Q. Planes 1
                                    ' and 2, through corners 1, 4, 8 and 2, 6, 7, are the ones an
                                    ' edge is clipped against. Planes 3 and 4, through 1, 5, 6 and
                                    ' 3, 7, 8, bound the accepted side.
                                    CoordTool.CalcMartinNewell(X9(Q, 1), Y9(Q, 1), Z9(Q, 1), X9(Q, 4), Y9(Q, 4), Z9(Q, 4), X9(Q, 8), Y9(Q, 8), Z9(Q, 8), KX1, KY1, KZ1, KL1)
                                    CoordTool.CalcMartinNewell(X9(Q, 2), Y9(Q, 2), Z9(Q, 2), X9(Q, 6), Y9(Q, 6), Z9(Q, 6), X9(Q, 7), Y9(Q, 7), Z9(Q, 7), KX2, KY2, KZ2, KL2)
                                    CoordTool.CalcMartinNewell(X9(Q, 1), Y9(Q, 1), Z9(Q, 1), X9(Q, 5), Y9(Q, 5), Z9(Q, 5), X9(Q, 6), Y9(Q, 6), Z9(Q, 6), KX3, KY3, KZ3, KL3)
                                    CoordTool.CalcMartinNewell(X9(Q, 3), Y9(Q, 3), Z9(Q, 3), X9(Q, 7), Y9(Q, 7), Z9(Q, 7), X9(Q, 8), Y9(Q, 8), Z9(Q, 8), KX4, KY4, KZ4, KL4)

                                    ' Centroid of box Q, used to detect a side plane that passes
                                    ' through the box's centre.
                                    CenX = (X9(Q, 1) + X9(Q, 2) + X9(Q, 3) + X9(Q, 4) + X9(Q, 5) + X9(Q, 6) + X9(Q, 7) + X9(Q, 8)) / 8
                                    CenY = (Y9(Q, 1) + Y9(Q, 2) + Y9(Q, 3) + Y9(Q, 4) + Y9(Q, 5) + Y9(Q, 6) + Y9(Q, 7) + Y9(Q, 8)) / 8
                                    CenZ = (Z9(Q, 1) + Z9(Q, 2) + Z9(Q, 3) + Z9(Q, 4) + Z9(Q, 5) + Z9(Q, 6) + Z9(Q, 7) + Z9(Q, 8)) / 8
                                    ' A side plane within 0.00001 of the centroid cannot separate
                                    ' the box's inside from its outside, so plane 3 is rebuilt
                                    ' from corners 1, 2, 6 and plane 4 from 3, 4, 8.
                                    If CoordTool.PlanePointDist(KX3, KY3, KZ3, KL3, CenX, CenY, CenZ) < 0.00001 Then
                                        CoordTool.CalcMartinNewell(X9(Q, 1), Y9(Q, 1), Z9(Q, 1), X9(Q, 2), Y9(Q, 2), Z9(Q, 2), X9(Q, 6), Y9(Q, 6), Z9(Q, 6), KX3, KY3, KZ3, KL3)
                                    End If
                                    If CoordTool.PlanePointDist(KX4, KY4, KZ4, KL4, CenX, CenY, CenZ) < 0.00001 Then
                                        CoordTool.CalcMartinNewell(X9(Q, 3), Y9(Q, 3), Z9(Q, 3), X9(Q, 4), Y9(Q, 4), Z9(Q, 4), X9(Q, 8), Y9(Q, 8), Z9(Q, 8), KX4, KY4, KZ4, KL4)
                                    End If
                                    If GLF = True And HINTOK9_L = False Then
                                        For k9_2 As Integer = 1 To 2
                                            Select Case k9_2
                                                Case 1
                                                    CX_L = KX1
                                                    CY_L = KY1
                                                    CZ_L = KZ1
                                                    CHA_L = KL1
                                                Case 2
                                                    CX_L = KX2
                                                    CY_L = KY2
                                                    CZ_L = KZ2
                                                    CHA_L = KL2

                                            End Select
                                            ' The start edge runs from corner SHIN9_L to corner
                                            ' EHIN9_L of SHSA's start box. A return of -1 from
                                            ' CalcCrossLinePlane is treated as no crossing.
                                            If CoordTool.CalcCrossLinePlane(TMPP9X(SHIN9_L), TMPP9Y(SHIN9_L), TMPP9Z(SHIN9_L), TMPP9X(EHIN9_L),
                                                            TMPP9Y(EHIN9_L), TMPP9Z(EHIN9_L), CX_L, CY_L, CZ_L, CHA_L, HKX1, HKY1, HKZ1) <> -1 Then
                                                Dim Dist3 As Double = CoordTool.PlanePointDist(KX3, KY3, KZ3, KL3, HKX1, HKY1, HKZ1)
                                                Dim Dist4 As Double = CoordTool.PlanePointDist(KX4, KY4, KZ4, KL4, HKX1, HKY1, HKZ1)
                                                ' A crossing counts only on the non-negative side of
                                                ' both side planes, allowing 0.00001 of slack, and
                                                ' inside the plan quadrilateral. AndAlso skips the
                                                ' region test when a distance check fails.
                                                If Dist3 >= -0.00001 And Dist4 >= -0.00001 AndAlso CoordTool.CalcPointIntoRegion(RegionX, RegionY, HKX1, HKY1, True) Then
                                                    Dim KOK As Boolean = False
                                                    ' The crossing is also accepted when it lies within
                                                    ' Tolerance of the edge's first corner, or when that
                                                    ' corner itself sits inside the plan region.
                                                    If CoordTool.PointPointDist3D(TMPP9X(SHIN9_L), TMPP9Y(SHIN9_L), TMPP9Z(SHIN9_L), HKX1, HKY1, HKZ1) <= Tolerance Then
                                                        KOK = True
                                                    ElseIf CoordTool.CalcPointIntoRegion(RegionX, RegionY, TMPP9X(SHIN9_L), TMPP9Y(SHIN9_L), True) Then
                                                        KOK = True
                                                    End If
                                                    If KOK = True Then
                                                        HINTOK9_L = True
                                                        If SCHSA.Contains(KNO) = False Then
                                                            ReDim Preserve SCHSA(UBound(SCHSA) + 1)
                                                            SCHSA(UBound(SCHSA)) = KNO
                                                        End If
                                                        ' One accepted plane is enough for this box;
                                                        ' HINTOK9_L keeps later boxes and edges from adding
                                                        ' the candidate again.
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next

                                    End If

                                    If GRF = True And HINTOK9_R = False Then
                                        For k9_2 As Integer = 1 To 2
                                            Select Case k9_2
                                                Case 1
                                                    CX_R = KX1
                                                    CY_R = KY1
                                                    CZ_R = KZ1
                                                    CHA_R = KL1
                                                Case 2
                                                    CX_R = KX2
                                                    CY_R = KY2
                                                    CZ_R = KZ2
                                                    CHA_R = KL2

                                            End Select
                                            ' For the end, the edge is taken in reverse, from
                                            ' corner K9 + 4 to K9, so the corner checked against
                                            ' the crossing is on SHSA's end face.
                                            If CoordTool.CalcCrossLinePlane(TMPP9KX(EHIN9_R), TMPP9KY(EHIN9_R), TMPP9KZ(EHIN9_R), TMPP9KX(SHIN9_R),
                                                            TMPP9KY(SHIN9_R), TMPP9KZ(SHIN9_R), CX_R, CY_R, CZ_R, CHA_R, HKX1, HKY1, HKZ1) <> -1 Then
                                                Dim Dist3 As Double = CoordTool.PlanePointDist(KX3, KY3, KZ3, KL3, HKX1, HKY1, HKZ1)
                                                Dim Dist4 As Double = CoordTool.PlanePointDist(KX4, KY4, KZ4, KL4, HKX1, HKY1, HKZ1)
                                                If Dist3 >= -0.00001 And Dist4 >= -0.00001 AndAlso CoordTool.CalcPointIntoRegion(RegionX, RegionY, HKX1, HKY1, True) Then
                                                    Dim KOK As Boolean = False
                                                    If CoordTool.PointPointDist3D(TMPP9KX(EHIN9_R), TMPP9KY(EHIN9_R), TMPP9KZ(EHIN9_R), HKX1, HKY1, HKZ1) <= Tolerance Then
                                                        KOK = True
                                                    ElseIf CoordTool.CalcPointIntoRegion(RegionX, RegionY, TMPP9KX(EHIN9_R), TMPP9KY(EHIN9_R), True) Then
                                                        KOK = True
                                                    End If
                                                    If KOK = True Then
                                                        HINTOK9_R = True
                                                        If ECHSA.Contains(KNO) = False Then
                                                            ReDim Preserve ECHSA(UBound(ECHSA) + 1)
                                                            ECHSA(UBound(ECHSA)) = KNO
                                                        End If
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next

                                    End If
                                    ' Stops scanning boxes once each end flagged by the envelope
                                    ' test has found a crossing. Ends that were not flagged count
                                    ' as done.
                                    If (GLF = False Or (GLF = True And HINTOK9_L = True)) And (GRF = False Or (GRF = True And HINTOK9_R = True)) Then Exit For
                                Next

                                ' Applies the same condition to stop trying further edges.
                                If (GLF = False Or (GLF = True And HINTOK9_L = True)) And (GRF = False Or (GRF = True And HINTOK9_R = True)) Then Exit For
                            Next
                        End If

                        ' Fallback when clipping found nothing: an end still flagged by the
                        ' envelope test connects if SHSA's start lies within Tolerance of either
                        ' endpoint of the candidate.
                        If HINTOK9_L = False Then
                            If GLF = True Then
                                Dim DistS As Double = CoordTool.PointPointDist3D(SX, SY, SZ, KPSX, KPSY, KPSZ)
                                Dim DistE As Double = CoordTool.PointPointDist3D(SX, SY, SZ, KPEX, KPEY, KPEZ)
                                If DistS <= Tolerance Or DistE <= Tolerance Then
                                    HINTOK9_L = True
                                    If SCHSA.Contains(KNO) = False Then
                                        ReDim Preserve SCHSA(UBound(SCHSA) + 1)
                                        SCHSA(UBound(SCHSA)) = KNO
                                    End If

                                End If
                            End If
                        End If

                        ' The same endpoint-distance fallback for SHSA's end point against both
                        ' endpoints of the candidate.
                        If HINTOK9_R = False Then
                            If GRF = True Then
                                Dim DistS As Double = CoordTool.PointPointDist3D(EX, EY, EZ, KPSX, KPSY, KPSZ)
                                Dim DistE As Double = CoordTool.PointPointDist3D(EX, EY, EZ, KPEX, KPEY, KPEZ)
                                If DistS <= Tolerance Or DistE <= Tolerance Then
                                    HINTOK9_R = True
                                    If ECHSA.Contains(KNO) = False Then
                                        ReDim Preserve ECHSA(UBound(ECHSA) + 1)
                                        ECHSA(UBound(ECHSA)) = KNO
                                    End If

                                End If
                            End If
                        End If

                End Select
            End If
        Next

        ' Start-side records (side 1) are added first: the ShasID match, then SharID polygons in
        ' the order found. End-side records (side 2) follow the same pattern. A polygon can appear
        ' on both sides.
        If SHSY > 0 Or UBound(SCHSA) > 0 Then
            Dim StartSide As Integer = 1
            If SHSY > 0 Then
                ReDim Preserve Connects(UBound(Connects) + 1)
                Connects(UBound(Connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(StartSide, SHSY)
            End If
            For k As Integer = 1 To UBound(SCHSA)
                ReDim Preserve Connects(UBound(Connects) + 1)
                Connects(UBound(Connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(StartSide, SCHSA(k))
            Next
        End If
        If SHEY > 0 Or UBound(ECHSA) > 0 Then
            Dim EndSide As Integer = 2
            If SHEY > 0 Then
                ReDim Preserve Connects(UBound(Connects) + 1)
                Connects(UBound(Connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(EndSide, SHEY)
            End If
            For k As Integer = 1 To UBound(ECHSA)
                ReDim Preserve Connects(UBound(Connects) + 1)
                Connects(UBound(Connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(EndSide, ECHSA(k))
            Next
        End If
        Return Connects
    End Function


End Class

End Namespace
