Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Writes the bar rows of one Buzai group from TKSTD through the shared _command. It runs the
    ''' caller's SQL once per row and binds six parameters each time. Buzai sets how many rows are
    ''' written, from one to six, and which part of TKSTD supplies BarKei and BarMate. Fields of
    ''' TKSTD that belong to other Buzai values are not read in that call. Calling once for each of
    ''' -1 and 1 to 20 executes 1 + 4 + 15 + 48 + 6 + 3 = 77 statements in all.
    ''' </summary>
    Private Function ExecuteTableCommand(ByVal SQL As String,
                                ByVal Id As Integer,
                                ByVal Buzai As Integer,
                                ByVal TKSTD As FileFormat.MATETKSTDxStructure) As Integer
        ' Starting at 0 is what makes an unmatched Buzai report 0.
        Dim dbSTS As Integer = 0

        ' Buzai values with no matching Case, such as 0 or 21, run no statement and the function
        ' still returns 0. A zero result therefore does not prove that any row was written.
        Select Case Buzai
            ' Buzai -1 is the only negative selector handled. It writes one row taken from
            ' TKSTD.StandardRebar and never reads the RebarSet, DirectionalSet or Spec fields.
            Case -1
                ' _command is a shared field reused for every row. The previous row's parameters
                ' are removed here before the next six are added; without the Clear, the
                ' collection would still hold the old entries under the same names.
                _command.Parameters.Clear()
                ' Id and Buzai arrive as Integer but are bound as Int16 parameters, so both are
                ' expected to stay within -32768 to 32767.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                ' The stored @Buzai always equals the Case label that matched, here -1. For a call
                ' with Buzai 12, all six rows store 12 while their bar data comes from
                ' DirectionalSet05, so in cases 8 to 17 the stored number and the set number
                ' differ.
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                ' Only the standard row is written with empty position and direction strings.
                ' Every other case binds a position letter and "A", "X" or "Y".
                _command.Parameters.Add("@BarIti", DbType.String).Value = ""
                ' With these two empty strings, the four values @TblID, @Buzai, @BarIti and
                ' @BarDirc form a different combination on every row that one call writes. The
                ' standard row uses ""/"", cases 1 to 7, 16 and 17 use M, S or O with A, cases 8
                ' to 15 use the six M/S/O with X/Y pairs, and cases 18 to 20 use A/A.
                _command.Parameters.Add("@BarDirc", DbType.String).Value = ""
                ' BarKei and BarMate are bound exactly as TKSTD holds them; no checks or
                ' conversions happen in this method.
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.StandardRebar.BarKei
                ' ExecuteNonQuery below needs _command to be attached to an open connection
                ' already. This method never opens, closes or disposes that connection and never
                ' assigns a transaction to the command, so whatever connection and transaction the
                ' caller set up applies to every row written here.
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.StandardRebar.BarMate

                ' The same SQL text is assigned before every execution. All rows of a call use
                ' that statement and differ only in @BarIti, @BarDirc, @BarKei and @BarMate, so
                ' the SQL must use the parameter names exactly as they are added above.
                _command.CommandText = SQL
                ' Each row runs as its own statement. There is no Try block here and this method
                ' begins no transaction, so an exception from a later row reaches the caller
                ' without this method undoing the rows executed before it in the same call.
                dbSTS = _command.ExecuteNonQuery()
                ' Folds the affected-row count into the success code. An insert that touches 1 row
                ' returns 1, which becomes 0. A count of zero stays 0, and a negative value is
                ' kept as it is.
                If (dbSTS > 0) Then
                    ' ADO.NET commands return -1 for statements other than INSERT, UPDATE and
                    ' DELETE. SQL of another kind therefore leaves -1 in dbSTS, and a call with
                    ' Buzai -1 returns -1.
                    dbSTS = 0
                End If
            ' Buzai 1 and 2 write two rows each, main then other, both with direction "A".
            ' RebarSet01 and RebarSet02 get no Hokyo row here, unlike cases 3 to 7.
            Case 1
                ' Buzai 1 reads RebarSet01 and writes two rows: (Id, 1, M, A) from Main, then (Id,
                ' 1, O, A) from Other.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet01.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet01.Main.BarMate

                ' CommandText and the Parameters collection of _command are overwritten for every
                ' row, so calls that share _command must not overlap. If a second call cleared or
                ' added parameters between another call's binding and its ExecuteNonQuery, the row
                ' being written would carry the wrong values.
                _command.CommandText = SQL
                ' If this first execution throws, the Other row of RebarSet01 is never bound or
                ' run. _command keeps the Main row's six parameters until the next call clears
                ' them.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                ' Calling this again with the same Id and Buzai binds identical position and
                ' direction values a second time. Whether that adds, replaces or rejects a row is
                ' decided by SQL and the table, not by this method.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                ' The Other row uses position O and keeps direction A. In the three-row cases it
                ' comes last, after the S row.
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet01.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet01.Other.BarMate

                _command.CommandText = SQL
                ' This second execution overwrites dbSTS. The value returned for Buzai 1 reflects
                ' only this row, and the count from the main row above is discarded. The same
                ' holds in every multi-row case: only the last row's result reaches the return
                ' value.
                dbSTS = _command.ExecuteNonQuery()
                ' Example: the Main row affects 1 row, which folds to 0, and this row affects 1,
                ' so Buzai 1 returns 0. If this row instead returned -1, the call would return -1
                ' even though the Main row had already been executed.
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 2 follows the same two-row pattern as Buzai 1 but reads RebarSet02. The two
            ' blocks are separate copies, so an edit to one is not carried into the other.
            Case 2
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                ' RebarSet02 is read only when Buzai is 2. A call with Buzai 1 leaves it
                ' untouched, and the reverse holds for RebarSet01.
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet02.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet02.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                ' This Other row uses the same O/A letters as the Other row of Buzai 1. Apart from
                ' @TblID, only the bound @Buzai value of 2 tells the two apart.
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet02.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet02.Other.BarMate

                _command.CommandText = SQL
                ' Buzai 2 returns this Other row's folded result: 0 when the affected count is 0
                ' or more, and the raw value when it is negative.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 3 to 7 map onto RebarSet03 to RebarSet07 with the same number. Each writes
            ' three rows in the order main, Hokyo, other, all with direction "A".
            Case 3
                ' Buzai 3 reads RebarSet03 and writes (Id, 3, M, A), (Id, 3, S, A) and (Id, 3, O,
                ' A), in that order.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet03.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet03.Main.BarMate

                _command.CommandText = SQL
                ' Example: if the three executions return 1, 1 and 1, each folds to 0 and Buzai 3
                ' returns 0. Results of -1, 1 and 1 also give 0, because only the last result is
                ' returned.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                ' The Hokyo field is written with position code "S", so rows for Hokyo are stored
                ' under "S" in every case that writes them, including the X and Y rows of the
                ' directional cases.
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                ' The S row takes its values from RebarSet03.Hokyo. The Hokyo field of a RebarSet
                ' is read only in cases 3 to 7, 16 and 17.
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet03.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet03.Hokyo.BarMate

                _command.CommandText = SQL
                ' An exception here comes after the Main row of Buzai 3 has run, and the Other row
                ' below is never attempted.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet03.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet03.Other.BarMate

                _command.CommandText = SQL
                ' dbSTS keeps only the last result, so reordering these three blocks would change
                ' which row's outcome the caller sees.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 4 reads RebarSet04 and writes the same three rows as Buzai 3. Only the set
            ' that is read and the Buzai value that is bound differ.
            Case 4
                _command.Parameters.Clear()
                ' Example: a call with Id 12 and Buzai 4 binds @TblID 12 and @Buzai 4 on all three
                ' rows. Only @BarIti steps through M, S and O, while BarKei and BarMate come from
                ' Main, Hokyo and Other in turn.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet04.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet04.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet04.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet04.Hokyo.BarMate

                _command.CommandText = SQL
                ' A -1 returned by this middle execution is kept only until the Other row below
                ' overwrites dbSTS.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet04.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet04.Other.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 5 reads RebarSet05 and writes M, S and O rows, each with direction A.
            Case 5
                _command.Parameters.Clear()
                ' Every row adds the six parameters in the same order: @TblID, @Buzai, @BarIti,
                ' @BarDirc, @BarKei, @BarMate. SQL written for a provider that binds by position
                ' must list its placeholders in that order.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet05.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet05.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet05.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet05.Hokyo.BarMate

                _command.CommandText = SQL
                ' The S row is executed even when RebarSet05.Hokyo holds empty strings. Nothing in
                ' this method skips a row because of its values, so every matched case always runs
                ' its full set of rows unless an execution throws.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet05.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet05.Other.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 6 reads RebarSet06 and writes M, S and O rows with direction A, as in cases 3
            ' to 5.
            Case 6
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet06.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet06.Main.BarMate

                _command.CommandText = SQL
                ' If this first execution of Buzai 6 throws, no row of this call has run, and the
                ' S and O rows are not attempted.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet06.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet06.Hokyo.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet06.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet06.Other.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 7 reads RebarSet07, the last set before the directional range. RebarSet08 and
            ' RebarSet09 are read only by Buzai 16 and 17, not by Buzai 8 and 9.
            Case 7
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet07.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet07.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet07.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet07.Hokyo.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet07.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet07.Other.BarMate

                _command.CommandText = SQL
                ' Buzai 7 returns the folded result of its Other row.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 8 to 15 read DirectionalSet01 to DirectionalSet08, offset by 7 from Buzai. For
            ' example, Buzai 8 reads DirectionalSet01 and Buzai 12 reads DirectionalSet05. Each of
            ' these cases writes six rows in the order main X, main Y, Hokyo X, Hokyo Y, other X,
            ' other Y.
            Case 8
                ' Buzai 8 reads DirectionalSet01 (8 − 7 = 1) but binds @Buzai as 8, so the stored
                ' group number is 8 while the data comes from set 1.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                ' The directional cases split each position into an "X" row and a "Y" row instead
                ' of the single "A" row. Three positions × two directions gives six rows per call.
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.MainX.BarMate

                _command.CommandText = SQL
                ' This is the first of six executions. If it throws, none of Buzai 8's rows has
                ' run.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                ' MainY gives the Y row of the main position. It differs from the row above only
                ' in @BarDirc and in the field that supplies BarKei and BarMate.
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.HokyoX.BarMate

                _command.CommandText = SQL
                ' After this third execution, half of Buzai 8's rows have run. A failure in either
                ' of the Other rows below leaves the four M and S rows already executed.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.OtherX.BarMate

                _command.CommandText = SQL
                ' Example: if the six executions return 1, 1, 1, 1, 0 and 1, every fold gives 0
                ' and Buzai 8 returns 0. The zero count on this OtherX row is therefore not
                ' visible to the caller.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet01.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet01.OtherY.BarMate

                _command.CommandText = SQL
                ' Buzai 8 returns the folded result of this OtherY row only.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 9 reads DirectionalSet02 (9 − 7 = 2) and writes six rows keyed (Id, 9, M/S/O,
            ' X/Y). Like every directional case, it is a separate copy of the Buzai 8 block.
            Case 9
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.MainX.BarMate

                _command.CommandText = SQL
                ' The fields of DirectionalSet01, which Buzai 8 reads, are not used here. Each
                ' directional set belongs to exactly one Buzai value.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.OtherX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet02.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet02.OtherY.BarMate

                _command.CommandText = SQL
                ' Buzai 9 returns the folded result of OtherY from DirectionalSet02.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 10 reads DirectionalSet03 (10 − 7 = 3) and binds @Buzai as 10 on all six rows.
            Case 10
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.HokyoY.BarMate

                _command.CommandText = SQL
                ' Example: if this fourth execution (HokyoY) throws, MainX, MainY and HokyoX of
                ' Buzai 10 have already run, and OtherX and OtherY are never attempted.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                ' The Other position also splits into X and Y here, in place of the single O/A row
                ' of the undirected cases.
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.OtherX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet03.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet03.OtherY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 11 reads DirectionalSet04 (11 − 7 = 4).
            Case 11
                _command.Parameters.Clear()
                ' Example: a call with Id 7 and Buzai 11 writes six rows that all carry @TblID 7
                ' and @Buzai 11. They differ only in the BarIti/BarDirc pair and in the field read
                ' from DirectionalSet04.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.OtherX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet04.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet04.OtherY.BarMate

                _command.CommandText = SQL
                ' Buzai 11 returns the folded result of DirectionalSet04.OtherY.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 12 reads DirectionalSet05. Its six rows take BarKei and BarMate one to one
            ' from that set's MainX, MainY, HokyoX, HokyoY, OtherX and OtherY fields.
            Case 12
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.HokyoX.BarMate

                _command.CommandText = SQL
                ' The HokyoX row of DirectionalSet05 is the third of six. Its result is
                ' overwritten three more times before Buzai 12 returns.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.OtherX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet05.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet05.OtherY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 13 reads DirectionalSet06 (13 − 7 = 6) and writes the same six-row sequence.
            Case 13
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.OtherX.BarMate

                _command.CommandText = SQL
                ' An exception from this OtherX execution leaves five rows of Buzai 13 already
                ' run, and only OtherY is not attempted.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet06.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet06.OtherY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 14 reads DirectionalSet07 (14 − 7 = 7).
            Case 14
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.OtherX.BarMate

                _command.CommandText = SQL
                ' Once this fifth execution succeeds, only OtherY remains, and its result alone
                ' decides what Buzai 14 returns.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet07.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet07.OtherY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 15 reads DirectionalSet08 (15 − 7 = 8), the highest directional set this
            ' method reads.
            Case 15
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.MainX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.MainX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.MainY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.MainY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.HokyoX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.HokyoX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.HokyoY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.HokyoY.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "X"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.OtherX.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.OtherX.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "Y"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.DirectionalSet08.OtherY.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.DirectionalSet08.OtherY.BarMate

                _command.CommandText = SQL
                ' This is the last statement any directional case runs. Its folded result is what
                ' Buzai 15 returns.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 16 and 17 go back to the undirected layout but read RebarSet08 and RebarSet09,
            ' which is an offset of 8 from Buzai (16 − 8 = 8). Like cases 3 to 7, they write main,
            ' Hokyo and other rows, all with direction "A".
            Case 16
                ' Buzai 16 reads RebarSet08 and writes (Id, 16, M, A), (Id, 16, S, A) and (Id, 16,
                ' O, A).
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet08.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet08.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet08.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet08.Hokyo.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet08.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet08.Other.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 17 reads RebarSet09 (17 − 8 = 9), the highest RebarSet this method reads, and
            ' writes M, S and O rows with direction A.
            Case 17
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "M"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet09.Main.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet09.Main.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "S"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet09.Hokyo.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet09.Hokyo.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "O"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.RebarSet09.Other.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.RebarSet09.Other.BarMate

                _command.CommandText = SQL
                ' Buzai 17 returns the folded result of the RebarSet09 Other row.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 18, 19 and 20 each write a single row with "A" for both position and
            ' direction, taken from Spec01, Spec02 and VOID respectively.
            Case 18
                ' Spec01 is a single field with no Main, Hokyo or Other split, so Buzai 18 writes
                ' one row. The letter A is used as a position only in cases 18 to 20.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "A"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.Spec01.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.Spec01.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 19 reads Spec02 and runs one statement, so its folded result is returned
            ' directly with nothing after it to overwrite it.
            Case 19
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "A"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.Spec02.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.Spec02.BarMate

                _command.CommandText = SQL
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
            ' Buzai 20 reads VOID and is the highest case handled. Any larger Buzai, such as 21,
            ' runs no statement and returns 0.
            Case 20
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Id
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
                _command.Parameters.Add("@BarIti", DbType.String).Value = "A"
                _command.Parameters.Add("@BarDirc", DbType.String).Value = "A"
                _command.Parameters.Add("@BarKei", DbType.String).Value = TKSTD.VOID.BarKei
                _command.Parameters.Add("@BarMate", DbType.String).Value = TKSTD.VOID.BarMate

                _command.CommandText = SQL
                ' This is the only execution for Buzai 20. If it throws, no row is written for
                ' Buzai 20 in this call.
                dbSTS = _command.ExecuteNonQuery()
                If (dbSTS > 0) Then
                    dbSTS = 0
                End If
        End Select
        ' The result is 0 after a normal run or when Buzai matched no case. It is a negative value
        ' only when the last statement executed returned one.
        Return dbSTS
    End Function

End Class
End Namespace
