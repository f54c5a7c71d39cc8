' Stores and loads BldH control rows and their data rows in SQLite, using two parallel table
' pairs: TblBldHCtrl with TblBldH, and BldHCtrl with BldH. Each writer creates the control and
' data tables when absent. It then inserts one control row per array slot from 1 upward, with
' TblID set to the slot index, and passes that slot's data rows to an insert helper keyed by the
' same TblID. Each reader sizes a 1-based array from GetRecordNumber and fills it from the control
' table. It then loads data rows by TblID, either for every control row or only for the first
' whose UseFlag is "1". All methods share _command, open and close only when AutoAccess is True,
' and report failure through the returned code, _lastErrorMessage and _succeeded.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports FileFormat
Namespace GarroLor
Partial Public Class Database

    '接続コマンド

    'データベースを閉じる前に
    'エラーが発生したかを記憶する

    Private Function ReadTblRolH2(TblID As Integer, ByRef ArrRolHAll() As RolHxStructure) As Integer
        ' Fills ArrRolHAll with the TblRolH rows whose TblID matches, one per slot starting at 1,
        ' leaving slot 0 unused. It never calls Open or Close, so the connection behind _command
        ' must already be open. It returns 0 on success or when no row matches, 10000 when no row
        ' is stored or a non-SQLite exception occurs, and the SQLiteException ErrorCode otherwise.
        Dim ret As Integer
        Dim TableDataExit As Integer

        Dim sql As String
        ReadTblRolH2 = 0

        ' Reset to a single slot first, so an early return on zero rows hands back an array
        ' without the caller's old entries.
        ReDim ArrRolHAll(0)

        ' TblID is an Integer, so concatenation puts a plain number into the clause, for example "
        ' WHERE TblID= 7".
        Dim Where As String = " WHERE TblID= " & TblID


        'データー数を求めておく
        Dim RecordNumber As Integer = GetRecordNumber("TblRolH", Where)
        'データが一つも無い場合
        If RecordNumber < 1 Then
            Return 0
        End If

        TableDataExit = RecordNumber
        ' The array is sized one past the count because slot 0 is skipped: a count of 3 gives
        ' ReDim(3), indices 0 to 3, and slots 1 to 3 each get a new RolHxStructure.
        ReDim ArrRolHAll(TableDataExit)
        Dim i As Integer
        For i = 1 To TableDataExit
            ArrRolHAll(i) = New RolHxStructure
        Next

        '読み込み用SQL文作成
        sql = "Select * FROM TblRolH" & Where

        Dim ms As SQLiteDataReader
        Try
            ' The shared _command is reused, so its CommandText is simply replaced with this
            ' query.
            _command.CommandText = sql
            ms = _command.ExecuteReader()

            ' RecordNumber switches from holding the row count to holding the 1-based slot being
            ' filled.
            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする

            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If

                Dim j As Integer

                ' Columns are matched by name rather than position, so the column order of Select
                ' * does not matter and any column other than the seven listed is ignored.
                For j = 0 To ms.FieldCount - 1

                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Dim str As String = ms.GetName(j)

                    Select Case str
                        Case "KEI"
                            ' ms.Item returns Object, and Option Strict Off lets it convert
                            ' implicitly to the field's type; a value that cannot convert throws
                            ' and is caught below as 10000.
                            ArrRolHAll(RecordNumber).KEI = ms.Item("KEI")
                        Case "HH"
                            ArrRolHAll(RecordNumber).HH = ms.Item("HH")
                        Case "BB"
                            ArrRolHAll(RecordNumber).BB = ms.Item("BB")
                        Case "TW"
                            ArrRolHAll(RecordNumber).TW = ms.Item("TW")
                        Case "TF"
                            ArrRolHAll(RecordNumber).TF = ms.Item("TF")
                        Case "RR"
                            ArrRolHAll(RecordNumber).RR = ms.Item("RR")
                        Case "MM"
                            ArrRolHAll(RecordNumber).MM = ms.Item("MM")

                    End Select
                Next

                RecordNumber += 1
            Loop

            ' After n stored rows RecordNumber is n+1, so a value below 2 means no row was stored
            ' even though the count was at least 1, and this returns 10000.
            If RecordNumber < 2 Then
                ret = 10000
            End If

            ms.Close()

        Catch oExcept As SQLiteException
            ' SQLite errors return the provider's ErrorCode and leave _lastErrorMessage unchanged;
            ' any other exception records its message and returns 10000.
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000
        End Try

        ReadTblRolH2 = ret

    End Function
    Private Function ReadRolH2(TblID As Integer, ByRef ArrRolHAll() As RolHxStructure) As Integer
        ' Same steps and return codes as ReadTblRolH2, but against the RolH table. It also uses
        ' the already open connection without opening or closing it.
        Dim ret As Integer
        Dim TableDataExit As Integer

        Dim sql As String
        ReadRolH2 = 0

        ReDim ArrRolHAll(0)

        Dim Where As String = " WHERE TblID=" & TblID


        'データー数を求めておく
        Dim RecordNumber As Integer = GetRecordNumber("RolH", Where)
        'データが一つも無い場合
        If RecordNumber < 1 Then
            Return 0
        End If

        TableDataExit = RecordNumber
        ReDim ArrRolHAll(TableDataExit)
        Dim i As Integer
        For i = 1 To TableDataExit
            ArrRolHAll(i) = New RolHxStructure
        Next

        '読み込み用SQL文作成
        sql = "Select * FROM RolH" & Where

        Dim ms As SQLiteDataReader
        Try
            _command.CommandText = sql
            ms = _command.ExecuteReader()

            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする

            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If

                Dim j As Integer

                For j = 0 To ms.FieldCount - 1

                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Dim str As String = ms.GetName(j)

                    Select Case str
                        Case "KEI"
                            ArrRolHAll(RecordNumber).KEI = ms.Item("KEI")
                        Case "HH"
                            ArrRolHAll(RecordNumber).HH = ms.Item("HH")
                        Case "BB"
                            ArrRolHAll(RecordNumber).BB = ms.Item("BB")
                        Case "TW"
                            ArrRolHAll(RecordNumber).TW = ms.Item("TW")
                        Case "TF"
                            ArrRolHAll(RecordNumber).TF = ms.Item("TF")
                        Case "RR"
                            ArrRolHAll(RecordNumber).RR = ms.Item("RR")
                        Case "MM"
                            ArrRolHAll(RecordNumber).MM = ms.Item("MM")

                    End Select
                Next

                RecordNumber += 1
            Loop

            If RecordNumber < 2 Then
                ret = 10000
            End If

            ms.Close()

        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000
        End Try

        ReadRolH2 = ret

    End Function

    '梁データの書込み 20070315
    Public Function WriteTblBldHAll(TblBldHCtrlData() As BldHCtrlxStructure) As Integer

        ' Writes control slots 1 to UBound into TblBldHCtrl and passes each slot's TblBldH rows to
        ' InsertTblBldHRows under the same TblID, so the slot index links control and data rows.
        ' Existing rows are not deleted first and TblID is the primary key, so the table must not
        ' already hold these IDs or the insert raises SQLiteException.
        Dim ret As Integer = 0
        Dim sql As String
        Dim i As Integer

        ' When DBname is empty or lacks ".sirSys", it is replaced with TableFile before Open is
        ' called.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = TableFile
        End If

        ' Open and the matching Close run only when AutoAccess is True; otherwise the caller must
        ' already have opened the connection used by _command.
        If AutoAccess = True Then Open()

        'テーブルを作成する
        CreateTblBldHCtrlTable()
        ' Both tables are created before the empty-array check, so even an empty write leaves them
        ' in place; the Boolean results are discarded.
        CreateTblBldHTable()

        'UBoundで 添え字の大きさを調べる
        '配列の要素数が０の場合、添え字の大きさは -1 となる
        If IsNothing(TblBldHCtrlData) = True OrElse UBound(TblBldHCtrlData) < 1 Then
            ' Nothing, or an array whose UBound is below 1, holds no slot past the unused 0, so
            ' nothing is inserted and 0 is returned.
            If AutoAccess = True Then Close()
            Return ret
        End If

        ' Values are bound as parameters rather than spliced into the text, so TableName and
        ' UseFlag need no quoting.
        sql = "INSERT INTO TblBldHCtrl("
        sql = sql & "TblID,"
        sql = sql & "TableName,"
        sql = sql & "UseFlag)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@TableName,"
        sql = sql & "@UseFlag)"

        Try
            For i = 1 To UBound(TblBldHCtrlData)
                With _command
                    ' Parameters are cleared on each pass because the same _command is reused for
                    ' every slot, and names added on an earlier pass would otherwise remain.
                    .Parameters.Clear()

                    ' TblID comes from the array position, not from TblBldHCtrlData(i).TblID, and
                    ' is bound as Int16, so slot indexes must stay within that type's range. For
                    ' UBound 2, slots 1 and 2 are written with TblID 1 and 2.
                    .Parameters.Add("@TblID", DbType.Int16).Value = i
                    .Parameters.Add("@TableName", DbType.String).Value = TblBldHCtrlData(i).TableName
                    .Parameters.Add("@UseFlag", DbType.String).Value = TblBldHCtrlData(i).UseFlag

                    '実行するSQL文をセットする
                    .CommandText = sql
                    'SQLの実行
                    ret = .ExecuteNonQuery()
                    ' ExecuteNonQuery returns the number of rows affected, so any positive count
                    ' is turned into 0, the success code, before InsertTblBldHRows assigns ret
                    ' again.
                    If ret > 0 Then ret = 0
                End With

                'TblBldH書き込み
                ret = InsertTblBldHRows(i, TblBldHCtrlData(i).TblBldH)

            Next
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            ' A nonzero code clears _succeeded; nothing in these methods sets it back to True.
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        Return ret

    End Function

    '梁データの読込み 20070315
    Public Function ReadTblBldHAll(ByRef TblBldHCtrlData() As BldHCtrlxStructure) As Integer

        ' Loads every TblBldHCtrl row into a 1-based array, then fills each entry's TblBldH
        ' through LoadTblBldHRows with that row's TblID. DBname is redirected to TableFile under
        ' the same rule as in WriteTblBldHAll.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = TableFile
        End If

        If AutoAccess = True Then Open()

        ' Reset before counting, so an empty control table returns an array holding only slot 0.
        ReDim TblBldHCtrlData(0)

        Dim sql As String

        Dim ms As SQLiteDataReader

        Dim i, j, ret, RecordNumber As Integer

        'データー数を求めておく
        Dim TableDataExit As Integer
        RecordNumber = GetRecordNumber("TblBldHCtrl", "")
        'データが一つも無い場合
        If RecordNumber < 1 Then
            ' Every early return also closes, keeping Close paired with the Open above.
            If AutoAccess = True Then Close()
            Return 0
        End If

        TableDataExit = RecordNumber
        ' A count of 2 gives ReDim(2), indices 0 to 2, with slots 1 and 2 holding new
        ' BldHCtrlxStructure entries.
        ReDim TblBldHCtrlData(TableDataExit)
        For i = 1 To TableDataExit
            TblBldHCtrlData(i) = New BldHCtrlxStructure
        Next

        ' There is no ORDER BY, so slot order follows whatever order SQLite returns; each slot's
        ' TblID is read from its row rather than taken from the slot index.
        sql = "Select * FROM TblBldHCtrl"
        Try

            _command.CommandText = sql
            ms = _command.ExecuteReader()

            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする
            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If
                For j = 0 To ms.FieldCount - 1
                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Select Case ms.GetName(j)
                        Case "TblID"
                            TblBldHCtrlData(RecordNumber).TblID = ms.Item("TblID")
                        Case "TableName"
                            TblBldHCtrlData(RecordNumber).TableName = ms.Item("TableName")
                        Case "UseFlag"
                            TblBldHCtrlData(RecordNumber).UseFlag = ms.Item("UseFlag")
                    End Select
                Next
                RecordNumber += 1
            Loop

            ms.Close()

            If RecordNumber < 2 Then
                ret = 10000
            Else
                ret = 0
                ' With three control rows RecordNumber ends at 4, so this visits slots 1 to 3, and
                ' ret keeps only the result of the last load.
                For i = 1 To RecordNumber - 1
                    ret = LoadTblBldHRows(TblBldHCtrlData(i).TblID, TblBldHCtrlData(i).TblBldH)
                Next
            End If
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000

        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        Return ret

    End Function

    '梁データの読込み 20070322
    Public Function ReadTblBldH(ByRef TblBldHData() As BldHxStructure) As Integer

        ' Returns only the data rows of the active table. It reads TblBldHCtrl into a local array
        ' and loads TblBldH rows for the first control row whose UseFlag is the string "1".
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = TableFile
        End If

        If AutoAccess = True Then Open()

        ReDim TblBldHData(0)

        Dim sql As String
        Dim ms As SQLiteDataReader
        Dim i, j, ret, RecordNumber As Integer

        'データー数を求めておく
        RecordNumber = GetRecordNumber("TblBldHCtrl", "")
        'データが一つも無い場合
        If RecordNumber < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If

        ' This control array is local and is dropped on return; only TblBldHData reaches the
        ' caller.
        Dim TblBldHCtrlData(RecordNumber) As BldHCtrlxStructure
        For i = 1 To RecordNumber
            TblBldHCtrlData(i) = New BldHCtrlxStructure
        Next

        sql = "Select * FROM TblBldHCtrl"
        Try

            _command.CommandText = sql
            ms = _command.ExecuteReader()

            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする
            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If
                For j = 0 To ms.FieldCount - 1
                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Select Case ms.GetName(j)
                        Case "TblID"
                            TblBldHCtrlData(RecordNumber).TblID = ms.Item("TblID")
                        Case "TableName"
                            TblBldHCtrlData(RecordNumber).TableName = ms.Item("TableName")
                        Case "UseFlag"
                            TblBldHCtrlData(RecordNumber).UseFlag = ms.Item("UseFlag")
                    End Select
                Next
                RecordNumber += 1
            Loop

            ms.Close()

            If RecordNumber < 2 Then
                ret = 10000
            Else
                ret = 0
                For i = 1 To RecordNumber - 1
                    ' Only the first match is loaded. If no row has UseFlag "1", nothing is
                    ' loaded, ret stays 0 and TblBldHData stays the single-slot array from the
                    ' ReDim above.
                    If TblBldHCtrlData(i).UseFlag = "1" Then
                        ret = LoadTblBldHRows(TblBldHCtrlData(i).TblID, TblBldHData)
                        Exit For
                    End If
                Next
            End If
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000

        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        Return ret

    End Function


    '梁データの書込み
    Public Function WriteBldHAll(BldHCtrlData() As BldHCtrlxStructure) As Integer

        ' Same write sequence as WriteTblBldHAll, but into BldHCtrl and BldH through
        ' InsertBldHRows, and DBname is never redirected to TableFile.
        Dim ret As Integer = 0

        Dim sql As String
        Dim i As Integer

        If AutoAccess = True Then Open()

        'テーブルを作成する
        CreateBldHCtrlTable()
        CreateBldHTable()

        'UBoundで 添え字の大きさを調べる
        '配列の要素数が０の場合、添え字の大きさは -1 となる
        If IsNothing(BldHCtrlData) = True OrElse UBound(BldHCtrlData) < 1 Then
            If AutoAccess = True Then Close()
            Return ret
        End If

        sql = "INSERT INTO BldHCtrl("
        sql = sql & "TblID,"
        sql = sql & "TableName,"
        sql = sql & "UseFlag)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@TableName,"
        sql = sql & "@UseFlag)"

        Try
            For i = 1 To UBound(BldHCtrlData)

                With _command
                    .Parameters.Clear()
                    ' TblID is again the slot index bound as Int16, so the data rows written by
                    ' InsertBldHRows(i, ...) share that ID.
                    .Parameters.Add("@TblID", DbType.Int16).Value = i
                    .Parameters.Add("@TableName", DbType.String).Value = BldHCtrlData(i).TableName
                    .Parameters.Add("@UseFlag", DbType.String).Value = BldHCtrlData(i).UseFlag
                    '実行するSQL文をセットする
                    .CommandText = sql
                    'SQLの実行
                    ret = .ExecuteNonQuery()
                    If ret > 0 Then ret = 0
                End With

                'BldH書き込み
                ret = InsertBldHRows(i, BldHCtrlData(i).TblBldH)

            Next
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        If ret = 0 Then
            ' Runs only after Close and only when ret is 0, so a failed write skips both
            ' UpdateJobInfo and WriteArrays(True).
            UpdateJobInfo()

            WriteArrays(True)
        End If

        Return ret

    End Function
    ''' <summary>
    ''' Loads every BldHCtrl row into a 1-based array, then fills each entry's TblBldH from BldH
    ''' through LoadBldHRows. It uses the current DBname, and its return codes match ReadTblBldHAll.
    ''' </summary>
    Public Function ReadBldHAll(ByRef BldHCtrlData() As BldHCtrlxStructure) As Integer

        If AutoAccess = True Then Open()

        ReDim BldHCtrlData(0)

        Dim sql As String

        Dim ms As SQLiteDataReader

        Dim i, j, ret, RecordNumber As Integer

        'データー数を求めておく
        Dim TableDataExit As Integer
        RecordNumber = GetRecordNumber("BldHCtrl", "")
        'データが一つも無い場合
        If RecordNumber < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If

        TableDataExit = RecordNumber
        ReDim BldHCtrlData(TableDataExit)
        For i = 1 To TableDataExit
            BldHCtrlData(i) = New BldHCtrlxStructure
        Next

        sql = "Select * FROM BldHCtrl"
        Try

            _command.CommandText = sql
            ms = _command.ExecuteReader()

            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする
            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If
                For j = 0 To ms.FieldCount - 1
                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Select Case ms.GetName(j)
                        Case "TblID"
                            BldHCtrlData(RecordNumber).TblID = ms.Item("TblID")
                        Case "TableName"
                            BldHCtrlData(RecordNumber).TableName = ms.Item("TableName")
                        Case "UseFlag"
                            BldHCtrlData(RecordNumber).UseFlag = ms.Item("UseFlag")
                    End Select
                Next
                RecordNumber += 1
            Loop

            ms.Close()

            If RecordNumber < 2 Then
                ret = 10000
            Else
                ret = 0
                For i = 1 To RecordNumber - 1
                    ' Each control slot's TblBldH is loaded with its own TblID; ret reflects only
                    ' the final slot's load.
                    ret = LoadBldHRows(BldHCtrlData(i).TblID, BldHCtrlData(i).TblBldH)
                Next
            End If
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000

        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        Return ret

    End Function

    '梁データの読込み
    Public Function ReadBldH(ByRef BldHData() As BldHxStructure) As Integer

        ' Returns the BldH rows of the first BldHCtrl entry whose UseFlag is "1". The control rows
        ' are held in a local array that is discarded on return.
        If AutoAccess = True Then Open()

        Dim sql As String

        Dim ms As SQLiteDataReader

        Dim i, j, ret, RecordNumber As Integer

        Dim BldHCtrlData(0) As BldHCtrlxStructure
        ' Reset before counting, so the caller gets a single-slot array when the control table is
        ' empty or no entry is active.
        ReDim BldHData(0)

        'データー数を求めておく
        RecordNumber = GetRecordNumber("BldHCtrl", "")
        'データが一つも無い場合
        If RecordNumber < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If

        ReDim BldHCtrlData(RecordNumber)
        For i = 1 To RecordNumber
            BldHCtrlData(i) = New BldHCtrlxStructure
        Next

        sql = "Select * FROM BldHCtrl"
        Try

            _command.CommandText = sql
            ms = _command.ExecuteReader()

            RecordNumber = 1
            '該当データ全部をロールコレクションにセットする
            Do
                ms.Read()
                If ms.HasRows = False Then
                    Exit Do
                End If
                For j = 0 To ms.FieldCount - 1
                    'ヌルデータの場合読み込まない
                    If ms.IsDBNull(j) = True Then Continue For
                    Select Case ms.GetName(j)
                        Case "TblID"
                            BldHCtrlData(RecordNumber).TblID = ms.Item("TblID")
                        Case "TableName"
                            BldHCtrlData(RecordNumber).TableName = ms.Item("TableName")
                        Case "UseFlag"
                            BldHCtrlData(RecordNumber).UseFlag = ms.Item("UseFlag")
                    End Select
                Next
                RecordNumber += 1
            Loop

            ms.Close()

            If RecordNumber < 2 Then
                ret = 10000
            Else
                ret = 0
                For i = 1 To RecordNumber - 1
                    ' The UseFlag comparison is a string comparison against "1"; the first match
                    ' wins and later active rows are not loaded.
                    If BldHCtrlData(i).UseFlag = "1" Then
                        ret = LoadBldHRows(BldHCtrlData(i).TblID, BldHData)
                        Exit For
                    End If
                Next
            End If
        Catch oExcept As SQLiteException
            ret = oExcept.ErrorCode
        Catch oExcept As Exception
            _lastErrorMessage = oExcept.Message
            ret = 10000

        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        Return ret

    End Function

    ''' <summary>
    ''' Creates TblBldHCtrl only when it is absent, so existing rows survive repeated writes. It
    ''' returns False if the statement throws, and the writers ignore that result.
    ''' </summary>
    Private Function CreateTblBldHCtrlTable() As Boolean

        Dim sql As String
        Dim ret As Boolean = True

        ' SQLite accepts type names such as Integer(4) and TEXT(50) but does not enforce the
        ' lengths in them.
        sql = "CREATE TABLE  If Not EXISTS TblBldHCtrl( "
        sql = sql & "TblID Integer(4) Primary Key,"
        sql = sql & "TableName TEXT(50) ,"
        sql = sql & "UseFlag TEXT(1) )"
        Try
            _command.CommandText = sql
            ' ClearTable("") runs only when ExecuteNonQuery reports a negative value; an exception
            ' instead sets the result to False.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("")
        Catch oExcept As Exception
            ret = False
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' Same as CreateTblBldHCtrlTable but for the BldHCtrl table used by WriteBldHAll. It is
    ''' created only when absent, and a thrown exception yields False.
    ''' </summary>
    Private Function CreateBldHCtrlTable() As Boolean

        Dim sql As String
        Dim ret As Boolean = True

        sql = "CREATE TABLE  If Not EXISTS BldHCtrl( "
        sql = sql & "TblID Integer(4) Primary Key,"
        sql = sql & "TableName TEXT(50) ,"
        sql = sql & "UseFlag TEXT(1) )"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() < 0 Then ClearTable("")
        Catch oExcept As Exception
            ret = False
        End Try
        Return ret

    End Function

End Class
End Namespace
