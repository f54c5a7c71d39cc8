' Creates and upgrades the SQLite tables that hold FuseJiku property data, and writes line and
' circle records into two of them. EnsureSchema issues a CREATE statement for each of seven tables
' and works out how old the stored FuseJikuProperty layout is, either from its first row or from
' its column names. It then adds the columns that older layout lacks. EnsureSchema and both
' writers share the class's _command object, and each sets its own command text and parameters
' before every execution. The writers insert into tables that EnsureSchema creates.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' Returns True unless an exception escapes to the outer Catch. Failures inside the probe and
    ''' inside the wrapped AddColumn calls are absorbed and do not change the result.
    ''' </summary>
    Private Function EnsureSchema() As Boolean

        Dim ret As Boolean = True

        ' VB sizes these arrays TblMax + 1, so index 0 is never used and the tables sit at 1 to 7.
        ' A new table needs TblMax raised, plus a name and a CREATE statement stored at the same
        ' index.
        Dim TblMax As Integer = 7
        Dim TblName(TblMax) As String
        Dim crst(TblMax) As String

        Dim TblNo As Integer = 0

        '**********************************************************
        '融合軸プロパティ
        TblNo += 1
        TblName(TblNo) = "FuseJikuProperty"

        '*** 融合軸プロパティ線 ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropLine"

        '*** 融合軸プロパティ円 ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropCircle"

        '*** 融合軸プロパティ文字 ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropText"

        '*** 融合軸プロパティ寸法 ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropSunpo"

        '*** 融合軸プロパティ節タグ ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropSekoTag"

        '*** 融合軸プロパティ節タグアイテム ****
        TblNo += 1
        TblName(TblNo) = "FuseJikuPropTagItem"


        '**********************************************************
        '融合軸プロパティテーブル
        TblNo = 0
        TblNo += 1
        ' IF NOT EXISTS leaves an existing table's columns as they are. A column added to this
        ' list reaches older files only through the AddColumn steps in the loop below.
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "ID Integer(4) ,"
        crst(TblNo) += "ZumenKind Integer(1) ,"
        crst(TblNo) += "Zxo REAL ,"                '図面原点Ｘ座標
        crst(TblNo) += "Zyo REAL ,"                '図面原点Ｙ座標
        crst(TblNo) += "Rot REAL ,"               '回転角
        crst(TblNo) += "Ipos Integer(1) ,"                '位置
        crst(TblNo) += "Ztitle TEXT(50) ,"                '座唾表題
        crst(TblNo) += "TitleHeight REAL ,"         '座唾表題文字高さ
        crst(TblNo) += "FrameXYZ TEXT(1) ,"                'XYZ枠断面
        crst(TblNo) += "Xs Integer(3) ,"
        crst(TblNo) += "Xe Integer(3) ,"
        crst(TblNo) += "Ys Integer(3) ,"
        crst(TblNo) += "Ye Integer(3) ,"
        crst(TblNo) += "Zs Integer(3) ,"
        crst(TblNo) += "Ze Integer(3) ,"
        crst(TblNo) += "FrameNo Integer(3) ,"              '枠型表示のためのフレーム番号
        crst(TblNo) += "ViewRCZ Integer(3) ,"              '表示法（座標系参照区分）
        crst(TblNo) += "ViewSZ Integer(3) ,"               '表示法（スケール区分）
        crst(TblNo) += "Idst REAL ,"               '指定スパン
        crst(TblNo) += "Ikyori REAL ,"           '基準距離
        crst(TblNo) += "Scale1 REAL ,"             '縮尺
        crst(TblNo) += "Scale2 REAL ,"           '縮尺（印刷用）
        crst(TblNo) += "AutoCalcAki Integer(1) ,"                '開口自動計算
        crst(TblNo) += "AkiL REAL ,"              '開口寸法Ｌ
        crst(TblNo) += "AkiD REAL ,"             '開口寸法Ｄ
        crst(TblNo) += "AkiR REAL ,"             '開口寸法Ｈ１
        crst(TblNo) += "AkiU REAL ,"             '開口寸法Ｈ２
        crst(TblNo) += "SpaceOnOffL Integer(1) ,"                'スペース表示のＯＮＯＦＦ
        crst(TblNo) += "TnameAreaL REAL ,"              'スペースエリア長さ
        crst(TblNo) += "SunpoAreaL REAL ,"              '寸法エリア数
        crst(TblNo) += "SpaceOnOffD Integer(1) ,"                'スペース表示のＯＮＯＦＦ
        crst(TblNo) += "TnameAreaD REAL ,"              'スペースエリア長さ
        crst(TblNo) += "SunpoAreaD REAL ,"              '寸法エリア数
        crst(TblNo) += "SpaceOnOffR Integer(1) ,"                'スペース表示のＯＮＯＦＦ
        crst(TblNo) += "TnameAreaR REAL ,"              'スペースエリア長さ
        crst(TblNo) += "SunpoAreaR REAL ,"              '寸法エリア数
        crst(TblNo) += "SpaceOnOffU Integer(1) ,"                'スペース表示のＯＮＯＦＦ
        crst(TblNo) += "TnameAreaU REAL ,"              'スペースエリア長さ
        crst(TblNo) += "SunpoAreaU REAL ,"              '寸法エリア数
        crst(TblNo) += "LevelOnOffFGG Integer(1) ,"        '間仕切レベル表示
        crst(TblNo) += "LevelOnOffFBB Integer(1) ,"
        crst(TblNo) += "LevelOnOffGGG Integer(1) ,"
        crst(TblNo) += "LevelOnOffBBB Integer(1) ,"
        crst(TblNo) += "LevelOnOffFSS Integer(1) ,"
        crst(TblNo) += "LevelOnOffSSS Integer(1) ,"
        crst(TblNo) += "LevelFGG REAL ,"           '間仕切レベル値
        crst(TblNo) += "LevelFBB REAL ,"
        crst(TblNo) += "LevelGGG REAL ,"
        crst(TblNo) += "LevelBBB REAL ,"
        crst(TblNo) += "LevelFSS REAL ,"
        crst(TblNo) += "LevelSSS REAL ,"
        crst(TblNo) += "BoxROnOff Integer(1) ,"           'バウンディングボックス表示
        crst(TblNo) += "TableVersion Integer(3) ,"          '１５−１１補完用
        crst(TblNo) += "AutoPosition Integer(1) ,"        '自動配置時の軸位置 
        crst(TblNo) += "MinAkiL REAL ,"              '開口寸法Ｌ
        crst(TblNo) += "MinAkiD REAL ,"             '開口寸法Ｄ
        crst(TblNo) += "MinAkiR REAL ,"             '開口寸法Ｈ１
        crst(TblNo) += "MinAkiU REAL ,"             '開口寸法Ｈ２
        ' Composite key, so there is at most one property row for each pairing of ID and
        ' ZumenKind.
        crst(TblNo) += "Primary Key(ID,ZumenKind) )"


        '**********************************************************
        '融合軸プロパティ線テーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "LayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "LineNo Integer(1) ,"              'ラインＮｏ
        crst(TblNo) += "LineWidth Integer(1) ,"           'ライン幅
        crst(TblNo) += "X1 REAL ,"
        crst(TblNo) += "Y1 REAL ,"
        crst(TblNo) += "X2 REAL ,"
        crst(TblNo) += "Y2 REAL ,"
        crst(TblNo) += "Scale REAL ,"         'スケール
        crst(TblNo) += "TagID Integer(8) ,"       'タグＩＤ
        ' PropID ties each line row to its property record. ID only has to be unique within one
        ' PropID, which is how WriteFuseJikuPropLine numbers it.
        crst(TblNo) += "Primary Key(PropID,ID) )"


        '**********************************************************
        '融合軸プロパティ円テーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "LayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "LineNo Integer(1) ,"              'ラインＮｏ
        crst(TblNo) += "LineWidth Integer(1) ,"           'ライン幅
        crst(TblNo) += "CircleType Integer(1) ,"
        crst(TblNo) += "Cx REAL ,"
        crst(TblNo) += "Cy REAL ,"
        crst(TblNo) += "Radius REAL ,"
        crst(TblNo) += "AngleS REAL ,"
        crst(TblNo) += "AngleE REAL ,"
        crst(TblNo) += "Scale REAL ,"         'スケール
        crst(TblNo) += "TagID Integer(8) ,"       'タグＩＤ
        crst(TblNo) += "Primary Key(PropID,ID) )"

        '**********************************************************
        '融合軸プロパティ文字テーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "LayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "Pos Integer(1) ,"                 '左・中央・右
        crst(TblNo) += "Px REAL ,"
        crst(TblNo) += "Py REAL ,"
        crst(TblNo) += "Deg REAL ,"
        crst(TblNo) += "MojiHeight REAL ,"         '文字の高さ
        crst(TblNo) += "Txt TEXT ,"
        crst(TblNo) += "Scale REAL ,"         'スケール
        crst(TblNo) += "TagID Integer(8) ,"       'タグＩＤ
        crst(TblNo) += "Primary Key(PropID,ID) )"

        '**********************************************************
        '融合軸プロパティ寸法テーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "LineLayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "MojiLayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "LineNo Integer(1) ,"              'ラインＮｏ
        crst(TblNo) += "LineWidth Integer(1) ,"           'ライン幅
        crst(TblNo) += "X1 REAL ,"
        crst(TblNo) += "Y1 REAL ,"
        crst(TblNo) += "X2 REAL ,"
        crst(TblNo) += "Y2 REAL ,"
        crst(TblNo) += "AssistSflag Integer(1) ,"
        crst(TblNo) += "AssistSx REAL ,"
        crst(TblNo) += "AssistSy REAL ,"
        crst(TblNo) += "AssistEflag Integer(1) ,"
        crst(TblNo) += "AssistEx REAL ,"
        crst(TblNo) += "AssistEy REAL ,"
        crst(TblNo) += "Pos Integer(1) ,"                 '左・中央・右
        crst(TblNo) += "Offset REAL ,"
        crst(TblNo) += "MojiHeight REAL ,"         '文字の高さ
        crst(TblNo) += "Txt TEXT ,"
        crst(TblNo) += "Scale REAL ,"         'スケール
        ' Unlike the line, circle and text tables, the dimension table has no TagID column.
        crst(TblNo) += "Primary Key(PropID,ID) )"

        '**********************************************************
        '融合軸プロパティ節タグテーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "LayerID Integer(4) ,"     'レイヤーＩＤ
        crst(TblNo) += "Pos Integer(1) ,"                 '左・中央・右
        crst(TblNo) += "X REAL ,"
        crst(TblNo) += "Y REAL ,"
        crst(TblNo) += "VecX REAL ,"
        crst(TblNo) += "VecY REAL ,"
        crst(TblNo) += "ItemNum Integer(4) ,"             'アイテム数
        crst(TblNo) += "RecLineS Integer(8) ,"            '線領域追加開始レコードＩＤ
        crst(TblNo) += "RecLineE Integer(8) ,"            '線領域追加終了レコードＩＤ
        crst(TblNo) += "RecCircleS Integer(8) ,"          '円領域追加開始レコードＩＤ
        crst(TblNo) += "RecCircleE Integer(8) ,"          '円領域追加終了レコードＩＤ
        crst(TblNo) += "RecTextS Integer(8) ,"          '文字領域追加開始レコードＩＤ
        crst(TblNo) += "RecTextE Integer(8) ,"          '文字領域追加終了レコードＩＤ
        crst(TblNo) += "Scale REAL ,"         'スケール
        crst(TblNo) += "Primary Key(PropID,ID) )"

        '**********************************************************
        '融合軸プロパティ節タグアイテムテーブル
        TblNo += 1
        crst(TblNo) = "CREATE TABLE  If Not EXISTS " & TblName(TblNo) & "( "
        crst(TblNo) += "PropID Integer(4) ,"        '融合軸プロパティＩＤ
        crst(TblNo) += "TagID Integer(8) ,"
        crst(TblNo) += "ID Integer(8) ,"
        crst(TblNo) += "Tag TEXT ,"
        crst(TblNo) += "Value TEXT ,"
        ' Three-part key, so item IDs only need to be unique within one tag of one property.
        crst(TblNo) += "Primary Key(PropID,TagID,ID) )"

        ' Version scale used by the upgrade steps: 1 adds TableVersion and the Level columns, 2
        ' adds BoxROnOff, and 3 adds the MinAki columns. Every path that reaches the loop
        ' overwrites this starting value.
        Dim TblVer As Integer = 3
        Dim rdr As SQLiteDataReader
        Dim EndFlag As Boolean = False
        Dim c As Integer
        Dim i As Integer
        Dim fname As String
        Try
            _command.CommandText = "Select * FROM FuseJikuProperty"
            EndFlag = False
            Try
                rdr = _command.ExecuteReader
                ' The version is reset to 0 once the table can be read. With rows, it stays 0 unless
                ' the first row holds a non-null TableVersion, so a row from before that column
                ' existed gets every upgrade step. Without rows, it follows the columns present.
                TblVer = 0
                ' The Boolean result of Read is ignored. HasRows decides the branch, and only the
                ' first row is ever examined.
                rdr.Read()
                If rdr.HasRows = True Then
                    c = rdr.FieldCount
                    For i = 0 To c - 1 Step 1
                        ' Null columns are skipped. A first row whose TableVersion is null
                        ' therefore leaves TblVer at 0.
                        If rdr.IsDBNull(i) = False Then
                            fname = rdr.GetName(i)
                            If fname = "TableVersion" Then
                                ' With Option Strict Off, the Object from the reader converts to
                                ' Integer implicitly.
                                TblVer = rdr("TableVersion")
                                Exit For
                            End If
                        End If
                    Next
                    EndFlag = True
                Else
                    ' With no rows, the version is inferred from which columns exist. For example,
                    ' a table with TableVersion and BoxROnOff but no MinAkiL gives 2, so only the
                    ' MinAki columns are added later.
                    c = rdr.FieldCount
                    For i = 0 To c - 1 Step 1
                        fname = rdr.GetName(i)
                        If fname = "TableVersion" AndAlso TblVer < 1 Then TblVer = 1
                        If fname = "BoxROnOff" AndAlso TblVer < 2 Then TblVer = 2
                        ' MinAkiL sets 3 unconditionally, so the result does not depend on the
                        ' order in which the columns are scanned.
                        If fname = "MinAkiL" Then TblVer = 3
                    Next
                    EndFlag = True
                End If
                rdr.Close()
            Catch ex As Exception
                TblVer = 0
            End Try
            ' If the probe failed, EndFlag stays False and the version becomes 3, the newest. An
            ' unreadable table therefore gets no added columns.
            If EndFlag = False Then TblVer = 3


            ' All seven CREATE statements run in index order, and each is followed by the same
            ' upgrade check.
            For i = 1 To TblMax Step 1

                _command.CommandText = crst(i)
                ' The upgrade branch runs only when ExecuteNonQuery reports a negative count.
                ' ClearTable runs for whichever table takes the branch, before any column is
                ' added. Column additions apply only to FuseJikuProperty.
                If _command.ExecuteNonQuery() < 0 Then

                    Call ClearTable(TblName(i))
                    If TblName(i) = "FuseJikuProperty" Then
                        If TblVer < 1 Then
                            ' Only this AutoPosition addition has its failure swallowed. The block
                            ' below still runs afterwards.
                            Try
                                Call AddColumn(TblName(i), "AutoPosition", "Integer(1)")
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    If TblName(i) = "FuseJikuProperty" Then
                        If TblVer < 1 Then

                            ' These calls are not wrapped in Try. An exception goes to the outer
                            ' Catch, which returns False and skips the CREATE statements for the
                            ' remaining tables.
                            Call AddColumn(TblName(i), "LevelOnOffFGG", "Integer(1)")
                            Call AddColumn(TblName(i), "LevelOnOffFBB", "Integer(1)")
                            Call AddColumn(TblName(i), "LevelOnOffGGG", "Integer(1)")
                            Call AddColumn(TblName(i), "LevelOnOffBBB", "Integer(1)")
                            Call AddColumn(TblName(i), "LevelOnOffFSS", "Integer(1)")
                            Call AddColumn(TblName(i), "LevelOnOffSSS", "Integer(1)")

                            Call AddColumn(TblName(i), "LevelFGG", "REAL")
                            Call AddColumn(TblName(i), "LevelFBB", "REAL")
                            Call AddColumn(TblName(i), "LevelGGG", "REAL")
                            Call AddColumn(TblName(i), "LevelBBB", "REAL")
                            Call AddColumn(TblName(i), "LevelFSS", "REAL")
                            Call AddColumn(TblName(i), "LevelSSS", "REAL")

                            ' Nothing in this method writes a TableVersion value. Existing rows
                            ' are left as AddColumn makes them, and the probe reads any null there
                            ' as version 0.
                            Call AddColumn(TblName(i), "TableVersion", "Integer(3)")


                        End If
                    End If

                    If TblName(i) = "FuseJikuProperty" Then
                        ' The steps add up. Version 0 receives all three groups, version 1
                        ' receives BoxROnOff and the MinAki columns, version 2 receives only the
                        ' MinAki columns, and version 3 receives nothing.
                        If TblVer < 2 Then
                            Call AddColumn(TblName(i), "BoxROnOff", "Integer(1)")
                        End If
                    End If

                    If TblName(i) = "FuseJikuProperty" Then
                        If TblVer < 3 Then
                            ' If one of the four additions throws, the rest of the four are
                            ' skipped and the failure is swallowed.
                            Try
                                Call AddColumn(TblName(i), "MinAkiL", "REAL")
                                Call AddColumn(TblName(i), "MinAkiD", "REAL")
                                Call AddColumn(TblName(i), "MinAkiR", "REAL")
                                Call AddColumn(TblName(i), "MinAkiU", "REAL")
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                End If
            Next
        Catch ex As System.Exception
            ' This is reached when a CREATE statement, ClearTable or an unwrapped AddColumn
            ' throws. Tables after the failing index are not processed.
            ret = False
        End Try

        Return (ret)

    End Function

    ''' <summary>
    ''' Inserts one FuseJikuPropLine row per list item under the given PropID. It returns 0 on
    ''' success, the SQLite error code on a database error, or 10000 on any other exception.
    ''' </summary>
    Public Function WriteFuseJikuPropLine(ByVal PropID As Integer, ByVal LineItems As List(Of FileFormat.FuseJikuPropLinexStructure)) As Integer

        Dim ret As Integer = 0

        ' A null or empty list returns 0 before _command is touched, so its text and parameters
        ' stay as the previous caller left them.
        If LineItems Is Nothing OrElse LineItems.Count < 1 Then Return (0)

        Dim cmdtxt As String
        ' The SQL text is built once and reused for every row. Values are bound by parameter name
        ' instead of being concatenated into the text.
        cmdtxt = "INSERT INTO FuseJikuPropLine("

        cmdtxt += "PropID,"
        cmdtxt += "ID,"
        cmdtxt += "LayerID,"
        cmdtxt += "LineNo,"
        cmdtxt += "LineWidth,"
        cmdtxt += "X1,"
        cmdtxt += "Y1,"
        cmdtxt += "X2,"
        cmdtxt += "Y2,"
        cmdtxt += "Scale,"
        cmdtxt += "TagID)"

        cmdtxt += " VALUES (  "
        cmdtxt += "@PropID,"
        cmdtxt += "@ID,"
        cmdtxt += "@LayerID,"
        cmdtxt += "@LineNo,"
        cmdtxt += "@LineWidth,"
        cmdtxt += "@X1,"
        cmdtxt += "@Y1,"
        cmdtxt += "@X2,"
        cmdtxt += "@Y2,"
        cmdtxt += "@Scale,"
        cmdtxt += "@TagID)"


        Try
            Dim n As Integer = 0
            For Each i As FileFormat.FuseJikuPropLinexStructure In LineItems
                ' ID is the 1-based position in the list, so the third item gets ID 3. Calling
                ' again with the same PropID repeats IDs 1, 2 and so on, which the (PropID, ID)
                ' primary key rejects.
                n += 1
                ' Clearing is needed because _command is shared. Without it, Add would pile up a
                ' second set of same-named parameters on every iteration.
                _command.Parameters.Clear()
                _command.Parameters.Add("@PropID", Data.DbType.Int32).Value = PropID
                _command.Parameters.Add("@ID", Data.DbType.Int32).Value = n
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = i.LayerID
                _command.Parameters.Add("@LineNo", Data.DbType.Int32).Value = i.LineNo
                _command.Parameters.Add("@LineWidth", Data.DbType.Int32).Value = i.LineWidth
                _command.Parameters.Add("@X1", Data.DbType.Double).Value = i.X1
                _command.Parameters.Add("@Y1", Data.DbType.Double).Value = i.Y1
                _command.Parameters.Add("@X2", Data.DbType.Double).Value = i.X2
                _command.Parameters.Add("@Y2", Data.DbType.Double).Value = i.Y2
                _command.Parameters.Add("@Scale", Data.DbType.Double).Value = i.Scale
                ' TagID is bound as Int32 even though the column is declared Integer(8).
                _command.Parameters.Add("@TagID", Data.DbType.Int32).Value = i.TagID

                ' Setting the text on each pass keeps the insert correct even if something else
                ' changes the shared command between iterations.
                _command.CommandText = cmdtxt
                ret = _command.ExecuteNonQuery()
                ' A successful insert reports one affected row, which is mapped to 0 so that 0
                ' means success. The loop goes on regardless, so ret ends up reflecting the last
                ' row.
                If ret > 0 Then
                    ret = 0
                End If
            Next
        Catch ex As SQLiteException
            ' The method opens no transaction. Rows inserted before the failing one stay in the
            ' table unless the caller has a transaction to roll back.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' _lastErrorMessage is set only on this non-SQLite path. A SQLite failure leaves the
            ' previous message in place.
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return (ret)

    End Function

    ''' <summary>
    ''' Follows the same pattern as WriteFuseJikuPropLine, but for arcs and circles. It returns 0 on
    ''' success, the SQLite error code, or 10000.
    ''' </summary>
    Public Function WriteFuseJikuPropCircle(ByVal PropID As Integer, ByVal CircleItems As List(Of FileFormat.FuseJikuPropCirclexStructure)) As Integer

        Dim ret As Integer = 0

        ' Nothing to insert, so this returns success with no database access.
        If CircleItems Is Nothing OrElse CircleItems.Count < 1 Then Return (0)

        Dim cmdtxt As String
        ' The column list and the @ names must match one for one. Adding a column means extending
        ' both lists and binding a parameter below.
        cmdtxt = "INSERT INTO FuseJikuPropCircle("

        cmdtxt += "PropID,"
        cmdtxt += "ID,"
        cmdtxt += "LayerID,"
        cmdtxt += "LineNo,"
        cmdtxt += "LineWidth,"
        cmdtxt += "CircleType,"
        cmdtxt += "Cx,"
        cmdtxt += "Cy,"
        cmdtxt += "Radius,"
        cmdtxt += "AngleS,"
        cmdtxt += "AngleE,"
        cmdtxt += "Scale,"
        cmdtxt += "TagID)"

        cmdtxt += " VALUES (  "
        cmdtxt += "@PropID,"
        cmdtxt += "@ID,"
        cmdtxt += "@LayerID,"
        cmdtxt += "@LineNo,"
        cmdtxt += "@LineWidth,"
        cmdtxt += "@CircleType,"
        cmdtxt += "@Cx,"
        cmdtxt += "@Cy,"
        cmdtxt += "@Radius,"
        cmdtxt += "@AngleS,"
        cmdtxt += "@AngleE,"
        cmdtxt += "@Scale,"
        cmdtxt += "@TagID)"


        Try
            Dim n As Integer = 0
            For Each i As FileFormat.FuseJikuPropCirclexStructure In CircleItems
                ' IDs again run 1 to Count by list order. Each item's own fields supply everything
                ' except PropID and ID.
                n += 1
                ' Clears the parameters left by the previous row or by another method that uses
                ' _command.
                _command.Parameters.Clear()
                _command.Parameters.Add("@PropID", Data.DbType.Int32).Value = PropID
                _command.Parameters.Add("@ID", Data.DbType.Int32).Value = n
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = i.LayerID
                _command.Parameters.Add("@LineNo", Data.DbType.Int32).Value = i.LineNo
                _command.Parameters.Add("@LineWidth", Data.DbType.Int32).Value = i.LineWidth
                ' CircleType, AngleS and AngleE are stored exactly as supplied. No conversion or
                ' range check is made here.
                _command.Parameters.Add("@CircleType", Data.DbType.Int32).Value = i.CircleType
                _command.Parameters.Add("@Cx", Data.DbType.Double).Value = i.Cx
                _command.Parameters.Add("@Cy", Data.DbType.Double).Value = i.Cy
                _command.Parameters.Add("@Radius", Data.DbType.Double).Value = i.Radius
                _command.Parameters.Add("@AngleS", Data.DbType.Double).Value = i.AngleS
                _command.Parameters.Add("@AngleE", Data.DbType.Double).Value = i.AngleE
                _command.Parameters.Add("@Scale", Data.DbType.Double).Value = i.Scale
                _command.Parameters.Add("@TagID", Data.DbType.Int32).Value = i.TagID

                _command.CommandText = cmdtxt
                ' A value above zero means the row was written. It is normalised to 0 and the next
                ' item follows.
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If
            Next
        Catch ex As SQLiteException
            ' Rows written before the error remain, and the error code is returned in place of 0.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 marks a failure that is not a SQLite error. The detail is kept in
            ' _lastErrorMessage.
            ret = 10000
        End Try

        Return (ret)

    End Function

End Class
End Namespace
