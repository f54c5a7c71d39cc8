' Holds named Short constants that give each drawn CAD line kind its own numeric ID. The class has
' no members other than these constants and no state. Values are grouped by their thousands and
' hundreds digits, and many blocks reuse the same name endings at the same offsets. For example,
' x01 is Fg, x02 is ID, x03 is FC and x04 is HL. No two constants share a value. Because each is a
' Const, callers compile the number in directly, so changing a value only reaches code that is
' rebuilt.
Namespace GarroLor
Public Class CadLineID
    ' 1:通り芯関連
    Public Const BGcolor As Short = 1
    ''' <summary>
    ''' The hundreds digit splits this block into sub-blocks: 10xx, 12xx, 13xx, 14xx and 15xx. Gaps
    ''' are left inside them, such as 1003 and 1007.
    ''' </summary>
    Public Const TjikID As Short = 1001
    Public Const TjikNM As Short = 1002
    Public Const SlinID As Short = 1004
    Public Const SmojID As Short = 1005
    Public Const HlinID As Short = 1006
    Public Const NlinID As Short = 1008
    Public Const YlinID As Short = 1201
    Public Const YmojID As Short = 1202
    Public Const ZttlID As Short = 1301
    Public Const ZsclID As Short = 1302
    Public Const LwakID As Short = 1401
    Public Const LitmID As Short = 1402
    Public Const LcntID As Short = 1403
    Public Const RefLID As Short = 1501
    Public Const RefMID As Short = 1502

    ' 8:杭関連
    Public Const SuteID As Short = 901
    Public Const SuteFC As Short = 902
    Public Const SuteHL As Short = 903
    Public Const GuriID As Short = 951
    Public Const GuriFC As Short = 952
    Public Const GuriHL As Short = 953

    ' 10(HP):配筋関係 @@@20240611
    Public Const KFgoFF As Short = 5001 '配筋FG(基礎)
    Public Const KFgoGG As Short = 5002 '配筋FG (小梁)
    Public Const KFgoSG As Short = 5003 'FG(スラブ)
    Public Const KFgoSS As Short = 5004 'FG(スラブ) @@@20240611
    Public Const KFgoFS As Short = 5005 '配筋FG(雑壁） @@@20240611
    Public Const KFgoOP As Short = 5006 '配筋FG(開口) @@@20240611
    Public Const KFgoWW As Short = 5007 '配筋FG（梁本数検索中）  @@@20240611
    Public Const KFgoVV As Short = 5008 '配筋FG（推奨本数シミュ検討中） @@@20240611
    ''' <summary>
    ''' These two IDs stand apart from the 62xx–68xx section blocks that follow. They sit in an
    ''' otherwise unused 61xx range.
    ''' </summary>
    Public Const LtStID As Short = 6107 '長期、短期荷重のカラー指定ID(計算モデルで入力、ビューワー条件設定はこちら)
    Public Const LtGrID As Short = 6108

    Public Const LFDnID As Short = 6201 '杭　断面外形
    Public Const LFTek1 As Short = 6202 '杭　断面修飾外形
    Public Const LFTek2 As Short = 6203 '杭　断面修飾外形
    Public Const LFTek3 As Short = 6204 '杭　断面修飾外形
    Public Const LFPile As Short = 6205 '杭　断面杭芯(モデルで使用)
    Public Const LFJiku As Short = 6206 '杭　断面杭芯(基礎伏図で使用)

    ''' <summary>
    ''' Values here are not listed in numeric order. LCSkID is 6310 and LCTek3 is 6311, yet both sit
    ''' among the 6302–6309 entries. Scan the whole block before taking a new number; here the next
    ''' free one is 6312.
    ''' </summary>
    Public Const LCDnID As Short = 6301 '柱　断面外形
    Public Const LCTkID As Short = 6302 '柱　断面(鉄骨外形)
    Public Const LCSkID As Short = 6310 '柱　断面(SRC内)
    Public Const LCTek1 As Short = 6303 '柱　断面修飾外形
    Public Const LCTek2 As Short = 6304 '柱　断面修飾外形
    Public Const LCTek3 As Short = 6311  '柱　断面修飾外形
    Public Const LCSDan As Short = 6305 '柱　断面段差線
    Public Const LCSBan As Short = 6306 '柱　断面板厚線
    Public Const LCBpID As Short = 6307 '柱  納まり確認用
    Public Const LCBpBt As Short = 6308 '柱　納まり確認用
    Public Const LCNema As Short = 6309 '柱 段差線

    ''' <summary>
    ''' Unlike the 63xx block, this one runs 6401 to 6409 in order with no gaps.
    ''' </summary>
    Public Const LGDnID As Short = 6401 '杭　断面外形
    Public Const LGTkID As Short = 6402 '杭　断面(鉄骨外形)
    Public Const LGTek1 As Short = 6403 '杭　断面修飾外形
    Public Const LGTek2 As Short = 6404 '杭　断面修飾外形
    Public Const LGTek3 As Short = 6405 '杭　断面修飾外形
    Public Const LGTek4 As Short = 6406 '杭　断面修飾外形
    Public Const LGTek5 As Short = 6407 '杭　断面修飾外形
    Public Const LGSDan As Short = 6408 '杭　断面段差線
    Public Const LGSlab As Short = 6409 '杭　断面段差線

    Public Const LWDnID As Short = 6501 '間仙　断面外形
    Public Const LWTyID As Short = 6502 '間仙　断面修飾外形
    Public Const LWTtID As Short = 6503 '間仙　断面修飾外形
    Public Const LWTlID As Short = 6504 '間仙　断面修飾外形
    Public Const LWTrID As Short = 6505 '間仙　断面修飾外形

    ''' <summary>
    ''' LPDnJK and LPDnBT (6604, 6605) are listed before 6602 and 6603. The block therefore uses
    ''' 6601–6605 with no holes, and 6606 is the next free value.
    ''' </summary>
    Public Const LPDnID As Short = 6601 '基礎　断面外形
    Public Const LPDnJK As Short = 6604 ' @@@20240517
    Public Const LPDnBT As Short = 6605 ' @@@20240517
    Public Const LPTkID As Short = 6602 '基礎　断面(鉄骨外形)
    Public Const LPT1ID As Short = 6603 '基礎　断面(鉄骨外形)

    Public Const LBDnID As Short = 6701 'ブレース(間仙) @@@20241223

    ''' <summary>
    ''' LCTDhID (6813) is placed second although it is numerically last. Each LCT* value has an LGT*
    ''' twin exactly 50 higher, for example LCTFaID 6802 and LGTFaID 6852. Adding to one list
    ''' without the other breaks that offset.
    ''' </summary>
    Public Const LCTDnID As Short = 6801 '柱 1階平面
    Public Const LCTDhID As Short = 6813 '柱 1階平面(段差)
    Public Const LCTFaID As Short = 6802 '柱 断面修飾外形/フィレットA
    Public Const LCTFbID As Short = 6803 '柱 断面修飾外形/フィレットB
    Public Const LCTFcID As Short = 6804 '柱 断面修飾外形/フィレットc
    Public Const LCTFdID As Short = 6805 '柱 断面修飾外形/フィレットd
    Public Const LCTFeID As Short = 6806 '柱 断面修飾外形/フィレットe
    Public Const LCTWaID As Short = 6807 '柱 断面修飾外形/ウェブA
    Public Const LCTWbID As Short = 6808 '柱 断面修飾外形/ウェブb
    Public Const LCTWcID As Short = 6809 '柱 断面修飾外形/ウェブc
    Public Const LCTWdID As Short = 6810 '柱 断面修飾外形/ウェブd
    Public Const LCTWeID As Short = 6811 '柱 断面修飾外形/ウェブe
    Public Const LCTWfID As Short = 6812 '柱 断面修飾外形/ウェブf

    ''' <summary>
    ''' These mirror the 68xx LCT* list above at +50, from 6851 through 6863, with LGTDhID also out
    ''' of listing order.
    ''' </summary>
    Public Const LGTDnID As Short = 6851 '杭 1階平面
    Public Const LGTDhID As Short = 6863 '杭 1階平面
    Public Const LGTFaID As Short = 6852 '杭 断面修飾外形/フィレットA
    Public Const LGTFbID As Short = 6853 '杭 断面修飾外形/フィレットB
    Public Const LGTFcID As Short = 6854 '杭 断面修飾外形/フィレットc
    Public Const LGTFdID As Short = 6855 '杭 断面修飾外形/フィレットd
    Public Const LGTFeID As Short = 6856 '杭 断面修飾外形/フィレットe
    Public Const LGTWaID As Short = 6857 '杭 断面修飾外形/ウェブA
    Public Const LGTWbID As Short = 6858 '杭 断面修飾外形/ウェブb
    Public Const LGTWcID As Short = 6859 '杭 断面修飾外形/ウェブc
    Public Const LGTWdID As Short = 6860 '杭 断面修飾外形/ウェブd
    Public Const LGTWeID As Short = 6861 '杭 断面修飾外形/ウェブe
    Public Const LGTWfID As Short = 6862 '杭 断面修飾外形/ウェブf

    ' 11:荷重関連
    Public Const KisoFg As Short = 2001
    Public Const KisoID As Short = 2002
    Public Const KisoFC As Short = 2003
    Public Const KisoHL As Short = 2004
    Public Const KisoFs As Short = 2005
    Public Const KisoFf As Short = 2006

    ''' <summary>
    ''' A second tier starts at x10 in several blocks, here 2010 to 2014. It leaves x07 to x09
    ''' unused in this block.
    ''' </summary>
    Public Const KisoTk As Short = 2010 '矩形(Solid幅)
    Public Const KisoTU As Short = 2011 '立上り(Solid幅)
    Public Const KisoTD As Short = 2012 '立下り(Solid幅)
    Public Const KisoTY As Short = 2013 '外端掛幅(Solid幅) 
    Public Const KisoEt As Short = 2014

    ''' <summary>
    ''' This sub-block begins at 2052 with no Fg at 2051. It keeps the same end digits as the block
    ''' above, offset by 50.
    ''' </summary>
    Public Const KuiID As Short = 2052
    Public Const KuiFC As Short = 2053
    Public Const KuiHL As Short = 2054
    Public Const KuiJK As Short = 2055
    Public Const KuiBT As Short = 2056

    Public Const KuiTk As Short = 2060 '幅(Solid幅)
    Public Const KuiTs As Short = 2061
    Public Const KuiEt As Short = 2062

    ''' <summary>
    ''' The 21xx block follows the six-ending pattern, then 2110–2115 for its second tier. That tier
    ''' ends with Pn at 2115.
    ''' </summary>
    Public Const FhasFg As Short = 2101
    Public Const FhasID As Short = 2102
    Public Const FhasFC As Short = 2103
    Public Const FhasHL As Short = 2104
    Public Const FhasFs As Short = 2105
    Public Const FhasFf As Short = 2106

    Public Const FhasTk As Short = 2110
    Public Const FhasHp As Short = 2111
    Public Const FhasSh As Short = 2112
    Public Const FhasHb As Short = 2113
    Public Const FhasEt As Short = 2114
    Public Const FhasPn As Short = 2115

    Public Const NemaFg As Short = 2201
    Public Const NemaID As Short = 2202
    ''' <summary>
    ''' NamaFC holds the FC slot (x03) of the 22xx Nema block. Its spelling differs from the other
    ''' Nema names, and it must be referenced exactly as written.
    ''' </summary>
    Public Const NamaFC As Short = 2203
    Public Const NemaHL As Short = 2204
    Public Const NemaFs As Short = 2205
    Public Const NemaFf As Short = 2206

    Public Const RhasFg As Short = 2301
    Public Const RhasID As Short = 2302
    Public Const RhasFC As Short = 2303
    Public Const RhasHL As Short = 2304
    Public Const RhasFs As Short = 2305
    Public Const RhasFf As Short = 2306

    Public Const RhasTk As Short = 2310
    Public Const RhasTs As Short = 2311
    Public Const RhasHp As Short = 2312
    Public Const RhasSh As Short = 2313
    Public Const RhasHb As Short = 2314
    Public Const RhasEt As Short = 2315
    Public Const RhasPn As Short = 2316

    ''' <summary>
    ''' The 28xx block is placed between 23xx and 24xx in the source. It has only four first-tier
    ''' endings (Fg, ID, FC, HL), with no Fs or Ff.
    ''' </summary>
    Public Const RpstFg As Short = 2801
    Public Const RpstID As Short = 2802
    Public Const RpstFC As Short = 2803
    Public Const RpstHL As Short = 2804
    Public Const RpstTk As Short = 2810
    Public Const RpstTs As Short = 2811
    Public Const RpstHp As Short = 2812
    Public Const RpstSh As Short = 2813
    Public Const RpstHb As Short = 2814
    Public Const RpstEt As Short = 2815

    Public Const RharFg As Short = 2401
    Public Const RharID As Short = 2402
    Public Const RharFC As Short = 2403
    Public Const RharHL As Short = 2404
    Public Const RharFs As Short = 2405
    Public Const RharFf As Short = 2406

    Public Const RharTk As Short = 2410
    Public Const RharSt As Short = 2411
    Public Const RharSs As Short = 2412
    Public Const RharHr As Short = 2413
    Public Const RharNk As Short = 2414
    Public Const RharHb As Short = 2415
    Public Const RharEt As Short = 2416
    Public Const RharPn As Short = 2417

    Public Const RkobFg As Short = 2501
    Public Const RkobID As Short = 2502
    Public Const RkobFC As Short = 2503
    Public Const RkobHL As Short = 2504
    Public Const RkobFs As Short = 2505
    Public Const RkobFf As Short = 2506

    Public Const RkobTk As Short = 2510
    Public Const RkobSt As Short = 2511
    Public Const RkobSs As Short = 2512
    Public Const RkobHr As Short = 2513
    Public Const RkobNk As Short = 2514
    Public Const RkobHb As Short = 2515
    Public Const RkobEt As Short = 2516

    ''' <summary>
    ''' Two families share the 26xx range. Rkab uses 2601–2606, 2610–2613 and 2699, and Rkai uses
    ''' 2651–2653 and 2660. The Rkai Fg, ID and FC values are 50 above their Rkab counterparts, for
    ''' example 2602 and 2652.
    ''' </summary>
    Public Const RkabFg As Short = 2601
    Public Const RkaiFg As Short = 2651
    Public Const RkabID As Short = 2602
    Public Const RkabFC As Short = 2603
    Public Const RkabHL As Short = 2604
    Public Const RkabFs As Short = 2605
    Public Const RkabFf As Short = 2606

    Public Const RkaiID As Short = 2652
    Public Const RkaiFC As Short = 2653
    Public Const RkabTt As Short = 2610
    Public Const RkabTy As Short = 2611
    Public Const RkabHb As Short = 2612


    Public Const RkaiTk As Short = 2660

    Public Const RkabEt As Short = 2613
    Public Const RkabSL As Short = 2699

    ''' <summary>
    ''' The 27xx block extends the six-ending pattern with a seventh entry, LL, at 2707.
    ''' </summary>
    Public Const SlabFg As Short = 2701
    Public Const SlabID As Short = 2702
    Public Const SlabFC As Short = 2703
    Public Const SlabHL As Short = 2704
    Public Const SlabFs As Short = 2705
    Public Const SlabFf As Short = 2706
    Public Const SlabLL As Short = 2707

    ' 30(RK):雑壁関係
    Public Const ShasFg As Short = 3001
    Public Const ShasID As Short = 3002
    Public Const ShasFC As Short = 3003
    Public Const ShasHL As Short = 3004
    Public Const ShasFs As Short = 3005
    Public Const ShasFf As Short = 3006

    Public Const SpstFg As Short = 3701
    Public Const SpstID As Short = 3702
    Public Const SpstFC As Short = 3703
    Public Const SpstHL As Short = 3704
    Public Const SpstFs As Short = 3705
    Public Const SpstFf As Short = 3706

    ' 31(RH):開口角支柱関係
    Public Const SharFg As Short = 3101
    Public Const SharID As Short = 3102
    Public Const SharFC As Short = 3103
    Public Const SharHL As Short = 3104

    ' 32(RK):開口かさ上げ関係
    Public Const SkobFg As Short = 3201
    Public Const SkobID As Short = 3202
    Public Const SkobFC As Short = 3203
    Public Const SkobHL As Short = 3204

    ' 37(SB)：ブレース関係
    Public Const BracFg As Short = 3301
    Public Const BracID As Short = 3302
    Public Const BracFC As Short = 3303
    Public Const BracHL As Short = 3304

    ''' <summary>
    ''' Two ID/FC pairs share 34xx: 3401/3402 and 3403/3404.
    ''' </summary>
    Public Const BplPID As Short = 3401 'プレート位置線(基礎伏図)
    Public Const BplPFC As Short = 3402 'プレート位置線(基礎伏図)
    Public Const BplBID As Short = 3403 'プレート位置線(柱付け)  
    Public Const BplBFC As Short = 3404 'プレート位置線(柱付け)  

    ''' <summary>
    ''' TugiFg (3510) is listed before 3501 and 3502. TugBID sits apart at 3551, leaving 3503–3509
    ''' free in this block.
    ''' </summary>
    Public Const TugiFg As Short = 3510 '通り芯伏図にて、間仙・梁　ブレースの有無を選択(2024/12以降、手入力廃止のため不使用）
    Public Const TugPID As Short = 3501 '通り芯伏図 (基礎) 
    Public Const TugPHL As Short = 3502 '通り芯伏図 (基礎) 
    Public Const TugBID As Short = 3551 '通り芯伏図(ブレース表示）

    ''' <summary>
    ''' This block puts Fg last at 3603 rather than at x01 as most blocks do. Code that derives
    ''' names from offsets would not fit it.
    ''' </summary>
    Public Const SiguID As Short = 3601 ''地面選択
    Public Const SiguHL As Short = 3602 ''地面選択
    Public Const SiguFg As Short = 3603 ''地面選択

End Class
End Namespace
