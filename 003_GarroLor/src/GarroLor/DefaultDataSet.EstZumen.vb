' Builds the built-in default record for a settings table of type
' FileFormat.EstZumenCtrlxStructure and returns it inside an array. The single function creates
' the record first, then fills its nested groups in turn: shared title and dimension-line
' settings, then span position labels. It goes on to the foundation, pile, column, beam, brace,
' wall, column-joint, beam-joint and slab list sections, and ends with the bar diameter names. No
' state is kept between calls, because each call allocates a new array and a new record, so a
' caller may edit the result freely.
Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' 標準テーブルデフォルトデータの作成（基本）
    ''' </summary>
    Public Function SetDefaultEstZumen() As FileFormat.EstZumenCtrlxStructure()
        ' Declares an array with upper bound 1, which gives two slots, 0 and 1. Only slot 1 is
        ' filled below. Slot 0 is never assigned in this function and keeps the element type's
        ' default value, so readers of the result should start from index 1.
        Dim r As FileFormat.EstZumenCtrlxStructure() = New FileFormat.EstZumenCtrlxStructure(1) {}

        ' Every write below indexes through i rather than a literal 1. Moving the record to
        ' another slot therefore means changing i together with the array bound on the line above.
        ' With the bound at 1, any i other than 0 or 1 would throw IndexOutOfRangeException at the
        ' next line.
        Dim i As Integer = 1
        ' Creates the record before any of its groups are touched. The first argument is the same
        ' i used as the array slot, so the two stay in step, and the table version constant is
        ' passed through unchanged. If this line moved below the field writes, those writes would
        ' either fail on an unassigned element or be replaced wholesale when the new record is
        ' stored in the slot.
        r(i) = New FileFormat.EstZumenCtrlxStructure(i, "標準テーブル", "1", FileFormat.EstZumenCtrlxTableVersion)
        '共通項目
        r(i).Common.TitleOnOff = 1                                  '図面名表示オンオフ(0:off,1:on)
        ' The Common group mixes 0/1 switches with sizes written as Double literals; the # suffix
        ' only marks a literal as Double. Here the drawing title is switched on with height 15.0
        ' and an offset of 5.0, and the gap between title and scale is also 5.0.
        r(i).Common.TitleHeight = 15.0#                             '図面名文字サイズ
        r(i).Common.TitleAki = 5.0#                                 '図面名位置
        r(i).Common.TitleScaleAki = 5.0#                            '図面名と尺度の間隔
        ' The three dimension-line values are 1.0 between leader and arrow, 5.0 from leader to
        ' text and 1.0 of clear space on each side of the text. They are independent numbers, and
        ' nothing in this function checks one against another.
        r(i).Common.SunpoAki = 1.0#                                 '寸法引き出し線と矢印の長さ
        r(i).Common.SunpoLength = 5.0#                              '寸法引き出し線と文字の長さ
        r(i).Common.SunpoSpace = 1.0#                               '文字の両側の空き寸法
        ' TumeOnOff starts at 0, the only Common switch left off, while BDsepOnOff a few lines
        ' later starts at 1.
        r(i).Common.TumeOnOff = 0                                   'ツメオンオフ(0:off,1:on)
        ' The two paper sizes are stored as integer codes, 11 for the hard list and 5 for the soft
        ' list. No conversion from code to sheet size happens in this function.
        r(i).Common.ListFormHOOP = 11                               'ハードリスト用紙サイズ
        r(i).Common.ListFormSTP = 5                                 'ソフトリスト用紙サイズ
        r(i).Common.BDsepOnOff = 1                                  '梁断面表記分離(0:off,1:on)
        ' The six summary-table mark strings, KozaiMark1 to KozaiMark6, are each assigned a string
        ' literal, so none of them is Nothing in the returned record.
        r(i).Common.KozaiMark1 = ""                                '構材符号文字1(総括表用)
        r(i).Common.KozaiMark2 = ""                                '構材符号文字2(総括表用)
        r(i).Common.KozaiMark3 = ""                                '構材符号文字3(総括表用)
        r(i).Common.KozaiMark4 = ""                                '構材符号文字4(総括表用)
        r(i).Common.KozaiMark5 = ""                                '構材符号文字5(総括表用)
        r(i).Common.KozaiMark6 = ""                                '構材符号文字6(総括表用)
        '配筋方向名
        r(i).HariPosName.FullSectionLabel = "全断面"
        ' HariPosName holds the text labels for rebar positions along a member: full section, end
        ' and centre, the combined left/centre and centre/right spans, and the cantilever base and
        ' tip.
        r(i).HariPosName.EndLabel = "端部"
        r(i).HariPosName.CenterLabel = "中央"
        r(i).HariPosName.LeftEndLabel = "左端"
        r(i).HariPosName.CenterRightLabel = "中央・右端"
        r(i).HariPosName.LeftCenterLabel = "左端・中央"
        r(i).HariPosName.RightEndLabel = "右端"
        r(i).HariPosName.CantiBase = "元端"
        r(i).HariPosName.CantiTip = "先端"
        ' The three-span labels repeat the strings of LeftEndLabel, CenterLabel and RightEndLabel,
        ' but they are separate fields. Changing one default does not change its twin, so both
        ' must be edited if the wording has to stay matched.
        r(i).HariPosName.Span3LeftLabel = "左端"
        r(i).HariPosName.Span3CenterLabel = "中央"
        r(i).HariPosName.Span3RightLabel = "右端"
        ' Outer, middle and inner end labels follow as their own set, again as plain strings with
        ' no link to the labels above.
        r(i).HariPosName.OuterEndLabel = "外端"
        r(i).HariPosName.MiddleLabel = "中端"
        r(i).HariPosName.InnerEndLabel = "内端"
        ' Unlike the fields around it, Dan3TanbuType is a number rather than a label, and it
        ' starts at 0.
        r(i).HariPosName.Dan3TanbuType = 0
        '基礎リスト
        r(i).ListFFF.Title = "基礎リスト"                            'タイトル
        ' The foundation list uses a drawing scale of 50.0. The pile, column, beam, brace and wall
        ' lists below use the same 50.0, while the two joint lists use 30.0.
        r(i).ListFFF.Scale = 50.0#                                  '尺度
        ' The tie bar is shown by default with diameter name D13 at a pitch of 300.0. The diameter
        ' is kept as text, the same string later given to TekNameD13, but the two literals are
        ' independent.
        r(i).ListFFF.TunagiOnOff = 1                                'つなぎ配筋表示(0:off,1:on)
        r(i).ListFFF.TunagiKEI = "D13"                              'つなぎ径（径）
        r(i).ListFFF.TunagiPitch = 300.0#                           'つなぎ配筋ピッチ（長さ）
        ' Foundation levels 0, 1 and 2 each follow one pattern: top bars on with joint value 15.0,
        ' then bottom bars on with joint value 20.0 and an end hook length of 10.0.
        r(i).ListFFF.Kiso0UOnOff = 1                                '0次基礎（上端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso0ULength = 15.0#                           '0次基礎（上端筋）継手

        r(i).ListFFF.Kiso0DOnOff = 1                                '0次基礎（下端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso0DLength = 20.0#                           '0次基礎（下端筋）継手
        ' The hook type is the one value that differs between levels: it is 0 for levels 0 and 1
        ' and 1 for level 2. Copying one level's block to make another therefore needs the hook
        ' type chosen deliberately.
        r(i).ListFFF.Kiso0DHookType = 0                             '0次基礎（下端筋）端部フック形
        r(i).ListFFF.Kiso0DHookLength = 10.0#                       '0次基礎（下端筋）端部フック長

        r(i).ListFFF.Kiso1UOnOff = 1                                '1次基礎（上端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso1ULength = 15.0#                           '1次基礎（上端筋）継手
        r(i).ListFFF.Kiso1DOnOff = 1                                '1次基礎（下端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso1DLength = 20.0#                           '1次基礎（下端筋）継手
        r(i).ListFFF.Kiso1DHookType = 0                             '1次基礎（下端筋）端部フック形
        r(i).ListFFF.Kiso1DHookLength = 10.0#                       '1次基礎（下端筋）端部フック長

        r(i).ListFFF.Kiso2UOnOff = 1                                '2次基礎（上端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso2ULength = 15.0#                           '2次基礎（上端筋）継手

        r(i).ListFFF.Kiso2DOnOff = 1                                '2次基礎（下端筋）オンオフ(0:off,1:on)
        r(i).ListFFF.Kiso2DLength = 20.0#                           '2次基礎（下端筋）継手
        ' The value 1 here is the only non-zero hook type among the three foundation levels.
        r(i).ListFFF.Kiso2DHookType = 1                             '2次基礎（下端筋）端部フック形
        r(i).ListFFF.Kiso2DHookLength = 10.0#                       '2次基礎（下端筋）端部フック長

        ' Column bar joint length 30.0, anchorage length 100.0 and pile head extra length 20.0
        ' close the rebar part of the foundation list before the frame sizes.
        r(i).ListFFF.FoundColLength = 30.0#                         '基礎柱筋継手長さ
        r(i).ListFFF.FoundDeLength = 100.0#                         '定着長さ
        r(i).ListFFF.KuiLength = 20.0#                              '杭頭余長

        ' In the frame, width 1 is 25.0 and width 2 is 100.0. Height 1 is 6.0, while heights 2 and
        ' 3 are both 100.0.
        r(i).ListFFF.WakuWidth1 = 25.0#                             '枠幅１
        ' 100.0 without the # suffix is still a Double literal in Visual Basic, so it stores the
        ' same value as 100.0#.
        r(i).ListFFF.WakuWidth2 = 100.0                             '枠幅２
        r(i).ListFFF.WakuHeight1 = 6.0#                             '枠高さ１
        r(i).ListFFF.WakuHeight2 = 100.0#                           '枠高さ２
        r(i).ListFFF.WakuHeight3 = 100.0#                           '枠高さ３
        ' Several captions contain a full-width space between their characters. That space is part
        ' of the stored text, and the same spaced forms recur in the other list sections.
        r(i).ListFFF.ItemText1 = "符　号"                           '項目名1
        r(i).ListFFF.ItemText2 = "断　面"                           '項目名2
        r(i).ListFFF.ItemText3 = "平　面"                           '項目名3
        r(i).ListFFF.ItemText4 = "GL"                               '項目名4
        r(i).ListFFF.ItemText5 = "上端筋"
        r(i).ListFFF.ItemText6 = "下端筋"
        r(i).ListFFF.ItemText7 = "捨てコン厚"
        r(i).ListFFF.ItemText8 = "敷砂利厚"
        ' The frame switch starts off (0), while ComOnOff4, DanOnOff1 and DanOnOff2 start on (1).
        r(i).ListFFF.WakuOnOff = 0
        r(i).ListFFF.ComOnOff4 = 1
        r(i).ListFFF.DanOnOff1 = 1
        r(i).ListFFF.DanOnOff2 = 1
        '杭リスト
        r(i).ListKUI.Title = "杭リスト"                             'タイトル
        ' The pile list frame has three widths, 25.0, 8.0 and 50.0, and three heights, 6.0, 50.0
        ' and 6.0.
        r(i).ListKUI.Scale = 50.0#                                  '尺度
        r(i).ListKUI.WakuWidth1 = 25.0#                             '枠幅１
        r(i).ListKUI.WakuWidth2 = 8.0#                              '枠幅２
        r(i).ListKUI.WakuWidth3 = 50.0#                             '枠幅３
        r(i).ListKUI.WakuHeight1 = 6.0#                             '枠高さ１
        r(i).ListKUI.WakuHeight2 = 50.0#                            '枠高さ２
        r(i).ListKUI.WakuHeight3 = 6.0#                             '枠高さ3
        r(i).ListKUI.ItemText1 = "杭符号"                           '項目名1
        r(i).ListKUI.ItemText2 = "杭径"                             '項目名2
        r(i).ListKUI.ItemText3 = "施工径"                           '項目名3
        r(i).ListKUI.ItemText4 = "断面"                             '項目名4
        r(i).ListKUI.ItemText5 = "杭頭"                             '項目名5
        r(i).ListKUI.ItemText6 = "杭脚"                             '項目名6
        r(i).ListKUI.ItemText7 = "主筋"                             '項目名7
        r(i).ListKUI.ItemText8 = "帯筋"                             '項目名8
        ' The diameter mark is a single Φ character stored as text. Waku1 = 1 picks which item
        ' gets an outer frame.
        r(i).ListKUI.KuiKeiMark = "Φ"                               '径のマーク
        r(i).ListKUI.Waku1 = 1                                      '外枠を書く項目

        ' Pile item switches and orders begin at suffix 2, and each order value is the suffix
        ' minus one: Item1OnOff2 pairs with Item1Order2 = 1, and Item1Order11 = 10. Items 2 to 6
        ' are on and 7 to 11 are off, so five items are enabled by default and hold orders 1 to 5.
        r(i).ListKUI.Item1OnOff2 = 1                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff3 = 1                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff4 = 1                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff5 = 1                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff6 = 1                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff7 = 0                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff8 = 0                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff9 = 0                                ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff10 = 0                               ' 項目のオンオフ
        r(i).ListKUI.Item1OnOff11 = 0                               ' 項目のオンオフ

        ' The default orders form the unbroken run 1 to 10 with no repeats. Keeping them distinct
        ' when editing preserves a single position for each item.
        r(i).ListKUI.Item1Order2 = 1                                ' 項目の表示順序
        r(i).ListKUI.Item1Order3 = 2                                ' 項目の表示順序
        r(i).ListKUI.Item1Order4 = 3                                ' 項目の表示順序
        r(i).ListKUI.Item1Order5 = 4                                ' 項目の表示順序
        r(i).ListKUI.Item1Order6 = 5                                ' 項目の表示順序
        r(i).ListKUI.Item1Order7 = 6                                ' 項目の表示順序
        r(i).ListKUI.Item1Order8 = 7                                ' 項目の表示順序
        r(i).ListKUI.Item1Order9 = 8                                ' 項目の表示順序
        r(i).ListKUI.Item1Order10 = 9                               ' 項目の表示順序
        r(i).ListKUI.Item1Order11 = 10                              ' 項目の表示順序

        ' The renameable captions Item1Text2 to Item1Text6 default to the five remark labels, one
        ' for each switch from 2 to 6, which are exactly the switches turned on above.
        r(i).ListKUI.Item1Text2 = "備考１"                          '項目名2(変更項目)
        r(i).ListKUI.Item1Text3 = "備考２"                          '項目名３(変更項目)
        r(i).ListKUI.Item1Text4 = "備考３"                          '項目名4(変更項目)
        r(i).ListKUI.Item1Text5 = "備考４"                          '項目名5(変更項目)
        r(i).ListKUI.Item1Text6 = "備考５"                          '項目名6(変更項目)

        ' The second display form (with section) repeats the pattern over a longer run. Switches 2
        ' to 8 are on and 9 to 13 are off, and orders run from 1 at suffix 2 up to 12 at suffix
        ' 13, again the suffix minus one.
        r(i).ListKUI.Item2OnOff2 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff3 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff4 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff5 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff6 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff7 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff8 = 1                                ' 項目別の表示形式　項目のオンオフ(with断面)
        r(i).ListKUI.Item2OnOff9 = 0                                ' 項目別の表示形式　項目のオンオフ(先端補強筋)項目追加
        r(i).ListKUI.Item2OnOff10 = 0                               ' 項目別の表示形式　項目のオンオフ(補強帯筋)項目追加
        r(i).ListKUI.Item2OnOff11 = 0                               ' 項目別の表示形式　項目のオンオフ()項目追加
        r(i).ListKUI.Item2OnOff12 = 0                               ' 項目別の表示形式　項目のオンオフ()項目追加
        r(i).ListKUI.Item2OnOff13 = 0                               ' 項目別の表示形式　項目のオンオフ()項目追加

        r(i).ListKUI.Item2Order2 = 1                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order3 = 2                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order4 = 3                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order5 = 4                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order6 = 5                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order7 = 6                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order8 = 7                                ' 項目別の表示順序　項目の表示順序(with断面)
        r(i).ListKUI.Item2Order9 = 8                                ' 項目別の表示順序　項目の表示順序(先端補強筋)項目追加
        r(i).ListKUI.Item2Order10 = 9                               ' 項目別の表示順序　項目の表示順序(補強帯筋)項目追加
        r(i).ListKUI.Item2Order11 = 10                              ' 項目別の表示順序　項目の表示順序()項目追加
        r(i).ListKUI.Item2Order12 = 11                              ' 項目別の表示順序　項目の表示順序()項目追加
        r(i).ListKUI.Item2Order13 = 12                              ' 項目別の表示順序　項目の表示順序()項目追加

        ' Item2Text2 to Item2Text6 repeat the same five remark labels as the first form. They are
        ' separate fields, so changing one set leaves the other as it is.
        r(i).ListKUI.Item2Text2 = "備考１"                          '項目名2(変更項目)
        r(i).ListKUI.Item2Text3 = "備考２"                          '項目名３(変更項目)
        r(i).ListKUI.Item2Text4 = "備考３"                          '項目名4(変更項目)
        r(i).ListKUI.Item2Text5 = "備考４"                          '項目名5(変更項目)
        r(i).ListKUI.Item2Text6 = "備考５"                          '項目名6(変更項目)

        ' AutoCalcSize is 0 here and in every other list section that sets it. DrawBottomType also
        ' starts at 0.
        r(i).ListKUI.AutoCalcSize = 0                               '用紙自動計算サイズ
        r(i).ListKUI.DrawBottomType = 0                             '項目(頭つなぎ帯筋,脚つなぎ帯筋)のオンオフ
        '杭リスト
        '柱リスト
        r(i).ListCCC.TitleFCC = "基礎柱リスト"                                  'タイトル
        ' One column list section carries three titles: foundation columns, columns and
        ' intermediate columns. It has a single Scale field and one set of frame sizes, so all
        ' three share the values set below.
        r(i).ListCCC.TitleCCC = "柱リスト"                                      'タイトル
        r(i).ListCCC.TitlePPP = "間柱リスト"                                    'タイトル
        r(i).ListCCC.Scale = 50.0#                                              '尺度
        ' The column frame has widths 25.0, 50.0 and 6.0 and heights 6.0, 50.0 and 6.0. A fourth
        ' width of 15.0 is set further down with the added items.
        r(i).ListCCC.WakuWidth1 = 25.0#                                         '枠幅1
        r(i).ListCCC.WakuWidth2 = 50.0#                                         '枠幅2
        r(i).ListCCC.WakuWidth3 = 6.0#                                          '枠幅3
        r(i).ListCCC.WakuHeight1 = 6.0#                                         '枠高さ1
        r(i).ListCCC.WakuHeight2 = 50.0#                                        '枠高さ2
        r(i).ListCCC.WakuHeight3 = 6.0#                                         '枠高さ3
        ' NoDataDraw = 1 here, and the beam list sets its own NoDataDraw to 1 as well.
        r(i).ListCCC.NoDataDraw = 1                                             'データ無し項目無し項目強制表示
        r(i).ListCCC.ItemText1 = "符　号"                                       '項目名1
        r(i).ListCCC.ItemText2 = "階"                                           '項目名2
        r(i).ListCCC.ItemText3 = "柱頭"                                         '項目名3
        r(i).ListCCC.ItemText4 = "柱脚"                                         '項目名4
        r(i).ListCCC.ItemText5 = "ＢｘＤ"                                       '項目名5
        r(i).ListCCC.ItemText6 = "主　筋"                                       '項目名6
        r(i).ListCCC.ItemText7 = "芯鉄筋"                                       '項目名7
        r(i).ListCCC.ItemText8 = "帯　筋"                                       '項目名8
        r(i).ListCCC.ItemText9 = "鉄　骨"                                       '項目名9
        r(i).ListCCC.ItemText10 = "X"                                           '項目名10
        r(i).ListCCC.ItemText11 = "Y"                                           '項目名11
        ' ItemText12 and ItemText18 hold the same joint-zone hoop caption in separate fields, so
        ' renaming it means editing both.
        r(i).ListCCC.ItemText12 = "仕口部帯筋"                                  '項目名12
        ' DanOnOff2 and Waku2 are set to 2, which shows these fields take values beyond the 0/1
        ' pair described for the plain switches. MojiOnOff2 = 0 selects the wording used when head
        ' and foot are combined.
        r(i).ListCCC.DanOnOff2 = 2                                              '「柱頭」「柱脚」を一つにまとめるか否か
        r(i).ListCCC.MojiOnOff2 = 0                                             '「柱頭」「柱脚」を一つにまとめる場合の表記
        r(i).ListCCC.WakuWidth4 = 15.0#                                         '枠幅4　追加
        r(i).ListCCC.Waku2 = 2                                                  '外枠を書く項目の行（項目名）
        ' The Moji switches are written in the order 14, 11, 16 and then 15. Each writes its own
        ' field, so the order of the writes has no effect on the result.
        r(i).ListCCC.MojiOnOff14 = 1                                            ' 項目のオンオフ
        r(i).ListCCC.MojiOnOff11 = 1                                            ' 項目のオンオフ
        r(i).ListCCC.MojiOnOff16 = 1                                            ' 項目のオンオフ
        ' Column item switches take three values. Item 1 is 0; items 2 to 4 and 6 are 1; items 5
        ' and 7 to 11 are 2; and the added items 12 to 16 are 0.
        r(i).ListCCC.Item1OnOff1 = 0                                            ' 項目のオンオフ
        r(i).ListCCC.MojiOnOff15 = 0                                            ' 項目のオンオフ
        r(i).ListCCC.Item1OnOff2 = 1                                            ' 項目のオンオフ
        r(i).ListCCC.Item1OnOff3 = 1                                            ' 項目のオンオフ
        r(i).ListCCC.Item1OnOff4 = 1                                            ' 項目のオンオフ
        r(i).ListCCC.Item1OnOff5 = 2                                            ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff6 = 1                                            ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff7 = 2                                            ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff8 = 2                                            ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff9 = 2                                            ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff10 = 2                                           ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff11 = 2                                           ' 項目のオンオフ 変更項目
        r(i).ListCCC.Item1OnOff12 = 0                                           ' 項目のオンオフ 追加
        r(i).ListCCC.Item1OnOff13 = 0                                           ' 項目のオンオフ 追加
        r(i).ListCCC.Item1OnOff14 = 0                                           ' 項目のオンオフ 追加
        r(i).ListCCC.Item1OnOff15 = 0                                           ' 項目のオンオフ 追加
        r(i).ListCCC.Item1OnOff16 = 0                                           ' 項目のオンオフ 追加

        ' Column item order equals the suffix, from 1 to 17. This differs from the pile list,
        ' where the order is the suffix minus one.
        r(i).ListCCC.Item1Order1 = 1                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order2 = 2                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order3 = 3                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order4 = 4                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order5 = 5                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order6 = 6                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order7 = 7                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order8 = 8                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order9 = 9                                            ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order10 = 10                                          ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order11 = 11                                          ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order12 = 12                                          ' 項目の表示順序 変更項目
        r(i).ListCCC.Item1Order13 = 13                                          ' 項目の表示順序 追加
        r(i).ListCCC.Item1Order14 = 14                                          ' 項目の表示順序 追加
        r(i).ListCCC.Item1Order15 = 15                                          ' 項目の表示順序 追加
        r(i).ListCCC.Item1Order16 = 16                                          ' 項目の表示順序 追加
        r(i).ListCCC.Item1Order17 = 17                                          ' 項目の表示順序 追加

        ' The eleven added captions cover section, base plate, anchor bolt, product name and model
        ' number, then the joint-zone hoop caption again, then five remarks.
        r(i).ListCCC.ItemText13 = "断　面"                                          ' 項目名　追加
        r(i).ListCCC.ItemText14 = "B.PL"                                          ' 項目名　追加
        r(i).ListCCC.ItemText15 = "A.BOLT"                                          ' 項目名　追加
        r(i).ListCCC.ItemText16 = "製品名"                                          ' 項目名　追加
        r(i).ListCCC.ItemText17 = "型　番"                                          ' 項目名　追加
        r(i).ListCCC.ItemText18 = "仕口部帯筋"                                          ' 項目名　追加
        r(i).ListCCC.ItemText19 = "備考１"                                          ' 項目名　追加
        r(i).ListCCC.ItemText20 = "備考２"                                          ' 項目名　追加
        r(i).ListCCC.ItemText21 = "備考３"                                          ' 項目名　追加
        r(i).ListCCC.ItemText22 = "備考４"                                          ' 項目名　追加
        r(i).ListCCC.ItemText23 = "備考５"                                          ' 項目名　追加

        ' The steel, section, base plate, bolt and quantity switches all start at 1, while Rebar17
        ' for the X-direction main bars starts at 0.
        r(i).ListCCC.DanOnOff7 = 1                  '	鉄骨 オンオフ
        r(i).ListCCC.DanOnOff8 = 1                  '	度アップ
        r(i).ListCCC.DanOnOff9 = 1                  '	断面 オンオフ
        r(i).ListCCC.Rebar17 = 0                  '	Ｘ方向柱主筋オンオフ
        r(i).ListCCC.DanOnOff11 = 1                  '	Ｂ．ｐｌオンオフ
        r(i).ListCCC.DanOnOff5 = 1                  '	ボルト
        r(i).ListCCC.DanOnOff6 = 1                  '	数量計算
        ' Zprm11 and Zprm15 are 0, so the two calculations they name start off. Their parameters
        ' are still filled in, so switching a calculation on later finds numbers already in place.
        r(i).ListCCC.Zprm11 = 0                  '	質点系数計算
        ' The triple 500.0, 900.0, 700.0 is written into Zprm12 to 14 and Zprm16 to 18 here, and
        ' into the FGZprm and GZprm fields of the beam list. These are independent copies, so a
        ' changed default must be repeated in each group.
        r(i).ListCCC.Zprm12 = 500.0#                 '	１階基礎梁上端から１階柱下端までの長さ（mm単位）
        r(i).ListCCC.Zprm13 = 900.0#                 '	１階床から２階梁上端までの長さ（mm単位）
        r(i).ListCCC.Zprm14 = 700.0#                 '	２階床から２階梁上端までの長さ（mm単位）
        r(i).ListCCC.Zprm15 = 0                  '	重量係数計算
        r(i).ListCCC.Zprm16 = 500.0#                 '	負担面積上のコンクリート容積（m3単位）
        r(i).ListCCC.Zprm17 = 900.0#                 '	負担長さ上の梁重量（t単位）
        r(i).ListCCC.Zprm18 = 700.0#                 '	負担長さ上の梁重量（t単位）
        ' NoCountHosoKei stores its diameter as the text D13, the same string as the foundation
        ' tie bar but a separate literal.
        r(i).ListCCC.NoCountHosoKei = "D13"
        r(i).ListCCC.ShinTekkinSunpo = 1 '芯鉄筋寸法表示
        r(i).ListCCC.RebarNumberOnOff = 1 '筋記号オンオフ(0:off,1:on)
        ' Column hoop cover and bar interval are both 40.0. The beam list below uses 50.0 on the
        ' top and bottom faces and 40.0 on the sides for its stirrup cover.
        r(i).ListCCC.ListHoopKaburi = 40.0#         '帯筋かぶり長さ
        r(i).ListCCC.ListRebarInterval = 40.0#         '間隔長さ
        r(i).ListCCC.AutoCalcSize = 0               '用紙自動計算サイズ
        '柱リスト
        'リスト　梁
        r(i).ListGGG.TitleFGG = "基礎梁リスト"                                  '基礎大梁リストタイトル
        ' The beam section carries eight titles, one for each combination of foundation or floor,
        ' girder or small beam, and cantilever or not. All eight share the single scale and the
        ' frame settings below.
        r(i).ListGGG.TitleCFG = "片持基礎梁リスト"                                  '片持基礎梁リストタイトル
        r(i).ListGGG.TitleGGG = "大梁リスト"                                    '大梁リストタイトル
        r(i).ListGGG.TitleCGG = "片持梁リスト"                                  '片持梁リストタイトル
        r(i).ListGGG.TitleFBB = "基礎小梁リスト"                                  '基礎小梁リストタイトル
        r(i).ListGGG.TitleCFB = "片持基礎小梁リスト"                                  '片持基礎小梁リストタイトル
        r(i).ListGGG.TitleBBB = "小梁リスト"                                    '小梁リストタイトル
        r(i).ListGGG.TitleCBB = "片持小梁リスト"                                  '片持小梁リストタイトル
        r(i).ListGGG.Scale = 50.0#                                              '尺度
        ' Slab thickness 200.0 is written three times: for the beam list and for above and below
        ' the foundation beam list. Each is a separate field.
        r(i).ListGGG.SlabAtuGGG = 200.0#                                        '床厚
        r(i).ListGGG.SlabAtuFGU = 200.0#                                        '基礎梁リスト上の床厚（現在すべて同寸法です）
        r(i).ListGGG.SlabAtuFGD = 200.0#                                        '基礎梁リスト下の床厚（現在すべて同寸法です）
        ' Blinding concrete and gravel thickness are both 50.0, and the base concrete extra length
        ' is 100.0.
        r(i).ListGGG.SuteAtu = 50.0#                                            '捨てコン厚
        r(i).ListGGG.GuriAtu = 50.0#                                            '敷き砂利厚
        r(i).ListGGG.SlabSuteGuriDeLength = 100.0#                              'ベースコンクリート余長
        ' The beam frame has widths 25.0 and 50.0 and heights 6.0, 6.0, 50.0 and 6.0. The A and B
        ' variants set later hold the same 50.0 values.
        r(i).ListGGG.WakuWidth1 = 25.0#                                         '枠幅1
        r(i).ListGGG.WakuWidth2 = 50.0#                                         '枠幅2
        r(i).ListGGG.WakuHeight1 = 6.0#                                         '枠高さ1
        r(i).ListGGG.WakuHeight2 = 6.0#                                         '枠高さ2
        r(i).ListGGG.WakuHeight3 = 50.0#                                        '枠高さ3
        r(i).ListGGG.WakuHeight4 = 6.0#                                         '枠高さ4
        r(i).ListGGG.NoDataDraw = 1                                             'データ無し項目無し項目強制表示
        r(i).ListGGG.ItemText1 = "符　号"                                       '項目名1
        r(i).ListGGG.ItemText2 = "位　置"                                       '項目名2
        r(i).ListGGG.ItemText3 = "階"                                           '項目名3
        r(i).ListGGG.ItemText4 = "断　面"                                       '項目名4
        r(i).ListGGG.ItemText5 = "ＢｘＤ"                                        '項目名5
        r(i).ListGGG.ItemText6 = "上端筋"                                       '項目名6
        r(i).ListGGG.ItemText7 = "下端筋"                                       '項目名7
        r(i).ListGGG.ItemText8 = "肋　筋"                                       '項目名8
        r(i).ListGGG.ItemText9 = "腹　筋"                                       '項目名9
        r(i).ListGGG.ItemText10 = "鉄　骨"                                      '項目名10

        ' Beam items 1 to 6 are 1, item 7 is 2 and items 8 to 12 are 0, with orders equal to the
        ' suffix from 1 to 12.
        r(i).ListGGG.Item1OnOff1 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff2 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff3 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff4 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff5 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff6 = 1                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff7 = 2                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff8 = 0                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff9 = 0                                            '項目のオンオフ
        r(i).ListGGG.Item1OnOff10 = 0                                           '項目のオンオフ
        r(i).ListGGG.Item1OnOff11 = 0                                           '項目のオンオフ
        r(i).ListGGG.Item1OnOff12 = 0                                           '項目のオンオフ

        r(i).ListGGG.Item1Order1 = 1                                            '項目の表示順序
        r(i).ListGGG.Item1Order2 = 2                                            '項目の表示順序
        r(i).ListGGG.Item1Order3 = 3                                            '項目の表示順序
        r(i).ListGGG.Item1Order4 = 4                                            '項目の表示順序
        r(i).ListGGG.Item1Order5 = 5                                            '項目の表示順序
        r(i).ListGGG.Item1Order6 = 6                                            '項目の表示順序
        r(i).ListGGG.Item1Order7 = 7                                            '項目の表示順序
        r(i).ListGGG.Item1Order8 = 8                                            '項目の表示順序
        r(i).ListGGG.Item1Order9 = 9                                            '項目の表示順序
        r(i).ListGGG.Item1Order10 = 10                                          '項目の表示順序
        r(i).ListGGG.Item1Order11 = 11                                          '項目の表示順序
        r(i).ListGGG.Item1Order12 = 12                                          '項目の表示順序

        ' Captions 11 to 15 are the five remark labels, numbered after the ten fixed captions
        ' above.
        r(i).ListGGG.ItemText11 = "備考１"                                      '項目名11
        r(i).ListGGG.ItemText12 = "備考２"                                      '項目名12
        r(i).ListGGG.ItemText13 = "備考３"                                      '項目名13
        r(i).ListGGG.ItemText14 = "備考４"                                      '項目名14
        r(i).ListGGG.ItemText15 = "備考５"                                      '項目名15
        ' Full section, stirrup, steel and web bar items are switched on.
        r(i).ListGGG.DanOnOff5 = 1                              '全断面オンオフ
        r(i).ListGGG.DanOnOff6 = 1                              '肋筋オンオフ
        r(i).ListGGG.DanOnOff8 = 1                              '鉄骨オンオフ
        r(i).ListGGG.DanOnOff20 = 1                              '腹筋オンオフ
        ' FGZprm11 and FGZprm15 are marked required in their comments and start at 0. Their
        ' parameter fields repeat the column list triple 500.0, 900.0, 700.0.
        r(i).ListGGG.FGZprm11 = 0                              '【必須】質点系数計算
        r(i).ListGGG.FGZprm12 = 500.0#
        r(i).ListGGG.FGZprm13 = 900.0#
        r(i).ListGGG.FGZprm14 = 700.0#
        r(i).ListGGG.FGZprm15 = 0                              '【必須】重量係数計算
        r(i).ListGGG.FGZprm16 = 500.0#
        r(i).ListGGG.FGZprm17 = 900.0#
        r(i).ListGGG.FGZprm18 = 700.0#
        ' GZprm11 and GZprm15 also start at 0 and repeat the same triple, so the beam section
        ' holds two more copies of it.
        r(i).ListGGG.GZprm11 = 0                              '質点系数計算
        r(i).ListGGG.GZprm12 = 500.0#                             '１階基礎梁上端から１階柱下端までの長さ（mm単位）
        r(i).ListGGG.GZprm13 = 900.0#                             '１階床から２階梁上端までの長さ（mm単位）
        r(i).ListGGG.GZprm14 = 700.0#                             '２階床から２階梁上端までの長さ（mm単位）
        r(i).ListGGG.GZprm15 = 0                              '重量係数計算
        r(i).ListGGG.GZprm16 = 500.0#                             '負担面積上のコンクリート容積
        r(i).ListGGG.GZprm17 = 900.0#                             '負担長さ上の梁重量
        r(i).ListGGG.GZprm18 = 700.0#                             '負担長さ上の梁重量
        r(i).ListGGG.AutoCalcSize = 0                             '用紙自動計算サイズ
        ' WakuWidth2A, WakuWidth2B, WakuHeight3A and WakuHeight3B are each 50.0, matching
        ' WakuWidth2 and WakuHeight3 above.
        r(i).ListGGG.WakuWidth2A = 50.0#
        r(i).ListGGG.WakuWidth2B = 50.0#
        r(i).ListGGG.WakuHeight3A = 50.0#
        r(i).ListGGG.WakuHeight3B = 50.0#
        ' The value 2 picks column merging out of the three patterns 0, 1 and 2 listed in the
        ' comment.
        r(i).ListGGG.MainRebarListType = 2 '主筋のリスト表示パターン（0:各段を異なるレコードに表記　1:行結合　2:列結合）
        r(i).ListGGG.SuteGuriSunpo = 1 '捨てコン、敷き砂利の寸法表示（０：なし、１：あり）
        r(i).ListGGG.RebarNumberOnOff = 1 '筋記号オンオフ(0:off,1:on)
        ' ItiRanAllFloor is stored as a number. The value 0 corresponds to the False case in its
        ' comment, so the mark is not merged.
        r(i).ListGGG.ItiRanAllFloor = 0 '一覧表で全階を一度に表示する場合の「符号」をマージしない場合False、する場合True
        ' Stirrup cover is 50.0 on the top and bottom faces and 40.0 on the left and right faces.
        r(i).ListGGG.ListStirrupKaubriUD = 50.0# '肋筋かぶり長さ（部材上下面）
        r(i).ListGGG.ListStirrupKaubriLR = 40.0# '肋筋かぶり長さ（部材左右面）
        r(i).ListGGG.MojiOnOff2 = 0 '項目名「東西南北」の表示形式
        r(i).ListGGG.WakuWidth4 = 15.0# '枠幅4　追加
        r(i).ListGGG.MojiOnOff18 = 1 '項目オンオフ　追加
        'リスト　梁
        'リスト　ブレース
        r(i).ListBRA.Title = "ブレースリスト"                                 'タイトル
        ' The brace list uses a wider first column, 32.0 instead of 25.0, with width 2 at 50.0 and
        ' heights 6.0, 50.0 and 6.0.
        r(i).ListBRA.Scale = 50.0#                                             '尺度
        r(i).ListBRA.WakuWidth1 = 32.0#                                        '枠幅1
        r(i).ListBRA.WakuWidth2 = 50.0#                                        '枠幅2
        r(i).ListBRA.WakuHeight1 = 6.0#                                        '枠高さ1
        r(i).ListBRA.WakuHeight2 = 50.0#                                       '枠高さ2
        r(i).ListBRA.WakuHeight3 = 6.0#                                        '枠高さ3
        r(i).ListBRA.ItemText1 = "符　号"                                      '項目名1
        r(i).ListBRA.ItemText2 = "断　面"                                      '項目名2
        r(i).ListBRA.ItemText3 = "鉄　骨"                                      '項目名3
        ' Only brace items 1 and 2 start on, items 3 to 7 are off, and orders follow the suffix
        ' from 1 to 7. Captions 4 to 8, set just after, are the five remark labels.
        r(i).ListBRA.Item1OnOff1 = 1
        r(i).ListBRA.Item1OnOff2 = 1
        r(i).ListBRA.Item1OnOff3 = 0
        r(i).ListBRA.Item1OnOff4 = 0
        r(i).ListBRA.Item1OnOff5 = 0
        r(i).ListBRA.Item1OnOff6 = 0
        r(i).ListBRA.Item1OnOff7 = 0
        r(i).ListBRA.Item1Order1 = 1
        r(i).ListBRA.Item1Order2 = 2
        r(i).ListBRA.Item1Order3 = 3
        r(i).ListBRA.Item1Order4 = 4
        r(i).ListBRA.Item1Order5 = 5
        r(i).ListBRA.Item1Order6 = 6
        r(i).ListBRA.Item1Order7 = 7
        r(i).ListBRA.ItemText4 = "備考１"                                              '項目名4
        r(i).ListBRA.ItemText5 = "備考２"                                              '項目名5
        r(i).ListBRA.ItemText6 = "備考３"                                              '項目名6
        r(i).ListBRA.ItemText7 = "備考４"                                              '項目名7
        r(i).ListBRA.ItemText8 = "備考５"                                              '項目名8
        r(i).ListBRA.AutoCalcSize = 0                                               '用紙自動計算サイズ
        'リスト　ブレース
        'リスト　壁
        r(i).ListWWW.TitleWWW = "壁リスト"                                    'タイトル
        ' ListWWW holds both wall titles, and ListWW2 and ListBWW below repeat the same strings in
        ' their own Title fields. Renaming a wall list therefore means editing both places.
        r(i).ListWWW.TitleBWW = "地下壁リスト"
        r(i).ListWWW.Scale = 50.0#                                              '尺度
        ' The wall drawing height is 50.0. The frame has three widths, 25.0, 50.0 and 7.0, and
        ' four heights, of which the third, 60.0, is the tall one.
        r(i).ListWWW.DrawHeight = 50.0#                                        '壁描画高さ
        r(i).ListWWW.WakuWidth1 = 25.0#                                         '枠幅1
        r(i).ListWWW.WakuWidth2 = 50.0#                                         '枠幅2
        r(i).ListWWW.WakuWidth3 = 7.0#                                         '枠幅3
        r(i).ListWWW.WakuHeight1 = 6.0#                                         '枠高さ1
        r(i).ListWWW.WakuHeight2 = 6.0#                                         '枠高さ2
        r(i).ListWWW.WakuHeight3 = 60.0#                                        '枠高さ3
        r(i).ListWWW.WakuHeight4 = 6.0#                                         '枠高さ4
        ' ListWWW gets twenty captions covering table headings, bar directions, the single, double
        ' and staggered arrangements, outer and inner faces, and upper, middle and lower parts. No
        ' switch or order fields of ListWWW are set in this function.
        r(i).ListWWW.ItemText1 = "符　号"                                       '項目名1
        r(i).ListWWW.ItemText2 = "位　置"                                       '項目名2
        r(i).ListWWW.ItemText3 = "断　面"                                       '項目名3
        r(i).ListWWW.ItemText4 = "壁　種"                                       '項目名4
        r(i).ListWWW.ItemText5 = "壁　厚"                                       '項目名5
        r(i).ListWWW.ItemText6 = "縦　筋"                                       '項目名6
        r(i).ListWWW.ItemText7 = "横　筋"                                       '項目名7
        r(i).ListWWW.ItemText8 = "開　口"                                       '項目名8
        r(i).ListWWW.ItemText9 = "補強筋"                                       '項目名9
        r(i).ListWWW.ItemText10 = "縦"                                          '項目名10
        r(i).ListWWW.ItemText11 = "横"                                          '項目名11
        r(i).ListWWW.ItemText12 = "斜"                                          '項目名12
        r(i).ListWWW.ItemText13 = "シングル"                                    '項目名13
        r(i).ListWWW.ItemText14 = "ダブル"                                      '項目名14
        r(i).ListWWW.ItemText15 = "チドリ"                                      '項目名15
        r(i).ListWWW.ItemText16 = "外"                                          '項目名16
        r(i).ListWWW.ItemText17 = "内"                                          '項目名17
        r(i).ListWWW.ItemText18 = "上　部"                                       '項目名18
        r(i).ListWWW.ItemText19 = "中央部"                                       '項目名19
        r(i).ListWWW.ItemText20 = "下　部"                                       '項目名20

        ' The second wall layout uses a taller row, 80.0, than the 60.0 of ListWWW. Items 1 to 6
        ' are on and 7 to 11 are off, with orders equal to the suffix.
        r(i).ListWW2.Title = "壁リスト"                                         'タイトル
        r(i).ListWW2.Scale = 50.0#                                               '尺度
        r(i).ListWW2.DrawHeight = 50.0#                                             '壁描画高さ
        r(i).ListWW2.WakuWidth1 = 25.0#                                          '枠幅1
        r(i).ListWW2.WakuWidth2 = 50.0#                                             '枠幅2
        r(i).ListWW2.WakuWidth3 = 7.0#                                              '枠幅3
        r(i).ListWW2.WakuHeight1 = 6.0#                                             '枠高さ1
        r(i).ListWW2.WakuHeight2 = 80.0#                                            '枠高さ2
        r(i).ListWW2.WakuHeight3 = 6.0#                                             '枠高さ3
        r(i).ListWW2.Item1OnOff1 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff2 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff3 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff4 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff5 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff6 = 1                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff7 = 0                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff8 = 0                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff9 = 0                                            ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff10 = 0                                           ' 項目のオンオフ
        r(i).ListWW2.Item1OnOff11 = 0                                           ' 項目のオンオフ
        r(i).ListWW2.Item1Order1 = 1                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order2 = 2                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order3 = 3                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order4 = 4                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order5 = 5                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order6 = 6                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order7 = 7                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order8 = 8                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order9 = 9                                            ' 項目の表示順序
        r(i).ListWW2.Item1Order10 = 10                                          ' 項目の表示順序
        r(i).ListWW2.Item1Order11 = 11                                          ' 項目の表示順序
        ' ListWW2 numbers its captions differently from ListWWW. It has no position caption,
        ' remarks take numbers 8 to 12, and the direction and arrangement words move to 13 to 20.
        ' For example, 縦 is ItemText10 in ListWWW but ItemText13 here.
        r(i).ListWW2.ItemText1 = "符　号"                                       '項目名1
        r(i).ListWW2.ItemText2 = "断　面"                                       '項目名2
        r(i).ListWW2.ItemText3 = "壁　種"                                       '項目名3
        r(i).ListWW2.ItemText4 = "壁　厚"                                       '項目名4
        r(i).ListWW2.ItemText5 = "縦　筋"                                       '項目名5
        r(i).ListWW2.ItemText6 = "横　筋"                                       '項目名6
        r(i).ListWW2.ItemText7 = "開口補強筋"                                   '項目名7
        r(i).ListWW2.ItemText8 = "備考１"                                       '項目名8
        r(i).ListWW2.ItemText9 = "備考２"                                       '項目名9
        r(i).ListWW2.ItemText10 = "備考３"                                      '項目名10
        r(i).ListWW2.ItemText11 = "備考４"                                      '項目名11
        r(i).ListWW2.ItemText12 = "備考５"                                      '項目名12
        r(i).ListWW2.ItemText13 = "縦"                                          '項目名13
        r(i).ListWW2.ItemText14 = "横"                                          '項目名14
        r(i).ListWW2.ItemText15 = "斜"                                          '項目名15
        r(i).ListWW2.ItemText16 = "シングル"                                    '項目名16
        r(i).ListWW2.ItemText17 = "ダブル"                                      '項目名17
        r(i).ListWW2.ItemText18 = "チドリ"                                      '項目名18
        r(i).ListWW2.ItemText19 = "外"                                          '項目名19
        r(i).ListWW2.ItemText20 = "内"                                          '項目名20
        r(i).ListWW2.AutoCalcSize = 0                                           '用紙自動計算サイズ
        ' The basement wall list keeps a four-height frame with 80.0 as the tall third row, and
        ' MojiOnOff2 = 0 picks the section representation. Items 1 to 5 are on and 6 to 10 are
        ' off.
        r(i).ListBWW.Title = "地下壁リスト"                                     'タイトル
        r(i).ListBWW.Scale = 50.0#                                              '尺度
        r(i).ListBWW.DrawHeight = 50.0#                                             '壁描画高さ
        r(i).ListBWW.WakuWidth1 = 25.0#                                             '枠幅1
        r(i).ListBWW.WakuWidth2 = 50.0#                                             '枠幅2
        r(i).ListBWW.WakuHeight1 = 6.0#                                             '枠高さ1
        r(i).ListBWW.WakuHeight2 = 6.0#                                             '枠高さ2
        r(i).ListBWW.WakuHeight3 = 80.0#                                            '枠高さ3
        r(i).ListBWW.WakuHeight4 = 6.0#                                             '枠高さ4
        r(i).ListBWW.MojiOnOff2 = 0                                             '項目形態選択　断面の表現
        r(i).ListBWW.Item1OnOff1 = 1               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff2 = 1               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff3 = 1               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff4 = 1               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff5 = 1               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff6 = 0               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff7 = 0               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff8 = 0               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff9 = 0               ' 項目のオンオフ
        r(i).ListBWW.Item1OnOff10 = 0               ' 項目のオンオフ

        r(i).ListBWW.Item1Order1 = 1                ' 項目の表示順序
        r(i).ListBWW.Item1Order2 = 2                ' 項目の表示順序
        r(i).ListBWW.Item1Order3 = 3                ' 項目の表示順序
        r(i).ListBWW.Item1Order4 = 4                ' 項目の表示順序
        r(i).ListBWW.Item1Order5 = 5                ' 項目の表示順序
        r(i).ListBWW.Item1Order6 = 6                ' 項目の表示順序
        r(i).ListBWW.Item1Order7 = 7                ' 項目の表示順序
        r(i).ListBWW.Item1Order8 = 8                ' 項目の表示順序
        r(i).ListBWW.Item1Order9 = 9                ' 項目の表示順序
        r(i).ListBWW.Item1Order10 = 10               ' 項目の表示順序

        ' These captions include a position caption but no wall type. Remarks take 7 to 11,
        ' arrangement and face words 12 to 16, and the part words 17 to 19.
        r(i).ListBWW.ItemText1 = "符　号"       '項目名1
        r(i).ListBWW.ItemText2 = "位　置"       '項目名2
        r(i).ListBWW.ItemText3 = "断　面"       '項目名3
        r(i).ListBWW.ItemText4 = "壁　厚"       '項目名4
        r(i).ListBWW.ItemText5 = "縦　筋"       '項目名5
        r(i).ListBWW.ItemText6 = "横　筋"       '項目名6
        r(i).ListBWW.ItemText7 = "備考１"       '項目名7
        r(i).ListBWW.ItemText8 = "備考２"       '項目名8
        r(i).ListBWW.ItemText9 = "備考３"       '項目名9
        r(i).ListBWW.ItemText10 = "備考４"       '項目名10
        r(i).ListBWW.ItemText11 = "備考５"       '項目名11
        r(i).ListBWW.ItemText12 = "シングル"       '項目名12
        r(i).ListBWW.ItemText13 = "ダブル"       '項目名13
        r(i).ListBWW.ItemText14 = "チドリ"       '項目名14
        r(i).ListBWW.ItemText15 = "外"       '項目名15
        r(i).ListBWW.ItemText16 = "内"       '項目名16
        r(i).ListBWW.ItemText17 = "上　部"       '項目名17
        r(i).ListBWW.ItemText18 = "中央部"       '項目名18
        r(i).ListBWW.ItemText19 = "下　部"       '項目名19
        r(i).ListBWW.AutoCalcSize = 0               '用紙自動計算サイズ
        'リスト　壁
        '----------------------------------------------------

        'リスト継手　柱
        r(i).ListCJJ.Title = "柱継手リスト"                                      'タイトル
        ' The joint lists use scale 30.0 rather than the 50.0 of the member lists.
        r(i).ListCJJ.Scale = 30.0#                                               '尺度
        ' The column joint frame has widths 32.0 and 80.0 and heights 6.0, 6.0, 70.0 and 6.0.
        r(i).ListCJJ.WakuWidth1 = 32.0#                                          ' 枠幅１
        r(i).ListCJJ.WakuWidth2 = 80.0#                                          ' 枠幅2
        r(i).ListCJJ.WakuHeight1 = 6.0#                                          ' 枠高さ1
        r(i).ListCJJ.WakuHeight2 = 6.0#                                          ' 枠高さ2
        r(i).ListCJJ.WakuHeight3 = 70.0#                                          ' 枠高さ3
        r(i).ListCJJ.WakuHeight4 = 6.0#                                          ' 枠高さ4
        ' Items 1 to 5 are on and 6 to 10 are off, with orders 1 to 10 equal to the suffix.
        r(i).ListCJJ.Item1OnOff1 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff2 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff3 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff4 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff5 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff6 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff7 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff8 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff9 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListCJJ.Item1OnOff10 = 0                                           ' 項目別の表示形式　項目のオンオフ

        r(i).ListCJJ.Item1Order1 = 1                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order2 = 2                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order3 = 3                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order4 = 4                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order5 = 5                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order6 = 6                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order7 = 7                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order8 = 8                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order9 = 9                                            ' 項目別の表示順序
        r(i).ListCJJ.Item1Order10 = 10                                           ' 項目別の表示順序

        r(i).ListCJJ.ItemText1 = "符　号"                                       '項目名1
        r(i).ListCJJ.ItemText2 = "方　向"                                       '項目名2
        r(i).ListCJJ.ItemText3 = "部　材"                                       '項目名3
        r(i).ListCJJ.ItemText4 = "断　面"                                       '項目名4
        r(i).ListCJJ.ItemText5 = "フランジ"                                     '項目名5
        r(i).ListCJJ.ItemText6 = "ウェブ"                                       '項目名6
        r(i).ListCJJ.ItemText7 = "備考１"                                       '項目名7
        r(i).ListCJJ.ItemText8 = "備考２"                                       '項目名8
        r(i).ListCJJ.ItemText9 = "備考３"                                       '項目名9
        r(i).ListCJJ.ItemText10 = "備考４"                                       '項目名10
        r(i).ListCJJ.ItemText11 = "備考５"                                       '項目名11
        r(i).ListCJJ.ItemText12 = "X方向"                                       '項目名12
        r(i).ListCJJ.ItemText13 = "Y方向"                                       '項目名13
        ' Captions 14 to 19 are all marked for the intermediate joint, and h3 and h4 are literal
        ' captions. Captions 18 and 19 repeat the splice plate and bolt words of 14 and 15 in
        ' separate fields.
        r(i).ListCJJ.ItemText14 = "添　板"                                       '項目名【中継ぎ】
        r(i).ListCJJ.ItemText15 = "ボルト"                                       '項目名【中継ぎ】
        r(i).ListCJJ.ItemText16 = "h3"                                       '項目名【中継ぎ】
        r(i).ListCJJ.ItemText17 = "h4"                                       '項目名【中継ぎ】
        r(i).ListCJJ.ItemText18 = "添　板"                                       '項目名【中継ぎ】
        r(i).ListCJJ.ItemText19 = "ボルト"                                       '項目名【中継ぎ】
        ' DanMsize is 2.0 in both joint lists. The beam joint comment describes it as the distance
        ' of splice plate bolts from the member face.
        r(i).ListCJJ.DanMsize = 2.0#
        r(i).ListCJJ.AutoCalcSize = 0                                           '用紙自動計算サイズ
        'リスト継手　柱
        'リスト継手　梁
        r(i).ListGJJ.Title = "梁継手リスト"                                       'タイトル
        ' The beam joint frame has a width 1 of 20.0 and a width 2 of 70.0, plus heights 6.0, 60.0
        ' and 6.0.
        r(i).ListGJJ.Scale = 30.0#                                               '尺度
        r(i).ListGJJ.WakuWidth1 = 20.0#                                          ' 枠幅１
        r(i).ListGJJ.WakuWidth2 = 70.0#                                          ' 断面図括弧下線枠幅
        r(i).ListGJJ.WakuHeight1 = 6.0#                                          ' 枠高さ1
        r(i).ListGJJ.WakuHeight2 = 60.0#                                          ' 枠高さ2
        r(i).ListGJJ.WakuHeight3 = 6.0#                                          ' 枠高さ3

        ' Items 1 to 4 are on and 5 to 9 are off, with orders 1 to 9 equal to the suffix.
        r(i).ListGJJ.Item1OnOff1 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff2 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff3 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff4 = 1                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff5 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff6 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff7 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff8 = 0                                            ' 項目別の表示形式　項目のオンオフ
        r(i).ListGJJ.Item1OnOff9 = 0                                            ' 項目別の表示形式　項目のオンオフ

        r(i).ListGJJ.Item1Order1 = 1                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order2 = 2                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order3 = 3                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order4 = 4                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order5 = 5                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order6 = 6                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order7 = 7                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order8 = 8                                            ' 項目別の表示順序
        r(i).ListGJJ.Item1Order9 = 9                                            ' 項目別の表示順序

        r(i).ListGJJ.ItemText1 = "符　号"                                       '項目名1
        r(i).ListGJJ.ItemText2 = "部　材"                                       '項目名2
        r(i).ListGJJ.ItemText3 = "断　面"                                       '項目名3
        r(i).ListGJJ.ItemText4 = "フランジ"                                       '項目名4
        r(i).ListGJJ.ItemText5 = "ウェブ"                                           '項目名5
        r(i).ListGJJ.ItemText6 = "備考１"                                       '項目名6
        r(i).ListGJJ.ItemText7 = "備考２"                                       '項目名7
        r(i).ListGJJ.ItemText8 = "備考３"                                       '項目名8
        r(i).ListGJJ.ItemText9 = "備考４"                                        '項目名9
        r(i).ListGJJ.ItemText10 = "備考５"                                        '項目名10
        ' Captions 11 and 12 and the intermediate-joint captions 13 and 14 hold the same splice
        ' plate and bolt words in four separate fields.
        r(i).ListGJJ.ItemText11 = "添　板"                                        '項目名11
        r(i).ListGJJ.ItemText12 = "ボルト"                                        '項目名12
        r(i).ListGJJ.ItemText13 = "添　板"                                        '項目名【中継ぎ】
        r(i).ListGJJ.ItemText14 = "ボルト"                                        '項目名【中継ぎ】

        r(i).ListGJJ.DanMsize = 2.0#                                             '添板ボルト部材面からの距離
        r(i).ListGJJ.AutoCalcSize = 0                                            '用紙自動計算サイズ
        'リスト継手　梁
        'リストスラブ
        r(i).ListSSS.Title = "スラブリスト"                                     'タイトル
        r(i).ListSSS.WakuWidth1 = 20.0#                                         '枠幅1
        r(i).ListSSS.WakuWidth2 = 25.0#                                         '枠幅2
        r(i).ListSSS.WakuWidth3 = 25.0#                                         '枠幅3
        r(i).ListSSS.WakuWidth4 = 30.0#                                         '枠幅4
        r(i).ListSSS.WakuHeight1 = 6.0#                                         '枠高さ1
        r(i).ListSSS.WakuHeight2 = 6.0#                                         '枠高さ2
        r(i).ListSSS.ItemText1 = "符　号"                                       '項目名1
        r(i).ListSSS.ItemText2 = "床　厚"                                       '項目名2
        r(i).ListSSS.ItemText3 = "位　置"                                       '項目名3
        r(i).ListSSS.ItemText4 = "上端筋"                                       '項目名4
        r(i).ListSSS.ItemText5 = "下端筋"                                       '項目名5
        r(i).ListSSS.ItemText6 = "短辺方向配筋"
        r(i).ListSSS.ItemText7 = "長辺方向配筋"
        r(i).ListSSS.ItemText8 = "端部"
        r(i).ListSSS.ItemText9 = "中央"
        r(i).ListSSS.ItemText10 = "Ａｘ"
        r(i).ListSSS.ItemText11 = "Ａｙ"
        'リストスラブ
        '------------------------------------------------------------------------------------ 鉄筋径名

        r(i).TekName.TekNameD10 = "D10"                                         '鉄筋径名
        ' The twelve diameter names, D10 to D51, each default to the text of their field's suffix;
        ' for example, TekNameD13 holds D13. The D13 strings used earlier for the foundation tie
        ' bar and NoCountHosoKei are separate literals and do not follow a change here.
        r(i).TekName.TekNameD13 = "D13"                                         '鉄筋径名
        r(i).TekName.TekNameD16 = "D16"                                         '鉄筋径名
        r(i).TekName.TekNameD19 = "D19"                                         '鉄筋径名
        r(i).TekName.TekNameD22 = "D22"                                         '鉄筋径名
        r(i).TekName.TekNameD25 = "D25"                                         '鉄筋径名
        r(i).TekName.TekNameD29 = "D29"                                         '鉄筋径名
        r(i).TekName.TekNameD32 = "D32"                                         '鉄筋径名
        r(i).TekName.TekNameD35 = "D35"                                         '鉄筋径名
        r(i).TekName.TekNameD38 = "D38"                                         '鉄筋径名
        r(i).TekName.TekNameD41 = "D41"                                         '鉄筋径名
        r(i).TekName.TekNameD51 = "D51"                                         '鉄筋径名
        '----------------------------------------------------------

        Return r
    End Function

End Module
End Namespace
