' Builds the default print-table settings as one control record: page and text scale parameters,
' line pitch and width values, and a list of named drawing layers. The record is created through
' its constructor, and then its OutDra fields are overwritten in place, so any value not assigned
' here comes from that constructor. Layers are appended with a running counter into an oversized
' array that is trimmed at the end, so the order of the calls sets each layer's index. Every call
' builds new arrays and new objects, so nothing is shared between calls.
Option Strict On
Option Explicit On

Namespace GarroLor
Partial Module DefaultDataSet

    ''' <summary>
    ''' Holds 1, the same first slot this function fills in both the returned table array and the
    ''' layer list; slot 0 of each is left unassigned.
    ''' </summary>
    Friend Const BaseIndex As Int32 = 1

    ''' <summary>
    ''' Builds one default print table, "標準テーブル", at table version EstDraCtrlxTableVersion. It
    ''' returns an array whose upper bound is 1. Each call builds a fresh array, so a caller that
    ''' edits the result does not change later defaults.
    ''' </summary>
    Public Function SetDefaultEstOutDra() As FileFormat.EstOutDraCtrlxStructure()
        ' デフォルトの帳票条件をセットする
        Dim Ctrl(1) As FileFormat.EstOutDraCtrlxStructure
        ' Only one table is built, so lp stays 1 and every Ctrl(lp) below is Ctrl(1). Slot 0 of
        ' Ctrl is never assigned, so it holds the element type's default, not this table.
        Dim lp As Int32 = 1

        '
        ' 帳票条件、一般設定、用紙システムの設定
        '
        Ctrl(lp) = New FileFormat.EstOutDraCtrlxStructure(lp, "標準テーブル", "1", FileFormat.EstDraCtrlxTableVersion)
        ' These assignments run after the constructor and replace its values. PARAM4 and PARAM11
        ' are not assigned here, so they keep whatever the constructor gave them.
        Ctrl(lp).OutDra.PARAM1 = 1.1 ' 文字ピッチ */
        Ctrl(lp).OutDra.PARAM8 = 1.1 ' 行ピッチ */
        ' PARAM2 and PARAM9 share one label, as do PARAM3 and PARAM10 below; like PARAM1 and
        ' PARAM8 above, each pair sits seven numbers apart. Here the values of a pair can differ
        ' (0.9 against 2).
        Ctrl(lp).OutDra.PARAM2 = 0.9 ' 図面サイズ */
        Ctrl(lp).OutDra.PARAM9 = 2 ' 図面サイズ */
        Ctrl(lp).OutDra.PARAM3 = 0.9 ' 半角文字 */
        Ctrl(lp).OutDra.PARAM10 = 0.9 ' 半角文字 */
        Ctrl(lp).OutDra.PARAM6 = 0 ' 線幅/印刷機種 */
        Ctrl(lp).OutDra.PARAM5 = 0 ' 自動改頁高さ */
        Ctrl(lp).OutDra.PARAM7 = 1 '印刷機種 */
        Ctrl(lp).OutDra.PARAM12 = 0 '描画モードテーブル(0:新 1:旧) */
        '
        ' 線色、線種
        '
        Ctrl(lp).OutDra.LinePit0 = 1 ' 寸法線、文字用レイヤ */
        ' LinePit0 through LinePit4 carry per-layer values of 1 or 2. LinePit5 through LinePit19
        ' take only 0.4, 0.8 or 5, and their labels tie each one to a numbered line from 線３ to
        ' 線１７.
        Ctrl(lp).OutDra.LinePit1 = 2 ' 柱符号用レイヤ */
        Ctrl(lp).OutDra.LinePit2 = 2 ' 柱線用レイヤ */
        Ctrl(lp).OutDra.LinePit3 = 2 ' 柱図面用レイヤ */
        Ctrl(lp).OutDra.LinePit4 = 1 ' 梁線用レイヤ */
        Ctrl(lp).OutDra.LinePit5 = 0.4 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線３」 */
        Ctrl(lp).OutDra.LinePit6 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線４」 */
        Ctrl(lp).OutDra.LinePit7 = 0.4 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線５」 */
        ' The value 5 appears only on LinePit8, 12, 13 and 19; the rest of this run holds 0.4 or
        ' 0.8.
        Ctrl(lp).OutDra.LinePit8 = 5 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線６」 */
        Ctrl(lp).OutDra.LinePit9 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線７」 */
        Ctrl(lp).OutDra.LinePit10 = 0.4 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線８」 */
        Ctrl(lp).OutDra.LinePit11 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線９」 */
        Ctrl(lp).OutDra.LinePit12 = 5 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１０」 */
        Ctrl(lp).OutDra.LinePit13 = 5 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１１」 */
        Ctrl(lp).OutDra.LinePit14 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１２」 */
        Ctrl(lp).OutDra.LinePit15 = 0.4 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１３」 */
        Ctrl(lp).OutDra.LinePit16 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１４」 */
        Ctrl(lp).OutDra.LinePit17 = 0.4 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１５」 */
        Ctrl(lp).OutDra.LinePit18 = 0.8 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１６」 */
        Ctrl(lp).OutDra.LinePit19 = 5 ' 押し引き柱太さシステム(520)プライベートプロファイル-V3 「線１７」 */
        '
        ' 寸法残し
        '
        Ctrl(lp).OutDra.SunpoMaruD = 0.8
        ' p is the index of the last layer written. Each entry below increments p before storing,
        ' so the first layer lands at index 1 and index 0 is left unassigned.
        Dim p As Int32 = 0
        ' ReDim without Preserve replaces any Layer array left by the constructor with a fresh one
        ' of 301 slots, 0 to 300. That upper bound is a capacity limit: a 301st entry would make
        ' Layer(p) throw IndexOutOfRangeException before the trim at the end is reached.
        ReDim Ctrl(lp).OutDra.Layer(300)

        ' General
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SunpoLine", "1", 0, 3)
        ' Each entry passes the layer constructor a name, a layer number written as a string, and
        ' two integers. The names differ from entry to entry, but the numbers repeat, so the
        ' number alone does not pick out one entry.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SunpoText", "1", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ZumenTitle", "2", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ZumenScale", "2", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ListWaku", "3", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ListItem", "4", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ListValue", "5", 0, 3)

        ' Sute and Guri take 100 and 101, and LtStID and LtGrID reuse both numbers further down.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("Sute", "100", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("Guri", "101", 0, 3)

        ' KISO
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoFugo", "10", 0, 3)
        ' KisoLine is the first entry with the integer pair 3, 2. In this list, every entry whose
        ' last integer is 2 has 3 before it, but 3 followed by 3 also occurs (SlabLine, AnkerBolt,
        ' SlabFs, LGSlab, LCBpBt).
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoLine", "11", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoRebarU", "12", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoRebarD", "13", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoTunagi", "14", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoJiku", "15", 0, 3)

        ' KISO_MAP
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KuiLine", "16", 0, 3)
        ' KuiJK and KuiBT use 124 and 125 instead of continuing the 16 to 18 run around them;
        ' LPDnJK and LPDnBT later reuse the same two numbers.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KuiJK", "124", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KuiBT", "125", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KuiRebar", "17", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KuiHoop", "18", 0, 3)

        ' KISOHASI
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiFugo", "20", 1, 3)
        ' In the KisoHasi, Hasi and Maba groups the first integer is 1, except for the
        ' KisoHasiLine and *LineRC entries, which take 3, 2.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiLine", "21", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiRebar", "22", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiHoop", "23", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiSubHoop", "24", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoHasiHaba", "25", 1, 3)

        ' hasira
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiFugo", "30", 1, 3)
        ' Each structural group takes its own run of numbers starting at a multiple of ten: 20 for
        ' KisoHasi, 30 for Hasi, 40 for Maba, 50 for Hari, 60 for Koba, 70 for Brace, 80 for Wall
        ' and 90 for Slab.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiLineRC", "31", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiLineS", "32", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiRebar", "33", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiAxial", "34", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiHoop", "35", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiSubHoop", "36", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiHaba", "37", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HasiBandS", "38", 1, 3)

        ' MABASHIRA
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaFugo", "40", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaLineRC", "41", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabeLineS", "42", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaRebar", "43", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaAxial", "44", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaHoop", "45", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaSubHoop", "46", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaHaba", "47", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("MabaBandS", "48", 1, 3)
        ' hari
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariFugo", "50", 4, 3)
        ' The Hari group here and the Koba group below use first integer 4, again except their
        ' LineRC entry at 3, 2.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariLineRC", "51", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariLineS", "52", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariRebar", "53", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariStirrup", "54", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariSubStirrup", "55", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariHara", "56", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariNaka", "57", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("HariHaba", "58", 4, 3)
        ' KOBARI
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaFugo", "60", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaLineRC", "61", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaLineS", "62", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaRebar", "63", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaStirrup", "64", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaSubStirrup", "65", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaHara", "66", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaNaka", "67", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KobaHaba", "68", 4, 3)
        ' brace
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("BraceFugo", "70", 2, 3)
        ' The Brace entries and the wall, slab-symbol and wall-opening entries that follow use
        ' first integer 2, apart from their 3, 2 or 3, 3 line entries.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("BraceLine", "71", 2, 3)

        ' kabe
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WallFugo", "80", 2, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WallLine", "81", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WallTate", "82", 2, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WallYoko", "83", 2, 3) '/* <<< V1.26.Ａ’08/09/29 >>> */
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WallHaba", "84", 2, 3) ' /* <<< V1.26.Ａ’08/09/29 >>> */
        ' yuka
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SlabFugo", "90", 2, 3)
        ' SlabLine takes 3, 3, where KisoLine, WallLine and the *LineRC entries take 3, 2; LGSlab
        ' later copies SlabLine's number and pair exactly.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SlabLine", "91", 3, 3)
        ' anchor bolt
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("BasePlate", "110", 3, 2)
        ' BasePlate and AnkerBolt take 110 and 111, which LCBpID and LCBpBt later repeat with the
        ' same integer pairs.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("AnkerBolt", "111", 3, 3)

        ' tugite
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("TugiteFugo", "120", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("TugitePlate", "121", 4, 3)
        ' The numbers 121 and 123 skip 122. Eleven LCT entries and eleven LGT entries further down
        ' pass only these two numbers with 4, 3.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("TugiteBolt", "123", 4, 3)

        ' nemaki
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("NemakiFugo", "67", 2, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("NemakiLine", "87", 3, 2)
        'TORII
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ToriLine", "126", 0, 3)
        ' ToriLine and ToriText take 126 and 127, and the two wall-opening entries after them take
        ' 128 and 129, continuing the run above 125.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("ToriText", "127", 0, 3)

        '/* <<< V1.26.Ａ’08/09/24 >>> */
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WOpenLine", "128", 2, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("WOpenFugo", "129", 2, 3)
        '</* <<< V1.26.Ａ’08/09/24 >>> */

        ' F課、S課のレイヤをセットする
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KisoFs", "130", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("FhasFs", "131", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("NemaFs", "132", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("RhasFs", "133", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("RharFs", "134", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("RkobFs", "135", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("RkabFs", "136", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SlabFs", "137", 3, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SiguFg", "138", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("SiguID", "139", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoFF", "140", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoGG", "141", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoSG", "142", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoSS", "143", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoFS", "144", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoOP", "145", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoWW", "146", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("KFgoVV", "147", 0, 3)

        ' 地盤調査をテスト
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LtStID", "100", 0, 3) '//柱図図形
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LtGrID", "101", 0, 3) '//柱図図形
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFDnID", "11", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFTek1", "12", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFTek2", "13", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFTek3", "14", 0, 3)
        ' LFPile copies KuiLine (16, 0, 3) and LFJiku copies KisoJiku (15, 0, 3).
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFPile", "16", 0, 3) '//基礎 16に変更 2012.9.20
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LFJiku", "15", 0, 3)

        ' The LC entries follow the Hasi group: LCDnID matches HasiLineRC (31, 3, 2), LCTkID and
        ' LCSkID match HasiRebar and HasiAxial, LCTek1 to LCTek3 match HasiHoop, HasiSubHoop and
        ' HasiHaba (35 to 37), and LCSDan matches HasiLineS (32, 1, 3).
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCDnID", "31", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTkID", "33", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCSkID", "34", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTek1", "35", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTek2", "36", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTek3", "37", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCSDan", "32", 1, 3)

        ' LCSBan matches HasiBandS (38), and the next three copy BasePlate, AnkerBolt and
        ' NemakiLine number for number and pair for pair.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCSBan", "38", 1, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCBpID", "110", 3, 2)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCBpBt", "111", 3, 3) '//基礎図図形
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCNema", "87", 3, 2) '//根巻き図  90から87に変更 2012.9.31

        ' The LG entries follow the Hari group the same way: LGDnID is HariLineRC (51, 3, 2),
        ' LGTkID is HariRebar, LGTek1 to LGTek5 are 54 to 58, and LGSDan is HariLineS (52, 4, 3).
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGDnID", "51", 3, 2)     ' 床組図（梁リスト） /* <<< V1.23.Ａ’07/12/25 >>> */
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTkID", "53", 4, 3)      '     〃
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTek1", "54", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTek2", "55", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTek3", "56", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTek4", "57", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTek5", "58", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGSDan", "52", 4, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGSlab", "91", 3, 3)

        ' The LW entries follow the Wall group, and three of them (LWTtID, LWTlID, LWTrID) share
        ' 82 with WallTate.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LWDnID", "81", 3, 2)     ' 壁リスト
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LWTtID", "82", 2, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LWTyID", "83", 2, 3)     ' R06.04.18 追加
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LWTlID", "82", 2, 3)     ' R06.04.18 追加
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LWTrID", "82", 2, 3)     ' R06.04.18 追加

        ' All five LP entries copy the Kui group's numbers 16, 124, 125, 17 and 18, each with 0,
        ' 3.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LPDnID", "16", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LPDnJK", "124", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LPDnBT", "125", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LPTkID", "17", 0, 3)
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LPT1ID", "18", 0, 3)
        ''''''  筋メモ付加
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LBDnID", "71", 2, 3)      '筋交い名

        ' LCTDnID and LCTDhID both take 32 with 1, 3, the same as LCSDan and HasiLineS.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTDnID", "32", 1, 3)    ' 柱符号
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTDhID", "32", 1, 3)    ' 柱幅

        ' All eleven entries in this run pass 121 or 123 with 4, 3. The F entries use 121 for a, b
        ' and e and 123 for c and d; the W entries use 121 for a and d and 123 for the rest.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTFaID", "121", 4, 3)    ' ﾌｰﾁﾝｸﾞ 文字FA   200 - > 121
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTFbID", "121", 4, 3)    ' ﾌｰﾁﾝｸﾞ 文字FB   201
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTFcID", "123", 4, 3)    ' ﾌｰﾁﾝｸﾞ 文字FC   202  - > 123
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTFdID", "123", 4, 3)    ' ﾌｰﾁﾝｸﾞ 文字FD   203
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTFeID", "121", 4, 3)    ' ﾌｰﾁﾝｸﾞ 文字FE   204  - > 121
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWaID", "121", 4, 3)    ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWbID", "123", 4, 3)    ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWcID", "123", 4, 3)    ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWdID", "121", 4, 3)    ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWeID", "123", 4, 3)    ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LCTWfID", "123", 4, 3)    ' ワイヤー

        ' LGTDnID and LGTDhID both take 52 with 4, 3, the same as LGSDan and HariLineS.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTDnID", "52", 4, 3)    ' 梁符号
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTDhID", "52", 4, 3)    ' 梁せい

        ' The LGT F and W runs below repeat the LCT runs' 121/123 pattern letter for letter.
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTFaID", "121", 4, 3) '200
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTFbID", "121", 4, 3) '201
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTFcID", "123", 4, 3) '202
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTFdID", "123", 4, 3) '203
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTFeID", "121", 4, 3) '204

        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWaID", "121", 4, 3) ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWbID", "123", 4, 3) ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWcID", "123", 4, 3) ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWdID", "121", 4, 3) ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWeID", "123", 4, 3) ' ワイヤー
        p = p + 1 : Ctrl(lp).OutDra.Layer(p) = New FileFormat.EstOutDraLayerxStructure("LGTWfID", "123", 4, 3) ' ワイヤー

        ' After the last entry p is 165, so Preserve keeps indexes 0 to 165 (166 slots) and drops
        ' the unused 166 to 300. Because the trim uses p, adding or removing an entry needs no
        ' separate count, as long as the total stays at or below 300.
        ReDim Preserve Ctrl(lp).OutDra.Layer(p)
        ' The layer list lives only in slot 1, so a caller should read the table at index 1 (equal
        ' to BaseIndex); index 0 was never set.
        Return Ctrl
    End Function

End Module
End Namespace
