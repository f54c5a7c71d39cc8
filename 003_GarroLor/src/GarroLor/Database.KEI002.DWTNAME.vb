' Stores and loads structural specification data in an SQLite database: one settings record
' (KEI001), span lengths per axis (KEI002), grid line names per axis (DWTNAME) and hide flags per
' axis (DWTHIDE). Every reader and writer shares the class's _command object. When AutoAccess is
' True, each one opens the connection on entry and closes it before every return. Writers create
' their table if needed, insert one row per array element keyed by axis letter and 1-based index,
' and on a zero result call UpdateJobInfo and then WriteArrays(True). Readers return 0 for an
' empty table and 10000 or an SQLite error code on failure; ReadKEI001 and ReadDWTNAME then swap
' in default data.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

        '例外が発生した時のエラーメッセージを格納する

        ''' <summary>
        '''  特記仕様書データ(KEI001)を読み込む
        ''' </summary>
        ''' <param name="rdata">  読込データ </param>
        ''' <returns>  0:正常終了 10,000<万:異常終了 </returns>
        Public Function ReadKEI001(ByRef rdata As FileFormat.KEI001xStructure) As Integer

            ' ret stays 0 unless the read finds no rows or an exception occurs; 10000 marks a
            ' general failure and an SQLiteException contributes its own ErrorCode instead.
            Dim ret As Integer = 0
            Dim sqlst As String
            Dim rcnt As Integer
            Dim tdata As FileFormat.KEI001xStructure

            ' tdata is a freshly constructed structure kept aside so that a failed read can hand
            ' back defaults instead of a partly filled rdata.
            tdata = New FileFormat.KEI001xStructure

            ' With AutoAccess the method owns the connection for its whole run; each exit path
            ' below closes it again, including the early return for an empty table.
            If (AutoAccess = True) Then
                Call Open()
            End If

            ' rdata is replaced before any check, so the caller's previous contents are discarded
            ' even when the table turns out to be empty.
            rdata = New FileFormat.KEI001xStructure

            'レコード数チェック
            rcnt = GetRecordNumber("KEI001", "")
            ' An empty table is not an error: the newly constructed structure is returned with
            ' code 0 and no query is run.
            If (rcnt < 1) Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return 0
            End If

            sqlst = "SELECT * FROM KEI001"
            Dim r As SQLiteDataReader = Nothing                 'データリーダー

            Try
                '読込処理
                _command.CommandText = sqlst
                r = _command.ExecuteReader()

                rcnt = 0
                ' The Boolean from Read is ignored; the loop ends when HasRows reports False after
                ' a Read past the last row, so every row in the table is visited.
                Do
                    r.Read()

                    If (r.HasRows = False) Then
                        Exit Do
                    End If

                    ' Fields are matched by column name rather than position, so the column order
                    ' of KEI001 does not matter here, and columns with other names are skipped.
                    For i As Integer = 0 To r.FieldCount - 1
                        '行がNULLの場合、読み飛ばす。
                        If r.IsDBNull(i) = True Then
                            ' A NULL column leaves the matching field at whatever it already
                            ' holds, either the constructor default or the value from an earlier
                            ' row.
                            Continue For
                        End If
                        Select Case r.GetName(i)
                            Case "Title"
                                ' If KEI001 holds several rows, each later row overwrites these
                                ' fields, so the last row read wins for every non-NULL column.
                                rdata.Title = CStr(r.Item("Title"))
                            Case "Type"
                                rdata.Type = CInt(r.Item("Type"))
                            Case "Xspan"
                                rdata.Xspan = CInt(r.Item("Xspan"))
                            Case "Yspan"
                                rdata.Yspan = CInt(r.Item("Yspan"))
                            Case "Zkai1"
                                rdata.Zkai1 = CInt(r.Item("Zkai1"))
                            Case "Zkai2"
                                rdata.Zkai2 = CInt(r.Item("Zkai2"))
                            Case "Zkai3"
                                rdata.Zkai3 = CInt(r.Item("Zkai3"))
                            Case "KKAI"
                                rdata.KKAI = CInt(r.Item("KKAI"))
                            Case "GL"
                                ' GL and NearL are REAL columns read through Val into
                                ' floating-point fields, unlike the integer columns converted with
                                ' CInt.
                                rdata.GL = Val(r.Item("GL"))
                            Case "NearL"
                                rdata.NearL = Val(r.Item("NearL"))
                            Case "MaxNID"
                                rdata.MaxNID = CInt(r.Item("MaxNID"))
                            Case "MaxVID"
                                rdata.MaxVID = CInt(r.Item("MaxVID"))
                            Case "MaxHID"
                                rdata.MaxHID = CInt(r.Item("MaxHID"))
                        End Select
                    Next i

                    ' rcnt is reused as a count of rows actually read, so zero after the loop
                    ' means the reader returned nothing even though GetRecordNumber reported
                    ' records.
                    rcnt = rcnt + 1
                Loop

                If (rcnt < 1) Then ret = 10000

                r.Close()

            Catch ex As SQLiteException
                ' The SQLite error code becomes the return value directly, so callers can see
                ' codes other than 10000; _lastErrorMessage is only set on the general exception
                ' path.
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False
            Finally
                ' The Finally block closes the reader if an exception left it open, before the
                ' connection itself is closed below.
                If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If

            '戻り値の設定
            If (ret <> 0) Then
                ' On any non-zero code the caller receives the untouched default structure rather
                ' than a partial result.
                rdata = tdata
            End If

            Return ret
        End Function

        '/// <summary>
        '/// KEI001テーブル作成
        '/// </summary>
        '/// <returns>true:成功 false:失敗</returns>
        Private Function CreateKei001Table() As Boolean

            Dim sqlst As String
            Dim ret As Boolean = True

            ' The column names match the ones ReadKEI001 switches on; SQLite accepts the sizes in
            ' parentheses as part of the type name but does not limit stored values by them.
            sqlst = "CREATE TABLE  IF NOT EXISTS KEI001( "
            sqlst &= "Title TEXT(40) ,"
            sqlst &= "Type INTEGER(1) ,"
            sqlst &= "Xspan INTEGER(3) ,"
            sqlst &= "Yspan INTEGER(3) ,"
            sqlst &= "Zkai1 INTEGER(3) ,"
            sqlst &= "Zkai2 INTEGER(3) ,"
            sqlst &= "Zkai3 INTEGER(3) ,"
            sqlst &= "KKAI INTEGER(3) ,"
            sqlst &= "GL REAL ,"
            sqlst &= "NearL REAL ,"
            sqlst &= "MaxNID INTEGER(8) ,"
            sqlst &= "MaxVID INTEGER(8) ,"
            sqlst &= "MaxHID INTEGER(8) )"

            Try
                _command.CommandText = sqlst
                ' ClearTable runs only when ExecuteNonQuery reports a negative count; an exception
                ' instead makes the method return False.
                If (_command.ExecuteNonQuery() < 0) Then
                    Call ClearTable("KEI001")
                End If

            Catch ex As Exception
                ret = False
            End Try

            Return ret

        End Function

        ' ''/// <summary>
        ' ''/// 特記仕様書データ(KEI002)を書き込む
        ' ''/// </summary>
        ' ''/// <param name="wdata">128*3スパン情報</param>
        ' ''/// <returns skip="true">0:正常終了 10,000<万:異常終了</returns>
        Public Function WriteKEI002(ByVal wdata As FileFormat.KEI002xStructure) As Integer

            ' ret is 0 on success, otherwise 10000 or an SQLite error code.
            Dim ret As Integer = 0
            Dim sqlst As String

            If (AutoAccess = True) Then
                Call Open()
            End If

            '****************************************************************************
            '   テーブル作成
            '****************************************************************************
            Call CreateKei002Table()

            ' Table creation happens before this check, so a Nothing argument still ensures the
            ' KEI002 table exists, returns 0 and skips UpdateJobInfo and WriteArrays.
            If wdata Is Nothing Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return ret
            End If

            'データ追加
            sqlst = "INSERT INTO KEI002("

            ' The statement uses named parameters; its text is the same for every row and only the
            ' parameter values change per insert.
            sqlst &= "XYZ,"
            sqlst &= "No,"
            sqlst &= "Length)"
            sqlst &= " VALUES (  "

            sqlst &= "@XYZ,"
            sqlst &= "@No,"
            sqlst &= "@Length)"

            Try
                Dim I As Integer

                ' Arrays are treated as 1-based: index 0 is never written, and an upper bound of 0
                ' produces no rows. For example, Xspan with upper bound 3 yields rows
                ' (X,1,Xspan(1)), (X,2,Xspan(2)) and (X,3,Xspan(3)).
                For I = 1 To UBound(wdata.Xspan)
                    ' Parameters are cleared before each row because Add appends to the command's
                    ' collection; without the Clear the same names would pile up across
                    ' iterations.
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "X"
                    ' The index is bound as Int16, so the upper bound of each array must fit that
                    ' range.
                    _command.Parameters.Add("@No", DbType.Int16).Value = I
                    _command.Parameters.Add("@Length", DbType.Double).Value = wdata.Xspan(I)
                    _command.CommandText = sqlst

                    ' ExecuteNonQuery returns the number of rows inserted; a positive count maps
                    ' to 0, anything else sets _succeeded to False and ret to 10000. ret is
                    ' reassigned by each insert, so after the loops it reflects the most recent
                    ' one.
                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next I

                ' Y spans use the same pattern under axis letter "Y"; because XYZ is part of the
                ' primary key, X and Y rows may share the same No.
                For I = 1 To UBound(wdata.Yspan)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Y"
                    _command.Parameters.Add("@No", DbType.Int16).Value = I
                    _command.Parameters.Add("@Length", DbType.Double).Value = wdata.Yspan(I)
                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next I

                ' Inserting an (XYZ, No) pair that already exists violates the table's primary
                ' key; the resulting SQLiteException skips all remaining inserts and its ErrorCode
                ' becomes the return value.
                For I = 1 To UBound(wdata.Zspan)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Z"
                    _command.Parameters.Add("@No", DbType.Int16).Value = I
                    _command.Parameters.Add("@Length", DbType.Double).Value = wdata.Zspan(I)
                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next I

            Catch ex As SQLiteException
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False
            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If

            ' UpdateJobInfo and then WriteArrays(True) run only on a zero result, and only after
            ' the connection has been closed when AutoAccess is set.
            If (ret = 0) Then
                Call UpdateJobInfo()
                Call WriteArrays(True)
            End If

            Return ret
        End Function

        '''/// <summary>
        '''/// 特記仕様書データ(KEI002)を読み込む
        '''/// </summary>
        '''/// <param name="rdata">128*3スパン情報</param>
        '''/// <returns skip="true">0:正常終了 10,000<万:異常終了 </returns>
        Public Function ReadKEI002(ByRef rdata As FileFormat.KEI002xStructure) As Integer

            Dim sqlst As String
            Dim ret As Integer = 0
            Dim rcnt As Integer
            Dim iNo As Integer
            Dim XYZ_Value As Integer
            Dim PosX, PosY, PosZ As Integer
            ' MAXSPAN fixes the working upper bound of each span array at 300 while reading; a
            ' stored No above that throws inside the Try and yields 10000.
            Dim MAXSPAN As Integer = 300

            If (AutoAccess = True) Then
                Call Open()
            End If

            'レコード数チェック
            rcnt = GetRecordNumber("KEI002", "")
            ' An empty table returns 0 without touching rdata, so the caller's arrays stay as they
            ' were passed in.
            If (rcnt < 1) Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return 0
            End If

            sqlst = "SELECT * FROM KEI002"
            Dim r As SQLiteDataReader                           'データリーダー
            Dim i As Integer

            PosX = 0 : PosY = 0 : PosZ = 0
            ' The arrays are allocated at full size first because rows arrive in no fixed order
            ' and are placed directly by their No value.
            ReDim rdata.Xspan(MAXSPAN) : ReDim rdata.Yspan(MAXSPAN) : ReDim rdata.Zspan(MAXSPAN)
            Try
                '読込処理
                _command.CommandText = sqlst
                r = _command.ExecuteReader()

                ' Counting starts at 1 here, so the check after the loop uses rcnt < 2 to mean
                ' that no rows were read.
                rcnt = 1
                Do
                    r.Read()

                    If (r.HasRows = False) Then
                        Exit Do
                    End If

                    ' SELECT * returns columns in table order XYZ, No, Length, so XYZ_Value and
                    ' iNo are already set for the current row when Length is handled; reordering
                    ' the table's columns would break that.
                    For i = 0 To r.FieldCount - 1
                        '行がNULLの場合、読み飛ばす。
                        If r.IsDBNull(i) = True Then
                            ' If XYZ or No is NULL, the value from the previous row carries over,
                            ' so the Length is stored under that earlier row's axis or index.
                            Continue For
                        End If
                        Select Case r.GetName(i)
                            Case "XYZ"
                                If (CStr(r.Item("XYZ")) = "X") Then
                                    XYZ_Value = 1
                                ElseIf (CStr(r.Item("XYZ")) = "Y") Then
                                    XYZ_Value = 2
                                Else
                                    ' Any letter other than "X" or "Y", lower case included, is
                                    ' treated as the Z axis.
                                    XYZ_Value = 3
                                End If
                            Case "No"
                                iNo = CInt(r.Item("No"))
                            Case "Length"
                                ' PosX, PosY and PosZ count rows per axis rather than track the
                                ' largest No, and these counts become the final upper bounds. For
                                ' example, three X rows numbered 1, 2 and 3 give PosX = 3 with
                                ' Xspan(1) to Xspan(3) filled.
                                If (XYZ_Value = 1) Then
                                    PosX = PosX + 1
                                    rdata.Xspan(iNo) = Val(r.Item("Length"))
                                ElseIf (XYZ_Value = 2) Then
                                    PosY = PosY + 1
                                    rdata.Yspan(iNo) = Val(r.Item("Length"))
                                Else
                                    PosZ = PosZ + 1
                                    rdata.Zspan(iNo) = Val(r.Item("Length"))
                                End If
                        End Select
                    Next i

                    rcnt = rcnt + 1
                Loop

                If (rcnt < 2) Then ret = 10000

                r.Close()

            Catch ex As SQLiteException
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False

            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If
            ' ReDim Preserve trims each array to its per-axis row count, keeping elements 0
            ' through that count; an axis with no rows ends with only element 0. This also runs
            ' after a failure, keeping whatever was read so far.
            ReDim Preserve rdata.Xspan(PosX)
            ReDim Preserve rdata.Yspan(PosY)
            ReDim Preserve rdata.Zspan(PosZ)

            Return ret

        End Function

        '''/// <summary>
        '''/// KEI002テーブル作成
        '''/// </summary>
        '''/// <returns skip="true">true:成功 false:失敗</returns>
        Private Function CreateKei002Table() As Boolean

            Dim sqlst As String
            Dim ret As Boolean = True

            ' XYZ and No form a composite primary key, so each axis can hold at most one length
            ' per index.
            sqlst = "CREATE TABLE  IF NOT EXISTS KEI002( "
            sqlst &= "XYZ TEXT(1),"
            sqlst &= "No INTEGER(3)," 'primary key
            sqlst &= "Length REAL,"
            sqlst &= "Primary Key(XYZ,No))"

            Try
                _command.CommandText = sqlst
                ' WriteKEI002 discards this Boolean, so a failure here only shows up when the
                ' later inserts fail.
                If (_command.ExecuteNonQuery() < 0) Then
                    Call ClearTable("KEI002")
                End If

            Catch ex As Exception
                ret = False
            End Try

            Return ret

        End Function

        '''/// <summary>
        '''/// 通り芯名称書き込み
        '''/// </summary>
        '''/// <param name="wdata">通り芯名称</param>
        '''/// <returns skip="true">0:正常終了 10,000<万:異常終了</returns>
        Public Function WriteDWTNAME(ByVal wdata As FileFormat.DWTNAMExStructure) As Integer
            ' The write follows the same pattern as WriteKEI002: 0 on success, otherwise 10000 or
            ' an SQLite error code.
            Dim ret As Integer = 0
            Dim sqlst As String

            If (AutoAccess = True) Then
                Call Open()
            End If

            '****************************************************************************
            '   テーブル作成
            '****************************************************************************
            Call CreateDwtnameTable()

            ' As in WriteKEI002, the table is created before this check, and a Nothing argument
            ' returns 0 without running UpdateJobInfo.
            If wdata Is Nothing Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return ret
            End If

            'データ追加
            sqlst = "INSERT INTO DWTNAME("

            sqlst &= "XYZ,"
            sqlst &= "No,"
            sqlst &= "JikuName)"
            sqlst &= " VALUES (  "

            sqlst &= "@XYZ,"
            sqlst &= "@No,"
            sqlst &= "@JikuName)"

            Try
                Dim i As Integer
                ' Names are written from index 1 up to each array's upper bound, and element 0 is
                ' never stored. For example, an Xname with upper bound 2 produces rows
                ' (X,1,Xname(1)) and (X,2,Xname(2)).
                For i = 1 To UBound(wdata.Xname)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "X"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuName", DbType.String).Value = wdata.Xname(i)

                    _command.CommandText = sqlst

                    ' A positive row count maps to 0; a duplicate (XYZ, No) raises an
                    ' SQLiteException that ends all the remaining inserts.
                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

                For i = 1 To UBound(wdata.Yname)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Y"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuName", DbType.String).Value = wdata.Yname(i)

                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

                ' Z names are stored under axis letter "Z", matching the fallback branch that
                ' ReadDWTNAME uses for any letter other than X or Y.
                For i = 1 To UBound(wdata.Zname)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Z"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuName", DbType.String).Value = wdata.Zname(i)

                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

            Catch ex As SQLiteException
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False
            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If

            ' The follow-up calls run only when ret is 0 and after the connection has been closed
            ' under AutoAccess.
            If (ret = 0) Then
                Call UpdateJobInfo()
                Call WriteArrays(True)
            End If

            Return ret
        End Function

        '''/// <summary>
        '''/// 通り芯取得
        '''/// </summary>
        '''/// <param name="Xnum">X方向通り芯数</param>
        '''/// <param name="Ynum">Y方向通り芯数</param>
        '''/// <param name="Znum">Z方向通り芯数</param>
        '''/// <param name="rdata">読み込んだデータ</param>
        '''/// <returns skip="true">0:正常終了 10,000<万:異常終了</returns>
        Public Function ReadDWTNAME(ByVal Xnum As Integer, ByVal Ynum As Integer, ByVal Znum As Integer, ByRef rdata As FileFormat.DWTNAMExStructure) As Integer
            Dim ret As Integer = 0

            Dim sqlst As String
            Dim rcnt As Integer
            Dim xyz As Integer
            Dim no As Integer
            Dim tdata As FileFormat.DWTNAMExStructure
            Dim i As Integer
            ' tdata holds fallback names built from the counts the caller passes, and is returned
            ' when the table is empty or reading fails.
            tdata = New FileFormat.DWTNAMExStructure(Xnum, Ynum, Znum)

            If (AutoAccess = True) Then
                Call Open()
            End If

            For i = 1 To Xnum
                ' Format with "0" renders the index as a plain integer, so Xnum = 3 gives "X1",
                ' "X2" and "X3".
                tdata.Xname(i) = "X" & Format(i, "0")
            Next i
            For i = 1 To Ynum
                tdata.Yname(i) = "Y" & Format(i, "0")
            Next i
            For i = 1 To Znum
                tdata.Zname(i) = "Z" & Format(i, "0")
            Next i

            ' Kei is set to 10 only in the fallback structure; when names come from the table,
            ' rdata does not receive this value here.
            tdata.Kei = 10

            ' rdata is built from the same three counts; names absent from the table keep whatever
            ' the constructor gives them, not the X1-style defaults.
            rdata = New FileFormat.DWTNAMExStructure(Xnum, Ynum, Znum)

            'レコード数チェック
            rcnt = GetRecordNumber("DWTNAME", "")
            If (rcnt < 1) Then
                If (AutoAccess = True) Then
                    Call Close()
                End If

                ' An empty table yields the generated default names with code 0, so callers always
                ' receive a usable structure.
                rdata = tdata

                Return 0
            End If

            sqlst = "SELECT * FROM DWTNAME"
            Dim r As SQLiteDataReader = Nothing                 'データリーダー

            Try
                '読込処理
                _command.CommandText = sqlst
                r = _command.ExecuteReader()

                ' Counting starts at 1, so rcnt < 2 after the loop means that no rows were read.
                rcnt = 1
                Do
                    r.Read()

                    If (r.HasRows = False) Then
                        Exit Do
                    End If

                    For i = 0 To r.FieldCount - 1
                        '行がNULLの場合、読み飛ばす。
                        If r.IsDBNull(i) = True Then
                            Continue For
                        End If
                        ' As in ReadKEI002, XYZ and No must come before JikuName in the column
                        ' order so that each name lands in the right array and slot.
                        Select Case r.GetName(i)
                            Case "XYZ"
                                If (CStr(r.Item("XYZ")) = "X") Then
                                    xyz = 1
                                ElseIf (CStr(r.Item("XYZ")) = "Y") Then
                                    xyz = 2
                                Else
                                    xyz = 3
                                End If
                            Case "No"
                                ' A No outside the array bounds built from Xnum, Ynum and Znum
                                ' throws when the name is stored, is caught as a general
                                ' exception, and the whole result falls back to tdata with 10000.
                                no = CInt(r.Item("No"))
                            Case "JikuName"
                                If (xyz = 1) Then
                                    rdata.Xname(no) = CStr(r.Item("JikuName"))
                                ElseIf (xyz = 2) Then
                                    rdata.Yname(no) = CStr(r.Item("JikuName"))
                                Else
                                    rdata.Zname(no) = CStr(r.Item("JikuName"))
                                End If
                        End Select
                    Next i

                    rcnt = rcnt + 1
                Loop
                If (rcnt < 2) Then ret = 10000

                r.Close()

            Catch ex As SQLiteException
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False
            Finally
                ' The reader is closed here if an exception left it open, before the connection is
                ' closed below.
                If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If

            ' Any non-zero code discards the names already read and returns the generated fallback
            ' instead.
            If (ret <> 0) Then
                rdata = tdata
            End If

            Return ret

        End Function

        '''/// <summary>
        '''/// 通り芯テーブル作成
        '''/// </summary>
        '''/// <returns>true:成功 false:失敗</returns>
        Private Function CreateDwtnameTable() As Boolean

            Dim sqlst As String
            Dim ret As Boolean = True

            ' XYZ and No form a composite primary key, so each axis holds at most one name per
            ' index.
            sqlst = "CREATE TABLE  IF NOT EXISTS DWTNAME( "
            sqlst &= "XYZ TEXT(1),"
            sqlst &= "No INTEGER(3)," 'primary key
            sqlst &= "JikuName TEXT(8),"
            sqlst &= "Primary Key(XYZ,No))"

            Try
                _command.CommandText = sqlst
                ' ClearTable runs only when ExecuteNonQuery reports a negative count; an exception
                ' makes the method return False, which WriteDWTNAME ignores.
                If (_command.ExecuteNonQuery() < 0) Then
                    Call ClearTable("DWTNAME")
                End If

            Catch ex As Exception
                ret = False
            End Try

            Return ret

        End Function

        '''/// <summary>
        '''/// 通り芯非表示フラグ
        '''/// </summary>
        '''/// <param name="wdata">通り芯非表示フラグ</param>
        '''/// <returns skip="true">0:正常終了 10,000<万:異常終了</returns>
        Public Function WriteDWTHIDE(ByVal wdata As FileFormat.DWTHIDExStructure) As Integer
            ' The hide flags use the same insert pattern as WriteDWTNAME, with one row per axis
            ' and 1-based index.
            Dim ret As Integer = 0
            Dim sqlst As String

            If (AutoAccess = True) Then
                Call Open()
            End If

            '****************************************************************************
            '   テーブル作成
            '****************************************************************************
            Call CreateDwthideTable()

            ' A Nothing argument returns 0 after table creation, without any inserts and without
            ' UpdateJobInfo.
            If wdata Is Nothing Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return ret
            End If

            'データ追加
            sqlst = "INSERT INTO DWTHIDE("

            sqlst &= "XYZ,"
            sqlst &= "No,"
            sqlst &= "JikuHide)"
            sqlst &= " VALUES (  "

            sqlst &= "@XYZ,"
            sqlst &= "@No,"
            sqlst &= "@JikuHide)"

            Try
                Dim i As Integer
                ' Each flag is bound as a String parameter, so whatever value the structure holds
                ' is converted to text before storage; index 0 is never written.
                For i = 1 To UBound(wdata.Xhide)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "X"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuHide", DbType.String).Value = wdata.Xhide(i)

                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

                For i = 1 To UBound(wdata.Yhide)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Y"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuHide", DbType.String).Value = wdata.Yhide(i)

                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

                ' A duplicate (XYZ, No) pair here, as on the other axes, raises an SQLiteException
                ' and its ErrorCode is returned.
                For i = 1 To UBound(wdata.Zhide)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@XYZ", DbType.String).Value = "Z"
                    _command.Parameters.Add("@No", DbType.Int16).Value = i
                    _command.Parameters.Add("@JikuHide", DbType.String).Value = wdata.Zhide(i)

                    _command.CommandText = sqlst

                    ret = _command.ExecuteNonQuery()
                    If (ret > 0) Then
                        ret = 0
                    Else
                        _succeeded = False
                        ret = 10000
                    End If
                Next i

            Catch ex As SQLiteException
                ret = ex.ErrorCode
                _succeeded = False

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ret = 10000
                _succeeded = False
            End Try

            If (AutoAccess = True) Then
                Call Close()
            End If

            ' UpdateJobInfo and WriteArrays(True) run only on a zero result, after the connection
            ' has been closed when AutoAccess is set.
            If (ret = 0) Then
                Call UpdateJobInfo()
                Call WriteArrays(True)
            End If

            Return (ret)
        End Function

    End Class
End Namespace
