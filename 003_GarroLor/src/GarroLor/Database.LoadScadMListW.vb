' Reads one row, chosen by its TblID, from one of two SQLite tables and copies its columns into
' the nested groups of a caller-supplied FileFormat.ScadMListWxStructure. The query runs on the
' class's shared _command, so it needs that command to have a usable connection, and it replaces
' whatever CommandText was set before. Each column is matched by its full name to one member,
' whose group and field follow the name's prefix and suffix. NULL and unlisted columns are left
' alone. The result is an integer code, not an exception: zero on success, 10000 when no row
' matches or a general error occurs, and SQLite's own code on database errors.
Imports SCLib4
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' foroutput is passed ByRef and written in place, so the caller sees every assignment made
    ''' before any failure. Members whose columns are NULL or absent keep the values the caller
    ''' passed in. ForTbl only switches which of the two tables is read.
    ''' </summary>
    Private Function LoadScadMListW(ByVal selecttable As Integer, ByRef foroutput As FileFormat.ScadMListWxStructure, Optional ByVal ForTbl As Boolean = False) As Integer
        ' Stays 0 unless a later step records a failure, so 0 is the success code returned at the
        ' end.
        Dim ErrorCode As Integer = 0
        Dim selectbase As String = ""
        Dim selectcommand As String = ""
        Dim wherecommand As String = ""
        Dim Reader As System.Data.SQLite.SQLiteDataReader = Nothing
        ' Set only once the reader reports rows; it decides between success and the 10000 "not
        ' found" code.
        Dim FoundOne As Boolean = False
        Dim i As Integer
        ' Both tables are queried with the same column mapping below, so they are expected to
        ' share column names.
        If ForTbl = True Then
            selectbase = "TblScadMlistW"
        Else
            selectbase = "ScadMlistW"

        End If
        ' selecttable is an Integer, so the concatenation produces a plain number, e.g.
        ' selecttable = 5 gives " WHERE TblID=5".
        wherecommand = " WHERE TblID=" & selecttable


        ' With ForTbl = True and selecttable = 5 this builds "Select * FROM TblScadMlistW WHERE
        ' TblID=5"; with ForTbl = False the table is ScadMlistW.
        selectcommand = "Select * FROM " & selectbase & wherecommand
        Try
            ' Overwrites the shared command text, so any other method that uses _command must set
            ' its own text before executing.
            _command.CommandText = selectcommand
            Reader = _command.ExecuteReader()
            ' Advances to the first matching row; the return value is not used, HasRows decides
            ' the outcome. Only this first row is read, and any further rows with the same TblID
            ' are ignored.
            Reader.Read()
            If Reader.HasRows Then
                ' Walks every column of the row by ordinal, so the order of columns in the table
                ' does not matter; the name lookup below decides where each value goes.
                For i = 0 To Reader.FieldCount - 1
                    ' Skipping NULLs keeps the caller's existing value for that member and also
                    ' avoids converting DBNull, which CInt and CDbl would reject with an
                    ' exception.
                    If Reader.IsDBNull(i) = False Then
                        ' The name comes from the result set's schema, so a column missing from
                        ' the table simply never appears here and its member stays unchanged.
                        Dim colname As String = Reader.GetName(i)
                        ' A column name with no matching Case falls through with no effect, so
                        ' extra columns in the table are tolerated. A value that cannot convert to
                        ' Double or Integer throws, which the general Catch turns into code 10000.
                        Select Case colname
                            Case "TblID"
                                ' Overwrites the caller's TblID with the stored one, which matches
                                ' selecttable because of the WHERE clause.
                                foroutput.TblID = CInt(Reader("TblID"))
                            Case "SCC_Wsun1"
                                ' Single-member groups: SCC, SPP, SGG, SCG, SBB and SCB each
                                ' receive only Wsun1 from this table.
                                foroutput.SCC.Wsun1 = CDbl(Reader("SCC_Wsun1"))
                            Case "SPP_Wsun1"
                                foroutput.SPP.Wsun1 = CDbl(Reader("SPP_Wsun1"))
                            Case "SGG_Wsun1"
                                foroutput.SGG.Wsun1 = CDbl(Reader("SGG_Wsun1"))
                            Case "SCG_Wsun1"
                                foroutput.SCG.Wsun1 = CDbl(Reader("SCG_Wsun1"))
                            Case "SBB_Wsun1"
                                foroutput.SBB.Wsun1 = CDbl(Reader("SBB_Wsun1"))
                            Case "SCB_Wsun1"
                                foroutput.SCB.Wsun1 = CDbl(Reader("SCB_Wsun1"))
                            Case "SCJ_Wsun1"
                                ' SCJ is filled from Wsun1 through Wsun18; for example column
                                ' "SCJ_Wsun7" lands in foroutput.SCJ.Wsun7.
                                foroutput.SCJ.Wsun1 = CDbl(Reader("SCJ_Wsun1"))
                            Case "SCJ_Wsun2"
                                foroutput.SCJ.Wsun2 = CDbl(Reader("SCJ_Wsun2"))
                            Case "SCJ_Wsun3"
                                foroutput.SCJ.Wsun3 = CDbl(Reader("SCJ_Wsun3"))
                            Case "SCJ_Wsun4"
                                foroutput.SCJ.Wsun4 = CDbl(Reader("SCJ_Wsun4"))
                            Case "SCJ_Wsun5"
                                foroutput.SCJ.Wsun5 = CDbl(Reader("SCJ_Wsun5"))
                            Case "SCJ_Wsun6"
                                foroutput.SCJ.Wsun6 = CDbl(Reader("SCJ_Wsun6"))
                            Case "SCJ_Wsun7"
                                foroutput.SCJ.Wsun7 = CDbl(Reader("SCJ_Wsun7"))
                            Case "SCJ_Wsun8"
                                foroutput.SCJ.Wsun8 = CDbl(Reader("SCJ_Wsun8"))
                            Case "SCJ_Wsun9"
                                foroutput.SCJ.Wsun9 = CDbl(Reader("SCJ_Wsun9"))
                            Case "SCJ_Wsun10"
                                foroutput.SCJ.Wsun10 = CDbl(Reader("SCJ_Wsun10"))
                            Case "SCJ_Wsun11"
                                foroutput.SCJ.Wsun11 = CDbl(Reader("SCJ_Wsun11"))
                            Case "SCJ_Wsun12"
                                foroutput.SCJ.Wsun12 = CDbl(Reader("SCJ_Wsun12"))
                            Case "SCJ_Wsun13"
                                foroutput.SCJ.Wsun13 = CDbl(Reader("SCJ_Wsun13"))
                            Case "SCJ_Wsun14"
                                foroutput.SCJ.Wsun14 = CDbl(Reader("SCJ_Wsun14"))
                            Case "SCJ_Wsun15"
                                foroutput.SCJ.Wsun15 = CDbl(Reader("SCJ_Wsun15"))
                            Case "SCJ_Wsun16"
                                foroutput.SCJ.Wsun16 = CDbl(Reader("SCJ_Wsun16"))
                            Case "SCJ_Wsun17"
                                foroutput.SCJ.Wsun17 = CDbl(Reader("SCJ_Wsun17"))
                            Case "SCJ_Wsun18"
                                foroutput.SCJ.Wsun18 = CDbl(Reader("SCJ_Wsun18"))
                            Case "SGJ_Wsun1"
                                ' SGJ reads Wsun1 through Wsun9 only; a column named SGJ_Wsun10
                                ' would hit no Case and be ignored.
                                foroutput.SGJ.Wsun1 = CDbl(Reader("SGJ_Wsun1"))
                            Case "SGJ_Wsun2"
                                foroutput.SGJ.Wsun2 = CDbl(Reader("SGJ_Wsun2"))
                            Case "SGJ_Wsun3"
                                foroutput.SGJ.Wsun3 = CDbl(Reader("SGJ_Wsun3"))
                            Case "SGJ_Wsun4"
                                foroutput.SGJ.Wsun4 = CDbl(Reader("SGJ_Wsun4"))
                            Case "SGJ_Wsun5"
                                foroutput.SGJ.Wsun5 = CDbl(Reader("SGJ_Wsun5"))
                            Case "SGJ_Wsun6"
                                foroutput.SGJ.Wsun6 = CDbl(Reader("SGJ_Wsun6"))
                            Case "SGJ_Wsun7"
                                foroutput.SGJ.Wsun7 = CDbl(Reader("SGJ_Wsun7"))
                            Case "SGJ_Wsun8"
                                foroutput.SGJ.Wsun8 = CDbl(Reader("SGJ_Wsun8"))
                            Case "SGJ_Wsun9"
                                foroutput.SGJ.Wsun9 = CDbl(Reader("SGJ_Wsun9"))


                            ' SLAB takes Wsun1 through Wsun8.
                            Case "SLAB_Wsun1"
                                foroutput.SLAB.Wsun1 = CDbl(Reader("SLAB_Wsun1"))
                            Case "SLAB_Wsun2"
                                foroutput.SLAB.Wsun2 = CDbl(Reader("SLAB_Wsun2"))
                            Case "SLAB_Wsun3"
                                foroutput.SLAB.Wsun3 = CDbl(Reader("SLAB_Wsun3"))
                            Case "SLAB_Wsun4"
                                foroutput.SLAB.Wsun4 = CDbl(Reader("SLAB_Wsun4"))
                            Case "SLAB_Wsun5"
                                foroutput.SLAB.Wsun5 = CDbl(Reader("SLAB_Wsun5"))
                            Case "SLAB_Wsun6"
                                foroutput.SLAB.Wsun6 = CDbl(Reader("SLAB_Wsun6"))
                            Case "SLAB_Wsun7"
                                foroutput.SLAB.Wsun7 = CDbl(Reader("SLAB_Wsun7"))
                            Case "SLAB_Wsun8"
                                foroutput.SLAB.Wsun8 = CDbl(Reader("SLAB_Wsun8"))


                            ' WALL takes Wsun1 through Wsun10.
                            Case "WALL_Wsun1"
                                foroutput.WALL.Wsun1 = CDbl(Reader("WALL_Wsun1"))
                            Case "WALL_Wsun2"
                                foroutput.WALL.Wsun2 = CDbl(Reader("WALL_Wsun2"))
                            Case "WALL_Wsun3"
                                foroutput.WALL.Wsun3 = CDbl(Reader("WALL_Wsun3"))
                            Case "WALL_Wsun4"
                                foroutput.WALL.Wsun4 = CDbl(Reader("WALL_Wsun4"))
                            Case "WALL_Wsun5"
                                foroutput.WALL.Wsun5 = CDbl(Reader("WALL_Wsun5"))
                            Case "WALL_Wsun6"
                                foroutput.WALL.Wsun6 = CDbl(Reader("WALL_Wsun6"))
                            Case "WALL_Wsun7"
                                foroutput.WALL.Wsun7 = CDbl(Reader("WALL_Wsun7"))
                            Case "WALL_Wsun8"
                                foroutput.WALL.Wsun8 = CDbl(Reader("WALL_Wsun8"))
                            Case "WALL_Wsun9"
                                foroutput.WALL.Wsun9 = CDbl(Reader("WALL_Wsun9"))
                            Case "WALL_Wsun10"
                                foroutput.WALL.Wsun10 = CDbl(Reader("WALL_Wsun10"))
                            ' KUI takes Wsun1 through Wsun8, and KUIS below takes Wsun1 through
                            ' Wsun7; the two prefixes are distinct Case labels, so neither group
                            ' receives the other's columns.
                            Case "KUI_Wsun1"
                                foroutput.KUI.Wsun1 = CDbl(Reader("KUI_Wsun1"))
                            Case "KUI_Wsun2"
                                foroutput.KUI.Wsun2 = CDbl(Reader("KUI_Wsun2"))
                            Case "KUI_Wsun3"
                                foroutput.KUI.Wsun3 = CDbl(Reader("KUI_Wsun3"))
                            Case "KUI_Wsun4"
                                foroutput.KUI.Wsun4 = CDbl(Reader("KUI_Wsun4"))
                            Case "KUI_Wsun5"
                                foroutput.KUI.Wsun5 = CDbl(Reader("KUI_Wsun5"))
                            Case "KUI_Wsun6"
                                foroutput.KUI.Wsun6 = CDbl(Reader("KUI_Wsun6"))
                            Case "KUI_Wsun7"
                                foroutput.KUI.Wsun7 = CDbl(Reader("KUI_Wsun7"))
                            Case "KUI_Wsun8"
                                foroutput.KUI.Wsun8 = CDbl(Reader("KUI_Wsun8"))
                            Case "BWW_Wsun1"
                                foroutput.BWW.Wsun1 = CDbl(Reader("BWW_Wsun1"))
                            Case "BWW_Wsun2"
                                foroutput.BWW.Wsun2 = CDbl(Reader("BWW_Wsun2"))
                            Case "BWW_Wsun3"
                                foroutput.BWW.Wsun3 = CDbl(Reader("BWW_Wsun3"))
                            Case "BWW_Wsun4"
                                foroutput.BWW.Wsun4 = CDbl(Reader("BWW_Wsun4"))
                            Case "BWW_Wsun5"
                                foroutput.BWW.Wsun5 = CDbl(Reader("BWW_Wsun5"))
                            Case "BWW_Wsun6"
                                foroutput.BWW.Wsun6 = CDbl(Reader("BWW_Wsun6"))
                            Case "BWW_Wsun7"
                                foroutput.BWW.Wsun7 = CDbl(Reader("BWW_Wsun7"))
                            Case "BWW_Wsun8"
                                foroutput.BWW.Wsun8 = CDbl(Reader("BWW_Wsun8"))
                            Case "BWW_Wsun9"
                                foroutput.BWW.Wsun9 = CDbl(Reader("BWW_Wsun9"))
                            Case "BWW_Wsun10"
                                foroutput.BWW.Wsun10 = CDbl(Reader("BWW_Wsun10"))
                            Case "KUIS_Wsun1"
                                foroutput.KUIS.Wsun1 = CDbl(Reader("KUIS_Wsun1"))
                            Case "KUIS_Wsun2"
                                foroutput.KUIS.Wsun2 = CDbl(Reader("KUIS_Wsun2"))
                            Case "KUIS_Wsun3"
                                foroutput.KUIS.Wsun3 = CDbl(Reader("KUIS_Wsun3"))
                            Case "KUIS_Wsun4"
                                foroutput.KUIS.Wsun4 = CDbl(Reader("KUIS_Wsun4"))
                            Case "KUIS_Wsun5"
                                foroutput.KUIS.Wsun5 = CDbl(Reader("KUIS_Wsun5"))
                            Case "KUIS_Wsun6"
                                foroutput.KUIS.Wsun6 = CDbl(Reader("KUIS_Wsun6"))
                            Case "KUIS_Wsun7"
                                foroutput.KUIS.Wsun7 = CDbl(Reader("KUIS_Wsun7"))
                            ' SBBSG and SCBSG each take Wsun1 through Wsun6.
                            Case "SBBSG_Wsun1"
                                foroutput.SBBSG.Wsun1 = CDbl(Reader("SBBSG_Wsun1"))
                            Case "SBBSG_Wsun2"
                                foroutput.SBBSG.Wsun2 = CDbl(Reader("SBBSG_Wsun2"))
                            Case "SBBSG_Wsun3"
                                foroutput.SBBSG.Wsun3 = CDbl(Reader("SBBSG_Wsun3"))
                            Case "SBBSG_Wsun4"
                                foroutput.SBBSG.Wsun4 = CDbl(Reader("SBBSG_Wsun4"))
                            Case "SBBSG_Wsun5"
                                foroutput.SBBSG.Wsun5 = CDbl(Reader("SBBSG_Wsun5"))
                            Case "SBBSG_Wsun6"
                                foroutput.SBBSG.Wsun6 = CDbl(Reader("SBBSG_Wsun6"))
                            Case "SCBSG_Wsun1"
                                foroutput.SCBSG.Wsun1 = CDbl(Reader("SCBSG_Wsun1"))
                            Case "SCBSG_Wsun2"
                                foroutput.SCBSG.Wsun2 = CDbl(Reader("SCBSG_Wsun2"))
                            Case "SCBSG_Wsun3"
                                foroutput.SCBSG.Wsun3 = CDbl(Reader("SCBSG_Wsun3"))
                            Case "SCBSG_Wsun4"
                                foroutput.SCBSG.Wsun4 = CDbl(Reader("SCBSG_Wsun4"))
                            Case "SCBSG_Wsun5"
                                foroutput.SCBSG.Wsun5 = CDbl(Reader("SCBSG_Wsun5"))
                            Case "SCBSG_Wsun6"
                                foroutput.SCBSG.Wsun6 = CDbl(Reader("SCBSG_Wsun6"))

                        End Select
                    End If
                Next i
                ' Marks success as soon as the reader has rows, even if every column was NULL and
                ' nothing was copied.
                FoundOne = True
            End If
            ' Closed here on the normal path so the shared command and connection are free for the
            ' next query; the Finally block only handles paths that skip this line.
            Reader.Close()

            ' An empty result is reported with the same code as a general failure, so callers
            ' cannot tell "no such TblID" from other non-SQLite errors by the code alone.
            If FoundOne = False Then
                ErrorCode = 10000
            End If

        Catch SQLexc As System.Data.SQLite.SQLiteException
            ' Passes SQLite's own error code through; this path does not update _lastErrorMessage,
            ' so that field may still hold an earlier message.
            ErrorCode = SQLexc.ErrorCode
        Catch generalexc As Exception
            ' Conversion failures and other non-SQLite errors land here, keeping their text for
            ' the caller in the shared _lastErrorMessage and returning 10000.
            _lastErrorMessage = generalexc.Message
            ErrorCode = 10000
        Finally
            ' Closes the reader when an exception skipped the normal Close, so it is not left open
            ' on the shared command; the IsClosed check avoids a second close after the normal
            ' path.
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try

        ' 0 means the row was found and copied; 10000 means no row or a general error; any other
        ' value is the SQLite error code.
        Return ErrorCode
    End Function

End Class
End Namespace
