Imports GarroLor

Namespace App.Geometry
Partial Friend Class SolidBuilder2

#Region "表示情報①構造物３Ｄエクスポート編"

#Region "3D梁"

    ''' <summary>
    ''' Builds the solids of one placed beam and grows solids with them. The axis from cutStart to
    ''' cutEnd is shifted by the bracing width offset and by half the center-shape height. When
    ''' DiaphragmFlag is set, it can also be cut back to the given planes. The axis is then split
    ''' into a main section plus optional joint sections (codes 2 and 3) and haunch sections (codes
    ''' 4 and 5), each made by the builder for its shape kind. Each joint or haunch section is then
    ''' joined face to face to the section before it, and a short start or end offset folds the
    ''' haunch shape into the main solids.
    ''' </summary>
    Private Shared Sub CutSolidsAtJoints(ByVal hai As FileFormat.GGGHAIxStructure, ByVal sta As FileFormat.GGGSTAxStructure, ByVal KK As Integer, ByVal cutStart As CoordTool.Point3D, ByVal cutEnd As CoordTool.Point3D, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid, Optional ByVal diaBegin As CoordTool.Plane3D = Nothing, Optional ByVal diaEnd As CoordTool.Plane3D = Nothing)
        ''3D梁の立方体を作成する関数
        ''<引数>hai    :配置情報構造体
        ''<引数>sta    :構造体情報構造体
        ''<引数>KK     :配置梁ユニーク番号　1から続く連番（同一タイプの構造体複数配置がある場合に利用）
        ''<引数>cutStart :始点座標
        ''<引数>cutEnd   :終点座標
        ''<引数>solids() :3D梁ポリゴンデータの配列
        ''<引数>diaBegin ：3D梁の接続する壁、柱等に含まれる平面情報（開始側）
        ''<引数>diaEnd   ：3D梁の接続する壁、柱等に含まれる平面情報（終了側）
        ''<履歴><2008.2.27>ハンチ・天端作成追加
        ''       <2011.1.11>変断面対応
        ''       <2014.07.02>ダイアフラム対応時新規追加

        ''計算用変数
        Dim crsX, crsY As Double
        ' pxx1 to pzz3 are the three points that span each joint trim plane, and PxZZc1, PyZZc1,
        ' PzZZc1 and KCZZc1 receive that plane's coefficients. pxx4 and pxx6 hold the moved
        ' vertices in the TypeS "D" joins.
        Dim pxx1, pyy1, pzz1, pxx2, pyy2, pzz2, pxx3, pyy3, pzz3 As Double
        Dim PxZZc1, PyZZc1, PzZZc1, KCZZc1 As Double
        Dim pxx4, pyy4, pzz4 As Double
        Dim pxx6, pyy6, pzz6 As Double

        Dim sectionNo As Integer
        Dim LLF As Integer = 0
        Dim RLF As Integer = 0
        Dim SS As Integer = 0
        ' A value of 0 in vs or ve means no joint section was built on that side, and the join
        ' step tests exactly that. lastSolid starts at 0 rather than at UBound(solids), so the
        ' recorded first indices are right only when solids holds nothing above index 0 on entry.
        Dim lastSolid As Integer = 0
        Dim vs As Integer = 0
        Dim ve As Integer = 0
        Dim vx As Integer = 0
        Dim vxe As Integer = 0
        Dim widthOffset As Double = 0

        ' sectionNo is never reassigned here and goes to every builder as 1.
        sectionNo = 1

        ' A beam whose ends share the same y builds no solids, and solids is returned unchanged.
        If cutStart.y = cutEnd.y Then
            Exit Sub
        End If

        'まず配置軸方向ベクトルを求める
        Dim dx As New CoordTool.Vector3D
        Dim dy As New CoordTool.Vector3D
        Dim dz As New CoordTool.Vector3D

        ' dx and dz are used right below to shift the axis ends, and all three axes go to the
        ' section builders.
        CalcSub.ComputeAlignedFrame(cutStart, cutEnd, dx, dy, dz) 'ローカル座標3軸を取得

        ''''''''''''''''''''''Offset 2010.9.27
        If sta.CenterBracing.e2 > 0.00001 Then
            ' Example: CenterBottomWidth 300 with e2 100 gives 150 - 100 = 50, and e2 -100 gives
            ' -(150 - 100) = -50. An e2 from 0 up to 0.00001 matches neither branch and leaves
            ' widthOffset at 0.
            widthOffset = sta.CenterBottomWidth / 2 - sta.CenterBracing.e2
        ElseIf sta.CenterBracing.e2 < 0 Then
            widthOffset = -(sta.CenterBottomWidth / 2 + sta.CenterBracing.e2)
        End If

        ''''''''オフセットをかけておく'''''''''
        Dim chKYOCK As New CoordTool.Point3D With {.x = cutStart.x, .y = cutStart.y, .z = cutStart.z}
        ' The copies are the input of the two transforms below, whose last three arguments are the
        ' fields of cutStart and cutEnd. Each shift therefore reads the unshifted end while
        ' writing the shifted one.
        Dim CiKYOCK As New CoordTool.Point3D With {.x = cutEnd.x, .y = cutEnd.y, .z = cutEnd.z}

        ' Both ends get the same width and half-height shift, so the axis direction from
        ' ComputeAlignedFrame stays valid for the shifted line.
        CalcSub.TransformPointReversed(chKYOCK.x, chKYOCK.y, chKYOCK.z, -widthOffset, -sta.CShape.HH / 2, dx.x, dx.y, dx.z, dz.x, dz.y, dz.z, cutStart.x, cutStart.y, cutStart.z)
        CalcSub.TransformPointReversed(CiKYOCK.x, CiKYOCK.y, CiKYOCK.z, -widthOffset, -sta.CShape.HH / 2, dx.x, dx.y, dx.z, dz.x, dz.y, dz.z, cutEnd.x, cutEnd.y, cutEnd.z)

        '--------------------------------------------------------------
        'ダイヤフラムと繋ぐ梁の場合
        '--------------------------------------------------------------
        If BasicTool.DevelopmentFlag.DiaphragmFlag Then
            ' pointX receives each crossing and is then copied field by field into the axis end. A
            ' plane passed as Nothing leaves that end as shifted above.
            Dim pointX As New CoordTool.Point3D
            ' With DiaphragmFlag set, each given plane moves that end of the axis to its crossing
            ' with the plane.
            If diaBegin IsNot Nothing AndAlso diaBegin IsNot New CoordTool.Plane3D() Then
                CoordTool.CalcCrossLinePlane(cutStart, cutEnd, diaBegin, pointX)
                cutStart.x = pointX.x : cutStart.y = pointX.y : cutStart.z = pointX.z
            End If
            If diaEnd IsNot Nothing AndAlso diaEnd IsNot New CoordTool.Plane3D() Then
                ' The end cut uses the start point as already trimmed. That point lies on the same
                ' axis, so the line direction used for the end plane does not change.
                CoordTool.CalcCrossLinePlane(cutStart, cutEnd, diaEnd, pointX)
                cutEnd.x = pointX.x : cutEnd.y = pointX.y : cutEnd.z = pointX.z
            End If
        End If

        ' Codes: 1 main section, 2 and 4 start side (LeftLengthS, LShape), 3 and 5 end side
        ' (RightLengthS, RShape). SS never exceeds 5: the main section, plus at most two joints
        ' and two haunches.
        Dim CKKS(5) As Integer

        ' The main section is always entry 1, so it is built before any joint or haunch section,
        ' and the trim and join steps rely on that.
        SS = 1
        CKKS(SS) = 1

        LLF = 0
        RLF = 0

        '''<履歴><2008.3.17>C言語では、Select～Caseはこのようには書けない為修正
        Select Case True
            ' Select Case True takes the first true case. A positive offset shorter than the start
            ' haunch gives only the main section and the start haunch, and the joint lengths are
            ' zeroed so no joint trim runs. Example: DeLengS 200 with LeftLengthS 500 gives CKKS =
            ' 1, 4.
            Case (hai.DeLengS > 0 And Math.Abs(hai.DeLengS) < sta.LeftLengthS) 'OK
                SS = SS + 1
                CKKS(SS) = 4
                hai.Joint.SL = 0
                hai.Joint.EL = 0
            ' This mirrors the start case for a negative offset, compared by its absolute value.
            ' Example: DeLengS -200 with RightLengthS 500 gives CKKS = 1, 5.
            Case (hai.DeLengS < 0 And Math.Abs(hai.DeLengS) < sta.RightLengthS)
                SS = SS + 1
                CKKS(SS) = 5
                hai.Joint.SL = 0
                hai.Joint.EL = 0
            Case Else
                '同時配置を行うものの処理追加
                If hai.Joint.SL > 0 And hai.Joint.SL > sta.LeftLengthS Then ' 20070507
                    SS = SS + 1
                    CKKS(SS) = 2
                    ' LLF and RLF are set only in this branch and keep the last start-side and
                    ' end-side code. The later AdjustSolidPoints call runs for that section alone.
                    LLF = 2
                End If
                If hai.Joint.EL > 0 And hai.Joint.EL > sta.RightLengthS Then '  20070507
                    SS = SS + 1
                    CKKS(SS) = 3
                    RLF = 3
                End If

                ' With no offset, each haunch with a positive length is added. Together with both
                ' joints this gives the fullest order, CKKS = 1, 2, 3, 4, 5.
                If hai.DeLengS = 0 Then
                    If sta.LeftLengthS > 0 Then
                        SS = SS + 1
                        CKKS(SS) = 4
                        LLF = 4
                    End If

                    If sta.RightLengthS > 0 Then
                        SS = SS + 1
                        CKKS(SS) = 5
                        RLF = 5
                    End If
                Else '鉄骨梁の基本スペースオフセットがある場合の処理　2007.8.29
                    ' A nonzero offset reaches this point only when it is at least as long as the
                    ' haunch on its side. Only the haunch on the side of the offset's sign is
                    ' added. Example: DeLengS 600 with both haunch lengths 500 adds code 4 alone.
                    If hai.DeLengS > 0 And sta.LeftLengthS > 0 Then
                        SS = SS + 1
                        CKKS(SS) = 4
                        LLF = 4
                    End If
                    If hai.DeLengS < 0 And sta.RightLengthS > 0 Then
                        SS = SS + 1
                        CKKS(SS) = 5
                        RLF = 5
                    End If
                End If
        End Select

        lastSolid = 0
        vs = 0
        ve = 0
        vx = 0
        vxe = 0

        ' These are the shifted and cut axis ends. They are not changed inside the loop, so every
        ' section measures its own ends from them.
        Dim xS As Double = cutStart.x
        Dim yS As Double = cutStart.y
        Dim zS As Double = cutStart.z
        Dim xE As Double = cutEnd.x
        Dim yE As Double = cutEnd.y
        Dim zE As Double = cutEnd.z
        ''計算用変数
        Dim posiS As New CoordTool.Point3D(xS, yS, zS)
        Dim posiE As New CoordTool.Point3D(xE, yE, zE)
        ' Sections run in CKKS order, so joint sections (2, 3) are always built before haunch
        ' sections (4, 5). That keeps vs and ve set by the time a haunch picks its join source.
        For i As Integer = 1 To SS
            Dim kei As String = ""
            Dim [STEP] As Integer = 0
            Dim KA As Double = 0
            Dim X1, N, J As Integer
            Select Case CKKS(i)
                Case 1
                    kei = SCLib4.RemoveSpaces(sta.CShape.KEI)
                    ' STEP 3 is used only when the main section is the sole section.
                    If SS = 1 Then
                        [STEP] = 3
                    Else
                        [STEP] = 0
                    End If
                    ' A "DM" center shape is built with the kind of the end shape on that side.
                    If kei = "DM" Then
                        kei = SCLib4.RemoveSpaces(sta.LShape.KEI)
                    End If
                    ' The main section is shortened at each end by the larger of the haunch and
                    ' joint lengths. Example: LeftLengthS 500 and Joint.SL 800 move the start 800
                    ' toward the end.
                    If sta.LeftLengthS > 0 Or hai.Joint.SL > 0 Then
                        If sta.LeftLengthS > hai.Joint.SL Then
                            KA = sta.LeftLengthS
                        Else
                            KA = hai.Joint.SL
                        End If
                        CoordTool.CalcMove3D(xS, yS, zS, xS, yS, zS, xE, yE, zE, KA, posiS.x, posiS.y, posiS.z)
                    End If
                    ' When neither length is positive, posiE stays at the untrimmed end.
                    If sta.RightLengthS > 0 Or hai.Joint.EL > 0 Then '20070507fan
                        If sta.RightLengthS > hai.Joint.EL Then
                            KA = sta.RightLengthS
                        Else
                            KA = hai.Joint.EL
                        End If
                        CoordTool.CalcMove3D(xE, yE, zE, xE, yE, zE, xS, yS, zS, KA, posiE.x, posiE.y, posiE.z)
                    End If

                ' A start joint section keeps the untrimmed end. When a start haunch exists, its
                ' start moves LeftLengthS along the axis and STEP drops to 0; otherwise it keeps
                ' STEP 1 and the untrimmed start.
                Case 2

                    kei = SCLib4.RemoveSpaces(sta.CShape.KEI)
                    ' vs, ve, vx and vxe record the first solid index of the joint and haunch
                    ' sections. They are later used to join the faces between sections.
                    vs = lastSolid + 1
                    [STEP] = 1
                    If kei = "DM" Then
                        kei = SCLib4.RemoveSpaces(sta.LShape.KEI)
                    End If
                    If sta.LeftLengthS > 0 Then
                        CoordTool.CalcMove3D(xS, yS, zS, xS, yS, zS, xE, yE, zE, sta.LeftLengthS, posiS.x, posiS.y, posiS.z)
                        [STEP] = 0
                    End If
                ' This mirrors the start joint for the end: it uses RShape for a "DM" center
                ' shape, STEP 2 and RightLengthS.
                Case 3

                    kei = SCLib4.RemoveSpaces(sta.CShape.KEI)
                    ve = lastSolid + 1
                    [STEP] = 2
                    If kei = "DM" Then
                        kei = SCLib4.RemoveSpaces(sta.RShape.KEI)
                    End If
                    If sta.RightLengthS > 0 Then  '20070507
                        CoordTool.CalcMove3D(xE, yE, zE, xE, yE, zE, xS, yS, zS, sta.RightLengthS, posiE.x, posiE.y, posiE.z)
                        [STEP] = 0
                    End If
                ' A haunch section is built over the full untrimmed axis with its end shape's
                ' kind. STEP 1 here and STEP 2 for the end haunch tell the builder which side it
                ' is.
                Case 4
                    kei = SCLib4.RemoveSpaces(sta.LShape.KEI)
                    vx = lastSolid + 1
                    [STEP] = 1
                Case 5
                    kei = SCLib4.RemoveSpaces(sta.RShape.KEI)
                    vxe = lastSolid + 1
                    [STEP] = 2
            End Select

            ' A kind not listed here adds no solids, so lastSolid stays where the previous section
            ' left it.
            Select Case kei
                Case "HY", "BH", "SH", "H"
                    CreateVerticalSectionSolids(hai, sta, posiS, posiE, dx, dy, dz, sectionNo, CKKS(i), [STEP], solids, KK) '2005.9.29
                Case "C"
                    CreateHorizontalSectionSolids(hai, sta, posiS, posiE, dx, dy, dz, sectionNo, CKKS(i), [STEP], solids, KK)
                Case "B"
                    AddSectionSolids(hai, sta, posiS, posiE, dx, dy, dz, sectionNo, CKKS(i), [STEP], solids, KK) '2005.9.29
                Case "P"
                    ' The plane-polygon builder receives neither the axis frame, the STEP value
                    ' nor KK.
                    Call AddSectionPlanePolygons(hai, sta, posiS, posiE, sectionNo, CKKS(i), solids)
            End Select

            ' After every pass, lastSolid holds the highest index in solids. The next section records lastSolid + 1 as
            ' its first solid.
            lastSolid = UBound(solids)

            ' This runs only for the main section. The offset branches zero both joint lengths, so
            ' it never runs after them.
            If CKKS(i) = 1 And (hai.Joint.SL > 0 Or hai.Joint.EL > 0) Then
                Dim N0 As Integer = lastSolid - 1 '最後のルーバー面を代入

                ' The trim runs only when points 4 and 8 differ in Z, so a level main section
                ' keeps its ends. Index lastSolid - 1 assumes the last section added three solids at lastSolid - 2
                ' to lastSolid.
                If kei <> "P" AndAlso solids(N0).Points(4).z <> solids(N0).Points(8).z Then
                    Dim zz As Double

                    If hai.Joint.SL > 0 And sta.LeftLengthS < hai.Joint.SL Then
                        ' zz is also the z output of every CalcCrossLinePlane call below. This
                        ' first value only sets the height of the plane point.
                        zz = solids(N0).Points(4).z
                        ' The cut plane passes through a point found by moving Joint.SL
                        ' horizontally along the 4 to 8 edge at the height of point 4. It spans
                        ' the directions 4 to 3 and 4 to 1, and the 1000 is only the length used
                        ' to place the two spanning points.
                        CoordTool.CalcMove3D(xS, yS, zz, solids(N0).Points(4).x, solids(N0).Points(4).y, zz, solids(N0).Points(8).x, solids(N0).Points(8).y, zz, hai.Joint.SL, pxx1, pyy1, pzz1)
                        CoordTool.CalcMove3D(pxx1, pyy1, pzz1, solids(N0).Points(4).x, solids(N0).Points(4).y, solids(N0).Points(4).z, solids(N0).Points(3).x, solids(N0).Points(3).y, solids(N0).Points(3).z, 1000, pxx2, pyy2, pzz2)
                        CoordTool.CalcMove3D(pxx1, pyy1, pzz1, solids(N0).Points(4).x, solids(N0).Points(4).y, solids(N0).Points(4).z, solids(N0).Points(1).x, solids(N0).Points(1).y, solids(N0).Points(1).z, 1000, pxx3, pyy3, pzz3)
                        ' The three points become the plane coefficients that CalcCrossLinePlane
                        ' takes in the loop below.
                        Call CoordTool.CalcMartinNewell(pxx1, pyy1, pzz1, pxx2, pyy2, pzz2, pxx3, pyy3, pzz3, PxZZc1, PyZZc1, PzZZc1, KCZZc1)

                        For wwh As Integer = lastSolid - 2 To lastSolid '2015.7.16
                            For wwj As Integer = 1 To 4 ' 20070620
                                ' Each start vertex slides along its own edge toward the matching
                                ' end vertex until it meets the plane. A return of -1 means no
                                ' crossing, and the vertex stays where it was.
                                If CoordTool.CalcCrossLinePlane(solids(wwh).Points(wwj).x, solids(wwh).Points(wwj).y, solids(wwh).Points(wwj).z, solids(wwh).Points(wwj + 4).x, solids(wwh).Points(wwj + 4).y, solids(wwh).Points(wwj + 4).z, PxZZc1, PyZZc1, PzZZc1, KCZZc1, crsX, crsY, zz) <> -1 Then
                                    solids(wwh).Points(wwj).x = crsX
                                    solids(wwh).Points(wwj).y = crsY
                                    ' zz here is the z that CalcCrossLinePlane returned for this
                                    ' vertex, not the height set before the plane was built.
                                    solids(wwh).Points(wwj).z = zz
                                End If
                            Next
                        Next
                    End If
                    ' The end trim likewise runs only when the joint reaches past the haunch.
                    ' Example: Joint.EL 800 with RightLengthS 500 trims. Joint.EL 400 does not,
                    ' because the main section was already shortened by 500.
                    If hai.Joint.EL > 0 And sta.RightLengthS < hai.Joint.EL Then
                        zz = solids(N0).Points(8).z

                        ' This mirrors the start trim with points 8, 7 and 5 and distance
                        ' Joint.EL, and slides vertices 5 to 8 back toward 1 to 4.
                        CoordTool.CalcMove3D(xE, yE, zz, solids(N0).Points(8).x, solids(N0).Points(8).y, zz, solids(N0).Points(4).x, solids(N0).Points(4).y, zz, hai.Joint.EL, pxx1, pyy1, pzz1)
                        CoordTool.CalcMove3D(pxx1, pyy1, pzz1, solids(N0).Points(8).x, solids(N0).Points(8).y, solids(N0).Points(8).z, solids(N0).Points(7).x, solids(N0).Points(7).y, solids(N0).Points(7).z, 1000, pxx2, pyy2, pzz2)
                        CoordTool.CalcMove3D(pxx1, pyy1, pzz1, solids(N0).Points(8).x, solids(N0).Points(8).y, solids(N0).Points(8).z, solids(N0).Points(5).x, solids(N0).Points(5).y, solids(N0).Points(5).z, 1000, pxx3, pyy3, pzz3)
                        Call CoordTool.CalcMartinNewell(pxx1, pyy1, pzz1, pxx2, pyy2, pzz2, pxx3, pyy3, pzz3, PxZZc1, PyZZc1, PzZZc1, KCZZc1)

                        For wwh As Integer = lastSolid - 2 To lastSolid '2015.7.16
                            For wwj As Integer = 5 To 8 ' 20070620
                                If CoordTool.CalcCrossLinePlane(solids(wwh).Points(wwj).x, solids(wwh).Points(wwj).y, solids(wwh).Points(wwj).z, solids(wwh).Points(wwj - 4).x, solids(wwh).Points(wwj - 4).y, solids(wwh).Points(wwj - 4).z, PxZZc1, PyZZc1, PzZZc1, KCZZc1, crsX, crsY, zz) <> -1 Then
                                    solids(wwh).Points(wwj).x = crsX
                                    solids(wwh).Points(wwj).y = crsY
                                    solids(wwh).Points(wwj).z = zz
                                End If
                            Next
                        Next
                    End If
                End If
            End If

            ' CalcMove3D wrote into posiS and posiE, so the next pass starts again from the
            ' trimmed axis ends.
            posiS = New CoordTool.Point3D(xS, yS, zS)
            posiE = New CoordTool.Point3D(xE, yE, zE)

            '1.開始面の必要性の有無確認
            X1 = 1

            '  2.条件分岐
            Select Case CKKS(i)
                ' J 1 marks a start-side join and J 2 an end-side join. N is the first solid of
                ' the section being joined.
                Case 2
                    J = 1
                    ')この場合の継手板は、開始面に対して、部材の終点側の為、終端ページを設定
                    N = vs
                Case 3
                    J = 2
                    N = ve
                ' A start haunch takes its face from the start joint section when one was built,
                ' otherwise from the main section at index 1.
                Case 4
                    J = 1
                    N = vx
                    If vs > 0 Then
                        X1 = vs
                    End If
                Case 5
                    J = 2
                    N = vxe
                    If ve > 0 Then
                        X1 = ve
                    End If
                ' The main section is never joined to anything.
                Case Else
                    J = 0
                    X1 = 0
                    N = 0
            End Select
            If J > 0 Then
                Dim CX(0, 0) As Double
                Dim CY(0, 0) As Double
                Dim CZ(0, 0) As Double
                Dim S As Integer = 0
                ' Solids per section: 4 for "B", 2 for "P", 3 otherwise. S drives how many solids
                ' are joined below.
                If kei = "B" Then
                    ' The index range covers the S solids of the source section starting at X1.
                    Call BuildElementCoordinates(X1, X1 + 3, solids, CX, CY, CZ, kei, "G") '2005.9.29
                    S = 4
                ElseIf kei = "P" Then
                    Call BuildElementCoordinates(X1, X1 + 1, solids, CX, CY, CZ, kei, "G") '2005.9.29
                    S = 2
                Else
                    Call BuildElementCoordinates(X1, X1 + 2, solids, CX, CY, CZ, kei, "G") '2005.9.29
                    S = 3
                End If
                Dim Ush As Double
                Dim Ueh As Double

                ' Ush is the height of the source section and Ueh the height of the section being
                ' joined. Example: 600 and 800 give Fch = 200.
                Ush = Math.Abs(solids(X1).Points(3).z - solids(X1).Points(1).z)
                Ueh = Math.Abs(solids(N).Points(3).z - solids(N).Points(1).z)
                '   2006.6.14
                Dim Fch As Double
                Fch = Ueh - Ush
                Dim ML As Integer '2007.11.19
                ' ML pairs source solid X1 + ML with target solid N + ML. S comes from the
                ' target's kind, so both sections are assumed to hold the same number of solids.
                For ML = 0 To S - 1
                    Dim MLL As Integer ' 2007.11.19
                    Dim MN As Integer ' 2007.11.19
                    MLL = X1 + ML ' 2007.11.19
                    MN = N + ML ' 2007.11.19

                    If J = 1 Then
                        ' For TypeS "D", the end face is rebuilt by stretching from the opposite
                        ' face by KA instead of copying. Example: Joint.SL 800 and LeftLengthS 500
                        ' give KA = 300.
                        If sta.TypeS = "D" Then '2014/9/2
                            '仮対応　GRとして配置した場合、BとPは、最低限の機能ではないために表示崩れが起きる可能性がある
                            For WH As Integer = 5 To 8
                                Dim px1 As Double = solids(MN).Points(WH - 4).x
                                Dim py1 As Double = solids(MN).Points(WH - 4).y
                                Dim pz1 As Double = solids(MN).Points(WH - 4).z
                                Dim px2 As Double = solids(MN).Points(WH).x
                                Dim py2 As Double = solids(MN).Points(WH).y
                                Dim pz2 As Double = solids(MN).Points(WH).z
                                ' KA is the length kept between the two faces. For code 2 it is
                                ' the part of the joint beyond the haunch, and LeftLengthS when
                                ' there is no joint.
                                If CKKS(i) = 2 Then
                                    If hai.Joint.SL > 0 Then
                                        ' 2006.6.14
                                        KA = hai.Joint.SL - sta.LeftLengthS
                                    Else
                                        KA = sta.LeftLengthS
                                    End If
                                ElseIf CKKS(i) = 4 Then
                                    ' Example: with no start joint section and Joint.SL 0, KA is
                                    ' LeftLengthS, say 500. When a joint section exists, the
                                    ' haunch keeps its own length.
                                    If vs = 0 Then
                                        If hai.Joint.SL <= sta.LeftLengthS Then
                                            KA = sta.LeftLengthS
                                        Else
                                            KA = hai.Joint.SL - sta.LeftLengthS
                                        End If
                                    Else
                                        KA = sta.LeftLengthS
                                    End If
                                End If

                                ' Each end vertex 5 to 8 is placed KA from its start vertex along
                                ' that edge. Example: KA 300 puts point 5 300 from point 1, in the
                                ' direction it had before.
                                CoordTool.CalcMove3D(px1, py1, pz1, px1, py1, pz1, px2, py2, pz2, KA, pxx4, pyy4, pzz4)

                                solids(MN).Points(WH).x = pxx4
                                solids(MN).Points(WH).y = pyy4
                                solids(MN).Points(WH).z = pzz4
                            Next
                        Else
                            ' A "P" section joins through one point: target point 2 takes the
                            ' source's point 1.
                            If S = 2 Then
                                Dim WH As Integer = 2
                                solids(MN).Points(WH).x = solids(MLL).Points(WH - 1).x
                                solids(MN).Points(WH).y = solids(MLL).Points(WH - 1).y
                                solids(MN).Points(WH).z = solids(MLL).Points(WH - 1).z
                            Else
                                ' The start-side section's end face (points 5 to 8) is set onto
                                ' the source's start face (points 1 to 4), so the two solids meet
                                ' without a gap.
                                For WH As Integer = 5 To 8
                                    solids(MN).Points(WH).x = solids(MLL).Points(WH - 4).x
                                    solids(MN).Points(WH).y = solids(MLL).Points(WH - 4).y
                                    solids(MN).Points(WH).z = solids(MLL).Points(WH - 4).z
                                Next
                            End If

                            ' Only three-solid kinds are reshaped by height, one rule per solid.
                            If S = 3 Then
                                Select Case ML  ' 2006.6.14
                                    Case 0
                                        '面が開始面のとき始点４頂点(5-8)の移動
                                        CoordTool.CalcMove3D(solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, Ueh, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, Ueh, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z)

                                    Case 1
                                        '頂点または面を逆順にする場合の頂点移動
                                        CoordTool.CalcMove3D(solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, Ueh, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, Ueh, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z)

                                    Case 2
                                        ' Each end vertex of the third solid moves Fch toward its
                                        ' partner, one after another. Example: Fch 200 on a
                                        ' 600-long 5 to 8 edge moves 5 by 200, then 8 by 200
                                        ' toward the new 5, which leaves 200. A negative Fch moves
                                        ' them apart.
                                        CoordTool.CalcMove3D(solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, Fch, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, Fch, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z, solids(MN).Points(6).x, solids(MN).Points(6).y, solids(MN).Points(6).z, Fch, solids(MN).Points(7).x, solids(MN).Points(7).y, solids(MN).Points(7).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z, solids(MN).Points(5).x, solids(MN).Points(5).y, solids(MN).Points(5).z, Fch, solids(MN).Points(8).x, solids(MN).Points(8).y, solids(MN).Points(8).z)
                                End Select
                            End If
                        End If
                    Else
                        ' This mirrors the start side: start vertices 1 to 4 are placed KA from
                        ' end vertices 5 to 8.
                        If sta.TypeS = "D" Then '2014/9/2
                            ' 2006.6.14
                            For WH As Integer = 1 To 4
                                Dim px1 As Double = solids(MN).Points(WH + 4).x
                                Dim py1 As Double = solids(MN).Points(WH + 4).y
                                Dim pz1 As Double = solids(MN).Points(WH + 4).z
                                Dim px2 As Double = solids(MN).Points(WH).x
                                Dim py2 As Double = solids(MN).Points(WH).y
                                Dim pz2 As Double = solids(MN).Points(WH).z
                                ' Example: Joint.EL 800 with RightLengthS 500 gives KA = 300, and
                                ' without an end joint KA is RightLengthS.
                                If CKKS(i) = 3 Then ' 2007.10.31
                                    If hai.Joint.EL > 0 Then
                                        ' 2006.6.14
                                        KA = hai.Joint.EL - sta.RightLengthS
                                    Else
                                        KA = sta.RightLengthS
                                    End If
                                ElseIf CKKS(i) = 5 Then
                                    If ve = 0 Then  '2007.10.31
                                        If hai.Joint.EL <= sta.RightLengthS Then
                                            KA = sta.RightLengthS
                                        Else
                                            KA = hai.Joint.EL - sta.RightLengthS
                                        End If
                                    Else
                                        KA = sta.RightLengthS
                                    End If
                                End If

                                ' Each start vertex lands KA from its end vertex along the edge,
                                ' in the direction it had before.
                                CoordTool.CalcMove3D(px1, py1, pz1, px1, py1, pz1, px2, py2, pz2, KA, pxx6, pyy6, pzz6)

                                solids(MN).Points(WH).x = pxx6
                                solids(MN).Points(WH).y = pyy6
                                solids(MN).Points(WH).z = pzz6
                            Next
                        Else
                            ' A "P" section joins through one point: target point 1 takes the
                            ' source's point 2.
                            If S = 2 Then
                                Dim WH As Integer = 1
                                solids(MN).Points(WH).x = solids(MLL).Points(WH + 1).x
                                solids(MN).Points(WH).y = solids(MLL).Points(WH + 1).y
                                solids(MN).Points(WH).z = solids(MLL).Points(WH + 1).z
                            Else
                                ' The end-side mirror copies points 5 to 8 of the source into
                                ' points 1 to 4 of the section being joined.
                                For WH As Integer = 1 To 4
                                    solids(MN).Points(WH).x = solids(MLL).Points(WH + 4).x
                                    solids(MN).Points(WH).y = solids(MLL).Points(WH + 4).y
                                    solids(MN).Points(WH).z = solids(MLL).Points(WH + 4).z
                                Next
                            End If
                            '
                            If S = 3 Then
                                ' These mirror the start-side reshaping on the start face: 2 to 3
                                ' and 1 to 4 get length Ueh, then 4 to 1 and 3 to 2, then all four
                                ' vertices move Fch toward their partners.
                                Select Case ML
                                    Case 0
                                        CoordTool.CalcMove3D(solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, Ueh, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, Ueh, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z)
                                    Case 1
                                        CoordTool.CalcMove3D(solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, Ueh, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, Ueh, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z)
                                    Case 2
                                        CoordTool.CalcMove3D(solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, Fch, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, Fch, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z, solids(MN).Points(2).x, solids(MN).Points(2).y, solids(MN).Points(2).z, Fch, solids(MN).Points(3).x, solids(MN).Points(3).y, solids(MN).Points(3).z)
                                        CoordTool.CalcMove3D(solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z, solids(MN).Points(1).x, solids(MN).Points(1).y, solids(MN).Points(1).z, Fch, solids(MN).Points(4).x, solids(MN).Points(4).y, solids(MN).Points(4).z)
                                End Select
                            End If
                        End If
                    End If
                Next

                CX = Nothing
                CY = Nothing
                CZ = Nothing

                ' UBound(solids) at this point is the last solid of the current section, so the
                ' range N to UBound covers just this section.
                If CKKS(i) = LLF Then
                    AdjustSolidPoints(hai, 1, N, UBound(solids), solids, 2)
                End If
                If CKKS(i) = RLF Then
                    AdjustSolidPoints(hai, 2, N, UBound(solids), solids, 4)
                End If

            End If
        Next i

        ' This fold-in assumes three solids per section, so center kinds "B" and "P" skip it.
        If SCLib4.RemoveSpaces(sta.CShape.KEI) <> "B" AndAlso SCLib4.RemoveSpaces(sta.CShape.KEI) <> "P" Then
            '2005.9.29
            Dim handan3D As Integer = 0

            ' This test uses < like the branch choice above, so the copy runs only when that
            ' choice built the end section right after the body.
            If hai.DeLengS > 0 And Math.Abs(hai.DeLengS) < sta.LeftLengthS Then
                ' handan3D 3 matches the CKKS = 1, 4 order and 4 matches 1, 5. In both, the main
                ' section sits at 1 to 3 and the haunch at 4 to 6 when solids started with nothing
                ' above index 0.
                handan3D = 3
            ElseIf hai.DeLengS < 0 And Math.Abs(hai.DeLengS) < sta.RightLengthS Then
                handan3D = 4
            End If

            If handan3D <> 0 Then '片方でも配置オフセットをくくっていれば処理しない
                'オフセットをかけた斜材の立方体をコピーする
                For SN As Integer = 4 To 6
                    Select Case handan3D
                        Case 3
                            ' Each haunch solid takes the end face (points 5 to 8) of the main
                            ' solid three places before it. Case 4 copies the start face, points 1
                            ' to 4, instead.
                            For j As Integer = 5 To 8
                                ''立方体の始点面をコピー
                                solids(SN).Points(j).x = solids(SN - 3).Points(j).x
                                solids(SN).Points(j).y = solids(SN - 3).Points(j).y
                                solids(SN).Points(j).z = solids(SN - 3).Points(j).z  '2005.9.30
                            Next
                        Case 4
                            For j As Integer = 1 To 4
                                ''立方体の始点面をコピー
                                solids(SN).Points(j).x = solids(SN - 3).Points(j).x
                                solids(SN).Points(j).y = solids(SN - 3).Points(j).y
                                solids(SN).Points(j).z = solids(SN - 3).Points(j).z  '2005.9.30
                            Next
                    End Select
                Next

                ' ReDim solids(3) below has no Preserve and drops every solid. The deep copy into B
                ' keeps the points that are read back after it.
                Dim B(UBound(solids)) As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid 'ローカル変数：一時避難用配列宣言
                For SN As Integer = 1 To UBound(solids)
                    B(SN) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = solids(SN).PointNum,
                        .PointFlag = solids(SN).PointFlag,
                        .PointNot = solids(SN).PointNot}
                    ReDim B(SN).Points(UBound(solids(SN).Points))
                    For Y As Integer = 1 To UBound(solids(SN).Points)
                        B(SN).Points(Y) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = solids(SN).Points(Y).x, .y = solids(SN).Points(Y).y, .z = solids(SN).Points(Y).z}
                    Next
                Next

                ReDim solids(3)

                For SN As Integer = 1 To 3 ''終端の断面は考慮しない
                    solids(SN) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = B(SN).PointNum,
                        .PointFlag = B(SN).PointFlag,
                        .PointNot = B(SN).PointNot}
                    ReDim solids(SN).Points(UBound(B(SN).Points))
                    For Y As Integer = 1 To UBound(B(SN).Points)
                        ' Points come from B(SN + 3), the haunch solids 4 to 6, while PointNum,
                        ' PointFlag and PointNot come from B(SN). solids ends holding only indices 1 to
                        ' 3, and index 0 stays unused.
                        solids(SN).Points(Y) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = B(SN + 3).Points(Y).x, .y = B(SN + 3).Points(Y).y, .z = B(SN + 3).Points(Y).z}
                    Next
                Next
            End If
        End If ''2005.9.29

        ''<履歴><2008.12.2>ダイアフラム部材の継手板ポリゴンを非表示
        For i As Integer = 1 To SS
            Select Case CKKS(i)
                Case 1, 2, 3
                    If SCLib4.RemoveSpaces(sta.CShape.KEI) = "DM" Then
                        For N1 As Integer = ((i * 3) - 2) To i * 3
                            solids(N1).PointNot = True
                        Next
                    End If
            End Select
        Next

    End Sub

#End Region

#End Region


End Class
End Namespace
