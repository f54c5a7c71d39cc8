' Builds a fixed table of 318 records of type FileFormat.CG400490520xStructure and returns it
' through a by-reference array. FillG400 allocates an oversized array, puts a
' parameterless-constructed instance in slot 0, then appends one record per line at the next index
' kept in the counter n, so the records fill indices 1 through n. After the last record, the array
' is shrunk with ReDim Preserve to exactly n + 1 slots, so the caller gets no unused trailing
' entries. Each record takes 21 positional constructor arguments. In most rows the trailing label
' repeats the first two arguments and the fifth one.
Namespace GarroLor
Partial Public Module DefaultDataSet
    ''' <summary>
    ''' Replaces the caller's array variable rather than filling the array it passed in. Because the
    ''' parameter is ByRef, the ReDim below rebinds the caller's variable to a new array. Any
    ''' contents or length the argument had before the call are discarded and never read, so passing
    ''' an unassigned array variable works too. Being Private, it is reachable only from code inside
    ''' the DefaultDataSet module, whose other partial parts can call it.
    ''' </summary>
    Private Sub FillG400(ByRef l() As FileFormat.CG400490520xStructure)
        ' Upper bound for the working array. It must be at least the number of rows added below,
        ' 318 at present, which leaves 82 spare slots. If more than 400 rows are added, the
        ' assignment at index 401 throws IndexOutOfRangeException before the final trim is
        ' reached.
        Dim m As Integer = 400
        ' A VB array bound is the highest index, not the length, so this gives 401 slots numbered
        ' 0 to 400. ReDim without Preserve starts from a new array, so nothing the caller passed
        ' survives past this point.
        ReDim l(m)
        ' Slot 0 is filled with the parameterless constructor rather than left at its default, so
        ' it is set whether the type is a value type or a reference type. The data rows start at
        ' index 1, so slot 0 holds no table row.
        l(0) = New FileFormat.CG400490520xStructure
        ' Row counter. Each row line increments it before writing, so after k rows n equals k and
        ' the last row sits at index k. It ends at 318, which the final ReDim uses as the new
        ' upper bound.
        Dim n As Integer = 0
        ' First row, written to index 1. The order of the two colon-separated statements matters.
        ' If the assignment came before the increment, this row would overwrite slot 0, the rows
        ' would occupy 0 to 317, and the final ReDim Preserve to bound 318 would keep one
        ' never-filled slot at the end. Here the sixteenth argument is negative (-60). Only this
        ' row and the two 194 × 150 rows use a negative value there.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(100, 100, 6, 8, 16, 2, 2, 56, 0, 16, 290, 0, 0, 1, 2, -60, 9, 50, 350, 55, 55) : 'A 100 Х 100 16
        ' Index 2. All 21 arguments are positional, so a new row must list them in exactly this
        ' order; shifting one value moves every later value into the wrong parameter. With
        ' fourteenth 1, the eighteenth here is 80, the base of the pattern shown further down.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(148, 100, 6, 9, 16, 2, 2, 56, 0, 16, 290, 0, 0, 1, 2, 60, 6, 80, 290, 55, 50) : 'A 148 Х 100 16
        ' Index 3. The sixteenth argument is -60, yet the eighteenth (140) still equals 80 + (2 −
        ' 1) × 60 using its magnitude. The nineteenth is 230 with fifteenth 1, whereas rows from
        ' 200 × 100 onward pair 1 with 170.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(194, 150, 6, 9, 16, 2, 2, 90, 0, 9, 290, 9, 60, 2, 1, -60, 6, 140, 230, 55, 50) : 'A 194 Х 150 16
        ' Index 4. This row repeats the one before except for the fifth argument (20 instead of
        ' 16) and the last two values. Rows that share the first two arguments are grouped
        ' together, with the smaller fifth argument first.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(194, 150, 6, 9, 20, 2, 2, 90, 0, 9, 290, 9, 60, 2, 1, -60, 6, 140, 230, 60, 55) : 'A 194 Х 150 20
        ' Index 5. The third argument 5.5 is a Double literal with a fractional part; the 300 ×
        ' 150 rows use 6.5. Like the 100 × 100, 148 × 100 and 250 × 125 rows, this one has 0 as
        ' both its twelfth and thirteenth arguments. Every other row has nonzero values there.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(200, 100, 5.5, 8, 16, 2, 2, 56, 0, 16, 290, 0, 0, 2, 1, 60, 6, 140, 170, 55, 50) : 'A 200 Х 100 16
        ' Index 6. In rows whose ninth argument is 0, the eleventh follows the sixth as 290 + 120
        ' × (sixth − 2). Here the sixth is 3, giving 410; sixth 2, 4, 5 and 6 give 290, 530, 650
        ' and 770.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(244, 175, 7, 11, 16, 3, 2, 105, 0, 9, 410, 9, 70, 2, 2, 90, 6, 170, 290, 60, 50) : 'A 244 Х 175 16
        ' Index 7. Fourteenth 2 with sixteenth 60 gives the eighteenth 140 under the rule 80 +
        ' (fourteenth − 1) × sixteenth, and fifteenth 1 pairs with nineteenth 170.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(244, 175, 7, 11, 20, 2, 2, 105, 0, 9, 290, 9, 70, 2, 1, 60, 9, 140, 170, 65, 60) : 'A 244 Х 175 20
        ' Index 8. The fifteenth argument is 2, and from here on such rows carry 290 as the
        ' nineteenth, while rows with 1 carry 170. The eighteenth is 170 = 80 + (2 − 1) × 90.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(250, 125, 6, 9, 16, 3, 2, 75, 0, 12, 410, 0, 0, 2, 2, 90, 6, 170, 290, 50, 50) : 'A 250 Х 125 16
        ' Index 9. Many rows satisfy eighteenth = 80 + (fourteenth − 1) × sixteenth. Here 80 + (3
        ' − 1) × 60 = 200, matching the value written.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(294, 200, 8, 12, 20, 3, 2, 120, 0, 9, 410, 9, 80, 3, 1, 60, 9, 200, 170, 65, 60) : 'A 294 Х 200 20
        ' Index 10. With sixteenth 120 the same rule gives 80 + (2 − 1) × 120 = 200. The rule
        ' therefore holds for the step values 60, 90 and 120 alike.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(294, 200, 8, 12, 22, 3, 2, 120, 0, 9, 410, 9, 80, 2, 1, 120, 6, 200, 170, 70, 60) : 'A 294 Х 200 22
        ' Index 11. Another fractional third argument (6.5). Apart from the third argument, the 16
        ' and 20 variants of 300 × 150 line up with the 194 × 150 rows in their second, sixth
        ' through thirteenth and fifteenth arguments.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(300, 150, 6.5, 9, 16, 2, 2, 90, 0, 9, 290, 9, 60, 3, 1, 60, 6, 200, 170, 55, 50) : 'A 300 Х 150 16
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(300, 150, 6.5, 9, 20, 2, 2, 90, 0, 9, 290, 9, 60, 2, 1, 120, 6, 200, 170, 60, 55) : 'A 300 Х 150 20
        ' Index 13. The sixth argument is 4, so under the zero-ninth rule the eleventh is 290 +
        ' 120 × 2 = 530. The eighteenth 200 = 80 + 2 × 60 pairs with fifteenth 2 and nineteenth
        ' 290.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(340, 250, 9, 14, 20, 4, 2, 150, 0, 12, 530, 12, 100, 3, 2, 60, 9, 200, 290, 75, 60) : 'A 340 Х 250 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(340, 250, 9, 14, 22, 3, 2, 150, 0, 12, 410, 12, 100, 3, 1, 60, 9, 200, 170, 80, 65) : 'A 340 Х 250 22
        ' Index 15. Fifteenth 1 with fourteenth 4 and sixteenth 60 gives eighteenth 80 + 3 × 60 =
        ' 260. This is the last row whose fifth argument is 16; every later row uses 20 or 22.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(350, 175, 7, 11, 16, 3, 2, 105, 0, 9, 410, 9, 70, 4, 1, 60, 6, 260, 170, 60, 50) : 'A 350 Х 175 16
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(350, 175, 7, 11, 20, 2, 2, 105, 0, 9, 290, 9, 70, 3, 1, 90, 6, 260, 170, 65, 55) : 'A 350 Х 175 20
        ' Index 17, and the first row with ninth argument 40. That value appears exactly in rows
        ' whose second argument is 299 or more. Those rows follow a different eleventh rule, 80 +
        ' 90 × sixth: here 80 + 90 × 4 = 440, and the 22 variant below with sixth 3 has 350.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(390, 300, 10, 16, 20, 4, 2, 150, 40, 12, 440, 12, 110, 4, 1, 60, 9, 260, 170, 75, 65) : 'A 390 Х 300 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(390, 300, 10, 16, 22, 3, 2, 150, 40, 12, 350, 12, 110, 3, 1, 90, 9, 260, 170, 80, 70) : 'A 390 Х 300 22
        ' Index 19, the first of six rows (indices 19 to 24) that carry the same trailing label.
        ' They differ only in the third and fourth arguments and the values that follow from them.
        ' The label therefore does not identify a row uniquely, and nothing here prevents
        ' duplicate rows from being stored.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 9, 80, 4, 1, 60, 9, 260, 170, 65, 60) : 'A 400 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 8, 13, 20, 3, 2, 120, 0, 9, 410, 9, 80, 4, 1, 60, 9, 260, 170, 65, 60) : 'A 400 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 60, 9, 260, 170, 75, 60) : 'A 400 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 4, 1, 60, 9, 260, 170, 80, 60) : 'A 400 Х 200 20
        ' Index 23. The sixth argument rises to 4, so the eleventh becomes 290 + 120 × 2 = 530.
        ' The twelfth and the twentieth also rise compared with the shallower 400 × 200 rows.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 1, 60, 9, 260, 170, 90, 60) : 'A 400 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 3, 2, 90, 9, 260, 290, 90, 65) : 'A 400 Х 200 20'
        ' Index 25, the start of the 400 × 200 rows with fifth argument 22. They come after all
        ' the 20 rows for the same first two arguments, following the same grouping used
        ' throughout.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 9, 80, 3, 1, 90, 9, 260, 170, 70, 65) : 'A 400 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 8, 13, 22, 3, 2, 120, 0, 9, 410, 9, 80, 3, 1, 90, 9, 260, 170, 70, 65) : 'A 400 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 3, 1, 90, 9, 260, 170, 80, 65) : 'A 400 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 3, 1, 90, 9, 260, 170, 85, 65) : 'A 400 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 3, 1, 90, 9, 260, 170, 95, 65) : 'A 400 Х 200 22
        ' Index 30. Third 12 with fifth 22 switches to fourteenth 4, sixteenth 60 and seventeenth
        ' 12. The eighteenth 260 = 80 + 3 × 60 still fits the rule.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(400, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 4, 1, 60, 12, 260, 170, 95, 75) : 'A 400 Х 200 22
        ' Index 31. The 440 × 300 pair again has ninth 40, so the eleventh 440 = 80 + 90 × 4
        ' follows the second progression rather than 290 + 120 × 2.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(440, 300, 11, 18, 20, 4, 2, 150, 40, 12, 440, 12, 110, 5, 1, 60, 9, 320, 170, 75, 65) : 'A 440 Х 300 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(440, 300, 11, 18, 22, 4, 2, 150, 40, 12, 440, 12, 110, 5, 1, 60, 9, 320, 170, 80, 70) : 'A 440 Х 300 22
        ' Index 33, start of the 450 × 200 block (indices 33 to 50). Here eighteenth 320 = 80 + (5
        ' − 1) × 60 and eleventh 410 = 290 + 120 × (3 − 2).
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 9, 80, 5, 1, 60, 9, 320, 170, 65, 60) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 14, 20, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 9, 320, 170, 75, 60) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 9, 320, 170, 75, 60) : 'A 450 Х 200 20
        ' Index 36. Fifteenth 2 comes with nineteenth 290 and sixteenth 120, giving eighteenth 80
        ' + 2 × 120 = 320. That is the same 320 the neighbouring rows reach through 5 and 60.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 3, 2, 120, 9, 320, 290, 75, 65) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 5, 1, 60, 9, 320, 170, 80, 60) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 3, 2, 120, 9, 320, 290, 80, 65) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 5, 1, 60, 9, 320, 170, 90, 60) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 3, 2, 120, 9, 320, 290, 90, 65) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 16, 80, 3, 2, 120, 9, 320, 290, 90, 65) : 'A 450 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 9, 80, 4, 1, 60, 12, 260, 170, 70, 75) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 14, 22, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 60, 12, 260, 170, 80, 75) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 60, 12, 260, 170, 80, 75) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 9, 320, 170, 80, 70) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 4, 1, 60, 12, 260, 170, 85, 75) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 5, 1, 60, 9, 320, 170, 85, 70) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 4, 1, 60, 12, 260, 170, 95, 75) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 60, 9, 320, 170, 95, 70) : 'A 450 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 200, 12, 25, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 60, 9, 320, 170, 95, 70) : 'A 450 Х 200 22
        ' Index 51, start of 450 × 250. Compared with the 450 × 200 rows, the eighth argument
        ' moves from 120 to 150 and the thirteenth from 80 to 100, while the zero-ninth eleventh
        ' rule still holds: 3 → 410.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 12, 20, 3, 2, 150, 0, 9, 410, 9, 100, 5, 1, 60, 9, 320, 170, 65, 60) : 'A 450 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 5, 1, 60, 9, 320, 170, 75, 60) : 'A 450 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 5, 1, 60, 9, 320, 170, 80, 60) : 'A 450 Х 250 20'
        ' Index 54. The sixth argument 5 gives eleventh 290 + 120 × 3 = 650, the first row to
        ' reach that value.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 5, 1, 60, 9, 320, 170, 90, 60) : 'A 450 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 3, 2, 120, 9, 320, 290, 90, 65) : 'A 450 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 3, 2, 120, 9, 320, 290, 95, 65) : 'A 450 Х 250 20'
        ' Index 57. The sixth argument 6 gives 290 + 120 × 4 = 770, the largest eleventh value
        ' among rows with ninth argument 0.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 3, 2, 120, 9, 320, 290, 100, 65) : 'A 450 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 12, 22, 3, 2, 150, 0, 9, 410, 9, 100, 4, 1, 60, 12, 260, 170, 70, 75) : 'A 450 Х 250 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 4, 1, 60, 12, 260, 170, 80, 75) : 'A 450 Х 250 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 4, 1, 60, 12, 260, 170, 85, 75) : 'A 450 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 9, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 4, 1, 60, 12, 260, 170, 95, 75) : 'A 450 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 5, 1, 60, 9, 320, 170, 95, 70) : 'A 450 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 5, 1, 60, 9, 320, 170, 100, 70) : 'A 450 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(450, 250, 12, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 5, 1, 60, 9, 320, 170, 105, 70) : 'A 450 Х 250 22'
        ' Index 65. The ninth is 40, so the eleventh is 80 + 90 × 4 = 440. The eighteenth 350 = 80
        ' + 3 × 90 pairs with fifteenth 2 and nineteenth 290.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(488, 300, 11, 18, 20, 4, 2, 150, 40, 12, 440, 12, 110, 4, 2, 90, 12, 350, 290, 75, 70) : 'A 488 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(488, 300, 11, 18, 22, 4, 2, 150, 40, 12, 440, 12, 110, 5, 1, 60, 12, 320, 170, 80, 75) : 'A 488 Х 300 22'
        ' Index 67, start of the 500 × 200 block (indices 67 to 84). Its first row repeats the 450
        ' × 200 row at index 33 from the third argument onward.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 9, 80, 5, 1, 60, 9, 320, 170, 65, 60) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 9, 320, 170, 75, 60) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 10, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 9, 320, 170, 75, 65) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 4, 2, 90, 12, 350, 290, 75, 70) : 'A 500 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 5, 1, 60, 9, 320, 170, 80, 60) : 'A 500 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 4, 2, 90, 12, 350, 290, 80, 70) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 5, 1, 60, 9, 320, 170, 90, 60) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 500 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 500 Х 200 20
        ' Index 76. Fifth 22 rows here use sixteenth 90 with fourteenth 4, so the eighteenth is 80
        ' + 3 × 90 = 350.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 9, 80, 4, 1, 90, 9, 350, 170, 70, 65) : 'A 500 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 90, 9, 350, 170, 80, 65) : 'A 500 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 10, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 90, 9, 350, 170, 80, 70) : 'A 500 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 60, 12, 320, 170, 80, 75) : 'A 500 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 4, 1, 90, 9, 350, 170, 85, 65) : 'A 500 Х 200 22
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 5, 1, 60, 12, 320, 170, 85, 75) : 'A 500 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 4, 1, 90, 9, 350, 170, 95, 65) : 'A 500 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 60, 12, 320, 170, 95, 75) : 'A 500 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 200, 12, 25, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 60, 12, 320, 170, 95, 75) : 'A 500 Х 200 22'
        ' Index 85, start of 500 × 250 (indices 85 to 98). The eighth argument is 150 and the
        ' thirteenth is 100, as in the other 250 rows.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 12, 20, 3, 2, 150, 0, 9, 410, 9, 100, 5, 1, 60, 9, 320, 170, 65, 60) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 5, 1, 60, 9, 320, 170, 75, 60) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 5, 1, 60, 9, 320, 170, 80, 60) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 5, 1, 60, 9, 320, 170, 90, 60) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 4, 2, 90, 12, 350, 290, 95, 70) : 'A 500 Х 250 20'
        ' Index 91. Sixth 6 gives eleventh 770. The eighteenth 350 = 80 + 3 × 90, with fifteenth 2
        ' and nineteenth 290.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 4, 2, 90, 12, 350, 290, 100, 70) : 'A 500 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 12, 22, 3, 2, 150, 0, 9, 410, 9, 100, 4, 1, 90, 9, 350, 170, 70, 65) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 4, 1, 90, 9, 350, 170, 80, 65) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 4, 1, 90, 9, 350, 170, 85, 65) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 9, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 4, 1, 90, 9, 350, 170, 95, 65) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 5, 1, 60, 12, 320, 170, 95, 75) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 5, 1, 60, 12, 320, 170, 100, 75) : 'A 500 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(500, 250, 12, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 5, 1, 60, 12, 320, 170, 105, 75) : 'A 500 Х 250 22'
        ' Index 99, start of 550 × 200. Fourteenth 6 with sixteenth 60 gives eighteenth 80 + 5 ×
        ' 60 = 380.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 9, 80, 6, 1, 60, 9, 380, 170, 65, 60) : 'A 550 Х 200 20
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 60, 9, 380, 170, 75, 60) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 4, 2, 90, 12, 350, 290, 75, 70) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 6, 1, 60, 9, 380, 170, 80, 60) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 19, 20, 3, 2, 120, 0, 12, 410, 16, 80, 4, 2, 90, 12, 350, 290, 80, 70) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 6, 1, 60, 9, 380, 170, 90, 60) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 550 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 550 Х 200 20'
        ' Index 107. Sixteenth 120 with fourteenth 4 gives 80 + 3 × 120 = 440. The fifteenth stays
        ' 1, so the nineteenth stays 170 even with the larger step.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 9, 80, 4, 1, 120, 6, 440, 170, 70, 60) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 4, 1, 120, 6, 440, 170, 80, 60) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 60, 12, 380, 170, 80, 75) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 4, 1, 120, 6, 440, 170, 85, 60) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 19, 22, 3, 2, 120, 0, 12, 410, 16, 80, 6, 1, 60, 12, 380, 170, 85, 75) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 4, 1, 120, 6, 440, 170, 95, 60) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 60, 12, 380, 170, 95, 75) : 'A 550 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 200, 12, 25, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 60, 12, 380, 170, 95, 75) : 'A 550 Х 200 22'
        ' Index 115, start of 550 × 250 (indices 115 to 128). The eleventh values 410, 530, 650
        ' and 770 follow the sixth values 3, 4, 5 and 6.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 12, 20, 3, 2, 150, 0, 9, 410, 9, 100, 6, 1, 60, 9, 380, 170, 65, 60) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 6, 1, 60, 9, 380, 170, 75, 60) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 6, 1, 60, 9, 380, 170, 80, 60) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 6, 1, 60, 9, 380, 170, 90, 60) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 4, 2, 90, 12, 350, 290, 90, 70) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 4, 2, 90, 12, 350, 290, 95, 70) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 4, 2, 90, 12, 350, 290, 100, 70) : 'A 550 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 12, 22, 3, 2, 150, 0, 9, 410, 9, 100, 4, 1, 120, 6, 440, 170, 70, 60) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 4, 1, 120, 6, 440, 170, 80, 60) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 4, 1, 120, 6, 440, 170, 85, 60) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 9, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 4, 1, 120, 6, 440, 170, 95, 60) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 6, 1, 60, 12, 380, 170, 95, 75) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 6, 1, 60, 12, 380, 170, 100, 75) : 'A 550 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(550, 250, 12, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 6, 1, 60, 12, 380, 170, 105, 75) : 'A 550 Х 250 22'
        ' Index 129. Ninth 40 with sixth 5 gives eleventh 80 + 90 × 5 = 530. The eighteenth 440 =
        ' 80 + 3 × 120.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(588, 300, 12, 20, 20, 5, 2, 150, 40, 12, 530, 16, 110, 4, 2, 120, 9, 440, 290, 85, 65) : 'A 588 Х 300 20'
        ' Index 130. The eighteenth is again 440, here reached as 80 + 6 × 60, so two different
        ' fourteenth and sixteenth pairs can give the same value.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(588, 300, 12, 20, 22, 4, 2, 150, 40, 12, 440, 16, 110, 7, 1, 60, 9, 440, 170, 90, 70) : 'A 588 Х 300 22'
        ' Index 131, start of 600 × 200 (indices 131 to 150). Fourteenth 7 with sixteenth 60 gives
        ' 80 + 6 × 60 = 440.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 12, 80, 7, 1, 60, 9, 440, 170, 70, 60) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 7, 1, 60, 9, 440, 170, 75, 60) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 4, 2, 120, 9, 440, 290, 75, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 11, 17, 20, 3, 2, 120, 0, 12, 410, 12, 80, 4, 2, 120, 9, 440, 290, 75, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 7, 1, 60, 9, 440, 170, 85, 60) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 120, 9, 440, 290, 85, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 7, 1, 60, 9, 440, 170, 90, 60) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 4, 2, 120, 9, 440, 290, 90, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 19, 80, 4, 2, 120, 9, 440, 290, 95, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 28, 20, 5, 2, 120, 0, 19, 650, 19, 80, 4, 2, 120, 9, 440, 290, 100, 65) : 'A 600 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 12, 80, 5, 1, 90, 9, 440, 170, 75, 65) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 5, 1, 90, 9, 440, 170, 80, 65) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 7, 1, 60, 9, 440, 170, 80, 70) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 11, 17, 22, 3, 2, 120, 0, 12, 410, 12, 80, 7, 1, 60, 9, 440, 170, 80, 70) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 90, 9, 440, 170, 90, 65) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 60, 9, 440, 170, 90, 70) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 5, 1, 90, 9, 440, 170, 95, 65) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 60, 9, 440, 170, 95, 70) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 25, 22, 4, 2, 120, 0, 16, 530, 19, 80, 7, 1, 60, 9, 440, 170, 100, 70) : 'A 600 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 200, 12, 28, 22, 4, 2, 120, 0, 19, 530, 19, 80, 7, 1, 60, 9, 440, 170, 105, 70) : 'A 600 Х 200 22'
        ' Index 151, start of 600 × 250. Sixth 4 gives eleventh 530, since the ninth is 0.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 7, 1, 60, 9, 440, 170, 75, 60) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 7, 1, 60, 9, 440, 170, 80, 60) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 4, 2, 120, 9, 440, 290, 80, 65) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 4, 2, 120, 9, 440, 290, 90, 65) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 4, 2, 120, 9, 440, 290, 95, 65) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 4, 2, 120, 9, 440, 290, 100, 65) : 'A 600 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 5, 1, 90, 9, 440, 170, 80, 65) : 'A 600 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 5, 1, 90, 9, 440, 170, 85, 65) : 'A 600 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 7, 1, 60, 9, 440, 170, 85, 70) : 'A 600 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 7, 1, 60, 9, 440, 170, 95, 70) : 'A 600 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 7, 1, 60, 9, 440, 170, 100, 70) : 'A 600 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 250, 12, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 7, 1, 60, 9, 440, 170, 105, 70) : 'A 600 Х 250 22'
        ' Index 163, start of 600 × 300. Sixth 5 gives eleventh 530 here, not 650, because the
        ' ninth is 40 and the 80 + 90 × sixth progression applies.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 9, 19, 20, 5, 2, 150, 40, 12, 530, 16, 110, 7, 1, 60, 9, 440, 170, 80, 60) : 'A 600 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 19, 20, 5, 2, 150, 40, 12, 530, 16, 110, 4, 2, 120, 9, 440, 290, 80, 65) : 'A 600 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 4, 2, 120, 9, 440, 290, 90, 65) : 'A 600 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 25, 20, 6, 2, 150, 40, 19, 620, 19, 110, 4, 2, 120, 9, 440, 290, 100, 65) : 'A 600 Х 300 20'
        ' Index 167. Sixth 7 gives 80 + 90 × 7 = 710.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 28, 20, 7, 2, 150, 40, 19, 710, 22, 110, 4, 2, 120, 9, 440, 290, 105, 65) : 'A 600 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 9, 19, 22, 4, 2, 150, 40, 12, 440, 16, 110, 5, 1, 90, 9, 440, 170, 85, 65) : 'A 600 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 19, 22, 4, 2, 150, 40, 12, 440, 16, 110, 7, 1, 60, 9, 440, 170, 85, 70) : 'A 600 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 7, 1, 60, 9, 440, 170, 95, 70) : 'A 600 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 25, 22, 5, 2, 150, 40, 19, 530, 19, 110, 7, 1, 60, 9, 440, 170, 105, 70) : 'A 600 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(600, 300, 12, 28, 22, 6, 2, 150, 40, 19, 620, 22, 110, 7, 1, 60, 9, 440, 170, 110, 70) : 'A 600 Х 300 22'
        ' Index 173, start of 650 × 200. Fourteenth 6 with sixteenth 90 gives eighteenth 80 + 5 ×
        ' 90 = 530.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 12, 80, 6, 1, 90, 6, 530, 170, 70, 55) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 90, 6, 530, 170, 75, 55) : 'A 650 Х 200 20'
        ' Index 175. Fourteenth 8 with sixteenth 60 gives 80 + 7 × 60 = 500.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 8, 1, 60, 9, 500, 170, 75, 65) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 6, 1, 90, 6, 530, 170, 85, 55) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 8, 1, 60, 9, 500, 170, 85, 65) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 6, 1, 90, 6, 530, 170, 90, 55) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 8, 1, 60, 9, 500, 170, 90, 65) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 19, 80, 8, 1, 60, 9, 500, 170, 95, 65) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 28, 20, 5, 2, 120, 0, 19, 650, 19, 80, 8, 1, 60, 9, 500, 170, 100, 65) : 'A 650 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 12, 80, 6, 1, 90, 6, 530, 170, 75, 60) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 90, 6, 530, 170, 80, 60) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 7, 1, 60, 12, 440, 170, 80, 75) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 90, 6, 530, 170, 90, 60) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 60, 12, 440, 170, 90, 75) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 90, 6, 530, 170, 95, 60) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 60, 12, 440, 170, 95, 75) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 25, 22, 4, 2, 120, 0, 16, 530, 19, 80, 7, 1, 60, 12, 440, 170, 100, 75) : 'A 650 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 200, 12, 28, 22, 4, 2, 120, 0, 19, 530, 19, 80, 7, 1, 60, 12, 440, 170, 105, 75) : 'A 650 Х 200 22'
        ' Index 191, start of 650 × 250 (indices 191 to 202).
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 6, 1, 90, 6, 530, 170, 75, 55) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 6, 1, 90, 6, 530, 170, 80, 55) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 8, 1, 60, 9, 500, 170, 80, 65) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 8, 1, 60, 9, 500, 170, 90, 65) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 8, 1, 60, 9, 500, 170, 95, 65) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 8, 1, 60, 9, 500, 170, 100, 65) : 'A 650 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 6, 1, 90, 6, 530, 170, 80, 60) : 'A 650 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 6, 1, 90, 6, 530, 170, 85, 60) : 'A 650 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 7, 1, 60, 12, 440, 170, 85, 75) : 'A 650 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 7, 1, 60, 12, 440, 170, 95, 75) : 'A 650 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 7, 1, 60, 12, 440, 170, 100, 75) : 'A 650 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(650, 250, 12, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 7, 1, 60, 12, 440, 170, 105, 75) : 'A 650 Х 250 22'
        ' Index 203, start of 700 × 200. Eighteenth 500 = 80 + 7 × 60.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 12, 80, 8, 1, 60, 9, 500, 170, 70, 60) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 8, 1, 60, 9, 500, 170, 75, 60) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 8, 1, 60, 9, 500, 170, 85, 60) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 8, 1, 60, 9, 500, 170, 90, 60) : 'A 700 Х 200 20'
        ' Index 207. Fourteenth 9 gives 80 + 8 × 60 = 560.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 9, 1, 60, 9, 560, 170, 90, 65) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 19, 80, 9, 1, 60, 9, 560, 170, 95, 65) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 28, 20, 5, 2, 120, 0, 19, 650, 19, 80, 9, 1, 60, 9, 560, 170, 100, 65) : 'A 700 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 12, 80, 6, 1, 90, 9, 530, 170, 75, 65) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 90, 9, 530, 170, 80, 65) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 90, 9, 530, 170, 90, 65) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 9, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 90, 9, 530, 170, 95, 65) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 8, 1, 60, 12, 500, 170, 95, 75) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 25, 22, 4, 2, 120, 0, 16, 530, 19, 80, 8, 1, 60, 12, 500, 170, 100, 75) : 'A 700 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 200, 12, 28, 22, 4, 2, 120, 0, 19, 530, 19, 80, 8, 1, 60, 12, 500, 170, 105, 75) : 'A 700 Х 200 22'
        ' Index 217, start of 700 × 250. The third-argument value 14 first appears in this block.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 9, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 8, 1, 60, 9, 500, 170, 75, 60) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 9, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 8, 1, 60, 9, 500, 170, 80, 60) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 19, 20, 4, 2, 150, 0, 12, 530, 16, 100, 9, 1, 60, 9, 560, 170, 80, 65) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 16, 100, 9, 1, 60, 9, 560, 170, 90, 65) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 9, 1, 60, 9, 560, 170, 95, 65) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 14, 25, 20, 5, 2, 150, 0, 16, 650, 19, 100, 9, 1, 60, 9, 560, 170, 95, 65) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 14, 28, 20, 6, 2, 150, 0, 19, 770, 19, 100, 9, 1, 60, 9, 560, 170, 100, 65) : 'A 700 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 9, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 6, 1, 90, 9, 530, 170, 80, 65) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 9, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 6, 1, 90, 9, 530, 170, 85, 65) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 19, 22, 4, 2, 150, 0, 12, 530, 16, 100, 8, 1, 60, 12, 500, 170, 85, 75) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 16, 100, 8, 1, 60, 12, 500, 170, 95, 75) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 12, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 8, 1, 60, 12, 500, 170, 100, 75) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 14, 25, 22, 4, 2, 150, 0, 16, 530, 19, 100, 9, 1, 60, 9, 560, 170, 100, 70) : 'A 700 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 250, 14, 28, 22, 5, 2, 150, 0, 19, 650, 19, 100, 9, 1, 60, 9, 560, 170, 105, 70) : 'A 700 Х 250 22'
        ' Index 231, start of 700 × 300 (indices 231 to 244). The ninth is 40 and the eleventh 530
        ' = 80 + 90 × 5.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 9, 19, 20, 5, 2, 150, 40, 12, 530, 16, 110, 8, 1, 60, 9, 500, 170, 80, 60) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 12, 19, 20, 5, 2, 150, 40, 12, 530, 16, 110, 9, 1, 60, 9, 560, 170, 80, 65) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 12, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 9, 1, 60, 9, 560, 170, 90, 65) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 9, 1, 60, 9, 560, 170, 90, 65) : 'A 700 Х 300 20'
        ' Index 235. The third argument 13 with fourth 24 occurs only in this 700 × 300 pair of
        ' rows.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 13, 24, 20, 6, 2, 150, 40, 19, 620, 19, 110, 9, 1, 60, 9, 560, 170, 95, 65) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 25, 20, 6, 2, 150, 40, 19, 620, 19, 110, 9, 1, 60, 9, 560, 170, 100, 65) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 28, 20, 7, 2, 150, 40, 19, 710, 22, 110, 9, 1, 60, 9, 560, 170, 105, 65) : 'A 700 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 9, 19, 22, 4, 2, 150, 40, 12, 440, 16, 110, 6, 1, 90, 9, 530, 170, 85, 65) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 12, 19, 22, 4, 2, 150, 40, 12, 440, 16, 110, 8, 1, 60, 12, 500, 170, 85, 75) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 12, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 8, 1, 60, 12, 500, 170, 95, 75) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 9, 1, 60, 9, 560, 170, 95, 70) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 13, 24, 22, 5, 2, 150, 40, 19, 530, 19, 110, 9, 1, 60, 9, 560, 170, 100, 70) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 25, 22, 5, 2, 150, 40, 19, 530, 19, 110, 9, 1, 60, 9, 560, 170, 105, 70) : 'A 700 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(700, 300, 14, 28, 22, 6, 2, 150, 40, 19, 620, 22, 110, 9, 1, 60, 9, 560, 170, 110, 70) : 'A 700 Х 300 22'
        ' Index 245, start of 750 × 200. Fourteenth 7 with sixteenth 90 gives eighteenth 80 + 6 ×
        ' 90 = 620.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 12, 20, 3, 2, 120, 0, 9, 410, 12, 80, 7, 1, 90, 6, 620, 170, 70, 55) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 16, 20, 3, 2, 120, 0, 12, 410, 12, 80, 7, 1, 90, 6, 620, 170, 75, 55) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 7, 1, 90, 6, 620, 170, 85, 55) : 'A 750 Х 200 20'
        ' Index 248. Fourteenth 10 with sixteenth 60 also gives 620 (80 + 9 × 60). This is the
        ' first row whose fourteenth reaches two digits.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 19, 20, 4, 2, 120, 0, 16, 530, 16, 80, 10, 1, 60, 9, 620, 170, 85, 65) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 22, 20, 4, 2, 120, 0, 16, 530, 16, 80, 10, 1, 60, 9, 620, 170, 90, 65) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 25, 20, 4, 2, 120, 0, 16, 530, 19, 80, 10, 1, 60, 9, 620, 170, 95, 65) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 28, 20, 5, 2, 120, 0, 19, 650, 19, 80, 10, 1, 60, 9, 620, 170, 100, 65) : 'A 750 Х 200 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 12, 22, 3, 2, 120, 0, 9, 410, 12, 80, 6, 1, 90, 9, 530, 170, 75, 65) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 16, 22, 3, 2, 120, 0, 12, 410, 12, 80, 6, 1, 90, 9, 530, 170, 80, 65) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 9, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 6, 1, 90, 9, 530, 170, 90, 65) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 19, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 90, 9, 620, 170, 90, 70) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 22, 22, 3, 2, 120, 0, 16, 410, 16, 80, 7, 1, 90, 9, 620, 170, 95, 70) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 25, 22, 4, 2, 120, 0, 16, 530, 19, 80, 7, 1, 90, 9, 620, 170, 100, 70) : 'A 750 Х 200 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 200, 12, 28, 22, 4, 2, 120, 0, 19, 530, 19, 80, 7, 1, 90, 9, 620, 170, 105, 70) : 'A 750 Х 200 22'
        ' Index 259, start of 750 × 250. The eleventh is 530 for sixth 4 and 650 for sixth 5.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 16, 20, 4, 2, 150, 0, 12, 530, 12, 100, 10, 1, 60, 9, 620, 170, 75, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 19, 20, 5, 2, 150, 0, 16, 650, 16, 100, 10, 1, 60, 9, 620, 170, 85, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 22, 20, 5, 2, 150, 0, 16, 650, 19, 100, 10, 1, 60, 9, 620, 170, 90, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 22, 20, 5, 2, 150, 0, 16, 650, 19, 100, 10, 1, 60, 9, 620, 170, 90, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 10, 1, 60, 9, 620, 170, 100, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 28, 20, 6, 2, 150, 0, 19, 770, 22, 100, 10, 1, 60, 9, 620, 170, 105, 65) : 'A 750 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 16, 22, 3, 2, 150, 0, 12, 410, 12, 100, 7, 1, 90, 9, 620, 170, 80, 70) : 'A 750 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 19, 22, 4, 2, 150, 0, 16, 530, 16, 100, 7, 1, 90, 9, 620, 170, 90, 70) : 'A 750 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 12, 22, 22, 4, 2, 150, 0, 16, 530, 19, 100, 7, 1, 90, 9, 620, 170, 95, 70) : 'A 750 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 22, 22, 4, 2, 150, 0, 16, 530, 19, 100, 9, 1, 60, 12, 560, 170, 95, 80) : 'A 750 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 9, 1, 60, 12, 560, 170, 105, 80) : 'A 750 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(750, 250, 14, 28, 22, 5, 2, 150, 0, 19, 650, 22, 100, 9, 1, 60, 12, 560, 170, 110, 80) : 'A 750 Х 250 22'
        ' Index 271, start of 800 × 250. The eighteenth is 620 = 80 + 6 × 90, with fifteenth 2 and
        ' nineteenth 290.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 14, 22, 20, 5, 2, 150, 0, 16, 650, 19, 100, 7, 2, 90, 12, 620, 290, 90, 75) : 'A 800 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 14, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 7, 2, 90, 12, 620, 290, 100, 75) : 'A 800 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 16, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 7, 2, 90, 12, 620, 290, 100, 75) : 'A 800 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 16, 28, 20, 6, 2, 150, 0, 19, 770, 22, 100, 7, 2, 90, 12, 620, 290, 105, 75) : 'A 800 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 14, 22, 22, 4, 2, 150, 0, 16, 530, 19, 100, 10, 1, 60, 12, 620, 170, 95, 80) : 'A 800 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 14, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 10, 1, 60, 12, 620, 170, 105, 80) : 'A 800 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 16, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 10, 1, 60, 12, 620, 170, 105, 80) : 'A 800 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 250, 16, 28, 22, 5, 2, 150, 0, 19, 650, 22, 100, 10, 1, 60, 12, 620, 170, 110, 80) : 'A 800 Х 250 22'
        ' Index 279. The constructor's first two arguments are 800 and 300, and the ninth 40 gives
        ' eleventh 80 + 90 × 6 = 620, equal to the eighteenth here.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 14, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 7, 2, 90, 12, 620, 290, 90, 75) : 'A 800 Х 290 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 7, 2, 90, 12, 620, 290, 90, 75) : 'A 800 Х 290 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 25, 20, 6, 2, 150, 40, 19, 620, 19, 110, 7, 2, 90, 12, 620, 290, 100, 75) : 'A 800 Х 290 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 14, 26, 20, 6, 2, 150, 40, 19, 620, 19, 110, 7, 2, 90, 12, 620, 290, 100, 75) : 'A 800 Х 290 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 28, 20, 7, 2, 150, 40, 19, 710, 22, 110, 7, 2, 90, 12, 620, 290, 105, 75) : 'A 800 Х 290 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 14, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 10, 1, 60, 12, 620, 170, 95, 80) : 'A 800 Х 290 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 10, 1, 60, 12, 620, 170, 95, 80) : 'A 800 Х 290 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 25, 22, 5, 2, 150, 40, 19, 530, 19, 110, 10, 1, 60, 12, 620, 170, 105, 80) : 'A 800 Х 290 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 14, 26, 22, 5, 2, 150, 40, 19, 530, 19, 110, 10, 1, 60, 12, 620, 170, 105, 80) : 'A 800 Х 290 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(800, 300, 16, 28, 22, 6, 2, 150, 40, 19, 620, 22, 110, 10, 1, 60, 12, 620, 170, 110, 80) : 'A 800 Х 290 22'
        ' Index 289, start of 850 × 250 (indices 289 to 296).
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 14, 22, 20, 5, 2, 150, 0, 16, 650, 19, 100, 7, 2, 90, 12, 620, 290, 90, 75) : 'A 850 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 14, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 7, 2, 90, 12, 620, 290, 100, 75) : 'A 850 Х 250 20'
        ' Index 291. Fourteenth 8 with sixteenth 90 gives 80 + 7 × 90 = 710.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 16, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 8, 2, 90, 12, 710, 290, 100, 75) : 'A 850 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 16, 28, 20, 6, 2, 150, 0, 19, 770, 22, 100, 8, 2, 90, 12, 710, 290, 105, 75) : 'A 850 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 14, 22, 22, 4, 2, 150, 0, 16, 530, 19, 100, 10, 1, 60, 12, 620, 170, 95, 80) : 'A 850 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 14, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 10, 1, 60, 12, 620, 170, 105, 80) : 'A 850 Х 250 22'
        ' Index 295. Fourteenth 11 with sixteenth 60 gives 80 + 10 × 60 = 680.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 16, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 11, 1, 60, 12, 680, 170, 105, 80) : 'A 850 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(850, 250, 16, 28, 22, 5, 2, 150, 0, 19, 650, 22, 100, 11, 1, 60, 12, 680, 170, 110, 80) : 'A 850 Х 250 22'
        ' Index 297. The second argument 299 still gets ninth 40, and sixth 6 gives eleventh 620.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(890, 299, 15, 23, 20, 6, 2, 150, 40, 16, 620, 19, 110, 8, 2, 90, 12, 710, 290, 95, 75) : 'A 888 Х 300 20'
        ' Index 298. Fourteenth 12 gives 80 + 11 × 60 = 740, the largest fourteenth value in the
        ' table.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(890, 299, 15, 23, 22, 5, 2, 150, 40, 16, 530, 19, 110, 12, 1, 60, 12, 740, 170, 100, 80) : 'A 888 Х 300 22'
        ' Index 299, start of 900 × 250 (indices 299 to 306).
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 19, 20, 5, 2, 150, 0, 16, 650, 16, 100, 8, 2, 90, 12, 710, 290, 85, 75) : 'A 900 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 22, 20, 5, 2, 150, 0, 16, 650, 19, 100, 8, 2, 90, 12, 710, 290, 90, 75) : 'A 900 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 25, 20, 6, 2, 150, 0, 19, 770, 19, 100, 8, 2, 90, 12, 710, 290, 100, 75) : 'A 900 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 28, 20, 6, 2, 150, 0, 19, 770, 22, 100, 8, 2, 90, 12, 710, 290, 105, 75) : 'A 900 Х 250 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 19, 22, 4, 2, 150, 0, 16, 530, 16, 100, 12, 1, 60, 12, 740, 170, 90, 80) : 'A 900 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 22, 22, 4, 2, 150, 0, 16, 530, 19, 100, 12, 1, 60, 12, 740, 170, 95, 80) : 'A 900 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 25, 22, 5, 2, 150, 0, 19, 650, 19, 100, 12, 1, 60, 12, 740, 170, 105, 80) : 'A 900 Х 250 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 250, 16, 28, 22, 5, 2, 150, 0, 19, 650, 22, 100, 12, 1, 60, 12, 740, 170, 110, 80) : 'A 900 Х 250 22'
        ' Index 307, start of 900 × 300 (indices 307 to 314). The ninth is 40.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 19, 20, 5, 2, 150, 40, 16, 530, 16, 110, 8, 2, 90, 12, 710, 290, 85, 75) : 'A 900 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 22, 20, 6, 2, 150, 40, 16, 620, 19, 110, 8, 2, 90, 12, 710, 290, 90, 75) : 'A 900 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 25, 20, 7, 2, 150, 40, 19, 710, 19, 110, 8, 2, 90, 12, 710, 290, 100, 75) : 'A 900 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 28, 20, 7, 2, 150, 40, 19, 710, 22, 110, 8, 2, 90, 12, 710, 290, 105, 75) : 'A 900 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 19, 22, 4, 2, 150, 40, 16, 440, 16, 110, 12, 1, 60, 12, 740, 170, 90, 80) : 'A 900 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 22, 22, 5, 2, 150, 40, 16, 530, 19, 110, 12, 1, 60, 12, 740, 170, 95, 80) : 'A 900 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 25, 22, 5, 2, 150, 40, 19, 530, 19, 110, 12, 1, 60, 12, 740, 170, 105, 80) : 'A 900 Х 300 22'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(900, 300, 16, 28, 22, 6, 2, 150, 40, 19, 620, 22, 110, 12, 1, 60, 12, 740, 170, 110, 80) : 'A 900 Х 300 22'
        ' Index 315, the first of four rows with seventeenth 16. Ninth 40 with sixth 8 gives
        ' eleventh 80 + 90 × 8 = 800, and the eighteenth 680 = 80 + 10 × 60.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(912, 302, 18, 34, 20, 8, 2, 150, 40, 25, 800, 25, 110, 11, 2, 60, 16, 680, 290, 120, 85) : 'A 900 Х 300 20'
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(912, 302, 18, 34, 22, 7, 2, 150, 40, 25, 710, 25, 110, 10, 2, 60, 16, 620, 290, 125, 90) : 'A 900 Х 300 22'
        ' Index 317. Sixth 9 gives 80 + 90 × 9 = 890, the largest eleventh value in the table.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(918, 303, 19, 37, 20, 9, 2, 150, 40, 25, 890, 28, 110, 11, 2, 60, 16, 680, 290, 125, 85) : 'A 900 Х 300 20'
        ' Last row, written at index 318, so n ends at 318. Its eleventh 710 matches sixth 7, and
        ' its eighteenth 620 = 80 + 9 × 60.
        n += 1 : l(n) = New FileFormat.CG400490520xStructure(918, 303, 19, 37, 22, 7, 2, 150, 40, 25, 710, 28, 110, 10, 2, 60, 16, 620, 290, 130, 90) : 'A 900 Х 300 22'
        ' Shrinks the array to bound n, here 319 slots from 0 to 318. Preserve keeps slot 0 and
        ' every row, and drops slots 319 to 400, which were never assigned. If every row line were
        ' removed, n would stay 0 and only slot 0 would remain.
        ReDim Preserve l(n)
    End Sub

End Module
End Namespace
