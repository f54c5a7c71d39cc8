' Reads and writes two small settings tables in the SQLite system database through the partial
' Database class: the 3D view settings in TblView3D and the data-check flags in TblDataCheck. Each
' public method first points DBname at TableFile when needed, opens the connection if AutoAccess
' is set, does its work on the shared _command, and closes the connection again before returning.
' The readers copy non-null columns, matched by name, into a structure, and the writer creates its
' table on demand before a parameterised insert. Each public method returns 0 on success, an
' SQLite error code, or 10000 for other failures, and any nonzero result clears _succeeded.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCStr
Imports SCData
Imports SCObj
Imports SCLib4
Imports SCcalc4

Namespace GarroLor
    Partial Public Class Database

        ''' <summary>
        ''' Fills VIEW3Ddata from TblView3D and returns a status code. When the table has no records
        ''' it returns 0 and leaves the caller's argument as it was, so a 0 result alone does not
        ''' show that anything was read.
        ''' </summary>
        Public Function ReadTblView3D(ByRef VIEW3Ddata As FileFormat.VIEW3DxStructure) As Integer
            Dim Sqlstr As String
            Dim IRec As Integer
            Dim EndFlg As Integer = 0
            ' Any name that is empty or lacks ".sirSys" is replaced by TableFile, so these
            ' settings are always read from that file.
            If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
                Me.DBname = TableFile
            End If
            ' With AutoAccess the method owns the connection for this call, and every exit path
            ' below closes it again.
            If AutoAccess Then Open()
            IRec = GetRecordNumber("TblView3D", "")
            ' An empty table is not an error here. The method returns 0 before a new structure is
            ' created or a reader is opened.
            If IRec < 1 Then
                If AutoAccess Then Close()
                ReadTblView3D = 0
                Exit Function
            End If
            ' The structure is created only after a record is known to exist. Columns that are
            ' NULL or missing keep whatever defaults the structure's constructor sets.
            VIEW3Ddata = New FileFormat.VIEW3DxStructure
            Sqlstr = "Select * FROM TblView3D"
            Dim SReader As SQLiteDataReader = Nothing
            Try
                ' _command is shared by all table methods in this class, so its CommandText is
                ' overwritten on each call.
                Me._command.CommandText = Sqlstr
                SReader = Me._command.ExecuteReader()

                Dim Count As Integer, i As Integer
                Count = 1
                ' The loop ends through HasRows, not through the return value of Read. If there
                ' are several rows, each non-null field is overwritten in turn, so the values from
                ' the last row returned win.
                Do While True
                    SReader.Read()
                    If SReader.HasRows = False Then Exit Do
                    For i = 0 To SReader.FieldCount - 1
                        ' Skipping NULL columns keeps CInt, CBool and CDbl from failing on DBNull.
                        If Not SReader.IsDBNull(i) Then
                            ' Columns are matched by name, so the column order and any extra
                            ' columns in the table have no effect. Unknown names fall through
                            ' without a Case Else.
                            Select Case SReader.GetName(i)
                                Case "ViewApp"
                                    VIEW3Ddata.ViewApp = CInt(SReader.Item("ViewApp"))
                                Case "ViewArea"
                                    VIEW3Ddata.ViewArea = CInt(SReader.Item("ViewArea"))
                                Case "ViewXs"
                                    VIEW3Ddata.ViewXs = CInt(SReader.Item("ViewXs"))
                                Case "ViewXe"
                                    VIEW3Ddata.ViewXe = CInt(SReader.Item("ViewXe"))
                                Case "ViewYs"
                                    VIEW3Ddata.ViewYs = CInt(SReader.Item("ViewYs"))
                                Case "ViewYe"
                                    VIEW3Ddata.ViewYe = CInt(SReader.Item("ViewYe"))
                                Case "ViewZs"
                                    VIEW3Ddata.ViewZs = CInt(SReader.Item("ViewZs"))
                                Case "ViewZe"
                                    VIEW3Ddata.ViewZe = CInt(SReader.Item("ViewZe"))
                                Case "DrawFlagTori"
                                    ' CBool turns a stored number into a flag. For example, 0
                                    ' gives False and 1 or any other nonzero value gives True.
                                    VIEW3Ddata.DrawFlagTori = CBool(SReader.Item("DrawFlagTori"))
                                Case "DrawFlagRC"
                                    VIEW3Ddata.DrawFlagRC = CBool(SReader.Item("DrawFlagRC"))
                                Case "DrawFlagS"
                                    VIEW3Ddata.DrawFlagS = CBool(SReader.Item("DrawFlagS"))
                                Case "DrawFlagTekkin"
                                    VIEW3Ddata.DrawFlagTekkin = CBool(SReader.Item("DrawFlagTekkin"))
                                Case "DrawFlagPlateBolt"
                                    VIEW3Ddata.DrawFlagPlateBolt = CBool(SReader.Item("DrawFlagPlateBolt"))
                                Case "SegFlagRC"
                                    VIEW3Ddata.SegFlagRC = CBool(SReader.Item("SegFlagRC"))
                                Case "SegFlagS"
                                    VIEW3Ddata.SegFlagS = CBool(SReader.Item("SegFlagS"))
                                Case "SegFlagTekkin"
                                    VIEW3Ddata.SegFlagTekkin = CBool(SReader.Item("SegFlagTekkin"))
                                Case "DrawFlagSinTekkin"
                                    VIEW3Ddata.DrawFlagSinTekkin = CBool(SReader.Item("DrawFlagSinTekkin"))
                                Case "UseFlagMechRebar"
                                    VIEW3Ddata.UseFlagMechRebar = CBool(SReader.Item("UseFlagMechRebar"))
                                Case "DrawFlagMechRebar"
                                    VIEW3Ddata.DrawFlagMechRebar = CBool(SReader.Item("DrawFlagMechRebar"))
                                Case "SegFlagPlateBolt"
                                    VIEW3Ddata.SegFlagPlateBolt = CBool(SReader.Item("SegFlagPlateBolt"))
                                Case "TransparentRC"
                                    ' Transparency values and rates are read as Double. Integer
                                    ' values stored in these REAL columns convert without loss.
                                    VIEW3Ddata.TransparentRC = CDbl(SReader.Item("TransparentRC"))
                                Case "TransparentWall"
                                    VIEW3Ddata.TransparentWall = CDbl(SReader.Item("TransparentWall"))
                                Case "TransparentSlab"
                                    VIEW3Ddata.TransparentSlab = CDbl(SReader.Item("TransparentSlab"))
                                Case "RateKui"
                                    VIEW3Ddata.RateKui = CDbl(SReader.Item("RateKui"))
                                Case "RateTekkin"
                                    VIEW3Ddata.RateTekkin = CDbl(SReader.Item("RateTekkin"))
                                Case "XvlApp"
                                    ' A text value that cannot be converted raises an exception,
                                    ' which the general Catch turns into the code 10000.
                                    VIEW3Ddata.XvlApp = CStr(SReader.Item("XvlApp"))
                                Case "XvlCircleDiv"
                                    VIEW3Ddata.XvlCircleDiv = CInt(SReader.Item("XvlCircleDiv"))
                                Case "FileNameVRML"
                                    VIEW3Ddata.FileNameVRML = CStr(SReader.Item("FileNameVRML"))
                                Case "FileNameXVL"
                                    VIEW3Ddata.FileNameXVL = CStr(SReader.Item("FileNameXVL"))
                                Case "FileNameSCviewer"
                                    VIEW3Ddata.FileNameSCviewer = CStr(SReader.Item("FileNameSCviewer"))
                                Case "FileName3DDXF"
                                    VIEW3Ddata.FileName3DDXF = CStr(SReader.Item("FileName3DDXF"))
                            End Select
                        End If
                    Next i
                    ' Count starts at 1 and goes up once for each row handled. One row leaves it
                    ' at 2, so the check below passes.
                    Count = Count + 1
                Loop
                ' Count stays at 1 only if the first HasRows check ended the loop. The code treats
                ' that as a failure, even though GetRecordNumber reported records.
                If Count < 2 Then EndFlg = 10000
                SReader.Close()
            Catch myException As SQLiteException
                ' The SQLite error code is passed back to the caller unchanged as the method's
                ' result.
                EndFlg = myException.ErrorCode
            Catch ex As Exception
                ' Non-SQLite failures, such as invalid casts, are recorded in _lastErrorMessage
                ' and share the single code 10000.
                _lastErrorMessage = ex.Message
                EndFlg = 10000
            Finally
                ' This closes the reader when an exception skipped the explicit Close, so the
                ' command can be reused and the connection can close.
                If SReader IsNot Nothing AndAlso Not SReader.IsClosed Then SReader.Close()
            End Try

            ' The code here only ever clears _succeeded, so one failure stays visible to later
            ' checks.
            If EndFlg <> 0 Then
                _succeeded = False
            End If

            If AutoAccess Then Close()

            ReadTblView3D = EndFlg

        End Function

        ''' <summary>
        ''' Creates TblView3D if it does not exist. It returns False only when the command throws.
        ''' </summary>
        Private Function CreateTblView3D() As Boolean
            Dim Sqlstr As String
            Dim Bret As Boolean
            Bret = True

            ' SQLite accepts size suffixes such as Integer(3) and TEXT(256) but does not enforce
            ' them. Boolean is stored as a numeric value, which the reader turns back into a flag
            ' with CBool.
            Sqlstr = "CREATE TABLE " & " If Not EXISTS TblView3D( "
            Sqlstr = Sqlstr & "ViewApp Integer(1) ,"
            Sqlstr = Sqlstr & "ViewArea Integer(1) ,"
            Sqlstr = Sqlstr & "ViewXs Integer(3) ,"
            Sqlstr = Sqlstr & "ViewXe Integer(3) ,"
            Sqlstr = Sqlstr & "ViewYs Integer(3) ,"
            Sqlstr = Sqlstr & "ViewYe Integer(3) ,"
            Sqlstr = Sqlstr & "ViewZs Integer(3) ,"
            Sqlstr = Sqlstr & "ViewZe Integer(3) ,"
            Sqlstr = Sqlstr & "DrawFlagTori Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagRC Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagS Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagTekkin Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagPlateBolt Boolean ,"
            Sqlstr = Sqlstr & "SegFlagRC Boolean ,"
            Sqlstr = Sqlstr & "SegFlagS Boolean ,"
            Sqlstr = Sqlstr & "SegFlagTekkin Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagSinTekkin Boolean ,"
            Sqlstr = Sqlstr & "UseFlagMechRebar Boolean ,"
            Sqlstr = Sqlstr & "DrawFlagMechRebar Boolean ,"
            Sqlstr = Sqlstr & "SegFlagPlateBolt Boolean ,"
            Sqlstr = Sqlstr & "TransparentRC REAL ,"
            Sqlstr = Sqlstr & "TransparentWall REAL ,"
            Sqlstr = Sqlstr & "TransparentSlab REAL ,"
            Sqlstr = Sqlstr & "RateKui REAL ,"
            Sqlstr = Sqlstr & "RateTekkin REAL ,"
            Sqlstr = Sqlstr & "XvlApp TEXT(256) ,"
            Sqlstr = Sqlstr & "XvlCircleDiv Integer(4) ,"
            Sqlstr = Sqlstr & "FileNameVRML TEXT(256) ,"
            Sqlstr = Sqlstr & "FileNameXVL TEXT(256) ,"
            Sqlstr = Sqlstr & "FileNameSCviewer TEXT(256) ,"
            Sqlstr = Sqlstr & "FileName3DDXF TEXT(256) )"

            Try
                Me._command.CommandText = Sqlstr
                ' ClearTable is called only when ExecuteNonQuery reports a negative count.
                If Me._command.ExecuteNonQuery() < 0 Then
                    Call ClearTable("TblView3D")
                End If
            Catch ex As Exception
                ' The exception is dropped, and only False tells the caller that creating the
                ' table failed.
                Bret = False
            Finally
            End Try

            CreateTblView3D = Bret
        End Function

        ''' <summary>
        ''' Appends one row to TblDataCheck and returns 0 on success. A Nothing argument also
        ''' returns 0, but nothing is written.
        ''' </summary>
        Public Function WriteTblDataCheck(ByVal TblDataCheckData As FileFormat.DataCheckxStructure) As Integer
            Dim Sqlstr As String
            Dim EndFlg As Integer = 0

            If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
                Me.DBname = TableFile
            End If
            If AutoAccess Then Open()
            ' The table is created before the Nothing check, so even a call with no data leaves
            ' TblDataCheck in place. The Boolean result is ignored.
            Call CreateTblDataCheck()

            ' This exit skips the insert and returns the initial 0 after closing any connection
            ' this method opened.
            If TblDataCheckData Is Nothing Then
                If AutoAccess Then Close()
                WriteTblDataCheck = EndFlg
                Exit Function
            End If

            ' Each call adds a new row and never replaces one. Because ReadTblDataCheck keeps the
            ' last row it reads, repeated writes decide which values are read back.
            Sqlstr = "INSERT INTO TblDataCheck("
            Sqlstr = Sqlstr & "CheckExport,"
            Sqlstr = Sqlstr & "Check3D,"
            Sqlstr = Sqlstr & "CheckDraw,"
            Sqlstr = Sqlstr & "CheckEstm)"
            Sqlstr = Sqlstr & " VALUES (  "
            Sqlstr = Sqlstr & "@CheckExport,"
            Sqlstr = Sqlstr & "@Check3D,"
            Sqlstr = Sqlstr & "@CheckDraw,"
            Sqlstr = Sqlstr & "@CheckEstm)"

            Try
                With Me._command
                    ' The parameters are cleared first because _command is shared, and parameters
                    ' left over from an earlier statement would otherwise stay attached.
                    .Parameters.Clear()

                    ' Each flag is bound as a 16-bit integer parameter rather than joined into the
                    ' SQL text.
                    .Parameters.Add("@CheckExport", DbType.Int16).Value = TblDataCheckData.CheckExport
                    .Parameters.Add("@Check3D", DbType.Int16).Value = TblDataCheckData.Check3D
                    .Parameters.Add("@CheckDraw", DbType.Int16).Value = TblDataCheckData.CheckDraw
                    .Parameters.Add("@CheckEstm", DbType.Int16).Value = TblDataCheckData.CheckEstm
                    .CommandText = Sqlstr
                    ' ExecuteNonQuery returns the number of affected rows, which is 1 for a single
                    ' insert.
                    EndFlg = .ExecuteNonQuery
                    ' A positive row count is turned into the success code. For example, 1 becomes
                    ' 0, so the result follows the same rule as the readers.
                    If EndFlg > 0 Then EndFlg = 0
                End With
            Catch myException As SQLiteException
                EndFlg = myException.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                EndFlg = 10000
            End Try
            If EndFlg <> 0 Then
                _succeeded = False
            End If

            If AutoAccess Then Close()

            WriteTblDataCheck = EndFlg
        End Function

        ''' <summary>
        ''' Reads the flags from TblDataCheck into a new structure and returns a status code, as
        ''' ReadTblView3D does.
        ''' </summary>
        Public Function ReadTblDataCheck(ByRef TblDataCheckData As FileFormat.DataCheckxStructure) As Integer
            Dim Sqlstr As String
            Dim IRec As Integer
            Dim EndFlg As Integer = 0
            ' Unlike ReadTblView3D, this method always gives the caller a fresh structure, even
            ' when the table is empty and it returns 0.
            TblDataCheckData = New FileFormat.DataCheckxStructure
            If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
                Me.DBname = TableFile
            End If
            If AutoAccess Then Open()
            IRec = GetRecordNumber("TblDataCheck", "")
            ' No records means there is nothing to load. The caller gets the default structure and
            ' the result 0.
            If IRec < 1 Then
                If AutoAccess Then Close()
                ReadTblDataCheck = 0
                Exit Function
            End If
            Sqlstr = "Select * FROM TblDataCheck"
            Dim SReader As SQLiteDataReader = Nothing
            Try
                Me._command.CommandText = Sqlstr
                SReader = Me._command.ExecuteReader()

                Dim Count As Integer, i As Integer
                Count = 1
                Do While True
                    ' Rows are read until HasRows is False, and later rows overwrite earlier
                    ' values field by field.
                    SReader.Read()
                    If SReader.HasRows = False Then Exit Do
                    For i = 0 To SReader.FieldCount - 1
                        If Not SReader.IsDBNull(i) Then
                            Select Case SReader.GetName(i)
                                Case "CheckExport"
                                    TblDataCheckData.CheckExport = CInt(SReader.Item("CheckExport"))
                                Case "Check3D"
                                    TblDataCheckData.Check3D = CInt(SReader.Item("Check3D"))
                                Case "CheckDraw"
                                    TblDataCheckData.CheckDraw = CInt(SReader.Item("CheckDraw"))
                                Case "CheckEstm"
                                    TblDataCheckData.CheckEstm = CInt(SReader.Item("CheckEstm"))
                                ' Columns other than the four flags are ignored.
                                Case Else
                            End Select
                        End If
                    Next i
                    Count = Count + 1
                Loop
                ' Count still at 1 means no row was handled, and this is reported as the failure
                ' code 10000.
                If Count < 2 Then EndFlg = 10000
                SReader.Close()
            Catch myException As SQLiteException
                EndFlg = myException.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                EndFlg = 10000

            Finally
                If SReader IsNot Nothing AndAlso Not SReader.IsClosed Then SReader.Close()
            End Try
            If EndFlg <> 0 Then
                _succeeded = False
            End If

            If AutoAccess Then Close()

            ReadTblDataCheck = EndFlg
        End Function

        ''' <summary>
        ''' Creates TblDataCheck with its four integer flag columns when the table is missing. The
        ''' result is False only if the command throws.
        ''' </summary>
        Private Function CreateTblDataCheck() As Boolean
            Dim Sqlstr As String
            Dim Bret As Boolean
            Bret = True

            ' IF NOT EXISTS makes this safe to run before every write. An existing table keeps its
            ' rows.
            Sqlstr = "CREATE TABLE " & " If Not EXISTS TblDataCheck( "
            Sqlstr = Sqlstr & "CheckExport Integer(1) ,"
            Sqlstr = Sqlstr & "Check3D Integer(1) ,"
            Sqlstr = Sqlstr & "CheckDraw Integer(1) ,"
            Sqlstr = Sqlstr & "CheckEstm Integer(1) )"

            Try
                Me._command.CommandText = Sqlstr
                ' A negative count from ExecuteNonQuery makes the method empty the table through
                ' ClearTable.
                If Me._command.ExecuteNonQuery() < 0 Then
                    Call ClearTable("TblDataCheck")
                End If
            Catch ex As Exception
                Bret = False
            Finally
            End Try

            CreateTblDataCheck = Bret
        End Function

    End Class
End Namespace
