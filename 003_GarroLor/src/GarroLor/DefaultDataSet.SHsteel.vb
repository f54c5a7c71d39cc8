Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports SCon
Imports SCData

Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Builds the fixed catalogue of SH sections as an array indexed from 1. Nothing is read from a
    ''' file or database here; the table exists only as these literals. Rows run in ascending order
    ''' of HH, then BB, then TW, then TF, and slot numbers follow that order. Every row has KEI
    ''' "SH". RR is 13 for HH 400 through 650 and 18 for HH 700 through 1000.
    ''' </summary>
    Friend Function CreateSteelSectionTable() As FileFormat.SHsteelxStructure()
        ' ss(292) sets an upper bound of 292, so the array has 293 slots, 0 to 292. Rows fill 1 to
        ' 292, and slot 0 is never written, so it keeps the default value of SHsteelxStructure.
        ' Adding a row means raising this bound too, because writing past 292 throws
        ' IndexOutOfRangeException.
        Dim ss(292) As FileFormat.SHsteelxStructure
        ' idx never counts on its own. Each row sets it to an explicit slot just before the write
        ' that uses it.
        Dim idx As Integer

        ' Numbering starts at 1, not 0. Each slot number is written out as its own assignment
        ' rather than incremented. Deleting a line therefore leaves that slot at its default
        ' instead of shifting later rows down. Inserting a row means renumbering every row after
        ' it, and raising the array bound.
        idx = 1
        ' This is the first row of the HH 400 group, slots 1 to 5. Every numeric literal carries
        ' the # type character, so each is a Double. BB is 200 throughout this group. TW 9 pairs
        ' with TF 12, 16, 19 and 22, and TW 12 pairs only with TF 22. In every row of the table,
        ' TF exceeds TW by at least 3; here that is TW 9 with TF 12.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 400.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 2
        ' Slots 2 to 4 differ from slot 1 only in TF, which steps 12, 16, 19, 22. Within a fixed
        ' HH, BB and TW, TF rises from one slot to the next, and that holds in every run of the
        ' table.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 400.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 3
        ' Every literal in the table is a whole number that a Double holds exactly. A field such
        ' as TF therefore reads back as exactly 19, and an equality test against 19.0 matches it
        ' with no rounding.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 400.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 4
        ' Slot 4 has the largest TF in the HH 400 group, 22. TF 22 also appears with TW 12 in slot
        ' 5, so HH, BB and TF alone do not single out one row here; TW is needed as well.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 400.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 5
        ' Slot 5 closes the HH 400 group. No HH 400 row has BB 250 or 300, and none pairs TW 12
        ' with TF 19 or 25, although HH 450 has both pairs, at slots 10 and 12.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 400.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        ' HH 450 takes slots 6 to 18, thirteen rows: BB 200 with seven TW/TF pairs, then BB 250
        ' with six. The HH 400 group ends at slot 5, so this group starts at 5 + 1 = 6.
        idx = 6
        ' Slots 6 to 18 equal slots 19 to 31 of the HH 500 group in everything but HH, so slot n
        ' here lines up with slot n + 13 there. Slot 6 (BB 200, TW 9, TF 12) pairs with slot 19.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 7
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 8
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 9
        ' Slot 9, TW 9 with TF 22, has a TF-over-TW margin of 13 and is the last TW 9 row for BB
        ' 200 at HH 450.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 10
        ' Slot 10 is the first row in the table to pair TW 12 with TF 19. The HH 400 group went
        ' straight from TW 9, TF 22 to TW 12, TF 22.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 11
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 12
        ' Slot 12 ends the BB 200 part of HH 450 at TF 25, three above the TF 22 ceiling of the HH
        ' 400 group.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 13
        ' Slot 13 is the first BB 250 row in the table. Its TW 9 run starts at TF 16. Across the
        ' table, BB 250 with TW 9 takes only TF 16, 19 or 22 and never TF 12.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 14
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 15
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 16
        ' Slot 16 moves BB 250 from TW 9 to TW 12 while keeping TF 22 from slot 15, so the step
        ' from 15 to 16 changes only TW.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 17
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 18
        ' Slot 18 is the first row with TF 28 and the last row of HH 450. At slot 19, BB drops
        ' from 250 back to 200 while HH rises, which the HH-first sort order allows.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 450.0#, .BB = 250.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        ' HH 500 takes slots 19 to 38, twenty rows. BB 300 first appears here, in slots 32 to 38.
        ' Those rows start at TW 12, with no TW 9 pairing.
        idx = 19
        ' Slot 19 opens HH 500. Its BB, TW, TF and RR equal those of slots 1 and 6, so HH is the
        ' only field that tells these three rows apart.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 20
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 21
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 22
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 23
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 24
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 25
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 26
        ' BB 250 at HH 500 is six rows, slots 26 to 31: TW 9 with TF 16, 19 and 22, then TW 12
        ' with TF 22, 25 and 28. TF 22 sits under both TW values, as it does at HH 450.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 27
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 28
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 29
        ' Slot 29 hands over from TW 9 to TW 12 at TF 22, the same handover seen between slots 15
        ' and 16.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 30
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 31
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 250.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 32
        ' Slot 32 pairs TW 12 with TF 16, a margin of 4. That pairing occurs only at slots 32, 52
        ' and 94, each of which opens a BB 300 run.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 12.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 33
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 34
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 35
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 36
        ' Slot 36 is the first TW 16 row in the table. Inside each BB run, TW 16 rows follow every
        ' row with a lower TW, which keeps the ascending order intact.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 37
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 38
        ' Slot 38 ends HH 500 at TF 28. BB 300 with TW 16 covers TF 22, 25 and 28 here, and TF 32
        ' does not appear before HH 600.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 500.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        ' HH 550 takes slots 39 to 58. It repeats the BB and TW/TF layout of HH 500 row for row,
        ' so slot n here matches slot n - 20 there in everything but HH. For example, slot 45 (BB
        ' 200, TW 12, TF 25) pairs with slot 25.
        idx = 39
        ' Groups so far are 5, 13 and 20 rows for HH 400, 450 and 500, giving running totals of 5,
        ' 18 and 38. HH 550 therefore starts at 38 + 1 = 39 and, with its own 20 rows, ends at 58.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 40
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 41
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 42
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 43
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 44
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 45
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 46
        ' Slot 46 opens the BB 250 run of HH 550 with TW 9 and TF 16, as slots 13 and 26 do for
        ' the two heights below.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 47
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 48
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 49
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 50
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 51
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 250.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 52
        ' Slot 52 is the second of the three TW 12, TF 16 rows, after slot 32 and before slot 94.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 12.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 53
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 54
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 55
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 56
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 57
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 58
        ' Slot 58 ends HH 550. With 58 rows written, 43 RR 13 rows remain, made up of 22 for HH
        ' 600 and 21 for HH 650.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 550.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        ' HH 600 takes slots 59 to 80, twenty-two rows. TF 32 first appears here, in slots 74 and
        ' 80, both with TW 16.
        idx = 59
        ' HH 600 starts at 58 + 1 = 59. Its BB 200 run, slots 59 to 66, is eight rows, one more
        ' than at HH 450 to 550, because it adds TW 12 with TF 28.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 60
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 61
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 62
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 63
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 64
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 65
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 66
        ' Slot 66 is the first BB 200 row with TF 28. Before it, BB 200 rows stop at TF 25.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 200.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 67
        ' At HH 600 the BB 250 run keeps just two TW 9 rows, TF 16 and 19, and has no TW 9 with TF
        ' 22. A search for HH 600, BB 250, TW 9, TF 22 matches no row.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 68
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 69
        ' Slot 69 pairs BB 250 with TW 12 and TF 19. No BB 250 row at HH 450 to 550 has that
        ' pairing; there, BB 250 with TW 12 starts at TF 22.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 70
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 71
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 72
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 73
        ' Slot 73 is the first row to pair TW 16 with BB 250. Every earlier TW 16 row, slots 36 to
        ' 38 and 56 to 58, has BB 300.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 74
        ' Slot 74 has a TF-over-TW margin of 32 - 16 = 16. That equals the TW 12, TF 28 rows such
        ' as 18 and 66 and is the widest margin so far.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 250.0#, .TW = 16.0#, .TF = 32.0#, .RR = 13.0#}
        idx = 75
        ' The BB 300 run of HH 600 starts at TW 12, TF 19. It has no TW 12, TF 16 row, which opens
        ' BB 300 at HH 500 and 550 (slots 32 and 52).
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 76
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 77
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 78
        ' Slot 78 gives BB 300 a TW 12, TF 28 row. The BB 300 run of HH 650, slots 94 to 101, has
        ' no such row.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 79
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 80
        ' Slot 80 ends HH 600 at 59 + 22 - 1 = 80. It and slot 74 are the only HH 600 rows with TF
        ' 32.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 600.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 13.0#}
        ' HH 650 takes slots 81 to 101, twenty-one rows. This is the last height with RR 13. Its
        ' BB 250 rows start at TW 12, with no TW 9 pairing for that width.
        idx = 81
        ' HH 650 starts at 81. Its BB 200 run, slots 81 to 88, repeats the eight BB 200 rows of HH
        ' 600, so slot n here matches slot n - 22 there except in HH.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 13.0#}
        idx = 82
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 83
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 84
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 85
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 86
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 87
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 88
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 200.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 89
        ' BB 250 at HH 650 is five rows, slots 89 to 93. That is the shortest BB 250 run among the
        ' RR 13 heights: HH 450, 500 and 550 have six, and HH 600 has eight.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 250.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 90
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 91
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 92
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 250.0#, .TW = 12.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 93
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 94
        ' Slot 94 brings back the TW 12, TF 16 opener, so slots 94 to 100 match slots 32 to 38 of
        ' HH 500 in BB, TW and TF. Slot 101 then adds TW 16 with TF 32.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 12.0#, .TF = 16.0#, .RR = 13.0#}
        idx = 95
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 12.0#, .TF = 19.0#, .RR = 13.0#}
        idx = 96
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 12.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 97
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 12.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 98
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 13.0#}
        idx = 99
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 13.0#}
        idx = 100
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 13.0#}
        idx = 101
        ' Slot 101 is the last RR 13 row. The groups add up as 5 + 13 + 20 + 20 + 22 + 21 = 101
        ' rows that share RR 13.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 650.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 13.0#}
        ' HH 700 takes slots 102 to 130, twenty-nine rows. RR steps from 13 to 18 here and stays
        ' 18 for every later row; the step follows HH alone, not BB, TW or TF. TW 14 first appears
        ' at slot 114, BB 350 in slots 122 to 130, and TF 36 at slot 130. This is also the last
        ' height with any BB 200 or TW 9 rows.
        idx = 102
        ' HH 700 starts at 101 + 1 = 102 with the same BB, TW and TF as slot 1, so slots 1 and 102
        ' differ in HH and in RR (13 against 18).
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 9.0#, .TF = 12.0#, .RR = 18.0#}
        idx = 103
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 9.0#, .TF = 16.0#, .RR = 18.0#}
        idx = 104
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 9.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 105
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 9.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 106
        ' The BB 200 run of HH 700 begins with the same five TW/TF pairs as slots 1 to 5, skipping
        ' TW 12 with TF 19. It then adds TW 12 with TF 25 and 28.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 12.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 107
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 12.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 108
        ' Slot 108 is the last BB 200 row. The table's 49 BB 200 rows (5 + 7 + 7 + 7 + 8 + 8 + 7)
        ' all lie in slots 1 to 108.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 200.0#, .TW = 12.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 109
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 9.0#, .TF = 16.0#, .RR = 18.0#}
        idx = 110
        ' Slot 110 is the last of 41 TW 9 rows. From slot 111 on, every row has TW 12 or more.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 9.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 111
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 12.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 112
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 113
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 114
        ' Slot 114 brings in TW 14, which sorts between 12 and 16. It keeps TF 25 from slot 113,
        ' so only TW changes between those two slots.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 115
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 250.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 116
        ' BB 300 at HH 700 starts at TW 12, TF 19, as at HH 600. It has a single TW 16 row, slot
        ' 121, with TF 28.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 12.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 117
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 12.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 118
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 12.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 119
        ' Slots 119 and 120 repeat the TW 14 pair of slots 114 and 115 (TF 25 and 28) under BB
        ' 300. The same pair comes back under BB 350 in slots 124 and 125.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 120
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 121
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 122
        ' BB 350 begins at slot 122. Its nine rows, 122 to 130, make the longest BB run in HH 700,
        ' whose runs are 7, 7, 6 and 9 rows.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 12.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 123
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 12.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 124
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 125
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 126
        ' Slot 126 is one of only two rows that pair TW 14 with TF 32; the other is slot 144.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 14.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 127
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 128
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 129
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 130
        ' Slot 130 ends HH 700 at 102 + 29 - 1 = 130. Across the table, TF 36 appears only with TW
        ' 16 or TW 19.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 700.0#, .BB = 350.0#, .TW = 16.0#, .TF = 36.0#, .RR = 18.0#}
        ' HH 750 takes slots 131 to 147, seventeen rows, and starts at BB 250. No BB 200 rows
        ' exist from here on, so a lookup for HH 750 with BB 200 finds nothing.
        idx = 131
        ' HH 750 starts at 131. Its BB 250 run begins at TW 12, TF 19, as at HH 650 and 700.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 250.0#, .TW = 12.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 132
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 250.0#, .TW = 12.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 133
        ' Slot 133 is the last TW 12 row. From HH 800 on, TW is always 14, 16 or 19.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 250.0#, .TW = 12.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 134
        ' Slot 134 and the row written next share HH 750, BB 250 and TW 14 and differ only in TF,
        ' 25 against 28.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 250.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        ' This slot is set through CodeValueC instead of a literal. The rows on either side use
        ' 134 and 136, and no other line in this method writes 135, so the table has no hole only
        ' while CodeValueC equals 135. Any other value from 0 to 292 overwrites that slot, or
        ' fills slot 0, and leaves 135 at its default. A value outside that range makes the
        ' assignment throw IndexOutOfRangeException. The row itself (HH 750, BB 250, TW 14, TF 28)
        ' sorts directly after slot 134.
        idx = CodeValueC
        ' Apart from its index, this write is built like every other: a new SHsteelxStructure with
        ' the same six fields set, so whichever slot idx names receives a complete row.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 250.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 136
        ' Slot 136 opens BB 300 at TW 14, TF 22. HH 750 is the first height whose BB 300 run has
        ' no TW 12 row.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 14.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 137
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 138
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 139
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 140
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 141
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 142
        ' The BB 350 run, slots 142 to 147, keeps the TW 14 rows and three of the TW 16 rows of
        ' the HH 700 run. It drops TW 12 with TF 22 and 25, and TW 16 with TF 25.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 143
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 144
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 14.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 145
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 146
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 147
        ' Slot 147 ends HH 750 at 131 + 17 - 1 = 147.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 750.0#, .BB = 350.0#, .TW = 16.0#, .TF = 36.0#, .RR = 18.0#}
        ' HH 800 takes slots 148 to 179, thirty-two rows. TW 19 first appears at slot 165. BB 400
        ' first appears in slots 170 to 179, and TF 40 in slots 169 and 179.
        idx = 148
        ' HH 800 fills slots 148 to 179. Its 32 rows tie with HH 950 and HH 1000 for the largest
        ' group, though its BB 250 run is only four rows.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 250.0#, .TW = 14.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 149
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 250.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 150
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 250.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 151
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 152
        ' BB 300 at HH 800 lists its three TW 14 rows before its four TW 16 rows. TF 22 appears
        ' under both TW values (slots 152 and 155), so TF restarts low at each new TW.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 14.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 153
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 154
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 155
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 156
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 157
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 158
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 159
        ' BB 350 at HH 800 is eleven rows, slots 159 to 169, the longest single BB run in the
        ' table.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 160
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 161
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 162
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 163
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 164
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 16.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 165
        ' Slot 165 is the first TW 19 row. TW 19 appears only at HH 800 and above, and each of
        ' those heights has some.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 166
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 167
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 168
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 169
        ' Slot 169 is the first TF 40 row. Its margin, 40 - 19 = 21, is the widest in the table,
        ' and every TF 40 row pairs it with TW 19.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 350.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        idx = 170
        ' BB 400 first appears at slot 170. At HH 800 its run of ten rows closes the group.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 171
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 14.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 172
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 173
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 174
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 175
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 16.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 176
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 177
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 178
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 179
        ' Slot 179 ends HH 800 at 148 + 32 - 1 = 179 and is the second TF 40 row.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 800.0#, .BB = 400.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        ' HH 850 takes slots 180 to 201, twenty-two rows. Its BB 300 rows use TW 16 only.
        idx = 180
        ' HH 850 starts at 180. Its four BB 250 rows match slots 148 to 151 of HH 800, so for
        ' those rows slot n here lines up with slot n - 32 there.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 250.0#, .TW = 14.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 181
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 250.0#, .TW = 14.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 182
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 250.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 183
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 184
        ' The four BB 300 rows, slots 184 to 187, match the TW 16 rows at slots 155 to 158. The
        ' three TW 14 rows that precede those at HH 800 are absent here.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 185
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 186
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 187
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 188
        ' BB 350 and BB 400 at HH 850 hold the same seven TW/TF pairs: TW 16 with TF 25, 28 and
        ' 32, and TW 19 with TF 28, 32, 36 and 40. Slot n in 188 to 194 matches slot n + 7 except
        ' in BB.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 189
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 190
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 191
        ' Slot 191 starts the TW 19 rows of BB 350 at TF 28, whereas slot 165 at HH 800 starts
        ' them at TF 25.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 192
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 193
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 194
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 350.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        idx = 195
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 196
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 197
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 198
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 199
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 200
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 201
        ' Slot 201 ends HH 850 at 180 + 22 - 1 = 201.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 850.0#, .BB = 400.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        ' HH 900 takes slots 202 to 228, twenty-seven rows. Here BB 250 and BB 300 start at TF 19,
        ' unlike the heights on either side. TW 16 with TF 19 is the narrowest TF-over-TW margin
        ' in the table, 3, the same as TW 9 with TF 12.
        idx = 202
        ' HH 900 starts at 202. Slots 202 and 206 are the only two rows that pair TW 16 with TF
        ' 19.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 250.0#, .TW = 16.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 203
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 250.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 204
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 250.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 205
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 206
        ' Slot 206 opens BB 300 with the other TW 16, TF 19 row. This run has eight rows: five
        ' with TW 16 (TF 19 to 32) and three with TW 19 (TF 25 to 32).
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 16.0#, .TF = 19.0#, .RR = 18.0#}
        idx = 207
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 208
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 209
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 210
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 211
        ' Slot 211 is the first row to pair TW 19 with BB 300. At HH 800 and 850, BB 300 stops at
        ' TW 16.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 212
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 213
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 300.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 214
        ' BB 350 at HH 900, slots 214 to 221, has three TW 16 rows and five TW 19 rows. Its TW 19
        ' rows run TF 25, 28, 32, 36 and 40, like slots 165 to 169.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 215
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 216
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 217
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 218
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 219
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 220
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 221
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 350.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        idx = 222
        ' BB 400 at HH 900 repeats the seven pairs of BB 400 at HH 850, so slot n here matches
        ' slot n - 27 there except in HH; for example, 222 pairs with 195.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 223
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 224
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 225
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 226
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 227
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 228
        ' Slot 228 = 202 + 27 - 1 closes HH 900 and is the last TF 40 row. HH 950 and 1000 stop at
        ' TF 36.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 900.0#, .BB = 400.0#, .TW = 19.0#, .TF = 40.0#, .RR = 18.0#}
        ' HH 950 takes slots 229 to 260 as a full grid. Each of BB 250, 300, 350 and 400 has TW 16
        ' with TF 22, 25, 28 and 32, and TW 19 with TF 25, 28, 32 and 36. That gives eight rows
        ' per BB, and 4 × 8 = 32 rows in all.
        idx = 229
        ' Every BB run at HH 950 is eight rows, so the run for the k-th BB (k = 0 for 250 up to 3
        ' for 400) begins at slot 229 + 8k. BB 350, with k = 2, starts at 245.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 230
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 231
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 232
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 233
        ' Slot 233 starts the TW 19 half of the BB 250 run. In each BB run of this grid, TW 19
        ' with TF 25 sits at offset 4, that is at slot 229 + 8k + 4.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 234
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 235
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 236
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 250.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 237
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 238
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 239
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 240
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 241
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 242
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 243
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 244
        ' Slot 244 ends BB 300 at TF 36. In this grid TW 19 reaches TF 36 but TW 16 stops at TF
        ' 32, so no HH 950 row pairs TW 16 with TF 36.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 300.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 245
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 246
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 247
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 248
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 249
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 250
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 251
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 252
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 350.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 253
        ' Slot 253 pairs BB 400 with TW 16 and TF 22. BB 400 at HH 800 to 900 begins at TF 25, so
        ' this pairing is new at HH 950.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 254
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 255
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 256
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 257
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 258
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 259
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 260
        ' Slot 260 ends HH 950 at 229 + 32 - 1 = 260, leaving 32 slots, 261 to 292, for HH 1000.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 950.0#, .BB = 400.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        ' HH 1000 takes slots 261 to 292 and has the same 32-row grid as HH 950. Slot n here
        ' matches slot n - 32 there in everything but HH. For example, slot 270 (BB 300, TW 16, TF
        ' 25) pairs with slot 238.
        idx = 261
        ' HH 1000 starts at 260 + 1 = 261. Slot 261 matches slot 229 in BB, TW, TF and RR.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 262
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 263
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 264
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 265
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 266
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 267
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 268
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 250.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 269
        ' BB 300 opens at 261 + 8 = 269, following the same eight-row stride as HH 950.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 270
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 271
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 272
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 273
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 274
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 275
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 276
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 300.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 277
        ' BB 350 opens at 261 + 16 = 277.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 278
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 279
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 280
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 281
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 282
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 283
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 284
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 350.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}
        idx = 285
        ' BB 400, the last BB run, opens at 261 + 24 = 285. Eight rows from there end at 292, the
        ' upper bound of ss.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 16.0#, .TF = 22.0#, .RR = 18.0#}
        idx = 286
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 16.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 287
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 16.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 288
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 16.0#, .TF = 32.0#, .RR = 18.0#}
        idx = 289
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 19.0#, .TF = 25.0#, .RR = 18.0#}
        idx = 290
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 19.0#, .TF = 28.0#, .RR = 18.0#}
        idx = 291
        ' Slot 291 is the last slot number written as a literal. Every slot from 1 to 291 except
        ' 135 is set by a literal assignment.
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 19.0#, .TF = 32.0#, .RR = 18.0#}
        ' The last row goes through AltCodeValueC instead of a literal. Slot 292 is the upper
        ' bound of ss and no other line writes it, so the catalogue ends without a hole only while
        ' AltCodeValueC equals 292. A smaller value overwrites an earlier row. A larger one throws
        ' IndexOutOfRangeException before Return is reached, so the caller gets no table at all.
        ' This row (HH 1000, BB 400, TW 19, TF 36) is the last one in sort order.
        idx = AltCodeValueC
        ' If this row lands at slot 292, it matches slot 260 at HH 950 in all but HH, following
        ' the n - 32 relation (292 - 32 = 260).
        ss(idx) = New FileFormat.SHsteelxStructure With {.KEI = "SH", .HH = 1000.0#, .BB = 400.0#, .TW = 19.0#, .TF = 36.0#, .RR = 18.0#}

        ' The array is returned as built, slot 0 included. ss.Length is therefore 293, while only
        ' 292 rows were set. Code that starts walking at 0 meets the unset slot first. Walking 1
        ' To UBound(ss) visits exactly the catalogue rows. Each call allocates a fresh array and
        ' fresh rows, so changes a caller makes to the result do not carry into the next call.
        Return ss
    End Function
End Module
End Namespace
