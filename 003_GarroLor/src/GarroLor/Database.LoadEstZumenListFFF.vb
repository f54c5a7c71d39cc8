' Loads one saved drawing-list settings record into a FileFormat structure, reading either the
' main table or its temporary "Tbl" copy. The function builds a SELECT on the shared command,
' reads only the first matching row, and copies each non-NULL column whose name it recognises into
' the same-named structure field. The result code is 0 on success, 10000 when no row exists or a
' non-SQLite error occurs, and the SQLite error code otherwise. Option Strict Off lets the Object
' values from the reader be assigned straight to typed fields.
Option Strict Off

Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' The caller receives the data through the ByRef structure. They must check the returned code,
    ''' because the structure is replaced even when loading fails.
    ''' </summary>
    Private Function LoadZumenList(ByVal pTBLID As Integer, ByRef vEstZumenListFFF As FileFormat.EstZumenListFFFxStructure, ByVal vTemp As Boolean) As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader = Nothing
        Dim sqlstr_tbl_name, sqlstr_cond As String
        Dim returnval As Integer = 0
        Dim alreadyReaded As Boolean = False

        ' Starting from a fresh instance means NULL columns and columns with no matching case keep
        ' default values instead of whatever the caller passed in.
        vEstZumenListFFF = New FileFormat.EstZumenListFFFxStructure

        ' vTemp True reads the working copy table, and False reads the permanent one. Both tables
        ' are assumed to share the same column names.
        If vTemp Then
            sqlstr_tbl_name = "TblEstZumenListFFF"
        Else
            sqlstr_tbl_name = "EstZumenListFFF"
        End If

        ' pTBLID is an Integer, so only a number can reach the SQL text. For example, 7 with vTemp
        ' False gives "Select * FROM EstZumenListFFF WHERE TblID=7".
        sqlstr_cond = " WHERE TblID=" & pTBLID
        sqlstr = "Select * FROM " & sqlstr_tbl_name & sqlstr_cond

        Try
            '選択時().
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader()
            ' Only the first row is read. Any further rows with the same TblID are ignored.
            reader.Read()
            If reader.HasRows Then  '該当データあり.
                For i As Integer = 0 To reader.FieldCount - 1 Step 1
                    ' NULL columns are skipped, which leaves the field at its default.
                    If reader.IsDBNull(i) = True Then
                        '処理なし.
                    Else
                        Dim pFieldname As String = reader.GetName(i)
                        ' Column names not listed here, such as TblID, fall through without any
                        ' effect.
                        Select Case pFieldname
                            Case "Title" : vEstZumenListFFF.Title = reader("Title")
                            Case "Scale" : vEstZumenListFFF.Scale = reader("Scale")
                            Case "TunagiOnOff" : vEstZumenListFFF.TunagiOnOff = reader("TunagiOnOff")
                            Case "TunagiKEI" : vEstZumenListFFF.TunagiKEI = reader("TunagiKEI")
                            Case "TunagiPitch" : vEstZumenListFFF.TunagiPitch = reader("TunagiPitch")
                            Case "Kiso0UOnOff" : vEstZumenListFFF.Kiso0UOnOff = reader("Kiso0UOnOff")
                            Case "Kiso0ULength" : vEstZumenListFFF.Kiso0ULength = reader("Kiso0ULength")
                            Case "Kiso0DOnOff" : vEstZumenListFFF.Kiso0DOnOff = reader("Kiso0DOnOff")
                            Case "Kiso0DLength" : vEstZumenListFFF.Kiso0DLength = reader("Kiso0DLength")
                            Case "Kiso0DHookType" : vEstZumenListFFF.Kiso0DHookType = reader("Kiso0DHookType")
                            Case "Kiso0DHookLength" : vEstZumenListFFF.Kiso0DHookLength = reader("Kiso0DHookLength")
                            Case "Kiso1UOnOff" : vEstZumenListFFF.Kiso1UOnOff = reader("Kiso1UOnOff")
                            Case "Kiso1ULength" : vEstZumenListFFF.Kiso1ULength = reader("Kiso1ULength")
                            Case "Kiso1DOnOff" : vEstZumenListFFF.Kiso1DOnOff = reader("Kiso1DOnOff")
                            Case "Kiso1DLength" : vEstZumenListFFF.Kiso1DLength = reader("Kiso1DLength")
                            Case "Kiso1DHookType" : vEstZumenListFFF.Kiso1DHookType = reader("Kiso1DHookType")
                            Case "Kiso1DHookLength" : vEstZumenListFFF.Kiso1DHookLength = reader("Kiso1DHookLength")
                            Case "Kiso2UOnOff" : vEstZumenListFFF.Kiso2UOnOff = reader("Kiso2UOnOff")
                            Case "Kiso2ULength" : vEstZumenListFFF.Kiso2ULength = reader("Kiso2ULength")
                            Case "Kiso2DOnOff" : vEstZumenListFFF.Kiso2DOnOff = reader("Kiso2DOnOff")
                            Case "Kiso2DLength" : vEstZumenListFFF.Kiso2DLength = reader("Kiso2DLength")
                            Case "Kiso2DHookType" : vEstZumenListFFF.Kiso2DHookType = reader("Kiso2DHookType")
                            Case "Kiso2DHookLength" : vEstZumenListFFF.Kiso2DHookLength = reader("Kiso2DHookLength")
                            Case "FoundColLength" : vEstZumenListFFF.FoundColLength = reader("FoundColLength")
                            Case "FoundDeLength" : vEstZumenListFFF.FoundDeLength = reader("FoundDeLength")
                            Case "KuiLength" : vEstZumenListFFF.KuiLength = reader("KuiLength")
                            Case "WakuWidth1" : vEstZumenListFFF.WakuWidth1 = reader("WakuWidth1")
                            Case "WakuWidth2" : vEstZumenListFFF.WakuWidth2 = reader("WakuWidth2")
                            Case "WakuHeight1" : vEstZumenListFFF.WakuHeight1 = reader("WakuHeight1")
                            Case "WakuHeight2" : vEstZumenListFFF.WakuHeight2 = reader("WakuHeight2")
                            Case "WakuHeight3" : vEstZumenListFFF.WakuHeight3 = reader("WakuHeight3")
                            Case "ItemText1" : vEstZumenListFFF.ItemText1 = reader("ItemText1")
                            Case "ItemText2" : vEstZumenListFFF.ItemText2 = reader("ItemText2")
                            Case "ItemText3" : vEstZumenListFFF.ItemText3 = reader("ItemText3")
                            Case "ItemText4" : vEstZumenListFFF.ItemText4 = reader("ItemText4")
                            Case "ItemText5" : vEstZumenListFFF.ItemText5 = reader("ItemText5")
                            Case "ItemText6" : vEstZumenListFFF.ItemText6 = reader("ItemText6")
                            Case "ItemText7" : vEstZumenListFFF.ItemText7 = reader("ItemText7")
                            Case "ItemText8" : vEstZumenListFFF.ItemText8 = reader("ItemText8")
                            Case "WakuOnOff" : vEstZumenListFFF.WakuOnOff = reader("WakuOnOff")
                            Case "ComOnOff4" : vEstZumenListFFF.ComOnOff4 = reader("ComOnOff4")
                            Case "DanOnOff1" : vEstZumenListFFF.DanOnOff1 = reader("DanOnOff1")
                            Case "DanOnOff2" : vEstZumenListFFF.DanOnOff2 = reader("DanOnOff2")
                        End Select
                    End If
                Next i
                ' This flag is the only signal that a row was found, and it decides the error code
                ' below.
                alreadyReaded = True
            End If
            reader.Close()
            If Not alreadyReaded Then returnval = 10000    '指定されたlidのレコードがない場合はエラーコードを返す.
        Catch ex As System.Data.SQLite.SQLiteException
            ' A SQLite failure returns the library's error code and leaves _lastErrorMessage
            ' unchanged.
            returnval = ex.ErrorCode  '####SQLITE_ERROR####
        Catch ex As Exception
            ' Other failures end up here, for example a column value that cannot be converted to
            ' its field's type. In that case the fields already copied remain in the ByRef
            ' structure.
            _lastErrorMessage = ex.Message  '共通エラー表示先へ.
            returnval = 10000
        Finally
            ' The Finally block also releases the reader on exception paths, where the explicit
            ' Close above was never reached.
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return returnval
    End Function

End Class
End Namespace
