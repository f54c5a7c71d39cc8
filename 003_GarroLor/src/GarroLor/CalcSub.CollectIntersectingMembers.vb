' Finds the structural members whose extent reaches a given node point and records them in five
' parallel output arrays. It first sets up the target's level and a small padded box around the
' point. It then gathers member chains tied to the target group through CollectPolygonChain or
' CollectPolygonChainByBui. After that it scans up to four member collections in Poly3D.AllData,
' each gated by one bit of ChkGtype. A scanned member is skipped if its group ID is already
' listed; otherwise it is tested for level, plan-box and distance overlap and appended on a hit.
Imports SCLib4
Imports CoordTool
Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' ChkGtype is a bit mask where 1 selects FCCHAI, 2 NNNHAI, 4 CCCHAI and 8 GGGHAI. The default
    ''' 255 sets all four bits, so every scan runs, and it also routes the initial chain gathering
    ''' through CollectPolygonChain instead of the per-kind calls. A targLR of 0 picks left-side
    ''' deck depth and any other value picks the right side.
    ''' </summary>
    Public Shared Sub CollectIntersectingMembers(ByVal targServiceLevel As FileFormat.GGGSTAxStructure,
                               ByVal targGID As Integer, ByVal targLR As Integer,
                               ByVal NPointData As FileFormat.KEINODExStructure,
                               ByVal NPoint As Point3D,
                               ByRef HList() As String, ByRef HGIDList() As Integer,
                               ByRef HHaiList() As Integer,
                               Optional ByVal ChkGtype As Integer = 255,
                               Optional ByRef PESTTList() As Point3D = Nothing, Optional ByRef PEENDList() As Point3D = Nothing)
        ' NX pads every point box, and in the GGGHAI test it is also added on top of Tolerance in
        ' the distance limit.
        Dim NX As Double
        ' KGGG holds the target's own section data because the GGGHAI scan overwrites
        ' targServiceLevel with each candidate's data. The target's bottom widths are read from
        ' KGGG there.
        Dim KGGG As FileFormat.GGGSTAxStructure
        Dim NNode(2) As Point3D
        Dim NodeID As Integer, NodeNo As Integer, NLR As Integer
        Dim BX1 As Integer, BY1 As Integer, BZ1 As Integer
        Dim BX2 As Integer, BY2 As Integer, BZ2 As Integer
        Dim BX3 As Integer, BY3 As Integer, BZ3 As Integer
        Dim BX4 As Integer, BY4 As Integer, BZ4 As Integer
        Dim Str1 As String, Str2 As String, Str3 As String
        Dim targUnit As Integer
        Dim targBox As BoundingBox3D

        NX = Tolerance
        KGGG = targServiceLevel.Clone

        ' Every output is reset to a single slot before any early exit, so a failed node lookup
        ' returns lists with UBound 0 rather than the caller's old contents. This also creates
        ' PESTTList and PEENDList when the caller passes none. Every hit found below is appended
        ' after the current last element.
        ReDim HList(0)
        ReDim HGIDList(0)
        ReDim HHaiList(0)
        ReDim PESTTList(0)
        ReDim PEENDList(0)

        ' targBox is NPoint padded by NX on all sides and then extended downward by the deck depth
        ' of the chosen side. For example, a point at z 3000 with depth 200 gives Zmin = 3000 - NX
        ' - 200. Only its X and Y limits are read later, in the GGGHAI test.
        targBox = New BoundingBox3D
        MinMax3D(NPoint, NX, targBox)

        If targLR = 0 Then
            targBox.Zmin -= targServiceLevel.LeftDeckDepth
        Else
            targBox.Zmin -= targServiceLevel.RightDeckDepth
        End If

        ' NNode(0) is the target's top and NNode(1) its bottom, one deck depth lower; the GGGHAI
        ' test uses them as the target's vertical extent.
        NNode(0) = New Point3D(NPoint.x, NPoint.y, NPoint.z)
        If targLR = 0 Then
            NNode(1) = New Point3D(NPoint.x, NPoint.y, NPoint.z - targServiceLevel.LeftDeckDepth)
        Else
            NNode(1) = New Point3D(NPoint.x, NPoint.y, NPoint.z - targServiceLevel.RightDeckDepth)
        End If

        Str1 = ""
        Str2 = ""
        Str3 = ""
        ' Of the values returned here, only NLR is used afterwards: it is the target node's level,
        ' compared with each candidate's level. If the node cannot be resolved, nothing is
        ' gathered or scanned.
        If GetNodeCoordinates(NPointData, NodeID, NodeNo, NLR, Str1, Str2, Str3) = False Then Exit Sub
        ' Chain gathering runs before the scans so that members it lists are skipped by the
        ' ContainsIndex checks below. Each per-kind call receives the side as targLR + 1.
        If ChkGtype = 255 Then
            CollectPolygonChain(targGID, HList, HGIDList, HHaiList, PESTTList, PEENDList)
        Else
            If (ChkGtype And 1) = 1 Then
                CollectPolygonChainByBui(targGID, targLR + 1, "FCCHAI", HList, HGIDList, HHaiList, PESTTList, PEENDList)
            End If
            If (ChkGtype And 2) = 2 Then
                CollectPolygonChainByBui(targGID, targLR + 1, "NNNHAI", HList, HGIDList, HHaiList, PESTTList, PEENDList)
            End If
            If (ChkGtype And 4) = 4 Then
                CollectPolygonChainByBui(targGID, targLR + 1, "CCCHAI", HList, HGIDList, HHaiList, PESTTList, PEENDList)
            End If
            If (ChkGtype And 8) = 8 Then
                CollectPolygonChainByBui(targGID, targLR + 1, "GGGHAI", HList, HGIDList, HHaiList, PESTTList, PEENDList)
            End If
        End If


        ' FCCHAI scan. Each member's axis runs from its node plus the bottom offset (gkoord1) to
        ' its node plus the top offset (gkoord2); both offsets come from the CCCHAI form produced
        ' by SetCCChai.
        If (ChkGtype And 1) = 1 Then
            If Poly3D.AllData.FChai IsNot Nothing Then
                For i = 1 To UBound(Poly3D.AllData.FChai)
                    If ContainsIndex(Poly3D.AllData.FChai(i).GID, HGIDList) = True Then
                        Continue For
                    End If

                    Dim F_InputRange_Overlap As Boolean = False
                    Dim gkoord1 As New Point3D
                    Dim gkoord2 As New Point3D

                    ' A Fugo that is blank after RemoveSpaces gives no section name to look up, so
                    ' the member is skipped.
                    Dim EX1 As FileFormat.FCCHAIxStructure = SetDataClass.SetFCChai(Poly3D.AllData.FChai(i))
                    If RemoveSpaces(EX1.Fugo) = "" Then
                        Continue For
                    End If

                    Dim EX2 As FileFormat.CCCHAIxStructure = SetDataClass.SetCCChai(EX1)
                    Dim ENDK As FileFormat.KEINODExStructure = GetPolyNode(EX1.NodeID)
                    Str3 = ""
                    Str2 = ""
                    Str1 = ""
                    ' BZ1 receives this member node's level, which must equal NLR for a hit.
                    If GetNodeCoordinates(ENDK, BX1, BY1, BZ1, Str3, Str2, Str1) = False Then
                        Continue For
                    End If

                    ' KGR indexes JobData.FCCSTA; a value of 0 means no section was found for the
                    ' name, and the member is skipped.
                    Dim KGR As Integer = SetDataClass.SetFCCstaData(RemoveSpaces(EX1.Fugo))
                    If KGR = 0 Then
                        Continue For
                    End If

                    Dim FCCSTAx As FileFormat.CCCSTAxStructure = JobData.FCCSTA(KGR).Clone
                    gkoord2 = New Point3D(ENDK.PosiX + EX2.OffsetRC.TX,
                                              ENDK.PosiY + EX2.OffsetRC.TY,
                                              ENDK.PosiZ + EX2.OffsetRC.TZ)
                    gkoord1 = New Point3D(ENDK.PosiX + EX2.OffsetRC.BX,
                                          ENDK.PosiY + EX2.OffsetRC.BY,
                                          ENDK.PosiZ + EX2.OffsetRC.BZ)

                    ' Buzai is the reach around the axis. When KEIJYO is "0" it is half of DY;
                    ' otherwise it is half the diagonal of DX by DY. For example, DX 400 and DY
                    ' 300 give sqrt(200^2 + 150^2) = 250.
                    Dim Buzai As Double = 0
                    If FCCSTAx.KEIJYO = "0" Then
                        Buzai = FCCSTAx.DY / 2
                    Else
                        Buzai = Math.Sqrt((FCCSTAx.DX / 2) ^ 2 + (FCCSTAx.DY / 2) ^ 2)
                    End If

                    ' The two MinMax3D calls pad each axis end by Buzai + NX into boxA. The box
                    ' acts as a plan-view prefilter; only its X and Y limits are tested.
                    Dim boxA As New BoundingBox3D
                    MinMax3D(gkoord2, Buzai + NX, boxA)
                    MinMax3D(gkoord1, Buzai + NX, boxA)

                    ' A hit needs, in this order, the same level, NPoint inside the padded plan
                    ' box, and a 3D distance from NPoint to the axis line of no more than Buzai +
                    ' Tolerance.
                    If (NLR = BZ1) Then
                        If Not (NPoint.x < boxA.Xmin) AndAlso Not (NPoint.x > boxA.Xmax) _
                       AndAlso Not (NPoint.y < boxA.Ymin) AndAlso Not (NPoint.y > boxA.Ymax) Then
                            If Not LinePointDist3D(gkoord2, gkoord1, NPoint) > Buzai + Tolerance Then
                                F_InputRange_Overlap = True
                            End If
                        End If
                    End If

                    If F_InputRange_Overlap = True Then
                        ' The five arrays grow together, so one index names one member in each.
                        ' HList gets the kind name, HGIDList the group ID, and HHaiList i, the
                        ' position in the scanned collection.
                        ReDim Preserve HList(UBound(HList) + 1)
                        ReDim Preserve HGIDList(UBound(HGIDList) + 1)
                        ReDim Preserve HHaiList(UBound(HHaiList) + 1)
                        ReDim Preserve PESTTList(UBound(PESTTList) + 1)
                        ReDim Preserve PEENDList(UBound(PEENDList) + 1)
                        HList(UBound(HList)) = "FCCHAI"
                        HGIDList(UBound(HGIDList)) = Poly3D.AllData.FChai(i).GID
                        HHaiList(UBound(HHaiList)) = i
                        ' For this kind, the start list takes the bottom end and the end list
                        ' takes the top end.
                        PESTTList(UBound(PESTTList)) = gkoord1
                        PEENDList(UBound(PEENDList)) = gkoord2
                    End If
                Next
            End If


        End If

        ' NNNHAI scan. These members have a single node, so the axis is a vertical segment from
        ' the offset node point down 1000 units. The distance test therefore measures to that
        ' vertical line.
        If (ChkGtype And 2) = 2 Then
            If Poly3D.AllData.NNhai IsNot Nothing Then
                For i = 1 To UBound(Poly3D.AllData.NNhai)
                    If ContainsIndex(Poly3D.AllData.NNhai(i).GID, HGIDList) = True Then
                        Continue For
                    End If

                    Dim F_InputRange_Overlap As Boolean = False
                    Dim gkoord1 As New Point3D
                    Dim gkoord2 As New Point3D

                    Dim EX1 As FileFormat.NNNHAIxStructure = SetDataClass.SetNNNhai(Poly3D.AllData.NNhai(i))
                    If RemoveSpaces(EX1.Fugo) = "" Then
                        Continue For
                    End If

                    Dim ENDK As FileFormat.KEINODExStructure = GetPolyNode(EX1.NodeID)
                    Str1 = ""
                    Str2 = ""
                    Str3 = ""
                    If GetNodeCoordinates(ENDK, BX2, BY2, BZ2, Str1, Str2, Str3) = False Then
                        Continue For
                    End If

                    ' Unlike the FCCHAI lookup, this section lookup is given the node's Z from
                    ' GetNodeZ as well as the name. A result of 0 skips the member.
                    Dim KGR As Integer = SetDataClass.SetNNNstaData(GetNodeZ(EX1.NodeID), RemoveSpaces(EX1.Fugo))
                    If KGR = 0 Then
                        Continue For
                    End If

                    Dim NNNSTAx As FileFormat.NNNSTAxStructure = JobData.NNNSTA(KGR).Clone
                    gkoord2 = New Point3D(ENDK.PosiX + EX1.Offset.X,
                                              ENDK.PosiY + EX1.Offset.Y,
                                              ENDK.PosiZ + EX1.Offset.Z)
                    gkoord1 = New Point3D(ENDK.PosiX + EX1.Offset.X,
                                          ENDK.PosiY + EX1.Offset.Y,
                                          ENDK.PosiZ + EX1.Offset.Z - 1000)

                    Dim Buzai As Double = 0
                    ' A DX of 0 selects half of DY; otherwise the reach is half the diagonal, as
                    ' in the FCCHAI scan.
                    If NNNSTAx.DX = 0 Then
                        Buzai = NNNSTAx.DY / 2
                    Else
                        Buzai = Math.Sqrt((NNNSTAx.DX / 2) ^ 2 + (NNNSTAx.DY / 2) ^ 2)
                    End If

                    Dim boxA As New BoundingBox3D
                    MinMax3D(gkoord2, Buzai + NX, boxA)
                    MinMax3D(gkoord1, Buzai + NX, boxA)

                    ' The level that must match here is BZ2, the level of this member's single
                    ' node.
                    If (NLR = BZ2) Then
                        If Not (NPoint.x < boxA.Xmin) AndAlso Not (NPoint.x > boxA.Xmax) _
                       AndAlso Not (NPoint.y < boxA.Ymin) AndAlso Not (NPoint.y > boxA.Ymax) Then
                            If Not LinePointDist3D(gkoord2, gkoord1, NPoint) > Buzai + Tolerance Then
                                F_InputRange_Overlap = True
                            End If
                        End If
                    End If

                    ' Hits are appended as in the FCCHAI scan: the point 1000 below goes in the
                    ' start list and the offset node point goes in the end list.
                    If F_InputRange_Overlap = True Then
                        ReDim Preserve HList(UBound(HList) + 1)
                        ReDim Preserve HGIDList(UBound(HGIDList) + 1)
                        ReDim Preserve HHaiList(UBound(HHaiList) + 1)
                        ReDim Preserve PESTTList(UBound(PESTTList) + 1)
                        ReDim Preserve PEENDList(UBound(PEENDList) + 1)
                        HList(UBound(HList)) = "NNNHAI"
                        HGIDList(UBound(HGIDList)) = Poly3D.AllData.NNhai(i).GID
                        HHaiList(UBound(HHaiList)) = i
                        PESTTList(UBound(PESTTList)) = gkoord1
                        PEENDList(UBound(PEENDList)) = gkoord2
                    End If
                Next
            End If
        End If

        ' CCCHAI scan, in two stages. A coarse test uses the polygon record found for the group,
        ' with its stored ends and sizes. Only if that passes does a precise test run, using the
        ' member's own nodes, offsets and section plus a floor-range check.
        If (ChkGtype And 4) = 4 Then
            If Poly3D.AllData.CChai IsNot Nothing Then
                For i = 1 To UBound(Poly3D.AllData.CChai)
                    If ContainsIndex(Poly3D.AllData.CChai(i).GroupId, HGIDList) = True Then
                        Continue For
                    End If

                    Dim F_InputRange_Overlap As Boolean = False
                    Dim gkoord1 As New Point3D
                    Dim gkoord2 As New Point3D

                    ' KGRA first indexes PolygonArray for this group, and 0 skips the member. The
                    ' same variable is later reused to hold the section index.
                    Dim KGRA As Integer = SetDataClass.SearchPolyData({0, 2302}, Poly3D.AllData.CChai(i).GroupId, Poly3D.AllData.PolygonArray)
                    If KGRA = 0 Then Continue For
                    gkoord2 = New Point3D(Poly3D.AllData.PolygonArray(KGRA).SinSx,
                                          Poly3D.AllData.PolygonArray(KGRA).SinSy,
                                          Poly3D.AllData.PolygonArray(KGRA).SinSz)
                    gkoord1 = New Point3D(Poly3D.AllData.PolygonArray(KGRA).SinEx,
                                          Poly3D.AllData.PolygonArray(KGRA).SinEy,
                                          Poly3D.AllData.PolygonArray(KGRA).SinEz)

                    ' Kai1 and Kai2 are the member's lowest and highest floor; NLR must lie in
                    ' this inclusive range for a hit.
                    Dim Kai1 As Integer = Poly3D.AllData.PolygonArray(KGRA).FloorFrom
                    Dim Kai2 As Integer = Poly3D.AllData.PolygonArray(KGRA).FloorTo

                    ' The coarse reach comes from the polygon sizes: a Buzai1 of 0 gives Buzai2 /
                    ' 2, otherwise half the diagonal of Buzai1 by Buzai2.
                    Dim Buzai As Double = 0
                    If Poly3D.AllData.PolygonArray(KGRA).Buzai1 = 0 Then
                        Buzai = Poly3D.AllData.PolygonArray(KGRA).Buzai2 / 2
                    Else
                        Buzai = Math.Sqrt((Poly3D.AllData.PolygonArray(KGRA).Buzai1 / 2) ^ 2 + (Poly3D.AllData.PolygonArray(KGRA).Buzai2 / 2) ^ 2)
                    End If

                    Dim boxA As New BoundingBox3D
                    MinMax3D(gkoord2, Buzai + NX, boxA)
                    MinMax3D(gkoord1, Buzai + NX, boxA)

                    ' The coarse test ignores level; it only decides whether the detailed member
                    ' and section data are loaded at all.
                    If Not (NPoint.x < boxA.Xmin) AndAlso Not (NPoint.x > boxA.Xmax) _
                   AndAlso Not (NPoint.y < boxA.Ymin) AndAlso Not (NPoint.y > boxA.Ymax) Then
                        If Not LinePointDist3D(gkoord2, gkoord1, NPoint) > Buzai + Tolerance Then

                            ' Member data is read only for candidates that passed the coarse test.
                            ' A blank Fugo still excludes the member at this point.
                            Dim EX1 As FileFormat.CCCHAIxStructure = SetDataClass.SetCCChai(Poly3D.AllData.CChai(i))
                            If RemoveSpaces(EX1.Fugo) = "" Then
                                Continue For
                            End If

                            Dim ENDK3 As FileFormat.KEINODExStructure = GetPolyNode(EX1.TNodeID)
                            Dim ENDK4 As FileFormat.KEINODExStructure = GetPolyNode(EX1.BNodeID)
                            ' The section lookup takes the lower Z of the bottom and top nodes
                            ' (MinNodeZ) together with the name. A result of 0, or a section whose
                            ' ST is 2, excludes the member.
                            KGRA = SetDataClass.SetCCCstaData(MinNodeZ(EX1.BNodeID, EX1.TNodeID), RemoveSpaces(EX1.Fugo))
                            If KGRA = 0 Then
                                Continue For
                            End If

                            Dim CCCSTAx As FileFormat.CCCSTAxStructure = JobData.CCCSTA(KGRA).Clone
                            If CCCSTAx.ST = 2 Then
                                Continue For
                            End If

                            ' The precise axis runs from the top node plus the top offset to the
                            ' bottom node plus the bottom offset. These ends replace the coarse
                            ' ones and are the ones stored on a hit.
                            gkoord2 = New Point3D(ENDK3.PosiX + EX1.OffsetRC.TX,
                                                  ENDK3.PosiY + EX1.OffsetRC.TY,
                                                  ENDK3.PosiZ + EX1.OffsetRC.TZ)
                            gkoord1 = New Point3D(ENDK4.PosiX + EX1.OffsetRC.BX,
                                                  ENDK4.PosiY + EX1.OffsetRC.BY,
                                                  ENDK4.PosiZ + EX1.OffsetRC.BZ)

                            ' The reach and box are rebuilt from the section, using the same
                            ' KEIJYO rule as the FCCHAI scan.
                            Buzai = 0
                            If CCCSTAx.KEIJYO = "0" Then
                                Buzai = CCCSTAx.DY / 2
                            Else
                                Buzai = Math.Sqrt((CCCSTAx.DX / 2) ^ 2 + (CCCSTAx.DY / 2) ^ 2)
                            End If

                            boxA = New BoundingBox3D
                            MinMax3D(gkoord2, Buzai + NX, boxA)
                            MinMax3D(gkoord1, Buzai + NX, boxA)

                            ' Example: with Kai1 3 and Kai2 5, an NLR of 3, 4 or 5 passes. An NLR
                            ' of 3 must also clear the bottom-floor check below.
                            If (NLR >= Kai1) AndAlso (NLR <= Kai2) Then
                                ' When the target sits on the member's bottom floor, the member is
                                ' ruled out if any polygon of line type CadLineID.RhasID ends on
                                ' that floor and spans upward (FloorTo > FloorFrom). The jump to
                                ' NextCCCHAI leaves the flag False, so nothing is appended.
                                If (NLR = Kai1) Then
                                    For CLS = 1 To UBound(Poly3D.AllData.PolygonArray)
                                        If Poly3D.AllData.PolygonArray(CLS).LineID = CadLineID.RhasID Then
                                            If (Poly3D.AllData.PolygonArray(CLS).FloorTo = NLR And Poly3D.AllData.PolygonArray(CLS).FloorTo > Poly3D.AllData.PolygonArray(CLS).FloorFrom) Then
                                                GoTo NextCCCHAI
                                            End If
                                        End If
                                    Next
                                End If

                                ' The final test repeats the plan-box and axis-distance checks,
                                ' using the precise ends and section reach.
                                If Not (NPoint.x < boxA.Xmin) AndAlso Not (NPoint.x > boxA.Xmax) _
                               AndAlso Not (NPoint.y < boxA.Ymin) AndAlso Not (NPoint.y > boxA.Ymax) Then

                                    If Not LinePointDist3D(gkoord2, gkoord1, NPoint) > Buzai + Tolerance Then
                                        F_InputRange_Overlap = True
                                    End If
                                End If
                            End If
                        End If
                    End If

' Both normal flow and the GoTo from the floor check arrive at this label, and only a set flag
' records the member.
NextCCCHAI:
                    If F_InputRange_Overlap = True Then
                        ReDim Preserve HList(UBound(HList) + 1)
                        ReDim Preserve HGIDList(UBound(HGIDList) + 1)
                        ReDim Preserve HHaiList(UBound(HHaiList) + 1)
                        ReDim Preserve PESTTList(UBound(PESTTList) + 1)
                        ReDim Preserve PEENDList(UBound(PEENDList) + 1)
                        HList(UBound(HList)) = "CCCHAI"
                        HGIDList(UBound(HGIDList)) = Poly3D.AllData.CChai(i).GroupId
                        HHaiList(UBound(HHaiList)) = i
                        PESTTList(UBound(PESTTList)) = gkoord1
                        PEENDList(UBound(PEENDList)) = gkoord2
                    End If
                Next
            End If
        End If

        ' GGGHAI scan. These members run between a start node and an end node. Instead of
        ' measuring distance to an axis, each end is compared with the target using the bottom
        ' widths and deck depth of the matching side.
        If (ChkGtype And 8) = 8 Then
            If Poly3D.AllData.GGhai IsNot Nothing Then
                For i = 1 To UBound(Poly3D.AllData.GGhai)
                    ' Only this scan explicitly excludes the target's own group, besides skipping
                    ' already-listed groups.
                    If Poly3D.AllData.GGhai(i).GroupId = targGID Then Continue For
                    If ContainsIndex(Poly3D.AllData.GGhai(i).GroupId, HGIDList) = True Then
                        Continue For
                    End If

                    Dim F_InputRange_Overlap As Boolean = False
                    Dim gkoord1 As New Point3D
                    Dim gkoord2 As New Point3D

                    Dim EX As FileFormat.GGGHAIxStructure = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(i))
                    If RemoveSpaces(EX.Fugo) = "" Then
                        Continue For
                    End If

                    ' Both end nodes must resolve. BZ3 and BZ4 receive their levels, which are
                    ' used per end in the loop below.
                    Dim Sk1 As FileFormat.KEINODExStructure = GetPolyNode(EX.SNodeID)
                    Dim Sk2 As FileFormat.KEINODExStructure = GetPolyNode(EX.ENodeID)

                    Str3 = ""
                    Str2 = ""
                    Str1 = ""
                    If GetNodeCoordinates(Sk1, BX3, BY3, BZ3, Str3, Str2, Str1) = False Then
                        Continue For
                    End If
                    Str1 = ""
                    Str2 = ""
                    Str3 = ""
                    If GetNodeCoordinates(Sk2, BX4, BY4, BZ4, Str1, Str2, Str3) = False Then
                        Continue For
                    End If

                    If BZ3 <= BZ4 Then
                        targUnit = BZ3
                    Else
                        targUnit = BZ4
                    End If

                    Dim GGGName As String = ""
                    ' SetGGGstaData returns an index and, through GGGName, which of four JobData
                    ' tables the index belongs to. The Select Case copies that entry into
                    ' targServiceLevel, so from here on it describes the candidate rather than the
                    ' target.
                    Dim KGR As Integer = SetDataClass.SetGGGstaData(EX, MinNodeZ(EX.SNodeID, EX.ENodeID), RemoveSpaces(EX.Fugo), GGGName)
                    If KGR = 0 Then
                        Continue For
                    End If

                    Select Case GGGName
                        Case "FGGSTA"
                            targServiceLevel = JobData.FGGSTA(KGR).Clone
                        Case "CFGSTA"
                            targServiceLevel = JobData.CFGSTA(KGR).Clone
                        Case "GGGSTA"
                            targServiceLevel = JobData.GGGSTA(KGR).Clone
                        Case "CGGSTA"
                            targServiceLevel = JobData.CGGSTA(KGR).Clone
                    End Select

                    ' A candidate whose StageNumber is 2 is excluded.
                    If targServiceLevel.StageNumber = 2 Then
                        Continue For
                    End If

                    ' gkoord2 is the start end (start node plus start offset) and gkoord1 is the
                    ' end end (end node plus end offset).
                    gkoord2 = New Point3D(Sk1.PosiX + EX.OffsetRC.SX,
                                          Sk1.PosiY + EX.OffsetRC.SY,
                                          Sk1.PosiZ + EX.OffsetRC.SZ)
                    gkoord1 = New Point3D(Sk2.PosiX + EX.OffsetRC.EX,
                                          Sk2.PosiY + EX.OffsetRC.EY,
                                          Sk2.PosiZ + EX.OffsetRC.EZ)

                    ' When ST1 is 0, the candidate's start end is tested with left-side widths and
                    ' depth; when ST1 is 1, its end end is tested with right-side values. The
                    ' target's left width is paired with the start end regardless of targLR. The
                    ' first end that hits sets the flag and leaves the loop.
                    For ST1 = 0 To 1
                        Dim Siz1 As Double = 0.0#
                        Dim Siz2 As Double = 0.0#

                        Dim boxA As New BoundingBox3D
                        Dim GKD1 As New Point3D
                        ' Each end box is the end point padded by NX and lowered by the
                        ' candidate's deck depth on that side. targUnit becomes the level of that
                        ' end's node.
                        If ST1 = 0 Then
                            Siz1 = KGGG.LeftBottomWidth
                            Siz2 = targServiceLevel.LeftBottomWidth
                            GKD1 = New Point3D(gkoord2)
                            MinMax3D(GKD1, NX, boxA)
                            boxA.Zmin -= targServiceLevel.LeftDeckDepth
                            targUnit = BZ3
                        Else
                            Siz1 = KGGG.RightBottomWidth
                            Siz2 = targServiceLevel.RightBottomWidth
                            GKD1 = New Point3D(gkoord1)
                            MinMax3D(GKD1, NX, boxA)
                            boxA.Zmin -= targServiceLevel.RightDeckDepth
                            targUnit = BZ4
                        End If

                        ' The end counts only if its node lies on the target's level.
                        If NLR = targUnit Then
                            ' The conditions are as follows. The vertical ranges must overlap: the
                            ' target's top must not be below the box bottom, and the target's
                            ' bottom must not be above the box top. The target plan box widened by
                            ' Siz1 must overlap the end box widened by Siz2 on X and on Y. The
                            ' plan distance from NPoint to the end must be within Siz1 + Siz2 +
                            ' Tolerance + NX. For example, widths 150 and 200 allow 350 plus twice
                            ' Tolerance, since NX equals Tolerance.
                            If Not (NNode(0).z < boxA.Zmin) AndAlso Not (NNode(1).z > boxA.Zmax) AndAlso _
                               Not (targBox.Xmin - Siz1 > boxA.Xmax + Siz2) AndAlso Not (targBox.Xmax + Siz1 < boxA.Xmin - Siz2) AndAlso _
                               Not (targBox.Ymin - Siz1 > boxA.Ymax + Siz2) AndAlso Not (targBox.Ymax + Siz1 < boxA.Ymin - Siz2) AndAlso _
                               Not (PointPointDist(NPoint.x, NPoint.y, GKD1.x, GKD1.y) > Siz1 + Siz2 + Tolerance + NX) Then
                                F_InputRange_Overlap = True
                                Exit For
                            End If
                        End If
                    Next

                    If F_InputRange_Overlap = True Then
                        ReDim Preserve HList(UBound(HList) + 1)
                        ReDim Preserve HGIDList(UBound(HGIDList) + 1)
                        ReDim Preserve HHaiList(UBound(HHaiList) + 1)
                        ReDim Preserve PESTTList(UBound(PESTTList) + 1)
                        ReDim Preserve PEENDList(UBound(PEENDList) + 1)
                        HList(UBound(HList)) = "GGGHAI"
                        HGIDList(UBound(HGIDList)) = Poly3D.AllData.GGhai(i).GroupId
                        HHaiList(UBound(HHaiList)) = i
                        ' Unlike the other scans, the start list here gets gkoord2, the start end,
                        ' and the end list gets gkoord1, the end end.
                        PESTTList(UBound(PESTTList)) = gkoord2
                        PEENDList(UBound(PEENDList)) = gkoord1
                    End If
                Next
            End If
        End If
    End Sub


End Class
End Namespace
