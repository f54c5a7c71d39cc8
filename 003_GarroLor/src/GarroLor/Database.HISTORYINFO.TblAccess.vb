' Reads and writes a SQLite database for the partial Database class, creating tables on demand,
' inserting FileFormat structures through parameterized statements and reading rows back into
' them. It covers the view arrangement frame and layer references, the HISTORYINFO table, an
' application header record in TblAccess and per-category display settings in TblViewSet.
' Statements run on shared command objects: HistoryCommand for HISTORYINFO and _command for the
' rest. The public TblAccess and ViewSet methods first open the connection when AutoAccess is set,
' then ensure the table exists, do their work and close again, while the private frame and layer
' helpers leave the connection to their caller. Status comes back as an Integer: 0 on success, the
' SQLite error code for a SQLiteException, or 10000 for other exceptions, whose message is kept in
' _lastErrorMessage. Arrays are 1-based, with slot 0 unused.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCLib4
Imports GarroLor

Namespace GarroLor
    Partial Public Class Database

        ''' <summary>
        ''' Inserts one REFVIEWARRANGEFRAME row for each element 1..UBound of ViewRefID and stores
        ''' the array index as ID, so ReadFrameRefs can rebuild a 1-based array. It runs on _command
        ''' without opening or closing anything, so the caller must already have the connection
        ''' open. Example: ViewID 5 with ViewRefID(0..2) holding {unused, 40, 41} writes (5,1,40)
        ''' and (5,2,41).
        ''' </summary>
        Private Function WriteFrameRefs(ViewID As Integer, ViewRefID() As Integer) As Integer
            Dim i As Integer
            Dim nd As Integer
            Dim ErrorStatus As Integer
            Dim SQLcom As String
            nd = 0
            ErrorStatus = 0
            'データのチェック
            If ViewRefID Is Nothing Then
                Return ErrorStatus
            End If
            ' A Nothing array, checked above, or one whose upper bound is 0 holds no 1-based
            ' entries. Both cases return 0 without touching the database.
            If UBound(ViewRefID) < 1 Then
                Return ErrorStatus
            End If

            ' The statement text is built once, and only the parameter values change on each pass
            ' of the loop.
            SQLcom = "INSERT INTO REFVIEWARRANGEFRAME("
            SQLcom += "ViewID,"
            SQLcom += "ID,"
            SQLcom += "ViewRefID)"
            SQLcom += " VALUES (  "
            SQLcom += "@ViewID,"
            SQLcom += "@ID,"
            SQLcom += "@ViewRefID)"
            Try
                For i = 1 To UBound(ViewRefID)
                    ' _command is shared with every other method here and keeps whatever
                    ' parameters were added before. Clearing first stops the same names from
                    ' piling up in the collection.
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@ViewID", DbType.Int32).Value = ViewID
                    _command.Parameters.Add("@ID", DbType.Int32).Value = i
                    _command.Parameters.Add("@ViewRefID", DbType.Int32).Value = ViewRefID(i)
                    _command.CommandText = SQLcom
                    nd = _command.ExecuteNonQuery()
                    ' ExecuteNonQuery returns the number of rows inserted, so a successful insert
                    ' gives 1, which is folded to 0 to mean success.
                    If (nd > 0) Then
                        nd = 0
                    End If
                Next
            Catch ex As SQLiteException
                ' Any exception ends the loop at the failing row. Rows inserted on earlier passes
                ' are not removed here, and the status becomes the SQLite error code.
                nd = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                nd = 10000
            End Try
            ErrorStatus = nd
            Return ErrorStatus
        End Function
        ''' <summary>
        ''' Mirrors WriteFrameRefs for layer name strings into REFVIEWARRANGELAYER, again using the
        ''' array index as ID and skipping slot 0.
        ''' </summary>
        Private Function WriteLayerRefs(ViewID As Integer, ViewLayer() As String) As Integer
            Dim i As Integer
            Dim nd As Integer
            Dim ErrorStatus As Integer
            Dim SQLcom As String
            nd = 0
            ErrorStatus = 0
            'データのチェック
            If ViewLayer Is Nothing Then
                Return ErrorStatus
            End If
            If UBound(ViewLayer) < 1 Then
                Return ErrorStatus
            End If

            SQLcom = "INSERT INTO REFVIEWARRANGELAYER("
            SQLcom += "ViewID,"
            SQLcom += "ID,"
            SQLcom += "ViewLayer)"
            SQLcom += " VALUES (  "
            SQLcom += "@ViewID,"
            SQLcom += "@ID,"
            SQLcom += "@ViewLayer)"
            Try
                For i = 1 To UBound(ViewLayer)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@ViewID", DbType.Int32).Value = ViewID
                    _command.Parameters.Add("@ID", DbType.Int32).Value = i
                    _command.Parameters.Add("@ViewLayer", DbType.String).Value = ViewLayer(i)
                    _command.CommandText = SQLcom
                    nd = _command.ExecuteNonQuery()
                    If (nd > 0) Then
                        nd = 0
                    End If
                Next
            Catch ex As SQLiteException
                nd = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                nd = 10000
            End Try
            ErrorStatus = nd
            Return ErrorStatus
        End Function

        ''' <summary>
        ''' Result is 1-based: ViewRefID(0) is unused and rows go into 1..n. Returns 0 when the view
        ''' has no rows, leaving only slot 0.
        ''' </summary>
        Private Function ReadFrameRefs(ByVal ViewID As Integer, ByRef ViewRefID() As Integer) As Integer
            Dim nd As Integer
            Dim i As Integer
            Dim ErrorStatus As Integer
            Dim SQLcom As String
            Dim reader As SQLiteDataReader = Nothing
            Dim NameStr As String
            ErrorStatus = 0
            ' Shrinking to one slot first replaces the caller's array even when the method returns
            ' early or fails.
            ReDim ViewRefID(0)

            ' GetRecordNumber counts the matching rows so the array can be sized before reading.
            ' ViewID is an Integer, so the condition is a plain number, for example " WHERE
            ' ViewID=7".
            nd = GetRecordNumber("REFVIEWARRANGEFRAME", " WHERE ViewID=" & ViewID)
            If (nd < 1) Then
                Return 0
            Else
                ' With 3 matching rows, the array becomes 0..3 and slots 1..3 start at 0.
                ReDim ViewRefID(nd)
                For i = 1 To nd
                    ViewRefID(i) = 0
                Next
            End If
            'データの読込
            SQLcom = "Select * FROM REFVIEWARRANGEFRAME" & " WHERE ViewID=" & ViewID
            Try
                _command.CommandText = SQLcom
                reader = _command.ExecuteReader()
                'データのセット
                nd = 1 ' 総データ数（SelectArry はIndex=1から始まる）
                ' nd is reused as the next slot to fill, starting at 1, and each row read advances
                ' it. After n rows it equals n+1, so nd < 2 below means no row was stored.
                Do
                    reader.Read()
                    If reader.HasRows = False Then
                        Exit Do
                    End If
                    For i = 0 To reader.FieldCount - 1
                        If Not reader.IsDBNull(i) Then
                            NameStr = reader.GetName(i)
                            Select Case NameStr
                                Case "ViewRefID"
                                    ' Only the ViewRefID column is kept, and ViewID and ID are
                                    ' ignored. The SELECT has no ORDER BY, so slots follow the
                                    ' order SQLite returns the rows, not the stored ID.
                                    ViewRefID(nd) = CInt(reader.Item("ViewRefID"))
                            End Select
                        End If
                    Next
                    nd += 1
                Loop
                reader.Close()
                If (nd < 2) Then
                    ErrorStatus = 10000 '１件も該当データなし
                End If
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            Finally
                ' Closes the reader when an exception skipped the Close above, so _command can run
                ' another query afterwards.
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            End Try
            Return ErrorStatus
        End Function
        ''' <summary>
        ''' Works like ReadFrameRefs but fills layer name strings from REFVIEWARRANGELAYER.
        ''' </summary>
        Private Function ReadLayerRefs(ByVal ViewID As Integer, ByRef ViewLayer() As String) As Integer
            Dim nd As Integer
            Dim i As Integer
            Dim ErrorStatus As Integer
            Dim SQLcom As String
            Dim reader As SQLiteDataReader = Nothing
            Dim NameStr As String
            ErrorStatus = 0
            ReDim ViewLayer(0)

            nd = GetRecordNumber("REFVIEWARRANGELAYER", " WHERE ViewID=" & ViewID)
            If (nd < 1) Then
                Return 0
            Else
                ReDim ViewLayer(nd)
                For i = 1 To nd
                    ' Slots start as empty strings rather than Nothing, so a slot whose ViewLayer
                    ' is NULL, and is therefore skipped by the IsDBNull check, still reads as "".
                    ViewLayer(i) = ""
                Next
            End If
            'データの読込
            SQLcom = "Select * FROM REFVIEWARRANGELAYER" & " WHERE ViewID=" & ViewID
            Try
                _command.CommandText = SQLcom
                reader = _command.ExecuteReader()
                'データのセット
                nd = 1 ' 総データ数（SelectArry はIndex=1から始まる）
                Do
                    reader.Read()
                    If reader.HasRows = False Then
                        Exit Do
                    End If
                    For i = 0 To reader.FieldCount - 1
                        If Not reader.IsDBNull(i) Then
                            NameStr = reader.GetName(i)
                            Select Case NameStr
                                Case "ViewLayer"
                                    ViewLayer(nd) = CStr(reader.Item("ViewLayer"))
                            End Select
                        End If
                    Next
                    nd += 1
                Loop
                reader.Close()
                If (nd < 2) Then
                    ErrorStatus = 10000 '１件も該当データなし
                End If
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            Finally
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            End Try
            Return ErrorStatus
        End Function

        Public Function WriteHISTORYINFO(wdata() As FileFormat.HISTORYINFOxStructure) As Integer
            Return 0
        End Function

        Public Function ReadHISTORYINFO(ByRef rdata() As FileFormat.HISTORYINFOxStructure, Optional ByVal whereinfo As String = "") As Integer
            Return 0
        End Function

        ''' <summary>
        ''' Creates HISTORYINFO if it is absent, running through HistoryCommand rather than
        ''' _command. The result is set through the function name: True unless the statement throws
        ''' or reports a nonzero count.
        ''' </summary>
        Private Function CreateHistoryTable() As Boolean
            ' 文字数は暫定
            Dim SQLcom As String
            Dim err As Integer
            err = 0
            CreateHistoryTable = True
            SQLcom = "CREATE TABLE  If Not EXISTS HISTORYINFO( " ' 履歴
            ' An Integer Primary Key column aliases SQLite's rowid and is filled in automatically.
            ' AUTOINCREMENT stops numbers freed by deletes from being handed out again.
            SQLcom += "ID Integer Primary Key AUTOINCREMENT,"  ' ユニークになる番号
            SQLcom += "GID Integer(8) ," ' 画面のGID
            SQLcom += "STX Integer(3) ," ' CellのX座標　左上
            SQLcom += "STY Integer(3) ," ' CellのY座標　左上
            SQLcom += "STZ Integer(3) ," ' CellのZ座標　左上
            SQLcom += "ENX Integer(3) ," ' CellのX座標　右下
            SQLcom += "ENY Integer(3) ," ' CellのY座標　右下
            SQLcom += "ENZ Integer(3) ," ' CellのZ座標　右下
            ' SQLite treats the lengths in TEXT(n) and Integer(n) as part of the type name and
            ' does not enforce them, so longer values are stored unchanged.
            SQLcom += "TableName TEXT(16) ," ' 修正したTable名
            SQLcom += "ColumnName TEXT(20) ,"
            SQLcom += "Comment TEXT(32) ,"
            SQLcom += "UpdateDate TEXT(20) ,"
            SQLcom += "NickName TEXT(32) ,"
            SQLcom += "PcName TEXT(32) ,"
            SQLcom += "OldItemsContents TEXT(2048) ,"
            SQLcom += "NewItemsContents TEXT(2048) )"
            Try
                HistoryCommand.CommandText = SQLcom
                err = HistoryCommand.ExecuteNonQuery() 'SQLコマンドを実行接続
                If (err <> 0) Then
                    CreateHistoryTable = False
                End If
            Catch ex As Exception
                CreateHistoryTable = False
            End Try
        End Function
        ''' <summary>
        ''' Deletes every HISTORYINFO row through HistoryCommand.
        ''' </summary>
        Public Function ClearHistory() As Boolean
            Dim SQLcom As String
            Dim err As Integer
            err = 0
            ClearHistory = True
            SQLcom = "DELETE FROM  HISTORYINFO"
            Try
                HistoryCommand.CommandText = SQLcom
                err = HistoryCommand.ExecuteNonQuery() 'SQLコマンドを実行接続
                ' ExecuteNonQuery returns the number of deleted rows, so clearing an already empty
                ' table gives 0 and reports False. That is the same result as when the statement
                ' throws.
                If (err <= 0) Then
                    ClearHistory = False
                End If
            Catch ex As Exception
                ClearHistory = False
            End Try
        End Function
        ''' <summary>
        ''' Appends the application header record to TblAccess, creating the table first if needed.
        ''' </summary>
        Public Function WriteTblAccess(TblAccessData As FileFormat.TblAccessxStructure) As Integer
            Dim SQLcom As String
            Dim ErrorStatus As Integer
            ErrorStatus = 0

            ' A database name that is empty or lacks ".sirSys" is replaced with
            ' BasicTool.TableFile before the connection is opened.
            If (DBname = "") OrElse (DBname.Contains(".sirSys") = False) Then
                DBname = BasicTool.TableFile
            End If
            ' Opening comes before CreateTblAccessTable because that call executes on _command
            ' straight away.
            If (AutoAccess) Then Open()
            '存在ないときは作る
            CreateTblAccessTable()

            'データのチェック
            If TblAccessData Is Nothing Then
                ' Even with Nothing data the table has already been created, and the method
                ' returns 0.
                If (AutoAccess) Then Close()
                WriteTblAccess = ErrorStatus
                Exit Function
            End If

            ' This is a plain INSERT with no key, so each call adds another row rather than
            ' replacing the last one. ReadTblAccess folds all the rows into one structure.
            SQLcom = "INSERT INTO TblAccess("
            SQLcom += "AppName,"
            SQLcom += "AppVersion,"
            SQLcom += "UpdateDateTime,"
            SQLcom += "UpDateUserName,"
            SQLcom += "TableVersion,"
            SQLcom += "Title,"
            SQLcom += "Comment)"
            SQLcom += " VALUES (  "
            SQLcom += "@AppName,"
            SQLcom += "@AppVersion,"
            SQLcom += "@UpdateDateTime,"
            SQLcom += "@UpDateUserName,"
            SQLcom += "@TableVersion,"
            SQLcom += "@Title,"
            SQLcom += "@Comment)"
            Try
                _command.Parameters.Clear()
                _command.Parameters.Add("@AppName", DbType.String).Value = TblAccessData.AppName
                _command.Parameters.Add("@AppVersion", DbType.String).Value = TblAccessData.AppVersion
                _command.Parameters.Add("@UpdateDateTime", DbType.String).Value = TblAccessData.UpdateDateTime
                _command.Parameters.Add("@UpDateUserName", DbType.String).Value = TblAccessData.UpDateUserName
                ' TableVersion is bound as Int16 even though the structure's value is read back
                ' with CInt.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = TblAccessData.TableVersion
                _command.Parameters.Add("@Title", DbType.String).Value = TblAccessData.Title
                _command.Parameters.Add("@Comment", DbType.String).Value = TblAccessData.Comment

                _command.CommandText = SQLcom
                ErrorStatus = _command.ExecuteNonQuery()
                If (ErrorStatus > 0) Then
                    ErrorStatus = 0
                End If
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            End Try
            If ErrorStatus <> 0 Then
                ' _succeeded is only ever cleared here, never set back to True, so it records that
                ' some failure occurred.
                _succeeded = False
            End If
            If (AutoAccess) Then Close()
            WriteTblAccess = ErrorStatus
            Exit Function
        End Function
        ''' <summary>
        ''' Returns 0 with an empty new structure when the table has no rows.
        ''' </summary>
        Public Function ReadTblAccess(ByRef TblAccessData As FileFormat.TblAccessxStructure) As Integer
            Dim nd As Integer
            Dim i As Integer
            Dim SQLcom As String
            Dim ErrorStatus As Integer
            Dim reader As SQLiteDataReader = Nothing
            Dim NameStr As String
            ErrorStatus = 0
            ' The structure is replaced at once, so every early return leaves the caller with a
            ' fresh empty value instead of stale data.
            TblAccessData = New FileFormat.TblAccessxStructure

            If (DBname = "") OrElse (DBname.Contains(".sirSys") = False) Then
                DBname = BasicTool.TableFile
            End If
            If (AutoAccess) Then Open()

            ' The empty condition counts every row in the table.
            nd = GetRecordNumber("TblAccess", "")
            If (nd < 1) Then
                If (AutoAccess) Then Close()
                ReadTblAccess = 0
                Exit Function
            End If
            'データの読込
            SQLcom = "Select * FROM TblAccess"
            Try
                _command.CommandText = SQLcom
                reader = _command.ExecuteReader()
                'データのセット
                nd = 1 ' 総データ数（SelectArry はIndex=1から始まる）
                Do
                    reader.Read()
                    If reader.HasRows = False Then
                        Exit Do
                    End If
                    For i = 0 To reader.FieldCount - 1
                        If Not reader.IsDBNull(i) Then
                            NameStr = reader.GetName(i)
                            ' Each row overwrites the fields set from the row before, so the
                            ' result holds the last row's values. A NULL is skipped and leaves the
                            ' earlier value in place. For example, row 1 with Title "A" followed
                            ' by row 2 with a NULL Title gives Title "A".
                            Select Case NameStr
                                Case "AppName"
                                    TblAccessData.AppName = CStr(reader.Item("AppName"))
                                Case "AppVersion"
                                    TblAccessData.AppVersion = CStr(reader.Item("AppVersion"))
                                Case "UpdateDateTime"
                                    TblAccessData.UpdateDateTime = CStr(reader.Item("UpdateDateTime"))
                                Case "UpDateUserName"
                                    TblAccessData.UpDateUserName = CStr(reader.Item("UpDateUserName"))
                                Case "TableVersion"
                                    TblAccessData.TableVersion = CInt(reader.Item("TableVersion"))
                                Case "Title"
                                    TblAccessData.Title = CStr(reader.Item("Title"))
                                Case "Comment"
                                    TblAccessData.Comment = CStr(reader.Item("Comment"))

                            End Select
                        End If
                    Next
                    nd += 1
                Loop
                If (nd < 2) Then
                    ' Reached only when the count found rows but the loop stored none.
                    ErrorStatus = 10000 '１件も該当データなし
                End If
                reader.Close()
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            Finally
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            End Try

            If ErrorStatus <> 0 Then
                _succeeded = False
            End If
            If (AutoAccess) Then Close()
            ReadTblAccess = ErrorStatus
            Exit Function
        End Function
        ''' <summary>
        ''' Creates TblAccess if it is absent, running on _command, so the connection must already
        ''' be open.
        ''' </summary>
        Private Function CreateTblAccessTable() As Boolean
            ' 文字数は暫定
            Dim SQLcom As String
            Dim err As Integer
            err = 0
            CreateTblAccessTable = True
            SQLcom = "CREATE TABLE  If Not EXISTS TblAccess( " ' アプリケーション基本情報
            SQLcom += "AppName TEXT(10) ,"
            SQLcom += "AppVersion TEXT(15) ,"
            SQLcom += "UpdateDateTime TEXT(20) ,"
            SQLcom += "UpDateUserName TEXT(50) ,"
            SQLcom += "TableVersion Integer(3) ,"
            SQLcom += "Title TEXT(50) ,"
            SQLcom += "Comment TEXT(100) )"

            Try
                _command.CommandText = SQLcom
                err = _command.ExecuteNonQuery() 'SQLコマンドを実行接続
                ' A negative count calls ClearTable on TblAccess. Any other count leaves the
                ' result True, and only an exception returns False.
                If (err < 0) Then
                    ClearTable("TblAccess")
                End If
            Catch ex As Exception
                CreateTblAccessTable = False
            End Try
        End Function

        'ViewSetTable-----------------ウィンドウごとの色とか-----------
        Public Function WriteViewSetTable(ByVal Category As Integer, ByVal ViewSetdata() As FileFormat.ViewSetxStructure) As Integer
            ' Writes each ViewSet entry 1..UBound as a TblViewSet row tagged with the given
            ' Category, then calls WriteSystemInfo.
            Dim i As Integer
            Dim ErrorStatus As Integer
            Dim SQLcom As String
            ErrorStatus = 0
            ' Opening comes before CreateViewSetTable because that call executes on _command
            ' straight away.
            If (AutoAccess) Then Open()
            '存在しないときは作る
            CreateViewSetTable(Category)
            'データのチェック
            If ViewSetdata Is Nothing Then
                If (AutoAccess) Then Close()
                WriteViewSetTable = ErrorStatus
                Exit Function
            End If
            If UBound(ViewSetdata) < 1 Then
                ' The early exits close the connection but skip the WriteSystemInfo call at the
                ' end.
                If (AutoAccess) Then Close()
                WriteViewSetTable = ErrorStatus
                Exit Function
            End If

            ' INSERT OR REPLACE uses the (LineID, Category) primary key. Writing LineID 3 in
            ' Category 2 twice leaves only the second row's values, and unmatched pairs are added
            ' as new rows.
            SQLcom = "INSERT Or REPLACE INTO TblViewSet("
            SQLcom += "LineID,"
            SQLcom += "Category,"
            SQLcom += "OnOff,"
            SQLcom += "Color,"
            SQLcom += "LineKind,"
            SQLcom += "LineWidth,"
            SQLcom += "FillType,"
            SQLcom += "FontName,"
            SQLcom += "FontSize)"
            SQLcom += " VALUES (  "
            SQLcom += "@LineID,"
            SQLcom += "@Category,"
            SQLcom += "@OnOff,"
            SQLcom += "@Color,"
            SQLcom += "@LineKind,"
            SQLcom += "@LineWidth,"
            SQLcom += "@FillType,"
            SQLcom += "@FontName,"
            SQLcom += "@FontSize)"
            Try
                For i = 1 To UBound(ViewSetdata)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@LineID", DbType.Int16).Value = ViewSetdata(i).LineID
                    ' Every row takes the Category argument, so one call writes into a single
                    ' category.
                    _command.Parameters.Add("@Category", DbType.Int16).Value = Category
                    _command.Parameters.Add("@OnOff", DbType.Int16).Value = ViewSetdata(i).OnOff
                    _command.Parameters.Add("@Color", DbType.Int32).Value = ViewSetdata(i).Color
                    _command.Parameters.Add("@LineKind", DbType.Int16).Value = ViewSetdata(i).LineKind
                    ' LineWidth and FontSize are bound as Double to match the REAL columns.
                    _command.Parameters.Add("@LineWidth", DbType.Double).Value = ViewSetdata(i).LineWidth
                    _command.Parameters.Add("@FillType", DbType.Int16).Value = ViewSetdata(i).FillType
                    _command.Parameters.Add("@FontName", DbType.String).Value = ViewSetdata(i).FontName
                    _command.Parameters.Add("@FontSize", DbType.Double).Value = ViewSetdata(i).FontSize

                    _command.CommandText = SQLcom
                    ErrorStatus = _command.ExecuteNonQuery()
                    If (ErrorStatus > 0) Then
                        ErrorStatus = 0
                    End If
                Next
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            End Try
            If ErrorStatus <> 0 Then
                _succeeded = False
            End If
            If (AutoAccess) Then Close()
            ' Runs after the connection is closed and whatever the insert status was. The returned
            ' value reflects only the inserts.
            Call WriteSystemInfo(True)
            WriteViewSetTable = ErrorStatus
            Exit Function
        End Function

        ''' <summary>
        ''' Reads all TblViewSet rows for one Category into a 1-based array.
        ''' </summary>
        Public Function ReadViewSetTable(ByVal Category As Integer, ByRef ViewSetdata() As FileFormat.ViewSetxStructure) As Integer
            Dim nd As Integer
            Dim NoOfData As Integer
            Dim i As Integer
            Dim SQLcom As String
            Dim ErrorStatus As Integer
            Dim reader As SQLiteDataReader = Nothing
            Dim NameStr As String
            Dim SelectCon As String
            ErrorStatus = 0
            ReDim ViewSetdata(0)
            If (AutoAccess) Then Open()
            'レコード数のチェック
            SelectCon = " WHERE Category=" & Category
            ' No rows for the category returns 0 with only slot 0 present, which is not treated as
            ' an error.
            NoOfData = GetRecordNumber("TblViewSet", SelectCon)
            If (NoOfData < 1) Then
                If (AutoAccess) Then Close()
                ReadViewSetTable = 0
                Exit Function
            Else
                ReDim ViewSetdata(NoOfData)
                For i = 1 To NoOfData
                    ' Each slot gets a new structure, so a field whose column is NULL keeps that
                    ' structure's default.
                    ViewSetdata(i) = New FileFormat.ViewSetxStructure
                Next
            End If
            'データの読込
            SQLcom = "Select * FROM TblViewSet" & " WHERE Category=" & Category
            Try
                _command.CommandText = SQLcom
                reader = _command.ExecuteReader()
                'データのセット
                nd = 1 ' 総データ数（SelectArry はIndex=1から始まる）
                Do
                    reader.Read()
                    If reader.HasRows = False Then
                        Exit Do
                    End If
                    For i = 0 To reader.FieldCount - 1
                        If Not reader.IsDBNull(i) Then
                            NameStr = reader.GetName(i)
                            ' The Category column has no case here, so the structures do not carry
                            ' it; the caller already knows it from the argument.
                            Select Case NameStr
                                Case "LineID"
                                    ViewSetdata(nd).LineID = CInt(reader.Item("LineID"))
                                Case "OnOff"
                                    ViewSetdata(nd).OnOff = CInt(reader.Item("OnOff"))
                                Case "Color"
                                    ViewSetdata(nd).Color = CInt(reader.Item("Color"))
                                Case "LineKind"
                                    ViewSetdata(nd).LineKind = CInt(reader.Item("LineKind"))
                                Case "LineWidth"
                                    ' The REAL columns pass through Val to become Doubles, while
                                    ' the integer columns use CInt.
                                    ViewSetdata(nd).LineWidth = Val(reader.Item("LineWidth"))
                                Case "FillType"
                                    ViewSetdata(nd).FillType = CInt(reader.Item("FillType"))
                                Case "FontName"
                                    ViewSetdata(nd).FontName = CStr(reader.Item("FontName"))
                                Case "FontSize"
                                    ViewSetdata(nd).FontSize = Val(reader.Item("FontSize"))

                            End Select
                        End If
                    Next
                    nd += 1
                Loop
                If (nd < 2) Then
                    ' Reached only when the count found rows but the loop stored none.
                    ErrorStatus = 10000 '１件も該当データなし
                End If
                reader.Close()
            Catch ex As SQLiteException
                ErrorStatus = ex.ErrorCode
            Catch sysex As Exception
                _lastErrorMessage = sysex.Message
                ErrorStatus = 10000
            Finally
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            End Try

            If ErrorStatus <> 0 Then
                _succeeded = False
            End If
            If (AutoAccess) Then Close()
            ReadViewSetTable = ErrorStatus
            Exit Function
        End Function

        ''' <summary>
        ''' Creates TblViewSet if it is absent, with the composite (LineID, Category) key that
        ''' WriteViewSetTable's INSERT OR REPLACE depends on. The result is True unless the
        ''' statement throws, and the returned count is not examined.
        ''' </summary>
        Private Function CreateViewSetTable(ByVal List As Integer) As Boolean
            ' 文字数は暫定
            Dim SQLcom As String
            Dim err As Integer
            err = 0
            CreateViewSetTable = True
            SQLcom = "CREATE TABLE  If Not EXISTS TblViewSet( " ' 統括
            SQLcom += "LineID Integer(4) ,"
            SQLcom += "Category Integer(1) ,"
            SQLcom += "OnOff Integer(1) ,"
            SQLcom += "Color Integer(8) ,"
            SQLcom += "LineKind Integer(1) ,"
            SQLcom += "LineWidth REAL ,"
            SQLcom += "FillType Integer(1) ,"
            SQLcom += "FontName TEXT(50) ,"
            SQLcom += "FontSize REAL ,"
            ' Without this composite key, INSERT OR REPLACE would find no conflicts and would add
            ' duplicate rows instead of overwriting.
            SQLcom += "Primary Key(LineID,Category))"
            Try
                _command.CommandText = SQLcom
                err = _command.ExecuteNonQuery() 'SQLコマンドを実行接続
            Catch ex As Exception
                CreateViewSetTable = False
            End Try
        End Function
    End Class
End Namespace
