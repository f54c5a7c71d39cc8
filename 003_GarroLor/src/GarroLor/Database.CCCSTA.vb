Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    '以下は，端部条件・その他固定なし ver.　2014/12/08
    Private Function CreateFccstaTable() As Boolean

        Dim strSQL As String
        CreateFccstaTable = True

        strSQL = "CREATE TABLE  IF NOT EXISTS  FCCSTA( "
        strSQL = strSQL & "ID INTEGER(4) Primary Key,"          '[ここから]端部条件なし
        strSQL = strSQL & "Fugo TEXT(32) ,"                     '符号
        strSQL = strSQL & "KEIJYO TEXT(1) ,"                    '形状
        strSQL = strSQL & "DX REAL ,"                           'Ｘ方向応力中心間距離
        strSQL = strSQL & "DY REAL ,"                           'Ｙ方向応力中心間距離 '[ここまで]端部条件なし
        strSQL = strSQL & "Type TEXT(1) ,"                      '端部(R:ラーメン形式 S:単純接合)
        strSQL = strSQL & "TKIN_FKEI TEXT(3) ,"                 '柱頭部 1.梁フランジのX方向 :形状
        strSQL = strSQL & "TKIN_HKEI TEXT(3) ,"                 '柱頭部 1.梁フランジのX方向 :
        strSQL = strSQL & "TKIN_x1futo INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 X1:不透過/透過
        strSQL = strSQL & "TKIN_x1hoso INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 X1:本数/添字
        strSQL = strSQL & "TKIN_x2futo INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 X2:不透過/透過
        strSQL = strSQL & "TKIN_x2hoso INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 X2:本数/添字
        strSQL = strSQL & "TKIN_y1futo INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 Y1:不透過/透過
        strSQL = strSQL & "TKIN_y1hoso INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 Y1:本数/添字
        strSQL = strSQL & "TKIN_y2futo INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 Y2:不透過/透過
        strSQL = strSQL & "TKIN_y2hoso INTEGER(3) ,"            '柱頭部 1.梁フランジのX方向 Y2:本数/添字
        strSQL = strSQL & "BKIN_FKEI TEXT(3) ,"                 '柱脚部 1.梁フランジのX方向 :形状
        strSQL = strSQL & "BKIN_HKEI TEXT(3) ,"                 '柱脚部 1.梁フランジのX方向 :
        strSQL = strSQL & "BKIN_x1futo INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 X1:不透過/透過
        strSQL = strSQL & "BKIN_x1hoso INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 X1:本数/添字
        strSQL = strSQL & "BKIN_x2futo INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 X2:不透過/透過
        strSQL = strSQL & "BKIN_x2hoso INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 X2:本数/添字
        strSQL = strSQL & "BKIN_y1futo INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 Y1:不透過/透過
        strSQL = strSQL & "BKIN_y1hoso INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 Y1:本数/添字
        strSQL = strSQL & "BKIN_y2futo INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 Y2:不透過/透過
        strSQL = strSQL & "BKIN_y2hoso INTEGER(3) ,"            '柱脚部 1.梁フランジのX方向 Y2:本数/添字
        strSQL = strSQL & "THOOP_KEI TEXT(10) ,"                '柱頭部 2.フープ 形状略号
        strSQL = strSQL & "THOOP_XNUM INTEGER(3) ,"             '柱頭部 2.フープ X方向本数
        strSQL = strSQL & "THOOP_YNUM INTEGER(3) ,"             '柱頭部 2.フープ Y方向本数
        strSQL = strSQL & "THOOP_TYPS TEXT(1) ,"                '柱頭部 2.フープ 1/2タイプ
        strSQL = strSQL & "THOOP_PIT REAL ,"                    '柱頭部 2.フープ ピッチ
        strSQL = strSQL & "BHOOP_KEI TEXT(10) ,"                '柱脚部 2.フープ 形状略号
        strSQL = strSQL & "BHOOP_XNUM INTEGER(3) ,"             '柱脚部 2.フープ X方向本数
        strSQL = strSQL & "BHOOP_YNUM INTEGER(3) ,"             '柱脚部 2.フープ Y方向本数
        strSQL = strSQL & "BHOOP_TYPS TEXT(1) ,"                '柱脚部 2.フープ 1/2タイプ
        strSQL = strSQL & "BHOOP_PIT REAL ,"                    '柱脚部 2.フープ ピッチ
        strSQL = strSQL & "TSIN_FKEI TEXT(3) ,"                 '柱頭部 3.梁のせん断補強筋 X方向 :形状
        strSQL = strSQL & "TSIN_HKEI TEXT(3) ,"                 '柱頭部 3.梁のせん断補強筋 X方向 :
        strSQL = strSQL & "TSIN_xfuto INTEGER(3) ,"             '柱頭部 3.梁のせん断補強筋 X方向 X :不透過/透過
        strSQL = strSQL & "TSIN_xhoso INTEGER(3) ,"             '柱頭部 3.梁のせん断補強筋 X方向 X :本数/添字
        strSQL = strSQL & "TSIN_yfuto INTEGER(3) ,"             '柱頭部 3.梁のせん断補強筋 X方向 Y :不透過/透過
        strSQL = strSQL & "TSIN_yhoso INTEGER(3) ,"             '柱頭部 3.梁のせん断補強筋 X方向 Y :本数/添字
        strSQL = strSQL & "TSIN_Dsx REAL ,"                     '柱頭部 3.梁のせん断補強筋 X方向 間隔 X
        strSQL = strSQL & "TSIN_Dsy REAL ,"                     '柱頭部 3.梁のせん断補強筋 X方向 間隔 Y
        strSQL = strSQL & "BSIN_FKEI TEXT(3) ,"                 '柱脚部 3.梁のせん断補強筋 X方向 :形状
        strSQL = strSQL & "BSIN_HKEI TEXT(3) ,"                 '柱脚部 3.梁のせん断補強筋 X方向 :エラー
        strSQL = strSQL & "BSIN_xfuto INTEGER(3) ,"             '柱脚部 3.梁のせん断補強筋 X方向 X :不透過/透過
        strSQL = strSQL & "BSIN_xhoso INTEGER(3) ,"             '柱脚部 3.梁のせん断補強筋 X方向 X :本数/添字
        strSQL = strSQL & "BSIN_yfuto INTEGER(3) ,"             '柱脚部 3.梁のせん断補強筋 X方向 Y :不透過/透過
        strSQL = strSQL & "BSIN_yhoso INTEGER(3) ,"             '柱脚部 3.梁のせん断補強筋 X方向 Y :本数/添字
        strSQL = strSQL & "BSIN_Dsx REAL ,"                     '柱脚部 3.梁のせん断補強筋 X方向 間隔 X
        strSQL = strSQL & "BSIN_Dsy REAL ,"                     '柱脚部 3.梁のせん断補強筋 X方向 間隔 Y
        strSQL = strSQL & "THABA_KEI TEXT(3) ,"                 '柱頭部 4.腹筋 形式略号
        strSQL = strSQL & "THABA_PIT REAL ,"                    '柱頭部 4.腹筋   ピッチ
        strSQL = strSQL & "BHABA_KEI TEXT(3) ,"                 '柱脚部 4.腹筋 形式略号
        strSQL = strSQL & "BHABA_PIT REAL ,"                    '柱脚部 4.腹筋   ピッチ
        strSQL = strSQL & "ActiveFlag INTEGER(1) )"             '有効フラグ
        Try
            _command.CommandText = strSQL

            If _command.ExecuteNonQuery() >= 0 Then    'SQL実行
                ClearTable("FCCSTA")
            End If
        Catch ex As Exception
            'エラー処理
            CreateFccstaTable = False

        End Try


    End Function


    Public Function WriteCCCSTA(ByVal wdata() As FileFormat.CCCSTAxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        '-- 機能 --------------------------------------------------
        'CCCSTA柱ファイルのデータ部書き込み
        '----------------------------------------------------------

        If HistoryFlag = True Then
            '履歴テーブルにレコード更新

            SaveCccstaHistory("CCCSTA", wdata)

        End If

        WriteCCCSTA = InsertRecords("CCCSTA", wdata)

        If WriteCCCSTA = 0 Then
            UpdateJobInfo()     '2018/06/24
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then '再計算必要なステータスに変更
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

    End Function

    Public Function ReadCCCSTA(ByRef rdata() As FileFormat.CCCSTAxStructure, Optional ByVal whereinfo As String = "SELECT * FROM CCCSTA") As Integer
        '-- 機能 --------------------------------------------------
        'CCCSTA柱ファイルのデータ部読み込み
        '----------------------------------------------------------

        ReadCCCSTA = LoadRecords("CCCSTA", whereinfo, rdata)

    End Function

    Private Function CreateTable(ByVal Fname As String) As Boolean
        '2014/12/07
        Dim strSQL As String

        CreateTable = True

        strSQL = "CREATE TABLE  IF NOT EXISTS " & Fname & "( "
        strSQL = strSQL & "ID INTEGER(4) Primary Key,"               '[ここから]
        strSQL = strSQL & "Bkai INTEGER(3) ,"           '階
        strSQL = strSQL & "Tkai INTEGER(3) ,"           '通り
        strSQL = strSQL & "Fugo TEXT(32) ,"             '符号
        strSQL = strSQL & "ST INTEGER(1) ,"              '船底フラグ
        strSQL = strSQL & "KEIJYO TEXT(1) ,"            '形状
        strSQL = strSQL & "DX REAL ,"                   'Ｘ方向応力中心間距離
        strSQL = strSQL & "DY REAL ,"                   'Ｙ方向応力中心間距離        '[ここまで]
        strSQL = strSQL & "TypeRC TEXT(1) ,"            '端部(R:ラーメン形式 S:単純接合)
        strSQL = strSQL & "TKIN_FKEI TEXT(3) ,"         '柱頭部 1.梁フランジのX方向 :形状
        strSQL = strSQL & "TKIN_HKEI TEXT(3) ,"         '柱頭部 1.梁フランジのX方向 :
        strSQL = strSQL & "TKIN_x1futo INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 X1:不透過/透過
        strSQL = strSQL & "TKIN_x1hoso INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 X1:本数/添字
        strSQL = strSQL & "TKIN_x2futo INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 X2:不透過/透過
        strSQL = strSQL & "TKIN_x2hoso INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 X2:本数/添字
        strSQL = strSQL & "TKIN_y1futo INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 Y1:不透過/透過
        strSQL = strSQL & "TKIN_y1hoso INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 Y1:本数/添字
        strSQL = strSQL & "TKIN_y2futo INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 Y2:不透過/透過
        strSQL = strSQL & "TKIN_y2hoso INTEGER(3) ,"    '柱頭部 1.梁フランジのX方向 Y2:本数/添字
        strSQL = strSQL & "BKIN_FKEI TEXT(3) ,"         '柱脚部 1.梁フランジのX方向 :形状
        strSQL = strSQL & "BKIN_HKEI TEXT(3) ,"         '柱脚部 1.梁フランジのX方向 :
        strSQL = strSQL & "BKIN_x1futo INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 X1:不透過/透過
        strSQL = strSQL & "BKIN_x1hoso INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 X1:本数/添字
        strSQL = strSQL & "BKIN_x2futo INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 X2:不透過/透過
        strSQL = strSQL & "BKIN_x2hoso INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 X2:本数/添字
        strSQL = strSQL & "BKIN_y1futo INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 Y1:不透過/透過
        strSQL = strSQL & "BKIN_y1hoso INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 Y1:本数/添字
        strSQL = strSQL & "BKIN_y2futo INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 Y2:不透過/透過
        strSQL = strSQL & "BKIN_y2hoso INTEGER(3) ,"    '柱脚部 1.梁フランジのX方向 Y2:本数/添字
        strSQL = strSQL & "THOOP_KEI TEXT(10) ,"        '柱頭部 2.フープ 形状略号
        strSQL = strSQL & "THOOP_XNUM INTEGER(3) ,"     '柱頭部 2.フープ X方向本数
        strSQL = strSQL & "THOOP_YNUM INTEGER(3) ,"     '柱頭部 2.フープ Y方向本数
        strSQL = strSQL & "THOOP_TYPS TEXT(1) ,"        '柱頭部 2.フープ 1/2タイプ
        strSQL = strSQL & "THOOP_PIT REAL ,"            '柱頭部 2.フープ ピッチ
        strSQL = strSQL & "BHOOP_KEI TEXT(10) ,"        '柱脚部 2.フープ 形状略号
        strSQL = strSQL & "BHOOP_XNUM INTEGER(3) ,"     '柱脚部 2.フープ X方向本数
        strSQL = strSQL & "BHOOP_YNUM INTEGER(3) ,"     '柱脚部 2.フープ Y方向本数
        strSQL = strSQL & "BHOOP_TYPS TEXT(1) ,"        '柱脚部 2.フープ 1/2タイプ
        strSQL = strSQL & "BHOOP_PIT REAL ,"            '柱脚部 2.フープ ピッチ
        strSQL = strSQL & "TSIN_FKEI TEXT(3) ,"         '柱頭部 3.梁のせん断補強筋 X方向 :形状
        strSQL = strSQL & "TSIN_HKEI TEXT(3) ,"         '柱頭部 3.梁のせん断補強筋 X方向 :
        strSQL = strSQL & "TSIN_xfuto INTEGER(3) ,"     '柱頭部 3.梁のせん断補強筋 X方向 X :不透過/透過
        strSQL = strSQL & "TSIN_xhoso INTEGER(3) ,"     '柱頭部 3.梁のせん断補強筋 X方向 X :本数/添字
        strSQL = strSQL & "TSIN_yfuto INTEGER(3) ,"     '柱頭部 3.梁のせん断補強筋 X方向 Y :不透過/透過
        strSQL = strSQL & "TSIN_yhoso INTEGER(3) ,"     '柱頭部 3.梁のせん断補強筋 X方向 Y :本数/添字
        strSQL = strSQL & "TSIN_Dsx REAL ,"             '柱頭部 3.梁のせん断補強筋 X方向 間隔 X
        strSQL = strSQL & "TSIN_Dsy REAL ,"             '柱頭部 3.梁のせん断補強筋 X方向 間隔 Y
        strSQL = strSQL & "BSIN_FKEI TEXT(3) ,"         '柱脚部 3.梁のせん断補強筋 X方向 :形状
        strSQL = strSQL & "BSIN_HKEI TEXT(3) ,"         '柱脚部 3.梁のせん断補強筋 X方向 :エラー
        strSQL = strSQL & "BSIN_xfuto INTEGER(3) ,"     '柱脚部 3.梁のせん断補強筋 X方向 X :不透過/透過
        strSQL = strSQL & "BSIN_xhoso INTEGER(3) ,"     '柱脚部 3.梁のせん断補強筋 X方向 X :本数/添字
        strSQL = strSQL & "BSIN_yfuto INTEGER(3) ,"     '柱脚部 3.梁のせん断補強筋 X方向 Y :不透過/透過
        strSQL = strSQL & "BSIN_yhoso INTEGER(3) ,"     '柱脚部 3.梁のせん断補強筋 X方向 Y :本数/添字
        strSQL = strSQL & "BSIN_Dsx REAL ,"             '柱脚部 3.梁のせん断補強筋 X方向 間隔 X
        strSQL = strSQL & "BSIN_Dsy REAL ,"             '柱脚部 3.梁のせん断補強筋 X方向 間隔 Y
        strSQL = strSQL & "THABA_KEI TEXT(3) ,"         '柱頭部 4.腹筋 形式略号
        strSQL = strSQL & "THABA_PIT REAL ,"            '柱頭部 4.腹筋   ピッチ
        strSQL = strSQL & "BHABA_KEI TEXT(3) ,"         '柱脚部 4.腹筋 形式略号
        strSQL = strSQL & "BHABA_PIT REAL ,"            '柱脚部 4.腹筋   ピッチ
        strSQL = strSQL & "TypeS TEXT(1) ,"             '端部(R:ラーメン形式 S:単純接合)
        strSQL = strSQL & "Tpat TEXT(2) ,"              '接合部パターン
        strSQL = strSQL & "TCFT TEXT(1) ,"              '接合部ストラット内蔵鉄骨
        strSQL = strSQL & "TXShape_KEI TEXT(2) ,"       'X方向 種別
        strSQL = strSQL & "TXShape_HH REAL ,"           'X方向 H
        strSQL = strSQL & "TXShape_BB REAL ,"           'X方向 B
        strSQL = strSQL & "TXShape_TW REAL ,"           'X方向 tw
        strSQL = strSQL & "TXShape_TF REAL ,"           'X方向 tf
        strSQL = strSQL & "TXShape_RR REAL ,"           'X方向 r
        strSQL = strSQL & "TXShape_MM INTEGER(3) ,"     'X方向 m
        strSQL = strSQL & "TYShape_KEI TEXT(2) ,"       'Y方向 種別
        strSQL = strSQL & "TYShape_HH REAL ,"           'Y方向 H
        strSQL = strSQL & "TYShape_BB REAL ,"           'Y方向 B
        strSQL = strSQL & "TYShape_TW REAL ,"           'Y方向 tw
        strSQL = strSQL & "TYShape_TF REAL ,"           'Y方向 tf
        strSQL = strSQL & "TYShape_RR REAL ,"           'Y方向 r
        strSQL = strSQL & "TYShape_MM INTEGER(3) ,"     'Y方向 m
        strSQL = strSQL & "Bpat TEXT(2) ,"              '接合部パターン
        strSQL = strSQL & "BCFT TEXT(1) ,"              '接合部ストラット内蔵鉄骨
        strSQL = strSQL & "BXShape_KEI TEXT(2) ,"       'X方向 種別
        strSQL = strSQL & "BXShape_HH REAL ,"           'X方向 H
        strSQL = strSQL & "BXShape_BB REAL ,"           'X方向 B
        strSQL = strSQL & "BXShape_TW REAL ,"           'X方向 tw
        strSQL = strSQL & "BXShape_TF REAL ,"           'X方向 tf
        strSQL = strSQL & "BXShape_RR REAL ,"           'X方向 r
        strSQL = strSQL & "BXShape_MM INTEGER(3) ,"     'X方向 m
        strSQL = strSQL & "BYShape_KEI TEXT(2) ,"       'Y方向 種別
        strSQL = strSQL & "BYShape_HH REAL ,"           'Y方向 H
        strSQL = strSQL & "BYShape_BB REAL ,"           'Y方向 B
        strSQL = strSQL & "BYShape_TW REAL ,"           'Y方向 tw
        strSQL = strSQL & "BYShape_TF REAL ,"           'Y方向 tf
        strSQL = strSQL & "BYShape_RR REAL ,"           'Y方向 r
        strSQL = strSQL & "BYShape_MM INTEGER(3) ,"     'Y方向 m
        strSQL = strSQL & "TOSI TEXT(1) ,"              '徒歩階段脇フラグ
        strSQL = strSQL & "TKbr_WX REAL ,"              '柱頭_鉄骨
        strSQL = strSQL & "TKbr_FX REAL ,"              '柱頭_鉄骨
        strSQL = strSQL & "TKbr_WY REAL ,"              '柱頭_鉄骨
        strSQL = strSQL & "TKbr_FY REAL ,"              '柱頭_鉄骨
        strSQL = strSQL & "BKbr_WX REAL ,"              '柱脚_鉄骨
        strSQL = strSQL & "BKbr_FX REAL ,"              '柱脚_鉄骨
        strSQL = strSQL & "BKbr_WY REAL ,"              '柱脚_鉄骨
        strSQL = strSQL & "BKbr_FY REAL ,"              '柱脚_鉄骨
        If Fname = "CCCSTA" Then
            strSQL = strSQL & "ActiveFlag INTEGER(1) ,"             '有効フラグ
            strSQL = strSQL & "TSiguHoop_KEI TEXT(10) ,"        'X方向シグマ型フープ 形状略号
            strSQL = strSQL & "TSiguHoop_XNUM INTEGER(3) ,"     'X方向シグマ型フープ X方向本数
            strSQL = strSQL & "TSiguHoop_YNUM INTEGER(3) ,"     'X方向シグマ型フープ Y方向本数
            strSQL = strSQL & "TSiguHoop_PIT REAL ,"            'X方向シグマ型フープ ピッチ
            strSQL = strSQL & "TSiguHoop_Mate TEXT ,"            'X方向シグマ型フープ 材質
            strSQL = strSQL & "BSiguHoop_KEI TEXT(10) ,"        'X方向シグマ型フープ 形状略号
            strSQL = strSQL & "BSiguHoop_XNUM INTEGER(3) ,"     'X方向シグマ型フープ X方向本数
            strSQL = strSQL & "BSiguHoop_YNUM INTEGER(3) ,"     'X方向シグマ型フープ Y方向本数
            strSQL = strSQL & "BSiguHoop_PIT REAL ,"           'X方向シグマ型フープ ピッチ
            If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                strSQL = strSQL & "BSiguHoop_Mate TEXT  ,"            'X方向シグマ型フープ 材質
                strSQL = strSQL & "JCFugo TEXT(32) )"            '柱-梁接合部鉄骨フラグ
            Else
                strSQL = strSQL & "BSiguHoop_Mate TEXT )"            'X方向シグマ型フープ 材質
            End If
        Else
            strSQL = strSQL & "ActiveFlag INTEGER(1) )"             '有効フラグ
        End If

        Try
            _command.CommandText = strSQL

            If _command.ExecuteNonQuery() >= 0 Then    'SQL実行
                If Fname = "CCCSTA" Then
                    Try
                        AddColumn(Fname, "TSiguHoop_KEI", "Text(10)")
                        AddColumn(Fname, "TSiguHoop_XNUM", "Integer(3)")
                        AddColumn(Fname, "TSiguHoop_YNUM", "Integer(3)")
                        AddColumn(Fname, "TSiguHoop_PIT", "Real")
                        AddColumn(Fname, "TSiguHoop_Mate", "Text")

                        AddColumn(Fname, "BSiguHoop_KEI", "Text(10)")
                        AddColumn(Fname, "BSiguHoop_XNUM", "Integer(3)")
                        AddColumn(Fname, "BSiguHoop_YNUM", "Integer(3)")
                        AddColumn(Fname, "BSiguHoop_PIT", "Real")
                        AddColumn(Fname, "BSiguHoop_Mate", "Text")
                    Catch ex As Exception

                    End Try


                    If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                        Try
                            AddColumn(Fname, "JCFugo", "Text(32)")
                        Catch ex As Exception

                        End Try

                    End If
                End If
                ClearTable(Fname)
            End If
        Catch ex As Exception
            'エラー処理
            CreateTable = False

        End Try
    End Function

    Private Function CreateDefaultTable() As Boolean
        '2014/12/07

        CreateDefaultTable = CreateTable("CCCSTA")

    End Function

End Class
End Namespace
