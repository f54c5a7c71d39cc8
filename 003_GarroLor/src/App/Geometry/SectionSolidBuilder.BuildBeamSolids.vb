' Builds the 3D solids for one beam member running between two nodes and writes them into the
' given polygon record. The member line is the node positions shifted by the hatch offsets and
' lowered by the bracing setting. A first pass builds solids on that untrimmed line and stores
' them, so the connection search sees this polygon with its geometry. Then, at each end with
' auto-trimming enabled, the line is intersected with the side faces of the connected members'
' solids to find cut points. If the cut points stay apart, a second pass rebuilds, rotates and
' adjusts the solids and overwrites the polygon's line and solids.
Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' startNode and endNode supply only positions; polygon is updated in place and keeps whatever
    ''' it held if the method exits early. The method reads and, in the length split step, writes
    ''' shared settings, so results depend on the state left by earlier calls.
    ''' </summary>
    Private Shared Sub BuildBeamSolids(ByVal startNode As GarroLor.FileFormat.KEINODExStructure, ByVal endNode As GarroLor.FileFormat.KEINODExStructure, _
                          ByRef polygon As GarroLor.FileFormat.Polygon3DArrayxStructure)

        Dim nodeStart As New GarroLor.CoordTool.Point3D
        Dim nodeEnd As New GarroLor.CoordTool.Point3D
        Dim lineStart As New GarroLor.CoordTool.Point3D
        Dim lineEnd As New GarroLor.CoordTool.Point3D
        Dim cutStart As New GarroLor.CoordTool.Point3D
        Dim cutEnd As New GarroLor.CoordTool.Point3D
        ' Entry 0 of the solids array is a placeholder; every copy loop below starts at index 1.
        Dim solids(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim crossPoint As New GarroLor.CoordTool.Point3D
        ReDim solids(0)
        solids(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

        nodeStart.x = startNode.PosiX
        nodeEnd.x = endNode.PosiX
        nodeStart.y = startNode.PosiY
        nodeEnd.y = endNode.PosiY
        nodeStart.z = startNode.PosiZ
        nodeEnd.z = endNode.PosiZ

        ' Each end gets its own offset, so the member line need not be parallel to the
        ' node-to-node line.
        lineStart.x = nodeStart.x + GarroLor.FileFormat.KobanHatch.OffsetRC.SX
        lineEnd.x = nodeEnd.x + GarroLor.FileFormat.KobanHatch.OffsetRC.EX
        lineStart.y = nodeStart.y + GarroLor.FileFormat.KobanHatch.OffsetRC.SY
        lineEnd.y = nodeEnd.y + GarroLor.FileFormat.KobanHatch.OffsetRC.EY
        lineStart.z = nodeStart.z + GarroLor.FileFormat.KobanHatch.OffsetRC.SZ
        lineEnd.z = nodeEnd.z + GarroLor.FileFormat.KobanHatch.OffsetRC.EZ

        ' Both ends are lowered by the same amount, so this shifts the line without changing its
        ' slope.
        lineStart.z -= GarroLor.FileFormat.GirderGroupSettings.LeftBracing.e1
        lineEnd.z -= GarroLor.FileFormat.GirderGroupSettings.LeftBracing.e1
        ' The cut line starts equal to the member line and is later moved to the crossings with
        ' connected members.
        cutStart = New GarroLor.CoordTool.Point3D(lineStart)
        cutEnd = New GarroLor.CoordTool.Point3D(lineEnd)


        Dim direction As Integer
        Dim polygonIndex As Integer
        Dim length3D As Double
        Dim length2D As Double
        Dim startTrim As Double
        Dim endTrim As Double
        Dim zzz As Integer
        Dim pp As Integer
        length3D = GarroLor.CoordTool.PointPointDist3D(lineStart, lineEnd)
        length2D = GarroLor.CoordTool.PointPointDist(lineStart.x, lineStart.y, lineEnd.x, lineEnd.y)

        '①線分の長さチェック
        If length3D < 0.000001 Then
            Exit Sub
        End If
        If length2D < 0.000001 Then
            Exit Sub
        End If
        If length3D < 0.100001 Then
            Exit Sub
        End If

        ' Zero trims mean the line ends are not pulled back when no crossing is found at an end.
        startTrim = 0
        endTrim = 0

        Dim solidIdx As Integer
        Dim pointIdx As Integer
        Dim connectIdx As Integer
        Dim polyNo As Integer

        ' The first polygon whose HaiRec matches the hatch GID is taken as this member; if none
        ' matches, the index stays 0.
        polygonIndex = 0
        For polyNo = 1 To GarroLor.Poly3D.PolygonCount
            If GarroLor.Poly3D.AllData.PolygonArray(polyNo).HaiRec = GarroLor.FileFormat.KobanHatch.GID Then
                polygonIndex = polyNo
                Exit For
            End If
        Next polyNo

        ' Direction 0 means the line runs mainly along X and 1 mainly along Y; ties go to 1. For
        ' example, dx=3 and dy=4 gives 1, so BuildSolids is used.
        If Math.Abs(cutStart.x - cutEnd.x) > Math.Abs(cutStart.y - cutEnd.y) Then
            direction = 0
        Else
            direction = 1
        End If

        '始点側の仮想立体引き込み
        If direction = 0 Then
            BuildSolids2(cutStart, cutEnd, solids)
            If cutStart.x = cutEnd.x Then
                BuildSolids(cutStart, cutEnd, solids)
            End If
        Else
            BuildSolids(cutStart, cutEnd, solids)
            If cutStart.y = cutEnd.y Then
                BuildSolids2(cutStart, cutEnd, solids)
            End If
        End If

        ' The untrimmed line and first-pass solids are stored before the connection search, which
        ' receives polygon.
        polygon.SinSx = lineStart.x
        polygon.SinSy = lineStart.y
        polygon.SinSz = lineStart.z
        polygon.SinEx = lineEnd.x
        polygon.SinEy = lineEnd.y
        polygon.SinEz = lineEnd.z

        polygon.SolidNum = UBound(solids)

        ' The polygon's solid array is resized to match the built array, with the same placeholder
        ' at index 0.
        ReDim polygon.Solids(UBound(solids))

        For solidIdx = 1 To UBound(solids)

            polygon.Solids(solidIdx) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

            polygon.Solids(solidIdx).PointNum = solids(solidIdx).PointNum
            polygon.Solids(solidIdx).PointFlag = solids(solidIdx).PointFlag
            polygon.Solids(solidIdx).PointNot = solids(solidIdx).PointNot

            ReDim polygon.Solids(solidIdx).Points(UBound(solids(solidIdx).Points))

            ' Points are copied from index 0 upward, coordinate by coordinate, so polygon gets its
            ' own point objects.
            For pointIdx = 0 To UBound(solids(solidIdx).Points)
                polygon.Solids(solidIdx).Points(pointIdx) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                polygon.Solids(solidIdx).Points(pointIdx).x = solids(solidIdx).Points(pointIdx).x
                polygon.Solids(solidIdx).Points(pointIdx).y = solids(solidIdx).Points(pointIdx).y
                polygon.Solids(solidIdx).Points(pointIdx).z = solids(solidIdx).Points(pointIdx).z
            Next pointIdx
        Next solidIdx

        ' The working array is reset to one placeholder so the second build starts from the same
        ' state as the first.
        ReDim solids(0)
        solids(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

        Dim endSide As Integer

        Dim connects() As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DConnect


        ' Each returned connection carries BUI, the end it touches (1 start, 2 end, as compared
        ' below), and the index of the connected polygon.
        connects = GarroLor.CalcSub.FindConnectedPolygons(polygonIndex, polygon, GarroLor.Poly3D.CalcData.KOBAhai, GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.CChai, GarroLor.Poly3D.AllData.PPhai)

        ReDim polygon.Connect(UBound(connects))

        For connectIdx = 1 To UBound(connects)
            polygon.Connect(connectIdx) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            polygon.Connect(connectIdx).BUI = connects(connectIdx).BUI
            polygon.Connect(connectIdx).ConnectHaiRec = connects(connectIdx).ConnectHaiRec
        Next connectIdx


        ' For each end, the cut point starts at the line end. It only moves when that end's auto
        ' flag is set and a crossing with a connected solid is found.
        For endSide = 1 To 2 '始点・終点

            Dim basePoint As GarroLor.CoordTool.Point3D = Nothing

            Dim KEI1 As New GarroLor.FileFormat.KEINODExStructure

            If endSide = 1 Then
                KEI1 = New GarroLor.FileFormat.KEINODExStructure(startNode)
                basePoint = New GarroLor.CoordTool.Point3D(lineStart)

                ' The cut point is reset before the flag check, so a disabled end keeps the offset
                ' line end as its cut point.
                cutStart = New GarroLor.CoordTool.Point3D(basePoint)

                If GarroLor.FileFormat.KobanHatch.AutoFlagS = 0 Then
                    Continue For
                End If

            Else
                KEI1 = New GarroLor.FileFormat.KEINODExStructure(endNode)
                basePoint = New GarroLor.CoordTool.Point3D(lineEnd)

                cutEnd = New GarroLor.CoordTool.Point3D(basePoint)

                If GarroLor.FileFormat.KobanHatch.AutoFlagE = 0 Then
                    Continue For
                End If

            End If


            Dim hitRecs(0) As Integer
            Dim zz As Integer
            Dim YH As Integer
            ' hitRecs gets room for every connection, is filled only with those on this end, and
            ' is then trimmed to that count.
            ReDim hitRecs(UBound(connects))
            zz = 0

            For YH = 1 To UBound(connects)
                If connects(YH).BUI = endSide Then
                    zz = zz + 1
                    hitRecs(zz) = GarroLor.Poly3D.AllData.PolygonArray(connects(YH).ConnectHaiRec).HaiRec
                End If
            Next


            ReDim Preserve hitRecs(zz)

            Dim cc As Integer
            Dim dd As Integer
            Dim zeroDX As Double
            Dim lineDX As Double
            Dim Left_edge As New GarroLor.CoordTool.Point3D
            Dim Right_edge As New GarroLor.CoordTool.Point3D
            Dim BU_nakami As GarroLor.CoordTool.Point3D

            ' With no connections on this end, the cut point and trim stay as set above.
            If UBound(hitRecs) > 0 Then
                ' zeroDX tracks the best crossing for this end only, since it is reset for each
                ' end.
                zeroDX = Double.MaxValue
                ' lineDX is the plan angle of the member line, used below to turn square-profile
                ' solids into line with the member.
                lineDX = GarroLor.CoordTool.PointPointDegree360(lineStart.x, lineStart.y, lineEnd.x, lineEnd.y)

                For cc = 1 To UBound(hitRecs)
                    ' dd is the array index of the polygon with this HaiRec, found through the
                    ' listed kinds.
                    dd = GarroLor.SetDataClass.SearchPolyData(New Integer() {0, 3102, 3202, 3002, 3702}, hitRecs(cc), GarroLor.Poly3D.AllData.PolygonArray)

                    ' Left_edge and Right_edge are the connected member's stored line ends, used
                    ' both for the skip test and for the trim distance.
                    Left_edge = New GarroLor.CoordTool.Point3D(GarroLor.Poly3D.AllData.PolygonArray(dd).SinSx, _
                                                              GarroLor.Poly3D.AllData.PolygonArray(dd).SinSy, _
                                                              GarroLor.Poly3D.AllData.PolygonArray(dd).SinSz)
                    Right_edge = New GarroLor.CoordTool.Point3D(GarroLor.Poly3D.AllData.PolygonArray(dd).SinEx, _
                                                               GarroLor.Poly3D.AllData.PolygonArray(dd).SinEy, _
                                                               GarroLor.Poly3D.AllData.PolygonArray(dd).SinEz)

                    ' A connected member of this kind whose line ends at this member's end point
                    ' is skipped, so it cannot trim this member.
                    If GarroLor.Poly3D.AllData.PolygonArray(dd).HaiFile = "KOBAHAI" And _
                       GarroLor.Poly3D.AllData.PolygonArray(dd).LineID = GarroLor.CadLineID.SkobID Then
                        If IsNearEndpoint(basePoint, Left_edge.x, Left_edge.y, Left_edge.z, Right_edge.x, Right_edge.y, Right_edge.z) = True Then
                            Continue For
                        End If
                    End If

                    For pp = 1 To GarroLor.Poly3D.AllData.PolygonArray(dd).SolidNum

                        Dim jhi As Double
                        Dim vv As Integer

                        Dim rand(8) As GarroLor.CoordTool.Point3D

                        ' A PointNum of -1 marks a solid stored as two axis points and a
                        ' half-width in PointFlag, rather than eight corners. A square box is
                        ' rebuilt around each axis point. For example, half-width 5 around
                        ' (100,0,0) gives corners from (95,-5,0) to (105,5,0).
                        If GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).PointNum = -1 Then

                            jhi = GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).PointFlag
                            Dim jhi1 As New GarroLor.CoordTool.Point3D(GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(1).x, _
                                                                    GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(1).y, _
                                                                    GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(1).z)
                            Dim jhi2 As New GarroLor.CoordTool.Point3D(GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(2).x, _
                                                                    GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(2).y, _
                                                                    GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(2).z)

                            rand(1) = New GarroLor.CoordTool.Point3D(jhi1.x - jhi, jhi1.y - jhi, jhi1.z)
                            rand(2) = New GarroLor.CoordTool.Point3D(jhi1.x + jhi, jhi1.y - jhi, jhi1.z)
                            rand(3) = New GarroLor.CoordTool.Point3D(jhi1.x + jhi, jhi1.y + jhi, jhi1.z)
                            rand(4) = New GarroLor.CoordTool.Point3D(jhi1.x - jhi, jhi1.y + jhi, jhi1.z)

                            rand(5) = New GarroLor.CoordTool.Point3D(jhi2.x - jhi, jhi2.y - jhi, jhi2.z)
                            rand(6) = New GarroLor.CoordTool.Point3D(jhi2.x + jhi, jhi2.y - jhi, jhi2.z)
                            rand(7) = New GarroLor.CoordTool.Point3D(jhi2.x + jhi, jhi2.y + jhi, jhi2.z)
                            rand(8) = New GarroLor.CoordTool.Point3D(jhi2.x - jhi, jhi2.y + jhi, jhi2.z)

                            For vv = 1 To 8 Step 1

                                BU_nakami = New GarroLor.CoordTool.Point3D(rand(vv))

                                ' Each corner goes to AxisRotate with the axis through the two
                                ' points and angle lineDX, and its result replaces the corner.
                                GarroLor.CoordTool.AxisRotate(rand(vv), jhi1, jhi2, lineDX, BU_nakami)
                                rand(vv) = New GarroLor.CoordTool.Point3D(BU_nakami)
                            Next vv

                        Else

                            ' Other solids are read as eight stored corners, 1–4 at one end and
                            ' 5–8 at the other.
                            For vv = 1 To 8 Step 1
                                rand(vv) = New GarroLor.CoordTool.Point3D(GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(vv).x, _
                                                                         GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(vv).y, _
                                                                         GarroLor.Poly3D.AllData.PolygonArray(dd).Solids(pp).Points(vv).z)

                            Next vv
                        End If

                        Dim pll1 As Integer

                        ' The four cases pair corner i with i+1 at one end and the matching
                        ' corners at the other end, giving the four side faces of the box:
                        ' (1,2,6,5), (2,3,7,6), (3,4,8,7) and (4,1,5,8).
                        For pll1 = 1 To 4 Step 1
                            Dim Srand As Integer
                            Dim Erand As Integer
                            Dim Srand2 As Integer
                            Dim Erand2 As Integer

                            Select Case pll1
                                Case 1
                                    Srand = 1
                                    Erand = 2
                                    Srand2 = 6
                                    Erand2 = 5
                                Case 2
                                    Srand = 2
                                    Erand = 3
                                    Srand2 = 7
                                    Erand2 = 6
                                Case 3
                                    Srand = 3
                                    Erand = 4
                                    Srand2 = 8
                                    Erand2 = 7
                                Case 4
                                    Srand = 4
                                    Erand = 1
                                    Srand2 = 5
                                    Erand2 = 8
                            End Select

                            ' For members with these two line IDs, faces 1 and 3 are not tested,
                            ' so only faces 2 and 4 can trim.
                            If pll1 = 1 Or pll1 = 3 Then

                                Select Case GarroLor.Poly3D.AllData.PolygonArray(dd).LineID
                                    Case GarroLor.CadLineID.SharID, GarroLor.CadLineID.SkobID
                                        Continue For
                                End Select

                            End If

                            Dim GBox As New GarroLor.CoordTool.BoundingBox3D

                            ' The face's box is built from its four corners and used to check that
                            ' the plane crossing lies on the face.
                            Call GarroLor.CoordTool.MinMax3D(rand(Srand), 0, GBox)
                            Call GarroLor.CoordTool.MinMax3D(rand(Erand), 0, GBox)
                            Call GarroLor.CoordTool.MinMax3D(rand(Srand2), 0, GBox)
                            Call GarroLor.CoordTool.MinMax3D(rand(Erand2), 0, GBox)

                            ' The plane is defined by three of the face's corners; the fourth only
                            ' widens the box.
                            Dim YK_MEN As New GarroLor.CoordTool.Plane3D(rand(Srand), rand(Erand), _
                                                                        rand(Srand2))
                            Dim Yate As Integer
                            ' The crossing uses the full member line, not the current cut line; a
                            ' result of -1 means no usable crossing.
                            Yate = GarroLor.CoordTool.CalcCrossLinePlane(lineStart, lineEnd, YK_MEN, crossPoint)

                            If Yate <> -1 Then
                                ' Only X and Y are checked against the box, with the shared
                                ' tolerance as margin; Z is not checked.
                                If GBox.Xmin - GarroLor.CalcSub.Tolerance <= crossPoint.x And crossPoint.x <= GBox.Xmax + GarroLor.CalcSub.Tolerance Then
                                    If GBox.Ymin - GarroLor.CalcSub.Tolerance <= crossPoint.y And crossPoint.y <= GBox.Ymax + GarroLor.CalcSub.Tolerance Then

                                        Dim LMD As Double
                                        LMD = 0
                                        If endSide = 1 Then
                                            ' At the start end, the distance is measured from the
                                            ' far end, so the crossing nearest the far end wins.
                                            ' That is the deepest cut into the connected members.
                                            LMD = GarroLor.CoordTool.PointPointDist3D(lineEnd, crossPoint)

                                            If zeroDX > LMD Then
                                                zeroDX = LMD
                                                ' The trim is the crossing's distance from the
                                                ' connected member's line, later used to pull the
                                                ' line end back along the cut line.
                                                startTrim = GarroLor.CoordTool.LinePointDist3D(Left_edge, Right_edge, _
                                                                                  crossPoint)
                                                cutStart = New GarroLor.CoordTool.Point3D(crossPoint)
                                            End If
                                        Else
                                            ' The end side mirrors the start side, measuring from
                                            ' the start point.
                                            LMD = GarroLor.CoordTool.PointPointDist3D(lineStart, crossPoint)

                                            If zeroDX > LMD Then
                                                zeroDX = LMD
                                                endTrim = GarroLor.CoordTool.LinePointDist3D(Left_edge, Right_edge, _
                                                                                      crossPoint)
                                                cutEnd = New GarroLor.CoordTool.Point3D(crossPoint)

                                            End If
                                        End If

                                    End If
                                End If
                            End If


                        Next pll1
                    Next pp

                Next cc


            End If

        Next endSide


        ' The direction is recomputed because trimming has moved the cut points.
        If Math.Abs(cutStart.x - cutEnd.x) > Math.Abs(cutStart.y - cutEnd.y) Then
            direction = 0
        Else
            direction = 1
        End If

        ' If the cut points collapse together, the second pass is skipped and polygon keeps the
        ' first-pass line and solids.
        If GarroLor.CoordTool.PointPointDist3D(cutStart, cutEnd) >= 0.000001 Then

            Dim StartPoint As New GarroLor.CoordTool.Point3D
            Dim EndPoint As New GarroLor.CoordTool.Point3D
            Dim SENTAKU As Double

            SENTAKU = GarroLor.CoordTool.PointPointDist3D(cutStart, cutEnd)

            ' When both side lengths are positive and together cover the cut length, they are
            ' rescaled in proportion and 2 is taken off each. For example, 300 and 200 over a
            ' length of 400 give a split of 240, so the values become 238 and 158. These shared
            ' settings are overwritten, so later calls see the new values.
            If GarroLor.FileFormat.GirderGroupSettings.LeftLengthS > 0 And _
                GarroLor.FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                If GarroLor.FileFormat.GirderGroupSettings.LeftLengthS + GarroLor.FileFormat.GirderGroupSettings.RightLengthS - SENTAKU > -0.00001 Then
                    Dim LRRR As Double
                    LRRR = SENTAKU * GarroLor.FileFormat.GirderGroupSettings.LeftLengthS / (GarroLor.FileFormat.GirderGroupSettings.LeftLengthS + GarroLor.FileFormat.GirderGroupSettings.RightLengthS)
                    GarroLor.FileFormat.GirderGroupSettings.LeftLengthS = LRRR - 2
                    GarroLor.FileFormat.GirderGroupSettings.RightLengthS = SENTAKU - LRRR - 2

                End If
            End If

            ' CalcMove3D gets the cut line's direction, the point to move and the trim for that
            ' end; its results become the new line ends. The solids are still built on the cut
            ' points, not on these moved ends.
            Call GarroLor.CoordTool.CalcMove3D(cutStart, cutEnd, cutStart, startTrim, StartPoint)
            lineStart = New GarroLor.CoordTool.Point3D(StartPoint)
            Call GarroLor.CoordTool.CalcMove3D(cutEnd, cutStart, cutEnd, endTrim, EndPoint)
            lineEnd = New GarroLor.CoordTool.Point3D(EndPoint)

            If direction = 0 Then
                BuildSolids2(cutStart, cutEnd, solids)
                If cutStart.x = cutEnd.x Then
                    BuildSolids(cutStart, cutEnd, solids)
                End If

            Else
                BuildSolids(cutStart, cutEnd, solids)
                If cutStart.y = cutEnd.y Then
                    BuildSolids2(cutStart, cutEnd, solids)
                End If
            End If

            ' The rotation axis is the trimmed line lowered by half the section height HH.
            RotateSolidPoints(New GarroLor.CoordTool.Point3D(lineStart.x, lineStart.y, lineStart.z - GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2), _
               New GarroLor.CoordTool.Point3D(lineEnd.x, lineEnd.y, lineEnd.z - GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2), solids)

            ' At ±90 or ±270 degrees, every point of each solid with points is raised by half the
            ' difference between height and width. For example, HH=200 and BB=100 gives +50. This
            ' loop covers points 1 to PointNum, not index 0.
            If Math.Abs(GarroLor.FileFormat.KobanHatch.Angle) = 90 Or _
             Math.Abs(GarroLor.FileFormat.KobanHatch.Angle) = 270 Then
                Dim ddddd As Double
                Dim YYYY As Integer
                Dim hhhh As Integer
                ddddd = (GarroLor.FileFormat.GirderGroupSettings.CShape.HH - _
                         GarroLor.FileFormat.GirderGroupSettings.CShape.BB) / 2
                For YYYY = 1 To UBound(solids)
                    If solids(YYYY).PointNum > 0 Then
                        For hhhh = 1 To solids(YYYY).PointNum
                            solids(YYYY).Points(hhhh).z += ddddd
                        Next hhhh
                    End If
                Next YYYY
            End If


            ' The section height and width are stored with the member alongside its final line and
            ' solids.
            polygon.Buzai1 = GarroLor.FileFormat.GirderGroupSettings.CShape.HH
            polygon.Buzai2 = GarroLor.FileFormat.GirderGroupSettings.CShape.BB

            polygon.SinSx = lineStart.x
            polygon.SinSy = lineStart.y
            polygon.SinSz = lineStart.z
            polygon.SinEx = lineEnd.x
            polygon.SinEy = lineEnd.y
            polygon.SinEz = lineEnd.z

            polygon.SolidNum = UBound(solids)

            ' The second-pass result replaces the first-pass solids completely, using the same
            ' copy rules as above.
            ReDim polygon.Solids(UBound(solids))

            For zzz = 1 To UBound(solids)

                polygon.Solids(zzz) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

                polygon.Solids(zzz).PointNum = solids(zzz).PointNum
                polygon.Solids(zzz).PointFlag = solids(zzz).PointFlag
                polygon.Solids(zzz).PointNot = solids(zzz).PointNot

                ReDim polygon.Solids(zzz).Points(UBound(solids(zzz).Points))

                For pp = 0 To UBound(solids(zzz).Points)
                    polygon.Solids(zzz).Points(pp) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                    polygon.Solids(zzz).Points(pp).x = solids(zzz).Points(pp).x
                    polygon.Solids(zzz).Points(pp).y = solids(zzz).Points(pp).y
                    polygon.Solids(zzz).Points(pp).z = solids(zzz).Points(pp).z
                Next pp
            Next zzz

        End If

    End Sub


End Class
End Namespace
