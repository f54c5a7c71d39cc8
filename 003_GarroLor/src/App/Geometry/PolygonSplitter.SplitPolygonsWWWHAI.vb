Option Strict Off
Option Explicit On

Imports SCLib4
Imports GarroLor.CalcSub
Imports System.Math
Imports GarroLor.SlopeProcess
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.Poly3D
Imports GarroLor.ProjectManagement
Imports GarroLor.SetDataClass

Namespace App.Geometry
Partial Friend Class PolygonSplitter
#Region "yH~iG}"

    ''' <summary>
    ''' Extends the solid edges of one wall opening to the nearest beam or member face and merges
    ''' the changed polygons into the model. Nothing is done unless MemberFlags.ConnectFlags(8) is set and polygonIndex
    ''' appears in targetIndices from index 1 on. polygon is ByRef, so the moved points also reach the caller's
    ''' polygon. Returns Nothing when the flag is off. Otherwise it returns the changed polygons
    ''' from index 1, with index 0 never filled.
    ''' </summary>
    Private Shared Function SplitPolygons(ByVal polygonIndex As Integer, ByRef polygon As Polygon3DArrayxStructure, ByVal targetIndices() As Integer) As Polygon3DArrayxStructure()
        ' nePolys is what the caller gets back. Leaving it Nothing is how the flag-off path shows
        ' that no work was tried. Every flag-on path ends with at least the one-slot array from
        ' the final ReDim Preserve.
        Dim nePolys() As Polygon3DArrayxStructure = Nothing
        ' neNum is both the number of collected polygons and the index of the last filled slot,
        ' because filling starts at 1. It only grows in the final collection step, so it ends at
        ' 0, 1 or 2.
        Dim neNum As Integer = 0
        ' With the flag off, nePolys stays Nothing and MergePolygonsIntoModel is not called.
        If GarroLor.Poly3D.MemberFlags.ConnectFlags(8) = True Then
            ' Sized by PolygonCount, but this call fills at most two slots: polygon, then wpoly.
            ReDim nePolys(GarroLor.Poly3D.PolygonCount)
            ' hantei starts False. An empty targetIndices (UBound 0) or one with no match
            ' therefore skips the whole edit and still merges and returns a one-slot array.
            Dim hantei As Boolean = False
            ' Index 0 of targetIndices is never compared, so the list is read as 1-based.
            For h = 1 To UBound(targetIndices)
                ' In a single-line If, both statements after Then belong to it, so the loop ends
                ' only on a match.
                If targetIndices(h) = polygonIndex Then hantei = True : Exit For
            Next

            ' Every step below is nested. Any failed lookup or check falls straight through to the
            ' trim and merge with neNum still 0, and polygon is left as it came in.
            If hantei Then
                ' bbx, bby and bbz receive polygon's points, and tnx, tny and tnz receive wpoly's
                ' points, through SetPolygonPoint. They start as 1-by-1 two-dimensional arrays so
                ' the calls get arrays of the right rank.
                Dim bbx(0, 0) As Double
                Dim bby(0, 0) As Double
                Dim bbz(0, 0) As Double
                Dim tnx(0, 0) As Double
                Dim tny(0, 0) As Double
                Dim tnz(0, 0) As Double
                ' howai is the index in AllData.PolygonArray of the hatch polygon found by
                ' SearchPolyData. Every later step on wpoly is guarded by howai > 0.
                Dim howai As Integer
                ' wpoly is the hatch polygon edited alongside polygon. It leaves this method only
                ' as an element of the returned and merged array.
                Dim wpoly As Polygon3DArrayxStructure
                Dim datas As String
                ' hatchFound tells a real match apart from a WebWallHatch left over from an
                ' earlier call. The node chain below tests it before any edit is made.
                Dim hatchFound As Boolean = False
                ' Takes the first hatch record whose GID equals polygon.HaiRec. If none matches,
                ' WebWallHatch keeps whatever value it held before this call, and no edit is made.
                For ik = 1 To UBound(AllData.WWhai)
                    ' The search starts at index 1, so AllData.WWhai(0) is never considered. When
                    ' several records share a GroupId, Exit For makes the lowest index win.
                    If AllData.WWhai(ik).GroupId = polygon.HaiRec Then
                        ' WebWallHatch is not declared in this method, so the value set here stays
                        ' visible after the call. The steps below read its GroupId, WFugo, Corner,
                        ' and the NodeID and AutoFlag of its points.
                        WebWallHatch = SetWWWhai(AllData.WWhai(ik))
                        hatchFound = True
                        Exit For
                    End If
                Next

                ' A result above 0 means a matching hatch polygon was found. wpoly is then read
                ' and edited in step with polygon; at 0 only polygon is changed.
                howai = SearchPolyData({0, 2605}, WebWallHatch.GroupId, AllData.PolygonArray)
                ' This gives wpoly a defined starting value. Every read of it sits inside a howai
                ' > 0 branch that first assigns it from AllData.PolygonArray(howai).
                wpoly = Nothing
                ' datas is the hatch's WFugo with spaces removed. It is used only as the first
                ' argument to SetWWWstaData, whose nonzero result gates the geometry edit.
                datas = RemoveSpaces(WebWallHatch.WFugo)
                ' The hatch nodes map as follows: knNode from Point(1), knNode1 from Point(2),
                ' knNodec from Point(Corner) and knNode3 from Point(3). All four are later passed
                ' to ClassifyBuildLevel to choose watasi.
                Dim knNode As KEINODExStructure
                Dim knNode1, knNode2, knNodec, knNode3 As KEINODExStructure
                ' All four hatch nodes must resolve to a nonzero ID, or polygon is left as it is and
                ' nothing is collected.
                knNode = GetPolyNode(WebWallHatch.Point(1).NodeID)
                ' AndAlso stops here when no hatch matched, so a stale WebWallHatch goes no
                ' further than the first GetPolyNode call above.
                If hatchFound AndAlso knNode.ID <> 0 Then
                    knNode1 = GetPolyNode(WebWallHatch.Point(2).NodeID)
                    ' Each failed node lookup in this chain ends the edit with neNum still 0 and
                    ' polygon untouched.
                    If knNode1.ID <> 0 Then
                        ' Point(Corner) is read before Corner is compared with 4. Corner must
                        ' therefore already be a valid index into the hatch's Point array for any
                        ' hatch that gets this far.
                        knNodec = GetPolyNode(WebWallHatch.Point(WebWallHatch.Corner).NodeID)
                        If knNodec.ID <> 0 Then
                            knNode3 = GetPolyNode(WebWallHatch.Point(3).NodeID)
                            If knNode3.ID <> 0 Then
                                ' sx, sy and sh are passed along with knNode, and xxc, yyc and hhc
                                ' along with knNodec. The three empty strings fill the remaining
                                ' arguments of GetNodeCoordinates.
                                Dim sx As Integer = 0, sy As Integer = 0, sh As Integer = 0
                                Dim xx1 As Double = 0, yy1 As Double = 0, hh1 As Double = 0
                                Dim xxc As Integer = 0, yyc As Integer = 0, hhc As Integer = 0
                                Dim xx3 As Double = 0, yy3 As Double = 0, hh3 As Double = 0
                                ' Both coordinate lookups must succeed, and SetWWWstaData must
                                ' return nonzero, before any geometry is touched.
                                If GetNodeCoordinates(knNode, sx, sy, sh, "", "", "") Then
                                    ' This is checked only after knNode's lookup has succeeded. A
                                    ' False result leaves polygon unchanged and nothing is
                                    ' collected.
                                    If GetNodeCoordinates(knNodec, xxc, yyc, hhc, "", "", "") Then
                                        ' stano starts empty and is the second argument of
                                        ' SetWWWstaData. Only the call's return value is tested
                                        ' here.
                                        Dim stano As String = ""
                                        If SetWWWstaData(datas, stano) <> 0 Then
                                            ' This runs before either end is moved, so whatever
                                            ' SetPolygonPoint takes from polygon reflects its
                                            ' points as passed in.
                                            SetPolygonPoint(polygon, bbx, bby, bbz)
                                            ' When SearchPolyData returned 0, wpoly and the tnx,
                                            ' tny and tnz arrays stay as declared, and every wpoly
                                            ' step below is skipped.
                                            If howai > 0 Then
                                                ' wpoly is filled from AllData.PolygonArray(howai).
                                                ' The plane found below is later applied to it with
                                                ' the same edge pattern used for polygon.
                                                wpoly = SetPolygonData(AllData.PolygonArray(howai))
                                                ' As with bbx above, tnx, tny and tnz are filled
                                                ' from wpoly before any plane cut is applied to it.
                                                SetPolygonPoint(wpoly, tnx, tny, tnz)
                                            End If

                                            ' Only four-corner hatches are adjusted. Any other
                                            ' Corner value leaves hantei False, so nothing is
                                            ' collected.
                                            If WebWallHatch.Corner = 4 Then
                                                ' Each list starts with a placeholder at index 0.
                                                ' Real entries begin at 1, so UBound > 0 means at
                                                ' least one neighbour.
                                                Dim r1() As Integer = New Integer() {0}
                                                ' r2, r3 and r4 use the same placeholder layout as
                                                ' r1, so every search loop below starts at index 1.
                                                Dim r2() As Integer = New Integer() {0}
                                                Dim r3() As Integer = New Integer() {0}
                                                Dim r4() As Integer = New Integer() {0}
                                                ' Sorts the connected polygons by LineID and BUI.
                                                ' 2402/2502 with BUI 1 go to r1 and with BUI 3 to
                                                ' r3. 2702 with BUI 1 goes to r2 and with BUI 3 to
                                                ' r4. Other BUI values are dropped, and a repeated
                                                ' connection is listed twice.
                                                For j = 1 To UBound(polygon.Connect)
                                                    ' oyasu is the neighbour's index in
                                                    ' AllData.PolygonArray. The loop starts at 1, so
                                                    ' Connect(0) is never read. An empty Connect (UBound
                                                    ' 0) leaves all four lists holding only their
                                                    ' placeholder.
                                                    Dim oyasu As Integer = polygon.Connect(j).ConnectHaiRec
                                                    ' boatui takes the connection's BUI. BUI 1 feeds r1
                                                    ' and r2, which the Point(1) end searches, and BUI 3
                                                    ' feeds r3 and r4, which the Point(3) end searches.
                                                    Dim boatui As Integer = polygon.Connect(j).BUI
                                                    ' A neighbour whose LineID is none of RharID, RkobID
                                                    ' or SlabID matches no Case and is never searched.
                                                    Select Case AllData.PolygonArray(oyasu).LineID
                                                        Case GarroLor.CadLineID.RharID, GarroLor.CadLineID.RkobID
                                                            ' ConnectHaiRec is used directly as an index into
                                                            ' AllData.PolygonArray, so it must be a valid index
                                                            ' there.
                                                            If boatui = 3 Then ReDim Preserve r3(UBound(r3) + 1) : r3(UBound(r3)) = oyasu
                                                            ' Each match grows the list by one, and the new last
                                                            ' slot receives oyasu. For example, r1 = {0} becomes
                                                            ' {0, oyasu}, so UBound(r1) is then 1 and the r1
                                                            ' search runs.
                                                            If boatui = 1 Then ReDim Preserve r1(UBound(r1) + 1) : r1(UBound(r1)) = oyasu
                                                        ' SlabID neighbours fill r2 and r4. Those lists are
                                                        ' searched only when r1 or r3 gives no crossing.
                                                        Case GarroLor.CadLineID.SlabID
                                                            If boatui = 3 Then ReDim Preserve r4(UBound(r4) + 1) : r4(UBound(r4)) = oyasu
                                                            If boatui = 1 Then ReDim Preserve r2(UBound(r2) + 1) : r2(UBound(r2)) = oyasu
                                                    End Select
                                                Next

                                                ' watasi starts at 0, which blocks neither end,
                                                ' until ClassifyBuildLevel overwrites it.
                                                Dim watasi As Integer = 0
                                                ' hantei is reused from here on: it now means a
                                                ' plane was found and polygon was adjusted, not that polygonIndex was
                                                ' in targetIndices.
                                                hantei = False
                                                ' watasi = 3 skips the Point(1) end and watasi = 2
                                                ' skips the Point(3) end. Any other value allows
                                                ' both.
                                                watasi = ClassifyBuildLevel(WebWallHatch, knNode, knNode1, knNodec, knNode3)
                                                ' The centre line is built from solid polygon.SolidNum,
                                                ' while the edges moved below belong to solids 1 and
                                                ' 2.
                                                Dim ptv1 As New Point3D(polygon.Solids(polygon.SolidNum).Points(1).x, polygon.Solids(polygon.SolidNum).Points(1).y, polygon.Solids(polygon.SolidNum).Points(1).z)
                                                ' SolidNum selects which solid supplies the four
                                                ' corners, so that solid must have at least four
                                                ' points.
                                                Dim ptv2 As New Point3D(polygon.Solids(polygon.SolidNum).Points(2).x, polygon.Solids(polygon.SolidNum).Points(2).y, polygon.Solids(polygon.SolidNum).Points(2).z)
                                                Dim ptv3 As New Point3D(polygon.Solids(polygon.SolidNum).Points(3).x, polygon.Solids(polygon.SolidNum).Points(3).y, polygon.Solids(polygon.SolidNum).Points(3).z)
                                                Dim ptv4 As New Point3D(polygon.Solids(polygon.SolidNum).Points(4).x, polygon.Solids(polygon.SolidNum).Points(4).y, polygon.Solids(polygon.SolidNum).Points(4).z)
                                                ' ptc1 is the midpoint of vertices 1–2 and ptc2 of
                                                ' vertices 4–3. For example, (0,0,0) and (0,0,100)
                                                ' give (0,0,50). Each candidate plane is crossed
                                                ' with the line from ptc1 to ptc2.
                                                Dim ptc1 As New Point3D((ptv1.x + ptv2.x) / 2, (ptv1.y + ptv2.y) / 2, (ptv1.z + ptv2.z) / 2)
                                                ' The line from ptc1 to ptc2 runs from the side of
                                                ' vertices 1–2 to the side of vertices 3–4. Both
                                                ' ends test their candidate faces against this same
                                                ' line.
                                                Dim ptc2 As New Point3D((ptv4.x + ptv3.x) / 2, (ptv4.y + ptv3.y) / 2, (ptv4.z + ptv3.z) / 2)

                                                ' This block moves the end at vertices 1, 2, 5 and 6
                                                ' of solid 1. The block at Point(3) moves the end at
                                                ' 3, 4, 7 and 8.
                                                If WebWallHatch.Point(1).AutoFlag <> 0 Then
                                                    ' With watasi = 3 the whole Point(1) end is skipped,
                                                    ' its search included, so this end changes nothing.
                                                    If watasi <> 3 Then
                                                        ' These locals are declared again in the Point(3)
                                                        ' block, so neither end sees the other's plane
                                                        ' values.
                                                        Dim bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4, bb3x1, bb3y1, bb3z1, bb3x2, bb3y2, bb3z2 As Double
                                                        ' kax, kay, kaz1 and kaz2 hold the four plane values
                                                        ' of the best face found. They are read only when
                                                        ' kabv is True, which guarantees they were set.
                                                        Dim kaz1, kaz2, kaz3, kaz4, kax, kay As Double
                                                        Dim d3, ix, jx, iy, jy, iz, jz As Integer
                                                        Dim bbh As Double = 0
                                                        ' tx, ty and tz receive the centre-line crossing for
                                                        ' r1 faces, and cx, cy and cz for r2 faces. Only the
                                                        ' z values are compared.
                                                        Dim tx, ty, tz, cx, cy, cz As Double

                                                        ' kabv turns True at the first accepted crossing. It
                                                        ' decides both whether r2 is searched and whether
                                                        ' any vertex moves.
                                                        Dim kabv As Boolean = False
                                                        ' r1 faces take priority. r2 is searched only when
                                                        ' no r1 plane crossed the centre line.
                                                        If UBound(r1) > 0 Then
                                                            ' Keeps the plane whose crossing with the centre
                                                            ' line has the lowest z. Starting from MaxValue, the
                                                            ' first hit is always accepted.
                                                            Dim mindist = Double.MaxValue
                                                            ' Starting at 1 skips the placeholder in r1(0).
                                                            For ib = 1 To UBound(r1)
                                                                ' The arrays are declared again on each pass, so a
                                                                ' member without a companion cannot reuse the
                                                                ' previous member's points. The later reads at
                                                                ' columns up to 7 depend on SetPolygonPoint having
                                                                ' sized them.
                                                                Dim bbx3(0, 0) As Double
                                                                Dim bby3(0, 0) As Double
                                                                Dim bbz3(0, 0) As Double
                                                                ' The beam's own points are read first. They are
                                                                ' replaced by the next record's points when that
                                                                ' record is the matching 2405/2505 companion with
                                                                ' the same HaiRec.
                                                                SetPolygonPoint(AllData.PolygonArray(r1(ib)), bbx3, bby3, bbz3)
                                                                ' The companion is expected to sit right after the
                                                                ' beam record. This check stops a read past the end
                                                                ' of the array.
                                                                If r1(ib) + 1 <= UBound(AllData.PolygonArray) Then
                                                                    ' Only the two LineIDs that put a member into r1,
                                                                    ' RharID and RkobID, are checked for a companion
                                                                    ' record.
                                                                    Select Case AllData.PolygonArray(r1(ib)).LineID
                                                                        Case GarroLor.CadLineID.RharID
                                                                            ' The companion needs both the matching LineID and
                                                                            ' an equal HaiRec. If either differs, the member's
                                                                            ' own points are kept.
                                                                            If AllData.PolygonArray(r1(ib) + 1).LineID = GarroLor.CadLineID.RharFs Then
                                                                                If AllData.PolygonArray(r1(ib) + 1).HaiRec = AllData.PolygonArray(r1(ib)).HaiRec Then
                                                                                    SetPolygonPoint(AllData.PolygonArray(r1(ib) + 1), bbx3, bby3, bbz3)
                                                                                End If
                                                                            End If
                                                                        ' An RkobID member looks for an RkobFs companion in
                                                                        ' the same way.
                                                                        Case GarroLor.CadLineID.RkobID
                                                                            If AllData.PolygonArray(r1(ib) + 1).LineID = GarroLor.CadLineID.RkobFs Then
                                                                                If AllData.PolygonArray(r1(ib) + 1).HaiRec = AllData.PolygonArray(r1(ib)).HaiRec Then
                                                                                    SetPolygonPoint(AllData.PolygonArray(r1(ib) + 1), bbx3, bby3, bbz3)
                                                                                End If
                                                                            End If
                                                                        ' Case Else is empty, so any other LineID keeps the
                                                                        ' points already read.
                                                                        Case Else
                                                                    End Select
                                                                End If
                                                                ' Only row 1 is used, with vertices 3, 4 and 7
                                                                ' defining the face. The r3 search uses vertices 1,
                                                                ' 2 and 5.
                                                                ix = 3
                                                                ' ix, jx and iy hold the three vertex columns passed
                                                                ' to CalcMartinNewell for this face.
                                                                jx = 4
                                                                iy = 7
                                                                ' The loop runs once, for row 1. Unlike the r2
                                                                ' search, no other rows of the member are tried.
                                                                For by = 1 To 1
                                                                    ' The four values computed from three vertices are
                                                                    ' passed unchanged as the plane to
                                                                    ' CalcCrossLinePlane.
                                                                    CalcMartinNewell(bbx3(by, ix), bby3(by, ix), bbz3(by, ix), bbx3(by, jx), bby3(by, jx), bbz3(by, jx), bbx3(by, iy), bby3(by, iy), bbz3(by, iy), bb3x1, bb3y1, bb3z1, bb3z2)
                                                                    ' A result of -1 is treated as no crossing, and that
                                                                    ' plane is ignored. The last three outputs are the
                                                                    ' crossing's x, y and z, as the assignments below
                                                                    ' show.
                                                                    Dim tatemenhantei = CalcCrossLinePlane(ptc1.x, ptc1.y, ptc1.z, ptc2.x, ptc2.y, ptc2.z, bb3x1, bb3y1, bb3z1, bb3z2, tx, ty, tz)
                                                                    ' The test is strict, so of two faces crossing at
                                                                    ' the same z the first one found is kept. For
                                                                    ' crossings at z 120 then 80, the second replaces
                                                                    ' the first and mindist becomes 80.
                                                                    If tatemenhantei <> -1 AndAlso tz < mindist Then
                                                                        kabv = True
                                                                        ' The four plane values are stored together, so the
                                                                        ' later edge cuts use exactly the face that won.
                                                                        kax = bb3x1
                                                                        kay = bb3y1
                                                                        kaz1 = bb3z1
                                                                        kaz2 = bb3z2
                                                                        ' mindist is carried across all members of r1, so
                                                                        ' the winner is the lowest crossing over the whole
                                                                        ' list, not per member.
                                                                        mindist = tz
                                                                    End If
                                                                Next
                                                            Next
                                                        End If
                                                        ' Every row up to UBound − 2 is tried. Buzai2 ≠ 0
                                                        ' limits it to row 1, and the lowest crossing z over
                                                        ' all rows and members wins.
                                                        If UBound(r2) > 0 AndAlso kabv = False Then
                                                            ' This mindist is a new variable scoped to the r2
                                                            ' block. It starts again at Double.MaxValue rather
                                                            ' than continuing from the r1 search.
                                                            Dim mindist = Double.MaxValue
                                                            For ib = 1 To UBound(r2)
                                                                Dim bbx3(0, 0) As Double
                                                                Dim bby3(0, 0) As Double
                                                                Dim bbz3(0, 0) As Double
                                                                ' r2 members are read without looking for a
                                                                ' companion record, unlike r1 members.
                                                                SetPolygonPoint(AllData.PolygonArray(r2(ib)), bbx3, bby3, bbz3)
                                                                ' If UBound(bbx3) is 4, rows 1 and 2 are tried. At 2
                                                                ' or less the body never runs and the member
                                                                ' contributes no face.
                                                                For by = 1 To UBound(bbx3) - 2
                                                                    ' And evaluates both sides, but both are plain
                                                                    ' reads, so the effect is the same as AndAlso. With
                                                                    ' Buzai2 nonzero only row 1 is tried.
                                                                    If AllData.PolygonArray(r2(ib)).Buzai2 <> 0 And by > 1 Then Exit For
                                                                    ' Column 0 holds a count, and halving it picks the
                                                                    ' three vertices used. The Integer assignment rounds
                                                                    ' half to even: 8 gives 4 (vertices 5–7), 7 gives 4
                                                                    ' and 5 gives 2.
                                                                    d3 = bbx3(by, 0) / 2
                                                                    ' The three indices are consecutive, so d3 + 3 must
                                                                    ' stay within the row's columns. With a count of 8
                                                                    ' they are 5, 6 and 7.
                                                                    ix = d3 + 1 : jx = d3 + 2 : iy = d3 + 3
                                                                    CalcMartinNewell(bbx3(by, ix), bby3(by, ix), bbz3(by, ix), bbx3(by, jx), bby3(by, jx), bbz3(by, jx), bbx3(by, iy), bby3(by, iy), bbz3(by, iy), bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4)
                                                                    Dim tatenhantei = CalcCrossLinePlane(ptc1.x, ptc1.y, ptc1.z, ptc2.x, ptc2.y, ptc2.z, bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4, cx, cy, cz)
                                                                    ' mindist > cz is strict, so on equal z the earlier
                                                                    ' face is kept, as in the r1 search.
                                                                    If tatenhantei <> -1 AndAlso mindist > cz Then
                                                                        kabv = True
                                                                        kax = bb3Ten1
                                                                        kay = bb3Ten2
                                                                        kaz1 = bb3Ten3
                                                                        kaz2 = bb3Ten4
                                                                        mindist = cz
                                                                    End If
                                                                Next
                                                            Next
                                                        End If
                                                        ' Each edge is replaced by its crossing with the
                                                        ' chosen plane. Where CalcCrossLinePlane returns -1,
                                                        ' that vertex keeps its old position.
                                                        If kabv Then
                                                            ' by here is a Double holding the y of an edge's far
                                                            ' end. It is unrelated to the row counter named by
                                                            ' in the loops above, which belong to other blocks.
                                                            Dim ax, ay, az, bx, by, bz As Double
                                                            ' The edges are 1–4, 2–3, 5–8 and 6–7. Only the end
                                                            ' at vertices 1, 2, 5 and 6 moves here. Each edge
                                                            ' reads endpoints that no earlier step in this block
                                                            ' has changed.
                                                            ax = polygon.Solids(1).Points(1).x
                                                            ay = polygon.Solids(1).Points(1).y
                                                            az = polygon.Solids(1).Points(1).z
                                                            bx = polygon.Solids(1).Points(4).x
                                                            by = polygon.Solids(1).Points(4).y
                                                            bz = polygon.Solids(1).Points(4).z

                                                            Dim lx, ly, lz As Double
                                                            ' CalcCrossLinePlane takes the two edge endpoints
                                                            ' and the four plane values kept from the search,
                                                            ' and returns the crossing in lx, ly and lz.
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(1).x = lx
                                                                polygon.Solids(1).Points(1).y = ly
                                                                polygon.Solids(1).Points(1).z = lz
                                                            End If

                                                            ' This is the same cut for edge 2–3. The x, y and z
                                                            ' reads are interleaved but take the same values as
                                                            ' reading each point whole.
                                                            ax = polygon.Solids(1).Points(2).x
                                                            bx = polygon.Solids(1).Points(3).x
                                                            ay = polygon.Solids(1).Points(2).y
                                                            by = polygon.Solids(1).Points(3).y
                                                            az = polygon.Solids(1).Points(2).z
                                                            bz = polygon.Solids(1).Points(3).z
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(2).x = lx
                                                                polygon.Solids(1).Points(2).y = ly
                                                                polygon.Solids(1).Points(2).z = lz
                                                            End If

                                                            ' Edge 5–8 gets the same cut, and vertex 5 moves.
                                                            ax = polygon.Solids(1).Points(5).x
                                                            bx = polygon.Solids(1).Points(8).x
                                                            ay = polygon.Solids(1).Points(5).y
                                                            by = polygon.Solids(1).Points(8).y
                                                            az = polygon.Solids(1).Points(5).z
                                                            bz = polygon.Solids(1).Points(8).z
                                                            ' A -1 here leaves vertex 5 where it was, even if
                                                            ' vertex 1 on edge 1–4 has already moved.
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(5).x = lx
                                                                polygon.Solids(1).Points(5).y = ly
                                                                polygon.Solids(1).Points(5).z = lz
                                                            End If

                                                            ' Edge 6–7 completes the four, and vertex 6 moves.
                                                            ' Vertices 4, 3, 8 and 7 are left for the Point(3)
                                                            ' block.
                                                            ax = polygon.Solids(1).Points(6).x
                                                            bx = polygon.Solids(1).Points(7).x
                                                            ay = polygon.Solids(1).Points(6).y
                                                            by = polygon.Solids(1).Points(7).y
                                                            az = polygon.Solids(1).Points(6).z
                                                            bz = polygon.Solids(1).Points(7).z
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(6).x = lx
                                                                polygon.Solids(1).Points(6).y = ly
                                                                polygon.Solids(1).Points(6).z = lz
                                                            End If

                                                            ' Solid 2 vertices 1 and 2 are the midpoints of
                                                            ' solid 1 edges 1–5 and 2–6, so this must run after
                                                            ' the four moves. For example, x = 0 and x = 150
                                                            ' give 75.
                                                            polygon.Solids(2).Points(1).x = (polygon.Solids(1).Points(1).x + polygon.Solids(1).Points(5).x) / 2
                                                            polygon.Solids(2).Points(1).y = (polygon.Solids(1).Points(1).y + polygon.Solids(1).Points(5).y) / 2
                                                            polygon.Solids(2).Points(1).z = (polygon.Solids(1).Points(1).z + polygon.Solids(1).Points(5).z) / 2

                                                            polygon.Solids(2).Points(2).x = (polygon.Solids(1).Points(2).x + polygon.Solids(1).Points(6).x) / 2
                                                            polygon.Solids(2).Points(2).y = (polygon.Solids(1).Points(2).y + polygon.Solids(1).Points(6).y) / 2
                                                            polygon.Solids(2).Points(2).z = (polygon.Solids(1).Points(2).z + polygon.Solids(1).Points(6).z) / 2
                                                            ' wpoly is cut by the same plane, so the hatch
                                                            ' polygon ends where the opening does.
                                                            If howai > 0 Then
                                                                ' ax2 through bz2 are separate from ax through bz,
                                                                ' but lx, ly and lz are shared. Each successful call
                                                                ' overwrites them before they are read.
                                                                Dim ax2, ay2, az2, bx2, by2, bz2 As Double
                                                                ax2 = wpoly.Solids(1).Points(1).x
                                                                bx2 = wpoly.Solids(1).Points(4).x
                                                                ay2 = wpoly.Solids(1).Points(1).y
                                                                by2 = wpoly.Solids(1).Points(4).y
                                                                az2 = wpoly.Solids(1).Points(1).z
                                                                bz2 = wpoly.Solids(1).Points(4).z
                                                                ' A -1 result leaves wpoly's vertex 1 in place even
                                                                ' if polygon's vertex 1 moved, so the two can end up
                                                                ' cut differently.
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(1).x = lx
                                                                    wpoly.Solids(1).Points(1).y = ly
                                                                    wpoly.Solids(1).Points(1).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(2).x
                                                                bx2 = wpoly.Solids(1).Points(3).x
                                                                ay2 = wpoly.Solids(1).Points(2).y
                                                                by2 = wpoly.Solids(1).Points(3).y
                                                                az2 = wpoly.Solids(1).Points(2).z
                                                                bz2 = wpoly.Solids(1).Points(3).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(2).x = lx
                                                                    wpoly.Solids(1).Points(2).y = ly
                                                                    wpoly.Solids(1).Points(2).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(5).x
                                                                bx2 = wpoly.Solids(1).Points(8).x
                                                                ay2 = wpoly.Solids(1).Points(5).y
                                                                by2 = wpoly.Solids(1).Points(8).y
                                                                az2 = wpoly.Solids(1).Points(5).z
                                                                bz2 = wpoly.Solids(1).Points(8).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(5).x = lx
                                                                    wpoly.Solids(1).Points(5).y = ly
                                                                    wpoly.Solids(1).Points(5).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(6).x
                                                                bx2 = wpoly.Solids(1).Points(7).x
                                                                ay2 = wpoly.Solids(1).Points(6).y
                                                                by2 = wpoly.Solids(1).Points(7).y
                                                                az2 = wpoly.Solids(1).Points(6).z
                                                                bz2 = wpoly.Solids(1).Points(7).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(6).x = lx
                                                                    wpoly.Solids(1).Points(6).y = ly
                                                                    wpoly.Solids(1).Points(6).z = lz
                                                                End If

                                                                ' As for polygon, wpoly's solid 2 vertices 1 and 2
                                                                ' are rebuilt from the moved solid 1 vertices, so
                                                                ' this must follow the four cuts above.
                                                                wpoly.Solids(2).Points(1).x = (wpoly.Solids(1).Points(1).x + wpoly.Solids(1).Points(5).x) / 2
                                                                wpoly.Solids(2).Points(1).y = (wpoly.Solids(1).Points(1).y + wpoly.Solids(1).Points(5).y) / 2
                                                                wpoly.Solids(2).Points(1).z = (wpoly.Solids(1).Points(1).z + wpoly.Solids(1).Points(5).z) / 2

                                                                wpoly.Solids(2).Points(2).x = (wpoly.Solids(1).Points(2).x + wpoly.Solids(1).Points(6).x) / 2
                                                                wpoly.Solids(2).Points(2).y = (wpoly.Solids(1).Points(2).y + wpoly.Solids(1).Points(6).y) / 2
                                                                wpoly.Solids(2).Points(2).z = (wpoly.Solids(1).Points(2).z + wpoly.Solids(1).Points(6).z) / 2

                                                            End If
                                                            ' Set as soon as a plane is found, even if every
                                                            ' edge crossing returned -1.
                                                            hantei = True
                                                        End If
                                                    End If
                                                End If

                                                ' This end runs whether or not the Point(1) end
                                                ' changed anything, and both ends may adjust the
                                                ' same call.
                                                If WebWallHatch.Point(3).AutoFlag <> 0 Then
                                                    ' With watasi = 2 this end is skipped. A watasi of 3
                                                    ' skips only the other end, so no single value
                                                    ' blocks both ends.
                                                    If watasi <> 2 Then
                                                        Dim bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4, bb3x1, bb3y1, bb3z1, bb3x2, bb3y2, bb3z2 As Double
                                                        Dim kaz1, kaz2, kaz3, kaz4, kax, kay As Double
                                                        Dim d3, ix, jx, iy, jy, iz, jz As Integer
                                                        Dim bbh As Double = 0
                                                        ' tx through tz serve the r3 search and cx through
                                                        ' cz the r4 search, as at the Point(1) end.
                                                        Dim tx, ty, tz, cx, cy, cz As Double

                                                        ' kabv is a new local here, so this end still
                                                        ' searches when the Point(1) end has already found a
                                                        ' plane.
                                                        Dim kabv As Boolean = False
                                                        ' r3 faces take priority over r4, as r1 does over
                                                        ' r2.
                                                        If UBound(r3) > 0 Then
                                                            ' Double.MinValue is the most negative Double, so
                                                            ' the first crossing is always accepted. This end
                                                            ' keeps the highest z, while the Point(1) end keeps
                                                            ' the lowest.
                                                            Dim maxdist = Double.MinValue
                                                            ' r3 is walked from index 1, with the same companion
                                                            ' check as the r1 search.
                                                            For ib = 1 To UBound(r3)
                                                                Dim bbx3(0, 0) As Double
                                                                Dim bby3(0, 0) As Double
                                                                Dim bbz3(0, 0) As Double
                                                                SetPolygonPoint(AllData.PolygonArray(r3(ib)), bbx3, bby3, bbz3)
                                                                ' This bound check guards the r3(ib) + 1 reads, just
                                                                ' as in the r1 search.
                                                                If r3(ib) + 1 <= UBound(AllData.PolygonArray) Then
                                                                    Select Case AllData.PolygonArray(r3(ib)).LineID
                                                                        Case GarroLor.CadLineID.RharID
                                                                            If AllData.PolygonArray(r3(ib) + 1).LineID = GarroLor.CadLineID.RharFs Then
                                                                                If AllData.PolygonArray(r3(ib) + 1).HaiRec = AllData.PolygonArray(r3(ib)).HaiRec Then
                                                                                    SetPolygonPoint(AllData.PolygonArray(r3(ib) + 1), bbx3, bby3, bbz3)
                                                                                End If
                                                                            End If
                                                                        Case GarroLor.CadLineID.RkobID
                                                                            If AllData.PolygonArray(r3(ib) + 1).LineID = GarroLor.CadLineID.RkobFs Then
                                                                                If AllData.PolygonArray(r3(ib) + 1).HaiRec = AllData.PolygonArray(r3(ib)).HaiRec Then
                                                                                    SetPolygonPoint(AllData.PolygonArray(r3(ib) + 1), bbx3, bby3, bbz3)
                                                                                End If
                                                                            End If
                                                                        Case Else
                                                                    End Select
                                                                End If
                                                                ix = 1
                                                                jx = 2
                                                                iy = 5
                                                                ' Only row 1 is tried for r3 members, as for r1
                                                                ' members.
                                                                For by = 1 To 1
                                                                    CalcMartinNewell(bbx3(by, ix), bby3(by, ix), bbz3(by, ix), bbx3(by, jx), bby3(by, jx), bbz3(by, jx), bbx3(by, iy), bby3(by, iy), bbz3(by, iy), bb3x1, bb3y1, bb3z1, bb3z2)
                                                                    Dim tatemenhantei = CalcCrossLinePlane(ptc1.x, ptc1.y, ptc1.z, ptc2.x, ptc2.y, ptc2.z, bb3x1, bb3y1, bb3z1, bb3z2, tx, ty, tz)
                                                                    ' For crossings at z 80 then 120, the second
                                                                    ' replaces the first and maxdist becomes 120. On
                                                                    ' equal z the first is kept, because the test is
                                                                    ' strict.
                                                                    If tatemenhantei <> -1 AndAlso maxdist < tz Then
                                                                        kabv = True
                                                                        kax = bb3x1
                                                                        kay = bb3y1
                                                                        kaz1 = bb3z1
                                                                        kaz2 = bb3z2
                                                                        maxdist = tz
                                                                    End If
                                                                Next
                                                            Next
                                                        End If
                                                        ' Unlike the r2 search, every row uses its vertices
                                                        ' 1, 2 and 3 as the face. There is no count-based
                                                        ' offset here.
                                                        If UBound(r4) > 0 AndAlso kabv = False Then
                                                            ' This maxdist is scoped to the r4 block and
                                                            ' restarts at Double.MinValue.
                                                            Dim maxdist = Double.MinValue
                                                            For ib = 1 To UBound(r4)
                                                                Dim bbx3(0, 0) As Double
                                                                Dim bby3(0, 0) As Double
                                                                ' Fresh arrays for each member, as in the other
                                                                ' searches.
                                                                Dim bbz3(0, 0) As Double
                                                                SetPolygonPoint(AllData.PolygonArray(r4(ib)), bbx3, bby3, bbz3)
                                                                ' The row bound and the Buzai2 limit work as in the
                                                                ' r2 search. For example, UBound 5 tries rows 1 to
                                                                ' 3.
                                                                For by = 1 To UBound(bbx3) - 2
                                                                    If AllData.PolygonArray(r4(ib)).Buzai2 <> 0 And by > 1 Then Exit For
                                                                    ix = 1 : jx = 2 : iy = 3
                                                                    CalcMartinNewell(bbx3(by, ix), bby3(by, ix), bbz3(by, ix), bbx3(by, jx), bby3(by, jx), bbz3(by, jx), bbx3(by, iy), bby3(by, iy), bbz3(by, iy), bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4)
                                                                    Dim tatenhantei = CalcCrossLinePlane(ptc1.x, ptc1.y, ptc1.z, ptc2.x, ptc2.y, ptc2.z, bb3Ten1, bb3Ten2, bb3Ten3, bb3Ten4, cx, cy, cz)
                                                                    ' The highest crossing z over all r4 rows and
                                                                    ' members wins.
                                                                    If tatenhantei <> -1 AndAlso maxdist < cz Then
                                                                        kabv = True
                                                                        kax = bb3Ten1
                                                                        kay = bb3Ten2
                                                                        kaz1 = bb3Ten3
                                                                        kaz2 = bb3Ten4
                                                                        maxdist = cz
                                                                    End If
                                                                Next
                                                            Next
                                                        End If
                                                        ' Moves vertices 4, 3, 8 and 7, the opposite ends of
                                                        ' the same four edges. Vertex 1 may already have
                                                        ' moved along edge 1–4, so the line stays the same
                                                        ' unless the two ends coincide.
                                                        If kabv Then
                                                            Dim ax, ay, az, bx, by, bz As Double
                                                            ax = polygon.Solids(1).Points(1).x
                                                            ay = polygon.Solids(1).Points(1).y
                                                            az = polygon.Solids(1).Points(1).z
                                                            bx = polygon.Solids(1).Points(4).x
                                                            by = polygon.Solids(1).Points(4).y
                                                            bz = polygon.Solids(1).Points(4).z

                                                            Dim lx, ly, lz As Double
                                                            ' Only vertex 4 is written here. Vertex 1 is read as
                                                            ' the line's other end and keeps whatever the
                                                            ' Point(1) block gave it.
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(4).x = lx
                                                                polygon.Solids(1).Points(4).y = ly
                                                                polygon.Solids(1).Points(4).z = lz
                                                            End If

                                                            ' Edge 2–3 now moves vertex 3, using vertex 2 as it
                                                            ' stands after the Point(1) block.
                                                            ax = polygon.Solids(1).Points(2).x
                                                            bx = polygon.Solids(1).Points(3).x
                                                            ay = polygon.Solids(1).Points(2).y
                                                            by = polygon.Solids(1).Points(3).y
                                                            az = polygon.Solids(1).Points(2).z
                                                            bz = polygon.Solids(1).Points(3).z
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(3).x = lx
                                                                polygon.Solids(1).Points(3).y = ly
                                                                polygon.Solids(1).Points(3).z = lz
                                                            End If

                                                            ' Edge 5–8 now moves vertex 8, with vertex 5 as the
                                                            ' fixed end.
                                                            ax = polygon.Solids(1).Points(5).x
                                                            bx = polygon.Solids(1).Points(8).x
                                                            ay = polygon.Solids(1).Points(5).y
                                                            by = polygon.Solids(1).Points(8).y
                                                            az = polygon.Solids(1).Points(5).z
                                                            bz = polygon.Solids(1).Points(8).z
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(8).x = lx
                                                                polygon.Solids(1).Points(8).y = ly
                                                                polygon.Solids(1).Points(8).z = lz
                                                            End If

                                                            ' Edge 6–7 moves vertex 7, the last of this end's
                                                            ' four vertices.
                                                            ax = polygon.Solids(1).Points(6).x
                                                            bx = polygon.Solids(1).Points(7).x
                                                            ay = polygon.Solids(1).Points(6).y
                                                            by = polygon.Solids(1).Points(7).y
                                                            az = polygon.Solids(1).Points(6).z
                                                            bz = polygon.Solids(1).Points(7).z
                                                            If CalcCrossLinePlane(ax, ay, az, bx, by, bz, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                polygon.Solids(1).Points(7).x = lx
                                                                polygon.Solids(1).Points(7).y = ly
                                                                polygon.Solids(1).Points(7).z = lz
                                                            End If

                                                            ' Solid 2 vertices 3 and 4 are the midpoints of
                                                            ' edges 3–7 and 4–8, and must follow the moves
                                                            ' above.
                                                            polygon.Solids(2).Points(3).x = (polygon.Solids(1).Points(3).x + polygon.Solids(1).Points(7).x) / 2
                                                            polygon.Solids(2).Points(3).y = (polygon.Solids(1).Points(3).y + polygon.Solids(1).Points(7).y) / 2
                                                            polygon.Solids(2).Points(3).z = (polygon.Solids(1).Points(3).z + polygon.Solids(1).Points(7).z) / 2

                                                            ' Vertex 4 of solid 2 is the midpoint of the current
                                                            ' vertices 4 and 8. For example, z = 20 and z = 60
                                                            ' give 40.
                                                            polygon.Solids(2).Points(4).x = (polygon.Solids(1).Points(4).x + polygon.Solids(1).Points(8).x) / 2
                                                            polygon.Solids(2).Points(4).y = (polygon.Solids(1).Points(4).y + polygon.Solids(1).Points(8).y) / 2
                                                            polygon.Solids(2).Points(4).z = (polygon.Solids(1).Points(4).z + polygon.Solids(1).Points(8).z) / 2
                                                            ' The same four edges of wpoly are cut by this end's
                                                            ' plane, and its solid 2 vertices 3 and 4 are then
                                                            ' recomputed.
                                                            If howai > 0 Then
                                                                ' The wpoly cut mirrors polygon's and uses this
                                                                ' end's plane. wpoly vertices 4, 3, 8 and 7 move,
                                                                ' while 1, 2, 5 and 6 keep what the Point(1) block
                                                                ' set.
                                                                Dim ax2, ay2, az2, bx2, by2, bz2 As Double
                                                                ax2 = wpoly.Solids(1).Points(1).x
                                                                bx2 = wpoly.Solids(1).Points(4).x
                                                                ay2 = wpoly.Solids(1).Points(1).y
                                                                by2 = wpoly.Solids(1).Points(4).y
                                                                az2 = wpoly.Solids(1).Points(1).z
                                                                bz2 = wpoly.Solids(1).Points(4).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(4).x = lx
                                                                    wpoly.Solids(1).Points(4).y = ly
                                                                    wpoly.Solids(1).Points(4).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(2).x
                                                                bx2 = wpoly.Solids(1).Points(3).x
                                                                ay2 = wpoly.Solids(1).Points(2).y
                                                                by2 = wpoly.Solids(1).Points(3).y
                                                                az2 = wpoly.Solids(1).Points(2).z
                                                                bz2 = wpoly.Solids(1).Points(3).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(3).x = lx
                                                                    wpoly.Solids(1).Points(3).y = ly
                                                                    wpoly.Solids(1).Points(3).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(5).x
                                                                bx2 = wpoly.Solids(1).Points(8).x
                                                                ay2 = wpoly.Solids(1).Points(5).y
                                                                by2 = wpoly.Solids(1).Points(8).y
                                                                az2 = wpoly.Solids(1).Points(5).z
                                                                bz2 = wpoly.Solids(1).Points(8).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(8).x = lx
                                                                    wpoly.Solids(1).Points(8).y = ly
                                                                    wpoly.Solids(1).Points(8).z = lz
                                                                End If

                                                                ax2 = wpoly.Solids(1).Points(6).x
                                                                bx2 = wpoly.Solids(1).Points(7).x
                                                                ay2 = wpoly.Solids(1).Points(6).y
                                                                by2 = wpoly.Solids(1).Points(7).y
                                                                az2 = wpoly.Solids(1).Points(6).z
                                                                bz2 = wpoly.Solids(1).Points(7).z
                                                                If CalcCrossLinePlane(ax2, ay2, az2, bx2, by2, bz2, kax, kay, kaz1, kaz2, lx, ly, lz) <> -1 Then
                                                                    wpoly.Solids(1).Points(7).x = lx
                                                                    wpoly.Solids(1).Points(7).y = ly
                                                                    wpoly.Solids(1).Points(7).z = lz
                                                                End If

                                                                ' wpoly's solid 2 vertex 3 is recomputed after its
                                                                ' four cuts, as for polygon's solid 2.
                                                                wpoly.Solids(2).Points(3).x = (wpoly.Solids(1).Points(3).x + wpoly.Solids(1).Points(7).x) / 2
                                                                wpoly.Solids(2).Points(3).y = (wpoly.Solids(1).Points(3).y + wpoly.Solids(1).Points(7).y) / 2
                                                                wpoly.Solids(2).Points(3).z = (wpoly.Solids(1).Points(3).z + wpoly.Solids(1).Points(7).z) / 2

                                                                ' wpoly's solid 2 vertex 4 follows its moved
                                                                ' vertices 4 and 8. This is the last step before
                                                                ' this end marks success.
                                                                wpoly.Solids(2).Points(4).x = (wpoly.Solids(1).Points(4).x + wpoly.Solids(1).Points(8).x) / 2
                                                                wpoly.Solids(2).Points(4).y = (wpoly.Solids(1).Points(4).y + wpoly.Solids(1).Points(8).y) / 2
                                                                wpoly.Solids(2).Points(4).z = (wpoly.Solids(1).Points(4).z + wpoly.Solids(1).Points(8).z) / 2

                                                            End If
                                                            ' This is set whenever this end found a plane, so
                                                            ' hantei is True if either end did.
                                                            hantei = True
                                                        End If
                                                    End If
                                                End If

                                                ' Collected only when at least one end found a
                                                ' plane. polygon comes first, then wpoly when howai > 0.
                                                If hantei Then
                                                    ' neNum goes to 1 for polygon, and to 2 when wpoly
                                                    ' is added, so slots 1 and 2 are the only ones ever
                                                    ' filled.
                                                    neNum += 1
                                                    ' polygon is stored after both ends have edited it,
                                                    ' through SetPolygonData, the same routine that read
                                                    ' wpoly from AllData.PolygonArray(howai).
                                                    nePolys(neNum) = SetPolygonData(polygon)
                                                    ' wpoly is collected only when a hatch polygon was
                                                    ' found, and always after polygon.
                                                    If howai > 0 Then
                                                        neNum += 1
                                                        nePolys(neNum) = SetPolygonData(wpoly)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Trims to the filled count. With nothing collected, only the unused slot 0 remains,
            ' and the merge still runs on that array.
            ReDim Preserve nePolys(neNum)
            ' Slot 0 is a default element created by ReDim and never assigned, and it is part of
            ' what MergePolygonsIntoModel receives.
            MergePolygonsIntoModel(nePolys)
        End If
        ' Returns Nothing with the flag off. Otherwise it returns an array of neNum + 1 elements,
        ' so 1, 2 or 3 long, with the collected polygons at indices 1 and 2.
        Return nePolys
    End Function
#End Region

End Class
End Namespace
