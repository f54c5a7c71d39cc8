' Stores and loads design-strength settings (a type code FcShu and a value Fc for each of twenty
' numbered slots, the twentieth being VOID) in the SQLite tables MATESTD and MATEZS. MATESTD holds
' one set for the whole job. MATEZS holds one set per floor index Sou, plus an optional base set
' under Sou -1. The file also writes rebar settings into MATETKSTD. Every public method opens the
' connection when AutoAccess is set, closes it on each exit path, and shares the single _command
' object. Writers create the table if needed, upsert one row per non-Nothing slot and refresh job
' info only on success. Readers start from the active preset found through ReadMateFcAll and
' overlay the stored rows. Results are 0, a SQLite error code, or 10000 for other failures.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "設計基準強度 (MATESTD) 読み書き"

    ''' <summary>
    ''' MATESTD テーブルの書き込み
    ''' </summary>
    Public Function WriteMATESTD(wdata As FileFormat.MATESTDxStructure) As Integer
        Dim sqlstr As String
        ' errcode starts at 0, so a Nothing wdata returns success after the table has been created
        ' but without writing any row.
        Dim errcode As Integer = 0

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Open
            Call Open()
        End If

        '書き込み用の MATESTD テーブルの作成
        Call EnsureMatestdTable()

        '書き込み内容がない場合は,書き込まない
        If wdata Is Nothing Then
            '自動処理の場合
            If Me.AutoAccess = True Then
                '--- Close
                Call Close()
            End If
            Return errcode
        End If

        'レコードの更新
        'SQL文の作成(INSERT or UPDATE)
        '基本SQL文の作成(INSERT)
        sqlstr = "INSERT  OR REPLACE  INTO MATESTD("
        ' The statement text is built once and reused for every slot, and only the bound
        ' parameters change. Because Buzai is the primary key, INSERT OR REPLACE overwrites an
        ' existing row for that slot number. Rows for slots left Nothing in wdata are not touched.
        sqlstr += "Buzai,"
        sqlstr += "FcShu,"
        sqlstr += "Fc)"
        sqlstr += " VALUES (  "
        sqlstr += "@Buzai,"
        sqlstr += "@FcShu,"
        sqlstr += "@Fc)"

        Try
            ' Slot numbers 1 to 19 go with Grade01 to Grade19 and 20 goes with VOID, the same
            ' numbering SetMatestdValue uses when reading back, so both must change together.
            ' errcode is overwritten by every call, so after the sequence it holds the result of
            ' the last insert that ran.
            If wdata.Grade01 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 1, wdata.Grade01.FcShu, wdata.Grade01.Fc)
            If wdata.Grade02 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 2, wdata.Grade02.FcShu, wdata.Grade02.Fc)
            If wdata.Grade03 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 3, wdata.Grade03.FcShu, wdata.Grade03.Fc)
            If wdata.Grade04 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 4, wdata.Grade04.FcShu, wdata.Grade04.Fc)
            If wdata.Grade05 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 5, wdata.Grade05.FcShu, wdata.Grade05.Fc)

            If wdata.Grade06 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 6, wdata.Grade06.FcShu, wdata.Grade06.Fc)
            If wdata.Grade07 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 7, wdata.Grade07.FcShu, wdata.Grade07.Fc)
            If wdata.Grade08 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 8, wdata.Grade08.FcShu, wdata.Grade08.Fc)
            If wdata.Grade09 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 9, wdata.Grade09.FcShu, wdata.Grade09.Fc)
            If wdata.Grade10 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 10, wdata.Grade10.FcShu, wdata.Grade10.Fc)
            If wdata.Grade11 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 11, wdata.Grade11.FcShu, wdata.Grade11.Fc)

            If wdata.Grade12 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 12, wdata.Grade12.FcShu, wdata.Grade12.Fc)
            If wdata.Grade13 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 13, wdata.Grade13.FcShu, wdata.Grade13.Fc)
            If wdata.Grade14 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 14, wdata.Grade14.FcShu, wdata.Grade14.Fc)
            If wdata.Grade15 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 15, wdata.Grade15.FcShu, wdata.Grade15.Fc)

            If wdata.Grade16 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 16, wdata.Grade16.FcShu, wdata.Grade16.Fc)
            If wdata.Grade17 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 17, wdata.Grade17.FcShu, wdata.Grade17.Fc)

            If wdata.Grade18 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 18, wdata.Grade18.FcShu, wdata.Grade18.Fc)
            If wdata.Grade19 IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 19, wdata.Grade19.FcShu, wdata.Grade19.Fc)

            If wdata.VOID IsNot Nothing Then errcode = ExecuteMatestdInsert(sqlstr, 20, wdata.VOID.FcShu, wdata.VOID.Fc)


        Catch ex As SQLiteException
            ' A SQLite exception skips all remaining slots and returns the library's error code.
            errcode = ex.ErrorCode
        Catch ex As Exception
            '例外が発生した時
            _lastErrorMessage = ex.Message
            ' Any other exception is reported as 10000, and its message is kept in
            ' _lastErrorMessage.
            errcode = 10000
        End Try

        ' This method only clears _succeeded and never sets it back to True.
        If errcode <> 0 Then _succeeded = False

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Close
            Call Close()
        End If

        ' Job info is refreshed only after a write that ended with code 0, and after the
        ' connection has been closed in AutoAccess mode.
        If errcode = 0 Then
            UpdateJobInfo()
        End If

        WriteMATESTD = errcode
    End Function

    ''' <summary>
    ''' MATESTD テーブルの読み込み
    ''' </summary>
    Public Function ReadMATESTD(ByRef rdata As FileFormat.MATESTDxStructure) As Integer
        Dim sqlstr As String
        Dim errcode As Integer = 0
        Dim i As Integer
        Dim cnt As Integer
        Dim Buzai As Integer
        Dim FcShu As String = String.Empty
        Dim Fc As Double
        Dim reader As SQLiteDataReader = Nothing

        ' rdata is replaced outright, so whatever the caller passed in is discarded.
        rdata = New FileFormat.MATESTDxStructure()

        '使用中の強度設定を初期値とする
        Dim ctrl(0) As FileFormat.MateFcCtrlxStructure
        ' The first control entry from index 1 upward whose UseFlag is "1" becomes the starting
        ' value, and slots with no stored row keep its values. If ReadMateFcAll fails or no entry
        ' is flagged, rdata stays the new empty structure. This lookup runs before this method's
        ' own Open call.
        If ReadMateFcAll(ctrl) = 0 Then
            For k As Integer = 1 To UBound(ctrl)
                If ctrl(k).UseFlag = "1" Then
                    rdata = ctrl(k).MateFC.Clone()
                    Exit For
                End If
            Next
        End If

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Open
            Call Open()
        End If

        ' An empty table is not an error: the method returns 0, and rdata holds just the preset.
        cnt = GetRecordNumber("MATESTD", "")
        If cnt < 1 Then
            '自動処理の場合
            If Me.AutoAccess = True Then
                '--- Close
                Call Close()
            End If
            Return 0
        End If

        sqlstr = "SELECT * FROM MATESTD"
        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader()
            cnt = 1
            Do
                ' cnt counts decoded rows starting from 1. The loop leaves when HasRows reports
                ' False after a Read.
                reader.Read()
                If Not reader.HasRows Then Exit Do

                ' Columns are matched by name and NULL columns are skipped. Buzai, FcShu and Fc
                ' are declared outside the loop, so a NULL column keeps the previous row's value
                ' for that variable.
                For i = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(i) Then
                        Select Case reader.GetName(i)
                            Case "Buzai"
                                Buzai = CInt(reader("Buzai"))
                            Case "FcShu"
                                FcShu = CStr(reader("FcShu"))
                            Case "Fc"
                                Fc = CDbl(reader("Fc"))
                        End Select
                    End If
                Next

                ' Each row overwrites one slot. For example, a row with Buzai 3 replaces Grade03's
                ' FcShu and Fc and leaves the other slots at their preset values. SetMatestdValue
                ' always returns 0, so errcode stays 0 here.
                errcode = SetMatestdValue(rdata, Buzai, FcShu, Fc)
                cnt += 1
            Loop
            ' If cnt is still 1, no row was decoded even though GetRecordNumber reported rows, and
            ' this is reported as 10000.
            If cnt < 2 Then errcode = 10000
            reader.Close()

        Catch ex As SQLiteException
            errcode = ex.ErrorCode
        Catch ex As Exception
            '例外が発生した時
            _lastErrorMessage = ex.Message
            errcode = 10000
        Finally
            ' The Finally block also closes the reader on the exception paths, so no open reader
            ' is left on the shared command's connection.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If errcode <> 0 Then _succeeded = False

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Close
            Call Close()
        End If

        ReadMATESTD = errcode
    End Function

    ''' <summary>
    ''' Creates MATESTD if it does not exist, with Buzai as the single primary key so that each slot
    ''' number holds at most one row. It returns False on any exception instead of throwing, and
    ''' WriteMATESTD does not check that result.
    ''' </summary>
    Private Function EnsureMatestdTable() As Boolean
        Dim sqlstr As String
        Dim res As Boolean = True

        '書き込み用の MATESTD テーブルの作成
        sqlstr = "CREATE TABLE  IF NOT EXISTS MATESTD( "
        sqlstr += "Buzai INTEGER(2) Primary Key,"
        sqlstr += "FcShu TEXT(2) ,"
        sqlstr += "Fc REAL )"
        Try
            _command.CommandText = sqlstr
            ' A negative count from ExecuteNonQuery causes the MATESTD rows to be emptied through
            ' ClearTable.
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("MATESTD")
            End If
        Catch ex As Exception
            res = False
        End Try

        EnsureMatestdTable = res
    End Function

    ''' <summary>
    ''' Binds the slot number, type code and value, then runs the given upsert on the shared
    ''' _command. A positive affected-row count becomes 0, zero becomes 10000, and a negative count
    ''' is returned unchanged. Buzai is bound as Int16.
    ''' </summary>
    Private Function ExecuteMatestdInsert(sqlstr As String, Buzai As Integer, FcShu As String, Fc As Double) As Integer
        Dim res As Integer

        ' _command is shared by every statement in the class, so parameters from an earlier
        ' statement must be removed before binding new ones.
        _command.Parameters.Clear()
        _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
        _command.Parameters.Add("@FcShu", DbType.String).Value = FcShu
        _command.Parameters.Add("@Fc", DbType.Double).Value = Fc

        _command.CommandText = sqlstr
        res = _command.ExecuteNonQuery()
        If res > 0 Then
            res = 0
        ElseIf res = 0 Then
            res = 10000
        End If

        ExecuteMatestdInsert = res
    End Function
    ''' <summary>
    ''' Copies one stored row into the member of rdata chosen by Buzai: 1 to 19 select Grade01 to
    ''' Grade19 and 20 selects VOID. Numbers outside 1 to 20 match no Case and are ignored. It
    ''' assigns into the existing member object, so the selected member must not be Nothing. res is
    ''' never changed, so the result is always 0.
    ''' </summary>
    Private Function SetMatestdValue(ByRef rdata As FileFormat.MATESTDxStructure,
                                  Buzai As Integer, FcShu As String, Fc As Double) As Integer
        Dim res As Integer = 0

        Select Case Buzai
            Case 1
                rdata.Grade01.FcShu = FcShu
                rdata.Grade01.Fc = Fc
            Case 2
                rdata.Grade02.FcShu = FcShu
                rdata.Grade02.Fc = Fc
            Case 3
                rdata.Grade03.FcShu = FcShu
                rdata.Grade03.Fc = Fc
            Case 4
                rdata.Grade04.FcShu = FcShu
                rdata.Grade04.Fc = Fc
            Case 5
                rdata.Grade05.FcShu = FcShu
                rdata.Grade05.Fc = Fc
            Case 6
                rdata.Grade06.FcShu = FcShu
                rdata.Grade06.Fc = Fc
            Case 7
                rdata.Grade07.FcShu = FcShu
                rdata.Grade07.Fc = Fc
            Case 8
                rdata.Grade08.FcShu = FcShu
                rdata.Grade08.Fc = Fc
            Case 9
                rdata.Grade09.FcShu = FcShu
                rdata.Grade09.Fc = Fc
            Case 10
                rdata.Grade10.FcShu = FcShu
                rdata.Grade10.Fc = Fc
            Case 11
                rdata.Grade11.FcShu = FcShu
                rdata.Grade11.Fc = Fc
            Case 12
                rdata.Grade12.FcShu = FcShu
                rdata.Grade12.Fc = Fc

            Case 13
                rdata.Grade13.FcShu = FcShu
                rdata.Grade13.Fc = Fc
            Case 14
                rdata.Grade14.FcShu = FcShu
                rdata.Grade14.Fc = Fc

            Case 15
                rdata.Grade15.FcShu = FcShu
                rdata.Grade15.Fc = Fc
            Case 16
                rdata.Grade16.FcShu = FcShu
                rdata.Grade16.Fc = Fc
            Case 17
                rdata.Grade17.FcShu = FcShu
                rdata.Grade17.Fc = Fc
            Case 18

                rdata.Grade18.FcShu = FcShu
                rdata.Grade18.Fc = Fc
            Case 19

                rdata.Grade19.FcShu = FcShu
                rdata.Grade19.Fc = Fc

            Case 20

                rdata.VOID.FcShu = FcShu
                rdata.VOID.Fc = Fc

        End Select

        SetMatestdValue = res
    End Function

#End Region

#Region "MATEZS 読み書き"

    ''' <summary>
    ''' MATEZSテーブル書きこみ
    ''' </summary>
    Public Function WriteMATEZS(wdata() As FileFormat.MATESTDxStructure,
                                Optional Basedata As FileFormat.MATESTDxStructure = Nothing) As Integer
        Dim sqlstr As String
        Dim errcode As Integer = 0

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Open
            Call Open()
        End If

        '書き込み用の MATEZSテーブル作成
        Call EnsureMatezsTable()

        '書き込み内容がない場合は,書き込まない
        If (wdata Is Nothing OrElse UBound(wdata) < 1) And Basedata Is Nothing Then
            '自動処理の場合
            If Me.AutoAccess = True Then
                '--- Close
                Call Close()
            End If
            ' The method returns without writing only when Basedata is Nothing and wdata is
            ' Nothing or has a bound below 1. In that case a single-element wdata is not written
            ' either.
            Return errcode
        End If

        'レコードの更新
        'SQL文の作成(INSERT or UPDATE)
        '基本SQL文の作成(INSERT)
        sqlstr = "INSERT  OR REPLACE  INTO MATEZS("
        ' Sou and Buzai together form the primary key, so each pair of floor index and slot has
        ' one row, which INSERT OR REPLACE overwrites.
        sqlstr += "Sou,"
        sqlstr += "Buzai,"
        sqlstr += "FcShu,"
        sqlstr += "Fc)"
        sqlstr += " VALUES (  "
        sqlstr += "@Sou,"
        sqlstr += "@Buzai,"
        sqlstr += "@FcShu,"
        sqlstr += "@Fc)"

        Try
            Dim i As Integer
            ' Floors are written from index 0 up to UBound(wdata), and the array index is stored
            ' as Sou. A Nothing wdata gives an upper bound of -1, so the loop is skipped. For
            ' example, wdata with bound 3 writes Sou 0, 1, 2 and 3, with up to 20 rows each.
            For i = 0 To If(wdata Is Nothing, -1, UBound(wdata))
                If wdata(i).Grade01 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 1, wdata(i).Grade01.FcShu, wdata(i).Grade01.Fc)
                If wdata(i).Grade02 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 2, wdata(i).Grade02.FcShu, wdata(i).Grade02.Fc)
                If wdata(i).Grade03 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 3, wdata(i).Grade03.FcShu, wdata(i).Grade03.Fc)
                If wdata(i).Grade04 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 4, wdata(i).Grade04.FcShu, wdata(i).Grade04.Fc)
                If wdata(i).Grade05 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 5, wdata(i).Grade05.FcShu, wdata(i).Grade05.Fc)

                If wdata(i).Grade06 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 6, wdata(i).Grade06.FcShu, wdata(i).Grade06.Fc)
                If wdata(i).Grade07 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 7, wdata(i).Grade07.FcShu, wdata(i).Grade07.Fc)
                If wdata(i).Grade08 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 8, wdata(i).Grade08.FcShu, wdata(i).Grade08.Fc)
                If wdata(i).Grade09 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 9, wdata(i).Grade09.FcShu, wdata(i).Grade09.Fc)
                If wdata(i).Grade10 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 10, wdata(i).Grade10.FcShu, wdata(i).Grade10.Fc)
                If wdata(i).Grade11 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 11, wdata(i).Grade11.FcShu, wdata(i).Grade11.Fc)

                If wdata(i).Grade12 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 12, wdata(i).Grade12.FcShu, wdata(i).Grade12.Fc)
                If wdata(i).Grade13 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 13, wdata(i).Grade13.FcShu, wdata(i).Grade13.Fc)
                If wdata(i).Grade14 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 14, wdata(i).Grade14.FcShu, wdata(i).Grade14.Fc)
                If wdata(i).Grade15 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 15, wdata(i).Grade15.FcShu, wdata(i).Grade15.Fc)

                If wdata(i).Grade16 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 16, wdata(i).Grade16.FcShu, wdata(i).Grade16.Fc)
                If wdata(i).Grade17 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 17, wdata(i).Grade17.FcShu, wdata(i).Grade17.Fc)

                If wdata(i).Grade18 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 18, wdata(i).Grade18.FcShu, wdata(i).Grade18.Fc)
                If wdata(i).Grade19 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 19, wdata(i).Grade19.FcShu, wdata(i).Grade19.Fc)

                If wdata(i).VOID IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 20, wdata(i).VOID.FcShu, wdata(i).VOID.Fc)
            Next

            ' The base set reuses i as the Sou value -1. ReadMATEZS recognizes -1 and routes those
            ' rows into Basedata instead of into a floor entry.
            If Basedata IsNot Nothing Then
                '基準強度
                i = -1
                If Basedata.Grade01 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 1, Basedata.Grade01.FcShu, Basedata.Grade01.Fc)
                If Basedata.Grade02 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 2, Basedata.Grade02.FcShu, Basedata.Grade02.Fc)
                If Basedata.Grade03 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 3, Basedata.Grade03.FcShu, Basedata.Grade03.Fc)
                If Basedata.Grade04 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 4, Basedata.Grade04.FcShu, Basedata.Grade04.Fc)
                If Basedata.Grade05 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 5, Basedata.Grade05.FcShu, Basedata.Grade05.Fc)

                If Basedata.Grade06 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 6, Basedata.Grade06.FcShu, Basedata.Grade06.Fc)
                If Basedata.Grade07 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 7, Basedata.Grade07.FcShu, Basedata.Grade07.Fc)
                If Basedata.Grade08 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 8, Basedata.Grade08.FcShu, Basedata.Grade08.Fc)
                If Basedata.Grade09 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 9, Basedata.Grade09.FcShu, Basedata.Grade09.Fc)
                If Basedata.Grade10 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 10, Basedata.Grade10.FcShu, Basedata.Grade10.Fc)
                If Basedata.Grade11 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 11, Basedata.Grade11.FcShu, Basedata.Grade11.Fc)

                If Basedata.Grade12 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 12, Basedata.Grade12.FcShu, Basedata.Grade12.Fc)
                If Basedata.Grade13 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 13, Basedata.Grade13.FcShu, Basedata.Grade13.Fc)
                If Basedata.Grade14 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 14, Basedata.Grade14.FcShu, Basedata.Grade14.Fc)
                If Basedata.Grade15 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 15, Basedata.Grade15.FcShu, Basedata.Grade15.Fc)

                If Basedata.Grade16 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 16, Basedata.Grade16.FcShu, Basedata.Grade16.Fc)
                If Basedata.Grade17 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 17, Basedata.Grade17.FcShu, Basedata.Grade17.Fc)

                If Basedata.Grade18 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 18, Basedata.Grade18.FcShu, Basedata.Grade18.Fc)
                If Basedata.Grade19 IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 19, Basedata.Grade19.FcShu, Basedata.Grade19.Fc)

                If Basedata.VOID IsNot Nothing Then errcode = ExecuteMatezsInsert(sqlstr, i, 20, Basedata.VOID.FcShu, Basedata.VOID.Fc)

            End If
        Catch ex As SQLiteException
            errcode = ex.ErrorCode
        Catch ex As Exception
            '例外が発生した時
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try

        If errcode <> 0 Then _succeeded = False

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Close
            Call Close()
        End If

        If errcode = 0 Then
            UpdateJobInfo()
        End If

        WriteMATEZS = errcode

    End Function

    ''' <summary>
    ''' MATEZSテーブル読み込み
    ''' </summary>
    Public Function ReadMATEZS(ByRef rdata() As FileFormat.MATESTDxStructure,
                               Optional ByRef Basedata As FileFormat.MATESTDxStructure = Nothing) As Integer
        Dim sqlstr As String
        Dim errcode As Integer = 0
        Dim i As Integer
        Dim cnt As Integer
        Dim Sou As Integer
        Dim Buzai As Integer
        Dim FcShu As String = String.Empty
        Dim Fc As Double
        Dim reader As SQLiteDataReader = Nothing
        ' maxSou receives the largest stored Sou, and once the table has rows it becomes the upper
        ' bound of rdata.
        Dim maxSou As Integer

        ' Both outputs are reset first, so contents passed in by the caller never reach the
        ' result.
        ReDim rdata(0)
        Basedata = New FileFormat.MATESTDxStructure()

        '使用中の強度設定を初期値とする
        Dim ctrl(0) As FileFormat.MateFcCtrlxStructure
        ' When an active preset exists, Basedata takes a copy of it and every floor entry starts
        ' as another clone of it.
        If ReadMateFcAll(ctrl) = 0 Then
            Dim found As Integer = 0
            For k As Integer = 1 To UBound(ctrl)
                If ctrl(k).UseFlag = "1" Then
                    Basedata = ctrl(k).MateFC.Clone()
                    found = 1
                    Exit For
                End If
            Next
            If found = 1 Then
                Dim kei001 As New FileFormat.KEI001xStructure()
                If ReadKEI001(kei001) = 0 Then
                    ' The bound is Zkai1 + Zkai2 + Zkai3 + 2. For example, Zkai1 3, Zkai2 1 and
                    ' Zkai3 0 give bound 6 and seven entries, each a separate clone of the preset.
                    ' If ReadKEI001 fails, rdata stays the single element set above.
                    ReDim rdata(kei001.Zkai1 + kei001.Zkai2 + kei001.Zkai3 + 1 + 1)
                    For k As Integer = 0 To UBound(rdata)
                        rdata(k) = Basedata.Clone()
                    Next
                End If
            End If
        End If

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Open
            Call Open()
        End If

        ' Each floor stores up to 20 rows (Buzai 1 to 20) and the Sou = -1 base set is optional,
        ' so the floor array is sized from the largest stored Sou.
        cnt = GetRecordNumber("MATEZS", "")
        ' With an empty table the method returns early and rdata
        ' keeps the per-floor copies of the active preset built above.
        If cnt < 1 Then
            '自動処理の場合
            If Me.AutoAccess = True Then
                '--- Close
                Call Close()
            End If
            Return 0
        End If

        ' When rows exist, the preset-filled array is discarded and rebuilt from the largest
        ' stored Sou with newly constructed structures rather than preset clones. For example,
        ' rows with Sou 0 to 4 give rdata(0) to rdata(4). If every row has Sou -1, the bound is -1
        ' and rdata has no elements. This query runs outside the Try block, so an exception here
        ' leaves the method instead of becoming an error code.
        _command.CommandText = "SELECT MAX(Sou) FROM MATEZS"
        maxSou = CInt(_command.ExecuteScalar())
        ReDim rdata(maxSou)
        For i = 0 To maxSou
            rdata(i) = New FileFormat.MATESTDxStructure()
        Next

        sqlstr = "SELECT * FROM MATEZS"
        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader()
            cnt = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do

                For i = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(i) Then
                        Select Case reader.GetName(i)
                            Case "Sou"
                                Sou = CInt(reader("Sou"))
                            Case "Buzai"
                                Buzai = CInt(reader("Buzai"))
                            Case "FcShu"
                                FcShu = CStr(reader("FcShu"))
                            Case "Fc"
                                Fc = CDbl(reader("Fc"))
                        End Select
                    End If
                Next

                ' Sou -1 rows update Basedata on top of the preset copied earlier, so base slots
                ' without a stored row keep the preset's values. Any other Sou indexes rdata
                ' directly, within the bound taken from MAX(Sou).
                If Sou = -1 Then
                    '基準強度
                    errcode = SetMatestdValue(Basedata, Buzai, FcShu, Fc)
                Else
                    errcode = SetMatestdValue(rdata(Sou), Buzai, FcShu, Fc)
                End If
                cnt += 1
            Loop
            ' If no row was decoded even though the count was nonzero, the result is 10000, the
            ' same rule ReadMATESTD uses.
            If cnt < 2 Then errcode = 10000
            reader.Close()

        Catch ex As SQLiteException
            errcode = ex.ErrorCode
        Catch ex As Exception
            '例外が発生した時
            _lastErrorMessage = ex.Message
            errcode = 10000
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If errcode <> 0 Then _succeeded = False

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Close
            Call Close()
        End If

        ReadMATEZS = errcode
    End Function


    ''' <summary>
    ''' MATEZS テーブルの作成
    ''' </summary>
    Private Function EnsureMatezsTable() As Boolean
        ' Creates MATEZS if it does not exist, keyed on (Sou, Buzai). A slot number can therefore
        ' appear once per floor index and once more under Sou -1 for the base set.
        Dim sqlstr As String
        Dim res As Boolean = True

        '書き込み用の MATEZSテーブル作成
        sqlstr = "CREATE TABLE  IF NOT EXISTS MATEZS( "
        sqlstr += "Sou INTEGER(3) ,"
        sqlstr += "Buzai INTEGER(2) ,"
        sqlstr += "FcShu TEXT(2) ,"
        sqlstr += "Fc REAL ,"
        sqlstr += "Primary Key(Sou,Buzai))"
        Try
            _command.CommandText = sqlstr
            ' A negative result from the CREATE statement empties the table through ClearTable. An
            ' exception only makes the function return False.
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("MATEZS")
            End If
        Catch ex As Exception
            res = False
        End Try

        EnsureMatezsTable = res
    End Function

    ''' <summary>
    ''' MATEZS テーブルへの1レコードの書き込み
    ''' </summary>
    ''' <param name="sqlstr">SQL文</param>
    ''' <param name="Sou">層番号</param>
    ''' <param name="Buzai">部材番号</param>
    ''' <param name="FcShu">Fc種別</param>
    ''' <param name="Fc">設計基準強度</param>
    ''' <returns>0:成功,0以外:失敗</returns>
    Private Function ExecuteMatezsInsert(sqlstr As String, Sou As Integer, Buzai As Integer, FcShu As String, Fc As Double) As Integer
        Dim res As Integer

        _command.Parameters.Clear()
        ' Sou is bound as Int16 alongside Buzai, so the base set's -1 is stored as an ordinary
        ' negative key value.
        _command.Parameters.Add("@Sou", DbType.Int16).Value = Sou
        _command.Parameters.Add("@Buzai", DbType.Int16).Value = Buzai
        _command.Parameters.Add("@FcShu", DbType.String).Value = FcShu
        _command.Parameters.Add("@Fc", DbType.Double).Value = Fc

        _command.CommandText = sqlstr
        res = _command.ExecuteNonQuery()
        ' Zero affected rows becomes 10000, and a negative count is returned unchanged, the same
        ' mapping ExecuteMatestdInsert uses.
        If res > 0 Then
            res = 0
        ElseIf res = 0 Then
            res = 10000
        End If

        ExecuteMatezsInsert = res
    End Function

#End Region

#Region "鉄筋材料 (MATETKSTD) 書き込み"

    ''' <summary>
    ''' MATETKSTD テーブルの書き込み
    ''' </summary>
    Public Function WriteMATETKSTD(wdata() As FileFormat.MATETKSTDxStructure) As Integer
        Dim sqlstr As String
        Dim errcode As Integer = 0

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Open
            Call Open()
        End If

        '書き込み用の MATETKSTD テーブルの作成
        Call CreateMateTkStdTable()

        '書き込み内容がない場合は,書き込まない
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            '自動処理の場合
            If Me.AutoAccess = True Then
                '--- Close
                Call Close()
            End If
            ' An array with a bound below 1 counts as empty, because the loop below never writes
            ' index 0.
            Return errcode
        End If

        'レコードの更新
        'SQL文の作成(INSERT or UPDATE)
        '基本SQL文の作成(INSERT)
        sqlstr = "INSERT  OR REPLACE  INTO MATETKSTD("
        ' The statement uses five named parameters, which must match the names ExecuteStockUpdate
        ' binds for each call.
        sqlstr += "Buzai,"
        sqlstr += "BarIti,"
        sqlstr += "BarDirc,"
        sqlstr += "BarKei,"
        sqlstr += "BarMate)"
        sqlstr += " VALUES (  "
        sqlstr += "@Buzai,"
        sqlstr += "@BarIti,"
        sqlstr += "@BarDirc,"
        sqlstr += "@BarKei,"
        sqlstr += "@BarMate)"

        Try
            '全体帰属
            Dim Buzai As Integer
            ' The loop variable Buzai runs from 1, so wdata(0) is never written. Each non-Nothing
            ' member of an entry triggers one ExecuteStockUpdate call with a fixed code.
            ' StandardRebar is -1, RebarSet01 to 07 are 1 to 7, and DirectionalSet01 to 08 are 8
            ' to 15. RebarSet08 and 09 are 16 and 17, Spec01 and 02 are 18 and 19, and VOID is 20.
            ' Every call receives the whole entry plus the constant -100.
            For Buzai = 1 To UBound(wdata)
                If wdata(Buzai).StandardRebar IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, -1, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet01 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 1, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet02 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 2, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet03 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 3, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet04 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 4, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet05 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 5, wdata(Buzai), -100)

                If wdata(Buzai).RebarSet06 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 6, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet07 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 7, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet01 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 8, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet02 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 9, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet03 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 10, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet04 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 11, wdata(Buzai), -100)

                If wdata(Buzai).DirectionalSet05 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 12, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet06 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 13, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet07 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 14, wdata(Buzai), -100)
                If wdata(Buzai).DirectionalSet08 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 15, wdata(Buzai), -100)

                If wdata(Buzai).RebarSet08 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 16, wdata(Buzai), -100)
                If wdata(Buzai).RebarSet09 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 17, wdata(Buzai), -100)

                If wdata(Buzai).Spec01 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 18, wdata(Buzai), -100)
                If wdata(Buzai).Spec02 IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 19, wdata(Buzai), -100)

                If wdata(Buzai).VOID IsNot Nothing Then errcode = ExecuteStockUpdate(sqlstr, 20, wdata(Buzai), -100)

            Next

        Catch ex As SQLiteException
            errcode = ex.ErrorCode
        Catch ex As Exception
            '例外が発生した時
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try

        ' As in the other writers, the outcome is the last ExecuteStockUpdate result or the code
        ' from a caught exception, and any nonzero code clears _succeeded.
        If errcode <> 0 Then _succeeded = False

        '自動処理の場合
        If Me.AutoAccess = True Then
            '--- Close
            Call Close()
        End If
        If errcode = 0 Then
            UpdateJobInfo()
        End If

        WriteMATETKSTD = errcode
    End Function

#End Region

End Class
End Namespace
