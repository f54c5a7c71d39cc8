' Reads and writes settings in a SQLite database as members of the Database class. LoadTagItems
' counts the tag rows for one drawing ID, number and tag ID, sizes a 1-based item array to that
' count, then fills each item's Tag and Value from a query that uses the same filter. WriteEstmSet
' picks the system or regular settings table, opens the connection when AutoAccess is set, makes
' sure the table exists, and inserts one row built from a nested settings structure. Both methods
' use the shared _command, set _succeeded to False and record _lastErrorMessage on failure, and
' return 0 for success, 10000 for a general failure or a SQLite error code.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

    '非公開変数の定義

    Private Function LoadTagItems(ByVal ZumenDataID As Integer, ByVal No As Integer, ByVal TagID As Integer,
        ByRef data As FileFormat.FuseJikuPropSekoTagxStructure) As Integer

        ' Starts from success. Every later exit returns errcode explicitly.
        LoadTagItems = 0

        ' Error bits build up here: both catch blocks combine codes with Or rather than replacing
        ' them.
        Dim errcode As Integer = 0
        Dim sql As String
        Dim jyoken As String = ""
        Dim recNum As Integer
        Dim i As Integer
        Dim reader As SQLiteDataReader = Nothing
        ' Besides Tag and Value, the table is filtered on the ID, ZumenNo and TagID columns.
        Dim tableName As String = "FuseJikuZumenTagItem"


        '初期化
        ReDim data.Item(0)

        '条件式設定
        sql = "SELECT * FROM " & tableName
        ' The filter is built by joining the Integer arguments into the text. The same filter
        ' string feeds both the count and the SELECT, so the array size matches the rows the query
        ' selects.
        jyoken = " WHERE ID=" & ZumenDataID
        jyoken = jyoken & " AND ZumenNo=" & No
        jyoken = jyoken & " AND TagID=" & TagID

        ' The count decides the array size before any row is read.
        recNum = GetRecordNumber(tableName, jyoken)

        ' errcode is still 0 here, so an empty match returns 0 and leaves data holding only the
        ' unused element 0.
        If recNum < 1 Then
            If errcode <> 0 Then
                _succeeded = False
            End If
            If AutoAccess Then
                Close()
            End If
            Return 0
        End If

        ' The array is 1-based. For example, recNum = 3 gives ReDim Item(3), which is indices 0 to
        ' 3, and rows go into 1, 2 and 3 while element 0 stays unused.
        data.ItemNum = recNum
        ReDim data.Item(recNum)
        ' Each slot gets its own new item before the read loop assigns its Tag or Value.
        For i = 1 To recNum
            data.Item(i) = New FileFormat.FuseJikuPropTagItemxStructure
        Next

        sql = sql & jyoken
        '値の取得
        Try

            ' _command is shared with the class's other methods, so its text is overwritten here.
            _command.CommandText = sql

            '値の取得
            reader = _command.ExecuteReader()
            ' recNum is reused as the 1-based index of the current row, counting up from the first
            ' row read.
            recNum = 0
            Do
                reader.Read()
                If reader.HasRows = False Then
                    Exit Do
                End If
                recNum = recNum + 1

                ' Every column of SELECT * is visited, but only Tag and Value are copied. The
                ' filter columns are ignored.
                For i = 0 To reader.FieldCount - 1

                    ' A NULL column is skipped, so that field keeps whatever the new item holds.
                    If reader.IsDBNull(i) Then
                        Continue For
                    End If

                    ' Columns are matched by name, not by position, so column order in the table
                    ' does not matter.
                    Select Case reader.GetName(i)
                        Case "Tag"
                            data.Item(recNum).Tag = CStr(reader("Tag"))
                        Case "Value"
                            data.Item(recNum).Value = CStr(reader("Value"))
                    End Select

                Next

            Loop

            reader.Close()

            ' If no row was numbered after reading, the call is marked as failed even though the
            ' count said rows existed.
            If recNum = 0 Then
                '該当するレコードがない
                errcode = 10000
            End If

        Catch myException As SQLiteException
            'SQL関連のエラー
            errcode = errcode Or myException.ErrorCode

        Catch ex As Exception
            'SQL関連のエラー以外
            _lastErrorMessage = ex.Message()
            ' Non-SQLite failures add 10000 to any code already set. The message is kept in
            ' _lastErrorMessage for the caller.
            errcode = errcode Or 10000

        Finally
            ' This runs on every path, so a reader left open by an exception inside the loop is
            ' still closed.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()

        End Try

        ' On any error the output is emptied to ItemNum 0 and a lone element 0, so callers never
        ' see partly filled items with a failure code.
        If errcode <> 0 Then
            data.ItemNum = 0
            ReDim data.Item(0)

            _succeeded = False
        End If

        ' This is 0 when rows were read cleanly. Otherwise it is 10000 and/or SQLite error bits
        ' combined by Or.
        Return errcode

    End Function

    '設定値の書き込み処理 v18.9.19
    Public Function WriteEstmSet(ByVal EstmSet As FileFormat.EstmSetxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        ' This stays 0 unless the insert fails. A nonzero value also skips UpdateJobInfo at the
        ' end.
        Dim errcode As Integer
        Dim sql As String
        Dim recNum As Integer
        Dim tablename As String

        WriteEstmSet = 0
        errcode = 0

        ' SystemFlag selects the target table: TblEstmSet for system settings, EstmSet otherwise.
        ' CreateEstmTable receives the same flag below.
        If SystemFlag Then
            tablename = "TblEstmSet"
        Else
            tablename = "EstmSet"
        End If

        'テーブルにDBデータがない場合
        If SystemFlag Then
            ' In system mode, a DBname that is empty or lacks ".sirSys" is replaced by
            ' BasicTool.TableFile before Open runs. The new DBname stays set after this call
            ' returns.
            If DBname = "" OrElse Not DBname.Contains(".sirSys") Then
                DBname = BasicTool.TableFile
            End If
        End If

        ' The connection is opened only when AutoAccess is set. Otherwise the caller must already
        ' have it open, because CreateEstmTable and the insert both run next.
        If AutoAccess Then
            Open()
        End If
        ' The table is created or checked before the null test, so even a call with no settings
        ' leaves the table in place.
        CreateEstmTable(SystemFlag)

        ' With no settings there is nothing to insert: the method closes if it opened and returns
        ' 0 without calling UpdateJobInfo.
        If EstmSet Is Nothing Then

            If AutoAccess Then
                Close()
            End If

            Return errcode
        End If

        '追加Insert文の設定
        sql = "INSERT INTO " & tablename & "("
        ' The 53 columns here, the 53 placeholders in VALUES and the 53 parameters added below
        ' must stay in the same order and match one to one. A new setting needs an entry in all
        ' three places.
        sql = sql & "Conc_Hasi_HariDuplicateFlag,"
        sql = sql & "Conc_Hasi_HariDuplicateArea,"
        sql = sql & "Conc_Hasi_KabeDuplicateFlag,"
        sql = sql & "Conc_Hasi_KabeDuplicateArea,"
        sql = sql & "Conc_Hari_KabeDuplicateFlag,"
        sql = sql & "Conc_Hari_KabeDuplicateArea,"
        sql = sql & "Conc_Hari_SlabDuplicateFlag,"
        sql = sql & "Conc_Hari_SlabDuplicateArea,"
        sql = sql & "Conc_KabeFormwork_OpenFlag,"
        sql = sql & "Conc_KabeFormwork_OpenArea,"
        sql = sql & "Conc_KabeVolume_OpenFlag,"
        sql = sql & "Conc_KabeVolume_OpenVolume,"
        sql = sql & "Rebar_Teishaku_KEI,"
        sql = sql & "Rebar_Teishaku_Length1,"
        sql = sql & "Rebar_Teishaku_Length2,"
        sql = sql & "Rebar_HoopStpType,"
        sql = sql & "Rebar_Tugite_Default_OneNum,"
        sql = sql & "Rebar_Tugite_Default_LengLength,"
        sql = sql & "Rebar_Tugite_Default_LengNum,"
        sql = sql & "Rebar_Tugite_Default_FutoKEI,"
        sql = sql & "Rebar_Tugite_Default_FutoLength,"
        sql = sql & "Rebar_Tugite_Default_FutoNum,"
        sql = sql & "Rebar_Tugite_Default_HosoLength,"
        sql = sql & "Rebar_Tugite_Default_HosoNum,"
        sql = sql & "Rebar_Tugite_GGG_OneNum,"
        sql = sql & "Rebar_Tugite_GGG_LengLength,"
        sql = sql & "Rebar_Tugite_GGG_LengNum,"
        sql = sql & "Rebar_Tugite_GGG_FutoKEI,"
        sql = sql & "Rebar_Tugite_GGG_FutoLength,"
        sql = sql & "Rebar_Tugite_GGG_FutoNum,"
        sql = sql & "Rebar_Tugite_GGG_HosoLength,"
        sql = sql & "Rebar_Tugite_GGG_HosoNum,"
        sql = sql & "Rebar_Tugite_FGG_OneNum,"
        sql = sql & "Rebar_Tugite_FGG_LengLength,"
        sql = sql & "Rebar_Tugite_FGG_LengNum,"
        sql = sql & "Rebar_Tugite_FGG_FutoKEI,"
        sql = sql & "Rebar_Tugite_FGG_FutoLength,"
        sql = sql & "Rebar_Tugite_FGG_FutoNum,"
        sql = sql & "Rebar_Tugite_FGG_HosoLength,"
        sql = sql & "Rebar_Tugite_FGG_HosoNum,"
        sql = sql & "Rebar_Tugite_BBB_FutoKEI,"
        sql = sql & "Rebar_Tugite_BBB_FutoLength,"
        sql = sql & "Rebar_Tugite_BBB_FutoNum,"
        sql = sql & "Rebar_Tugite_BBB_HosoLength,"
        sql = sql & "Rebar_Tugite_BBB_HosoNum,"
        sql = sql & "Rebar_Tugite_FBB_FutoKEI,"
        sql = sql & "Rebar_Tugite_FBB_FutoLength,"
        sql = sql & "Rebar_Tugite_FBB_FutoNum,"
        sql = sql & "Rebar_Tugite_FBB_HosoLength,"
        sql = sql & "Rebar_Tugite_FBB_HosoNum,"
        sql = sql & "Steel_HariOsae,"
        sql = sql & "Steel_KobariOsae,"
        sql = sql & "Rebar_CapUseType)"

        ' Each placeholder is the column name with a leading @, which is the name the parameters
        ' are added under.
        sql = sql & " VALUES (  "
        sql = sql & "@Conc_Hasi_HariDuplicateFlag,"
        sql = sql & "@Conc_Hasi_HariDuplicateArea,"
        sql = sql & "@Conc_Hasi_KabeDuplicateFlag,"
        sql = sql & "@Conc_Hasi_KabeDuplicateArea,"
        sql = sql & "@Conc_Hari_KabeDuplicateFlag,"
        sql = sql & "@Conc_Hari_KabeDuplicateArea,"
        sql = sql & "@Conc_Hari_SlabDuplicateFlag,"
        sql = sql & "@Conc_Hari_SlabDuplicateArea,"
        sql = sql & "@Conc_KabeFormwork_OpenFlag,"
        sql = sql & "@Conc_KabeFormwork_OpenArea,"
        sql = sql & "@Conc_KabeVolume_OpenFlag,"
        sql = sql & "@Conc_KabeVolume_OpenVolume,"
        sql = sql & "@Rebar_Teishaku_KEI,"
        sql = sql & "@Rebar_Teishaku_Length1,"
        sql = sql & "@Rebar_Teishaku_Length2,"
        sql = sql & "@Rebar_HoopStpType,"
        sql = sql & "@Rebar_Tugite_Default_OneNum,"
        sql = sql & "@Rebar_Tugite_Default_LengLength,"
        sql = sql & "@Rebar_Tugite_Default_LengNum,"
        sql = sql & "@Rebar_Tugite_Default_FutoKEI,"
        sql = sql & "@Rebar_Tugite_Default_FutoLength,"
        sql = sql & "@Rebar_Tugite_Default_FutoNum,"
        sql = sql & "@Rebar_Tugite_Default_HosoLength,"
        sql = sql & "@Rebar_Tugite_Default_HosoNum,"
        sql = sql & "@Rebar_Tugite_GGG_OneNum,"
        sql = sql & "@Rebar_Tugite_GGG_LengLength,"
        sql = sql & "@Rebar_Tugite_GGG_LengNum,"
        sql = sql & "@Rebar_Tugite_GGG_FutoKEI,"
        sql = sql & "@Rebar_Tugite_GGG_FutoLength,"
        sql = sql & "@Rebar_Tugite_GGG_FutoNum,"
        sql = sql & "@Rebar_Tugite_GGG_HosoLength,"
        sql = sql & "@Rebar_Tugite_GGG_HosoNum,"
        sql = sql & "@Rebar_Tugite_FGG_OneNum,"
        sql = sql & "@Rebar_Tugite_FGG_LengLength,"
        sql = sql & "@Rebar_Tugite_FGG_LengNum,"
        sql = sql & "@Rebar_Tugite_FGG_FutoKEI,"
        sql = sql & "@Rebar_Tugite_FGG_FutoLength,"
        sql = sql & "@Rebar_Tugite_FGG_FutoNum,"
        sql = sql & "@Rebar_Tugite_FGG_HosoLength,"
        sql = sql & "@Rebar_Tugite_FGG_HosoNum,"
        sql = sql & "@Rebar_Tugite_BBB_FutoKEI,"
        sql = sql & "@Rebar_Tugite_BBB_FutoLength,"
        sql = sql & "@Rebar_Tugite_BBB_FutoNum,"
        sql = sql & "@Rebar_Tugite_BBB_HosoLength,"
        sql = sql & "@Rebar_Tugite_BBB_HosoNum,"
        sql = sql & "@Rebar_Tugite_FBB_FutoKEI,"
        sql = sql & "@Rebar_Tugite_FBB_FutoLength,"
        sql = sql & "@Rebar_Tugite_FBB_FutoNum,"
        sql = sql & "@Rebar_Tugite_FBB_HosoLength,"
        sql = sql & "@Rebar_Tugite_FBB_HosoNum,"
        sql = sql & "@Steel_HariOsae,"
        sql = sql & "@Steel_KobariOsae,"
        sql = sql & "@Rebar_CapUseType)"

        Try
            ' _command is shared, so parameters left from an earlier call are cleared first.
            ' Otherwise duplicate names could remain bound.
            _command.Parameters.Clear()
            ' Flags and type codes are bound as Int16, areas, volumes and lengths as Double, and
            ' KEI values as String.
            _command.Parameters.Add("@Conc_Hasi_HariDuplicateFlag", DbType.Int16).Value = EstmSet.Conc.Hasi.HariDuplicateFlag
            _command.Parameters.Add("@Conc_Hasi_HariDuplicateArea", DbType.Double).Value = EstmSet.Conc.Hasi.HariDuplicateArea
            _command.Parameters.Add("@Conc_Hasi_KabeDuplicateFlag", DbType.Int16).Value = EstmSet.Conc.Hasi.KabeDuplicateFlag
            _command.Parameters.Add("@Conc_Hasi_KabeDuplicateArea", DbType.Double).Value = EstmSet.Conc.Hasi.KabeDuplicateArea
            _command.Parameters.Add("@Conc_Hari_KabeDuplicateFlag", DbType.Int16).Value = EstmSet.Conc.Hari.KabeDuplicateFlag
            _command.Parameters.Add("@Conc_Hari_KabeDuplicateArea", DbType.Double).Value = EstmSet.Conc.Hari.KabeDuplicateArea
            _command.Parameters.Add("@Conc_Hari_SlabDuplicateFlag", DbType.Int16).Value = EstmSet.Conc.Hari.SlabDuplicateFlag
            _command.Parameters.Add("@Conc_Hari_SlabDuplicateArea", DbType.Double).Value = EstmSet.Conc.Hari.SlabDuplicateArea
            _command.Parameters.Add("@Conc_KabeFormwork_OpenFlag", DbType.Int16).Value = EstmSet.Conc.KabeFormwork.OpenFlag
            _command.Parameters.Add("@Conc_KabeFormwork_OpenArea", DbType.Double).Value = EstmSet.Conc.KabeFormwork.OpenArea
            _command.Parameters.Add("@Conc_KabeVolume_OpenFlag", DbType.Int16).Value = EstmSet.Conc.KabeVolume.OpenFlag
            _command.Parameters.Add("@Conc_KabeVolume_OpenVolume", DbType.Double).Value = EstmSet.Conc.KabeVolume.OpenVolume
            ' KEI fields are the only text values in the row. Each group of Teishaku or Tugite
            ' settings has one.
            _command.Parameters.Add("@Rebar_Teishaku_KEI", DbType.String).Value = EstmSet.Rebar.Teishaku.KEI
            _command.Parameters.Add("@Rebar_Teishaku_Length1", DbType.Double).Value = EstmSet.Rebar.Teishaku.Length1
            _command.Parameters.Add("@Rebar_Teishaku_Length2", DbType.Double).Value = EstmSet.Rebar.Teishaku.Length2
            _command.Parameters.Add("@Rebar_HoopStpType", DbType.Int16).Value = EstmSet.Rebar.HoopStpType
            ' Default_ carries a trailing underscore because Default is a Visual Basic keyword.
            ' Its counts such as OneNum are bound as Double, as in the other Tugite groups.
            _command.Parameters.Add("@Rebar_Tugite_Default_OneNum", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.OneNum
            _command.Parameters.Add("@Rebar_Tugite_Default_LengLength", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.LengLength
            _command.Parameters.Add("@Rebar_Tugite_Default_LengNum", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.LengNum
            _command.Parameters.Add("@Rebar_Tugite_Default_FutoKEI", DbType.String).Value = EstmSet.Rebar.Tugite.Default_.FutoKEI
            _command.Parameters.Add("@Rebar_Tugite_Default_FutoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.FutoLength
            _command.Parameters.Add("@Rebar_Tugite_Default_FutoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.FutoNum
            _command.Parameters.Add("@Rebar_Tugite_Default_HosoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.HosoLength
            _command.Parameters.Add("@Rebar_Tugite_Default_HosoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.Default_.HosoNum
            _command.Parameters.Add("@Rebar_Tugite_GGG_OneNum", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.OneNum
            _command.Parameters.Add("@Rebar_Tugite_GGG_LengLength", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.LengLength
            _command.Parameters.Add("@Rebar_Tugite_GGG_LengNum", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.LengNum
            _command.Parameters.Add("@Rebar_Tugite_GGG_FutoKEI", DbType.String).Value = EstmSet.Rebar.Tugite.GGG.FutoKEI
            _command.Parameters.Add("@Rebar_Tugite_GGG_FutoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.FutoLength
            ' The GGG, FGG, BBB and FBB groups repeat the same pattern. BBB and FBB have no OneNum
            ' or Leng fields.
            _command.Parameters.Add("@Rebar_Tugite_GGG_FutoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.FutoNum
            _command.Parameters.Add("@Rebar_Tugite_GGG_HosoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.HosoLength
            _command.Parameters.Add("@Rebar_Tugite_GGG_HosoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.GGG.HosoNum
            _command.Parameters.Add("@Rebar_Tugite_FGG_OneNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.OneNum
            _command.Parameters.Add("@Rebar_Tugite_FGG_LengLength", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.LengLength
            _command.Parameters.Add("@Rebar_Tugite_FGG_LengNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.LengNum
            _command.Parameters.Add("@Rebar_Tugite_FGG_FutoKEI", DbType.String).Value = EstmSet.Rebar.Tugite.FGG.FutoKEI
            _command.Parameters.Add("@Rebar_Tugite_FGG_FutoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.FutoLength
            _command.Parameters.Add("@Rebar_Tugite_FGG_FutoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.FutoNum
            _command.Parameters.Add("@Rebar_Tugite_FGG_HosoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.HosoLength
            _command.Parameters.Add("@Rebar_Tugite_FGG_HosoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FGG.HosoNum
            _command.Parameters.Add("@Rebar_Tugite_BBB_FutoKEI", DbType.String).Value = EstmSet.Rebar.Tugite.BBB.FutoKEI
            _command.Parameters.Add("@Rebar_Tugite_BBB_FutoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.BBB.FutoLength
            _command.Parameters.Add("@Rebar_Tugite_BBB_FutoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.BBB.FutoNum
            _command.Parameters.Add("@Rebar_Tugite_BBB_HosoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.BBB.HosoLength
            _command.Parameters.Add("@Rebar_Tugite_BBB_HosoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.BBB.HosoNum
            _command.Parameters.Add("@Rebar_Tugite_FBB_FutoKEI", DbType.String).Value = EstmSet.Rebar.Tugite.FBB.FutoKEI
            _command.Parameters.Add("@Rebar_Tugite_FBB_FutoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.FBB.FutoLength
            _command.Parameters.Add("@Rebar_Tugite_FBB_FutoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FBB.FutoNum
            _command.Parameters.Add("@Rebar_Tugite_FBB_HosoLength", DbType.Double).Value = EstmSet.Rebar.Tugite.FBB.HosoLength
            _command.Parameters.Add("@Rebar_Tugite_FBB_HosoNum", DbType.Double).Value = EstmSet.Rebar.Tugite.FBB.HosoNum
            ' The Steel values and CapUseType come last, matching the end of the column list.
            _command.Parameters.Add("@Steel_HariOsae", DbType.Int16).Value = EstmSet.Steel.HariOsae
            _command.Parameters.Add("@Steel_KobariOsae", DbType.Int16).Value = EstmSet.Steel.KobariOsae
            _command.Parameters.Add("@Rebar_CapUseType", DbType.Int16).Value = EstmSet.Rebar.CapUseType

            '挿入文の設定
            _command.CommandText = sql

            ' ExecuteNonQuery returns the number of rows affected. A single-row insert that
            ' succeeds gives 1.
            recNum = _command.ExecuteNonQuery()

            ' Zero affected rows is treated as a failure with the general code 10000.
            If recNum > 0 Then '更新成功
                errcode = 0
            Else
                _succeeded = False

                errcode = 10000
            End If

        Catch myException As SQLiteException
            'SQL関連のエラー
            errcode = myException.ErrorCode

            ' Unlike LoadTagItems, the SQLite code replaces errcode here instead of being combined
            ' with Or.
            _succeeded = False

        Catch ex As Exception
            'SQL関連のエラー以外
            _lastErrorMessage = ex.Message()
            ' Other exceptions map to 10000, with the text kept in _lastErrorMessage for the
            ' caller.
            errcode = 10000

            _succeeded = False

        End Try

        ' Both catch blocks absorb their exceptions, so this close runs after every insert
        ' attempt, successful or not.
        If AutoAccess Then
            Close()
        End If

        ' UpdateJobInfo runs only after a successful insert, and after the connection has been
        ' closed when AutoAccess is set.
        If errcode = 0 Then
            UpdateJobInfo()
        End If

        ' The result is 0 on success, 10000 for a general failure or the SQLite error code.
        Return errcode

    End Function

End Class
End Namespace
