' Reads and writes several SQLite tables for the Database class: per-axis hide flags (DWTHIDE),
' two tables that share one range-record layout (KEI401 and KEI402), per-level connection text
' (KEI301), and two node tables (KEITORI and KEINODE). Every Read and Write method runs its SQL
' through the shared _command object. Each one opens and closes the connection itself only when
' AutoAccess is set. Each returns 0 on success, a SQLiteException error code, or 10000 for other
' failures, and clears _succeeded on failure. Writers run CREATE TABLE IF NOT EXISTS and then bind
' parameters row by row from 1-based arrays whose element 0 is never written. Readers size their
' output from GetRecordNumber, then fill entries from a SELECT * reader by matching column names.
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    ''' <summary>梁間隠蔽方向データ取得(DWTHIDE)</summary><param name="Xnum">梁間軸数</param><param name="Ynum">桁行軸数</param><param name="Znum">層数</param><param name="rdata">取得データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadDWTHIDE(ByVal Xnum As Integer, ByVal Ynum As Integer, ByVal Znum As Integer, ByRef rdata As FileFormat.DWTHIDExStructure) As Integer
        Dim fieldIndex As Integer
        Dim reccnt As Integer
        Dim xyzflg As Integer
        Dim No As Integer
        Dim Hide As Integer
        Dim sql As String
        Dim err As Integer = 0
        Dim i As Integer
        ' errdata holds all-zero flags for indices 1 to each count. The caller receives it when
        ' the table is empty or when any read error occurs, so a failed read never hands back a
        ' half-filled rdata.
        Dim errdata As New FileFormat.DWTHIDExStructure(Xnum, Ynum, Znum)


        If AutoAccess Then Open()
        Dim MyReader As SQLiteDataReader = Nothing


        For i = 1 To Xnum
            errdata.Xhide(i) = 0
        Next
        For i = 1 To Ynum
            errdata.Yhide(i) = 0
        Next
        For i = 1 To Znum
            errdata.Zhide(i) = 0
        Next

        ' A fresh structure is built on every call, so values from an earlier read never carry
        ' over into this one.
        rdata = New FileFormat.DWTHIDExStructure(Xnum, Ynum, Znum)
        reccnt = GetRecordNumber("DWTHIDE", "")
        ' An empty table is not an error: the zeroed flags are returned with code 0.
        If reccnt < 1 Then
            If AutoAccess Then Close()
            rdata = errdata
            Return 0
        End If

        sql = "SELECT * FROM DWTHIDE"


        Try

            _command.CommandText = sql
            MyReader = _command.ExecuteReader
            ' reccnt is reused as a 1-based row counter and ends at rows read plus one. A value
            ' below 2 after the loop means no row was read even though rows were counted, and that
            ' case is reported as 10000.
            reccnt = 1
            Do While True
                MyReader.Read()
                If MyReader.HasRows = False Then Exit Do

                ' Columns are handled in the order the reader returns them. SELECT * follows the
                ' declared order XYZ, No, JikuHide, so the direction and number are known before
                ' the flag is stored. xyzflg and No are not reset per row, so a NULL in either
                ' column reuses the previous row's value.
                For fieldIndex = 0 To MyReader.FieldCount - 1
                    If MyReader.IsDBNull(fieldIndex) = False Then
                        Dim fieldname As String = MyReader.GetName(fieldIndex)

                        Select Case fieldname
                            Case "XYZ"
                                If CType(MyReader("XYZ"), String) = "X" Then
                                    xyzflg = 1
                                ElseIf CType(MyReader("XYZ"), String) = "Y" Then
                                    xyzflg = 2
                                Else
                                    ' Any direction text other than X or Y, including Z, routes
                                    ' the flag to Zhide.
                                    xyzflg = 3
                                End If
                            Case "No"
                                No = CType(MyReader("No"), Integer)
                            Case "JikuHide"
                                ' Example: a row ("Y", 3, 1) sets xyzflg to 2 and No to 3, so
                                ' Yhide(3) becomes 1.
                                If xyzflg = 1 Then
                                    rdata.Xhide(No) = CType(MyReader("JikuHide"), Integer)
                                ElseIf xyzflg = 2 Then
                                    rdata.Yhide(No) = CType(MyReader("JikuHide"), Integer)
                                Else
                                    rdata.Zhide(No) = CType(MyReader("JikuHide"), Integer)
                                End If
                        End Select
                    End If
                Next
                reccnt = reccnt + 1
            Loop
            If reccnt < 2 Then
                err = 10000
            End If

            MyReader.Close()
        Catch SQexcept As SQLiteException
            err = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            err = 10000
            _succeeded = False
        Finally
            ' Releases the reader when an exception skipped the normal Close above.
            If MyReader IsNot Nothing AndAlso Not MyReader.IsClosed Then MyReader.Close()
        End Try


        If AutoAccess Then Close()
        ' On any nonzero code, the partially filled rdata is replaced with the zeroed fallback.
        If err <> 0 Then
            rdata = errdata
        End If
        Return err
    End Function

    ''' <summary>
    ''' The composite primary key on (XYZ, No) lets each axis number hold one flag per direction.
    ''' Inserting a second row for the same pair would fail.
    ''' </summary>
    Private Function CreateDwthideTable() As Boolean

        Dim sql As String
        Dim success As Boolean
        success = True


        sql = "CREATE TABLE  IF NOT EXISTS DWTHIDE( "
        sql = sql & "XYZ TEXT(1),"
        sql = sql & "No INTEGER(3),"
        sql = sql & "JikuHide INTEGER(1),"
        sql = sql & "Primary Key(XYZ,No))"

        Try
            _command.CommandText = sql

            ' A negative result from ExecuteNonQuery empties the table through ClearTable. Any
            ' exception is swallowed and shows up only as a False return.
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("DWTHIDE")
            End If
        Catch exp As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>通り芯下用指定データ書込(KEI401)</summary><param name="wdata">書込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function WriteKEI401(ByVal wdata() As FileFormat.KEI401xStructure) As Integer
        ' KEI401 and KEI402 share the same schema and insert routine; only the table name differs.
        Dim ret As Integer = InsertKei401Records("KEI401", wdata)

        ' The insert routine already calls UpdateJobInfo on success. WriteArrays(True) is the
        ' extra step this public wrapper adds.
        If ret = 0 Then
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ret
    End Function

    ''' <summary>通り芯下用指定データ読込(KEI401)</summary><param name="rdata">読込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadKEI401(ByRef rdata() As FileFormat.KEI401xStructure) As Integer
        ' Reads every row with no filter. rdata comes back with element 0 unused and the rows
        ' stored from index 1 onward.
        Return SelectKei401Records("KEI401", rdata, "")
    End Function

    ''' <summary>通り芯用指定データ書込(KEI402)</summary><param name="wdata">書込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function WriteKEI402(ByVal wdata() As FileFormat.KEI401xStructure) As Integer
        Dim ret As Integer = InsertKei401Records("KEI402", wdata)

        If ret = 0 Then
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ret
    End Function

    ''' <summary>通り芯用指定データ読込(KEI402)</summary><param name="rdata">読込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadKEI402(ByRef rdata() As FileFormat.KEI401xStructure, Optional ByVal whereinfo As String = "") As Integer
        ' whereinfo is appended directly after "SELECT * FROM KEI402", so it must begin with a
        ' space and carry the WHERE keyword itself, e.g. " WHERE Kai1 = 2".
        Return SelectKei401Records("KEI402", rdata, whereinfo)
    End Function

    ''' <summary>
    ''' Builds the layout shared by KEI401 and KEI402. tname is concatenated into the SQL, so it
    ''' must be a plain table name. ID is the primary key and receives the 1-based array position on
    ''' insert.
    ''' </summary>
    Private Function CreateStructureTable(ByVal tname As String) As Boolean
        Dim cmdTEXT As String
        Dim success As Boolean = True

        cmdTEXT = "CREATE TABLE  IF NOT EXISTS " & tname & "( "
        cmdTEXT = cmdTEXT & "ID INTEGER(4) Primary Key,"
        cmdTEXT = cmdTEXT & "Sx INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Ex INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Sy INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Ey INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Kai1 INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Kai2 INTEGER(3) ,"
        cmdTEXT = cmdTEXT & "Flag TEXT(1) ,"
        cmdTEXT = cmdTEXT & "X REAL ,"
        cmdTEXT = cmdTEXT & "Y REAL ,"
        cmdTEXT = cmdTEXT & "Z REAL ,"
        cmdTEXT = cmdTEXT & "ActiveFlag INTEGER(1) )"
        Try
            _command.CommandText = cmdTEXT

            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable(tname)
            End If
        Catch exp As Exception
            success = False
        End Try

        Return success
    End Function

    Private Function InsertKei401Records(ByVal tname As String, ByVal wdata() As FileFormat.KEI401xStructure) As Integer
        Dim cmdTEXT As String
        Dim i As Integer
        Dim reccnt As Integer = 0
        If AutoAccess Then Open()

        ' The table is created before the empty check, so even an empty write leaves the table in
        ' place. The Boolean result of the create call is not checked here.
        Call CreateStructureTable(tname)

        ' UBound below 1 means only element 0 exists, and that element is never written, so 0 is
        ' returned with nothing inserted.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return reccnt
        End If

        cmdTEXT = "INSERT INTO " & tname & "("
        cmdTEXT = cmdTEXT & "ID,"
        cmdTEXT = cmdTEXT & "Sx,"
        cmdTEXT = cmdTEXT & "Ex,"
        cmdTEXT = cmdTEXT & "Sy,"
        cmdTEXT = cmdTEXT & "Ey,"
        cmdTEXT = cmdTEXT & "Kai1,"
        cmdTEXT = cmdTEXT & "Kai2,"
        cmdTEXT = cmdTEXT & "Flag,"
        cmdTEXT = cmdTEXT & "X,"
        cmdTEXT = cmdTEXT & "Y,"
        cmdTEXT = cmdTEXT & "Z,"
        cmdTEXT = cmdTEXT & "ActiveFlag)"
        cmdTEXT = cmdTEXT & " VALUES (  "
        cmdTEXT = cmdTEXT & "@ID,"
        cmdTEXT = cmdTEXT & "@Sx,"
        cmdTEXT = cmdTEXT & "@Ex,"
        cmdTEXT = cmdTEXT & "@Sy,"
        cmdTEXT = cmdTEXT & "@Ey,"
        cmdTEXT = cmdTEXT & "@Kai1,"
        cmdTEXT = cmdTEXT & "@Kai2,"
        cmdTEXT = cmdTEXT & "@Flag,"
        cmdTEXT = cmdTEXT & "@X,"
        cmdTEXT = cmdTEXT & "@Y,"
        cmdTEXT = cmdTEXT & "@Z,"
        cmdTEXT = cmdTEXT & "@ActiveFlag)"

        Try
            ' Row i of wdata is stored with ID = i, so IDs always run from 1 to UBound(wdata).
            ' Rows already present with the same ID make the INSERT throw, which ends the loop and
            ' returns the SQLite error code.
            For i = 1 To UBound(wdata)


                ' Clearing first stops each pass from adding a second set of the same parameter
                ' names to the shared _command.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                ' Axis and level values are bound as 16-bit integers, while the coordinates below
                ' are bound as doubles.
                _command.Parameters.Add("@Sx", DbType.Int16).Value = wdata(i).StartX
                _command.Parameters.Add("@Ex", DbType.Int16).Value = wdata(i).EndX
                _command.Parameters.Add("@Sy", DbType.Int16).Value = wdata(i).StartY
                _command.Parameters.Add("@Ey", DbType.Int16).Value = wdata(i).EndY
                _command.Parameters.Add("@Kai1", DbType.Int16).Value = wdata(i).Kai1
                _command.Parameters.Add("@Kai2", DbType.Int16).Value = wdata(i).Kai2
                _command.Parameters.Add("@Flag", DbType.String).Value = wdata(i).Flag
                _command.Parameters.Add("@X", DbType.Double).Value = wdata(i).X
                _command.Parameters.Add("@Y", DbType.Double).Value = wdata(i).Y
                _command.Parameters.Add("@Z", DbType.Double).Value = wdata(i).Z
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.CommandText = cmdTEXT

                ' ExecuteNonQuery returns the number of rows affected: one inserted row maps to 0
                ' and zero rows map to 10000. The code is overwritten on each pass, so the value
                ' after the loop reflects the last row inserted.
                reccnt = _command.ExecuteNonQuery

                If reccnt > 0 Then
                    reccnt = 0
                Else
                    _succeeded = False
                    reccnt = 10000
                End If
            Next i
        Catch SQexcept As SQLiteException
            reccnt = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            reccnt = 10000
            _succeeded = False
        End Try

        If AutoAccess Then Close()
        ' UpdateJobInfo runs only when the final code is 0.
        If reccnt = 0 Then
            Call UpdateJobInfo()
        End If

        Return reccnt
    End Function


    Private Function SelectKei401Records(ByVal tname As String, ByRef rdata() As FileFormat.KEI401xStructure, Optional ByVal whereinfo As String = "") As Integer

        Dim cmdTEXT As String
        Dim i As Integer
        Dim fieldIndex As Integer
        Dim reccnt As Integer
        Dim err As Integer = 0

        ' rdata is reset to a single element first, so an empty table or an early return gives the
        ' caller a one-element array instead of old data.
        ReDim rdata(0)
        If AutoAccess Then Open()

        cmdTEXT = "SELECT * FROM " & tname
        ' Both branches hand whereinfo to GetRecordNumber. Only a non-empty filter is appended to
        ' the SELECT, and it must begin with a space.
        If whereinfo = "" Then
            reccnt = GetRecordNumber(tname, "")
        Else
            reccnt = GetRecordNumber(tname, whereinfo)
            cmdTEXT = cmdTEXT & whereinfo
        End If

        If reccnt < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' The array gets reccnt+1 slots. Entries 1 to reccnt are created so that each row read has
        ' a target, and element 0 is left as declared.
        ReDim rdata(reccnt)
        For i = 1 To reccnt
            rdata(i) = New FileFormat.KEI401xStructure()
        Next

        Dim MyReader As SQLiteDataReader = Nothing
        Try

            _command.CommandText = cmdTEXT
            MyReader = _command.ExecuteReader
            ' reccnt now indexes the current row, so the k-th row read fills rdata(k). The ID
            ' column has no Case, so entries follow reader order rather than ID. If the reader
            ' returned more rows than were counted, the index would run past the array and the
            ' call would end with 10000.
            reccnt = 1
            Do While True
                MyReader.Read()
                If MyReader.HasRows = False Then Exit Do

                For fieldIndex = 0 To MyReader.FieldCount - 1
                    If MyReader.IsDBNull(fieldIndex) = False Then
                        Dim fieldname As String = MyReader.GetName(fieldIndex)

                        Select Case fieldname
                            Case "Sx"
                                rdata(reccnt).StartX = CType(MyReader("Sx"), Integer)
                            Case "Ex"
                                rdata(reccnt).EndX = CType(MyReader("Ex"), Integer)
                            Case "Sy"
                                rdata(reccnt).StartY = CType(MyReader("Sy"), Integer)
                            Case "Ey"
                                rdata(reccnt).EndY = CType(MyReader("Ey"), Integer)
                            Case "Kai1"
                                rdata(reccnt).Kai1 = CType(MyReader("Kai1"), Integer)
                            Case "Kai2"
                                rdata(reccnt).Kai2 = CType(MyReader("Kai2"), Integer)
                            Case "Flag"
                                rdata(reccnt).Flag = CType(MyReader("Flag"), String)
                            Case "X"
                                ' X, Y and Z go through Val, which turns the stored value into
                                ' text and parses a number from it.
                                rdata(reccnt).X = Val(MyReader("X"))
                            Case "Y"
                                rdata(reccnt).Y = Val(MyReader("Y"))
                            Case "Z"
                                rdata(reccnt).Z = Val(MyReader("Z"))
                            Case "ActiveFlag"
                                rdata(reccnt).ActiveFlag = CType(MyReader("ActiveFlag"), Integer)
                        End Select
                    End If
                Next
                reccnt = reccnt + 1
            Loop
            ' If no row was read although rows were counted, 10000 is returned and rdata keeps its
            ' blank entries.
            If reccnt < 2 Then
                err = 10000
            End If

            MyReader.Close()
        Catch SQexcept As SQLiteException
            err = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            err = 10000
            _succeeded = False
        Finally
            If MyReader IsNot Nothing AndAlso Not MyReader.IsClosed Then MyReader.Close()
        End Try


        If AutoAccess Then Close()

        Return err
    End Function

    ''' <summary>階の接続条件(KEI301)書込</summary><param name="wdata">書込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function WriteKEI301(ByVal wdata() As FileFormat.KEI301xStructure) As Integer
        Dim cmdTEXT As String
        Dim i As Integer
        Dim err As Integer = 0

        If AutoAccess Then Open()
        ' The KEI301 table is created before the empty check, as in the KEI401 insert.
        Call CreateKei301Table()

        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return err
        End If

        cmdTEXT = "INSERT INTO KEI301("
        cmdTEXT = cmdTEXT & "Z,"
        cmdTEXT = cmdTEXT & "ConnectZ)"
        cmdTEXT = cmdTEXT & " VALUES (  "
        cmdTEXT = cmdTEXT & "@Z,"
        cmdTEXT = cmdTEXT & "@ConnectZ)"
        Try


            For i = 1 To UBound(wdata)


                _command.Parameters.Clear()
                ' Z is the array position i, so the level numbers in the table always run from 1
                ' to UBound(wdata). ConnectZ is the only field taken from the structure.
                _command.Parameters.Add("@Z", DbType.Int16).Value = i
                _command.Parameters.Add("@ConnectZ", DbType.String).Value = wdata(i).ConnectZ
                _command.CommandText = cmdTEXT

                ' Uses the same code mapping as the other inserts: one affected row gives 0,
                ' otherwise 10000, and the last pass decides the result.
                err = _command.ExecuteNonQuery

                If err > 0 Then
                    err = 0
                Else
                    _succeeded = False
                    err = 10000
                End If
            Next i
        Catch SQexcept As SQLiteException
            err = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            err = 10000
            _succeeded = False
        End Try

        If AutoAccess Then Close()
        ' On success the job info is updated and WriteArrays(True) is called, after the connection
        ' has already been closed.
        If err = 0 Then
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return err
    End Function

    ''' <summary>階の接続条件(KEI301)取得</summary><param name="rdata">取得データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadKEI301(ByRef rdata() As FileFormat.KEI301xStructure) As Integer
        Dim cmdTEXT As String
        Dim i As Integer
        Dim fieldIndex As Integer
        Dim reccnt As Integer
        Dim Z As Integer
        Dim ConnectZ As String = String.Empty
        Dim err As Integer = 0


        ReDim rdata(0)
        If AutoAccess Then Open()
        reccnt = GetRecordNumber("KEI301", "")
        If reccnt < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' All slots from 0 to reccnt are created here, unlike in SelectKei401Records. Rows are
        ' placed by their stored Z rather than by read order, so any slot in that range can be
        ' targeted.
        ReDim rdata(reccnt)
        For i = 0 To reccnt
            rdata(i) = New FileFormat.KEI301xStructure()
        Next
        cmdTEXT = "SELECT * FROM KEI301"


        Dim MyReader As SQLiteDataReader = Nothing
        Try

            _command.CommandText = cmdTEXT
            MyReader = _command.ExecuteReader
            reccnt = 1
            Do While True
                MyReader.Read()
                If MyReader.HasRows = False Then Exit Do

                For fieldIndex = 0 To MyReader.FieldCount - 1
                    If MyReader.IsDBNull(fieldIndex) = False Then
                        Dim fieldname As String = MyReader.GetName(fieldIndex)

                        ' Z and ConnectZ are kept across rows. A NULL ConnectZ repeats the
                        ' previous row's text, and a NULL Z writes into the previous row's slot
                        ' again.
                        Select Case fieldname
                            Case "Z"
                                Z = CType(MyReader("Z"), Integer)
                            Case "ConnectZ"
                                ConnectZ = CType(MyReader("ConnectZ"), String)
                        End Select
                    End If
                Next
                ' Example: rows (1, "A") and (2, "B") give a count of 2 and set rdata(1).ConnectZ
                ' = "A" and rdata(2).ConnectZ = "B", the same positions WriteKEI301 wrote them
                ' from. A Z above the count raises an index error that is returned as 10000.
                rdata(Z).ConnectZ = ConnectZ
                reccnt = reccnt + 1
            Loop
            If reccnt < 2 Then
                err = 10000
            End If

            MyReader.Close()
        Catch SQexcept As SQLiteException
            err = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            err = 10000
            _succeeded = False
        Finally
            If MyReader IsNot Nothing AndAlso Not MyReader.IsClosed Then MyReader.Close()
        End Try

        If AutoAccess Then Close()
        Return err
    End Function

    Private Function CreateKei301Table() As Boolean

        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS KEI301( "
        sql = sql & "Z INTEGER(4) Primary Key,"
        sql = sql & "ConnectZ TEXT(1) )"
        Try
            _command.CommandText = sql

            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("KEI301")
            End If
        Catch exp As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>通り芯下用節点データ書込データ(KEITORI)</summary><param name="wdata">書込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function WriteKEITORI(ByVal wdata() As FileFormat.KEINODExStructure) As Integer
        ' This KEITORI wrapper adds WriteArrays(True) after a successful insert; WriteKEINODE
        ' below does not.
        Dim ret As Integer = InsertKeinodeRecords("KEITORI", wdata)

        If ret = 0 Then
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ret
    End Function

    ''' <summary>通り芯下用節点データ読込データ(KEITORI)</summary><param name="rdata">読込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadKEITORI(ByRef rdata() As FileFormat.KEINODExStructure) As Integer
        Return ReadNodeRecords("KEITORI", rdata, "")
    End Function

    ''' <summary>通り芯下用節点データ書込(KEINODE)</summary><param name="wdata">書込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function WriteKEINODE(ByVal wdata() As FileFormat.KEINODExStructure) As Integer
        ' On success only the insert routine's own UpdateJobInfo runs; no WriteArrays call
        ' follows.
        Return InsertKeinodeRecords("KEINODE", wdata)
    End Function

    ''' <summary>通り芯下用節点データ読込(KEINODE)</summary><param name="rdata">読込データ</param><returns>エラーコード(0=正常)</returns>
    Public Function ReadKEINODE(ByRef rdata() As FileFormat.KEINODExStructure, Optional ByVal whereinfo As String = "") As Integer
        ' whereinfo is passed unchanged to the shared node reader.
        Return ReadNodeRecords("KEINODE", rdata, whereinfo)
    End Function

    ''' <summary>
    ''' KEITORI has no GroupID column, and the insert routine builds its column list to match that
    ''' difference.
    ''' </summary>
    Private Function CreateKeitoriTable() As Boolean

        Dim sql As String
        Dim success As Boolean = True


        sql = "CREATE TABLE  IF NOT EXISTS KEITORI( "
        sql = sql & "ID INTEGER(8) Primary Key,"
        sql = sql & "VID1 INTEGER(8) ,"
        sql = sql & "VID2 INTEGER(8) ,"
        sql = sql & "HID INTEGER(8) ,"
        sql = sql & "X REAL ,"
        sql = sql & "Y REAL ,"
        sql = sql & "Z REAL )"

        Try
            _command.CommandText = sql

            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("KEITORI")
            End If
        Catch exp As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Same layout as KEITORI, plus a GroupID column.
    ''' </summary>
    Private Function CreateKeinodeTable() As Boolean

        Dim sql As String
        Dim success As Boolean = True


        sql = "CREATE TABLE  IF NOT EXISTS KEINODE( "
        sql = sql & "ID INTEGER(8) Primary Key,"
        sql = sql & "VID1 INTEGER(8) ,"
        sql = sql & "VID2 INTEGER(8) ,"
        sql = sql & "HID INTEGER(8) ,"
        sql = sql & "X REAL ,"
        sql = sql & "Y REAL ,"
        sql = sql & "Z REAL ,"
        sql = sql & "GroupID INTEGER(8) )"
        Try
            _command.CommandText = sql

            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("KEINODE")
            End If
        Catch exp As Exception
            success = False
        End Try

        Return success
    End Function

    Private Function InsertKeinodeRecords(ByVal tname As String, ByVal wdata() As FileFormat.KEINODExStructure) As Integer

        Dim cmdTEXT As String = ""
        Dim i As Integer
        Dim err As Integer = 0


        ' An array that is Nothing or holds only element 0 returns 0 before the connection is
        ' opened. No table is created in that case, unlike in the KEI401 and KEI301 writers.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            Return err
        End If

        If AutoAccess Then Open()
        ' Only "KEITORI" and "KEINODE" create a table and set the INSERT prefix. tname is compared
        ' exactly, including case.
        Select Case tname
            Case "KEITORI"
                Call CreateKeitoriTable()
                cmdTEXT = "INSERT INTO KEITORI("
            Case "KEINODE"
                Call CreateKeinodeTable()
                cmdTEXT = "INSERT INTO KEINODE("
        End Select

        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return err
        End If

        cmdTEXT = cmdTEXT & "ID,"
        cmdTEXT = cmdTEXT & "VID1,"
        cmdTEXT = cmdTEXT & "VID2,"
        cmdTEXT = cmdTEXT & "HID,"
        cmdTEXT = cmdTEXT & "X,"
        cmdTEXT = cmdTEXT & "Y,"
        ' The column list and the VALUES list are closed by the same test, so KEITORI gets seven
        ' placeholders and KEINODE gets eight.
        If tname = "KEITORI" Then
            cmdTEXT = cmdTEXT & "Z)"
        Else
            cmdTEXT = cmdTEXT & "Z,"
            cmdTEXT = cmdTEXT & "GroupID)"
        End If
        cmdTEXT = cmdTEXT & " VALUES (  "
        cmdTEXT = cmdTEXT & "@ID,"
        cmdTEXT = cmdTEXT & "@VID1,"
        cmdTEXT = cmdTEXT & "@VID2,"
        cmdTEXT = cmdTEXT & "@HID,"
        cmdTEXT = cmdTEXT & "@X,"
        cmdTEXT = cmdTEXT & "@Y,"
        If tname = "KEITORI" Then
            cmdTEXT = cmdTEXT & "@Z)"
        Else
            cmdTEXT = cmdTEXT & "@Z,"
            cmdTEXT = cmdTEXT & "@GroupID)"
        End If

        Try
            For i = 1 To UBound(wdata)


                _command.Parameters.Clear()
                ' ID comes from the structure's own ID field, not from the array position as in
                ' the KEI401 insert. Duplicate ID values in wdata therefore make the INSERT fail
                ' with a SQLite error code.
                _command.Parameters.Add("@ID", DbType.Int32).Value = wdata(i).ID
                _command.Parameters.Add("@VID1", DbType.Int32).Value = wdata(i).VerticalLinkId1
                _command.Parameters.Add("@VID2", DbType.Int32).Value = wdata(i).VerticalLinkId2
                _command.Parameters.Add("@HID", DbType.Int32).Value = wdata(i).HorizontalLinkId
                _command.Parameters.Add("@X", DbType.Double).Value = wdata(i).PosiX
                _command.Parameters.Add("@Y", DbType.Double).Value = wdata(i).PosiY
                _command.Parameters.Add("@Z", DbType.Double).Value = wdata(i).PosiZ
                ' @GroupID is bound only for KEINODE, matching the extra placeholder added above.
                If tname = "KEINODE" Then _command.Parameters.Add("@GroupID", DbType.Int32).Value = wdata(i).GroupID
                _command.CommandText = cmdTEXT

                err = _command.ExecuteNonQuery

                If err > 0 Then
                    err = 0
                Else
                    _succeeded = False
                    err = 10000
                End If
            Next i
        Catch SQexcept As SQLiteException
            err = SQexcept.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            err = 10000
            _succeeded = False
        End Try

        If AutoAccess Then Close()
        ' UpdateJobInfo runs only if the last row inserted and no exception occurred.
        If err = 0 Then
            Call UpdateJobInfo()

        End If

        Return (err)
    End Function


End Class
End Namespace
