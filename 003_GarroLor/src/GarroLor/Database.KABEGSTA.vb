' Creates three SQLite tables and moves wall status records between FileFormat.KABEGSTAxStructure
' arrays and the KABEGSTA and KABEGBuzai tables. WriteKABEGSTA inserts one KABEGSTA row per
' element and then calls WriteParts for each of the three part kinds (SPP, SBB, BRA), keyed by the
' parent Fugo. ReadKABEGSTA reads the parent rows first, closes that reader, and then calls
' ReadParts for each kind whose count is above zero. Every method shares the class's _command
' object, the AutoAccess open/close convention, _succeeded and _lastErrorMessage. Arrays are
' 1-based with element 0 unused, and results are 0 for success, 10000 for a general failure, or an
' SQLite error code.
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    '***********************************************************
    '*  TABLE VOIDSTA
    '***********************************************************
    Private Function CreateVoidStatusTable() As Boolean
        Dim wSql As String
        ' Starts True and only an exception from the command turns it False; the create calls in
        ' WriteKABEGSTA ignore this result.
        Dim wret As Boolean = True

        ' The statement uses IF NOT EXISTS, so an existing VOIDSTA table and its columns are kept
        ' as they are; WriteKABEGSTA does not call this function.
        wSql = "CREATE TABLE  IF NOT EXISTS VOIDSTA( "
        wSql = wSql & "ID INTEGER(4) Primary Key,"
        wSql = wSql & "Fugo TEXT(32) ,"
        wSql = wSql & "HATU REAL ,"
        wSql = wSql & "HTyp TEXT(1) ,"
        wSql = wSql & "VPAT TEXT(1) ,"
        wSql = wSql & "VBBB REAL ,"
        wSql = wSql & "VDDD REAL ,"
        wSql = wSql & "VPIT REAL ,"
        wSql = wSql & "SEUS_NUM1 INTEGER(4) ,"
        wSql = wSql & "SEUS_KEI1 TEXT(3) ,"
        wSql = wSql & "SEUS_NUM2 INTEGER(4) ,"
        wSql = wSql & "SEUS_KEI2 TEXT(3) ,"
        wSql = wSql & "SEDS_NUM1 INTEGER(4) ,"
        wSql = wSql & "SEDS_KEI1 TEXT(3) ,"
        wSql = wSql & "SEDS_NUM2 INTEGER(4) ,"
        wSql = wSql & "SEDS_KEI2 TEXT(3) ,"
        wSql = wSql & "SEUH_KEI1 TEXT(3) ,"
        wSql = wSql & "SEUH_KEI2 TEXT(3) ,"
        wSql = wSql & "SEUH_PIT REAL ,"
        wSql = wSql & "SEDH_KEI1 TEXT(3) ,"
        wSql = wSql & "SEDH_KEI2 TEXT(3) ,"
        wSql = wSql & "SEDH_PIT REAL ,"
        wSql = wSql & "SCUS_NUM1 INTEGER(4) ,"
        wSql = wSql & "SCUS_KEI1 TEXT(3) ,"
        wSql = wSql & "SCUS_NUM2 INTEGER(4) ,"
        wSql = wSql & "SCUS_KEI2 TEXT(3) ,"
        wSql = wSql & "SCDS_NUM1 INTEGER(4) ,"
        wSql = wSql & "SCDS_KEI1 TEXT(3) ,"
        wSql = wSql & "SCDS_NUM2 INTEGER(4) ,"
        wSql = wSql & "SCDS_KEI2 TEXT(3) ,"
        wSql = wSql & "SCUH_KEI1 TEXT(3) ,"
        wSql = wSql & "SCUH_KEI2 TEXT(3) ,"
        wSql = wSql & "SCUH_PIT REAL ,"
        wSql = wSql & "SCDH_KEI1 TEXT(3) ,"
        wSql = wSql & "SCDH_KEI2 TEXT(3) ,"
        wSql = wSql & "SCDH_PIT REAL ,"
        wSql = wSql & "LEUS_NUM1 INTEGER(4) ,"
        wSql = wSql & "LEUS_KEI1 TEXT(3) ,"
        wSql = wSql & "LEUS_NUM2 INTEGER(4) ,"
        wSql = wSql & "LEUS_KEI2 TEXT(3) ,"
        wSql = wSql & "LEDS_NUM1 INTEGER(4) ,"
        wSql = wSql & "LEDS_KEI1 TEXT(3) ,"
        wSql = wSql & "LEDS_NUM2 INTEGER(4) ,"
        wSql = wSql & "LEDS_KEI2 TEXT(3) ,"
        wSql = wSql & "LEUH_KEI1 TEXT(3) ,"
        wSql = wSql & "LEUH_KEI2 TEXT(3) ,"
        wSql = wSql & "LEUH_PIT REAL ,"
        wSql = wSql & "LEDH_KEI1 TEXT(3) ,"
        wSql = wSql & "LEDH_KEI2 TEXT(3) ,"
        wSql = wSql & "LEDH_PIT REAL ,"
        wSql = wSql & "LCUS_NUM1 INTEGER(4) ,"
        wSql = wSql & "LCUS_KEI1 TEXT(3) ,"
        wSql = wSql & "LCUS_NUM2 INTEGER(4) ,"
        wSql = wSql & "LCUS_KEI2 TEXT(3) ,"
        wSql = wSql & "LCDS_NUM1 INTEGER(4) ,"
        wSql = wSql & "LCDS_KEI1 TEXT(3) ,"
        wSql = wSql & "LCDS_NUM2 INTEGER(4) ,"
        wSql = wSql & "LCDS_KEI2 TEXT(3) ,"
        wSql = wSql & "LCUH_KEI1 TEXT(3) ,"
        wSql = wSql & "LCUH_KEI2 TEXT(3) ,"
        wSql = wSql & "LCUH_PIT REAL ,"
        wSql = wSql & "LCDH_KEI1 TEXT(3) ,"
        wSql = wSql & "LCDH_KEI2 TEXT(3) ,"
        wSql = wSql & "LCDH_PIT REAL ,"
        wSql = wSql & "SATUA REAL ,"
        wSql = wSql & "SATUB REAL ,"
        wSql = wSql & "SATUC REAL ,"
        wSql = wSql & "SATUD REAL ,"
        wSql = wSql & "SATUE REAL ,"
        wSql = wSql & "SATUF REAL ,"
        wSql = wSql & "SATUG REAL ,"
        wSql = wSql & "SATUH REAL ,"
        wSql = wSql & "SATUI REAL ,"
        wSql = wSql & "ActiveFlag INTEGER(1) )"
        ' _command is one shared command object, and each method here overwrites its CommandText
        ' and Parameters, so calls must not overlap.
        With _command
            Try
                .CommandText = wSql
                ' A negative count from ExecuteNonQuery leads to ClearTable on VOIDSTA; a zero or
                ' positive count leaves any existing rows alone.
                If .ExecuteNonQuery() < 0 Then
                    ClearTable("VOIDSTA")
                End If

            Catch ex As Exception
                ' The exception is swallowed here: _lastErrorMessage and _succeeded are left
                ' unchanged, unlike in the write and read functions.
                wret = False
            End Try
        End With
        Return wret
    End Function
    '***********************************************************
    '*  TABLE KABEGSTA
    '***********************************************************
    Private Function CreateKabegStatusTable() As Boolean
        Dim wSql As String
        Dim wret As Boolean = True

        ' Fugo is the primary key, so inserting a Fugo that already exists raises a constraint
        ' SQLiteException in WriteKABEGSTA. NSPP, NSBB and NBRA hold the counts that decide
        ' whether SPP, SBB or BRA rows are looked up in KABEGBuzai.
        wSql = "CREATE TABLE  IF NOT EXISTS KABEGSTA( "
        wSql = wSql & "Fugo TEXT(32) Primary Key,"
        wSql = wSql & "OrgPos INTEGER(1) ,"
        wSql = wSql & "NSPP INTEGER(2) ,"
        wSql = wSql & "NSBB INTEGER(2) ,"
        wSql = wSql & "NBRA INTEGER(2) )"
        With _command
            Try
                .CommandText = wSql
                If .ExecuteNonQuery() < 0 Then
                    ClearTable("KABEGSTA")
                End If

            Catch ex As Exception
                wret = False
            End Try
        End With
        Return wret
    End Function
    '***********************************************************
    '*  TABLE KABEGBuzai
    '***********************************************************
    Private Function CreateKabegBuzaiTable() As Boolean
        Dim wSql As String
        Dim wret As Boolean = True

        ' The composite key (Fugo, BzKind, Sno) allows one row per parent, kind and sequence
        ' number. Because WriteParts uses the array index as Sno, writing the same parent and kind
        ' twice fails on the key.
        wSql = "CREATE TABLE  IF NOT EXISTS KABEGBuzai( "
        wSql = wSql & "Fugo TEXT(32),"
        wSql = wSql & "BzKind TEXT(3),"
        wSql = wSql & "Sno Integer(2),"
        wSql = wSql & "BzFugo TEXT(32) ,"
        wSql = wSql & "Offset_SX REAL ,"
        wSql = wSql & "Offset_SZ REAL ,"
        wSql = wSql & "Offset_Sd REAL ,"
        wSql = wSql & "Offset_EX REAL ,"
        wSql = wSql & "Offset_EZ REAL ,"
        wSql = wSql & "Offset_Ed REAL ,"
        wSql = wSql & "Bkai Integer(3),"
        wSql = wSql & "Tkai Integer(3),"
        wSql = wSql & "AutoFlagS Integer(1),"
        wSql = wSql & "AutoFlagE Integer(1),"
        wSql = wSql & "Sigu_S Integer(1),"
        wSql = wSql & "Sigu_E Integer(1),"
        wSql = wSql & "Angle REAL ,"
        wSql = wSql & "Stretch_S REAL ,"
        wSql = wSql & "Stretch_E REAL ,"
        wSql = wSql & "Keijyo Integer(1),"
        wSql = wSql & "GroupId Integer(8),"
        wSql = wSql & "Primary Key(Fugo,BzKind,Sno))"
        With _command
            Try
                .CommandText = wSql
                If .ExecuteNonQuery() < 0 Then
                    ClearTable("KABEGBuzai")
                End If

            Catch ex As Exception
                wret = False
            End Try
        End With
        Return wret
    End Function
    '***********************************************************
    '*  KABEGSTAレコード　Write
    '***********************************************************
    Public Function WriteKABEGSTA(ByVal wdata() As FileFormat.KABEGSTAxStructure) As Integer
        Dim wSql As String
        Dim wret As Integer = 0

        ' When AutoAccess is False, the caller must already have opened the connection and is
        ' responsible for closing it.
        If AutoAccess = True Then
            Open()
        End If

        ' Both tables are ensured before the empty check, so they exist even when nothing is
        ' written.
        CreateKabegStatusTable()
        CreateKabegBuzaiTable()

        ' Element 0 is never written. For example, UBound 3 writes elements 1, 2 and 3, while
        ' Nothing or a one-element array returns 0 without inserting anything.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then
                Close()
            End If
            Return wret
        End If
        ' The parameterized insert text is built once; the parameters are rebuilt for each
        ' element.
        wSql = "INSERT INTO KABEGSTA("
        wSql = wSql & "Fugo,"
        wSql = wSql & "OrgPos,"
        wSql = wSql & "NSPP,"
        wSql = wSql & "NSBB,"
        wSql = wSql & "NBRA)"
        wSql = wSql & " VALUES (  "
        wSql = wSql & "@Fugo,"
        wSql = wSql & "@OrgPos,"
        wSql = wSql & "@NSPP,"
        wSql = wSql & "@NSBB,"
        wSql = wSql & "@NBRA)"
        Try
            With _command

                For i As Integer = 1 To UBound(wdata)
                    ' Parameters are cleared on each pass because the WriteParts calls below leave
                    ' their own twenty-one parameters on the shared _command.
                    .Parameters.Clear()
                    .Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                    .Parameters.Add("@OrgPos", DbType.Int16).Value = wdata(i).OrgPos
                    .Parameters.Add("@NSPP", DbType.Int16).Value = wdata(i).MainPartCount
                    .Parameters.Add("@NSBB", DbType.Int16).Value = wdata(i).SubPartCount
                    .Parameters.Add("@NBRA", DbType.Int16).Value = wdata(i).NBRA
                    ' CommandText is set again on each pass for the same reason: after WriteParts,
                    ' _command still holds the KABEGBuzai insert.
                    .CommandText = wSql
                    ' wret holds the latest result, and the loop stops at the first one that
                    ' is not 0.
                    wret = .ExecuteNonQuery()
                    ' A single inserted row reports 1, which maps to 0. A count of 0 or less maps
                    ' to 10000 and ends the loop.
                    If wret > 0 Then
                        wret = 0
                    Else
                        wret = 10000
                    End If
                    If wret <> 0 Then Exit For
                    ' The count only decides whether parts are written. WriteParts inserts every
                    ' element from 1 to UBound of the array, so MainPartCount 2 with MABAH UBound
                    ' 3 inserts three SPP rows.
                    If wdata(i).MainPartCount > 0 Then
                        wret = WriteParts("SPP", wdata(i).Fugo, wdata(i).MABAH)
                        If wret <> 0 Then Exit For
                    End If
                    If wdata(i).SubPartCount > 0 Then
                        wret = WriteParts("SBB", wdata(i).Fugo, wdata(i).SubParts)
                        If wret <> 0 Then Exit For
                    End If
                    If wdata(i).NBRA > 0 Then
                        wret = WriteParts("BRA", wdata(i).Fugo, wdata(i).VerticalParts)
                        If wret <> 0 Then Exit For
                    End If

                Next i
            End With


        Catch exap As SQLiteException

            ' The SQLite error code is returned as is, for example on a duplicate Fugo. This path
            ' does not set _lastErrorMessage.
            wret = exap.ErrorCode


        Catch ex As Exception
            _lastErrorMessage = ex.Message
            wret = 10000

        End Try

        ' Rows inserted before a failure stay in the tables, because the loop is not wrapped in a
        ' transaction; the failure is only recorded in _succeeded.
        If wret <> 0 Then
            _succeeded = False
        End If

        ' The connection is closed before UpdateJobInfo runs, so under AutoAccess UpdateJobInfo is
        ' called after Close.
        If AutoAccess = True Then
            Close()
        End If

        ' UpdateJobInfo runs only when every parent and part insert succeeded.
        If wret = 0 Then
            UpdateJobInfo()
        End If


        Return wret

    End Function

    '************************************************************
    '*   KABEGBuzai Write
    '*   Input; wKind -> 部材種別, wkey -> Fugo,
    '*          ByVal wdata() As FileFormat.KABEGSTAxStructure.KABEGSTAxParts
    '*   Output;  なし
    '*   Return; 0:SUccess other:Error
    '*********************************************************
    Private Function WriteParts(ByVal wKind As String, ByVal wkey As String, ByVal wdata() As FileFormat.KABEGSTAxStructure.KABEGSTAxParts) As Integer

        Dim wSql As String
        Dim wret As Integer = 0
        Dim wi As Integer

        ' An empty or missing parts array counts as success here. ReadParts, by contrast, treats
        ' zero matching rows as error 10000.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            Return 0
        End If

        wSql = "INSERT INTO KABEGBuzai("
        wSql = wSql & "Fugo,"
        wSql = wSql & "BzKind,"
        wSql = wSql & "Sno,"
        wSql = wSql & "BzFugo,"
        wSql = wSql & "Offset_SX,"
        wSql = wSql & "Offset_SZ,"
        wSql = wSql & "Offset_Sd,"
        wSql = wSql & "Offset_EX,"
        wSql = wSql & "Offset_EZ,"
        wSql = wSql & "Offset_Ed,"
        wSql = wSql & "Bkai,"
        wSql = wSql & "Tkai,"
        wSql = wSql & "AutoFlagS,"
        wSql = wSql & "AutoFlagE,"
        wSql = wSql & "Sigu_S,"
        wSql = wSql & "Sigu_E,"
        wSql = wSql & "Angle,"
        wSql = wSql & "Stretch_S,"
        wSql = wSql & "Stretch_E,"
        wSql = wSql & "Keijyo,"
        wSql = wSql & "GroupId)"
        wSql = wSql & " VALUES (  "
        wSql = wSql & "@Fugo,"
        wSql = wSql & "@BzKind,"
        wSql = wSql & "@Sno,"
        wSql = wSql & "@BzFugo,"
        wSql = wSql & "@Offset_SX,"
        wSql = wSql & "@Offset_SZ,"
        wSql = wSql & "@Offset_Sd,"
        wSql = wSql & "@Offset_EX,"
        wSql = wSql & "@Offset_EZ,"
        wSql = wSql & "@Offset_Ed,"
        wSql = wSql & "@Bkai,"
        wSql = wSql & "@Tkai,"
        wSql = wSql & "@AutoFlagS,"
        wSql = wSql & "@AutoFlagE,"
        wSql = wSql & "@Sigu_S,"
        wSql = wSql & "@Sigu_E,"
        wSql = wSql & "@Angle,"
        wSql = wSql & "@Stretch_S,"
        wSql = wSql & "@Stretch_E,"
        wSql = wSql & "@Keijyo,"
        wSql = wSql & "@GroupId)"

        Try
            With _command

                For wi = 1 To UBound(wdata)
                    .Parameters.Clear()
                    .Parameters.Add("@Fugo", DbType.String).Value = wkey
                    .Parameters.Add("@BzKind", DbType.String).Value = wKind
                    ' Sno is the array index, so the position in wdata sets the sequence number;
                    ' ReadParts does not copy Sno back.
                    .Parameters.Add("@Sno", DbType.Int16).Value = wi
                    ' Several columns do not share their field's name: BraceMark goes to BzFugo,
                    ' BlockNumber to Bkai, SegmentNumber to Tkai and Shape to Keijyo, and
                    ' ReadParts maps the same pairs back. Sigu and Stretch are each split into _S
                    ' and _E columns.
                    .Parameters.Add("@BzFugo", DbType.String).Value = wdata(wi).BraceMark
                    .Parameters.Add("@Offset_SX", DbType.Double).Value = wdata(wi).Offset_SX
                    .Parameters.Add("@Offset_SZ", DbType.Double).Value = wdata(wi).Offset_SZ
                    .Parameters.Add("@Offset_Sd", DbType.Double).Value = wdata(wi).Offset_Sd
                    .Parameters.Add("@Offset_EX", DbType.Double).Value = wdata(wi).Offset_EX
                    .Parameters.Add("@Offset_EZ", DbType.Double).Value = wdata(wi).Offset_EZ
                    .Parameters.Add("@Offset_Ed", DbType.Double).Value = wdata(wi).Offset_Ed
                    .Parameters.Add("@Bkai", DbType.Int16).Value = wdata(wi).BlockNumber
                    .Parameters.Add("@Tkai", DbType.Int16).Value = wdata(wi).SegmentNumber
                    .Parameters.Add("@AutoFlagS", DbType.Int16).Value = wdata(wi).AutoFlagS
                    .Parameters.Add("@AutoFlagE", DbType.Int16).Value = wdata(wi).AutoFlagE
                    .Parameters.Add("@Sigu_S", DbType.Int16).Value = wdata(wi).Sigu.S
                    .Parameters.Add("@Sigu_E", DbType.Int16).Value = wdata(wi).Sigu.E
                    .Parameters.Add("@Angle", DbType.Double).Value = wdata(wi).Angle
                    .Parameters.Add("@Stretch_S", DbType.Double).Value = wdata(wi).Stretch.S
                    .Parameters.Add("@Stretch_E", DbType.Double).Value = wdata(wi).Stretch.E
                    .Parameters.Add("@Keijyo", DbType.Int16).Value = wdata(wi).Shape
                    .Parameters.Add("@GroupId", DbType.Int32).Value = wdata(wi).GroupId

                    .CommandText = wSql
                    ' A count of 0 or less neither stops this loop nor becomes 10000 here; only an
                    ' exception ends it early. The value returned is therefore the result of the
                    ' last insert.
                    wret = .ExecuteNonQuery()
                    If wret > 0 Then
                        wret = 0
                    End If


                Next
            End With
        Catch exap As SQLiteException

            ' The SQLite error code is passed back to WriteKABEGSTA, which stops its loop on any
            ' nonzero result.
            wret = exap.ErrorCode


        Catch ex As Exception
            _lastErrorMessage = ex.Message
            wret = 10000

        End Try

        Return wret


    End Function

    '***********************************************************
    '*  KABEGSTAレコード　Read
    '*  Input:
    '*  Output:rdatas - データ構造体
    '*      return 0: 成功,other: DB error;  
    '***********************************************************
    Public Function ReadKABEGSTA(ByRef rdatas() As FileFormat.KABEGSTAxStructure, Optional ByVal whereinfo As String = "Select * FROM KABEGSTA") As Integer
        Dim wret As Integer = 0
        Dim dr As SQLiteDataReader
        Dim wrec As Integer
        Dim i As Integer
        Dim wstr As String


        ' Resetting rdatas to a single unused slot means an early return hands back no stale
        ' records.
        ReDim rdatas(0)

        If AutoAccess = True Then
            Open()
        End If

        ' The count comes from the whole KABEGSTA table with no filter, and it sizes rdatas
        ' whatever whereinfo selects.
        wrec = GetRecordNumber("KABEGSTA", "")
        If wrec < 1 Then
            If AutoAccess = True Then
                Close()
            End If
            ' An empty table counts as success, and rdatas holds only slot 0.
            Return 0
        Else

            ' Slots 1 to wrec each get a fresh structure, so fields whose columns are NULL or
            ' absent keep that structure's defaults.
            ReDim rdatas(wrec)
            For i = 1 To wrec
                rdatas(i) = New FileFormat.KABEGSTAxStructure
            Next

            Try
                With _command
                    ' whereinfo is the complete SELECT text and is executed as given, not appended
                    ' as a WHERE clause; the default reads every row.
                    .CommandText = whereinfo
                    dr = .ExecuteReader()
                    wrec = 1

                    Do
                        dr.Read()
                        If dr.HasRows = False Then Exit Do
                        ' Columns are matched by name, so the SELECT may return them in any order;
                        ' names not listed below are ignored.
                        For i = 0 To dr.FieldCount - 1
                            If dr.IsDBNull(i) = True Then Continue For
                            wstr = dr.GetName(i)
                            Select Case wstr
                                Case "Fugo"
                                    rdatas(wrec).Fugo = dr("Fugo")
                                Case "OrgPos"
                                    rdatas(wrec).OrgPos = dr("OrgPos")
                                Case "NSPP"
                                    rdatas(wrec).MainPartCount = dr("NSPP")
                                Case "NSBB"
                                    rdatas(wrec).SubPartCount = dr("NSBB")
                                Case "NBRA"
                                    rdatas(wrec).NBRA = dr("NBRA")

                            End Select
                        Next
                        wrec += 1
                    Loop
                    ' The reader is closed before any ReadParts call, because those calls run new
                    ' queries on the same _command.
                    dr.Close()

                    ' wrec starts at 1 and rises once per copied row, so a value below 2 means no
                    ' row was read even though the count was positive; this is reported as 10000.
                    If wrec < 2 Then
                        wret = 10000
                    Else
                        'C----各種部材を設定する
                        For i = 1 To wrec - 1

                            ' A part count above zero with no matching KABEGBuzai rows makes
                            ' ReadParts return 10000. Any part error, including an SQLite code, is
                            ' collapsed to 10000 and stops at the first failing record.
                            If rdatas(i).MainPartCount > 0 Then
                                wret = ReadParts("SPP", rdatas(i).Fugo, rdatas(i).MABAH)
                                If wret <> 0 Then
                                    wret = 10000
                                    Exit For
                                End If
                            End If
                            If rdatas(i).SubPartCount > 0 Then
                                wret = ReadParts("SBB", rdatas(i).Fugo, rdatas(i).SubParts)
                                If wret <> 0 Then
                                    wret = 10000
                                    Exit For
                                End If
                            End If

                            If rdatas(i).NBRA > 0 Then
                                wret = ReadParts("BRA", rdatas(i).Fugo, rdatas(i).VerticalParts)
                                If wret <> 0 Then
                                    wret = 10000
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                End With

            Catch exloc As SQLiteException


                ' An SQLite code is returned only when this method's own reads raise an exception;
                ' part failures were already mapped to 10000.
                wret = exloc.ErrorCode


            Catch ex As Exception
                _lastErrorMessage = ex.Message
                wret = 10000

            End Try

        End If

        If wret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then
            Close()
        End If

        Return wret
    End Function
    '************************************************************
    '*   KABEGBuzai Read
    '*   Input;wKind -> 部材種別 ,wKey -> Fugo ,ByRef rAI() 受け取る
    '*              KABEGSTAxStructure.KABEGSTAxParts()配列
    '*   Output;   rAIのデータ
    '*   Return; 0:SUccess other:Error
    '*********************************************************
    Private Function ReadParts(ByVal wKind As String, ByVal wKey As String, ByRef rAI() As FileFormat.KABEGSTAxStructure.KABEGSTAxParts) As Integer

        Dim wSql As String
        Dim wret As Integer = 0
        Dim dr As SQLiteDataReader
        Dim wrec As Integer
        Dim i As Integer
        Dim j As Integer
        Dim wstr As String

        ' rAI is reset to a single slot, so a lookup that finds nothing leaves no earlier parts in
        ' the caller's array.
        ReDim rAI(0)

        ' Single quotes are doubled so the keys can sit inside SQL string literals; for example,
        ' O'K becomes 'O''K'. The same filter is used to count and to select, so rAI is sized to
        ' match the selected rows.
        wrec = GetRecordNumber("KABEGBuzai", " WHERE Fugo='" & Replace(wKey, "'", "''") & "' And BzKind='" & Replace(wKind, "'", "''") & "'")
        If wrec < 1 Then
            ' Zero rows for this parent and kind is treated as error 10000, and ReadKABEGSTA calls
            ' this function only when the parent's count is above zero.
            Return 10000
        End If

        ReDim rAI(wrec)
        For i = 1 To wrec
            rAI(i) = New FileFormat.KABEGSTAxStructure.KABEGSTAxParts
        Next

        ' The query has no ORDER BY, so parts land in rAI in the order SQLite returns them rather
        ' than by Sno.
        wSql = "Select * FROM KABEGBuzai" & " WHERE Fugo='" & Replace(wKey, "'", "''") & "' And BzKind='" & Replace(wKind, "'", "''") & "'"
        Try
            With _command
                .CommandText = wSql
                dr = .ExecuteReader()
                i = 1

                Do
                    dr.Read()
                    If dr.HasRows = False Then Exit Do
                    For j = 0 To dr.FieldCount - 1
                        If dr.IsDBNull(j) = True Then Continue For
                        wstr = dr.GetName(j)
                        Select Case wstr
                            Case "Fugo"
                                rAI(i).Fugo = dr("Fugo")
                            Case "BzKind"
                                rAI(i).BzKind = dr("BzKind")
                            Case "BzFugo"
                                rAI(i).BraceMark = dr("BzFugo")
                            Case "Offset_SX"
                                rAI(i).Offset_SX = dr("Offset_SX")
                            Case "Offset_SZ"
                                rAI(i).Offset_SZ = dr("Offset_SZ")
                            Case "Offset_Sd"
                                rAI(i).Offset_Sd = dr("Offset_Sd")
                            Case "Offset_EX"
                                rAI(i).Offset_EX = dr("Offset_EX")
                            Case "Offset_EZ"
                                rAI(i).Offset_EZ = dr("Offset_EZ")
                            Case "Offset_Ed"
                                rAI(i).Offset_Ed = dr("Offset_Ed")
                            Case "Bkai"
                                rAI(i).BlockNumber = dr("Bkai")
                            Case "Tkai"
                                rAI(i).SegmentNumber = dr("Tkai")
                            Case "AutoFlagS"
                                rAI(i).AutoFlagS = dr("AutoFlagS")
                            Case "AutoFlagE"
                                rAI(i).AutoFlagE = dr("AutoFlagE")
                            Case "Sigu_S"
                                rAI(i).Sigu.S = dr("Sigu_S")
                            Case "Sigu_E"
                                rAI(i).Sigu.E = dr("Sigu_E")
                            Case "Angle"
                                rAI(i).Angle = dr("Angle")
                            Case "Stretch_S"
                                rAI(i).Stretch.S = dr("Stretch_S")
                            Case "Stretch_E"
                                rAI(i).Stretch.E = dr("Stretch_E")
                            Case "Keijyo"
                                rAI(i).Shape = dr("Keijyo")
                            Case "GroupId"
                                rAI(i).GroupId = dr("GroupId")
                        End Select
                    Next
                    i += 1
                Loop

                ' i starts at 1 and rises once per copied row, so a value below 2 means no row was
                ' read, which is reported as 10000.
                If i < 2 Then
                    wret = 10000
                End If
                dr.Close()


            End With
        Catch exap As SQLiteException

            ' The SQLite error code is returned, and ReadKABEGSTA replaces it with 10000.
            wret = exap.ErrorCode


        Catch ex As Exception
            _lastErrorMessage = ex.Message
            wret = 10000

        End Try

        Return wret

    End Function

End Class
End Namespace
