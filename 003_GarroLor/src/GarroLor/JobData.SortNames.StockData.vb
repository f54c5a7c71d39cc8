' Sorts a 1-based array of member names in place and declares StockData, a record of public job
' fields that all get defined starting values. SortAndGroupItems calls SplitLeadingText to find
' the text before each name's first digit. It gathers names into blocks by that text, in the order
' the blocks first appear. It then calls QuickSortWithIndex to order each block by a fixed-width
' key of letters, number and suffix. Finally it rebuilds the array from the resulting index list,
' optionally reversed. Index 0 of the name arrays is never used as an item; items live at 1 to
' UBound.
Imports SCLib4

Namespace GarroLor
    Partial Public Class JobData

        '部材名を冒頭の文字列ごとにまとめて符号順に並べ替える
        Private Shared Sub SortAndGroupItems(ByRef names() As String, Optional ByVal Reverse As Boolean = False)
            ' Example: {_, "G2", "C1", "G10"} groups to G2, G10, C1, because prefixes keep
            ' first-appearance order. Sorting within each group by number then returns G2, G10,
            ' C1, and with Reverse it returns C1, G10, G2. An array with UBound 0 passes through
            ' every loop without change.
            Dim original(), prefixes() As String
            Dim prefixIds() As Integer
            Dim i, j, k, cnt, m, pos As Integer
            Dim prefix As String = ""
            Dim work(), grouped() As String
            Dim used() As Boolean
            Dim groupNames(0) As String
            Dim groupIds(0) As Integer
            ' original keeps the input order, filled from index 1 like names.
            ReDim original(UBound(names))
            Dim result() As String
            Dim order() As Integer

            For i = 1 To UBound(names)
                original(i) = names(i)
            Next i

            '冒頭の文字列の一覧を作る
            ReDim prefixes(0)
            ReDim prefixIds(0)
            For i = 1 To UBound(names)
                k = SplitLeadingText(names(i), prefix)
                For j = 1 To UBound(prefixes)
                    If prefixes(j) = prefix Then Exit For
                Next j
                If j > UBound(prefixes) Then
                    j = UBound(prefixes) + 1
                    ReDim Preserve prefixes(j)
                    prefixes(j) = prefix
                    ReDim Preserve prefixIds(j)
                    ' prefixes has just been grown to j, so each prefixIds entry equals its own
                    ' index.
                    prefixIds(j) = UBound(prefixes)
                End If
            Next i

            If UBound(prefixes) > 0 Then
                ReDim work(UBound(prefixes))
                ' Because prefixIds(k) equals k, this copy through work leaves prefixes in
                ' first-appearance order.
                For k = 1 To UBound(prefixes)
                    work(k) = prefixes(prefixIds(k))
                Next k
                For k = 1 To UBound(prefixes)
                    prefixes(k) = work(k)
                Next k

                '冒頭の文字列ごとにまとめる
                ReDim grouped(UBound(names))
                cnt = 0
                ' The outer loop runs over prefixes and the inner over names, so names sharing a
                ' prefix become contiguous and keep their input order inside the block. Every
                ' name's prefix is in the list, so exactly UBound(names) slots of grouped are
                ' filled.
                For j = 1 To UBound(prefixes)
                    For i = 1 To UBound(names)
                        k = SplitLeadingText(names(i), prefix)
                        If prefix = prefixes(j) Then
                            cnt = cnt + 1
                            grouped(cnt) = names(i)
                        End If
                    Next i
                Next j
                For k = 1 To UBound(names)
                    names(k) = grouped(k)
                Next k
                work = Nothing
                grouped = Nothing
            End If

            'まとめた中で符号順に並べる
            ReDim order(0)
            ' used marks names already taken by a group, so no index is collected twice.
            ReDim used(UBound(names))
            For k = 1 To UBound(prefixes)
                ReDim groupNames(0)
                ReDim groupIds(0)
                ' Indices j refer to the grouped names, not the input order. groupNames and
                ' groupIds grow together, so slot m of one matches slot m of the other.
                For j = 1 To UBound(names)
                    If Not used(j) Then
                        cnt = SplitLeadingText(names(j), prefix)
                        If prefix = prefixes(k) Then
                            used(j) = True
                            ReDim Preserve groupNames(UBound(groupNames) + 1)
                            ReDim Preserve groupIds(UBound(groupIds) + 1)
                            groupNames(UBound(groupNames)) = names(j)
                            groupIds(UBound(groupIds)) = j
                        End If
                    End If
                Next j
                If UBound(groupNames) > 0 Then
                    ' QuickSortWithIndex reorders groupIds by the keys built from groupNames and
                    ' leaves groupNames itself in place, so the sorted order is read from
                    ' groupIds.
                    QuickSortWithIndex(groupNames, groupIds)
                    pos = UBound(order)
                    ' order grows by the group size and receives this group's indices after those
                    ' of earlier groups, keeping the groups in prefix order.
                    ReDim Preserve order(pos + UBound(groupIds))
                    For m = 1 To UBound(groupIds)
                        order(pos + m) = groupIds(m)
                    Next m
                Else
                    pos = UBound(order)
                    ReDim Preserve order(pos + 1)
                    order(pos + 1) = prefixIds(k)
                End If
            Next k

            ReDim groupNames(0)
            ReDim groupIds(0)
            ReDim used(0)

            'ソート順IDに従って並べる
            ReDim result(UBound(names))
            ' order(i) is the position in the grouped names of the i-th item. With Reverse, the
            ' whole sequence, group order included, is written from the end.
            If Reverse = False Then
                For i = 1 To UBound(names)
                    result(i) = names(order(i))
                Next i
            Else
                For i = 1 To UBound(names)
                    result(UBound(names) - i + 1) = names(order(i))
                Next i
            End If

            ReDim order(UBound(names))
            For i = 1 To UBound(result)
                For k = 1 To UBound(original)
                    If result(i) = original(k) Then
                        order(i) = k
                        Exit For
                    End If
                Next k
            Next i

            ' names is overwritten only here, so every read through order above sees the grouped
            ' array unchanged.
            For i = 1 To UBound(names)
                names(i) = result(i)
            Next i
        End Sub

        '   names を キーとして ids を追従
        Private Shared Sub QuickSortWithIndex(ByRef names() As String, ByRef ids() As Integer)
            ' n is the last used index; an array with UBound 0 holds no items and is left alone.
            ' ids must reach at least index n, since it is permuted in step with the keys.
            Dim n As Integer = UBound(names)
            If n <> 0 Then
                ' x runs from 0 to n+1, so each segment can borrow x(left-1) and x(right+1) as
                ' boundary slots.
                Dim x(n + 1) As String  ' names用作業配列
                Dim tx(1) As String
                Dim i As Integer
                Dim tmp, Ts, tmp1, tmp2, ch As String
                Dim left, right, sn As Integer
                Dim s() As Integer
                Dim p, q As Integer

                For i = 1 To n
                    ' Each key has three fixed-width parts. First comes the leading run of
                    ' characters not below "A", padded or cut to 7. Next, the following run below
                    ' "A" becomes a number with six zero-padded digits. Last, the remainder is
                    ' padded or cut to 7. Example: "C12A" gives "C" plus six spaces, "000012",
                    ' then "A" plus six spaces, so "C2" (000002) sorts before "C12" (000012).
                    tmp = SCLib4.RemoveSpaces(names(i))
                    Ts = ""
                    tmp1 = "" ' numeric text part
                    tmp2 = "" ' alpha char part
                    For left = 1 To Len(tmp)
                        ch = Mid(tmp, left, 1)
                        If ch < "A" Then Exit For  ' numeric? done.
                        Ts = Ts & ch
                    Next

                    ' When the first loop ends without Exit For, left is Len(tmp)+1, so this loop
                    ' and the Mid below yield empty parts.
                    For left = left To Len(tmp)
                        ch = Mid(tmp, left, 1)
                        If ch >= "A" Then Exit For  ' alpha! done.
                        tmp1 = tmp1 & ch
                    Next

                    tmp2 = Mid(tmp, left)
                    ' Parts longer than 7 characters are cut, so names that differ only past that
                    ' point get equal keys. Their relative order after the sort is then not fixed.
                    x(i) = Mid(Ts & Space(7), 1, 7) &
                        Format(Val(tmp1), "000000") & Mid(tmp2 & Space(7), 1, 7)
                Next

                'Quick sort algorithm using a stack
                sn = 1                   ' stack size
                ' s holds pairs: s(2k-1) is the left and s(2k) the right bound of the k-th pending
                ' segment, and sn counts pairs. It starts with the whole range 1 to n.
                ReDim s(sn * 2)
                s(sn * 2 - 1) = 1
                s(sn * 2) = n
                While sn > 0             ' while stack is not empty
                    left = s(sn * 2 - 1)     ' pop left and
                    right = s(sn * 2)        '   right from stack
                    sn = sn - 1           '   reduce stack size
                    ReDim Preserve s(sn * 2)

                    ' The segment's neighbours are saved in tx and replaced with boundary keys.
                    ' x(right+1) gets a 20-character string meant to compare above every key, so
                    ' the upward scan of p stops there.
                    tx(0) = x(left - 1)
                    x(left - 1) = New String(" "c, 20)
                    tx(1) = x(right + 1)
                    x(right + 1) = New String(Chr(223), 20)

                    p = left
                    ' The pivot is x(left). p starts on the pivot and q one past the segment end,
                    ' so the first step of each scan moves them inward.
                    q = right + 1           ' set pivot to x[left]

                    While p < q
                        ' The downward scan of q cannot pass left, because x(left) > x(left) is
                        ' false.
                        Do While x(p) <= x(left)
                            p = p + 1
                        Loop

                        Do While x(q) > x(left)
                            q = q - 1
                        Loop

                        ' swap the found elements
                        If p < q Then
                            ' Keys and ids are exchanged at the same positions, so each id stays
                            ' beside its key.
                            CoordTool.SwapValue(x(p), x(q))
                            CoordTool.SwapValue(ids(p), ids(q))
                        End If
                    End While

                    ' When the scans cross, q holds the last key not above the pivot. Swapping it
                    ' with x(left) puts the pivot at its final place q.
                    CoordTool.SwapValue(x(left), x(q))
                    CoordTool.SwapValue(ids(left), ids(q))

                    ' Only segments with at least two items are pushed; a one-item segment is
                    ' already in place.
                    If left < q - 1 Then
                        ' stack the left side
                        sn = sn + 1       ' increase stack size
                        ReDim Preserve s(sn * 2)
                        s(sn * 2 - 1) = left   ' push left and right
                        s(sn * 2) = q - 1  '   into stack
                    End If
                    If q + 1 < right Then
                        ' stack the right side
                        sn = sn + 1       ' increase stack size
                        ReDim Preserve s(sn * 2)
                        s(sn * 2 - 1) = q + 1  ' push left and right
                        s(sn * 2) = right  ' into stack
                    End If

                    ' The saved neighbours must be restored, because left-1 and right+1 may be
                    ' real keys of adjacent segments still waiting on the stack.
                    x(left - 1) = tx(0)
                    x(right + 1) = tx(1)
                End While

                ReDim x(0)
                ReDim tx(0)
            End If
        End Sub

        '最初の数字の前部までの文字列の取得
        Private Shared Function SplitLeadingText(ByRef name As String, ByRef head As String) As Integer
            ' Codes 48 to 57 are the ASCII digits 0 to 9. The text before the first of them is
            ' returned in head and its length as the result. Example: "FG12" gives "FG" and 2,
            ' "12" gives "" and 0, and a name with no digits returns itself and its full length.
            Dim pos As Integer = 0
            Dim tmp As String = ""
            For i As Integer = 1 To Len(name)
                If Asc(Mid(name, i, 1)) >= 48 And Asc(Mid(name, i, 1)) <= 57 Then Exit For
                tmp = tmp & Mid(name, i, 1)
                pos = i
            Next i
            head = tmp
            Return pos
        End Function

        Partial Public Class StockData
            ''' <summary>
            ''' Every field of StockData, scalar or array, is given a value by the constructor
            ''' below.
            ''' </summary>
            Public GIDMAX As Integer
            Public Nspx As Integer
            Public Nspy As Integer
            Public Nspz As Integer
            ''' <summary>
            ''' SpanTX, SpanTY and SpanTZ start with a single element at index 0, holding 0.
            ''' </summary>
            Public SpanTX() As Double
            Public SpanTY() As Double
            Public SpanTZ() As Double
            Public KijyunKAI As Integer
            Public KijyunGL As Double
            Public NearDist As Double
            Public JobInfo As FileFormat.ACCESSxStructure
            Public MenuOnOffInput() As FileFormat.MENUONOFFxStructure
            Public MenuOnOffDraw() As FileFormat.MENUONOFFxStructure
            Public MenuOnOffEstm() As FileFormat.MENUONOFFxStructure
            Public KEI001 As FileFormat.KEI001xStructure
            Public KEI002 As FileFormat.KEI002xStructure
            ''' <summary>
            ''' KEI402 uses the same element type as KEI401.
            ''' </summary>
            Public KEI401() As FileFormat.KEI401xStructure
            Public KEI402() As FileFormat.KEI401xStructure
            Public JikuName As FileFormat.DWTNAMExStructure
            Public JikuHide As FileFormat.DWTHIDExStructure
            Public DummyFloor() As FileFormat.KEI301xStructure
            Public KeiTori() As FileFormat.KEINODExStructure
            Public KeiNode() As FileFormat.KEINODExStructure
            Public VerticalPlane() As FileFormat.VerticalPlanexStructure
            Public HorizontalPlane() As FileFormat.HorizontalPlanexStructure
            Public KeiToolLine() As FileFormat.KTSPTLxStructure
            Public KeiEnko() As FileFormat.KEIENKOxStructure
            Public BLDSTD As FileFormat.BLDSTDxStructure
            Public MateFcStd As FileFormat.MATESTDxStructure
            Public MateFcZs() As FileFormat.MATESTDxStructure
            Public MateFcZsBase As FileFormat.MATESTDxStructure
            Public MateRebarStd() As FileFormat.MATETKSTDxStructure
            ''' <summary>
            ''' MateRebarZs is two-dimensional; the constructor gives it one element at (0,0).
            ''' </summary>
            Public MateRebarZs(,) As FileFormat.MATETKSTDxStructure
            Public MateRebarZsBase() As FileFormat.MATETKSTDxStructure
            Public HighBar() As FileFormat.HIGHBARxStructure
            Public BarJoint() As FileFormat.BARJOINTxStructure
            Public GBtmAnc() As FileFormat.GBTMANCxStructure
            Public Kozai() As FileFormat.KOZAIxStructure
            Public DefKeyFugo As FileFormat.DEFKEYxStructure
            Public FFFSTA() As FileFormat.FFFSTAxStructure
            Public KUISTA() As FileFormat.KUISTAxStructure
            ''' <summary>
            ''' FCCSTA, CCCSTA and PPPSTA share one element type, as do the eight arrays from GGGSTA
            ''' to CFBSTA.
            ''' </summary>
            Public FCCSTA() As FileFormat.CCCSTAxStructure
            Public CCCSTA() As FileFormat.CCCSTAxStructure
            Public PPPSTA() As FileFormat.CCCSTAxStructure
            Public NNNSTA() As FileFormat.NNNSTAxStructure
            Public BPLSTA() As FileFormat.BPLSTAxStructure
            Public CBPSTA() As FileFormat.CBPSTAxStructure
            Public GGGSTA() As FileFormat.GGGSTAxStructure
            Public CGGSTA() As FileFormat.GGGSTAxStructure
            Public FGGSTA() As FileFormat.GGGSTAxStructure
            Public CFGSTA() As FileFormat.GGGSTAxStructure
            Public BBBSTA() As FileFormat.GGGSTAxStructure
            Public CBBSTA() As FileFormat.GGGSTAxStructure
            Public FBBSTA() As FileFormat.GGGSTAxStructure
            Public CFBSTA() As FileFormat.GGGSTAxStructure
            Public SBBSGSTA() As FileFormat.SBBSGSTAxStructure
            Public SCBSGSTA() As FileFormat.SBBSGSTAxStructure
            Public BRACSTA() As FileFormat.BRACSTAxStructure
            Public WWWSTA() As FileFormat.WWWSTAxStructure
            Public OWWSTA() As FileFormat.WWWSTAxStructure
            Public SSSSTA() As FileFormat.SSSSTAxStructure
            Public VOIDSTA() As FileFormat.VOIDSTAxStructure
            Public CJTSTA() As FileFormat.CJTSTAxStructure
            Public GJTSTA() As FileFormat.GJTSTAxStructure
            Public BSIGSTA() As FileFormat.BSIGSTAxStructure
            Public FFhai() As FileFormat.FFFHAIxStructure
            Public NNhai() As FileFormat.NNNHAIxStructure
            Public FChai() As FileFormat.FCCHAIxStructure
            Public CChai() As FileFormat.CCCHAIxStructure
            Public PPhai() As FileFormat.PPTHAIxStructure
            Public GGhai() As FileFormat.GGGHAIxStructure
            Public WWhai() As FileFormat.WWWHAIxStructure
            Public XWhai() As FileFormat.XWTHAIxStructure
            Public BRAThai() As FileFormat.BRATHAIxStructure
            Public KOBAhai() As FileFormat.KOBTHAIxStructure
            Public SLABhai() As FileFormat.SLBTHAIxStructure
            Public SUNhai() As FileFormat.SUNHAIxStructure
            Public SPThai() As FileFormat.SPTHAIxStructure
            Public SCSIGP() As FileFormat.SCCSIGPxStructure
            Public SCSIGD() As FileFormat.SCCSIGDxStructure
            Public CCCHP() As FileFormat.CCCHPxStructure
            Public JTBoltSC As FileFormat.JTBOLTxStructure
            Public JTBoltSG As FileFormat.JTBOLTxStructure
            Public JTBoltVBRA As FileFormat.JTBOLTxStructure
            Public CJJPlan() As FileFormat.CJJPLANxStructure
            Public CJJSTA() As FileFormat.CJJSTAxStructure
            Public GJJPlan() As FileFormat.GJJPLANxStructure
            Public GJJSTA() As FileFormat.GJJSTAxStructure
            Public KoBolt() As FileFormat.KOBOLTSTxStructure
            Public PolygonArray() As FileFormat.Polygon3DArrayxStructure
            Public DetailArray() As FileFormat.Detail3DArrayxStructure
            Public View3DSetting As FileFormat.VIEW3DxStructure
            Public Edit3DSetting As FileFormat.EDIT3DxStructure
            Public RefZumen() As FileFormat.REFCTRLxStructure
            Public RefViewJikuEdit() As FileFormat.REFVIEWxStructure
            Public RefViewArrange() As FileFormat.REFVIEWxStructure
            Public LiveLoadSTA() As FileFormat.LiveLoadSTAxStructure
            Public LiveLoadHai() As FileFormat.LiveLoadHAIxStructure
            Public HistoryInfo() As FileFormat.HISTORYINFOxStructure

            ''' <summary>
            ''' Each array field gets upper bound 0 with a newly constructed element there, so code
            ''' that reads index 0 or uses ReDim Preserve starts from a defined state. Scalar
            ''' structures are created new and numbers are set to 0.
            ''' </summary>
            Public Sub New()
                GIDMAX = 0
                Nspx = 0
                Nspy = 0
                Nspz = 0
                ReDim SpanTX(0)
                ReDim SpanTY(0)
                ReDim SpanTZ(0)
                KijyunKAI = 0
                KijyunGL = 0
                NearDist = 0
                JobInfo = New FileFormat.ACCESSxStructure()
                ReDim MenuOnOffInput(0)
                MenuOnOffInput(0) = New FileFormat.MENUONOFFxStructure()
                ReDim MenuOnOffDraw(0)
                MenuOnOffDraw(0) = New FileFormat.MENUONOFFxStructure()
                ReDim MenuOnOffEstm(0)
                MenuOnOffEstm(0) = New FileFormat.MENUONOFFxStructure()
                KEI001 = New FileFormat.KEI001xStructure()
                KEI002 = New FileFormat.KEI002xStructure()
                ReDim KEI401(0)
                KEI401(0) = New FileFormat.KEI401xStructure()
                ReDim KEI402(0)
                KEI402(0) = New FileFormat.KEI401xStructure()
                JikuName = New FileFormat.DWTNAMExStructure()
                JikuHide = New FileFormat.DWTHIDExStructure()
                ReDim DummyFloor(0)
                DummyFloor(0) = New FileFormat.KEI301xStructure()
                ReDim KeiTori(0)
                KeiTori(0) = New FileFormat.KEINODExStructure()
                ReDim KeiNode(0)
                KeiNode(0) = New FileFormat.KEINODExStructure()
                ReDim VerticalPlane(0)
                VerticalPlane(0) = New FileFormat.VerticalPlanexStructure()
                ReDim HorizontalPlane(0)
                HorizontalPlane(0) = New FileFormat.HorizontalPlanexStructure()
                ReDim KeiToolLine(0)
                KeiToolLine(0) = New FileFormat.KTSPTLxStructure()
                ReDim KeiEnko(0)
                KeiEnko(0) = New FileFormat.KEIENKOxStructure()
                BLDSTD = New FileFormat.BLDSTDxStructure()
                MateFcStd = New FileFormat.MATESTDxStructure()
                ReDim MateFcZs(0)
                MateFcZs(0) = New FileFormat.MATESTDxStructure()
                MateFcZsBase = New FileFormat.MATESTDxStructure()
                ReDim MateRebarStd(0)
                MateRebarStd(0) = New FileFormat.MATETKSTDxStructure()
                ReDim MateRebarZs(0, 0)
                MateRebarZs(0, 0) = New FileFormat.MATETKSTDxStructure()
                ReDim MateRebarZsBase(0)
                MateRebarZsBase(0) = New FileFormat.MATETKSTDxStructure()
                ReDim HighBar(0)
                HighBar(0) = New FileFormat.HIGHBARxStructure()
                ReDim BarJoint(0)
                BarJoint(0) = New FileFormat.BARJOINTxStructure()
                ReDim GBtmAnc(0)
                GBtmAnc(0) = New FileFormat.GBTMANCxStructure()
                ReDim Kozai(0)
                Kozai(0) = New FileFormat.KOZAIxStructure()
                DefKeyFugo = New FileFormat.DEFKEYxStructure()
                ReDim FFFSTA(0)
                FFFSTA(0) = New FileFormat.FFFSTAxStructure()
                ReDim KUISTA(0)
                KUISTA(0) = New FileFormat.KUISTAxStructure()
                ReDim FCCSTA(0)
                FCCSTA(0) = New FileFormat.CCCSTAxStructure()
                ReDim CCCSTA(0)
                CCCSTA(0) = New FileFormat.CCCSTAxStructure()
                ReDim PPPSTA(0)
                PPPSTA(0) = New FileFormat.CCCSTAxStructure()
                ReDim NNNSTA(0)
                NNNSTA(0) = New FileFormat.NNNSTAxStructure()
                ReDim BPLSTA(0)
                BPLSTA(0) = New FileFormat.BPLSTAxStructure()
                ReDim CBPSTA(0)
                CBPSTA(0) = New FileFormat.CBPSTAxStructure()
                ReDim GGGSTA(0)
                GGGSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim CGGSTA(0)
                CGGSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim FGGSTA(0)
                FGGSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim CFGSTA(0)
                CFGSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim BBBSTA(0)
                BBBSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim CBBSTA(0)
                CBBSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim FBBSTA(0)
                FBBSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim CFBSTA(0)
                CFBSTA(0) = New FileFormat.GGGSTAxStructure()
                ReDim SBBSGSTA(0)
                SBBSGSTA(0) = New FileFormat.SBBSGSTAxStructure()
                ReDim SCBSGSTA(0)
                SCBSGSTA(0) = New FileFormat.SBBSGSTAxStructure()
                ReDim BRACSTA(0)
                BRACSTA(0) = New FileFormat.BRACSTAxStructure()
                ReDim WWWSTA(0)
                WWWSTA(0) = New FileFormat.WWWSTAxStructure()
                ReDim OWWSTA(0)
                OWWSTA(0) = New FileFormat.WWWSTAxStructure()
                ReDim SSSSTA(0)
                SSSSTA(0) = New FileFormat.SSSSTAxStructure()
                ReDim VOIDSTA(0)
                VOIDSTA(0) = New FileFormat.VOIDSTAxStructure()
                ReDim CJTSTA(0)
                CJTSTA(0) = New FileFormat.CJTSTAxStructure()
                ReDim GJTSTA(0)
                GJTSTA(0) = New FileFormat.GJTSTAxStructure()
                ReDim BSIGSTA(0)
                BSIGSTA(0) = New FileFormat.BSIGSTAxStructure()
                ReDim FFhai(0)
                FFhai(0) = New FileFormat.FFFHAIxStructure()
                ReDim NNhai(0)
                NNhai(0) = New FileFormat.NNNHAIxStructure()
                ReDim FChai(0)
                FChai(0) = New FileFormat.FCCHAIxStructure()
                ReDim CChai(0)
                CChai(0) = New FileFormat.CCCHAIxStructure()
                ReDim PPhai(0)
                PPhai(0) = New FileFormat.PPTHAIxStructure()
                ReDim GGhai(0)
                GGhai(0) = New FileFormat.GGGHAIxStructure()
                ReDim WWhai(0)
                WWhai(0) = New FileFormat.WWWHAIxStructure()
                ReDim XWhai(0)
                XWhai(0) = New FileFormat.XWTHAIxStructure()
                ReDim BRAThai(0)
                BRAThai(0) = New FileFormat.BRATHAIxStructure()
                ReDim KOBAhai(0)
                KOBAhai(0) = New FileFormat.KOBTHAIxStructure()
                ReDim SLABhai(0)
                SLABhai(0) = New FileFormat.SLBTHAIxStructure()
                ReDim SUNhai(0)
                SUNhai(0) = New FileFormat.SUNHAIxStructure()
                ReDim SPThai(0)
                SPThai(0) = New FileFormat.SPTHAIxStructure()
                ReDim SCSIGP(0)
                SCSIGP(0) = New FileFormat.SCCSIGPxStructure()
                ReDim SCSIGD(0)
                SCSIGD(0) = New FileFormat.SCCSIGDxStructure()
                ReDim CCCHP(0)
                CCCHP(0) = New FileFormat.CCCHPxStructure()
                ' The three bolt settings are separate instances of one structure type.
                JTBoltSC = New FileFormat.JTBOLTxStructure()
                JTBoltSG = New FileFormat.JTBOLTxStructure()
                JTBoltVBRA = New FileFormat.JTBOLTxStructure()
                ReDim CJJPlan(0)
                CJJPlan(0) = New FileFormat.CJJPLANxStructure()
                ReDim CJJSTA(0)
                CJJSTA(0) = New FileFormat.CJJSTAxStructure()
                ReDim GJJPlan(0)
                GJJPlan(0) = New FileFormat.GJJPLANxStructure()
                ReDim GJJSTA(0)
                GJJSTA(0) = New FileFormat.GJJSTAxStructure()
                ReDim KoBolt(0)
                KoBolt(0) = New FileFormat.KOBOLTSTxStructure()
                ' PolygonArray and DetailArray get slot 0 without an explicit New, so that slot
                ' holds the default value of its element type.
                ReDim PolygonArray(0)
                ReDim DetailArray(0)
                View3DSetting = New FileFormat.VIEW3DxStructure()
                Edit3DSetting = New FileFormat.EDIT3DxStructure()
                ReDim RefZumen(0)
                RefZumen(0) = New FileFormat.REFCTRLxStructure()
                ReDim RefViewJikuEdit(0)
                RefViewJikuEdit(0) = New FileFormat.REFVIEWxStructure()
                ReDim RefViewArrange(0)
                RefViewArrange(0) = New FileFormat.REFVIEWxStructure()
                ReDim LiveLoadSTA(0)
                LiveLoadSTA(0) = New FileFormat.LiveLoadSTAxStructure()
                ReDim LiveLoadHai(0)
                LiveLoadHai(0) = New FileFormat.LiveLoadHAIxStructure()
                ReDim HistoryInfo(0)
                HistoryInfo(0) = New FileFormat.HISTORYINFOxStructure()
            End Sub
        End Class

    End Class
End Namespace
