' Builds the default table of deformed reinforcing bar constants as an array of
' FileFormat.BarLAxStructure rows. Each row pairs a band of Fc values (Fc1 to Fc2) with one La
' value and up to five bar material names. The single function fills rows one to twenty-one in a
' fixed order, grouped by Fc band from lowest to highest and, within each band, by material grade
' from SD295 upward. It then returns the whole array to its caller.
Option Strict Off
Option Explicit On
Namespace GarroLor
Partial Public Module DefaultDataSet
#Region "Default BarLAxStructure"
    ''' <summary>
    ''' Returns a 22-slot array whose slot 0 is never assigned, so only reads by row number 1 to 21
    ''' reach filled rows; within each row only BarMate slots 1 to 5 are written.
    ''' </summary>
    Friend Function BuildRebarTable() As FileFormat.BarLAxStructure()
        '異形鉄筋定数
        Dim PResult(21) As FileFormat.BarLAxStructure
        Dim loopidx As Integer = BaseIndex
        ' Band 0 to 18 holds only two rows, the SD295 family and SD345, and both carry La 20.
        PResult(1) = New FileFormat.BarLAxStructure With {
            .Fc1 = 0,
            .Fc2 = 18,
            .La = 20
        }
        ' The three SD295 variants share one row, so every band lists this trio together in slots
        ' 1 to 3 with a single La.
        PResult(1).BarMate(1) = "SD295"
        PResult(1).BarMate(2) = "SD295A"
        PResult(1).BarMate(3) = "SD295B"
        ' Unused material slots get empty strings rather than staying unset, and every row follows
        ' the same pattern for slots it does not need.
        PResult(1).BarMate(4) = ""
        PResult(1).BarMate(5) = ""
        loopidx = 2
        PResult(2) = New FileFormat.BarLAxStructure With {
            .Fc1 = 0,
            .Fc2 = 18,
            .La = 20
        }
        PResult(2).BarMate(1) = "SD345"
        PResult(2).BarMate(2) = ""
        PResult(2).BarMate(3) = ""
        PResult(2).BarMate(4) = ""
        PResult(2).BarMate(5) = ""
        loopidx = 3
        ' Band 19 to 21 has three rows and no SD490 row; here La is 15 for the SD295 family and 20
        ' for SD345 and SD390.
        PResult(3) = New FileFormat.BarLAxStructure With {
            .Fc1 = 19,
            .Fc2 = 21,
            .La = 15
        }
        PResult(3).BarMate(1) = "SD295"
        PResult(3).BarMate(2) = "SD295A"
        PResult(3).BarMate(3) = "SD295B"
        PResult(3).BarMate(4) = ""
        PResult(3).BarMate(5) = ""
        loopidx = 4
        PResult(4) = New FileFormat.BarLAxStructure With {
            .Fc1 = 19,
            .Fc2 = 21,
            .La = 20
        }
        PResult(4).BarMate(1) = "SD345"
        PResult(4).BarMate(2) = ""
        PResult(4).BarMate(3) = ""
        PResult(4).BarMate(4) = ""
        PResult(4).BarMate(5) = ""
        loopidx = 5
        ' SD390 first appears in band 19 to 21, so it has no row in the 0 to 18 band.
        PResult(5) = New FileFormat.BarLAxStructure With {
            .Fc1 = 19,
            .Fc2 = 21,
            .La = 20
        }
        PResult(5).BarMate(1) = "SD390"
        PResult(5).BarMate(2) = ""
        PResult(5).BarMate(3) = ""
        PResult(5).BarMate(4) = ""
        PResult(5).BarMate(5) = ""
        loopidx = 6
        ' From band 24 to 27 onward, each band has four rows, with SD490 added as its last row.
        PResult(6) = New FileFormat.BarLAxStructure With {
            .Fc1 = 24,
            .Fc2 = 27,
            .La = 15
        }
        PResult(6).BarMate(1) = "SD295"
        PResult(6).BarMate(2) = "SD295A"
        PResult(6).BarMate(3) = "SD295B"
        PResult(6).BarMate(4) = ""
        PResult(6).BarMate(5) = ""
        loopidx = 7
        PResult(7) = New FileFormat.BarLAxStructure With {
            .Fc1 = 24,
            .Fc2 = 27,
            .La = 20
        }
        PResult(7).BarMate(1) = "SD345"
        PResult(7).BarMate(2) = ""
        PResult(7).BarMate(3) = ""
        PResult(7).BarMate(4) = ""
        PResult(7).BarMate(5) = ""
        loopidx = 8
        PResult(8) = New FileFormat.BarLAxStructure With {
            .Fc1 = 24,
            .Fc2 = 27,
            .La = 20
        }
        PResult(8).BarMate(1) = "SD390"
        PResult(8).BarMate(2) = ""
        PResult(8).BarMate(3) = ""
        PResult(8).BarMate(4) = ""
        PResult(8).BarMate(5) = ""
        loopidx = 9
        ' SD490 in band 24 to 27 carries La 25, the largest value in the table.
        PResult(9) = New FileFormat.BarLAxStructure With {
            .Fc1 = 24,
            .Fc2 = 27,
            .La = 25
        }
        PResult(9).BarMate(1) = "SD490"
        PResult(9).BarMate(2) = ""
        PResult(9).BarMate(3) = ""
        PResult(9).BarMate(4) = ""
        PResult(9).BarMate(5) = ""
        loopidx = 10
        ' In band 30 to 36, SD345 drops to La 15 while SD390 stays 20 and SD490 stays 25. For
        ' example, Fc 33 with SD390 falls in row 12, giving La 20.
        PResult(10) = New FileFormat.BarLAxStructure With {
            .Fc1 = 30,
            .Fc2 = 36,
            .La = 15
        }
        PResult(10).BarMate(1) = "SD295"
        PResult(10).BarMate(2) = "SD295A"
        PResult(10).BarMate(3) = "SD295B"
        PResult(10).BarMate(4) = ""
        PResult(10).BarMate(5) = ""
        loopidx = 11
        PResult(11) = New FileFormat.BarLAxStructure With {
            .Fc1 = 30,
            .Fc2 = 36,
            .La = 15
        }
        PResult(11).BarMate(1) = "SD345"
        PResult(11).BarMate(2) = ""
        PResult(11).BarMate(3) = ""
        PResult(11).BarMate(4) = ""
        PResult(11).BarMate(5) = ""
        loopidx = 12
        PResult(12) = New FileFormat.BarLAxStructure With {
            .Fc1 = 30,
            .Fc2 = 36,
            .La = 20
        }
        PResult(12).BarMate(1) = "SD390"
        PResult(12).BarMate(2) = ""
        PResult(12).BarMate(3) = ""
        PResult(12).BarMate(4) = ""
        PResult(12).BarMate(5) = ""
        loopidx = 13
        PResult(13) = New FileFormat.BarLAxStructure With {
            .Fc1 = 30,
            .Fc2 = 36,
            .La = 25
        }
        PResult(13).BarMate(1) = "SD490"
        PResult(13).BarMate(2) = ""
        PResult(13).BarMate(3) = ""
        PResult(13).BarMate(4) = ""
        PResult(13).BarMate(5) = ""
        loopidx = 14
        ' In band 39 to 45, SD390 also drops to 15 and SD490 drops to 20, so only SD490 differs
        ' from the other grades.
        PResult(14) = New FileFormat.BarLAxStructure With {
            .Fc1 = 39,
            .Fc2 = 45,
            .La = 15
        }
        PResult(14).BarMate(1) = "SD295"
        PResult(14).BarMate(2) = "SD295A"
        PResult(14).BarMate(3) = "SD295B"
        PResult(14).BarMate(4) = ""
        PResult(14).BarMate(5) = ""
        loopidx = 15
        PResult(15) = New FileFormat.BarLAxStructure With {
            .Fc1 = 39,
            .Fc2 = 45,
            .La = 15
        }
        PResult(15).BarMate(1) = "SD345"
        PResult(15).BarMate(2) = ""
        PResult(15).BarMate(3) = ""
        PResult(15).BarMate(4) = ""
        PResult(15).BarMate(5) = ""
        loopidx = 16
        PResult(16) = New FileFormat.BarLAxStructure With {
            .Fc1 = 39,
            .Fc2 = 45,
            .La = 15
        }
        PResult(16).BarMate(1) = "SD390"
        PResult(16).BarMate(2) = ""
        PResult(16).BarMate(3) = ""
        PResult(16).BarMate(4) = ""
        PResult(16).BarMate(5) = ""
        loopidx = 17
        PResult(17) = New FileFormat.BarLAxStructure With {
            .Fc1 = 39,
            .Fc2 = 45,
            .La = 20
        }
        PResult(17).BarMate(1) = "SD490"
        PResult(17).BarMate(2) = ""
        PResult(17).BarMate(3) = ""
        PResult(17).BarMate(4) = ""
        PResult(17).BarMate(5) = ""
        loopidx = 18
        ' The last band, 48 to 60, repeats the La values of band 39 to 45: 15 for the first three
        ' rows and 20 for SD490.
        PResult(18) = New FileFormat.BarLAxStructure With {
            .Fc1 = 48,
            .Fc2 = 60,
            .La = 15
        }
        PResult(18).BarMate(1) = "SD295"
        PResult(18).BarMate(2) = "SD295A"
        PResult(18).BarMate(3) = "SD295B"
        PResult(18).BarMate(4) = ""
        PResult(18).BarMate(5) = ""
        loopidx = 19
        PResult(19) = New FileFormat.BarLAxStructure With {
            .Fc1 = 48,
            .Fc2 = 60,
            .La = 15
        }
        PResult(19).BarMate(1) = "SD345"
        PResult(19).BarMate(2) = ""
        PResult(19).BarMate(3) = ""
        PResult(19).BarMate(4) = ""
        PResult(19).BarMate(5) = ""
        loopidx = 20
        PResult(20) = New FileFormat.BarLAxStructure With {
            .Fc1 = 48,
            .Fc2 = 60,
            .La = 15
        }
        PResult(20).BarMate(1) = "SD390"
        PResult(20).BarMate(2) = ""
        PResult(20).BarMate(3) = ""
        PResult(20).BarMate(4) = ""
        PResult(20).BarMate(5) = ""
        loopidx = 21
        PResult(21) = New FileFormat.BarLAxStructure With {
            .Fc1 = 48,
            .Fc2 = 60,
            .La = 20
        }
        PResult(21).BarMate(1) = "SD490"
        PResult(21).BarMate(2) = ""
        PResult(21).BarMate(3) = ""
        PResult(21).BarMate(4) = ""
        PResult(21).BarMate(5) = ""
        ' The returned array still has slot 0 at its default value, next to the twenty-one filled
        ' rows.
        Return PResult
    End Function
#End Region

End Module
End Namespace
