' Builds the default symbol tables that mark each rebar diameter. There are four tables, and each
' one holds, for every diameter name from BasicTool.GetRebarDiameters, a small glyph made of line
' segments and circles centred on the origin, plus a size and a CornerRemove flag. One function
' fills the tables in turn with four loops of the same shape: choose the glyph size from the
' diameter name, construct the entry, then fill its Line and Circle arrays in a Select Case on the
' name. The locals siz, len, divNo and D are shared by all four loops, but every case sets what it
' reads before using it, so no value carries over from one diameter or table to the next. Tables
' and all inner arrays are used from index 1, and index 0 is never filled.
Imports System.Math

Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Returns a five-slot array whose slots 1 to 4 hold the tables, while slot 0 keeps the array's
    ''' default element, so callers must index tables from 1. Each glyph is described in the same
    ''' unit as siz, centred at (0,0): lines run between corners of a siz × siz box and circles are
    ''' given by radius.
    ''' </summary>
    Function SetDefaultEstTmark() As FileFormat.EstTmarkCtrlxStructure()

        Dim li As Integer
        ' The diameter list is read once and shared by all four tables, so the Diameter array of
        ' every table lines up index by index with c. Every loop below starts at 1, so element
        ' c(0) is never turned into an entry.
        Dim c() As String = BasicTool.GetRebarDiameters(True).ToArray

        '積算記号
        Dim sq2 = Math.Sqrt(2)

        Dim D As String
        ' Upper bound 4 gives slots 0 to 4, and only slots 1 to 4 are assigned below.
        Dim EstPattern As FileFormat.EstTmarkCtrlxStructure() = New FileFormat.EstTmarkCtrlxStructure(4) {}
        Dim siz As Double

        ' li is used both as the slot index and as the number passed to each constructor, so table
        ' n always sits at slot n. Only table 1 passes the extra "1" argument.
        li = 1
        EstPattern(li) = New FileFormat.EstTmarkCtrlxStructure(li, "営繕協会テーブル", "1")
        li = 2
        EstPattern(li) = New FileFormat.EstTmarkCtrlxStructure(li, "学会用テーブル")
        li = 3
        EstPattern(li) = New FileFormat.EstTmarkCtrlxStructure(li, "公団用テーブル")
        li = 4
        '東京都用に変更2018.5.31
        EstPattern(li) = New FileFormat.EstTmarkCtrlxStructure(li, "東京都財務局用テーブル")


        ' len is the radius step for the concentric-ring fills and divNo is the number of rings.
        ' Every case that uses them assigns both first, so a value left over from an earlier
        ' diameter is never read.
        Dim len As Double
        Dim divNo As Integer
        li = 1
        ' Sized to c.Count - 1 so that Diameter(i) pairs with c(i); Diameter(0) is left unset,
        ' matching the skipped c(0).
        ReDim EstPattern(li).Diameter(c.Count - 1)
        For i = 1 To c.Length - 1
            D = c(i)
            ' Table 1 draws D10 at half size (0.6) and every other diameter at 1.2.
            If D = "D10" Then
                siz = 0.6
            Else
                siz = 1.2
            End If
            ' The entry is built before the Select Case, so a diameter name with no matching case
            ' still gets an entry carrying its size and only what the constructor puts in it.
            EstPattern(li).Diameter(i) = New FileFormat.EstTmarkxStructure(c(i), siz)

            Select Case D
                Case "D10"
                    ' Eight concentric circles shrinking in equal steps stand in for a filled dot.
                    ' With siz 0.6, len = 0.3 / 8 = 0.0375, and the radii run 0.3, 0.2625, … down
                    ' to 0.3 − 7 × 0.0375 = 0.0375, so the innermost ring is exactly one step
                    ' wide.
                    divNo = 8
                    ' ReDim Line(0) leaves only the unused slot 0, so the glyph has no segments.
                    ' Circle(divNo) gives slots 1 to divNo, which the loop fills exactly.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 0 'してもしなくても同じ

                Case "D13"
                    ' Two segments from corner to corner of the siz × siz box form an X. With siz
                    ' 1.2 they run from (−0.6, −0.6) to (0.6, 0.6) and from (−0.6, 0.6) to (0.6,
                    ' −0.6). Circle(0) means no circles.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(0)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D16"
                    ' One diagonal, a slash, plus an open circle of radius siz/2 = 0.6. The
                    ' slash's ends reach the box corners, so they stick out past the circle.
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D19"
                    ' The same filled-dot pattern as D10, but at siz 1.2: len = 0.6 / 8 = 0.075
                    ' and the radii run from 0.6 down to 0.075. This gives a solid disc twice
                    ' D10's width, and it sets CornerRemove 1.
                    divNo = 8
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D22"
                    ' A single open circle of radius 0.6 with no segments.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D25"
                    ' A small filled dot inside an open circle. siz1 = 1.2 / 4 = 0.3, divNo 6 and
                    ' len = 0.15 / 6 = 0.025, so the rings run from 0.15 down to 0.025. Circle is
                    ' sized divNo + 1 so that the 0.6 outline can take the last slot, 7.
                    Dim siz1 = siz / 4
                    divNo = 6
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)
                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D29"
                    ' An X over an open circle of radius 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)
                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D32"
                    ' Two concentric open circles, with radii siz1/2 = 0.3 and siz/2 = 0.6.
                    Dim siz1 = siz / 2
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D35"
                    ' An X with a smaller open circle: siz1 = 1.2 / 1.5 = 0.8, so the circle's
                    ' radius is 0.4. Unlike the other diameters from D16 up in this table, this
                    ' glyph sets CornerRemove 0.
                    Dim siz1 = siz / 1.5

                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D38"
                    ' An X over a filled dot inside an open circle. siz1 = 0.3 and the eight rings
                    ' step by len = 0.15 / 8 = 0.01875 (radii 0.15 down to 0.01875). The 0.6
                    ' outline then goes in slot 9.
                    Dim siz1 = siz / 4
                    divNo = 8
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D41"
                    ' A single slash over two concentric circles of radius 0.3 and 0.6; Line is
                    ' sized for one segment.
                    Dim siz1 = siz / 2
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D51"
                    ' A full X over the same pair of circles, 0.3 and 0.6.
                    Dim siz1 = siz / 2

                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
            End Select
        Next
        li = 2
        ' Table 2 fills the same index layout as table 1, but with its own sizes and its own glyph
        ' for each diameter.
        ReDim EstPattern(li).Diameter(c.Count - 1)
        For i = 1 To c.Length - 1
            ' Table 2 differs in sizing: D19 is drawn at 0.8 instead of 1.2, and D10 stays at 0.6.
            Select Case c(i)
                Case "D10"
                    siz = 0.6
                Case "D19"
                    siz = 0.8
                Case Else
                    siz = 1.2
            End Select
            EstPattern(li).Diameter(i) = New FileFormat.EstTmarkxStructure(c(i), siz)
            D = c(i)
            Select Case D
                Case "D10"
                    ' Six rings instead of table 1's eight: len = 0.3 / 6 = 0.05, so the radii are
                    ' 0.3, 0.25, … 0.05.
                    divNo = 6
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 0 'してもしなくても同じ

                Case "D13"
                    ' A slash over a filled dot of diameter siz1 = 1.2 / 1.5 = 0.8. The eight
                    ' rings step by len = 0.4 / 8 = 0.05, giving radii 0.4 down to 0.05. Line(1)
                    ' holds the single segment.
                    Dim siz1 = siz / 1.5

                    divNo = 8
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D16"
                    ' The same filled dot as D13, but under a full X. Both glyphs set CornerRemove
                    ' 0.
                    Dim siz1 = siz / 1.5

                    divNo = 8
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)


                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next

                    EstPattern(li).Diameter(i).CornerRemove = 0
                Case "D19"
                    ' One open circle of radius 0.8 / 2 = 0.4, using the 0.8 size chosen above for
                    ' D19.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0


                Case "D22"
                    ' A slash with an open circle of radius 0.4 (siz1 = 0.8).
                    Dim siz1 = siz / 1.5
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D25"
                    Dim siz1 = siz / 1.5

                    ' An X with an open circle of radius 0.4 (siz1 = 0.8).
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D29"
                    ' A filled dot in an open circle, using only three rings: siz1 = 0.3 and len =
                    ' 0.15 / 3 = 0.05, giving radii 0.15, 0.1 and 0.05. The 0.6 outline goes in
                    ' slot 4.
                    Dim siz1 = siz / 4
                    divNo = 3

                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D32"
                    Dim siz1 = siz / 4
                    divNo = 3

                    ' The same dot and outline as D29, plus one slash in Line(1).
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D35"
                    Dim siz1 = siz / 4
                    divNo = 3

                    ' The same dot and outline as D29, plus a full X.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D38"
                    Dim siz1 = siz / 2

                    ' Two concentric open circles, of radius 0.3 and 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D41"
                    Dim siz1 = siz / 2

                    ' A slash over the circles of radius 0.3 and 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D51"
                    Dim siz1 = siz / 2

                    ' An X over the circles of radius 0.3 and 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
            End Select
        Next

        li = 3
        ' Table 3 goes back to the 0.6 / 1.2 sizing of table 1, with no 0.8 special case.
        ReDim EstPattern(li).Diameter(c.Count - 1)
        For i = 1 To c.Length - 1
            D = c(i)
            If D = "D10" Then
                siz = 0.6
            Else
                siz = 1.2
            End If
            EstPattern(li).Diameter(i) = New FileFormat.EstTmarkxStructure(c(i), siz)

            Select Case D
                Case "D10"
                    ' Six rings with radii 0.3 down to 0.05, as in table 2.
                    divNo = 6
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 0 'してもしなくても同じ

                Case "D13"
                    ' An X with no circles, the same as table 1's D13.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(0)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D16"
                    ' A single open circle of radius 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D19"
                    ' Twelve rings over the full size: len = 0.6 / 12 = 0.05, so the radii are
                    ' 0.6, 0.55, … 0.05. This is a denser solid disc than table 1's eight rings.
                    divNo = 12
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D22"
                    ' A slash plus an open circle of radius 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D25"
                    ' A three-ring dot (radii 0.15, 0.1, 0.05) inside a 0.6 outline, which is held
                    ' in slot 4.
                    Dim siz1 = siz / 4
                    divNo = 3
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)
                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D29"
                    ' An X over an open circle of radius 0.6.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)
                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D32"
                    ' Two concentric circles, of radius 0.3 and 0.6.
                    Dim siz1 = siz / 2
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D35"
                    ' An X over the circles of radius 0.3 and 0.6.
                    Dim siz1 = siz / 2

                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(2)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D38"
                    ' An X over the three-ring dot and its 0.6 outline.
                    Dim siz1 = siz / 4
                    divNo = 3
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D41"
                    ' A slash over the circles of radius 0.3 and 0.6.
                    Dim siz1 = siz / 2
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(2)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D51"
                    ' Here D51 is only an open circle of radius 0.6, unlike tables 1 and 2, where
                    ' it is an X over two circles.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

            End Select
        Next

        li = 4
        ' Table 4 uses the same sizing as tables 1 and 3. Its glyphs match table 3 except for D16,
        ' D22, D35, D38 and D41.
        ReDim EstPattern(li).Diameter(c.Count - 1)
        For i = 1 To c.Length - 1
            D = c(i)
            If D = "D10" Then
                siz = 0.6
            Else
                siz = 1.2
            End If
            EstPattern(li).Diameter(i) = New FileFormat.EstTmarkxStructure(c(i), siz)

            Select Case D
                Case "D10"
                    ' Six rings with radii 0.3 down to 0.05, as in tables 2 and 3.
                    divNo = 6
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 0 'してもしなくても同じ

                Case "D13"
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(0)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D16"
                    ' An X over a filled dot of diameter 0.8 (eight rings, radii 0.4 down to 0.05)
                    ' with CornerRemove 0. This is the same glyph as table 2's D16, where table 3
                    ' draws a plain circle.
                    Dim siz1 = siz / 1.5
                    divNo = 8

                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 0

                Case "D19"
                    ' A twelve-ring solid disc (radii 0.6 down to 0.05), as in table 3.
                    divNo = 12
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo)
                    len = siz / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D22"
                    ' A single open circle of radius 0.6, where table 3 adds a slash.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D25"
                    ' A three-ring dot (radii 0.15, 0.1, 0.05) inside a 0.6 outline in slot 4.
                    Dim siz1 = siz / 4
                    divNo = 3
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D29"
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(1)
                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)
                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D32"
                    Dim siz1 = siz / 2
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D35"
                    Dim siz1 = siz / 2
                    ' A single slash over the circles of radius 0.3 and 0.6, where table 3 draws a
                    ' full X; Line is sized for one segment.
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D38"
                    Dim siz1 = siz / 4
                    divNo = 3
                    ' A single slash over the three-ring dot and its 0.6 outline, where table 3
                    ' uses a full X.
                    ReDim EstPattern(li).Diameter(i).Line(1)
                    ReDim EstPattern(li).Diameter(i).Circle(divNo + 1)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)

                    len = siz1 / 2 / divNo
                    For zz = 1 To divNo
                        EstPattern(li).Diameter(i).Circle(zz) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2 - len * (zz - 1))
                    Next
                    EstPattern(li).Diameter(i).Circle(divNo + 1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1

                Case "D41"
                    Dim siz1 = siz / 2

                    ' A full X over the circles of radius 0.3 and 0.6, where table 3 draws only a
                    ' slash.
                    ReDim EstPattern(li).Diameter(i).Line(2)
                    ReDim EstPattern(li).Diameter(i).Circle(2)

                    EstPattern(li).Diameter(i).Line(1) = New FileFormat.EstTmarkLinexStructure(-siz / 2, -siz / 2, +siz / 2, +siz / 2)
                    EstPattern(li).Diameter(i).Line(2) = New FileFormat.EstTmarkLinexStructure(-siz / 2, +siz / 2, +siz / 2, -siz / 2)
                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz1 / 2)
                    EstPattern(li).Diameter(i).Circle(2) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
                Case "D51"
                    ' A single open circle of radius 0.6, as in table 3.
                    ReDim EstPattern(li).Diameter(i).Line(0)
                    ReDim EstPattern(li).Diameter(i).Circle(1)

                    EstPattern(li).Diameter(i).Circle(1) = New FileFormat.EstTmarkCirclexStructure(0, 0, siz / 2)

                    EstPattern(li).Diameter(i).CornerRemove = 1
            End Select
        Next

        ' Every call builds all four tables afresh from the current diameter list.
        Return EstPattern
    End Function

End Module
End Namespace
