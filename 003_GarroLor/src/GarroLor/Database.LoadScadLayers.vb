' Loads layer, layer-attribute, line-kind and drawing-edit settings from SQLite tables into
' caller-supplied structures, with tMode choosing between a Tbl-prefixed table and the plain
' table. The three array loaders first ask GetRecordNumber for the row count under the same WHERE
' clause, size the ByRef array to that count with slot 0 left unused, then walk a data reader and
' copy each non-null column by name. The line-kind loader fills a single structure from the first
' matching row. All four share the class's _command object and return 0 on success, the SQLite
' error code on a database error, or 10000 otherwise. Option Strict Off lets the Object values
' from the reader's Item be assigned straight to typed fields.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
Partial Public Class Database

    '^Pn
    ''.-------------------------------------------------------------------------------
    ''.GetData  CL[ER:v   ScadLayerxStructure
    ''.(Input)
    Private Function LoadScadLayers(ByVal TblID As Integer, ByVal TableNo As Integer,
                               ByRef kLayerx() As ScadLayerxStructure,
                               Optional ByVal tMode As Boolean = False) As Integer

        ' oReturn starts at 0, so a read that fills at least one row with no exception returns 0.
        Dim i As Integer, oCount As Integer, oReturn As Integer = 0
        Dim sCommand As String, sDB As String = ""
        Dim sWhere As String = ""

        ' One flag picks the table for both the count and the select, so the array is sized from
        ' the same table it is filled from.
        If tMode = True Then
            sDB = "TblScadLayer"
        Else
            sDB = "ScadLayer"
        End If

        ' With TblID 5 and TableNo 2 this gives " WHERE TblID=5 AND TableNo=2" and the command
        ' "Select * FROM ScadLayer WHERE TblID=5 AND TableNo=2" when tMode is False.
        sWhere = " WHERE TblID=" & TblID & " AND TableNo=" & TableNo
        sCommand = "Select * FROM " & sDB & sWhere

        oCount = GetRecordNumber(sDB, sWhere)
        ' When no rows match, the array shrinks to a single unused slot and 0 is returned. An
        ' empty table therefore counts as success here, unlike the 10000 returned when the reader
        ' itself yields no row.
        If oCount < 1 Then
            ReDim kLayerx(0)
            Return 0
        End If
        ' ReDim to the count gives indexes 0 through oCount. For example, 3 rows give
        ' kLayerx(0..3), with the rows stored in 1..3.
        ReDim kLayerx(oCount)
        ' Each used slot gets a fresh instance before any field is set by column name.
        For i = 1 To oCount
            kLayerx(i) = New ScadLayerxStructure
        Next i

        Dim cm As SQLiteDataReader
        Try
            ' _command is shared by every loader, so its CommandText is replaced here and the
            ' reader has to be closed before another loader uses the command.
            _command.CommandText = sCommand
            cm = _command.ExecuteReader()

            ' oCount is reused from the row count as the 1-based index of the row being copied.
            oCount = 0
            Do
                cm.Read()
                If cm.HasRows = False Then
                    Exit Do
                End If
                oCount = oCount + 1

                For i = 0 To cm.FieldCount - 1
                    ' Null columns are skipped, so those fields keep the values the fresh instance
                    ' started with.
                    If cm.IsDBNull(i) Then Continue For
                    ' Columns are matched by name rather than position, so the column order in the
                    ' table does not matter and columns not listed are ignored.
                    Select Case cm.GetName(i)
                        Case "TblID"
                            kLayerx(oCount).TblID = cm.Item("TblID")
                        Case "TableNo"
                            kLayerx(oCount).TableNo = cm.Item("TableNo")
                        Case "LayID"
                            kLayerx(oCount).LayID = cm.Item("LayID")
                        Case "LayBui"
                            kLayerx(oCount).LayBui = cm.Item("LayBui")
                        Case "LayKind"
                            kLayerx(oCount).LayKind = cm.Item("LayKind")
                        Case "LayAttrib"
                            kLayerx(oCount).LayAttrib = cm.Item("LayAttrib")
                        Case "LayName"
                            kLayerx(oCount).LayName = cm.Item("LayName")
                        Case "LayLineKind"
                            kLayerx(oCount).LayLineKind = cm.Item("LayLineKind")
                        Case "LayColorNo"
                            kLayerx(oCount).LayColorNo = cm.Item("LayColorNo")
                    End Select
                Next
            Loop
            cm.Close()
            ' A positive count with no row returned by the reader is reported as 10000.
            If oCount = 0 Then oReturn = 10000

        Catch ex As SQLiteException
            ' SQLite errors return the provider's error code and leave _lastErrorMessage
            ' unchanged.
            oReturn = ex.ErrorCode

        Catch ex As Exception
            ' Any other exception stores its message in _lastErrorMessage and returns 10000.
            _lastErrorMessage = ex.Message
            oReturn = 10000
        End Try

        Return oReturn
    End Function

    '^Pn
    ''.-------------------------------------------------------------------------------
    ''.GetData  ScadLayZokux
    ''.(Input)
    Private Function LoadScadLayZoku(ByVal TblID As Integer,
                               ByRef kLayerx() As ScadLayZokuxStructure,
                               Optional ByVal tMode As Boolean = False) As Integer

        Dim i As Integer, oCount As Integer, oReturn As Integer = 0
        Dim sCommand As String, sDB As String = ""
        Dim sWhere As String = ""

        If tMode = True Then
            sDB = "TblScadLayZoku"
        Else
            sDB = "ScadLayZoku"
        End If

        ' The attribute tables are filtered by TblID only, with no TableNo condition.
        sWhere = " WHERE TblID=" & TblID
        sCommand = "Select * FROM " & sDB & sWhere

        ' The count uses the same table and WHERE text as the select, so the array bound matches
        ' the rows being read.
        oCount = GetRecordNumber(sDB, sWhere)
        If oCount < 1 Then
            ReDim kLayerx(0)
            Return 0
        End If
        ReDim kLayerx(oCount)
        For i = 1 To oCount
            kLayerx(i) = New ScadLayZokuxStructure
        Next i

        Dim cm As SQLiteDataReader
        Try
            _command.CommandText = sCommand
            cm = _command.ExecuteReader()

            oCount = 0
            Do
                cm.Read()
                If cm.HasRows = False Then
                    Exit Do
                End If
                oCount = oCount + 1

                For i = 0 To cm.FieldCount - 1
                    ' Null columns are skipped, and the remaining columns fill LayNo, LayName,
                    ' LayLineKind and LayColorNo by name.
                    If cm.IsDBNull(i) Then Continue For
                    Select Case cm.GetName(i)
                        Case "TblID"
                            kLayerx(oCount).TblID = cm.Item("TblID")
                        Case "LayNo"
                            kLayerx(oCount).LayNo = cm.Item("LayNo")
                        Case "LayName"
                            kLayerx(oCount).LayName = cm.Item("LayName")
                        Case "LayLineKind"
                            kLayerx(oCount).LayLineKind = cm.Item("LayLineKind")
                        Case "LayColorNo"
                            kLayerx(oCount).LayColorNo = cm.Item("LayColorNo")
                    End Select
                Next
            Loop
            cm.Close()
            ' A positive count with no row from the reader is reported as 10000, as in the layer
            ' loader.
            If oCount = 0 Then oReturn = 10000

        Catch ex As SQLiteException
            oReturn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            oReturn = 10000
        End Try

        Return oReturn
    End Function


    '^Pn
    ''.-------------------------------------------------------------------------------
    ''.GetData  ScadLineKind
    ''.(Input)
    Private Function LoadScadLineKind(ByVal TblID As Integer, ByRef kLayerx As ScadLineKindxStructure,
                               Optional ByVal tMode As Boolean = False) As Integer

        Dim i As Integer, oReturn As Integer = 0
        Dim sCommand As String, sDB As String = ""
        ' No row count is taken here, because the result is a single ByRef structure rather than
        ' an array.
        Dim cm As SQLiteDataReader
        Dim iFind As Boolean = False
        Dim sWhere As String = ""

        If tMode = True Then
            sDB = "TblScadLineKind"
        Else
            sDB = "ScadLineKind"
        End If

        sWhere = " WHERE TblID=" & TblID
        sCommand = "Select * FROM " & sDB & sWhere

        Try
            _command.CommandText = sCommand
            cm = _command.ExecuteReader()

            ' Read is called once, so only the first matching row is copied and any further rows
            ' are ignored.
            cm.Read()
            If cm.HasRows = True Then
                ' The structure is not reset first, so any field whose column is null or absent
                ' keeps the value the caller passed in.
                For i = 0 To cm.FieldCount - 1
                    If cm.IsDBNull(i) Then Continue For
                    Select Case cm.GetName(i)
                        Case "TblID"
                            kLayerx.TblID = cm.Item("TblID")
                        Case "LineHoso"
                            kLayerx.LineHoso = cm.Item("LineHoso")
                        Case "LineRegular"
                            kLayerx.LineRegular = cm.Item("LineRegular")
                        Case "LineFuto"
                            kLayerx.LineFuto = cm.Item("LineFuto")
                    End Select
                Next
                iFind = True
            End If
            cm.Close()
            ' Unlike the array loaders, finding no row at all returns 10000 instead of 0.
            If iFind = False Then oReturn = 10000

        Catch ex As SQLiteException
            oReturn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            oReturn = 10000
        End Try

        Return oReturn
    End Function


    ''' <summary>
    ''' Reads drawing-edit entries for one TblID into a 1-based array using the same count, size and
    ''' fill sequence as LoadScadLayers, copying ID, Bunrui, FileTitle, IndexNo and ValueText by
    ''' column name.
    ''' </summary>
    Private Function LoadScadSakuzuEdit(ByVal TblID As Integer, ByRef kLayerx() As ScadSakuzuEditxStructure,
                               Optional ByVal tMode As Boolean = False) As Integer

        Dim i As Integer, oCount As Integer, oReturn As Integer = 0
        Dim sCommand As String, sDB As String = ""
        Dim sWhere As String = ""

        If tMode = True Then
            sDB = "TblScadSakuzuEdit"
        Else
            sDB = "ScadSakuzuEdit"
        End If

        sWhere = " WHERE TblID=" & TblID
        sCommand = "Select * FROM " & sDB & sWhere

        oCount = GetRecordNumber(sDB, sWhere)
        ' No matching rows gives a one-slot array and a return of 0.
        If oCount < 1 Then
            ReDim kLayerx(0)
            Return 0
        End If
        ReDim kLayerx(oCount)
        For i = 1 To oCount
            kLayerx(i) = New ScadSakuzuEditxStructure
        Next i

        Dim cm As SQLiteDataReader
        Try
            _command.CommandText = sCommand
            cm = _command.ExecuteReader()

            oCount = 0
            Do
                cm.Read()
                If cm.HasRows = False Then
                    Exit Do
                End If
                oCount = oCount + 1

                For i = 0 To cm.FieldCount - 1
                    ' Null columns are skipped, leaving the fresh instance's starting value in
                    ' place.
                    If cm.IsDBNull(i) Then Continue For
                    Select Case cm.GetName(i)
                        Case "TblID"
                            kLayerx(oCount).TblID = cm.Item("TblID")
                        Case "ID"
                            kLayerx(oCount).ID = cm.Item("ID")
                        Case "Bunrui"
                            kLayerx(oCount).Bunrui = cm.Item("Bunrui")
                        Case "FileTitle"
                            kLayerx(oCount).FileTitle = cm.Item("FileTitle")
                        Case "IndexNo"
                            kLayerx(oCount).IndexNo = cm.Item("IndexNo")
                        Case "ValueText"
                            kLayerx(oCount).ValueText = cm.Item("ValueText")
                    End Select
                Next
            Loop
            cm.Close()
            ' A positive count with no row from the reader is reported as 10000.
            If oCount = 0 Then oReturn = 10000

        Catch ex As SQLiteException
            oReturn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            oReturn = 10000
        End Try

        Return oReturn
    End Function

End Class
End Namespace
