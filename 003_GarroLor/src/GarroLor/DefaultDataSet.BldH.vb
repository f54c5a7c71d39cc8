Namespace GarroLor
Partial Public Module DefaultDataSet
    ''' <summary>
    ''' Builds the default catalogue of built-up H sections as a new array on every call. A caller
    ''' can change what it gets back without affecting later calls. Only slot 1 of the returned
    ''' array is filled; slot 0 is left at the element type's default.
    ''' </summary>
    Friend Function CreateStandardHSections() As FileFormat.BldHCtrlxStructure()
        ' In Visual Basic the number is the upper bound, not the length, so this makes two slots,
        ' 0 and 1.
        Dim Table(1) As FileFormat.BldHCtrlxStructure

        ' The catalogue goes into slot 1 and nothing in this function writes slot 0. Code that
        ' walks the result from index 0 meets an unassigned element first.
        Dim Tbl1 As Integer = 1
        ' The table name is a fixed Japanese literal and UseFlag is the text "1", not a number or
        ' a Boolean. Any check against either value has to use the same string form. The "1" is
        ' what marks this table as enabled by default.
        Table(Tbl1) = New FileFormat.BldHCtrlxStructure With {
                .TableName = "標準テーブル",
                .UseFlag = "1"
                 }
        ' This has to come after the table object is created on the line above. That assignment
        ' replaces the whole element, so sizing TblBldH any earlier would be thrown away. An upper
        ' bound of 355 gives 356 slots, numbered 0 to 355. The entries start at 1, so slot 0 stays
        ' unset and 355 sections fit. Adding sections means raising this bound, or the first write
        ' past 355 throws IndexOutOfRangeException.
        ReDim Table(Tbl1).TblBldH(355)
        ' Each entry sets t1 to its slot before writing, and nothing increments it automatically.
        ' Inserting a section in the middle means renumbering every later slot by hand. Reusing a
        ' number replaces the earlier entry without any error.
        Dim t1 As Integer = 1
        ' Each entry is built whole with New ... With, so any member of BldHxStructure not named
        ' in the initializer keeps its default. The # suffix makes every literal a Double. Every
        ' entry in this table has KEI set to "BH". Slots 1 to 18 have HH 400; slots 1 and 2 have
        ' BB 150.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 1
            }
        ' Most sections take two consecutive slots with identical dimensions. The pair is either
        ' MM = 1 followed by MM = 8, or two entries with MM = 0. MM only takes the values 0, 1 or
        ' 8 in this table. Among the literal slots up to 326, every MM = 1 entry of a 1/8 pair
        ' sits on an odd slot, with its MM = 8 twin on the next even slot.
        t1 = 2
        ' Slot 2 matches slot 1 in KEI, HH, BB, TW and TF, and differs only in MM: 8 here, 1
        ' there. A lookup that compares the four numeric fields but not MM stops at slot 1 when it
        ' scans upward, so it never reaches this entry.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 8
            }
        ' From here to slot 18, BB is 200 and TF runs from 9 to 22. The TW 6 and TW 12 sizes come
        ' as MM = 0 pairs, and the TW 9 sizes as MM 1/8 pairs.
        t1 = 3
        ' Slots 3 and 4 are the first MM = 0 pair. They match in every field the initializer sets,
        ' so their content gives a caller no reason to prefer one over the other. Only the index
        ' separates them.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' Slot 4 closes the TW 6, TF 9 pair. A count of entries with HH 400, BB 200, TW 6 and TF 9
        ' comes to 2. The same count for any MM 1/8 pair also comes to 2 unless MM is part of the
        ' test.
        t1 = 4
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' From slot 4 to slot 5 only TF changes, from 9 to 12. All values in the table are whole
        ' numbers, which a Double holds exactly, so an equality test against a literal such as
        ' 12.0 matches without rounding error.
        t1 = 5
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Slot 6 ends the TW 6 rows at HH 400. Nowhere in the table is TW 6 paired with a TF above
        ' 12.
        t1 = 6
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' With TW 9 the pairing moves to MM 1 then 8. The HH 400, BB 200 run has no TW 9 row with
        ' TF 9; its TW 9 rows start at TF 12.
        t1 = 7
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 7. Only MM and the index set slot 8 apart from slot 7.
        t1 = 8
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' Slots 9 and 27 differ only in HH, 400 here and 450 there; both have BB 200, TW 9, TF 16
        ' and MM 1. A key that leaves out HH therefore matches several sizes at once.
        t1 = 9
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 9. A scan keyed on every field except MM returns slot 9 first.
        t1 = 10
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 is the largest TF paired with TW 9 at HH 400. HH 450 goes on to TF 22 at slots 31
        ' and 32.
        t1 = 11
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' Slot 12 ends the TW 9 group at HH 400. The next slot raises TW and lowers TF, from 19
        ' back to 16, so TF does not rise steadily from one slot to the next.
        t1 = 12
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TW 12 with TF 16 is an MM = 0 pair here. At slots 33, 55 and 91, with HH 450, 500 and
        ' 550 and the same BB 200, it is an MM 1/8 pair. MM cannot be derived from TW and TF
        ' alone; HH and BB affect it too.
        t1 = 13
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Slot 14 repeats slot 13 exactly, MM = 0 included.
        t1 = 14
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 12. Across the table TF takes the values 9, 12, 16, 19, 22, 25, 28, 32 and
        ' 36. The steps are 3 or 4 and not constant, so stepping through TF by a fixed amount
        ' would skip real sizes or produce ones the table lacks.
        t1 = 15
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 19 MM = 0 pair.
        t1 = 16
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' TF 22 with TW 12 is the largest TF at HH 400.
        t1 = 17
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Slot 18 is the last HH 400 entry. Slot 19 drops BB from 200 back to 150, so BB falls at
        ' this change of HH.
        t1 = 18
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 400.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Slots 19 and 20 repeat slots 1 and 2 with HH raised from 400 to 450. BB, TW, TF and MM
        ' stay the same.
        t1 = 19
        ' Slots 19 to 40 have HH 450. Slots 19 and 20 have BB 150 and the rest BB 200, with TF
        ' reaching 25 at slots 39 and 40.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 19.
        t1 = 20
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 8
            }
        ' Slots 21 to 24 repeat slots 3 to 6 with HH 450 in place of 400. Each of these TW 6
        ' entries has an HH 400 counterpart exactly 18 slots earlier; for example, slot 23 matches
        ' slot 5.
        t1 = 21
        ' At this height the TW 6 sizes are MM = 0 pairs. Unlike HH 400, the TW 12 sizes are MM
        ' 1/8 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' Second entry of the TW 6, TF 9 MM = 0 pair at HH 450.
        t1 = 22
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' TF 12 with TW 6. The TW 6 rows at this HH end at slot 24.
        t1 = 23
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Last TW 6 row at HH 450. Its content is identical to slot 23.
        t1 = 24
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' TW 9 starts at TF 12, as at HH 400. Slots 25 to 30 repeat slots 7 to 12, TW, TF and MM
        ' included, with HH 450 in place of 400.
        t1 = 25
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 25.
        t1 = 26
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF rises from 12 to 16 for TW 9.
        t1 = 27
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 27.
        t1 = 28
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 29
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 29.
        t1 = 30
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9 first appears here, at slots 31 and 32. HH 400 has no counterpart.
        t1 = 31
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 31, and the last TW 9 row at HH 450.
        t1 = 32
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' Slot 33 has TW 12, TF 16 and MM 1. Slot 13 has the same BB, TW and TF at HH 400 but MM
        ' 0.
        t1 = 33
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 33.
        t1 = 34
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 12.
        t1 = 35
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 35.
        t1 = 36
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 37
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 37.
        t1 = 38
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 appears only with TW 12 or wider. No TW 6 or TW 9 row in the table reaches it.
        t1 = 39
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' Slot 40 closes the HH 450 block. The next slot raises HH and lowers BB.
        t1 = 40
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 450.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' BB 150 occurs only at slots 1, 2, 19, 20, 41 and 42, each time with TW 9, TF 9 and an MM
        ' 1/8 pair. Only HH separates the three pairs.
        t1 = 41
        ' Slots 41 to 82 have HH 500: BB 150 at 41 and 42, BB 200 from 43 to 62, and BB 250 from
        ' 63 to 82.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 41, and the last BB 150 entry in the table.
        t1 = 42
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 150.0#,
                    .TW = 9.0#,
                    .TF = 9.0#,
                    .MM = 8
            }
        ' Slots 43 to 46 repeat slots 21 to 24 with HH 500 in place of 450, so TW 6 stays in MM =
        ' 0 pairs.
        t1 = 43
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' Second entry of the TW 6, TF 9 MM = 0 pair at HH 500.
        t1 = 44
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 9.0#,
                    .MM = 0
            }
        ' TF 12 with TW 6.
        t1 = 45
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Last TW 6 row with BB 200. The only TW 6 rows after it are slots 63 and 64, with BB 250.
        t1 = 46
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Slots 47 to 54 hold TW 9 with TF 12, 16, 19 and 22 as MM 1/8 pairs. This is the same
        ' sequence as slots 25 to 32, with HH 500 in place of 450.
        t1 = 47
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 47.
        t1 = 48
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF 16 with TW 9.
        t1 = 49
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 49.
        t1 = 50
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 51
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 51.
        t1 = 52
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9, the largest TF that TW 9 reaches anywhere in the table.
        t1 = 53
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 53, closing the TW 9 rows at HH 500 with BB 200.
        t1 = 54
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' Slots 55 to 62 repeat the TW 12 pairs of slots 33 to 40 with only HH changed. TF runs
        ' 16, 19, 22 and 25, each as MM 1 then 8.
        t1 = 55
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 55.
        t1 = 56
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 12.
        t1 = 57
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 57.
        t1 = 58
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 59
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 59.
        t1 = 60
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 is the largest TF at HH 500 with BB 200.
        t1 = 61
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' Slot 62 ends the BB 200 run at HH 500. The next slot raises BB to 250 and lowers TW to
        ' 6.
        t1 = 62
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' BB 250 starts at slot 63. Its single TW 6 pair starts at TF 12, not TF 9.
        t1 = 63
        ' The BB 250 run at this height reaches TF 28 at slots 81 and 82. TW 6 comes as MM = 0
        ' pairs and TW 9 as MM 1/8 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Second entry of the TW 6, TF 12 MM = 0 pair, and the last TW 6 entry anywhere in the
        ' table.
        t1 = 64
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 6.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' TW 9 with BB 250 runs TF 12, 16, 19 and 22 in MM 1/8 pairs at slots 65 to 72. Apart from
        ' BB these match slots 47 to 54.
        t1 = 65
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 65.
        t1 = 66
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF 16 with TW 9.
        t1 = 67
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 67.
        t1 = 68
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 69
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 69.
        t1 = 70
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 71
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 71, ending the TW 9 rows at HH 500.
        t1 = 72
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' At the same HH with BB 200, slots 55 to 58 hold TW 12 with TF 16 and 19 as MM 1/8 pairs.
        ' Raising BB from 200 to 250 alone therefore changes MM for these two sizes.
        t1 = 73
        ' Within TW 12 at this size, TF 16 and TF 19 are MM = 0 pairs, while TF 22 and thicker
        ' switch to MM 1/8 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 16 MM = 0 pair.
        t1 = 74
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 12, still MM = 0.
        t1 = 75
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 19 MM = 0 pair.
        t1 = 76
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' At TF 22 the MM value returns to 1.
        t1 = 77
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 77.
        t1 = 78
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 79
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 79.
        t1 = 80
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' Only TW 12 or wider ever has TF 28.
        t1 = 81
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' Slot 82 closes the HH 500 block. At 42 slots it is longer than either block before it.
        t1 = 82
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 500.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' HH 550 has no BB 150 rows and no TW 6 rows. Its first entry is TW 9 with TF 12.
        t1 = 83
        ' Slots 83 to 118 have HH 550. BB is 200 from 83 to 98 and 250 from 99 to 116.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 83.
        t1 = 84
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF 16 with TW 9.
        t1 = 85
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 85.
        t1 = 86
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 87
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 87.
        t1 = 88
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 89
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 89.
        t1 = 90
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' Slots 91 to 98 hold TW 12 with TF 16 through 25, all MM 1/8 pairs. They match slots 55
        ' to 62 apart from HH.
        t1 = 91
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 91.
        t1 = 92
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 12.
        t1 = 93
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 93.
        t1 = 94
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12. Slots 117 and 118 repeat these four numeric fields with MM = 0.
        t1 = 95
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 95.
        t1 = 96
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 ends this BB 200 stretch at slot 98. BB 200 comes back at slots 117 and 118.
        t1 = 97
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 97.
        t1 = 98
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' BB 250 here starts with TW 9 at TF 12. At HH 500, slot 63, BB 250 starts with TW 6.
        t1 = 99
        ' The BB 250 run has TW 9 as MM 1/8 pairs and TW 12 with TF 16 or 19 as MM = 0 pairs. TW
        ' 12 with TF 22 to 28 switches back to MM 1/8 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 99.
        t1 = 100
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF 16 with TW 9.
        t1 = 101
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 101.
        t1 = 102
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 103
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 103.
        t1 = 104
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 105
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 105.
        t1 = 106
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' Slots 107 to 110 hold TW 12 with TF 16 and 19 as MM = 0 pairs, the same pattern as slots
        ' 73 to 76 at HH 500.
        t1 = 107
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 16 MM = 0 pair.
        t1 = 108
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 12, MM = 0.
        t1 = 109
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 19 MM = 0 pair.
        t1 = 110
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' TF 22 with TW 12 returns to MM 1.
        t1 = 111
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 111.
        t1 = 112
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 113
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 113.
        t1 = 114
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 12. HH 550 has it only with BB 250.
        t1 = 115
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' Slot 116 is the last BB 250 entry at HH 550.
        t1 = 116
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' A scan upward from index 1 for HH 550, BB 200, TW 12 and TF 22 that ignores MM reaches
        ' slot 95 before slot 117. These two entries are found only when MM = 0 is part of the
        ' test.
        t1 = 117
        ' Slots 117 and 118 return to BB 200 after the BB 250 run. The list is therefore not
        ' strictly ordered by BB within one height, and its order cannot serve as a sort key. The
        ' same dimensions already appear at slots 95 and 96 with MM 1 and 8; here they carry MM =
        ' 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the MM = 0 pair. It is identical to slot 117.
        t1 = 118
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 550.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Slots 119 to 134 repeat the BB 200 pairs of slots 83 to 98 with HH 600 in place of 550.
        ' HH 600 then adds TW 12 with TF 28 at BB 200, a size HH 550 holds only with BB 250.
        t1 = 119
        ' HH 600 runs from slot 119 to 164. BB is 200 up to slot 136, then 250 and then 300.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 119.
        t1 = 120
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 8
            }
        ' TF 16 with TW 9.
        t1 = 121
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 121.
        t1 = 122
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 123
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 123.
        t1 = 124
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 125
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 125.
        t1 = 126
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TW 12 with TF 16, MM 1, as at slot 91 for HH 550.
        t1 = 127
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 127.
        t1 = 128
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 12.
        t1 = 129
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 129.
        t1 = 130
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 131
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 131.
        t1 = 132
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 133
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' Slot 134 is the last literal index before the variable one. No literal assignment in
        ' this function targets index 135.
        t1 = 134
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' This slot comes from CodeValueC, not a literal. Its value must lie between 0 and 355, or
        ' the write throws IndexOutOfRangeException. If it matches a slot written elsewhere in
        ' this function, whichever write runs later is the one kept.
        t1 = CodeValueC
        ' This is the MM = 1 half of the TW 12, TF 28 pair whose MM = 8 half is written at slot
        ' 136. Index 135 gets an entry only if CodeValueC is 135. For any other in-range value,
        ' index 135 keeps the element type's default.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' Slot 136 is written after the variable slot. If CodeValueC is 136, this MM = 8 entry
        ' replaces the MM = 1 entry above, and no MM = 1 row for this size remains.
        t1 = 136
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 200.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' Slots 137 to 152 and 165 to 180 follow the same BB, TW, TF and MM sequence pair by pair;
        ' only HH differs. TW 9 with TF 12 at BB 250 is an MM = 0 pair here, but an MM 1/8 pair at
        ' slots 99 and 100 for HH 550.
        t1 = 137
        ' The BB 250 run at HH 600 covers slots 137 to 152. TW 9 with TF 12 and TW 12 with TF 16
        ' are MM = 0 pairs; the rest are MM 1/8 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 12 MM = 0 pair.
        t1 = 138
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' TF 16 with TW 9 returns to MM 1.
        t1 = 139
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 139.
        t1 = 140
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9, the last TW 9 row at HH 600 with BB 250. There is no TF 22 row for this
        ' combination.
        t1 = 141
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 141.
        t1 = 142
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TW 12 with TF 16 is an MM = 0 pair, as at slots 107 and 108 for HH 550.
        t1 = 143
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 16 MM = 0 pair.
        t1 = 144
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TW 12 with TF 19 is an MM 1/8 pair here. Slots 109 and 110 hold the same BB, TW and TF
        ' at HH 550 as MM = 0.
        t1 = 145
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 145.
        t1 = 146
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 147
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 147.
        t1 = 148
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 149
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 149.
        t1 = 150
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 12, the last BB 250 size at HH 600.
        t1 = 151
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 151.
        t1 = 152
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' BB 300 first appears at slot 153. Its TW 9 rows start at TF 16, and no BB 300 entry in
        ' the table has TF 9 or TF 12.
        t1 = 153
        ' The BB 300 run at HH 600 covers slots 153 to 164. It opens with an MM = 0 pair and then
        ' continues in MM 1/8 pairs up to TF 25.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 16 MM = 0 pair.
        t1 = 154
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 9.
        t1 = 155
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 155.
        t1 = 156
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 157
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 157.
        t1 = 158
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TW 12 with BB 300 starts at TF 19. No BB 300 entry in the table pairs TW 12 with TF 16.
        t1 = 159
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 159.
        t1 = 160
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 161
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 161.
        t1 = 162
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12, the largest TF at BB 300 for HH 600.
        t1 = 163
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' Slot 164 closes the HH 600 block, which spans slots 119 to 164.
        t1 = 164
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 600.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' HH 650 has no BB 200 rows. Slot 165 + k matches slot 137 + k in BB, TW, TF and MM for k
        ' from 0 to 15, so this run opens with TW 9, TF 12 as an MM = 0 pair.
        t1 = 165
        ' HH 650 runs from slot 165 to 192, with BB 250 up to 180 and BB 300 from 181.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 12 MM = 0 pair.
        t1 = 166
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 12.0#,
                    .MM = 0
            }
        ' TF 16 with TW 9, MM 1.
        t1 = 167
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 167.
        t1 = 168
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 9.
        t1 = 169
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 169, and the last TW 9 row at HH 650 with BB 250.
        t1 = 170
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TW 12 with TF 16 is again MM = 0. It matches slots 143 and 144 in every field except HH.
        t1 = 171
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 16 MM = 0 pair.
        t1 = 172
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 12, MM 1.
        t1 = 173
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 173.
        t1 = 174
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 175
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 175.
        t1 = 176
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 177
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 177.
        t1 = 178
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 12, the last BB 250 size at HH 650.
        t1 = 179
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 179.
        t1 = 180
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' Worked offset: slot 181 + k matches slot 153 + k in BB, TW, TF and MM for k from 0 to
        ' 11; only HH differs.
        t1 = 181
        ' The BB 300 run at HH 650 has the same pattern as at HH 600: one MM = 0 pair, then MM 1/8
        ' pairs up to TF 25.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 16 MM = 0 pair.
        t1 = 182
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 9.
        t1 = 183
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 183.
        t1 = 184
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 9.
        t1 = 185
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 185. It is also the last BB 300 entry in the table with TW 9.
        t1 = 186
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TW 12 with BB 300 starts at TF 19 again.
        t1 = 187
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 187.
        t1 = 188
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 189
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 189.
        t1 = 190
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 191
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' Slot 192 closes the HH 650 block.
        t1 = 192
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 650.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' HH 700 has no TF 12 rows. Its first entry is TW 9 with TF 16.
        t1 = 193
        ' HH 700 runs from slot 193 to 238, with BB 250 up to 218 and BB 300 from 219. The TW 9
        ' rows at this size, slots 193 to 198, all have MM = 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 16 MM = 0 pair.
        t1 = 194
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 9, MM = 0.
        t1 = 195
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 19 MM = 0 pair.
        t1 = 196
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' TF 22 with TW 9, MM = 0.
        t1 = 197
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 22 MM = 0 pair.
        t1 = 198
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TW 12 with BB 250 at HH 700 runs TF 16, 19, 22 and 25 as MM 1/8 pairs, slots 199 to 206.
        t1 = 199
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 199.
        t1 = 200
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        ' TF 19 with TW 12.
        t1 = 201
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 201.
        t1 = 202
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 203
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 203.
        t1 = 204
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 205
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 205.
        t1 = 206
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TW 14 rows with BB 250 start at TF 25 (slots 207 to 210). With BB 300, at slots 227 to
        ' 232, they start at TF 22.
        t1 = 207
        ' TW 14 appears here for the first time in the table.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 207.
        t1 = 208
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 14.
        t1 = 209
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 209.
        t1 = 210
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 with BB 250 at HH 700 gives TF 22 and 25 as two-slot pairs, then TF 28 across four
        ' slots. Slot spacing alone therefore does not tell where one size ends.
        t1 = 211
        ' The TW 16 rows at BB 250, slots 211 to 218, all have MM = 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 22 MM = 0 pair.
        t1 = 212
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 16, MM = 0.
        t1 = 213
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 25 MM = 0 pair.
        t1 = 214
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' First of the four TF 28 entries for TW 16 with BB 250.
        t1 = 215
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second of the four identical TF 28 entries.
        t1 = 216
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        t1 = 217
        ' Slots 215 to 218 hold identical values, so a search that matches only on these fields
        ' finds four entries.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Last of the four identical TF 28 entries. BB rises to 300 at the next slot.
        t1 = 218
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' From HH 700 on, BB 300 rows start at TW 12. No BB 300 entry after slot 186 has TW 9.
        t1 = 219
        ' The BB 300 run at HH 700 covers slots 219 to 238.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 219.
        t1 = 220
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 221
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 221.
        t1 = 222
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 223
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 223.
        t1 = 224
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TW 12 with TF 28 is an MM = 0 pair. The three TW 12 sizes just before it, TF 19, 22 and
        ' 25, are MM 1/8 pairs.
        t1 = 225
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 28 MM = 0 pair.
        t1 = 226
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' TW 14 with BB 300 at HH 700 gives TF 22, 25 and 28, all as MM 1/8 pairs.
        t1 = 227
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 227.
        t1 = 228
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 14.
        t1 = 229
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 229.
        t1 = 230
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 14.
        t1 = 231
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 231.
        t1 = 232
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 with BB 300 at HH 700 has only TF 28. There are no TF 22 or TF 25 rows for this
        ' combination.
        t1 = 233
        ' Slots 233 to 238 all hold the same values, so a match on these fields alone finds six
        ' entries.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second of the six identical TW 16, TF 28 entries.
        t1 = 234
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Third of the six identical entries.
        t1 = 235
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Fourth of the six identical entries.
        t1 = 236
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Fifth of the six identical entries.
        t1 = 237
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Last of the six identical entries, closing the HH 700 block.
        t1 = 238
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 700.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Slot 239 + k matches slot 193 + k for k from 0 to 5, HH aside. Slots 243 and 244 are the
        ' last TW 9 rows in the table.
        t1 = 239
        ' HH 750 runs from slot 239 to 286, with BB 250 up to 266 and BB 300 from 267. The TW 9
        ' rows at slots 239 to 244 all have MM = 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 16 MM = 0 pair.
        t1 = 240
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 16.0#,
                    .MM = 0
            }
        ' TF 19 with TW 9.
        t1 = 241
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 9, TF 19 MM = 0 pair.
        t1 = 242
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' TF 22 with TW 9.
        t1 = 243
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Last TW 9 entry in the table.
        t1 = 244
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 9.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TW 12 with BB 250 runs TF 16, 19 and 22 as MM 1/8 pairs, then TF 25 as an MM = 0 pair at
        ' slots 251 and 252. At HH 700, slots 205 and 206 hold TF 25 as MM 1/8. Slots 245 and 246
        ' are also the last TF 16 rows.
        t1 = 245
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 1
            }
        t1 = 246
        ' MM = 8 twin of slot 245.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 16.0#,
                    .MM = 8
            }
        t1 = 247
        ' TF 19 with TW 12.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        t1 = 248
        ' MM = 8 twin of slot 247.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        t1 = 249
        ' TF 22 with TW 12.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        t1 = 250
        ' MM = 8 twin of slot 249.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        t1 = 251
        ' TF 25 with TW 12 switches to MM = 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        t1 = 252
        ' Second entry of the TW 12, TF 25 MM = 0 pair.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TW 14 with BB 250 starts at TF 22 here, at slots 253 to 258. At HH 700 it started at TF
        ' 25.
        t1 = 253
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        t1 = 254
        ' MM = 8 twin of slot 253.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        t1 = 255
        ' TF 25 with TW 14.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        t1 = 256
        ' MM = 8 twin of slot 255.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        t1 = 257
        ' TF 28 with TW 14.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        t1 = 258
        ' MM = 8 twin of slot 257.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 with BB 250 comes as MM = 0 pairs for TF 22, 25, 28 and 32, slots 259 to 266. Each
        ' size takes exactly two slots, unlike the four TF 28 entries at HH 700.
        t1 = 259
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 22 MM = 0 pair.
        t1 = 260
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 16.
        t1 = 261
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 25 MM = 0 pair.
        t1 = 262
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TF 28 with TW 16.
        t1 = 263
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 28 MM = 0 pair.
        t1 = 264
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' With BB 250, TW 16 reaches TF 32 at HH 750, one step past its TF 28 limit at HH 700.
        t1 = 265
        ' TF 32 appears here for the first time in the table.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Second entry of the TF 32 pair, ending the BB 250 run at HH 750.
        t1 = 266
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Slots 267 to 272 match slots 219 to 224 apart from HH. The TF 28 row at slot 273,
        ' however, is an MM 1/8 pair where slots 225 and 226 were MM = 0.
        t1 = 267
        ' The BB 300 run at HH 750 covers slots 267 to 286. The TW 16 rows at the end of the run
        ' are MM = 0 pairs.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 267.
        t1 = 268
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 8
            }
        ' TF 22 with TW 12.
        t1 = 269
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 269.
        t1 = 270
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 12.
        t1 = 271
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 271.
        t1 = 272
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TW 12 with TF 28 carries MM 1 here, not 0 as at HH 700.
        t1 = 273
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 273.
        t1 = 274
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' Slots 275 to 280 match the TW 14 pairs at slots 227 to 232 in every field except HH.
        t1 = 275
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 275.
        t1 = 276
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 14.
        t1 = 277
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 277.
        t1 = 278
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 14.
        t1 = 279
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 279.
        t1 = 280
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 with BB 300 at HH 750 comes as MM = 0 pairs for TF 22, 25 and 28. This combination
        ' has no TF 32 row.
        t1 = 281
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 22 MM = 0 pair.
        t1 = 282
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 16.
        t1 = 283
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 25 MM = 0 pair.
        t1 = 284
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TF 28 with TW 16.
        t1 = 285
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Slot 286 closes the HH 750 block.
        t1 = 286
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 750.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        t1 = 287
        ' HH 800 runs from slot 287 to 320, with BB 250 up to 300 and BB 300 from 301. Every BB
        ' 250 entry at this height has MM = 0.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 19 MM = 0 pair. Slots 287 and 288 are the last TF 19 rows
        ' in the table.
        t1 = 288
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 19.0#,
                    .MM = 0
            }
        ' TF 22 with TW 12, MM = 0.
        t1 = 289
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 22 MM = 0 pair.
        t1 = 290
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Slot 291 is the last literal TW 12 row in this BB 250 run. The next literal index
        ' written is 293.
        t1 = 291
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' This slot comes from AltCodeValueC, not a literal. The same range and overwrite rules
        ' apply as for CodeValueC: the value must lie between 0 and 355, and a clash with another
        ' slot keeps only the later write.
        t1 = AltCodeValueC
        ' This entry is identical in every field to slot 291 and completes the TW 12, TF 25 MM = 0
        ' pair. No literal assignment targets index 292, so that index gets an entry only if
        ' AltCodeValueC is 292. If the value is 291, slot 291 is rewritten with the same content.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TW 16 with BB 250 at HH 800 runs TF 22, 25, 28 and 32 as MM = 0 pairs. This repeats
        ' slots 259 to 266 with HH 800 in place of 750.
        t1 = 293
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 22 MM = 0 pair.
        t1 = 294
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 16.
        t1 = 295
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 25 MM = 0 pair.
        t1 = 296
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TF 28 with TW 16.
        t1 = 297
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second entry of the TW 16, TF 28 MM = 0 pair.
        t1 = 298
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' TF 32 with TW 16.
        t1 = 299
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Slot 300 ends the BB 250 rows. No later entry in the table has BB 250.
        t1 = 300
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 250.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' BB 300 at HH 800 starts at TW 12 with TF 22. The only TF 19 rows at this HH are slots
        ' 287 and 288, which have BB 250.
        t1 = 301
        ' The BB 300 run at HH 800 starts with TW 12 rows as MM = 0 pairs. TW 14 and TW 16 then
        ' come as MM 1/8 pairs, and TF 32 ends it as an MM = 0 pair.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 22 MM = 0 pair.
        t1 = 302
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 12, MM = 0.
        t1 = 303
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 25 MM = 0 pair.
        t1 = 304
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TF 28 with TW 12, MM = 0.
        t1 = 305
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 28 MM = 0 pair.
        t1 = 306
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' TW 14 with BB 300 runs TF 22, 25 and 28 as MM 1/8 pairs, as at slots 275 to 280 for HH
        ' 750.
        t1 = 307
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 307.
        t1 = 308
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 14.
        t1 = 309
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 309.
        t1 = 310
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 14.
        t1 = 311
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 311.
        t1 = 312
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 with TF 22 is an MM 1/8 pair here. Slots 281 and 282 hold the same BB, TW and TF
        ' at HH 750 as MM = 0.
        t1 = 313
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 313.
        t1 = 314
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 16.
        t1 = 315
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 315.
        t1 = 316
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 16.
        t1 = 317
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 317.
        t1 = 318
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TF 32 with TW 16 goes back to MM = 0, at slots 319 and 320.
        t1 = 319
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Slot 320 closes the HH 800 block.
        t1 = 320
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 800.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Slots 321 to 326 match slots 301 to 306 field for field except HH.
        t1 = 321
        ' HH 850 runs from slot 321 to 339, all with BB 300.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 22 MM = 0 pair.
        t1 = 322
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 22.0#,
                    .MM = 0
            }
        ' TF 25 with TW 12.
        t1 = 323
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 25 MM = 0 pair.
        t1 = 324
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 25.0#,
                    .MM = 0
            }
        ' TF 28 with TW 12.
        t1 = 325
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' Second entry of the TW 12, TF 28 MM = 0 pair, and the last TW 12 entry in the table.
        t1 = 326
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 12.0#,
                    .TF = 28.0#,
                    .MM = 0
            }
        ' A routine that expects every MM = 1 entry to be followed by its MM = 8 twin would pair
        ' slot 327 with slot 328. That slot has TF 25, and its MM is also 1.
        t1 = 327
        ' This TF 22 row has no MM = 8 twin. From here on the MM = 1 rows fall on even slots and
        ' their MM = 8 twins on odd slots.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' Slot 328 opens the TW 14, TF 25 pair with MM 1. Its twin is at slot 329, so each pair
        ' from here on starts on an even index.
        t1 = 328
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 328.
        t1 = 329
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 14. Slots 330 and 331 are the last TW 14 rows in the table.
        t1 = 330
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 330.
        t1 = 331
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 14.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TW 16 at HH 850 runs TF 22, 25 and 28 as MM 1/8 pairs, then TF 32 as an MM = 0 pair.
        t1 = 332
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 332.
        t1 = 333
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 16.
        t1 = 334
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 334.
        t1 = 335
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 16.
        t1 = 336
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 336.
        t1 = 337
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TF 32 with TW 16 is an MM = 0 pair, as at slots 319 and 320 for HH 800.
        t1 = 338
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' Slot 339 closes the HH 850 block.
        t1 = 339
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 850.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 0
            }
        ' HH 900 has no TW 12 or TW 14 rows. Every entry from slot 340 on has TW 16 or 19 and MM 1
        ' or 8; there is no MM = 0 pair in this block.
        t1 = 340
        ' HH 900 runs from slot 340 to the end, all with BB 300. TW 16 comes first, with TF from
        ' 22 to 32.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 340.
        t1 = 341
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 22.0#,
                    .MM = 8
            }
        ' TF 25 with TW 16.
        t1 = 342
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 342.
        t1 = 343
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 16.
        t1 = 344
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 344.
        t1 = 345
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TF 32 with TW 16 is an MM 1/8 pair here, unlike the MM = 0 pairs for the same TW and TF
        ' at HH 800 and 850.
        t1 = 346
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 346, ending the TW 16 rows.
        t1 = 347
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 16.0#,
                    .TF = 32.0#,
                    .MM = 8
            }
        ' TW 19 pairs TF 25, 28, 32 and 36, each with MM 1 then 8.
        t1 = 348
        ' TW 19 appears here for the first time, and TF reaches its largest value, 36, at the end
        ' of this run.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 25.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 348.
        t1 = 349
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 25.0#,
                    .MM = 8
            }
        ' TF 28 with TW 19.
        t1 = 350
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 28.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 350.
        t1 = 351
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 28.0#,
                    .MM = 8
            }
        ' TF 32 with TW 19.
        t1 = 352
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 32.0#,
                    .MM = 1
            }
        ' MM = 8 twin of slot 352.
        t1 = 353
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 32.0#,
                    .MM = 8
            }
        ' Slot 354 is the last literal index and holds the MM = 1 half of the TF 36 pair. The
        ' function makes 355 assignments to TblBldH in all: 352 at literal indexes from 1 to 354,
        ' skipping 135 and 292, and 3 at variable indexes.
        t1 = 354
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 36.0#,
                    .MM = 1
            }
        ' The last slot comes from AltCodeValueB, not a literal. It must lie between 0 and 355,
        ' and if it matches another slot, only the later write is kept.
        t1 = AltCodeValueB
        ' This is the MM = 8 twin of slot 354. ReDim set the top index of TblBldH to 355, and no
        ' literal assignment targets 355, so that index gets an entry only if AltCodeValueB is
        ' 355. If AltCodeValueB is 354, this write replaces slot 354 and the MM = 1 entry for TF
        ' 36 is gone.
        Table(Tbl1).TblBldH(t1) = New FileFormat.BldHxStructure With {
                    .KEI = "BH",
                    .HH = 900.0#,
                    .BB = 300.0#,
                    .TW = 19.0#,
                    .TF = 36.0#,
                    .MM = 8
            }

        ' The caller receives the two-slot array built above. Slot 0 of the array and slot 0 of
        ' TblBldH are both left unassigned.
        Return Table
    End Function
End Module
End Namespace
