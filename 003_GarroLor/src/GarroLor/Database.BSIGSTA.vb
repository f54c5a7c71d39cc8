' Stores and loads an array of BSIGSTAxStructure records in the SQLite table BSIGSTA, one row per
' array element from index 1 upward, with element 0 left unused. WriteBSIGSTA calls
' CreateTable_BSIGSTA and then inserts every element through one parameterised INSERT on the
' shared _command. On success it also calls UpdateJobInfo and WriteArrays. ReadBSIGSTA sizes the
' array from the record count and fills each element by column name. Both methods open and close
' the connection themselves when AutoAccess is set, and both clear _succeeded on failure. Both
' return 0 for success, the SQLite error code, or 10000 for any other failure.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


#Region "SBIMSTA"
    ''' <summary>
    ''' SBIMSTA　安定構造用断面構造体データの書き込み
    ''' </summary>
    ''' <param name="BSIGSTAdata">安定構造用断面構造体</param>
    ''' <returns>エラーコード</returns>
    Public Function WriteBSIGSTA(ByVal BSIGSTAdata() As FileFormat.BSIGSTAxStructure) As Integer
        ' Stays 0 unless a database error occurs, and any nonzero value at the end marks the write
        ' as failed.
        Dim ErrC As Integer = 0
        Dim sql As String
        Dim i As Integer

        '自動オープン
        If AutoAccess Then Call Open()

        'テーブル生成
        Call CreateTable_BSIGSTA()

        ' A missing array is not an error: the connection is closed again if it was opened
        ' automatically, and 0 is returned without inserting anything.
        If BSIGSTAdata Is Nothing Then
            '自動クローズ
            If AutoAccess Then Call Close()
            WriteBSIGSTA = ErrC
            Exit Function
        End If
        ' Element 0 is never written, so an array whose upper bound is 0 holds no records and also
        ' returns 0.
        If UBound(BSIGSTAdata) < 1 Then
            '自動クローズ
            If AutoAccess Then Call Close()
            WriteBSIGSTA = ErrC
            Exit Function
        End If

        'SQL文
        sql = "INSERT INTO BSIGSTA("
        ' The column list and the @-parameter list below must match in order and count (27 each),
        ' because VALUES pairs them by position while the loop binds parameters by name.
        sql = sql & "ID,"
        sql = sql & "Fugo,"
        sql = sql & "Gusset_connectiontype,"
        sql = sql & "Gusset_flangetype,"
        sql = sql & "Gusset_strengthplate,"
        sql = sql & "Gusset_thickness,"
        sql = sql & "Gusset_Bolt_name,"
        sql = sql & "Gusset_Bolt_strength,"
        sql = sql & "Gusset_Bolt_m,"
        sql = sql & "Gusset_Bolt_pC,"
        sql = sql & "Gusset_Bolt_n,"
        sql = sql & "Gusset_Bolt_pL,"
        sql = sql & "Gusset_Bolt_kubiL,"
        sql = sql & "Gusset_Clearance,"
        sql = sql & "Gusset_flangecut,"
        sql = sql & "Gusset_e1,"
        sql = sql & "Gusset_e2,"
        sql = sql & "Gusset_e3,"
        sql = sql & "Gusset_e4,"
        sql = sql & "Gusset_h1,"
        sql = sql & "Gusset_h2,"
        sql = sql & "Gusset_ey,"
        sql = sql & "Gusset_ez,"
        sql = sql & "Gusset_R,"
        sql = sql & "Rib_strengthplate,"
        sql = sql & "Rib_thickness,"
        sql = sql & "ActiveFlag)"
        sql = sql & " VALUES (  "
        sql = sql & "@ID,"
        sql = sql & "@Fugo,"
        sql = sql & "@Gusset_connectiontype,"
        sql = sql & "@Gusset_flangetype,"
        sql = sql & "@Gusset_strengthplate,"
        sql = sql & "@Gusset_thickness,"
        sql = sql & "@Gusset_Bolt_name,"
        sql = sql & "@Gusset_Bolt_strength,"
        sql = sql & "@Gusset_Bolt_m,"
        sql = sql & "@Gusset_Bolt_pC,"
        sql = sql & "@Gusset_Bolt_n,"
        sql = sql & "@Gusset_Bolt_pL,"
        sql = sql & "@Gusset_Bolt_kubiL,"
        sql = sql & "@Gusset_Clearance,"
        sql = sql & "@Gusset_flangecut,"
        sql = sql & "@Gusset_e1,"
        sql = sql & "@Gusset_e2,"
        sql = sql & "@Gusset_e3,"
        sql = sql & "@Gusset_e4,"
        sql = sql & "@Gusset_h1,"
        sql = sql & "@Gusset_h2,"
        sql = sql & "@Gusset_ey,"
        sql = sql & "@Gusset_ez,"
        sql = sql & "@Gusset_R,"
        sql = sql & "@Rib_strengthplate,"
        sql = sql & "@Rib_thickness,"
        sql = sql & "@ActiveFlag)"

        ' The whole loop sits in one Try, so the first failing row stops the loop, and rows
        ' inserted before it are not removed here.
        Try

            For i = 1 To UBound(BSIGSTAdata)
                ' Parameters are cleared for each row because the same shared _command object is
                ' reused for every insert.
                _command.Parameters.Clear()
                ' ID is the array index, not a value from the record, so the rows are numbered 1,
                ' 2, 3 and so on in array order.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = BSIGSTAdata(i).Fugo
                ' Nested Gusset and Gusset.Bolt members are flattened into columns with the
                ' Gusset_ and Gusset_Bolt_ prefixes, and ReadBSIGSTA maps them back by the same
                ' names.
                _command.Parameters.Add("@Gusset_connectiontype", DbType.Int16).Value = BSIGSTAdata(i).Gusset.connectiontype
                _command.Parameters.Add("@Gusset_flangetype", DbType.Int16).Value = BSIGSTAdata(i).Gusset.flangetype
                _command.Parameters.Add("@Gusset_strengthplate", DbType.Int32).Value = BSIGSTAdata(i).Gusset.strengthplate
                _command.Parameters.Add("@Gusset_thickness", DbType.Double).Value = BSIGSTAdata(i).Gusset.thickness
                _command.Parameters.Add("@Gusset_Bolt_name", DbType.String).Value = BSIGSTAdata(i).Gusset.Bolt.name
                _command.Parameters.Add("@Gusset_Bolt_strength", DbType.String).Value = BSIGSTAdata(i).Gusset.Bolt.strength
                _command.Parameters.Add("@Gusset_Bolt_m", DbType.Int16).Value = BSIGSTAdata(i).Gusset.Bolt.m
                _command.Parameters.Add("@Gusset_Bolt_pC", DbType.Double).Value = BSIGSTAdata(i).Gusset.Bolt.pC
                _command.Parameters.Add("@Gusset_Bolt_n", DbType.Int16).Value = BSIGSTAdata(i).Gusset.Bolt.n
                _command.Parameters.Add("@Gusset_Bolt_pL", DbType.Double).Value = BSIGSTAdata(i).Gusset.Bolt.pL
                _command.Parameters.Add("@Gusset_Bolt_kubiL", DbType.Double).Value = BSIGSTAdata(i).Gusset.Bolt.KubiL
                _command.Parameters.Add("@Gusset_Clearance", DbType.Double).Value = BSIGSTAdata(i).Gusset.Clearance
                _command.Parameters.Add("@Gusset_flangecut", DbType.Double).Value = BSIGSTAdata(i).Gusset.flangecut
                _command.Parameters.Add("@Gusset_e1", DbType.Double).Value = BSIGSTAdata(i).Gusset.e1
                _command.Parameters.Add("@Gusset_e2", DbType.Double).Value = BSIGSTAdata(i).Gusset.e2
                _command.Parameters.Add("@Gusset_e3", DbType.Double).Value = BSIGSTAdata(i).Gusset.e3
                _command.Parameters.Add("@Gusset_e4", DbType.Double).Value = BSIGSTAdata(i).Gusset.e4
                _command.Parameters.Add("@Gusset_h1", DbType.Double).Value = BSIGSTAdata(i).Gusset.h1
                _command.Parameters.Add("@Gusset_h2", DbType.Double).Value = BSIGSTAdata(i).Gusset.h2
                _command.Parameters.Add("@Gusset_ey", DbType.Double).Value = BSIGSTAdata(i).Gusset.ey
                _command.Parameters.Add("@Gusset_ez", DbType.Double).Value = BSIGSTAdata(i).Gusset.ez
                _command.Parameters.Add("@Gusset_R", DbType.Double).Value = BSIGSTAdata(i).Gusset.R
                ' RibSpec members go to the Rib_ columns.
                _command.Parameters.Add("@Rib_strengthplate", DbType.Int32).Value = BSIGSTAdata(i).RibSpec.strengthplate
                _command.Parameters.Add("@Rib_thickness", DbType.Double).Value = BSIGSTAdata(i).RibSpec.thickness
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = BSIGSTAdata(i).ActiveFlag

                'SQL実行
                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of rows affected, and any positive count is
                ' folded to 0 so that ErrC keeps meaning success.
                ErrC = _command.ExecuteNonQuery()
                If ErrC > 0 Then ErrC = 0
            Next

        Catch ex As SQLiteException
            ' SQLite failures return the library's error code, and in this branch the message is
            ' not stored in _lastErrorMessage.
            ErrC = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception is reported with the fixed code 10000, and its message is kept
            ' for the caller.
            ErrC = 10000
        End Try
        ' In this method _succeeded is only ever cleared, never set.
        If ErrC <> 0 Then _succeeded = False

        '自動クローズ
        If AutoAccess Then Call Close()

        'JOBINFOの更新
        If ErrC = 0 Then

            ' Job info and the arrays are updated only after a fully successful write, and only
            ' after the automatic close has already run.
            Call UpdateJobInfo()

            ' The development flag StaChangePolyCalc1 chooses the argument: when the flag is set,
            ' WriteArrays gets False, otherwise it gets True.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If

        ' Returns 0 on success, the SQLite error code, or 10000.
        WriteBSIGSTA = ErrC

    End Function
    ''' <summary>
    ''' SBIMSTA　安定構造用断面構造体データの読み込み
    ''' </summary>
    ''' <param name="BSIGSTAdata">安定構造用断面構造体</param>
    ''' <returns>エラーコード</returns>
    Public Function ReadBSIGSTA(ByRef BSIGSTAdata() As FileFormat.BSIGSTAxStructure) As Integer
        Dim ErrC As Integer = 0
        Dim sql As String
        Dim i As Integer, lngcnt As Integer
        Dim sqRD As SQLiteDataReader
        Dim Cnt As Integer
        Dim nm As String

        ' Resetting to a single unused slot first means the caller never keeps old data; on an
        ' empty table the result holds only element 0.
        ReDim BSIGSTAdata(0)

        '自動オープン
        If AutoAccess Then Call Open()

        'データレコード数
        lngcnt = GetRecordNumber("BSIGSTA", "")
        ' A count below 1 returns 0, the same value as success, and leaves only element 0 in the
        ' array.
        If lngcnt < 1 Then
            '自動クローズ
            If AutoAccess Then Call Close()
            ReadBSIGSTA = 0
            Exit Function
        End If

        'レコード数に応じて配列を確保
        ReDim BSIGSTAdata(lngcnt)

        'インスタンス生成
        For i = 1 To lngcnt
            ' Every element from 1 to lngcnt is created before reading, so any field whose column
            ' is NULL keeps its default value.
            BSIGSTAdata(i) = New FileFormat.BSIGSTAxStructure
        Next

        'SQL文
        sql = "SELECT * FROM BSIGSTA"

        Try
            'SQL実行
            _command.CommandText = sql
            ' The SELECT has no ORDER BY, so elements are filled in the order SQLite returns the
            ' rows, and the ID column does not decide their position.
            sqRD = _command.ExecuteReader

            ' i is the index of the next element to fill, so after the loop i - 1 rows have been
            ' processed.
            i = 1

            Do
                sqRD.Read()

                '読み込めるデータが無くなったら抜ける
                If sqRD.HasRows = False Then
                    Exit Do
                End If

                '1行分の読み込み
                For Cnt = 0 To sqRD.FieldCount - 1

                    ' NULL columns are skipped, leaving the element's existing value for that
                    ' field.
                    If sqRD.IsDBNull(Cnt) Then Continue For ' DBNullならスルー

                    ' Columns are matched by name, so their order in the table does not matter.
                    ' Names not listed, such as ID, fall to Case Else and are ignored.
                    nm = sqRD.GetName(Cnt)
                    Select Case nm
                        Case "Fugo"
                            BSIGSTAdata(i).Fugo = CStr(sqRD("Fugo"))
                        Case "Gusset_connectiontype"
                            ' Integer columns are converted with CInt and real columns with CDbl,
                            ' matching the DbType each column is given in WriteBSIGSTA.
                            BSIGSTAdata(i).Gusset.connectiontype = CInt(sqRD("Gusset_connectiontype"))
                        Case "Gusset_flangetype"
                            BSIGSTAdata(i).Gusset.flangetype = CInt(sqRD("Gusset_flangetype"))
                        Case "Gusset_strengthplate"
                            BSIGSTAdata(i).Gusset.strengthplate = CInt(sqRD("Gusset_strengthplate"))
                        Case "Gusset_thickness"
                            BSIGSTAdata(i).Gusset.thickness = CDbl(sqRD("Gusset_thickness"))
                        Case "Gusset_Bolt_name"
                            BSIGSTAdata(i).Gusset.Bolt.name = CStr(sqRD("Gusset_Bolt_name"))
                        Case "Gusset_Bolt_strength"
                            BSIGSTAdata(i).Gusset.Bolt.strength = CStr(sqRD("Gusset_Bolt_strength"))
                        Case "Gusset_Bolt_m"
                            BSIGSTAdata(i).Gusset.Bolt.m = CInt(sqRD("Gusset_Bolt_m"))
                        Case "Gusset_Bolt_pC"
                            BSIGSTAdata(i).Gusset.Bolt.pC = CDbl(sqRD("Gusset_Bolt_pC"))
                        Case "Gusset_Bolt_n"
                            BSIGSTAdata(i).Gusset.Bolt.n = CInt(sqRD("Gusset_Bolt_n"))
                        Case "Gusset_Bolt_pL"
                            BSIGSTAdata(i).Gusset.Bolt.pL = CDbl(sqRD("Gusset_Bolt_pL"))
                        Case "Gusset_Bolt_kubiL"
                            BSIGSTAdata(i).Gusset.Bolt.KubiL = CDbl(sqRD("Gusset_Bolt_kubiL"))
                        Case "Gusset_Clearance"
                            BSIGSTAdata(i).Gusset.Clearance = CDbl(sqRD("Gusset_Clearance"))
                        Case "Gusset_flangecut"
                            BSIGSTAdata(i).Gusset.flangecut = CDbl(sqRD("Gusset_flangecut"))
                        Case "Gusset_e1"
                            BSIGSTAdata(i).Gusset.e1 = CDbl(sqRD("Gusset_e1"))
                        Case "Gusset_e2"
                            BSIGSTAdata(i).Gusset.e2 = CDbl(sqRD("Gusset_e2"))
                        Case "Gusset_e3"
                            BSIGSTAdata(i).Gusset.e3 = CDbl(sqRD("Gusset_e3"))
                        Case "Gusset_e4"
                            BSIGSTAdata(i).Gusset.e4 = CDbl(sqRD("Gusset_e4"))
                        Case "Gusset_h1"
                            BSIGSTAdata(i).Gusset.h1 = CDbl(sqRD("Gusset_h1"))
                        Case "Gusset_h2"
                            BSIGSTAdata(i).Gusset.h2 = CDbl(sqRD("Gusset_h2"))
                        Case "Gusset_ey"
                            BSIGSTAdata(i).Gusset.ey = CDbl(sqRD("Gusset_ey"))
                        Case "Gusset_ez"
                            BSIGSTAdata(i).Gusset.ez = CDbl(sqRD("Gusset_ez"))
                        Case "Gusset_R"
                            BSIGSTAdata(i).Gusset.R = CDbl(sqRD("Gusset_R"))
                        Case "Rib_strengthplate"
                            BSIGSTAdata(i).RibSpec.strengthplate = CInt(sqRD("Rib_strengthplate"))
                        Case "Rib_thickness"
                            BSIGSTAdata(i).RibSpec.thickness = CDbl(sqRD("Rib_thickness"))
                        Case "ActiveFlag"
                            BSIGSTAdata(i).ActiveFlag = CInt(sqRD("ActiveFlag"))

                        Case Else

                    End Select

                Next

                i = i + 1

            Loop

            ' If no row was filled even though the count was at least 1, the read is reported as
            ' failed with 10000.
            If i < 2 Then ErrC = 10000

            sqRD.Close()

        Catch ex As SQLiteException
            ' SQLite failures return the library's error code without storing a message.
            ErrC = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Other exceptions, including a row index beyond the sized array, give 10000 and keep
            ' the message.
            ErrC = 10000
        End Try
        ' As in WriteBSIGSTA, a failure only clears _succeeded.
        If ErrC <> 0 Then _succeeded = False

        '自動クローズ
        If AutoAccess Then Call Close()

        ' Returns 0 on success or an empty table, otherwise the error code. On failure the array
        ' may be partly filled.
        ReadBSIGSTA = ErrC

    End Function

#End Region

End Class
End Namespace
