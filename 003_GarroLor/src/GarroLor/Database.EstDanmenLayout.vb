' Saves and loads three SQLite tables, EstDanLayWidC, EstDanLayWidG and EstDanGListSlabKaburi,
' whose rows are grouped by a three-letter KIND code chosen from the integer Flag. Each writer
' maps Flag to a KIND, opens the connection when AutoAccess is set, and calls the matching Create
' method. That method creates the table if it is missing and can delete the existing rows of that
' KIND, or the whole table when the KIND is empty. The writer then inserts the caller's array from
' index 1 through the shared _command. Each reader counts the matching rows, sizes a 1-based array
' and fills it by column name; both directions clear _succeeded on a nonzero return code.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

'███████████████████████████████████████████████████████████████████
'　★断面配置幅データの処理
'███████████████████████████████████████████████████████████████████
'
'─────────────────────────────────
'　★EstDanLayWidCの作成
'─────────────────────────────────
    Private Function CreateEstDanmenLayoutCTable(ByVal KindName As String) As Boolean

        ' Despite its name, errmsg carries the SQL statement text.
        Dim errmsg As String
        Dim TableName As String = "EstDanLayWidC"
        Const Criterion As String = "KIND"

        ' The result is True unless the statement throws; the writers shown ignore it.
        CreateEstDanmenLayoutCTable = True
        errmsg = "CREATE TABLE  IF NOT EXISTS " & TableName & "( "
        ' The key is (ID, KIND), so each KIND can reuse IDs from 1 upward, which is how the
        ' writers number rows.
        errmsg = errmsg & "ID INTEGER(4)," &
                        "KIND TEXT(3) ," &
                        "OrderNo INTEGER(4) ," &
                        "Fugo TEXT(32) ," &
                        "Width REAL ," &
                        "Primary Key(ID,KIND) )"

        Try
            _command.CommandText = errmsg
            ' Old rows are removed only when ExecuteNonQuery reports a negative count for the
            ' CREATE statement.
            If _command.ExecuteNonQuery() < 0 Then
                '既存のレコードは消去する
                If KindName = "" Then
                    ' An empty KindName comes from a Flag with no mapped code, and it wipes every
                    ' KIND in the table.
                    ClearTable(TableName)
                Else
                    ' Single quotes are doubled for the SQL literal, so a name O'K becomes 'O''K'.
                    Dim where As String = $"{Criterion} = '{KindName.Replace("'", "''")}'"
                    DeleteRows(TableName, where)
                End If
            End If
        Catch ex As Exception
            CreateEstDanmenLayoutCTable = False
        End Try

    End Function
'
'─────────────────────────────────
'　★EstDanLayWidCの読込
'─────────────────────────────────
    Public Function ReadEstDanmenLayoutC(ByVal Flag As Integer, ByRef rdata() As FileFormat.EstDanLayWidCxStructure) As Integer    '2014/10/01
        Dim rc As Integer
        Dim errmsg As String
        Dim iwhere As String = ""
        Const Criterion As String = "KIND"
        Dim stp As Integer                                          '2012/03/06
        Dim WhereKind As String = ""     '2014/10/21
        Dim recNum As Integer
        Dim TableName As String = "EstDanLayWidC"
        Dim myReader As SQLiteDataReader

        ' Callers get a one-element array (slot 0 only) whenever no rows match.
        ReDim rdata(0)

        If AutoAccess Then
            Open()
        End If

        '------- 3) データーベースの内容の読込 --------------------
        errmsg = "SELECT * FROM " & TableName

        '---------------------------
        '2014/10/21
        Select Case Flag
            ' Flag 1, 2 and 3 select FCC, CCC and PPP; any other Flag leaves WhereKind empty, and
            ' every row is read.
            Case 1
                WhereKind = "FCC"
            Case 2
                WhereKind = "CCC"
            Case 3
                WhereKind = "PPP"
        End Select

        If WhereKind <> "" Then
            iwhere = " WHERE " & Criterion & "='" & WhereKind & "'"
        End If
        '---------------------------

        recNum = GetRecordNumber(TableName, iwhere)
        ' No matching rows is treated as success: rc is still 0, so the DBNone path returns 0
        ' rather than 10000.
        If recNum < 1 Then : GoTo DBNone
        End If

        ' Index 0 stays unused and data starts at 1, the same layout the writers expect when they
        ' loop from 1.
        ReDim rdata(0 To recNum)

        ' Each element is created first so the column assignments below have an instance to fill.
        For i As Integer = 1 To recNum
            rdata(i) = New FileFormat.EstDanLayWidCxStructure
        Next

        '----------------------------

        If WhereKind <> "" Then
            errmsg = errmsg & iwhere
        End If

        Try
            _command.CommandText = errmsg
            myReader = _command.ExecuteReader()

            ' The count and this SELECT use the same WHERE clause, so stp should run from 1 to
            ' recNum.
            stp = 1
            Do
                If Not myReader.Read() Then Exit Do

                ' Columns are matched by name, so their order does not matter. ID is not copied,
                ' and NULL columns leave the field at its default.
                For columnindex As Integer = 0 To myReader.FieldCount - 1
                    If Not myReader.IsDBNull(columnindex) Then
                        Select Case myReader.GetName(columnindex)
                            Case "KIND" : rdata(stp).KIND = CType(myReader.Item("KIND"), String)
                            Case "OrderNo" : rdata(stp).OrderNo = CType(myReader.Item("OrderNo"), Integer)
                            Case "Fugo" : rdata(stp).Fugo = CType(myReader.Item("Fugo"), String)
                            Case "Width" : rdata(stp).Width = CType(myReader.Item("Width"), Double)
                        End Select
                    End If
                Next   'columnindex

                stp = stp + 1
            Loop
            ' If the count was positive but Read returned nothing, stp stays 1 and the call
            ' reports 10000.
            If stp < 2 Then : rc = 10000
            End If
            myReader.Close()
        Catch ex As SQLiteException
            ' The SQLite error code itself becomes the return value.
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try

        ' This method only ever clears _succeeded and never sets it back to True.
        If rc <> 0 Then : _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If

        Return rc

' Reached only by the GoTo above, where rc is still 0, so this path only closes the connection.
DBNone:
        If rc <> 0 Then : _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If

        ReadEstDanmenLayoutC = 0
    End Function
'
'─────────────────────────────────
'　★EstDanLayWidGを書き込む
'─────────────────────────────────
    Public Function WriteEstDanmenLayoutG(ByVal Flag As Integer, ByVal wdata As FileFormat.EstDanLayWidGxStructure()) As Integer   '2014/10/01
        Dim rc As Integer                                           '2012/03/28
        Dim dataStr As String
        Dim TableName As String
        Dim nowKindName As String = String.Empty        '2014/10/21

        rc = 0 : TableName = "EstDanLayWidG"

        'KIND ごとで上書く：2014/10/21
        Select Case Flag
            ' Flag 1–8 map to eight KIND codes; any other Flag leaves the name empty.
            Case 1 : nowKindName = "GGG"
            Case 2 : nowKindName = "CGG"
            Case 3 : nowKindName = "FGG"
            Case 4 : nowKindName = "CFG"
            Case 5 : nowKindName = "BBB"
            Case 6 : nowKindName = "CBB"
            Case 7 : nowKindName = "FBB"
            Case 8 : nowKindName = "CFB"
        End Select

        If AutoAccess Then
            Open()
        End If
        '1)データベースの作成とオープン
        CreateEstDanmenLayoutGTable(nowKindName)

        ' The Create call has already deleted this KIND's rows, so passing Nothing or an array
        ' with only slot 0 clears that KIND. It returns 0 and skips UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return rc
        End If

        ' The values go in as named parameters; only the table name is concatenated.
        dataStr = "INSERT INTO " & TableName & "("
        dataStr = dataStr & "ID," & "KIND," & "OrderNo," & "Fugo," & "Width)"
        dataStr = dataStr & " VALUES (  "
        dataStr = dataStr & "@ID," & "@KIND," & "@OrderNo," & "@Fugo," & "@Width)"

        Try
            Dim stp As Integer = 0
            For ic As Integer = 1 To UBound(wdata)
                ' For Flag > 0, rows of other KINDs are skipped; Flag 0 or negative writes every
                ' row. With Flag 9 the name is empty, so only rows whose KIND is empty are written
                ' after the whole table was cleared.
                If Flag > 0 And wdata(ic).KIND <> nowKindName Then Continue For        '2016/12/06

                stp += 1
                _command.Parameters.Clear()
                ' ID counts only the written rows, not ic. For example, KINDs GGG, CGG, GGG with
                ' Flag 1 get IDs 1 and 2.
                _command.Parameters.Add("@ID", DbType.Int16).Value = stp
                _command.Parameters.Add("@KIND", DbType.String).Value = wdata(ic).KIND
                _command.Parameters.Add("@OrderNo", DbType.Int16).Value = wdata(ic).OrderNo
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(ic).Fugo
                _command.Parameters.Add("@Width", DbType.Double).Value = wdata(ic).Width
                _command.CommandText = dataStr
                ' ExecuteNonQuery returns rows affected: 1 is turned into 0, and 0 into 10000. rc
                ' is overwritten on each row, so the value after the loop reflects the last
                ' insert.
                rc = _command.ExecuteNonQuery()

                If rc > 0 Then
                    rc = 0
                ElseIf rc = 0 Then
                    rc = 10000
                End If

            Next

        Catch ex As SQLiteException
            ' An exception ends the loop; rows inserted before it are not removed here.
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try

        If rc <> 0 Then : _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If

        ' Job info is updated only after a fully successful write.
        If rc = 0 Then : UpdateJobInfo()
        End If
        Return rc
    End Function

'
'─────────────────────────────────
'　★EstDanLayWidGの作成
'─────────────────────────────────
    Private Function CreateEstDanmenLayoutGTable(ByVal KindName As String) As Boolean

        Dim errmsg As String
        Dim TableName As String = "EstDanLayWidG"
        Const Criterion As String = "KIND"


        CreateEstDanmenLayoutGTable = True
        errmsg = "CREATE TABLE  IF NOT EXISTS " & TableName & "( "
        errmsg = errmsg & "ID INTEGER(4)," &
                            "KIND TEXT(3) ," &
                            "OrderNo INTEGER(4) ," &
                            "Fugo TEXT(32) ," &
                            "Width REAL ," &
                            "Primary Key(ID,KIND) )"

        Try
            _command.CommandText = errmsg

            ' Same creation and per-KIND clearing rule as the C table.
            If _command.ExecuteNonQuery() < 0 Then                        '2015/07/31 既存のレコードは消去する
                If KindName = "" Then
                    ClearTable(TableName)
                Else
                    ' Quotes are doubled exactly as in CreateEstDanmenLayoutCTable.
                    Dim where As String = $"{Criterion} = '{KindName.Replace("'", "''")}'"
                    DeleteRows(TableName, where)
                End If
            End If
        Catch ex As Exception
            CreateEstDanmenLayoutGTable = False
        End Try


    End Function

'
'─────────────────────────────────
'　★EstDanLayWidGの読込
'─────────────────────────────────
    Public Function ReadEstDanmenLayoutG(ByVal Flag As Integer, ByRef rdata() As FileFormat.EstDanLayWidGxStructure) As Integer    '2014/10/01
        Dim rc As Integer
        Dim errmsg As String
        Dim iwhere As String = ""
        Const Criterion As String = "KIND"
        Dim stp As Integer                                          '2012/03/06
        Dim WhereKind As String = ""     '2014/10/21
        Dim recNum As Integer
        Dim TableName As String = "EstDanLayWidG"
        Dim myReader As SQLiteDataReader
        ' An empty result still hands back slot 0 only.
        ReDim rdata(0)

        If AutoAccess Then
            Open()
        End If

        '------- 3) データーベースの内容の読込 --------------------
        errmsg = "SELECT * FROM " & TableName

        '---------------------------
        '2014/10/21
        Select Case Flag
            ' These codes match WriteEstDanmenLayoutG, so the same Flag reads back the rows that
            ' call wrote; Flag 0 or anything above 8 reads all KINDs.
            Case 1
                WhereKind = "GGG"
            Case 2
                WhereKind = "CGG"
            Case 3
                WhereKind = "FGG"
            Case 4
                WhereKind = "CFG"
            Case 5
                WhereKind = "BBB"
            Case 6
                WhereKind = "CBB"
            Case 7
                WhereKind = "FBB"
            Case 8
                WhereKind = "CFB"
        End Select

        If WhereKind <> "" Then
            iwhere = " WHERE " & Criterion & "='" & WhereKind & "'"
        End If
        '---------------------------

        recNum = GetRecordNumber(TableName, iwhere)
        ' No rows returns 0 through DBNone, as in the C reader.
        If recNum < 1 Then : GoTo DBNone
        End If

        ' Slot 0 is unused; rows fill indexes 1 to recNum.
        ReDim rdata(0 To recNum)

        For i As Integer = 1 To recNum
            rdata(i) = New FileFormat.EstDanLayWidGxStructure
        Next

        '----------------------------

        If WhereKind <> "" Then
            errmsg = errmsg & iwhere
        End If
        Try
            _command.CommandText = errmsg
            myReader = _command.ExecuteReader()

            ' Fields are filled by column name, skipping NULLs and the ID column.
            stp = 1
            Do
                If Not myReader.Read() Then Exit Do

                For columnindex As Integer = 0 To myReader.FieldCount - 1
                    If Not myReader.IsDBNull(columnindex) Then
                        Select Case myReader.GetName(columnindex)
                            Case "KIND" : rdata(stp).KIND = CType(myReader.Item("KIND"), String)
                            Case "OrderNo" : rdata(stp).OrderNo = CType(myReader.Item("OrderNo"), Integer)
                            Case "Fugo" : rdata(stp).Fugo = CType(myReader.Item("Fugo"), String)
                            Case "Width" : rdata(stp).Width = CType(myReader.Item("Width"), Double)
                        End Select
                    End If
                Next   'columnindex

                stp = stp + 1
            Loop
            ' A positive count but no rows read gives 10000.
            If stp < 2 Then : rc = 10000
            End If
            myReader.Close()

        Catch ex As SQLiteException
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try

        If rc <> 0 Then : _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If

        Return rc

' Only the GoTo reaches here, with rc still 0.
DBNone:
        If rc <> 0 Then : _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If

        ' The empty case returns success.
        ReadEstDanmenLayoutG = 0
    End Function

'███████████████████████████████████████████████████████████████████
'　★EstDanGListSlabKaburiデータの処理
'███████████████████████████████████████████████████████████████████
'
''─────────────────────────────────
''　★EstDanGListSlabKaburiの作成
''─────────────────────────────────
Private Function CreateDanGListSlabTable(ByVal KindName As String) As Boolean

    Dim errmsg As String
    Dim TableName As String = "EstDanGListSlabKaburi"
    Const Criterion As String = "KIND"

    ' Returns False only if the CREATE or the clearing throws.
    CreateDanGListSlabTable = True
    errmsg = "CREATE TABLE  IF NOT EXISTS " & TableName & "( "
    ' Along with the four key and label columns there are a Kai integer and twelve REAL
    ' measurements, each in an L/R or U/D/L/R pair. The trailing comma lets the key clause follow
    ' on the next line.
    errmsg = errmsg & "ID INTEGER(4)," & "KIND TEXT(3) ," & "OrderNo INTEGER(4) ," & "Fugo TEXT(32) ," & "Kai INTEGER(3) ," & "SlabAtuL REAL ," & "SlabAtuR REAL ," & "SlabLevelL REAL ," & "SlabLevelR REAL ," & "TeibanAtuL REAL ," & "TeibanAtuR REAL ," & "TeibanLevelL REAL ," & "TeibanLevelR REAL ," & "StpKaburiU REAL ," & "StpKaburiD REAL ," & "StpKaburiL REAL ," & "StpKaburiR REAL ,"
    errmsg = errmsg & "Primary Key(ID,KIND) )"

    Try
        _command.CommandText = errmsg
        ' Existing rows are deleted only when ExecuteNonQuery reports a negative count.
        If _command.ExecuteNonQuery() < 0 Then                        '2015/07/31 既存のレコードは消去する
            If KindName = "" Then
                ClearTable(TableName)
            Else
                ' The KIND literal is quoted with doubled apostrophes.
                Dim where As String = $"{Criterion} = '{KindName.Replace("'", "''")}'"
                DeleteRows(TableName, where)
            End If
        End If
    Catch ex As Exception
        CreateDanGListSlabTable = False

    End Try


End Function

'─────────────────────────────────
'　★EstDanGListSlabKaburiデータの書き込み
'─────────────────────────────────
Public Function WriteDanGListSlab(ByVal Flag As Integer, ByVal wdata() As FileFormat.EstDanGListSlabKaburixStructure) As Integer
    Dim rc As Integer                                           '2012/03/28
    Dim TableName As String
    Dim dataStr As String
    Dim KindName As String = String.Empty

    rc = 0 : TableName = "EstDanGListSlabKaburi"

    ' The same eight Flag-to-KIND codes as the G table, so both tables can be written per KIND
    ' with one Flag.
    Select Case Flag
        Case 1 : KindName = "GGG"
        Case 2 : KindName = "CGG"
        Case 3 : KindName = "FGG"
        Case 4 : KindName = "CFG"
        Case 5 : KindName = "BBB"
        Case 6 : KindName = "CBB"
        Case 7 : KindName = "FBB"
        Case 8 : KindName = "CFB"
    End Select

    If AutoAccess Then Open()
    '1)データベースの作成とオープン
    CreateDanGListSlabTable(KindName)

    ' Creation and clearing already ran, so an empty array still removes this KIND's rows.
    If wdata Is Nothing OrElse UBound(wdata) < 1 Then      '2017/01/27
        If AutoAccess Then Close()
        Return rc
    End If

    dataStr = "INSERT INTO " & TableName & "("

    dataStr = dataStr & "ID," & "KIND," & "OrderNo," & "Fugo," & "Kai," & "SlabAtuL," & "SlabAtuR," & "SlabLevelL," & "SlabLevelR," & "TeibanAtuL," & "TeibanAtuR," & "TeibanLevelL," & "TeibanLevelR," & "StpKaburiU," & "StpKaburiD," & "StpKaburiL," & "StpKaburiR)"
    dataStr = dataStr & " VALUES (  "

    dataStr = dataStr & "@ID," & "@KIND," & "@OrderNo," & "@Fugo," & "@Kai," & "@SlabAtuL," & "@SlabAtuR," & "@SlabLevelL," & "@SlabLevelR," & "@TeibanAtuL," & "@TeibanAtuR," & "@TeibanLevelL," & "@TeibanLevelR," & "@StpKaburiU," & "@StpKaburiD," & "@StpKaburiL," & "@StpKaburiR)"


    Try
        Dim stp As Integer = 0
        For ic As Integer = 1 To UBound(wdata)
            ' As in WriteEstDanmenLayoutG, a positive Flag writes only rows of its KIND.
            If Flag > 0 And wdata(ic).KIND <> KindName Then Continue For

            stp += 1
            _command.Parameters.Clear()
            ' IDs restart at 1 for every call and count only the rows written.
            _command.Parameters.Add("@ID", DbType.Int16).Value = stp
            _command.Parameters.Add("@KIND", DbType.String).Value = wdata(ic).KIND
            _command.Parameters.Add("@OrderNo", DbType.Int16).Value = wdata(ic).OrderNo
            _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(ic).Fugo
            ' Kai is sent as Int16, so values beyond its range cannot be stored.
            _command.Parameters.Add("@Kai", DbType.Int16).Value = wdata(ic).Kai
            _command.Parameters.Add("@SlabAtuL", DbType.Double).Value = wdata(ic).SlabAtuL
            _command.Parameters.Add("@SlabAtuR", DbType.Double).Value = wdata(ic).SlabAtuR
            _command.Parameters.Add("@SlabLevelL", DbType.Double).Value = wdata(ic).SlabLevelL
            _command.Parameters.Add("@SlabLevelR", DbType.Double).Value = wdata(ic).SlabLevelR
            _command.Parameters.Add("@TeibanAtuL", DbType.Double).Value = wdata(ic).TeibanAtuL
            _command.Parameters.Add("@TeibanAtuR", DbType.Double).Value = wdata(ic).TeibanAtuR
            _command.Parameters.Add("@TeibanLevelL", DbType.Double).Value = wdata(ic).TeibanLevelL
            _command.Parameters.Add("@TeibanLevelR", DbType.Double).Value = wdata(ic).TeibanLevelR
            _command.Parameters.Add("@StpKaburiU", DbType.Double).Value = wdata(ic).StpKaburiU
            _command.Parameters.Add("@StpKaburiD", DbType.Double).Value = wdata(ic).StpKaburiD
            _command.Parameters.Add("@StpKaburiL", DbType.Double).Value = wdata(ic).StpKaburiL
            _command.Parameters.Add("@StpKaburiR", DbType.Double).Value = wdata(ic).StpKaburiR
            _command.CommandText = dataStr
            ' One affected row means success, and zero rows gives 10000. Only the last row's
            ' result survives the loop.
            rc = _command.ExecuteNonQuery()
            If rc > 0 Then
                rc = 0
            ElseIf rc = 0 Then
                rc = 10000
            End If
        Next ic

    Catch ex As SQLiteException
        rc = ex.ErrorCode
    Catch ex As Exception
        _lastErrorMessage = ex.Message
        rc = 10000
    End Try

    ' A failure clears _succeeded, the connection is closed when AutoAccess is set, and job info
    ' is updated only on success.
    If rc <> 0 Then _succeeded = False
    If AutoAccess Then Close()
    If rc = 0 Then UpdateJobInfo()
    Return rc

End Function


End Class
End Namespace
