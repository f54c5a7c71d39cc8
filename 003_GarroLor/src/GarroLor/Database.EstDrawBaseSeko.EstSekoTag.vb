' Loads and saves two groups of settings in SQLite through the shared Database connection: a base
' list whose rows each own two drawing lists, and a tag control list whose rows each own six tag
' records. The ...All readers count the control rows, fill a 1-based array, and then fetch each
' row's children by its stored TblID. The single readers pick the first row whose UseFlag is '1'.
' The writers insert control rows with TblID equal to the array index and insert the children
' under that same ID, which is what lets the readers find them again. SystemFlag switches to the
' Tbl-prefixed table names and to the system table file, AutoAccess decides whether each call
' opens and closes the connection itself, and failures return a nonzero code, clear _succeeded
' and, on reads, hand back defaults.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '***********************************************************************************
    '枠情報（基礎）
    '***********************************************************************************
    Public Function ReadEstDrawBaseSekoAll(ByRef EstDrawBaseSeko() As FileFormat.EstDrawBaseSekoCtrlxStructure,
                                 Optional SystemFlag As Boolean = False) As Integer
        Dim i As Integer
        Dim ret As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader
        Dim TableName As String
        Dim TableCount As Integer
        ' The default array is fetched before any database work so that every failure path can
        ' return it whole.
        Dim DefEstDrawBaseSeko() As FileFormat.EstDrawBaseSekoCtrlxStructure

        'デフォルト値の取得
        DefEstDrawBaseSeko = DefaultDataSet.SetDefaultEstDrawBaseSeko()

        '枠情報の取得
        ReDim EstDrawBaseSeko(0)

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstDrawBaseSeko"
        Else
            TableName = "EstDrawBaseSeko"
        End If

        ' With SystemFlag set, DBname is switched to BasicTool.TableFile unless it already names a
        ' .sirSys file. The assignment is not undone before returning, so calls made afterwards
        ' see the switched name.
        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        'レコード数取得
        TableCount = GetRecordNumber(TableName, "")
        ' Any count below 1 returns the default array with code 0. An empty table is therefore not
        ' an error here, unlike the case further down where the SELECT yields no rows.
        If TableCount < 1 Then
            '該当テーブルにレコードがない場合は、デフォルト値を返す

            'Accessクローズ
            If Me.AutoAccess Then Close()

            'デフォルトをセットして終了
            EstDrawBaseSeko = DefEstDrawBaseSeko
            Return 0
        End If
        ' Slot 0 is left unused and rows go into 1..TableCount. For example, a count of 3 makes
        ' slots 0 to 3 and fills 1, 2 and 3 with new structures.
        ReDim EstDrawBaseSeko(TableCount)
        For i = 1 To TableCount
            EstDrawBaseSeko(i) = New FileFormat.EstDrawBaseSekoCtrlxStructure
        Next

        sqlstr = "Select * FROM " & TableName

        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader

            ' TableCount is reused as the row cursor. If the SELECT returns more rows than were
            ' counted, the next index passes the array bound, and the general Catch turns that
            ' into 10000.
            TableCount = 0
            Do While True
                If Not reader.Read() Then
                    Exit Do
                End If
                TableCount = TableCount + 1
                ' Columns are matched by name, so their order does not matter and columns without
                ' a Case are skipped. NULL columns keep the values of the freshly created
                ' structure.
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TblID"
                                EstDrawBaseSeko(TableCount).TblID = CType(reader("TblID"), Integer)
                            Case "TableName"
                                EstDrawBaseSeko(TableCount).TableName = CType(reader("TableName"), String)
                            Case "UseFlag"
                                EstDrawBaseSeko(TableCount).UseFlag = CType(reader("UseFlag"), String)
                            Case "TableVersion"
                                EstDrawBaseSeko(TableCount).TableVersion = CType(reader("TableVersion"), Integer)
                        End Select
                    End If
                Next
            Loop
            reader.Close()

            ' A positive count followed by no rows from the SELECT is treated as a failure.
            If TableCount = 0 Then
                ret = 10000
            Else
                ret = 0
                For i = 1 To TableCount
                    ' Child lists are looked up by the stored TblID, which the write methods set
                    ' to the array index. A call is made only while ret is still 0, so ret keeps
                    ' the first failure.
                    If ret = 0 Then ret = ReadDrawList(EstDrawBaseSeko(i).TblID, EstDrawBaseSeko(i).DrawBaseSekoFuse, "SekoFusezu", SystemFlag)
                    If ret = 0 Then ret = ReadDrawList(EstDrawBaseSeko(i).TblID, EstDrawBaseSeko(i).DrawBaseSekoDanmen, "SekoDanmenzu", SystemFlag)
                Next
            End If

        Catch sqlEx As SQLiteException
            ' SQLite errors return the library's own error code. Any other exception returns 10000
            ' and leaves its message in _lastErrorMessage.
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        Finally
            ' The reader can still be open here if an exception was thrown between ExecuteReader
            ' and the explicit Close.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If
        End Try

        ' On any failure the caller gets the whole default array rather than a partly filled one,
        ' and _succeeded is cleared. On success _succeeded is not touched here.
        If ret <> 0 Then
            EstDrawBaseSeko = DefEstDrawBaseSeko
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        Return ret
    End Function

    ''' <summary>
    ''' Loads only the first row whose UseFlag is '1' and takes its TblID. It then fills that one
    ''' structure's two drawing lists; the row's other columns are not copied.
    ''' </summary>
    Public Function ReadEstDrawBaseSeko(ByRef EstDrawBaseSeko As FileFormat.EstDrawBaseSekoCtrlxStructure,
                                  Optional SystemFlag As Boolean = False) As Integer
        Dim ret As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader
        Dim TableName As String
        Dim TableID As Integer = 0
        Dim TableFind As Boolean = False
        Dim DefEstDrawBaseSeko() As FileFormat.EstDrawBaseSekoCtrlxStructure

        'デフォルト値の取得
        DefEstDrawBaseSeko = DefaultDataSet.SetDefaultEstDrawBaseSeko()

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstDrawBaseSeko"
        Else
            TableName = "EstDrawBaseSeko"
        End If

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        sqlstr = "Select * FROM " & TableName
        sqlstr &= " WHERE UseFlag='1'"

        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader

            ' Read is called once, so only the first matching row is used. HasRows is true
            ' whenever the query matched anything.
            reader.Read()
            If reader.HasRows Then
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TblID"
                                TableID = CType(reader("TblID"), Integer)
                        End Select
                    End If
                Next
                EstDrawBaseSeko.TblID = TableID
                TableFind = True
            End If
            reader.Close()

            ' A missing active row gives 10000, and so does a TblID of 0, which a NULL TblID also
            ' leaves. The writers number rows from 1, so 0 never comes from them.
            If TableFind = False Or TableID = 0 Then
                ret = 10000
            Else
                ret = ReadDrawList(TableID, EstDrawBaseSeko.DrawBaseSekoFuse, "SekoFusezu", SystemFlag)
                If ret = 0 Then ret = ReadDrawList(TableID, EstDrawBaseSeko.DrawBaseSekoDanmen, "SekoDanmenzu", SystemFlag)
            End If

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            ' Element 1 of the default array replaces the whole structure, including the TblID set
            ' above.
            EstDrawBaseSeko = DefEstDrawBaseSeko(1)
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        Return ret
    End Function

    ''' <summary>
    ''' Inserts each element from index 1 up as a new control row plus its two drawing lists.
    ''' Element 0 is ignored, and no existing rows are removed here.
    ''' </summary>
    Public Function WriteEstDrawBaseSekoAll(ByRef EstDrawBaseSeko() As FileFormat.EstDrawBaseSekoCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim ret As Integer = 0
        Dim sqlstr As String
        Dim TableName As String
        Dim i As Integer

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstDrawBaseSeko"
        Else
            TableName = "EstDrawBaseSeko"
        End If

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        ' Nothing, or an array holding only slot 0, writes nothing and returns 0. EnsureTables is
        ' not reached in that case.
        If EstDrawBaseSeko Is Nothing OrElse UBound(EstDrawBaseSeko) < 1 Then
            '書き込むデータがなかった場合

            'Accessクローズ
            If Me.AutoAccess Then Close()

            Return ret
        End If

        'テーブルを作成する
        EnsureTables(SystemFlag, "Seko")

        'テーブルに書き込む
        sqlstr = "INSERT INTO " & TableName & "("
        sqlstr &= "TblID,"               'テーブルID
        sqlstr &= "TableName,"           'テーブル名
        sqlstr &= "UseFlag,"             '使用中フラグ
        sqlstr &= "TableVersion)"

        sqlstr &= " VALUES (  "
        sqlstr &= "@TblID,"
        sqlstr &= "@TableName,"
        sqlstr &= "@UseFlag,"
        sqlstr &= "@TableVersion)"
        Try
            For i = 1 To UBound(EstDrawBaseSeko)
                _command.Parameters.Clear()
                ' TblID is the array index, not the element's own TblID, and the child lists below
                ' are keyed the same way. For example, element 2 is stored as TblID 2 whatever
                ' TblID it held.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = EstDrawBaseSeko(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstDrawBaseSeko(i).UseFlag
                ' TableVersion is always written as 2, whatever the element holds.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 2
                _command.CommandText = sqlstr
                ret = _command.ExecuteNonQuery()
                ' A positive affected-row count is reset to 0. The value that decides success for
                ' this element is then overwritten by the child inserts that follow.
                If ret > 0 Then
                    ret = 0
                End If
                ret = InsertDrawList(i, EstDrawBaseSeko(i).DrawBaseSekoFuse, "SekoFusezu", SystemFlag)
                If ret = 0 Then ret = InsertDrawList(i, EstDrawBaseSeko(i).DrawBaseSekoDanmen, "SekoDanmenzu", SystemFlag)
                ' The loop stops at the first element whose child insert fails. Elements written
                ' before it stay in the tables.
                If ret <> 0 Then Exit For
            Next

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        End Try

        ' The code returned is the last element's child-insert result or the exception code.
        If ret <> 0 Then
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        'フラグをもとに戻す
        WriteSystemInfo(SystemFlag)

        Return ret
    End Function

    '***********************************************************************************
    '枠タグ
    '***********************************************************************************
    '枠配置情報制御
    Public Function ReadEstSekoTagAll(ByRef EstSekoTagCtrl() As FileFormat.EstSekoTagCtrlxStructure,
                                 Optional SystemFlag As Boolean = False) As Integer
        ' Follows the same flow as ReadEstDrawBaseSekoAll, but control rows here have no
        ' TableVersion column, and each row owns six tag records loaded by LoadRecord instead of
        ' two drawing lists.
        Dim i As Integer
        Dim ret As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader
        Dim TableName As String
        Dim TableCount As Integer
        Dim DefEstSekoTagCtrl() As FileFormat.EstSekoTagCtrlxStructure

        'デフォルト値の取得
        DefEstSekoTagCtrl = DefaultDataSet.SetDefaultEstSekoTag()

        '枠情報の取得
        ReDim EstSekoTagCtrl(0)

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstSekoTagCtrl"
        Else
            TableName = "EstSekoTagCtrl"
        End If

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        'レコード数取得
        TableCount = GetRecordNumber(TableName, "")
        ' As in the base reader, an empty table returns the defaults with code 0.
        If TableCount < 1 Then
            '該当テーブルにレコードがない場合は、デフォルト値を返す

            'Accessクローズ
            If Me.AutoAccess Then Close()

            'デフォルトをセットして終了
            EstSekoTagCtrl = DefEstSekoTagCtrl
            Return 0
        End If
        ' Slot 0 stays unused; for example, 2 counted rows give slots 0 to 2 with 1 and 2 filled.
        ReDim EstSekoTagCtrl(TableCount)
        For i = 1 To TableCount
            EstSekoTagCtrl(i) = New FileFormat.EstSekoTagCtrlxStructure
        Next

        sqlstr = "Select * FROM " & TableName

        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader

            TableCount = 0
            Do While True
                If Not reader.Read() Then
                    Exit Do
                End If
                TableCount = TableCount + 1
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TblID"
                                EstSekoTagCtrl(TableCount).TblID = CType(reader("TblID"), Integer)
                            Case "TableName"
                                EstSekoTagCtrl(TableCount).TableName = CType(reader("TableName"), String)
                            Case "UseFlag"
                                EstSekoTagCtrl(TableCount).UseFlag = CType(reader("UseFlag"), String)
                        End Select
                    End If
                Next
            Loop
            reader.Close()

            ' Rows counted but not returned by the SELECT are reported as 10000.
            If TableCount = 0 Then
                ret = 10000
            Else
                ret = 0
                For i = 1 To TableCount
                    ' The kind numbers 1 to 6 follow the order of the six child tables in
                    ' CreateEstSekoTagTables (Kiso, RCHari, SHari, Slab, Teiban, Kaiko).
                    ' WriteEstSekoTagAll passes the same numbers, so changing one side breaks
                    ' round trips. Once ret is nonzero, every remaining load for this row and all
                    ' later rows is skipped.
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagKiso, 1, SystemFlag)
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagRcHari, 2, SystemFlag)
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagSHari, 3, SystemFlag)
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagSlab, 4, SystemFlag)
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagTeiban, 5, SystemFlag)
                    If ret = 0 Then ret = LoadRecord(EstSekoTagCtrl(i).TblID, EstSekoTagCtrl(i).TagKaiko, 6, SystemFlag)
                Next
            End If

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        Finally
            ' Closes the reader if an exception left it open after ExecuteReader.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If
        End Try

        ' On failure the whole default tag array replaces any partly loaded data.
        If ret <> 0 Then
            EstSekoTagCtrl = DefEstSekoTagCtrl
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        Return ret
    End Function
    ''' <summary>
    ''' Finds the first control row whose UseFlag is '1', stores its TblID in the structure and
    ''' loads its six tag records. The row's other columns are not copied.
    ''' </summary>
    Public Function ReadEstSekoTagOne(ByRef EstSekoTag As FileFormat.EstSekoTagCtrlxStructure,
                               Optional SystemFlag As Boolean = False) As Integer
        Dim ret As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader
        Dim TableName As String
        Dim TableID As Integer = 0
        Dim TableFind As Boolean = False
        Dim DefEstSekoTagCtrl() As FileFormat.EstSekoTagCtrlxStructure

        'デフォルト値の取得
        DefEstSekoTagCtrl = DefaultDataSet.SetDefaultEstSekoTag()

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstSekoTagCtrl"
        Else
            TableName = "EstSekoTagCtrl"
        End If

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        sqlstr = "Select * FROM " & TableName
        sqlstr &= " WHERE UseFlag='1'"

        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader

            ' Only the first matching row is read, so additional active rows are ignored.
            reader.Read()
            If reader.HasRows Then
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TblID"
                                TableID = CType(reader("TblID"), Integer)
                        End Select
                    End If
                Next
                EstSekoTag.TblID = TableID
                TableFind = True
            End If
            reader.Close()

            ' No active row, or an active row whose TblID is 0 or NULL, ends with 10000 and no tag
            ' loads.
            If TableFind = False Or TableID = 0 Then
                ret = 10000
            Else
                ' Loads stop at the first nonzero result, and that result becomes the returned
                ' code.
                ret = LoadRecord(TableID, EstSekoTag.TagKiso, 1, SystemFlag)
                If ret = 0 Then ret = LoadRecord(TableID, EstSekoTag.TagRcHari, 2, SystemFlag)
                If ret = 0 Then ret = LoadRecord(TableID, EstSekoTag.TagSHari, 3, SystemFlag)
                If ret = 0 Then ret = LoadRecord(TableID, EstSekoTag.TagSlab, 4, SystemFlag)
                If ret = 0 Then ret = LoadRecord(TableID, EstSekoTag.TagTeiban, 5, SystemFlag)
                If ret = 0 Then ret = LoadRecord(TableID, EstSekoTag.TagKaiko, 6, SystemFlag)
            End If

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            ' Element 1 of the default tag array replaces everything, including the TblID stored
            ' above.
            EstSekoTag = DefEstSekoTagCtrl(1)
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        Return ret
    End Function
    ''' <summary>
    ''' Inserts tag control rows for indexes 1 and up, each followed by its six tag records. Element
    ''' 0 is ignored.
    ''' </summary>
    Public Function WriteEstSekoTagAll(ByVal EstSekoTagCtrl() As FileFormat.EstSekoTagCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim ret As Integer = 0
        Dim sqlstr As String
        Dim TableName As String
        Dim i As Integer

        'テーブル名の設定
        If SystemFlag = True Then
            TableName = "TblEstSekoTagCtrl"
        Else
            TableName = "EstSekoTagCtrl"
        End If

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        'Accessオープン
        If Me.AutoAccess Then Open()

        ' The tables are created before the empty check, so even a call with nothing to write
        ' leaves all seven tables in place.
        CreateEstSekoTagTables(SystemFlag)

        ' Nothing, or only slot 0, means nothing to write, and the method returns 0.
        If EstSekoTagCtrl Is Nothing OrElse UBound(EstSekoTagCtrl) < 1 Then
            '書き込むデータがなかった場合

            'Accessクローズ
            If Me.AutoAccess Then Close()

            Return ret
        End If

        'テーブルに書き込む
        sqlstr = "INSERT INTO " & TableName & "("
        sqlstr &= "TblID,"               'テーブルID
        sqlstr &= "TableName,"           'テーブル名
        sqlstr &= "UseFlag)"             '使用中フラグ

        sqlstr &= " VALUES (  "
        sqlstr &= "@TblID,"
        sqlstr &= "@TableName,"
        sqlstr &= "@UseFlag)"
        Try
            For i = 1 To UBound(EstSekoTagCtrl)
                _command.Parameters.Clear()
                ' As in WriteEstDrawBaseSekoAll, the array index is written as TblID and is also
                ' the key given to each InsertRecord call. For example, element 3's tag records
                ' are stored under 3.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = EstSekoTagCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstSekoTagCtrl(i).UseFlag
                _command.CommandText = sqlstr
                ret = _command.ExecuteNonQuery()
                ' The row count from the control insert is not kept; the InsertRecord results that
                ' follow decide the code.
                If ret > 0 Then
                    ret = 0
                End If
                ' Kind numbers 1 to 6 must match those used by ReadEstSekoTagAll and
                ' ReadEstSekoTagOne. Each insert runs only while the previous ones returned 0.
                ret = InsertRecord(i, EstSekoTagCtrl(i).TagKiso, 1, SystemFlag)
                If ret = 0 Then ret = InsertRecord(i, EstSekoTagCtrl(i).TagRcHari, 2, SystemFlag)
                If ret = 0 Then ret = InsertRecord(i, EstSekoTagCtrl(i).TagSHari, 3, SystemFlag)
                If ret = 0 Then ret = InsertRecord(i, EstSekoTagCtrl(i).TagSlab, 4, SystemFlag)
                If ret = 0 Then ret = InsertRecord(i, EstSekoTagCtrl(i).TagTeiban, 5, SystemFlag)
                If ret = 0 Then ret = InsertRecord(i, EstSekoTagCtrl(i).TagKaiko, 6, SystemFlag)
                ' The first failing element ends the loop, and earlier elements stay written.
                If ret <> 0 Then Exit For
            Next

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
        Catch excp As Exception
            _lastErrorMessage = excp.Message
            ret = 10000
        End Try

        ' Only a nonzero code clears _succeeded; a successful write leaves it as it was.
        If ret <> 0 Then
            _succeeded = False
        End If

        'Accessクローズ
        If Me.AutoAccess Then Close()

        'フラグをもとに戻す
        WriteSystemInfo(SystemFlag)

        Return ret
    End Function

    'テーブル作成（範囲関連）
    Private Function CreateEstSekoTagTables(SystemFlag As Boolean) As Boolean
        ' Seven statements are built: index 1 for the control table and 2 to 7 for the six tag
        ' tables. The arrays are sized 0..7, and slot 0 stays empty.
        Dim NumTable As Integer = 7
        Dim sqlstr(NumTable) As String
        Dim ret As Boolean = True
        Dim TableName(NumTable) As String
        Dim StartNum As Integer = 0

        'テーブル名の設定
        If SystemFlag = True Then
            ' Both branches fill the slots in the same order, and that order is what ties the kind
            ' numbers 1 to 6 used by the readers and writers to specific tables.
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagCtrl"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagKiso"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagRCHari"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagSHari"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagSlab"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagTeiban"
            StartNum += 1
            TableName(StartNum) = "TblEstSekoTagKaiko"
        Else
            StartNum += 1
            TableName(StartNum) = "EstSekoTagCtrl"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagKiso"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagRCHari"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagSHari"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagSlab"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagTeiban"
            StartNum += 1
            TableName(StartNum) = "EstSekoTagKaiko"
        End If

        '制御テーブル
        StartNum = 0
        ' StartNum is reset and reused, so slot 1 holds the control table's statement.
        StartNum += 1
        sqlstr(StartNum) = "CREATE TABLE  If Not EXISTS " & TableName(StartNum) & "( "
        sqlstr(StartNum) += "TblID Integer(4) Primary Key,"            'ID
        sqlstr(StartNum) += "TableName TEXT(50) ,"                   'テーブル名
        sqlstr(StartNum) += "UseFlag TEXT(1) )"                             '使用中フラグ

        StartNum += 1
        ' The six tag tables share one schema. i runs from 2 to 7, matching TableName slots 2 to
        ' 7.
        For i = StartNum To StartNum + 5
            sqlstr(i) = "CREATE TABLE  If Not EXISTS " & TableName(i) & "( "
            sqlstr(i) += "TblID Integer(4) Primary Key,"            'ID
            sqlstr(i) += "Kind Integer(1) ,"				                'データ種類
            sqlstr(i) += "MojiSizeB REAL ,"    '文字サイズ
            sqlstr(i) += "MojiSizeS REAL ,"               '文字間隔
            sqlstr(i) += "MojiSizeN REAL ,"       '文字幅
            sqlstr(i) += "TagStyle Integer(1) ,"             'タグ種類
            sqlstr(i) += "TagStyleSunpo REAL ,"    '寸法
            sqlstr(i) += "ItemType Integer(1) ,"					'項目種類
            sqlstr(i) += "ItemOnOff1 Integer(1) ,"					'表示切り替え１
            sqlstr(i) += "T1 Integer(2) ,"					'選択項目１
            sqlstr(i) += "T2 Integer(2) ,"					'選択項目２
            sqlstr(i) += "H1 REAL ,"                       '項目間隔１
            sqlstr(i) += "H2 REAL ,"                           '項目間隔２
            sqlstr(i) += "H3 REAL ,"                            '項目間隔３
            sqlstr(i) += "H4 REAL ,"                           '項目間隔4
            sqlstr(i) += "I1 REAL ,"                 '引き出し／引き込み間隔１
            sqlstr(i) += "I2 REAL )"                 '引き出し／引き込み間隔２
        Next

        Try
            ' CREATE TABLE IF NOT EXISTS leaves existing tables and their rows as they are.
            For i = 1 To NumTable
                _command.CommandText = sqlstr(i)
                ' ClearTable runs only when ExecuteNonQuery reports a negative count for a
                ' statement.
                If _command.ExecuteNonQuery < 0 Then
                    '存在しないテーブルの場合
                    ClearTable(TableName(i))
                End If
            Next

        Catch excp As System.Exception
            ' Any exception ends the loop, so the tables after the failing one are not created,
            ' and the method returns False.
            ret = False
        End Try

        Return ret
    End Function
End Class
End Namespace
