' Holds default settings for the tag labels used in report output, in three data classes nested
' inside FileFormat. ScadTagStxStructure fills its text-size, style, length, height, indent and
' position fields from the member kind passed to its constructor. ScadTagDefxStructure carries a
' fixed table of CSV rows, where each tag symbol is a header row followed by text-slot rows and
' drawing rows for lines, arcs or circles. ScadDwJyokenxStructure is a flat record of TblID,
' ZumenKind and 153 string parameters, all starting empty. The two tag classes offer Clone so
' callers can edit a copy, but the depth of that copy differs between them.
Option Explicit On
Option Strict On

Imports SbimLibrary.CommonConst
Imports SCADPRO.COMMON.BRAIN6
Imports SCADPRO.COMMON

Namespace GarroLor
Partial Public Class FileFormat

    ''' <summary>
    ''' 帳票出力書式データ（Scad用・書式定義）
    ''' </summary>
    Partial Public Class ScadTagStxStructure
        '													&H0001(1)	寸法テキスト，必要床間隔
        '													&H0002(2)	寸法テキスト，下部深さ
        '													&H0003(3)	寸法テキスト，必要天井高さ
        '													&H0004(4)	はしご取付位置
        '													&H0005(5)	鉄筋表
        '													&H0006(6)	設計GL
        '													&H0007(7)	設計GL，必要床間隔
        '													&H0008(8)	設計GL，下部深さ
        '													&H0009(9)	設計GL，必要天井高さ
        '													&H000A(10)	通り名
        '													&H000B(11)	基準階FL
        '													&H000C(12)	自由テキスト
        '													&H000D(13)	計算しない
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ByVal BuzaiKind As Integer)
            ' TblID and TableNo are reset to zero and Kind takes the argument before the Select.
            ' These three are therefore set for every BuzaiKind, including values outside 1 to 6
            ' that match no Case and leave every other field untouched by this constructor.
            TblID = 0
            TableNo = 0
            Kind = BuzaiKind
            Select Case BuzaiKind
                ' Each of the six cases assigns the full set of fields, so a default meant for all
                ' kinds must be changed in every Case block.
                Case 1      '柱
                    ' All six kinds share the same B, S and N text settings: size 2.0, spacing 2.0
                    ' and ratio 100.0.
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    ' TagStyle1 is 1 for kinds 1, 2, 3 and 6, and 2 for kinds 4 and 5; TagStyle2
                    ' is 0 in every case.
                    TagStyle1 = 1
                    TagStyle2 = 0
                    ' TagStyleSunpo is 0.3 only for kind 1; kinds 2 to 6 set it to 0.0.
                    TagStyleSunpo = 0.3
                    ItemType1 = 0
                    ItemType2 = 0
                    ' ItemType2 and ItemOnOff1 are 0 in all six cases.
                    ItemOnOff1 = 0
                    ' Kinds 1, 2, 4 and 5 use lengths 5 and 8. Kinds 3 and 6 put 13 into
                    ' TagLength1 and 0 into TagLength2, the same sum as 5 + 8.
                    TagLength1 = 5
                    TagLength2 = 8
                    ' Kinds 1 and 2 set all four heights to 3.25. Kinds 3, 4 and 5 zero Height4,
                    ' and kind 6 zeroes all four.
                    Height1 = 3.25
                    Height2 = 3.25
                    Height3 = 3.25
                    Height4 = 3.25
                    ' Indents of 1.0 and 5.0 are shared by kinds 1, 2, 3 and 6; kinds 4 and 5 set
                    ' both to 0.0.
                    IndentSize1 = 1.0
                    IndentSize2 = 5.0
                    ' Pos1 is 0 for kinds 1 to 5 and 1 only for kind 6; Pos2 is 0 in every case.
                    Pos1 = 0
                    Pos2 = 0
                ' Beam defaults match the column case except in two fields: TagStyleSunpo drops to
                ' 0.0, and ItemType1 becomes 1, the only Case that sets it to a non-zero value.
                Case 2      '梁
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    TagStyle1 = 1
                    TagStyle2 = 0
                    TagStyleSunpo = 0.0
                    ItemType1 = 1
                    ItemType2 = 0
                    ItemOnOff1 = 0
                    TagLength1 = 5
                    TagLength2 = 8
                    Height1 = 3.25
                    Height2 = 3.25
                    Height3 = 3.25
                    Height4 = 3.25
                    IndentSize1 = 1.0
                    IndentSize2 = 5.0
                    Pos1 = 0
                    Pos2 = 0
                ' Wall defaults use a single TagLength1 of 13 with TagLength2 at 0, and zero
                ' Height4 so only three heights carry 3.25.
                Case 3      '壁
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    TagStyle1 = 1
                    TagStyle2 = 0
                    TagStyleSunpo = 0.0
                    ItemType1 = 0
                    ItemType2 = 0
                    ItemOnOff1 = 0
                    TagLength1 = 13
                    TagLength2 = 0
                    Height1 = 3.25
                    Height2 = 3.25
                    Height3 = 3.25
                    Height4 = 0.0
                    IndentSize1 = 1.0
                    IndentSize2 = 5.0
                    Pos1 = 0
                    Pos2 = 0
                ' General slab defaults are the only ones, together with kind 5, to use TagStyle1
                ' = 2 and to set both indents to 0.0.
                Case 4      '床一般
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    TagStyle1 = 2
                    TagStyle2 = 0
                    TagStyleSunpo = 0.0
                    ItemType1 = 0
                    ItemType2 = 0
                    ItemOnOff1 = 0
                    TagLength1 = 5
                    TagLength2 = 8
                    Height1 = 3.25
                    Height2 = 3.25
                    Height3 = 3.25
                    Height4 = 0.0
                    IndentSize1 = 0.0
                    IndentSize2 = 0.0
                    Pos1 = 0
                    Pos2 = 0
                ' These are exactly the values of kind 4, so the two kinds can be told apart only
                ' by Kind.
                Case 5      '床耐圧
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    TagStyle1 = 2
                    TagStyle2 = 0
                    TagStyleSunpo = 0.0
                    ItemType1 = 0
                    ItemType2 = 0
                    ItemOnOff1 = 0
                    TagLength1 = 5
                    TagLength2 = 8
                    Height1 = 3.25
                    Height2 = 3.25
                    Height3 = 3.25
                    Height4 = 0.0
                    IndentSize1 = 0.0
                    IndentSize2 = 0.0
                    Pos1 = 0
                    Pos2 = 0
                ' Opening defaults take the wall lengths of 13 and 0, but every height is 0.0 and
                ' Pos1 is 1.
                Case 6      '開口
                    MojiSizeB = 2.0
                    MojiSizeBspace = 2.0
                    MojiSizeBratio = 100.0
                    MojiSizeS = 2.0
                    MojiSizeSspace = 2.0
                    MojiSizeSratio = 100.0
                    MojiSizeN = 2.0
                    MojiSizeNspace = 2.0
                    MojiSizeNratio = 100.0
                    TagStyle1 = 1
                    TagStyle2 = 0
                    TagStyleSunpo = 0.0
                    ItemType1 = 0
                    ItemType2 = 0
                    ItemOnOff1 = 0
                    TagLength1 = 13
                    TagLength2 = 0
                    Height1 = 0.0
                    Height2 = 0.0
                    Height3 = 0.0
                    Height4 = 0.0
                    IndentSize1 = 1.0
                    IndentSize2 = 5.0
                    Pos1 = 1
                    Pos2 = 0
            End Select
        End Sub
        ''' <summary>
        ''' データの複製作成
        ''' </summary>
        ''' <returns></returns>
        Public Function Clone() As ScadTagStxStructure
            'メンバーを複製してコピー作成
            Clone = CType(Me.MemberwiseClone(), GarroLor.FileFormat.ScadTagStxStructure)
        End Function
    End Class

    ''' <summary>
    ''' 帳票出力書式データ（Scad用・Tag定義）
    ''' </summary>
    <Serializable()>
    Public Class ScadTagDefxStructure
        ''' <summary>
        ''' TblID and ID start at zero and the constructor gives them no other value.
        ''' </summary>
        Public TblID As Integer 'テーブルID
        Public ID As Integer
        ''' <summary>
        ''' An upper bound of 64 gives 65 slots, but index 0 is never assigned here and stays
        ''' Nothing, so code reading the rows must allow for it or start at 1. Each group has one
        ''' header row, then INPUT, LINE, ARC or CIRCLE rows named in field 7, and every row splits
        ''' into 17 comma-separated fields.
        ''' </summary>
        Public ParamCsv(64) As String
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
            TblID = 0
            ID = 0
            'KISO,基礎,171,,,,KISO,一般の基礎記号,,,CONTINUOUS,,,0.00000,0.00000,16.00000,6.50000
            ParamCsv(1) = "KISO,基礎,171,,,,KISO,一般の基礎記号,,,CONTINUOUS,,,0.00000,0.00000,16.00000,6.50000"
            ' In an INPUT row, field 3 holds a numeric code, field 8 a label, then come 2.0, 0.8,
            ' a Japanese name, 1 and 2, and finally the same x,y pair twice in fields 14 to 17.
            ' Here the slot at (3, 3.25) is the centre of the left cell spanning x 0 to 6, and the
            ' slots at (11, 4.875) and (11, 1.625) are the centres of the upper and lower halves
            ' of the 6 to 16 cell.
            ParamCsv(2) = ",,1001,,,,INPUT,基礎符号,2.0,0.8,施工記号文字,1,2,3.00000,3.25000,3.00000,3.25000"
            ParamCsv(3) = ",,1004,,,,INPUT,FLから基礎上端までの寸法,2.0,0.8,施工記号文字,1,2,11.00000,4.87500,11.00000,4.87500"
            ParamCsv(4) = ",,1005,,,,INPUT,基礎成,2.0,0.8,施工記号文字,1,2,11.00000,1.62500,11.00000,1.62500"
            ' LINE rows keep x1,y1,x2,y2 in fields 14 to 17. These six draw the 16 by 6.5 frame:
            ' edges at y 0 and 6.5, verticals at x 0, 6 and 16, and a line at y 3.25 that runs
            ' only from x 6 to 16. That line splits the right cell into two rows while the left
            ' cell stays whole.
            ParamCsv(5) = ",,,,,,LINE,,,,,,,0.00000,0.00000,16.00000,0.00000"
            ParamCsv(6) = ",,,,,,LINE,,,,,,,6.00000,3.25000,16.00000,3.25000"
            ParamCsv(7) = ",,,,,,LINE,,,,,,,0.00000,6.50000,16.00000,6.50000"
            ParamCsv(8) = ",,,,,,LINE,,,,,,,0.00000,0.00000,0.00000,6.50000"
            ParamCsv(9) = ",,,,,,LINE,,,,,,,6.00000,0.00000,6.00000,6.50000"
            ParamCsv(10) = ",,,,,,LINE,,,,,,,16.00000,0.00000,16.00000,6.50000"
            ' An all-empty row of 17 fields closes each group. The last group, ending at index 64,
            ' has none because the array ends there.
            ParamCsv(11) = ",,,,,,,,,,,,,,,,"
            'HARI-1,梁,8,,,,HARI,一般の梁記号,,,CONTINUOUS,,,0.00000,0.00000,26.00000,9.75000
            ParamCsv(12) = "HARI-1,梁,8,,,,HARI,一般の梁記号,,,CONTINUOUS,,,0.00000,0.00000,26.00000,9.75000"
            ' The HARI-1 frame is 26 by 9.75, split into bands of 3.25, so the slot y values
            ' 1.625, 4.875 and 8.125 are the band centres. The slots at x 5 and 18 share the
            ' middle band, centred in the 0 to 10 and 10 to 26 spans on either side of the divider
            ' at x 10. The slots at x 13 sit at the frame centre in the top and bottom bands.
            ParamCsv(13) = ",,2015,,,,INPUT,梁符号,2.0,0.8,施工記号文字,1,2,5.00000,4.87500,5.00000,4.87500"
            ParamCsv(14) = ",,2002,,,,INPUT,FLから梁天端までの寸法,2.0,0.8,施工記号文字,1,2,18.00000,4.87500,18.00000,4.87500"
            ParamCsv(15) = ",,2016,,,,INPUT,左増打+(梁幅)+右増打,2.0,0.8,施工記号文字,1,2,13.00000,8.12500,13.00000,8.12500"
            ParamCsv(16) = ",,2017,,,,INPUT,上増打+(梁成)+下増打,2.0,0.8,施工記号文字,1,2,13.00000,1.62500,13.00000,1.62500"
            ' ARC rows keep the radius in field 9, the centre in fields 14 and 15, and two angles
            ' in fields 16 and 17. A radius of 4.875 is half the 9.75 height, so arcs centred at x
            ' 4.875 and 21.125 (26 - 4.875) close both ends. The straight edges from x 4.875 to
            ' 21.125 at y 0 and 9.75 join them into one rounded outline.
            ParamCsv(17) = ",,,,,,ARC,,4.87500,,,,,4.87500,4.87500,90.00000,270.00000"
            ParamCsv(18) = ",,,,,,ARC,,4.87500,,,,,21.12500,4.87500,270.00000,90.00000"
            ParamCsv(19) = ",,,,,,LINE,,,,,,,4.87500,0.00000,21.12500,0.00000"
            ParamCsv(20) = ",,,,,,LINE,,,,,,,4.87500,9.75000,21.12500,9.75000"
            ParamCsv(21) = ",,,,,,LINE,,,,,,,10.00000,3.25000,10.00000,6.50000"
            ' Band lines stop where they meet the end arcs. At y 3.25 the offset from the arc
            ' centre is 4.875 - 3.25 = 1.625, so the half-chord is sqrt(4.875² - 1.625²) =
            ' sqrt(21.125) ≈ 4.59619. That gives ends at x 4.875 - 4.59619 = 0.27881 and 21.125 +
            ' 4.59619 = 25.72119. Any change to the frame size means recomputing these ends.
            ParamCsv(22) = ",,,,,,LINE,,,,,,,0.27881,3.25000,25.72119,3.25000"
            ParamCsv(23) = ",,,,,,LINE,,,,,,,0.27881,6.50000,25.72119,6.50000"
            ParamCsv(24) = ",,,,,,,,,,,,,,,,"
            'HARI-2,梁,8,,,,HARIS,一般の梁記号,,,CONTINUOUS,,,0.00000,0.00000,26.00000,9.75000
            ParamCsv(25) = "HARI-2,梁,8,,,,HARIS,一般の梁記号,,,CONTINUOUS,,,0.00000,0.00000,26.00000,9.75000"
            ' HARI-2 reuses the rounded 26 by 9.75 outline and both band lines of HARI-1 but has
            ' no divider at x 10. All three slots therefore sit at the centre x 13, one per band.
            ParamCsv(26) = ",,3002,,,,INPUT,梁符号,2.0,0.8,施工記号文字,1,2,13.00000,4.87500,13.00000,4.87500"
            ParamCsv(27) = ",,3003,,,,INPUT,FLから梁天端までの寸法,2.0,0.8,施工記号文字,1,2,13.00000,8.12500,13.00000,8.12500"
            ParamCsv(28) = ",,3004,,,,INPUT,H×W,2.0,0.8,施工記号文字,1,2,13.00000,1.62500,13.00000,1.62500"
            ParamCsv(29) = ",,,,,,ARC,,4.87500,,,,,4.87500,4.87500,90.00000,270.00000"
            ParamCsv(30) = ",,,,,,ARC,,4.87500,,,,,21.12500,4.87500,270.00000,90.00000"
            ParamCsv(31) = ",,,,,,LINE,,,,,,,4.87500,0.00000,21.12500,0.00000"
            ParamCsv(32) = ",,,,,,LINE,,,,,,,4.87500,9.75000,21.12500,9.75000"
            ParamCsv(33) = ",,,,,,LINE,,,,,,,0.27881,3.25000,25.72119,3.25000"
            ParamCsv(34) = ",,,,,,LINE,,,,,,,0.27881,6.50000,25.72119,6.50000"
            ParamCsv(35) = ",,,,,,,,,,,,,,,,"
            'SLAB-1,床,121,,,,SLAB,一般の床記号,,,CONTINUOUS,,,0.00000,0.00000,10.00000,6.50000
            ParamCsv(36) = "SLAB-1,床,121,,,,SLAB,一般の床記号,,,CONTINUOUS,,,0.00000,0.00000,10.00000,6.50000"
            ' The slab frame is 26 wide and 6.5 high, with a left cell 10 wide. The code slot at
            ' (5, 3.25) is the centre of that left cell. The other two slots sit at x 18, the
            ' centre of the 10 to 26 cell, in its upper and lower halves.
            ParamCsv(37) = ",,4001,,,,INPUT,スラブ符号,2.0,0.8,施工記号文字,1,2,5.00000,3.25000,5.00000,3.25000"
            ParamCsv(38) = ",,4006,,,,INPUT,スラブ天端,2.0,0.8,施工記号文字,1,2,18.00000,4.87500,18.00000,4.87500"
            ParamCsv(39) = ",,4007,,,,INPUT,スラブ厚,2.0,0.8,施工記号文字,1,2,18.00000,1.62500,18.00000,1.62500"
            ' These six lines mirror the foundation frame but are stretched to x 26, with the
            ' inner vertical at x 10. The half-height line again starts at the inner vertical, so
            ' the left cell stays one row.
            ParamCsv(40) = ",,,,,,LINE,,,,,,,0.00000,0.00000,26.00000,0.00000"
            ParamCsv(41) = ",,,,,,LINE,,,,,,,10.00000,3.25000,26.00000,3.25000"
            ParamCsv(42) = ",,,,,,LINE,,,,,,,0.00000,6.50000,26.00000,6.50000"
            ParamCsv(43) = ",,,,,,LINE,,,,,,,0.00000,0.00000,0.00000,6.50000"
            ParamCsv(44) = ",,,,,,LINE,,,,,,,10.00000,0.00000,10.00000,6.50000"
            ParamCsv(45) = ",,,,,,LINE,,,,,,,26.00000,0.00000,26.00000,6.50000"
            ParamCsv(46) = ",,,,,,,,,,,,,,,,"
            'SLAB-2,床,122,,,,TEIBAN,底盤記号,,,CONTINUOUS,,,0.00000,0.00000,10.00000,6.50000
            ParamCsv(47) = "SLAB-2,床,122,,,,TEIBAN,底盤記号,,,CONTINUOUS,,,0.00000,0.00000,10.00000,6.50000"
            ' SLAB-2 repeats SLAB-1 row for row. Only the header row and the slot codes differ:
            ' 6001, 6006 and 6007 against 4001, 4006 and 4007.
            ParamCsv(48) = ",,6001,,,,INPUT,スラブ符号,2.0,0.8,施工記号文字,1,2,5.00000,3.25000,5.00000,3.25000"
            ParamCsv(49) = ",,6006,,,,INPUT,スラブ天端,2.0,0.8,施工記号文字,1,2,18.00000,4.87500,18.00000,4.87500"
            ParamCsv(50) = ",,6007,,,,INPUT,スラブ厚,2.0,0.8,施工記号文字,1,2,18.00000,1.62500,18.00000,1.62500"
            ParamCsv(51) = ",,,,,,LINE,,,,,,,0.00000,0.00000,26.00000,0.00000"
            ParamCsv(52) = ",,,,,,LINE,,,,,,,10.00000,3.25000,26.00000,3.25000"
            ParamCsv(53) = ",,,,,,LINE,,,,,,,0.00000,6.50000,26.00000,6.50000"
            ParamCsv(54) = ",,,,,,LINE,,,,,,,0.00000,0.00000,0.00000,6.50000"
            ParamCsv(55) = ",,,,,,LINE,,,,,,,10.00000,0.00000,10.00000,6.50000"
            ParamCsv(56) = ",,,,,,LINE,,,,,,,26.00000,0.00000,26.00000,6.50000"
            ParamCsv(57) = ",,,,,,,,,,,,,,,,"
            'KAIKO,壁開口,150,,,,KAIKO,壁開口,,,CONTINUOUS,,,0.00000,0.00000,26.00000,26.00000
            ParamCsv(58) = "KAIKO,壁開口,150,,,,KAIKO,壁開口,,,CONTINUOUS,,,0.00000,0.00000,26.00000,26.00000"
            ' KAIKO is a 26 by 26 box holding a circle of radius 13 centred at (13, 13). The three
            ' slots share x 13 and sit at y 4.33333, 13 and 21.66667, the centres of thirds of 26
            ' (26 / 6 times 1, 3 and 5).
            ParamCsv(59) = ",,7001,,,,INPUT,建具記号,2.0,0.8,施工記号文字,1,2,13.00000,13.00000,13.00000,13.00000"
            ParamCsv(60) = ",,7004,,,,INPUT,FLから開口下端までの寸法,2.0,0.8,施工記号文字,1,2,13.00000,4.33333,13.00000,4.33333"
            ParamCsv(61) = ",,7003,,,,INPUT,開口高さ,2.0,0.8,施工記号文字,1,2,13.00000,21.66667,13.00000,21.66667"
            ' CIRCLE uses field 9 for the radius and fields 14 and 15 for the centre; fields 16
            ' and 17 are 0.0.
            ParamCsv(62) = ",,,,,,CIRCLE,,13.00000,,,,,13.00000,13.00000,0.0,0.0"
            ' The lines at y 8.66667 and 17.33333 (26 / 3 and 2 × 26 / 3) are clipped to the
            ' circle. Their offset from the centre is 13 - 8.66667 = 4.33333, so the half-chord is
            ' sqrt(13² - 4.33333²) ≈ 12.25652. Each line therefore runs from 13 - 12.25652 =
            ' 0.74348 to 25.25652.
            ParamCsv(63) = ",,,,,,LINE,,,,,,,0.74348,8.66667,25.25652,8.66667"
            ParamCsv(64) = ",,,,,,LINE,,,,,,,0.74348,17.33333,25.25652,17.33333"
        End Sub
        ''' <summary>
        ''' データの複製作成
        ''' </summary>
        ''' <returns></returns>
        Public Function Clone() As ScadTagDefxStructure
            'メンバーを複製してコピー作成
            Clone = CType(Me.MemberwiseClone(), GarroLor.FileFormat.ScadTagDefxStructure)
            '配列は別インスタンスにする
            If ParamCsv IsNot Nothing Then
                ' MemberwiseClone alone would leave both objects sharing one ParamCsv array, so a
                ' new array is made here. It holds the same string references, and since strings
                ' are immutable, assigning a row in the copy leaves the source table as it was.
                ' The Nothing check covers a caller that cleared the public field.
                Clone.ParamCsv = CType(ParamCsv.Clone(), String())
            End If
        End Function
    End Class

    <Serializable()>
    Partial Public Class ScadDwJyokenxStructure
        ''' <summary>
        ''' Unlike ScadTagDefxStructure, this class keeps no array: each of the 153 parameters is
        ''' its own public field, so callers address them by name. Adding or removing one changes
        ''' the set of fields that the Serializable attribute exposes to serialization.
        ''' </summary>
        Public TblID As Integer 'テーブルID
        ''' <summary>
        ''' ZumenKind starts at 0, like TblID, and nothing here assigns any other value.
        ''' </summary>
        Public ZumenKind As Integer
        Public Param001 As String
        Public Param002 As String
        Public Param003 As String
        Public Param004 As String
        Public Param005 As String
        Public Param006 As String
        Public Param007 As String
        Public Param008 As String
        Public Param009 As String
        Public Param010 As String
        Public Param011 As String
        Public Param012 As String
        Public Param013 As String
        Public Param014 As String
        Public Param015 As String
        Public Param016 As String
        Public Param017 As String
        Public Param018 As String
        Public Param019 As String
        Public Param020 As String
        Public Param021 As String
        Public Param022 As String
        Public Param023 As String
        Public Param024 As String
        Public Param025 As String
        Public Param026 As String
        Public Param027 As String
        Public Param028 As String
        Public Param029 As String
        Public Param030 As String
        Public Param031 As String
        Public Param032 As String
        Public Param033 As String
        Public Param034 As String
        Public Param035 As String
        Public Param036 As String
        Public Param037 As String
        Public Param038 As String
        Public Param039 As String
        Public Param040 As String
        Public Param041 As String
        Public Param042 As String
        Public Param043 As String
        Public Param044 As String
        Public Param045 As String
        Public Param046 As String
        Public Param047 As String
        Public Param048 As String
        Public Param049 As String
        Public Param050 As String
        Public Param051 As String
        Public Param052 As String
        Public Param053 As String
        Public Param054 As String
        Public Param055 As String
        Public Param056 As String
        Public Param057 As String
        Public Param058 As String
        Public Param059 As String
        Public Param060 As String
        Public Param061 As String
        Public Param062 As String
        Public Param063 As String
        Public Param064 As String
        Public Param065 As String
        Public Param066 As String
        Public Param067 As String
        Public Param068 As String
        Public Param069 As String
        Public Param070 As String
        Public Param071 As String
        Public Param072 As String
        Public Param073 As String
        Public Param074 As String
        Public Param075 As String
        Public Param076 As String
        Public Param077 As String
        Public Param078 As String
        Public Param079 As String
        Public Param080 As String
        Public Param081 As String
        Public Param082 As String
        Public Param083 As String
        Public Param084 As String
        Public Param085 As String
        Public Param086 As String
        Public Param087 As String
        Public Param088 As String
        Public Param089 As String
        Public Param090 As String
        Public Param091 As String
        Public Param092 As String
        Public Param093 As String
        Public Param094 As String
        Public Param095 As String
        Public Param096 As String
        Public Param097 As String
        Public Param098 As String
        Public Param099 As String
        Public Param100 As String
        Public Param101 As String
        Public Param102 As String
        Public Param103 As String
        Public Param104 As String
        Public Param105 As String
        Public Param106 As String
        Public Param107 As String
        Public Param108 As String
        Public Param109 As String
        Public Param110 As String
        Public Param111 As String
        Public Param112 As String
        Public Param113 As String
        Public Param114 As String
        Public Param115 As String
        Public Param116 As String
        Public Param117 As String
        Public Param118 As String
        Public Param119 As String
        Public Param120 As String
        Public Param121 As String
        Public Param122 As String
        Public Param123 As String
        Public Param124 As String
        Public Param125 As String
        Public Param126 As String
        Public Param127 As String
        Public Param128 As String
        Public Param129 As String
        Public Param130 As String
        Public Param131 As String
        Public Param132 As String
        Public Param133 As String
        Public Param134 As String
        Public Param135 As String
        Public Param136 As String
        Public Param137 As String
        Public Param138 As String
        Public Param139 As String
        Public Param140 As String
        Public Param141 As String
        Public Param142 As String
        Public Param143 As String
        Public Param144 As String
        Public Param145 As String
        Public Param146 As String
        Public Param147 As String
        Public Param148 As String
        Public Param149 As String
        Public Param150 As String
        Public Param151 As String
        Public Param152 As String
        Public Param153 As String
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
            ' Each of the 153 parameters is set to an empty string rather than left as Nothing.
            ' Code reading a fresh instance can therefore call string members on any ParamNNN
            ' without a null check. This class defines no Clone, so callers needing a copy cannot
            ' rely on one from here.
            TblID = 0
            ZumenKind = 0
            Param001 = ""
            Param002 = ""
            Param003 = ""
            Param004 = ""
            Param005 = ""
            Param006 = ""
            Param007 = ""
            Param008 = ""
            Param009 = ""
            Param010 = ""
            Param011 = ""
            Param012 = ""
            Param013 = ""
            Param014 = ""
            Param015 = ""
            Param016 = ""
            Param017 = ""
            Param018 = ""
            Param019 = ""
            Param020 = ""
            Param021 = ""
            Param022 = ""
            Param023 = ""
            Param024 = ""
            Param025 = ""
            Param026 = ""
            Param027 = ""
            Param028 = ""
            Param029 = ""
            Param030 = ""
            Param031 = ""
            Param032 = ""
            Param033 = ""
            Param034 = ""
            Param035 = ""
            Param036 = ""
            Param037 = ""
            Param038 = ""
            Param039 = ""
            Param040 = ""
            Param041 = ""
            Param042 = ""
            Param043 = ""
            Param044 = ""
            Param045 = ""
            Param046 = ""
            Param047 = ""
            Param048 = ""
            Param049 = ""
            Param050 = ""
            Param051 = ""
            Param052 = ""
            Param053 = ""
            Param054 = ""
            Param055 = ""
            Param056 = ""
            Param057 = ""
            Param058 = ""
            Param059 = ""
            Param060 = ""
            Param061 = ""
            Param062 = ""
            Param063 = ""
            Param064 = ""
            Param065 = ""
            Param066 = ""
            Param067 = ""
            Param068 = ""
            Param069 = ""
            Param070 = ""
            Param071 = ""
            Param072 = ""
            Param073 = ""
            Param074 = ""
            Param075 = ""
            Param076 = ""
            Param077 = ""
            Param078 = ""
            Param079 = ""
            Param080 = ""
            Param081 = ""
            Param082 = ""
            Param083 = ""
            Param084 = ""
            Param085 = ""
            Param086 = ""
            Param087 = ""
            Param088 = ""
            Param089 = ""
            Param090 = ""
            Param091 = ""
            Param092 = ""
            Param093 = ""
            Param094 = ""
            Param095 = ""
            Param096 = ""
            Param097 = ""
            Param098 = ""
            Param099 = ""
            Param100 = ""
            Param101 = ""
            Param102 = ""
            Param103 = ""
            Param104 = ""
            Param105 = ""
            Param106 = ""
            Param107 = ""
            Param108 = ""
            Param109 = ""
            Param110 = ""
            Param111 = ""
            Param112 = ""
            Param113 = ""
            Param114 = ""
            Param115 = ""
            Param116 = ""
            Param117 = ""
            Param118 = ""
            Param119 = ""
            Param120 = ""
            Param121 = ""
            Param122 = ""
            Param123 = ""
            Param124 = ""
            Param125 = ""
            Param126 = ""
            Param127 = ""
            Param128 = ""
            Param129 = ""
            Param130 = ""
            Param131 = ""
            Param132 = ""
            Param133 = ""
            Param134 = ""
            Param135 = ""
            Param136 = ""
            Param137 = ""
            Param138 = ""
            Param139 = ""
            Param140 = ""
            Param141 = ""
            Param142 = ""
            Param143 = ""
            Param144 = ""
            Param145 = ""
            Param146 = ""
            Param147 = ""
            Param148 = ""
            Param149 = ""
            Param150 = ""
            Param151 = ""
            Param152 = ""
            Param153 = ""
        End Sub
    End Class

End Class
End Namespace
