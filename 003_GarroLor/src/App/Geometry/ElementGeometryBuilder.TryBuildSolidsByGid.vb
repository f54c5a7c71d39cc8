' Builds the display solids for one element from its outline pa0. TryBuildSolids derives a start
' and end point, a matrix pair, the polygons connected by group and the hits for each edge. It
' passes them through FillSliceGrid, HasLineDeviation, OffsetGridSlices, TrimPolygonEdges and
' BuildElementGeometry, then packs dspN, dspS and one dspsn entry per opening row. FillSliceGrid
' turns a point grid into rows whose first half lies one reach to one side and whose second half
' lies the other reach to the other side, with FillEdgePointsU or FillEdgePointsV chosen by
' PinRot. OffsetGridSlices copies those rows and moves each half by the thickness values. The work
' reads shared CrossWallHatch, Poly3D and WebWallSettings state and appends rejected ids to
' SkippedIndices.
Imports System.Windows.Forms
Imports System.Data.SQLite

Imports SCLib4.KuLib

Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.Polygon3DArrayxStructure
Imports GarroLor.FormTool
Imports GarroLor.CoordTool
Imports GarroLor.BitImage
Imports GarroLor.Poly3D
Imports GarroLor.Image

Namespace App.Geometry
    Partial Friend Class ElementGeometryBuilder

#Region "SubProcedure"

        'バッファの発生and接続
        Private Shared Function TryBuildSolids(ByVal iYosoGID As Integer, _
                                   ByVal fromFloor As Integer, _
                                   ByVal toFloor As Integer, _
                                   ByVal polyNodes() As PolyNodeClass, _
                                   ByVal alSetGID() As KEINODExStructure, _
                                   ByVal pa0() As Point3D, _
                                   ByRef dspN As Polygon3DArrayxStructure, _
                                   ByRef dspS As Polygon3DArrayxStructure, _
                                   ByRef dspsn() As Polygon3DArrayxStructure) As Boolean

            ' LETST copies pa0(0), and FindFarthestPlaneIntersection fills LETED from pa0(0),
            ' pa0(1) and the whole outline. The pair is stored as SinS/SinE on every output, and
            ' their plan angle sets PinRot.
            Dim LETST As Point3D : LETST = New Point3D
            Dim LETED As Point3D : LETED = New Point3D

            LETST.x = pa0(0).x : LETST.y = pa0(0).y : LETST.z = pa0(0).z '起点座標
            FindFarthestPlaneIntersection(pa0(0), pa0(1), pa0, LETED)  '端点座標の作成

            ' YOSONo only sizes the first dimension of the PS arrays, and FillSliceGrid
            ' redimensions them from its own grid, so this value does not limit the row count.
            Dim YOSONo As Integer : YOSONo = 1 '予想点を求める数　1０とか状況による

            Dim SETPNo As Integer
            ' There are two slots per hatch point, so five points give SETPNo 8; it is only the
            ' starting column bound of the PS and NS arrays.
            SETPNo = (CrossWallHatch.Point.Count() - 1) * 2
            Dim SETONodeCount As Integer
            ' With four Open entries OSst is 3, so opening rows run 1..3 and row 0 is not read
            ' back.
            SETONodeCount = CrossWallHatch.Open.Count() - 1


            Dim PSsx(,), PSsy(,), PSsz(,) As Double
            Dim pNo, PSen As Integer
            Dim NSsx(,), NSsy(,), NSsz(,) As Double
            Dim dNo, NSen As Integer
            Dim OSsx(,), OSsy(,), OSsz(,) As Double
            Dim OSst, OSop As Integer
            Dim IMECd() As String
            Dim IHaiRec() As Integer
            Dim IGUID() As String

            ' Each x/y/z trio of 2-D arrays below uses one layout: row r is one polygon, column 0
            ' of the x array holds its point count as a Double, and columns 1..count hold
            ' coordinates; pNo and dNo count the rows filled so far.
            pNo = 0
            PSen = SETPNo
            ReDim PSsx(YOSONo, PSen)
            ReDim PSsy(YOSONo, PSen)
            ReDim PSsz(YOSONo, PSen)
            dNo = 0
            NSen = SETPNo
            ' dNo is 0, so the NS arrays start with only row 0; if OffsetGridSlices returns early
            ' on zero thicknesses they stay that way and dspS receives no solids.
            ReDim NSsx(dNo, NSen)
            ReDim NSsy(dNo, NSen)
            ReDim NSsz(dNo, NSen)
            OSst = SETONodeCount
            ' OSop 8 gives each opening row the count column plus room for up to eight points.
            OSop = 8
            ReDim OSsx(OSst, OSop)
            ReDim OSsy(OSst, OSop)
            ReDim OSsz(OSst, OSop)

            ReDim IMECd(OSst)
            ReDim IHaiRec(OSst)
            ReDim IGUID(OSst)

            Dim TTL() As Double
            Dim lefp(), LETFX(), LETFY() As Point3D
            Dim PinRot As Integer
            Dim YAngle As Double

            PinRot = 0
            ' A direction strictly between 45 and 135 or between 225 and 315 sets PinRot to 1, so
            ' 100 gives 1 while 30, 45 or 180 leave 0. PinRot selects FillEdgePointsV over
            ' FillEdgePointsU and decides which half OffsetGridSlices moves for each thickness.
            YAngle = PointPointDegree360(LETST.x, LETST.y, LETED.x, LETED.y)
            If 45 < YAngle And YAngle < 135 Then
                PinRot = 1
            End If
            If 225 < YAngle And YAngle < 315 Then
                PinRot = 1
            End If

            Dim vb1 As Vector3D = New Vector3D

            ' vb1 is combined by KeiGaiseki from two edge vectors at vertex pa0(1), one toward
            ' pa0(0) and one toward the last vertex. It is then passed to the hit search,
            ' ComputeRegionCorners and BuildElementGeometry, so reordering pa0 changes all three.
            Dim bp1 As Point3D : bp1 = New Point3D
            Dim bp2 As Point3D : bp2 = New Point3D
            KeiVec(pa0(1), pa0(0), bp1)
            KeiVec(pa0(1), pa0(UBound(pa0)), bp2)
            KeiGaiseki(New Vector3D(bp1.x, bp1.y, bp1.z), _
                       New Vector3D(bp2.x, bp2.y, bp2.z), vb1)


            Dim x0, y0, z0 As Double
            Dim x1, y1, z1 As Double
            Dim x2, y2, z2 As Double
            Dim MAT0(3, 4), MAT1(3, 4) As Double
            ' MAT0 is built from the edges pa0(1)-pa0(0) and pa0(2)-pa0(0) with pa0(0) as origin,
            ' and MAT1 is its inverse. pa0 therefore needs at least three vertices, and the two
            ' matrices travel together into ComputeRegionCorners, FillSliceGrid and
            ' BuildElementGeometry.
            x0 = pa0(1).x
            y0 = pa0(1).y
            z0 = pa0(1).z
            x1 = pa0(2).x
            y1 = pa0(2).y
            z1 = pa0(2).z
            x2 = pa0(0).x
            y2 = pa0(0).y
            z2 = pa0(0).z
            CalcUVNMatrix(x0 - x2, y0 - y2, z0 - z2, x1 - x2, y1 - y2, z1 - z2, x2, y2, z2, MAT0)
            InverseMatrix(MAT0, MAT1)

            ' NBTP and NBTQ start with a slot 0 that the Connect loops never read; only indices
            ' 1..UBound become Connect entries at the end.
            Dim NBTP() As Integer, NBTQ() As Integer
            ReDim NBTP(0)
            ReDim NBTQ(0)

            ' lefp gives each vertex its own Point3D, so the working outline passed to the hit,
            ' corner, slice, trim and geometry steps is separate from pa0; it is also the outline
            ' solid appended to dspN and dspS.
            ReDim TTL(pa0.Count() - 1)
            ReDim lefp(pa0.Count() - 1)
            Dim NM1 As Integer
            For NM1 = 0 To pa0.Count() - 1
                lefp(NM1) = New Point3D(pa0(NM1))
            Next

            Dim SETPPX() As Polygon3DConnect : ReDim SETPPX(0)
            Dim NMLNSX As Double
            Dim NM4 As Integer
            NM4 = 0
            ' NM4 is the first polygon whose HaiRec equals GroupId, or 0 when none matches.
            For NM2 As Integer = 1 To Poly3D.PolygonCount
                ' PolygonArray is read from index 1, so index 0 is never compared against the
                ' hatch group.
                If Poly3D.AllData.PolygonArray(NM2).HaiRec = CrossWallHatch.GroupId Then
                    NM4 = NM2
                    Exit For
                End If
            Next

            ' NMdspN only serves the call to FindConnectedPolygons2. It holds one solid,
            ' Solids(1), with pa0's vertices at 1-based Points and PointNot True, tagged with the
            ' floor range and the hatch group.
            Dim NMdspN As Polygon3DArrayxStructure : NMdspN = New Polygon3DArrayxStructure

            NMdspN.FloorFrom = fromFloor : NMdspN.FloorTo = toFloor
            NMdspN.SolidNum = 1
            NMdspN.HaiRec = CrossWallHatch.GroupId
            ReDim NMdspN.Solids(1)
            NMdspN.Solids(1) = New Polygon3DSolid
            NMdspN.Solids(1).PointNum = pa0.Count()
            NMdspN.Solids(1).PointNot = True
            ReDim NMdspN.Solids(1).Points(NMdspN.Solids(1).PointNum)
            For NM2 As Integer = 1 To NMdspN.Solids(1).PointNum
                NMdspN.Solids(1).Points(NM2) = New Polygon3DPoint(pa0(NM2 - 1).x, pa0(NM2 - 1).y, pa0(NM2 - 1).z)
            Next

            SETPPX = CalcSub.FindConnectedPolygons2(NM4, NMdspN, 0)

            ' Each outline edge is tested in order, with its end wrapping to vertex 0. Four
            ' vertices give edges 0-1, 1-2, 2-3 and 3-0, numbered 1 to 4 in the call, and NBTP and
            ' NBTQ accumulate across all edges.
            For NM10 As Integer = 0 To pa0.Count() - 1
                Dim NM11 As Integer
                Dim NM12 As Integer
                NM11 = NM10
                NM12 = NM10 + 1
                If NM12 > pa0.Count() - 1 Then
                    NM12 = 0
                End If
                TTL(NM10) = FindNearestPolygonHit(fromFloor, toFloor, _
                                pa0, _
                                vb1, _
                                NM10 + 1, _
                                pa0(NM11), _
                                pa0(NM12), _
                                SETPPX, lefp, NBTP, NBTQ)
            Next

            ' Five corner slots, indices 0..4, are allocated before ComputeRegionCorners writes
            ' them; both arrays then go on to BuildElementGeometry.
            ReDim LETFX(4)
            ReDim LETFY(4)
            ComputeRegionCorners(lefp, vb1, MAT0, MAT1, LETFX, LETFY)

            ' Half the upper length is used as both reach values, so an UpperLength of 300 places
            ' the grid points 150 to each side.
            NMLNSX = WebWallSettings.UpperLength / 2
            FillSliceGrid(lefp, _
                LETST, LETED, _
                PinRot, _
                NMLNSX, NMLNSX, _
                MAT0, MAT1, _
                pNo, PSsx, PSsy, PSsz)

            ' When HasLineDeviation reports False, the element id is appended to the shared
            ' SkippedIndices and the function returns False before dspN, dspS or dspsn are
            ' written. SkippedIndices must already be allocated for UBound to work.
            If HasLineDeviation(pNo, PSsx, PSsy, PSsz) = False Then
                ReDim Preserve SkippedIndices(UBound(SkippedIndices) + 1)
                SkippedIndices(UBound(SkippedIndices)) = iYosoGID
                Return False
            End If

            ' OffsetGridSlices runs before the PS trim below, so the NS rows start from the
            ' untrimmed grid and are trimmed separately afterwards.
            OffsetGridSlices(PinRot, _
                pNo, PSsx, PSsy, PSsz, _
                dNo, NSsx, NSsy, NSsz, _
                CrossWallHatch.Thickness.LW, _
                CrossWallHatch.Thickness.RW)



            ' The PS rows are trimmed with the plain half length on both sides.
            TrimPolygonEdges(NBTP, NBTQ, _
               lefp, _
               YAngle, _
               NMLNSX, NMLNSX, _
               pNo, PSsx, PSsy, PSsz)

            ' This NS trim runs under the same condition in which OffsetGridSlices fills NS, with
            ' each reach widened by one thickness. UpperLength 300 with LW 20 and RW 10 passes 160
            ' and then 170.
            If CrossWallHatch.Thickness.LW > 0 OrElse CrossWallHatch.Thickness.RW > 0 Then
                TrimPolygonEdges(NBTP, NBTQ, _
                       lefp, _
                       YAngle, _
                       NMLNSX + CrossWallHatch.Thickness.RW, NMLNSX + CrossWallHatch.Thickness.LW, _
                       dNo, NSsx, NSsy, NSsz)
            End If


            ' BuildElementGeometry fills opening rows 1..OSst of the OS arrays along with their
            ' name, group and id arrays, which are read back into dspsn below. Here the reaches
            ' are NMLNSX+LW and then NMLNSX+RW.
            BuildElementGeometry(vb1, _
                NMLNSX + CrossWallHatch.Thickness.LW, NMLNSX + CrossWallHatch.Thickness.RW, _
                MAT0, MAT1, _
                lefp, LETFX, LETFY, _
                OSst, OSsx, OSsy, OSsz, IMECd, IHaiRec, IGUID)

            With dspN
                .SinSx = LETST.x
                .SinSy = LETST.y
                .SinSz = LETST.z
                .SinEx = LETED.x
                .SinEy = LETED.y
                .SinEz = LETED.z

                ' SolidNum is the PS row bound. Each row's column 0 count becomes PointNum, its
                ' points are copied into 1-based Points, and Solids(0) is left unset.
                .SolidNum = UBound(PSsx)
                ReDim .Solids(.SolidNum)

                '描画Solidをセット
                For NMBN1 As Integer = 1 To .SolidNum
                    .Solids(NMBN1) = New Polygon3DSolid
                    '描画Pointをセット
                    .Solids(NMBN1).PointNum = CInt(PSsx(NMBN1, 0))
                    .Solids(NMBN1).PointFlag = 0
                    .Solids(NMBN1).PointNot = False
                    ReDim .Solids(NMBN1).Points(CInt(PSsx(NMBN1, 0)))
                    For NMBN2 As Integer = 1 To CInt(PSsx(NMBN1, 0))
                        .Solids(NMBN1).Points(NMBN2) = New Polygon3DPoint
                        .Solids(NMBN1).Points(NMBN2).x = PSsx(NMBN1, NMBN2)
                        .Solids(NMBN1).Points(NMBN2).y = PSsy(NMBN1, NMBN2)
                        .Solids(NMBN1).Points(NMBN2).z = PSsz(NMBN1, NMBN2)
                    Next
                Next

                ' When at least one grid solid exists, the outline lefp is appended as one more
                ' solid with PointNot True. Three grid rows give SolidNum 4, with Solids(4)
                ' holding the outline.
                If .SolidNum <> 0 Then
                    .SolidNum += 1
                    ReDim Preserve .Solids(.SolidNum)
                    .Solids(.SolidNum) = New Polygon3DSolid
                    .Solids(.SolidNum).PointNum = lefp.Count()
                    .Solids(.SolidNum).PointFlag = 0
                    .Solids(.SolidNum).PointNot = True
                    ReDim .Solids(.SolidNum).Points(lefp.Count())
                    For NMBN2 As Integer = 1 To lefp.Count()
                        .Solids(.SolidNum).Points(NMBN2) = New Polygon3DPoint
                        .Solids(.SolidNum).Points(NMBN2).x = lefp(NMBN2 - 1).x
                        .Solids(.SolidNum).Points(NMBN2).y = lefp(NMBN2 - 1).y
                        .Solids(.SolidNum).Points(NMBN2).z = lefp(NMBN2 - 1).z
                    Next
                End If

                '接続Point情報をセット
                ReDim .Connect(UBound(NBTP))
                ' Connect(0) stays unset, and each entry passes NBTQ(i) first and then NBTP(i) to
                ' the constructor.
                For NMBL1 As Integer = 1 To UBound(NBTP)
                    .Connect(NMBL1) = New Polygon3DConnect(NBTQ(NMBL1), NBTP(NMBL1))
                Next

            End With

            With dspS
                .SinSx = LETST.x
                .SinSy = LETST.y
                .SinSz = LETST.z
                .SinEx = LETED.x
                .SinEy = LETED.y
                .SinEz = LETED.z


                ' dspS mirrors dspN from the NS arrays. When both thicknesses are 0 the NS row
                ' bound is 0, so dspS gets an empty Solids(0) array and no outline solid, yet
                ' still receives the same Connect entries.
                .SolidNum = UBound(NSsx)
                ReDim .Solids(.SolidNum)
                '描画Solidをセット
                For NMBN1 As Integer = 1 To .SolidNum
                    .Solids(NMBN1) = New Polygon3DSolid
                    '描画Pointをセット
                    .Solids(NMBN1).PointNum = CInt(NSsx(NMBN1, 0))
                    .Solids(NMBN1).PointFlag = 0
                    .Solids(NMBN1).PointNot = False
                    ReDim .Solids(NMBN1).Points(CInt(NSsx(NMBN1, 0)))
                    For NMBN2 As Integer = 1 To CInt(NSsx(NMBN1, 0))
                        .Solids(NMBN1).Points(NMBN2) = New Polygon3DPoint
                        .Solids(NMBN1).Points(NMBN2).x = NSsx(NMBN1, NMBN2)
                        .Solids(NMBN1).Points(NMBN2).y = NSsy(NMBN1, NMBN2)
                        .Solids(NMBN1).Points(NMBN2).z = NSsz(NMBN1, NMBN2)
                    Next
                Next

                If .SolidNum <> 0 Then
                    .SolidNum += 1
                    ReDim Preserve .Solids(.SolidNum)
                    .Solids(.SolidNum) = New Polygon3DSolid
                    .Solids(.SolidNum).PointNum = lefp.Count()
                    .Solids(.SolidNum).PointFlag = 0
                    .Solids(.SolidNum).PointNot = True
                    ReDim .Solids(.SolidNum).Points(lefp.Count())
                    For NMBN2 As Integer = 1 To lefp.Count()
                        .Solids(.SolidNum).Points(NMBN2) = New Polygon3DPoint
                        .Solids(.SolidNum).Points(NMBN2).x = lefp(NMBN2 - 1).x
                        .Solids(.SolidNum).Points(NMBN2).y = lefp(NMBN2 - 1).y
                        .Solids(.SolidNum).Points(NMBN2).z = lefp(NMBN2 - 1).z
                    Next
                End If

                '接続Point情報をセット
                ReDim .Connect(UBound(NBTP))
                For NMBL1 As Integer = 1 To UBound(NBTP)
                    .Connect(NMBL1) = New Polygon3DConnect(NBTQ(NMBL1), NBTP(NMBL1))
                Next
            End With

            ' Each opening row r becomes dspsn(r) with a single solid, so dspsn must already index
            ' up to OSst. Its point count comes from OSsx(r,0) and its PointFlag from OSsy(r,0),
            ' the same column-0 convention that FillSliceGrid uses for srcKei.
            For NMBC1 As Integer = 1 To OSst

                dspsn(NMBC1).SinSx = LETST.x
                dspsn(NMBC1).SinSy = LETST.y
                dspsn(NMBC1).SinSz = LETST.z
                dspsn(NMBC1).SinEx = LETED.x
                dspsn(NMBC1).SinEy = LETED.y
                dspsn(NMBC1).SinEz = LETED.z

                dspsn(NMBC1).SolidNum = 1
                dspsn(NMBC1).FgoName = IMECd(NMBC1)
                dspsn(NMBC1).HaiRec = IHaiRec(NMBC1)
                dspsn(NMBC1).GUID = IGUID(NMBC1)
                ReDim dspsn(NMBC1).Solids(dspsn(NMBC1).SolidNum)

                '描画Solidをセット
                For NMBN1 As Integer = 1 To dspsn(NMBC1).SolidNum
                    dspsn(NMBC1).Solids(NMBN1) = New Polygon3DSolid
                    '描画Pointをセット
                    dspsn(NMBC1).Solids(NMBN1).PointNum = CInt(OSsx(NMBC1, 0))
                    dspsn(NMBC1).Solids(NMBN1).PointFlag = OSsy(NMBC1, 0)
                    dspsn(NMBC1).Solids(NMBN1).PointNot = False
                    ReDim dspsn(NMBC1).Solids(NMBN1).Points(CInt(OSsx(NMBC1, 0)))
                    For NMBN2 As Integer = 1 To CInt(OSsx(NMBC1, 0))
                        dspsn(NMBC1).Solids(NMBN1).Points(NMBN2) = New Polygon3DPoint
                        dspsn(NMBC1).Solids(NMBN1).Points(NMBN2).x = OSsx(NMBC1, NMBN2)
                        dspsn(NMBC1).Solids(NMBN1).Points(NMBN2).y = OSsy(NMBC1, NMBN2)
                        dspsn(NMBC1).Solids(NMBN1).Points(NMBN2).z = OSsz(NMBC1, NMBN2)
                    Next
                Next
            Next

            ' The caller's array is resized to end at OSst, keeping entries 0..OSst and dropping
            ' any beyond.
            ReDim Preserve dspsn(OSst)

            Return True

        End Function

        'パース処理時にバッファの部分を作成
        Private Shared Sub FillSliceGrid(ByVal srcCommon() As Point3D, _
                              ByVal srcP1 As Point3D, ByVal srcP2 As Point3D, _
                              ByVal srcRot As Integer, _
                              ByVal srcLengthA As Double, ByVal srcLengthB As Double, _
                              ByVal srcM0(,) As Double, ByVal srcM1(,) As Double, _
                              ByRef OFNo As Integer, _
                              ByRef Oeffx(,) As Double, _
                              ByRef Oeffy(,) As Double, _
                              ByRef Oeffz(,) As Double, _
                              Optional ByVal srcKei As Integer = 0)

            ' CP is the grid built by BuildObservationGrid and adjusted by UpdateFlaggedPoints.
            ' CP(row, 0).x holds the row's point count and CP(row, 1..count) holds its points.
            Dim CP(,) As Point3D : CP = New Point3D(0, 0) {}
            BuildObservationGrid(srcCommon, srcM0, srcM1, CP, Oeffx, Oeffy, Oeffz)
            UpdateFlaggedPoints(CP, Oeffx, Oeffy, Oeffz)

            'ビットを倍増
            Dim SP, SP3, NP, SP20, NP2 As Integer
            ' Rows keep CP's bound while columns double, so a CP column bound of 4 gives 8, enough
            ' for the count plus the doubled points. This ReDim without Preserve clears the
            ' outputs, so only the doubled rows written below remain.
            SP = UBound(CP, 1)
            SP20 = UBound(CP, 2) * 2
            ReDim Oeffx(SP, SP20)
            ReDim Oeffy(SP, SP20)
            ReDim Oeffz(SP, SP20)


            For NP = 1 To UBound(CP, 1)
                ' A row of k points yields 2k output points, so k = 3 gives six; a row with count
                ' 0 makes an empty efp and stores a count of 0.
                NP2 = CInt(CP(NP, 0).x * 2)
                Dim efp(NP2 - 1) As Point3D
                ' Each slot gets a Point3D before FillEdgePointsU or FillEdgePointsV write into
                ' its x, y and z fields.
                For SP3 = 0 To NP2 - 1
                    efp(SP3) = New Point3D()
                Next

                ' For point j of k, the helper writes the side-A copy into efp(j-1) and the side-B
                ' copy into efp(j+k-1). The first and second halves of each row are therefore the
                ' two sides in matching order, and OffsetGridSlices relies on that split.
                If srcRot = 0 Then
                    For SP3 = 1 To CInt(CP(NP, 0).x)
                        FillEdgePointsU(NP, SP3, CP, srcLengthA, srcLengthB, srcP1, srcP2, efp)
                    Next
                Else
                    For SP3 = 1 To CInt(CP(NP, 0).x)
                        FillEdgePointsV(NP, SP3, CP, srcLengthA, srcLengthB, srcP1, srcP2, efp)
                    Next
                End If

                ' OFNo continues from the caller's count instead of restarting, and column 0 of
                ' Oeffy carries srcKei only when it is positive.
                OFNo += 1
                Oeffx(OFNo, 0) = NP2
                If srcKei > 0 Then
                    Oeffy(OFNo, 0) = srcKei
                End If

                For SP3 = 1 To NP2
                    Oeffx(OFNo, SP3) = efp(SP3 - 1).x
                    Oeffy(OFNo, SP3) = efp(SP3 - 1).y
                    Oeffz(OFNo, SP3) = efp(SP3 - 1).z
                Next
            Next

        End Sub

        '左平面描く
        Private Shared Sub FillEdgePointsU(ByVal NM1 As Integer, ByVal NM2 As Integer, _
                              ByVal srcPoint(,) As Point3D, _
                              ByVal srcLengthA As Double, ByVal srcLengthB As Double, _
                              ByVal srcCommP1 As Point3D, _
                              ByVal srcCommP2 As Point3D, _
                              ByRef dimP1() As Point3D)

            Dim sp, sp2 As Integer
            Dim NVec0 As Vector3D : NVec0 = New Vector3D
            Dim NVec1 As Vector3D : NVec1 = New Vector3D
            Dim NVec2 As Vector3D : NVec2 = New Vector3D
            Dim NPoint() As Point3D
            Dim cpX1, cpY1, cpZ1, cpX2, cpY2, cpZ2 As Double
            Dim TP1 As Integer

            ' ComputeAxisFrame derives NVec0..NVec2 from the two common points; only NVec1 and
            ' NVec2 drive the offsets in this variant.
            CalcSub.ComputeAxisFrame(srcCommP1, srcCommP2, NVec0, NVec1, NVec2)
            ReDim NPoint(3)

            TP1 = 0
            ' The loop runs twice: NPoint(0) and NPoint(1) copy the start and end points, and
            ' NPoint(2) and NPoint(3) start as copies of them.
            Do
                If TP1 = 0 Then NPoint(TP1) = New Point3D(srcCommP1)
                If TP1 = 1 Then NPoint(TP1) = New Point3D(srcCommP2)
                NPoint(TP1 + 2) = New Point3D(NPoint(TP1))
                TP1 += 1
            Loop Until TP1 > 1


            ' Both ends go through TransformPointOffset with zero offsets. CalcCrossLinePlane then
            ' intersects them with the planes given by coefficients (1, 0, 0) and the negated x of
            ' NPoint(0) or NPoint(1), and the results replace NPoint(2) and NPoint(3).
            CalcSub.TransformPointOffset(srcCommP1.x, srcCommP1.y, srcCommP1.z, 0, 0, _
                   NVec1.x, NVec1.y, NVec1.z, _
                   NVec2.x, NVec2.y, NVec2.z, _
                   NPoint(2).x, NPoint(2).y, NPoint(2).z)
            CalcSub.TransformPointOffset(srcCommP2.x, srcCommP2.y, srcCommP2.z, 0, 0, _
                   NVec1.x, NVec1.y, NVec1.z, _
                   NVec2.x, NVec2.y, NVec2.z, _
                   NPoint(3).x, NPoint(3).y, NPoint(3).z)

            CalcCrossLinePlane(NPoint(2).x, NPoint(2).y, NPoint(2).z, NPoint(3).x, NPoint(3).y, NPoint(3).z, _
                                1, 0, 0, -NPoint(0).x, cpX1, cpY1, cpZ1)
            CalcCrossLinePlane(NPoint(2).x, NPoint(2).y, NPoint(2).z, NPoint(3).x, NPoint(3).y, NPoint(3).z, _
                               1, 0, 0, -NPoint(1).x, cpX2, cpY2, cpZ2)
            NPoint(2) = New Point3D(cpX1, cpY1, cpZ1)
            NPoint(3) = New Point3D(cpX2, cpY2, cpZ2)

            ' sp and sp2 place the two copies of grid point NM2 one row length apart; with NM2 = 2
            ' in a row of three, sp is 1 and sp2 is 4.
            sp = NM2 - 1
            sp2 = NM2 + CInt(srcPoint(NM1, 0).x) - 1
            ' The side-A copy is offset by -srcLengthA and the side-B copy by +srcLengthB in the
            ' NVec1/NVec2 frame. Both are written straight into dimP1's existing points.
            CalcSub.TransformPointOffset(srcPoint(NM1, NM2).x, srcPoint(NM1, NM2).y, srcPoint(NM1, NM2).z, _
                  -srcLengthA, 0, _
                  NVec1.x, NVec1.y, NVec1.z, _
                  NVec2.x, NVec2.y, NVec2.z, _
                  dimP1(sp).x, dimP1(sp).y, dimP1(sp).z)
            CalcSub.TransformPointOffset(srcPoint(NM1, NM2).x, srcPoint(NM1, NM2).y, srcPoint(NM1, NM2).z, _
                 srcLengthB, 0, _
                 NVec1.x, NVec1.y, NVec1.z, _
                 NVec2.x, NVec2.y, NVec2.z, _
                 dimP1(sp2).x, dimP1(sp2).y, dimP1(sp2).z)

        End Sub

        '右平面描く
        Private Shared Sub FillEdgePointsV(ByVal NM1 As Integer, ByVal NM2 As Integer, _
                              ByVal srcPoint(,) As Point3D, _
                              ByVal srcLengthA As Double, ByVal srcLengthB As Double, _
                              ByVal srcCommP1 As Point3D, _
                              ByVal srcCommP2 As Point3D, _
                              ByRef dimP1() As Point3D)

            Dim sp, sp2 As Integer
            Dim NVec0 As Vector3D : NVec0 = New Vector3D
            Dim NVec1 As Vector3D : NVec1 = New Vector3D
            Dim NVec2 As Vector3D : NVec2 = New Vector3D
            Dim NPoint() As Point3D
            Dim cpX1, cpY1, cpZ1, cpX2, cpY2, cpZ2 As Double
            Dim TP1 As Integer

            ' This variant follows FillEdgePointsU, with three differences: the frame comes from
            ' ComputeAlignedFrame, offsets go through TransformPointReversed with NVec0 and NVec2,
            ' and the cutting planes use coefficients (0, 1, 0) with the negated y. TryBuildSolids
            ' routes here when PinRot is 1.
            CalcSub.ComputeAlignedFrame(srcCommP1, srcCommP2, NVec0, NVec1, NVec2)
            ReDim NPoint(3)


            TP1 = 0
            Do
                If TP1 = 0 Then NPoint(TP1) = New Point3D(srcCommP1)
                If TP1 = 1 Then NPoint(TP1) = New Point3D(srcCommP2)
                NPoint(TP1 + 2) = New Point3D(NPoint(TP1))
                TP1 += 1
            Loop Until TP1 > 1


            CalcSub.TransformPointReversed(srcCommP1.x, srcCommP1.y, srcCommP1.z, 0, 0, _
                    NVec0.x, NVec0.y, NVec0.z, _
                    NVec2.x, NVec2.y, NVec2.z, _
                    NPoint(2).x, NPoint(2).y, NPoint(2).z)

            CalcSub.TransformPointReversed(srcCommP2.x, srcCommP2.y, srcCommP2.z, 0, 0, _
                    NVec0.x, NVec0.y, NVec0.z, _
                    NVec2.x, NVec2.y, NVec2.z, _
                    NPoint(3).x, NPoint(3).y, NPoint(3).z)


            CalcCrossLinePlane(NPoint(2).x, NPoint(2).y, NPoint(2).z, NPoint(3).x, NPoint(3).y, NPoint(3).z, _
                                0, 1, 0, -NPoint(0).y, cpX1, cpY1, cpZ1)
            CalcCrossLinePlane(NPoint(2).x, NPoint(2).y, NPoint(2).z, NPoint(3).x, NPoint(3).y, NPoint(3).z, _
                               0, 1, 0, -NPoint(1).y, cpX2, cpY2, cpZ2)
            NPoint(2) = New Point3D(cpX1, cpY1, cpZ1)
            NPoint(3) = New Point3D(cpX2, cpY2, cpZ2)

            ' The index arithmetic matches FillEdgePointsU, so both variants fill efp with the
            ' same half-and-half layout.
            sp = NM2 - 1
            sp2 = NM2 + CInt(srcPoint(NM1, 0).x) - 1

            ' Offsets are -srcLengthA for the first copy and +srcLengthB for the second, as in the
            ' U variant.
            CalcSub.TransformPointReversed(srcPoint(NM1, NM2).x, srcPoint(NM1, NM2).y, srcPoint(NM1, NM2).z, _
                 -srcLengthA, 0, _
                  NVec0.x, NVec0.y, NVec0.z, _
                  NVec2.x, NVec2.y, NVec2.z, _
                  dimP1(sp).x, dimP1(sp).y, dimP1(sp).z)
            CalcSub.TransformPointReversed(srcPoint(NM1, NM2).x, srcPoint(NM1, NM2).y, srcPoint(NM1, NM2).z, _
                 srcLengthB, 0, _
                  NVec0.x, NVec0.y, NVec0.z, _
                  NVec2.x, NVec2.y, NVec2.z, _
                  dimP1(sp2).x, dimP1(sp2).y, dimP1(sp2).z)

        End Sub

        'バッファの接続
        Private Shared Sub OffsetGridSlices(ByVal srcLP As Integer, _
                              ByVal srcYNo As Integer, ByVal srcPoint(,) As Double, ByVal srcPointY(,) As Double, ByVal srcPointZ(,) As Double, _
                              ByRef OFNo As Integer, _
                              ByRef Oeffx(,) As Double, _
                              ByRef Oeffy(,) As Double, _
                              ByRef Oeffz(,) As Double, _
                              ByVal srcboLW As Double, _
                              ByVal srcboRW As Double)

            Dim LW, RW As Double

            LW = srcboLW
            RW = srcboRW

            ' With both thicknesses at 0 nothing is touched, and OFNo and the output arrays stay
            ' as the caller left them.
            If LW = 0 And RW = 0 Then
                Exit Sub
            End If

            Dim sno, SP, eno As Integer

            Dim paX, paY, paZ As Double

            ' Otherwise the outputs restart: OFNo is reset, and the arrays take srcYNo rows with
            ' the source column bound.
            OFNo = 0

            eno = UBound(srcPoint, 2)
            ReDim Oeffx(srcYNo, eno)
            ReDim Oeffy(srcYNo, eno)
            ReDim Oeffz(srcYNo, eno)

            For NM1 As Integer = 1 To srcYNo

                ' Rows with a count of 0 are skipped and later rows move up, so OFNo can end below
                ' srcYNo while trailing rows keep count 0.
                If srcPoint(NM1, 0) > 0 Then
                    eno = CInt(srcPoint(NM1, 0))
                    OFNo += 1
                    Oeffx(OFNo, 0) = eno

                    For SP = 1 To eno
                        Oeffx(OFNo, SP) = srcPoint(NM1, SP)
                        Oeffy(OFNo, SP) = srcPointY(NM1, SP)
                        Oeffz(OFNo, SP) = srcPointZ(NM1, SP)
                    Next

                    ' sno splits the row into the two sides that FillSliceGrid laid out. CInt
                    ' rounds half to even, so a count of 6 gives 3 and an odd 5 gives 2.
                    sno = CInt(eno / 2)

                    ' With srcLP 0 the LW step moves each second-half point, and with srcLP 1 it
                    ' moves each first-half point. Each CalcMove3D call receives the moved point,
                    ' its partner on the other side, the moved point again and the distance.
                    If LW > 0 Then
                        If srcLP = 0 Then
                            For SP = 1 To sno
                                CalcMove3D(Oeffx(OFNo, SP + sno), _
                                           Oeffy(OFNo, SP + sno), _
                                           Oeffz(OFNo, SP + sno), _
                                           Oeffx(OFNo, SP), _
                                           Oeffy(OFNo, SP), _
                                           Oeffz(OFNo, SP), _
                                           Oeffx(OFNo, SP + sno), _
                                           Oeffy(OFNo, SP + sno), _
                                           Oeffz(OFNo, SP + sno), _
                                           LW, _
                                           paX, paY, paZ)


                                ' The result goes through paX..paZ and is written after the call,
                                ' so the call reads the point before it moves.
                                Oeffx(OFNo, SP + sno) = paX
                                Oeffy(OFNo, SP + sno) = paY
                                Oeffz(OFNo, SP + sno) = paZ
                            Next
                        Else
                            For SP = 1 To sno
                                CalcMove3D(Oeffx(OFNo, SP), _
                                           Oeffy(OFNo, SP), _
                                           Oeffz(OFNo, SP), _
                                           Oeffx(OFNo, SP + sno), _
                                           Oeffy(OFNo, SP + sno), _
                                           Oeffz(OFNo, SP + sno), _
                                           Oeffx(OFNo, SP), _
                                           Oeffy(OFNo, SP), _
                                           Oeffz(OFNo, SP), _
                                           LW, _
                                           paX, paY, paZ)

                                Oeffx(OFNo, SP) = paX
                                Oeffy(OFNo, SP) = paY
                                Oeffz(OFNo, SP) = paZ
                            Next
                        End If

                    End If

                    ' The RW step moves the half that the LW step left in place. It runs after the
                    ' LW step, so the partner point it reads may already have been moved by LW.
                    If RW > 0 Then
                        If srcLP = 0 Then
                            For SP = 1 To sno
                                CalcMove3D(Oeffx(OFNo, SP), _
                                           Oeffy(OFNo, SP), _
                                           Oeffz(OFNo, SP), _
                                           Oeffx(OFNo, SP + sno), _
                                           Oeffy(OFNo, SP + sno), _
                                           Oeffz(OFNo, SP + sno), _
                                           Oeffx(OFNo, SP), _
                                           Oeffy(OFNo, SP), _
                                           Oeffz(OFNo, SP), _
                                           RW, _
                                           paX, paY, paZ)
                                Oeffx(OFNo, SP) = paX
                                Oeffy(OFNo, SP) = paY
                                Oeffz(OFNo, SP) = paZ
                            Next
                        Else
                            For SP = 1 To sno
                                CalcMove3D(Oeffx(OFNo, SP + sno), _
                                            Oeffy(OFNo, SP + sno), _
                                            Oeffz(OFNo, SP + sno), _
                                            Oeffx(OFNo, SP), _
                                            Oeffy(OFNo, SP), _
                                            Oeffz(OFNo, SP), _
                                            Oeffx(OFNo, SP + sno), _
                                            Oeffy(OFNo, SP + sno), _
                                            Oeffz(OFNo, SP + sno), _
                                            RW, _
                                            paX, paY, paZ)

                                Oeffx(OFNo, SP + sno) = paX
                                Oeffy(OFNo, SP + sno) = paY
                                Oeffz(OFNo, SP + sno) = paZ
                            Next
                        End If

                    End If

                End If
            Next

        End Sub

#End Region
    End Class
End Namespace
