' Builds a table of three-dimensional girder segments from grouped two-dimensional records, and
' adds the geometry and rule helpers that work on that table and on the shared JobData and
' FileFormat state. BuildGirderSegments groups the records of Dtl2D.Shukins by their MainPointNot
' code and fills GTeiP. Each row of GTeiP is picked by the hundreds digit of a code, and its
' columns 1 onward hold one segment per record with a local frame matrix. ShouldDrawSegment,
' CalcSegmentLoad and CalcSegmentLoadStrict read Typ and Kei from that table, and
' RestoreShukinFromSegment copies segment ends back into JobData using the code kept in column 0.
' The remaining functions are standalone tests on points, angles and solids.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailGirder

    '２Ｄ軸組みより３Ｄ節点位置座標を作成する
    Private Shared Sub BuildGirderSegments(ByRef Dtl2D As FileFormat.Detail3DArrayxStructure, ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double, ByVal wx As Double, ByVal wy As Double, ByVal wz As Double, ByRef GTeiP(,) As GTeityakuStructure)

        ' SCou walks the records and later the list of codes. KCou counts the length of the
        ' current run of equal codes. JCou holds the longest run, which sets how many columns
        ' GTeiP needs, until it is reused as a loop counter after the ReDim.
        Dim SCou As Integer
        Dim JCou As Integer
        Dim KCou As Integer
        ' MPNo gets one code per run of adjacent records that share a MainPointNot. Slot 0 is
        ' never used. A code that comes back after a different code gets a second entry.
        Dim MPNo(0) As Integer
        Dim KK As Integer
        Dim JJ As Integer
        Dim II As Integer
        Dim LL As Integer
        ' Each matching record takes three Tpos slots. Slot 0 stays unused, so record n fills
        ' slots 3n-2 to 3n.
        Dim Tpos(0) As TposStructure
        Dim No As Integer
        Dim X As Double, Y As Double, Z As Double
        Dim U As Double, V As Double, W As Double
        Dim UX As Double, UY As Double, UZ As Double
        KK = 0
        JCou = 0
        KCou = 0

        ' Runs are found only between neighbouring records, so records with the same code must be
        ' adjacent to count as one run. A code of 0 is never recorded.
        For SCou = 1 To UBound(Dtl2D.Shukins)

            If KK <> Dtl2D.Shukins(SCou).MainPointNot Then
                '同じ通り芯にある集計データかを判別
                If KK <> 0 Then
                    '以前の通り芯を記録
                    ReDim Preserve MPNo(UBound(MPNo) + 1)
                    MPNo(UBound(MPNo)) = KK
                    ' A code is split into decimal digits. For KK = 2315, II = 15 \ 10 = 1, JJ =
                    ' 315 \ 100 = 3 and LL = 2315 \ 1000 = 2.
                    II = (KK Mod 100) \ 10
                    JJ = (KK Mod 1000) \ 100
                    LL = KK \ 1000

                    '行使用数の最大を確認
                    If JCou < KCou Then
                        ' Keeps the longest run seen so far, so every record of any run gets its
                        ' own column.
                        JCou = KCou
                    End If
                End If
                '今回の通り芯を記録
                KK = Dtl2D.Shukins(SCou).MainPointNot
                ' The record that changes the code is the first member of the new run.
                KCou = 1
            ElseIf KK = Dtl2D.Shukins(SCou).MainPointNot Then
                KCou = KCou + 1
            End If
        Next

        ' The last run is still unrecorded, because a run is only stored when the code changes.
        ' The KK test skips this step when there were no records or every code was 0.
        If KCou > 0 And KK <> 0 Then
            '最後の通り芯の集計が同じだった場合の処理
            ReDim Preserve MPNo(UBound(MPNo) + 1)
            MPNo(UBound(MPNo)) = KK
            II = (KK Mod 100) \ 10
            JJ = (KK Mod 1000) \ 100
            LL = KK \ 1000
            If JCou < KCou Then
                JCou = KCou
            End If
        End If

        ' ReDim drops whatever GTeiP held and replaces the caller's array. The first bound comes
        ' from the tens digit of the last recorded code, and the second from the longest run.
        ReDim GTeiP(II, JCou)
        ' Cell (0, 0) is a header holding the digits of the last code and the two girder end
        ' points passed in.
        GTeiP(0, 0).Kei = II
        GTeiP(0, 0).Flg = LL
        GTeiP(0, 0).STX = Px
        GTeiP(0, 0).STY = Py
        GTeiP(0, 0).STZ = Pz
        GTeiP(0, 0).ENX = wx
        GTeiP(0, 0).ENY = wy
        GTeiP(0, 0).ENZ = wz

        ReDim Tpos(0)
        ' Second pass: for each recorded code, gather its records in input order and turn each one
        ' into a column of row JJ.
        For SCou = 1 To UBound(MPNo)
            '同じ通り芯にある集計データを集める
            For JCou = 1 To UBound(Dtl2D.Shukins)
                If MPNo(SCou) = Dtl2D.Shukins(JCou).MainPointNot Then
                    ' No points at the third of three new slots. With Tpos at bound 0, the first
                    ' match gives No = 3 (slots 1 to 3) and the second gives No = 6 (slots 4 to
                    ' 6).
                    No = UBound(Tpos) + 1 + 2
                    ReDim Preserve Tpos(No)
                    Tpos(No - 2).X = Dtl2D.Shukins(JCou).MainPoints(1).x
                    Tpos(No - 2).Y = Dtl2D.Shukins(JCou).MainPoints(1).y
                    Tpos(No - 2).Z = Dtl2D.Shukins(JCou).MainPoints(1).z
                    Tpos(No - 1).X = Dtl2D.Shukins(JCou).MainPoints(2).x
                    Tpos(No - 1).Y = Dtl2D.Shukins(JCou).MainPoints(2).y
                    Tpos(No - 1).Z = Dtl2D.Shukins(JCou).MainPoints(2).z
                    Tpos(No - 0).X = Dtl2D.Shukins(JCou).MainPoints(3).x
                    Tpos(No - 0).Y = Dtl2D.Shukins(JCou).MainPoints(3).y
                    Tpos(No - 0).Z = Dtl2D.Shukins(JCou).MainPoints(3).z
                    Tpos(No).KEI = Dtl2D.Shukins(JCou).Kei
                    ' Only the third slot carries the record's Kei and its MainPointFlag,
                    ' converted to an integer.
                    Tpos(No).ShukinNo = CInt(Dtl2D.Shukins(JCou).MainPointFlag)
                End If
            Next

            ' The row is chosen by the hundreds digit of the code, not by its position in MPNo.
            KK = MPNo(SCou)
            II = (KK Mod 100) \ 10
            JJ = (KK Mod 1000) \ 100
            LL = KK \ 1000

            No = 0
            For JCou = 1 To UBound(Tpos) Step 3
                ' Maps each triple to a column: JCou = 1, 4, 7 gives No = 0+1, 1+1, 2+1 = 1, 2, 3.
                No = JCou \ 3 + 1

                GTeiP(JJ, No).ShukinNo = Tpos(JCou + 2).ShukinNo
                GTeiP(JJ, No).Kei = CInt(Tpos(JCou + 2).KEI)
                ' The third point's coordinates are used as flags: its Y becomes Flg and its X
                ' becomes both Typ and Pos, rounded by CInt.
                GTeiP(JJ, No).Flg = CInt(Tpos(JCou + 2).Y)
                GTeiP(JJ, No).Typ = CInt(Tpos(JCou + 2).X)
                GTeiP(JJ, No).Pos = CInt(Tpos(JCou + 2).X)
                GTeiP(JJ, No).STX = Tpos(JCou + 0).X
                GTeiP(JJ, No).STY = Tpos(JCou + 0).Y
                GTeiP(JJ, No).STZ = Tpos(JCou + 0).Z
                GTeiP(JJ, No).ENX = Tpos(JCou + 1).X
                GTeiP(JJ, No).ENY = Tpos(JCou + 1).Y
                GTeiP(JJ, No).ENZ = Tpos(JCou + 1).Z

                ' Direction of the segment, from its start (first point) to its end (second
                ' point).
                UX = GTeiP(JJ, No).ENX - GTeiP(JJ, No).STX
                UY = GTeiP(JJ, No).ENY - GTeiP(JJ, No).STY
                UZ = GTeiP(JJ, No).ENZ - GTeiP(JJ, No).STZ
                ' A segment whose ends lie within 0.00001 on every axis gets no frame, and its
                ' Qmat stays unallocated.
                If Not (Math.Abs(UX) < 0.00001 And Math.Abs(UY) < 0.00001 And Math.Abs(UZ) < 0.00001) Then
                    V = 0
                    W = 0
                    U = 1000
                    ' (X, Y, Z) is the cross product of the vertical (0, 0, 1000) with the
                    ' direction, which gives a horizontal side vector. (V, W, U) is then the
                    ' direction crossed with that side vector. For a direction (1, 0, 0) these are
                    ' (0, 1000, 0) and (0, 0, 1000).
                    X = W * UZ - U * UY
                    Y = U * UX - V * UZ
                    Z = V * UY - W * UX
                    V = UY * Z - UZ * Y
                    W = UZ * X - UX * Z
                    U = UX * Y - UY * X
                    ReDim GTeiP(JJ, No).Qmat(4, 4)
                    ' The two vectors and the start point are passed to CoordTool.CalcUVNMatrix to
                    ' fill the 4x4 Qmat of this column.
                    CoordTool.CalcUVNMatrix(X, Y, Z, V, W, U, GTeiP(JJ, No).STX, GTeiP(JJ, No).STY, GTeiP(JJ, No).STZ, GTeiP(JJ, No).Qmat)

                End If
            Next
            ' Column 0 of the row holds a summary: STX is the last column written (0 if nothing
            ' matched), STY is the index into MPNo, and STZ is the full code, which
            ' RestoreShukinFromSegment reads back.
            GTeiP(JJ, 0).STX = No
            GTeiP(JJ, 0).STY = SCou
            GTeiP(JJ, 0).STZ = KK

            ' Empties Tpos so the triples of the next code start again at slot 1.
            ReDim Tpos(0)
        Next

    End Sub

    ''' <summary>
    ''' Returns the straight distance between the two points. When
    ''' FileFormat.GirderGroupHatch.DeLengRC is 0 and GGs.TypeRC is not "A", it also fills any zero
    ''' left or right length in GGs with a quarter of that distance. Because GGs is ByRef, the
    ''' caller keeps these values. For a 6000 span, each empty side becomes 1500.
    ''' </summary>
    Private Shared Function CalcGirderLength(ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double, ByVal wx As Double, ByVal wy As Double, ByVal wz As Double, ByRef GGs As FileFormat.GGGSTAxStructure) As Double

        Dim L As Double

        L = Math.Sqrt((Px - wx) * (Px - wx) + (Py - wy) * (Py - wy) + (Pz - wz) * (Pz - wz))

        If FileFormat.GirderGroupHatch.DeLengRC = 0 Then
            If GGs.TypeRC <> "A" Then
                L = Math.Sqrt((Px - wx) * (Px - wx) + (Py - wy) * (Py - wy) + (Pz - wz) * (Pz - wz))

                If GGs.LeftLengthRc = 0 Then GGs.LeftLengthRc = L / 4
                If GGs.RightLengthRc = 0 Then GGs.RightLengthRc = L / 4
            End If
        End If

        Return L

    End Function

    '指定座標が基礎杭、支柱等の領域内にあるかを判定する
    Private Shared Function ClassifyPointInPolygon(ByVal CL As Integer, ByVal Xp As Double, ByVal Zp As Double) As Integer

        ' Returns 1 when (Xp, Zp) lies inside the solids of polygon CL after they are shrunk by
        ' cover distances, 0 when it lies exactly on a shrunk circle, and -1 otherwise.
        Dim llt As Double, ltm As Double, lbl As Double, lbm As Double, ltr As Double
        Dim A As Double, B As Double
        Dim SX() As Double, SY() As Double, EX() As Double, EY() As Double, CX() As Double, CY() As Double
        Dim G As Double
        Dim P1x As Double, P1y As Double, P2x As Double, P2y As Double
        Dim MX As Double, MY As Double
        Dim Ret As Integer
        Dim WCou As Integer
        Dim KCou As Integer

        ' Stays -1 when the polygon has no solids or none of them is tested.
        Ret = -1


        ' Chooses five cover distances by line type. Both hatch cases also overwrite
        ' FileFormat.ColumnCoreSettings and a FileFormat hatch record as a side effect. Any line
        ' type not listed keeps every distance at 0.
        Select Case JobData.PolygonArray(CL).LineID
            Case CadLineID.RhasID
                FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(JobData.PolygonArray(CL).StaRec))
                FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(CL).HaiRec)
                llt = FileFormat.ColumnCoreHatch.Kbr.M
                ltm = FileFormat.ColumnCoreHatch.Kbr.D
                lbl = FileFormat.ColumnCoreHatch.Kbr.U
                lbm = FileFormat.ColumnCoreHatch.Kbr.L
                ltr = FileFormat.ColumnCoreHatch.Kbr.R

            Case CadLineID.FhasID
                FileFormat.ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(JobData.PolygonArray(CL).StaRec))
                FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(JobData.PolygonArray(CL).HaiRec)
                llt = FileFormat.FoundationCoreHatch.Kbr.M
                ltm = FileFormat.FoundationCoreHatch.Kbr.D
                lbl = FileFormat.FoundationCoreHatch.Kbr.U
                lbm = FileFormat.FoundationCoreHatch.Kbr.L
                ltr = FileFormat.FoundationCoreHatch.Kbr.R

            Case CadLineID.SlabID
                llt = JobData.BuildSettings.Kaburi.FCom
                ltm = JobData.BuildSettings.Kaburi.FCom
                lbl = JobData.BuildSettings.Kaburi.FCom
                lbm = JobData.BuildSettings.Kaburi.FCom
                ltr = JobData.BuildSettings.Kaburi.FCom

            Case CadLineID.RkabID
                llt = JobData.BuildSettings.Kaburi.ListZu.Hoop
                ltm = JobData.BuildSettings.Kaburi.ListZu.Hoop
                lbl = JobData.BuildSettings.Kaburi.ListZu.Hoop
                lbm = JobData.BuildSettings.Kaburi.ListZu.Hoop
                ltr = JobData.BuildSettings.Kaburi.ListZu.Hoop

            Case CadLineID.RkaiID
                ' This line type is reported as inside without looking at any geometry.
                Return 1
        End Select
        For JCou As Integer = 1 To JobData.PolygonArray(CL).SolidNum
            WCou = JobData.PolygonArray(CL).Solids(JCou).PointNum
            ' A PointNum of -1 marks a circle, with its centre in Points(1) and its radius in
            ' PointFlag. A circle with a negative radius or with PointNot set is skipped and
            ' leaves Ret unchanged.
            If WCou = -1 Then
                If JobData.PolygonArray(CL).Solids(JCou).PointFlag >= 0 And _
                    Not JobData.PolygonArray(CL).Solids(JCou).PointNot Then

                    A = JobData.PolygonArray(CL).Solids(JCou).Points(1).x
                    B = JobData.PolygonArray(CL).Solids(JCou).Points(1).y

                    ' The radius is cut by llt before comparing. For a radius of 500, llt of 50
                    ' and a distance of 450, the result is 0 (on the edge); at a distance of 300
                    ' it is 1.
                    If Math.Abs(JobData.PolygonArray(CL).Solids(JCou).PointFlag - llt - CoordTool.PointPointDist(Xp, Zp, A, B)) < 0.00001 Then
                        Ret = 0
                    ElseIf JobData.PolygonArray(CL).Solids(JCou).PointFlag - llt >= CoordTool.PointPointDist(Xp, Zp, A, B) Then
                        Ret = 1
                    Else
                        Ret = -1
                    End If
                End If
            Else
                ' Only the first half of Points is used as corners, and CInt rounds an odd half.
                WCou = CInt(JobData.PolygonArray(CL).Solids(JCou).PointNum / 2)
                ReDim SX(WCou), SY(WCou), EX(WCou), EY(WCou), CX(WCou), CY(WCou)

                For JJJ As Integer = 1 To WCou
                    Select Case JJJ
                        Case 1
                            ' Edges 1 to 4 take ltm, ltr, lbl and lbm in that order. Any later
                            ' edge reuses the previous G. llt is used only for circles.
                            G = ltm
                        Case 2
                            G = ltr
                        Case 3
                            G = lbl
                        Case 4
                            G = lbm
                    End Select

                    ' The last edge wraps back to corner 1, closing the polygon.
                    KCou = JJJ + 1
                    If KCou > WCou Then KCou = 1

                    SX(JJJ) = JobData.PolygonArray(CL).Solids(JCou).Points(JJJ).x
                    SY(JJJ) = JobData.PolygonArray(CL).Solids(JCou).Points(JJJ).y

                    EX(JJJ) = JobData.PolygonArray(CL).Solids(JCou).Points(KCou).x
                    EY(JJJ) = JobData.PolygonArray(CL).Solids(JCou).Points(KCou).y

                    P1x = SX(JJJ)
                    P1y = SY(JJJ)
                    P2x = EX(JJJ)
                    P2y = EY(JJJ)
                    ' CoordTool.Rotate with 90 turns a copy of the edge. CalcMove then shifts both
                    ' ends of the edge by G along that turned pair, giving an edge moved by its
                    ' own cover value.
                    CoordTool.Rotate(P1x, P1y, 90, P2x, P2y)

                    CoordTool.CalcMove(SX(JJJ), SY(JJJ), P1x, P1y, P2x, P2y, G, MX, MY)
                    SX(JJJ) = MX
                    SY(JJJ) = MY

                    CoordTool.CalcMove(EX(JJJ), EY(JJJ), P1x, P1y, P2x, P2y, G, MX, MY)
                    EX(JJJ) = MX
                    EY(JJJ) = MY
                Next

                For KL As Integer = 1 To WCou
                    KCou = KL + 1
                    If KCou > WCou Then KCou = 1

                    ' Each corner of the shrunk polygon is where offset edge KL meets the next
                    ' offset edge, so corner KL comes after edge KL.
                    CoordTool.CalcCross(SX(KL), SY(KL), EX(KL), EY(KL), SX(KCou), SY(KCou), EX(KCou), EY(KCou), MX, MY)

                    CX(KL) = MX
                    CY(KL) = MY
                Next

                ' Ret is overwritten for each solid, so the last solid that is tested decides the
                ' result.
                If CoordTool.CalcPointIntoRegion(CX, CY, Xp, Zp, True) = True Then
                    Ret = 1
                Else
                    Ret = -1
                End If
            End If
        Next

        ClassifyPointInPolygon = Ret

    End Function

    '集計名称より現在の集計の階と幅を計算する
    Private Shared Function ComposeTypeCode(ByVal Ｌ As Integer) As Integer

        ' Converts a signed code into a bit flag plus place values. VB Mod keeps the sign of the
        ' dividend, so the units digit gives 1 to 3 or -1 to -3. These map to 1, 2, 16 and 8, 4,
        ' 32, and any other units digit maps to 0.
        Dim RR As Integer
        Dim Ket As Integer

        Ket = 0

        RR = Ｌ Mod 10
        Select Case RR
            Case 1
                Ket = 1
            Case 2
                Ket = 2
            Case -1
                Ket = 8
            Case -2
                Ket = 4
            Case 3
                Ket = 16
            Case -3
                Ket = 32
        End Select

        ' The tens digit of the magnitude is multiplied by 100 and the thousands are added as they
        ' are, while the hundreds digit is dropped. For -2312: the units digit -2 gives 4, the
        ' tens digit 1 gives 100, and 2312 \ 1000 = 2 gives 2000, for 2104.
        ComposeTypeCode = Ket + ((System.Math.Abs(Ｌ) Mod 100) \ 10) * 100 + (System.Math.Abs(Ｌ) \ 1000) * 1000


    End Function
    '集計入力時に集計端部が地中梁か基礎梁かを調べる
    Private Shared Function ShouldDrawSegment(ByVal Kiso As Integer, ByVal FF As Integer, ByVal GTeiP(,) As GTeityakuStructure, ByVal i As Integer, ByVal JoNo As Integer) As Boolean

        ' Returns True in exactly the cases where CalcSegmentLoad uses HTheight. With Kiso = 0
        ' these are Typ units 1, or -1 when FF and Chihanryoku are both 0. With Kiso not 0, only
        ' the -1 case with FF and Chihanryoku both 0 counts. A negative Typ gives a negative units
        ' digit, so -11 counts as -1.
        Dim WT As Integer
        Dim ChckCg As Boolean = False

        If Kiso = 0 Then
            WT = GTeiP(i, JoNo).Typ Mod 10
            If WT = -1 Then '地中梁側の端部
                If FF = 0 Then
                    If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                        '基礎梁ならば勾配を取って対応する
                        ChckCg = True
                    End If
                End If
            ElseIf WT = 1 Then
                ChckCg = True
            End If
        Else
            If FF = 0 Then
                WT = GTeiP(i, JoNo).Typ Mod 10
                If WT = -1 Then '地中梁側の端部
                    If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                        '基礎梁ならば勾配を取って対応する
                        ChckCg = True
                    End If
                End If
            End If
        End If

        ShouldDrawSegment = ChckCg


    End Function
    ''' <summary>
    ''' Returns in ang the clockwise sweep from direction (Px, Py) to direction (wx, wy) as a value
    ''' in (-2π, 0]. For (1, 0) to (0, 1): K = 0 and H = π/2, H is lowered to -3π/2, so ang = -3π/2.
    ''' Equal directions give 0.
    ''' </summary>
    Private Shared Sub CalcAngleDifference(ByVal Px As Double, ByVal Py As Double, ByVal wx As Double, ByVal wy As Double, ByRef ang As Double)

        Dim K As Double
        Dim H As Double
        ' Atan is taken on the smaller-over-larger ratio to avoid dividing by a near-zero
        ' component, and π is added by sign. This gives angles in (-π/4, 7π/4]. A zero vector
        ' counts as π/2.
        If Math.Abs(Px) > Math.Abs(Py) Then
            'Ｘ軸方向
            K = System.Math.Atan(Py / Px)
            If Px < 0 Then
                K = K + System.Math.PI
            End If
        Else
            If Py = 0 Then
                K = Math.PI / 2
            Else
                K = Math.PI / 2 - System.Math.Atan(Px / Py)
                If Py < 0 Then
                    K = K + System.Math.PI
                End If
            End If
        End If

        If Math.Abs(wx) > Math.Abs(wy) Then
            'Ｘ軸方向
            H = System.Math.Atan(wy / wx)
            If wx < 0 Then
                H = H + System.Math.PI
            End If
        Else
            If wy = 0 Then
                H = Math.PI / 2
                ' The jump lands on the very next statement, so it changes nothing.
                GoTo hoka
            Else
                H = Math.PI / 2 - System.Math.Atan(wx / wy)
                If wy < 0 Then
                    H = H + System.Math.PI
                End If
            End If
        End If

hoka:
        ' Lowering H by whole turns until H ≤ K keeps the difference at zero or below. Since both
        ' angles lie in a range one turn wide, the difference stays above -2π.
        Do While K < H
            H = H - 2 * System.Math.PI
        Loop
        ang = H - K

        Do While ang < -2 * Math.PI
            ang = ang + 2 * Math.PI
        Loop

    End Sub
    ''' <summary>
    ''' Same angle measurement as CalcAngleDifference, but returns the counter-clockwise sweep in
    ''' [0, 2π). For (1, 0) to (0, 1), ang = π/2, and equal directions give 0.
    ''' </summary>
    Private Shared Sub CalcAngleSpan(ByVal Px As Double, ByVal Py As Double, ByVal wx As Double, ByVal wy As Double, ByRef ang As Double)

        Dim K As Double
        Dim H As Double
        If Math.Abs(Px) > Math.Abs(Py) Then
            'Ｘ軸方向
            K = System.Math.Atan(Py / Px)
            If Px < 0 Then
                K = K + System.Math.PI
            End If
        Else
            If Py = 0 Then
                K = Math.PI / 2
            Else
                K = Math.PI / 2 - System.Math.Atan(Px / Py)
                If Py < 0 Then
                    K = K + System.Math.PI
                End If
            End If
        End If

        If Math.Abs(wx) > Math.Abs(wy) Then
            'Ｘ軸方向
            H = System.Math.Atan(wy / wx)
            If wx < 0 Then
                H = H + System.Math.PI
            End If
        Else
            If wy = 0 Then
                H = Math.PI / 2
                GoTo hoka
            Else
                H = Math.PI / 2 - System.Math.Atan(wx / wy)
                If wy < 0 Then
                    H = H + System.Math.PI
                End If
            End If
        End If

hoka:
        ' Raising H by whole turns until H ≥ K makes the difference zero or above.
        Do While K > H
            H = H + 2 * System.Math.PI
        Loop
        ang = H - K

        Do While ang > 2 * Math.PI
            ang = ang - 2 * Math.PI
        Loop

    End Sub
    '地中梁のための返し寸法の計算
    Private Shared Function CalcSegmentLoad(ByVal Kiso As Integer, ByVal FF As Integer, ByVal ICou As Integer, ByVal JCou As Integer, ByVal GTeiP(,) As GTeityakuStructure, ByVal SKak As Double, ByVal HTheight As Double, ByVal HTwidth As Double) As Double
        ' Returns Kei × HTheight when the end takes the beam height (the same cases that make
        ' ShouldDrawSegment True), and otherwise Kei × HTwidth plus SKak. Only the Typ units 2 and
        ' 3 under Kiso = 0 ignore an SKak at or below 0.00001. For example, Kei 2, width 300 and
        ' SKak 50 give 650.
        Const TINY As Double = 0.00001

        Dim Pmove As Double
        Dim ShukinT As Integer
        Dim WK As Double
        ShukinT = GTeiP(ICou, JCou).Typ
        WK = GTeiP(ICou, JCou).Kei

        If Kiso = 0 Then
            ' Typ Mod 10 keeps the sign, so negative type codes reach the -1 case.
            Select Case ShukinT Mod 10
                Case 1  '地中梁の他端にしかならない
                    Pmove = WK * HTheight
                Case 2, 3 '梁に掛る
                    If SKak > TINY Then
                        Pmove = WK * HTwidth + SKak
                    Else
                        Pmove = WK * HTwidth
                    End If
                Case -1
                    If FF = 0 Then
                        If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                            Pmove = WK * HTheight
                        Else
                            Pmove = WK * HTwidth + SKak
                        End If
                    Else
                        Pmove = WK * HTwidth + SKak
                    End If
                Case Else
                    Pmove = WK * HTwidth + SKak
            End Select
        Else
            If FF = 0 Then
                ShukinT = ShukinT Mod 10
                If ShukinT = -1 Then '地中梁側の端部
                    If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                        Pmove = WK * HTheight
                    Else
                        Pmove = WK * HTwidth + SKak
                    End If
                Else
                    Pmove = WK * HTwidth + SKak
                End If
            Else
                Pmove = WK * HTwidth + SKak
            End If
        End If


        CalcSegmentLoad = Pmove
    End Function
    ''' <summary>
    ''' Chooses between height and width exactly as CalcSegmentLoad does, but every width result
    ''' adds SKak only when it exceeds 0.00001. With SKak = -20 this returns Kei × HTwidth, where
    ''' CalcSegmentLoad subtracts 20.
    ''' </summary>
    Private Shared Function CalcSegmentLoadStrict(ByVal Kiso As Integer, ByVal FF As Integer, ByVal ICou As Integer, ByVal JCou As Integer, ByVal GTeiP(,) As GTeityakuStructure, ByVal SKak As Double, ByVal HTheight As Double, ByVal HTwidth As Double) As Double
        Const TINY As Double = 0.00001

        Dim Pmove As Double
        Dim ShukinT As Integer
        Dim WK As Double
        ShukinT = GTeiP(ICou, JCou).Typ
        WK = GTeiP(ICou, JCou).Kei

        If Kiso = 0 Then
            Select Case ShukinT Mod 10
                Case 1  '地中梁の他端にしかならない
                    Pmove = WK * HTheight
                Case 2, 3 '梁に掛る
                    If SKak > TINY Then
                        Pmove = WK * HTwidth + SKak
                    Else
                        Pmove = WK * HTwidth
                    End If
                Case -1
                    If FF = 0 Then
                        If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                            Pmove = WK * HTheight
                        Else
                            If SKak > TINY Then
                                Pmove = WK * HTwidth + SKak
                            Else
                                Pmove = WK * HTwidth
                            End If
                        End If
                    Else
                        If SKak > TINY Then
                            Pmove = WK * HTwidth + SKak
                        Else
                            Pmove = WK * HTwidth
                        End If
                    End If
                Case Else
                    If SKak > TINY Then
                        Pmove = WK * HTwidth + SKak
                    Else
                        Pmove = WK * HTwidth
                    End If
            End Select
        Else
            If FF = 0 Then
                ShukinT = ShukinT Mod 10
                If ShukinT = -1 Then '地中梁側の端部
                    If JobData.BuildSettings.Kutai.Chihanryoku = 0 Then
                        Pmove = WK * HTheight
                    Else
                        If SKak > TINY Then
                            Pmove = WK * HTwidth + SKak
                        Else
                            Pmove = WK * HTwidth
                        End If
                    End If
                Else
                    If SKak > TINY Then
                        Pmove = WK * HTwidth + SKak
                    Else
                        Pmove = WK * HTwidth
                    End If
                End If
            Else
                If SKak > TINY Then
                    Pmove = WK * HTwidth + SKak
                Else
                    Pmove = WK * HTwidth
                End If
            End If
        End If

        CalcSegmentLoadStrict = Pmove
    End Function

    ''' <summary>
    ''' Returns True when the line through (x, y, Z) with direction (ux, uy, uz) crosses the top or
    ''' bottom face of an eight-point solid in SKl, with the crossing inside that face. Both the
    ''' face corners and the crossing are viewed in a frame built on the axis of SKl.
    ''' </summary>
    Private Shared Function CheckSolidFaceCoverage(ByVal CsNo As Integer, ByVal PF As Integer, ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByVal ux As Double, ByVal uy As Double, ByVal uz As Double, ByVal SKl As FileFormat.Polygon3DArrayxStructure) As Boolean
        Const TINY = 0.00001

        Dim ChckCg As Boolean = False
        Dim Spx As Double = SKl.SinSx
        Dim Spy As Double = SKl.SinSy
        Dim Spz As Double = SKl.SinSz
        Dim Epx As Double = SKl.SinEx
        Dim Epy As Double = SKl.SinEy
        Dim Epz As Double = SKl.SinEz

        Dim Pp3(4, 4) As Double
        ' Row 3 of Pp3 is the axis from end to start. Row 1 is the vertical (0, 0, 1000) crossed
        ' with it, which gives a horizontal vector. Row 2 is row 3 crossed with row 1, which
        ' completes a right-handed frame.
        Pp3(3, 1) = Spx - Epx
        Pp3(3, 2) = Spy - Epy
        Pp3(3, 3) = Spz - Epz
        Dim Vx As Double = 0
        Dim Vy As Double = 0
        Dim Vz As Double = 1000
        Pp3(1, 1) = Vy * Pp3(3, 3) - Vz * Pp3(3, 2)
        Pp3(1, 2) = Vz * Pp3(3, 1) - Vx * Pp3(3, 3)
        Pp3(1, 3) = Vx * Pp3(3, 2) - Vy * Pp3(3, 1)
        Pp3(2, 1) = Pp3(3, 2) * Pp3(1, 3) - Pp3(3, 3) * Pp3(1, 2)
        Pp3(2, 2) = Pp3(3, 3) * Pp3(1, 1) - Pp3(3, 1) * Pp3(1, 3)
        Pp3(2, 3) = Pp3(3, 1) * Pp3(1, 2) - Pp3(3, 2) * Pp3(1, 1)

        Dim R As Integer
        Dim WNo As Integer
        Dim Vn As Integer
        Dim V2 As Double, V3 As Double
        Dim CO As Double
        Dim NX, NY, NZ As Double
        Dim Dt As Double
        Dim CrsX As Double, CrsY As Double, CrsZ As Double

        Dim P, Q, W As Integer
        Dim i As Integer
        Dim k As Integer
        Dim pppx(), pppy(), ppx(), ppy() As Double

        R = 1
        Do
            ' Each row is scaled to unit length, so CoordTool.Observation receives an orthonormal
            ' frame. Column 4 then places each plane through the start point.
            CO = Math.Sqrt(Pp3(R, 1) * Pp3(R, 1) + Pp3(R, 2) * Pp3(R, 2) + Pp3(R, 3) * Pp3(R, 3))
            Pp3(R, 1) = Pp3(R, 1) / CO
            Pp3(R, 2) = Pp3(R, 2) / CO
            Pp3(R, 3) = Pp3(R, 3) / CO
            R = R + 1
        Loop Until R > 3

        '求める平面は始点を通る
        Pp3(1, 4) = -(Spx * Pp3(1, 1) + Spy * Pp3(1, 2) + Spz * Pp3(1, 3))
        Pp3(2, 4) = -(Spx * Pp3(2, 1) + Spy * Pp3(2, 2) + Spz * Pp3(2, 3))
        Pp3(3, 4) = -(Spx * Pp3(3, 1) + Spy * Pp3(3, 2) + Spz * Pp3(3, 3))

        ' PF picks which solid of SKl is checked. Any other PF leaves WNo at 0, no solid matches,
        ' and the result is False.
        Select Case PF
            Case 1
                '柱始点を結ぶ線より直前平面
                WNo = 2
            Case 2
                '柱終点を結ぶ線より直前平面
                WNo = 1
            Case 3
                '柱中央結ぶ線より直前平面
                WNo = 3
        End Select

        For i = 1 To SKl.SolidNum
            If WNo = i Then
                '柱が四角形かチェック
                If SKl.Solids(i).PointNum = 8 Then
                    ReDim pppx(4), pppy(4)
                    '柱頂部座標を平面上に投影
                    If CsNo > 0 Then
                        ' A positive CsNo uses corners 1 to 4 (taken as 1, 4, 3, 2) and the face
                        ' plane through points 1, 2 and 4. A negative CsNo uses corners 5 to 8
                        ' (taken as 5, 8, 7, 6) and points 5, 8 and 6.
                        P = 1
                        Q = 2
                        W = 4
                        For k = 1 To 4
                            Select Case k
                                Case 1
                                    Vn = 1
                                Case 2
                                    Vn = 4
                                Case 3
                                    Vn = 3
                                Case 4
                                    Vn = 2
                            End Select
                            NX = SKl.Solids(i).Points(Vn).x
                            NY = SKl.Solids(i).Points(Vn).y
                            NZ = SKl.Solids(i).Points(Vn).z
                            CoordTool.Observation(NX, NY, NZ, Pp3, V2, V3, Dt)
                            pppx(k) = V2
                            pppy(k) = V3
                        Next
                        '柱符号マイナス時
                    ElseIf CsNo < 0 Then
                        P = 5
                        Q = 8
                        W = 6
                        For k = 1 To 4
                            Select Case k
                                Case 1
                                    Vn = 5
                                Case 2
                                    Vn = 8
                                Case 3
                                    Vn = 7
                                Case 4
                                    Vn = 6
                            End Select
                            NX = SKl.Solids(i).Points(Vn).x
                            NY = SKl.Solids(i).Points(Vn).y
                            NZ = SKl.Solids(i).Points(Vn).z
                            CoordTool.Observation(NX, NY, NZ, Pp3, V2, V3, Dt)
                            pppx(k) = V2
                            pppy(k) = V3
                        Next
                    End If

                    Dim Xa1, Ya1, Za1 As Double
                    Dim Xa2, Ya2, Za2, Xa3, Ya3, Za3 As Double
                    Dim Xvect, Yvect, Zvect, Dvect As Double
                    Dim Nvect As Double
                    Dim ND As Double
                    ' The face normal is (Q - P) × (W - P), and its plane constant passes through
                    ' point P.
                    Xa1 = SKl.Solids(i).Points(Q).x - SKl.Solids(i).Points(P).x
                    Ya1 = SKl.Solids(i).Points(Q).y - SKl.Solids(i).Points(P).y
                    Za1 = SKl.Solids(i).Points(Q).z - SKl.Solids(i).Points(P).z
                    Xa2 = SKl.Solids(i).Points(W).x - SKl.Solids(i).Points(P).x
                    Ya2 = SKl.Solids(i).Points(W).y - SKl.Solids(i).Points(P).y
                    Za2 = SKl.Solids(i).Points(W).z - SKl.Solids(i).Points(P).z

                    Xa3 = Ya1 * Za2 - Za1 * Ya2
                    Ya3 = Za1 * Xa2 - Xa1 * Za2
                    Za3 = Xa1 * Ya2 - Ya1 * Xa2

                    Xvect = Xa3
                    Yvect = Ya3
                    Zvect = Za3
                    Dvect = -(Xvect * SKl.Solids(i).Points(P).x + Yvect * SKl.Solids(i).Points(P).y + Zvect * SKl.Solids(i).Points(P).z)
                    Nvect = Math.Sqrt(Xvect * Xvect + Yvect * Yvect + Zvect * Zvect)
                    ' Stops a zero-length normal from causing a division by zero in the next
                    ' lines.
                    If Math.Abs(Nvect) < TINY Then Nvect = 1

                    NX = Xvect / Nvect
                    NY = Yvect / Nvect
                    NZ = Zvect / Nvect
                    ND = Dvect / Nvect

                    ' The crossing point is used only when CoordTool.CalcCrossLinePlane returns 0.
                    If CoordTool.CalcCrossLinePlane(x, y, Z, ux, uy, uz, NX, NY, NZ, ND, CrsX, CrsY, CrsZ) = 0 Then

                        ' The projected corners are reordered so the region test always gets the
                        ' turning direction for which CalcPointTurnDirection returns -1.
                        ReDim ppx(4), ppy(4)
                        '四点の座標値の向きを揃える
                        If CoordTool.CalcPointTurnDirection(pppx, pppy) = -1 Then
                            For k = 1 To 4
                                ppx(k) = pppx(k)
                                ppy(k) = pppy(k)
                            Next
                        Else
                            '順番を逆にする
                            For k = 1 To 4
                                ppx(k) = pppx(4 - k + 1)
                                ppy(k) = pppy(4 - k + 1)
                            Next
                        End If
                        '線と面の交点を平面上に投影
                        CoordTool.Observation(CrsX, CrsY, CrsZ, Pp3, V2, V3, Dt)
                        '実際に交わっているか

                        If Not CoordTool.CalcPointIntoRegion(ppx, ppy, V2, V3, False) Then Exit For
                        ' Only the one solid picked by PF is ever examined, so the loop ends after
                        ' it whether the point is inside or not.
                        ChckCg = True
                        Exit For
                    End If
                End If
            End If
        Next

        CheckSolidFaceCoverage = ChckCg


    End Function

    '節点位置座標を集計データへ書き戻す
    Private Shared Function RestoreShukinFromSegment(ByVal CL As Integer, ByVal II As Integer, ByVal JCou As Integer, ByVal GTeiP(,) As GTeityakuStructure) As Boolean

        ' Copies the start and end of column JCou of row II into records 1 and 2 of the main
        ' points of record ShukinNo in JobData.DetailArray(CL), leaving point 3 unchanged. The
        ' copy happens only when the hundreds digit of the code kept in GTeiP(II, 0).STZ equals
        ' II, which holds for every row that BuildGirderSegments filled. Returns whether the copy
        ' was made.
        Dim ChckCg As Boolean = False
        Dim KK As Integer
        Dim JJ As Integer
        Dim SNo As Integer

        KK = CInt(GTeiP(II, 0).STZ)
        SNo = GTeiP(II, JCou).ShukinNo
        JJ = (KK Mod 1000) \ 100

        If JJ = II Then
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(1).x = GTeiP(II, JCou).STX
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(1).y = GTeiP(II, JCou).STY
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(1).z = GTeiP(II, JCou).STZ
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(2).x = GTeiP(II, JCou).ENX
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(2).y = GTeiP(II, JCou).ENY
            JobData.DetailArray(CL).Shukins(SNo).MainPoints(2).z = GTeiP(II, JCou).ENZ
            ChckCg = True
        End If

        RestoreShukinFromSegment = ChckCg

    End Function

    ''' <summary>
    ''' Returns True when the two unit directions have the same Z part within 0.00001 but differ in
    ''' X or Y. For example, (1, 0, 0) and (0, 1, 0) give True, while two equal directions give
    ''' False.
    ''' </summary>
    Private Shared Function AreSegmentsParallel(ByVal st0 As GTeityakuStructure, ByVal en1 As GTeityakuStructure) As Boolean
        Dim UX1, UY1, UZ1 As Double
        Dim UX2, UY2, UZ2 As Double
        Dim CO As Double
        Dim FlagCg As Boolean = False

        Const TINY = 0.00001

        UX1 = st0.ENX - st0.STX
        UY1 = st0.ENY - st0.STY
        UZ1 = st0.ENZ - st0.STZ
        UX2 = en1.ENX - en1.STX
        UY2 = en1.ENY - en1.STY
        UZ2 = en1.ENZ - en1.STZ

        CO = System.Math.Sqrt(System.Math.Pow(UX1, 2) + System.Math.Pow(UY1, 2) + System.Math.Pow(UZ1, 2))
        ' A segment shorter than 0.00001 keeps its raw components, so it compares as a near-zero
        ' vector.
        If Not CO < TINY Then
            UX1 = UX1 / CO
            UY1 = UY1 / CO
            UZ1 = UZ1 / CO
        End If

        CO = System.Math.Sqrt(System.Math.Pow(UX2, 2) + System.Math.Pow(UY2, 2) + System.Math.Pow(UZ2, 2))
        If Not CO < TINY Then
            UX2 = UX2 / CO
            UY2 = UY2 / CO
            UZ2 = UZ2 / CO
        End If

        'Ｚ方向成分が同じで平面方向が異なる場合
        If Math.Abs(UZ1 - UZ2) < TINY And (Not (Math.Abs(UX1 - UX2) < TINY) Or Not (Math.Abs(UY1 - UY2) < TINY)) Then
            ' Opposite horizontal directions also give True, since their X parts differ.
            FlagCg = True
        End If

        Return FlagCg
    End Function

End Class
End Namespace
