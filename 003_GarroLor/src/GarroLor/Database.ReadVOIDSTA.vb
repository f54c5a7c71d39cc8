' Loads every row of the VOIDSTA table into an array of VOIDSTAxStructure records, one record per
' row, copying each non-null column into a field chosen by column name. When AutoAccess is set,
' the method opens and closes the connection itself. It counts the rows first with GetRecordNumber
' to size the array, then reads them through the shared _command object. Records are stored from
' index 1 upward, and index 0 is left as a placeholder. Failures come back as an integer code and
' also clear _succeeded, and general exceptions leave their text in _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns 0 when rows were read or the table is empty. It returns SQLite's error code on an
    ''' SQLiteException, and 10000 on any other exception or when no row was stored. rdata is always
    ''' replaced, so any array the caller passed in is discarded.
    ''' </summary>
    Public Function ReadVOIDSTA(ByRef rdata() As FileFormat.VOIDSTAxStructure) As Integer

        Dim err As Integer = 0

        ' Resetting first means the early return for an empty table hands back a one-element array
        ' rather than the caller's previous data.
        ReDim rdata(0)

        ' With AutoAccess the method owns the connection for its whole run; both exit paths below
        ' pair this with Close.
        If AutoAccess Then
            Open()
        End If

        Dim i As Integer
        ' The count decides the array size up front, so rows are not appended dynamically; the
        ' read loop below relies on it matching the SELECT.
        Dim rcnt As Integer = GetRecordNumber("VOIDSTA", "")
        ' An empty table returns 0, the same code as success; callers can tell the cases apart
        ' only because rdata then has just slot 0.
        If rcnt < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return 0
        Else
            ' ReDim takes an upper bound, so this gives rcnt+1 slots. For example, rcnt = 3 gives
            ' rdata(0..3); records go into 1..3 and slot 0 stays unused.
            ReDim rdata(rcnt)
        End If

        Dim rd As SQLiteDataReader = Nothing
        ' Every slot, including 0, gets a fresh instance, so the field assignments below never
        ' touch an empty element and null columns keep the constructor's defaults.
        For i = 0 To rcnt
            rdata(i) = New FileFormat.VOIDSTAxStructure
        Next

        Dim sqlstr As String = "SELECT * FROM VOIDSTA"

        Try
            ' Uses the class-level _command, so the connection must already be open here, either
            ' by Open above or by the caller when AutoAccess is off.
            _command.CommandText = sqlstr
            rd = _command.ExecuteReader()
            ' Writing starts at 1 to match the layout above. If the query returns more rows than
            ' rcnt, rdata(i) passes the array bound and the exception falls into the general Catch
            ' as 10000.
            i = 1
            Do
                ' The Boolean that Read returns is not used; the loop's exit test is HasRows
                ' instead.
                rd.Read()
                If Not rd.HasRows Then
                    Exit Do
                End If

                Dim j As Integer
                ' Columns are matched by name rather than by position, so column order in the
                ' table does not matter, and columns without a Case are skipped silently.
                For j = 0 To rd.FieldCount - 1
                    ' DBNull columns are skipped, leaving the field at whatever the constructor
                    ' set.
                    If Not rd.IsDBNull(j) Then
                        ' CStr, CDbl and CInt convert loosely under Option Strict Off; a value
                        ' that cannot be converted throws and ends up in the general Catch with
                        ' code 10000.
                        Select Case rd.GetName(j)
                            Case "Fugo"
                                rdata(i).Fugo = CStr(rd("Fugo"))
                            Case "HATU"
                                rdata(i).HATU = CDbl(rd("HATU"))
                            Case "HTyp"
                                rdata(i).HeadType = CStr(rd("HTyp"))
                            Case "VPAT"
                                rdata(i).VPAT = CStr(rd("VPAT"))
                            Case "VBBB"
                                rdata(i).VoidWidthB = CDbl(rd("VBBB"))
                            Case "VDDD"
                                rdata(i).VoidDepthD = CDbl(rd("VDDD"))
                            Case "VPIT"
                                rdata(i).VPIT = CDbl(rd("VPIT"))
                            Case "SEUS_NUM1"
                                rdata(i).SEUS.NUM1 = CInt(rd("SEUS_NUM1"))
                            Case "SEUS_KEI1"
                                rdata(i).SEUS.KEI1 = CStr(rd("SEUS_KEI1"))
                            Case "SEUS_NUM2"
                                rdata(i).SEUS.NUM2 = CInt(rd("SEUS_NUM2"))
                            Case "SEUS_KEI2"
                                rdata(i).SEUS.KEI2 = CStr(rd("SEUS_KEI2"))
                            Case "SEDS_NUM1"
                                rdata(i).SEDS.NUM1 = CInt(rd("SEDS_NUM1"))
                            Case "SEDS_KEI1"
                                rdata(i).SEDS.KEI1 = CStr(rd("SEDS_KEI1"))
                            Case "SEDS_NUM2"
                                rdata(i).SEDS.NUM2 = CInt(rd("SEDS_NUM2"))
                            Case "SEDS_KEI2"
                                rdata(i).SEDS.KEI2 = CStr(rd("SEDS_KEI2"))
                            Case "SEUH_KEI1"
                                rdata(i).SideUpperHaunch.KEI1 = CStr(rd("SEUH_KEI1"))
                            Case "SEUH_KEI2"
                                rdata(i).SideUpperHaunch.KEI2 = CStr(rd("SEUH_KEI2"))
                            Case "SEUH_PIT"
                                rdata(i).SideUpperHaunch.PIT = CDbl(rd("SEUH_PIT"))
                            Case "SEDH_KEI1"
                                rdata(i).SEDH.KEI1 = CStr(rd("SEDH_KEI1"))
                            Case "SEDH_KEI2"
                                rdata(i).SEDH.KEI2 = CStr(rd("SEDH_KEI2"))
                            Case "SEDH_PIT"
                                rdata(i).SEDH.PIT = CDbl(rd("SEDH_PIT"))
                            Case "SCUS_NUM1"
                                rdata(i).SCUS.NUM1 = CInt(rd("SCUS_NUM1"))
                            Case "SCUS_KEI1"
                                rdata(i).SCUS.KEI1 = CStr(rd("SCUS_KEI1"))
                            Case "SCUS_NUM2"
                                rdata(i).SCUS.NUM2 = CInt(rd("SCUS_NUM2"))
                            Case "SCUS_KEI2"
                                rdata(i).SCUS.KEI2 = CStr(rd("SCUS_KEI2"))
                            Case "SCDS_NUM1"
                                rdata(i).CenterLowerSteel.NUM1 = CInt(rd("SCDS_NUM1"))
                            Case "SCDS_KEI1"
                                rdata(i).CenterLowerSteel.KEI1 = CStr(rd("SCDS_KEI1"))
                            Case "SCDS_NUM2"
                                rdata(i).CenterLowerSteel.NUM2 = CInt(rd("SCDS_NUM2"))
                            Case "SCDS_KEI2"
                                rdata(i).CenterLowerSteel.KEI2 = CStr(rd("SCDS_KEI2"))
                            Case "SCUH_KEI1"
                                rdata(i).CenterUpperHaunch.KEI1 = CStr(rd("SCUH_KEI1"))
                            Case "SCUH_KEI2"
                                rdata(i).CenterUpperHaunch.KEI2 = CStr(rd("SCUH_KEI2"))
                            Case "SCUH_PIT"
                                rdata(i).CenterUpperHaunch.PIT = CDbl(rd("SCUH_PIT"))
                            Case "SCDH_KEI1"
                                rdata(i).CenterLowerHaunch.KEI1 = CStr(rd("SCDH_KEI1"))
                            Case "SCDH_KEI2"
                                rdata(i).CenterLowerHaunch.KEI2 = CStr(rd("SCDH_KEI2"))
                            Case "SCDH_PIT"
                                rdata(i).CenterLowerHaunch.PIT = CDbl(rd("SCDH_PIT"))
                            Case "LEUS_NUM1"
                                rdata(i).LEUS.NUM1 = CInt(rd("LEUS_NUM1"))
                            Case "LEUS_KEI1"
                                rdata(i).LEUS.KEI1 = CStr(rd("LEUS_KEI1"))
                            Case "LEUS_NUM2"
                                rdata(i).LEUS.NUM2 = CInt(rd("LEUS_NUM2"))
                            Case "LEUS_KEI2"
                                rdata(i).LEUS.KEI2 = CStr(rd("LEUS_KEI2"))
                            Case "LEDS_NUM1"
                                rdata(i).LEDS.NUM1 = CInt(rd("LEDS_NUM1"))
                            Case "LEDS_KEI1"
                                rdata(i).LEDS.KEI1 = CStr(rd("LEDS_KEI1"))
                            Case "LEDS_NUM2"
                                rdata(i).LEDS.NUM2 = CInt(rd("LEDS_NUM2"))
                            Case "LEDS_KEI2"
                                rdata(i).LEDS.KEI2 = CStr(rd("LEDS_KEI2"))
                            Case "LEUH_KEI1"
                                rdata(i).LeftUpperHaunch.KEI1 = CStr(rd("LEUH_KEI1"))
                            Case "LEUH_KEI2"
                                rdata(i).LeftUpperHaunch.KEI2 = CStr(rd("LEUH_KEI2"))
                            Case "LEUH_PIT"
                                rdata(i).LeftUpperHaunch.PIT = CDbl(rd("LEUH_PIT"))
                            Case "LEDH_KEI1"
                                rdata(i).LEDH.KEI1 = CStr(rd("LEDH_KEI1"))
                            Case "LEDH_KEI2"
                                rdata(i).LEDH.KEI2 = CStr(rd("LEDH_KEI2"))
                            Case "LEDH_PIT"
                                rdata(i).LEDH.PIT = CDbl(rd("LEDH_PIT"))
                            Case "LCUS_NUM1"
                                rdata(i).LCUS.NUM1 = CInt(rd("LCUS_NUM1"))
                            Case "LCUS_KEI1"
                                rdata(i).LCUS.KEI1 = CStr(rd("LCUS_KEI1"))
                            Case "LCUS_NUM2"
                                rdata(i).LCUS.NUM2 = CInt(rd("LCUS_NUM2"))
                            Case "LCUS_KEI2"
                                rdata(i).LCUS.KEI2 = CStr(rd("LCUS_KEI2"))
                            Case "LCDS_NUM1"
                                rdata(i).LeftCenterLowerSteel.NUM1 = CInt(rd("LCDS_NUM1"))
                            Case "LCDS_KEI1"
                                rdata(i).LeftCenterLowerSteel.KEI1 = CStr(rd("LCDS_KEI1"))
                            Case "LCDS_NUM2"
                                rdata(i).LeftCenterLowerSteel.NUM2 = CInt(rd("LCDS_NUM2"))
                            Case "LCDS_KEI2"
                                rdata(i).LeftCenterLowerSteel.KEI2 = CStr(rd("LCDS_KEI2"))
                            Case "LCUH_KEI1"
                                rdata(i).LeftCenterUpperHaunch.KEI1 = CStr(rd("LCUH_KEI1"))
                            Case "LCUH_KEI2"
                                rdata(i).LeftCenterUpperHaunch.KEI2 = CStr(rd("LCUH_KEI2"))
                            Case "LCUH_PIT"
                                rdata(i).LeftCenterUpperHaunch.PIT = CDbl(rd("LCUH_PIT"))
                            Case "LCDH_KEI1"
                                rdata(i).LeftCenterLowerHaunch.KEI1 = CStr(rd("LCDH_KEI1"))
                            Case "LCDH_KEI2"
                                rdata(i).LeftCenterLowerHaunch.KEI2 = CStr(rd("LCDH_KEI2"))
                            Case "LCDH_PIT"
                                rdata(i).LeftCenterLowerHaunch.PIT = CDbl(rd("LCDH_PIT"))
                            Case "SATUA"
                                ' The nine SATU columns, A through I, map by letter order to
                                ' SATU(1) through SATU(9); for example, SATUC goes to SATU(3).
                                ' SATU(0) is not filled here.
                                rdata(i).SATU(1) = CDbl(rd("SATUA"))
                            Case "SATUB"
                                rdata(i).SATU(2) = CDbl(rd("SATUB"))
                            Case "SATUC"
                                rdata(i).SATU(3) = CDbl(rd("SATUC"))
                            Case "SATUD"
                                rdata(i).SATU(4) = CDbl(rd("SATUD"))
                            Case "SATUE"
                                rdata(i).SATU(5) = CDbl(rd("SATUE"))
                            Case "SATUF"
                                rdata(i).SATU(6) = CDbl(rd("SATUF"))
                            Case "SATUG"
                                rdata(i).SATU(7) = CDbl(rd("SATUG"))
                            Case "SATUH"
                                rdata(i).SATU(8) = CDbl(rd("SATUH"))
                            Case "SATUI"
                                rdata(i).SATU(9) = CDbl(rd("SATUI"))

                            Case "ActiveFlag"
                                rdata(i).ActiveFlag = CInt(rd("ActiveFlag"))
                        End Select
                    End If
                Next j

                ' After n rows, i ends at n+1, one past the last filled slot.
                i += 1
            Loop

            ' i < 2 means no row was stored even though the count was at least 1. This is treated
            ' as a failure with the same code 10000 as a general exception.
            If i < 2 Then
                err = 10000
            End If

            rd.Close()

        Catch se As SQLiteException
            ' SQLite's own error code passes through unchanged; _lastErrorMessage is not updated
            ' in this branch.
            err = se.ErrorCode
        Catch ex As Exception
            ' All other failures share code 10000, including conversion errors and overrunning the
            ' array; only the message tells them apart.
            _lastErrorMessage = ex.Message
            err = 10000
        Finally
            ' Closes the reader when an exception skipped the Close inside Try; the IsClosed check
            ' prevents a second close after the normal path.
            If rd IsNot Nothing AndAlso Not rd.IsClosed Then
                rd.Close()
            End If
        End Try

        If err <> 0 Then
            ' _succeeded is only cleared here, never set to True, so after any failure it stays
            ' False until other code resets it.
            _succeeded = False
        End If

        ' The reader is already closed by this point, so the connection closes on both the success
        ' and the error paths.
        If AutoAccess Then
            Close()
        End If

        ' On error, rdata still holds the records read before the failure, and the remaining slots
        ' keep their defaults.
        Return err

    End Function

End Class
End Namespace
