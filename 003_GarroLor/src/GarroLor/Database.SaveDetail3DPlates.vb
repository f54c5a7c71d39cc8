' Writes 3D detail plates with their corner points into SQLite tables, and reads hoop-stop records
' back, inside the Database class. SavePlates inserts one Detail3DPlate row per plate and then
' hands that plate's points to SavePoints, which inserts them into Detail3DPoint under the same
' RecID, TekID and SolID. LoadHoopStops counts the matching Detail3DHoopStp rows, fills a 1-based
' array column by column, closes the reader, and then loads each stop's solids through
' LoadSolidRecords. All three methods share the class's _command object, so each insert resets its
' parameters and CommandText. Each method returns 0 on success, an SQLite error code, or 10000
' with _lastErrorMessage set.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4
Imports System.Math
Imports System.Data
Imports SCLib4.FileMg
Imports SCLib4.QCFunctions
Imports SCLib4.CadFunctions
Imports System.Linq
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' Plate is treated as 1-based and element 0 is never written. For example, with UBound 3 the
    ''' method inserts rows with SolID 1, 2 and 3. If Plate is Nothing, UBound throws, and the
    ''' general handler returns 10000.
    ''' </summary>
    Private Function SavePlates(ByVal BzType As Integer, ByVal ParentName As String, ByVal RecID As Integer, ByVal TekID As Integer, ByVal Plate() As Detail3DPlatexStructrue) As Integer
        Dim sqlstr As String
        Dim rt As Integer = 0
        sqlstr = "INSERT INTO Detail3DPlate("
        sqlstr += "RecID,"
        sqlstr += "TekID,"
        sqlstr += "ParentName,"
        sqlstr += "SolID,"
        sqlstr += "BzType,"
        sqlstr += "PosFlag,"
        sqlstr += "Kei,"
        sqlstr += "PlateSize,"
        sqlstr += "PlateType,"
        sqlstr += "PointNum)"
        sqlstr += " VALUES (  "
        sqlstr += "@RecID,"
        sqlstr += "@TekID,"
        sqlstr += "@ParentName,"
        sqlstr += "@SolID,"
        sqlstr += "@BzType,"
        sqlstr += "@PosFlag,"
        sqlstr += "@Kei,"
        sqlstr += "@PlateSize,"
        sqlstr += "@PlateType,"
        sqlstr += "@PointNum)"
        Try
            ' An array holding only element 0 gives n = 0, so nothing is inserted and 0 is
            ' returned.
            Dim i As Integer, n As Integer = UBound(Plate)
            For i = 1 To n
                ' The parameters are cleared on every pass because _command is shared, and
                ' SavePoints refills it inside the same iteration. Without clearing, Add would
                ' stack duplicate parameter names.
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = RecID
                _command.Parameters.Add("@TekID", DbType.Int16).Value = TekID
                _command.Parameters.Add("@ParentName", DbType.String).Value = ParentName
                ' The loop index becomes SolID, and the same value is passed to SavePoints so that
                ' point rows can be joined to their plate.
                _command.Parameters.Add("@SolID", DbType.Int32).Value = i
                _command.Parameters.Add("@BzType", DbType.Int16).Value = BzType
                _command.Parameters.Add("@PosFlag", DbType.Int16).Value = Plate(i).PosFlag
                _command.Parameters.Add("@Kei", DbType.String).Value = Plate(i).Kei
                _command.Parameters.Add("@PlateSize", DbType.String).Value = Plate(i).PlateSize
                _command.Parameters.Add("@PlateType", DbType.Int16).Value = Plate(i).PlateType
                _command.Parameters.Add("@PointNum", DbType.Int16).Value = Plate(i).PointNum
                _command.CommandText = sqlstr
                rt = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected row count, so a positive count is folded to
                ' 0 and rt reads as a status code.
                If rt > 0 Then rt = 0
                If Plate(i).Points IsNot Nothing Then
                    ' Point rows take the parent name with "Detail3DPlate" appended, so "Beam"
                    ' becomes "BeamDetail3DPlate". This keeps them apart from points saved under
                    ' the bare parent name.
                    rt = SavePoints(BzType, ParentName & "Detail3DPlate", RecID, TekID, i, Plate(i).Points)
                    ' The loop stops at the first failing point save, so later plates are not
                    ' inserted. Rows already written stay in the table.
                    If rt <> 0 Then Exit For
                End If
            Next
        Catch ex As SQLiteException
            ' The SQLite error code is returned as it is, so callers can tell it apart from the
            ' generic 10000.
            rt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rt = 10000
        End Try
        Return rt
    End Function
    ''' <summary>
    ''' SavePoints follows the same insert pattern as SavePlates, with pts also treated as 1-based.
    ''' It inserts one row per point, and the loop index becomes PointID.
    ''' </summary>
    Private Function SavePoints(ByVal BzType As Integer, ByVal ParentName As String,
                                ByVal RecID As Integer, ByVal TekID As Integer, ByVal SolID As Integer,
                                ByVal pts() As Detail3DPointxStructure) As Integer
        Dim sqlstr As String
        Dim rt As Integer = 0
        sqlstr = "INSERT INTO Detail3DPoint("
        sqlstr += "RecID,"
        sqlstr += "TekID,"
        sqlstr += "ParentName,"
        sqlstr += "SolID,"
        sqlstr += "PointID,"
        sqlstr += "X,"
        sqlstr += "Y,"
        sqlstr += "Z,"
        sqlstr += "BzType)"
        sqlstr += " VALUES (  "
        sqlstr += "@RecID,"
        sqlstr += "@TekID,"
        sqlstr += "@ParentName,"
        sqlstr += "@SolID,"
        sqlstr += "@PointID,"
        sqlstr += "@X,"
        sqlstr += "@Y,"
        sqlstr += "@Z,"
        sqlstr += "@BzType)"
        Try
            Dim i As Integer, n As Integer = UBound(pts)
            For i = 1 To n
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = RecID
                _command.Parameters.Add("@TekID", DbType.Int16).Value = TekID
                _command.Parameters.Add("@SolID", DbType.Int32).Value = SolID
                _command.Parameters.Add("@ParentName", DbType.String).Value = ParentName
                ' PointID is sent as Int16, so it holds the point's position in pts, starting at
                ' 1.
                _command.Parameters.Add("@PointID", DbType.Int16).Value = i
                _command.Parameters.Add("@X", DbType.Double).Value = pts(i).x
                _command.Parameters.Add("@Y", DbType.Double).Value = pts(i).y
                _command.Parameters.Add("@Z", DbType.Double).Value = pts(i).z
                _command.Parameters.Add("@BzType", DbType.Int16).Value = BzType
                _command.CommandText = sqlstr
                rt = _command.ExecuteNonQuery()
                If rt > 0 Then rt = 0
            Next
        Catch ex As SQLiteException
            rt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rt = 10000
        End Try
        Return rt
    End Function
    ''' <summary>
    ''' hpstp is passed ByRef and is first reset to a single unused element, so a caller that finds
    ''' no rows still gets a valid, empty 1-based array.
    ''' </summary>
    Private Function LoadHoopStops(ByVal BzType As Integer, ByVal ParentName As String, ByVal RecID As Integer, ByRef hpstp() As Detail3DHoopStpxStructure) As Integer
        Dim sqlstr As String, filter As String
        Dim rt As Integer = 0

        ReDim hpstp(0)
        ' The parent name "HoopStps" selects HoopStpKind 0, and any other name selects kind 1. The
        ' integer values are concatenated straight into the WHERE text.
        If ParentName = "HoopStps" Then
            filter = " WHERE BzType=" & BzType & " And RecID=" & RecID & " And HoopStpKind=0"
        Else
            filter = " WHERE BzType=" & BzType & " And RecID=" & RecID & " And HoopStpKind=1"
        End If

        Dim recN As Integer = GetRecordNumber("Detail3DHoopStp", filter)
        sqlstr = "Select * FROM Detail3DHoopStp" & filter
        ' When no rows match, the method returns 0 with hpstp holding only element 0.
        If recN < 1 Then
            Return 0
        End If
        ReDim hpstp(recN)
        ' k stores each row's HoopStpID at the same index as hpstp, so that each stop's solids can
        ' be fetched after the reader is closed.
        Dim k(recN) As Integer
        For i As Integer = 1 To recN
            ' Every slot gets a fresh instance before the reader assigns its fields one by one.
            hpstp(i) = New Detail3DHoopStpxStructure
        Next
        Dim dr As SQLiteDataReader = Nothing
        Dim fieldnum As Integer, n As Integer
        Dim fieldname As String

        Try
            _command.CommandText = sqlstr
            dr = _command.ExecuteReader()
            ' n counts rows from 1 to match the 1-based hpstp and k arrays.
            n = 1
            Do
                dr.Read()
                If dr.HasRows = False Then
                    Exit Do
                End If
                fieldnum = dr.FieldCount - 1
                For i As Integer = 0 To fieldnum
                    ' NULL columns are skipped, leaving whatever value the new instance already
                    ' holds.
                    If dr.IsDBNull(i) = True Then
                        Continue For
                    End If

                    fieldname = dr.GetName(i)
                    ' Columns are matched by name, so their order in the table does not matter.
                    ' Columns not listed here are ignored.
                    Select Case (fieldname)
                        Case "HoopStpID" : k(n) = dr("HoopStpID")
                        Case "HoopStpKind" : hpstp(n).HoopStpKind = dr("HoopStpKind")
                        ' Each stop has eight points, and columns X1 to Z8 fill Points(1) to
                        ' Points(8).
                        Case "X1" : hpstp(n).Points(1).x = dr("X1")
                        Case "Y1" : hpstp(n).Points(1).y = dr("Y1")
                        Case "Z1" : hpstp(n).Points(1).z = dr("Z1")
                        Case "X2" : hpstp(n).Points(2).x = dr("X2")
                        Case "Y2" : hpstp(n).Points(2).y = dr("Y2")
                        Case "Z2" : hpstp(n).Points(2).z = dr("Z2")
                        Case "X3" : hpstp(n).Points(3).x = dr("X3")
                        Case "Y3" : hpstp(n).Points(3).y = dr("Y3")
                        Case "Z3" : hpstp(n).Points(3).z = dr("Z3")
                        Case "X4" : hpstp(n).Points(4).x = dr("X4")
                        Case "Y4" : hpstp(n).Points(4).y = dr("Y4")
                        Case "Z4" : hpstp(n).Points(4).z = dr("Z4")
                        Case "X5" : hpstp(n).Points(5).x = dr("X5")
                        Case "Y5" : hpstp(n).Points(5).y = dr("Y5")
                        Case "Z5" : hpstp(n).Points(5).z = dr("Z5")
                        Case "X6" : hpstp(n).Points(6).x = dr("X6")
                        Case "Y6" : hpstp(n).Points(6).y = dr("Y6")
                        Case "Z6" : hpstp(n).Points(6).z = dr("Z6")
                        Case "X7" : hpstp(n).Points(7).x = dr("X7")
                        Case "Y7" : hpstp(n).Points(7).y = dr("Y7")
                        Case "Z7" : hpstp(n).Points(7).z = dr("Z7")
                        Case "X8" : hpstp(n).Points(8).x = dr("X8")
                        Case "Y8" : hpstp(n).Points(8).y = dr("Y8")
                        Case "Z8" : hpstp(n).Points(8).z = dr("Z8")
                        Case "TekMark" : hpstp(n).TekMark = dr("TekMark")
                        Case "Kei" : hpstp(n).Kei = dr("Kei")
                        Case "Mate" : hpstp(n).Mate = dr("Mate")
                        Case "SpFlag" : hpstp(n).SpFlag = dr("SpFlag")
                        ' These column names differ from the field names: Typ fills Type and PIT
                        ' fills Pitch.
                        Case "Typ" : hpstp(n).Type = dr("Typ")
                        Case "PIT" : hpstp(n).Pitch = dr("PIT")
                        Case "Num" : hpstp(n).Num = dr("Num")
                        Case "BzType" : hpstp(n).BzType = dr("BzType")
                    End Select
                Next
                n = n + 1
            Loop
            ' If the count reported rows but none were read, n stays at 1 and the load is reported
            ' as failed.
            If n < 2 Then
                rt = 10000
            End If
            ' The reader is closed before the solid loads run, so that those queries do not start
            ' while this reader is still open.
            dr.Close()
            For i As Integer = 1 To n - 1
                ' Solids are loaded only for stops whose Num is positive, using the HoopStpID that
                ' was saved in k.
                If hpstp(i).Num > 0 Then
                    rt = LoadSolidRecords(BzType, ParentName, RecID, k(i), hpstp(i).Solids)
                End If
            Next

        Catch ex As SQLiteException
            rt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rt = 10000
        Finally
            ' If an exception interrupted the read, the reader is closed here; if it was already
            ' closed, nothing is done.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Return rt
    End Function
End Class
End Namespace
