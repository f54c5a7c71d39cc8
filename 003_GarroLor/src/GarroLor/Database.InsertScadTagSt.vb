' Writes tag-style and tag-definition records into SQLite through the shared _command object,
' choosing the input-side or output-side table from a Boolean flag. Each method builds a
' parameterized INSERT, binds values taken from a FileFormat structure, runs it and turns the
' outcome into an integer status. That status is 0 for success or for Nothing input, the
' SQLiteException error code on a database failure, or 10000 for any other exception, whose
' message is kept in _lastErrorMessage. _command must already be tied to an open connection before
' either method is called.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database


    '*******************************************************************
    '　機能：タグスタイルのデータをDBに書き込む
    '　引数：i_tblID     : INT : I   : 管理ID
    '　　　：i_TableNo   : INT : I   : 集計表番号
    '　　　：i_Kind      : INT : I   : データ種類
    '　　　：r_data      : ScadTagStxStructure : I   : タグスタイルのデータ格納場所
    '　　　：i_tbl       : BOOL: I   : True=入力テーブル、False=出力テーブル
    '　戻値：SQL実行結果 : int   : 0以上=正常、0未満=異常
    '*******************************************************************
    Private Function InsertScadTagStx(ByVal i_tblID As Integer, ByVal i_TableNo As Integer,
                                   ByVal i_Kind As Integer, ByVal r_data As FileFormat.ScadTagStxStructure,
                                   ByVal i_tbl As Boolean) As Integer

        Dim ret As Integer
        Dim buf As String
        Dim tbl As String
        ret = 0

        ' Nothing input writes no row and still returns 0, so callers cannot tell it apart from a
        ' successful insert.
        If r_data Is Nothing Then                                   'データが無い場合
            InsertScadTagStx = ret
            Exit Function
        End If

        ' Both tables are filled by the same statement, so TblScadTagSt and ScadTagSt must share
        ' this column set.
        If i_tbl = True Then
            tbl = "TblScadTagSt"
        Else
            tbl = "ScadTagSt"
        End If
        'SQL文の作成
        buf = "INSERT INTO " & tbl & "("
        ' 28 columns are listed here, and each must pair by position with the placeholder at the
        ' same position in the VALUES list below; reordering one list without the other stores
        ' values in the wrong columns.
        buf = buf & "TblID" & " ,"
        buf = buf & "TableNo" & " ,"
        buf = buf & "Kind" & " ,"
        buf = buf & "MojiSizeB" & " ,"
        buf = buf & "MojiSizeBspace" & " ,"
        buf = buf & "MojiSizeBratio" & " ,"
        buf = buf & "MojiSizeS" & " ,"
        buf = buf & "MojiSizeSspace" & " ,"
        buf = buf & "MojiSizeSratio" & " ,"
        buf = buf & "MojiSizeN" & " ,"
        buf = buf & "MojiSizeNspace" & " ,"
        buf = buf & "MojiSizeNratio" & " ,"
        buf = buf & "TagStyle1" & " ,"
        buf = buf & "TagStyle2" & " ,"
        buf = buf & "TagStyleSunpo" & " ,"
        buf = buf & "ItemType1" & " ,"
        buf = buf & "ItemType2" & " ,"
        buf = buf & "ItemOnOff1" & " ,"
        buf = buf & "T1" & " ,"
        buf = buf & "T2" & " ,"
        buf = buf & "H1" & " ,"
        buf = buf & "H2" & " ,"
        buf = buf & "H3" & " ,"
        buf = buf & "H4" & " ,"
        buf = buf & "i1" & " ,"
        buf = buf & "i2" & " ,"
        buf = buf & "Pos1" & " ,"
        buf = buf & "Pos2" & ")"

        buf = buf & " VALUES (  "
        buf = buf & "@TblID" & " ,"
        buf = buf & "@TableNo" & " ,"
        buf = buf & "@Kind" & " ,"
        buf = buf & "@MojiSizeB" & " ,"
        buf = buf & "@MojiSizeBspace" & " ,"
        buf = buf & "@MojiSizeBratio" & " ,"
        buf = buf & "@MojiSizeS" & " ,"
        buf = buf & "@MojiSizeSspace" & " ,"
        buf = buf & "@MojiSizeSratio" & " ,"
        buf = buf & "@MojiSizeN" & " ,"
        buf = buf & "@MojiSizeNspace" & " ,"
        buf = buf & "@MojiSizeNratio" & " ,"
        buf = buf & "@TagStyle1" & " ,"
        buf = buf & "@TagStyle2" & " ,"
        buf = buf & "@TagStyleSunpo" & " ,"
        buf = buf & "@ItemType1" & " ,"
        buf = buf & "@ItemType2" & " ,"
        buf = buf & "@ItemOnOff1" & " ,"
        buf = buf & "@T1" & " ,"
        buf = buf & "@T2" & " ,"
        buf = buf & "@H1" & " ,"
        buf = buf & "@H2" & " ,"
        buf = buf & "@H3" & " ,"
        buf = buf & "@H4" & " ,"
        buf = buf & "@i1" & " ,"
        buf = buf & "@i2" & " ,"
        buf = buf & "@Pos1" & " ,"
        buf = buf & "@Pos2" & ")"

        Try
            'パラメータの設定
            _command.Parameters.Clear()
            ' _command is shared, so the parameter list was cleared just before this; otherwise
            ' names bound by an earlier statement would linger. Values bind by name, so the order
            ' of these Add calls does not matter.
            _command.Parameters.Add("@TblID", DbType.Int32).Value = i_tblID                                  '管理ID
            _command.Parameters.Add("@TableNo", DbType.Int32).Value = i_TableNo
            _command.Parameters.Add("@Kind", DbType.Int32).Value = i_Kind
            _command.Parameters.Add("@MojiSizeB", DbType.Double).Value = r_data.MojiSizeB
            _command.Parameters.Add("@MojiSizeBspace", DbType.Double).Value = r_data.MojiSizeBspace
            _command.Parameters.Add("@MojiSizeBratio", DbType.Double).Value = r_data.MojiSizeBratio
            _command.Parameters.Add("@MojiSizeS", DbType.Double).Value = r_data.MojiSizeS
            _command.Parameters.Add("@MojiSizeSspace", DbType.Double).Value = r_data.MojiSizeSspace
            _command.Parameters.Add("@MojiSizeSratio", DbType.Double).Value = r_data.MojiSizeSratio
            _command.Parameters.Add("@MojiSizeN", DbType.Double).Value = r_data.MojiSizeN
            _command.Parameters.Add("@MojiSizeNspace", DbType.Double).Value = r_data.MojiSizeNspace
            _command.Parameters.Add("@MojiSizeNratio", DbType.Double).Value = r_data.MojiSizeNratio
            _command.Parameters.Add("@TagStyle1", DbType.Int32).Value = r_data.TagStyle1
            _command.Parameters.Add("@TagStyle2", DbType.Int32).Value = r_data.TagStyle2
            _command.Parameters.Add("@TagStyleSunpo", DbType.Double).Value = r_data.TagStyleSunpo
            _command.Parameters.Add("@ItemType1", DbType.Int32).Value = r_data.ItemType1
            _command.Parameters.Add("@ItemType2", DbType.Int32).Value = r_data.ItemType2
            _command.Parameters.Add("@ItemOnOff1", DbType.Int32).Value = r_data.ItemOnOff1
            ' Short column names do not match the structure fields: T1/T2 take TagLength1/2, H1–H4
            ' take Height1–4, and i1/i2 take IndentSize1/2.
            _command.Parameters.Add("@T1", DbType.Int32).Value = r_data.TagLength1
            _command.Parameters.Add("@T2", DbType.Int32).Value = r_data.TagLength2
            _command.Parameters.Add("@H1", DbType.Double).Value = r_data.Height1
            _command.Parameters.Add("@H2", DbType.Double).Value = r_data.Height2
            _command.Parameters.Add("@H3", DbType.Double).Value = r_data.Height3
            _command.Parameters.Add("@H4", DbType.Double).Value = r_data.Height4
            _command.Parameters.Add("@i1", DbType.Double).Value = r_data.IndentSize1
            _command.Parameters.Add("@i2", DbType.Double).Value = r_data.IndentSize2
            _command.Parameters.Add("@Pos1", DbType.Int32).Value = r_data.Pos1
            _command.Parameters.Add("@Pos2", DbType.Int32).Value = r_data.Pos2
            'SQL文の設定
            _command.CommandText = buf

            ' ExecuteNonQuery returns the affected row count, so a one-row insert gives 1, which
            ' is folded to 0 just below; a count of 0 also leaves 0.
            ret = _command.ExecuteNonQuery()                                                   'SQLの実行

            If ret > 0 Then
                ret = 0                                                                 '正常終了
            End If
        Catch sql_ex As SQLiteException
            ' Only the code is kept on this path, so _lastErrorMessage still holds whatever an
            ' earlier failure stored.
            ret = sql_ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 marks failures that did not come from SQLite, such as a conversion error when
            ' a field value is bound.
            ret = 10000
        End Try

        InsertScadTagStx = ret
    End Function

    '*******************************************************************
    '　機能：タグ定義条件をDBに書き込む
    '　引数：i_tblID     : INT : I   : 管理ID
    '　　　：fs_data     : ScadTagDefxStructure : I   : タグ定義条件の格納場所
    '　　　：i_tbl       : BOOL: I   : True=入力テーブル、False=出力テーブル
    '　戻値：SQL実行結果 : int   : 0以上=正常、0未満=異常
    '*******************************************************************
    Private Function InsertScadTagDef(ByVal i_tblID As Integer, ByVal fs_data As FileFormat.ScadTagDefxStructure,
                                    ByVal i_tbl As Boolean) As Integer

        Dim ret As Integer
        Dim i As Integer
        Dim buf As String
        Dim tbl As String
        ret = 0

        ' Same rule as above: no definition data writes nothing and reports 0.
        If fs_data Is Nothing Then
            InsertScadTagDef = ret
            Exit Function
        End If

        If i_tbl = True Then
            tbl = "TblScadTagDef"
        Else
            tbl = "ScadTagDef"
        End If
        'SQL文の作成
        buf = "INSERT INTO " & tbl & "("
        ' ID holds the array index of each CSV entry, so one call writes one row per entry under
        ' the same TblID.
        buf = buf & "TblID" & " ,"
        buf = buf & "ID" & " ,"
        buf = buf & "ParamCsv" & ")"

        buf = buf & " VALUES (  "
        buf = buf & "@TblID" & " ,"
        buf = buf & "@ID" & " ,"
        buf = buf & "@ParamCsv" & ")"

        Try
            ' The loop starts at 1, so element 0 of ParamCsv is never written. For an array with
            ' indices 0 to 3, rows get ID 1, 2 and 3. If only element 0 exists, UBound is 0,
            ' nothing is inserted and 0 is returned. If ParamCsv itself is Nothing, UBound throws
            ' and the method returns 10000.
            For i = 1 To UBound(fs_data.ParamCsv)
                'パラメータの設定
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = i_tblID                                  '管理ID
                ' ID comes from the loop counter, not from the data, so rerunning with the same
                ' TblID repeats the same ID values.
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                _command.Parameters.Add("@ParamCsv", DbType.String).Value = fs_data.ParamCsv(i)

                'SQL文の設定
                _command.CommandText = buf

                ' ret is overwritten on every pass, so after a normal finish it reflects only the
                ' last insert.
                ret = _command.ExecuteNonQuery()                                                   'SQLの実行

                If ret > 0 Then
                    ret = 0                                                                 '正常終了
                End If
            Next

        Catch sql_ex As SQLiteException
            ' An exception leaves the loop at once. Rows inserted on earlier passes remain, since
            ' no transaction is opened here.
            ret = sql_ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        ' 0 after every row succeeded; otherwise the code recorded by the exception handler that
        ' stopped the loop.
        InsertScadTagDef = ret
    End Function


End Class
End Namespace
