' Finds which polygon connected to one end block of a girder the girder's line passes through, and
' derives the pair of bounding planes that line crosses on that polygon's box or cylinder solid.
' FindPolygonIndex gathers candidate polygons from the Connect list and ranks them by the end's
' Teichaku flag. It fills the caller's GirderBracket with ComputeBoxPlanes or
' ComputeCylinderPlanes and accepts the first candidate that TestLineHitsPolygon confirms.
' FindNearestPlaneHits and FindPolygonSurfaceHits turn a line and a polygon into near and far
' plane coefficients (A, B, C, D), ranked by distance from the line's end point.
' CheckDetailVisibility and IsDetailAllowed use Detail3D.IsAborted and its progress counters to
' decide whether the current girder end is processed; several methods read the shared
' FileFormat.GirderGroupHatch, and FindPolygonIndex also overwrites FileFormat.ColumnCoreSettings
' and ColumnCoreHatch.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace GarroLor
#Region "桁端部詳細モデル生成用データクラス"
    Partial Public Class DetailGirder

        ''' <summary>
        ''' Returns the first candidate polygon, tried in the order set by the end's Teichaku flag,
        ''' whose planes can be built and whose solids the line from (SinSx, SinSy, SinSz) to
        ''' (SinEx, SinEy, SinEz) reaches. On return, bracket holds the planes built last. basePNo
        ''' and basePNo2 come back as the two RhasID polygons joined at this girder, or 0.
        ''' </summary>
        Private Shared Function FindPolygonIndex(ByVal blockNo As Integer, ByVal girderHaiRec As Integer,
                                   ByVal polygon As FileFormat.Polygon3DArrayxStructure,
                                   ByVal webRec As Integer, ByVal correctionValue As Integer, ByRef bracket As GirderBracket, Optional ByRef basePNo As Integer = 0, Optional ByRef basePNo2 As Integer = 0) As Integer
            '--------------------------------------------------------------------------------
            '       機能:ボックス詳細モデル生成の基づく、架設状態の桁の検索
            '   引数    blockNo      - I :ブロック番号（1:始点側,2:終点側）
            '           girderHaiRec - I :桁一般情報ハイレコード番号
            '           polygon      - I :立体配置情報（交差点・端点ボックスの三次元位置）
            '   戻り値: ポリゴン番号
            '--------------------------------------------------------------------------------
            Dim teichakuFlag As Integer
            Dim nodeX1, nodeY1, nodeZ1 As Integer
            Dim nodeX2, nodeY2, nodeZ2 As Integer
            Dim hit As Boolean
            Dim vecX, vecY, vecZ As Double

            ' polyNo is the result; each candidate that is tested and rejected resets it to 0.
            Dim polyNo As Integer = 0
            ' The ByRef outputs are cleared first, so a call that finds nothing returns 0 in them
            ' rather than the caller's old values.
            basePNo = 0
            basePNo2 = 0
            ' One slot per line type: poly2002 holds a KisoID polygon, poly2102 an FhasID one,
            ' poly2202 a NemaID one and poly2402 a RharID one; a later connection of the same type
            ' overwrites an earlier one.
            Dim poly2002 As Integer = 0
            Dim poly2102 As Integer = 0
            Dim poly2202 As Integer = 0
            Dim poly2402 As Integer = 0

            ' These are the girder line's start and end points, used by every hit test below and,
            ' for cylinder candidates, to derive the line's direction.
            Dim sinSx As Double = polygon.SinSx
            Dim sinSy As Double = polygon.SinSy
            Dim sinSz As Double = polygon.SinSz
            Dim sinEx As Double = polygon.SinEx
            Dim sinEy As Double = polygon.SinEy
            Dim sinEz As Double = polygon.SinEz

            Dim order() As Integer
            Dim found As Boolean, useHojo As Boolean
            Dim hojoThick As Double

            ' Block 1 takes the start-side flag and block 2 the end-side flag; any other blockNo
            ' leaves teichakuFlag at 0, so the default order is used.
            Select Case blockNo
                Case 1
                    teichakuFlag = FileFormat.GirderGroupHatch.Teichaku.St.Flag
                Case 2
                    teichakuFlag = FileFormat.GirderGroupHatch.Teichaku.En.Flag
            End Select

            ' If the current girder group has no Fugo, the whole search is skipped and the
            ' function returns 0.
            If SCLib4.RemoveSpaces(FileFormat.GirderGroupHatch.Fugo) <> "" Then
                '腹板検索
                For conNo As Integer = 1 To UBound(polygon.Connect)
                    ' Only connections on the requested block are considered; ConnectHaiRec
                    ' indexes the connected polygon in JobData.PolygonArray.
                    If polygon.Connect(conNo).BUI = blockNo Then
                        Dim conPolyNo As Integer = polygon.Connect(conNo).ConnectHaiRec

                        Select Case JobData.PolygonArray(conPolyNo).LineID
                            Case CadLineID.RhasID
                                ' Side effect: this column's station settings and hatch record
                                ' replace the shared FileFormat.ColumnCoreSettings and
                                ' ColumnCoreHatch, and they are not restored afterwards.
                                FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(JobData.PolygonArray(conPolyNo).StaRec))
                                FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(conPolyNo).HaiRec)

                                Dim cccNode1, cccNode2 As FileFormat.KEINODExStructure

                                cccNode1 = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                                cccNode2 = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)

                                Dim sgn1, sgn2, sgn3 As String

                                sgn1 = ""
                                sgn2 = ""
                                sgn3 = ""
                                ' If either end node of the column cannot be resolved, the column
                                ' is skipped and gives no base polygon.
                                If Not CalcSub.GetNodeCoordinates(cccNode1, nodeX1, nodeY1, nodeZ1, sgn1, sgn2, sgn3) Then Continue For

                                Dim cccNode11 As FileFormat.KEINODExStructure
                                cccNode11 = cccNode2

                                sgn3 = ""
                                sgn2 = ""
                                sgn1 = ""
                                If Not CalcSub.GetNodeCoordinates(cccNode11, nodeX2, nodeY2, nodeZ2, sgn3, sgn2, sgn1) Then Continue For

                                ' After this swap, node 1 is the lower end by Z.
                                If nodeZ1 > nodeZ2 Then
                                    CoordTool.SwapValue(nodeX1, nodeX2)
                                    CoordTool.SwapValue(nodeY1, nodeY2)
                                    CoordTool.SwapValue(nodeZ1, nodeZ2)
                                End If

                                ' Searches the column's own connection list for the entry that
                                ' points back at this girder; that entry's BUI tells which end of
                                ' the column the girder meets.
                                For conNo2 As Integer = 1 To UBound(JobData.PolygonArray(conPolyNo).Connect)
                                    If JobData.PolygonArray(conPolyNo).Connect(conNo2).ConnectHaiRec = girderHaiRec Then
                                        ' With BUI 1, this column becomes basePNo, and basePNo2 is
                                        ' the first RhasID polygon joined to it through a BUI 1
                                        ' entry. Otherwise this column becomes basePNo2, and
                                        ' basePNo is found through a BUI 2 entry. Example: column
                                        ' 12 reached with BUI 2, whose BUI 2 entries include
                                        ' RhasID polygon 15, gives basePNo = 15 and basePNo2 = 12.
                                        If JobData.PolygonArray(conPolyNo).Connect(conNo2).BUI = 1 Then
                                            basePNo = conPolyNo
                                            For k As Integer = 1 To UBound(JobData.PolygonArray(conPolyNo).Connect)
                                                If JobData.PolygonArray(conPolyNo).Connect(k).BUI = 1 Then
                                                    Dim tnn As Integer = JobData.PolygonArray(conPolyNo).Connect(k).ConnectHaiRec
                                                    If JobData.PolygonArray(tnn).LineID = CadLineID.RhasID Then
                                                        basePNo2 = tnn
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        Else
                                            basePNo2 = conPolyNo
                                            For k As Integer = 1 To UBound(JobData.PolygonArray(conPolyNo).Connect)
                                                If JobData.PolygonArray(conPolyNo).Connect(k).BUI = 2 Then
                                                    Dim tnn As Integer = JobData.PolygonArray(conPolyNo).Connect(k).ConnectHaiRec
                                                    If JobData.PolygonArray(tnn).LineID = CadLineID.RhasID Then
                                                        basePNo = tnn
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' Only the first entry that matches the girder is used.
                                        Exit For
                                    End If
                                Next
                            Case CadLineID.FhasID
                                poly2102 = conPolyNo
                            Case CadLineID.KisoID
                                poly2002 = conPolyNo
                            Case CadLineID.NemaID
                                poly2202 = conPolyNo
                            Case CadLineID.RharID
                                ' For RharID, the shared GirderGroupHatch is switched to this
                                ' polygon's record only long enough to read its Correction, then
                                ' put back from a clone, so later code still sees the current
                                ' girder's record.
                                Dim saveGgh As FileFormat.GGGHAIxStructure = FileFormat.GirderGroupHatch.Clone
                                FileFormat.GirderGroupHatch = SetDataClass.SearchJobDataGGhai(JobData.PolygonArray(conPolyNo).HaiRec)
                                ' A RharID polygon becomes a candidate only if its Correction
                                ' differs from correctionValue.
                                If FileFormat.GirderGroupHatch.Correction <> correctionValue Then
                                    poly2402 = conPolyNo
                                End If
                                FileFormat.GirderGroupHatch = saveGgh.Clone
                        End Select
                    End If
                Next

                ' order(1..5) lists the candidate kinds to try: 1 is the base column, 2 KisoID, 3
                ' FhasID, 4 RharID and 5 NemaID; only indices 1 to 5 are read.
                ReDim order(5)

                ' Flag 0 tries the column, then KisoID, then FhasID. Flag 1 puts FhasID before
                ' KisoID. Flag 2 starts with KisoID, then FhasID, then the column. Any other flag
                ' leaves every entry at 0, so no Case below matches and no candidate is tested.
                Select Case teichakuFlag
                    Case 0
                        order(1) = 1
                        order(2) = 2
                        order(3) = 3
                        order(4) = 4
                        order(5) = 5
                    Case 1
                        order(1) = 1
                        order(2) = 3
                        order(3) = 2
                        order(4) = 4
                        order(5) = 5
                    Case 2
                        order(1) = 2
                        order(2) = 3
                        order(3) = 1
                        order(4) = 4
                        order(5) = 5
                End Select
                For idx As Integer = 1 To 5
                    ' These are reset for each candidate so the RharID thickness never carries
                    ' over into another kind.
                    found = False
                    useHojo = False
                    hojoThick = 0.0#
                    Select Case order(idx)
                        Case 1
                            ' The base column is preferred; basePNo2 is the fallback when no
                            ' basePNo was found.
                            If basePNo > 0 Then
                                polyNo = basePNo
                            ElseIf basePNo2 > 0 Then
                                polyNo = basePNo2
                            End If
                        Case 2
                            polyNo = poly2002
                        Case 3
                            polyNo = poly2102
                        Case 4
                            polyNo = poly2402
                            ' For a RharID candidate, the hit test is repeated with the line
                            ' lowered by that polygon's Buzai2 value.
                            If poly2402 > 0 Then
                                useHojo = True
                                hojoThick = JobData.PolygonArray(poly2402).Buzai2
                            End If
                        Case 5
                            polyNo = poly2202
                    End Select
                    ' Candidates with no polygon or no solids are not tested. Only the first
                    ' solid's PointNum chooses between box planes (8 points) and cylinder planes
                    ' (-1).
                    If polyNo > 0 AndAlso JobData.PolygonArray(polyNo).SolidNum > 0 Then
                        If JobData.PolygonArray(polyNo).Solids(1).PointNum = 8 Then

                            '腹板使用
                            hit = ComputeBoxPlanes(polyNo, bracket)

                        ElseIf JobData.PolygonArray(polyNo).Solids(1).PointNum = -1 Then
                            ' Cylinder planes depend on the girder's direction, so the direction
                            ' from the start point to the end point is derived first and passed
                            ' in.
                            CoordTool.KeiVec(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, vecX, vecY, vecZ)
                            hit = ComputeCylinderPlanes(polyNo, vecX, vecY, vecZ, bracket)

                        End If
                        ' A candidate is accepted only if the planes were built and
                        ' TestLineHitsPolygon also succeeds.
                        If hit AndAlso TestLineHitsPolygon(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, polyNo, useHojo, hojoThick) Then
                            found = True
                        End If
                        ' On acceptance, polyNo and bracket are kept as they are; otherwise polyNo
                        ' is cleared and the next kind in order is tried.
                        If found Then Exit For
                        polyNo = 0
                    End If
                Next

            End If

            Return polyNo

        End Function
        ''' <summary>
        ''' Reports whether the line from start to end reaches any solid of polyNo, judged by height
        ''' only. For a cylinder, the endpoints' Z values are compared with the axis end heights.
        ''' For an 8-point solid, the Z of the line's crossing with each of four side planes is
        ''' compared with the solid's Z range; the crossing's X and Y are not compared. It returns
        ''' True at the first solid that passes.
        ''' </summary>
        Private Shared Function TestLineHitsPolygon(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByVal polyNo As Integer, Optional ByVal useHojo As Boolean = False, Optional ByVal hojoThick As Double = 0) As Boolean
            Dim c1, c2, c3 As Integer
            Dim planeA, planeB, planeC, planeD As Double
            Dim crossX, crossY, crossZ As Double
            Dim hits As Boolean = False

            Dim ox, oy, oz As Double     '頂点座標
            Dim ax, ay, az As Double
            Dim onex, oney, onez As Double
            Dim myrangez1 As Double
            Dim myrangez2 As Double

            Dim solnum1 As Integer = JobData.PolygonArray(polyNo).SolidNum
            For cnt As Integer = 1 To solnum1
                ' A PointNum of -1 marks a solid stored by two points, Points(1) and Points(2),
                ' whose Z values bound its height.
                If JobData.PolygonArray(polyNo).Solids(cnt).PointNum = -1 Then
                    myrangez1 = JobData.PolygonArray(polyNo).Solids(cnt).Points(1).z
                    myrangez2 = JobData.PolygonArray(polyNo).Solids(cnt).Points(2).z
                    hits = True
                    ' It is a hit if either endpoint's Z equals a range end within 0.00001, if
                    ' startZ lies strictly between the ends, or if endZ lies in [z1, z2). The
                    ' interval tests assume Points(1).z is the lower end. Example: with z1 = 0 and
                    ' z2 = 3000, a startZ of 3000.000005 counts through the tolerance and an endZ
                    ' of 2999 through the interval, while 3001 fails both.
                    If Not (Abs(startZ - myrangez1) < 0.00001) AndAlso
                            Not (Abs(endZ - myrangez1) < 0.00001) AndAlso
                            Not (Abs(startZ - myrangez2) < 0.00001) AndAlso
                            Not (Abs(endZ - myrangez2) < 0.00001) AndAlso
                            Not (myrangez1 < startZ And startZ < myrangez2) AndAlso
                            Not (myrangez1 <= endZ And endZ < myrangez2) Then
                        hits = False
                    End If
                Else
                    ' These are sentinels: any real Z replaces them at the first comparison, so
                    ' after the loop they hold the lowest and highest point Z.
                    myrangez1 = Double.MaxValue
                    myrangez2 = Double.MinValue
                    For cnt9 As Integer = 1 To JobData.PolygonArray(polyNo).Solids(cnt).PointNum
                        Dim pcoord9 As Double = JobData.PolygonArray(polyNo).Solids(cnt).Points(cnt9).z
                        If myrangez1 > pcoord9 Then myrangez1 = pcoord9
                        If myrangez2 < pcoord9 Then myrangez2 = pcoord9
                    Next

                    ' Each of the four faces is the plane through two consecutive points of 1 to 4
                    ' and one point of 5 to 8: (1,2,6), (2,3,7), (3,4,8) and (4,1,5).
                    For po As Integer = 1 To 4
                        Select Case po
                            Case 1
                                c1 = 1
                                c2 = 2
                                c3 = 6
                            Case 2
                                c1 = 2
                                c2 = 3
                                c3 = 7
                            Case 3
                                c1 = 3
                                c2 = 4
                                c3 = 8
                            Case 4
                                c1 = 4
                                c2 = 1
                                c3 = 5
                        End Select

                        ox = JobData.PolygonArray(polyNo).Solids(cnt).Points(c1).x
                        oy = JobData.PolygonArray(polyNo).Solids(cnt).Points(c1).y
                        oz = JobData.PolygonArray(polyNo).Solids(cnt).Points(c1).z
                        ax = JobData.PolygonArray(polyNo).Solids(cnt).Points(c2).x
                        ay = JobData.PolygonArray(polyNo).Solids(cnt).Points(c2).y
                        az = JobData.PolygonArray(polyNo).Solids(cnt).Points(c2).z
                        onex = JobData.PolygonArray(polyNo).Solids(cnt).Points(c3).x
                        oney = JobData.PolygonArray(polyNo).Solids(cnt).Points(c3).y
                        onez = JobData.PolygonArray(polyNo).Solids(cnt).Points(c3).z
                        Detail3D.ComputePlaneCoefficients(ox, oy, oz, ax, ay, az, onex, oney, onez, planeA, planeB, planeC, planeD)
                        ' A return value of -1 is treated as no crossing; any other value means
                        ' crossX, crossY and crossZ hold the crossing point.
                        If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                            hits = True

                            ' The crossing counts when its Z is within 0.00001 of either range end
                            ' or strictly between them. Example: a range of 100 to 400 accepts
                            ' crossZ values of 400.000001 and 250 but rejects 400.1.
                            If Not (Abs(crossZ - myrangez1) < 0.00001) AndAlso
                                        Not (Abs(crossZ - myrangez2) < 0.00001) AndAlso
                                        Not (myrangez1 < crossZ And crossZ < myrangez2) Then
                                hits = False
                            End If

                            If hits Then Exit For

                        End If
                        ' With useHojo, the same face is tested again against the line moved down
                        ' by hojoThick in Z, so a solid whose top lies just below the line can
                        ' still count. Example: a hojoThick of 20 turns a start Z of 520 into 500.
                        If useHojo AndAlso (CoordTool.CalcCrossLinePlane(startX, startY, startZ - hojoThick, endX, endY, endZ - hojoThick, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1) Then
                            hits = True

                            If Not (Abs(crossZ - myrangez1) < 0.00001) AndAlso
                                        Not (Abs(crossZ - myrangez2) < 0.00001) AndAlso
                                        Not (myrangez1 < crossZ And crossZ < myrangez2) Then
                                hits = False
                            End If

                            If hits Then Exit For

                        End If
                    Next
                End If
                ' The loop stops at the first solid that counts; hits stays False only if no solid
                ' did.
                If hits Then Exit For

            Next
            Return hits

        End Function
        ''' <summary>
        ''' Sets the near and far plane coefficients of polyNo's solid crossed by the line, ranked
        ''' by distance from the end point, and returns whether both were found. For an 8-point
        ''' solid it uses planes 1 to 4 already stored in bracket, so bracket must already hold this
        ''' polygon's planes. For a cylinder it builds two parallel planes at plus and minus radius.
        ''' Only the first solid's PointNum is read; any other value returns False and leaves the
        ''' outputs untouched.
        ''' </summary>
        Private Shared Function FindNearestPlaneHits(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double,
                                   ByVal polyNo As Integer, ByVal bracket As GirderBracket, ByRef nearA As Double, ByRef nearB As Double, ByRef nearC As Double, ByRef nearD As Double,
                                   ByRef farA As Double, ByRef farB As Double, ByRef farC As Double, ByRef farD As Double) As Boolean
            Dim found As Boolean = False
            Dim sunpy As Double
            Dim sunpy2 As Double
            Dim pno As Integer
            Dim pno2 As Integer
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim yc1 As Double
            Dim xc1 As Double
            Dim m1 As Double
            Dim zc1 As Double

            If JobData.PolygonArray(polyNo).SolidNum > 0 Then
                Select Case JobData.PolygonArray(polyNo).Solids(1).PointNum
                    Case 8
                        pno = 0
                        pno2 = 0
                        ' sunpy tracks the shortest and sunpy2 the longest distance from the end
                        ' point to an accepted crossing; pno and pno2 record which plane gave
                        ' each.
                        sunpy = Double.MaxValue
                        sunpy2 = Double.MinValue

                        For c As Integer = 1 To 4
                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(c), bracket.KeiB(c), bracket.KeiC(c), bracket.KeiD(c), x1, y1, z1) <> -1 Then
                                ' A crossing counts only if IsPointInsideBox accepts it with the
                                ' tolerance of 30 passed here.
                                If IsPointInsideBox(x1, y1, z1, bracket, 30) Then
                                    yc1 = Sqrt((endX - x1) * (endX - x1) + (endY - y1) * (endY - y1) + (endZ - z1) * (endZ - z1))
                                    ' The first accepted crossing sets both near and far, so a
                                    ' single hit moves both sentinels.
                                    If sunpy > yc1 Then
                                        sunpy = yc1
                                        nearA = bracket.KeiA(c)
                                        nearB = bracket.KeiB(c)
                                        nearC = bracket.KeiC(c)
                                        nearD = bracket.KeiD(c)
                                        pno = c
                                        xc1 = x1
                                        m1 = y1
                                        zc1 = z1
                                    End If
                                    If sunpy2 < yc1 Then
                                        sunpy2 = yc1
                                        farA = bracket.KeiA(c)
                                        farB = bracket.KeiB(c)
                                        farC = bracket.KeiC(c)
                                        farD = bracket.KeiD(c)
                                        pno2 = c
                                    End If
                                End If

                            End If
                        Next
                        ' Near and far must be opposite faces, two indices apart. If they are not,
                        ' far is replaced by the face opposite near: pno 3 gives 5, which wraps to
                        ' 1, and pno 2 gives 4. The replacement is kept only if the line crosses
                        ' that face, and that crossing is not checked against the box.
                        If pno <> 0 And pno2 <> 0 Then
                            If Abs(pno2 - pno) <> 2 Then
                                pno2 = pno + 2
                                If pno2 > 4 Then pno2 = pno2 - 4

                                Dim oppNo As Integer = pno2
                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(oppNo), bracket.KeiB(oppNo), bracket.KeiC(oppNo), bracket.KeiD(oppNo), x1, y1, z1) <> -1 Then
                                    yc1 = Sqrt((endX - x1) * (endX - x1) + (endY - y1) * (endY - y1) + (endZ - z1) * (endZ - z1))
                                    farA = bracket.KeiA(oppNo)
                                    farB = bracket.KeiB(oppNo)
                                    farC = bracket.KeiC(oppNo)
                                    farD = bracket.KeiD(oppNo)
                                    sunpy2 = yc1
                                End If
                            End If
                        End If

                        ' Both sentinels always move together here, so found means at least one
                        ' plane was crossed inside the box.
                        If sunpy <> Double.MaxValue And sunpy2 <> Double.MinValue Then
                            found = True
                        End If
                        If found = False Then
                            If IsPointInsideBox(xc1, m1, zc1, bracket, 30) Then
                                found = True
                            End If
                        End If
                        ' This fallback runs when no plane was crossed inside the box; it drops
                        ' the inside-box test and filters planes by angle instead.
                        If found = False Then
                            For c As Integer = 1 To 4
                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(c), bracket.KeiB(c), bracket.KeiC(c), bracket.KeiD(c), x1, y1, z1) <> -1 Then
                                    Dim vecK1 As Double = endX - startX
                                    Dim vecK2 As Double = endY - startY
                                    Dim vecK3 As Double = endZ - startZ
                                    Dim vecL1 As Double = bracket.KeiA(c)
                                    Dim vecL2 As Double = bracket.KeiB(c)
                                    Dim vecL3 As Double = bracket.KeiC(c)
                                    ' A plane is used only if the angle between its normal and the
                                    ' line direction is at most 45 degrees, that is, |cos| is at
                                    ' least cos(PI/4), about 0.7071. Example: a line along (1,0,0)
                                    ' accepts the normal (1,1,0), with cos 0.7071, and rejects
                                    ' (1,2,0), with cos 0.447.
                                    If Abs(((vecK1 * vecL1) + (vecK2 * vecL2) + (vecK3 * vecL3)) / Sqrt(vecK1 ^ 2 + vecK2 ^ 2 + vecK3 ^ 2) / Sqrt(vecL1 ^ 2 + vecL2 ^ 2 + vecL3 ^ 2)) >= Cos(PI / 4) Then
                                        yc1 = Sqrt((endX - x1) * (endX - x1) + (endY - y1) * (endY - y1) + (endZ - z1) * (endZ - z1))
                                        If sunpy > yc1 Then
                                            sunpy = yc1
                                            nearA = bracket.KeiA(c)
                                            nearB = bracket.KeiB(c)
                                            nearC = bracket.KeiC(c)
                                            nearD = bracket.KeiD(c)
                                            pno = c
                                            xc1 = x1
                                            m1 = y1
                                            zc1 = z1
                                        End If
                                        If sunpy2 < yc1 Then
                                            sunpy2 = yc1
                                            farA = bracket.KeiA(c)
                                            farB = bracket.KeiB(c)
                                            farC = bracket.KeiC(c)
                                            farD = bracket.KeiD(c)
                                            pno2 = c
                                        End If
                                    End If
                                End If

                            Next
                            ' This applies the same opposite-face correction as the first pass.
                            If pno <> 0 And pno2 <> 0 Then
                                If Abs(pno2 - pno) <> 2 Then
                                    pno2 = pno + 2
                                    If pno2 > 4 Then pno2 = pno2 - 4

                                    Dim oppNo As Integer = pno2
                                    If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(oppNo), bracket.KeiB(oppNo), bracket.KeiC(oppNo), bracket.KeiD(oppNo), x1, y1, z1) <> -1 Then
                                        yc1 = Sqrt((endX - x1) * (endX - x1) + (endY - y1) * (endY - y1) + (endZ - z1) * (endZ - z1))
                                        farA = bracket.KeiA(oppNo)
                                        farB = bracket.KeiB(oppNo)
                                        farC = bracket.KeiC(oppNo)
                                        farD = bracket.KeiD(oppNo)
                                        sunpy2 = yc1
                                    End If
                                End If
                            End If

                            If sunpy <> Double.MaxValue And sunpy2 <> Double.MinValue Then
                                found = True
                            End If

                        End If

                    Case -1
                        ' The radius is read from the first solid's PointFlag, and the axis runs
                        ' from Points(1) to Points(2).
                        Dim radius As Double = JobData.PolygonArray(polyNo).Solids(1).PointFlag
                        Dim px1 As Double
                        Dim py1 As Double
                        Dim pz1 As Double
                        Dim px2 As Double
                        Dim py2 As Double
                        Dim pz2 As Double
                        px1 = JobData.PolygonArray(polyNo).Solids(1).Points(1).x
                        py1 = JobData.PolygonArray(polyNo).Solids(1).Points(1).y
                        pz1 = JobData.PolygonArray(polyNo).Solids(1).Points(1).z
                        px2 = JobData.PolygonArray(polyNo).Solids(1).Points(2).x
                        py2 = JobData.PolygonArray(polyNo).Solids(1).Points(2).y
                        pz2 = JobData.PolygonArray(polyNo).Solids(1).Points(2).z

                        Dim vx As Double
                        Dim vy As Double
                        Dim vz As Double

                        ' v is the axis crossed with the line direction, and the plane normal is v
                        ' crossed with the axis. The normal is therefore perpendicular to the axis
                        ' and lies in the plane spanned by the axis and the line. If the line runs
                        ' parallel to the axis, both v and the normal are zero vectors.
                        vx = (py2 - py1) * (endZ - startZ) - (pz2 - pz1) * (endY - startY)
                        vy = (pz2 - pz1) * (endX - startX) - (px2 - px1) * (endZ - startZ)
                        vz = (px2 - px1) * (endY - startY) - (py2 - py1) * (endX - startX)
                        nearA = vy * (pz2 - pz1) - vz * (py2 - py1)
                        farA = nearA
                        nearB = vz * (px2 - px1) - vx * (pz2 - pz1)
                        farB = nearB
                        nearC = vx * (py2 - py1) - vy * (px2 - px1)
                        farC = nearC

                        Dim nearPointX As Double
                        Dim nearPointY As Double
                        Dim nearPointZ As Double
                        Dim farPointX As Double
                        Dim farPointY As Double
                        Dim farPointZ As Double

                        ' The near and far points are the first axis point moved by +radius and
                        ' -radius along that normal, giving two parallel planes on opposite sides
                        ' of the axis.
                        CoordTool.CalcMove3D(px1, py1, pz1, 0.0#, 0.0#, 0.0#, nearA, nearB, nearC, radius, nearPointX, nearPointY, nearPointZ)
                        CoordTool.CalcMove3D(px1, py1, pz1, 0.0#, 0.0#, 0.0#, farA, farB, farC, -radius, farPointX, farPointY, farPointZ)

                        ' Each D makes its plane pass through its own point; farD uses the near
                        ' normal, which equals the far one.
                        nearD = -(nearPointX * nearA + nearPointY * nearB + nearPointZ * nearC)
                        farD = -(farPointX * nearA + farPointY * nearB + farPointZ * nearC)

                        Dim IU41(4, 4) As Double
                        ' CalcUVNMatrix builds the local frame IU41 from the normal, v and the
                        ' first axis point; both points are expressed in that frame before the
                        ' radius check.
                        CoordTool.CalcUVNMatrix(nearA, nearB, nearC, vx, vy, vz, px1, py1, pz1, IU41)

                        Dim nearLocalX As Double
                        Dim nearLocalY As Double
                        Dim nearLocalZ As Double
                        Dim farLocalX As Double
                        Dim farLocalY As Double
                        Dim farLocalZ As Double

                        CoordTool.Observation(nearPointX, nearPointY, nearPointZ, IU41, nearLocalX, nearLocalY, nearLocalZ)
                        CoordTool.Observation(farPointX, farPointY, farPointZ, IU41, farLocalX, farLocalY, farLocalZ)

                        ' found is set only when both points' local X and Y give a distance no
                        ' greater than radius.
                        If Sqrt(nearLocalX * nearLocalX + nearLocalY * nearLocalY) <= radius And Sqrt(farLocalX * farLocalX + farLocalY * farLocalY) <= radius Then found = True
                End Select
            End If

            Return found
        End Function
        ''' <summary>
        ''' Finds the near and far planes of polyNo's 8-point solids crossed by the line, ranked by
        ''' distance from the end point, and keeps only crossings whose distance is close to the
        ''' line length. If none qualify, it falls back to a face of basePolyNo chosen by sideFlag.
        ''' bracket is a local instance, so nothing computed here reaches a caller's bracket.
        ''' Returns True when minDist and maxDist have both left their sentinels.
        ''' </summary>
        Private Shared Function FindPolygonSurfaceHits(ByVal basePolyNo As Integer, ByVal basePolygon As FileFormat.Polygon3DArrayxStructure, ByVal sideFlag As Integer,
                                   ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double,
                                   ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByVal polyNo As Integer,
                                   ByRef nearA As Double, ByRef nearB As Double, ByRef nearC As Double, ByRef nearD As Double,
                                   ByRef farA As Double, ByRef farB As Double, ByRef farC As Double, ByRef farD As Double) As Boolean
            Dim crossX, crossY, crossZ As Double
            Dim found As Boolean = False
            Dim length, minDist, maxDist As Double
            Dim bracket As New GirderBracket()
            ' length is the full start-to-end distance. Crossings are judged against it, so the
            ' accepted ones lie about one line length from the end point, near the start.
            length = Sqrt((endX - startX) * (endX - startX) + (endY - startY) * (endY - startY) + (endZ - startZ) * (endZ - startZ))
            minDist = Double.MaxValue
            maxDist = Double.MinValue
            Dim dist, limit, minDist2, maxDist2 As Double
            Dim nearNo, farNo As Integer

            For solNo As Integer = 1 To JobData.PolygonArray(polyNo).SolidNum
                ' ComputeBoxPlanes is given no solid index, so each pass builds planes from the
                ' same arguments.
                ComputeBoxPlanes(polyNo, bracket)
                If JobData.PolygonArray(polyNo).Solids(solNo).PointNum = 8 Then
                    ' The first pass tests faces 2 and 4 only.
                    For side As Integer = 2 To 4 Step 2
                        If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(side), bracket.KeiB(side), bracket.KeiC(side), bracket.KeiD(side), crossX, crossY, crossZ) <> -1 Then
                            dist = Sqrt((endX - crossX) * (endX - crossX) + (endY - crossY) * (endY - crossY) + (endZ - crossZ) * (endZ - crossZ))
                            If minDist > dist Then
                                minDist = dist
                                nearA = bracket.KeiA(side)
                                nearB = bracket.KeiB(side)
                                nearC = bracket.KeiC(side)
                                nearD = bracket.KeiD(side)
                            End If
                            If maxDist < dist Then
                                maxDist = dist
                                farA = bracket.KeiA(side)
                                farB = bracket.KeiB(side)
                                farC = bracket.KeiC(side)
                                farD = bracket.KeiD(side)
                            End If
                        End If
                    Next
                End If
            Next

            ' limit starts as Buzai1. It is replaced by CenterBottomWidth from the station record
            ' when HaiFile names one of the four station tables and StaRec is within that table,
            ' and is then doubled. Example: a CenterBottomWidth of 150 gives a limit of 300.
            limit = JobData.PolygonArray(polyNo).Buzai1
            Select Case JobData.PolygonArray(polyNo).HaiFile
                Case "FGGSTA"
                    If UBound(JobData.FGGSTA) >= JobData.PolygonArray(polyNo).StaRec Then
                        limit = JobData.FGGSTA(JobData.PolygonArray(polyNo).StaRec).CenterBottomWidth
                    End If
                Case "CFGSTA"
                    If UBound(JobData.CFGSTA) >= JobData.PolygonArray(polyNo).StaRec Then
                        limit = JobData.CFGSTA(JobData.PolygonArray(polyNo).StaRec).CenterBottomWidth
                    End If
                Case "GGGSTA"
                    If UBound(JobData.GGGSTA) >= JobData.PolygonArray(polyNo).StaRec Then
                        limit = JobData.GGGSTA(JobData.PolygonArray(polyNo).StaRec).CenterBottomWidth
                    End If
                Case "CGGSTA"
                    If UBound(JobData.CGGSTA) >= JobData.PolygonArray(polyNo).StaRec Then
                        limit = JobData.CGGSTA(JobData.PolygonArray(polyNo).StaRec).CenterBottomWidth
                    End If
            End Select
            limit = limit * 2

            ' The retry runs when either first-pass distance is more than limit away from length.
            ' With no crossing at all, the sentinels make both differences huge, so the retry
            ' runs. Example: with length 1000 and limit 300, a crossing 1200 from the end passes,
            ' while one at 1400 forces the retry.
            If Abs(minDist - length) > limit Or Abs(maxDist - length) > limit Then
                minDist2 = Double.MaxValue
                maxDist2 = Double.MinValue
                nearNo = -1
                farNo = -1
                For solNo As Integer = 1 To JobData.PolygonArray(polyNo).SolidNum
                    ComputeBoxPlanes(polyNo, bracket)
                    If JobData.PolygonArray(polyNo).Solids(solNo).PointNum = 8 Then
                        ' The retry considers faces 0, 2, 4 and 5 and accepts only crossings
                        ' within limit of length.
                        For face As Integer = 0 To 5
                            Select Case face
                                Case 0, 2, 4, 5
                                    If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, bracket.KeiA(face), bracket.KeiB(face), bracket.KeiC(face), bracket.KeiD(face), crossX, crossY, crossZ) <> -1 Then
                                        dist = Sqrt((endX - crossX) * (endX - crossX) + (endY - crossY) * (endY - crossY) + (endZ - crossZ) * (endZ - crossZ))
                                        If Abs(dist - length) <= limit Then
                                            If minDist2 > dist Then
                                                minDist2 = dist
                                                nearA = bracket.KeiA(face)
                                                nearB = bracket.KeiB(face)
                                                nearC = bracket.KeiC(face)
                                                nearD = bracket.KeiD(face)
                                                nearNo = face
                                            End If
                                            If maxDist2 < dist Then
                                                maxDist2 = dist
                                                farA = bracket.KeiA(face)
                                                farB = bracket.KeiB(face)
                                                farC = bracket.KeiC(face)
                                                farD = bracket.KeiD(face)
                                                farNo = face
                                            End If
                                        End If
                                    End If
                            End Select
                        Next
                    End If
                Next

                ' If only one side was found, it serves as both near and far, and minDist and
                ' maxDist take the retry's values so found becomes True. When both sides were
                ' found, minDist and maxDist keep their first-pass values.
                If nearNo = -1 And Not (farNo = -1) Then
                    nearA = farA
                    nearB = farB
                    nearC = farC
                    nearD = farD
                    minDist2 = maxDist2
                    minDist = minDist2
                    maxDist = maxDist2
                ElseIf Not (nearNo = -1) And farNo = -1 Then
                    farA = nearA
                    farB = nearB
                    farC = nearC
                    farD = nearD
                    maxDist2 = minDist2
                    minDist = minDist2
                    maxDist = maxDist2
                ElseIf nearNo = -1 And farNo = -1 Then
                    minDist = Double.MaxValue
                    maxDist = Double.MinValue
                    For solNo As Integer = 1 To basePolygon.SolidNum
                        ComputeBoxPlanes(basePolyNo, bracket)
                        If sideFlag = 0 Then
                            Dim faceNo As Integer = 0
                            nearA = bracket.KeiA(faceNo)
                            nearB = bracket.KeiB(faceNo)
                            nearC = bracket.KeiC(faceNo)
                            nearD = bracket.KeiD(faceNo)
                            farA = bracket.KeiA(faceNo)
                            farB = bracket.KeiB(faceNo)
                            farC = bracket.KeiC(faceNo)
                            farD = bracket.KeiD(faceNo)
                            Exit For
                        End If
                        If sideFlag = 1 Then
                            Dim faceNo As Integer = 5
                            nearA = bracket.KeiA(faceNo)
                            nearB = bracket.KeiB(faceNo)
                            nearC = bracket.KeiC(faceNo)
                            nearD = bracket.KeiD(faceNo)
                            farA = bracket.KeiA(faceNo)
                            farB = bracket.KeiB(faceNo)
                            farC = bracket.KeiC(faceNo)
                            farD = bracket.KeiD(faceNo)
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not (minDist = Double.MaxValue) And Not (maxDist = Double.MinValue) Then
                found = True
            End If
            Return found
        End Function
        ''' <summary>
        ''' Decides whether the girder line is processed and, when Detail3D.IsAborted is set, builds
        ''' a cut plane across the line. Without IsAborted it returns True with all four plane
        ''' coefficients zero. With IsAborted it returns True only when Detail3D's ProgressCountA, B
        ''' and C equal the girder group's EndX, EndY and webRec, or its StartX, StartY and webRec.
        ''' blockSide 0 and 1 apply the same tests, and any other value returns False.
        ''' </summary>
        Private Shared Function CheckDetailVisibility(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double,
                                   ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByVal webRec As Integer, ByVal blockSide As Integer,
                                   ByRef planeA As Double, ByRef planeB As Double, ByRef planeC As Double, ByRef planeD As Double) As Boolean
            planeA = 0.0#
            planeB = 0.0#
            planeC = 0.0#
            planeD = 0.0#
            Dim visible As Boolean = False
            If Detail3D.IsAborted Then
                If blockSide = 0 Then
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                        visible = True
                    End If
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                        visible = True
                    End If
                ElseIf blockSide = 1 Then
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                        visible = True
                    End If
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                        visible = True
                    End If
                End If
            Else
                visible = True
            End If
            Dim tx As Double
            Dim tp, tq, tr As Double
            If visible Then
                If Detail3D.IsAborted Then
                    tx = Sqrt((startX - endX) ^ 2 + (startY - endY) ^ 2 + (startZ - endZ) ^ 2) / 4

                    ' For an end match, the plane point lies tx from the end toward the start; for
                    ' a start match, it lies tx from the start toward the end. If both match, the
                    ' start match runs last and its point is used.
                    If blockSide = 0 Then
                        If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                            CoordTool.CalcMove3D(endX, endY, endZ, endX, endY, endZ, startX, startY, startZ, tx, tp, tq, tr)
                        End If
                        If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                            CoordTool.CalcMove3D(startX, startY, startZ, startX, startY, startZ, endX, endY, endZ, tx, tp, tq, tr)
                        End If
                    ElseIf blockSide = 1 Then
                        If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                            CoordTool.CalcMove3D(endX, endY, endZ, endX, endY, endZ, startX, startY, startZ, tx, tp, tq, tr)
                        End If
                        If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                            CoordTool.CalcMove3D(startX, startY, startZ, startX, startY, startZ, endX, endY, endZ, tx, tp, tq, tr)
                        End If
                    End If

                    ' The plane's normal is the end-to-start direction, so the plane cuts the line
                    ' at right angles through the chosen point.
                    Dim ox As Double = startX - endX
                    Dim oy As Double = startY - endY
                    Dim oz As Double = startZ - endZ
                    Detail3D.ComputePlaneFromNormal(ox, oy, oz, tp, tq, tr, planeA, planeB, planeC, planeD)

                End If

            End If
            Return visible
        End Function
        ''' <summary>
        ''' Returns False only when Detail3D.IsAborted is set, blockSide is 0 or 1 and the progress
        ''' counters match. An end match (EndX, EndY, webRec) forbids position 1, and a start match
        ''' (StartX, StartY, webRec) forbids position 2; every other combination returns True. The
        ''' matching is the same as in CheckDetailVisibility, so both agree on which end is being
        ''' handled.
        ''' </summary>
        Private Shared Function IsDetailAllowed(ByVal blockSide As Integer, ByVal webRec As Integer, ByVal position As Integer) As Boolean
            Dim allowed As Boolean = True
            If Detail3D.IsAborted Then
                If blockSide = 0 Then
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                        If position = 1 Then
                            allowed = False
                        End If
                    End If
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                        If position = 2 Then
                            allowed = False
                        End If
                    End If

                ElseIf blockSide = 1 Then
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.EndX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.EndY And Detail3D.ProgressCountC = webRec Then
                        If position = 1 Then
                            allowed = False
                        End If
                    End If
                    If Detail3D.ProgressCountA = FileFormat.GirderGroupHatch.StartX And Detail3D.ProgressCountB = FileFormat.GirderGroupHatch.StartY And Detail3D.ProgressCountC = webRec Then
                        If position = 2 Then
                            allowed = False
                        End If
                    End If
                End If
            End If

            Return allowed
        End Function
    End Class
#End Region
End Namespace
