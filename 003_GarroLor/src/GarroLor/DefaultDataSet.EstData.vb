' Builds drawing-list data and default settings for the estimate output. BuildColumnLayout and
' BuildGirderLayout read section records from a Database, copy their codes into a 1-based array
' and order it with SortAndGroupNames. Each of them then fills one layout row per ordered code,
' taking the structure label and DAN level from the first record with that code. SortAndGroupNames
' groups codes by their text before the first digit using ExtractNamePrefix, and orders each group
' with SortPairsByKey. SetDefaultEstMojiList and CreateDefaultPaper only return fresh default
' objects.
Option Strict Off
Option Explicit On

Imports GarroLor.FileFormat


Namespace GarroLor
Partial Public Module DefaultDataSet


#Region "出力図面リスト"

    '断面リスト用データを作る  （柱、間柱対象）
    Friend Function BuildColumnLayout(NewGengo As Integer) As EstDanLayWidCxStructure()

        'LayWid初期値
        Dim LayWid(0) As EstDanLayWidCxStructure

        Dim KIND As String = ""

        '断面リストの取り込み
        Dim CCCSTA(0) As CCCSTAxStructure
        Dim DB As New Database("", "")
        ' NewGengo selects both the table and the KIND code. Any value other than 1 to 3 matches
        ' no case, so CCCSTA keeps only slot 0 and KIND stays empty. The loops below then do
        ' nothing, and the result is a one-slot array with no rows.
        Select Case NewGengo
            Case 1 : DB.ReadFCCSTA(CCCSTA, "SELECT * FROM FCCSTA") : KIND = "FCC"
            Case 2 : DB.ReadCCCSTA(CCCSTA, "SELECT * FROM CCCSTA") : KIND = "CCC"
            Case 3 : DB.ReadPPPSTA(CCCSTA, "SELECT * FROM PPPSTA") : KIND = "PPP"
        End Select

        'LayWid設定
        '   断面符号を配列にコピー
        Dim aFugo(UBound(CCCSTA)) As String
        ' Every array in this module is 1-based, and slot 0 is left unused; aFugo is declared with
        ' the same upper bound as CCCSTA, so the copy is one-for-one.
        For i As Integer = 1 To UBound(CCCSTA)
            aFugo(i) = CCCSTA(i).Fugo
        Next
        '   Fugoで整列
        SortAndGroupNames(aFugo)
        ' ReDim without Preserve gives fresh default rows, one for each sorted code, so fields not
        ' set below (for example ST when no case matches) keep their default values.
        ReDim LayWid(UBound(aFugo))
        '   整列したFugoの順にLayWidを設定する
        For i As Integer = 1 To UBound(aFugo)
            LayWid(i).KIND = KIND
            ' OrderNo is the position after sorting. For example, the codes C10, C2, C1 become
            ' C1=1, C2=2, C10=3, because SortPairsByKey compares the digits as a number.
            LayWid(i).OrderNo = i
            LayWid(i).Fugo = aFugo(i)
            LayWid(i).Width = 0.0
            '   fugoが等しいCCCSTA要素を探す
            For j As Integer = 1 To UBound(CCCSTA)
                ' Every sorted code came from CCCSTA, so a match is found. When a code occurs
                ' twice, both rows take the ST and DAN of the first record with that code, because
                ' of the Exit For below.
                If aFugo(i) = CCCSTA(j).Fugo Then
                    Dim STA As CCCSTAxStructure = CCCSTA(j).Clone
                    '   要素の内容から整列指標を編集し、LayWidに設定
                    If STA.ST = 1 Then LayWid(i).ST = "RC"
                    If STA.ST = 2 Then LayWid(i).ST = "S"
                    If STA.ST = 3 Then LayWid(i).ST = "SRC"
                    ' DAN is the highest level found across the RC type and the S type. The n < 1
                    ' and n < 2 guards stop a later check from lowering it. For example, SRC with
                    ' TypeRC "A" and TypeS "T" gives n=1 and then 2. Any other letter adds
                    ' nothing.
                    Dim n As Integer = 0
                    If STA.ST = 1 OrElse STA.ST = 3 Then  'RC or SRC
                        If STA.TypeRC = "A" And n < 1 Then n = 1
                        If STA.TypeRC = "T" And n < 2 Then n = 2
                    End If
                    If STA.ST = 2 OrElse STA.ST = 3 Then  'S or SRC
                        If STA.TypeS = "A" And n < 1 Then n = 1
                        If STA.TypeS = "T" And n < 2 Then n = 2
                    End If
                    LayWid(i).DAN = n
                    Exit For
                End If
            Next
        Next

        Return LayWid

    End Function

    '断面リスト用データを作る  （大梁、小梁対象）
    Friend Function BuildGirderLayout(NewGengo As Integer) As EstDanLayWidGxStructure()

        'LayWid初期値
        Dim LayWid(0) As EstDanLayWidGxStructure

        Dim KIND As String = ""

        '断面リストの取り込み
        Dim GGGSTA(0) As GGGSTAxStructure
        Dim DB As New Database("", "")
        ' Cases 1 to 4 read GGGSTA and cases 5 to 8 read BBBSTA, passing 1 to 4 as the first
        ' argument. Each case has its own KIND code. Any other value leaves GGGSTA empty and
        ' returns a one-slot array.
        Select Case NewGengo
            Case 1
                DB.ReadGGGSTA(1, GGGSTA, "SELECT * FROM GGGSTA") : KIND = "GGG"
            Case 2
                DB.ReadGGGSTA(2, GGGSTA, "SELECT * FROM GGGSTA") : KIND = "CGG"
            Case 3
                DB.ReadGGGSTA(3, GGGSTA, "SELECT * FROM GGGSTA") : KIND = "FGG"
            Case 4
                DB.ReadGGGSTA(4, GGGSTA, "SELECT * FROM GGGSTA") : KIND = "CFG"
            Case 5
                DB.ReadBBBSTA(1, GGGSTA, "SELECT * FROM BBBSTA") : KIND = "BBB"
            Case 6
                DB.ReadBBBSTA(2, GGGSTA, "SELECT * FROM BBBSTA") : KIND = "CBB"
            Case 7
                DB.ReadBBBSTA(3, GGGSTA, "SELECT * FROM BBBSTA") : KIND = "FBB"
            Case 8
                DB.ReadBBBSTA(4, GGGSTA, "SELECT * FROM BBBSTA") : KIND = "CFB"
        End Select

        'LayWid設定
        '   断面符号を配列にコピー
        Dim aFugo(UBound(GGGSTA)) As String
        For i As Integer = 1 To UBound(GGGSTA)
            aFugo(i) = GGGSTA(i).Fugo
        Next
        '   Fugoで整列
        SortAndGroupNames(aFugo)
        ' Same row-building scheme as BuildColumnLayout: one fresh row for each sorted code, with
        ' OrderNo equal to the sorted position and Width reset to 0.
        ReDim LayWid(UBound(aFugo))
        '   整列したFugoの順にLayWidを設定する
        For i As Integer = 1 To UBound(aFugo)
            LayWid(i).KIND = KIND
            LayWid(i).OrderNo = i
            LayWid(i).Fugo = aFugo(i)
            LayWid(i).Width = 0.0
            '   fugoが等しいGGGSTA要素を探す
            For j As Integer = 1 To UBound(GGGSTA)
                If aFugo(i) = GGGSTA(j).Fugo Then
                    Dim STA As GGGSTAxStructure = GGGSTA(j).Clone
                    '   要素の内容から整列指標を編集し、LayWidに設定
                    If STA.StageNumber = 1 Then LayWid(i).ST = "RC"
                    If STA.StageNumber = 2 Then LayWid(i).ST = "S"
                    If STA.StageNumber = 3 Then LayWid(i).ST = "SRC"
                    ' Girder levels are A=1, E=2, and O, L or D=3, with the highest level kept.
                    ' For example, SRC with TypeRC "E" and TypeS "A" stays at 2, because the n < 1
                    ' test fails for the S type.
                    Dim n As Integer = 0
                    If STA.StageNumber = 1 OrElse STA.StageNumber = 3 Then  'RC or SRC
                        If STA.TypeRC = "A" And n < 1 Then n = 1
                        If STA.TypeRC = "E" And n < 2 Then n = 2
                        If STA.TypeRC = "O" And n < 3 Then n = 3
                        If STA.TypeRC = "L" And n < 3 Then n = 3
                        If STA.TypeRC = "D" And n < 3 Then n = 3
                    End If
                    If STA.StageNumber = 2 OrElse STA.StageNumber = 3 Then  'S or SRC
                        If STA.TypeS = "A" And n < 1 Then n = 1
                        If STA.TypeS = "E" And n < 2 Then n = 2
                        If STA.TypeS = "O" And n < 3 Then n = 3
                        If STA.TypeS = "L" And n < 3 Then n = 3
                        If STA.TypeS = "D" And n < 3 Then n = 3
                    End If
                    LayWid(i).DAN = n
                    Exit For
                End If
            Next
        Next

        Return LayWid

    End Function

    '符号を先頭の文字ごとにまとめて整列する
    Private Sub SortAndGroupNames(ByRef A() As String, Optional down As Boolean = False)

        ' Sorts A(1..UBound) in place. Codes are first grouped by the text before their first
        ' digit, with groups in order of first appearance, and then each group is ordered by the
        ' numeric-aware key of SortPairsByKey. For example, G2, B1, G10, B3 gives G2, G10, B1, B3.
        ' When down is True, the whole result is reversed, including the order of the groups.
        Dim Original() As String, Heads() As String
        Dim HeadNo() As Integer
        Dim i As Integer, j As Integer, k As Integer, cnt As Integer, x As Integer, last As Integer
        Dim Head As String = ""
        Dim Tmp() As String, Grouped() As String
        Dim Used() As Boolean
        Dim GrpFugo(0) As String
        Dim GrpNo(0) As Integer
        Dim Sorted() As String
        Dim Order() As Integer

        '元の並びを保存
        ReDim Original(UBound(A))
        ' Original is read only when Order is rebuilt after sorting.
        For i = 1 To UBound(A)
            Original(i) = A(i)
        Next

        '先頭の文字の種類を集める
        ReDim Heads(0)
        ReDim HeadNo(0)
        ' Collects each distinct prefix once, in order of first appearance. An entry with no
        ' leading letters contributes the empty prefix "".
        For i = 1 To UBound(A)
            k = ExtractNamePrefix(A(i), Head)
            For j = 1 To UBound(Heads)
                If Heads(j) = Head Then Exit For
            Next
            If j > UBound(Heads) Then
                j = UBound(Heads) + 1
                ReDim Preserve Heads(j)
                Heads(j) = Head
                ReDim Preserve HeadNo(j)
                ' At the moment of the append, UBound(Heads) equals j, so HeadNo(j) always holds
                ' its own index.
                HeadNo(j) = UBound(Heads)
            End If
        Next

        '先頭の文字ごとにまとめる
        If UBound(Heads) > 0 Then
            ' Because HeadNo maps each slot to itself, copying through Tmp keeps Heads in
            ' first-appearance order.
            ReDim Tmp(UBound(Heads))
            For k = 1 To UBound(Heads)
                Tmp(k) = Heads(HeadNo(k))
            Next
            For k = 1 To UBound(Heads)
                Heads(k) = Tmp(k)
            Next
            ' Entries are gathered head by head with a scan in original order, so their relative
            ' order is kept inside each group. Every entry matches exactly one head, so cnt ends
            ' at UBound(A).
            ReDim Grouped(UBound(A))
            cnt = 0
            For j = 1 To UBound(Heads)
                For i = 1 To UBound(A)
                    k = ExtractNamePrefix(A(i), Head)
                    If Head = Heads(j) Then
                        cnt = cnt + 1
                        Grouped(cnt) = A(i)
                    End If
                Next
            Next
            For k = 1 To UBound(A)
                A(k) = Grouped(k)
            Next
            Erase Tmp, Grouped
        End If

        '各まとまりの中を整列する
        ReDim Order(0)
        ' Used marks positions already taken into a group, so each position of A enters Order
        ' once. This keeps Order the same length as A.
        ReDim Used(UBound(A))
        For k = 1 To UBound(Heads)
            ReDim GrpFugo(0)
            ReDim GrpNo(0)
            For j = 1 To UBound(A)
                If Not Used(j) Then
                    cnt = ExtractNamePrefix(A(j), Head)
                    If Head = Heads(k) Then
                        Used(j) = True
                        ReDim Preserve GrpFugo(UBound(GrpFugo) + 1)
                        ReDim Preserve GrpNo(UBound(GrpNo) + 1)
                        GrpFugo(UBound(GrpFugo)) = A(j)
                        GrpNo(UBound(GrpNo)) = j
                    End If
                End If
            Next
            If UBound(GrpFugo) > 0 Then
                ' SortPairsByKey reorders only GrpNo by key; the order of GrpFugo is not read
                ' afterwards. The sorted positions are appended to Order, one group after another.
                SortPairsByKey(GrpFugo, GrpNo)
                last = UBound(Order)
                ReDim Preserve Order(last + UBound(GrpNo))
                For x = 1 To UBound(GrpNo)
                    Order(last + x) = GrpNo(x)
                Next
            Else
                last = UBound(Order)
                ReDim Preserve Order(last + 1)
                Order(last + 1) = HeadNo(k)
            End If
        Next
        ReDim GrpFugo(0)
        ReDim GrpNo(0)
        ReDim Used(0)

        '並べ替えた結果
        ReDim Sorted(UBound(A))
        ' Sorted(i) takes the entry at position Order(i). When down is set, entries are written
        ' from the end, so the first ordered code lands in the last slot.
        If Not down Then
            For i = 1 To UBound(A)
                Sorted(i) = A(Order(i))
            Next
        Else
            For i = 1 To UBound(A)
                Sorted(UBound(A) - i + 1) = A(Order(i))
            Next
        End If

        ReDim Order(UBound(A))
        For i = 1 To UBound(Sorted)
            For k = 1 To UBound(Original)
                If Sorted(i) = Original(k) Then
                    Order(i) = k
                    Exit For
                End If
            Next
        Next

        ' A is passed ByRef, so writing Sorted back is what hands the result to the caller.
        For i = 1 To UBound(A)
            A(i) = Sorted(i)
        Next

    End Sub

    '符号を整列用の文字列で並べ替え、対応する番号を入れ換える
    Private Sub SortPairsByKey(ByRef A() As String, ByRef No() As Integer)
        'データ数チェック
        Dim Size As Integer = UBound(A)
        ' Empty input returns at once. sFugo is sized Size+1 so that slots 0 and Size+1 exist
        ' beside the range, where the partition places its fillers.
        If Size = 0 Then Exit Sub
        Dim sFugo(Size + 1) As String
        Dim Basho(1) As String
        '整列用の文字列を作る
        For i As Integer = 1 To Size
            '種別の値を取得
            Dim STcode As String = SCLib4.RemoveSpaces(A(i))
            Dim STextx As String = "", STexti As String = "", STsuffix As String = ""
            Dim x As Integer
            ' The first scan takes the leading characters that compare at or above "A" as text. It
            ' stops at the first lower character, such as a digit, and leaves x on that character.
            For x = 1 To Len(STcode)
                Dim ch As String = Mid(STcode, x, 1)
                If ch < "A" Then
                    Exit For
                Else
                    STextx = STextx & ch
                End If
            Next
            ' The scan continues from x and collects characters below "A" until the next character
            ' at or above "A". If the first scan reached the end, x is already past Len and
            ' nothing is collected.
            For x = x To Len(STcode)
                Dim ch As String = Mid(STcode, x, 1)
                If ch >= "A" Then
                    Exit For
                Else
                    STexti = STexti & ch
                End If
            Next
            ' Whatever follows the numeric run becomes the suffix. It is empty when the code ends
            ' in digits.
            STsuffix = Mid(STcode, x)

            ' Builds a fixed-width key: the prefix padded or cut to 7 characters, the number as
            ' six zero-padded digits, and the suffix padded or cut to 7. A plain text compare then
            ' orders numbers by value, so G2 gives "G" + 6 spaces + "000002" and sorts before G10,
            ' which gives "000010". An empty numeric part gives "000000". Prefixes that differ
            ' only after the 7th character compare equal on that part.
            sFugo(i) = Mid(STextx & Space(7), 1, 7) & Format(Val(STexti), "000000") & Mid(STsuffix & Space(7), 1, 7)
        Next
        ' This is a quicksort that uses an explicit stack instead of recursion. bp holds
        ' left/right pairs at 2*sp-1 and 2*sp, and it starts with the whole range 1..Size.
        Dim sp As Integer = 1
        Dim bp(sp * 2) As Integer : bp(sp * 2 - 1) = 1 : bp(sp * 2) = Size
        While sp > 0
            Dim le As Integer, ri As Integer
            le = bp(sp * 2 - 1) : ri = bp(sp * 2)
            sp = sp - 1
            ReDim Preserve bp(sp * 2)
            ' The slots just outside le..ri are overwritten with fillers for this partition only.
            ' Their real contents are saved in Basho and restored after the partition, so no key
            ' outside the range is lost.
            Basho(0) = sFugo(le - 1) : sFugo(le - 1) = New String(" "c, 20)
            Basho(1) = sFugo(ri + 1) : sFugo(ri + 1) = New String(Chr(&HDF), 20)
            ' The pivot is sFugo(le). i moves right past keys that are less than or equal to the
            ' pivot, and j moves left from ri+1 past keys that are greater. The loop stops when
            ' the two cross.
            Dim i As Integer = le, j As Integer = ri + 1
            Do
                Do While sFugo(i) <= sFugo(le) : i += 1 : Loop
                Do While sFugo(j) > sFugo(le) : j -= 1 : Loop
                If i >= j Then
                    Exit Do
                End If
                ' No is swapped together with every key swap, so each position number stays paired
                ' with its key. A itself is never reordered. Quicksort is not stable, so distinct
                ' codes with equal keys may come out in either order.
                CoordTool.SwapValue(sFugo(i), sFugo(j))
                CoordTool.SwapValue(No(i), No(j))
            Loop
            ' Moving the pivot to j puts it at its final place: keys to its left are less than or
            ' equal to it, and keys to its right are greater.
            CoordTool.SwapValue(sFugo(le), sFugo(j))
            CoordTool.SwapValue(No(le), No(j))
            ' Only subranges of two or more elements are pushed; a single element is already in
            ' place.
            If le < j - 1 Then
                sp += 1 : ReDim Preserve bp(sp * 2) : bp(sp * 2 - 1) = le : bp(sp * 2) = j - 1
            End If
            If j + 1 < ri Then
                sp += 1 : ReDim Preserve bp(sp * 2) : bp(sp * 2 - 1) = j + 1 : bp(sp * 2) = ri
            End If
            sFugo(le - 1) = Basho(0) : sFugo(ri + 1) = Basho(1)
        End While
        ReDim sFugo(0) : ReDim Basho(0)
    End Sub

    '符号の先頭の数字より前の部分を取り出します。
    Private Function ExtractNamePrefix(ByRef A As String, ByRef Head As String) As Integer

        ' Head receives every character before the first ASCII digit '0' to '9', and the return
        ' value is that prefix's length. For example, "FG12A" gives "FG" and 2, "12" gives "" and
        ' 0, and a code with no digits returns itself and its full length.
        Dim Pos As Integer = 0
        Dim moji As String = ""

        '前の符号部分を抽出
        For i As Integer = 1 To Len(A)
            If Asc(Mid(A, i, 1)) >= &H30 And Asc(Mid(A, i, 1)) <= &H39 Then Exit For
            moji = moji & Mid(A, i, 1)
            Pos = i
        Next

        Head = moji
        Return Pos

    End Function

#End Region


#Region "文字リストコントロール情報"

    ''' <summary>
    ''' Returns a two-slot array in which only slot 1 is built, as the standard table with index 1.
    ''' Slot 0 is not assigned, following the 1-based convention of this module.
    ''' </summary>
    Public Function SetDefaultEstMojiList() As EstMojiListCtrlxStructure()

        Dim MojiList As EstMojiListCtrlxStructure()
        ReDim MojiList(1)


        'テーブル種類　標準
        Dim i As Integer = 1

        ' The constructor takes the slot index, the table name, a code string and the
        ' EstMojiListCtrlxTableVersion constant. The lines below then overwrite the nested
        ' settings one by one.
        MojiList(i) = New EstMojiListCtrlxStructure(i, "標準テーブル", "1", EstMojiListCtrlxTableVersion)

        'タイトル設定
        MojiList(i).Common.TitleOnOff = 1
        MojiList(i).Common.TitleHeight = 15
        MojiList(i).Common.TitleAki = 5

        ' All six mark strings start empty.
        MojiList(i).Common.KozaiMark1 = ""
        MojiList(i).Common.KozaiMark2 = ""
        MojiList(i).Common.KozaiMark3 = ""
        MojiList(i).Common.KozaiMark4 = ""
        MojiList(i).Common.KozaiMark5 = ""
        MojiList(i).Common.KozaiMark6 = ""

        '位置種類略称
        MojiList(i).HariPosName.WholeSection = "全断面"
        MojiList(i).HariPosName.EndPart = "端部"
        MojiList(i).HariPosName.CenterPart = "中央"
        MojiList(i).HariPosName.LeftEnd = "左端"
        MojiList(i).HariPosName.CenterRightPart = "中央・右端"
        MojiList(i).HariPosName.LeftCenterPart = "左端・中央"
        MojiList(i).HariPosName.RightEnd = "右端"
        MojiList(i).HariPosName.CantiBase = "元端"
        MojiList(i).HariPosName.CantiTip = "先端"
        MojiList(i).HariPosName.LeftEndLabel = "左端"
        MojiList(i).HariPosName.CenterLabel = "中央"
        MojiList(i).HariPosName.RightEndLabel = "右端"
        MojiList(i).HariPosName.OuterEnd = "外端"
        MojiList(i).HariPosName.OciCenter = "中端"
        MojiList(i).HariPosName.InnerEnd = "内端"
        MojiList(i).HariPosName.Dan3TanbuType = 0

        ' Bar-size labels default to their own names, from D10 up to D51.
        MojiList(i).TekName.TekNameD10 = "D10"
        MojiList(i).TekName.TekNameD13 = "D13"
        MojiList(i).TekName.TekNameD16 = "D16"
        MojiList(i).TekName.TekNameD19 = "D19"
        MojiList(i).TekName.TekNameD22 = "D22"
        MojiList(i).TekName.TekNameD25 = "D25"
        MojiList(i).TekName.TekNameD29 = "D29"
        MojiList(i).TekName.TekNameD32 = "D32"
        MojiList(i).TekName.TekNameD35 = "D35"
        MojiList(i).TekName.TekNameD38 = "D38"
        MojiList(i).TekName.TekNameD41 = "D41"
        MojiList(i).TekName.TekNameD51 = "D51"

        ' The column list keeps separate titles for columns and studs, matching the two kinds that
        ' BuildColumnLayout reads.
        MojiList(i).ListCCC.TitleCCC = "柱リスト"            '柱リスト
        MojiList(i).ListCCC.TitlePPP = "間柱リスト"         '間柱リスト
        MojiList(i).ListCCC.DanOnOff1 = 0
        MojiList(i).ListCCC.DanOnOff2 = 0
        MojiList(i).ListCCC.MatomeXY = 1
        MojiList(i).ListCCC.WakuWidth1 = 20.0
        MojiList(i).ListCCC.WakuWidth2 = 8.0
        MojiList(i).ListCCC.WakuWidth3 = 50.0
        MojiList(i).ListCCC.WakuHeight1 = 6.0
        MojiList(i).ListCCC.WakuHeight2 = 6.0
        MojiList(i).ListCCC.WakuHeight3 = 35.0
        MojiList(i).ListCCC.WakuHeight4 = 35.0
        MojiList(i).ListCCC.ColBaseRows = 3

        ' The girder list has one title each for girders, cantilevers, small beams and cantilever
        ' small beams.
        MojiList(i).ListGGG.TitleGGG = "大梁リスト"         '大梁リスト
        MojiList(i).ListGGG.TitleCGG = "片持梁リスト"       '片持梁リスト
        MojiList(i).ListGGG.TitleBBB = "小梁リスト"         '小梁リスト
        MojiList(i).ListGGG.TitleCBB = "片持小梁リスト"     '片持小梁リスト
        MojiList(i).ListGGG.LayoutMode = 1
        MojiList(i).ListGGG.Waku1DanRow = 3
        MojiList(i).ListGGG.Waku1Width1 = 25.0
        MojiList(i).ListGGG.Waku1Width2 = 50.0
        MojiList(i).ListGGG.Waku1Height1 = 6.0
        MojiList(i).ListGGG.Waku1Height2 = 6.0
        MojiList(i).ListGGG.Waku2Yobi = 0
        MojiList(i).ListGGG.Waku2Bikou = 0
        MojiList(i).ListGGG.Waku2Width1 = 25.0
        MojiList(i).ListGGG.Waku2Width2 = 20.0
        MojiList(i).ListGGG.Waku2Width3 = 15.0
        MojiList(i).ListGGG.Waku2Width4 = 50.0
        MojiList(i).ListGGG.Waku2Width5 = 20.0
        MojiList(i).ListGGG.Waku2Height1 = 6.0
        MojiList(i).ListGGG.Waku2Height2 = 6.0

        MojiList(i).ListBRA.Title = "ブレースリスト"        'タイトル　初期設定
        MojiList(i).ListBRA.WakuWidth1 = 15.0
        MojiList(i).ListBRA.WakuWidth2 = 55.0
        MojiList(i).ListBRA.WakuHeight1 = 6.0
        MojiList(i).ListBRA.WakuHeight2 = 6.0

        MojiList(i).ListWWW.Title = "壁リスト"              '壁リスト
        MojiList(i).ListWWW.RowsO = 7
        MojiList(i).ListWWW.OnOffO = 1
        MojiList(i).ListWWW.RowsI = 7
        MojiList(i).ListWWW.OnOffI = 1
        MojiList(i).ListWWW.RowsB = 7
        MojiList(i).ListWWW.OnOffB = 0

        MojiList(i).ListWWW.WakuWidth1 = 25.0
        MojiList(i).ListWWW.WakuWidth2 = 15
        MojiList(i).ListWWW.WakuWidth3 = 10.0
        MojiList(i).ListWWW.WakuWidth4 = 23.0
        MojiList(i).ListWWW.WakuWidth5 = 23.0
        MojiList(i).ListWWW.WakuWidth6 = 18.0
        MojiList(i).ListWWW.WakuWidth7 = 18.0
        MojiList(i).ListWWW.WakuWidth8 = 18.0
        MojiList(i).ListWWW.WakuWidth9 = 40.0
        MojiList(i).ListWWW.WakuHeight1 = 12.0
        MojiList(i).ListWWW.WakuHeight2 = 9.0

        MojiList(i).ListBWW.Title = "地下壁リスト"          '地下壁リスト設定

        MojiList(i).ListBWW.WakuWidth1 = 15.0
        MojiList(i).ListBWW.WakuWidth2 = 10.0
        MojiList(i).ListBWW.WakuWidth3 = 23.0
        MojiList(i).ListBWW.WakuWidth4 = 23.0
        MojiList(i).ListBWW.WakuWidth5 = 23.0
        MojiList(i).ListBWW.WakuWidth6 = 23.0
        MojiList(i).ListBWW.WakuWidth7 = 23.0
        MojiList(i).ListBWW.WakuWidth8 = 23.0
        MojiList(i).ListBWW.WakuWidth9 = 40.0
        MojiList(i).ListBWW.WakuHeight1 = 12.0
        MojiList(i).ListBWW.WakuHeight2 = 9.0

        MojiList(i).ListSSS.Title = "スラブリスト"          'タイトル　初期設定
        MojiList(i).ListSSS.WakuWidth1 = 15.0
        MojiList(i).ListSSS.WakuWidth2 = 10.0
        MojiList(i).ListSSS.WakuWidth3 = 13.0
        MojiList(i).ListSSS.WakuWidth4 = 22.0
        MojiList(i).ListSSS.WakuWidth5 = 22.0
        MojiList(i).ListSSS.WakuWidth6 = 22.0
        MojiList(i).ListSSS.WakuWidth7 = 22.0
        MojiList(i).ListSSS.WakuWidth8 = 22.0
        MojiList(i).ListSSS.WakuWidth9 = 22.0
        MojiList(i).ListSSS.WakuWidth10 = 40.0
        MojiList(i).ListSSS.WakuHeight1 = 12.0
        MojiList(i).ListSSS.WakuHeight2 = 12.0

        MojiList(i).ListKUI.Title = "杭リスト"              'タイトル　初期設定
        MojiList(i).ListKUI.YobiWaku = 2
        MojiList(i).ListKUI.WakuWidth1 = 10.0
        MojiList(i).ListKUI.WakuWidth2 = 15.0
        MojiList(i).ListKUI.WakuWidth3 = 15.0
        MojiList(i).ListKUI.WakuWidth4 = 15.0
        MojiList(i).ListKUI.WakuWidth5 = 15.0
        MojiList(i).ListKUI.WakuWidth6 = 20.0
        MojiList(i).ListKUI.WakuWidth7 = 20.0
        MojiList(i).ListKUI.WakuWidth8 = 40.0
        MojiList(i).ListKUI.WakuHeight1 = 18.0
        MojiList(i).ListKUI.WakuHeight2 = 6.0

        MojiList(i).ListKUS.Title = "杭集計表"              'タイトル　初期設定
        MojiList(i).ListKUS.WakuWidth1 = 15.0
        MojiList(i).ListKUS.WakuWidth2 = 15.0
        MojiList(i).ListKUS.WakuWidth3 = 15.0
        MojiList(i).ListKUS.WakuWidth4 = 15.0
        MojiList(i).ListKUS.WakuWidth5 = 15.0
        MojiList(i).ListKUS.WakuWidth6 = 15.0
        MojiList(i).ListKUS.WakuWidth7 = 15.0
        MojiList(i).ListKUS.WakuHeight1 = 9.0
        MojiList(i).ListKUS.WakuHeight2 = 8.0

        MojiList(i).ListCJJ.Title = "柱継手リスト"          'タイトル　初期設定
        MojiList(i).ListCJJ.KubiOnOff = 0
        MojiList(i).ListCJJ.WakuWidth1 = 15.0
        MojiList(i).ListCJJ.WakuWidth2 = 25.0
        MojiList(i).ListCJJ.WakuWidth3 = 40.0
        MojiList(i).ListCJJ.WakuWidth4 = 12.0
        MojiList(i).ListCJJ.WakuWidth5 = 15.0
        MojiList(i).ListCJJ.WakuWidth6 = 40.0
        MojiList(i).ListCJJ.WakuHeight1 = 18.0
        MojiList(i).ListCJJ.WakuHeight2 = 6.0

        MojiList(i).ListGJJ.Title = "梁継手リスト"          'タイトル　初期設定
        MojiList(i).ListGJJ.KubiOnOff = 0
        MojiList(i).ListGJJ.WakuWidth1 = 15.0
        MojiList(i).ListGJJ.WakuWidth2 = 40.0
        MojiList(i).ListGJJ.WakuWidth3 = 12.0
        MojiList(i).ListGJJ.WakuWidth4 = 15.0
        MojiList(i).ListGJJ.WakuWidth5 = 40.0
        MojiList(i).ListGJJ.WakuHeight1 = 18.0
        MojiList(i).ListGJJ.WakuHeight2 = 6.0


        ' A new array is built on every call, so callers can change the returned settings without
        ' affecting later calls.
        Return MojiList


    End Function


#End Region


    ''' <summary>
    ''' Returns a new paper setting on every call: landscape, 420 wide by 297 high, a margin of 20
    ''' on each side, and both alignment flags False. PaperSizeType 5 is stored as it is.
    ''' </summary>
    Friend Function CreateDefaultPaper() As EstPaperxStructure

        Dim Paper As New EstPaperxStructure
        Paper.PaperLandscape = True
        Paper.PaperSizeType = 5
        Paper.PaperSizeW = 420
        Paper.PaperSizeH = 297
        Paper.PaperMarginU = 20
        Paper.PaperMarginD = 20
        Paper.PaperMarginL = 20
        Paper.PaperMarginR = 20
        Paper.PaperAlignmentH = False
        Paper.PaperAlignmentV = False

        Return Paper

    End Function


End Module
End Namespace
