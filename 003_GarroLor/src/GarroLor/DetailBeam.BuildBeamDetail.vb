Namespace GarroLor
Partial Public Class DetailBeam
    ''' <summary>
    ''' Builds one 3D rebar detail from a polygon of line type 2502. Validation and loading of the
    ''' shared settings in FileFormat.GirderGroupSettings and FileFormat.KobanHatch come first. Then
    ''' the axis is taken from face midpoints and trimmed to the nearest connecting member at each
    ''' end, and a beam frame is derived. SourceDetail is filled with section records and hoops, and
    ''' BuildRebarLayout is called once per part. poly is ByRef: its solids are split and restored,
    ''' its flags may be rewritten and Det3DRec is set. The method returns True on every path, so a
    ''' built beam is recognised only by SourceDetail not being Nothing.
    ''' </summary>
    Private Shared Function BuildBeamDetail(
                            ByVal index As Integer,
                            ByRef poly As FileFormat.Polygon3DArrayxStructure) As Boolean
        ' Integer node coordinates filled by GetNodeCoordinates. They feed KobanHatch, the detail
        ' level and SourceDetail.StartX..EndZ, but never the geometric axis, which comes from the
        ' polygon itself.
        Dim startX, startY, startZ, endX, endY, endZ As Integer
        ' Both are computed once per beam and handed unchanged to every BuildRebarLayout call.
        ' axisType is 0 when the plan run along X is at least the run along Y, and 1 otherwise.
        Dim minLevel, axisType As Integer
        Dim deltaX, deltaY As Double
        Dim position As Integer
        ' Two planes in the form A·x + B·y + C·z + D = 0. They are read only after
        ' CheckSegmentCrossing has reported a hit, and are then intersected with the beam axis.
        Dim plane1A, plane1B, plane1C, plane1D, plane2A, plane2B, plane2C, plane2D As Double
        ' cross1/cross2 are the axis crossings of the forward test and cross3/cross4 those of the
        ' backward test. They are kept apart so that the case where both tests hit can compare the
        ' two pairs.
        Dim cross1X, cross1Y, cross1Z, cross2X, cross2Y, cross2Z As Double
        Dim cross3X, cross3Y, cross3Z, cross4X, cross4Y, cross4Z As Double
        ' hit* holds the crossing pair chosen for the current connecting solid. near* holds the
        ' same pair, ordered for the beam end it belongs to.
        Dim hitSX, hitSY, hitSZ, hitEX, hitEY, hitEZ As Double
        Dim nearSX, nearSY, nearSZ, nearEX, nearEY, nearEZ As Double
        ' hitPoint is the point that finally moves a beam end. When a new hit is not closer, it
        ' holds the previously stored point, so the end is rewritten with its old value.
        Dim hitPoint As Detail3D.Polygon3DStructure_Dbl
        Dim movedX, movedY, movedZ As Double
        Dim obsX, obsY, obsZ As Double
        Dim shiftX, shiftY, shiftZ As Double
        Dim sideCover, topCover As Double
        Dim resultCount As Integer
        ' The hoop box and the bar box have separate sign pairs because the two boxes pair their
        ' side covers differently.
        Dim signX, signY, signX2, signY2 As Double
        Dim result As Boolean = False
        Dim lineId, solidNum, haiRec As Integer
        Dim staFile As String
        Dim staRec As Integer
        Dim fgoName As String
        ' The stored polygon ends (SinS and SinE). They are later replaced by face midpoints,
        ' lowered by half the centre depth and trimmed at connecting members.
        Dim startPtX, startPtY, startPtZ, midStartX, midStartY, midStartZ As Double
        Dim endPtX, endPtY, endPtZ, midEndX, midEndY, midEndZ As Double
        ' isValid gates each stage of the checks below. isReversed is set only by the
        ' dominant-axis test and decides both the forward swap and the closing swap back.
        Dim isValid, isReversed As Boolean
        Dim pointFlag, partCount, partIndex, direction As Integer
        Dim tekMark, barDia As String
        Dim crossFlag, connLineId, connSolidNum As Integer
        Dim connBuzai1, connBuzai2 As Double
        Dim notTarget As Boolean
        Dim searchWidth As Double
        ' Passed to ComputeBeamPlanes for one connecting solid and then to both
        ' CheckSegmentCrossing calls for that same solid. It is therefore reused across solids and
        ' must go through ComputeBeamPlanes again before each solid is tested.
        Dim hitData As New BeamHitData()
        Dim segSX, segSY, segSZ, segEX, segEY, segEZ As Double
        Dim distEnd As Double
        Dim prevSX, prevSY, prevSZ, prevEX, prevEY, prevEZ As Double
        ' 4×4 arrays used from index 1. Rows 1–3 are the unit X, Y and Z axes of the beam frame,
        ' and column 4 holds the translation. inverseMatrix maps frame coordinates back to world
        ' coordinates.
        Dim axisMatrix(,), inverseMatrix(,) As Double
        Dim refX, refY, refZ As Double
        Dim hasSpecial As Boolean
        ' Indices 1–8 hold a copy of one solid's corners taken before part splitting, so that
        ' every part is cut from the same unsplit geometry; index 0 is unused.
        Dim originalPoints(8) As Detail3D.Polygon3DStructure_Dbl

        ' Cleared first so that a rejected beam leaves Nothing behind.
        SourceDetail = Nothing
        ' These values are copied out of poly up front. The later swaps on poly.Sin* and on the
        ' solid points do not change lineId, staFile, fgoName or haiRec.
        lineId = poly.LineID                                         '配置タイプ
        solidNum = poly.SolidNum
        haiRec = poly.HaiRec                                         '配筋レコード番号
        staFile = poly.StaFile
        staRec = poly.StaRec
        fgoName = poly.FgoName
        startPtX = poly.SinSx
        startPtY = poly.SinSy
        startPtZ = poly.SinSz
        endPtX = poly.SinEx
        endPtY = poly.SinEy
        endPtZ = poly.SinEz
        ' The mid* values start as the polygon ends. They are then passed to FindFarthestMidpoints
        ' and become the ends that connection hits move.
        midStartX = startPtX
        midStartY = startPtY
        midStartZ = startPtZ
        midEndX = endPtX
        midEndY = endPtY
        midEndZ = endPtZ
        ' isValid starts True and only the checks below can clear it. isReversed starts False so
        ' that a beam rejected before the axis test never triggers the closing swap.
        isValid = True
        isReversed = False

        Dim beamLength, moveDist As Double
        Dim mainBarMark, subBarMark As String
        Dim barCounts(), maxBarCounts() As Integer
        Dim stirrupDia As String
        Dim stirrupNum As Integer
        Dim stirrupType As String
        Dim stirrupPitch As Double
        Dim haraDan As Integer
        Dim haraDia As Double
        Dim upper1Count, upper2Count, upper3Count, lower1Count, lower2Count, lower3Count As Integer
        Dim order() As Integer
        Dim observed() As Detail3D.Polygon3DStructure_Dbl
        Dim midZ, sideAX, sideAY, sideAZ, sideBX, sideBY, sideBZ As Double
        Dim localMatrix(,) As Double
        Dim cornerOrder() As Integer
        Dim extreme, startOffset, endOffset As Double
        Dim hoopStartX, hoopStartY, hoopStartZ, hoopEndX, hoopEndY, hoopEndZ As Double
        Dim planeD1, planeD2 As Double
        Dim corners(), cornersCopy() As Detail3D.Polygon3DStructure_Dbl

        ' Only line type 2502 is handled, and special codes 999 and 888 are excluded.
        If lineId = 2502 Then
            '構台補助梁（3D用)
            '------------------------------------------
            If GetSpecialCode(fgoName) = 999 Or GetSpecialCode(fgoName) = 888 Then isValid = False
            ' Each later check runs only while the earlier ones have passed, so
            ' IsPointInsideSolids is never called for the excluded special codes.
            If isValid Then
                If Not IsPointInsideSolids(poly, startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ) Then isValid = False
            End If
            If isValid Then
                ' The settings come from one of four tables, selected by name. All four are
                ' converted through SetBBBsta, so they share one record layout. Any other staFile
                ' value leaves the settings untouched.
                Select Case staFile
                    Case "FBBSTA"
                        ' staRec must be within 1..UBound of its table. Otherwise
                        ' GirderGroupSettings is not assigned and keeps whatever the previous beam
                        ' left there.
                        If 0 < staRec And staRec <= UBound(JobData.FBBSTA) Then FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.FBBSTA(staRec))
                    Case "CFBSTA"
                        If 0 < staRec And staRec <= UBound(JobData.CFBSTA) Then FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CFBSTA(staRec))
                    Case "BBBSTA"
                        If 0 < staRec And staRec <= UBound(JobData.BBBSTA) Then FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(staRec))
                    Case "CBBSTA"
                        If 0 < staRec And staRec <= UBound(JobData.CBBSTA) Then FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(staRec))
                End Select

                ' KobanHatch is looked up from the arrangement record even when no station table
                ' matched. Its covers Kbr.D, U, L and R are used later for the margins, the hoop
                ' corners and the bar box.
                FileFormat.KobanHatch = SetDataClass.SearchJobDataKOBAhai(haiRec)

                ' Copies the four covers into RebarType, which is shared state outside this
                ' method.
                RebarType.Depth = FileFormat.KobanHatch.Kbr.D
                RebarType.Up = FileFormat.KobanHatch.Kbr.U
                RebarType.Left = FileFormat.KobanHatch.Kbr.L
                RebarType.Right = FileFormat.KobanHatch.Kbr.R

                'オフセット・レベルを取り出す
                Dim startNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
                ' The start and end node records are taken from the node IDs stored in the
                ' KobanHatch record.
                Dim endNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
                Dim nodeText1 As String = ""
                Dim nodeText2 As String = ""
                Dim nodeText3 As String = ""
                ' A failed start lookup clears isValid, but the end lookup still runs. The test
                ' that follows sees only the combined result.
                If Not CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, nodeText1, nodeText2, nodeText3) Then isValid = False
                ' The text outputs are cleared so that the second call starts from empty strings.
                nodeText3 = ""
                nodeText2 = ""
                nodeText1 = ""
                ' The three text arguments are passed in the opposite order here. Both calls start
                ' from empty text, and none of the three variables is read after this point.
                If Not CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, nodeText3, nodeText2, nodeText1) Then isValid = False

                If isValid Then
                    ' STX/STY take the start node's plan coordinates, while STXP/STYP take the
                    ' start offsets from OffsetRC. The ENX..ENYP fields do the same for the end.
                    FileFormat.KobanHatch.STX = startX
                    FileFormat.KobanHatch.STY = startY
                    FileFormat.KobanHatch.STXP = FileFormat.KobanHatch.OffsetRC.SX
                    FileFormat.KobanHatch.STYP = FileFormat.KobanHatch.OffsetRC.SY
                    FileFormat.KobanHatch.ENX = endX
                    FileFormat.KobanHatch.ENY = endY
                    FileFormat.KobanHatch.ENXP = FileFormat.KobanHatch.OffsetRC.EX
                    FileFormat.KobanHatch.ENYP = FileFormat.KobanHatch.OffsetRC.EY
                    ' The detail level is the lower of the two node levels; for example, 3000 and
                    ' 2800 give 2800.
                    minLevel = Math.Min(startZ, endZ)
                    FileFormat.KobanHatch.Z = minLevel

                    ' The dominant plan axis sets axisType; a tie goes to X. Example: start
                    ' (5000,0), end (1000,200) gives axisType 0 and isReversed.
                    deltaX = Math.Abs(endPtX - startPtX)
                    deltaY = Math.Abs(endPtY - startPtY)
                    ' deltaX and deltaY are absolute values, so the swap below leaves them valid.
                    ' The direction test further down reuses them.
                    If deltaX >= deltaY Then
                        axisType = 0
                        If startPtX > endPtX Then isReversed = True
                    Else
                        axisType = 1
                        If startPtY > endPtY Then isReversed = True
                    End If

                    'Solid Index = 1のとき
                    If isReversed AndAlso solidNum = 1 Then
                        ' Only a reversed single-solid beam is flipped. The local ends, the
                        ' polygon ends, the two faces of the solid and the left/right settings all
                        ' swap, so afterwards the beam runs toward increasing X (axisType 0) or Y
                        ' (axisType 1). Example: start (5000,0), end (1000,200) becomes start
                        ' (1000,200), end (5000,0). Reversed multi-solid beams keep their
                        ' orientation.
                        CoordTool.SwapValue(startPtX, endPtX)
                        CoordTool.SwapValue(startPtY, endPtY)
                        CoordTool.SwapValue(startPtZ, endPtZ)

                        CoordTool.SwapValue(poly.SinSx, poly.SinEx)
                        CoordTool.SwapValue(poly.SinSy, poly.SinEy)
                        CoordTool.SwapValue(poly.SinSz, poly.SinEz)
                        ' Points ii and ii+4 are matching corners of the two end faces. Swapping
                        ' each pair exchanges the faces while keeping the corner correspondence
                        ' that later code relies on.
                        For ii As Integer = 1 To 4
                            CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).x, poly.Solids(solidNum).Points(ii + 4).x)
                            CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).y, poly.Solids(solidNum).Points(ii + 4).y)
                            CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).z, poly.Solids(solidNum).Points(ii + 4).z)
                        Next

                        ' Left and right section sizes swap together with the ends, so the left
                        ' section stays with the new start. The centre values (CTEK, CSTP,
                        ' CenterBottomWidth, CenterDeckDepth) need no swap.
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftBottomWidth, FileFormat.GirderGroupSettings.RightBottomWidth)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftDeckDepth, FileFormat.GirderGroupSettings.RightDeckDepth)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftLengthRc, FileFormat.GirderGroupSettings.RightLengthRc)

                        ' Every left/right bar field is exchanged, layer 3 included. For example,
                        ' a left u1futo of 4 and a right u1futo of 2 become 2 and 4.
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.FKEI, FileFormat.GirderGroupSettings.RTEK.FKEI)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.HKEI, FileFormat.GirderGroupSettings.RTEK.HKEI)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u1futo, FileFormat.GirderGroupSettings.RTEK.u1futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u1hoso, FileFormat.GirderGroupSettings.RTEK.u1hoso)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u2futo, FileFormat.GirderGroupSettings.RTEK.u2futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u2hoso, FileFormat.GirderGroupSettings.RTEK.u2hoso)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u3futo, FileFormat.GirderGroupSettings.RTEK.u3futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u3hoso, FileFormat.GirderGroupSettings.RTEK.u3hoso)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d1futo, FileFormat.GirderGroupSettings.RTEK.d1futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d1hoso, FileFormat.GirderGroupSettings.RTEK.d1hoso)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d2futo, FileFormat.GirderGroupSettings.RTEK.d2futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d2hoso, FileFormat.GirderGroupSettings.RTEK.d2hoso)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d3futo, FileFormat.GirderGroupSettings.RTEK.d3futo)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d3hoso, FileFormat.GirderGroupSettings.RTEK.d3hoso)

                        ' The stirrup mark, count, type and pitch of the two end sections follow
                        ' the swap as well, so the defaults applied below act on the already
                        ' swapped sections.
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.KEI, FileFormat.GirderGroupSettings.RightStiffener.KEI)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.NUM, FileFormat.GirderGroupSettings.RightStiffener.NUM)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.TYPS, FileFormat.GirderGroupSettings.RightStiffener.TYPS)
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.PIT, FileFormat.GirderGroupSettings.RightStiffener.PIT)

                        ' The two cutoff values also follow the ends.
                        CoordTool.SwapValue(FileFormat.GirderGroupSettings.SCUTOFF, FileFormat.GirderGroupSettings.ECUTOFF)
                    End If

                    isValid = True
                    ' The beam is rejected only when none of the six groups (center, left and
                    ' right, each main and sub) has a mark and a positive layer 1-2 count. Layer 3
                    ' counts play no part in this test.
                    If Not (FileFormat.GirderGroupSettings.CTEK.FKEI <> "" And
                     FileFormat.GirderGroupSettings.CTEK.u1futo + FileFormat.GirderGroupSettings.CTEK.u2futo +
                     FileFormat.GirderGroupSettings.CTEK.d1futo + FileFormat.GirderGroupSettings.CTEK.d2futo > 0) Then
                        ' Each nested test runs only when the test above it failed, so the first
                        ' group that passes ends the chain. Example: CTEK.FKEI "D22" with u1futo 3
                        ' passes at once, and the other five groups are never examined.
                        If Not (FileFormat.GirderGroupSettings.CTEK.HKEI <> "" And
                                     FileFormat.GirderGroupSettings.CTEK.u1hoso + FileFormat.GirderGroupSettings.CTEK.u2hoso +
                                     FileFormat.GirderGroupSettings.CTEK.d1hoso + FileFormat.GirderGroupSettings.CTEK.d2hoso > 0) Then
                            If Not (FileFormat.GirderGroupSettings.LTEK.FKEI <> "" And
                                     FileFormat.GirderGroupSettings.LTEK.u1futo + FileFormat.GirderGroupSettings.LTEK.u2futo +
                                     FileFormat.GirderGroupSettings.LTEK.d1futo + FileFormat.GirderGroupSettings.LTEK.d2futo > 0) Then
                                If Not (FileFormat.GirderGroupSettings.LTEK.HKEI <> "" And
                                             FileFormat.GirderGroupSettings.LTEK.u1hoso + FileFormat.GirderGroupSettings.LTEK.u2hoso +
                                             FileFormat.GirderGroupSettings.LTEK.d1hoso + FileFormat.GirderGroupSettings.LTEK.d2hoso > 0) Then
                                    If Not (FileFormat.GirderGroupSettings.RTEK.FKEI <> "" And
                                     FileFormat.GirderGroupSettings.RTEK.u1futo + FileFormat.GirderGroupSettings.RTEK.u2futo +
                                     FileFormat.GirderGroupSettings.RTEK.d1futo + FileFormat.GirderGroupSettings.RTEK.d2futo > 0) Then
                                        If Not (FileFormat.GirderGroupSettings.RTEK.HKEI <> "" And
                                                FileFormat.GirderGroupSettings.RTEK.u1hoso + FileFormat.GirderGroupSettings.RTEK.u2hoso +
                                                FileFormat.GirderGroupSettings.RTEK.d1hoso + FileFormat.GirderGroupSettings.RTEK.d2hoso > 0) Then
                                            ' This rejection happens after the reverse swap. The
                                            ' point and face swaps are still undone at the end of
                                            ' the method, even though nothing is built.
                                            isValid = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Any other line type ends here: SourceDetail stays Nothing, Counter is unchanged and
            ' the method still returns True.
            isValid = False
        End If

        If isValid Then
            ' Counter is shared across calls. It numbers the built beams and is the column this
            ' beam uses in FirstIndices, SecondIndices and Polygons.
            Counter = Counter + 1

            ' ReDim Preserve may change only the last dimension, which is why Counter is the
            ' second index. Slot 1 is the start end and slot 2 the end end; zero means no
            ' connecting member was found.
            ReDim Preserve FirstIndices(2, Counter)
            ReDim Preserve SecondIndices(2, Counter)
            ReDim Preserve Polygons(2, Counter)
            ' The new column is zeroed explicitly, because zero in FirstIndices is what the
            ' connection loop tests as "nothing stored yet".
            FirstIndices(1, Counter) = 0
            SecondIndices(1, Counter) = 0
            FirstIndices(2, Counter) = 0
            SecondIndices(2, Counter) = 0

            ' For these two station files, the thousands digit of each solid's flag is replaced
            ' with the direction. Direction 1 means the start is on the larger coordinate or the
            ' beam was reversed.
            If staFile = "CFBSTA" OrElse staFile = "CBBSTA" Then
                ' Select Case True takes the first case whose expression is True. A beam that is
                ' flat in both plan directions, a point in plan, therefore falls into the first
                ' case and is decided by X.
                Select Case True
                    Case deltaY <= 0.00001
                        ' After the reverse swap, startPtX is no longer the larger value, so
                        ' isReversed is what keeps direction 1. Example: original start X 5000 and
                        ' end X 1000 are swapped to 1000 and 5000, and the direction is still 1.
                        If startPtX > endPtX Or isReversed Then
                            direction = 1
                        Else
                            direction = 2
                        End If
                    Case deltaX <= 0.00001
                        If startPtY > endPtY Or isReversed Then
                            direction = 1
                        Else
                            direction = 2
                        End If
                    ' A beam running in both X and Y is decided by X alone, the same as a beam
                    ' running purely along X.
                    Case Else
                        If startPtX > endPtX Or isReversed Then
                            direction = 1
                        Else
                            direction = 2
                        End If
                End Select
                ' Every solid from 1 to solidNum is rewritten in poly itself. The detailing loop
                ' below decodes this new direction digit.
                For solidIndex As Integer = 1 To solidNum
                    ' Only the hundreds, tens and units digits survive the rebuild. For example,
                    ' 11322 with direction 2 becomes 2322.
                    pointFlag = CInt(poly.Solids(solidIndex).PointFlag)
                    ' The flag packs direction*1000 + part*100 + part count*10 + position.
                    ' Example: 1322 rewritten with direction 2 becomes 2322.
                    partIndex = (pointFlag Mod 1000) \ 100
                    partCount = (pointFlag Mod 100) \ 10
                    position = pointFlag Mod 10
                    poly.Solids(solidIndex).PointFlag = direction * 1000 + partIndex * 100 + partCount * 10 + position
                Next
            End If

            ' Stirrup defaults: a pitch without a numeric diameter gets D13, and a zero count
            ' becomes 2. A mark without a pitch gets pitch 200 and count 2. With neither mark nor
            ' pitch, the values stay empty and no hoop is built for that section.
            If FileFormat.GirderGroupSettings.LeftStiffener.PIT > 0 Then
                ' barDia is cleared and then filled by SplitNumericSuffix from the mark with its
                ' spaces removed. Only barDia is checked here; tekMark is not used in this step.
                barDia = ""
                tekMark = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LeftStiffener.KEI), barDia)
                ' Val returns 0 for text with no leading digits. A mark with no numeric diameter
                ' is therefore replaced by D13. Example: PIT 150, KEI "D", NUM 0 becomes D13, NUM
                ' 2, PIT 150.
                If Val(barDia) = 0 Then FileFormat.GirderGroupSettings.LeftStiffener.KEI = "D13"
                If FileFormat.GirderGroupSettings.LeftStiffener.NUM = 0 Then FileFormat.GirderGroupSettings.LeftStiffener.NUM = 2
            ElseIf SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LeftStiffener.KEI) <> "" Then
                ' Example: KEI "D10", PIT 0, NUM 0 becomes D10 with pitch 200 and count 2.
                If FileFormat.GirderGroupSettings.LeftStiffener.PIT = 0 Then FileFormat.GirderGroupSettings.LeftStiffener.PIT = 200
                If FileFormat.GirderGroupSettings.LeftStiffener.NUM = 0 Then FileFormat.GirderGroupSettings.LeftStiffener.NUM = 2
            End If

            ' The centre stirrup, CSTP, gets the same defaults as the left one.
            If FileFormat.GirderGroupSettings.CSTP.PIT > 0 Then
                barDia = ""
                tekMark = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.KEI), barDia)
                If Val(barDia) = 0 Then FileFormat.GirderGroupSettings.CSTP.KEI = "D13"
                If FileFormat.GirderGroupSettings.CSTP.NUM = 0 Then FileFormat.GirderGroupSettings.CSTP.NUM = 2
            ElseIf SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.KEI) <> "" Then
                If FileFormat.GirderGroupSettings.CSTP.PIT = 0 Then FileFormat.GirderGroupSettings.CSTP.PIT = 200
                If FileFormat.GirderGroupSettings.CSTP.NUM = 0 Then FileFormat.GirderGroupSettings.CSTP.NUM = 2
            End If

            ' The right stirrup gets the same defaults. Because the reverse swap ran first, these
            ' defaults act on the section that now lies at the end.
            If FileFormat.GirderGroupSettings.RightStiffener.PIT > 0 Then
                barDia = ""
                tekMark = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RightStiffener.KEI), barDia)
                If Val(barDia) = 0 Then FileFormat.GirderGroupSettings.RightStiffener.KEI = "D13"
                If FileFormat.GirderGroupSettings.RightStiffener.NUM = 0 Then FileFormat.GirderGroupSettings.RightStiffener.NUM = 2
            ElseIf SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RightStiffener.KEI) <> "" Then
                If FileFormat.GirderGroupSettings.RightStiffener.PIT = 0 Then FileFormat.GirderGroupSettings.RightStiffener.PIT = 200
                If FileFormat.GirderGroupSettings.RightStiffener.NUM = 0 Then FileFormat.GirderGroupSettings.RightStiffener.NUM = 2
            End If

            ' Mid(...,2) drops the first character; for example, "D10" gives 10. A positive layer
            ' count with no diameter gets D13.
            If FileFormat.GirderGroupSettings.HARD > 0 And Val(Mid(FileFormat.GirderGroupSettings.HARK, 2)) = 0 Then FileFormat.GirderGroupSettings.HARK = "D13"

            If Math.Abs(endPtX - startPtX) < 0.00001 And Math.Abs(endPtY - startPtY) < 0.00001 And Math.Abs(endPtZ - startPtZ) < 0.00001 Then
                startPtX = startPtX - 0.01 : endPtX = endPtX + 0.01
                startPtY = startPtY - 0.01 : endPtY = endPtY + 0.01
            End If

            ' The axis runs between the farthest face midpoints, lowered by half the center depth;
            ' for example, CDD 600 lowers it by 300.
            FindFarthestMidpoints(poly, midStartX, midStartY, midStartZ, midEndX, midEndY, midEndZ)
            startPtX = midStartX : startPtY = midStartY : startPtZ = midStartZ - FileFormat.GirderGroupSettings.CenterDeckDepth / 2
            endPtX = midEndX : endPtY = midEndY : endPtZ = midEndZ - FileFormat.GirderGroupSettings.CenterDeckDepth / 2

            crossFlag = 0
            ' searchWidth is the member size plus a 300 margin, never below 300. For 2302 the
            ' larger of Buzai1 and Buzai2 is used; for example, 400 and 600 give 900.
            For connIndex As Integer = 1 To UBound(poly.Connect)
                ' Each connection refers to another polygon through ConnectHaiRec, used as an
                ' index into JobData.PolygonArray. That polygon's line type, solid count and Buzai
                ' sizes are read from there.
                Dim connRec As Integer = poly.Connect(connIndex).ConnectHaiRec
                connLineId = JobData.PolygonArray(connRec).LineID
                connSolidNum = JobData.PolygonArray(connRec).SolidNum
                connBuzai1 = JobData.PolygonArray(connRec).Buzai1
                connBuzai2 = JobData.PolygonArray(connRec).Buzai2
                ' notTarget stays True for every line type the Select below does not list, and
                ' such connections are skipped entirely.
                notTarget = True
                searchWidth = 0

                Select Case connLineId
                    Case 2302
                        notTarget = False
                        searchWidth = connBuzai1
                        If searchWidth < connBuzai2 Then searchWidth = connBuzai2
                    ' 2402 and 2502 use Buzai1 alone, even when Buzai2 is larger. For example,
                    ' Buzai1 400 gives a search width of 700.
                    Case 2402
                        notTarget = False
                        searchWidth = connBuzai1
                    Case 2502
                        notTarget = False
                        searchWidth = connBuzai1
                End Select
                If notTarget = False Then
                    searchWidth = searchWidth + 300
                    If searchWidth < 300 Then searchWidth = 300
                    ' Each solid of the connecting polygon is tested separately. One connecting
                    ' polygon can therefore supply the hit for both beam ends when different
                    ' solids cross near each end.
                    For connSolid As Integer = 1 To connSolidNum
                        ' A solid for which ComputeBeamPlanes returns False is skipped. Only the
                        ' True case prepares hitData for the two crossing tests.
                        If ComputeBeamPlanes(connRec, connSolid, hitData) = True Then
                            ' The crossing tests get copies of the current axis ends, and
                            ' crossFlag restarts at zero for each connecting solid. The axis
                            ' itself is not changed inside this loop.
                            segSX = startPtX
                            segSY = startPtY
                            segSZ = startPtZ
                            segEX = endPtX
                            segEY = endPtY
                            segEZ = endPtZ
                            crossFlag = 0

                            ' Tests the segment forwards and then backwards against the member's
                            ' two planes. Bit value 1 marks a forward hit and 2 a backward hit. A
                            ' pair of crossings closer than 0.00001 counts as no hit.
                            If CheckSegmentCrossing(segSX, segSY, segSZ, segEX, segEY, segEZ, connRec, connSolid, hitData, plane1A, plane1B, plane1C, plane1D, plane2A, plane2B, plane2C, plane2D, searchWidth + 0.00001) = True Then
                                ' Both planes are intersected with the axis through startPt and
                                ' endPt, not with the segment copies. Two crossings that lie apart
                                ' are recorded as the forward hit.
                                CoordTool.CalcCrossLinePlane(startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ, plane1A, plane1B, plane1C, plane1D, cross1X, cross1Y, cross1Z)
                                CoordTool.CalcCrossLinePlane(startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ, plane2A, plane2B, plane2C, plane2D, cross2X, cross2Y, cross2Z)
                                If CoordTool.PointPointDist3D(cross1X, cross1Y, cross1Z, cross2X, cross2Y, cross2Z) > 0.00001 Then
                                    crossFlag = crossFlag + 1
                                    hitSX = cross1X
                                    hitSY = cross1Y
                                    hitSZ = cross1Z
                                    hitEX = cross2X
                                    hitEY = cross2Y
                                    hitEZ = cross2Z
                                End If
                            End If

                            ' The backward test passes the segment ends in reverse order. Its
                            ' crossings are still computed on the forward axis, so cross3 and
                            ' cross4 lie on the same line as cross1 and cross2.
                            If CheckSegmentCrossing(segEX, segEY, segEZ, segSX, segSY, segSZ, connRec, connSolid, hitData, plane1A, plane1B, plane1C, plane1D, plane2A, plane2B, plane2C, plane2D, searchWidth + 0.00001) = True Then
                                CoordTool.CalcCrossLinePlane(startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ, plane1A, plane1B, plane1C, plane1D, cross3X, cross3Y, cross3Z)
                                CoordTool.CalcCrossLinePlane(startPtX, startPtY, startPtZ, endPtX, endPtY, endPtZ, plane2A, plane2B, plane2C, plane2D, cross4X, cross4Y, cross4Z)
                                If CoordTool.PointPointDist3D(cross3X, cross3Y, cross3Z, cross4X, cross4Y, cross4Z) > 0.00001 Then
                                    crossFlag = crossFlag + 2
                                    hitSX = cross3X
                                    hitSY = cross3Y
                                    hitSZ = cross3Z
                                    hitEX = cross4X
                                    hitEY = cross4Y
                                    hitEZ = cross4Z
                                End If
                            End If

                            ' Both test directions hit. The pair kept is the one whose first
                            ' crossing lies farther from the opposite beam end; ties keep the
                            ' forward pair. Any nonzero crossFlag after this only means "hit",
                            ' because it is recomputed below.
                            If crossFlag = 3 Then
                                ' Example on an axis from 0 to 8000: cross1 at 200 gives distStart
                                ' 7800, and cross3 at 7900 gives distEnd 7900. The backward pair
                                ' wins and crossFlag becomes 5.
                                Dim distStart As Double = CoordTool.PointPointDist3D(cross1X, cross1Y, cross1Z, endPtX, endPtY, endPtZ)
                                distEnd = CoordTool.PointPointDist3D(cross3X, cross3Y, cross3Z, startPtX, startPtY, startPtZ)
                                If distStart >= distEnd Then
                                    crossFlag = 1
                                    hitSX = cross1X
                                    hitSY = cross1Y
                                    hitSZ = cross1Z
                                    hitEX = cross2X
                                    hitEY = cross2Y
                                    hitEZ = cross2Z
                                Else
                                    crossFlag = crossFlag + 2
                                    hitSX = cross3X
                                    hitSY = cross3Y
                                    hitSZ = cross3Z
                                    hitEX = cross4X
                                    hitEY = cross4Y
                                    hitEZ = cross4Z
                                End If
                            End If

                            ' Decides which beam end the crossing belongs to: slot 1 if hitS is no
                            ' farther from the start than from the end, otherwise slot 2. In both
                            ' cases the point written below is hitS, the crossing with the first
                            ' plane.
                            If crossFlag > 0 Then
                                crossFlag = 0
                                ' Closeness is measured from the axis ends fixed before the loop.
                                ' Example on a beam from 0 to 8000: hitS at 7700 is 7700 from the
                                ' start and 300 from the end, so it goes to slot 2.
                                If CoordTool.PointPointDist3D(hitSX, hitSY, hitSZ, startPtX, startPtY, startPtZ) <= CoordTool.PointPointDist3D(hitSX, hitSY, hitSZ, endPtX, endPtY, endPtZ) Then
                                    crossFlag = 1
                                    nearSX = hitSX
                                    nearSY = hitSY
                                    nearSZ = hitSZ
                                    nearEX = hitEX
                                    nearEY = hitEY
                                    nearEZ = hitEZ
                                Else
                                    crossFlag = 2
                                    ' For slot 2 the pair is stored reversed, so nearE holds hitS,
                                    ' and that is the point written for the end.
                                    nearSX = hitEX
                                    nearSY = hitEY
                                    nearSZ = hitEZ
                                    nearEX = hitSX
                                    nearEY = hitSY
                                    nearEZ = hitSZ
                                End If
                            End If

                            ' Each end keeps only one connecting member. The first hit is stored;
                            ' a later hit replaces it only if it is strictly closer to that beam
                            ' end. Zero in FirstIndices means nothing has been stored for that end
                            ' yet.
                            If crossFlag > 0 Then
                                ' The first hit for an end is stored without comparison: the
                                ' connecting polygon record, its solid number and the crossing
                                ' point.
                                If FirstIndices(crossFlag, Counter) = 0 Then
                                    FirstIndices(crossFlag, Counter) = connRec
                                    SecondIndices(crossFlag, Counter) = connSolid
                                    If crossFlag = 1 Then
                                        hitPoint.X = nearSX
                                        hitPoint.Y = nearSY
                                        hitPoint.Z = nearSZ
                                    Else
                                        hitPoint.X = nearEX
                                        hitPoint.Y = nearEY
                                        hitPoint.Z = nearEZ
                                    End If
                                    Polygons(crossFlag, Counter).X = hitPoint.X
                                    Polygons(crossFlag, Counter).Y = hitPoint.Y
                                    Polygons(crossFlag, Counter).Z = hitPoint.Z
                                ElseIf crossFlag = 1 Then
                                    prevSX = Polygons(crossFlag, Counter).X
                                    prevSY = Polygons(crossFlag, Counter).Y
                                    prevSZ = Polygons(crossFlag, Counter).Z
                                    hitPoint.X = prevSX
                                    hitPoint.Y = prevSY
                                    hitPoint.Z = prevSZ
                                    ' The new crossing replaces the stored one only if it is
                                    ' strictly closer to the fixed axis start. Example: stored
                                    ' point 300 from the start; a new hit at 250 replaces it,
                                    ' while a new hit at 300 keeps the old one.
                                    If CoordTool.PointPointDist3D(nearSX, nearSY, nearSZ, startPtX, startPtY, startPtZ) < CoordTool.PointPointDist3D(prevSX, prevSY, prevSZ, startPtX, startPtY, startPtZ) Then
                                        FirstIndices(crossFlag, Counter) = connRec
                                        SecondIndices(crossFlag, Counter) = connSolid
                                        hitPoint.X = nearSX
                                        hitPoint.Y = nearSY
                                        hitPoint.Z = nearSZ
                                        Polygons(crossFlag, Counter).X = hitPoint.X
                                        Polygons(crossFlag, Counter).Y = hitPoint.Y
                                        Polygons(crossFlag, Counter).Z = hitPoint.Z
                                    End If
                                ElseIf crossFlag = 2 Then
                                    prevEX = Polygons(crossFlag, Counter).X
                                    prevEY = Polygons(crossFlag, Counter).Y
                                    prevEZ = Polygons(crossFlag, Counter).Z
                                    hitPoint.X = prevEX
                                    hitPoint.Y = prevEY
                                    hitPoint.Z = prevEZ
                                    ' The end slot applies the same rule, measured from the fixed
                                    ' axis end.
                                    If CoordTool.PointPointDist3D(nearEX, nearEY, nearEZ, endPtX, endPtY, endPtZ) < CoordTool.PointPointDist3D(prevEX, prevEY, prevEZ, endPtX, endPtY, endPtZ) Then
                                        FirstIndices(crossFlag, Counter) = connRec
                                        SecondIndices(crossFlag, Counter) = connSolid
                                        hitPoint.X = nearEX
                                        hitPoint.Y = nearEY
                                        hitPoint.Z = nearEZ
                                        Polygons(crossFlag, Counter).X = hitPoint.X
                                        Polygons(crossFlag, Counter).Y = hitPoint.Y
                                        Polygons(crossFlag, Counter).Z = hitPoint.Z
                                    End If
                                End If
                                ' The beam end moves to the connecting member's face. CDD/2 is
                                ' added back so midStart/midEnd stay on the same level basis as
                                ' FindFarthestMidpoints. startPt/endPt are not refreshed until
                                ' after the loop, so every connection is tested against the axis
                                ' set by FindFarthestMidpoints.
                                If crossFlag = 1 Then
                                    ' hitPoint is either the new crossing or the point already
                                    ' stored for slot 1, so midStart always matches Polygons(1,
                                    ' Counter) once a start hit exists.
                                    midStartX = hitPoint.X
                                    midStartY = hitPoint.Y
                                    midStartZ = hitPoint.Z + FileFormat.GirderGroupSettings.CenterDeckDepth / 2
                                Else
                                    ' The same holds for slot 2: midEnd always matches Polygons(2,
                                    ' Counter). Without an end hit, midEnd keeps the value from
                                    ' FindFarthestMidpoints.
                                    midEndX = hitPoint.X
                                    midEndY = hitPoint.Y
                                    midEndZ = hitPoint.Z + FileFormat.GirderGroupSettings.CenterDeckDepth / 2
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' The axis ends are refreshed once, after all connections, with the same CDD/2
            ' lowering used above.
            startPtX = midStartX : startPtY = midStartY : startPtZ = midStartZ - FileFormat.GirderGroupSettings.CenterDeckDepth / 2
            endPtX = midEndX : endPtY = midEndY : endPtZ = midEndZ - FileFormat.GirderGroupSettings.CenterDeckDepth / 2

            ' Row 3 is the beam axis, pointing from end to start. Row 1 is the up vector
            ' (0,0,1000) crossed with it, so it is horizontal. Row 2 is row 3 × row 1. Example: an
            ' axis of (-5000,0,0) gives rows 1..3 of (0,-1,0), (0,0,1) and (-1,0,0) after
            ' normalising, so local Y points up.
            axisMatrix = New Double(4, 4) {}
            ' Row 3 starts as the unnormalised vector from end to start. Its length is removed in
            ' the normalising loop below.
            axisMatrix(3, 1) = startPtX - endPtX
            axisMatrix(3, 2) = startPtY - endPtY
            axisMatrix(3, 3) = startPtZ - endPtZ
            refX = 0
            refY = 0
            refZ = 1000
            ' Row 1 is the cross product of the reference (refX, refY, refZ) with row 3. The
            ' reference length of 1000 only scales the row before normalising.
            axisMatrix(1, 1) = (refY * axisMatrix(3, 3)) - (refZ * axisMatrix(3, 2))
            axisMatrix(1, 2) = (refZ * axisMatrix(3, 1)) - (refX * axisMatrix(3, 3))
            axisMatrix(1, 3) = (refX * axisMatrix(3, 2)) - (refY * axisMatrix(3, 1))

            ' Row 2 is row 3 × row 1. This makes the three rows mutually perpendicular and
            ' right-handed, with row 1 × row 2 giving row 3.
            axisMatrix(2, 1) = (axisMatrix(3, 2) * axisMatrix(1, 3)) - (axisMatrix(3, 3) * axisMatrix(1, 2))
            axisMatrix(2, 2) = (axisMatrix(3, 3) * axisMatrix(1, 1)) - (axisMatrix(3, 1) * axisMatrix(1, 3))
            axisMatrix(2, 3) = (axisMatrix(3, 1) * axisMatrix(1, 2)) - (axisMatrix(3, 2) * axisMatrix(1, 1))

            ' The axis must not be vertical. A vertical axis makes row 1 zero, and dividing by a
            ' zero length gives NaN in every later coordinate.
            For ii As Integer = 1 To 3
                ' Each row is divided by its own length, so all three become unit vectors.
                Dim vecLength As Double = Math.Sqrt((axisMatrix(ii, 1) * axisMatrix(ii, 1)) + (axisMatrix(ii, 2) * axisMatrix(ii, 2)) + (axisMatrix(ii, 3) * axisMatrix(ii, 3)))
                axisMatrix(ii, 1) = axisMatrix(ii, 1) / vecLength
                axisMatrix(ii, 2) = axisMatrix(ii, 2) / vecLength
                axisMatrix(ii, 3) = axisMatrix(ii, 3) / vecLength
            Next
            ' The fourth column holds the negated projection of the start point, which puts the
            ' start point at the local origin. Points toward the end therefore get negative local
            ' Z.
            axisMatrix(1, 4) = -((startPtX * axisMatrix(1, 1)) + (startPtY * axisMatrix(1, 2)) + (startPtZ * axisMatrix(1, 3)))
            ' Example with the rows from the comment above and start (1000,0,500): column 4
            ' becomes 0, -500 and 1000, which maps the start to (0,0,0). A point at (5000,0,500)
            ' then gets local Z -4000.
            axisMatrix(2, 4) = -((startPtX * axisMatrix(2, 1)) + (startPtY * axisMatrix(2, 2)) + (startPtZ * axisMatrix(2, 3)))
            axisMatrix(3, 4) = -((startPtX * axisMatrix(3, 1)) + (startPtY * axisMatrix(3, 2)) + (startPtZ * axisMatrix(3, 3)))
            inverseMatrix = New Double(4, 4) {}
            ' The inverse brings local points back to world coordinates. The chosen span ends are
            ' converted back through it below.
            CoordTool.InverseMatrix(axisMatrix, inverseMatrix)

            ' SourceDetail is created only for a built beam; until this point it stays Nothing.
            SourceDetail = New FileFormat.Detail3DArrayxStructure() With {.BzType = 3}
            SourceDetail.Fugo = fgoName
            SourceDetail.HaiRec = haiRec
            ' StartX..EndZ take the integer node coordinates, while StPos/EdPos take the adjusted
            ' axis. The two sets can differ by face offsets, the half-depth lowering and trimming
            ' at connecting members.
            SourceDetail.StartX = startX
            SourceDetail.StartY = startY
            SourceDetail.STZ = startZ
            SourceDetail.EndX = endX
            SourceDetail.EndY = endY
            SourceDetail.EndZ = endZ
            SourceDetail.StPos.X = startPtX
            SourceDetail.StPos.Y = startPtY
            SourceDetail.StPos.Z = startPtZ
            SourceDetail.EdPos.X = endPtX
            SourceDetail.EdPos.Y = endPtY
            SourceDetail.EdPos.Z = endPtZ
            ' XVec and YVec are rows 1 and 2 of the frame. The axis direction, row 3, is not
            ' stored but follows from StPos and EdPos.
            SourceDetail.XVec.X = axisMatrix(1, 1)
            SourceDetail.XVec.Y = axisMatrix(1, 2)
            SourceDetail.XVec.Z = axisMatrix(1, 3)
            SourceDetail.YVec.X = axisMatrix(2, 1)
            SourceDetail.YVec.Y = axisMatrix(2, 2)
            SourceDetail.YVec.Z = axisMatrix(2, 3)

            SourceDetail.StationName1 = ""
            ' StationName1-3 are comma-joined records for the left, center and right sections. NUM
            ' and TYPS are joined with no comma between them; for example, 2 and "S" give "2S".
            ' The center record puts 0 where the left and right records carry LLLRC/RLLRC.
            SourceDetail.StationName1 = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.Fugo) & "," & FileFormat.GirderGroupSettings.TypeRC & "," & Format(FileFormat.GirderGroupSettings.LeftBottomWidth, "") & "," & Format(FileFormat.GirderGroupSettings.LeftDeckDepth, "") & "," & Format(FileFormat.GirderGroupSettings.LeftLengthRc, "")
            ' Field order of each record: mark, TypeRC, width, depth, length, FKEI, HKEI, then the
            ' u1, u2, d1 and d2 count pairs, the stirrup KEI, NUM with TYPS, PIT, HARD, HARK, and
            ' last the u3 and d3 pairs. Layer 3 comes after HARK, so readers must not expect the
            ' layers to be contiguous.
            SourceDetail.StationName1 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LTEK.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LTEK.HKEI)
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.u1futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.u1hoso, "")
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.u2futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.u2hoso, "")
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.d1futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.d1hoso, "")
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.d2futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.d2hoso, "")
            ' Written after the defaults were applied, so a section given only a pitch shows D13
            ' and 2 here. Example: KEI "D10", NUM 2, TYPS "S", PIT 200 appends ",D10,2S,200".
            SourceDetail.StationName1 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LeftStiffener.KEI) & "," & Format(FileFormat.GirderGroupSettings.LeftStiffener.NUM, "") & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LeftStiffener.TYPS) & "," & Format(FileFormat.GirderGroupSettings.LeftStiffener.PIT, "")
            ' HARD and HARK are the same in all three records, because the settings hold only one
            ' value of each.
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.HARD, "") & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.HARK)
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.u3futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.u3hoso, "")
            SourceDetail.StationName1 &= "," & Format(FileFormat.GirderGroupSettings.LTEK.d3futo, "") & "," & Format(FileFormat.GirderGroupSettings.LTEK.d3hoso, "")

            SourceDetail.StationName2 = ""
            ' The centre depth written here is the same CenterDeckDepth that lowered the axis ends
            ' by half.
            SourceDetail.StationName2 = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.Fugo) & "," & FileFormat.GirderGroupSettings.TypeRC & "," & Format(FileFormat.GirderGroupSettings.CenterBottomWidth, "") & "," & Format(FileFormat.GirderGroupSettings.CenterDeckDepth, "") & ",0"
            SourceDetail.StationName2 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CTEK.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CTEK.HKEI)
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.u1futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.u1hoso, "")
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.u2futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.u2hoso, "")
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.d1futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.d1hoso, "")
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.d2futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.d2hoso, "")
            SourceDetail.StationName2 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.KEI) & "," & Format(FileFormat.GirderGroupSettings.CSTP.NUM, "") & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.TYPS) & "," & Format(FileFormat.GirderGroupSettings.CSTP.PIT, "")
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.HARD, "") & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.HARK)
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.u3futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.u3hoso, "")
            SourceDetail.StationName2 &= "," & Format(FileFormat.GirderGroupSettings.CTEK.d3futo, "") & "," & Format(FileFormat.GirderGroupSettings.CTEK.d3hoso, "")

            SourceDetail.StationName3 = ""
            ' After a reverse swap, this record carries the section that was originally on the
            ' left.
            SourceDetail.StationName3 = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.Fugo) & "," & FileFormat.GirderGroupSettings.TypeRC & "," & Format(FileFormat.GirderGroupSettings.RightBottomWidth, "") & "," & Format(FileFormat.GirderGroupSettings.RightDeckDepth, "") & "," & Format(FileFormat.GirderGroupSettings.RightLengthRc, "")
            SourceDetail.StationName3 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RTEK.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RTEK.HKEI)
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.u1futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.u1hoso, "")
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.u2futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.u2hoso, "")
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.d1futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.d1hoso, "")
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.d2futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.d2hoso, "")
            SourceDetail.StationName3 &= "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RightStiffener.KEI) & "," & Format(FileFormat.GirderGroupSettings.RightStiffener.NUM, "") & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RightStiffener.TYPS) & "," & Format(FileFormat.GirderGroupSettings.RightStiffener.PIT, "")
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.HARD, "") & "," & SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.HARK)
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.u3futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.u3hoso, "")
            SourceDetail.StationName3 &= "," & Format(FileFormat.GirderGroupSettings.RTEK.d3futo, "") & "," & Format(FileFormat.GirderGroupSettings.RTEK.d3hoso, "")

            SourceDetail.SectionShape = 0
            ' Entries 1-3 are left, center and right; entry 0 is unused.
            SourceDetail.Danm = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm(3) {}
            ' Entries 1 and 3 follow the swapped left and right values, so Danm(1) always
            ' describes the section at the current start.
            SourceDetail.Danm(1) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm() With {.Width = FileFormat.GirderGroupSettings.LeftBottomWidth, .Depth = FileFormat.GirderGroupSettings.LeftDeckDepth}
            SourceDetail.Danm(2) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm() With {.Width = FileFormat.GirderGroupSettings.CenterBottomWidth, .Depth = FileFormat.GirderGroupSettings.CenterDeckDepth}
            SourceDetail.Danm(3) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm() With {.Width = FileFormat.GirderGroupSettings.RightBottomWidth, .Depth = FileFormat.GirderGroupSettings.RightDeckDepth}
            ' CInt rounds to the nearest whole number, with halves going to even. A cover of 40.5
            ' becomes 40 in Margin, while the hoop box and bar box below use the unrounded Kbr
            ' values.
            SourceDetail.Margin.Top = CInt(FileFormat.KobanHatch.Kbr.U)
            SourceDetail.Margin.Btm = CInt(FileFormat.KobanHatch.Kbr.D)
            SourceDetail.Margin.Lft = CInt(FileFormat.KobanHatch.Kbr.L)
            SourceDetail.Margin.Rgt = CInt(FileFormat.KobanHatch.Kbr.R)

            hasSpecial = False
            ' Marks beams that have a 3102 polygon with the same arrangement record; the flag is
            ' passed on to the bar layout.
            If FindPolygonIndex(3102, poly.HaiRec) > 0 Then hasSpecial = True

            ' Only eight-point solids are detailed; all others are skipped.
            For solidIndex As Integer = 1 To poly.SolidNum
                ' A solid with any other point count is skipped entirely. It gets no hoop and no
                ' BuildRebarLayout call, and it needs no restore because it was never split.
                Dim pointNum As Integer = poly.Solids(solidIndex).PointNum
                If pointNum = 8 Then
                    ' The direction comes from the thousands digit. For CFBSTA and CBBSTA it was
                    ' rewritten above; other tables keep their stored digit. A direction other
                    ' than 1 or 2 gets neither the 50 trim nor the pitch offset.
                    pointFlag = CInt(poly.Solids(solidIndex).PointFlag)
                    partCount = (pointFlag Mod 100) \ 10
                    partIndex = (pointFlag Mod 1000) \ 100
                    direction = pointFlag \ 1000

                    ' A single solid is split into three parts for types E, L and O, and is one
                    ' part otherwise. Multi-solid beams take the part count from their flags.
                    If poly.SolidNum = 1 Then
                        ' Example: TypeRC "L" with a single solid gives parts 1 to 3, handled in
                        ' three passes over the same solid.
                        If FileFormat.GirderGroupSettings.TypeRC = "E" Or FileFormat.GirderGroupSettings.TypeRC = "L" Or FileFormat.GirderGroupSettings.TypeRC = "O" Then
                            partCount = 3
                        Else
                            partCount = 1
                        End If
                    End If
                    ' The copy is taken before any part rewrites the solid, and every part reads
                    ' its cut points from this copy.
                    For pointIndex As Integer = 1 To 8
                        originalPoints(pointIndex).X = poly.Solids(solidIndex).Points(pointIndex).x
                        originalPoints(pointIndex).Y = poly.Solids(solidIndex).Points(pointIndex).y
                        originalPoints(pointIndex).Z = poly.Solids(solidIndex).Points(pointIndex).z
                    Next

                    ' Measured on the adjusted axis, after connecting members have moved its ends.
                    beamLength = Math.Sqrt((startPtX - endPtX) ^ 2 + (startPtY - endPtY) ^ 2 + (startPtZ - endPtZ) ^ 2)

                    ' Parts of a single solid are cut at the quarter points. Every cut is measured
                    ' from the original start face (points 1-4) along SinS→SinE. Example, length
                    ' 8000: part 1 covers 0-2000, part 2 covers 2000-6000, part 3 covers
                    ' 6000-8000.
                    For partIndex = 1 To partCount
                        ' Single-solid beams cut their solid for each part. For multi-solid beams,
                        ' each solid is already one part and is left uncut.
                        If poly.SolidNum = 1 Then
                            If partCount = 1 Then
                                ' With one part the whole solid is detailed with the centre
                                ' settings, because position 2 selects CTEK and CSTP.
                                position = 2
                            Else
                                Select Case partIndex
                                    Case 2
                                        position = 2
                                        If partCount <> 1 Then
                                            ' Part 2 moves the start face a quarter of the way
                                            ' along and builds its end face from the original
                                            ' start face moved three quarters. Example, length
                                            ' 8000: start face at 2000, end face at 6000.
                                            moveDist = beamLength / 4
                                            For pointIndex As Integer = 1 To 4
                                                CoordTool.CalcMove3D(originalPoints(pointIndex).X, originalPoints(pointIndex).Y, originalPoints(pointIndex).Z,
                                                                     poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz,
                                                                     moveDist, movedX, movedY, movedZ)
                                                poly.Solids(solidIndex).Points(pointIndex).x = movedX
                                                poly.Solids(solidIndex).Points(pointIndex).y = movedY
                                                poly.Solids(solidIndex).Points(pointIndex).z = movedZ
                                            Next
                                            moveDist = beamLength / 4 * 3
                                            For pointIndex As Integer = 1 To 4
                                                CoordTool.CalcMove3D(originalPoints(pointIndex).X, originalPoints(pointIndex).Y, originalPoints(pointIndex).Z,
                                                                     poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz,
                                                                     moveDist, movedX, movedY, movedZ)
                                                poly.Solids(solidIndex).Points(pointIndex + 4).x = movedX
                                                poly.Solids(solidIndex).Points(pointIndex + 4).y = movedY
                                                poly.Solids(solidIndex).Points(pointIndex + 4).z = movedZ
                                            Next
                                        End If
                                    ' Part 1 keeps the original start face and gets an end face a
                                    ' quarter of the way along, built from the start-face corners.
                                    Case 1
                                        position = 1
                                        moveDist = beamLength / 4
                                        For pointIndex As Integer = 1 To 4
                                            CoordTool.CalcMove3D(originalPoints(pointIndex).X, originalPoints(pointIndex).Y, originalPoints(pointIndex).Z,
                                                                 poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz,
                                                                 moveDist, movedX, movedY, movedZ)
                                            poly.Solids(solidIndex).Points(pointIndex + 4).x = movedX
                                            poly.Solids(solidIndex).Points(pointIndex + 4).y = movedY
                                            poly.Solids(solidIndex).Points(pointIndex + 4).z = movedZ
                                        Next
                                    ' Part 3 gets a start face at three quarters and an end face
                                    ' at the full length, both built from the original start face.
                                    Case 3
                                        position = 3
                                        moveDist = beamLength / 4 * 3
                                        For pointIndex As Integer = 1 To 4
                                            CoordTool.CalcMove3D(originalPoints(pointIndex).X, originalPoints(pointIndex).Y, originalPoints(pointIndex).Z,
                                                                 poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz,
                                                                 moveDist, movedX, movedY, movedZ)
                                            poly.Solids(solidIndex).Points(pointIndex).x = movedX
                                            poly.Solids(solidIndex).Points(pointIndex).y = movedY
                                            poly.Solids(solidIndex).Points(pointIndex).z = movedZ
                                        Next
                                        ' beamLength is the adjusted axis length, so part 3's end
                                        ' face need not match the original end face. Example: an
                                        ' 8200 polygon trimmed to 8000 puts it 8000 from the
                                        ' original start face.
                                        moveDist = beamLength
                                        For pointIndex As Integer = 1 To 4
                                            CoordTool.CalcMove3D(originalPoints(pointIndex).X, originalPoints(pointIndex).Y, originalPoints(pointIndex).Z,
                                                                 poly.SinSx, poly.SinSy, poly.SinSz, poly.SinEx, poly.SinEy, poly.SinEz,
                                                                 moveDist, movedX, movedY, movedZ)
                                            poly.Solids(solidIndex).Points(pointIndex + 4).x = movedX
                                            poly.Solids(solidIndex).Points(pointIndex + 4).y = movedY
                                            poly.Solids(solidIndex).Points(pointIndex + 4).z = movedZ
                                        Next
                                End Select
                            End If
                            ' The flag is rebuilt from the digits. For example, direction 2, part
                            ' 3 of 3 and position 3 give 2333.
                            pointFlag = direction * 1000 + partIndex * 100 + partCount * 10 + position
                        Else
                            ' Each solid of a multi-solid beam handles only the part in its own
                            ' flag's hundreds digit, and its flag is passed on unchanged. Position
                            ' equals the part index, so part 1 is left, 2 is center and 3 is
                            ' right.
                            If partIndex <> (pointFlag Mod 1000) \ 100 Then Continue For
                            position = partIndex
                        End If

                        ' These values are reset for each part, so a section with nothing set
                        ' passes empty marks, zero counts and no stirrup on to BuildRebarLayout.
                        mainBarMark = ""
                        subBarMark = ""
                        ' Slots 1-8 are layers 1 and 2, upper then lower, each as main then sub
                        ' count; slots 9-12 are layer 3 in the same pattern. Slot 0 is unused.
                        barCounts = New Integer(12) {}
                        stirrupDia = ""
                        stirrupNum = 0
                        stirrupType = ""
                        stirrupPitch = 0

                        ' Position selects the section settings: 2 is center, 3 is right, any
                        ' other value is left.
                        If position = 2 Then
                            ' Spaces are removed from the marks, and the diameter is later read as
                            ' Val(Mid(mark, 2)).
                            mainBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CTEK.FKEI)
                            subBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CTEK.HKEI)
                            barCounts(1) = FileFormat.GirderGroupSettings.CTEK.u1futo
                            barCounts(2) = FileFormat.GirderGroupSettings.CTEK.u1hoso
                            barCounts(3) = FileFormat.GirderGroupSettings.CTEK.u2futo
                            barCounts(4) = FileFormat.GirderGroupSettings.CTEK.u2hoso
                            barCounts(5) = FileFormat.GirderGroupSettings.CTEK.d1futo
                            barCounts(6) = FileFormat.GirderGroupSettings.CTEK.d1hoso
                            barCounts(7) = FileFormat.GirderGroupSettings.CTEK.d2futo
                            barCounts(8) = FileFormat.GirderGroupSettings.CTEK.d2hoso
                            barCounts(9) = FileFormat.GirderGroupSettings.CTEK.u3futo
                            barCounts(10) = FileFormat.GirderGroupSettings.CTEK.u3hoso
                            barCounts(11) = FileFormat.GirderGroupSettings.CTEK.d3futo
                            barCounts(12) = FileFormat.GirderGroupSettings.CTEK.d3hoso
                            ' stirrupDia is the stored KEI with its spaces still in place; they
                            ' are removed when it is split at the hoop step.
                            stirrupDia = FileFormat.GirderGroupSettings.CSTP.KEI
                            stirrupNum = FileFormat.GirderGroupSettings.CSTP.NUM
                            stirrupType = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.TYPS)
                            stirrupPitch = FileFormat.GirderGroupSettings.CSTP.PIT
                        ElseIf position = 3 Then
                            mainBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RTEK.FKEI)
                            subBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RTEK.HKEI)
                            barCounts(1) = FileFormat.GirderGroupSettings.RTEK.u1futo
                            barCounts(2) = FileFormat.GirderGroupSettings.RTEK.u1hoso
                            barCounts(3) = FileFormat.GirderGroupSettings.RTEK.u2futo
                            barCounts(4) = FileFormat.GirderGroupSettings.RTEK.u2hoso
                            barCounts(5) = FileFormat.GirderGroupSettings.RTEK.d1futo
                            barCounts(6) = FileFormat.GirderGroupSettings.RTEK.d1hoso
                            barCounts(7) = FileFormat.GirderGroupSettings.RTEK.d2futo
                            barCounts(8) = FileFormat.GirderGroupSettings.RTEK.d2hoso
                            barCounts(9) = FileFormat.GirderGroupSettings.RTEK.u3futo
                            barCounts(10) = FileFormat.GirderGroupSettings.RTEK.u3hoso
                            barCounts(11) = FileFormat.GirderGroupSettings.RTEK.d3futo
                            barCounts(12) = FileFormat.GirderGroupSettings.RTEK.d3hoso
                            stirrupDia = FileFormat.GirderGroupSettings.RightStiffener.KEI
                            stirrupNum = FileFormat.GirderGroupSettings.RightStiffener.NUM
                            stirrupType = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RightStiffener.TYPS)
                            stirrupPitch = FileFormat.GirderGroupSettings.RightStiffener.PIT
                        Else
                            ' This branch also serves position 1 and any position that is neither
                            ' 2 nor 3.
                            mainBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LTEK.FKEI)
                            subBarMark = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LTEK.HKEI)
                            barCounts(1) = FileFormat.GirderGroupSettings.LTEK.u1futo
                            barCounts(2) = FileFormat.GirderGroupSettings.LTEK.u1hoso
                            barCounts(3) = FileFormat.GirderGroupSettings.LTEK.u2futo
                            barCounts(4) = FileFormat.GirderGroupSettings.LTEK.u2hoso
                            barCounts(5) = FileFormat.GirderGroupSettings.LTEK.d1futo
                            barCounts(6) = FileFormat.GirderGroupSettings.LTEK.d1hoso
                            barCounts(7) = FileFormat.GirderGroupSettings.LTEK.d2futo
                            barCounts(8) = FileFormat.GirderGroupSettings.LTEK.d2hoso
                            barCounts(9) = FileFormat.GirderGroupSettings.LTEK.u3futo
                            barCounts(10) = FileFormat.GirderGroupSettings.LTEK.u3hoso
                            barCounts(11) = FileFormat.GirderGroupSettings.LTEK.d3futo
                            barCounts(12) = FileFormat.GirderGroupSettings.LTEK.d3hoso
                            stirrupDia = FileFormat.GirderGroupSettings.LeftStiffener.KEI
                            stirrupNum = FileFormat.GirderGroupSettings.LeftStiffener.NUM
                            stirrupType = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LeftStiffener.TYPS)
                            stirrupPitch = FileFormat.GirderGroupSettings.LeftStiffener.PIT
                        End If

                        ' Each slot holds the largest count among the three sections, so every
                        ' part sees the same maximum layout.
                        maxBarCounts = New Integer(12) {}
                        ' Example: u1futo left 3, centre 2 and right 4 gives maxBarCounts(1) = 4
                        ' for every part.
                        maxBarCounts(1) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u1futo, FileFormat.GirderGroupSettings.CTEK.u1futo), FileFormat.GirderGroupSettings.LTEK.u1futo)
                        maxBarCounts(2) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u1hoso, FileFormat.GirderGroupSettings.CTEK.u1hoso), FileFormat.GirderGroupSettings.LTEK.u1hoso)
                        maxBarCounts(3) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u2futo, FileFormat.GirderGroupSettings.CTEK.u2futo), FileFormat.GirderGroupSettings.LTEK.u2futo)
                        maxBarCounts(4) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u2hoso, FileFormat.GirderGroupSettings.CTEK.u2hoso), FileFormat.GirderGroupSettings.LTEK.u2hoso)
                        maxBarCounts(5) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d1futo, FileFormat.GirderGroupSettings.CTEK.d1futo), FileFormat.GirderGroupSettings.LTEK.d1futo)
                        maxBarCounts(6) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d1hoso, FileFormat.GirderGroupSettings.CTEK.d1hoso), FileFormat.GirderGroupSettings.LTEK.d1hoso)
                        maxBarCounts(7) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d2futo, FileFormat.GirderGroupSettings.CTEK.d2futo), FileFormat.GirderGroupSettings.LTEK.d2futo)
                        maxBarCounts(8) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d2hoso, FileFormat.GirderGroupSettings.CTEK.d2hoso), FileFormat.GirderGroupSettings.LTEK.d2hoso)
                        maxBarCounts(9) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u3futo, FileFormat.GirderGroupSettings.CTEK.u3futo), FileFormat.GirderGroupSettings.LTEK.u3futo)
                        maxBarCounts(10) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.u3hoso, FileFormat.GirderGroupSettings.CTEK.u3hoso), FileFormat.GirderGroupSettings.LTEK.u3hoso)
                        maxBarCounts(11) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d3futo, FileFormat.GirderGroupSettings.CTEK.d3futo), FileFormat.GirderGroupSettings.LTEK.d3futo)
                        maxBarCounts(12) = Math.Max(Math.Max(FileFormat.GirderGroupSettings.RTEK.d3hoso, FileFormat.GirderGroupSettings.CTEK.d3hoso), FileFormat.GirderGroupSettings.LTEK.d3hoso)

                        haraDan = FileFormat.GirderGroupSettings.HARD
                        ' Example: HARK "D10" gives 10; a mark with no digits after its first
                        ' character gives 0.
                        haraDia = Val(Mid(FileFormat.GirderGroupSettings.HARK, 2))

                        ' Per-layer totals, main plus sub, used only by the lap-end test for
                        ' single hoops. Example: barCounts(1) = 1 and barCounts(2) = 0 give
                        ' upper1Count 1.
                        upper1Count = barCounts(1) + barCounts(2)
                        upper2Count = barCounts(3) + barCounts(4)
                        upper3Count = barCounts(9) + barCounts(10)
                        lower1Count = barCounts(5) + barCounts(6)
                        lower2Count = barCounts(7) + barCounts(8)
                        lower3Count = barCounts(11) + barCounts(12)

                        ' Orders the eight corners by local Z, that is, by position along the beam
                        ' axis. order keeps the original point numbers. Slot 8 of both arrays is
                        ' only a swap temporary.
                        order = New Integer(8) {}
                        ' observed(q) is corner order(q) in the beam frame. Corners lying further
                        ' toward the beam end have more negative local Z.
                        observed = New Detail3D.Polygon3DStructure_Dbl(8) {}
                        For q As Integer = 0 To 7
                            order(q) = q + 1
                            CoordTool.Observation(poly.Solids(solidIndex).Points(order(q)).x, poly.Solids(solidIndex).Points(order(q)).y, poly.Solids(solidIndex).Points(order(q)).z,
                                             axisMatrix,
                                             observed(q).X, observed(q).Y, observed(q).Z)
                        Next
                        ' An exchange sort into ascending Z, with order swapped in step so each
                        ' sorted slot still names its point. Example: local Z values -10, -4000, 0
                        ' and so on sort as -4000, -10, 0.
                        For q As Integer = 0 To 6
                            For q1 As Integer = q + 1 To 7
                                If observed(q).Z > observed(q1).Z Then
                                    observed(8).X = observed(q).X
                                    observed(q).X = observed(q1).X
                                    observed(q1).X = observed(8).X

                                    observed(8).Y = observed(q).Y
                                    observed(q).Y = observed(q1).Y
                                    observed(q1).Y = observed(8).Y

                                    observed(8).Z = observed(q).Z
                                    observed(q).Z = observed(q1).Z
                                    observed(q1).Z = observed(8).Z

                                    order(8) = order(q)
                                    order(q) = order(q1)
                                    order(q1) = order(8)
                                End If
                            Next
                        Next
                        ' The split value lies between the 4th and 5th sorted Z values. Corners at
                        ' or above it form side A, the face nearer the start; the rest form side
                        ' B.
                        midZ = (observed(3).Z + observed(4).Z) / 2
                        ' Drops the temporary slot 8.
                        ReDim Preserve observed(7)
                        ' Corner sums start at zero for each part, because the same variables are
                        ' reused for the span ends further down.
                        sideAX = 0 : sideAY = 0 : sideAZ = 0
                        sideBX = 0 : sideBY = 0 : sideBZ = 0
                        For q As Integer = 0 To 7
                            If midZ <= observed(q).Z Then
                                sideAX = sideAX + poly.Solids(solidIndex).Points(order(q)).x
                                sideAY = sideAY + poly.Solids(solidIndex).Points(order(q)).y
                                sideAZ = sideAZ + poly.Solids(solidIndex).Points(order(q)).z
                            Else
                                sideBX = sideBX + poly.Solids(solidIndex).Points(order(q)).x
                                sideBY = sideBY + poly.Solids(solidIndex).Points(order(q)).y
                                sideBZ = sideBZ + poly.Solids(solidIndex).Points(order(q)).z
                            End If
                        Next
                        ' Dividing by 4 gives the face centroid only when the split put exactly
                        ' four corners on each side. Corners sharing the split Z all go to side A.
                        sideAX = sideAX / 4
                        sideAY = sideAY / 4
                        sideAZ = sideAZ / 4
                        sideBX = sideBX / 4
                        sideBY = sideBY / 4
                        sideBZ = sideBZ / 4

                        ' This frame is built like axisMatrix but runs along the line between the
                        ' two face centroids, with side A's centroid at the origin. It is used
                        ' only to tell the corners apart by the signs of their local X and Y.
                        localMatrix = New Double(4, 4) {}
                        ' Row 3 runs from side B's centroid to side A's, the same sense as the
                        ' beam axis from end to start. Rows 1 and 2 follow the same cross products
                        ' as axisMatrix.
                        localMatrix(3, 1) = sideAX - sideBX
                        localMatrix(3, 2) = sideAY - sideBY
                        localMatrix(3, 3) = sideAZ - sideBZ
                        refX = 0
                        refY = 0
                        refZ = 1000
                        localMatrix(1, 1) = (refY * localMatrix(3, 3)) - (refZ * localMatrix(3, 2))
                        localMatrix(1, 2) = (refZ * localMatrix(3, 1)) - (refX * localMatrix(3, 3))
                        localMatrix(1, 3) = (refX * localMatrix(3, 2)) - (refY * localMatrix(3, 1))

                        localMatrix(2, 1) = (localMatrix(3, 2) * localMatrix(1, 3)) - (localMatrix(3, 3) * localMatrix(1, 2))
                        localMatrix(2, 2) = (localMatrix(3, 3) * localMatrix(1, 1)) - (localMatrix(3, 1) * localMatrix(1, 3))
                        localMatrix(2, 3) = (localMatrix(3, 1) * localMatrix(1, 2)) - (localMatrix(3, 2) * localMatrix(1, 1))

                        For ii As Integer = 1 To 3
                            Dim vecLength As Double = Math.Sqrt((localMatrix(ii, 1) * localMatrix(ii, 1)) + (localMatrix(ii, 2) * localMatrix(ii, 2)) + (localMatrix(ii, 3) * localMatrix(ii, 3)))
                            localMatrix(ii, 1) = localMatrix(ii, 1) / vecLength
                            localMatrix(ii, 2) = localMatrix(ii, 2) / vecLength
                            localMatrix(ii, 3) = localMatrix(ii, 3) / vecLength
                        Next
                        ' The translation puts side A's centroid at the origin, so the signs of
                        ' local X and Y place each corner around the section centre.
                        localMatrix(1, 4) = -((sideAX * localMatrix(1, 1)) + (sideAY * localMatrix(1, 2)) + (sideAZ * localMatrix(1, 3)))
                        localMatrix(2, 4) = -((sideAX * localMatrix(2, 1)) + (sideAY * localMatrix(2, 2)) + (sideAZ * localMatrix(2, 3)))
                        localMatrix(3, 4) = -((sideAX * localMatrix(3, 1)) + (sideAY * localMatrix(3, 2)) + (sideAZ * localMatrix(3, 3)))

                        ' cornerOrder holds point numbers 1 to 8. A slot that no corner reaches
                        ' keeps 0.
                        cornerOrder = New Integer(7) {}
                        ' Slots 0-3 are the side A corners and 4-7 the side B corners. Within a
                        ' face, sign (-,+) maps to slot +0, (+,+) to +1, (+,-) to +2 and (-,-) to
                        ' +3. A corner lying exactly on a local axis gets no offset, so it lands
                        ' on slot 0 or 4 and overwrites that slot. Slot q and slot q+4 must lie on
                        ' the same long edge, because later code cuts the edge between them.
                        For ze As Integer = 0 To 7
                            Dim cornerSlot As Integer
                            If midZ <= observed(ze).Z Then
                                cornerSlot = 0
                            Else
                                cornerSlot = 4
                            End If
                            ' Each corner is observed in the local frame only to read the signs of
                            ' its X and Y; its local Z is not used.
                            CoordTool.Observation(poly.Solids(solidIndex).Points(order(ze)).x, poly.Solids(solidIndex).Points(order(ze)).y, poly.Solids(solidIndex).Points(order(ze)).z,
                                                  localMatrix, obsX, obsY, obsZ)
                            ' Math.Sign returns 0 for a coordinate of exactly 0, which matches no
                            ' case in either Select.
                            Select Case Math.Sign(obsX)
                                Case -1
                                    Select Case Math.Sign(obsY)
                                        Case -1
                                            cornerSlot = cornerSlot + 3
                                        Case 1
                                            cornerSlot = cornerSlot + 0
                                    End Select
                                Case 1
                                    Select Case Math.Sign(obsY)
                                        Case -1
                                            cornerSlot = cornerSlot + 2
                                        Case 1
                                            cornerSlot = cornerSlot + 1
                                    End Select
                            End Select

                            ' The point number, not the transformed coordinate, is stored, so
                            ' later steps read corners straight from poly.
                            cornerOrder(cornerSlot) = order(ze)
                        Next

                        ' Of the side A corners, keeps the one with the smallest axial Z, which is
                        ' the start-face corner reaching least toward the start. Together with the
                        ' side B choice below, this limits the span to the length shared by all
                        ' four edges when the end faces are skewed.
                        extreme = Double.MaxValue
                        ' Slots 0 to 3 are the side A corners, taken from the face nearer the
                        ' start.
                        For q1 As Integer = 0 To 3
                            CoordTool.Observation(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                                  axisMatrix, obsX, obsY, obsZ)
                            ' Example: side A local Z values of -10, -40, -25 and -30 keep the
                            ' corner at -40.
                            If extreme > obsZ Then
                                extreme = obsZ
                                sideAX = obsX
                                sideAY = obsY
                                sideAZ = obsZ
                            End If
                        Next
                        ' The chosen corner is converted back to world coordinates. Only its axial
                        ' position matters, because the later planes are perpendicular to the
                        ' axis.
                        CoordTool.Observation(sideAX, sideAY, sideAZ, inverseMatrix, obsX, obsY, obsZ)
                        sideAX = obsX
                        sideAY = obsY
                        sideAZ = obsZ

                        ' Of the side B corners, keeps the one with the largest axial Z, which is
                        ' the end-face corner reaching least toward the end.
                        extreme = Double.MinValue
                        For q1 As Integer = 4 To 7
                            CoordTool.Observation(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                                  axisMatrix, obsX, obsY, obsZ)
                            ' Example: side B local Z values of -3990, -3960, -3975 and -3980 keep
                            ' the corner at -3960.
                            If extreme < obsZ Then
                                extreme = obsZ
                                sideBX = obsX
                                sideBY = obsY
                                sideBZ = obsZ
                            End If
                        Next
                        CoordTool.Observation(sideBX, sideBY, sideBZ, inverseMatrix, obsX, obsY, obsZ)
                        sideBX = obsX
                        sideBY = obsY
                        sideBZ = obsZ

                        ' Trims 50 from one beam end only. Direction 1 pulls back the end of the
                        ' last part; direction 2 pushes forward the start of the first part.
                        Select Case direction
                            Case 1
                                If partIndex = partCount Then
                                    ' Example: with A at local Z 0 and B at -4000, B moves to
                                    ' -3950, that is 50 toward A.
                                    CoordTool.CalcMove3D(sideBX, sideBY, sideBZ, sideBX, sideBY, sideBZ, sideAX, sideAY, sideAZ, 50, shiftX, shiftY, shiftZ)
                                    sideBX = shiftX
                                    sideBY = shiftY
                                    sideBZ = shiftZ
                                End If
                            Case 2
                                If partIndex = 1 Then
                                    ' Direction 2 moves A 50 toward B on the first part only.
                                    ' Later parts keep their span start.
                                    CoordTool.CalcMove3D(sideAX, sideAY, sideAZ, sideAX, sideAY, sideAZ, sideBX, sideBY, sideBZ, 50, shiftX, shiftY, shiftZ)
                                    sideAX = shiftX
                                    sideAY = shiftY
                                    sideAZ = shiftZ
                                End If
                        End Select

                        ' No hoop is made when the span has no plan length. Only X and Y are
                        ' compared, so a span that differs only in Z is skipped too.
                        If Not (CoordTool.PointPointDist(sideAX, sideAY, sideBX, sideBY) < 0.00001) Then
                            barDia = ""
                            ' The stirrup mark loses its spaces and is split into tekMark and the
                            ' diameter text barDia, which the checks below read through Val.
                            tekMark = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(stirrupDia), barDia)
                            ' A stirrup mark with no numeric diameter produces no hoop. This is
                            ' the case when neither pitch nor mark was given in the default step
                            ' above.
                            If Val(barDia) > 0 Then
                                ' Hoops start and stop ResultOffset in from each part's ends. For
                                ' type "D" split into several parts, the inner joints use 20
                                ' instead. The trimmed beam end then uses the stirrup pitch: for
                                ' example, direction 2 with pitch 200 puts the first hoop 250 from
                                ' side A (the 50 trim plus 200).
                                startOffset = ResultOffset
                                endOffset = ResultOffset
                                ' Example: type "D" with three parts gives part 1 an end offset of
                                ' 20 and part 3 a start offset of 20, while part 2 keeps
                                ' ResultOffset at both ends.
                                If partIndex = 1 And partCount > 1 And FileFormat.GirderGroupSettings.TypeRC = "D" Then endOffset = 20
                                If partIndex = partCount And partCount > 1 And FileFormat.GirderGroupSettings.TypeRC = "D" Then startOffset = 20

                                ' These pitch offsets are applied after the type "D" adjustment
                                ' and override it at the trimmed beam end. Example: direction 1 on
                                ' the last part sets endOffset to the stirrup pitch.
                                Select Case direction
                                    Case 1
                                        If partIndex = partCount Then endOffset = stirrupPitch
                                    Case 2
                                        If partIndex = 1 Then startOffset = stirrupPitch
                                End Select

                                ' HoopStps is 1-based and grows by one per part.
                                SourceDetail.HoopStpN = SourceDetail.HoopStpN + 1
                                Dim hoopIndex As Integer = SourceDetail.HoopStpN
                                ' ReDim Preserve grows the array by one and keeps the existing
                                ' hoops; index 0 is never filled here.
                                ReDim Preserve SourceDetail.HoopStps(hoopIndex)
                                SourceDetail.HoopStps(hoopIndex) = New FileFormat.Detail3DHoopStpxStructure() With {.BzType = 3}
                                SourceDetail.HoopStps(hoopIndex).HoopStpKind = 0
                                SourceDetail.HoopStps(hoopIndex).TekMark = tekMark
                                SourceDetail.HoopStps(hoopIndex).Kei = barDia
                                SourceDetail.HoopStps(hoopIndex).Type = stirrupNum
                                ' SpFlag is 1 only for the exact type "S", with spaces already
                                ' removed; any other type gives 0.
                                SourceDetail.HoopStps(hoopIndex).SpFlag = CInt(IIf(stirrupType = "S", 1, 0))
                                SourceDetail.HoopStps(hoopIndex).Pitch = CInt(stirrupPitch)
                                ' The part flag replaces the 3 set by the initializer.
                                SourceDetail.HoopStps(hoopIndex).BzType = pointFlag
                                ' Num records the part index, so a three-part beam produces hoops
                                ' numbered 1, 2 and 3.
                                SourceDetail.HoopStps(hoopIndex).Num = partIndex

                                ' The hoop run is moved inward from both span ends. Example: A at
                                ' 0, B at 4000, startOffset 250 and endOffset 50 give a run from
                                ' 250 to 3950.
                                CoordTool.CalcMove3D(sideAX, sideAY, sideAZ, sideAX, sideAY, sideAZ, sideBX, sideBY, sideBZ, startOffset, movedX, movedY, movedZ)
                                hoopStartX = movedX
                                hoopStartY = movedY
                                hoopStartZ = movedZ
                                CoordTool.CalcMove3D(sideBX, sideBY, sideBZ, sideBX, sideBY, sideBZ, sideAX, sideAY, sideAZ, endOffset, movedX, movedY, movedZ)
                                hoopEndX = movedX
                                hoopEndY = movedY
                                hoopEndZ = movedZ

                                ' Covers below are measured to the bar centre, so half of this
                                ' size is added to each.
                                Dim barSize As Double = Detail3D.ToLargerBarSize(Val(barDia))
                                ' These planes are perpendicular to the axis through the hoop's
                                ' first and last positions. Each hoop corner is the crossing of
                                ' such a plane with a long edge (slot q to q+4).
                                planeD1 = -((axisMatrix(3, 1) * hoopStartX) + (axisMatrix(3, 2) * hoopStartY) + (axisMatrix(3, 3) * hoopStartZ))
                                ' Both planes share the axis direction as their normal, so each is
                                ' a cross-section plane through one end of the hoop run.
                                planeD2 = -((axisMatrix(3, 1) * hoopEndX) + (axisMatrix(3, 2) * hoopEndY) + (axisMatrix(3, 3) * hoopEndZ))

                                ' Corners are pushed inward along local X and Y to the bar centre:
                                ' cover plus half the bar size. Slots 0 and 1 take the top cover
                                ' U, slots 2 and 3 the bottom cover D; slots 0 and 3 take L and
                                ' slots 1 and 2 take R.
                                corners = New Detail3D.Polygon3DStructure_Dbl(7) {}
                                ' Each pass builds two corners on one long edge, slot q at the
                                ' start plane and slot q+4 at the end plane.
                                For q1 As Integer = 0 To 3
                                    Select Case q1
                                        Case 0
                                            ' Slot 0 was the corner with negative local X and
                                            ' positive local Y, so moving it by +X and −Y draws it
                                            ' toward the section centre. The other cases mirror
                                            ' this.
                                            signX = 1
                                            signY = -1
                                            topCover = FileFormat.KobanHatch.Kbr.U + barSize / 2
                                            sideCover = FileFormat.KobanHatch.Kbr.L + barSize / 2
                                        Case 1
                                            signX = -1
                                            signY = -1
                                            topCover = FileFormat.KobanHatch.Kbr.U + barSize / 2
                                            sideCover = FileFormat.KobanHatch.Kbr.R + barSize / 2
                                        Case 2
                                            signX = -1
                                            signY = 1
                                            topCover = FileFormat.KobanHatch.Kbr.D + barSize / 2
                                            sideCover = FileFormat.KobanHatch.Kbr.R + barSize / 2
                                        Case 3
                                            signX = 1
                                            signY = 1
                                            topCover = FileFormat.KobanHatch.Kbr.D + barSize / 2
                                            sideCover = FileFormat.KobanHatch.Kbr.L + barSize / 2
                                    End Select

                                    ' The long edge from corner slot q1 to slot q1+4 is cut by the
                                    ' start plane. The crossing is then pushed inward along XVec
                                    ' and YVec.
                                    CoordTool.CalcCrossLinePlane(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                         poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).x, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).y, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).z,
                                         axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD1,
                                         movedX, movedY, movedZ)
                                    ' The move runs from the origin toward the unit vector, so the
                                    ' step is exactly sideCover·signX along XVec; a negative value
                                    ' moves it the other way.
                                    CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), sideCover * signX,
                                                         obsX, obsY, obsZ)
                                    CoordTool.CalcMove3D(obsX, obsY, obsZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), topCover * signY,
                                                         corners(q1).X, corners(q1).Y, corners(q1).Z)

                                    ' The same edge is cut by the end plane and moved inward by
                                    ' the same amounts, giving matching corner q1+4.
                                    CoordTool.CalcCrossLinePlane(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                         poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).x, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).y, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).z,
                                         axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD2,
                                         movedX, movedY, movedZ)
                                    CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), sideCover * signX,
                                                         obsX, obsY, obsZ)
                                    CoordTool.CalcMove3D(obsX, obsY, obsZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), topCover * signY,
                                                         corners(q1 + 4).X, corners(q1 + 4).Y, corners(q1 + 4).Z)
                                Next

                                ' Points 1 to 4 are the start-plane corners and points 5 to 8 the
                                ' end-plane corners, in slot order 0 to 7.
                                For q1 As Integer = 1 To 8
                                    SourceDetail.HoopStps(hoopIndex).Points(q1).x = corners(q1 - 1).X
                                    SourceDetail.HoopStps(hoopIndex).Points(q1).y = corners(q1 - 1).Y
                                    SourceDetail.HoopStps(hoopIndex).Points(q1).z = corners(q1 - 1).Z
                                Next
                                ' The copy is allocated for every hoop but filled only when lap
                                ' ends are built.
                                cornersCopy = New Detail3D.Polygon3DStructure_Dbl(7) {}
                                ' Lap ends are added only for a single hoop with at most one bar
                                ' in every upper and lower layer. Lap length is 1.5 × diameter up
                                ' to 16 and 2 × diameter above; for example, 13 gives 19.5 and 19
                                ' gives 38.
                                If stirrupNum = 1 And (upper1Count <= 1 And upper2Count <= 1 And upper3Count <= 1) And (lower1Count <= 1 And lower2Count <= 1 And lower3Count <= 1) Then
                                    '継手径がD16以下の場合径の1.5倍以上とし、D16を超える場合は径の2倍以上
                                    Dim lapLength As Double
                                    If Val(barDia) <= 16 Then
                                        lapLength = Val(barDia) * 3 / 2
                                    Else
                                        lapLength = Val(barDia) * 4 / 2
                                    End If
                                    ' The half bar size is added as it is for the covers. Example:
                                    ' diameter 13 gives lapLength 19.5, plus half of the larger
                                    ' bar size.
                                    Dim lapOffset As Double = lapLength + barSize / 2

                                    ' The copy is needed because corners are overwritten in pairs.
                                    ' Without it, the move for corner 1 would read corner 0 after
                                    ' it had already been moved.
                                    For ii As Integer = 0 To 7
                                        cornersCopy(ii).X = corners(ii).X
                                        cornersCopy(ii).Y = corners(ii).Y
                                        cornersCopy(ii).Z = corners(ii).Z
                                    Next
                                    ' Midpoints of edges 0–1 and 2–3 on the start plane, and 4–5
                                    ' and 6–7 on the end plane, all taken from the unchanged copy.
                                    Dim mid01X As Double = (cornersCopy(0).X + cornersCopy(1).X) / 2
                                    Dim mid01Y As Double = (cornersCopy(0).Y + cornersCopy(1).Y) / 2
                                    Dim mid01Z As Double = (cornersCopy(0).Z + cornersCopy(1).Z) / 2

                                    Dim mid23X As Double = (cornersCopy(2).X + cornersCopy(3).X) / 2
                                    Dim mid23Y As Double = (cornersCopy(2).Y + cornersCopy(3).Y) / 2
                                    Dim mid23Z As Double = (cornersCopy(2).Z + cornersCopy(3).Z) / 2

                                    Dim mid45X As Double = (cornersCopy(4).X + cornersCopy(5).X) / 2
                                    Dim mid45Y As Double = (cornersCopy(4).Y + cornersCopy(5).Y) / 2
                                    Dim mid45Z As Double = (cornersCopy(4).Z + cornersCopy(5).Z) / 2

                                    Dim mid67X As Double = (cornersCopy(6).X + cornersCopy(7).X) / 2
                                    Dim mid67Y As Double = (cornersCopy(6).Y + cornersCopy(7).Y) / 2
                                    Dim mid67Z As Double = (cornersCopy(6).Z + cornersCopy(7).Z) / 2

                                    Dim targetIndex, fromIndex, toIndex As Integer

                                    ' Each edge 0-1, 2-3, 4-5 and 6-7 shrinks to a segment 2 ×
                                    ' lapOffset long, centred on the edge's midpoint. For example,
                                    ' lapOffset 30 leaves corners 0 and 1 sixty apart.
                                    targetIndex = 0
                                    fromIndex = 1
                                    toIndex = 0
                                    ' Corner 0 is placed lapOffset from the 0–1 midpoint, in the
                                    ' direction from corner 1 toward corner 0.
                                    CoordTool.CalcMove3D(mid01X, mid01Y, mid01Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    ' Corner 1 mirrors corner 0 across the same midpoint.
                                    targetIndex = 1
                                    fromIndex = 0
                                    toIndex = 1
                                    CoordTool.CalcMove3D(mid01X, mid01Y, mid01Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    ' The edge between slots 2 and 3 shrinks the same way around
                                    ' its own midpoint.
                                    targetIndex = 2
                                    fromIndex = 3
                                    toIndex = 2
                                    CoordTool.CalcMove3D(mid23X, mid23Y, mid23Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    targetIndex = 3
                                    fromIndex = 2
                                    toIndex = 3
                                    CoordTool.CalcMove3D(mid23X, mid23Y, mid23Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    ' The end-plane edges 4–5 and 6–7 repeat the start-plane
                                    ' pattern, so both ends of the hoop run get the same gap.
                                    targetIndex = 4
                                    fromIndex = 5
                                    toIndex = 4
                                    CoordTool.CalcMove3D(mid45X, mid45Y, mid45Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    targetIndex = 5
                                    fromIndex = 4
                                    toIndex = 5
                                    CoordTool.CalcMove3D(mid45X, mid45Y, mid45Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    targetIndex = 6
                                    fromIndex = 7
                                    toIndex = 6
                                    CoordTool.CalcMove3D(mid67X, mid67Y, mid67Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    targetIndex = 7
                                    fromIndex = 6
                                    toIndex = 7
                                    CoordTool.CalcMove3D(mid67X, mid67Y, mid67Z, cornersCopy(fromIndex).X, cornersCopy(fromIndex).Y, cornersCopy(fromIndex).Z, cornersCopy(toIndex).X, cornersCopy(toIndex).Y, cornersCopy(toIndex).Z, lapOffset,
                                                         movedX, movedY, movedZ)
                                    corners(targetIndex).X = movedX
                                    corners(targetIndex).Y = movedY
                                    corners(targetIndex).Z = movedZ

                                    ' The lapped corners overwrite the points written just above,
                                    ' in the same slot order.
                                    For q1 As Integer = 1 To 8
                                        SourceDetail.HoopStps(hoopIndex).Points(q1).x = corners(q1 - 1).X
                                        SourceDetail.HoopStps(hoopIndex).Points(q1).y = corners(q1 - 1).Y
                                        SourceDetail.HoopStps(hoopIndex).Points(q1).z = corners(q1 - 1).Z
                                    Next
                                End If
                            End If
                        End If

                        ' The box passed on for bar placement uses the untrimmed span ends
                        ' sideA/sideB and plain covers without half a bar. Its side covers are
                        ' paired the other way round from the hoop box: slots 0 and 3 take R,
                        ' slots 1 and 2 take L.
                        planeD1 = -((axisMatrix(3, 1) * sideAX) + (axisMatrix(3, 2) * sideAY) + (axisMatrix(3, 3) * sideAZ))
                        ' The bar box is bounded by planes through the span ends, after the 50
                        ' trim but without the hoop offsets.
                        planeD2 = -((axisMatrix(3, 1) * sideBX) + (axisMatrix(3, 2) * sideBY) + (axisMatrix(3, 3) * sideBZ))

                        ' Ten slots: eight box corners, followed by the two span ends.
                        corners = New Detail3D.Polygon3DStructure_Dbl(9) {}

                        For q1 As Integer = 0 To 3
                            Select Case q1
                                Case 0
                                    ' The signs match the hoop box, but the side covers are paired
                                    ' the other way, so slot 0 moves inward by R instead of L.
                                    signX2 = 1
                                    signY2 = -1
                                    topCover = FileFormat.KobanHatch.Kbr.U
                                    sideCover = FileFormat.KobanHatch.Kbr.R
                                Case 1
                                    signX2 = -1
                                    signY2 = -1
                                    topCover = FileFormat.KobanHatch.Kbr.U
                                    sideCover = FileFormat.KobanHatch.Kbr.L
                                Case 2
                                    signX2 = -1
                                    signY2 = 1
                                    topCover = FileFormat.KobanHatch.Kbr.D
                                    sideCover = FileFormat.KobanHatch.Kbr.L
                                Case 3
                                    signX2 = 1
                                    signY2 = 1
                                    topCover = FileFormat.KobanHatch.Kbr.D
                                    sideCover = FileFormat.KobanHatch.Kbr.R
                            End Select

                            ' The same edge cuts as for the hoop, taken at the span-end planes,
                            ' using the plain covers.
                            CoordTool.CalcCrossLinePlane(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                     poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).x, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).y, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).z,
                                     axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD1,
                                     movedX, movedY, movedZ)
                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), sideCover * signX2,
                                                     obsX, obsY, obsZ)
                            CoordTool.CalcMove3D(obsX, obsY, obsZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), topCover * signY2,
                                                     corners(q1).X, corners(q1).Y, corners(q1).Z)

                            CoordTool.CalcCrossLinePlane(poly.Solids(solidIndex).Points(cornerOrder(q1)).x, poly.Solids(solidIndex).Points(cornerOrder(q1)).y, poly.Solids(solidIndex).Points(cornerOrder(q1)).z,
                                     poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).x, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).y, poly.Solids(solidIndex).Points(cornerOrder(q1 + 4)).z,
                                     axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD2,
                                     movedX, movedY, movedZ)
                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), sideCover * signX2,
                                                     obsX, obsY, obsZ)
                            CoordTool.CalcMove3D(obsX, obsY, obsZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), topCover * signY2,
                                                     corners(q1 + 4).X, corners(q1 + 4).Y, corners(q1 + 4).Z)
                        Next
                        ' Slots 8 and 9 carry the span ends, so BuildRebarLayout receives ten
                        ' points: eight box corners, then start and end.
                        corners(8).X = sideAX
                        ' Slot 8 is span end A and slot 9 is span end B, in world coordinates.
                        corners(8).Y = sideAY
                        corners(8).Z = sideAZ
                        corners(9).X = sideBX
                        corners(9).Y = sideBY
                        corners(9).Z = sideBZ

                        ' Called once per part. Bar diameters come from the marks with their first
                        ' character dropped; for example, "D22" gives 22.
                        BuildRebarLayout(index, poly, 3, minLevel, axisType, axisMatrix, inverseMatrix, corners, hasSpecial, pointFlag,
                                     Val(Mid(mainBarMark, 2)), Val(Mid(subBarMark, 2)), barCounts, maxBarCounts, stirrupDia,
                                     stirrupNum, stirrupType, stirrupPitch, haraDan, haraDia, resultCount)
                    Next
                    ' Restores the solid's points after its parts have been split and processed.
                    ' The next solid and the closing reverse-swap rely on the unsplit geometry.
                    For pointIndex As Integer = 1 To 8
                        ' The split solid is restored from the copy. After this, the closing swap
                        ' and any later caller see the polygon's own corners.
                        poly.Solids(solidIndex).Points(pointIndex).x = originalPoints(pointIndex).X
                        poly.Solids(solidIndex).Points(pointIndex).y = originalPoints(pointIndex).Y
                        poly.Solids(solidIndex).Points(pointIndex).z = originalPoints(pointIndex).Z
                    Next
                End If
            Next
            ' Set only for a built beam; it takes the slot after the current DetailCount.
            poly.Det3DRec = Detail3D.DetailCount + 1
        End If

        ' The result is set True whether or not a detail was built; rejection shows only in
        ' SourceDetail.
        result = True

        ' Undoes the endpoint and face swaps made for a reversed single-solid beam, so the
        ' caller's polygon keeps its original orientation. The left/right swap of
        ' GirderGroupSettings is not undone here and stays in the shared settings.
        If isReversed AndAlso solidNum = 1 Then
            ' This also runs when the bar-count test rejected the beam, because the forward swap
            ' happened before that test.
            CoordTool.SwapValue(poly.SinSx, poly.SinEx)
            CoordTool.SwapValue(poly.SinSy, poly.SinEy)
            CoordTool.SwapValue(poly.SinSz, poly.SinEz)
            For ii As Integer = 1 To 4
                CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).x, poly.Solids(solidNum).Points(ii + 4).x)
                CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).y, poly.Solids(solidNum).Points(ii + 4).y)
                CoordTool.SwapValue(poly.Solids(solidNum).Points(ii).z, poly.Solids(solidNum).Points(ii + 4).z)
            Next
        End If
        ' Always True on return, as set above.
        Return result
    End Function
End Class

End Namespace
