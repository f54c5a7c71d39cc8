' Recomputes the heights of one section prism polygon passed by reference from the polygons
' connected to it, and does the same for its matching 2105 polygon in the drawing body when one
' exists, then merges the changed polygons into Poly3D. The work runs only under these conditions:
' ConnectFlags(1) is set, the index appears in updateIndices, an FChai record matches the
' polygon's HaiRec with KLVL2 of 0 and a nonzero AutoFlagB, and SetFCCstaData accepts its Fugo.
' The connected polygons choose the case. A top face clips the prism and reshapes the top polygon;
' failing that, a matching CCCHAI polygon, a left face, a right face or no face at all sets the
' new heights. Each updated polygon has its start and end points re-averaged from its solid
' corners and is copied into the result array, which is trimmed and merged on the way out.
Option Strict Off
Option Explicit On
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat


Namespace App.Geometry
Partial Friend Class PolygonSplitter
	'------------------------------------------------------------------------------------------
	'　三次元配管展開図面で、配管フォームコマンドの起工番号単位の形状更新処理 
	'------------------------------------------------------------------------------------------
	Private Shared Function AdjustPolygonHeights(ByVal polyIndex As Integer, ByRef poly As Polygon3DArrayxStructure, ByVal updateIndices() As Integer) As Polygon3DArrayxStructure()
		' Count of filled slots in p1; slot 0 is never filled, so results start at index 1.
		Dim resultCount As Integer = 0
		Dim p1 As FileFormat.Polygon3DArrayxStructure()
		' First marks whether polyIndex is listed, then is reused below as the flag that the prism
		' was changed and must be written out.
		Dim flgUpdateChk As Boolean

		' All work, including the merge at the end, runs only when ConnectFlags(1) is True; otherwise p1 is
		' never allocated and Nothing is returned.
		If Poly3D.MemberFlags.ConnectFlags(1) = True Then 	' 三次元配管展開図・平面形状単位を利用した場合にのみ実行する
		' Sized from the model's polygon count, although at most three entries are filled: the top
		' polygon, poly and p0K.
		ReDim p1(Poly3D.PolygonCount)
		' Scanning starts at 1, so element 0 of updateIndices is never matched; an unlisted
		' polygon produces no results.
		For i As Integer = 1 To UBound(updateIndices)
			If polyIndex = updateIndices(i) Then
				flgUpdateChk = True
				Exit For
			End If
		Next i
		If flgUpdateChk = True Then
			Dim p2F2(,), p2F3(,), p2F4(,), p2K2(,), p2K3(,), p2K4(,) As Double
			ReDim p2F2(0, 0)
			ReDim p2F3(0, 0)
			ReDim p2F4(0, 0)
			ReDim p2K2(0, 0)
			ReDim p2K3(0, 0)
			ReDim p2K4(0, 0)
			Dim hatchFound As Boolean = False
			' The first FChai whose GID equals the polygon's HaiRec becomes the shared
			' FoundationCoreHatch, whose Fugo and NodeID later steps read.
			For i As Integer = 1 To UBound(Poly3D.AllData.FChai)
				If Poly3D.AllData.FChai(i).GID = poly.HaiRec Then
					FileFormat.FoundationCoreHatch = SetDataClass.SetFCChai(Poly3D.AllData.FChai(i))
					hatchFound = True
					Exit For
				End If
			Next i
			' hatchFound prevents acting on a FoundationCoreHatch left over from an earlier call
			' when no record matched.
			If hatchFound AndAlso FileFormat.FoundationCoreHatch.Level.KLVL2 = 0 AndAlso FileFormat.FoundationCoreHatch.AutoFlagB <> 0 Then
				' ----- 図面本体の2105ポリゴンデータを探す
				Dim idx2 As Integer = SetDataClass.SearchPolyData({0, 2105}, FileFormat.FoundationCoreHatch.GID, Poly3D.AllData.PolygonArray)
				' Stays Nothing when no 2105 polygon exists; later uses of p0K are guarded by idx2
				' > 0 or an IsNot Nothing test.
				Dim p0K As FileFormat.Polygon3DArrayxStructure = Nothing
				If SetDataClass.SetFCCstaData(SCLib4.RemoveSpaces(FileFormat.FoundationCoreHatch.Fugo)) <> 0 Then
					' ----- 配管外形（品名に対するポリゴン外形）の各構成点を取得
					SetDataClass.SetPolygonPoint(poly, p2F2, p2F3, p2F4)
					
					' ■スケール図面の場合
					If idx2 > 0 Then
						' p0K reaches the model only through the result array and the merge at the
						' end, not by writing into PolygonArray here.
						p0K = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(idx2))
						' ----- 配管外形（品名に対するポリゴン外形）の各構成点を取得
						SetDataClass.SetPolygonPoint(p0K, p2K2, p2K3, p2K4)
					End If

					' ----- 鋼管取付部を探す
					Dim spAstUp, spALft, spARgt As Integer
					spAstUp = 0 : spALft = 0 : spARgt = 0
					' If several connected polygons share a LineID, the last one in Connect wins.
					For i As Integer = 1 To UBound(poly.Connect)
						Select Case Poly3D.AllData.PolygonArray(poly.Connect(i).ConnectHaiRec).LineID
							Case CadLineID.KisoID			' 鋼管(上面)			2002
								spAstUp = poly.Connect(i).ConnectHaiRec
							Case CadLineID.RharID			' 鋼管(左側)			2402
								spALft = poly.Connect(i).ConnectHaiRec
							Case CadLineID.SlabID			' 鋼管(右側)			2702
								spARgt = poly.Connect(i).ConnectHaiRec
						End Select
					Next i
					
					' Cleared here so that only a branch that actually reshapes the prism marks it
					' for output.
					flgUpdateChk = False
					
					' ----- 上面ポイがあれば上面ポイの中心を通る、鉛直面で断面をとる
					If spAstUp > 0 Then
						' Top face case: both prisms are clipped against the top polygon's faces,
						' then the top polygon itself is rebuilt and emitted ahead of poly and
						' p0K.
						Dim px0, py0, pz0 As Double(,)
						ReDim px0(0, 0)
						ReDim py0(0, 0)
						ReDim pz0(0, 0)
						SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(spAstUp), px0, py0, pz0)
						' 位置指示点との交点を取得(位置指示しているIndexの点を含む鉛直面を作成しそれとの交点を取得)
						CalcSub.ClipCellFaces(1, UBound(px0, 1), px0, py0, pz0, 0, p2F2, p2F3, p2F4, -1, -1, False)
						CalcSub.LoadPolygonStructure(poly, p2F2, p2F3, p2F4)		'　総位置データの格納
						If idx2 > 0 Then
							' 位置指示点との交点を取得(位置指示しているIndexの点を含む鉛直面を作成しそれとの交点を取得)
							CalcSub.ClipCellFaces(1, UBound(px0, 1), px0, py0, pz0, 0, p2K2, p2K3, p2K4, -1, -1, False)
							CalcSub.LoadPolygonStructure(p0K, p2K2, p2K3, p2K4)	'　総位置データの格納 
						End If
						Dim p0Ast As FileFormat.Polygon3DArrayxStructure = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(spAstUp))
						Dim px3, py3, pz3 As Double(,)
						ReDim px3(0, 0)
						ReDim py3(0, 0)
						ReDim pz3(0, 0)
						' The clipped prism matrices are copied into px3..pz3 for
						' ComputeCornerPositions, whose result in px0..pz0 is then loaded into
						' p0Ast.
						ResizeAndCopyMatrices(px3, py3, pz3, p2F2, p2F3, p2F4, p2K2, p2K3, p2K4, idx2)
						ComputeCornerPositions(UBound(px0, 1), px0, py0, pz0, px3, py3, pz3)
						CalcSub.LoadPolygonStructure(p0Ast, px0, py0, pz0)	' 座標復元
						' ポリゴンに格納
						resultCount = resultCount + 1
						p1(resultCount) = SetDataClass.SetPolygonData(p0Ast)
						flgUpdateChk = True
					Else
						' Without a top face, a prism whose floors are both above 1 first looks
						' for a CCCHAI RhasID polygon whose FloorTo equals this prism's FloorFrom
						' and whose CChai group carries the hatch's NodeID.
						If spAstUp = 0 And poly.FloorFrom > 1 And poly.FloorTo > 1 Then
							For i As Integer = 1 To UBound(Poly3D.AllData.PolygonArray)
								If Poly3D.AllData.PolygonArray(i).HaiFile = "CCCHAI" And _
									Poly3D.AllData.PolygonArray(i).LineID = CadLineID.RhasID AndAlso _
									Poly3D.AllData.PolygonArray(i).FloorTo = poly.FloorFrom Then

									For j As Integer = 1 To UBound(Poly3D.AllData.CChai)
										If Poly3D.AllData.PolygonArray(i).HaiRec = Poly3D.AllData.CChai(j).GroupId Then
											' ----------------------------------------------------------
											' カット点群ポイの場合の継手部ポリゴンをカット点以上に昇格処理
											' ----------------------------------------------------------
											If Poly3D.AllData.CChai(j).TNodeID = FileFormat.FoundationCoreHatch.NodeID Then
												' Highest z over all solids: a solid with PointNum
												' -1 contributes only Points(2), the others every
												' listed point. Example: solids reaching z 300, 450
												' and 420 give 450.
												Dim maxHgt As Double = Double.MinValue
												For k As Integer = 1 To Poly3D.AllData.PolygonArray(i).SolidNum
													If Poly3D.AllData.PolygonArray(i).Solids(k).PointNum = -1 Then
														Dim hgtWork As Double = Poly3D.AllData.PolygonArray(i).Solids(k).Points(2).z
														If maxHgt < hgtWork Then
															maxHgt = hgtWork
														End If
													Else
														For j2 As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(k).PointNum
															Dim hgtWork As Double = Poly3D.AllData.PolygonArray(i).Solids(k).Points(j2).z
															If maxHgt < hgtWork Then
																maxHgt = hgtWork
															End If
														Next j2
													End If
												Next k
												' Stays MinValue only if no solid contributed; the
												' search then moves on to the next candidate
												' polygon.
												If maxHgt > Double.MinValue Then
													' Only the first four corners of the first solid are
													' lifted; points 5 to 8 keep their heights.
													poly.Solids(1).Points(1).z = maxHgt
													poly.Solids(1).Points(2).z = maxHgt
													poly.Solids(1).Points(3).z = maxHgt
													poly.Solids(1).Points(4).z = maxHgt
													If p0K IsNot Nothing Then
														p0K.Solids(1).Points(1).z = maxHgt
														p0K.Solids(1).Points(2).z = maxHgt
														p0K.Solids(1).Points(3).z = maxHgt
														p0K.Solids(1).Points(4).z = maxHgt
													End If
													flgUpdateChk = True
													' Jumps straight to the output step, skipping the
													' left and right face cases.
													GoTo EndLine
												End If
											End If
											' Only the first CChai with a matching GroupId is
											' checked for each candidate polygon.
											Exit For
										End If
									Next j
								End If
							Next i
						End If
						' Left face case: each row of px4 is a face with corners in columns 1, 2,
						' 5 and 6. The height is taken where the prism's centre line pierces a
						' face that contains its start point, or else from the face edge nearest
						' that point.
						If spAstUp = 0 And spALft > 0 Then
							Dim px4, py4, pz4 As Double(,)
							ReDim px4(0, 0)
							ReDim py4(0, 0)
							ReDim pz4(0, 0)
							SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(spALft), px4, py4, pz4)
							
							Dim idxMaxHgtBox As Integer = 0
							Dim maxHgt As Double = 0
							' 鋼管左ポイ
							
							Dim maxSEz As Double = Double.MaxValue
							For i As Integer = 1 To UBound(px4, 1)
								Dim ix1, ix2, ix3, ix4 As Integer
								ix1 = 1
								ix2 = 2
								ix3 = 5
								ix4 = 6
								Dim BBx As New BoundingBox3D
								MinMax3D(New Point3D(px4(i, ix1), py4(i, ix1), 0), 0, BBx)
								MinMax3D(New Point3D(px4(i, ix2), py4(i, ix2), 0), 0, BBx)
								MinMax3D(New Point3D(px4(i, ix3), py4(i, ix3), 0), 0, BBx)
								MinMax3D(New Point3D(px4(i, ix4), py4(i, ix4), 0), 0, BBx)
								' pox and poy take the corners in the order 1, 2, 6, 5 so the
								' point-in-region test walks the quadrilateral around its outline.
								Dim pox(4), poy(4) As Double
								Dim ppx, ppy, ppz, ppw As Double
								Dim cx, cy, cz As Double
								pox(1) = px4(i, ix1)
								poy(1) = py4(i, ix1)
								pox(2) = px4(i, ix2)
								poy(2) = py4(i, ix2)
								pox(3) = px4(i, ix4)
								poy(3) = py4(i, ix4)
								pox(4) = px4(i, ix3)
								poy(4) = py4(i, ix3)
								' Plane of the face through corners 1, 2 and 5, used for the
								' line-plane intersection below.
								CalcMartinNewell(px4(i, ix1), py4(i, ix1), pz4(i, ix1), _
												px4(i, ix2), py4(i, ix2), pz4(i, ix2), _
												px4(i, ix3), py4(i, ix3), pz4(i, ix3), _
												ppx, ppy, ppz, ppw)
								'鋼管左ポイと位置指示 中心線[hit test]
								If BBx.Xmin <= poly.SinSx And poly.SinSx <= BBx.Xmax Then
									If BBx.Ymin <= poly.SinSy And poly.SinSy <= BBx.Ymax Then
										If CalcPointIntoRegion(pox, poy, poly.SinSx, poly.SinSy, True) = True Then
											If CalcCrossLinePlane(poly.SinSx, poly.SinSy, poly.SinSz, _
																  poly.SinEx, poly.SinEy, poly.SinEz, _
																  ppx, ppy, ppz, ppw, cx, cy, cz) <> -1 Then
												' A hit wins outright: it overrides any nearest-edge
												' choice from earlier rows and ends the scan.
												idxMaxHgtBox = i
												maxHgt = cz
												Exit For
											End If
										End If
									End If
								End If
								' Otherwise the nearest edge is tracked by the LinePointDist from
								' the start point to edge 1-2 and to edge 5-6, and that edge's
								' mean z becomes the height. Example: if corners 1 and 2 at z 10
								' and 12 are nearest, the height is 11.
								Dim linepointDist1 As Double = System.Math.Abs(LinePointDist(px4(i, ix1), py4(i, ix1), _
															 px4(i, ix2), py4(i, ix2), poly.SinSx, poly.SinSy))
								If maxSEz > linepointDist1 Then
									idxMaxHgtBox = i
									maxHgt = (pz4(i, ix1) + pz4(i, ix2)) / 2
									maxSEz = linepointDist1
								End If
								linepointDist1 = System.Math.Abs(LinePointDist(px4(i, ix3), py4(i, ix3), _
															 px4(i, ix4), py4(i, ix4), poly.SinSx, poly.SinSy))
								If maxSEz > linepointDist1 Then
									idxMaxHgtBox = i
									maxHgt = (pz4(i, ix3) + pz4(i, ix4)) / 2
									maxSEz = linepointDist1
								End If
							Next
							'断面図堀が無く、位置指示点が左側面に含まれている場合更新
							If idxMaxHgtBox > 0 Then
								' For a solid with PointNum -1 only Points(1) is set; otherwise
								' corners 1 to 4 are.
								If poly.Solids(1).PointNum = -1 Then
									poly.Solids(1).Points(1).z = maxHgt
								Else
									For n As Integer = 1 To 4
									    poly.Solids(1).Points(n).z = maxHgt
								    Next
								End If
								If idx2 > 0 Then
									If p0K.Solids(1).PointNum = -1 Then
										p0K.Solids(1).Points(1).z = maxHgt
									Else
										For n As Integer = 1 To 4
											p0K.Solids(1).Points(n).z = maxHgt
										Next
									End If
								End If
								flgUpdateChk = True
								GoTo EndLine
							End If
						End If
						' Right face case: the same clipping as the top face case, but over every
						' row of the right polygon's matrix except the last, and no extra polygon
						' is emitted.
						If spAstUp = 0 And spALft = 0 And spARgt > 0 Then
							Dim p2F2w, p2F3w, p2F4w As Double(,)
							ReDim p2F2w(0, 0)
							ReDim p2F3w(0, 0)
							ReDim p2F4w(0, 0)
							' 鋼管右ポイ
							SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(spARgt), p2F2w, p2F3w, p2F4w)
							' 位置指示点との交点を取得(位置指示しているIndexの点を含む鉛直面を作成しそれとの交点を取得)
							CalcSub.ClipCellFaces(1, UBound(p2F2w, 1) - 1, p2F2w, p2F3w, p2F4w, 0, p2F2, p2F3, p2F4, -1, -1, False)
							CalcSub.LoadPolygonStructure(poly, p2F2, p2F3, p2F4)		'　総位置データの格納
							If idx2 > 0 Then
								' 位置指示点との交点を取得(位置指示しているIndexの点を含む鉛直面を作成しそれとの交点を取得)
								CalcSub.ClipCellFaces(1, UBound(p2F2w, 1) - 1, p2F2w, p2F3w, p2F4w, 0, p2K2, p2K3, p2K4, -1, -1, False)
								CalcSub.LoadPolygonStructure(p0K, p2K2, p2K3, p2K4)	'　総位置データの格納 
							End If
							flgUpdateChk = True
						ElseIf spAstUp = 0 And spALft = 0 And spARgt = 0 Then
							' 鋼管の上面・左右面が無い場合は、鋼管断面プリズムを下へ移動する
							Const MOVE_VAL = 1000
							If poly.Solids(1).PointNum = -1 Then
								poly.Solids(1).Points(1).z = poly.Solids(1).Points(2).z - MOVE_VAL
							Else
								poly.Solids(1).Points(1).z = poly.Solids(1).Points(5).z - MOVE_VAL
								poly.Solids(1).Points(2).z = poly.Solids(1).Points(6).z - MOVE_VAL
								poly.Solids(1).Points(3).z = poly.Solids(1).Points(7).z - MOVE_VAL
								poly.Solids(1).Points(4).z = poly.Solids(1).Points(8).z - MOVE_VAL
							End If
							If idx2 > 0 Then
								If p0K.Solids(1).PointNum = -1 Then
									p0K.Solids(1).Points(1).z = p0K.Solids(1).Points(2).z - MOVE_VAL
								Else
									p0K.Solids(1).Points(1).z = p0K.Solids(1).Points(5).z - MOVE_VAL
									p0K.Solids(1).Points(2).z = p0K.Solids(1).Points(6).z - MOVE_VAL
									p0K.Solids(1).Points(3).z = p0K.Solids(1).Points(7).z - MOVE_VAL
									p0K.Solids(1).Points(4).z = p0K.Solids(1).Points(8).z - MOVE_VAL
								End If
							End If
							flgUpdateChk = True
						End If
					End If
EndLine:
					' The start point becomes the mean of corners 1 to 4 and the end point the
					' mean of corners 5 to 8 of the first solid, so the centre line follows the
					' new heights.
					If flgUpdateChk = True Then
						' 図面上の指示点の更新
						poly.SinSx = (poly.Solids(1).Points(1).x + poly.Solids(1).Points(2).x + poly.Solids(1).Points(3).x + poly.Solids(1).Points(4).x) / 4
						poly.SinSy = (poly.Solids(1).Points(1).y + poly.Solids(1).Points(2).y + poly.Solids(1).Points(3).y + poly.Solids(1).Points(4).y) / 4
						poly.SinSz = (poly.Solids(1).Points(1).z + poly.Solids(1).Points(2).z + poly.Solids(1).Points(3).z + poly.Solids(1).Points(4).z) / 4
						poly.SinEx = (poly.Solids(1).Points(5).x + poly.Solids(1).Points(6).x + poly.Solids(1).Points(7).x + poly.Solids(1).Points(8).x) / 4
						poly.SinEy = (poly.Solids(1).Points(5).y + poly.Solids(1).Points(6).y + poly.Solids(1).Points(7).y + poly.Solids(1).Points(8).y) / 4
						poly.SinEz = (poly.Solids(1).Points(5).z + poly.Solids(1).Points(6).z + poly.Solids(1).Points(7).z + poly.Solids(1).Points(8).z) / 4
						resultCount = resultCount + 1
						p1(resultCount) = SetDataClass.SetPolygonData(poly)
						If idx2 > 0 Then
							' p0K takes its start and end points from poly's corners, not its own,
							' which keeps both polygons on the same centre line.
							p0K.SinSx = (poly.Solids(1).Points(1).x + poly.Solids(1).Points(2).x + poly.Solids(1).Points(3).x + poly.Solids(1).Points(4).x) / 4
							p0K.SinSy = (poly.Solids(1).Points(1).y + poly.Solids(1).Points(2).y + poly.Solids(1).Points(3).y + poly.Solids(1).Points(4).y) / 4
							p0K.SinSz = (poly.Solids(1).Points(1).z + poly.Solids(1).Points(2).z + poly.Solids(1).Points(3).z + poly.Solids(1).Points(4).z) / 4
							p0K.SinEx = (poly.Solids(1).Points(5).x + poly.Solids(1).Points(6).x + poly.Solids(1).Points(7).x + poly.Solids(1).Points(8).x) / 4
							p0K.SinEy = (poly.Solids(1).Points(5).y + poly.Solids(1).Points(6).y + poly.Solids(1).Points(7).y + poly.Solids(1).Points(8).y) / 4
							p0K.SinEz = (poly.Solids(1).Points(5).z + poly.Solids(1).Points(6).z + poly.Solids(1).Points(7).z + poly.Solids(1).Points(8).z) / 4
							resultCount = resultCount + 1
							p1(resultCount) = SetDataClass.SetPolygonData(p0K)
						End If
					End If
				End If
			End If
		End If

		' Trims p1 to the filled entries; with no result this leaves only the empty slot 0, which
		' is still merged and returned.
		ReDim Preserve p1(resultCount)
		Poly3D.MergePolygonsIntoModel(p1)
		End If	' 三次元配管展開図・平面形状単位を利用した場合にのみ実行する

		' Callers receive the same array that was merged, with the results starting at index 1.
		AdjustPolygonHeights = p1
	End Function
End Class
End Namespace
