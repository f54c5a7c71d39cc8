' Builds the 3D solids of a column member running between two nodes and writes them into five
' outputs: a main set, two critical-section sets, a hidden set and a mask set. The offset axis is
' ordered bottom to top and cut by horizontal planes at the joint height, the anchor level and the
' plate thickness into up to three segments. Each active segment appends solids through
' AppendSectionSolids to one working array whose slot 0 is an unused placeholder. The routine
' reads and also rewrites shared settings (joint flag and position, anchor depth, column joint
' data), so a segment that collapses switches its feature off for later callers as well. An output
' that is not reached keeps whatever the caller passed in.
Imports GarroLor
Imports GarroLor.CoordTool
Imports SCLib4
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Class PolygonBuilder2

    ''' <summary>
    ''' kind drives the plate handling: "BPLSTA" enables the anchor cut and BuildPolygonSolids,
    ''' "CBPSTA" enables BuildPlateSolids, and both apply the thickness cut; an empty kind skips the
    ''' hidden and mask outputs.
    ''' </summary>
    Private Shared Sub BuildMemberSolids(
        ByVal startNode As KEINODExStructure, ByVal endNode As KEINODExStructure, ByVal kind As String,
        ByRef mainSolids As Polygon3DArrayxStructure, ByRef criticalSolidsA As Polygon3DArrayxStructure, ByRef criticalSolidsB As Polygon3DArrayxStructure, ByRef hiddenSolids As Polygon3DArrayxStructure, ByRef maskSolids As Polygon3DArrayxStructure)
        ' Filled per segment by GetSignMarks and handed straight to AppendSectionSolids.
        Dim valX1 As Double, valX2 As Double, valY1 As Double, valY2 As Double
        Dim p2h As New CoordTool.Point3D
        Dim p3h As New CoordTool.Point3D
        Dim p2m As New CoordTool.Point3D
        Dim p3m As New CoordTool.Point3D
        ' Each working array starts with one placeholder at index 0, so UBound equals the number
        ' of real solids and every copy loop below begins at 1.
        Dim typ(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid : typ(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim typkei(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim typjs(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        typkei(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        typjs(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim typhid(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim typms(0) As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        typhid(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        typms(0) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        ' Three axis segments: 0 runs from the joint up to the top, 1 from the anchor level (or
        ' the bottom) to just below the joint, and 2 from the bottom to the anchor level;
        ' limPatHid marks which of them produce solids.
        Dim limHid(2) As CoordTool.Line3D
        limHid(0) = New CoordTool.Line3D
        limHid(1) = New CoordTool.Line3D
        limHid(2) = New CoordTool.Line3D
        Dim limPatHid(2) As Boolean
        limPatHid(0) = False : limPatHid(1) = False : limPatHid(2) = False
        '座標設定
        p2h.x = startNode.PosiX : p3h.x = endNode.PosiX
        p2h.y = startNode.PosiY : p3h.y = endNode.PosiY
        p2h.z = startNode.PosiZ : p3h.z = endNode.PosiZ
        ' The h points are the raw node positions and the m points add the bottom (B) and top (T)
        ' offsets; everything below uses the m points except the joint height.
        p2m.x = p2h.x + ColumnCoreHatch.OffsetRC.BX : p3m.x = p3h.x + ColumnCoreHatch.OffsetRC.TX
        p2m.y = p2h.y + ColumnCoreHatch.OffsetRC.BY : p3m.y = p3h.y + ColumnCoreHatch.OffsetRC.TY
        p2m.z = p2h.z + ColumnCoreHatch.OffsetRC.BZ : p3m.z = p3h.z + ColumnCoreHatch.OffsetRC.TZ
        ' Both pairs are swapped together so index 2 is the lower end; the plane cuts below assume
        ' a segment's start lies below its end.
        If p2m.z > p3m.z Then
            SwapValue(p2m.x, p3m.x) : SwapValue(p2h.x, p3h.x)
            SwapValue(p2m.y, p3m.y) : SwapValue(p2h.y, p3h.y)
            SwapValue(p2m.z, p3m.z) : SwapValue(p2h.z, p3h.z)
        End If
        ' A zero-length axis leaves every output untouched.
        If PointPointDist3D(p2m, p3m) < 0.000001 Then Exit Sub
        Dim limHt As Double = 0
        Dim limHb As Double = 0
        If ColumnCoreHatch.Joint.Flag = 1 Then
            ' Joint height is measured from the unoffset lower node: p2h.z 0 and Pos 1000 give
            ' limHt 1000.
            limHt = p2h.z + ColumnCoreHatch.Joint.Pos
            If kind = "BPLSTA" Then
                limHb = p2m.z + BasePlateSettings.ANKSB
                ' An anchor level within 1 of the joint, e.g. ANKSB 999 under limHt 1000, leaves
                ' no room for the middle segment, so the joint is switched off in the shared
                ' settings.
                If limHb >= limHt - 1 Then ColumnCoreHatch.Joint.Flag = 0 : ColumnCoreHatch.Joint.Pos = 0
                ' An anchor level at or above the top turns the anchor cut off for this and later
                ' calls.
                If p3m.z <= limHb Then BasePlateSettings.ANKSB = 0
            End If
            ' A joint at or above the top, or a bottom within 1 of the joint, disables the joint
            ' in the shared settings.
            If p3m.z <= limHt Then ColumnCoreHatch.Joint.Flag = 0 : ColumnCoreHatch.Joint.Pos = 0
            If p2m.z >= limHt - 1 Then ColumnCoreHatch.Joint.Flag = 0 : ColumnCoreHatch.Joint.Pos = 0
        End If
        'JNT
        limHid(0) = New CoordTool.Line3D(p2m.x, p2m.y, p2m.z, p3m.x, p3m.y, p3m.z)
        limHid(1) = New CoordTool.Line3D(p2m.x, p2m.y, p2m.z, p3m.x, p3m.y, p3m.z)
        limHid(2) = New CoordTool.Line3D(p2m.x, p2m.y, p2m.z, p3m.x, p3m.y, p3m.z)
        ' Segment 0 is always emitted; it shrinks to the part above the joint only when the joint
        ' cut finds an intersection.
        limPatHid(0) = True
#Region "JNT"
        Dim buhpat As Boolean
        buhpat = False
        If ColumnCoreHatch.Joint.Flag = 1 Then
            ' The three points share one z, so the plane is horizontal at limHt; a result of -1
            ' from CalcCrossLinePlane leaves the segment's endpoint unchanged.
            Dim ssz As New CoordTool.Plane3D(0, 0, limHt, 1000, 0, limHt, 0, 1000, limHt)
            Dim ics1 As New CoordTool.Point3D
            If CalcCrossLinePlane(p2m, p3m, ssz, ics1) <> -1 Then limHid(0).sx = ics1.x : limHid(0).sy = ics1.y : limHid(0).sz = ics1.z
            ' A second plane 1 below the joint ends segments 1 and 2, leaving a gap of 1 under
            ' segment 0; buhpat records that gap for the face copy in part 1.
            ssz = New CoordTool.Plane3D(0, 0, limHt - 1, 1000, 0, limHt - 1, 0, 1000, limHt - 1)
            Dim ics3 As New CoordTool.Point3D
            If CalcCrossLinePlane(p2m, p3m, ssz, ics3) <> -1 Then
                limHid(1).ex = ics3.x : limHid(1).ey = ics3.y : limHid(1).ez = ics3.z : limPatHid(1) = True
                limHid(2).ex = ics3.x : limHid(2).ey = ics3.y : limHid(2).ez = ics3.z : buhpat = True
            End If
        End If
#End Region
#Region "BPLSTA"
        ' Segment 1 now starts at the anchor level and segment 2 becomes the piece from the bottom
        ' up to it. With p2m.z 0, ANKSB 300 and limHt 1000: segment 2 is 0–300, segment 1 is
        ' 300–999 and segment 0 is 1000–top; without a joint, segment 1 stays inactive.
        If kind = "BPLSTA" AndAlso BasePlateSettings.ANKSB > 0 Then
            limHb = p2m.z + BasePlateSettings.ANKSB
            Dim ssz2 As New CoordTool.Plane3D(0, 0, limHb, 1000, 0, limHb, 0, 1000, limHb)
            Dim ics2 As New CoordTool.Point3D
            If CalcCrossLinePlane(p2m, p3m, ssz2, ics2) <> -1 Then
                limHid(1).sx = ics2.x : limHid(1).sy = ics2.y : limHid(1).sz = ics2.z
                limHid(2).ex = ics2.x : limHid(2).ey = ics2.y : limHid(2).ez = ics2.z : limPatHid(2) = True 'BPLSTAは常に貫通じゃない
            End If
        End If
#End Region
#Region "TT"
        ' Only the lowest active segment is trimmed: its start rises to p2m.z plus the thickness
        ' and the GoTo skips the rest. If the start reaches or passes the end, that segment is
        ' dropped, its feature (anchor or joint) is reset in the shared settings, and the cut
        ' passes to the next segment up, ending at segment 0. In the example above, TT 25 turns
        ' segment 2 into 25–300 and touches nothing else.
        If (kind = "BPLSTA" AndAlso BasePlateSettings.TT > 0) Or (kind = "CBPSTA" AndAlso ColumnBasePlateSettings.Plate.TT > 0) Then
            Dim tatk As Double = 0
            If kind = "BPLSTA" AndAlso BasePlateSettings.TT > 0 Then tatk = BasePlateSettings.TT
            If kind = "CBPSTA" AndAlso ColumnBasePlateSettings.Plate.TT > 0 Then tatk = ColumnBasePlateSettings.Plate.TT
            Dim ssz As New CoordTool.Plane3D(0, 0, p2m.z + tatk, 1000, 0, p2m.z + tatk, 0, 1000, p2m.z + tatk)
            Dim ics As New CoordTool.Point3D
            If CalcCrossLinePlane(p2m, p3m, ssz, ics) <> -1 Then
                If limPatHid(2) = True Then
                    limHid(2).sx = ics.x : limHid(2).sy = ics.y : limHid(2).sz = ics.z
                    If limHid(2).sz >= limHid(2).ez Then limPatHid(2) = False : BasePlateSettings.ANKSB = 0 Else GoTo TTend
                End If
                If limPatHid(1) = True Then
                    limHid(1).sx = ics.x : limHid(1).sy = ics.y : limHid(1).sz = ics.z
                    If limHid(1).sz >= limHid(1).ez Then limPatHid(1) = False : ColumnCoreHatch.Joint.Flag = 0 : ColumnCoreHatch.Joint.Pos = 0 Else GoTo TTend
                End If
                limHid(0).sx = ics.x : limHid(0).sy = ics.y : limHid(0).sz = ics.z
            End If
        End If
TTend:
#End Region
        '----part 1
        Dim becpa As Integer = 0
        Dim tNew As Integer = 0
        Dim tNewEnd As Integer = 0
        Dim tOld As Integer = 0
        Dim tOldEnd As Integer = 0
        ' Segments are taken in order 0, 1, 2, each appending its solids to the end of typ.
        For hni As Integer = 0 To 2
            If limPatHid(hni) = True Then
                ' Index of the first solid this segment will append.
                Dim cnt As Integer = UBound(typ) + 1
                Dim markX As String = "C"
                Dim markY As String = "C"
                Call GetSignMarks(hni, valX1, markX, valX2, valY1, markY, valY2)
                Call AppendSectionSolids(hni, New CoordTool.Point3D(limHid(hni).sx, limHid(hni).sy, limHid(hni).sz),
                         New CoordTool.Point3D(limHid(hni).ex, limHid(hni).ey, limHid(hni).ez),
                         ColumnCoreHatch.AngleS.X, valX1, markX, valX2, ColumnCoreHatch.AngleS.Y, valY1, markY, valY2, kind, typ)
                becpa += 1
                ' With two active segments tNew holds the first range and tOld the second; with
                ' three, the first range is dropped, tNew takes the second, tOld the third, and
                ' buhpat is cleared because segments 1 and 2 meet with no gap.
                If tNew = 0 Then
                    tNew = cnt : tNewEnd = UBound(typ)
                Else
                    If tOld > 0 Then
                        tNew = tOld
                        tNewEnd = tOldEnd
                        buhpat = False
                    End If
                    tOld = cnt
                    tOldEnd = UBound(typ)
                End If
            End If
        Next
        ' With more than one segment and matching top and bottom patterns other than "P", the
        ' first half of the points of each solid in the tNew range overwrites the second half of
        ' the solid at the same position in the tOld range. Solids are paired by position, so the
        ' tOld range needs at least as many solids as the tNew range, with enough points in each.
        If becpa > 1 And SCLib4.RemoveSpaces(ColumnCoreSettings.TPat) <> "P" And SCLib4.RemoveSpaces(ColumnCoreSettings.TPat) = SCLib4.RemoveSpaces(ColumnCoreSettings.BPat) Then
            Dim cut1 As Integer = tOld
            For i As Integer = tNew To tNewEnd
                ' CInt rounds halves to even: PointNum 8 gives 4, 7 gives 4, 5 gives 2.
                Dim halfCnt As Integer = CInt(typ(i).PointNum / 2)
                For z As Integer = 1 To halfCnt
                    Dim typx As Double = typ(i).Points(z).x : Dim typy As Double = typ(i).Points(z).y : Dim typz As Double = typ(i).Points(z).z
                    ' Across the joint gap the copied point is first passed through CalcMove3D
                    ' with p3m and p2m as the direction points and 1 as the amount, matching the
                    ' gap of 1 left below the joint.
                    If buhpat Then
                        Call CoordTool.CalcMove3D(typ(i).Points(z).x, typ(i).Points(z).y, typ(i).Points(z).z,
                                p3m.x, p3m.y, p3m.z,
                                p2m.x, p2m.y, p2m.z, 1, typx, typy, typz)
                    End If
                    typ(cut1).Points(z + halfCnt).x = typx
                    typ(cut1).Points(z + halfCnt).y = typy
                    typ(cut1).Points(z + halfCnt).z = typz
                Next
                cut1 += 1
            Next
        End If
        'データセット
        Dim shid_TFx1 As Double = 0 : Dim shid_TFx2 As Double = 0
        ' Edge lengths come from the main solids only and are reused for every output.
        Call GetSolidEdgeLengths(typ, shid_TFx1, shid_TFx2)
        mainSolids.Buzai1 = shid_TFx1 : mainSolids.Buzai2 = shid_TFx2
        ' Every output records the sorted, offset axis p2m to p3m rather than the raw node
        ' positions.
        mainSolids.SinSx = p2m.x : mainSolids.SinSy = p2m.y : mainSolids.SinSz = p2m.z
        mainSolids.SinEx = p3m.x : mainSolids.SinEy = p3m.y : mainSolids.SinEz = p3m.z
        ' Copies field by field into new solid and point objects; index 0 of Solids is left empty.
        mainSolids.SolidNum = UBound(typ)
        ReDim mainSolids.Solids(UBound(typ))
        For pmi As Integer = 1 To UBound(typ)
            mainSolids.Solids(pmi) = New Polygon3DArrayxStructure.Polygon3DSolid
            mainSolids.Solids(pmi).PointNum = typ(pmi).PointNum
            mainSolids.Solids(pmi).PointFlag = typ(pmi).PointFlag
            mainSolids.Solids(pmi).PointNot = typ(pmi).PointNot
            ReDim mainSolids.Solids(pmi).Points(UBound(typ(pmi).Points))
            For pni As Integer = 0 To UBound(typ(pmi).Points)
                mainSolids.Solids(pmi).Points(pni) = New Polygon3DArrayxStructure.Polygon3DPoint
                mainSolids.Solids(pmi).Points(pni).x = typ(pmi).Points(pni).x
                mainSolids.Solids(pmi).Points(pni).y = typ(pmi).Points(pni).y
                mainSolids.Solids(pmi).Points(pni).z = typ(pmi).Points(pni).z
            Next
        Next
        'JNThid
        Dim patNo_JNThid As Double = 0 : Dim hunNo_JNThid As Double = 0
        Dim hNo_JNThid As Double = 0 : Dim tNew_JNThid As Double = 0
        ' Tested after all the resets above, so a joint dropped by any cut skips the joint data
        ' and leaves both critical outputs as the caller passed them.
        If ColumnCoreHatch.Joint.Flag = 1 Then
            Dim cnt As Integer = SetDataClass.SetCJJpos()
            If CalcEdgeOffsets(cnt, typ, patNo_JNThid, hunNo_JNThid, hNo_JNThid, tNew_JNThid) Then
                ' ColumnJointJ is snapshotted before SetCJJstaData and restored from the snapshot
                ' when that call returns 0.
                Dim cjj1 As CJJSTAxStructure = SetDataClass.SetCJJsta(ColumnJointJ)
                If SetDataClass.SetCJJstaData(cnt, patNo_JNThid, hunNo_JNThid, hNo_JNThid, tNew_JNThid) = 0 Then
                    ColumnJointJ = SetDataClass.SetCJJsta(cjj1)
                End If
            End If
            '----part 2 ２次危険断面
            If ColumnCoreHatch.Joint.Flag = 1 Then Call RebuildSolids(typ, typkei, typjs)
            ' RebuildSolids derives the two critical-section sets from the main solids; each is
            ' copied out the same way as the main set.
            criticalSolidsA.Buzai1 = shid_TFx1 : criticalSolidsA.Buzai2 = shid_TFx2 '2次は一次にもどす
            criticalSolidsA.SinSx = p2m.x : criticalSolidsA.SinSy = p2m.y : criticalSolidsA.SinSz = p2m.z
            criticalSolidsA.SinEx = p3m.x : criticalSolidsA.SinEy = p3m.y : criticalSolidsA.SinEz = p3m.z
            criticalSolidsA.SolidNum = UBound(typkei)
            ReDim criticalSolidsA.Solids(UBound(typkei))
            For pmi As Integer = 1 To UBound(typkei)
                criticalSolidsA.Solids(pmi) = New Polygon3DArrayxStructure.Polygon3DSolid
                criticalSolidsA.Solids(pmi).PointNum = typkei(pmi).PointNum
                criticalSolidsA.Solids(pmi).PointFlag = typkei(pmi).PointFlag
                criticalSolidsA.Solids(pmi).PointNot = typkei(pmi).PointNot
                ReDim criticalSolidsA.Solids(pmi).Points(UBound(typkei(pmi).Points))
                For pni As Integer = 0 To UBound(typkei(pmi).Points)
                    criticalSolidsA.Solids(pmi).Points(pni) = New Polygon3DArrayxStructure.Polygon3DPoint
                    criticalSolidsA.Solids(pmi).Points(pni).x = typkei(pmi).Points(pni).x
                    criticalSolidsA.Solids(pmi).Points(pni).y = typkei(pmi).Points(pni).y
                    criticalSolidsA.Solids(pmi).Points(pni).z = typkei(pmi).Points(pni).z
                Next
            Next
            ' Second critical set, copied like the first with the main edge lengths.
            criticalSolidsB.Buzai1 = shid_TFx1 : criticalSolidsB.Buzai2 = shid_TFx2 '2次は一次にもどす
            criticalSolidsB.SinSx = p2m.x : criticalSolidsB.SinSy = p2m.y : criticalSolidsB.SinSz = p2m.z
            criticalSolidsB.SinEx = p3m.x : criticalSolidsB.SinEy = p3m.y : criticalSolidsB.SinEz = p3m.z
            criticalSolidsB.SolidNum = UBound(typjs)
            ReDim criticalSolidsB.Solids(UBound(typjs))
            For pmi As Integer = 1 To UBound(typjs)
                criticalSolidsB.Solids(pmi) = New Polygon3DArrayxStructure.Polygon3DSolid
                criticalSolidsB.Solids(pmi).PointNum = typjs(pmi).PointNum
                criticalSolidsB.Solids(pmi).PointFlag = typjs(pmi).PointFlag
                criticalSolidsB.Solids(pmi).PointNot = typjs(pmi).PointNot
                ReDim criticalSolidsB.Solids(pmi).Points(UBound(typjs(pmi).Points))
                For pni As Integer = 0 To UBound(typjs(pmi).Points)
                    criticalSolidsB.Solids(pmi).Points(pni) = New Polygon3DArrayxStructure.Polygon3DPoint
                    criticalSolidsB.Solids(pmi).Points(pni).x = typjs(pmi).Points(pni).x
                    criticalSolidsB.Solids(pmi).Points(pni).y = typjs(pmi).Points(pni).y
                    criticalSolidsB.Solids(pmi).Points(pni).z = typjs(pmi).Points(pni).z
                Next
            Next
        End If
        '----part 3
        If kind <> "" Then
            Dim nl As Integer
            ' If any CChai entry from index 1 has a TNodeID equal to this member's BNodeID, the
            ' hidden and mask outputs are left untouched.
            For nl = 1 To UBound(Poly3D.AllData.CChai)
                If ColumnCoreHatch.BNodeID = Poly3D.AllData.CChai(nl).TNodeID Then Exit Sub
            Next
            ' typ is flattened into three tables, one row per solid: column 0 holds PointNum,
            ' PointFlag and PointNot respectively, and columns 1–8 hold the x, y and z of points
            ' 1–8. Point 0 is not carried, and a solid whose Points UBound exceeds 8 does not fit.
            Dim typhidx(UBound(typ), 8) As Double
            Dim typhidx2(UBound(typ), 8) As Double
            Dim typhidxz(UBound(typ), 8) As Double
            For hi As Integer = 1 To UBound(typ)
                typhidx(hi, 0) = typ(hi).PointNum : typhidx2(hi, 0) = typ(hi).PointFlag : typhidxz(hi, 0) = typ(hi).PointNot
                For pi As Integer = 1 To UBound(typ(hi).Points)
                    typhidx(hi, pi) = typ(hi).Points(pi).x : typhidx2(hi, pi) = typ(hi).Points(pi).y : typhidxz(hi, pi) = typ(hi).Points(pi).z
                Next
            Next
            ' Any other non-empty kind builds nothing, so typhid and typms keep only their
            ' placeholder and both outputs get SolidNum 0.
            Select Case kind
                Case "BPLSTA" : Call BuildPolygonSolids(typhidx, typhidx2, typhidxz, typhid, typms, limPatHid, limHid)
                Case "CBPSTA" : Call BuildPlateSolids(p2m.x, p2m.y, p2m.z, typhid, typms, limPatHid, limHid)
            End Select
            hiddenSolids.Buzai1 = shid_TFx1 : hiddenSolids.Buzai2 = shid_TFx2
            hiddenSolids.SinSx = p2m.x : hiddenSolids.SinSy = p2m.y : hiddenSolids.SinSz = p2m.z
            hiddenSolids.SinEx = p3m.x : hiddenSolids.SinEy = p3m.y : hiddenSolids.SinEz = p3m.z
            ' Hidden solids come from the plate builder, not typ, yet carry the main edge lengths
            ' and axis.
            hiddenSolids.SolidNum = UBound(typhid)
            ReDim hiddenSolids.Solids(UBound(typhid))
            For pmi As Integer = 1 To UBound(typhid)
                hiddenSolids.Solids(pmi) = New Polygon3DArrayxStructure.Polygon3DSolid
                hiddenSolids.Solids(pmi).PointNum = typhid(pmi).PointNum
                hiddenSolids.Solids(pmi).PointFlag = typhid(pmi).PointFlag
                hiddenSolids.Solids(pmi).PointNot = typhid(pmi).PointNot
                ReDim hiddenSolids.Solids(pmi).Points(UBound(typhid(pmi).Points))
                For pni As Integer = 0 To UBound(typhid(pmi).Points)
                    hiddenSolids.Solids(pmi).Points(pni) = New Polygon3DArrayxStructure.Polygon3DPoint
                    hiddenSolids.Solids(pmi).Points(pni).x = typhid(pmi).Points(pni).x
                    hiddenSolids.Solids(pmi).Points(pni).y = typhid(pmi).Points(pni).y
                    hiddenSolids.Solids(pmi).Points(pni).z = typhid(pmi).Points(pni).z
                Next
            Next
            ' Mask output is copied exactly like the hidden one.
            maskSolids.Buzai1 = shid_TFx1 : maskSolids.Buzai2 = shid_TFx2
            maskSolids.SinSx = p2m.x : maskSolids.SinSy = p2m.y : maskSolids.SinSz = p2m.z
            maskSolids.SinEx = p3m.x : maskSolids.SinEy = p3m.y : maskSolids.SinEz = p3m.z
            maskSolids.SolidNum = UBound(typms)
            ReDim maskSolids.Solids(UBound(typms))
            For pmi As Integer = 1 To UBound(typms)
                maskSolids.Solids(pmi) = New Polygon3DArrayxStructure.Polygon3DSolid
                maskSolids.Solids(pmi).PointNum = typms(pmi).PointNum
                maskSolids.Solids(pmi).PointFlag = typms(pmi).PointFlag
                maskSolids.Solids(pmi).PointNot = typms(pmi).PointNot
                ReDim maskSolids.Solids(pmi).Points(UBound(typms(pmi).Points))
                For pni As Integer = 0 To UBound(typms(pmi).Points)
                    maskSolids.Solids(pmi).Points(pni) = New Polygon3DArrayxStructure.Polygon3DPoint
                    maskSolids.Solids(pmi).Points(pni).x = typms(pmi).Points(pni).x
                    maskSolids.Solids(pmi).Points(pni).y = typms(pmi).Points(pni).y
                    maskSolids.Solids(pmi).Points(pni).z = typms(pmi).Points(pni).z
                Next
            Next
        End If
    End Sub


End Class
End Namespace
