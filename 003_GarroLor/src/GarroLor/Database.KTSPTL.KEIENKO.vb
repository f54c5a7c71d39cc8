Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SQLite
Imports System.Math
Imports SCLib
Namespace GarroLor
Partial Public Class Database

#Region "フィールド"

    'SQLiteコマンド

    '作業用

#End Region

#Region "節点テーブル"
    ''' <summary>
    ''' KTSPTLテーブル読込
    ''' </summary>
    ''' <param name="rdata"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadKTSPTL(ByRef rdata() As FileFormat.KTSPTLxStructure) As Integer

        '作業用
        Dim sqlstr As String
        ' Return code: 0 is success, a SQLite error code comes from SQLiteException, and 10000
        ' covers any other failure, whose text is kept in _lastErrorMessage.
        Dim myerr As Integer = 0

        Dim i As Integer
        Dim rn As Integer

        ' Arrays are 1-based. Slot 0 is never filled, so UBound equals the record count, and an
        ' array holding only slot 0 means no records.
        ReDim rdata(0)

        ' With AutoAccess set, the method opens and closes the connection itself, including on the
        ' early empty return.
        If AutoAccess = True Then Call Open()

        ' The count from GetRecordNumber sizes the array before reading. A count below 1 returns 0
        ' with rdata holding only slot 0.
        rn = GetRecordNumber("KTSPTL", "")
        If rn < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return 0
        End If
        ' With three counted rows, rdata gets slots 0..3, and slots 1..3 receive the rows in
        ' reader order.
        ReDim rdata(rn)

        Dim rd As SQLiteDataReader
        ' Every slot gets a fresh structure first, so a NULL or unlisted column leaves that field
        ' at its default.
        For i = 1 To rn
            rdata(i) = New FileFormat.KTSPTLxStructure()
        Next

        sqlstr = "SELECT * FROM KTSPTL"
        Try
            _command.CommandText = sqlstr
            rd = _command.ExecuteReader()
            ' i is the slot for the next row read.
            i = 1
            Do
                rd.Read()
                If Not rd.HasRows Then Exit Do
                For j As Integer = 0 To rd.FieldCount - 1
                    If rd.IsDBNull(j) = True Then
                        '' Nothing
                    Else
                        ' Columns are matched by name, so HojoNo and any column not listed here
                        ' are not copied into the structure.
                        Select Case rd.GetName(j)
                            Case "XYZ"
                                rdata(i).Axis = rd("XYZ")
                            Case "Frm1"
                                rdata(i).FrameStart = rd("Frm1")
                            Case "Frm2"
                                rdata(i).FrameEnd = rd("Frm2")
                            Case "SX"
                                ' The REAL columns go through Val, which returns a Double. The
                                ' integer columns above rely on implicit conversion under Option
                                ' Strict Off.
                                rdata(i).StartX = Val(rd("SX"))
                            Case "SY"
                                rdata(i).StartY = Val(rd("SY"))
                            Case "EX"
                                rdata(i).EndX = Val(rd("EX"))
                            Case "EY"
                                rdata(i).EndY = Val(rd("EY"))
                        End Select
                    End If
                Next
                i += 1
            Loop
            ' If i is still 1, the count found rows but none were read, and that is reported as
            ' 10000.
            If i < 2 Then
                myerr = 10000
            End If
            rd.Close()
        Catch ex As SQLiteException
            myerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            myerr = 10000
        End Try

        ' _succeeded is only ever set to False, so a later success does not reset it.
        If myerr <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then
            Call Close()
        End If

        Return myerr

    End Function


    ''' <summary>
    ''' KTSPTLテーブル作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateKTSPTLTable() As Boolean

        CreateKTSPTLTable = True
        Dim sqlstr As String

        ' IF NOT EXISTS leaves an existing KTSPTL table and its rows untouched. Only a missing
        ' table is created.
        sqlstr = "CREATE TABLE " & " IF NOT EXISTS KTSPTL( "

        ' Declared exactly as INTEGER PRIMARY KEY, HojoNo is SQLite's rowid alias, so an insert
        ' that omits it gets a unique value assigned.
        sqlstr &= "HojoNo INTEGER Primary Key,"
        sqlstr &= "XYZ INTEGER(1) ,"
        sqlstr &= "Frm1 INTEGER(8) ,"
        sqlstr &= "Frm2 INTEGER(8) ,"
        sqlstr &= "SX REAL ,"
        sqlstr &= "SY REAL ,"
        sqlstr &= "EX REAL ,"
        sqlstr &= "EY REAL )"
        Try
            _command.CommandText = sqlstr
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("")
            End If
        Catch ex As Exception
            ' Any exception during creation is swallowed and reported only through the False
            ' result.
            CreateKTSPTLTable = False
        End Try

    End Function

#End Region

#Region "経緯線テーブル"
    ''' <summary>
    ''' KEIENKOテーブル書き込み
    ''' </summary>
    ''' <param name="wdata">KEIENKOxStructure</param>
    ''' <returns></returns>
    ''' <remarks>存在しない場合はつくる</remarks>
    Public Function WriteKEIENKO(wdata() As FileFormat.KEIENKOxStructure) As Integer

        '作業用
        Dim sqlstr As String = ""
        Dim myerr As Integer = 0

        Dim i As Integer

        If AutoAccess = True Then Call Open()
        ' The table is created before the empty check, so even an empty write leaves KEIENKO in
        ' the file. The Boolean result is not checked here.
        Call CreateKEIENKOTable()

        ' Nothing, or an array with only slot 0, writes no rows and returns 0.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return myerr
        End If

        sqlstr = "INSERT INTO KEIENKO("
        sqlstr &= "ID" & ","
        sqlstr &= "VID" & ","
        sqlstr &= "Kai1" & ","
        sqlstr &= "Kai2" & ","
        sqlstr &= "CX" & ","
        sqlstr &= "CY" & ","
        sqlstr &= "R" & ","
        sqlstr &= "SAngle" & ","
        sqlstr &= "EAngle" & ","
        sqlstr &= "ActiveFlag" & ")"
        'Values
        sqlstr &= " VALUES (  "
        sqlstr &= "@ID,"
        sqlstr &= "@VID,"
        sqlstr &= "@Kai1,"
        sqlstr &= "@Kai2,"
        sqlstr &= "@CX,"
        sqlstr &= "@CY,"
        sqlstr &= "@R,"
        sqlstr &= "@SAngle,"
        sqlstr &= "@EAngle,"
        sqlstr &= "@ActiveFlag)"
        Try
            For i = 1 To UBound(wdata)
                ' The command object is shared, so its parameters are cleared and rebound on every
                ' pass before the text is set.
                _command.Parameters.Clear()
                ' The stored ID is the array position, not a field of the structure. ID is the
                ' primary key, so writing into a table that already holds that ID raises a
                ' SQLiteException.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@VID", DbType.Int32).Value = wdata(i).VID
                _command.Parameters.Add("@Kai1", DbType.Int32).Value = wdata(i).Kai1
                _command.Parameters.Add("@Kai2", DbType.Int32).Value = wdata(i).Kai2
                _command.Parameters.Add("@CX", DbType.Double).Value = wdata(i).CenterX
                _command.Parameters.Add("@CY", DbType.Double).Value = wdata(i).CenterY
                _command.Parameters.Add("@R", DbType.Double).Value = wdata(i).Radius
                _command.Parameters.Add("@SAngle", DbType.Double).Value = wdata(i).SAngle
                _command.Parameters.Add("@EAngle", DbType.Double).Value = wdata(i).EAngle
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.CommandText = sqlstr
                ' ExecuteNonQuery returns the number of rows affected. A positive count is folded
                ' into 0, and a zero count is marked as failure with 10000.
                myerr = _command.ExecuteNonQuery
                If myerr > 0 Then
                    myerr = 0
                Else
                    _succeeded = False
                    myerr = 10000
                End If
            Next
        Catch ex As SQLiteException
            myerr = ex.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            myerr = 10000
            _succeeded = False
        End Try

        If AutoAccess = True Then
            Call Close()
        End If

        ' UpdateJobInfo and WriteArrays(True) run only when the final code is 0, and only after
        ' the connection has been closed.
        If myerr = 0 Then
            'ジョブ情報ファイルの再作成
            UpdateJobInfo()
            WriteArrays(True)
        End If

        Return myerr

    End Function

    ''' <summary>
    ''' KEIENKOテーブル読込
    ''' </summary>
    ''' <param name="rdata"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadKEIENKO(ByRef rdata() As FileFormat.KEIENKOxStructure) As Integer

        '作業用
        Dim sqlstr As String
        Dim myerr As Integer = 0

        Dim i As Integer
        Dim rn As Integer

        ReDim rdata(0)

        If AutoAccess = True Then Call Open()

        rn = GetRecordNumber("KEIENKO", "")
        If rn < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return 0
        End If
        ' Sizing works as in ReadKTSPTL: with two counted rows, slots 1 and 2 are filled and slot
        ' 0 stays empty.
        ReDim rdata(rn)

        Dim rd As SQLiteDataReader
        For i = 1 To rn
            rdata(i) = New FileFormat.KEIENKOxStructure()
        Next

        sqlstr = "SELECT * FROM KEIENKO"
        Try
            _command.CommandText = sqlstr
            rd = _command.ExecuteReader()
            i = 1
            Do
                rd.Read()
                If Not rd.HasRows Then Exit Do
                For j As Integer = 0 To rd.FieldCount - 1
                    If rd.IsDBNull(j) = True Then
                        '' Nothing
                    Else
                        ' The ID column is not matched, so the stored position is not read back.
                        ' Slot order follows the reader's row order.
                        Select Case rd.GetName(j)
                            Case "VID"
                                rdata(i).VID = rd("VID")
                            Case "Kai1"
                                rdata(i).Kai1 = rd("Kai1")
                            Case "Kai2"
                                rdata(i).Kai2 = rd("Kai2")
                            Case "CX"
                                rdata(i).CenterX = Val(rd("CX"))
                            Case "CY"
                                rdata(i).CenterY = Val(rd("CY"))
                            Case "R"
                                rdata(i).Radius = Val(rd("R"))
                            Case "SAngle"
                                rdata(i).SAngle = Val(rd("SAngle"))
                            Case "EAngle"
                                rdata(i).EAngle = Val(rd("EAngle"))
                            Case "ActiveFlag"
                                ' ActiveFlag is assigned directly through implicit conversion,
                                ' unlike the REAL columns, which are parsed through Val.
                                rdata(i).ActiveFlag = rd("ActiveFlag")
                        End Select
                    End If
                Next
                i += 1
            Loop
            ' As in ReadKTSPTL, reading no rows despite a positive count yields 10000.
            If i < 2 Then
                myerr = 10000
            End If
            rd.Close()
        Catch ex As SQLiteException
            myerr = ex.ErrorCode
            ' Unlike ReadKTSPTL, both catch branches clear _succeeded themselves.
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            myerr = 10000
            _succeeded = False
        End Try

        If AutoAccess = True Then
            Call Close()
        End If

        Return myerr

    End Function

    ''' <summary>
    ''' KEIENKOテーブル作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateKEIENKOTable() As Boolean

        CreateKEIENKOTable = True
        Dim sqlstr As String

        ' These column names must match the INSERT in WriteKEIENKO and the names matched in
        ' ReadKEIENKO.
        sqlstr = "CREATE TABLE " & " IF NOT EXISTS KEIENKO( "

        sqlstr &= "ID INTEGER(4) Primary Key,"
        sqlstr &= "VID INTEGER(8) ,"
        sqlstr &= "Kai1 INTEGER(8) ,"
        sqlstr &= "Kai2 INTEGER(8) ,"
        sqlstr &= "CX REAL ,"
        sqlstr &= "CY REAL ,"
        sqlstr &= "R REAL ,"
        sqlstr &= "SAngle REAL ,"
        sqlstr &= "EAngle REAL ,"
        sqlstr &= "ActiveFlag INTEGER(1) )"
        Try
            _command.CommandText = sqlstr
            ' ClearTable("KEIENKO") runs only when ExecuteNonQuery reports a negative count. An
            ' exception returns False, which WriteKEIENKO does not check.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("KEIENKO")
            End If
        Catch ex As Exception
            CreateKEIENKOTable = False
        End Try

    End Function

#End Region

End Class
End Namespace
