Option Strict Off
Option Explicit On

Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' Clips the solids of poly and of its 2305 pair to the heights of the polygons it connects to,
    ''' first at the bottom end and then at the top end. The changed polygons are collected, merged
    ''' into the model and returned. Returns Nothing when MemberFlags.ConnectFlags(2) is off, and also when
    ''' no usable ColumnCoreHatch is found; in that second case nothing is merged. Because poly is
    ''' ByRef, the caller's copy is clipped as well.
    ''' </summary>
    Private Shared Function ClipPolygonToSolids(ByVal polyNo As Integer, ByRef poly As FileFormat.Polygon3DArrayxStructure, _
                                                ByVal targetNos() As Integer) As FileFormat.Polygon3DArrayxStructure()

        ' bIx to bIz and tIx to tIz receive the coordinates of the bottom and top nodes from
        ' GetNodeCoordinates. Each call's Boolean result decides whether clipping goes on. Because
        ' they are Integer, bIz reaches SetCCCstaData as a whole number.
        Dim bIx, bIy, bIz As Integer
        Dim tIx, tIy, tIz As Integer

        ' The suffixes 1 to 5 match the five clip cases below. 1 is a bottom clip at a 2402 hit, 2
        ' at a 2102 base, 3 at a 2002 polygon, 4 is the bottom 2402 search without a 2302 clip,
        ' and 5 is the top clip.
        Dim rgA1, rgB1, rgC1, rgD1, hitX1, hitY1, hitZ1 As Double
        ' For case 1, lvA1 to lvD1 receive the coefficients of the horizontal clip plane from
        ' CalcMartinNewell. dX1 to dZ1 take the new point of a line solid of poly, and dLX1 to
        ' dLZ1 take each moved box corner. qX1 and qLX1 do the same for pairPoly.
        Dim lvA1, lvB1, lvC1, lvD1 As Double
        Dim dX1, dY1, dZ1, dLX1, dLY1, dLZ1, qX1, qY1, qZ1, qLX1, qLY1, qLZ1 As Double

        ' Case 2 uses the same roles: plane coefficients, then the moved points of poly and of
        ' pairPoly.
        Dim lvA2, lvB2, lvC2, lvD2 As Double
        Dim dX2, dY2, dZ2, dLX2, dLY2, dLZ2, qX2, qY2, qZ2, qLX2, qLY2, qLZ2 As Double

        ' Case 3 uses the same roles. Unlike the other cases, its moved points are also copied
        ' into ptX/ptY/ptZ and pairX/pairY/pairZ.
        Dim lvA3, lvB3, lvC3, lvD3 As Double
        Dim dX3, dY3, dZ3, dLX3, dLY3, dLZ3, qX3, qY3, qZ3, qLX3, qLY3, qLZ3 As Double

        ' In case 4, rgA4 to rgD4 hold the plane through columns 1, 2 and 5 of a row, and rg2A4 to
        ' rg2D4 hold the plane through columns 3, 4 and 7. hitX4 to hitZ4 receive where the member
        ' axis meets the first plane.
        Dim rgA4, rgB4, rgC4, rgD4, rg2A4, rg2B4, rg2C4, rg2D4, hitX4, hitY4, hitZ4 As Double
        Dim lvA4, lvB4, lvC4, lvD4 As Double
        Dim dX4, dY4, dZ4, dLX4, dLY4, dLZ4, qX4, qY4, qZ4, qLX4, qLY4, qLZ4 As Double

        ' In case 5, rgA5 to rgD5 hold the plane through columns 3, 4 and 7 of a top row, and
        ' hitX5 to hitZ5 receive where the axis meets it.
        Dim rgA5, rgB5, rgC5, rgD5, rg2A5, rg2B5, rg2C5, rg2D5, hitX5, hitY5, hitZ5 As Double
        ' altA5 to altD5 are copied into lvA5 to lvD5 only when foundPlane5 is set.
        Dim lvA5, lvB5, lvC5, lvD5, altA5, altB5, altC5, altD5 As Double
        Dim dX5, dY5, dZ5, dLX5, dLY5, dLZ5, qX5, qY5, qZ5, qLX5, qLY5, qLZ5 As Double

        ' The array is allocated only inside the ConnectFlags(2) branch, so this initial Nothing
        ' is what the caller gets when that flag is off.
        Dim result() As FileFormat.Polygon3DArrayxStructure = Nothing
        ' resultCount is the index of the last filled slot, not a count from zero. After the final
        ' ReDim, UBound(result) equals it. For example, poly plus its pair gives 2.
        Dim resultCount As Integer = 0

        ' When this flag is off, nothing is clipped or merged and result stays Nothing.
        If Poly3D.MemberFlags.ConnectFlags(2) Then
            ' Slot 0 is never filled, because resultCount is raised before each store. At most
            ' three polygons are added, so PolygonCount + 1 slots leave room to spare; the ReDim
            ' further down trims the array.
            result = New FileFormat.Polygon3DArrayxStructure(Poly3D.PolygonCount) {}
            ' hit first records whether polyNo appears in targetNos. It is reused further down for
            ' a second meaning.
            Dim hit As Boolean = False
            Dim ptX(,), ptY(,), ptZ(,) As Double
            Dim pairX(,), pairY(,), pairZ(,) As Double
            Dim pairNo As Integer
            Dim pairPoly As FileFormat.Polygon3DArrayxStructure
            Dim fugo As String
            Dim bNode, tNode As FileFormat.KEINODExStructure
            Dim idx2002, idx2102, idx2302 As Integer
            Dim bottomNos(), topNos() As Integer

            '対象ポリゴンか確認
            For tn As Integer = 1 To UBound(targetNos, 1)
                ' The search starts at index 1, so targetNos(0) is never compared. A duplicate
                ' entry changes nothing, because the loop exits on the first match. When polyNo is
                ' absent, no clipping happens, but the merge below still runs on an empty result.
                If targetNos(tn) = polyNo Then
                    hit = True
                    Exit For
                End If
            Next

            ' These start as 1-by-1 arrays. Later code indexes them at row 1, columns 1 to 4, so
            ' it depends on SetPolygonPoint to size them.
            If hit Then
                ' Each of the six point arrays must exist before SetPolygonPoint is called,
                ' because it is handed the arrays themselves to fill.
                ptX = New Double(0, 0) {}
                ptY = New Double(0, 0) {}
                ptZ = New Double(0, 0) {}
                pairX = New Double(0, 0) {}
                pairY = New Double(0, 0) {}
                pairZ = New Double(0, 0) {}

                ' The hatch starts empty, so a polygon with no CChai record returns Nothing below.
                FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure
                ' Index 0 of CChai is skipped. The first record whose GroupId equals poly.HaiRec
                ' wins, and later records with the same GroupId are ignored.
                For cn As Integer = 1 To UBound(Poly3D.AllData.CChai, 1)
                    If Poly3D.AllData.CChai(cn).GroupId = poly.HaiRec Then
                        ' ColumnCoreHatch is a shared field on FileFormat, not a local. It is
                        ' overwritten on each call that reaches this point and keeps its value
                        ' after the function returns. Its AutoFlagB, AutoFlagT and TNodeID are
                        ' read again in the clip conditions below.
                        FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(cn))
                        Exit For
                    End If
                Next
                ' Both early returns leave before the ReDim and before MergePolygonsIntoModel. The
                ' array allocated above is dropped, and poly has not yet been changed.
                If FileFormat.ColumnCoreHatch Is Nothing Then
                    Return Nothing
                End If
                ' A GroupId of 0 is treated the same as a missing hatch. This covers the empty
                ' hatch that was assigned before the search, when no CChai record matched.
                If FileFormat.ColumnCoreHatch.GroupId = 0 Then
                    Return Nothing
                End If

                ' pairNo is 0 when no 2305 polygon has this GID. Every later pairPoly step is
                ' guarded by pairNo > 0.
                pairNo = SetDataClass.SearchPolyData(New Integer() {0, 2305}, FileFormat.ColumnCoreHatch.GroupId, Poly3D.AllData.PolygonArray)
                ' pairPoly is given a value only when pairNo > 0. This reset keeps any older value
                ' from reaching result.
                pairPoly = Nothing
                ' Spaces are removed from the symbol before it is passed to SetCCCstaData.
                fugo = SCLib4.RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo)
                ' A node whose ID is 0 is treated as not found by the check that follows.
                bNode = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                ' The clipping runs only when both end nodes exist, both coordinates resolve and
                ' SetCCCstaData gives a nonzero result for the bottom height. Any failed check
                ' skips all clipping, but the merge still runs.
                If bNode.ID <> 0 Then
                    ' tNode is looked up only after bNode passes. Its coordinates must resolve for
                    ' clipping to run, even though only bottom values are used.
                    tNode = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                    If tNode.ID <> 0 Then
                        If CalcSub.GetNodeCoordinates(bNode, bIx, bIy, bIz, "", "", "") Then
                            ' Of the node coordinates, only the bottom z (bIz) is used.
                            If CalcSub.GetNodeCoordinates(tNode, tIx, tIy, tIz, "", "", "") AndAlso SetDataClass.SetCCCstaData(bIz, fugo) <> 0 Then
                                ' ptX/ptY/ptZ hold poly's points before any clip. Only the 2002
                                ' branch writes clipped values back into them.
                                SetDataClass.SetPolygonPoint(poly, ptX, ptY, ptZ)
                                ' pairX/pairY/pairZ stay as the 1-by-1 arrays from above when
                                ' there is no pair. The joint step of case 3 still receives them,
                                ' together with pairNo.
                                If pairNo > 0 Then
                                    ' pairPoly is built by SetPolygonData and is not stored back
                                    ' into PolygonArray here. It reaches the model only through
                                    ' result and the merge.
                                    pairPoly = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(pairNo))
                                    SetDataClass.SetPolygonPoint(pairPoly, pairX, pairY, pairZ)
                                End If

                                '接続ポリゴンを分類
                                idx2002 = 0
                                idx2102 = 0
                                idx2302 = 0
                                ' Both lists start with one unused slot at index 0. UBound > 0
                                ' therefore means at least one polygon was collected, and real
                                ' entries start at 1.
                                bottomNos = New Integer(0) {}
                                topNos = New Integer(0) {}
                                ' When Connect has no entries above index 0, every index stays 0
                                ' and both lists stay empty, so no clip condition below can pass.
                                For ci As Integer = 1 To UBound(poly.Connect, 1)
                                    ' connRec is both the connected polygon's record number and
                                    ' its position in PolygonArray. connBui selects which end of
                                    ' the member a 2402 or 2302 connection belongs to.
                                    Dim connRec As Integer = poly.Connect(ci).ConnectHaiRec
                                    Dim connBui As Integer = poly.Connect(ci).BUI
                                    ' connRec is used directly as an index into PolygonArray, so
                                    ' each ConnectHaiRec must be a valid index.
                                    Select Case Poly3D.AllData.PolygonArray(connRec).LineID
                                        ' Connections with any other LineID are ignored. Only
                                        ' these four LineIDs feed the clip cases.
                                        Case CadLineID.KisoID
                                            idx2002 = connRec
                                        Case CadLineID.FhasID
                                            idx2102 = connRec
                                        Case CadLineID.RhasID
                                            ' A 2302 connection counts only with BUI 2. With BUI 1
                                            ' it is ignored, so it cannot enable case 1.
                                            If connBui = 2 Then
                                                idx2302 = connRec
                                            End If
                                        Case CadLineID.RharID
                                            If connBui = 1 Then
                                                ' The list grows by one slot for each top
                                                ' connection. Order follows poly.Connect, which also
                                                ' sets the order of the top search below.
                                                ReDim Preserve topNos(UBound(topNos, 1) + 1)
                                                topNos(UBound(topNos, 1)) = connRec
                                            End If
                                            If connBui = 2 Then
                                                ' BUI 2 connections of LineID 2402 make up the
                                                ' bottom list, which cases 1 and 4 search.
                                                ReDim Preserve bottomNos(UBound(bottomNos, 1) + 1)
                                                bottomNos(UBound(bottomNos, 1)) = connRec
                                            End If
                                    End Select
                                Next

                                ' From here on, hit means that at least one clip was applied. It
                                ' decides whether poly and pairPoly go into result.
                                hit = False

                                '下端の高さで切断
                                If idx2302 > 0 And UBound(bottomNos, 1) > 0 And FileFormat.ColumnCoreHatch.AutoFlagB = 1 Then
                                    ' found1 is set either by a direct hit or as soon as any row
                                    ' yields an edge distance below the starting minDist. It is
                                    ' false only when no row gives such a distance.
                                    Dim found1 As Boolean = False
                                    ' levelZ1 keeps the highest nearest-edge height over all
                                    ' bottom polygons. A direct hit replaces it outright.
                                    Dim levelZ1 As Double = Double.MinValue
                                    ' Polygons are scanned in the order they were collected from
                                    ' poly.Connect. Only a direct hit can stop the scan early.
                                    For bn As Integer = 1 To UBound(bottomNos, 1)
                                        ' Fresh arrays for each polygon keep one polygon's rows
                                        ' from being searched again under the next polygon.
                                        Dim gx(,) As Double = New Double(0, 0) {}
                                        Dim gy(,) As Double = New Double(0, 0) {}
                                        Dim gz(,) As Double = New Double(0, 0) {}
                                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(bottomNos(bn)), gx, gy, gz)
                                        ' If the next entry is a 2405 with the same HaiRec, its
                                        ' points are also loaded into the same gx/gy/gz arrays
                                        ' before the search.
                                        If bottomNos(bn) + 1 <= UBound(Poly3D.AllData.PolygonArray, 1) AndAlso Poly3D.AllData.PolygonArray(bottomNos(bn) + 1).LineID = CadLineID.RharFs AndAlso Poly3D.AllData.PolygonArray(bottomNos(bn)).HaiRec = Poly3D.AllData.PolygonArray(bottomNos(bn) + 1).HaiRec Then
                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(bottomNos(bn) + 1), gx, gy, gz)
                                        End If
                                        ' minDist restarts for each polygon, so the nearest edge
                                        ' is chosen within a polygon, and levelZ1 then takes the
                                        ' highest result across polygons.
                                        Dim minDist As Double = Double.MaxValue
                                        Dim nearZ As Double = levelZ1
                                        ' Rows start at 1. Each row of the point arrays is
                                        ' searched as its own quad.
                                        For row As Integer = 1 To UBound(gx, 1)
                                            ' Each row is treated as a quad with corners in
                                            ' columns 3, 4, 7 and 8. Case 4 uses columns 1, 2, 5
                                            ' and 6 instead.
                                            Dim c1 As Integer = 3
                                            Dim c2 As Integer = 4
                                            Dim c3 As Integer = 7
                                            Dim c4 As Integer = 8
                                            ' A new box for each row means its extents come only
                                            ' from this row's four corners.
                                            Dim box As New CoordTool.BoundingBox3D()
                                            ' z is set to 0, so the box is a plan box and tests
                                            ' only X and Y.
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c1), gy(row, c1), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c2), gy(row, c2), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c3), gy(row, c3), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c4), gy(row, c4), 0.0), 0.0, box)
                                            ' Index 0 of regionX/regionY is left unused.
                                            ' CalcPointIntoRegion receives the four corners in
                                            ' positions 1 to 4.
                                            Dim regionX(4) As Double
                                            Dim regionY(4) As Double
                                            regionX(1) = gx(row, c1)
                                            regionY(1) = gy(row, c1)
                                            regionX(2) = gx(row, c2)
                                            regionY(2) = gy(row, c2)
                                            ' The region is ordered 3, 4, 8, 7. This walks around
                                            ' the quad rather than across it, as long as 3-4 and
                                            ' 7-8 are opposite edges.
                                            regionX(3) = gx(row, c4)
                                            regionY(3) = gy(row, c4)
                                            regionX(4) = gx(row, c3)
                                            regionY(4) = gy(row, c3)
                                            ' This is the plane through corners 3, 4 and 7 of the
                                            ' row. It is used to intersect the member axis.
                                            CoordTool.CalcMartinNewell(gx(row, c1), gy(row, c1), gz(row, c1), gx(row, c2), gy(row, c2), gz(row, c2), gx(row, c3), gy(row, c3), gz(row, c3), rgA1, rgB1, rgC1, rgD1)
                                            ' A direct hit means the start point SinS lies inside
                                            ' the quad in plan and the axis SinS→SinE meets the
                                            ' row's plane. A return of -1 means no usable
                                            ' intersection. A hit jumps straight out of both loops
                                            ' and skips the max step at the end of the polygon
                                            ' loop.
                                            If (box.Xmin <= poly.SinSx And poly.SinSx <= box.Xmax) AndAlso
                                               (box.Ymin <= poly.SinSy And poly.SinSy <= box.Ymax) AndAlso
                                               CoordTool.CalcPointIntoRegion(regionX, regionY, poly.SinSx, poly.SinSy, True) AndAlso
                                               CoordTool.CalcCrossLinePlane(poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz, rgA1, rgB1, rgC1, rgD1, hitX1, hitY1, hitZ1) <> -1 Then
                                                ' hitZ1 is the height where the axis from SinS to
                                                ' SinE meets this row's plane. On a sloped row, it
                                                ' can differ from the mean of either edge.
                                                found1 = True
                                                levelZ1 = hitZ1
                                                ' Jumping to BottomFound keeps the hit height as the
                                                ' level. The comparison at the end of the polygon
                                                ' loop is not reached.
                                                GoTo BottomFound
                                            End If
                                            ' Without a hit, the code keeps the mean z of
                                            ' whichever edge, 3-4 or 7-8, lies nearest to SinS in
                                            ' plan. For example, edge heights of 3000 and 3010
                                            ' give 3005.
                                            Dim dist As Double = Math.Abs(CoordTool.LinePointDist(gx(row, c1), gy(row, c1), gx(row, c2), gy(row, c2), poly.SinSx, poly.SinSy))
                                            ' The comparison is strict, so when both edges are
                                            ' equally near, the first edge (3-4) keeps its height.
                                            If minDist > dist Then
                                                found1 = True
                                                nearZ = (gz(row, c1) + gz(row, c2)) / 2.0
                                                minDist = dist
                                            End If
                                            ' Edge 7-8 is tested after edge 3-4 in the same row,
                                            ' so the two edges compete on one minDist.
                                            dist = Math.Abs(CoordTool.LinePointDist(gx(row, c3), gy(row, c3), gx(row, c4), gy(row, c4), poly.SinSx, poly.SinSy))
                                            If minDist > dist Then
                                                found1 = True
                                                nearZ = (gz(row, c3) + gz(row, c4)) / 2.0
                                                minDist = dist
                                            End If
                                        Next
                                        ' nearZ starts at levelZ1, so a polygon with no closer
                                        ' edge leaves the level unchanged. Across polygons, the
                                        ' highest level wins.
                                        If levelZ1 < nearZ Then
                                            ' For example, polygons giving 3005 and then 2990
                                            ' leave levelZ1 at 3005.
                                            levelZ1 = nearZ
                                        End If
                                    Next
' BottomFound is reached either by a direct hit or after all bottom polygons were scanned.
BottomFound:
                                    ' When found1 is false, no clip happens, hit stays false, and
                                    ' control falls through to the 2102, 2002 and case 4 checks.
                                    If found1 Then
                                        ' This builds the horizontal plane z = levelZ1. The 1000
                                        ' only places three points that are not on one line.
                                        CoordTool.CalcMartinNewell(0.0, 0.0, levelZ1, 1000.0, 0.0, levelZ1, 0.0, 1000.0, levelZ1, lvA1, lvB1, lvC1, lvD1)
                                        ' A PointNum of -1 marks a line solid with two points. The
                                        ' line through Points(1) and Points(2) is cut by the
                                        ' plane, and only Points(1) moves, so the bottom end
                                        ' changes.
                                        If poly.Solids(1).PointNum = -1 Then
                                            ' When CalcCrossLinePlane returns -1, Points(1) keeps
                                            ' its old position, but hit is still set below.
                                            If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(1).x, poly.Solids(1).Points(1).y, poly.Solids(1).Points(1).z, poly.Solids(1).Points(2).x, poly.Solids(1).Points(2).y, poly.Solids(1).Points(2).z, lvA1, lvB1, lvC1, lvD1, dX1, dY1, dZ1) <> -1 Then
                                                poly.Solids(1).Points(1).x = dX1
                                                poly.Solids(1).Points(1).y = dY1
                                                poly.Solids(1).Points(1).z = dZ1
                                            End If
                                        Else
                                            ' A box solid keeps one end in Points 1 to 4 and the
                                            ' other in Points 5 to 8, joined by the edges pt→pt+4.
                                            ' The bottom clip moves each of points 1 to 4 along
                                            ' its edge, one edge at a time.
                                            For pt As Integer = 1 To 4
                                                If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(pt).x, poly.Solids(1).Points(pt).y, poly.Solids(1).Points(pt).z, poly.Solids(1).Points(pt + 4).x, poly.Solids(1).Points(pt + 4).y, poly.Solids(1).Points(pt + 4).z, lvA1, lvB1, lvC1, lvD1, dLX1, dLY1, dLZ1) <> -1 Then
                                                    poly.Solids(1).Points(pt).x = dLX1
                                                    poly.Solids(1).Points(pt).y = dLY1
                                                    poly.Solids(1).Points(pt).z = dLZ1
                                                End If
                                            Next
                                        End If
                                        ' The pair gets the same plane, so both solids end at the
                                        ' same height.
                                        If pairNo > 0 Then
                                            ' pairPoly is the copy made by SetPolygonData.
                                            ' Changing it here does not change
                                            ' PolygonArray(pairNo).
                                            If pairPoly.Solids(1).PointNum = -1 Then
                                                If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(1).x, pairPoly.Solids(1).Points(1).y, pairPoly.Solids(1).Points(1).z, pairPoly.Solids(1).Points(2).x, pairPoly.Solids(1).Points(2).y, pairPoly.Solids(1).Points(2).z, lvA1, lvB1, lvC1, lvD1, qX1, qY1, qZ1) <> -1 Then
                                                    pairPoly.Solids(1).Points(1).x = qX1
                                                    pairPoly.Solids(1).Points(1).y = qY1
                                                    pairPoly.Solids(1).Points(1).z = qZ1
                                                End If
                                            Else
                                                For pt As Integer = 1 To 4
                                                    If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(pt).x, pairPoly.Solids(1).Points(pt).y, pairPoly.Solids(1).Points(pt).z, pairPoly.Solids(1).Points(pt + 4).x, pairPoly.Solids(1).Points(pt + 4).y, pairPoly.Solids(1).Points(pt + 4).z, lvA1, lvB1, lvC1, lvD1, qLX1, qLY1, qLZ1) <> -1 Then
                                                        pairPoly.Solids(1).Points(pt).x = qLX1
                                                        pairPoly.Solids(1).Points(pt).y = qLY1
                                                        pairPoly.Solids(1).Points(pt).z = qLZ1
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' hit is set once the plane is applied, even if no single
                                        ' intersection succeeded.
                                        hit = True
                                        ' A successful case 1 clip skips the 2102, 2002 and case 4
                                        ' bottom clips.
                                        GoTo TopCheck
                                    End If
                                End If

                                ' Only one of 2102, 2002 or case 4 runs, in that order. The 2102
                                ' and case 4 clips need AutoFlagB = 1, but the 2002 clip does not.
                                If idx2102 > 0 And FileFormat.ColumnCoreHatch.AutoFlagB = 1 Then
                                    Dim baseX(,) As Double = New Double(0, 0) {}
                                    Dim baseY(,) As Double = New Double(0, 0) {}
                                    Dim baseZ(,) As Double = New Double(0, 0) {}
                                    ' Only row 1 of the 2102 polygon is read below, so that
                                    ' polygon must have at least eight columns in row 1.
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx2102), baseX, baseY, baseZ)
                                    ' The level is the mean z of columns 5 to 8 in row 1. For
                                    ' example, 100, 100, 102 and 102 give 101.
                                    Dim avgZ2 As Double = (baseZ(1, 5) + baseZ(1, 6) + baseZ(1, 7) + baseZ(1, 8)) / 4.0
                                    ' The three points at z = avgZ2 give a horizontal plane, so
                                    ' every moved point ends at that height.
                                    CoordTool.CalcMartinNewell(0.0, 0.0, avgZ2, 1000.0, 0.0, avgZ2, 0.0, 1000.0, avgZ2, lvA2, lvB2, lvC2, lvD2)
                                    ' The bottom ends are moved in the same way as in case 1, only
                                    ' with the plane at avgZ2.
                                    If poly.Solids(1).PointNum = -1 Then
                                        If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(1).x, poly.Solids(1).Points(1).y, poly.Solids(1).Points(1).z, poly.Solids(1).Points(2).x, poly.Solids(1).Points(2).y, poly.Solids(1).Points(2).z, lvA2, lvB2, lvC2, lvD2, dX2, dY2, dZ2) <> -1 Then
                                            poly.Solids(1).Points(1).x = dX2
                                            poly.Solids(1).Points(1).y = dY2
                                            poly.Solids(1).Points(1).z = dZ2
                                        End If
                                    Else
                                        For pt As Integer = 1 To 4
                                            If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(pt).x, poly.Solids(1).Points(pt).y, poly.Solids(1).Points(pt).z, poly.Solids(1).Points(pt + 4).x, poly.Solids(1).Points(pt + 4).y, poly.Solids(1).Points(pt + 4).z, lvA2, lvB2, lvC2, lvD2, dLX2, dLY2, dLZ2) <> -1 Then
                                                poly.Solids(1).Points(pt).x = dLX2
                                                poly.Solids(1).Points(pt).y = dLY2
                                                poly.Solids(1).Points(pt).z = dLZ2
                                            End If
                                        Next
                                    End If
                                    ' The pair is cut by the same 2102 plane, so both solids start
                                    ' at avgZ2.
                                    If pairNo > 0 Then
                                        If pairPoly.Solids(1).PointNum = -1 Then
                                            If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(1).x, pairPoly.Solids(1).Points(1).y, pairPoly.Solids(1).Points(1).z, pairPoly.Solids(1).Points(2).x, pairPoly.Solids(1).Points(2).y, pairPoly.Solids(1).Points(2).z, lvA2, lvB2, lvC2, lvD2, qX2, qY2, qZ2) <> -1 Then
                                                pairPoly.Solids(1).Points(1).x = qX2
                                                pairPoly.Solids(1).Points(1).y = qY2
                                                pairPoly.Solids(1).Points(1).z = qZ2
                                            End If
                                        Else
                                            For pt As Integer = 1 To 4
                                                If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(pt).x, pairPoly.Solids(1).Points(pt).y, pairPoly.Solids(1).Points(pt).z, pairPoly.Solids(1).Points(pt + 4).x, pairPoly.Solids(1).Points(pt + 4).y, pairPoly.Solids(1).Points(pt + 4).z, lvA2, lvB2, lvC2, lvD2, qLX2, qLY2, qLZ2) <> -1 Then
                                                    pairPoly.Solids(1).Points(pt).x = qLX2
                                                    pairPoly.Solids(1).Points(pt).y = qLY2
                                                    pairPoly.Solids(1).Points(pt).z = qLZ2
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' Case 2 adds no polygon of its own to result. Only poly and
                                    ' its pair are added below.
                                    hit = True
                                ElseIf idx2002 > 0 Then
                                    ' These arrays receive the 2002 polygon's points. The same
                                    ' arrays are later passed to ComputeCornerPositions and
                                    ' written into solidPoly.
                                    Dim srcX(,) As Double = New Double(0, 0) {}
                                    Dim srcY(,) As Double = New Double(0, 0) {}
                                    Dim srcZ(,) As Double = New Double(0, 0) {}
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx2002), srcX, srcY, srcZ)
                                    ' Only the last row of the 2002 polygon sets the level.
                                    Dim lastRow As Integer = UBound(srcX, 1)
                                    Dim avgZ3 As Double = 0.0
                                    ' Column 0 of the last row holds the point count, and halfNum
                                    ' is half of it. The level is the mean z of the second half of
                                    ' that row. For example, a count of 8 averages columns 5 to 8.
                                    Dim halfNum As Integer = CInt(srcX(lastRow, 0)) \ 2
                                    Dim solidPoly As FileFormat.Polygon3DArrayxStructure
                                    Dim jointX(,), jointY(,), jointZ(,) As Double
                                    ' The indexes halfNum + 1 to 2 × halfNum are averaged, which
                                    ' is the second half of the row.
                                    For hn As Integer = 1 To halfNum
                                        avgZ3 += srcZ(lastRow, halfNum + hn)
                                    Next
                                    ' For example, z values of 500, 500, 520 and 520 in columns 5
                                    ' to 8 give a level of 510.
                                    avgZ3 /= halfNum
                                    ' This plane sets the bottom height of both solids and of the
                                    ' joint points passed on to ComputeCornerPositions.
                                    CoordTool.CalcMartinNewell(0.0, 0.0, avgZ3, 1000.0, 0.0, avgZ3, 0.0, 1000.0, avgZ3, lvA3, lvB3, lvC3, lvD3)
                                    If poly.Solids(1).PointNum = -1 Then
                                        If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(1).x, poly.Solids(1).Points(1).y, poly.Solids(1).Points(1).z, poly.Solids(1).Points(2).x, poly.Solids(1).Points(2).y, poly.Solids(1).Points(2).z, lvA3, lvB3, lvC3, lvD3, dX3, dY3, dZ3) <> -1 Then
                                            poly.Solids(1).Points(1).x = dX3
                                            ' This branch also writes each moved point into
                                            ' ptX/ptY/ptZ and pairX/pairY/pairZ, because the joint
                                            ' matrices below are built from those arrays.
                                            ptX(1, 1) = dX3
                                            poly.Solids(1).Points(1).y = dY3
                                            ptY(1, 1) = dY3
                                            poly.Solids(1).Points(1).z = dZ3
                                            ptZ(1, 1) = dZ3
                                        End If
                                    Else
                                        For pt As Integer = 1 To 4
                                            If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(pt).x, poly.Solids(1).Points(pt).y, poly.Solids(1).Points(pt).z, poly.Solids(1).Points(pt + 4).x, poly.Solids(1).Points(pt + 4).y, poly.Solids(1).Points(pt + 4).z, lvA3, lvB3, lvC3, lvD3, dLX3, dLY3, dLZ3) <> -1 Then
                                                poly.Solids(1).Points(pt).x = dLX3
                                                ' An edge whose intersection fails leaves both the
                                                ' solid point and its ptX/ptY/ptZ entry unchanged,
                                                ' so the two copies keep matching.
                                                ptX(1, pt) = dLX3
                                                poly.Solids(1).Points(pt).y = dLY3
                                                ptY(1, pt) = dLY3
                                                poly.Solids(1).Points(pt).z = dLZ3
                                                ptZ(1, pt) = dLZ3
                                            End If
                                        Next
                                    End If
                                    If pairNo > 0 Then
                                        If pairPoly.Solids(1).PointNum = -1 Then
                                            If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(1).x, pairPoly.Solids(1).Points(1).y, pairPoly.Solids(1).Points(1).z, pairPoly.Solids(1).Points(2).x, pairPoly.Solids(1).Points(2).y, pairPoly.Solids(1).Points(2).z, lvA3, lvB3, lvC3, lvD3, qX3, qY3, qZ3) <> -1 Then
                                                pairPoly.Solids(1).Points(1).x = qX3
                                                ' pairX/pairY/pairZ follow pairPoly point by point,
                                                ' just as ptX/ptY/ptZ follow poly.
                                                pairX(1, 1) = qX3
                                                pairPoly.Solids(1).Points(1).y = qY3
                                                pairY(1, 1) = qY3
                                                pairPoly.Solids(1).Points(1).z = qZ3
                                                pairZ(1, 1) = qZ3
                                            End If
                                        Else
                                            For pt As Integer = 1 To 4
                                                If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(pt).x, pairPoly.Solids(1).Points(pt).y, pairPoly.Solids(1).Points(pt).z, pairPoly.Solids(1).Points(pt + 4).x, pairPoly.Solids(1).Points(pt + 4).y, pairPoly.Solids(1).Points(pt + 4).z, lvA3, lvB3, lvC3, lvD3, qLX3, qLY3, qLZ3) <> -1 Then
                                                    pairPoly.Solids(1).Points(pt).x = qLX3
                                                    pairX(1, pt) = qLX3
                                                    pairPoly.Solids(1).Points(pt).y = qLY3
                                                    pairY(1, pt) = qLY3
                                                    pairPoly.Solids(1).Points(pt).z = qLZ3
                                                    pairZ(1, pt) = qLZ3
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' solidPoly is a copy of the 2002 polygon. The recomputed
                                    ' srcX/srcY/srcZ are loaded into that copy, not into
                                    ' PolygonArray. It enters result ahead of poly and its pair.
                                    solidPoly = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(idx2002))
                                    jointX = New Double(0, 0) {}
                                    jointY = New Double(0, 0) {}
                                    jointZ = New Double(0, 0) {}
                                    ' The joint matrices must be built from the clipped point
                                    ' arrays before ComputeCornerPositions reads them. pairNo is
                                    ' passed so the pair arrays can be told apart from an unused
                                    ' pair.
                                    ResizeAndCopyMatrices(jointX, jointY, jointZ, ptX, ptY, ptZ, pairX, pairY, pairZ, pairNo)
                                    ' The row count of srcX is passed along with the arrays. After
                                    ' this call, srcX/srcY/srcZ hold the points that
                                    ' LoadPolygonStructure writes into solidPoly.
                                    ComputeCornerPositions(UBound(srcX, 1), srcX, srcY, srcZ, jointX, jointY, jointZ)
                                    CalcSub.LoadPolygonStructure(solidPoly, srcX, srcY, srcZ)
                                    resultCount += 1
                                    ' The solid is stored as a further copy through
                                    ' SetPolygonData, so it always takes slot 1, ahead of poly.
                                    result(resultCount) = SetDataClass.SetPolygonData(solidPoly)
                                    hit = True
                                ElseIf UBound(bottomNos, 1) > 0 And FileFormat.ColumnCoreHatch.AutoFlagB = 1 Then
                                    ' Case 4 looks for the lowest level, so levelZ4 starts at
                                    ' MaxValue and the minimum is kept. If nothing is found, no
                                    ' flag is set and no clip is done.
                                    Dim foundLevel4 As Boolean = False
                                    ' foundPlane4 is set only by a direct hit away from both
                                    ' midpoints. The nearest-edge fallback sets only foundLevel4.
                                    Dim foundPlane4 As Boolean = False
                                    Dim levelZ4 As Double = Double.MaxValue
                                    ' pA4 to pD4 keep the column 3-4-7 plane of the row that was
                                    ' hit, so it survives the jump to GirderFound.
                                    Dim pA4 As Double = 0.0
                                    Dim pB4 As Double = 0.0
                                    Dim pC4 As Double = 0.0
                                    Dim pD4 As Double = 0.0
                                    For bn As Integer = 1 To UBound(bottomNos, 1)
                                        Dim gx(,) As Double = New Double(0, 0) {}
                                        Dim gy(,) As Double = New Double(0, 0) {}
                                        Dim gz(,) As Double = New Double(0, 0) {}
                                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(bottomNos(bn)), gx, gy, gz)
                                        If bottomNos(bn) + 1 <= UBound(Poly3D.AllData.PolygonArray, 1) AndAlso Poly3D.AllData.PolygonArray(bottomNos(bn) + 1).LineID = CadLineID.RharFs AndAlso Poly3D.AllData.PolygonArray(bottomNos(bn)).HaiRec = Poly3D.AllData.PolygonArray(bottomNos(bn) + 1).HaiRec Then
                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(bottomNos(bn) + 1), gx, gy, gz)
                                        End If
                                        Dim minDist As Double = Double.MaxValue
                                        Dim nearZ As Double = levelZ4
                                        ' Rows are scanned as in case 1, but with edges 1-2 and
                                        ' 5-6 and a second plane for sloped hits.
                                        For row As Integer = 1 To UBound(gx, 1)
                                            ' Corners 1, 2, 6 and 5 are put in that order into
                                            ' regionX/regionY, so the region walks around the
                                            ' quad.
                                            Dim c1 As Integer = 1
                                            Dim c2 As Integer = 2
                                            Dim c3 As Integer = 5
                                            Dim c4 As Integer = 6
                                            Dim s1 As Integer = 3
                                            Dim s2 As Integer = 4
                                            Dim s3 As Integer = 7
                                            Dim box As New CoordTool.BoundingBox3D()
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c1), gy(row, c1), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c2), gy(row, c2), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c3), gy(row, c3), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c4), gy(row, c4), 0.0), 0.0, box)
                                            Dim regionX(4) As Double
                                            Dim regionY(4) As Double
                                            regionX(1) = gx(row, c1)
                                            regionY(1) = gy(row, c1)
                                            regionX(2) = gx(row, c2)
                                            regionY(2) = gy(row, c2)
                                            regionX(3) = gx(row, c4)
                                            regionY(3) = gy(row, c4)
                                            regionX(4) = gx(row, c3)
                                            regionY(4) = gy(row, c3)
                                            ' For example, corners at (0, 0) and (400, 0) give an
                                            ' edge midpoint of (200, 0). A hit within Tolerance of
                                            ' that point counts as on the edge.
                                            Dim midX1 As Double = (gx(row, c1) + gx(row, c2)) / 2.0
                                            Dim midY1 As Double = (gy(row, c1) + gy(row, c2)) / 2.0
                                            Dim midX2 As Double = (gx(row, c3) + gx(row, c4)) / 2.0
                                            Dim midY2 As Double = (gy(row, c3) + gy(row, c4)) / 2.0
                                            ' The axis is tested against the plane through columns
                                            ' 1, 2 and 5, and the hit point is then compared with
                                            ' the two edge midpoints.
                                            CoordTool.CalcMartinNewell(gx(row, c1), gy(row, c1), gz(row, c1), gx(row, c2), gy(row, c2), gz(row, c2), gx(row, c3), gy(row, c3), gz(row, c3), rgA4, rgB4, rgC4, rgD4)
                                            ' This second plane runs through columns 3, 4 and 7.
                                            ' It is used when the axis hits the quad away from
                                            ' both edge midpoints.
                                            CoordTool.CalcMartinNewell(gx(row, s1), gy(row, s1), gz(row, s1), gx(row, s2), gy(row, s2), gz(row, s2), gx(row, s3), gy(row, s3), gz(row, s3), rg2A4, rg2B4, rg2C4, rg2D4)
                                            If (box.Xmin <= poly.SinSx And poly.SinSx <= box.Xmax) AndAlso
                                               (box.Ymin <= poly.SinSy And poly.SinSy <= box.Ymax) AndAlso
                                               CoordTool.CalcPointIntoRegion(regionX, regionY, poly.SinSx, poly.SinSy, True) AndAlso
                                               CoordTool.CalcCrossLinePlane(poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz, rgA4, rgB4, rgC4, rgD4, hitX4, hitY4, hitZ4) <> -1 Then
                                                ' When the hit lies within Tolerance of the midpoint
                                                ' of edge 1-2 or 5-6, the clip is horizontal at the
                                                ' hit height. Otherwise the clip uses the plane
                                                ' through columns 3, 4 and 7. Both outcomes leave
                                                ' both loops at once.
                                                If CoordTool.PointPointDist(midX1, midY1, hitX4, hitY4) <= CalcSub.Tolerance OrElse CoordTool.PointPointDist(midX2, midY2, hitX4, hitY4) <= CalcSub.Tolerance Then
                                                    foundLevel4 = True
                                                    levelZ4 = hitZ4
                                                    GoTo GirderFound
                                                End If
                                                ' Away from both midpoints, the clip follows the
                                                ' sloped plane through columns 3, 4 and 7 instead of
                                                ' a level height.
                                                foundPlane4 = True
                                                pA4 = rg2A4
                                                pB4 = rg2B4
                                                pC4 = rg2C4
                                                pD4 = rg2D4
                                                GoTo GirderFound
                                            End If
                                            ' The fallback searches edges 1-2 and 5-6 for the one
                                            ' nearest to SinS in plan and takes the mean z of its
                                            ' two corners.
                                            Dim dist As Double = Math.Abs(CoordTool.LinePointDist(gx(row, c1), gy(row, c1), gx(row, c2), gy(row, c2), poly.SinSx, poly.SinSy))
                                            If minDist > dist Then
                                                foundLevel4 = True
                                                nearZ = (gz(row, c1) + gz(row, c2)) / 2.0
                                                minDist = dist
                                            End If
                                            dist = Math.Abs(CoordTool.LinePointDist(gx(row, c3), gy(row, c3), gx(row, c4), gy(row, c4), poly.SinSx, poly.SinSy))
                                            If minDist > dist Then
                                                foundLevel4 = True
                                                nearZ = (gz(row, c3) + gz(row, c4)) / 2.0
                                                minDist = dist
                                            End If
                                        Next
                                        ' nearZ starts at levelZ4, so only a lower nearest-edge
                                        ' height changes the level.
                                        If levelZ4 > nearZ Then
                                            ' For example, polygons giving 2800 and then 2750
                                            ' leave levelZ4 at 2750.
                                            levelZ4 = nearZ
                                        End If
                                    Next
' GirderFound is reached by either kind of direct hit or after all bottom polygons were scanned.
GirderFound:
                                    If foundLevel4 OrElse foundPlane4 Then
                                        ' foundLevel4 may already be set by the nearest-edge
                                        ' search in an earlier row. A later plane hit then also
                                        ' sets foundPlane4. Its coefficients are assigned second
                                        ' and so override the horizontal plane.
                                        If foundLevel4 Then
                                            ' The horizontal plane at levelZ4 is built first, so a
                                            ' plane hit assigned next replaces it.
                                            CoordTool.CalcMartinNewell(0.0, 0.0, levelZ4, 1000.0, 0.0, levelZ4, 0.0, 1000.0, levelZ4, lvA4, lvB4, lvC4, lvD4)
                                        End If
                                        If foundPlane4 Then
                                            lvA4 = pA4
                                            lvB4 = pB4
                                            lvC4 = pC4
                                            lvD4 = pD4
                                        End If
                                        ' The bottom ends move as in the earlier cases, using
                                        ' whichever plane lvA4 to lvD4 now hold.
                                        If poly.Solids(1).PointNum = -1 Then
                                            If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(1).x, poly.Solids(1).Points(1).y, poly.Solids(1).Points(1).z, poly.Solids(1).Points(2).x, poly.Solids(1).Points(2).y, poly.Solids(1).Points(2).z, lvA4, lvB4, lvC4, lvD4, dX4, dY4, dZ4) <> -1 Then
                                                poly.Solids(1).Points(1).x = dX4
                                                poly.Solids(1).Points(1).y = dY4
                                                poly.Solids(1).Points(1).z = dZ4
                                            End If
                                        Else
                                            For pt As Integer = 1 To 4
                                                If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(pt).x, poly.Solids(1).Points(pt).y, poly.Solids(1).Points(pt).z, poly.Solids(1).Points(pt + 4).x, poly.Solids(1).Points(pt + 4).y, poly.Solids(1).Points(pt + 4).z, lvA4, lvB4, lvC4, lvD4, dLX4, dLY4, dLZ4) <> -1 Then
                                                    poly.Solids(1).Points(pt).x = dLX4
                                                    poly.Solids(1).Points(pt).y = dLY4
                                                    poly.Solids(1).Points(pt).z = dLZ4
                                                End If
                                            Next
                                        End If
                                        ' The pair gets the same plane, so a sloped plane slopes
                                        ' both solids alike.
                                        If pairNo > 0 Then
                                            If pairPoly.Solids(1).PointNum = -1 Then
                                                If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(1).x, pairPoly.Solids(1).Points(1).y, pairPoly.Solids(1).Points(1).z, pairPoly.Solids(1).Points(2).x, pairPoly.Solids(1).Points(2).y, pairPoly.Solids(1).Points(2).z, lvA4, lvB4, lvC4, lvD4, qX4, qY4, qZ4) <> -1 Then
                                                    pairPoly.Solids(1).Points(1).x = qX4
                                                    pairPoly.Solids(1).Points(1).y = qY4
                                                    pairPoly.Solids(1).Points(1).z = qZ4
                                                End If
                                            Else
                                                For pt As Integer = 1 To 4
                                                    If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(pt).x, pairPoly.Solids(1).Points(pt).y, pairPoly.Solids(1).Points(pt).z, pairPoly.Solids(1).Points(pt + 4).x, pairPoly.Solids(1).Points(pt + 4).y, pairPoly.Solids(1).Points(pt + 4).z, lvA4, lvB4, lvC4, lvD4, qLX4, qLY4, qLZ4) <> -1 Then
                                                        pairPoly.Solids(1).Points(pt).x = qLX4
                                                        pairPoly.Solids(1).Points(pt).y = qLY4
                                                        pairPoly.Solids(1).Points(pt).z = qLZ4
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' Case 4 adds nothing of its own. Only poly and its pair
                                        ' are added below.
                                        hit = True
                                    End If
                                End If
' TopCheck is reached after a case 1 clip or after the 2102, 2002 and case 4 checks, so the top
' clip can follow any bottom result.
TopCheck:
                                '上端の高さで切断
                                If FileFormat.ColumnCoreHatch.AutoFlagT <> 0 AndAlso UBound(topNos, 1) > 0 Then
                                    Dim foundLevel5 As Boolean = False
                                    Dim foundPlane5 As Boolean = False
                                    ' levelZ5 starts at MinValue and is only ever raised, so the
                                    ' highest accepted height wins.
                                    Dim levelZ5 As Double = Double.MinValue
                                    For tb As Integer = 1 To UBound(topNos, 1)
                                        Dim gx(,) As Double = New Double(0, 0) {}
                                        Dim gy(,) As Double = New Double(0, 0) {}
                                        Dim gz(,) As Double = New Double(0, 0) {}
                                        ' Each top polygon's points are loaded into fresh arrays,
                                        ' as in the bottom search.
                                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(topNos(tb)), gx, gy, gz)
                                        If topNos(tb) + 1 <= UBound(Poly3D.AllData.PolygonArray, 1) AndAlso Poly3D.AllData.PolygonArray(topNos(tb) + 1).LineID = CadLineID.RharFs AndAlso Poly3D.AllData.PolygonArray(topNos(tb)).HaiRec = Poly3D.AllData.PolygonArray(topNos(tb) + 1).HaiRec Then
                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(topNos(tb) + 1), gx, gy, gz)
                                        End If
                                        Dim minDist, nearZ As Double
                                        ' GirderGroupHatch is matched by the HaiRec of the top
                                        ' polygon. Its start and end nodes are compared with the
                                        ' column's top node below.
                                        For gn As Integer = 1 To UBound(Poly3D.AllData.GGhai, 1)
                                            If Poly3D.AllData.GGhai(gn).GroupId = Poly3D.AllData.PolygonArray(topNos(tb)).HaiRec Then
                                                FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(gn))
                                                Exit For
                                            End If
                                        Next
                                        ' Both values restart for each top polygon. nearZ begins
                                        ' at the level reached so far.
                                        minDist = Double.MaxValue
                                        nearZ = levelZ5
                                        For row As Integer = 1 To UBound(gx, 1)
                                            ' Like case 1, the top search uses edges 3-4 and 7-8
                                            ' as its quad, with a second plane through columns 1,
                                            ' 2 and 5.
                                            Dim c1 As Integer = 3
                                            Dim c2 As Integer = 4
                                            Dim c3 As Integer = 7
                                            Dim c4 As Integer = 8
                                            Dim s1 As Integer = 1
                                            Dim s2 As Integer = 2
                                            Dim s3 As Integer = 5
                                            Dim box As New CoordTool.BoundingBox3D()
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c1), gy(row, c1), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c2), gy(row, c2), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c3), gy(row, c3), 0.0), 0.0, box)
                                            CoordTool.MinMax3D(New CoordTool.Point3D(gx(row, c4), gy(row, c4), 0.0), 0.0, box)
                                            Dim regionX(4) As Double
                                            Dim regionY(4) As Double
                                            regionX(1) = gx(row, c1)
                                            regionY(1) = gy(row, c1)
                                            regionX(2) = gx(row, c2)
                                            regionY(2) = gy(row, c2)
                                            regionX(3) = gx(row, c4)
                                            regionY(3) = gy(row, c4)
                                            regionX(4) = gx(row, c3)
                                            regionY(4) = gy(row, c3)
                                            Dim midX1 As Double = (gx(row, c1) + gx(row, c2)) / 2.0
                                            Dim midY1 As Double = (gy(row, c1) + gy(row, c2)) / 2.0
                                            Dim midX2 As Double = (gx(row, c3) + gx(row, c4)) / 2.0
                                            Dim midY2 As Double = (gy(row, c3) + gy(row, c4)) / 2.0
                                            ' The axis SinS→SinE is tested against the plane
                                            ' through columns 3, 4 and 7 of the top row.
                                            CoordTool.CalcMartinNewell(gx(row, c1), gy(row, c1), gz(row, c1), gx(row, c2), gy(row, c2), gz(row, c2), gx(row, c3), gy(row, c3), gz(row, c3), rgA5, rgB5, rgC5, rgD5)
                                            CoordTool.CalcMartinNewell(gx(row, s1), gy(row, s1), gz(row, s1), gx(row, s2), gy(row, s2), gz(row, s2), gx(row, s3), gy(row, s3), gz(row, s3), rg2A5, rg2B5, rg2C5, rg2D5)
                                            ' The top test uses the end point SinE. When the
                                            ' column's top node is the girder's start or end node,
                                            ' the plan-box and region checks are bypassed, and
                                            ' only the intersection of the axis with the plane
                                            ' decides.
                                            If (box.Xmin <= poly.SinEx And poly.SinEx <= box.Xmax Or (FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.SNodeID Or FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.ENodeID)) AndAlso
                                               (box.Ymin <= poly.SinEy And poly.SinEy <= box.Ymax Or (FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.SNodeID Or FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.ENodeID)) AndAlso
                                               (CoordTool.CalcPointIntoRegion(regionX, regionY, poly.SinEx, poly.SinEy, True) Or (FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.SNodeID Or FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.ENodeID)) AndAlso
                                               CoordTool.CalcCrossLinePlane(poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz, rgA5, rgB5, rgC5, rgD5, hitX5, hitY5, hitZ5) <> -1 Then
                                                ' An accepted hit raises levelZ5 to the highest hit
                                                ' seen. The loop then continues to the next row
                                                ' instead of leaving, so every top polygon is
                                                ' examined.
                                                If CoordTool.PointPointDist(midX1, midY1, hitX5, hitY5) <= CalcSub.Tolerance OrElse
                                                   CoordTool.PointPointDist(midX2, midY2, hitX5, hitY5) <= CalcSub.Tolerance OrElse
                                                   (FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.SNodeID Or FileFormat.ColumnCoreHatch.TNodeID = FileFormat.GirderGroupHatch.ENodeID) Then
                                                    ' In the test above, And binds more tightly than Or.
                                                    ' Each plan-range check therefore reads as "inside
                                                    ' the range, or the nodes match", so a node match
                                                    ' opens all three plan checks at once.
                                                    foundLevel5 = True
                                                    If levelZ5 < hitZ5 Then
                                                        levelZ5 = hitZ5
                                                    End If
                                                    ' Continue For moves to the next row of the same top
                                                    ' polygon. For example, hits at 3200 and then 3250
                                                    ' leave levelZ5 at 3250.
                                                    Continue For
                                                End If
                                            End If
                                            ' Once foundLevel5 is set, either by a hit or by an
                                            ' earlier fallback, later rows and polygons skip this
                                            ' distance search. After that, only a hit can raise
                                            ' the level.
                                            If Not foundLevel5 Then
                                                ' The fallback measures from the end point SinE, not
                                                ' SinS, to edges 3-4 and 7-8, and takes the mean z
                                                ' of the nearer edge.
                                                Dim dist As Double = Math.Abs(CoordTool.LinePointDist(gx(row, c1), gy(row, c1), gx(row, c2), gy(row, c2), poly.SinEx, poly.SinEy))
                                                If minDist > dist Then
                                                    foundLevel5 = True
                                                    nearZ = (gz(row, c1) + gz(row, c2)) / 2.0
                                                    minDist = dist
                                                End If
                                                dist = Math.Abs(CoordTool.LinePointDist(gx(row, c3), gy(row, c3), gx(row, c4), gy(row, c4), poly.SinEx, poly.SinEy))
                                                If minDist > dist Then
                                                    foundLevel5 = True
                                                    nearZ = (gz(row, c3) + gz(row, c4)) / 2.0
                                                    minDist = dist
                                                End If
                                            End If
                                        Next
                                        ' nearZ starts at levelZ5, so this changes the level only
                                        ' when the fallback found a higher edge.
                                        If levelZ5 < nearZ Then
                                            ' For example, a fallback edge at 3100 after a level
                                            ' of 3000 from an earlier polygon raises levelZ5 to
                                            ' 3100.
                                            levelZ5 = nearZ
                                        End If
                                    Next
                                    ' The clip runs only when a hit or the fallback set
                                    ' foundLevel5. Otherwise poly's top end stays where it is.
                                    If foundLevel5 OrElse foundPlane5 Then
                                        If foundLevel5 Then
                                            ' As in the bottom cases, three points at z = levelZ5
                                            ' give the horizontal top plane.
                                            CoordTool.CalcMartinNewell(0.0, 0.0, levelZ5, 1000.0, 0.0, levelZ5, 0.0, 1000.0, levelZ5, lvA5, lvB5, lvC5, lvD5)
                                        End If
                                        If foundPlane5 Then
                                            lvA5 = altA5
                                            lvB5 = altB5
                                            lvC5 = altC5
                                            lvD5 = altD5
                                        End If
                                        ' The top clip moves the other end of the solid. On a line
                                        ' solid it moves Points(2). On a box solid it moves points
                                        ' 5 to 8 along the edges pt-4→pt.
                                        If poly.Solids(1).PointNum = -1 Then
                                            ' The same segment Points(1)→Points(2) is intersected,
                                            ' but here the result replaces Points(2).
                                            If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(1).x, poly.Solids(1).Points(1).y, poly.Solids(1).Points(1).z, poly.Solids(1).Points(2).x, poly.Solids(1).Points(2).y, poly.Solids(1).Points(2).z, lvA5, lvB5, lvC5, lvD5, dX5, dY5, dZ5) <> -1 Then
                                                poly.Solids(1).Points(2).x = dX5
                                                poly.Solids(1).Points(2).y = dY5
                                                poly.Solids(1).Points(2).z = dZ5
                                            End If
                                        Else
                                            ' Each top corner pt moves along the edge from pt - 4
                                            ' to pt. A failed intersection leaves that corner
                                            ' unchanged.
                                            For pt As Integer = 5 To 8
                                                If CoordTool.CalcCrossLinePlane(poly.Solids(1).Points(pt - 4).x, poly.Solids(1).Points(pt - 4).y, poly.Solids(1).Points(pt - 4).z, poly.Solids(1).Points(pt).x, poly.Solids(1).Points(pt).y, poly.Solids(1).Points(pt).z, lvA5, lvB5, lvC5, lvD5, dLX5, dLY5, dLZ5) <> -1 Then
                                                    poly.Solids(1).Points(pt).x = dLX5
                                                    poly.Solids(1).Points(pt).y = dLY5
                                                    poly.Solids(1).Points(pt).z = dLZ5
                                                End If
                                            Next
                                        End If
                                        ' The pair's top end gets the same plane, so both solids
                                        ' end at levelZ5.
                                        If pairNo > 0 Then
                                            If pairPoly.Solids(1).PointNum = -1 Then
                                                If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(1).x, pairPoly.Solids(1).Points(1).y, pairPoly.Solids(1).Points(1).z, pairPoly.Solids(1).Points(2).x, pairPoly.Solids(1).Points(2).y, pairPoly.Solids(1).Points(2).z, lvA5, lvB5, lvC5, lvD5, qX5, qY5, qZ5) <> -1 Then
                                                    pairPoly.Solids(1).Points(2).x = qX5
                                                    pairPoly.Solids(1).Points(2).y = qY5
                                                    pairPoly.Solids(1).Points(2).z = qZ5
                                                End If
                                            Else
                                                For pt As Integer = 5 To 8
                                                    If CoordTool.CalcCrossLinePlane(pairPoly.Solids(1).Points(pt - 4).x, pairPoly.Solids(1).Points(pt - 4).y, pairPoly.Solids(1).Points(pt - 4).z, pairPoly.Solids(1).Points(pt).x, pairPoly.Solids(1).Points(pt).y, pairPoly.Solids(1).Points(pt).z, lvA5, lvB5, lvC5, lvD5, qLX5, qLY5, qLZ5) <> -1 Then
                                                        pairPoly.Solids(1).Points(pt).x = qLX5
                                                        pairPoly.Solids(1).Points(pt).y = qLY5
                                                        pairPoly.Solids(1).Points(pt).z = qLZ5
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' Setting hit here adds poly to result even when no bottom
                                        ' clip applied.
                                        hit = True
                                    End If
                                End If

                                ' Any bottom or top clip adds poly, and then the pair when one
                                ' exists. In the 2002 case solidPoly is already in slot 1.
                                If hit Then
                                    ' Slot order is fixed: after a 2002 clip it is solid, poly,
                                    ' pair. Otherwise it is poly, pair, with index 0 always empty.
                                    resultCount += 1
                                    ' The copy is taken after both the bottom and top clips, so it
                                    ' carries both ends.
                                    result(resultCount) = SetDataClass.SetPolygonData(poly)
                                    If pairNo > 0 Then
                                        resultCount += 1
                                        ' pairPoly enters result only here. PolygonArray(pairNo)
                                        ' changes only through the merge below.
                                        result(resultCount) = SetDataClass.SetPolygonData(pairPoly)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Trims result to the filled slots. When nothing was clipped, it keeps only the unused
            ' slot 0.
            ReDim Preserve result(resultCount)
            ' The merge runs for every call that passes the ConnectFlags(2) check, except the early returns
            ' above, even when result holds no clipped polygon.
            Poly3D.MergePolygonsIntoModel(result)
        End If

        ' Callers read from index 1. The array is Nothing only when ConnectFlags(2) is off or
        ' after an early return. Otherwise it is at least one empty slot 0, and for example UBound
        ' 3 after a 2002 clip that has a pair.
        Return result

    End Function

End Class
End Namespace
