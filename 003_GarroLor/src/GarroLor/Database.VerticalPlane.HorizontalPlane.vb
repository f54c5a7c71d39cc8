' Reads and writes SQLite tables for the Database class: node records, vertical planes, horizontal
' planes and KTSPTL rows. All methods share the class's _command object and its AutoAccess,
' _succeeded and _lastErrorMessage state. When AutoAccess is set, each public method opens the
' connection at the start and closes it on every exit path, so callers that leave AutoAccess off
' must open and close it themselves. Readers ask GetRecordNumber for a count, size a one-based
' array from it, then fill each row column by column by name. Writers create the table if needed
' and bind one row of parameters at a time; on full success they call UpdateJobInfo and
' WriteArrays(True). Results are 0 for success, 10000 for a generic failure, or the
' SQLiteException error code, and Option Strict Off lets reader values typed as Object be assigned
' straight into structure fields.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database

    'SQLiteクラスの参照

    Private Function ReadNodeRecords(ByVal TableName As String, ByRef Data() As KEINODExStructure, Optional ByVal WhereInfo As String = "") As Integer
        ' Fills Data from TableName, optionally filtered by WhereInfo, and returns 0, 10000 or an
        ' SQLite error code. The table name and WhereInfo are pasted directly into the SQL text,
        ' so WhereInfo must carry its own leading space, as in " WHERE ID > 3". The same WhereInfo
        ' is also given to GetRecordNumber, so the count and the query see the same filter.
        Dim i, n As Integer
        Dim szSQL As String
        Dim di As SQLiteDataReader = Nothing
        Dim ret, cnt As Integer

        ret = 0
        If AutoAccess Then Call Open()

        '指定データ件数取得 
        If WhereInfo = "" Then
            cnt = GetRecordNumber(TableName, "")
            szSQL = "SELECT * FROM " & TableName
        Else
            cnt = GetRecordNumber(TableName, WhereInfo)
            szSQL = "SELECT * FROM " & TableName & WhereInfo
        End If
        ' With no matching rows the caller still gets a valid array holding only slot 0, and the
        ' return is 0, not an error.
        If cnt < 1 Then
            If AutoAccess Then Call Close()
            ReDim Data(0)
            Return 0
        End If

        ' The array is one-based: for cnt = 3 it gets indices 0 to 3, rows go into 1 to 3, and
        ' slot 0 keeps the array default.
        ReDim Data(cnt)
        For n = 1 To cnt
            Data(n) = New KEINODExStructure
        Next

        Try
            _command.CommandText = szSQL

            'データを取得 
            di = _command.ExecuteReader()

            ' n is the slot for the next row. It relies on the query returning no more rows than
            ' the earlier count, since only slots 1 to cnt exist.
            n = 1
            Do
                di.Read()
                If di.HasRows = False Then Exit Do
                For i = 0 To di.FieldCount - 1
                    ' NULL columns are skipped, leaving that field at the value the fresh
                    ' structure was created with.
                    If di.IsDBNull(i) = False Then
                        ' Rows from KEITORI are mapped without GroupID, while every other table
                        ' also copies GroupID. Columns not named in the cases are ignored.
                        If TableName = "KEITORI" Then
                            'カラムの名称を取得 
                            Dim colNam As String = di.GetName(i)
                            Select Case colNam
                                Case "ID"
                                    Data(n).ID = di("ID")
                                Case "VID1"
                                    Data(n).VerticalLinkId1 = di("VID1")
                                Case "VID2"
                                    Data(n).VerticalLinkId2 = di("VID2")
                                Case "HID"
                                    Data(n).HorizontalLinkId = di("HID")
                                Case "X"
                                    ' Val converts the coordinate through its text form, so
                                    ' non-numeric text gives 0 instead of raising.
                                    Data(n).PosiX = Val(di("X"))
                                Case "Y"
                                    Data(n).PosiY = Val(di("Y"))
                                Case "Z"
                                    Data(n).PosiZ = Val(di("Z"))
                            End Select
                        Else
                            'カラムの名称を取得 
                            Dim colNam As String = di.GetName(i)
                            Select Case colNam
                                Case "ID"
                                    Data(n).ID = di("ID")
                                Case "VID1"
                                    Data(n).VerticalLinkId1 = di("VID1")
                                Case "VID2"
                                    Data(n).VerticalLinkId2 = di("VID2")
                                Case "HID"
                                    Data(n).HorizontalLinkId = di("HID")
                                Case "X"
                                    Data(n).PosiX = Val(di("X"))
                                Case "Y"
                                    Data(n).PosiY = Val(di("Y"))
                                Case "Z"
                                    Data(n).PosiZ = Val(di("Z"))
                                Case "GroupID"
                                    Data(n).GroupID = di("GroupID")
                            End Select
                        End If
                    End If
                Next
                n += 1
            Loop

            ' If the count said rows existed but none were read, the call is treated as a failure.
            If n < 2 Then ret = 10000

            'データリーダーをクローズ 
            di.Close()

        Catch se As SQLiteException
            ' SQLite failures return the library's error code, while other exceptions store their
            ' message in _lastErrorMessage and return 10000. Both mark _succeeded False.
            ret = se.ErrorCode
            _succeeded = False
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
            Exit Try
        Finally
            ' Closes the reader when an exception skipped the Close call above, so it is not left
            ' open.
            If di IsNot Nothing AndAlso Not di.IsClosed Then di.Close()
        End Try

        ' Closing after the Try matches the Open at the top on every path that gets past the early
        ' empty return.
        If AutoAccess Then Call Close()

        Return ret
    End Function

    ''' <summary>
    ''' 垂直面指定テーブルIO
    ''' </summary>
    ''' <param name="wDATA"></param>
    ''' <returns></returns>
    Public Function WriteVerticalPlane(ByVal wDATA() As VerticalPlanexStructure) As Integer
        ' Writes slots 1 to UBound of wDATA into VerticalPlane using INSERT OR REPLACE; because
        ' VID is the primary key, a row whose VID already exists overwrites the stored one. Slot 0
        ' is never written.
        Dim szSQL As String
        Dim ret As Integer

        ret = 0

        If AutoAccess Then Call Open()

        'テーブルの存在を確認し、なかったら定義する
        Call CreateVerticalPlaneTable()

        ' The table is created before the empty checks, so even a call with no data leaves the
        ' table in place. Nothing, or an array with only slot 0, returns 0 without writing.
        If wDATA Is Nothing Then
            If AutoAccess Then Call Close()
            Return ret
        End If
        If UBound(wDATA) < 1 Then
            If AutoAccess Then Call Close()
            Return ret
        End If

        szSQL = "INSERT  OR REPLACE INTO VerticalPlane("
        szSQL = szSQL & "VID,"
        szSQL = szSQL & "Syu,"
        szSQL = szSQL & "Tno,"
        szSQL = szSQL & "Tname,"
        szSQL = szSQL & "Kai1,"
        szSQL = szSQL & "Kai2)"
        szSQL = szSQL & " VALUES (  "
        szSQL = szSQL & "@VID,"
        szSQL = szSQL & "@Syu,"
        szSQL = szSQL & "@Tno,"
        szSQL = szSQL & "@Tname,"
        szSQL = szSQL & "@Kai1,"
        szSQL = szSQL & "@Kai2)"

        Try

            For n = 1 To UBound(wDATA)

                ' Parameters.Add appends, so the collection is cleared for each row; otherwise the
                ' second row would carry two parameters of each name.
                _command.Parameters.Clear()

                _command.Parameters.Add("@VID", DbType.Int32).Value = wDATA(n).VID
                _command.Parameters.Add("@Syu", DbType.Int16).Value = wDATA(n).Syu
                _command.Parameters.Add("@Tno", DbType.Int32).Value = wDATA(n).Tno
                _command.Parameters.Add("@Tname", DbType.String).Value = wDATA(n).Tname
                _command.Parameters.Add("@Kai1", DbType.Int32).Value = wDATA(n).Kai1
                _command.Parameters.Add("@Kai2", DbType.Int32).Value = wDATA(n).Kai2

                _command.CommandText = szSQL
                'SQL文実行 
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                Else
                    ret = 10000
                End If
            Next n

        Catch se As SQLiteException
            ret = se.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            Exit Try
        End Try

        ' This check is where a write failure sets _succeeded False, covering both the zero-row
        ' count and the catch branches.
        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Call Close()

        ' UpdateJobInfo and WriteArrays(True) run only after a full success, and only once the
        ' connection has been closed under AutoAccess.
        If ret = 0 Then
            'DBの更新日付を書き換える
            Call UpdateJobInfo()
            'フォルダー保存初期情報テーブルへ書き込む
            Call WriteArrays(True)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads VerticalPlane into rDATA, one-based like ReadNodeRecords, and returns 0, 10000 or an
    ''' SQLite error code. rDATA is reset to a single slot first, so the caller's previous contents
    ''' are dropped even when the count is zero.
    ''' </summary>
    Public Function ReadVerticalPlane(ByRef rDATA() As VerticalPlanexStructure, Optional ByVal whereinfo As String = "") As Integer
        Dim i, recCount As Integer
        Dim szSQL As String
        Dim rdr As SQLiteDataReader
        Dim ret As Integer

        ret = 0
        ReDim rDATA(0)

        If AutoAccess Then Call Open()

        'レコード数を取得
        szSQL = "SELECT * FROM VerticalPlane"
        If whereinfo = "" Then
            recCount = GetRecordNumber("VerticalPlane", "")
        Else
            recCount = GetRecordNumber("VerticalPlane", whereinfo)
            ' whereinfo is appended directly after the table name and also passed to
            ' GetRecordNumber, so it needs a leading space and both calls must see the same
            ' filter.
            szSQL = szSQL & whereinfo
        End If
        If recCount < 1 Then
            If AutoAccess Then Call Close()
            Return 0
        End If

        ReDim rDATA(recCount)
        For n = 1 To recCount
            rDATA(n) = New VerticalPlanexStructure
        Next

        Try
            _command.CommandText = szSQL

            'データを取得 
            rdr = _command.ExecuteReader()
            ' recCount is reused as the slot index once the array is sized. After the loop it is
            ' one more than the number of rows read, so a value below 2 means nothing was read.
            recCount = 1
            Do
                rdr.Read()
                If rdr.HasRows = False Then Exit Do
                For i = 0 To rdr.FieldCount - 1
                    If rdr.IsDBNull(i) = False Then
                        'カラムの名称を取得 
                        Dim colNam As String = rdr.GetName(i)
                        ' Columns are matched by name, so their order in the table does not matter
                        ' and unknown columns are ignored.
                        Select Case colNam
                            Case "VID"
                                rDATA(recCount).VID = rdr("VID")
                            Case "Syu"
                                rDATA(recCount).Syu = rdr("Syu")
                            Case "Tno"
                                rDATA(recCount).Tno = rdr("Tno")
                            Case "Tname"
                                rDATA(recCount).Tname = rdr("Tname")
                            Case "Kai1"
                                rDATA(recCount).Kai1 = rdr("Kai1")
                            Case "Kai2"
                                rDATA(recCount).Kai2 = rdr("Kai2")
                        End Select
                    End If
                Next
                recCount += 1
            Loop
            If recCount < 2 Then ret = 10000
            'データリーダーをクローズ 
            rdr.Close()
        Catch se As SQLiteException
            ret = se.ErrorCode
            _succeeded = False
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
            Exit Try
        End Try

        If AutoAccess Then Call Close()

        Return ret
    End Function

    ''' <summary>
    ''' 垂直面指定テーブルを作成する
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateVerticalPlaneTable() As Boolean
        ' Ensures VerticalPlane exists with VID as an INTEGER primary key; IF NOT EXISTS lets
        ' repeated calls succeed when the table is already there. Returns False only when the
        ' statement throws, and the writer shown discards that value.
        Dim szSQL As String
        Dim ret As Boolean

        ret = True

        'テーブルを作成
        szSQL = "CREATE TABLE  IF NOT EXISTS VerticalPlane( "
        szSQL = szSQL & "VID INTEGER(8) Primary Key,"
        szSQL = szSQL & "Syu INTEGER(1) ,"
        szSQL = szSQL & "Tno INTEGER(8) ,"
        szSQL = szSQL & "Tname TEXT(8) ,"
        szSQL = szSQL & "Kai1 INTEGER(3) ,"
        szSQL = szSQL & "Kai2 INTEGER(3) )"

        Try
            _command.CommandText = szSQL
            'SQL文実行 
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("VerticalPlane")
            End If
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' 水平面指定テーブルIO
    ''' </summary>
    ''' <param name="wDATA"></param>
    ''' <returns></returns>
    Public Function WriteHorizontalPlane(ByVal wDATA() As HorizontalPlanexStructure) As Integer
        ' Writes slots 1 to UBound of wDATA into HorizontalPlane with INSERT OR REPLACE keyed on
        ' HID. It follows the same open, create, bind-per-row and post-success steps as
        ' WriteVerticalPlane.
        Dim szSQL As String
        Dim ret As Integer

        ret = 0

        If AutoAccess Then Call Open()

        'テーブルの存在を確認し、なかったら定義する
        Call CreateHorizontalPlaneTable()

        If wDATA Is Nothing Then
            If AutoAccess Then Call Close()
            Return ret
        End If
        If UBound(wDATA) < 1 Then
            If AutoAccess Then Call Close()
            Return ret
        End If

        szSQL = "INSERT OR REPLACE INTO HorizontalPlane("
        szSQL = szSQL & "HID,"
        szSQL = szSQL & "Syu,"
        szSQL = szSQL & "Zno,"
        szSQL = szSQL & "Zname,"
        szSQL = szSQL & "ConnectHID)"
        szSQL = szSQL & " VALUES (  "
        szSQL = szSQL & "@HID,"
        szSQL = szSQL & "@Syu,"
        szSQL = szSQL & "@Zno,"
        szSQL = szSQL & "@Zname,"
        szSQL = szSQL & "@ConnectHID)"

        Try
            For n = 1 To UBound(wDATA)

                _command.Parameters.Clear()

                _command.Parameters.Add("@HID", DbType.Int32).Value = wDATA(n).HID
                _command.Parameters.Add("@Syu", DbType.Int16).Value = wDATA(n).Syu
                _command.Parameters.Add("@Zno", DbType.Int32).Value = wDATA(n).Zno
                _command.Parameters.Add("@Zname", DbType.String).Value = wDATA(n).Zname
                _command.Parameters.Add("@ConnectHID", DbType.Int32).Value = wDATA(n).ConnectHID

                _command.CommandText = szSQL
                'SQL文実行 
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                Else
                    ' Unlike the vertical writer, this one sets _succeeded False here inside the
                    ' loop and in each catch, since no check follows the Try.
                    _succeeded = False
                    ret = 10000
                End If
            Next n

        Catch se As SQLiteException
            ret = se.ErrorCode
            _succeeded = False
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
            Exit Try
        End Try

        If AutoAccess Then Call Close()

        If ret = 0 Then
            'DBの更新日付を書き換える
            Call UpdateJobInfo()
            'フォルダー保存初期情報テーブルへ書き込む
            Call WriteArrays(True)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads HorizontalPlane into rDATA using the same count, size and fill steps as
    ''' ReadVerticalPlane, with the same leading-space rule for whereinfo.
    ''' </summary>
    Public Function ReadHorizontalPlane(ByRef rDATA() As HorizontalPlanexStructure, Optional ByVal whereinfo As String = "") As Integer
        Dim i, recCount As Integer
        Dim szSQL As String
        Dim rdr As SQLiteDataReader
        Dim ret As Integer

        ret = 0
        ReDim rDATA(0)

        If AutoAccess Then Call Open()

        'レコード数を取得
        szSQL = "SELECT * FROM HorizontalPlane"
        If whereinfo = "" Then
            recCount = GetRecordNumber("HorizontalPlane", "")
        Else
            recCount = GetRecordNumber("HorizontalPlane", whereinfo)
            szSQL = szSQL & whereinfo
        End If
        If recCount < 1 Then
            If AutoAccess Then Call Close()
            Return 0
        End If

        ReDim rDATA(recCount)
        ' Here slot 0 also gets a fresh structure, so rDATA(0) is a new HorizontalPlanexStructure
        ' rather than the array default; rows still start at slot 1.
        For n = 0 To recCount
            rDATA(n) = New HorizontalPlanexStructure
        Next

        Try
            _command.CommandText = szSQL

            'データを取得 
            rdr = _command.ExecuteReader()
            recCount = 1
            Do
                rdr.Read()
                If rdr.HasRows = False Then Exit Do
                For i = 0 To rdr.FieldCount - 1

                    If rdr.IsDBNull(i) = False Then
                        'カラムの名称を取得 
                        Dim colNam As String = rdr.GetName(i)
                        ' Only HID, Syu, Zno, Zname and ConnectHID are copied, and any other
                        ' column is ignored.
                        Select Case colNam
                            Case "HID"
                                rDATA(recCount).HID = rdr("HID")
                            Case "Syu"
                                rDATA(recCount).Syu = rdr("Syu")
                            Case "Zno"
                                rDATA(recCount).Zno = rdr("Zno")
                            Case "Zname"
                                rDATA(recCount).Zname = rdr("Zname")
                            Case "ConnectHID"
                                rDATA(recCount).ConnectHID = rdr("ConnectHID")
                        End Select
                    End If
                Next
                recCount += 1
            Loop
            If recCount < 2 Then ret = 10000
            'データリーダーをクローズ 
            rdr.Close()
        Catch se As SQLiteException
            ret = se.ErrorCode
            _succeeded = False
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
            Exit Try
        End Try

        If AutoAccess Then Call Close()

        Return ret
    End Function

    ''' <summary>
    ''' 水平面指定テーブルを作成する
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateHorizontalPlaneTable() As Boolean
        ' Ensures HorizontalPlane exists with HID as an INTEGER primary key and ConnectHID as a
        ' plain integer column. Returns False only if the statement throws.
        Dim szSQL As String
        Dim ret As Boolean

        ret = True

        'テーブルを作成
        szSQL = "CREATE TABLE  IF NOT EXISTS HorizontalPlane( "
        szSQL = szSQL & "HID INTEGER(8) Primary Key,"
        szSQL = szSQL & "Syu INTEGER(1) ,"
        szSQL = szSQL & "Zno INTEGER(8) ,"
        szSQL = szSQL & "Zname TEXT(8) ,"
        szSQL = szSQL & "ConnectHID INTEGER(8) )"
        Try
            _command.CommandText = szSQL
            'SQL文実行 
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("HorizontalPlane")
            End If

        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' 構造制約節点テーブルIO
    ''' </summary>
    ''' <param name="wDATA"></param>
    ''' <returns></returns>
    Public Function WriteKTSPTL(ByVal wDATA() As KTSPTLxStructure) As Integer
        ' Appends slots 1 to UBound of wDATA to KTSPTL with a plain INSERT, so unlike the plane
        ' writers no existing row is replaced. If an insert violates a constraint, the
        ' SQLiteException branch returns its code.
        Dim szSQL As String
        Dim ret As Integer

        ret = 0

        If AutoAccess Then Call Open()

        'テーブルの存在を確認し、なかったら定義する
        Call CreateKTSPTLTable()

        If wDATA Is Nothing Then
            If AutoAccess Then Call Close()
            Return ret
        End If
        If UBound(wDATA) < 1 Then
            If AutoAccess Then Call Close()
            Return ret
        End If

        szSQL = "INSERT INTO KTSPTL("
        szSQL = szSQL & "HojoNo,"
        szSQL = szSQL & "XYZ,"
        szSQL = szSQL & "Frm1,"
        szSQL = szSQL & "Frm2,"
        szSQL = szSQL & "SX,"
        szSQL = szSQL & "SY,"
        szSQL = szSQL & "EX,"
        szSQL = szSQL & "EY)"
        szSQL = szSQL & " VALUES (  "
        szSQL = szSQL & "@HojoNo,"
        szSQL = szSQL & "@XYZ,"
        szSQL = szSQL & "@Frm1,"
        szSQL = szSQL & "@Frm2,"
        szSQL = szSQL & "@SX,"
        szSQL = szSQL & "@SY,"
        szSQL = szSQL & "@EX,"
        szSQL = szSQL & "@EY)"

        Try

            For n = 1 To UBound(wDATA)

                _command.Parameters.Clear()

                ' HojoNo takes the array index, so a call filling slots 1 to 3 writes HojoNo 1, 2
                ' and 3 whatever the structures hold. Axis is stored in the XYZ column, and the
                ' frame and start/end coordinates go in Frm1, Frm2, SX, SY, EX and EY.
                _command.Parameters.Add("@HojoNo", DbType.Int32).Value = n
                _command.Parameters.Add("@XYZ", DbType.Int32).Value = wDATA(n).Axis
                _command.Parameters.Add("@Frm1", DbType.Int32).Value = wDATA(n).FrameStart
                _command.Parameters.Add("@Frm2", DbType.Int32).Value = wDATA(n).FrameEnd
                _command.Parameters.Add("@SX", DbType.Double).Value = wDATA(n).StartX
                _command.Parameters.Add("@SY", DbType.Double).Value = wDATA(n).StartY
                _command.Parameters.Add("@EX", DbType.Double).Value = wDATA(n).EndX
                _command.Parameters.Add("@EY", DbType.Double).Value = wDATA(n).EndY

                _command.CommandText = szSQL
                'SQL文実行 
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                ElseIf ret = 0 Then
                    ret = 10000
                End If
            Next n

        Catch se As SQLiteException
            ret = se.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            Exit Try
        End Try

        ' _succeeded is cleared here for any non-zero result, including the catch branches, which
        ' do not set it themselves.
        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Call Close()

        ' As in the plane writers, UpdateJobInfo and WriteArrays(True) follow only a fully
        ' successful write, after the connection is closed under AutoAccess.
        If ret = 0 Then
            'DBの更新日付を書き換える
            Call UpdateJobInfo()
            'フォルダー保存初期情報テーブルへ書き込む
            Call WriteArrays(True)
        End If

        Return ret
    End Function

End Class
End Namespace
