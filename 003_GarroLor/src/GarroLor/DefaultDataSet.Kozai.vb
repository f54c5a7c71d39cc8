Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Module DefaultDataSet

    '############################ 鋼材規格表試作 ############################################
    Friend Function BuildKozaiTable() As FileFormat.KOZAIxStructure()
        ' This returns the default grade table indexed by row number. Each row sits at the index
        ' equal to its MM, starting at 1, and element 0 is left unassigned, so readers must start
        ' at 1. Rows must be added in sequence with one NNN += 1 each, because MM is taken from
        ' the running counter.
        Dim 鋼材() As FileFormat.KOZAIxStructure
        ' NNN is the single cursor into the array and also becomes each row's MM. After the last
        ' assignment it equals the highest filled index: 49 with the flag off, or 58 with it on.
        ' Every row block must use NNN rather than a literal index, or MM and the array position
        ' will drift apart.
        Dim NNN As Integer = 0

        ' The upper bound 58 is the highest row number reached when the development flag is on: 49
        ' base rows (SS400 through WOOD) plus 9 flagged rows. Element 0 is never filled. Adding
        ' any row, flagged or not, without raising this bound makes the flagged path write past
        ' the end and throw IndexOutOfRangeException.
        ReDim 鋼材(58)

        ' Because the counter is 0 here, the first NNN += 1 yields 1. SS400 therefore lands at
        ' index 1 with MM 1. With the counter at 5, for example, the next row would land at 6 and
        ' leave indexes 1 to 5 holding whatever they held before.
        NNN = 0
        ' MM comes from position, so inserting a row anywhere before the end renumbers every later
        ' row. Across the table both factors follow the strength class: every 400N row uses alfaM
        ' 1.2 and alfaQ 1.3, and every higher class uses 1.1 and 1.2. Koshu always repeats SigmaU,
        ' so 400 goes with "400N級".
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SS400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 2. SS490 has the same SigmaU of 490 as SM490 but carries ft1 275 and ft2 255 instead
        ' of 325 and 295. Yield values therefore cannot be derived from the strength class and
        ' must be read from each row itself.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SS490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 275,
                        .ft2 = 255,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' A zero in ft2 or ft3 means the grade lists fewer yield values. ft1 is filled for every
        ' steel row. Where more values are given they descend, for example SM520 with 355, 335 and
        ' 325.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SS540",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "540N級",
                        .SigmaU = 540,
                        .ft1 = 390,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 4. The unsuffixed SM400 carries exactly the SS400 values. Two rows with different
        ' Kozai can be numerically identical, with only Kozai, Suffix and MM separating them.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' This row has the same Kozai as the row above but a different Suffix, so only the Kozai
        ' and Suffix pair tells the two rows apart. Every value other than Suffix and MM matches
        ' the unsuffixed SM400 row.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM400",
                        .Suffix = "A",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 6. In both flag states, each Kozai and Suffix pair occurs only once across the
        ' table. A lookup on that pair finds at most one row, while a lookup on Kozai alone can
        ' match up to four rows, as it does for SM400.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM400",
                        .Suffix = "B",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 7, the last SM400 variant. SM400 uses the suffix set blank, A, B, C. Other grades
        ' use other sets, so no suffix list can be assumed to repeat from one Kozai to the next.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM400",
                        .Suffix = "C",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 8. SM490 lists ft1 325 and ft2 295, the pair reused by most 490N rows that give two
        ' yield values. Its factors 1.1 and 1.2 come from the class, not from the grade family.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 9. Suffix Y appears only on this row. Apart from Suffix and MM, every field matches
        ' the unsuffixed SM490 at row 8.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM490",
                        .Suffix = "Y",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 10. SM520 is the only row among rows 1 to 49 with a nonzero ft3, so code that reads
        ' ft3 finds a value for this base row alone. With the flag on, SM570 adds a second one.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SM520",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "520N級",
                        .SigmaU = 520,
                        .ft1 = 355,
                        .ft2 = 335,
                        .ft3 = 325,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 11. STK400 repeats the SS400 values. Like every row in the table, it sets UnChange
        ' True and DataVersion 1. No row varies these two fields, so neither can be used to tell
        ' rows apart.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STK400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 12. STK490 repeats SM490's 325 and 295 rather than SS490's 275 and 255. This shows
        ' again that 490N rows do not share a single yield pair.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STK490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 13. STKR400 has the usual 400N values, 235 and 215, with factors 1.2 and 1.3. These
        ' are the same numbers as rows 1, 4 and 11.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKR400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 14. STKR490 ends the tube grades in the base block. Its values match STK490 at row
        ' 12 in every numeric field.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKR490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 15. The SN400 family occupies rows 15 to 18 in the order blank, A, B, C. This is the
        ' same order SM400 uses at rows 4 to 7.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 16. Like the other suffixed SN400 rows, this one repeats every numeric value of row
        ' 15. Choosing a different suffix here changes no strength value or factor.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN400",
                        .Suffix = "A",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 17 is SN400 with Suffix B, and its numbers are identical to rows 15, 16 and 18.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN400",
                        .Suffix = "B",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 18, the last SN400 variant. Inserting or removing any of rows 15 to 18 would shift
        ' the MM of every row from SN490 onward, including SUS304 and WOOD.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN400",
                        .Suffix = "C",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 19. The SN490 family fills rows 19 to 22 in the same suffix order as SN400. All four
        ' rows use 325, 295 and the 490N factors.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 20 is SN490 with Suffix A, and it is numerically identical to row 19.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN490",
                        .Suffix = "A",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 21 is SN490 with Suffix B, and it is numerically identical to rows 19 and 20.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN490",
                        .Suffix = "B",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 22, the last SN490 variant. The next row, BCR295, takes MM 23.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SN490",
                        .Suffix = "C",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' The factors follow the strength class, not ft1. Here ft1 is 295 but SigmaU is 400, so
        ' the row takes the 400N factors 1.2 and 1.3. The same holds for SHC275 and TSC295.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "BCR295",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 295,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 24. BCP235 lists only ft1 235, while SS400 and SM400 add an ft2 of 215 for the same
        ' class. A zero ft2 here therefore does not mean a weaker grade, only fewer listed values.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "BCP235",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 25. BCP295 matches BCR295 at row 23 in every numeric field: class 400N, ft1 295, and
        ' no second or third yield value.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "BCP295",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 295,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 26. BCP325 moves to the 490N class with ft1 325 and no ft2. SM490 shares the same
        ' ft1 but also lists 295.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "BCP325",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 27. Suffix T appears only on this row. Apart from Suffix and MM, it copies row 26.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "BCP325",
                        .Suffix = "T",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 28. TM490 has SigmaU 490 and a single yield value of 325. TMCP325 at row 54 repeats
        ' these numbers when the flag is on.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "TM490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 29. TM520 pairs SigmaU 520 with ft1 355. That is the same ft1 as SM520, but without
        ' SM520's ft2 and ft3.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "TM520",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "520N級",
                        .SigmaU = 520,
                        .ft1 = 355,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 30. SA440 is the first 590N row, with ft1 440. NBCP440 at row 37 and PBCP440 at row
        ' 43 carry the same numbers.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SA440",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "590N級",
                        .SigmaU = 590,
                        .ft1 = 440,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 31. SHC400 lists both 235 and 215, while every other SHC row lists only ft1.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SHC400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 32. SHC490 has ft1 325 but an ft2 of 0. Even within the 490N class and with the same
        ' ft1, rows differ in how many yield values they give.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SHC490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 33. SHCK490 repeats row 32 in every numeric field.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SHCK490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 34. The SHC rows are not kept in strength order: 275 comes after 490 and before 355.
        ' Nothing may assume the rows are sorted by ft1 or by SigmaU.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SHC275",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 275,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 35. SHC355 is in the 490N class with ft1 355. TM520 at row 29 has the same ft1 in
        ' the 520N class, so a given ft1 does not map to a single strength class.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SHC355",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 355,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 36. NBCP325EX also has ft1 355 in the 490N class. Strength values are set here row
        ' by row and are not derived from the digits in the Kozai text.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "NBCP325EX",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 355,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 37. NBCP440 repeats SA440's 590N values, ft1 440 with factors 1.1 and 1.2.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "NBCP440",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "590N級",
                        .SigmaU = 590,
                        .ft1 = 440,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 38. STKN400 uses the usual 400N values. Its suffixed variants follow at rows 39 and
        ' 40.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKN400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Suffixes are not sorted. W comes before B for STKN400, so nothing may assume
        ' alphabetical order within one Kozai.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKN400",
                        .Suffix = "W",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 40 is STKN400 with Suffix B. It is numerically identical to rows 38 and 39.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKN400",
                        .Suffix = "B",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 41. STKN490 has no suffixed rows, while STKN400 has two.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "STKN490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 42. G385 is the first 550N row, with ft1 385. TMCP385 at row 56 uses the same class,
        ' but JBCR385 at row 51 pairs 385 with 520N.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "G385",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "550N級",
                        .SigmaU = 550,
                        .ft1 = 385,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 43. PBCP440 is the third 590N row, with the same numbers as rows 30 and 37.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "PBCP440",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "590N級",
                        .SigmaU = 590,
                        .ft1 = 440,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Row 44. The SNR400 family at rows 44 to 46 has the suffixes blank, A and B but no C,
        ' unlike SN400 and SM400.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SNR400",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 45 is SNR400 with Suffix A, and it is numerically identical to row 44.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SNR400",
                        .Suffix = "A",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 46 is SNR400 with Suffix B, the last suffix this family has.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SNR400",
                        .Suffix = "B",
                        .UnChange = True,
                        .Koshu = "400N級",
                        .SigmaU = 400,
                        .ft1 = 235,
                        .ft2 = 215,
                        .ft3 = 0,
                        .alfaM = 1.2,
                        .alfaQ = 1.3,
                        .DataVersion = 1}

        ' Row 47, the last steel row with strength values before the two zero rows. SNR490 lists
        ' 325 and 295 and has no suffixed variants.
        NNN += 1
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SNR490",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "490N級",
                        .SigmaU = 490,
                        .ft1 = 325,
                        .ft2 = 295,
                        .ft3 = 0,
                        .alfaM = 1.1,
                        .alfaQ = 1.2,
                        .DataVersion = 1}

        ' Every numeric field here is 0, both factors included, and Koshu is empty. For SUS304 and
        ' WOOD a 0 means no value, not a real strength or factor.
        NNN += 1 'SUS304追加
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "SUS304",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "",
                        .SigmaU = 0,
                        .ft1 = 0,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 0,
                        .alfaQ = 0,
                        .DataVersion = 1}


        ' WOOD is row 49, the last unflagged row. The value NNN holds after this line is the upper
        ' bound used by the trim below.
        NNN += 1 'WOOD追加
        鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                        .MM = NNN,
                        .Kozai = "WOOD",
                        .Suffix = "",
                        .UnChange = True,
                        .Koshu = "",
                        .SigmaU = 0,
                        .ft1 = 0,
                        .ft2 = 0,
                        .ft3 = 0,
                        .alfaM = 0,
                        .alfaQ = 0,
                        .DataVersion = 1}

        ' The flagged rows come after WOOD so that rows 1 to 49 keep the same MM whether the flag
        ' is on or off. Moving a flagged row earlier would shift the base rows, but only in
        ' flagged builds.
        If BasicTool.DevelopmentFlag.TblKozaiFlag Then
            ' Row 50, the first flagged row. Its numbers match BCR295 at row 23, but it gets its
            ' own MM, so the same strength data can appear under two different numbers.
            NNN += 1 'JBCR295追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "JBCR295",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "400N級",
                            .SigmaU = 400,
                            .ft1 = 295,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.2,
                            .alfaQ = 1.3,
                            .DataVersion = 1}

            ' Row 51. JBCR385 pairs ft1 385 with the 520N class and its factors 1.1 and 1.2. G385,
            ' with the same ft1, is 550N.
            NNN += 1 'JBCR385追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "JBCR385",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "520N級",
                            .SigmaU = 520,
                            .ft1 = 385,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}


            ' NSYP345 appears only with Suffix "B" and has no blank-suffix row. Lookups cannot
            ' assume that an unsuffixed row exists for every Kozai.
            NNN += 1 'NSYP345追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "NSYP345",
                            .Suffix = "B",
                            .UnChange = True,
                            .Koshu = "490N級",
                            .SigmaU = 490,
                            .ft1 = 345,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}


            ' SM570 is the only flagged row with three yield values, and the only 570N row in the
            ' table.
            NNN += 1
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "SM570",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "570N級",
                            .SigmaU = 570,
                            .ft1 = 450,
                            .ft2 = 430,
                            .ft3 = 420,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}


            ' Row 54. TMCP325 repeats TM490's numbers: 490N with ft1 325 only.
            NNN += 1
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "TMCP325",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "490N級",
                            .SigmaU = 490,
                            .ft1 = 325,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}


            ' Row 55. TMCP355 matches TM520 at row 29 in every numeric field.
            NNN += 1 'TMCP355追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "TMCP355",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "520N級",
                            .SigmaU = 520,
                            .ft1 = 355,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}


            ' Row 56. TMCP385 is 550N with ft1 385, matching G385 at row 42.
            NNN += 1 'TMCP385追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "TMCP385",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "550N級",
                            .SigmaU = 550,
                            .ft1 = 385,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}

            ' Row 57, the row before UBCR365. Numerically it matches BCR295 at row 23 and JBCR295
            ' at row 50.
            NNN += 1 'TSC295追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "TSC295",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "400N級",
                            .SigmaU = 400,
                            .ft1 = 295,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.2,
                            .alfaQ = 1.3,
                            .DataVersion = 1}


            ' UBCR365 is row 58, the last index the array allows. Any further flagged row needs
            ' the bound at the ReDim above raised first.
            NNN += 1 'UBCR365追加
            鋼材(NNN) = New FileFormat.KOZAIxStructure With {
                            .MM = NNN,
                            .Kozai = "UBCR365",
                            .Suffix = "",
                            .UnChange = True,
                            .Koshu = "490N級",
                            .SigmaU = 490,
                            .ft1 = 365,
                            .ft2 = 0,
                            .ft3 = 0,
                            .alfaM = 1.1,
                            .alfaQ = 1.2,
                            .DataVersion = 1}

        Else
            ' This trims the unused tail when the flagged rows are skipped. NNN is 49 here, so the
            ' array shrinks from 59 elements to 50, keeping element 0 and rows 1 to 49. With the
            ' flag on there is no trim, which only works while the last flagged row lands exactly
            ' on index 58.
            ReDim Preserve 鋼材(NNN)
        End If

        ' Each call fills a newly dimensioned local array, so every caller gets its own array, and
        ' changes made to it do not reach later calls. Its upper bound equals the MM of the last
        ' row: 49 with the flag off, 58 with it on. The flag is checked once per call, so calls
        ' made under different flag values return arrays of different lengths.
        Return 鋼材

    End Function
End Module
End Namespace
