' Stores live-load HAI groups and their points in SQLite, and reads back load-case beam point,
' line, triangle and trapezoid rows by group id. WriteLiveLoadHAI makes sure both HAI tables
' exist, inserts one LiveLoadHAI row per group, and then passes that group's points to
' SaveLiveLoadHaiPoints under the same GID. Every method uses the class's shared _command object
' and resets its text and parameters for each statement, so they must run one at a time on an open
' connection. Arrays going in and out are 1-based, with slot 0 left unused. The row order is
' stored in Sno or CaseNo, so loading with ORDER BY rebuilds the same array positions. Results are
' integer codes: 0 for success, 10000 for a general failure, or the SQLite error code.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' Fills rObj with the points stored under GID and returns 0 on success. Unlike the beam
    ''' loaders, a group with no points counts as a failure here and returns 10000.
    ''' </summary>
    Private Function LoadLiveLoadHaiPoints(ByVal GID As Integer, ByRef rObj() As FileFormat.LiveLoadHAIxStructure.LiveLoadHAIPOINTxStructure) As Integer
        Dim RetCode As Integer = 0
        ' The caller always gets an array back, even on the early return, where it holds only the
        ' unused slot 0.
        ReDim rObj(0)

        'レコード数チェック
        Dim RecNum As Integer
        RecNum = GetRecordNumber("LiveLoadHAIPOINT", " WHERE GID=" & GID)

        If RecNum < 1 Then
            Return 10000
        End If

        ' RecNum sets the array size before the query runs; for example, three stored points give
        ' rObj(0 To 3).
        ReDim rObj(RecNum)

        ' Each slot from 1 to RecNum gets a fresh structure, so a column that is NULL in its row
        ' leaves that field at its default value.
        For counter = 1 To RecNum
            rObj(counter) = New FileFormat.LiveLoadHAIxStructure.LiveLoadHAIPOINTxStructure
        Next

        'Input Header Data
        Dim SelectCommand As String
        ' Ordering by Sno matches how SaveLiveLoadHaiPoints numbers points 1..n, so the point
        ' saved at index k comes back in rObj(k).
        SelectCommand = "Select * FROM LiveLoadHAIPOINT WHERE GID=" & GID & " ORDER BY Sno ASC"


        Try
            'SQLコマンドの読み込み
            _command.CommandText = SelectCommand
            'SQL文の実行と DataReader の取得
            'データの取得
            Dim sdr As SQLiteDataReader
            sdr = _command.ExecuteReader()

            ' wCount is the next slot to fill; rows are copied into slots 1, 2, 3 and so on, in
            ' query order.
            Dim wCount As Integer = 1
            Dim col As Integer
            While True

                sdr.Read()
                ' HasRows tells whether the result set has any rows at all, so an empty result
                ' leaves the loop before anything is copied and wCount stays 1.
                If sdr.HasRows = False Then Exit While

                ' Columns are matched by name, not position, so their order in the table does not
                ' matter. NULL columns and columns not named below, such as GID and Sno, are
                ' skipped. With Option Strict Off, each value is converted to the field's type
                ' implicitly.
                For col = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(col) = False Then
                        Select Case sdr.GetName(col)
                            Case "NodeID" : rObj(wCount).NodeID = sdr("NodeID")
                            Case "Offset_X" : rObj(wCount).Offset.X = sdr("Offset_X")
                            Case "Offset_Y" : rObj(wCount).Offset.Y = sdr("Offset_Y")
                            Case "Offset_Z" : rObj(wCount).Offset.Z = sdr("Offset_Z")
                        End Select
                    End If
                Next
                wCount += 1
            End While

            ' If wCount is still 1, no row was copied, and this is reported as 10000, the same as
            ' the empty-count case above.
            If wCount < 2 Then
                RetCode = 10000
            End If

            'Close DataReader
            sdr.Close()


        Catch ex As SQLite.SQLiteException
            ' SQLite failures return the library's own error code rather than 10000, so callers
            ' can tell the two apart. Other exceptions also keep their message in
            ' _lastErrorMessage.
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode

    End Function
    ''' <summary>
    ''' Saves each group in wdata(1..UBound) together with its points and returns 0 on success. On a
    ''' nonzero code, _succeeded is cleared and UpdateJobInfo is skipped.
    ''' </summary>
    Public Function WriteLiveLoadHAI(ByVal wdata As FileFormat.LiveLoadHAIxStructure()) As Integer
        Dim RetCode As Integer = 0
        ' When AutoAccess is set, the method opens and closes the connection itself; otherwise the
        ' caller must already have it open.
        If AutoAccess = True Then Call Open()
        ' Both tables are created before the empty-input check, so even a call with no data leaves
        ' the schema in place.
        CreateLiveLoadHaiTable()
        CreateLiveLoadHaiPointTable()
        ' Nothing, or an array holding only slot 0, means there is nothing to save, and the method
        ' returns 0.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Call Close()
            Return RetCode
        End If

        'Insert header data
        Dim SqlString As String

        SqlString = "INSERT INTO LiveLoadHAI("
        SqlString += "GID,"
        SqlString += "HID,"
        SqlString += "Fugo,"
        SqlString += "Corner,"
        SqlString += "UpDown,"
        SqlString += "TableVersion)"
        SqlString += " VALUES (  "
        SqlString += "@GID,"
        SqlString += "@HID,"
        SqlString += "@Fugo,"
        SqlString += "@Corner,"
        SqlString += "@UpDown,"
        SqlString += "@TableVersion)"

        Try
            ' Each group's header row is inserted first, then its points are written under the
            ' same GID.
            For R = 1 To UBound(wdata)
                ' Parameters are cleared on every pass because _command is shared; without this,
                ' parameters left from the previous row or from another method would still be
                ' bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = wdata(R).GID
                _command.Parameters.Add("@HID", System.Data.DbType.Int32).Value = wdata(R).HID
                _command.Parameters.Add("@Fugo", System.Data.DbType.String).Value = wdata(R).Fugo
                _command.Parameters.Add("@Corner", System.Data.DbType.Int16).Value = wdata(R).Corner
                _command.Parameters.Add("@UpDown", System.Data.DbType.Int16).Value = wdata(R).UpDown
                _command.Parameters.Add("@TableVersion", System.Data.DbType.Int16).Value = wdata(R).TableVersion
                _command.CommandText = SqlString
                RetCode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the number of inserted rows, so 1 maps to 0 and 0 maps
                ' to 10000. GID is the primary key of LiveLoadHAI, so a second group with a GID
                ' that is already stored raises an SQLiteException, and its error code is
                ' returned.
                If RetCode > 0 Then RetCode = 0 Else RetCode = 10000


                ' SaveLiveLoadHaiPoints catches its own exceptions and returns a code, and the
                ' next line stops the loop at the first group whose points give a nonzero code.
                ' Groups written before that point stay in the database.
                RetCode = SaveLiveLoadHaiPoints(wdata(R).GID, wdata(R).Point)
                If RetCode <> 0 Then Exit For

            Next
        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        ' _succeeded is only ever cleared here; this method never sets it back to True.
        If RetCode <> 0 Then _succeeded = False
        If AutoAccess = True Then Call Close()
        ' UpdateJobInfo runs after Close, and only when the final code is 0.
        If RetCode = 0 Then Call UpdateJobInfo()

        Return RetCode
    End Function
    ''' <summary>
    ''' Inserts the points wdata(1..UBound) under GID, numbering each one by its array index in Sno;
    ''' for example, three points become Sno 1, 2 and 3. Nothing, or a lone slot 0, writes nothing
    ''' and returns 0.
    ''' </summary>
    Private Function SaveLiveLoadHaiPoints(ByVal GID As Integer, ByVal wdata As FileFormat.LiveLoadHAIxStructure.LiveLoadHAIPOINTxStructure()) As Integer
        Dim RetCode As Integer = 0
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            Return 0
        End If
        Dim SqlString As String

        SqlString = "INSERT INTO LiveLoadHAIPOINT("
        SqlString += "GID,"
        SqlString += "Sno,"
        SqlString += "NodeID,"
        SqlString += "Offset_X,"
        SqlString += "Offset_Y,"
        SqlString += "Offset_Z)"
        SqlString += " VALUES (  "
        SqlString += "@GID,"
        SqlString += "@Sno,"
        SqlString += "@NodeID,"
        SqlString += "@Offset_X,"
        SqlString += "@Offset_Y,"
        SqlString += "@Offset_Z)"

        Try
            For R = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = GID
                ' Sno is the array index and (GID, Sno) is the primary key, so saving points again
                ' for a GID that already has stored points raises an SQLiteException.
                _command.Parameters.Add("@Sno", System.Data.DbType.Int16).Value = R
                _command.Parameters.Add("@NodeID", System.Data.DbType.Int32).Value = wdata(R).NodeID
                _command.Parameters.Add("@Offset_X", System.Data.DbType.Double).Value = wdata(R).Offset.X
                _command.Parameters.Add("@Offset_Y", System.Data.DbType.Double).Value = wdata(R).Offset.Y
                _command.Parameters.Add("@Offset_Z", System.Data.DbType.Double).Value = wdata(R).Offset.Z
                _command.CommandText = SqlString
                RetCode = _command.ExecuteNonQuery()
                ' A one-row insert maps to 0, the same success code the other methods use.
                If RetCode > 0 Then RetCode = 0
            Next
        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode
    End Function
    ''' <summary>
    ''' Creates LiveLoadHAI only if it does not exist, so existing rows survive repeated calls.
    ''' Returns False if the statement throws.
    ''' </summary>
    Private Function CreateLiveLoadHaiTable() As Boolean
        Dim Success As Boolean = True
        Dim SqlString As String

        SqlString = "CREATE TABLE  If Not EXISTS LiveLoadHAI( "
        ' GID is the primary key, which allows one header row per group id.
        SqlString += "GID Integer(8) Primary Key,"
        SqlString += "HID Integer(8) ,"
        SqlString += "Fugo TEXT(32) ,"
        SqlString += "Corner Integer(2) ,"
        SqlString += "UpDown Integer(1) ,"
        SqlString += "TableVersion INTEGER(4) )"

        Try
            _command.CommandText = SqlString
            ' A negative result from the statement leads to ClearTable being called for this
            ' table.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("LiveLoadHAI")

        Catch ex As Exception
            Success = False
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Follows the same pattern for LiveLoadHAIPOINT, keyed on the pair (GID, Sno) so that one
    ''' group can hold many numbered points.
    ''' </summary>
    Private Function CreateLiveLoadHaiPointTable() As Boolean
        Dim Success As Boolean = True
        Dim SqlString As String

        SqlString = "CREATE TABLE  If Not EXISTS LiveLoadHAIPOINT( "
        SqlString += "GID Integer(8),"
        SqlString += "Sno Integer(2),"
        SqlString += "NodeID Integer(8) ,"
        SqlString += "Offset_X REAL ,"
        SqlString += "Offset_Y REAL ,"
        SqlString += "Offset_Z REAL ,"
        ' A composite key lets the same Sno values 1..n repeat across different groups.
        SqlString += "Primary Key(GID,Sno))"


        Try
            _command.CommandText = SqlString
            If _command.ExecuteNonQuery() < 0 Then ClearTable("LiveLoadHAIPOINT")

        Catch ex As Exception
            Success = False
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Loads the beam point-load cases stored under GID into rObj(1..n). Unlike
    ''' LoadLiveLoadHaiPoints, a group with no rows returns 0, with rObj holding only slot 0.
    ''' </summary>
    Private Function LoadBeamPoints(ByVal GID As Integer, ByRef rObj() As FileFormat.LoadCaseBeamPointxStructure) As Integer
        Dim RetCode As Integer = 0
        ReDim rObj(0)

        'レコード数チェック
        Dim RecNum As Integer
        RecNum = GetRecordNumber("LoadCaseBeamPoint", " WHERE GID=" & GID)

        If RecNum < 1 Then
            Return 0
        End If

        ReDim rObj(RecNum)

        For counter = 1 To RecNum
            rObj(counter) = New FileFormat.LoadCaseBeamPointxStructure
        Next

        'Input Header Data
        Dim SelectCommand As String
        ' Rows come back ordered by CaseNo, which SaveBeamPoints sets to the array index, so case
        ' k returns to rObj(k).
        SelectCommand = "Select * FROM LoadCaseBeamPoint WHERE GID=" & GID & " ORDER BY CaseNo ASC"


        Try
            'SQLコマンドの読み込み
            _command.CommandText = SelectCommand
            'SQL文の実行と DataReader の取得
            'データの取得
            Dim sdr As SQLiteDataReader
            sdr = _command.ExecuteReader()

            Dim wCount As Integer = 1
            Dim col As Integer
            While True

                sdr.Read()
                If sdr.HasRows = False Then Exit While

                For col = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(col) = False Then
                        Select Case sdr.GetName(col)
                            ' GID and CaseNo are matched and then ignored: the group is already
                            ' known, and the array position stands for the case number.
                            Case "GID", "CaseNo"
                            Case "L" : rObj(wCount).L = sdr("L")
                            Case "P" : rObj(wCount).P = sdr("P")
                            Case "Comment" : rObj(wCount).Comment = sdr("Comment")
                            Case "TableVersion" : rObj(wCount).TableVersion = sdr("TableVersion")

                        End Select
                    End If
                Next
                wCount += 1
            End While

            ' This runs only after GetRecordNumber has reported rows; if the query still returns
            ' none, the method returns 10000.
            If wCount < 2 Then
                RetCode = 10000
            End If

            'Close DataReader
            sdr.Close()


        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode

    End Function
    ''' <summary>
    ''' Loads the beam line-load cases for GID the same way as LoadBeamPoints, ordered by CaseNo. An
    ''' empty group returns 0.
    ''' </summary>
    Private Function LoadBeamLines(ByVal GID As Integer, ByRef rObj() As FileFormat.LoadCaseBeamLinexStructure) As Integer
        Dim RetCode As Integer = 0
        ReDim rObj(0)

        'レコード数チェック
        Dim RecNum As Integer
        RecNum = GetRecordNumber("LoadCaseBeamLine", " WHERE GID=" & GID)

        If RecNum < 1 Then
            Return 0
        End If

        ReDim rObj(RecNum)

        For counter = 1 To RecNum
            rObj(counter) = New FileFormat.LoadCaseBeamLinexStructure
        Next

        'Input Header Data
        Dim SelectCommand As String
        SelectCommand = "Select * FROM LoadCaseBeamLine WHERE GID=" & GID & " ORDER BY CaseNo ASC"


        Try
            'SQLコマンドの読み込み
            _command.CommandText = SelectCommand
            'SQL文の実行と DataReader の取得
            'データの取得
            Dim sdr As SQLiteDataReader
            sdr = _command.ExecuteReader()

            Dim wCount As Integer = 1
            Dim col As Integer
            While True

                sdr.Read()
                If sdr.HasRows = False Then Exit While

                For col = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(col) = False Then
                        Select Case sdr.GetName(col)
                            Case "GID", "CaseNo"
                            ' The stored column is named w but the field is LoadIntensity, so
                            ' renaming either one means changing this mapping too.
                            Case "w" : rObj(wCount).LoadIntensity = sdr("w")
                            Case "Comment" : rObj(wCount).Comment = sdr("Comment")
                            Case "TableVersion" : rObj(wCount).TableVersion = sdr("TableVersion")

                        End Select
                    End If
                Next
                wCount += 1
            End While

            If wCount < 2 Then
                RetCode = 10000
            End If

            'Close DataReader
            sdr.Close()


        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode

    End Function
    ''' <summary>
    ''' Loads the beam triangle-load cases for GID into rObj(1..n), ordered by CaseNo, and maps Ls,
    ''' Le, A and W by column name. An empty group returns 0.
    ''' </summary>
    Private Function LoadBeamTriangles(ByVal GID As Integer, ByRef rObj() As FileFormat.LoadCaseBeamTrianglexStructure) As Integer
        Dim RetCode As Integer = 0
        ReDim rObj(0)

        'レコード数チェック
        Dim RecNum As Integer
        RecNum = GetRecordNumber("LoadCaseBeamTriangle", " WHERE GID=" & GID)

        If RecNum < 1 Then
            Return 0
        End If

        ReDim rObj(RecNum)

        For counter = 1 To RecNum
            rObj(counter) = New FileFormat.LoadCaseBeamTrianglexStructure
        Next

        'Input Header Data
        Dim SelectCommand As String
        SelectCommand = "Select * FROM LoadCaseBeamTriangle WHERE GID=" & GID & " ORDER BY CaseNo ASC"


        Try
            'SQLコマンドの読み込み
            _command.CommandText = SelectCommand
            'SQL文の実行と DataReader の取得
            'データの取得
            Dim sdr As SQLiteDataReader
            sdr = _command.ExecuteReader()

            Dim wCount As Integer = 1
            Dim col As Integer
            While True

                sdr.Read()
                If sdr.HasRows = False Then Exit While

                For col = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(col) = False Then
                        Select Case sdr.GetName(col)
                            Case "GID", "CaseNo"
                            Case "Ls" : rObj(wCount).Ls = sdr("Ls")
                            Case "Le" : rObj(wCount).Le = sdr("Le")
                            Case "A" : rObj(wCount).A = sdr("A")
                            Case "W" : rObj(wCount).W = sdr("W")
                            Case "Comment" : rObj(wCount).Comment = sdr("Comment")
                            Case "TableVersion" : rObj(wCount).TableVersion = sdr("TableVersion")

                        End Select
                    End If
                Next
                wCount += 1
            End While

            If wCount < 2 Then
                RetCode = 10000
            End If

            'Close DataReader
            sdr.Close()


        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode

    End Function
    ''' <summary>
    ''' Uses the same column mapping as LoadBeamTriangles, reading LoadCaseBeamTrapezoid into the
    ''' trapezoid structure.
    ''' </summary>
    Private Function LoadBeamTrapezoids(ByVal GID As Integer, ByRef rObj() As FileFormat.LoadCaseBeamTrapezoidxStructure) As Integer
        Dim RetCode As Integer = 0
        ReDim rObj(0)

        'レコード数チェック
        Dim RecNum As Integer
        RecNum = GetRecordNumber("LoadCaseBeamTrapezoid", " WHERE GID=" & GID)

        If RecNum < 1 Then
            Return 0
        End If

        ReDim rObj(RecNum)

        For counter = 1 To RecNum
            rObj(counter) = New FileFormat.LoadCaseBeamTrapezoidxStructure
        Next

        'Input Header Data
        Dim SelectCommand As String
        SelectCommand = "Select * FROM LoadCaseBeamTrapezoid WHERE GID=" & GID & " ORDER BY CaseNo ASC"


        Try
            'SQLコマンドの読み込み
            _command.CommandText = SelectCommand
            'SQL文の実行と DataReader の取得
            'データの取得
            Dim sdr As SQLiteDataReader
            sdr = _command.ExecuteReader()

            Dim wCount As Integer = 1
            Dim col As Integer
            While True

                sdr.Read()
                If sdr.HasRows = False Then Exit While

                For col = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(col) = False Then
                        Select Case sdr.GetName(col)
                            Case "GID", "CaseNo"
                            Case "Ls" : rObj(wCount).Ls = sdr("Ls")
                            Case "Le" : rObj(wCount).Le = sdr("Le")
                            Case "A" : rObj(wCount).A = sdr("A")
                            Case "W" : rObj(wCount).W = sdr("W")
                            Case "Comment" : rObj(wCount).Comment = sdr("Comment")
                            Case "TableVersion" : rObj(wCount).TableVersion = sdr("TableVersion")

                        End Select
                    End If
                Next
                wCount += 1
            End While

            If wCount < 2 Then
                RetCode = 10000
            End If

            'Close DataReader
            sdr.Close()


        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode

    End Function
    ''' <summary>
    ''' Inserts wdata(1..UBound) as LoadCaseBeamPoint rows under GID, with CaseNo set to the array
    ''' index; LoadBeamPoints reads them back in that order. Nothing, or a lone slot 0, returns 0
    ''' without writing. This method does not create the table, so LoadCaseBeamPoint has to exist
    ''' before the call.
    ''' </summary>
    Private Function SaveBeamPoints(ByVal GID As Integer, ByVal wdata As FileFormat.LoadCaseBeamPointxStructure()) As Integer
        Dim RetCode As Integer = 0
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            Return 0
        End If
        Dim SqlString As String

        SqlString = "INSERT INTO LoadCaseBeamPoint("
        SqlString += "GID,"
        SqlString += "CaseNo,"
        SqlString += "L,"
        SqlString += "P,"
        SqlString += "Comment,"
        SqlString += "TableVersion)"
        SqlString += " VALUES (  "
        SqlString += "@GID,"
        SqlString += "@CaseNo,"
        SqlString += "@L,"
        SqlString += "@P,"
        SqlString += "@Comment,"
        SqlString += "@TableVersion)"

        Try
            For R = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = GID
                ' CaseNo comes from the loop index, so the cases are numbered 1..n whatever order
                ' the caller filled them in.
                _command.Parameters.Add("@CaseNo", System.Data.DbType.Int32).Value = R
                _command.Parameters.Add("@L", System.Data.DbType.Double).Value = wdata(R).L
                _command.Parameters.Add("@P", System.Data.DbType.Double).Value = wdata(R).P
                _command.Parameters.Add("@Comment", System.Data.DbType.String).Value = wdata(R).Comment
                _command.Parameters.Add("@TableVersion", System.Data.DbType.Int32).Value = wdata(R).TableVersion
                _command.CommandText = SqlString
                RetCode = _command.ExecuteNonQuery()
                ' If any row's insert throws, the catch ends the loop and returns that error code,
                ' and the rows inserted before it stay in the table.
                If RetCode > 0 Then RetCode = 0
            Next
        Catch ex As SQLite.SQLiteException
            RetCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetCode = 10000
        End Try
        Return RetCode
    End Function
End Class
End Namespace
