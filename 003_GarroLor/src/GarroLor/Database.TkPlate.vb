Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database
    '*********************************************************
    '* テーブル名 : RebarL1L2
    '* Function   : ReadRebarL1L2Details
    '* Description: RebarL1L2 テーブルから指定TblIDのレコード読込
    '* Argument   : (I)tblId: テーブルID, (O)rdata: 読込データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Private Function ReadRebarL1L2Details(ByVal tblId As Integer, ByRef rdata() As FileFormat.RebarL1L2xStructure) As Integer

        ' Reads the RebarL1L2 rows whose TblID equals tblId into a 1-based array with element 0
        ' unused. No matching rows counts as success and leaves only element 0. A positive count
        ' followed by an empty query gives &H2710, which is 10000, the generic error code the
        ' other readers use.
        Dim sql As String, cond As String, ret As Integer = 0
        Dim reader As SQLiteDataReader
        rdata = New FileFormat.RebarL1L2xStructure(0) {}
        ' The same condition drives both the row count and the select. The Integer is concatenated
        ' as plain digits.
        cond = " WHERE TblID=" & tblId

        Dim idx As Integer, count As Integer = GetRecordNumber("RebarL1L2", cond)
        If count < 1 Then
            ReadRebarL1L2Details = 0
            Exit Function
        End If
        ' Each element is created with New before reading, so columns skipped as NULL leave
        ' constructed defaults rather than Nothing entries.
        ReDim rdata(count)
        For idx = 1 To count
            rdata(idx) = New FileFormat.RebarL1L2xStructure
        Next
        '--- Read table data
        sql = "Select * FROM RebarL1L2" & cond
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do
                For idx = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(idx) = True Then Continue For
                    ' Columns map by name. BarMate1 to BarMate5 go to BarMate indexes 1 to 5,
                    ' plain L columns fill L123(0), and N-prefixed columns fill L123(1), so NL3Sm
                    ' lands in L123(1).L3Sm. This relies on the structure already holding those
                    ' arrays.
                    Select Case reader.GetName(idx)
                        Case "Fc1" : rdata(count).Fc1 = CType(reader.Item("Fc1"), Double)
                        Case "Fc2" : rdata(count).Fc2 = CType(reader.Item("Fc2"), Double)
                        Case "BarMate1" : rdata(count).BarMate(1) = CType(reader.Item("BarMate1"), String)
                        Case "BarMate2" : rdata(count).BarMate(2) = CType(reader.Item("BarMate2"), String)
                        Case "BarMate3" : rdata(count).BarMate(3) = CType(reader.Item("BarMate3"), String)
                        Case "BarMate4" : rdata(count).BarMate(4) = CType(reader.Item("BarMate4"), String)
                        Case "BarMate5" : rdata(count).BarMate(5) = CType(reader.Item("BarMate5"), String)
                            '2016/3/10追加
                        Case "L1" : rdata(count).L123(0).L1 = CType(reader.Item("L1"), Integer)
                        Case "L2" : rdata(count).L123(0).L2 = CType(reader.Item("L2"), Integer)
                        Case "L3B" : rdata(count).L123(0).L3B = CType(reader.Item("L3B"), Integer)
                        Case "L3Sd" : rdata(count).L123(0).L3Sd = CType(reader.Item("L3Sd"), Integer)
                        Case "L3Sm" : rdata(count).L123(0).L3Sm = CType(reader.Item("L3Sm"), Double)
                        Case "L2V" : rdata(count).L123(0).L2V = CType(reader.Item("L2V"), Integer)
                        Case "L3Vd" : rdata(count).L123(0).L3Vd = CType(reader.Item("L3Vd"), Integer)
                        Case "L3Vm" : rdata(count).L123(0).L3Vm = CType(reader.Item("L3Vm"), Double)
                        Case "NL1" : rdata(count).L123(1).L1 = CType(reader.Item("NL1"), Integer)
                        Case "NL2" : rdata(count).L123(1).L2 = CType(reader.Item("NL2"), Integer)
                        Case "NL3B" : rdata(count).L123(1).L3B = CType(reader.Item("NL3B"), Integer)
                        Case "NL3Sd" : rdata(count).L123(1).L3Sd = CType(reader.Item("NL3Sd"), Integer)
                        Case "NL3Sm" : rdata(count).L123(1).L3Sm = CType(reader.Item("NL3Sm"), Double)
                        Case "NL2V" : rdata(count).L123(1).L2V = CType(reader.Item("NL2V"), Integer)
                        Case "NL3Vd" : rdata(count).L123(1).L3Vd = CType(reader.Item("NL3Vd"), Integer)
                        Case "NL3Vm" : rdata(count).L123(1).L3Vm = CType(reader.Item("NL3Vm"), Double)
                    End Select
                Next
                count = count + 1
            Loop
            ' count ends at the number of rows read plus one, so a value below 2 means no row was
            ' read.
            If count < 2 Then
                ret = &H2710
            End If
            reader.Close()
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try
        ReadRebarL1L2Details = ret
    End Function
    '*********************************************************
    '* テーブル名 : TblTkPlateCtrl
    '* Function   : WriteTblTkPlateAll
    '* Description: TblTkPlateCtrl テーブルへの全レコード書込
    '* Argument   : (I)wdata: 入力データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Public Function WriteTblTkPlateAll(ByVal wdata() As FileFormat.TkPlateCtrlxStructure) As Integer

        ' Writes each control entry to TblTkPlateCtrl and its plate rows to TblTkPlate through
        ' WriteTblTkPlateRows. Returns 0, the SQLite error code, or &H2710 (10000) for other
        ' exceptions.
        Dim sql As String, ret As Integer = 0

        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then Open()

        ' The tables are ensured before the empty-input check, and their Boolean results are
        ' ignored.
        CreateTblTkPlateCtrlTable()
        CreateTblTkPlateTable()
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close()
            Return ret
        End If

        sql = "INSERT INTO TblTkPlateCtrl("
        sql = sql & "TblID,"
        sql = sql & "TableName,"
        sql = sql & "UseFlag)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@TableName,"
        sql = sql & "@UseFlag)"

        Try

            ' lc becomes TblID, so the stored IDs run from 1 to UBound(wdata) whatever the
            ' elements' own TblID holds. An existing row with the same primary key makes the
            ' insert throw and ends the loop.
            For lc As Integer = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", Data.DbType.Int16).Value = lc
                _command.Parameters.Add("@TableName", Data.DbType.String).Value = wdata(lc).TableName
                _command.Parameters.Add("@UseFlag", Data.DbType.String).Value = wdata(lc).UseFlag

                _command.CommandText = sql
                ret = _command.ExecuteNonQuery
                If ret > 0 Then ret = 0

                ' The ExecuteNonQuery status is replaced by the row-write status. The final value
                ' therefore reflects the last entry written, or the exception that stopped the
                ' loop.
                ret = WriteTblTkPlateRows(lc, wdata(lc).TblTkPlate)
            Next
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try

        If ret <> 0 Then _succeeded = False

        If AutoAccess = True Then Close()

        Return ret
    End Function
    '*********************************************************
    '* テーブル名 : TblTkPlateCtrl
    '* Function   : ReadTblTkPlateAll
    '* Description: TblTkPlateCtrl テーブルの全レコード読込
    '* Argument   : (O)rdata: 読込データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Public Function ReadTblTkPlateAll(ByRef rdata() As FileFormat.TkPlateCtrlxStructure) As Integer

        ' Loads all TblTkPlateCtrl entries into a 1-based array, then loads each entry's plate
        ' rows through ReadTblTkPlates. An empty control table yields one built-in entry, TblID 1
        ' with UseFlag "1" and rows from DefaultDataSet.TkPlatexDefaults, and returns 0. Unlike
        ' the wall reader, a failure keeps whatever was read and does not fall back to defaults.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then Open()

        Dim sql As String, ret As Integer, count As Integer
        Dim reader As SQLiteDataReader
        Dim lc As Integer

        count = GetRecordNumber("TblTkPlateCtrl", "")
        ' Closing before building the default keeps the AutoAccess open/close pairing on this
        ' early return.
        If count < 1 Then
            If AutoAccess = True Then Close()
            ReDim rdata(1)

            rdata(1) = New FileFormat.TkPlateCtrlxStructure
            rdata(1).TableName = "機械式鉄筋定着形状テーブル"
            rdata(1).TblID = 1
            rdata(1).UseFlag = "1"
            ReDim rdata(1).TblTkPlate(9)
            rdata(1).TblTkPlate = DefaultDataSet.TkPlatexDefaults()
            Return 0
        End If
        ReDim rdata(count)
        For lc = 1 To count
            rdata(lc) = New FileFormat.TkPlateCtrlxStructure
        Next

        sql = "Select * FROM TblTkPlateCtrl"
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' count is reused as the 1-based write position. After three rows it is 4, and entries
            ' 1 to 3 are passed on for their plate rows.
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do
                For lc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(lc) = True Then Continue For
                    Select Case reader.GetName(lc)
                        Case "TblID" : rdata(count).TblID = CType(reader.Item("TblID"), Integer)
                        Case "TableName" : rdata(count).TableName = CType(reader.Item("TableName"), String)
                        Case "UseFlag" : rdata(count).UseFlag = CType(reader.Item("UseFlag"), String)
                    End Select
                Next
                count = count + 1
            Loop
            reader.Close()
            ' A positive count with no rows returned is reported as &H2710.
            If count < 2 Then
                ret = &H2710
            Else
                ret = 0
                ' Each pass overwrites ret, so only the last entry's status survives.
                For lc = 1 To count - 1
                    ret = ReadTblTkPlates(rdata(lc).TblID, rdata(lc).TblTkPlate)
                Next
            End If
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try
        If ret <> 0 Then _succeeded = False

        If AutoAccess = True Then Close()

        Return ret
    End Function
    '*********************************************************
    '* テーブル名 : TkPlateCtrl
    '* Function   : WriteTkPlateAll
    '* Description: TkPlateCtrl テーブルへの全レコード書込
    '* Argument   : (I)wdata: 入力データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Public Function WriteTkPlateAll(ByVal wdata() As FileFormat.TkPlateCtrlxStructure) As Integer

        ' Follows the same flow as WriteTblTkPlateAll, but against TkPlateCtrl and TkPlate. It
        ' does not resolve DBname, so it writes to whichever database is currently named.
        Dim sql As String, ret As Integer = 0

        If AutoAccess = True Then Open()

        CreateTkPlateCtrlTable()
        CreateTkPlateTable()
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close()
            Return ret
        End If

        sql = "INSERT INTO TkPlateCtrl("
        sql = sql & "TblID,"
        sql = sql & "TableName,"
        sql = sql & "UseFlag)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@TableName,"
        sql = sql & "@UseFlag)"

        Try

            For lc As Integer = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", Data.DbType.Int16).Value = lc
                _command.Parameters.Add("@TableName", Data.DbType.String).Value = wdata(lc).TableName
                _command.Parameters.Add("@UseFlag", Data.DbType.String).Value = wdata(lc).UseFlag

                _command.CommandText = sql
                ret = _command.ExecuteNonQuery
                If ret > 0 Then ret = 0

                ret = WriteTkPlates(lc, wdata(lc).TblTkPlate)
            Next
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try

        If ret <> 0 Then _succeeded = False

        If AutoAccess = True Then Close()

        ' Only a successful write runs UpdateJobInfo and WriteArrays(True), and both run after
        ' Close. Any nonzero status skips them.
        If ret = 0 Then
            UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ret
    End Function
    '*********************************************************
    '* テーブル名 : TkPlateCtrl
    '* Function   : ReadTkPlateAll
    '* Description: TkPlateCtrl テーブルの全レコード読込
    '* Argument   : (O)rdata: 読込データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Public Function ReadTkPlateAll(ByRef rdata() As FileFormat.TkPlateCtrlxStructure) As Integer

        ' Mirrors ReadTblTkPlateAll for TkPlateCtrl and TkPlate, reading rows through
        ' ReadTkPlates. It has no DBname fallback, and it returns the same built-in single entry
        ' when the control table is empty.
        If AutoAccess = True Then Open()

        Dim sql As String, ret As Integer, count As Integer
        Dim reader As SQLiteDataReader
        Dim lc As Integer

        count = GetRecordNumber("TkPlateCtrl", "")
        If count < 1 Then
            If AutoAccess = True Then Close()
            ReDim rdata(1)

            rdata(1) = New FileFormat.TkPlateCtrlxStructure
            rdata(1).TableName = "機械式鉄筋定着形状テーブル"
            rdata(1).TblID = 1
            rdata(1).UseFlag = "1"
            ReDim rdata(1).TblTkPlate(9)
            rdata(1).TblTkPlate = DefaultDataSet.TkPlatexDefaults()
            Return 0
        End If
        ReDim rdata(count)
        For lc = 1 To count
            rdata(lc) = New FileFormat.TkPlateCtrlxStructure
        Next

        sql = "Select * FROM TkPlateCtrl"
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do
                For lc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(lc) = True Then Continue For
                    Select Case reader.GetName(lc)
                        Case "TblID" : rdata(count).TblID = CType(reader.Item("TblID"), Integer)
                        Case "TableName" : rdata(count).TableName = CType(reader.Item("TableName"), String)
                        Case "UseFlag" : rdata(count).UseFlag = CType(reader.Item("UseFlag"), String)
                    End Select
                Next
                count = count + 1
            Loop
            reader.Close()
            If count < 2 Then
                ret = &H2710
            Else
                ret = 0
                For lc = 1 To count - 1
                    ret = ReadTkPlates(rdata(lc).TblID, rdata(lc).TblTkPlate)
                Next
            End If
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try
        If ret <> 0 Then _succeeded = False

        If AutoAccess = True Then Close()

        Return ret
    End Function
    '*********************************************************
    '* テーブル名 : TblTkPlateCtrl
    '* Function   : CreateTblTkPlateCtrlTable
    '* Description: TblTkPlateCtrl テーブル作成
    '* Argument   : none
    '* Retrun     : True, False
    '*********************************************************
    Private Function CreateTblTkPlateCtrlTable() As Boolean

        ' Creates TblTkPlateCtrl if it is absent. The function name serves as the return value: it
        ' is set to True first and becomes False only if the statement throws.
        Dim sql As String

        CreateTblTkPlateCtrlTable = True

        sql = "CREATE TABLE  If Not EXISTS TblTkPlateCtrl( "
        sql = sql & "TblID Integer(4) Primary Key,"
        sql = sql & "TableName TEXT(50) ,"
        sql = sql & "UseFlag TEXT(1) )"

        Try
            _command.CommandText = sql
            ' A negative result from the CREATE statement calls ClearTable with an empty name, as
            ' the wall control table does.
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("")
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '*********************************************************
    '* テーブル名 : TblTkPlate
    '* Function   : CreateTblTkPlateTable
    '* Description: TblTkPlate テーブル作成
    '* Argument   : none
    '* Retrun     : True, False
    '*********************************************************
    Private Function CreateTblTkPlateTable() As Boolean

        ' Creates TblTkPlate if it is absent. Its composite key on TblID and ID rejects a second
        ' insert with the same entry and row numbers unless those rows were removed first.
        Dim sql As String
        CreateTblTkPlateTable = True
        sql = "CREATE TABLE  If Not EXISTS TblTkPlate( "
        sql = sql & "TblID Integer(4),"
        sql = sql & "ID Integer(4),"
        sql = sql & "Kei REAL ,"
        sql = sql & "R1 REAL ,"
        sql = sql & "B REAL ,"
        sql = sql & "C REAL ,"
        sql = sql & "t REAL ,"
        sql = sql & "SL REAL ,"
        sql = sql & "SNL REAL ,"
        sql = sql & "TL REAL ,"
        sql = sql & "TNL REAL ,"
        sql = sql & "Primary Key(TblID,ID))"

        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("TblTkPlate")
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '*********************************************************
    '* テーブル名 : TkPlateCtrl
    '* Function   : CreateTkPlateCtrlTable
    '* Description: TkPlateCtrl テーブル作成
    '* Argument   : none
    '* Retrun     : True, False
    '*********************************************************
    Private Function CreateTkPlateCtrlTable() As Boolean

        ' Builds the same layout as TblTkPlateCtrl under the name TkPlateCtrl, for use by
        ' WriteTkPlateAll and ReadTkPlateAll.
        Dim sql As String

        CreateTkPlateCtrlTable = True

        sql = "CREATE TABLE  If Not EXISTS TkPlateCtrl( "
        sql = sql & "TblID Integer(4) Primary Key,"
        sql = sql & "TableName TEXT(50) ,"
        sql = sql & "UseFlag TEXT(1) )"

        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("")
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '*********************************************************
    '* テーブル名 : TkPlate
    '* Function   : CreateTkPlateTable
    '* Description: TkPlate テーブル作成
    '* Argument   : none
    '* Retrun     : True, False
    '*********************************************************
    Private Function CreateTkPlateTable() As Boolean
        ' Builds the same columns and composite key as TblTkPlate under the name TkPlate. A
        ' negative CREATE result clears only this table.
        Dim sql As String

        CreateTkPlateTable = True

        sql = "CREATE TABLE  If Not EXISTS TkPlate( "
        sql = sql & "TblID Integer(4),"
        sql = sql & "ID Integer(4),"
        sql = sql & "Kei REAL ,"
        sql = sql & "R1 REAL ,"
        sql = sql & "B REAL ,"
        sql = sql & "C REAL ,"
        sql = sql & "t REAL ,"
        sql = sql & "SL REAL ,"
        sql = sql & "SNL REAL ,"
        sql = sql & "TL REAL ,"
        sql = sql & "TNL REAL ,"
        sql = sql & "Primary Key(TblID,ID))"

        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("TkPlate")
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '*********************************************************
    '* テーブル名 : TblTkPlate
    '* Function   : WriteTblTkPlateRows
    '* Description: TblTkPlate テーブルへのレコード追加
    '* Argument   : (I)tblId: テーブルID, (I)wdata: 入力データ
    '* Retrun     : 0=正常終了, それ以外エラー
    '*********************************************************
    Private Function WriteTblTkPlateRows(ByVal tblId As Integer, _
                        ByVal wdata() As FileFormat.TkPlatexStructure) As Integer

        ' Inserts one TblTkPlate row per element from index 1, with the given tblId and the
        ' element's position as ID. It has no empty check of its own: an array holding only
        ' element 0 inserts nothing, and Nothing makes UBound throw inside the Try, which returns
        ' &H2710.
        Dim sql As String, ret As Integer = 0

        sql = "INSERT INTO TblTkPlate("
        sql = sql & "TblID,"
        sql = sql & "ID,"
        sql = sql & "Kei,"
        sql = sql & "R1,"
        sql = sql & "B,"
        sql = sql & "C,"
        sql = sql & "t,"
        sql = sql & "SL,"
        sql = sql & "SNL,"
        sql = sql & "TL,"
        sql = sql & "TNL)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@ID,"
        sql = sql & "@Kei,"
        sql = sql & "@R1,"
        sql = sql & "@B,"
        sql = sql & "@C,"
        sql = sql & "@t,"
        sql = sql & "@SL,"
        sql = sql & "@SNL,"
        sql = sql & "@TL,"
        sql = sql & "@TNL)"

        Try

            For idx As Integer = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", Data.DbType.Int16).Value = tblId
                _command.Parameters.Add("@ID", Data.DbType.Int16).Value = idx
                ' Field names differ from column names here: Designation is stored as Kei, Width
                ' as B and Thickness as t. Any reader must map them back the same way.
                _command.Parameters.Add("@Kei", Data.DbType.Double).Value = wdata(idx).Designation
                _command.Parameters.Add("@R1", Data.DbType.Double).Value = wdata(idx).R1
                _command.Parameters.Add("@B", Data.DbType.Double).Value = wdata(idx).Width
                _command.Parameters.Add("@C", Data.DbType.Double).Value = wdata(idx).C
                _command.Parameters.Add("@t", Data.DbType.Double).Value = wdata(idx).Thickness
                _command.Parameters.Add("@SL", Data.DbType.Double).Value = wdata(idx).SL
                _command.Parameters.Add("@SNL", Data.DbType.Double).Value = wdata(idx).SNL
                _command.Parameters.Add("@TL", Data.DbType.Double).Value = wdata(idx).TL
                _command.Parameters.Add("@TNL", Data.DbType.Double).Value = wdata(idx).TNL

                _command.CommandText = sql
                ' Positive row counts are mapped to 0. A failing row ends the loop, so later rows
                ' are not attempted.
                ret = _command.ExecuteNonQuery
                If ret > 0 Then ret = 0
            Next
        Catch exDB As SQLiteException            'SQLite Exception
            ret = exDB.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = &H2710
        End Try

        Return ret
    End Function
End Class
End Namespace
