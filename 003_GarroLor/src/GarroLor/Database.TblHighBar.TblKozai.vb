' Stores and loads lookup tables in an SQLite file through the Database class's shared _command:
' high-bar sizes (TblHighBar), member materials (TblKozai) and column-base plate and anchor data
' (TblCBP or TblCBP2). Each public method runs the same sequence: fall back to BasicTool.TableFile
' for the file name, open the connection when AutoAccess is set, make sure the table exists, run
' the SQL, then close again when AutoAccess is set. The write loops start at index 1 and the reads
' fill from index 1, so element 0 of every array is left out. Results are Integers: 0 for success,
' the SQLite ErrorCode, or 10000 for other failures, and any nonzero result clears _succeeded. The
' readers fall back to the arrays from DefaultDataSet when the table has no rows or the read
' fails.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Inserts each element from index 1 to UBound(wdata) as one row. The loop stops at the first
    ''' exception, and nothing here undoes rows inserted before it. Because (KeiM, KeiS) is the
    ''' primary key, a second element with the same pair raises an SQLiteException, and its
    ''' ErrorCode is returned.
    ''' </summary>
    Public Function WriteTblHighBar(ByVal wdata() As FileFormat.HIGHBARxStructure) As Integer

        Dim SQLstr As String
        Dim DBerr As Integer = 0
        ' A blank DBname, or one without '.sirSys' in it, is replaced by BasicTool.TableFile, so
        ' these methods use that file unless a '.sirSys' name was set first.
        If DBname = "" Or
           DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        ' When AutoAccess is False, the caller must already have opened the connection, because
        ' _command is used directly below.
        If AutoAccess = True Then Open() 'データベース接続

        ' The table check runs before the empty-input test, so even a call with no data goes
        ' through CreateHighBarTable. Its Boolean result is not checked.
        Call CreateHighBarTable() 'ハイバーSデータベ—ス有効性チェック

        ' Nothing, or an array holding only element 0, counts as nothing to write and returns 0
        ' without inserting anything.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close() 'データベース切断
            Return DBerr
        End If

        '	SQL処理（新規作成時）
        SQLstr = "INSERT INTO TblHighBar("
        SQLstr &= "KeiM,"
        SQLstr &= "KeiS,"
        SQLstr &= "Mate,"
        SQLstr &= "Area,"
        SQLstr &= "Weight,"
        SQLstr &= "ActiveFlag)"
        SQLstr &= " VALUES (  "
        SQLstr &= "@KeiM,"
        SQLstr &= "@KeiS,"
        SQLstr &= "@Mate,"
        SQLstr &= "@Area,"
        SQLstr &= "@Weight,"
        SQLstr &= "@ActiveFlag)"

        Try
            'データ書き込み
            For i As Integer = 1 To UBound(wdata)
                ' The single shared _command keeps its parameters between executions, so they are
                ' cleared and bound again for every element.
                _command.Parameters.Clear()
                _command.Parameters.Add("@KeiM", DbType.String).Value = wdata(i).BarDiameter
                _command.Parameters.Add("@KeiS", DbType.Double).Value = wdata(i).NominalDiameter
                _command.Parameters.Add("@Mate", DbType.String).Value = wdata(i).Mate
                _command.Parameters.Add("@Area", DbType.Double).Value = wdata(i).Area
                _command.Parameters.Add("@Weight", DbType.Double).Value = wdata(i).Weight
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.CommandText = SQLstr
                ' ExecuteNonQuery gives the number of rows inserted. One row maps to 0 (success)
                ' and zero rows map to 10000. DBerr is reassigned on each pass.
                DBerr = _command.ExecuteNonQuery
                If DBerr > 0 Then
                    DBerr = 0
                ElseIf DBerr = 0 Then
                    DBerr = 10000
                End If
            Next i
        Catch ex As SQLiteException
            ' SQLite failures, such as a duplicate key, return the provider's ErrorCode.
            ' _lastErrorMessage is set only in the general branch below.
            DBerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBerr = 10000
        End Try

        If DBerr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close() 'データベース切断

        ' UpdateJobInfo runs only when the write ended with 0, and only after the connection has
        ' been closed when AutoAccess is set.
        If DBerr = 0 Then UpdateJobInfo()

        Return DBerr

    End Function
    '
    Public Function ReadTblHighBar(ByRef rdata() As FileFormat.HIGHBARxStructure) As Integer
        'データーセットから，指定テーブルの全データを取り出す。

        Dim SQLstr As String
        Dim DBerr As Integer = 0
        Dim DBtbl As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim i As Integer, j As Integer
        Dim DefData(57) As FileFormat.HIGHBARxStructure

        ' rdata is reset first, so its previous contents never survive the call, whichever branch
        ' returns.
        ReDim rdata(0)
        If DBname = "" Or
           DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then Open() 'データベース接続

        'コントロールファイルは初期データがない場合Nothingなので対応が必要
        '予めデフォルトデータセットを作成しておく
        DefData = DefaultDataSet.GetHighBarTable()

        'データの個数を予め定義
        Dim DataLength As Integer = GetRecordNumber("TblHighBar", "")
        ' A count below 1 returns the default table with result 0, so the return value alone does
        ' not tell stored data from defaults.
        If DataLength < 1 Then
            If AutoAccess = True Then Close() 'データベース切断
            ReDim rdata(57)
            rdata = DefData
            Return 0
        End If

        ' rdata gets DataLength+1 slots so rows sit at 1..DataLength. Each slot gets a new
        ' structure before the reader fills it. For example, 12 stored rows give rdata(0..12) with
        ' data in 1..12.
        ReDim rdata(DataLength)
        For i = 1 To DataLength
            rdata(i) = New FileFormat.HIGHBARxStructure
        Next i

        SQLstr = "Select * " & "FROM TblHighBar"
        Try
            _command.CommandText = SQLstr
            DBtbl = _command.ExecuteReader
            i = 1
            Do
                DBtbl.Read()
                If DBtbl.HasRows = False Then Exit Do
                Dim DBfi As Integer = DBtbl.FieldCount - 1

                ' Columns are matched by name, not position, so column order in the table does not
                ' matter. Unknown columns are ignored, and a NULL column leaves that field as the
                ' new structure had it.
                For j = 0 To DBfi
                    If DBtbl.IsDBNull(j) = False Then
                        Select Case DBtbl.GetName(j)
                            Case "KeiM"
                                rdata(i).BarDiameter = DBtbl("KeiM")
                            Case "KeiS"
                                rdata(i).NominalDiameter = DBtbl("KeiS")
                            Case "Mate"
                                rdata(i).Mate = DBtbl("Mate")
                            Case "Area"
                                rdata(i).Area = DBtbl("Area")
                            Case "Weight"
                                rdata(i).Weight = DBtbl("Weight")
                            Case "ActiveFlag"
                                rdata(i).ActiveFlag = DBtbl("ActiveFlag")
                        End Select
                    End If
                Next j

                i = i + 1
            Loop

            ' If i is still 1, no row was assigned. This counts as error 10000 even though
            ' GetRecordNumber reported rows.
            If i < 2 Then
                DBerr = 10000
            End If
            DBtbl.Close()
        Catch ex As SQLiteException
            DBerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBerr = 10000
        Finally
            ' This closes the reader when an exception skipped the Close call above, so the reader
            ' is not left open when the connection is closed next.
            If DBtbl IsNot Nothing AndAlso DBtbl.IsClosed = False Then DBtbl.Close()
        End Try
        If DBerr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close() 'データベース切断

        'エラーチェック
        If DBerr <> 0 Then
            ' On any error the whole default array replaces the partial read, but the nonzero code
            ' is still returned, unlike in ReadTblKozai.
            ReDim rdata(57)
            rdata = DefData
        End If

        Return DBerr

    End Function
    ' 
    Private Function CreateHighBarTable() As Boolean

        'テーブル存在チェック

        Dim SQLstr As String
        Dim success As Boolean = True

        'テーブル存在チェック
        'テーブル作成
        SQLstr = "CREATE TABLE  If Not EXISTS TblHighBar( "
        ' The composite primary key (KeiM, KeiS) allows one row per pair. KeiM is text and KeiS is
        ' real, matching the String and Double parameters that WriteTblHighBar binds.
        SQLstr &= "KeiM TEXT(8),"
        SQLstr &= "KeiS REAL,"
        SQLstr &= "Mate TEXT(8),"
        SQLstr &= "Area REAL,"
        SQLstr &= "Weight REAL,"
        SQLstr &= "ActiveFlag Integer(1),"
        SQLstr &= "Primary Key(KeiM,KeiS))"

        Try
            _command.CommandText = SQLstr
            ' A negative result from ExecuteNonQuery leads to ClearTable on TblHighBar. A result
            ' of zero or more leaves the existing rows alone.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("TblHighBar")
            End If
        Catch ex As Exception
            ' A failure only turns the result to False, and the exception itself is dropped.
            success = False
        End Try

        Return success

    End Function
    '
    Public Function WriteTblKozai(ByVal wdata() As FileFormat.KOZAIxStructure) As Integer

        Dim SQLstr As String
        Dim DBerr As Integer = 0
        If DBname = "" Or
           DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then Open() 'データベース接続

        ' The table and its column set are ensured under the same TblKozaiFlag that chooses the
        ' INSERT columns below.
        Call CreateTblKozaiTable() 'Kozaiデータベ—ス有効性チェック

        ' As in WriteTblHighBar, an empty array returns 0 after the table check, without
        ' inserting.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close() 'データベース切断
            Return DBerr
        End If

        '	SQL処理（新規作成時）
        SQLstr = "INSERT INTO TblKozai("
        SQLstr &= "MM,"
        SQLstr &= "Kozai,"
        SQLstr &= "Suffix,"
        ' This column list must match the one CreateTblKozaiTable builds under the same flag.
        ' UnChange is present either way.
        If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
            SQLstr &= "UnChange,"
            SQLstr &= "Koshu,"
            SQLstr &= "SigmaU,"
            SQLstr &= "ft1,"
            SQLstr &= "ft2,"
            SQLstr &= "ft3,"
            SQLstr &= "alfaM,"
            SQLstr &= "alfaQ,"
            SQLstr &= "DataVersion)"
        Else
            SQLstr &= "UnChange)"
        End If
        SQLstr &= " VALUES (  "
        SQLstr &= "@MM,"
        SQLstr &= "@Kozai,"
        SQLstr &= "@Suffix,"
        If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
            SQLstr &= "@UnChange,"
            SQLstr &= "@Koshu,"
            SQLstr &= "@SigmaU,"
            SQLstr &= "@ft1,"
            SQLstr &= "@ft2,"
            SQLstr &= "@ft3,"
            SQLstr &= "@alfaM,"
            SQLstr &= "@alfaQ,"
            SQLstr &= "@DataVersion)"
        Else
            SQLstr &= "@UnChange)"
        End If

        Try
            'データ書き込み
            For i As Integer = 1 To UBound(wdata)
                _command.Parameters.Clear()
                ' MM is written as the array position i, not wdata(i).MM, so the primary key runs
                ' 1..UBound(wdata) in array order. For example, three elements get MM 1, 2 and 3
                ' whatever MM they held.
                _command.Parameters.Add("@MM", DbType.Int16).Value = i
                _command.Parameters.Add("@Kozai", DbType.String).Value = wdata(i).Kozai
                _command.Parameters.Add("@Suffix", DbType.String).Value = wdata(i).Suffix
                _command.Parameters.Add("@UnChange", DbType.Boolean).Value = wdata(i).UnChange
                ' The extra parameters are bound under the same flag test that built the SQL text,
                ' so the placeholders in SQLstr and the bound names stay in step.
                If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
                    _command.Parameters.Add("@Koshu", DbType.String).Value = wdata(i).Koshu
                    _command.Parameters.Add("@SigmaU", DbType.Double).Value = wdata(i).SigmaU
                    _command.Parameters.Add("@ft1", DbType.Double).Value = wdata(i).ft1
                    _command.Parameters.Add("@ft2", DbType.Double).Value = wdata(i).ft2
                    _command.Parameters.Add("@ft3", DbType.Double).Value = wdata(i).ft3
                    _command.Parameters.Add("@alfaM", DbType.Double).Value = wdata(i).alfaM
                    _command.Parameters.Add("@alfaQ", DbType.Double).Value = wdata(i).alfaQ
                    _command.Parameters.Add("@DataVersion", DbType.Int16).Value = wdata(i).DataVersion
                End If
                _command.CommandText = SQLstr
                ' This uses the same mapping as WriteTblHighBar: one inserted row gives 0 and zero
                ' rows give 10000. An MM that already exists in the table raises an
                ' SQLiteException.
                DBerr = _command.ExecuteNonQuery
                If DBerr > 0 Then
                    DBerr = 0
                ElseIf DBerr = 0 Then
                    DBerr = 10000
                End If
            Next i
        Catch ex As SQLiteException
            DBerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBerr = 10000
        End Try

        If DBerr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close() 'データベース切断

        If DBerr = 0 Then UpdateJobInfo()

        Return DBerr

    End Function
    '
    Public Function ReadTblKozai(ByRef rdata() As FileFormat.KOZAIxStructure) As Integer
        'データーセットから，指定テーブルの全データを取り出す。

        Dim SQLstr As String
        Dim DBerr As Integer = 0
        Dim DBtbl As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim i As Integer, j As Integer
        Dim DefData(58) As FileFormat.KOZAIxStructure


        Dim PreversionFlag As Boolean = False
        If DBname = "" Or
           DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then Open() 'データベース接続

        'コントロールファイルは初期データがない場合Nothingなので対応が必要
        '予めデフォルトデータセットを作成しておく
        DefData = DefaultDataSet.BuildKozaiTable()

        'データの個数を予め定義
        Dim DataLength As Integer = GetRecordNumber("TblKozai", "")
        If DataLength < 1 Then
            If AutoAccess = True Then Close() 'データベース切断
            ' rdata takes the size of the default array and then the array itself, and the result
            ' is 0 when the table has no rows.
            ReDim rdata(UBound(DefData))
            rdata = DefData
            Return 0
        End If

        ReDim rdata(DataLength)

        For i = 1 To DataLength
            rdata(i) = New FileFormat.KOZAIxStructure
        Next i

        SQLstr = "Select * " & "FROM TblKozai"
        Try
            _command.CommandText = SQLstr
            DBtbl = _command.ExecuteReader
            i = 1
            Do
                DBtbl.Read()
                If DBtbl.HasRows = False Then Exit Do
                'テーブルカウントの数分ループさせる
                Dim DBfi As Integer = DBtbl.FieldCount - 1
                For j = 0 To DBfi
                    If DBtbl.IsDBNull(j) = False Then
                        Select Case DBtbl.GetName(j)
                            Case "MM"
                                rdata(i).MM = DBtbl("MM")
                            Case "Kozai"
                                rdata(i).Kozai = DBtbl("Kozai")
                            Case "Suffix"
                                rdata(i).Suffix = DBtbl("Suffix")
                            Case "UnChange"
                                rdata(i).UnChange = DBtbl("UnChange")
                            Case "Koshu"
                                rdata(i).Koshu = DBtbl("Koshu")
                            Case "SigmaU"
                                rdata(i).SigmaU = DBtbl("SigmaU")
                            Case "ft1"
                                rdata(i).ft1 = DBtbl("ft1")
                            Case "ft2"
                                rdata(i).ft2 = DBtbl("ft2")
                            Case "ft3"
                                rdata(i).ft3 = DBtbl("ft3")
                            Case "alfaM"
                                rdata(i).alfaM = DBtbl("alfaM")
                            Case "alfaQ"
                                rdata(i).alfaQ = DBtbl("alfaQ")
                            Case "DataVersion"
                                rdata(i).DataVersion = DBtbl("DataVersion")
                        End Select
                    End If
                Next j
                i = i + 1
            Loop
            If i < 2 Then
                DBerr = 10000
            Else
                ' With the flag on, a DataVersion of 0 in row 1 triggers a merge with the default
                ' table. Only row 1 is tested, so the other rows may hold any DataVersion.
                If BasicTool.DevelopmentFlag.TblKozaiFlag = True AndAlso rdata(1).DataVersion = 0 Then
                    Dim n As Integer = UBound(rdata)
                    ' ok(pk) marks stored rows that found a default, and xk(ck) marks defaults
                    ' already used. This way one default never replaces two stored rows.
                    Dim ok(n) As Integer
                    Dim xk(UBound(DefData)) As Integer
                    For pk = 1 To UBound(rdata)
                        ok(pk) = 0
                    Next pk
                    For pk = 1 To UBound(DefData)
                        xk(pk) = 0
                    Next pk

                    '
                    For pk = 1 To UBound(rdata)
                        ok(pk) = 0
                        For ck = 1 To UBound(DefData)
                            If xk(ck) <> 1 Then
                                ' The match compares Kozai and Suffix joined into one string, and
                                ' the first unused default with the same text wins. For example,
                                ' 'AB' with '' and 'A' with 'B' compare equal.
                                If rdata(pk).Kozai & rdata(pk).Suffix = DefData(ck).Kozai & DefData(ck).Suffix Then
                                    ' A matched row is replaced entirely by a Clone of the
                                    ' default, so its stored field values are dropped. It then
                                    ' gets MM = pk to keep its position.
                                    rdata(pk) = DefData(ck).Clone
                                    rdata(pk).MM = pk
                                    ok(pk) = 1
                                    xk(ck) = 1
                                    Exit For
                                End If
                            End If
                        Next ck
                    Next pk

                    '
                    For pk = 1 To UBound(rdata)
                        ' Stored rows without a matching default keep their own data, but get
                        ' UnChange = True, DataVersion 1 and MM = pk.
                        If ok(pk) = 0 Then
                            rdata(pk).UnChange = True
                            rdata(pk).DataVersion = 1
                            rdata(pk).MM = pk
                        End If
                    Next pk
                    ' Defaults that were never matched are appended after the stored rows, each
                    ' with MM equal to its new index. For example, stored A, B, Z and defaults A,
                    ' B, C give rows A and B taken from the defaults, Z kept at row 3 with
                    ' DataVersion 1, and C appended as row 4.
                    For ck = 1 To UBound(DefData)
                        If xk(ck) = 0 Then
                            n = n + 1
                            ReDim Preserve rdata(n)
                            rdata(n) = DefData(ck).Clone
                            rdata(n).MM = n
                        End If
                    Next ck
                End If
            End If
            DBtbl.Close()
        Catch ex As SQLiteException
            DBerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBerr = 10000
        Finally
            If DBtbl IsNot Nothing AndAlso DBtbl.IsClosed = False Then DBtbl.Close()
        End Try
        If DBerr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close() 'データベース切断

        'エラーチェック
        If DBerr <> 0 Then
            ' On error the default table replaces rdata and 0 is returned, so only _succeeded and,
            ' for non-SQLite errors, _lastErrorMessage show the failure.
            ReDim rdata(58)
            rdata = DefData
            Return 0
        Else
            If DBerr = 0 And
              PreversionFlag = True Then
                WriteTblKozai(rdata)
            End If
        End If
        Return DBerr

    End Function
    ' 
    Private Function CreateTblKozaiTable() As Boolean

        'テーブル存在チェック

        Dim SQLstr As String
        Dim TBLname As String = "TblKozai"
        Dim success As Boolean = True

        'テーブル存在チェック
        'テーブル作成
        SQLstr = "CREATE TABLE  If Not EXISTS TblKozai( "
        ' MM is the single-column primary key, which is why WriteTblKozai numbers the rows by
        ' position.
        SQLstr &= "MM Integer(3) Primary Key,"
        SQLstr &= "Kozai TEXT(12) ,"
        SQLstr &= "Suffix TEXT(8) ,"
        ' The column set follows TblKozaiFlag only when the table is created. CREATE TABLE IF NOT
        ' EXISTS leaves an existing table and its columns unchanged.
        If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
            SQLstr &= "UnChange Boolean ,"
            SQLstr &= "Koshu TEXT(10) ,"
            SQLstr &= "SigmaU REAL ,"
            SQLstr &= "ft1 REAL ,"
            SQLstr &= "ft2 REAL ,"
            SQLstr &= "ft3 REAL ,"
            SQLstr &= "alfaM REAL ,"
            SQLstr &= "alfaQ REAL ,"
            SQLstr &= "DataVersion Integer(3) )"
        Else
            SQLstr &= "UnChange Boolean )"
        End If


        Try
            _command.CommandText = SQLstr
            ' On a negative result with the flag on, the eight extra columns are added through
            ' AddColumn, and then ClearTable is called on TblKozai whatever the flag.
            If _command.ExecuteNonQuery() < 0 Then
                If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
                    ' The inner Try swallows any AddColumn exception, and the AddColumn calls
                    ' after the failing one are skipped.
                    Try
                        Call AddColumn(TBLname, "Koshu", "TEXT(10)")
                        Call AddColumn(TBLname, "SigmaU", "REAL")
                        Call AddColumn(TBLname, "ft1", "REAL")
                        Call AddColumn(TBLname, "ft2", "REAL")
                        Call AddColumn(TBLname, "ft3", "REAL")
                        Call AddColumn(TBLname, "alfaM", "REAL")
                        Call AddColumn(TBLname, "alfaQ", "REAL")
                        Call AddColumn(TBLname, "DataVersion", "Integer(3)")
                    Catch ex As Exception

                    End Try
                End If
                ClearTable("TblKozai")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Writes column-base rows into TblCBP, or into TblCBP2 when No is 2. Any other value of No
    ''' uses TblCBP. CreateCBPTable receives the same No before the insert.
    ''' </summary>
    Public Function WriteTblColumnBase(ByVal wdata() As FileFormat.ColumnBasexStructure, Optional ByVal No As Int32 = 1) As Integer
        ' 柱脚形式の書き込み
        '  No=1    TblCBプレートの書き込み

        Dim SQLstr As String
        Dim DBerr As Integer = 0
        Dim TBLname As String
        Dim i As Integer

        TBLname = "TblCBP"

        If No = 2 Then
            TBLname = "TblCBP2"
        End If

        DBerr = 0
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then Open() 'データベース接続

        Call CreateCBPTable(No) 'テーブル有効性チェック

        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close() 'データベース切断
            Return DBerr
        End If

        '	SQL処理（新規作成時）
        SQLstr = "INSERT INTO " & TBLname & "("
        SQLstr &= "ID,"
        SQLstr &= "ProductName,"
        SQLstr &= "ModelName,"
        SQLstr &= "BPLType,"
        SQLstr &= "BPLBx,"
        SQLstr &= "BPLBy,"
        SQLstr &= "BPLTT,"
        SQLstr &= "BPLdx,"
        SQLstr &= "BPLdy,"
        SQLstr &= "BPLex,"
        SQLstr &= "BPLey,"
        SQLstr &= "BPLMM,"
        SQLstr &= "ANKex1,"
        SQLstr &= "ANKex2,"
        SQLstr &= "ANKex3,"
        SQLstr &= "ANKey1,"
        SQLstr &= "ANKey2,"
        SQLstr &= "ANKey3,"
        SQLstr &= "ANKAB,"
        SQLstr &= "ANKLL,"
        SQLstr &= "ANKLT,"
        SQLstr &= "ANKMM)"
        SQLstr &= " VALUES (  "
        SQLstr &= "@ID,"
        SQLstr &= "@ProductName,"
        SQLstr &= "@ModelName,"
        SQLstr &= "@BPLType,"
        SQLstr &= "@BPLBx,"
        SQLstr &= "@BPLBy,"
        SQLstr &= "@BPLTT,"
        SQLstr &= "@BPLdx,"
        SQLstr &= "@BPLdy,"
        SQLstr &= "@BPLex,"
        SQLstr &= "@BPLey,"
        SQLstr &= "@BPLMM,"
        SQLstr &= "@ANKex1,"
        SQLstr &= "@ANKex2,"
        SQLstr &= "@ANKex3,"
        SQLstr &= "@ANKey1,"
        SQLstr &= "@ANKey2,"
        SQLstr &= "@ANKey3,"
        SQLstr &= "@ANKAB,"
        SQLstr &= "@ANKLL,"
        SQLstr &= "@ANKLT,"
        SQLstr &= "@ANKMM)"

        Try
            'データ書き込み
            For i = 1 To UBound(wdata)
                _command.Parameters.Clear()
                ' ID is the position i, as MM is in WriteTblKozai, so IDs run 1..UBound(wdata).
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@ProductName", DbType.String).Value = wdata(i).ProductName
                _command.Parameters.Add("@ModelName", DbType.String).Value = wdata(i).ModelName

                ' Plate fields go to BPL-prefixed columns and Bolt fields to ANK-prefixed ones.
                ' The column list in SQLstr and these parameter names must change together.
                _command.Parameters.Add("@BPLType", DbType.String).Value = wdata(i).Plate.Type
                _command.Parameters.Add("@BPLBx", DbType.Double).Value = wdata(i).Plate.Bx
                _command.Parameters.Add("@BPLBy", DbType.Double).Value = wdata(i).Plate.By
                _command.Parameters.Add("@BPLTT", DbType.Double).Value = wdata(i).Plate.TT
                _command.Parameters.Add("@BPLdx", DbType.Double).Value = wdata(i).Plate.dx
                _command.Parameters.Add("@BPLdy", DbType.Double).Value = wdata(i).Plate.dy
                _command.Parameters.Add("@BPLex", DbType.Double).Value = wdata(i).Plate.ex
                _command.Parameters.Add("@BPLey", DbType.Double).Value = wdata(i).Plate.ey
                _command.Parameters.Add("@BPLMM", DbType.String).Value = wdata(i).Plate.MM

                _command.Parameters.Add("@ANKex1", DbType.Double).Value = wdata(i).Bolt.ex1
                _command.Parameters.Add("@ANKex2", DbType.Double).Value = wdata(i).Bolt.ex2
                _command.Parameters.Add("@ANKex3", DbType.Double).Value = wdata(i).Bolt.ex3
                _command.Parameters.Add("@ANKey1", DbType.Double).Value = wdata(i).Bolt.ey1
                _command.Parameters.Add("@ANKey2", DbType.Double).Value = wdata(i).Bolt.ey2
                _command.Parameters.Add("@ANKey3", DbType.Double).Value = wdata(i).Bolt.ey3
                _command.Parameters.Add("@ANKAB", DbType.String).Value = wdata(i).Bolt.AB
                _command.Parameters.Add("@ANKLL", DbType.Double).Value = wdata(i).Bolt.LL
                _command.Parameters.Add("@ANKLT", DbType.Double).Value = wdata(i).Bolt.LT
                _command.Parameters.Add("@ANKMM", DbType.String).Value = wdata(i).Bolt.MM
                _command.CommandText = SQLstr
                DBerr = _command.ExecuteNonQuery

                ' Unlike the other writers, zero affected rows is left as 0 here, and
                ' UpdateJobInfo is not called after success.
                If DBerr > 0 Then
                    DBerr = 0
                End If
            Next i


        Catch ex As SQLiteException
            DBerr = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBerr = 10000
        End Try

        If DBerr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close() 'データベース切断

        Return DBerr
    End Function
End Class
End Namespace
