' Reads and writes estimate-drawing settings records in SQLite through the shared _command field.
' LoadTekkinName fills a rebar-name structure from the first row that matches a TblID, and
' SaveCommon, SaveHariPosName and SaveListFFF each insert one structure as a single row. Every
' method uses the isTbl flag to choose between a "Tbl"-prefixed table and its unprefixed twin, so
' one body of code serves both sets of tables. Each saver clears _command's parameters, binds new
' values, sets CommandText and then executes. All four return an Integer status: 0 for success, a
' SQLite error code, or 10000 for a missing row or a non-SQLite failure, and that last case also
' stores the message in _lastErrorMessage.
Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' Loads the TekNameD10 to TekNameD51 columns of the row whose TblID equals tblId into
    ''' tekkinName. It returns 0 when a row is found, 10000 when there is no row or a non-SQLite
    ''' exception occurs, and the SQLite error code when the query fails.
    ''' </summary>
    Private Function LoadTekkinName(ByVal tblId As Integer, ByRef tekkinName As FileFormat.EstZumenTekkinNamexStructure, ByVal isTbl As Boolean) As Integer

        ' Stays 0 unless the no-row check or one of the Catch blocks sets an error code.
        Dim result As Integer = 0
        Dim sql As String
        Dim whereClause As String
        Dim reader As SQLite.SQLiteDataReader = Nothing
        Dim tableName As String
        Dim found As Boolean = False

        ' tekkinName is replaced before any query runs, so the caller always gets a fresh
        ' structure. On a missing row or an error it keeps its default member values.
        tekkinName = New FileFormat.EstZumenTekkinNamexStructure

        ' With isTbl True the query reads TblEstZumenTekkinName, otherwise EstZumenTekkinName.
        If isTbl Then 'TBLか？
            tableName = "TblEstZumenTekkinName"
        Else
            tableName = "EstZumenTekkinName"
        End If

        ' tblId is an Integer, so concatenating it can only produce digits and a sign. For
        ' example, tblId = 5 with isTbl True gives "Select * FROM TblEstZumenTekkinName WHERE
        ' TblID=5".
        whereClause = " WHERE TblID=" & tblId
        sql = "Select * FROM " & tableName & whereClause
        Try

            ' This reuses the shared command object. Its existing Parameters collection is left as
            ' it is, because this query has no placeholders.
            _command.CommandText = sql                 'SELECT実行

            ' Until the reader is closed, the same connection should not be used for another
            ' command. That is why the reader is closed both here and in Finally.
            reader = _command.ExecuteReader()
            ' Only the first row is read. If several rows share the TblID, every row after the
            ' first is ignored.
            reader.Read()
            ' HasRows tells whether the SELECT returned anything at all. That decides between
            ' filling the structure and returning the NO DATA code.
            If reader.HasRows = True Then
                ' The loop walks every column the table returns. Columns such as TblID, or any
                ' column without a Case below, fall through the Select Case and are ignored.
                For i As Integer = 0 To reader.FieldCount - 1       'フィールド数分ループする
                    ' A NULL column is skipped, so the matching member keeps its default value
                    ' instead of receiving DBNull.
                    If reader.IsDBNull(i) = False Then
                        Dim fieldName As String = reader.GetName(i)      'フィールド名を取得する
                        ' Columns are matched by exact name, not by position. A reordered table
                        ' still loads correctly, but a renamed column would silently stop loading.
                        Select Case fieldName
                            Case "TekNameD10"
                                tekkinName.TekNameD10 = reader.Item("TekNameD10")
                            Case "TekNameD13"
                                tekkinName.TekNameD13 = reader.Item("TekNameD13")
                            Case "TekNameD16"
                                tekkinName.TekNameD16 = reader.Item("TekNameD16")
                            Case "TekNameD19"
                                tekkinName.TekNameD19 = reader.Item("TekNameD19")
                            Case "TekNameD22"
                                tekkinName.TekNameD22 = reader.Item("TekNameD22")
                            Case "TekNameD25"
                                tekkinName.TekNameD25 = reader.Item("TekNameD25")
                            Case "TekNameD29"
                                tekkinName.TekNameD29 = reader.Item("TekNameD29")
                            Case "TekNameD32"
                                tekkinName.TekNameD32 = reader.Item("TekNameD32")
                            Case "TekNameD35"
                                tekkinName.TekNameD35 = reader.Item("TekNameD35")
                            Case "TekNameD38"
                                tekkinName.TekNameD38 = reader.Item("TekNameD38")
                            Case "TekNameD41"
                                tekkinName.TekNameD41 = reader.Item("TekNameD41")
                            Case "TekNameD51"
                                tekkinName.TekNameD51 = reader.Item("TekNameD51")
                        End Select
                    End If
                Next
                ' found is set only after a row was present. A row whose every TekName column is
                ' NULL still counts as found and returns 0.
                found = True
            End If

            ' The normal-path close. Finally checks IsClosed, so closing twice does no harm.
            reader.Close()
            ' An empty result is reported as 10000, the same value used for non-SQLite exceptions.
            ' Callers can tell the two apart only through _lastErrorMessage.
            If found = False Then
                result = 10000 'NO DATA
            End If
        Catch dExcept As SQLite.SQLiteException
            ' If an exception is thrown after ExecuteReader, the Finally block below closes the reader.
            result = dExcept.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions record a message. A SQLiteException returns its ErrorCode
            ' and leaves _lastErrorMessage unchanged.
            _lastErrorMessage = ex.Message
            result = 10000
        Finally
            ' The reader can still be Nothing here if ExecuteReader itself threw, so it is checked
            ' before IsClosed is used.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If
        End Try
        ' 0 means tekkinName holds the row's values. Any other value means tekkinName holds
        ' defaults.
        Return result

    End Function


    '==============================================================================
    '   機能： 見積図　概要情報　データの書込み　概要情報については１レコード　固定
    '
    '   引数： tblId :共通項目ID
    '
    '   戻値： 0: 正常
    '         それ以外：エラーコード
    '
    '       ***  FFF　***
    '   履歴： 2016.08.16　データベース初版
    '
    '==============================================================================
    Private Function SaveCommon(ByVal tblId As Integer, ByVal common As FileFormat.EstZumenCommonxStructure, ByVal isTbl As Boolean) As Integer

        ' result is assigned on both branches below before it is returned.
        Dim result As Integer
        ' count first holds the row count from ExecuteNonQuery and is then overwritten with the
        ' status code. When common is Nothing, its initial 0 becomes the return value.
        Dim count As Integer = 0

        Dim sql As String
        Dim tableName As String


        ' isTbl picks TblEstZumenCommon or EstZumenCommon. Both tables must have the seventeen
        ' columns listed below.
        If isTbl Then
            tableName = "TblEstZumenCommon"
        Else
            tableName = "EstZumenCommon"
        End If

        ' A Nothing structure is not an error. The method writes nothing and returns 0.
        If common Is Nothing Then
            result = count
        Else

            '--- SQL作成（汎用）
            sql = "INSERT INTO " & tableName & "("

            '--------------------- Common 部分
            sql &= "TblID,"              '--- ID
            ' The column list and the VALUES list are matched by position. A new column needs an
            ' entry here, a placeholder in VALUES at the same position, and a Parameters.Add with
            ' the same placeholder name.
            sql &= "TitleOnOff,"         'タイトルON / OFF  0:なし 1:あり
            sql &= "TitleHeight,"        '以降ふりがな部分
            sql &= "TitleAki,"
            sql &= "TitleScaleAki,"
            sql &= "SunpoAki,"
            sql &= "SunpoLength,"
            sql &= "SunpoSpace,"
            sql &= "TumeOnOff,"
            sql &= "ListFormHOOP,"
            sql &= "ListFormSTP,"
            sql &= "BDsepOnOff,"
            sql &= "KozaiMark1,"
            sql &= "KozaiMark2,"
            sql &= "KozaiMark3,"
            sql &= "KozaiMark4,"
            sql &= "KozaiMark5,"
            sql &= "KozaiMark6)"
            ' Only table and column names are concatenated into the SQL. Every value goes through
            ' a named parameter.
            sql &= " VALUES (  "
            ' Each placeholder name must match a Parameters.Add name below exactly, or the INSERT
            ' fails or binds nothing for that column.
            sql &= "@TblID,"
            sql &= "@TitleOnOff,"        'タイトルON / OFF  0:なし 1:あり
            sql &= "@TitleHeight,"       '以降ふりがな部分
            sql &= "@TitleAki,"
            sql &= "@TitleScaleAki,"
            sql &= "@SunpoAki,"
            sql &= "@SunpoLength,"
            sql &= "@SunpoSpace,"
            sql &= "@TumeOnOff,"
            sql &= "@ListFormHOOP,"
            sql &= "@ListFormSTP,"
            sql &= "@BDsepOnOff,"
            sql &= "@KozaiMark1,"
            sql &= "@KozaiMark2,"
            sql &= "@KozaiMark3,"
            sql &= "@KozaiMark4,"
            sql &= "@KozaiMark5,"
            sql &= "@KozaiMark6)"

            ' Any exception from binding or executing is converted into a return code, so this
            ' method never throws to its caller.
            Try

                ' _command is shared by every method in the class. Clearing first removes the
                ' parameters left by the previous save, which could otherwise collide with the
                ' names added here.
                _command.Parameters.Clear()
                ' tblId is bound as Int16, while it is concatenated as a full Integer in
                ' LoadTekkinName.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tblId            'ID

                '--------------- データ構造配列データ設定
                _command.Parameters.Add("@TitleOnOff", DbType.Int16).Value = common.TitleOnOff            'タイトルON / OFF  0:なし 1:あり
                ' The title and dimension spacing values are bound as Double, and the on/off flags
                ' above and below as Int16.
                _command.Parameters.Add("@TitleHeight", DbType.Double).Value = common.TitleHeight         '以降ふりがな部分
                _command.Parameters.Add("@TitleAki", DbType.Double).Value = common.TitleAki
                _command.Parameters.Add("@TitleScaleAki", DbType.Double).Value = common.TitleScaleAki
                _command.Parameters.Add("@SunpoAki", DbType.Double).Value = common.SunpoAki
                _command.Parameters.Add("@SunpoLength", DbType.Double).Value = common.SunpoLength
                _command.Parameters.Add("@SunpoSpace", DbType.Double).Value = common.SunpoSpace
                _command.Parameters.Add("@TumeOnOff", DbType.Int16).Value = common.TumeOnOff              '詰め表示
                _command.Parameters.Add("@ListFormHOOP", DbType.Int16).Value = common.ListFormHOOP        'リスト表外径 ON / OFF
                _command.Parameters.Add("@ListFormSTP", DbType.Int16).Value = common.ListFormSTP          'リスト表継ぎ手　ON / OFF
                _command.Parameters.Add("@BDsepOnOff", DbType.Int16).Value = common.BDsepOnOff            '分離線 ON / OFF
                ' The six KozaiMark strings are bound as text exactly as they are in the
                ' structure.
                _command.Parameters.Add("@KozaiMark1", DbType.String).Value = common.KozaiMark1           '吹き出し記号
                _command.Parameters.Add("@KozaiMark2", DbType.String).Value = common.KozaiMark2
                _command.Parameters.Add("@KozaiMark3", DbType.String).Value = common.KozaiMark3
                _command.Parameters.Add("@KozaiMark4", DbType.String).Value = common.KozaiMark4
                _command.Parameters.Add("@KozaiMark5", DbType.String).Value = common.KozaiMark5
                _command.Parameters.Add("@KozaiMark6", DbType.String).Value = common.KozaiMark6           '吹き出し記号

                ' CommandText is set only after every parameter is bound. It overwrites whatever
                ' SQL the shared command held before.
                _command.CommandText = sql                 'INSERT実行
                ' For a successful single-row INSERT, ExecuteNonQuery returns 1, the number of
                ' rows inserted.
                count = _command.ExecuteNonQuery()      'INSERT実行
                ' A positive row count is mapped to the success code 0, so 1 becomes 0. A SQLite
                ' failure does not reach this line, because it arrives as an exception.
                If count > 0 Then count = 0

            Catch dExcept As SQLite.SQLiteException
                ' The SQLite error code is returned as it is. It is nonzero, so callers can keep
                ' treating anything but 0 as failure.
                count = dExcept.ErrorCode
            Catch ex As Exception
                ' Non-SQLite failures share the fixed code 10000 and leave their text in
                ' _lastErrorMessage for the caller.
                _lastErrorMessage = ex.Message
                count = 10000
            End Try
            ' At this point count holds either 0 or an error code, never a row count.
            result = count
        End If
        ' Returns 0 for success or for a Nothing input, otherwise the error code.
        Return result

    End Function

    '==============================================================================
    '   機能： 見積図　部材・継手・芯照合ずらし位置データの書込み
    '
    '   引数： tblId :項目ID
    '
    '   戻値： 0: 正常
    '         それ以外：エラーコード
    '
    '       ***  FFF　***
    '   履歴： 2016.08.16　データベース初版
    '
    '==============================================================================
    Private Function SaveHariPosName(ByVal tblId As Integer, ByVal hariPosName As FileFormat.EstZumenHariPosNamexStructure, ByVal isTbl As Boolean) As Integer

        ' Follows the same status convention as SaveCommon: 0 on success or on Nothing input,
        ' otherwise an error code.
        Dim result As Integer
        ' Starts at 0 so that a Nothing hariPosName returns success without touching the database.
        Dim count As Integer = 0

        Dim sql As String
        Dim tableName As String


        ' isTbl picks TblEstZumenHariPosName or EstZumenHariPosName, and both tables must have
        ' these seventeen columns.
        If isTbl Then
            tableName = "TblEstZumenHariPosName"
        Else
            tableName = "EstZumenHariPosName"
        End If

        ' A Nothing structure skips the INSERT and returns 0.
        If hariPosName Is Nothing Then
            result = count
        Else

            '--- SQL作成（汎用）
            sql = "INSERT INTO " & tableName & "("

            '--------------------- Common 部分
            sql &= "TblID,"              '--- ID
            ' The short column names are stored as they stand. The binding block below maps each
            ' one to a longer-named structure member, for example column A takes FullSectionLabel.
            sql &= "A,"                  'A  TEXT,　記号
            sql &= "E2,"                 'E2  TEXT,　記号
            sql &= "C2,"                 'C2  TEXT,　記号
            sql &= "LL,"                 'LL TEXT,　記号
            sql &= "CR,"                 'CR TEXT,　記号
            sql &= "LC,"                 'LC TEXT,　記号
            sql &= "RR,"                 'RR TEXT,　記号
            sql &= "CantiBase,"          'CantiBase  TEXT,　記号
            sql &= "CantiTip,"           'CantiTip  TEXT,　記号
            sql &= "L3,"                 'L3 TEXT,　記号
            sql &= "C3,"                 'C3 TEXT,　記号
            sql &= "R3,"                 'R3 TEXT,　記号
            sql &= "OciO,"               'OciO TEXT,　記号
            sql &= "OciC,"               'OciC TEXT,　記号
            sql &= "OciI,"               'OciI TEXT,　記号
            ' Dan3TanbuType is the only integer column in this table. Every other column after
            ' TblID is text.
            sql &= "Dan3TanbuType)"      'Dan3TanbuType INTEGER　'段数表示  0:１段目と３段目の小口が同図 1:2段目と3段目が同図
            ' The placeholders below must keep the same order as the column list above.
            sql &= " VALUES (  "
            sql &= "@TblID,"
            sql &= "@A,"
            sql &= "@E2,"
            sql &= "@C2,"
            sql &= "@LL,"
            sql &= "@CR,"
            sql &= "@LC,"
            sql &= "@RR,"
            sql &= "@CantiBase,"
            sql &= "@CantiTip,"
            sql &= "@L3,"
            sql &= "@C3,"
            sql &= "@R3,"
            sql &= "@OciO,"
            sql &= "@OciC,"
            sql &= "@OciI,"
            sql &= "@Dan3TanbuType)"

            ' Any exception is caught and turned into a return code, matching the other savers.
            Try

                ' This removes the previous caller's parameters from the shared command before new
                ' values are bound.
                _command.Parameters.Clear()
                ' The same tblId is used as the row key across all these tables. This is the value
                ' LoadTekkinName filters on in its own table.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tblId            'ID

                '--------------- 部材・継手・芯照合ずらし位置データ設定
                _command.Parameters.Add("@A", DbType.String).Value = hariPosName.FullSectionLabel          'A  TEXT　記号
                ' The column name and the member name differ here: E2 is filled from EndLabel.
                ' Renaming either side means editing this line too.
                _command.Parameters.Add("@E2", DbType.String).Value = hariPosName.EndLabel                 'E2  TEXT　記号
                _command.Parameters.Add("@C2", DbType.String).Value = hariPosName.CenterLabel              'C2  TEXT　記号
                _command.Parameters.Add("@LL", DbType.String).Value = hariPosName.LeftEndLabel             'LL TEXT　記号
                _command.Parameters.Add("@CR", DbType.String).Value = hariPosName.CenterRightLabel         'CR TEXT　記号
                _command.Parameters.Add("@LC", DbType.String).Value = hariPosName.LeftCenterLabel          'LC TEXT　記号
                _command.Parameters.Add("@RR", DbType.String).Value = hariPosName.RightEndLabel            'RR TEXT　記号
                ' CantiBase and CantiTip are the only text columns whose names match their
                ' members.
                _command.Parameters.Add("@CantiBase", DbType.String).Value = hariPosName.CantiBase         'CantiBase  TEXT　記号
                _command.Parameters.Add("@CantiTip", DbType.String).Value = hariPosName.CantiTip           'CantiTip  TEXT　記号
                _command.Parameters.Add("@L3", DbType.String).Value = hariPosName.Span3LeftLabel           'L3 TEXT　記号
                _command.Parameters.Add("@C3", DbType.String).Value = hariPosName.Span3CenterLabel         'C3 TEXT　記号
                _command.Parameters.Add("@R3", DbType.String).Value = hariPosName.Span3RightLabel          'R3 TEXT　記号
                ' The three Oci columns take OuterEndLabel, MiddleLabel and InnerEndLabel, in that
                ' order.
                _command.Parameters.Add("@OciO", DbType.String).Value = hariPosName.OuterEndLabel          'OciO TEXT　記号
                _command.Parameters.Add("@OciC", DbType.String).Value = hariPosName.MiddleLabel            'OciC TEXT　記号
                _command.Parameters.Add("@OciI", DbType.String).Value = hariPosName.InnerEndLabel          'OciI TEXT　記号
                ' Dan3TanbuType is bound as Int16, matching its INTEGER column.
                _command.Parameters.Add("@Dan3TanbuType", DbType.Int16).Value = hariPosName.Dan3TanbuType    'Dan3TanbuType INTEGER　'段数表示  0:１段目と３段目の小口が同図 1:2段目と3段目が同図


                ' CommandText is set after binding, so the shared command never runs this SQL with
                ' a stale parameter set.
                _command.CommandText = sql                 'INSERT実行
                ' For a successful INSERT of one row this returns 1.
                count = _command.ExecuteNonQuery()      'INSERT実行
                ' A row count of 1 becomes 0, which is the success code the caller checks for.
                If count > 0 Then count = 0

            Catch dExcept As SQLite.SQLiteException
                ' SQLite failures return their own nonzero error code and leave _lastErrorMessage
                ' unchanged.
                count = dExcept.ErrorCode
            Catch ex As Exception
                ' Only this branch records a message, alongside the fixed code 10000.
                _lastErrorMessage = ex.Message
                count = 10000
            End Try
            ' count now holds only 0 or an error code.
            result = count
        End If
        ' Returns 0 for success or for a Nothing input, otherwise the error code.
        Return result

    End Function


    '==============================================================================
    '   機能： 見積図　集計表詳細　ＦＦＦデータの書込み
    '
    '   引数： tblId :共通項目ID
    '
    '   戻値： 0: 正常
    '         それ以外：エラーコード
    '
    '       ***  FFF　***
    '   履歴： 2016.08.16　データベース初版
    '
    '==============================================================================
    Private Function SaveListFFF(ByVal tblId As Integer, ByVal listFFF As FileFormat.EstZumenListFFFxStructure, ByVal isTbl As Boolean) As Integer

        ' Uses the same status convention as the other savers.
        Dim result As Integer
        ' Its initial 0 is returned unchanged when listFFF is Nothing.
        Dim count As Integer = 0

        Dim sql As String
        Dim tableName As String


        ' isTbl picks TblEstZumenListFFF or EstZumenListFFF. Both must have the forty-four columns
        ' listed below.
        If isTbl Then
            tableName = "TblEstZumenListFFF"
        Else
            tableName = "EstZumenListFFF"
        End If

        ' A Nothing structure writes no row and returns 0.
        If listFFF Is Nothing Then
            result = count
        Else

            '--- SQL作成（汎用）
            sql = "INSERT INTO " & tableName & "("

            '--------------------- Common 部分
            sql &= "TblID,"              '--- ID
            ' This is the longest INSERT in the file. The column list, the VALUES list and the
            ' Parameters.Add calls must all name the same forty-four fields, with the two SQL
            ' lists kept in the same order.
            sql &= "Title,"              'タイトル  TEXT
            sql &= "Scale,"              'スケール  REAL
            ' The Kiso groups 0, 1 and 2 repeat one pattern of six columns each: an upper on/off
            ' flag and length, a main on/off flag and length, then a hook type and hook length.
            sql &= "TunagiOnOff,"       '尺モジュール継手 0:なし 1:あり
            sql &= "TunagiKEI,"          '継手径
            sql &= "TunagiPitch,"        '継手位置
            sql &= "Kiso0UOnOff,"        '上階基準心ＯＮ／ＯＦＦ
            sql &= "Kiso0ULength,"      '上階基準心長さ
            sql &= "Kiso0DOnOff,"        '主体基準心ＯＮ／ＯＦＦ
            sql &= "Kiso0DLength,"      '主体基準心長さ
            sql &= "Kiso0DHookType,"    '基準心折返し方向 0:なし 1:左折り返し 2:右折り返し
            sql &= "Kiso0DHookLength,"  '基準心折返し尺
            sql &= "Kiso1UOnOff,"        '上階中間心1ＯＮ／ＯＦＦ
            sql &= "Kiso1ULength,"      '上階中間心1長さ
            sql &= "Kiso1DOnOff,"        '主体中間心1ＯＮ／ＯＦＦ
            sql &= "Kiso1DLength,"      '主体中間心1長さ
            sql &= "Kiso1DHookType,"    '中間心1折返し方向 0:なし 1:左折り返し 2:右折り返し
            sql &= "Kiso1DHookLength,"  '中間心1折返し尺
            sql &= "Kiso2UOnOff,"        '上階中間心2ＯＮ／ＯＦＦ
            sql &= "Kiso2ULength,"      '上階中間心2長さ
            sql &= "Kiso2DOnOff,"        '主体中間心2ＯＮ／ＯＦＦ
            sql &= "Kiso2DLength,"      '主体中間心2長さ
            sql &= "Kiso2DHookType,"    '中間心2折返し方向 0:なし 1:左折り返し 2:右折り返し
            sql &= "Kiso2DHookLength,"  '中間心2折返し尺
            sql &= "FoundColLength,"    '柱間隔寸法
            sql &= "FoundDeLength,"     '通り芯からフーチング端寸法
            sql &= "KuiLength,"          'クイ長さ
            ' There are two frame widths but three frame heights.
            sql &= "WakuWidth1,"         '一段目の枠幅    REAL
            sql &= "WakuWidth2,"         '二段目の枠幅    REAL
            sql &= "WakuHeight1,"        '一段目の枠高    REAL
            sql &= "WakuHeight2,"        '二段目の枠高    REAL
            sql &= "WakuHeight3,"        '三段目の枠高    REAL
            sql &= "ItemText1,"          '項目の中の文字列　TEXT
            sql &= "ItemText2,"          '項目の中の文字列　TEXT
            sql &= "ItemText3,"          '項目の中の文字列　TEXT
            sql &= "ItemText4,"          '項目の中の文字列　TEXT
            sql &= "ItemText5,"          '項目の中の文字列　TEXT
            sql &= "ItemText6,"          '項目の中の文字列　TEXT
            sql &= "ItemText7,"          '項目の中の文字列　TEXT
            ' The ItemText1 to ItemText8 columns are all text.
            sql &= "ItemText8,"
            sql &= "WakuOnOff,"          '枠表示　ＯＮ／ＯＦＦオプション
            sql &= "ComOnOff4,"         '部品表示　ＯＮ／ＯＦＦオプションカラム
            sql &= "DanOnOff1,"          '段______の  ＯＮ／ＯＦＦオプションカラム
            sql &= "DanOnOff2)"          '段______の  ＯＮ／ＯＦＦオプションカラム
            ' Each placeholder below pairs with the column at the same position above.
            sql &= " VALUES (  "
            sql &= "@TblID,"
            sql &= "@Title,"
            sql &= "@Scale,"
            sql &= "@TunagiOnOff,"
            sql &= "@TunagiKEI,"
            sql &= "@TunagiPitch,"
            sql &= "@Kiso0UOnOff,"
            sql &= "@Kiso0ULength,"
            sql &= "@Kiso0DOnOff,"
            sql &= "@Kiso0DLength,"
            sql &= "@Kiso0DHookType,"
            sql &= "@Kiso0DHookLength,"
            sql &= "@Kiso1UOnOff,"
            sql &= "@Kiso1ULength,"
            sql &= "@Kiso1DOnOff,"
            sql &= "@Kiso1DLength,"
            sql &= "@Kiso1DHookType,"
            sql &= "@Kiso1DHookLength,"
            sql &= "@Kiso2UOnOff,"
            sql &= "@Kiso2ULength,"
            sql &= "@Kiso2DOnOff,"
            sql &= "@Kiso2DLength,"
            sql &= "@Kiso2DHookType,"
            sql &= "@Kiso2DHookLength,"
            sql &= "@FoundColLength,"
            sql &= "@FoundDeLength,"
            sql &= "@KuiLength,"
            sql &= "@WakuWidth1,"
            sql &= "@WakuWidth2,"
            sql &= "@WakuHeight1,"
            sql &= "@WakuHeight2,"
            sql &= "@WakuHeight3,"
            sql &= "@ItemText1,"
            sql &= "@ItemText2,"
            sql &= "@ItemText3,"
            sql &= "@ItemText4,"
            sql &= "@ItemText5,"
            sql &= "@ItemText6,"
            sql &= "@ItemText7,"
            sql &= "@ItemText8,"
            sql &= "@WakuOnOff,"
            sql &= "@ComOnOff4,"
            sql &= "@DanOnOff1,"
            sql &= "@DanOnOff2)"

            ' Failures are converted to return codes, so a caller saving several tables must check
            ' each result itself.
            Try

                ' This prevents parameters left by the previous save on the shared command from
                ' mixing with the forty-four bound here.
                _command.Parameters.Clear()
                ' tblId is the key shared with the Common and HariPosName rows of the same record.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tblId            'ID

                '--------------- 見積図　集計表詳細　ＦＦＦデータ設定
                _command.Parameters.Add("@Title", DbType.String).Value = listFFF.Title                            'タイトル  TEXT
                ' Scale and every length or size value are bound as Double. The on/off flags and
                ' hook types are bound as Int16.
                _command.Parameters.Add("@Scale", DbType.Double).Value = listFFF.Scale                            'スケール  REAL
                _command.Parameters.Add("@TunagiOnOff", DbType.Int16).Value = listFFF.TunagiOnOff                 '尺モジュール継手 0:なし 1:あり
                ' TunagiKEI is bound as text, not as a number.
                _command.Parameters.Add("@TunagiKEI", DbType.String).Value = listFFF.TunagiKEI                    '継手径
                _command.Parameters.Add("@TunagiPitch", DbType.Double).Value = listFFF.TunagiPitch                  '継手位置
                _command.Parameters.Add("@Kiso0UOnOff", DbType.Int16).Value = listFFF.Kiso0UOnOff                '上階基準心ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso0ULength", DbType.Double).Value = listFFF.Kiso0ULength              '上階基準心長さ
                _command.Parameters.Add("@Kiso0DOnOff", DbType.Int16).Value = listFFF.Kiso0DOnOff                '主体基準心ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso0DLength", DbType.Double).Value = listFFF.Kiso0DLength              '主体基準心長さ
                ' The hook type is stored as a small integer. Going by the column comment, 0 means
                ' none, 1 means left and 2 means right.
                _command.Parameters.Add("@Kiso0DHookType", DbType.Int16).Value = listFFF.Kiso0DHookType          '基準心折返し方向 0:なし 1:左折り返し 2:右折り返し
                _command.Parameters.Add("@Kiso0DHookLength", DbType.Double).Value = listFFF.Kiso0DHookLength      '基準心折返し尺
                _command.Parameters.Add("@Kiso1UOnOff", DbType.Int16).Value = listFFF.Kiso1UOnOff                '上階中間心1ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso1ULength", DbType.Double).Value = listFFF.Kiso1ULength              '上階中間心1長さ
                _command.Parameters.Add("@Kiso1DOnOff", DbType.Int16).Value = listFFF.Kiso1DOnOff                '主体中間心1ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso1DLength", DbType.Double).Value = listFFF.Kiso1DLength              '主体中間心1長さ
                _command.Parameters.Add("@Kiso1DHookType", DbType.Int16).Value = listFFF.Kiso1DHookType          '中間心1折返し方向 0:なし 1:左折り返し 2:右折り返し
                _command.Parameters.Add("@Kiso1DHookLength", DbType.Double).Value = listFFF.Kiso1DHookLength      '中間心1折返し尺
                _command.Parameters.Add("@Kiso2UOnOff", DbType.Int16).Value = listFFF.Kiso2UOnOff                '上階中間心2ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso2ULength", DbType.Double).Value = listFFF.Kiso2ULength              '上階中間心2長さ
                _command.Parameters.Add("@Kiso2DOnOff", DbType.Int16).Value = listFFF.Kiso2DOnOff                '主体中間心2ＯＮ／ＯＦＦ
                _command.Parameters.Add("@Kiso2DLength", DbType.Double).Value = listFFF.Kiso2DLength              '主体中間心2長さ
                _command.Parameters.Add("@Kiso2DHookType", DbType.Int16).Value = listFFF.Kiso2DHookType          '中間心2折返し方向 0:なし 1:左折り返し 2:右折り返し
                _command.Parameters.Add("@Kiso2DHookLength", DbType.Double).Value = listFFF.Kiso2DHookLength      '中間心2折返し尺
                ' The foundation column spacing, the distance from grid line to footing edge, and
                ' the pile length are all bound as Double.
                _command.Parameters.Add("@FoundColLength", DbType.Double).Value = listFFF.FoundColLength            '柱間隔寸法
                _command.Parameters.Add("@FoundDeLength", DbType.Double).Value = listFFF.FoundDeLength              '通り芯からフーチング端寸法
                _command.Parameters.Add("@KuiLength", DbType.Double).Value = listFFF.KuiLength                    'クイ長さ
                ' The frame widths and heights are bound in the same order as their columns,
                ' although named binding does not depend on this order.
                _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = listFFF.WakuWidth1              '一段目の枠幅    REAL
                _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = listFFF.WakuWidth2              '二段目の枠幅    REAL
                _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = listFFF.WakuHeight1            '一段目の枠高    REAL
                _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = listFFF.WakuHeight2            '二段目の枠高    REAL
                _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = listFFF.WakuHeight3            '三段目の枠高    REAL
                ' The ItemText strings are bound without any change.
                _command.Parameters.Add("@ItemText1", DbType.String).Value = listFFF.ItemText1                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText2", DbType.String).Value = listFFF.ItemText2                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText3", DbType.String).Value = listFFF.ItemText3                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText4", DbType.String).Value = listFFF.ItemText4                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText5", DbType.String).Value = listFFF.ItemText5                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText6", DbType.String).Value = listFFF.ItemText6                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText7", DbType.String).Value = listFFF.ItemText7                  '項目の中の文字列　TEXT
                _command.Parameters.Add("@ItemText8", DbType.String).Value = listFFF.ItemText8
                ' These four flags close the column list, and each is bound as Int16.
                _command.Parameters.Add("@WakuOnOff", DbType.Int16).Value = listFFF.WakuOnOff                     '枠表示　ＯＮ／ＯＦＦオプション
                _command.Parameters.Add("@ComOnOff4", DbType.Int16).Value = listFFF.ComOnOff4                    '部品表示　ＯＮ／ＯＦＦオプションカラム
                _command.Parameters.Add("@DanOnOff1", DbType.Int16).Value = listFFF.DanOnOff1                     '段______の  ＯＮ／ＯＦＦオプションカラム
                _command.Parameters.Add("@DanOnOff2", DbType.Int16).Value = listFFF.DanOnOff2                     '段______の  ＯＮ／ＯＦＦオプションカラム

                ' CommandText is assigned only after all forty-four parameters exist.
                _command.CommandText = sql                 'INSERT実行
                ' For a one-row INSERT this returns 1.
                count = _command.ExecuteNonQuery()      'INSERT実行
                ' The row count is mapped to 0, so callers see the same success code as from the
                ' other savers.
                If count > 0 Then count = 0

            Catch dExcept As SQLite.SQLiteException
                ' A SQLite failure returns its error code, for example when the table is missing
                ' or a column name does not match.
                count = dExcept.ErrorCode
            Catch ex As Exception
                ' Any other failure stores its message and returns 10000.
                _lastErrorMessage = ex.Message
                count = 10000
            End Try
            ' count now holds either 0 or an error code.
            result = count
        End If
        ' Returns 0 for success or for a Nothing input, otherwise the error code.
        Return result

    End Function

End Class
End Namespace
