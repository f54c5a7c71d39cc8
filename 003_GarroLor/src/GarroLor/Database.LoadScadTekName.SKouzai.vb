' Reads the rows stored under one table id from a SQLite table into file-format structures, using
' either the "Tbl"-prefixed table or the plain one. LoadTekName fills a single record from the
' first matching row. LoadKouzaiList first sizes a 1-based array from GetRecordNumber and then
' fills it row by row. Both run their query through the shared _command and return 0 on success,
' the SQLite error code on a database exception, or 10000 for other failures, with those messages
' kept in _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Changes the caller's record in place and reads only the first matching row. Fields whose
    ''' column is null or absent keep the values they already had.
    ''' </summary>
    Private Function LoadTekName(ByVal tableId As Integer, ByRef record As FileFormat.ScadTekNamexStructure, Optional ByVal useTblTable As Boolean = False) As Integer
        Dim result As Integer = 0
        Dim tableName As String = ""
        Dim sql As String = ""
        Dim whereClause As String = ""
        Dim reader As SQLiteDataReader
        Dim found As Boolean = False

        If useTblTable = True Then
            tableName = "TblScadTekName"
        Else
            tableName = "ScadTekName"
        End If

        ' Because tableId is an Integer, the query is built directly, for example "Select * FROM
        ' ScadTekName WHERE TblID=7".
        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' HasRows tells whether the query matched anything, so an empty result skips the field
            ' copy and leaves found False.
            Call reader.Read()
            If reader.HasRows = True Then
                ' Matching each column by name rather than by position means column order does not
                ' matter and unknown columns are ignored. Null columns are skipped before CInt or
                ' CStr could see DBNull.
                For fieldIndex As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(fieldIndex) = False Then
                        Dim fieldName As String = reader.GetName(fieldIndex)
                        Select Case fieldName
                            Case "TblID"
                                record.TblID = CInt(reader.Item("TblID"))

                            ' Each Dnn column goes to the field Textnn.
                            Case "D10"
                                record.Text10 = CStr(reader.Item("D10"))
                            Case "D13"
                                record.Text13 = CStr(reader.Item("D13"))
                            Case "D16"
                                record.Text16 = CStr(reader.Item("D16"))
                            Case "D19"
                                record.Text19 = CStr(reader.Item("D19"))
                            Case "D22"
                                record.Text22 = CStr(reader.Item("D22"))
                            Case "D25"
                                record.Text25 = CStr(reader.Item("D25"))
                            Case "D29"
                                record.Text29 = CStr(reader.Item("D29"))
                            Case "D32"
                                record.Text32 = CStr(reader.Item("D32"))
                            Case "D35"
                                record.Text35 = CStr(reader.Item("D35"))
                            Case "D38"
                                record.Text38 = CStr(reader.Item("D38"))
                            Case "D41"
                                record.Text41 = CStr(reader.Item("D41"))
                        End Select
                    End If
                Next fieldIndex
                found = True
            End If
            Call reader.Close()

            ' A missing row is reported as 10000, the same code used for non-SQLite exceptions.
            If found = False Then
                result = 10000
            End If
        Catch ex As System.Data.SQLite.SQLiteException
            result = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        Return result
    End Function
    ''' <summary>
    ''' The filled array is 1-based and element 0 stays empty. For example, a count of 3 gives ReDim
    ''' records(3), so indexes 0 to 3 exist and only 1 to 3 hold rows.
    ''' </summary>
    Private Function LoadKouzaiList(ByVal tableId As Integer, ByRef records() As FileFormat.ScadSKouzaixStructure, Optional ByVal useTblTable As Boolean = False) As Integer
        Dim result As Integer
        Dim errorCode As Integer = 0
        Dim tableName As String = ""
        Dim sql As String = ""
        Dim whereClause As String = ""
        Dim reader As SQLiteDataReader = Nothing
        Dim count As Integer

        If useTblTable = True Then
            tableName = "TblScadSKouzai"
        Else
            tableName = "ScadSKouzai"
        End If

        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause

        ' The same table name and WHERE clause are passed here so the array size matches the query
        ' that follows.
        count = GetRecordNumber(tableName, whereClause)
        ' With no counted rows, the table is never queried and the result is 0, not 10000 as
        ' LoadTekName returns for an empty lookup.
        If count < 1 Then
            ReDim records(0)
            result = 0
        Else
            ReDim records(count)
            ' Each used slot gets a fresh structure, so fields with null or absent columns hold
            ' defaults rather than earlier data.
            For index As Integer = 1 To count Step 1
                records(index) = New FileFormat.ScadSKouzaixStructure
            Next index

            Try
                _command.CommandText = sql
                reader = _command.ExecuteReader()
                ' From here count is reused as the 1-based index of the row being filled.
                count = 0
                Do
                    Call reader.Read()
                    If reader.HasRows = False Then Exit Do
                    count = count + 1

                    For fieldIndex As Integer = 0 To reader.FieldCount - 1
                        If reader.IsDBNull(fieldIndex) = False Then
                            Dim fieldName As String = reader.GetName(fieldIndex)
                            Select Case fieldName
                                Case "TblID"
                                    records(count).TblID = CInt(reader.Item("TblID"))

                                Case "SmarkSYM"
                                    records(count).SmarkSYM = CStr(reader.Item("SmarkSYM"))
                                Case "Kozai"
                                    records(count).Kozai = CStr(reader.Item("Kozai"))
                                Case "ListKindL"
                                    records(count).ListKindL = CInt(reader.Item("ListKindL"))
                                Case "ListTextL"
                                    records(count).ListTextL = CStr(reader.Item("ListTextL"))
                                Case "ListKindR"
                                    records(count).ListKindR = CInt(reader.Item("ListKindR"))
                                Case "ListTextR"
                                    records(count).ListTextR = CStr(reader.Item("ListTextR"))
                                Case "DrawKind"
                                    records(count).DrawKind = CInt(reader.Item("DrawKind"))
                                Case "DrawText"
                                    records(count).DrawText = CStr(reader.Item("DrawText"))
                                Case "TokkiFlag"
                                    records(count).TokkiFlag = CInt(reader.Item("TokkiFlag"))
                            End Select
                        End If
                    Next fieldIndex
                Loop
                Call reader.Close()

                ' If no row was read at all, the result is 10000.
                If count = 0 Then
                    errorCode = 10000
                End If
            Catch ex As System.Data.SQLite.SQLiteException
                errorCode = ex.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                errorCode = 10000
            Finally
                ' Runs on every path, so the reader is released even when a field conversion
                ' throws.
                If reader IsNot Nothing Then reader.Close()
            End Try
            ' When the count was positive, the result is whatever code the query block set, which
            ' is 0 if nothing failed.
            result = errorCode
        End If

        Return result
    End Function


End Class
End Namespace
