' Loads the SCAD drawing-setting tables from a folder of text and binary files into String arrays
' that the caller passes ByRef, mostly indexed from 1 so that element 0 stays unused. Each public
' reader picks a file name, either fixed or chosen by a Kind, ZuNo or loop number, and hands it to
' ReadTableFile. ReadTableFile parses the Shift_JIS text line by line into ScadTableData entries,
' and the reader then copies the parsed values in file order into its array. The .ind/.tbl
' families first load a fixed-layout binary index through ReadIndexFile and then fill one row of a
' two-dimensional array per numbered table file. Every reader resizes its output before reading,
' so even on a False result the caller gets a freshly sized array.
Imports System.IO
Imports System.Text

Namespace GarroLor
Partial Public Class SircadTool

    ''' <summary>
    ''' 寸法SCADﾃｰﾌﾞﾙ読込（DW-Msize.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">配置図寸法ﾃﾞｰﾀﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">配置図寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwMsize(ByVal ScadTablePath As String, _
                              ByRef Param() As String) As Boolean

        ' The result starts False and turns True only after the file has been parsed, so a missing
        ' or empty DW-Msize.tbl returns False with Param holding 454 empty (Nothing) elements.
        ReadScadDwMsize = False

        '変数初期化
        ReDim Param(453)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "DW-Msize.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                ' Values from all lines are flattened into one sequence starting at index 1. A
                ' table yielding more than 453 values would index past the bound set above.
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ' If the table supplies fewer than 453 values, the last three slots get defaults. For
        ' example, with 450 values read, slots 451 and 452 become "100" and 453 becomes "1". With
        ' 451 or 452 values read, the values already stored at those slots are replaced by the
        ' defaults as well.
        If pcnt < 453 Then
            Param(451) = "100"
            Param(452) = "100"
            Param(453) = "1"
        End If

        ' Success is reported only after the copy loop. An exception from an oversized table would
        ' escape before this point.
        ReadScadDwMsize = True

    End Function

    ''' <summary>
    ''' 寸法SCADﾃｰﾌﾞﾙ読込（DW-Mfont.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">配置図寸法ﾃﾞｰﾀﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">配置図寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwMfont(ByVal ScadTablePath As String, _
                                 ByRef Param() As String) As Boolean

        ' Same pattern as ReadScadDwMsize but without defaults. Up to 80 values are stored at
        ' 1..80, and any slot the file does not reach stays Nothing.
        ReadScadDwMfont = False

        '変数初期化
        ReDim Param(80)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "DW-Mfont.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                ' A 1-based running counter shared across lines, so a line holding three
                ' comma-separated values advances it by three.
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadDwMfont = True

    End Function

    ''' <summary>
    ''' 寸法SCADﾃｰﾌﾞﾙ読込（DW-Michi.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">配置図寸法ﾃﾞｰﾀﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">配置図寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwMichi(ByVal ScadTablePath As String, _
                                ByRef Param() As String) As Boolean

        ' Reads DW-Michi.tbl into slots 1..30. Unfilled slots stay Nothing, and a False result
        ' still leaves the 31-element array in place.
        ReadScadDwMichi = False

        '変数初期化
        ReDim Param(30)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "DW-Michi.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadDwMichi = True

    End Function

    ''' <summary>
    ''' 寸法SCADﾃｰﾌﾞﾙ読込（DW-Mslt.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">配置図寸法ﾃﾞｰﾀﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">配置図寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwMslt(ByVal ScadTablePath As String, _
                         ByRef Param() As String) As Boolean

        ' Reads DW-Mslt.tbl into slots 1..7, following the same read-then-flatten pattern as the
        ' readers above.
        ReadScadDwMslt = False

        '変数初期化
        ReDim Param(7)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "DW-Mslt.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadDwMslt = True

    End Function

    ''' <summary>
    ''' 寸法SCADﾃｰﾌﾞﾙ読込（DW-Mrot.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">配置図寸法ﾃﾞｰﾀﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">配置図寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwMrot(ByVal ScadTablePath As String, _
                                ByRef Param() As String) As Boolean

        ' Param is first sized to upper bound 2 so that a failed read still returns a small empty
        ' array. After a successful read it is resized to the number of lines.
        ReadScadDwMrot = False

        '変数初期化
        ReDim Param(2)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "DW-Mrot.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        ReDim Param(ScadTableDatas.Count)
        ' The array's upper bound equals the line count, so the total number of values may not
        ' exceed the number of lines. A table with one value per line fills slots 1..Count
        ' exactly.
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadDwMrot = True

    End Function

    ''' <summary>
    ''' 加工ﾊﾟﾗﾒｰﾀｰ読込
    ''' </summary>
    ''' <param name="ScadTablePath">加工ﾊﾟﾗﾒｰﾀｰのフォルダパス</param>
    ''' <param name="Param">加工ﾊﾟﾗﾒｰﾀｰ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadKakoPar(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        'KAKO-PR2.tblファイル構成
        '①品𥴱データ数(n)
        '②加工設定(n)
        '  1行目  孔加工制御F
        '  2行目  孔位置補正F
        '  3行目  孔_点(PX)
        '  4行目    (PY)

        ReadScadKakoPar = False

        '変数初期化
        ReDim Param(49)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "KAKO-PR2.tbl", ScadTableDatas, True) = False Then
            ' On failure Param keeps upper bound 49 with all slots Nothing.
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        ' The table is read with SpaceSplit True, so a line such as "1 0" yields two values. The
        ' flattened order follows the layout described above, one group of settings per item.
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadKakoPar = True

    End Function

    ''' <summary>
    ''' 建具M寸法ﾘｽﾄ-ｶｯﾄｵｰﾀﾞｰ読込（MListW1.tbl～MListW15.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">建具寸法SCADﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="Param">建具M寸法ﾘｽﾄ-ｶｯﾄｵｰﾀﾞｰﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadMListW(ByVal ScadTablePath As String, _
                                ByVal Kind As Integer, _
                                ByRef Param() As String) As Boolean

        ' Selects one of fifteen cut-order tables by Kind and sizes Param to that table's expected
        ' value count. Kinds 1 through 6 allow a single value at index 1.
        ReadScadMListW = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadFileName As String = ""

        '変数初期化
        ReDim Param(100)    'ﾃｰﾌﾞﾙの最大

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
        Select Case Kind
            ' Each Case replaces the general ReDim to 100 with a tighter bound. A Kind outside
            ' 1..15 matches no Case, so Param keeps upper bound 100 and no file name is set.
            Case 1
                ScadFileName = "MListW1.tbl"
                ReDim Param(1)

            Case 2
                ScadFileName = "MListW2.tbl"
                ReDim Param(1)

            Case 3
                ScadFileName = "MListW3.tbl"
                ReDim Param(1)

            Case 4
                ScadFileName = "MListW4.tbl"
                ReDim Param(1)

            Case 5
                ScadFileName = "MListW5.tbl"
                ReDim Param(1)

            Case 6
                ScadFileName = "MListW6.tbl"
                ReDim Param(1)

            ' Kind 7 has the largest table here, with up to 18 values.
            Case 7
                ScadFileName = "MListW7.tbl"
                ReDim Param(18)

            Case 8
                ScadFileName = "MListW8.tbl"
                ReDim Param(9)

            Case 9
                ScadFileName = "MListW9.tbl"
                ReDim Param(8)

            Case 10
                ScadFileName = "MListW10.tbl"
                ReDim Param(10)

            Case 11
                ScadFileName = "MListW11.tbl"
                ReDim Param(8)

            Case 12
                ScadFileName = "MListW12.tbl"
                ReDim Param(10)

            Case 13
                ScadFileName = "MListW13.tbl"
                ReDim Param(7)

            Case 14
                ScadFileName = "MListW14.tbl"
                ReDim Param(6)

            Case 15
                ScadFileName = "MListW15.tbl"
                ReDim Param(6)

        End Select

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, ScadFileName, ScadTableDatas) = False Then
            ' Leaves Param sized for the chosen Kind but entirely unfilled.
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                ' A table holding more values than the bound chosen for its Kind would index past
                ' the array.
                Param(pcnt) = Dat
            Next
        Next

        ReadScadMListW = True

    End Function

    ''' <summary>
    ''' 図面寸法ﾃﾞｰﾀ読込
    ''' </summary>
    ''' <param name="ScadTablePath">図面寸法ﾃﾞｰﾀﾌｧｲﾙのフォルダパス</param>
    ''' <param name="ZuNo">図面NO</param>
    ''' <param name="Param">図面寸法ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadZuDim(ByVal ScadTablePath As String, _
                                         ByVal ZuNo As Integer, _
                                         ByRef Param() As String) As Boolean

        ' Reads the dimension table for drawing number ZuNo (1..50) into a buffer of up to 24
        ' values. The buffer is then trimmed to the count actually read.
        ReadScadZuDim = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadFileName As String = ""

        '変数初期化
        ReDim Param(24)

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
        Select Case ZuNo

            ' The file numbers do not follow ZuNo sequentially. The mapping is fixed per case: for
            ' example, ZuNo 3 reads ZuDim004.tbl and ZuNo 29 reads ZuDim3011.tbl.
            Case 1   'K-1:窓paｶｳﾝﾀｰ(ｻｲｽﾞ)
                ScadFileName = "ZuDim001.tbl"

            Case 2   'K-15:窓paｶｳﾝﾀｰ(ｻｲｽﾞ)
                ScadFileName = "ZuDim002.tbl"

            Case 3   'K-18:窓paｶｳﾝﾀｰ(ｻｲｽﾞ)
                ScadFileName = "ZuDim004.tbl"

            Case 4   'K-35:窓paｶｳﾝﾀｰ(ｻｲｽﾞ)
                ScadFileName = "ZuDim005.tbl"

            Case 5   'A-34:窓pa踏面(ｻｲｽﾞ)
                ScadFileName = "ZuDim006.tbl"

            Case 6   'A-51:窓pa踏面(ｻｲｽﾞ)
                ScadFileName = "ZuDim007.tbl"

            Case 7   'PL-001(ｿﾞｰﾝ-1外廻)
                ScadFileName = "ZuDim101.tbl"

            Case 8   'PL-002(ｿﾞｰﾝ-2外廻)
                ScadFileName = "ZuDim102.tbl"

            Case 9   'PL-003(ｿﾞｰﾝ-3外廻)
                ScadFileName = "ZuDim103.tbl"

            Case 10  'PL-101(ｿﾞｰﾝ-1内腰)
                ScadFileName = "ZuDim201.tbl"

            Case 11  'PL-102(ｿﾞｰﾝ-1内腰)
                ScadFileName = "ZuDim202.tbl"

            Case 12  'PL-103(ｿﾞｰﾝ-1内腰)
                ScadFileName = "ZuDim203.tbl"

            Case 13  'PL-104(ｿﾞｰﾝ-1内腰)
                ScadFileName = "ZuDim204.tbl"

            Case 14  'PL-105(ｿﾞｰﾝ-2内腰)
                ScadFileName = "ZuDim205.tbl"

            Case 15  'PL-106(ｿﾞｰﾝ-2内腰)
                ScadFileName = "ZuDim206.tbl"

            Case 16  'PL-107(ｿﾞｰﾝ-2内腰)
                ScadFileName = "ZuDim207.tbl"

            Case 17  'PL-108(ｿﾞｰﾝ-3内腰)
                ScadFileName = "ZuDim208.tbl"

            Case 18  'PL-109(ｿﾞｰﾝ-3内腰)
                ScadFileName = "ZuDim209.tbl"

            Case 19  'PL-110(ｿﾞｰﾝ-3内腰)
                ScadFileName = "ZuDim210.tbl"

            Case 20  'PL-111(吹抜内腰)
                ScadFileName = "ZuDim211.tbl"

            Case 21  'PL-101(吹抜内腰)
                ScadFileName = "ZuDim221.tbl"

            Case 22  'PL-112(吹抜内腰)
                ScadFileName = "ZuDim212.tbl"

            Case 23  'PL-302(2階内腰)
                ScadFileName = "ZuDim213.tbl"

            Case 24  'PL-201(1階内腰)
                ScadFileName = "ZuDim216.tbl"

            Case 25  'PL-202(1階内腰)
                ScadFileName = "ZuDim217.tbl"

            Case 26  'PL-203(1階内腰)
                ScadFileName = "ZuDim218.tbl"

            Case 27  'PL-204(1階内腰)
                ScadFileName = "ZuDim219.tbl"

            Case 28  'PL-212(1階内腰)
                ScadFileName = "ZuDim220.tbl"

            Case 29  'PL-303(2階内腰)
                ScadFileName = "ZuDim3011.tbl"

            Case 30  'PL-304(2階内腰)
                ScadFileName = "ZuDim3012.tbl"

            Case 31  'PL-307(2階内腰)
                ScadFileName = "ZuDim3021.tbl"

            Case 32  'PL-308(2階内腰)
                ScadFileName = "ZuDim3022.tbl"

            Case 33  'PL-309(2階内腰)
                ScadFileName = "ZuDim3023.tbl"

            Case 34  'PL-310(2階内腰)
                ScadFileName = "ZuDim3024.tbl"

            Case 35  'PL-305(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim303.tbl"

            Case 36  'PL-306(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim304.tbl"

            Case 37  'PL-307(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim305.tbl"

            Case 38  'PL-308(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim306.tbl"

            Case 39  'PL-309(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim307.tbl"

            Case 40  'PL-310(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim308.tbl"

            Case 41  'PL-103(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim309.tbl"

            Case 42  'PL-311(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim3101.tbl"

            Case 43  'PL-312(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim3102.tbl"

            Case 44  'PL-313(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim311.tbl"

            Case 45  'PL-314(2階腰ｶｳﾝﾀｰ)
                ScadFileName = "ZuDim312.tbl"

            Case 46  'PL-211(1階内腰)
                ScadFileName = "ZuDim801.tbl"

            Case 47  'PL-213(1階内腰)
                ScadFileName = "ZuDim804.tbl"

            Case 48  'PL-313(2階内腰)
                ScadFileName = "ZuDim810.tbl"

            Case 49  'PL-314(2階内腰)
                ScadFileName = "ZuDim811.tbl"

            Case 50  'PL-315(2階内腰)
                ScadFileName = "ZuDim812.tbl"

        End Select

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, ScadFileName, ScadTableDatas) = False Then
            ' When no file can be read, the untrimmed 25-element array is returned with the False
            ' result.
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        '配列縮小
        ReDim Preserve Param(pcnt)

        ' The ReDim Preserve just above trims the array so that UBound(Param) equals the number of
        ' values read. For example, a file with 12 values returns an array bounded 0..12. A
        ' successful read stores at least one value because every parsed line yields at least one
        ' element.
        ReadScadZuDim = True

    End Function

    ''' <summary>
    ''' ﾀｸﾞ設定ﾃｰﾌﾞﾙ読込（TagSt.ind、TagSt1.tbl ～TagSt9.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">ﾀｸﾞ設定ﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="ParamInd">ﾀｸﾞ設定ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ配列</param>
    ''' <param name="ParamTbl">ﾀｸﾞ設定ﾃｰﾌﾞﾙﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadTagSt(ByVal ScadTablePath As String, _
                                         ByRef ParamInd() As String, _
                                         ByRef ParamTbl(,) As String) As Boolean

        ' Loads the tag-setting index and then up to nine numbered tag tables into ParamTbl(i,
        ' 1..150), one row per table number i. Row 0 and column 0 are unused.
        ReadScadTagSt = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadIndFileName As String = "TagSt.ind"
        Dim ScadFileName As String = ""

        '変数初期化
        ReDim ParamInd(27)
        ' Each table may contribute up to 150 flattened values; more would index past the second
        ' dimension.
        ReDim ParamTbl(9, 150)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込（ﾀｸﾞ設定ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ）
        If ReadIndexFile(ScadTablePath, ScadIndFileName, ParamInd) = False Then
            ' Without the index file nothing else is read and the result stays False. ParamTbl
            ' keeps its fresh 10×151 shape.
            Exit Function
        End If

        'ﾀｸﾞ設定ﾃｰﾌﾞﾙ1～9
        For i = 1 To 9

            'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
            Select Case i
                Case 1
                    ScadFileName = "TagSt1.tbl"

                Case 2
                    ScadFileName = "TagSt2.tbl"

                Case 3
                    ScadFileName = "TagSt3.tbl"

                Case 4
                    ScadFileName = "TagSt4.tbl"

                Case 5
                    ScadFileName = "TagSt5.tbl"

                Case 6
                    ScadFileName = "TagSt6.tbl"

                Case 7
                    ScadFileName = "TagSt7.tbl"

                Case 8
                    ScadFileName = "TagSt8.tbl"

                Case 9
                    ScadFileName = "TagSt9.tbl"

            End Select

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ
            ScadTableDatas = New List(Of ScadTableData)

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
            If ReadTableFile(ScadTablePath, ScadFileName, ScadTableDatas) = False Then
                ' A missing or empty table is skipped rather than failing the whole load, so its
                ' row stays all Nothing.
                Continue For
            End If

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ格納
            Dim pcnt As Integer = 0
            For Each ScadTableData As ScadTableData In ScadTableDatas
                For Each Dat As String In ScadTableData.Dat
                    pcnt = pcnt + 1
                    ' The counter restarts at 0 for each table, so every row begins at column 1.
                    ParamTbl(i, pcnt) = Dat
                Next
            Next

            ' The result becomes True as soon as any one of the nine tables loads. The caller
            ' cannot tell from the Boolean alone which rows were filled.
            ReadScadTagSt = True

        Next

    End Function

    ''' <summary>
    ''' ﾀｸﾞ内容定義ﾃﾞｰﾀﾃｰﾌﾞﾙ読込（TagDef.csv）
    ''' </summary>
    ''' <param name="ScadTablePath">ﾀｸﾞ内容定義ﾃﾞｰﾀﾃｰﾌﾞﾙのフォルダパス</param>
    ''' <param name="Param">配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadTagDef(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads TagDef.csv with SpaceSplit False and TrimQuote False, so the fields keep their
        ' double quotes.
        ReadScadTagDef = False

        '変数初期化
        ReDim Param(0)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "TagDef.csv", ScadTableDatas, False, False) = False Then
            ' On failure Param is the single-element array created above.
            Exit Function
        End If

        '配列格納
        ReDim Param(ScadTableDatas.Count)
        ' Exactly one slot per line, 1..Count, because each line is stored as one entry rather
        ' than flattened.
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            pcnt = pcnt + 1
            ' Joining with the same comma the line was split on rebuilds the normalized line text.
            ' For example, the line a,"b",c is stored back as a,"b",c, with its quotes intact.
            Param(pcnt) = String.Join(",", ScadTableData.Dat)
        Next

        ReadScadTagDef = True

    End Function

    ''' <summary>
    ''' 建具図面条件ファイル読込
    ''' </summary>
    ''' <param name="ScadTablePath">ファイルパス</param>
    ''' <param name="ZuNo">図面種類</param>
    ''' <param name="Param1">建具図面条件ファイル１データ配列</param>
    ''' <param name="Param2">建具図面条件ファイル２データ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadDwJyoken(ByVal ScadTablePath As String, _
                               ByVal ZuNo As Integer, _
                               ByRef Param1() As String, _
                               ByRef Param2() As String) As Boolean

        ' Chooses one or two condition tables by drawing type ZuNo (1..20). It loads Param1 from
        ' the first file and Param2 from the second when there is one.
        ReadScadDwJyoken = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadFileName1 As String = ""
        Dim ScadFileName2 As String = ""

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        '変数初期化
        ReDim Param1(0)
        ReDim Param2(0)

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
        '     図面  ﾌｧｲﾙ名
        Select Case ZuNo
            ' ZuNo 1..9, 19 and 20 name only a first file, so Param2 keeps its single empty
            ' element. A ZuNo outside 1..20 sets neither name and the function returns False.
            Case 1
                ScadFileName1 = "DW-CMN.tbl"
                ScadFileName2 = ""
            Case 2
                ScadFileName1 = "DW-FUSE.tbl"
                ScadFileName2 = ""
            Case 3
                ScadFileName1 = "DW-HEIM.tbl"
                ScadFileName2 = ""
            Case 4
                ScadFileName1 = "DW-SHIN.tbl"
                ScadFileName2 = ""
            Case 5
                ScadFileName1 = "DW-JIKU.tbl"
                ScadFileName2 = ""
            Case 6
                ScadFileName1 = "DW-RKAK.tbl"
                ScadFileName2 = ""
            Case 7
                ScadFileName1 = "DW-SKAK.tbl"
                ScadFileName2 = ""
            Case 8
                ScadFileName1 = "DP-FUSE.tbl"
                ScadFileName2 = ""
            Case 9
                ScadFileName1 = "DP-JIKU.tbl"
                ScadFileName2 = ""
            Case 10
                ' ZuNo 10 through 18 pair a list table with a second table, and the two are read
                ' independently.
                ScadFileName1 = "DW-LSTF2.tbl"
                ScadFileName2 = "DW-LTPF2.tbl"
            Case 11
                ScadFileName1 = "DW-LISTG.tbl"
                ScadFileName2 = "DW-LTPRG.tbl"
            Case 12
                ScadFileName1 = "DW-LISTC.tbl"
                ScadFileName2 = "DW-LTPC2.tbl"
            Case 13
                ScadFileName1 = "DW-LISTW.tbl"
                ScadFileName2 = "DW-LTPRW.tbl"
            Case 14
                ScadFileName1 = "DW-LSTOW.tbl"
                ScadFileName2 = "DW-LPROW.tbl"
            Case 15
                ScadFileName1 = "DW-LTKUI.tbl"
                ScadFileName2 = "DW-LRKUI.tbl"
            Case 16
                ScadFileName1 = "DW-LISTB.tbl"
                ScadFileName2 = "DW-LTPRB.tbl"
            Case 17
                ScadFileName1 = "DW-LSTCJ.tbl"
                ScadFileName2 = "DW-LTRCJ.tbl"
            Case 18
                ScadFileName1 = "DW-LSTGJ.tbl"
                ScadFileName2 = "DW-LTRGJ.tbl"
            Case 19
                ScadFileName1 = "DW-RCPR2.tbl"
                ScadFileName2 = ""
            Case 20
                ScadFileName1 = "DW-SSPAR.tbl"
                ScadFileName2 = ""
        End Select

        'ﾃｰﾌﾞﾙﾌｧｲﾙ読込1
        If ScadFileName1 <> "" Then

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ
            ScadTableDatas = New List(Of ScadTableData)

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込1
            If ReadTableFile(ScadTablePath, ScadFileName1, ScadTableDatas) = True Then

                'データ配列
                ReDim Param1(ScadTableDatas.Count)
                ' Param1 is sized by line count before the copy, so the total number of values may
                ' not exceed the number of lines. The ReDim Preserve afterwards trims the array to
                ' the count actually stored.
                Dim pcnt As Integer = 0
                For Each ScadTableData As ScadTableData In ScadTableDatas
                    For Each Dat As String In ScadTableData.Dat
                        pcnt = pcnt + 1
                        Param1(pcnt) = Dat
                    Next
                Next

                '配列縮小
                ReDim Preserve Param1(pcnt)

                ' True is set as soon as the first file loads. A later failure of the second file
                ' does not reset it.
                ReadScadDwJyoken = True

            End If

        End If


        '--------------------------------------

        'ﾃｰﾌﾞﾙﾌｧｲﾙ読込2
        If ScadFileName2 <> "" Then

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ
            ScadTableDatas = New List(Of ScadTableData)

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込2
            If ReadTableFile(ScadTablePath, ScadFileName2, ScadTableDatas) = True Then

                'データ配列
                ReDim Param2(ScadTableDatas.Count)
                ' Same sizing rule as for Param1: the total values of the second file may not
                ' exceed its line count.
                Dim pcnt As Integer = 0
                For Each ScadTableData As ScadTableData In ScadTableDatas
                    For Each Dat As String In ScadTableData.Dat
                        pcnt = pcnt + 1
                        Param2(pcnt) = Dat
                    Next
                Next

                '配列縮小
                ReDim Preserve Param2(pcnt)

                ' The result is True if either file loaded. With both files present, a missing
                ' first file can still yield True through the second.
                ReadScadDwJyoken = True

            End If

        End If

    End Function

    ''' <summary>
    ''' 呼名ﾃｰﾌﾞﾙ読込（Tekkin.ind、Tekkin1.tbl ～Tekkin9.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">呼名ﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="ParamInd">呼名ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ配列</param>
    ''' <param name="ParamTbl">呼名ﾃｰﾌﾞﾙﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadTekkin(ByVal ScadTablePath As String, _
                                         ByRef ParamInd() As String, _
                                         ByRef ParamTbl(,) As String) As Boolean

        ' Same structure as ReadScadTagSt, applied to the Tekkin index and the tables
        ' Tekkin1..Tekkin9.
        ReadScadTekkin = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadIndFileName As String = "Tekkin.ind"
        Dim ScadFileName As String = ""

        '変数初期化
        ReDim ParamInd(27)
        ' Each Tekkin table may hold up to 56 flattened values in its row.
        ReDim ParamTbl(9, 56)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込（呼名ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ）
        If ReadIndexFile(ScadTablePath, ScadIndFileName, ParamInd) = False Then
            Exit Function
        End If

        '呼名ﾃｰﾌﾞﾙ1～9
        For i = 1 To 9

            'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
            Select Case i
                Case 1
                    ScadFileName = "Tekkin1.tbl"

                Case 2
                    ScadFileName = "Tekkin2.tbl"

                Case 3
                    ScadFileName = "Tekkin3.tbl"

                Case 4
                    ScadFileName = "Tekkin4.tbl"

                Case 5
                    ScadFileName = "Tekkin5.tbl"

                Case 6
                    ScadFileName = "Tekkin6.tbl"

                Case 7
                    ScadFileName = "Tekkin7.tbl"

                Case 8
                    ScadFileName = "Tekkin8.tbl"

                Case 9
                    ScadFileName = "Tekkin9.tbl"

            End Select

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ
            ScadTableDatas = New List(Of ScadTableData)

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
            If ReadTableFile(ScadTablePath, ScadFileName, ScadTableDatas) = False Then
                ' A missing table leaves its row of ParamTbl as Nothing without stopping the loop.
                Continue For
            End If

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ格納
            Dim pcnt As Integer = 0
            For Each ScadTableData As ScadTableData In ScadTableDatas
                For Each Dat As String In ScadTableData.Dat
                    pcnt = pcnt + 1
                    ParamTbl(i, pcnt) = Dat
                Next
            Next

            ' True once any table loads, as in ReadScadTagSt.
            ReadScadTekkin = True

        Next

    End Function

    ''' <summary>
    ''' 呼名素材名称ﾃｰﾌﾞﾙ読込（TekName.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">呼名素材名称ﾃｰﾌﾞﾙのフォルダパス</param>
    ''' <param name="Param">配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadTekName(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads TekName.tbl into slots 1..22. The array is not trimmed, so unfilled trailing slots
        ' stay Nothing.
        ReadScadTekName = False

        '変数初期化
        ReDim Param(22)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "TekName.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                ' A table holding more than 22 values would index past the array.
                Param(pcnt) = Dat
            Next
        Next

        ReadScadTekName = True

    End Function

    ''' <summary>
    ''' 建具表図面_請求数量表_材料名称表（SKouzai.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">建具表図面_請求数量表_材料名称表のパス</param>
    ''' <param name="Param">配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadSKouzai(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads SKouzai.tbl into a buffer of up to 297 values.
        ReadScadSKouzai = False

        '変数初期化
        ReDim Param(297)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "SKouzai.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        '配列縮小
        ReDim Preserve Param(pcnt)

        ' After the trim, UBound(Param) equals the number of values read. For example, 120 values
        ' give an array bounded 0..120.
        ReadScadSKouzai = True

    End Function

    ''' <summary>
    ''' 建具ｺｰﾅｰﾃﾞｰﾀ読込
    ''' </summary>
    ''' <param name="ScadTablePath">建具ｺｰﾅｰﾃﾞｰﾀのフォルダパス</param>
    ''' <param name="Param">建具ｺｰﾅｰﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadTcorner(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads Tcorner.tbl into a 48-element array.
        ReadScadTcorner = False

        '変数初期化
        ReDim Param(47)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "Tcorner.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = -1
        ' Unlike the other readers, the counter starts at -1, so the first value lands at index 0
        ' and up to 48 values fill slots 0..47.
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadTcorner = True

    End Function

    ''' <summary>
    ''' 各種設定ﾃｰﾌﾞﾙ読込（Layer.ind、Layer1.tbl ～Layer9.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">各種設定ﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="ParamInd">各種設定ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ配列</param>
    ''' <param name="ParamTbl">各種設定ﾃｰﾌﾞﾙﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadLayer(ByVal ScadTablePath As String, _
                                         ByRef ParamInd() As String, _
                                         ByRef ParamTbl(,) As String) As Boolean

        ' Same structure as ReadScadTagSt, applied to Layer.ind and the tables Layer1..Layer9.
        ReadScadLayer = False

        'ﾃｰﾌﾞﾙﾌｧｲﾙ名
        Dim ScadIndFileName As String = "Layer.ind"
        Dim ScadFileName As String = ""

        '変数初期化
        ReDim ParamInd(27)
        ' Each layer table may hold up to 1512 flattened values in its row.
        ReDim ParamTbl(9, 1512)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込（各種設定ﾃｰﾌﾞﾙｲﾝﾃﾞｯｸｽ）
        If ReadIndexFile(ScadTablePath, ScadIndFileName, ParamInd) = False Then
            Exit Function
        End If

        ' The loop number i selects both the file name and the ParamTbl row, so table n always
        ' lands in row n.
        For i = 1 To 9

            'ﾃｰﾌﾞﾙﾌｧｲﾙ名取得
            Select Case i
                Case 1
                    ScadFileName = "Layer1.tbl"

                Case 2
                    ScadFileName = "Layer2.tbl"

                Case 3
                    ScadFileName = "Layer3.tbl"

                Case 4
                    ScadFileName = "Layer4.tbl"

                Case 5
                    ScadFileName = "Layer5.tbl"

                Case 6
                    ScadFileName = "Layer6.tbl"

                Case 7
                    ScadFileName = "Layer7.tbl"

                Case 8
                    ScadFileName = "Layer8.tbl"

                Case 9
                    ScadFileName = "Layer9.tbl"

            End Select

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ
            ScadTableDatas = New List(Of ScadTableData)

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
            If ReadTableFile(ScadTablePath, ScadFileName, ScadTableDatas) = False Then
                Continue For
            End If

            'ﾃｰﾌﾞﾙﾃﾞｰﾀ格納
            Dim pcnt As Integer = 0
            For Each ScadTableData As ScadTableData In ScadTableDatas
                For Each Dat As String In ScadTableData.Dat
                    pcnt = pcnt + 1
                    ParamTbl(i, pcnt) = Dat
                Next
            Next

            ' True once any of the nine tables loads. Rows for missing tables stay Nothing.
            ReadScadLayer = True

        Next

    End Function

    ''' <summary>
    ''' レイヤー属性テーブル読込（LayZoku.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">レイヤー属性テーブルのフォルダパス</param>
    ''' <param name="Param">レイヤー属性テーブル配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadLayZoku(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads LayZoku.tbl, allowing up to three values per line.
        ReadScadLayZoku = False

        '変数初期化
        ReDim Param(0)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "LayZoku.tbl", ScadTableDatas) = False Then
            Exit Function
        End If

        '配列格納
        ReDim Param(ScadTableDatas.Count * 3)
        ' Param is sized to three slots per line, so a table whose lines each hold at most three
        ' comma-separated values fits. For example, 10 lines give slots 1..30.
        Dim pcnt As Integer = 0
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadLayZoku = True

    End Function

    ''' <summary>
    ''' 線種名定義ﾃﾞｰﾀ（LineKind.tbl）
    ''' </summary>
    ''' <param name="ScadTablePath">線種名定義ﾃﾞｰﾀテーブルのフォルダパス</param>
    ''' <param name="Param">線種名定義ﾃﾞｰﾀ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Public Shared Function ReadScadLineKind(ByVal ScadTablePath As String, ByRef Param() As String) As Boolean

        ' Reads LineKind.tbl with SpaceSplit True, so a line such as "A B C" fills slots 1..3.
        ReadScadLineKind = False

        '変数初期化
        ReDim Param(3)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ
        Dim ScadTableDatas As New List(Of ScadTableData)

        'ﾃｰﾌﾞﾙﾃﾞｰﾀ読込
        If ReadTableFile(ScadTablePath, "LineKind.tbl", ScadTableDatas, True) = False Then
            Exit Function
        End If

        '配列格納
        Dim pcnt As Integer = 0
        ' Up to three values fit, and a fourth would index past the array.
        For Each ScadTableData As ScadTableData In ScadTableDatas
            For Each Dat As String In ScadTableData.Dat
                pcnt = pcnt + 1
                Param(pcnt) = Dat
            Next
        Next

        ReadScadLineKind = True

    End Function

    ''' <summary>
    ''' ｲﾝﾃﾞｯｸｽﾌｧｲﾙ読込
    ''' </summary>
    ''' <param name="ScadTablePath">ﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="ScadFileName">ｲﾝﾃﾞｯｸｽﾌｧｲﾙ名</param>
    ''' <param name="Param">ｲﾝﾃﾞｯｸｽ配列</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Private Shared Function ReadIndexFile(ByVal ScadTablePath As String, _
                                          ByVal ScadFileName As String, _
                                          ByRef Param() As String) As Boolean

        ' Reads a fixed-layout binary index holding nine records of three fields each into
        ' Param(1..27).
        ReadIndexFile = False

        'ﾌｧｲﾙﾊﾟｽ
        Dim FilePath As String = ScadTablePath & ScadFileName
        ' The folder path is joined to the file name with no separator in between, so
        ' ScadTablePath must already end with a directory separator.
        Dim pcnt As Integer = 0

        '変数初期化
        ReDim Param(27)

        ' When the index file is absent, Param stays the freshly sized array of Nothing and the
        ' result is False.
        If File.Exists(FilePath) Then

            Dim fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim br As New BinaryReader(fs)
            ' Reading starts from the first byte of the file, because the records are positional
            ' and have no header.
            br.BaseStream.Position = 0

            'ｲﾝﾃﾞｯｸｽ格納
            pcnt = 0
            ' Each of the nine records calls ReadTrimmedString with 1, 1 and 34 in turn, so record
            ' k fills slots 3k-2, 3k-1 and 3k. For example, record 2 fills slots 4..6.
            For k = 1 To 9
                pcnt = pcnt + 1
                Param(pcnt) = ReadTrimmedString(1, br)
                pcnt = pcnt + 1
                Param(pcnt) = ReadTrimmedString(1, br)
                pcnt = pcnt + 1
                Param(pcnt) = ReadTrimmedString(34, br)
            Next

            ' The reader and stream are closed only on this success path, after all nine records
            ' have been read.
            br.Close()
            br.Dispose()
            fs.Close()
            fs.Dispose()

            ' The result does not depend on the file's content beyond the nine reads completing.
            ReadIndexFile = True

        End If

    End Function

    ''' <summary>
    ''' ﾃｰﾌﾞﾙﾌｧｲﾙ読込
    ''' </summary>
    ''' <param name="ScadTablePath">ﾃｰﾌﾞﾙ群のフォルダパス</param>
    ''' <param name="ScadFileName">ﾃｰﾌﾞﾙﾌｧｲﾙ名</param>
    ''' <param name="ScadTableDatas">ﾃｰﾌﾞﾙﾃﾞｰﾀ</param>
    ''' <param name="SpaceSplit">空白区切り</param>
    ''' <param name="TrimQuote">ﾀﾞﾌﾞﾙｸｫｰﾃｰｼｮﾝ除去</param>
    ''' <returns>処理結果 True:正常 False:異常</returns>
    Private Shared Function ReadTableFile(ByVal ScadTablePath As String, _
                                          ByVal ScadFileName As String, _
                                          ByRef ScadTableDatas As List(Of ScadTableData), _
                                          Optional ByVal SpaceSplit As Boolean = False, _
                                          Optional ByVal TrimQuote As Boolean = True) As Boolean

        ' Parses a text table into ScadTableData entries, one entry per line, and returns True if
        ' at least one line was read.
        ReadTableFile = False

        'ﾌｧｲﾙﾊﾟｽ
        Dim FilePath As String = ScadTablePath & ScadFileName

        ' The caller's list is emptied first, so entries from an earlier read never mix with this
        ' file's lines.
        ScadTableDatas.Clear()

        ' As in ReadIndexFile, the path is formed by plain concatenation, and a missing file
        ' returns False with the list left empty.
        If File.Exists(FilePath) Then

            ' Table files are decoded as Shift_JIS, so half-width katakana and kanji in the tables
            ' come through as the intended characters.
            Using sr As New StreamReader(FilePath, Encoding.GetEncoding("Shift_JIS"))

                ' Peek returns -1 at end of stream, so the loop reads every line, including a last
                ' line that lacks a trailing newline.
                While sr.Peek() > -1

                    '1行読込
                    Dim LineText As String = sr.ReadLine().Trim()
                    ' Trimming runs before normalization, so leading and trailing blanks never
                    ' produce empty first or last fields when a line is split on spaces.
                    LineText = NormalizeSpaces(LineText)

                    '分割
                    Dim Dats(0) As String
                    ' Space splitting takes precedence over commas only when SpaceSplit is True.
                    ' For example, with SpaceSplit on, "A B,C" yields "A" and "B,C", while with it
                    ' off the same line yields "A B" and "C".
                    If LineText.Contains(" ") And SpaceSplit Then
                        Dats = LineText.Split(" "c)
                    ElseIf LineText.Contains(",") Then
                        Dats = LineText.Split(","c)
                    Else
                        ' A line with no separator becomes a single value. A line that is still
                        ' empty after normalizing adds one empty string, which counts as a value
                        ' in the callers' flattening loops.
                        Dats(0) = LineText
                    End If

                    Dim TableData As ScadTableData

                    'ﾀﾞﾌﾞﾙｸｫｰﾃｰｼｮﾝ除去
                    If TrimQuote Then
                        For n = 0 To UBound(Dats)
                            ' Trim removes every leading and trailing double quote, not just one
                            ' pair. For example, "abc" becomes abc, and a field with only an
                            ' opening quote, such as "abc, also becomes abc.
                            If Dats(n).StartsWith("""") Or Dats(n).EndsWith("""") Then
                                Dats(n) = Dats(n).Trim(""""c)
                            End If
                        Next
                    End If

                    'ﾃｰﾌﾞﾙﾃﾞｰﾀ格納
                    TableData = New ScadTableData
                    ' Fields are stored in their order on the line, which the callers rely on when
                    ' they flatten them into positional arrays.
                    TableData.Dat.AddRange(Dats)
                    ScadTableDatas.Add(TableData)

                    ' Set inside the loop, so the result turns True with the first line. An empty
                    ' file leaves it False.
                    ReadTableFile = True

                End While

            End Using

        End If

    End Function

End Class
End Namespace
