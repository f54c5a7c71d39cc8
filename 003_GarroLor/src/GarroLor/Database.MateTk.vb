#Region "Imports 宣言"
Option Strict On
Imports System.Data.SQLite
Imports FileFormat
Imports ResultString
#End Region

Namespace GarroLor
Partial Public Class Database
#Region "Define 定数"

#End Region '"Define 定数"

#Region "Property プロパティ"

#End Region 'プロパティ

#Region "Field フィールド"

#End Region

#Region "Membership メソッド"

    ''' <summary>
    ''' 構造体MATESTDxへテーブルの行値をセットする為のサブ関数
    ''' </summary>
    ''' <param name="TblId">読込むテーブルの行ID</param>
    ''' <param name="MateTKdata">取得したい構造体を指定</param>
    ''' <returns>成功したら0</returns>
    ''' <remarks>常時オープンしている場合はパブリック関数内で処理しているのでここでは処理しない</remarks>
    Private Function ReadTblMateFc(ByVal TblId As Integer, ByRef MateTKdata As MATESTDxStructure) As Integer
        ' Loads the Fc rows of one table ID from TblMateFc into a new MATESTDxStructure. It counts
        ' the matching rows first, then reads them one at a time and passes each row's Buzai,
        ' FcShu and Fc values to SetFcValue, which places them in the structure. It returns 0 when
        ' no row matches, the last SetFcValue result after a normal read, 10000 when no row comes
        ' back or a non-SQLite exception occurs, and the SQLite error code otherwise.
        Dim sCommand As String
        Dim sWhere As String
        Dim iRet As Integer = 0
        Dim ir As Integer
        Dim irec As Integer
        ' These three hold the current row's values and are not reset between rows, so a NULL
        ' column leaves the previous row's value in place when SetFcValue is called.
        Dim JHkeiKey As String = String.Empty
        Dim FcNumDbl As Double
        Dim FcBuzaiNum As Integer

        ' The output is replaced before anything else, so the caller never sees values from the
        ' structure it passed in, even on the early return for zero rows.
        MateTKdata = New MATESTDxStructure

        ' TblId is an Integer, so the WHERE text holds only digits; for example, TblId 3 gives "
        ' WHERE TblID=3". The count and the select use the same clause, so both see the same rows.
        sWhere = " WHERE TblID=" & CStr(TblId)
        irec = GetRecordNumber("TblMateFc", sWhere)
        ' An ID with no Fc rows counts as success: 0 is returned along with the empty structure.
        If irec < 1 Then
            Return 0
        End If
        sCommand = "Select * FROM TblMateFc" & sWhere
        Try
            _command.CommandText = sCommand
            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            irec = 1
            ' The Boolean from Read is not checked; the loop ends when HasRows reports False after
            ' a Read. irec, reset to 1 above, ends at the number of rows read plus one.
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do
                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "Buzai"
                                ' CInt and CDbl convert the stored values. A value that cannot be
                                ' converted throws, lands in the generic catch and returns 10000.
                                FcBuzaiNum = CInt(OneData("Buzai"))
                            Case "FcShu"
                                JHkeiKey = CStr(OneData("FcShu"))
                            Case "Fc"
                                FcNumDbl = CDbl(OneData("Fc"))
                        End Select
                    End If
                Next
                ' This runs once per row, so iRet ends up holding only the last row's result; an
                ' earlier non-zero result is overwritten by a later call.
                iRet = SetFcValue(MateTKdata, FcBuzaiNum, JHkeiKey, FcNumDbl)
                irec = irec + 1
            Loop
            ' If irec is still 1, the count reported rows but the reader returned none, and that
            ' case is reported as 10000.
            If irec < 2 Then
                iRet = 10000
            End If
            OneData.Close()
            '例外処理
        Catch ex2 As SQLiteException
            ' SQLite errors return the provider's error code without touching _lastErrorMessage;
            ' any other exception stores its message and returns 10000.
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        Return iRet
    End Function

    ''' <summary>
    ''' 構造体MATESTDxへテーブルの行値をセットする為のサブ関数
    ''' </summary>
    ''' <param name="TblId">読込むテーブルの行ID</param>
    ''' <param name="MateTKdata">取得したい構造体を指定</param>
    ''' <returns>成功したら0</returns>
    ''' <remarks>常時オープンしている場合はパブリック関数内で処理しているのでここでは処理しない</remarks>
    Private Function ReadMateFc(ByVal TblId As Integer, ByRef MateTKdata As MATESTDxStructure) As Integer
        ' This follows the same steps as ReadTblMateFc but reads the MateFc table instead of
        ' TblMateFc. The return codes and the carry-over of column values between rows are
        ' identical.
        Dim sCommand As String
        Dim sWhere As String
        Dim iRet As Integer = 0
        Dim ir As Integer
        Dim irec As Integer
        Dim JHkeiKey As String = String.Empty
        Dim FcNumDbl As Double
        Dim FcBuzaiNum As Integer

        MateTKdata = New MATESTDxStructure

        sWhere = " WHERE TblID=" & CStr(TblId)
        ' Counting first lets an ID with no rows return 0 before any reader is opened.
        irec = GetRecordNumber("MateFc", sWhere)

        If irec < 1 Then
            Return 0
        End If
        sCommand = "Select * FROM MateFc" & sWhere
        Try
            _command.CommandText = sCommand
            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            irec = 1
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do
                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "Buzai"
                                FcBuzaiNum = CInt(OneData("Buzai"))
                            Case "FcShu"
                                JHkeiKey = CStr(OneData("FcShu"))
                            Case "Fc"
                                FcNumDbl = CDbl(OneData("Fc"))
                        End Select
                    End If
                Next
                ' Each row goes to SetFcValue as soon as it is read, and iRet keeps only the last
                ' call's result.
                iRet = SetFcValue(MateTKdata, FcBuzaiNum, JHkeiKey, FcNumDbl)
                irec = irec + 1
            Loop
            If irec < 2 Then
                iRet = 10000
            End If
            OneData.Close()
            '例外処理
        Catch ex2 As SQLiteException
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        Return iRet
    End Function
    ''' <summary>
    ''' Saves control rows into TblMateTkCtrl and, for each one, its detail rows through
    ''' InsertTableRecords. The array is 1-based: slot 0 is ignored. An array that is Nothing, or
    ''' whose UBound is below 1, returns 0 after the tables have been created. The method returns 0,
    ''' an SQLite error code or 10000, and calls UpdateJobInfo only on success.
    ''' </summary>
    Public Function WriteTblMateTkAll(ByVal TblMateTkCtrlData() As MateTkCtrlxStructure) As Integer
        Dim records As String
        Dim counter As Integer
        Dim result As Integer = 0

        ' An empty name, or one without ".sirSys", is replaced by BasicTool.TableFile before
        ' opening, so the Tbl tables go to that file.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        ' With AutoAccess set, the method opens and closes the connection itself; otherwise it
        ' leaves the connection as the caller set it.
        If AutoAccess Then
            Open()
        End If

        ' Both tables are created if missing before the empty-input check, so even a call with no
        ' data leaves them in the database. Their Boolean results are not checked.
        CreateTblMateTkCtrlTable()
        CreateTblMateTkTable()

        ' 引数のデータがある場合

        If TblMateTkCtrlData Is Nothing = True _
            OrElse UBound(TblMateTkCtrlData) < 1 Then
            'データが存在しない

            If AutoAccess Then Close()
            Return result
        End If
        'データが存在する
        records = "INSERT INTO TblMateTkCtrl("
        ' One parameterised statement is built once and reused for every array entry; only the
        ' parameter values change from row to row.
        records &= "TblID,"
        records &= "TableName,"
        records &= "UseFlag)"
        records &= " VALUES (  "
        records &= "@TblID,"
        records &= "@TableName,"
        records &= "@UseFlag)"

        Try

            ' The loop starts at 1 because slot 0 is unused. The first non-zero detail result
            ' stops the loop, and entries already written stay in the tables.
            For counter = 1 To UBound(TblMateTkCtrlData)
                'パラメーターを追加
                _command.Parameters.Clear()
                ' The stored TblID is the array position, not the structure's own TblID, so
                ' entries are renumbered 1, 2, 3 in array order. If that ID already exists, the
                ' primary key makes the insert throw, and the SQLiteException's ErrorCode is
                ' returned.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = counter
                _command.Parameters.Add("@TableName", DbType.String).Value = TblMateTkCtrlData(counter).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = TblMateTkCtrlData(counter).UseFlag

                'SQLの設定
                _command.CommandText = records

                ' 保存実行
                result = _command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If

                ' The control insert's rows-affected value is replaced here by the detail insert's
                ' status, so only the detail status decides whether the loop continues. The same
                ' counter links the detail rows to their control row.
                result = InsertTableRecords(counter, TblMateTkCtrlData(counter).MateTKStd)
                If result <> 0 Then Exit For
            Next

            'エラー処理
        Catch ex2 As SQLiteException
            result = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        ' This method only ever sets _succeeded to False and never back to True, so the flag keeps
        ' recording an earlier failure.
        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        ' Job info is updated only after a fully successful write, and after Close when AutoAccess
        ' is on.
        If result = 0 Then UpdateJobInfo()

        Return result
    End Function
    ''' <summary>
    ''' TblMateTkデータを抽出する関数
    ''' </summary>
    ''' <param name="TblMateTkCtrlData">取得したい構造体を指定</param>
    ''' <returns>成功=0</returns>
    Public Function ReadTblMateTkAll(ByRef TblMateTkCtrlData() As MateTkCtrlxStructure) As Integer

        ' Reads every TblMateTkCtrl row into a 1-based array, then fills each entry's MateTKStd
        ' through LoadTableRecords, using the TblID read from the database. The same ".sirSys"
        ' file substitution as in the writer applies.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess Then Open()

        ' The output is reset to a single unused slot, so an empty control table gives the caller
        ' an array with UBound 0 and a return value of 0.
        ReDim TblMateTkCtrlData(0)

        Dim sCommand As String
        Dim iRet As Integer
        Dim ir As Integer
        Dim iMax As Integer

        iMax = GetRecordNumber("TblMateTkCtrl", "")
        'データが存在しない場合は正常終
        If iMax < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If
        ' The array is sized from the row count. For example, 3 control rows give slots 0..3, with
        ' 1..3 filled. Each filled slot gets a new structure first, so NULL columns keep its
        ' default values.
        ReDim TblMateTkCtrlData(iMax)

        For ir = 1 To iMax
            TblMateTkCtrlData(ir) = New MateTkCtrlxStructure
        Next
        sCommand = "Select * FROM TblMateTkCtrl"

        Try
            _command.CommandText = sCommand

            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            iMax = 1
            ' iMax is reused as the write index. It starts at 1 and ends one past the last filled
            ' slot, so 3 rows leave it at 4.
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do

                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "TblID"
                                TblMateTkCtrlData(iMax).TblID = CInt(OneData("TblID"))
                            Case "TableName"
                                TblMateTkCtrlData(iMax).TableName = CStr(OneData("TableName"))
                            Case "UseFlag"
                                TblMateTkCtrlData(iMax).UseFlag = CStr(OneData("UseFlag"))
                        End Select
                    End If
                Next

                iMax = iMax + 1
            Loop

            OneData.Close()
            ' A positive count with no rows read gives 10000. Otherwise details are loaded for
            ' slots 1 to iMax - 1, and iRet keeps only the last LoadTableRecords result.
            If iMax < 2 Then
                iRet = 10000
            Else
                iRet = 0
                For ir = 1 To iMax - 1
                    ' Each entry's detail rows are looked up by the TblID read from the control
                    ' table, which WriteTblMateTkAll set to the array position.
                    iRet = LoadTableRecords(TblMateTkCtrlData(ir).TblID, TblMateTkCtrlData(ir).MateTKStd)
                Next
            End If
            '例外処理
        Catch ex2 As SQLiteException
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try
        If iRet <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        Return iRet

    End Function
    ''' <summary>
    ''' Returns only detail records. Control rows are read into a local array, and LoadTableRecords
    ''' is called for every TblID with the same output array, so its final contents depend on how
    ''' LoadTableRecords treats an array it has already filled.
    ''' </summary>
    Public Function ReadTblMateTk(ByRef TblMateTkData() As MATETKSTDxStructure) As Integer
        ' The output is reset before the file check and the open, so it already holds a single
        ' slot on the early empty return.
        ReDim TblMateTkData(0)

        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess Then Open()

        Dim sCommand As String
        Dim iRet As Integer
        Dim ir As Integer
        Dim iMax As Integer

        iMax = GetRecordNumber("TblMateTkCtrl", "")
        'データが存在しない場合は正常終
        If iMax < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' The control rows exist only in this local array; their TableName and UseFlag are read
        ' but never passed back.
        Dim TblMateTkCtrlData(iMax) As MateTkCtrlxStructure
        For ir = 1 To iMax
            TblMateTkCtrlData(ir) = New MateTkCtrlxStructure
        Next

        sCommand = "Select * FROM TblMateTkCtrl"

        Try
            _command.CommandText = sCommand

            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            iMax = 1
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do

                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "TblID"
                                TblMateTkCtrlData(iMax).TblID = CInt(OneData("TblID"))
                            Case "TableName"
                                TblMateTkCtrlData(iMax).TableName = CStr(OneData("TableName"))
                            Case "UseFlag"
                                TblMateTkCtrlData(iMax).UseFlag = CStr(OneData("UseFlag"))
                        End Select
                    End If
                Next

                iMax = iMax + 1
            Loop

            OneData.Close()
            If iMax < 2 Then
                iRet = 10000
            Else
                iRet = 0
                For ir = 1 To iMax - 1
                    ' Every TblID reuses the same TblMateTkData array, whereas ReadTblMateTkAll
                    ' gives each control entry its own MateTKStd.
                    iRet = LoadTableRecords(TblMateTkCtrlData(ir).TblID, TblMateTkData)
                Next
            End If
            '例外処理
        Catch ex2 As SQLiteException
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try
        If iRet <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        Return iRet

    End Function

    ''' <summary>
    ''' Uses the same write sequence as WriteTblMateTkAll, but for MateTkCtrl and MateTk, with
    ''' InsertRecords writing the details. There is no DBname substitution, so it writes to whatever
    ''' file is currently set.
    ''' </summary>
    Public Function WriteMateTkAll(ByVal MateTkCtrlData() As MateTkCtrlxStructure) As Integer
        Dim records As String
        Dim counter As Integer
        Dim result As Integer = 0

        If AutoAccess Then Open()

        ' The tables are created before the empty check, so a call with Nothing, or with only slot
        ' 0, still creates MateTkCtrl and MateTk.
        CreateMateTkCtrlTable()
        CreateMateTkTable()

        ' 引数のデータがある場合

        If MateTkCtrlData Is Nothing = True _
            OrElse UBound(MateTkCtrlData) < 1 Then
            'データが存在しない

            If AutoAccess Then Close()
            Return result
        End If
        'データが存在する
        records = "INSERT INTO MateTkCtrl("
        records &= "TblID,"
        records &= "TableName,"
        records &= "UseFlag)"
        records &= " VALUES (  "
        records &= "@TblID,"
        records &= "@TableName,"
        records &= "@UseFlag)"

        Try

            For counter = 1 To UBound(MateTkCtrlData)
                'パラメーターを追加
                _command.Parameters.Clear()
                ' TblID is the array position, so entries are renumbered from 1, and InsertRecords
                ' receives the same number for the detail rows.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = counter
                _command.Parameters.Add("@TableName", DbType.String).Value = MateTkCtrlData(counter).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = MateTkCtrlData(counter).UseFlag

                'SQLの設定
                _command.CommandText = records

                ' 保存実行
                result = _command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If

                ' A non-zero status from InsertRecords ends the loop; rows from earlier entries
                ' remain written.
                result = InsertRecords(counter, MateTkCtrlData(counter).MateTKStd)
                If result <> 0 Then Exit For
            Next

            'エラー処理
        Catch ex2 As SQLiteException
            result = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        If result = 0 Then UpdateJobInfo()

        Return result
    End Function
    ''' <summary>
    ''' MateTkデータを抽出する関数
    ''' </summary>
    ''' <param name="MateTkCtrlData">取得したい構造体を指定</param>
    ''' <returns>成功=0</returns>
    Public Function ReadMateTkAll(ByRef MateTkCtrlData() As MateTkCtrlxStructure) As Integer

        ' Reads MateTkCtrl, then loads each entry's MateTk details through LoadRecords from the
        ' currently set DBname, without the ".sirSys" substitution.
        If AutoAccess Then Open()

        ReDim MateTkCtrlData(0)

        Dim sCommand As String
        Dim iRet As Integer
        Dim ir As Integer
        Dim iMax As Integer

        iMax = GetRecordNumber("MateTkCtrl", "")
        'データが存在しない場合は正常終
        If iMax < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If
        ' The array is sized from the count. Slot 0 stays unused, and slots 1..iMax get new
        ' structures before the reader fills them.
        ReDim MateTkCtrlData(iMax)

        For ir = 1 To iMax
            MateTkCtrlData(ir) = New MateTkCtrlxStructure
        Next
        sCommand = "Select * FROM MateTkCtrl"

        Try
            _command.CommandText = sCommand

            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            iMax = 1
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do

                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "TblID"
                                MateTkCtrlData(iMax).TblID = CInt(OneData("TblID"))
                            Case "TableName"
                                MateTkCtrlData(iMax).TableName = CStr(OneData("TableName"))
                            Case "UseFlag"
                                MateTkCtrlData(iMax).UseFlag = CStr(OneData("UseFlag"))
                        End Select
                    End If
                Next

                iMax = iMax + 1
            Loop

            OneData.Close()
            If iMax < 2 Then
                iRet = 10000
            Else
                iRet = 0
                For ir = 1 To iMax - 1
                    ' iRet reflects only the final LoadRecords call, so an earlier failure
                    ' followed by a success returns 0.
                    iRet = LoadRecords(MateTkCtrlData(ir).TblID, MateTkCtrlData(ir).MateTKStd)
                Next
            End If
            '例外処理
        Catch ex2 As SQLiteException
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try
        If iRet <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        Return iRet

    End Function

    ''' <summary>
    ''' MateTkデータを抽出する関数
    ''' </summary>
    ''' <param name="MateTkData">取得したい構造体を指定</param>
    ''' <returns>成功=0</returns>
    Public Function ReadMateTk(ByRef MateTkData() As MATETKSTDxStructure) As Integer
        ' Counterpart of ReadTblMateTk for MateTkCtrl and MateTk. Control rows go into the local
        ' array declared here, and LoadRecords loads every TblID into the single MateTkData array.
        Dim sCommand As String
        Dim iRet As Integer
        Dim ir As Integer
        Dim iMax As Integer
        Dim MateTkCtrlData(0) As MateTkCtrlxStructure

        ' The output is reset before opening, so an empty control table returns 0 with MateTkData
        ' holding only slot 0.
        ReDim MateTkData(0)
        If AutoAccess Then Open()

        iMax = GetRecordNumber("MateTkCtrl", "")
        'データが存在しない場合は正常終
        If iMax < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ReDim MateTkCtrlData(iMax)
        For ir = 1 To iMax
            MateTkCtrlData(ir) = New MateTkCtrlxStructure
        Next
        sCommand = "Select * FROM MateTkCtrl"

        Try
            _command.CommandText = sCommand

            Dim OneData As SQLiteDataReader = _command.ExecuteReader

            '読み込み開始、最後まで繰り返し
            iMax = 1
            Do
                OneData.Read()
                If OneData.HasRows = False Then Exit Do

                '読み込んだデータ全てを列の数だけ繰り返し
                For ir = 0 To OneData.FieldCount - 1
                    'DBのデータがNothingでない時
                    If OneData.IsDBNull(ir) = False Then
                        'DBのインデックス位置の項目名を調べる
                        Select Case OneData.GetName(ir)
                            Case "TblID"
                                MateTkCtrlData(iMax).TblID = CInt(OneData("TblID"))
                            Case "TableName"
                                MateTkCtrlData(iMax).TableName = CStr(OneData("TableName"))
                            Case "UseFlag"
                                MateTkCtrlData(iMax).UseFlag = CStr(OneData("UseFlag"))
                        End Select
                    End If
                Next

                iMax = iMax + 1
            Loop

            OneData.Close()
            ' As in the other readers, a positive count with no rows read gives 10000.
            If iMax < 2 Then
                iRet = 10000
            Else
                iRet = 0
                For ir = 1 To iMax - 1
                    iRet = LoadRecords(MateTkCtrlData(ir).TblID, MateTkData)
                Next
            End If
            '例外処理
        Catch ex2 As SQLiteException
            iRet = ex2.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try
        If iRet <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()

        Return iRet
    End Function

#Region "Create Tableメソッド"

    ''' <summary>
    ''' TblMateTkCtrlテーブル生成用メソッド
    ''' </summary>
    ''' <returns>成功=True</returns>
    Private Function CreateTblMateTkCtrlTable() As Boolean
        ' Creates the control table only when it is absent, so existing rows survive repeated
        ' calls. SQLite does not enforce lengths such as Integer(4) or TEXT(50); they only set
        ' column affinity. The Boolean is False only when executing the statement throws.
        Dim Commandsql As String
        Dim ir As Integer

        '返り値を初期化
        CreateTblMateTkCtrlTable = True
        Commandsql = "CREATE TABLE  If Not EXISTS TblMateTkCtrl( "
        Commandsql &= "TblID Integer(4) Primary Key,"
        Commandsql &= "TableName TEXT(50) ,"
        Commandsql &= "UseFlag TEXT(1) )"
        Try
            _command.CommandText = Commandsql

            ir = _command.ExecuteNonQuery()
            ' The negative-count branch calls ClearTable with an empty name; an exception skips it
            ' and returns False.
            If ir < 0 Then
                'TblMateTkCtrlの作成に失敗したとき
                ClearTable("")
            End If

        Catch ex As Exception
            CreateTblMateTkCtrlTable = False
        End Try

    End Function

    ''' <summary>
    ''' TblMateTkテーブル生成用メソッド
    ''' </summary>
    ''' <returns>成功=True</returns>
    Private Function CreateTblMateTkTable() As Boolean
        ' Each row holds one BarMate value for a combination of TblID, Buzai, BarIti, BarDirc and
        ' BarKei. A second row with the same five key values is rejected by the composite primary
        ' key.
        Dim Commandsql As String
        Dim ir As Integer

        '返り値を初期化
        CreateTblMateTkTable = True
        Commandsql = "CREATE TABLE  If Not EXISTS TblMateTk( "
        Commandsql &= "TblID Integer(4),"
        Commandsql &= "Buzai Integer(2),"
        Commandsql &= "BarIti TEXT(1),"
        Commandsql &= "BarDirc TEXT(1),"
        Commandsql &= "BarKei TEXT(3),"
        Commandsql &= "BarMate TEXT(8),"
        Commandsql &= "Primary Key(TblID,Buzai,BarIti,BarDirc,BarKei))"

        Try
            _command.CommandText = Commandsql

            ir = _command.ExecuteNonQuery()
            If ir < 0 Then
                'TblMateTkの作成に失敗したとき
                ClearTable("")
            End If

        Catch ex As Exception
            CreateTblMateTkTable = False
        End Try

    End Function

    ''' <summary>
    ''' MateTkCtrlテーブル生成用メソッド
    ''' </summary>
    ''' <returns>成功=True</returns>
    Private Function CreateMateTkCtrlTable() As Boolean
        ' Uses the same schema as TblMateTkCtrl under the name MateTkCtrl, and is called from
        ' WriteMateTkAll.
        Dim Commandsql As String
        Dim ir As Integer

        '返り値を初期化
        CreateMateTkCtrlTable = True
        Commandsql = "CREATE TABLE  If Not EXISTS MateTkCtrl( "
        Commandsql &= "TblID Integer(4) Primary Key,"
        Commandsql &= "TableName TEXT(50) ,"
        Commandsql &= "UseFlag TEXT(1) )"
        Try
            _command.CommandText = Commandsql

            ir = _command.ExecuteNonQuery()
            If ir < 0 Then
                'MateTkCtrlの作成に失敗したとき
                ClearTable("")
            End If

        Catch ex As Exception
            CreateMateTkCtrlTable = False
        End Try

    End Function

    ''' <summary>
    ''' MateTkテーブル生成用メソッド
    ''' </summary>
    ''' <returns>成功=True</returns>
    Private Function CreateMateTkTable() As Boolean
        ' Uses the same five-column composite key as TblMateTk, under the name MateTk.
        Dim Commandsql As String
        Dim ir As Integer

        '返り値を初期化
        CreateMateTkTable = True
        Commandsql = "CREATE TABLE  If Not EXISTS MateTk( "
        Commandsql &= "TblID Integer(4),"
        Commandsql &= "Buzai Integer(2),"
        Commandsql &= "BarIti TEXT(1),"
        Commandsql &= "BarDirc TEXT(1),"
        Commandsql &= "BarKei TEXT(3),"
        Commandsql &= "BarMate TEXT(8),"
        Commandsql &= "Primary Key(TblID,Buzai,BarIti,BarDirc,BarKei))"

        Try
            _command.CommandText = Commandsql

            ir = _command.ExecuteNonQuery()
            ' Unlike the other three create methods, this one passes "MateTk" to ClearTable rather
            ' than an empty name.
            If ir < 0 Then
                'MateTkの作成に失敗したとき
                ClearTable("MateTk")
            End If

        Catch ex As Exception
            CreateMateTkTable = False
        End Try

    End Function

#End Region '"Create Tableメソッド"

#End Region

End Class
End Namespace
