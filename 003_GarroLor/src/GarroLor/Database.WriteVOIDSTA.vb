' Inserts an array of void-status records into the VOIDSTA table of a SQLite database, one row per
' element, and returns an integer status in which 0 means success. If AutoAccess is set, the
' method opens the connection itself and closes it afterwards. Otherwise the shared _command must
' already be usable. The table is created first, and one parameterized INSERT statement is built
' once. Each record is then bound to that statement by name and executed. Only when the final
' status is 0 are UpdateJobInfo and WriteArrays called, and this happens after the connection has
' been closed; a nonzero status clears _succeeded instead.
Option Explicit On
Option Strict On

Imports System.Data.SQLite
Imports SCCommon
Namespace GarroLor
Partial Public Class Database


#Region "Field"

#End Region


    '''------------------------------------------------------------------------------------------
    '''     Name : WriteVOIDSTA
    '''    <summary>
    '''     «ñ˜_ó’ÊHäÅîìÅiL`9j
    '''     </summary>
    '''------------------------------------------------------------------------------------------
    Public Function WriteVOIDSTA(ByVal wdata() As FileFormat.VOIDSTAxStructure) As Integer
        ' The statement text is built once and reused for every row; only the parameter values
        ' change between executions.
        Dim ls_sql As String
        ' This is the returned status: 0 for success, 10000 for a zero-row insert or a non-SQLite
        ' exception, or the SQLite error code. It starts at 0, so input with nothing past element
        ' 0 counts as success.
        Dim li_errcd As Integer = 0
        Dim li_i As Integer

        ' When AutoAccess is False, the caller owns the connection lifetime and must have opened
        ' it beforehand; this method then neither opens nor closes it.
        If AutoAccess Then
            Open()
        End If

        ' The table must exist before the INSERT runs. This call sits outside the Try, so an
        ' exception thrown here propagates to the caller instead of becoming a status code.
        CreateVoidStatusTable()

        ' SQLï∂çÏê¨
        ls_sql = "INSERT INTO VOIDSTA("
        ' The column list has 74 entries, and they must line up one for one with the 74
        ' placeholders in the VALUES list, because SQLite pairs columns with values by position.
        ls_sql &= "ID,"
        ls_sql &= "Fugo,"
        ls_sql &= "HATU,"
        ls_sql &= "HTyp,"
        ls_sql &= "VPAT,"
        ls_sql &= "VBBB,"
        ls_sql &= "VDDD,"
        ls_sql &= "VPIT,"
        ls_sql &= "SEUS_NUM1,"
        ls_sql &= "SEUS_KEI1,"
        ls_sql &= "SEUS_NUM2,"
        ls_sql &= "SEUS_KEI2,"
        ls_sql &= "SEDS_NUM1,"
        ls_sql &= "SEDS_KEI1,"
        ls_sql &= "SEDS_NUM2,"
        ls_sql &= "SEDS_KEI2,"
        ls_sql &= "SEUH_KEI1,"
        ls_sql &= "SEUH_KEI2,"
        ls_sql &= "SEUH_PIT,"
        ls_sql &= "SEDH_KEI1,"
        ls_sql &= "SEDH_KEI2,"
        ls_sql &= "SEDH_PIT,"
        ls_sql &= "SCUS_NUM1,"
        ls_sql &= "SCUS_KEI1,"
        ls_sql &= "SCUS_NUM2,"
        ls_sql &= "SCUS_KEI2,"
        ls_sql &= "SCDS_NUM1,"
        ls_sql &= "SCDS_KEI1,"
        ls_sql &= "SCDS_NUM2,"
        ls_sql &= "SCDS_KEI2,"
        ls_sql &= "SCUH_KEI1,"
        ls_sql &= "SCUH_KEI2,"
        ls_sql &= "SCUH_PIT,"
        ls_sql &= "SCDH_KEI1,"
        ls_sql &= "SCDH_KEI2,"
        ls_sql &= "SCDH_PIT,"
        ls_sql &= "LEUS_NUM1,"
        ls_sql &= "LEUS_KEI1,"
        ls_sql &= "LEUS_NUM2,"
        ls_sql &= "LEUS_KEI2,"
        ls_sql &= "LEDS_NUM1,"
        ls_sql &= "LEDS_KEI1,"
        ls_sql &= "LEDS_NUM2,"
        ls_sql &= "LEDS_KEI2,"
        ls_sql &= "LEUH_KEI1,"
        ls_sql &= "LEUH_KEI2,"
        ls_sql &= "LEUH_PIT,"
        ls_sql &= "LEDH_KEI1,"
        ls_sql &= "LEDH_KEI2,"
        ls_sql &= "LEDH_PIT,"
        ls_sql &= "LCUS_NUM1,"
        ls_sql &= "LCUS_KEI1,"
        ls_sql &= "LCUS_NUM2,"
        ls_sql &= "LCUS_KEI2,"
        ls_sql &= "LCDS_NUM1,"
        ls_sql &= "LCDS_KEI1,"
        ls_sql &= "LCDS_NUM2,"
        ls_sql &= "LCDS_KEI2,"
        ls_sql &= "LCUH_KEI1,"
        ls_sql &= "LCUH_KEI2,"
        ls_sql &= "LCUH_PIT,"
        ls_sql &= "LCDH_KEI1,"
        ls_sql &= "LCDH_KEI2,"
        ls_sql &= "LCDH_PIT,"
        ' SATUA through SATUI are filled from SATU(1) through SATU(9) in that order, as bound
        ' further down.
        ls_sql &= "SATUA,"
        ls_sql &= "SATUB,"
        ls_sql &= "SATUC,"
        ls_sql &= "SATUD,"
        ls_sql &= "SATUE,"
        ls_sql &= "SATUF,"
        ls_sql &= "SATUG,"
        ls_sql &= "SATUH,"
        ls_sql &= "SATUI,"
        ls_sql &= "ActiveFlag)"
        ls_sql &= " VALUES (  "
        ' Each placeholder is matched to a parameter added in the loop by name. The order of the
        ' Add calls therefore does not matter, but every name here needs an Add call with exactly
        ' the same spelling.
        ls_sql &= "@ID,"
        ls_sql &= "@Fugo,"
        ls_sql &= "@HATU,"
        ls_sql &= "@HTyp,"
        ls_sql &= "@VPAT,"
        ls_sql &= "@VBBB,"
        ls_sql &= "@VDDD,"
        ls_sql &= "@VPIT,"
        ls_sql &= "@SEUS_NUM1,"
        ls_sql &= "@SEUS_KEI1,"
        ls_sql &= "@SEUS_NUM2,"
        ls_sql &= "@SEUS_KEI2,"
        ls_sql &= "@SEDS_NUM1,"
        ls_sql &= "@SEDS_KEI1,"
        ls_sql &= "@SEDS_NUM2,"
        ls_sql &= "@SEDS_KEI2,"
        ls_sql &= "@SEUH_KEI1,"
        ls_sql &= "@SEUH_KEI2,"
        ls_sql &= "@SEUH_PIT,"
        ls_sql &= "@SEDH_KEI1,"
        ls_sql &= "@SEDH_KEI2,"
        ls_sql &= "@SEDH_PIT,"
        ls_sql &= "@SCUS_NUM1,"
        ls_sql &= "@SCUS_KEI1,"
        ls_sql &= "@SCUS_NUM2,"
        ls_sql &= "@SCUS_KEI2,"
        ls_sql &= "@SCDS_NUM1,"
        ls_sql &= "@SCDS_KEI1,"
        ls_sql &= "@SCDS_NUM2,"
        ls_sql &= "@SCDS_KEI2,"
        ls_sql &= "@SCUH_KEI1,"
        ls_sql &= "@SCUH_KEI2,"
        ls_sql &= "@SCUH_PIT,"
        ls_sql &= "@SCDH_KEI1,"
        ls_sql &= "@SCDH_KEI2,"
        ls_sql &= "@SCDH_PIT,"
        ls_sql &= "@LEUS_NUM1,"
        ls_sql &= "@LEUS_KEI1,"
        ls_sql &= "@LEUS_NUM2,"
        ls_sql &= "@LEUS_KEI2,"
        ls_sql &= "@LEDS_NUM1,"
        ls_sql &= "@LEDS_KEI1,"
        ls_sql &= "@LEDS_NUM2,"
        ls_sql &= "@LEDS_KEI2,"
        ls_sql &= "@LEUH_KEI1,"
        ls_sql &= "@LEUH_KEI2,"
        ls_sql &= "@LEUH_PIT,"
        ls_sql &= "@LEDH_KEI1,"
        ls_sql &= "@LEDH_KEI2,"
        ls_sql &= "@LEDH_PIT,"
        ls_sql &= "@LCUS_NUM1,"
        ls_sql &= "@LCUS_KEI1,"
        ls_sql &= "@LCUS_NUM2,"
        ls_sql &= "@LCUS_KEI2,"
        ls_sql &= "@LCDS_NUM1,"
        ls_sql &= "@LCDS_KEI1,"
        ls_sql &= "@LCDS_NUM2,"
        ls_sql &= "@LCDS_KEI2,"
        ls_sql &= "@LCUH_KEI1,"
        ls_sql &= "@LCUH_KEI2,"
        ls_sql &= "@LCUH_PIT,"
        ls_sql &= "@LCDH_KEI1,"
        ls_sql &= "@LCDH_KEI2,"
        ls_sql &= "@LCDH_PIT,"
        ls_sql &= "@SATUA,"
        ls_sql &= "@SATUB,"
        ls_sql &= "@SATUC,"
        ls_sql &= "@SATUD,"
        ls_sql &= "@SATUE,"
        ls_sql &= "@SATUF,"
        ls_sql &= "@SATUG,"
        ls_sql &= "@SATUH,"
        ls_sql &= "@SATUI,"
        ls_sql &= "@ActiveFlag)"

        Try
            ' The loop starts at 1, so element 0 of wdata is never written. With an upper bound of
            ' 3, elements 1, 2 and 3 become rows with ID 1, 2 and 3. An array holding only element
            ' 0 inserts nothing. A Nothing array makes UBound throw, and the general Catch handles
            ' it.
            For li_i = 1 To UBound(wdata)

                ' Add appends to the collection, so without this clear the second row would carry
                ' duplicate parameter names left over from the first row.
                _command.Parameters.Clear()
                ' The row ID is the array position, not a field of the record. It is distinct
                ' within one call but starts again at 1 on every call.
                _command.Parameters.Add("@ID", DbType.Int16).Value = li_i
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(li_i).Fugo
                _command.Parameters.Add("@HATU", DbType.Double).Value = wdata(li_i).HATU
                ' Several parameters read fields whose names differ from their columns: HeadType
                ' feeds HTyp, VoidWidthB feeds VBBB and VoidDepthD feeds VDDD.
                _command.Parameters.Add("@HTyp", DbType.String).Value = wdata(li_i).HeadType
                _command.Parameters.Add("@VPAT", DbType.String).Value = wdata(li_i).VPAT
                _command.Parameters.Add("@VBBB", DbType.Double).Value = wdata(li_i).VoidWidthB
                _command.Parameters.Add("@VDDD", DbType.Double).Value = wdata(li_i).VoidDepthD
                _command.Parameters.Add("@VPIT", DbType.Double).Value = wdata(li_i).VPIT
                ' Each steel group supplies four values, an Int16 count and a string entry twice
                ' over, bound as NUM1, KEI1, NUM2, KEI2.
                _command.Parameters.Add("@SEUS_NUM1", DbType.Int16).Value = wdata(li_i).SEUS.NUM1
                _command.Parameters.Add("@SEUS_KEI1", DbType.String).Value = wdata(li_i).SEUS.KEI1
                _command.Parameters.Add("@SEUS_NUM2", DbType.Int16).Value = wdata(li_i).SEUS.NUM2
                _command.Parameters.Add("@SEUS_KEI2", DbType.String).Value = wdata(li_i).SEUS.KEI2
                _command.Parameters.Add("@SEDS_NUM1", DbType.Int16).Value = wdata(li_i).SEDS.NUM1
                _command.Parameters.Add("@SEDS_KEI1", DbType.String).Value = wdata(li_i).SEDS.KEI1
                _command.Parameters.Add("@SEDS_NUM2", DbType.Int16).Value = wdata(li_i).SEDS.NUM2
                _command.Parameters.Add("@SEDS_KEI2", DbType.String).Value = wdata(li_i).SEDS.KEI2
                ' Each haunch group supplies two strings and one Double pitch. SideUpperHaunch
                ' fills the SEUH columns, while its lower counterpart is read from SEDH.
                _command.Parameters.Add("@SEUH_KEI1", DbType.String).Value = wdata(li_i).SideUpperHaunch.KEI1
                _command.Parameters.Add("@SEUH_KEI2", DbType.String).Value = wdata(li_i).SideUpperHaunch.KEI2
                _command.Parameters.Add("@SEUH_PIT", DbType.Double).Value = wdata(li_i).SideUpperHaunch.PIT
                _command.Parameters.Add("@SEDH_KEI1", DbType.String).Value = wdata(li_i).SEDH.KEI1
                _command.Parameters.Add("@SEDH_KEI2", DbType.String).Value = wdata(li_i).SEDH.KEI2
                _command.Parameters.Add("@SEDH_PIT", DbType.Double).Value = wdata(li_i).SEDH.PIT
                _command.Parameters.Add("@SCUS_NUM1", DbType.Int16).Value = wdata(li_i).SCUS.NUM1
                _command.Parameters.Add("@SCUS_KEI1", DbType.String).Value = wdata(li_i).SCUS.KEI1
                _command.Parameters.Add("@SCUS_NUM2", DbType.Int16).Value = wdata(li_i).SCUS.NUM2
                _command.Parameters.Add("@SCUS_KEI2", DbType.String).Value = wdata(li_i).SCUS.KEI2
                ' CenterLowerSteel feeds the SCDS columns, and the two center haunch structures
                ' below feed SCUH and SCDH.
                _command.Parameters.Add("@SCDS_NUM1", DbType.Int16).Value = wdata(li_i).CenterLowerSteel.NUM1
                _command.Parameters.Add("@SCDS_KEI1", DbType.String).Value = wdata(li_i).CenterLowerSteel.KEI1
                _command.Parameters.Add("@SCDS_NUM2", DbType.Int16).Value = wdata(li_i).CenterLowerSteel.NUM2
                _command.Parameters.Add("@SCDS_KEI2", DbType.String).Value = wdata(li_i).CenterLowerSteel.KEI2
                _command.Parameters.Add("@SCUH_KEI1", DbType.String).Value = wdata(li_i).CenterUpperHaunch.KEI1
                _command.Parameters.Add("@SCUH_KEI2", DbType.String).Value = wdata(li_i).CenterUpperHaunch.KEI2
                _command.Parameters.Add("@SCUH_PIT", DbType.Double).Value = wdata(li_i).CenterUpperHaunch.PIT
                _command.Parameters.Add("@SCDH_KEI1", DbType.String).Value = wdata(li_i).CenterLowerHaunch.KEI1
                _command.Parameters.Add("@SCDH_KEI2", DbType.String).Value = wdata(li_i).CenterLowerHaunch.KEI2
                _command.Parameters.Add("@SCDH_PIT", DbType.Double).Value = wdata(li_i).CenterLowerHaunch.PIT
                _command.Parameters.Add("@LEUS_NUM1", DbType.Int16).Value = wdata(li_i).LEUS.NUM1
                _command.Parameters.Add("@LEUS_KEI1", DbType.String).Value = wdata(li_i).LEUS.KEI1
                _command.Parameters.Add("@LEUS_NUM2", DbType.Int16).Value = wdata(li_i).LEUS.NUM2
                _command.Parameters.Add("@LEUS_KEI2", DbType.String).Value = wdata(li_i).LEUS.KEI2
                _command.Parameters.Add("@LEDS_NUM1", DbType.Int16).Value = wdata(li_i).LEDS.NUM1
                _command.Parameters.Add("@LEDS_KEI1", DbType.String).Value = wdata(li_i).LEDS.KEI1
                _command.Parameters.Add("@LEDS_NUM2", DbType.Int16).Value = wdata(li_i).LEDS.NUM2
                _command.Parameters.Add("@LEDS_KEI2", DbType.String).Value = wdata(li_i).LEDS.KEI2
                _command.Parameters.Add("@LEUH_KEI1", DbType.String).Value = wdata(li_i).LeftUpperHaunch.KEI1
                _command.Parameters.Add("@LEUH_KEI2", DbType.String).Value = wdata(li_i).LeftUpperHaunch.KEI2
                _command.Parameters.Add("@LEUH_PIT", DbType.Double).Value = wdata(li_i).LeftUpperHaunch.PIT
                _command.Parameters.Add("@LEDH_KEI1", DbType.String).Value = wdata(li_i).LEDH.KEI1
                _command.Parameters.Add("@LEDH_KEI2", DbType.String).Value = wdata(li_i).LEDH.KEI2
                _command.Parameters.Add("@LEDH_PIT", DbType.Double).Value = wdata(li_i).LEDH.PIT
                _command.Parameters.Add("@LCUS_NUM1", DbType.Int16).Value = wdata(li_i).LCUS.NUM1
                _command.Parameters.Add("@LCUS_KEI1", DbType.String).Value = wdata(li_i).LCUS.KEI1
                _command.Parameters.Add("@LCUS_NUM2", DbType.Int16).Value = wdata(li_i).LCUS.NUM2
                _command.Parameters.Add("@LCUS_KEI2", DbType.String).Value = wdata(li_i).LCUS.KEI2
                ' The LC groups read from the LeftCenter structures, except for the upper steel,
                ' which comes from LCUS.
                _command.Parameters.Add("@LCDS_NUM1", DbType.Int16).Value = wdata(li_i).LeftCenterLowerSteel.NUM1
                _command.Parameters.Add("@LCDS_KEI1", DbType.String).Value = wdata(li_i).LeftCenterLowerSteel.KEI1
                _command.Parameters.Add("@LCDS_NUM2", DbType.Int16).Value = wdata(li_i).LeftCenterLowerSteel.NUM2
                _command.Parameters.Add("@LCDS_KEI2", DbType.String).Value = wdata(li_i).LeftCenterLowerSteel.KEI2
                _command.Parameters.Add("@LCUH_KEI1", DbType.String).Value = wdata(li_i).LeftCenterUpperHaunch.KEI1
                _command.Parameters.Add("@LCUH_KEI2", DbType.String).Value = wdata(li_i).LeftCenterUpperHaunch.KEI2
                _command.Parameters.Add("@LCUH_PIT", DbType.Double).Value = wdata(li_i).LeftCenterUpperHaunch.PIT
                _command.Parameters.Add("@LCDH_KEI1", DbType.String).Value = wdata(li_i).LeftCenterLowerHaunch.KEI1
                _command.Parameters.Add("@LCDH_KEI2", DbType.String).Value = wdata(li_i).LeftCenterLowerHaunch.KEI2
                _command.Parameters.Add("@LCDH_PIT", DbType.Double).Value = wdata(li_i).LeftCenterLowerHaunch.PIT
                ' SATU is read at indexes 1 to 9, so its upper bound must be at least 9. A shorter
                ' array throws here, and the general Catch reports it as 10000. Index 0 is not
                ' stored.
                _command.Parameters.Add("@SATUA", DbType.Double).Value = wdata(li_i).SATU(1)
                _command.Parameters.Add("@SATUB", DbType.Double).Value = wdata(li_i).SATU(2)
                _command.Parameters.Add("@SATUC", DbType.Double).Value = wdata(li_i).SATU(3)
                _command.Parameters.Add("@SATUD", DbType.Double).Value = wdata(li_i).SATU(4)
                _command.Parameters.Add("@SATUE", DbType.Double).Value = wdata(li_i).SATU(5)
                _command.Parameters.Add("@SATUF", DbType.Double).Value = wdata(li_i).SATU(6)
                _command.Parameters.Add("@SATUG", DbType.Double).Value = wdata(li_i).SATU(7)
                _command.Parameters.Add("@SATUH", DbType.Double).Value = wdata(li_i).SATU(8)
                _command.Parameters.Add("@SATUI", DbType.Double).Value = wdata(li_i).SATU(9)
                ' ActiveFlag is bound as Int16 like the NUM counts.
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(li_i).ActiveFlag

                'SQLÉRÉJèàóù
                _command.CommandText = ls_sql
                ' ExecuteNonQuery returns the number of rows the INSERT affected. A single-row
                ' insert returns 1, which the next branch turns into 0.
                li_errcd = _command.ExecuteNonQuery
                If li_errcd > 0 Then
                    li_errcd = 0
                ElseIf li_errcd = 0 Then
                    ' An insert that affects no rows gets the same code, 10000, as a non-SQLite
                    ' exception.
                    li_errcd = 10000
                End If

            Next li_i

        Catch objSQLE As SQLiteException
            ' A SQLite failure returns the library's error code directly and leaves
            ' _lastErrorMessage unchanged. The loop stops at the row that threw.
            li_errcd = objSQLE.ErrorCode

        Catch ex As Exception
            ' Any other exception records its message for the caller and uses the generic code
            ' 10000.
            _lastErrorMessage = ex.Message
            li_errcd = 10000
        End Try


        ' This only clears _succeeded on failure and never sets it back to True, so an earlier
        ' failure stays recorded across calls.
        If li_errcd <> 0 Then
            _succeeded = False
        End If

        ' Close runs whether or not the inserts succeeded, and it runs before the follow-up calls
        ' below, so those calls do not depend on this connection being open.
        If AutoAccess Then
            Close()
        End If

        ' UpdateJobInfo and WriteArrays run only on status 0. Any error code skips both.
        If li_errcd = 0 Then
            Call UpdateJobInfo()
            ' WriteArrays receives the opposite of the development flag: False when
            ' StaChangePolyCalc1 is True, and True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If

        ' The caller gets 0, 10000 or the SQLite error code, as set above.
        WriteVOIDSTA = li_errcd
    End Function

End Class
End Namespace
