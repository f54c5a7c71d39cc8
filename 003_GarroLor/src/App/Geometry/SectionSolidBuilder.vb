' Converts each beam record in CalcData.KOBAhai into 3D solid records and hands the results to
' MergePolygonsIntoModel. BuildSolids resolves each beam's end nodes, coordinates and section
' record, and then fills Polygon3DArrayxStructure records. AddLineSolids builds two records from
' the beam's offset axis, a centre-line solid and a wider core solid. It first builds them
' untrimmed so FindConnectedPolygons can find the members touching each end, then cuts each
' auto-flagged end at the nearest face of those members and builds again. The shared KobanHatch,
' which BuildSolids sets for each beam, carries the beam's data into AddLineSolids, so it must be
' set before that call.
Imports SCLib4
Imports GarroLor.BasicTool
Imports GarroLor.CalcSub
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.Poly3D
Imports GarroLor.SetDataClass

Namespace App.Geometry
    Partial Friend Class SectionSolidBuilder
        ''' <summary>
        ''' Shape codes of the beam centre-line and core solids. These carry no section shape, so
        ''' they keep 0 like the girder body solids.
        ''' </summary>
        Private Enum KOBAMENTypeNUM
            ''' <summary>
            ''' Both the centre-line and the core records built in BuildSolids get this value as
            ''' ShapeType, while the beam-body record gets GetShapeCode().
            ''' </summary>
            KOBAMENType_NAZO = 0
        End Enum

        ''' <summary>
        '''  構面交点をSoild（立体）に変換
        ''' </summary>
        Friend Shared Function BuildSolids() As Polygon3DArrayxStructure()
            ' Slot 0 is never filled; results start at index 1. When MemberFlags.HasBeam is False,
            ' Nothing is returned.
            Dim PolygonArray() As Polygon3DArrayxStructure = Nothing

            ' The result array starts with 1000 slots and grows by 1000 whenever the running count
            ' iPCNT passes it.
            Dim KOBAINum As Integer = 1000
            Dim iPCNT As Integer = 0
            ' Used only for the progress percentage. If KOBAhai holds just slot 0, the loop never
            ' runs and the array is cut back to a single empty slot.
            Dim KOBAIMax As Integer = CalcData.KOBAhai.Length - 1

            Dim I As Integer

            Dim SNode As KEINODExStructure
            Dim ENode As KEINODExStructure
            Dim iSX As Integer, iSY As Integer, iSZ As Integer
            Dim iEX As Integer, iEY As Integer, iEZ As Integer

            Dim sFgoName As String
            Dim iStaRec As Integer

            ' These hold the Z values that GetNodeCoordinates returns for the two nodes, and they
            ' become FloorFrom and FloorTo on every record built for this beam.
            Dim strKaisou1, strKaiso2 As Integer

            If (MemberFlags.HasBeam = True) Then

                ReDim PolygonArray(KOBAINum)

                For I = 1 To CalcData.KOBAhai.Length - 1

                    If GaugeEnabled Then
                        ' The percentage is the integer share of records done. For example, I = 5
                        ' of KOBAIMax = 20 gives CInt(0.25 * 100) = 25.
                        Call GaugeProgress.GaugePercent(CInt(I / KOBAIMax * 100), MemberFlags.ItemNames(MemberFlags.BeamIndex))
                    End If

                    ' KobanHatch is shared state that AddLineSolids reads for offsets, auto flags,
                    ' GID and Angle, so it has to be refreshed here before any solids are built
                    ' for this beam.
                    KobanHatch = SetKOBAhai(CalcData.KOBAhai(I))

                    SNode = GetPolyNode(KobanHatch.SNodeID)
                    ENode = GetPolyNode(KobanHatch.ENodeID)

                    ' An ID of 0 marks a node that could not be resolved, and that beam is skipped
                    ' without output.
                    If SNode.ID <> 0 AndAlso ENode.ID <> 0 Then
                        If (GetNodeCoordinates(SNode, iSX, iSY, iSZ, "", "", "") = True) Then
                            If (GetNodeCoordinates(ENode, iEX, iEY, iEZ, "", "", "") = True) Then

                                strKaisou1 = iSZ
                                strKaiso2 = iEZ

                                ' A beam with a blank symbol after spaces are removed has no
                                ' section to look up, so nothing is built for it.
                                sFgoName = RemoveSpaces(KobanHatch.Fugo)

                                If sFgoName <> "" Then
                                    Dim bbbFile As String = ""
                                    ' SetBBBstaData returns the section record number and fills
                                    ' bbbFile by reference. A return of 0 skips the beam.
                                    iStaRec = SetBBBstaData(sFgoName, bbbFile)

                                    If iStaRec <> 0 Then

                                        ' StageNumber selects the outputs. Stage 1 builds only the
                                        ' two records in this block, stage 2 builds only the
                                        ' beam-body record below, and any other value builds all
                                        ' three.
                                        If (GirderGroupSettings.StageNumber <> 2) Then
                                            Dim P3DArraySrc As New Polygon3DArrayxStructure
                                            Dim P3DArraySrc2 As New Polygon3DArrayxStructure

                                            With P3DArraySrc
                                                .LineID = GarroLor.CadLineID.RkobID
                                                .HaiFile = "KOBAHAI"
                                                .HaiRec = KobanHatch.GID
                                                .StaFile = bbbFile
                                                .StaRec = iStaRec
                                                .JointId = 2501
                                                .FgoName = sFgoName
                                                .Buzai1 = GirderGroupSettings.CenterBottomWidth
                                                .Buzai2 = GirderGroupSettings.CenterDeckDepth
                                                .GUID = KobanHatch.GUID
                                                .ShapeType = KOBAMENTypeNUM.KOBAMENType_NAZO
                                                .FloorFrom = strKaisou1
                                                .FloorTo = strKaiso2
                                            End With
                                            With P3DArraySrc2
                                                .LineID = GarroLor.CadLineID.RkobFs
                                                .HaiFile = "KOBAHAI"
                                                .HaiRec = KobanHatch.GID
                                                .StaFile = bbbFile
                                                .StaRec = iStaRec
                                                .JointId = 2501
                                                .FgoName = sFgoName
                                                ' The core record is the centre-line section widened
                                                ' by the beam's four Fks margins. For example, a
                                                ' width of 300 with LW = 50 and RW = 50 gives 400,
                                                ' and Buzai2 grows by DW + UW in the same way.
                                                .Buzai1 = GirderGroupSettings.CenterBottomWidth + KobanHatch.Fks.LW + KobanHatch.Fks.RW
                                                .Buzai2 = GirderGroupSettings.CenterDeckDepth + KobanHatch.Fks.DW + KobanHatch.Fks.UW
                                                .GUID = KobanHatch.GUID
                                                .ShapeType = KOBAMENTypeNUM.KOBAMENType_NAZO
                                                .FloorFrom = strKaisou1
                                                .FloorTo = strKaiso2
                                            End With
                                            ' Both records are passed ByRef, and AddLineSolids
                                            ' fills their axis points, Connect list and solids in
                                            ' place.
                                            Call AddLineSolids(SNode, ENode, P3DArraySrc, P3DArraySrc2)

                                            ' The core record is stored only when the centre-line
                                            ' record produced solids, so a core record never
                                            ' appears without its centre-line record just before
                                            ' it.
                                            If P3DArraySrc.SolidNum > 0 Then
                                                iPCNT = iPCNT + 1
                                                If iPCNT > KOBAINum Then
                                                    KOBAINum = KOBAINum + 1000
                                                    ReDim Preserve PolygonArray(KOBAINum)
                                                End If
                                                ' A clone is stored because P3DArraySrc is a local
                                                ' that is rebuilt for the next beam.
                                                PolygonArray(iPCNT) = P3DArraySrc.Clone
                                                If P3DArraySrc2.SolidNum > 0 Then
                                                    iPCNT = iPCNT + 1
                                                    If iPCNT > KOBAINum Then
                                                        KOBAINum = KOBAINum + 1000
                                                        ReDim Preserve PolygonArray(KOBAINum)
                                                    End If
                                                    PolygonArray(iPCNT) = P3DArraySrc2.Clone
                                                End If
                                            End If
                                        End If
                                        If (GirderGroupSettings.StageNumber <> 1) Then
                                            Dim P3DArray As New Polygon3DArrayxStructure

                                            With P3DArray
                                                .LineID = GarroLor.CadLineID.SkobID
                                                .HaiFile = "KOBAHAI"
                                                .HaiRec = KobanHatch.GID
                                                .StaFile = bbbFile
                                                .StaRec = iStaRec
                                                .JointId = 3201
                                                .FgoName = sFgoName
                                                .GUID = KobanHatch.GUID
                                                ' Unlike the two records above, this one takes its
                                                ' shape code from GetShapeCode() instead of the zero
                                                ' enum value.
                                                .ShapeType = GetShapeCode()
                                                .FloorFrom = strKaisou1
                                                .FloorTo = strKaiso2
                                            End With

                                            ' BuildBeamSolids fills P3DArray in place. A record
                                            ' left with SolidNum 0 is dropped.
                                            Call BuildBeamSolids(SNode, ENode, P3DArray)

                                            If P3DArray.SolidNum > 0 Then
                                                iPCNT = iPCNT + 1
                                                If iPCNT > KOBAINum Then
                                                    KOBAINum = KOBAINum + 1000
                                                    ReDim Preserve PolygonArray(KOBAINum)
                                                End If
                                                PolygonArray(iPCNT) = P3DArray.Clone
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Next I

                ' Trims the spare growth slots, so the upper bound equals the number of stored
                ' records. When nothing was stored, only the empty slot 0 is left.
                ReDim Preserve PolygonArray(iPCNT)

                ' The model receives the same array that is returned, with slot 0 still empty.
                Call MergePolygonsIntoModel(PolygonArray)

                If GaugeEnabled Then
                    Call GaugeProgress.GaugePercent(100, MemberFlags.ItemNames(MemberFlags.BeamIndex))
                End If

            End If

            Return PolygonArray

        End Function

        ''' <summary>
        ''' 梁芯からＲＣ梁を算出処理
        ''' </summary>
        Private Shared Sub AddLineSolids(ByVal KEINOD1 As KEINODExStructure, ByVal KEINOD2 As KEINODExStructure,
                                         ByRef PolygonArrayCenterLine As Polygon3DArrayxStructure,
                                         ByRef PolygonArrayCoreLine As Polygon3DArrayxStructure)

            ' Index in AllData.PolygonArray of the first record whose HaiRec equals this beam's
            ' GID, or 0 if there is none. It is handed to FindConnectedPolygons.
            Dim EndWallNum As Integer

            Dim StartPoint As New Point3D
            Dim EndPoint As New Point3D
            Dim StartRCPoint As New Point3D
            Dim EndRCPoint As New Point3D

            Dim STopBase As New Point3D
            Dim ETopBase As New Point3D

            Dim iPolArray1() As Polygon3DArrayxStructure.Polygon3DSolid
            Dim iPolArray2() As Polygon3DArrayxStructure.Polygon3DSolid

            Dim retPoint As New Point3D

            ' Slot 0 is a placeholder, and the builders append solids from index 1. That way
            ' UBound equals the solid count, so two built solids give UBound = 2 and SolidNum = 2.
            ReDim iPolArray1(0)
            iPolArray1(0) = New Polygon3DArrayxStructure.Polygon3DSolid

            ReDim iPolArray2(0)
            iPolArray2(0) = New Polygon3DArrayxStructure.Polygon3DSolid

            StartPoint.x = KEINOD1.PosiX
            EndPoint.x = KEINOD2.PosiX
            StartPoint.y = KEINOD1.PosiY
            EndPoint.y = KEINOD2.PosiY
            StartPoint.z = KEINOD1.PosiZ
            EndPoint.z = KEINOD2.PosiZ

            ' The RC axis is the node axis shifted by separate per-end offsets, so the RC line can
            ' be skewed relative to the node line.
            StartRCPoint.x = StartPoint.x + KobanHatch.OffsetRC.SX
            EndRCPoint.x = EndPoint.x + KobanHatch.OffsetRC.EX

            StartRCPoint.y = StartPoint.y + KobanHatch.OffsetRC.SY
            EndRCPoint.y = EndPoint.y + KobanHatch.OffsetRC.EY

            StartRCPoint.z = StartPoint.z + KobanHatch.OffsetRC.SZ
            EndRCPoint.z = EndPoint.z + KobanHatch.OffsetRC.EZ

            ' STopBase and ETopBase start as copies of the RC ends. The end search below may
            ' replace them with trimmed end points.
            STopBase = New Point3D(StartRCPoint)
            ETopBase = New Point3D(EndRCPoint)


            Const TolerMin As Double = 0.000001

            Dim StartPosOffset As Double
            Dim EndPosOffset As Double

            Dim wHeikinLenRC As Double
            Dim wXYLenRC As Double
            wHeikinLenRC = PointPointDist3D(StartRCPoint, EndRCPoint)
            wXYLenRC = PointPointDist(StartRCPoint.X, StartRCPoint.Y, EndRCPoint.X, EndRCPoint.Y)

            ' Beams shorter than 0.100001 in 3D, and vertical members whose plan length is below
            ' TolerMin, produce no solids. The output records are then left as they were passed
            ' in.
            If Not (wHeikinLenRC < TolerMin OrElse wXYLenRC < TolerMin OrElse wHeikinLenRC < 0.100001) Then

                StartPosOffset = 0.0
                EndPosOffset = 0.0

                Dim KaisouNum As Integer
                Dim iKaisouF As Integer
                EndWallNum = 0
                ' The search covers indices 1 to PolygonCount of the shared model array and keeps
                ' the first match.
                For iKaisouF = 1 To PolygonCount
                    If AllData.PolygonArray(iKaisouF).HaiRec = KobanHatch.GID Then
                        EndWallNum = iKaisouF
                        Exit For
                    End If
                Next iKaisouF
                '壁芯から、左右にオフセット
                If Math.Abs(STopBase.x - ETopBase.x) > Math.Abs(STopBase.y - ETopBase.y) Then
                    KaisouNum = 0
                Else
                    KaisouNum = 1
                End If

                If KaisouNum = 0 Then
                    Call BuildXPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)

                    If STopBase.x = ETopBase.x Then
                        Call BuildYPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)
                    End If
                Else
                    Call BuildYPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)

                    If STopBase.y = ETopBase.y Then
                        Call BuildXPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)
                    End If

                End If


                ' This first, untrimmed result is written into the centre-line record so
                ' FindConnectedPolygons can test it against the model. It is also what remains if
                ' the trimmed line turns out to be degenerate later.
                PolygonArrayCenterLine.SinSx = StartRCPoint.x
                PolygonArrayCenterLine.SinSy = StartRCPoint.y
                PolygonArrayCenterLine.SinSz = StartRCPoint.z
                PolygonArrayCenterLine.SinEx = EndRCPoint.x
                PolygonArrayCenterLine.SinEy = EndRCPoint.y
                PolygonArrayCenterLine.SinEz = EndRCPoint.z
                PolygonArrayCenterLine.SolidNum = UBound(iPolArray1)

                ReDim PolygonArrayCenterLine.Solids(UBound(iPolArray1))

                Dim ii As Integer
                Dim iii As Integer

                For ii = 1 To UBound(iPolArray1)
                    ' Each solid and point is created anew and filled field by field, so the
                    ' record does not hold the working array's objects, which are reset just
                    ' below.
                    PolygonArrayCenterLine.Solids(ii) = New Polygon3DArrayxStructure.Polygon3DSolid
                    PolygonArrayCenterLine.Solids(ii).PointNum = iPolArray1(ii).PointNum
                    PolygonArrayCenterLine.Solids(ii).PointFlag = iPolArray1(ii).PointFlag
                    PolygonArrayCenterLine.Solids(ii).PointNot = iPolArray1(ii).PointNot

                    ReDim PolygonArrayCenterLine.Solids(ii).Points(UBound(iPolArray1(ii).Points))

                    For iii = 0 To UBound(iPolArray1(ii).Points)
                        PolygonArrayCenterLine.Solids(ii).Points(iii) = New Polygon3DArrayxStructure.Polygon3DPoint

                        PolygonArrayCenterLine.Solids(ii).Points(iii).x = iPolArray1(ii).Points(iii).x
                        PolygonArrayCenterLine.Solids(ii).Points(iii).y = iPolArray1(ii).Points(iii).y
                        PolygonArrayCenterLine.Solids(ii).Points(iii).z = iPolArray1(ii).Points(iii).z
                    Next iii
                Next ii


                ' The working arrays are cleared back to the single placeholder so the second
                ' build after trimming starts from an empty list.
                ReDim iPolArray1(0)
                iPolArray1(0) = New Polygon3DArrayxStructure.Polygon3DSolid

                ReDim iPolArray2(0)
                iPolArray2(0) = New Polygon3DArrayxStructure.Polygon3DSolid


                ' Each Connect entry gives a model index in ConnectHaiRec and, in BUI, the beam
                ' end it touches. BUI is compared with 1 for the start and 2 for the end in the
                ' loop below.
                Dim Connect() As Polygon3DArrayxStructure.Polygon3DConnect = FindConnectedPolygons(EndWallNum, PolygonArrayCenterLine)

                ReDim PolygonArrayCenterLine.Connect(UBound(Connect))
                For iii = 1 To UBound(Connect)
                    PolygonArrayCenterLine.Connect(iii) = New Polygon3DArrayxStructure.Polygon3DConnect

                    PolygonArrayCenterLine.Connect(iii).BUI = Connect(iii).BUI
                    PolygonArrayCenterLine.Connect(iii).ConnectHaiRec = Connect(iii).ConnectHaiRec

                Next iii

                Dim iFlg As Integer

                ' Pass 1 handles the start end and pass 2 the end end. Each pass resets its own
                ' trimmed base point to the untrimmed RC end before it searches.
                For iFlg = 1 To 2
                    Dim sp As Point3D = Nothing

                    If iFlg = 1 Then
                        Dim skeinoD1 = New KEINODExStructure(KEINOD1)

                        sp = New Point3D(StartRCPoint)
                        STopBase = New Point3D(sp)

                    Else
                        Dim skeinoD2 = New KEINODExStructure(KEINOD2)

                        sp = New Point3D(EndRCPoint)
                        ETopBase = New Point3D(sp)
                    End If


                    ' AndAlso binds tighter than OrElse, so this reads as (start pass with
                    ' AutoFlagS set) or (end pass with AutoFlagE set). An end with its flag at 0
                    ' keeps the untrimmed RC point.
                    If iFlg = 1 AndAlso KobanHatch.AutoFlagS <> 0 OrElse iFlg = 2 AndAlso KobanHatch.AutoFlagE <> 0 Then

                        Dim ConnectHaiRec() As Integer
                        ' The array is sized for every connection, filled from index 1 with only
                        ' those at this end, and then shrunk to that count.
                        ReDim ConnectHaiRec(UBound(Connect))

                        Dim iConnectCNT As Integer = 0

                        For ii = 1 To UBound(Connect)
                            If Connect(ii).BUI = iFlg Then
                                iConnectCNT = iConnectCNT + 1
                                ConnectHaiRec(iConnectCNT) = AllData.PolygonArray(Connect(ii).ConnectHaiRec).HaiRec
                            End If
                        Next ii

                        ReDim Preserve ConnectHaiRec(iConnectCNT)

                        ' After the shrink, UBound is the number of connections at this end, and 0
                        ' means there is nothing to trim against.
                        If UBound(ConnectHaiRec) > 0 Then
                            '最短距離の構面を探す

                            Dim iD1 As Double = Double.MaxValue
                            Dim AngleBase As Double

                            ' The plan direction of the untrimmed RC line is used below to turn
                            ' the corners of axis-form solids so they line up with this beam.
                            AngleBase = PointPointDegree360(StartRCPoint.x, StartRCPoint.y, EndRCPoint.x, EndRCPoint.y)

                            For ii = 1 To UBound(ConnectHaiRec)
                                Dim ConnectHaiRecNum As Integer
                                ' SearchPolyData looks up the model index of the connected record
                                ' by its HaiRec, limited to the listed codes.
                                ConnectHaiRecNum = SearchPolyData(
                                {0,
                                 2402,
                                 2502,
                                 2302,
                                 2802,
                                 2602},
                                 ConnectHaiRec(ii),
                                 AllData.PolygonArray)

                                ' The connected record's axis ends come from its Sin fields. The
                                ' axis is used for the skip test below and for the perpendicular
                                ' offset of a hit.
                                Dim RecStartPoint As New Point3D(AllData.PolygonArray(ConnectHaiRecNum).SinSx, AllData.PolygonArray(ConnectHaiRecNum).SinSy, AllData.PolygonArray(ConnectHaiRecNum).SinSz)
                                Dim RecEndPoint As New Point3D(AllData.PolygonArray(ConnectHaiRecNum).SinEx, AllData.PolygonArray(ConnectHaiRecNum).SinEy, AllData.PolygonArray(ConnectHaiRecNum).SinEz)

                                '斜めの場合は同じ梁
                                If (AllData.PolygonArray(ConnectHaiRecNum).HaiFile = "KOBAHAI" And AllData.PolygonArray(ConnectHaiRecNum).LineID = GarroLor.CadLineID.RkobID) AndAlso
                                   IsNearEndpoint(sp, RecStartPoint.x, RecStartPoint.y, RecStartPoint.z, RecEndPoint.x, RecEndPoint.y, RecEndPoint.z) Then
                                    ' A connected centre-line beam record is skipped when this
                                    ' end's point lies on either of its axis ends in plan.
                                    Continue For
                                End If
                                Dim ij As Integer

                                ' Every solid of the connected record is tested, and each of its
                                ' four side faces may give a candidate cut point.
                                For ij = 1 To AllData.PolygonArray(ConnectHaiRecNum).SolidNum

                                    ' Only indices 1 to 8 are used. Corners 1 to 4 form one end
                                    ' ring and 5 to 8 the opposite one, in matching order.
                                    Dim SearchPoint(8) As Point3D
                                    Dim S2Point As Point3D

                                    Dim ir As Double
                                    Dim AAA As Integer

                                    ' A PointNum of -1 marks a solid stored as two axis points,
                                    ' Points(1) and Points(2), with a half-width in PointFlag.
                                    ' Corners 1-4 are set ±ir in X and Y around Points(1) and 5-8
                                    ' around Points(2), each at its own point's Z, then turned about
                                    ' that axis by AngleBase.
                                    If AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).PointNum = -1 Then

                                        ' PointFlag is reused here as the half-width ir. For
                                        ' example, ir = 200 around Points(1) = (1000,0,0) gives
                                        ' corners from (800,-200,0) to (1200,200,0) before the
                                        ' rotation.
                                        ir = AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).PointFlag


                                        Dim SearchPoint5 As New Point3D(AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(1).x,
                                                                       AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(1).y,
                                                                       AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(1).z)
                                        Dim SearchPoint7 As New Point3D(AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(2).x,
                                                                       AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(2).y,
                                                                       AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(2).z)

                                        SearchPoint(1) = New Point3D(SearchPoint5.x - ir, SearchPoint5.y - ir, SearchPoint5.z)
                                        SearchPoint(2) = New Point3D(SearchPoint5.x + ir, SearchPoint5.y - ir, SearchPoint5.z)
                                        SearchPoint(3) = New Point3D(SearchPoint5.x + ir, SearchPoint5.y + ir, SearchPoint5.z)
                                        SearchPoint(4) = New Point3D(SearchPoint5.x - ir, SearchPoint5.y + ir, SearchPoint5.z)
                                        SearchPoint(5) = New Point3D(SearchPoint7.x - ir, SearchPoint7.y - ir, SearchPoint7.z)
                                        SearchPoint(6) = New Point3D(SearchPoint7.x + ir, SearchPoint7.y - ir, SearchPoint7.z)
                                        SearchPoint(7) = New Point3D(SearchPoint7.x + ir, SearchPoint7.y + ir, SearchPoint7.z)
                                        SearchPoint(8) = New Point3D(SearchPoint7.x - ir, SearchPoint7.y + ir, SearchPoint7.z)

                                        For AAA = 1 To 8
                                            S2Point = New Point3D(SearchPoint(AAA))
                                            Call AxisRotate(SearchPoint(AAA), SearchPoint5, SearchPoint7, AngleBase, S2Point)
                                            SearchPoint(AAA) = New Point3D(S2Point)
                                        Next AAA
                                    Else
                                        ' Other solids are expected to store their eight corners
                                        ' in Points(1) to Points(8) in the same ring order.
                                        For AAA = 1 To 8

                                            SearchPoint(AAA) = New Point3D(AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(AAA).x,
                                                                         AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(AAA).y,
                                                                         AllData.PolygonArray(ConnectHaiRecNum).Solids(ij).Points(AAA).z)
                                        Next AAA
                                    End If

                                    Dim BBB As Integer
                                    Dim SI1, SI2, E_1, E_2 As Integer

                                    ' Each face joins an edge of the first ring to the matching
                                    ' edge of the second. Face 1, for example, uses corners 1, 2,
                                    ' 6 and 5.
                                    For BBB = 1 To 4

                                        Select Case BBB
                                            Case Is = 1
                                                SI1 = 1
                                                SI2 = 2
                                                E_1 = 6
                                                E_2 = 5
                                            Case Is = 2
                                                SI1 = 2
                                                SI2 = 3
                                                E_1 = 7
                                                E_2 = 6
                                            Case Is = 3
                                                SI1 = 3
                                                SI2 = 4
                                                E_1 = 8
                                                E_2 = 7
                                            Case Is = 4
                                                SI1 = 4
                                                SI2 = 1
                                                E_1 = 5
                                                E_2 = 8
                                        End Select

                                        ' For connected records of the RharID or RkobID lines,
                                        ' faces 1 and 3 are never tested, so only faces 2 and 4
                                        ' can trim this beam.
                                        If BBB = 1 OrElse BBB = 3 Then
                                            Select Case AllData.PolygonArray(ConnectHaiRecNum).LineID
                                                Case Is = GarroLor.CadLineID.RharID
                                                    Continue For

                                                Case Is = GarroLor.CadLineID.RkobID
                                                    Continue For
                                            End Select

                                        End If

                                        ' The bounding box of the face's four corners limits where
                                        ' the line-plane hit counts as lying on the face.
                                        Dim BB As New BoundingBox3D
                                        MinMax3D(SearchPoint(SI1), 0.0, BB)
                                        MinMax3D(SearchPoint(SI2), 0.0, BB)
                                        MinMax3D(SearchPoint(E_1), 0.0, BB)
                                        MinMax3D(SearchPoint(E_2), 0.0, BB)

                                        ' The plane is defined by three of the face's corners. The
                                        ' fourth corner only enlarges the bounding box.
                                        Dim ST_Plane = New Plane3D(SearchPoint(SI1), SearchPoint(SI2), SearchPoint(E_1))

                                        ' The line through the current trimmed base points must
                                        ' cross the plane to go on. The hit actually tested comes
                                        ' from the second call, which recomputes retPoint on the
                                        ' untrimmed RC line.
                                        If CalcCrossLinePlane(STopBase, ETopBase, ST_Plane, retPoint) = -1 Then
                                            Continue For
                                        Else
                                            If CalcCrossLinePlane(StartRCPoint, EndRCPoint, ST_Plane, retPoint) = -1 Then
                                                Continue For
                                            End If
                                        End If

                                        ' Each axis is checked against the box widened by
                                        ' Tolerance, so a hit on a flat face whose box has zero
                                        ' thickness still passes.
                                        If retPoint.x >= BB.Xmin - Tolerance And retPoint.x <= BB.Xmax + Tolerance Then
                                            If retPoint.y >= BB.Ymin - Tolerance And retPoint.y <= BB.Ymax + Tolerance Then
                                                If retPoint.z >= BB.Zmin - Tolerance And retPoint.z <= BB.Zmax + Tolerance Then
                                                    Dim wPointD As Double = 0.0

                                                    ' The start keeps the hit closest to the far RC end,
                                                    ' and the end keeps the one closest to the start.
                                                    ' This gives the shortest member among all faces
                                                    ' crossed, because iD1 is reset for each pass.
                                                    If iFlg = 1 Then

                                                        wPointD = PointPointDist3D(EndRCPoint, retPoint)
                                                        If iD1 > wPointD Then
                                                            iD1 = wPointD
                                                            ' The hit's distance from the connected member's
                                                            ' axis is kept as this end's offset and used below
                                                            ' when the RC end point is rebuilt.
                                                            StartPosOffset = LinePointDist3D(RecStartPoint, RecEndPoint, retPoint)
                                                            STopBase = New Point3D(retPoint)
                                                        End If
                                                    Else

                                                        wPointD = PointPointDist3D(StartRCPoint, retPoint)
                                                        If iD1 > wPointD Then
                                                            iD1 = wPointD
                                                            EndPosOffset = LinePointDist3D(RecStartPoint, RecEndPoint, retPoint)
                                                            ETopBase = New Point3D(retPoint)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next BBB
                                Next ij

                            Next ii
                        End If

                    End If
                Next iFlg

                ' The builder axis is chosen again because the trimmed base points can change
                ' which plan direction dominates.
                If Math.Abs(STopBase.x - ETopBase.x) > Math.Abs(STopBase.y - ETopBase.y) Then
                    KaisouNum = 0
                Else
                    KaisouNum = 1
                End If


                ' If trimming brought both ends together, nothing is rebuilt. The centre-line
                ' record keeps its first-pass solids and the core record is not filled here.
                If Not (PointPointDist3D(STopBase, ETopBase) < TolerMin) Then

                    Dim iAngle As Double

                    ' iAngle holds the 3D length of the trimmed line, not an angle.
                    iAngle = PointPointDist3D(STopBase, ETopBase)
                    '小梁にかわる部分
                    If GirderGroupSettings.TypeRC <> "A" Then
                        ' Zero lengths default to a quarter of the trimmed length, so 6000 gives
                        ' 1500 on each side. The values are written back into GirderGroupSettings,
                        ' so later beams see them as non-zero.
                        If GirderGroupSettings.LeftLengthRc = 0 Then GirderGroupSettings.LeftLengthRc = iAngle / 4
                        If GirderGroupSettings.RightLengthRc = 0 Then GirderGroupSettings.RightLengthRc = iAngle / 4
                    End If
                    ' When both side lengths together reach the member length, they are scaled to
                    ' it in proportion and each is shortened by 0.01. For example, 4000 + 4000 on
                    ' a length of 6000 gives a = 3000, then 2999.99 and 2999.99.
                    If ((GirderGroupSettings.LeftLengthRc > 0) And (GirderGroupSettings.RightLengthRc > 0) And ((GirderGroupSettings.LeftLengthRc + GirderGroupSettings.RightLengthRc) - iAngle > -0.00001)) Then
                        '両側に梁があって長さが余る場合は勝手に積上
                        Dim a As Double = iAngle * GirderGroupSettings.LeftLengthRc / (GirderGroupSettings.LeftLengthRc + GirderGroupSettings.RightLengthRc)
                        GirderGroupSettings.LeftLengthRc = a - 0.01
                        GirderGroupSettings.RightLengthRc = iAngle - a - 0.01
                    End If

                    ' The RC end points are rebuilt from the trimmed base points, the direction to
                    ' the other trimmed end and each end's offset from the connected axis. When an
                    ' end was not trimmed, its offset is 0.
                    Call CalcMove3D(STopBase, ETopBase, STopBase, StartPosOffset, retPoint)
                    StartRCPoint = New Point3D(retPoint)

                    Call CalcMove3D(ETopBase, STopBase, ETopBase, EndPosOffset, retPoint)
                    EndRCPoint = New Point3D(retPoint)

                    If KaisouNum = 0 Then
                        ' The solids are built a second time, now between the trimmed base points,
                        ' into the cleared working arrays.
                        Call BuildXPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)

                        If STopBase.x = ETopBase.x Then
                            Call BuildYPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)
                        End If
                    Else
                        Call BuildYPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)

                        If STopBase.y = ETopBase.y Then
                            Call BuildXPlaneSolids(STopBase, ETopBase, iPolArray1, iPolArray2)
                        End If

                    End If

                    '底に合わせる
                    Call RotateSolidPoints(New Point3D(StartRCPoint.x, StartRCPoint.y, StartRCPoint.z - GirderGroupSettings.CenterDeckDepth / 2),
                                           New Point3D(EndRCPoint.x, EndRCPoint.y, EndRCPoint.z - GirderGroupSettings.CenterDeckDepth / 2),
                                           iPolArray1)
                    ' The core solids are placed with the same lowered axis as the centre-line
                    ' solids, so both stay aligned.
                    Call RotateSolidPoints(New Point3D(StartRCPoint.x, StartRCPoint.y, StartRCPoint.z - GirderGroupSettings.CenterDeckDepth / 2),
                                           New Point3D(EndRCPoint.x, EndRCPoint.y, EndRCPoint.z - GirderGroupSettings.CenterDeckDepth / 2),
                                           iPolArray2)

                    ' Beams whose Angle is plus or minus 90 or 270 are raised by half the
                    ' difference between section depth and width. This applies to points 1 to
                    ' PointNum of each solid with a positive PointNum.
                    If (Math.Abs(KobanHatch.Angle) = 90 Or Math.Abs(KobanHatch.Angle) = 270) Then

                        ' For example, a depth of 700 and a width of 400 give KC = 150.
                        Dim KC As Double = (GirderGroupSettings.CenterDeckDepth - GirderGroupSettings.CenterBottomWidth) / 2

                        For ii = 1 To UBound(iPolArray1)
                            If iPolArray1(ii).PointNum > 0 Then
                                For iii = 1 To iPolArray1(ii).PointNum
                                    iPolArray1(ii).Points(iii).z += KC
                                Next
                            End If
                        Next
                        For ii = 1 To UBound(iPolArray2)
                            If iPolArray2(ii).PointNum > 0 Then
                                For iii = 1 To iPolArray2(ii).PointNum
                                    iPolArray2(ii).Points(iii).z += KC
                                Next
                            End If
                        Next

                    End If


                    ' The axis ends stored on both records are the rebuilt RC points, not the
                    ' trimmed base points the solids were built between.
                    PolygonArrayCenterLine.SinSx = StartRCPoint.x
                    PolygonArrayCenterLine.SinSy = StartRCPoint.y
                    PolygonArrayCenterLine.SinSz = StartRCPoint.z
                    PolygonArrayCenterLine.SinEx = EndRCPoint.x
                    PolygonArrayCenterLine.SinEy = EndRCPoint.y
                    PolygonArrayCenterLine.SinEz = EndRCPoint.z
                    PolygonArrayCenterLine.SolidNum = UBound(iPolArray1)

                    ReDim PolygonArrayCenterLine.Solids(UBound(iPolArray1))

                    Dim i As Integer

                    For i = 1 To UBound(iPolArray1)
                        PolygonArrayCenterLine.Solids(i) = New Polygon3DArrayxStructure.Polygon3DSolid
                        PolygonArrayCenterLine.Solids(i).PointNum = iPolArray1(i).PointNum
                        PolygonArrayCenterLine.Solids(i).PointFlag = iPolArray1(i).PointFlag
                        PolygonArrayCenterLine.Solids(i).PointNot = iPolArray1(i).PointNot

                        ReDim PolygonArrayCenterLine.Solids(i).Points(UBound(iPolArray1(i).Points))

                        For ii = 0 To UBound(iPolArray1(i).Points)
                            PolygonArrayCenterLine.Solids(i).Points(ii) = New Polygon3DArrayxStructure.Polygon3DPoint

                            PolygonArrayCenterLine.Solids(i).Points(ii).x = iPolArray1(i).Points(ii).x
                            PolygonArrayCenterLine.Solids(i).Points(ii).y = iPolArray1(i).Points(ii).y
                            PolygonArrayCenterLine.Solids(i).Points(ii).z = iPolArray1(i).Points(ii).z
                        Next ii
                    Next i

                    ' The core record gets the same axis ends as the centre-line record, and its
                    ' solids are copied from the second working array.
                    PolygonArrayCoreLine.SinSx = StartRCPoint.x
                    PolygonArrayCoreLine.SinSy = StartRCPoint.y
                    PolygonArrayCoreLine.SinSz = StartRCPoint.z
                    PolygonArrayCoreLine.SinEx = EndRCPoint.x
                    PolygonArrayCoreLine.SinEy = EndRCPoint.y
                    PolygonArrayCoreLine.SinEz = EndRCPoint.z
                    PolygonArrayCoreLine.SolidNum = UBound(iPolArray2)

                    ReDim PolygonArrayCoreLine.Solids(UBound(iPolArray2))

                    For i = 1 To UBound(iPolArray2)
                        PolygonArrayCoreLine.Solids(i) = New Polygon3DArrayxStructure.Polygon3DSolid
                        PolygonArrayCoreLine.Solids(i).PointNum = iPolArray2(i).PointNum
                        PolygonArrayCoreLine.Solids(i).PointFlag = iPolArray2(i).PointFlag
                        PolygonArrayCoreLine.Solids(i).PointNot = iPolArray2(i).PointNot

                        ReDim PolygonArrayCoreLine.Solids(i).Points(UBound(iPolArray2(i).Points))

                        For ii = 0 To UBound(iPolArray2(i).Points)
                            PolygonArrayCoreLine.Solids(i).Points(ii) = New Polygon3DArrayxStructure.Polygon3DPoint

                            PolygonArrayCoreLine.Solids(i).Points(ii).x = iPolArray2(i).Points(ii).x
                            PolygonArrayCoreLine.Solids(i).Points(ii).y = iPolArray2(i).Points(ii).y
                            PolygonArrayCoreLine.Solids(i).Points(ii).z = iPolArray2(i).Points(ii).z
                        Next ii
                    Next i

                End If
            End If

        End Sub

        ''' <summary>
        ''' Compares STP with two points in X and Y only, ignoring Z. It returns True when either
        ''' point is closer than Tolerance on both plan axes, and False otherwise.
        ''' </summary>
        Private Shared Function IsNearEndpoint(ByVal STP As Point3D, ByVal ETPX As Double, ByVal ETPY As Double, ByVal ETPZ As Double, ByVal RecSPX As Double, ByVal RecSPY As Double, ByVal RecSPZ As Double) As Boolean

            IsNearEndpoint = False

            If (Math.Abs(STP.x - ETPX) < Tolerance) And (Math.Abs(STP.y - ETPY) < Tolerance) Then
                IsNearEndpoint = True
            ElseIf (Math.Abs(STP.x - RecSPX) < Tolerance) And (Math.Abs(STP.y - RecSPY) < Tolerance) Then
                IsNearEndpoint = True
            End If
        End Function

    End Class
End Namespace
