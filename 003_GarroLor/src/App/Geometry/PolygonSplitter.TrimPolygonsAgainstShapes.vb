' Trims the end faces of one beam polygon so that they stop at the faces of the columns or beams
' it connects to. The trimmed copy is added to a result list, and that list is merged back into
' the shared model. Geometry comes from shared state: the `Poly3D.AllData` tables, the
' `FileFormat` hatch and settings records, and node lookups in `CalcSub`. For each enabled end,
' the code first tries a connected column and clips against the column side face whose crossing
' with the beam axis lies nearest the opposite end. If that end was not handled by a column, it
' looks at the beams touching that end, asks `ResolveState` whether to use the nearest face, the
' farthest face or a mid-plane, and clips against that face. It records the link it chose in
' `startLinks`/`endLinks`; later calls read these values back.
Option Strict Off
Option Explicit On
Namespace App.Geometry
	Partial Friend Class PolygonSplitter
		''' <summary>梁ポリゴンの端部を、接続する柱・梁の面で切り詰める</summary>
		Private Shared Function TrimPolygonsAgainstShapes(ByVal index As Integer, ByRef poly As GarroLor.FileFormat.Polygon3DArrayxStructure, ByVal targets As Integer(), ByRef startLinks As Integer(), ByRef endLinks As Integer()) As GarroLor.FileFormat.Polygon3DArrayxStructure()
			' Stays Nothing unless ConnectFlags(6) is set. Otherwise it holds trimmed copies of
			' the polygon in slots 1..count, and slot 0 is left unused.
			Dim result As GarroLor.FileFormat.Polygon3DArrayxStructure() = Nothing
			' Counts the trimmed copies stored in result and ends as result's upper bound. The
			' code stores at most one copy per call.
			Dim count As Integer = 0
			' When ConnectFlags(6) is off, nothing is merged and Nothing is returned.
			If GarroLor.Poly3D.MemberFlags.ConnectFlags(6) Then
				' Sized to the model's PolygonCount first so that the store needs no resizing,
				' then cut down to count at the end.
				ReDim result(GarroLor.Poly3D.PolygonCount)
				' Both flags are used here only to record whether index is listed in targets. They
				' are reset before the per-side loop gives them their real meaning.
				Dim startTrimmed As Boolean = False
				Dim endTrimmed As Boolean = False
				' Element 0 of targets is skipped. Example: targets = {_, 4, 7} with index 7
				' matches at i = 2, so both flags become True and the loop exits.
				For i As Integer = 1 To UBound(targets, 1)
					If targets(i) = index Then
						startTrimmed = True
						endTrimmed = True
						Exit For
					End If
				Next i
				' The two flags are always set together, so these nested tests amount to a single
				' "index is in targets" check.
				If startTrimmed Then
					If endTrimmed Then
						Dim solidX As Double(,) = New Double(0, 0) {}
						Dim solidY As Double(,) = New Double(0, 0) {}
						Dim solidZ As Double(,) = New Double(0, 0) {}
						Dim hatchFound As Boolean = False
						' Looks up this polygon's girder group record by matching GroupId to
						' poly.HaiRec. The first match wins.
						For gi As Integer = 1 To UBound(GarroLor.Poly3D.AllData.GGhai, 1)
							If GarroLor.Poly3D.AllData.GGhai(gi).GroupId = poly.HaiRec Then
								' Copies the matching record into the shared GirderGroupHatch. The
								' fugo, node IDs, Sigu, AutoFlag and DeLengS values below are all
								' read from that shared copy.
								GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(GarroLor.Poly3D.AllData.GGhai(gi))
								hatchFound = True
								Exit For
							End If
						Next gi
						' Fugo and the start node are read before hatchFound is tested. The test
						' on the next line makes sure nothing further runs unless a record was
						' found and the start node resolves to a nonzero ID.
						Dim fugo As String = SCLib4.RemoveSpaces(GarroLor.FileFormat.GirderGroupHatch.Fugo)
						Dim startNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.GirderGroupHatch.SNodeID)
						If hatchFound AndAlso startNode.ID <> 0 Then
							Dim endNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.GirderGroupHatch.ENodeID)
							If endNode.ID <> 0 Then
								' These receive the integer grid coordinates of the two end nodes.
								' Only the Z values are used afterwards.
								Dim startX, startY, startZ As Integer
								Dim endX, endY, endZ As Integer
								Dim nameX As String = ""
								Dim nameY As String = ""
								Dim nameZ As String = ""
								' The name outputs are cleared before each GetNodeCoordinates
								' call. The method goes on only if both calls succeed.
								If GarroLor.CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, nameX, nameY, nameZ) Then
									nameZ = ""
									nameY = ""
									nameX = ""
									If GarroLor.CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, nameZ, nameY, nameX) Then
										' Picks the lower of the two node levels as the floor.
										' Example: startZ = 3 and endZ = 2 give floor = 2, which
										' is passed to SetGGGstaData.
										Dim floor As Integer = startZ
										If startZ > endZ Then
											floor = endZ
										End If
										Dim message As String = ""
										' The method goes on to read the LShape/RShape values of
										' GirderGroupSettings only if SetGGGstaData returns a
										' nonzero result for this floor and fugo.
										If GarroLor.SetDataClass.SetGGGstaData(GarroLor.FileFormat.GirderGroupHatch, floor, fugo, message) <> 0 Then
											' The LShape pair is handed to ResolveState for the
											' start end, and the RShape pair for the end end.
											Dim leftHeight As Double = GarroLor.FileFormat.GirderGroupSettings.LShape.HH
											Dim rightHeight As Double = GarroLor.FileFormat.GirderGroupSettings.RShape.HH
											Dim leftWidth As Double = GarroLor.FileFormat.GirderGroupSettings.LShape.BB
											Dim rightWidth As Double = GarroLor.FileFormat.GirderGroupSettings.RShape.BB
											' The beam axis endpoints. They are used as raw
											' coordinates and as Point3D values for line–plane
											' intersections and distance measurements.
											Dim x1 As Double = poly.SinSx
											Dim y1 As Double = poly.SinSy
											Dim z1 As Double = poly.SinSz
											Dim x2 As Double = poly.SinEx
											Dim y2 As Double = poly.SinEy
											Dim z2 As Double = poly.SinEz
											Dim startPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D(x1, y1, z1)
											Dim endPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D(x2, y2, z2)
											' A plan-view angle from the start point toward the
											' end point. It sets direction and orients cylinder
											' boxes.
											Dim angle As Double = GarroLor.CoordTool.PointPointDegree360(x1, y1, x2, y2)
											Dim length As Double = GarroLor.CoordTool.PointPointDist3D(startPt, endPt)
											' Fills solidX/solidY/solidZ with a working copy of
											' the polygon's solids, one row per solid. Column 0 is
											' tested for -1, which selects a two-point form that
											' uses points 1 and 2. Otherwise columns 1..8 are
											' corners.
											GarroLor.SetDataClass.SetPolygonPoint(poly, solidX, solidY, solidZ)
											Dim startSolids As Integer() = New Integer(0) {}
											Dim endSolids As Integer() = New Integer(0) {}
											' Fills startSolids and endSolids with the solid rows
											' to move for each end. Both lists are read from
											' element 1.
											CollectSolidIndices(poly, startSolids, endSolids)
											Dim direction As Integer = 0
											' The `And` operator evaluates both sides, which is
											' harmless here. Example: angle 90 gives direction 1;
											' angle 30 or 180 gives 0; angle 270 gives 1.
											Dim absAngle As Double = Math.Abs(angle)
											If 45.0# < absAngle And absAngle < 135.0# Then
												direction = 1
											End If
											If 225.0# < absAngle And absAngle < 315.0# Then
												direction = 1
											End If
											' Indexed by the connection's BUI value, 1 for start
											' and 2 for end. If more than one column is connected
											' on one side, the last one scanned is kept.
											Dim columnIds As Integer() = New Integer(2) {}
											Dim startGirders As Integer() = New Integer(0) {}
											Dim endGirders As Integer() = New Integer(0) {}
											' Sorts each connection by the LineID of the connected
											' polygon. Columns go into columnIds by side, and
											' beams go into per-side lists.
											For ci As Integer = 1 To UBound(poly.Connect, 1)
												Dim connectRec As Integer = poly.Connect(ci).ConnectHaiRec
												Dim connectSide As Integer = poly.Connect(ci).BUI
												Select Case GarroLor.Poly3D.AllData.PolygonArray(connectRec).LineID
													Case GarroLor.CadLineID.ShasID
														columnIds(connectSide) = connectRec
													Case GarroLor.CadLineID.SharID
														If connectSide = 1 Then
															' The beam lists grow by one slot for each match.
															' Slot 0 stays unused, so UBound equals the number
															' of beams found.
															ReDim Preserve startGirders(UBound(startGirders, 1) + 1)
															startGirders(UBound(startGirders, 1)) = connectRec
														End If
														If connectSide = 2 Then
															ReDim Preserve endGirders(UBound(endGirders, 1) + 1)
															endGirders(UBound(endGirders, 1)) = connectRec
														End If
												End Select
											Next ci
											' From here on, these flags mean that this end has
											' already been trimmed in this call.
											startTrimmed = False
											endTrimmed = False
											' Side 1 handles the start end and side 2 handles the
											' end end. Each side tries the column block first and
											' then its beam block.
											For side As Integer = 1 To 2
												' An AutoFlagS or AutoFlagE value of zero leaves
												' that end untrimmed.
												If side = 1 AndAlso GarroLor.FileFormat.GirderGroupHatch.AutoFlagS = 0 Then Continue For
												If side = 2 AndAlso GarroLor.FileFormat.GirderGroupHatch.AutoFlagE = 0 Then Continue For
												If side = 1 AndAlso GarroLor.FileFormat.GirderGroupHatch.DeLengS < 0.0# Then Continue For
												If side = 2 AndAlso GarroLor.FileFormat.GirderGroupHatch.DeLengS > 0.0# Then Continue For
												Dim pinned As Boolean = False
												' The shared PinAki setting. It is the distance by
												' which box corners are pulled inward when the end
												' is pinned.
												Dim pinOffset As Double = GarroLor.JobData.BuildSettings.Kutai.PinAki
												' Pinning is decided from this beam's own Sigu
												' values, one per end.
												If side = 1 AndAlso GarroLor.FileFormat.GirderGroupHatch.Sigu.S = 1 Then
													pinned = True
												End If
												If side = 2 AndAlso GarroLor.FileFormat.GirderGroupHatch.Sigu.E = 1 Then
													pinned = True
												End If

												'柱との接続
												If columnIds(side) > 0 Then
													' Holds the best column face found so far.
													' Double.MaxValue means that no face has been hit
													' yet.
													Dim nearest As Double = Double.MaxValue
													Dim nearestPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim columnId As Integer = columnIds(side)
													' Looks up the column's group record by the HaiRec
													' of its polygon and copies it into the shared
													' ColumnCoreHatch.
													For cc As Integer = 1 To UBound(GarroLor.Poly3D.AllData.CChai, 1)
														If GarroLor.Poly3D.AllData.CChai(cc).GroupId = GarroLor.Poly3D.AllData.PolygonArray(columnId).HaiRec Then
															GarroLor.FileFormat.ColumnCoreHatch = GarroLor.SetDataClass.SetCCChai(GarroLor.Poly3D.AllData.CChai(cc))
															Exit For
														End If
													Next cc
													Dim columnFugo As String = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreHatch.Fugo)
													Dim bottomNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.ColumnCoreHatch.BNodeID)
													' If either column node fails to resolve, Continue
													' For moves on to the next side. The beam block for
													' this side is then skipped as well.
													If bottomNode.ID = 0 Then Continue For
													Dim topNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.ColumnCoreHatch.TNodeID)
													If topNode.ID = 0 Then Continue For
													Dim bottomX, bottomY, bottomZ As Integer
													Dim topX, topY, topZ As Integer
													nameX = ""
													nameY = ""
													nameZ = ""
													If Not GarroLor.CalcSub.GetNodeCoordinates(bottomNode, bottomX, bottomY, bottomZ, nameX, nameY, nameZ) Then Continue For
													nameZ = ""
													nameY = ""
													nameX = ""
													If Not GarroLor.CalcSub.GetNodeCoordinates(topNode, topX, topY, topZ, nameZ, nameY, nameX) Then Continue For
													' Loads column settings for the level of the bottom
													' node. This is done before the box coordinates are
													' requested.
													GarroLor.SetDataClass.SetCCCstaData(bottomZ, columnFugo)
													Dim boxX As Double(,) = New Double(0, 0) {}
													Dim boxY As Double(,) = New Double(0, 0) {}
													Dim boxZ As Double(,) = New Double(0, 0) {}
													' Returns one row per column box. Row index 0 in the
													' first dimension is not used.
													GarroLor.CalcSub.GetShasiBoxCoordinate(GarroLor.Poly3D.AllData.CChai, GarroLor.Poly3D.AllData.PolygonArray(columnId), boxX, boxY, boxZ)
													For bi As Integer = 1 To UBound(boxX, 1)
														Dim corners As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
														' A -1 marker in column 0 makes the code treat the
														' row as a cylinder. It reads the radius from
														' boxY(bi, 0) and the axis ends from points 1 and 2,
														' and SetCylinderBox turns these into eight corners
														' oriented by the beam angle.
														If boxX(bi, 0) = -1.0# Then
															Dim radius As Double = boxY(bi, 0)
															Dim basePt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D(boxX(bi, 1), boxY(bi, 1), boxZ(bi, 1))
															Dim topPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D(boxX(bi, 2), boxY(bi, 2), boxZ(bi, 2))
															GarroLor.CalcSub.SetCylinderBox(basePt, topPt, radius, angle, corners)
														Else
															For ki As Integer = 1 To 8
																corners(ki) = New GarroLor.CoordTool.Point3D(boxX(bi, ki), boxY(bi, ki), boxZ(bi, ki))
															Next ki
														End If
														' For a pinned end, each corner is shifted by
														' pinOffset toward its two neighbours on the same
														' four-corner ring (1–4 or 5–8), using two
														' CalcMove3D calls.
														If pinned Then
															' The moved corners go into a separate array so that
															' every shift is computed from the original corners.
															' Writing in place would let later corners use
															' already shifted neighbours.
															Dim moved As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
															For ki As Integer = 1 To 8
																Dim cornerIdx, adjA, adjB As Integer
																Select Case ki
																	Case 1
																		cornerIdx = 1 : adjA = 2 : adjB = 4
																	Case 2
																		cornerIdx = 2 : adjA = 1 : adjB = 3
																	Case 3
																		cornerIdx = 3 : adjA = 2 : adjB = 4
																	Case 4
																		cornerIdx = 4 : adjA = 1 : adjB = 3
																	Case 5
																		cornerIdx = 5 : adjA = 6 : adjB = 8
																	Case 6
																		cornerIdx = 6 : adjA = 5 : adjB = 7
																	Case 7
																		cornerIdx = 7 : adjA = 6 : adjB = 8
																	Case 8
																		cornerIdx = 8 : adjA = 5 : adjB = 7
																End Select
																Dim midPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D()
																moved(cornerIdx) = New GarroLor.CoordTool.Point3D()
																GarroLor.CoordTool.CalcMove3D(corners(cornerIdx), corners(adjA), corners(cornerIdx), pinOffset, midPt)
																GarroLor.CoordTool.CalcMove3D(midPt, corners(adjB), corners(cornerIdx), pinOffset, moved(cornerIdx))
															Next ki
															For ki As Integer = 1 To 8
																corners(ki) = New GarroLor.CoordTool.Point3D(moved(ki))
															Next ki
														End If
														' Builds the four side faces, each from a quad that
														' joins ring 1–4 to ring 5–8, for example corners 1,
														' 2, 6 and 5.
														For fi As Integer = 1 To 4
															Dim p1, p2, p3, p4 As Integer
															Select Case fi
																Case 1
																	p1 = 1 : p2 = 2 : p3 = 6 : p4 = 5
																Case 2
																	p1 = 2 : p2 = 3 : p3 = 7 : p4 = 6
																Case 3
																	p1 = 3 : p2 = 4 : p3 = 8 : p4 = 7
																Case 4
																	p1 = 4 : p2 = 1 : p3 = 5 : p4 = 8
															End Select
															' An XY bounding box of the face quad, widened by
															' Tolerance. It is used to reject crossings of the
															' face's infinite plane that fall outside the face.
															Dim box As GarroLor.CoordTool.BoundingBox3D = New GarroLor.CoordTool.BoundingBox3D()
															GarroLor.CoordTool.MinMax3D(corners(p1), 0.0#, box)
															GarroLor.CoordTool.MinMax3D(corners(p2), 0.0#, box)
															GarroLor.CoordTool.MinMax3D(corners(p3), 0.0#, box)
															GarroLor.CoordTool.MinMax3D(corners(p4), 0.0#, box)
															box.Xmin -= GarroLor.CalcSub.Tolerance
															box.Ymin -= GarroLor.CalcSub.Tolerance
															box.Xmax += GarroLor.CalcSub.Tolerance
															box.Ymax += GarroLor.CalcSub.Tolerance
															' The plane passes through the first three corners
															' of the quad, so the quad is assumed to be planar.
															Dim facePlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D(corners(p1), corners(p2), corners(p3))
															Dim crossPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D()
															' A crossing counts only if CalcCrossLinePlane does
															' not return -1 and the point lies within the
															' widened XY box plus 0.00001. Z is not checked.
															If GarroLor.CoordTool.CalcCrossLinePlane(startPt, endPt, facePlane, crossPt) <> -1 AndAlso (box.Xmin - 0.00001 <= crossPt.x And crossPt.x <= box.Xmax + 0.00001) AndAlso (box.Ymin - 0.00001 <= crossPt.y And crossPt.y <= box.Ymax + 0.00001) Then
																Dim dist As Double = 0.0#
																' Distance is measured from the opposite end of the
																' beam. The face kept is therefore the one whose
																' crossing lies closest to the beam's far end.
																If side = 1 Then
																	dist = GarroLor.CoordTool.PointPointDist3D(endPt, crossPt)
																Else
																	dist = GarroLor.CoordTool.PointPointDist3D(startPt, crossPt)
																End If
																If nearest > dist Then
																	nearest = dist
																	' Copies the coefficients of the winning plane so
																	' that later faces cannot change it.
																	nearestPlane = New GarroLor.CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
																End If
															End If
														Next fi
													Next bi
													' If no face was hit, the column has no effect and
													' the beam block for this side still gets its turn.
													If nearest < Double.MaxValue Then
														Dim planeA As Double = nearestPlane.NormalX
														Dim planeB As Double = nearestPlane.NormalY
														Dim planeC As Double = nearestPlane.NormalZ
														Dim planeD As Double = nearestPlane.Offset
														If side = 1 Then
															For si As Integer = 1 To UBound(startSolids, 1)
																Dim solid As Integer = startSolids(si)
																' Two-point solids move only point 1, along the line
																' from point 1 to point 2. Box solids move each
																' start corner pi along its edge to pi + 4. A point
																' is left as it is when no intersection is found.
																If CInt(solidX(solid, 0)) = -1 Then
																	Dim crossX, crossY, crossZ As Double
																	If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, 1), solidY(solid, 1), solidZ(solid, 1), solidX(solid, 2), solidY(solid, 2), solidZ(solid, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																		solidX(solid, 1) = crossX
																		solidY(solid, 1) = crossY
																		solidZ(solid, 1) = crossZ
																	End If
																Else
																	For pi As Integer = 1 To 4
																		Dim crossX, crossY, crossZ As Double
																		If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, pi), solidY(solid, pi), solidZ(solid, pi), solidX(solid, pi + 4), solidY(solid, pi + 4), solidZ(solid, pi + 4), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																			solidX(solid, pi) = crossX
																			solidY(solid, pi) = crossY
																			solidZ(solid, pi) = crossZ
																		End If
																	Next pi
																End If
															Next si
															' Copies the trimmed start coordinates from the
															' working arrays into poly.Solids. solidX stays
															' updated, so end-side intersections use the same
															' edges.
															For si As Integer = 1 To UBound(startSolids, 1)
																Dim solid As Integer = startSolids(si)
																If CInt(solidX(solid, 0)) = -1 Then
																	For pi As Integer = 1 To 4
																		poly.Solids(solid).Points(pi).x = solidX(solid, pi)
																		poly.Solids(solid).Points(pi).y = solidY(solid, pi)
																		poly.Solids(solid).Points(pi).z = solidZ(solid, pi)
																	Next pi
																Else
																	For pi As Integer = 1 To 4
																		poly.Solids(solid).Points(pi).x = solidX(solid, pi)
																		poly.Solids(solid).Points(pi).y = solidY(solid, pi)
																		poly.Solids(solid).Points(pi).z = solidZ(solid, pi)
																	Next pi
																End If
															Next si
															startTrimmed = True
															' The negative column ID records a column link. Any
															' later beam block for the start end requires
															' startLinks(index) >= 0, so it will not run while
															' this value is stored.
															startLinks(index) = -columnId
															' Moves to the next side, so the beam block for this
															' side is not tried after a column trim.
															Continue For
														End If
														' The end-side mirror of the start trim. Two-point
														' solids move point 2, and box solids move corners
														' 5–8 along edges that start at corners 1–4.
														For si As Integer = 1 To UBound(endSolids, 1)
															Dim solid As Integer = endSolids(si)
															If CInt(solidX(solid, 0)) = -1 Then
																Dim crossX, crossY, crossZ As Double
																If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, 1), solidY(solid, 1), solidZ(solid, 1), solidX(solid, 2), solidY(solid, 2), solidZ(solid, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																	solidX(solid, 2) = crossX
																	solidY(solid, 2) = crossY
																	solidZ(solid, 2) = crossZ
																End If
															Else
																For pi As Integer = 5 To 8
																	Dim crossX, crossY, crossZ As Double
																	If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, pi - 4), solidY(solid, pi - 4), solidZ(solid, pi - 4), solidX(solid, pi), solidY(solid, pi), solidZ(solid, pi), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																		solidX(solid, pi) = crossX
																		solidY(solid, pi) = crossY
																		solidZ(solid, pi) = crossZ
																	End If
																Next pi
															End If
														Next si
														For si As Integer = 1 To UBound(endSolids, 1)
															Dim solid As Integer = endSolids(si)
															If CInt(solidX(solid, 0)) = -1 Then
																For pi As Integer = 1 To 4
																	poly.Solids(solid).Points(pi).x = solidX(solid, pi)
																	poly.Solids(solid).Points(pi).y = solidY(solid, pi)
																	poly.Solids(solid).Points(pi).z = solidZ(solid, pi)
																Next pi
															Else
																For pi As Integer = 5 To 8
																	poly.Solids(solid).Points(pi).x = solidX(solid, pi)
																	poly.Solids(solid).Points(pi).y = solidY(solid, pi)
																	poly.Solids(solid).Points(pi).z = solidZ(solid, pi)
																Next pi
															End If
														Next si
														endTrimmed = True
														' Records the column link for the end end, using the
														' same negative form as the start end.
														endLinks(index) = -columnId
														Continue For
													End If
												End If

												'始端側の梁との接続
												If side = 1 AndAlso Not startTrimmed AndAlso UBound(startGirders, 1) > 0 AndAlso startLinks(index) >= 0 Then
													' Start-end beam trimming. It runs only if no column
													' trimmed this end, at least one beam touches it,
													' and no column link is stored for it.
													Dim farPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim nearPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim alignPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim farOrthPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim nearOrthPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													' Sentinels: MinValue and MaxValue mean that the
													' matching far or near face was never recorded.
													' Later code tests against these values before using
													' a plane.
													Dim farDist As Double = Double.MinValue
													Dim nearDist As Double = Double.MaxValue
													Dim farOrthDist As Double = Double.MinValue
													Dim nearOrthDist As Double = Double.MaxValue
													Dim farId As Integer = 0
													Dim nearId As Integer = 0
													Dim memberLength As Double = 0.0#
													' Per-beam flags, indexed like startGirders from 1,
													' which ResolveState reads together with
													' connectEnds.
													Dim pinMatch As Boolean() = New Boolean(UBound(startGirders, 1)) {}
													Dim connectEnds As Integer() = New Integer(UBound(startGirders, 1)) {}
													Dim sloped As Boolean() = New Boolean(UBound(startGirders, 1)) {}
													Dim aligned As Boolean() = New Boolean(UBound(startGirders, 1)) {}
													Dim orthogonal As Boolean() = New Boolean(UBound(startGirders, 1)) {}
													' Becomes False as soon as any beam's pinMatch
													' differs from this end's pinned flag.
													Dim allPinMatch As Boolean = True
													Dim farIdx As Integer = 0
													Dim nearIdx As Integer = 0
													Dim alignedIdx As Integer = 0
													Dim orthIdx As Integer = 0
													For gi As Integer = 1 To UBound(startGirders, 1)
														Dim gx1 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinSx
														Dim gy1 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinSy
														Dim gz1 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinSz
														Dim gx2 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinEx
														Dim gy2 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinEy
														Dim gz2 As Double = GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)).SinEz
														Dim crossing As Boolean = False
														Dim connectEnd As Integer = 0
														pinMatch(gi) = True
														aligned(gi) = False
														orthogonal(gi) = False
														connectEnds(gi) = 0
														sloped(gi) = False
														' A beam counts only if one of its own ends lies
														' within Tolerance of this beam's start point.
														' connectEnd records which end it was (1 or 2), and
														' 0 means neither.
														If GarroLor.CoordTool.PointPointDist3D(x1, y1, z1, gx1, gy1, gz1) <= GarroLor.CalcSub.Tolerance Then
															' Both lines are directed away from the shared
															' point, so beams running straight on read about 180
															' and beams meeting at a right angle read about 90.
															Dim deg As Double = Math.Abs(GarroLor.CoordTool.LineLineDegree(x1, y1, x2, y2, gx1, gy1, gx2, gy2))
															' Example: deg = 90 marks the beam as crossing, and
															' because it is also within 0.01 of 90 it is marked
															' orthogonal as well. deg = 30 marks neither.
															If 45.0# <= deg And deg <= 135.0# Then
																crossing = True
																connectEnd = 1
															End If
															' A beam running straight on counts as aligned only
															' if its touching end lies less than 5 in plan from
															' this beam's axis line.
															If Math.Abs(deg - 180.0#) < 0.01 Then
																If Math.Abs(GarroLor.CoordTool.LinePointDist(x1, y1, x2, y2, gx1, gy1)) < 5.0# Then
																	aligned(gi) = True
																	connectEnd = 1
																End If
															ElseIf Math.Abs(deg - 90.0#) < 0.01 Then
																orthogonal(gi) = True
																connectEnd = 1
															End If
														ElseIf GarroLor.CoordTool.PointPointDist3D(x1, y1, z1, gx2, gy2, gz2) <= GarroLor.CalcSub.Tolerance Then
															Dim deg As Double = Math.Abs(GarroLor.CoordTool.LineLineDegree(x1, y1, x2, y2, gx2, gy2, gx1, gy1))
															If 45.0# <= deg And deg <= 135.0# Then
																crossing = True
																connectEnd = 2
															End If
															If Math.Abs(deg - 180.0#) < 0.01 Then
																If Math.Abs(GarroLor.CoordTool.LinePointDist(x1, y1, x2, y2, gx2, gy2)) < 5.0# Then
																	aligned(gi) = True
																	connectEnd = 2
																End If
															ElseIf Math.Abs(deg - 90.0#) < 0.01 Then
																orthogonal(gi) = True
																connectEnd = 2
															End If
														End If
														' A beam is marked sloped when its two Z values
														' differ by more than Tolerance.
														If Math.Abs(gz1 - gz2) > GarroLor.CalcSub.Tolerance Then
															sloped(gi) = True
														End If
														connectEnds(gi) = connectEnd
														If crossing Then
															' Saves the shared hatch and settings records. The
															' box call and the Sigu reads that follow take place
															' while they may be changed, and the restore below
															' brings back this beam's own values for the rest of
															' the loop.
															Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
															Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
															Dim girderX As Double(,) = New Double(0, 0) {}
															Dim girderY As Double(,) = New Double(0, 0) {}
															Dim girderZ As Double(,) = New Double(0, 0) {}
															GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)), girderX, girderY, girderZ)
															Dim girderLength As Double = GarroLor.CoordTool.PointPointDist3D(gx1, gy1, gz1, gx2, gy2, gz2)
															' pinMatch becomes False if the touching end of the
															' connected beam is not marked Sigu = 1 in the
															' shared record read here.
															If connectEnd = 1 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.S = 1) Then
																pinMatch(gi) = False
															End If
															If connectEnd = 2 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.E = 1) Then
																pinMatch(gi) = False
															End If
															GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHai)
															GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSta)
															For bi As Integer = 1 To UBound(girderX, 1)
																Dim girderCorners As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
																For ki As Integer = 1 To 8
																	girderCorners(ki) = New GarroLor.CoordTool.Point3D(girderX(bi, ki), girderY(bi, ki), girderZ(bi, ki))
																Next ki
																' For a pinned end, each corner moves by pinOffset
																' toward its pair partner (1↔2, 3↔4, 5↔6, 7↔8).
																' boxPlane keeps the original corners and pinPlane
																' uses the moved ones.
																If pinned Then
																	Dim moved As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
																	For ki As Integer = 1 To 8
																		Dim cornerIdx, adjIdx As Integer
																		Select Case ki
																			Case 1
																				cornerIdx = 1 : adjIdx = 2
																			Case 2
																				cornerIdx = 2 : adjIdx = 1
																			Case 3
																				cornerIdx = 3 : adjIdx = 4
																			Case 4
																				cornerIdx = 4 : adjIdx = 3
																			Case 5
																				cornerIdx = 5 : adjIdx = 6
																			Case 6
																				cornerIdx = 6 : adjIdx = 5
																			Case 7
																				cornerIdx = 7 : adjIdx = 8
																			Case 8
																				cornerIdx = 8 : adjIdx = 7
																		End Select
																		moved(cornerIdx) = New GarroLor.CoordTool.Point3D()
																		GarroLor.CoordTool.CalcMove3D(girderCorners(cornerIdx), girderCorners(adjIdx), girderCorners(cornerIdx), pinOffset, moved(cornerIdx))
																	Next ki
																	For ki As Integer = 1 To 8
																		girderCorners(ki) = New GarroLor.CoordTool.Point3D(moved(ki))
																	Next ki
																End If
																' Two candidate faces per box, through corners 1, 5,
																' 8 and 2, 6, 7. Crossings here are not
																' bounds-checked against the face, unlike the column
																' faces.
																For fi As Integer = 1 To 2
																	Dim p1, p2, p3 As Integer
																	Select Case fi
																		Case 1
																			p1 = 1 : p2 = 5 : p3 = 8
																		Case 2
																			p1 = 2 : p2 = 6 : p3 = 7
																	End Select
																	Dim boxPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D(girderX(bi, p1), girderY(bi, p1), girderZ(bi, p1), girderX(bi, p2), girderY(bi, p2), girderZ(bi, p2), girderX(bi, p3), girderY(bi, p3), girderZ(bi, p3))
																	Dim pinPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D(girderCorners(p1).x, girderCorners(p1).y, girderCorners(p1).z, girderCorners(p2).x, girderCorners(p2).y, girderCorners(p2).z, girderCorners(p3).x, girderCorners(p3).y, girderCorners(p3).z)
																	Dim crossPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D()
																	If GarroLor.CoordTool.CalcCrossLinePlane(startPt, endPt, boxPlane, crossPt) <> -1 Then
																		' Distance from the beam's far end (x2, y2, z2) to
																		' the crossing. near means the smallest such
																		' distance and far the largest.
																		Dim dist As Double = GarroLor.CoordTool.PointPointDist3D(x2, y2, z2, crossPt.x, crossPt.y, crossPt.z)
																		' The near plane uses the pin-shifted face when
																		' pinned. The far plane below always uses the
																		' unshifted face.
																		If nearDist > dist Then
																			nearDist = dist
																			If pinned Then
																				nearPlane = New GarroLor.CoordTool.Plane3D(pinPlane.NormalX, pinPlane.NormalY, pinPlane.NormalZ, pinPlane.Offset)
																			Else
																				nearPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			End If
																			nearId = startGirders(gi)
																			nearIdx = gi
																			memberLength = girderLength
																		End If
																		' The orthogonal records apply only to a beam that
																		' is axis-parallel in plan (dx or dy under 1) and
																		' only to crossings from orthogonal beams. Example:
																		' start (0,0) and end (0.5,3000) qualifies because
																		' dx = 0.5.
																		If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthogonal(gi) And nearOrthDist > dist Then
																			nearOrthDist = dist
																			If pinned Then
																				nearOrthPlane = New GarroLor.CoordTool.Plane3D(pinPlane.NormalX, pinPlane.NormalY, pinPlane.NormalZ, pinPlane.Offset)
																			Else
																				nearOrthPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			End If
																			If orthogonal(gi) Then
																				orthIdx = gi
																			End If
																			memberLength = girderLength
																		End If
																		If farDist < dist Then
																			farDist = dist
																			farPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			farId = startGirders(gi)
																			farIdx = gi
																			If orthogonal(gi) Then
																				orthIdx = gi
																			End If
																			' memberLength ends up as the length of whichever
																			' beam last updated any record or the aligned plane.
																			' This is the value passed to ResolveState.
																			memberLength = girderLength
																		End If
																		If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthogonal(gi) And farOrthDist < dist Then
																			farOrthDist = dist
																			farOrthPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			If orthogonal(gi) Then
																				orthIdx = gi
																			End If
																			memberLength = girderLength
																		End If
																	End If
																Next fi
															Next bi
														ElseIf aligned(gi) Then
															' An aligned beam adds no faces. Instead it defines
															' a vertical cut plane through the midpoint between
															' the two touching ends.
															Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
															Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
															Dim girderX As Double(,) = New Double(0, 0) {}
															Dim girderY As Double(,) = New Double(0, 0) {}
															Dim girderZ As Double(,) = New Double(0, 0) {}
															GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(startGirders(gi)), girderX, girderY, girderZ)
															Dim girderLength As Double = GarroLor.CoordTool.PointPointDist3D(gx1, gy1, gz1, gx2, gy2, gz2)
															If connectEnd = 1 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.S = 1) Then
																pinMatch(gi) = False
															End If
															If connectEnd = 2 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.E = 1) Then
																pinMatch(gi) = False
															End If
															GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHai)
															GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSta)
															Dim ax, ay, az, mx, my, mz, bx, by, bz As Double
															' Example: x1 = 1000 and gx1 = 1010 give mx = 1005.
															' Z is taken from this beam's start point.
															If connectEnd = 1 Then
																mx = (x1 + gx1) / 2.0#
																my = (y1 + gy1) / 2.0#
																mz = z1
															Else
																mx = (x1 + gx2) / 2.0#
																my = (y1 + gy2) / 2.0#
																mz = z1
															End If
															' The three points give a vertical plane. With
															' direction 0 it is x = mx, and with direction 1 it
															' is y = my, so the cut crosses the beam's main plan
															' axis.
															If direction = 0 Then
																ax = mx
																ay = my - 1000.0#
																az = mz
																bx = mx
																by = my
																bz = mz + 1000.0#
															Else
																ax = mx - 1000.0#
																ay = my
																az = mz
																bx = mx
																by = my
																bz = mz + 1000.0#
															End If
															alignPlane = New GarroLor.CoordTool.Plane3D(ax, ay, az, mx, my, mz, bx, by, bz)
															memberLength = girderLength
															alignedIdx = gi
														End If
														' Compared for every touching beam, including beams
														' that were neither crossing nor aligned. Those keep
														' the default pinMatch of True.
														If pinMatch(gi) <> pinned Then
															allPinMatch = False
														End If
													Next gi
													Dim found As Boolean = False
													Dim planeA As Double = 0.0#
													Dim planeB As Double = 0.0#
													Dim planeC As Double = 0.0#
													Dim planeD As Double = 0.0#
													' ResolveState is consulted only if at least one
													' crossing face was recorded. A beam that is only
													' aligned cannot trigger a trim on its own.
													If nearIdx > 0 OrElse farIdx > 0 Then
														' Returns 1 to use the near face, 2 to use the far
														' face or 3 to use the aligned mid-plane. Any other
														' value leaves found False and this end untrimmed.
														Dim state As Integer = ResolveState(index, poly, direction, leftWidth, leftHeight, length, memberLength, pinned, nearIdx, farIdx, alignedIdx, startGirders, connectEnds, pinMatch, sloped, allPinMatch)
														If state = 1 Then
															' For axis-parallel beams with an orthogonal
															' candidate, the orthogonal near face takes priority
															' and the link points to that beam. Otherwise the
															' overall near face is used.
															If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthIdx > 0 Then
																If nearOrthDist < Double.MaxValue Then
																	planeA = nearOrthPlane.NormalX
																	planeB = nearOrthPlane.NormalY
																	planeC = nearOrthPlane.NormalZ
																	planeD = nearOrthPlane.Offset
																	startLinks(index) = startGirders(orthIdx)
																	found = True
																End If
															ElseIf nearDist < Double.MaxValue Then
																planeA = nearPlane.NormalX
																planeB = nearPlane.NormalY
																planeC = nearPlane.NormalZ
																planeD = nearPlane.Offset
																startLinks(index) = nearId
																found = True
															End If
														ElseIf state = 2 Then
															' State 2 uses the far face, preferring the
															' orthogonal far face as in state 1.
															If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthIdx > 0 Then
																If farOrthDist > Double.MinValue Then
																	planeA = farOrthPlane.NormalX
																	planeB = farOrthPlane.NormalY
																	planeC = farOrthPlane.NormalZ
																	planeD = farOrthPlane.Offset
																	' For a far-face trim, this beam links to itself
																	' rather than to the connected beam.
																	startLinks(index) = index
																	found = True
																End If
															ElseIf farDist > Double.MinValue Then
																planeA = farPlane.NormalX
																planeB = farPlane.NormalY
																planeC = farPlane.NormalZ
																planeD = farPlane.Offset
																startLinks(index) = index
																found = True
															End If
														ElseIf state = 3 AndAlso alignPlane IsNot Nothing Then
															' The link goes to the nearest crossing beam if
															' there is one, otherwise to this beam itself.
															planeA = alignPlane.NormalX
															planeB = alignPlane.NormalY
															planeC = alignPlane.NormalZ
															planeD = alignPlane.Offset
															found = True
															If nearId > 0 Then
																startLinks(index) = nearId
															ElseIf farId > 0 Then
																startLinks(index) = index
															End If
														End If
													End If
													' Unlike the column path, the intersections here are
													' computed from the untrimmed working arrays and
													' written straight into poly.Solids. Corners with no
													' intersection keep their previous values.
													If found Then
														For si As Integer = 1 To UBound(startSolids, 1)
															Dim solid As Integer = startSolids(si)
															If CInt(solidX(solid, 0)) = -1 Then
																Dim crossX, crossY, crossZ As Double
																If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, 1), solidY(solid, 1), solidZ(solid, 1), solidX(solid, 2), solidY(solid, 2), solidZ(solid, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																	poly.Solids(solid).Points(1).x = crossX
																	poly.Solids(solid).Points(1).y = crossY
																	poly.Solids(solid).Points(1).z = crossZ
																End If
															Else
																For pi As Integer = 1 To 4
																	Dim crossX, crossY, crossZ As Double
																	If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, pi), solidY(solid, pi), solidZ(solid, pi), solidX(solid, pi + 4), solidY(solid, pi + 4), solidZ(solid, pi + 4), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																		poly.Solids(solid).Points(pi).x = crossX
																		poly.Solids(solid).Points(pi).y = crossY
																		poly.Solids(solid).Points(pi).z = crossZ
																	End If
																Next pi
															End If
														Next si
														' Marks the start end as trimmed, and Continue For
														' moves on to the end end.
														startTrimmed = True
														Continue For
													End If
												End If

												'終端側の梁との接続
												If side = 2 AndAlso Not endTrimmed AndAlso UBound(endGirders, 1) > 0 AndAlso endLinks(index) >= 0 Then
													' The end-end mirror of the start block, matching
													' beams at this beam's end point and measuring
													' distances from its start point.
													Dim farPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim nearPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim alignPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim farOrthPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim nearOrthPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D()
													Dim farDist As Double = Double.MinValue
													Dim nearDist As Double = Double.MaxValue
													Dim farOrthDist As Double = Double.MinValue
													Dim nearOrthDist As Double = Double.MaxValue
													Dim farId As Integer = 0
													Dim nearId As Integer = 0
													Dim memberLength As Double = 0.0#
													Dim pinMatch As Boolean() = New Boolean(UBound(endGirders, 1)) {}
													Dim connectEnds As Integer() = New Integer(UBound(endGirders, 1)) {}
													Dim sloped As Boolean() = New Boolean(UBound(endGirders, 1)) {}
													Dim aligned As Boolean() = New Boolean(UBound(endGirders, 1)) {}
													Dim orthogonal As Boolean() = New Boolean(UBound(endGirders, 1)) {}
													Dim allPinMatch As Boolean = True
													Dim farIdx As Integer = 0
													Dim nearIdx As Integer = 0
													Dim alignedIdx As Integer = 0
													Dim orthIdx As Integer = 0
													For gi As Integer = 1 To UBound(endGirders, 1)
														Dim gx1 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinSx
														Dim gy1 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinSy
														Dim gz1 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinSz
														Dim gx2 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinEx
														Dim gy2 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinEy
														Dim gz2 As Double = GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)).SinEz
														Dim crossing As Boolean = False
														Dim connectEnd As Integer = 0
														pinMatch(gi) = True
														aligned(gi) = False
														orthogonal(gi) = False
														connectEnds(gi) = 0
														sloped(gi) = False
														' The shared point here is this beam's end point
														' (x2, y2, z2).
														If GarroLor.CoordTool.PointPointDist3D(x2, y2, z2, gx1, gy1, gz1) <= GarroLor.CalcSub.Tolerance Then
															' This beam's direction is reversed (end toward
															' start) so that both lines again point away from
															' the shared point, keeping the same 90 and 180
															' meanings.
															Dim deg As Double = Math.Abs(GarroLor.CoordTool.LineLineDegree(x2, y2, x1, y1, gx1, gy1, gx2, gy2))
															If 45.0# <= deg And deg <= 135.0# Then
																crossing = True
																connectEnd = 1
															End If
															If Math.Abs(deg - 180.0#) < 0.01 Then
																If Math.Abs(GarroLor.CoordTool.LinePointDist(x1, y1, x2, y2, gx1, gy1)) < 5.0# Then
																	aligned(gi) = True
																	connectEnd = 1
																End If
															ElseIf Math.Abs(deg - 90.0#) < 0.01 Then
																orthogonal(gi) = True
																connectEnd = 1
															End If
														ElseIf GarroLor.CoordTool.PointPointDist3D(x2, y2, z2, gx2, gy2, gz2) <= GarroLor.CalcSub.Tolerance Then
															Dim deg As Double = Math.Abs(GarroLor.CoordTool.LineLineDegree(x2, y2, x1, y1, gx2, gy2, gx1, gy1))
															If 45.0# <= deg And deg <= 135.0# Then
																crossing = True
																connectEnd = 2
															End If
															If Math.Abs(deg - 180.0#) < 0.01 Then
																If Math.Abs(GarroLor.CoordTool.LinePointDist(x1, y1, x2, y2, gx2, gy2)) < 5.0# Then
																	aligned(gi) = True
																	connectEnd = 2
																End If
															ElseIf Math.Abs(deg - 90.0#) < 0.01 Then
																orthogonal(gi) = True
																connectEnd = 2
															End If
														End If
														If Math.Abs(gz1 - gz2) > GarroLor.CalcSub.Tolerance Then
															sloped(gi) = True
														End If
														connectEnds(gi) = connectEnd
														If crossing Then
															Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
															Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
															Dim girderX As Double(,) = New Double(0, 0) {}
															Dim girderY As Double(,) = New Double(0, 0) {}
															Dim girderZ As Double(,) = New Double(0, 0) {}
															GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)), girderX, girderY, girderZ)
															Dim girderLength As Double = GarroLor.CoordTool.PointPointDist3D(gx1, gy1, gz1, gx2, gy2, gz2)
															If connectEnd = 1 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.S = 1) Then
																pinMatch(gi) = False
															End If
															If connectEnd = 2 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.E = 1) Then
																pinMatch(gi) = False
															End If
															GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHai)
															GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSta)
															For bi As Integer = 1 To UBound(girderX, 1)
																Dim girderCorners As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
																For ki As Integer = 1 To 8
																	girderCorners(ki) = New GarroLor.CoordTool.Point3D(girderX(bi, ki), girderY(bi, ki), girderZ(bi, ki))
																Next ki
																If pinned Then
																	Dim moved As GarroLor.CoordTool.Point3D() = New GarroLor.CoordTool.Point3D(8) {}
																	For ki As Integer = 1 To 8
																		Dim cornerIdx, adjIdx As Integer
																		Select Case ki
																			Case 1
																				cornerIdx = 1 : adjIdx = 2
																			Case 2
																				cornerIdx = 2 : adjIdx = 1
																			Case 3
																				cornerIdx = 3 : adjIdx = 4
																			Case 4
																				cornerIdx = 4 : adjIdx = 3
																			Case 5
																				cornerIdx = 5 : adjIdx = 6
																			Case 6
																				cornerIdx = 6 : adjIdx = 5
																			Case 7
																				cornerIdx = 7 : adjIdx = 8
																			Case 8
																				cornerIdx = 8 : adjIdx = 7
																		End Select
																		moved(cornerIdx) = New GarroLor.CoordTool.Point3D()
																		GarroLor.CoordTool.CalcMove3D(girderCorners(cornerIdx), girderCorners(adjIdx), girderCorners(cornerIdx), pinOffset, moved(cornerIdx))
																	Next ki
																	For ki As Integer = 1 To 8
																		girderCorners(ki) = New GarroLor.CoordTool.Point3D(moved(ki))
																	Next ki
																End If
																For fi As Integer = 1 To 2
																	Dim p1, p2, p3 As Integer
																	Select Case fi
																		Case 1
																			p1 = 1 : p2 = 5 : p3 = 8
																		Case 2
																			p1 = 2 : p2 = 6 : p3 = 7
																	End Select
																	Dim boxPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D(girderX(bi, p1), girderY(bi, p1), girderZ(bi, p1), girderX(bi, p2), girderY(bi, p2), girderZ(bi, p2), girderX(bi, p3), girderY(bi, p3), girderZ(bi, p3))
																	Dim pinPlane As GarroLor.CoordTool.Plane3D = New GarroLor.CoordTool.Plane3D(girderCorners(p1).x, girderCorners(p1).y, girderCorners(p1).z, girderCorners(p2).x, girderCorners(p2).y, girderCorners(p2).z, girderCorners(p3).x, girderCorners(p3).y, girderCorners(p3).z)
																	Dim crossPt As GarroLor.CoordTool.Point3D = New GarroLor.CoordTool.Point3D()
																	If GarroLor.CoordTool.CalcCrossLinePlane(startPt, endPt, boxPlane, crossPt) <> -1 Then
																		' Distances are measured from this beam's start
																		' point, so near and far are counted from the
																		' opposite end, as on the start side.
																		Dim dist As Double = GarroLor.CoordTool.PointPointDist3D(x1, y1, z1, crossPt.x, crossPt.y, crossPt.z)
																		If nearDist > dist Then
																			nearDist = dist
																			If pinned Then
																				nearPlane = New GarroLor.CoordTool.Plane3D(pinPlane.NormalX, pinPlane.NormalY, pinPlane.NormalZ, pinPlane.Offset)
																			Else
																				nearPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			End If
																			nearId = endGirders(gi)
																			nearIdx = gi
																			memberLength = girderLength
																		End If
																		If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthogonal(gi) And nearOrthDist > dist Then
																			nearOrthDist = dist
																			If pinned Then
																				nearOrthPlane = New GarroLor.CoordTool.Plane3D(pinPlane.NormalX, pinPlane.NormalY, pinPlane.NormalZ, pinPlane.Offset)
																			Else
																				nearOrthPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			End If
																			If orthogonal(gi) Then
																				orthIdx = gi
																			End If
																			memberLength = girderLength
																		End If
																		If farDist < dist Then
																			farDist = dist
																			farPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			farId = endGirders(gi)
																			farIdx = gi
																			memberLength = girderLength
																		End If
																		If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthogonal(gi) And farOrthDist < dist Then
																			farOrthDist = dist
																			farOrthPlane = New GarroLor.CoordTool.Plane3D(boxPlane.NormalX, boxPlane.NormalY, boxPlane.NormalZ, boxPlane.Offset)
																			If orthogonal(gi) Then
																				orthIdx = gi
																			End If
																			memberLength = girderLength
																		End If
																	End If
																Next fi
															Next bi
														ElseIf aligned(gi) Then
															Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
															Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
															Dim girderX As Double(,) = New Double(0, 0) {}
															Dim girderY As Double(,) = New Double(0, 0) {}
															Dim girderZ As Double(,) = New Double(0, 0) {}
															GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(endGirders(gi)), girderX, girderY, girderZ)
															Dim girderLength As Double = GarroLor.CoordTool.PointPointDist3D(gx1, gy1, gz1, gx2, gy2, gz2)
															If connectEnd = 1 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.S = 1) Then
																pinMatch(gi) = False
															End If
															If connectEnd = 2 And Not (GarroLor.FileFormat.GirderGroupHatch.Sigu.E = 1) Then
																pinMatch(gi) = False
															End If
															GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHai)
															GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSta)
															Dim ax, ay, az, mx, my, mz, bx, by, bz As Double
															If connectEnd = 1 Then
																' Midpoint between this beam's end point and the
																' touching end of the aligned beam, at this beam's
																' end Z.
																mx = (x2 + gx1) / 2.0#
																my = (y2 + gy1) / 2.0#
																mz = z2
															Else
																mx = (x2 + gx2) / 2.0#
																my = (y2 + gy2) / 2.0#
																mz = z2
															End If
															If direction = 0 Then
																ax = mx
																ay = my - 1000.0#
																az = mz
																bx = mx
																by = my
																bz = mz + 1000.0#
															Else
																ax = mx - 1000.0#
																ay = my
																az = mz
																bx = mx
																by = my
																bz = mz + 1000.0#
															End If
															alignPlane = New GarroLor.CoordTool.Plane3D(ax, ay, az, mx, my, mz, bx, by, bz)
															memberLength = girderLength
															alignedIdx = gi
														End If
														If pinMatch(gi) <> pinned Then
															allPinMatch = False
														End If
													Next gi
													Dim found As Boolean = False
													Dim planeA As Double = 0.0#
													Dim planeB As Double = 0.0#
													Dim planeC As Double = 0.0#
													Dim planeD As Double = 0.0#
													If nearIdx > 0 OrElse farIdx > 0 Then
														' The end end uses the RShape values where the start
														' end used the LShape values.
														Dim state As Integer = ResolveState(index, poly, direction, rightWidth, rightHeight, length, memberLength, pinned, nearIdx, farIdx, alignedIdx, endGirders, connectEnds, pinMatch, sloped, allPinMatch)
														If state = 1 Then
															If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthIdx > 0 Then
																If nearOrthDist < Double.MaxValue Then
																	planeA = nearOrthPlane.NormalX
																	planeB = nearOrthPlane.NormalY
																	planeC = nearOrthPlane.NormalZ
																	planeD = nearOrthPlane.Offset
																	endLinks(index) = endGirders(orthIdx)
																	found = True
																End If
															ElseIf nearDist < Double.MaxValue Then
																planeA = nearPlane.NormalX
																planeB = nearPlane.NormalY
																planeC = nearPlane.NormalZ
																planeD = nearPlane.Offset
																endLinks(index) = nearId
																found = True
															End If
														ElseIf state = 2 Then
															If (Math.Abs(endPt.x - startPt.x) < 1.0# Or Math.Abs(endPt.y - startPt.y) < 1.0#) And orthIdx > 0 Then
																If farOrthDist > Double.MinValue Then
																	planeA = farOrthPlane.NormalX
																	planeB = farOrthPlane.NormalY
																	planeC = farOrthPlane.NormalZ
																	planeD = farOrthPlane.Offset
																	endLinks(index) = index
																	found = True
																End If
															ElseIf farDist > Double.MinValue Then
																planeA = farPlane.NormalX
																planeB = farPlane.NormalY
																planeC = farPlane.NormalZ
																planeD = farPlane.Offset
																endLinks(index) = index
																found = True
															End If
														ElseIf state = 3 AndAlso alignPlane IsNot Nothing Then
															planeA = alignPlane.NormalX
															planeB = alignPlane.NormalY
															planeC = alignPlane.NormalZ
															planeD = alignPlane.Offset
															found = True
															If nearId > 0 Then
																endLinks(index) = nearId
															ElseIf farId > 0 Then
																endLinks(index) = index
															End If
														End If
													End If
													If found Then
														' Applies the chosen plane to the end solids: point
														' 2 for two-point solids, and corners 5–8 along
														' edges from corners 1–4 for box solids.
														For si As Integer = 1 To UBound(endSolids, 1)
															Dim solid As Integer = endSolids(si)
															If CInt(solidX(solid, 0)) = -1 Then
																Dim crossX, crossY, crossZ As Double
																If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, 1), solidY(solid, 1), solidZ(solid, 1), solidX(solid, 2), solidY(solid, 2), solidZ(solid, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																	poly.Solids(solid).Points(2).x = crossX
																	poly.Solids(solid).Points(2).y = crossY
																	poly.Solids(solid).Points(2).z = crossZ
																End If
															Else
																For pi As Integer = 5 To 8
																	Dim crossX, crossY, crossZ As Double
																	If GarroLor.CoordTool.CalcCrossLinePlane(solidX(solid, pi - 4), solidY(solid, pi - 4), solidZ(solid, pi - 4), solidX(solid, pi), solidY(solid, pi), solidZ(solid, pi), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
																		poly.Solids(solid).Points(pi).x = crossX
																		poly.Solids(solid).Points(pi).y = crossY
																		poly.Solids(solid).Points(pi).z = crossZ
																	End If
																Next pi
															End If
														Next si
														endTrimmed = True
													End If
												End If
											Next side
											' The polygon is stored only if at least one end was
											' trimmed by a column or a beam. SetPolygonData builds
											' the entry from poly.
											If startTrimmed Or endTrimmed Then
												count += 1
												result(count) = GarroLor.SetDataClass.SetPolygonData(poly)
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If
				' Cuts result down to the filled slots. With count = 0 it keeps only the empty
				' slot 0.
				ReDim Preserve result(count)
				' The merge runs whenever the flag is set, even if no polygon was trimmed in this
				' call.
				GarroLor.Poly3D.MergePolygonsIntoModel(result)
			End If
			' Returns Nothing when ConnectFlags(6) is off. Otherwise it returns the array passed
			' to the merge.
			Return result
		End Function
	End Class
End Namespace
