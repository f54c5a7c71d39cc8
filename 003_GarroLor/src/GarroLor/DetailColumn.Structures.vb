' Holds the private data types and shared helper routines of DetailColumn that work on the job's
' polygon data in JobData.PolygonArray and on the current records in FileFormat. Bounds helpers
' reduce solids to axis-aligned boxes, and FindExtremeConnection uses GetSolidBounds to pick the
' nearest lower and upper connected members. Lookup helpers find polygons by LineID, HaiRec,
' HaiFile and BUI. AdjustPolygonSlopes loads FileFormat.ColumnCoreSettings and the hatch records
' for the column, gathers z ranges from connected polygons, and cuts the column's centre line and
' solid ends at horizontal planes at those heights. Because these routines read and overwrite
' shared FileFormat fields, call order between them and other DetailColumn code matters.
Option Explicit On
Imports System.Math

Namespace GarroLor
Partial Public Class DetailColumn

	Private Structure CTeityakuStructure '通し鉄筋用定着データ'
		Dim Tkei As Double
		Dim TOSI As Integer
		Dim OrgFlag As Integer
		Dim Flag As Integer
		Dim HOKO As Integer
		Dim PosX As Double
		Dim PosY As Double
		Dim PosZ As Double
		Dim VecX As Double
		Dim VecY As Double
		Dim VecZ As Double
		Dim MovX As Double
		Dim MovY As Double
		Dim MovZ As Double
		''' <summary>
		''' Dynamic two-dimensional array that stays Nothing until it is ReDim'd.
		''' </summary>
		Dim Qmat(,) As Double
		Dim Det3DRec As Integer '貫通帯筋Det3DRec'
		Dim Rec As Integer '貫通帯筋HaiRec '
		Dim ShukinNo As Integer '主筋List位置'
	End Structure

	Private Structure RCCKABRxHAITI
		Dim L As Double
		Dim D As Double
		Dim R As Double
		Dim U As Double
		Dim M As Double
	End Structure

	Private Structure RGGKABRxHAITI
		Dim L As Integer
		Dim D As Integer
		Dim R As Integer
		Dim U As Integer
		''' <summary>
		''' Unlike RCCKABRxHAITI, this structure holds Integer values and adds the LteiF and RteiF
		''' entries.
		''' </summary>
		Dim LteiF As Integer
		Dim RteiF As Integer
	End Structure
	Private Structure HaikinStructure
		Dim KEI As Double '径
		Dim Px As Double '中心座標
		Dim Py As Double '中心座標
		Dim VecX As Double
		Dim VecY As Double
		Dim Flag As Integer
		Dim KX As Double '交差点座標
		Dim KY As Double '交差点座標
		Dim Dankin As Integer
	End Structure

	Private Structure HoopStructure
		Dim x As Double
		Dim y As Double
		Dim z As Double
		''' <summary>
		''' The only String member here, so a new HoopStructure has k set to Nothing, not "".
		''' </summary>
		Dim k As String
	End Structure


	''' <summary>
	''' Works from FileFormat.PilePlanHatch (grid indices X and Y plus offsets OffsetRC.BX and BY).
	''' The base cell steps back one index when the offset is negative and the index is above 1. The
	''' near index moves to the neighbour node only when the offset exceeds half the node spacing in
	''' that direction. Example: nodes at PosiX 0 and 6000 give a half spacing of 3000, so BX = 3500
	''' gives nearX = X + 1 and BX = 2000 keeps nearX = X.
	''' </summary>
	Private Shared Sub ResolveNeighborCell(ByVal floorNo As Integer, ByRef baseX As Integer, ByRef baseY As Integer, ByRef nearX As Integer, ByRef nearY As Integer)
		'Z,X1項目ｵﾌｾｯﾄ方向判定'
		Dim baseNode, nextNode As Poly3D.PolyNodeClass
		' The node at the hatch's own grid position on floorNo; every spacing test below measures
		' from it.
		baseNode = CalcSub.FindNodeByCoords(FileFormat.PilePlanHatch.X, FileFormat.PilePlanHatch.Y, floorNo)
		nextNode = Nothing


		If FileFormat.PilePlanHatch.OffsetRC.BX < 0.0# And FileFormat.PilePlanHatch.X > 1 Then
			baseX = FileFormat.PilePlanHatch.X - 1
		Else
			baseX = FileFormat.PilePlanHatch.X
		End If
		' The upper bound Nspx + 1 stops the lookup from stepping past the last grid line.
		If FileFormat.PilePlanHatch.OffsetRC.BX > 0.0# And FileFormat.PilePlanHatch.X < JobData.Nspx + 1 Then
			nextNode = CalcSub.FindNodeByCoords(FileFormat.PilePlanHatch.X + 1, FileFormat.PilePlanHatch.Y, floorNo)
			If (nextNode.Node.PosiX - baseNode.Node.PosiX) / 2.0# < Abs(FileFormat.PilePlanHatch.OffsetRC.BX) Then
				nearX = FileFormat.PilePlanHatch.X + 1
			Else
				nearX = FileFormat.PilePlanHatch.X
			End If
		ElseIf FileFormat.PilePlanHatch.OffsetRC.BX < 0.0# And FileFormat.PilePlanHatch.X > 1 Then
			nextNode = CalcSub.FindNodeByCoords(FileFormat.PilePlanHatch.X - 1, FileFormat.PilePlanHatch.Y, floorNo)
			If (baseNode.Node.PosiX - nextNode.Node.PosiX) / 2.0# < Abs(FileFormat.PilePlanHatch.OffsetRC.BX) Then
				nearX = FileFormat.PilePlanHatch.X - 1
			Else
				nearX = FileFormat.PilePlanHatch.X
			End If
		Else
			nearX = FileFormat.PilePlanHatch.X
		End If

		' The Y axis repeats the X logic against PosiY and the upper bound JobData.Nspy + 1.
		If FileFormat.PilePlanHatch.OffsetRC.BY < 0.0# And FileFormat.PilePlanHatch.Y > 1 Then
			baseY = FileFormat.PilePlanHatch.Y - 1
		Else
			baseY = FileFormat.PilePlanHatch.Y
		End If
		If FileFormat.PilePlanHatch.OffsetRC.BY > 0.0# And FileFormat.PilePlanHatch.Y < JobData.Nspy + 1 Then
			nextNode = CalcSub.FindNodeByCoords(FileFormat.PilePlanHatch.X, FileFormat.PilePlanHatch.Y + 1, floorNo)
			If (nextNode.Node.PosiY - baseNode.Node.PosiY) / 2.0# < Abs(FileFormat.PilePlanHatch.OffsetRC.BY) Then
				nearY = FileFormat.PilePlanHatch.Y + 1
			Else
				nearY = FileFormat.PilePlanHatch.Y
			End If
		ElseIf FileFormat.PilePlanHatch.OffsetRC.BY < 0.0# And FileFormat.PilePlanHatch.Y > 1 Then
			nextNode = CalcSub.FindNodeByCoords(FileFormat.PilePlanHatch.X, FileFormat.PilePlanHatch.Y - 1, floorNo)
			If (baseNode.Node.PosiY - nextNode.Node.PosiY) / 2.0# < Abs(FileFormat.PilePlanHatch.OffsetRC.BY) Then
				nearY = FileFormat.PilePlanHatch.Y - 1
			Else
				nearY = FileFormat.PilePlanHatch.Y
			End If
		Else
			nearY = FileFormat.PilePlanHatch.Y
		End If
	End Sub

	''' <summary>
	''' Returns a bit mask: 1 when any solid of a BUI 1 connection was kept and 2 when any solid of
	''' a BUI 2 connection was kept. lowerTop receives the highest maxZ among BUI 1 solids and
	''' upperBottom the lowest minZ among BUI 2 solids, and lowerRec and upperRec receive the
	''' polygon records that supplied them. With no connections the result is 0 and the sentinels
	''' stay at Double.MinValue and Double.MaxValue.
	''' </summary>
	Private Shared Function FindExtremeConnection(ByVal poly As FileFormat.Polygon3DArrayxStructure, ByVal solid As Detail3D.Polygon3DStructure_Dbl, ByRef lowerTop As Double, ByRef upperBottom As Double, ByRef lowerRec As Integer, ByRef upperRec As Integer) As Integer
		'連結ポリゴンの取り合い方向調査'
		Dim conRec, conI, solI As Integer
		Dim minX, minY, minZ, maxX, maxY, maxZ As Double

		FindExtremeConnection = 0
		lowerTop = Double.MinValue
		upperBottom = Double.MaxValue
		lowerRec = 0
		upperRec = 0

		For conI = 1 To UBound(poly.Connect)
			conRec = poly.Connect(conI).ConnectHaiRec
			For solI = 1 To JobData.PolygonArray(conRec).SolidNum
				' A solid whose PointNum is below 1 keeps the sentinel bounds, so the tests below
				' skip it.
				GetSolidBounds(conRec, solI, minX, minY, minZ, maxX, maxY, maxZ)
				Select Case poly.Connect(conI).BUI
					Case 1 '下連結'
						' Continue For inside the Select moves on to the next solI. Because the
						' test is >=, an equal maxZ keeps the earlier record.
						If lowerTop >= maxZ Then Continue For
						FindExtremeConnection = FindExtremeConnection Or 1
						lowerTop = maxZ
						lowerRec = conRec
					Case 2 '上連結'
						If upperBottom <= minZ Then Continue For
						FindExtremeConnection = FindExtremeConnection Or 2
						upperBottom = minZ
						upperRec = conRec
				End Select
			Next solI
		Next conI
		Exit Function
	End Function

	''' <summary>
	''' Returns fixed defaults of 19 for sizeX and 41 for sizeY, whatever the inputs held.
	''' </summary>
	Private Shared Sub GetDefaultSize(ByRef sizeX As Double, ByRef sizeY As Double)
		'初期化'
		Dim valX, valY As Double
		Dim defX As Double = 19.0#
		Dim defY As Double = 41.0#
		valX = defX
		valY = defY
		sizeX = valX
		sizeY = valY
		Exit Sub
	End Sub

	''' <summary>
	''' Splits code into decimal digits. Hundreds takes everything above 99, so 1234 gives hundreds
	''' 12. Hundreds bits 1 and 4 map to result bit 1, bits 2 and 8 map to result bit 2, and a tens
	''' digit of 1 or 2 adds bit 1 or bit 2. Ones only chooses the branch, and a zero tens adds
	''' nothing in either branch. Example: 410 gives tens 1 and hundreds 4, so the result is 1.
	''' Example: 300 gives 3.
	''' </summary>
	Private Shared Function ComputeFlagBits(ByVal code As Integer) As Integer
		Dim result As Integer
		Dim ones, tens, hundreds As Integer
		Dim bits As Integer
		hundreds = code \ 100
		tens = (code - hundreds * 100) \ 10
		ones = code - (hundreds * 100 + tens * 10)

		bits = 0
		If tens = 0 And ones = 0 Then
			' The integer And result is treated as True when it is nonzero.
			If hundreds And 1 Then bits = bits Or 1
			If hundreds And 2 Then bits = bits Or 2
			If hundreds And 4 Then bits = bits Or 1
			If hundreds And 8 Then bits = bits Or 2
		Else
			If tens = 1 Then bits = bits Or 1
			If tens = 2 Then bits = bits Or 2
			If hundreds And 1 Then bits = bits Or 1
			If hundreds And 2 Then bits = bits Or 2
			If hundreds And 4 Then bits = bits Or 1
			If hundreds And 8 Then bits = bits Or 2
		End If
		result = bits
		Return result
	End Function

	''' <summary>
	''' Returns the text before the first delimiter and removes it from text, which is passed ByRef.
	''' When no delimiter exists, the whole text is returned and text becomes "". A leading "\" in
	''' the delimiter strips that marker and keeps the delimiter in the remaining text.
	''' </summary>
	Private Shared Function ExtractDelimitedValue(ByRef text As String, ByVal delimiter As String, Optional ByVal doTrim As Boolean = True, Optional ByVal quoted As Boolean = True) As String
		'文字列の分離'
		Dim pos As Integer
		Dim sep As String
		Dim i As Integer
		Dim quoteEnd, sepLen As Integer
		sep = delimiter
		sepLen = Len(sep)
		If Left(sep, 1) = "\" Then
			sep = Mid(sep, 2)
			sepLen = 0
		End If

		quoteEnd = 0
		If quoted Then
			' Chr(&H22) is the double quote. When text starts with one, quoteEnd records the
			' position of the closing quote, and delimiters before it are treated as part of the
			' value.
			If Mid(text, 1, 1) = Chr(&H22S) Then
				For i = 2 To Len(text)
					If Mid(text, i, 1) = Chr(&H22S) Then
						quoteEnd = i
						Exit For
					End If
				Next i
			End If
		End If

		ExtractDelimitedValue = ""
		Do
			pos = InStr(text, sep)
			If pos <> 0 Then
				ExtractDelimitedValue = ExtractDelimitedValue & Left(text, pos - 1)
				text = Mid(text, pos + sepLen)
			Else
				ExtractDelimitedValue = ExtractDelimitedValue & text
				text = ""
			End If

			' Example: text "a,b",c with delimiter "," gives quoteEnd 5. The first comma at 3 lies
			' inside the quotes, so the result becomes "a, and quoteEnd drops to 2. The next comma
			' at 3 is past that, so the function returns "a,b" with the quotes kept and leaves
			' text as c.
			If pos <> 0 And pos < quoteEnd Then
				quoteEnd = quoteEnd - pos
				ExtractDelimitedValue = ExtractDelimitedValue & sep
			Else
				Exit Do
			End If
		Loop
		If doTrim Then
			ExtractDelimitedValue = Trim(ExtractDelimitedValue)
		End If
		Return ExtractDelimitedValue
	End Function

	''' <summary>
	''' Copies every solid's points into arrays indexed (solid, point). A PointNum of -1 is read as
	''' 4 points. The second dimension starts at the first solid's count and grows with ReDim
	''' Preserve, which VB allows because only the last dimension changes.
	''' </summary>
	Private Shared Sub FillPointCoordinates(ByVal poly As FileFormat.Polygon3DArrayxStructure, ByRef px(,) As Double, ByRef py(,) As Double, ByRef pz(,) As Double)
		Dim flag As Integer
		Dim pntNum As Integer
		Dim solNum, solI, pntI As Integer
		ReDim px(0, 0), py(0, 0), pz(0, 0)
		pntNum = poly.Solids(1).PointNum
		If pntNum = -1 Then pntNum = 4

		solNum = poly.SolidNum
		ReDim px(solNum, pntNum), py(solNum, pntNum), pz(solNum, pntNum)
		For solI = 1 To solNum
			pntNum = poly.Solids(solI).PointNum
			If pntNum = -1 Then
				flag = -1
				pntNum = 4
			Else
				flag = 0
			End If
			If UBound(px, 2) < pntNum Then
				ReDim Preserve px(solNum, pntNum), py(solNum, pntNum), pz(solNum, pntNum)
			End If
			For pntI = 0 To pntNum
				px(solI, pntI) = poly.Solids(solI).Points(pntI).x
				py(solI, pntI) = poly.Solids(solI).Points(pntI).y
				pz(solI, pntI) = poly.Solids(solI).Points(pntI).z
			Next pntI
			' Column 0 of px is overwritten with a marker: -1 for a solid whose PointNum was -1
			' and 0 otherwise. Point 0's x is therefore not kept.
			px(solI, 0) = flag
		Next solI
	End Sub

	''' <summary>
	''' Linear scan from index 1 that returns the first polygon matching both LineID and HaiRec, or
	''' 0 when none matches.
	''' </summary>
	Private Shared Function FindPolygonIndex(ByVal lineId As Integer, ByVal haiRec As Integer) As Integer

		Dim polyI As Integer

		FindPolygonIndex = 0
		For polyI = 1 To UBound(JobData.PolygonArray)
			If lineId = JobData.PolygonArray(polyI).LineID And haiRec = JobData.PolygonArray(polyI).HaiRec Then
				FindPolygonIndex = polyI
				Exit For
			End If
		Next polyI
		Return FindPolygonIndex
	End Function

	''' <summary>
	''' Returns the ConnectHaiRec of the first matching connection, or 0. With haiFile given, a
	''' match needs LineID, HaiFile and BUI to agree. With haiFile empty, only LineID is compared
	''' and bui is ignored.
	''' </summary>
	Private Shared Function FindConnectedPolygon(ByVal lineId As Integer, ByVal poly As FileFormat.Polygon3DArrayxStructure, ByVal bui As Integer, Optional ByVal haiFile As String = "") As Integer
		Dim conRec, conBui As Integer
		Dim conI As Integer

		FindConnectedPolygon = 0
		' OrElse keeps UBound from running on a Nothing array; an array holding only index 0
		' counts as having no connections.
		If poly.Connect Is Nothing OrElse UBound(poly.Connect) = 0 Then Return FindConnectedPolygon
		For conI = 1 To UBound(poly.Connect)
			conRec = poly.Connect(conI).ConnectHaiRec
			conBui = poly.Connect(conI).BUI
			If haiFile <> "" Then
				If lineId = JobData.PolygonArray(conRec).LineID And haiFile = JobData.PolygonArray(conRec).HaiFile And bui = conBui Then
					FindConnectedPolygon = conRec
					Exit For
				End If
			Else
				If lineId = JobData.PolygonArray(conRec).LineID Then
					FindConnectedPolygon = conRec
					Exit For
				End If
			End If
		Next conI

	End Function

	''' <summary>
	''' Tests a point against up to six planes from PlaneCoefficients. Bit k of mask selects plane
	''' k, and -1 selects all six (&amp;H3F). The point counts as inside only when every selected
	''' plane gives a signed distance of at least -0.00001. Example: mask 5 tests planes 0 and 2,
	''' and passing both makes hit 5 equal target. A mask of 0 always returns True.
	''' </summary>
	Private Shared Function IsPointInsidePlanes(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal planes As PlaneCoefficients, Optional ByVal mask As Integer = -1) As Boolean

		Dim inside As Boolean = False
		Dim target As Integer
		Dim hit, k As Integer

		If mask < 0 Then
			target = &H3F
		Else
			target = mask
		End If
		hit = 0
		For k = 0 To 5
			Dim bit As Integer = 2 ^ k
			If target And bit Then
				' The first failing plane stops the loop, so hit stays short of target.
				If CoordTool.PlanePointDist(planes.PlaneA(k), planes.PlaneB(k), planes.PlaneC(k), planes.PlaneD(k), x, y, z) < -0.00001 Then Exit For
				hit = hit Or bit
			End If
		Next k

		If hit = target Then inside = True

		Return inside

	End Function

	''' <summary>
	''' When Detail3D.IsAborted is set, kei is mapped through a fixed table; otherwise kei itself is
	''' returned. Example: 22 gives 33 and any value up to 16 gives 25. A kei not listed, such as
	''' 20, leaves dia at 0.
	''' </summary>
	Private Shared Function GetRebarDiameter(ByVal kei As Integer) As Double
		Dim dia As Double

		If Detail3D.IsAborted Then
			Select Case kei
				Case Is <= 16
					dia = 25.0#
				Case 19
					dia = 29.0#
				Case 22
					dia = 33.0#
				Case 25
					dia = 38.0#
				Case 29
					dia = 44.0#
				Case 32
					dia = 48.0#
				Case 35
					dia = 53.0#
				Case 38
					dia = 57.0#
				Case 41
					dia = 62.0#
			End Select
		Else
			dia = kei
		End If

		Return dia

	End Function

	''' <summary>
	''' Axis-aligned bounds of one solid over points 1 to PointNum, skipping point 0. When PointNum
	''' is below 1 the loop does not run, so the min values stay Double.MaxValue and the max values
	''' stay Double.MinValue.
	''' </summary>
	Private Shared Sub GetSolidBounds(ByVal polyRec As Integer, ByVal solRec As Integer, ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double, ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double)
		'最大最小座標値の算出'

		Dim pntI As Integer

		minX = Double.MaxValue
		minY = Double.MaxValue
		minZ = Double.MaxValue
		maxX = Double.MinValue
		maxY = Double.MinValue
		maxZ = Double.MinValue

		For pntI = 1 To JobData.PolygonArray(polyRec).Solids(solRec).PointNum
			If minX > JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).x Then minX = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).x
			If maxX < JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).x Then maxX = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).x
			If minY > JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).y Then minY = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).y
			If maxY < JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).y Then maxY = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).y
			If minZ > JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).z Then minZ = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).z
			If maxZ < JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).z Then maxZ = JobData.PolygonArray(polyRec).Solids(solRec).Points(pntI).z
		Next pntI

		Return

	End Sub

	''' <summary>
	''' Same reduction as GetSolidBounds, applied across every solid of the polygon.
	''' </summary>
	Private Shared Sub GetPolygonBounds(ByVal polyRec As Integer, ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double, ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double)
		'最大最小座標値の算出'

		Dim solI, pntI As Integer

		minX = Double.MaxValue
		minY = Double.MaxValue
		minZ = Double.MaxValue
		maxX = Double.MinValue
		maxY = Double.MinValue
		maxZ = Double.MinValue
		For solI = 1 To JobData.PolygonArray(polyRec).SolidNum
			For pntI = 1 To JobData.PolygonArray(polyRec).Solids(solI).PointNum
				If minX > JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).x Then minX = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).x
				If maxX < JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).x Then maxX = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).x
				If minY > JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).y Then minY = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).y
				If maxY < JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).y Then maxY = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).y
				If minZ > JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).z Then minZ = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).z
				If maxZ < JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).z Then maxZ = JobData.PolygonArray(polyRec).Solids(solI).Points(pntI).z
			Next pntI
		Next solI
		Return
	End Sub

	''' <summary>
	''' Moves the column's start (SinS*) and end (SinE*) points, and optionally its solid ends, to z
	''' levels taken from connected polygons. orgPoly receives the pre-adjustment data. The routine
	''' exits early without changes when the collected ranges put the start above the end.
	''' </summary>
	Private Shared Sub AdjustPolygonSlopes(ByRef poly As FileFormat.Polygon3DArrayxStructure, ByRef orgPoly As FileFormat.Polygon3DArrayxStructure)
		'柱の上下端を取り合い部材に合わせて調整'

		Dim LID, SlNum, SakuzuFlag, HaiRec, Det3DRec As Integer
		Dim StaRec As Integer
		Dim BZ1ID, BZ2ID, FGOID As Integer
		Dim HN1, HN2 As String
		Dim ConLID As String
		Dim Sx, Sy, Sz, Ex, Ey, Ez As Double
		Dim NodeX, NodeY, NodeZ As Integer
		Dim TopX, TopY, TopZ As Integer
		Dim KaiNo, NextKai As Integer
		Dim NodeStr1, NodeStr2, NodeStr3 As String
		Dim BotNode, TopNode As FileFormat.KEINODExStructure
		Dim OrgSz, OrgEz As Double
		Dim StaZ1, StaZ2, EndZ1, EndZ2 As Double
		Dim StaMaxZ, StaMinZ, EndMaxZ, EndMinZ As Double
		Dim StaFlag, EndFlag As Boolean
		Dim StaFound, EndFound As Boolean
		Dim StaSame, EndSame As Boolean
		Dim MsuStr, SusuStr As String
		Dim SusuPicth, HoopPitch As Double
		Dim MaxDim As Double
		Dim IsTarget As Boolean
		Dim ConRec, ConLine As Integer
		Dim CrossX, CrossY, CrossZ As Double
		Dim UpperZ, LowerZ, PntZ As Double
		Dim TmpA, TmpB, TmpC, TmpD As Double
		Dim HeiA, HeiB, HeiC, HeiD As Double
		Dim Pass, ConI, SolI, PntI As Integer

		LID = poly.LineID
		SlNum = poly.SolidNum
		SakuzuFlag = poly.SakuzuFlag
		HN1 = poly.HaiFile
		HaiRec = poly.HaiRec
		Det3DRec = poly.Det3DRec
		HN2 = poly.StaFile
		StaRec = poly.StaRec
		BZ1ID = poly.Buzai1
		FGOID = poly.JointId
		ConLID = poly.FgoName '符号ID'
		BZ2ID = poly.Buzai2
		Sx = poly.SinSx
		Sy = poly.SinSy
		Sz = poly.SinSz
		Ex = poly.SinEx
		Ey = poly.SinEy
		Ez = poly.SinEz

		' Only line IDs 2102 and 2302 load ColumnCoreSettings and the hatch record here and set
		' KaiNo. For other IDs, KaiNo stays 0 and ColumnCoreSettings keeps whatever an earlier
		' call left.
		Select Case LID
			Case 2102
				FileFormat.ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(StaRec))
				FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(HaiRec)
				BotNode = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
				NodeStr1 = ""
				NodeStr2 = ""
				NodeStr3 = ""
				If CalcSub.GetNodeCoordinates(BotNode, NodeX, NodeY, NodeZ, NodeStr1, NodeStr2, NodeStr3) Then
					NextKai = NodeZ + 1
					KaiNo = NodeZ
				End If
			Case 2302
				FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(StaRec))
				FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(HaiRec)
				BotNode = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
				TopNode = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
				NodeStr3 = ""
				NodeStr2 = ""
				NodeStr1 = ""
				If CalcSub.GetNodeCoordinates(BotNode, NodeX, NodeY, NodeZ, NodeStr3, NodeStr2, NodeStr1) Then
					NodeStr1 = ""
					NodeStr2 = ""
					NodeStr3 = ""
					If CalcSub.GetNodeCoordinates(TopNode, TopX, TopY, TopZ, NodeStr1, NodeStr2, NodeStr3) Then
						' Orders the two nodes so that NodeZ is the lower floor index before KaiNo
						' is taken from it.
						If NodeZ > TopZ Then
							CoordTool.SwapValue(NodeX, TopX)
							CoordTool.SwapValue(NodeY, TopY)
							CoordTool.SwapValue(NodeZ, TopZ)
						End If
						If TopZ = 0 Then
							NextKai = NodeZ + 1
						End If
						KaiNo = NodeZ
						If KaiNo = 0 Then
							KaiNo = NodeZ
						End If
					End If
				End If
		End Select

		OrgEz = Ez
		EndZ1 = Double.MaxValue
		EndZ2 = Double.MinValue
		EndFlag = False
		OrgSz = Sz
		StaZ1 = Double.MaxValue
		StaZ2 = Double.MinValue
		StaFlag = False
		EndMaxZ = Double.MinValue
		EndMinZ = Double.MaxValue
		StaMaxZ = Double.MinValue
		StaMinZ = Double.MaxValue

		MsuStr = ""
		SusuStr = ""
		' The pitch found for this floor and FgoName is used when available; otherwise the
		' job-wide pitch applies. The spans below are compared against this value.
		If SetDataClass.GetSiguHoopInfo(KaiNo, ConLID, MsuStr, SusuStr, SusuPicth, 0) Then
			HoopPitch = SusuPicth
		Else
			HoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch '従来の帯筋指定を継承'
		End If

		StaSame = False
		' StaSame is set when a BUI 2 connection has this polygon's LineID, and EndSame when a BUI
		' 1 connection does. These decide how ranges are merged and whether solid ends are also
		' cut.
		For ConI = 1 To UBound(poly.Connect)
			If poly.Connect(ConI).BUI = 2 Then
				ConRec = poly.Connect(ConI).ConnectHaiRec
				If LID = JobData.PolygonArray(ConRec).LineID Then
					StaSame = True
					Exit For
				End If
			End If
		Next ConI

		EndSame = False
		For ConI = 1 To UBound(poly.Connect)
			If poly.Connect(ConI).BUI = 1 Then
				ConRec = poly.Connect(ConI).ConnectHaiRec
				If LID = JobData.PolygonArray(ConRec).LineID Then
					EndSame = True
					Exit For
				End If
			End If
		Next ConI

		' Without a same-ID partner, both start bounds start at MaxValue, so the merge below keeps
		' the lowest upper and lowest lower values. The end bounds start at MinValue and keep the
		' highest values.
		If Not StaSame Then
			StaZ1 = Double.MaxValue
			StaZ2 = Double.MaxValue
		End If
		If Not EndSame Then
			EndZ1 = Double.MinValue
			EndZ2 = Double.MinValue
		End If

		' Taken before any trimming so that orgPoly reflects the unadjusted polygon.
		orgPoly = SetDataClass.SetPolygonData(poly)
		' The larger of the section's DX and DY is passed on as the search size for
		' FindNearestSolidFace.
		MaxDim = CDbl(IIf(FileFormat.ColumnCoreSettings.DX > FileFormat.ColumnCoreSettings.DY, FileFormat.ColumnCoreSettings.DX, FileFormat.ColumnCoreSettings.DY))

		' Pass 1 handles BUI 2 connections at the start point and pass 2 handles BUI 1 connections
		' at the end point. Only connected polygons with LineID 2402 are searched here.
		For Pass = 1 To 2
			For ConI = 1 To UBound(poly.Connect)
				IsTarget = False
				If Pass = 1 And poly.Connect(ConI).BUI = 2 Then
					CrossX = Sx
					CrossY = Sy
					CrossZ = Sz
					UpperZ = Sz
					LowerZ = Sz
					ConRec = poly.Connect(ConI).ConnectHaiRec
					ConLine = JobData.PolygonArray(ConRec).LineID
					If ConLine = 2402 Then
						IsTarget = True
					End If
				ElseIf Pass = 2 And poly.Connect(ConI).BUI = 1 Then
					CrossX = Ex
					CrossY = Ey
					CrossZ = Ez
					UpperZ = Ez
					LowerZ = Ez
					ConRec = poly.Connect(ConI).ConnectHaiRec
					ConLine = JobData.PolygonArray(ConRec).LineID
					If ConLine = 2402 Then
						IsTarget = True
					End If
				End If
				If IsTarget Then
					' UpperZ and LowerZ are seeded with the crossing z before this call and read
					' afterwards as the face range merged into the start or end bounds.
					FindNearestSolidFace(CrossX, CrossY, MaxDim, Sx, Sy, Sz, Ex, Ey, Ez, JobData.PolygonArray(ConRec), UpperZ, LowerZ)
					If Pass = 1 Then
						StaFlag = True
						If StaSame Then
							' With a same-ID partner, StaZ1 keeps the lowest upper value and StaZ2
							' the highest lower value, giving the overlap of the ranges.
							If StaZ1 > UpperZ Then StaZ1 = UpperZ
							If StaZ2 < LowerZ Then StaZ2 = LowerZ
						Else
							If StaZ1 > UpperZ Then StaZ1 = UpperZ
							If StaZ2 > LowerZ Then StaZ2 = LowerZ
						End If
						If StaMinZ > LowerZ Then StaMinZ = LowerZ
						If StaMaxZ < UpperZ Then StaMaxZ = UpperZ
						StaFound = True
					Else
						EndFlag = True
						If EndSame Then
							If EndZ1 > UpperZ Then EndZ1 = UpperZ
							If EndZ2 < LowerZ Then EndZ2 = LowerZ
						Else
							If EndZ1 < UpperZ Then EndZ1 = UpperZ
							If EndZ2 < LowerZ Then EndZ2 = LowerZ
						End If
						If EndMinZ > LowerZ Then EndMinZ = LowerZ
						If EndMaxZ < UpperZ Then EndMaxZ = UpperZ
						EndFound = True
					End If
				End If
			Next ConI

			If Pass = 1 Then
				' Still in pass 1, connected polygons with LineID 2002 contribute their full z
				' extent over all solids and points.
				For ConI = 1 To UBound(poly.Connect)
					If poly.Connect(ConI).BUI = 2 Then
						ConRec = poly.Connect(ConI).ConnectHaiRec
						ConLine = JobData.PolygonArray(ConRec).LineID
						If ConLine = 2002 Then
							UpperZ = Double.MinValue
							LowerZ = Double.MaxValue
							For SolI = 1 To JobData.PolygonArray(ConRec).SolidNum
								For PntI = 1 To JobData.PolygonArray(ConRec).Solids(SolI).PointNum
									PntZ = JobData.PolygonArray(ConRec).Solids(SolI).Points(PntI).z
									If UpperZ < PntZ Then UpperZ = PntZ
									If LowerZ > PntZ Then LowerZ = PntZ
								Next PntI
							Next SolI
							StaFlag = True
							If StaZ1 < UpperZ Then StaZ1 = UpperZ
							If StaZ2 > LowerZ Then StaZ2 = LowerZ
							If StaMinZ > LowerZ Then StaMinZ = LowerZ
							If StaMaxZ < UpperZ Then StaMaxZ = UpperZ
							StaFound = True
						End If
					End If
				Next ConI
			End If
		Next Pass

		' A side is dropped when its range is inverted or spans no more than one hoop pitch.
		' Example: StaZ1 3000, StaZ2 2950 and pitch 100 give -50, so StaFlag is cleared.
		If StaFlag And EndFlag Then
			If StaZ1 > EndZ2 Then Exit Sub
			If StaZ2 > StaZ1 Then
				StaFlag = False
			ElseIf StaZ1 - StaZ2 - HoopPitch < 0.00001 Then
				StaFlag = False
			End If
			If EndZ2 > EndZ1 Then
				EndFlag = False
			ElseIf EndZ1 - EndZ2 - HoopPitch < 0.00001 Then
				EndFlag = False
			End If
		ElseIf StaFlag Then
			' With only a start level, the start level is compared against the original end z.
			If StaZ1 > OrgEz Then Exit Sub
			If StaZ2 > StaZ1 Then
				StaFlag = False
			ElseIf StaZ1 - StaZ2 - HoopPitch < 0.00001 Then
				StaFlag = False
			End If
		Else
			If Not EndFlag OrElse OrgSz > EndZ2 Then Exit Sub
			If EndZ2 > EndZ1 Then
				EndFlag = False
			ElseIf EndZ1 - EndZ2 - HoopPitch < 0.00001 Then
				EndFlag = False
			End If
		End If

		' When a side was dropped but a connection was found and the current point differs from
		' the recorded extreme, the side is restored using the overall max and min z seen.
		If Not StaFlag And StaFound AndAlso Sz <> StaMaxZ Then
			StaFlag = True
			StaZ1 = StaMaxZ
			StaZ2 = StaMinZ
		End If
		If Not EndFlag And EndFound AndAlso Ez <> EndMinZ Then
			EndFlag = True
			EndZ1 = EndMaxZ
			EndZ2 = EndMinZ
		End If

		If StaFlag AndAlso Abs(OrgSz - StaZ1) > 0.00001 Then
			Sx = poly.SinSx
			Sy = poly.SinSy
			Sz = poly.SinSz
			Ex = poly.SinEx
			Ey = poly.SinEy
			Ez = poly.SinEz
			' Builds a horizontal plane at z = StaZ1 from three points at that height.
			' CalcCrossLinePlane returning -1 means the centre line did not meet that plane.
			CoordTool.CalcMartinNewell(1000.0#, 0.0#, StaZ1, 0.0#, 1000.0#, StaZ1, 1000.0#, 1000.0#, StaZ1, TmpA, TmpB, TmpC, TmpD)
			HeiA = TmpA
			HeiB = TmpB
			HeiC = TmpC
			HeiD = TmpD
			If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) = -1 Then
				StaFlag = False
			Else
				poly.SinSx = CrossX
				poly.SinSy = CrossY
				poly.SinSz = CrossZ
				If StaSame Then
					For SolI = 1 To SlNum
						' A round solid (PointNum -1) uses Points 1 and 2 as its axis and has
						' Point 1 moved. A box solid pairs corners 1 to 4 with 5 to 8 and has the
						' lower corners moved.
						If poly.Solids(SolI).PointNum = -1 Then '丸形'
							Sx = poly.Solids(SolI).Points(1).x
							Sy = poly.Solids(SolI).Points(1).y
							Sz = poly.Solids(SolI).Points(1).z
							Ex = poly.Solids(SolI).Points(2).x
							Ey = poly.Solids(SolI).Points(2).y
							Ez = poly.Solids(SolI).Points(2).z
							If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) <> -1 Then
								poly.Solids(SolI).Points(1).x = CrossX
								poly.Solids(SolI).Points(1).y = CrossY
								poly.Solids(SolI).Points(1).z = CrossZ
							End If
						Else
							'方形'
							For PntI = 1 To 4
								Sx = poly.Solids(SolI).Points(PntI).x
								Sy = poly.Solids(SolI).Points(PntI).y
								Sz = poly.Solids(SolI).Points(PntI).z
								Ex = poly.Solids(SolI).Points(PntI + 4).x
								Ey = poly.Solids(SolI).Points(PntI + 4).y
								Ez = poly.Solids(SolI).Points(PntI + 4).z
								If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) <> -1 Then
									poly.Solids(SolI).Points(PntI).x = CrossX
									poly.Solids(SolI).Points(PntI).y = CrossY
									poly.Solids(SolI).Points(PntI).z = CrossZ
								End If
							Next PntI
						End If
					Next SolI
				End If
			End If
		End If

		If EndFlag AndAlso Abs(OrgEz - EndZ2) > 0.00001 Then
			' The centre line is reread from poly, so the end cut uses the start point already
			' moved above. Run the start adjustment first.
			Sx = poly.SinSx
			Sy = poly.SinSy
			Sz = poly.SinSz
			Ex = poly.SinEx
			Ey = poly.SinEy
			Ez = poly.SinEz
			CoordTool.CalcMartinNewell(1000.0#, 0.0#, EndZ2, 0.0#, 1000.0#, EndZ2, 1000.0#, 1000.0#, EndZ2, TmpA, TmpB, TmpC, TmpD)
			HeiA = TmpA
			HeiB = TmpB
			HeiC = TmpC
			HeiD = TmpD
			' The centre line is cut at EndZ2, but the solid ends are cut at EndZ1 when EndSame is
			' set.
			If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) = -1 Then
				EndFlag = False
			Else
				poly.SinEx = CrossX
				poly.SinEy = CrossY
				poly.SinEz = CrossZ
				If EndSame Then
					CoordTool.CalcMartinNewell(1000.0#, 0.0#, EndZ1, 0.0#, 1000.0#, EndZ1, 1000.0#, 1000.0#, EndZ1, TmpA, TmpB, TmpC, TmpD)
					HeiA = TmpA
					HeiB = TmpB
					HeiC = TmpC
					HeiD = TmpD
					For SolI = 1 To SlNum
						If poly.Solids(SolI).PointNum = -1 Then '丸形'
							Sx = poly.Solids(SolI).Points(1).x
							Sy = poly.Solids(SolI).Points(1).y
							Sz = poly.Solids(SolI).Points(1).z
							Ex = poly.Solids(SolI).Points(2).x
							Ey = poly.Solids(SolI).Points(2).y
							Ez = poly.Solids(SolI).Points(2).z
							If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) <> -1 Then
								poly.Solids(SolI).Points(2).x = CrossX
								poly.Solids(SolI).Points(2).y = CrossY
								poly.Solids(SolI).Points(2).z = CrossZ
							End If
						Else
							'方形'
							For PntI = 1 To 4
								Sx = poly.Solids(SolI).Points(PntI).x
								Sy = poly.Solids(SolI).Points(PntI).y
								Sz = poly.Solids(SolI).Points(PntI).z
								Ex = poly.Solids(SolI).Points(PntI + 4).x
								Ey = poly.Solids(SolI).Points(PntI + 4).y
								Ez = poly.Solids(SolI).Points(PntI + 4).z
								If CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, HeiA, HeiB, HeiC, HeiD, CrossX, CrossY, CrossZ) <> -1 Then
									poly.Solids(SolI).Points(PntI + 4).x = CrossX
									poly.Solids(SolI).Points(PntI + 4).y = CrossY
									poly.Solids(SolI).Points(PntI + 4).z = CrossZ
								End If
							Next PntI
						End If
					Next SolI
				End If
			End If
		End If

		' Keeps the end above the start: when the span is at most 0.000001, SinEz is set to SinSz
		' + 1.
		If poly.SinEz - poly.SinSz <= 0.000001 Then
			poly.SinEz = poly.SinSz + 1.0#
		End If
	End Sub

	''' <summary>
	''' dest takes the result of SetPolygonData for source.
	''' </summary>
	Private Shared Sub CopyPolygonData(ByRef dest As FileFormat.Polygon3DArrayxStructure, ByVal source As FileFormat.Polygon3DArrayxStructure)
		'データ設定'
		dest = SetDataClass.SetPolygonData(source)
		Return
	End Sub

	''' <summary>
	''' The constructor sets defaults for most fields, including PosFlag 1 and PlateType 10. Kind
	''' stays 0, and Points stays Nothing until it is assigned.
	''' </summary>
	Private Class ColumnElement
		Public CCDanmeFlag As Integer
		Public Kind As Integer
		Public Thickness As Double
		Public TekMark As String
		Public TOSI As Integer
		Public PIT As Integer
		Public HNum As Integer
		Public Typ As String
		Public PosFlag As Integer
		Public HokoFlag As Integer
		Public PlateFlag As String
		Public PlateType As Integer
		Public PointNum As Integer
		Public Points() As CoordTool.Point3D
		Public Det3DRec As Integer
		Public ShukinRec As Integer
		Public ShukinNo As Integer
		Public Mate As String

		Public Sub New()
			Me.CCDanmeFlag = 0
			Me.Thickness = 0.0#
			Me.TekMark = ""
			Me.TOSI = 0
			Me.PIT = 0
			Me.HNum = 0
			Me.Typ = ""
			Me.PosFlag = 1
			Me.HokoFlag = 0
			Me.PlateFlag = ""
			Me.PlateType = 10
			Me.PointNum = 0
			Me.Det3DRec = 0
			Me.ShukinRec = 0
			Me.ShukinNo = 0
			Me.Mate = ""
		End Sub
	End Class

	''' <summary>
	''' The parameterless constructor zeroes the coordinates and sets KEI to "". The three-value
	''' constructor sets only the start point, so KEI is Nothing there and the remaining numbers are
	''' 0.
	''' </summary>
	Private Class RebarSegment
		Public Sx As Double
		Public Sy As Double
		Public Sz As Double
		Public Ex As Double
		Public Ey As Double
		Public Ez As Double
		Public Vx As Double
		Public Vy As Double
		Public Vz As Double
		Public BUI As Integer
		Public Rot As Double
		Public DanFlag As Integer
		Public KEI As String
		Public Det3DRec As Integer
		Public Rec As Integer
		Public ShukinNo As Integer

		Public Sub New()
			Me.Sx = 0.0#
			Me.Sy = 0.0#
			Me.Sz = 0.0#
			Me.Ex = 0.0#
			Me.Ey = 0.0#
			Me.Ez = 0.0#
			Me.Vx = 0.0#
			Me.Vy = 0.0#
			Me.Vz = 0.0#
			Me.BUI = 0
			Me.Rot = 0.0#
			Me.DanFlag = 0
			Me.KEI = ""
			Me.Rec = 0
			Me.ShukinNo = 0
		End Sub

		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
			Me.Sx = x
			Me.Sy = y
			Me.Sz = z
		End Sub
	End Class

	''' <summary>
	''' Four coefficient arrays of six entries (0 to 5), where index k is plane k.
	''' IsPointInsidePlanes selects that plane with bit 2^k of its mask.
	''' </summary>
	Private Class PlaneCoefficients
		Public PlaneA() As Double
		Public PlaneB() As Double
		Public PlaneC() As Double
		Public PlaneD() As Double

		Public Sub New()
			ReDim Me.PlaneA(5)
			ReDim Me.PlaneB(5)
			ReDim Me.PlaneC(5)
			ReDim Me.PlaneD(5)
		End Sub

	End Class


End Class
End Namespace
