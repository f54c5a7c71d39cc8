Imports System.Data.SQLite
Imports SCLib

Namespace GarroLor
Partial Public Class Database
#Region "Methods"

    ''' <summary>
    ''' Writes the rows for one buzai with the same sql, binding a fresh parameter set for each row.
    ''' How many rows are written depends on buzai: one for -1, 18, 19 and 20; three for 1 to 7, 16
    ''' and 17; six for 8 to 15. The sql must use the parameter names bound below. Every row runs as
    ''' its own ExecuteNonQuery call and no transaction is opened here. If a later call throws, the
    ''' rows written by earlier calls stay in place unless the caller wraps this method in a
    ''' transaction. The exception reaches the caller, because nothing here catches it.
    ''' </summary>
    Private Function ExecuteStockUpdate(sql As String,
                             buzai As Integer,
                             ByVal rebar As FileFormat.MATETKSTDxStructure,
                             Optional sou As Integer = -100) As Integer
        ' Starts at 0, and no case assigns it if buzai matches no case. So a buzai such as 0, -2
        ' or 21 executes nothing and still returns 0, the same value a successful write returns.
        Dim result As Integer
        ' The case number does not always match the set number. Cases 1 to 7 read RebarSet01 to
        ' RebarSet07. Cases 8 to 15 read DirectionalSet01 to DirectionalSet08, which is buzai
        ' minus 7. Cases 16 and 17 read RebarSet08 and RebarSet09. Check this mapping before
        ' adding a case or renumbering one.
        Select Case buzai
            ' A single row from StandardRebar. Both the position and the direction columns get
            ' empty strings, not one of the letters used by the other cases.
            Case -1
                ' The same _command is reused for every row. Without this Clear, the parameters of
                ' the previous row would still be in the collection next to the new ones.
                Me._command.Parameters.Clear()
                ' -100 is the value of the omitted optional argument. When it is seen, @Sou is not
                ' bound at all, so a caller cannot store -100 itself as a sou. With sou omitted,
                ' the sql should not depend on @Sou.
                If Not sou = -100 Then
                    ' With sou given, each row binds six parameters with @Sou first; with sou
                    ' omitted it binds five, so one sql text meets two parameter sets depending on
                    ' how the caller calls this method. The Int16 DbType is declared on the
                    ' parameter, while sou itself arrives as an Integer.
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                ' Bound as Int16. Every buzai that reaches a case, -1 through 20, fits that range.
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                ' An empty string is a value, not a database NULL, so a query that tests this
                ' column with IS NULL will not find the row written for buzai -1.
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = ""
                ' Every other case binds "A", "X" or "Y" here. A filter on any of those three
                ' letters in the direction column therefore leaves out the row written for buzai
                ' -1.
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = ""
                ' StandardRebar is read only by this case. Each case takes the same two fields,
                ' BarKei and then BarMate, from whichever member it selects. Adding a field to the
                ' stored row means adding a bind to every row of every case below.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.StandardRebar.BarKei
                ' The value is bound as read, with no trimming or empty check here. Whatever
                ' StandardRebar.BarMate holds is what the sql receives.
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.StandardRebar.BarMate
                ' The same sql text is set again before each row, so every row of a case goes
                ' through one statement shape.
                Me._command.CommandText = sql
                ' Each call overwrites result, so after a case with several rows only the last
                ' row's outcome is left.
                result = Me._command.ExecuteNonQuery()
                ' A positive row count is turned into 0, so the caller never learns how many rows
                ' were affected. A value of 0 or less from the call is returned unchanged.
                If result > 0 Then
                    ' Worked example: a statement that changes one row returns 1, which becomes 0
                    ' here. A statement that changes nothing returns 0 and stays 0, so after this
                    ' check the two outcomes look the same.
                    result = 0
                End If
            ' Three rows from RebarSet01, all with direction "A", written in a fixed order: Main
            ' as "M", Hokyo as "S", Other as "O". Cases 2 to 7, 16 and 17 follow the same pattern
            ' with their own set.
            Case 1
                ' The Clear matters on the first row of a case too. _command is a field shared
                ' across calls, so it still holds whatever the last row of the previous call of
                ' this method bound.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                ' Worked example: buzai 1 with sou 3 binds @Sou 3, @Buzai 1, @BarIti "M", @BarDirc
                ' "A", then RebarSet01.Main's BarKei and BarMate, six parameters in all.
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Nothing here checks that the set read matches buzai. A case that read the wrong
                ' set would still run without error and store that set's values under this buzai.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet01.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet01.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Second row of the set. Its result replaces the first row's, so only the Other
                ' row below decides the return value.
                Me._command.Parameters.Clear()
                ' sou does not change inside the method, so this test comes out the same on every
                ' row of one call: either all rows bind @Sou or none do.
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                ' Within a plain case the rows differ only in BarIti and the member read. @Buzai
                ' and @BarDirc stay 1 and "A" for all three rows of case 1.
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet01.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet01.Hokyo.BarMate
                Me._command.CommandText = sql
                ' If this call throws, the M row's statement has already run, and the O row below
                ' is never bound or run.
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Last row of this set; its outcome is what the method returns.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                ' In every plain case the letters follow the members: M with Main, S with Hokyo, O
                ' with Other. A new plain case has to keep that pairing so its rows are stored the
                ' same way.
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet01.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet01.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet02.
            Case 2
                ' Case 2 repeats case 1 line for line, with RebarSet02 in place of RebarSet01. A
                ' change to the row layout, such as a new parameter, has to be made by hand in
                ' each plain case: 1 to 7, 16 and 17.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Worked example: buzai 2 with sou omitted binds five parameters for this row:
                ' @Buzai 2, @BarIti "M", @BarDirc "A" and RebarSet02.Main's two values.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet02.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet02.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' If the M call above threw, control never reaches this line. In that case no S or
                ' O row of RebarSet02 is written, and the exception goes to the caller.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet02.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet02.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The O row runs last. By the time its parameters are bound, the statements for
                ' the M and S rows of RebarSet02 have already run and cannot be undone here.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet02.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet02.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet03.
            Case 3
                ' Case 3 binds 3 into @Buzai on each of its three rows and reads RebarSet03, so
                ' the set number and buzai still match.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet03.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet03.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Second of three rows for buzai 3. A throw here leaves one statement for
                ' RebarSet03 run and two not run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet03.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet03.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Third row for buzai 3. After it the Select ends and the method returns, with no
                ' further statement run on _command.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet03.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet03.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet04.
            Case 4
                ' Worked example for buzai 4 with sou 2: three rows of six Add calls each,
                ' eighteen Add calls in all, and three ExecuteNonQuery calls when none throws.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' RebarSet04.Main is read here. Each plain case reads exactly one set, so buzai 4
                ' never touches RebarSet03 or RebarSet05.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet04.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet04.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The S row of buzai 4 keeps @BarDirc at "A", like the M row above. A plain set
                ' has one Hokyo member, not separate X and Y members.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet04.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet04.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The O row of buzai 4 is the third and last call of this case.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet04.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet04.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet05.
            Case 5
                ' Buzai 5 reads RebarSet05. The set number equals buzai in cases 1 to 7 only. From
                ' case 8 on the offset is 7, and in cases 16 and 17 it is 8.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Worked example: with sou omitted, buzai 5 binds @Buzai 5, "M", "A" and
                ' RebarSet05.Main's BarKei and BarMate for this row.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet05.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet05.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' If the M call for buzai 5 threw, control leaves the method before this line, so
                ' no S or O row for RebarSet05 runs.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet05.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet05.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The O row reads RebarSet05.Other, and its outcome alone decides what case 5
                ' returns.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet05.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet05.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet06.
            Case 6
                ' Buzai 6 reads RebarSet06 with the same three-row layout. Three ExecuteNonQuery
                ' calls run when none throws.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet06.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet06.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Second row for buzai 6. By now one statement for RebarSet06 has run, and the M
                ' row's parameters are dropped before the S ones are added.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet06.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet06.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Last row for buzai 6. A throw here comes after the M and S statements have
                ' already run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet06.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet06.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Same three rows as case 1, read from RebarSet07. This is the last plain set that
            ' follows the case number; the next two plain sets are under 16 and 17.
            Case 7
                ' Buzai 7 binds 7 and reads RebarSet07, the highest plain set whose number equals
                ' its case number.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Worked example: buzai 7 with sou 1 binds six parameters for this row, including
                ' @Sou 1 and @Buzai 7.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet07.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet07.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' S row for buzai 7, filled from RebarSet07.Hokyo in the same place in the order
                ' as in cases 1 to 6.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet07.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet07.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' O row for buzai 7. The next case value, 8, switches to the six-row directional
                ' layout.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet07.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet07.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' First directional case. It writes six rows from DirectionalSet01 (8 - 7 = 1), each
            ' member split into an X row and a Y row, in this order: MainX, MainY, HokyoX, HokyoY,
            ' OtherX, OtherY. Position letters are the same as in the plain cases; the direction
            ' column holds "X" or "Y" instead of "A". Cases 9 to 15 repeat this order.
            Case 8
                ' Worked example: buzai 8 with sou 5 runs six rows of six Add calls each, 36 Add
                ' calls in all, and six ExecuteNonQuery calls when none throws.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                ' The six rows of a directional case carry six different BarIti and BarDirc pairs:
                ' M X, M Y, S X, S Y, O X and O Y. With buzai, that pair tells the rows of one
                ' case apart.
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                ' DirectionalSet01.MainX supplies the first row of buzai 8.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Same position letter as the row above, with the Y member. The two rows differ
                ' only in BarDirc and the values read.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' From here on the Hokyo pair is written, X before Y.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' If this HokyoY call throws, the statements for MainX, MainY and HokyoX of
                ' DirectionalSet01 have already run, and the Other pair is never run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The Other pair comes last. Its Y row sets the value the method returns.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' This is the sixth call of case 8. If every call returns 1, result drops back to
                ' 0 after each check, and the method returns 0.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet01.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet01.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet02 (9 - 7 = 2), in the same order as case 8.
            Case 9
                ' Worked example: buzai 9 reads DirectionalSet02 and binds 9 into @Buzai on all
                ' six rows. With sou omitted that is five Add calls per row, 30 in all.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                ' MainX of DirectionalSet02 fills the M X row, the first of six for buzai 9.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' The M Y row of buzai 9 keeps the "M" letter, switches direction to "Y" and takes
                ' its values from MainY.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Hokyo rows begin for buzai 9. Two statements for DirectionalSet02 have run by
                ' this point.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' HokyoY row of buzai 9, the fourth of six calls.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherX row of buzai 9. A throw here comes after four rows have run, and OtherY
                ' is never run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherY row, the sixth call. Its checked result is what case 9 returns.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet02.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet02.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet03 (10 - 7 = 3).
            Case 10
                ' Buzai 10 binds 10 into @Buzai while reading set 03, so rows written here store
                ' 10 in that column, not 3.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                ' MainX of DirectionalSet03 supplies the first of six rows for buzai 10.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' MainY row of buzai 10. The two M rows differ only in the direction letter and
                ' the member read.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' HokyoX row of buzai 10, the third of six.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' HokyoY row of buzai 10. By here three statements for DirectionalSet03 have run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherX row of buzai 10, the fifth call.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherY row of buzai 10. Its checked result is returned for this case.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet03.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet03.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet04 (11 - 7 = 4).
            Case 11
                ' Buzai 11 stores 11 with DirectionalSet04 values. With sou given, its six rows
                ' take 36 Add calls.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' MainY row of buzai 11, bound with direction "Y" after the MainX row.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' If the HokyoY call for buzai 11 throws, the MainX, MainY and HokyoX statements
                ' have already run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Last of six rows for buzai 11. Only this call's outcome reaches the caller.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet04.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet04.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet05 (12 - 7 = 5).
            Case 12
                ' Buzai 12 reads DirectionalSet05 and binds 12 into @Buzai on all six rows.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                ' MainY of DirectionalSet05 fills the second row of buzai 12.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' HokyoY row of buzai 12, the fourth call in the fixed X-before-Y order.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherY row of buzai 12. Its result after the check is the method's return value
                ' for this case.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet05.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet05.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet06 (13 - 7 = 6).
            Case 13
                ' Buzai 13 reads DirectionalSet06 and writes six rows in the same M, S, O order, X
                ' before Y.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Hokyo pair of buzai 13 starts here, after two calls have run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherX row of buzai 13. A throw here comes after four of its six rows have run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet06.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet06.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet07 (14 - 7 = 7).
            Case 14
                ' Buzai 14 reads DirectionalSet07, binding 14 into @Buzai on every row.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' HokyoX row of buzai 14, the third of six.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherY row of buzai 14, the last call of this case.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet07.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet07.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Six directional rows from DirectionalSet08 (15 - 7 = 8). This is the last
            ' directional case, so buzai 16 does not continue to DirectionalSet09.
            Case 15
                ' Worked example: buzai 15 with sou omitted binds @Buzai 15, "M", "X" and
                ' DirectionalSet08.MainX's two values for its first row.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.MainX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.MainX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.MainY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.MainY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Hokyo pair of buzai 15, X part first, after the two Main rows.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.HokyoX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.HokyoX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.HokyoY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.HokyoY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' OtherX row of buzai 15. A throw here comes after four of its six rows have run.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "X"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.OtherX.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.OtherX.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Last row of the directional cases; result already holds 0 or less when it
                ' reaches the check after this block.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "Y"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.DirectionalSet08.OtherY.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.DirectionalSet08.OtherY.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                If result > 0 Then
                    result = 0
                End If
            ' Three plain rows again, read from RebarSet08, not RebarSet16. The set number is
            ' buzai minus 8 here, so 16 gives 08.
            Case 16
                ' Worked example: buzai 16 stores 16 in @Buzai while reading RebarSet08, so a row
                ' from set 08 carries 16, not 8, in that column.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                ' Direction "A" comes back with case 16, because RebarSet08 has single Main, Hokyo
                ' and Other members like sets 01 to 07.
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet08.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet08.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' S row for buzai 16, filled from RebarSet08.Hokyo.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet08.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet08.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' O row, the last of three for buzai 16.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet08.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet08.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' Three plain rows from RebarSet09 (17 - 8 = 9), in the same M, S, O order.
            Case 17
                ' Buzai 17 stores 17 with RebarSet09 values. Its three rows follow the layout of
                ' case 1.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "M"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet09.Main.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet09.Main.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' If the M call for buzai 17 threw, this S row is never bound.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "S"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet09.Hokyo.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet09.Hokyo.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
                ' Third and last row for buzai 17.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "O"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.RebarSet09.Other.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.RebarSet09.Other.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' A single row from Spec01. Both the position and the direction columns are "A",
            ' unlike the M, S and O rows of the cases above.
            Case 18
                ' Only one row is written, so a single ExecuteNonQuery decides the return value,
                ' and no earlier result is overwritten.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                ' Position "A" appears only in cases 18 to 20. Every other case writes "M", "S",
                ' "O" or an empty string into this column.
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Spec01 is read as one member with BarKei and BarMate, the same way StandardRebar
                ' is read in case -1.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.Spec01.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.Spec01.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' A single row from Spec02, stored with the same "A", "A" pair as case 18.
            Case 19
                ' Buzai 19 writes a single row from Spec02, so one call decides its result.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' Spec02's two fields are bound the same way as Spec01's in case 18. Only @Buzai
                ' and the member differ.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.Spec02.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.Spec02.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            ' A single row from VOID, stored with the same "A", "A" pair as cases 18 and 19.
            Case 20
                ' Buzai 20 is the highest value with a case. It writes one row, read from VOID.
                Me._command.Parameters.Clear()
                If Not sou = -100 Then
                    Me._command.Parameters.Add("@Sou", System.Data.DbType.Int16).Value = sou
                End If
                Me._command.Parameters.Add("@Buzai", System.Data.DbType.Int16).Value = buzai
                Me._command.Parameters.Add("@BarIti", System.Data.DbType.String).Value = "A"
                Me._command.Parameters.Add("@BarDirc", System.Data.DbType.String).Value = "A"
                ' VOID supplies BarKei and BarMate like any other member, and this code gives it
                ' no special handling.
                Me._command.Parameters.Add("@BarKei", System.Data.DbType.String).Value = rebar.VOID.BarKei
                Me._command.Parameters.Add("@BarMate", System.Data.DbType.String).Value = rebar.VOID.BarMate
                Me._command.CommandText = sql
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    ' After the last row of any case, _command keeps that row's parameters and its
                    ' CommandText set to sql. Other code that uses _command has to clear them
                    ' first, as each row here does.
                    result = 0
                End If
        End Select
        ' 0 means either that the last row was written, that the last call affected no rows, or
        ' that buzai matched no case; the caller cannot tell these apart from this value.
        Return result
    End Function

#End Region

End Class
End Namespace
