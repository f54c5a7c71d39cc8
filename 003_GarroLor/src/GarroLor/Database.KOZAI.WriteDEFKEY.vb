' Loads the KOZAI table from the SQLite database into a 1-based array of KOZAIxStructure. If the
' table is empty or the read fails, it substitutes the defaults from
' DefaultDataSet.BuildKozaiTable. When BasicTool.DevelopmentFlag.TblKozaiFlag is set and row 1 has
' DataVersion 0, it merges the stored rows with those defaults and passes the result to
' WriteKOZAI. CreateKozaiTable builds the table, and that same flag decides its columns.
' WriteDEFKEY makes sure the DEFKEY table exists, then inserts one row per member category. All
' methods share _command, open and close through AutoAccess, and clear _succeeded when their
' result is nonzero.
#Region "Imports"

Imports System.Data.SQLite
Imports GarroLor.FileFormat
#End Region

Namespace GarroLor
Partial Public Class Database

    '=========================================================================================
    '   KOZAIテーブル の 読み込み
    '
    '   戻り値  = エラーコード　（ 0=正常、0>異常 ）
    '   rdata() = KOZAIテーブルデータ
    '
    '=========================================================================================
    Public Function ReadKOZAI(ByRef rdata() As KOZAIxStructure) As Integer

        ' Result code: 0 on success, otherwise an SQLite error code or 10000.
        Dim Rt As Integer = 0                     ' 戻り値
        Dim Sql As String                           ' SQL文
        Dim Count As Integer = 0                  ' レコード数
        Dim i As Integer = 0                         ' レコードインデックス
        Dim Fnum As Integer                       ' フィールド数
        Dim Dr As SQLiteDataReader                ' データリーダー
        Dim wfld As String                          ' フィールド名
        ' This 59-element array is replaced by the defaults from BuildKozaiTable before it is
        ' read, so its size has no effect.
        Dim kdef() As KOZAIxStructure = New KOZAIxStructure(58) {}
        ' Set only when the version-0 conversion runs; after a successful read it causes the
        ' converted array to be passed to WriteKOZAI.
        Dim defChenge As Boolean = False          ' コンバートフラグ

        ' With AutoAccess the method manages its own connection, and the early return for an empty
        ' table closes it first.
        If AutoAccess = True Then Open()

        ' 規定値取得関数 
        kdef = DefaultDataSet.BuildKozaiTable()

        ' レコード数 カウント
        Count = GetRecordNumber("KOZAI", "")
        ' An empty table is not an error: the caller receives the defaults with result 0.
        If Count < 1 Then

            If AutoAccess = True Then Close()
            
            ' 規定値をセット
            ReDim rdata(UBound(kdef, 1))
            ' Assigning the array makes rdata refer to the defaults array, so the caller gets the
            ' BuildKozaiTable result as returned.
            rdata = kdef
            Return 0

        End If
        ' The result is 1-based: index 0 is unused and rows go into 1..Count, so Count=3 gives an
        ' array with bounds 0..3.
        ReDim rdata(Count)

        ' 配列インスタンス生成
        For i = 1 To Count
            ' Each slot needs its own instance because the field assignments below write into
            ' rdata(i) directly.
            rdata(i) = New KOZAIxStructure
        Next

        ' SQL文
        Sql = "SELECT * FROM KOZAI"

        Try

            ' _command is shared by every method in the class, so CommandText and Parameters are
            ' overwritten on each use.
            _command.CommandText = Sql

            ' SQL実行
            Dr = _command.ExecuteReader()

            ' i is the next slot to fill, so after the loop it equals the number of rows read plus
            ' one.
            i = 1       ' レコードインデックス

            ' すべてのデータ行に対して繰り返し
            Do

                ' レコードの取得
                Dr.Read()

                ' レコードが無い場合終了
                If Not Dr.HasRows Then
                    Exit Do
                End If

                ' Columns are matched by name rather than position, so column order does not
                ' matter and unknown columns are ignored.
                Fnum = Dr.FieldCount - 1

                For ii As Integer = 0 To Fnum

                    ' A NULL column is skipped, leaving that field at whatever the new instance
                    ' holds.
                    If Dr.IsDBNull(ii) = True Then
                        ' System.DBNullの場合

                    Else

                        ' フィールド名取得
                        wfld = Dr.GetName(ii)

                        ' フィールドデータの取得
                        Select Case wfld

                        'Primary Key
                            Case "MM" : rdata(i).MM = CInt(Dr("MM"))
                            Case "Kozai" : rdata(i).Kozai = CStr(Dr("Kozai"))
                            Case "Suffix" : rdata(i).Suffix = CStr(Dr("Suffix"))

                            Case "UnChange" : rdata(i).UnChange = CBool(Dr("UnChange"))

                            ' Koshu through DataVersion exist only when CreateKozaiTable ran with
                            ' TblKozaiFlag set or AddColumn added them; a table without them
                            ' leaves these fields untouched.
                            Case "Koshu" : rdata(i).Koshu = CStr(Dr("Koshu"))
                            Case "SigmaU" : rdata(i).SigmaU = CDbl(Dr("SigmaU"))
                            Case "ft1" : rdata(i).ft1 = CDbl(Dr("ft1"))
                            Case "ft2" : rdata(i).ft2 = CDbl(Dr("ft2"))
                            Case "ft3" : rdata(i).ft3 = CDbl(Dr("ft3"))
                            Case "alfaM" : rdata(i).alfaM = CDbl(Dr("alfaM"))
                            Case "alfaQ" : rdata(i).alfaQ = CDbl(Dr("alfaQ"))
                            Case "DataVersion" : rdata(i).DataVersion = CInt(Dr("DataVersion"))

                        End Select

                    End If


                Next

                ' Advance to the next slot; row k of the reader always lands in rdata(k).
                i += 1

            Loop

            ' Reading no row even though the count was at least 1 is treated as error 10000, which
            ' leads to the defaults being returned below.
            If i < 2 Then
                Rt = 10000
            Else

                'データコンバート
                If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
                    ' DataVersion on row 1 alone decides whether the whole table is converted.
                    If rdata(1).DataVersion = 0 Then
                        defChenge = True
                        ' Cnt starts at the stored upper bound and grows each time an unmatched
                        ' default is appended.
                        Dim Cnt As Integer = UBound(rdata, 1)
                        ' 無垢材フラグ
                        Dim nmflg(Cnt) As Integer
                        ' nmflg marks stored rows that took a default and kmflg marks defaults
                        ' already used, so each default replaces at most one stored row.
                        Dim kmflg(UBound(kdef, 1)) As Integer
                        For ii As Integer = 1 To UBound(rdata, 1)
                            nmflg(ii) = 0
                        Next
                        For ii As Integer = 1 To UBound(kdef, 1)
                            kmflg(ii) = 0
                        Next
                        ' Each stored row takes the first unused default whose Kozai and Suffix
                        ' concatenation equals its own.
                        For ii As Integer = 1 To UBound(rdata, 1)
                            nmflg(ii) = 0
                            For ji As Integer = 1 To UBound(kdef, 1)
                                If kmflg(ji) <> 1 Then
                                    ' Only the concatenation is compared, so Kozai "AB" with
                                    ' Suffix "C" matches Kozai "A" with Suffix "BC".
                                    If rdata(ii).Kozai & rdata(ii).Suffix = _
                                       kdef(ji).Kozai & kdef(ji).Suffix Then
                                        ' The matched row is replaced wholesale by a clone of the
                                        ' default, so later changes to rdata do not reach kdef; MM
                                        ' is renumbered to the row's position.
                                        rdata(ii) = kdef(ji).Clone
                                        rdata(ii).MM = ii
                                        nmflg(ii) = 1 : kmflg(ji) = 1 : Exit For
                                    End If
                                End If
                            Next
                        Next
                        ' Stored rows with no matching default keep their data but are marked
                        ' UnChange True and DataVersion 1, and are renumbered.
                        For ii As Integer = 1 To UBound(rdata, 1)
                            If nmflg(ii) = 0 Then
                                rdata(ii).UnChange = True
                                rdata(ii).DataVersion = 1
                                rdata(ii).MM = ii
                            End If
                        Next
                        ' Defaults never matched are appended after the stored rows; e.g. with 3
                        ' stored rows, 2 of them matched, and defaults 1..5, three defaults are
                        ' appended and rdata ends at index 6 with MM 1..6.
                        For ji As Integer = 1 To UBound(kdef, 1)
                            If kmflg(ji) = 0 Then
                                Cnt += 1
                                ' The array grows one element at a time, and Preserve keeps the
                                ' rows already in place.
                                ReDim Preserve rdata(Cnt)
                                rdata(Cnt) = kdef(ji).Clone
                                rdata(Cnt).MM = Cnt
                            End If
                        Next
                    End If
                End If

            End If

            ' データリーダー終了
            Dr.Close()

        Catch ex As System.Data.SQLite.SQLiteException

            ' An SQLite failure returns the engine's error code; any other exception records its
            ' message and returns 10000.
            Rt = ex.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            Rt = 10000

        End Try

        ' This method only ever clears _succeeded; it never sets it back to True.
        If Rt <> 0 Then _succeeded = False

        ' The connection is closed before the fallback or write-back below, whichever path was
        ' taken.
        If AutoAccess = True Then Close()

        ' データセットの取得が成功した場合、保存されているデータと比較作業
        If Rt <> 0 Then

            ' 異常時 データーセット未設定
            ReDim rdata(58)

            ' On any failure the caller receives the defaults with result 0, so the failure is
            ' visible only through _succeeded and _lastErrorMessage.
            rdata = kdef
            ReadKOZAI = 0

        Else
            If Rt = 0 And defChenge = True Then
                ' The converted array is written back after the connection has closed, and
                ' WriteKOZAI's return value is not checked.
                WriteKOZAI(rdata)
            End If
            ' Assigning to the function name sets the value that the function returns.
            ReadKOZAI = Rt
        End If

    End Function

    '======================================================================================
    '   ◆ KOZAIテーブル　作成
    '======================================================================================
    Private Function CreateKozaiTable() As Boolean

        ' The table name is used both in the CREATE statement and in the AddColumn and ClearTable
        ' calls.
        Dim mtName As String = "KOZAI"
        Dim wrt As Boolean = True
        ' IF NOT EXISTS leaves an existing KOZAI table and its rows unchanged.
        Dim sql = "CREATE TABLE " & " IF NOT EXISTS " & mtName & "( "

        '--- フィールド追加

        ' プライマリーキー Td
        sql &= "MM INTEGER(3) Primary Key,"
        ' SQLite does not enforce the length given in TEXT(n); the length only documents the
        ' intent.
        sql &= "Kozai TEXT(12) ,"
        sql &= "Suffix TEXT(8) ,"
        
        ' The columns created here must match the names in ReadKOZAI's Select Case, and the flag
        ' chooses between the extended and the short layout.
        If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
            sql &= "UnChange Boolean ,"     
            sql &= "Koshu TEXT(10) ,"
            sql &= "SigmaU REAL ,"                  
            sql &= "ft1 REAL ,"               
            sql &= "ft2 REAL ,"               
            sql &= "ft3 REAL ,"               
            sql &= "alfaM REAL ,"               
            sql &= "alfaQ REAL ,"
            ' The last column closes the parenthesis opened in the CREATE prefix.
            sql &= "DataVersion Integer(3) )"
        Else
            ' Without the flag the table stops after UnChange, and the closing parenthesis goes
            ' here instead.
            sql &= "UnChange Boolean )"
        End If

            Try

            _command.CommandText = sql

            ' SQL実行
            If _command.ExecuteNonQuery() < 0 Then
                ' When ExecuteNonQuery reports a negative count, the extension columns are added
                ' (with the flag set) and the table is then passed to ClearTable.
                If BasicTool.DevelopmentFlag.TblKozaiFlag = True Then
                    ' The first AddColumn that throws ends the block silently, so the columns
                    ' after it are not attempted.
                    Try
                        AddColumn(mtName, "Koshu", "TEXT(10)")
                        AddColumn(mtName, "SigmaU", "REAL")
                        AddColumn(mtName, "ft1", "REAL")
                        AddColumn(mtName, "ft2", "REAL")
                        AddColumn(mtName, "ft3", "REAL")
                        AddColumn(mtName, "alfaM", "REAL")
                        AddColumn(mtName, "alfaQ", "REAL")
                        AddColumn(mtName, "DataVersion", "Integer(3)")

                    Catch ex As Exception

                    End Try
                End If
                ' ClearTable runs in this branch whether or not the flag is set.
                ClearTable(mtName)
            End If

        Catch ex As Exception

            ' Any exception from the CREATE, AddColumn or ClearTable calls turns the result into
            ' False; the exception itself is discarded.
            wrt = False

        End Try

        Return wrt

    End Function

''' <summary>
''' Inserts 25 DEFKEY rows, one per member category. Each row pairs a fixed Japanese BuzaiName with
''' the BuzaiKey and Comment from the matching member of wdata, and the method returns 0, an SQLite
''' error code, or 10000.
''' </summary>
Public Function WriteDEFKEY(wdata As DEFKEYxStructure) As Integer

    Dim sql As String
    Dim Rt As Integer = 0

    ' The connection is opened before CreateDefkeyTable so that creating the table and inserting
    ' use the same session.
    If AutoAccess = True Then Open()

    ' DEFKEYテーブル作成
    CreateDefkeyTable()

    ' When wdata is Nothing, the table is still created but nothing is inserted, and the method
    ' returns 0.
    If wdata Is Nothing Then
        If AutoAccess = True Then Close()
        Return Rt
    End If

    '---DEFKEY "基礎"
    sql = "INSERT INTO DEFKEY("
    sql += "BuzaiName,"
    sql += "BuzaiKey,"
    sql += "Comment)"

    ' The same INSERT text is reused for every category, and only the three parameter values
    ' change between executions.
    sql += " VALUES (  "
    sql += "@BuzaiName,"
    sql += "@BuzaiKey,"
    sql += "@Comment)"

    Try

        ' Parameters are cleared before each row because Add would otherwise append duplicate
        ' names to the shared command.
        _command.Parameters.Clear()

        ' If wdata.Foundation or any later member is Nothing, the resulting exception is caught
        ' below as 10000, and rows already inserted by this call stay in the table.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Foundation.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Foundation.Comment

        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        ' A positive row count becomes 0, zero rows becomes 10000, and a negative count is
        ' returned unchanged.
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "基礎柱"

        _command.Parameters.Clear()
        ' Each category repeats the same clear, bind, execute and normalize steps with its own
        ' fixed name and wdata member.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎柱"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationColumn.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationColumn.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "根巻"

        _command.Parameters.Clear()
        ' Rt is reassigned on every insert, so a 10000 from an earlier row is replaced by a later
        ' row's result.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "根巻"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.ColumnBaseWrap.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.ColumnBaseWrap.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "柱"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "柱"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Column2.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Column2.Comment

        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "間柱"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "間柱"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Stud.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Stud.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "基礎梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationGirder.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationGirder.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "片持基礎梁"

        _command.Parameters.Clear()
        ' Cantilever variants are stored as separate rows, each with its own key and comment taken
        ' from wdata.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持基礎梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverFoundationGirder.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverFoundationGirder.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Girder2.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Girder2.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "片持梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverGirder.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverGirder.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If
        '---DEFKEY "基礎小梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎小梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationBeam.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationBeam.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "片持基礎小梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持基礎小梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverFoundationBeam.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverFoundationBeam.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "小梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "小梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Beam2.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Beam2.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "片持小梁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持小梁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverBeam.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverBeam.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "一般壁"

        _command.Parameters.Clear()
        ' Wall, opening, brace and slab categories use the same INSERT, and BuzaiName is the only
        ' thing that tells them apart in the table.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "一般壁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Wall2.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Wall2.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "地下壁"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "地下壁"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BasementWall.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BasementWall.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "開口"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "開口"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Opening.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Opening.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "ブレース"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "ブレース"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BRAC.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BRAC.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "一般スラブ"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "一般スラブ"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Slab2.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Slab2.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "中空スラブ"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "中空スラブ"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.VOID.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.VOID.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "床組"

        _command.Parameters.Clear()
        ' Framing categories such as 床組 and 壁組 read from their own members of wdata, like KABEG
        ' here.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "床組"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FloorFraming.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FloorFraming.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "壁組"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "壁組"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.KABEG.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.KABEG.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "垂直ブレース組"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "垂直ブレース組"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.VerticalBraceFraming.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.VerticalBraceFraming.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "柱継手"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "柱継手"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.ColumnSplice.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.ColumnSplice.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "梁継手"

        _command.Parameters.Clear()
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "梁継手"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.GirderSplice.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.GirderSplice.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If

        '---DEFKEY "小梁仕口"

        _command.Parameters.Clear()
        ' This is the last category, so unless an exception occurs its normalized count is the
        ' value the method returns.
        _command.Parameters.Add("@BuzaiName", DbType.String).Value = "小梁仕口"
        _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BeamConnection.BuzaiKey
        _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BeamConnection.Comment


        ' SQL文設定
        _command.CommandText = sql

        ' SQL実行
        Rt = _command.ExecuteNonQuery()
        If Rt > 0 Then
            Rt = 0
        ElseIf Rt = 0 Then
            Rt = 10000
        End If


    Catch ex As System.Data.SQLite.SQLiteException

        ' An SQLite failure stops the remaining inserts and returns the engine's error code.
        Rt = ex.ErrorCode

    Catch ex As Exception

        ' Any other exception, including a Nothing member of wdata, stops the inserts and records
        ' its message.
        _lastErrorMessage = ex.Message
        Rt = 10000

    End Try

    ' As in ReadKOZAI, _succeeded is only ever cleared here.
    If Rt <> 0 Then _succeeded = False

    ' With AutoAccess the connection opened at the start is closed on both the success and the
    ' failure path.
    If AutoAccess = True Then Close()

    ' UpdateJobInfo runs only when the final result is 0, after the connection has closed.
    If Rt = 0 Then UpdateJobInfo()

    Return Rt

End Function

End Class
End Namespace
