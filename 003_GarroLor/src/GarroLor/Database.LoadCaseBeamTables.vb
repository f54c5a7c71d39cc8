' Creates and fills four SQLite tables of beam loads per load case: point, line, triangle and
' trapezoid loads, each keyed by (GID, CaseNo). The Create*Table methods build each table if it is
' absent and, in one branch, add a missing Comment column and empty the table. The Insert*Loads
' methods then write one row per array element through the shared _command, using the element's
' index as CaseNo. Inserts return 0 on success or an error code, and table creation returns a
' Boolean.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ' <SBMRF 非公開 >
    Private Function InsertBeamLineLoads(ByVal GID As Integer, ByVal kLoad() As FileFormat.LoadCaseBeamLinexStructure) As Integer
        ' Holds the result of the latest row, or the error code once an exception ends the loop.
        Dim bRet As Integer = 0
        Dim i As Integer

        If kLoad Is Nothing Then Return (0)
        ' Arrays here are used from index 1, so element 0 is never written. An empty array (UBound
        ' -1) or one holding only element 0 gives 0 and inserts nothing.
        If UBound(kLoad) < 1 Then Return (0)

        Dim SqlText As String

        ' INSERT
        SqlText = "INSERT INTO LoadCaseBeamLine("

        SqlText &= "GID,"
        SqlText &= "CaseNo,"
        SqlText &= "w,"
        SqlText &= "Comment,"
        SqlText &= "TableVersion)"

        ' The statement text is the same for every row; only the parameter values change from one
        ' iteration to the next.
        SqlText &= " VALUES (  "

        SqlText &= "@GID,"
        SqlText &= "@CaseNo,"
        SqlText &= "@w,"
        SqlText &= "@Comment,"
        SqlText &= "@TableVersion)"

        Try
            ' For an array with UBound 3, three rows are written under the same GID with CaseNo 1,
            ' 2 and 3. A second call with the same GID hits the (GID, CaseNo) primary key, raises
            ' SQLiteException and returns its ErrorCode.
            For i = 1 To UBound(kLoad)
                ' _command is shared, so its parameters are cleared first. Otherwise the names
                ' added for the previous row, or by other methods, would still be attached.
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = GID
                _command.Parameters.Add("@CaseNo", DbType.Int32).Value = i
                _command.Parameters.Add("@w", DbType.Double).Value = kLoad(i).LoadIntensity
                _command.Parameters.Add("@Comment", DbType.String).Value = kLoad(i).Comment
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = kLoad(i).TableVersion

                _command.CommandText = SqlText
                bRet = _command.ExecuteNonQuery
                ' A positive count of rows changed is turned into 0, so a successful run ends with
                ' 0. A zero count also leaves 0.
                If bRet > 0 Then bRet = 0
            Next
        Catch ex As SQLiteException
            bRet = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            ' 10000 marks a failure that is not an SQLiteException; the text is kept in
            ' _lastErrorMessage for the caller.
            bRet = 10000
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function InsertBeamTriangleLoads(ByVal GID As Integer, ByVal kLoad() As FileFormat.LoadCaseBeamTrianglexStructure) As Integer
        Dim bRet As Integer = 0
        Dim i As Integer

        If kLoad Is Nothing Then Return (0)
        ' Same 1-based rule as the line loads: only indexes 1 to UBound become rows.
        If UBound(kLoad) < 1 Then Return (0)

        Dim SqlText As String

        ' INSERT
        SqlText = "INSERT INTO LoadCaseBeamTriangle("

        SqlText &= "GID,"
        SqlText &= "CaseNo,"
        SqlText &= "Ls,"
        SqlText &= "Le,"
        SqlText &= "A,"
        SqlText &= "W,"
        SqlText &= "Comment,"
        SqlText &= "TableVersion)"

        SqlText &= " VALUES (  "

        SqlText &= "@GID,"
        SqlText &= "@CaseNo,"
        SqlText &= "@Ls,"
        SqlText &= "@Le,"
        SqlText &= "@A,"
        SqlText &= "@W,"
        SqlText &= "@Comment,"
        SqlText &= "@TableVersion)"

        Try
            ' Each element becomes one row with CaseNo equal to its index and its Ls, Le, A and W
            ' values copied as doubles.
            For i = 1 To UBound(kLoad)
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = GID
                _command.Parameters.Add("@CaseNo", DbType.Int32).Value = i
                _command.Parameters.Add("@Ls", DbType.Double).Value = kLoad(i).Ls
                _command.Parameters.Add("@Le", DbType.Double).Value = kLoad(i).Le
                _command.Parameters.Add("@A", DbType.Double).Value = kLoad(i).A
                _command.Parameters.Add("@W", DbType.Double).Value = kLoad(i).W
                _command.Parameters.Add("@Comment", DbType.String).Value = kLoad(i).Comment
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = kLoad(i).TableVersion

                _command.CommandText = SqlText
                bRet = _command.ExecuteNonQuery
                ' Success is reduced to 0, as in the line-load insert; errors return the same
                ' codes.
                If bRet > 0 Then bRet = 0
            Next
        Catch ex As SQLiteException
            bRet = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            bRet = 10000
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function InsertBeamTrapezoidLoads(ByVal GID As Integer, ByVal kLoad() As FileFormat.LoadCaseBeamTrapezoidxStructure) As Integer
        Dim bRet As Integer = 0
        Dim i As Integer

        If kLoad Is Nothing Then Return (0)
        ' Same guard as the other inserts; the columns match the triangle table exactly.
        If UBound(kLoad) < 1 Then Return (0)

        Dim SqlText As String

        ' INSERT
        SqlText = "INSERT INTO LoadCaseBeamTrapezoid("

        SqlText &= "GID,"
        SqlText &= "CaseNo,"
        SqlText &= "Ls,"
        SqlText &= "Le,"
        SqlText &= "A,"
        SqlText &= "W,"
        SqlText &= "Comment,"
        SqlText &= "TableVersion)"

        SqlText &= " VALUES (  "

        SqlText &= "@GID,"
        SqlText &= "@CaseNo,"
        SqlText &= "@Ls,"
        SqlText &= "@Le,"
        SqlText &= "@A,"
        SqlText &= "@W,"
        SqlText &= "@Comment,"
        SqlText &= "@TableVersion)"

        Try
            ' Rows follow the triangle layout; only the target table, LoadCaseBeamTrapezoid,
            ' differs.
            For i = 1 To UBound(kLoad)
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = GID
                _command.Parameters.Add("@CaseNo", DbType.Int32).Value = i
                _command.Parameters.Add("@Ls", DbType.Double).Value = kLoad(i).Ls
                _command.Parameters.Add("@Le", DbType.Double).Value = kLoad(i).Le
                _command.Parameters.Add("@A", DbType.Double).Value = kLoad(i).A
                _command.Parameters.Add("@W", DbType.Double).Value = kLoad(i).W
                _command.Parameters.Add("@Comment", DbType.String).Value = kLoad(i).Comment
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = kLoad(i).TableVersion

                _command.CommandText = SqlText
                bRet = _command.ExecuteNonQuery
                If bRet > 0 Then bRet = 0
            Next
        Catch ex As SQLiteException
            bRet = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            bRet = 10000
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function CreatePointLoadTable() As Boolean
        ' Starts as True and becomes False only when an exception is caught.
        Dim bRet As Boolean = True

        Dim SqlText As String

        ' SQLite reads the "If Not EXISTS" clause without regard to case, so an existing table is
        ' left as it is rather than raising an error.
        SqlText = "CREATE TABLE  If Not EXISTS LoadCaseBeamPoint( "

        SqlText &= "GID Integer(8),"
        SqlText &= "CaseNo Integer(8),"
        SqlText &= "L REAL ,"
        SqlText &= "P REAL ,"
        SqlText &= "Comment TEXT(32) ,"
        SqlText &= "TableVersion INTEGER(4) ,"

        'PrimaryKeyの設定
        SqlText &= "Primary Key(GID,CaseNo))"

        Try
            _command.CommandText = SqlText
            ' Only a negative return from ExecuteNonQuery takes this branch. It adds the Comment
            ' column if the table lacks it and then empties the table, discarding its stored
            ' loads.
            If _command.ExecuteNonQuery() < 0 Then
                Dim tbl As String = "LoadCaseBeamPoint"
                If Not ColumnExists(tbl, "Comment") Then
                    AddColumn(tbl, "Comment", "TEXT(32)")
                End If
                ClearTable("LoadCaseBeamPoint")
            End If

        Catch ex As Exception
            bRet = False
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function CreateLineLoadTable() As Boolean
        Dim bRet As Boolean = True

        Dim SqlText As String

        ' The line-load table has only the intensity w besides the key, Comment and TableVersion
        ' columns that all four tables share.
        SqlText = "CREATE TABLE  If Not EXISTS LoadCaseBeamLine( "

        SqlText &= "GID Integer(8),"
        SqlText &= "CaseNo Integer(8),"
        SqlText &= "w REAL ,"
        SqlText &= "Comment TEXT(32) ,"
        SqlText &= "TableVersion INTEGER(4) ,"

        'PrimaryKeyの設定
        SqlText &= "Primary Key(GID,CaseNo))"

        Try
            _command.CommandText = SqlText
            ' Same handling as the point-load table: add Comment if it is missing, then clear the
            ' table when the result is negative.
            If _command.ExecuteNonQuery() < 0 Then
                Dim tbl As String = "LoadCaseBeamLine"
                If Not ColumnExists(tbl, "Comment") Then
                    AddColumn(tbl, "Comment", "TEXT(32)")
                End If
                ClearTable("LoadCaseBeamLine")
            End If

        Catch ex As Exception
            bRet = False
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function CreateTriangleLoadTable() As Boolean
        Dim bRet As Boolean = True

        Dim SqlText As String

        ' Columns Ls, Le, A and W are filled from the fields of the same names in
        ' InsertBeamTriangleLoads.
        SqlText = "CREATE TABLE  If Not EXISTS LoadCaseBeamTriangle( "

        SqlText &= "GID Integer(8),"
        SqlText &= "CaseNo Integer(8),"
        SqlText &= "Ls REAL ,"
        SqlText &= "Le REAL ,"
        SqlText &= "A REAL ,"
        SqlText &= "W REAL ,"
        SqlText &= "Comment TEXT(32) ,"
        SqlText &= "TableVersion INTEGER(4) ,"

        'PrimaryKeyの設定
        SqlText &= "Primary Key(GID,CaseNo))"

        Try
            _command.CommandText = SqlText
            ' A negative result adds a missing Comment column and then deletes the existing
            ' triangle-load rows.
            If _command.ExecuteNonQuery() < 0 Then
                Dim tbl As String = "LoadCaseBeamTriangle"
                If Not ColumnExists(tbl, "Comment") Then
                    AddColumn(tbl, "Comment", "TEXT(32)")
                End If
                ClearTable("LoadCaseBeamTriangle")
            End If

        Catch ex As Exception
            bRet = False
        End Try

        Return (bRet)
    End Function

    ' <SBMRF 非公開 >
    Private Function CreateTrapezoidLoadTable() As Boolean
        Dim bRet As Boolean = True

        Dim SqlText As String

        ' The trapezoid table has the same columns as the triangle table, so the two insert
        ' methods bind the same parameters.
        SqlText = "CREATE TABLE  If Not EXISTS LoadCaseBeamTrapezoid( "

        SqlText &= "GID Integer(8),"
        SqlText &= "CaseNo Integer(8),"
        SqlText &= "Ls REAL ,"
        SqlText &= "Le REAL ,"
        SqlText &= "A REAL ,"
        SqlText &= "W REAL ,"
        SqlText &= "Comment TEXT(32) ,"
        SqlText &= "TableVersion INTEGER(4) ,"

        'PrimaryKeyの設定
        SqlText &= "Primary Key(GID,CaseNo))"

        Try
            _command.CommandText = SqlText
            ' A negative result adds Comment if it is absent and then clears
            ' LoadCaseBeamTrapezoid, as the other three creators do for their tables.
            If _command.ExecuteNonQuery() < 0 Then
                Dim tbl As String = "LoadCaseBeamTrapezoid"
                If Not ColumnExists(tbl, "Comment") Then
                    AddColumn(tbl, "Comment", "TEXT(32)")
                End If
                ClearTable("LoadCaseBeamTrapezoid")
            End If

        Catch ex As Exception
            bRet = False
        End Try

        Return (bRet)
    End Function

End Class
End Namespace
