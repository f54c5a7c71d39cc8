Namespace GarroLor
Public Module CadOutputLayer

    ''' <summary>
    ''' Maps a layer ID to its internal layer name. Names are not unique keys: 3001/2301, 3701/2801,
    ''' 3101/2401 and 3201/2501 each share one name. An ID added here also needs a case in
    ''' GetCadoutLayerID and GetCadoutLayerItemText. Without them the reverse lookup gives 0 and the
    ''' label is empty.
    ''' </summary>
    Public Function GetCadoutLayerItemName(LineID As Integer) As String
        ' The empty string is the result for an ID with no case.
        Dim Rtn As String = ""

        Select LineID
            '配置図
            Case 1004 : Rtn = "SunpoLine"             '寸法線
            Case 1005 : Rtn = "SunpoText"             '寸法値
            Case 1301 : Rtn = "ZumenTitle"            '図面タイトル
            Case 1302 : Rtn = "ZumenScale"            '図面縮尺
            '仕様書
            Case 1401 : Rtn = "ListWaku"             'リスト枠線
            Case 1402 : Rtn = "ListItem"              'リスト項目名
            Case 1403 : Rtn = "ListValue"             'リスト内容

            '基礎伏図
            Case 901 : Rtn = "Sute"
            Case 951 : Rtn = "Guri"

            Case 2001 : Rtn = "KisoFugo"
            Case 2002 : Rtn = "KisoLine"
            Case 2011 : Rtn = "KisoRebarU"
            Case 2012 : Rtn = "KisoRebarD"
            Case 2013 : Rtn = "KisoTunagi"

            '基礎杭
            Case 2052 : Rtn = "KuiLine"
            Case 2055 : Rtn = "KuiJK"           '杭径:一般部
            Case 2056 : Rtn = "KuiBT"           '杭径:拡底部
            Case 2061 : Rtn = "KuiRebar"
            Case 2062 : Rtn = "KuiHoop"

            '基礎梁
            Case 2101 : Rtn = "KisoHasiFugo"
            Case 2102 : Rtn = "KisoHasiLine"
            Case 2110 : Rtn = "KisoHasiRebar"
            Case 2111 : Rtn = "KisoHasiHoop"
            Case 2112 : Rtn = "KisoHasiSubHoop"
            Case 2113 : Rtn = "KisoHasiHaba"

            '日影梁 / 梁
            Case 2301 : Rtn = "HasiFugo"
            Case 2302 : Rtn = "HasiLineRC"
            Case 3002 : Rtn = "HasiLineS"
            Case 2310 : Rtn = "HasiRebar"
            Case 2311 : Rtn = "HasiAxial"          '芯鉄筋
            Case 2312 : Rtn = "HasiHoop"
            Case 2313 : Rtn = "HasiSubHoop"
            Case 2314 : Rtn = "HasiHaba"
            Case 3006 : Rtn = "HasiBandS"      'バンドプレート

            '桁
            Case 2801 : Rtn = "MabaFugo"
            Case 2802 : Rtn = "MabaLineRC"
            ' GetCadoutLayerID matches this exact spelling "MabeLineS". The two strings must
            ' change together or 3702 stops round-tripping.
            Case 3702 : Rtn = "MabeLineS"
            Case 2810 : Rtn = "MabaRebar"
            Case 2811 : Rtn = "MabaAxial"          '芯鉄筋
            Case 2812 : Rtn = "MabaHoop"
            Case 2813 : Rtn = "MabaSubHoop"
            Case 2814 : Rtn = "MabaHaba"
            Case 3706 : Rtn = "MabaBandS"      'バンドプレート

            '大梁
            Case 2401 : Rtn = "HariFugo"
            Case 2402 : Rtn = "HariLineRC"
            Case 3102 : Rtn = "HariLineS"
            Case 2410 : Rtn = "HariRebar"
            Case 2411 : Rtn = "HariStirrup"
            Case 2412 : Rtn = "HariSubStirrup"
            Case 2413 : Rtn = "HariHara"
            Case 2414 : Rtn = "HariNaka"
            Case 2415 : Rtn = "HariHaba"

            '小梁
            Case 2501 : Rtn = "KobaFugo"
            Case 2502 : Rtn = "KobaLineRC"
            Case 3202 : Rtn = "KobaLineS"
            Case 2510 : Rtn = "KobaRebar"
            Case 2511 : Rtn = "KobaStirrup"
            Case 2512 : Rtn = "KobaSubStirrup"
            Case 2513 : Rtn = "KobaHara"
            Case 2514 : Rtn = "KobaNaka"
            Case 2515 : Rtn = "KobaHaba"


            Case 3301 : Rtn = "BraceFugo"
            Case 3302 : Rtn = "BraceLine"

            '壁
            Case 2601 : Rtn = "WallFugo"
            Case 2602 : Rtn = "WallLine"
            Case 2610 : Rtn = "WallTate"          '縦筋
            Case 2611 : Rtn = "WallYoko"          '横筋
            Case 2612 : Rtn = "WallHaba"          '巾止筋

            '開口
            Case 2701 : Rtn = "SlabFugo"    '符号
            Case 2702 : Rtn = "SlabLine"    '躯体線

            '基礎柱
            Case 3401 : Rtn = "BasePlate"   'プレート
            Case 3403 : Rtn = "AnkerBolt"   'アンカーボルト

            Case 3510 : Rtn = "TugiteFugo"
            Case 3501 : Rtn = "TugitePlate"
            Case 3551 : Rtn = "TugiteBolt"

            'スラブ
            Case 2201 : Rtn = "NemakiFugo"
            '根巻
            Case 2202 : Rtn = "NemakiLine"

            'S梁
            Case 3001 : Rtn = "HasiFugo"
            'S桁
            Case 3701 : Rtn = "MabaFugo"
            'S大梁
            Case 3101 : Rtn = "HariFugo"
            'S小梁
            Case 3201 : Rtn = "KobaFugo"

            '通芯線
            Case 1001 : Rtn = If(DevelopmentFlag.FuseJikuDrawing, "ToriLine", "KisoJiku")        '通り軸線

            '通芯名
            Case 1002 : Rtn = "ToriText"        '通り軸名

            '躯体線
            Case 2652 : Rtn = "WOpenLine"       '開口線
            Case 2651 : Rtn = "WOpenFugo"       '開口符号


            'Add 20120904 <--
            Case 2005 : Rtn = "KisoFs" '基礎梁のフカシ部の躯体線
            Case 2105 : Rtn = "FhasFs" '基礎梁のフカシ部の躯体線

            Case 2205 : Rtn = "NemaFs" '耐圧スラブのフカシ部の躯体線
            Case 2305 : Rtn = "RhasFs" '日影梁のフカシ部の躯体線
            Case 2405 : Rtn = "RharFs" '大梁のフカシ部の躯体線
            Case 2505 : Rtn = "RkobFs" '小梁のフカシ部の躯体線
            Case 2605 : Rtn = "RkabFs" '壁のフカシ部の躯体線
            Case 2705 : Rtn = "SlabFs" '開口のフカシ部の躯体線
            Case 3601 : Rtn = "SiguID" 'プレートの躯体線
            Case 3603 : Rtn = "SiguFg" 'プレート符号

            '配置図記号
            Case 5001 : Rtn = "KFgoFF" '基礎
            Case 5002 : Rtn = "KFgoGG" 'RC梁
            Case 5003 : Rtn = "KFgoSG" 'S梁
            Case 5004 : Rtn = "KFgoSS" 'スラブ
            Case 5005 : Rtn = "KFgoFS" '底盤
            Case 5006 : Rtn = "KFgoOP" '開口
            Case 5007 : Rtn = "KFgoWW" '壁
            Case 5008 : Rtn = "KFgoVV" '柱
            '軸組図
            Case 6107 : Rtn = "LtStID" '捨てコン線
            Case 6108 : Rtn = "LtGrID" '割りグリ線

            Case 6201 : Rtn = "LFDnID" '躯体線   Ｆ     : 基礎
            Case 6202 : Rtn = "LFTek1" '主筋１    Ｆ基礎  : はかま筋
            Case 6203 : Rtn = "LFTek2" '主筋２   Ｆ基礎  : ベース筋
            Case 6204 : Rtn = "LFTek3" '主筋３   Ｆ基礎  : つなぎ筋
            Case 6205 : Rtn = "LFPile" 'メクラ杭 Ｆ基礎  : 杭
            Case 6206 : Rtn = "LFJiku" '軸線     Ｆ基礎

            Case 6301 : Rtn = "LCDnID" '躯体線      Ｃ  : 柱
            Case 6302 : Rtn = "LCTkID" '躯体主筋    C柱: 主鉄筋
            Case 6310 : Rtn = "LCSkID" '躯体芯筋    C柱: 芯鉄筋
            Case 6303 : Rtn = "LCTek1" '躯体帯筋１  Ｃ柱: 帯筋
            Case 6304 : Rtn = "LCTek2" '躯体帯筋２  Ｃ柱: 副帯筋
            Case 6311 : Rtn = "LCTek3" '躯体帯筋３  Ｃ柱: 幅止筋
            Case 6305 : Rtn = "LCSDan" '躯体Ｓ柱    Ｃ柱: Ｓ柱躯体線
            Case 6306 : Rtn = "LCSBan" 'Ｓ柱バンドＣ柱: Ｓ柱バンドプレート
            Case 6307 : Rtn = "LCBpID" 'リストＣ柱: BPL
            Case 6308 : Rtn = "LCBpBt" 'リストＣ柱: BPLボルト線
            Case 6309 : Rtn = "LCNema" '根巻躯体線　Ｃ柱: 根巻躯体線
            Case 6401 : Rtn = "LGDnID" '躯体線   Ｇ    : 梁
            Case 6402 : Rtn = "LGTkID" '躯体主筋   Ｇ梁: 主鉄筋
            Case 6403 : Rtn = "LGTek1" '躯体帯筋１ Ｇ梁: 肋筋
            Case 6404 : Rtn = "LGTek2" '躯体帯筋２ Ｇ梁: 副肋筋
            Case 6405 : Rtn = "LGTek3" '躯体帯筋３ Ｇ梁: 腹筋
            Case 6406 : Rtn = "LGTek4" '躯体帯筋４ Ｇ梁: 受け筋
            Case 6407 : Rtn = "LGTek5" '躯体帯筋５ Ｇ梁: 幅止筋
            Case 6408 : Rtn = "LGSDan" '躯体Ｓ梁   Ｇ梁: Ｓ梁躯体線
            Case 6409 : Rtn = "LGSlab" 'スラブＳＳ Ｇ梁: スラブ躯体線
            Case 6501 : Rtn = "LWDnID" '躯体線    Ｗ   : 壁
            Case 6502 : Rtn = "LWTyID" '躯体横筋  Ｗ壁: 横筋
            Case 6503 : Rtn = "LWTtID" '躯体縦筋  Ｗ壁: 縦筋
            Case 6504 : Rtn = "LWTlID" '躯体縦筋L Ｗ壁: 縦筋左側
            Case 6505 : Rtn = "LWTrID" '躯体縦筋R Ｗ壁: 縦筋右側
            Case 6601 : Rtn = "LPDnID" '躯体線  Ｐ    : 杭
            Case 6604 : Rtn = "LPDnJK" '杭径：一般部
            Case 6605 : Rtn = "LPDnBT" '杭径：拡底部
            Case 6602 : Rtn = "LPTkID" '躯体主筋Ｐ杭: 主筋
            Case 6603 : Rtn = "LPT1ID" '躯体帯筋Ｐ杭: 帯筋
            Case 6701 : Rtn = "LBDnID" '躯体線 底盤
            Case 6801 : Rtn = "LCTDnID" '柱躯体線
            Case 6813 : Rtn = "LCTDhID" '柱躯体隠線
            Case 6802 : Rtn = "LCTFaID" '継手プレート
            Case 6803 : Rtn = "LCTFbID" 'フランジ継手内添板
            Case 6804 : Rtn = "LCTFcID" '継手ボルト
            Case 6805 : Rtn = "LCTFdID" 'フランジ継手ボルト穴
            Case 6806 : Rtn = "LCTFeID" 'フランジ継手ウェブ添板

            Case 6807 : Rtn = "LCTWaID" 'ウェブ継手添板
            Case 6808 : Rtn = "LCTWbID" 'ウェブ継手ボルト
            Case 6809 : Rtn = "LCTWcID" 'ウェブ継手ボルト穴
            Case 6810 : Rtn = "LCTWdID" 'ウェブ継手フランジ添板
            Case 6811 : Rtn = "LCTWeID" 'ウェブ継手フランジボルト
            Case 6812 : Rtn = "LCTWfID" 'ウェブ継手フランジボルト穴
            Case 6851 : Rtn = "LGTDnID" '梁躯体線
            Case 6863 : Rtn = "LGTDhID" '梁躯体隠線
            Case 6852 : Rtn = "LGTFaID" '継手プレート
            Case 6853 : Rtn = "LGTFbID" 'フランジ継手内添板
            Case 6854 : Rtn = "LGTFcID" '継手ボルト
            Case 6855 : Rtn = "LGTFdID" 'フランジ継手ボルト穴
            Case 6856 : Rtn = "LGTFeID" 'フランジ継手ウェブ添板


            Case 6857 : Rtn = "LGTWaID" 'ウェブ継手添板
            Case 6858 : Rtn = "LGTWbID" 'ウェブ継手ボルト
            Case 6859 : Rtn = "LGTWcID" 'ウェブ継手ボルト穴
            Case 6860 : Rtn = "LGTWdID" 'ウェブ継手フランジ添板
            Case 6861 : Rtn = "LGTWeID" 'ウェブ継手フランジボルト
            Case 6862 : Rtn = "LGTWfID" 'ウェブ継手フランジボルト穴


            ' An unknown ID returns the empty string. When SourceFlag is set, Stop breaks into the
            ' debugger first.
            Case Else
                If SourceFlag Then Stop
        End Select

        Return Rtn
    End Function

    ''' <summary>
    ''' Reverse of GetCadoutLayerItemName, with a single case per name. Names shared by two IDs
    ''' always resolve to the RC ID: "HasiFugo" gives 2301, never 3001. Likewise "MabaFugo" gives
    ''' 2801 (not 3701), "HariFugo" 2401 (not 3101) and "KobaFugo" 2501 (not 3201). So an ID to name
    ''' to ID round trip does not return those S IDs.
    ''' </summary>
    Public Function GetCadoutLayerID(ItemName As String) As Integer
        ' 0 is the not-found result. No name maps to 0, so it cannot be confused with a real layer
        ' ID.
        Dim Rtn As Integer = 0

        Select Case ItemName
            Case "SunpoLine" : Rtn = 1004         '寸法線
            Case "SunpoText" : Rtn = 1005         '寸法値
            Case "ZumenTitle" : Rtn = 1301        '図面タイトル
            Case "ZumenScale" : Rtn = 1302        '図面縮尺
            '仕様書
            Case "ListWaku" : Rtn = 1401         'リスト枠線
            Case "ListItem" : Rtn = 1402          'リスト項目名
            Case "ListValue" : Rtn = 1403         'リスト内容


            '基礎伏図
            Case "Sute" : Rtn = 901
            Case "Guri" : Rtn = 951

            Case "KisoFugo" : Rtn = 2001
            Case "KisoLine" : Rtn = 2002
            Case "KisoRebarU" : Rtn = 2011
            Case "KisoRebarD" : Rtn = 2012
            Case "KisoTunagi" : Rtn = 2013

            '基礎杭
            Case "KuiLine" : Rtn = 2052
            Case "KuiJK" : Rtn = 2055           '杭径:一般部
            Case "KuiBT" : Rtn = 2056           '杭径:拡底部
            Case "KuiRebar" : Rtn = 2061
            Case "KuiHoop" : Rtn = 2062

            '基礎梁
            Case "KisoHasiFugo" : Rtn = 2101
            Case "KisoHasiLine" : Rtn = 2102
            Case "KisoHasiRebar" : Rtn = 2110
            Case "KisoHasiHoop" : Rtn = 2111
            Case "KisoHasiSubHoop" : Rtn = 2112
            Case "KisoHasiHaba" : Rtn = 2113

            '日影梁 / 梁
            Case "HasiFugo" : Rtn = 2301
            Case "HasiLineRC" : Rtn = 2302
            Case "HasiLineS" : Rtn = 3002
            Case "HasiRebar" : Rtn = 2310
            Case "HasiAxial" : Rtn = 2311          '芯鉄筋
            Case "HasiHoop" : Rtn = 2312
            Case "HasiSubHoop" : Rtn = 2313
            Case "HasiHaba" : Rtn = 2314
            Case "HasiBandS" : Rtn = 3006      'バンドプレート

            '桁
            Case "MabaFugo" : Rtn = 2801
            Case "MabaLineRC" : Rtn = 2802
            Case "MabeLineS" : Rtn = 3702
            Case "MabaRebar" : Rtn = 2810
            Case "MabaAxial" : Rtn = 2811            '芯鉄筋
            Case "MabaHoop" : Rtn = 2812
            Case "MabaSubHoop" : Rtn = 2813
            Case "MabaHaba" : Rtn = 2814
            Case "MabaBandS" : Rtn = 3706        'バンドプレート

            '大梁
            Case "HariFugo" : Rtn = 2401
            Case "HariLineRC" : Rtn = 2402
            Case "HariLineS" : Rtn = 3102
            Case "HariRebar" : Rtn = 2410
            Case "HariStirrup" : Rtn = 2411
            Case "HariSubStirrup" : Rtn = 2412
            Case "HariHara" : Rtn = 2413
            Case "HariNaka" : Rtn = 2414
            Case "HariHaba" : Rtn = 2415

            '小梁
            Case "KobaFugo" : Rtn = 2501
            Case "KobaLineRC" : Rtn = 2502
            Case "KobaLineS" : Rtn = 3202
            Case "KobaRebar" : Rtn = 2510
            Case "KobaStirrup" : Rtn = 2511
            Case "KobaSubStirrup" : Rtn = 2512
            Case "KobaHara" : Rtn = 2513
            Case "KobaNaka" : Rtn = 2514
            Case "KobaHaba" : Rtn = 2515


            Case "BraceFugo" : Rtn = 3301
            Case "BraceLine" : Rtn = 3302

            '壁
            Case "WallFugo" : Rtn = 2601
            Case "WallLine" : Rtn = 2602
            Case "WallTate" : Rtn = 2610          '縦筋
            Case "WallYoko" : Rtn = 2611          '横筋
            Case "WallHaba" : Rtn = 2612          '巾止筋

            '開口
            Case "SlabFugo" : Rtn = 2701    '符号
            Case "SlabLine" : Rtn = 2702    '躯体線

            '基礎柱
            Case "BasePlate" : Rtn = 3401   'プレート
            Case "AnkerBolt" : Rtn = 3403   'アンカーボルト

            Case "TugiteFugo" : Rtn = 3510
            Case "TugitePlate" : Rtn = 3501
            Case "TugiteBolt" : Rtn = 3551

            'スラブ
            Case "NemakiFugo" : Rtn = 2201
            '根巻
            Case "NemakiLine" : Rtn = 2202

            '通り心線
            Case "ToriLine" : Rtn = 1001        '通り軸線
            ' Both axis names map back to 1001. The round trip therefore holds whichever name
            ' DevelopmentFlag.FuseJikuDrawing selected in GetCadoutLayerItemName.
            Case "KisoJiku" : Rtn = 1001        '通り軸線

            '通り心名
            Case "ToriText" : Rtn = 1002        '通り軸名

            '躯体線
            Case "WOpenLine" : Rtn = 2652       '開口線
            Case "WOpenFugo" : Rtn = 2651       '開口符号


            'Add 20120904 <--
            Case "KisoFs" : Rtn = 2005      '基礎梁のフカシ部の躯体線
            Case "FhasFs" : Rtn = 2105      '基礎梁のフカシ部の躯体線

            Case "NemaFs" : Rtn = 2205      '耐圧スラブのフカシ部の躯体線
            Case "RhasFs" : Rtn = 2305      '日影梁のフカシ部の躯体線
            Case "RharFs" : Rtn = 2405      '大梁のフカシ部の躯体線
            Case "RkobFs" : Rtn = 2505      '小梁のフカシ部の躯体線
            Case "RkabFs" : Rtn = 2605      '壁のフカシ部の躯体線
            Case "SlabFs" : Rtn = 2705      '開口のフカシ部の躯体線
            Case "SiguID" : Rtn = 3601      'プレートの躯体線
            Case "SiguFg" : Rtn = 3603      'プレート符号

            '配置図記号
            Case "KFgoFF" : Rtn = 5001      '基礎
            Case "KFgoGG" : Rtn = 5002      'RC梁
            Case "KFgoSG" : Rtn = 5003      'S梁
            Case "KFgoSS" : Rtn = 5004      'スラブ
            Case "KFgoFS" : Rtn = 5005      '底盤
            Case "KFgoOP" : Rtn = 5006      '開口
            Case "KFgoWW" : Rtn = 5007      '壁
            Case "KFgoVV" : Rtn = 5008      '柱
            '軸組図
            Case "LtStID" : Rtn = 6107          '捨てコン線
            Case "LtGrID" : Rtn = 6108          '割りグリ線

            Case "LFDnID" : Rtn = 6201          '躯体線   Ｆ     : 基礎
            Case "LFTek1" : Rtn = 6202          '主筋１    Ｆ基礎  : はかま筋
            Case "LFTek2" : Rtn = 6203          '主筋２   Ｆ基礎  : ベース筋
            Case "LFTek3" : Rtn = 6204          '主筋３   Ｆ基礎  : つなぎ筋
            Case "LFPile" : Rtn = 6205          'メクラ杭 Ｆ基礎  : 杭
            Case "LFJiku" : Rtn = 6206          '軸線     Ｆ基礎

            Case "LCDnID" : Rtn = 6301          '躯体線      Ｃ  : 柱
            Case "LCTkID" : Rtn = 6302          '躯体主筋    C柱: 主鉄筋
            Case "LCSkID" : Rtn = 6310          '躯体芯筋    C柱: 芯鉄筋
            Case "LCTek1" : Rtn = 6303          '躯体帯筋１  Ｃ柱: 帯筋
            Case "LCTek2" : Rtn = 6304          '躯体帯筋２  Ｃ柱: 副帯筋
            Case "LCTek3" : Rtn = 6311          '躯体帯筋３  Ｃ柱: 幅止筋
            Case "LCSDan" : Rtn = 6305          '躯体Ｓ柱    Ｃ柱: Ｓ柱躯体線
            Case "LCSBan" : Rtn = 6306          'Ｓ柱バンドＣ柱: Ｓ柱バンドプレート
            Case "LCBpID" : Rtn = 6307          'リストＣ柱: BPL
            Case "LCBpBt" : Rtn = 6308          'リストＣ柱: BPLボルト線
            Case "LCNema" : Rtn = 6309          '根巻躯体線　Ｃ柱: 根巻躯体線
            Case "LGDnID" : Rtn = 6401          '躯体線   Ｇ    : 梁
            Case "LGTkID" : Rtn = 6402          '躯体主筋   Ｇ梁: 主鉄筋
            Case "LGTek1" : Rtn = 6403          '躯体帯筋１ Ｇ梁: 肋筋
            Case "LGTek2" : Rtn = 6404          '躯体帯筋２ Ｇ梁: 副肋筋
            Case "LGTek3" : Rtn = 6405          '躯体帯筋３ Ｇ梁: 腹筋
            Case "LGTek4" : Rtn = 6406          '躯体帯筋４ Ｇ梁: 受け筋
            Case "LGTek5" : Rtn = 6407          '躯体帯筋５ Ｇ梁: 幅止筋
            Case "LGSDan" : Rtn = 6408          '躯体Ｓ梁   Ｇ梁: Ｓ梁躯体線
            Case "LGSlab" : Rtn = 6409          'スラブＳＳ Ｇ梁: スラブ躯体線
            Case "LWDnID" : Rtn = 6501          '躯体線    Ｗ   : 壁
            Case "LWTyID" : Rtn = 6502          '躯体横筋  Ｗ壁: 横筋
            Case "LWTtID" : Rtn = 6503          '躯体縦筋  Ｗ壁: 縦筋
            Case "LWTlID" : Rtn = 6504          '躯体縦筋L Ｗ壁: 縦筋左側
            Case "LWTrID" : Rtn = 6505          '躯体縦筋R Ｗ壁: 縦筋右側
            Case "LPDnID" : Rtn = 6601          '躯体線  Ｐ    : 杭
            Case "LPDnJK" : Rtn = 6604          '杭径：一般部
            Case "LPDnBT" : Rtn = 6605          '杭径：拡底部
            Case "LPTkID" : Rtn = 6602          '躯体主筋Ｐ杭: 主筋
            Case "LPT1ID" : Rtn = 6603          '躯体帯筋Ｐ杭: 帯筋
            Case "LBDnID" : Rtn = 6701          '躯体線 底盤
            Case "LCTDnID" : Rtn = 6801         '柱躯体線
            Case "LCTDhID" : Rtn = 6813         '柱躯体隠線
            Case "LCTFaID" : Rtn = 6802         '継手プレート
            Case "LCTFbID" : Rtn = 6803         'フランジ継手内添板
            Case "LCTFcID" : Rtn = 6804         '継手ボルト
            Case "LCTFdID" : Rtn = 6805         'フランジ継手ボルト穴
            Case "LCTFeID" : Rtn = 6806         'フランジ継手ウェブ添板

            Case "LCTWaID" : Rtn = 6807         'ウェブ継手添板
            Case "LCTWbID" : Rtn = 6808         'ウェブ継手ボルト
            Case "LCTWcID" : Rtn = 6809         'ウェブ継手ボルト穴
            Case "LCTWdID" : Rtn = 6810         'ウェブ継手フランジ添板
            Case "LCTWeID" : Rtn = 6811         'ウェブ継手フランジボルト
            Case "LCTWfID" : Rtn = 6812         'ウェブ継手フランジボルト穴
            Case "LGTDnID" : Rtn = 6851         '梁躯体線
            Case "LGTDhID" : Rtn = 6863         '梁躯体隠線
            Case "LGTFaID" : Rtn = 6852         '継手プレート
            Case "LGTFbID" : Rtn = 6853         'フランジ継手内添板
            Case "LGTFcID" : Rtn = 6854         '継手ボルト
            Case "LGTFdID" : Rtn = 6855         'フランジ継手ボルト穴
            Case "LGTFeID" : Rtn = 6856         'フランジ継手ウェブ添板


            Case "LGTWaID" : Rtn = 6857         'ウェブ継手添板
            Case "LGTWbID" : Rtn = 6858         'ウェブ継手ボルト
            Case "LGTWcID" : Rtn = 6859         'ウェブ継手ボルト穴
            Case "LGTWdID" : Rtn = 6860         'ウェブ継手フランジ添板
            Case "LGTWeID" : Rtn = 6861         'ウェブ継手フランジボルト
            Case "LGTWfID" : Rtn = 6862         'ウェブ継手フランジボルト穴
            Case Else
                If SourceFlag Then Stop
        End Select

        Return Rtn
    End Function

    ''' <summary>
    ''' Unlike the two lookups above, there is no Case Else: an unknown ID returns "" without
    ''' stopping. Labels repeat across element kinds (for example "符号" and "躯体線"), so a label alone
    ''' does not identify a layer.
    ''' </summary>
    Public Function GetCadoutLayerItemText(LineID As Integer) As String
        Dim Rtn As String = ""

        Select Case LineID
            ' This label follows the same flag as the layer name chosen for 1001 in
            ' GetCadoutLayerItemName. Change both together, or name and label will disagree.
            Case 1001 : Rtn = If(DevelopmentFlag.FuseJikuDrawing, "通り軸線", "軸線")        '通り軸線
            Case 1002 : Rtn = "通り名称"                        '通り名称
            '配置図
            Case 1004 : Rtn = "寸法線"                        '寸法線
            Case 1005 : Rtn = "寸法値"                        '寸法値
            Case 1301 : Rtn = "図面タイトル"                '図面タイトル
            Case 1302 : Rtn = "図面縮尺"                         '図面縮尺
            '仕様書
            Case 1401 : Rtn = "リスト枠"                 'リスト枠線
            Case 1402 : Rtn = "リスト項目"                 'リスト項目名
            Case 1403 : Rtn = "リスト内容"                    'リスト内容

            '基礎伏図
            Case 901 : Rtn = "捨てコン線"                   '捨てコン線(2012/12/20追加)
            Case 951 : Rtn = "割りグリ線"                   '割りグリ線(2012/12/20追加)

            Case 2001 : Rtn = "符号"                        '符号
            Case 2002 : Rtn = "躯体線"                      '躯体線
            Case 2005 : Rtn = "フカシ線"                    'Add 20120904
            Case 2011 : Rtn = "はかま筋"                    'はかま筋 
            Case 2012 : Rtn = "ベース筋"                    'ベース筋
            Case 2013 : Rtn = "つなぎ筋"                    'つなぎ筋

            '基礎杭
            Case 2052 : Rtn = "躯体線"                    '杭:躯体線
            Case 2055 : Rtn = "杭径：一般部"               '杭:径(一般部)
            Case 2056 : Rtn = "杭径：拡底部"               '杭:径(拡底部)
            Case 2061 : Rtn = "主筋"                      '杭:主筋
            Case 2062 : Rtn = "帯筋"                      '杭:帯筋

            '基礎梁
            Case 2101 : Rtn = "符号"                '符号
            Case 2102 : Rtn = "躯体線"                    '躯体線
            Case 2105 : Rtn = "フカシ線" 'Add 20120904
            Case 2110 : Rtn = "主筋"               '主筋
            Case 2111 : Rtn = "帯筋"               '帯筋
            Case 2112 : Rtn = "副帯筋"             '副帯筋
            Case 2113 : Rtn = "幅止筋"             '巾止筋

            '耐圧スラブ
            Case 2201 : Rtn = "符号"                        'Add 20120612
            Case 2202 : Rtn = "躯体線"                      'Add 20120612
            Case 2205 : Rtn = "フカシ線"                    'Add 20120904

            Case 2301 : Rtn = "符号"                '符号
            Case 2302 : Rtn = "RC躯体線"            'RC躯体線
            Case 3002 : Rtn = "S躯体線"            'S躯体線
            Case 2305 : Rtn = "フカシ線"                    'Add 20120904
            Case 2310 : Rtn = "主筋"               '主筋
            Case 2311 : Rtn = "芯鉄筋"             '芯鉄筋
            Case 2312 : Rtn = "帯筋"               '帯筋
            Case 2313 : Rtn = "副帯筋"             '副帯筋
            Case 2314 : Rtn = "幅止筋"             '巾止筋
            Case 3006 : Rtn = "バンドプレート" 'バンドプレート
            '桁
            Case 2801 : Rtn = "符号"                'Add 20120612
            Case 2802 : Rtn = "RC躯体線"           
            Case 3702 : Rtn = "S躯体線"            
            Case 2810 : Rtn = "主筋"              
            Case 2811 : Rtn = "芯鉄筋"            
            Case 2812 : Rtn = "帯筋"             
            Case 2813 : Rtn = "副帯筋"            
            Case 2814 : Rtn = "幅止筋"
            Case 3706 : Rtn = "バンドプレート" 'バンドプレート

            '大梁
            Case 2401 : Rtn = "符号"                '符号
            Case 2402 : Rtn = "RC躯体線"            'RC躯体線
            Case 3102 : Rtn = "S躯体線"            'S躯体線
            Case 2405 : Rtn = "フカシ線"                    'Add 20120904
            Case 2410 : Rtn = "主筋"               '主筋
            Case 2411 : Rtn = "肋筋"               '肋筋
            Case 2412 : Rtn = "副肋筋"             '副肋筋
            Case 2413 : Rtn = "腹筋"               '腹筋
            Case 2414 : Rtn = "受け筋"             '受け筋
            Case 2415 : Rtn = "幅止筋"             '巾止筋

            '小梁
            Case 2501 : Rtn = "符号"                '符号
            Case 2502 : Rtn = "RC躯体線"            'RC躯体線
            Case 3202 : Rtn = "S躯体線"            'S躯体線
            Case 2505 : Rtn = "フカシ線"                    'Add 20120904
            Case 2510 : Rtn = "主筋"               '主筋
            Case 2511 : Rtn = "肋筋"               '肋筋
            Case 2512 : Rtn = "副肋筋"             '副肋筋
            Case 2513 : Rtn = "腹筋"               '腹筋
            Case 2514 : Rtn = "受け筋"             '受け筋
            Case 2515 : Rtn = "幅止筋"             '巾止筋

            Case 3301 : Rtn = "符号"
            Case 3302 : Rtn = "躯体線"

            '壁
            Case 2601 : Rtn = "符号"                   '符号
            Case 2602 : Rtn = "躯体線"                 '躯体線
            Case 2605 : Rtn = "フカシ線"                'Add 20120904
            Case 2610 : Rtn = "縦筋"                   '縦筋
            Case 2611 : Rtn = "横筋"                   '横筋
            Case 2612 : Rtn = "幅止筋"                 '巾止筋
            Case 2651 : Rtn = "開口符号"                'Add 20120612
            Case 2652 : Rtn = "開口線"                 'Add 20120612

            Case 2701 : Rtn = "符号"                    'Add 20120612
            Case 2702 : Rtn = "躯体線"                  'Add 20120612
            Case 2705 : Rtn = "フカシ線"                'Add 20120904

            '基礎柱
            Case 3401 : Rtn = "ベースプレート"
            Case 3403 : Rtn = "アンカーボルト"
            Case 3510 : Rtn = "符号"
            Case 3501 : Rtn = "プレート"
            Case 3551 : Rtn = "ボルト"

            Case 3603 : Rtn = "プレート記号"
            Case 3601 : Rtn = "プレート線"

            '配置図記号
            Case 5001 : Rtn = "基礎記号"       'Add 20121019
            Case 5002 : Rtn = "RC梁記号"       'Add 20121019
            Case 5003 : Rtn = "S梁記号"        'Add 20121019
            Case 5004 : Rtn = "スラブ記号"     'Add 20121019
            Case 5005 : Rtn = "底盤記号"       'Add 20121019
            ' 5007 and 5008 have layer names but no case here, so their label is the empty string.
            ' The same holds for the S symbol IDs 3001, 3101, 3201 and 3701.
            Case 5006 : Rtn = "開口記号"       'Add 20121019
            '軸組図
            Case 6107 : Rtn = "捨てコン線"  '捨てコン線(2012/12/20追加)
            Case 6108 : Rtn = "割りグリ線"  '割りグリ線(2012/12/20追加)

            Case 6201 : Rtn = "躯体線"   'Add 20121124
            Case 6202 : Rtn = "はかま筋"   'Add 20121124
            Case 6203 : Rtn = "ベース筋"   'Add 20121124
            Case 6204 : Rtn = "つなぎ筋"   'Add 20121124
            Case 6205 : Rtn = "杭"   'Add 20121124
            Case 6206 : Rtn = "軸線"   'Add 20121124

            Case 6301 : Rtn = "RC柱躯体線"   'Add 20121124
            Case 6302 : Rtn = "主鉄筋"   'Add 20121124
            Case 6310 : Rtn = "芯鉄筋"   'Add 20121124
            Case 6303 : Rtn = "帯筋"   'Add 20121124
            Case 6304 : Rtn = "副帯筋"   'Add 20121124
            Case 6311 : Rtn = "幅止筋"   'Add 20121124
            Case 6305 : Rtn = "S柱躯体線"   'Add 20121124
            Case 6306 : Rtn = "S柱バンドプレート"   'Add 20121124
            Case 6307 : Rtn = "BPL"   'Add 20121124
            Case 6308 : Rtn = "BPLボルト線"   'Add 20121124
            Case 6309 : Rtn = "根巻躯体線"   'Add 20130808

            Case 6401 : Rtn = "RC梁躯体線" 'Add 20121124
            Case 6402 : Rtn = "主鉄筋" 'Add 20121124
            Case 6403 : Rtn = "肋筋" 'Add 20121124
            Case 6404 : Rtn = "副肋筋" 'Add 20121124
            Case 6405 : Rtn = "腹筋" 'Add 20121124
            Case 6406 : Rtn = "受け筋" 'Add 20121124
            Case 6407 : Rtn = "幅止筋" 'Add 20121124
            Case 6408 : Rtn = "S梁躯体線" 'Add 20121124
            Case 6409 : Rtn = "スラブ躯体線" 'Add 20121124

            Case 6501 : Rtn = "躯体線" 'Add 20121124
            Case 6502 : Rtn = "横筋" 'Add 20121124
            Case 6503 : Rtn = "縦筋" 'Add 20121124
            Case 6504 : Rtn = "縦筋左側" 'Add 20121124
            Case 6505 : Rtn = "縦筋右側" 'Add 20121124

            Case 6601 : Rtn = "躯体線" 'Add 20121124
            Case 6604 : Rtn = "杭径：一般部" 'Add 20121124
            Case 6605 : Rtn = "杭径：拡底部" 'Add 20121124
            Case 6602 : Rtn = "主筋" 'Add 20121124
            Case 6603 : Rtn = "帯筋" 'Add 20121124
            Case 6701 : Rtn = "躯体線"   'Add 20121124

            Case 6801 : Rtn = "柱躯体線"  'Add 20130730
            Case 6813 : Rtn = "柱躯体隠線"  'Add 20130730
            Case 6802 : Rtn = "継手プレート"  'Add 20130730
            Case 6804 : Rtn = "継手ボルト"  'Add 20130730
            Case 6803 : Rtn = "フランジ継手内添板"  'Add 20130730
            Case 6805 : Rtn = "フランジ継手ボルト穴"  'Add 20130730
            Case 6806 : Rtn = "フランジ継手ウェブ添板"  'Add 20130730
            Case 6807 : Rtn = "ウェブ継手添板"  'Add 20130730
            Case 6808 : Rtn = "ウェブ継手ボルト"  'Add 20130730
            Case 6809 : Rtn = "ウェブ継手ボルト穴"  'Add 20130730
            Case 6810 : Rtn = "ウェブ継手フランジ添板"  'Add 20130730
            Case 6811 : Rtn = "ウェブ継手フランジボルト"  'Add 20130730
            Case 6812 : Rtn = "ウェブ継手フランジボルト穴"  'Add 20130730

            Case 6851 : Rtn = "梁躯体線"  'Add 20130730
            Case 6863 : Rtn = "梁躯体隠線"  'Add 20130730
            Case 6852 : Rtn = "継手プレート"  'Add 20130730
            Case 6854 : Rtn = "継手ボルト"  'Add 20130730
            Case 6853 : Rtn = "フランジ継手内添板"  'Add 20130730
            Case 6855 : Rtn = "フランジ継手ボルト穴"  'Add 20130730
            Case 6856 : Rtn = "フランジ継手ウェブ添板"  'Add 20130730
            Case 6857 : Rtn = "ウェブ継手添板"  'Add 20130730
            Case 6858 : Rtn = "ウェブ継手ボルト"  'Add 20130730
            Case 6859 : Rtn = "ウェブ継手ボルト穴"  'Add 20130730
            Case 6860 : Rtn = "ウェブ継手フランジ添板"  'Add 20130730
            Case 6861 : Rtn = "ウェブ継手フランジボルト"  'Add 20130730
            Case 6862 : Rtn = "ウェブ継手フランジボルト穴"  'Add 20130730

        End Select

        Return Rtn
    End Function

    ''' <summary>
    ''' An unknown name becomes ID 0 in GetCadoutLayerID and gives "" here, after stopping in the
    ''' debugger when SourceFlag is set. The shared symbol names resolve to their RC IDs, so they
    ''' get the label "符号".
    ''' </summary>
    Public Function GetCadoutLayerItemText(ItemName As String) As String

        Return GetCadoutLayerItemText(GetCadoutLayerID(ItemName))

    End Function

    ''' <summary>仕様書レイヤ変換</summary>
    Public Function ListLayerConvert(Kind As String, LayerID As Integer) As Integer
        Dim Rtn As Integer = LayerID

        ' Every output ID below has a case in GetCadoutLayerItemName. A new target ID needs a name
        ' and label added there as well.
        Select Case LayerID
            '粗い図
            Case 901 : Rtn = 6107  '捨てコン線(2013/11/13追加)
            Case 951 : Rtn = 6108  '割りグリ線(2013/11/13追加)

            Case 1001 : Rtn = 6206  '軸線

            Case 2002 : Rtn = 6201   '躯体線
            Case 2011 : Rtn = 6202  'はかま筋
            Case 2012 : Rtn = 6203  'ベース筋
            Case 2013 : Rtn = 6204  'つなぎ筋


            '杭
            Case 2052   '杭:躯体線
                If Kind = "FFF" Then Rtn = 6205
                If Kind = "KUI" Then Rtn = 6601
            Case 2055 : Rtn = 6604   '杭:径(一般部)
            Case 2056 : Rtn = 6605   '杭:径(拡底部)
            Case 2061 : Rtn = 6602   '杭:主筋
            Case 2062 : Rtn = 6603   '杭:帯筋

            '基礎梁      
            Case 2102 : Rtn = 6301   '躯体線
            Case 2110 : Rtn = 6302   '主筋
            Case 2111 : Rtn = 6303   '帯筋
            Case 2112 : Rtn = 6304   '副帯筋
            Case 2113 : Rtn = 6311   '巾止筋

            '耐圧スラブ
            Case 2202 : Rtn = 6309   '根巻躯体線

            'RC梁 / 梁
            Case 2302 : Rtn = 6301   'RC躯体線

            ' "CCC" gives the S column outline 6305 and "CJT" the column joint outline 6801. Any
            ' other Kind leaves 3002 as is.
            Case 3002   'S躯体線
                If Kind = "CCC" Then Rtn = 6305
                If Kind = "CJT" Then Rtn = 6801
            Case 2310 : Rtn = 6302   '主筋

            Case 2311 : Rtn = 6310   '芯鉄筋

            Case 2312 : Rtn = 6303   '帯筋
            Case 2313 : Rtn = 6304   '副帯筋
            Case 2314 : Rtn = 6311   '巾止筋
            Case 3006 : Rtn = 6306   'バンドプレート

            '桁
            Case 2802 : Rtn = 6301   'RC躯体線
            Case 3702 : Rtn = 6305   'S躯体線
            Case 2810 : Rtn = 6302   '主筋
            Case 2811 : Rtn = 6310   '芯鉄筋
            Case 2812 : Rtn = 6303   '帯筋
            Case 2813 : Rtn = 6304   '副帯筋
            Case 2814 : Rtn = 6311   '巾止筋

            Case 3706 : Rtn = 6306  'S梁バンドプレート

            '大梁
            Case 2402 : Rtn = 6401   'RC躯体線

            ' "GGG" gives the S beam outline 6408 and "GJT" the beam joint outline 6851. Any other
            ' Kind returns 3102 unchanged.
            Case 3102   'S躯体線
                If Kind = "GGG" Then Rtn = 6408
                If Kind = "GJT" Then Rtn = 6851
            Case 2410 : Rtn = 6402   '主筋
            Case 2411 : Rtn = 6403   '肋筋
            Case 2412 : Rtn = 6404   '副肋筋
            Case 2413 : Rtn = 6405   '腹筋
            Case 2414 : Rtn = 6406   '受け筋
            Case 2415 : Rtn = 6407   '巾止筋

            '小梁
            Case 2502 : Rtn = 6401   'RC躯体線
            Case 3202 : Rtn = 6408   'S躯体線
            Case 2510 : Rtn = 6402   '主筋
            Case 2511 : Rtn = 6403   '肋筋
            Case 2512 : Rtn = 6404   '副肋筋
            Case 2513 : Rtn = 6405   '腹筋
            Case 2514 : Rtn = 6406   '受け筋
            Case 2515 : Rtn = 6407   '巾止筋

            '壁
            Case 2602 : Rtn = 6501   '躯体線
            Case 3302 : Rtn = 6701   '躯体線
            Case 2610 : Rtn = 6503   '縦筋
            Case 2611 : Rtn = 6502   '横筋
            ' 2612 goes to the same horizontal bar layer 6502 as 2611. After conversion the two
            ' cannot be told apart.
            Case 2612 : Rtn = 6502   '横筋
            ' Plates here and bolts (3551) below convert only for the joint kinds "CJT" and "GJT".
            ' For any other Kind the plan ID passes through unchanged.
            Case 3501   'プレート 'Add 20121113
                If Kind = "CJT" Then Rtn = 6802
                If Kind = "GJT" Then Rtn = 6852
            Case 3551   'ボルト 'Add 20121113
                If Kind = "CJT" Then Rtn = 6804
                If Kind = "GJT" Then Rtn = 6854

            '開口
            Case 2702 : Rtn = 6409   '躯体線

            'Add 20121113 <--
            '基礎柱
            Case 3401 : Rtn = 6307

            Case 3403 : Rtn = 6308
            '-->

        End Select

        Return Rtn
    End Function


End Module
End Namespace
