Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "テーブルの読み込み ReadTblWallHaikin"

    Private Function ReadTblWallHaikin2(ByVal tn As Integer, ByRef TblWallHaikinx() As FileFormat.TblWallHaikinxStructure) As Integer
        Dim sqX As String
        Dim Reccount As Integer
        Dim ii As Integer
        Dim ReadSQLdr As SQLiteDataReader
        Dim Wc As String
        Dim ErrCode As Integer = 0
        Dim fieldName As String

        Dim i As Integer

        ' Resetting to a single empty slot first means the caller gets an array with no data
        ' entries whenever the count below is zero.
        ReDim TblWallHaikinx(0)
        ' tn is an Integer, so the concatenation builds a numeric filter such as " WHERE TblID=3".
        ' The same clause is reused for the count and for the select, so both cover the same rows.
        Wc = " WHERE TblID=" & tn
        ' GetRecordNumber runs on the already open connection. This method neither opens nor
        ' closes it, so _command must be usable before the call.
        Reccount = GetRecordNumber("TblWallHaikin", Wc)
        ' With no matching rows the method returns 0, the success code, and leaves the array with
        ' only slot 0.
        If Reccount < 1 Then
            Return 0
        End If
        ' ReDim with the row count gives indexes 0 to Reccount. For 3 rows that is 0..3, with
        ' entries 1..3 filled and slot 0 left empty, matching the 1-based layout used throughout
        ' this class.
        ReDim TblWallHaikinx(Reccount)
        ' Every data slot gets a fresh structure before reading, so a column that is NULL keeps
        ' that structure's default value.
        For ii = 1 To Reccount
            TblWallHaikinx(ii) = New FileFormat.TblWallHaikinxStructure
        Next
        sqX = "Select * FROM TblWallHaikin" & Wc
        Try
            _command.CommandText = sqX
            ReadSQLdr = _command.ExecuteReader
            ' Reccount is reused here as the write index and starts at 1 so the first row lands in
            ' slot 1.
            Reccount = 1
            Do
                ReadSQLdr.Read()
                If ReadSQLdr.HasRows = False Then
                    Exit Do
                End If
                For i = 0 To ReadSQLdr.FieldCount - 1
                    If ReadSQLdr.IsDBNull(i) = False Then
                        fieldName = ReadSQLdr.GetName(i)
                        ' Columns are matched by name, so their order in the table does not
                        ' matter, and columns not listed here are skipped.
                        Select Case fieldName
                            Case "Fugo"
                                TblWallHaikinx(Reccount).Fugo = ReadSQLdr.Item("Fugo")
                            Case "OIB"
                                TblWallHaikinx(Reccount).OIB = ReadSQLdr.Item("OIB")
                            Case "ATU"
                                TblWallHaikinx(Reccount).ATU = ReadSQLdr.Item("ATU")
                            Case "JYU"
                                TblWallHaikinx(Reccount).JYU = ReadSQLdr.Item("JYU")
                            Case "HTyp"
                                TblWallHaikinx(Reccount).HTyp = ReadSQLdr.Item("HTyp")
                            Case "TOTEK_KEI1"
                                ' A flat column name made of a prefix and a suffix, such as
                                ' TOTEK_KEI1, is stored into a member of a nested structure, here
                                ' TOTEK.KEI1.
                                TblWallHaikinx(Reccount).TOTEK.KEI1 = ReadSQLdr.Item("TOTEK_KEI1")
                            Case "TOTEK_KEI2"
                                TblWallHaikinx(Reccount).TOTEK.KEI2 = ReadSQLdr.Item("TOTEK_KEI2")
                            Case "TOTEK_PIT"
                                TblWallHaikinx(Reccount).TOTEK.PIT = ReadSQLdr.Item("TOTEK_PIT")
                            Case "YOTEK_KEI1"
                                TblWallHaikinx(Reccount).YOTEK.KEI1 = ReadSQLdr.Item("YOTEK_KEI1")
                            Case "YOTEK_KEI2"
                                TblWallHaikinx(Reccount).YOTEK.KEI2 = ReadSQLdr.Item("YOTEK_KEI2")
                            Case "YOTEK_PIT"
                                TblWallHaikinx(Reccount).YOTEK.PIT = ReadSQLdr.Item("YOTEK_PIT")
                            Case "TITEK_KEI1"
                                TblWallHaikinx(Reccount).TITEK.KEI1 = ReadSQLdr.Item("TITEK_KEI1")
                            Case "TITEK_KEI2"
                                TblWallHaikinx(Reccount).TITEK.KEI2 = ReadSQLdr.Item("TITEK_KEI2")
                            Case "TITEK_PIT"
                                TblWallHaikinx(Reccount).TITEK.PIT = ReadSQLdr.Item("TITEK_PIT")
                            Case "YITEK_KEI1"
                                TblWallHaikinx(Reccount).YITEK.KEI1 = ReadSQLdr.Item("YITEK_KEI1")
                            Case "YITEK_KEI2"
                                TblWallHaikinx(Reccount).YITEK.KEI2 = ReadSQLdr.Item("YITEK_KEI2")
                            Case "YITEK_PIT"
                                TblWallHaikinx(Reccount).YITEK.PIT = ReadSQLdr.Item("YITEK_PIT")
                            Case "OpenTTEK_NUM"
                                TblWallHaikinx(Reccount).OpenTTEK.NUM = ReadSQLdr.Item("OpenTTEK_NUM")
                            Case "OpenTTEK_KEI"
                                TblWallHaikinx(Reccount).OpenTTEK.KEI = ReadSQLdr.Item("OpenTTEK_KEI")
                            Case "OpenYTEK_NUM"
                                TblWallHaikinx(Reccount).OpenYTEK.NUM = ReadSQLdr.Item("OpenYTEK_NUM")
                            Case "OpenYTEK_KEI"
                                TblWallHaikinx(Reccount).OpenYTEK.KEI = ReadSQLdr.Item("OpenYTEK_KEI")
                            Case "OpenNTEK_NUM"
                                TblWallHaikinx(Reccount).OpenNTEK.NUM = ReadSQLdr.Item("OpenNTEK_NUM")
                            Case "OpenNTEK_KEI"
                                TblWallHaikinx(Reccount).OpenNTEK.KEI = ReadSQLdr.Item("OpenNTEK_KEI")
                            Case "ActiveFlag"
                                TblWallHaikinx(Reccount).ActiveFlag = ReadSQLdr.Item("ActiveFlag")
                        End Select
                    End If
                Next
                Reccount = Reccount + 1
            Loop
            ' If Reccount is still 1, no row was stored, and this is reported as 10000 even though
            ' the earlier count was positive.
            If Reccount < 2 Then
                ErrCode = 10000
            End If
            ReadSQLdr.Close()
        Catch ex As SQLiteException
            ' SQLite errors return the provider's own code, while any other exception returns
            ' 10000 and keeps its message in _lastErrorMessage.
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        Return ErrCode
    End Function

#End Region
#Region "テーブルの書き込み All"

    ''' <summary>
    ''' Writes each control entry to TblSlabHaikinCtrl and passes its TblSlabHaikin array to
    ''' InsertSlabHaikin under the same table number. It returns 0 on success, a SQLite error code,
    ''' or 10000.
    ''' </summary>
    Public Function WriteTblSlabHaikinAll(ByVal TblSlabHaikinCtrlData() As FileFormat.TblSlabHaikinCtrlxStructure) As Integer
        Dim sqX As String
        Dim i As Integer
        Dim ErrCode As Integer = 0

        ' An empty name, or one without ".sirSys", is replaced by BasicTool.TableFile before the
        ' connection is opened.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        ' With AutoAccess the method opens and closes the connection itself. Without it, the
        ' caller must already hold an open connection.
        If AutoAccess = True Then
            Call Open()
        End If

        ' Both tables are created before the input is checked, so they exist afterwards even when
        ' there is nothing to write. The return values are not used.
        Call CreateTblSlabHaikinCtrlTable()
        Call CreateTblSlabHaikinTable()

        ' Index 0 is unused, so an array whose upper bound is 0 holds no entries. It is treated
        ' like Nothing, and 0 is returned without inserting anything.
        If TblSlabHaikinCtrlData Is Nothing OrElse UBound(TblSlabHaikinCtrlData) < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return ErrCode
        End If

        sqX = "INSERT INTO TblSlabHaikinCtrl("
        sqX = sqX & "TblID,"
        sqX = sqX & "TableName,"
        sqX = sqX & "UseFlag)"
        sqX = sqX & " VALUES (  "
        sqX = sqX & "@TblID,"
        sqX = sqX & "@TableName,"
        sqX = sqX & "@UseFlag)"

        Try
            ' TblID comes from the loop position, not from the entry's own TblID, so entries are
            ' numbered 1, 2, 3 in array order. Rows are only appended, so a TblID already stored
            ' makes the INSERT raise a SQLiteException.
            For i = 1 To UBound(TblSlabHaikinCtrlData)
                ' _command is shared by every method, so the previous pass's parameters must be
                ' removed before new ones are added.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = TblSlabHaikinCtrlData(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = TblSlabHaikinCtrlData(i).UseFlag
                _command.CommandText = sqX
                ErrCode = _command.ExecuteNonQuery()
                If ErrCode > 0 Then
                    ErrCode = 0
                End If
                ' Each pass overwrites ErrCode with this call's result. The value returned is
                ' therefore the code from the InsertSlabHaikin call for the last entry, unless an
                ' exception ends the loop first.
                ErrCode = InsertSlabHaikin(i, TblSlabHaikinCtrlData(i).TblSlabHaikin)
            Next
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        ' _succeeded is only ever cleared, never set back to True here.
        If ErrCode <> 0 Then
            _succeeded = False
        End If
        ' This runs after both catch blocks, so a connection opened by this method is closed on
        ' failure as well.
        If AutoAccess = True Then
            Call Close()
        End If
        Return ErrCode

    End Function

#End Region ' ReadTblSlabHaikin
#Region "読み込み"

    ' TblSlabHaikin　テーブルの全読み出し
    Public Function ReadTblSlabHaikinAll(ByRef TblSlabHaikinCtrlData() As FileFormat.TblSlabHaikinCtrlxStructure) As Integer
        Dim sqX As String
        Dim i, ii As Integer
        Dim ReadSQLdr As SQLiteDataReader
        Dim ReadData As String
        Dim ErrCode As Integer
        ' This array receives the defaults from DefaultDataSet.BuildSlabHaikinTables. It is what
        ' the caller gets when the control table is empty or reading fails.
        Dim BkTblSlabHaikinCtrl(1) As FileFormat.TblSlabHaikinCtrlxStructure

        ReDim TblSlabHaikinCtrlData(0)
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then
            Call Open()
        End If
        ErrCode = 0

        ' The defaults are built before counting, so they are ready for both fallback paths below.
        BkTblSlabHaikinCtrl = DefaultDataSet.BuildSlabHaikinTables()

        ' An empty filter counts every row of the control table.
        i = GetRecordNumber("TblSlabHaikinCtrl", "")
        If i < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If

            ReDim TblSlabHaikinCtrlData(1)
            ' The assignment replaces the array reference, so the caller receives the default
            ' array itself rather than the one just ReDimmed.
            TblSlabHaikinCtrlData = BkTblSlabHaikinCtrl

            Return 0
        End If
        ReDim TblSlabHaikinCtrlData(i)

        For ii = 1 To i
            TblSlabHaikinCtrlData(ii) = New FileFormat.TblSlabHaikinCtrlxStructure
        Next

        sqX = "Select * FROM TblSlabHaikinCtrl"

        Try
            _command.CommandText = sqX
            ReadSQLdr = _command.ExecuteReader
            ' i is the write index for control rows, starting at slot 1.
            i = 1
            Do
                ReadSQLdr.Read()
                If ReadSQLdr.HasRows = False Then
                    Exit Do
                End If
                For ii = 0 To ReadSQLdr.FieldCount - 1
                    If ReadSQLdr.IsDBNull(ii) = False Then
                        ReadData = ReadSQLdr.GetName(ii)

                        Select Case ReadData
                            Case "TblID"
                                TblSlabHaikinCtrlData(i).TblID = ReadSQLdr.Item("TblID")
                            Case "TableName"
                                TblSlabHaikinCtrlData(i).TableName = ReadSQLdr.Item("TableName")
                            Case "UseFlag"
                                TblSlabHaikinCtrlData(i).UseFlag = ReadSQLdr.Item("UseFlag")
                        End Select
                    End If

                Next
                i = i + 1
            Loop
            ReadSQLdr.Close()
            ' After the loop, i minus 1 is the number of control rows stored. For example, 2 rows
            ' leave i at 3, and the loop below runs for 1 and 2.
            If i < 2 Then
                ErrCode = 10000
            Else
                ErrCode = 0
                For ii = 1 To i - 1
                    ' Slab records are read by the TblID stored in each row, not by position, into
                    ' that entry's own TblSlabHaikin. ErrCode keeps only the last call's result.
                    ErrCode = ReadSlabHaikinRecords(TblSlabHaikinCtrlData(ii).TblID, TblSlabHaikinCtrlData(ii).TblSlabHaikin)
                Next
            End If
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Call Close()
        End If
        ' Any non-zero code discards everything read and substitutes the defaults. This includes a
        ' code from reading one table's records. It happens after Close, so the fallback does not
        ' need the connection.
        If ErrCode <> 0 Then
            ReDim TblSlabHaikinCtrlData(1)
            TblSlabHaikinCtrlData = BkTblSlabHaikinCtrl
        End If
        Return ErrCode

    End Function


    ''' <summary>
    ''' Returns in TblSlabHaikin the slab records of the first control entry whose UseFlag is "1".
    ''' They come from the database when TblSlabHaikinCtrl has rows, and otherwise from the first
    ''' default entry.
    ''' </summary>
    Public Function ReadTblSlabHaikin(ByRef TblSlabHaikin() As FileFormat.TblSlabHaikinxStructure) As Integer
        Dim sqX As String
        Dim i, ii As Integer
        Dim ReadSQLdr As SQLiteDataReader
        Dim ReadData As String
        Dim ErrCode As Integer
        Dim TblSlabHaikinCtrlData() As FileFormat.TblSlabHaikinCtrlxStructure
        Dim BkTblSlabHaikinCtrl(1) As FileFormat.TblSlabHaikinCtrlxStructure

        ReDim TblSlabHaikinCtrlData(0)

        ReDim TblSlabHaikin(0)
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess = True Then
            Call Open()
        End If
        ErrCode = 0

        BkTblSlabHaikinCtrl = DefaultDataSet.BuildSlabHaikinTables()

        i = GetRecordNumber("TblSlabHaikinCtrl", "")
        If i < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If

            ReDim TblSlabHaikinCtrlData(1)
            TblSlabHaikinCtrlData = BkTblSlabHaikinCtrl

            ' Only the first default entry is examined. If its UseFlag is not "1", TblSlabHaikin
            ' stays the single empty slot set at the start.
            For ii = 1 To 1
                If TblSlabHaikinCtrlData(ii).UseFlag = "1" Then
                    ' The target is sized to the default array's upper bound. Elements 1..n are
                    ' each taken through Clone instead of assigning the whole array.
                    ReDim TblSlabHaikin(UBound(TblSlabHaikinCtrlData(ii).TblSlabHaikin))
                    For i = 1 To UBound(TblSlabHaikinCtrlData(ii).TblSlabHaikin)
                        TblSlabHaikin(i) = TblSlabHaikinCtrlData(ii).TblSlabHaikin(i).Clone
                    Next
                    Exit For
                End If
            Next

            Return 0
        End If
        ReDim TblSlabHaikinCtrlData(i)

        For ii = 1 To i
            TblSlabHaikinCtrlData(ii) = New FileFormat.TblSlabHaikinCtrlxStructure
        Next

        sqX = "Select * FROM TblSlabHaikinCtrl"

        Try
            _command.CommandText = sqX
            ReadSQLdr = _command.ExecuteReader
            i = 1
            Do
                ReadSQLdr.Read()
                If ReadSQLdr.HasRows = False Then
                    Exit Do
                End If
                For ii = 0 To ReadSQLdr.FieldCount - 1
                    If ReadSQLdr.IsDBNull(ii) = False Then
                        ReadData = ReadSQLdr.GetName(ii)

                        Select Case ReadData
                            Case "TblID"
                                TblSlabHaikinCtrlData(i).TblID = ReadSQLdr.Item("TblID")
                            Case "TableName"
                                TblSlabHaikinCtrlData(i).TableName = ReadSQLdr.Item("TableName")
                            Case "UseFlag"
                                TblSlabHaikinCtrlData(i).UseFlag = ReadSQLdr.Item("UseFlag")
                        End Select
                    End If

                Next
                i = i + 1
            Loop
            ReadSQLdr.Close()
            If i < 2 Then
                ErrCode = 10000
            Else
                ErrCode = 0

                ' Control rows are checked in reader order, and the first one whose UseFlag is "1"
                ' is used. If none has that flag, ErrCode stays 0 and TblSlabHaikin stays empty.
                For ii = 1 To i - 1
                    If TblSlabHaikinCtrlData(ii).UseFlag = "1" Then
                        ' ReadSlabHaikinRecords fills the caller's array directly and selects rows
                        ' by the stored TblID.
                        ErrCode = ReadSlabHaikinRecords(TblSlabHaikinCtrlData(ii).TblID, TblSlabHaikin)

                        Exit For
                    End If
                Next
            End If
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Call Close()
        End If
        ' On failure, the same default selection as the empty-table path replaces whatever was
        ' read, including records of a partly successful read.
        If ErrCode <> 0 Then
            ReDim TblSlabHaikinCtrlData(1)
            TblSlabHaikinCtrlData = BkTblSlabHaikinCtrl

            For ii = 1 To 1
                If TblSlabHaikinCtrlData(ii).UseFlag = "1" Then
                    ReDim TblSlabHaikin(UBound(TblSlabHaikinCtrlData(ii).TblSlabHaikin))
                    For i = 1 To UBound(TblSlabHaikinCtrlData(ii).TblSlabHaikin)
                        TblSlabHaikin(i) = TblSlabHaikinCtrlData(ii).TblSlabHaikin(i).Clone
                    Next
                    Exit For
                End If
            Next
        End If
        Return ErrCode

    End Function

#End Region
#Region "TblDeta テーブル作成"
    ''' <summary>
    ''' Creates the control table when it is missing. TblID is the only primary key, so each table
    ''' number can appear in just one row.
    ''' </summary>
    Private Function CreateTblSlabHaikinCtrlTable() As Boolean
        Dim okF As Boolean = True
        Dim sqX As String

        sqX = "CREATE TABLE  If Not EXISTS TblSlabHaikinCtrl( "
        sqX = sqX & "TblID Integer(4) Primary Key,"
        sqX = sqX & "TableName TEXT(50) ,"
        sqX = sqX & "UseFlag TEXT(1) )"

        Try
            _command.CommandText = sqX
            ' ClearTable is reached only when ExecuteNonQuery reports a negative result. A thrown
            ' exception returns False, and its message is not kept.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("")
            End If

        Catch ex As Exception
            okF = False
        End Try

        Return okF
    End Function

    ''' <summary>
    ''' Creates the slab record table when it is missing. The records belonging to one control entry
    ''' share its TblID.
    ''' </summary>
    Private Function CreateTblSlabHaikinTable() As Boolean
        Dim okF As Boolean = True
        Dim sqX As String

        sqX = "CREATE TABLE  If Not EXISTS TblSlabHaikin( "
        sqX = sqX & "TblID Integer(4),"
        sqX = sqX & "ID Integer(4),"
        sqX = sqX & "Fugo TEXT(32) ,"
        sqX = sqX & "SYU TEXT(1) ,"
        sqX = sqX & "ATU REAL ,"
        sqX = sqX & "JYU REAL(8) ,"
        sqX = sqX & "HTyp TEXT(1) ,"
        sqX = sqX & "HOKO TEXT(1) ,"
        ' Each prefix carries a KEI1/KEI2 pair stored as short text and a PIT value stored as
        ' REAL. The same triplet repeats for every prefix down to SAYDTEK.
        sqX = sqX & "MEUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MEUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MEUTEK_PIT REAL ,"
        sqX = sqX & "MEDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MEDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MEDTEK_PIT REAL ,"
        sqX = sqX & "MCUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MCUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MCUTEK_PIT REAL ,"
        sqX = sqX & "MCDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MCDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MCDTEK_PIT REAL ,"
        sqX = sqX & "MAXUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MAXUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MAXUTEK_PIT REAL ,"
        sqX = sqX & "MAXDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "MAXDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "MAXDTEK_PIT REAL ,"
        sqX = sqX & "SEUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SEUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SEUTEK_PIT REAL ,"
        sqX = sqX & "SEDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SEDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SEDTEK_PIT REAL ,"
        sqX = sqX & "SCUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SCUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SCUTEK_PIT REAL ,"
        sqX = sqX & "SCDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SCDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SCDTEK_PIT REAL ,"
        sqX = sqX & "SAYUTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SAYUTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SAYUTEK_PIT REAL ,"
        sqX = sqX & "SAYDTEK_KEI1 TEXT(3) ,"
        sqX = sqX & "SAYDTEK_KEI2 TEXT(3) ,"
        sqX = sqX & "SAYDTEK_PIT REAL ,"
        sqX = sqX & "HN1ATU REAL ,"
        sqX = sqX & "HN1LNG REAL ,"
        sqX = sqX & "HN2ATU REAL ,"
        sqX = sqX & "HN2LNG REAL ,"
        sqX = sqX & "ActiveFlag Integer(1),"
        ' The composite key lets one TblID hold many rows while an ID appears only once within it.
        ' Inserting the same pair twice raises a SQLiteException.
        sqX = sqX & "Primary Key(TblID,ID))"
        Try
            _command.CommandText = sqX
            ' Unlike the control table, this call passes the table's own name to ClearTable. Any
            ' exception is reported only as a False return.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("TblSlabHaikin")
            End If

        Catch ex As Exception
            okF = False
        End Try

        Return okF
    End Function

#End Region

End Class
End Namespace
