' Stores and loads estimated-character settings and sleeve-mark control settings for the Database
' class in SQLite, using "Tbl"-prefixed tables when SystemFlag is True and unprefixed tables
' otherwise. Each write-all method creates its tables, inserts one control row per 1-based array
' entry, and then hands that entry to a per-entry writer under the same TblID. The read methods
' fill control rows, fetch each entry's detail through LoadTmarks, and fall back to DefaultDataSet
' values when there are no rows or an error occurs. All methods share _command, DBname,
' AutoAccess, _succeeded and _lastErrorMessage. In system mode, DBname is redirected before Open,
' so the order of those two steps matters.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SQLite
Imports System.DateTime
Imports System.Math
Imports System.Drawing.Graphics
Imports Microsoft.VisualBasic.FileIO
Imports SCLib4.SCLib

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' 推定文字全てを書き込む(推定文字全て情報を（フィールドを行に）結合したテーブルに書き込む)
    ''' </summary>
    ''' <param name="EstMojiCtrl">推定文字情報</param>
    ''' <param name="SystemFlag">システムＤＢから呼ばれた場合 True</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Public Function WriteEstMojiAll(ByVal EstMojiCtrl() As FileFormat.EstMojiCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        Dim ReturnCode As Integer
        Dim sqlstr As String
        Dim tbl As String

        ' Starts at 0 so that an empty input returns success. The final value is the first nonzero
        ' code, or 0 after the last entry.
        ReturnCode = 0

        '推定文字の情報を取得，書き込みテーブル設定
        If SystemFlag Then
            tbl = "TblEstMojiCtrl"
        Else
            tbl = "EstMojiCtrl"
        End If

        'システムＤＢの場合で，ＤＢ名の指定がない，またはシステムＤＢでない場合，テーブルファイルにする
        If SystemFlag Then
            ' Runs before Open so the connection targets the table file. Example: a DBname ending
            ' in ".sirSys" is kept, while an empty or other name is replaced by
            ' BasicTool.TableFile.
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If

        '初期処理
        If AutoAccess Then Call Open()
        ' Tables are created before the empty-input check, so a call with no entries still leaves
        ' both tables in place. The Boolean result is discarded.
        Call CreateEstMojiTables(SystemFlag)

        '保存対象がなければ、処理を終了
        If EstMojiCtrl Is Nothing OrElse UBound(EstMojiCtrl) < 1 Then
            If AutoAccess Then Call Close()
            Return ReturnCode
        End If

        '推定文字情報を書き込む
        sqlstr = "INSERT INTO " & tbl & "("
        sqlstr = sqlstr & "TblID,"
        sqlstr = sqlstr & "TableName,"
        sqlstr = sqlstr & "UseFlag)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@TblID,"
        sqlstr = sqlstr & "@TableName,"
        sqlstr = sqlstr & "@UseFlag)"

        Try
            ' TblID is the array index, not a value stored in the entry. For example, entries 1..3
            ' become TblID 1, 2 and 3 in both tables. This relies on neither table already holding
            ' those TblIDs, because TblID is the primary key.
            For i As Integer = 1 To UBound(EstMojiCtrl)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = EstMojiCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstMojiCtrl(i).UseFlag
                _command.CommandText = sqlstr
                ReturnCode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected row count (1 for one insert), so any
                ' positive count is normalised to 0. The value is then replaced by the detail
                ' writer's result.
                If ReturnCode > 0 Then ReturnCode = 0
                ' The detail row shares the control row's TblID, and this link is what
                ' ReadEstMoji2 uses to find it again.
                ReturnCode = WriteEstMoji(i, EstMojiCtrl(i).Moji, SystemFlag)
                ' Stops at the first failing entry. Rows inserted before the failure stay in the
                ' database, because no transaction is used.
                If ReturnCode <> 0 Then Exit For
            Next
        Catch ex As SQLiteException
            ' SQLite failures return the provider's ErrorCode. Any other exception returns 10000
            ' and keeps its message in _lastErrorMessage.
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        If ReturnCode <> 0 Then
            _succeeded = False
        End If

        '後処理
        If AutoAccess Then Call Close()

        ' Assigning the function name sets the return value without leaving the function.
        ' WriteSystemInfo still runs after Close, whether the write succeeded or not.
        WriteEstMojiAll = ReturnCode
        Call WriteSystemInfo(SystemFlag)

    End Function

    ''' <summary>
    ''' 推定文字テーブルを作成する
    ''' </summary>
    Private Function CreateEstMojiTables(ByVal SystemFlag As Boolean) As Boolean

        ' The result is True unless a statement throws.
        CreateEstMojiTables = True
        Dim sqlstr1 As String
        Dim sqlstr2 As String
        Dim EstMojiCtrl As String
        Dim EstMoji As String
        ' Uses the same prefix rule as the public methods, so the tables created here match the
        ' ones they write to.
        If SystemFlag Then
            EstMojiCtrl = "TblEstMojiCtrl"
            EstMoji = "TblEstMoji"
        Else
            EstMojiCtrl = "EstMojiCtrl"
            EstMoji = "EstMoji"
        End If

        '推定文字ＤＢの作成
        sqlstr1 = "CREATE TABLE  If Not EXISTS " & EstMojiCtrl & "( "
        ' TblID is the primary key in both tables. Its value in EstMojiCtrl pairs each control row
        ' with exactly one EstMoji row.
        sqlstr1 = sqlstr1 & "TblID Integer(4) Primary Key,"
        sqlstr1 = sqlstr1 & "TableName TEXT(50) ,"
        sqlstr1 = sqlstr1 & "UseFlag TEXT(1) "
        sqlstr1 = sqlstr1 & ")"

        '推定文字ＤＢの作成
        sqlstr2 = "CREATE TABLE  If Not EXISTS " & EstMoji & "( "
        sqlstr2 = sqlstr2 & "TblID Integer(4) Primary Key,"
        sqlstr2 = sqlstr2 & "FontName TEXT(50) ,"
        ' The MH* size values and HoopStpSizeRatio are REAL and are bound as Double by
        ' WriteEstMoji. HoopStpMarkType is an integer column bound as Int16.
        sqlstr2 = sqlstr2 & "MHTitle REAL ,"
        sqlstr2 = sqlstr2 & "MHScale REAL ,"
        sqlstr2 = sqlstr2 & "MHKai REAL ,"
        sqlstr2 = sqlstr2 & "MHFugo REAL ,"
        sqlstr2 = sqlstr2 & "MHSunpo REAL ,"
        sqlstr2 = sqlstr2 & "MHItem REAL ,"
        sqlstr2 = sqlstr2 & "MHValue REAL ,"
        sqlstr2 = sqlstr2 & "HoopStpSizeRatio REAL ,"
        sqlstr2 = sqlstr2 & "HoopStpMarkType Integer(1) "
        sqlstr2 = sqlstr2 & ")"

        Try
            _command.CommandText = sqlstr1
            ' A negative result from the CREATE statement triggers ClearTable for that table.
            ' Otherwise an existing table is left as it is.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable(EstMojiCtrl)
            End If
            _command.CommandText = sqlstr2
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable(EstMoji)
            End If
        Catch ex As Exception
            CreateEstMojiTables = False
        End Try

    End Function

    ''' <summary>
    ''' 推定文字テーブル情報を読み込む
    ''' </summary>
    ''' <param name="TblID">テーブルID</param>
    ''' <param name="Moji">推定文字情報</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Private Function ReadEstMoji2(ByVal TblID As Integer, ByRef Moji As FileFormat.EstMojixStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ReturnCode As Integer = 0
        Dim sqlstr As String
        Dim dr As SQLiteDataReader
        Dim tbl As String
        Dim WhereCon As String
        Dim HitFlag As Boolean = False
        ' Moji is replaced before the query runs, so callers always receive a new structure, even
        ' on failure. Columns that are missing or NULL keep the structure's default values.
        Moji = New FileFormat.EstMojixStructure

        If SystemFlag Then
            tbl = "TblEstMoji"
        Else
            tbl = "EstMoji"
        End If
        'データ取得
        WhereCon = " WHERE TblID=" & TblID
        sqlstr = "Select * FROM " & tbl & WhereCon
        Try
            _command.CommandText = sqlstr
            dr = _command.ExecuteReader
            ' Only the first matching row is read. Because TblID is the primary key, at most one
            ' row can match.
            dr.Read()
            If dr.HasRows Then
                For i As Integer = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped so that assigning from dr.Item cannot fail on
                    ' DBNull.
                    If dr.IsDBNull(i) = True Then Continue For
                    ' Fields are matched by column name, not position, so extra or reordered
                    ' columns are harmless. Unknown column names are ignored.
                    Select Case dr.GetName(i)
                        Case "FontName"
                            Moji.FontName = dr.Item("FontName")
                        Case "MHTitle"
                            Moji.MHTitle = dr.Item("MHTitle")
                        Case "MHScale"
                            Moji.MHScale = dr.Item("MHScale")
                        Case "MHKai"
                            Moji.MHKai = dr.Item("MHKai")
                        Case "MHFugo"
                            Moji.MHFugo = dr.Item("MHFugo")
                        Case "MHSunpo"
                            Moji.MHSunpo = dr.Item("MHSunpo")
                        Case "MHItem"
                            Moji.MHItem = dr.Item("MHItem")
                        Case "MHValue"
                            Moji.MHValue = dr.Item("MHValue")
                        Case "HoopStpSizeRatio"
                            Moji.HoopStpSizeRatio = dr.Item("HoopStpSizeRatio")
                        Case "HoopStpMarkType"
                            Moji.HoopStpMarkType = dr.Item("HoopStpMarkType")
                    End Select
                Next
                HitFlag = True
            End If
            dr.Close()
            If HitFlag = False Then
                ' A missing row is reported as 10000, the same code used for non-SQLite
                ' exceptions.
                ReturnCode = 10000
            End If
        Catch ex As SQLiteException
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        Return ReturnCode

    End Function

    ''' <summary>
    ''' 推定文字テーブルへの書き込み
    ''' </summary>
    ''' <param name="TblID">テーブルID</param>
    ''' <param name="Moji">推定文字情報</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Private Function WriteEstMoji(ByVal TblID As Integer, ByVal Moji As FileFormat.EstMojixStructure, ByVal SystemFlag As Boolean) As Integer

        Dim ReturnCode As Integer = 0
        Dim sqlstr As String
        Dim tbl As String

        If SystemFlag Then
            tbl = "TblEstMoji"
        Else
            tbl = "EstMoji"
        End If
        ' A Nothing Moji writes nothing and still reports success. The caller's control row is
        ' then left without a matching detail row.
        If Moji Is Nothing Then
            Return ReturnCode
        End If
        '推定文字を書き込む
        sqlstr = "INSERT INTO " & tbl & "("
        sqlstr = sqlstr & "TblID,"
        sqlstr = sqlstr & "FontName,"
        sqlstr = sqlstr & "MHTitle,"
        sqlstr = sqlstr & "MHScale,"
        sqlstr = sqlstr & "MHKai,"
        sqlstr = sqlstr & "MHFugo,"
        sqlstr = sqlstr & "MHSunpo,"
        sqlstr = sqlstr & "MHItem,"
        sqlstr = sqlstr & "MHValue,"
        sqlstr = sqlstr & "HoopStpSizeRatio,"
        sqlstr = sqlstr & "HoopStpMarkType)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@TblID,"
        sqlstr = sqlstr & "@FontName,"
        sqlstr = sqlstr & "@MHTitle,"
        sqlstr = sqlstr & "@MHScale,"
        sqlstr = sqlstr & "@MHKai,"
        sqlstr = sqlstr & "@MHFugo,"
        sqlstr = sqlstr & "@MHSunpo,"
        sqlstr = sqlstr & "@MHItem,"
        sqlstr = sqlstr & "@MHValue,"
        sqlstr = sqlstr & "@HoopStpSizeRatio,"
        sqlstr = sqlstr & "@HoopStpMarkType)"

        Try
            'データオブジェクトの設定
            _command.Parameters.Clear()
            ' TblID and HoopStpMarkType are bound as Int16, so their values must fit in
            ' -32768..32767.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@FontName", DbType.String).Value = Moji.FontName
            _command.Parameters.Add("@MHTitle", DbType.Double).Value = Moji.MHTitle
            _command.Parameters.Add("@MHScale", DbType.Double).Value = Moji.MHScale
            _command.Parameters.Add("@MHKai", DbType.Double).Value = Moji.MHKai
            _command.Parameters.Add("@MHFugo", DbType.Double).Value = Moji.MHFugo
            _command.Parameters.Add("@MHSunpo", DbType.Double).Value = Moji.MHSunpo
            _command.Parameters.Add("@MHItem", DbType.Double).Value = Moji.MHItem
            _command.Parameters.Add("@MHValue", DbType.Double).Value = Moji.MHValue
            _command.Parameters.Add("@HoopStpSizeRatio", DbType.Double).Value = Moji.HoopStpSizeRatio
            _command.Parameters.Add("@HoopStpMarkType", DbType.Int16).Value = Moji.HoopStpMarkType
            _command.CommandText = sqlstr
            ReturnCode = _command.ExecuteNonQuery()
            ' One inserted row gives 1, which becomes 0 for success.
            If ReturnCode > 0 Then ReturnCode = 0
        Catch ex As SQLiteException
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        Return ReturnCode

    End Function

    ''' <summary>
    ''' 鞘管(管種類･別改番）情報を全て読み込む
    ''' </summary>
    ''' <param name="EstTmarkCtrl">鞘管情報</param>
    ''' <param name="SystemFlag">システムＤＢから呼ばれた場合 True</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Public Function ReadEstTmarkAll(ByRef EstTmarkCtrl() As FileFormat.EstTmarkCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        Dim ReturnCode As Integer
        Dim sqlstr As String
        Dim dr As SQLiteDataReader
        Dim tbl As String
        ' Defaults are built up front so that both the no-rows path and the error path can return
        ' them.
        Dim DefaultTmark() As FileFormat.EstTmarkCtrlxStructure = DefaultDataSet.SetDefaultEstTmark()

        ' The array is reset first, so the caller's previous contents are never merged with the
        ' rows read here.
        ReDim EstTmarkCtrl(0)

        '読み込みテーブル設定
        If SystemFlag Then
            tbl = "TblEstTmarkCtrl"
        Else
            tbl = "EstTmarkCtrl"
        End If

        'システムＤＢの場合で，ＤＢ名の指定がない，またはシステムＤＢでない場合，テーブルファイルにする
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If

        '初期処理
        If AutoAccess Then Call Open()

        'レコードがなければ既定値を返す
        Dim cnt As Integer = GetRecordNumber(tbl, "")
        If cnt < 1 Then
            If AutoAccess Then Call Close()
            EstTmarkCtrl = DefaultTmark
            Return 0
        End If

        ' Sized cnt so that slots 1..cnt hold the rows and slot 0 stays unused. Example: 3 rows
        ' give UBound 3.
        ReDim EstTmarkCtrl(cnt)
        For i As Integer = 1 To cnt
            EstTmarkCtrl(i) = New FileFormat.EstTmarkCtrlxStructure
        Next

        'データ取得
        sqlstr = "Select * FROM " & tbl
        Try
            _command.CommandText = sqlstr
            dr = _command.ExecuteReader
            ' cnt is reused as the fill position, so rows go into slots 1, 2, ... in the order the
            ' query returns them.
            cnt = 0
            Do
                dr.Read()
                If Not dr.HasRows Then Exit Do
                cnt = cnt + 1
                For i As Integer = 0 To dr.FieldCount - 1
                    If dr.IsDBNull(i) = True Then Continue For
                    Select Case dr.GetName(i)
                        ' Only TblID, TableName, UseFlag and TableVersion are taken from the
                        ' control row. Diameter is filled separately below.
                        Case "TblID"
                            EstTmarkCtrl(cnt).TblID = dr.Item("TblID")
                        Case "TableName"
                            EstTmarkCtrl(cnt).TableName = dr.Item("TableName")
                        Case "UseFlag"
                            EstTmarkCtrl(cnt).UseFlag = dr.Item("UseFlag")
                        Case "TableVersion"
                            EstTmarkCtrl(cnt).TableVersion = dr.Item("TableVersion")
                    End Select
                Next
            Loop
            dr.Close()
            If cnt = 0 Then
                ReturnCode = 10000
            Else
                ReturnCode = 0
                For i As Integer = 1 To cnt
                    ' LoadTmarks receives each entry's stored TblID, not its array index, together
                    ' with that entry's Diameter array. ReturnCode ends as the result of the last
                    ' call.
                    ReturnCode = LoadTmarks(EstTmarkCtrl(i).TblID, EstTmarkCtrl(i).Diameter, SystemFlag)
                Next
            End If
        Catch ex As SQLiteException
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        If ReturnCode <> 0 Then
            ' Any nonzero code discards the partly filled array and returns the default set, while
            ' _succeeded records the failure.
            EstTmarkCtrl = DefaultTmark
            _succeeded = False
        End If

        '後処理
        If AutoAccess Then Call Close()

        Return ReturnCode

    End Function

    ''' <summary>
    ''' 使用中の鞘管(管種類･別改番）情報を読み込む
    ''' </summary>
    ''' <param name="EstTmark">鞘管情報</param>
    ''' <param name="SystemFlag">システムＤＢから呼ばれた場合 True</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Public Function ReadEstTmark(ByRef EstTmark As FileFormat.EstTmarkCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        Dim ReturnCode As Integer
        Dim sqlstr As String
        Dim dr As SQLiteDataReader
        Dim tbl As String
        Dim TblID As Integer = 0
        Dim TableVersion As Integer = 0
        Dim cnt As Integer
        Dim DefaultTmark As New FileFormat.EstTmarkCtrlxStructure
        ' Here the default set is used only to find the entry whose UseFlag is "1". It becomes the
        ' fallback result.
        Dim DefaultSet() As FileFormat.EstTmarkCtrlxStructure = DefaultDataSet.SetDefaultEstTmark()

        '既定値のうち使用中のものを複製する
        For i As Integer = 1 To UBound(DefaultSet)
            If DefaultSet(i).UseFlag = "1" Then
                ' Each nested array keeps the source's UBound, so the 1-based indexing (slot 0
                ' unused) is preserved at every level.
                ReDim DefaultTmark.Diameter(UBound(DefaultSet(i).Diameter))
                For j As Integer = 1 To UBound(DefaultSet(i).Diameter)
                    DefaultTmark.Diameter(j) = New FileFormat.EstTmarkxStructure(DefaultSet(i).Diameter(j).KEI, DefaultSet(i).Diameter(j).DrawSize, DefaultSet(i).Diameter(j).MarkOffset)
                    ReDim DefaultTmark.Diameter(j).Line(UBound(DefaultSet(i).Diameter(j).Line))
                    For k As Integer = 1 To UBound(DefaultSet(i).Diameter(j).Line)
                        DefaultTmark.Diameter(j).Line(k) = New FileFormat.EstTmarkLinexStructure(DefaultSet(i).Diameter(j).Line(k).Sx, DefaultSet(i).Diameter(j).Line(k).Sy, DefaultSet(i).Diameter(j).Line(k).Ex, DefaultSet(i).Diameter(j).Line(k).Ey)
                    Next
                    ReDim DefaultTmark.Diameter(j).Circle(UBound(DefaultSet(i).Diameter(j).Circle))
                    For k As Integer = 1 To UBound(DefaultSet(i).Diameter(j).Circle)
                        DefaultTmark.Diameter(j).Circle(k) = New FileFormat.EstTmarkCirclexStructure(DefaultSet(i).Diameter(j).Circle(k).Cx, DefaultSet(i).Diameter(j).Circle(k).Cy, DefaultSet(i).Diameter(j).Circle(k).Radius, DefaultSet(i).Diameter(j).Circle(k).RotS, DefaultSet(i).Diameter(j).Circle(k).RotE)
                    Next
                Next
                ' Only the first default entry with UseFlag "1" is copied.
                Exit For
            End If
        Next

        ' Replaced up front so that stale caller data never survives the read.
        EstTmark = New FileFormat.EstTmarkCtrlxStructure

        '読み込みテーブル設定
        If SystemFlag Then
            tbl = "TblEstTmarkCtrl"
        Else
            tbl = "EstTmarkCtrl"
        End If

        'システムＤＢの場合で，ＤＢ名の指定がない，またはシステムＤＢでない場合，テーブルファイルにする
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If

        '初期処理
        If AutoAccess Then Call Open()

        'データ取得
        sqlstr = "Select * FROM " & tbl
        ' Selects control rows marked "1". Only the first returned row is used, so if several are
        ' marked, the first one wins.
        sqlstr = sqlstr & " WHERE UseFlag='1'"
        Try
            _command.CommandText = sqlstr
            dr = _command.ExecuteReader
            cnt = 0
            dr.Read()
            If dr.HasRows Then
                cnt = cnt + 1
                For i As Integer = 0 To dr.FieldCount - 1
                    ' If TblID or TableVersion is NULL, the local initial value 0 is kept.
                    If dr.IsDBNull(i) = True Then Continue For
                    Select Case dr.GetName(i)
                        Case "TblID"
                            TblID = dr.Item("TblID")
                        Case "TableVersion"
                            TableVersion = dr.Item("TableVersion")
                    End Select
                Next
                EstTmark.TblID = TblID
                EstTmark.TableVersion = TableVersion
            End If
            dr.Close()
            If cnt = 0 Then
                ReturnCode = 10000
            Else
                ReturnCode = 0
                ' cnt is 0 or 1 at this point, so this loop runs at most once and the result comes
                ' from a single LoadTmarks call for the selected TblID.
                For i As Integer = 1 To cnt
                    ReturnCode = LoadTmarks(TblID, EstTmark.Diameter, SystemFlag)
                Next
            End If
        Catch ex As SQLiteException
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        If ReturnCode <> 0 Then
            ' On any failure the caller gets the deep copy of the in-use default entry, not a
            ' partly filled structure.
            EstTmark = DefaultTmark
            _succeeded = False
        End If

        '後処理
        If AutoAccess Then Call Close()

        Return ReturnCode

    End Function

    ''' <summary>
    ''' 鞘管(管種類･別改番）情報を全て書き込む
    ''' </summary>
    ''' <param name="EstTmarkCtrl">鞘管情報</param>
    ''' <param name="SystemFlag">システムＤＢから呼ばれた場合 True</param>
    ''' <returns>0:正常 それ以外:エラーコード</returns>
    Public Function WriteEstTmarkAll(ByRef EstTmarkCtrl() As FileFormat.EstTmarkCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        Dim ReturnCode As Integer
        Dim sqlstr As String
        Dim tbl As String

        ReturnCode = 0

        '書き込みテーブル設定
        If SystemFlag Then
            tbl = "TblEstTmarkCtrl"
        Else
            tbl = "EstTmarkCtrl"
        End If

        'システムＤＢの場合で，ＤＢ名の指定がない，またはシステムＤＢでない場合，テーブルファイルにする
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If

        '初期処理
        If AutoAccess Then Call Open()
        ' Tables are created before the empty-input check, so an empty call still leaves the
        ' tables in place.
        Call CreateEstTmarkTables(SystemFlag)

        '保存対象がなければ、処理を終了
        If EstTmarkCtrl Is Nothing OrElse UBound(EstTmarkCtrl) < 1 Then
            If AutoAccess Then Call Close()
            Return ReturnCode
        End If

        '鞘管情報を書き込む
        sqlstr = "INSERT INTO " & tbl & "("
        sqlstr = sqlstr & "TblID,"
        sqlstr = sqlstr & "TableName,"
        sqlstr = sqlstr & "UseFlag,"
        sqlstr = sqlstr & "TableVersion)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@TblID,"
        sqlstr = sqlstr & "@TableName,"
        sqlstr = sqlstr & "@UseFlag,"
        sqlstr = sqlstr & "@TableVersion)"

        Try
            For i As Integer = 1 To UBound(EstTmarkCtrl)
                _command.Parameters.Clear()
                ' As in WriteEstMojiAll, the index i becomes TblID, whatever the entry's own TblID
                ' field holds. Both values must fit in Int16.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = EstTmarkCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstTmarkCtrl(i).UseFlag
                ' TableVersion is always written as 1. The entry's own TableVersion field is not
                ' read.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 1
                _command.CommandText = sqlstr
                ReturnCode = _command.ExecuteNonQuery()
                If ReturnCode > 0 Then ReturnCode = 0
                ' SaveTmarks gets the same index i, so the detail rows are keyed to the control
                ' row that was just inserted. A nonzero result stops the loop, and earlier rows
                ' stay written.
                ReturnCode = SaveTmarks(i, EstTmarkCtrl(i).Diameter, SystemFlag)
                If ReturnCode <> 0 Then Exit For
            Next
        Catch ex As SQLiteException
            ReturnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReturnCode = 10000
        End Try

        If ReturnCode <> 0 Then
            _succeeded = False
        End If

        '後処理
        If AutoAccess Then Call Close()

        ' Called after Close and whatever ReturnCode is. The code returned is the one from the
        ' insert loop.
        Call WriteSystemInfo(SystemFlag)
        Return ReturnCode

    End Function

End Class
End Namespace
