' Loads the ParamCsv column of every ScadTagDef (or TblScadTagDef) row with the given TblID, in
' ascending ID order, into the ParamCsv array of the structure passed by reference. It first
' counts matching rows with GetRecordNumber to size the array, then reads them through the shared
' _command.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

        Private Function LoadParamCsv(ByVal tableId As Integer, ByRef tagDef As FileFormat.ScadTagDefxStructure,
            Optional ByVal useTblTable As Boolean = False) As Integer

            Dim result As Integer
            Dim errorCode As Integer = 0
            Dim tableName As String = ""
            Dim sql As String = ""
            Dim whereClause As String = ""
            If useTblTable Then
                tableName = "TblScadTagDef"
            Else
                tableName = "ScadTagDef"
            End If
            whereClause = " WHERE TblID=" & tableId & " ORDER BY ID ASC"
            sql = "Select * FROM " & tableName & whereClause
            Dim reader As SQLiteDataReader = Nothing
            ' The same WHERE clause is used for counting and reading, so the array size matches
            ' the rows read; no rows returns 0 with ParamCsv holding one empty slot.
            Dim count As Integer = GetRecordNumber(tableName, whereClause)
            If count < 1 Then
                ReDim tagDef.ParamCsv(0)
                result = 0 'nessun record trovato
            Else
                ' Rows are stored from index 1, since count is incremented before each store; for
                ' 3 rows the array is ParamCsv(0..3) and index 0 stays unused.
                ReDim tagDef.ParamCsv(count)
                Try
                    _command.CommandText = sql
                    reader = _command.ExecuteReader
                    count = 0
                    Do
                        reader.Read()
                        If Not reader.HasRows Then Exit Do
                        count += 1
                        For i As Integer = 0 To reader.FieldCount - 1
                            ' A NULL ParamCsv leaves that slot as Nothing.
                            If Not reader.IsDBNull(i) Then
                                Dim fieldName As String = reader.GetName(i)
                                Select Case fieldName
                                    Case "ParamCsv"
                                        tagDef.ParamCsv(count) = CStr(reader.Item("ParamCsv"))
                                End Select
                            End If
                        Next
                    Loop
                    reader.Close()
                    ' Error 10000 means rows were counted but none were read.
                    If count = 0 Then errorCode = 10000
                Catch caught As SQLiteException
                    ' SQLite failures return the provider's error code; other exceptions also
                    ' record their message in _lastErrorMessage.
                    errorCode = caught.ErrorCode
                Catch ex As Exception
                    _lastErrorMessage = ex.Message
                    errorCode = 10000
                Finally
                    If reader IsNot Nothing Then reader.Close()
                End Try

                result = errorCode

            End If
            Return result

        End Function

    End Class
End Namespace
