' Holds the settings records used to lay out printed list drawings: paper size and margins, plus
' frame sizes, item captions, visibility flags and item orders for the foundation, pile, column
' and beam lists, and a circle record with centre, radius and start and end rotations.
' EstZumenCtrlxStructure ties the records together: it carries a table id, name, use flag and
' version, and owns one freshly built instance of each list record. The constructors fill in
' default values, so a new object can be used without further setup. Each Clone makes an
' independent copy by serializing the object into a memory stream and reading it back, and because
' BinaryFormatter walks the whole object graph, cloning the control record also copies every list
' record it owns.
Option Explicit On

Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text.Encoding

Namespace GarroLor
Partial Public Class FileFormat

    ''' <summary>
    ''' 印刷位置の決定方法　四隅(中心)タイプ[枠ありタイプのみ]----------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EstTmarkCirclexStructure
        ''' <summary>
        ''' Builds a circle from centre (xc, yc) and radius rad with both rotations zeroed; for
        ''' example New(10, 20, 5) gives Cx = 10, Cy = 20, Radius = 5, RotS = 0, RotE = 0, the same
        ''' state as the five-argument form called with rs = 0 and re = 0.
        ''' </summary>
        Public Sub New(ByVal xc As Double, ByVal yc As Double, ByVal rad As Double)
            Cx = xc
            Cy = yc
            Radius = rad
            RotS = 0
            RotE = 0
        End Sub
        ''' <summary>
        ''' Stores the start and end rotations exactly as passed; no range check or ordering is
        ''' applied, so rs may be larger than re or outside any single turn.
        ''' </summary>
        Public Sub New(ByVal xc As Double, ByVal yc As Double, ByVal rad As Double, ByVal rs As Double, ByVal re As Double)
            Cx = xc
            Cy = yc
            Radius = rad
            RotS = rs
            RotE = re
        End Sub
        ''' <summary>
        ''' Returns a deep copy by round-tripping Me through BinaryFormatter in memory, so the
        ''' result shares no object references with the original. The Using block disposes the
        ''' stream whether the copy succeeds or throws; if any field in the graph holds a type that
        ''' cannot be serialized, Serialize throws and no copy is produced.
        ''' </summary>
        Public Function Clone() As EstTmarkCirclexStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                ' Serialize leaves the position at the end of the written bytes; without rewinding
                ' to 0, Deserialize would begin reading past the data and fail.
                stream.Position = 0
                ' Deserialize returns Object, so DirectCast restores the concrete type; assigning
                ' to the function name sets the return value, which survives the disposal of the
                ' stream at End Using.
                Clone = DirectCast(bf.Deserialize(stream), EstTmarkCirclexStructure)
            End Using
        End Function
    End Class

#Region "リスト図の出力様式"

    ''' <summary>
    ''' 用紙サイズタイプ　　　A、B　版----------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstPaperxStructure

        Public PaperLandscape As Boolean    '用紙の向き(True = 横 / False = 縦)
        ''' <summary>
        ''' The size type code is stored apart from the explicit width and height below; the
        ''' constructor sets each on its own, and nothing in this class keeps the code and the
        ''' dimensions in step.
        ''' </summary>
        Public PaperSizeType As Integer    '用紙タイプ
        ''' <summary>
        ''' Width and height are stored for the current orientation: the default landscape sheet has
        ''' width 420 larger than height 297, and changing PaperLandscape alone does not swap these
        ''' two values here.
        ''' </summary>
        Public PaperSizeW As Integer    '用紙サイズ(幅)
        Public PaperSizeH As Integer    '用紙サイズ(高さ)
        ''' <summary>
        ''' The four margins are independent integers, so uneven margins are allowed; the
        ''' constructor sets each to 20.
        ''' </summary>
        Public PaperMarginU As Integer    '用紙余白(上)
        Public PaperMarginD As Integer    '用紙余白(下)
        Public PaperMarginL As Integer    '用紙余白(左)
        Public PaperMarginR As Integer    '用紙余白(右)
        '左右(上下)揃えるか？
        Public PaperAlignmentH As Boolean
        ''' <summary>
        ''' PaperAlignmentH, declared just above, and PaperAlignmentV are separate switches for the
        ''' two directions; both start as False.
        ''' </summary>
        Public PaperAlignmentV As Boolean

        ''' <summary>
        ''' Defaults describe a landscape A3 sheet (ISO 216, 420 by 297 millimetres) with a margin
        ''' of 20 on every side and no alignment in either direction.
        ''' </summary>
        Public Sub New()
            PaperLandscape = True
            PaperSizeType = 5
            PaperSizeW = 420    'A3
            PaperSizeH = 297    'A3
            PaperMarginU = 20
            PaperMarginD = 20
            PaperMarginL = 20
            PaperMarginR = 20
            PaperAlignmentH = False
            PaperAlignmentV = False
        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip in memory; rewinding the stream between
        ''' Serialize and Deserialize is what lets the bytes be read back.
        ''' </summary>
        Public Function Clone() As EstPaperxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstPaperxStructure)
            End Using
        End Function
    End Class

    '''<summary>各リスト図面の設定値をまとめるCLASS</summary>
    <Serializable()> _
    Public Class EstZumenCtrlxStructure
        ''' <summary>
        ''' TblID, TableName, UseFlag and TableVersion identify the table this record describes; the
        ''' parameterless constructor sets them to 0, empty strings and 0.
        ''' </summary>
        Public TblID As Integer
        Public TableName As String
        Public UseFlag As String
        Public TableVersion As Integer
        ''' <summary>
        ''' Each list record is created by a field initializer, which runs before either constructor
        ''' body, so every instance gets its own separate records holding their constructor defaults
        ''' and none of them starts as Nothing.
        ''' </summary>
        Public Common As New EstZumenCommonxStructure
        Public HariPosName As New EstZumenHariPosNamexStructure
        Public ListFFF As New EstZumenListFFFxStructure
        Public ListKUI As New EstZumenListKUIxStructure
        Public ListCCC As New EstZumenListCCCxStructure
        Public ListGGG As New EstZumenListGGGxStructure
        Public ListBRA As New EstZumenListBRAxStructure
        Public ListWWW As New EstZumenListWWWxStructure
        Public ListWW2 As New EstZumenListWW2xStructure
        Public ListBWW As New EstZumenListBWWxStructure
        Public ListCJJ As New EstZumenListCJJxStructure
        Public ListGJJ As New EstZumenListGJJxStructure
        Public ListSSS As New EstZumenListSSSxStructure
        Public TekName As New EstZumenTekkinNamexStructure
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            TableVersion = 0
        End Sub
        ''' <summary>
        ''' TblVer is optional and defaults to 0, so New(3, name, flag) leaves TableVersion at 0
        ''' just as the parameterless constructor does; the name and flag strings are stored as
        ''' given without checks.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String, Optional ByVal TblVer As Integer = 0)
            TblID = no
            TableName = TblName
            UseFlag = use
            TableVersion = TblVer
        End Sub
        ''' <summary>
        ''' Serializing the control record also serializes every record it references, so the clone
        ''' gets its own Common, HariPosName, list records and TekName; changing a list setting on
        ''' the clone leaves the original untouched.
        ''' </summary>
        Public Function Clone() As EstZumenCtrlxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenCtrlxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図共通設定----------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstZumenCommonxStructure

        ''' <summary>
        ''' On/off settings in this class are Integers rather than Booleans; the defaults below use
        ''' 1 for on and 0 for off.
        ''' </summary>
        Public TitleOnOff As Integer    'タイトル表示
        Public TitleHeight As Double    'タイトル高さ
        Public TitleAki As Double    'タイトルの空き(縦比可変)
        Public TitleScaleAki As Double    '上段尺度の空き(横比可変)
        Public SunpoAki As Double    '縮尺寸の空き(高さ比例)
        Public SunpoLength As Double    '縮尺寸の寸法
        Public SunpoSpace As Double    '縮尺寸と文字準備(比例)
        Public TumeOnOff As Integer ' つめ表示のON-OFF
        Public ListFormHOOP As Integer  'リスト用紙タイプ(縦)帯筋
        Public ListFormSTP As Integer  'リスト用紙タイプ(縦)貫通部補強
        Public BDsepOnOff As Integer    '部材リスト用紙(横)基礎とスラブを別表示するフラグ
        ''' <summary>
        ''' KozaiMark1 to KozaiMark6 are six free-text marks with no fixed meaning in this class;
        ''' the constructor sets each to an empty string so they start as "" rather than Nothing.
        ''' </summary>
        Public KozaiMark1 As String
        Public KozaiMark2 As String
        Public KozaiMark3 As String
        Public KozaiMark4 As String
        Public KozaiMark5 As String
        Public KozaiMark6 As String

        ''' <summary>
        ''' Defaults: title shown at height 5 with spacing 5 and a scale gap of 10, scale bar length
        ''' 5 with gaps of 1, TumeOnOff off, vertical sheet types 11 for hoops and 5 for penetration
        ''' reinforcement, and foundation and slab drawn separately on the horizontal member sheet.
        ''' </summary>
        Public Sub New()
            TitleOnOff = 1
            TitleHeight = 5.0
            TitleAki = 5.0
            TitleScaleAki = 10.0
            SunpoAki = 1.0
            SunpoLength = 5
            SunpoSpace = 1.0
            TumeOnOff = 0
            ListFormHOOP = 11    'リスト用紙(縦)帯筋
            ListFormSTP = 5    'リスト用紙(縦)貫通部
            BDsepOnOff = 1
            KozaiMark1 = ""
            KozaiMark2 = ""
            KozaiMark3 = ""
            KozaiMark4 = ""
            KozaiMark5 = ""
            KozaiMark6 = ""

        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip; the six marks and all numeric settings
        ''' end up in a fresh object.
        ''' </summary>
        Public Function Clone() As EstZumenCommonxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenCommonxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図の各部材の端部の位置名（全断面,...） 初期表示名を格納する-----------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstZumenHariPosNamexStructure
        ''' <summary>
        ''' Each label holds the caption text drawn for a member position; the same text may sit in
        ''' several fields, for example 中央 in CenterLabel, Span3CenterLabel and MiddleLabel, so each
        ''' context can be renamed without affecting the others.
        ''' </summary>
        Public FullSectionLabel As String '全断面
        Public EndLabel As String '端部
        Public CenterLabel As String '中央
        Public LeftEndLabel As String '左端
        Public CenterRightLabel As String '中央・右端
        Public LeftCenterLabel As String '左端・中央
        Public RightEndLabel As String '右端
        Public CantiBase As String '片持梁 元端
        Public CantiTip As String '片持梁 先端
        Public Span3LeftLabel As String    '両持梁付着用 左端(/3）
        Public Span3CenterLabel As String    '両持梁付着用 中央(/3)
        Public Span3RightLabel As String    '両持梁付着用 右端(/3)
        Public OuterEndLabel As String '小梁用 外端
        Public MiddleLabel As String '小梁用 中央
        Public InnerEndLabel As String '小梁用 内端
        ''' <summary>
        ''' Integer selector limited by convention to the three values in the note; the constructor
        ''' sets 0.
        ''' </summary>
        Public Dan3TanbuType As Integer    '0:ダンパー図無  1:無  2:有 の3パターンを選択可

        Public Sub New()
            FullSectionLabel = "全断面"
            EndLabel = "端部"
            CenterLabel = "中央"
            LeftEndLabel = "左端"
            CenterRightLabel = "中央・右端"
            LeftCenterLabel = "左端・中央"
            RightEndLabel = "右端"
            CantiBase = "元端"
            CantiTip = "先端"
            Span3LeftLabel = "左端"
            Span3CenterLabel = "中央"
            Span3RightLabel = "右端"
            OuterEndLabel = "外端"
            MiddleLabel = "中央"
            InnerEndLabel = "内端"
            Dan3TanbuType = 0

        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip, so renaming a label on the copy does not
        ''' change the original captions.
        ''' </summary>
        Public Function Clone() As EstZumenHariPosNamexStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenHariPosNamexStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図　基礎リストの設定-----------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstZumenListFFFxStructure

        ''' <summary>
        ''' Frame switch for the foundation list; the constructor assigns 0 to it twice, at the
        ''' start and again before the display flags, so it ends at 0.
        ''' </summary>
        Public WakuOnOff As Integer

        Public Title As String     'リストのタイトル
        ''' <summary>
        ''' Section detail scale, default 50; the pile, column and beam lists use the same default.
        ''' </summary>
        Public Scale As Double     '部材断面詳細の尺度
        ''' <summary>
        ''' The top joint bar has a display flag, a diameter as text such as "D13" and a pitch; the
        ''' diameter stays a string, so it is not parsed or checked here.
        ''' </summary>
        Public TunagiOnOff As Integer   '上端接合筋の表示・非表示
        Public TunagiKEI As String      '上端接合筋径
        Public TunagiPitch As Double    '上端接合筋ピッチ
        ''' <summary>
        ''' Bars 0, 1 and 2 each repeat one pattern: a flag and length for the top bar, then a flag,
        ''' length, hook type and hook length for the bottom bar; top bars have no hook settings.
        ''' </summary>
        Public Kiso0UOnOff As Integer ' 0番上端筋
        Public Kiso0ULength As Double
        Public Kiso0DOnOff As Integer ' 0番下端筋
        Public Kiso0DLength As Double
        Public Kiso0DHookType As Integer
        Public Kiso0DHookLength As Double
        Public Kiso1UOnOff As Integer ' 1番上端筋
        Public Kiso1ULength As Double
        Public Kiso1DOnOff As Integer ' 1番下端筋
        Public Kiso1DLength As Double
        Public Kiso1DHookType As Integer
        Public Kiso1DHookLength As Double
        Public Kiso2UOnOff As Integer ' 2番上端筋
        Public Kiso2ULength As Double
        Public Kiso2DOnOff As Integer ' 2番下端筋
        Public Kiso2DLength As Double
        Public Kiso2DHookType As Integer
        Public Kiso2DHookLength As Double
        ''' <summary>
        ''' Display lengths for the foundation column, the extension and the pile stub; defaults are
        ''' 10, 100 and 20.
        ''' </summary>
        Public FoundColLength As Double  '基礎柱長さ
        Public FoundDeLength As Double   '移行ジェテ表示長さ
        Public KuiLength As Double       '杭表示長さ

        ''' <summary>
        ''' Width and height of the list frame cells; the five values are independent and none is
        ''' computed from another.
        ''' </summary>
        Public WakuWidth1 As Double     '符号枠の幅
        Public WakuWidth2 As Double     '断面枠の幅
        Public WakuHeight1 As Double    'タイトル枠の高さ
        Public WakuHeight2 As Double    'リスト表枠の高さ
        Public WakuHeight3 As Double    '補助鉄筋枠高さ

        Public ItemText1 As String   ' 符号
        Public ItemText2 As String   ' 断面
        Public ItemText3 As String   ' 平面
        Public ItemText4 As String   ' GL
        Public ItemText5 As String   ' 上端筋
        Public ItemText6 As String   ' 下端筋
        Public ItemText7 As String   '捨てコン
        Public ItemText8 As String   '砂利

        ''' <summary>
        ''' ComOnOff4 and the two DanOnOff flags default to 1, so the auxiliary bar frame and both
        ''' section views start visible.
        ''' </summary>
        Public ComOnOff4 As Integer   '補助鉄筋枠表示
        Public DanOnOff1 As Integer   '断面図表示
        Public DanOnOff2 As Integer   '断面図表示

        ''' <summary>
        ''' Defaults show the top joint bars as D13 at pitch 300 and every bar at top length 15 and
        ''' bottom length 20; bars 0 and 1 use hook type 0 with hook length 10, while bar 2 uses
        ''' hook type 1 with hook length 30.
        ''' </summary>
        Public Sub New()
            WakuOnOff = 0

            Title = "基礎リスト"
            Scale = 50
            TunagiOnOff = 1
            TunagiKEI = "D13"
            TunagiPitch = 300
            Kiso0UOnOff = 1
            Kiso0ULength = 15
            Kiso0DOnOff = 1
            Kiso0DLength = 20
            Kiso0DHookType = 0
            Kiso0DHookLength = 10
            Kiso1UOnOff = 1
            Kiso1ULength = 15
            Kiso1DOnOff = 1
            Kiso1DLength = 20
            Kiso1DHookType = 0
            Kiso1DHookLength = 10
            Kiso2UOnOff = 1
            Kiso2ULength = 15
            Kiso2DOnOff = 1
            Kiso2DLength = 20
            Kiso2DHookType = 1
            Kiso2DHookLength = 30
            FoundColLength = 10 '10cm
            FoundDeLength = 100
            KuiLength = 20

            ' Frame defaults: mark column 25 wide, section column 100 wide, title row 6 high, and
            ' the list and auxiliary bar rows 100 high each.
            WakuWidth1 = 25
            WakuWidth2 = 100
            WakuHeight1 = 6
            WakuHeight2 = 100
            WakuHeight3 = 100

            ItemText1 = "符　号"
            ItemText2 = "断　面"
            ItemText3 = "平　面"
            ItemText4 = "GL"
            ItemText5 = "上端筋"
            ItemText6 = "下端筋"
            ItemText7 = "捨てコン厚"
            ItemText8 = "敷砂利厚"

            WakuOnOff = 0
            ComOnOff4 = 1
            DanOnOff1 = 1
            DanOnOff2 = 1

        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip in memory.
        ''' </summary>
        Public Function Clone() As EstZumenListFFFxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenListFFFxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図　ＫＵＩリストの設定-----------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstZumenListKUIxStructure
        ''' <summary>
        ''' Pile list title and scale; defaults are 杭リスト and 50.
        ''' </summary>
        Public Title As String
        Public Scale As Double

        ''' <summary>
        ''' Three widths and three heights for the pile list frame; defaults are widths 25, 8 and 50
        ''' and heights 6, 50 and 6.
        ''' </summary>
        Public WakuWidth1 As Double     '符号枠の幅
        Public WakuWidth2 As Double     '断面枠の幅
        Public WakuWidth3 As Double     '鉄筋枠の幅
        Public WakuHeight1 As Double    'タイトル枠の高さ
        Public WakuHeight2 As Double    'リスト表枠の高さ
        Public WakuHeight3 As Double    '杭脚部表枠の高さ

        Public ItemText1 As String   ' 符号
        Public ItemText2 As String   ' 杭径
        Public ItemText3 As String   '施工径
        Public ItemText4 As String   ' 断面
        Public ItemText5 As String   ' 杭頭
        Public ItemText6 As String   ' 杭脚
        Public ItemText7 As String   ' 主筋
        Public ItemText8 As String   ' 帯筋

        ''' <summary>
        ''' Mark text put before the pile diameter; the constructor uses Φ, and any string may be
        ''' stored.
        ''' </summary>
        Public KuiKeiMark As String   ' 杭径マーク（Φ, |, Ｄ,φ, M）
        '杭表・杭頭部
        Public Waku1 As Integer       '枠の有り無し

        ''' <summary>
        ''' Item1 settings belong to the pile table and pile head. Item1OnOffN and Item1OrderN share
        ''' the suffixes 2 to 11, and the constructor gives the orders as rising integers starting
        ''' at 1.
        ''' </summary>
        Public Item1OnOff2 As Integer '杭径
        Public Item1OnOff3 As Integer '施工径
        Public Item1OnOff4 As Integer '断面
        Public Item1OnOff5 As Integer '杭頭
        Public Item1OnOff6 As Integer '杭脚
        Public Item1OnOff7 As Integer '主筋
        Public Item1OnOff8 As Integer '帯筋
        Public Item1OnOff9 As Integer '備考１
        Public Item1OnOff10 As Integer '備考２
        Public Item1OnOff11 As Integer '備考３
        Public Item1Order2 As Integer
        Public Item1Order3 As Integer
        Public Item1Order4 As Integer
        Public Item1Order5 As Integer
        Public Item1Order6 As Integer
        Public Item1Order7 As Integer
        Public Item1Order8 As Integer
        Public Item1Order9 As Integer
        Public Item1Order10 As Integer
        Public Item1Order11 As Integer
        ''' <summary>
        ''' Five remark captions, defaulting to 備考１ to 備考５; Item1 has flags for remarks 1 to 3
        ''' (suffixes 9 to 11), while Item2 has flags for remarks 1 to 5.
        ''' </summary>
        Public Item1Text2 As String
        Public Item1Text3 As String
        Public Item1Text4 As String
        Public Item1Text5 As String
        Public Item1Text6 As String

        '--------------------------------------------------
        '杭脚部
        Public Item2OnOff2 As Integer '杭径
        Public Item2OnOff3 As Integer '施工径
        Public Item2OnOff4 As Integer '断面
        Public Item2OnOff5 As Integer '杭頭
        Public Item2OnOff6 As Integer '杭脚
        Public Item2OnOff7 As Integer '主筋
        Public Item2OnOff8 As Integer '帯筋
        Public Item2OnOff9 As Integer '備考１
        Public Item2OnOff10 As Integer '備考２
        Public Item2OnOff11 As Integer '備考３
        Public Item2OnOff12 As Integer '備考４
        Public Item2OnOff13 As Integer '備考５
        ''' <summary>
        ''' Item2 adds suffixes 12 and 13 for remarks 4 and 5, whose orders default to 11 and 12, so
        ''' the pile foot table has two more items than the pile table.
        ''' </summary>
        Public Item2Order2 As Integer
        Public Item2Order3 As Integer
        Public Item2Order4 As Integer
        Public Item2Order5 As Integer
        Public Item2Order6 As Integer
        Public Item2Order7 As Integer
        Public Item2Order8 As Integer
        Public Item2Order9 As Integer
        Public Item2Order10 As Integer
        Public Item2Order11 As Integer
        Public Item2Order12 As Integer
        Public Item2Order13 As Integer
        Public Item2Text2 As String
        Public Item2Text3 As String
        Public Item2Text4 As String
        Public Item2Text5 As String
        Public Item2Text6 As String
        ''' <summary>
        ''' AutoCalcSize defaults to 0, so frame sizes are taken from the Waku fields as set.
        ''' </summary>
        Public AutoCalcSize As Integer '自動で枠の大きさ等の計算
        ''' <summary>
        ''' Selects the reference edge of the ground beam, with 0 for the top edge and 1 for the
        ''' bottom edge; the constructor picks 0.
        ''' </summary>
        Public DrawBottomType As Integer '0:地中梁の上端を基準にする　1:地中梁の下端を基準にする

        ''' <summary>
        ''' Defaults: the pile table has a frame; the pile table shows diameter, construction
        ''' diameter, section, head and foot but hides main bars, hoops and remarks, while the foot
        ''' table also shows main bars and hoops.
        ''' </summary>
        Public Sub New()
            Title = "杭リスト"
            Scale = 50
            WakuWidth1 = 25
            WakuWidth2 = 8
            WakuWidth3 = 50
            WakuHeight1 = 6
            WakuHeight2 = 50
            WakuHeight3 = 6


            ItemText1 = "杭符号"
            ItemText2 = "杭径"
            ItemText3 = "施工径"
            ItemText4 = "断面"
            ItemText5 = "杭頭"
            ItemText6 = "杭脚"
            ItemText7 = "主筋"
            ItemText8 = "帯筋"

            KuiKeiMark = "Φ"
            Waku1 = 1        '杭表の枠有り
            '-----------------------------------------------------------------
            Item1OnOff2 = 1        '杭径表示
            Item1OnOff3 = 1        '施工径表示
            Item1OnOff4 = 1        '断面表示
            Item1OnOff5 = 1        '杭頭表示
            Item1OnOff6 = 1        '杭脚表示
            Item1OnOff7 = 0        '主筋表示
            Item1OnOff8 = 0        '帯筋表示
            Item1OnOff9 = 0        '備考１表示
            Item1OnOff10 = 0        '備考２表示
            Item1OnOff11 = 0        '備考３表示

            Item1Order2 = 1
            Item1Order3 = 2
            Item1Order4 = 3
            Item1Order5 = 4
            Item1Order6 = 5
            Item1Order7 = 6
            Item1Order8 = 7
            Item1Order9 = 8
            Item1Order10 = 9
            Item1Order11 = EstZumenCtrlxTableVersion
            Item1Text2 = "備考１"
            Item1Text3 = "備考２"
            Item1Text4 = "備考３"
            Item1Text5 = "備考４"
            Item1Text6 = "備考５"

            '-----------------------------------------------------------------
            Item2OnOff2 = 1        '杭径表示
            Item2OnOff3 = 1        '施工径表示
            Item2OnOff4 = 1        '断面表示
            Item2OnOff5 = 1        '杭頭表示
            Item2OnOff6 = 1        '杭脚表示
            Item2OnOff7 = 1        '主筋表示
            Item2OnOff8 = 1        '帯筋表示
            Item2OnOff9 = 0        '備考１表示
            Item2OnOff10 = 0        '備考２表示
            Item2OnOff11 = 0        '備考３表示
            Item2OnOff12 = 0        '備考４表示
            Item2OnOff13 = 0        '備考５表示

            Item2Order2 = 1
            Item2Order3 = 2
            Item2Order4 = 3
            Item2Order5 = 4
            Item2Order6 = 5
            Item2Order7 = 6
            Item2Order8 = 7
            Item2Order9 = 8
            Item2Order10 = 9
            Item2Order11 = EstZumenCtrlxTableVersion
            Item2Order12 = 11
            Item2Order13 = 12
            Item2Text2 = "備考１"
            Item2Text3 = "備考２"
            Item2Text4 = "備考３"
            Item2Text5 = "備考４"
            Item2Text6 = "備考５"
            AutoCalcSize = 0
            DrawBottomType = 0    '地中梁の上端を基準にする
        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip, covering both the Item1 and Item2
        ''' groups.
        ''' </summary>
        Public Function Clone() As EstZumenListKUIxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenListKUIxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図　柱リストの設定---------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class EstZumenListCCCxStructure
        ''' <summary>
        ''' One record carries the titles for the foundation column, column and stud lists; the
        ''' other fields are not split by list.
        ''' </summary>
        Public TitleFCC As String
        Public TitleCCC As String
        Public TitlePPP As String
        Public Scale As Double

        Public WakuWidth1 As Double     '符号枠の幅
        Public WakuWidth2 As Double     '断面枠の幅
        Public WakuWidth3 As Double     '鉄筋枠の幅
        Public WakuHeight1 As Double    'タイトル枠の高さ
        Public WakuHeight2 As Double    'リスト表枠の高さ
        Public WakuHeight3 As Double    '補助リスト枠高さ

        ''' <summary>
        ''' NoDataDraw defaults to 1, so floors without data are still drawn.
        ''' </summary>
        Public NoDataDraw As Integer    'データ無し階を図に出す 

        Public ItemText1 As String   ' 符号
        Public ItemText2 As String   ' 階
        Public ItemText3 As String   ' 柱頭
        Public ItemText4 As String   ' 柱脚
        Public ItemText5 As String   ' ＢｘＤ
        Public ItemText6 As String   ' 主筋
        Public ItemText7 As String   '芯鉄筋
        Public ItemText8 As String   ' 帯筋
        Public ItemText9 As String   ' 鉄骨
        Public ItemText10 As String   ' X
        Public ItemText11 As String   ' Y
        Public ItemText12 As String   ' 仕口部帯筋

        ''' <summary>
        ''' Flags in this class are not limited to 0 and 1: the constructor gives DanOnOff2, Waku2
        ''' and several Item1OnOff fields the value 2.
        ''' </summary>
        Public DanOnOff2 As Integer    '断面図枠表示非表示
        Public MojiOnOff2 As Integer    '鉄骨文字表示
        Public WakuWidth4 As Double     '鉄骨枠の幅
        Public Waku2 As Integer ' 鉄骨枠
        Public MojiOnOff14 As Integer    '仕口部帯筋文字 
        Public MojiOnOff11 As Integer    '帯筋文字
        Public MojiOnOff16 As Integer    '芯鉄筋

        ''' <summary>
        ''' The trailing tags (SAMECOL1, SAMECOL2, COL1 to COL16) label the list column each flag
        ''' belongs to; MojiOnOff15 sits in this run as the section column even though it uses the
        ''' Moji prefix.
        ''' </summary>
        Public Item1OnOff1 As Integer    '符号                          SAMECOL1
        Public MojiOnOff15 As Integer    '断面                          SAMECOL2
        Public Item1OnOff2 As Integer    '階                            COL1
        Public Item1OnOff3 As Integer    '柱頭                          COL2
        Public Item1OnOff4 As Integer    '柱脚                          COL3
        Public Item1OnOff5 As Integer    'ＢｘＤ                        COL4
        Public Item1OnOff6 As Integer    '主筋                          COL5
        Public Item1OnOff7 As Integer    '芯鉄筋                        COL6
        Public Item1OnOff8 As Integer    '帯筋(端部)                    COL7
        Public Item1OnOff9 As Integer    '帯筋(中央)                    COL8
        Public Item1OnOff10 As Integer    '帯筋(仕口部)                  COL9
        Public Item1OnOff11 As Integer    '帯筋(継手部)                   COL10
        Public Item1OnOff12 As Integer    'X                                 COL11
        Public Item1OnOff13 As Integer    'Y                                 COL12
        Public Item1OnOff14 As Integer    '補強鉄骨の文字を表示(本数と階の直下）   COL14
        Public Item1OnOff15 As Integer    '断面表示(必要鉄骨用)                          COL15
        Public Item1OnOff16 As Integer    '仕口部帯筋                                    COL16
        ''' <summary>
        ''' Item1Order1 to Item1Order17 default to rising integers; suffixes 14 and 17 carry notes
        ''' tying them to the reinforcing steel text and the joint hoops.
        ''' </summary>
        Public Item1Order1 As Integer
        Public Item1Order2 As Integer
        Public Item1Order3 As Integer
        Public Item1Order4 As Integer
        Public Item1Order5 As Integer
        Public Item1Order6 As Integer
        Public Item1Order7 As Integer
        Public Item1Order8 As Integer
        Public Item1Order9 As Integer
        Public Item1Order10 As Integer
        Public Item1Order11 As Integer
        Public Item1Order12 As Integer
        Public Item1Order13 As Integer
        Public Item1Order14 As Integer '補強鉄骨の文字を表示(本数と階の直下）   COL14
        Public Item1Order15 As Integer
        Public Item1Order16 As Integer
        Public Item1Order17 As Integer '仕口部帯筋
        ''' <summary>
        ''' Second block of captions: section, base plate, anchor bolt, product name, model number,
        ''' joint hoops and five remarks.
        ''' </summary>
        Public ItemText13 As String
        Public ItemText14 As String
        Public ItemText15 As String
        Public ItemText16 As String
        Public ItemText17 As String
        Public ItemText18 As String
        Public ItemText19 As String
        Public ItemText20 As String
        Public ItemText21 As String
        Public ItemText22 As String
        Public ItemText23 As String
        ''' <summary>
        ''' The three bar-information views, the base bars in the section, and the end and middle
        ''' section views all default to 1; Rebar17, the joint hoop count display, defaults to 0.
        ''' </summary>
        Public DanOnOff7 As Integer '配筋情報図1
        Public DanOnOff8 As Integer '配筋情報図2
        Public DanOnOff9 As Integer '配筋情報図3
        Public Rebar17 As Integer   '仕口部帯筋数表示
        Public DanOnOff11 As Integer '断面図へのベース鉄筋
        Public DanOnOff5 As Integer '断面図端部
        Public DanOnOff6 As Integer '断面図中央(仕口、継ぎ手指示)
        ''' <summary>
        ''' Zprm11 to Zprm18 form two identical groups of one Integer and three Doubles, each
        ''' defaulting to 0, 500, 900 and 700; the beam list repeats this layout in FGZprm and
        ''' GZprm.
        ''' </summary>
        Public Zprm11 As Integer
        Public Zprm12 As Double
        Public Zprm13 As Double
        Public Zprm14 As Double
        Public Zprm15 As Integer
        Public Zprm16 As Double
        Public Zprm17 As Double
        Public Zprm18 As Double

        ''' <summary>
        ''' Bar diameter as text, default "D13"; stored as given, so matching against other
        ''' diameters depends on the exact string.
        ''' </summary>
        Public NoCountHosoKei As String  ' 補強を集計から除く場合に指定した鉄筋径を格納
        ''' <summary>
        ''' 1 selects sizes for estimating and 2 sizes for construction; the default is 1.
        ''' </summary>
        Public ShinTekkinSunpo As Integer ' 1:積算用 2:施工用
        Public RebarNumberOnOff As Integer  '鉄筋の符号（r1等)表示・非表示の切り替え
        ''' <summary>
        ''' Hoop cover and bar spacing both default to 40; the beam list instead keeps separate
        ''' stirrup covers for the vertical and horizontal directions.
        ''' </summary>
        Public ListHoopKaburi As Double
        Public ListRebarInterval As Double
        Public AutoCalcSize As Integer '自動で枠の大きさ等の計算
        ''' <summary>
        ''' Defaults: titles for the three column lists, scale 50, no-data floors drawn, section
        ''' frame 2, and the mark and section columns hidden while floor, head, foot and main bars
        ''' are shown.
        ''' </summary>
        Public Sub New()
            TitleFCC = "基礎柱リスト"
            TitleCCC = "柱リスト"
            TitlePPP = "間柱リスト"
            Scale = 50
            WakuWidth1 = 25
            WakuWidth2 = 50
            WakuWidth3 = 6
            WakuHeight1 = 6
            WakuHeight2 = 50
            WakuHeight3 = 6

            NoDataDraw = 1

            ItemText1 = "符　号"
            ItemText2 = "階"
            ItemText3 = "柱頭"
            ItemText4 = "柱脚"
            ItemText5 = "ＢｘＤ"
            ItemText6 = "主　筋"
            ItemText7 = "芯鉄筋"
            ItemText8 = "帯　筋"
            ItemText9 = "鉄　骨"
            ItemText10 = "X"
            ItemText11 = "Y"
            ItemText12 = "仕口部帯筋"

            DanOnOff2 = 2 '断面図枠有り
            MojiOnOff2 = 0   '無し No2
            WakuWidth4 = 15
            Waku2 = 2
            MojiOnOff14 = 1
            MojiOnOff11 = 1
            MojiOnOff16 = 1

            Item1OnOff1 = 0      '符号非表示
            MojiOnOff15 = 0      '断面非表示
            Item1OnOff2 = 1     '階表示
            Item1OnOff3 = 1     '柱頭表示
            Item1OnOff4 = 1     '柱脚表示
            Item1OnOff5 = 2   'ＢｘＤ表示
            Item1OnOff6 = 1     '主筋表示
            Item1OnOff7 = 2   '芯鉄筋
            Item1OnOff8 = 2   '帯筋(端部)表示
            Item1OnOff9 = 2   '帯筋(中央)表示
            Item1OnOff10 = 2  '帯筋(仕口部)表示
            Item1OnOff11 = 2  '帯筋(継手部)表示
            Item1OnOff12 = 0   'X                                   COL11
            Item1OnOff13 = 0   'Y                                   COL12
            Item1OnOff14 = 0   '補強鉄骨の文字を表示(本数と階の直下）   COL14
            Item1OnOff15 = 0    '断面表示(必要鉄骨用)                          COL15
            Item1OnOff16 = 0    '仕口部帯筋                                 COL16
            Item1Order1 = 1
            Item1Order2 = 2
            Item1Order3 = 3
            Item1Order4 = 4
            Item1Order5 = 5
            Item1Order6 = 6
            Item1Order7 = 7
            Item1Order8 = 8
            Item1Order9 = 9
            Item1Order10 = EstZumenCtrlxTableVersion
            Item1Order11 = 11
            Item1Order12 = 12

            Item1Order13 = 13
            Item1Order14 = 14
            Item1Order15 = 15
            Item1Order16 = 16
            Item1Order17 = 17

            ItemText13 = "断　面"
            ItemText14 = "B.PL"
            ItemText15 = "A.BOLT"
            ItemText16 = "製品名"
            ItemText17 = "型　番"
            ItemText18 = "仕口部帯筋"
            ItemText19 = "備考１"
            ItemText20 = "備考２"
            ItemText21 = "備考３"
            ItemText22 = "備考４"
            ItemText23 = "備考５"
            DanOnOff7 = 1 '配筋情報図1
            DanOnOff8 = 1 '配筋情報図2
            DanOnOff9 = 1 '配筋情報図3
            Rebar17 = 0 '仕口部帯筋数表示
            DanOnOff11 = 1 '断面図へのベース鉄筋
            DanOnOff5 = 1 '断面図端部
            DanOnOff6 = 1 '断面図中央(仕口、継ぎ手指示)
            Zprm11 = 0
            Zprm12 = 500
            Zprm13 = 900
            Zprm14 = 700
            Zprm15 = 0
            Zprm16 = 500
            Zprm17 = 900
            Zprm18 = 700
            NoCountHosoKei = "D13"
            ShinTekkinSunpo = 1
            RebarNumberOnOff = 1 ' 通常の符号表示を行う
            ListHoopKaburi = 40
            ListRebarInterval = 40  '鉄筋間隔
            AutoCalcSize = 0
        End Sub
        ''' <summary>
        ''' Deep copy through a BinaryFormatter round trip; the Zprm groups and all captions are
        ''' copied with the rest.
        ''' </summary>
        Public Function Clone() As EstZumenListCCCxStructure
            Using stream As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(stream, Me)
                stream.Position = 0
                Clone = DirectCast(bf.Deserialize(stream), EstZumenListCCCxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' リスト図　梁リストの設定-----------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Partial Public Class EstZumenListGGGxStructure
        ''' <summary>
        ''' Eight titles share one beam record: foundation, cantilever foundation, girder and
        ''' cantilever beams, and the four small-beam variants.
        ''' </summary>
        Public TitleFGG As String
        Public TitleCFG As String
        Public TitleGGG As String
        Public TitleCGG As String
        Public TitleFBB As String   '基礎小梁リスト
        Public TitleCFB As String   '片持基礎小梁リスト
        Public TitleBBB As String   '小梁リスト
        Public TitleCBB As String   '片持小梁リスト
        Public Scale As Double
        ''' <summary>
        ''' Slab thicknesses used when no data is present, one for girders and separate top and
        ''' bottom values for foundation beams; each defaults to 200.
        ''' </summary>
        Public SlabAtuGGG As Double     'データなしのときのスラブ厚
        Public SlabAtuFGU As Double     'データなしの時のスラブ厚（上端）
        Public SlabAtuFGD As Double     'データなしのときのスラブ厚（下端）
        ''' <summary>
        ''' Blinding concrete and gravel thicknesses default to 50 each, and their extension length
        ''' to 100.
        ''' </summary>
        Public SuteAtu As Double
        Public GuriAtu As Double
        Public SlabSuteGuriDeLength As Double

        ''' <summary>
        ''' Frame cell sizes; WakuHeight2 is the list number row, so this record has one more height
        ''' than the column list.
        ''' </summary>
        Public WakuWidth1 As Double     '符号枠の幅
        Public WakuWidth2 As Double     '断面枠の幅
        Public WakuHeight1 As Double    'タイトル枠の高さ
        Public WakuHeight2 As Double    'リスト番印の高さ
        Public WakuHeight3 As Double    'リスト表枠の高さ
        Public WakuHeight4 As Double    '捨てコン・砂利枠の高さ

        Public NoDataDraw As Integer    'データ無し階を図に出す 

        Public ItemText1 As String   ' 符号
        Public ItemText2 As String   ' 位置
        Public ItemText3 As String   ' 階
        Public ItemText4 As String   ' 断面
        Public ItemText5 As String   ' ＢｘＤ
        Public ItemText6 As String   ' 上端筋
        Public ItemText7 As String   ' 下端筋
        Public ItemText8 As String   ' 肋筋
        Public ItemText9 As String   ' 腹筋
        Public ItemText10 As String   ' 鉄骨

        ''' <summary>
        ''' Item1OnOff1 to Item1OnOff12 pair by suffix with Item1Order1 to Item1Order12; the
        ''' defaults show mark through top bars, set bottom bars to 2 and hide the rest.
        ''' </summary>
        Public Item1OnOff1 As Integer '符号
        Public Item1OnOff2 As Integer '位置
        Public Item1OnOff3 As Integer '階
        Public Item1OnOff4 As Integer '断面
        Public Item1OnOff5 As Integer 'ＢｘＤ
        Public Item1OnOff6 As Integer '上端筋
        Public Item1OnOff7 As Integer '下端筋
        Public Item1OnOff8 As Integer '肋筋
        Public Item1OnOff9 As Integer '腹筋
        Public Item1OnOff10 As Integer '端末補強筋
        Public Item1OnOff11 As Integer '中間補強筋
        Public Item1OnOff12 As Integer '鉄骨

        Public Item1Order1 As Integer
        Public Item1Order2 As Integer
        Public Item1Order3 As Integer
        Public Item1Order4 As Integer
        Public Item1Order5 As Integer
        Public Item1Order6 As Integer
        Public Item1Order7 As Integer
        Public Item1Order8 As Integer
        Public Item1Order9 As Integer
        Public Item1Order10 As Integer
        Public Item1Order11 As Integer
        Public Item1Order12 As Integer
        Public ItemText11 As String
        Public ItemText12 As String
        Public ItemText13 As String
        Public ItemText14 As String
        Public ItemText15 As String
        ''' <summary>
        ''' Section view switches, all defaulting to 1; the suffixes are not consecutive (5, 6, 8,
        ''' 20).
        ''' </summary>
        Public DanOnOff5 As Integer '断面図(一端 or 全端部)
        Public DanOnOff6 As Integer '断面図(複数断面区間図)
        Public DanOnOff8 As Integer '断面図(邸内番 or 通し番号)
        Public DanOnOff20 As Integer '断面図(捨てコン・砂利)

        ''' <summary>
        ''' FGZprm and GZprm share one layout, an Integer followed by three Doubles twice, and
        ''' identical defaults, so the two sets can be tuned independently.
        ''' </summary>
        Public FGZprm11 As Integer
        Public FGZprm12 As Double
        Public FGZprm13 As Double
        Public FGZprm14 As Double
        Public FGZprm15 As Integer
        Public FGZprm16 As Double
        Public FGZprm17 As Double
        Public FGZprm18 As Double

        Public GZprm11 As Integer
        Public GZprm12 As Double
        Public GZprm13 As Double
        Public GZprm14 As Double
        Public GZprm15 As Integer
        Public GZprm16 As Double
        Public GZprm17 As Double
        Public GZprm18 As Double
        ''' <summary>
        ''' AutoCalcSize defaults to 0, so frame sizes come from the Waku fields.
        ''' </summary>
        Public AutoCalcSize As Integer '自動で枠の大きさ等の計算

        ''' <summary>
        ''' The A and B variants of the section width and list height start at 50, equal to
        ''' WakuWidth2 and WakuHeight3, and are stored independently of them.
        ''' </summary>
        Public WakuWidth2A As Double     '断面枠の幅
        Public WakuWidth2B As Double     '断面枠の幅
        Public WakuHeight3A As Double    'リスト表枠の高さ
        Public WakuHeight3B As Double    'リスト表枠の高さ

        ''' <summary>
        ''' MainRebarListType defaults to 2 and SuteGuriSunpo to 1.
        ''' </summary>
        Public MainRebarListType As Integer
        Public SuteGuriSunpo As Integer
        Public RebarNumberOnOff As Integer  '鉄筋の符号（r1等)表示・非表示の切り替え
        ''' <summary>
        ''' 0 turns off the floor summary; the constructor starts with 0.
        ''' </summary>
        Public ItiRanAllFloor As Integer   ' 梁リストにおいて一覧集計しないならば0
        ''' <summary>
        ''' Stirrup cover is split into vertical (default 50) and horizontal (default 40)
        ''' directions, and bar centre spacing defaults to 40.
        ''' </summary>
        Public ListStirrupKaubriUD As Double
        Public ListStirrupKaubriLR As Double
        Public ListRebarInterval As Double
        Public MojiOnOff2 As Integer ' 0:文字表示無し 1:文字表示有り
        ''' <summary>
        ''' Width paired with MojiOnOff2, default 15, the same default as WakuWidth4 in the column
        ''' list.
        ''' </summary>
        Public WakuWidth4 As Double ' 枠の幅寸法（MojiONoffを同時に使用）
        Public MojiOnOff18 As Integer    '端末部腹筋の文字表示 0:無し 1:有り
        ''' <summary>
        ''' Defaults: eight list titles, scale 50, slab fallbacks of 200, blinding and gravel
        ''' thickness 50, frame sizes, captions and remark labels, Zprm groups, stirrup covers and
        ''' text flags, so a new beam record needs no further setup.
        ''' </summary>
        Public Sub New()
            TitleFGG = "基礎梁リスト"
            TitleCFG = "片持基礎梁リスト"
            TitleGGG = "大梁リスト"
            TitleCGG = "片持梁リスト"
            TitleFBB = "基礎小梁リスト"
            TitleCFB = "片持基礎小梁リスト"
            TitleBBB = "小梁リスト"
            TitleCBB = "片持小梁リスト"
            Scale = 50
            SlabAtuGGG = 200
            SlabAtuFGU = 200
            SlabAtuFGD = 200
            SuteAtu = 50
            GuriAtu = 50
            SlabSuteGuriDeLength = 100

            WakuWidth1 = 25
            WakuWidth2 = 50
            WakuHeight1 = 6
            WakuHeight2 = 6
            WakuHeight3 = 50
            WakuHeight4 = 6

            NoDataDraw = 1

            ItemText1 = "符　号"
            ItemText2 = "位　置"
            ItemText3 = "階"
            ItemText4 = "断　面"
            ItemText5 = "ＢｘＤ"
            ItemText6 = "上端筋"
            ItemText7 = "下端筋"
            ItemText8 = "肋　筋"
            ItemText9 = "腹　筋"
            ItemText10 = "鉄　骨"


            Item1OnOff1 = 1        '符号
            Item1OnOff2 = 1        '位置
            Item1OnOff3 = 1        '階
            Item1OnOff4 = 1        '断面
            Item1OnOff5 = 1        'ＢｘＤ
            Item1OnOff6 = 1        '上端筋
            Item1OnOff7 = 2        '下端筋
            Item1OnOff8 = 0        '肋筋
            Item1OnOff9 = 0        '腹筋
            Item1OnOff10 = 0        '端末補強筋
            Item1OnOff11 = 0        '中間補強筋
            Item1OnOff12 = 0        '鉄骨

            Item1Order1 = 1
            Item1Order2 = 2
            Item1Order3 = 3
            Item1Order4 = 4
            Item1Order5 = 5
            Item1Order6 = 6
            Item1Order7 = 7
            Item1Order8 = 8
            Item1Order9 = 9
            Item1Order10 = EstZumenCtrlxTableVersion
            Item1Order11 = 11
            Item1Order12 = 12

            ItemText11 = "備考１"
            ItemText12 = "備考２"
            ItemText13 = "備考３"
            ItemText14 = "備考４"
            ItemText15 = "備考５"
            DanOnOff5 = 1
            DanOnOff6 = 1
            DanOnOff8 = 1
            DanOnOff20 = 1
            FGZprm11 = 0
            FGZprm12 = 500
            FGZprm13 = 900
            FGZprm14 = 700
            FGZprm15 = 0
            FGZprm16 = 500
            FGZprm17 = 900
            FGZprm18 = 700
            GZprm11 = 0
            GZprm12 = 500
            GZprm13 = 900
            GZprm14 = 700
            GZprm15 = 0
            GZprm16 = 500
            GZprm17 = 900
            GZprm18 = 700
            AutoCalcSize = 0

            WakuWidth2A = 50
            WakuWidth2B = 50
            WakuHeight3A = 50
            WakuHeight3B = 50
            MainRebarListType = 2
            SuteGuriSunpo = 1
            RebarNumberOnOff = 1 ' 通常の符号表示を行う
            ItiRanAllFloor = 0 ' 一覧集計を行わない
            ListStirrupKaubriUD = 50 '上下方向
            ListStirrupKaubriLR = 40 '左右方向
            ListRebarInterval = 40  '鉄筋中心間隔
            MojiOnOff2 = 0 ' 0:文字表示無し
            WakuWidth4 = 15 ' 枠の幅寸法（MojiONoffを同時に使用）
            MojiOnOff18 = 1 ' 0:文字表示無し 1:文字表示有り
        End Sub

    End Class

#End Region

End Class
End Namespace
