' Saves and loads the rows of an SQLite table named SCCSIGD as arrays of
' FileFormat.SCCSIGDxStructure. Both methods treat the array as 1-based and leave element 0
' unused. WriteSCCSIGD makes sure the table exists, then runs one parameterized INSERT per element
' on the shared _command, and on success calls UpdateJobInfo and WriteArrays. ReadSCCSIGD sizes
' the array from a record count, then fills elements in reader order by matching column names. In
' AutoAccess mode each method opens the connection first and closes it afterwards; on failure each
' clears _succeeded and returns an error code.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4


Namespace GarroLor
Partial Public Class Database


    ' Public Write Functions

    Public Function WriteSCCSIGD(ByVal SCCSIGDdata() As FileFormat.SCCSIGDxStructure) As Integer

        ' errn is the return code: 0 means success, a SQLite ErrorCode means a database failure,
        ' and 10000 means any other exception, whose text goes to _lastErrorMessage.
        Dim errn As Integer = 0
        Dim sql As String

        ' The connection is opened before CreateSigdTable, so the table is created even when there
        ' is nothing to insert.
        If AutoAccess Then Open()
        CreateSigdTable()

        ' Element 0 is never written, so UBound below 1 means no data. For example, an array made
        ' by ReDim x(0) returns 0 without inserting, and UpdateJobInfo and WriteArrays are
        ' skipped.
        If SCCSIGDdata Is Nothing OrElse UBound(SCCSIGDdata) < 1 Then
            If AutoAccess Then Close()
            WriteSCCSIGD = errn
            Return WriteSCCSIGD
        End If

        Dim i As Integer

        ' The column list and the @ placeholders below must match the parameters added in the
        ' loop, by name and by position. Nothing deletes existing rows first, so each call adds to
        ' the table.
        sql = "INSERT INTO SCCSIGD("
        sql += "X,"
        sql += "Y,"
        sql += "Z,"
        sql += "Pat,"
        sql += "TOSI,"
        sql += "Ghou,"
        sql += "SJIN,"
        sql += "TPTp,"
        sql += "TpTT,"
        sql += "TPMM,"
        sql += "HU,"
        sql += "HL,"
        sql += "P1F,"
        sql += "P1TT,"
        sql += "P1MM,"
        sql += "P1PU,"
        sql += "P1PL,"
        sql += "P2XTT,"
        sql += "P2XMM,"
        sql += "P2YTT,"
        sql += "P2YMM,"
        sql += "SFTp,"
        sql += "SFMM,"
        sql += "SFXW,"
        sql += "SFYW,"
        sql += "SFR,"
        sql += "SFE,"
        sql += "SDa,"
        sql += "SDb,"
        sql += "SDc,"
        sql += "SDd,"
        sql += "SDe,"
        sql += "SDf,"
        sql += "SDg,"
        sql += "SDh,"
        sql += "SDMM,"
        sql += "SFXTT,"
        sql += "SFXMM,"
        sql += "SFYTT,"
        sql += "SFYMM,"
        sql += "GUID)"

        sql += " VALUES (  "
        sql += "@X,"
        sql += "@Y,"
        sql += "@Z,"
        sql += "@Pat,"
        sql += "@TOSI,"
        sql += "@Ghou,"
        sql += "@SJIN,"
        sql += "@TPTp,"
        sql += "@TpTT,"
        sql += "@TPMM,"
        sql += "@HU,"
        sql += "@HL,"
        sql += "@P1F,"
        sql += "@P1TT,"
        sql += "@P1MM,"
        sql += "@P1PU,"
        sql += "@P1PL,"
        sql += "@P2XTT,"
        sql += "@P2XMM,"
        sql += "@P2YTT,"
        sql += "@P2YMM,"
        sql += "@SFTp,"
        sql += "@SFMM,"
        sql += "@SFXW,"
        sql += "@SFYW,"
        sql += "@SFR,"
        sql += "@SFE,"
        sql += "@SDa,"
        sql += "@SDb,"
        sql += "@SDc,"
        sql += "@SDd,"
        sql += "@SDe,"
        sql += "@SDf,"
        sql += "@SDg,"
        sql += "@SDh,"
        sql += "@SDMM,"
        sql += "@SFXTT,"
        sql += "@SFXMM,"
        sql += "@SFYTT,"
        sql += "@SFYMM,"
        sql += "@GUID)"

        Try

            ' The loop starts at 1 to match the 1-based layout; element 0 is skipped.
            For i = 1 To UBound(SCCSIGDdata)

                ' The same _command is reused for every row, so the parameters from the previous
                ' row are cleared first; otherwise names such as @X would be added twice.
                _command.Parameters.Clear()
                _command.Parameters.Add("@X", DbType.Int16).Value = SCCSIGDdata(i).X
                _command.Parameters.Add("@Y", DbType.Int16).Value = SCCSIGDdata(i).Y
                _command.Parameters.Add("@Z", DbType.Int16).Value = SCCSIGDdata(i).Z
                _command.Parameters.Add("@Pat", DbType.String).Value = SCCSIGDdata(i).Pat
                _command.Parameters.Add("@TOSI", DbType.Int16).Value = SCCSIGDdata(i).TOSI
                _command.Parameters.Add("@Ghou", DbType.Int16).Value = SCCSIGDdata(i).Ghou
                _command.Parameters.Add("@SJIN", DbType.Int16).Value = SCCSIGDdata(i).SJIN
                _command.Parameters.Add("@TPTp", DbType.Int16).Value = SCCSIGDdata(i).TPTp
                _command.Parameters.Add("@TpTT", DbType.Double).Value = SCCSIGDdata(i).TpTT
                _command.Parameters.Add("@TPMM", DbType.Int16).Value = SCCSIGDdata(i).TPMM
                _command.Parameters.Add("@HU", DbType.Double).Value = SCCSIGDdata(i).HU
                _command.Parameters.Add("@HL", DbType.Double).Value = SCCSIGDdata(i).HL
                _command.Parameters.Add("@P1F", DbType.String).Value = SCCSIGDdata(i).P1F
                _command.Parameters.Add("@P1TT", DbType.Double).Value = SCCSIGDdata(i).P1TT
                _command.Parameters.Add("@P1MM", DbType.Int16).Value = SCCSIGDdata(i).P1MM
                _command.Parameters.Add("@P1PU", DbType.Double).Value = SCCSIGDdata(i).P1PU
                _command.Parameters.Add("@P1PL", DbType.Double).Value = SCCSIGDdata(i).P1PL
                _command.Parameters.Add("@P2XTT", DbType.Double).Value = SCCSIGDdata(i).P2XTT
                _command.Parameters.Add("@P2XMM", DbType.Int16).Value = SCCSIGDdata(i).P2XMM
                _command.Parameters.Add("@P2YTT", DbType.Double).Value = SCCSIGDdata(i).P2YTT
                _command.Parameters.Add("@P2YMM", DbType.Int16).Value = SCCSIGDdata(i).P2YMM
                _command.Parameters.Add("@SFTp", DbType.Int16).Value = SCCSIGDdata(i).SFTp
                _command.Parameters.Add("@SFMM", DbType.Int16).Value = SCCSIGDdata(i).SFMM
                _command.Parameters.Add("@SFXW", DbType.Double).Value = SCCSIGDdata(i).SFXW
                _command.Parameters.Add("@SFYW", DbType.Double).Value = SCCSIGDdata(i).SFYW
                _command.Parameters.Add("@SFR", DbType.Double).Value = SCCSIGDdata(i).SFR
                _command.Parameters.Add("@SFE", DbType.Double).Value = SCCSIGDdata(i).SFE
                ' Properties SpanDistanceA to SpanDistanceH are stored in columns SDa to SDh, and
                ' ReadSCCSIGD maps them back the same way.
                _command.Parameters.Add("@SDa", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceA
                _command.Parameters.Add("@SDb", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceB
                _command.Parameters.Add("@SDc", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceC
                _command.Parameters.Add("@SDd", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceD
                _command.Parameters.Add("@SDe", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceE
                _command.Parameters.Add("@SDf", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceF
                _command.Parameters.Add("@SDg", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceG
                _command.Parameters.Add("@SDh", DbType.Double).Value = SCCSIGDdata(i).SpanDistanceH
                _command.Parameters.Add("@SDMM", DbType.Int16).Value = SCCSIGDdata(i).SDMM
                _command.Parameters.Add("@SFXTT", DbType.Double).Value = SCCSIGDdata(i).SFXTT
                _command.Parameters.Add("@SFXMM", DbType.Int16).Value = SCCSIGDdata(i).SFXMM
                _command.Parameters.Add("@SFYTT", DbType.Double).Value = SCCSIGDdata(i).SFYTT
                _command.Parameters.Add("@SFYMM", DbType.Int16).Value = SCCSIGDdata(i).SFYMM
                _command.Parameters.Add("@GUID", DbType.String).Value = SCCSIGDdata(i).GUID

                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of rows affected, 1 for a normal insert. Any
                ' positive count is turned back into 0 so that errn keeps meaning "no error" for
                ' the next row and at the end.
                errn = _command.ExecuteNonQuery()
                If errn > 0 Then
                    errn = 0
                End If

            Next

        Catch err As SQLiteException
            ' An exception ends the loop at the failing row. Rows executed before it are not
            ' rolled back here.
            errn = err.ErrorCode
        Catch exn As System.Exception
            _lastErrorMessage = exn.Message
            ' 10000 marks a non-SQLite failure; the caller can read the reason from
            ' _lastErrorMessage.
            errn = 10000
        End Try

        If errn <> 0 Then
            ' This method only ever clears _succeeded; it never sets it back to True.
            _succeeded = False
        End If

        ' The connection is closed before the follow-up calls, so in AutoAccess mode UpdateJobInfo
        ' and WriteArrays run with it closed.
        If AutoAccess Then Close()

        ' The follow-up work runs only when every insert succeeded.
        If errn = 0 Then
            UpdateJobInfo()
            ' The development flag decides the argument passed to WriteArrays: False when
            ' StaChangePolyCalc1 is set, True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        WriteSCCSIGD = errn

    End Function

    ''' <summary>
    ''' The caller's array is replaced on every call. On return it holds one element per record at
    ''' indexes 1 to n, and index 0 is unused.
    ''' </summary>
    Public Function ReadSCCSIGD(ByRef SCCSIGDdata() As FileFormat.SCCSIGDxStructure) As Integer

        Dim errn As Integer = 0
        Dim i As Integer
        Dim sql As String
        Dim rs As SQLiteDataReader = Nothing
        Dim FieldName As String
        Dim rc As Integer

        ' Resetting to a single slot first means an empty table or an early exit still hands back
        ' a valid array with UBound 0.
        ReDim SCCSIGDdata(0)

        '----------------------------------------------------------------------------
        ' Open database if in autoaccess mode
        '----------------------------------------------------------------------------
        If AutoAccess Then Open()

        ' The record count from GetRecordNumber, with an empty filter, sizes the array. A count
        ' below 1 returns 0, which is success with no rows, not an error.
        rc = GetRecordNumber("SCCSIGD", "")
        If rc < 1 Then
            If AutoAccess Then Close()
            ReadSCCSIGD = 0
            Exit Function
        End If

        ' Each slot from 1 to rc gets a fresh structure. Columns that are NULL or missing
        ' therefore keep that structure's default values.
        ReDim SCCSIGDdata(rc)
        For i = 1 To rc
            SCCSIGDdata(i) = New FileFormat.SCCSIGDxStructure
        Next

        ' SELECT * gives no fixed column order, so the loop below matches each column by name
        ' instead of by position.
        sql = "SELECT * FROM SCCSIGD"

        Try
            _command.CommandText = sql
            rs = _command.ExecuteReader()
            ' rc is reused here as the write index. With 3 records and 3 rows read, rows go to
            ' indexes 1, 2 and 3, and rc ends at 4.
            rc = 1
            Do
                ' The loop stops when HasRows reports false after a Read; the Boolean returned by
                ' Read is not checked.
                rs.Read()
                If Not rs.HasRows Then Exit Do
                For i = 0 To rs.FieldCount - 1
                    ' NULL columns are skipped, which leaves that field at its default.
                    If Not rs.IsDBNull(i) Then
                        FieldName = rs.GetName(i)
                        ' A column name not listed here is ignored, so extra columns in the table
                        ' do no harm.
                        Select Case FieldName
                            Case "X"
                                ' With Option Strict Off, each rs.Item value is converted to the
                                ' field's type at run time. A value that cannot be converted
                                ' throws an exception, which the generic handler turns into 10000.
                                SCCSIGDdata(rc).X = rs.Item("X")
                            Case "Y"
                                SCCSIGDdata(rc).Y = rs.Item("Y")
                            Case "Z"
                                SCCSIGDdata(rc).Z = rs.Item("Z")
                            Case "Pat"
                                SCCSIGDdata(rc).Pat = rs.Item("Pat")
                            Case "TOSI"
                                SCCSIGDdata(rc).TOSI = rs.Item("TOSI")
                            Case "Ghou"
                                SCCSIGDdata(rc).Ghou = rs.Item("Ghou")
                            Case "SJIN"
                                SCCSIGDdata(rc).SJIN = rs.Item("SJIN")
                            Case "TPTp"
                                SCCSIGDdata(rc).TPTp = rs.Item("TPTp")
                            Case "TpTT"
                                SCCSIGDdata(rc).TpTT = rs.Item("TpTT")
                            Case "TPMM"
                                SCCSIGDdata(rc).TPMM = rs.Item("TPMM")
                            Case "HU"
                                SCCSIGDdata(rc).HU = rs.Item("HU")
                            Case "HL"
                                SCCSIGDdata(rc).HL = rs.Item("HL")
                            Case "P1F"
                                SCCSIGDdata(rc).P1F = rs.Item("P1F")
                            Case "P1TT"
                                SCCSIGDdata(rc).P1TT = rs.Item("P1TT")
                            Case "P1MM"
                                SCCSIGDdata(rc).P1MM = rs.Item("P1MM")
                            Case "P1PU"
                                SCCSIGDdata(rc).P1PU = rs.Item("P1PU")
                            Case "P1PL"
                                SCCSIGDdata(rc).P1PL = rs.Item("P1PL")
                            Case "P2XTT"
                                SCCSIGDdata(rc).P2XTT = rs.Item("P2XTT")
                            Case "P2XMM"
                                SCCSIGDdata(rc).P2XMM = rs.Item("P2XMM")
                            Case "P2YTT"
                                SCCSIGDdata(rc).P2YTT = rs.Item("P2YTT")
                            Case "P2YMM"
                                SCCSIGDdata(rc).P2YMM = rs.Item("P2YMM")
                            Case "SFTp"
                                SCCSIGDdata(rc).SFTp = rs.Item("SFTp")
                            Case "SFMM"
                                SCCSIGDdata(rc).SFMM = rs.Item("SFMM")
                            Case "SFXW"
                                SCCSIGDdata(rc).SFXW = rs.Item("SFXW")
                            Case "SFYW"
                                SCCSIGDdata(rc).SFYW = rs.Item("SFYW")
                            Case "SFR"
                                SCCSIGDdata(rc).SFR = rs.Item("SFR")
                            Case "SFE"
                                SCCSIGDdata(rc).SFE = rs.Item("SFE")
                            Case "SDa"
                                ' Column SDa fills SpanDistanceA, matching the write mapping; SDb
                                ' to SDh follow the same pattern.
                                SCCSIGDdata(rc).SpanDistanceA = rs.Item("SDa")
                            Case "SDb"
                                SCCSIGDdata(rc).SpanDistanceB = rs.Item("SDb")
                            Case "SDc"
                                SCCSIGDdata(rc).SpanDistanceC = rs.Item("SDc")
                            Case "SDd"
                                SCCSIGDdata(rc).SpanDistanceD = rs.Item("SDd")
                            Case "SDe"
                                SCCSIGDdata(rc).SpanDistanceE = rs.Item("SDe")
                            Case "SDf"
                                SCCSIGDdata(rc).SpanDistanceF = rs.Item("SDf")
                            Case "SDg"
                                SCCSIGDdata(rc).SpanDistanceG = rs.Item("SDg")
                            Case "SDh"
                                SCCSIGDdata(rc).SpanDistanceH = rs.Item("SDh")
                            Case "SDMM"
                                SCCSIGDdata(rc).SDMM = rs.Item("SDMM")
                            Case "SFXTT"
                                SCCSIGDdata(rc).SFXTT = rs.Item("SFXTT")
                            Case "SFXMM"
                                SCCSIGDdata(rc).SFXMM = rs.Item("SFXMM")
                            Case "SFYTT"
                                SCCSIGDdata(rc).SFYTT = rs.Item("SFYTT")
                            Case "SFYMM"
                                SCCSIGDdata(rc).SFYMM = rs.Item("SFYMM")
                            Case "GUID"
                                SCCSIGDdata(rc).GUID = rs.Item("GUID")
                        End Select
                    End If
                Next
                ' The index moves on only after all columns of the current row are copied.
                rc = rc + 1
            Loop

            ' If rc is still 1, no row was copied even though the count was at least 1. This is
            ' reported as 10000, and no message is set.
            If rc < 2 Then errn = 10000

            ' On the normal path the reader is closed here. The Finally block closes it when an
            ' exception skipped this line.
            rs.Close()

        Catch err As SQLiteException
            errn = err.ErrorCode
        Catch exn As System.Exception
            _lastErrorMessage = exn.Message
            errn = 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try

        ' As in the write method, _succeeded is only cleared on error, never reset to True.
        If errn <> 0 Then _succeeded = False

        ' The reader is closed before the AutoAccess connection is closed.
        If AutoAccess Then Close()

        ' A non-zero result can come with a partly filled array; slots past the last row read stay
        ' at their defaults.
        ReadSCCSIGD = errn

    End Function

End Class
End Namespace
