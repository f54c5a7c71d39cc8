' Trims the solids of one pile polygon at the faces of members joined to its ends. It reads the
' pile's plan record, node coordinates and connection list from the shared AllData tables. After a
' gate on a connect flag and on targetIndices, the function loads the matching PPhai record into
' the shared PilePlanHatch, resets shared joint and base-plate settings, and splits the solids
' into a top group and a bottom group using pattern codes. For each end it gathers the connected
' members' box faces, picks one cutting plane, and moves the end points of that group's solid
' edges onto it. A trimmed pile is copied into the result, and the result goes to
' MergePolygonsIntoModel whenever the connect flag is set, even when nothing was cut.
Imports SCLib4
Imports GarroLor
Imports GarroLor.Poly3D, GarroLor.CoordTool, GarroLor.CalcSub, GarroLor.SetDataClass, GarroLor.JobData
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Class PolygonSplitter
        ''' <summary>
        ''' Trims the solids of the pile polygon at the planes of the members joined to its bottom and top. It
        ''' runs only when MemberFlags.ConnectFlags(14) is set; otherwise it returns Nothing and leaves polygon
        ''' alone. polygon is ByRef, so its solid points are moved in place as well as copied into the
        ''' result. Results start at index 1 and index 0 is unused, so a pile that was not cut
        ''' yields a one-element array.
        ''' </summary>
        Private Shared Function CutPolygonSolids2(ByVal polygonIndex As Integer, ByRef polygon As Polygon3DArrayxStructure, ByVal targetIndices As Integer()) As Polygon3DArrayxStructure()
        ' sip-siy, tsp-tsy, tip-tiy and wip-wiy each hold a plane's four coefficients as returned
        ' by CalcMartinNewell, and cx, dx, ex receive the X, Y and Z of a line-plane intersection.
        Dim c1 As Integer, Pass As Boolean, sip As Double, sir As Double, six As Double, siy As Double
        Dim cx As Double, dx As Double, ex As Double
        Dim wHAIt As Double
        ' oc is sized to PolygonCount at first, but only slot 1 can be filled. ic counts the
        ' filled slots and sets the size oc is cut to at LN_EXIT.
        Dim oc() As Polygon3DArrayxStructure = Nothing, ic As Integer = 0, IX2(,) As Double, IY2(,) As Double, Z22(,) As Double
        Dim tip As Double, tir As Double, tix As Double, tiy As Double
        Dim wip As Double, wir As Double, wix As Double, wiy As Double
        Dim tsp As Double, tsr As Double, tsx As Double, tsy As Double
        Dim 杭1 As String, SCN1 As KEINODExStructure, SCN2 As KEINODExStructure
        Dim jip As Integer, jir As Integer, jix As Integer, kip As Integer, kir As Integer, kix As Integer
        Dim UnderB() As Integer, UnderT() As Integer
        Dim amr1() As Double, amr2() As Double, amr3() As Double
        Dim amr5() As Double, amr6() As Double, amr7() As Double
        Dim amr81 As Double, amr82 As Double, amr83 As Double, amr84 As Double, amr85 As Double, amr86 As Double
        Dim zn As Double, zz As Double, zx As Double
        Dim rad As Double, ccx As Double, ccy As Double
        Dim SCN As Integer
        ' Pass first records whether polygonIndex appears in targetIndices. It is reset before
        ' trimming and then records whether either end was cut.
        Pass = False
        If MemberFlags.ConnectFlags(14) Then
            ReDim oc(PolygonCount)
            ' The scan starts at index 1, so targetIndices(0) is never matched. A pile whose polygonIndex is not listed
            ' in targetIndices is never cut.
            For c1 = 1 To UBound(targetIndices, 1)
                If targetIndices(c1) = polygonIndex Then Pass = True : Exit For
            Next
            If Pass Then
                ReDim IX2(0, 0), IY2(0, 0), Z22(0, 0)
                Dim hatchFound As Boolean = False
                '杭ハイレコード
                For SCN = 1 To UBound(AllData.PPhai, 1)
                    If AllData.PPhai(SCN).GID = polygon.HaiRec Then
                        PilePlanHatch = SetPPPhai(AllData.PPhai(SCN))
                        hatchFound = True
                        Exit For
                    End If
                Next
                ' SearchPolyData and RemoveSpaces run on PilePlanHatch whether or not a record was
                ' found. hatchFound is checked only on the next line but one.
                SearchPolyData(New Integer() {0, 3702}, PilePlanHatch.GID, AllData.PolygonArray) 'GID
                杭1 = RemoveSpaces(PilePlanHatch.Fugo) '0206
                ' Both end nodes must resolve to a nonzero ID. Otherwise the pile is skipped and
                ' the result holds only the unused slot 0.
                SCN1 = GetPolyNode(PilePlanHatch.BNodeID) : If Not hatchFound OrElse SCN1.ID = 0 Then GoTo LN_EXIT
                SCN2 = GetPolyNode(PilePlanHatch.TNodeID) : If SCN2.ID = 0 Then GoTo LN_EXIT
                If GetNodeCoordinates(SCN1, jip, jir, jix, "", "", "") Then
                    If GetNodeCoordinates(SCN2, kip, kir, kix, "", "", "") Then
                        ' If no station data is found at the bottom node's index jix, and both
                        ' nodes share that index above 1, the index one lower is tried once. A
                        ' second miss skips the pile. Example: jix = kix = 3 fails, so index 2 is
                        ' tried.
                        If SetPPPstaData(jix, 杭1) = 0 Then
                            If jix = kix And jix > 1 Then jix = jix - 1
                            If SetPPPstaData(jix, 杭1) = 0 Then GoTo LN_EXIT
                        End If
                        SetPolygonPoint(polygon, IX2, IY2, Z22)
                        ' TopCN marks the solids whose upper ends are cut against the UnderT
                        ' members. GCN marks those whose lower ends are cut against the UnderB
                        ' members. Both are indexed from 1 like polygon.Solids.
                        Dim TopCN(polygon.SolidNum) As Boolean, GCN(polygon.SolidNum) As Boolean
                        ' These shared joint and base-plate values are cleared for every pile that
                        ' reaches this point.
                        With ColumnCoreHatch.Joint : .Flag = 0 : .Pos = 0 : End With
                        BasePlateSettings.ANKSB = 0
                        ' SNS(0) to SNS(2) give the sizes of up to three consecutive solid groups
                        ' starting at index 1. Only the first group is marked in TopCN. Each later
                        ' nonzero group clears GCN for all earlier solids, so GCN ends up marking
                        ' only the last nonzero group. Example: SNS = {2, 3, 0} marks solids 1-2
                        ' in TopCN and solids 3-5 in GCN.
                        Dim SNS() As Integer = PolygonBuilder2.BuildPatternCodes(polygon.SolidNum)
                        Dim scr1 As Integer = 1
                        If SNS(0) > 0 Then '下端から下端がある場合
                            For SCN = scr1 To scr1 + SNS(0) - 1 : TopCN(SCN) = True : GCN(SCN) = True : Next
                            scr1 = scr1 + SNS(0)
                        End If
                        If SNS(1) > 0 Then '下端から上端の場合
                            For SCN = 1 To scr1 - 1 : GCN(SCN) = False : Next
                            For SCN = scr1 To scr1 + SNS(1) - 1 : GCN(SCN) = True : Next
                            scr1 = scr1 + SNS(1)
                        End If
                        If SNS(2) > 0 Then '上端から上端の場合
                            For SCN = 1 To scr1 - 1 : GCN(SCN) = False : Next
                            For SCN = scr1 To scr1 + SNS(2) - 1 : GCN(SCN) = True : Next
                            scr1 = scr1 + SNS(2)
                        End If
                        ' Index 0 of UnderB and UnderT is a placeholder, so UBound > 0 later means
                        ' at least one member was collected.
                        ReDim UnderB(0), UnderT(0)
                        ' Only SharID and SkobID connections are collected, and both are sorted
                        ' the same way: BUI = 1 goes into UnderT and BUI = 2 into UnderB. Other
                        ' BUI values and the KisoID and FhasID cases add nothing.
                        For c1 = 1 To UBound(polygon.Connect)
                            Select Case AllData.PolygonArray(polygon.Connect(c1).ConnectHaiRec).LineID
                                Case CadLineID.KisoID '杭-杭:継手
                                Case CadLineID.FhasID '杭-杭:仕口
                                Case CadLineID.SharID '杭-梁:仕口
                                    If polygon.Connect(c1).BUI = 1 Then '下仕口
                                        '位置に関わらずとして仮設定
                                        ReDim Preserve UnderT(UBound(UnderT, 1) + 1)
                                        UnderT(UBound(UnderT, 1)) = polygon.Connect(c1).ConnectHaiRec
                                    End If
                                    If polygon.Connect(c1).BUI = 2 Then '上仕口
                                        ReDim Preserve UnderB(UBound(UnderB, 1) + 1)
                                        UnderB(UBound(UnderB, 1)) = polygon.Connect(c1).ConnectHaiRec
                                    End If
                                Case CadLineID.SkobID '梁-杭:仕口
                                    If polygon.Connect(c1).BUI = 1 Then '下仕口
                                        '位置に関わらずとして仮設定
                                        ReDim Preserve UnderT(UBound(UnderT, 1) + 1)
                                        UnderT(UBound(UnderT, 1)) = polygon.Connect(c1).ConnectHaiRec
                                    End If
                                    If polygon.Connect(c1).BUI = 2 Then '上仕口
                                        ReDim Preserve UnderB(UBound(UnderB, 1) + 1)
                                        UnderB(UBound(UnderB, 1)) = polygon.Connect(c1).ConnectHaiRec
                                    End If
                            End Select
                        Next
                        ' Pass is reused here. From this point it tells whether either end was
                        ' trimmed, which decides whether polygon is added to the result.
                        Pass = False
                        '下端矩形継手・仕口･上端矩形継手・仕口が存在しているか？
                        If PilePlanHatch.AutoFlagB <> 0 Then
                            If UBound(UnderB, 1) > 0 Then
                                Dim Subok1 As Boolean = False
                                ' wHAIt starts at the lowest Double, so the first box face
                                ' examined always seeds the wSIP-wSIY plane, even if the pile axis
                                ' never meets it. Subok1 decides whether the kept plane is applied
                                ' at all.
                                wHAIt = Double.MinValue
                                Dim wSIP As Double = 0, wSIR As Double = 0, wSIX As Double = 0, wSIY As Double = 0
                                Dim XmnB As Double = 0, YmnB As Double = 0, ZmnB As Double = 0, XmxB As Double = 0
                                ' When Sigu.B = 1, Subok3 shifts every cut bottom point up by
                                ' PinAki.
                                Dim Subok3 As Boolean = False, wSBTM As Double = JobData.BuildSettings.Kutai.PinAki
                                If PilePlanHatch.Sigu.B = 1 Then Subok3 = True
                                For c1 = 1 To UBound(UnderB, 1)
                                    Dim KukanS1(0, 0) As Double
                                    Dim Sb1(0, 0) As Double
                                    Dim Sd1(0, 0) As Double
                                    ' A member stored in neither GGGHAI nor KOBAHAI leaves KukanS1
                                    ' at its 0-by-0 size, so the box loop below does nothing for
                                    ' it.
                                    If AllData.PolygonArray(UnderB(c1)).HaiFile = "GGGHAI" Then
                                        GetShariBoxCoordinate(AllData.GGhai, AllData.PolygonArray(UnderB(c1)), KukanS1, Sb1, Sd1)
                                    ElseIf AllData.PolygonArray(UnderB(c1)).HaiFile = "KOBAHAI" Then
                                        GetShariBoxCoordinate(AllData.KOBAhai, AllData.PolygonArray(UnderB(c1)), KukanS1, Sb1, Sd1)
                                    End If
                                    Dim WHAIt2 As Double = wHAIt
                                    ' Each row c2 of KukanS1, Sb1 and Sd1 holds the X, Y and Z of
                                    ' one box. Column 0 equal to -1 marks a cylinder given by two
                                    ' axis points and the value in Sb1 column 0, which
                                    ' SetCylinderBox turns into eight corners.
                                    For c2 = 1 To UBound(KukanS1, 1)
                                        ReDim amr1(4), amr2(4), amr3(4)
                                        ReDim amr5(4), amr6(4), amr7(4)
                                        If KukanS1(c2, 0) = -1 Then '円柱
                                            Dim ams1 As New Point3D(KukanS1(c2, 1), Sb1(c2, 1), Sd1(c2, 1))
                                            Dim ams2 As New Point3D(KukanS1(c2, 2), Sb1(c2, 2), Sd1(c2, 2))
                                            Dim amsV As Double = Sb1(c2, 0)
                                            Dim amsArray(0) As Point3D
                                            SetCylinderBox(ams1, ams2, amsV, amsArray)
                                            ' Both branches split the eight corners into two
                                            ' four-corner faces in the same order: amr5-amr7 take
                                            ' corners 1, 2, 6, 5, and amr1-amr3 take corners 4, 3,
                                            ' 7, 8.
                                            amr5(1) = amsArray(1).x : amr6(1) = amsArray(1).y : amr7(1) = amsArray(1).z
                                            amr5(2) = amsArray(2).x : amr6(2) = amsArray(2).y : amr7(2) = amsArray(2).z
                                            amr5(3) = amsArray(6).x : amr6(3) = amsArray(6).y : amr7(3) = amsArray(6).z
                                            amr5(4) = amsArray(5).x : amr6(4) = amsArray(5).y : amr7(4) = amsArray(5).z
                                            amr1(1) = amsArray(4).x : amr2(1) = amsArray(4).y : amr3(1) = amsArray(4).z
                                            amr1(2) = amsArray(3).x : amr2(2) = amsArray(3).y : amr3(2) = amsArray(3).z
                                            amr1(3) = amsArray(7).x : amr2(3) = amsArray(7).y : amr3(3) = amsArray(7).z
                                            amr1(4) = amsArray(8).x : amr2(4) = amsArray(8).y : amr3(4) = amsArray(8).z
                                        Else '直方体
                                            amr5(1) = KukanS1(c2, 1) : amr6(1) = Sb1(c2, 1) : amr7(1) = Sd1(c2, 1)
                                            amr5(2) = KukanS1(c2, 2) : amr6(2) = Sb1(c2, 2) : amr7(2) = Sd1(c2, 2)
                                            amr5(3) = KukanS1(c2, 6) : amr6(3) = Sb1(c2, 6) : amr7(3) = Sd1(c2, 6)
                                            amr5(4) = KukanS1(c2, 5) : amr6(4) = Sb1(c2, 5) : amr7(4) = Sd1(c2, 5)
                                            amr1(1) = KukanS1(c2, 4) : amr2(1) = Sb1(c2, 4) : amr3(1) = Sd1(c2, 4)
                                            amr1(2) = KukanS1(c2, 3) : amr2(2) = Sb1(c2, 3) : amr3(2) = Sd1(c2, 3)
                                            amr1(3) = KukanS1(c2, 7) : amr2(3) = Sb1(c2, 7) : amr3(3) = Sd1(c2, 7)
                                            amr1(4) = KukanS1(c2, 8) : amr2(4) = Sb1(c2, 8) : amr3(4) = Sd1(c2, 8)
                                        End If
                                        Dim WHAIBOX As New BoundingBox3D
                                        ' WHAIBOX spans only the amr1-amr3 face. amr81-amr83 and
                                        ' amr84-amr86 are the midpoints of that face's 1-2 and 3-4
                                        ' edges, used below as the ends of its center line.
                                        MinMax3D(New Point3D(amr1(1), amr2(1), amr3(1)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(2), amr2(2), amr3(2)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(3), amr2(3), amr3(3)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(4), amr2(4), amr3(4)), 0, WHAIBOX)
                                        amr81 = (amr1(1) + amr1(2)) / 2 : amr82 = (amr2(1) + amr2(2)) / 2 : amr83 = (amr3(1) + amr3(2)) / 2
                                        amr84 = (amr1(3) + amr1(4)) / 2 : amr85 = (amr2(3) + amr2(4)) / 2 : amr86 = (amr3(3) + amr3(4)) / 2
                                        ' The cutting plane comes from whichever face has the
                                        ' higher first corner. It is built from that face's first
                                        ' three corners.
                                        If amr7(1) > amr3(1) Then
                                            CalcMartinNewell(amr5(1), amr6(1), amr7(1), amr5(2), amr6(2), amr7(2), amr5(3), amr6(3), amr7(3), sip, sir, six, siy)
                                        Else
                                            CalcMartinNewell(amr1(1), amr2(1), amr3(1), amr1(2), amr2(2), amr3(2), amr1(3), amr2(3), amr3(3), sip, sir, six, siy)
                                        End If
                                        ' The mean height of the face's first edge competes with
                                        ' axis-hit heights in wHAIt, so the plane kept belongs to
                                        ' the highest of all those heights.
                                        WHAIt2 = (amr3(1) + amr3(2)) / 2
                                        If wHAIt < WHAIt2 Then
                                            wSIP = sip : wSIR = sir : wSIX = six : wSIY = siy : wHAIt = WHAIt2
                                        End If
                                        ' The XY box is widened by Tolerance on each side. The
                                        ' pile start point must fall inside it and inside the face
                                        ' outline before the axis is intersected with the plane.
                                        WHAIBOX.Xmin -= Tolerance : WHAIBOX.Ymin -= Tolerance : WHAIBOX.Xmax += Tolerance : WHAIBOX.Ymax += Tolerance
                                        If (WHAIBOX.Xmin <= polygon.SinSx And polygon.SinSx <= WHAIBOX.Xmax) AndAlso (WHAIBOX.Ymin <= polygon.SinSy And polygon.SinSy <= WHAIBOX.Ymax) Then
                                            If CalcPointIntoRegion(amr1, amr2, polygon.SinSx, polygon.SinSy, True) Then
                                                ' A return of -1 means the pile axis gives no
                                                ' intersection with the plane, and the box adds no
                                                ' hit.
                                                If CalcCrossLinePlane(polygon.SinSx, polygon.SinSy, polygon.SinSz, polygon.SinEx, polygon.SinEy, polygon.SinEz, sip, sir, six, siy, cx, dx, ex) = -1 Then
                                                Else
                                                    ' A hit counts if it lies within WDEM of either edge
                                                    ' midpoint, or inside the face outline. WDEM is
                                                    ' Tolerance unless the midpoints are closer than
                                                    ' twice Tolerance; then it drops to a quarter of
                                                    ' their distance. With a distance of 1.0 and a
                                                    ' Tolerance of 2.0, WDEM becomes 0.25.
                                                    Dim WDEM As Double = Tolerance
                                                    Dim WLNG As Double = PointPointDist(amr81, amr82, amr84, amr85)
                                                    If WLNG / 2.0 < Tolerance Then
                                                        WDEM = WLNG / 4.0
                                                    End If
                                                    If PointPointDist(amr81, amr82, cx, dx) <= WDEM OrElse PointPointDist(amr84, amr85, cx, dx) <= WDEM Then
                                                        Subok1 = True
                                                        If ex > wHAIt Then
                                                            wSIP = sip : wSIR = sir : wSIX = six : wSIY = siy : wHAIt = ex
                                                        End If
                                                    Else
                                                        If CalcPointIntoRegion(amr1, amr2, cx, dx, True) Then
                                                            Subok1 = True
                                                            If ex > wHAIt Then
                                                                wSIP = sip : wSIR = sir : wSIX = six : wSIY = siy : wHAIt = ex
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                ' Every GCN solid is cut with the single chosen plane. A two-point
                                ' solid (PointNum = -1) has its first point moved onto the plane.
                                ' Otherwise each edge from point c3 to point c3 + 4 has point c3
                                ' moved. An edge with no intersection keeps its point.
                                If Subok1 = True Then
                                    XmnB = wSIP : YmnB = wSIR : ZmnB = wSIX : XmxB = wSIY
                                    For c2 = 1 To polygon.SolidNum
                                        If GCN(c2) = False Then Continue For
                                        If polygon.Solids(c2).PointNum = -1 Then
                                            Dim SCP1 As Double = polygon.Solids(c2).Points(1).x, SCP2 As Double = polygon.Solids(c2).Points(1).y, SCP3 As Double = polygon.Solids(c2).Points(1).z
                                            Dim SCP4 As Double = polygon.Solids(c2).Points(2).x, SCP5 As Double = polygon.Solids(c2).Points(2).y, SCP6 As Double = polygon.Solids(c2).Points(2).z
                                            If CalcCrossLinePlane(SCP1, SCP2, SCP3, SCP4, SCP5, SCP6, XmnB, YmnB, ZmnB, XmxB, zn, zz, zx) = -1 Then Continue For
                                            polygon.Solids(c2).Points(1).x = zn : polygon.Solids(c2).Points(1).y = zz : polygon.Solids(c2).Points(1).z = zx
                                            If Subok3 Then polygon.Solids(c2).Points(1).z = polygon.Solids(c2).Points(1).z + wSBTM
                                        Else
                                            For c3 = 1 To 4
                                                Dim SCP1 As Double = polygon.Solids(c2).Points(c3).x, SCP2 As Double = polygon.Solids(c2).Points(c3).y, SCP3 As Double = polygon.Solids(c2).Points(c3).z
                                                Dim SCP4 As Double = polygon.Solids(c2).Points(c3 + 4).x, SCP5 As Double = polygon.Solids(c2).Points(c3 + 4).y, SCP6 As Double = polygon.Solids(c2).Points(c3 + 4).z
                                                If CalcCrossLinePlane(SCP1, SCP2, SCP3, SCP4, SCP5, SCP6, XmnB, YmnB, ZmnB, XmxB, zn, zz, zx) = -1 Then Continue For
                                                polygon.Solids(c2).Points(c3).x = zn : polygon.Solids(c2).Points(c3).y = zz : polygon.Solids(c2).Points(c3).z = zx
                                                If Subok3 Then polygon.Solids(c2).Points(c3).z = polygon.Solids(c2).Points(c3).z + wSBTM
                                            Next
                                        End If
                                    Next
                                    Pass = True
                                End If
                            End If
                        End If
                        If PilePlanHatch.AutoFlagT <> 0 Then
                            If UBound(UnderT, 1) > 0 Then
                                ' The top cut mirrors the bottom one but keeps the lowest plane.
                                ' wirmin and tip-tiy track the lowest over all members, while
                                ' wir1min and wip-wiy track it only over members whose end heights
                                ' differ by no more than Tolerance.
                                Dim Subok1 As Boolean = False
                                Dim wirmin As Double = Double.MaxValue, wir1min As Double = Double.MaxValue
                                Dim Subok3 As Boolean = False, wSBTM As Double = JobData.BuildSettings.Kutai.PinAki, Subok5 As Integer = 0, Subok6 As Integer = 0
                                Dim wir1min2 As Double, wfg1 As Boolean
                                If PilePlanHatch.Sigu.T = 1 Then Subok3 = True
                                '梁仕口の検索処理　重複杭あるなしフラグ判定１

                                For c1 = 1 To UBound(UnderT, 1)
                                    wfg1 = False
                                    Dim WKukanS1(0, 0) As Double
                                    Dim WSb1(0, 0) As Double
                                    Dim WSd1(0, 0) As Double
                                    If AllData.PolygonArray(UnderT(c1)).HaiFile = "GGGHAI" Then
                                        GetShariBoxCoordinate(AllData.GGhai, AllData.PolygonArray(UnderT(c1)), WKukanS1, WSb1, WSd1)
                                    ElseIf AllData.PolygonArray(UnderT(c1)).HaiFile = "KOBAHAI" Then
                                        GetShariBoxCoordinate(AllData.KOBAhai, AllData.PolygonArray(UnderT(c1)), WKukanS1, WSb1, WSd1)
                                    End If
                                    ' wfg1 marks a member whose start and end heights differ by
                                    ' more than Tolerance, and Subok6 counts such members.
                                    If Math.Abs((AllData.PolygonArray(UnderT(c1)).SinEz - AllData.PolygonArray(UnderT(c1)).SinSz)) > Tolerance Then wfg1 = True : Subok6 = Subok6 + 1
                                    '座標範囲ならOK。(仮で)
                                    wir1min2 = wirmin
                                    For c2 = 1 To UBound(WKukanS1, 1)
                                        ReDim amr1(4), amr2(4), amr3(4)
                                        ReDim amr5(4), amr6(4), amr7(4)
                                        If WKukanS1(c2, 0) = -1 Then '円柱
                                            Dim ams1 As New Point3D(WKukanS1(c2, 1), WSb1(c2, 1), WSd1(c2, 1))
                                            Dim ams2 As New Point3D(WKukanS1(c2, 2), WSb1(c2, 2), WSd1(c2, 2))
                                            Dim amsV As Double = WSb1(c2, 0)
                                            Dim amsArray(0) As Point3D
                                            SetCylinderBox(ams1, ams2, amsV, amsArray)
                                            ' The faces are swapped here: in both branches
                                            ' amr5-amr7 take corners 3, 4, 8, 7, and amr1-amr3
                                            ' take corners 1, 2, 6, 5.
                                            amr5(1) = amsArray(3).x : amr6(1) = amsArray(3).y : amr7(1) = amsArray(3).z
                                            amr5(2) = amsArray(4).x : amr6(2) = amsArray(4).y : amr7(2) = amsArray(4).z
                                            amr5(3) = amsArray(8).x : amr6(3) = amsArray(8).y : amr7(3) = amsArray(8).z
                                            amr5(4) = amsArray(7).x : amr6(4) = amsArray(7).y : amr7(4) = amsArray(7).z
                                            amr1(1) = amsArray(1).x : amr2(1) = amsArray(1).y : amr3(1) = amsArray(1).z
                                            amr1(2) = amsArray(2).x : amr2(2) = amsArray(2).y : amr3(2) = amsArray(2).z
                                            amr1(3) = amsArray(6).x : amr2(3) = amsArray(6).y : amr3(3) = amsArray(6).z
                                            amr1(4) = amsArray(5).x : amr2(4) = amsArray(5).y : amr3(4) = amsArray(5).z
                                        Else '直方体
                                            amr5(1) = WKukanS1(c2, 3) : amr6(1) = WSb1(c2, 3) : amr7(1) = WSd1(c2, 3)
                                            amr5(2) = WKukanS1(c2, 4) : amr6(2) = WSb1(c2, 4) : amr7(2) = WSd1(c2, 4)
                                            amr5(3) = WKukanS1(c2, 8) : amr6(3) = WSb1(c2, 8) : amr7(3) = WSd1(c2, 8)
                                            amr5(4) = WKukanS1(c2, 7) : amr6(4) = WSb1(c2, 7) : amr7(4) = WSd1(c2, 7)
                                            amr1(1) = WKukanS1(c2, 1) : amr2(1) = WSb1(c2, 1) : amr3(1) = WSd1(c2, 1)
                                            amr1(2) = WKukanS1(c2, 2) : amr2(2) = WSb1(c2, 2) : amr3(2) = WSd1(c2, 2)
                                            amr1(3) = WKukanS1(c2, 6) : amr2(3) = WSb1(c2, 6) : amr3(3) = WSd1(c2, 6)
                                            amr1(4) = WKukanS1(c2, 5) : amr2(4) = WSb1(c2, 5) : amr3(4) = WSd1(c2, 5)
                                        End If
                                        Dim WHAIBOX As New BoundingBox3D
                                        MinMax3D(New Point3D(amr1(1), amr2(1), amr3(1)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(2), amr2(2), amr3(2)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(3), amr2(3), amr3(3)), 0, WHAIBOX)
                                        MinMax3D(New Point3D(amr1(4), amr2(4), amr3(4)), 0, WHAIBOX)
                                        amr81 = (amr1(1) + amr1(2)) / 2 : amr82 = (amr2(1) + amr2(2)) / 2 : amr83 = (amr3(1) + amr3(2)) / 2
                                        amr84 = (amr1(3) + amr1(4)) / 2 : amr85 = (amr2(3) + amr2(4)) / 2 : amr86 = (amr3(3) + amr3(4)) / 2
                                        ' For the top cut the plane comes from the face with the
                                        ' lower first corner.
                                        If amr7(1) < amr3(1) Then
                                            CalcMartinNewell(amr5(1), amr6(1), amr7(1), amr5(2), amr6(2), amr7(2), amr5(3), amr6(3), amr7(3), tsp, tsr, tsx, tsy)
                                        Else
                                            CalcMartinNewell(amr1(1), amr2(1), amr3(1), amr1(2), amr2(2), amr3(2), amr1(3), amr2(3), amr3(3), tsp, tsr, tsx, tsy)
                                        End If
                                        wir1min2 = (amr3(1) + amr3(2)) / 2

                                        ' Both minima start at Double.MaxValue, so the first face
                                        ' seen always seeds them. Subok5 records which member gave
                                        ' the minimum among members with wfg1 False.
                                        If wirmin > wir1min2 Then wirmin = wir1min2 : tip = tsp : tir = tsr : tix = tsx : tiy = tsy
                                        '重複杭がない場合

                                        If wfg1 = False Then
                                            If wir1min > wir1min2 Then wir1min = wir1min2 : wip = tsp : wir = tsr : wix = tsx : wiy = tsy : Subok5 = UnderT(c1)
                                        End If

                                        WHAIBOX.Xmin -= Tolerance : WHAIBOX.Ymin -= Tolerance : WHAIBOX.Xmax += Tolerance : WHAIBOX.Ymax += Tolerance
                                        ' Here only the pile end point is tested against the
                                        ' widened box. No outline check is made before the
                                        ' intersection.
                                        If (WHAIBOX.Xmin <= polygon.SinEx And polygon.SinEx <= WHAIBOX.Xmax) AndAlso (WHAIBOX.Ymin <= polygon.SinEy And polygon.SinEy <= WHAIBOX.Ymax) Then
                                            If CalcCrossLinePlane(polygon.SinSx, polygon.SinSy, polygon.SinSz, polygon.SinEx, polygon.SinEy, polygon.SinEz, tsp, tsr, tsx, tsy, cx, dx, ex) = -1 Then
                                            Else
                                                Dim WDEM As Double = Tolerance
                                                Dim WLNG As Double = PointPointDist(amr81, amr82, amr84, amr85)
                                                If WLNG / 2.0 < Tolerance Then
                                                    WDEM = WLNG / 4.0
                                                End If
                                                ' This uses the same WDEM hit test as the bottom
                                                ' cut. A hit can lower both minima, but the
                                                ' level-member minimum only when wfg1 is False.
                                                If PointPointDist(amr81, amr82, cx, dx) <= WDEM OrElse PointPointDist(amr84, amr85, cx, dx) <= WDEM Then
                                                    Subok1 = True
                                                    If wirmin > ex Then tip = tsp : tir = tsr : tix = tsx : tiy = tsy : wirmin = ex

                                                    '重複杭がない場合
                                                    If wfg1 = False Then
                                                        If wir1min > ex Then wip = tsp : wir = tsr : wix = tsx : wiy = tsy : wir1min = ex : Subok5 = UnderT(c1)
                                                    End If

                                                Else
                                                    If CalcPointIntoRegion(amr1, amr2, cx, dx, True) Then
                                                        Subok1 = True
                                                        If wirmin > ex Then
                                                            tip = tsp : tir = tsr : tix = tsx : tiy = tsy : wirmin = ex
                                                        End If
                                                        '重複杭がない場合
                                                        If wfg1 = False Then
                                                            If wir1min > ex Then
                                                                wip = tsp : wir = tsr : wix = tsx : wiy = tsy : wir1min = ex : Subok5 = UnderT(c1)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Next

                                If Subok1 = True Then
                                    Dim wbsx As Double, wbex As Double, wbsy As Double, wbey As Double
                                    ' The level-member plane is used only when some but not all
                                    ' collected members are sloped and a level member was
                                    ' recorded. Example: with two UnderT members of which one is
                                    ' sloped, Subok6 = 1 < 2, so the level member's plane is used
                                    ' even if the sloped one's is lower.
                                    If Subok6 > 0 And Subok6 < UBound(UnderT, 1) And Subok5 > 0 And wir1min < Double.MaxValue Then
                                        wbsx = wip : wbex = wir : wbsy = wix : wbey = wiy
                                    Else
                                        wbsx = tip : wbex = tir : wbsy = tix : wbey = tiy
                                    End If

                                    ' Each TopCN solid is cut at its upper ends. This moves the
                                    ' second point of a two-point solid, or points 5 to 8 along
                                    ' the edges from points 1 to 4. Each moved point is lowered by
                                    ' PinAki when Sigu.T = 1.
                                    For c2 = 1 To polygon.SolidNum
                                        If TopCN(c2) = False Then Continue For
                                        If polygon.Solids(c2).PointNum = -1 Then
                                            Dim SCP1 As Double = polygon.Solids(c2).Points(1).x, SCP2 As Double = polygon.Solids(c2).Points(1).y, SCP3 As Double = polygon.Solids(c2).Points(1).z
                                            Dim SCP4 As Double = polygon.Solids(c2).Points(2).x, SCP5 As Double = polygon.Solids(c2).Points(2).y, SCP6 As Double = polygon.Solids(c2).Points(2).z
                                            If CalcCrossLinePlane(SCP1, SCP2, SCP3, SCP4, SCP5, SCP6, wbsx, wbex, wbsy, wbey, ccx, ccy, rad) = -1 Then Continue For
                                            polygon.Solids(c2).Points(2).x = ccx : polygon.Solids(c2).Points(2).y = ccy : polygon.Solids(c2).Points(2).z = rad : If Subok3 Then polygon.Solids(c2).Points(2).z = polygon.Solids(c2).Points(2).z - wSBTM
                                        Else
                                            For c3 = 5 To 8
                                                Dim SCP1 As Double = polygon.Solids(c2).Points(c3 - 4).x, SCP2 As Double = polygon.Solids(c2).Points(c3 - 4).y, SCP3 As Double = polygon.Solids(c2).Points(c3 - 4).z
                                                Dim SCP4 As Double = polygon.Solids(c2).Points(c3).x, SCP5 As Double = polygon.Solids(c2).Points(c3).y, SCP6 As Double = polygon.Solids(c2).Points(c3).z
                                                If CalcCrossLinePlane(SCP1, SCP2, SCP3, SCP4, SCP5, SCP6, wbsx, wbex, wbsy, wbey, ccx, ccy, rad) = -1 Then Continue For
                                                polygon.Solids(c2).Points(c3).x = ccx : polygon.Solids(c2).Points(c3).y = ccy : polygon.Solids(c2).Points(c3).z = rad : If Subok3 Then polygon.Solids(c2).Points(c3).z = polygon.Solids(c2).Points(c3).z - wSBTM
                                            Next
                                        End If
                                    Next
                                    Pass = True
                                End If
                            End If
                        End If
                        ' polygon was already changed in place. It is copied into slot 1 only when
                        ' an end was cut.
                        If Pass Then
                            ic = ic + 1 : oc(ic) = SetPolygonData(polygon)
                        End If
                    End If
                End If
            End If
' Every exit lands here. oc shrinks to ic + 1 elements, so a skipped or uncut pile gives an array
' holding only slot 0, and the merge still runs.
LN_EXIT:
            ReDim Preserve oc(ic)
            Call MergePolygonsIntoModel(oc)
        End If
        ' oc is still Nothing here when ConnectFlags(14) is clear.
        Return oc
    End Function

End Class
End Namespace
