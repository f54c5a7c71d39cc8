' Builds the solids for a member's joint splice plates and bolts from the first three solids of
' the frame polygon array. BuildJointSolids copies those solids into coordinate tables and moves
' their jointed ends by one unit. It then uses CountJointPoints to size the output tables for each
' jointed end. Next it calls AddBoltPolygons once or twice per frame solid and end, and that
' method lays out each plate box from the frame corners and walks the bolt grid, using
' FillFlagArray for staggered layouts and BuildSolidFaces for each bolt column. The filled tables
' are finally turned into the nArray1 (plate) and nArray2 (bolt) solid arrays.
Imports GarroLor

Namespace App.Geometry

Partial Friend Class SolidBuilder2


#Region "継手の面材"
	''' <summary>
	''' 継手の添板・ボルトの面材作成処理
	''' </summary>
	''' <param name="oArray3D">元の面材配列</param>
	''' <param name="nArray1">添板の面材配列</param>
	''' <param name="nArray2">ボルトの面材配列</param>
	Private Shared Sub BuildJointSolids(ByVal GGGHAI As FileFormat.GGGHAIxStructure,
										ByVal GGGSTA As FileFormat.GGGSTAxStructure,
										ByRef oArray3D() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
										ByRef nArray1() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
										ByRef nArray2() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)
		' Nothing is built, and nArray1/nArray2 keep what the caller passed, unless at least one
		' end is jointed: SF=1 with SL>0 for the start, or EF=1 with EL>0 for the end. The solid
		' count check also guarantees that rows 1 to 3 exist for the frame loops below, and shapes
		' whose trimmed KEI is "B" or "P" are skipped.
		If ((GGGHAI.Joint.SF <> 1 Or GGGHAI.Joint.SL = 0) And (GGGHAI.Joint.EF <> 1 Or GGGHAI.Joint.EL = 0)) OrElse
		   UBound(oArray3D) <= 2 OrElse SCLib4.RemoveSpaces(GGGSTA.CShape.KEI) = "B" OrElse SCLib4.RemoveSpaces(GGGSTA.CShape.KEI) = "P" Then
			Exit Sub
		End If

		'フレーム座標から作成
		Dim xTbl(UBound(oArray3D), 8) As Double
		Dim yTbl(UBound(oArray3D), 8) As Double
		Dim zTbl(UBound(oArray3D), 8) As Double

		'初期値設定
		For i As Integer = 1 To UBound(oArray3D)
			' Row i mirrors solid i. Column 0 holds PointNum, PointFlag and PointNot (-1 or 0) in
			' the x, y and z tables, and columns 1 to 8 hold the point coordinates, so a solid
			' with more than eight points would not fit the second dimension.
			xTbl(i, 0) = oArray3D(i).PointNum
			yTbl(i, 0) = oArray3D(i).PointFlag
			zTbl(i, 0) = CInt(IIf(oArray3D(i).PointNot, -1, 0))
			For ii As Integer = 1 To UBound(oArray3D(i).Points)
				xTbl(i, ii) = oArray3D(i).Points(ii).x
				yTbl(i, ii) = oArray3D(i).Points(ii).y
				zTbl(i, ii) = oArray3D(i).Points(ii).z
			Next ii
		Next i

		Dim x As Double
		Dim y As Double
		Dim z As Double
		' Only the first three solids are treated as frame pieces. Point ii is paired with point
		' ii+4, with 1–4 forming one end face and 5–8 the other. Each moved corner is also written
		' back into oArray3D, so the caller's solids change too, and the plate layout below uses
		' the moved corners.
		For ix As Integer = 1 To 3
			If UBound(xTbl, 2) <> 4 Then
				For ii As Integer = 1 To 4
					Dim iii As Integer = ii + 4
					'接合指定により上弦ずらし
					If GGGHAI.Joint.SF = 1 And GGGHAI.Joint.SL > 0 Then
						' As called throughout this file, CalcMove3D takes a base point, a from
						' point, a to point and a distance, and writes the result into its last
						' three arguments. Here the start corner is both the base and the from
						' point, so it steps 1 unit along its edge toward corner iii.
						CoordTool.CalcMove3D(xTbl(ix, ii), yTbl(ix, ii), zTbl(ix, ii), xTbl(ix, ii), yTbl(ix, ii), zTbl(ix, ii),
											 xTbl(ix, iii), yTbl(ix, iii), zTbl(ix, iii), 1, x, y, z)
						xTbl(ix, ii) = x
						yTbl(ix, ii) = y
						zTbl(ix, ii) = z
						oArray3D(ix).Points(ii).x = xTbl(ix, ii)
						oArray3D(ix).Points(ii).y = yTbl(ix, ii)
						oArray3D(ix).Points(ii).z = zTbl(ix, ii)
					End If
					'接合指定により上弦ずらし
					If GGGHAI.Joint.EF = 1 And GGGHAI.Joint.EL > 0 Then
						' This is the mirror of the start case: the end corner steps 1 unit toward
						' its start partner, which has already been moved above when both ends are
						' jointed.
						CoordTool.CalcMove3D(xTbl(ix, iii), yTbl(ix, iii), zTbl(ix, iii), xTbl(ix, iii), yTbl(ix, iii), zTbl(ix, iii),
											 xTbl(ix, ii), yTbl(ix, ii), zTbl(ix, ii), 1, x, y, z)
						xTbl(ix, iii) = x
						yTbl(ix, iii) = y
						zTbl(ix, iii) = z
						oArray3D(ix).Points(iii).x = xTbl(ix, iii)
						oArray3D(ix).Points(iii).y = yTbl(ix, iii)
						oArray3D(ix).Points(iii).z = zTbl(ix, iii)
					End If
				Next ii
			End If
		Next ix

		Dim FacCnt1 As Integer = 0
		Dim FacCnt2 As Integer = 0
		' GJJPos is looked up once and reused. SetGJJstaData is called with 1 under the
		' start-joint condition and with 2 under the end-joint condition. A result of 0 or less
		' means no record, and that end then adds no plates or bolts.
		Dim GJJPos As Integer = SetDataClass.SetGJJpos()
		Dim GJJSTA As FileFormat.GJJSTAxStructure = Nothing
		If GGGHAI.Joint.SF = 1 And GGGHAI.Joint.SL > 0 Then
			Dim GJJSTA_Pnt As Integer = SetDataClass.SetGJJstaData(GJJPos, 1)
			If GJJSTA_Pnt > 0 Then
				GJJSTA = JobData.GJJSTA(GJJSTA_Pnt).Clone
				' FacCnt1 and FacCnt2 are ByRef and accumulate, so with both ends jointed they
				' hold the sum of both ends' counts.
				CountJointPoints(GGGSTA, GJJSTA, FacCnt1, FacCnt2)
			End If
		End If
		If GGGHAI.Joint.EF = 1 And GGGHAI.Joint.EL > 0 Then
			Dim GJJSTA_Pnt As Integer = SetDataClass.SetGJJstaData(GJJPos, 2)
			If GJJSTA_Pnt > 0 Then
				GJJSTA = JobData.GJJSTA(GJJSTA_Pnt).Clone
				CountJointPoints(GGGSTA, GJJSTA, FacCnt1, FacCnt2)
			End If
		End If

		' Rows are 1-based, because cnt1 and cnt2 are incremented before each write and row 0
		' stays unused. Column 0 carries a point count, so each table needs count+1 rows and nine
		' columns.
		Dim FacX1(FacCnt1, 8) As Double
		Dim FacY1(FacCnt1, 8) As Double
		Dim FacZ1(FacCnt1, 8) As Double
		Dim FacX2(FacCnt2, 8) As Double
		Dim FacY2(FacCnt2, 8) As Double
		Dim FacZ2(FacCnt2, 8) As Double
		Dim cnt1 As Integer = 0
		Dim cnt2 As Integer = 0
		Dim Cnt As Integer = 0
		' Cnt always equals ix and is passed as FrameNo, which picks the frame solid row in the
		' tables. On the end side every PosNo is the start-side value plus 4.
		For ix As Integer = 1 To 3
			Cnt += 1
			If GGGHAI.Joint.SF = 1 And GGGHAI.Joint.SL > 0 Then
				Dim GJJSTA_Pnt As Integer = SetDataClass.SetGJJstaData(GJJPos, 1)
				If GJJSTA_Pnt > 0 Then
					GJJSTA = JobData.GJJSTA(GJJSTA_Pnt).Clone
					' For each end, frame 1 gets part 0 on edge 1 with bolts and part 1 on edge 3,
					' frame 2 swaps those edges, and frame 3 gets part 2 on two edges with bolts
					' on only one. That makes 2 part-0 plates, 4 part-1 plates (part 1 loops
					' twice) and 2 part-2 plates, the 2/4/2 that CountJointPoints reserves.
					Select Case ix
						Case 1
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 0, 1, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 1, 3, False)
						Case 2
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 0, 3, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 1, 1, False)
						Case 3
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 2, 2, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 2, 4, False)
					End Select
				End If
			End If
			If GGGHAI.Joint.EF = 1 And GGGHAI.Joint.EL > 0 Then
				Dim GJJSTA_Pnt As Integer = SetDataClass.SetGJJstaData(GJJPos, 2)
				If GJJSTA_Pnt > 0 Then
					GJJSTA = JobData.GJJSTA(GJJSTA_Pnt).Clone
					Select Case ix
						Case 1
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 0, 5, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 1, 7, False)
						Case 2
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 0, 7, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 1, 5, False)
						Case 3
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 2, 6, True)
							AddBoltPolygons(GGGSTA, GJJSTA, Cnt, xTbl, yTbl, zTbl, cnt1, FacX1, FacY1, FacZ1, cnt2, FacX2, FacY2, FacZ2,
											GJJSTA_Pnt, 2, 8, False)
					End Select
				End If
			End If
		Next ix
		'３Dデータ作成
		ReDim nArray1(FacCnt1)
		' Element 0 of nArray1 is left unset, matching the 1-based rows. Each plate gets eight
		' points because AddBoltPolygons always stores 8 in column 0, and its PointFlag is 0
		' because this file never writes column 0 of FacY1.
		For ii As Integer = 1 To FacCnt1
			nArray1(ii) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
			.PointNum = FacX1(ii, 0),
			.PointFlag = FacY1(ii, 0),
			.PointNot = False
		}
			ReDim nArray1(ii).Points(FacX1(ii, 0))
			For iii As Integer = 1 To FacX1(ii, 0)
				nArray1(ii).Points(iii) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
				.x = FacX1(ii, iii),
				.y = FacY1(ii, iii),
				.z = FacZ1(ii, iii)
			}
			Next iii
		Next ii
		ReDim nArray2(FacCnt2)
		' Each bolt solid gets exactly four points, taken from columns 1 to 4 of the bolt tables.
		' PointNum and PointFlag are still read from column 0 as filled by BuildSolidFaces.
		For ii As Integer = 1 To FacCnt2
			nArray2(ii) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
			.PointNum = FacX2(ii, 0),
			.PointFlag = FacY2(ii, 0),
			.PointNot = False
		}
			ReDim nArray2(ii).Points(4)
			For iii As Integer = 1 To 4
				nArray2(ii).Points(iii) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
				.x = FacX2(ii, iii),
				.y = FacY2(ii, iii),
				.z = FacZ2(ii, iii)
			}
			Next iii
		Next ii
	End Sub

	''' <summary>
	''' 継手の面材数の集計
	''' </summary>
	Private Shared Sub CountJointPoints(ByVal GGGSTA As FileFormat.GGGSTAxStructure,
										ByVal GJJSTA As FileFormat.GJJSTAxStructure,
										ByRef FacCnt1 As Integer,
										ByRef FacCnt2 As Integer)
		Dim BoltType As Integer
		Dim BoltNum As Integer
		Dim BoltDia As Double
		Dim BoltLen As Double
		Dim BoltHead As Double
		Dim PlateThick As Double
		Dim RowNum As Integer
		Dim RowPitch As Double
		Dim RowEdge As Double
		Dim RowStart As Double
		Dim ColNum As Integer
		Dim ColPitch As Double
		Dim ColEdge As Double
		Dim ColStart As Double
		Dim AddCnt As Integer
		' These counts must stay in step with the AddBoltPolygons calls that BuildJointSolids
		' makes for one end, or the output tables overflow. Part 0 has two plates that both carry
		' bolts, so BoltNum doubles. Part 1 has four plates and no bolts, and part 2 has two
		' plates with bolts on only one. A part with PlateThick of 0 or less adds nothing.
		' Example: part 0 BoltNum 8 and part 2 BoltNum 6, all with plates, give FacCnt1 += 8 and
		' FacCnt2 += 22.
		For JointPart As Integer = 0 To 2
			SetDataClass.SetJointData(GGGSTA, GJJSTA, JointPart, BoltType, BoltNum, BoltDia, BoltLen, BoltHead, PlateThick,
									  RowNum, RowPitch, RowEdge, RowStart, ColNum, ColPitch, ColEdge, ColStart)
			Select Case JointPart
				Case 0
					AddCnt = 2
					BoltNum = BoltNum * AddCnt
				Case 1
					AddCnt = 4
					BoltNum = 0
				Case 2
					AddCnt = 2
			End Select
			If PlateThick > 0 Then
				FacCnt1 += AddCnt
				FacCnt2 += BoltNum
			End If
		Next JointPart
	End Sub

	''' <summary>
	''' 継手の添板・ボルトの面材追加
	''' </summary>
	Private Shared Sub AddBoltPolygons(ByVal GGGSTA As FileFormat.GGGSTAxStructure,
									   ByVal GJJSTA As FileFormat.GJJSTAxStructure,
									   ByVal FrameNo As Integer,
									   ByVal xTbl(,) As Double,
									   ByVal yTbl(,) As Double,
									   ByVal zTbl(,) As Double,
									   ByRef cnt1 As Integer,
									   ByRef FacX1(,) As Double,
									   ByRef FacY1(,) As Double,
									   ByRef FacZ1(,) As Double,
									   ByRef cnt2 As Integer,
									   ByRef FacX2(,) As Double,
									   ByRef FacY2(,) As Double,
									   ByRef FacZ2(,) As Double,
									   ByVal GJJSTA_Pnt As Integer,
									   ByVal JointPart As Integer,
									   ByVal PosNo As Integer,
									   Optional ByVal BoltFlag As Boolean = False)
		' Part 1 makes two plates per call, one on each side of the edge midpoint, so it loops
		' twice; the other parts loop once.
		Dim LoopCnt As Integer = 1
		If JointPart = 1 Then
			LoopCnt = 2
		End If
		Dim BoltType As Integer
		Dim BoltNum As Integer
		Dim BoltDia As Double
		Dim BoltLen As Double
		Dim BoltHead As Double
		Dim PlateThick As Double
		Dim RowNum As Integer
		Dim RowPitch As Double
		Dim RowEdge As Double
		Dim RowStart As Double
		Dim ColNum As Integer
		Dim ColPitch As Double
		Dim ColEdge As Double
		Dim ColStart As Double
		SetDataClass.SetJointData(GGGSTA, GJJSTA, JointPart, BoltType, BoltNum, BoltDia, BoltLen, BoltHead, PlateThick,
								  RowNum, RowPitch, RowEdge, RowStart, ColNum, ColPitch, ColEdge, ColStart)
		Dim NutSize As Double
		Dim Work As Double
		Dim LenX As Double
		Dim LenY As Double
		Dim LenY2 As Double
		Dim Gap As Double
		Dim P1 As Integer
		Dim P2 As Integer
		Dim P3 As Integer
		Dim Pt1X, Pt1Y, Pt1Z As Double
		Dim Pt2X, Pt2Y, Pt2Z As Double
		Dim Pt3X, Pt3Y, Pt3Z As Double
		Dim Pt4X, Pt4Y, Pt4Z As Double
		Dim CenX, CenY, CenZ As Double
		Dim TmpX, TmpY, TmpZ As Double
		Dim Q1X, Q1Y, Q1Z As Double
		Dim Q2X, Q2Y, Q2Z As Double
		Dim Q3X, Q3Y, Q3Z As Double
		Dim Q4X, Q4Y, Q4Z As Double
		Dim Wid As Double
		Dim E1 As Integer
		Dim E2 As Integer
		Dim R1X, R1Y, R1Z As Double
		Dim R2X, R2Y, R2Z As Double
		Dim R3X, R3Y, R3Z As Double
		Dim R4X, R4Y, R4Z As Double
		Dim BoltNo As Integer
		Dim S1X, S1Y, S1Z As Double
		Dim S2X, S2Y, S2Z As Double
		' A zero PlateThick means this part has no plate, so neither table nor counter changes.
		If PlateThick <> 0 Then
			FileFormat.AccessBoltNutSize(CInt(BoltDia), BoltLen, BoltHead, NutSize)
			' Bolt length grows by two plate thicknesses plus CShape.TF for part 0 or CShape.TW
			' otherwise. For example, PlateThick 9 and TF 12 add 30.
			BoltLen += PlateThick * 2
			If JointPart = 0 Then
				BoltLen += GGGSTA.CShape.TF
			Else
				BoltLen += GGGSTA.CShape.TW
			End If
			' LenX = ColStart + ColNum·ColPitch + ColEdge, and LenY uses RowStart the same way,
			' while LenY2 uses RowEdge at both ends. Example: ColStart 40, ColNum 2, ColPitch 60,
			' ColEdge 40 give LenX 200, and RowStart 45, RowNum 3, RowPitch 70, RowEdge 40 give
			' LenY 295 and LenY2 290. A zero count contributes no pitch.
			Work = 0
			If ColNum > 0 Then
				Work = ColNum * ColPitch
			End If
			LenX = ColStart + Work + ColEdge
			Work = 0
			If RowNum > 0 Then
				Work = RowNum * RowPitch
			End If
			LenY = RowStart + Work + RowEdge
			LenY2 = RowEdge + Work + RowEdge
			Gap = 5
			' PosNo picks the edge P1–P2 on one end face (1–4 for the start face, 5–8 for the end
			' face, wrapping 4→1 and 8→5). P3 is the matching corner on the other face.
			Select Case PosNo
				Case 1
					P1 = 1
					P2 = 2
					P3 = P1 + 4
				Case 2
					P1 = 2
					P2 = 3
					P3 = P1 + 4
				Case 3
					P1 = 3
					P2 = 4
					P3 = P1 + 4
				Case 4
					P1 = 4
					P2 = 1
					P3 = P1 + 4
				Case 5
					P1 = 5
					P2 = 6
					P3 = P1 - 4
				Case 6
					P1 = 6
					P2 = 7
					P3 = P1 - 4
				Case 7
					P1 = 7
					P2 = 8
					P3 = P1 - 4
				Case 8
					P1 = 8
					P2 = 5
					P3 = P1 - 4
			End Select
			Pt1X = xTbl(FrameNo, P1)
			Pt1Y = yTbl(FrameNo, P1)
			Pt1Z = zTbl(FrameNo, P1)
			Pt2X = xTbl(FrameNo, P2)
			Pt2Y = yTbl(FrameNo, P2)
			Pt2Z = zTbl(FrameNo, P2)
			Pt3X = xTbl(FrameNo, P1)
			Pt3Y = yTbl(FrameNo, P1)
			Pt3Z = zTbl(FrameNo, P1)
			Pt4X = xTbl(FrameNo, P3)
			Pt4Y = yTbl(FrameNo, P3)
			Pt4Z = zTbl(FrameNo, P3)
			' After this swap Pt3 always lies on the start face and Pt4 on the end face, so the
			' Pt4→Pt3 direction is the same for both ends.
			If PosNo > 4 Then
				CoordTool.SwapValue(Pt3X, Pt4X)
				CoordTool.SwapValue(Pt3Y, Pt4Y)
				CoordTool.SwapValue(Pt3Z, Pt4Z)
			End If
			' The edge corners are re-derived from the table and stepped Gap/2 = 2.5 along
			' Pt4→Pt3, overwriting the plain copies made above.
			CoordTool.CalcMove3D(xTbl(FrameNo, P1), yTbl(FrameNo, P1), zTbl(FrameNo, P1), Pt4X, Pt4Y, Pt4Z, Pt3X, Pt3Y, Pt3Z,
								 Gap / 2, Pt1X, Pt1Y, Pt1Z)
			CoordTool.CalcMove3D(xTbl(FrameNo, P2), yTbl(FrameNo, P2), zTbl(FrameNo, P2), Pt4X, Pt4Y, Pt4Z, Pt3X, Pt3Y, Pt3Z,
								 Gap / 2, Pt2X, Pt2Y, Pt2Z)
			For LoopNo As Integer = 1 To LoopCnt
				Select Case JointPart
					Case 0
						' For part 0 the edge midpoint is pushed LenY along Pt4→Pt3, and Q1 and Q2
						' are placed LenX on either side along the edge. Wid = 2·LenY is then
						' applied along Pt3→Pt4; with the numbers above the outline is 400 by 590.
						CenX = (Pt1X + Pt2X) / 2
						CenY = (Pt1Y + Pt2Y) / 2
						CenZ = (Pt1Z + Pt2Z) / 2
						CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt4X, Pt4Y, Pt4Z, Pt3X, Pt3Y, Pt3Z, LenY, TmpX, TmpY, TmpZ)
						CenX = TmpX
						CenY = TmpY
						CenZ = TmpZ
						CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt2X, Pt2Y, Pt2Z, Pt1X, Pt1Y, Pt1Z, LenX, Q1X, Q1Y, Q1Z)
						CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt1X, Pt1Y, Pt1Z, Pt2X, Pt2Y, Pt2Z, LenX, Q2X, Q2Y, Q2Z)
						Wid = LenY * 2
					Case 1
						CenX = (Pt1X + Pt2X) / 2
						CenY = (Pt1Y + Pt2Y) / 2
						CenZ = (Pt1Z + Pt2Z) / 2
						CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt4X, Pt4Y, Pt4Z, Pt3X, Pt3Y, Pt3Z, LenY, TmpX, TmpY, TmpZ)
						CenX = TmpX
						CenY = TmpY
						CenZ = TmpZ
						' For part 1 each pass makes one half-plate. Pass 1 spans from
						' ColStart−ColEdge out to LenX toward Pt2, and pass 2 mirrors it toward
						' Pt1, leaving a strip 2·(ColStart−ColEdge) wide between them; e.g.
						' ColStart 60 and ColEdge 40 leave 40.
						If LoopNo = 1 Then
							CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt1X, Pt1Y, Pt1Z, Pt2X, Pt2Y, Pt2Z, ColStart - ColEdge, Q1X, Q1Y, Q1Z)
							CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt1X, Pt1Y, Pt1Z, Pt2X, Pt2Y, Pt2Z, LenX, Q2X, Q2Y, Q2Z)
						Else
							CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt2X, Pt2Y, Pt2Z, Pt1X, Pt1Y, Pt1Z, LenX, Q1X, Q1Y, Q1Z)
							CoordTool.CalcMove3D(CenX, CenY, CenZ, Pt2X, Pt2Y, Pt2Z, Pt1X, Pt1Y, Pt1Z, ColStart - ColEdge, Q2X, Q2Y, Q2Z)
						End If
						Wid = LenY * 2
					Case Else
						' For part 2 the start point is LenY along the edge from Pt2 (edges 2, 3,
						' 6, 7) or from Pt1 (edges 1, 4, 5, 8). Q1 is that point moved LenX along
						' Pt4→Pt3, Q2 is Q1 moved LenY2 back along the edge, and Wid = 2·LenX.
						Select Case PosNo
							Case 2, 3, 6, 7
								CoordTool.CalcMove3D(Pt2X, Pt2Y, Pt2Z, Pt2X, Pt2Y, Pt2Z, Pt1X, Pt1Y, Pt1Z, LenY, TmpX, TmpY, TmpZ)
							Case 1, 4, 5, 8
								CoordTool.CalcMove3D(Pt1X, Pt1Y, Pt1Z, Pt1X, Pt1Y, Pt1Z, Pt2X, Pt2Y, Pt2Z, LenY, TmpX, TmpY, TmpZ)
						End Select
						CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, Pt4X, Pt4Y, Pt4Z, Pt3X, Pt3Y, Pt3Z, LenX, Q1X, Q1Y, Q1Z)
						Select Case PosNo
							Case 2, 3, 6, 7
								CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, Pt1X, Pt1Y, Pt1Z, Pt2X, Pt2Y, Pt2Z, LenY2, Q2X, Q2Y, Q2Z)
							Case 1, 4, 5, 8
								CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, Pt2X, Pt2Y, Pt2Z, Pt1X, Pt1Y, Pt1Z, LenY2, Q2X, Q2Y, Q2Z)
						End Select
						Wid = LenX * 2
				End Select
				' Q3 and Q4 are Q1 and Q2 carried Wid along Pt3→Pt4, which closes the plate
				' outline.
				CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, Pt3X, Pt3Y, Pt3Z, Pt4X, Pt4Y, Pt4Z, Wid, Q3X, Q3Y, Q3Z)
				CoordTool.CalcMove3D(Q2X, Q2Y, Q2Z, Pt3X, Pt3Y, Pt3Z, Pt4X, Pt4Y, Pt4Z, Wid, Q4X, Q4Y, Q4Z)
				' E1→E2 is the edge just before P1–P2 around the same face (PosNo 1 uses 4→1). The
				' R points are Q1–Q4 offset PlateThick in that direction, which gives the plate
				' its thickness.
				Select Case PosNo
					Case 1
						E1 = 4
						E2 = 1
					Case 2
						E1 = 1
						E2 = 2
					Case 3
						E1 = 2
						E2 = 3
					Case 4
						E1 = 3
						E2 = 4
					Case 5
						E1 = 8
						E2 = 5
					Case 6
						E1 = 5
						E2 = 6
					Case 7
						E1 = 6
						E2 = 7
					Case 8
						E1 = 7
						E2 = 8
				End Select
				CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, xTbl(FrameNo, E1), yTbl(FrameNo, E1), zTbl(FrameNo, E1),
									 xTbl(FrameNo, E2), yTbl(FrameNo, E2), zTbl(FrameNo, E2), PlateThick, R1X, R1Y, R1Z)
				CoordTool.CalcMove3D(Q2X, Q2Y, Q2Z, xTbl(FrameNo, E1), yTbl(FrameNo, E1), zTbl(FrameNo, E1),
									 xTbl(FrameNo, E2), yTbl(FrameNo, E2), zTbl(FrameNo, E2), PlateThick, R2X, R2Y, R2Z)
				CoordTool.CalcMove3D(Q3X, Q3Y, Q3Z, xTbl(FrameNo, E1), yTbl(FrameNo, E1), zTbl(FrameNo, E1),
									 xTbl(FrameNo, E2), yTbl(FrameNo, E2), zTbl(FrameNo, E2), PlateThick, R3X, R3Y, R3Z)
				CoordTool.CalcMove3D(Q4X, Q4Y, Q4Z, xTbl(FrameNo, E1), yTbl(FrameNo, E1), zTbl(FrameNo, E1),
									 xTbl(FrameNo, E2), yTbl(FrameNo, E2), zTbl(FrameNo, E2), PlateThick, R4X, R4Y, R4Z)
				'添板の面材
				cnt1 += 1
				' Every plate is an eight-point box, and each side pair (1/5, 2/6, 3/7, 4/8) puts
				' the same Q and R points in its own order.
				FacX1(cnt1, 0) = 8
				Select Case PosNo
					Case 1, 5
						FacX1(cnt1, 1) = R1X
						FacY1(cnt1, 1) = R1Y
						FacZ1(cnt1, 1) = R1Z
						FacX1(cnt1, 2) = R2X
						FacY1(cnt1, 2) = R2Y
						FacZ1(cnt1, 2) = R2Z
						FacX1(cnt1, 3) = Q2X
						FacY1(cnt1, 3) = Q2Y
						FacZ1(cnt1, 3) = Q2Z
						FacX1(cnt1, 4) = Q1X
						FacY1(cnt1, 4) = Q1Y
						FacZ1(cnt1, 4) = Q1Z
						FacX1(cnt1, 5) = R3X
						FacY1(cnt1, 5) = R3Y
						FacZ1(cnt1, 5) = R3Z
						FacX1(cnt1, 6) = R4X
						FacY1(cnt1, 6) = R4Y
						FacZ1(cnt1, 6) = R4Z
						FacX1(cnt1, 7) = Q4X
						FacY1(cnt1, 7) = Q4Y
						FacZ1(cnt1, 7) = Q4Z
						FacX1(cnt1, 8) = Q3X
						FacY1(cnt1, 8) = Q3Y
						FacZ1(cnt1, 8) = Q3Z
					Case 2, 6
						FacX1(cnt1, 1) = Q1X
						FacY1(cnt1, 1) = Q1Y
						FacZ1(cnt1, 1) = Q1Z
						FacX1(cnt1, 2) = R1X
						FacY1(cnt1, 2) = R1Y
						FacZ1(cnt1, 2) = R1Z
						FacX1(cnt1, 3) = R2X
						FacY1(cnt1, 3) = R2Y
						FacZ1(cnt1, 3) = R2Z
						FacX1(cnt1, 4) = Q2X
						FacY1(cnt1, 4) = Q2Y
						FacZ1(cnt1, 4) = Q2Z
						FacX1(cnt1, 5) = Q3X
						FacY1(cnt1, 5) = Q3Y
						FacZ1(cnt1, 5) = Q3Z
						FacX1(cnt1, 6) = R3X
						FacY1(cnt1, 6) = R3Y
						FacZ1(cnt1, 6) = R3Z
						FacX1(cnt1, 7) = R4X
						FacY1(cnt1, 7) = R4Y
						FacZ1(cnt1, 7) = R4Z
						FacX1(cnt1, 8) = Q4X
						FacY1(cnt1, 8) = Q4Y
						FacZ1(cnt1, 8) = Q4Z
					Case 3, 7
						FacX1(cnt1, 1) = Q2X
						FacY1(cnt1, 1) = Q2Y
						FacZ1(cnt1, 1) = Q2Z
						FacX1(cnt1, 2) = Q1X
						FacY1(cnt1, 2) = Q1Y
						FacZ1(cnt1, 2) = Q1Z
						FacX1(cnt1, 3) = R1X
						FacY1(cnt1, 3) = R1Y
						FacZ1(cnt1, 3) = R1Z
						FacX1(cnt1, 4) = R2X
						FacY1(cnt1, 4) = R2Y
						FacZ1(cnt1, 4) = R2Z
						FacX1(cnt1, 5) = Q4X
						FacY1(cnt1, 5) = Q4Y
						FacZ1(cnt1, 5) = Q4Z
						FacX1(cnt1, 6) = Q3X
						FacY1(cnt1, 6) = Q3Y
						FacZ1(cnt1, 6) = Q3Z
						FacX1(cnt1, 7) = R3X
						FacY1(cnt1, 7) = R3Y
						FacZ1(cnt1, 7) = R3Z
						FacX1(cnt1, 8) = R4X
						FacY1(cnt1, 8) = R4Y
						FacZ1(cnt1, 8) = R4Z
					Case 4, 8
						FacX1(cnt1, 1) = R2X
						FacY1(cnt1, 1) = R2Y
						FacZ1(cnt1, 1) = R2Z
						FacX1(cnt1, 2) = Q2X
						FacY1(cnt1, 2) = Q2Y
						FacZ1(cnt1, 2) = Q2Z
						FacX1(cnt1, 3) = Q1X
						FacY1(cnt1, 3) = Q1Y
						FacZ1(cnt1, 3) = Q1Z
						FacX1(cnt1, 4) = R1X
						FacY1(cnt1, 4) = R1Y
						FacZ1(cnt1, 4) = R1Z
						FacX1(cnt1, 5) = R4X
						FacY1(cnt1, 5) = R4Y
						FacZ1(cnt1, 5) = R4Z
						FacX1(cnt1, 6) = Q4X
						FacY1(cnt1, 6) = Q4Y
						FacZ1(cnt1, 6) = Q4Z
						FacX1(cnt1, 7) = Q3X
						FacY1(cnt1, 7) = Q3Y
						FacZ1(cnt1, 7) = Q3Z
						FacX1(cnt1, 8) = R3X
						FacY1(cnt1, 8) = R3Y
						FacZ1(cnt1, 8) = R3Z
				End Select
				'ボルトの面材
				If BoltFlag Then
					' FillFlagArray redimensions Flags on every call, so its size follows RowNum
					' even after the swap below.
					Dim Flags(RowNum) As Boolean
					Select Case JointPart
						' For part 0, each column runs between S1 on the Q1–Q2 line and S2 on the
						' Q3–Q4 line. The first column is ColEdge in from the Q1 side, followed by
						' ColNum more at ColPitch steps toward Q2, and the same is repeated from
						' the Q2 side, giving 2·(ColNum+1) columns. BoltNo restarts at 0 for each
						' side, so a staggered pattern is symmetric.
						Case 0
							BoltNo = 0
							FillFlagArray(Flags, BoltType, RowNum, BoltNo)
							CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, Q1X, Q1Y, Q1Z, Q2X, Q2Y, Q2Z, ColEdge, S1X, S1Y, S1Z)
							CoordTool.CalcMove3D(Q3X, Q3Y, Q3Z, Q3X, Q3Y, Q3Z, Q4X, Q4Y, Q4Z, ColEdge, S2X, S2Y, S2Z)
							BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
											RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							For BoltNo = 1 To ColNum
								FillFlagArray(Flags, BoltType, RowNum, BoltNo)
								CoordTool.CalcMove3D(S1X, S1Y, S1Z, Q1X, Q1Y, Q1Z, Q2X, Q2Y, Q2Z, ColPitch, TmpX, TmpY, TmpZ)
								S1X = TmpX
								S1Y = TmpY
								S1Z = TmpZ
								CoordTool.CalcMove3D(S2X, S2Y, S2Z, Q3X, Q3Y, Q3Z, Q4X, Q4Y, Q4Z, ColPitch, TmpX, TmpY, TmpZ)
								S2X = TmpX
								S2Y = TmpY
								S2Z = TmpZ
								BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
												RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							Next BoltNo
							BoltNo = 0
							FillFlagArray(Flags, BoltType, RowNum, BoltNo)
							CoordTool.CalcMove3D(Q2X, Q2Y, Q2Z, Q2X, Q2Y, Q2Z, Q1X, Q1Y, Q1Z, ColEdge, S1X, S1Y, S1Z)
							CoordTool.CalcMove3D(Q4X, Q4Y, Q4Z, Q4X, Q4Y, Q4Z, Q3X, Q3Y, Q3Z, ColEdge, S2X, S2Y, S2Z)
							BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
											RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							For BoltNo = 1 To ColNum
								FillFlagArray(Flags, BoltType, RowNum, BoltNo)
								CoordTool.CalcMove3D(S1X, S1Y, S1Z, Q2X, Q2Y, Q2Z, Q1X, Q1Y, Q1Z, ColPitch, TmpX, TmpY, TmpZ)
								S1X = TmpX
								S1Y = TmpY
								S1Z = TmpZ
								CoordTool.CalcMove3D(S2X, S2Y, S2Z, Q4X, Q4Y, Q4Z, Q3X, Q3Y, Q3Z, ColPitch, TmpX, TmpY, TmpZ)
								S2X = TmpX
								S2Y = TmpY
								S2Z = TmpZ
								BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
												RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							Next BoltNo
						Case Else
							' Only part 2 swaps rows and columns. Part 1 is never called with
							' BoltFlag True by BuildJointSolids, and part 2 loops once, so the
							' swap is never repeated. Bolts then run from one side only, starting
							' ColEdge in from Q1 and stepping ColPitch toward Q2.
							If JointPart <> 1 Then
								CoordTool.SwapValue(ColNum, RowNum)
								CoordTool.SwapValue(ColPitch, RowPitch)
								CoordTool.SwapValue(ColEdge, RowEdge)
							End If
							BoltNo = 0
							FillFlagArray(Flags, BoltType, RowNum, BoltNo)
							CoordTool.CalcMove3D(Q1X, Q1Y, Q1Z, Q1X, Q1Y, Q1Z, Q2X, Q2Y, Q2Z, ColEdge, S1X, S1Y, S1Z)
							CoordTool.CalcMove3D(Q3X, Q3Y, Q3Z, Q3X, Q3Y, Q3Z, Q4X, Q4Y, Q4Z, ColEdge, S2X, S2Y, S2Z)
							BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
											RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							For BoltNo = 1 To ColNum
								FillFlagArray(Flags, BoltType, RowNum, BoltNo)
								CoordTool.CalcMove3D(S1X, S1Y, S1Z, Q1X, Q1Y, Q1Z, Q2X, Q2Y, Q2Z, ColPitch, TmpX, TmpY, TmpZ)
								S1X = TmpX
								S1Y = TmpY
								S1Z = TmpZ
								CoordTool.CalcMove3D(S2X, S2Y, S2Z, Q3X, Q3Y, Q3Z, Q4X, Q4Y, Q4Z, ColPitch, TmpX, TmpY, TmpZ)
								S2X = TmpX
								S2Y = TmpY
								S2Z = TmpZ
								BuildSolidFaces(JointPart, cnt2, FacX2, FacY2, FacZ2, RowNum, S1X, S1Y, S1Z, S2X, S2Y, S2Z,
												RowEdge, RowPitch, PlateThick, BoltLen, BoltHead, BoltDia, Flags, FrameNo, xTbl, yTbl, zTbl, E1, E2)
							Next BoltNo
					End Select
				End If
			Next LoopNo
		End If
	End Sub

	''' <summary>
	''' ボルト配置フラグの設定
	''' </summary>
	Private Shared Sub FillFlagArray(ByRef Flags() As Boolean, ByVal BoltType As Integer, ByVal RowNum As Integer, ByVal ColNo As Integer)
		' Bolt types other than 9 leave every flag False. For type 9 the flags alternate and shift
		' by column: an even ColNo sets even rows and an odd ColNo sets odd rows, so RowNum 3
		' gives T,F,T,F for column 0 and F,T,F,T for column 1.
		ReDim Flags(RowNum)
		If BoltType = 9 Then
			For i As Integer = 0 To RowNum
				If ColNo Mod 2 = 0 And i Mod 2 = 0 Then
					Flags(i) = True
				End If
				If ColNo Mod 2 > 0 And i Mod 2 > 0 Then
					Flags(i) = True
				End If
			Next i
		End If
	End Sub
#End Region

End Class
End Namespace
