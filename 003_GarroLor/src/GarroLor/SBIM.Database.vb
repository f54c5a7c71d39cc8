' Creates the SQLite tables for drawing frames and their elements: lines, circles, text,
' dimensions, construction tags and tag items. It also writes layout rows into a LayoutFuseJiku
' table. WriteLayoutFuseJiku opens the connection when AutoAccess is set and makes sure the tables
' exist through CreateLayoutFuseJikuTable and CreateTables. It then inserts one row per layout and
' passes each layout's drawing array to WriteFuseJikuZumenRows. Both methods share the class-wide
' _command object, so each step resets its CommandText and clears its parameter list before
' parameterised inserts. Arrays are handled as 1-based: index 0 of the name, statement and layout
' arrays is left unused, and UBound serves as the item count.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' Returns False only when running one of the seven CREATE statements, or the per-table work
    ''' after a negative result, throws. A failure while reading the stored version is absorbed, and
    ''' exceptions from AddColumn are caught and ignored.
    ''' </summary>
    Private Function CreateTables() As Boolean
        '****************************************************************************************
        '機能　：通枠～レイアウト関連テーブルを作成する
        '返り値：True=成功,False=失敗
        '****************************************************************************************
        Dim rtnSts As Boolean = True
        Dim sql As String
        ' Both arrays have slots 0 to 7 and use only 1 to 7. Slot jj of ttName holds the CREATE
        ' statement for the table named in slot jj of tName, so the two blocks below must keep the
        ' same order.
        Dim tName(7) As String
        Dim ttName(7) As String
        Dim jj As Integer

        ' jj counts up from 0, so the first name lands in slot 1, matching the 1 To 7 loop that
        ' runs the statements.
        jj = 0
        jj += 1
        tName(jj) = "ZumenFuseJiku"
        jj += 1
        tName(jj) = "FuseJikuZumenLine"
        jj += 1
        tName(jj) = "FuseJikuZumenCircle"
        jj += 1
        tName(jj) = "FuseJikuZumenText"
        jj += 1
        tName(jj) = "FuseJikuZumenSunpo"
        jj += 1
        tName(jj) = "FuseJikuZumenSekoTag"
        jj += 1
        tName(jj) = "FuseJikuZumenTagItem"


        ' Reset so each statement below is built into the same slot as its table name. Adding a
        ' table means growing both arrays and the loop bound of 7.
        jj = 0

        '通枠図面テーブル
        jj += 1
        ' IF NOT EXISTS lets this run on every write without failing when the table is already
        ' there. An existing table keeps its old column set, so later columns such as OrgAkiL to
        ' OrgAkiU are added separately through AddColumn for older versions.
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID INTEGER(4) ,"
        ttName(jj) &= "ZumenNo INTEGER(2) ,"
        ttName(jj) &= "ZumenKind INTEGER(4) ,"
        ttName(jj) &= "Ztitle TEXT(50) ,"
        ttName(jj) &= "Zxo REAL ,"
        ttName(jj) &= "Zyo REAL ,"
        ttName(jj) &= "ZWidth REAL ,"
        ttName(jj) &= "ZHeight REAL ,"
        ttName(jj) &= "KijyunPos INTEGER(1) ,"
        ttName(jj) &= "Pos1x REAL ,"
        ttName(jj) &= "Pos1y REAL ,"
        ttName(jj) &= "Pos2x REAL ,"
        ttName(jj) &= "Pos2y REAL ,"
        ttName(jj) &= "Rot REAL ,"
        ttName(jj) &= "Ipos INTEGER(1) ,"
        ttName(jj) &= "TitleHeight REAL ,"
        ttName(jj) &= "FrameXYZ TEXT(1) ,"
        ttName(jj) &= "Xs Integer(3) ,"           '   X方向開始フレーム
        ttName(jj) &= "Xe Integer(3) ,"           '   X方向終了フレーム
        ttName(jj) &= "Ys Integer(3) ,"           '   Y方向開始フレーム
        ttName(jj) &= "Ye Integer(3) ,"           '   Y方向終了フレーム
        ttName(jj) &= "Zs Integer(3) ,"           '   Z方向開始フレーム
        ttName(jj) &= "Ze Integer(3) ,"           '   Z方向終了フレーム
        ttName(jj) &= "FrameNo Integer(3) ,"
        ttName(jj) &= "ViewRCZ Integer(3) ,"
        ttName(jj) &= "ViewSZ Integer(3) ,"
        ttName(jj) &= "Idst REAL ,"                  'フレーム下端高さ
        ttName(jj) &= "Ikyori REAL ,"                 'フレーム仮想基準線までの距離
        ttName(jj) &= "Scale1 REAL ,"                 '縮尺1
        ttName(jj) &= "Scale2 REAL ,"                 '縮尺2
        ttName(jj) &= "AutoCalcAki Integer(1) ,"                 '枠外寸法自動計算フラグ
        ttName(jj) &= "AkiL REAL ,"                   '左余白寸法
        ttName(jj) &= "AkiD REAL ,"                   '下余白寸法       
        ttName(jj) &= "AkiR REAL ,"                   '右余白寸法       
        ttName(jj) &= "AkiU REAL ,"                   '上余白寸法       
        ttName(jj) &= "SpaceOnOffL Integer(1) ,"               '左スペース有無
        ttName(jj) &= "TnameAreaL REAL ,"             '左タイトルエリア幅
        ttName(jj) &= "SunpoAreaL REAL ,"             '左寸法エリア幅   
        ttName(jj) &= "SpaceOnOffD Integer(1) ,"               '下スペース有無
        ttName(jj) &= "TnameAreaD REAL ,"             '下タイトルエリア幅
        ttName(jj) &= "SunpoAreaD REAL ,"             '下寸法エリア幅   
        ttName(jj) &= "SpaceOnOffR Integer(1) ,"               '右スペース有無
        ttName(jj) &= "TnameAreaR REAL ,"             '右タイトルエリア幅
        ttName(jj) &= "SunpoAreaR REAL ,"             '右寸法エリア幅   
        ttName(jj) &= "SpaceOnOffU Integer(1) ,"               '上スペース有無
        ttName(jj) &= "TnameAreaU REAL ,"             '上タイトルエリア幅
        ttName(jj) &= "SunpoAreaU REAL ,"             '上寸法エリア幅   
        ttName(jj) &= "LevelOnOffFGG INTEGER(1) ,"          '　表示位置：FGGフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelOnOffFBB INTEGER(1) ,"          '　表示位置：FBBフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelOnOffGGG INTEGER(1) ,"          '　表示位置：GGGフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelOnOffBBB INTEGER(1) ,"          '　表示位置：BBBフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelOnOffFSS INTEGER(1) ,"          '　表示位置：FSSフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelOnOffSSS INTEGER(1) ,"          '　表示位置：SSSフレームレベルに配置（有り＝1／無し＝0）
        ttName(jj) &= "LevelFGG REAL ,"                     '　表示位置の高さ：FGGフレームレベル（Ｚ）
        ttName(jj) &= "LevelFBB REAL ,"                     '　表示位置の高さ：FBBフレームレベル（Ｚ）
        ttName(jj) &= "LevelGGG REAL ,"                     '　表示位置の高さ：GGGフレームレベル（Ｚ）
        ttName(jj) &= "LevelBBB REAL ,"                     '　表示位置の高さ：BBBフレームレベル（Ｚ）
        ttName(jj) &= "LevelFSS REAL ,"                     '　表示位置の高さ：FSSフレームレベル（Ｚ）
        ttName(jj) &= "LevelSSS REAL ,"                     '　表示位置の高さ：SSSフレームレベル（Ｚ）
        ttName(jj) &= "BoxROnOff INTEGER(1) ,"              '　領域枠内 寸法点の表示／非表示　１：表示；０：非表示
        ttName(jj) &= "OrgTreeNo INTEGER(3) ,"              '回転コピー元７桁Treenode
        ' TableVersion is the value read back below to decide whether the OrgAki columns still
        ' have to be added to an existing table.
        ttName(jj) &= "TableVersion INTEGER(3) ,"           'テーブルVersion
        ttName(jj) &= "OrgAkiL REAL ,"                   '左余白寸法
        ttName(jj) &= "OrgAkiD REAL ,"                   '下余白寸法       
        ttName(jj) &= "OrgAkiR REAL ,"                   '右余白寸法       
        ttName(jj) &= "OrgAkiU REAL ,"                   '上余白寸法       
        ' ID plus ZumenNo identify one drawing frame. Every element table below starts its key
        ' with the same two columns and adds No, so elements are numbered per frame of each
        ' layout.
        ttName(jj) &= "Primary Key(ID,ZumenNo) )"

        '通枠図面要素（座標）
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "LayerID Integer(4) ,"            'レイヤーID
        ttName(jj) &= "LineNo Integer(1) ,"             '実線・破線番号
        ttName(jj) &= "LineWidth Integer(1) ,"          '線幅  
        ttName(jj) &= "X1 REAL ,"                    '始点座標
        ttName(jj) &= "Y1 REAL ,"                    '始点座標
        ttName(jj) &= "X2 REAL ,"                    '終点座標
        ttName(jj) &= "Y2 REAL ,"                    '終点座標
        ttName(jj) &= "Scale REAL ,"                 '縮尺
        ttName(jj) &= "TagID Integer(8) ,"                 '+TAG
        ttName(jj) &= "Primary Key(ID,ZumenNo,No) )"

        '通枠図面要素（円）
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "LayerID Integer(4) ,"            'レイヤーID
        ttName(jj) &= "LineNo Integer(1) ,"             '実線・破線番号
        ttName(jj) &= "LineWidth Integer(1) ,"          '線幅  
        ttName(jj) &= "CircleType Integer(1) ,"         '円の種類
        ttName(jj) &= "Cx REAL ,"                    '円中心座標
        ttName(jj) &= "Cy REAL ,"                    '円中心座標
        ttName(jj) &= "Radius REAL ,"                '半径
        ttName(jj) &= "AngleS REAL ,"                '開始角度
        ttName(jj) &= "AngleE REAL ,"                '終了角度
        ttName(jj) &= "Scale REAL ,"                     '縮尺
        ttName(jj) &= "TagID Integer(8) ,"                 '+TAG
        ttName(jj) &= "Primary Key(ID,ZumenNo,No) )"

        '通枠図面要素（テキスト）
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "LayerID Integer(4) ,"            'レイヤーID
        ttName(jj) &= "Pos Integer(1) ,"              '座標位置(1.左上/2.中央上/3.右上/4.左中/5.中央/6.右中/7.左下/8.中央下/9.右下)
        ttName(jj) &= "Px REAL ,"                    '座標１
        ttName(jj) &= "Py REAL ,"                    '座標２
        ttName(jj) &= "Deg REAL ,"                   '回転角度(時計廻り)
        ttName(jj) &= "MojiHeight REAL ,"                ' 文字高さ（縮尺率１／１００の時）
        ttName(jj) &= "Txt TEXT ,"                      '文字列
        ttName(jj) &= "Scale REAL ,"                     '縮尺
        ttName(jj) &= "TagID Integer(8) ,"                 '+TAG
        ttName(jj) &= "Primary Key(ID,ZumenNo,No) )"

        '通枠図面要素（寸法）
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "LineLayerID Integer(4) ,"              '線レイヤー番号
        ttName(jj) &= "MojiLayerID Integer(4) ,"              '文字レイヤー番号

        ttName(jj) &= "LineNo Integer(1) ,"         '実線・破線番号
        ttName(jj) &= "LineWidth Integer(1) ,"        '線幅  
        ttName(jj) &= "X1 REAL ,"                    '始点座標
        ttName(jj) &= "Y1 REAL ,"                    '始点座標
        ttName(jj) &= "X2 REAL ,"                    '終点座標
        ttName(jj) &= "Y2 REAL ,"                    '終点座標
        ttName(jj) &= "AssistSflag Integer(1) ,"        '補助線開始座標有無
        ttName(jj) &= "AssistSx REAL ,"                    '補助線開始座標(X)
        ttName(jj) &= "AssistSy REAL ,"                    '補助線開始座標(Y)
        ttName(jj) &= "AssistEflag Integer(1) ,"        '補助線終了座標有無
        ttName(jj) &= "AssistEx REAL ,"                    '補助線終了座標(X)
        ttName(jj) &= "AssistEy REAL ,"                    '補助線終了座標(Y)

        ttName(jj) &= "Pos Integer(1) ,"            ' Text配置 1：上段，　2：下段
        ttName(jj) &= "Offset REAL ,"                    ' OVERRIDEオプション？座標
        ttName(jj) &= "MojiHeight REAL ,"               ' 文字高さ（縮尺率１／１００の時）
        ttName(jj) &= "Txt TEXT ,"                        '寸法テキスト
        ttName(jj) &= "Scale REAL ,"                    '縮尺
        ttName(jj) &= "Primary Key(ID,ZumenNo,No) )"


        '通枠図面要素（施工タグ）
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "LayerID Integer(4) ,"            'レイヤーID
        ttName(jj) &= "Pos Integer(1) ,"              '位置(1.左上/2.中央上/3.右上/4.左中/5.中央/6.右中/7.左下/8.中央下/9.右下)
        ttName(jj) &= "X REAL ,"                    '座標１
        ttName(jj) &= "Y REAL ,"                    '座標２
        ttName(jj) &= "VecX REAL ,"                    '座標１
        ttName(jj) &= "VecY REAL ,"                    '座標２
        ttName(jj) &= "ItemNum Integer(4) ,"               '多角形要素数
        ttName(jj) &= "RecLineS Integer(8) ,"             'スペーサー用線要素開始インデックス
        ttName(jj) &= "RecLineE Integer(8) ,"             'スペーサー用線要素終了インデックス
        ttName(jj) &= "RecCircleS Integer(8) ,"           'スペーサー用円要素開始インデックス
        ttName(jj) &= "RecCircleE Integer(8) ,"           'スペーサー用円要素終了インデックス
        ttName(jj) &= "RecTextS Integer(8) ,"             'スペーサー用テキスト要素開始インデックス
        ttName(jj) &= "RecTextE Integer(8) ,"             'スペーサー用テキスト要素終了インデックス
        ttName(jj) &= "Scale REAL ,"                     '縮尺
        ttName(jj) &= "Primary Key(ID,ZumenNo,No) )"

        'タグアイテム
        jj += 1
        ttName(jj) = "CREATE TABLE  If Not EXISTS " & tName(jj) & "( "
        ttName(jj) &= "ID Integer(4) ,"                 'レイアウトID
        ttName(jj) &= "ZumenNo Integer(8) ,"                 '通枠図面番号
        ttName(jj) &= "TagID Integer(8) ,"                 '+TAG
        ttName(jj) &= "No Integer(8) ,"                 '通し番号
        ttName(jj) &= "Tag TEXT ,"                      'タグ
        ttName(jj) &= "Value TEXT ,"                'タグ値
        ' TagID is part of this key, so a TagID value from the line, circle or text tables can
        ' have several numbered Tag/Value pairs.
        ttName(jj) &= "Primary Key(ID,ZumenNo,TagID,No) )"


        ' ver starts at 3 but is reassigned on every path below. It takes the first row's
        ' TableVersion when the table has rows and that column is non-NULL, 0 when rows exist
        ' without it, and 3 when the table is empty or missing.
        Dim ver As Integer = 3
        Dim chk = 0

        'このバージョンアップ以降で、ZumenFuseJikuテーブルに列を追加した場合は必ずバージョンを「３」にすること


        sql = "Select * FROM ZumenFuseJiku"
        ' Reads the existing frame table only to learn its stored TableVersion. If the table does
        ' not exist yet, ExecuteReader throws, the Catch sets ver to 0, and the id check then
        ' turns that into 3.
        _command.CommandText = sql

        Dim id As Boolean = False

        Try
            Dim reader As SQLiteDataReader = _command.ExecuteReader()
            ver = 0
            ' Only the first row is examined, and HasRows is tested instead of Read's result. A
            ' TableVersion that is NULL in that row is skipped by the IsDBNull test, leaving ver
            ' at 0. Example: a first row with TableVersion = 2 gives ver = 2, so the OrgAki step
            ' below applies.
            reader.Read()
            If reader.HasRows Then
                For i As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) Then
                    Else
                        ' The column is found by name rather than position, so the check works
                        ' whatever the physical column order of an older table is.
                        Dim f As String = reader.GetName(i)
                        If f = "TableVersion" Then
                            ver = CInt(reader("TableVersion"))
                            Exit For
                        End If
                    End If
                Next i
                ' id records that a row was found. It separates an empty or missing table, treated
                ' as version 3, from a populated table with an older or absent version.
                id = True
            End If
            reader.Close()
        Catch ex As Exception
            ver = 0
        End Try
        ' Example: an empty table gives HasRows False, id stays False and ver becomes 3, so no
        ' columns are added.
        If id = False Then
            ver = 3
        End If

        Try
            ' Runs the statements in slot order. An exception on any of them skips the remaining
            ' statements and makes the method return False.
            For jj = 1 To 7

                _command.CommandText = ttName(jj)

                Dim intNums As Integer
                intNums = _command.ExecuteNonQuery()
                ' Only a negative result from ExecuteNonQuery takes the Else branch. A zero or
                ' positive count counts as success, and nothing more is done for that table.
                If intNums >= 0 Then    'テーブル作成OKの時
                Else
                    ' In the Else branch the table is first passed to ClearTable. Then, only for
                    ' the frame table and only when the version read above is below 3, the four
                    ' OrgAki REAL columns are added one by one. An exception there skips the
                    ' remaining AddColumn calls but not the loop.
                    Call ClearTable(tName(jj))
                    If tName(jj) = "ZumenFuseJiku" And ver < 3 Then
                        ' OrgAki追加
                        Try
                            Call Me.AddColumn(tName(jj), "OrgAkiL", "REAL")
                            Call Me.AddColumn(tName(jj), "OrgAkiD", "REAL")
                            Call Me.AddColumn(tName(jj), "OrgAkiR", "REAL")
                            Call Me.AddColumn(tName(jj), "OrgAkiU", "REAL")
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next jj

        Catch ex As Exception
            rtnSts = False
            GoTo CreateTables_1
        End Try

CreateTables_1:
        ' rtnSts stays True unless the outer Catch ran.
        CreateTables = rtnSts
    End Function

    ''' <summary>
    ''' Returns 0 on success, the SQLite error code on an SQLiteException, or 10000 on any other
    ''' exception, with that exception's message kept in _lastErrorMessage. A non-zero result from
    ''' WriteFuseJikuZumenRows is also returned unchanged.
    ''' </summary>
    Public Function WriteLayoutFuseJiku(ByVal LayoutFuseJikudata() As FileFormat.LayoutFuseJikuxStructure) As Integer
        Dim rtnCode As Integer = 0
        ' When AutoAccess is set, this method owns the connection: it opens here and closes before
        ' each of its two Return points, including the early one for empty input.
        If Me.AutoAccess Then Me.Open()

        'テーブル作成
        Call Me.CreateLayoutFuseJikuTable()
        ' The tables are ensured before the empty-input check, so even a call with no layouts
        ' leaves the schema in place. CreateTables' Boolean result is not examined.
        Call CreateTables()

        ' UBound < 1 means the array holds only slot 0. In that case 0 is returned without
        ' inserting anything or calling UpdateJobInfo.
        If LayoutFuseJikudata Is Nothing OrElse UBound(LayoutFuseJikudata) < 1 Then
            If Me.AutoAccess Then Me.Close()
            Return rtnCode
        End If

        Dim sql As String
        sql = "INSERT INTO LayoutFuseJiku("
        sql &= "ID,"
        sql &= "LayoutName,"
        sql &= "PaperSizeType,"
        sql &= "PaperLandscape,"
        sql &= "PaperSizeW,"
        sql &= "PaperSizeH,"
        sql &= "ZumenCount,"
        sql &= "TableVersion)"
        sql &= " VALUES (  "
        sql &= "@ID,"
        sql &= "@LayoutName,"
        sql &= "@PaperSizeType,"
        sql &= "@PaperLandscape,"
        sql &= "@PaperSizeW,"
        sql &= "@PaperSizeH,"
        sql &= "@ZumenCount,"
        sql &= "@TableVersion)"

        Try
            Dim ii As Integer

            ' ID is the array position, not a field of the structure, so the layout in slot ii is
            ' always stored with ID = ii.
            For ii = 1 To UBound(LayoutFuseJikudata)
                ' _command is the same object CreateTables used, and Parameters.Add appends.
                ' Without this clear, the second row would add a second @ID next to the first.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = ii
                _command.Parameters.Add("@LayoutName", DbType.String).Value = LayoutFuseJikudata(ii).LayoutName
                _command.Parameters.Add("@PaperSizeType", DbType.Int16).Value = LayoutFuseJikudata(ii).PaperSizeType
                _command.Parameters.Add("@PaperLandscape", DbType.Boolean).Value = LayoutFuseJikudata(ii).PaperLandscape
                _command.Parameters.Add("@PaperSizeW", DbType.Double).Value = LayoutFuseJikudata(ii).PaperSizeW
                _command.Parameters.Add("@PaperSizeH", DbType.Double).Value = LayoutFuseJikudata(ii).PaperSizeH
                ' ZumenCount is the upper bound of the drawing array, which under the 1-based
                ' convention is the number of drawings: an array dimensioned 0 To 4 stores 4. If
                ' ZumenFuseJiku is Nothing, UBound throws and the general Catch returns 10000.
                _command.Parameters.Add("@ZumenCount", DbType.Int16).Value = UBound(LayoutFuseJikudata(ii).ZumenFuseJiku)
                ' The stored version 3 matches the value CreateTables treats as current, so a
                ' later CreateTables call does not run the OrgAki column step for this data.
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = 3

                _command.CommandText = sql
                rtnCode = _command.ExecuteNonQuery()
                ' A positive row count is folded to 0 so the value means success. Whatever this
                ' loop leaves in rtnCode is replaced by the drawing loop below, which runs at
                ' least once because UBound is 1 or more here.
                If rtnCode > 0 Then rtnCode = 0
            Next ii

            ' Drawings are written only after every layout row is in. The first layout whose
            ' drawings fail stops the loop, and its result is returned.
            For ii = 1 To UBound(LayoutFuseJikudata)
                rtnCode = Me.WriteFuseJikuZumenRows(ii, LayoutFuseJikudata(ii).ZumenFuseJiku)
                If rtnCode <> 0 Then Exit For
            Next ii

        Catch ex As SQLiteException
            ' SQLite's own error code is returned directly, so callers can tell database errors
            ' from the generic 10000.
            rtnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtnCode = 10000
        End Try

        ' This method only ever clears _succeeded and never sets it back to True.
        If rtnCode <> 0 Then _succeeded = False
        If Me.AutoAccess Then Me.Close()

        ' UpdateJobInfo runs only after a fully successful write, and after the connection has
        ' been closed when AutoAccess is set.
        If rtnCode = 0 Then Call UpdateJobInfo()

        WriteLayoutFuseJiku = rtnCode
    End Function

End Class
End Namespace
