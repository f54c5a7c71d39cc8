' Saves arrays of FileFormat.CG400490520xStructure records to a SQLite table and loads them back,
' as part of the partial Database class. Each method opens the connection first when AutoAccess is
' set, makes sure the table exists (write paths), runs its SQL through the shared Me._command, and
' closes again when AutoAccess is set. Arrays are 1-based: slot 0 is never written or filled, and
' elements 1 through UBound map to table rows. Each method returns 0 on success, the
' SQLiteException ErrorCode, or 10000 for other failures, and any nonzero result sets _succeeded
' to False.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4
Imports System.Data.OleDb

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Table names cannot be bound as parameters, so the name is wrapped in double quotes with
    ''' embedded quotes doubled; for example ab"c becomes "ab""c". Nothing is treated as an empty
    ''' name.
    ''' </summary>
    Private Shared Function QuoteTableName(ByVal name As String) As String
        If name Is Nothing Then name = ""
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Inserts one row per array element from index 1 up, taking the ID column from the array
    ''' position rather than from the structure. The method itself issues no DELETE, so it only
    ''' appends.
    ''' </summary>
    Public Function WriteTblCG400490520(ByVal wdata() As FileFormat.CG400490520xStructure, ByVal TblName As String) As Integer

        Dim Row As Integer
        Dim sql As String

        WriteTblCG400490520 = 0
        ' The database name is replaced by BasicTool.TableFile when it is empty or lacks
        ' ".sirSys". This happens before Open is called.
        If DBname = "" Or (Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile
        If Me.AutoAccess Then
            Call Me.Open()
        End If
        ' The table is created before the empty-input checks, so this step still runs when there
        ' is nothing to write.
        Call Me.CreateBoltSpecTable(TblName)

        If wdata Is Nothing Then
            If Me.AutoAccess Then
                Call Me.Close()
            End If
            WriteTblCG400490520 = 0
            Exit Function
        End If
        ' UBound below 1 means there are no data rows. This covers a (0 To 0) array such as
        ' ReadTblCG400490520 produces for an empty table, and also an empty array with UBound -1.
        ' Either way the method returns 0 without inserting anything.
        If UBound(wdata) < 1 Then
            If Me.AutoAccess Then
                Call Me.Close()
            End If
            WriteTblCG400490520 = 0
            Exit Function
        End If

        ' Only the quoted table name is concatenated into the SQL; every value goes in through a
        ' named parameter.
        sql = "INSERT INTO " & QuoteTableName(TblName) & " ("
        sql &= "ID,"
        sql &= "HH,"
        sql &= "BB,"
        sql &= "TW,"
        sql &= "TF,"
        sql &= "BoltK,"
        sql &= "Nf,"
        sql &= "Mf,"
        sql &= "g1,"
        sql &= "g2,"
        sql &= "OA,"
        sql &= "OL,"
        sql &= "IA,"
        sql &= "IH,"
        sql &= "mW,"
        sql &= "nW,"
        sql &= "Pc,"
        sql &= "WA,"
        sql &= "WH,"
        sql &= "WL,"
        sql &= "FK,"
        sql &= "WK)"
        sql &= " VALUES (  "
        sql &= "@ID,"
        sql &= "@HH,"
        sql &= "@BB,"
        sql &= "@TW,"
        sql &= "@TF,"
        sql &= "@BoltK,"
        sql &= "@Nf,"
        sql &= "@Mf,"
        sql &= "@g1,"
        sql &= "@g2,"
        sql &= "@OA,"
        sql &= "@OL,"
        sql &= "@IA,"
        sql &= "@IH,"
        sql &= "@mW,"
        sql &= "@nW,"
        sql &= "@Pc,"
        sql &= "@WA,"
        sql &= "@WH,"
        sql &= "@WL,"
        sql &= "@FK,"
        sql &= "@WK)"


        Try
            For Row = 1 To UBound(wdata)
                ' The same command object is reused for every row. Without clearing, each pass
                ' would add a second set of parameters with the same names.
                Me._command.Parameters.Clear()

                ' ID takes the loop index, so wdata(1) is stored with ID 1, wdata(2) with ID 2,
                ' and so on.
                Me._command.Parameters.Add("@ID", DbType.Int16).Value = Row
                Me._command.Parameters.Add("@HH", DbType.Double).Value = wdata(Row).HH
                Me._command.Parameters.Add("@BB", DbType.Double).Value = wdata(Row).BB
                Me._command.Parameters.Add("@TW", DbType.Double).Value = wdata(Row).TW
                Me._command.Parameters.Add("@TF", DbType.Double).Value = wdata(Row).TF
                Me._command.Parameters.Add("@BoltK", DbType.Int16).Value = wdata(Row).BoltK
                Me._command.Parameters.Add("@Nf", DbType.Int16).Value = wdata(Row).Nf
                Me._command.Parameters.Add("@Mf", DbType.Int16).Value = wdata(Row).Mf
                Me._command.Parameters.Add("@g1", DbType.Double).Value = wdata(Row).g1
                Me._command.Parameters.Add("@g2", DbType.Double).Value = wdata(Row).g2
                Me._command.Parameters.Add("@OA", DbType.Double).Value = wdata(Row).OA
                Me._command.Parameters.Add("@OL", DbType.Double).Value = wdata(Row).OL
                Me._command.Parameters.Add("@IA", DbType.Double).Value = wdata(Row).IA
                Me._command.Parameters.Add("@IH", DbType.Double).Value = wdata(Row).IH
                Me._command.Parameters.Add("@mW", DbType.Int16).Value = wdata(Row).mW
                Me._command.Parameters.Add("@nW", DbType.Int16).Value = wdata(Row).nW
                Me._command.Parameters.Add("@Pc", DbType.Double).Value = wdata(Row).Pc
                Me._command.Parameters.Add("@WA", DbType.Double).Value = wdata(Row).WA
                Me._command.Parameters.Add("@WH", DbType.Double).Value = wdata(Row).WH
                Me._command.Parameters.Add("@WL", DbType.Double).Value = wdata(Row).WL
                Me._command.Parameters.Add("@FK", DbType.Double).Value = wdata(Row).FK
                Me._command.Parameters.Add("@WK", DbType.Double).Value = wdata(Row).WK
                Me._command.CommandText = sql
                ' ExecuteNonQuery returns the number of affected rows, which is 1 for a successful
                ' insert. The next line turns that 1 into 0, so the result keeps meaning "no
                ' error".
                WriteTblCG400490520 = Me._command.ExecuteNonQuery()
                If WriteTblCG400490520 > 0 Then WriteTblCG400490520 = 0
            Next
        Catch ex As SQLiteException
            ' The first failing row ends the loop. No transaction is opened here, so rows inserted
            ' before the failure stay in the table.
            WriteTblCG400490520 = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 is the catch-all failure code. Only this path records the message in
            ' _lastErrorMessage; the SQLite path above returns just the code.
            WriteTblCG400490520 = 10000
        End Try

        ' _succeeded is only ever set to False here, never back to True, so one failure stays
        ' visible across later calls.
        If Not WriteTblCG400490520 = 0 Then
            _succeeded = False
        End If
        If Me.AutoAccess Then
            Call Me.Close()
        End If

    End Function

    ''' <summary>
    ''' Replaces rdata with the table contents, or with the resolved default set when
    ''' GetRecordNumber reports no records.
    ''' </summary>
    Public Function ReadTblCG400490520(ByRef rdata() As FileFormat.CG400490520xStructure, ByVal TblName As String) As Integer

        Dim Row As Integer
        Dim sql As String
        Dim myReader As SQLiteDataReader = Nothing
        Dim defDataL As FileFormat.CG400490520xStructure()

        ReadTblCG400490520 = 0

        ' The defaults are resolved before any database access so they are ready for the
        ' no-records return below.
        defDataL = DefaultDataSet.ResolveCgTable(TblName)

        ' rdata starts as a single unused slot 0; this is what the caller is left with if reading
        ' fails after this point.
        ReDim rdata(0 To 0)
        If DBname = "" Or (Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile
        If Me.AutoAccess Then
            Call Me.Open()
        End If

        ' The record count from GetRecordNumber sizes the array. A count below 1 returns the
        ' defaults with result 0 and leaves _succeeded alone.
        Row = Me.GetRecordNumber(TblName, "")
        If Row < 1 Then
            If Me.AutoAccess Then
                Call Me.Close()
            End If
            rdata = defDataL
            ReadTblCG400490520 = 0
            Exit Function
        End If
        ' For a count of 5, rdata becomes indexes 0 to 5, and the loop fills 1 to 5 with fresh
        ' structures. Any field left unset by the reader keeps the value given by New.
        ReDim Preserve rdata(0 To Row)
        For Row = 1 To UBound(rdata)
            rdata(Row) = New FileFormat.CG400490520xStructure
        Next

        sql = "SELECT * FROM " & QuoteTableName(TblName)

        Try
            Me._command.CommandText = sql
            myReader = Me._command.ExecuteReader()
            ' Rows are placed in the order SELECT returns them, starting at slot 1; the stored ID
            ' column is not used for placement. If the table returns more rows than were counted,
            ' indexing past UBound throws, and the general catch turns that into 10000.
            Row = 1
            While True
                If Not myReader.Read() Then Exit While
                If Not myReader.HasRows Then Exit While
                ' Columns are matched by name, so their order in the table does not matter.
                ' Columns not listed, including ID, are ignored, and a NULL column leaves that
                ' field at its default. BoltK, Nf, Mf, mW and nW go through CInt; the rest go
                ' through CDbl.
                For iCol As Integer = 0 To myReader.FieldCount - 1
                    If Not myReader.IsDBNull(iCol) Then
                        Select Case myReader.GetName(iCol)
                            Case "HH"
                                rdata(Row).HH = CDbl(myReader("HH"))
                            Case "BB"
                                rdata(Row).BB = CDbl(myReader("BB"))
                            Case "TW"
                                rdata(Row).TW = CDbl(myReader("TW"))
                            Case "TF"
                                rdata(Row).TF = CDbl(myReader("TF"))
                            Case "BoltK"
                                rdata(Row).BoltK = CInt(myReader("BoltK"))
                            Case "Nf"
                                rdata(Row).Nf = CInt(myReader("Nf"))
                            Case "Mf"
                                rdata(Row).Mf = CInt(myReader("Mf"))
                            Case "g1"
                                rdata(Row).g1 = CDbl(myReader("g1"))
                            Case "g2"
                                rdata(Row).g2 = CDbl(myReader("g2"))
                            Case "OA"
                                rdata(Row).OA = CDbl(myReader("OA"))
                            Case "OL"
                                rdata(Row).OL = CDbl(myReader("OL"))
                            Case "IA"
                                rdata(Row).IA = CDbl(myReader("IA"))
                            Case "IH"
                                rdata(Row).IH = CDbl(myReader("IH"))
                            Case "mW"
                                rdata(Row).mW = CInt(myReader("mW"))
                            Case "nW"
                                rdata(Row).nW = CInt(myReader("nW"))
                            Case "Pc"
                                rdata(Row).Pc = CDbl(myReader("Pc"))
                            Case "WA"
                                rdata(Row).WA = CDbl(myReader("WA"))
                            Case "WH"
                                rdata(Row).WH = CDbl(myReader("WH"))
                            Case "WL"
                                rdata(Row).WL = CDbl(myReader("WL"))
                            Case "FK"
                                rdata(Row).FK = CDbl(myReader("FK"))
                            Case "WK"
                                rdata(Row).WK = CDbl(myReader("WK"))
                        End Select
                    End If
                Next
                Row += 1
            End While
            ' Row is still 1 only when the reader gave no rows, even though the count was at least
            ' 1. That mismatch is reported as 10000.
            If Row < 2 Then
                ReadTblCG400490520 = 10000
            End If
            Call myReader.Close()
        Catch ex As SQLiteException
            ReadTblCG400490520 = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadTblCG400490520 = 10000
        Finally
            ' The Finally block closes the reader when an exception skipped the Close call above;
            ' IsClosed prevents a second close after a normal run.
            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
        End Try


        If Not ReadTblCG400490520 = 0 Then
            _succeeded = False
        End If
        If Me.AutoAccess Then
            Call Me.Close()
        End If


    End Function

    ''' <summary>
    ''' Same insert logic as WriteTblCG400490520, with two differences: it uses DBname as it is,
    ''' without the ".sirSys" fallback, and it prepares the table through
    ''' CreateBoltSpecTableFallback.
    ''' </summary>
    Public Function WriteCG400490520(ByVal wdata() As FileFormat.CG400490520xStructure _
                                    , ByVal TblName As String) As Integer

        Dim Row As Integer
        Dim sql As String

        WriteCG400490520 = 0
        If Me.AutoAccess Then
            Call Me.Open()
        End If
        ' As in the other writer, table setup runs before the empty-input checks.
        Call Me.CreateBoltSpecTableFallback(TblName)

        If wdata Is Nothing Then
            If Me.AutoAccess Then
                Call Me.Close()
            End If
            WriteCG400490520 = 0
            Exit Function
        End If
        ' UBound below 1 again means no data rows; the method returns 0 without inserting
        ' anything.
        If UBound(wdata) < 1 Then
            If Me.AutoAccess Then
                Call Me.Close()
            End If
            WriteCG400490520 = 0
            Exit Function
        End If

        sql = "INSERT INTO " & QuoteTableName(TblName) & " ("
        sql &= "ID,"
        sql &= "HH,"
        sql &= "BB,"
        sql &= "TW,"
        sql &= "TF,"
        sql &= "BoltK,"
        sql &= "Nf,"
        sql &= "Mf,"
        sql &= "g1,"
        sql &= "g2,"
        sql &= "OA,"
        sql &= "OL,"
        sql &= "IA,"
        sql &= "IH,"
        sql &= "mW,"
        sql &= "nW,"
        sql &= "Pc,"
        sql &= "WA,"
        sql &= "WH,"
        sql &= "WL,"
        sql &= "FK,"
        sql &= "WK)"
        sql &= " VALUES (  "
        sql &= "@ID,"
        sql &= "@HH,"
        sql &= "@BB,"
        sql &= "@TW,"
        sql &= "@TF,"
        sql &= "@BoltK,"
        sql &= "@Nf,"
        sql &= "@Mf,"
        sql &= "@g1,"
        sql &= "@g2,"
        sql &= "@OA,"
        sql &= "@OL,"
        sql &= "@IA,"
        sql &= "@IH,"
        sql &= "@mW,"
        sql &= "@nW,"
        sql &= "@Pc,"
        sql &= "@WA,"
        sql &= "@WH,"
        sql &= "@WL,"
        sql &= "@FK,"
        sql &= "@WK)"


        Try
            For Row = 1 To UBound(wdata)
                ' Parameters are cleared each pass because Me._command is shared with the other
                ' methods and with earlier rows.
                Me._command.Parameters.Clear()

                Me._command.Parameters.Add("@ID", DbType.Int16).Value = Row
                Me._command.Parameters.Add("@HH", DbType.Double).Value = wdata(Row).HH
                Me._command.Parameters.Add("@BB", DbType.Double).Value = wdata(Row).BB
                Me._command.Parameters.Add("@TW", DbType.Double).Value = wdata(Row).TW
                Me._command.Parameters.Add("@TF", DbType.Double).Value = wdata(Row).TF
                Me._command.Parameters.Add("@BoltK", DbType.Int16).Value = wdata(Row).BoltK
                Me._command.Parameters.Add("@Nf", DbType.Int16).Value = wdata(Row).Nf
                Me._command.Parameters.Add("@Mf", DbType.Int16).Value = wdata(Row).Mf
                Me._command.Parameters.Add("@g1", DbType.Double).Value = wdata(Row).g1
                Me._command.Parameters.Add("@g2", DbType.Double).Value = wdata(Row).g2
                Me._command.Parameters.Add("@OA", DbType.Double).Value = wdata(Row).OA
                Me._command.Parameters.Add("@OL", DbType.Double).Value = wdata(Row).OL
                Me._command.Parameters.Add("@IA", DbType.Double).Value = wdata(Row).IA
                Me._command.Parameters.Add("@IH", DbType.Double).Value = wdata(Row).IH
                Me._command.Parameters.Add("@mW", DbType.Int16).Value = wdata(Row).mW
                Me._command.Parameters.Add("@nW", DbType.Int16).Value = wdata(Row).nW
                Me._command.Parameters.Add("@Pc", DbType.Double).Value = wdata(Row).Pc
                Me._command.Parameters.Add("@WA", DbType.Double).Value = wdata(Row).WA
                Me._command.Parameters.Add("@WH", DbType.Double).Value = wdata(Row).WH
                Me._command.Parameters.Add("@WL", DbType.Double).Value = wdata(Row).WL
                Me._command.Parameters.Add("@FK", DbType.Double).Value = wdata(Row).FK
                Me._command.Parameters.Add("@WK", DbType.Double).Value = wdata(Row).WK
                Me._command.CommandText = sql
                WriteCG400490520 = Me._command.ExecuteNonQuery()
                ' The affected-row count of 1 is reduced to 0, so a successful pass leaves the
                ' result at 0.
                If WriteCG400490520 > 0 Then WriteCG400490520 = 0
            Next
        Catch ex As SQLiteException
            ' A SQLite failure stops the loop. Earlier inserts are kept, and the error code
            ' becomes the result.
            WriteCG400490520 = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteCG400490520 = 10000
        End Try


        ' A nonzero result marks _succeeded False, matching the other two methods.
        If Not WriteCG400490520 = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Call Me.Close()
        End If


    End Function

End Class
End Namespace
