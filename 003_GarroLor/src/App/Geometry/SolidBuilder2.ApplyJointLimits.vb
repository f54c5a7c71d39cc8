' Builds the 3D solids of one member between startPoint and endPoint by splitting it into a main
' section and optional left and right joint and end pieces, each produced by a shape-specific
' builder that appends to solids. A key list decides which pieces exist and in what order. The
' loop then appends each piece, clips the main piece to the joint length on sloped members, and
' reshapes each joint or end piece so that its face meets the piece it adjoins. Index variables
' carry the first solid index of each piece between iterations, so the key order 1, 2, 3, 4, 5
' must be kept. When DeLengS is nonzero and shorter than the matching end length, the main and end
' pieces are merged back into three solids. Finally, "DM" members have their main and joint solids
' flagged through PointNot.
Option Strict Off
Option Explicit On
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.Polygon3DArrayxStructure
Imports GarroLor.BasicTool
Imports GarroLor.CalcSub
Imports GarroLor.CoordTool
Imports GarroLor.FilePut
Imports SCLib4
Imports SBIMIpGFData

Namespace App.Geometry
Partial Friend Class SolidBuilder2

#Region "SRC柱壁面構成生成処理"
	'=======================================================================================
	' 機能 : SRC柱壁面構成生成処理
	' 引数 : GGGHAIxStructure  frame          骨組データ
	'      : GGGSTAxStructure  shape          躯体形状データ
	'      : Integer           frameIndex     骨組データindex
	'      : Point3D           startPoint     開始座標
	'      : Point3D           endPoint       終了座標
	'      : Polygon3DSolid[]  solids         3D構成ポリゴン配列
	'      : plane3D           startPlane,endPlane   startPlane:Xの手前側の面情報,endPlane:Xの向こう側の面情報
	' 戻値 : なし
	'=======================================================================================
	Private Shared Sub ApplyJointLimits(ByVal frame As GGGHAIxStructure, ByVal shape As GGGSTAxStructure, ByVal frameIndex As Integer, ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByRef solids() As Polygon3DSolid, Optional ByVal startPlane As Plane3D = Nothing, Optional ByVal endPlane As Plane3D = Nothing)

		Dim startX As Double
		Dim startY As Double
		Dim startZ As Double
		Dim endX As Double
		Dim endY As Double
		Dim endZ As Double
		Dim moveX As Double
		Dim moveY As Double
		Dim moveZ As Double
		Dim p2X As Double
		Dim p2Y As Double
		Dim p2Z As Double
		Dim p3X As Double
		Dim p3Y As Double
		Dim p3Z As Double
		Dim planeA As Double
		Dim planeB As Double
		Dim planeC As Double
		Dim planeD As Double
		Dim crossX As Double
		Dim crossY As Double

		Dim newX As Double
		Dim newY As Double
		Dim newZ As Double

		Dim baseIndex As Integer
		Dim rightKey As Integer
		Dim leftKey As Integer
		Dim keyCount As Integer
		Dim lastIndex As Integer
		Dim leftJointIndex As Integer
		Dim rightJointIndex As Integer
		Dim leftEndIndex As Integer
		Dim rightEndIndex As Integer
		baseIndex = 0

		' Nothing is built when both points share the same x, so solids is left untouched for such
		' input.
		If startPoint.x <> endPoint.x Then



			Dim axisVec As New Vector3D
			Dim tate1 As New Vector3D
			Dim ax As New Vector3D
			' axisVec, tate1 and ax receive the member's local axes; they are passed unchanged to
			' every section builder below.
			Call CalcSub.ComputeAxisFrame(startPoint, endPoint, axisVec, tate1, ax)

			Dim offset As Double = 0
			If shape.CenterBracing.e2 > 0.00001 Then
				offset = shape.CenterBottomWidth / 2 - shape.CenterBracing.e2
			ElseIf shape.CenterBracing.e2 < 0 Then
				offset = -(shape.CenterBottomWidth / 2 + shape.CenterBracing.e2)
			End If

			' 移動
			Dim fp As New Point3D With {
				.x = startPoint.x,
				.y = startPoint.y,
				.z = startPoint.z
			}
			Dim gp As New Point3D With {
				.x = endPoint.x,
				.y = endPoint.y,
				.z = endPoint.z
			}

			Call CalcSub.TransformPointOffset(fp.x, fp.y, fp.z, offset, -shape.CShape.HH / 2, tate1.x, tate1.y, tate1.z, ax.x, ax.y, ax.z, startPoint.x, startPoint.y, startPoint.z)
			Call CalcSub.TransformPointOffset(gp.x, gp.y, gp.z, offset, -shape.CShape.HH / 2, tate1.x, tate1.y, tate1.z, ax.x, ax.y, ax.z, endPoint.x, endPoint.y, endPoint.z)


			' With DiaphragmFlag set, each end is replaced by the crossing of the member line with
			' its plane; the end crossing uses the already moved startPoint, which still lies on
			' the same line.
			If DevelopmentFlag.DiaphragmFlag Then
				Dim fg As New Point3D
				If startPlane IsNot Nothing AndAlso startPlane IsNot New Plane3D() Then
					CoordTool.CalcCrossLinePlane(startPoint, endPoint, startPlane, fg)
					startPoint.x = fg.x
					startPoint.y = fg.y
					startPoint.z = fg.z
				End If
				If endPlane IsNot Nothing AndAlso endPlane IsNot New Plane3D() Then
					CoordTool.CalcCrossLinePlane(startPoint, endPoint, endPlane, fg)
					endPoint.x = fg.x
					endPoint.y = fg.y
					endPoint.z = fg.z
				End If
			End If

			' 特殊判定
			Dim keys(5) As Integer
			' keys(1) is always 1, the main section; further keys are appended in ascending order
			' 2, 3, 4, 5, so at most five entries are used and they fit keys(1..5). Later keys
			' read indices set by earlier ones: 4 reads leftJointIndex from 2, and 5 reads
			' rightJointIndex from 3.
			keyCount = 1
			keys(keyCount) = 1
			' leftKey and rightKey remember the last left-side and right-side key added; they stay
			' 0 in the two DeLengS special cases, so AdjustSolidPoints is then never called.
			leftKey = 0
			rightKey = 0

			' DeLengS positive and shorter than LeftLengthS: only the main section and a left end
			' piece (4) are built, and the joint lengths are zeroed so no joint piece or joint
			' clipping follows. The negative case mirrors this on the right with key 5.
			If frame.DeLengS > 0 And Math.Abs(frame.DeLengS) < shape.LeftLengthS Then
				keyCount = keyCount + 1
				keys(keyCount) = 4
				frame.Joint.SL = 0
				frame.Joint.EL = 0
			ElseIf frame.DeLengS < 0 And Math.Abs(frame.DeLengS) < shape.RightLengthS Then
				keyCount = keyCount + 1
				keys(keyCount) = 5
				frame.Joint.SL = 0
				frame.Joint.EL = 0
			Else
				' A joint piece is added only when the joint length exceeds the end length, e.g.
				' SL 800 with LeftLengthS 300 adds key 2, while SL 300 with LeftLengthS 300 does
				' not.
				If frame.Joint.SL > 0 And frame.Joint.SL > shape.LeftLengthS Then
					keyCount = keyCount + 1
					keys(keyCount) = 2
					leftKey = 2
				End If
				If frame.Joint.EL > 0 And frame.Joint.EL > shape.RightLengthS Then
					keyCount = keyCount + 1
					keys(keyCount) = 3
					rightKey = 3
				End If
				' End pieces: with DeLengS zero both sides may get one, otherwise only the side
				' matching the sign of DeLengS, and only where that side's end length is positive.
				If frame.DeLengS = 0 Then
					If shape.LeftLengthS > 0 Then
						keyCount = keyCount + 1
						keys(keyCount) = 4
						leftKey = 4
					End If
					If shape.RightLengthS > 0 Then
						keyCount = keyCount + 1
						keys(keyCount) = 5
						rightKey = 5
					End If
				Else
					If (frame.DeLengS > 0 And shape.LeftLengthS > 0) Then
						keyCount = keyCount + 1
						keys(keyCount) = 4
						leftKey = 4
					End If
					If (frame.DeLengS < 0 And shape.RightLengthS > 0) Then
						keyCount = keyCount + 1
						keys(keyCount) = 5
						rightKey = 5
					End If
				End If
			End If

			' Each index holds the solids index of the first solid a piece appended; 0 means that
			' piece does not exist.
			lastIndex = 0
			leftJointIndex = 0
			rightJointIndex = 0
			leftEndIndex = 0
			rightEndIndex = 0

			' Snapshot of the possibly moved end points; secStart and secEnd are reset to these
			' after every piece.
			startX = startPoint.x
			startY = startPoint.y
			startZ = startPoint.z
			endX = endPoint.x
			endY = endPoint.y
			endZ = endPoint.z

			Dim secStart As New Point3D(startX, startY, startZ)
			Dim secEnd As New Point3D(endX, endY, endZ)
			' stx and edx keep the main section's shortened start and end from key 1 for use by
			' end pieces 4 and 5.
			Dim stx As New Point3D
			Dim edx As New Point3D
			Dim renumber As Integer
			For i1 As Integer = 1 To keyCount
				Dim ShapeName As String = ""
				Dim Kubun As Integer = 0
				Dim angle As Double = 0
				' Each key picks the shape code, the Kubun end class and the section span passed
				' to the builder.
				Select Case keys(i1)
					' Main section: Kubun is 3 when it is the only piece, else 0. Each end is
					' shortened by the larger of its end length and joint length, e.g. LeftLengthS
					' 300 and SL 500 move secStart 500 from the start toward the end; angle only
					' carries that length here.
					Case 1
						ShapeName = RemoveSpaces(shape.CShape.KEI)
						If keyCount = 1 Then
							Kubun = 3
						Else
							Kubun = 0
						End If
						' A "DM" main shape is built with the left shape code instead.
						If ShapeName = "DM" Then
							ShapeName = RemoveSpaces(shape.LShape.KEI)
						End If
						If shape.LeftLengthS > 0 Or frame.Joint.SL > 0 Then
							If shape.LeftLengthS > frame.Joint.SL Then
								angle = shape.LeftLengthS
							Else
								angle = frame.Joint.SL
							End If
							CoordTool.CalcMove3D(startX, startY, startZ, startX, startY, startZ, endX, endY, endZ, angle, stx.x, stx.y, stx.z)
							secStart = New Point3D(stx)
						End If
						If shape.RightLengthS > 0 Or frame.Joint.EL > 0 Then
							If shape.RightLengthS > frame.Joint.EL Then
								angle = shape.RightLengthS
							Else
								angle = frame.Joint.EL
							End If
							CoordTool.CalcMove3D(endX, endY, endZ, endX, endY, endZ, startX, startY, startZ, angle, edx.x, edx.y, edx.z)
							secEnd = New Point3D(edx)
						End If
					' Left joint piece: it starts LeftLengthS from the start when that is positive
					' (then Kubun 0), otherwise at the start with Kubun 1; its far end stays at
					' the member end and is reshaped after building.
					Case 2
						ShapeName = RemoveSpaces(shape.CShape.KEI)
						leftJointIndex = lastIndex + 1
						Kubun = 1 '左端'
						If ShapeName = "DM" Then
							ShapeName = RemoveSpaces(shape.LShape.KEI)
						End If

						If shape.LeftLengthS > 0 Then
							CoordTool.CalcMove3D(startX, startY, startZ, startX, startY, startZ, endX, endY, endZ, shape.LeftLengthS, secStart.x, secStart.y, secStart.z)
							Kubun = 0
						End If
					' Right joint piece mirrors key 2, with the right shape code as the "DM"
					' fallback.
					Case 3
						ShapeName = RemoveSpaces(shape.CShape.KEI)
						rightJointIndex = lastIndex + 1
						Kubun = 2 '右端'
						If ShapeName = "DM" Then
							ShapeName = RemoveSpaces(shape.RShape.KEI)
						End If

						If shape.RightLengthS > 0 Then
							CoordTool.CalcMove3D(endX, endY, endZ, endX, endY, endZ, startX, startY, startZ, shape.RightLengthS, secEnd.x, secEnd.y, secEnd.z)
							Kubun = 0
						End If
					' Left end piece spans from the member start to stx, the main section's
					' shortened start.
					Case 4
						ShapeName = RemoveSpaces(shape.LShape.KEI)
						leftEndIndex = lastIndex + 1
						Kubun = 1 '左端'
						If stx IsNot Nothing Then
							secEnd = New Point3D(stx)
						End If
					' Right end piece spans from edx, the main section's shortened end, to the
					' member end.
					Case 5
						ShapeName = RemoveSpaces(shape.RShape.KEI)
						rightEndIndex = lastIndex + 1
						Kubun = 2 '右端'
						If edx IsNot Nothing Then
							secStart = New Point3D(edx)
						End If
				End Select
				' Only these shape codes produce solids; any other code appends nothing for this
				' piece.
				Select Case ShapeName
					Case "H", "HY", "SH", "BH"
						CreateVerticalSectionSolids(frame, shape, secStart, secEnd, axisVec, tate1, ax, baseIndex, keys(i1), Kubun, solids, frameIndex)
					Case "C"
						CreateHorizontalSectionSolids(frame, shape, secStart, secEnd, axisVec, tate1, ax, baseIndex, keys(i1), Kubun, solids, frameIndex)
					Case "B"
						AddSectionSolids(frame, shape, secStart, secEnd, axisVec, tate1, ax, baseIndex, keys(i1), Kubun, solids, frameIndex)
					Case "P"
						AddSectionPlanePolygons(frame, shape, secStart, secEnd, baseIndex, keys(i1), solids)
				End Select

				' lastIndex is the index of the last solid appended so far; the next piece's first
				' index is lastIndex + 1.
				lastIndex = UBound(solids)

				' Clipping of the main section: runs only for key 1 with a joint length set and a
				' non-"P" shape, and assumes the main piece appended three solids, with the middle
				' one (jts) serving as reference.
				If keys(i1) = 1 And (frame.Joint.SL > 0 Or frame.Joint.EL > 0) Then
					Dim jts As Integer = lastIndex - 1
					If ShapeName <> "P" Then
						' Points 4 and 8 at different heights mark a member whose ends differ in
						' z; level members are left as built.
						If Not solids(jts).Points(4).z = solids(jts).Points(8).z Then
							Dim baseZ As Double
							' Left clip when SL exceeds LeftLengthS: a point SL from the start,
							' measured horizontally at the height of point 4 toward point 8, plus
							' two points 1000 along the 4-3 and 4-1 directions, define the cutting
							' plane through CalcMartinNewell.
							If frame.Joint.SL > 0 And shape.LeftLengthS < frame.Joint.SL Then
								baseZ = solids(jts).Points(4).z
								CoordTool.CalcMove3D(startX, startY, baseZ, solids(jts).Points(4).x, solids(jts).Points(4).y, baseZ, solids(jts).Points(8).x, solids(jts).Points(8).y, baseZ, frame.Joint.SL, moveX, moveY, moveZ)
								CoordTool.CalcMove3D(moveX, moveY, moveZ, solids(jts).Points(4).x, solids(jts).Points(4).y, solids(jts).Points(4).z, solids(jts).Points(3).x, solids(jts).Points(3).y, solids(jts).Points(3).z, 1000, p2X, p2Y, p2Z)
								CoordTool.CalcMove3D(moveX, moveY, moveZ, solids(jts).Points(4).x, solids(jts).Points(4).y, solids(jts).Points(4).z, solids(jts).Points(1).x, solids(jts).Points(1).y, solids(jts).Points(1).z, 1000, p3X, p3Y, p3Z)
								CoordTool.CalcMartinNewell(moveX, moveY, moveZ, p2X, p2Y, p2Z, p3X, p3Y, p3Z, planeA, planeB, planeC, planeD)

								' Each of the last three solids has its near corners 1 to 4
								' replaced by the crossing of edge k to k+4 with that plane
								' (crossX, crossY, baseZ); a result of -1 from CalcCrossLinePlane
								' leaves the corner unchanged.
								For solidIdx As Integer = lastIndex - 2 To lastIndex
									For k As Integer = 1 To 4
										Dim tk As Integer = CoordTool.CalcCrossLinePlane(solids(solidIdx).Points(k).x, solids(solidIdx).Points(k).y, solids(solidIdx).Points(k).z, solids(solidIdx).Points(k + 4).x, solids(solidIdx).Points(k + 4).y, solids(solidIdx).Points(k + 4).z, planeA, planeB, planeC, planeD, crossX, crossY, baseZ)
										If tk <> -1 Then
											solids(solidIdx).Points(k).x = crossX
											solids(solidIdx).Points(k).y = crossY
											solids(solidIdx).Points(k).z = baseZ
										End If
									Next
								Next
							End If

							' Right clip mirrors the left one from the end point, using points 8,
							' 7 and 5 and replacing the far corners 5 to 8 along edges k to k-4.
							If frame.Joint.EL > 0 And shape.RightLengthS < frame.Joint.EL Then
								baseZ = solids(jts).Points(8).z
								CoordTool.CalcMove3D(endX, endY, baseZ, solids(jts).Points(8).x, solids(jts).Points(8).y, baseZ, solids(jts).Points(4).x, solids(jts).Points(4).y, baseZ, frame.Joint.EL, moveX, moveY, moveZ)
								CoordTool.CalcMove3D(moveX, moveY, moveZ, solids(jts).Points(8).x, solids(jts).Points(8).y, solids(jts).Points(8).z, solids(jts).Points(7).x, solids(jts).Points(7).y, solids(jts).Points(7).z, 1000, p2X, p2Y, p2Z)
								CoordTool.CalcMove3D(moveX, moveY, moveZ, solids(jts).Points(8).x, solids(jts).Points(8).y, solids(jts).Points(8).z, solids(jts).Points(5).x, solids(jts).Points(5).y, solids(jts).Points(5).z, 1000, p3X, p3Y, p3Z)
								CoordTool.CalcMartinNewell(moveX, moveY, moveZ, p2X, p2Y, p2Z, p3X, p3Y, p3Z, planeA, planeB, planeC, planeD)

								For solidIdx As Integer = lastIndex - 2 To lastIndex
									For k As Integer = 5 To 8
										Dim tk As Integer = CoordTool.CalcCrossLinePlane(solids(solidIdx).Points(k).x, solids(solidIdx).Points(k).y, solids(solidIdx).Points(k).z, solids(solidIdx).Points(k - 4).x, solids(solidIdx).Points(k - 4).y, solids(solidIdx).Points(k - 4).z, planeA, planeB, planeC, planeD, crossX, crossY, baseZ)
										If tk <> -1 Then
											solids(solidIdx).Points(k).x = crossX
											solids(solidIdx).Points(k).y = crossY
											solids(solidIdx).Points(k).z = baseZ
										End If
									Next
								Next
							End If
						End If
					End If

				End If

				' Restore the full span so the next key starts from the member's own end points
				' unless it overrides them.
				secStart = New Point3D(startX, startY, startZ)
				secEnd = New Point3D(endX, endY, endZ)
				' kstr is the first solid of the piece this one must fit against: the main section
				' at 1, or the joint piece for end pieces when one exists. renumber is the first
				' solid of the current piece. iK is 1 for left pieces, 2 for right ones and 0 for
				' the main section, which skips the block below.
				Dim kstr As Integer = 1
				Dim iK As Integer = 0
				Select Case keys(i1)
					Case 2
						iK = 1
						renumber = leftJointIndex
					Case 3
						iK = 2
						renumber = rightJointIndex
					Case 4
						iK = 1
						renumber = leftEndIndex
						If leftJointIndex > 0 Then kstr = leftJointIndex
					Case 5
						iK = 2
						renumber = rightEndIndex
						If rightJointIndex > 0 Then kstr = rightJointIndex
					Case Else
						iK = 0
						kstr = 0
						renumber = 0
				End Select

				If iK > 0 Then

					Dim px2(0, 0) As Double
					Dim py2(0, 0) As Double
					Dim pz2(0, 0) As Double
					Dim PointCnt As Integer = 0
					' Solids per piece: 4 for "B", 2 for "P", 3 otherwise; PointCnt drives the
					' loop below.
					If ShapeName = "B" Then
						BuildElementCoordinates(kstr, kstr + 3, solids, px2, py2, pz2, ShapeName, "G")
						PointCnt = 4
					ElseIf ShapeName = "P" Then
						BuildElementCoordinates(kstr, kstr + 1, solids, px2, py2, pz2, ShapeName, "G")
						PointCnt = 2
					Else
						BuildElementCoordinates(kstr, kstr + 2, solids, px2, py2, pz2, ShapeName, "G")
						PointCnt = 3

					End If


					' H1 and H2 are the z-extents between points 1 and 3 of the reference and
					' current first solids; H3 is their difference, e.g. H2 600 and H1 500 give H3
					' 100.
					Dim H1 As Double = Math.Abs(solids(kstr).Points(3).z - solids(kstr).Points(1).z)
					Dim H2 As Double = Math.Abs(solids(renumber).Points(3).z - solids(renumber).Points(1).z)
					Dim H3 As Double = H2 - H1


					For J As Integer = 0 To PointCnt - 1

						' k1 is the reference solid and j1 the matching solid of the current
						' piece, paired by position J.
						Dim k1 As Integer = kstr + J
						Dim j1 As Integer = renumber + J
						If iK = 1 Then

							' For TypeS "D", the far corners are set a fixed length from the near
							' corners along each edge instead of being copied from the reference.
							If shape.TypeS = "D" Then
								For i As Integer = 5 To 8
									Dim ax1 As Double = solids(j1).Points(i - 4).x
									Dim ay1 As Double = solids(j1).Points(i - 4).y
									Dim az1 As Double = solids(j1).Points(i - 4).z
									Dim ax2 As Double = solids(j1).Points(i).x
									Dim ay2 As Double = solids(j1).Points(i).y
									Dim az2 As Double = solids(j1).Points(i).z

									' Key 2 uses SL minus LeftLengthS when SL is positive, e.g. SL
									' 800 and LeftLengthS 300 give 500. Key 4 uses LeftLengthS,
									' except when no joint piece exists and SL exceeds
									' LeftLengthS.
									If keys(i1) = 2 Then
										If frame.Joint.SL > 0 Then
											angle = frame.Joint.SL - shape.LeftLengthS
										Else
											angle = shape.LeftLengthS
										End If
									ElseIf keys(i1) = 4 Then
										If leftJointIndex = 0 Then
											If frame.Joint.SL <= shape.LeftLengthS Then
												angle = shape.LeftLengthS
											Else
												angle = frame.Joint.SL - shape.LeftLengthS
											End If
										Else
											angle = shape.LeftLengthS
										End If
									End If
									CoordTool.CalcMove3D(ax1, ay1, az1, ax1, ay1, az1, ax2, ay2, az2, angle, newX, newY, newZ)
									solids(j1).Points(i).x = newX
									solids(j1).Points(i).y = newY
									solids(j1).Points(i).z = newZ
								Next
							Else
								' Otherwise the current piece's far face is made equal to the
								' reference's near face so the two pieces meet; for "P" only point
								' 2 is joined to the reference's point 1.
								If PointCnt = 2 Then
									solids(j1).Points(2).x = solids(k1).Points(1).x
									solids(j1).Points(2).y = solids(k1).Points(1).y
									solids(j1).Points(2).z = solids(k1).Points(1).z
								Else
									For i As Integer = 5 To 8
										solids(j1).Points(i).x = solids(k1).Points(i - 4).x
										solids(j1).Points(i).y = solids(k1).Points(i - 4).y
										solids(j1).Points(i).z = solids(k1).Points(i - 4).z
									Next
								End If
								' For three-solid pieces the copied face carries the reference
								' height H1. For J 0 and 1, the face edges are reset to length H2
								' from the fixed corners. For J 2, each corner is moved toward its
								' opposite corner by H3.
								If PointCnt = 3 Then
									Select Case J
										Case 0

											CoordTool.CalcMove3D(solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, H2, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z)
											CoordTool.CalcMove3D(solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, H2, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z)
										Case 1
											CoordTool.CalcMove3D(solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, H2, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z)
											CoordTool.CalcMove3D(solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, H2, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z)
										Case 2
											CoordTool.CalcMove3D(solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, H3, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z)
											CoordTool.CalcMove3D(solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, H3, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z)
											CoordTool.CalcMove3D(solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z, solids(j1).Points(6).x, solids(j1).Points(6).y, solids(j1).Points(6).z, H3, solids(j1).Points(7).x, solids(j1).Points(7).y, solids(j1).Points(7).z)
											CoordTool.CalcMove3D(solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z, solids(j1).Points(5).x, solids(j1).Points(5).y, solids(j1).Points(5).z, H3, solids(j1).Points(8).x, solids(j1).Points(8).y, solids(j1).Points(8).z)
									End Select

								End If
							End If
						Else
							' Right pieces mirror the left case on the near corners 1 to 4,
							' measured from corners 5 to 8 and copied from the reference's far
							' face.
							If shape.TypeS = "D" Then
								For i As Integer = 1 To 4
									Dim ax1 As Double = solids(j1).Points(i + 4).x
									Dim ay1 As Double = solids(j1).Points(i + 4).y
									Dim az1 As Double = solids(j1).Points(i + 4).z
									Dim ax2 As Double = solids(j1).Points(i).x
									Dim ay2 As Double = solids(j1).Points(i).y
									Dim az2 As Double = solids(j1).Points(i).z

									' Key 3 uses EL minus RightLengthS when EL is positive. Key 5
									' uses RightLengthS, except when no joint piece exists and EL
									' exceeds RightLengthS.
									If keys(i1) = 3 Then
										If frame.Joint.EL > 0 Then
											angle = frame.Joint.EL - shape.RightLengthS
										Else
											angle = shape.RightLengthS
										End If
									ElseIf keys(i1) = 5 Then
										If rightJointIndex = 0 Then
											If frame.Joint.EL <= shape.RightLengthS Then
												angle = shape.RightLengthS
											Else
												angle = frame.Joint.EL - shape.RightLengthS
											End If
										Else
											angle = shape.RightLengthS
										End If
									End If
									CoordTool.CalcMove3D(ax1, ay1, az1, ax1, ay1, az1, ax2, ay2, az2, angle, newX, newY, newZ)
									solids(j1).Points(i).x = newX
									solids(j1).Points(i).y = newY
									solids(j1).Points(i).z = newZ
								Next
							Else
								If PointCnt = 2 Then
									solids(j1).Points(1).x = solids(k1).Points(2).x
									solids(j1).Points(1).y = solids(k1).Points(2).y
									solids(j1).Points(1).z = solids(k1).Points(2).z
								Else
									For i As Integer = 1 To 4
										solids(j1).Points(i).x = solids(k1).Points(i + 4).x
										solids(j1).Points(i).y = solids(k1).Points(i + 4).y
										solids(j1).Points(i).z = solids(k1).Points(i + 4).z
									Next
								End If

								If PointCnt = 3 Then
									Select Case J
										Case 0
											CoordTool.CalcMove3D(solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, H2, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z)
											CoordTool.CalcMove3D(solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, H2, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z)
										Case 1
											CoordTool.CalcMove3D(solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, H2, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z)
											CoordTool.CalcMove3D(solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, H2, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z)
										Case 2
											CoordTool.CalcMove3D(solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, H3, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z)
											CoordTool.CalcMove3D(solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, H3, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z)
											CoordTool.CalcMove3D(solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z, solids(j1).Points(2).x, solids(j1).Points(2).y, solids(j1).Points(2).z, H3, solids(j1).Points(3).x, solids(j1).Points(3).y, solids(j1).Points(3).z)
											CoordTool.CalcMove3D(solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z, solids(j1).Points(1).x, solids(j1).Points(1).y, solids(j1).Points(1).z, H3, solids(j1).Points(4).x, solids(j1).Points(4).y, solids(j1).Points(4).z)
									End Select

								End If

							End If
						End If
					Next

					px2 = Nothing
					py2 = Nothing
					pz2 = Nothing
					' AdjustSolidPoints runs only for the last key added on each side, e.g. with
					' both 2 and 4 present only key 4 triggers the left call; it covers solids
					' from renumber to the current end.
					If keys(i1) = leftKey Then
						AdjustSolidPoints(frame, 1, renumber, UBound(solids), solids, 1)

					End If
					If keys(i1) = rightKey Then
						AdjustSolidPoints(frame, 2, renumber, UBound(solids), solids, 3)
					End If
				End If
			Next
			' Merge for the DeLengS special cases, skipped for "B" and "P" main shapes; it assumes
			' solids 1 to 3 are the main section and 4 to 6 the end piece.
			If RemoveSpaces(shape.CShape.KEI) <> "B" AndAlso RemoveSpaces(shape.CShape.KEI) <> "P" Then

				Dim trimKubun As Integer = 0

				' The conditions repeat the key selection above, so trimKubun 3 means keys 1 and
				' 4, and 4 means keys 1 and 5; any other case jumps straight to the "DM" flagging.
				If frame.DeLengS > 0 And Math.Abs(frame.DeLengS) < shape.LeftLengthS Then

					trimKubun = 3

				ElseIf frame.DeLengS < 0 And Math.Abs(frame.DeLengS) < shape.RightLengthS Then

					trimKubun = 4

				Else

					GoTo Dn

				End If

				' The end piece takes over the main section's far face (left case) or near face
				' (right case), so it spans the whole member.
				For k As Integer = 4 To 6
					Select Case trimKubun

						Case 3
							For i As Integer = 5 To 8
								solids(k).Points(i).x = solids(k - 3).Points(i).x
								solids(k).Points(i).y = solids(k - 3).Points(i).y
								solids(k).Points(i).z = solids(k - 3).Points(i).z
							Next
						Case 4
							For i As Integer = 1 To 4
								solids(k).Points(i).x = solids(k - 3).Points(i).x
								solids(k).Points(i).y = solids(k - 3).Points(i).y
								solids(k).Points(i).z = solids(k - 3).Points(i).z
							Next
					End Select
				Next
				' Snapshot copies every solid so solids can be resized to three entries and
				' refilled.
				Dim tempPolygon() As Polygon3DSolid

				ReDim tempPolygon(UBound(solids))

				For k As Integer = 1 To UBound(solids)
					tempPolygon(k) = New Polygon3DSolid With {.PointNum = solids(k).PointNum, .PointFlag = solids(k).PointFlag, .PointNot = solids(k).PointNot}
					ReDim tempPolygon(k).Points(UBound(solids(k).Points))
					For j As Integer = 1 To UBound(solids(k).Points)
						tempPolygon(k).Points(j) = New Polygon3DPoint With {.x = solids(k).Points(j).x, .y = solids(k).Points(j).y, .z = solids(k).Points(j).z}
					Next
				Next

				ReDim solids(3)

				' Each new solid keeps the point count and flags of main solid k but the
				' coordinates of end solid k + 3, so both pieces must have the same number of
				' points.
				For k As Integer = 1 To 3
					solids(k) = New Polygon3DSolid With {.PointNum = tempPolygon(k).PointNum, .PointFlag = tempPolygon(k).PointFlag, .PointNot = tempPolygon(k).PointNot}
					ReDim solids(k).Points(UBound(tempPolygon(k).Points))
					For j As Integer = 1 To UBound(tempPolygon(k).Points)
						solids(k).Points(j) = New Polygon3DPoint With {.x = tempPolygon(k + 3).Points(j).x, .y = tempPolygon(k + 3).Points(j).y, .z = tempPolygon(k + 3).Points(j).z}
					Next
				Next
			End If


Dn:
			' "DM" members get PointNot set on the three solids of each key 1, 2 or 3, located by
			' loop position: the key at position i1 owns solids i1*3-2 to i1*3, e.g. position 2
			' owns solids 4 to 6.
			For i1 As Integer = 1 To keyCount

				Select Case keys(i1)

					Case 1, 2, 3
						If RemoveSpaces(shape.CShape.KEI) = "DM" Then
							For k As Integer = i1 * 3 - 2 To i1 * 3
								solids(k).PointNot = True
							Next
						End If
				End Select
			Next i1


		End If

	End Sub
#End Region


End Class
End Namespace
