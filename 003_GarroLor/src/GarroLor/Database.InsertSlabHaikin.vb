' Writes an array of slab records into the TblSlabHaikin table through the class's shared SQLite
' command, one INSERT per element. The method builds a single parameterised statement once, then
' reuses it for each element by rebinding its parameters. The result is a status code rather than
' a row count: 0 for success or nothing to do, the SQLite error code on a database failure, or
' 10000 for any other failure.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "フィールド"

#End Region

    ''' <summary>
    ''' Inserts dData(1) to dData(UBound) under the given TblID and returns the status code. Element
    ''' 0 is never read, so callers must fill the array from index 1.
    ''' </summary>
    Private Function InsertSlabHaikin(ByVal TblID As Integer, ByVal dData() As FileFormat.TblSlabHaikinxStructure) As Integer
        Dim sSQL As String
        ' Status value returned to the caller; it starts at 0 so the early exits below report
        ' success with nothing written.
        Dim lngRtn As Integer = 0

        ' A Nothing array is treated as empty and writes no rows.
        If dData Is Nothing Then Return lngRtn

        ' Because index 0 is skipped, an array whose upper bound is 0 holds no data; an empty
        ' array has an upper bound of -1 and also ends here.
        If UBound(dData, 1) < 1 Then Return lngRtn

        ' Each column here has a placeholder of the same name in the VALUES list and a matching
        ' Parameters.Add in the loop, 49 in all. Adding or removing a column means changing all
        ' three places.
        sSQL = "INSERT INTO TblSlabHaikin("
        sSQL &= "TblID,"
        sSQL &= "ID,"
        sSQL &= "Fugo,"
        sSQL &= "SYU,"
        sSQL &= "ATU,"
        sSQL &= "JYU,"
        sSQL &= "HTyp,"
        sSQL &= "HOKO,"
        sSQL &= "MEUTEK_KEI1,"
        sSQL &= "MEUTEK_KEI2,"
        sSQL &= "MEUTEK_PIT,"
        sSQL &= "MEDTEK_KEI1,"
        sSQL &= "MEDTEK_KEI2,"
        sSQL &= "MEDTEK_PIT,"
        sSQL &= "MCUTEK_KEI1,"
        sSQL &= "MCUTEK_KEI2,"
        sSQL &= "MCUTEK_PIT,"
        sSQL &= "MCDTEK_KEI1,"
        sSQL &= "MCDTEK_KEI2,"
        sSQL &= "MCDTEK_PIT,"
        sSQL &= "MAXUTEK_KEI1,"
        sSQL &= "MAXUTEK_KEI2,"
        sSQL &= "MAXUTEK_PIT,"
        sSQL &= "MAXDTEK_KEI1,"
        sSQL &= "MAXDTEK_KEI2,"
        sSQL &= "MAXDTEK_PIT,"
        sSQL &= "SEUTEK_KEI1,"
        sSQL &= "SEUTEK_KEI2,"
        sSQL &= "SEUTEK_PIT,"
        sSQL &= "SEDTEK_KEI1,"
        sSQL &= "SEDTEK_KEI2,"
        sSQL &= "SEDTEK_PIT,"
        sSQL &= "SCUTEK_KEI1,"
        sSQL &= "SCUTEK_KEI2,"
        sSQL &= "SCUTEK_PIT,"
        sSQL &= "SCDTEK_KEI1,"
        sSQL &= "SCDTEK_KEI2,"
        sSQL &= "SCDTEK_PIT,"
        sSQL &= "SAYUTEK_KEI1,"
        sSQL &= "SAYUTEK_KEI2,"
        sSQL &= "SAYUTEK_PIT,"
        sSQL &= "SAYDTEK_KEI1,"
        sSQL &= "SAYDTEK_KEI2,"
        sSQL &= "SAYDTEK_PIT,"
        sSQL &= "HN1ATU,"
        sSQL &= "HN1LNG,"
        sSQL &= "HN2ATU,"
        sSQL &= "HN2LNG,"
        sSQL &= "ActiveFlag)"
        ' SQLite binds these @ names to the parameters added by name in the loop, so their order
        ' here need not match the Add calls.
        sSQL &= " VALUES (  "
        sSQL &= "@TblID,"
        sSQL &= "@ID,"
        sSQL &= "@Fugo,"
        sSQL &= "@SYU,"
        sSQL &= "@ATU,"
        sSQL &= "@JYU,"
        sSQL &= "@HTyp,"
        sSQL &= "@HOKO,"
        sSQL &= "@MEUTEK_KEI1,"
        sSQL &= "@MEUTEK_KEI2,"
        sSQL &= "@MEUTEK_PIT,"
        sSQL &= "@MEDTEK_KEI1,"
        sSQL &= "@MEDTEK_KEI2,"
        sSQL &= "@MEDTEK_PIT,"
        sSQL &= "@MCUTEK_KEI1,"
        sSQL &= "@MCUTEK_KEI2,"
        sSQL &= "@MCUTEK_PIT,"
        sSQL &= "@MCDTEK_KEI1,"
        sSQL &= "@MCDTEK_KEI2,"
        sSQL &= "@MCDTEK_PIT,"
        sSQL &= "@MAXUTEK_KEI1,"
        sSQL &= "@MAXUTEK_KEI2,"
        sSQL &= "@MAXUTEK_PIT,"
        sSQL &= "@MAXDTEK_KEI1,"
        sSQL &= "@MAXDTEK_KEI2,"
        sSQL &= "@MAXDTEK_PIT,"
        sSQL &= "@SEUTEK_KEI1,"
        sSQL &= "@SEUTEK_KEI2,"
        sSQL &= "@SEUTEK_PIT,"
        sSQL &= "@SEDTEK_KEI1,"
        sSQL &= "@SEDTEK_KEI2,"
        sSQL &= "@SEDTEK_PIT,"
        sSQL &= "@SCUTEK_KEI1,"
        sSQL &= "@SCUTEK_KEI2,"
        sSQL &= "@SCUTEK_PIT,"
        sSQL &= "@SCDTEK_KEI1,"
        sSQL &= "@SCDTEK_KEI2,"
        sSQL &= "@SCDTEK_PIT,"
        sSQL &= "@SAYUTEK_KEI1,"
        sSQL &= "@SAYUTEK_KEI2,"
        sSQL &= "@SAYUTEK_PIT,"
        sSQL &= "@SAYDTEK_KEI1,"
        sSQL &= "@SAYDTEK_KEI2,"
        sSQL &= "@SAYDTEK_PIT,"
        sSQL &= "@HN1ATU,"
        sSQL &= "@HN1LNG,"
        sSQL &= "@HN2ATU,"
        sSQL &= "@HN2LNG,"
        sSQL &= "@ActiveFlag)"

        ' One Try covers the whole loop, so the first failing element ends the method. Rows
        ' already inserted in earlier passes are not removed here, and later elements are not
        ' attempted.
        Try
            ' For example, with an upper bound of 3, elements 1, 2 and 3 are inserted with ID 1, 2
            ' and 3.
            For i As Integer = 1 To UBound(dData, 1)
                ' The same command object is reused for every row. Clearing first keeps the
                ' previous row's parameters from staying bound alongside the new ones.
                Me._command.Parameters.Clear()

                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                ' The row ID comes from the array position, not from a field of the record, so
                ' reordering the array renumbers the rows.
                Me._command.Parameters.Add("@ID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@Fugo", DbType.String).Value = dData(i).Fugo
                Me._command.Parameters.Add("@SYU", DbType.String).Value = dData(i).SYU
                Me._command.Parameters.Add("@ATU", DbType.Double).Value = dData(i).ATU
                Me._command.Parameters.Add("@JYU", DbType.Double).Value = dData(i).JYU
                Me._command.Parameters.Add("@HTyp", DbType.String).Value = dData(i).HTyp
                Me._command.Parameters.Add("@HOKO", DbType.String).Value = dData(i).HOKO
                ' Each nested group from here to SAYDTEK supplies three columns: KEI1 and KEI2 as
                ' strings and PIT as a double.
                Me._command.Parameters.Add("@MEUTEK_KEI1", DbType.String).Value = dData(i).MEUTEK.KEI1
                Me._command.Parameters.Add("@MEUTEK_KEI2", DbType.String).Value = dData(i).MEUTEK.KEI2
                Me._command.Parameters.Add("@MEUTEK_PIT", DbType.Double).Value = dData(i).MEUTEK.PIT
                Me._command.Parameters.Add("@MEDTEK_KEI1", DbType.String).Value = dData(i).MEDTEK.KEI1
                Me._command.Parameters.Add("@MEDTEK_KEI2", DbType.String).Value = dData(i).MEDTEK.KEI2
                Me._command.Parameters.Add("@MEDTEK_PIT", DbType.Double).Value = dData(i).MEDTEK.PIT
                Me._command.Parameters.Add("@MCUTEK_KEI1", DbType.String).Value = dData(i).MCUTEK.KEI1
                Me._command.Parameters.Add("@MCUTEK_KEI2", DbType.String).Value = dData(i).MCUTEK.KEI2
                Me._command.Parameters.Add("@MCUTEK_PIT", DbType.Double).Value = dData(i).MCUTEK.PIT
                Me._command.Parameters.Add("@MCDTEK_KEI1", DbType.String).Value = dData(i).MCDTEK.KEI1
                Me._command.Parameters.Add("@MCDTEK_KEI2", DbType.String).Value = dData(i).MCDTEK.KEI2
                Me._command.Parameters.Add("@MCDTEK_PIT", DbType.Double).Value = dData(i).MCDTEK.PIT
                Me._command.Parameters.Add("@MAXUTEK_KEI1", DbType.String).Value = dData(i).MAXUTEK.KEI1
                Me._command.Parameters.Add("@MAXUTEK_KEI2", DbType.String).Value = dData(i).MAXUTEK.KEI2
                Me._command.Parameters.Add("@MAXUTEK_PIT", DbType.Double).Value = dData(i).MAXUTEK.PIT
                Me._command.Parameters.Add("@MAXDTEK_KEI1", DbType.String).Value = dData(i).MAXDTEK.KEI1
                Me._command.Parameters.Add("@MAXDTEK_KEI2", DbType.String).Value = dData(i).MAXDTEK.KEI2
                Me._command.Parameters.Add("@MAXDTEK_PIT", DbType.Double).Value = dData(i).MAXDTEK.PIT
                Me._command.Parameters.Add("@SEUTEK_KEI1", DbType.String).Value = dData(i).SEUTEK.KEI1
                Me._command.Parameters.Add("@SEUTEK_KEI2", DbType.String).Value = dData(i).SEUTEK.KEI2
                Me._command.Parameters.Add("@SEUTEK_PIT", DbType.Double).Value = dData(i).SEUTEK.PIT
                Me._command.Parameters.Add("@SEDTEK_KEI1", DbType.String).Value = dData(i).SEDTEK.KEI1
                Me._command.Parameters.Add("@SEDTEK_KEI2", DbType.String).Value = dData(i).SEDTEK.KEI2
                Me._command.Parameters.Add("@SEDTEK_PIT", DbType.Double).Value = dData(i).SEDTEK.PIT
                Me._command.Parameters.Add("@SCUTEK_KEI1", DbType.String).Value = dData(i).SCUTEK.KEI1
                Me._command.Parameters.Add("@SCUTEK_KEI2", DbType.String).Value = dData(i).SCUTEK.KEI2
                Me._command.Parameters.Add("@SCUTEK_PIT", DbType.Double).Value = dData(i).SCUTEK.PIT
                Me._command.Parameters.Add("@SCDTEK_KEI1", DbType.String).Value = dData(i).SCDTEK.KEI1
                Me._command.Parameters.Add("@SCDTEK_KEI2", DbType.String).Value = dData(i).SCDTEK.KEI2
                Me._command.Parameters.Add("@SCDTEK_PIT", DbType.Double).Value = dData(i).SCDTEK.PIT
                Me._command.Parameters.Add("@SAYUTEK_KEI1", DbType.String).Value = dData(i).SAYUTEK.KEI1
                Me._command.Parameters.Add("@SAYUTEK_KEI2", DbType.String).Value = dData(i).SAYUTEK.KEI2
                Me._command.Parameters.Add("@SAYUTEK_PIT", DbType.Double).Value = dData(i).SAYUTEK.PIT
                Me._command.Parameters.Add("@SAYDTEK_KEI1", DbType.String).Value = dData(i).SAYDTEK.KEI1
                Me._command.Parameters.Add("@SAYDTEK_KEI2", DbType.String).Value = dData(i).SAYDTEK.KEI2
                Me._command.Parameters.Add("@SAYDTEK_PIT", DbType.Double).Value = dData(i).SAYDTEK.PIT
                ' These four double columns come straight from top-level fields of the record.
                Me._command.Parameters.Add("@HN1ATU", DbType.Double).Value = dData(i).HN1ATU
                Me._command.Parameters.Add("@HN1LNG", DbType.Double).Value = dData(i).HN1LNG
                Me._command.Parameters.Add("@HN2ATU", DbType.Double).Value = dData(i).HN2ATU
                Me._command.Parameters.Add("@HN2LNG", DbType.Double).Value = dData(i).HN2LNG
                ' ActiveFlag is bound as a 16-bit integer, as are TblID and ID.
                Me._command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = dData(i).ActiveFlag

                ' The statement text is the same on every pass and is assigned before each
                ' execution.
                Me._command.CommandText = sSQL
                ' ExecuteNonQuery returns the number of rows affected, normally 1 for a successful
                ' INSERT.
                lngRtn = Me._command.ExecuteNonQuery()
                ' A positive row count is turned into 0, so after the loop completes without
                ' error, lngRtn is 0 and not a count.
                If lngRtn > 0 Then lngRtn = 0
            Next
        Catch ex As SQLiteException
            ' Database failures return SQLite's own error code. _lastErrorMessage is not updated
            ' on this path.
            lngRtn = ex.ErrorCode
        Catch ex As Exception
            ' For non-SQLite failures, the message is kept in the class field so the caller can
            ' read it after seeing the generic code.
            Me._lastErrorMessage = ex.Message
            ' 10000 marks a failure that did not come from SQLite.
            lngRtn = 10000
        End Try

        ' The result is 0 on success or no data, the SQLite error code, or 10000.
        Return lngRtn
    End Function
End Class
End Namespace
