' Five private loaders each read one row from a SQLite table, matched by TblID, into a freshly
' created FileFormat structure returned through a ByRef parameter. A Boolean argument picks either
' the "Tbl"-prefixed table or the unprefixed one of the same kind. Every loader reuses the class's
' shared _command, replacing its CommandText on each call, and copies only the non-NULL columns it
' recognizes. Each returns 0 on success, 10000 when no row matches or a non-SQLite exception
' occurs, or the ErrorCode of a caught SQLiteException.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

#Region " 見積用文字要素設定 "

    ''' <summary>
    ''' Loads the row whose TblID equals rec into udt and returns the status code. For example,
    ''' rec=3 with useSaveTable True builds "Select * FROM TblEstMojiListSSS WHERE TblID=3".
    ''' </summary>
    Private Function LoadEstMojiListSSS(ByVal rec As Integer, ByRef udt As FileFormat.EstMojiListSSSxStructure,
                                       ByVal useSaveTable As Boolean) As Integer
        Dim errNum As Integer = 0
        Dim sQL As String
        Dim sWhere As String
        Dim dR As SQLiteDataReader = Nothing
        Dim fld As String
        ' Separates "query ran but matched nothing" from success, since neither case throws.
        Dim existsData As Boolean = False

        ' udt is replaced before any query runs. Callers therefore get a default structure on
        ' every failure path, and any field whose column is NULL or absent keeps its default
        ' value.
        udt = New FileFormat.EstMojiListSSSxStructure

        ' Only the table name changes between the two modes; the column handling below is the same
        ' for both tables.
        If useSaveTable = True Then
            fld = "TblEstMojiListSSS"
        Else
            fld = "EstMojiListSSS"
        End If

        ' rec is an Integer, so the concatenated text is only digits with an optional leading
        ' minus sign.
        sWhere = " WHERE TblID=" & rec

        sQL = "Select * FROM " & fld & sWhere
        Try
            _command.CommandText = sQL
            dR = _command.ExecuteReader
            ' The Boolean from Read is not used; HasRows decides instead. Only the first returned
            ' row is read, so any further rows with the same TblID are ignored.
            dR.Read()
            If dR.HasRows = True Then
                ' Walks the columns by ordinal and skips NULLs, so conversions below never see
                ' DBNull. Columns with names not listed in the Select Case are silently ignored.
                For iRow As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(iRow) = False Then
                        Select Case dR.GetName(iRow)
                            ' CStr, CInt and CDbl convert the stored values. A value that cannot
                            ' be converted throws, which lands in the general Exception handler
                            ' and yields 10000.
                            Case "Title" : udt.Title = CStr(dR.Item("Title"))
                            Case "AxAyOnOff" : udt.AxAyOnOff = CInt(dR.Item("AxAyOnOff"))
                            Case "WakuWidth1" : udt.WakuWidth1 = CDbl(dR.Item("WakuWidth1"))
                            Case "WakuWidth2" : udt.WakuWidth2 = CDbl(dR.Item("WakuWidth2"))
                            Case "WakuWidth3" : udt.WakuWidth3 = CDbl(dR.Item("WakuWidth3"))
                            Case "WakuWidth4" : udt.WakuWidth4 = CDbl(dR.Item("WakuWidth4"))
                            Case "WakuWidth5" : udt.WakuWidth5 = CDbl(dR.Item("WakuWidth5"))
                            Case "WakuWidth6" : udt.WakuWidth6 = CDbl(dR.Item("WakuWidth6"))
                            Case "WakuWidth7" : udt.WakuWidth7 = CDbl(dR.Item("WakuWidth7"))
                            Case "WakuWidth8" : udt.WakuWidth8 = CDbl(dR.Item("WakuWidth8"))
                            Case "WakuWidth9" : udt.WakuWidth9 = CDbl(dR.Item("WakuWidth9"))
                            Case "WakuWidth10" : udt.WakuWidth10 = CDbl(dR.Item("WakuWidth10"))
                            Case "WakuHeight1" : udt.WakuHeight1 = CDbl(dR.Item("WakuHeight1"))
                            Case "WakuHeight2" : udt.WakuHeight2 = CDbl(dR.Item("WakuHeight2"))
                        End Select
                    End If
                Next
                existsData = True
            End If
            ' Closes the reader on the normal path; the Finally block covers the paths where an
            ' exception skipped this line.
            dR.Close()

            ' A missing row returns 10000 without touching _lastErrorMessage, so that field may
            ' still hold an older message.
            If existsData = False Then errNum = 10000

        Catch ex As SQLiteException
            ' SQLite failures return the library's error code and leave _lastErrorMessage
            ' unchanged.
            errNum = ex.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions record their message, and they share the 10000 code with
            ' the no-row case.
            _lastErrorMessage = ex.Message
            errNum = 10000
        Finally
            If dR IsNot Nothing Then dR.Close()
        End Try

        ' Zero means a row was found, though individual fields may still be defaults because of
        ' NULL columns.
        Return errNum

    End Function

    ''' <summary>
    ''' Same flow as LoadEstMojiListSSS. It reads YobiWaku instead of AxAyOnOff as an Integer, and
    ''' widths only go up to WakuWidth8.
    ''' </summary>
    Private Function LoadEstMojiListKUI(ByVal rec As Integer, ByRef udt As FileFormat.EstMojiListKUIxStructure,
                                       ByVal useSaveTable As Boolean) As Integer
        Dim errNum As Integer = 0
        Dim sQL As String
        Dim sWhere As String
        Dim dR As SQLiteDataReader = Nothing
        Dim fld As String
        Dim existsData As Boolean = False

        udt = New FileFormat.EstMojiListKUIxStructure

        If useSaveTable = True Then
            fld = "TblEstMojiListKUI"
        Else
            fld = "EstMojiListKUI"
        End If

        ' Builds the same TblID filter as the other loaders, using the same unquoted integer text.
        sWhere = " WHERE TblID=" & rec

        sQL = "Select * FROM " & fld & sWhere
        Try
            _command.CommandText = sQL
            dR = _command.ExecuteReader
            ' Again only the first matching row is used.
            dR.Read()
            If dR.HasRows = True Then
                For iRow As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(iRow) = False Then
                        Select Case dR.GetName(iRow)
                            Case "Title" : udt.Title = CStr(dR.Item("Title"))
                            ' CInt rounds a fractional stored value to the nearest integer instead
                            ' of rejecting it.
                            Case "YobiWaku" : udt.YobiWaku = CInt(dR.Item("YobiWaku"))
                            Case "WakuWidth1" : udt.WakuWidth1 = CDbl(dR.Item("WakuWidth1"))
                            Case "WakuWidth2" : udt.WakuWidth2 = CDbl(dR.Item("WakuWidth2"))
                            Case "WakuWidth3" : udt.WakuWidth3 = CDbl(dR.Item("WakuWidth3"))
                            Case "WakuWidth4" : udt.WakuWidth4 = CDbl(dR.Item("WakuWidth4"))
                            Case "WakuWidth5" : udt.WakuWidth5 = CDbl(dR.Item("WakuWidth5"))
                            Case "WakuWidth6" : udt.WakuWidth6 = CDbl(dR.Item("WakuWidth6"))
                            Case "WakuWidth7" : udt.WakuWidth7 = CDbl(dR.Item("WakuWidth7"))
                            Case "WakuWidth8" : udt.WakuWidth8 = CDbl(dR.Item("WakuWidth8"))
                            Case "WakuHeight1" : udt.WakuHeight1 = CDbl(dR.Item("WakuHeight1"))
                            Case "WakuHeight2" : udt.WakuHeight2 = CDbl(dR.Item("WakuHeight2"))
                        End Select
                    End If
                Next
                existsData = True
            End If
            dR.Close()

            ' The no-row result uses the same 10000 code as a conversion failure, so callers
            ' cannot tell these cases apart from the return value alone.
            If existsData = False Then errNum = 10000

        Catch ex As SQLiteException
            errNum = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errNum = 10000
        Finally
            If dR IsNot Nothing Then dR.Close()
        End Try

        Return errNum

    End Function

    ''' <summary>
    ''' Same flow again, with no Integer flag column. It reads Title, WakuWidth1 through WakuWidth7,
    ''' and two heights.
    ''' </summary>
    Private Function LoadEstMojiListKUS(ByVal rec As Integer, ByRef udt As FileFormat.EstMojiListKUSxStructure,
                                       ByVal useSaveTable As Boolean) As Integer
        Dim errNum As Integer = 0
        Dim sQL As String
        Dim sWhere As String
        Dim dR As SQLiteDataReader = Nothing
        Dim fld As String
        Dim existsData As Boolean = False

        udt = New FileFormat.EstMojiListKUSxStructure

        If useSaveTable = True Then
            fld = "TblEstMojiListKUS"
        Else
            ' The unprefixed table is used when useSaveTable is False.
            fld = "EstMojiListKUS"
        End If

        sWhere = " WHERE TblID=" & rec

        sQL = "Select * FROM " & fld & sWhere
        Try
            _command.CommandText = sQL
            dR = _command.ExecuteReader
            ' If no row exists, HasRows is False and udt stays at its defaults.
            dR.Read()
            If dR.HasRows = True Then
                For iRow As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(iRow) = False Then
                        Select Case dR.GetName(iRow)
                            Case "Title" : udt.Title = CStr(dR.Item("Title"))
                            Case "WakuWidth1" : udt.WakuWidth1 = CDbl(dR.Item("WakuWidth1"))
                            Case "WakuWidth2" : udt.WakuWidth2 = CDbl(dR.Item("WakuWidth2"))
                            Case "WakuWidth3" : udt.WakuWidth3 = CDbl(dR.Item("WakuWidth3"))
                            Case "WakuWidth4" : udt.WakuWidth4 = CDbl(dR.Item("WakuWidth4"))
                            Case "WakuWidth5" : udt.WakuWidth5 = CDbl(dR.Item("WakuWidth5"))
                            Case "WakuWidth6" : udt.WakuWidth6 = CDbl(dR.Item("WakuWidth6"))
                            Case "WakuWidth7" : udt.WakuWidth7 = CDbl(dR.Item("WakuWidth7"))
                            Case "WakuHeight1" : udt.WakuHeight1 = CDbl(dR.Item("WakuHeight1"))
                            Case "WakuHeight2" : udt.WakuHeight2 = CDbl(dR.Item("WakuHeight2"))
                        End Select
                    End If
                Next
                existsData = True
            End If
            dR.Close()

            ' Returns 10000 when the filter matched nothing.
            If existsData = False Then errNum = 10000

        Catch ex As SQLiteException
            ' Passes the SQLiteException's ErrorCode straight back to the caller.
            errNum = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errNum = 10000
        Finally
            If dR IsNot Nothing Then dR.Close()
        End Try

        Return errNum

    End Function

    ''' <summary>
    ''' Same flow with KubiOnOff as its Integer flag. It reads WakuWidth1 through WakuWidth6 plus
    ''' two heights.
    ''' </summary>
    Private Function LoadEstMojiListCJJ(ByVal rec As Integer, ByRef udt As FileFormat.EstMojiListCJJxStructure,
                                       ByVal useSaveTable As Boolean) As Integer
        Dim errNum As Integer = 0
        Dim sQL As String
        Dim sWhere As String
        Dim dR As SQLiteDataReader = Nothing
        Dim fld As String
        Dim existsData As Boolean = False

        udt = New FileFormat.EstMojiListCJJxStructure

        If useSaveTable = True Then
            fld = "TblEstMojiListCJJ"
        Else
            fld = "EstMojiListCJJ"
        End If

        sWhere = " WHERE TblID=" & rec

        sQL = "Select * FROM " & fld & sWhere
        Try
            _command.CommandText = sQL
            dR = _command.ExecuteReader
            ' Reads at most one row.
            dR.Read()
            If dR.HasRows = True Then
                For iRow As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(iRow) = False Then
                        Select Case dR.GetName(iRow)
                            Case "Title" : udt.Title = CStr(dR.Item("Title"))
                            ' Stored through CInt, so a non-numeric value ends in the general
                            ' handler with 10000.
                            Case "KubiOnOff" : udt.KubiOnOff = CInt(dR.Item("KubiOnOff"))
                            Case "WakuWidth1" : udt.WakuWidth1 = CDbl(dR.Item("WakuWidth1"))
                            Case "WakuWidth2" : udt.WakuWidth2 = CDbl(dR.Item("WakuWidth2"))
                            Case "WakuWidth3" : udt.WakuWidth3 = CDbl(dR.Item("WakuWidth3"))
                            Case "WakuWidth4" : udt.WakuWidth4 = CDbl(dR.Item("WakuWidth4"))
                            Case "WakuWidth5" : udt.WakuWidth5 = CDbl(dR.Item("WakuWidth5"))
                            Case "WakuWidth6" : udt.WakuWidth6 = CDbl(dR.Item("WakuWidth6"))
                            Case "WakuHeight1" : udt.WakuHeight1 = CDbl(dR.Item("WakuHeight1"))
                            Case "WakuHeight2" : udt.WakuHeight2 = CDbl(dR.Item("WakuHeight2"))
                        End Select
                    End If
                Next
                existsData = True
            End If
            dR.Close()

            ' Returns 10000 when the query returned no row.
            If existsData = False Then errNum = 10000

        Catch ex As SQLiteException
            errNum = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errNum = 10000
        Finally
            ' Closes the reader when an exception interrupted the Try block before the earlier
            ' Close.
            If dR IsNot Nothing Then dR.Close()
        End Try

        Return errNum

    End Function

    ''' <summary>
    ''' Reads the same columns as LoadEstMojiListCJJ except that widths stop at WakuWidth5. Any
    ''' WakuWidth6 column in the table would be ignored.
    ''' </summary>
    Private Function LoadEstMojiListGJJ(ByVal rec As Integer, ByRef udt As FileFormat.EstMojiListGJJxStructure,
                                       ByVal useSaveTable As Boolean) As Integer
        Dim errNum As Integer = 0
        Dim sQL As String
        Dim sWhere As String
        Dim dR As SQLiteDataReader = Nothing
        Dim fld As String
        Dim existsData As Boolean = False

        udt = New FileFormat.EstMojiListGJJxStructure

        If useSaveTable = True Then
            fld = "TblEstMojiListGJJ"
        Else
            fld = "EstMojiListGJJ"
        End If

        ' The same unquoted TblID filter as the other four loaders.
        sWhere = " WHERE TblID=" & rec

        sQL = "Select * FROM " & fld & sWhere
        Try
            _command.CommandText = sQL
            dR = _command.ExecuteReader
            dR.Read()
            If dR.HasRows = True Then
                For iRow As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(iRow) = False Then
                        Select Case dR.GetName(iRow)
                            Case "Title" : udt.Title = CStr(dR.Item("Title"))
                            Case "KubiOnOff" : udt.KubiOnOff = CInt(dR.Item("KubiOnOff"))
                            Case "WakuWidth1" : udt.WakuWidth1 = CDbl(dR.Item("WakuWidth1"))
                            Case "WakuWidth2" : udt.WakuWidth2 = CDbl(dR.Item("WakuWidth2"))
                            Case "WakuWidth3" : udt.WakuWidth3 = CDbl(dR.Item("WakuWidth3"))
                            Case "WakuWidth4" : udt.WakuWidth4 = CDbl(dR.Item("WakuWidth4"))
                            Case "WakuWidth5" : udt.WakuWidth5 = CDbl(dR.Item("WakuWidth5"))
                            Case "WakuHeight1" : udt.WakuHeight1 = CDbl(dR.Item("WakuHeight1"))
                            Case "WakuHeight2" : udt.WakuHeight2 = CDbl(dR.Item("WakuHeight2"))
                        End Select
                    End If
                Next
                ' Set once the row exists, even if every column in it was NULL.
                existsData = True
            End If
            dR.Close()

            If existsData = False Then errNum = 10000

        Catch ex As SQLiteException
            errNum = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Records the exception message and returns 10000, the same code as the no-row case.
            errNum = 10000
        Finally
            If dR IsNot Nothing Then dR.Close()
        End Try

        ' The caller must check this code; udt is always a valid structure but may hold only
        ' defaults.
        Return errNum

    End Function

#End Region

End Class
End Namespace
