' Finds every other member in the shared Poly3D model that touches one framing member (column) at
' its start or its end, using plan outlines and heights. The tests used depend on each member's
' line type. GetConnections walks Poly3D.AllData.PolygonArray once and keeps candidates per line
' type: the lowest overlapping KisoID and FhasID member, the last stud and small-wall hit, and
' lists of horizontal members at each end. It then packs them into Polygon3DConnect records,
' tagged 2 for the start side and 1 for the end side. IsPlaneHit handles the case of a horizontal
' member whose outline overlaps but which is not level: it intersects the column's axis with the
' member's box faces. All five FileFormat settings must be set for any search to run; they are
' read into structures at entry and rebuilt from them before a normal return.
Imports System.Math

Namespace GarroLor
Partial Public Class CalcSub
#Region "パス上に隣接する形鋼を探す"
    ''' <summary>
    ''' Poly3D.AllData.PolygonArray(selfIndex)の形鋼に隣接する形鋼を求める
    ''' </summary>
    ''' <param name="selfIndex">隣接する形鋼を探す形鋼リスト番号</param>
    ''' <param name="column">形鋼データ</param>
    ''' <param name="columnHais">断面算定用データ</param>
    Friend Shared Function GetConnections(ByVal selfIndex As Integer, ByVal column As FileFormat.Polygon3DArrayxStructure, ByVal columnHais As FileFormat.CCCHAIxStructure()) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
        ' Result array. Slot 0 is never filled, so links occupy 1..UBound, and an array with
        ' UBound 0 means no connection was found. The early return below hands back the same
        ' one-slot shape.
        Dim LinkNo(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        Dim SinKU1, SinKU2, SinKV1, SinKV2, SinKW1, SinKW2 As Double
        Dim Alo1(0), Alo2(0), Ato1(0), Ato2(0) As Double
        Dim BXX1(0), BXY1(0), BZZ1(0) As Double

        ' A missing settings object ends the search with the empty result before the settings are
        ' captured, so the write-back at the end is skipped as well.
        If FileFormat.ColumnCoreSettings Is Nothing Or FileFormat.ColumnCoreHatch Is Nothing Or FileFormat.ColumnCoreHatch Is Nothing Or FileFormat.ColumnJointJ Is Nothing Or FileFormat.BasePlateSettings Is Nothing Or FileFormat.ColumnBasePlateSettings Is Nothing Then Return LinkNo

        '構造体設定
        Dim STACCC As FileFormat.CCCSTAxStructure = SetDataClass.SetCCCsta(FileFormat.ColumnCoreSettings)
        Dim CCCHAI As FileFormat.CCCHAIxStructure = SetDataClass.SetCCChai(FileFormat.ColumnCoreHatch)
        Dim STACJJ As FileFormat.CJJSTAxStructure = SetDataClass.SetCJJsta(FileFormat.ColumnJointJ)
        Dim STABPL As FileFormat.BPLSTAxStructure = SetDataClass.SetBPLsta(FileFormat.BasePlateSettings)
        Dim STACBP As FileFormat.CBPSTAxStructure = SetDataClass.SetCBPsta(FileFormat.ColumnBasePlateSettings)

        '半分の長さが必要な始点座標
        SinKU1 = column.SinSx : SinKU2 = column.SinSy : SinKW1 = column.SinSz
        '半分の長さが必要な終点座標
        SinKV1 = column.SinEx : SinKV2 = column.SinEy : SinKW2 = column.SinEz

        ' Fills Alo1/Ato1 with the column's box corners in plan. Indices 1–4 form the lower
        ' outline and 5–8 the upper one, the same layout the stud case below relies on.
        GetShasiBoxCoordinate(columnHais, column, Alo1, Ato1, BZZ1, 0)

        ' Node IDs of the column's bottom and top. They are compared below with a gusset's start
        ' and end node IDs to decide whether a height match alone is enough.
        Dim bNode As Integer = FileFormat.ColumnCoreHatch.BNodeID
        Dim tNode As Integer = FileFormat.ColumnCoreHatch.TNodeID

        ' Splits the eight corners. Alo2/Ato2 take the lower outline and are always tested with
        ' the column's start point; BXX1/BXY1 take the upper outline and are tested with its end
        ' point. Slot 0 stays zero in all four.
        ReDim Alo2(4), Ato2(4), BXX1(4), BXY1(4)
        Alo2(1) = Alo1(1) : Ato2(1) = Ato1(1)
        BXX1(1) = Alo1(5) : BXY1(1) = Ato1(5)

        Alo2(2) = Alo1(2) : Ato2(2) = Ato1(2)
        BXX1(2) = Alo1(6) : BXY1(2) = Ato1(6)

        Alo2(3) = Alo1(3) : Ato2(3) = Ato1(3)
        BXX1(3) = Alo1(7) : BXY1(3) = Ato1(7)

        Alo2(4) = Alo1(4) : Ato2(4) = Ato1(4)
        BXX1(4) = Alo1(8) : BXY1(4) = Ato1(8)

        Dim Bo, Bp As Double
        Dim Ls, Lu, Lt, Li, Lo As Integer
        Dim LNN1(), LNN2() As Integer
        ' Bo and Bp start at the largest Double so that any finite end height replaces them. The
        ' L* indices use 0 for none found, which works because members are numbered from 1.
        Bo = System.Double.MaxValue : Bp = System.Double.MaxValue
        Ls = 0 : Lu = 0 : Li = 0 : Lo = 0 : Lt = 0
        ReDim LNN1(0), LNN2(0)

        ' One pass over all members except the column itself. Each line type has its own floor
        ' filter and overlap test, and results land in separate slots, so precedence between types
        ' is settled only after the loop.
        For i As Integer = 1 To Poly3D.PolygonCount
            If i = selfIndex Then Continue For
            Select Case Poly3D.AllData.PolygonArray(i).LineID
                Case CadLineID.KisoID
                    '胴差し部材との交差判定
                    If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorFrom Then

                        Dim SinSx, SinSy, SinSz, SinEx, SinEy, SinEz As Double

                        SinSx = 0.0 : SinSy = 0.0 : SinSz = 0.0
                        SinEx = 0.0 : SinEy = 0.0 : SinEz = 0.0
                        Dim hai1(,) As Double = New Double(0, 0) {}
                        Dim hai2(,) As Double = New Double(0, 0) {}
                        Dim hai3(,) As Double = New Double(0, 0) {}
                        Dim a1(0), b1(0) As Double

                        '始点座標
                        SinSx = Poly3D.AllData.PolygonArray(i).SinSx
                        SinSy = Poly3D.AllData.PolygonArray(i).SinSy
                        SinSz = Poly3D.AllData.PolygonArray(i).SinSz
                        '終点座標
                        SinEx = Poly3D.AllData.PolygonArray(i).SinEx
                        SinEy = Poly3D.AllData.PolygonArray(i).SinEy
                        SinEz = Poly3D.AllData.PolygonArray(i).SinEz

                        ' SetPolygonPoint fills the member's outline; row 1 of hai1 and hai2
                        ' supplies the X and Y lists, with the point count in hai1(1, 0). Only the
                        ' second half is copied, e.g. NP = 8 gives a1(1..4) = hai1(1, 5..8). With
                        ' an odd count the last point is dropped: NP = 9 still takes 5..8.
                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(i), hai1, hai2, hai3)

                        Dim NP As Integer = CType(hai1(1, 0), Integer)

                        ReDim a1(NP \ 2)
                        ReDim b1(NP \ 2)

                        For kt As Integer = 1 To NP \ 2

                            a1(kt) = hai1(1, NP \ 2 + kt)
                            b1(kt) = hai2(1, NP \ 2 + kt)

                        Next

                        ' Tests the column's start point and lower outline against this member's
                        ' end point and outline. Among all overlapping KisoID members, the one
                        ' with the lowest end Z wins, and the strict > keeps the earlier index on
                        ' a tie.
                        If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinEx, SinEy, a1, b1) Then

                            If Bo > SinEz Then
                                Bo = SinEz
                                Lu = i
                            End If

                        End If
                    End If
                ' A horizontal member is considered when either of its floors equals either of the
                ' column's floors. Each of the four pairings is then tested separately below.
                Case CadLineID.SharID
                    '水平部材(床梁、腰掛け梁等)との交差判定
                    If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorFrom Or column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorTo Or _
                       column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorFrom Or column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorTo Then

                        Dim SinSx, SinSy, SinSz, SinEx, SinEy, SinEz As Double
                        Dim KaiU(0), KaiV(0) As Double
                        Dim kc As Boolean = False
                        Dim kd As Boolean = False

                        '始点座標
                        SinSx = Poly3D.AllData.PolygonArray(i).SinSx
                        SinSy = Poly3D.AllData.PolygonArray(i).SinSy
                        SinSz = Poly3D.AllData.PolygonArray(i).SinSz
                        '終点座標
                        SinEx = Poly3D.AllData.PolygonArray(i).SinEx
                        SinEy = Poly3D.AllData.PolygonArray(i).SinEy
                        SinEz = Poly3D.AllData.PolygonArray(i).SinEz

                        'ガセットの取得
                        Dim GNo As Integer = 0
                        ' Takes the first gusset record whose GroupId equals the member's HaiRec.
                        ' If none matches, GNo stays 0 and record 0 is used in the node
                        ' comparisons below.
                        For jt As Integer = 1 To UBound(Poly3D.AllData.GGhai, 1)
                            If Poly3D.AllData.GGhai(jt).GroupId = Poly3D.AllData.PolygonArray(i).HaiRec Then
                                GNo = jt
                                Exit For
                            End If
                        Next

                        ReDim KaiU(4), KaiV(4)
                        ' Half the member width plus Tolerance, e.g. Buzai1 = 120 gives 60 +
                        ' Tolerance on each side of the member's line.
                        Dim kKaiL As Double = Poly3D.AllData.PolygonArray(i).Buzai1 / 2.0 + Tolerance
                        Dim kKaiBx As Double = SinEx
                        Dim kKaiBy As Double = SinEy


                        ' Builds the member's plan rectangle. Start and end are pushed outward by
                        ' Tolerance along the member, and from here on SinSx..SinEy hold these
                        ' extended points, which serve as the member point in the overlap tests.
                        ' The direction point is then turned 90° about the start, and each end is
                        ' offset by ±kKaiL across the member. Corners 1 and 4 sit at the start and
                        ' 2 and 3 at the end, with 1–2 on one side and 3–4 on the other.
                        CoordTool.CalcMove(SinSx, SinSy, SinSx, SinSy, kKaiBx, kKaiBy, -Tolerance, SinSx, SinSy)
                        CoordTool.CalcMove(SinEx, SinEy, SinSx, SinSy, kKaiBx, kKaiBy, Tolerance, SinEx, SinEy)
                        CoordTool.Rotate(SinSx, SinSy, 90.0, kKaiBx, kKaiBy)
                        CoordTool.CalcMove(SinSx, SinSy, SinSx, SinSy, kKaiBx, kKaiBy, -kKaiL, KaiU(1), KaiV(1))
                        CoordTool.CalcMove(SinEx, SinEy, SinSx, SinSy, kKaiBx, kKaiBy, -kKaiL, KaiU(2), KaiV(2))
                        CoordTool.CalcMove(SinEx, SinEy, SinSx, SinSy, kKaiBx, kKaiBy, kKaiL, KaiU(3), KaiV(3))
                        CoordTool.CalcMove(SinSx, SinSy, SinSx, SinSy, kKaiBx, kKaiBy, kKaiL, KaiU(4), KaiV(4))

                        ' Column start against member start. kc records a start-side hit, so the
                        ' reversed pairing below (against the member's end) is skipped and i
                        ' cannot be added twice for that side.
                        If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorFrom Then

                            ' When column's bottom node is this gusset's start node, only the heights
                            ' are compared and no outline test is made.
                            If bNode = Poly3D.AllData.GGhai(GNo).SNodeID Then
                                If Abs(SinKW1 - SinSz) < Tolerance Then
                                    AddUnique(i, LNN1)
                                    kc = True
                                End If
                            Else
                                ' Otherwise the plan outlines must overlap, and then member i must
                                ' be level within Tolerance or carry a face at column's start height.
                                If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinSx, SinSy, KaiU, KaiV) Then
                                    If Abs(SinEz - SinSz) < Tolerance Then
                                        AddUnique(i, LNN1)
                                        kc = True
                                    ElseIf IsPlaneHit(2, column, Poly3D.AllData.PolygonArray(i)) Then
                                        AddUnique(i, LNN1)
                                        kc = True
                                    End If
                                End If
                            End If

                        End If

                        ' Same start-side test against the member's end instead: the gusset's end
                        ' node, the member's end height SinEz and the extended end point in the
                        ' overlap.
                        If kc = False AndAlso column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorTo Then

                            If bNode = Poly3D.AllData.GGhai(GNo).ENodeID Then
                                If Abs(SinKW1 - SinEz) < Tolerance Then
                                    AddUnique(i, LNN1)
                                    kc = True
                                End If
                            Else
                                If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinEx, SinEy, KaiU, KaiV) Then
                                    If Abs(SinEz - SinSz) < Tolerance Then
                                        AddUnique(i, LNN1)
                                        kc = True
                                    ElseIf IsPlaneHit(2, column, Poly3D.AllData.PolygonArray(i)) Then
                                        AddUnique(i, LNN1)
                                        kc = True
                                    End If
                                End If
                            End If

                        End If

                        ' The end-side tests mirror the two above for the column's top. They use
                        ' tNode, end height SinKW2, the upper outline BXX1/BXY1 with the column's
                        ' end point and IsPlaneHit mode 1, and they collect results in LNN2,
                        ' guarded by kd.
                        If column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorFrom Then

                            If tNode = Poly3D.AllData.GGhai(GNo).SNodeID Then
                                If Abs(SinKW2 - SinSz) < Tolerance Then
                                    AddUnique(i, LNN2)
                                    kd = True
                                End If
                            Else
                                If RegionsOverlap(SinKV1, SinKV2, BXX1, BXY1, SinSx, SinSy, KaiU, KaiV) Then
                                    If Abs(SinEz - SinSz) < Tolerance Then
                                        AddUnique(i, LNN2)
                                        kd = True
                                    ElseIf IsPlaneHit(1, column, Poly3D.AllData.PolygonArray(i)) Then
                                        AddUnique(i, LNN2)
                                        kd = True
                                    End If
                                End If
                            End If

                        End If

                        If kd = False AndAlso column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorTo Then

                            If tNode = Poly3D.AllData.GGhai(GNo).ENodeID Then
                                If Abs(SinKW2 - SinEz) < Tolerance Then
                                    AddUnique(i, LNN2)
                                    kd = True
                                End If
                            Else
                                If RegionsOverlap(SinKV1, SinKV2, BXX1, BXY1, SinEx, SinEy, KaiU, KaiV) Then
                                    If Abs(SinSz - SinEz) < Tolerance Then
                                        AddUnique(i, LNN2)
                                        kd = True
                                    ElseIf IsPlaneHit(1, column, Poly3D.AllData.PolygonArray(i)) Then
                                        AddUnique(i, LNN2)
                                        kd = True
                                    End If
                                End If
                            End If

                        End If

                    End If

                ' Same outline test as the KisoID case, but tracked in Bp/Ls. A hit here later
                ' takes precedence over the KisoID result.
                Case CadLineID.FhasID
                    '母屋、垂木との交差判定

                    If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorFrom Then

                        Dim SinSx, SinSy, SinSz, SinEx, SinEy, SinEz As Double

                        SinSx = 0.0 : SinSy = 0.0 : SinSz = 0.0
                        SinEx = 0.0 : SinEy = 0.0 : SinEz = 0.0
                        Dim hai1(,) As Double = New Double(0, 0) {}
                        Dim hai2(,) As Double = New Double(0, 0) {}
                        Dim hai3(,) As Double = New Double(0, 0) {}
                        Dim a1(0), b1(0) As Double

                        '始点座標
                        SinSx = Poly3D.AllData.PolygonArray(i).SinSx
                        SinSy = Poly3D.AllData.PolygonArray(i).SinSy
                        SinSz = Poly3D.AllData.PolygonArray(i).SinSz
                        '終点座標
                        SinEx = Poly3D.AllData.PolygonArray(i).SinEx
                        SinEy = Poly3D.AllData.PolygonArray(i).SinEy
                        SinEz = Poly3D.AllData.PolygonArray(i).SinEz

                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(i), hai1, hai2, hai3)

                        Dim NP As Integer = CType(hai1(1, 0), Integer)

                        ReDim a1(NP \ 2)
                        ReDim b1(NP \ 2)

                        For kt As Integer = 1 To NP \ 2

                            a1(kt) = hai1(1, NP \ 2 + kt)
                            b1(kt) = hai2(1, NP \ 2 + kt)

                        Next

                        If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinEx, SinEy, a1, b1) Then

                            If Bp > SinEz Then
                                Bp = SinEz
                                Ls = i
                            End If

                        End If
                    End If

                ' A stud qualifies only when it sits directly below the column (its FloorTo is the
                ' column's FloorFrom) or directly above it (its FloorFrom is the column's
                ' FloorTo).
                Case CadLineID.ShasID
                    '間柱部材との交差判定
                    If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorTo Or column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorFrom Then

                        Dim SinSx, SinSy, SinSz, SinEx, SinEy, SinEz As Double
                        Dim LX2(0), LY2(0), LZ2(0), LX1(0), LY1(0), BX1(0), BY1(0) As Double

                        '始点座標
                        SinSx = Poly3D.AllData.PolygonArray(i).SinSx
                        SinSy = Poly3D.AllData.PolygonArray(i).SinSy
                        SinSz = Poly3D.AllData.PolygonArray(i).SinSz
                        '終点座標
                        SinEx = Poly3D.AllData.PolygonArray(i).SinEx
                        SinEy = Poly3D.AllData.PolygonArray(i).SinEy
                        SinEz = Poly3D.AllData.PolygonArray(i).SinEz

                        ' The stud's box corners are computed with the column's columnHais data,
                        ' then split into lower (LX1/LY1) and upper (BX1/BY1) outlines exactly as
                        ' for the column.
                        GetShasiBoxCoordinate(columnHais, Poly3D.AllData.PolygonArray(i), LX2, LY2, LZ2, 0)

                        ReDim LX1(4), LY1(4), BX1(4), BY1(4)
                        LX1(1) = LX2(1) : LY1(1) = LY2(1)
                        BX1(1) = LX2(5) : BY1(1) = LY2(5)

                        LX1(2) = LX2(2) : LY1(2) = LY2(2)
                        BX1(2) = LX2(6) : BY1(2) = LY2(6)

                        LX1(3) = LX2(3) : LY1(3) = LY2(3)
                        BX1(3) = LX2(7) : BY1(3) = LY2(7)

                        LX1(4) = LX2(4) : LY1(4) = LY2(4)
                        BX1(4) = LX2(8) : BY1(4) = LY2(8)

                        ' column's bottom is matched to the stud's end and upper outline (BX1). column's top
                        ' is matched to the stud's start and lower outline (LX1).
                        If column.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorTo Then
                            If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinEx, SinEy, BX1, BY1) Then
                                ' Unlike Bo/Bp there is no height ranking here; the last
                                ' overlapping stud in index order overwrites Li, and likewise Lo.
                                Li = i
                            End If
                        End If
                        If column.FloorTo = Poly3D.AllData.PolygonArray(i).FloorFrom Then
                            If RegionsOverlap(SinKV1, SinKV2, BXX1, BXY1, SinSx, SinSy, LX1, LY1) Then
                                Lo = i
                            End If
                        End If


                    End If
                ' Small-wall members must share both the column's FloorFrom and HaiRec. Among
                ' those whose outline overlaps the column's start outline, the last one in index
                ' order is kept in Lt.
                Case CadLineID.BplPID
                    '小壁との交差判定(100105修正)
                    If column.FloorFrom <> Poly3D.AllData.PolygonArray(i).FloorFrom Or column.HaiRec <> Poly3D.AllData.PolygonArray(i).HaiRec Then
                        Continue For
                    End If

                    Dim SinSx, SinSy, SinSz, SinEx, SinEy, SinEz As Double

                    SinSx = 0.0 : SinSy = 0.0 : SinSz = 0.0
                    SinEx = 0.0 : SinEy = 0.0 : SinEz = 0.0
                    Dim hai1(,) As Double = New Double(0, 0) {}
                    Dim hai2(,) As Double = New Double(0, 0) {}
                    Dim hai3(,) As Double = New Double(0, 0) {}
                    Dim a1(0), b1(0) As Double

                    '始点座標
                    SinSx = Poly3D.AllData.PolygonArray(i).SinSx
                    SinSy = Poly3D.AllData.PolygonArray(i).SinSy
                    SinSz = Poly3D.AllData.PolygonArray(i).SinSz
                    '終点座標
                    SinEx = Poly3D.AllData.PolygonArray(i).SinEx
                    SinEy = Poly3D.AllData.PolygonArray(i).SinEy
                    SinEz = Poly3D.AllData.PolygonArray(i).SinEz

                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(i), hai1, hai2, hai3)

                    Dim NP As Integer = CType(hai1(1, 0), Integer)

                    ReDim a1(NP \ 2)
                    ReDim b1(NP \ 2)

                    For kt As Integer = 1 To NP \ 2

                        a1(kt) = hai1(1, NP \ 2 + kt)
                        b1(kt) = hai2(1, NP \ 2 + kt)

                    Next

                    If RegionsOverlap(SinKU1, SinKU2, Alo2, Ato2, SinEx, SinEy, a1, b1) Then

                        Lt = i

                    End If
            End Select
        Next

        ' Start-side links, all tagged 2. Ls and Lu are exclusive: the KisoID candidate is added
        ' only when no FhasID candidate exists. The order is Ls or Lu, then Lt, then LNN1 in found
        ' order, then Li. Example: Ls = 5, LNN1 = {7, 9}, Lo = 12 and nothing else gives
        ' LinkNo(1..4) = (2,5), (2,7), (2,9), (1,12).
        If Ls > 0 Or Lu > 0 Or Lt > 0 Or UBound(LNN1, 1) > 0 Or Li > 0 Then

            Dim iA As Integer = 2
            If Ls > 0 Then
                ' Each append grows the array by one with Preserve, keeping earlier links and the
                ' empty slot 0 in place.
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, Ls)
            Else
                If Lu > 0 Then
                    ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                    LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, Lu)
                End If
            End If
            If Lt > 0 Then
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, Lt)
            End If
            For kt As Integer = 1 To UBound(LNN1, 1)
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, LNN1(kt))
            Next
            If Li > 0 Then
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, Li)
            End If

        End If

        ' End-side links, all tagged 1: the horizontal members in LNN2 first, in found order, then
        ' the stud above, if any.
        If UBound(LNN2, 1) > 0 Or Lo > 0 Then
            Dim iA As Integer = 1
            For kt As Integer = 1 To UBound(LNN2, 1)
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, LNN2(kt))
            Next
            If Lo > 0 Then
                ReDim Preserve LinkNo(UBound(LinkNo, 1) + 1)
                LinkNo(UBound(LinkNo, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(iA, Lo)
            End If
        End If

        ' Each FileFormat setting is rebuilt from the structure taken at entry, so the shared
        ' settings are reassigned from those entry values whatever the calls in the loop did to
        ' them.
        FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(STACCC)
        FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(CCCHAI)
        FileFormat.ColumnJointJ = SetDataClass.SetCJJsta(STACJJ)
        FileFormat.BasePlateSettings = SetDataClass.SetBPLsta(STABPL)
        FileFormat.ColumnBasePlateSettings = SetDataClass.SetCBPsta(STACBP)

        ' Returned even when nothing matched, as the one-slot array.
        Return LinkNo
    End Function


    ''' <summary>
    ''' Returns True when column's axis meets a face of member target at column's own end height. wd = 1 compares
    ''' with column's end Z; any other value compares with its start Z. Only the highest crossing over
    ''' all faces is compared.
    ''' </summary>
    Private Shared Function IsPlaneHit(ByVal wd As Integer, ByVal column As FileFormat.Polygon3DArrayxStructure, ByVal target As FileFormat.Polygon3DArrayxStructure) As Boolean
        Dim rc As Boolean = False
        Dim SHOX1(0, 0), SHOY1(0, 0), SHOZ1(0, 0) As Double

        ' Fills one row per box of the target. Column 0 carries a flag (-1 marks a cylinder, whose
        ' column-0 Y value goes to SetCylinderBox as pKai), and the other columns hold points.
        Call GetShariBoxCoordinate(Poly3D.AllData.GGhai, target, SHOX1, SHOY1, SHOZ1)

        Dim kmA As Double
        Dim kmB As Double
        Dim kmC As Double
        Dim kmD As Double
        Dim hnmMax As Double = Double.MinValue
        Dim PX1(), PY1(), PZ1() As Double
        Dim hnmX, hnmY, hnmZ As Double
        For I As Integer = 1 To UBound(SHOX1, 1)
            ReDim PX1(4), PY1(4), PZ1(4)
            ' Cylinder rows give only two axis points, so SetCylinderBox expands them into box
            ' points and corners 3, 4, 8 and 7 are taken from the result. Box rows supply those
            ' same corners directly.
            If SHOX1(I, 0) = -1 Then
                Dim pPoint1 As New CoordTool.Point3D(SHOX1(I, 1), SHOY1(I, 1), SHOZ1(I, 1))
                Dim pPoint2 As New CoordTool.Point3D(SHOX1(I, 2), SHOY1(I, 2), SHOZ1(I, 2))
                Dim pKai As Double = SHOY1(I, 0)
                Dim pPoint(0) As CoordTool.Point3D
                Call SetCylinderBox(pPoint1, pPoint2, pKai, pPoint)

                PX1(1) = pPoint(3).x
                PY1(1) = pPoint(3).y
                PZ1(1) = pPoint(3).z

                PX1(2) = pPoint(4).x
                PY1(2) = pPoint(4).y
                PZ1(2) = pPoint(4).z

                PX1(3) = pPoint(8).x
                PY1(3) = pPoint(8).y
                PZ1(3) = pPoint(8).z

                PX1(4) = pPoint(7).x
                PY1(4) = pPoint(7).y
                PZ1(4) = pPoint(7).z

            Else
                PX1(1) = SHOX1(I, 3)
                PY1(1) = SHOY1(I, 3)
                PZ1(1) = SHOZ1(I, 3)

                PX1(2) = SHOX1(I, 4)
                PY1(2) = SHOY1(I, 4)
                PZ1(2) = SHOZ1(I, 4)

                PX1(3) = SHOX1(I, 8)
                PY1(3) = SHOY1(I, 8)
                PZ1(3) = SHOZ1(I, 8)

                PX1(4) = SHOX1(I, 7)
                PY1(4) = SHOY1(I, 7)
                PZ1(4) = SHOZ1(I, 7)

            End If
            ' Plane coefficients A, B, C and D through the first three collected corners (3, 4 and
            ' 8 of the box).
            Call CoordTool.CalcMartinNewell(PX1(1), PY1(1), PZ1(1), PX1(2), PY1(2), PZ1(2), PX1(3), PY1(3), PZ1(3), kmA, kmB, kmC, kmD)

            ' A return of -1 means the column's axis line gives no crossing with that plane.
            ' Otherwise the crossing Z is kept if it is the highest so far. With no crossing on
            ' any face, hnmMax stays Double.MinValue and the height test below cannot pass.
            If CoordTool.CalcCrossLinePlane(column.SinSx, column.SinSy, column.SinSz, column.SinEx, column.SinEy, column.SinEz, kmA, kmB, kmC, kmD, hnmX, hnmY, hnmZ) <> -1 AndAlso hnmZ > hnmMax Then hnmMax = hnmZ
        Next
        ' Mode 1 serves the column's top-side matches (LNN2) and mode 2 its bottom-side ones.
        ' Example: SinEz = 3000 and a highest crossing of 3000.4 count as a hit only when
        ' Tolerance exceeds 0.4.
        If wd = 1 Then
            If Abs(column.SinEz - hnmMax) < Tolerance Then
                rc = True
            End If
        Else
            If Abs(column.SinSz - hnmMax) < Tolerance Then
                rc = True
            End If
        End If
        Return rc
    End Function

#End Region

End Class
End Namespace
