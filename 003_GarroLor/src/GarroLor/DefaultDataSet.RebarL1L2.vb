' Fills a rebar length control record with a fixed default table: first the header fields, then 22
' rows, of which rows 1 to 21 receive data. Row 0 keeps only empty grade names and freshly created
' length blocks. Each populated row pairs a concrete-strength band, Fc1 to Fc2, with up to three
' bar-grade names and two blocks of eight length values, addressed by index 0 and 1. The record
' arrives by reference and is rebuilt in place, so any rows it held before are replaced. The
' allocation loop must run before the per-row blocks, because those blocks write into the objects
' it creates.
Option Strict Off
Option Explicit On
Namespace GarroLor
Partial Public Module DefaultDataSet

    '-----------------------------------------------------------------------------------------
    '　機能：配筋指針(２０１０年改定)の定着長さ・継手長さテーブルを設定
    '　引数：I/O Structure  テーブル
    '-----------------------------------------------------------------------------------------
    Friend Sub FillRebarTable(ByRef l As FileFormat.RebarL1L2CtrlxStructure)
        ' i indexes rows and j indexes grade-name slots; after the loop, i is reused as the row
        ' being filled by each block below.
        Dim i As Integer, j As Integer

        ' The header fields name and enable the table; nothing below reads them, so their position
        ' before the rows carries no dependency.
        l.TableName = "配筋指針(２０１０年改定)"     'テーブル名
        l.UseFlag = "1"                         '使用フラグ（"0":未使用 "1":使用)
        ' The row assignments below set no ID of their own, so this 0 is the only table identifier
        ' the routine writes.
        l.TblID = 0                             'テーブルＩＤ
        l.La2010 = 0                            '定着長 （０：La=20*db 1:La=25*db)

        ' ReDim without Preserve swaps in a new 22-element array (indices 0 to 21), discarding any
        ' rows the caller's record held; the bound here must match the loop's upper limit.
        ReDim l.TblRebarL1L2(21)                'Ｆｃ、ｆｙ、ＴＯＰ、位置毎のL1、L2,L3,2nd
        ' Every row, including the otherwise unused row 0, gets an instance and blank name slots
        ' before any data is written, so the later blocks only overwrite fields.
        For i = 0 To 21
            ' A fresh instance per index gives each row its own fields for the blocks below to
            ' write into.
            l.TblRebarL1L2(i) = New FileFormat.RebarL1L2xStructure
            ' Six slots, 0 to 5; slot 0 is never given a name anywhere in this routine, so grade
            ' names sit in slots 1 to 5, and no row uses more than three.
            ReDim l.TblRebarL1L2(i).BarMate(5)  '鉄筋種類 0:未定義
                                                '        1:SD295
                                                '        2:SD295A
                                                '        3:SD295B
            For j = 0 To 5
                ' Blank strings mark unused slots, so a row naming one grade holds empty strings
                ' in slots 2 to 5.
                l.TblRebarL1L2(i).BarMate(j) = ""
            Next
            ' Both length blocks are replaced with new instances on every row; these writes assume
            ' the row's L123 array already has indices 0 and 1 once constructed, because the loop
            ' never sizes it.
            l.TblRebarL1L2(i).L123(0) = New FileFormat.RebarL1L2xStructure.L123xStructure     '圧縮の有無 0:圧縮側
            l.TblRebarL1L2(i).L123(1) = New FileFormat.RebarL1L2xStructure.L123xStructure     '            1:引張側
        Next

        '-----------------------------------------------------------------------------------------
        '　機能："配筋指針(２０１０年改定)-1-.XLS"   　　表5.1.1 Ｆｃ12～18の場合
        '-----------------------------------------------------------------------------------------
        i = 1
        ' Row 1 opens the lowest strength band; with Fc1 at 0 it starts at zero and runs to 18,
        ' meeting the next band, 19 to 21, without a gap.
        l.TblRebarL1L2(i).Fc1 = 0
        l.TblRebarL1L2(i).Fc2 = 18
        '鉄筋種類Table
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        ' The three SD295 names share one row, so all three grades get identical lengths; rows for
        ' a single grade fill slot 1 only.
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''     22(規格降伏点(N/mm2)  345未満   手動編集 
        ''    295未満;295以上345未満;
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Block 0 always holds the smaller set: across every row its L1 and L2 are lower than
        ' block 1's, block 1's L2 is exactly 10 more, and block 0's L1 exceeds its L2 by 5.
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        ' L3B is 10 in block 0 and 20 in block 1 on every row, while L3Sd and L3Vd stay 10 and
        ' L3SM and L3VM stay 150 throughout; only L1, L2 and L2V vary with band and grade.
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        ' L2V equals L2 in both blocks of every row in this table, so editing one without the
        ' other would make that row the only place they differ.
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        ' Here block 1 gives L1 45 and L2 40, each 10 above block 0's 35 and 30.
        l.TblRebarL1L2(i).L123(1).L1 = 45
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1 345
        i = 2
        ' Row 2 keeps the 0 to 18 band for SD345 and differs from row 1 only in block 1's L1, 50
        ' instead of 45.
        l.TblRebarL1L2(i).Fc1 = 0
        l.TblRebarL1L2(i).Fc2 = 18
        ' No SD390 or SD490 row exists for the 0 to 18 band; those grades first appear in higher
        ' bands.
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 50
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 3
        ' Rows 3 to 5 cover 19 to 21 with one row per grade group: the SD295 family, SD345 and
        ' SD390.
        l.TblRebarL1L2(i).Fc1 = 19
        l.TblRebarL1L2(i).Fc2 = 21
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' In this band the SD295 lengths drop by 5 from the 0 to 18 band: block 0 goes from 35/30
        ' to 30/25, block 1 from 45/40 to 40/35.
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 40
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1 
        i = 4
        l.TblRebarL1L2(i).Fc1 = 19
        l.TblRebarL1L2(i).Fc2 = 21
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Row 4 matches row 3 except block 1's L1, which is 45 rather than 40.
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 45
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1 TOP
        i = 5
        l.TblRebarL1L2(i).Fc1 = 19
        l.TblRebarL1L2(i).Fc2 = 21
        '*****************************************************************************
        ' バー種類   配筋指針(２０１０年改定）鉄筋のＦｔの値
        '　手動編集　　　　２００７年改定では、
        '                SD295A、B                   SD295とし
        '　　　　　　　　　SD295、SD345、SD390      としたがここでは
        '　　　　　　　　　SD295                        ＳＤ345
        '                SD390                           SD390とする
        '*****************************************************************************
        l.TblRebarL1L2(i).BarMate(1) = "SD390"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Row 5, the first SD390 row, carries exactly row 2's SD345 values: 35/30 in block 0 and
        ' 50/40 in block 1.
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 50
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        'ＳＲＣＣ　Table1 Fc 'Table6
        i = 6
        ' This band starts at 24, so strengths above 21 and below 24 fall between the second and
        ' third bands; similar gaps lie between 27 and 30, 36 and 39, and 45 and 48.
        l.TblRebarL1L2(i).Fc1 = 24
        l.TblRebarL1L2(i).Fc2 = 27
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Across rows 6 to 9, block 0's L1 rises 25, 30, 35, 40 from SD295 to SD490; reading row
        ' 7, the SD345 entry, yields block 1 L1 40 and L2 35.
        l.TblRebarL1L2(i).L123(0).L1 = 25
        l.TblRebarL1L2(i).L123(0).L2 = 20
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 20
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 35
        l.TblRebarL1L2(i).L123(1).L2 = 30
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 30
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 7
        l.TblRebarL1L2(i).Fc1 = 24
        l.TblRebarL1L2(i).Fc2 = 27
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 40
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1 
        i = 8
        l.TblRebarL1L2(i).Fc1 = 24
        l.TblRebarL1L2(i).Fc2 = 27
        l.TblRebarL1L2(i).BarMate(1) = "SD390"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Row 8 (SD390) matches row 5 except block 1's L1, 45 here against 50.
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 45
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 9
        l.TblRebarL1L2(i).Fc1 = 24
        l.TblRebarL1L2(i).Fc2 = 27
        l.TblRebarL1L2(i).BarMate(1) = "SD490"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' SD490 appears from the 24 to 27 band upward, always as the fourth row of its band, and
        ' always carries that band's longest lengths, here 40/35 and 55/45.
        l.TblRebarL1L2(i).L123(0).L1 = 40
        l.TblRebarL1L2(i).L123(0).L2 = 35
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 35
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 55
        l.TblRebarL1L2(i).L123(1).L2 = 45
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 45
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        'ＳＲＣＣ　Table1 Fc 'Table11
        i = 10
        l.TblRebarL1L2(i).Fc1 = 30
        l.TblRebarL1L2(i).Fc2 = 36
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' In the 30 to 36 band, rows 10 and 11 hold identical lengths, so SD295 and SD345 share
        ' values here; they also equal row 6's.
        l.TblRebarL1L2(i).L123(0).L1 = 25
        l.TblRebarL1L2(i).L123(0).L2 = 20
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 20
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 35
        l.TblRebarL1L2(i).L123(1).L2 = 30
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 30
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 11
        l.TblRebarL1L2(i).Fc1 = 30
        l.TblRebarL1L2(i).Fc2 = 36
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 25
        l.TblRebarL1L2(i).L123(0).L2 = 20
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 20
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 35
        l.TblRebarL1L2(i).L123(1).L2 = 30
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 30
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 12
        l.TblRebarL1L2(i).Fc1 = 30
        l.TblRebarL1L2(i).Fc2 = 36
        l.TblRebarL1L2(i).BarMate(1) = "SD390"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 40
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 13
        l.TblRebarL1L2(i).Fc1 = 30
        l.TblRebarL1L2(i).Fc2 = 36
        l.TblRebarL1L2(i).BarMate(1) = "SD490"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        ' Block 1's L1 here is 15 above block 0's 35, as in rows 2, 4, 5 and 9; every other row
        ' has a gap of 10.
        l.TblRebarL1L2(i).L123(1).L1 = 50
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        'ＳＲＣＣ　Table1 Fc 'Table15
        i = 14
        l.TblRebarL1L2(i).Fc1 = 39
        l.TblRebarL1L2(i).Fc2 = 45
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' In the 39 to 45 band, rows 14 to 17 step up by 5 per grade in L1 and L2 of both blocks,
        ' from 20/15 and 30/25 for SD295 to 35/30 and 45/40 for SD490.
        l.TblRebarL1L2(i).L123(0).L1 = 20
        l.TblRebarL1L2(i).L123(0).L2 = 15
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 15
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 30
        l.TblRebarL1L2(i).L123(1).L2 = 25
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 25
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 15
        l.TblRebarL1L2(i).Fc1 = 39
        l.TblRebarL1L2(i).Fc2 = 45
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 25
        l.TblRebarL1L2(i).L123(0).L2 = 20
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 20
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 35
        l.TblRebarL1L2(i).L123(1).L2 = 30
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 30
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 16
        l.TblRebarL1L2(i).Fc1 = 39
        l.TblRebarL1L2(i).Fc2 = 45
        l.TblRebarL1L2(i).BarMate(1) = "SD390"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 40
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 17
        l.TblRebarL1L2(i).Fc1 = 39
        l.TblRebarL1L2(i).Fc2 = 45
        l.TblRebarL1L2(i).BarMate(1) = "SD490"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 35
        l.TblRebarL1L2(i).L123(0).L2 = 30
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 30
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 45
        l.TblRebarL1L2(i).L123(1).L2 = 40
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 40
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' As in the 30 to 36 band, rows 18 and 19 share identical lengths, and those values equal
        ' row 14's.
        i = 18
        l.TblRebarL1L2(i).Fc1 = 48
        l.TblRebarL1L2(i).Fc2 = 60
        l.TblRebarL1L2(i).BarMate(1) = "SD295"
        l.TblRebarL1L2(i).BarMate(2) = "SD295A"
        l.TblRebarL1L2(i).BarMate(3) = "SD295B"
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 20
        l.TblRebarL1L2(i).L123(0).L2 = 15
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 15
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 30
        l.TblRebarL1L2(i).L123(1).L2 = 25
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 25
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 19
        l.TblRebarL1L2(i).Fc1 = 48
        l.TblRebarL1L2(i).Fc2 = 60
        l.TblRebarL1L2(i).BarMate(1) = "SD345"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        l.TblRebarL1L2(i).L123(0).L1 = 20
        l.TblRebarL1L2(i).L123(0).L2 = 15
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 15
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 30
        l.TblRebarL1L2(i).L123(1).L2 = 25
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 25
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        'ＳＲＣＣ　Table1 Fc
        i = 20
        l.TblRebarL1L2(i).Fc1 = 48
        l.TblRebarL1L2(i).Fc2 = 60
        l.TblRebarL1L2(i).BarMate(1) = "SD390"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Row 20 holds SD390 with the same values as rows 10 and 11: 25/20 in block 0 and 35/30 in
        ' block 1.
        l.TblRebarL1L2(i).L123(0).L1 = 25
        l.TblRebarL1L2(i).L123(0).L2 = 20
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 20
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 35
        l.TblRebarL1L2(i).L123(1).L2 = 30
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 30
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

        ' Table1
        i = 21
        l.TblRebarL1L2(i).Fc1 = 48
        ' An upper bound of 60 closes the last band, so no row covers strengths above 60.
        l.TblRebarL1L2(i).Fc2 = 60
        l.TblRebarL1L2(i).BarMate(1) = "SD490"
        l.TblRebarL1L2(i).BarMate(2) = ""
        l.TblRebarL1L2(i).BarMate(3) = ""
        l.TblRebarL1L2(i).BarMate(4) = ""
        l.TblRebarL1L2(i).BarMate(5) = ""
        ' Row 21 is the last index the ReDim allows; adding a row requires raising both the ReDim
        ' bound and the loop limit first, or these indexed writes would go out of range.
        l.TblRebarL1L2(i).L123(0).L1 = 30
        l.TblRebarL1L2(i).L123(0).L2 = 25
        l.TblRebarL1L2(i).L123(0).L3B = 10
        l.TblRebarL1L2(i).L123(0).L3Sd = 10
        l.TblRebarL1L2(i).L123(0).L3SM = 150
        l.TblRebarL1L2(i).L123(0).L2V = 25
        l.TblRebarL1L2(i).L123(0).L3Vd = 10
        l.TblRebarL1L2(i).L123(0).L3VM = 150
        l.TblRebarL1L2(i).L123(1).L1 = 40
        l.TblRebarL1L2(i).L123(1).L2 = 35
        l.TblRebarL1L2(i).L123(1).L3B = 20
        l.TblRebarL1L2(i).L123(1).L3Sd = 10
        l.TblRebarL1L2(i).L123(1).L3SM = 150
        l.TblRebarL1L2(i).L123(1).L2V = 35
        l.TblRebarL1L2(i).L123(1).L3Vd = 10
        l.TblRebarL1L2(i).L123(1).L3VM = 150

    End Sub

End Module
End Namespace
