' Builds the built-in "standard" DXF output control table: global DXF drawing settings plus the
' default layer list used when exporting drawings. One function fills a fixed array slot with
' linetype names, text and dimension settings, and then a layer table of 165 entries grouped by
' drawing type. The layers are stored through a running counter: each entry bumps the counter
' first and then writes that slot, so slot 0 of the layer array stays unset. After the last entry
' the array is trimmed to the counter. Later entries in the table reuse the layer codes of earlier
' groups, so several layer names can share one code.
Namespace GarroLor
Partial Public Module DefaultDataSet
    ''' <summary>
    ''' Returns a two-element array (indices 0 and 1) in which only index 1 is populated here, so
    ''' callers must read the standard table from index 1. Each call builds a fresh array, so a
    ''' caller can change its copy without touching later defaults.
    ''' </summary>
    Public Function SetDefaultEstOutDxf() As FileFormat.EstOutDxfCtrlxStructure()

        '標準データ作成
        Dim StndEst(1) As FileFormat.EstOutDxfCtrlxStructure

        ' NAME is used both as the array slot and as the first constructor argument, so the
        ' table's number and its position in the returned array stay equal. Changing one without
        ' the other would separate them.
        Dim NAME As Integer = 1
        ' The table is created with its number, the display name 標準テーブル, the string "1" and the
        ' current table version constant from FileFormat. The DxfSettings fields below are filled
        ' only after this, because the constructor builds the structure they live in.
        StndEst(NAME) = New FileFormat.EstOutDxfCtrlxStructure(NAME, "標準テーブル", "1", FileFormat.EstDxfCtrlxTableVersion)

        ' The five linetype slots are filled in a fixed order with standard AutoCAD linetype
        ' names, with the solid CONTINUOUS in slot 1. Swapping two lines here changes which
        ' pattern each slot number stands for.
        StndEst(NAME).DxfSettings.LTYPEname1 = "CONTINUOUS"
        StndEst(NAME).DxfSettings.LTYPEname2 = "DOT2"
        StndEst(NAME).DxfSettings.LTYPEname3 = "CENTER2"
        StndEst(NAME).DxfSettings.LTYPEname4 = "PHANTOM2"
        StndEst(NAME).DxfSettings.LTYPEname5 = "HIDDEN"

        ' Full-width and half-width characters get the same 0.9 scale, so mixed Japanese and Latin
        ' text is scaled alike by default.
        StndEst(NAME).DxfSettings.FullCharScale = 0.9
        StndEst(NAME).DxfSettings.HalfCharScale = 0.9
        StndEst(NAME).DxfSettings.TextType = 0
        StndEst(NAME).DxfSettings.StyleName = "STYLE1"
        ' The font name uses full-width letters and a full-width space, as the Japanese face name
        ' is spelled. A half-width spelling is a different string.
        StndEst(NAME).DxfSettings.TextFont = "ＭＳ ゴシック"
        StndEst(NAME).DxfSettings.BigFont = ""
        StndEst(NAME).DxfSettings.SunpoType = 0
        StndEst(NAME).DxfSettings.ByLayerFlag = 0
        StndEst(NAME).DxfSettings.SunpoMaruD = 0.8

        '-------------------------------
        '+++++標準のレイヤーデータ+++++
        '-------------------------------
        Dim Cnt As Integer = 0
        ' Allocates slots 0 to 300 (301 in all). Cnt starts at 0 and is incremented before every
        ' write, so the first layer lands in slot 1 and slot 0 is never filled. The final ReDim
        ' cuts off the unused tail. At most 300 layers fit before a write past slot 300 throws.
        StndEst(NAME).DxfSettings.Layer = New FileFormat.EstOutDxfLayerxStructure(300) {}

        '寸法線グループ
        Cnt += 1
        ' Each layer takes a name, a code string, a value that is shared within a drawing group (7
        ' here), a value that is mostly 1, and 0.05, which every entry in this table uses.
        ' Dimension lines and dimension text both get code "1".
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SunpoLine", "1", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SunpoText", "1", 7, 1, 0.05)

        '図面枠グループ
        Cnt += 1
        ' Drawing-frame layers use code "2", and the table-frame group below uses "3", "4" and
        ' "5". These are the only codes below 10.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ZumenTitle", "2", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ZumenScale", "2", 7, 1, 0.05)

        '表枠グループ
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ListWaku", "3", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ListItem", "4", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ListValue", "5", 7, 1, 0.05)

        '通り芯グループ
        Cnt += 1
        ' Codes "100" and "101" appear again on LtStID and LtGrID in the later block, so each code
        ' maps to two layer names.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("Sute", "100", 8, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("Guri", "101", 8, 1, 0.05)

        '-------------------------------
        '基礎伏図グループ
        Cnt += 1
        ' Foundation and pile layers share the group value 9, and foundation codes run from 10 to
        ' 15.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoFugo", "10", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoLine", "11", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoRebarU", "12", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoRebarD", "13", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoTunagi", "14", 9, 1, 0.05)
        Cnt += 1
        ' KisoJiku is the only foundation layer whose fourth value is 3. LFJiku later repeats the
        ' same code "15" and value 3.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoJiku", "15", 9, 3, 0.05)

        '杭伏図用グループ
        Cnt += 1
        ' The pile group takes code 16, then 124 and 125, then 17 and 18. So codes are not
        ' consecutive within a group, and nothing here requires them to be.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KuiLine", "16", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KuiJK", "124", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KuiBT", "125", 9, 1, 0.05)

        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KuiRebar", "17", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KuiHoop", "18", 9, 1, 0.05)

        '-------------------------------
        '基礎梁伏図グループ
        Cnt += 1
        ' Foundation-beam layers use codes 20 to 25 with group value 5, the same group value as
        ' the beam and stud groups that follow.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiFugo", "20", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiLine", "21", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiRebar", "22", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiHoop", "23", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiSubHoop", "24", 5, 1, 0.05)
        Cnt += 1
        ' Width layers (Haba) take 2 as the fourth value instead of 1. The same holds for
        ' HasiHaba, MabaHaba, HariHaba, KobaHaba and WallHaba below.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoHasiHaba", "25", 5, 2, 0.05)

        '-------------------------------
        '梁伏図グループ
        Cnt += 1
        ' The beam group takes codes 30 to 38, split into RC and S line layers, rebar, axial, hoop
        ' and sub-hoop. The last two entries (width and BandS) take 2 as the fourth value.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiFugo", "30", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiLineRC", "31", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiLineS", "32", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiRebar", "33", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiAxial", "34", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiHoop", "35", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiSubHoop", "36", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiHaba", "37", 5, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HasiBandS", "38", 5, 2, 0.05)

        '間柱グループ
        Cnt += 1
        ' This stud group mirrors the beam group one decade up: codes 40 to 48, the same order of
        ' roles, and the same value 2 on its last two entries.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaFugo", "40", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaLineRC", "41", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabeLineS", "42", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaRebar", "43", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaAxial", "44", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaHoop", "45", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaSubHoop", "46", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaHaba", "47", 5, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("MabaBandS", "48", 5, 2, 0.05)

        '-------------------------------
        '張天伏図グループ
        Cnt += 1
        ' This group and the next both use group value 3 and nine roles in the same order: codes
        ' 50 to 58 here and 60 to 68 below. Naka and Haba take 2 as the fourth value.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariFugo", "50", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariLineRC", "51", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariLineS", "52", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariRebar", "53", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariStirrup", "54", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariSubStirrup", "55", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariHara", "56", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariNaka", "57", 3, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("HariHaba", "58", 3, 2, 0.05)

        '-------------------------------
        '小梁伏図グループ
        Cnt += 1
        ' KobaNaka's code "67" is reused later by NemakiFugo, so that code names two layers.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaFugo", "60", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaLineRC", "61", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaLineS", "62", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaRebar", "63", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaStirrup", "64", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaSubStirrup", "65", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaHara", "66", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaNaka", "67", 3, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KobaHaba", "68", 3, 2, 0.05)

        '-------------------------------
        '火打伏図グループ"
        Cnt += 1
        ' Brace layers use codes 70 and 71 with group value 6. Base plate, anchor bolt and
        ' NemakiLine use the same group value.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("BraceFugo", "70", 6, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("BraceLine", "71", 6, 1, 0.05)

        '-------------------------------
        '壁伏図グループ
        Cnt += 1
        ' Wall layers use codes 80 to 84 with group value 1. WallHaba follows the width rule with
        ' 2.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WallFugo", "80", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WallLine", "81", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WallTate", "82", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WallYoko", "83", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WallHaba", "84", 1, 2, 0.05)

        '-------------------------------
        'スラブ伏図グループ
        Cnt += 1
        ' Slab layers use group value 18, the only place that value appears apart from SlabFs and
        ' LGSlab.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SlabFugo", "90", 18, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SlabLine", "91", 18, 1, 0.05)

        '-------------------------------
        'ベースプレートグループ
        Cnt += 1
        ' Codes "110" and "111" are reused by LCBpID and LCBpBt in the later block.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("BasePlate", "110", 6, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("AnkerBolt", "111", 6, 1, 0.05)

        '-------------------------------
        '継手ダイアグラムグループ
        Cnt += 1
        ' Joint diagram codes are 120, 121 and 123, with 122 unused. Codes 121 and 123 are shared
        ' later by every steel-joint layer in the LCT and LGT blocks.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("TugiteFugo", "120", 4, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("TugitePlate", "121", 4, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("TugiteBolt", "123", 4, 1, 0.05)

        '-------------------------------
        '根巻線グループ
        Cnt += 1
        ' NemakiFugo shares code "67" with KobaNaka but keeps group value 1. NemakiLine's code
        ' "87" is reused by LCNema.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("NemakiFugo", "67", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("NemakiLine", "87", 6, 1, 0.05)

        '-------------------------------
        '鳥瞰グループID
        Cnt += 1
        ' Bird's-eye layers take codes 126 and 127 with group value 7, like the dimension and
        ' frame groups.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ToriLine", "126", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("ToriText", "127", 7, 1, 0.05)

        '-------------------------------
        Cnt += 1
        ' This pair has no heading. It continues the code sequence at 128 and 129 with the wall
        ' group value 1.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WOpenLine", "128", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("WOpenFugo", "129", 1, 1, 0.05)

        '-------------------------------
        '古いデータ用のレイヤ定義
        Cnt += 1
        ' Layers for old data take codes 130 to 137. Each one's group value matches the group of
        ' the same kind: 9 for foundation, 5 for beams, 6 for nemaki, 3 for the two group-value-3
        ' groups, 1 for walls and 18 for slabs.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KisoFs", "130", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("FhasFs", "131", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("NemaFs", "132", 6, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("RhasFs", "133", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("RharFs", "134", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("RkobFs", "135", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("RkabFs", "136", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SlabFs", "137", 18, 1, 0.05)

        '-------------------------------
        '鉄骨設計図グループ
        Cnt += 1
        ' Steel design drawing layers take codes 138 and 139 with the joint group value 4.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SiguFg", "138", 4, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("SiguID", "139", 4, 1, 0.05)

        '-------------------------------
        '基礎梁伏図ID2018以降レイヤー構造対応
        Cnt += 1
        ' This block uses codes 140 to 147 with group value 7, not the 5 used by the other
        ' foundation-beam layers.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoFF", "140", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoGG", "141", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoSG", "142", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoSS", "143", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoFS", "144", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoOP", "145", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoWW", "146", 7, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("KFgoVV", "147", 7, 1, 0.05)

        '-------------------------------
        '2020年追加構造対応
        '通り芯グループ
        Cnt += 1
        ' From here on, layers have short names and take existing codes instead of new ones. For
        ' example, LtStID takes "100" and LtGrID takes "101", the same codes as Sute and Guri. Any
        ' code lookup therefore sees both names.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LtStID", "100", 8, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LtGrID", "101", 8, 1, 0.05)

        '基礎伏図グループ
        Cnt += 1
        ' Mapping onto the foundation and pile codes: LFDnID takes 11 (KisoLine), LFTek1 to LFTek3
        ' take 12 to 14, LFPile takes 16 (KuiLine), and LFJiku takes 15 with value 3 (KisoJiku).
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFDnID", "11", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFTek1", "12", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFTek2", "13", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFTek3", "14", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFPile", "16", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LFJiku", "15", 9, 3, 0.05)

        '基礎梁伏図グループ
        Cnt += 1
        ' This block takes its codes from the beam group (31 to 38), not from the foundation-beam
        ' group (20 to 25). LCTek3 and LCSBan take 2 as the fourth value, as HasiHaba and
        ' HasiBandS do.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCDnID", "31", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTkID", "33", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCSkID", "34", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTek1", "35", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTek2", "36", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTek3", "37", 5, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCSDan", "32", 5, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCSBan", "38", 5, 2, 0.05)
        Cnt += 1
        ' Base plate, anchor bolt and nemaki line entries bring their original codes (110, 111,
        ' 87) and group value 6 into this block.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCBpID", "110", 6, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCBpBt", "111", 6, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCNema", "87", 6, 1, 0.05)

        '張天伏図グループ
        Cnt += 1
        ' Codes 51 to 58 come from the group-value-3 group starting at HariFugo. LGTek4 and LGTek5
        ' take 2 as the fourth value, as HariNaka and HariHaba do. LGSDan takes 52 (HariLineS).
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGDnID", "51", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTkID", "53", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTek1", "54", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTek2", "55", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTek3", "56", 3, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTek4", "57", 3, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTek5", "58", 3, 2, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGSDan", "52", 3, 1, 0.05)

        'スラブ伏図グループ
        Cnt += 1
        ' LGSlab takes SlabLine's code 91 and group value 18.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGSlab", "91", 18, 1, 0.05)

        '壁伏図グループ
        Cnt += 1
        ' LWTtID, LWTlID and LWTrID all take code "82" (WallTate), so three names here share one
        ' code.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LWDnID", "81", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LWTtID", "82", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LWTyID", "83", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LWTlID", "82", 1, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LWTrID", "82", 1, 1, 0.05)

        '杭伏図用グループ
        Cnt += 1
        ' The five entries here take the pile codes in pile-group order: 16, 124, 125, 17, 18.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LPDnID", "16", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LPDnJK", "124", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LPDnBT", "125", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LPTkID", "17", 9, 1, 0.05)
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LPT1ID", "18", 9, 1, 0.05)

        '火打伏図グループ"
        Cnt += 1
        ' LBDnID takes BraceLine's code 71 with group value 6.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LBDnID", "71", 6, 1, 0.05)

        '鉄骨梁断面
        Cnt += 1
        ' Section IDs take 32 (HasiLineS) with group value 5. Every joint entry that follows takes
        ' group value 4. Bolt-count entries get code 121 and splice-plate entries get 123, so all
        ' 11 joint layers share those two codes.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTDnID", "32", 5, 1, 0.05)  '大梁断面図ID
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTDhID", "32", 5, 1, 0.05)  '大梁補剛材ID
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTFaID", "121", 4, 1, 0.05) '大梁フランジ継手Aタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTFbID", "121", 4, 1, 0.05) '大梁フランジ継手Bタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTFcID", "123", 4, 1, 0.05) '大梁フランジ継手Aタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTFdID", "123", 4, 1, 0.05) '大梁フランジ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTFeID", "121", 4, 1, 0.05) '大梁フランジ継手Cタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWaID", "121", 4, 1, 0.05) '大梁ウエッブ継手Aタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWbID", "123", 4, 1, 0.05) '大梁ウエッブ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWcID", "123", 4, 1, 0.05) '大梁ウエッブ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWdID", "121", 4, 1, 0.05) '大梁ウエッブ継手Cタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWeID", "123", 4, 1, 0.05) '大梁ウエッブ継手Dタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LCTWfID", "123", 4, 1, 0.05) '大梁ウエッブ継手Dタイプ添え板

        '鉄骨梁断面
        Cnt += 1
        ' This block repeats the LCT pattern, with section IDs on 52 (HariLineS) and group value
        ' 3. The joint entries use the same 121 and 123 codes, so both blocks' joint layers share
        ' one code pair.
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTDnID", "52", 3, 1, 0.05)  '小梁断面図ID
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTDhID", "52", 3, 1, 0.05)  '小梁補剛材ID
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTFaID", "121", 4, 1, 0.05) '小梁フランジ継手Aタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTFbID", "121", 4, 1, 0.05) '小梁フランジ継手Bタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTFcID", "123", 4, 1, 0.05) '小梁フランジ継手Aタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTFdID", "123", 4, 1, 0.05) '小梁フランジ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTFeID", "121", 4, 1, 0.05) '小梁フランジ継手Cタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWaID", "121", 4, 1, 0.05) '小梁ウエッブ継手Aタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWbID", "123", 4, 1, 0.05) '小梁ウエッブ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWcID", "123", 4, 1, 0.05) '小梁ウエッブ継手Bタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWdID", "121", 4, 1, 0.05) '小梁ウエッブ継手Cタイプボルト数
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWeID", "123", 4, 1, 0.05) '小梁ウエッブ継手Dタイプ添え板
        Cnt += 1
        StndEst(NAME).DxfSettings.Layer(Cnt) = New FileFormat.EstOutDxfLayerxStructure("LGTWfID", "123", 4, 1, 0.05) '小梁ウエッブ継手Dタイプ添え板


        ' Trims the layer array to slots 0 through Cnt. With 165 entries, Cnt is 165 and the array
        ' keeps 166 slots, with slot 0 still unset. Because the bound comes from Cnt, adding or
        ' removing an entry above needs no change here, as long as the total stays at 300 or
        ' fewer.
        ReDim Preserve StndEst(NAME).DxfSettings.Layer(Cnt)

        ' The returned array still holds the unfilled slot 0 next to the standard table at slot 1.
        Return StndEst
    End Function
End Module
End Namespace
