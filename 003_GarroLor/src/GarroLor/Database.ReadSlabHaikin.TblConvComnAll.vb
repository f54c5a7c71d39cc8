' Saves and loads conversion control entries in an SQLite table file, each entry with its own set
' of child records. WriteTblConvComnAll makes sure both tables exist, inserts one TblConvComnCtrl
' row per array element and then hands that element's records to SaveTblConvComn.
' ReadTblConvComnAll reads the control rows back and fills each entry through LoadTblConvComn, and
' ReadSlabHaikinRecords reads one TblID's TblSlabHaikin rows in the same way. Every method runs
' its statements on the shared _command, so a reader must be closed before the next statement runs
' on it. Arrays are 1-based, with element 0 allocated but not filled, and the Integer-returning
' methods report 0 for success, the SQLite error code when an SQLiteException is caught, and 10000
' for other exceptions, which also leave their message in _lastErrorMessage.
Option Strict Off
Option Explicit On
Imports SCLib4
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

#Region "TblConvComn"
    '******************************************************************************************************************************************
    '   関数名       :ReadSlabHaikinRecords
    '   機能説明     :TblSlabHaikinテーブルから該当TableデータをDB読込し、構造体へセット
    '   備考         :
    '*******************************************************************************************************************************************
    Private Function ReadSlabHaikinRecords(ByVal TblID As Integer, ByRef TblConvComnData() As FileFormat.TblSlabHaikinxStructure) As Integer

        ' Reads every TblSlabHaikin row whose TblID matches into a 1-based array. Returns 0 when
        ' no row matches. Returns 10000 when the count is positive but no row is stored, or when a
        ' non-SQLite exception occurs. Otherwise returns the SQLite error code.
        Dim StrSQL As String

        Dim i As Integer
        Dim RecCnt As Integer
        Dim Ret As Integer
        Dim cmdDBReader As SQLiteDataReader

        Dim Where As String

        Ret = 0

        ' Resetting to a single unused element means a caller sees UBound 0 when nothing matches,
        ' rather than data left from an earlier call.
        ReDim TblConvComnData(0)

        Where = " WHERE TblID=" & TblID
        ' The same Where clause is reused for the SELECT below, so the count and the rows read
        ' come from one filter; TblID is an Integer, so the concatenated text is always a plain
        ' number.
        RecCnt = Me.GetRecordNumber("TblSlabHaikin", Where)

        If RecCnt < 1 Then
            Return (0)
        End If

        ' Rows go into 1..RecCnt and slot 0 stays unfilled; for example, a count of 3 gives
        ' indices 0 to 3 and fills 1, 2 and 3.
        ReDim TblConvComnData(RecCnt)

        ' Each slot gets a fresh instance so that a column skipped as NULL keeps the value the new
        ' instance starts with.
        For i = 1 To RecCnt
            TblConvComnData(i) = New FileFormat.TblSlabHaikinxStructure
        Next

        StrSQL = "Select * FROM TblSlabHaikin" & Where

        Try
            _command.CommandText = StrSQL
            cmdDBReader = _command.ExecuteReader()

            ' RecCnt is reused here as the write position, starting at 1; after n rows have been
            ' stored it equals n + 1.
            RecCnt = 1
            Do
                cmdDBReader.Read()
                If cmdDBReader.HasRows = False Then
                    Exit Do
                End If

                '########################################################
                'データセット（Null対応）
                '########################################################
                '１行あたりのカラム数分ループ（※用意されたカラムは全てループ）
                For i = 0 To cmdDBReader.FieldCount - 1

                    ' NULL columns are skipped, and columns whose names are not listed in the
                    ' Select Case are ignored, so extra table columns do no harm.
                    If cmdDBReader.IsDBNull(i) = False Then
                        ' Matching is by column name rather than by position, so the order of the
                        ' columns in the table does not matter.
                        Select Case cmdDBReader.GetName(i)

                            Case "Fugo"
                                TblConvComnData(RecCnt).Fugo = CStr(cmdDBReader("Fugo"))

                            Case "SYU"
                                TblConvComnData(RecCnt).SYU = CStr(cmdDBReader("SYU"))

                            Case "ATU"
                                ' CDbl and CInt throw when a stored value cannot be converted;
                                ' that lands in the generic Catch, which records the message and
                                ' returns 10000.
                                TblConvComnData(RecCnt).ATU = CDbl(cmdDBReader("ATU"))

                            Case "JYU"
                                TblConvComnData(RecCnt).JYU = CDbl(cmdDBReader("JYU"))

                            Case "HTyp"
                                TblConvComnData(RecCnt).HTyp = CStr(cmdDBReader("HTyp"))

                            Case "HOKO"
                                TblConvComnData(RecCnt).HOKO = CStr(cmdDBReader("HOKO"))

                            Case "MEUTEK_KEI1"
                                ' Each column group such as MEUTEK_ fills the nested member of the
                                ' same prefix: KEI1 and KEI2 as strings, PIT as a Double.
                                TblConvComnData(RecCnt).MEUTEK.KEI1 = CStr(cmdDBReader("MEUTEK_KEI1"))

                            Case "MEUTEK_KEI2"
                                TblConvComnData(RecCnt).MEUTEK.KEI2 = CStr(cmdDBReader("MEUTEK_KEI2"))

                            Case "MEUTEK_PIT"
                                TblConvComnData(RecCnt).MEUTEK.PIT = CDbl(cmdDBReader("MEUTEK_PIT"))

                            Case "MEDTEK_KEI1"
                                TblConvComnData(RecCnt).MEDTEK.KEI1 = CStr(cmdDBReader("MEDTEK_KEI1"))

                            Case "MEDTEK_KEI2"
                                TblConvComnData(RecCnt).MEDTEK.KEI2 = CStr(cmdDBReader("MEDTEK_KEI2"))

                            Case "MEDTEK_PIT"
                                TblConvComnData(RecCnt).MEDTEK.PIT = CDbl(cmdDBReader("MEDTEK_PIT"))

                            Case "MCUTEK_KEI1"
                                TblConvComnData(RecCnt).MCUTEK.KEI1 = CStr(cmdDBReader("MCUTEK_KEI1"))

                            Case "MCUTEK_KEI2"
                                TblConvComnData(RecCnt).MCUTEK.KEI2 = CStr(cmdDBReader("MCUTEK_KEI2"))

                            Case "MCUTEK_PIT"
                                TblConvComnData(RecCnt).MCUTEK.PIT = CDbl(cmdDBReader("MCUTEK_PIT"))

                            Case "MCDTEK_KEI1"
                                TblConvComnData(RecCnt).MCDTEK.KEI1 = CStr(cmdDBReader("MCDTEK_KEI1"))

                            Case "MCDTEK_KEI2"
                                TblConvComnData(RecCnt).MCDTEK.KEI2 = CStr(cmdDBReader("MCDTEK_KEI2"))

                            Case "MCDTEK_PIT"
                                TblConvComnData(RecCnt).MCDTEK.PIT = CDbl(cmdDBReader("MCDTEK_PIT"))

                            Case "MAXUTEK_KEI1"
                                TblConvComnData(RecCnt).MAXUTEK.KEI1 = CStr(cmdDBReader("MAXUTEK_KEI1"))

                            Case "MAXUTEK_KEI2"
                                TblConvComnData(RecCnt).MAXUTEK.KEI2 = CStr(cmdDBReader("MAXUTEK_KEI2"))

                            Case "MAXUTEK_PIT"
                                TblConvComnData(RecCnt).MAXUTEK.PIT = CDbl(cmdDBReader("MAXUTEK_PIT"))

                            Case "MAXDTEK_KEI1"
                                TblConvComnData(RecCnt).MAXDTEK.KEI1 = CStr(cmdDBReader("MAXDTEK_KEI1"))

                            Case "MAXDTEK_KEI2"
                                TblConvComnData(RecCnt).MAXDTEK.KEI2 = CStr(cmdDBReader("MAXDTEK_KEI2"))

                            Case "MAXDTEK_PIT"
                                TblConvComnData(RecCnt).MAXDTEK.PIT = CDbl(cmdDBReader("MAXDTEK_PIT"))

                            Case "SEUTEK_KEI1"
                                TblConvComnData(RecCnt).SEUTEK.KEI1 = CStr(cmdDBReader("SEUTEK_KEI1"))

                            Case "SEUTEK_KEI2"
                                TblConvComnData(RecCnt).SEUTEK.KEI2 = CStr(cmdDBReader("SEUTEK_KEI2"))

                            Case "SEUTEK_PIT"
                                TblConvComnData(RecCnt).SEUTEK.PIT = CDbl(cmdDBReader("SEUTEK_PIT"))

                            Case "SEDTEK_KEI1"
                                TblConvComnData(RecCnt).SEDTEK.KEI1 = CStr(cmdDBReader("SEDTEK_KEI1"))

                            Case "SEDTEK_KEI2"
                                TblConvComnData(RecCnt).SEDTEK.KEI2 = CStr(cmdDBReader("SEDTEK_KEI2"))

                            Case "SEDTEK_PIT"
                                TblConvComnData(RecCnt).SEDTEK.PIT = CDbl(cmdDBReader("SEDTEK_PIT"))

                            Case "SCUTEK_KEI1"
                                TblConvComnData(RecCnt).SCUTEK.KEI1 = CStr(cmdDBReader("SCUTEK_KEI1"))

                            Case "SCUTEK_KEI2"
                                TblConvComnData(RecCnt).SCUTEK.KEI2 = CStr(cmdDBReader("SCUTEK_KEI2"))

                            Case "SCUTEK_PIT"
                                TblConvComnData(RecCnt).SCUTEK.PIT = CDbl(cmdDBReader("SCUTEK_PIT"))

                            Case "SCDTEK_KEI1"
                                TblConvComnData(RecCnt).SCDTEK.KEI1 = CStr(cmdDBReader("SCDTEK_KEI1"))

                            Case "SCDTEK_KEI2"
                                TblConvComnData(RecCnt).SCDTEK.KEI2 = CStr(cmdDBReader("SCDTEK_KEI2"))

                            Case "SCDTEK_PIT"
                                TblConvComnData(RecCnt).SCDTEK.PIT = CDbl(cmdDBReader("SCDTEK_PIT"))

                            Case "SAYUTEK_KEI1"
                                TblConvComnData(RecCnt).SAYUTEK.KEI1 = CStr(cmdDBReader("SAYUTEK_KEI1"))

                            Case "SAYUTEK_KEI2"
                                TblConvComnData(RecCnt).SAYUTEK.KEI2 = CStr(cmdDBReader("SAYUTEK_KEI2"))

                            Case "SAYUTEK_PIT"
                                TblConvComnData(RecCnt).SAYUTEK.PIT = CDbl(cmdDBReader("SAYUTEK_PIT"))

                            Case "SAYDTEK_KEI1"
                                TblConvComnData(RecCnt).SAYDTEK.KEI1 = CStr(cmdDBReader("SAYDTEK_KEI1"))

                            Case "SAYDTEK_KEI2"
                                TblConvComnData(RecCnt).SAYDTEK.KEI2 = CStr(cmdDBReader("SAYDTEK_KEI2"))

                            Case "SAYDTEK_PIT"
                                TblConvComnData(RecCnt).SAYDTEK.PIT = CDbl(cmdDBReader("SAYDTEK_PIT"))

                            Case "HN1ATU"
                                TblConvComnData(RecCnt).HN1ATU = CDbl(cmdDBReader("HN1ATU"))

                            Case "HN1LNG"
                                TblConvComnData(RecCnt).HN1LNG = CDbl(cmdDBReader("HN1LNG"))

                            Case "HN2ATU"
                                TblConvComnData(RecCnt).HN2ATU = CDbl(cmdDBReader("HN2ATU"))

                            Case "HN2LNG"
                                TblConvComnData(RecCnt).HN2LNG = CDbl(cmdDBReader("HN2LNG"))

                            Case "ActiveFlag"
                                TblConvComnData(RecCnt).ActiveFlag = CInt(cmdDBReader("ActiveFlag"))

                        End Select
                    End If
                Next

                RecCnt = RecCnt + 1

            Loop

            ' RecCnt still at 1 means no row was stored even though GetRecordNumber counted at
            ' least one, and this is reported as 10000.
            If RecCnt < 2 Then

                Ret = 10000

            End If

            ' Closing the reader frees _command for the next statement run on it.
            cmdDBReader.Close()

        Catch ex As SQLiteException

            ' An SQLite failure returns the provider's error code instead of 10000 and leaves
            ' _lastErrorMessage as it was.
            Ret = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Ret = 10000

        End Try

        Return (Ret)

    End Function

    '**********************************************************************************
    '   関数名       :WriteTblConvComnAll
    '   機能説明     : 全てのテーブルへのデータ書込
    '   備考         :
    '***********************************************************************************
    Public Function WriteTblConvComnAll(ByVal TblConvComnCtrlData() As FileFormat.TblConvComnCtrlxStructure) As Integer

        ' Writes one TblConvComnCtrl row for each array element from index 1 upward, followed by
        ' that element's TblConvComn records through SaveTblConvComn. Returns 0 on success. On
        ' failure it returns an SQLite error code, 10000, or the value SaveTblConvComn returned.
        Dim StrSQL As String
        Dim Ret As Integer
        Dim i As Integer

        Ret = 0

        ' A name that is empty or lacks ".sirSys" is replaced by BasicTool.TableFile, so the write
        ' goes to that file unless such a name has been set.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        ' With AutoAccess the method opens and closes the connection itself; otherwise the caller
        ' must already have opened it, and each return below repeats this check before closing.
        If AutoAccess Then
            Open()
        End If

        'テーブルの作成
        Call CreateTblConvComnCtrlTable()
        ' Both tables are created before the empty-input check, so even a call with nothing to
        ' write leaves the tables in place.
        Call CreateTblConvComnTable()

        ' A Nothing array, or one whose only element is index 0, counts as nothing to write and
        ' returns 0.
        If TblConvComnCtrlData Is Nothing OrElse UBound(TblConvComnCtrlData) < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return (Ret)
        End If

        ' Values are passed as parameters, so a TableName containing quotes needs no escaping.
        StrSQL = "INSERT INTO TblConvComnCtrl("
        StrSQL = StrSQL & "TblID,"
        StrSQL = StrSQL & "TableName,"
        StrSQL = StrSQL & "UseFlag)"
        StrSQL = StrSQL & " VALUES (  "
        StrSQL = StrSQL & "@TblID,"
        StrSQL = StrSQL & "@TableName,"
        StrSQL = StrSQL & "@UseFlag)"

        Try

            For i = 1 To UBound(TblConvComnCtrlData)

                ' Clearing first is needed because _command is reused; otherwise parameters from
                ' the previous row would still be attached to the command.
                _command.Parameters.Clear()
                ' The stored TblID is the array index, not the element's own TblID field; for
                ' example, element 3 is saved as TblID 3, and its TblConvComn rows are saved under
                ' 3 as well.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = TblConvComnCtrlData(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = TblConvComnCtrlData(i).UseFlag

                _command.CommandText = StrSQL
                Ret = _command.ExecuteNonQuery()

                ' A positive affected-row count is turned into 0 so that it is not mistaken for an
                ' error code.
                If Ret > 0 Then
                    Ret = 0
                End If

                Ret = Me.SaveTblConvComn(i, TblConvComnCtrlData(i).TblConvComn)

            Next


        Catch ex As SQLiteException

            ' An insert whose TblID already exists breaks the primary key, raises an
            ' SQLiteException here and ends the loop, so entries after that index are not written.
            Ret = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Ret = 10000

        End Try

        ' Only a nonzero result touches _succeeded, setting it to False; nothing here sets it back
        ' to True.
        If Ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then
            Close()
        End If

        Return (Ret)

    End Function

    '******************************************************************************************************************************************
    '   関数名       :ReadTblConvComnAll
    '   機能説明     :全てのテーブルからデータをDB読込、構造体へセット
    '   備考         :
    '*******************************************************************************************************************************************
    Public Function ReadTblConvComnAll(ByRef TblConvComnCtrlData() As FileFormat.TblConvComnCtrlxStructure) As Integer
        ' Reads all TblConvComnCtrl rows into a 1-based array, then loads each row's TblConvComn
        ' records. On an empty table or any nonzero result, the caller receives the defaults from
        ' DefaultDataSet.BuildConvComnTables instead. The declared bound of 57 has no effect once
        ' that default array is assigned.
        Dim TblConvComnCtrlDataBack(57) As FileFormat.TblConvComnCtrlxStructure

        Dim StrSQL As String

        Dim i As Integer
        Dim RecCnt As Integer
        Dim Ret As Integer
        Dim cmdDBReader As SQLiteDataReader

        ' The ByRef output is reset at once so it never keeps the caller's previous contents.
        ReDim TblConvComnCtrlData(0)

        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess Then
            Open()
        End If

        'DEFデータセット
        TblConvComnCtrlDataBack = DefaultDataSet.BuildConvComnTables()

        ' Defaults are built before the count so that both the empty-table path and the failure
        ' path can hand them out.
        RecCnt = Me.GetRecordNumber("TblConvComnCtrl", "")

        ' An empty control table is not an error: the defaults are returned with 0, so a new file
        ' reads back as the built-in set.
        If RecCnt < 1 Then
            If AutoAccess Then
                Close()
            End If
            ReDim TblConvComnCtrlData(1)
            ' The assignment replaces the array just allocated, so the caller receives the default
            ' array itself.
            TblConvComnCtrlData = TblConvComnCtrlDataBack
            Return (0)

        End If

        ' Same layout as the other reader: control rows fill 1..RecCnt and index 0 stays unused.
        ReDim TblConvComnCtrlData(RecCnt)

        For i = 1 To RecCnt
            TblConvComnCtrlData(i) = New FileFormat.TblConvComnCtrlxStructure
        Next

        StrSQL = "Select * FROM TblConvComnCtrl"

        Try
            _command.CommandText = StrSQL
            cmdDBReader = _command.ExecuteReader()

            RecCnt = 1
            Do
                cmdDBReader.Read()
                If cmdDBReader.HasRows = False Then
                    Exit Do
                End If

                '########################################################
                'データセット（Null対応）
                '########################################################
                '１行あたりのカラム数分ループ（※用意されたカラムは全てループ）
                For i = 0 To cmdDBReader.FieldCount - 1

                    If cmdDBReader.IsDBNull(i) = False Then
                        Select Case cmdDBReader.GetName(i)

                            Case "TblID"
                                TblConvComnCtrlData(RecCnt).TblID = CInt(cmdDBReader("TblID"))

                            Case "TableName"
                                TblConvComnCtrlData(RecCnt).TableName = CStr(cmdDBReader("TableName"))

                            Case "UseFlag"
                                TblConvComnCtrlData(RecCnt).UseFlag = CStr(cmdDBReader("UseFlag"))

                        End Select
                    End If
                Next

                RecCnt = RecCnt + 1

            Loop

            ' LoadTblConvComn reuses _command, so this reader is closed before the TblConvComn
            ' reads start.
            cmdDBReader.Close()

            ' With 3 control rows RecCnt ends at 4 and the loop below loads indices 1 to 3; a
            ' RecCnt of 1 means the count was positive but no row came back, which is reported as
            ' 10000.
            If RecCnt < 2 Then

                Ret = 10000

            Else

                Ret = 0
                ' RecCnt - 1 is the number of control rows read. Each row's TblConvComn records are
                ' looked up by its stored TblID, which matches the index used when writing.
                For i = 1 To RecCnt - 1

                    Ret = Me.LoadTblConvComn(TblConvComnCtrlData(i).TblID, TblConvComnCtrlData(i).TblConvComn)

                Next i
            End If

        Catch ex As SQLiteException

            Ret = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Ret = 10000

        End Try

        If Ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then
            Close()
        End If

        ' Any failure, including one from LoadTblConvComn, drops the partly filled array and
        ' returns the defaults, while Ret still carries the error so the caller can tell this
        ' apart from a real empty table.
        If Ret <> 0 Then
            ReDim TblConvComnCtrlData(1)
            TblConvComnCtrlData = TblConvComnCtrlDataBack
        End If

        Return (Ret)

    End Function


#End Region

    '****************************************************************************************************
    '機能：TblConvComnCtrlテーブルを作成するSQLを実行する
    '
    '返り値：True  ･･･ 正常終了
    '        False ･･･ 異常終了
    '
    '****************************************************************************************************
    Private Function CreateTblConvComnCtrlTable() As Boolean

        ' Creates TblConvComnCtrl when it does not exist, with TblID as primary key so each
        ' control entry has one row; returns False only when running the statement throws, and
        ' WriteTblConvComnAll calls it without checking that result.
        Dim StrSQL As String
        Dim Ret As Boolean
        Dim RecCnt As Integer

        Ret = True

        StrSQL = "CREATE TABLE  If Not EXISTS TblConvComnCtrl( "
        StrSQL = StrSQL & "TblID Integer(4) Primary Key,"
        StrSQL = StrSQL & "TableName TEXT(50) ,"
        StrSQL = StrSQL & "UseFlag TEXT(1) )"


        Try

            _command.CommandText = StrSQL
            RecCnt = _command.ExecuteNonQuery()
            ' A negative result from ExecuteNonQuery leads to ClearTable on TblConvComnCtrl; any
            ' other result leaves existing rows untouched.
            If (RecCnt < 0) Then
                Call ClearTable("TblConvComnCtrl")
            End If

        Catch ex As Exception
            ' The exception is swallowed here and its message is not stored in _lastErrorMessage.
            Ret = False
        End Try

        Return Ret
    End Function

End Class
End Namespace
