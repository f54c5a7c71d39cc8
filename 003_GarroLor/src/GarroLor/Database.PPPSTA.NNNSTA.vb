Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib
Imports SCLib.SCFile

Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' Writes CCCSTA-shaped records to PPPSTA through InsertRecords rather than building its own
    ''' INSERT. It returns that helper's status, and only 0 leads to the follow-up steps.
    ''' </summary>
    Public Function WritePPPSTA(wdata() As FileFormat.CCCSTAxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        ' History is saved before the insert, so it is taken even when the insert then fails.
        If HistoryFlag Then SaveCccstaHistory("PPPSTA", wdata)
        Dim RetStatus As Integer = InsertRecords("PPPSTA", wdata)
        ' Any nonzero status skips UpdateJobInfo and WriteArrays. The empty Then branch only puts
        ' the success path under Else.
        If RetStatus <> 0 Then
        Else
            UpdateJobInfo()
            ' WriteArrays gets the opposite of StaChangePolyCalc1: False when the flag is set,
            ' True otherwise. WriteNNNSTA and WriteBPLSTA make the same choice.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If
        WritePPPSTA = RetStatus
    End Function
    ''' <summary>
    ''' whereinfo is handed to LoadRecords as the full query text, so its default is a complete
    ''' SELECT statement rather than a WHERE clause.
    ''' </summary>
    Public Function ReadPPPSTA(ByRef rdata() As FileFormat.CCCSTAxStructure, Optional ByVal whereinfo As String = "SELECT * FROM PPPSTA") As Integer
        ReadPPPSTA = LoadRecords("PPPSTA", whereinfo, rdata)
    End Function

    ''' <summary>
    ''' Inserts records 1 to UBound(wdata) into NNNSTA, one parameterized INSERT per record, and
    ''' returns 0 on success, an SQLite error code, or 10000. Slot 0 of wdata is never written.
    ''' </summary>
    Public Function WriteNNNSTA(wdata() As FileFormat.NNNSTAxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        Dim sqlstring As String

        Dim myStatus As Integer = 0
        ' When AutoAccess is off, the caller must already have the connection open, because table
        ' creation and the inserts go through _command.
        If Me.AutoAccess = True Then Me.Open()
        ' Table creation runs before the empty check, so even an empty call leaves NNNSTA in
        ' place. Its Boolean result is not checked, so a creation failure surfaces only at the
        ' first insert.
        Me.CreateNnnstaTable()
        ' Nothing, or an array holding only slot 0, returns 0 without calling UpdateJobInfo or
        ' WriteArrays.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If Me.AutoAccess = True Then
                Me.Close()
            End If
            WriteNNNSTA = myStatus
            Exit Function
        End If

        ' Each column name here pairs with the @ name in the same position of VALUES. A column
        ' added must also go into CreateNnnstaTable, the parameter block below and the Select Case
        ' in ReadNNNSTA.
        sqlstring = "INSERT INTO NNNSTA("
        sqlstring += "ID,"
        sqlstring += "Kai,"
        sqlstring += "Fugo,"
        sqlstring += "Pat,"
        sqlstring += "DX,"
        sqlstring += "DY,"
        sqlstring += "HH,"
        sqlstring += "SYUKEI,"
        sqlstring += "SYUXNUM,"
        sqlstring += "SYUYNUM,"
        sqlstring += "HOOPKEI,"
        sqlstring += "HOOPPIT,"
        sqlstring += "XBOLT_KEI,"
        sqlstring += "XBOLT_H,"
        sqlstring += "XBOLT_N,"
        sqlstring += "XBOLT_E,"
        sqlstring += "XBOLT_M,"
        sqlstring += "XBOLT_Level,"
        sqlstring += "XBOLT_PIT,"
        sqlstring += "YBOLT_KEI,"
        sqlstring += "YBOLT_H,"
        sqlstring += "YBOLT_N,"
        sqlstring += "YBOLT_E,"
        sqlstring += "YBOLT_M,"
        sqlstring += "YBOLT_Level,"
        sqlstring += "YBOLT_PIT,"
        sqlstring += "ActiveFlag)"
        sqlstring += " VALUES (  "
        sqlstring += "@ID,"
        sqlstring += "@Kai,"
        sqlstring += "@Fugo,"
        sqlstring += "@Pat,"
        sqlstring += "@DX,"
        sqlstring += "@DY,"
        sqlstring += "@HH,"
        sqlstring += "@SYUKEI,"
        sqlstring += "@SYUXNUM,"
        sqlstring += "@SYUYNUM,"
        sqlstring += "@HOOPKEI,"
        sqlstring += "@HOOPPIT,"
        sqlstring += "@XBOLT_KEI,"
        sqlstring += "@XBOLT_H,"
        sqlstring += "@XBOLT_N,"
        sqlstring += "@XBOLT_E,"
        sqlstring += "@XBOLT_M,"
        sqlstring += "@XBOLT_Level,"
        sqlstring += "@XBOLT_PIT,"

        sqlstring += "@YBOLT_KEI,"
        sqlstring += "@YBOLT_H,"
        sqlstring += "@YBOLT_N,"
        sqlstring += "@YBOLT_E,"
        sqlstring += "@YBOLT_M,"
        sqlstring += "@YBOLT_Level,"
        sqlstring += "@YBOLT_PIT,"

        sqlstring += "@ActiveFlag)"

        Try
            Dim i As Integer
            For i = 1 To UBound(wdata)
                ' Parameters.Add appends, so the collection is emptied for each record, or the
                ' second record would carry two sets of the same names.
                Me._command.Parameters.Clear()
                ' ID is the loop index, not a field of the record, so a row's ID is its position
                ' in wdata: wdata(3) is stored with ID 3. Because ID is the primary key, writing
                ' into a table that already holds those IDs throws an SQLiteException whose
                ' ErrorCode is returned.
                Me._command.Parameters.Add("@ID", Data.DbType.Int16).Value = i
                Me._command.Parameters.Add("@Kai", Data.DbType.Int16).Value = wdata(i).Kai
                Me._command.Parameters.Add("@Fugo", Data.DbType.String).Value = wdata(i).Fugo
                Me._command.Parameters.Add("@Pat", Data.DbType.String).Value = wdata(i).Pat

                Me._command.Parameters.Add("@DX", Data.DbType.Double).Value = wdata(i).DX
                Me._command.Parameters.Add("@DY", Data.DbType.Double).Value = wdata(i).DY

                Me._command.Parameters.Add("@HH", Data.DbType.Double).Value = wdata(i).HH
                Me._command.Parameters.Add("@SYUKEI", Data.DbType.String).Value = wdata(i).SYUKEI
                Me._command.Parameters.Add("@SYUXNUM", Data.DbType.Int16).Value = wdata(i).SYUXNUM
                Me._command.Parameters.Add("@SYUYNUM", Data.DbType.Int16).Value = wdata(i).SYUYNUM

                Me._command.Parameters.Add("@HOOPKEI", Data.DbType.String).Value = wdata(i).HOOPKEI
                Me._command.Parameters.Add("@HOOPPIT", Data.DbType.Double).Value = wdata(i).HOOPPIT

                ' The nested XBOLT and YBOLT structures are flattened into prefixed columns.
                ' ReadNNNSTA rebuilds them by the same column names.
                Me._command.Parameters.Add("@XBOLT_KEI", Data.DbType.Int16).Value = wdata(i).XBOLT.KEI
                Me._command.Parameters.Add("@XBOLT_H", Data.DbType.Double).Value = wdata(i).XBOLT.H
                Me._command.Parameters.Add("@XBOLT_N", Data.DbType.Int16).Value = wdata(i).XBOLT.N
                Me._command.Parameters.Add("@XBOLT_E", Data.DbType.Double).Value = wdata(i).XBOLT.E
                Me._command.Parameters.Add("@XBOLT_M", Data.DbType.Int16).Value = wdata(i).XBOLT.M
                Me._command.Parameters.Add("@XBOLT_Level", Data.DbType.Double).Value = wdata(i).XBOLT.Level
                Me._command.Parameters.Add("@XBOLT_PIT", Data.DbType.Double).Value = wdata(i).XBOLT.PIT

                Me._command.Parameters.Add("@YBOLT_KEI", Data.DbType.Int16).Value = wdata(i).YBOLT.KEI
                Me._command.Parameters.Add("@YBOLT_H", Data.DbType.Double).Value = wdata(i).YBOLT.H
                Me._command.Parameters.Add("@YBOLT_N", Data.DbType.Int16).Value = wdata(i).YBOLT.N
                Me._command.Parameters.Add("@YBOLT_E", Data.DbType.Double).Value = wdata(i).YBOLT.E
                Me._command.Parameters.Add("@YBOLT_M", Data.DbType.Int16).Value = wdata(i).YBOLT.M
                Me._command.Parameters.Add("@YBOLT_Level", Data.DbType.Double).Value = wdata(i).YBOLT.Level
                Me._command.Parameters.Add("@YBOLT_PIT", Data.DbType.Double).Value = wdata(i).YBOLT.PIT

                Me._command.Parameters.Add("@ActiveFlag", Data.DbType.Int16).Value = wdata(i).ActiveFlag
                ' CommandText is set again on each pass, although the text is the same each time.
                Me._command.CommandText = sqlstring

                ' ExecuteNonQuery gives the number of rows inserted. A positive count maps to 0
                ' and zero rows to 10000. Each record's result replaces the previous one, and an
                ' exception leaves the loop with earlier rows already inserted.
                myStatus = Me._command.ExecuteNonQuery()
                If myStatus > 0 Then
                    myStatus = 0
                ElseIf myStatus = 0 Then
                    myStatus = 10000
                End If
            Next i
        Catch ex As SQLite.SQLiteException
            ' The SQLite ErrorCode is returned as it is. _lastErrorMessage is set only for other
            ' exceptions.
            myStatus = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            myStatus = 10000
        End Try

        ' _succeeded is only cleared here and never set to True, so one failure stays recorded
        ' until other code resets it.
        If myStatus <> 0 Then
            _succeeded = False
        End If
        ' With AutoAccess on, the connection is closed before UpdateJobInfo and WriteArrays run.
        If Me.AutoAccess = True Then
            Me.Close()
        End If
        If myStatus = 0 Then
            Me.UpdateJobInfo()
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If
        WriteNNNSTA = myStatus
    End Function

    ''' <summary>
    ''' Reads NNNSTA into rdata from index 1 and returns 0, an SQLite error code, or 10000. Unlike
    ''' ReadPPPSTA it takes no query, so it always selects the whole table.
    ''' </summary>
    Public Function ReadNNNSTA(ByRef rdata() As FileFormat.NNNSTAxStructure) As Integer
        Dim sqlstring As String
        Dim i As Integer
        Dim j As Integer
        Dim myStatus As Integer = 0
        ' rdata holds only slot 0 whenever the method returns early.
        ReDim rdata(0)
        If Me.AutoAccess = True Then Me.Open()
        ' The table's row count sizes the array. An empty table returns 0, not 10000.
        Dim n As Integer = Me.GetRecordNumber("NNNSTA", "")
        If n < 1 Then
            If Me.AutoAccess = True Then
                Me.Close()
            End If
            ReadNNNSTA = 0
            Exit Function
        End If

        ' For example, 5 rows give rdata(0 To 5), with slots 1 to 5 each holding a new structure,
        ' so any field whose column is NULL keeps its default.
        ReDim rdata(n)
        For i = 1 To n
            rdata(i) = New FileFormat.NNNSTAxStructure
        Next i

        sqlstring = "SELECT * FROM NNNSTA"
        Try
            Me._command.CommandText = sqlstring
            Dim myReader As SQLiteDataReader
            myReader = Me._command.ExecuteReader()
            i = 1
            Do
                myReader.Read()
                If Not myReader.HasRows Then Exit Do
                ' Columns are matched by name, so their order in the table does not matter. ID has
                ' no case and is skipped, and NULL values leave the field untouched.
                For j = 0 To myReader.FieldCount - 1
                    If Not myReader.IsDBNull(j) Then
                        Dim FName As String
                        FName = myReader.GetName(j)

                        Select Case FName
                            Case "Kai"
                                ' Item returns Object. With Option Strict Off it is converted
                                ' implicitly to the field's type, and a value that cannot convert
                                ' throws and gives 10000.
                                rdata(i).Kai = myReader.Item("Kai")
                            Case "Fugo"
                                rdata(i).Fugo = myReader.Item("Fugo")
                            Case "Pat"
                                rdata(i).Pat = myReader.Item("Pat")


                            Case "DX"
                                rdata(i).DX = myReader.Item("DX")
                            Case "DY"
                                rdata(i).DY = myReader.Item("DY")

                            Case "HH"
                                rdata(i).HH = myReader.Item("HH")
                            Case "SYUKEI"
                                rdata(i).SYUKEI = myReader.Item("SYUKEI")
                            Case "SYUXNUM"
                                rdata(i).SYUXNUM = myReader.Item("SYUXNUM")
                            Case "SYUYNUM"
                                rdata(i).SYUYNUM = myReader.Item("SYUYNUM")

                            Case "HOOPKEI"
                                rdata(i).HOOPKEI = myReader.Item("HOOPKEI")
                            Case "HOOPPIT"
                                rdata(i).HOOPPIT = myReader.Item("HOOPPIT")

                            Case "XBOLT_KEI"
                                rdata(i).XBOLT.KEI = myReader.Item("XBOLT_KEI")
                            Case "XBOLT_H"
                                rdata(i).XBOLT.H = myReader.Item("XBOLT_H")
                            Case "XBOLT_N"
                                rdata(i).XBOLT.N = myReader.Item("XBOLT_N")
                            Case "XBOLT_E"
                                rdata(i).XBOLT.E = myReader.Item("XBOLT_E")

                            Case "XBOLT_M"
                                rdata(i).XBOLT.M = myReader.Item("XBOLT_M")
                            Case "XBOLT_Level"
                                rdata(i).XBOLT.Level = myReader.Item("XBOLT_Level")
                            Case "XBOLT_PIT"
                                rdata(i).XBOLT.PIT = myReader.Item("XBOLT_PIT")


                            Case "YBOLT_KEI"
                                rdata(i).YBOLT.KEI = myReader.Item("YBOLT_KEI")
                            Case "YBOLT_H"
                                rdata(i).YBOLT.H = myReader.Item("YBOLT_H")
                            Case "YBOLT_N"
                                rdata(i).YBOLT.N = myReader.Item("YBOLT_N")
                            Case "YBOLT_E"
                                rdata(i).YBOLT.E = myReader.Item("YBOLT_E")

                            Case "YBOLT_M"
                                rdata(i).YBOLT.M = myReader.Item("YBOLT_M")
                            Case "YBOLT_Level"
                                rdata(i).YBOLT.Level = myReader.Item("YBOLT_Level")
                            Case "YBOLT_PIT"
                                rdata(i).YBOLT.PIT = myReader.Item("YBOLT_PIT")

                            Case "ActiveFlag"
                                rdata(i).ActiveFlag = myReader.Item("ActiveFlag")


                        End Select
                    End If
                Next j
                i += 1
            Loop
            ' i ends one past the last filled slot, so i < 2 means the SELECT returned no row even
            ' though the count was positive. This case also gives 10000.
            If i < 2 Then
                myStatus = 10000
            End If
            myReader.Close()
        Catch ex As SQLite.SQLiteException
            myStatus = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            myStatus = 10000
        End Try

        If myStatus <> 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess = True Then Me.Close()
        ReadNNNSTA = myStatus
    End Function

    ''' <summary>
    ''' Creates NNNSTA if it is missing. It returns False only when the statement throws, and the
    ''' exception text is not kept.
    ''' </summary>
    Private Function CreateNnnstaTable() As Boolean
        Dim sqlstring As String
        Dim myStatus As Boolean = True

        '箇所データ
        sqlstring = "CREATE TABLE  IF NOT EXISTS NNNSTA( "
        ' IF NOT EXISTS leaves an existing table and its columns unchanged, so a column added here
        ' does not reach a file whose NNNSTA was created earlier.
        sqlstring += "ID" + " INTEGER(4) Primary Key,"
        ' SQLite does not enforce the sizes in type names such as INTEGER(3) or TEXT(32).
        sqlstring += "Kai" + " INTEGER(3) ,"
        sqlstring += "Fugo" + " TEXT(32) ,"
        sqlstring += "Pat" + " TEXT(2) ,"

        sqlstring += "DX" + " REAL ,"
        sqlstring += "DY" + " REAL ,"

        sqlstring += "HH" + " REAL ,"
        sqlstring += "SYUKEI" + " TEXT(3) ,"
        sqlstring += "SYUXNUM" + " INTEGER(4) ,"
        sqlstring += "SYUYNUM" + "  INTEGER(4) ,"

        sqlstring += "HOOPKEI" + " TEXT(3) ,"
        sqlstring += "HOOPPIT" + " REAL ,"

        sqlstring += "XBOLT_KEI" + " INTEGER(4) ,"
        sqlstring += "XBOLT_H" + " REAL ,"
        sqlstring += "XBOLT_N" + " INTEGER(4) ,"
        sqlstring += "XBOLT_E" + " REAL ,"
        sqlstring += "XBOLT_M" + " INTEGER(4) ,"
        sqlstring += "XBOLT_Level" + " REAL ,"
        sqlstring += "XBOLT_PIT" + " REAL ,"


        sqlstring += "YBOLT_KEI" + " INTEGER(4) ,"
        sqlstring += "YBOLT_H" + " REAL ,"
        sqlstring += "YBOLT_N" + " INTEGER(4) ,"
        sqlstring += "YBOLT_E" + " REAL ,"
        sqlstring += "YBOLT_M" + " INTEGER(4) ,"
        sqlstring += "YBOLT_Level" + " REAL ,"
        sqlstring += "YBOLT_PIT" + " REAL ,"

        sqlstring += "ActiveFlag INTEGER(1) )"

        Try
            Me._command.CommandText = sqlstring
            Dim result As Integer
            result = Me._command.ExecuteNonQuery()
            If result < 0 Then
                Me.ClearTable("")
            End If
        Catch ex As Exception
            myStatus = False
        End Try

        CreateNnnstaTable = myStatus
    End Function
    ''' <summary>
    ''' Follows the same flow as WriteNNNSTA, but for BPLSTA. It creates the table, returns 0 on
    ''' empty input, runs one parameterized INSERT per record from index 1, then calls UpdateJobInfo
    ''' and WriteArrays only on success.
    ''' </summary>
    Public Function WriteBPLSTA(wdata() As FileFormat.BPLSTAxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        Dim sqlstring As String

        Dim myStatus As Integer = 0
        If Me.AutoAccess = True Then Me.Open()
        ' Runs before the empty check, so BPLSTA exists after any call. Its result is not checked.
        Me.CreateBplstaTable()
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If Me.AutoAccess = True Then
                Me.Close()
            End If
            WriteBPLSTA = myStatus
            Exit Function
        End If

        sqlstring = "INSERT INTO BPLSTA("
        sqlstring += "ID,"
        sqlstring += "Kai,"
        sqlstring += "Fugo,"
        sqlstring += "Pat,"

        ' The Typ and Sibori columns are filled from the structure fields Type and ANKSB, so their
        ' names differ between table and structure.
        sqlstring += "Typ,"
        sqlstring += "TT,"
        sqlstring += "MM,"
        sqlstring += "LV,"
        sqlstring += "ANKDD,"
        sqlstring += "ANKMM,"
        sqlstring += "ANKLL,"

        sqlstring += "ANKE1,"
        sqlstring += "ANKE2,"
        sqlstring += "ANKN1,"
        sqlstring += "ANKN2,"
        sqlstring += "ANKL1,"
        sqlstring += "ANKL2,"
        sqlstring += "Sibori,"

        sqlstring += "ActiveFlag)"
        sqlstring += " VALUES (  "
        sqlstring += "@ID,"
        sqlstring += "@Kai,"
        sqlstring += "@Fugo,"
        sqlstring += "@Pat,"

        sqlstring += "@Typ,"
        sqlstring += "@TT,"
        sqlstring += "@MM,"
        sqlstring += "@LV,"
        sqlstring += "@ANKDD,"
        sqlstring += "@ANKMM,"
        sqlstring += "@ANKLL,"

        sqlstring += "@ANKE1,"
        sqlstring += "@ANKE2,"
        sqlstring += "@ANKN1,"
        sqlstring += "@ANKN2,"
        sqlstring += "@ANKL1,"
        sqlstring += "@ANKL2,"
        sqlstring += "@Sibori,"

        sqlstring += "@ActiveFlag)"

        Try
            Dim i As Integer
            For i = 1 To UBound(wdata)
                Me._command.Parameters.Clear()
                ' As in WriteNNNSTA, ID is the array position, so every call writes IDs 1 to
                ' UBound(wdata), and rows already stored under those IDs make the insert throw.
                Me._command.Parameters.Add("@ID", Data.DbType.Int16).Value = i
                Me._command.Parameters.Add("@Kai", Data.DbType.Int16).Value = wdata(i).Kai
                Me._command.Parameters.Add("@Fugo", Data.DbType.String).Value = wdata(i).Fugo
                Me._command.Parameters.Add("@Pat", Data.DbType.String).Value = wdata(i).Pat

                Me._command.Parameters.Add("@Typ", Data.DbType.String).Value = wdata(i).Type
                Me._command.Parameters.Add("@TT", Data.DbType.Double).Value = wdata(i).TT
                Me._command.Parameters.Add("@MM", Data.DbType.Int16).Value = wdata(i).MM
                Me._command.Parameters.Add("@LV", Data.DbType.Double).Value = wdata(i).LV
                Me._command.Parameters.Add("@ANKDD", Data.DbType.Int16).Value = wdata(i).ANKDD
                Me._command.Parameters.Add("@ANKMM", Data.DbType.Int16).Value = wdata(i).ANKMM
                Me._command.Parameters.Add("@ANKLL", Data.DbType.Int16).Value = wdata(i).ANKLL

                Me._command.Parameters.Add("@ANKE1", Data.DbType.Double).Value = wdata(i).ANKE1
                Me._command.Parameters.Add("@ANKE2", Data.DbType.Double).Value = wdata(i).ANKE2
                Me._command.Parameters.Add("@ANKN1", Data.DbType.Int16).Value = wdata(i).ANKN1
                Me._command.Parameters.Add("@ANKN2", Data.DbType.Int16).Value = wdata(i).ANKN2
                Me._command.Parameters.Add("@ANKL1", Data.DbType.Double).Value = wdata(i).ANKL1
                Me._command.Parameters.Add("@ANKL2", Data.DbType.Double).Value = wdata(i).ANKL2

                Me._command.Parameters.Add("@Sibori", Data.DbType.Double).Value = wdata(i).ANKSB

                Me._command.Parameters.Add("@ActiveFlag", Data.DbType.Int16).Value = wdata(i).ActiveFlag
                Me._command.CommandText = sqlstring

                ' A positive row count maps to 0 and zero rows to 10000. The last record's result
                ' is the one returned unless an exception ends the loop early.
                myStatus = Me._command.ExecuteNonQuery()
                If myStatus > 0 Then
                    myStatus = 0
                ElseIf myStatus = 0 Then
                    myStatus = 10000
                End If
            Next i
        Catch ex As SQLite.SQLiteException
            myStatus = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            myStatus = 10000
        End Try

        ' Both the SQLite error code and 10000 clear _succeeded. Neither sets it back.
        If myStatus <> 0 Then
            _succeeded = False
        End If
        If Me.AutoAccess = True Then
            Me.Close()
        End If
        If myStatus = 0 Then
            Me.UpdateJobInfo()
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If
        WriteBPLSTA = myStatus
    End Function

End Class
End Namespace
