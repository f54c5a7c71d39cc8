' Holds the settings objects for structural drawing output and for structural member-list output,
' nested inside FileFormat. Building an EstOutDraxStructure gives it default numeric parameters
' and fills its Layer array with a fixed, ordered table of EstOutDraLayerxStructure entries. Each
' entry pairs an item name with a layer name, a colour number and a line type number.
' EstOutJwcCtrlxStructure wraps one EstOutJwcxStructure with a table id, name, use flag and
' version, and creates that inner object in both constructors. Each Clone makes a deep copy by
' writing the object through BinaryFormatter into a MemoryStream and reading it back, so the copy
' and its source can change independently.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class FileFormat

#Region "構造体"

    ''' <summary>
    ''' 構造モデルアウトプット設定データ
    ''' </summary>
    Partial Public Class EstOutDraxStructure

        ''' <summary>
        ''' Field initializers run before the constructor body, so every new instance starts with
        ''' these defaults. Clone carries over whatever values the instance holds when it is called,
        ''' not these defaults.
        ''' </summary>
        Public PARAM1 As Double = 1.1           '喇叭点間寸法1
        Public PARAM2 As Double = 0.9           '喇叭点間寸法2
        Public PARAM3 As Double = 0.9           '喇叭点間寸法3
        ''' <summary>
        ''' PARAM5, PARAM6, PARAM7 and PARAM12 are Integer settings with defaults 0, 0, 1 and 0. The
        ''' PARAMs around them are Doubles, so assigning a fractional value to these Integer fields
        ''' rounds it under Option Strict Off instead of failing to compile.
        ''' </summary>
        Public PARAM5 As Integer = 0
        Public PARAM6 As Integer = 0
        Public PARAM7 As Integer = 1
        Public PARAM8 As Double = 1.1           '基礎杭喇叭点間寸法1
        Public PARAM9 As Double = 2.0           '基礎杭喇叭点間寸法2
        Public PARAM10 As Double = 0.9          '基礎杭喇叭点間寸法3
        Public PARAM12 As Integer = 0
        ''' <summary>
        ''' The ranges in the trailing comments are not checked anywhere in this class. Each field
        ''' accepts any Double and keeps it as is, so a caller that needs a value inside its range
        ''' has to check it before storing it.
        ''' </summary>
        Public LinePit0 As Double = 1.0         '基礎杭通り芯線長	 0.02～0.50・・・1.0(m)
        Public LinePit1 As Double = 2.0         '基礎杭β	       0.02～0.50・・・2.0(m)
        Public LinePit2 As Double = 2.0         '基礎杭β方布杭幅	 0.00～0.50・・・2.0(m)
        Public LinePit3 As Double = 2.0         '基礎杭β方布杭幅	 0.00～0.50・・・2.0(m)
        Public LinePit4 As Double = 1.0         '杭配筋外かぶり     0.02～0.28・・・1.0(m)
        Public LinePit5 As Double = 0.4         '杭鉄筋径(Dp1=D1とする)  0.02～0.28・・・0.4(m)
        Public LinePit6 As Double = 0.8         '杭鉄筋長さ     0.05～0.28・・・0.8(m)(暫定)  
        Public LinePit7 As Double = 0.4         '杭1本鉄筋径(Dp2)   0.02～0.28・・・0.4(m)
        Public LinePit8 As Double = 5.0         '杭1本鉄筋本数 0.02～0.28・・・5.0(m)
        Public LinePit9 As Double = 0.8         'フーチングかぶり外かぶり      0.02～0.28・・・0.8(m)
        Public LinePit10 As Double = 0.4        'フーチング配筋径1     0.02～0.50・・・0.4(m)
        Public LinePit11 As Double = 0.8        'フーチング配筋長さ1     0.02～0.50・・・0.8(m)
        ''' <summary>
        ''' Bar counts such as LinePit12, LinePit13 and LinePit19 are held as Double (default 5.0).
        ''' A fractional count such as 5.5 is stored unchanged, because nothing here rounds it to a
        ''' whole number.
        ''' </summary>
        Public LinePit12 As Double = 5.0        'フーチング配筋1本数      1～20・・・5.0本
        Public LinePit13 As Double = 5.0        'フーチング配筋1本数      1～20・・・5.0本
        Public LinePit14 As Double = 0.8        'フーチング配筋最外径      0.02～0.50・・・0.8(m)
        Public LinePit15 As Double = 0.4        'フーチング配筋径2     0.02～0.50・・・0.4(m)
        Public LinePit16 As Double = 0.8        'フーチング配筋長さ2     0.02～0.50・・・0.8(m)
        Public LinePit17 As Double = 0.4        'フーチング配筋径2     0.02～0.50・・・0.4(m)
        Public LinePit18 As Double = 0.8        'フーチング配筋長さ2     0.02～0.50・・・0.8(m)
        Public LinePit19 As Double = 5.0        'フーチング配筋2本数      1～20・・・5.0本
        ''' <summary>
        ''' This field shares its name and description with SunpoMaruD in EstOutJwcxStructure, but
        ''' the two are separate values. Only this one has an initializer (0.8), and nothing in this
        ''' file copies one into the other.
        ''' </summary>
        Public SunpoMaruD As Double = 0.8       '基礎フーチング丸径      0.5～3・・・0.8(m)

        ''' <summary>
        ''' Builds the layer table by putting each entry at the next index. jj is incremented before
        ''' every assignment, so the first entry lands at Layer(1) and slot 0 stays Nothing. A loop
        ''' over Layer that starts at index 0 therefore meets Nothing first.
        ''' </summary>
        Public Sub New()
            ' jj is the running position. After each increment it names the slot about to be
            ' filled, and once the last entry is placed it equals the number of entries.
            Dim jj As Integer = 0

            ' Allocates indices 0 to 300 (301 slots) as a working buffer. With the 165 entries
            ' added below, jj ends at 165, leaving room for 135 more. An entry placed past index
            ' 300 would throw IndexOutOfRangeException before the trim at the end.
            ReDim Layer(300)        '300
            '全部、最後に追加！！	

            '枠図
            jj += 1
            ' Only the running counter sets an entry's position, so inserting a line in the middle
            ' shifts the index of every later entry by one. New entries go after the last block,
            ' which keeps existing indices unchanged.
            Layer(jj) = New EstOutDraLayerxStructure("SunpoLine", "1", 0, 3)        '寸法線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("SunpoText", "1", 0, 3)        '寸法文字
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ZumenTitle", "2", 0, 3)       '図面タイトル文字
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ZumenScale", "2", 0, 3)       '図面尺度
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ListWaku", "3", 0, 3)         '枠線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ListItem", "4", 0, 3)         '項目
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ListValue", "5", 0, 3)        '値
            jj += 1
            ' Layer names are not unique across the table. "100" is also used by LtStID, "101" by
            ' LtGrID, "67" by NemakiFugo, and "82" by WallTate, LWTtID, LWTlID and LWTrID. Only
            ' ItemName, or the index, tells these entries apart.
            Layer(jj) = New EstOutDraLayerxStructure("Sute", "100", 0, 3)           '基礎図、柱主筋、柱せん断補強筋、大梁主筋、大梁腹筋、大梁あばら筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("Guri", "101", 0, 3)           '一般図
            '基礎図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoFugo", "10", 0, 3)        '基礎　部材符号
            jj += 1
            ' Outline entries such as this one, HasiLineRC, HariLineRC and WallLine use colour 3
            ' with line type 2. Most other entries use line type 3, which is also the value the
            ' parameterless layer constructor sets.
            Layer(jj) = New EstOutDraLayerxStructure("KisoLine", "11", 3, 2)        '基礎　パイル
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoRebarU", "12", 0, 3)      '基礎　上段筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoRebarD", "13", 0, 3)      '基礎　下段筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoTunagi", "14", 0, 3)      '基礎　継ぎ筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoJiku", "15", 0, 3)        '基礎　軸筋
            '杭図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KuiLine", "16", 0, 3)         '杭　外周線
            jj += 1
            ' KuiJK and KuiBT take layers "124" and "125", outside the 16–18 range of the other
            ' pile entries. LPDnJK and LPDnBT later in the table reuse these same two layer names
            ' with the same colour and line type.
            Layer(jj) = New EstOutDraLayerxStructure("KuiJK", "124", 0, 3)          '杭　外周線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KuiBT", "125", 0, 3)          '杭　外周線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KuiRebar", "17", 0, 3)        '杭　主筋(杭符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KuiHoop", "18", 0, 3)         '杭　補強筋(フープ)(杭符号、配筋表)
            '基礎梁図
            jj += 1
            ' From this block on, colour follows the member group. Foundation beams and both
            ' column groups use 1, beams and small beams use 4, braces and walls use 2, and the
            ' outline entries within each group switch to colour 3.
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiFugo", "20", 1, 3)    '基礎梁  符号
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiLine", "21", 3, 2)    '基礎梁  コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiRebar", "22", 1, 3)   '基礎梁  主筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiHoop", "23", 1, 3)    '基礎梁  補強筋(フープ)(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiSubHoop", "24", 1, 3) '基礎梁　副補強筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KisoHasiHaba", "25", 1, 3)    '基礎梁  幅筋(符号、配筋表)
            '柱梁　─　柱図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiFugo", "30", 1, 3)        '柱　符号線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiLineRC", "31", 3, 2)      '柱　コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiLineS", "32", 1, 3)       '柱　鉄骨面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiRebar", "33", 1, 3)       '柱　主筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiAxial", "34", 1, 3)       '柱　主筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiHoop", "35", 1, 3)        '柱　補強筋(フープ)(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiSubHoop", "36", 1, 3)     '柱　副補強筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiHaba", "37", 1, 3)        '柱　幅筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HasiBandS", "38", 1, 3)       '柱　帯筋(符号、配筋表)
            '柱梁　─　真壁図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaFugo", "40", 1, 3)        '真壁  柱符号線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaLineRC", "41", 3, 2)      '真壁  柱コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabeLineS", "42", 1, 3)       '真壁　柱鉄骨面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaRebar", "43", 1, 3)       '真壁  柱主筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaAxial", "44", 1, 3)       '真壁　柱主筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaHoop", "45", 1, 3)        '真壁  柱補強筋(フープ)(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaSubHoop", "46", 1, 3)     '真壁　副補強筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaHaba", "47", 1, 3)        '真壁  柱幅筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("MabaBandS", "48", 1, 3)       '真壁　柱帯筋(符号、配筋表)
            '柱梁　─　梁図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariFugo", "50", 4, 3)        '梁　符号線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariLineRC", "51", 3, 2)      '梁　コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariLineS", "52", 4, 3)       '梁　鉄骨面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariRebar", "53", 4, 3)       '梁　上端筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariStirrup", "54", 4, 3)     '梁　スタッドＰ(符号線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariSubStirrup", "55", 4, 3)  '梁　副補強筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariHara", "56", 4, 3)        '梁　腹筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariNaka", "57", 4, 3)        '梁　下端筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("HariHaba", "58", 4, 3)        '梁　幅筋(符号線)
            '柱梁　─　小梁図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaFugo", "60", 4, 3)        '梁　符号線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaLineRC", "61", 3, 2)      '梁　コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaLineS", "62", 4, 3)       '梁　鉄骨面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaRebar", "63", 4, 3)       '梁　上端筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaStirrup", "64", 4, 3)     '梁　スタッドＰ(符号線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaSubStirrup", "65", 4, 3)  '梁　副補強筋
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaHara", "66", 4, 3)        '梁　腹筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaNaka", "67", 4, 3)        '梁　下端筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KobaHaba", "68", 4, 3)        '梁　幅筋(符号線)
            'ブレース図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("BraceFugo", "70", 2, 3)       'ブレース　符号
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("BraceLine", "71", 2, 3)       'ブレース　部材
            '壁図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WallFugo", "80", 2, 3)        '壁　符号
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WallLine", "81", 3, 2)        '壁　コンクリート面
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WallTate", "82", 2, 3)        '壁　縦筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WallYoko", "83", 2, 3)        '壁　横筋(符号、配筋表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WallHaba", "84", 2, 3)        '壁　幅筋
            'スラブ図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("SlabFugo", "90", 2, 3)        '壁　符号
            jj += 1
            ' SlabLine uses colour 3 like the other outline entries but keeps line type 3, not 2.
            ' LGSlab, which shares its layer "91", repeats the same pair.
            Layer(jj) = New EstOutDraLayerxStructure("SlabLine", "91", 3, 3)        '梁　コンクリート面
            '鉄骨図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("BasePlate", "110", 3, 2)      'ベースプレート部材
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("AnkerBolt", "111", 3, 3)      'アンカーボルト部材
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("TugiteFugo", "120", 4, 3)     '柱や梁の継手符号部分
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("TugitePlate", "121", 4, 3)    'フランジやウェブなどのプレート部材
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("TugiteBolt", "123", 4, 3)     'フランジやウェブなどの継手ボルト部材
            'ネマキ図
            jj += 1
            ' NemakiFugo reuses layer "67", the name already given to KobaNaka with colour 4.
            ' NemakiLine uses "87", which LCNema repeats later with the same colour 3 and line
            ' type 2.
            Layer(jj) = New EstOutDraLayerxStructure("NemakiFugo", "67", 2, 3)      'ネマキ　符号
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("NemakiLine", "87", 3, 2)      '土間デッキ　コンクリート面
            '取合い図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ToriLine", "126", 0, 3)       '取合い線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("ToriText", "127", 0, 3)       '取合い寸法
            'スリーブ図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WOpenLine", "128", 2, 3)      'スリーブ開口図　線
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("WOpenFugo", "129", 2, 3)      'スリーブ開口図　記号．種類

            '構造補助線追加　2014.12.6
            jj += 1
            ' These entries sit after every earlier group. Together with the next block they
            ' continue layer numbering upward from "130" to "147" without reusing any earlier
            ' layer name.
            Layer(jj) = New EstOutDraLayerxStructure("KisoFs", "130", 3, 2)         '基礎伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("FhasFs", "131", 3, 2)         '基礎梁伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("NemaFs", "132", 3, 2)         '土間コン伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("RhasFs", "133", 3, 2)         '梁間デッキ伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("RharFs", "134", 3, 2)         '流し筋筋伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("RkobFs", "135", 3, 2)         '梁開口伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("RkabFs", "136", 3, 2)         '小梁伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("SlabFs", "137", 3, 3)         'スラブ梁伏線追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("SiguFg", "138", 4, 3)         '基礎柱鉄筋(上階)符号(数量表)追加 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("SiguID", "139", 4, 3)         '基礎梁鉄筋(下階)符号(数量表)追加 2016/06/09

            '構造梁伏図追加 2016/06/09
            jj += 1
            ' All eight KFgo entries use colour 0 with line type 3, the same pair as the frame and
            ' list entries at the start of the table.
            Layer(jj) = New EstOutDraLayerxStructure("KFgoFF", "140", 0, 3)         '符号(数量表) 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoGG", "141", 0, 3)         'スラブ　線 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoSG", "142", 0, 3)         '鉄骨梁 部材線 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoSS", "143", 0, 3)         '鉄骨梁 部材中心線 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoFS", "144", 0, 3)         '符号 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoOP", "145", 0, 3)         '開口線 2016/06/09
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoWW", "146", 0, 3)         'LGTWaID 2016/06/14
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("KFgoVV", "147", 0, 3)         'LGTWbID 2016/06/14

            '構造一般図　2017.4.3
            jj += 1
            ' This block reuses layer names already given to earlier entries, with the same colour
            ' and line type as those entries. For example, LFDnID matches KisoLine on "11" (3, 2),
            ' and LCDnID matches HasiLineRC on "31" (3, 2). Each item here therefore carries the
            ' same layer setting as its counterpart above.
            Layer(jj) = New EstOutDraLayerxStructure("LtStID", "100", 0, 3)     '説明図（スタンドＰ)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LtGrID", "101", 0, 3)     '説明図(グリッドＰ)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFDnID", "11", 3, 2)      '基礎伏図（外形線Ｐ）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFTek1", "12", 0, 3)      '基礎伏図（杭　テクスト）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFTek2", "13", 0, 3)      '基礎伏図（梁　テクスト)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFTek3", "14", 0, 3)      '基礎伏図(フーチング　テクスト）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFPile", "16", 0, 3)      '基礎伏図（杭Ｐ)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LFJiku", "15", 0, 3)      '基礎伏図（軸）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCDnID", "31", 3, 2)      '柱伏図 (外形線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTkID", "33", 1, 3)      '柱伏図(テクスト(記号ＰT))
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCSkID", "34", 1, 3)      '柱伏図（記号)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTek1", "35", 1, 3)      '柱伏図（テク数量表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTek2", "36", 1, 3)      '柱伏図(テク高さ表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTek3", "37", 1, 3)      '柱伏図（テク母材表)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCSDan", "32", 1, 3)      '柱断面図
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCSBan", "38", 1, 3)      '柱断面図(図寸法）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCBpID", "110", 3, 2)     '柱脚図 (BPボルト)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCBpBt", "111", 3, 3)     '柱脚図(Pテクスト）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCNema", "87", 3, 2)      '土間コン　コンクリート面（PL線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGDnID", "51", 3, 2)      '梁伏図(　外形線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTkID", "53", 4, 3)      '梁伏図(FL高表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTek1", "54", 4, 3)      '梁伏図(テクスト数量表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTek2", "55", 4, 3)      '梁伏図(テクスト高さ表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTek3", "56", 4, 3)      '梁伏図(テクスト母材表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTek4", "57", 4, 3)      '梁伏図(テクスト角部材表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTek5", "58", 4, 3)      '梁伏図(テクスト基準表）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGSDan", "52", 4, 3)      '梁伏図"２/A,2/B,2/Cの切断図"
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGSlab", "91", 3, 3)      'スラブ伏図(スラブ)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LWDnID", "81", 3, 2)      '壁伏図(外形線ＰL,全体Ｐ
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LWTtID", "82", 2, 3)      '壁伏図(テクスト　上)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LWTyID", "83", 2, 3)      '壁伏図(テクスト　中)
            jj += 1
            ' LWTtID, LWTlID and LWTrID all point at layer "82" with the same colour and line
            ' type. Only their item names and positions differ, while LWTyID alone goes to "83".
            Layer(jj) = New EstOutDraLayerxStructure("LWTlID", "82", 2, 3)      '壁伏図(テクスト　左)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LWTrID", "82", 2, 3)      '壁伏図(テクスト　右)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LPDnID", "16", 0, 3)      '杭伏図(外形線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LPDnJK", "124", 0, 3)     '杭伏図(継ぎ外周線)継ぎ杭
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LPDnBT", "125", 0, 3)     '杭伏図（下部外周線）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LPTkID", "17", 0, 3)      '杭伏図（テクスト主筋）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LPT1ID", "18", 0, 3)      '杭伏図(テクスト配筋）
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LBDnID", "71", 2, 3)      'ブレース伏図(２線)
            jj += 1
            ' LCTDnID and LCTDhID share layer "32" with colour 1. The column section entries that
            ' follow, and the beam section entries from LGTFaID on, use layers "121" and "123"
            ' with colour 4 in the identical sequence 121, 121, 123, 123, 121, 121, 123, 123, 121,
            ' 123, 123.
            Layer(jj) = New EstOutDraLayerxStructure("LCTDnID", "32", 1, 3)    '柱断面図．外形線(２線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTDhID", "32", 1, 3)    '柱断面図．寸法記号線(１線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTFaID", "121", 4, 3)    '柱断面図．フランジ上部板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTFbID", "121", 4, 3)    '柱断面図．フランジ上部巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTFcID", "123", 4, 3)    '柱断面図．フランジ下部板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTFdID", "123", 4, 3)    '柱断面図．フランジ下部巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTFeID", "121", 4, 3)    '柱断面図．ウェブ板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWaID", "121", 4, 3)    '柱断面図．ウェブ巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWbID", "123", 4, 3)    '柱断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWcID", "123", 4, 3)    '柱断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWdID", "121", 4, 3)    '柱断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWeID", "123", 4, 3)    '柱断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LCTWfID", "123", 4, 3)    '柱断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTDnID", "52", 4, 3)     '梁断面図．外形線(２線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTDhID", "52", 4, 3)     '梁断面図．寸法記号線(１線)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTFaID", "121", 4, 3)    '梁断面図．フランジ上部板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTFbID", "121", 4, 3)    '梁断面図．フランジ上部巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTFcID", "123", 4, 3)    '梁断面図．フランジ下部板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTFdID", "123", 4, 3)    '梁断面図．フランジ下部巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTFeID", "121", 4, 3)    '梁断面図．ウェブ板厚記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWaID", "121", 4, 3)    '梁断面図．ウェブ巾記号(文字)
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWbID", "123", 4, 3)    '梁断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWcID", "123", 4, 3)    '梁断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWdID", "121", 4, 3)    '梁断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWeID", "123", 4, 3)    '梁断面図．
            jj += 1
            Layer(jj) = New EstOutDraLayerxStructure("LGTWfID", "123", 4, 3)    '梁断面図．
            ' Trims the buffer to indices 0 through jj and keeps the filled entries. Here that is
            ' 0 to 165, so Layer.Length becomes 166. Because slot 0 is unused, UBound(Layer)
            ' equals the entry count.
            ReDim Preserve Layer(jj)
        End Sub

        ''' <summary>
        ''' ディープコピー
        ''' </summary>
        Public Function Clone() As EstOutDraxStructure

            ' Serializes the whole object graph reachable from Me, including the Layer array and
            ' every entry in it, then reads it back into new objects. The stream exists only for
            ' this call, and Using disposes it even though Return sits inside the block.
            Using st As New System.IO.MemoryStream()
                Dim sf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim cl As EstOutDraxStructure

                ' BinaryFormatter throws SerializationException if any type in the graph is not
                ' marked serializable. A field added later with such a type makes Clone fail at
                ' this line.
                sf.Serialize(st, Me)

                ' After Serialize the position sits at the end of the written data. Without
                ' rewinding, Deserialize would find nothing to read.
                st.Position = 0

                ' Deserialize returns Object. DirectCast succeeds because the object read back has
                ' the runtime type of Me, which is this class or one derived from it.
                cl = DirectCast(sf.Deserialize(st), EstOutDraxStructure)

                Return cl
            End Using
        End Function
    End Class

    ''' <summary>
    ''' レイヤー設定クラス
    ''' </summary>
    <Serializable()> _
    Public Class EstOutDraLayerxStructure
        Public ItemName As String       'アイテム名
        ''' <summary>
        ''' Layer names in the table are digit strings such as "124", but they are stored as text,
        ''' and nothing in this class parses or checks them.
        ''' </summary>
        Public LayerName As String      'レイヤー名
        ''' <summary>
        ''' Colour numbers in the table run from 0 to 4, and line type numbers are 2 or 3. Neither
        ''' field is range-checked here, so any Integer is accepted.
        ''' </summary>
        Public ColorNo As Integer       '色番号
        Public LineNo As Integer        'ラインタイプ No

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
            ' Leaves empty strings rather than Nothing, so string operations on a default entry do
            ' not meet a null reference. Line type 3 matches the value most table entries pass.
            ItemName = ""
            LayerName = ""
            ColorNo = 0
            LineNo = 3
        End Sub
        ''' <summary>
        ''' Stores the four arguments as given, with no validation. The drawing table passes item
        ''' name, layer name, colour and line type in this order.
        ''' </summary>
        Public Sub New(ByVal Item As String, ByVal Layer As String, ByVal ColNo As Integer, ByVal LineStyle As Integer)
            ItemName = Item
            LayerName = Layer
            ColorNo = ColNo
            LineNo = LineStyle
        End Sub

        ''' <summary>
        ''' ディープコピー
        ''' </summary>
        Public Function Clone() As EstOutDraLayerxStructure
            ' Uses the same serialize-and-read-back copy as the drawing settings. This class
            ' carries the serializable attribute and holds only strings and integers, so the copy
            ' gets its own instance with the same four values.
            Using st As New System.IO.MemoryStream()
                Dim sf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim cl As EstOutDraLayerxStructure

                sf.Serialize(st, Me)

                st.Position = 0

                cl = DirectCast(sf.Deserialize(st), EstOutDraLayerxStructure)

                Return cl
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 構造部材リスト出力構造体
    ''' </summary>
    <Serializable()> _
    Public Class EstOutJwcCtrlxStructure
        ''' <summary>
        ''' TableId and TableName identify one output table. TableVersion is 0 after construction
        ''' unless the second constructor receives a version.
        ''' </summary>
        Public TableId As Integer           'テーブルID
        Public TableName As String          'テーブル名
        ''' <summary>
        ''' The use flag is a String, not a Boolean, and the parameterless constructor sets it to an
        ''' empty string rather than Nothing.
        ''' </summary>
        Public UseFlag As String            '使用有無
        Public TableVersion As Integer      '出力版 2009/08/31
        ''' <summary>
        ''' Both constructors create a new EstOutJwcxStructure here, so a freshly built instance
        ''' never holds Nothing in OutputJwc. Because the field is public, Nothing can still be
        ''' assigned to it later.
        ''' </summary>
        Public OutputJwc As EstOutJwcxStructure

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
            TableId = 0
            TableName = ""
            UseFlag = ""
            TableVersion = 0
            OutputJwc = New EstOutJwcxStructure
        End Sub
        ''' <summary>
        ''' TblVer is Optional with default 0. A call with three arguments gets the same version as
        ''' the parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String, Optional ByVal TblVer As Integer = 0)
            TableId = no
            TableName = TblName
            UseFlag = use
            TableVersion = TblVer
            OutputJwc = New EstOutJwcxStructure
        End Sub

        ''' <summary>
        ''' ディープコピー
        ''' </summary>
        Public Function Clone() As EstOutJwcCtrlxStructure
            ' The deep copy also goes through OutputJwc, so the clone gets its own
            ' EstOutJwcxStructure and its own Layer array. If any element type in that array
            ' cannot be serialized, this method throws SerializationException.
            Using st As New System.IO.MemoryStream()
                Dim sf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim cl As EstOutJwcCtrlxStructure

                sf.Serialize(st, Me)

                st.Position = 0

                cl = DirectCast(sf.Deserialize(st), EstOutJwcCtrlxStructure)

                Return cl
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 構造部材リストアウトプット設定データ構造体
    ''' </summary>
    <Serializable()> _
    Partial Public Class EstOutJwcxStructure

        ''' <summary>
        ''' These fields have no initializers, so they start at 0 and Layer starts at Nothing until
        ''' code assigns them. PARAM1 holds its mode flag as a Double, not a Boolean.
        ''' </summary>
        Public PARAM1 As Double                     'モード有無

        Public PARAM2 As Double                     '補正値（UP側）
        Public PARAM3 As Double                     '補正値（DOWN側）

        Public PARAM4 As Integer                    '出力モード
        Public PARAM5 As Integer                    '対象項目有無
        Public PARAM6 As Integer                    '外観表示寸法補正

        ''' <summary>
        ''' Without an initializer this field starts at 0.0. The 0.8 default applies only to the
        ''' same-named field in EstOutDraxStructure.
        ''' </summary>
        Public SunpoMaruD As Double                 '基礎フーチング丸径      0.5～3・・・0.8(m)

        ''' <summary>
        ''' The elements here are EstOutJwcLayerxStructure, a different type from the
        ''' EstOutDraLayerxStructure entries in the drawing settings. The array stays Nothing until
        ''' something assigns it, and cloning the enclosing control object copies it along with the
        ''' other fields.
        ''' </summary>
        Public Layer() As EstOutJwcLayerxStructure  'レイヤー設定      config.ini

    End Class
#End Region

End Class
End Namespace
