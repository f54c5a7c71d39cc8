' Stores and loads BRATHAI records in a SQLite table for the Database class. WriteBRATHAI builds
' one parameterized INSERT and runs it once for each array element from index 1. ReadBRATHAI sizes
' the output array from a row count, then fills it from a data reader by matching column names.
' Both methods share _command, open and close the connection around the call when AutoAccess is
' set, clear _succeeded on any nonzero status, and record _lastErrorMessage for non-SQLite
' exceptions. Arrays are 1-based in both directions, and the column-to-field mapping of the two
' methods must stay in step.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

#Region "BRATHAIテーブルライト"
    ''' <summary>
    ''' BRATHAIテーブルライト関数
    ''' </summary>
    ''' <param name="wdata">FileFormat.BRATHAIxStructure</param>
    ''' <returns>0:OK   0以外:DBエラー  10000:システムエラー</returns>
    Public Function WriteBRATHAI(ByVal wdata() As FileFormat.BRATHAIxStructure) As Integer
        ' The status stays 0 when there is nothing to write. It is otherwise set per row, or by
        ' the exception handlers.
        Dim errsts As Integer = 0
        Dim i As Integer
        Dim sql As String
        ' Every exit path below closes the connection again under the same AutoAccess condition,
        ' so opens and closes stay paired.
        If Me.AutoAccess Then Call Me.Open()
        ' Runs before the empty-input check, so it happens even when no row will be inserted.
        Call CreateBrathaiTable()
        ' Index 0 is never written, so an array declared as (0) has UBound 0 and counts as empty.
        ' Such a call returns 0 without calling UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            '該当データなし
            If Me.AutoAccess Then Call Me.Close()
            Return errsts
        End If
        '---------------------------------------------------------------------------
        sql = "INSERT INTO BRATHAI("
        sql += "GID,"
        sql += "SNodeID,"
        sql += "ENodeID,"
        sql += "Offset_SX,"
        sql += "Offset_SY,"
        sql += "Offset_EX,"
        sql += "Offset_EY,"
        sql += "Offset_SZ,"
        sql += "Offset_EZ,"
        sql += "Fugo,"
        sql += "ATT_Flag,"
        sql += "ATT_HVID,"
        sql += "Sigu_S,"
        sql += "Sigu_E,"
        sql += "Angle,"
        sql += "Stretch_S,"
        sql += "Stretch_E,"
        sql += "FugoPos_FuseU_Flag,"
        sql += "FugoPos_FuseU_Xpos,"
        sql += "FugoPos_FuseU_Ypos,"
        sql += "FugoPos_FuseD_Flag,"
        sql += "FugoPos_FuseD_Xpos,"
        sql += "FugoPos_FuseD_Ypos,"
        sql += "FugoPos_JikuX_Flag,"
        sql += "FugoPos_JikuX_Xpos,"
        sql += "FugoPos_JikuX_Ypos,"
        sql += "FugoPos_JikuY_Flag,"
        sql += "FugoPos_JikuY_Xpos,"
        sql += "FugoPos_JikuY_Ypos,"
        sql += "GUID,"
        sql += "AutoFlagS,"
        sql += "AutoFlagE,"
        sql += "Kind,"
        sql += "Keijyo,"
        sql += "GroupID)"
        sql += " VALUES (  "
        sql += "@GID,"
        sql += "@SNodeID,"
        sql += "@ENodeID,"
        sql += "@Offset_SX,"
        sql += "@Offset_SY,"
        sql += "@Offset_EX,"
        sql += "@Offset_EY,"
        sql += "@Offset_SZ,"
        sql += "@Offset_EZ,"
        sql += "@Fugo,"
        sql += "@ATT_Flag,"
        sql += "@ATT_HVID,"
        sql += "@Sigu_S,"
        sql += "@Sigu_E,"
        sql += "@Angle,"
        sql += "@Stretch_S,"
        sql += "@Stretch_E,"
        sql += "@FugoPos_FuseU_Flag,"
        sql += "@FugoPos_FuseU_Xpos,"
        sql += "@FugoPos_FuseU_Ypos,"
        sql += "@FugoPos_FuseD_Flag,"
        sql += "@FugoPos_FuseD_Xpos,"
        sql += "@FugoPos_FuseD_Ypos,"
        sql += "@FugoPos_JikuX_Flag,"
        sql += "@FugoPos_JikuX_Xpos,"
        sql += "@FugoPos_JikuX_Ypos,"
        sql += "@FugoPos_JikuY_Flag,"
        sql += "@FugoPos_JikuY_Xpos,"
        sql += "@FugoPos_JikuY_Ypos,"
        sql += "@GUID,"
        sql += "@AutoFlagS,"
        sql += "@AutoFlagE,"
        sql += "@Kind,"
        sql += "@Keijyo,"
        sql += "@GroupID)"

        Try
            ' Starts at 1 to match the 1-based layout ReadBRATHAI produces.
            For i = 1 To UBound(wdata)
                ' Add appends to the collection, so without this clear each row would repeat the
                ' previous row's parameter names.
                Me._command.Parameters.Clear()
                ' GID takes GroupId2, GroupID takes GroupID and Keijyo takes Shape. ReadBRATHAI
                ' maps the same columns back, so both sides must change together.
                Me._command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GID
                Me._command.Parameters.Add("@SNodeID", DbType.Int32).Value = wdata(i).SNodeID
                Me._command.Parameters.Add("@ENodeID", DbType.Int32).Value = wdata(i).ENodeID
                Me._command.Parameters.Add("@Offset_SX", DbType.Double).Value = wdata(i).Offset.SX
                Me._command.Parameters.Add("@Offset_SY", DbType.Double).Value = wdata(i).Offset.SY
                Me._command.Parameters.Add("@Offset_EX", DbType.Double).Value = wdata(i).Offset.EX
                Me._command.Parameters.Add("@Offset_EY", DbType.Double).Value = wdata(i).Offset.EY
                Me._command.Parameters.Add("@Offset_SZ", DbType.Double).Value = wdata(i).Offset.SZ
                Me._command.Parameters.Add("@Offset_EZ", DbType.Double).Value = wdata(i).Offset.EZ
                Me._command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                Me._command.Parameters.Add("@ATT_Flag", DbType.Int16).Value = wdata(i).Attribute.Flag
                Me._command.Parameters.Add("@ATT_HVID", DbType.Int32).Value = wdata(i).Attribute.HVID
                Me._command.Parameters.Add("@Sigu_S", DbType.Int16).Value = wdata(i).Sigu.S
                Me._command.Parameters.Add("@Sigu_E", DbType.Int16).Value = wdata(i).Sigu.E
                Me._command.Parameters.Add("@Angle", DbType.Double).Value = wdata(i).Angle
                Me._command.Parameters.Add("@Stretch_S", DbType.Double).Value = wdata(i).Stretch.S
                Me._command.Parameters.Add("@Stretch_E", DbType.Double).Value = wdata(i).Stretch.E
                ' The four FugoPos Flag values are bound as strings, while the other flags in this
                ' list are bound as Int16.
                Me._command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                Me._command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                Me._command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                Me._command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                Me._command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                Me._command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                Me._command.Parameters.Add("@FugoPos_JikuX_Flag", DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                Me._command.Parameters.Add("@FugoPos_JikuX_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                Me._command.Parameters.Add("@FugoPos_JikuX_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                Me._command.Parameters.Add("@FugoPos_JikuY_Flag", DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                Me._command.Parameters.Add("@FugoPos_JikuY_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                Me._command.Parameters.Add("@FugoPos_JikuY_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos
                Me._command.Parameters.Add("@GUID", DbType.String).Value = wdata(i).GUID
                Me._command.Parameters.Add("@AutoFlagS", DbType.Int16).Value = wdata(i).AutoFlagS
                Me._command.Parameters.Add("@AutoFlagE", DbType.Int16).Value = wdata(i).AutoFlagE
                Me._command.Parameters.Add("@Kind", DbType.Int16).Value = wdata(i).Kind
                Me._command.Parameters.Add("@Keijyo", DbType.Int16).Value = wdata(i).Shape
                Me._command.Parameters.Add("@GroupID", DbType.Int32).Value = wdata(i).GroupID
                ' The same SQL text is assigned on every pass, because the shared command may
                ' carry other text from earlier calls.
                Me._command.CommandText = sql
                ' ExecuteNonQuery returns the affected row count, so a single-row insert gives 1,
                ' which becomes 0 (OK). A count of 0 becomes 10000.
                errsts = Me._command.ExecuteNonQuery
                If errsts > 0 Then
                    errsts = 0
                Else
                    errsts = 10000
                End If
            Next
        Catch ex As SQLiteException
            ' A SQLite failure leaves the loop at the failing row and returns the provider's error
            ' code as the status.
            errsts = ex.ErrorCode
        Catch ex As Exception
            ' The message is kept only for non-SQLite exceptions. Those always give status 10000.
            _lastErrorMessage = ex.Message
            errsts = 10000
        End Try
        '---------------------------------------------------------------------------
        If Not (errsts = 0) Then _succeeded = False  'エラー発生時
        ' The connection is closed before UpdateJobInfo runs, so that call does not rely on this
        ' method's open connection.
        If Me.AutoAccess Then Call Me.Close()
        If errsts = 0 Then
            ' Runs only when the final status is 0.
            Call Me.UpdateJobInfo() 'JOB情報の更新
        End If
        WriteBRATHAI = errsts
    End Function
#End Region

#Region "BRATHAIテーブルリード"
    ''' <summary>
    ''' BRATHAIテーブルリード関数
    ''' </summary>
    ''' <param name="rdatas">FileFormat.BRATHAIxStructure[]構造体配列</param>
    ''' <param name="whereinfo">読込SQL文</param>
    ''' <returns>0:OK   0以外:DBエラー  10000:システムエラー</returns>
    Public Function ReadBRATHAI(ByRef rdatas() As FileFormat.BRATHAIxStructure, Optional ByVal whereinfo As String = "Select * FROM BRATHAI") As Integer
        Dim errsts As Integer = 0
        Dim i As Integer
        Dim reccou As Integer
        Dim sdr As SQLiteDataReader
        '---------------------------------------------------------------------------
        ReDim rdatas(0)
        If Me.AutoAccess Then Call Me.Open()                            'DBオープン
        ' Counts the whole table with an empty condition, whatever whereinfo selects. For example,
        ' 5 rows in the table and a whereinfo matching 2 gives an array of 6 elements, where slots
        ' 3 to 5 keep freshly initialized values.
        reccou = GetRecordNumber("BRATHAI", "")
        If reccou < 1 Then
            '該当データなし
            If Me.AutoAccess Then Call Me.Close()   'DBクローズ
            Return 0
        End If
        '---------------------------------------------------------------------------
        ReDim rdatas(reccou)
        For i = 1 To reccou
            rdatas(i) = New FileFormat.BRATHAIxStructure
        Next
        Try
            _command.CommandText = whereinfo
            sdr = _command.ExecuteReader
            ' reccou is reused from here on as the 1-based index of the next slot to fill.
            reccou = 1
            Do
                ' The return value of Read is not used. The loop instead ends on HasRows below.
                sdr.Read()
                If sdr.HasRows = False Then
                    ' If no row was stored yet (index still 1), the read counts as a failure with
                    ' 10000. This happens, for example, when a whereinfo filter matches nothing
                    ' although the table is not empty.
                    If reccou < 2 Then errsts = 10000
                    Exit Do
                End If
                ' Columns are matched by name, so whereinfo may select any subset or order of
                ' columns. Columns with unknown names are ignored.
                For i = 0 To sdr.FieldCount - 1
                    ' NULL columns are skipped, leaving the field's initialized value.
                    If Not sdr.IsDBNull(i) Then
                        Select Case sdr.GetName(i)
                            ' Each reader value is an Object assigned straight to a typed field.
                            ' This relies on Option Strict Off for the implicit conversion, and a
                            ' value that cannot be converted raises an exception caught below with
                            ' status 10000.
                            Case "GID" : rdatas(reccou).GID = sdr("GID")
                            Case "SNodeID" : rdatas(reccou).SNodeID = sdr("SNodeID")
                            Case "ENodeID" : rdatas(reccou).ENodeID = sdr("ENodeID")
                            Case "Offset_SX" : rdatas(reccou).Offset.SX = sdr("Offset_SX")
                            Case "Offset_SY" : rdatas(reccou).Offset.SY = sdr("Offset_SY")
                            Case "Offset_EX" : rdatas(reccou).Offset.EX = sdr("Offset_EX")
                            Case "Offset_EY" : rdatas(reccou).Offset.EY = sdr("Offset_EY")
                            Case "Offset_SZ" : rdatas(reccou).Offset.SZ = sdr("Offset_SZ")
                            Case "Offset_EZ" : rdatas(reccou).Offset.EZ = sdr("Offset_EZ")
                            Case "Fugo" : rdatas(reccou).Fugo = sdr("Fugo")
                            Case "ATT_Flag" : rdatas(reccou).Attribute.Flag = sdr("ATT_Flag")
                            Case "ATT_HVID" : rdatas(reccou).Attribute.HVID = sdr("ATT_HVID")
                            Case "Sigu_S" : rdatas(reccou).Sigu.S = sdr("Sigu_S")
                            Case "Sigu_E" : rdatas(reccou).Sigu.E = sdr("Sigu_E")
                            Case "Angle" : rdatas(reccou).Angle = sdr("Angle")
                            Case "Stretch_S" : rdatas(reccou).Stretch.S = sdr("Stretch_S")
                            Case "Stretch_E" : rdatas(reccou).Stretch.E = sdr("Stretch_E")
                            Case "FugoPos_FuseU_Flag" : rdatas(reccou).FugoPos.FuseU.Flag = sdr("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos" : rdatas(reccou).FugoPos.FuseU.Xpos = sdr("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos" : rdatas(reccou).FugoPos.FuseU.Ypos = sdr("FugoPos_FuseU_Ypos")
                            Case "FugoPos_FuseD_Flag" : rdatas(reccou).FugoPos.FuseD.Flag = sdr("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos" : rdatas(reccou).FugoPos.FuseD.Xpos = sdr("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos" : rdatas(reccou).FugoPos.FuseD.Ypos = sdr("FugoPos_FuseD_Ypos")
                            Case "FugoPos_JikuX_Flag" : rdatas(reccou).FugoPos.JikuX.Flag = sdr("FugoPos_JikuX_Flag")
                            Case "FugoPos_JikuX_Xpos" : rdatas(reccou).FugoPos.JikuX.Xpos = sdr("FugoPos_JikuX_Xpos")
                            Case "FugoPos_JikuX_Ypos" : rdatas(reccou).FugoPos.JikuX.Ypos = sdr("FugoPos_JikuX_Ypos")
                            Case "FugoPos_JikuY_Flag" : rdatas(reccou).FugoPos.JikuY.Flag = sdr("FugoPos_JikuY_Flag")
                            Case "FugoPos_JikuY_Xpos" : rdatas(reccou).FugoPos.JikuY.Xpos = sdr("FugoPos_JikuY_Xpos")
                            Case "FugoPos_JikuY_Ypos" : rdatas(reccou).FugoPos.JikuY.Ypos = sdr("FugoPos_JikuY_Ypos")
                            Case "GUID" : rdatas(reccou).GUID = sdr("GUID")
                            Case "AutoFlagS" : rdatas(reccou).AutoFlagS = sdr("AutoFlagS")
                            Case "AutoFlagE" : rdatas(reccou).AutoFlagE = sdr("AutoFlagE")
                            Case "Kind" : rdatas(reccou).Kind = sdr("Kind")
                            ' The Keijyo column maps to Shape, mirroring the @Keijyo binding in
                            ' WriteBRATHAI.
                            Case "Keijyo" : rdatas(reccou).Shape = sdr("Keijyo")
                            Case "GroupID" : rdatas(reccou).GroupID = sdr("GroupID")
                        End Select
                    End If
                Next
                ' Level is not stored in the table. It is derived on every read: Osae is set to
                ' "C", and S and E copy the Z offsets. For example, Offset_SZ 120 and Offset_EZ 80
                ' give Level.S 120 and Level.E 80.
                rdatas(reccou).Level.Osae = "C"
                rdatas(reccou).Level.S = rdatas(reccou).Offset.SZ
                rdatas(reccou).Level.E = rdatas(reccou).Offset.EZ
                ' A query returning more rows than the earlier table count would step past the
                ' array's upper bound. That exception is caught below as 10000.
                reccou = reccou + 1
            Loop
            ' Reached only when the loop ends normally. On an exception the reader is not closed
            ' here.
            sdr.Close()
        Catch ex As SQLiteException
            ' A SQLite failure returns the provider's error code. Slots already filled stay in
            ' rdatas.
            errsts = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errsts = 10000
        End Try
        '---------------------------------------------------------------------------
        If Not (errsts = 0) Then _succeeded = False             'エラー発生時
        ' Unlike WriteBRATHAI, reading does not call UpdateJobInfo.
        If Me.AutoAccess Then Call Me.Close()
        ReadBRATHAI = errsts
    End Function
#End Region

End Class
End Namespace
