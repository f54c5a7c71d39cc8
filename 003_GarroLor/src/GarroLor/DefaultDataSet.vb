Imports GarroLor.ModuleFunction
Imports GarroLor.FileFormat
Namespace GarroLor
Partial Public Module DefaultDataSet
#Region "定数宣言"
    ''' <summary>
    ''' Used as the upper array bound, not the length. Table numbering starts at 1 and slot 0 is not
    ''' filled.
    ''' </summary>
    Public Const MateFcDefaultNum As Integer = 1 'コンクリートデフォルト材料表デ－タ数
    ''' <summary>
    ''' Used as the upper array bound in SetDefaultMateTk. The table count equals this value because
    ''' slot 0 is not filled.
    ''' </summary>
    Public Const MateTkDefaultNum As Integer = 1 '鋼材デフォルト材料表デ－タ数
    ''' <summary>
    ''' Upper bound of the high-strength bar array in GetHighBarTable. It must match the number of
    ''' rows added there, currently 57, because index 0 is left empty.
    ''' </summary>
    Friend Const CodeValueTr As Integer = 57
    ''' <summary>
    ''' Each of these is a compile-time Integer constant with Friend scope, so only code in this
    ''' assembly can name it. The compiler copies the literal value into every place that uses it,
    ''' so a changed value only takes effect where that code is rebuilt.
    ''' </summary>
    Friend Const CodeValueTs As Integer = 58
    Friend Const CodeValueTt As Integer = 9
    Friend Const CodeValueTu As Integer = 6
    Friend Const CodeValueTv As Integer = 8
    Friend Const CodeValueTw As Integer = 1
    Friend Const CodeValueTx As Integer = 1
    Friend Const CodeValueTy As Integer = 1345
    Friend Const CodeValueTz As Integer = 1656
    Friend Const CodeValueUa As Integer = 21
    ''' <summary>
    ''' From here most names come in CodeValue and AltCodeValue pairs for the letters B to K. D has
    ''' only the Alt form and A has only the plain form. One member of a pair does not follow from
    ''' the other: CodeValueB is 1 while AltCodeValueB is 355, and CodeValueC is 135 while
    ''' AltCodeValueC is 292.
    ''' </summary>
    Friend Const CodeValueA As Integer = 1
    Friend Const DefaultLimit As Integer = 534
    Friend Const CodeValueB As Integer = 1
    Friend Const AltCodeValueB As Integer = 355
    Friend Const CodeValueC As Integer = 135
    Friend Const AltCodeValueC As Integer = 292
    Friend Const AltCodeValueD As Integer = 1
    Friend Const CodeValueE As Integer = 1
    Friend Const AltCodeValueE As Integer = 1
    Friend Const CodeValueF As Integer = 4
    Friend Const AltCodeValueF As Integer = 1
    Friend Const CodeValueG As Integer = 1
    Friend Const AltCodeValueG As Integer = 1
    Friend Const CodeValueH As Integer = 1
    Friend Const AltCodeValueH As Integer = 1
    Friend Const CodeValueI As Integer = 1
    Friend Const AltCodeValueI As Integer = 1
    Friend Const CodeValueJ As Integer = 1
    Friend Const AltCodeValueJ As Integer = 1
    Friend Const CodeValueK As Integer = 1
    Friend Const AltCodeValueK As Integer = 7
#End Region

#Region "デフォルトデータセット"
    ''' <summary>No1コンクリートデフォルト材料表デ－タ数</summary>
    ''' <remarks>Defaultデータをセットする</remarks>
    Public Function SetDefaultMateFc() As MateFcCtrlxStructure()
        ' Bound MateFcDefaultNum gives elements 0 to 1. Only index 1 is filled, so callers must
        ' read tables from 1 upward.
        Dim DefMateFc(MateFcDefaultNum) As MateFcCtrlxStructure
        ' The counter starts at 0 and is raised before each assignment, which is how the single
        ' table lands at index 1. A second default table would need MateFcDefaultNum raised to 2
        ' and another increment-and-assign pair, or the write to index 2 throws
        ' IndexOutOfRangeException.
        Dim iDefTblIndex As Integer = 0
        iDefTblIndex += 1
        ' UseFlag is stored as the string "1", not as a Boolean or number, so code that tests it
        ' has to compare against that string. MateFC gets a newly constructed MATESTDxStructure,
        ' and its contents are whatever that type's constructor sets up.
        DefMateFc(iDefTblIndex) = New MateFcCtrlxStructure With {
        .TblID = 1, .TableName = "標準テーブル", .UseFlag = "1", .MateFC = New MATESTDxStructure}
        ' Each call builds a new array and new table object, so a caller can edit what it gets
        ' back without changing the defaults returned by later calls.
        Return DefMateFc
    End Function

    ''' <summary>No2鋼材デフォルト材料表デ－タ数</summary>
    ''' <remarks>データをセットする</remarks>
    Public Function SetDefaultMateTk() As MateTkCtrlxStructure()
        ' Same layout as SetDefaultMateFc: the bound is MateTkDefaultNum, the table goes at index
        ' 1, and slot 0 keeps its default value.
        Dim DefMateTK(MateTkDefaultNum) As MateTkCtrlxStructure
        ' Same counter pattern as SetDefaultMateFc: it begins at 0 and is raised once, so the one
        ' steel table goes at index 1.
        Dim iDefTblIndex As Integer = 0
        ' Every j from 0 to 12 has its own Case below, so these empty starting values are
        ' overwritten on the first pass and never reach a slot.
        Dim SeisaKei As String = ""
        Dim SeisaMate As String = ""
        ' Raising the index before the assignment keeps slot 0 of DefMateTK unfilled, matching the
        ' concrete table layout.
        iDefTblIndex += 1
        ' The initializer sets only the identity fields. MateTKStd is created by the next
        ' statement, and that must happen before the loop writes MateTKStd(j), or the loop would
        ' index an array that does not exist yet.
        DefMateTK(iDefTblIndex) = New MateTkCtrlxStructure With
        {.TblID = 1, .TableName = "標準テーブル", .UseFlag = "1"}
        ' Bound 12 gives 13 elements, 0 to 12, which matches the loop. Unlike the outer table
        ' array, slot 0 is used here.
        DefMateTK(iDefTblIndex).MateTKStd = New MATETKSTDxStructure(12) {}
        ' Each of the 13 entries puts one bar size and grade into every member set, directional
        ' set and special slot. Every slot gets its own New object, so editing one slot does not
        ' change another.
        For j = 0 To 12
            ' SeisaKei and SeisaMate are declared outside the loop, so a j with no matching Case
            ' would quietly reuse the previous bar size and grade instead of failing.
            Select Case j
                ' Entries 0 and 1 both hold D10 SD295, so the 13 entries cover 12 distinct sizes.
                Case 0
                    ' j is used both as the array index and as the Select key, so reordering the
                    ' Cases changes which bar size each index holds. Code that needs a particular
                    ' size has to search BarKei instead of assuming an index.
                    SeisaKei = "D10"
                    SeisaMate = "SD295"
                Case 1
                    SeisaKei = "D10"
                    SeisaMate = "SD295"
                Case 2
                    ' From this entry on, each Case is one size larger than the one before: D13,
                    ' D16, D19, D22, D25, D29, D32, D35, D38, D41 and then D51.
                    SeisaKei = "D13"
                    SeisaMate = "SD295"
                Case 3
                    SeisaKei = "D16"
                    SeisaMate = "SD295"
                ' The grade steps up with size: D10 to D16 use SD295, D19 to D29 use SD345, and
                ' D32 to D51 use SD490.
                Case 4
                    ' At j = 4 the grade switches to SD345. The switch is written out in each Case
                    ' and not computed from a size test, so moving a grade boundary means editing
                    ' every affected Case by hand.
                    SeisaKei = "D19"
                    SeisaMate = "SD345"
                Case 5
                    ' Worked case: when j = 5, every one of the 79 bar slots in MateTKStd(5)
                    ' receives BarKei "D22" and BarMate "SD345".
                    SeisaKei = "D22"
                    SeisaMate = "SD345"
                Case 6
                    SeisaKei = "D25"
                    SeisaMate = "SD345"
                Case 7
                    SeisaKei = "D29"
                    SeisaMate = "SD345"
                Case 8
                    ' At j = 8 the first SD490 entry appears. Entries 8 to 12 all use that grade.
                    SeisaKei = "D32"
                    SeisaMate = "SD490"
                Case 9
                    SeisaKei = "D35"
                    SeisaMate = "SD490"
                Case 10
                    SeisaKei = "D38"
                    SeisaMate = "SD490"
                Case 11
                    SeisaKei = "D41"
                    SeisaMate = "SD490"
                Case 12
                    ' D51 comes straight after D41 with no size between them. It sits at index 12,
                    ' the array's upper bound, so adding a size here means raising the bound 12 in
                    ' both the array creation and the For statement.
                    SeisaKei = "D51"
                    SeisaMate = "SD490"
            End Select
            'TableNumber
            DefMateTK(iDefTblIndex).MateTKStd(j) = New MATETKSTDxStructure With {
            .StandardRebar = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                .BarKei = SeisaKei, .BarMate = SeisaMate},
            .RebarSet01 = New MATETKSTDxStructure.MemberRebarSet With {
                .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet02 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet03 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet04 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet05 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet06 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet07 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .DirectionalSet01 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .DirectionalSet02 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
            .DirectionalSet03 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
           .DirectionalSet04 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
            .DirectionalSet05 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .DirectionalSet06 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .DirectionalSet07 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .DirectionalSet08 = New MATETKSTDxStructure.DirectionalRebarSet With {
                 .MainX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .MainY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .HokyoY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherX = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .OtherY = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet08 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .RebarSet09 = New MATETKSTDxStructure.MemberRebarSet With {
                 .Hokyo = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Main = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                .Other = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}},
             .Spec01 = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
             .Spec02 = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate},
                 .VOID = New MATETKSTDxStructure.MATETKSTDxKEIMATE With {
                    .BarKei = SeisaKei, .BarMate = SeisaMate}}
        Next
        ' Per entry the loop creates 79 bar-size objects: 1 for StandardRebar, 27 for the nine
        ' member sets at three slots each, 48 for the eight directional sets at six slots each,
        ' and 3 for Spec01, Spec02 and VOID. With 13 entries that comes to 1027 separate objects
        ' per call, and none is shared with another slot or with an earlier call.
        Return DefMateTK
    End Function

    ''' <summary>No5高強度デフォルト材料表デ－タ定義</summary>
    ''' <remarks>データをセットする</remarks>
    Friend Function GetHighBarTable() As HIGHBARxStructure()
        ' The array runs from 0 to CodeValueTr and the rows below fill indices 1 to 57, so
        ' CodeValueTr must equal the row count. One more row without raising it throws
        ' IndexOutOfRangeException, and one row fewer leaves an empty slot at the end.
        Dim HighHKTInfo(CodeValueTr) As HIGHBARxStructure
        ' Each row below is written at i after the preceding i += 1, so the row number equals the
        ' array index. Inserting a row in the middle shifts the index of every row after it.
        Dim i As Integer = 0
        ' The index is raised before each assignment, so the first row lands at 1 and slot 0 keeps
        ' its default value.
        i += 1
        ' In each row Weight is about 0.785 times Area, e.g. 0.7133 × 0.785 ≈ 0.56 and 1.986 ×
        ' 0.785 ≈ 1.56, so keep that ratio when adding a row.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "H", .NominalDiameter = 10, .Mate = "HIDEC", .Area = 0.7133, .Weight = 0.56}
        i += 1
        ' Worked ratio: 1.267 × 0.785 ≈ 0.9946, stored as Weight 0.995. The same Area and Weight
        ' pair appears on every 13 mm row that uses 1.267.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "H", .NominalDiameter = 13, .Mate = "HIDEC", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "H", .NominalDiameter = 16, .Mate = "HIDEC", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' The HDD rows repeat the H rows exactly, with the same Mate HIDEC, the same diameters and
        ' the same Area and Weight. Only BarDiameter tells them apart, so a lookup has to match
        ' BarDiameter together with NominalDiameter.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "HDD", .NominalDiameter = 10, .Mate = "HIDEC", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "HDD", .NominalDiameter = 13, .Mate = "HIDEC", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "HDD", .NominalDiameter = 16, .Mate = "HIDEC", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' Area here is 0.713, while the other 10 mm rows store 0.7133. An exact equality test on
        ' Area across groups would treat this row as a different section.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "K", .NominalDiameter = 10, .Mate = "SBPDN", .Area = 0.713, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "K", .NominalDiameter = 13, .Mate = "SBPDN", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "K", .NominalDiameter = 16, .Mate = "SBPDN", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' RB has pairs of diameters with equal Area and Weight: 6.2 and 6, 7.1 and 7, 10.7 and 11,
        ' 12.6 and 13. Two NominalDiameter values therefore give the same section.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 6.2, .Mate = "SBPDN", .Area = 0.3, .Weight = 0.24}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 7.1, .Mate = "SBPDN", .Area = 0.4, .Weight = 0.31}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 10.7, .Mate = "SBPDN", .Area = 0.9, .Weight = 0.71}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 12.6, .Mate = "SBPDN", .Area = 1.25, .Weight = 0.98}
        i += 1
        ' RB 6 follows RB 12.6, not RB 6.2, so within RB the paired diameters are listed as two
        ' runs and not side by side. Code that needs the partner of a diameter has to search and
        ' cannot step to the next index.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 6, .Mate = "SBPDN", .Area = 0.3, .Weight = 0.24}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 7, .Mate = "SBPDN", .Area = 0.4, .Weight = 0.31}
        i += 1
        ' RB 9 has no fractional partner. Its Weight 0.49 differs from the 0.5 stored for U 9 with
        ' the same Area 0.64, which shows that Weight is read per row and not derived from Area.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 9, .Mate = "SBPDN", .Area = 0.64, .Weight = 0.49}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 11, .Mate = "SBPDN", .Area = 0.9, .Weight = 0.71}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "RB", .NominalDiameter = 13, .Mate = "SBPDN", .Area = 1.25, .Weight = 0.98}
        i += 1
        ' The S group, with Mate KSS, reuses the three 10, 13 and 16 mm Area and Weight pairs of
        ' the H group.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "S", .NominalDiameter = 10, .Mate = "KSS", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "S", .NominalDiameter = 13, .Mate = "KSS", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "S", .NominalDiameter = 16, .Mate = "KSS", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' Within the U group the rows are not in ascending NominalDiameter order (12.6 comes
        ' before 9), so code that walks this table cannot assume the rows are sorted by size.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 7.1, .Mate = "SBPD", .Area = 0.4, .Weight = 0.315}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 10.7, .Mate = "SBPD", .Area = 0.9, .Weight = 0.71}
        i += 1
        ' Only the U group has an 11.8 row. Worked ratio: 1.101 × 0.785 ≈ 0.8643, stored as 0.864.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 11.8, .Mate = "SBPD", .Area = 1.101, .Weight = 0.864}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 12.6, .Mate = "SBPD", .Area = 1.25, .Weight = 0.98}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 9, .Mate = "SBPD", .Area = 0.64, .Weight = 0.5}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 11, .Mate = "SBPD", .Area = 0.9, .Weight = 0.71}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "U", .NominalDiameter = 13, .Mate = "SBPD", .Area = 1.25, .Weight = 0.98}
        i += 1
        ' UD shares Mate SBPD with U but uses the 10, 13 and 16 sizes of the H group. Mate alone
        ' does not identify a group.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UD", .NominalDiameter = 10, .Mate = "SBPD", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UD", .NominalDiameter = 13, .Mate = "SBPD", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UD", .NominalDiameter = 16, .Mate = "SBPD", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' UH 6 has Area 0.3167 and Weight 0.249 (0.3167 × 0.785 ≈ 0.2486), which differs from the
        ' 0.3 and 0.24 of RB 6. A 6 mm lookup gives different sections depending on BarDiameter.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UH", .NominalDiameter = 6, .Mate = "UHY", .Area = 0.3167, .Weight = 0.249}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UH", .NominalDiameter = 10, .Mate = "UHY", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UH", .NominalDiameter = 13, .Mate = "UHY", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UH", .NominalDiameter = 16, .Mate = "UHY", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' The four UHD rows copy the four UH rows field for field except BarDiameter, including
        ' the shared Mate UHY.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UHD", .NominalDiameter = 6, .Mate = "UHY", .Area = 0.3167, .Weight = 0.249}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UHD", .NominalDiameter = 10, .Mate = "UHY", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UHD", .NominalDiameter = 13, .Mate = "UHY", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "UHD", .NominalDiameter = 16, .Mate = "UHY", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' From here to the end, each group (MD, T, OD, J, GD and TA) has exactly three rows, 10,
        ' 13 and 16, with the H group's Area and Weight. Only BarDiameter and Mate change.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "MD", .NominalDiameter = 10, .Mate = "MK785", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "MD", .NominalDiameter = 13, .Mate = "MK785", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "MD", .NominalDiameter = 16, .Mate = "MK785", .Area = 1.986, .Weight = 1.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "T", .NominalDiameter = 10, .Mate = "SPR785", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "T", .NominalDiameter = 13, .Mate = "SPR785", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "T", .NominalDiameter = 16, .Mate = "SPR785", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' This Mate value ends in half-width katakana. A string comparison against a full-width
        ' spelling of the same word will not match, so input must use the same character width.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "OD", .NominalDiameter = 10, .Mate = "OT685ﾌｰﾌﾟ", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "OD", .NominalDiameter = 13, .Mate = "OT685ﾌｰﾌﾟ", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "OD", .NominalDiameter = 16, .Mate = "OT685ﾌｰﾌﾟ", .Area = 1.986, .Weight = 1.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "J", .NominalDiameter = 10, .Mate = "JH785", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "J", .NominalDiameter = 13, .Mate = "JH785", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "J", .NominalDiameter = 16, .Mate = "JH785", .Area = 1.986, .Weight = 1.56}
        i += 1
        ' GD is row 52. With three rows each for GD and TA, the count reaches 57 at the last
        ' assignment.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "GD", .NominalDiameter = 10, .Mate = "GSD685", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "GD", .NominalDiameter = 13, .Mate = "GSD685", .Area = 1.267, .Weight = 0.995}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "GD", .NominalDiameter = 16, .Mate = "GSD685", .Area = 1.986, .Weight = 1.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "TA", .NominalDiameter = 10, .Mate = "SPR685", .Area = 0.7133, .Weight = 0.56}
        i += 1
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "TA", .NominalDiameter = 13, .Mate = "SPR685", .Area = 1.267, .Weight = 0.995}
        i += 1
        ' After this assignment i is 57, equal to CodeValueTr, so every slot from 1 to the upper
        ' bound holds a row. The groups run H, HDD, K, RB, S, U, UD, UH, UHD, MD, T, OD, J, GD and
        ' TA, with 3, 3, 3, 9, 3, 7, 3, 4, 4, 3, 3, 3, 3, 3 and 3 rows respectively.
        HighHKTInfo(i) = New HIGHBARxStructure With {.BarDiameter = "TA", .NominalDiameter = 16, .Mate = "SPR685", .Area = 1.986, .Weight = 1.56}
        ' Callers get CodeValueTr + 1 elements, with data only at indices 1 and above.
        Return HighHKTInfo
    End Function
#End Region

End Module
End Namespace
