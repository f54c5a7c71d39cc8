' Stores and loads a fixed list of structural-member key records in the SQLite table TblDefKey,
' one row per member name. WriteTblDefKey first makes sure the table exists through
' CreateTblDefKeyTable. It then inserts one row for each member property of a DEFKEYxStructure,
' using a fixed Japanese member name as the BuzaiName key. ReadTblDefKey selects every row and
' uses that same BuzaiName text to pick which structure property receives the key and comment, so
' the literal names in both methods must stay identical. Both methods use the shared _command,
' AutoAccess, DBname, _succeeded and _lastErrorMessage members of Database, and both return 0 on
' success or an error code otherwise.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database
#Region "メンバー変数定義"
    'Database file name

    'Indicate Database file is automatically opened or closed

    'Database access object

    'Database file open/close error message
#End Region

#Region "DTL仕口記号一覧管理(TblDefKey)のデータ操作メゾット"

    '------------------------------------------------------------------------------------
    '   仕口記号一覧(TblDefKey)のレコード書き込み
    '
    '   【 引数 】 
    '       wdata       　：　書き込みデータ
    '   【戻り値】
    '       エラーコード　：　0の場合、成功
    '------------------------------------------------------------------------------------
    Public Function WriteTblDefKey(ByVal wdata As FileFormat.DEFKEYxStructure) As Integer
        ' Return convention for this method: 0 means success, 10000 is the generic failure value,
        ' and any other value is the error code carried by a SQLiteException.
        Dim ErrorCode As Integer = 0
        Dim SqlCommand As String

        ' A database name that is empty or does not contain ".sirSys" is replaced with TableFile,
        ' so these rows always go to a ".sirSys" file or to the table file. For example, "job.db"
        ' is replaced with TableFile.
        If (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = TableFile
        End If

        'DB File Open
        If (AutoAccess = True) Then Open()

        'TABLE が存在しない場合、作成する
        CreateTblDefKeyTable()


        ' When wdata is Nothing, the table has still been created but no row is written. The
        ' method closes the connection and returns 0 without calling UpdateJobInfo, and _succeeded
        ' is left as it was.
        If (wdata Is Nothing) Then
            If (AutoAccess = True) Then Close()
            Return ErrorCode
        End If

        ' One INSERT text serves every row; only the three parameter values change between
        ' executions. Because BuzaiName is the primary key, each name can be inserted only once
        ' into a given table.
        SqlCommand = "INSERT INTO TblDefKey("
        SqlCommand += "BuzaiName,"
        SqlCommand += "BuzaiKey,"
        SqlCommand += "Comment)"

        SqlCommand += " VALUES (  "
        SqlCommand += "@BuzaiName,"
        SqlCommand += "@BuzaiKey,"
        SqlCommand += "@Comment)"


        ' The inserts run in a fixed order inside one Try. If any insert throws, the rows after it
        ' are skipped, and the rows already inserted stay in the table.
        Try

            'SQL文実行
            _command.Parameters.Clear()
            ' Parameters are cleared and added again before each execution so that only the
            ' current row's three values are bound. The literal BuzaiName "基礎" must match the Case
            ' "基礎" in ReadTblDefKey, or the row will not be read back.
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Foundation.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Foundation.Comment

            _command.CommandText = SqlCommand
            ' ExecuteNonQuery returns the number of rows changed. A result of 1 becomes 0
            ' (success), 0 becomes 10000, and a negative value is kept unchanged. Each following
            ' insert overwrites ErrorCode, so only the last insert's mapped result reaches the
            ' check after the Try.
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            ' Each block below follows the same pattern: a fixed member name is paired with the
            ' matching DEFKEYxStructure property. Adding a member means adding one block here and
            ' one Case in ReadTblDefKey with exactly the same text.
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎柱"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationColumn.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationColumn.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "根巻"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.ColumnBaseWrap.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.ColumnBaseWrap.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "柱"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Column2.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Column2.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "間柱"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Stud.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Stud.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationGirder.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationGirder.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            ' The cantilever variants are stored as separate names ("片持基礎梁", "片持梁" and so on),
            ' each mapped to its own property.
            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持基礎梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverFoundationGirder.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverFoundationGirder.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Girder2.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Girder2.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverGirder.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverGirder.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "基礎小梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FoundationBeam.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FoundationBeam.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持基礎小梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverFoundationBeam.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverFoundationBeam.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "小梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Beam2.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Beam2.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "片持小梁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.CantileverBeam.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.CantileverBeam.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            ' Wall and opening rows take their values from Wall2, BasementWall and Opening. The
            ' property names differ from the Japanese keys, so the mapping has to be kept by hand.
            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "一般壁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Wall2.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Wall2.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "地下壁"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BasementWall.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BasementWall.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "開口"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Opening.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Opening.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            ' BRAC, VOID and KABEG are used exactly as the structure names them; only the
            ' BuzaiName text ties each one to its row.
            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "ブレース"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BRAC.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BRAC.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "一般スラブ"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.Slab2.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.Slab2.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "中空スラブ"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.VOID.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.VOID.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "床組"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.FloorFraming.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.FloorFraming.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "壁組"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.KABEG.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.KABEG.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

            _command.Parameters.Clear()
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "垂直ブレース組"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.VerticalBraceFraming.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.VerticalBraceFraming.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If
            '2022/11/01
            If (DevelopmentFlag.ColGirJointSTA = True) Then
                ' The two splice rows are written only while DevelopmentFlag.ColGirJointSTA is
                ' True. ReadTblDefKey accepts these names whatever the flag is, so a table written
                ' with the flag on still loads them when the flag is off.
                _command.Parameters.Clear()
                _command.Parameters.Add("@BuzaiName", DbType.String).Value = "柱継手"
                _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.ColumnSplice.BuzaiKey
                _command.Parameters.Add("@Comment", DbType.String).Value = wdata.ColumnSplice.Comment

                _command.CommandText = SqlCommand
                ErrorCode = _command.ExecuteNonQuery()
                If (ErrorCode > 0) Then
                    ErrorCode = 0
                ElseIf ErrorCode = 0 Then
                    ErrorCode = 10000
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@BuzaiName", DbType.String).Value = "梁継手"
                _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.GirderSplice.BuzaiKey
                _command.Parameters.Add("@Comment", DbType.String).Value = wdata.GirderSplice.Comment

                _command.CommandText = SqlCommand
                ErrorCode = _command.ExecuteNonQuery()
                If (ErrorCode > 0) Then
                    ErrorCode = 0
                ElseIf ErrorCode = 0 Then
                    ErrorCode = 10000
                End If
            End If

            _command.Parameters.Clear()
            ' This insert always runs last, so when no exception occurs its mapped result becomes
            ' the method's return value.
            _command.Parameters.Add("@BuzaiName", DbType.String).Value = "小梁仕口"
            _command.Parameters.Add("@BuzaiKey", DbType.String).Value = wdata.BeamConnection.BuzaiKey
            _command.Parameters.Add("@Comment", DbType.String).Value = wdata.BeamConnection.Comment

            _command.CommandText = SqlCommand
            ErrorCode = _command.ExecuteNonQuery()
            If (ErrorCode > 0) Then
                ErrorCode = 0
            ElseIf ErrorCode = 0 Then
                ErrorCode = 10000
            End If

        Catch SqlEx As SQLiteException
            ' A SQLite failure, such as a duplicate BuzaiName that violates the primary key,
            ' returns the exception's own ErrorCode. _lastErrorMessage is not updated on this
            ' path.
            ErrorCode = SqlEx.ErrorCode
        Catch ex As Exception
            ' Any other exception records its message for the caller and is reported with the
            ' generic code 10000.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        ' _succeeded is only ever set to False here and never back to True, so a failure stays
        ' recorded across later successful calls.
        If (ErrorCode <> 0) Then _succeeded = False

        ' The connection is closed only when this object manages it itself (AutoAccess). Otherwise
        ' the caller still owns the open connection.
        If (AutoAccess = True) Then Close()

        If (ErrorCode = 0) Then
            ' Job information is updated only after a fully successful write, once the connection
            ' has already been closed under AutoAccess.
            UpdateJobInfo()
        End If

        Return ErrorCode
    End Function

    ''' <summary>
    ''' Loads every TblDefKey row into a new DEFKEYxStructure by matching each row's BuzaiName
    ''' against the fixed names used by WriteTblDefKey. It returns 0 both when rows were read and
    ''' when the table is empty. It returns 10000 when the counted rows could not be read, or a
    ''' SQLite error code if the query throws.
    ''' </summary>
    Public Function ReadTblDefKey(ByRef rdata As FileFormat.DEFKEYxStructure) As Integer

        ' ErrorCode follows the same 0 / 10000 / SQLite-code convention as WriteTblDefKey.
        Dim ErrorCode As Integer = 0
        Dim SqlCommand As String
        Dim i, count As Integer
        ' These are reset for each row, so a NULL column gives String.Empty.
        Dim BuzaiName As String = String.Empty
        Dim BuzaiKey As String = String.Empty
        Dim Comment As String = String.Empty

        ' rdata is replaced before anything is read, so every property with no matching row keeps
        ' its default. Whatever the caller passed in through ByRef is discarded, even on the
        ' empty-table or error path.
        rdata = New FileFormat.DEFKEYxStructure

        ' Uses the same database-name fallback as WriteTblDefKey, so reads and writes go to the
        ' same file.
        If (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = TableFile
        End If

        'DB File Open
        If (AutoAccess = True) Then Open()

        ' The rows are counted first so that an empty table can return early without running the
        ' SELECT.
        count = GetRecordNumber("TblDefKey", "")

        ' No rows counts as success: the caller gets the fresh default structure and 0.
        If (count < 1) Then
            If (AutoAccess = True) Then Close()
            Return 0
        End If
        ' SELECT * is used, so columns are matched by name below rather than by position.
        SqlCommand = "Select * FROM TblDefKey"

        Try
            _command.CommandText = SqlCommand
            Dim dataReader As SQLiteDataReader = _command.ExecuteReader()

            'SQLiteDataReaderを使用して読み込み
            count = 1
            ' count is reused as a row counter starting at 1, so it equals 1 + the number of rows
            ' read. Three rows give 4.
            While (True)
                If (dataReader.Read() = False) Then Exit While
                BuzaiName = String.Empty
                BuzaiKey = String.Empty
                Comment = String.Empty

                ' Each column is checked by name. NULL columns are skipped, so they keep the
                ' String.Empty set for the current row, and columns other than the three known
                ' ones are ignored.
                For i = 0 To dataReader.FieldCount - 1
                    If (dataReader.IsDBNull(i) = False) Then
                        Dim value As String
                        value = dataReader.GetName(i)
                        If (value = "BuzaiName") Then
                            ' With Option Strict Off, the Object returned by the reader's indexer
                            ' is converted implicitly to String.
                            BuzaiName = dataReader("BuzaiName")
                        ElseIf (value = "BuzaiKey") Then
                            BuzaiKey = dataReader("BuzaiKey")
                        ElseIf (value = "Comment") Then
                            Comment = dataReader("Comment")
                        End If
                    End If
                Next

                ' The row's BuzaiName selects the target property. A name with no Case is silently
                ' ignored. If the same name appeared more than once, the last row read would win.
                Select Case BuzaiName
                    Case "基礎"
                        rdata.Foundation.BuzaiKey = BuzaiKey
                        rdata.Foundation.Comment = Comment
                    Case "基礎柱"
                        rdata.FoundationColumn.BuzaiKey = BuzaiKey
                        rdata.FoundationColumn.Comment = Comment
                    Case "根巻"
                        rdata.ColumnBaseWrap.BuzaiKey = BuzaiKey
                        rdata.ColumnBaseWrap.Comment = Comment
                    Case "柱"
                        rdata.Column2.BuzaiKey = BuzaiKey
                        rdata.Column2.Comment = Comment
                    Case "間柱"
                        rdata.Stud.BuzaiKey = BuzaiKey
                        rdata.Stud.Comment = Comment
                    Case "基礎梁"
                        rdata.FoundationGirder.BuzaiKey = BuzaiKey
                        rdata.FoundationGirder.Comment = Comment
                    Case "片持基礎梁"
                        rdata.CantileverFoundationGirder.BuzaiKey = BuzaiKey
                        rdata.CantileverFoundationGirder.Comment = Comment
                    Case "梁"
                        rdata.Girder2.BuzaiKey = BuzaiKey
                        rdata.Girder2.Comment = Comment
                    Case "片持梁"
                        rdata.CantileverGirder.BuzaiKey = BuzaiKey
                        rdata.CantileverGirder.Comment = Comment
                    Case "基礎小梁"
                        rdata.FoundationBeam.BuzaiKey = BuzaiKey
                        rdata.FoundationBeam.Comment = Comment
                    Case "片持基礎小梁"
                        rdata.CantileverFoundationBeam.BuzaiKey = BuzaiKey
                        rdata.CantileverFoundationBeam.Comment = Comment
                    Case "小梁"
                        rdata.Beam2.BuzaiKey = BuzaiKey
                        rdata.Beam2.Comment = Comment
                    Case "片持小梁"
                        rdata.CantileverBeam.BuzaiKey = BuzaiKey
                        rdata.CantileverBeam.Comment = Comment
                    Case "一般壁"
                        rdata.Wall2.BuzaiKey = BuzaiKey
                        rdata.Wall2.Comment = Comment
                    Case "地下壁"
                        rdata.BasementWall.BuzaiKey = BuzaiKey
                        rdata.BasementWall.Comment = Comment
                    Case "開口"
                        rdata.Opening.BuzaiKey = BuzaiKey
                        rdata.Opening.Comment = Comment
                    Case "ブレース"
                        rdata.BRAC.BuzaiKey = BuzaiKey
                        rdata.BRAC.Comment = Comment
                    Case "一般スラブ"
                        rdata.Slab2.BuzaiKey = BuzaiKey
                        rdata.Slab2.Comment = Comment
                    Case "中空スラブ"
                        rdata.VOID.BuzaiKey = BuzaiKey
                        rdata.VOID.Comment = Comment
                    Case "床組"
                        rdata.FloorFraming.BuzaiKey = BuzaiKey
                        rdata.FloorFraming.Comment = Comment
                    Case "壁組"
                        rdata.KABEG.BuzaiKey = BuzaiKey
                        rdata.KABEG.Comment = Comment
                    Case "垂直ブレース組"
                        rdata.VerticalBraceFraming.BuzaiKey = BuzaiKey
                        rdata.VerticalBraceFraming.Comment = Comment
                        '2022/11/01
                    Case "柱継手"
                        rdata.ColumnSplice.BuzaiKey = BuzaiKey
                        rdata.ColumnSplice.Comment = Comment
                    Case "梁継手"
                        rdata.GirderSplice.BuzaiKey = BuzaiKey
                        rdata.GirderSplice.Comment = Comment
                    Case "小梁仕口"
                        ' "小梁仕口" is written outside the flag block, so it is expected in every
                        ' table that WriteTblDefKey filled completely.
                        rdata.BeamConnection.BuzaiKey = BuzaiKey
                        rdata.BeamConnection.Comment = Comment
                    Case Else
                End Select
                ' Every row is counted here, including rows whose BuzaiName matched no Case.
                count = count + 1
            End While

            ' count is still 1 only when the reader returned no rows even though GetRecordNumber
            ' reported at least one. That case is treated as the generic failure 10000.
            If (count < 2) Then
                ErrorCode = 10000
            End If
            ' The reader is closed before the connection may be closed below, so the shared
            ' command and connection are no longer held by it.
            dataReader.Close()

        Catch SqlEx As System.Data.SQLite.SQLiteException
            ' As in WriteTblDefKey, a SQLite exception returns its own code and leaves
            ' _lastErrorMessage unchanged.
            ErrorCode = SqlEx.ErrorCode
        Catch ex As Exception
            ' Other exceptions record their message and return 10000.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        ' A failed read marks the shared success flag False, just as a failed write does.
        If (ErrorCode <> 0) Then _succeeded = False

        ' Closes the connection only when this object opened it under AutoAccess.
        If (AutoAccess = True) Then Close()

        Return ErrorCode
    End Function


    '==============================================================================
    '   仕口記号一覧テーブル作成
    '
    '   【 引数 】 
    '
    '   【戻り値】
    '       True の場合、成功
    '
    '==============================================================================
    Private Function CreateTblDefKeyTable() As Boolean
        Dim SqlCommand As String
        Dim TOK As Boolean = True

        ' IF NOT EXISTS makes this statement harmless to repeat, which matters because
        ' WriteTblDefKey calls it before every write.
        SqlCommand = "CREATE TABLE " + " If Not EXISTS TblDefKey( "

        ' BuzaiName is the primary key, so a table already holding a name rejects a second insert
        ' of that name. SQLite does not enforce the lengths in TEXT(4), TEXT(8) and TEXT(10), so
        ' longer strings are stored as given.
        SqlCommand += "BuzaiName TEXT(4) Primary Key,"    '部材名称
        SqlCommand += "BuzaiKey TEXT(8) ," '部材認識記号一覧
        SqlCommand += "Comment TEXT(10) )" 'コメント

        Try
            'SQL文実行
            _command.CommandText = SqlCommand
            Dim rows As Integer = _command.ExecuteNonQuery()

            ' The table is emptied through ClearTable only when ExecuteNonQuery reports a negative
            ' row count.
            If (rows < 0) Then
                ClearTable("TblDefKey")
            End If
        Catch SqlEx As System.Exception
            ' Any exception turns into a False result. WriteTblDefKey does not check this value,
            ' so a table that could not be created shows up as an error from the first INSERT.
            TOK = False
        End Try

        ' True unless the CREATE statement or ClearTable threw.
        Return TOK
    End Function

#End Region

End Class
End Namespace
