' Builds the body solid and two joint solids for one member that runs between two nodes, and
' returns them as three polygon records. It offsets both node positions and lowers them by
' Sta.LeftBracing.e1. At each end it searches the node grid for an attached record and picks the
' box face that the member line crosses, which gives that end's cut plane and cut point. It then
' trims joint and Sta lengths using those planes and Hai.DeLengS, may swap or copy left and right
' section data, and lets ApplyJointLimits, CutSolidsAtJoints and BuildJointSolids fill the solid
' arrays. Last, it copies the 1-based arrays point by point into BodyPoly, JointPolyA and
' JointPolyB.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports GarroLor
Imports GarroLor.BasicTool
Imports GarroLor.GraphTool
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class SolidBuilder2

    ''' <summary>
    ''' The three ByRef outputs are written only when both the offset member length and the cut
    ''' length exceed 1e-6. Otherwise the jump to BufferBan leaves them exactly as passed in.
    ''' </summary>
    Private Shared Sub BuildSolids(ByVal Hai As GGGHAIxStructure, ByVal Sta As GGGSTAxStructure, ByVal SNode As KEINODExStructure, ByVal ENode As KEINODExStructure, ByRef BodyPoly As Polygon3DArrayxStructure, ByRef JointPolyA As Polygon3DArrayxStructure, ByRef JointPolyB As Polygon3DArrayxStructure)
        Dim NodeS As New Point3D, NodeE As New Point3D, PtS As New Point3D, PtE As New Point3D, CutS As New Point3D, CutE As New Point3D
        Dim BodySolids As Polygon3DArrayxStructure.Polygon3DSolid()
        Dim JointSolidsA As Polygon3DArrayxStructure.Polygon3DSolid(), JointSolidsB As Polygon3DArrayxStructure.Polygon3DSolid()
        Dim iHs As Integer
        Dim Tmpj As Point3D
        Dim Kakudo As Double
        Dim KSHsPoint As New Point3D '縦断交点
        Dim DefKey() As String
        Dim DefRec() As Integer, DefFlag() As Integer
        Dim DefPt1() As Point3D, DefPt2() As Point3D
        Dim JntChange As Integer
        Dim DataSype As Integer
        Dim HaiRecNum As Integer
        Dim CnsJJj As Integer
        ' Each array starts with a single placeholder at index 0, and every loop below reads from
        ' index 1. This makes UBound equal to the number of real solids.
        ReDim BodySolids(0) : BodySolids(0) = New Polygon3DArrayxStructure.Polygon3DSolid
        ReDim JointSolidsA(0) : JointSolidsA(0) = New Polygon3DArrayxStructure.Polygon3DSolid
        ReDim JointSolidsB(0) : JointSolidsB(0) = New Polygon3DArrayxStructure.Polygon3DSolid
        '基材座標→交点データ座標
        NodeS.x = SNode.PosiX
        NodeE.x = ENode.PosiX
        NodeS.y = SNode.PosiY
        NodeE.y = ENode.PosiY
        NodeS.z = SNode.PosiZ
        NodeE.z = ENode.PosiZ
        ' The offset is per end: the S components of Hai.OffsetRC move the start point and the E
        ' components move the end point.
        PtS.x = NodeS.x + Hai.OffsetRC.SX
        PtE.x = NodeE.x + Hai.OffsetRC.EX
        PtS.y = NodeS.y + Hai.OffsetRC.SY
        PtE.y = NodeE.y + Hai.OffsetRC.EY
        PtS.z = NodeS.z + Hai.OffsetRC.SZ
        PtE.z = NodeE.z + Hai.OffsetRC.EZ

        ' Both ends drop by the same Sta.LeftBracing.e1, so the slope is kept. For example, ends
        ' at z 3000 and 3100 with e1 = 200 become 2800 and 2900.
        PtS.z -= Sta.LeftBracing.e1
        PtE.z -= Sta.LeftBracing.e1

        ' The cut points start as copies of the offset points, so an end where no crossing face is
        ' accepted keeps its offset point as its cut point.
        CutS = New Point3D(PtS)
        CutE = New Point3D(PtE)


        ' A member with zero length has nothing to build.
        If PointPointDist3D(PtS, PtE) < 0.000001 Then GoTo BufferBan

        ' The two planes start as default planes. Lflag and Rflag turn to 1 only when a crossing
        ' face is accepted at the start or end, and they decide later whether the planes are
        ' passed on.
        Dim LDPlane = New Plane3D
        Dim RDPlane = New Plane3D
        Dim Lflag, Rflag As Integer
        Lflag = 0
        Rflag = 0

        ' Pass 1 handles the start node and pass 2 the end node. Here DataSype only selects the
        ' end; from the hanch section onward it takes a different meaning.
        For iHs = 1 To 2
            DataSype = Nothing
            Tmpj = Nothing
            If iHs = 1 Then
                DataSype = 0
                Tmpj = New Point3D(NodeS)
            Else
                DataSype = 1
                Tmpj = New Point3D(NodeE)
            End If
            Dim ObjectNum() As Integer
            ReDim ObjectNum(0)
            Dim SID As Integer, EID As Integer, SNID As Integer
            ' Poly3D.PolyNodes maps the node ID to three indices into Poly3D.NodeGrid. A grid cell
            ' with HaiRec > 0 adds one candidate at index 1, so ObjectNum holds at most one real
            ' entry.
            If DataSype = 0 Then
                SID = Poly3D.PolyNodes(Hai.SNodeID).X
                EID = Poly3D.PolyNodes(Hai.SNodeID).Y
                SNID = Poly3D.PolyNodes(Hai.SNodeID).Z
            End If
            If DataSype = 1 Then
                SID = Poly3D.PolyNodes(Hai.ENodeID).X
                EID = Poly3D.PolyNodes(Hai.ENodeID).Y
                SNID = Poly3D.PolyNodes(Hai.ENodeID).Z
            End If
            If Poly3D.NodeGrid(SID, EID, SNID) IsNot Nothing Then
                HaiRecNum = Poly3D.NodeGrid(SID, EID, SNID).HaiRec
                If HaiRecNum > 0 Then
                    ReDim Preserve ObjectNum(1)
                    ObjectNum(1) = HaiRecNum
                End If
            End If
            If UBound(ObjectNum) > 0 Then
                Dim MinKyori As Double = Double.MaxValue
                ' This plan-view direction from the start point to the end point is fed to
                ' SetCylinderBox so the generated box follows the member.
                Kakudo = PointPointDegree360(PtS.x, PtS.y, PtE.x, PtE.y)
                For ii As Integer = 1 To UBound(ObjectNum)
                    ' When SearchPolyData returns 0 the record was not found, and the candidate is
                    ' skipped.
                    CnsJJj = SetDataClass.SearchPolyData({0, 3002}, ObjectNum(ii), Poly3D.AllData.PolygonArray)
                    If CnsJJj = 0 Then Continue For
                    Dim JP1 = New Point3D(Poly3D.AllData.PolygonArray(CnsJJj).SinSx,
                                   Poly3D.AllData.PolygonArray(CnsJJj).SinSy,
                                   Poly3D.AllData.PolygonArray(CnsJJj).SinSz)
                    Dim JP2 = New Point3D(Poly3D.AllData.PolygonArray(CnsJJj).SinEx,
                                          Poly3D.AllData.PolygonArray(CnsJJj).SinEy,
                                          Poly3D.AllData.PolygonArray(CnsJJj).SinEz)
                    ' D is the plan distance from this end's node to the candidate's start point
                    ' JP1. It is the first part of the acceptance limit below.
                    Dim D As Double = PointPointDist(Tmpj.x, Tmpj.y, JP1.x, JP1.y)
                    Dim ShasiBaseX(,) As Double, ShasiBaseY(,) As Double, ShasiBaseZ(,) As Double
                    ReDim ShasiBaseX(0, 0), ShasiBaseY(0, 0), ShasiBaseZ(0, 0)
                    ' GetShasiBoxCoordinate fills rows 1 and up. A row whose column 0 in X is -1
                    ' gives two points plus the value in column 0 of Y, and SetCylinderBox turns
                    ' these into eight corners. Any other row gives its eight corners directly in
                    ' columns 1 to 8.
                    CalcSub.GetShasiBoxCoordinate(Poly3D.AllData.CChai, Poly3D.AllData.PolygonArray(CnsJJj), ShasiBaseX, ShasiBaseY, ShasiBaseZ)
                    For jj As Integer = 1 To UBound(ShasiBaseX)
                        Dim ShasiPt(8) As Point3D
                        If ShasiBaseX(jj, 0) = -1 Then
                            Dim ShasiL As Double = ShasiBaseY(jj, 0)
                            Dim ShasiPt1 = New Point3D(ShasiBaseX(jj, 1), ShasiBaseY(jj, 1), ShasiBaseZ(jj, 1))
                            Dim ShasiPt2 = New Point3D(ShasiBaseX(jj, 2), ShasiBaseY(jj, 2), ShasiBaseZ(jj, 2))
                            CalcSub.SetCylinderBox(ShasiPt1, ShasiPt2, ShasiL, Kakudo, ShasiPt)
                        Else
                            For i0 As Integer = 1 To 8
                                ShasiPt(i0) = New Point3D(ShasiBaseX(jj, i0), ShasiBaseY(jj, i0), ShasiBaseZ(jj, i0))
                            Next
                        End If
                        ' Each of the four faces pairs two neighbouring corners from 1 to 4 with
                        ' their partners from 5 to 8, wrapping around so that face 4 uses corners
                        ' 4, 1, 5 and 8.
                        For i0 As Integer = 1 To 4
                            Dim Lx1, Lx2, Lx3, Lx4 As Integer
                            Select Case i0
                                Case 1
                                    Lx1 = 1 : Lx2 = 2 : Lx3 = 6 : Lx4 = 5
                                Case 2
                                    Lx1 = 2 : Lx2 = 3 : Lx3 = 7 : Lx4 = 6
                                Case 3
                                    Lx1 = 3 : Lx2 = 4 : Lx3 = 8 : Lx4 = 7
                                Case 4
                                    Lx1 = 4 : Lx2 = 1 : Lx3 = 5 : Lx4 = 8
                            End Select
                            ' The plan extent of the face's four corners is used to reject
                            ' crossings that land outside the face.
                            Dim BaseLP1 = New BoundingBox3D
                            MinMax3D(ShasiPt(Lx1), 0, BaseLP1)
                            MinMax3D(ShasiPt(Lx2), 0, BaseLP1)
                            MinMax3D(ShasiPt(Lx3), 0, BaseLP1)
                            MinMax3D(ShasiPt(Lx4), 0, BaseLP1)

                            ' The plane passes through the first three corners of the face. If the
                            ' member line does not meet it (result -1), the face is skipped.
                            Dim C0Plane = New Plane3D(ShasiPt(Lx1), ShasiPt(Lx2), ShasiPt(Lx3))
                            Dim CrossPt As New Point3D
                            If CalcCrossLinePlane(PtS, PtE, C0Plane, CrossPt) = -1 Then GoTo ContinuePtn

                            ' A crossing is kept when its X and Y lie inside the face extent, with
                            ' 1e-5 slack on each bound. Z is not tested, so only the plan position
                            ' matters.
                            If ((Math.Abs(BaseLP1.Xmin - CrossPt.x) < 0.00001 Or BaseLP1.Xmin <= CrossPt.x) And
                                (Math.Abs(BaseLP1.Xmax - CrossPt.x) < 0.00001 Or CrossPt.x <= BaseLP1.Xmax) And
                                (Math.Abs(BaseLP1.Ymin - CrossPt.y) < 0.00001 Or BaseLP1.Ymin <= CrossPt.y) And
                                (Math.Abs(BaseLP1.Ymax - CrossPt.y) < 0.00001 Or CrossPt.y <= BaseLP1.Ymax)) Then

                                Dim DisVal As Double = 0
                                ' The acceptance limit is the plan distance from the node to JP1
                                ' plus JP1 to the crossing. For example, with D = 100 and 50 from
                                ' JP1 to the crossing, a crossing passes if it lies within 150 +
                                ' Tolerance of this end's point in 3D.
                                Dim MinDist As Double = D + PointPointDist(JP1.x, JP1.y, CrossPt.x, CrossPt.y)
                                If DataSype = 0 Then

                                    ' The start end is searched only when DeLengS >= 0. Among the
                                    ' accepted faces, the crossing farthest from PtE wins, because
                                    ' MinKyori keeps the smallest value. For example, crossings
                                    ' 4800 and 4900 from PtE: 4800 is kept. MinKyori starts again
                                    ' at each end.
                                    If Hai.DeLengS >= 0 Then
                                        If PointPointDist3D(PtS, CrossPt) <= MinDist + CalcSub.Tolerance Then
                                            DisVal = PointPointDist3D(PtE, CrossPt)
                                            If MinKyori > DisVal Then
                                                MinKyori = DisVal
                                                Dim KAKU = Math.Abs(PlanePointDist(C0Plane, JP2))
                                                LDPlane = C0Plane.Clone() : CutS = New Point3D(CrossPt) : Lflag = 1
                                            End If
                                        End If
                                    End If
                                Else
                                    ' This mirrors the start-end case. It runs only when DeLengS
                                    ' <= 0 and picks the accepted crossing farthest from PtS,
                                    ' setting RDPlane, CutE and Rflag.
                                    If Hai.DeLengS <= 0 Then
                                        If PointPointDist3D(PtE, CrossPt) <= MinDist + CalcSub.Tolerance Then
                                            DisVal = PointPointDist3D(PtS, CrossPt)
                                            If MinKyori > DisVal Then
                                                MinKyori = DisVal
                                                Dim KAKU = Math.Abs(PlanePointDist(C0Plane, JP2))
                                                RDPlane = C0Plane.Clone() : CutE = New Point3D(CrossPt) : Rflag = 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
ContinuePtn:
                        Next
                    Next
                Next
            End If


        Next


        ' Lengths of inactive joints are zeroed so the later sums and proportional splits only
        ' count joints that are active.
        If Hai.Joint.SF = 0 Then Hai.Joint.SL = 0
        If Hai.Joint.EF = 0 Then Hai.Joint.EL = 0

        If Hai.Joint.SF = 1 Then
            If CalcCrossLinePlane(NodeS, NodeE, LDPlane, KSHsPoint) <> -1 Then
                ' If the plane crossing lies no farther from the end node than the start node
                ' does, it counts as inside and shortens SL; otherwise it lengthens SL. For
                ' example, SL 500 with a crossing 150 inside gives 350, and 150 outside gives 650.
                If PointPointDist3D(NodeS, NodeE) >= PointPointDist3D(KSHsPoint, NodeE) Then
                    Hai.Joint.SL -= PointPointDist3D(NodeS, KSHsPoint)
                Else
                    Hai.Joint.SL += PointPointDist3D(NodeS, KSHsPoint)
                End If
                ' A joint length that is not positive switches the start joint off.
                If Hai.Joint.SL <= 0 Then
                    Hai.Joint.SF = 0 : Hai.Joint.SL = 0
                End If
            End If
        End If

        If Hai.Joint.EF = 1 Then
            If CalcCrossLinePlane(NodeS, NodeE, RDPlane, KSHsPoint) <> -1 Then
                ' This mirrors the start rule, measuring from the end node toward NodeS against
                ' RDPlane.
                If PointPointDist3D(NodeE, NodeS) >= PointPointDist3D(KSHsPoint, NodeS) Then
                    Hai.Joint.EL -= PointPointDist3D(NodeE, KSHsPoint)
                Else
                    Hai.Joint.EL += PointPointDist3D(NodeE, KSHsPoint)
                End If
                If Hai.Joint.EL <= 0 Then
                    Hai.Joint.EF = 0 : Hai.Joint.EL = 0
                End If
            End If
        End If
        '短い縦断はなし
        If Hai.Joint.SF = 1 And Hai.Joint.SL < 5 Then
            ' A joint shorter than 5 is dropped. For example, SL 4.9 clears both SF and SL.
            Hai.Joint.SF = 0 : Hai.Joint.SL = 0
        End If
        If Hai.Joint.EF = 1 And Hai.Joint.EL < 5 Then
            Hai.Joint.EF = 0 : Hai.Joint.EL = 0
        End If
        ' Sta lengths take the joint length only while they are still 0. Nonzero values set by the
        ' caller are kept.
        If Sta.LeftLengthS = 0 And Hai.Joint.SF = 1 Then
            Sta.LeftLengthS = Hai.Joint.SL
        End If
        If Sta.RightLengthS = 0 And Hai.Joint.EF = 1 Then
            Sta.RightLengthS = Hai.Joint.EL
        End If
        '梁重量計算用仮断面変更
        DataSype = 0
        'ハンチ部
        If Sta.TypeS = "O" Then    '	 *** SRC もしくはＲＣの時 ***
            ' Each end's OutIn value maps "O" to 0 and "I" to 1. Any other value leaves that end
            ' unknown, and it is then resolved from the geometry of overlapping candidates.
            Dim LInOut As Integer = 0, RInOut As Integer = 0
            Dim LKnown As Boolean = False, RKnown As Boolean = False
            If Hai.OutIn.S = "O" Then LInOut = 0 : LKnown = True
            If Hai.OutIn.S = "I" Then LInOut = 1 : LKnown = True
            If Hai.OutIn.E = "O" Then RInOut = 0 : RKnown = True
            If Hai.OutIn.E = "I" Then RInOut = 1 : RKnown = True
            If LKnown = False Or RKnown = False Then
                ReDim DefKey(0)
                ReDim DefRec(0)
                ReDim DefFlag(0)
                ReDim DefPt1(0)
                ReDim DefPt2(0)
                ' CollectOverlapCandidates fills the 1-based Def arrays for the start node. After
                ' each call the shared FileFormat.GirderGroupSettings is overwritten with a clone
                ' of Sta, so it holds Sta as it was before the swaps below.
                Call CalcSub.CollectOverlapCandidates(Sta, Hai.GroupId, 0, SNode, PtS, DefKey, DefRec, DefFlag, 2, DefPt1, DefPt2)
                FileFormat.GirderGroupSettings = Sta.Clone()
                For i1 As Integer = 1 To UBound(DefRec)
                    Kakudo = LineLineDegree(PtS.x, PtS.y, PtE.x, PtE.y, DefPt1(i1).x, DefPt1(i1).y, DefPt2(i1).x, DefPt2(i1).y)
                    ' A candidate counts when its angle to the member is within 45 degrees of
                    ' parallel in either direction. For example, 30 or -170 match, while 90 does
                    ' not. The first match sets an unknown end to 1; if nothing matches, the end
                    ' stays 0.
                    If (-180 <= Kakudo And Kakudo <= -135) Or (-45 <= Kakudo And Kakudo <= 0) Or (0 <= Kakudo And Kakudo <= 45) Or (135 <= Kakudo And Kakudo <= 180) Then
                        If LKnown = False Then LInOut = 1
                        Exit For
                    End If
                Next
                ' The arrays are emptied again so the end-node search does not keep the start-node
                ' entries.
                ReDim DefKey(0)
                ReDim DefRec(0)
                ReDim DefFlag(0)
                ReDim DefPt1(0)
                ReDim DefPt2(0)
                Call CalcSub.CollectOverlapCandidates(Sta, Hai.GroupId, 1, ENode, PtE, DefKey, DefRec, DefFlag, 2, DefPt1, DefPt2)
                FileFormat.GirderGroupSettings = Sta.Clone()
                For i1 As Integer = 1 To UBound(DefRec)
                    Kakudo = LineLineDegree(PtS.x, PtS.y, PtE.x, PtE.y, DefPt1(i1).x, DefPt1(i1).y, DefPt2(i1).x, DefPt2(i1).y)
                    If (-180 <= Kakudo And Kakudo <= -135) Or (-45 <= Kakudo And Kakudo <= 0) Or (0 <= Kakudo And Kakudo <= 45) Or (135 <= Kakudo And Kakudo <= 180) Then
                        If RKnown = False Then RInOut = 1
                        Exit For
                    End If
                Next
            End If
            ' The four In/Out pairs pick DataSype 0 to 3. For (0,1) nothing changes; (1,0) swaps
            ' all left and right section values; (1,1) copies right over left; (0,0) copies left
            ' over right. When TypeS is not "O", DataSype stays 0.
            If LInOut = 0 And RInOut = 1 Then DataSype = 0
            If LInOut = 1 And RInOut = 0 Then
                DataSype = 1
                SwapValue(Sta.LShape.KEI, Sta.RShape.KEI)
                SwapValue(Sta.LShape.HH, Sta.RShape.HH)
                SwapValue(Sta.LShape.BB, Sta.RShape.BB)
                SwapValue(Sta.LShape.TW, Sta.RShape.TW)
                SwapValue(Sta.LShape.TF, Sta.RShape.TF)
                SwapValue(Sta.LShape.RR, Sta.RShape.RR)
                SwapValue(Sta.LShape.MM, Sta.RShape.MM)
                SwapValue(Sta.LeftLengthS, Sta.RightLengthS)
                SwapValue(Sta.LeftBracing.e1, Sta.RightBracing.e1)
                SwapValue(Sta.LeftBracing.e2, Sta.RightBracing.e2)
            End If
            If LInOut = 1 And RInOut = 1 Then
                DataSype = 2
                Sta.LShape.KEI = Sta.RShape.KEI
                Sta.LShape.HH = Sta.RShape.HH
                Sta.LShape.BB = Sta.RShape.BB
                Sta.LShape.TW = Sta.RShape.TW
                Sta.LShape.TF = Sta.RShape.TF
                Sta.LShape.RR = Sta.RShape.RR
                Sta.LShape.MM = Sta.RShape.MM
                Sta.LeftLengthS = Sta.RightLengthS
                Sta.LeftBracing.e1 = Sta.RightBracing.e1
                Sta.LeftBracing.e2 = Sta.RightBracing.e2
            End If
            If LInOut = 0 And RInOut = 0 Then
                DataSype = 3
                Sta.RShape.KEI = Sta.LShape.KEI
                Sta.RShape.HH = Sta.LShape.HH
                Sta.RShape.BB = Sta.LShape.BB
                Sta.RShape.TW = Sta.LShape.TW
                Sta.RShape.TF = Sta.LShape.TF
                Sta.RShape.RR = Sta.LShape.RR
                Sta.RShape.MM = Sta.LShape.MM
                Sta.RightLengthS = Sta.LeftLengthS
                Sta.RightBracing.e1 = Sta.LeftBracing.e1
                Sta.RightBracing.e2 = Sta.LeftBracing.e2
            End If
        End If
        ' JntChange is 0 when the cut span runs more along X than along Y. For example, dx 3000
        ' and dy 500 give 0.
        If Math.Abs(CutS.x - CutE.x) > Math.Abs(CutS.y - CutE.y) Then
            JntChange = 0
        Else
            JntChange = 1
        End If

        ' If both cut points collapsed onto each other, there is no body left to build.
        If PointPointDist3D(CutS, CutE) < 0.000001 Then GoTo BufferBan

        If Hai.DeLengS < 0 Then
            ' With a negative DeLengS only the end side remains. The right length is capped at
            ' |DeLengS| minus how far the cut moved from PtE. For example, -800 with a shift of
            ' 100 caps RightLengthS 900 down to 700.
            Dim NN = Math.Abs(Hai.DeLengS) - PointPointDist3D(PtE, CutE)
            Sta.LeftLengthS = 0
            Hai.Joint.SF = 0 : Hai.Joint.SL = 0
            If NN < Sta.RightLengthS Then Sta.RightLengthS = NN
        End If
        If Hai.DeLengS > 0 Then
            ' This mirrors the negative case: the end side is cleared and LeftLengthS is capped at
            ' DeLengS minus the start-cut shift.
            Dim NN = Math.Abs(Hai.DeLengS) - PointPointDist3D(PtS, CutS)
            Sta.RightLengthS = 0
            Hai.Joint.EF = 0 : Hai.Joint.EL = 0
            If NN < Sta.LeftLengthS Then Sta.LeftLengthS = NN
        End If
        Dim LinL As Double
        LinL = PointPointDist3D(CutS, CutE)
        ' When both lengths are set and together reach the cut length within 1e-5, the cut length
        ' is split in proportion and 2 is taken off each side. For example, LinL 6000 with 4000
        ' and 3000 gives 3426.57 and 2569.43.
        If Hai.DeLengS = 0 And Sta.LeftLengthS > 0 And Sta.RightLengthS > 0 Then
            If Sta.LeftLengthS + Sta.RightLengthS - LinL > -0.00001 Then
                Dim DuuLL As Double = LinL * Sta.LeftLengthS / (Sta.LeftLengthS + Sta.RightLengthS)
                Sta.LeftLengthS = DuuLL - 2
                Sta.RightLengthS = LinL - DuuLL - 2
            End If
        End If
        ' The same proportional split, leaving 2 on each side, is applied to the joint lengths
        ' when they overrun the cut length.
        If Hai.DeLengS = 0 And Hai.Joint.SL > 0 And Hai.Joint.EL > 0 Then
            If Hai.Joint.SL + Hai.Joint.EL - LinL > -0.00001 Then
                Dim DuuLL As Double = LinL * Hai.Joint.SL / (Hai.Joint.SL + Hai.Joint.EL)
                Hai.Joint.SL = DuuLL - 2
                Hai.Joint.EL = LinL - DuuLL - 2
            End If
        End If
        ' If the gap left between the two joints is under 100, they are split again with 50 off
        ' each side. For example, LinL 6000 with SL 3000 and EL 2950 gives 2975.21 and 2924.79, a
        ' gap of 100.
        If Hai.DeLengS = 0 And Hai.Joint.SL > 0 And Hai.Joint.EL > 0 Then
            If (LinL - (Hai.Joint.SL + Hai.Joint.EL)) < 100 Then
                Dim DuuLL As Double = LinL * Hai.Joint.SL / (Hai.Joint.SL + Hai.Joint.EL)
                Hai.Joint.SL = DuuLL - 50
                Hai.Joint.EL = LinL - DuuLL - 50
            End If
        End If
        ' The cut points move onto the chosen planes, and PtS and PtE follow so that the stored
        ' line matches. The second call already uses the updated CutS.
        If CalcCrossLinePlane(CutS, CutE, LDPlane, KSHsPoint) <> -1 Then PtS = New Point3D(KSHsPoint) : CutS = New Point3D(KSHsPoint)
        If CalcCrossLinePlane(CutS, CutE, RDPlane, KSHsPoint) <> -1 Then PtE = New Point3D(KSHsPoint) : CutE = New Point3D(KSHsPoint)


        ' With DiaphragmFlag set, a plane is passed on only when its end accepted a crossing.
        ' Without the flag, no planes are passed at all.
        If BasicTool.DevelopmentFlag.DiaphragmFlag = True Then
            If Lflag = 0 Then LDPlane = Nothing
            If Rflag = 0 Then RDPlane = Nothing
            ' JntChange picks which of the two routines runs first. The other one also runs when
            ' the cut points share exactly the same X, or exactly the same Y in the second case.
            If JntChange = 0 Then
                Call ApplyJointLimits(Hai, Sta, DataSype, CutS, CutE, BodySolids, LDPlane, RDPlane)
                If CutS.x = CutE.x Then CutSolidsAtJoints(Hai, Sta, DataSype, CutS, CutE, BodySolids, LDPlane, RDPlane)
            Else
                Call CutSolidsAtJoints(Hai, Sta, DataSype, CutS, CutE, BodySolids, LDPlane, RDPlane)
                If CutS.y = CutE.y Then ApplyJointLimits(Hai, Sta, DataSype, CutS, CutE, BodySolids, LDPlane, RDPlane)
            End If
        Else
            If JntChange = 0 Then
                Call ApplyJointLimits(Hai, Sta, DataSype, CutS, CutE, BodySolids, Nothing, Nothing)
                If CutS.x = CutE.x Then CutSolidsAtJoints(Hai, Sta, DataSype, CutS, CutE, BodySolids, Nothing, Nothing)
            Else
                Call CutSolidsAtJoints(Hai, Sta, DataSype, CutS, CutE, BodySolids, Nothing, Nothing)
                If CutS.y = CutE.y Then ApplyJointLimits(Hai, Sta, DataSype, CutS, CutE, BodySolids, Nothing, Nothing)
            End If
        End If
        '３次元立体配列生成
        Call BuildJointSolids(Hai, Sta, BodySolids, JointSolidsA, JointSolidsB)

        '得られてる値を仮断面基本変数から行列への代入
        BodyPoly.Buzai1 = Sta.CShape.HH
        ' Buzai values come from Sta.CShape, which none of the left/right swaps or copies above
        ' touch.
        BodyPoly.Buzai2 = Sta.CShape.BB
        ' The stored line ends are PtS and PtE after they were moved onto the planes.
        BodyPoly.SinSx = PtS.x : BodyPoly.SinSy = PtS.y : BodyPoly.SinSz = PtS.z
        BodyPoly.SinEx = PtE.x : BodyPoly.SinEy = PtE.y : BodyPoly.SinEz = PtE.z
        ' SolidNum equals the count of real solids, and index 0 of the output is left unfilled,
        ' matching the 1-based local arrays.
        BodyPoly.SolidNum = UBound(BodySolids)
        ReDim BodyPoly.Solids(UBound(BodySolids))
        For j0 As Integer = 1 To UBound(BodySolids)
            ' Each solid is rebuilt with its counts and flags, and each point is rebuilt from its
            ' x, y and z values.
            BodyPoly.Solids(j0) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = BodySolids(j0).PointNum,
                                                                        .PointFlag = BodySolids(j0).PointFlag,
                                                                        .PointNot = BodySolids(j0).PointNot}
            ReDim BodyPoly.Solids(j0).Points(UBound(BodySolids(j0).Points))
            For i0 As Integer = 1 To UBound(BodySolids(j0).Points)
                BodyPoly.Solids(j0).Points(i0) = New Polygon3DArrayxStructure.Polygon3DPoint With {.x = BodySolids(j0).Points(i0).x,
                                                                                       .y = BodySolids(j0).Points(i0).y,
                                                                                       .z = BodySolids(j0).Points(i0).z}
            Next
        Next
        ' StaRec is set to 0 only for the joint records. BodyPoly.StaRec is not written here.
        JointPolyA.StaRec = 0

        ' Both joint records reuse the body's Buzai values and line ends, so all three records
        ' describe the same member line.
        JointPolyA.Buzai1 = BodyPoly.Buzai1
        JointPolyA.Buzai2 = BodyPoly.Buzai2
        JointPolyA.SinSx = PtS.x : JointPolyA.SinSy = PtS.y : JointPolyA.SinSz = PtS.z
        JointPolyA.SinEx = PtE.x : JointPolyA.SinEy = PtE.y : JointPolyA.SinEz = PtE.z
        JointPolyA.SolidNum = UBound(JointSolidsA)
        ReDim JointPolyA.Solids(UBound(JointSolidsA))
        For j0 As Integer = 1 To UBound(JointSolidsA)
            JointPolyA.Solids(j0) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = JointSolidsA(j0).PointNum,
                                                                        .PointFlag = JointSolidsA(j0).PointFlag,
                                                                        .PointNot = JointSolidsA(j0).PointNot}
            ReDim JointPolyA.Solids(j0).Points(UBound(JointSolidsA(j0).Points))
            For i0 As Integer = 1 To UBound(JointSolidsA(j0).Points)
                JointPolyA.Solids(j0).Points(i0) = New Polygon3DArrayxStructure.Polygon3DPoint With {.x = JointSolidsA(j0).Points(i0).x,
                                                                                       .y = JointSolidsA(j0).Points(i0).y,
                                                                                       .z = JointSolidsA(j0).Points(i0).z}
            Next
        Next

        ' JointPolyB is filled in the same way as JointPolyA, but from JointSolidsB.
        JointPolyB.StaRec = 0

        JointPolyB.Buzai1 = BodyPoly.Buzai1
        JointPolyB.Buzai2 = BodyPoly.Buzai2
        JointPolyB.SinSx = PtS.x : JointPolyB.SinSy = PtS.y : JointPolyB.SinSz = PtS.z
        JointPolyB.SinEx = PtE.x : JointPolyB.SinEy = PtE.y : JointPolyB.SinEz = PtE.z
        JointPolyB.SolidNum = UBound(JointSolidsB)
        ReDim JointPolyB.Solids(UBound(JointSolidsB))
        For j0 As Integer = 1 To UBound(JointSolidsB)
            JointPolyB.Solids(j0) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = JointSolidsB(j0).PointNum,
                                                                        .PointFlag = JointSolidsB(j0).PointFlag,
                                                                        .PointNot = JointSolidsB(j0).PointNot}
            ReDim JointPolyB.Solids(j0).Points(UBound(JointSolidsB(j0).Points))
            For i0 As Integer = 1 To UBound(JointSolidsB(j0).Points)
                JointPolyB.Solids(j0).Points(i0) = New Polygon3DArrayxStructure.Polygon3DPoint With {.x = JointSolidsB(j0).Points(i0).x,
                                                                                       .y = JointSolidsB(j0).Points(i0).y,
                                                                                       .z = JointSolidsB(j0).Points(i0).z}
            Next
        Next
' This is the early-exit target for degenerate lengths; none of the outputs have been written when
' it is reached.
BufferBan:
    End Sub

End Class
End Namespace
