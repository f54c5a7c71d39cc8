' Inserts one row into each of five related list tables and reads and writes the estimate paper
' settings in a SQLite database, all through the class's shared _command object. Each method
' chooses between a Tbl-prefixed table and an unprefixed one from a Boolean flag, builds a
' parameterised INSERT or SELECT, and folds the outcome into an Integer status: 0 for success, the
' SQLite error code for a SQLiteException, or 10000 with _lastErrorMessage set for any other
' exception. The five Insert methods never open or close the connection, while ReadEstPaper and
' WriteEstPaper do so themselves when AutoAccess is True and clear _succeeded on failure.
' WriteEstPaper creates its table on demand through CreateTbl_EstPaper before inserting.
' ReadEstPaper falls back to DefaultDataSet.CreateDefaultPaper when the table is empty or an error
' occurs.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib
Imports FileFormat
Imports System.Data
Imports System.Math

Namespace GarroLor
Partial Public Class Database
    '2018/02/07 タブレットでの動作用 DBファイル名
    '2016/06/24 DBの自動OPEN/CLOSE
    '   false:DBの自動OPEN/CLOSEを行わない(ユーザー任意での操作時)
    '   true:DBの自動OPEN/CLOSEを行う(業務処理実施時)

#Region "寸法線入力表テーブル 書込み"
    '   引数    TblID       入力表ID
    '           EstMojiListSSS  書込み内容    
    '   戻り値  0:書込み成了
    'オーバーロード無し
    '共通変数にて渡されるもの
    Private Function InsertEstMojiListSSS(ByVal TblID As Integer, ByVal SMjList As EstMojiListSSSxStructure, ByVal SystemFlag As Boolean) As Integer

        ' ErrorInf starts at 0, so the early return for a Nothing SMjList reports success without
        ' writing anything.
        Dim ErrorInf As Integer = 0
        Dim StrSQL As String
        Dim TblName As String
        ' SystemFlag True targets TblEstMojiListSSS and False targets EstMojiListSSS; the same
        ' column list is used for both.
        If SystemFlag = True Then
            TblName = "TblEstMojiListSSS"
        Else
            TblName = "EstMojiListSSS"
        End If
        ' A Nothing argument is not an error: the method returns 0 and inserts nothing, so the
        ' caller cannot tell this apart from a successful write.
        If SMjList Is Nothing Then Return ErrorInf

        ' Columns and VALUES placeholders are matched by position, and placeholders are bound by
        ' name below, so adding a field means editing the column list, the placeholder list and
        ' the Parameters.Add block together; here there are 15 columns: TblID, Title, AxAyOnOff,
        ' ten widths and two heights.
        StrSQL = "INSERT INTO " & TblName & "("
        StrSQL &= "TblID,"
        StrSQL &= "Title,"
        StrSQL &= "AxAyOnOff,"
        StrSQL &= "WakuWidth1,"
        StrSQL &= "WakuWidth2,"
        StrSQL &= "WakuWidth3,"
        StrSQL &= "WakuWidth4,"
        StrSQL &= "WakuWidth5,"
        StrSQL &= "WakuWidth6,"
        StrSQL &= "WakuWidth7,"
        StrSQL &= "WakuWidth8,"
        StrSQL &= "WakuWidth9,"
        StrSQL &= "WakuWidth10,"
        StrSQL &= "WakuHeight1,"
        StrSQL &= "WakuHeight2)"
        StrSQL &= " VALUES (  "
        StrSQL &= "@TblID,"
        '2017/04/07
        StrSQL &= "@Title,"
        StrSQL &= "@AxAyOnOff,"
        StrSQL &= "@WakuWidth1,"
        StrSQL &= "@WakuWidth2,"
        StrSQL &= "@WakuWidth3,"
        StrSQL &= "@WakuWidth4,"
        StrSQL &= "@WakuWidth5,"
        StrSQL &= "@WakuWidth6,"
        StrSQL &= "@WakuWidth7,"
        StrSQL &= "@WakuWidth8,"
        StrSQL &= "@WakuWidth9,"
        StrSQL &= "@WakuWidth10,"
        StrSQL &= "@WakuHeight1,"
        StrSQL &= "@WakuHeight2)"


        ' No Open or Close happens here and _succeeded is not touched, so the caller must already
        ' have the connection open and must check the returned code itself.
        Try
            ' _command is shared with the other methods of the class; clearing first keeps
            ' parameters left by an earlier statement out of this INSERT.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = SMjList.Title
            _command.Parameters.Add("@AxAyOnOff", DbType.Int16).Value = SMjList.AxAyOnOff
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = SMjList.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = SMjList.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = SMjList.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = SMjList.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = SMjList.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = SMjList.WakuWidth6
            _command.Parameters.Add("@WakuWidth7", DbType.Double).Value = SMjList.WakuWidth7
            _command.Parameters.Add("@WakuWidth8", DbType.Double).Value = SMjList.WakuWidth8
            _command.Parameters.Add("@WakuWidth9", DbType.Double).Value = SMjList.WakuWidth9
            _command.Parameters.Add("@WakuWidth10", DbType.Double).Value = SMjList.WakuWidth10
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = SMjList.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = SMjList.WakuHeight2
            _command.CommandText = StrSQL
            ' For a single-row INSERT, ExecuteNonQuery returns the affected row count, normally 1,
            ' which the next line maps to 0; a value of 0 or below is returned unchanged.
            ErrorInf = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ErrorInf > 0 Then ErrorInf = 0
        Catch ex As SQLiteException
            ' A SQLite failure, such as a missing table, returns its nonzero SQLite error code and
            ' leaves _lastErrorMessage untouched.
            ErrorInf = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception is reported as 10000, with its message kept in _lastErrorMessage
            ' for the caller.
            ErrorInf = 10000
        End Try
        Return ErrorInf
    End Function
#End Region

#Region "寸法線入力表テーブル 書込み"
    '   引数    TblID       入力表ID
    '           EstMojiListKUI  書込み内容    
    '   戻り値  0:書込み成了
    'オーバーロード無し
    '共通変数にて渡されるもの
    Private Function InsertEstMojiListKUI(ByVal TblID As Integer, ByVal SMjList As EstMojiListKUIxStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ErrorInf As Integer = 0
        Dim StrSQL As String
        Dim TblName As String
        ' Same table choice as InsertEstMojiListSSS: TblEstMojiListKUI when SystemFlag is True,
        ' EstMojiListKUI otherwise.
        If SystemFlag = True Then
            TblName = "TblEstMojiListKUI"
        Else
            TblName = "EstMojiListKUI"
        End If
        ' Nothing returns 0 with no row written.
        If SMjList Is Nothing Then Return ErrorInf

        ' 13 columns: TblID, Title, the YobiWaku value, eight widths and two heights; the
        ' placeholder list and the parameter block must keep the same names.
        StrSQL = "INSERT INTO " & TblName & "("
        StrSQL &= "TblID,"
        StrSQL &= "Title,"
        StrSQL &= "YobiWaku,"
        StrSQL &= "WakuWidth1,"
        StrSQL &= "WakuWidth2,"
        StrSQL &= "WakuWidth3,"
        StrSQL &= "WakuWidth4,"
        StrSQL &= "WakuWidth5,"
        StrSQL &= "WakuWidth6,"
        StrSQL &= "WakuWidth7,"
        StrSQL &= "WakuWidth8,"
        StrSQL &= "WakuHeight1,"
        StrSQL &= "WakuHeight2)"
        StrSQL &= " VALUES (  "
        StrSQL &= "@TblID,"
        '2017/04/07
        StrSQL &= "@Title,"
        StrSQL &= "@YobiWaku,"
        StrSQL &= "@WakuWidth1,"
        StrSQL &= "@WakuWidth2,"
        StrSQL &= "@WakuWidth3,"
        StrSQL &= "@WakuWidth4,"
        StrSQL &= "@WakuWidth5,"
        StrSQL &= "@WakuWidth6,"
        StrSQL &= "@WakuWidth7,"
        StrSQL &= "@WakuWidth8,"
        StrSQL &= "@WakuHeight1,"
        StrSQL &= "@WakuHeight2)"


        Try
            ' Clears parameters left on the shared command by a previous statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = SMjList.Title
            _command.Parameters.Add("@YobiWaku", DbType.Int16).Value = SMjList.YobiWaku
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = SMjList.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = SMjList.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = SMjList.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = SMjList.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = SMjList.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = SMjList.WakuWidth6
            _command.Parameters.Add("@WakuWidth7", DbType.Double).Value = SMjList.WakuWidth7
            _command.Parameters.Add("@WakuWidth8", DbType.Double).Value = SMjList.WakuWidth8
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = SMjList.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = SMjList.WakuHeight2
            _command.CommandText = StrSQL
            ' Result handling matches InsertEstMojiListSSS: 1 affected row becomes 0, a
            ' SQLiteException yields its error code, and anything else yields 10000.
            ErrorInf = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ErrorInf > 0 Then ErrorInf = 0
        Catch ex As SQLiteException
            ErrorInf = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorInf = 10000
        End Try
        Return ErrorInf
    End Function
#End Region

#Region "寸法線入力表テーブル 書込み"
    '   引数    TblID       入力表ID
    '           EstMojiListKUS  書込み内容    
    '   戻り値  0:書込み成了
    'オーバーロード無し
    '共通変数にて渡されるもの
    Private Function InsertEstMojiListKUS(ByVal TblID As Integer, ByVal SMjList As EstMojiListKUSxStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ErrorInf As Integer = 0
        Dim StrSQL As String
        Dim TblName As String
        ' TblEstMojiListKUS when SystemFlag is True, EstMojiListKUS otherwise.
        If SystemFlag = True Then
            TblName = "TblEstMojiListKUS"
        Else
            TblName = "EstMojiListKUS"
        End If
        ' Nothing returns 0 with no row written.
        If SMjList Is Nothing Then Return ErrorInf

        ' 11 columns with no flag column: TblID, Title, seven widths and two heights.
        StrSQL = "INSERT INTO " & TblName & "("
        StrSQL &= "TblID,"
        StrSQL &= "Title,"
        StrSQL &= "WakuWidth1,"
        StrSQL &= "WakuWidth2,"
        StrSQL &= "WakuWidth3,"
        StrSQL &= "WakuWidth4,"
        StrSQL &= "WakuWidth5,"
        StrSQL &= "WakuWidth6,"
        StrSQL &= "WakuWidth7,"
        StrSQL &= "WakuHeight1,"
        StrSQL &= "WakuHeight2)"
        StrSQL &= " VALUES (  "
        StrSQL &= "@TblID,"
        '2017/04/07
        StrSQL &= "@Title,"
        StrSQL &= "@WakuWidth1,"
        StrSQL &= "@WakuWidth2,"
        StrSQL &= "@WakuWidth3,"
        StrSQL &= "@WakuWidth4,"
        StrSQL &= "@WakuWidth5,"
        StrSQL &= "@WakuWidth6,"
        StrSQL &= "@WakuWidth7,"
        StrSQL &= "@WakuHeight1,"
        StrSQL &= "@WakuHeight2)"


        Try
            ' Clears parameters left on the shared command by a previous statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = SMjList.Title
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = SMjList.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = SMjList.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = SMjList.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = SMjList.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = SMjList.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = SMjList.WakuWidth6
            _command.Parameters.Add("@WakuWidth7", DbType.Double).Value = SMjList.WakuWidth7
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = SMjList.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = SMjList.WakuHeight2
            _command.CommandText = StrSQL
            ' 1 affected row becomes 0 on the next line; exceptions map to the SQLite error code
            ' or 10000.
            ErrorInf = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ErrorInf > 0 Then ErrorInf = 0
        Catch ex As SQLiteException
            ErrorInf = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorInf = 10000
        End Try
        Return ErrorInf
    End Function
#End Region

#Region "寸法線入力表テーブル 書込み"
    '   引数    TblID       入力表ID
    '           EstMojiListCJJ  書込み内容    
    '   戻り値  0:書込み成了
    'オーバーロード無し
    '共通変数にて渡されるもの
    Private Function InsertEstMojiListCJJ(ByVal TblID As Integer, ByVal SMjList As EstMojiListCJJxStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ErrorInf As Integer = 0
        Dim StrSQL As String
        Dim TblName As String
        ' TblEstMojiListCJJ when SystemFlag is True, EstMojiListCJJ otherwise.
        If SystemFlag = True Then
            TblName = "TblEstMojiListCJJ"
        Else
            TblName = "EstMojiListCJJ"
        End If
        ' Nothing returns 0 with no row written.
        If SMjList Is Nothing Then Return ErrorInf

        ' 11 columns: TblID, Title, KubiOnOff, six widths and two heights.
        StrSQL = "INSERT INTO " & TblName & "("
        StrSQL &= "TblID,"
        StrSQL &= "Title,"
        StrSQL &= "KubiOnOff,"
        StrSQL &= "WakuWidth1,"
        StrSQL &= "WakuWidth2,"
        StrSQL &= "WakuWidth3,"
        StrSQL &= "WakuWidth4,"
        StrSQL &= "WakuWidth5,"
        StrSQL &= "WakuWidth6,"
        StrSQL &= "WakuHeight1,"
        StrSQL &= "WakuHeight2)"
        StrSQL &= " VALUES (  "
        StrSQL &= "@TblID,"
        '2017/04/07
        StrSQL &= "@Title,"
        StrSQL &= "@KubiOnOff,"
        StrSQL &= "@WakuWidth1,"
        StrSQL &= "@WakuWidth2,"
        StrSQL &= "@WakuWidth3,"
        StrSQL &= "@WakuWidth4,"
        StrSQL &= "@WakuWidth5,"
        StrSQL &= "@WakuWidth6,"
        StrSQL &= "@WakuHeight1,"
        StrSQL &= "@WakuHeight2)"

        Try
            ' Clears parameters left on the shared command by a previous statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = SMjList.Title
            _command.Parameters.Add("@KubiOnOff", DbType.Int16).Value = SMjList.KubiOnOff
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = SMjList.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = SMjList.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = SMjList.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = SMjList.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = SMjList.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = SMjList.WakuWidth6
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = SMjList.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = SMjList.WakuHeight2
            _command.CommandText = StrSQL
            ' 1 affected row becomes 0 on the next line; exceptions map to the SQLite error code
            ' or 10000.
            ErrorInf = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ErrorInf > 0 Then ErrorInf = 0
        Catch ex As SQLiteException
            ErrorInf = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorInf = 10000
        End Try
        Return ErrorInf
    End Function
#End Region

#Region "寸法線入力表テーブル 書込み"
    '   引数    TblID       入力表ID
    '           EstMojiListGJJ  書込み内容    
    '   戻り値  0:書込み成了
    'オーバーロード無し
    '共通変数にて渡されるもの
    Private Function InsertEstMojiListGJJ(ByVal TblID As Integer, ByVal SMjList As EstMojiListGJJxStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ErrorInf As Integer = 0
        Dim StrSQL As String
        Dim TblName As String
        ' TblEstMojiListGJJ when SystemFlag is True, EstMojiListGJJ otherwise.
        If SystemFlag = True Then
            TblName = "TblEstMojiListGJJ"
        Else
            TblName = "EstMojiListGJJ"
        End If
        ' Nothing returns 0 with no row written.
        If SMjList Is Nothing Then Return ErrorInf

        ' 10 columns: the same KubiOnOff flag as the CJJ table but only five widths, plus TblID,
        ' Title and two heights.
        StrSQL = "INSERT INTO " & TblName & "("
        StrSQL &= "TblID,"
        StrSQL &= "Title,"
        StrSQL &= "KubiOnOff,"
        StrSQL &= "WakuWidth1,"
        StrSQL &= "WakuWidth2,"
        StrSQL &= "WakuWidth3,"
        StrSQL &= "WakuWidth4,"
        StrSQL &= "WakuWidth5,"
        StrSQL &= "WakuHeight1,"
        StrSQL &= "WakuHeight2)"
        StrSQL &= " VALUES (  "
        StrSQL &= "@TblID,"
        '2017/04/07
        StrSQL &= "@Title,"
        StrSQL &= "@KubiOnOff,"
        StrSQL &= "@WakuWidth1,"
        StrSQL &= "@WakuWidth2,"
        StrSQL &= "@WakuWidth3,"
        StrSQL &= "@WakuWidth4,"
        StrSQL &= "@WakuWidth5,"
        StrSQL &= "@WakuHeight1,"
        StrSQL &= "@WakuHeight2)"

        Try
            ' Clears parameters left on the shared command by a previous statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = SMjList.Title
            _command.Parameters.Add("@KubiOnOff", DbType.Int16).Value = SMjList.KubiOnOff
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = SMjList.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = SMjList.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = SMjList.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = SMjList.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = SMjList.WakuWidth5
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = SMjList.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = SMjList.WakuHeight2
            _command.CommandText = StrSQL
            ' 1 affected row becomes 0 on the next line; exceptions map to the SQLite error code
            ' or 10000.
            ErrorInf = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ErrorInf > 0 Then ErrorInf = 0
        Catch ex As SQLiteException
            ErrorInf = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorInf = 10000
        End Try

        Return ErrorInf
    End Function

#End Region

#Region "見積書設定"
    ''' <summary>
    ''' ePaper is ByRef so the caller's variable can be replaced by a defaults object; the result is
    ''' 0 on success or an empty table, the SQLite error code, or 10000 when no row could be read or
    ''' another exception occurs.
    ''' </summary>
    Public Function ReadEstPaper(ByRef ePaper As EstPaperxStructure,
                              Optional ByVal SystemFlag As Boolean = False) As Integer


        Dim ReturnParam As Integer
        Dim StrSQL As String
        Dim SQLRd As SQLiteDataReader = Nothing
        Dim TblName As String

        ' Defaults are built up front so that both the empty-table path and the failure path can
        ' hand the caller a complete settings object.
        Dim Wkitemp As EstPaperxStructure = DefaultDataSet.CreateDefaultPaper()
        '   ReadTblHeadに変更
        If SystemFlag = True Then
            TblName = "TblEstPaper"
        Else
            TblName = "EstPaper"
        End If

        '   システムファイルのコールなら　DBname に TableFile が渡されているかチェック
        If SystemFlag = True Then
            ' For system-table calls, the database name is replaced by BasicTool.TableFile unless
            ' it already contains ".sirSys"; an empty name never does, so it is always replaced.
            If Me.DBname = "" Or Me.DBname.Contains(".sirSys") = False Then Me.DBname = BasicTool.TableFile
        End If


        '   基本的に通常起動時は　DB は常に Close されているので処理実施できるように
        'OPEN, CLOSEを行っている。
        If AutoAccess = True Then Open()

        '   検索数  検索条件必要なし
        Dim RecCnt As Integer = GetRecordNumber(TblName, "")
        ' An empty table is not an error: the connection is closed if this method opened it,
        ' ePaper becomes the defaults, and 0 is returned without running the SELECT.
        If RecCnt < 1 Then
            If AutoAccess = True Then Close()
            ePaper = Wkitemp
            Return 0
        End If

        ' All rows are read with no ORDER BY, and WriteEstPaper appends a row on each call, so
        ' when several rows exist each field ends up with the last non-null value the reader
        ' returns for that column.
        StrSQL = "Select * FROM " & TblName

        Try

            '2020/07/05　勝手に'値が代入されてた!!
            'SQLコマンド初期化
            _command.CommandText = StrSQL
            SQLRd = _command.ExecuteReader
            ' RecCnt is reused to count the rows actually read, separately from the count taken
            ' before the SELECT.
            RecCnt = 0

            Do
                If Not SQLRd.Read() Then Exit Do
                RecCnt += 1

                With SQLRd
                    ' Columns are matched by name, so their order in the table does not matter and
                    ' unknown columns are ignored; NULL columns are skipped, and since ePaper is
                    ' not reset first, such fields keep whatever value the caller's object already
                    ' held.
                    For Idx As Integer = 0 To .FieldCount - 1 Step 1
                        If Not .IsDBNull(Idx) Then
                            Dim strName As String
                            strName = .GetName(Idx)
                            Select Case strName
                                Case "PaperLandscape"
                                    ' CBool and CInt convert the stored values; a value that
                                    ' cannot be converted throws, and the general handler turns
                                    ' that into 10000 and the defaults.
                                    ePaper.PaperLandscape = CBool(SQLRd("PaperLandscape"))
                                Case "PaperSizeType"
                                    ePaper.PaperSizeType = CInt(SQLRd("PaperSizeType"))
                                Case "PaperSizeW"
                                    ePaper.PaperSizeW = CInt(SQLRd("PaperSizeW"))
                                Case "PaperSizeH"
                                    ePaper.PaperSizeH = CInt(SQLRd("PaperSizeH"))
                                Case "PaperMarginU"
                                    ePaper.PaperMarginU = CInt(SQLRd("PaperMarginU"))
                                Case "PaperMarginD"
                                    ePaper.PaperMarginD = CInt(SQLRd("PaperMarginD"))
                                Case "PaperMarginL"
                                    ePaper.PaperMarginL = CInt(SQLRd("PaperMarginL"))
                                Case "PaperMarginR"
                                    ePaper.PaperMarginR = CInt(SQLRd("PaperMarginR"))
                                Case "PaperAlignmentH"
                                    ePaper.PaperAlignmentH = CBool(SQLRd("PaperAlignmentH"))
                                Case "PaperAlignmentV"
                                    ePaper.PaperAlignmentV = CBool(SQLRd("PaperAlignmentV"))
                            End Select
                        End If
                    Next
                End With

            Loop

            SQLRd.Close()
            ' The earlier count said rows existed, so reading none here is treated as a failure
            ' with code 10000.
            If RecCnt = 0 Then
                ReturnParam = 10000
            Else
                ReturnParam = 0
            End If
        Catch ex As SQLiteException
            ReturnParam = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnParam = 10000
        Finally
            ' Closes the reader if an exception left it open, so the connection is not closed or
            ' reused while a reader is still attached.
            If SQLRd IsNot Nothing AndAlso Not SQLRd.IsClosed Then SQLRd.Close()
        End Try

        ' On any failure the caller receives the defaults and _succeeded is cleared; fields
        ' already written into the caller's original object before the failure remain in that
        ' object.
        If ReturnParam <> 0 Then
            ePaper = Wkitemp
            _succeeded = False
        End If
        ' Closes only under AutoAccess, matching the Open above; otherwise the caller owns the
        ' connection.
        If AutoAccess = True Then Close()
        Return ReturnParam

    End Function
    ''' <summary>
    ''' Appends one settings row and returns 0 on success or for a Nothing ePaper, otherwise the
    ''' SQLite error code or 10000.
    ''' </summary>
    Public Function WriteEstPaper(ePaper As EstPaperxStructure,
                                  Optional ByVal SystemFlag As Boolean = False) As Integer


        Dim ReturnParam As Integer = 0
        Dim strSQL As String
        Dim TblName As String
        '   ReadTblHeadに変更
        If SystemFlag = True Then
            TblName = "TblEstPaper"
        Else
            TblName = "EstPaper"
        End If

        '   システムファイルのコールなら　DBname に TableFile が渡されているかチェック
        If SystemFlag = True Then
            ' Same database-name rule as ReadEstPaper: any name without ".sirSys" is replaced by
            ' BasicTool.TableFile.
            If Me.DBname = "" Or Me.DBname.Contains(".sirSys") = False Then Me.DBname = BasicTool.TableFile
        End If

        ' The connection is opened before the table check because CreateTbl_EstPaper runs on the
        ' shared command.
        If AutoAccess = True Then Open()

        'テーブルの存在チェック　無ければ作成
        CreateTbl_EstPaper(SystemFlag)

        ' A Nothing ePaper returns 0 after the table has been created, with no insert and no call
        ' to WriteSystemInfo.
        If ePaper Is Nothing Then
            If AutoAccess = True Then Close()
            Return ReturnParam
        End If

        ' Each call appends a new row instead of updating an existing one; ReadEstPaper then takes
        ' each column from the last row it reads.
        strSQL = "INSERT INTO " & TblName & "("
        strSQL += "PaperLandscape,"
        strSQL += "PaperSizeType,"
        strSQL += "PaperSizeW,"
        strSQL += "PaperSizeH,"
        strSQL += "PaperMarginU,"
        strSQL += "PaperMarginD,"
        strSQL += "PaperMarginL,"
        strSQL += "PaperMarginR,"
        strSQL += "PaperAlignmentH,"
        strSQL += "PaperAlignmentV)"
        strSQL += " VALUES (  "
        strSQL += "@PaperLandscape,"
        strSQL += "@PaperSizeType,"
        strSQL += "@PaperSizeW,"
        strSQL += "@PaperSizeH,"
        strSQL += "@PaperMarginU,"
        strSQL += "@PaperMarginD,"
        strSQL += "@PaperMarginL,"
        strSQL += "@PaperMarginR,"
        strSQL += "@PaperAlignmentH,"
        strSQL += "@PaperAlignmentV)"

        Try
            _command.Parameters.Clear()
            ' Flags are bound as DbType.Boolean and sizes and margins as DbType.Int16, to fit the
            ' Boolean and INTEGER columns that CreateTbl_EstPaper declares.
            _command.Parameters.Add("@PaperLandscape", DbType.Boolean).Value = ePaper.PaperLandscape
            _command.Parameters.Add("@PaperSizeType", DbType.Int16).Value = ePaper.PaperSizeType
            _command.Parameters.Add("@PaperSizeW", DbType.Int16).Value = ePaper.PaperSizeW
            _command.Parameters.Add("@PaperSizeH", DbType.Int16).Value = ePaper.PaperSizeH
            _command.Parameters.Add("@PaperMarginU", DbType.Int16).Value = ePaper.PaperMarginU
            _command.Parameters.Add("@PaperMarginD", DbType.Int16).Value = ePaper.PaperMarginD
            _command.Parameters.Add("@PaperMarginL", DbType.Int16).Value = ePaper.PaperMarginL
            _command.Parameters.Add("@PaperMarginR", DbType.Int16).Value = ePaper.PaperMarginR
            _command.Parameters.Add("@PaperAlignmentH", DbType.Boolean).Value = ePaper.PaperAlignmentH
            _command.Parameters.Add("@PaperAlignmentV", DbType.Boolean).Value = ePaper.PaperAlignmentV

            _command.CommandText = strSQL
            ' One inserted row gives 1, which the next line maps to 0.
            ReturnParam = _command.ExecuteNonQuery()
            '   エラー時は -1 が返る。
            If ReturnParam > 0 Then ReturnParam = 0
        Catch ex As SQLiteException
            ReturnParam = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnParam = 10000
        End Try

        ' Only a nonzero result clears _succeeded; a successful write does not set it back to
        ' True.
        If ReturnParam <> 0 Then _succeeded = False

        ' Closes only under AutoAccess, matching the Open above.
        If AutoAccess = True Then Close()
        ' WriteSystemInfo runs after the connection is closed, and it runs whether or not the
        ' INSERT succeeded.
        WriteSystemInfo(SystemFlag)
        Return ReturnParam
    End Function

    ''' <summary>
    ''' Ensures the paper settings table exists, using the same Tbl prefix rule as the read and
    ''' write methods; returns False only when executing the statement throws.
    ''' </summary>
    Private Function CreateTbl_EstPaper(AorSFlag As Boolean) As Boolean

        Dim Sqlstr As String
        Dim Result As Boolean = True
        Dim TblName As String
        If AorSFlag = True Then
            TblName = "TblEstPaper"
        Else
            TblName = "EstPaper"
        End If
        ' IF NOT EXISTS lets this run on every write: an existing table and its rows are left as
        ' they are.
        Sqlstr = "CREATE TABLE  If Not EXISTS " & TblName & "( "
        Sqlstr += "PaperLandscape Boolean ,"
        Sqlstr += "PaperSizeType INTEGER(1) ,"
        Sqlstr += "PaperSizeW INTEGER(4) ,"
        Sqlstr += "PaperSizeH INTEGER(4) ,"
        Sqlstr += "PaperMarginU INTEGER(4) ,"
        Sqlstr += "PaperMarginD INTEGER(4) ,"
        Sqlstr += "PaperMarginL INTEGER(4) ,"
        Sqlstr += "PaperMarginR INTEGER(4) ,"
        Sqlstr += "PaperAlignmentH Boolean ,"
        Sqlstr += "PaperAlignmentV Boolean )"
        Try
            _command.CommandText = Sqlstr
            ' When ExecuteNonQuery reports a negative value, ClearTable is called with the same
            ' table name.
            If _command.ExecuteNonQuery < 0 Then ClearTable(TblName)
        Catch ex As Exception
            ' Exceptions become a False result; WriteEstPaper does not check it, so a failed
            ' create shows up as an error from the INSERT that follows.
            Result = False
        End Try
        Return Result

    End Function

#End Region


End Class
End Namespace
