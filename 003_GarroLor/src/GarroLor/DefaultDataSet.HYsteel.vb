Imports SCLib4.SCSteel4.FileFormat
Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Builds the HY section table as a fixed array. Every entry has KEI "HY". Rows are sorted by
    ''' HH, then BB, then TW, then TF, all ascending. Each row's index is set by hand, so it does
    ''' not follow from its position in the code.
    ''' </summary>
    Friend Function CreateHySectionCatalog() As HYsteelxStructure()
        ' An upper bound of 135 gives 136 slots, indices 0 to 135. Slot 0 is never assigned and
        ' keeps the element type's default value. Adding a row past index 135 means raising this
        ' bound first, or the assignment throws IndexOutOfRangeException.
        Dim SteeelxDatas(135) As HYsteelxStructure '断面データ
        ' The first row goes to index 1, which leaves slot 0 empty. Later indices come from the
        ' literal in each num line, not from incrementing this value.
        Dim num As Integer = 1
        'add data
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 400,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        ' Index literals must stay unique. Reusing one silently overwrites the earlier row, and
        ' the skipped index then keeps its default value.
        num = 2
        ' Rows for the same HH and BB differ only in TW and TF. Here 400 x 200 x 9 steps TF from
        ' 12 to 16.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 400,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        ' Each literal is one more than the one before, so a literal can be checked by counting.
        ' The HH 400 block holds 5 rows at indices 1 to 5. Inserting a row inside a block while
        ' keeping the sort order and contiguous indices means renumbering every later literal by
        ' hand.
        num = 3
        ' Within this TW 9 run, TF goes 12, 16, 19, 22. The steps are 4, 3 and 3, not a constant,
        ' so the next TF cannot be computed from the previous one.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 400,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        ' Index 4 ends the TW 9 run of HH 400 at TF 22. No TW 9 row anywhere in the table has a
        ' larger TF.
        num = 4
        ' This row and the next one share HH 400, BB 200 and TF 22, and differ only in TW (9
        ' versus 12). A match on HH, BB and TF alone would find both rows, so TW is what tells
        ' them apart.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 400,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        ' TW rises to 12 only after the TW 9 rows for this HH and BB are listed. The same pattern
        ' repeats in each group below.
        num = 5
        ' HH 400 has a single TW 12 row, at TF 22. Its group therefore ends at index 5 with 5
        ' rows, fewer than the 13 rows of each HH 450 to HH 550 group.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 400,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        ' The HH 450 group covers indices 6 to 18, with BB 200 rows first and then BB 250 rows.
        num = 6
        ' A new HH restarts at the smallest BB, TW and TF, so TF drops from 22 back to 12 here.
        ' The drop marks a group boundary and does not break the ascending sort on HH first.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        num = 7
        ' Each New ... With builds a separate instance and sets only the six named members, in the
        ' order written. Any member of HYsteelxStructure not listed keeps its default value in
        ' every row.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 8
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 9
        ' Index 9 ends the HH 450 TW 9 run at TF 22. This run uses the same TF steps 12, 16, 19,
        ' 22 as the HH 400 run at indices 1 to 4.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 10
        ' Unlike HH 400, the HH 450 TW 12 run starts at TF 19. As a result, TF 19 and TF 22 each
        ' appear with both TW 9 and TW 12 in this BB 200 block.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 11
        ' The TW 12 run here is TF 19, 22, 25, three rows in steps of 3. This row sits between
        ' index 10 (TF 19) and index 12 (TF 25).
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 12
        ' Index 12 closes the BB 200 block of HH 450. Its 4 TW 9 rows plus 3 TW 12 rows give 7
        ' rows at indices 6 to 12.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        ' Within one HH, the wider BB rows come after the narrower ones. Here BB 250 starts at
        ' index 13.
        num = 13
        ' BB 250 rows start at TF 16, not 12. No BB 250 row anywhere in the table has TF 12; TF 12
        ' occurs only with BB 200 and TW 9.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 14
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 15
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 16
        ' The BB 250 TW 12 run is TF 22, 25, 28, one step above the BB 200 run of 19, 22, 25.
        ' Because of that shift, TF 28 appears for the first time at index 18.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 17
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 18
        ' Index 18 closes HH 450. Its 7 BB 200 rows and 6 BB 250 rows make up the 13 rows at
        ' indices 6 to 18.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 450,
        .BB = 250,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        ' The HH 500 group covers indices 19 to 31 and repeats the BB, TW and TF grid of HH 450.
        num = 19
        ' Each row from here to index 31 equals the row 13 indices earlier except that HH is 500
        ' instead of 450. For example, index 19 mirrors index 6 and index 31 mirrors index 18.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        num = 20
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 21
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 22
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 23
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 24
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 25
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 26
        ' BB 250 starts at index 26, the eighth row of the group, at the same position index 13
        ' holds in HH 450 (19 + 7 = 26).
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 27
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 28
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 29
        ' As at index 16, the BB 250 TW 12 run begins at TF 22. For BB 250 in this group, TF 19
        ' therefore appears only with TW 9.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 30
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 31
        ' Index 31 ends HH 500, and the next group begins at index 32 with no gap left between
        ' groups.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 500,
        .BB = 250,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        ' The HH 550 group covers indices 32 to 44 and uses the same 13-row grid as HH 450 and HH
        ' 500.
        num = 32
        ' Index 32 + k matches index 19 + k for k from 0 to 12, with HH 550 in place of HH 500. A
        ' change to one of these repeated groups does not carry over to the others.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        num = 33
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 34
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 35
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 36
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 37
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 38
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 39
        ' BB 250 begins at index 39, which is again the eighth row of the 13-row group (32 + 7).
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 40
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 41
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 42
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 43
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 44
        ' Index 44 closes HH 550 with the same TW 12, TF 28 row that ends HH 450 (index 18) and HH
        ' 500 (index 31).
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 550,
        .BB = 250,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        ' The HH 600 group is the largest, with indices 45 to 66 across BB 200, 250 and 300.
        num = 45
        ' Indices 45 to 51 match indices 32 to 38 with HH 600 in place of HH 550. After index 51
        ' that fixed offset stops holding, because HH 600 adds rows to each BB block.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        num = 46
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 47
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 48
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 49
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 50
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 51
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 52
        ' TF 28 appears with BB 200 here for the first time; the 13-row groups end their BB 200 TW
        ' 12 run at TF 25. This extra row is why HH 600 BB 250 starts at index 53 rather than 52.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 200,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        num = 53
        ' The TW 9 run of HH 600 BB 250 has only TF 16 and 19. That is one row shorter than the
        ' 16, 19, 22 run of HH 450 to HH 550.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 54
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 55
        ' Here TW 12 starts at TF 19, whereas the BB 250 TW 12 runs of HH 450 to HH 550 start at
        ' TF 22. TF 19 is therefore shared by indices 54 and 55, which differ only in TW.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 56
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 57
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 58
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        ' The first TW 16 row appears at HH 600. Before this index, TW is only 9 or 12.
        num = 59
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 16,
        .TF = 28,
        .RR = 13
        }
        num = 60
        ' TF 32, the largest TF in the table, appears here for the first time. It occurs only with
        ' TW 16, plus TW 19 in the final row.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 250,
        .TW = 16,
        .TF = 32,
        .RR = 13
        }
        ' BB 300 first appears here at index 61. Smaller HH values have no BB 300 rows.
        num = 61
        ' BB 300 rows skip TW 9 and start at TW 12, TF 19. No row with BB 300 anywhere in the
        ' table has TW 9.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 62
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 63
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 64
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        num = 65
        ' TF 28 appears with both TW 12 (index 64) and TW 16 (index 65). The step from TW 12 to TW
        ' 16 therefore happens without TF dropping back.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 16,
        .TF = 28,
        .RR = 13
        }
        num = 66
        ' Index 66 ends HH 600 with 22 rows: 8 BB 200 rows (45 to 52), 8 BB 250 rows (53 to 60)
        ' and 6 BB 300 rows (61 to 66).
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 600,
        .BB = 300,
        .TW = 16,
        .TF = 32,
        .RR = 13
        }
        ' The HH 650 group covers indices 67 to 79, with BB 200 and BB 250 only.
        num = 67
        ' The BB 200 block of HH 650 (indices 67 to 74) repeats HH 600's BB 200 block at indices
        ' 45 to 52 with only HH changed. That includes the TF 28 row at index 74.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 13
        }
        num = 68
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 13
        }
        num = 69
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 13
        }
        num = 70
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 13
        }
        num = 71
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 72
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 73
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 74
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 200,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        num = 75
        ' BB 250 for HH 650 has no TW 9 rows. It starts at TW 12, TF 19 and has five rows, indices
        ' 75 to 79.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 250,
        .TW = 12,
        .TF = 19,
        .RR = 13
        }
        num = 76
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 13
        }
        num = 77
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 13
        }
        num = 78
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 250,
        .TW = 12,
        .TF = 28,
        .RR = 13
        }
        num = 79
        ' This is the only TW 16 row of HH 650, and it reuses the TF 28 of the TW 12 row just
        ' before it.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 650,
        .BB = 250,
        .TW = 16,
        .TF = 28,
        .RR = 13
        }
        ' From this row on, RR is 18 instead of 13. Rows 1 to 79 (HH 400 to 650) use 13, and rows
        ' 80 onward (HH 700 to 900) use 18.
        num = 80
        ' HH 700 BB 200 starts with TW 9 at TF 12 to 22. Its TW 12 run then starts at TF 22 rather
        ' than 19, which gives 7 rows (80 to 86) instead of the 8 in HH 600 and HH 650.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 9,
        .TF = 12,
        .RR = 18
        }
        num = 81
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 9,
        .TF = 16,
        .RR = 18
        }
        num = 82
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 9,
        .TF = 19,
        .RR = 18
        }
        num = 83
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 9,
        .TF = 22,
        .RR = 18
        }
        num = 84
        ' Indices 83 and 84 both have TF 22 and differ only in TW 9 versus TW 12.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 12,
        .TF = 22,
        .RR = 18
        }
        num = 85
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 12,
        .TF = 25,
        .RR = 18
        }
        num = 86
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 200,
        .TW = 12,
        .TF = 28,
        .RR = 18
        }
        num = 87
        ' BB 250 for HH 700 has TW 9 rows again, at TF 16 and 19. HH 650 BB 250 had no TW 9 rows.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 9,
        .TF = 16,
        .RR = 18
        }
        num = 88
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 9,
        .TF = 19,
        .RR = 18
        }
        num = 89
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 12,
        .TF = 19,
        .RR = 18
        }
        num = 90
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 18
        }
        num = 91
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 18
        }
        ' TW 14 appears only in the HH 700 group and later ones.
        num = 92
        ' TW 14 follows TW 12 at the same TF 25, so indices 91 and 92 differ only in TW. The BB
        ' 250 block of HH 700 holds 7 rows, indices 87 to 93.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 93
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 250,
        .TW = 14,
        .TF = 28,
        .RR = 18
        }
        num = 94
        ' The BB 300 block (94 to 99) steps TW through 12, 14 and 16: TF 19, 22, 25, then TF 25,
        ' 28, then TF 28. At each TW change, TF stays at the last value of the run before it.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 12,
        .TF = 19,
        .RR = 18
        }
        num = 95
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 12,
        .TF = 22,
        .RR = 18
        }
        num = 96
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 12,
        .TF = 25,
        .RR = 18
        }
        num = 97
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 98
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 14,
        .TF = 28,
        .RR = 18
        }
        num = 99
        ' Index 99 ends HH 700 with 20 rows: 7 for BB 200, 7 for BB 250 and 6 for BB 300.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 700,
        .BB = 300,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        ' The HH 750 group covers indices 100 to 104 and has only BB 250 rows.
        num = 100
        ' HH 750's five rows match HH 700's BB 250 rows at indices 89 to 93, with HH changed to
        ' 750. The TW 9 rows of that block (87 and 88) have no counterpart here.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 750,
        .BB = 250,
        .TW = 12,
        .TF = 19,
        .RR = 18
        }
        num = 101
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 750,
        .BB = 250,
        .TW = 12,
        .TF = 22,
        .RR = 18
        }
        num = 102
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 750,
        .BB = 250,
        .TW = 12,
        .TF = 25,
        .RR = 18
        }
        num = 103
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 750,
        .BB = 250,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 104
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 750,
        .BB = 250,
        .TW = 14,
        .TF = 28,
        .RR = 18
        }
        ' The HH 800 group covers indices 105 to 115. From here on the smallest TW is 14, so no TW
        ' 9 or TW 12 rows appear.
        num = 105
        ' HH 800 BB 250 has four rows: TW 14 at TF 22 and 25, then TW 16 at TF 25 and 28.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 250,
        .TW = 14,
        .TF = 22,
        .RR = 18
        }
        num = 106
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 250,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 107
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 250,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 108
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 250,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 109
        ' BB 300 for HH 800 runs TW 14 at TF 22, 25, 28 and then TW 16 at TF 22, 25, 28, 32.
        ' Unlike the HH 700 BB 300 block, TF drops back when TW rises.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 14,
        .TF = 22,
        .RR = 18
        }
        num = 110
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 111
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 14,
        .TF = 28,
        .RR = 18
        }
        num = 112
        ' TF falls from 28 at index 111 to 22 here because TW rose from 14 to 16. Sorting on TW
        ' before TF is what allows that drop.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 16,
        .TF = 22,
        .RR = 18
        }
        num = 113
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 114
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 115
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 800,
        .BB = 300,
        .TW = 16,
        .TF = 32,
        .RR = 18
        }
        ' The HH 850 group covers indices 116 to 123.
        num = 116
        ' The BB 250 rows of HH 850 (116 to 119) copy HH 800's BB 250 rows at indices 105 to 108,
        ' with HH changed to 850.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 250,
        .TW = 14,
        .TF = 22,
        .RR = 18
        }
        num = 117
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 250,
        .TW = 14,
        .TF = 25,
        .RR = 18
        }
        num = 118
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 250,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 119
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 250,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 120
        ' HH 850 BB 300 has no TW 14 rows. It repeats only the TW 16 part of HH 800's BB 300
        ' block, TF 22 to 32 at indices 112 to 115.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 300,
        .TW = 16,
        .TF = 22,
        .RR = 18
        }
        num = 121
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 300,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 122
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 300,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 123
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 850,
        .BB = 300,
        .TW = 16,
        .TF = 32,
        .RR = 18
        }
        ' The HH 900 group covers index 124 onward and ends with the row written at CodeValueC.
        num = 124
        ' Every BB 250 row of HH 900 uses TW 16, and TF starts at 19. TF 19 thus returns here,
        ' after HH 800 and HH 850 began at TF 22.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 250,
        .TW = 16,
        .TF = 19,
        .RR = 18
        }
        num = 125
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 250,
        .TW = 16,
        .TF = 22,
        .RR = 18
        }
        num = 126
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 250,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 127
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 250,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 128
        ' The BB 300 TW 16 run of HH 900 (128 to 132) covers TF 19, 22, 25, 28 and 32. At five
        ' rows, it is the longest single TW run for BB 300 in the table.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 16,
        .TF = 19,
        .RR = 18
        }
        num = 129
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 16,
        .TF = 22,
        .RR = 18
        }
        num = 130
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 16,
        .TF = 25,
        .RR = 18
        }
        num = 131
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 16,
        .TF = 28,
        .RR = 18
        }
        num = 132
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 16,
        .TF = 32,
        .RR = 18
        }
        ' TW 19 occurs only in these last HH 900 x BB 300 rows.
        num = 133
        ' TW 19 follows TW 16 starting at TF 25, so TF drops from 32 at index 132 to 25 here.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 19,
        .TF = 25,
        .RR = 18
        }
        num = 134
        ' Index 134 is the last literal index. The TW 19 run has TF 25 and 28 here and ends with
        ' TF 32 in the CodeValueC row below.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 19,
        .TF = 28,
        .RR = 18
        }
        ' This last row's index comes from CodeValueC rather than a literal. That value must lie
        ' between 0 and 135, or the assignment throws. It must also not repeat an index used
        ' above, or it overwrites that row.
        num = CodeValueC
        ' Index order matches row order only when CodeValueC is 135, which fills every slot from 1
        ' to 135. A value of 0 puts this row in slot 0 and leaves slot 135 at its default. A value
        ' from 1 to 134 also leaves slot 135 at its default, and the table then holds 134
        ' sections.
        SteeelxDatas(num) = New HYsteelxStructure With {
        .KEI = "HY",
        .HH = 900,
        .BB = 300,
        .TW = 19,
        .TF = 32,
        .RR = 18
        }
        ' The whole array is returned, including slot 0 and any other slot left unassigned. A
        ' caller that walks from index 0 meets those default elements. Rows 1 to 134 plus the
        ' CodeValueC row give 135 sections in 136 slots.
        Return SteeelxDatas
        'add data end

    End Function

End Module
End Namespace
