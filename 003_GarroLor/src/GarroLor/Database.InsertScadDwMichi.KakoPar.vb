' Writes drawing and processing-parameter records into SQLite tables through the command object
' `_command`, which every function here shares. Each Insert function picks one of two table names
' from `useTblTable`, builds a parameterized INSERT, binds values from the given structure, runs
' it, and returns 0 on success or an error number. InsertRotRecord writes one header row and then
' calls InsertRotAreaRecords, which writes one child row per area element under the same TblID and
' the same table choice. Each function clears `_command.Parameters` before binding, so two of
' these calls must not run at the same time on one Database instance. A SQLite failure returns
' `SQLiteException.ErrorCode`; any other exception returns 10000 and leaves its message in
' `_lastErrorMessage`.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor

    Partial Public Class Database

        ''' <summary>
        ''' Inserts one row of paired Yoko/Tate values taken from the nested groups of `mdt` (Fuse,
        ''' Jiku, FuseColumn, JikuDetail), keyed by `lID` in TblID. The result is 0 when the row is
        ''' written, and also 0 when `mdt` is Nothing and nothing is written, so a caller cannot
        ''' tell a skipped insert from a successful one. Otherwise it is the SQLite error code or
        ''' 10000.
        ''' </summary>
        Private Function InsertMichiRecord(ByVal lID As Integer, ByVal mdt As FileFormat.ScadDwMichixStructure, ByVal useTblTable As Boolean) As Integer

            'ﾃﾞｰﾀｾｯﾄの要素を追加する(InsertMichiRecord)
            '
            '戻り値      :エラー番号
            '
            '機能説明    :データをテーブルに追加する(InsertMichiRecord)
            '
            '引数の説明  : lID   :TblID
            '             mdt   :項目データが格納されている構造体(FileFormat.ScadDwMichixStructure)
            '             useTblTable    :入力テーブルのフラグ (True:TblScadDwMichi,False:ScadDwMichi)
            '
            '備考        :

            InsertMichiRecord = 0

            ' Holds the affected-row count from ExecuteNonQuery until it is turned into 0. After
            ' that it holds the error number that becomes the return value.
            Dim nResult As Integer = 0
            Dim sTableName As String = ""
            Dim strSQL As String = ""

            ' `Is Nothing` is used on `mdt`, so it is a reference type. A missing structure
            ' returns 0 before any SQL is built or any parameter is touched.
            If mdt Is Nothing Then
                Exit Function
            End If

            ' True writes to the Tbl-prefixed table and False to the plain one. Both tables must
            ' have the same column set, because one statement and one parameter list serve both.
            If useTblTable = True Then
                sTableName = "TblScadDwMichi"
            Else
                sTableName = "ScadDwMichi"
            End If

            ' The only text joined into the SQL is one of the two literal table names. Every value
            ' goes through a parameter. The 31 column names here and the 31 placeholders after
            ' VALUES must stay in the same order and count.
            strSQL = "INSERT INTO " & sTableName & "("
            strSQL = strSQL & "TblID ,"
            strSQL = strSQL & "Fuse_F_Yoko ,"
            strSQL = strSQL & "Fuse_F_Tate ,"
            strSQL = strSQL & "Fuse_C_Yoko ,"
            strSQL = strSQL & "Fuse_C_Tate ,"
            strSQL = strSQL & "Fuse_GX_Yoko ,"
            strSQL = strSQL & "Fuse_GX_Tate ,"
            strSQL = strSQL & "Fuse_GY_Yoko ,"
            strSQL = strSQL & "Fuse_GY_Tate ,"
            strSQL = strSQL & "Fuse_WX_Yoko ,"
            strSQL = strSQL & "Fuse_WX_Tate ,"
            strSQL = strSQL & "Fuse_WY_Yoko ,"
            strSQL = strSQL & "Fuse_WY_Tate ,"
            strSQL = strSQL & "Jiku_F_Yoko ,"
            strSQL = strSQL & "Jiku_F_Tate ,"
            strSQL = strSQL & "Jiku_C_Yoko ,"
            strSQL = strSQL & "Jiku_C_Tate ,"
            strSQL = strSQL & "Jiku_G_Yoko ,"
            strSQL = strSQL & "Jiku_G_Tate ,"
            strSQL = strSQL & "Jiku_W_Yoko ,"
            strSQL = strSQL & "Jiku_W_Tate ,"
            strSQL = strSQL & "FuseColumn_C_Yoko ,"
            strSQL = strSQL & "FuseColumn_C_Tate ,"
            strSQL = strSQL & "JikuDetail_F_Yoko ,"
            strSQL = strSQL & "JikuDetail_F_Tate ,"
            strSQL = strSQL & "JikuDetail_C_Yoko ,"
            strSQL = strSQL & "JikuDetail_C_Tate ,"
            strSQL = strSQL & "JikuDetail_G_Yoko ,"
            strSQL = strSQL & "JikuDetail_G_Tate ,"
            strSQL = strSQL & "JikuDetail_W_Yoko ,"
            strSQL = strSQL & "JikuDetail_W_Tate )"
            ' The placeholders use SQLite's @name form. Each one must match a name passed to
            ' Parameters.Add below, or it is left unbound.
            strSQL = strSQL & " VALUES (  "
            strSQL = strSQL & "@TblID ,"
            strSQL = strSQL & "@Fuse_F_Yoko ,"
            strSQL = strSQL & "@Fuse_F_Tate ,"
            strSQL = strSQL & "@Fuse_C_Yoko ,"
            strSQL = strSQL & "@Fuse_C_Tate ,"
            strSQL = strSQL & "@Fuse_GX_Yoko ,"
            strSQL = strSQL & "@Fuse_GX_Tate ,"
            strSQL = strSQL & "@Fuse_GY_Yoko ,"
            strSQL = strSQL & "@Fuse_GY_Tate ,"
            strSQL = strSQL & "@Fuse_WX_Yoko ,"
            strSQL = strSQL & "@Fuse_WX_Tate ,"
            strSQL = strSQL & "@Fuse_WY_Yoko ,"
            strSQL = strSQL & "@Fuse_WY_Tate ,"
            strSQL = strSQL & "@Jiku_F_Yoko ,"
            strSQL = strSQL & "@Jiku_F_Tate ,"
            strSQL = strSQL & "@Jiku_C_Yoko ,"
            strSQL = strSQL & "@Jiku_C_Tate ,"
            strSQL = strSQL & "@Jiku_G_Yoko ,"
            strSQL = strSQL & "@Jiku_G_Tate ,"
            strSQL = strSQL & "@Jiku_W_Yoko ,"
            strSQL = strSQL & "@Jiku_W_Tate ,"
            strSQL = strSQL & "@FuseColumn_C_Yoko ,"
            strSQL = strSQL & "@FuseColumn_C_Tate ,"
            strSQL = strSQL & "@JikuDetail_F_Yoko ,"
            strSQL = strSQL & "@JikuDetail_F_Tate ,"
            strSQL = strSQL & "@JikuDetail_C_Yoko ,"
            strSQL = strSQL & "@JikuDetail_C_Tate ,"
            strSQL = strSQL & "@JikuDetail_G_Yoko ,"
            strSQL = strSQL & "@JikuDetail_G_Tate ,"
            strSQL = strSQL & "@JikuDetail_W_Yoko ,"
            strSQL = strSQL & "@JikuDetail_W_Tate )"

            Try
                ' `_command` is shared by every insert in this class. Without this Clear,
                ' parameters bound by the previous call would stay in the collection next to the
                ' new ones.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = lID
                ' Each nested group supplies a Yoko/Tate pair bound as Double. For example,
                ' mdt.Fuse.GX.Yoko fills @Fuse_GX_Yoko. An exception raised while reading any of
                ' these members is handled by the general Catch and returns 10000.
                _command.Parameters.Add("@Fuse_F_Yoko", DbType.Double).Value = mdt.Fuse.F.Yoko
                _command.Parameters.Add("@Fuse_F_Tate", DbType.Double).Value = mdt.Fuse.F.Tate
                _command.Parameters.Add("@Fuse_C_Yoko", DbType.Double).Value = mdt.Fuse.C.Yoko
                _command.Parameters.Add("@Fuse_C_Tate", DbType.Double).Value = mdt.Fuse.C.Tate
                _command.Parameters.Add("@Fuse_GX_Yoko", DbType.Double).Value = mdt.Fuse.GX.Yoko
                _command.Parameters.Add("@Fuse_GX_Tate", DbType.Double).Value = mdt.Fuse.GX.Tate
                _command.Parameters.Add("@Fuse_GY_Yoko", DbType.Double).Value = mdt.Fuse.GY.Yoko
                _command.Parameters.Add("@Fuse_GY_Tate", DbType.Double).Value = mdt.Fuse.GY.Tate
                _command.Parameters.Add("@Fuse_WX_Yoko", DbType.Double).Value = mdt.Fuse.WX.Yoko
                _command.Parameters.Add("@Fuse_WX_Tate", DbType.Double).Value = mdt.Fuse.WX.Tate
                _command.Parameters.Add("@Fuse_WY_Yoko", DbType.Double).Value = mdt.Fuse.WY.Yoko
                _command.Parameters.Add("@Fuse_WY_Tate", DbType.Double).Value = mdt.Fuse.WY.Tate
                _command.Parameters.Add("@Jiku_F_Yoko", DbType.Double).Value = mdt.Jiku.F.Yoko
                _command.Parameters.Add("@Jiku_F_Tate", DbType.Double).Value = mdt.Jiku.F.Tate
                _command.Parameters.Add("@Jiku_C_Yoko", DbType.Double).Value = mdt.Jiku.C.Yoko
                _command.Parameters.Add("@Jiku_C_Tate", DbType.Double).Value = mdt.Jiku.C.Tate
                _command.Parameters.Add("@Jiku_G_Yoko", DbType.Double).Value = mdt.Jiku.G.Yoko
                _command.Parameters.Add("@Jiku_G_Tate", DbType.Double).Value = mdt.Jiku.G.Tate
                _command.Parameters.Add("@Jiku_W_Yoko", DbType.Double).Value = mdt.Jiku.W.Yoko
                _command.Parameters.Add("@Jiku_W_Tate", DbType.Double).Value = mdt.Jiku.W.Tate
                _command.Parameters.Add("@FuseColumn_C_Yoko", DbType.Double).Value = mdt.FuseColumn.C.Yoko
                _command.Parameters.Add("@FuseColumn_C_Tate", DbType.Double).Value = mdt.FuseColumn.C.Tate
                _command.Parameters.Add("@JikuDetail_F_Yoko", DbType.Double).Value = mdt.JikuDetail.F.Yoko
                _command.Parameters.Add("@JikuDetail_F_Tate", DbType.Double).Value = mdt.JikuDetail.F.Tate
                _command.Parameters.Add("@JikuDetail_C_Yoko", DbType.Double).Value = mdt.JikuDetail.C.Yoko
                _command.Parameters.Add("@JikuDetail_C_Tate", DbType.Double).Value = mdt.JikuDetail.C.Tate
                _command.Parameters.Add("@JikuDetail_G_Yoko", DbType.Double).Value = mdt.JikuDetail.G.Yoko
                _command.Parameters.Add("@JikuDetail_G_Tate", DbType.Double).Value = mdt.JikuDetail.G.Tate
                _command.Parameters.Add("@JikuDetail_W_Yoko", DbType.Double).Value = mdt.JikuDetail.W.Yoko
                _command.Parameters.Add("@JikuDetail_W_Tate", DbType.Double).Value = mdt.JikuDetail.W.Tate
                ' The SQL text is set after binding. Only the parameter names have to match; the
                ' order in which they were added does not matter.
                _command.CommandText = strSQL
                ' For a single-row INSERT, ExecuteNonQuery returns 1 on success. That count is
                ' folded into 0 so that success has the same value as the other paths.
                nResult = _command.ExecuteNonQuery()
                If nResult > 0 Then
                    nResult = 0
                End If
            Catch exspt As SQLiteException
                ' Only the SQLite error code is kept on this path. `_lastErrorMessage` is left as
                ' it was, so it may still hold the text of an earlier failure.
                nResult = exspt.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ' 10000 marks a failure that did not come from SQLite, such as a conversion or
                ' null error while binding. The message is kept for the caller to read.
                nResult = 10000
            End Try

            InsertMichiRecord = nResult
        End Function

        ''' <summary>
        ''' Inserts one row of text-format values from `mdt` under TblID `lID`. SlitMark and
        ''' FontName are strings, SizeTate and SizeHi are doubles, and Style, UnderLine and
        ''' Strikethrough are integers. The return value follows the same rules as
        ''' InsertMichiRecord: 0 for a written row or a Nothing `mdt`, a SQLite error code, or
        ''' 10000.
        ''' </summary>
        Private Function InsertMsltRecord(ByVal lID As Integer, ByVal mdt As FileFormat.ScadDwMsltxStructure, ByVal useTblTable As Boolean) As Integer

            'ﾃﾞｰﾀｾｯﾄの要素を追加する(InsertMsltRecord)
            '
            '戻り値      :エラー番号
            '
            '機能説明    :データをテーブルに追加する(InsertMsltRecord)
            '
            '引数の説明  : lID   :TblID
            '             mdt   :項目データが格納されている構造体(FileFormat.ScadDwMsltxStructure)
            '             useTblTable    :入力テーブルのフラグ (True:TblScadDwMslt,False:ScadDwMslt)
            '
            '備考        :

            InsertMsltRecord = 0

            Dim nResult As Integer = 0
            Dim sTableName As String = ""
            Dim strSQL As String = ""

            If mdt Is Nothing Then
                Exit Function
            End If

            ' The table is chosen the same way as for the Michi data. TblScadDwMslt and ScadDwMslt
            ' must share these eight columns.
            If useTblTable = True Then
                sTableName = "TblScadDwMslt"
            Else
                sTableName = "ScadDwMslt"
            End If

            ' The eight column names and eight placeholders are built in matching order. A column
            ' added to one list must be added to the other and bound below.
            strSQL = "INSERT INTO " & sTableName & "("
            strSQL = strSQL & "TblID ,"
            strSQL = strSQL & "SlitMark ,"
            strSQL = strSQL & "SizeTate ,"
            strSQL = strSQL & "SizeHi ,"
            strSQL = strSQL & "FontName ,"
            strSQL = strSQL & "Style ,"
            strSQL = strSQL & "UnderLine ,"
            strSQL = strSQL & "Strikethrough )"
            strSQL = strSQL & " VALUES (  "
            strSQL = strSQL & "@TblID ,"
            strSQL = strSQL & "@SlitMark ,"
            strSQL = strSQL & "@SizeTate ,"
            strSQL = strSQL & "@SizeHi ,"
            strSQL = strSQL & "@FontName ,"
            strSQL = strSQL & "@Style ,"
            strSQL = strSQL & "@UnderLine ,"
            strSQL = strSQL & "@Strikethrough )"

            Try
                ' Clearing first drops whatever the previous insert left on the shared command.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = lID
                ' SlitMark and FontName are bound as String. The remaining fields are bound as
                ' Double or Int32, matching the column kinds in the SQL above.
                _command.Parameters.Add("@SlitMark", DbType.String).Value = mdt.SlitMark
                _command.Parameters.Add("@SizeTate", DbType.Double).Value = mdt.SizeTate
                _command.Parameters.Add("@SizeHi", DbType.Double).Value = mdt.SizeHi
                _command.Parameters.Add("@FontName", DbType.String).Value = mdt.FontName
                ' The three style flags are bound as Int32, so the table stores them as integers.
                _command.Parameters.Add("@Style", DbType.Int32).Value = mdt.Style
                _command.Parameters.Add("@UnderLine", DbType.Int32).Value = mdt.UnderLine
                _command.Parameters.Add("@Strikethrough", DbType.Int32).Value = mdt.Strikethrough
                _command.CommandText = strSQL
                ' A successful single-row insert returns 1, which is mapped to 0 below.
                nResult = _command.ExecuteNonQuery()
                If nResult > 0 Then
                    nResult = 0
                End If
            Catch exspt As SQLiteException
                ' SQLite failures return the provider's error code. Other failures return 10000
                ' and record the message.
                nResult = exspt.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                nResult = 10000
            End Try

            InsertMsltRecord = nResult
        End Function

        ''' <summary>
        ''' Writes a header row (RotOnOff and a count in RecNum) and then the area rows for
        ''' `mdt.RotArea` by calling InsertRotAreaRecords with the same `lID` and table choice. The
        ''' value returned is the result of the area insert, or the error number from whichever step
        ''' threw. A Nothing `mdt` returns 0 with nothing written.
        ''' </summary>
        Private Function InsertRotRecord(ByVal lID As Integer, ByVal mdt As FileFormat.ScadDwMrotxStructure, ByVal useTblTable As Boolean) As Integer

            'ﾃﾞｰﾀｾｯﾄの要素を追加する(InsertRotRecord)
            '
            '戻り値      :エラー番号
            '
            '機能説明    :データをテーブルに追加する(InsertRotRecord)
            '
            '引数の説明  : lID   :TblID
            '             mdt   :項目データが格納されている構造体(FileFormat.ScadDwMrotxStructure)
            '             useTblTable    :入力テーブルのフラグ (True:TblScadDwMrot,False:ScadDwMrot)
            '
            '備考        :

            InsertRotRecord = 0

            Dim nResult As Integer = 0
            Dim sTableName As String = ""
            Dim strSQL As String = ""

            If mdt Is Nothing Then
                Exit Function
            End If

            ' The same flag is passed on to InsertRotAreaRecords, so the header goes to
            ' TblScadDwMrot and the areas to TblScadDwMrotArea, or the header to ScadDwMrot and
            ' the areas to ScadDwMrotArea, never a mix.
            If useTblTable = True Then
                sTableName = "TblScadDwMrot"
            Else
                sTableName = "ScadDwMrot"
            End If

            strSQL = "INSERT INTO " & sTableName & "("
            strSQL = strSQL & "TblID ,"
            strSQL = strSQL & "RotOnOff ,"
            strSQL = strSQL & "RecNum )"
            strSQL = strSQL & " VALUES (  "
            strSQL = strSQL & "@TblID ,"
            strSQL = strSQL & "@RotOnOff ,"
            strSQL = strSQL & "@RecNum )"

            Try
                ' Parameters from any earlier insert are cleared before the three header values
                ' are bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = lID
                _command.Parameters.Add("@RotOnOff", DbType.Int32).Value = mdt.RotOnOff
                ' RecNum is the upper bound of RotArea, not its length. The area writer stores
                ' elements 1 to UBound and skips slot 0, so RecNum equals the number of area rows
                ' written. For example, RotArea dimensioned 0 To 3 gives RecNum 3 and area rows
                ' with ID 1, 2 and 3. If RotArea is Nothing, UBound throws, the general Catch
                ' returns 10000, and no header row is written.
                _command.Parameters.Add("@RecNum", DbType.Int32).Value = UBound(mdt.RotArea)
                _command.CommandText = strSQL
                nResult = _command.ExecuteNonQuery()
                ' This normalized header result is overwritten on the next line. A failed header
                ' insert throws instead, so the area insert is reached only after the header row
                ' succeeded.
                If nResult > 0 Then
                    nResult = 0
                End If
                ' InsertRotAreaRecords catches its own exceptions and reports them through its
                ' return value, so an area failure comes back here as an error number rather than
                ' reaching the Catch blocks below. By then the header row is already in the table,
                ' and this method does not remove it.
                nResult = InsertRotAreaRecords(lID, mdt.RotArea, useTblTable)
            Catch exspt As SQLiteException
                ' This handler only sees failures of the header insert, or of UBound on RotArea.
                nResult = exspt.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                nResult = 10000
            End Try

            InsertRotRecord = nResult
        End Function

        ''' <summary>
        ''' Inserts one row per element of `mdt`, from index 1 to UBound, under TblID `lID`. Each
        ''' row's ID column is set to the element's array index. Element 0 is never stored. The
        ''' result is 0 when every row is written or when there is nothing to write. Otherwise it is
        ''' the error number of the first failing row.
        ''' </summary>
        Private Function InsertRotAreaRecords(ByVal lID As Integer, ByVal mdt() As FileFormat.ScadDwMrotAreaxStructure, ByVal useTblTable As Boolean) As Integer

            'ﾃﾞｰﾀｾｯﾄの要素を追加する(InsertRotAreaRecords)
            '
            '戻り値      :エラー番号
            '
            '機能説明    :データをテーブルに追加する(InsertRotAreaRecords)
            '
            '引数の説明  : lID   :TblID
            '             mdt   :項目データが格納されている構造体(FileFormat.ScadDwMrotAreaxStructure)
            '             useTblTable    :入力テーブルのフラグ (True:TblScadDwMrotArea,False:ScadDwMrotArea)
            '
            '備考        :

            InsertRotAreaRecords = 0

            Dim nResult As Integer = 0
            Dim sTableName As String = ""
            Dim strSQL As String = ""

            ' A Nothing array returns 0 and writes no rows. InsertRotRecord would already have
            ' failed on UBound before reaching this point with Nothing.
            If mdt Is Nothing Then
                Exit Function
            End If

            ' An array whose only slot is index 0 holds no areas, because slot 0 is never written,
            ' so it returns 0 early. An empty array with upper bound -1 passes this check, but the
            ' loop below does not run and 0 is returned.
            If UBound(mdt) = 0 Then
                Exit Function
            End If

            If useTblTable = True Then
                sTableName = "TblScadDwMrotArea"
            Else
                sTableName = "ScadDwMrotArea"
            End If

            ' One statement text serves every element. Only the bound values change from row to
            ' row.
            strSQL = "INSERT INTO " & sTableName & "("
            strSQL = strSQL & "TblID ,"
            strSQL = strSQL & "ID ,"
            strSQL = strSQL & "StartAngle ,"
            strSQL = strSQL & "EndAngle )"
            strSQL = strSQL & " VALUES (  "
            strSQL = strSQL & "@TblID ,"
            strSQL = strSQL & "@ID ,"
            strSQL = strSQL & "@StartAngle ,"
            strSQL = strSQL & "@EndAngle )"

            Try
                ' Rows are written one at a time, with no transaction opened here. If element k
                ' throws, the loop stops, rows 1 to k-1 stay in the table, and the error number is
                ' returned.
                For i As Integer = 1 To UBound(mdt)
                    ' Clearing on every pass keeps exactly four parameters bound for each row.
                    ' Without it, the names from the previous row would pile up in the collection.
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@TblID", DbType.Int32).Value = lID
                    ' ID is the array index itself, so the stored IDs run 1, 2, 3 and so on with
                    ' no gaps. They match the RecNum written in the header.
                    _command.Parameters.Add("@ID", DbType.Int32).Value = i
                    _command.Parameters.Add("@StartAngle", DbType.Double).Value = mdt(i).StartAngle
                    _command.Parameters.Add("@EndAngle", DbType.Double).Value = mdt(i).EndAngle
                    _command.CommandText = strSQL
                    nResult = _command.ExecuteNonQuery()
                    ' After the last row, nResult is 0. Each successful insert returns 1, which is
                    ' turned into 0 here.
                    If nResult > 0 Then nResult = 0
                Next

            Catch exspt As SQLiteException
                ' A SQLite failure on any row ends the loop and returns that row's error code.
                nResult = exspt.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                nResult = 10000
            End Try

            InsertRotAreaRecords = nResult
        End Function

        ''' <summary>
        ''' Inserts one row of 49 processing parameters from `mdt` under TblID `lID`. The result is
        ''' 0 when the row is written or when `mdt` is Nothing, and otherwise the SQLite error code
        ''' or 10000.
        ''' </summary>
        Private Function InsertKakoParRecord(ByVal lID As Integer, ByVal mdt As FileFormat.ScadKakoParxStructure, ByVal useTblTable As Boolean) As Integer

            'ﾃﾞｰﾀｾｯﾄの要素を追加する(InsertKakoParRecord)
            '
            '戻り値      :エラー番号
            '
            '機能説明    :データをテーブルに追加する(InsertKakoParRecord)
            '
            '引数の説明  : lID   :TblID
            '             mdt   :項目データが格納されている構造体(FileFormat.ScadKakoParxStructure)
            '             useTblTable    :入力テーブルのフラグ (True:TblScadKakoPar,False:ScadKakoPar)
            '
            '備考        :

            InsertKakoParRecord = 0

            Dim nResult As Integer = 0
            Dim sTableName As String = ""
            Dim strSQL As String = ""

            If mdt Is Nothing Then
                Exit Function
            End If

            ' The table is picked by the same flag as the other inserts. TblScadKakoPar and
            ' ScadKakoPar must both carry all fifty columns listed below.
            If useTblTable = True Then
                sTableName = "TblScadKakoPar"
            Else
                sTableName = "ScadKakoPar"
            End If

            ' Fifty column names, TblID included, are followed by fifty placeholders in the same
            ' order. Numbered series such as Hasi1-4, LinC1-5 and HikItiG1-6 must keep their count
            ' and order in both lists and in the bindings below.
            strSQL = "INSERT INTO " & sTableName & "("
            strSQL = strSQL & "TblID ,"
            strSQL = strSQL & "Tkin1 ,"
            strSQL = strSQL & "Tkin2 ,"
            strSQL = strSQL & "HoopPit ,"
            strSQL = strSQL & "HantTei ,"
            strSQL = strSQL & "Hasi1 ,"
            strSQL = strSQL & "Hasi2 ,"
            strSQL = strSQL & "Hasi3 ,"
            strSQL = strSQL & "Hasi4 ,"
            strSQL = strSQL & "Hari1 ,"
            strSQL = strSQL & "Hari2 ,"
            strSQL = strSQL & "Hari3 ,"
            strSQL = strSQL & "Hari4 ,"
            strSQL = strSQL & "DSUN1 ,"
            strSQL = strSQL & "DSUN2 ,"
            strSQL = strSQL & "DSUN3 ,"
            strSQL = strSQL & "DSUN4 ,"
            strSQL = strSQL & "MojiW ,"
            strSQL = strSQL & "Keibai ,"
            strSQL = strSQL & "HariW ,"
            strSQL = strSQL & "LinC1 ,"
            strSQL = strSQL & "LinC2 ,"
            strSQL = strSQL & "LinC3 ,"
            strSQL = strSQL & "LinC4 ,"
            strSQL = strSQL & "LinC5 ,"
            strSQL = strSQL & "LinG1 ,"
            strSQL = strSQL & "LinG2 ,"
            strSQL = strSQL & "LinG3 ,"
            strSQL = strSQL & "LinY ,"
            strSQL = strSQL & "HariMageAge ,"
            strSQL = strSQL & "HashiraHook ,"
            strSQL = strSQL & "DtlHikC1 ,"
            strSQL = strSQL & "DtlHikC2 ,"
            strSQL = strSQL & "DtlHikG1 ,"
            strSQL = strSQL & "DtlHikG2 ,"
            strSQL = strSQL & "DtlHikG3 ,"
            strSQL = strSQL & "HikItiC1 ,"
            strSQL = strSQL & "HikItiC2 ,"
            strSQL = strSQL & "HikItiC3 ,"
            strSQL = strSQL & "HikItiC4 ,"
            strSQL = strSQL & "HikItiG1 ,"
            strSQL = strSQL & "HikItiG2 ,"
            strSQL = strSQL & "HikItiG3 ,"
            strSQL = strSQL & "HikItiG4 ,"
            strSQL = strSQL & "HikItiG5 ,"
            strSQL = strSQL & "HikItiG6 ,"
            strSQL = strSQL & "HikLngC ,"
            strSQL = strSQL & "HikLngG ,"
            strSQL = strSQL & "MojiOffset ,"
            strSQL = strSQL & "CutOffset )"
            strSQL = strSQL & " VALUES (  "
            strSQL = strSQL & "@TblID ,"
            strSQL = strSQL & "@Tkin1 ,"
            strSQL = strSQL & "@Tkin2 ,"
            strSQL = strSQL & "@HoopPit ,"
            strSQL = strSQL & "@HantTei ,"
            strSQL = strSQL & "@Hasi1 ,"
            strSQL = strSQL & "@Hasi2 ,"
            strSQL = strSQL & "@Hasi3 ,"
            strSQL = strSQL & "@Hasi4 ,"
            strSQL = strSQL & "@Hari1 ,"
            strSQL = strSQL & "@Hari2 ,"
            strSQL = strSQL & "@Hari3 ,"
            strSQL = strSQL & "@Hari4 ,"
            strSQL = strSQL & "@DSUN1 ,"
            strSQL = strSQL & "@DSUN2 ,"
            strSQL = strSQL & "@DSUN3 ,"
            strSQL = strSQL & "@DSUN4 ,"
            strSQL = strSQL & "@MojiW ,"
            strSQL = strSQL & "@Keibai ,"
            strSQL = strSQL & "@HariW ,"
            strSQL = strSQL & "@LinC1 ,"
            strSQL = strSQL & "@LinC2 ,"
            strSQL = strSQL & "@LinC3 ,"
            strSQL = strSQL & "@LinC4 ,"
            strSQL = strSQL & "@LinC5 ,"
            strSQL = strSQL & "@LinG1 ,"
            strSQL = strSQL & "@LinG2 ,"
            strSQL = strSQL & "@LinG3 ,"
            strSQL = strSQL & "@LinY ,"
            strSQL = strSQL & "@HariMageAge ,"
            strSQL = strSQL & "@HashiraHook ,"
            strSQL = strSQL & "@DtlHikC1 ,"
            strSQL = strSQL & "@DtlHikC2 ,"
            strSQL = strSQL & "@DtlHikG1 ,"
            strSQL = strSQL & "@DtlHikG2 ,"
            strSQL = strSQL & "@DtlHikG3 ,"
            strSQL = strSQL & "@HikItiC1 ,"
            strSQL = strSQL & "@HikItiC2 ,"
            strSQL = strSQL & "@HikItiC3 ,"
            strSQL = strSQL & "@HikItiC4 ,"
            strSQL = strSQL & "@HikItiG1 ,"
            strSQL = strSQL & "@HikItiG2 ,"
            strSQL = strSQL & "@HikItiG3 ,"
            strSQL = strSQL & "@HikItiG4 ,"
            strSQL = strSQL & "@HikItiG5 ,"
            strSQL = strSQL & "@HikItiG6 ,"
            strSQL = strSQL & "@HikLngC ,"
            strSQL = strSQL & "@HikLngG ,"
            strSQL = strSQL & "@MojiOffset ,"
            strSQL = strSQL & "@CutOffset )"

            Try
                ' The shared command's parameter list is emptied before these fifty values are
                ' bound.
                _command.Parameters.Clear()
                ' TblID links this row to the other rows written for the same `lID`.
                _command.Parameters.Add("@TblID", DbType.Int32).Value = lID
                ' Most values are bound as Double. The exceptions are TblID and the two flags
                ' HariMageAge and HashiraHook, which are bound as Int32.
                _command.Parameters.Add("@Tkin1", DbType.Double).Value = mdt.Tkin1
                _command.Parameters.Add("@Tkin2", DbType.Double).Value = mdt.Tkin2
                _command.Parameters.Add("@HoopPit", DbType.Double).Value = mdt.HoopPit
                _command.Parameters.Add("@HantTei", DbType.Double).Value = mdt.HantTei
                _command.Parameters.Add("@Hasi1", DbType.Double).Value = mdt.Hasi1
                _command.Parameters.Add("@Hasi2", DbType.Double).Value = mdt.Hasi2
                _command.Parameters.Add("@Hasi3", DbType.Double).Value = mdt.Hasi3
                _command.Parameters.Add("@Hasi4", DbType.Double).Value = mdt.Hasi4
                _command.Parameters.Add("@Hari1", DbType.Double).Value = mdt.Hari1
                _command.Parameters.Add("@Hari2", DbType.Double).Value = mdt.Hari2
                _command.Parameters.Add("@Hari3", DbType.Double).Value = mdt.Hari3
                _command.Parameters.Add("@Hari4", DbType.Double).Value = mdt.Hari4
                _command.Parameters.Add("@DSUN1", DbType.Double).Value = mdt.DSUN1
                _command.Parameters.Add("@DSUN2", DbType.Double).Value = mdt.DSUN2
                _command.Parameters.Add("@DSUN3", DbType.Double).Value = mdt.DSUN3
                _command.Parameters.Add("@DSUN4", DbType.Double).Value = mdt.DSUN4
                _command.Parameters.Add("@MojiW", DbType.Double).Value = mdt.MojiW
                _command.Parameters.Add("@Keibai", DbType.Double).Value = mdt.Keibai
                _command.Parameters.Add("@HariW", DbType.Double).Value = mdt.HariW
                _command.Parameters.Add("@LinC1", DbType.Double).Value = mdt.LinC1
                _command.Parameters.Add("@LinC2", DbType.Double).Value = mdt.LinC2
                _command.Parameters.Add("@LinC3", DbType.Double).Value = mdt.LinC3
                _command.Parameters.Add("@LinC4", DbType.Double).Value = mdt.LinC4
                _command.Parameters.Add("@LinC5", DbType.Double).Value = mdt.LinC5
                _command.Parameters.Add("@LinG1", DbType.Double).Value = mdt.LinG1
                _command.Parameters.Add("@LinG2", DbType.Double).Value = mdt.LinG2
                _command.Parameters.Add("@LinG3", DbType.Double).Value = mdt.LinG3
                _command.Parameters.Add("@LinY", DbType.Double).Value = mdt.LinY
                ' These two fields are the only Int32 values taken from `mdt` in this insert.
                _command.Parameters.Add("@HariMageAge", DbType.Int32).Value = mdt.HariMageAge
                _command.Parameters.Add("@HashiraHook", DbType.Int32).Value = mdt.HashiraHook
                _command.Parameters.Add("@DtlHikC1", DbType.Double).Value = mdt.DtlHikC1
                _command.Parameters.Add("@DtlHikC2", DbType.Double).Value = mdt.DtlHikC2
                _command.Parameters.Add("@DtlHikG1", DbType.Double).Value = mdt.DtlHikG1
                _command.Parameters.Add("@DtlHikG2", DbType.Double).Value = mdt.DtlHikG2
                _command.Parameters.Add("@DtlHikG3", DbType.Double).Value = mdt.DtlHikG3
                _command.Parameters.Add("@HikItiC1", DbType.Double).Value = mdt.HikItiC1
                _command.Parameters.Add("@HikItiC2", DbType.Double).Value = mdt.HikItiC2
                _command.Parameters.Add("@HikItiC3", DbType.Double).Value = mdt.HikItiC3
                _command.Parameters.Add("@HikItiC4", DbType.Double).Value = mdt.HikItiC4
                _command.Parameters.Add("@HikItiG1", DbType.Double).Value = mdt.HikItiG1
                _command.Parameters.Add("@HikItiG2", DbType.Double).Value = mdt.HikItiG2
                _command.Parameters.Add("@HikItiG3", DbType.Double).Value = mdt.HikItiG3
                _command.Parameters.Add("@HikItiG4", DbType.Double).Value = mdt.HikItiG4
                _command.Parameters.Add("@HikItiG5", DbType.Double).Value = mdt.HikItiG5
                _command.Parameters.Add("@HikItiG6", DbType.Double).Value = mdt.HikItiG6
                _command.Parameters.Add("@HikLngC", DbType.Double).Value = mdt.HikLngC
                _command.Parameters.Add("@HikLngG", DbType.Double).Value = mdt.HikLngG
                _command.Parameters.Add("@MojiOffset", DbType.Double).Value = mdt.MojiOffset
                _command.Parameters.Add("@CutOffset", DbType.Double).Value = mdt.CutOffset
                ' The command text is set only after all fifty parameters are bound. It must be
                ' set before ExecuteNonQuery runs.
                _command.CommandText = strSQL
                ' A one-row insert returns 1, which is turned into 0 so that success reads the
                ' same as in the other inserts.
                nResult = _command.ExecuteNonQuery()
                If nResult > 0 Then
                    nResult = 0
                End If
            Catch exspt As SQLiteException
                ' The SQLite error code is returned as is. `_lastErrorMessage` is updated only on
                ' the non-SQLite path below.
                nResult = exspt.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ' Any other exception, for example while reading a field of `mdt`, returns 10000
                ' with its message kept.
                nResult = 10000
            End Try

            InsertKakoParRecord = nResult
        End Function

    End Class
End Namespace
