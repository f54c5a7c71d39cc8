Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic

Namespace GarroLor
Partial Public Class SircadTool

    ''' <summary>
    ''' 入力書式定義ファイルの定義情報を提供します.
    ''' </summary>
    ''' <remarks>総称型使用による遅延防止のため使用してください</remarks>
    Public Structure ScadTableFile
        ''' <summary>
        ''' 間図フォント設定書式ファイル
        ''' </summary>
        Public Const DwMsize As String = "DW-Msize.tbl"

        ''' <summary>
        ''' 間図書式設定ファイル
        ''' </summary>
        Public Const DwMfont As String = "DW-Mfont.tbl"

        ''' <summary>
        ''' 間図表示書式設定ファイル
        ''' </summary>
        Public Const DwMichi As String = "DW-Michi.tbl"

        ''' <summary>
        ''' 線色書式設定ファイル
        ''' </summary>
        Public Const DwMslt As String = "DW-Mslt.tbl"

        ''' <summary>
        ''' 傾斜書式設定ファイル
        ''' </summary>
        Public Const DwMrot As String = "DW-Mrot.tbl"

        ''' <summary>
        ''' RC用スラブパラメータ設定書式
        ''' </summary>
        Public Const KakoPar As String = "KAKO-PR2.tbl"

        ''' <summary>
        ''' These fifteen numbered files have no pattern constant. A one-character "?" wildcard
        ''' would only reach MListW1 to MListW9, so each name is given in full.
        ''' </summary>
        Public Const MListW1 As String = "MListW1.tbl"
        Public Const MListW2 As String = "MListW2.tbl"
        Public Const MListW3 As String = "MListW3.tbl"
        Public Const MListW4 As String = "MListW4.tbl"
        Public Const MListW5 As String = "MListW5.tbl"
        Public Const MListW6 As String = "MListW6.tbl"
        Public Const MListW7 As String = "MListW7.tbl"
        Public Const MListW8 As String = "MListW8.tbl"
        Public Const MListW9 As String = "MListW9.tbl"
        Public Const MListW10 As String = "MListW10.tbl"
        Public Const MListW11 As String = "MListW11.tbl"
        Public Const MListW12 As String = "MListW12.tbl"
        Public Const MListW13 As String = "MListW13.tbl"
        Public Const MListW14 As String = "MListW14.tbl"
        Public Const MListW15 As String = "MListW15.tbl"

        '図面寸法設定
        '案内記号寸法設定ファイル 一般平面図
        Public Const ZuDim001 As String = "ZuDim001.tbl"

        '案内記号寸法設定ファイル 座り図
        Public Const ZuDim002 As String = "ZuDim002.tbl"

        ''' <summary>
        ''' 案内記号寸法設定ファイル（軒の出実寸表示有無　書式） 一般平面図
        ''' </summary>
        Public Const ZuDim004 As String = "ZuDim004.tbl"

        ''' <summary>
        ''' 案内記号寸法設定ファイル（軒の出実寸表示有無　書式） 座り図　従来書式に軒の出追加
        ''' </summary>
        Public Const ZuDim005 As String = "ZuDim005.tbl"

        ''' <summary>
        ''' ZuDim006 and ZuDim007 have kind codes 6 and 7 in ScadTableZuDimInfo. No 003 name or code
        ''' is defined here.
        ''' </summary>
        Public Const ZuDim006 As String = "ZuDim006.tbl"
        Public Const ZuDim007 As String = "ZuDim007.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（地階） 一般平面図
        Public Const ZuDim101 As String = "ZuDim101.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（地階） 座り図
        Public Const ZuDim102 As String = "ZuDim102.tbl"

        Public Const ZuDim103 As String = "ZuDim103.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（地階（上階）） 一般平面図
        Public Const ZuDim201 As String = "ZuDim201.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（地階（上階）） 座り図
        Public Const ZuDim202 As String = "ZuDim202.tbl"

        Public Const ZuDim203 As String = "ZuDim203.tbl"
        Public Const ZuDim204 As String = "ZuDim204.tbl"

        Public Const ZuDim205 As String = "ZuDim205.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯位置 一般平面図
        Public Const ZuDim206 As String = "ZuDim206.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯位置 座り図
        Public Const ZuDim207 As String = "ZuDim207.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯＋芯々 一般平面図
        Public Const ZuDim208 As String = "ZuDim208.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯＋芯々 座り図
        Public Const ZuDim209 As String = "ZuDim209.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 大引＆土台 一般平面図
        Public Const ZuDim210 As String = "ZuDim210.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 大引＆土台 座り図
        Public Const ZuDim211 As String = "ZuDim211.tbl"

        '案内記号寸法設定ファイル 仕口寸法（地階（上階）） 無し 一般平面図
        Public Const ZuDim221 As String = "ZuDim221.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（上階） 一般平面図
        Public Const ZuDim212 As String = "ZuDim212.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（上階） 座り図
        Public Const ZuDim213 As String = "ZuDim213.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（上階（掘り込み土台）） 一般平面図
        Public Const ZuDim216 As String = "ZuDim216.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式（上階（掘り込み土台）） 座り図
        Public Const ZuDim217 As String = "ZuDim217.tbl"

        '案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心位置 一般平面図
        Public Const ZuDim218 As String = "ZuDim218.tbl"

        '案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心位置 座り図
        Public Const ZuDim219 As String = "ZuDim219.tbl"

        '案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心＋芯々 一般平面図
        Public Const ZuDim220 As String = "ZuDim220.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式　詳細（床大引・小屋） 一般平面図
        Public Const ZuDim3011 As String = "ZuDim3011.tbl"

        '案内記号寸法設定ファイル 各層仕口標準書式　詳細（床大引・小屋） 座り図
        Public Const ZuDim3012 As String = "ZuDim3012.tbl"

        '案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心位置 一般平面図
        Public Const ZuDim3021 As String = "ZuDim3021.tbl"

        '案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心位置 座り図
        Public Const ZuDim3022 As String = "ZuDim3022.tbl"

        '案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心＋芯々 一般平面図
        Public Const ZuDim3023 As String = "ZuDim3023.tbl"

        '案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心＋芯々 座り図
        Public Const ZuDim3024 As String = "ZuDim3024.tbl"

        '案内記号寸法設定ファイル 土台寸法
        Public Const ZuDim303 As String = "ZuDim303.tbl"

        '案内記号寸法設定ファイル 各層柱列寸法
        Public Const ZuDim304 As String = "ZuDim304.tbl"

        '案内記号寸法設定ファイル 柱連結用アルファベット割当
        Public Const ZuDim305 As String = "ZuDim305.tbl"

        '案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法
        Public Const ZuDim306 As String = "ZuDim306.tbl"

        '案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法２
        Public Const ZuDim307 As String = "ZuDim307.tbl"

        '案内記号寸法設定ファイル 梁せい他寸法 
        Public Const ZuDim308 As String = "ZuDim308.tbl"

        '案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法２ 芯ずれあり
        Public Const ZuDim309 As String = "ZuDim309.tbl"

        '案内記号寸法設定ファイル 筋かい基準寸法
        Public Const ZuDim3101 As String = "ZuDim3101.tbl"

        '案内記号寸法設定ファイル 根太割りプリント寸法
        Public Const ZuDim3102 As String = "ZuDim3102.tbl"

        '案内記号寸法設定ファイル 各層仕口追加プリント寸法
        Public Const ZuDim311 As String = "ZuDim311.tbl"

        '案内記号寸法設定ファイル 添字寸法
        Public Const ZuDim312 As String = "ZuDim312.tbl"

        '案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（主筋）
        Public Const ZuDim801 As String = "ZuDim801.tbl"

        '案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（スラブスペース）
        Public Const ZuDim804 As String = "ZuDim804.tbl"

        '案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（他筋）
        Public Const ZuDim810 As String = "ZuDim810.tbl"

        '案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（ＲＣ壁の開口寸法）
        Public Const ZuDim811 As String = "ZuDim811.tbl"

        '案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（接合部の考慮範囲）
        Public Const ZuDim812 As String = "ZuDim812.tbl"


        '印文字のプリント条件
        Public Const TagStInd As String = "TagSt.ind"
        ''' <summary>
        ''' 部材欄を持つ印文字のプリント条件ファイル(*.tbl)
        ''' </summary>
        Public Const TagStTbls As String = "TagSt?.tbl"
        ''' <summary>
        ''' TagStTbls puts a single "?" where the digit goes, so only the one-digit files TagSt1 to
        ''' TagSt9 fit that pattern. A TagSt10 would not match it.
        ''' </summary>
        Public Const TagSt1 As String = "TagSt1.tbl"
        Public Const TagSt2 As String = "TagSt2.tbl"
        Public Const TagSt3 As String = "TagSt3.tbl"
        Public Const TagSt4 As String = "TagSt4.tbl"
        Public Const TagSt5 As String = "TagSt5.tbl"
        Public Const TagSt6 As String = "TagSt6.tbl"
        Public Const TagSt7 As String = "TagSt7.tbl"
        Public Const TagSt8 As String = "TagSt8.tbl"
        Public Const TagSt9 As String = "TagSt9.tbl"

        ''' <summary>
        ''' This is the only ".csv" name in the set, so none of the ".tbl" patterns here pick it up.
        ''' </summary>
        Public Const TagDef As String = "TagDef.csv"

        'DW-Cmnは存在する場合もしない場合もある

        '部位ごとの図面定義情報
        Public Const DwCmn As String = "DW-CMN.tbl"         '全階共通
        ''' <summary>
        ''' These are Const values, so each name is copied into the calling code when that code is
        ''' compiled. Changing a name here takes effect only after every caller is rebuilt.
        ''' </summary>
        Public Const DwFuse As String = "DW-FUSE.tbl"       '基礎伏図
        Public Const DwHeim As String = "DW-HEIM.tbl"       '大引伏図
        Public Const DwShin As String = "DW-SHIN.tbl"       '小屋伏図
        Public Const DwJiku As String = "DW-JIKU.tbl"       '軸組図
        ''' <summary>
        ''' DwRkak and DwSkak carry the same comment but are separate files. Their kind codes in
        ''' ScadTableDwJyokenInfo also differ, 102 and 103.
        ''' </summary>
        Public Const DwRkak As String = "DW-RKAK.tbl"       '部材図
        Public Const DwSkak As String = "DW-SKAK.tbl"       '部材図

        ''' <summary>
        ''' The file names do not follow the constant names. DwListF1 is "DW-LSTF2.tbl" and DwListC1
        ''' is "DW-LISTC.tbl", so use these constants rather than building a name from the list
        ''' letter and the digit.
        ''' </summary>
        Public Const DwListF1 As String = "DW-LSTF2.tbl"
        Public Const DwListF2 As String = "DW-LTPF2.tbl"
        Public Const DwListC1 As String = "DW-LISTC.tbl"
        Public Const DwListC2 As String = "DW-LTPC2.tbl"
        Public Const DwListG1 As String = "DW-LISTG.tbl"
        Public Const DwListG2 As String = "DW-LTPRG.tbl"
        Public Const DwListW1 As String = "DW-LISTW.tbl"
        Public Const DwListW2 As String = "DW-LTPRW.tbl"
        Public Const DwListOW1 As String = "DW-LSTOW.tbl"
        Public Const DwListOW2 As String = "DW-LPROW.tbl"
        Public Const DwListKUI1 As String = "DW-LTKUI.tbl"
        Public Const DwListKUI2 As String = "DW-LRKUI.tbl"
        Public Const DwListB1 As String = "DW-LISTB.tbl"
        Public Const DwListB2 As String = "DW-LTPRB.tbl"
        Public Const DwListCJ1 As String = "DW-LSTCJ.tbl"
        Public Const DwListCJ2 As String = "DW-LTRCJ.tbl"
        Public Const DwListGJ1 As String = "DW-LSTGJ.tbl"
        Public Const DwListGJ2 As String = "DW-LTRGJ.tbl"

        'DPのレイアウト条件
        Public Const DpFuse As String = "DP-FUSE.tbl" '（軸組伏図の集計表）
        Public Const DpJiku As String = "DP-JIKU.tbl" '（軸組一覧表）

        'RC用スラブパラメータ
        Public Const DwRcPar As String = "DW-RCPR2.tbl"

        'SS7用柱脚金物・火打金物寸法設定書式
        Public Const DwSsPar As String = "DW-SSPAR.tbl"


        '鉄筋プリント
        Public Const TekkinInd As String = "Tekkin.ind"
        ''' <summary>
        ''' 鉄筋プリント設定ファイル(*.tbl)
        ''' </summary>
        Public Const TekkinTbls As String = "Tekkin?.tbl"
        ''' <summary>
        ''' As with TagSt, "Tekkin?.tbl" reaches Tekkin1 to Tekkin9 only.
        ''' </summary>
        Public Const Tekkin1 As String = "Tekkin1.tbl"
        Public Const Tekkin2 As String = "Tekkin2.tbl"
        Public Const Tekkin3 As String = "Tekkin3.tbl"
        Public Const Tekkin4 As String = "Tekkin4.tbl"
        Public Const Tekkin5 As String = "Tekkin5.tbl"
        Public Const Tekkin6 As String = "Tekkin6.tbl"
        Public Const Tekkin7 As String = "Tekkin7.tbl"
        Public Const Tekkin8 As String = "Tekkin8.tbl"
        Public Const Tekkin9 As String = "Tekkin9.tbl"
        ''' <summary>
        ''' TekName, SKouzai and Tcorner do not match "Tekkin?.tbl", so a search by that pattern
        ''' never returns them.
        ''' </summary>
        Public Const TekName As String = "TekName.tbl"
        Public Const SKouzai As String = "SKouzai.tbl"
        Public Const Tcorner As String = "Tcorner.tbl"

        'レイアウト条件
        Public Const LayerInd As String = "Layer.ind"
        ''' <summary>
        ''' レイヤー情報を含む条件ファイル(*.tbl)
        ''' </summary>
        Public Const LayerTbls As String = "Layer?.tbl"

        ''' <summary>
        ''' "Layer?.tbl" reaches Layer1 to Layer9 only, and LayZoku.tbl below does not match it.
        ''' </summary>
        Public Const Layer1 As String = "Layer1.tbl"
        Public Const Layer2 As String = "Layer2.tbl"
        Public Const Layer3 As String = "Layer3.tbl"
        Public Const Layer4 As String = "Layer4.tbl"
        Public Const Layer5 As String = "Layer5.tbl"
        Public Const Layer6 As String = "Layer6.tbl"
        Public Const Layer7 As String = "Layer7.tbl"
        Public Const Layer8 As String = "Layer8.tbl"
        Public Const Layer9 As String = "Layer9.tbl"
        Public Const LayZoku As String = "LayZoku.tbl"

        'レイヤーと適性登録の対応ファイル
        Public Const LineKind As String = "LineKind.tbl"

    End Structure

    ''' <summary>
    ''' 図面寸法設定ファイル情報を提供します.
    ''' </summary>
    ''' <remarks>総称型使用による遅延防止のため使用してください</remarks>
    Public Structure ScadTableZuDimInfo
        ''' <summary>案内記号寸法設定ファイル 一般平面図</summary>
        Public Const KindZuDim001 As Integer = 1

        ''' <summary>案内記号寸法設定ファイル 座り図</summary>
        Public Const KindZuDim002 As Integer = 2

        ''' <summary>
        ''' 案内記号寸法設定ファイル（軒の出実寸表示有無　書式） 一般平面図
        ''' </summary>
        Public Const KindZuDim004 As Integer = 4

        ''' <summary>
        ''' 案内記号寸法設定ファイル（軒の出実寸表示有無　書式） 座り図　従来書式に軒の出追加
        ''' </summary>
        Public Const KindZuDim005 As Integer = 5
        ''' <summary>
        ''' Each kind code here equals the digits of the matching ScadTableFile name with leading
        ''' zeros dropped. For example, "ZuDim006.tbl" is 6 and "ZuDim3011.tbl" is 3011. Every pair
        ''' in this file keeps that match.
        ''' </summary>
        Public Const KindZuDim006 As Integer = 6
        Public Const KindZuDim007 As Integer = 7

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（地階） 一般平面図</summary>
        Public Const KindZuDim101 As Integer = 101

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（地階） 座り図</summary>
        Public Const KindZuDim102 As Integer = 102
        Public Const KindZuDim103 As Integer = 103

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（地階（上階）） 一般平面図</summary>
        Public Const KindZuDim201 As Integer = 201

        Public Const KindZuDim202 As Integer = 202
        Public Const KindZuDim203 As Integer = 203
        Public Const KindZuDim204 As Integer = 204
        Public Const KindZuDim205 As Integer = 205

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯位置 一般平面図</summary>
        Public Const KindZuDim206 As Integer = 206

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯位置 座り図</summary>
        Public Const KindZuDim207 As Integer = 207

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯＋芯々 一般平面図</summary>
        Public Const KindZuDim208 As Integer = 208

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 軸芯＋芯々 座り図</summary>
        Public Const KindZuDim209 As Integer = 209

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 大引＆土台 一般平面図</summary>
        Public Const KindZuDim210 As Integer = 210

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 大引＆土台 座り図</summary>
        Public Const KindZuDim211 As Integer = 211

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（地階（上階）） 無し 一般平面図</summary>
        Public Const KindZuDim221 As Integer = 221

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（上階） 一般平面図</summary>
        Public Const KindZuDim212 As Integer = 212

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（上階） 座り図</summary>
        Public Const KindZuDim213 As Integer = 213

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（上階（掘り込み土台）） 一般平面図</summary>
        Public Const KindZuDim216 As Integer = 216

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式（上階（掘り込み土台）） 座り図</summary>
        Public Const KindZuDim217 As Integer = 217

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心位置 一般平面図</summary>
        Public Const KindZuDim218 As Integer = 218

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心位置 座り図</summary>
        Public Const KindZuDim219 As Integer = 219

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（上階（掘り込み土台）） 軸心＋芯々 一般平面図</summary>
        Public Const KindZuDim220 As Integer = 220

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式　詳細（床大引・小屋） 一般平面図</summary>
        Public Const KindZuDim3011 As Integer = 3011

        ''' <summary>案内記号寸法設定ファイル 各層仕口標準書式　詳細（床大引・小屋） 座り図</summary>
        Public Const KindZuDim3012 As Integer = 3012

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心位置 一般平面図</summary>
        Public Const KindZuDim3021 As Integer = 3021

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心位置 座り図</summary>
        Public Const KindZuDim3022 As Integer = 3022

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心＋芯々 一般平面図</summary>
        Public Const KindZuDim3023 As Integer = 3023

        ''' <summary>案内記号寸法設定ファイル 仕口寸法（床大引・小屋） 軸心＋芯々 座り図</summary>
        Public Const KindZuDim3024 As Integer = 3024

        ''' <summary>案内記号寸法設定ファイル 土台寸法</summary>
        Public Const KindZuDim303 As Integer = 303

        ''' <summary>案内記号寸法設定ファイル 各層柱列寸法</summary>
        Public Const KindZuDim304 As Integer = 304

        ''' <summary>案内記号寸法設定ファイル 柱連結用アルファベット割当</summary>
        Public Const KindZuDim305 As Integer = 305

        ''' <summary>案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法</summary>
        Public Const KindZuDim306 As Integer = 306

        ''' <summary>案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法２</summary>
        Public Const KindZuDim307 As Integer = 307

        ''' <summary>案内記号寸法設定ファイル 梁せい他寸法</summary>
        Public Const KindZuDim308 As Integer = 308

        ''' <summary>案内記号寸法設定ファイル 柱（断面・芯ずれ）・間柱寸法２ 芯ずれあり</summary>
        Public Const KindZuDim309 As Integer = 309

        ''' <summary>案内記号寸法設定ファイル 筋かい基準寸法</summary>
        Public Const KindZuDim3101 As Integer = 3101

        ''' <summary>案内記号寸法設定ファイル 根太割りプリント寸法</summary>
        Public Const KindZuDim3102 As Integer = 3102

        ''' <summary>案内記号寸法設定ファイル 各層仕口追加プリント寸法</summary>
        Public Const KindZuDim311 As Integer = 311

        ''' <summary>案内記号寸法設定ファイル 添字寸法</summary>
        Public Const KindZuDim312 As Integer = 312

        ''' <summary>案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（主筋）</summary>
        Public Const KindZuDim801 As Integer = 801

        ''' <summary>案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（スラブスペース）</summary>
        Public Const KindZuDim804 As Integer = 804

        ''' <summary>案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（他筋）</summary>
        Public Const KindZuDim810 As Integer = 810

        ''' <summary>案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（ＲＣ壁の開口寸法）</summary>
        Public Const KindZuDim811 As Integer = 811

        ''' <summary>案内記号寸法設定ファイル ＲＣ鉄筋情報のプリント設定情報（接合部の考慮範囲）</summary>
        Public Const KindZuDim812 As Integer = 812
    End Structure

    '入力書式定義ファイルの種類
    Public Structure ScadTableDwJyokenInfo
        ''' <summary>
        ''' These kind codes share numbers with ScadTableZuDimInfo. 1, 5, 6, 101 to 103, 201, 202,
        ''' 210, 212, 213, 216, 218 to 220, 801 and 811 appear in both structures, so a lookup keyed
        ''' on the bare integer cannot tell which setting is meant. Within this structure every
        ''' value is distinct, and 400 to 402 are taken.
        ''' </summary>
        Public Const KindDwCmn As Integer = 400
        ''' <summary>
        ''' Each code is linked to its file only by the shared name suffix, as KindDwHeim 5 goes
        ''' with DwHeim "DW-HEIM.tbl".
        ''' </summary>
        Public Const KindDwFuse As Integer = 1
        Public Const KindDwHeim As Integer = 5
        Public Const KindDwShin As Integer = 6
        Public Const KindDwJiku As Integer = 101
        Public Const KindDwRkak As Integer = 102
        Public Const KindDwSkak As Integer = 103
        Public Const KindDpFuse As Integer = 801
        Public Const KindDpJiku As Integer = 811

        ''' <summary>
        ''' One kind code stands for each list pair. KindDwListF covers both DwListF1 and DwListF2
        ''' in ScadTableFile, so the code alone does not say which of the two files is meant.
        ''' </summary>
        Public Const KindDwListF As Integer = 201
        Public Const KindDwListG As Integer = 202
        Public Const KindDwListC As Integer = 210
        Public Const KindDwListW As Integer = 212
        Public Const KindDwListOW As Integer = 213
        Public Const KindDwListKUI As Integer = 216
        Public Const KindDwListB As Integer = 218
        Public Const KindDwListCJ As Integer = 219
        Public Const KindDwListGJ As Integer = 220

        'RC用スラブパラメータ
        Public Const KindDwRcPar As Integer = 401

        'SS7用柱脚金物・火打金物寸法設定書式
        Public Const KindDwSsPar As Integer = 402

    End Structure

End Class
End Namespace
