' Defines serializable record classes, nested in the FileFormat partial class, that hold estimate
' data for reinforcing-bar and steel members and the settings that control drawing output. Each
' constructor sets numbers to zero and strings to empty, and gives nested record fields fresh
' instances so they are usable at once. Each top-level record's Clone makes a deep copy:
' BinaryFormatter writes the whole object graph into a MemoryStream, the stream is rewound, and
' the graph is read back. For this to work, every type reachable from the record must carry the
' Serializable attribute. ScadSakuzuCtrlxStructure also preloads several 1-based arrays with
' entries keyed by fixed codes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports SCraftUtility

Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class EstmRebarxStructure

        ''' <summary>
        ''' Resets every field to zero or an empty string. It creates new Offset and Asetu objects
        ''' so callers can write into members such as Offset.X1 or Asetu.Num without first testing
        ''' for Nothing.
        ''' </summary>
        Public Sub New()
            ID = 0
            BuzaiType = 0
            FugoR = ""
            Kai = 0
            X1 = 0
            Y1 = 0
            X2 = 0
            Y2 = 0
            ' This Offset is the OffsetxStructure nested in EstmRebarxStructure, a different type
            ' from the same-named classes in the steel and pattern records.
            Offset = New OffsetxStructure()
            KEI = ""
            LL = 0
            NN = 0
            WeightUnit = 0
            WeightHon = 0
            Weight = 0
            Pat = ""
            BarMate = ""
            Setuzoku_KEI = ""
            Setuzoku_BarMate = ""
            Tugi_Num = 0
            Asetu = New AsetuxStructure()
        End Sub

        ''' <summary>
        ''' Returns an independent deep copy, including new Offset and Asetu objects. Changing the
        ''' copy's nested fields leaves the original untouched, which a plain MemberwiseClone would
        ''' not guarantee for these reference-type members.
        ''' </summary>
        Public Function Clone() As EstmRebarxStructure
            ' The Using block disposes the stream once the result is assigned. The deserialized
            ' objects no longer depend on the stream, so disposal does not affect the returned
            ' copy.
            Using st As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(st, Me)

                ' Serialize leaves the position at the end of the written data. Without rewinding,
                ' Deserialize would start reading at the end of the stream and throw instead of
                ' rebuilding the object.
                st.Position = 0
                ' The stream holds exactly one graph whose root is this type, so DirectCast
                ' succeeds. A mismatch would raise InvalidCastException rather than return
                ' Nothing.
                Clone = DirectCast(bf.Deserialize(st), EstmRebarxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Four Double offsets, one X/Y pair per member end, matching the integer X1..Y2 coordinate
        ''' pairs of the owning record. The offsets are Double while the coordinates are Integer, so
        ''' fractional adjustments live only here.
        ''' </summary>
        <System.Serializable()>
        Public Class OffsetxStructure
            Public X1 As Double    'オフセット
            Public Y1 As Double    'オフセット
            Public X2 As Double    'オフセット
            Public Y2 As Double    'オフセット

            Public Sub New()
                X1 = 0
                Y1 = 0
                X2 = 0
                Y2 = 0
            End Sub
        End Class
        ''' <summary>
        ''' Holds the inputs and result of a count calculation: per-zone counts as Integer, lengths,
        ''' rate and two coefficients as Double, and the result Num as Double. Num can therefore
        ''' carry a fractional value until something rounds it.
        ''' </summary>
        <System.Serializable()>
        Public Class AsetuxStructure
            Public MainTan1Num As Integer   '端部本数（左上）
            Public MainNakaNum As Integer   '中央本数
            Public MainTan2Num As Integer   '端部本数（右下）
            Public ToshiNum As Integer      '登り桟本数
            Public SpanNum As Integer       'スパン本数
            Public HariLeng As Double       '足場長
            Public KijyunLeng As Double     '基準長
            Public Rate As Double           '率
            Public Keisu1 As Double         '係数①
            Public Keisu2 As Double         '係数②
            Public Num As Double            '算出本数
            Public Bikou As String          '備考

            Public Sub New()
                MainTan1Num = 0
                MainNakaNum = 0
                MainTan2Num = 0
                ToshiNum = 0
                SpanNum = 0
                HariLeng = 0
                KijyunLeng = 0
                Rate = 0
                Keisu1 = 0
                Keisu2 = 0
                Num = 0
                Bikou = ""
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Estimate record for one steel member. It carries identity and placement (ID, type, mark,
    ''' floor, end coordinates, offsets), section and material data, length, count and weights, plus
    ''' three joint sub-records for bars, plates and bolts.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmSteelxStructure
        Public ID As Integer                'ＩＤ
        Public BuzaiType As Integer         '部材種別
        Public Fugo As String               '符号
        Public Kai As Integer               '階
        ''' <summary>
        ''' End coordinates are whole numbers; any sub-unit correction goes into Offset, which
        ''' stores Double values.
        ''' </summary>
        Public X1 As Integer                '座標
        Public Y1 As Integer                '座標
        Public X2 As Integer                '座標
        Public Y2 As Integer                '座標
        Public Offset As OffsetxStructure   '部材オフセット
        Public Danmen_Keijyo As String      '断面形状
        Public Danmen_Sunpo As String      '断面寸法
        Public Danmen_Area As Double        '断面積
        Public Mate As String               '材料
        Public Leng As Double               '長さ
        Public LLFlag As Integer            '長さ集計判断
        Public NN As Integer                '本数
        Public WeightUnit As Double         '単位重量
        Public WeightHon As Double          '1本重量
        Public Weight As Double             '重量
        ''' <summary>
        ''' Two Integer values, S and E, with no conversion or validation applied in this class.
        ''' </summary>
        Public Sigu As SiguxStructure
        Public TugiteBozai As TugiteBozaixStructure         '継手棒鋼
        Public TugitePlate As TugitePlatexStructure         '継手プレート
        Public TugiteBolt As TugiteBoltxStructure           '継手ボルト

        ''' <summary>
        ''' Builds every nested record: Offset, Sigu, TugiteBozai, TugitePlate, and TugiteBolt with
        ''' their inner items. A new steel record therefore has no Nothing members, and code can
        ''' fill joint details directly.
        ''' </summary>
        Public Sub New()
            ID = 0
            BuzaiType = 0
            Fugo = ""
            Kai = 0
            X1 = 0
            Y1 = 0
            X2 = 0
            Y2 = 0
            Offset = New OffsetxStructure()
            Danmen_Keijyo = ""
            Danmen_Sunpo = ""
            Danmen_Area = 0
            Mate = ""
            Leng = 0
            LLFlag = 0
            NN = 0
            WeightUnit = 0
            WeightHon = 0
            Weight = 0
            Sigu = New SiguxStructure()
            TugiteBozai = New TugiteBozaixStructure()
            TugitePlate = New TugitePlatexStructure()
            TugiteBolt = New TugiteBoltxStructure()
        End Sub

        ''' <summary>
        ''' Deep copy by the same serialize-rewind-deserialize sequence as the rebar record. It
        ''' succeeds because every nested class reachable from here is marked Serializable, down to
        ''' both ItemxStructure types; adding a field of a non-serializable type would make this
        ''' throw at run time.
        ''' </summary>
        Public Function Clone() As EstmSteelxStructure
            Using st As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(st, Me)

                ' Rewinding is required before Deserialize for the same reason as in the other
                ' Clone methods.
                st.Position = 0
                Clone = DirectCast(bf.Deserialize(st), EstmSteelxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Same shape as the rebar record's offset class but a separate type, so values cannot be
        ''' assigned across records without copying field by field.
        ''' </summary>
        <System.Serializable()>
        Public Class OffsetxStructure
            Public X1 As Double    'オフセット
            Public Y1 As Double    'オフセット
            Public X2 As Double    'オフセット
            Public Y2 As Double    'オフセット

            Public Sub New()
                X1 = 0
                Y1 = 0
                X2 = 0
                Y2 = 0
            End Sub
        End Class
        ''' <summary>
        ''' Both values start at 0. Sigu is always created by the owning constructor, so it is never
        ''' Nothing on a new record.
        ''' </summary>
        <System.Serializable()>
        Public Class SiguxStructure
            Public S As Integer
            Public E As Integer

            Public Sub New()
                S = 0
                [E] = 0
            End Sub
        End Class
        ''' <summary>
        ''' Joint bar data: an Integer kind, a size string, two Double values h3 and h4, and a
        ''' material string.
        ''' </summary>
        <System.Serializable()>
        Public Class TugiteBozaixStructure
            Public Hoko As Integer    '型
            Public Sunpo As String      '寸法
            Public h3 As Double
            Public h4 As Double
            Public Mate As String     '材料

            Public Sub New()
                Hoko = 0
                Sunpo = ""
                h3 = 0
                h4 = 0
                Mate = ""
            End Sub
        End Class
        ''' <summary>
        ''' Groups four plate items, flange outside, flange inside, web and webH4, plus a per-set
        ''' weight. OneSetWeight is only stored here; nothing in this class derives it from the
        ''' items.
        ''' </summary>
        <System.Serializable()>
        Public Class TugitePlatexStructure
            Public FlanOut As ItemxStructure          'フランジ外側
            Public FlanIn As ItemxStructure           'フランジ内側
            Public web As ItemxStructure          'フランジ外側
            Public webH4 As ItemxStructure           'フランジ外側
            Public OneSetWeight As Double

            ''' <summary>
            ''' All four plate items are created up front so each slot can be filled independently.
            ''' </summary>
            Public Sub New()
                FlanOut = New ItemxStructure()
                FlanIn = New ItemxStructure()
                web = New ItemxStructure()
                webH4 = New ItemxStructure()
                OneSetWeight = 0
            End Sub

            ''' <summary>
            ''' Plate item: size text, thickness, material, unit weight, count and weight. It is a
            ''' distinct type from TugiteBoltxStructure.ItemxStructure despite sharing the name, so
            ''' the two are not interchangeable.
            ''' </summary>
            <System.Serializable()>
            Public Class ItemxStructure
                Public Sunpo As String      '寸法
                Public t As Double          '板厚
                Public Mate As String     '材料
                Public WeiPlate As Double   '単重
                Public NN As Integer        '本数
                Public Weight As Double     '重量

                Public Sub New()
                    Sunpo = ""
                    t = 0
                    Mate = ""
                    WeiPlate = 0
                    NN = 0
                    Weight = 0
                End Sub
            End Class
        End Class
        ''' <summary>
        ''' Groups bolt items for the flange, the web and webH4, each created by the constructor so
        ''' none is Nothing.
        ''' </summary>
        <System.Serializable()>
        Public Class TugiteBoltxStructure
            Public Flan As ItemxStructure          'フランジ
            Public web As ItemxStructure          '腹板
            Public webH4 As ItemxStructure           'フランジ外側

            Public Sub New()
                Flan = New ItemxStructure()
                web = New ItemxStructure()
                webH4 = New ItemxStructure()
            End Sub

            ''' <summary>
            ''' Bolt item: diameter text, under-head length, material, a matrix string with an
            ''' Integer flag beside it, and a count.
            ''' </summary>
            <System.Serializable()>
            Public Class ItemxStructure
                Public Kei As String        '径
                Public KubiLen As Double    '首下長さ
                Public Mate As String       '材料
                Public Matrix As String     'マトリクス
                Public MatrixFlag As Integer
                Public NN As Integer        '本数

                Public Sub New()
                    Kei = ""
                    KubiLen = 0
                    Mate = ""
                    Matrix = ""
                    MatrixFlag = 0
                    NN = 0
                End Sub
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Record for a rebar pattern entry: placement and identity fields like the steel record, plus
    ''' bar diameter, an Integer TeichakuType, a count and a remark.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmRebarPTNxStructure
        Public ID As Integer        '整理用ＩＤ
        Public BuzaiType As Integer         '部材種別(鉄筋は常に1)
        Public Fugo As String      '符号
        Public Kai As Integer       '階
        Public X1 As Integer        '座標
        Public Y1 As Integer        '座標
        Public X2 As Integer        '座標
        Public Y2 As Integer        '座標
        Public Offset As OffsetxStructure  '部材オフセット
        Public KEI As String    '径
        Public TeichakuType As Integer
        Public NN As Integer    '本数
        Public Bikou As String

        Public Sub New()
            ID = 0
            ' The constructor leaves BuzaiType at 0, so any nonzero type has to be assigned after
            ' construction.
            BuzaiType = 0
            Fugo = ""
            Kai = 0
            X1 = 0
            Y1 = 0
            X2 = 0
            Y2 = 0
            Offset = New OffsetxStructure()
            KEI = ""
            TeichakuType = 0
            NN = 0
            Bikou = ""
        End Sub

        ''' <summary>
        ''' Deep copy via BinaryFormatter. Only Offset is a nested object here; the remaining fields
        ''' are values or strings.
        ''' </summary>
        Public Function Clone() As EstmRebarPTNxStructure
            Using st As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(st, Me)

                ' Rewind before reading back, as in the other Clone methods.
                st.Position = 0
                Clone = DirectCast(bf.Deserialize(st), EstmRebarPTNxStructure)
            End Using
        End Function

        ''' <summary>
        ''' This record's own offset type, separate from the same-named classes above.
        ''' </summary>
        <System.Serializable()>
        Public Class OffsetxStructure
            Public X1 As Double    'オフセット
            Public Y1 As Double    'オフセット
            Public X2 As Double    'オフセット
            Public Y2 As Double    'オフセット

            Public Sub New()
                X1 = 0
                Y1 = 0
                X2 = 0
                Y2 = 0
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Drawing-control settings for one table. It holds scalar titles and identifiers, single
    ''' sub-records for sizes, fonts, rotation, processing and list widths, and arrays of dimension,
    ''' tag, condition, rebar-mark, steel, layer and edit entries.
    ''' </summary>
    <System.Serializable()>
    Public Class ScadSakuzuCtrlxStructure
        Public TblID As Integer             'ＩＤ
        Public St3Title As String           '表題
        Public St3Comment As String         'コメント
        Public St3FileName As String        'ＳＴＤファイル名称
        Public MgrTableName As String       '管理テーブル
        Public MgrTableComment As String    'コメント
        Public SakuzuTableMgrID As Integer
        Public UseFlag As String
        Public DwMsize As ScadDwMsizexStructure             '用紙・尺度・図面名称
        Public DwMfont As ScadDwMfontxStructure             '文字の大きさ
        Public DwMichi As ScadDwMichixStructure             '道路
        Public DwMslt As ScadDwMsltxStructure               'すじかい
        Public DwMrot As ScadDwMrotxStructure               '記号の回転角
        Public KakoPar As ScadKakoParxStructure             '加工
        Public MListW As ScadMListWxStructure               'リストの幅
        ''' <summary>
        ''' The field declaration allocates 51 slots. The constructor replaces the array, filling
        ''' slots 1 to 50 and leaving slot 0 as Nothing.
        ''' </summary>
        Public ZuDim(50) As ScadZuDimxStructure              '寸法
        Public TagStCtrl(9) As ScadTagStCtrlxStructure           '符号・スティフナー・階情報
        Public TagDef As ScadTagDefxStructure               'タグ定義
        Public DwJyoken(20) As ScadDwJyokenxStructure        '図面条件
        ''' <summary>
        ''' Declared with a single slot, but the constructor reallocates it to ten slots, so its
        ''' length after construction is 10.
        ''' </summary>
        Public TekkinCtrl(0) As ScadTekkinCtrlxStructure          '鉄筋マーク
        Public TekName As ScadTekNamexStructure         '鉄筋マーク名称
        Public SKouzai(0) As ScadSKouzaixStructure                    '鋼材
        Public Tcorner As ScadTcornerxStructure
        ''' <summary>
        ''' Declared without bounds; the constructor gives it a one-element array whose only element
        ''' is Nothing.
        ''' </summary>
        Public LayerCtrl() As ScadLayerCtrlxStructure
        Public LayZoku() As ScadLayZokuxStructure
        Public LineKind As ScadLineKindxStructure
        Public SakuzuEdit() As ScadSakuzuEditxStructure

        ''' <summary>
        ''' Order matters here: TblID is set to 0 before the array entries are built, and that 0 is
        ''' what each ZuDim and TagStCtrl entry receives as its table id.
        ''' </summary>
        Public Sub New()
            TblID = 0
            St3Title = ""
            St3Comment = ""
            St3FileName = ""
            MgrTableName = ""
            MgrTableComment = ""
            SakuzuTableMgrID = 0
            UseFlag = ""
            DwMsize = New ScadDwMsizexStructure()
            DwMfont = New ScadDwMfontxStructure()
            DwMichi = New ScadDwMichixStructure()
            DwMslt = New ScadDwMsltxStructure()
            DwMrot = New ScadDwMrotxStructure()
            KakoPar = New ScadKakoParxStructure()
            MListW = New ScadMListWxStructure()
            ' Slot 0 is never filled, so loops over ZuDim must start at 1 or skip Nothing.
            ZuDim = New ScadZuDimxStructure(50) {}
            ' Each entry gets TblID's current value, which is 0, together with a fixed code.
            ' Assigning TblID later changes only this Integer field, not the values already passed
            ' to the entries.
            ZuDim(1) = New ScadZuDimxStructure(TblID, 1)
            ZuDim(2) = New ScadZuDimxStructure(TblID, 2)
            ZuDim(3) = New ScadZuDimxStructure(TblID, 4)
            ZuDim(4) = New ScadZuDimxStructure(TblID, 5)
            ZuDim(5) = New ScadZuDimxStructure(TblID, 6)
            ZuDim(6) = New ScadZuDimxStructure(TblID, 7)
            ZuDim(7) = New ScadZuDimxStructure(TblID, 101)
            ZuDim(8) = New ScadZuDimxStructure(TblID, 102)
            ZuDim(9) = New ScadZuDimxStructure(TblID, 103)
            ZuDim(10) = New ScadZuDimxStructure(TblID, 801)
            ZuDim(11) = New ScadZuDimxStructure(TblID, 804)
            ZuDim(12) = New ScadZuDimxStructure(TblID, 810)
            ZuDim(13) = New ScadZuDimxStructure(TblID, 811)
            ZuDim(14) = New ScadZuDimxStructure(TblID, 812)
            ZuDim(15) = New ScadZuDimxStructure(TblID, 201)
            ZuDim(16) = New ScadZuDimxStructure(TblID, 202)
            ZuDim(17) = New ScadZuDimxStructure(TblID, 203)
            ZuDim(18) = New ScadZuDimxStructure(TblID, 204)
            ZuDim(19) = New ScadZuDimxStructure(TblID, 205)
            ZuDim(20) = New ScadZuDimxStructure(TblID, 206)
            ZuDim(21) = New ScadZuDimxStructure(TblID, 207)
            ZuDim(22) = New ScadZuDimxStructure(TblID, 208)
            ZuDim(23) = New ScadZuDimxStructure(TblID, 209)
            ZuDim(24) = New ScadZuDimxStructure(TblID, 210)
            ZuDim(25) = New ScadZuDimxStructure(TblID, 211)
            ZuDim(26) = New ScadZuDimxStructure(TblID, 221)
            ' Slot 26 holds code 221 and slot 27 holds 212. Slot index is therefore not ordered by
            ' code, and an entry with a given code has to be found by its code, not by arithmetic
            ' on the slot number.
            ZuDim(27) = New ScadZuDimxStructure(TblID, 212)
            ZuDim(28) = New ScadZuDimxStructure(TblID, 213)
            ZuDim(29) = New ScadZuDimxStructure(TblID, 216)
            ZuDim(30) = New ScadZuDimxStructure(TblID, 217)
            ZuDim(31) = New ScadZuDimxStructure(TblID, 218)
            ZuDim(32) = New ScadZuDimxStructure(TblID, 219)
            ZuDim(33) = New ScadZuDimxStructure(TblID, 220)
            ZuDim(34) = New ScadZuDimxStructure(TblID, 3011)
            ZuDim(35) = New ScadZuDimxStructure(TblID, 3012)
            ZuDim(36) = New ScadZuDimxStructure(TblID, 3021)
            ZuDim(37) = New ScadZuDimxStructure(TblID, 3022)
            ZuDim(38) = New ScadZuDimxStructure(TblID, 3023)
            ZuDim(39) = New ScadZuDimxStructure(TblID, 3024)
            ZuDim(40) = New ScadZuDimxStructure(TblID, 303)
            ZuDim(41) = New ScadZuDimxStructure(TblID, 304)
            ZuDim(42) = New ScadZuDimxStructure(TblID, 305)
            ZuDim(43) = New ScadZuDimxStructure(TblID, 306)
            ZuDim(44) = New ScadZuDimxStructure(TblID, 307)
            ZuDim(45) = New ScadZuDimxStructure(TblID, 308)
            ZuDim(46) = New ScadZuDimxStructure(TblID, 309)
            ZuDim(47) = New ScadZuDimxStructure(TblID, 3101)
            ZuDim(48) = New ScadZuDimxStructure(TblID, 3102)
            ZuDim(49) = New ScadZuDimxStructure(TblID, 311)
            ZuDim(50) = New ScadZuDimxStructure(TblID, 312)
            ' Ten slots; slots 1 to 9 are filled with ascending numbers 1 to 9 and the current
            ' TblID, leaving slot 0 as Nothing.
            TagStCtrl = New ScadTagStCtrlxStructure(9) {}
            ' Only slot 1 receives a non-empty title and the string "1"; slots 2 to 9 get empty
            ' strings for both.
            TagStCtrl(1) = New ScadTagStCtrlxStructure(TblID, 1, "建築施工図のチェックリスト[山海堂]", "1")
            TagStCtrl(2) = New ScadTagStCtrlxStructure(TblID, 2, "", "")
            TagStCtrl(3) = New ScadTagStCtrlxStructure(TblID, 3, "", "")
            TagStCtrl(4) = New ScadTagStCtrlxStructure(TblID, 4, "", "")
            TagStCtrl(5) = New ScadTagStCtrlxStructure(TblID, 5, "", "")
            TagStCtrl(6) = New ScadTagStCtrlxStructure(TblID, 6, "", "")
            TagStCtrl(7) = New ScadTagStCtrlxStructure(TblID, 7, "", "")
            TagStCtrl(8) = New ScadTagStCtrlxStructure(TblID, 8, "", "")
            TagStCtrl(9) = New ScadTagStCtrlxStructure(TblID, 9, "", "")
            TagDef = New ScadTagDefxStructure()
            ' Twenty-one slots with slot 0 left Nothing. This constructor takes only a code, with
            ' no table id, unlike ZuDim and TagStCtrl.
            DwJyoken = New ScadDwJyokenxStructure(20) {}
            ' Slot 1 carries code 400 while 401 and 402 sit in slots 19 and 20, so these codes are
            ' not in slot order either.
            DwJyoken(1) = New ScadDwJyokenxStructure(400)
            DwJyoken(2) = New ScadDwJyokenxStructure(1)
            DwJyoken(3) = New ScadDwJyokenxStructure(5)
            DwJyoken(4) = New ScadDwJyokenxStructure(6)
            DwJyoken(5) = New ScadDwJyokenxStructure(101)
            DwJyoken(6) = New ScadDwJyokenxStructure(102)
            DwJyoken(7) = New ScadDwJyokenxStructure(103)
            DwJyoken(8) = New ScadDwJyokenxStructure(801)
            DwJyoken(9) = New ScadDwJyokenxStructure(811)
            DwJyoken(10) = New ScadDwJyokenxStructure(201)
            DwJyoken(11) = New ScadDwJyokenxStructure(202)
            DwJyoken(12) = New ScadDwJyokenxStructure(210)
            DwJyoken(13) = New ScadDwJyokenxStructure(212)
            DwJyoken(14) = New ScadDwJyokenxStructure(213)
            DwJyoken(15) = New ScadDwJyokenxStructure(216)
            DwJyoken(16) = New ScadDwJyokenxStructure(218)
            DwJyoken(17) = New ScadDwJyokenxStructure(219)
            DwJyoken(18) = New ScadDwJyokenxStructure(220)
            DwJyoken(19) = New ScadDwJyokenxStructure(401)
            DwJyoken(20) = New ScadDwJyokenxStructure(402)
            ' This replaces the one-element array from the field declaration with ten slots, 0 to
            ' 9, leaving slot 0 as Nothing.
            TekkinCtrl = New ScadTekkinCtrlxStructure(9) {}
            ' As with TagStCtrl, only slot 1 gets a non-empty name and the string "1". No table id
            ' is passed to these entries.
            TekkinCtrl(1) = New ScadTekkinCtrlxStructure(1, "標準鉄筋マークテーブル(営繕協会)", "1")
            TekkinCtrl(2) = New ScadTekkinCtrlxStructure(2, "", "")
            TekkinCtrl(3) = New ScadTekkinCtrlxStructure(3, "", "")
            TekkinCtrl(4) = New ScadTekkinCtrlxStructure(4, "", "")
            TekkinCtrl(5) = New ScadTekkinCtrlxStructure(5, "", "")
            TekkinCtrl(6) = New ScadTekkinCtrlxStructure(6, "", "")
            TekkinCtrl(7) = New ScadTekkinCtrlxStructure(7, "", "")
            TekkinCtrl(8) = New ScadTekkinCtrlxStructure(8, "", "")
            TekkinCtrl(9) = New ScadTekkinCtrlxStructure(9, "", "")
            TekName = New ScadTekNamexStructure()
            ' A one-element array whose element is Nothing. Code adding steel entries must create
            ' the element or resize the array before use.
            SKouzai = New ScadSKouzaixStructure(0) {}
            Tcorner = New ScadTcornerxStructure()
            ' LayerCtrl and LayZoku likewise start as single Nothing slots rather than as Nothing
            ' arrays, so reading their Length is valid and gives 1.
            LayerCtrl = New ScadLayerCtrlxStructure(0) {}
            LayZoku = New ScadLayZokuxStructure(0) {}
            LineKind = New ScadLineKindxStructure()
            ' SakuzuEdit follows the same pattern: the array exists, but its one element is
            ' Nothing.
            SakuzuEdit = New ScadSakuzuEditxStructure(0) {}
        End Sub

        ''' <summary>
        ''' Deep copy of the whole settings tree, arrays included. Nothing slots are reproduced as
        ''' Nothing, and every element type stored in the arrays must be serializable or Serialize
        ''' throws.
        ''' </summary>
        Public Function Clone() As ScadSakuzuCtrlxStructure
            Using st As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(st, Me)
                ' Rewind so Deserialize reads from the first byte written.
                st.Position = 0
                Clone = DirectCast(bf.Deserialize(st), ScadSakuzuCtrlxStructure)
            End Using
        End Function
    End Class

    <System.Serializable()>
    Partial Public Class ScadDwMsizexStructure
        ''' <summary>
        ''' Table id for this size record. ScadSakuzuCtrlxStructure creates one instance of this
        ''' class for its DwMsize field.
        ''' </summary>
        Public TblID As Integer    'テーブルＩＤ
        ''' <summary>
        ''' Title, scale, mounting, mark, member and item display settings each live in their own
        ''' typed sub-record; all of them must be serializable for the owning Clone to succeed.
        ''' </summary>
        Public Title As ScadDwMsizexTitlexStructure
        Public Scale As ScadDwMsizexScalexStructure
        Public ToriSunpo As ScadDwMsizexToriSunpoxStructure  '取付け部寸法
        Public ToriFugo As ScadDwMsizexToriFugoxStructure '取付け部材符号
        Public KaiFugo As ScadDwMsizexKaiFugoxStructure '階符号
        Public BuzaiFugo As ScadDwMsizexBuzaiFugoxStructure '部材符号
        Public BuzaiSunpo As ScadDwMsizexBuzaiSunpoxStructure '部材符号
        Public BuzaiHyoji As ScadDwMsizexBuzaiHyojixStructure '部材符号表示単位
        Public ItemHyoji As ScadDwMsizexItemHyojixStructure '項目区分
        ''' <summary>
        ''' Width and height are Double, while HopStpType2 is an Integer kind value.
        ''' </summary>
        Public HopStpMarkW As Double     '既設の鋲孔の大きさ
        Public HopStpMarkH As Double
        Public HopStpType2 As Integer
    End Class

End Class
End Namespace
