' Writes beam and column section records, held as 1-based CCCSTAxStructure arrays with element 0
' unused, into a table and logs field-level change history for them. SaveCccstaHistory looks up
' the stored row with the same Fugo and Bkai for each incoming record and hands the old/new pair
' to AppendColumnChanges, collecting entries that WriteHISTORYINFO then saves. InsertRecords calls
' CreateTable, builds one parameterized INSERT whose column list depends on the table name and a
' development flag, and runs it once per record. Both open and close the connection themselves
' only when AutoAccess is set, and both use 10000 to mean that nothing was written or found.
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database

#Region "梁・柱スキーマ共通"

    ''' <summary>
    ''' 共通スキーマに情報を書き込む
    ''' </summary>
    ''' <param name="DBName">スキーマ名</param>
    ''' <param name="sdCCCSTA">梁・柱情報</param>
    ''' <returns>エラーコード</returns>
    ''' <remarks></remarks>
    Private Function SaveCccstaHistory(ByVal DBName As String, _
                        ByVal sdCCCSTA() As CCCSTAxStructure) As Integer
        Dim stSQL As String
        ' Sized 1 because the row read back from the table is taken from index 1, following the
        ' same 1-based convention as the input array.
        Dim sdOldCCCSTA(1) As CCCSTAxStructure
        ' History entries accumulate here, and si tracks the next free slot in it. The code treats
        ' si rising above 1 after the AppendColumnChanges calls as the sign that at least one
        ' entry was added.
        Dim sdAddHistory(0) As HISTORYINFOxStructure
        Dim ErrorCode As Integer
        Dim n As Integer
        Dim cnt As Integer
        Dim si As Integer
        Dim updateDate As String

        ' 2005.07.07 Add Start
        If sdCCCSTA Is Nothing Then
            ' A missing array returns 0, which counts as success, unlike the 10000 given further
            ' down when records exist but produce no history.
            Return 0
        End If
        ' Data starts at index 1, so an upper bound of 0 (only the unused slot) or -1 (an empty
        ' array) means there are no records to compare.
        If UBound(sdCCCSTA) < 1 Then
            SaveCccstaHistory = 0
            Exit Function
        End If
        ' 2005.07.07 Add End

        If AutoAccess = True Then
            ' Only opened here in AutoAccess mode; otherwise the caller is expected to manage the
            ' connection.
            Call Open()
        End If

        ' The row count only decides whether stored rows need to be looked up at all. When the
        ' table is empty, every record is compared against Nothing and no SELECT is run.
        cnt = GetRecordNumber(DBName, "")

        If AutoAccess = True Then
            ' Closed right after counting, so the connection is paired with the Open above within
            ' the same AutoAccess check.
            Call Close()
        End If

        Dim n_end As Integer = UBound(sdCCCSTA)
        ' Starts at 1 so slot 0 of sdAddHistory stays unused. If it is still below 2 at the end,
        ' the result is reported as 10000.
        si = 1
        ErrorCode = 0
        ' Only the "CCCSTA" table gets history. Any other name goes to the empty Case Else, leaves
        ' si at 1, and so returns 10000.
        Select Case DBName
            Case "CCCSTA"
                ' Taken once before the loop, so every history entry from this call carries the
                ' same timestamp text, formatted by the current culture.
                updateDate = DateTime.Now.ToString
                For n = 1 To n_end
                    If cnt < 1 Then
                        sdOldCCCSTA(1) = Nothing
                    Else
                        ' Single quotes in Fugo are doubled so the value stays inside the SQL
                        ' literal. For example, C1'A becomes 'C1''A'. Bkai is appended as a bare
                        ' number.
                        stSQL = "SELECT * FROM CCCSTA WHERE Fugo = '" & sdCCCSTA(n).Fugo.Replace("'", "''") & "' AND Bkai=" & sdCCCSTA(n).Bkai
                        ErrorCode = ReadCCCSTA(sdOldCCCSTA, stSQL)
                        ' 10000 from the read means no stored row matched, so the record is
                        ' handled as an addition rather than as an error.
                        If ErrorCode = 10000 Then
                            ' This reset is required because sdOldCCCSTA is reused across
                            ' iterations. Without it, a record with no stored match would be
                            ' compared against the previous record's stored row.
                            sdOldCCCSTA(1) = Nothing
                        End If
                    End If
                    ' Any other read error skips history for this record, but the loop goes on to
                    ' the next one.
                    If ErrorCode = 0 Or ErrorCode = 10000 Then
                        ErrorCode = AppendColumnChanges("CCCSTA", updateDate, sdOldCCCSTA(1), sdCCCSTA(n), sdAddHistory, si, 0, 0, 0, 0, 0, 0, 0)
                    End If
                Next n
                ' si points one past the last entry, so si = 3 means two entries were collected.
                ' Nothing is written when no field changed.
                If si > 1 Then
                    ' The result of the write replaces whatever code the loop left behind.
                    ErrorCode = WriteHISTORYINFO(sdAddHistory)
                End If
            Case Else
        End Select

        If si < 2 Then
            ' This overrides any earlier code. A run that collected no entries, including one
            ' where every read failed, reports 10000.
            ErrorCode = 10000
        End If

        Return ErrorCode
    End Function

    ''' <summary>
    ''' 共通スキーマに情報を書き込む
    ''' </summary>
    ''' <param name="DBName">スキーマ名</param>
    ''' <param name="sdCCCSTA">梁・柱情報</param>
    ''' <returns>エラーコード</returns>
    ''' <remarks></remarks>
    Private Function InsertRecords(ByVal DBName As String, _
                        ByVal sdCCCSTA() As CCCSTAxStructure) As Integer
        ' Holds the INSERT text. It is built once and reused as CommandText for every row.
        Dim stQuery As String
        Dim ErrorCode As Integer

        ErrorCode = 0

        If AutoAccess = True Then
            ' Opened before CreateTable so the table creation and all inserts share one connection
            ' in AutoAccess mode.
            Call Open()
        End If

        ' Runs before the empty-input checks, so CreateTable is reached even when there are no
        ' records to insert.
        Call CreateTable(DBName)

        ' 2005.07.07 Add Start
        If sdCCCSTA Is Nothing Then
            ' Each early return closes the connection when this method opened it, keeping Open and
            ' Close paired.
            If AutoAccess = True Then
                Call Close()
            End If
            ' No records means nothing to do, and ErrorCode is still 0 here, so this counts as
            ' success.
            Return ErrorCode
        End If
        ' 2005.07.07 Add End
        If UBound(sdCCCSTA) < 1 Then
            ' An upper bound below 1 means only the unused slot 0 or an empty array, so there are
            ' no rows to insert.
            If AutoAccess = True Then
                Call Close()
            End If
            Return ErrorCode
        End If

        ' The table name is concatenated into the statement because identifiers cannot be passed
        ' as parameters. All values below go through parameters instead.
        stQuery = "INSERT INTO " & DBName & "("
        stQuery = stQuery & "ID,"
        stQuery = stQuery & "Bkai,"
        stQuery = stQuery & "Tkai,"
        stQuery = stQuery & "Fugo,"
        stQuery = stQuery & "ST,"
        stQuery = stQuery & "KEIJYO,"
        stQuery = stQuery & "DX,"
        stQuery = stQuery & "DY,"
        stQuery = stQuery & "TypeRC,"
        stQuery = stQuery & "TKIN_FKEI,"
        stQuery = stQuery & "TKIN_HKEI,"
        stQuery = stQuery & "TKIN_x1futo,"
        stQuery = stQuery & "TKIN_x1hoso,"
        stQuery = stQuery & "TKIN_x2futo,"
        stQuery = stQuery & "TKIN_x2hoso,"
        stQuery = stQuery & "TKIN_y1futo,"
        stQuery = stQuery & "TKIN_y1hoso,"
        stQuery = stQuery & "TKIN_y2futo,"
        stQuery = stQuery & "TKIN_y2hoso,"
        stQuery = stQuery & "BKIN_FKEI,"
        stQuery = stQuery & "BKIN_HKEI,"
        stQuery = stQuery & "BKIN_x1futo,"
        stQuery = stQuery & "BKIN_x1hoso,"
        stQuery = stQuery & "BKIN_x2futo,"
        stQuery = stQuery & "BKIN_x2hoso,"
        stQuery = stQuery & "BKIN_y1futo,"
        stQuery = stQuery & "BKIN_y1hoso,"
        stQuery = stQuery & "BKIN_y2futo,"
        stQuery = stQuery & "BKIN_y2hoso,"
        stQuery = stQuery & "THOOP_KEI,"
        stQuery = stQuery & "THOOP_XNUM,"
        stQuery = stQuery & "THOOP_YNUM,"
        stQuery = stQuery & "THOOP_TYPS,"
        stQuery = stQuery & "THOOP_PIT,"
        stQuery = stQuery & "BHOOP_KEI,"
        stQuery = stQuery & "BHOOP_XNUM,"
        stQuery = stQuery & "BHOOP_YNUM,"
        stQuery = stQuery & "BHOOP_TYPS,"
        stQuery = stQuery & "BHOOP_PIT,"
        stQuery = stQuery & "TSIN_FKEI,"
        stQuery = stQuery & "TSIN_HKEI,"
        stQuery = stQuery & "TSIN_xfuto,"
        stQuery = stQuery & "TSIN_xhoso,"
        stQuery = stQuery & "TSIN_yfuto,"
        stQuery = stQuery & "TSIN_yhoso,"
        stQuery = stQuery & "TSIN_Dsx,"
        stQuery = stQuery & "TSIN_Dsy,"
        stQuery = stQuery & "BSIN_FKEI,"
        stQuery = stQuery & "BSIN_HKEI,"
        stQuery = stQuery & "BSIN_xfuto,"
        stQuery = stQuery & "BSIN_xhoso,"
        stQuery = stQuery & "BSIN_yfuto,"
        stQuery = stQuery & "BSIN_yhoso,"
        stQuery = stQuery & "BSIN_Dsx,"
        stQuery = stQuery & "BSIN_Dsy,"
        stQuery = stQuery & "THABA_KEI,"
        stQuery = stQuery & "THABA_PIT,"
        stQuery = stQuery & "BHABA_KEI,"
        stQuery = stQuery & "BHABA_PIT,"
        stQuery = stQuery & "TypeS,"
        stQuery = stQuery & "Tpat,"
        stQuery = stQuery & "TCFT,"
        stQuery = stQuery & "TXShape_KEI,"
        stQuery = stQuery & "TXShape_HH,"
        stQuery = stQuery & "TXShape_BB,"
        stQuery = stQuery & "TXShape_TW,"
        stQuery = stQuery & "TXShape_TF,"
        stQuery = stQuery & "TXShape_RR,"
        stQuery = stQuery & "TXShape_MM,"
        stQuery = stQuery & "TYShape_KEI,"
        stQuery = stQuery & "TYShape_HH,"
        stQuery = stQuery & "TYShape_BB,"
        stQuery = stQuery & "TYShape_TW,"
        stQuery = stQuery & "TYShape_TF,"
        stQuery = stQuery & "TYShape_RR,"
        stQuery = stQuery & "TYShape_MM,"
        stQuery = stQuery & "Bpat,"
        stQuery = stQuery & "BCFT,"
        stQuery = stQuery & "BXShape_KEI,"
        stQuery = stQuery & "BXShape_HH,"
        stQuery = stQuery & "BXShape_BB,"
        stQuery = stQuery & "BXShape_TW,"
        stQuery = stQuery & "BXShape_TF,"
        stQuery = stQuery & "BXShape_RR,"
        stQuery = stQuery & "BXShape_MM,"
        stQuery = stQuery & "BYShape_KEI,"
        stQuery = stQuery & "BYShape_HH,"
        stQuery = stQuery & "BYShape_BB,"
        stQuery = stQuery & "BYShape_TW,"
        stQuery = stQuery & "BYShape_TF,"
        stQuery = stQuery & "BYShape_RR,"
        stQuery = stQuery & "BYShape_MM,"
        stQuery = stQuery & "TOSI,"
        stQuery = stQuery & "TKbr_WX,"
        stQuery = stQuery & "TKbr_FX,"
        stQuery = stQuery & "TKbr_WY,"
        stQuery = stQuery & "TKbr_FY,"
        stQuery = stQuery & "BKbr_WX,"
        stQuery = stQuery & "BKbr_FX,"
        stQuery = stQuery & "BKbr_WY,"
        stQuery = stQuery & "BKbr_FY,"
        ' The column list is shared up to BKbr_FY. "CCCSTA" adds ActiveFlag plus the SiguHoop
        ' columns, while any other table ends at ActiveFlag.
        If DBName = "CCCSTA" Then
            stQuery = stQuery & "ActiveFlag,"
            stQuery = stQuery & "TSiguHoop_KEI,"
            stQuery = stQuery & "TSiguHoop_XNUM,"
            stQuery = stQuery & "TSiguHoop_YNUM,"
            stQuery = stQuery & "TSiguHoop_PIT,"
            stQuery = stQuery & "TSiguHoop_Mate,"
            stQuery = stQuery & "BSiguHoop_KEI,"
            stQuery = stQuery & "BSiguHoop_XNUM,"
            stQuery = stQuery & "BSiguHoop_YNUM,"
            stQuery = stQuery & "BSiguHoop_PIT,"
            If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                stQuery = stQuery & "BSiguHoop_Mate,"
                stQuery = stQuery & "JCFugo)"
            Else
                stQuery = stQuery & "BSiguHoop_Mate)"
            End If
        Else
            stQuery = stQuery & "ActiveFlag)"
        End If

        ' Placeholders follow the column list in exactly the same order and with the same
        ' branches, so each column receives the parameter of the same name.
        stQuery = stQuery & " VALUES (  "
        stQuery = stQuery & "@ID,"
        stQuery = stQuery & "@Bkai,"
        stQuery = stQuery & "@Tkai,"
        stQuery = stQuery & "@Fugo,"
        stQuery = stQuery & "@ST,"
        stQuery = stQuery & "@KEIJYO,"
        stQuery = stQuery & "@DX,"
        stQuery = stQuery & "@DY,"
        stQuery = stQuery & "@TypeRC,"
        stQuery = stQuery & "@TKIN_FKEI,"
        stQuery = stQuery & "@TKIN_HKEI,"
        stQuery = stQuery & "@TKIN_x1futo,"
        stQuery = stQuery & "@TKIN_x1hoso,"
        stQuery = stQuery & "@TKIN_x2futo,"
        stQuery = stQuery & "@TKIN_x2hoso,"
        stQuery = stQuery & "@TKIN_y1futo,"
        stQuery = stQuery & "@TKIN_y1hoso,"
        stQuery = stQuery & "@TKIN_y2futo,"
        stQuery = stQuery & "@TKIN_y2hoso,"
        stQuery = stQuery & "@BKIN_FKEI,"
        stQuery = stQuery & "@BKIN_HKEI,"
        stQuery = stQuery & "@BKIN_x1futo,"
        stQuery = stQuery & "@BKIN_x1hoso,"
        stQuery = stQuery & "@BKIN_x2futo,"
        stQuery = stQuery & "@BKIN_x2hoso,"
        stQuery = stQuery & "@BKIN_y1futo,"
        stQuery = stQuery & "@BKIN_y1hoso,"
        stQuery = stQuery & "@BKIN_y2futo,"
        stQuery = stQuery & "@BKIN_y2hoso,"
        stQuery = stQuery & "@THOOP_KEI,"
        stQuery = stQuery & "@THOOP_XNUM,"
        stQuery = stQuery & "@THOOP_YNUM,"
        stQuery = stQuery & "@THOOP_TYPS,"
        stQuery = stQuery & "@THOOP_PIT,"
        stQuery = stQuery & "@BHOOP_KEI,"
        stQuery = stQuery & "@BHOOP_XNUM,"
        stQuery = stQuery & "@BHOOP_YNUM,"
        stQuery = stQuery & "@BHOOP_TYPS,"
        stQuery = stQuery & "@BHOOP_PIT,"
        stQuery = stQuery & "@TSIN_FKEI,"
        stQuery = stQuery & "@TSIN_HKEI,"
        stQuery = stQuery & "@TSIN_xfuto,"
        stQuery = stQuery & "@TSIN_xhoso,"
        stQuery = stQuery & "@TSIN_yfuto,"
        stQuery = stQuery & "@TSIN_yhoso,"
        stQuery = stQuery & "@TSIN_Dsx,"
        stQuery = stQuery & "@TSIN_Dsy,"
        stQuery = stQuery & "@BSIN_FKEI,"
        stQuery = stQuery & "@BSIN_HKEI,"
        stQuery = stQuery & "@BSIN_xfuto,"
        stQuery = stQuery & "@BSIN_xhoso,"
        stQuery = stQuery & "@BSIN_yfuto,"
        stQuery = stQuery & "@BSIN_yhoso,"
        stQuery = stQuery & "@BSIN_Dsx,"
        stQuery = stQuery & "@BSIN_Dsy,"
        stQuery = stQuery & "@THABA_KEI,"
        stQuery = stQuery & "@THABA_PIT,"
        stQuery = stQuery & "@BHABA_KEI,"
        stQuery = stQuery & "@BHABA_PIT,"
        stQuery = stQuery & "@TypeS,"
        stQuery = stQuery & "@Tpat,"
        stQuery = stQuery & "@TCFT,"
        stQuery = stQuery & "@TXShape_KEI,"
        stQuery = stQuery & "@TXShape_HH,"
        stQuery = stQuery & "@TXShape_BB,"
        stQuery = stQuery & "@TXShape_TW,"
        stQuery = stQuery & "@TXShape_TF,"
        stQuery = stQuery & "@TXShape_RR,"
        stQuery = stQuery & "@TXShape_MM,"
        stQuery = stQuery & "@TYShape_KEI,"
        stQuery = stQuery & "@TYShape_HH,"
        stQuery = stQuery & "@TYShape_BB,"
        stQuery = stQuery & "@TYShape_TW,"
        stQuery = stQuery & "@TYShape_TF,"
        stQuery = stQuery & "@TYShape_RR,"
        stQuery = stQuery & "@TYShape_MM,"
        stQuery = stQuery & "@Bpat,"
        stQuery = stQuery & "@BCFT,"
        stQuery = stQuery & "@BXShape_KEI,"
        stQuery = stQuery & "@BXShape_HH,"
        stQuery = stQuery & "@BXShape_BB,"
        stQuery = stQuery & "@BXShape_TW,"
        stQuery = stQuery & "@BXShape_TF,"
        stQuery = stQuery & "@BXShape_RR,"
        stQuery = stQuery & "@BXShape_MM,"
        stQuery = stQuery & "@BYShape_KEI,"
        stQuery = stQuery & "@BYShape_HH,"
        stQuery = stQuery & "@BYShape_BB,"
        stQuery = stQuery & "@BYShape_TW,"
        stQuery = stQuery & "@BYShape_TF,"
        stQuery = stQuery & "@BYShape_RR,"
        stQuery = stQuery & "@BYShape_MM,"
        stQuery = stQuery & "@TOSI,"
        stQuery = stQuery & "@TKbr_WX,"
        stQuery = stQuery & "@TKbr_FX,"
        stQuery = stQuery & "@TKbr_WY,"
        stQuery = stQuery & "@TKbr_FY,"
        stQuery = stQuery & "@BKbr_WX,"
        stQuery = stQuery & "@BKbr_FX,"
        stQuery = stQuery & "@BKbr_WY,"
        stQuery = stQuery & "@BKbr_FY,"
        If DBName = "CCCSTA" Then
            stQuery = stQuery & "@ActiveFlag,"
            stQuery = stQuery & "@TSiguHoop_KEI,"
            stQuery = stQuery & "@TSiguHoop_XNUM,"
            stQuery = stQuery & "@TSiguHoop_YNUM,"
            stQuery = stQuery & "@TSiguHoop_PIT,"
            stQuery = stQuery & "@TSiguHoop_Mate,"
            stQuery = stQuery & "@BSiguHoop_KEI,"
            stQuery = stQuery & "@BSiguHoop_XNUM,"
            stQuery = stQuery & "@BSiguHoop_YNUM,"
            stQuery = stQuery & "@BSiguHoop_PIT,"
            If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                stQuery = stQuery & "@BSiguHoop_Mate,"
                stQuery = stQuery & "@JCFugo)"
            Else
                stQuery = stQuery & "@BSiguHoop_Mate)"
            End If
        Else
            stQuery = stQuery & "@ActiveFlag)"
        End If

        ' A failure on any row ends the loop. Rows already executed are not undone by this method.
        Try
            ' Runs from 1 to skip the unused slot 0.
            For i As Integer = 1 To UBound(sdCCCSTA)
                ' _command is reused for every row, so the previous row's parameters are cleared
                ' first. Otherwise the parameter names would be added twice.
                _command.Parameters.Clear()
                ' ID is the array position, not a field of the record, so rows get IDs 1, 2, 3 …
                ' in array order. As an Int16, ID can hold at most 32767.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Bkai", DbType.Int16).Value = sdCCCSTA(i).Bkai
                _command.Parameters.Add("@Tkai", DbType.Int16).Value = sdCCCSTA(i).Tkai
                _command.Parameters.Add("@Fugo", DbType.String).Value = sdCCCSTA(i).Fugo
                _command.Parameters.Add("@ST", DbType.Int16).Value = sdCCCSTA(i).ST
                _command.Parameters.Add("@KEIJYO", DbType.String).Value = sdCCCSTA(i).KEIJYO
                _command.Parameters.Add("@DX", DbType.Double).Value = sdCCCSTA(i).DX
                _command.Parameters.Add("@DY", DbType.Double).Value = sdCCCSTA(i).DY
                _command.Parameters.Add("@TypeRC", DbType.String).Value = sdCCCSTA(i).TypeRC
                _command.Parameters.Add("@TKIN_FKEI", DbType.String).Value = sdCCCSTA(i).TKIN.FKEI
                _command.Parameters.Add("@TKIN_HKEI", DbType.String).Value = sdCCCSTA(i).TKIN.HKEI
                _command.Parameters.Add("@TKIN_x1futo", DbType.Int16).Value = sdCCCSTA(i).TKIN.x1futo
                _command.Parameters.Add("@TKIN_x1hoso", DbType.Int16).Value = sdCCCSTA(i).TKIN.x1hoso
                _command.Parameters.Add("@TKIN_x2futo", DbType.Int16).Value = sdCCCSTA(i).TKIN.x2futo
                _command.Parameters.Add("@TKIN_x2hoso", DbType.Int16).Value = sdCCCSTA(i).TKIN.x2hoso
                _command.Parameters.Add("@TKIN_y1futo", DbType.Int16).Value = sdCCCSTA(i).TKIN.y1futo
                _command.Parameters.Add("@TKIN_y1hoso", DbType.Int16).Value = sdCCCSTA(i).TKIN.y1hoso
                _command.Parameters.Add("@TKIN_y2futo", DbType.Int16).Value = sdCCCSTA(i).TKIN.y2futo
                _command.Parameters.Add("@TKIN_y2hoso", DbType.Int16).Value = sdCCCSTA(i).TKIN.y2hoso
                _command.Parameters.Add("@BKIN_FKEI", DbType.String).Value = sdCCCSTA(i).BKIN.FKEI
                _command.Parameters.Add("@BKIN_HKEI", DbType.String).Value = sdCCCSTA(i).BKIN.HKEI
                _command.Parameters.Add("@BKIN_x1futo", DbType.Int16).Value = sdCCCSTA(i).BKIN.x1futo
                _command.Parameters.Add("@BKIN_x1hoso", DbType.Int16).Value = sdCCCSTA(i).BKIN.x1hoso
                _command.Parameters.Add("@BKIN_x2futo", DbType.Int16).Value = sdCCCSTA(i).BKIN.x2futo
                _command.Parameters.Add("@BKIN_x2hoso", DbType.Int16).Value = sdCCCSTA(i).BKIN.x2hoso
                _command.Parameters.Add("@BKIN_y1futo", DbType.Int16).Value = sdCCCSTA(i).BKIN.y1futo
                _command.Parameters.Add("@BKIN_y1hoso", DbType.Int16).Value = sdCCCSTA(i).BKIN.y1hoso
                _command.Parameters.Add("@BKIN_y2futo", DbType.Int16).Value = sdCCCSTA(i).BKIN.y2futo
                _command.Parameters.Add("@BKIN_y2hoso", DbType.Int16).Value = sdCCCSTA(i).BKIN.y2hoso
                _command.Parameters.Add("@THOOP_KEI", DbType.String).Value = sdCCCSTA(i).THOOP.KEI
                _command.Parameters.Add("@THOOP_XNUM", DbType.Int16).Value = sdCCCSTA(i).THOOP.XNUM
                _command.Parameters.Add("@THOOP_YNUM", DbType.Int16).Value = sdCCCSTA(i).THOOP.YNUM
                _command.Parameters.Add("@THOOP_TYPS", DbType.String).Value = sdCCCSTA(i).THOOP.TYPS
                _command.Parameters.Add("@THOOP_PIT", DbType.Double).Value = sdCCCSTA(i).THOOP.PIT
                _command.Parameters.Add("@BHOOP_KEI", DbType.String).Value = sdCCCSTA(i).BHOOP.KEI
                _command.Parameters.Add("@BHOOP_XNUM", DbType.Int16).Value = sdCCCSTA(i).BHOOP.XNUM
                _command.Parameters.Add("@BHOOP_YNUM", DbType.Int16).Value = sdCCCSTA(i).BHOOP.YNUM
                _command.Parameters.Add("@BHOOP_TYPS", DbType.String).Value = sdCCCSTA(i).BHOOP.TYPS
                _command.Parameters.Add("@BHOOP_PIT", DbType.Double).Value = sdCCCSTA(i).BHOOP.PIT
                _command.Parameters.Add("@TSIN_FKEI", DbType.String).Value = sdCCCSTA(i).TSIN.FKEI
                _command.Parameters.Add("@TSIN_HKEI", DbType.String).Value = sdCCCSTA(i).TSIN.HKEI
                _command.Parameters.Add("@TSIN_xfuto", DbType.Int16).Value = sdCCCSTA(i).TSIN.xfuto
                _command.Parameters.Add("@TSIN_xhoso", DbType.Int16).Value = sdCCCSTA(i).TSIN.xhoso
                _command.Parameters.Add("@TSIN_yfuto", DbType.Int16).Value = sdCCCSTA(i).TSIN.yfuto
                _command.Parameters.Add("@TSIN_yhoso", DbType.Int16).Value = sdCCCSTA(i).TSIN.yhoso
                _command.Parameters.Add("@TSIN_Dsx", DbType.Double).Value = sdCCCSTA(i).TSIN.Dsx
                _command.Parameters.Add("@TSIN_Dsy", DbType.Double).Value = sdCCCSTA(i).TSIN.Dsy
                _command.Parameters.Add("@BSIN_FKEI", DbType.String).Value = sdCCCSTA(i).BSIN.FKEI
                _command.Parameters.Add("@BSIN_HKEI", DbType.String).Value = sdCCCSTA(i).BSIN.HKEI
                _command.Parameters.Add("@BSIN_xfuto", DbType.Int16).Value = sdCCCSTA(i).BSIN.xfuto
                _command.Parameters.Add("@BSIN_xhoso", DbType.Int16).Value = sdCCCSTA(i).BSIN.xhoso
                _command.Parameters.Add("@BSIN_yfuto", DbType.Int16).Value = sdCCCSTA(i).BSIN.yfuto
                _command.Parameters.Add("@BSIN_yhoso", DbType.Int16).Value = sdCCCSTA(i).BSIN.yhoso
                _command.Parameters.Add("@BSIN_Dsx", DbType.Double).Value = sdCCCSTA(i).BSIN.Dsx
                _command.Parameters.Add("@BSIN_Dsy", DbType.Double).Value = sdCCCSTA(i).BSIN.Dsy
                _command.Parameters.Add("@THABA_KEI", DbType.String).Value = sdCCCSTA(i).THABA.KEI
                _command.Parameters.Add("@THABA_PIT", DbType.Double).Value = sdCCCSTA(i).THABA.PIT
                _command.Parameters.Add("@BHABA_KEI", DbType.String).Value = sdCCCSTA(i).BHABA.KEI
                _command.Parameters.Add("@BHABA_PIT", DbType.Double).Value = sdCCCSTA(i).BHABA.PIT
                _command.Parameters.Add("@TypeS", DbType.String).Value = sdCCCSTA(i).TypeS
                _command.Parameters.Add("@Tpat", DbType.String).Value = sdCCCSTA(i).TPat
                _command.Parameters.Add("@TCFT", DbType.String).Value = sdCCCSTA(i).TCFT
                _command.Parameters.Add("@TXShape_KEI", DbType.String).Value = sdCCCSTA(i).TXShape.KEI
                _command.Parameters.Add("@TXShape_HH", DbType.Double).Value = sdCCCSTA(i).TXShape.HH
                _command.Parameters.Add("@TXShape_BB", DbType.Double).Value = sdCCCSTA(i).TXShape.BB
                _command.Parameters.Add("@TXShape_TW", DbType.Double).Value = sdCCCSTA(i).TXShape.TW
                _command.Parameters.Add("@TXShape_TF", DbType.Double).Value = sdCCCSTA(i).TXShape.TF
                _command.Parameters.Add("@TXShape_RR", DbType.Double).Value = sdCCCSTA(i).TXShape.RR
                _command.Parameters.Add("@TXShape_MM", DbType.Int16).Value = sdCCCSTA(i).TXShape.MM
                _command.Parameters.Add("@TYShape_KEI", DbType.String).Value = sdCCCSTA(i).TYShape.KEI
                _command.Parameters.Add("@TYShape_HH", DbType.Double).Value = sdCCCSTA(i).TYShape.HH
                _command.Parameters.Add("@TYShape_BB", DbType.Double).Value = sdCCCSTA(i).TYShape.BB
                _command.Parameters.Add("@TYShape_TW", DbType.Double).Value = sdCCCSTA(i).TYShape.TW
                _command.Parameters.Add("@TYShape_TF", DbType.Double).Value = sdCCCSTA(i).TYShape.TF
                _command.Parameters.Add("@TYShape_RR", DbType.Double).Value = sdCCCSTA(i).TYShape.RR
                _command.Parameters.Add("@TYShape_MM", DbType.Int16).Value = sdCCCSTA(i).TYShape.MM
                _command.Parameters.Add("@Bpat", DbType.String).Value = sdCCCSTA(i).BPat
                _command.Parameters.Add("@BCFT", DbType.String).Value = sdCCCSTA(i).BCFT
                _command.Parameters.Add("@BXShape_KEI", DbType.String).Value = sdCCCSTA(i).BXShape.KEI
                _command.Parameters.Add("@BXShape_HH", DbType.Double).Value = sdCCCSTA(i).BXShape.HH
                _command.Parameters.Add("@BXShape_BB", DbType.Double).Value = sdCCCSTA(i).BXShape.BB
                _command.Parameters.Add("@BXShape_TW", DbType.Double).Value = sdCCCSTA(i).BXShape.TW
                _command.Parameters.Add("@BXShape_TF", DbType.Double).Value = sdCCCSTA(i).BXShape.TF
                _command.Parameters.Add("@BXShape_RR", DbType.Double).Value = sdCCCSTA(i).BXShape.RR
                _command.Parameters.Add("@BXShape_MM", DbType.Int16).Value = sdCCCSTA(i).BXShape.MM
                _command.Parameters.Add("@BYShape_KEI", DbType.String).Value = sdCCCSTA(i).BYShape.KEI
                _command.Parameters.Add("@BYShape_HH", DbType.Double).Value = sdCCCSTA(i).BYShape.HH
                _command.Parameters.Add("@BYShape_BB", DbType.Double).Value = sdCCCSTA(i).BYShape.BB
                _command.Parameters.Add("@BYShape_TW", DbType.Double).Value = sdCCCSTA(i).BYShape.TW
                _command.Parameters.Add("@BYShape_TF", DbType.Double).Value = sdCCCSTA(i).BYShape.TF
                _command.Parameters.Add("@BYShape_RR", DbType.Double).Value = sdCCCSTA(i).BYShape.RR
                _command.Parameters.Add("@BYShape_MM", DbType.Int16).Value = sdCCCSTA(i).BYShape.MM
                _command.Parameters.Add("@TOSI", DbType.String).Value = sdCCCSTA(i).TOSI
                _command.Parameters.Add("@TKbr_WX", DbType.Double).Value = sdCCCSTA(i).TKbr.WX
                _command.Parameters.Add("@TKbr_FX", DbType.Double).Value = sdCCCSTA(i).TKbr.FX
                _command.Parameters.Add("@TKbr_WY", DbType.Double).Value = sdCCCSTA(i).TKbr.WY
                _command.Parameters.Add("@TKbr_FY", DbType.Double).Value = sdCCCSTA(i).TKbr.FY
                _command.Parameters.Add("@BKbr_WX", DbType.Double).Value = sdCCCSTA(i).BKbr.WX
                _command.Parameters.Add("@BKbr_FX", DbType.Double).Value = sdCCCSTA(i).BKbr.FX
                _command.Parameters.Add("@BKbr_WY", DbType.Double).Value = sdCCCSTA(i).BKbr.WY
                _command.Parameters.Add("@BKbr_FY", DbType.Double).Value = sdCCCSTA(i).BKbr.FY
                ' ActiveFlag is added for every table, because both column branches end with or
                ' include it.
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = sdCCCSTA(i).ActiveFlag
                ' SiguHoop parameters are added only for "CCCSTA", matching the extra columns
                ' listed for that table.
                If DBName = "CCCSTA" Then
                    _command.Parameters.Add("@TSiguHoop_KEI", DbType.String).Value = sdCCCSTA(i).TSiguHoop.KEI
                    _command.Parameters.Add("@TSiguHoop_XNUM", DbType.Int16).Value = sdCCCSTA(i).TSiguHoop.XNUM
                    _command.Parameters.Add("@TSiguHoop_YNUM", DbType.Int16).Value = sdCCCSTA(i).TSiguHoop.YNUM
                    _command.Parameters.Add("@TSiguHoop_PIT", DbType.Double).Value = sdCCCSTA(i).TSiguHoop.PIT
                    _command.Parameters.Add("@TSiguHoop_Mate", DbType.String).Value = sdCCCSTA(i).TSiguHoop.Mate
                    _command.Parameters.Add("@BSiguHoop_KEI", DbType.String).Value = sdCCCSTA(i).BSiguHoop.KEI
                    _command.Parameters.Add("@BSiguHoop_XNUM", DbType.Int16).Value = sdCCCSTA(i).BSiguHoop.XNUM
                    _command.Parameters.Add("@BSiguHoop_YNUM", DbType.Int16).Value = sdCCCSTA(i).BSiguHoop.YNUM
                    _command.Parameters.Add("@BSiguHoop_PIT", DbType.Double).Value = sdCCCSTA(i).BSiguHoop.PIT
                    _command.Parameters.Add("@BSiguHoop_Mate", DbType.String).Value = sdCCCSTA(i).BSiguHoop.Mate
                    If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                        _command.Parameters.Add("@JCFugo", DbType.String).Value = sdCCCSTA(i).JCFugo
                    End If
                End If

                ' The same statement text is set on every iteration, and only the parameter values
                ' change.
                _command.CommandText = stQuery
                ' ExecuteNonQuery returns the number of affected rows, which is 1 for a normal
                ' insert.
                ErrorCode = _command.ExecuteNonQuery()
                ' Any positive count is turned into 0 (success) and a count of 0 into 10000. Each
                ' row overwrites this, so without an exception only the last row's outcome is
                ' returned.
                If ErrorCode > 0 Then
                    ErrorCode = 0
                ElseIf ErrorCode = 0 Then
                    ErrorCode = 10000
                End If
            Next i
        Catch ex As SQLite.SQLiteException
            '2018/02/14 適用コマンドの引数が多い 対策
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            ' The SQLiteException branch above returns the provider's own error code. Any other
            ' exception keeps its message for the caller and maps to 10000. Either way, the
            ' remaining rows are not attempted.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        If ErrorCode <> 0 Then
            ' Only ever set to False here and never reset to True, so one failing call leaves the
            ' flag False.
            _succeeded = False
        End If

        If AutoAccess = True Then
            Call Close()
        End If

        ' 0 means every executed row was inserted. 10000 means no row was affected, or a
        ' non-SQLite exception occurred. Any other value is an SQLite error code.
        Return ErrorCode

    End Function


#End Region


End Class
End Namespace
