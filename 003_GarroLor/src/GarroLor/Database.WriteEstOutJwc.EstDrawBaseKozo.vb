' Stores two sets of drawing-output settings in SQLite through the shared _command and connection
' of Database, and reads one of them back. Each public method uses the Tbl-prefixed table set when
' SystemFlag is True, and for such calls may point DBname at BasicTool.TableFile before opening.
' JWC output runs WriteEstOutJwcAll, then WriteEstOutJwcRecord, then WriteEstOutJwcLayers, all
' keyed by the control row's array index as TblID, after CreateTables has made or upgraded the
' three tables. For the Kozo data, the control rows are written or read here, while their four
' named lists go through InsertDrawList and ReadDrawList under the same TblID. Each Integer result
' is 0 on success, SQLite's error code, or 10000, and a nonzero public result clears _succeeded
' before the connection is closed under AutoAccess.
Option Explicit On
Option Strict On
Imports System.Data.SQLite
Imports GarroLor.FileFormat
Namespace GarroLor
Partial Public Class Database
    '共通変数
    Public Function WriteEstOutJwcAll(ByRef EstOutJwcCtrl() As EstOutJwcCtrlxStructure,
                               Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Writes one control row per element from index 1 upward, each followed by its settings
        ' row and its layers. Element 0 is never written. Each element's TblID is its array index,
        ' so elements 1 to 3 become TblID 1, 2 and 3 in all three tables.
        WriteEstOutJwcAll = 0
        Dim lngCnt1 As Integer
        Dim SQL As String
        Dim TableName As String
        ' The same flag picks the same prefix that CreateTables and the two helpers use, so the
        ' control, settings and layer rows of one call always land in one table set.
        If SystemFlag Then
            TableName = "TblEstOutJwcadCtrl"
        Else
            TableName = "EstOutJwcadCtrl"
        End If
        ' Only a system write switches to BasicTool.TableFile, and only when DBname is empty or
        ' lacks ".sirSys".
        If SystemFlag And (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        ' Open and Close wrap the whole method only when AutoAccess is set; otherwise the
        ' connection is left to the caller.
        If AutoAccess Then Call Open()

        ' Tables are created or upgraded before the empty check, so even a call with nothing to
        ' write leaves the three tables in place. The Boolean result is not checked.
        Call CreateTables(SystemFlag) 'テーブル有るか

        ' Index 0 is unused, so an array holding only element 0 counts as empty. This early return
        ' also skips WriteSystemInfo.
        If EstOutJwcCtrl Is Nothing OrElse UBound(EstOutJwcCtrl) < 1 Then
            If AutoAccess Then Call Close()
            Return WriteEstOutJwcAll
        End If

        SQL = "INSERT INTO " & TableName & "("
        SQL += "TblID,"
        SQL += "TableName,"
        SQL += "UseFlag,"
        SQL += "TableVersion)"
        SQL += " VALUES (  "
        SQL += "@TblID,"
        SQL += "@TableName,"
        SQL += "@UseFlag,"
        SQL += "@TableVersion)"
        ' Rows are only inserted, never updated. If the control table has TblID as its key, as
        ' CreateTables defines it, a row already present with the same TblID makes the insert
        ' throw, and that error code is returned.
        Try
            'レコード作成
            For lngCnt1 = 1 To UBound(EstOutJwcCtrl)
                ' Parameters are cleared on every pass because the one _command is shared with
                ' WriteEstOutJwcRecord and WriteEstOutJwcLayers, which load their own parameters
                ' into it.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = lngCnt1
                _command.Parameters.Add("@TableName", DbType.String).Value = EstOutJwcCtrl(lngCnt1).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstOutJwcCtrl(lngCnt1).UseFlag
                ' Every JWC control row is stamped with version 1. CreateTables reads this column
                ' back from the active row to decide whether older tables need new columns.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 1

                _command.CommandText = SQL
                WriteEstOutJwcAll = _command.ExecuteNonQuery()
                ' A positive row count means success and is turned into 0, the method's success
                ' code.
                If WriteEstOutJwcAll > 0 Then WriteEstOutJwcAll = 0

                ' This overwrites the insert's result. The first nonzero result ends the loop and is
                ' returned.
                WriteEstOutJwcAll = WriteEstOutJwcRecord(lngCnt1, EstOutJwcCtrl(lngCnt1).OutputJwc, SystemFlag)
                If WriteEstOutJwcAll <> 0 Then Exit For
            Next lngCnt1
        Catch ex As SQLiteException
            ' WriteEstOutJwcRecord and WriteEstOutJwcLayers catch their own exceptions and return
            ' codes instead, so these handlers only see failures raised in this loop itself.
            WriteEstOutJwcAll = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteEstOutJwcAll = 10000
        End Try
        If WriteEstOutJwcAll <> 0 Then
            _succeeded = False 'ロールバック
        End If
        If AutoAccess Then Call Close()
        ' WriteSystemInfo runs after Close whatever the result, failures included, but not after
        ' the empty-input return above.
        Call WriteSystemInfo(SystemFlag)
    End Function
    Private Function WriteEstOutJwcRecord(ByVal lngID As Integer, ByVal EstOutJwc As EstOutJwcxStructure,
                             ByVal blnSystem As Boolean) As Integer
        ' Writes the single settings row of one control entry under its TblID, then its layer
        ' list. A Nothing entry writes nothing and returns 0, which leaves a control row with no
        ' settings row.
        WriteEstOutJwcRecord = 0

        Dim SQL As String
        Dim TableName As String
        If blnSystem Then
            TableName = "TblEstOutJwcad"
        Else
            TableName = "EstOutJwcad"
        End If

        '値が入っているか
        If EstOutJwc Is Nothing Then Return WriteEstOutJwcRecord

        SQL = "INSERT INTO " & TableName & "("
        SQL += "TblID,"
        SQL += "PARAM1,"
        SQL += "PARAM2,"
        SQL += "PARAM3,"
        SQL += "PARAM4,"
        SQL += "PARAM5,"
        SQL += "PARAM6,"
        SQL += "SunpoMaruD)"
        SQL += " VALUES (  "
        SQL += "@TblID,"
        SQL += "@PARAM1,"
        SQL += "@PARAM2,"
        SQL += "@PARAM3,"
        SQL += "@PARAM4,"
        SQL += "@PARAM5,"
        SQL += "@PARAM6,"
        SQL += "@SunpoMaruD)"
        Try
            _command.Parameters.Clear()
            ' TblID is the caller's index, shared with the control row and the layers; this is how
            ' rows in the three tables belong together.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = lngID
            _command.Parameters.Add("@PARAM1", DbType.Double).Value = EstOutJwc.PARAM1
            _command.Parameters.Add("@PARAM2", DbType.Double).Value = EstOutJwc.PARAM2
            _command.Parameters.Add("@PARAM3", DbType.Double).Value = EstOutJwc.PARAM3
            ' PARAM4 to PARAM6 are sent as 16-bit integers, while PARAM1 to PARAM3 and SunpoMaruD
            ' are sent as doubles, matching the INTEGER and REAL columns declared in CreateTables.
            _command.Parameters.Add("@PARAM4", DbType.Int16).Value = EstOutJwc.PARAM4
            _command.Parameters.Add("@PARAM5", DbType.Int16).Value = EstOutJwc.PARAM5
            _command.Parameters.Add("@PARAM6", DbType.Int16).Value = EstOutJwc.PARAM6
            _command.Parameters.Add("@SunpoMaruD", DbType.Double).Value = EstOutJwc.SunpoMaruD

            _command.CommandText = SQL 'SQL文設定
            WriteEstOutJwcRecord = _command.ExecuteNonQuery() 'SQL実行
            If WriteEstOutJwcRecord > 0 Then WriteEstOutJwcRecord = 0

            ' The layer result replaces the insert's result. Once the insert has not thrown, the
            ' value returned depends only on the layers.
            WriteEstOutJwcRecord = WriteEstOutJwcLayers(lngID, EstOutJwc.Layer, blnSystem)

        Catch ex As SQLiteException
            WriteEstOutJwcRecord = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteEstOutJwcRecord = 10000
        End Try
    End Function
    Private Function WriteEstOutJwcLayers(ByVal lngID As Integer, ByVal EstOutJwcLayer() As EstOutJwcLayerxStructure,
                             ByVal blnSystem As Boolean) As Integer
        ' Inserts layers 1 to UBound under the owner's TblID and numbers each one by its index as
        ' ID. TblID and ID together form the key, so owner 2 with three layers gives the keys
        ' (2,1), (2,2) and (2,3). Nothing, or an array with only element 0, writes nothing and
        ' returns 0.
        WriteEstOutJwcLayers = 0

        Dim SQL As String
        Dim TableName As String
        Dim lngCnt As Integer
        If blnSystem Then
            TableName = "TblEstOutJwcadLayer"
        Else
            TableName = "EstOutJwcadLayer"
        End If

        '値が入っているか
        If EstOutJwcLayer Is Nothing OrElse UBound(EstOutJwcLayer) < 1 Then Return WriteEstOutJwcLayers

        SQL = "INSERT INTO " & TableName & "("
        SQL += "TblID,"
        SQL += "ID,"
        SQL += "ItemName,"
        SQL += "GroupName,"
        SQL += "LayerName,"
        SQL += "ColorNo,"
        SQL += "LineNo)"
        SQL += " VALUES (  "
        SQL += "@TblID,"
        SQL += "@ID,"
        SQL += "@ItemName,"
        SQL += "@GroupName,"
        SQL += "@LayerName,"
        SQL += "@ColorNo,"
        SQL += "@LineNo)"

        Try
            For lngCnt = 1 To UBound(EstOutJwcLayer)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = lngID
                _command.Parameters.Add("@ID", DbType.Int16).Value = lngCnt
                _command.Parameters.Add("@ItemName", DbType.String).Value = EstOutJwcLayer(lngCnt).ItemName
                _command.Parameters.Add("@GroupName", DbType.String).Value = EstOutJwcLayer(lngCnt).GroupName
                _command.Parameters.Add("@LayerName", DbType.String).Value = EstOutJwcLayer(lngCnt).LayerName
                _command.Parameters.Add("@ColorNo", DbType.Int16).Value = EstOutJwcLayer(lngCnt).ColorNo
                _command.Parameters.Add("@LineNo", DbType.Int16).Value = EstOutJwcLayer(lngCnt).LineNo

                _command.CommandText = SQL 'SQL文設定
                ' The loop has no early exit. An insert can only fail by throwing, which leaves
                ' the loop through the Catch, so a loop that completes returns 0.
                WriteEstOutJwcLayers = _command.ExecuteNonQuery() 'SQL実行
                If WriteEstOutJwcLayers > 0 Then WriteEstOutJwcLayers = 0
            Next lngCnt
        Catch ex As SQLiteException
            WriteEstOutJwcLayers = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteEstOutJwcLayers = 10000
        End Try
    End Function
    Private Function CreateTables(ByVal blnSystem As Boolean) As Boolean
        ' Makes sure the three JWC tables of the chosen set exist, and for tables in an older
        ' layout adds the columns this code writes. It returns False only when a CREATE or upgrade
        ' step throws.
        CreateTables = True

        ' Both arrays are sized 3 and filled from index 1, so index 0 stays unused and
        ' strCREATE(n) belongs to TableNames(n).
        Dim lngMaxTableNum As Integer = 3
        Dim strCREATE(lngMaxTableNum) As String
        Dim TableNames(lngMaxTableNum) As String

        Dim lngCnt As Integer = 0
        If blnSystem Then
            lngCnt += 1 : TableNames(lngCnt) = "TblEstOutJwcadCtrl"
            lngCnt += 1 : TableNames(lngCnt) = "TblEstOutJwcad"
            lngCnt += 1 : TableNames(lngCnt) = "TblEstOutJwcadLayer"
        Else
            lngCnt += 1 : TableNames(lngCnt) = "EstOutJwcadCtrl"
            lngCnt += 1 : TableNames(lngCnt) = "EstOutJwcad"
            lngCnt += 1 : TableNames(lngCnt) = "EstOutJwcadLayer"
        End If

        lngCnt = 0
        ' The CREATE statements reuse the counter in the same order as the names, so the control,
        ' settings and layer layouts must stay in that order.
        lngCnt += 1 : strCREATE(lngCnt) = "CREATE TABLE " & " If Not EXISTS " & TableNames(lngCnt) & "( "
        strCREATE(lngCnt) += "TblID Integer(4) Primary Key,"
        strCREATE(lngCnt) += "TableName TEXT(50) ,"
        strCREATE(lngCnt) += "UseFlag TEXT(1) ,"
        strCREATE(lngCnt) += "TableVersion Integer(4) )"

        lngCnt += 1 : strCREATE(lngCnt) = "CREATE TABLE " & " If Not EXISTS " & TableNames(lngCnt) & "( "
        strCREATE(lngCnt) += "TblID Integer(4) Primary Key,"
        strCREATE(lngCnt) += "PARAM1 REAL  ,"
        strCREATE(lngCnt) += "PARAM2 REAL  ,"
        strCREATE(lngCnt) += "PARAM3 REAL  ,"
        strCREATE(lngCnt) += "PARAM4  INTEGER(1) ,"
        strCREATE(lngCnt) += "PARAM5  INTEGER(1) ,"
        strCREATE(lngCnt) += "PARAM6  INTEGER(1) ,"
        strCREATE(lngCnt) += "SunpoMaruD REAL  )"

        lngCnt += 1 : strCREATE(lngCnt) = "CREATE TABLE " & " If Not EXISTS " & TableNames(lngCnt) & "( "
        strCREATE(lngCnt) += "TblID Integer(4) ,"
        strCREATE(lngCnt) += "ID INTEGER(4) ,"
        strCREATE(lngCnt) += "ItemName TEXT(50) ,"
        strCREATE(lngCnt) += "GroupName TEXT(50) ,"
        strCREATE(lngCnt) += "LayerName TEXT(50) ,"
        strCREATE(lngCnt) += "ColorNo INTEGER(3) ,"
        strCREATE(lngCnt) += "LineNo INTEGER(1) ,"
        ' Only the layer table has a composite key, which lets many layers share one TblID.
        strCREATE(lngCnt) += "Primary Key(TblID,ID))"

        Dim TableVersion As Integer = 1
        Dim flgChk As Boolean = False
        Try
            Dim SQL As String
            Dim dRead As SQLiteDataReader

            ' The version is read from the first active control row, the one with UseFlag '1',
            ' before any CREATE statement runs.
            SQL = "Select * FROM " & TableNames(1)
            SQL += " WHERE UseFlag='1'"
            _command.CommandText = SQL 'SQL文設定
            dRead = _command.ExecuteReader()
            TableVersion = 0
            dRead.Read()
            If dRead.HasRows Then
                Dim i As Integer

                ' Columns are matched by name. A control table without a TableVersion column, or
                ' with a null in it, therefore leaves TableVersion at 0 even though a row was
                ' found. For example, an old table with only TblID, TableName and UseFlag yields 0
                ' with flgChk True, which later leads to the upgrade.
                For i = 0 To dRead.FieldCount - 1
                    If Not dRead.IsDBNull(i) Then
                        Dim Item As String = dRead.GetName(i)

                        Select Case Item
                            Case "TableVersion"
                                TableVersion = CInt(dRead("TableVersion"))
                                Exit For
                        End Select
                    End If
                Next i
                flgChk = True
            End If
            dRead.Close()
        Catch ex As Exception
            ' A failed query, such as when the control table does not exist yet, is not treated as
            ' an error here.
            TableVersion = 0
        End Try
        ' With no active row, or after a failed query, the tables count as version 1. Only an
        ' existing active row with no version value reaches the upgrade path.
        If flgChk = False Then TableVersion = 1

        Try
            Dim lngCnt2 As Integer
            For lngCnt2 = 1 To lngMaxTableNum
                _command.CommandText = strCREATE(lngCnt2) 'SQL文設定
                ' Clearing and upgrading happen only when the CREATE statement reports a negative
                ' count. At a version below 1, TableVersion is added to the control table and
                ' SunpoMaruD to the settings table; the layer table is cleared but gets no new
                ' column.
                If _command.ExecuteNonQuery() < 0 Then
                    Call ClearTable(TableNames(lngCnt2))
                    'バージョンアップ対応
                    If TableVersion < 1 Then
                        If TableNames(lngCnt2).Equals("EstOutJwcadCtrl") Or TableNames(lngCnt2).Equals("TblEstOutJwcadCtrl") Then
                            Call AddColumn(TableNames(lngCnt2), "TableVersion", "INTEGER(4)")
                        ElseIf TableNames(lngCnt2).Equals("EstOutJwcad") Or TableNames(lngCnt2).Equals("TblEstOutJwcad") Then
                            Call AddColumn(TableNames(lngCnt2), "SunpoMaruD", "REAL")
                        End If
                    End If
                End If
            Next lngCnt2
        Catch ex As Exception
            ' The first statement that throws stops the remaining CREATE statements.
            CreateTables = False
        End Try
    End Function
    '概略（基本）作成データの読込
    Public Function ReadEstDrawBaseKozoAll(ByRef EstDrawBaseKozo() As EstDrawBaseKozoCtrlxStructure,
                               Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Reads every control row of the Kozo table into a 1-based array, then loads each entry's
        ' four lists by its TblID. An empty table gives the caller the default set with result 0,
        ' and any failure gives the default set with a nonzero result.
        ReadEstDrawBaseKozoAll = 0
        Dim lngCnt As Integer

        Dim SQL As String
        Dim TableName As String
        Dim dRead As SQLiteDataReader
        Dim Item As String
        Dim recCnt As Integer

        ' The defaults are built first so that both the empty path and the failure path can return
        ' the same set.
        Dim NewEstDrawBaseKozo As EstDrawBaseKozoCtrlxStructure() = DefaultDataSet.SetDefaultEstDrawBaseKozo()

        ' The caller's array is reset at once, so its previous contents are never handed back.
        ReDim EstDrawBaseKozo(0)

        If SystemFlag Then
            TableName = "TblEstDrawBaseKozo"
        Else
            TableName = "EstDrawBaseKozo"
        End If

        If SystemFlag And (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess Then Call Open()

        ' The count sizes the array before the reader runs, so slot n receives the nth row read.
        recCnt = GetRecordNumber(TableName, "")

        If recCnt < 1 Then
            If AutoAccess Then Call Close()
            EstDrawBaseKozo = NewEstDrawBaseKozo
            Return 0
        End If

        ' Each slot gets its own new object, so the field loop and ReadDrawList fill separate
        ' entries.
        ReDim EstDrawBaseKozo(recCnt)
        For lngCnt = 1 To recCnt
            EstDrawBaseKozo(lngCnt) = New EstDrawBaseKozoCtrlxStructure
        Next lngCnt

        SQL = "Select * FROM " & TableName
        Try
            _command.CommandText = SQL 'SQL文設定
            dRead = _command.ExecuteReader()

            recCnt = 0
            Do
                dRead.Read()
                If dRead.HasRows = False Then Exit Do
                recCnt += 1

                ' Fields are picked by column name, so column order does not matter. Null columns
                ' are skipped, which leaves that field at whatever the new object holds.
                For i As Integer = 0 To dRead.FieldCount - 1
                    If Not dRead.IsDBNull(i) Then
                        Item = dRead.GetName(i)

                        Select Case Item
                            Case "TblID" : EstDrawBaseKozo(recCnt).TblID = CInt(dRead("TblID"))
                            Case "TableName" : EstDrawBaseKozo(recCnt).TableName = CStr(dRead("TableName"))
                            Case "UseFlag" : EstDrawBaseKozo(recCnt).UseFlag = CStr(dRead("UseFlag"))
                            Case "TableVersion" : EstDrawBaseKozo(recCnt).TableVersion = CInt(dRead("TableVersion"))
                        End Select
                    End If
                Next i
            Loop
            dRead.Close()
            'レコードが無いとき存在しない時はエラーを返す
            If recCnt = 0 Then
                ' This differs from the empty-table case above, which returns 0 together with the
                ' defaults.
                ReadEstDrawBaseKozoAll = 10000 'エラーコードセット
            Else
                ReadEstDrawBaseKozoAll = 0
                For lngCnt = 1 To recCnt
                    ' All four lists are read under the same TblID, told apart by the kind name.
                    ' A call is made only while the result is still 0, so the first failure is kept.
                    If ReadEstDrawBaseKozoAll = 0 Then ReadEstDrawBaseKozoAll = ReadDrawList(EstDrawBaseKozo(lngCnt).TblID, EstDrawBaseKozo(lngCnt).DrawBaseKozoCommon, "KozoCommon", SystemFlag)
                    If ReadEstDrawBaseKozoAll = 0 Then ReadEstDrawBaseKozoAll = ReadDrawList(EstDrawBaseKozo(lngCnt).TblID, EstDrawBaseKozo(lngCnt).DrawBaseKozoFuse, "KozoFusezu", SystemFlag)
                    If ReadEstDrawBaseKozoAll = 0 Then ReadEstDrawBaseKozoAll = ReadDrawList(EstDrawBaseKozo(lngCnt).TblID, EstDrawBaseKozo(lngCnt).DrawBaseKozoJiku, "KozoJikugumizu", SystemFlag)
                    If ReadEstDrawBaseKozoAll = 0 Then ReadEstDrawBaseKozoAll = ReadDrawList(EstDrawBaseKozo(lngCnt).TblID, EstDrawBaseKozo(lngCnt).DrawBaseKozoShosai, "KozoShosaizu", SystemFlag)
                Next lngCnt
            End If
        Catch ex As SQLiteException
            ReadEstDrawBaseKozoAll = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadEstDrawBaseKozoAll = 10000 'エラーコードセット
        End Try

        ' Any nonzero result throws away partly read data and returns the defaults, so the caller
        ' never gets a mix of the two.
        If ReadEstDrawBaseKozoAll <> 0 Then
            EstDrawBaseKozo = NewEstDrawBaseKozo
            _succeeded = False 'ロールバック
        End If

        If AutoAccess Then Call Close()
        Return ReadEstDrawBaseKozoAll
    End Function

    '概略（基本）作成データの読込
    Public Function ReadEstDrawBaseKozo(ByRef EstDrawBaseKozo As EstDrawBaseKozoCtrlxStructure,
                               Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Loads only the active entry: the first row the query returns with UseFlag '1' supplies
        ' the TblID, and the four lists are read under it. No such row, a null TblID and a TblID
        ' of 0 all give 10000.
        ReadEstDrawBaseKozo = 0

        Dim lngID As Integer = 0
        Dim blnFind As Boolean = False
        Dim SQL As String
        Dim TableName As String
        Dim dRead As SQLiteDataReader
        Dim Item As String

        Dim NewEstDrawBaseKozo As EstDrawBaseKozoCtrlxStructure() = DefaultDataSet.SetDefaultEstDrawBaseKozo()

        If SystemFlag Then
            TableName = "TblEstDrawBaseKozo"
        Else
            TableName = "EstDrawBaseKozo"
        End If

        If SystemFlag And (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If

        If AutoAccess Then Call Open()
        SQL = "Select * FROM " & TableName
        SQL += " WHERE UseFlag='1'"
        Try
            _command.CommandText = SQL 'SQL文設定
            dRead = _command.ExecuteReader()

            dRead.Read()
            If dRead.HasRows Then
                For i As Integer = 0 To dRead.FieldCount - 1
                    If Not dRead.IsDBNull(i) Then
                        Item = dRead.GetName(i)

                        Select Case Item
                            Case "TblID" : lngID = CInt(dRead("TblID"))
                        End Select
                    End If
                Next i

                ' TblID is stored only when a row is found. With no row, the structure keeps its
                ' old TblID until the failure path replaces the whole value.
                EstDrawBaseKozo.TblID = lngID
                blnFind = True
            End If
            dRead.Close()
            'レコードが無いとき存在しない時はエラーを返す
            If Not blnFind Or lngID = 0 Then
                ReadEstDrawBaseKozo = 10000 'エラーコードセット
            Else
                ReadEstDrawBaseKozo = ReadDrawList(lngID, EstDrawBaseKozo.DrawBaseKozoCommon, "KozoCommon", SystemFlag)
                If ReadEstDrawBaseKozo = 0 Then ReadEstDrawBaseKozo = ReadDrawList(lngID, EstDrawBaseKozo.DrawBaseKozoFuse, "KozoFusezu", SystemFlag)
                If ReadEstDrawBaseKozo = 0 Then ReadEstDrawBaseKozo = ReadDrawList(lngID, EstDrawBaseKozo.DrawBaseKozoJiku, "KozoJikugumizu", SystemFlag)
                If ReadEstDrawBaseKozo = 0 Then ReadEstDrawBaseKozo = ReadDrawList(lngID, EstDrawBaseKozo.DrawBaseKozoShosai, "KozoShosaizu", SystemFlag)
            End If
        Catch ex As SQLiteException
            ReadEstDrawBaseKozo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadEstDrawBaseKozo = 10000 'エラーコードセット
        End Try

        If ReadEstDrawBaseKozo <> 0 Then
            ' On failure the caller gets element 1 of the default set, the first used slot, not
            ' element 0.
            EstDrawBaseKozo = NewEstDrawBaseKozo(1)
            _succeeded = False 'ロールバック
        End If

        If AutoAccess Then Call Close()
        Return ReadEstDrawBaseKozo
    End Function
    '概略（基本）作成データの書込
    Public Function WriteEstDrawBaseKozoAll(ByRef EstDrawBaseKozo() As EstDrawBaseKozoCtrlxStructure,
                               Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Writes each element from index 1 as a control row whose TblID is its index, then writes
        ' its four lists through InsertDrawList under that TblID.
        WriteEstDrawBaseKozoAll = 0

        Dim SQL As String
        Dim TableName As String

        If SystemFlag Then
            TableName = "TblEstDrawBaseKozo"
        Else
            TableName = "EstDrawBaseKozo"
        End If
        If SystemFlag And (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess Then Call Open()

        ' Unlike WriteEstOutJwcAll, the empty check comes before the table check, so an empty call
        ' creates no tables. It also skips WriteSystemInfo.
        If EstDrawBaseKozo Is Nothing OrElse UBound(EstDrawBaseKozo) < 1 Then
            If AutoAccess Then Call Close()
            Return WriteEstDrawBaseKozoAll
        End If

        ' The result of EnsureTables is not checked, so a problem there only shows up through the
        ' inserts below.
        Call EnsureTables(SystemFlag, "Kozo") 'テーブル有るか

        SQL = "INSERT INTO " & TableName & "("
        SQL += "TblID,"
        SQL += "TableName,"
        SQL += "UseFlag,"
        SQL += "TableVersion)"
        SQL += " VALUES (  "
        SQL += "@TblID,"
        SQL += "@TableName,"
        SQL += "@UseFlag,"
        SQL += "@TableVersion)"

        Try
            For lngCnt1 As Integer = 1 To UBound(EstDrawBaseKozo)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = lngCnt1
                _command.Parameters.Add("@TableName", DbType.String).Value = EstDrawBaseKozo(lngCnt1).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstDrawBaseKozo(lngCnt1).UseFlag
                ' Kozo control rows are stamped with version 2, while the JWC rows get version 1.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 2

                _command.CommandText = SQL
                WriteEstDrawBaseKozoAll = _command.ExecuteNonQuery()
                If WriteEstDrawBaseKozoAll > 0 Then WriteEstDrawBaseKozoAll = 0

                ' The first list call overwrites the insert's count. Each later list is written
                ' only while the result is still 0, and a nonzero result ends the loop, so entries
                ' after a failing one are not written.
                WriteEstDrawBaseKozoAll = InsertDrawList(lngCnt1, EstDrawBaseKozo(lngCnt1).DrawBaseKozoCommon, "KozoCommon", SystemFlag)
                If WriteEstDrawBaseKozoAll = 0 Then WriteEstDrawBaseKozoAll = InsertDrawList(lngCnt1, EstDrawBaseKozo(lngCnt1).DrawBaseKozoFuse, "KozoFusezu", SystemFlag)
                If WriteEstDrawBaseKozoAll = 0 Then WriteEstDrawBaseKozoAll = InsertDrawList(lngCnt1, EstDrawBaseKozo(lngCnt1).DrawBaseKozoJiku, "KozoJikugumizu", SystemFlag)
                If WriteEstDrawBaseKozoAll = 0 Then WriteEstDrawBaseKozoAll = InsertDrawList(lngCnt1, EstDrawBaseKozo(lngCnt1).DrawBaseKozoShosai, "KozoShosaizu", SystemFlag)
                If WriteEstDrawBaseKozoAll <> 0 Then Exit For

            Next lngCnt1
        Catch ex As SQLiteException
            WriteEstDrawBaseKozoAll = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteEstDrawBaseKozoAll = 10000
        End Try
        If WriteEstDrawBaseKozoAll <> 0 Then
            _succeeded = False 'ロールバック
        End If
        If AutoAccess Then Call Close()
        ' As in WriteEstOutJwcAll, WriteSystemInfo is called after Close whether or not the writes
        ' succeeded.
        Call WriteSystemInfo(SystemFlag)

    End Function
End Class
End Namespace
