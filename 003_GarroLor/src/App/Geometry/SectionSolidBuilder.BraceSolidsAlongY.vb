' Builds the 3D solids of one brace member between two points and appends them to a shared solid
' array. The member is split into a centre piece and, when LeftLengthS or RightLengthS is
' positive, a left and a right end piece. A frame from CalcSub.ComputeAlignedFrame is used to
' offset both end points, and each piece's section kind string then picks one of the class's
' builder methods, each of which grows sp3ds. After an end piece is built, its solids are reshaped
' against the centre piece's solids so that the two pieces meet, and pin offsets are then applied
' to the end piece. The centre piece is always processed first, because that later step reads the
' centre's solids starting at the fixed index 1.
#Region "Imports"

Imports GarroLor
Imports GarroLor.FileFormat.GirderGroupSettings
Imports GarroLor.BasicTool

Imports GarroLor.FileFormat.Polygon3DArrayxStructure
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports System.Math

#End Region

Namespace App.Geometry
    Partial Friend Class SectionSolidBuilder


#Region "ＣｋbrAll CreatePolygon3DCkbr_C ３Ｄ入力用"
        ''' <summary>
        ''' sp3ds is both input and output. New solids are appended, and the index of the next solid
        ''' is taken as UBound(sp3ds) + 1. Because the centre's solids are later read from index 1,
        ''' sp3ds is expected to hold no solids beyond index 0 on entry. The two points are passed
        ''' ByVal but are overwritten in place further down.
        ''' </summary>
        Private Shared Sub BuildSolids(ByVal inputPoint1 As CoordTool.Point3D, ByVal inputPoint2 As CoordTool.Point3D, ByRef sp3ds() As Polygon3DSolid)

            '２Ｄ部材座標算出(CkbrAll CreatePolygon3DCkbr_2 コピー）

            Dim strC As String
            Dim n_max As Integer
            Dim n_start1 As Integer
            Dim n_start2 As Integer
            Dim aX1 As Double, aY1 As Double, aZ1 As Double, aX2 As Double, aY2 As Double, aZ2 As Double
            Dim p1 As CoordTool.Point3D, p2 As CoordTool.Point3D
            Dim n_Ts As Integer
            Dim n_Tt As Integer, n_Tb As Integer
            Dim n1 As Integer
            Dim n As Integer
            Dim nNext As Integer
            Dim nBefore As Integer
            Dim nLRBefore As Integer

            n_start1 = 0
            n_start2 = 0
            n_max = 0
            nNext = 0
            nBefore = 0
            nLRBefore = 0
            Dim aL As Double

            ' n1 is passed unchanged as the same argument to every builder call below.
            n1 = 1


            ' When both points share the same y, no branch runs and sp3ds is returned exactly as
            ' it came in.
            If inputPoint1.y <> inputPoint2.y Then

                Dim v3d As New Vector3D
                Dim v3dNor As New Vector3D
                Dim v3dHei As New Vector3D
                ' The frame vectors are filled by this call and are then shared, read-only, by
                ' every builder call and by the point transforms that follow.
                CalcSub.ComputeAlignedFrame(inputPoint1, inputPoint2, v3d, v3dNor, v3dHei)

                ' Each point is shifted in the member frame by CenterBracing.e2 along v3d and by
                ' minus half of CShape.HH along v3dHei, and the result is written back into the
                ' same point. For example, HH = 300 gives a shift of -150.
                CalcSub.TransformPointReversed(inputPoint1.x, inputPoint1.y, inputPoint1.z, FileFormat.GirderGroupSettings.CenterBracing.e2, -FileFormat.GirderGroupSettings.CShape.HH / 2.0R, v3d.x, v3d.y, v3d.z, v3dHei.x, v3dHei.y, v3dHei.z, inputPoint1.x, inputPoint1.y, inputPoint1.z)
                CalcSub.TransformPointReversed(inputPoint2.x, inputPoint2.y, inputPoint2.z, FileFormat.GirderGroupSettings.CenterBracing.e2, -FileFormat.GirderGroupSettings.CShape.HH / 2.0R, v3d.x, v3d.y, v3d.z, v3dHei.x, v3dHei.y, v3dHei.z, inputPoint2.x, inputPoint2.y, inputPoint2.z)


                ' na lists, in build order, which pieces exist: 1 for the centre, 2 for the left
                ' end and 3 for the right end. Index 0 is never used, and n_max is the count of
                ' pieces that were filled in.
                Dim na(3) As Integer

                n_max = 1
                na(n_max) = 1

                n_start1 = 0
                n_start2 = 0

                ' n_start1 and n_start2 stay 0 unless their end piece exists. Since na never holds
                ' 0, the pin-offset tests further down can only match an end piece that was really
                ' added.
                If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                    n_max = n_max + 1
                    na(n_max) = 2
                    n_start1 = 2
                End If
                If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                    n_max = n_max + 1
                    na(n_max) = 3
                    n_start2 = 3
                End If

                nNext = 0
                nBefore = 0
                nLRBefore = 0

                ' The transformed end points are kept in these six scalars so that p1 and p2 can
                ' be reset from them after each piece is processed.
                aX1 = inputPoint1.x
                aY1 = inputPoint1.y
                aZ1 = inputPoint1.z
                aX2 = inputPoint2.x
                aY2 = inputPoint2.y
                aZ2 = inputPoint2.z

                p1 = New CoordTool.Point3D(aX1, aY1, aZ1)
                p2 = New CoordTool.Point3D(aX2, aY2, aZ2)

                ' With both end lengths positive, na = {1, 2, 3}. The centre is built on shortened
                ' points, then the left piece and then the right piece are built on the full
                ' points.
                For n = 1 To n_max
                    '中心部材の座標を求める
                    strC = ""
                    Dim nLRNext As Integer = 0

                    ' nLRNext tells each builder which piece it is making: 1 for left, 2 for
                    ' right, 3 for a centre with no end pieces, and 0 for a centre that has end
                    ' pieces.
                    Select Case na(n)

                        Case 1
                            strC = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)

                            If n_max = 1 Then
                                nLRNext = 3
                            Else
                                nLRNext = 0
                            End If

                            ' A centre whose kind is "DM" is built with the left piece's section.
                            ' Its solids are then flagged in the last loop of this method.
                            If strC = "DM" Then
                                strC = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                            End If

                            'CALC左軸：下方向に材端位置をずらす 2006/01/30
                            If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                                aL = FileFormat.GirderGroupSettings.LeftLengthS
                                ' CalcMove3D is given the first end point, the segment from that
                                ' point to the second end point, and the distance LeftLengthS. The
                                ' result goes into p1, so the centre starts where the left piece
                                ' will end.
                                CoordTool.CalcMove3D(aX1, aY1, aZ1, aX1, aY1, aZ1, aX2, aY2, aZ2, aL, p1.x, p1.y, p1.z)
                            End If

                            If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                                aL = FileFormat.GirderGroupSettings.RightLengthS
                                ' This is the mirror of the left case. p2 is moved from the second
                                ' end point toward the first by RightLengthS. With a member 5000
                                ' long and both lengths at 500, the centre spans the middle 4000.
                                CoordTool.CalcMove3D(aX2, aY2, aZ2, aX2, aY2, aZ2, aX1, aY1, aZ1, aL, p2.x, p2.y, p2.z)
                            End If


                        Case 2
                            strC = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                            ' nBefore and nLRBefore are the index that the end piece's first
                            ' solid will take, one past the solids built so far.
                            nBefore = UBound(sp3ds) + 1
                            nLRNext = 1

                        Case 3
                            strC = SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RShape.KEI)
                            nLRBefore = UBound(sp3ds) + 1
                            nLRNext = 2
                    End Select

                    ' An unrecognised kind adds no solids, but the adjustment block below still
                    ' runs for an end piece and will read sp3ds at nBefore or nLRBefore.
                    Select Case strC

                        Case "H", "HY", "SH", "BH"
#Region "Ｈ形鋼"

                            BuildSectionSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "CT"
#Region "中空鋼管"

                            BuildShapeSolids2(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "C"
#Region "Ｃ型鋼"

                            ' The development flag changes both the builder and the number of
                            ' solids made for "C". The solid count set further down (3 or 5) must
                            ' stay in step with this choice.
                            If DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                BuildMirroredSectionSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)
                            Else
                                BuildSectionSolids3(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)
                            End If


#End Region

                        Case "2C"
#Region "２Ｃ形鋼"

                            ' For "2C" the flag likewise selects the builder, and the later solid
                            ' count is 6 or 10 to match.
                            If DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                BuildSectionSolids2(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)
                            Else
                                BuildSectionSolids4(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)
                            End If


#End Region

                        Case "M"
#Region "Ｈ型鋼"

                            BuildMirroredSectionSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "2M"
#Region "２Ｈ型鋼"

                            BuildSectionSolids2(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "L"
#Region "Ｌ型鋼"

                            BuildHalfWidthSectionSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "2L"
#Region "２Ｌ形鋼"

                            BuildFullWidthSectionSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "B"
#Region "平鋼"

                            BuildShapeSolids(p1, p2, v3d, v3dNor, v3dHei, n1, na(n), nLRNext, sp3ds)

#End Region

                        Case "P"
#Region "Ｐ形鋼"
                            ' Unlike the other kinds, this builder takes no frame vectors and no
                            ' nLRNext.
                            AppendEdgeSolids(p1, p2, n1, na(n), sp3ds)
#End Region
                    End Select

                    '復元
                    p1 = New CoordTool.Point3D(aX1, aY1, aZ1)
                    p2 = New CoordTool.Point3D(aX2, aY2, aZ2)

                    '左軸
                    n_Ts = 1
                    Select Case na(n)
                        Case 2
                            n_Tt = 1
                            n_Tb = nBefore

                        Case 3
                            n_Tt = 2
                            n_Tb = nLRBefore

                        Case Else
                            n_Tt = 0
                            n_Ts = 0
                            n_Tb = 0
                    End Select

                    If n_Tt > 0 Then
                        'もう一方のブレースと比較し、小さいほうの幅と同じにする
                        Dim d0(0, 0) As Double
                        Dim d1(0, 0) As Double
                        Dim d2(0, 0) As Double
                        Dim n10 As Integer = 0

                        ' n10 is the number of consecutive solids that are paired, centre solid
                        ' n_Ts + i against end solid n_Tb + i. It is chosen from the end piece's
                        ' kind, and the BuildNodeGrids range n_Ts to n_Ts + n10 - 1 covers the
                        ' same solids.
                        Select Case strC

                            Case "B", "2L"
                                BuildNodeGrids(n_Ts, n_Ts + 3, sp3ds, d0, d1, d2, strC)
                                n10 = 4
                            Case "CT", "L", "P"
                                BuildNodeGrids(n_Ts, n_Ts + 1, sp3ds, d0, d1, d2, strC)
                                n10 = 2
                            Case "C"
                                If DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                    BuildNodeGrids(n_Ts, n_Ts + 2, sp3ds, d0, d1, d2, strC)
                                    n10 = 3
                                Else
                                    BuildNodeGrids(n_Ts, n_Ts + 4, sp3ds, d0, d1, d2, strC)
                                    n10 = 5
                                End If
                            Case "2C"
                                If DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                    BuildNodeGrids(n_Ts, n_Ts + 5, sp3ds, d0, d1, d2, strC)
                                    n10 = 6
                                Else
                                    BuildNodeGrids(n_Ts, n_Ts + 9, sp3ds, d0, d1, d2, strC)
                                    n10 = 10
                                End If

                            Case "2M"
                                BuildNodeGrids(n_Ts, n_Ts + 5, sp3ds, d0, d1, d2, strC)
                                n10 = 6
                            Case Else
                                BuildNodeGrids(n_Ts, n_Ts + 2, sp3ds, d0, d1, d2, strC)
                                n10 = 3
                        End Select

                        Dim nHabaKozaiH1 As Double
                        Dim nHabaKozaiH2 As Double
                        Dim nHabaKozaiGap As Double

                        ' Each height is the z distance between points 3 and 1 of the first solid
                        ' in its run. For example, a centre height of 100 and an end height of 150
                        ' give nHabaKozaiGap = 50, and the gap is negative when the end piece is
                        ' the lower one.
                        nHabaKozaiH1 = Abs(sp3ds(n_Ts).Points(3).z - sp3ds(n_Ts).Points(1).z)
                        nHabaKozaiH2 = Abs(sp3ds(n_Tb).Points(3).z - sp3ds(n_Tb).Points(1).z)
                        nHabaKozaiGap = nHabaKozaiH2 - nHabaKozaiH1

                        Dim i3 As Integer
                        ' Points 1 to 4 and points 5 to 8 of a solid are used as its two end
                        ' faces. The left piece has its points 5 to 8 changed, and the right piece
                        ' has its points 1 to 4 changed.
                        For i3 = 0 To n10 - 1
                            Dim n30 As Integer = n_Ts + i3
                            Dim n40 As Integer = n_Tb + i3
                            '上に繰り上げる 2006/02/03
                            If n_Tt = 1 Then
                                ' For TypeS "D", the far face is not joined to the centre. Instead
                                ' each point 5 to 8 is put at distance LeftLengthS from the
                                ' matching point 1 to 4, along the edge between them.
                                If GirderGroupSettings.TypeS = "D" Then
                                    For nNo = 5 To 8
                                        Dim s1X As Double = sp3ds(n40).Points(nNo - 4).x
                                        Dim s1Y As Double = sp3ds(n40).Points(nNo - 4).y
                                        Dim s1Z As Double = sp3ds(n40).Points(nNo - 4).z
                                        Dim e1X As Double = sp3ds(n40).Points(nNo).x
                                        Dim e1Y As Double = sp3ds(n40).Points(nNo).y
                                        Dim e1Z As Double = sp3ds(n40).Points(nNo).z

                                        Dim rCalcL1X As Double
                                        Dim rCalcL1Y As Double
                                        Dim rCalcL1Z As Double
                                        '寸法変更
                                        aL = FileFormat.GirderGroupSettings.LeftLengthS
                                        CoordTool.CalcMove3D(s1X, s1Y, s1Z, s1X, s1Y, s1Z, e1X, e1Y, e1Z, aL, rCalcL1X, rCalcL1Y, rCalcL1Z)

                                        '復元
                                        sp3ds(n40).Points(nNo).x = rCalcL1X
                                        sp3ds(n40).Points(nNo).y = rCalcL1Y
                                        sp3ds(n40).Points(nNo).z = rCalcL1Z
                                    Next nNo
                                Else

                                    Dim pointNo As Integer

                                    ' A two-solid section makes only point 2 of each end solid
                                    ' equal to point 1 of the paired centre solid. The other
                                    ' sections copy the centre solid's whole first face, points 1
                                    ' to 4, onto points 5 to 8, so the left piece closes exactly
                                    ' on the centre's start face.
                                    If n10 = 2 Then
                                        pointNo = 2
                                        sp3ds(n40).Points(pointNo).x = sp3ds(n30).Points(pointNo - 1).x
                                        sp3ds(n40).Points(pointNo).y = sp3ds(n30).Points(pointNo - 1).y
                                        sp3ds(n40).Points(pointNo).z = sp3ds(n30).Points(pointNo - 1).z
                                    Else

                                        For pointNo = 5 To 8
                                            sp3ds(n40).Points(pointNo).x = sp3ds(n30).Points(pointNo - 4).x
                                            sp3ds(n40).Points(pointNo).y = sp3ds(n30).Points(pointNo - 4).y
                                            sp3ds(n40).Points(pointNo).z = sp3ds(n30).Points(pointNo - 4).z
                                        Next pointNo
                                    End If

                                    ' These adjustments apply only to three-solid sections. Solids
                                    ' 0 and 1 have their far face stretched to the end piece's
                                    ' height nHabaKozaiH2, each from a fixed pair of points. Solid
                                    ' 2 has all four far-face points pulled inward by
                                    ' nHabaKozaiGap.
                                    If n10 = 3 Then
                                        Select Case i3
                                            Case 0
                                                ' Point 7 is placed at distance nHabaKozaiH2 from
                                                ' point 6, in the direction of point 7. Point 8 is
                                                ' then placed the same way from point 5.
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, nHabaKozaiH2, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, nHabaKozaiH2, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z)
                                            Case 1
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, nHabaKozaiH2, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, nHabaKozaiH2, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z)
                                            Case 2
                                                ' The four moves run in order, and each one reads
                                                ' the points as already changed by the moves before
                                                ' it. Point 8, for example, moves toward the new
                                                ' point 5. Reordering these calls changes the
                                                ' result.
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, nHabaKozaiGap, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, nHabaKozaiGap, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z, sp3ds(n40).Points(6).x, sp3ds(n40).Points(6).y, sp3ds(n40).Points(6).z, nHabaKozaiGap, sp3ds(n40).Points(7).x, sp3ds(n40).Points(7).y, sp3ds(n40).Points(7).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z, sp3ds(n40).Points(5).x, sp3ds(n40).Points(5).y, sp3ds(n40).Points(5).z, nHabaKozaiGap, sp3ds(n40).Points(8).x, sp3ds(n40).Points(8).y, sp3ds(n40).Points(8).z)
                                        End Select
                                    End If
                                End If
                            End If
                            ''下に繰り上げる
                            If n_Tt = 2 Then
                                ' This is the right-side counterpart. For TypeS "D", each point 1
                                ' to 4 is put at RightLengthS from the matching point 5 to 8,
                                ' along the edge toward the old point.
                                If GirderGroupSettings.TypeS = "D" Then
                                    For nNo = 1 To 4
                                        Dim s1X As Double = sp3ds(n40).Points(nNo + 4).x
                                        Dim s1Y As Double = sp3ds(n40).Points(nNo + 4).y
                                        Dim s1Z As Double = sp3ds(n40).Points(nNo + 4).z
                                        Dim e1X As Double = sp3ds(n40).Points(nNo).x
                                        Dim e1Y As Double = sp3ds(n40).Points(nNo).y
                                        Dim e1Z As Double = sp3ds(n40).Points(nNo).z

                                        Dim rCalcR1X As Double
                                        Dim rCalcR1Y As Double
                                        Dim rCalcR1Z As Double
                                        '寸法変更
                                        aL = FileFormat.GirderGroupSettings.RightLengthS

                                        '新規：2006/01/27
                                        CoordTool.CalcMove3D(s1X, s1Y, s1Z, s1X, s1Y, s1Z, e1X, e1Y, e1Z, aL, rCalcR1X, rCalcR1Y, rCalcR1Z)

                                        '復元
                                        sp3ds(n40).Points(nNo).x = rCalcR1X
                                        sp3ds(n40).Points(nNo).y = rCalcR1Y
                                        sp3ds(n40).Points(nNo).z = rCalcR1Z

                                    Next nNo

                                Else
                                    Dim pointNo As Integer

                                    ' The right piece is joined to the centre's far face. Points 5
                                    ' to 8 of the centre solid are copied onto points 1 to 4 of
                                    ' the end solid, or only point 2 onto point 1 for a two-solid
                                    ' section.
                                    If n10 = 2 Then
                                        pointNo = 1
                                        sp3ds(n40).Points(pointNo).x = sp3ds(n30).Points(pointNo + 1).x
                                        sp3ds(n40).Points(pointNo).y = sp3ds(n30).Points(pointNo + 1).y
                                        sp3ds(n40).Points(pointNo).z = sp3ds(n30).Points(pointNo + 1).z
                                    Else
                                        For pointNo = 1 To 4
                                            sp3ds(n40).Points(pointNo).x = sp3ds(n30).Points(pointNo + 4).x
                                            sp3ds(n40).Points(pointNo).y = sp3ds(n30).Points(pointNo + 4).y
                                            sp3ds(n40).Points(pointNo).z = sp3ds(n30).Points(pointNo + 4).z
                                        Next pointNo
                                    End If

                                    ' This mirrors the left-side height fix on points 1 to 4.
                                    ' Solids 0 and 1 are stretched to nHabaKozaiH2, and solid 2 is
                                    ' pulled in by nHabaKozaiGap, again in sequential order.
                                    If n10 = 3 Then
                                        Select Case i3
                                            Case 0
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, nHabaKozaiH2, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, nHabaKozaiH2, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z)
                                            Case 1
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, nHabaKozaiH2, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, nHabaKozaiH2, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z)
                                            Case 2
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, nHabaKozaiGap, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, nHabaKozaiGap, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z, sp3ds(n40).Points(2).x, sp3ds(n40).Points(2).y, sp3ds(n40).Points(2).z, nHabaKozaiGap, sp3ds(n40).Points(3).x, sp3ds(n40).Points(3).y, sp3ds(n40).Points(3).z)
                                                CoordTool.CalcMove3D(sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z, sp3ds(n40).Points(1).x, sp3ds(n40).Points(1).y, sp3ds(n40).Points(1).z, nHabaKozaiGap, sp3ds(n40).Points(4).x, sp3ds(n40).Points(4).y, sp3ds(n40).Points(4).z)

                                        End Select
                                    End If
                                End If
                            End If
                        Next i3

                        ' The grids filled by BuildNodeGrids are not read in this block and are
                        ' released before the next piece.
                        d0 = Nothing
                        d1 = Nothing
                        d2 = Nothing

                        ' The range from n_Tb to the current UBound covers only the solids of the
                        ' end piece just built, because the right piece has not been appended yet
                        ' when the left one is processed.
                        If na(n) = n_start1 Then
                            ApplyPinOffsets(1, n_Tb, UBound(sp3ds), sp3ds, 2)
                        End If

                        If na(n) = n_start2 Then
                            ApplyPinOffsets(2, n_Tb, UBound(sp3ds), sp3ds, 4)
                        End If

                    End If
                Next n

                ' This runs after all pieces are built. Only the centre is checked, and it is
                ' always at n = 1.
                For n = 1 To n_max
                    If na(n) = 1 Then
                        If SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI) = "DM" Then
                            Dim n_s1 As Integer
                            Dim n_s2 As Integer
                            ' For n = 1 the range is solids 1 to 3, which are the centre's first
                            ' three solids when sp3ds started empty above index 0. Any further
                            ' centre solids are not flagged.
                            n_s1 = n * 3 - 2
                            n_s2 = n * 3
                            Dim i2 As Integer
                            For i2 = n_s1 To n_s2
                                sp3ds(i2).PointNot = True
                            Next i2
                        End If
                    End If
                Next n

            End If

        End Sub
#End Region


    End Class
End Namespace
