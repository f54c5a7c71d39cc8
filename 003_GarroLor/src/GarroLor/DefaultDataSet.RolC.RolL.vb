' Builds built-in default lookup tables as arrays of FileFormat record types: plate rows, bolt
' material rows, pattern rows, two rolled-section catalogues wrapped in control records, and a
' table chosen by name. Each builder declares an array with a fixed upper bound. It fills rows
' through object initialisers starting at index 1 and returns the array, leaving slot 0
' unassigned. ResolveCgTable works differently: it assigns slot 0 itself and passes the array
' ByRef to a filler picked by the name. The functions shown read and write no module-level state,
' so each call returns new arrays and they can be called in any order.
Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Returns nine plate rows at indices 1–9 in ascending Designation order (16 up to 41). In
    ''' every row SNL, TL and TNL hold the same value and SL is larger; for example, Designation 25
    ''' has SL 59 and the other three 47.
    ''' </summary>
    Friend Function TkPlatexDefaults() As FileFormat.TkPlatexStructure()
        ' Upper bound 9 gives ten slots, but index 0 is never assigned. A tenth row needs this
        ' bound raised first, or its assignment throws IndexOutOfRangeException.
        Dim tbla(9) As FileFormat.TkPlatexStructure

        Dim i As Integer = 0

        ' i is set explicitly before each row, so a row's position is whatever value is written
        ' here. Reusing a value silently overwrites the earlier row.
        i = 1
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 16, .R1 = 43, .Width = 26, .C = 30, .Thickness = 7, .SL = 47, .SNL = 37, .TL = 37, .TNL = 37}
        i = 2
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 19, .R1 = 50, .Width = 32, .C = 36, .Thickness = 7, .SL = 47, .SNL = 37, .TL = 37, .TNL = 37}
        i = 3
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 22, .R1 = 55, .Width = 35, .C = 39, .Thickness = 8, .SL = 53, .SNL = 42, .TL = 42, .TNL = 42}
        i = 4
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 25, .R1 = 65, .Width = 41, .C = 46, .Thickness = 9, .SL = 59, .SNL = 47, .TL = 47, .TNL = 47}
        i = 5
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 29, .R1 = 75, .Width = 46, .C = 51, .Thickness = 10, .SL = 70, .SNL = 57, .TL = 57, .TNL = 57}
        i = 6
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 32, .R1 = 80, .Width = 50, .C = 54, .Thickness = 11, .SL = 76, .SNL = 62, .TL = 62, .TNL = 62}
        i = 7
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 35, .R1 = 90, .Width = 54, .C = 59, .Thickness = 13, .SL = 83, .SNL = 67, .TL = 67, .TNL = 67}
        i = 8
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 38, .R1 = 95, .Width = 58, .C = 63, .Thickness = 15, .SL = 90, .SNL = 72, .TL = 72, .TNL = 72}
        i = 9
        tbla(i) = New FileFormat.TkPlatexStructure With {.Designation = 41, .R1 = 100, .Width = 63, .C = 69, .Thickness = 16, .SL = 96, .SNL = 77, .TL = 77, .TNL = 77}

        Return tbla
    End Function

    ''' <summary>
    ''' Returns six bolt material rows at indices 1–6 in F/S pairs (F8T/S8T, F10T/S10T, F14T/S14T).
    ''' The numeric fields are identical within each pair, so either name of a pair yields the same
    ''' strengths.
    ''' </summary>
    Friend Function KoboltsTxDefaults() As FileFormat.KOBOLTSTxStructure()
        ' Upper bound 6 matches the six rows at 1–6 exactly. Adding a material needs this bound
        ' raised, or the assignment fails at run time.
        Dim tbla(6) As FileFormat.KOBOLTSTxStructure
        Dim i As Integer = 0

        i = 1
        ' Across the rows, SafetyFactor is 100 times the number in the material name (8T gives
        ' 800, 10T gives 1000, 14T gives 1400), and YieldStrength stays below it (640, 900, 1260).
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "F8T", .TensileStrength = 250, .ShearStrength = 120, .SafetyFactor = 800, .YieldStrength = 640}
        i = 2
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "S8T", .TensileStrength = 250, .ShearStrength = 120, .SafetyFactor = 800, .YieldStrength = 640}
        i = 3
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "F10T", .TensileStrength = 310, .ShearStrength = 150, .SafetyFactor = 1000, .YieldStrength = 900}
        i = 4
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "S10T", .TensileStrength = 310, .ShearStrength = 150, .SafetyFactor = 1000, .YieldStrength = 900}
        i = 5
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "F14T", .TensileStrength = 460, .ShearStrength = 230, .SafetyFactor = 1400, .YieldStrength = 1260}
        i = 6
        tbla(i) = New FileFormat.KOBOLTSTxStructure With {.BoltMaterialName = "S14T", .TensileStrength = 460, .ShearStrength = 230, .SafetyFactor = 1400, .YieldStrength = 1260}

        Return tbla
    End Function
    ''' <summary>
    ''' Returns eight rows at indices 1–8, each told apart by its Pat string. Only rows 1 and 2 have
    ''' TOSI 1, a nonzero SFE and TPTp 1; rows 3–8 set all three to 0. Every row has Ghou 0, SJIN 0
    ''' and SFTp 1.
    ''' </summary>
    Friend Function SccSigpDefaults() As FileFormat.SCCSIGPxStructure()
        ' Upper bound 8 means slots 1–8 are filled and slot 0 is left unassigned.
        Dim tbla(8) As FileFormat.SCCSIGPxStructure
        '角用断面性能

        Dim i As Integer = 0
        '隅用
        i = 1
        ' The first two rows differ only in Pat and SFE: 45 here and 20 in the next row.
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "□", .TOSI = 1, .Ghou = 0, .SJIN = 0, .SFE = 45, .SFTp = 1, .TPTp = 1}
        i = 2
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "○", .TOSI = 1, .Ghou = 0, .SJIN = 0, .SFE = 20, .SFTp = 1, .TPTp = 1}
        '平用
        i = 3
        ' Rows 3–8 are identical apart from Pat, so a new row of this group can copy one of them
        ' and change only the name, after raising the array bound.
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "H", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        i = 4
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "C", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        i = 5
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "T", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        i = 6
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "L", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        i = 7
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "LX", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        i = 8
        tbla(i) = New FileFormat.SCCSIGPxStructure With {.Pat = "LY", .TOSI = 0, .Ghou = 0, .SJIN = 0, .SFE = 0, .SFTp = 1, .TPTp = 0}

        Return tbla
    End Function

    ''' <summary>
    ''' Wraps one catalogue in a control record. The returned array has upper bound 1, slot 1 holds
    ''' the record and slot 0 is left unassigned. The record's UseFlag is the string "1", not a
    ''' number, and its TblRolC holds 16 rows.
    ''' </summary>
    Public Function SetDefaultRolC() As FileFormat.RolCCtrlxStructure()
        Dim tblret(1) As FileFormat.RolCCtrlxStructure

        Dim i As Integer = 1
        tblret(i) = New FileFormat.RolCCtrlxStructure With {.UseFlag = "1"}
        ' This ReDim must follow the assignment above, because the With initialiser does not set
        ' TblRolC. Doing it before the New would let the new record discard the array. Rows then
        ' go at 1–16 and index 0 stays unassigned.
        ReDim tblret(i).TblRolC(16)

        Dim j As Integer = 1
        ' Rows ascend by AA, then BB, then T1, then T2; for example, rows 11–13 all have AA 300
        ' and BB 90 with T1 9, 10 and 12. In all 16 rows R2 is exactly half of R1, as in 8 and 4
        ' here or 15 and 7.5 in row 5.
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 75, .BB = 40, .T1 = 5, .T2 = 7, .R1 = 8, .R2 = 4}
        j = 2
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 100, .BB = 50, .T1 = 5, .T2 = 7.5, .R1 = 8, .R2 = 4}
        j = 3
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 125, .BB = 65, .T1 = 6, .T2 = 8, .R1 = 8, .R2 = 4}
        j = 4
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 150, .BB = 75, .T1 = 6.5, .T2 = 10, .R1 = 10, .R2 = 5}
        j = 5
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 150, .BB = 75, .T1 = 9, .T2 = 12.5, .R1 = 15, .R2 = 7.5}
        j = 6
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 180, .BB = 75, .T1 = 7, .T2 = 10.5, .R1 = 11, .R2 = 5.5}
        j = 7
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 200, .BB = 80, .T1 = 7.5, .T2 = 11, .R1 = 12, .R2 = 6}
        j = 8
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 200, .BB = 90, .T1 = 8, .T2 = 13.5, .R1 = 14, .R2 = 7}
        j = 9
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 250, .BB = 90, .T1 = 9, .T2 = 13, .R1 = 14, .R2 = 7}
        j = 10
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 250, .BB = 90, .T1 = 11, .T2 = 14.5, .R1 = 17, .R2 = 8.5}
        j = 11
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 300, .BB = 90, .T1 = 9, .T2 = 13, .R1 = 14, .R2 = 7}
        j = 12
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 300, .BB = 90, .T1 = 10, .T2 = 15.5, .R1 = 19, .R2 = 9.5}
        j = 13
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 300, .BB = 90, .T1 = 12, .T2 = 16, .R1 = 19, .R2 = 9.5}
        j = 14
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 380, .BB = 100, .T1 = 10.5, .T2 = 16, .R1 = 18, .R2 = 9}
        j = 15
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 380, .BB = 100, .T1 = 13, .T2 = 16.5, .R1 = 18, .R2 = 9}
        j = 16
        tblret(i).TblRolC(j) = New FileFormat.RolCxStructure With {.AA = 380, .BB = 100, .T1 = 13, .T2 = 20, .R1 = 24, .R2 = 12}

        Return tblret
    End Function

    ''' <summary>
    ''' Builds the second catalogue the same way as SetDefaultRolC. The array has upper bound 1, and
    ''' slot 1 holds a record with UseFlag "1" whose TblRolL is sized to upper bound 60 and filled
    ''' at indices 1–60.
    ''' </summary>
    Public Function SetDefaultRolL() As FileFormat.RolLCtrlxStructure()
        Dim tblret(1) As FileFormat.RolLCtrlxStructure

        Dim i As Integer = 1
        tblret(i) = New FileFormat.RolLCtrlxStructure With {.UseFlag = "1"}
        ' As with TblRolC, this ReDim comes after the record is stored, since the initialiser sets
        ' only UseFlag. Adding a row means raising 60 here.
        ReDim tblret(i).TblRolL(60)

        Dim j As Integer = 1
        ' In rows 1–40 AA equals BB, and rows ascend by AA, then Thickness; for example, AA 75
        ' appears with Thickness 6, 9 and 12 at rows 16–18.
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 25, .BB = 25, .Thickness = 3, .R1 = 4, .R2 = 2}
        j = 2
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 30, .BB = 30, .Thickness = 3, .R1 = 4, .R2 = 2}
        j = 3
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 40, .BB = 40, .Thickness = 3, .R1 = 4.5, .R2 = 2}
        j = 4
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 40, .BB = 40, .Thickness = 5, .R1 = 4.5, .R2 = 3}
        j = 5
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 45, .BB = 45, .Thickness = 4, .R1 = 6.5, .R2 = 3}
        j = 6
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 45, .BB = 45, .Thickness = 5, .R1 = 6.5, .R2 = 3}
        j = 7
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 50, .BB = 50, .Thickness = 4, .R1 = 6.5, .R2 = 3}
        j = 8
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 50, .BB = 50, .Thickness = 5, .R1 = 6.5, .R2 = 3}
        j = 9
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 50, .BB = 50, .Thickness = 6, .R1 = 6.5, .R2 = 4.5}
        j = 10
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 60, .BB = 60, .Thickness = 4, .R1 = 6.5, .R2 = 3}
        j = 11
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 60, .BB = 60, .Thickness = 5, .R1 = 6.5, .R2 = 3}
        j = 12
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 65, .BB = 65, .Thickness = 5, .R1 = 8.5, .R2 = 3}
        j = 13
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 65, .BB = 65, .Thickness = 6, .R1 = 8.5, .R2 = 4}
        j = 14
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 65, .BB = 65, .Thickness = 8, .R1 = 8.5, .R2 = 6}
        j = 15
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 70, .BB = 70, .Thickness = 6, .R1 = 8.5, .R2 = 4}
        j = 16
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 75, .BB = 75, .Thickness = 6, .R1 = 8.5, .R2 = 4}
        j = 17
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 75, .BB = 75, .Thickness = 9, .R1 = 8.5, .R2 = 6}
        j = 18
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 75, .BB = 75, .Thickness = 12, .R1 = 8.5, .R2 = 6}
        j = 19
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 80, .BB = 80, .Thickness = 6, .R1 = 8.5, .R2 = 4}
        j = 20
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 90, .BB = 90, .Thickness = 6, .R1 = 10, .R2 = 5}
        j = 21
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 90, .BB = 90, .Thickness = 7, .R1 = 10, .R2 = 5}
        j = 22
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 90, .BB = 90, .Thickness = 10, .R1 = 10, .R2 = 7}
        j = 23
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 90, .BB = 90, .Thickness = 13, .R1 = 10, .R2 = 7}
        j = 24
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 100, .BB = 100, .Thickness = 7, .R1 = 10, .R2 = 5}
        j = 25
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 100, .BB = 100, .Thickness = 10, .R1 = 10, .R2 = 7}
        j = 26
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 100, .BB = 100, .Thickness = 13, .R1 = 10, .R2 = 7}
        j = 27
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 120, .BB = 120, .Thickness = 8, .R1 = 12, .R2 = 5}
        j = 28
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 130, .BB = 130, .Thickness = 9, .R1 = 12, .R2 = 6}
        j = 29
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 130, .BB = 130, .Thickness = 12, .R1 = 12, .R2 = 8.5}
        j = 30
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 130, .BB = 130, .Thickness = 15, .R1 = 12, .R2 = 8.5}
        j = 31
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 150, .Thickness = 12, .R1 = 14, .R2 = 7}
        j = 32
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 150, .Thickness = 15, .R1 = 14, .R2 = 10}
        j = 33
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 150, .Thickness = 19, .R1 = 14, .R2 = 10}
        j = 34
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 175, .BB = 175, .Thickness = 12, .R1 = 15, .R2 = 11}
        j = 35
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 175, .BB = 175, .Thickness = 15, .R1 = 15, .R2 = 11}
        j = 36
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 200, .BB = 200, .Thickness = 15, .R1 = 17, .R2 = 12}
        j = 37
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 200, .BB = 200, .Thickness = 20, .R1 = 17, .R2 = 12}
        j = 38
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 200, .BB = 200, .Thickness = 25, .R1 = 17, .R2 = 12}
        j = 39
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 250, .BB = 250, .Thickness = 25, .R1 = 24, .R2 = 12}
        j = 40
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 250, .BB = 250, .Thickness = 35, .R1 = 24, .R2 = 18}
        j = 41
        ' From row 41 on, AA is larger than BB, and rows again ascend by AA, then BB, then
        ' Thickness, ending with 400 by 100 at row 60. Code that assumes one ascending order over
        ' all 60 rows would see AA drop from 250 at row 40 to 90 here.
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 90, .BB = 75, .Thickness = 9, .R1 = 8.5, .R2 = 6}
        j = 42
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 100, .BB = 75, .Thickness = 7, .R1 = 10, .R2 = 5}
        j = 43
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 100, .BB = 75, .Thickness = 10, .R1 = 10, .R2 = 7}
        j = 44
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 125, .BB = 75, .Thickness = 7, .R1 = 10, .R2 = 5}
        j = 45
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 125, .BB = 75, .Thickness = 10, .R1 = 10, .R2 = 7}
        j = 46
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 125, .BB = 75, .Thickness = 13, .R1 = 10, .R2 = 7}
        j = 47
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 125, .BB = 90, .Thickness = 10, .R1 = 10, .R2 = 7}
        j = 48
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 125, .BB = 90, .Thickness = 13, .R1 = 10, .R2 = 7}
        j = 49
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 90, .Thickness = 9, .R1 = 12, .R2 = 6}
        j = 50
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 90, .Thickness = 12, .R1 = 12, .R2 = 8.5}
        j = 51
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 100, .Thickness = 9, .R1 = 12, .R2 = 6}
        j = 52
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 100, .Thickness = 12, .R1 = 12, .R2 = 8.5}
        j = 53
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 150, .BB = 100, .Thickness = 15, .R1 = 12, .R2 = 8.5}
        j = 54
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 200, .BB = 90, .Thickness = 9, .R1 = 14, .R2 = 7}
        j = 55
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 250, .BB = 90, .Thickness = 10, .R1 = 17, .R2 = 8.5}
        j = 56
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 250, .BB = 90, .Thickness = 12, .R1 = 17, .R2 = 8.5}
        j = 57
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 300, .BB = 90, .Thickness = 11, .R1 = 19, .R2 = 9.5}
        j = 58
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 300, .BB = 90, .Thickness = 13, .R1 = 19, .R2 = 9.5}
        j = 59
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 350, .BB = 100, .Thickness = 12, .R1 = 22, .R2 = 11}
        j = 60
        tblret(i).TblRolL(j) = New FileFormat.RolLxStructure With {.AA = 400, .BB = 100, .Thickness = 13, .R1 = 24, .R2 = 12}

        Return tblret
    End Function
    ''' <summary>
    ''' Maps a table name, accepted with or without the "Tbl" prefix, to one of six fillers and
    ''' returns the array they leave. A name that matches no Case returns the single default record
    ''' created before the Select.
    ''' </summary>
    Friend Function ResolveCgTable(ByVal TblName As String) As FileFormat.CG400490520xStructure()
        ' Upper bound 0 makes a one-element array. Unlike the other builders, this one fills slot
        ' 0 instead of starting rows at index 1.
        Dim tblret(0) As FileFormat.CG400490520xStructure

        ' Slot 0 is assigned before dispatch, so even an unknown name or an empty filler yields a
        ' one-element array with a default record rather than an unset slot.
        tblret(0) = New FileFormat.CG400490520xStructure()
        Select Case TblName
            Case "TblC400", "C400"
                ' tblret is passed ByRef, so a filler may ReDim or replace the array and this
                ' function returns whatever the filler leaves in the variable; with ByVal a
                ' replaced array would be lost here.
                FillC400(tblret)
            Case "TblC490", "C490"
                FillC490(tblret)
            Case "TblC520", "C520"
                FillC520(tblret)
            Case "TblG400", "G400"
                FillG400(tblret)
            Case "TblG490", "G490"
                FillG490(tblret)
            Case "TblG520", "G520"
                FillG520(tblret)
        End Select
        ' The result's length depends only on the filler. With the empty FillC400 and FillC490
        ' shown, it stays the one-slot array built above.
        Return tblret
    End Function

    ''' <summary>
    ''' The C400 and C490 section catalogues. Like C520 (FillC520) and G520
    ''' (FillG520), no rows of them are in this source, so l stays as passed: the
    ''' one-slot array with no catalogue row.
    ''' </summary>
    Private Sub FillC400(ByRef l() As FileFormat.CG400490520xStructure)
    End Sub

    Private Sub FillC490(ByRef l() As FileFormat.CG400490520xStructure)
    End Sub

End Module
End Namespace
