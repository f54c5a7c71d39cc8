' Builds the 3D detail record for one column polygon and leaves it in the shared _detailResult.
' The steps run in a fixed order. First the settings and the plan entry are loaded into the shared
' FileFormat fields and given their defaults. Then a local axis frame is built from the polygon's
' start and end, and the centre line is trimmed to the section's low and high ends. Next come the
' descriptive strings and section sizes, and last a hoop record for each qualifying solid. Each
' step reads values the previous one wrote, so reordering breaks later results.
' BuildDetailGeometry also shares state with the rest of the class through _detailIndex,
' _holeGrid, _clearance, _offsetY and _cornerPlate. Hoop shapes go on to AppendHoopPoints or to
' BuildSubHoopShapes, depending on whether any TSIN bars were counted.
Imports SCLib4

Namespace GarroLor
Partial Public Class DetailColumn


    ''' <summary>
    ''' Turns polygon into a detail record in _detailResult and returns True on every path. polygon
    ''' is ByRef, so on success the caller's copy changes: SinSz and SinEz are replaced by the
    ''' bounding-box bottom and top Z, and Det3DRec is set. A polygon is rejected when its LineID is
    ''' not 2802, when a node lookup fails, or when start and end coincide. A rejected polygon gets
    ''' nothing written past the reset of the shared fields, so _detailResult stays Nothing.
    ''' </summary>
    Private Shared Function BuildDetailGeometry(ByRef polygon As FileFormat.Polygon3DArrayxStructure) As Boolean
        '柱
        Dim lineId As Integer
        Dim solidCount As Integer
        Dim haiRec As Integer
        Dim staRec As Integer
        Dim width1 As Double
        Dim fugoName As String
        Dim width2 As Double
        Dim startX As Double
        Dim startY As Double
        Dim startZ As Double
        Dim endX As Double
        Dim endY As Double
        Dim endZ As Double
        Dim isValid As Boolean
        Dim nodeX1 As Integer
        Dim nodeY1 As Integer
        Dim nodeZ1 As Integer
        Dim nodeX2 As Integer
        Dim nodeY2 As Integer
        Dim nodeZ2 As Integer
        Dim level As Integer
        Dim startIndex As Integer
        Dim cellA As Integer
        Dim cellB As Integer
        Dim cellC As Integer
        Dim cellD As Integer
        Dim rotX As Double
        Dim rotY As Double
        Dim rotZ As Double
        Dim workX As Double
        Dim workY As Double
        Dim workZ As Double
        Dim lowX As Double
        Dim lowY As Double
        Dim lowZ As Double
        Dim highX As Double
        Dim highY As Double
        Dim highZ As Double
        Dim upperIndex As Integer
        Dim lowerIndex As Integer
        Dim barCount As Integer
        Dim coreBarCount As Integer
        Dim barMark As String
        Dim barSize As String
        ' axisMatrix keeps the local frame in rows and columns 1 to 3: row 1 is local X, row 2 is
        ' local Y, and row 3 is the start-to-end axis. Column 4 holds the offset that makes row·p
        ' plus column 4 the coordinate measured from the start point. Index 0 of each dimension is
        ' never used.
        Dim axisMatrix As Double(,)
        Dim inverseMatrix As Double(,)
        Dim yVecX As Double
        Dim yVecY As Double
        Dim yVecZ As Double
        Dim xVecX As Double
        Dim xVecY As Double
        Dim xVecZ As Double
        Dim work As Double
        Dim bottomHoopType As String
        Dim topHoopType As String
        Dim cornerPoints As Detail3D.Polygon3DStructure_Dbl()
        Dim dist As Double
        Dim planeD As Double
        Dim minX As Double
        Dim minY As Double
        Dim minZ As Double
        Dim maxX As Double
        Dim maxY As Double
        Dim maxZ As Double
        Dim center As Detail3D.Polygon3DStructure_Dbl
        Dim topZ As Double
        Dim bottomZ As Double
        ' hoopFrame slots hold the following. Slot 0 is the hoop polygon's start, and slots 1 and
        ' 2 are its local Y and X rows. Slots 3 and 4 are the points with the least and greatest
        ' local Y on faces at half the first width. Slots 5 and 6 are the points with the least
        ' and greatest local X on faces at half the second width. X = Double.MinValue in slots 3
        ' to 6 marks a slot that was not found.
        Dim hoopFrame As Detail3D.Polygon3DStructure_Dbl()
        Dim hoopPolyIndex As Integer
        Dim hoopSolidCount As Integer
        Dim hoopStaRec As Integer
        Dim hoopWidth1 As Double
        Dim hoopWidth2 As Double
        Dim hoopStartX As Double
        Dim hoopStartY As Double
        Dim hoopStartZ As Double
        Dim hoopEndX As Double
        Dim hoopEndY As Double
        Dim hoopEndZ As Double
        Dim hoopPoints As Detail3D.Polygon3DStructure_Dbl()
        ' hoopCount starts at zero on each call and is passed to every AppendHoopPoints and
        ' BuildSubHoopShapes call made while the solids are walked.
        Dim hoopCount As Integer = 0
        Dim axis As Integer
        Dim startCorner As Integer
        Dim endCorner As Integer
        Dim solidIndex As Integer
        Dim pointIndex As Integer
        Dim solidNo As Integer
        Dim mainCount As Integer
        Dim subCount As Integer
        Dim bottomPattern As String
        Dim hoopMatrix As Double(,)
        Dim row As Integer
        Dim hoopSolid As Integer
        Dim pointCount As Integer
        Dim face As Integer
        Dim faceP1 As Integer
        Dim faceP2 As Integer
        Dim faceP3 As Integer
        Dim faceP4 As Integer
        Dim sideMinY As Double
        Dim sideMaxY As Double
        Dim sideMinX As Double
        Dim sideMaxX As Double
        Dim edge1X As Double
        Dim edge1Y As Double
        Dim edge1Z As Double
        Dim edge2X As Double
        Dim edge2Y As Double
        Dim edge2Z As Double
        Dim faceA As Double
        Dim faceB As Double
        Dim faceC As Double
        Dim faceD As Double
        Dim pointNum As Integer
        Dim hoopNo As Integer
        Dim hoopNo2 As Integer
        Dim lowerX As Double
        Dim lowerY As Double
        Dim lowerZ As Double
        Dim upperX As Double
        Dim upperY As Double
        Dim upperZ As Double
        Dim barRadius As Double
        Dim quadrant As Integer
        Dim signX As Double
        Dim signY As Double
        Dim pointNo As Integer
        Dim fromX As Double
        Dim fromY As Double
        Dim fromZ As Double
        Dim toX As Double
        Dim toY As Double
        Dim toZ As Double
        Dim edgeNo As Integer
        Dim pointNo2 As Integer
        Dim edgeNo2 As Integer
        Dim dirX As Double
        Dim dirY As Double
        Dim shiftX As Double
        Dim shiftY As Double
        Dim shiftZ As Double

        ' Every call resets these shared fields. The result of one call must therefore be read
        ' before the next call, and two calls must not run at once. _holeGrid is created with
        ' column 1 available, and _detailIndex counts the columns filled below.
        _detailResult = Nothing
        _detailIndex = 0
        _holeGrid = New Integer(2, 1) {}
        ' The polygon header is copied into locals. startZ and endZ are later overwritten with the
        ' bounding-box bottom and top, so all code after the box step works with the adjusted Z
        ' values, not the stored ones.
        lineId = polygon.LineID
        solidCount = polygon.SolidNum
        haiRec = polygon.HaiRec
        staRec = polygon.StaRec
        width1 = polygon.Buzai1
        fugoName = polygon.FgoName
        width2 = polygon.Buzai2
        startX = polygon.SinSx
        startY = polygon.SinSy
        startZ = polygon.SinSz
        endX = polygon.SinEx
        endY = polygon.SinEy
        endZ = polygon.SinEz
        ' isValid becomes True only when every check in the block below passes. For any other
        ' LineID it stays False and the whole build is skipped.
        isValid = False
        ' Only LineID 2802 is handled. The settings are looked up by staRec and the plan entry by
        ' haiRec, and both are stored in shared FileFormat fields that every later step reads and
        ' some steps change.
        If lineId = 2802 Then
            'PPPの場合
            FileFormat.ColumnCoreSettings = SetDataClass.SetPPPsta(JobData.PPPSTA(staRec)) 'データセット
            FileFormat.PilePlanHatch = SetDataClass.SearchJobDataPPhai(haiRec)
            ' All five sides of _cornerPlate take the same value from the build settings. The
            ' solid loop copies the M side into _clearance and _offsetY, and SetBoundaryByQuadrant
            ' is given the plate once per quadrant.
            _cornerPlate.D = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.U = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.L = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.R = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.M = JobData.BuildSettings.Kaburi.Hoop
            Dim bottomNode As FileFormat.KEINODExStructure
            ' The plan entry's BNodeID and TNodeID name the two node records. Their coordinates
            ' are then read as integers into nodeX1..nodeZ1 and nodeX2..nodeZ2.
            bottomNode = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.BNodeID)
            Dim topNode As FileFormat.KEINODExStructure
            topNode = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.TNodeID)
            Dim nodeText1 As String
            nodeText1 = ""
            Dim nodeText2 As String
            nodeText2 = ""
            Dim nodeText3 As String
            nodeText3 = ""
            ' If the bottom node's coordinates cannot be read, isValid stays False and no geometry
            ' is built.
            If CalcSub.GetNodeCoordinates(bottomNode, nodeX1, nodeY1, nodeZ1, nodeText1, nodeText2, nodeText3) = False Then
                isValid = False
            Else
                Dim node As FileFormat.KEINODExStructure
                node = topNode
                nodeText3 = ""
                nodeText2 = ""
                nodeText1 = ""
                ' The top node's coordinates go to nodeX2..nodeZ2, and a failed read has the same
                ' effect as for the bottom node.
                If CalcSub.GetNodeCoordinates(node, nodeX2, nodeY2, nodeZ2, nodeText3, nodeText2, nodeText1) = False Then
                    isValid = False
                Else
                    ' The nodes are swapped when needed so that node 1 is the lower one. For
                    ' example, bottom Z 3000 and top Z 0 are exchanged, leaving node 1 at Z 0. The
                    ' plan entry's X and Y then follow this lower node.
                    If nodeZ1 > nodeZ2 Then
                        CoordTool.SwapValue(nodeX1, nodeX2)
                        CoordTool.SwapValue(nodeY1, nodeY2)
                        CoordTool.SwapValue(nodeZ1, nodeZ2)
                    End If
                    FileFormat.PilePlanHatch.X = nodeX1
                    FileFormat.PilePlanHatch.Y = nodeY1

                    ' level takes the lower node's Z and is passed to ResolveNeighborCell.
                    level = nodeZ1
                    If level = 0 Then level = nodeZ1

                    ' 3次元長を求める
                    If CoordTool.PointPointDist3D(startX, startY, startZ, endX, endY, endZ) < 0.00001 Then
                        isValid = False
                    Else
                        isValid = True
                    End If
                End If
            End If
        End If

        If isValid Then
            startIndex = 0
            ResolveNeighborCell(level, cellA, cellB, cellC, cellD)

            ' A default of D13 is written when any TKIN futo count is set but FKEI has no number
            ' after its first character. Val(Mid$(FKEI, 2)) reads the text after that first
            ' character: D25 gives 25 and is kept, while a blank or non-numeric FKEI gives 0. The
            ' default is written into the shared settings, so the strings built later show D13.
            If FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y2futo > 0 And Val(Mid$(FileFormat.ColumnCoreSettings.TKIN.FKEI, 2)) = 0 Then FileFormat.ColumnCoreSettings.TKIN.FKEI = "D13"
            barCount = 0
            ' coreBarCount adds the TSIN futo counts and the hoso counts. Each pair counts only
            ' when its size string has a numeric part. Example: xfuto 2 and yfuto 2 with FKEI D19
            ' give 4, and xhoso 1 with a blank HKEI gives 0, so coreBarCount is 4.
            barCount = (barCount + FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.yfuto)
            If barCount > 0 And Val(Mid$(FileFormat.ColumnCoreSettings.TSIN.FKEI, 2)) = 0 Then barCount = 0
            coreBarCount = barCount
            ' HKEI gets the same D13 default when any TKIN hoso count is set, and it is tested the
            ' same way as FKEI.
            If FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2hoso + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2hoso > 0 And Val(Mid$(FileFormat.ColumnCoreSettings.TKIN.HKEI, 2)) = 0 Then FileFormat.ColumnCoreSettings.TKIN.HKEI = "D13"

            barCount = 0
            barCount = barCount + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yhoso
            If barCount > 0 And Val(Mid$(FileFormat.ColumnCoreSettings.TSIN.HKEI, 2)) = 0 Then barCount = 0
            ' A non-zero coreBarCount has two effects. It stops the separate hoop polygon from
            ' being searched, and it routes every hoop shape to BuildSubHoopShapes instead of
            ' AppendHoopPoints.
            coreBarCount = coreBarCount + barCount

            ' A top hoop with a positive pitch gets defaults: size D13 when the size part is not
            ' numeric, and 2 for XNUM or YNUM when either is zero. With a pitch of zero or less
            ' the entry is left as it is.
            If FileFormat.ColumnCoreSettings.THOOP.PIT > 0 Then
                barSize = ""
                barMark = Detail3D.SplitNumericSuffix(FileFormat.ColumnCoreSettings.THOOP.KEI, barSize)
                If Val(barSize) = 0 Then FileFormat.ColumnCoreSettings.THOOP.KEI = "D13"
                If FileFormat.ColumnCoreSettings.THOOP.XNUM = 0 Then FileFormat.ColumnCoreSettings.THOOP.XNUM = 2
                If FileFormat.ColumnCoreSettings.THOOP.YNUM = 0 Then FileFormat.ColumnCoreSettings.THOOP.YNUM = 2
            End If
            ' The bottom hoop gets the same defaults. Its KEI, XNUM, YNUM, TYPS and PIT are the
            ' values written into every hoop record added in the solid loop.
            If FileFormat.ColumnCoreSettings.BHOOP.PIT > 0 Then
                barSize = ""
                barMark = Detail3D.SplitNumericSuffix(FileFormat.ColumnCoreSettings.BHOOP.KEI, barSize)
                If Val(barSize) = 0 Then FileFormat.ColumnCoreSettings.BHOOP.KEI = "D13"
                If FileFormat.ColumnCoreSettings.BHOOP.XNUM = 0 Then FileFormat.ColumnCoreSettings.BHOOP.XNUM = 2
                If FileFormat.ColumnCoreSettings.BHOOP.YNUM = 0 Then FileFormat.ColumnCoreSettings.BHOOP.YNUM = 2
            End If
            ' AxisRotate writes rotX, rotY and rotZ using the plan entry's AngleRC. This vector is
            ' the reference crossed with the axis to orient the section's local Y, so the section
            ' turns with AngleRC.
            CoordTool.AxisRotate(1000, 0, 0, 0, 0, 0, 0, 0, 1000, FileFormat.PilePlanHatch.AngleRC, rotX, rotY, rotZ)
            axisMatrix = New Double(4, 4) {}
            ' Row 3 starts as the raw start-to-end vector. It is brought to unit length together
            ' with rows 1 and 2 once they are set.
            axisMatrix(3, 1) = (endX - startX)
            axisMatrix(3, 2) = (endY - startY)
            axisMatrix(3, 3) = (endZ - startZ)

            ' Local Y is rot × axis, flipped so that its Y part is not negative. Local X is then Y
            ' × axis, flipped so that its X part is not negative. Example: rot (1000,0,0) and axis
            ' (0,0,3000) give Y = (0,-3000000,0), which is flipped to (0,3000000,0); X is then
            ' (9000000000,0,0). After normalising, X = (1,0,0), Y = (0,1,0) and the axis =
            ' (0,0,1).
            yVecX = rotY * axisMatrix(3, 3) - rotZ * axisMatrix(3, 2)
            yVecY = rotZ * axisMatrix(3, 1) - rotX * axisMatrix(3, 3)
            yVecZ = rotX * axisMatrix(3, 2) - rotY * axisMatrix(3, 1)
            If yVecY < 0 Then
                yVecX = -yVecX
                yVecY = -yVecY
                yVecZ = -yVecZ
            End If

            xVecX = yVecY * axisMatrix(3, 3) - yVecZ * axisMatrix(3, 2)
            xVecY = yVecZ * axisMatrix(3, 1) - yVecX * axisMatrix(3, 3)
            xVecZ = yVecX * axisMatrix(3, 2) - yVecY * axisMatrix(3, 1)
            If xVecX < 0 Then
                xVecX = -xVecX
                xVecY = -xVecY
                xVecZ = -xVecZ
            End If

            axisMatrix(1, 1) = xVecX
            axisMatrix(1, 2) = xVecY
            axisMatrix(1, 3) = xVecZ
            axisMatrix(2, 1) = yVecX
            axisMatrix(2, 2) = yVecY
            axisMatrix(2, 3) = yVecZ

            ' All three rows are scaled to unit length. Dot products with them, and the distances
            ' measured against row 3, then come out in model units.
            axis = 1
            Do While axis <= 3
                work = Math.Sqrt(axisMatrix(axis, 1) * axisMatrix(axis, 1) + axisMatrix(axis, 2) * axisMatrix(axis, 2) + axisMatrix(axis, 3) * axisMatrix(axis, 3))
                axisMatrix(axis, 1) = axisMatrix(axis, 1) / work
                axisMatrix(axis, 2) = axisMatrix(axis, 2) / work
                axisMatrix(axis, 3) = axisMatrix(axis, 3) / work
                axis = axis + 1
            Loop

            ' Column 4 is minus each row dotted with the start point, so row·p plus column 4 is
            ' p's coordinate measured from the start. The start point itself maps to local
            ' (0,0,0).
            axisMatrix(1, 4) = -(startX * axisMatrix(1, 1) + startY * axisMatrix(1, 2) + startZ * axisMatrix(1, 3))
            axisMatrix(2, 4) = -(startX * axisMatrix(2, 1) + startY * axisMatrix(2, 2) + startZ * axisMatrix(2, 3))
            axisMatrix(3, 4) = -(startX * axisMatrix(3, 1) + startY * axisMatrix(3, 2) + startZ * axisMatrix(3, 3))
            inverseMatrix = New Double(4, 4) {}

            ' inverseMatrix maps local coordinates back to model coordinates. It is what turns the
            ' local corner offsets of the 8-point hoops into model points.
            CoordTool.InverseMatrix(axisMatrix, inverseMatrix)
            ' Each hoop type string is two-digit XNUM, two-digit YNUM, then TYPS without spaces;
            ' XNUM 2, YNUM 3 and TYPS S give 0203S. The strings are built after the defaults, so a
            ' count that was zero shows as 02.
            bottomHoopType = Format$(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format$(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
            topHoopType = Format$(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format$(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)
            ' With TypeRC A, the TSIN sizes and counts are copied over BSIN in the shared settings
            ' before the strings are built. StationName2 therefore repeats the TSIN values.
            If FileFormat.ColumnCoreSettings.TypeRC = "A" Then
                FileFormat.ColumnCoreSettings.BSIN.FKEI = FileFormat.ColumnCoreSettings.TSIN.FKEI
                FileFormat.ColumnCoreSettings.BSIN.HKEI = FileFormat.ColumnCoreSettings.TSIN.HKEI
                FileFormat.ColumnCoreSettings.BSIN.xfuto = FileFormat.ColumnCoreSettings.TSIN.xfuto
                FileFormat.ColumnCoreSettings.BSIN.xhoso = FileFormat.ColumnCoreSettings.TSIN.xhoso
                FileFormat.ColumnCoreSettings.BSIN.yfuto = FileFormat.ColumnCoreSettings.TSIN.yfuto
                FileFormat.ColumnCoreSettings.BSIN.yhoso = FileFormat.ColumnCoreSettings.TSIN.yhoso
                FileFormat.ColumnCoreSettings.BSIN.Dsx = FileFormat.ColumnCoreSettings.TSIN.Dsx
                FileFormat.ColumnCoreSettings.BSIN.Dsy = FileFormat.ColumnCoreSettings.TSIN.Dsy
            End If

            ' A new result record is started. StartX..EndZ take the integer node coordinates.
            ' StPos and EdPos first take the polygon's own start and end, and are replaced by the
            ' trimmed ends further on.
            _detailResult = New FileFormat.Detail3DArrayxStructure With {
                .BzType = 4
            }

            _detailResult.Fugo = fugoName
            _detailResult.HaiRec = haiRec
            _detailResult.StartX = nodeX1
            _detailResult.StartY = nodeY1
            _detailResult.STZ = nodeZ1
            _detailResult.EndX = nodeX2
            _detailResult.EndY = nodeY2
            _detailResult.EndZ = nodeZ2
            _detailResult.StPos.X = startX
            _detailResult.StPos.Y = startY
            _detailResult.StPos.Z = startZ
            _detailResult.EdPos.X = endX
            _detailResult.EdPos.Y = endY
            _detailResult.EdPos.Z = endZ
            ' XVec and YVec store the unit local X and Y axes.
            _detailResult.XVec.X = axisMatrix(1, 1)
            _detailResult.XVec.Y = axisMatrix(1, 2)
            _detailResult.XVec.Z = axisMatrix(1, 3)
            _detailResult.YVec.X = axisMatrix(2, 1)
            _detailResult.YVec.Y = axisMatrix(2, 2)
            _detailResult.YVec.Z = axisMatrix(2, 3)

            'データ文字の作成
            _detailResult.StationName1 = ""
            ' StationName1 is a comma-separated list. It holds the settings Fugo, KEIJYO, DX and
            ' DY; then the TKIN sizes and its four count pairs; then the THOOP size, type string
            ' and pitch; and last the TSIN sizes and counts. A blank field still keeps its comma,
            ' so each value stays at a fixed position.
            _detailResult.StationName1 = RemoveSpaces(FileFormat.ColumnCoreSettings.Fugo) & "," & FileFormat.ColumnCoreSettings.KEIJYO & "," & Format$(FileFormat.ColumnCoreSettings.DX) & "," & Format$(FileFormat.ColumnCoreSettings.DY)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.x1futo) & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.x1hoso)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.x2futo) & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.x2hoso)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.y1futo) & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.y1hoso)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.y2futo) & "," & Format$(FileFormat.ColumnCoreSettings.TKIN.y2hoso)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI) & "," & RemoveSpaces(topHoopType) & "," & Format$(FileFormat.ColumnCoreSettings.THOOP.PIT)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.FKEI) & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.HKEI)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TSIN.xfuto) & "," & Format$(FileFormat.ColumnCoreSettings.TSIN.xhoso)
            _detailResult.StationName1 = _detailResult.StationName1 & "," & Format$(FileFormat.ColumnCoreSettings.TSIN.yfuto) & "," & Format$(FileFormat.ColumnCoreSettings.TSIN.yhoso)

            _detailResult.StationName2 = ""
            ' StationName2 follows the same field order, with BKIN, BHOOP and BSIN in place of
            ' TKIN, THOOP and TSIN, and the bottom hoop type string.
            _detailResult.StationName2 = RemoveSpaces(FileFormat.ColumnCoreSettings.Fugo) & "," & FileFormat.ColumnCoreSettings.KEIJYO & "," & Format$(FileFormat.ColumnCoreSettings.DX) & "," & Format$(FileFormat.ColumnCoreSettings.DY)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.x1futo) & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.x1hoso)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.x2futo) & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.x2hoso)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.y1futo) & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.y1hoso)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.y2futo) & "," & Format$(FileFormat.ColumnCoreSettings.BKIN.y2hoso)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI) & "," & RemoveSpaces(bottomHoopType) & "," & Format$(FileFormat.ColumnCoreSettings.BHOOP.PIT)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.FKEI) & "," & RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.HKEI)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BSIN.xfuto) & "," & Format$(FileFormat.ColumnCoreSettings.BSIN.xhoso)
            _detailResult.StationName2 = _detailResult.StationName2 & "," & Format$(FileFormat.ColumnCoreSettings.BSIN.yfuto) & "," & Format$(FileFormat.ColumnCoreSettings.BSIN.yhoso)

            ' StationName3 gets eight segments: BKIN x1, x2, y1 and y2, then TKIN x1, x2, y1 and
            ' y2. A segment reads count-size, or main/sub when both counts apply. For example,
            ' x1futo 4 with FKEI D22 and x1hoso 2 with HKEI D13 give 4-D22/2-D13.
            _detailResult.StationName3 = ""

            mainCount = 0
            ' A count is taken only when its size string is not blank after spaces are removed. A
            ' blank FKEI makes mainCount 0 whatever x1futo holds.
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.BKIN.x1futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.BKIN.x1hoso

            ' A comma is added only once the string has content, so leading empty segments leave
            ' no comma. An empty segment after a filled one still leaves its comma: 4-D22, then
            ' nothing, then 2-D13 gives 4-D22,,2-D13.
            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            ' The main/sub form is used when both counts are non-zero, of either sign. Otherwise
            ' only a positive single count is written, so a lone zero or negative count leaves the
            ' segment empty.
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            End If

            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.BKIN.x2futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.BKIN.x2hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            End If
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.BKIN.y1futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.BKIN.y1hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            End If
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.BKIN.y2futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.BKIN.y2hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
            End If
            ' The four TKIN segments follow the BKIN ones and use the same format and comma rule.
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.TKIN.x1futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.TKIN.x1hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            End If
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.TKIN.x2futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.TKIN.x2hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            End If
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.TKIN.y1futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.TKIN.y1hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            End If
            mainCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then mainCount = FileFormat.ColumnCoreSettings.TKIN.y2futo
            subCount = 0
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then subCount = FileFormat.ColumnCoreSettings.TKIN.y2hoso

            If _detailResult.StationName3 <> "" Then _detailResult.StationName3 = _detailResult.StationName3 & ","
            If mainCount <> 0 And subCount <> 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            ElseIf mainCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(mainCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
            ElseIf subCount > 0 Then
                _detailResult.StationName3 = _detailResult.StationName3 & Format$(subCount) & "-" & RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
            End If

            ' SectionShape is 1 only when KEIJYO is exactly the string 0. Any other value, blank
            ' included, leaves it 0.
            _detailResult.SectionShape = 0
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then _detailResult.SectionShape = 1

            ' Danm has indices 0 to 3. Entries 1 to 3 all get the settings DX and DY, and entry 0
            ' is not assigned here.
            _detailResult.Danm = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm(3) {}
            _detailResult.Danm(1) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm With {.Width = FileFormat.ColumnCoreSettings.DX, .Depth = FileFormat.ColumnCoreSettings.DY}
            _detailResult.Danm(2) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm With {.Width = FileFormat.ColumnCoreSettings.DX, .Depth = FileFormat.ColumnCoreSettings.DY}
            _detailResult.Danm(3) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm With {.Width = FileFormat.ColumnCoreSettings.DX, .Depth = FileFormat.ColumnCoreSettings.DY}

            ' CInt rounds _hoop to the nearest integer, and halves go to the even neighbour, so
            ' 32.5 gives 32. All four margins get the same value.
            _detailResult.Margin.Top = CInt(_hoop)
            _detailResult.Margin.Btm = CInt(_hoop)
            _detailResult.Margin.Lft = CInt(_hoop)
            _detailResult.Margin.Rgt = CInt(_hoop)

            ' Four section points are placed around the start point, as the arguments to
            ' CalcMove3D lay out. Points 0 and 1 are at plus and minus width1/2 along local X.
            ' Points 2 and 3 are at plus and minus width2/2 along local Y.
            cornerPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}
            CoordTool.CalcMove3D(startX, startY, startZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), width1 / 2, cornerPoints(0).X, cornerPoints(0).Y, cornerPoints(0).Z)
            CoordTool.CalcMove3D(startX, startY, startZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), -width1 / 2, cornerPoints(1).X, cornerPoints(1).Y, cornerPoints(1).Z)
            CoordTool.CalcMove3D(startX, startY, startZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), width2 / 2, cornerPoints(2).X, cornerPoints(2).Y, cornerPoints(2).Z)
            CoordTool.CalcMove3D(startX, startY, startZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), -width2 / 2, cornerPoints(3).X, cornerPoints(3).Y, cornerPoints(3).Z)

            ' This finds the low end. Each section point is carried along the axis direction to
            ' the plane z = startZ, given by the coefficients 0, 0, 1 and -startZ. A plane normal
            ' to the axis is put through that hit, and its crossing with the centre line is
            ' measured from the plane through the start. The crossing with the largest distance
            ' becomes lowX..lowZ. For a vertical member every hit lies in z = startZ, so every
            ' distance is 0 and the low end is the start point.
            dist = Double.MinValue
            planeD = -(axisMatrix(3, 1) * startX + axisMatrix(3, 2) * startY + axisMatrix(3, 3) * startZ)
            startCorner = 0
            Do While startCorner <= 3
                CoordTool.CalcCrossLinePlane(cornerPoints(startCorner).X, cornerPoints(startCorner).Y, cornerPoints(startCorner).Z, cornerPoints(startCorner).X + axisMatrix(3, 1), cornerPoints(startCorner).Y + axisMatrix(3, 2), cornerPoints(startCorner).Z + axisMatrix(3, 3), 0, 0, 1, -startZ, workX, workY, workZ)

                ' work is the constant term of the axis-normal plane through the hit point. It is
                ' formed the same way as planeD, as minus the axis dotted with the point.
                work = -(axisMatrix(3, 1) * workX + axisMatrix(3, 2) * workY + axisMatrix(3, 3) * workZ)
                CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), work, workX, workY, workZ)
                work = CoordTool.PlanePointDist(axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD, workX, workY, workZ)
                If dist < work Then
                    dist = work
                    lowX = workX
                    lowY = workY
                    lowZ = workZ
                End If

                startCorner = startCorner + 1
            Loop


            ' The high end repeats this at the end point with the plane z = endZ. Distances are
            ' measured from the plane through the end, and the smallest one is kept. For a
            ' vertical member this gives the end point itself.
            cornerPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}
            CoordTool.CalcMove3D(endX, endY, endZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), width1 / 2, cornerPoints(0).X, cornerPoints(0).Y, cornerPoints(0).Z)
            CoordTool.CalcMove3D(endX, endY, endZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), -width1 / 2, cornerPoints(1).X, cornerPoints(1).Y, cornerPoints(1).Z)
            CoordTool.CalcMove3D(endX, endY, endZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), width2 / 2, cornerPoints(2).X, cornerPoints(2).Y, cornerPoints(2).Z)
            CoordTool.CalcMove3D(endX, endY, endZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), -width2 / 2, cornerPoints(3).X, cornerPoints(3).Y, cornerPoints(3).Z)

            dist = Double.MaxValue
            planeD = -(axisMatrix(3, 1) * endX + axisMatrix(3, 2) * endY + axisMatrix(3, 3) * endZ)
            endCorner = 0
            Do While endCorner <= 3
                CoordTool.CalcCrossLinePlane(cornerPoints(endCorner).X, cornerPoints(endCorner).Y, cornerPoints(endCorner).Z, cornerPoints(endCorner).X + axisMatrix(3, 1), cornerPoints(endCorner).Y + axisMatrix(3, 2), cornerPoints(endCorner).Z + axisMatrix(3, 3), 0, 0, 1, -endZ, workX, workY, workZ)

                work = -(axisMatrix(3, 1) * workX + axisMatrix(3, 2) * workY + axisMatrix(3, 3) * workZ)
                CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), work, workX, workY, workZ)
                work = CoordTool.PlanePointDist(axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD, workX, workY, workZ)
                If dist > work Then
                    dist = work
                    highX = workX
                    highY = workY
                    highZ = workZ
                End If

                endCorner = endCorner + 1
            Loop

            ' StPos and EdPos now hold the trimmed ends in place of the raw start and end. Their Z
            ' values are overwritten once more by the bounding box.
            _detailResult.StPos.X = lowX
            _detailResult.StPos.Y = lowY
            _detailResult.StPos.Z = lowZ
            _detailResult.EdPos.X = highX
            _detailResult.EdPos.Y = highY
            _detailResult.EdPos.Z = highZ

            'Polygonの境界をもとめる
            maxX = Double.MinValue
            maxY = Double.MinValue
            maxZ = Double.MinValue
            minX = Double.MaxValue
            minY = Double.MaxValue
            minZ = Double.MaxValue

            solidIndex = 1
            Do While solidIndex <= solidCount 'Polygonにふく
                If polygon.Solids(solidIndex).PointNum = -1 Then
                    If minX > startX Then minX = startX
                    If maxX < endX Then maxX = endX
                    If minY > startY Then minY = startY
                    If maxY < endY Then maxY = endY
                    If minZ > startZ Then minZ = startZ
                    If maxZ < endZ Then maxZ = endZ
                Else

                    pointIndex = 1
                    Do While pointIndex <= polygon.Solids(solidIndex).PointNum 'Solidに含む部材
                        If minX > polygon.Solids(solidIndex).Points(pointIndex).x Then minX = polygon.Solids(solidIndex).Points(pointIndex).x
                        If minY > polygon.Solids(solidIndex).Points(pointIndex).y Then minY = polygon.Solids(solidIndex).Points(pointIndex).y
                        If minZ > polygon.Solids(solidIndex).Points(pointIndex).z Then minZ = polygon.Solids(solidIndex).Points(pointIndex).z
                        If maxX < polygon.Solids(solidIndex).Points(pointIndex).x Then maxX = polygon.Solids(solidIndex).Points(pointIndex).x
                        If maxY < polygon.Solids(solidIndex).Points(pointIndex).y Then maxY = polygon.Solids(solidIndex).Points(pointIndex).y
                        If maxZ < polygon.Solids(solidIndex).Points(pointIndex).z Then maxZ = polygon.Solids(solidIndex).Points(pointIndex).z
                        pointIndex = pointIndex + 1
                    Loop
                End If
                solidIndex = solidIndex + 1
            Loop

            ' center is the midpoint of the box and is passed to FindExtremeConnection.
            center.X = (maxX + minX) / 2
            center.Y = (maxY + minY) / 2
            center.Z = (maxZ + minZ) / 2

            ' STP処理
            topZ = Double.MinValue
            bottomZ = Double.MaxValue
            ' FindExtremeConnection fills upperIndex and lowerIndex from the polygon and center.
            ' topZ and bottomZ then end up as the box's maxZ and minZ.
            FindExtremeConnection(polygon, center, topZ, bottomZ, upperIndex, lowerIndex)
            topZ = maxZ
            bottomZ = minZ

            ' Each call appends one column to _holeGrid: row 1 holds the upper index and row 2 the
            ' lower index. ReDim Preserve can only grow the last dimension, which is why entries
            ' run along the second index.
            _detailIndex += 1
            ReDim Preserve _holeGrid(2, _detailIndex)
            _holeGrid(1, _detailIndex) = upperIndex
            _holeGrid(2, _detailIndex) = lowerIndex

            If Math.Abs(topZ - Double.MinValue) < 0.00001 Then topZ = maxZ
            If Math.Abs(bottomZ - Double.MaxValue) < 0.00001 Then bottomZ = minZ

            ' The box top and bottom replace the Z of both trimmed ends, and also the polygon's
            ' SinEz and SinSz. Because polygon is ByRef, the caller sees the new values.
            _detailResult.EdPos.Z = topZ
            polygon.SinEz = topZ
            _detailResult.StPos.Z = bottomZ
            polygon.SinSz = bottomZ

            ' From here on, lowZ and startZ both equal the box bottom, and highZ and endZ both
            ' equal the top. A later test of highZ < startZ is therefore true only when the top
            ' lies under the bottom.
            lowZ = bottomZ
            startZ = bottomZ
            highZ = topZ
            endZ = topZ

            ' Each solid of the polygon is visited once. The hoop-frame search at the top of the
            ' loop does not use solidNo, so it gives the same frame for every solid.
            solidNo = 1
            Do While solidNo <= solidCount 'Polygonにふく

                ' hoopFrame is made afresh for each solid, and its slots 3 to 6 are marked as not
                ' found before any search.
                ReDim hoopFrame(6)

                hoopFrame(3).X = Double.MinValue
                hoopFrame(4).X = Double.MinValue
                hoopFrame(5).X = Double.MinValue
                hoopFrame(6).X = Double.MinValue

                ' 図面なしフープ
                hoopPolyIndex = FindPolygonIndex(3002, haiRec)

                ' 手動入力による図面ありフープがあれば削除
                If coreBarCount > 0 Then hoopPolyIndex = 0

                If hoopPolyIndex > 0 Then

                    ' フープ図形データ
                    hoopSolidCount = JobData.PolygonArray(hoopPolyIndex).SolidNum
                    hoopStaRec = JobData.PolygonArray(hoopPolyIndex).StaRec
                    hoopWidth1 = JobData.PolygonArray(hoopPolyIndex).Buzai1
                    hoopWidth2 = JobData.PolygonArray(hoopPolyIndex).Buzai2
                    hoopStartX = JobData.PolygonArray(hoopPolyIndex).SinSx
                    hoopStartY = JobData.PolygonArray(hoopPolyIndex).SinSy
                    hoopStartZ = JobData.PolygonArray(hoopPolyIndex).SinSz
                    hoopEndX = JobData.PolygonArray(hoopPolyIndex).SinEx
                    hoopEndY = JobData.PolygonArray(hoopPolyIndex).SinEy
                    hoopEndZ = JobData.PolygonArray(hoopPolyIndex).SinEz

                    ' フープ設定データ
                    Dim hoopSta As FileFormat.CCCSTAxStructure
                    ' The hoop settings come from the CCCSTA entry at the hoop polygon's StaRec.
                    hoopSta = SetDataClass.SetCCCsta(JobData.CCCSTA(hoopStaRec))

                    RemoveSpaces(hoopSta.TPat)
                    bottomPattern = RemoveSpaces(hoopSta.BPat)
                    ' The frame search runs only when BPat, with spaces removed, is neither B nor
                    ' P.
                    If Not (bottomPattern = "B" Or bottomPattern = "P") Then

                        ' hoopMatrix is built the same way as axisMatrix, but from the hoop
                        ' polygon's start and end, using the same rot vector. yVec and xVec keep
                        ' their unnormalised values and serve only in the zero tests on face
                        ' normals.
                        hoopMatrix = New Double(4, 4) {}
                        hoopMatrix(3, 1) = (hoopEndX - hoopStartX)
                        hoopMatrix(3, 2) = (hoopEndY - hoopStartY)
                        hoopMatrix(3, 3) = (hoopEndZ - hoopStartZ)

                        yVecX = rotY * hoopMatrix(3, 3) - rotZ * hoopMatrix(3, 2)
                        yVecY = rotZ * hoopMatrix(3, 1) - rotX * hoopMatrix(3, 3)
                        yVecZ = rotX * hoopMatrix(3, 2) - rotY * hoopMatrix(3, 1)
                        If yVecY < 0 Then
                            yVecX = -yVecX
                            yVecY = -yVecY
                            yVecZ = -yVecZ
                        End If

                        xVecX = yVecY * hoopMatrix(3, 3) - yVecZ * hoopMatrix(3, 2)
                        xVecY = yVecZ * hoopMatrix(3, 1) - yVecX * hoopMatrix(3, 3)
                        xVecZ = yVecX * hoopMatrix(3, 2) - yVecY * hoopMatrix(3, 1)
                        If xVecX < 0 Then
                            xVecX = -xVecX
                            xVecY = -xVecY
                            xVecZ = -xVecZ
                        End If

                        hoopMatrix(1, 1) = xVecX
                        hoopMatrix(1, 2) = xVecY
                        hoopMatrix(1, 3) = xVecZ
                        hoopMatrix(2, 1) = yVecX
                        hoopMatrix(2, 2) = yVecY
                        hoopMatrix(2, 3) = yVecZ

                        row = 1
                        Do While row <= 3
                            work = Math.Sqrt(hoopMatrix(row, 1) * hoopMatrix(row, 1) + hoopMatrix(row, 2) * hoopMatrix(row, 2) + hoopMatrix(row, 3) * hoopMatrix(row, 3))
                            hoopMatrix(row, 1) = hoopMatrix(row, 1) / work
                            hoopMatrix(row, 2) = hoopMatrix(row, 2) / work
                            hoopMatrix(row, 3) = hoopMatrix(row, 3) / work
                            row = row + 1
                        Loop

                        hoopMatrix(1, 4) = -(hoopStartX * hoopMatrix(1, 1) + hoopStartY * hoopMatrix(1, 2) + hoopStartZ * hoopMatrix(1, 3))
                        hoopMatrix(2, 4) = -(hoopStartX * hoopMatrix(2, 1) + hoopStartY * hoopMatrix(2, 2) + hoopStartZ * hoopMatrix(2, 3))
                        hoopMatrix(3, 4) = -(hoopStartX * hoopMatrix(3, 1) + hoopStartY * hoopMatrix(3, 2) + hoopStartZ * hoopMatrix(3, 3))

                        ' Slot 0 takes the hoop start point. Slot 1 takes the hoop's unit local Y
                        ' row, and slot 2 its unit local X row.
                        hoopFrame(0).X = hoopStartX
                        hoopFrame(0).Y = hoopStartY
                        hoopFrame(0).Z = hoopStartZ
                        hoopFrame(1).X = hoopMatrix(2, 1)
                        hoopFrame(1).Y = hoopMatrix(2, 2)
                        hoopFrame(1).Z = hoopMatrix(2, 3)
                        hoopFrame(2).X = hoopMatrix(1, 1)
                        hoopFrame(2).Y = hoopMatrix(1, 2)
                        hoopFrame(2).Z = hoopMatrix(1, 3)

                        ' The side extremes start at opposite sentinels, so the first point that
                        ' qualifies sets both the least and the greatest value.
                        sideMinY = Double.MaxValue
                        sideMaxY = Double.MinValue
                        sideMinX = Double.MaxValue
                        sideMaxX = Double.MinValue

                        hoopSolid = 1
                        Do While hoopSolid <= hoopSolidCount 'Polygonにふく部材
                            pointCount = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).PointNum

                            ' Only solids with exactly 8 points are searched. Solids with -1 or
                            ' any other count are skipped.
                            If Not pointCount = -1 Then
                                If pointCount = 8 Then
                                    ' 3D
                                    face = 0
                                    ' Six faces are read from the 8 points using the table below.
                                    ' Each face is P1 to P4, and its normal comes from the P1→P2
                                    ' edge crossed with the P1→P3 edge.
                                    Do
                                        Select Case face
                                            Case 0
                                                faceP1 = 1
                                                faceP2 = 2
                                                faceP3 = 4
                                                faceP4 = 3
                                            Case 1
                                                faceP1 = 1
                                                faceP2 = 5
                                                faceP3 = 2
                                                faceP4 = 6
                                            Case 2
                                                faceP1 = 2
                                                faceP2 = 6
                                                faceP3 = 3
                                                faceP4 = 7
                                            Case 3
                                                faceP1 = 3
                                                faceP2 = 7
                                                faceP3 = 4
                                                faceP4 = 8
                                            Case 4
                                                faceP1 = 4
                                                faceP2 = 8
                                                faceP3 = 1
                                                faceP4 = 5
                                            Case 5
                                                faceP1 = 5
                                                faceP2 = 8
                                                faceP3 = 6
                                                faceP4 = 7
                                        End Select

                                        edge1X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                        edge1Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                        edge1Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z
                                        edge2X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                        edge2Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                        edge2Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z - JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z

                                        ' faceA..faceC is edge1 × edge2 and faceD is minus the
                                        ' normal dotted with P1. Every point on the face plane
                                        ' therefore gives faceA·x + faceB·y + faceC·z + faceD = 0.
                                        faceA = edge1Y * edge2Z - edge1Z * edge2Y
                                        faceB = edge1Z * edge2X - edge1X * edge2Z
                                        faceC = edge1X * edge2Y - edge1Y * edge2X
                                        faceD = -(faceA * JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x + faceB * JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y + faceC * JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z)

                                        ' A face is kept only when its normal is at right angles
                                        ' to the hoop axis, to within 0.00001, meaning the face
                                        ' runs along the hoop.
                                        If Math.Abs(faceA * (hoopEndX - hoopStartX) + faceB * (hoopEndY - hoopStartY) + faceC * (hoopEndZ - hoopStartZ)) < 0.00001 Then

                                            ' Here the normal is also at right angles to local Y.
                                            ' The face must then lie at hoopWidth1/2 from the hoop
                                            ' start, to within 0.00001. Its four corners update
                                            ' the least and greatest local Y, and the matching
                                            ' points go to slots 3 and 4.
                                            If Math.Abs(faceA * yVecX + faceB * yVecY + faceC * yVecZ) < 0.00001 Then

                                                If Math.Abs(Math.Abs(CoordTool.PlanePointDist(faceA, faceB, faceC, faceD, hoopStartX, hoopStartY, hoopStartZ)) - hoopWidth1 / 2) < 0.00001 Then
                                                    ' dist is the corner's local Y: row 2 of hoopMatrix
                                                    ' dotted with the point, plus the column-4 offset,
                                                    ' which measures it from the hoop start.
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x * hoopMatrix(2, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y * hoopMatrix(2, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z * hoopMatrix(2, 3) + hoopMatrix(2, 4)
                                                    If sideMinY > dist Then
                                                        sideMinY = dist
                                                        hoopFrame(3).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                                        hoopFrame(3).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                                        hoopFrame(3).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z
                                                    End If
                                                    If sideMaxY < dist Then
                                                        sideMaxY = dist
                                                        hoopFrame(4).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                                        hoopFrame(4).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                                        hoopFrame(4).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x * hoopMatrix(2, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y * hoopMatrix(2, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z * hoopMatrix(2, 3) + hoopMatrix(2, 4)
                                                    If sideMinY > dist Then
                                                        sideMinY = dist
                                                        hoopFrame(3).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x
                                                        hoopFrame(3).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y
                                                        hoopFrame(3).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z
                                                    End If
                                                    If sideMaxY < dist Then
                                                        sideMaxY = dist
                                                        hoopFrame(4).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x
                                                        hoopFrame(4).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y
                                                        hoopFrame(4).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x * hoopMatrix(2, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y * hoopMatrix(2, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z * hoopMatrix(2, 3) + hoopMatrix(2, 4)
                                                    If sideMinY > dist Then
                                                        sideMinY = dist
                                                        hoopFrame(3).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x
                                                        hoopFrame(3).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y
                                                        hoopFrame(3).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z
                                                    End If
                                                    If sideMaxY < dist Then
                                                        sideMaxY = dist
                                                        hoopFrame(4).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x
                                                        hoopFrame(4).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y
                                                        hoopFrame(4).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x * hoopMatrix(2, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y * hoopMatrix(2, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z * hoopMatrix(2, 3) + hoopMatrix(2, 4)
                                                    If sideMinY > dist Then
                                                        sideMinY = dist
                                                        hoopFrame(3).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x
                                                        hoopFrame(3).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y
                                                        hoopFrame(3).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z
                                                    End If
                                                    If sideMaxY < dist Then
                                                        sideMaxY = dist
                                                        hoopFrame(4).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x
                                                        hoopFrame(4).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y
                                                        hoopFrame(4).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z
                                                    End If
                                                End If


                                            ElseIf Math.Abs(faceA * xVecX + faceB * xVecY + faceC * xVecZ) < 0.00001 Then
                                                ' Here the normal is at right angles to local X
                                                ' instead. The face must lie at hoopWidth2/2, and
                                                ' its corners update the local X extremes, measured
                                                ' with row 1, into slots 5 and 6.
                                                If Math.Abs(Math.Abs(CoordTool.PlanePointDist(faceA, faceB, faceC, faceD, hoopStartX, hoopStartY, hoopStartZ)) - hoopWidth2 / 2) < 0.00001 Then
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x * hoopMatrix(1, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y * hoopMatrix(1, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z * hoopMatrix(1, 3) + hoopMatrix(1, 4)
                                                    If sideMinX > dist Then
                                                        sideMinX = dist
                                                        hoopFrame(5).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                                        hoopFrame(5).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                                        hoopFrame(5).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z
                                                    End If
                                                    If sideMaxX < dist Then
                                                        sideMaxX = dist
                                                        hoopFrame(6).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).x
                                                        hoopFrame(6).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).y
                                                        hoopFrame(6).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP1).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x * hoopMatrix(1, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y * hoopMatrix(1, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z * hoopMatrix(1, 3) + hoopMatrix(1, 4)
                                                    If sideMinX > dist Then
                                                        sideMinX = dist
                                                        hoopFrame(5).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x
                                                        hoopFrame(5).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y
                                                        hoopFrame(5).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z
                                                    End If
                                                    If sideMaxX < dist Then
                                                        sideMaxX = dist
                                                        hoopFrame(6).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).x
                                                        hoopFrame(6).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).y
                                                        hoopFrame(6).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP2).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x * hoopMatrix(1, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y * hoopMatrix(1, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z * hoopMatrix(1, 3) + hoopMatrix(1, 4)
                                                    If sideMinX > dist Then
                                                        sideMinX = dist
                                                        hoopFrame(5).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x
                                                        hoopFrame(5).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y
                                                        hoopFrame(5).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z
                                                    End If
                                                    If sideMaxX < dist Then
                                                        sideMaxX = dist
                                                        hoopFrame(6).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).x
                                                        hoopFrame(6).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).y
                                                        hoopFrame(6).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP3).z
                                                    End If
                                                    dist = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x * hoopMatrix(1, 1) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y * hoopMatrix(1, 2) + JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z * hoopMatrix(1, 3) + hoopMatrix(1, 4)
                                                    If sideMinX > dist Then
                                                        sideMinX = dist
                                                        hoopFrame(5).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x
                                                        hoopFrame(5).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y
                                                        hoopFrame(5).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z
                                                    End If
                                                    If sideMaxX < dist Then
                                                        sideMaxX = dist
                                                        hoopFrame(6).X = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).x
                                                        hoopFrame(6).Y = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).y
                                                        hoopFrame(6).Z = JobData.PolygonArray(hoopPolyIndex).Solids(hoopSolid).Points(faceP4).z
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' face runs from 0 to 5, with one pass for each entry in
                                        ' the face table.
                                        face = face + 1
                                    Loop While face <= 5

                                End If
                            End If
                            hoopSolid = hoopSolid + 1
                        Loop
                    End If

                End If

                ' pointNum chooses how the hoop is handled: -1 for a solid with no point list, 8
                ' for a box. Solids with any other count add nothing.
                pointNum = polygon.Solids(solidNo).PointNum
                If pointNum = -1 Then
                    ' Both clearances are reset to the plate's M side for this solid. The 8-point
                    ' path later replaces them per quadrant through SetBoundaryByQuadrant.
                    _clearance = _cornerPlate.M
                    _offsetY = _cornerPlate.M
                    ' A hoop is added when PointFlag is zero or more and PointNot is False. HaiRec
                    ' is made negative here and positive in the 8-point path, so its sign shows
                    ' which path last added a hoop.
                    If polygon.Solids(solidNo).PointFlag >= 0 And Not (polygon.Solids(solidNo).PointNot) Then
                        'フープがある場合
                        _detailResult.HaiRec = -Math.Abs(_detailResult.HaiRec)
                        barSize = ""
                        ' barMark takes the value returned for the bottom hoop size with spaces
                        ' removed, and barSize is handed over with it. This path adds the record
                        ' whatever barSize holds, while the 8-point path needs a positive size.
                        barMark = Detail3D.SplitNumericSuffix(RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), barSize)

                        'フープの追加
                        _detailResult.HoopStpN += 1
                        hoopNo = _detailResult.HoopStpN
                        ReDim Preserve _detailResult.HoopStps(hoopNo)
                        _detailResult.HoopStps(hoopNo) = New FileFormat.Detail3DHoopStpxStructure With {
                           .BzType = 4
                       }
                        _detailResult.HoopStps(hoopNo).HoopStpKind = 0
                        _detailResult.HoopStps(hoopNo).TekMark = barMark
                        _detailResult.HoopStps(hoopNo).Kei = barSize
                        ' Type is the hoop type string without TYPS, read as a number: XNUM 2 and
                        ' YNUM 3 give 0203, stored as 203. SpFlag is 1 only when TYPS equals S
                        ' exactly, with no space stripping. Pitch is PIT rounded by CInt.
                        _detailResult.HoopStps(hoopNo).Type = CInt(Format$(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format$(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00"))
                        _detailResult.HoopStps(hoopNo).SpFlag = CInt(IIf(FileFormat.ColumnCoreSettings.BHOOP.TYPS = "S", 1, 0))
                        _detailResult.HoopStps(hoopNo).Pitch = CInt(FileFormat.ColumnCoreSettings.BHOOP.PIT)
                        dist = Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2) / 2
                        ' For a member longer than DefaultColumnHeight, points 1 and 3 are the low
                        ' and high ends moved by _originOffset. The point pairs passed give the
                        ' start-to-end direction for point 1 and end-to-start for point 3. Points
                        ' 2 and 4 set only X, to PointFlag minus the plate's M side.
                        If Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2) > DefaultColumnHeight Then
                            'Points(1)
                            CoordTool.CalcMove3D(lowX, lowY, lowZ, startX, startY, startZ, endX, endY, endZ, _originOffset, _detailResult.HoopStps(hoopNo).Points(1).x, _detailResult.HoopStps(hoopNo).Points(1).y, _detailResult.HoopStps(hoopNo).Points(1).z)
                            _detailResult.HoopStps(hoopNo).Points(2).x = polygon.Solids(solidNo).PointFlag - _cornerPlate.M
                            'Points(3)
                            CoordTool.CalcMove3D(highX, highY, highZ, endX, endY, endZ, startX, startY, startZ, _originOffset, _detailResult.HoopStps(hoopNo).Points(3).x, _detailResult.HoopStps(hoopNo).Points(3).y, _detailResult.HoopStps(hoopNo).Points(3).z)
                            _detailResult.HoopStps(hoopNo).Points(4).x = polygon.Solids(solidNo).PointFlag - _cornerPlate.M
                        Else
                            'Points(1)
                            If highZ < startZ Then
                                _detailResult.HoopStps(hoopNo).Points(1).x = lowX
                                _detailResult.HoopStps(hoopNo).Points(1).y = lowY
                                _detailResult.HoopStps(hoopNo).Points(1).z = lowZ
                            Else
                                CoordTool.CalcMove3D(lowX, lowY, lowZ, startX, startY, startZ, endX, endY, endZ, _originOffset, _detailResult.HoopStps(hoopNo).Points(1).x, _detailResult.HoopStps(hoopNo).Points(1).y, _detailResult.HoopStps(hoopNo).Points(1).z)
                            End If
                            _detailResult.HoopStps(hoopNo).Points(2).x = polygon.Solids(solidNo).PointFlag - _cornerPlate.M
                            'Points(3)
                            If highZ < startZ Then
                                _detailResult.HoopStps(hoopNo).Points(3).x = highX
                                _detailResult.HoopStps(hoopNo).Points(3).y = highY
                                _detailResult.HoopStps(hoopNo).Points(3).z = highZ
                            Else
                                CoordTool.CalcMove3D(highX, highY, highZ, endX, endY, endZ, startX, startY, startZ, _originOffset, _detailResult.HoopStps(hoopNo).Points(3).x, _detailResult.HoopStps(hoopNo).Points(3).y, _detailResult.HoopStps(hoopNo).Points(3).z)
                            End If
                            _detailResult.HoopStps(hoopNo).Points(4).x = polygon.Solids(solidNo).PointFlag - _cornerPlate.M
                        End If
                        ' With no counted TSIN bars, four points go to AppendHoopPoints with an
                        ' angle of 0. Slots 0 and 2 are the low and high ends in local
                        ' coordinates. Slots 1 and 3 carry PointFlag minus M in X, with their Z
                        ' set to endZ and startZ, which are the box top and bottom.
                        If coreBarCount = 0 Then
                            'フープからはなす(3DC)
                            hoopPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}

                            CoordTool.Observation(lowX, lowY, lowZ, axisMatrix, hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z)
                            hoopPoints(1).X = polygon.Solids(solidNo).PointFlag - _cornerPlate.M

                            CoordTool.Observation(highX, highY, highZ, axisMatrix, hoopPoints(2).X, hoopPoints(2).Y, hoopPoints(2).Z)
                            hoopPoints(3).X = polygon.Solids(solidNo).PointFlag - _cornerPlate.M

                            hoopPoints(1).Z = endZ
                            hoopPoints(3).Z = startZ
                            ' 3DC
                            AppendHoopPoints(4, 0, axisMatrix, inverseMatrix, startIndex, hoopPoints, hoopFrame, _detailResult, hoopCount, 3)
                        Else
                            ' With counted TSIN bars, the same points go to BuildSubHoopShapes.
                            ' The only difference is that slot 1's Z holds the straight
                            ' low-to-high distance instead of endZ.
                            hoopPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}

                            CoordTool.Observation(lowX, lowY, lowZ, axisMatrix, hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z)
                            hoopPoints(1).X = polygon.Solids(solidNo).PointFlag - _cornerPlate.M
                            CoordTool.Observation(highX, highY, highZ, axisMatrix, hoopPoints(2).X, hoopPoints(2).Y, hoopPoints(2).Z)
                            hoopPoints(3).X = polygon.Solids(solidNo).PointFlag - _cornerPlate.M

                            hoopPoints(1).Z = Math.Sqrt((highX - lowX) * (highX - lowX) + (highY - lowY) * (highY - lowY) + (highZ - lowZ) * (highZ - lowZ))
                            hoopPoints(3).Z = startZ
                            ' 3DC
                            BuildSubHoopShapes(4, 0, axisMatrix, inverseMatrix, startIndex, hoopPoints, hoopFrame, _detailResult, hoopCount, 3)

                        End If

                    End If
                ElseIf pointNum = 8 Then
                    ' An 8-point solid adds hoops unless PointNot is set. PointFlag is not checked
                    ' on this path.
                    If Not (polygon.Solids(solidNo).PointNot) Then
                        'フープがある場合
                        _detailResult.HaiRec = Math.Abs(_detailResult.HaiRec)
                        barSize = ""
                        barMark = Detail3D.SplitNumericSuffix(RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), barSize)
                        ' A hoop record is added only when the bottom hoop size has a positive
                        ' numeric part. The inset corners further on are computed either way.
                        If Val(barSize) > 0 Then

                            'フープの追加
                            _detailResult.HoopStpN += 1
                            hoopNo2 = _detailResult.HoopStpN
                            ReDim Preserve _detailResult.HoopStps(hoopNo2)
                            _detailResult.HoopStps(hoopNo2) = New FileFormat.Detail3DHoopStpxStructure With {
                                .BzType = 4
                            }
                            _detailResult.HoopStps(hoopNo2).HoopStpKind = 0
                            _detailResult.HoopStps(hoopNo2).TekMark = barMark
                            _detailResult.HoopStps(hoopNo2).Kei = barSize
                            _detailResult.HoopStps(hoopNo2).Type = CInt(Format$(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format$(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00"))
                            _detailResult.HoopStps(hoopNo2).SpFlag = CInt(IIf(FileFormat.ColumnCoreSettings.BHOOP.TYPS = "S", 1, 0))
                            _detailResult.HoopStps(hoopNo2).Pitch = CInt(FileFormat.ColumnCoreSettings.BHOOP.PIT)
                            ' The moved ends feed work and planeD here, and lowerX/Y/Z and
                            ' upperX/Y/Z are then turned into the local coordinates of the moved
                            ' low and high points.
                            If Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2) > DefaultColumnHeight Then
                                CoordTool.CalcMove3D(lowX, lowY, lowZ, startX, startY, startZ, endX, endY, endZ, _originOffset, workX, workY, workZ)
                                lowerX = workX
                                lowerY = workY
                                lowerZ = workZ
                                CoordTool.CalcMove3D(highX, highY, highZ, endX, endY, endZ, startX, startY, startZ, _originOffset, workX, workY, workZ)
                                upperX = workX
                                upperY = workY
                                upperZ = workZ
                                ' barRadius is half of what ToLargerBarSize returns for the
                                ' numeric size. It is added to the clearances when the corners are
                                ' pulled in from the section faces.
                                barRadius = Detail3D.ToLargerBarSize(Val(barSize)) / 2

                                work = -(axisMatrix(3, 1) * lowerX + axisMatrix(3, 2) * lowerY + axisMatrix(3, 3) * lowerZ)
                                planeD = -(axisMatrix(3, 1) * upperX + axisMatrix(3, 2) * upperY + axisMatrix(3, 3) * upperZ)

                                hoopPoints = New Detail3D.Polygon3DStructure_Dbl(7) {}
                                ' Wrapping the arguments in parentheses passes them by value.
                                ' Observation reads the model-space values and writes the local
                                ' ones back into the same variables.
                                CoordTool.Observation((lowerX), (lowerY), (lowerZ), axisMatrix, lowerX, lowerY, lowerZ)
                                CoordTool.Observation((upperX), (upperY), (upperZ), axisMatrix, upperX, upperY, upperZ)

                                ' Quadrants 0 to 3 take the signs (-,-), (+,-), (+,+) and (-,+),
                                ' going round the section in that order. SetBoundaryByQuadrant is
                                ' called first with _clearance and _offsetY. Example with both
                                ' clearances at 40: width1 600, width2 500 and radius 8 give 300 -
                                ' 48 = 252 in X and 250 - 48 = 202 in Y, so quadrant 0 is local
                                ' (-252, -202).
                                quadrant = 0
                                Do While quadrant <= 3
                                    SetBoundaryByQuadrant(quadrant, _cornerPlate, _clearance, _offsetY)
                                    Select Case quadrant
                                        Case 0
                                            signX = -1
                                            signY = -1
                                        Case 1
                                            signX = 1
                                            signY = -1
                                        Case 2
                                            signX = 1
                                            signY = 1
                                        Case 3
                                            signX = -1
                                            signY = 1
                                    End Select
                                    ' Each local corner is mapped back to model coordinates
                                    ' through inverseMatrix before it is stored. The upper corner
                                    ' goes four slots after the lower one.
                                    CoordTool.Observation(lowerX + (width1 / 2 - (_clearance + barRadius)) * signX, lowerY + (width2 / 2 - (_offsetY + barRadius)) * signY, lowerZ, inverseMatrix, workX, workY, workZ)
                                    hoopPoints(quadrant).X = workX
                                    hoopPoints(quadrant).Y = workY
                                    hoopPoints(quadrant).Z = workZ
                                    CoordTool.Observation(upperX + (width1 / 2 - (_clearance + barRadius)) * signX, upperY + (width2 / 2 - (_offsetY + barRadius)) * signY, upperZ, inverseMatrix, workX, workY, workZ)
                                    hoopPoints(quadrant + 4).X = workX
                                    hoopPoints(quadrant + 4).Y = workY
                                    hoopPoints(quadrant + 4).Z = workZ
                                    quadrant = quadrant + 1
                                Loop

                                dist = Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2) / 2
                                ' hoopPoints 0 to 7 are copied into the record's 1-based Points 1
                                ' to 8.
                                pointNo = 1
                                Do While pointNo <= 8

                                    _detailResult.HoopStps(hoopNo2).Points(pointNo).x = hoopPoints(pointNo - 1).X
                                    _detailResult.HoopStps(hoopNo2).Points(pointNo).y = hoopPoints(pointNo - 1).Y
                                    _detailResult.HoopStps(hoopNo2).Points(pointNo).z = hoopPoints(pointNo - 1).Z

                                    pointNo = pointNo + 1
                                Loop
                            Else
                                ' A shorter member takes its hoop points from the solid's own
                                ' edges. The from and to points are the low and high ends, moved
                                ' by _originOffset unless the top lies under the bottom.
                                If highZ < startZ Then
                                    fromX = lowX
                                    fromY = lowY
                                    fromZ = lowZ
                                    toX = highX
                                    toY = highY
                                    toZ = highZ
                                Else
                                    CoordTool.CalcMove3D(lowX, lowY, lowZ, startX, startY, startZ, endX, endY, endZ, _originOffset, workX, workY, workZ)
                                    fromX = workX
                                    fromY = workY
                                    fromZ = workZ
                                    CoordTool.CalcMove3D(highX, highY, highZ, endX, endY, endZ, startX, startY, startZ, _originOffset, workX, workY, workZ)
                                    toX = workX
                                    toY = workY
                                    toZ = workZ
                                End If
                                ' work and planeD are the axis-normal plane constants through the
                                ' from and to points. They must be taken before the loop, because
                                ' toX..toZ are reused as scratch inside it.
                                work = -(axisMatrix(3, 1) * fromX + axisMatrix(3, 2) * fromY + axisMatrix(3, 3) * fromZ)
                                planeD = -(axisMatrix(3, 1) * toX + axisMatrix(3, 2) * toY + axisMatrix(3, 3) * toZ)
                                hoopPoints = New Detail3D.Polygon3DStructure_Dbl(7) {}

                                ' Edge e joins solid points e+1 and e+5, and its crossings with
                                ' the two planes become hoopPoints e and e+4. Both CalcMove3D
                                ' calls here pass a distance of 0, where the later loop passes the
                                ' clearances times dirX and dirY.
                                edgeNo = 0
                                Do While edgeNo <= 3
                                    CoordTool.CalcCrossLinePlane(polygon.Solids(solidNo).Points(1 + edgeNo).x, polygon.Solids(solidNo).Points(1 + edgeNo).y, polygon.Solids(solidNo).Points(1 + edgeNo).z, polygon.Solids(solidNo).Points(5 + edgeNo).x, polygon.Solids(solidNo).Points(5 + edgeNo).y, polygon.Solids(solidNo).Points(5 + edgeNo).z, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), work, workX, workY, workZ)
                                    dirX = -Math.Sign(workX * axisMatrix(1, 1) + workY * axisMatrix(1, 2) + workZ * axisMatrix(1, 3) + axisMatrix(1, 4))
                                    dirY = -Math.Sign(workX * axisMatrix(2, 1) + workY * axisMatrix(2, 2) + workZ * axisMatrix(2, 3) + axisMatrix(2, 4))
                                    CoordTool.CalcMove3D(workX, workY, workZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), 0, toX, toY, toZ)
                                    CoordTool.CalcMove3D(toX, toY, toZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), 0, hoopPoints(edgeNo).X, hoopPoints(edgeNo).Y, hoopPoints(edgeNo).Z)
                                    CoordTool.CalcCrossLinePlane(polygon.Solids(solidNo).Points(1 + edgeNo).x, polygon.Solids(solidNo).Points(1 + edgeNo).y, polygon.Solids(solidNo).Points(1 + edgeNo).z, polygon.Solids(solidNo).Points(5 + edgeNo).x, polygon.Solids(solidNo).Points(5 + edgeNo).y, polygon.Solids(solidNo).Points(5 + edgeNo).z, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD, workX, workY, workZ)
                                    dirX = -Math.Sign(workX * axisMatrix(1, 1) + workY * axisMatrix(1, 2) + workZ * axisMatrix(1, 3) + axisMatrix(1, 4))
                                    dirY = -Math.Sign(workX * axisMatrix(2, 1) + workY * axisMatrix(2, 2) + workZ * axisMatrix(2, 3) + axisMatrix(2, 4))
                                    CoordTool.CalcMove3D(workX, workY, workZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), 0, toX, toY, toZ)
                                    CoordTool.CalcMove3D(toX, toY, toZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), 0, hoopPoints(edgeNo + 4).X, hoopPoints(edgeNo + 4).Y, hoopPoints(edgeNo + 4).Z)

                                    edgeNo = edgeNo + 1
                                Loop

                                dist = Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2) / 2
                                pointNo2 = 1
                                Do While pointNo2 <= 8

                                    _detailResult.HoopStps(hoopNo2).Points(pointNo2).x = hoopPoints(pointNo2 - 1).X
                                    _detailResult.HoopStps(hoopNo2).Points(pointNo2).y = hoopPoints(pointNo2 - 1).Y
                                    _detailResult.HoopStps(hoopNo2).Points(pointNo2).z = hoopPoints(pointNo2 - 1).Z

                                    pointNo2 = pointNo2 + 1
                                Loop

                            End If
                        End If

                        'ポリゴンからみつける
                        work = -(axisMatrix(3, 1) * lowX + axisMatrix(3, 2) * lowY + axisMatrix(3, 3) * lowZ)
                        planeD = -(axisMatrix(3, 1) * highX + axisMatrix(3, 2) * highY + axisMatrix(3, 3) * highZ)
                        hoopPoints = New Detail3D.Polygon3DStructure_Dbl(7) {}


                        edgeNo2 = 0
                        Do While edgeNo2 <= 3
                            ' SetBoundaryByQuadrant receives the edge number as its quadrant
                            ' number, together with _clearance and _offsetY, before that edge is
                            ' placed.
                            SetBoundaryByQuadrant(edgeNo2, _cornerPlate, _clearance, _offsetY)
                            CoordTool.CalcCrossLinePlane(polygon.Solids(solidNo).Points(1 + edgeNo2).x, polygon.Solids(solidNo).Points(1 + edgeNo2).y, polygon.Solids(solidNo).Points(1 + edgeNo2).z, polygon.Solids(solidNo).Points(5 + edgeNo2).x, polygon.Solids(solidNo).Points(5 + edgeNo2).y, polygon.Solids(solidNo).Points(5 + edgeNo2).z, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), work, workX, workY, workZ)
                            ' dirX and dirY are minus the sign of the hit's local X and Y, so they
                            ' point back toward the axis. With both clearances at 40, a hit at
                            ' local (300, 250) ends up at (260, 210). A local coordinate of
                            ' exactly 0 gives sign 0, so that axis gets no shift.
                            dirX = -Math.Sign(workX * axisMatrix(1, 1) + workY * axisMatrix(1, 2) + workZ * axisMatrix(1, 3) + axisMatrix(1, 4))
                            dirY = -Math.Sign(workX * axisMatrix(2, 1) + workY * axisMatrix(2, 2) + workZ * axisMatrix(2, 3) + axisMatrix(2, 4))
                            CoordTool.CalcMove3D(workX, workY, workZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), _clearance * dirX, shiftX, shiftY, shiftZ)
                            CoordTool.CalcMove3D(shiftX, shiftY, shiftZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), _offsetY * dirY, hoopPoints(edgeNo2).X, hoopPoints(edgeNo2).Y, hoopPoints(edgeNo2).Z)

                            CoordTool.CalcCrossLinePlane(polygon.Solids(solidNo).Points(1 + edgeNo2).x, polygon.Solids(solidNo).Points(1 + edgeNo2).y, polygon.Solids(solidNo).Points(1 + edgeNo2).z, polygon.Solids(solidNo).Points(5 + edgeNo2).x, polygon.Solids(solidNo).Points(5 + edgeNo2).y, polygon.Solids(solidNo).Points(5 + edgeNo2).z, axisMatrix(3, 1), axisMatrix(3, 2), axisMatrix(3, 3), planeD, workX, workY, workZ)
                            dirX = -Math.Sign(workX * axisMatrix(1, 1) + workY * axisMatrix(1, 2) + workZ * axisMatrix(1, 3) + axisMatrix(1, 4))
                            dirY = -Math.Sign(workX * axisMatrix(2, 1) + workY * axisMatrix(2, 2) + workZ * axisMatrix(2, 3) + axisMatrix(2, 4))
                            CoordTool.CalcMove3D(workX, workY, workZ, 0, 0, 0, axisMatrix(1, 1), axisMatrix(1, 2), axisMatrix(1, 3), _clearance * dirX, shiftX, shiftY, shiftZ)
                            CoordTool.CalcMove3D(shiftX, shiftY, shiftZ, 0, 0, 0, axisMatrix(2, 1), axisMatrix(2, 2), axisMatrix(2, 3), _offsetY * dirY, hoopPoints(edgeNo2 + 4).X, hoopPoints(edgeNo2 + 4).Y, hoopPoints(edgeNo2 + 4).Z)
                            edgeNo2 = edgeNo2 + 1
                        Loop

                        ' The inset corners are read in local coordinates and reduced to sizes.
                        ' Slot 1's X and Y are the lower side lengths from corner 0 to 1 and from
                        ' 0 to 3, measured in the local XY plane. Slot 3's X and Y are the upper
                        ' side lengths from 4 to 5 and from 4 to 7.
                        If coreBarCount = 0 Then
                            'フープからはなす(3DC)
                            Dim obs0X As Double
                            Dim obs0Y As Double
                            Dim obs0Z As Double
                            Dim obs1X As Double
                            Dim obs1Y As Double
                            Dim obs1Z As Double
                            Dim obs3X As Double
                            Dim obs3Y As Double
                            Dim obs3Z As Double
                            Dim obs4X As Double
                            Dim obs4Y As Double
                            Dim obs4Z As Double
                            Dim obs5X As Double
                            Dim obs5Y As Double
                            Dim obs5Z As Double
                            Dim obs7X As Double
                            Dim obs7Y As Double
                            Dim obs7Z As Double

                            CoordTool.Observation(hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z, axisMatrix, obs0X, obs0Y, obs0Z)
                            CoordTool.Observation(hoopPoints(1).X, hoopPoints(1).Y, hoopPoints(1).Z, axisMatrix, obs1X, obs1Y, obs1Z)
                            CoordTool.Observation(hoopPoints(3).X, hoopPoints(3).Y, hoopPoints(3).Z, axisMatrix, obs3X, obs3Y, obs3Z)
                            CoordTool.Observation(hoopPoints(4).X, hoopPoints(4).Y, hoopPoints(4).Z, axisMatrix, obs4X, obs4Y, obs4Z)

                            CoordTool.Observation(hoopPoints(5).X, hoopPoints(5).Y, hoopPoints(5).Z, axisMatrix, obs5X, obs5Y, obs5Z)
                            CoordTool.Observation(hoopPoints(7).X, hoopPoints(7).Y, hoopPoints(7).Z, axisMatrix, obs7X, obs7Y, obs7Z)

                            hoopPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}
                            ' Slots 0 and 2 are the low and high ends in local coordinates.
                            ' Corners 2 and 6 are never read, since two sides from one corner give
                            ' both sizes.
                            CoordTool.Observation(lowX, lowY, lowZ, axisMatrix, hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z)
                            hoopPoints(1).X = CoordTool.PointPointDist(obs0X, obs0Y, obs1X, obs1Y)
                            hoopPoints(1).Y = CoordTool.PointPointDist(obs0X, obs0Y, obs3X, obs3Y)
                            CoordTool.Observation(highX, highY, highZ, axisMatrix, hoopPoints(2).X, hoopPoints(2).Y, hoopPoints(2).Z)
                            hoopPoints(3).X = CoordTool.PointPointDist(obs4X, obs4Y, obs5X, obs5Y)
                            hoopPoints(3).Y = CoordTool.PointPointDist(obs4X, obs4Y, obs7X, obs7Y)

                            ' As on the no-list path, the Z of slots 1 and 3 carry the box top and
                            ' bottom. The angle passed here is AngleRC, not 0.
                            hoopPoints(1).Z = endZ
                            hoopPoints(3).Z = startZ

                            AppendHoopPoints(4, FileFormat.PilePlanHatch.AngleRC, axisMatrix, inverseMatrix, startIndex, hoopPoints, hoopFrame, _detailResult, hoopCount, 3)
                        Else
                            ' The same reduction feeds BuildSubHoopShapes. The only difference is
                            ' that slot 1's Z holds the straight low-to-high length instead of the
                            ' top.
                            Dim obs0X As Double
                            Dim obs0Y As Double
                            Dim obs0Z As Double
                            Dim obs1X As Double
                            Dim obs1Y As Double
                            Dim obs1Z As Double
                            Dim obs3X As Double
                            Dim obs3Y As Double
                            Dim obs3Z As Double
                            Dim obs4X As Double
                            Dim obs4Y As Double
                            Dim obs4Z As Double
                            Dim obs5X As Double
                            Dim obs5Y As Double
                            Dim obs5Z As Double
                            Dim obs7X As Double
                            Dim obs7Y As Double
                            Dim obs7Z As Double

                            CoordTool.Observation(hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z, axisMatrix, obs0X, obs0Y, obs0Z)
                            CoordTool.Observation(hoopPoints(1).X, hoopPoints(1).Y, hoopPoints(1).Z, axisMatrix, obs1X, obs1Y, obs1Z)
                            CoordTool.Observation(hoopPoints(3).X, hoopPoints(3).Y, hoopPoints(3).Z, axisMatrix, obs3X, obs3Y, obs3Z)
                            CoordTool.Observation(hoopPoints(4).X, hoopPoints(4).Y, hoopPoints(4).Z, axisMatrix, obs4X, obs4Y, obs4Z)

                            CoordTool.Observation(hoopPoints(5).X, hoopPoints(5).Y, hoopPoints(5).Z, axisMatrix, obs5X, obs5Y, obs5Z)
                            CoordTool.Observation(hoopPoints(7).X, hoopPoints(7).Y, hoopPoints(7).Z, axisMatrix, obs7X, obs7Y, obs7Z)

                            hoopPoints = New Detail3D.Polygon3DStructure_Dbl(3) {}
                            CoordTool.Observation(lowX, lowY, lowZ, axisMatrix, hoopPoints(0).X, hoopPoints(0).Y, hoopPoints(0).Z)
                            hoopPoints(1).X = CoordTool.PointPointDist(obs0X, obs0Y, obs1X, obs1Y)
                            hoopPoints(1).Y = CoordTool.PointPointDist(obs0X, obs0Y, obs3X, obs3Y)
                            CoordTool.Observation(highX, highY, highZ, axisMatrix, hoopPoints(2).X, hoopPoints(2).Y, hoopPoints(2).Z)
                            hoopPoints(3).X = CoordTool.PointPointDist(obs4X, obs4Y, obs5X, obs5Y)
                            hoopPoints(3).Y = CoordTool.PointPointDist(obs4X, obs4Y, obs7X, obs7Y)

                            hoopPoints(1).Z = Math.Sqrt((highX - lowX) * (highX - lowX) + (highY - lowY) * (highY - lowY) + (highZ - lowZ) * (highZ - lowZ))
                            hoopPoints(3).Z = startZ

                            BuildSubHoopShapes(4, FileFormat.PilePlanHatch.AngleRC, axisMatrix, inverseMatrix, startIndex, hoopPoints, hoopFrame, _detailResult, hoopCount, 3)
                        End If
                    End If
                End If
                solidNo = solidNo + 1
            Loop

            ' Det3DRec is set to one more than Detail3D.DetailCount. This happens only for a
            ' polygon that passed every check.
            polygon.Det3DRec = Detail3D.DetailCount + 1
        End If

        ' True is returned whether or not the polygon passed. A rejected polygon leaves
        ' _detailResult as Nothing and Det3DRec unchanged.
        Return True
    End Function
End Class
End Namespace
