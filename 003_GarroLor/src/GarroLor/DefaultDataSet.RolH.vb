Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Builds the built-in section table from literals on every call. Nothing is cached or read
    ''' from a file, so each call allocates a new outer array and new records. A caller may change
    ''' them without affecting later calls.
    ''' </summary>
    Friend Function BuildDefaultRolHTable() As FileFormat.RolHCtrlxStructure()
        ' ary(1) declares two elements, 0 and 1. Only element 1 is filled in this function, so
        ' element 0 is returned at its default value. Anything walking the result from index 0
        ' meets that unfilled entry first.
        Dim ary(1) As FileFormat.RolHCtrlxStructure
        ' ArrayIndex picks the outer slot that receives the table. As an Integer it holds 0 until
        ' the assignment below sets it to 1, and slot 0 of ary is never reached through it.
        Dim ArrayIndex As Integer
        ' RecIndex names the TblRolH slot for the record about to be written. Each record sets it
        ' just before its own assignment and no record reads the value left by the one before.
        ' Moving a record's lines elsewhere in the function therefore keeps it in the same slot.
        ' Only the order of writes changes, and that order matters only when two records name the
        ' same slot.
        Dim RecIndex As Integer

        ' ArrayIndex is set to 1 once and never changes in this function, so every record below
        ' goes into the same table.
        ArrayIndex = 1
        ' Only TableName and UseFlag are set on the table record here. UseFlag is given the string
        ' literal "1", not a number. TblRolH gets its storage from the ReDim that follows, not
        ' from this initializer.
        ary(ArrayIndex) = New FileFormat.RolHCtrlxStructure With {
            .TableName = "標準テーブル",
            .UseFlag = "1"
        }

        ' ReDim with an upper bound of 534 gives 535 slots, 0 to 534. Slot 0 is never written and
        ' keeps the default value of its element type, so records occupy 1 through 534. Adding a
        ' record means raising this bound first, because any index above 534 throws
        ' IndexOutOfRangeException.
        ReDim ary(ArrayIndex).TblRolH(534)
        ' Every slot number below is written out by hand. Inserting a row in the middle means
        ' renumbering each later RecIndex. Repeating a number silently replaces the earlier record
        ' instead of raising an error.
        RecIndex = 1
        ' Record 1 opens the first block, records 1 to 356. It is ordered by HH, then BB, then TW,
        ' then TF, all ascending, and every record in it has MM 0. KEI is "H" on every record in
        ' the whole table. CDbl on the whole-number literals yields Double, and 4.5, 5.5, 6.5 and
        ' 7.5 in TW are the only fractional values anywhere in the table.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 100,
            .BB = 50,
            .TW = 5,
            .TF = 7,
            .RR = 8,
            .MM = 0
        }
        ' Record 2 keeps HH 100 from record 1 and raises BB from 50 to 100, so it follows record 1
        ' under the HH-then-BB order. The second block's only HH 100 row is record 357, and that
        ' row copies record 1, not this one.
        RecIndex = 2
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 100,
            .BB = 100,
            .TW = 6,
            .TF = 8,
            .RR = 8,
            .MM = 0
        }
        ' The literal slot numbers rise by one from each record to the next, so a record's
        ' position in the code and its slot agree. A record pasted in without renumbering lands on
        ' whatever slot its own RecIndex line names, wherever it sits in the code.
        RecIndex = 3
        ' Record 358 carries the same HH, BB, TW and TF with a different RR. This row sits earlier
        ' in TblRolH, so a forward search that ignores RR stops here and never reaches record 358.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 125,
            .BB = 60,
            .TW = 6,
            .TF = 8,
            .RR = 8,
            .MM = 0
        }
        RecIndex = 4
        ' BB equals HH here. The same holds in records 2, 7, 9, 13, 17, 21, 25, 34 and 367 and in
        ' no other record, so a test for BB equal to HH picks out exactly those ten rows.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 125,
            .BB = 125,
            .TW = 6.5,
            .TF = 9,
            .RR = 8,
            .MM = 0
        }
        ' HH 148, BB 100, TW 6 and TF 9 recur at records 359 and 360 with RR 11 and MM 1 and 8.
        ' Editing this row does not change those two.
        RecIndex = 5
        ' Worked numbers for this size: HH minus twice TF is 148 − 18 = 130 and BB minus TW is 100
        ' − 6 = 94. Records 359 and 360 copy HH, BB, TW and TF, so they give the same 130 and 94
        ' and differ only in RR and MM.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 148,
            .BB = 100,
            .TW = 6,
            .TF = 9,
            .RR = 8,
            .MM = 0
        }
        ' Records 6 and 7 share HH 150 and differ in BB, first 75 and then 150, so the narrower
        ' row comes first. No record in the second block has HH 150.
        RecIndex = 6
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 150,
            .BB = 75,
            .TW = 5,
            .TF = 7,
            .RR = 8,
            .MM = 0
        }
        RecIndex = 7
        ' Worked numbers: HH minus twice TF is 150 − 20 = 130, the same value as record 5 (148 −
        ' 18), while BB minus TW is 150 − 7 = 143. Two records can therefore agree on one of these
        ' derived numbers without agreeing on the other.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 150,
            .BB = 150,
            .TW = 7,
            .TF = 10,
            .RR = 8,
            .MM = 0
        }
        RecIndex = 8
        ' Records 1 to 8 all carry RR 8, the smallest RR anywhere in the table. No record in the
        ' second block has HH 175, so both HH 175 rows, this one and record 9, exist only in this
        ' block.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 175,
            .BB = 90,
            .TW = 5,
            .TF = 8,
            .RR = 8,
            .MM = 0
        }
        ' First RR of 13 in this block. RR 8 still appears on records 10 to 12, 15 and 16. From
        ' record 17 on it does not return in the first block.
        RecIndex = 9
        ' TW 7.5 appears on this record alone, in either block. A filter on TW 7.5 therefore
        ' returns exactly one record.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 175,
            .BB = 175,
            .TW = 7.5,
            .TF = 11,
            .RR = 13,
            .MM = 0
        }
        ' HH 194, BB 150, TW 6 and TF 9 recur at records 361 and 362 with RR 13 instead of 8, and
        ' with MM 1 and 8.
        RecIndex = 10
        ' Worked numbers: HH minus twice TF is 194 − 18 = 176 and BB minus TW is 150 − 6 = 144.
        ' Records 361 and 362 repeat HH, BB, TW and TF, so they give the same two numbers.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 194,
            .BB = 150,
            .TW = 6,
            .TF = 9,
            .RR = 8,
            .MM = 0
        }
        ' HH 198, BB 99, TW 4.5 and TF 7 recur at records 363 and 364 with RR 11 instead of 8, and
        ' with MM 1 and 8.
        RecIndex = 11
        ' Records 11 and 12 give the same HH minus twice TF, 198 − 14 = 184 and 200 − 16 = 184,
        ' and the same BB minus TW, 99 − 4.5 = 94.5 and 100 − 5.5 = 94.5. Their second-block
        ' copies at records 363 to 366 repeat the four values and so keep that match.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 198,
            .BB = 99,
            .TW = 4.5,
            .TF = 7,
            .RR = 8,
            .MM = 0
        }
        ' HH 200, BB 100, TW 5.5 and TF 8 recur at records 365 and 366 with RR 11 instead of 8,
        ' and with MM 1 and 8.
        RecIndex = 12
        ' TW 5.5 appears here and on records 19, 365, 366, 376 and 377. That makes it the
        ' fractional TW used most often: 6.5 has four rows, 4.5 three and 7.5 one.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 200,
            .BB = 100,
            .TW = 5.5,
            .TF = 8,
            .RR = 8,
            .MM = 0
        }
        RecIndex = 13
        ' Record 367 repeats every field of this record, RR and MM included, so the two cannot be
        ' told apart by content. Only their slot numbers distinguish them, and a forward search on
        ' any field set returns this one first.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 200,
            .BB = 200,
            .TW = 8,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        ' HH 244, BB 175, TW 7 and TF 11 recur at records 368 and 369 with RR 16 instead of 13,
        ' and with MM 1 and 8.
        RecIndex = 14
        ' Worked numbers: HH minus twice TF is 244 − 22 = 222 and BB minus TW is 175 − 7 = 168.
        ' Records 23 and 24 give the same 168 (174 − 6 and 175 − 7) although their HH minus twice
        ' TF is 328.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 244,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 13,
            .MM = 0
        }
        ' HH 248, BB 124, TW 5 and TF 8 recur at records 370 and 371 with RR 12 instead of 8, and
        ' with MM 1 and 8.
        RecIndex = 15
        ' Records 15 and 16 share HH minus twice TF (248 − 16 = 232 and 250 − 18 = 232) and BB
        ' minus TW (124 − 5 = 119 and 125 − 6 = 119), while HH rises by 2 and BB by 1.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 248,
            .BB = 124,
            .TW = 5,
            .TF = 8,
            .RR = 8,
            .MM = 0
        }
        ' HH 250, BB 125, TW 6 and TF 9 recur at records 372 and 373 with RR 12 instead of 8, and
        ' with MM 1 and 8. This is the last record in the first block with RR 8.
        RecIndex = 16
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 250,
            .BB = 125,
            .TW = 6,
            .TF = 9,
            .RR = 8,
            .MM = 0
        }
        RecIndex = 17
        ' Record 17 is the last record with HH below 294. The second block has no HH 250 row with
        ' BB 250; its HH 250 rows at 372 and 373 copy record 16 instead.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 250,
            .BB = 250,
            .TW = 9,
            .TF = 14,
            .RR = 13,
            .MM = 0
        }
        ' HH 294, BB 200, TW 8 and TF 12 recur at records 374 and 375 with RR 18 instead of 13,
        ' and with MM 1 and 8.
        RecIndex = 18
        ' Worked numbers: HH minus twice TF is 294 − 24 = 270 and BB minus TW is 200 − 8 = 192.
        ' Records 374 and 375 repeat the four values and so give the same 270 and 192.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 294,
            .BB = 200,
            .TW = 8,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        ' HH 298, BB 149, TW 5.5 and TF 8 recur at records 376 and 377 with the same RR 13. There
        ' only MM differs, at 1 and 8.
        RecIndex = 19
        ' Records 19 and 20 share HH minus twice TF (298 − 16 = 282 and 300 − 18 = 282) and BB
        ' minus TW (149 − 5.5 = 143.5 and 150 − 6.5 = 143.5).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 298,
            .BB = 149,
            .TW = 5.5,
            .TF = 8,
            .RR = 13,
            .MM = 0
        }
        ' HH 300, BB 150, TW 6.5 and TF 9 recur at records 378 and 379, again with RR 13 and MM 1
        ' and 8.
        RecIndex = 20
        ' Among first-block sizes that reappear in the second block as MM 1 and MM 8 pairs, only
        ' records 19 and 20 keep the same RR. Every other such pair has a larger RR than its
        ' first-block row, never a smaller one; for example record 5 has RR 8 and its pair has RR
        ' 11.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 300,
            .BB = 150,
            .TW = 6.5,
            .TF = 9,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 21
        ' HH 300 has two rows here, BB 150 at record 20 and BB 300 at record 21. The second
        ' block's HH 300 entries at records 378 and 379 copy only the BB 150 size.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 300,
            .BB = 300,
            .TW = 10,
            .TF = 15,
            .RR = 13,
            .MM = 0
        }
        ' HH 340, BB 250, TW 9 and TF 14 recur at records 380 and 381 with RR 20 instead of 13,
        ' and with MM 1 and 8.
        RecIndex = 22
        ' Worked numbers: HH minus twice TF is 340 − 28 = 312 and BB minus TW is 250 − 9 = 241. No
        ' other record in the first block gives either of these values.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 340,
            .BB = 250,
            .TW = 9,
            .TF = 14,
            .RR = 13,
            .MM = 0
        }
        ' HH 346, BB 174, TW 6 and TF 9 recur at records 382 and 383 with RR 14 instead of 13.
        RecIndex = 23
        ' Records 23 and 24 share HH minus twice TF (346 − 18 = 328 and 350 − 22 = 328) and BB
        ' minus TW (168). Their second-block copies at records 382 to 385 all take RR 14.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 346,
            .BB = 174,
            .TW = 6,
            .TF = 9,
            .RR = 13,
            .MM = 0
        }
        ' HH 350, BB 175, TW 7 and TF 11 recur at records 384 and 385 with RR 14 instead of 13.
        RecIndex = 24
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 350,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 25
        ' TW 12 and TF 19 are higher than on any earlier record in this block. The previous
        ' highest values were TW 10 and TF 15, both on record 21.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 350,
            .BB = 350,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        ' HH 390, BB 300, TW 10 and TF 16 recur at records 386 and 387 with RR 22 instead of 13,
        ' and with MM 1 and 8.
        RecIndex = 26
        ' Worked numbers: HH minus twice TF is 390 − 32 = 358. The RR 22 rows 34, 35, 36, 53 and
        ' 57 give the same 358, but BB minus TW is 300 − 10 = 290 here against 387 on those rows.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 390,
            .BB = 300,
            .TW = 10,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        ' HH 396, BB 199, TW 7 and TF 11 recur at records 390 and 391 with RR 16 instead of 13.
        RecIndex = 27
        ' Records 27 and 28 share HH minus twice TF (396 − 22 = 374 and 400 − 26 = 374) and BB
        ' minus TW (199 − 7 = 192 and 200 − 8 = 192). Every second-block record from 388 to 407
        ' gives the same two values.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 396,
            .BB = 199,
            .TW = 7,
            .TF = 11,
            .RR = 13,
            .MM = 0
        }
        ' Records 28 to 33 all have HH 400 and BB 200 and differ only in TW and TF. A match on HH
        ' and BB alone finds six rows here. This first row's TW 8 and TF 13 recur at records 394
        ' and 395 with RR 16.
        RecIndex = 28
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 8,
            .TF = 13,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 29
        ' TF 12 here is lower than record 28's TF 13 because TW is compared before TF. TW 9 sorts
        ' after TW 8 whatever the TF values are.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 30
        ' TF steps by 3 from record 30 to record 32, 16 to 19 to 22, as it does in many later
        ' runs. Record 29's step from TF 12 to 16 is 4.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 31
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 32
        ' TF 12, 16, 19 and 22 at TW 9, as on records 29 to 32, recur at TW 9 in the BB 200 runs
        ' for HH 500, 550, 600, 650 and 700.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 33
        ' Record 33 is the only TW 12 row at HH 400 in either block. A lookup on HH 400, BB 200
        ' and TW 12 finds exactly this row.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        ' RR 22 appears in this block only on records 34, 35, 36, 53 and 57, each with BB of 400
        ' or more. All other rows up to record 146 keep RR 13.
        RecIndex = 34
        ' Worked numbers: BB minus TW is 400 − 13 = 387 and HH minus twice TF is 400 − 42 = 358.
        ' Records 35, 36, 53 and 57 give the same pair; on record 57, for example, 432 − 45 = 387
        ' and 498 − 140 = 358. Changing one field of any of these five rows breaks that shared
        ' pair for that row only.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 400,
            .TW = 13,
            .TF = 21,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 35
        ' HH 414 with BB 405 sits between the HH 400 and HH 428 rows because HH is compared first.
        ' Its 414 − 56 = 358 and 405 − 18 = 387 match record 34.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 414,
            .BB = 405,
            .TW = 18,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 36
        ' TF 35 is the highest TF in the table before record 53. No record in the second block has
        ' HH 428.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 428,
            .BB = 407,
            .TW = 20,
            .TF = 35,
            .RR = 22,
            .MM = 0
        }
        ' HH 440, BB 300, TW 11 and TF 18 recur at records 408 and 409 with RR 24 instead of 13,
        ' and with MM 1 and 8.
        RecIndex = 37
        ' Worked numbers: HH minus twice TF is 440 − 36 = 404 and BB minus TW is 300 − 11 = 289.
        ' Records 54 and 55 give the same 289 but 452 for HH minus twice TF.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 440,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 13,
            .MM = 0
        }
        ' HH 446, BB 199, TW 8 and TF 12 recur at records 412 and 413 with RR 18 instead of 13.
        ' The neighbouring HH 446 row with BB 198 at record 410 has no match here.
        RecIndex = 38
        ' Worked numbers: HH minus twice TF is 446 − 24 = 422 and BB minus TW is 199 − 8 = 191,
        ' the same pair as record 40 (450 − 28 and 200 − 9). Every second-block record from 410 to
        ' 427 also gives 422 and 191.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 446,
            .BB = 199,
            .TW = 8,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        ' Records 39 to 46 share HH 450 and BB 200, ordered by TW 9 then 12 and by TF within each.
        ' The TW 9, TF 14 row that follows recurs at records 416 and 417 with RR 18.
        RecIndex = 39
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 40
        ' The HH 450, BB 200 run is the only BB 200 run with a TF 14 row. The BB 200 runs at HH
        ' 500 to 700 go straight from TF 12 to TF 16 at TW 9.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 14,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 41
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 42
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 43
        ' Records 39 to 43 form the longest unbroken stretch of TW 9 rows in the table, five rows.
        ' The BB 200 runs at HH 500, 550, 600, 650 and 700 each have four.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 44
        ' TW steps up from 9 to 12 here while TF falls back from 22 to 19. That is the expected
        ' order when TW is compared before TF. The TW 12 rows in this run use TF 19, 22 and 25.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 45
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 46
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        ' Records 47 to 52 share HH 450 and BB 250. TF steps 16, 19, 22 for TW 9 and 22, 25, 28
        ' for TW 12.
        RecIndex = 47
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 48
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 49
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 50
        ' At TW 12 the BB 250 run adds TF 28 after 22 and 25. The BB 200 run at HH 450 has no such
        ' row.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 51
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 52
        ' The BB 250 runs at HH 500 and HH 550 repeat this run's six (TW, TF) pairs exactly: (9,
        ' 16), (9, 19), (9, 22), (12, 22), (12, 25) and (12, 28).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 250,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        ' HH 458 with BB 417 sorts between the HH 450 and HH 482 runs purely by HH, even though
        ' its BB is wider than any neighbour.
        RecIndex = 53
        ' TW 30 and TF 50 are exceeded only by record 57. Worked numbers: 458 − 100 = 358 and 417
        ' − 30 = 387, the same pair as the other RR 22 rows.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 458,
            .BB = 417,
            .TW = 30,
            .TF = 50,
            .RR = 22,
            .MM = 0
        }
        ' HH 482 and 488 with BB 300 recur at records 428 to 431 with RR 26 instead of 13, and
        ' with MM 1 and 8.
        RecIndex = 54
        ' Worked numbers: HH minus twice TF is 482 − 30 = 452 and BB minus TW is 300 − 11 = 289.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 482,
            .BB = 300,
            .TW = 11,
            .TF = 15,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 55
        ' From record 54 to record 55 HH rises by 6 while TF rises by 3, which keeps HH minus
        ' twice TF at 452 (488 − 36). TW stays 11, so BB minus TW stays 289.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 488,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 13,
            .MM = 0
        }
        ' HH 496, BB 199, TW 9 and TF 14 recur at records 436 and 437 with RR 20 instead of 13.
        RecIndex = 56
        ' Worked numbers: HH minus twice TF is 496 − 28 = 468 and BB minus TW is 199 − 9 = 190.
        ' Record 62 gives the same pair (500 − 32 and 200 − 10).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 496,
            .BB = 199,
            .TW = 9,
            .TF = 14,
            .RR = 13,
            .MM = 0
        }
        ' Record 57 holds the largest TW (45) and TF (70) in the whole table. Its RR is 22, like
        ' the other rows with BB over 400.
        RecIndex = 57
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 498,
            .BB = 432,
            .TW = 45,
            .TF = 70,
            .RR = 22,
            .MM = 0
        }
        ' Records 58 to 78 all have HH 500, in three BB runs: 200 (58 to 65), 250 (66 to 71) and
        ' 300 (72 to 78). The TW 10, TF 16 row at record 62 recurs at records 440 and 441 with RR
        ' 20.
        RecIndex = 58
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 59
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 60
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 61
        ' Records 58 to 61 carry TF 12, 16, 19 and 22 at TW 9, the same four values as records 29
        ' to 32 at HH 400. Only HH differs between the two sets.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 62
        ' This is the only TW 10 row among records 58 to 78. It falls between the TW 9 and TW 12
        ' rows because TW is compared before TF, so its TF 16 comes after record 61's TF 22.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 10,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 63
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 64
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 65
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 66
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 67
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 68
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 69
        ' TF 22 appears with both TW 9 and TW 12 in this run, at records 68 and 69. A match on HH,
        ' BB and TF alone finds two rows here.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 70
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 71
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 250,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 72
        ' The BB 300 runs at HH 500 and HH 550 start at TW 12 and have no TW 9 row, unlike their
        ' BB 200 and BB 250 runs.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 12,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 73
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 74
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 75
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 76
        ' TW 16 appears here for the first time in the table. Every earlier row outside the RR 22
        ' group has TW 12 or less.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 77
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 78
        ' Records 76 to 78 use TW 16 with TF 22, 25 and 28. Records 96 to 98 at HH 550 repeat
        ' those three pairs.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        ' Records 79 to 98 all have HH 550, in BB runs of 200 (79 to 85), 250 (86 to 91) and 300
        ' (92 to 98). TW is 9, 12 or 16 throughout.
        RecIndex = 79
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 80
        ' The HH 550, BB 200 run matches records 58 to 65 at HH 500, except that it has no TW 10
        ' row. It therefore holds seven rows against eight.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 81
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 82
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 83
        ' At HH 550, BB 200 the TW 12 rows run from TF 19 to TF 25. The BB 200 runs at HH 600 and
        ' HH 650 add a TW 12 row with TF 28 as well.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 84
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 85
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 86
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 87
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 88
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 89
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 90
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 91
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 250,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 92
        ' Records 92 to 98 carry the same seven (TW, TF) pairs as records 72 to 78. The HH 500 and
        ' HH 550 runs with BB 300 therefore differ only in HH.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 12,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 93
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 94
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 95
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 96
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 97
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 98
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        ' HH 582, 588 and 594 with BB near 300 recur at records 468 to 473 with RR 28 instead of
        ' 13, each size listed with MM 1 and then MM 8.
        RecIndex = 99
        ' Records 99, 100 and 101 share HH minus twice TF: 582 − 34, 588 − 40 and 594 − 46 all
        ' give 548.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 582,
            .BB = 300,
            .TW = 12,
            .TF = 17,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 100
        ' BB stays 300 on records 99 and 100 and rises to 302 on record 101. TW also rises by 2
        ' there, to 14, so BB minus TW stays 288 across all three.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 588,
            .BB = 300,
            .TW = 12,
            .TF = 20,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 101
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 594,
            .BB = 302,
            .TW = 14,
            .TF = 23,
            .RR = 13,
            .MM = 0
        }
        ' HH 596, BB 199, TW 10 and TF 15 recur at records 474 and 475 with RR 22 instead of 13.
        RecIndex = 102
        ' Worked numbers: HH minus twice TF is 596 − 30 = 566 and BB minus TW is 199 − 10 = 189,
        ' the same pair as record 107 (600 − 34 and 200 − 11). Every second-block record from 474
        ' to 489 gives these two values too.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 596,
            .BB = 199,
            .TW = 10,
            .TF = 15,
            .RR = 13,
            .MM = 0
        }
        ' Records 103 to 125 all have HH 600, in BB runs of 200 (103 to 111), 250 (112 to 119) and
        ' 300 (120 to 125).
        RecIndex = 103
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 104
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 105
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 106
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        ' The only TW 11 row in the HH 600, BB 200 run. Its HH, BB, TW and TF recur at records 478
        ' and 479 with RR 22 and MM 1 and 8.
        RecIndex = 107
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 11,
            .TF = 17,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 108
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 109
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 110
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 111
        ' Record 111 is the only TW 12, TF 28 row among the first-block BB 200 runs below HH 650.
        ' Record 133 has the same pair at HH 650.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 112
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 113
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 114
        ' At HH 600, BB 250 the run has no TW 9, TF 22 row, which HH 450 to 550 carry. It has TW
        ' 12 with TF 19 instead, a pair those runs lack.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 115
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 116
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 117
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 118
        ' TW 16 appears in a BB 250 run for the first time here, with TF 28 and then 32. TF 32
        ' itself appears nowhere in the table before record 119.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 119
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 250,
            .TW = 16,
            .TF = 32,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 120
        ' The HH 600, BB 300 run starts at TF 19 rather than TF 16. It has six rows against seven
        ' at HH 500 and HH 550.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 121
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 122
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 123
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 124
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 125
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 13,
            .MM = 0
        }
        ' Records 126 to 146 all have HH 650, in BB runs of 200 (126 to 133), 250 (134 to 138, one
        ' of whose slots comes from CodeValueC) and 300 (139 to 146).
        RecIndex = 126
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 127
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 128
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 129
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 130
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 131
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 132
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 133
        ' The HH 650, BB 200 run repeats the (TW, TF) pairs of records 103 to 111 apart from the
        ' TW 11 row at record 107. That gives eight rows against nine.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 134
        ' Record 134 opens the HH 650, BB 250 run, which has no TW 9 row. Its TW 12 rows start at
        ' TF 19, as at HH 600.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 250,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        ' This slot is taken from CodeValueC rather than a literal, while its neighbours use 134
        ' and 136. The value of that constant decides where this record lands. A value already
        ' used elsewhere in this function replaces the record stored there instead of failing.
        RecIndex = CodeValueC
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 136
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 137
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 250,
            .TW = 12,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 138
        ' Record 138 is the only TW 16 row in the HH 650, BB 250 run. The HH 600 run with the same
        ' BB has two, records 118 and 119.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 139
        ' HH 650 with BB 300 starts at TF 16 again, as at HH 500 and HH 550, and reaches TF 32 at
        ' record 146, for eight rows in all.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 12,
            .TF = 16,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 140
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 12,
            .TF = 19,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 141
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 12,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 142
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 12,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 143
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 144
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 145
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 146
        ' TF 32 with TW 16 closes the HH 650 rows, so the largest TF at HH 650 is 32. HH 700
        ' reaches TF 36 at record 180.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 13,
            .MM = 0
        }
        ' RR rises to 18 here and stays 18 on every record to the end of the first block. HH 692,
        ' BB 300, TW 13 and TF 20 recur at records 502 and 503 with RR 28.
        RecIndex = 147
        ' Worked numbers: HH minus twice TF is 692 − 40 = 652 and BB minus TW is 300 − 13 = 287,
        ' the same pair as record 165 (700 − 48 and 300 − 13).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 692,
            .BB = 300,
            .TW = 13,
            .TF = 20,
            .RR = 18,
            .MM = 0
        }
        ' Records 148 to 180 all have HH 700, in four BB runs: 200 (148 to 154), 250 (155 to 161),
        ' 300 (162 to 171) and 350 (172 to 180).
        RecIndex = 148
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 9,
            .TF = 12,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 149
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 150
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 9,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 151
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 9,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 152
        ' At HH 700, BB 200 the TW 12 rows start at TF 22, not at TF 19 as in the BB 200 runs for
        ' HH 550 to 650.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 12,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 153
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 12,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 154
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 12,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 155
        ' The HH 700, BB 250 run keeps two TW 9 rows, records 155 and 156. It is the last BB 250
        ' run in the table with any TW 9 row.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 9,
            .TF = 16,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 156
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 9,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 157
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 12,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 158
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 159
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 160
        ' TW 14 appears in a BB 250 run here for the first time, with TF 25 and 28. The only
        ' earlier TW 14 row in this block is record 101.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 161
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 250,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 162
        ' The HH 700, BB 300 run is the first BB 300 run with TW 14 rows. The BB 300 runs at HH
        ' 500 to 650 use TW 12 and 16 only.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 12,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 163
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 12,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 164
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 12,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        ' The only TW 13 row in the HH 700, BB 300 run. Its HH, BB, TW and TF recur at records 508
        ' and 509 with RR 28 and MM 1 and 8.
        RecIndex = 165
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 13,
            .TF = 24,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 166
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 167
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 168
        ' TF 32 with TW 14 appears on this record and on records 176 and 194. Every other TF 32
        ' row in the table has TW 16 or 19.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 14,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 169
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 170
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 171
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 172
        ' The HH 700, BB 350 run is the first BB 350 run in the table. The only earlier BB 350 row
        ' is record 25 at HH 350.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 12,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 173
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 12,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 174
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 175
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 176
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 14,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 177
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 178
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 179
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 180
        ' TF 36 appears here for the first time in the table. Records 168 to 179 stop at TF 32.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 350,
            .TW = 16,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        ' Records 181 to 197 all have HH 750, in BB runs of 250 (181 to 185), 300 (186 to 191) and
        ' 350 (192 to 197). No BB 200 row exists at this HH in this block.
        RecIndex = 181
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 250,
            .TW = 12,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 182
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 250,
            .TW = 12,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 183
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 250,
            .TW = 12,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 184
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 250,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 185
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 250,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 186
        ' HH 750, BB 300 starts at TW 14. No HH 750 row in either block has TW 9 or TW 13, and TW
        ' 12 occurs only in the BB 250 run.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 14,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 187
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 188
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 189
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 190
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 191
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 192
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 193
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 194
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 14,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 195
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 196
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 197
        ' The BB 350 runs at HH 700 and HH 750 share TW 16 rows with TF 28, 32 and 36. Only HH 700
        ' adds TW 16 with TF 25.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 350,
            .TW = 16,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        ' HH 792, BB 300, TW 14 and TF 22 recur at records 524 and 525 with RR 28 instead of 18.
        RecIndex = 198
        ' Worked numbers: HH minus twice TF is 792 − 44 = 748 and BB minus TW is 300 − 14 = 286,
        ' the same pair as record 206 (800 − 52 and 300 − 14).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 792,
            .BB = 300,
            .TW = 14,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        ' Records 199 to 232 all have HH 800, in BB runs of 250 (199 to 203), 300 (204 to 211),
        ' 350 (212 to 222) and 400 (223 to 232). TW 19 rows reach TF 40.
        RecIndex = 199
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 250,
            .TW = 14,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 200
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 250,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 201
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 250,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 202
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 203
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 250,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 204
        ' The HH 800, BB 300 run has eight rows using only TW 14 and 16. Its TF 26 row at record
        ' 206 is the only TF 26 in the first block.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 205
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        ' The only TF 26 row in the HH 800, BB 300 run. Its HH, BB, TW and TF recur at records 526
        ' and 527 with RR 28 and MM 1 and 8.
        RecIndex = 206
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 26,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 207
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 208
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 209
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 210
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 211
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 212
        ' The HH 800, BB 350 run holds eleven rows, records 212 to 222. No other combination of
        ' one HH and one BB has that many rows in the table.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 213
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 214
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 215
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 216
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 217
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 16,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 218
        ' TW 19 appears here for the first time in the table. Record 222 takes it to TF 40.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 219
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 220
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 221
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 222
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 350,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 223
        ' The BB 400 run at HH 800 has no TW 19 row with TF 25, unlike the BB 350 run above it.
        ' Its TW 19 rows start at TF 28.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 224
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 225
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 226
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 227
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 228
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 16,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 229
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 230
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 231
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 232
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 400,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        ' Records 233 to 254 all have HH 850, in BB runs of 250 (233 to 236), 300 (237 to 240),
        ' 350 (241 to 247) and 400 (248 to 254).
        RecIndex = 233
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 250,
            .TW = 14,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 234
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 250,
            .TW = 14,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 235
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 250,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 236
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 237
        ' HH 850, BB 300 uses TW 16 only, with TF 22 to 32. HH 800, BB 300 also has TW 14 rows.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 238
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 239
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 240
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 241
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 242
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 243
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 244
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 245
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 246
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 247
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 350,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 248
        ' Records 248 to 254 repeat the seven (TW, TF) pairs of records 241 to 247. The HH 850
        ' runs with BB 350 and BB 400 therefore differ only in BB.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 249
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 250
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 251
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 252
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 253
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 254
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 850,
            .BB = 400,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        ' HH 890, BB 299, TW 15 and TF 23 recur at records 528 and 529 with RR 28 instead of 18.
        RecIndex = 255
        ' Worked numbers: HH minus twice TF is 890 − 46 = 844 and BB minus TW is 299 − 15 = 284.
        ' Records 263, 264, 285 and 286 give the same pair; on record 286, for example, 918 − 74 =
        ' 844 and 303 − 19 = 284.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 890,
            .BB = 299,
            .TW = 15,
            .TF = 23,
            .RR = 18,
            .MM = 0
        }
        ' Records 256 to 284 all have HH 900, in BB runs of 250 (256 to 259), 300 (260 to 269),
        ' 350 (270 to 277) and 400 (278 to 284).
        RecIndex = 256
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 250,
            .TW = 16,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 257
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 250,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 258
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 250,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 259
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 260
        ' TF 19 with TW 16 appears only in the HH 900 runs, at records 256 and 260. Every other TW
        ' 16 row in the table starts at TF 22 or higher.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 261
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 262
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        ' HH 900, BB 300, TW 16 and TF 28 recur at records 530 and 531 with RR 28 instead of 18,
        ' and with MM 1 and 8.
        RecIndex = 263
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 264
        ' Record 264 repeats every field of record 263, so the HH 900, BB 300 run holds two
        ' identical TW 16, TF 28 rows. A match on those values returns both. The later write does
        ' not replace the earlier one, because the two use different slots.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 265
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 266
        ' TW 19 with TF 22 appears only here. Every other TW 19 row in the table has TF 25 or
        ' more.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 19,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 267
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 268
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 269
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 270
        ' HH 900, BB 350 repeats the TW 16 rows of records 241 to 243 at HH 850 but adds TW 19
        ' with TF 25. That gives eight rows against seven.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 271
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 272
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 273
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 274
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 275
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 276
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 277
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 350,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 278
        ' Records 278 to 284 carry the same seven (TW, TF) pairs as the HH 850, BB 400 run at
        ' records 248 to 254.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 279
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 280
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 281
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 282
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 283
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 284
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 400,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        ' HH 912, BB 302, TW 18 and TF 34 recur at records 532 and 533 with RR 28. The HH 918 row
        ' that follows has no second-block match.
        RecIndex = 285
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 912,
            .BB = 302,
            .TW = 18,
            .TF = 34,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 286
        ' Record 286 is the last first-block row whose HH is not a multiple of 50. Every record
        ' from 287 to 356 has HH 950 or 1000.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 918,
            .BB = 303,
            .TW = 19,
            .TF = 37,
            .RR = 18,
            .MM = 0
        }
        ' Records 287 to 321 all have HH 950, in BB runs of 250 (287 to 294, one slot from
        ' AltCodeValueC), 300 (295 to 303), 350 (304 to 312) and 400 (313 to 321).
        RecIndex = 287
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 288
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 289
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 290
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 291
        ' The HH 950, BB 250 run ends at TF 36 with no TF 40 row, while the HH 950 runs with BB
        ' 300, 350 and 400 each end at TF 40. The HH 1000, BB 250 run has the same gap.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        ' This slot is taken from AltCodeValueC rather than a literal, while its neighbours use
        ' 291 and 293. Changing that constant moves this record. If it collides with an index used
        ' elsewhere, one of the two records is lost without any error.
        RecIndex = AltCodeValueC
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 293
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 294
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 250,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 295
        ' Records 295 to 303, 304 to 312 and 313 to 321 carry identical TW and TF sequences: TW 16
        ' with TF 22, 25, 28 and 32, then TW 19 with TF 25, 28, 32, 36 and 40. The three runs
        ' differ only in BB.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 296
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 297
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 298
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 299
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 300
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 301
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 302
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 303
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 300,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 304
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 305
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 306
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 307
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 308
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 309
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 310
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 311
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 312
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 350,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 313
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 314
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 315
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 316
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 317
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 318
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 319
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 320
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 321
        ' Record 321 ends the HH 950 rows. It and records 303 and 312 hold TW 19 with TF 40 for BB
        ' 400, 300 and 350.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 950,
            .BB = 400,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        ' Records 322 to 356 all have HH 1000 and close the first block. They fall in BB runs of
        ' 250 (322 to 329), 300 (330 to 338), 350 (339 to 347) and 400 (348 to 356, one slot from
        ' AltCodeValueB).
        RecIndex = 322
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 323
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 324
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 325
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 326
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 327
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 328
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 329
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 250,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 330
        ' Each HH 1000 row has an HH 950 twin with the same BB, TW and TF. Wherever both slots are
        ' written as literals, the twin's slot is exactly 35 lower, for example 295 for this
        ' record 330 and 287 for record 322.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 331
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 332
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 333
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 334
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 335
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 336
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 337
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 338
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 300,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 339
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 340
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 341
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 342
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 343
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 344
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 345
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 346
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 347
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 350,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 348
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 16,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 349
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 16,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 350
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 16,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 351
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 16,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 352
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 19,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 353
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 19,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 354
        ' Record 354 is the last literal slot before the AltCodeValueB slot. Its TF 32 and record
        ' 356's TF 40 bracket the TF 36 row written there.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 19,
            .TF = 32,
            .RR = 18,
            .MM = 0
        }
        ' This slot is taken from AltCodeValueB rather than a literal, while its neighbours use
        ' 354 and 356. Changing that constant moves this record. If it collides with another
        ' index, the record written later wins.
        RecIndex = AltCodeValueB
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 19,
            .TF = 36,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 356
        ' Worked numbers: HH minus twice TF is 1000 − 80 = 920 and BB minus TW is 400 − 19 = 381.
        ' The record in the DefaultLimit slot shares HH 1000 and BB 400 but has TW 22 and TF 25,
        ' giving 950 and 378.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 19,
            .TF = 40,
            .RR = 18,
            .MM = 0
        }
        ' Record 357 opens the second block, which runs to the end of the table. HH falls back to
        ' 100 here, so HH rises only within each block, not across the whole table. A search that
        ' stops at the first HH larger than its target would never reach this block.
        RecIndex = 357
        ' Every field here equals record 1, KEI, RR and MM included. A forward search matching on
        ' content returns record 1 and never this one.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 100,
            .BB = 50,
            .TW = 5,
            .TF = 7,
            .RR = 8,
            .MM = 0
        }
        ' RR is 9 here against 8 for the same HH, BB, TW and TF at record 3. The entry stands
        ' alone with MM 0 rather than in a pair.
        RecIndex = 358
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 125,
            .BB = 60,
            .TW = 6,
            .TF = 8,
            .RR = 9,
            .MM = 0
        }
        ' From here the second block mostly holds pairs that agree in HH, BB, TW, TF and RR and
        ' differ only in MM, which is 1 in the first entry and 8 in the second. This pair's HH,
        ' BB, TW and TF also appear at record 5, where RR is 8 instead of 11.
        RecIndex = 359
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 148,
            .BB = 100,
            .TW = 6,
            .TF = 9,
            .RR = 11,
            .MM = 1
        }
        RecIndex = 360
        ' MM 8 follows MM 1 within every such pair in this block. A search that stops at the first
        ' match on HH, BB, TW, TF and RR therefore returns the MM 1 entry.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 148,
            .BB = 100,
            .TW = 6,
            .TF = 9,
            .RR = 11,
            .MM = 8
        }
        RecIndex = 361
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 194,
            .BB = 150,
            .TW = 6,
            .TF = 9,
            .RR = 13,
            .MM = 1
        }
        RecIndex = 362
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 194,
            .BB = 150,
            .TW = 6,
            .TF = 9,
            .RR = 13,
            .MM = 8
        }
        RecIndex = 363
        ' RR 11 is used only by records 359, 360 and 363 to 366.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 198,
            .BB = 99,
            .TW = 4.5,
            .TF = 7,
            .RR = 11,
            .MM = 1
        }
        RecIndex = 364
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 198,
            .BB = 99,
            .TW = 4.5,
            .TF = 7,
            .RR = 11,
            .MM = 8
        }
        RecIndex = 365
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 200,
            .BB = 100,
            .TW = 5.5,
            .TF = 8,
            .RR = 11,
            .MM = 1
        }
        RecIndex = 366
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 200,
            .BB = 100,
            .TW = 5.5,
            .TF = 8,
            .RR = 11,
            .MM = 8
        }
        ' Record 367 stands alone rather than in a pair and keeps MM 0, with the same RR 13 as
        ' record 13.
        RecIndex = 367
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 200,
            .BB = 200,
            .TW = 8,
            .TF = 12,
            .RR = 13,
            .MM = 0
        }
        RecIndex = 368
        ' RR 16 first appears on this pair. Apart from it, RR 16 occurs only on records 388 to
        ' 407.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 244,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 16,
            .MM = 1
        }
        RecIndex = 369
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 244,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 16,
            .MM = 8
        }
        RecIndex = 370
        ' Records 370 to 373 carry RR 12, a value used nowhere else in the table.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 248,
            .BB = 124,
            .TW = 5,
            .TF = 8,
            .RR = 12,
            .MM = 1
        }
        RecIndex = 371
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 248,
            .BB = 124,
            .TW = 5,
            .TF = 8,
            .RR = 12,
            .MM = 8
        }
        RecIndex = 372
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 250,
            .BB = 125,
            .TW = 6,
            .TF = 9,
            .RR = 12,
            .MM = 1
        }
        RecIndex = 373
        ' Worked numbers: HH minus twice TF is 250 − 18 = 232 and BB minus TW is 125 − 6 = 119,
        ' the same pair as records 370 and 371 (248 − 16 and 124 − 5).
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 250,
            .BB = 125,
            .TW = 6,
            .TF = 9,
            .RR = 12,
            .MM = 8
        }
        RecIndex = 374
        ' RR 18 here is five above the RR 13 of record 18. Elsewhere RR 18 appears only on records
        ' 147 to 356 and on the entries from 410 to 427.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 294,
            .BB = 200,
            .TW = 8,
            .TF = 12,
            .RR = 18,
            .MM = 1
        }
        RecIndex = 375
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 294,
            .BB = 200,
            .TW = 8,
            .TF = 12,
            .RR = 18,
            .MM = 8
        }
        RecIndex = 376
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 298,
            .BB = 149,
            .TW = 5.5,
            .TF = 8,
            .RR = 13,
            .MM = 1
        }
        RecIndex = 377
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 298,
            .BB = 149,
            .TW = 5.5,
            .TF = 8,
            .RR = 13,
            .MM = 8
        }
        RecIndex = 378
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 300,
            .BB = 150,
            .TW = 6.5,
            .TF = 9,
            .RR = 13,
            .MM = 1
        }
        RecIndex = 379
        ' The HH 300 pair holds the last RR 13 entries of this block. RR 13 does not occur again
        ' in the second block after record 379.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 300,
            .BB = 150,
            .TW = 6.5,
            .TF = 9,
            .RR = 13,
            .MM = 8
        }
        RecIndex = 380
        ' RR 20 on this pair is also used by every record from 432 to 467 and by no record in the
        ' first block.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 340,
            .BB = 250,
            .TW = 9,
            .TF = 14,
            .RR = 20,
            .MM = 1
        }
        RecIndex = 381
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 340,
            .BB = 250,
            .TW = 9,
            .TF = 14,
            .RR = 20,
            .MM = 8
        }
        RecIndex = 382
        ' Records 382 to 385 carry RR 14, used nowhere else in the table. Their sizes give HH
        ' minus twice TF 328 and BB minus TW 168, as records 23 and 24 do.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 346,
            .BB = 174,
            .TW = 6,
            .TF = 9,
            .RR = 14,
            .MM = 1
        }
        RecIndex = 383
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 346,
            .BB = 174,
            .TW = 6,
            .TF = 9,
            .RR = 14,
            .MM = 8
        }
        RecIndex = 384
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 350,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 14,
            .MM = 1
        }
        RecIndex = 385
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 350,
            .BB = 175,
            .TW = 7,
            .TF = 11,
            .RR = 14,
            .MM = 8
        }
        RecIndex = 386
        ' RR 22 here matches the first-block rows 34, 35, 36, 53 and 57. It is also the RR of
        ' every second-block record from 474 to 523 except the RR 28 pairs at 502, 503, 508 and
        ' 509.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 390,
            .BB = 300,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 1
        }
        RecIndex = 387
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 390,
            .BB = 300,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 8
        }
        ' Record 388 starts the first pair in which both entries carry MM 0 and hold the same
        ' values in every field, so no field set here tells the two apart. Sizes with HH 392, and
        ' most of the MM 0 pairs that follow, have no row in the first block.
        RecIndex = 388
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 392,
            .BB = 198,
            .TW = 6,
            .TF = 9,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 389
        ' Entry 389 is a field-for-field copy of entry 388. A count of matching rows for this size
        ' returns 2, not 1.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 392,
            .BB = 198,
            .TW = 6,
            .TF = 9,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 390
        ' Worked numbers: HH minus twice TF is 396 − 22 = 374 and BB minus TW is 199 − 7 = 192.
        ' Every record from 388 to 407 gives this same pair and carries RR 16, whether it belongs
        ' to an MM 0 pair or an MM 1 and 8 pair.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 396,
            .BB = 199,
            .TW = 7,
            .TF = 11,
            .RR = 16,
            .MM = 1
        }
        RecIndex = 391
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 396,
            .BB = 199,
            .TW = 7,
            .TF = 11,
            .RR = 16,
            .MM = 8
        }
        RecIndex = 392
        ' HH 398 sits between the HH 396 and HH 400 pairs and carries MM 0 in both entries. Its
        ' 398 − 24 = 374 and 199 − 7 = 192 match its neighbours.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 398,
            .BB = 199,
            .TW = 7,
            .TF = 12,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 393
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 398,
            .BB = 199,
            .TW = 7,
            .TF = 12,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 394
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 8,
            .TF = 13,
            .RR = 16,
            .MM = 1
        }
        RecIndex = 395
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 400,
            .BB = 200,
            .TW = 8,
            .TF = 13,
            .RR = 16,
            .MM = 8
        }
        ' Records 396 to 407 are MM 0 pairs with HH 402, 406, 412, 418, 424 and 430. TW grows from
        ' 8 to 14, TF steps 14, 16, 19, 22, 25, 28, and RR stays 16.
        RecIndex = 396
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 402,
            .BB = 200,
            .TW = 8,
            .TF = 14,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 397
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 402,
            .BB = 200,
            .TW = 8,
            .TF = 14,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 398
        ' From one pair to the next in this run HH rises by 6, except from 402 to 406 where it
        ' rises by 4. BB rises by 1 or 2 and TW rises by the same amount, so BB minus TW stays 192
        ' throughout.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 406,
            .BB = 201,
            .TW = 9,
            .TF = 16,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 399
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 406,
            .BB = 201,
            .TW = 9,
            .TF = 16,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 400
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 412,
            .BB = 202,
            .TW = 10,
            .TF = 19,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 401
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 412,
            .BB = 202,
            .TW = 10,
            .TF = 19,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 402
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 418,
            .BB = 203,
            .TW = 11,
            .TF = 22,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 403
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 418,
            .BB = 203,
            .TW = 11,
            .TF = 22,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 404
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 424,
            .BB = 205,
            .TW = 13,
            .TF = 25,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 405
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 424,
            .BB = 205,
            .TW = 13,
            .TF = 25,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 406
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 430,
            .BB = 206,
            .TW = 14,
            .TF = 28,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 407
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 430,
            .BB = 206,
            .TW = 14,
            .TF = 28,
            .RR = 16,
            .MM = 0
        }
        RecIndex = 408
        ' Worked numbers: HH minus twice TF is 440 − 36 = 404 and BB minus TW is 300 − 11 = 289.
        ' RR 24 on this pair appears nowhere else in the table.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 440,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 24,
            .MM = 1
        }
        RecIndex = 409
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 440,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 24,
            .MM = 8
        }
        ' Two HH 446 sizes sit side by side. BB 198 comes as an MM 0 pair here, and BB 199 follows
        ' as an MM 1 and 8 pair.
        RecIndex = 410
        ' Every record from 410 to 427 gives HH minus twice TF 422 and BB minus TW 191, for
        ' example 446 − 24 = 422 and 198 − 7 = 191 here, and every one carries RR 18.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 446,
            .BB = 198,
            .TW = 7,
            .TF = 12,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 411
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 446,
            .BB = 198,
            .TW = 7,
            .TF = 12,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 412
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 446,
            .BB = 199,
            .TW = 8,
            .TF = 12,
            .RR = 18,
            .MM = 1
        }
        RecIndex = 413
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 446,
            .BB = 199,
            .TW = 8,
            .TF = 12,
            .RR = 18,
            .MM = 8
        }
        RecIndex = 414
        ' This size has no first-block match. The first-block HH 450 rows all have BB 200 or 250.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 199,
            .TW = 8,
            .TF = 14,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 415
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 199,
            .TW = 8,
            .TF = 14,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 416
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 14,
            .RR = 18,
            .MM = 1
        }
        RecIndex = 417
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 450,
            .BB = 200,
            .TW = 9,
            .TF = 14,
            .RR = 18,
            .MM = 8
        }
        ' Records 418 to 427 are MM 0 pairs with HH 454 to 478 and RR 18. TW grows from 9 to 14 as
        ' TF steps 16, 19, 22, 25, 28.
        RecIndex = 418
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 454,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 419
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 454,
            .BB = 200,
            .TW = 9,
            .TF = 16,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 420
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 460,
            .BB = 201,
            .TW = 10,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 421
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 460,
            .BB = 201,
            .TW = 10,
            .TF = 19,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 422
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 466,
            .BB = 202,
            .TW = 11,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 423
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 466,
            .BB = 202,
            .TW = 11,
            .TF = 22,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 424
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 472,
            .BB = 204,
            .TW = 13,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 425
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 472,
            .BB = 204,
            .TW = 13,
            .TF = 25,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 426
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 478,
            .BB = 205,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 427
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 478,
            .BB = 205,
            .TW = 14,
            .TF = 28,
            .RR = 18,
            .MM = 0
        }
        RecIndex = 428
        ' Records 428 to 431 carry RR 26, used nowhere else in the table. Both sizes give 452 for
        ' HH minus twice TF and 289 for BB minus TW, as records 54 and 55 do.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 482,
            .BB = 300,
            .TW = 11,
            .TF = 15,
            .RR = 26,
            .MM = 1
        }
        RecIndex = 429
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 482,
            .BB = 300,
            .TW = 11,
            .TF = 15,
            .RR = 26,
            .MM = 8
        }
        RecIndex = 430
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 488,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 26,
            .MM = 1
        }
        RecIndex = 431
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 488,
            .BB = 300,
            .TW = 11,
            .TF = 18,
            .RR = 26,
            .MM = 8
        }
        ' Records 432 to 435 are MM 0 pairs with BB 198. The BB 199 pair after them carries MM 1
        ' and 8.
        RecIndex = 432
        ' Worked numbers: HH minus twice TF is 492 − 24 = 468 and BB minus TW is 198 − 8 = 190.
        ' Every record from 432 to 455 gives 468, and all but 444 and 445 give 190; those two have
        ' BB 248 and give 240.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 492,
            .BB = 198,
            .TW = 8,
            .TF = 12,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 433
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 492,
            .BB = 198,
            .TW = 8,
            .TF = 12,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 434
        ' HH 496 appears as two sizes in a row: BB 198 with TW 8 as an MM 0 pair, and BB 199 with
        ' TW 9 as an MM 1 and 8 pair. Only the BB 199 size is in the first block, at record 56.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 496,
            .BB = 198,
            .TW = 8,
            .TF = 14,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 435
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 496,
            .BB = 198,
            .TW = 8,
            .TF = 14,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 436
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 496,
            .BB = 199,
            .TW = 9,
            .TF = 14,
            .RR = 20,
            .MM = 1
        }
        RecIndex = 437
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 496,
            .BB = 199,
            .TW = 9,
            .TF = 14,
            .RR = 20,
            .MM = 8
        }
        RecIndex = 438
        ' HH 500 with BB 199 has no first-block row. The first-block HH 500 rows all have BB 200,
        ' 250 or 300.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 199,
            .TW = 9,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 439
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 199,
            .TW = 9,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 440
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 10,
            .TF = 16,
            .RR = 20,
            .MM = 1
        }
        RecIndex = 441
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 200,
            .TW = 10,
            .TF = 16,
            .RR = 20,
            .MM = 8
        }
        ' Within HH 500 this block lists BB 199, then 200, then 198 and 248. BB is therefore not
        ' ascending inside the second block; only HH never decreases from record 357 to the end.
        RecIndex = 442
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 198,
            .TW = 8,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 443
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 198,
            .TW = 8,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 444
        ' BB 248 is the widest BB among records 432 to 467. It is the only size there whose BB
        ' minus TW, 240, differs from 190, and it has no first-block match.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 248,
            .TW = 8,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 445
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 500,
            .BB = 248,
            .TW = 8,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        ' HH 506 appears twice: BB 200 as an MM 0 pair, then BB 201 with TW 11 as an MM 1 and 8
        ' pair. The first block has no row with HH 506.
        RecIndex = 446
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 506,
            .BB = 200,
            .TW = 10,
            .TF = 19,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 447
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 506,
            .BB = 200,
            .TW = 10,
            .TF = 19,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 448
        ' This is one of two MM 1 and 8 pairs whose HH, BB, TW and TF match no first-block row.
        ' The other is the HH 606 pair at records 482 and 483.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 506,
            .BB = 201,
            .TW = 11,
            .TF = 19,
            .RR = 20,
            .MM = 1
        }
        RecIndex = 449
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 506,
            .BB = 201,
            .TW = 11,
            .TF = 19,
            .RR = 20,
            .MM = 8
        }
        ' Records 450 to 455 are MM 0 pairs with HH 512, 518 and 524 and RR 20. TW 11, 13, 14
        ' pairs with TF 22, 25, 28.
        RecIndex = 450
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 512,
            .BB = 201,
            .TW = 11,
            .TF = 22,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 451
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 512,
            .BB = 201,
            .TW = 11,
            .TF = 22,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 452
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 518,
            .BB = 203,
            .TW = 13,
            .TF = 25,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 453
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 518,
            .BB = 203,
            .TW = 13,
            .TF = 25,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 454
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 524,
            .BB = 204,
            .TW = 14,
            .TF = 28,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 455
        ' Entry 455 is the last RR 20 entry before HH 546. The jump from HH 524 to HH 546 starts a
        ' run whose HH minus twice TF is 518 instead of 468.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 524,
            .BB = 204,
            .TW = 14,
            .TF = 28,
            .RR = 20,
            .MM = 0
        }
        ' Records 456 to 467 are MM 0 pairs with HH 546 to 574 and RR 20. TF steps 14, 16, 19, 22,
        ' 25, 28 while BB stays between 200 and 204.
        RecIndex = 456
        ' Worked numbers: HH minus twice TF is 546 − 28 = 518 and BB minus TW is 200 − 10 = 190.
        ' Every record from 456 to 467 gives the same pair. HH rises by 4 from 546 to 550 and by 6
        ' after that, as TF rises first by 2 and then by 3.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 546,
            .BB = 200,
            .TW = 10,
            .TF = 14,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 457
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 546,
            .BB = 200,
            .TW = 10,
            .TF = 14,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 458
        ' HH 550 with TW 10 matches no first-block row. The first-block HH 550 rows use TW 9, 12
        ' and 16.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 10,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 459
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 550,
            .BB = 200,
            .TW = 10,
            .TF = 16,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 460
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 556,
            .BB = 200,
            .TW = 10,
            .TF = 19,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 461
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 556,
            .BB = 200,
            .TW = 10,
            .TF = 19,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 462
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 562,
            .BB = 201,
            .TW = 11,
            .TF = 22,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 463
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 562,
            .BB = 201,
            .TW = 11,
            .TF = 22,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 464
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 568,
            .BB = 203,
            .TW = 13,
            .TF = 25,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 465
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 568,
            .BB = 203,
            .TW = 13,
            .TF = 25,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 466
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 574,
            .BB = 204,
            .TW = 14,
            .TF = 28,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 467
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 574,
            .BB = 204,
            .TW = 14,
            .TF = 28,
            .RR = 20,
            .MM = 0
        }
        RecIndex = 468
        ' Records 468 to 473 take RR 28 where their first-block matches, records 99 to 101, take
        ' RR 13. That difference of 15 is the largest between any copied size and its first-block
        ' row.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 582,
            .BB = 300,
            .TW = 12,
            .TF = 17,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 469
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 582,
            .BB = 300,
            .TW = 12,
            .TF = 17,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 470
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 588,
            .BB = 300,
            .TW = 12,
            .TF = 20,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 471
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 588,
            .BB = 300,
            .TW = 12,
            .TF = 20,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 472
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 594,
            .BB = 302,
            .TW = 14,
            .TF = 23,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 473
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 594,
            .BB = 302,
            .TW = 14,
            .TF = 23,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 474
        ' Worked numbers: HH minus twice TF is 596 − 30 = 566 and BB minus TW is 199 − 10 = 189.
        ' Records 474 to 489 all give this pair and all carry RR 22, whatever their MM.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 596,
            .BB = 199,
            .TW = 10,
            .TF = 15,
            .RR = 22,
            .MM = 1
        }
        RecIndex = 475
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 596,
            .BB = 199,
            .TW = 10,
            .TF = 15,
            .RR = 22,
            .MM = 8
        }
        ' An MM 0 pair at HH 598 sits between the HH 596 and HH 600 pairs that carry MM 1 and 8.
        ' The sequence is kept in HH order regardless of MM.
        RecIndex = 476
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 598,
            .BB = 199,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 477
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 598,
            .BB = 199,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 478
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 11,
            .TF = 17,
            .RR = 22,
            .MM = 1
        }
        RecIndex = 479
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 600,
            .BB = 200,
            .TW = 11,
            .TF = 17,
            .RR = 22,
            .MM = 8
        }
        RecIndex = 480
        ' HH 604 comes as an MM 0 pair with no first-block row. Its 604 − 38 = 566 and 200 − 11 =
        ' 189 fit the run that starts at record 474.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 604,
            .BB = 200,
            .TW = 11,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 481
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 604,
            .BB = 200,
            .TW = 11,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        ' HH 606, BB 201, TW 12 and TF 20 come as an MM 1 and 8 pair with no row of the same HH in
        ' the first block.
        RecIndex = 482
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 606,
            .BB = 201,
            .TW = 12,
            .TF = 20,
            .RR = 22,
            .MM = 1
        }
        RecIndex = 483
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 606,
            .BB = 201,
            .TW = 12,
            .TF = 20,
            .RR = 22,
            .MM = 8
        }
        ' Records 484 to 489 are MM 0 pairs with HH 610, 616 and 622 and RR 22. TF steps 22, 25,
        ' 28.
        RecIndex = 484
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 610,
            .BB = 201,
            .TW = 12,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 485
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 610,
            .BB = 201,
            .TW = 12,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 486
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 616,
            .BB = 202,
            .TW = 13,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 487
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 616,
            .BB = 202,
            .TW = 13,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 488
        ' HH 622 is the last size whose HH minus twice TF is 566. The next entry jumps to HH 644
        ' and a value of 612.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 622,
            .BB = 203,
            .TW = 14,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 489
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 622,
            .BB = 203,
            .TW = 14,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        ' Records 490 to 499 are MM 0 pairs with HH 644 to 668 and RR 22. TW grows from 10 to 14
        ' as TF steps 16, 19, 22, 25, 28.
        RecIndex = 490
        ' Worked numbers: HH minus twice TF is 644 − 32 = 612 and BB minus TW is 199 − 10 = 189.
        ' The five pairs from 490 to 499 all give this pair, with HH rising by 6 for each rise of
        ' 3 in TF.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 644,
            .BB = 199,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 491
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 644,
            .BB = 199,
            .TW = 10,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 492
        ' HH 650, BB 200 with TW 11 has no first-block match. The first-block HH 650, BB 200 rows
        ' use TW 9 and 12.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 11,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 493
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 650,
            .BB = 200,
            .TW = 11,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 494
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 656,
            .BB = 201,
            .TW = 12,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 495
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 656,
            .BB = 201,
            .TW = 12,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 496
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 662,
            .BB = 202,
            .TW = 13,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 497
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 662,
            .BB = 202,
            .TW = 13,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 498
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 668,
            .BB = 203,
            .TW = 14,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 499
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 668,
            .BB = 203,
            .TW = 14,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        ' HH 688 and 694 with BB 199 come as MM 0 pairs, with the HH 692, BB 300 pair between them
        ' carrying MM 1 and 8.
        RecIndex = 500
        ' Worked numbers: HH minus twice TF is 688 − 32 = 656 and BB minus TW is 199 − 12 = 187.
        ' Records 504 to 507 and 510 to 513 give the same pair; the HH 692 pair between them gives
        ' 652 and 287 instead.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 688,
            .BB = 199,
            .TW = 12,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 501
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 688,
            .BB = 199,
            .TW = 12,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 502
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 692,
            .BB = 300,
            .TW = 13,
            .TF = 20,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 503
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 692,
            .BB = 300,
            .TW = 13,
            .TF = 20,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 504
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 694,
            .BB = 199,
            .TW = 12,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 505
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 694,
            .BB = 199,
            .TW = 12,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 506
        ' HH 700, BB 200 with TW 13 has no first-block match. The first-block HH 700, BB 200 rows
        ' use TW 9 and 12.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 13,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 507
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 200,
            .TW = 13,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 508
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 13,
            .TF = 24,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 509
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 700,
            .BB = 300,
            .TW = 13,
            .TF = 24,
            .RR = 28,
            .MM = 8
        }
        ' Records 510 to 513 are MM 0 pairs with HH 706 and 712 and RR 22. TW 14 and 15 pairs with
        ' TF 25 and 28.
        RecIndex = 510
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 706,
            .BB = 201,
            .TW = 14,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 511
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 706,
            .BB = 201,
            .TW = 14,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 512
        ' TW 15 appears only on records 255, 512, 513, 522, 523, 528 and 529.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 712,
            .BB = 202,
            .TW = 15,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 513
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 712,
            .BB = 202,
            .TW = 15,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        ' Records 514 to 523 are MM 0 pairs with HH 732 to 756 and RR 22. TF steps 16, 19, 22, 25,
        ' 28 while BB stays between 198 and 201.
        RecIndex = 514
        ' Worked numbers: HH minus twice TF is 732 − 32 = 700 and BB minus TW is 198 − 12 = 186.
        ' Every record from 514 to 523 gives the same pair.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 732,
            .BB = 198,
            .TW = 12,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 515
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 732,
            .BB = 198,
            .TW = 12,
            .TF = 16,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 516
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 738,
            .BB = 198,
            .TW = 12,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 517
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 738,
            .BB = 198,
            .TW = 12,
            .TF = 19,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 518
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 744,
            .BB = 199,
            .TW = 13,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 519
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 744,
            .BB = 199,
            .TW = 13,
            .TF = 22,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 520
        ' This pair is the only HH 750 size with BB 200 in the table.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 200,
            .TW = 14,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 521
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 750,
            .BB = 200,
            .TW = 14,
            .TF = 25,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 522
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 756,
            .BB = 201,
            .TW = 15,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        RecIndex = 523
        ' Entry 523 is the last RR 22 entry in the table. Every entry after it carries RR 28.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 756,
            .BB = 201,
            .TW = 15,
            .TF = 28,
            .RR = 22,
            .MM = 0
        }
        ' From here to record 533 every pair has RR 28 and MM 1 and 8. Each matches a first-block
        ' row in HH, BB, TW and TF where RR is 18.
        RecIndex = 524
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 792,
            .BB = 300,
            .TW = 14,
            .TF = 22,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 525
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 792,
            .BB = 300,
            .TW = 14,
            .TF = 22,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 526
        ' HH 800, BB 300 and TW 14 give 800 − 52 = 748 and 300 − 14 = 286, the same pair as the HH
        ' 792 entries just above.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 26,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 527
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 800,
            .BB = 300,
            .TW = 14,
            .TF = 26,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 528
        ' Records 528 to 533 all give HH minus twice TF 844 and BB minus TW 284, for example 900 −
        ' 56 = 844 and 300 − 16 = 284 at records 530 and 531.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 890,
            .BB = 299,
            .TW = 15,
            .TF = 23,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 529
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 890,
            .BB = 299,
            .TW = 15,
            .TF = 23,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 530
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 531
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 900,
            .BB = 300,
            .TW = 16,
            .TF = 28,
            .RR = 28,
            .MM = 8
        }
        RecIndex = 532
        ' This is the last MM 1 and 8 pair and the last copy of a first-block size. The record
        ' that follows takes its slot from DefaultLimit rather than from the next literal.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 912,
            .BB = 302,
            .TW = 18,
            .TF = 34,
            .RR = 28,
            .MM = 1
        }
        RecIndex = 533
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 912,
            .BB = 302,
            .TW = 18,
            .TF = 34,
            .RR = 28,
            .MM = 8
        }
        ' This last slot comes from DefaultLimit, not a literal. That constant has to stay within
        ' the bound of 534 set by the ReDim, or this assignment throws IndexOutOfRangeException.
        ' If it names an index already written above, the record stored there is replaced. This
        ' record (HH 1000, BB 400, TW 22, RR 28, MM 0) has no row with the same HH, BB, TW and TF
        ' in the first block.
        RecIndex = DefaultLimit
        ' Worked numbers: HH minus twice TF is 1000 − 50 = 950 and BB minus TW is 400 − 22 = 378.
        ' TW 22 is higher than any other TW at HH 1000, where the first block stops at TW 19.
        ary(ArrayIndex).TblRolH(RecIndex) = New FileFormat.RolHxStructure With {
            .KEI = "H",
            .HH = 1000,
            .BB = 400,
            .TW = 22,
            .TF = 25,
            .RR = 28,
            .MM = 0
        }

        ' The caller receives the only reference to this array; the module keeps no copy of it.
        Return ary
    End Function

End Module
End Namespace
