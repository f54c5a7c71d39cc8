' Stores arrays of FileFormat.NNNHAIxStructure records in the SQLite table NNNHAI and reads them
' back, with each nested Offset, Fks and FugoPos member flattened into its own column. Both public
' methods open the connection themselves when AutoAccess is True and close it before returning.
' They share the class's _command object, _succeeded flag and _lastErrorMessage. Arrays are
' 1-based on both sides, so element 0 is never written or filled. WriteNNNHAI creates the table if
' needed before inserting, and both methods return 0 for success, an SQLite error code, or 10000
' for other failures.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

#Region "プライベート変数"

#End Region

    ''' <summary>
    ''' Inserts elements 1 to UBound(wdata) as one row each, using one parameterized statement. On a
    ''' result of 0 the connection is closed first and then UpdateJobInfo runs. A duplicate GID
    ''' violates the primary key and comes back as the SQLiteException's ErrorCode.
    ''' </summary>
    Public Function WriteNNNHAI(wdata() As FileFormat.NNNHAIxStructure) As Integer

        Dim INS_SQL As String

        Dim W_I As Integer
        Dim rtn As Integer = 0
        If (AutoAccess = True) Then
            Open()
        End If
        ' Runs before the argument check, so even an empty call leaves the NNNHAI table in place.
        ' Its Boolean result is not checked, so a failed CREATE only shows up as an insert error
        ' below.
        Call CreateTable()
        '引数チェック
        If IsNothing(wdata) = True OrElse UBound(wdata) < 1 Then
            If (AutoAccess = True) Then
                Call Me.Close()
            End If
            Return rtn
        End If


        ' The column list and the @-placeholders must stay in the same order and match the
        ' parameters added in the loop and the columns created in CreateTable.
        INS_SQL = "INSERT INTO NNNHAI("
        INS_SQL = INS_SQL & "GID,"
        INS_SQL = INS_SQL & "NodeID,"
        INS_SQL = INS_SQL & "Fugo,"
        INS_SQL = INS_SQL & "Angle,"
        INS_SQL = INS_SQL & "Offset_X,"
        INS_SQL = INS_SQL & "Offset_Y,"
        INS_SQL = INS_SQL & "Offset_Z,"
        INS_SQL = INS_SQL & "Fks_LW,"
        INS_SQL = INS_SQL & "Fks_DW,"
        INS_SQL = INS_SQL & "Fks_RW,"
        INS_SQL = INS_SQL & "Fks_UW,"
        INS_SQL = INS_SQL & "Fks_MW,"
        INS_SQL = INS_SQL & "FugoPos_FuseU_Flag,"
        INS_SQL = INS_SQL & "FugoPos_FuseU_Xpos,"
        INS_SQL = INS_SQL & "FugoPos_FuseU_Ypos,"
        INS_SQL = INS_SQL & "FugoPos_FuseD_Flag,"
        INS_SQL = INS_SQL & "FugoPos_FuseD_Xpos,"
        INS_SQL = INS_SQL & "FugoPos_FuseD_Ypos,"
        INS_SQL = INS_SQL & "FugoPos_JikuX_Flag,"
        INS_SQL = INS_SQL & "FugoPos_JikuX_Xpos,"
        INS_SQL = INS_SQL & "FugoPos_JikuX_Ypos,"
        INS_SQL = INS_SQL & "FugoPos_JikuY_Flag,"
        INS_SQL = INS_SQL & "FugoPos_JikuY_Xpos,"
        INS_SQL = INS_SQL & "FugoPos_JikuY_Ypos,"
        INS_SQL = INS_SQL & "GUID,"
        INS_SQL = INS_SQL & "AutoFlagB)"
        INS_SQL = INS_SQL & " VALUES (  "
        INS_SQL = INS_SQL & "@GID,"
        INS_SQL = INS_SQL & "@NodeID,"
        INS_SQL = INS_SQL & "@Fugo,"
        INS_SQL = INS_SQL & "@Angle,"
        INS_SQL = INS_SQL & "@Offset_X,"
        INS_SQL = INS_SQL & "@Offset_Y,"
        INS_SQL = INS_SQL & "@Offset_Z,"
        INS_SQL = INS_SQL & "@Fks_LW,"
        INS_SQL = INS_SQL & "@Fks_DW,"
        INS_SQL = INS_SQL & "@Fks_RW,"
        INS_SQL = INS_SQL & "@Fks_UW,"
        INS_SQL = INS_SQL & "@Fks_MW,"
        INS_SQL = INS_SQL & "@FugoPos_FuseU_Flag,"
        INS_SQL = INS_SQL & "@FugoPos_FuseU_Xpos,"
        INS_SQL = INS_SQL & "@FugoPos_FuseU_Ypos,"
        INS_SQL = INS_SQL & "@FugoPos_FuseD_Flag,"
        INS_SQL = INS_SQL & "@FugoPos_FuseD_Xpos,"
        INS_SQL = INS_SQL & "@FugoPos_FuseD_Ypos,"
        INS_SQL = INS_SQL & "@FugoPos_JikuX_Flag,"
        INS_SQL = INS_SQL & "@FugoPos_JikuX_Xpos,"
        INS_SQL = INS_SQL & "@FugoPos_JikuX_Ypos,"
        INS_SQL = INS_SQL & "@FugoPos_JikuY_Flag,"
        INS_SQL = INS_SQL & "@FugoPos_JikuY_Xpos,"
        INS_SQL = INS_SQL & "@FugoPos_JikuY_Ypos,"
        INS_SQL = INS_SQL & "@GUID,"
        INS_SQL = INS_SQL & "@AutoFlagB)"


        Try
            For W_I = 1 To UBound(wdata)
                ' The shared _command keeps its parameters from the previous row, so they are
                ' cleared before each row is bound again.
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(W_I).GID
                _command.Parameters.Add("@NodeID", DbType.Int32).Value = wdata(W_I).NodeID
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(W_I).Fugo
                _command.Parameters.Add("@Angle", DbType.Double).Value = wdata(W_I).Angle
                _command.Parameters.Add("@Offset_X", DbType.Double).Value = wdata(W_I).Offset.X
                _command.Parameters.Add("@Offset_Y", DbType.Double).Value = wdata(W_I).Offset.Y
                _command.Parameters.Add("@Offset_Z", DbType.Double).Value = wdata(W_I).Offset.Z
                _command.Parameters.Add("@Fks_LW", DbType.Double).Value = wdata(W_I).Fks.LW
                _command.Parameters.Add("@Fks_DW", DbType.Double).Value = wdata(W_I).Fks.DW
                _command.Parameters.Add("@Fks_RW", DbType.Double).Value = wdata(W_I).Fks.RW
                _command.Parameters.Add("@Fks_UW", DbType.Double).Value = wdata(W_I).Fks.UW
                _command.Parameters.Add("@Fks_MW", DbType.Double).Value = wdata(W_I).Fks.MW
                _command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(W_I).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(W_I).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(W_I).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(W_I).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(W_I).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(W_I).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", DbType.String).Value = wdata(W_I).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", DbType.Double).Value = wdata(W_I).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", DbType.Double).Value = wdata(W_I).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", DbType.String).Value = wdata(W_I).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", DbType.Double).Value = wdata(W_I).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", DbType.Double).Value = wdata(W_I).FugoPos.JikuY.Ypos
                _command.Parameters.Add("@GUID", DbType.String).Value = wdata(W_I).GUID
                _command.Parameters.Add("@AutoFlagB", DbType.Int16).Value = wdata(W_I).AutoFlagB

                _command.CommandText = INS_SQL
                rtn = _command.ExecuteNonQuery()
                ' Each row's result overwrites rtn: one affected row maps to 0 and none maps to
                ' 10000. The loop keeps going, so afterwards rtn reflects only the last row. If an
                ' exception ends the loop early, the rows already executed stay written.
                If rtn > 0 Then
                    rtn = 0
                ElseIf rtn = 0 Then
                    rtn = 10000
                End If
            Next
        Catch ex As System.Data.SQLite.SQLiteException
            rtn = ex.ErrorCode

        Catch ex As Exception
            ' Non-SQLite failures keep their message in _lastErrorMessage and map to 10000, the
            ' same code used when a row was not inserted.
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> 0 Then

            ' Only ever set to False here, so a successful call does not reset it.
            _succeeded = False

        End If


        If (AutoAccess = True) Then
            Call Me.Close()
        End If
        If rtn = 0 Then
            Call UpdateJobInfo()
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Fills rdatas from the query in whereinfo, which defaults to every row of NNNHAI. Returns 0
    ''' on success, an SQLite error code, or 10000 when no row is read or another exception occurs.
    ''' </summary>
    Public Function ReadNNNHAI(ByRef rdatas() As FileFormat.NNNHAIxStructure, Optional whereinfo As String = "SELECT * FROM NNNHAI") As Integer

        Dim rtn As Integer = 0
        Dim records As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim R_CNT As Integer
        Dim COL_CNT As Integer
        ' Gives the caller an array even on an early return: an empty table yields a one-element
        ' array and a result of 0.
        ReDim rdatas(0)
        If (AutoAccess = True) Then
            Open()
        End If

        ' The count is for the whole table, not for whereinfo. A narrower query leaves trailing
        ' elements at their defaults, and a query returning more rows than this would index past
        ' the end and fall into the general Catch with 10000.
        R_CNT = GetRecordNumber("NNNHAI", "")

        If R_CNT < 1 Then
            If (AutoAccess = True) Then
                Call Me.Close()
            End If
            Return 0
        End If
        ReDim rdatas(R_CNT)
        ' Every slot from 1 to R_CNT gets a new structure, so fields missing from the query or
        ' NULL in the database keep its default values.
        For COL_CNT = 1 To R_CNT
            rdatas(COL_CNT) = New FileFormat.NNNHAIxStructure
        Next

        Try
            _command.CommandText = whereinfo
            records = _command.ExecuteReader
            ' From here R_CNT is reused as the 1-based index of the row being filled.
            R_CNT = 1
            Do
                records.Read()
                If records.HasRows = False Then Exit Do
                For COL_CNT = 0 To records.FieldCount - 1
                    If records.IsDBNull(COL_CNT) = True Then
                        Continue For
                    End If

                    ' Columns are matched by name, so the query may select any subset in any
                    ' order, and names not listed are ignored. With Option Strict Off, each Object
                    ' value is converted implicitly to the field's type.
                    Select Case records.GetName(COL_CNT)
                        Case "GID"
                            rdatas(R_CNT).GID = records.Item("GID")
                        Case "NodeID"
                            rdatas(R_CNT).NodeID = records.Item("NodeID")
                        Case "Fugo"
                            rdatas(R_CNT).Fugo = records.Item("Fugo")
                        Case "Angle"
                            rdatas(R_CNT).Angle = records.Item("Angle")
                        Case "Offset_X"
                            rdatas(R_CNT).Offset.X = records.Item("Offset_X")
                            ' Reading an X offset also copies it into Yori with flag "C". The Y
                            ' offset does the same below, while Z has no Yori counterpart.
                            rdatas(R_CNT).Yori.Fx = "C"
                            rdatas(R_CNT).Yori.X = rdatas(R_CNT).Offset.X
                        Case "Offset_Y"
                            rdatas(R_CNT).Offset.Y = records.Item("Offset_Y")
                            rdatas(R_CNT).Yori.Fy = "C"
                            rdatas(R_CNT).Yori.Y = rdatas(R_CNT).Offset.Y
                        Case "Offset_Z"
                            rdatas(R_CNT).Offset.Z = records.Item("Offset_Z")
                        Case "Fks_LW"
                            rdatas(R_CNT).Fks.LW = records.Item("Fks_LW")
                        Case "Fks_DW"
                            rdatas(R_CNT).Fks.DW = records.Item("Fks_DW")
                        Case "Fks_RW"
                            rdatas(R_CNT).Fks.RW = records.Item("Fks_RW")
                        Case "Fks_UW"
                            rdatas(R_CNT).Fks.UW = records.Item("Fks_UW")
                        Case "Fks_MW"
                            rdatas(R_CNT).Fks.MW = records.Item("Fks_MW")
                        Case "FugoPos_FuseU_Flag"
                            rdatas(R_CNT).FugoPos.FuseU.Flag = records.Item("FugoPos_FuseU_Flag")
                        Case "FugoPos_FuseU_Xpos"
                            rdatas(R_CNT).FugoPos.FuseU.Xpos = records.Item("FugoPos_FuseU_Xpos")
                        Case "FugoPos_FuseU_Ypos"
                            rdatas(R_CNT).FugoPos.FuseU.Ypos = records.Item("FugoPos_FuseU_Ypos")
                        Case "FugoPos_FuseD_Flag"
                            rdatas(R_CNT).FugoPos.FuseD.Flag = records.Item("FugoPos_FuseD_Flag")
                        Case "FugoPos_FuseD_Xpos"
                            rdatas(R_CNT).FugoPos.FuseD.Xpos = records.Item("FugoPos_FuseD_Xpos")
                        Case "FugoPos_FuseD_Ypos"
                            rdatas(R_CNT).FugoPos.FuseD.Ypos = records.Item("FugoPos_FuseD_Ypos")
                        Case "FugoPos_JikuX_Flag"
                            rdatas(R_CNT).FugoPos.JikuX.Flag = records.Item("FugoPos_JikuX_Flag")
                        Case "FugoPos_JikuX_Xpos"
                            rdatas(R_CNT).FugoPos.JikuX.Xpos = records.Item("FugoPos_JikuX_Xpos")
                        Case "FugoPos_JikuX_Ypos"
                            rdatas(R_CNT).FugoPos.JikuX.Ypos = records.Item("FugoPos_JikuX_Ypos")
                        Case "FugoPos_JikuY_Flag"
                            rdatas(R_CNT).FugoPos.JikuY.Flag = records.Item("FugoPos_JikuY_Flag")
                        Case "FugoPos_JikuY_Xpos"
                            rdatas(R_CNT).FugoPos.JikuY.Xpos = records.Item("FugoPos_JikuY_Xpos")
                        Case "FugoPos_JikuY_Ypos"
                            rdatas(R_CNT).FugoPos.JikuY.Ypos = records.Item("FugoPos_JikuY_Ypos")
                        Case "GUID"
                            rdatas(R_CNT).GUID = records.Item("GUID")
                        Case "AutoFlagB"
                            rdatas(R_CNT).AutoFlagB = records.Item("AutoFlagB")
                    End Select
                Next
                R_CNT = R_CNT + 1

            Loop
            records.Close()
            ' R_CNT starts at 1 and grows once per row, so a value below 2 means no row was
            ' filled. For example, three rows leave it at 4.
            If R_CNT < 2 Then rtn = 10000
        Catch ex As System.Data.SQLite.SQLiteException
            rtn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        Finally
            ' Closes the reader when an exception skipped the Close call in the Try block.
            If records IsNot Nothing AndAlso records.IsClosed = False Then records.Close()
        End Try

        If rtn <> 0 Then

            _succeeded = False

        End If


        If (AutoAccess = True) Then
            Call Me.Close()
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Creates NNNHAI only when it does not already exist, so repeated calls from WriteNNNHAI leave
    ''' an existing table and its rows untouched. Returns False if the statement throws, and calls
    ''' ClearTable when ExecuteNonQuery reports a negative count.
    ''' </summary>
    Private Function CreateTable() As Boolean
        Dim CRT_SQL As String
        Dim rtn As Boolean = True

        CRT_SQL = "CREATE TABLE  IF NOT EXISTS NNNHAI( "
        CRT_SQL = CRT_SQL & "GID INTEGER(8) Primary Key,"
        CRT_SQL = CRT_SQL & "NodeID INTEGER(8) ,"
        ' SQLite does not enforce lengths in declarations such as TEXT(32) or TEXT(1), so longer
        ' values are stored as given.
        CRT_SQL = CRT_SQL & "Fugo TEXT(32) ,"
        CRT_SQL = CRT_SQL & "Angle REAL ,"
        CRT_SQL = CRT_SQL & "Offset_X REAL ,"
        CRT_SQL = CRT_SQL & "Offset_Y REAL ,"
        CRT_SQL = CRT_SQL & "Offset_Z REAL ,"
        CRT_SQL = CRT_SQL & "Fks_LW REAL ,"
        CRT_SQL = CRT_SQL & "Fks_DW REAL ,"
        CRT_SQL = CRT_SQL & "Fks_RW REAL ,"
        CRT_SQL = CRT_SQL & "Fks_UW REAL ,"
        CRT_SQL = CRT_SQL & "Fks_MW REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseU_Flag TEXT(1) ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseU_Xpos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseU_Ypos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseD_Flag TEXT(1) ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseD_Xpos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_FuseD_Ypos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuX_Flag TEXT(1) ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuX_Xpos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuX_Ypos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuY_Flag TEXT(1) ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuY_Xpos REAL ,"
        CRT_SQL = CRT_SQL & "FugoPos_JikuY_Ypos REAL ,"
        CRT_SQL = CRT_SQL & "GUID TEXT(32),"
        CRT_SQL = CRT_SQL & "AutoFlagB INTEGER(1))"

        Try
            _command.CommandText = CRT_SQL
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("NNNHAI")
            End If
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function
End Class
End Namespace
