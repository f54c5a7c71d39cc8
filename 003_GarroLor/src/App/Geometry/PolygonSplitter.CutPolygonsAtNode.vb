Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4
Imports GarroLor
Imports GarroLor.JobData
Imports GarroLor.ModSetData
Imports GarroLor.FileFormat
Imports GarroLor.Poly3D
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class PolygonSplitter

#Region "接続部材の面で部材を切断する"
    ''' <summary>
    ''' Trims the start and end solids of polygon index against the nearest face of its connecting
    ''' members' boxes. poly is edited in place. The result is 1-based and holds one copy of poly
    ''' only when at least one side was cut; slot 0 is never filled. Nothing is returned when
    ''' MemberFlags.ConnectFlags(12) is off.
    ''' </summary>
    Private Shared Function CutPolygonsAtNode(ByVal index As Integer, ByRef poly As Polygon3DArrayxStructure, ByVal targetIndexes() As Integer, ByVal startLinks() As Integer, ByVal endLinks() As Integer) As Polygon3DArrayxStructure()
        Dim startNodeX As Integer, startNodeY As Integer, startNodeZ As Integer
        Dim endNodeX As Integer, endNodeY As Integer, endNodeZ As Integer
        ' fromIdx, toIdx and face1 to face4 are method-level scratch values shared by both sides.
        ' Each one is set by a Select Case just before it is read, so a value left over from the
        ' start side never reaches the end side.
        Dim fromIdx As Integer, toIdx As Integer
        Dim face1 As Integer, face2 As Integer, face3 As Integer, face4 As Integer
        ' crossX, crossY and crossZ take the point from the coefficient form of
        ' CalcCrossLinePlane. They are copied into poly.Solids only after a call that did not
        ' return -1, so a stale value from an earlier solid is never written.
        Dim crossX As Double, crossY As Double, crossZ As Double
        ' result is assigned only inside the ConnectFlags(12) branch, so it stays Nothing when
        ' that flag is off. Callers must test for Nothing before calling UBound on it.
        Dim result() As Polygon3DArrayxStructure = Nothing
        ' count is the index of the last filled result slot. Each call adds at most one polygon,
        ' so it ends as 0 or 1.
        Dim count As Integer = 0
        ' This tolerance is in model coordinate units and applies only to the X/Y extent test of a
        ' face hit.
        Dim tolerance As Double = 0.1

        ' When this flag is off, poly is not touched, the shared FileFormat fields are not
        ' written, and MergePolygonsIntoModel is not called.
        If Poly3D.MemberFlags.ConnectFlags(12) Then
            ' The array is sized to PolygonCount + 1 slots, but at most slot 1 is filled. For
            ' example, with PolygonCount = 50 it starts with 51 slots and the ReDim Preserve at
            ' the end shrinks it to 1 or 2.
            ReDim result(Poly3D.PolygonCount)
            Dim startCut As Boolean = False
            Dim endCut As Boolean = False

            ' Slot 0 of targetIndexes is ignored. Both flags are set together, so the nested tests
            ' below amount to a single membership check.
            For t As Integer = 1 To UBound(targetIndexes)
                ' When targetIndexes holds only slot 0, UBound is 0 and the loop body never runs.
                ' The member is then left uncut, but the merge at the end still runs.
                If targetIndexes(t) = index Then
                    startCut = True
                    endCut = True
                    Exit For
                End If
            Next

            If startCut Then
                If endCut Then
                    ' These one-cell arrays are placeholders. The code below indexes them by solid
                    ' number and corner, so SetPolygonPoint must hand back arrays with one row per
                    ' solid in poly.Solids.
                    Dim polyX(0, 0) As Double
                    Dim polyY(0, 0) As Double
                    Dim polyZ(0, 0) As Double

                    Dim hatchFound As Boolean = False
                    ' This finds the KOBAhai record whose GID matches poly.HaiRec. If none
                    ' matches, FileFormat.KobanHatch keeps the value it held before this call,
                    ' and the member is not cut.
                    For k As Integer = 1 To UBound(Poly3D.AllData.KOBAhai)
                        ' The first KOBAhai record with a matching GID wins, and any later record
                        ' with the same GID is never read.
                        If Poly3D.AllData.KOBAhai(k).GID = poly.HaiRec Then
                            ' The shared field FileFormat.KobanHatch now describes this member.
                            ' Everything below reads from it: the node IDs, Fugo, AutoFlagS and
                            ' AutoFlagE, and Sigu.S and Sigu.E. That is why it has to survive the
                            ' box call further down.
                            FileFormat.KobanHatch = SetDataClass.SetKOBAhai(Poly3D.AllData.KOBAhai(k))
                            hatchFound = True
                            Exit For
                        End If
                    Next
                    ' Fugo goes through RemoveSpaces here, before it is used as the lookup key for
                    ' SetBBBstaData. This line runs whether or not a matching record was found.
                    SCLib4.RemoveSpaces(FileFormat.KobanHatch.Fugo)

                    ' Each guard below that fails leaves the member uncut and out of the result,
                    ' with no error raised.
                    Dim startNode As KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
                    ' GetPolyNode is called for the start node before hatchFound is tested, so the
                    ' lookup happens even when no record matched. A node ID of 0 is taken to mean
                    ' no node was found.
                    If hatchFound AndAlso startNode.ID <> 0 Then
                        Dim endNode As KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
                        If endNode.ID <> 0 Then
                            ' Both calls must return True for the member to be cut. The three
                            ' empty strings fill the remaining parameters, and the integer
                            ' coordinates they write are not read later in this method.
                            If CalcSub.GetNodeCoordinates(startNode, startNodeX, startNodeY, startNodeZ, "", "", "") Then
                                If CalcSub.GetNodeCoordinates(endNode, endNodeX, endNodeY, endNodeZ, "", "", "") Then
                                    Dim staName As String = ""
                                    ' A zero result from SetBBBstaData stops processing for this
                                    ' member. staName receives output from the call, but nothing
                                    ' after this line reads it.
                                    If SetDataClass.SetBBBstaData(FileFormat.KobanHatch.Fugo, staName) <> 0 Then
                                        ' The cut line is the polygon's own SinS/SinE axis, not
                                        ' the node coordinates read above.
                                        Dim startX As Double = poly.SinSx
                                        Dim startY As Double = poly.SinSy
                                        Dim startZ As Double = poly.SinSz
                                        Dim endX As Double = poly.SinEx
                                        Dim endY As Double = poly.SinEy
                                        Dim endZ As Double = poly.SinEz
                                        ' startPoint and endPoint form the infinite axis line used
                                        ' for the face hits and the near-corner tests. The
                                        ' separate startX to endZ doubles feed the distance
                                        ' measurements.
                                        Dim startPoint As Point3D = New Point3D(startX, startY, startZ)
                                        Dim endPoint As Point3D = New Point3D(endX, endY, endZ)
                                        ' Solids are copied into polyX/Y/Z before any cut. Later
                                        ' intersections read these copies, so edges are taken from
                                        ' the uncut coordinates while poly.Solids is overwritten.
                                        ' A value of -1 in column 0 marks a solid treated as one
                                        ' segment from point 1 to point 2. Any other value means
                                        ' eight corners, with points 1-4 at one end and 5-8 at the
                                        ' other.
                                        SetDataClass.SetPolygonPoint(poly, polyX, polyY, polyZ)

                                        ' startSolids and endSolids keep slot 0 unused.
                                        ' BuildIndexPairs fills them from polyX with solid
                                        ' numbers, and those numbers index both polyX rows and
                                        ' poly.Solids in the cut loops below.
                                        Dim startSolids(0) As Integer
                                        Dim endSolids(0) As Integer
                                        ' These three shared GirderGroupHatch fields are zeroed on
                                        ' every call that gets this far, and always before
                                        ' BuildIndexPairs runs.
                                        FileFormat.GirderGroupHatch.DeLengS = 0
                                        FileFormat.GirderGroupHatch.Joint.SL = 0
                                        FileFormat.GirderGroupHatch.Joint.EL = 0
                                        BuildIndexPairs(polyX, startSolids, endSolids)

                                        '始点側・終点側の接続部材を取得する
                                        Dim startConnects(0) As Integer
                                        Dim endConnects(0) As Integer
                                        ' Only connections whose polygon has LineID 3202 are
                                        ' collected. BUI 1 goes to the start list and BUI 2 to the
                                        ' end list; any other BUI is ignored. Slot 0 of each list
                                        ' stays unused, so UBound > 0 means at least one entry.
                                        ' Duplicate records are kept, but being counted twice
                                        ' cannot change the minimum found.
                                        For ci As Integer = 1 To UBound(poly.Connect)
                                            ' ConnectHaiRec is used directly as an index into
                                            ' PolygonArray, so each connection record must point
                                            ' at a valid polygon slot.
                                            Dim connectRec As Integer = poly.Connect(ci).ConnectHaiRec
                                            Dim connectSide As Integer = poly.Connect(ci).BUI
                                            Dim lineNo As Integer = Poly3D.AllData.PolygonArray(connectRec).LineID
                                            If lineNo = CadLineID.SkobID Then
                                                If connectSide = 1 Then
                                                    ' Each match grows the list by one slot, so the
                                                    ' entries keep the order in which they appear in
                                                    ' poly.Connect.
                                                    ReDim Preserve startConnects(UBound(startConnects) + 1)
                                                    startConnects(UBound(startConnects)) = connectRec
                                                End If
                                                If connectSide = 2 Then
                                                    ReDim Preserve endConnects(UBound(endConnects) + 1)
                                                    endConnects(UBound(endConnects)) = connectRec
                                                End If
                                            End If
                                        Next

                                        ' From here on, startCut and endCut mean that a cut was
                                        ' actually applied, no longer that the member is in
                                        ' targetIndexes.
                                        startCut = False
                                        endCut = False
                                        ' Side 1 trims the start end of the member and side 2
                                        ' trims the end end. The two passes share poly, polyX and
                                        ' the pin gap, but each pass chooses its own cut plane.
                                        For side As Integer = 1 To 2
                                            ' A side whose auto flag is 0 is never trimmed, even
                                            ' when it has connecting members.
                                            If side = 1 AndAlso FileFormat.KobanHatch.AutoFlagS = 0 Then Continue For
                                            If side = 2 AndAlso FileFormat.KobanHatch.AutoFlagE = 0 Then Continue For

                                            ' pinFlag is reset at the top of each pass, so a pin
                                            ' on the start side never shifts the end side's boxes.
                                            Dim pinFlag As Boolean = False
                                            ' pinGap is read for both sides but is only applied
                                            ' where the pin flag for that side is 1.
                                            Dim pinGap As Double = JobData.BuildSettings.Kutai.PinAki
                                            ' The pin is used only when the Sigu value is exactly
                                            ' 1. Any other value, including 0, leaves the box
                                            ' corners in place.
                                            If side = 1 AndAlso FileFormat.KobanHatch.Sigu.S = 1 Then
                                                pinFlag = True
                                            End If
                                            If side = 2 AndAlso FileFormat.KobanHatch.Sigu.E = 1 Then
                                                pinFlag = True
                                            End If

                                            ' This outer test duplicates the per-side tests inside
                                            ' it. A side with an empty connection list falls
                                            ' straight through to the next pass, and its cut flag
                                            ' stays False.
                                            If (side = 1 AndAlso UBound(startConnects) > 0) Or (side = 2 AndAlso UBound(endConnects) > 0) Then
                                                '始点側
                                                If side = 1 AndAlso UBound(startConnects) > 0 Then
                                                    ' nearPlane is read only after minDist has dropped
                                                    ' below Double.MaxValue, so its default value is
                                                    ' never used to cut.
                                                    Dim nearPlane As Plane3D = New Plane3D()
                                                    Dim minDist As Double = Double.MaxValue
                                                    For no As Integer = 1 To UBound(startConnects)
                                                        ' Connecting members that link back to this member
                                                        ' are skipped. That is the case when
                                                        ' startLinks(index) names the connecting member and
                                                        ' the connecting member's start or end link names
                                                        ' this member. Plain And evaluates both sides, so
                                                        ' startLinks and endLinks must have an entry for
                                                        ' every connected record, not just for index.
                                                        If Not (startLinks(index) = startConnects(no) And startLinks(startConnects(no)) = index) AndAlso Not (startLinks(index) = startConnects(no) And endLinks(startConnects(no)) = index) Then
                                                            Dim csx As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinSx
                                                            Dim csy As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinSy
                                                            Dim csz As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinSz
                                                            Dim cex As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinEx
                                                            Dim cey As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinEy
                                                            Dim cez As Double = Poly3D.AllData.PolygonArray(startConnects(no)).SinEz
                                                            ' Connecting members are skipped when
                                                            ' IsPointNearAnyCorner is true for this member's
                                                            ' start point against their axis ends.
                                                            If Not IsPointNearAnyCorner(startPoint, csx, csy, csz, cex, cey, cez) Then
                                                                ' FileFormat.KobanHatch and GirderGroupSettings are
                                                                ' saved here and restored after the box call. Later
                                                                ' reads in this loop, such as AutoFlagE and Sigu.E
                                                                ' for side 2, must still see the current member and
                                                                ' not whatever the call left there.
                                                                Dim savedKoban As KOBTHAIxStructure = SetDataClass.SetKOBAhai(FileFormat.KobanHatch)
                                                                ' GirderGroupSettings is saved alongside KobanHatch
                                                                ' because the box call may also change it, and the
                                                                ' method restores both.
                                                                Dim savedGroup As GGGSTAxStructure = SetDataClass.SetGGGsta(FileFormat.GirderGroupSettings)
                                                                Dim boxX(0, 0) As Double
                                                                Dim boxY(0, 0) As Double
                                                                Dim boxZ(0, 0) As Double
                                                                ' boxX/Y/Z come back as (piece, corner 1-8), and
                                                                ' every piece is tested.
                                                                CalcSub.GetShariBoxCoordinate(Poly3D.AllData.KOBAhai, Poly3D.AllData.PolygonArray(startConnects(no)), boxX, boxY, boxZ)
                                                                ' The restore runs immediately after the box call
                                                                ' and before any pin or face test. Each connecting
                                                                ' member in the list therefore starts from this
                                                                ' member's own settings.
                                                                FileFormat.KobanHatch = SetDataClass.SetKOBAhai(savedKoban)
                                                                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(savedGroup)

                                                                ' A box result with no pieces (UBound 0) adds no
                                                                ' faces, and that connecting member has no effect on
                                                                ' the cut.
                                                                For pc As Integer = 1 To UBound(boxX, 1)
                                                                    ' With a pin at this end, each of the eight corners
                                                                    ' is shifted by pinGap along the edge to its partner
                                                                    ' (1-2, 3-4, 5-6, 7-8). Each pair joins the two
                                                                    ' faces tested below, so both candidate cut planes
                                                                    ' move by pinGap. For example, with pinGap = 10,
                                                                    ' corner 1 moves 10 along the 1-2 edge before any
                                                                    ' face is built.
                                                                    If pinFlag Then
                                                                        ' The eight original corners are copied first, and
                                                                        ' the shifted points are built in a separate moved
                                                                        ' array. Because every shift reads unshifted
                                                                        ' positions, moving corner 1 cannot change the
                                                                        ' reference point used to move corner 2.
                                                                        Dim corners(8) As Point3D
                                                                        For cn As Integer = 1 To 8
                                                                            corners(cn) = New Point3D(boxX(pc, cn), boxY(pc, cn), boxZ(pc, cn))
                                                                        Next
                                                                        Dim moved(8) As Point3D
                                                                        For cn As Integer = 1 To 8
                                                                            Select Case cn
                                                                                Case 1
                                                                                    fromIdx = 1
                                                                                    toIdx = 2
                                                                                Case 2
                                                                                    fromIdx = 2
                                                                                    toIdx = 1
                                                                                Case 3
                                                                                    fromIdx = 3
                                                                                    toIdx = 4
                                                                                Case 4
                                                                                    fromIdx = 4
                                                                                    toIdx = 3
                                                                                Case 5
                                                                                    fromIdx = 5
                                                                                    toIdx = 6
                                                                                Case 6
                                                                                    fromIdx = 6
                                                                                    toIdx = 5
                                                                                Case 7
                                                                                    fromIdx = 7
                                                                                    toIdx = 8
                                                                                Case 8
                                                                                    fromIdx = 8
                                                                                    toIdx = 7
                                                                            End Select
                                                                            moved(fromIdx) = New Point3D()
                                                                            ' Each corner gets a new Point3D as its output, so
                                                                            ' no two moved entries share an object. The results
                                                                            ' are written back into boxX, boxY and boxZ only
                                                                            ' after all eight have been computed.
                                                                            CoordTool.CalcMove3D(corners(fromIdx), corners(toIdx), corners(fromIdx), pinGap, moved(fromIdx))
                                                                        Next
                                                                        For cn As Integer = 1 To 8
                                                                            boxX(pc, cn) = moved(cn).x
                                                                            boxY(pc, cn) = moved(cn).y
                                                                            boxZ(pc, cn) = moved(cn).z
                                                                        Next
                                                                    End If

                                                                    ' The two candidate faces are corners 1,5,8,4 and
                                                                    ' 2,6,7,3, the opposite sides across the pin
                                                                    ' pairing. Each face's plane is built from its first
                                                                    ' three corners, so they must not be collinear.
                                                                    For face As Integer = 1 To 2
                                                                        Select Case face
                                                                            Case 1
                                                                                face1 = 1
                                                                                face2 = 5
                                                                                face3 = 8
                                                                                face4 = 4
                                                                            Case 2
                                                                                face1 = 2
                                                                                face2 = 6
                                                                                face3 = 7
                                                                                face4 = 3
                                                                        End Select
                                                                        ' A new BoundingBox3D is made for each face, so face
                                                                        ' 1's extents never widen the X/Y window used for
                                                                        ' face 2.
                                                                        Dim box As BoundingBox3D = New BoundingBox3D()
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face1), boxY(pc, face1), boxZ(pc, face1)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face2), boxY(pc, face2), boxZ(pc, face2)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face3), boxY(pc, face3), boxZ(pc, face3)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face4), boxY(pc, face4), boxZ(pc, face4)), 0, box)
                                                                        ' Only corners face1 to face3 define the plane, and
                                                                        ' face4 only widens the extents box. A face whose
                                                                        ' four corners are not coplanar is therefore tested
                                                                        ' against the plane through its first three corners.
                                                                        Dim facePlane As Plane3D = New Plane3D(boxX(pc, face1), boxY(pc, face1), boxZ(pc, face1), boxX(pc, face2), boxY(pc, face2), boxZ(pc, face2), boxX(pc, face3), boxY(pc, face3), boxZ(pc, face3))
                                                                        ' crossPt is new for each face, so a miss never
                                                                        ' leaves a point from the previous face to be tested
                                                                        ' against this face's extents.
                                                                        Dim crossPt As Point3D = New Point3D()
                                                                        ' CalcCrossLinePlane returns -1 when the axis does
                                                                        ' not meet the plane. Only X and Y of the hit are
                                                                        ' checked against the face extents, with 0.1 slack;
                                                                        ' Z is not checked. For example, with a face
                                                                        ' spanning X 100 to 400, a hit at X 400.05 is kept
                                                                        ' and one at 400.2 is dropped.
                                                                        If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPt) <> -1 AndAlso (box.Xmin - tolerance <= crossPt.x And crossPt.x <= box.Xmax + tolerance) AndAlso (box.Ymin - tolerance <= crossPt.y And crossPt.y <= box.Ymax + tolerance) Then
                                                                            ' Distance is measured from the member's end point,
                                                                            ' not its start. Of all faces the axis crosses, the
                                                                            ' one nearest the far end wins, across every
                                                                            ' connecting member and every box piece.
                                                                            Dim dist As Double = CoordTool.PointPointDist3D(endX, endY, endZ, crossPt.x, crossPt.y, crossPt.z)
                                                                            ' Because the test is a strict greater-than, a tie
                                                                            ' keeps the earlier face. For example, two faces
                                                                            ' both 500 from the end point leave the first one
                                                                            ' found as nearPlane.
                                                                            If minDist > dist Then
                                                                                minDist = dist
                                                                                ' Only the plane coefficients are kept, because the
                                                                                ' face corners are reused for the next face.
                                                                                nearPlane = New Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Next
                                                            End If
                                                        End If
                                                    Next

                                                    ' Double.MaxValue is the marker for no acceptable
                                                    ' face. In that case this side is left uncut and its
                                                    ' flag stays False.
                                                    If minDist < Double.MaxValue Then
                                                        ' These are the plane coefficients of the chosen
                                                        ' face, passed straight into the coefficient
                                                        ' overload of CalcCrossLinePlane for each solid
                                                        ' edge.
                                                        Dim planeA As Double = nearPlane.NormalX
                                                        Dim planeB As Double = nearPlane.NormalY
                                                        Dim planeC As Double = nearPlane.NormalZ
                                                        Dim planeD As Double = nearPlane.Offset
                                                        ' Each start-side solid is cut against the same
                                                        ' single plane, so every solid of the member ends on
                                                        ' one common face.
                                                        For si As Integer = 1 To UBound(startSolids)
                                                            Dim solidNo As Integer = startSolids(si)
                                                            ' For a segment solid only point 1 is moved onto the
                                                            ' plane. For a box, each edge pn to pn+4 is cut and
                                                            ' point pn replaced. Points whose edge misses the
                                                            ' plane keep their old position.
                                                            If CInt(polyX(solidNo, 0)) = -1 Then
                                                                ' Worked example: for a segment from (0,0,0) to
                                                                ' (1000,0,0) and a chosen plane at x = 200, point 1
                                                                ' becomes (200,0,0) and point 2 stays at (1000,0,0).
                                                                If CoordTool.CalcCrossLinePlane(polyX(solidNo, 1), polyY(solidNo, 1), polyZ(solidNo, 1), polyX(solidNo, 2), polyY(solidNo, 2), polyZ(solidNo, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    poly.Solids(solidNo).Points(1).x = crossX
                                                                    poly.Solids(solidNo).Points(1).y = crossY
                                                                    poly.Solids(solidNo).Points(1).z = crossZ
                                                                End If
                                                            Else
                                                                ' The edges are 1-5, 2-6, 3-7 and 4-8. For example,
                                                                ' if the edge from (0,0,0) to (1000,0,0) meets a
                                                                ' plane at x = 150, point 1 becomes (150,0,0).
                                                                ' Points 5-8 are not touched on this side.
                                                                For pn As Integer = 1 To 4
                                                                    If CoordTool.CalcCrossLinePlane(polyX(solidNo, pn), polyY(solidNo, pn), polyZ(solidNo, pn), polyX(solidNo, pn + 4), polyY(solidNo, pn + 4), polyZ(solidNo, pn + 4), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                        poly.Solids(solidNo).Points(pn).x = crossX
                                                                        poly.Solids(solidNo).Points(pn).y = crossY
                                                                        poly.Solids(solidNo).Points(pn).z = crossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' Continue For moves on to side 2 as soon as the
                                                        ' start side is cut.
                                                        startCut = True
                                                        Continue For
                                                    End If
                                                End If

                                                '終点側
                                                If side = 2 AndAlso UBound(endConnects) > 0 Then
                                                    ' The end side gets its own nearPlane and minDist,
                                                    ' so the plane chosen for the start side cannot be
                                                    ' reused or beaten here.
                                                    Dim nearPlane As Plane3D = New Plane3D()
                                                    Dim minDist As Double = Double.MaxValue
                                                    For no As Integer = 1 To UBound(endConnects)
                                                        ' This applies the start side's skip rule using
                                                        ' endLinks(index). A connecting member is skipped
                                                        ' when this member's end link names it and its own
                                                        ' start or end link names this member. Both arrays
                                                        ' must again cover every connected record.
                                                        If Not (endLinks(index) = endConnects(no) And startLinks(endConnects(no)) = index) AndAlso Not (endLinks(index) = endConnects(no) And endLinks(endConnects(no)) = index) Then
                                                            Dim csx As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinSx
                                                            Dim csy As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinSy
                                                            Dim csz As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinSz
                                                            Dim cex As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinEx
                                                            Dim cey As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinEy
                                                            Dim cez As Double = Poly3D.AllData.PolygonArray(endConnects(no)).SinEz
                                                            ' endPoint, not startPoint, is tested against the
                                                            ' connecting member's axis ends for this side.
                                                            If Not IsPointNearAnyCorner(endPoint, csx, csy, csz, cex, cey, cez) Then
                                                                ' This uses the same save-and-restore around the box
                                                                ' call as the start side. AutoFlagE and Sigu.E have
                                                                ' already been read for this pass, but later
                                                                ' connecting members still rely on this member's
                                                                ' settings.
                                                                Dim savedKoban As KOBTHAIxStructure = SetDataClass.SetKOBAhai(FileFormat.KobanHatch)
                                                                Dim savedGroup As GGGSTAxStructure = SetDataClass.SetGGGsta(FileFormat.GirderGroupSettings)
                                                                Dim boxX(0, 0) As Double
                                                                Dim boxY(0, 0) As Double
                                                                Dim boxZ(0, 0) As Double
                                                                ' Boxes come from the connecting member in
                                                                ' endConnects. The whole KOBAhai table is passed, as
                                                                ' it is on the start side.
                                                                CalcSub.GetShariBoxCoordinate(Poly3D.AllData.KOBAhai, Poly3D.AllData.PolygonArray(endConnects(no)), boxX, boxY, boxZ)
                                                                FileFormat.KobanHatch = SetDataClass.SetKOBAhai(savedKoban)
                                                                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(savedGroup)

                                                                For pc As Integer = 1 To UBound(boxX, 1)
                                                                    ' Here pinFlag reflects Sigu.E only. The corner
                                                                    ' shift that follows works exactly like the start
                                                                    ' side's.
                                                                    If pinFlag Then
                                                                        Dim corners(8) As Point3D
                                                                        For cn As Integer = 1 To 8
                                                                            corners(cn) = New Point3D(boxX(pc, cn), boxY(pc, cn), boxZ(pc, cn))
                                                                        Next
                                                                        Dim moved(8) As Point3D
                                                                        For cn As Integer = 1 To 8
                                                                            Select Case cn
                                                                                Case 1
                                                                                    fromIdx = 1
                                                                                    toIdx = 2
                                                                                Case 2
                                                                                    fromIdx = 2
                                                                                    toIdx = 1
                                                                                Case 3
                                                                                    fromIdx = 3
                                                                                    toIdx = 4
                                                                                Case 4
                                                                                    fromIdx = 4
                                                                                    toIdx = 3
                                                                                Case 5
                                                                                    fromIdx = 5
                                                                                    toIdx = 6
                                                                                Case 6
                                                                                    fromIdx = 6
                                                                                    toIdx = 5
                                                                                Case 7
                                                                                    fromIdx = 7
                                                                                    toIdx = 8
                                                                                Case 8
                                                                                    fromIdx = 8
                                                                                    toIdx = 7
                                                                            End Select
                                                                            moved(fromIdx) = New Point3D()
                                                                            CoordTool.CalcMove3D(corners(fromIdx), corners(toIdx), corners(fromIdx), pinGap, moved(fromIdx))
                                                                        Next
                                                                        For cn As Integer = 1 To 8
                                                                            boxX(pc, cn) = moved(cn).x
                                                                            boxY(pc, cn) = moved(cn).y
                                                                            boxZ(pc, cn) = moved(cn).z
                                                                        Next
                                                                    End If

                                                                    ' The same two faces, 1-5-8-4 and 2-6-7-3, are the
                                                                    ' candidates on this side.
                                                                    For face As Integer = 1 To 2
                                                                        Select Case face
                                                                            Case 1
                                                                                face1 = 1
                                                                                face2 = 5
                                                                                face3 = 8
                                                                                face4 = 4
                                                                            Case 2
                                                                                face1 = 2
                                                                                face2 = 6
                                                                                face3 = 7
                                                                                face4 = 3
                                                                        End Select
                                                                        ' A fresh box is used per face, as on the start
                                                                        ' side, so the X/Y window covers only this face's
                                                                        ' four corners.
                                                                        Dim box As BoundingBox3D = New BoundingBox3D()
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face1), boxY(pc, face1), boxZ(pc, face1)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face2), boxY(pc, face2), boxZ(pc, face2)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face3), boxY(pc, face3), boxZ(pc, face3)), 0, box)
                                                                        CoordTool.MinMax3D(New Point3D(boxX(pc, face4), boxY(pc, face4), boxZ(pc, face4)), 0, box)
                                                                        ' The plane again comes from the first three face
                                                                        ' corners, with the fourth used only in the extents
                                                                        ' check.
                                                                        Dim facePlane As Plane3D = New Plane3D(boxX(pc, face1), boxY(pc, face1), boxZ(pc, face1), boxX(pc, face2), boxY(pc, face2), boxZ(pc, face2), boxX(pc, face3), boxY(pc, face3), boxZ(pc, face3))
                                                                        Dim crossPt As Point3D = New Point3D()
                                                                        If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPt) <> -1 AndAlso (box.Xmin - tolerance <= crossPt.x And crossPt.x <= box.Xmax + tolerance) AndAlso (box.Ymin - tolerance <= crossPt.y And crossPt.y <= box.Ymax + tolerance) Then
                                                                            ' This mirrors the start side: distance is measured
                                                                            ' from the start point, so the face nearest the
                                                                            ' opposite end of the member wins.
                                                                            Dim dist As Double = CoordTool.PointPointDist3D(startX, startY, startZ, crossPt.x, crossPt.y, crossPt.z)
                                                                            ' A tie keeps the first face found, matching the
                                                                            ' start side.
                                                                            If minDist > dist Then
                                                                                minDist = dist
                                                                                nearPlane = New Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Next
                                                            End If
                                                        End If
                                                    Next

                                                    ' If no face passed the extent test for any end
                                                    ' connection, the end side stays uncut and endCut
                                                    ' stays False.
                                                    If minDist < Double.MaxValue Then
                                                        Dim planeA As Double = nearPlane.NormalX
                                                        Dim planeB As Double = nearPlane.NormalY
                                                        Dim planeC As Double = nearPlane.NormalZ
                                                        Dim planeD As Double = nearPlane.Offset
                                                        ' polyX still holds the uncut coordinates here. Even
                                                        ' when the start side has already moved points 1-4
                                                        ' in poly.Solids, the end-side edges still run from
                                                        ' the original corners 1-4. For example, the edge
                                                        ' (0,0,0)-(1000,0,0) cut at x = 900 puts point 5 at
                                                        ' (900,0,0), whatever happened to point 1.
                                                        For si As Integer = 1 To UBound(endSolids)
                                                            Dim solidNo As Integer = endSolids(si)
                                                            ' On the end side a segment solid has point 2 moved.
                                                            ' A box has points 5-8 moved, using edges that start
                                                            ' at pn-4.
                                                            If CInt(polyX(solidNo, 0)) = -1 Then
                                                                ' The same segment edge from point 1 to point 2 is
                                                                ' used. On this side only point 2 is overwritten, so
                                                                ' a start-side cut on point 1 survives.
                                                                If CoordTool.CalcCrossLinePlane(polyX(solidNo, 1), polyY(solidNo, 1), polyZ(solidNo, 1), polyX(solidNo, 2), polyY(solidNo, 2), polyZ(solidNo, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    poly.Solids(solidNo).Points(2).x = crossX
                                                                    poly.Solids(solidNo).Points(2).y = crossY
                                                                    poly.Solids(solidNo).Points(2).z = crossZ
                                                                End If
                                                            Else
                                                                ' Worked example: for pn = 6 the edge runs from
                                                                ' corner 2 to corner 6, and only corner 6 is
                                                                ' replaced by the hit.
                                                                For pn As Integer = 5 To 8
                                                                    If CoordTool.CalcCrossLinePlane(polyX(solidNo, pn - 4), polyY(solidNo, pn - 4), polyZ(solidNo, pn - 4), polyX(solidNo, pn), polyY(solidNo, pn), polyZ(solidNo, pn), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                        poly.Solids(solidNo).Points(pn).x = crossX
                                                                        poly.Solids(solidNo).Points(pn).y = crossY
                                                                        poly.Solids(solidNo).Points(pn).z = crossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' Either side being cut on its own is enough for the
                                                        ' member to be added to result.
                                                        endCut = True
                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' The copy is made after the in-place edits, so it carries
                                        ' the trimmed solids.
                                        If startCut Or endCut Then
                                            ' count goes from 0 to 1 here, and result(1) is the
                                            ' only slot that is ever filled.
                                            count += 1
                                            result(count) = SetDataClass.SetPolygonData(poly)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' count is 0 or 1 here. When nothing was cut, the array keeps only the empty slot 0,
            ' and the merge below still runs with it.
            ReDim Preserve result(count)
            ' MergePolygonsIntoModel receives either the one-slot array holding an empty slot 0,
            ' or a two-slot array whose slot 1 holds the trimmed polygon.
            Poly3D.MergePolygonsIntoModel(result)
        End If

        ' With the flag on, UBound(result) = 1 means a cut was applied and UBound(result) = 0
        ' means none was. Because poly is ByRef, the caller's copy already carries any trimmed
        ' points.
        Return result
    End Function
#End Region

End Class
End Namespace
