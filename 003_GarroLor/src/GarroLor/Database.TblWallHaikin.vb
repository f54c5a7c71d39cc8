Option Strict Off
Option Explicit On

Imports System.Data.SQLite


Namespace GarroLor
Partial Public Class Database

#Region "クラス内で定義している変数"

#End Region

#Region "壁倍率データの作成"
    '
    ' テーブル壁倍率データの作成
    '
    Public Function WriteTblWallHaikinAll(ByVal TblWallHaikinCtrlData() As FileFormat.TblWallHaikinCtrlxStructure) As Integer

        ' Writes every control entry to TblWallHaikinCtrl, then writes that entry's wall rows to
        ' TblWallHaikin through InsertTblWallHaikinRows. The input array is 1-based and element 0
        ' is never written. Returns 0 on success, the SQLite error code on a database error, or
        ' 10000 for any other exception.
        Dim sqlcmd As String
        Dim result As Integer

        result = 0

        ' When no database name is set, or the current name lacks ".sirSys", the table file from
        ' BasicTool is used, so these writes go to that file.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        ' With AutoAccess on, every exit path below closes the connection opened here.
        If AutoAccess = True Then Call Open()

        ' Both tables are created before the empty-input check, so even an empty call leaves the
        ' two tables in place. Their Boolean results are not used.
        Call CreateTblWallHaikinCtrlTable()       '壁倍率テーブルコントロール用
        Call CreateTblWallHaikinTable()            '壁倍率

        ' Nothing, or an array holding only element 0, counts as empty and returns 0 without
        ' inserting anything.
        If TblWallHaikinCtrlData Is Nothing OrElse UBound(TblWallHaikinCtrlData) < 1 Then
            If AutoAccess = True Then Call Close()
            Return result
        End If

        sqlcmd = "INSERT INTO TblWallHaikinCtrl("
        sqlcmd += "TblID,"
        sqlcmd += "TableName,"
        sqlcmd += "UseFlag)"
        sqlcmd += " VALUES (  "
        sqlcmd += "@TblID,"
        sqlcmd += "@TableName,"
        sqlcmd += "@UseFlag)"

        Try

            ' TblID comes from the loop position, not from the element's own TblID, so entry 3 is
            ' stored as TblID 3. TblID is the primary key, so an existing row with that ID makes
            ' the insert throw, and the SQLite error code ends the loop.
            For i As Integer = 1 To UBound(TblWallHaikinCtrlData)
                ' The shared _command is reused for every statement, so the previous row's
                ' parameters are cleared before this row's values are bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = TblWallHaikinCtrlData(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = TblWallHaikinCtrlData(i).UseFlag

                _command.CommandText = sqlcmd            'SQL文設定

                result = _command.ExecuteNonQuery

                ' A positive affected-row count is mapped to 0 to fit the 0-means-success
                ' convention.
                If result > 0 Then
                    result = 0
                End If
                ' This assignment replaces the status on each pass, so after the loop it reflects
                ' the row insert of the last entry.
                result = InsertTblWallHaikinRows(i, TblWallHaikinCtrlData(i).TblWallHaikin)
            Next
        Catch myex As SQLiteException
            result = myex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        ' This method only clears _succeeded; it never sets it.
        If result <> 0 Then _succeeded = False

        If AutoAccess = True Then Call Close()

        Return result
    End Function

    '
    ' テーブル壁倍率データの読込み
    '
    Public Function ReadTblWallHaikinAll(ByRef TblWallHaikinCtrlData() As FileFormat.TblWallHaikinCtrlxStructure) As Integer

        ' Reads all control entries from TblWallHaikinCtrl into a 1-based array, then fills each
        ' entry's TblWallHaikin rows through ReadTblWallHaikin2. If the control table is empty, or
        ' any step fails, the caller gets the defaults from DefaultDataSet.BuildWallHaikinTables
        ' instead.
        Dim sqlcmd As String
        Dim result As Integer
        Dim i As Integer
        Dim recsu As Integer
        Dim dr As SQLiteDataReader
        Dim fieldCount As Integer

        Dim defaultCtrls(1) As FileFormat.TblWallHaikinCtrlxStructure

        ReDim TblWallHaikinCtrlData(0) '戻り値用変数のクリアーと添え字を１スタートにする

        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then Call Open()

        ' The defaults are built up front so that both the empty-table path and the failure path
        ' can hand them back.
        defaultCtrls = DefaultDataSet.BuildWallHaikinTables 'デフォルトデータ設定

        recsu = GetRecordNumber("TblWallHaikinCtrl", "")       '壁倍率データコントロールのレコード数

        ' An empty control table is not an error: the defaults are returned with status 0.
        If recsu < 1 Then
            If AutoAccess = True Then Call Close()
            ReDim TblWallHaikinCtrlData(1)
            TblWallHaikinCtrlData = defaultCtrls ' デフォルトデータ
            Return result
        End If

        ' The array is sized from the counted rows before reading. Query row k goes into element
        ' k, starting at 1.
        ReDim TblWallHaikinCtrlData(recsu)
        For i = 1 To recsu
            TblWallHaikinCtrlData(i) = New FileFormat.TblWallHaikinCtrlxStructure
        Next

        sqlcmd = "Select * FROM TblWallHaikinCtrl"

        Try
            _command.CommandText = sqlcmd
            dr = _command.ExecuteReader()

            ' recsu ends at the number of rows read plus one. With three rows it ends at 4, and
            ' entries 1 to 3 are filled.
            recsu = 1
            Do
                dr.Read()
                ' The loop stops on HasRows rather than on the value that Read returns.
                If dr.HasRows = False Then Exit Do

                fieldCount = dr.FieldCount - 1
                For i = 0 To fieldCount
                    ' NULL columns are skipped, so that field keeps the value New gave it.
                    If dr.IsDBNull(i) = True Then
                        Continue For
                    End If
                    ' Columns are matched by name, so column order does not matter and unknown
                    ' columns are ignored.
                    Select Case dr.GetName(i)

                        Case "TblID"
                            TblWallHaikinCtrlData(recsu).TblID = dr("TblID")

                        Case "TableName"
                            TblWallHaikinCtrlData(recsu).TableName = dr("TableName")

                        Case "UseFlag"
                            TblWallHaikinCtrlData(recsu).UseFlag = dr("UseFlag")
                    End Select
                Next i
                recsu = recsu + 1
            Loop
            dr.Close()

            ' A recsu below 2 means the query returned no rows even though the count was positive.
            ' This is reported as 10000.
            If recsu < 2 Then
                result = 10000
            Else
                result = 0
                For i = 1 To recsu - 1
                    ' Each pass overwrites result, so the final status is the row read of the last
                    ' entry.
                    result = ReadTblWallHaikin2(TblWallHaikinCtrlData(i).TblID, TblWallHaikinCtrlData(i).TblWallHaikin)
                Next
            End If
        Catch myex As SQLiteException
            result = myex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try


        If result <> 0 Then _succeeded = False

        If AutoAccess = True Then Call Close()

        ' On any failure the partly filled array is replaced wholesale by the defaults, while the
        ' nonzero code is still returned.
        If result <> 0 Then
            ReDim TblWallHaikinCtrlData(1)
            TblWallHaikinCtrlData = defaultCtrls ' デフォルトデータ
        End If

        Return result
    End Function


    '
    ' 壁倍率データの読込み
    '
    Public Function ReadTblWallHaikin(ByRef TblWallHaikin() As FileFormat.TblWallHaikinxStructure) As Integer

        ' Returns only the wall rows of the first control entry whose UseFlag is "1". With no
        ' control rows, or on failure, the rows come from default entry 1, each copied through
        ' Clone. If no entry has UseFlag "1", the result keeps only element 0.
        Dim sqlcmd As String
        Dim result As Integer
        Dim i As Integer
        Dim recsu As Integer
        Dim dr As SQLiteDataReader
        Dim fieldCount As Integer

        Dim defaultCtrls(1) As FileFormat.TblWallHaikinCtrlxStructure
        Dim ctrlRows(0) As FileFormat.TblWallHaikinCtrlxStructure

        ReDim TblWallHaikin(0) '戻り値用変数のクリアーと添え字を１スタートにする

        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then Call Open()

        defaultCtrls = DefaultDataSet.BuildWallHaikinTables 'デフォルトデータ設定

        recsu = GetRecordNumber("TblWallHaikinCtrl", "")       '壁倍率データコントロールのレコード数
        If recsu < 1 Then
            If AutoAccess = True Then Call Close()
            ReDim ctrlRows(1)
            ctrlRows = defaultCtrls
            ' Only default entry 1 is examined. If its UseFlag is not "1", the output stays the
            ' empty array.
            For i = 1 To 1
                If ctrlRows(i).UseFlag = "1" Then

                    ReDim TblWallHaikin(UBound(ctrlRows(i).TblWallHaikin))
                    For j As Integer = 1 To UBound(ctrlRows(i).TblWallHaikin)
                        TblWallHaikin(j) = ctrlRows(i).TblWallHaikin(j).Clone
                    Next

                    Exit For
                End If
            Next

            Return result
        End If


        ReDim ctrlRows(recsu)
        For i = 1 To recsu
            ctrlRows(i) = New FileFormat.TblWallHaikinCtrlxStructure
        Next

        sqlcmd = "Select * FROM TblWallHaikinCtrl"

        Try
            _command.CommandText = sqlcmd
            dr = _command.ExecuteReader()

            recsu = 1
            Do
                dr.Read()
                If dr.HasRows = False Then Exit Do

                fieldCount = dr.FieldCount - 1
                For i = 0 To fieldCount
                    If dr.IsDBNull(i) = True Then
                        Continue For
                    End If
                    Select Case dr.GetName(i)

                        Case "TblID"
                            ctrlRows(recsu).TblID = dr("TblID")

                        Case "TableName"
                            ctrlRows(recsu).TableName = dr("TableName")

                        Case "UseFlag"
                            ctrlRows(recsu).UseFlag = dr("UseFlag")
                    End Select
                Next i
                recsu = recsu + 1
            Loop
            dr.Close()

            If recsu < 2 Then
                result = 10000
            Else
                result = 0
                ' Entries are scanned in query order, and the first with UseFlag "1" wins. For
                ' example, flags "0","1","1" read only entry 2's rows.
                For i = 1 To recsu - 1
                    If ctrlRows(i).UseFlag = "1" Then
                        result = ReadTblWallHaikin2(ctrlRows(i).TblID, TblWallHaikin)
                        Exit For
                    End If
                Next
            End If

        Catch myex As SQLiteException
            result = myex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try


        If result <> 0 Then _succeeded = False

        If AutoAccess = True Then Call Close()

        ' The failure path copies the same default rows, yet the nonzero code is still returned to
        ' the caller.
        If result <> 0 Then ' デフォルトデータ設定

            ReDim ctrlRows(1)
            ctrlRows = defaultCtrls
            For i = 1 To 1
                If ctrlRows(i).UseFlag = "1" Then

                    ReDim TblWallHaikin(UBound(ctrlRows(i).TblWallHaikin))
                    For j As Integer = 1 To UBound(ctrlRows(i).TblWallHaikin)
                        TblWallHaikin(j) = ctrlRows(i).TblWallHaikin(j).Clone
                    Next

                    Exit For
                End If
            Next
        End If
        Return result
    End Function


    ''' <summary>
    ''' Creates the control table if it is absent. Any exception becomes False, which the writers
    ''' here do not check.
    ''' </summary>
    Private Function CreateTblWallHaikinCtrlTable() As Boolean
        Dim sqlcmd As String
        Dim result As Boolean

        result = True

        ' テーブルの作成（壁倍率データ入力コントロール用）
        sqlcmd = "CREATE TABLE  If Not EXISTS TblWallHaikinCtrl( "
        sqlcmd += "TblID Integer(4) Primary Key,"
        sqlcmd += "TableName TEXT(50) ,"
        sqlcmd += "UseFlag TEXT(1))"

        Try
            _command.CommandText = sqlcmd       'SQL文設定

            ' Only a negative result from the CREATE statement triggers ClearTable, here with an
            ' empty table name.
            If _command.ExecuteNonQuery() < 0 Then             'SQL実行
                Call ClearTable("")
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Creates the wall row table if it is absent. Unlike the control table it has no primary key,
    ''' so rows are told apart only by the TblID and ID values that InsertTblWallHaikinRows assigns.
    ''' </summary>
    Private Function CreateTblWallHaikinTable() As Boolean

        Dim sqlcmd As String
        Dim result As Boolean

        result = True

        ' 壁倍率データテーブルの作成 
        sqlcmd = "CREATE TABLE  If Not EXISTS TblWallHaikin( "
        sqlcmd += "TblID Integer(4),"                                 'データID
        sqlcmd += "ID Integer(4),"                                    'レコードNO
        sqlcmd += "Fugo TEXT(32) ,"                                    '符号
        sqlcmd += "OIB TEXT(1) ,"                                    '軸組入力ー開口Bの置き換え対象
        sqlcmd += "ATU REAL ,"
        sqlcmd += "JYU REAL ,"
        sqlcmd += "HTyp TEXT(1) ,"                                    '平屋２階の違い
        sqlcmd += "TOTEK_KEI1 TEXT(3) ,"
        sqlcmd += "TOTEK_KEI2 TEXT(3) ,"
        sqlcmd += "TOTEK_PIT REAL ,"
        sqlcmd += "YOTEK_KEI1 TEXT(3) ,"
        sqlcmd += "YOTEK_KEI2 TEXT(3) ,"
        sqlcmd += "YOTEK_PIT REAL ,"
        sqlcmd += "TITEK_KEI1 TEXT(3) ,"
        sqlcmd += "TITEK_KEI2 TEXT(3) ,"
        sqlcmd += "TITEK_PIT REAL ,"
        sqlcmd += "YITEK_KEI1 TEXT(3) ,"
        sqlcmd += "YITEK_KEI2 TEXT(3) ,"
        sqlcmd += "YITEK_PIT REAL ,"

        sqlcmd += "OpenTTEK_NUM Integer(3) ,"
        sqlcmd += "OpenTTEK_KEI TEXT(3) ,"
        sqlcmd += "OpenYTEK_NUM Integer(3) ,"
        sqlcmd += "OpenYTEK_KEI TEXT(3) ,"
        sqlcmd += "OpenNTEK_NUM Integer(3) ,"
        sqlcmd += "OpenNTEK_KEI TEXT(3) ,"
        sqlcmd += "ActiveFlag Integer(1) )"

        Try
            _command.CommandText = sqlcmd       'SQL文設定

            If _command.ExecuteNonQuery() < 0 Then             'SQL実行
                Call ClearTable("TblWallHaikin")
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    '
    ' テーブル　壁倍率データの書込み
    '
    Private Function InsertTblWallHaikinRows(ByVal TblID As Integer, ByVal TblWallHaikin() As FileFormat.TblWallHaikinxStructure) As Integer

        ' Inserts one TblWallHaikin row per element from index 1 on, tagging each row with the
        ' given TblID and with its array position as ID. Nothing, or an array holding only element
        ' 0, inserts nothing and returns 0.
        Dim sqlcmd As String
        Dim result As Integer


        result = 0

        If TblWallHaikin Is Nothing OrElse UBound(TblWallHaikin) < 1 Then
            Return result
        End If

        sqlcmd = "INSERT INTO TblWallHaikin("
        sqlcmd += "TblID,"
        sqlcmd += "ID,"
        sqlcmd += "Fugo,"
        sqlcmd += "OIB,"
        sqlcmd += "ATU,"
        sqlcmd += "JYU,"
        sqlcmd += "HTyp,"
        sqlcmd += "TOTEK_KEI1,"
        sqlcmd += "TOTEK_KEI2,"
        sqlcmd += "TOTEK_PIT,"
        sqlcmd += "YOTEK_KEI1,"
        sqlcmd += "YOTEK_KEI2,"
        sqlcmd += "YOTEK_PIT,"
        sqlcmd += "TITEK_KEI1,"
        sqlcmd += "TITEK_KEI2,"
        sqlcmd += "TITEK_PIT,"
        sqlcmd += "YITEK_KEI1,"
        sqlcmd += "YITEK_KEI2,"
        sqlcmd += "YITEK_PIT ,"
        sqlcmd += "OpenTTEK_NUM,"
        sqlcmd += "OpenTTEK_KEI,"
        sqlcmd += "OpenYTEK_NUM,"
        sqlcmd += "OpenYTEK_KEI,"
        sqlcmd += "OpenNTEK_NUM,"
        sqlcmd += "OpenNTEK_KEI,"
        sqlcmd += "ActiveFlag)"
        sqlcmd += " VALUES (  "
        sqlcmd += "@TblID,"
        sqlcmd += "@ID,"
        sqlcmd += "@Fugo,"
        sqlcmd += "@OIB,"
        sqlcmd += "@ATU,"
        sqlcmd += "@JYU,"
        sqlcmd += "@HTyp,"
        sqlcmd += "@TOTEK_KEI1,"
        sqlcmd += "@TOTEK_KEI2,"
        sqlcmd += "@TOTEK_PIT,"
        sqlcmd += "@YOTEK_KEI1,"
        sqlcmd += "@YOTEK_KEI2,"
        sqlcmd += "@YOTEK_PIT,"
        sqlcmd += "@TITEK_KEI1,"
        sqlcmd += "@TITEK_KEI2,"
        sqlcmd += "@TITEK_PIT,"
        sqlcmd += "@YITEK_KEI1,"
        sqlcmd += "@YITEK_KEI2,"
        sqlcmd += "@YITEK_PIT,"
        sqlcmd += "@OpenTTEK_NUM,"
        sqlcmd += "@OpenTTEK_KEI,"
        sqlcmd += "@OpenYTEK_NUM,"
        sqlcmd += "@OpenYTEK_KEI,"
        sqlcmd += "@OpenNTEK_NUM,"
        sqlcmd += "@OpenNTEK_KEI,"
        sqlcmd += "@ActiveFlag)"

        Try

            For i As Integer = 1 To UBound(TblWallHaikin)
                _command.Parameters.Clear()
                ' TblID and ID are bound as 16-bit integers, the same way the control writer binds
                ' them.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = TblWallHaikin(i).Fugo
                _command.Parameters.Add("@OIB", DbType.String).Value = TblWallHaikin(i).OIB
                _command.Parameters.Add("@ATU", DbType.Double).Value = TblWallHaikin(i).ATU
                _command.Parameters.Add("@JYU", DbType.Double).Value = TblWallHaikin(i).JYU
                _command.Parameters.Add("@HTyp", DbType.String).Value = TblWallHaikin(i).HTyp
                ' Each nested TEK group is flattened into its KEI1, KEI2 and PIT columns, and each
                ' Open group into NUM and KEI. The column and value lists above must stay in step
                ' with these bindings.
                _command.Parameters.Add("@TOTEK_KEI1", DbType.String).Value = TblWallHaikin(i).TOTEK.KEI1
                _command.Parameters.Add("@TOTEK_KEI2", DbType.String).Value = TblWallHaikin(i).TOTEK.KEI2
                _command.Parameters.Add("@TOTEK_PIT", DbType.Double).Value = TblWallHaikin(i).TOTEK.PIT
                _command.Parameters.Add("@YOTEK_KEI1", DbType.String).Value = TblWallHaikin(i).YOTEK.KEI1
                _command.Parameters.Add("@YOTEK_KEI2", DbType.String).Value = TblWallHaikin(i).YOTEK.KEI2
                _command.Parameters.Add("@YOTEK_PIT", DbType.Double).Value = TblWallHaikin(i).YOTEK.PIT
                _command.Parameters.Add("@TITEK_KEI1", DbType.String).Value = TblWallHaikin(i).TITEK.KEI1
                _command.Parameters.Add("@TITEK_KEI2", DbType.String).Value = TblWallHaikin(i).TITEK.KEI2
                _command.Parameters.Add("@TITEK_PIT", DbType.Double).Value = TblWallHaikin(i).TITEK.PIT
                _command.Parameters.Add("@YITEK_KEI1", DbType.String).Value = TblWallHaikin(i).YITEK.KEI1
                _command.Parameters.Add("@YITEK_KEI2", DbType.String).Value = TblWallHaikin(i).YITEK.KEI2
                _command.Parameters.Add("@YITEK_PIT", DbType.Double).Value = TblWallHaikin(i).YITEK.PIT
                _command.Parameters.Add("@OpenTTEK_NUM", DbType.Int16).Value = TblWallHaikin(i).OpenTTEK.NUM
                _command.Parameters.Add("@OpenTTEK_KEI", DbType.String).Value = TblWallHaikin(i).OpenTTEK.KEI
                _command.Parameters.Add("@OpenYTEK_NUM", DbType.Int16).Value = TblWallHaikin(i).OpenYTEK.NUM
                _command.Parameters.Add("@OpenYTEK_KEI", DbType.String).Value = TblWallHaikin(i).OpenYTEK.KEI
                _command.Parameters.Add("@OpenNTEK_NUM", DbType.Int16).Value = TblWallHaikin(i).OpenNTEK.NUM
                _command.Parameters.Add("@OpenNTEK_KEI", DbType.String).Value = TblWallHaikin(i).OpenNTEK.KEI
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = TblWallHaikin(i).ActiveFlag

                _command.CommandText = sqlcmd            'SQL文設定

                result = _command.ExecuteNonQuery

                If result > 0 Then
                    result = 0
                End If

            Next
        Catch myex As SQLiteException
            ' An exception ends the loop, so later rows are not attempted, and its code becomes
            ' the return value.
            result = myex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        Return result
    End Function

#End Region


End Class
End Namespace
