' Turns three kinds of member records (foundation cores, column cores and piles) into 3D polygon
' solid entries and adds them to the model, and turns one entry's solids into drawing data. Each
' builder walks its CalcData record array from index 1 and loads each record into shared
' FileFormat globals through SetDataClass. It then resolves the record's two end nodes and its
' section record, skipping the record when any lookup fails, and lets BuildBodySolids and
' BuildMemberSolids fill the solids. Entries collect in a 1-based array that grows in blocks of
' 1000, is trimmed, is passed to Poly3D.MergePolygonsIntoModel and is then returned. All three
' builders overwrite the shared FileFormat.ColumnCoreHatch for each record, and they report
' progress when Poly3D.GaugeEnabled is on.
Namespace App.Geometry
Partial Friend Class PolygonBuilder2

    Private Const DefaultStepLength As Double = 50.0#

    ''' <summary>
    ''' Builds the foundation core body solids and their outer frames, one record at a time. It
    ''' returns Nothing when MemberFlags.HasFoundationColumn is off. Otherwise it returns a 1-based array whose index 0
    ''' is never filled. The result is merged into the model before it is returned.
    ''' </summary>
    Friend Shared Function BuildFchPolygons() As GarroLor.FileFormat.Polygon3DArrayxStructure()
        ' Stays Nothing when the feature flag is off. Otherwise it is sized to 1000 and grown in
        ' blocks of 1000, with index 0 left empty so that pNo equals the number of stored entries.
        Dim p() As GarroLor.FileFormat.Polygon3DArrayxStructure = Nothing
        Dim pMax As Integer = 1000
        Dim pNo As Integer = 0
        Dim i As Integer
        ' nCount is the last valid record index, so the gauge reaches 100 on the final record.
        ' With one record slot or none, the loop never runs and the division is never reached.
        ' FChai.Length is read here before the flag check, so the array must be allocated even
        ' when the flag is off.
        Dim nCount As Integer = GarroLor.Poly3D.CalcData.FChai.Length - 1
        Dim pFCH, nFCH As GarroLor.FileFormat.KEINODExStructure
        Dim pX, pY, pZ, nX, nY, nZ As Integer
        If GarroLor.Poly3D.MemberFlags.HasFoundationColumn = False Then Return p
        ReDim p(pMax)
        ' Index 0 of the record array is never read, and records start at 1.
        For i = 1 To GarroLor.Poly3D.CalcData.FChai.Length - 1
            If GarroLor.Poly3D.GaugeEnabled = True Then
                ' Percent is the record index over the last index, rounded to an integer: record 1
                ' of 3 gives 33.33, which becomes 33.
                GarroLor.BasicTool.GaugeProgress.GaugePercent(CType(i / nCount * 100, Integer), GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.FoundationColumnIndex))
            End If
            ' Loads the record into the shared FoundationCoreHatch, and the steps below read it
            ' from there rather than from FChai(i).
            GarroLor.FileFormat.FoundationCoreHatch = GarroLor.SetDataClass.SetFCChai(GarroLor.Poly3D.CalcData.FChai(i))
            pFCH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.FoundationCoreHatch.NodeID)
            nFCH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.FoundationCoreHatch.NodeID)
            ' A node ID of 0 means the lookup found no node, and such a record yields no entry.
            If pFCH.ID = 0 OrElse nFCH.ID = 0 Then Continue For
            Dim pStr1 As String = ""
            Dim pStr2 As String = ""
            Dim pStr3 As String = ""
            ' A coordinate failure on either end skips the record before anything is built or
            ' stored.
            If GarroLor.CalcSub.GetNodeCoordinates(pFCH, pX, pY, pZ, pStr1, pStr2, pStr3) = False Then Continue For
            pStr3 = ""
            pStr2 = ""
            pStr1 = ""
            If GarroLor.CalcSub.GetNodeCoordinates(nFCH, nX, nY, nZ, pStr3, pStr2, pStr1) = False Then Continue For
            ' Puts the lower end first so that FloorFrom never exceeds FloorTo: ends at Z 3000 and
            ' Z 0 give FloorFrom 0 and FloorTo 3000. Only the coordinates swap, and the node
            ' structures keep their order.
            If pZ > nZ Then
                GarroLor.CoordTool.SwapValue(pX, nX)
                GarroLor.CoordTool.SwapValue(pY, nY)
                GarroLor.CoordTool.SwapValue(pZ, nZ)
            End If
            Dim pFugo As String
            ' The section name, with spaces stripped, keys the section lookup, and a blank name
            ' skips the record.
            pFugo = SCLib4.RemoveSpaces(GarroLor.FileFormat.FoundationCoreHatch.Fugo)
            If pFugo = "" Then Continue For
            Dim pStaID As Integer
            ' A section record id of 0 means no match, so the record is skipped. Otherwise the id
            ' becomes StaRec of both entries.
            pStaID = GarroLor.SetDataClass.SetFCCstaData(pFugo)
            If pStaID = 0 Then Continue For
            ' Converts the foundation record into the shared ColumnCoreHatch form that the column
            ' builder also fills.
            GarroLor.FileFormat.ColumnCoreHatch = GarroLor.SetDataClass.SetCCChai(GarroLor.FileFormat.FoundationCoreHatch)
            ' An ST of 2 builds nothing for this record, and any other value builds the body and
            ' its frame.
            If GarroLor.FileFormat.ColumnCoreSettings.ST <> 2 Then
                Dim chaiSolid As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.FhasID,
                        .HaiFile = "FCCHAI",
                        .HaiRec = GarroLor.FileFormat.FoundationCoreHatch.GID,
                        .StaFile = "FCCSTA",
                        .StaRec = pStaID,
                        .JointId = 2101,
                        .FgoName = pFugo,
                        .Buzai1 = GarroLor.FileFormat.ColumnCoreSettings.DX,
                        .Buzai2 = GarroLor.FileFormat.ColumnCoreSettings.DY,
                        .GUID = GarroLor.FileFormat.FoundationCoreHatch.GUID,
                        .ShapeType = GetKeijyoFlag(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                ' The frame widens the section by the record's thicknesses. With DX 600, LW 50 and
                ' RW 75, Buzai1 is 725, and Buzai2 adds DW and UW to DY the same way.
                Dim chaiWaku As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.FhasFs,
                        .HaiFile = "FCCHAI",
                        .HaiRec = GarroLor.FileFormat.FoundationCoreHatch.GID,
                        .StaFile = "FCCSTA",
                        .StaRec = pStaID,
                        .JointId = 2101,
                        .FgoName = pFugo,
                        .Buzai1 = GarroLor.FileFormat.ColumnCoreSettings.DX + GarroLor.FileFormat.FoundationCoreHatch.Thickness.LW + GarroLor.FileFormat.FoundationCoreHatch.Thickness.RW,
                        .Buzai2 = GarroLor.FileFormat.ColumnCoreSettings.DY + GarroLor.FileFormat.FoundationCoreHatch.Thickness.DW + GarroLor.FileFormat.FoundationCoreHatch.Thickness.UW,
                        .GUID = GarroLor.FileFormat.FoundationCoreHatch.GUID,
                        .ShapeType = GetKeijyoFlag(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                ' Both entries go in without solids, and their SolidNum is read back afterwards to
                ' decide what is stored.
                BuildBodySolids(pFCH, nFCH, chaiSolid, chaiWaku)
                ' The frame is kept only when the body produced solids, so a frame never appears
                ' without its body, and the body always sits directly before its frame.
                If chaiSolid.SolidNum > 0 Then
                    pNo += 1
                    ' When the next slot passes the last index, the array grows by 1000 and keeps
                    ' its contents. For example, the 1001st entry raises pMax to 2000.
                    If pNo > pMax Then
                        pMax += 1000
                        ReDim Preserve p(pMax)
                    End If
                    p(pNo) = chaiSolid.Clone()
                    If chaiWaku.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiWaku.Clone()
                    End If
                End If
            End If
        Next
        ' Trims the array to the stored count. With nothing stored, this leaves a one-element
        ' array that holds only the empty slot 0, not Nothing.
        ReDim Preserve p(pNo)
        ' Merging happens before the return, so the caller receives exactly what entered the
        ' model.
        GarroLor.Poly3D.MergePolygonsIntoModel(p)
        If GarroLor.Poly3D.GaugeEnabled = True Then
            ' Forces the gauge to 100 even when records were skipped or there were none.
            GarroLor.BasicTool.GaugeProgress.GaugePercent(100, GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.FoundationColumnIndex))
        End If
        Return p
    End Function
    ''' <summary>
    ''' Builds column core bodies and frames and, per column, a joint group of up to five entries.
    ''' The result is a trimmed 1-based array that is merged into the model, and index 0 is never
    ''' filled.
    ''' </summary>
    Friend Shared Function BuildCchPolygons() As GarroLor.FileFormat.Polygon3DArrayxStructure()
        Dim p() As GarroLor.FileFormat.Polygon3DArrayxStructure = Nothing
        Dim pMax As Integer = 1000
        Dim pNo As Integer = 0
        Dim i As Integer
        Dim nCount As Integer = GarroLor.Poly3D.CalcData.CChai.Length - 1
        Dim pCCH, nCCH As GarroLor.FileFormat.KEINODExStructure
        Dim pX, pY, pZ, nX, nY, nZ As Integer
        ' Returns Nothing when MemberFlags.HasColumn is off.
        If GarroLor.Poly3D.MemberFlags.HasColumn = False Then Return p
        ReDim p(pMax)
        For i = 1 To GarroLor.Poly3D.CalcData.CChai.Length - 1
            If GarroLor.Poly3D.GaugeEnabled = True Then
                GarroLor.BasicTool.GaugeProgress.GaugePercent(CType(i / nCount * 100, Integer), GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.ColumnIndex))
            End If
            GarroLor.FileFormat.ColumnCoreHatch = GarroLor.SetDataClass.SetCCChai(GarroLor.Poly3D.CalcData.CChai(i))
            ' Unlike the foundation builder, the two ends come from separate bottom and top node
            ' ids.
            pCCH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.ColumnCoreHatch.BNodeID)
            nCCH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.ColumnCoreHatch.TNodeID)
            If pCCH.ID = 0 OrElse nCCH.ID = 0 Then Continue For
            Dim pStr1 As String = ""
            Dim pStr2 As String = ""
            Dim pStr3 As String = ""
            If GarroLor.CalcSub.GetNodeCoordinates(pCCH, pX, pY, pZ, pStr1, pStr2, pStr3) = False Then Continue For
            pStr3 = ""
            pStr2 = ""
            pStr1 = ""
            If GarroLor.CalcSub.GetNodeCoordinates(nCCH, nX, nY, nZ, pStr3, pStr2, pStr1) = False Then Continue For
            If pZ > nZ Then
                GarroLor.CoordTool.SwapValue(pX, nX)
                GarroLor.CoordTool.SwapValue(pY, nY)
                GarroLor.CoordTool.SwapValue(pZ, nZ)
            End If
            Dim pFugo As String
            pFugo = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreHatch.Fugo)
            If pFugo = "" Then Continue For
            Dim pNID As Integer
            Dim pStaID As Integer
            ' The node that MinNodeZ picks from the two ends keys both the section lookup here and
            ' the base plate lookup further down.
            pNID = GarroLor.CalcSub.MinNodeZ(GarroLor.FileFormat.ColumnCoreHatch.BNodeID, GarroLor.FileFormat.ColumnCoreHatch.TNodeID)
            pStaID = GarroLor.SetDataClass.SetCCCstaData(pNID, pFugo)
            If pStaID = 0 Then Continue For
            ' ST selects the parts: 1 builds only the body and frame, 2 builds only the joint
            ' group, and any other value builds both, bodies first.
            If GarroLor.FileFormat.ColumnCoreSettings.ST <> 2 Then
                ' HaiRec here is the record's GroupId, whereas the foundation builder uses GID.
                Dim chaiSolid As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.RhasID,
                        .HaiFile = "CCCHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = "CCCSTA",
                        .StaRec = pStaID,
                        .JointId = 2301,
                        .FgoName = pFugo,
                        .Buzai1 = GarroLor.FileFormat.ColumnCoreSettings.DX,
                        .Buzai2 = GarroLor.FileFormat.ColumnCoreSettings.DY,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .ShapeType = GetKeijyoFlag(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                Dim chaiWaku As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.RhasFs,
                        .HaiFile = "CCCHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = "CCCSTA",
                        .StaRec = pStaID,
                        .JointId = 2301,
                        .FgoName = pFugo,
                        .Buzai1 = GarroLor.FileFormat.ColumnCoreSettings.DX + GarroLor.FileFormat.ColumnCoreHatch.Thickness.LW + GarroLor.FileFormat.ColumnCoreHatch.Thickness.RW,
                        .Buzai2 = GarroLor.FileFormat.ColumnCoreSettings.DY + GarroLor.FileFormat.ColumnCoreHatch.Thickness.DW + GarroLor.FileFormat.ColumnCoreHatch.Thickness.UW,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .ShapeType = GetKeijyoFlag(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                BuildBodySolids(pCCH, nCCH, chaiSolid, chaiWaku)
                If chaiSolid.SolidNum > 0 Then
                    pNo += 1
                    If pNo > pMax Then
                        pMax += 1000
                        ReDim Preserve p(pMax)
                    End If
                    p(pNo) = chaiSolid.Clone()
                    If chaiWaku.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiWaku.Clone()
                    End If
                End If
            End If
            ' The CJJ position from SetCJJpos is resolved to a section record, and then the base
            ' plate section is looked up, which also sets the StaFile name that both base plate
            ' entries carry.
            If GarroLor.FileFormat.ColumnCoreSettings.ST <> 1 Then
                Dim cjjPos As Integer
                cjjPos = GarroLor.SetDataClass.SetCJJstaData(GarroLor.SetDataClass.SetCJJpos())
                Dim bplFile As String = ""
                Dim bplStaID As Integer
                bplStaID = GarroLor.SetDataClass.SetBPLstaData(pNID, pFugo, bplFile)
                ' This is the only one of the five joint entries with a ShapeType, taken from
                ' GetJointTypeCode, and it reuses the column's section record.
                Dim chaiCBP2E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.ShasID,
                        .HaiFile = "CCCHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = "CCCSTA",
                        .StaRec = pStaID,
                        .JointId = 3001,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .ShapeType = GetJointTypeCode(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                Dim chaiCJJ2E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.TugPID,
                        .HaiFile = "CCCHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = "CJJSTA",
                        .StaRec = cjjPos,
                        .JointId = 3001,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                Dim chaiCJJ1E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.TugBID,
                        .HaiFile = "CCCHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = "CJJSTA",
                        .StaRec = cjjPos,
                        .JointId = 3001,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                Dim chaiBPL2E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.BplPID,
                        .HaiFile = "BPLHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = bplFile,
                        .StaRec = bplStaID,
                        .JointId = 3001,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                Dim chaiBPL1E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.BplBID,
                        .HaiFile = "BPLHAI",
                        .HaiRec = GarroLor.FileFormat.ColumnCoreHatch.GroupId,
                        .StaFile = bplFile,
                        .StaRec = bplStaID,
                        .JointId = 3001,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.ColumnCoreHatch.GUID,
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                ' All five entries are filled in one call, with bplFile passed along with them.
                BuildMemberSolids(pCCH, nCCH, bplFile, chaiCBP2E, chaiCJJ2E, chaiCJJ1E, chaiBPL2E, chaiBPL1E)
                ' The other four entries are stored only when CBP2E has solids, and each is then
                ' kept only if it has solids of its own, always in the order CBP2E, CJJ2E, CJJ1E,
                ' BPL2E, BPL1E.
                If chaiCBP2E.SolidNum > 0 Then
                    pNo += 1
                    If pNo > pMax Then
                        pMax += 1000
                        ReDim Preserve p(pMax)
                    End If
                    p(pNo) = chaiCBP2E.Clone()
                    If chaiCJJ2E.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiCJJ2E.Clone()
                    End If
                    If chaiCJJ1E.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiCJJ1E.Clone()
                    End If
                    If chaiBPL2E.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiBPL2E.Clone()
                    End If
                    If chaiBPL1E.SolidNum > 0 Then
                        pNo += 1
                        If pNo > pMax Then
                            pMax += 1000
                            ReDim Preserve p(pMax)
                        End If
                        p(pNo) = chaiBPL1E.Clone()
                    End If
                End If
            End If
        Next
        ' Trimmed and merged in the same way as the foundation builder, so an empty run also
        ' returns a one-element array.
        ReDim Preserve p(pNo)
        GarroLor.Poly3D.MergePolygonsIntoModel(p)
        If GarroLor.Poly3D.GaugeEnabled = True Then
            GarroLor.BasicTool.GaugeProgress.GaugePercent(100, GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.ColumnIndex))
        End If
        Return p
    End Function
    ''' <summary>
    ''' Builds pile bodies and pile joints. Piles get no frame entry, and only one joint entry is
    ''' stored for each pile. Returns Nothing when MemberFlags.HasPost is off.
    ''' </summary>
    Friend Shared Function BuildPphPolygons() As GarroLor.FileFormat.Polygon3DArrayxStructure()
        Dim p() As GarroLor.FileFormat.Polygon3DArrayxStructure = Nothing
        Dim pMax As Integer = 1000
        Dim pNo As Integer = 0
        Dim i As Integer
        Dim nCount As Integer = GarroLor.Poly3D.CalcData.PPhai.Length - 1
        Dim pPPH, nPPH As GarroLor.FileFormat.KEINODExStructure
        Dim pX, pY, pZ, nX, nY, nZ As Integer
        If GarroLor.Poly3D.MemberFlags.HasPost = False Then Return p
        ReDim p(pMax)
        For i = 1 To GarroLor.Poly3D.CalcData.PPhai.Length - 1
            If GarroLor.Poly3D.GaugeEnabled = True Then
                GarroLor.BasicTool.GaugeProgress.GaugePercent(CType(i / nCount * 100, Integer), GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.PostIndex))
            End If
            ' Loads the pile record into the shared PilePlanHatch, which the lookups below read.
            GarroLor.FileFormat.PilePlanHatch = GarroLor.SetDataClass.SetPPPhai(GarroLor.Poly3D.CalcData.PPhai(i))
            pPPH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.PilePlanHatch.BNodeID)
            nPPH = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.PilePlanHatch.TNodeID)
            If pPPH.ID = 0 OrElse nPPH.ID = 0 Then Continue For
            Dim pStr1 As String = ""
            Dim pStr2 As String = ""
            Dim pStr3 As String = ""
            If GarroLor.CalcSub.GetNodeCoordinates(pPPH, pX, pY, pZ, pStr1, pStr2, pStr3) = False Then Continue For
            pStr3 = ""
            pStr2 = ""
            pStr1 = ""
            If GarroLor.CalcSub.GetNodeCoordinates(nPPH, nX, nY, nZ, pStr3, pStr2, pStr1) = False Then Continue For
            If pZ > nZ Then
                GarroLor.CoordTool.SwapValue(pX, nX)
                GarroLor.CoordTool.SwapValue(pY, nY)
                GarroLor.CoordTool.SwapValue(pZ, nZ)
            End If
            Dim pFugo As String
            pFugo = SCLib4.RemoveSpaces(GarroLor.FileFormat.PilePlanHatch.Fugo)
            If pFugo = "" Then Continue For
            Dim pNID As Integer
            Dim pStaID As Integer
            pNID = GarroLor.CalcSub.MinNodeZ(GarroLor.FileFormat.PilePlanHatch.BNodeID, GarroLor.FileFormat.PilePlanHatch.TNodeID)
            ' When both ends are the same node and its id exceeds JobData.Nspz, the next lower id
            ' keys the section lookup. Node 12 with Nspz 10 gives 11, while node 10 with Nspz 10
            ' stays 10. Both conditions are always evaluated because And does not short-circuit.
            If GarroLor.FileFormat.PilePlanHatch.BNodeID = GarroLor.FileFormat.PilePlanHatch.TNodeID And pNID > GarroLor.JobData.Nspz Then
                pNID = pNID - 1
            End If
            pStaID = GarroLor.SetDataClass.SetPPPstaData(pNID, pFugo)
            If pStaID = 0 Then Continue For
            ' Overwrites the shared ColumnCoreHatch with the pile record, replacing whatever the
            ' column builder left there.
            GarroLor.FileFormat.ColumnCoreHatch = GarroLor.SetDataClass.SetCCChai(GarroLor.FileFormat.PilePlanHatch)
            If GarroLor.FileFormat.ColumnCoreSettings.ST <> 2 Then
                ' The pile body takes its section size from ColumnCoreSettings DX and DY and is
                ' tagged with JointId 2801.
                Dim pipeSolid As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.RpstID,
                        .HaiFile = "PPPHAI",
                        .HaiRec = GarroLor.FileFormat.PilePlanHatch.GID,
                        .StaFile = "PPPSTA",
                        .StaRec = pStaID,
                        .JointId = 2801,
                        .FgoName = pFugo,
                        .Buzai1 = GarroLor.FileFormat.ColumnCoreSettings.DX,
                        .Buzai2 = GarroLor.FileFormat.ColumnCoreSettings.DY,
                        .GUID = GarroLor.FileFormat.PilePlanHatch.GUID,
                        .ShapeType = GetKeijyoFlag(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                ' pipeWaku fills only the frame argument of BuildBodySolids and is never added to
                ' p.
                Dim pipeWaku As New GarroLor.FileFormat.Polygon3DArrayxStructure
                BuildBodySolids(pPPH, nPPH, pipeSolid, pipeWaku)
                If pipeSolid.SolidNum > 0 Then
                    pNo += 1
                    If pNo > pMax Then
                        pMax += 1000
                        ReDim Preserve p(pMax)
                    End If
                    p(pNo) = pipeSolid.Clone()
                End If
            End If
            If GarroLor.FileFormat.ColumnCoreSettings.ST <> 1 Then
                ' The joint and base plate settings are replaced with empty structures, so values
                ' from an earlier record do not carry into this pile's joint.
                GarroLor.FileFormat.ColumnJointJ = New GarroLor.FileFormat.CJJSTAxStructure
                ' The base plate file name stays blank for piles because no base plate lookup runs
                ' here.
                Dim bplFugo As String = ""
                GarroLor.FileFormat.BasePlateSettings = New GarroLor.FileFormat.BPLSTAxStructure
                GarroLor.FileFormat.ColumnBasePlateSettings = New GarroLor.FileFormat.CBPSTAxStructure
                Dim chaiCBP2E As New GarroLor.FileFormat.Polygon3DArrayxStructure With {
                        .LineID = GarroLor.CadLineID.SpstID,
                        .HaiFile = "PPPHAI",
                        .HaiRec = GarroLor.FileFormat.PilePlanHatch.GID,
                        .StaFile = "PPPSTA",
                        .StaRec = pStaID,
                        .JointId = 3701,
                        .FgoName = pFugo,
                        .GUID = GarroLor.FileFormat.PilePlanHatch.GUID,
                        .ShapeType = GetJointTypeCode(),
                        .FloorFrom = pZ,
                        .FloorTo = nZ}
                ' These four entries get no header fields and are passed only to fill the
                ' arguments of BuildMemberSolids.
                Dim chaiCJJ2E As New GarroLor.FileFormat.Polygon3DArrayxStructure
                Dim chaiCJJ1E As New GarroLor.FileFormat.Polygon3DArrayxStructure
                Dim chaiBPL2E As New GarroLor.FileFormat.Polygon3DArrayxStructure
                Dim chaiBPL1E As New GarroLor.FileFormat.Polygon3DArrayxStructure
                BuildMemberSolids(pPPH, nPPH, bplFugo, chaiCBP2E, chaiCJJ2E, chaiCJJ1E, chaiBPL2E, chaiBPL1E)
                If chaiCBP2E.SolidNum > 0 Then
                    pNo += 1
                    If pNo > pMax Then
                        pMax += 1000
                        ReDim Preserve p(pMax)
                    End If
                    p(pNo) = chaiCBP2E.Clone()
                End If
            End If
        Next
        ' Trimmed and merged the same way as the other builders before it is returned.
        ReDim Preserve p(pNo)
        GarroLor.Poly3D.MergePolygonsIntoModel(p)
        If GarroLor.Poly3D.GaugeEnabled = True Then
            GarroLor.BasicTool.GaugeProgress.GaugePercent(100, GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.PostIndex))
        End If
        Return p
    End Function
    ''' <summary>
    ''' Turns each solid of a polygon entry into drawing data, writing every solid into both the
    ''' Simple and the Detail set. The base plane and the entry's LineID are used only for cylinder
    ''' outlines.
    ''' </summary>
    Friend Shared Function ArrangeDrawData(ByVal fch1e As GarroLor.FileFormat.Polygon3DArrayxStructure,
                    ByVal fugo As String,
                    ByVal base As GarroLor.CoordTool.Plane3D) As GarroLor.Poly3D.PolyDataArrangeDraw
        Dim ans As New GarroLor.Poly3D.PolyDataArrangeDraw
        Dim vx, vy, vz As Double
        ' Solids are read from index 1 to SolidNum, so an entry with SolidNum 0 returns an empty
        ' result.
        For i As Integer = 1 To fch1e.SolidNum
            ' A PointNum of -1 marks a cylinder stored as two axis end points in Points(1) and
            ' Points(2), with PointFlag giving the size value passed to SetCylinderBox.
            If fch1e.Solids(i).PointNum = -1 Then
                ' The array has nine slots, indexes 0 to 8, which receive the box built around the
                ' cylinder.
                Dim box1(8) As GarroLor.CoordTool.Point3D
                Dim p00 As New GarroLor.CoordTool.Point3D(fch1e.Solids(i).Points(1).x, fch1e.Solids(i).Points(1).y, fch1e.Solids(i).Points(1).z)
                Dim p11 As New GarroLor.CoordTool.Point3D(fch1e.Solids(i).Points(2).x, fch1e.Solids(i).Points(2).y, fch1e.Solids(i).Points(2).z)
                Dim bb As Double = fch1e.Solids(i).PointFlag
                GarroLor.CalcSub.SetCylinderBox(p00, p11, bb, box1)
                ' vx, vy and vz become the axis direction from p00 to p11. They are shared across
                ' loop passes and rewritten for each cylinder.
                GarroLor.CoordTool.KeiVec(p00.x, p00.y, p00.z, p11.x, p11.y, p11.z, vx, vy, vz)
                ' The box is projected onto the plane through each end, normal to the axis, with
                ' flag 0 for the p00 end and 1 for the p11 end.
                GarroLor.CalcSub.ProjectPointsToPlane(box1, New GarroLor.CoordTool.Plane3D(p00.x, p00.y, p00.z, vx, vy, vz), 0)
                GarroLor.CalcSub.ProjectPointsToPlane(box1, New GarroLor.CoordTool.Plane3D(p11.x, p11.y, p11.z, vx, vy, vz), 1)
                ' Both outline calls pass the same solid, box and False, and only the target set
                ' differs.
                GarroLor.CalcSub.DrawSectionOutline(fugo, base, fch1e.LineID, fch1e.Solids(i), box1,
                                   ans.Simple, False)
                GarroLor.CalcSub.DrawSectionOutline(fugo, base, fch1e.LineID, fch1e.Solids(i), box1,
                                   ans.Detail, False)
            Else
                ' Any other solid is drawn from its own edges, without using the base plane.
                GarroLor.CalcSub.DrawSolidEdges(fugo, fch1e.Solids(i), ans.Simple)
                GarroLor.CalcSub.DrawSolidEdges(fugo, fch1e.Solids(i), ans.Detail)
            End If
        Next
        Return ans
    End Function
End Class
End Namespace
