' Writes three kinds of records from FileFormat structures into SQLite tables through the
' class-level _command object. The useTblTable flag picks between a "Tbl"-prefixed table and an
' unprefixed one. Each function builds an INSERT with named placeholders, clears and rebinds
' _command.Parameters, runs ExecuteNonQuery and turns the outcome into an integer status. All
' three share one status scheme: 0 means success or nothing to write, a SQLiteException gives its
' ErrorCode, and any other exception gives 10000 with its message stored in _lastErrorMessage. The
' two array writers treat element 0 as unused and write elements 1 through UBound. InsertTagStCtrl
' also passes each element's tag groups to InsertScadTagStx right after writing that element's
' control row.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "STBIMアプリ用データ"

    ''' <summary>
    ''' Writes one row of Double values from data into the chosen table, keyed by tblId. Each group
    ''' in data (SCC, SPP, SGG and so on through SCBSG) supplies its Wsun fields as separate columns
    ''' named group_WsunN. When data is Nothing, nothing is written and 0 is returned, so that case
    ''' returns the same value as a successful insert.
    ''' </summary>
    Private Function InsertMListW(ByVal tblId As Integer, ByVal data As FileFormat.ScadMListWxStructure,
                    ByVal useTblTable As Boolean) As Integer

        Dim ret As Integer
        ' result starts at 0, and that is the value returned by the early exit for Nothing.
        Dim result As Integer = 0 '返される値
        Dim tableName As String = "" '対象テーブル名
        Dim sql As String = "" 'SQLテキスト

        ' The null check comes before any SQL is built or any command state is touched, so a
        ' Nothing record leaves _command as it was.
        If data Is Nothing Then
            ret = result
            Return ret
        End If

        '対象テーブル名

        If useTblTable = True Then
            ' The table name is joined into the SQL text because identifiers cannot be bound as
            ' parameters. Here it is only ever one of these two literals.
            tableName = "TblScadMlistW"
        Else
            tableName = "ScadMlistW"
        End If

        '書き込みデータ設定コマンドSQLテキスト
        sql = "INSERT INTO " & tableName & "("
        ' Each column in this list is paired with the placeholder at the same position in the
        ' VALUES list below. The pairing is by position, so adding a column without adding its
        ' placeholder at the same spot shifts every later value into the wrong column.
        sql &= "TblID ,"
        sql &= "SCC_Wsun1 ,"
        sql &= "SPP_Wsun1 ,"
        sql &= "SGG_Wsun1 ,"
        sql &= "SCG_Wsun1 ,"
        sql &= "SBB_Wsun1 ,"
        sql &= "SCB_Wsun1 ,"
        sql &= "SCJ_Wsun1 ,"
        sql &= "SCJ_Wsun2 ,"
        sql &= "SCJ_Wsun3 ,"
        sql &= "SCJ_Wsun4 ,"
        sql &= "SCJ_Wsun5 ,"
        sql &= "SCJ_Wsun6 ,"
        sql &= "SCJ_Wsun7 ,"
        sql &= "SCJ_Wsun8 ,"
        sql &= "SCJ_Wsun9 ,"
        sql &= "SCJ_Wsun10 ,"
        sql &= "SCJ_Wsun11 ,"
        sql &= "SCJ_Wsun12 ,"
        sql &= "SCJ_Wsun13 ,"
        sql &= "SCJ_Wsun14 ,"
        sql &= "SCJ_Wsun15 ,"
        sql &= "SCJ_Wsun16 ,"
        sql &= "SCJ_Wsun17 ,"
        sql &= "SCJ_Wsun18 ,"
        sql &= "SGJ_Wsun1 ,"
        sql &= "SGJ_Wsun2 ,"
        sql &= "SGJ_Wsun3 ,"
        sql &= "SGJ_Wsun4 ,"
        sql &= "SGJ_Wsun5 ,"
        sql &= "SGJ_Wsun6 ,"
        sql &= "SGJ_Wsun7 ,"
        sql &= "SGJ_Wsun8 ,"
        sql &= "SGJ_Wsun9 ,"
        sql &= "SLAB_Wsun1 ,"
        sql &= "SLAB_Wsun2 ,"
        sql &= "SLAB_Wsun3 ,"
        sql &= "SLAB_Wsun4 ,"
        sql &= "SLAB_Wsun5 ,"
        sql &= "SLAB_Wsun6 ,"
        sql &= "SLAB_Wsun7 ,"
        sql &= "SLAB_Wsun8 ,"
        sql &= "WALL_Wsun1 ,"
        sql &= "WALL_Wsun2 ,"
        sql &= "WALL_Wsun3 ,"
        sql &= "WALL_Wsun4 ,"
        sql &= "WALL_Wsun5 ,"
        sql &= "WALL_Wsun6 ,"
        sql &= "WALL_Wsun7 ,"
        sql &= "WALL_Wsun8 ,"
        sql &= "WALL_Wsun9 ,"
        sql &= "WALL_Wsun10 ,"
        sql &= "KUI_Wsun1 ,"
        sql &= "KUI_Wsun2 ,"
        sql &= "KUI_Wsun3 ,"
        sql &= "KUI_Wsun4 ,"
        sql &= "KUI_Wsun5 ,"
        sql &= "KUI_Wsun6 ,"
        sql &= "KUI_Wsun7 ,"
        sql &= "KUI_Wsun8 ,"
        sql &= "BWW_Wsun1 ,"
        sql &= "BWW_Wsun2 ,"
        sql &= "BWW_Wsun3 ,"
        sql &= "BWW_Wsun4 ,"
        sql &= "BWW_Wsun5 ,"
        sql &= "BWW_Wsun6 ,"
        sql &= "BWW_Wsun7 ,"
        sql &= "BWW_Wsun8 ,"
        sql &= "BWW_Wsun9 ,"
        sql &= "BWW_Wsun10 ,"
        sql &= "KUIS_Wsun1 ,"
        sql &= "KUIS_Wsun2 ,"
        sql &= "KUIS_Wsun3 ,"
        sql &= "KUIS_Wsun4 ,"
        sql &= "KUIS_Wsun5 ,"
        sql &= "KUIS_Wsun6 ,"
        sql &= "KUIS_Wsun7 ,"
        sql &= "SBBSG_Wsun1 ,"
        sql &= "SBBSG_Wsun2 ,"
        sql &= "SBBSG_Wsun3 ,"
        sql &= "SBBSG_Wsun4 ,"
        sql &= "SBBSG_Wsun5 ,"
        sql &= "SBBSG_Wsun6 ,"
        sql &= "SCBSG_Wsun1 ,"
        sql &= "SCBSG_Wsun2 ,"
        sql &= "SCBSG_Wsun3 ,"
        sql &= "SCBSG_Wsun4 ,"
        sql &= "SCBSG_Wsun5 ,"
        ' The last column closes the list with ")" instead of a trailing comma. A column added
        ' after it must take over the parenthesis, and this one must gain a comma.
        sql &= "SCBSG_Wsun6 )"

        ' The placeholder list follows the same order as the column list above, and each name is
        ' that column's name with an @ prefix.
        sql &= " VALUES (  "
        sql &= "@TblID ,"
        sql &= "@SCC_Wsun1 ,"
        sql &= "@SPP_Wsun1 ,"
        sql &= "@SGG_Wsun1 ,"
        sql &= "@SCG_Wsun1 ,"
        sql &= "@SBB_Wsun1 ,"
        sql &= "@SCB_Wsun1 ,"
        sql &= "@SCJ_Wsun1 ,"
        sql &= "@SCJ_Wsun2 ,"
        sql &= "@SCJ_Wsun3 ,"
        sql &= "@SCJ_Wsun4 ,"
        sql &= "@SCJ_Wsun5 ,"
        sql &= "@SCJ_Wsun6 ,"
        sql &= "@SCJ_Wsun7 ,"
        sql &= "@SCJ_Wsun8 ,"
        sql &= "@SCJ_Wsun9 ,"
        sql &= "@SCJ_Wsun10 ,"
        sql &= "@SCJ_Wsun11 ,"
        sql &= "@SCJ_Wsun12 ,"
        sql &= "@SCJ_Wsun13 ,"
        sql &= "@SCJ_Wsun14 ,"
        sql &= "@SCJ_Wsun15 ,"
        sql &= "@SCJ_Wsun16 ,"
        sql &= "@SCJ_Wsun17 ,"
        sql &= "@SCJ_Wsun18 ,"
        sql &= "@SGJ_Wsun1 ,"
        sql &= "@SGJ_Wsun2 ,"
        sql &= "@SGJ_Wsun3 ,"
        sql &= "@SGJ_Wsun4 ,"
        sql &= "@SGJ_Wsun5 ,"
        sql &= "@SGJ_Wsun6 ,"
        sql &= "@SGJ_Wsun7 ,"
        sql &= "@SGJ_Wsun8 ,"
        sql &= "@SGJ_Wsun9 ,"
        sql &= "@SLAB_Wsun1 ,"
        sql &= "@SLAB_Wsun2 ,"
        sql &= "@SLAB_Wsun3 ,"
        sql &= "@SLAB_Wsun4 ,"
        sql &= "@SLAB_Wsun5 ,"
        sql &= "@SLAB_Wsun6 ,"
        sql &= "@SLAB_Wsun7 ,"
        sql &= "@SLAB_Wsun8 ,"
        sql &= "@WALL_Wsun1 ,"
        sql &= "@WALL_Wsun2 ,"
        sql &= "@WALL_Wsun3 ,"
        sql &= "@WALL_Wsun4 ,"
        sql &= "@WALL_Wsun5 ,"
        sql &= "@WALL_Wsun6 ,"
        sql &= "@WALL_Wsun7 ,"
        sql &= "@WALL_Wsun8 ,"
        sql &= "@WALL_Wsun9 ,"
        sql &= "@WALL_Wsun10 ,"
        sql &= "@KUI_Wsun1 ,"
        sql &= "@KUI_Wsun2 ,"
        sql &= "@KUI_Wsun3 ,"
        sql &= "@KUI_Wsun4 ,"
        sql &= "@KUI_Wsun5 ,"
        sql &= "@KUI_Wsun6 ,"
        sql &= "@KUI_Wsun7 ,"
        sql &= "@KUI_Wsun8 ,"
        sql &= "@BWW_Wsun1 ,"
        sql &= "@BWW_Wsun2 ,"
        sql &= "@BWW_Wsun3 ,"
        sql &= "@BWW_Wsun4 ,"
        sql &= "@BWW_Wsun5 ,"
        sql &= "@BWW_Wsun6 ,"
        sql &= "@BWW_Wsun7 ,"
        sql &= "@BWW_Wsun8 ,"
        sql &= "@BWW_Wsun9 ,"
        sql &= "@BWW_Wsun10 ,"
        sql &= "@KUIS_Wsun1 ,"
        sql &= "@KUIS_Wsun2 ,"
        sql &= "@KUIS_Wsun3 ,"
        sql &= "@KUIS_Wsun4 ,"
        sql &= "@KUIS_Wsun5 ,"
        sql &= "@KUIS_Wsun6 ,"
        sql &= "@KUIS_Wsun7 ,"
        sql &= "@SBBSG_Wsun1 ,"
        sql &= "@SBBSG_Wsun2 ,"
        sql &= "@SBBSG_Wsun3 ,"
        sql &= "@SBBSG_Wsun4 ,"
        sql &= "@SBBSG_Wsun5 ,"
        sql &= "@SBBSG_Wsun6 ,"
        sql &= "@SCBSG_Wsun1 ,"
        sql &= "@SCBSG_Wsun2 ,"
        sql &= "@SCBSG_Wsun3 ,"
        sql &= "@SCBSG_Wsun4 ,"
        sql &= "@SCBSG_Wsun5 ,"
        ' This closing parenthesis ends both the VALUES list and the statement. Keep it on
        ' whichever placeholder comes last.
        sql &= "@SCBSG_Wsun6 )"

        ' Parameter binding and execution both sit inside Try, so a failure in either is turned
        ' into a status code instead of reaching the caller. Parameters.Clear comes first because
        ' _command is shared by every insert here, and parameters left over from an earlier call
        ' would otherwise stay attached.
        Try
            '書込みコマンドパラメータ設定
            _command.Parameters.Clear()
            ' TblID links this row to the caller's table id. It is bound as Int32, while every
            ' other column in this statement is bound as Double.
            _command.Parameters.Add("@TblID", System.Data.DbType.Int32).Value = tblId
            ' Named parameters are matched to placeholders by name, not by the order of these Add
            ' calls. Each name must match its placeholder exactly, including the @ prefix.
            _command.Parameters.Add("@SCC_Wsun1", System.Data.DbType.Double).Value = data.SCC.Wsun1
            _command.Parameters.Add("@SPP_Wsun1", System.Data.DbType.Double).Value = data.SPP.Wsun1
            _command.Parameters.Add("@SGG_Wsun1", System.Data.DbType.Double).Value = data.SGG.Wsun1
            _command.Parameters.Add("@SCG_Wsun1", System.Data.DbType.Double).Value = data.SCG.Wsun1
            _command.Parameters.Add("@SBB_Wsun1", System.Data.DbType.Double).Value = data.SBB.Wsun1
            _command.Parameters.Add("@SCB_Wsun1", System.Data.DbType.Double).Value = data.SCB.Wsun1
            ' SCJ supplies Wsun1 through Wsun18, more fields than any other group here. The number
            ' of fields bound for each group must equal the number of columns listed for it above.
            _command.Parameters.Add("@SCJ_Wsun1", System.Data.DbType.Double).Value = data.SCJ.Wsun1
            _command.Parameters.Add("@SCJ_Wsun2", System.Data.DbType.Double).Value = data.SCJ.Wsun2
            _command.Parameters.Add("@SCJ_Wsun3", System.Data.DbType.Double).Value = data.SCJ.Wsun3
            _command.Parameters.Add("@SCJ_Wsun4", System.Data.DbType.Double).Value = data.SCJ.Wsun4
            _command.Parameters.Add("@SCJ_Wsun5", System.Data.DbType.Double).Value = data.SCJ.Wsun5
            _command.Parameters.Add("@SCJ_Wsun6", System.Data.DbType.Double).Value = data.SCJ.Wsun6
            _command.Parameters.Add("@SCJ_Wsun7", System.Data.DbType.Double).Value = data.SCJ.Wsun7
            _command.Parameters.Add("@SCJ_Wsun8", System.Data.DbType.Double).Value = data.SCJ.Wsun8
            _command.Parameters.Add("@SCJ_Wsun9", System.Data.DbType.Double).Value = data.SCJ.Wsun9
            _command.Parameters.Add("@SCJ_Wsun10", System.Data.DbType.Double).Value = data.SCJ.Wsun10
            _command.Parameters.Add("@SCJ_Wsun11", System.Data.DbType.Double).Value = data.SCJ.Wsun11
            _command.Parameters.Add("@SCJ_Wsun12", System.Data.DbType.Double).Value = data.SCJ.Wsun12
            _command.Parameters.Add("@SCJ_Wsun13", System.Data.DbType.Double).Value = data.SCJ.Wsun13
            _command.Parameters.Add("@SCJ_Wsun14", System.Data.DbType.Double).Value = data.SCJ.Wsun14
            _command.Parameters.Add("@SCJ_Wsun15", System.Data.DbType.Double).Value = data.SCJ.Wsun15
            _command.Parameters.Add("@SCJ_Wsun16", System.Data.DbType.Double).Value = data.SCJ.Wsun16
            _command.Parameters.Add("@SCJ_Wsun17", System.Data.DbType.Double).Value = data.SCJ.Wsun17
            _command.Parameters.Add("@SCJ_Wsun18", System.Data.DbType.Double).Value = data.SCJ.Wsun18
            _command.Parameters.Add("@SGJ_Wsun1", System.Data.DbType.Double).Value = data.SGJ.Wsun1
            _command.Parameters.Add("@SGJ_Wsun2", System.Data.DbType.Double).Value = data.SGJ.Wsun2
            _command.Parameters.Add("@SGJ_Wsun3", System.Data.DbType.Double).Value = data.SGJ.Wsun3
            _command.Parameters.Add("@SGJ_Wsun4", System.Data.DbType.Double).Value = data.SGJ.Wsun4
            _command.Parameters.Add("@SGJ_Wsun5", System.Data.DbType.Double).Value = data.SGJ.Wsun5
            _command.Parameters.Add("@SGJ_Wsun6", System.Data.DbType.Double).Value = data.SGJ.Wsun6
            _command.Parameters.Add("@SGJ_Wsun7", System.Data.DbType.Double).Value = data.SGJ.Wsun7
            _command.Parameters.Add("@SGJ_Wsun8", System.Data.DbType.Double).Value = data.SGJ.Wsun8
            _command.Parameters.Add("@SGJ_Wsun9", System.Data.DbType.Double).Value = data.SGJ.Wsun9
            _command.Parameters.Add("@SLAB_Wsun1", System.Data.DbType.Double).Value = data.SLAB.Wsun1
            _command.Parameters.Add("@SLAB_Wsun2", System.Data.DbType.Double).Value = data.SLAB.Wsun2
            _command.Parameters.Add("@SLAB_Wsun3", System.Data.DbType.Double).Value = data.SLAB.Wsun3
            _command.Parameters.Add("@SLAB_Wsun4", System.Data.DbType.Double).Value = data.SLAB.Wsun4
            _command.Parameters.Add("@SLAB_Wsun5", System.Data.DbType.Double).Value = data.SLAB.Wsun5
            _command.Parameters.Add("@SLAB_Wsun6", System.Data.DbType.Double).Value = data.SLAB.Wsun6
            _command.Parameters.Add("@SLAB_Wsun7", System.Data.DbType.Double).Value = data.SLAB.Wsun7
            _command.Parameters.Add("@SLAB_Wsun8", System.Data.DbType.Double).Value = data.SLAB.Wsun8
            _command.Parameters.Add("@WALL_Wsun1", System.Data.DbType.Double).Value = data.WALL.Wsun1
            _command.Parameters.Add("@WALL_Wsun2", System.Data.DbType.Double).Value = data.WALL.Wsun2
            _command.Parameters.Add("@WALL_Wsun3", System.Data.DbType.Double).Value = data.WALL.Wsun3
            _command.Parameters.Add("@WALL_Wsun4", System.Data.DbType.Double).Value = data.WALL.Wsun4
            _command.Parameters.Add("@WALL_Wsun5", System.Data.DbType.Double).Value = data.WALL.Wsun5
            _command.Parameters.Add("@WALL_Wsun6", System.Data.DbType.Double).Value = data.WALL.Wsun6
            _command.Parameters.Add("@WALL_Wsun7", System.Data.DbType.Double).Value = data.WALL.Wsun7
            _command.Parameters.Add("@WALL_Wsun8", System.Data.DbType.Double).Value = data.WALL.Wsun8
            _command.Parameters.Add("@WALL_Wsun9", System.Data.DbType.Double).Value = data.WALL.Wsun9
            _command.Parameters.Add("@WALL_Wsun10", System.Data.DbType.Double).Value = data.WALL.Wsun10
            _command.Parameters.Add("@KUI_Wsun1", System.Data.DbType.Double).Value = data.KUI.Wsun1
            _command.Parameters.Add("@KUI_Wsun2", System.Data.DbType.Double).Value = data.KUI.Wsun2
            _command.Parameters.Add("@KUI_Wsun3", System.Data.DbType.Double).Value = data.KUI.Wsun3
            _command.Parameters.Add("@KUI_Wsun4", System.Data.DbType.Double).Value = data.KUI.Wsun4
            _command.Parameters.Add("@KUI_Wsun5", System.Data.DbType.Double).Value = data.KUI.Wsun5
            _command.Parameters.Add("@KUI_Wsun6", System.Data.DbType.Double).Value = data.KUI.Wsun6
            _command.Parameters.Add("@KUI_Wsun7", System.Data.DbType.Double).Value = data.KUI.Wsun7
            _command.Parameters.Add("@KUI_Wsun8", System.Data.DbType.Double).Value = data.KUI.Wsun8
            _command.Parameters.Add("@BWW_Wsun1", System.Data.DbType.Double).Value = data.BWW.Wsun1
            _command.Parameters.Add("@BWW_Wsun2", System.Data.DbType.Double).Value = data.BWW.Wsun2
            _command.Parameters.Add("@BWW_Wsun3", System.Data.DbType.Double).Value = data.BWW.Wsun3
            _command.Parameters.Add("@BWW_Wsun4", System.Data.DbType.Double).Value = data.BWW.Wsun4
            _command.Parameters.Add("@BWW_Wsun5", System.Data.DbType.Double).Value = data.BWW.Wsun5
            _command.Parameters.Add("@BWW_Wsun6", System.Data.DbType.Double).Value = data.BWW.Wsun6
            _command.Parameters.Add("@BWW_Wsun7", System.Data.DbType.Double).Value = data.BWW.Wsun7
            _command.Parameters.Add("@BWW_Wsun8", System.Data.DbType.Double).Value = data.BWW.Wsun8
            _command.Parameters.Add("@BWW_Wsun9", System.Data.DbType.Double).Value = data.BWW.Wsun9
            _command.Parameters.Add("@BWW_Wsun10", System.Data.DbType.Double).Value = data.BWW.Wsun10
            _command.Parameters.Add("@KUIS_Wsun1", System.Data.DbType.Double).Value = data.KUIS.Wsun1
            _command.Parameters.Add("@KUIS_Wsun2", System.Data.DbType.Double).Value = data.KUIS.Wsun2
            _command.Parameters.Add("@KUIS_Wsun3", System.Data.DbType.Double).Value = data.KUIS.Wsun3
            _command.Parameters.Add("@KUIS_Wsun4", System.Data.DbType.Double).Value = data.KUIS.Wsun4
            _command.Parameters.Add("@KUIS_Wsun5", System.Data.DbType.Double).Value = data.KUIS.Wsun5
            _command.Parameters.Add("@KUIS_Wsun6", System.Data.DbType.Double).Value = data.KUIS.Wsun6
            _command.Parameters.Add("@KUIS_Wsun7", System.Data.DbType.Double).Value = data.KUIS.Wsun7
            _command.Parameters.Add("@SBBSG_Wsun1", System.Data.DbType.Double).Value = data.SBBSG.Wsun1
            _command.Parameters.Add("@SBBSG_Wsun2", System.Data.DbType.Double).Value = data.SBBSG.Wsun2
            _command.Parameters.Add("@SBBSG_Wsun3", System.Data.DbType.Double).Value = data.SBBSG.Wsun3
            _command.Parameters.Add("@SBBSG_Wsun4", System.Data.DbType.Double).Value = data.SBBSG.Wsun4
            _command.Parameters.Add("@SBBSG_Wsun5", System.Data.DbType.Double).Value = data.SBBSG.Wsun5
            _command.Parameters.Add("@SBBSG_Wsun6", System.Data.DbType.Double).Value = data.SBBSG.Wsun6
            _command.Parameters.Add("@SCBSG_Wsun1", System.Data.DbType.Double).Value = data.SCBSG.Wsun1
            _command.Parameters.Add("@SCBSG_Wsun2", System.Data.DbType.Double).Value = data.SCBSG.Wsun2
            _command.Parameters.Add("@SCBSG_Wsun3", System.Data.DbType.Double).Value = data.SCBSG.Wsun3
            _command.Parameters.Add("@SCBSG_Wsun4", System.Data.DbType.Double).Value = data.SCBSG.Wsun4
            _command.Parameters.Add("@SCBSG_Wsun5", System.Data.DbType.Double).Value = data.SCBSG.Wsun5
            _command.Parameters.Add("@SCBSG_Wsun6", System.Data.DbType.Double).Value = data.SCBSG.Wsun6
            '書込みコマンドSQLテキスト・コマンドパラメータセット
            _command.CommandText = sql
            'データ書込み
            result = _command.ExecuteNonQuery()
            ' ExecuteNonQuery returns the number of rows affected, normally 1 for this single-row
            ' INSERT. Any positive count is mapped to 0, so that 0 means success across this file.
            If result > 0 Then
                result = 0
            End If
        Catch ex As SQLiteException
            ' A database error returns the SQLite error code as the status. _lastErrorMessage is
            ' left unchanged on this path.
            result = ex.ErrorCode
        Catch exp As Exception
            _lastErrorMessage = exp.Message
            ' Any other exception is reported as the fixed code 10000, and its text is kept in
            ' _lastErrorMessage for the caller to read.
            result = 10000
        End Try

        '戻り
        ret = result
        ' Returns 0 on success, a SQLite error code, or 10000, as set in the Try block above.
        Return ret
    End Function

    ''' <summary>
    ''' Writes one row per element of data into the chosen table. Each row holds tblId, ZumenKind
    ''' and Param001 to Param023, all bound as text. The array is read as 1-based, so element 0 is
    ''' never written. For example, an array with UBound 3 produces three inserts, from data(1),
    ''' data(2) and data(3).
    ''' </summary>
    Private Function InsertZuDim(ByVal tblId As Integer, ByVal data() As FileFormat.ScadZuDimxStructure,
                    ByVal useTblTable As Boolean) As Integer

        Dim ret As Integer
        Dim result As Integer = 0 '返される値
        Dim tableName As String = "" '対象テーブル名
        Dim sql As String = "" 'SQLテキスト

        ' A Nothing array writes nothing and returns 0.
        If data Is Nothing Then
            ret = result
            Return ret
        End If
        ' UBound 0 means only the unused slot 0 exists, so nothing is written and 0 is returned. A
        ' zero-length array has UBound -1 and passes this check, but the loop below then runs no
        ' passes, and 0 is still returned.
        If UBound(data) = 0 Then
            ret = result
            Return ret
        End If

        '対象テーブル名
        If useTblTable = True Then
            ' As in InsertMListW, the table name can only be one of two literals joined into the
            ' SQL text.
            tableName = "TblScadZuDim"
        Else
            tableName = "ScadZuDim"
        End If

        '書き込みデータ設定コマンドSQLテキスト
        sql = "INSERT INTO " & tableName & "("
        ' Columns and placeholders are paired by position, as in InsertMListW. ZumenKind and the
        ' 23 Param columns must appear in the same order in both lists.
        sql &= "TblID ,"
        sql &= "ZumenKind ,"
        sql &= "Param001 ,"
        sql &= "Param002 ,"
        sql &= "Param003 ,"
        sql &= "Param004 ,"
        sql &= "Param005 ,"
        sql &= "Param006 ,"
        sql &= "Param007 ,"
        sql &= "Param008 ,"
        sql &= "Param009 ,"
        sql &= "Param010 ,"
        sql &= "Param011 ,"
        sql &= "Param012 ,"
        sql &= "Param013 ,"
        sql &= "Param014 ,"
        sql &= "Param015 ,"
        sql &= "Param016 ,"
        sql &= "Param017 ,"
        sql &= "Param018 ,"
        sql &= "Param019 ,"
        sql &= "Param020 ,"
        sql &= "Param021 ,"
        sql &= "Param022 ,"
        sql &= "Param023 )"

        sql &= " VALUES (  "
        ' The SQL text is built once here and reused for every element in the loop. Only the bound
        ' values change from row to row.
        sql &= "@TblID ,"
        sql &= "@ZumenKind ,"
        sql &= "@Param001 ,"
        sql &= "@Param002 ,"
        sql &= "@Param003 ,"
        sql &= "@Param004 ,"
        sql &= "@Param005 ,"
        sql &= "@Param006 ,"
        sql &= "@Param007 ,"
        sql &= "@Param008 ,"
        sql &= "@Param009 ,"
        sql &= "@Param010 ,"
        sql &= "@Param011 ,"
        sql &= "@Param012 ,"
        sql &= "@Param013 ,"
        sql &= "@Param014 ,"
        sql &= "@Param015 ,"
        sql &= "@Param016 ,"
        sql &= "@Param017 ,"
        sql &= "@Param018 ,"
        sql &= "@Param019 ,"
        sql &= "@Param020 ,"
        sql &= "@Param021 ,"
        sql &= "@Param022 ,"
        ' The closing parenthesis ends the statement. A new Param column must go before it in both
        ' lists.
        sql &= "@Param023 )"

        ' One Try covers every row. An exception on any row ends the loop there, and the returned
        ' code describes only that row. This function opens no transaction, so rows inserted
        ' before the failure are not undone by it.
        Try
            ' The loop starts at 1 to match the 1-based layout checked above.
            For i As Integer = 1 To UBound(data)
                '書込みコマンドパラメータ設定
                _command.Parameters.Clear()
                ' Parameters are cleared and rebound on every pass because one command object
                ' carries each row in turn. Values from the previous element would otherwise still
                ' be bound.
                _command.Parameters.Add("@TblID", System.Data.DbType.Int32).Value = tblId
                ' ZumenKind and every Param column are declared as DbType.String, whatever the
                ' type of each field in the structure.
                _command.Parameters.Add("@ZumenKind", System.Data.DbType.String).Value = data(i).ZumenKind
                _command.Parameters.Add("@Param001", System.Data.DbType.String).Value = data(i).Param001
                _command.Parameters.Add("@Param002", System.Data.DbType.String).Value = data(i).Param002
                _command.Parameters.Add("@Param003", System.Data.DbType.String).Value = data(i).Param003
                _command.Parameters.Add("@Param004", System.Data.DbType.String).Value = data(i).Param004
                _command.Parameters.Add("@Param005", System.Data.DbType.String).Value = data(i).Param005
                _command.Parameters.Add("@Param006", System.Data.DbType.String).Value = data(i).Param006
                _command.Parameters.Add("@Param007", System.Data.DbType.String).Value = data(i).Param007
                _command.Parameters.Add("@Param008", System.Data.DbType.String).Value = data(i).Param008
                _command.Parameters.Add("@Param009", System.Data.DbType.String).Value = data(i).Param009
                _command.Parameters.Add("@Param010", System.Data.DbType.String).Value = data(i).Param010
                _command.Parameters.Add("@Param011", System.Data.DbType.String).Value = data(i).Param011
                _command.Parameters.Add("@Param012", System.Data.DbType.String).Value = data(i).Param012
                _command.Parameters.Add("@Param013", System.Data.DbType.String).Value = data(i).Param013
                _command.Parameters.Add("@Param014", System.Data.DbType.String).Value = data(i).Param014
                _command.Parameters.Add("@Param015", System.Data.DbType.String).Value = data(i).Param015
                _command.Parameters.Add("@Param016", System.Data.DbType.String).Value = data(i).Param016
                _command.Parameters.Add("@Param017", System.Data.DbType.String).Value = data(i).Param017
                _command.Parameters.Add("@Param018", System.Data.DbType.String).Value = data(i).Param018
                _command.Parameters.Add("@Param019", System.Data.DbType.String).Value = data(i).Param019
                _command.Parameters.Add("@Param020", System.Data.DbType.String).Value = data(i).Param020
                _command.Parameters.Add("@Param021", System.Data.DbType.String).Value = data(i).Param021
                _command.Parameters.Add("@Param022", System.Data.DbType.String).Value = data(i).Param022
                _command.Parameters.Add("@Param023", System.Data.DbType.String).Value = data(i).Param023
                '書込みコマンドSQLテキスト・コマンドパラメータセット
                _command.CommandText = sql
                'データ書込み
                result = _command.ExecuteNonQuery()
                ' Each successful row leaves result at 0. The value left after the last pass is
                ' the one returned.
                If result > 0 Then
                    result = 0
                End If
            Next
        Catch ex As SQLiteException
            ' An SQLite failure on any row skips the remaining rows and returns that row's error
            ' code.
            result = ex.ErrorCode
        Catch exp As Exception
            ' Any other exception stops the loop in the same way. It stores its message and
            ' returns 10000.
            _lastErrorMessage = exp.Message
            result = 10000
        End Try

        '戻り
        ret = result
        ' Returns 0 when all rows were written or there was nothing to write. Otherwise it returns
        ' the code from the row that failed.
        Return ret
    End Function

    '（SCADデータ）ＳＴタグ制御データ
    Private Function InsertTagStCtrl(ByVal tblId As Integer, ByVal data() As FileFormat.ScadTagStCtrlxStructure,
                    ByVal useTblTable As Boolean) As Integer

        ' Writes one control row for each element from 1 to UBound of data, and after each row
        ' writes that element's tag groups through InsertScadTagStx. Status codes follow the same
        ' scheme of 0, SQLite code or 10000. A nonzero status from InsertScadTagStx is also passed
        ' back unchanged.
        Dim ret As Integer
        Dim result As Integer = 0 '返される値
        Dim tableName As String = "" '対象テーブル名
        Dim sql As String = "" 'SQLテキスト

        ' A Nothing array writes no control rows and no tag groups, and returns 0.
        If data Is Nothing Then
            ret = result
            Return ret
        End If
        ' UBound 0 holds only the unused slot 0, so nothing is written. A zero-length array
        ' reaches the loop, which then runs no passes.
        If UBound(data) = 0 Then
            ret = result
            Return ret
        End If

        '対象テーブル名
        If useTblTable = True Then
            ' Both this table name and the useTblTable flag are passed on to InsertScadTagStx. The
            ' tag groups are therefore written to the same family of tables as the control row.
            tableName = "TblScadTagStCtrl"
        Else
            tableName = "ScadTagStCtrl"
        End If

        '書き込みデータ設定コマンドSQLテキスト
        sql = "INSERT INTO " & tableName & "("
        ' TableNo is bound as Int32, while TableName and UseFlag are bound as strings. Columns and
        ' placeholders are paired by position.
        sql &= "TblID ,"
        sql &= "TableNo ,"
        sql &= "TableName ,"
        sql &= "UseFlag )"

        sql &= " VALUES (  "
        ' Placeholder order mirrors the four columns above.
        sql &= "@TblID ,"
        sql &= "@TableNo ,"
        sql &= "@TableName ,"
        sql &= "@UseFlag )"

        ' The Try also covers the InsertScadTagStx calls. An exception that escapes one of them
        ' ends the loop and is turned into a status here.
        Try
            ' Index i is the 1-based array position. It is also the number the tag groups are
            ' stored under.
            For i As Integer = 1 To UBound(data)
                '書込みコマンドパラメータ設定
                _command.Parameters.Clear()
                ' Parameters and CommandText are set again on every pass, after the previous
                ' element's tag calls have run. This keeps the control-row insert independent of
                ' whatever state those calls leave in the command.
                _command.Parameters.Add("@TblID", System.Data.DbType.Int32).Value = tblId
                ' TableNo is stored as a column here, but the tag groups below are keyed by i, not
                ' by this value.
                _command.Parameters.Add("@TableNo", System.Data.DbType.Int32).Value = data(i).TableNo
                _command.Parameters.Add("@TableName", System.Data.DbType.String).Value = data(i).TableName
                ' UseFlag is bound as a string, so its stored form follows whatever text the
                ' structure holds.
                _command.Parameters.Add("@UseFlag", System.Data.DbType.String).Value = data(i).UseFlag
                '書込みコマンドSQLテキスト・コマンドパラメータセット
                _command.CommandText = sql
                'データ書込み
                result = _command.ExecuteNonQuery()
                ' The count from this control-row insert is mapped to 0 and then overwritten by
                ' the first tag call below. The status after each element therefore comes from the
                ' tag writes.
                If result > 0 Then
                    result = 0
                End If

                ' Each control row is followed by its six tag groups, stored under group numbers 1
                ' to 6 in the order Kiso, RChari, Shari, Slab, Teiban, Kaiko. Reordering these
                ' calls changes the number each group is saved under. The groups are keyed by the
                ' array index i, not by data(i).TableNo, so they follow the element's position in
                ' the array. A nonzero result skips the remaining calls and ends the loop, so
                ' that code reaches the caller.
                result = InsertScadTagStx(tblId, i, 1, data(i).TagKiso, useTblTable)
                If result = 0 Then result = InsertScadTagStx(tblId, i, 2, data(i).TagRChari, useTblTable)
                If result = 0 Then result = InsertScadTagStx(tblId, i, 3, data(i).TagShari, useTblTable)
                If result = 0 Then result = InsertScadTagStx(tblId, i, 4, data(i).TagSlab, useTblTable)
                If result = 0 Then result = InsertScadTagStx(tblId, i, 5, data(i).TagTeiban, useTblTable)
                If result = 0 Then result = InsertScadTagStx(tblId, i, 6, data(i).TagKaiko, useTblTable)
                If result <> 0 Then Exit For
            Next
        Catch ex As SQLiteException
            ' An SQLite error in the control-row insert, or one thrown out of a tag call, ends the
            ' loop and returns its error code.
            result = ex.ErrorCode
        Catch exp As Exception
            ' Any other exception ends the loop as well. It records the message and returns 10000.
            _lastErrorMessage = exp.Message
            result = 10000
        End Try

        '戻り
        ret = result
        ' Returns 0 when every control row and tag group was written. Otherwise it returns the
        ' first nonzero status, which ended the loop.
        Return ret
    End Function

#End Region

End Class
End Namespace
