' Builds box-shaped solids for a member running between two points, splitting it along its length
' into a centre part and optional left and right end parts whose widths and depths come from the
' section record. A local frame taken from the member axis places the eight corners of each part.
' Each side part then either takes its inner face from solids(1) or is trimmed to a set length,
' depending on the section type. Each box is appended to solids with a face flag. When any
' thickness of the member is positive, a copy with its edges pushed outward is also appended to
' thickSolids.
Imports SCLib4
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.InoutFKS
Imports GarroLor.FileFormat.Polygon3DArrayxStructure

Namespace App.Geometry
Partial Friend Class SolidBuilder2
	''' <summary>
	''' Corner layout: indices 1–4 form the face at partStart and 5–8 the face at partEnd. Each face
	''' is ordered bottom-left, bottom-right, top-right, top-left, with width along axisX and depth
	''' along axisZ. Index 0 is allocated but never set. jointType only changes the face flags of
	''' side parts.
	''' </summary>
	Private Shared Sub BuildPolygonSolids2(ByVal member As GGGHAIxStructure, ByVal section As GGGSTAxStructure, ByVal jointType As Integer, ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByRef solids As Polygon3DSolid(), ByRef thickSolids As Polygon3DSolid())
		Dim movedPoint As New Point3D
		' partCodes is 1-based. Slot 1 always holds the centre (code 1). Code 2 (left) and then
		' code 3 (right) are added when their lengths are positive, so partCount ends between 1
		' and 3. A section of type "A" never gets side parts.
		Dim partCodes(3) As Integer, partCount As Integer = 1
		partCodes(partCount) = 1
		If section.TypeRC <> "A" Then
			If section.LeftLengthRc > 0 Then partCount += 1 : partCodes(partCount) = 2
			If section.RightLengthRc > 0 Then partCount += 1 : partCodes(partCount) = 3
		End If
		Dim axisX As New Vector3D, axisY As New Vector3D, axisZ As New Vector3D
		CalcSub.ComputeAlignedFrame(startPoint, endPoint, axisX, axisY, axisZ)
		' Both end points are lowered by half the centre deck depth along axisZ, so a box with
		' upperDepth = CenterDeckDepth/2 has its top on the original member line. For example, a
		' depth of 0.8 shifts the points 0.4 down, and the centre box then spans 0.4 either side
		' of the shifted line.
		CalcSub.TransformPointReversed(startPoint.x, startPoint.y, startPoint.z, 0, -section.CenterDeckDepth / 2, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, startPoint.x, startPoint.y, startPoint.z)
		CalcSub.TransformPointReversed(endPoint.x, endPoint.y, endPoint.z, 0, -section.CenterDeckDepth / 2, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, endPoint.x, endPoint.y, endPoint.z)
		Dim corners(8) As Point3D
		For cornerInit As Integer = 0 To 8
			corners(cornerInit) = New Point3D
		Next cornerInit
		' partStart and partEnd carry over between loop passes, and each side part derives its
		' extent from what the previous part left in them. The centre part must therefore run
		' first.
		Dim partStart As New Point3D(startPoint), partEnd As New Point3D(endPoint)
		Dim rightWidth As Double, leftWidth As Double, upperDepth As Double, lowerDepth As Double, faceFlag As Integer
		For partIndex As Integer = 1 To partCount
			Select Case partCodes(partIndex)
				Case 1
					' The centre part is shortened at each end by the side lengths. For example, a
					' 10-long member with a left length of 2 and a right length of 3 gives a
					' centre running from 2 to 7.
					If section.TypeRC <> "A" And section.LeftLengthRc > 0 Then CalcMove3D(startPoint, startPoint, endPoint, section.LeftLengthRc, movedPoint) : partStart = New Point3D(movedPoint)
					If section.TypeRC <> "A" And section.RightLengthRc > 0 Then CalcMove3D(endPoint, endPoint, startPoint, section.RightLengthRc, movedPoint) : partEnd = New Point3D(movedPoint)
					rightWidth = section.CenterBottomWidth / 2 : leftWidth = rightWidth : upperDepth = section.CenterDeckDepth / 2 : lowerDepth = upperDepth : faceFlag = 2
				Case 2
					' The left part runs from the member start to the current partStart, which is
					' the centre's shortened start.
					partEnd.x = partStart.x : partEnd.y = partStart.y : partEnd.z = partStart.z : partStart.x = startPoint.x : partStart.y = startPoint.y : partStart.z = startPoint.z
					' The slope offset S shifts the box sideways without changing its width. For
					' example, a width of 2 with S = 0.1 gives 1.1 to the right and 0.9 to the
					' left. The lower depth makes the total height equal LeftDeckDepth: with
					' depths of 0.8 and 1.2, the box spans 0.4 above and 0.8 below the line.
					rightWidth = section.LeftBottomWidth / 2 + member.RcSlope.S : leftWidth = section.LeftBottomWidth / 2 - member.RcSlope.S
					upperDepth = section.CenterDeckDepth / 2 : lowerDepth = section.LeftDeckDepth - upperDepth : faceFlag = 1 : If jointType = 1 Then faceFlag = 3
					If jointType = 2 Then faceFlag = 3
					Dim useRight As Boolean = False
					' Type "O" with any non-zero DeLengRC, or types "L" and "D" with a negative
					' one, switch the left part to the right-hand widths, depth and slope E, with
					' face flag 3.
					If c_NotZero(member.DeLengRC) And section.TypeRC = "O" Then useRight = True
					If member.DeLengRC < 0 And section.TypeRC = "L" Then useRight = True
					If member.DeLengRC < 0 And section.TypeRC = "D" Then useRight = True
					If useRight Then rightWidth = section.RightBottomWidth / 2 + member.RcSlope.E : leftWidth = section.RightBottomWidth / 2 - member.RcSlope.E : upperDepth = section.CenterDeckDepth / 2 : lowerDepth = section.RightDeckDepth - upperDepth : faceFlag = 3
				Case 3
					' The right part starts at the current partEnd, which is the centre's
					' shortened end only when no left part ran before it, because the left case
					' overwrites partEnd. It ends at the member end.
					partStart.x = partEnd.x : partStart.y = partEnd.y : partStart.z = partEnd.z : partEnd.x = endPoint.x : partEnd.y = endPoint.y : partEnd.z = endPoint.z
					rightWidth = section.RightBottomWidth / 2 + member.RcSlope.E : leftWidth = section.RightBottomWidth / 2 - member.RcSlope.E
					upperDepth = section.CenterDeckDepth / 2 : lowerDepth = section.RightDeckDepth - upperDepth : faceFlag = 3 : If jointType = 1 Then faceFlag = 1
					If jointType = 3 Then faceFlag = 1
			End Select
			' The final flag is the base chosen above plus whatever GetFaceCode returns for this
			' part's position, the part list and DeLengRC.
			faceFlag += GetFaceCode(partCount, partIndex, partCodes, member.DeLengRC)
			For endIndex As Integer = 0 To 1
				Dim baseX As Double, baseY As Double, baseZ As Double
				Select Case endIndex
					Case 0
						baseX = partStart.x : baseY = partStart.y : baseZ = partStart.z
					Case 1
						baseX = partEnd.x : baseY = partEnd.y : baseZ = partEnd.z
				End Select
				' Each corner is the end point offset by plus or minus the width along axisX and
				' by the depth along axisZ.
				With corners(1 + endIndex * 4) : CalcSub.TransformPointReversed(baseX, baseY, baseZ, -leftWidth, -lowerDepth, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, .x, .y, .z) : End With
				With corners(2 + endIndex * 4) : CalcSub.TransformPointReversed(baseX, baseY, baseZ, rightWidth, -lowerDepth, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, .x, .y, .z) : End With
				With corners(3 + endIndex * 4) : CalcSub.TransformPointReversed(baseX, baseY, baseZ, rightWidth, upperDepth, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, .x, .y, .z) : End With
				With corners(4 + endIndex * 4) : CalcSub.TransformPointReversed(baseX, baseY, baseZ, -leftWidth, upperDepth, axisX.x, axisX.y, axisX.z, axisZ.x, axisZ.y, axisZ.z, .x, .y, .z) : End With
			Next endIndex
			' VB's And binds tighter than Or, so this reads as (negative DeLengRC with no right
			' length) or (positive DeLengRC with no left length). When it holds, the left part's
			' corners overwrite one face of solids(1) instead of forming a separate solid: the
			' start face for a negative DeLengRC, the end face for a positive one.
			If partCodes(partIndex) = 2 And (member.DeLengRC < 0 And section.RightLengthRc = 0 Or member.DeLengRC > 0 And section.LeftLengthRc = 0) Then
				If member.DeLengRC < 0 And section.RightLengthRc = 0 Then
					For cornerIndex As Integer = 1 To 4
						solids(1).Points(cornerIndex).x = corners(cornerIndex).x : solids(1).Points(cornerIndex).y = corners(cornerIndex).y : solids(1).Points(cornerIndex).z = corners(cornerIndex).z
					Next cornerIndex
				End If
				If member.DeLengRC > 0 And section.LeftLengthRc = 0 Then
					For cornerIndex As Integer = 5 To 8
						solids(1).Points(cornerIndex).x = corners(cornerIndex).x : solids(1).Points(cornerIndex).y = corners(cornerIndex).y : solids(1).Points(cornerIndex).z = corners(cornerIndex).z
					Next cornerIndex
				End If
				' Exit For is what ends the loop, since the For bound was fixed on entry and
				' changing partCount does not alter it. No solid is appended for this part, and
				' any later part is skipped.
				partCount = 1 : Exit For
			End If
			' Sections whose type begins with "D" keep their computed outer face and place the
			' inner face at the side length. This is a wider test than the exact "D" match used
			' above.
			If section.TypeRC.StartsWith("D") Then
				If partCodes(partIndex) = 2 And section.LeftLengthRc > 0 Then
					For cornerIndex As Integer = 5 To 8
						' Each end corner is moved from its start corner toward itself by
						' LeftLengthRc, so every edge of the left box has exactly that length.
						CalcMove3D(corners(cornerIndex - 4), corners(cornerIndex - 4), corners(cornerIndex), section.LeftLengthRc, movedPoint)
						corners(cornerIndex).x = movedPoint.x : corners(cornerIndex).y = movedPoint.y : corners(cornerIndex).z = movedPoint.z
					Next cornerIndex
				End If
				If partCodes(partIndex) = 3 And section.RightLengthRc > 0 Then
					For cornerIndex As Integer = 5 To 8
						' This mirrors the left case: the start corners are pulled to
						' RightLengthRc from the end corners.
						CalcMove3D(corners(cornerIndex), corners(cornerIndex), corners(cornerIndex - 4), section.RightLengthRc, movedPoint)
						corners(cornerIndex - 4).x = movedPoint.x : corners(cornerIndex - 4).y = movedPoint.y : corners(cornerIndex - 4).z = movedPoint.z
					Next cornerIndex
				End If
			Else
				' Other types snap the inner face to solids(1). The left part's end face takes
				' points 1–4 of solids(1), and the right part's start face takes points 5–8, so
				' adjacent boxes share vertices. The centre part (value 0) matches no case and
				' keeps its computed corners.
				Select Case partCodes(partIndex) - 1
					Case 1
						For cornerIndex As Integer = 5 To 8
							corners(cornerIndex).x = solids(1).Points(cornerIndex - 4).x : corners(cornerIndex).y = solids(1).Points(cornerIndex - 4).y : corners(cornerIndex).z = solids(1).Points(cornerIndex - 4).z
						Next cornerIndex
					Case 2
						For cornerIndex As Integer = 1 To 4
							corners(cornerIndex).x = solids(1).Points(cornerIndex + 4).x : corners(cornerIndex).y = solids(1).Points(cornerIndex + 4).y : corners(cornerIndex).z = solids(1).Points(cornerIndex + 4).z
						Next cornerIndex
					Case 3
						For cornerIndex As Integer = 5 To 8
							corners(cornerIndex).x = solids(1).Points(cornerIndex).x : corners(cornerIndex).y = solids(1).Points(cornerIndex).y : corners(cornerIndex).z = solids(1).Points(cornerIndex).z
						Next cornerIndex
					Case 4
						For cornerIndex As Integer = 1 To 4
							corners(cornerIndex).x = solids(1).Points(cornerIndex).x : corners(cornerIndex).y = solids(1).Points(cornerIndex).y : corners(cornerIndex).z = solids(1).Points(cornerIndex).z
						Next cornerIndex
				End Select
			End If
			' The box is appended, and the entry at the new upper bound is tagged with 8 points
			' and the face flag.
			CalcSub.AppendSolid(corners, solids, 0)
			solids(UBound(solids)).PointNum = 8 : solids(UBound(solids)).PointFlag = faceFlag
			If member.Thickness.LW > 0 Or member.Thickness.DW > 0 Or member.Thickness.RW > 0 Or member.Thickness.UW > 0 Then
				' The plain box is already stored, so the thickened shape is built on copies and
				' corners is left untouched.
				Dim thickCorners(8) As Point3D : Dim cornerX(8) As Double, cornerY(8) As Double, cornerZ(8) As Double
				For cornerIndex As Integer = 0 To 8
					thickCorners(cornerIndex) = New Point3D(corners(cornerIndex).x, corners(cornerIndex).y, corners(cornerIndex).z) : cornerX(cornerIndex) = corners(cornerIndex).x : cornerY(cornerIndex) = corners(cornerIndex).y : cornerZ(cornerIndex) = corners(cornerIndex).z
				Next cornerIndex
				Dim leftThickness As Double, rightThickness As Double, pointCount As Integer
				' The left and right tests below use these locals after they have passed through
				' JobData.SetGGHFks, whereas the down and up tests read member.Thickness directly.
				leftThickness = member.Thickness.LW : rightThickness = member.Thickness.RW : JobData.SetGGHFks(leftThickness, rightThickness)
				' Left edge: corners 1 and 4 at both ends move along negative axisX. A corner on
				' two sides receives both shifts; for example, corner 1 at (-w, -d) with LW and DW
				' set ends at (-w-LW, -d-DW).
				If leftThickness > 0 Then
					'Left
					For endIdx As Integer = 0 To 1
						Dim newX As Double, newY As Double, newZ As Double
						CalcMove3D(cornerX(1 + endIdx * 4), cornerY(1 + endIdx * 4), cornerZ(1 + endIdx * 4), 0, 0, 0, axisX.x, axisX.y, axisX.z, -leftThickness, newX, newY, newZ)
						cornerX(1 + endIdx * 4) = newX : cornerY(1 + endIdx * 4) = newY : cornerZ(1 + endIdx * 4) = newZ
						CalcMove3D(cornerX(4 + endIdx * 4), cornerY(4 + endIdx * 4), cornerZ(4 + endIdx * 4), 0, 0, 0, axisX.x, axisX.y, axisX.z, -leftThickness, newX, newY, newZ)
						cornerX(4 + endIdx * 4) = newX : cornerY(4 + endIdx * 4) = newY : cornerZ(4 + endIdx * 4) = newZ
					Next endIdx
				End If
				' Bottom edge: corners 1 and 2 move along negative axisZ.
				If member.Thickness.DW > 0 Then
					'Down
					For endIdx As Integer = 0 To 1
						Dim newX As Double, newY As Double, newZ As Double
						CalcMove3D(cornerX(1 + endIdx * 4), cornerY(1 + endIdx * 4), cornerZ(1 + endIdx * 4), 0, 0, 0, axisZ.x, axisZ.y, axisZ.z, -member.Thickness.DW, newX, newY, newZ)
						cornerX(1 + endIdx * 4) = newX : cornerY(1 + endIdx * 4) = newY : cornerZ(1 + endIdx * 4) = newZ
						CalcMove3D(cornerX(2 + endIdx * 4), cornerY(2 + endIdx * 4), cornerZ(2 + endIdx * 4), 0, 0, 0, axisZ.x, axisZ.y, axisZ.z, -member.Thickness.DW, newX, newY, newZ)
						cornerX(2 + endIdx * 4) = newX : cornerY(2 + endIdx * 4) = newY : cornerZ(2 + endIdx * 4) = newZ
					Next endIdx
				End If
				' Right edge: corners 2 and 3 move along positive axisX.
				If rightThickness > 0 Then
					'Right
					For endIdx As Integer = 0 To 1
						Dim newX As Double, newY As Double, newZ As Double
						CalcMove3D(cornerX(2 + endIdx * 4), cornerY(2 + endIdx * 4), cornerZ(2 + endIdx * 4), 0, 0, 0, axisX.x, axisX.y, axisX.z, rightThickness, newX, newY, newZ)
						cornerX(2 + endIdx * 4) = newX : cornerY(2 + endIdx * 4) = newY : cornerZ(2 + endIdx * 4) = newZ
						CalcMove3D(cornerX(3 + endIdx * 4), cornerY(3 + endIdx * 4), cornerZ(3 + endIdx * 4), 0, 0, 0, axisX.x, axisX.y, axisX.z, rightThickness, newX, newY, newZ)
						cornerX(3 + endIdx * 4) = newX : cornerY(3 + endIdx * 4) = newY : cornerZ(3 + endIdx * 4) = newZ
					Next endIdx
				End If
				' Top edge: corners 3 and 4 move along positive axisZ.
				If member.Thickness.UW > 0 Then
					'Up
					For endIdx As Integer = 0 To 1
						Dim newX As Double, newY As Double, newZ As Double
						CalcMove3D(cornerX(3 + endIdx * 4), cornerY(3 + endIdx * 4), cornerZ(3 + endIdx * 4), 0, 0, 0, axisZ.x, axisZ.y, axisZ.z, member.Thickness.UW, newX, newY, newZ)
						cornerX(3 + endIdx * 4) = newX : cornerY(3 + endIdx * 4) = newY : cornerZ(3 + endIdx * 4) = newZ
						CalcMove3D(cornerX(4 + endIdx * 4), cornerY(4 + endIdx * 4), cornerZ(4 + endIdx * 4), 0, 0, 0, axisZ.x, axisZ.y, axisZ.z, member.Thickness.UW, newX, newY, newZ)
						cornerX(4 + endIdx * 4) = newX : cornerY(4 + endIdx * 4) = newY : cornerZ(4 + endIdx * 4) = newZ
					Next endIdx
				End If
				' The corners are written back in the same face order, so pointCount always ends
				' at 8.
				pointCount = 0
				For endIdx As Integer = 0 To 1
					pointCount += 1 : thickCorners(pointCount).x = cornerX(1 + endIdx * 4) : thickCorners(pointCount).y = cornerY(1 + endIdx * 4) : thickCorners(pointCount).z = cornerZ(1 + endIdx * 4)
					pointCount += 1 : thickCorners(pointCount).x = cornerX(2 + endIdx * 4) : thickCorners(pointCount).y = cornerY(2 + endIdx * 4) : thickCorners(pointCount).z = cornerZ(2 + endIdx * 4)
					pointCount += 1 : thickCorners(pointCount).x = cornerX(3 + endIdx * 4) : thickCorners(pointCount).y = cornerY(3 + endIdx * 4) : thickCorners(pointCount).z = cornerZ(3 + endIdx * 4)
					pointCount += 1 : thickCorners(pointCount).x = cornerX(4 + endIdx * 4) : thickCorners(pointCount).y = cornerY(4 + endIdx * 4) : thickCorners(pointCount).z = cornerZ(4 + endIdx * 4)
				Next endIdx
				' The thick solid carries the same face flag as its plain box.
				CalcSub.AppendSolid(thickCorners, thickSolids, 0) : thickSolids(UBound(thickSolids)).PointNum = pointCount : thickSolids(UBound(thickSolids)).PointFlag = faceFlag
			End If
		Next partIndex
	End Sub

	''' <summary>
	''' This is an exact comparison with zero, so any tiny non-zero value counts as non-zero.
	''' </summary>
	Private Shared Function c_NotZero(ByVal value As Double) As Boolean
		Return Not (value = 0)
	End Function
End Class
End Namespace
