' Stores and loads PPTHAI records, which are arrays of FileFormat.PPTHAIxStructure, in a SQLite
' table of the same name. Each nested member of the structure (Sigu, OffsetRC, AngleS, FugoPos)
' becomes its own column. WritePPTHAI and ReadPPTHAI both run statements on the shared _command.
' When AutoAccess is on they open and close the connection around their work; otherwise the caller
' must already hold it open. Both treat element 0 of the array as unused and work on indices 1 to
' UBound, return 0 on success and a nonzero status on failure, and clear _succeeded on failure.
' CreatePpthaiTable runs before any insert, so the table exists before rows are written.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Inserts elements 1 to UBound(wdata) as new rows, one INSERT per element. The result is 0 on
    ''' success, 10000 when an insert changes no row or a non-SQLite exception occurs, or the
    ''' SQLiteException's ErrorCode.
    ''' </summary>
    Public Function WritePPTHAI(ByVal wdata() As FileFormat.PPTHAIxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        WritePPTHAI = 0

        ' OrElse stops UBound from being called on Nothing. An array holding only element 0 has
        ' nothing to insert, but the table is still created. The function then returns 0 without
        ' touching _succeeded or calling UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            ' When AutoAccess is off, the caller must already have the connection open, because
            ' CreatePpthaiTable and the inserts use _command directly.
            If AutoAccess Then Open()
            CreatePpthaiTable()
            If AutoAccess Then Close()
            Exit Function
        End If

        If AutoAccess Then Open()
        ' The result of CreatePpthaiTable is ignored. If the table could not be created, the first
        ' insert fails and reports the error.
        CreatePpthaiTable()

        ' The column list and the placeholder list are built in the same order. Each @name must
        ' match a parameter added in the loop, and each column name must match one declared in
        ' CreatePpthaiTable.
        Dim sql As String
        sql = "INSERT INTO PPTHAI("
        sql = sql & "GID,"
        sql = sql & "TNodeID,"
        sql = sql & "BNodeID,"
        sql = sql & "Fugo,"
        sql = sql & "AngleRC,"
        sql = sql & "Sigu_T,"
        sql = sql & "Sigu_B,"
        sql = sql & "OffsetRC_TX,"
        sql = sql & "OffsetRC_TY,"
        sql = sql & "OffsetRC_TZ,"
        sql = sql & "OffsetRC_BX,"
        sql = sql & "OffsetRC_BY,"
        sql = sql & "OffsetRC_BZ,"
        sql = sql & "AngleS_X,"
        sql = sql & "AngleS_Y,"
        sql = sql & "FugoPos_FuseU_Flag,"
        sql = sql & "FugoPos_FuseU_Xpos,"
        sql = sql & "FugoPos_FuseU_Ypos,"
        sql = sql & "FugoPos_FuseD_Flag,"
        sql = sql & "FugoPos_FuseD_Xpos,"
        sql = sql & "FugoPos_FuseD_Ypos,"
        sql = sql & "FugoPos_JikuX_Flag,"
        sql = sql & "FugoPos_JikuX_Xpos,"
        sql = sql & "FugoPos_JikuX_Ypos,"
        sql = sql & "FugoPos_JikuY_Flag,"
        sql = sql & "FugoPos_JikuY_Xpos,"
        sql = sql & "FugoPos_JikuY_Ypos,"
        sql = sql & "GUID,"
        sql = sql & "AutoFlagT,"
        sql = sql & "AutoFlagB)"
        sql = sql & " VALUES (  "
        sql = sql & "@GID,"
        sql = sql & "@TNodeID,"
        sql = sql & "@BNodeID,"
        sql = sql & "@Fugo,"
        sql = sql & "@AngleRC,"
        sql = sql & "@Sigu_T,"
        sql = sql & "@Sigu_B,"
        sql = sql & "@OffsetRC_TX,"
        sql = sql & "@OffsetRC_TY,"
        sql = sql & "@OffsetRC_TZ,"
        sql = sql & "@OffsetRC_BX,"
        sql = sql & "@OffsetRC_BY,"
        sql = sql & "@OffsetRC_BZ,"
        sql = sql & "@AngleS_X,"
        sql = sql & "@AngleS_Y,"
        sql = sql & "@FugoPos_FuseU_Flag,"
        sql = sql & "@FugoPos_FuseU_Xpos,"
        sql = sql & "@FugoPos_FuseU_Ypos,"
        sql = sql & "@FugoPos_FuseD_Flag,"
        sql = sql & "@FugoPos_FuseD_Xpos,"
        sql = sql & "@FugoPos_FuseD_Ypos,"
        sql = sql & "@FugoPos_JikuX_Flag,"
        sql = sql & "@FugoPos_JikuX_Xpos,"
        sql = sql & "@FugoPos_JikuX_Ypos,"
        sql = sql & "@FugoPos_JikuY_Flag,"
        sql = sql & "@FugoPos_JikuY_Xpos,"
        sql = sql & "@FugoPos_JikuY_Ypos,"
        sql = sql & "@GUID,"
        sql = sql & "@AutoFlagT,"
        sql = sql & "@AutoFlagB)"

        Try

            Dim i As Integer
            ' Rows are inserted one at a time with no transaction in this method. If row 3 of 5
            ' throws, rows 1 and 2 stay in the table and rows 4 and 5 are not written.
            For i = 1 To UBound(wdata)

                ' The same _command object is reused for every row. Without clearing, each pass
                ' would pile another 30 parameters onto those left from the previous row.
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = wdata(i).GID
                _command.Parameters.Add("@TNodeID", System.Data.DbType.Int32).Value = wdata(i).TNodeID
                _command.Parameters.Add("@BNodeID", System.Data.DbType.Int32).Value = wdata(i).BNodeID
                _command.Parameters.Add("@Fugo", System.Data.DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@AngleRC", System.Data.DbType.Double).Value = wdata(i).AngleRC
                ' Sigu and the AutoFlag fields are sent as Int16 although their columns are
                ' declared with length 1. SQLite does not enforce declared lengths, so any Int16
                ' value is stored as given.
                _command.Parameters.Add("@Sigu_T", System.Data.DbType.Int16).Value = wdata(i).Sigu.T
                _command.Parameters.Add("@Sigu_B", System.Data.DbType.Int16).Value = wdata(i).Sigu.B
                _command.Parameters.Add("@OffsetRC_TX", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TX
                _command.Parameters.Add("@OffsetRC_TY", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TY
                _command.Parameters.Add("@OffsetRC_TZ", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TZ
                _command.Parameters.Add("@OffsetRC_BX", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BX
                _command.Parameters.Add("@OffsetRC_BY", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BY
                _command.Parameters.Add("@OffsetRC_BZ", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BZ
                _command.Parameters.Add("@AngleS_X", System.Data.DbType.Double).Value = wdata(i).AngleS.X
                _command.Parameters.Add("@AngleS_Y", System.Data.DbType.Double).Value = wdata(i).AngleS.Y
                ' The Flag members go into TEXT(1) columns as strings. A longer string is kept in
                ' full, because the length is not enforced.
                _command.Parameters.Add("@FugoPos_FuseU_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos
                _command.Parameters.Add("@GUID", System.Data.DbType.String).Value = wdata(i).GUID
                _command.Parameters.Add("@AutoFlagT", System.Data.DbType.Int16).Value = wdata(i).AutoFlagT
                _command.Parameters.Add("@AutoFlagB", System.Data.DbType.Int16).Value = wdata(i).AutoFlagB
                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of rows changed. A successful single-row
                ' INSERT gives 1, which maps to 0, while 0 rows maps to the generic failure 10000.
                WritePPTHAI = _command.ExecuteNonQuery
                If WritePPTHAI > 0 Then
                    WritePPTHAI = 0
                Else
                    WritePPTHAI = 10000
                End If
            Next
        Catch ex As SQLiteException
            ' An SQLite failure ends the loop and returns the library's error code instead of
            ' 10000. One example is a second element whose GID already exists, since GID is the
            ' primary key.
            WritePPTHAI = ex.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions record a message here; the SQLite branch keeps just the
            ' code.
            _lastErrorMessage = ex.Message
            WritePPTHAI = 10000
        End Try
        ' This method only clears _succeeded and never sets it back to True.
        If WritePPTHAI <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        ' UpdateJobInfo runs after the connection has been closed, and only when the final status
        ' is 0.
        If WritePPTHAI = 0 Then UpdateJobInfo()

    End Function


    ''' <summary>
    ''' Fills rdatas(1..n) from whereinfo. Because whereinfo is executed as a complete SQL statement
    ''' rather than a WHERE clause, a caller who wants to filter must pass the whole SELECT.
    ''' </summary>
    Public Function ReadPPTHAI(ByRef rdatas() As FileFormat.PPTHAIxStructure, Optional ByVal whereinfo As String = "SELECT * FROM PPTHAI") As Integer
        ReadPPTHAI = 0

        Dim dr As SQLite.SQLiteDataReader = Nothing

        ' With one unused element, an empty table gives the caller an array whose UBound is 0.
        ' WritePPTHAI treats that shape as nothing to write.
        ReDim rdatas(0)

        If AutoAccess Then Open()

        ' The array size comes from GetRecordNumber for PPTHAI, not from the query's own result. A
        ' query that returns more rows than this count would index past the array and end in the
        ' generic Exception branch with 10000. When the count is below 1, the function returns 0
        ' with no rows.
        Dim reccnt As Integer = GetRecordNumber("PPTHAI", "")
        If reccnt < 1 Then
            If AutoAccess Then Close()
            Exit Function
        End If

        ReDim rdatas(reccnt)

        Dim i As Integer
        ' Every element from 1 to reccnt gets a new instance before reading. Elements that no row
        ' fills therefore hold this fresh value.
        For i = 1 To reccnt
            rdatas(i) = New FileFormat.PPTHAIxStructure
        Next

        Try
            Me._command.CommandText = whereinfo
            dr = _command.ExecuteReader
            ' From here reccnt serves as the 1-based write index. After the loop it is one more
            ' than the number of rows read.
            reccnt = 1
            Do
                dr.Read()
                If dr.HasRows = False Then Exit Do
                ' Columns are matched by name rather than position, so any column order in the
                ' SELECT works. A column not listed below is ignored, and a NULL value leaves the
                ' field as constructed.
                For i = 0 To dr.FieldCount - 1
                    If dr.IsDBNull(i) = False Then
                        Select Case dr.GetName(i)
                        Case "GID"
                            ' With Option Strict Off, each dr(...) value is converted to the
                            ' field's type at run time. A value that cannot convert, such as text
                            ' in GID, throws and is caught below as a generic Exception that
                            ' returns 10000.
                            rdatas(reccnt).GID = dr("GID")
                        Case "TNodeID"
                            rdatas(reccnt).TNodeID = dr("TNodeID")
                        Case "BNodeID"
                            rdatas(reccnt).BNodeID = dr("BNodeID")
                        Case "Fugo"
                            rdatas(reccnt).Fugo = dr("Fugo")
                        Case "AngleRC"
                            rdatas(reccnt).AngleRC = dr("AngleRC")
                        Case "Sigu_T"
                            rdatas(reccnt).Sigu.T = dr("Sigu_T")
                        Case "Sigu_B"
                            rdatas(reccnt).Sigu.B = dr("Sigu_B")
                        Case "OffsetRC_TX"
                            rdatas(reccnt).OffsetRC.TX = dr("OffsetRC_TX")
                            ' YoriRC has no column of its own. Its X and Y are copied from
                            ' OffsetRC.TX and TY, so a query that omits those two columns leaves
                            ' YoriRC unset.
                            rdatas(reccnt).YoriRC.X = rdatas(reccnt).OffsetRC.TX
                        Case "OffsetRC_TY"
                            rdatas(reccnt).OffsetRC.TY = dr("OffsetRC_TY")
                            rdatas(reccnt).YoriRC.Y = rdatas(reccnt).OffsetRC.TY
                        Case "OffsetRC_TZ"
                            rdatas(reccnt).OffsetRC.TZ = dr("OffsetRC_TZ")
                        Case "OffsetRC_BX"
                            rdatas(reccnt).OffsetRC.BX = dr("OffsetRC_BX")
                        Case "OffsetRC_BY"
                            rdatas(reccnt).OffsetRC.BY = dr("OffsetRC_BY")
                        Case "OffsetRC_BZ"
                            rdatas(reccnt).OffsetRC.BZ = dr("OffsetRC_BZ")
                        Case "AngleS_X"
                            rdatas(reccnt).AngleS.X = dr("AngleS_X")
                        Case "AngleS_Y"
                            rdatas(reccnt).AngleS.Y = dr("AngleS_Y")
                        Case "FugoPos_FuseU_Flag"
                            rdatas(reccnt).FugoPos.FuseU.Flag = dr("FugoPos_FuseU_Flag")
                        Case "FugoPos_FuseU_Xpos"
                            rdatas(reccnt).FugoPos.FuseU.Xpos = dr("FugoPos_FuseU_Xpos")
                        Case "FugoPos_FuseU_Ypos"
                            rdatas(reccnt).FugoPos.FuseU.Ypos = dr("FugoPos_FuseU_Ypos")
                        Case "FugoPos_FuseD_Flag"
                            rdatas(reccnt).FugoPos.FuseD.Flag = dr("FugoPos_FuseD_Flag")
                        Case "FugoPos_FuseD_Xpos"
                            rdatas(reccnt).FugoPos.FuseD.Xpos = dr("FugoPos_FuseD_Xpos")
                        Case "FugoPos_FuseD_Ypos"
                            rdatas(reccnt).FugoPos.FuseD.Ypos = dr("FugoPos_FuseD_Ypos")
                        Case "FugoPos_JikuX_Flag"
                            rdatas(reccnt).FugoPos.JikuX.Flag = dr("FugoPos_JikuX_Flag")
                        Case "FugoPos_JikuX_Xpos"
                            rdatas(reccnt).FugoPos.JikuX.Xpos = dr("FugoPos_JikuX_Xpos")
                        Case "FugoPos_JikuX_Ypos"
                            rdatas(reccnt).FugoPos.JikuX.Ypos = dr("FugoPos_JikuX_Ypos")
                        Case "FugoPos_JikuY_Flag"
                            rdatas(reccnt).FugoPos.JikuY.Flag = dr("FugoPos_JikuY_Flag")
                        Case "FugoPos_JikuY_Xpos"
                            rdatas(reccnt).FugoPos.JikuY.Xpos = dr("FugoPos_JikuY_Xpos")
                        Case "FugoPos_JikuY_Ypos"
                            rdatas(reccnt).FugoPos.JikuY.Ypos = dr("FugoPos_JikuY_Ypos")
                        Case "GUID"
                            rdatas(reccnt).GUID = dr("GUID")
                        Case "AutoFlagT"
                            rdatas(reccnt).AutoFlagT = dr("AutoFlagT")
                        Case "AutoFlagB"
                            rdatas(reccnt).AutoFlagB = dr("AutoFlagB")
                        End Select
                    End If
                Next
                reccnt = reccnt + 1
            Loop
            ' Example: the table holds 3 rows and whereinfo selects WHERE GID = 7 with one match.
            ' rdatas gets UBound 3, element 1 is filled, reccnt ends at 2, and the result is 0.
            ' With no match reccnt stays 1 and the result is 10000, whereas an empty table returns
            ' 0 earlier.
            If reccnt < 2 Then
                ReadPPTHAI = 10000
            End If

            dr.Close()
        Catch ex As SQLiteException
            ReadPPTHAI = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadPPTHAI = 10000
        Finally
            ' If an exception interrupts the loop, this closes the reader so it is not left open
            ' on the shared command before Close runs.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        If ReadPPTHAI <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

    End Function


    ''' <summary>
    ''' Creates PPTHAI when it is absent; IF NOT EXISTS leaves an existing table and its rows
    ''' untouched. It returns False only when executing the statement throws, and the exception
    ''' itself is discarded.
    ''' </summary>
    Private Function CreatePpthaiTable() As Boolean
        CreatePpthaiTable = True
        Dim sql As String
        sql = "CREATE TABLE  If Not EXISTS PPTHAI( "
        ' Because GID is the primary key, two elements with the same GID cannot both be stored,
        ' and the second insert fails in WritePPTHAI.
        sql = sql & "GID Integer(8) Primary Key,"
        sql = sql & "TNodeID Integer(8) ,"
        sql = sql & "BNodeID Integer(8) ,"
        ' SQLite does not enforce lengths such as TEXT(32) or Integer(8). Only the type name
        ' counts, setting the column's affinity, so longer strings and larger numbers are stored
        ' unchanged.
        sql = sql & "Fugo TEXT(32) ,"
        sql = sql & "AngleRC REAL ,"
        sql = sql & "Sigu_T Integer(1) ,"
        sql = sql & "Sigu_B Integer(1) ,"
        sql = sql & "OffsetRC_TX REAL ,"
        sql = sql & "OffsetRC_TY REAL ,"
        sql = sql & "OffsetRC_TZ REAL ,"
        sql = sql & "OffsetRC_BX REAL ,"
        sql = sql & "OffsetRC_BY REAL ,"
        sql = sql & "OffsetRC_BZ REAL ,"
        sql = sql & "AngleS_X REAL ,"
        sql = sql & "AngleS_Y REAL ,"
        sql = sql & "FugoPos_FuseU_Flag TEXT(1) ,"
        sql = sql & "FugoPos_FuseU_Xpos REAL ,"
        sql = sql & "FugoPos_FuseU_Ypos REAL ,"
        sql = sql & "FugoPos_FuseD_Flag TEXT(1) ,"
        sql = sql & "FugoPos_FuseD_Xpos REAL ,"
        sql = sql & "FugoPos_FuseD_Ypos REAL ,"
        sql = sql & "FugoPos_JikuX_Flag TEXT(1) ,"
        sql = sql & "FugoPos_JikuX_Xpos REAL ,"
        sql = sql & "FugoPos_JikuX_Ypos REAL ,"
        sql = sql & "FugoPos_JikuY_Flag TEXT(1) ,"
        sql = sql & "FugoPos_JikuY_Xpos REAL ,"
        sql = sql & "FugoPos_JikuY_Ypos REAL ,"
        sql = sql & "GUID TEXT(32),"
        sql = sql & "AutoFlagT INTEGER(1),"
        ' The column names and their order must stay in step with the INSERT in WritePPTHAI and
        ' the Select Case in ReadPPTHAI. A column added here but not there is either never written
        ' or ignored when read.
        sql = sql & "AutoFlagB INTEGER(1))"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("PPTHAI")
            End If
        Catch ex As Exception
            CreatePpthaiTable = False
        End Try

    End Function

End Class
End Namespace
