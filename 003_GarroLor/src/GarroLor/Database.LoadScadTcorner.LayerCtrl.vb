' Loads schedule data stored under one TblID from SQLite into the FileFormat structures. TblOnly
' picks between the "Tbl"-prefixed tables and the plain ones. LoadTcorner copies a single row into
' one structure. LoadLayerControls fills an array of layer controls, then passes each control's
' TblID and TableNo to LoadScadLayers to fill that control's Layer member. Both return 0 on
' success, 10000 when no row is found or a non-SQLite error occurs, and the SQLite error code for
' a SQLiteException; both run their query through the shared _command object.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4.SC

Namespace GarroLor
Partial Public Class Database

#Region "Schedule"

    ''' <summary>
    ''' Only the first matching row is used. Tcorner is passed ByRef and a field is overwritten only
    ''' when its column exists and is not NULL, so every other field keeps whatever value the caller
    ''' passed in.
    ''' </summary>
    Private Function LoadTcorner(ByVal TblID As Integer, ByRef Tcorner As FileFormat.ScadTcornerxStructure, Optional ByVal TblOnly As Boolean = False) As Integer
        LoadTcorner = 0

        Dim TblName As String = ""
        Dim sql As String = ""
        Dim sqlWhere As String = ""
        Dim reader As SQLiteDataReader
        Dim Exist As Boolean = False

        ' With TblOnly the query reads TblScadTcorner instead of ScadTcorner; the column handling
        ' below is the same for both tables.
        If TblOnly Then
            TblName = "TblScadTcorner"
        Else
            TblName = "ScadTcorner"
        End If

        ' TblID is joined straight into the SQL text; for TblID 7 the query becomes "Select * FROM
        ' ScadTcorner WHERE TblID=7".
        sqlWhere = " WHERE TblID=" & TblID
        sql = "Select * FROM " & TblName & sqlWhere

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' A single Read positions the reader on the first row, and any further rows with the
            ' same TblID are ignored.
            reader.Read()

            If reader.HasRows Then
                For i As Integer = 0 To reader.FieldCount - 1
                    ' A NULL column is skipped rather than converted, because CDbl or CInt on
                    ' DBNull would throw and send the function to the generic catch with result
                    ' 10000.
                    If Not reader.IsDBNull(i) Then
                        ' Columns are matched by name, so column order does not matter and a
                        ' column with no Case is silently ignored.
                        Select Case reader.GetName(i)
                            Case "TblID"
                                Tcorner.TblID = CInt(reader.Item("TblID"))
                            Case "Mark01"
                                ' Each Mark value goes through CDbl, so an integer column value of
                                ' 3 is stored as 3.0.
                                Tcorner.Mark01 = CDbl(reader.Item("Mark01"))
                            Case "Mark02"
                                Tcorner.Mark02 = CDbl(reader.Item("Mark02"))
                            Case "Mark03"
                                Tcorner.Mark03 = CDbl(reader.Item("Mark03"))
                            Case "Mark04"
                                Tcorner.Mark04 = CDbl(reader.Item("Mark04"))
                            Case "Mark05"
                                Tcorner.Mark05 = CDbl(reader.Item("Mark05"))
                            Case "Mark06"
                                Tcorner.Mark06 = CDbl(reader.Item("Mark06"))
                            Case "Mark07"
                                Tcorner.Mark07 = CDbl(reader.Item("Mark07"))
                            Case "Mark08"
                                Tcorner.Mark08 = CDbl(reader.Item("Mark08"))
                            Case "Mark09"
                                Tcorner.Mark09 = CDbl(reader.Item("Mark09"))
                            Case "Mark10"
                                Tcorner.Mark10 = CDbl(reader.Item("Mark10"))
                            Case "Mark11"
                                Tcorner.Mark11 = CDbl(reader.Item("Mark11"))
                            Case "Mark12"
                                Tcorner.Mark12 = CDbl(reader.Item("Mark12"))
                            Case "Mark13"
                                Tcorner.Mark13 = CDbl(reader.Item("Mark13"))
                            Case "Mark14"
                                Tcorner.Mark14 = CDbl(reader.Item("Mark14"))
                            Case "Mark15"
                                Tcorner.Mark15 = CDbl(reader.Item("Mark15"))
                            Case "Mark16"
                                Tcorner.Mark16 = CDbl(reader.Item("Mark16"))
                            Case "Mark17"
                                Tcorner.Mark17 = CDbl(reader.Item("Mark17"))
                            Case "Mark18"
                                Tcorner.Mark18 = CDbl(reader.Item("Mark18"))
                            Case "Mark19"
                                Tcorner.Mark19 = CDbl(reader.Item("Mark19"))
                            Case "Mark20"
                                Tcorner.Mark20 = CDbl(reader.Item("Mark20"))
                            Case "Mark21"
                                Tcorner.Mark21 = CDbl(reader.Item("Mark21"))
                            Case "Mark22"
                                Tcorner.Mark22 = CDbl(reader.Item("Mark22"))
                            Case "Mark23"
                                Tcorner.Mark23 = CDbl(reader.Item("Mark23"))
                            Case "Mark24"
                                Tcorner.Mark24 = CDbl(reader.Item("Mark24"))
                            Case "Mark25"
                                Tcorner.Mark25 = CDbl(reader.Item("Mark25"))
                            Case "Mark26"
                                Tcorner.Mark26 = CDbl(reader.Item("Mark26"))
                            Case "Mark27"
                                Tcorner.Mark27 = CDbl(reader.Item("Mark27"))
                            Case "Mark28"
                                Tcorner.Mark28 = CDbl(reader.Item("Mark28"))
                            Case "Mark29"
                                Tcorner.Mark29 = CDbl(reader.Item("Mark29"))
                            Case "Mark30"
                                Tcorner.Mark30 = CDbl(reader.Item("Mark30"))
                            Case "Mark31"
                                Tcorner.Mark31 = CDbl(reader.Item("Mark31"))
                            Case "Mark32"
                                Tcorner.Mark32 = CDbl(reader.Item("Mark32"))
                            Case "Mark33"
                                Tcorner.Mark33 = CDbl(reader.Item("Mark33"))
                            Case "Mark34"
                                Tcorner.Mark34 = CDbl(reader.Item("Mark34"))
                            Case "Mark35"
                                Tcorner.Mark35 = CDbl(reader.Item("Mark35"))
                            Case "Mark36"
                                Tcorner.Mark36 = CDbl(reader.Item("Mark36"))
                            Case "Mark37"
                                Tcorner.Mark37 = CDbl(reader.Item("Mark37"))
                            Case "Mark38"
                                Tcorner.Mark38 = CDbl(reader.Item("Mark38"))
                            Case "Mark39"
                                Tcorner.Mark39 = CDbl(reader.Item("Mark39"))
                            Case "Mark40"
                                Tcorner.Mark40 = CDbl(reader.Item("Mark40"))
                            Case "Mark41"
                                Tcorner.Mark41 = CDbl(reader.Item("Mark41"))
                            Case "Mark42"
                                Tcorner.Mark42 = CDbl(reader.Item("Mark42"))
                            Case "Mark43"
                                Tcorner.Mark43 = CDbl(reader.Item("Mark43"))
                            Case "Mark44"
                                Tcorner.Mark44 = CDbl(reader.Item("Mark44"))
                            Case "Mark45"
                                Tcorner.Mark45 = CDbl(reader.Item("Mark45"))
                            Case "Mark46"
                                Tcorner.Mark46 = CDbl(reader.Item("Mark46"))
                            Case "Mark47"
                                Tcorner.Mark47 = CDbl(reader.Item("Mark47"))
                        End Select
                    End If
                Next
                ' Exist becomes True once a row has been seen, even if every column in it was
                ' NULL.
                Exist = True
            End If
            reader.Close()

            ' A missing row is not an exception, so it is turned into the same 10000 code used for
            ' non-SQLite failures.
            If Not Exist Then
                LoadTcorner = 10000
            End If
        Catch ex As SQLiteException
            ' A database error returns SQLite's own error code, which lets callers tell it apart
            ' from the 10000 "not found or other failure" case.
            LoadTcorner = ex.ErrorCode
        Catch exp As Exception
            ' Only non-SQLite exceptions record their message in _lastErrorMessage; the SQLite
            ' branch above leaves it unchanged.
            _lastErrorMessage = exp.Message
            LoadTcorner = 10000
        End Try
    End Function

    ''' <summary>
    ''' LayerCtrl comes back 1-based: element 0 is never filled here. After the control rows are
    ''' read, each control's Layer array is loaded through LoadScadLayers with the same TblOnly
    ''' choice.
    ''' </summary>
    Private Function LoadLayerControls(ByVal TblID As Integer, ByRef LayerCtrl As FileFormat.ScadLayerCtrlxStructure(), Optional ByVal TblOnly As Boolean = False) As Integer
        LoadLayerControls = 0

        Dim i As Integer
        Dim TblName As String = ""
        Dim sql As String = ""
        Dim sqlWhere As String = ""
        Dim records As Integer
        Dim reader As SQLiteDataReader = Nothing

        If TblOnly Then
            TblName = "TblScadLayerCtrl"
        Else
            TblName = "ScadLayerCtrl"
        End If

        sqlWhere = " WHERE TblID=" & TblID
        sql = "Select * FROM " & TblName & sqlWhere

        ' The row count from GetRecordNumber, using the same table and WHERE clause, sizes the
        ' array before the query runs.
        records = GetRecordNumber(TblName, sqlWhere)
        If records < 1 Then
            ' With no rows the caller gets a one-element array and a result of 0, so an empty set
            ' is treated as success here, unlike in LoadTcorner.
            ReDim LayerCtrl(0)
            Return 0
        End If

        ' ReDim to records gives indices 0 through records; for 3 rows the array has 4 slots and
        ' slots 1 to 3 receive data.
        ReDim LayerCtrl(records)
        ' Each used slot gets a fresh instance before the reader fills it; slot 0 is not
        ' initialized.
        For i = 1 To records
            LayerCtrl(i) = New FileFormat.ScadLayerCtrlxStructure
        Next

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' records is reused as a running row index, so the first row read goes into
            ' LayerCtrl(1).
            records = 0

            While (True)
                reader.Read()
                If Not reader.HasRows Then
                    Exit While
                End If
                records = records + 1

                ' Fields are assigned by column name as in LoadTcorner; NULL columns leave the new
                ' instance's defaults in place.
                For i = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(i) Then
                        Select Case reader.GetName(i)
                            Case "TblID"
                                LayerCtrl(records).TblID = CInt(reader.Item("TblID"))
                            Case "TableNo"
                                LayerCtrl(records).TableNo = CInt(reader.Item("TableNo"))
                            Case "TableName"
                                LayerCtrl(records).TableName = CStr(reader.Item("TableName"))
                            Case "UseFlag"
                                LayerCtrl(records).UseFlag = CStr(reader.Item("UseFlag"))
                            Case "CadType"
                                LayerCtrl(records).CadType = CInt(reader.Item("CadType"))
                        End Select
                    End If
                Next
            End While
            ' The reader is closed before the per-control layer loads start, so no reader from
            ' this query stays open while LoadScadLayers runs.
            reader.Close()

            ' Reaching this point with records still 0 means no row was read, and that is reported
            ' as 10000.
            If records = 0 Then
                LoadLayerControls = 10000
            Else
                For i = 1 To records
                    ' The result is reassigned on each pass, so after the loop the function
                    ' returns the code of the final LoadScadLayers call; for two controls, the
                    ' second call's code is returned.
                    LoadLayerControls = LoadScadLayers(LayerCtrl(i).TblID, _
                                                       LayerCtrl(i).TableNo, _
                                                       LayerCtrl(i).Layer, TblOnly)
                Next
            End If
        Catch ex As SQLiteException
            ' As in LoadTcorner, SQLite failures return their error code, and other exceptions
            ' store their message and return 10000.
            LoadLayerControls = ex.ErrorCode
        Catch exp As Exception
            _lastErrorMessage = exp.Message
            LoadLayerControls = 10000
        Finally
            ' Closing in Finally also releases the reader when an exception left it open before
            ' the explicit close above was reached.
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Function

#End Region

End Class
End Namespace
