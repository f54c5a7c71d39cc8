Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib

Namespace GarroLor
Partial Public Class Database

#Region "SBBSGSTA"

    ''' <param name="Flag">0:筋全て,1:SBB,2:SCB</param> 
    Public Function WriteSBBSGSTA(ByVal Flag As Integer, ByVal wdata() As FileFormat.SBBSGSTAxStructure) As Integer
        ' Replaces the stored rows of the chosen kind with the entries of wdata taken from index 1
        ' upward, leaving slot 0 unused. It returns 0 on success, an SQLite error code, or 10000
        ' for other failures or an insert that changed no row.
        Dim cnt As Integer
        Dim sql As String
        Dim KindStr As String
        Dim ErrCode As Integer
        ErrCode = 0
        ' KindStr defaults to "SBB", so any Flag other than 0, 1 or 2 deletes only SBB rows. A
        ' positive unknown Flag also filters to SBB, but a negative one inserts every entry
        ' because the filter below tests Flag > 0.
        KindStr = "SBB"
        If AutoAccess Then Open()
        If Flag = 0 Then
            KindStr = ""
        ElseIf Flag = 1 Then
            KindStr = "SBB"
        ElseIf Flag = 2 Then
            KindStr = "SCB"
        End If
        ' This call both creates the table if needed and empties it: all rows for Flag 0,
        ' otherwise only rows whose KIND matches. That lets a per-kind write leave the other
        ' kind's rows untouched.
        CreateSbbsgstaTable("SBBSGSTA", KindStr)

        ' The table has already been cleared at this point, so passing Nothing or a one-slot array
        ' deletes the rows of that kind and returns 0 without calling UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return ErrCode
        End If

        ' The statement text is built once and reused for every row. The ST column is not listed,
        ' so inserted rows leave it NULL.
        sql = "INSERT INTO SBBSGSTA ("
        sql = sql + "ID,"
        sql = sql + "Fugo," + _
               "KIND," + _
               "Shape_KEI," + _
               "Shape_HH," + _
               "Shape_BB," + _
               "Shape_TW," + _
               "Shape_TF," + _
               "Shape_RR," + _
               "Shape_MM," + _
               "TYP," + _
               "BN," + _
               "BKEI," + _
               "BND," + _
               "T1," + _
               "T2," + _
               "PIT," + _
               "ActiveFlag)"
        sql = sql + " VALUES (  "
        sql = sql + "@ID,"
        sql = sql + "@Fugo," + _
                    "@KIND," + _
                    "@Shape_KEI," + _
                    "@Shape_HH," + _
                    "@Shape_BB," + _
                    "@Shape_TW," + _
                    "@Shape_TF," + _
                    "@Shape_RR," + _
                    "@Shape_MM," + _
                    "@TYP," + _
                    "@BN," + _
                    "@BKEI," + _
                    "@BND," + _
                    "@T1," + _
                    "@T2," + _
                    "@PIT," + _
                    "@ActiveFlag)"

        Try
            Dim rn As Integer
            rn = 0
            ' rn counts only the rows actually inserted. For example, entries 1:SBB, 2:SCB, 3:SBB
            ' with Flag 1 are stored with ID 1 and 2. SCB rows written separately also start at 1,
            ' which the composite (ID, KIND) key allows.
            For cnt = 1 To UBound(wdata)
                If Flag > 0 And wdata(cnt).KIND <> KindStr Then Continue For
                rn = rn + 1
                ' The same command object and parameter names serve every row, so the previous
                ' row's parameters are removed first.
                _command.Parameters.Clear()
                ' The ID comes from rn, not from the array index cnt, so skipped entries leave no
                ' gaps in the numbering.
                _command.Parameters.Add("@ID", DbType.Int16).Value = rn
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(cnt).Fugo
                _command.Parameters.Add("@KIND", DbType.String).Value = wdata(cnt).KIND
                _command.Parameters.Add("@Shape_KEI", DbType.String).Value = wdata(cnt).Shape.Label
                _command.Parameters.Add("@Shape_HH", DbType.Double).Value = wdata(cnt).Shape.Height
                _command.Parameters.Add("@Shape_BB", DbType.Double).Value = wdata(cnt).Shape.Width
                _command.Parameters.Add("@Shape_TW", DbType.Double).Value = wdata(cnt).Shape.WebThickness
                _command.Parameters.Add("@Shape_TF", DbType.Double).Value = wdata(cnt).Shape.FlangeThickness
                _command.Parameters.Add("@Shape_RR", DbType.Double).Value = wdata(cnt).Shape.Radius
                _command.Parameters.Add("@Shape_MM", DbType.Int16).Value = wdata(cnt).Shape.Multiplier
                _command.Parameters.Add("@TYP", DbType.String).Value = wdata(cnt).TypeName
                _command.Parameters.Add("@BN", DbType.Int16).Value = wdata(cnt).BlockNumber
                _command.Parameters.Add("@BKEI", DbType.Int16).Value = wdata(cnt).BlockLabel
                _command.Parameters.Add("@BND", DbType.Double).Value = wdata(cnt).BlockDistance
                _command.Parameters.Add("@T1", DbType.Double).Value = wdata(cnt).Thickness1
                _command.Parameters.Add("@T2", DbType.Double).Value = wdata(cnt).Thickness2
                _command.Parameters.Add("@PIT", DbType.Double).Value = wdata(cnt).Pitch
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(cnt).ActiveFlag


                _command.CommandText = sql
                ' ExecuteNonQuery returns a count of affected rows, which is folded into an error
                ' code: positive becomes 0, zero becomes 10000. Each row overwrites ErrCode, so
                ' after a normal loop the value reflects the last insert executed.
                ErrCode = _command.ExecuteNonQuery()
                If ErrCode > 0 Then
                    ErrCode = 0
                ElseIf ErrCode = 0 Then
                    ErrCode = 10000
                End If
            Next cnt

        Catch ex As SQLiteException
            ' SQLite failures return the library's own code and leave _lastErrorMessage as it was;
            ' only other exceptions record a message.
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        ' _succeeded is only ever cleared here, never set back to True, so a failure stays visible
        ' until other code resets it.
        If ErrCode <> 0 Then _succeeded = False
        ' The connection is closed before UpdateJobInfo runs. UpdateJobInfo also runs when the
        ' filter skipped every entry, since ErrCode then stays 0.
        If AutoAccess Then Close()
        If ErrCode = 0 Then
            UpdateJobInfo()
        End If
        Return ErrCode
    End Function
    ''' <param name="Flag">0:筋全て,1:SBB,2:SCB</param> 
    Public Function ReadSBBSGSTA(ByVal Flag As Integer, ByRef rdata() As FileFormat.SBBSGSTAxStructure) As Integer
        Dim cnt As Integer
        Dim DataNum As Integer
        Dim sql As String
        Dim KindStr As String
        Dim KindWhere As String
        Dim ErrCode As Integer
        Dim MyDR As SQLiteDataReader
        Dim i As Integer
        Dim Str As String
        ErrCode = 0

        KindStr = "SBB"
        KindWhere = ""
        ' Resetting to one unused slot means every early return hands the caller an empty result
        ' instead of stale data.
        ReDim rdata(0)
        If AutoAccess Then Open()

        ' Each branch also fixes the WHERE clause used for both the count and the select, with
        ' quotes doubled. A Flag outside 0 to 2 leaves DataNum at its default 0, so the method
        ' returns 0 with an empty array.
        If Flag = 0 Then
            KindStr = ""
            KindWhere = ""
            DataNum = GetRecordNumber("SBBSGSTA", "")
        ElseIf Flag = 1 Then
            KindStr = "SBB"
            KindWhere = " WHERE KIND='" & KindStr.Replace("'", "''") & "'"
            DataNum = GetRecordNumber("SBBSGSTA", KindWhere)
        ElseIf Flag = 2 Then
            KindStr = "SCB"
            KindWhere = " WHERE KIND='" & KindStr.Replace("'", "''") & "'"
            DataNum = GetRecordNumber("SBBSGSTA", KindWhere)
        End If


        ' An empty table or kind is not an error and returns 0.
        If DataNum < 1 Then
            If AutoAccess Then Close()
            Return 0
        Else
            ' The array holds count + 1 slots, all initialised, so unread or NULL fields keep
            ' their default values. If the reader yields more rows than the count, the extra row
            ' indexes past the end and is reported as 10000.
            ReDim rdata(DataNum)
            For cnt = 0 To DataNum
                rdata(cnt) = New FileFormat.SBBSGSTAxStructure
            Next cnt
        End If

        ' There is no ORDER BY, so entry order follows whatever order SQLite returns the rows in,
        ' not the ID column.
        sql = "Select * FROM SBBSGSTA " & KindWhere

        '対象データをテーブルより取得する
        Try


            _command.CommandText = sql
            MyDR = _command.ExecuteReader()

            ' 取得データを処理する
            DataNum = 1
            While True
                If Not MyDR.Read() Then Exit While ' データが存在していない場合、処理終了

                ' Columns are matched by name, so their table order does not matter. ID, ST and
                ' any other unlisted column fall through the Select Case and are ignored.
                For i = 0 To MyDR.FieldCount - 1  ' フィールド数分ループする

                    ' NULLでない場合
                    If Not MyDR.IsDBNull(i) Then
                        Str = MyDR.GetName(i)
                        Select Case Str
                            Case "Fugo" : rdata(DataNum).Fugo = CStr(MyDR.Item("Fugo"))
                            Case "KIND" : rdata(DataNum).KIND = CStr(MyDR.Item("KIND"))
                            Case "Shape_KEI" : rdata(DataNum).Shape.Label = CStr(MyDR.Item("Shape_KEI"))
                            Case "Shape_HH" : rdata(DataNum).Shape.Height = CDbl(MyDR.Item("Shape_HH"))
                            Case "Shape_BB" : rdata(DataNum).Shape.Width = CDbl(MyDR.Item("Shape_BB"))
                            Case "Shape_TW" : rdata(DataNum).Shape.WebThickness = CDbl(MyDR.Item("Shape_TW"))
                            Case "Shape_TF" : rdata(DataNum).Shape.FlangeThickness = CDbl(MyDR.Item("Shape_TF"))
                            Case "Shape_RR" : rdata(DataNum).Shape.Radius = CDbl(MyDR.Item("Shape_RR"))
                            Case "Shape_MM" : rdata(DataNum).Shape.Multiplier = CInt(MyDR.Item("Shape_MM"))
                            Case "TYP" : rdata(DataNum).TypeName = CStr(MyDR.Item("TYP"))
                            Case "BN" : rdata(DataNum).BlockNumber = CInt(MyDR.Item("BN"))
                            Case "BKEI" : rdata(DataNum).BlockLabel = CInt(MyDR.Item("BKEI"))
                            Case "BND" : rdata(DataNum).BlockDistance = CDbl(MyDR.Item("BND"))
                            Case "T1" : rdata(DataNum).Thickness1 = CDbl(MyDR.Item("T1"))
                            Case "T2" : rdata(DataNum).Thickness2 = CDbl(MyDR.Item("T2"))
                            Case "PIT" : rdata(DataNum).Pitch = CDbl(MyDR.Item("PIT"))
                            Case "ActiveFlag" : rdata(DataNum).ActiveFlag = CInt(MyDR.Item("ActiveFlag"))
                        End Select
                    End If
                Next i
                DataNum += 1
            End While
            ' DataNum is still 1 only if no row was read even though the count reported rows; that
            ' mismatch is reported as 10000.
            If DataNum < 2 Then ErrCode = 10000
            MyDR.Close()
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If ErrCode <> 0 Then _succeeded = False

        If AutoAccess Then Close()


        Return ErrCode
    End Function
    ''' <summary>
    ''' Creates SBBSGSTA if absent, then removes rows: the whole table when Kind is empty, otherwise
    ''' only that kind. TblName is used only for the removal; the CREATE statement always names
    ''' SBBSGSTA.
    ''' </summary>
    Private Function CreateSbbsgstaTable(ByVal TblName As String, ByVal Kind As String) As Boolean
        Dim sql As String
        Dim success As Boolean
        Dim WkStr As String
        success = True
        sql = "CREATE TABLE  IF NOT EXISTS SBBSGSTA( "
        '列ID
        sql = sql & "ID INTEGER(4),"
        sql = sql & "Fugo TEXT(32) ,"
        '断面種類(SRC:SBB/RC:SCB)
        sql = sql & "KIND TEXT(3) ,"
        'ステータス(採用有無）
        sql = sql & "ST INTEGER(1) ,"
        '桁数
        sql = sql & "Shape_KEI TEXT(2) ,"
        'Shape_H
        sql = sql & "Shape_HH REAL ,"
        'Shape_B
        sql = sql & "Shape_BB REAL ,"
        'Shape_tw
        sql = sql & "Shape_TW REAL ,"
        'Shape_tf
        sql = sql & "Shape_TF REAL ,"
        'Shape_r
        sql = sql & "Shape_RR REAL ,"
        '材質区分
        sql = sql & "Shape_MM INTEGER(3) ,"
        'タイプ
        sql = sql & "TYP TEXT(2) ,"
        '本数
        sql = sql & "BN INTEGER(4) ,"
        '種類
        sql = sql & "BKEI INTEGER(4) ,"
        '径
        sql = sql & "BND REAL ,"
        'ｔ－１
        sql = sql & "T1 REAL ,"
        'ｔ－２
        sql = sql & "T2 REAL ,"
        'ピッチ
        sql = sql & "PIT REAL ,"
        'アクティブフラグ
        sql = sql & "ActiveFlag INTEGER(1),"
        '  制約条件
        sql = sql & "Primary Key(ID,KIND))"


        Try
            _command.CommandText = sql
            ' Clearing runs only after the CREATE statement executes without throwing, so on an
            ' existing table it removes old rows, and on a new one it has nothing to remove.
            If _command.ExecuteNonQuery() >= 0 Then
                If Kind = "" Then
                    Call ClearTable(TblName)
                Else
                    ' The kind is embedded as a literal with single quotes doubled, so a quote
                    ' inside Kind cannot end the string early.
                    WkStr = " KIND = '" & Kind.Replace("'", "''") & "'"
                    Call DeleteRows(TblName, WkStr)
                End If
            End If
        Catch ex As Exception
            ' Any exception yields False. The shown callers discard the result, so a failed create
            ' surfaces only when the later insert or select fails.
            success = False
        End Try

        Return success

    End Function

#End Region

#Region "BRACSTA"

    ''' <summary>
    ''' Replaces the whole BRACSTA table with entries 1 to UBound of wdata. It returns 0, an SQLite
    ''' error code, or 10000, the same way WriteSBBSGSTA does.
    ''' </summary>
    Public Function WriteBRACSTA(ByVal wdata() As FileFormat.BRACSTAxStructure) As Integer
        Dim cnt As Integer
        Dim sql As String
        Dim ErrCode As Integer = 0
        If AutoAccess Then Open()
        ' The table is emptied before the input is checked, so an empty or Nothing array clears
        ' all stored rows and returns 0 without refreshing job info or arrays.
        CreateBracstaTable()

        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return ErrCode
        End If

        sql = "INSERT INTO BRACSTA("
        sql = sql + "ID,"
        sql = sql + "Fugo," + _
                    "Shape_KEI," + _
                    "Shape_P1," + _
                    "Shape_P2," + _
                    "Shape_P3," + _
                    "Shape_P4," + _
                    "Shape_P5," + _
                    "Shape_MM," + _
                    "ActiveFlag)"
        sql = sql + " VALUES (  "
        sql = sql + "@ID,"
        sql = sql + "@Fugo," + _
                    "@Shape_KEI," + _
                    "@Shape_P1," + _
                    "@Shape_P2," + _
                    "@Shape_P3," + _
                    "@Shape_P4," + _
                    "@Shape_P5," + _
                    "@Shape_MM," + _
                    "@ActiveFlag)"

        Try
            For cnt = 1 To UBound(wdata)
                _command.Parameters.Clear()
                ' The ID is the array position, so IDs run 1 to UBound in input order and cannot
                ' repeat within one write.
                _command.Parameters.Add("@ID", DbType.Int16).Value = cnt
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(cnt).Fugo
                _command.Parameters.Add("@Shape_KEI", DbType.String).Value = wdata(cnt).Shape.KEI
                _command.Parameters.Add("@Shape_P1", DbType.Double).Value = wdata(cnt).Shape.P1
                _command.Parameters.Add("@Shape_P2", DbType.Double).Value = wdata(cnt).Shape.P2
                _command.Parameters.Add("@Shape_P3", DbType.Double).Value = wdata(cnt).Shape.P3
                _command.Parameters.Add("@Shape_P4", DbType.Double).Value = wdata(cnt).Shape.P4
                _command.Parameters.Add("@Shape_P5", DbType.Double).Value = wdata(cnt).Shape.P5
                _command.Parameters.Add("@Shape_MM", DbType.Int16).Value = wdata(cnt).Shape.MM
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(cnt).ActiveFlag


                _command.CommandText = sql
                ' As in WriteSBBSGSTA, the affected-row count is turned into 0 or 10000, and each
                ' row overwrites the previous result.
                ErrCode = _command.ExecuteNonQuery()
                If ErrCode > 0 Then
                    ErrCode = 0
                ElseIf ErrCode = 0 Then
                    ErrCode = 10000
                End If
            Next cnt

        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then _succeeded = False
        ' The connection closes before the follow-up calls, which run only when ErrCode is 0.
        If AutoAccess Then Close()
        If ErrCode = 0 Then
            UpdateJobInfo()
            ' The flag inverts the argument: WriteArrays receives False when StaChangePolyCalc1 is
            ' True, and True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If

        End If
        Return ErrCode
    End Function
    Public Function ReadBRACSTA(ByRef rdata() As FileFormat.BRACSTAxStructure) As Integer
        Dim cnt As Integer
        Dim DataNum As Integer
        Dim sql As String
        Dim ErrCode As Integer = 0
        Dim MyDR As SQLiteDataReader
        Dim i As Integer
        Dim Str As String

        ' An empty one-slot array is the result for every early return.
        ReDim rdata(0)
        If AutoAccess Then Open()

        ' The row count fixes the array size. Extra rows returned by the reader beyond this count
        ' index past the end and are reported as 10000.
        DataNum = GetRecordNumber("BRACSTA", "")

        If DataNum < 1 Then
            If AutoAccess Then Close()
            Return 0
        Else
            ' Slots 0 to DataNum are all created, so fields left NULL in the table keep their
            ' default values.
            ReDim rdata(DataNum)
            For cnt = 0 To DataNum
                rdata(cnt) = New FileFormat.BRACSTAxStructure
            Next cnt
        End If

        sql = "Select * FROM BRACSTA"

        '対象データをテーブルより取得する
        Try


            _command.CommandText = sql
            MyDR = _command.ExecuteReader()

            ' 取得データを処理する
            DataNum = 1
            While True
                If Not MyDR.Read() Then Exit While ' データが存在していない場合、処理終了

                For i = 0 To MyDR.FieldCount - 1  ' フィールド数分ループする

                    ' NULLでない場合
                    If Not MyDR.IsDBNull(i) Then
                        ' Only the listed column names are copied; the ID column is read but
                        ' ignored.
                        Str = MyDR.GetName(i)
                        Select Case Str
                            Case "Fugo" : rdata(DataNum).Fugo = CStr(MyDR.Item("Fugo"))
                            Case "Shape_KEI" : rdata(DataNum).Shape.KEI = CStr(MyDR.Item("Shape_KEI"))
                            Case "Shape_P1" : rdata(DataNum).Shape.P1 = CDbl(MyDR.Item("Shape_P1"))
                            Case "Shape_P2" : rdata(DataNum).Shape.P2 = CDbl(MyDR.Item("Shape_P2"))
                            Case "Shape_P3" : rdata(DataNum).Shape.P3 = CDbl(MyDR.Item("Shape_P3"))
                            Case "Shape_P4" : rdata(DataNum).Shape.P4 = CDbl(MyDR.Item("Shape_P4"))
                            Case "Shape_P5" : rdata(DataNum).Shape.P5 = CDbl(MyDR.Item("Shape_P5"))
                            Case "Shape_MM" : rdata(DataNum).Shape.MM = CInt(MyDR.Item("Shape_MM"))
                            Case "ActiveFlag" : rdata(DataNum).ActiveFlag = CInt(MyDR.Item("ActiveFlag"))
                        End Select
                    End If
                Next i
                DataNum += 1
            End While
            ' No row read despite a positive count leaves DataNum at 1, which is reported as
            ' 10000.
            If DataNum < 2 Then ErrCode = 10000
            MyDR.Close()
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If ErrCode <> 0 Then _succeeded = False

        If AutoAccess Then Close()


        Return ErrCode
    End Function
    ''' <summary>
    ''' Creates BRACSTA if absent and always empties it, since this table has no per-kind partition.
    ''' Exceptions turn into a False result that WriteBRACSTA does not check.
    ''' </summary>
    Private Function CreateBracstaTable() As Boolean
        Dim sql As String
        Dim success As Boolean = True
        sql = "CREATE TABLE  IF NOT EXISTS BRACSTA( "
        '列ID
        sql = sql & "ID INTEGER(4) Primary Key,"
        sql = sql & "Fugo TEXT(32) ,"
        '桁数
        sql = sql & "Shape_KEI TEXT(2) ,"
        'P-1
        sql = sql & "Shape_P1 REAL ,"
        'P-2
        sql = sql & "Shape_P2 REAL ,"
        'P-3
        sql = sql & "Shape_P3 REAL ,"
        'P-4
        sql = sql & "Shape_P4 REAL ,"
        'P-5
        sql = sql & "Shape_P5 REAL ,"
        '材質区分
        sql = sql & "Shape_MM INTEGER(3) ,"
        'アクティブフラグ
        sql = sql & "ActiveFlag INTEGER(1) )"

        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() >= 0 Then
                ' Clearing is unconditional after a successful CREATE, so every write starts from
                ' an empty table.
                Call ClearTable("BRACSTA")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

#End Region



End Class
End Namespace
