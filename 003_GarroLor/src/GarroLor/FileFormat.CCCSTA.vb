' Holds the in-memory records for one group of structural input data: column sections, piles,
' footings, base plates, anchor bolt sets, column-base products, joint settings and a table of
' member-kind keys. Each record is a plain class of public fields whose constructor fills in
' defaults, mostly zero or empty string, and creates every nested sub-record, so a freshly built
' record has no Nothing sub-objects. Copies are made with Clone. Clone serializes the whole object
' graph with BinaryFormatter into a MemoryStream, rewinds it and deserializes it, so the copy
' shares no nested objects with the source. The records share no state with one another; nothing
' here reads or writes them in any fixed order.
Option Strict Off
Option Explicit On
Imports System.IO

Namespace GarroLor
Partial Public Class FileFormat


    ''' <summary>柱仕口の構造体(梁補強用)</summary>
    Partial Public Class BARJOINTxStructure

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As BARJOINTxStructure
            ' Deep copy by round trip: the whole object graph is written to an in-memory stream
            ' and read back as new objects. Every type reachable from the fields must carry the
            ' Serializable attribute, or Serialize throws SerializationException.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' Serialize leaves the stream position at the end of the written bytes.
                bf.Serialize(ms, Me)
                ' Rewinding is required; without it Deserialize would start reading at the end of
                ' the stream and fail.
                ms.Position = 0
                ' DirectCast is enough because the stream holds exactly the object just written,
                ' whose runtime type is this class.
                Clone = DirectCast(bf.Deserialize(ms), BARJOINTxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Sub-record of three integer settings. The constructor below sets all three to zero, so a
        ''' zero value also means "not set".
        ''' </summary>
        <Serializable()>
        Public Class BARJOINTxSUB
            Public Way As Integer
            Public JointType As Integer
            Public L1 As Integer

            Public Sub New()
                Way = 0                                         '名称
                JointType = 0
                L1 = 0
            End Sub
        End Class
    End Class

    ''' <summary> JM用の部材構造体 </summary>
    <Serializable()> _
    Public Class GBTMANCxStructure
        ''' <summary>
        ''' Eight integer settings in A/B pairs, one pair per member group named in the trailing
        ''' comments: girders, foundation girders, beams and foundation beams.
        ''' </summary>
        Public GirderMomentGroupA As Integer                           '梁への加工
        Public GirderMomentGroupB As Integer                           '片持梁
        Public FoundationGirderMomentA As Integer                           '基礎梁
        Public FoundationGirderMomentB As Integer                           '片持基礎梁
        Public BeamMomentGroupA As Integer                           '小梁
        Public BeamMomentGroupB As Integer                           '片持小梁
        Public FoundationBeamMomentA As Integer                           '基礎小梁
        Public FoundationBeamMomentB As Integer                           '片持基礎小梁

        ''' <summary>
        ''' Unlike most records in this file, every setting starts at 1, not 0. A new instance
        ''' therefore differs from one whose fields were left at their type defaults.
        ''' </summary>
        Public Sub New()
            GirderMomentGroupA = 1                           '梁への加工
            GirderMomentGroupB = 1                           '片持梁
            FoundationGirderMomentA = 1                           '基礎梁
            FoundationGirderMomentB = 1                           '片持基礎梁
            BeamMomentGroupA = 1                           '小梁
            BeamMomentGroupB = 1                           '片持小梁
            FoundationBeamMomentA = 1                           '基礎小梁
            FoundationBeamMomentB = 1                           '片持基礎小梁
        End Sub

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As GBTMANCxStructure
            ' Same serialize, rewind and deserialize deep copy as the other records. The result is
            ' an independent object with equal field values.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ' Rewind before reading back, for the same reason as in every Clone here.
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), GBTMANCxStructure)
            End Using
        End Function
    End Class

    ''' <summary> '構造体 [Kij]</summary>
    <Serializable()> _
    Public Class KOZAIxStructure
        Public MM As Integer                                '構造種別 0=RC M=0  1=S M=4 2=SRC M=1
        Public Kozai As String                              '構材種別 RC       
        Public Suffix As String                             '構材種別 付属   
        ''' <summary>
        ''' This is the only Boolean in the record, and the constructor sets it to True, not False.
        ''' </summary>
        Public UnChange As Boolean                          '構材種別 異形鉄筋
        Public Koshu As String                              '構材種別 鉄骨
        Public SigmaU As Double                             '各材料の許容応力度（SRC規準）
        Public ft1 As Double                                '各材料の許容応力度（SRC規準）
        Public ft2 As Double                                '各材料の許容応力度（SRC規準）
        Public ft3 As Double                                '各材料の許容応力度（SRC規準）
        ''' <summary>
        ''' Two further coefficients stored as Double. They start at 0.0 and are not otherwise used
        ''' in this file.
        ''' </summary>
        Public alfaM As Double
        Public alfaQ As Double
        ''' <summary>
        ''' Integer tag kept with the record. It starts at 0 and is copied by Clone like any other
        ''' field.
        ''' </summary>
        Public DataVersion As Integer

        ''' <summary>
        ''' Strings are set to "" rather than left as Nothing, so string operations on a fresh
        ''' record need no Nothing check. All numbers start at zero.
        ''' </summary>
        Public Sub New()
            MM = 0                                '構造種別 0=RC M=0  1=S M=4 2=SRC M=1
            Kozai = ""                            '構材種別 RC       
            Suffix = ""                           '構材種別 付属   
            UnChange = True                       '構材種別 異形鉄筋
            Koshu = ""                            '構材種別 鉄骨
            SigmaU = 0.0#                         '各材料の許容応力度（SRC規準）
            ft1 = 0.0#                            '各材料の許容応力度（SRC規準）
            ft2 = 0.0#                            '各材料の許容応力度（SRC規準）
            ft3 = 0.0#                            '各材料の許容応力度（SRC規準）
            alfaM = 0.0#
            alfaQ = 0.0#
            DataVersion = 0
        End Sub

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As KOZAIxStructure
            ' Deep copy through a binary round trip. KOZAIxStructure holds only value types and
            ' strings, so the copy matches the source field by field.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), KOZAIxStructure)
            End Using
        End Function
    End Class

    ''' <summary> '構造体 [KEY]</summary>
    <Serializable()> _
    Public Class DEFKEYxStructure
        ''' <summary>
        ''' One entry of the key table: a short key string and a display label. It has no
        ''' constructor, so both stay Nothing unless an object initializer sets them, as every field
        ''' below does.
        ''' </summary>
        <Serializable()> _
        Public Class DEFKEYxVALUE
            Public BuzaiKey As String
            Public Comment As String
        End Class

        ''' <summary>
        ''' The constructor body is empty. The 25 key fields below are still filled in, because VB
        ''' runs field initializers as part of construction.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As DEFKEYxStructure
            ' Each DEFKEYxVALUE is copied too, so changing a key on the clone leaves the original
            ' table unchanged.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), DEFKEYxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Member-kind key table. Each field is a separate instance per DEFKEYxStructure, so
        ''' editing one table's keys does not affect another table. All 25 key strings are distinct.
        ''' For example, "F", "FC", "FG" and "CFG" are four different entries.
        ''' </summary>
        Public Foundation As New DEFKEYxVALUE() With { .BuzaiKey = "F", .Comment = "基礎"}
        Public FoundationColumn As New DEFKEYxVALUE() With { .BuzaiKey = "FC", .Comment = "基礎柱"}
        Public ColumnBaseWrap As New DEFKEYxVALUE() With { .BuzaiKey = "N", .Comment = "根巻"}
        Public Column2 As New DEFKEYxVALUE() With { .BuzaiKey = "C", .Comment = "柱"}
        Public Stud As New DEFKEYxVALUE() With { .BuzaiKey = "P", .Comment = "間柱"}
        Public FoundationGirder As New DEFKEYxVALUE() With { .BuzaiKey = "FG", .Comment = "基礎梁"}
        Public CantileverFoundationGirder As New DEFKEYxVALUE() With { .BuzaiKey = "CFG", .Comment = "片持基礎梁"}
        ''' <summary>
        ''' The field names ending in 2 are ordinary entries and are not linked in code to any other
        ''' field. Girder2, for example, holds key "G".
        ''' </summary>
        Public Girder2 As New DEFKEYxVALUE() With { .BuzaiKey = "G", .Comment = "梁"}
        Public CantileverGirder As New DEFKEYxVALUE() With { .BuzaiKey = "CG", .Comment = "片持梁"}
        Public FoundationBeam As New DEFKEYxVALUE() With { .BuzaiKey = "FB", .Comment = "基礎小梁"}
        Public CantileverFoundationBeam As New DEFKEYxVALUE() With { .BuzaiKey = "CFB", .Comment = "片持基礎小梁"}
        Public Beam2 As New DEFKEYxVALUE() With { .BuzaiKey = "B", .Comment = "小梁"}
        Public CantileverBeam As New DEFKEYxVALUE() With { .BuzaiKey = "CB", .Comment = "片持小梁"}
        Public Wall2 As New DEFKEYxVALUE() With { .BuzaiKey = "W", .Comment = "一般壁"}
        Public BasementWall As New DEFKEYxVALUE() With { .BuzaiKey = "OW", .Comment = "地下壁"}
        Public Opening As New DEFKEYxVALUE() With { .BuzaiKey = "K", .Comment = "開口"}
        ''' <summary>
        ''' The entries from here down are the brace, slab and framing kinds. "V" and "VV" are
        ''' separate keys with different labels.
        ''' </summary>
        Public BRAC As New DEFKEYxVALUE() With { .BuzaiKey = "V", .Comment = "ブレース"}
        Public Slab2 As New DEFKEYxVALUE() With { .BuzaiKey = "S", .Comment = "一般スラブ"}
        Public VOID As New DEFKEYxVALUE() With { .BuzaiKey = "VS", .Comment = "中空スラブ"}
        Public FloorFraming As New DEFKEYxVALUE() With { .BuzaiKey = "Y", .Comment = "床組"}
        Public KABEG As New DEFKEYxVALUE() With { .BuzaiKey = "H", .Comment = "壁組"}
        Public VerticalBraceFraming As New DEFKEYxVALUE() With { .BuzaiKey = "VV", .Comment = "垂直ブレース組"}

        ''' <summary>
        ''' The last three entries cover splices and connections, and all of their keys start with
        ''' "J": "JC", "JG" and "JB".
        ''' </summary>
        Public ColumnSplice As New DEFKEYxVALUE() With { .BuzaiKey = "JC", .Comment = "柱継手"}
        Public GirderSplice As New DEFKEYxVALUE() With { .BuzaiKey = "JG", .Comment = "梁継手"}
        Public BeamConnection As New DEFKEYxVALUE() With { .BuzaiKey = "JB", .Comment = "小梁仕口"}
    End Class

    ''' <summary> '構造体 FOOTING</summary>
    <Serializable()> _
    Public Class FFFSTAxStructure
        ''' <summary>
        ''' Footing record. Fugo is the name, and the numeric fields describe pile-head shape, pile
        ''' spacing and pile placement, per the comments in the constructor.
        ''' </summary>
        Public Fugo As String
        Public Type As Integer
        Public KUIT As Integer

        ''' <summary>
        ''' KEI, KEI2 and KEI3 are three separate diameters, all Double and all 0.0 by default.
        ''' </summary>
        Public KEI As Double
        Public KEI2 As Double
        Public KEI3 As Double
        Public PIT As Double
        Public Aki As Double
        Public KUIL As Double
        Public KUIDep As Double
        ''' <summary>
        ''' The integer code for the pile-head fixing method. Its allowed values are listed beside
        ''' the assignment in the constructor.
        ''' </summary>
        Public KUIM As Integer

        ''' <summary>
        ''' Held as a String, even though the constructor comment lists numeric options, so any
        ''' comparison must be made against text.
        ''' </summary>
        Public DXY As String
        Public BB1 As Double
        Public BB2 As Double
        Public FH1 As Double
        Public FH2 As Double

        ''' <summary>
        ''' STE and GRI start at 0.0. The constructor comment on STE gives 0.0 as its minimum.
        ''' </summary>
        Public STE As Double
        Public GRI As Double

        ''' <summary>
        ''' Bar set for one side of the footing: three count/diameter pairs. Counts are Integer and
        ''' diameters are bar-size strings, all empty or zero at first.
        ''' </summary>
        <Serializable()> _
        Public Class FFFSTAxTEKKIN
            Public YNUM As Integer                              '縦方向鉄筋本数
            Public YKEI As String                               '縦方向鉄筋径
            Public TNUM As Integer                              '段違い鉄筋本数
            Public TKEI As String                               '段違い鉄筋径
            Public NNUM As Integer                              '根差し筋本数
            Public NKEI As String                               '根差し筋径

            Public Sub New()
                YNUM = 0                             '縦方向鉄筋本数
                YKEI = ""                            '縦方向鉄筋径
                TNUM = 0                             '段違い鉄筋本数
                TKEI = ""                            '段違い鉄筋径
                NNUM = 0                             '根差し筋本数
                NKEI = ""                            '根差し筋径
            End Sub

        End Class

        ''' <summary>
        ''' Two bar sets of the same type. The constructor gives each its own instance.
        ''' </summary>
        Public DKIN As FFFSTAxTEKKIN
        Public UKIN As FFFSTAxTEKKIN

        ''' <summary>
        ''' The tie bar is described by a diameter string and an integer count.
        ''' </summary>
        Public TunagiKEI As String
        Public TunagiNUM As Integer
        ''' <summary>
        ''' Centre and eccentricity values. Per the constructor comment these are optional and stay
        ''' 0.0 when not supplied.
        ''' </summary>
        Public CX As Double
        Public CY As Double
        Public ex As Double
        Public ey As Double
        ''' <summary>
        ''' Typ, KSOU and KLVL describe the pile class and the bearing layer; they are optional like
        ''' the values above.
        ''' </summary>
        Public Typ As String
        Public KSOU As String
        Public KLVL As Double

        Public ActiveFlag As Integer                'Data更新確認用 0=未更新 1=更新あり

        ''' <summary>
        ''' Every numeric field starts at zero and every string at "". Both bar sets are created, so
        ''' DKIN and UKIN are never Nothing on a new record.
        ''' </summary>
        Public Sub New()
            Fugo = ""                        '名称
            Type = 0                         '×　矩形：0 *　異形：1
            KUIT = 0                         '×　<杭間埋戻し形状>　1次式:1  2次式:2

            KEI = 0.0#                       '*　杭頭類型－径
            KEI2 = 0.0#                      '*　杭頭類型－径
            KEI3 = 0.0#                      '*　杭頭類型－径
            PIT = 0.0#                       '*　杭頭類型－ピッチ
            Aki = 0.0#                       '*　鉄筋中心間隔
            KUIL = 0.0#                      '＊　杭間隔
            KUIDep = 0.0#                    '*　杭頭埋込深さ
            KUIM = 0                         '* <杭頭固定方式>　剛:0 ヒンジ:1

            DXY = ""                         '* <杭配置>　×方向:1  △方向:2   
            BB1 = 0.0#                       '* <杭配置×方向間隔１>
            BB2 = 0.0#                       '* <杭配置×方向間隔２>
            FH1 = 0.0#                       '* <杭配置△方向間隔１>
            FH2 = 0.0#                       '* <杭配置△方向間隔２>

            STE = 0.0#                                '* <建込みピット勾配>  鉛直方向に対する適用勾配　　Min0.0
            GRI = 0.0#

            ' DKIN and UKIN get separate objects. If they shared one, editing the bars on one side
            ' would silently change the other side.
            DKIN = New FFFSTAxTEKKIN                 'EX：上 B：下 
            UKIN = New FFFSTAxTEKKIN
            TunagiKEI = ""
            TunagiNUM = 0

            '　 注意　必須ではないデータ Optional
            CX = 0.0#
            CY = 0.0#
            ex = 0.0#
            ey = 0.0#
            Typ = ""                            '第1,2,3種杭
            KSOU = ""                               '支持層名称
            KLVL = 0.0#                                  '支持層上端GL
            ActiveFlag = 0                                 'Data更新確認用 0=未更新 1=更新あり
        End Sub



        ''' <summary>クローンの作成</summary>
        Public Function Clone() As FFFSTAxStructure
            ' Deep copy. Both nested bar sets are cloned as well, so the copy and the source never
            ' share a FFFSTAxTEKKIN.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FFFSTAxStructure)
            End Using
        End Function
    End Class

    ''' <summary> '構造体 KUI</summary>
    <Serializable()> _
    Public Class KUISTAxStructure
        ''' <summary>
        ''' Pile record. Fugo and KuiFugo are two separate name strings.
        ''' </summary>
        Public Fugo As String                             '杭符号
        Public KuiFugo As String                          '杭符号名称

        ''' <summary>
        ''' Four diameter values in two pairs: KEI1/KEI1b and KEI2/KEI2b. All are Double and start
        ''' at 0.0.
        ''' </summary>
        Public KEI1 As Double                     ' 径
        Public KEI1b As Double                    ' 径
        Public KEI2 As Double                     ' 径
        Public KEI2b As Double
        '  主筋（φ-本数）
        <Serializable()> _
        Public Class KUISTAxMAINTEK
            ''' <summary>
            ''' Two main-bar count/diameter pairs. Counts are Integer and diameters are strings.
            ''' </summary>
            Public NUM1 As Integer                        ' 本数
            Public KEI1 As String                         ' 径
            Public NUM2 As Integer                        ' 本数
            Public KEI2 As String
            Public Sub New()
                NUM1 = 0                     ' 本数
                KEI1 = ""                    ' 径
                NUM2 = 0                     '本数
                KEI2 = ""                    '径
            End Sub
        End Class

        '   フープ筋（φ-ピッチ）
        <Serializable()> _
        Public Class KUISTAxHOOP
            ''' <summary>
            ''' A hoop is stored as a diameter string and a Double pitch.
            ''' </summary>
            Public KEI As String                          '径
            Public PIT As Double                          'ピッチ
            Public Sub New()
                KEI = ""                     '径
                PIT = 0.0#                             'ピッチ
            End Sub
        End Class

        '  主筋（φ-本数）
        <Serializable()> _
        Public Class PileStdBarSet
            ''' <summary>
            ''' A single count/diameter pair, separate from KUISTAxMAINTEK's two pairs.
            ''' </summary>
            Public NUM As Integer                         '本数 *2 
            Public KEI As String                          '径
            Public Sub New()
                NUM = 0                     '本数 *2 
                KEI = ""                    '径
            End Sub
        End Class


        ''' <summary>
        ''' The main bars, hoops and standard bar sets each come as a T/B pair of the same nested
        ''' type.
        ''' </summary>
        Public TKIN As KUISTAxMAINTEK
        Public BKIN As KUISTAxMAINTEK

        Public THOOP As KUISTAxHOOP
        Public BHOOP As KUISTAxHOOP

        ''' <summary>
        ''' This is the third T/B pair, added to the main bars and hoops above.
        ''' </summary>
        Public TKINSTD As PileStdBarSet
        Public BKINSTD As PileStdBarSet

        ''' <summary>
        ''' Integer flag starting at 0, as in the other records.
        ''' </summary>
        Public ActiveFlag As Integer            'データフラグ 0
        ''' <summary>
        ''' Creates all six nested objects, one per T/B field, so none of them is Nothing and no two
        ''' fields share an instance.
        ''' </summary>
        Public Sub New()
            Fugo = ""                ' 符号名称
            KuiFugo = ""             '杭符号名称

            KEI1 = 0.0#              '径
            KEI1b = 0.0#             '径
            KEI2 = 0.0#              '径
            KEI2b = 0.0#             '径

            TKIN = New KUISTAxMAINTEK()
            BKIN = New KUISTAxMAINTEK()

            THOOP = New KUISTAxHOOP()
            BHOOP = New KUISTAxHOOP()

            TKINSTD = New PileStdBarSet()       '主筋 本数*2
            BKINSTD = New PileStdBarSet()

            ActiveFlag = 0
        End Sub


        ''' <summary>クローンの作成</summary>
        Public Function Clone() As KUISTAxStructure
            ' Deep copy of the pile record and all six nested objects through the binary round
            ' trip.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), KUISTAxStructure)
            End Using
        End Function

    End Class

    ''' <summary> '構造体 [CCC]</summary>
    <Serializable()> _
    Public Class CCCSTAxStructure
        ''' <summary>
        ''' Column record. Bkai and Tkai are integer floor numbers, both 0 by default.
        ''' </summary>
        Public Bkai As Integer                                      '下階
        Public Tkai As Integer                                      '上階

        Public Fugo As String                                       '名称
        ''' <summary>
        ''' ST is an integer with no fixed meaning shown in this file. It starts at 0.
        ''' </summary>
        Public ST As Integer                                        '
        ''' <summary>
        ''' KEIJYO is a string. Its comment lists 'R' and 'S', and it starts as "".
        ''' </summary>
        Public KEIJYO As String                                     ' 'R'or'S'
        ''' <summary>
        ''' DX and DY are Double positions, 0.0 by default.
        ''' </summary>
        Public DX As Double
        Public DY As Double

        Public TypeRC As String                                     'TypeRC
        '主筋

        Public TKIN As RCCSTAxMAINTEK
        ''' <summary>
        ''' Every reinforcement group below is a T/B pair of one nested type. The constructor
        ''' creates all of them.
        ''' </summary>
        Public BKIN As RCCSTAxMAINTEK
        '帯筋Ａ
        Public THOOP As RCCSTAxHOOP
        Public BHOOP As RCCSTAxHOOP
        '帯筋Ｂ（鉄骨モヤ筋)
        Public TSIN As RCCSTAxSINTEK
        Public BSIN As RCCSTAxSINTEK
        '腹筋
        Public THABA As RCCSTAxHABATEK
        Public BHABA As RCCSTAxHABATEK
        'シグマ筋
        Public TSiguHoop As RCCSTAxSiguHoop
        Public BSiguHoop As RCCSTAxSiguHoop

        ''' <summary>
        ''' TypeS and TypeRC are independent strings. Nothing in this file ties one to the other.
        ''' </summary>
        Public TypeS As String                                      'TypeS
        '上端形状
        Public TPat As String                                       '形状Pat
        Public TCFT As String                                       '材質
        ''' <summary>
        ''' A steel shape is kept per direction for the T side: TXShape for X and TYShape for Y.
        ''' </summary>
        Public TXShape As SCCSTAxSHAPE                          'X方向
        Public TYShape As SCCSTAxSHAPE                          'Y方向

        '下端形状
        Public BPat As String                                       '形状
        Public BCFT As String                                       '材質
        ''' <summary>
        ''' The B side mirrors the T side: its own pattern and material strings, and its own X and Y
        ''' shape objects.
        ''' </summary>
        Public BXShape As SCCSTAxSHAPE                          'X方向
        Public BYShape As SCCSTAxSHAPE                          'Y方向
        '塔状比
        Public TOSI As String
        '端部かぶり厚さ
        Public TKbr As SCCSTAxKABURI
        ''' <summary>
        ''' A cover-thickness record is kept for each of T and B.
        ''' </summary>
        Public BKbr As SCCSTAxKABURI
        '
        Public ActiveFlag As Integer                                 'データフラグ 0

        '20141010追加
        Public JCFugo As String                             '継手符号


        ''' <summary>
        ''' Main-bar layout. There are two diameter strings and eight integer counts, split by face
        ''' (x1, x2, y1, y2) and by futo/hoso, all 0 at first.
        ''' </summary>
        <Serializable()> _
        Public Class RCCSTAxMAINTEK
            Public FKEI As String                                   '外側主筋径(当初の直径寸法を配置)
            Public HKEI As String                                   '内側主筋径(当初の直径寸法を配置)
            Public x1futo As Integer
            Public x1hoso As Integer
            Public x2futo As Integer
            Public x2hoso As Integer
            Public y1futo As Integer
            Public y1hoso As Integer
            Public y2futo As Integer
            Public y2hoso As Integer

            Public Sub New()
                FKEI = ""                    '外側主筋径
                HKEI = ""                    '内側主筋径
                x1futo = 0
                x1hoso = 0
                x2futo = 0
                x2hoso = 0
                y1futo = 0
                y1hoso = 0
                y2futo = 0
                y2hoso = 0
            End Sub

        End Class

        ''' <summary>
        ''' Hoop layout: a diameter string, X and Y set counts, a placement-type string and a pitch.
        ''' </summary>
        <Serializable()> _
        Public Class RCCSTAxHOOP
            Public KEI As String                                    '帯筋径
            Public XNUM As Integer                                  'X方向帯筋組数
            Public YNUM As Integer                                  'Y方向帯筋組数
            Public TYPS As String                                   'X方向帯筋の配置種別　集中:'1'　分散:'2'
            Public PIT As Double                                    'X方向帯筋のピッチ　ｃｍ

            Public Sub New()
                KEI = ""                     '帯筋径
                XNUM = 0                       'X方向帯筋組数
                YNUM = 0                       'Y方向帯筋組数
                TYPS = ""                  'X方向帯筋の配置種別
                PIT = 0.0#                 'X方向帯筋のピッチ　ｃｍ
            End Sub
        End Class
        ''' <summary>
        ''' Bar layout for the steel part: two diameter strings, four counts, and the Dsx/Dsy
        ''' dimensions.
        ''' </summary>
        <Serializable()> _
        Public Class RCCSTAxSINTEK
            Public FKEI As String                            '外側鉄骨筋径
            Public HKEI As String                            '内側鉄骨筋径
            Public xfuto As Integer
            Public xhoso As Integer
            Public yfuto As Integer
            Public yhoso As Integer
            Public Dsx As Double                             '断面内寸法ｘ方向  内側鉄骨のX間隔に対応
            Public Dsy As Double                             '断面内寸法ｙ方向　内側鉄骨のY間隔に対応
            Public Sub New()
                FKEI = ""                        '外側鉄骨筋径
                HKEI = ""                        '内側鉄骨筋径
                xfuto = 0
                xhoso = 0
                yfuto = 0
                yhoso = 0
                Dsx = 0.0#                       '断面内寸法ｘ方向  内側鉄骨のX間隔に対応
                Dsy = 0.0#                       '断面内寸法ｙ方向　内側鉄骨のY間隔に対応
            End Sub

        End Class
        '腹筋　追加 2012/09/28
        <Serializable()> _
        Public Class RCCSTAxHABATEK
            ''' <summary>
            ''' A diameter string and a pitch, both empty or zero on a new instance.
            ''' </summary>
            Public KEI As String                             '径
            Public PIT As Double                             'ピッチ
            Public Sub New()
                KEI = ""                        '径
                PIT = 0.0#                      'ピッチ
            End Sub
        End Class

        'シグマ筋用の構造物　2013/10/16
        <Serializable()> _
        Public Class RCCSTAxSiguHoop
            ''' <summary>
            ''' Sigma bar record: a diameter, X and Y set counts, a pitch and a material string.
            ''' </summary>
            Public KEI As String                          '径
            Public XNUM As Integer                        'X方向組数
            Public YNUM As Integer                        'Y方向組数
            Public PIT As Double                          'ピッチ
            Public Mate As String                          '鉄の材質　SS、


            Public Sub New()
                KEI = ""                     '径
                XNUM = 0                       'X方向組数
                YNUM = 0                       'Y方向組数
                PIT = 0.0#                               'ピッチ
                Mate = ""
            End Sub
            ''' <summary>
            ''' Its own Clone lets a single sigma bar record be copied without copying the whole
            ''' column record.
            ''' </summary>
            Public Function Clone() As RCCSTAxSiguHoop
                Using ms As MemoryStream = New MemoryStream()
                    Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Clone = DirectCast(bf.Deserialize(ms), RCCSTAxSiguHoop)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' Steel section: a size string plus H, B, tw, tf and r dimensions and an integer MM, all
        ''' empty or zero by default.
        ''' </summary>
        <Serializable()> _
        Public Class SCCSTAxSHAPE
            Public KEI As String
            Public HH As Double                                     'H
            Public BB As Double                                     'B
            Public TW As Double                                     'tw
            Public TF As Double                                     'tf
            Public RR As Double                                     'r
            Public MM As Integer
            Public Sub New()
                KEI = ""
                HH = 0.0#
                BB = 0.0#
                TW = 0.0#
                TF = 0.0#
                RR = 0.0#
                MM = 0
            End Sub
            ''' <summary>
            ''' A self-contained deep copy of one shape. This lets callers copy a shape from T to B
            ''' without the two then sharing an object.
            ''' </summary>
            Public Function Clone() As SCCSTAxSHAPE
                Using ms As MemoryStream = New MemoryStream()
                    Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Clone = DirectCast(bf.Deserialize(ms), SCCSTAxSHAPE)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' Four cover thicknesses, inner and outer in X and Y, stored as Double millimetres and all
        ''' 0.0 at first.
        ''' </summary>
        <Serializable()> _
        Public Class SCCSTAxKABURI
            Public WX As Double                              '内側かぶり厚さＸ方向　mm
            Public FX As Double                              '外側かぶり厚さＸ方向　mm
            Public WY As Double                              '内側かぶり厚さＹ方向　mm
            Public FY As Double                              '外側かぶり厚さＹ方向　mm
            Public Sub New()
                WX = 0.0#                   '内側かぶり厚さＸ方向　mm
                FX = 0.0#                   '外側かぶり厚さＸ方向　mm
                WY = 0.0#                   '内側かぶり厚さＹ方向　mm
                FY = 0.0#                   '外側かぶり厚さＹ方向　mm
            End Sub
        End Class

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As CCCSTAxStructure
            ' Deep copy of the column record together with all 16 nested objects: main bars,
            ' hoops, steel bars, side bars, sigma bars, four shapes and two covers.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), CCCSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Sets every scalar to zero or "" and creates all 16 nested objects, so any T or B
        ''' sub-record can be read without a Nothing check.
        ''' </summary>
        Public Sub New()
            Bkai = 0                         '下階
            Tkai = 0                         '上階

            Fugo = ""                '名称
            ST = 0
            KEIJYO = ""              ' 'R'or'S'
            DX = 0.0#                           'ＸDir位置
            DY = 0.0#                           'ＹDir位置

            TypeRC = ""                 'TypeRC
            '主筋
            TKIN = New RCCSTAxMAINTEK()
            '帯筋Ａ
            THOOP = New RCCSTAxHOOP()
            '帯筋Ｂ（鉄骨モヤ筋)
            TSIN = New RCCSTAxSINTEK()
            ' The B side's objects are created separately from the T side's, so T and B never
            ' refer to the same instance.
            THABA = New RCCSTAxHABATEK()                      '追加 2012/09/28
            BKIN = New RCCSTAxMAINTEK()
            BHOOP = New RCCSTAxHOOP()
            BSIN = New RCCSTAxSINTEK()
            BHABA = New RCCSTAxHABATEK
            'シグマ筋
            TSiguHoop = New RCCSTAxSiguHoop()
            BSiguHoop = New RCCSTAxSiguHoop()

            TypeS = ""                  'TypeS
            '形状
            '上端形状
            TPat = ""                   '形状Pat
            TCFT = ""                   '材質
            ' Four separate shape objects; the X and Y shapes of one side are not shared either.
            TXShape = New SCCSTAxSHAPE      'X方向
            TYShape = New SCCSTAxSHAPE      'Y方向

            '下端形状
            BPat = ""                   '形状
            BCFT = ""                   '材質
            BXShape = New SCCSTAxSHAPE      'X方向
            BYShape = New SCCSTAxSHAPE      'Y方向

            TOSI = ""
            '端部かぶり厚さ
            TKbr = New SCCSTAxKABURI
            BKbr = New SCCSTAxKABURI

            ActiveFlag = 0                               'データフラグ 0
            JCFugo = ""             '継手しょり追加　2014/10
        End Sub
    End Class


    '構造体 NNN
    <Serializable()> _
    Public Class NNNSTAxStructure
        ''' <summary>
        ''' Base record. Per its comment, Kai uses -1 for "not used", but the constructor sets it to
        ''' 0.
        ''' </summary>
        Public Kai As Integer               '-1= 使用せず 0～ 
        Public Fugo As String              '符号
        Public Pat As String               '型板名称
        Public DX As Double
        Public DY As Double
        Public HH As Double

        ''' <summary>
        ''' The main bars are a diameter string with X and Y set counts; the hoop is a diameter
        ''' string and a pitch.
        ''' </summary>
        Public SYUKEI As String           '主筋
        Public SYUXNUM As Integer           '主筋Ｘ方向組数
        Public SYUYNUM As Integer           '主筋Ｙ方向組数

        Public HOOPKEI As String           'フープ筋
        Public HOOPPIT As Double

        ''' <summary>
        ''' Bolt layout in one direction. It holds an integer KEI, spacing, count, edge distance,
        ''' required rows, reference level and pitch, all zero by default.
        ''' </summary>
        <Serializable()> _
        Public Class NNNSTAxSTDBOLT
            Public KEI As Integer
            Public H As Double               '間隔
            Public N As Integer              '本数
            Public E As Double               '縁端距離
            Public M As Integer              '必要列数
            Public Level As Double           '基準レベル
            Public PIT As Double             'PITCH

            Public Sub New()
                KEI = 0
                H = 0.0#
                N = 0
                E = 0.0#
                M = 0
                Level = 0.0#
                PIT = 0.0#

            End Sub
        End Class

        ''' <summary>
        ''' One bolt layout per direction, each its own object.
        ''' </summary>
        Public XBOLT As NNNSTAxSTDBOLT       'X方向
        Public YBOLT As NNNSTAxSTDBOLT       'Y方向

        Public ActiveFlag As Integer          'データフラグ 0

        ''' <summary>
        ''' Zeroes all numbers, empties all strings and creates both bolt layouts.
        ''' </summary>
        Public Sub New()
            Kai = 0
            Fugo = ""               ' 符号名称
            Pat = ""                ' 型板名称

            DX = 0.0#
            DY = 0.0#
            HH = 0.0#

            SYUKEI = ""             ' 主筋 径
            SYUXNUM = 0                   ' 主筋 X方向本数
            SYUYNUM = 0                   ' 主筋 Y方向本数
            HOOPKEI = ""            ' フープ筋 径
            HOOPPIT = 0.0#
            XBOLT = New NNNSTAxSTDBOLT()       'X方向
            YBOLT = New NNNSTAxSTDBOLT()

            ActiveFlag = 0                          'データフラグ 0
        End Sub

        ''' <summary>クローンの作成</summary>
        Public Function Clone() As NNNSTAxStructure
            ' Deep copy, including both bolt layouts.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), NNNSTAxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Base plate record. Kai follows the same -1/0 convention as the record above and also starts
    ''' at 0.
    ''' </summary>
    <Serializable()> _
    Public Class BPLSTAxStructure
        Public Kai As Integer               '-1= 使用せず 0～
        Public Fugo As String                               '符号
        Public Pat As String
        Public Type As String
        ''' <summary>
        ''' TT and LV are Double values and MM is an integer. All start at zero.
        ''' </summary>
        Public TT As Double
        Public MM As Integer

        Public LV As Double

        'ANGIRU
        Public ANKDD As Integer
        Public ANKMM As Integer
        Public ANKLL As Integer
        Public ANKE1 As Double
        Public ANKE2 As Double
        Public ANKN1 As Integer
        Public ANKN2 As Integer
        Public ANKL1 As Double
        Public ANKL2 As Double
        Public ANKSB As Double

        Public ActiveFlag As Integer

        ''' <summary>
        ''' Resets every field to zero or "". This record has no nested objects.
        ''' </summary>
        Public Sub New()
            Kai = 0                 '-1= 使用せず 0～
            Fugo = ""                             '符号
            Pat = ""
            Type = ""
            TT = 0.0#
            MM = 0

            LV = 0.0#

            ANKDD = 0
            ANKMM = 0
            ANKLL = 0
            ANKE1 = 0.0#
            ANKE2 = 0.0#
            ANKN1 = 0
            ANKN2 = 0
            ANKL1 = 0.0#
            ANKL2 = 0.0#
            ANKSB = 0.0#
            ActiveFlag = 0
        End Sub
        ''' <summary>クローンの作成</summary>
        Public Function Clone() As BPLSTAxStructure
            ' Deep copy through the binary round trip. With only scalars and strings, the copy
            ' matches the source field by field.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), BPLSTAxStructure)
            End Using
        End Function
    End Class

    '//////////////////////////////////////////////////////CBP
    <Serializable()> _
    Public Class CBPSTAxStructure
        ''' <summary>
        ''' Column-base product record. Kai uses -1 for "not used", per its comment, and starts at
        ''' 0.
        ''' </summary>
        Public Kai As Integer               '-1= 使用せず 0～15 建て方１と2の兼用
        Public Fugo As String               '符号
        Public ProductName As String     '製品名
        Public ModelName As String    '品番

        '建て方２　共通
        '基準レベル
        Public LV As Double

        ''' <summary>
        ''' Pat is not assigned in the constructor below, so it is Nothing on a new instance rather
        ''' than "".
        ''' </summary>
        Public Pat As String


        <Serializable()> _
        Public Class CBPSTAxPLATE
            ''' <summary>
            ''' Plate data: a type string, sizes Bx, By and TT, offsets dx/dy and ex/ey, and a
            ''' material string MM.
            ''' </summary>
            Public Type As String                       'TypeR type_P
            Public Bx As Double
            Public By As Double
            Public TT As Double
            Public dx As Double
            Public dy As Double
            Public ex As Double
            Public ey As Double
            Public MM As String

            Public Sub New()
                Type = ""
                Bx = 0.0#
                By = 0.0#
                TT = 0.0#
                dx = 0.0#
                dy = 0.0#
                ex = 0.0#
                ey = 0.0#
                MM = ""
            End Sub
        End Class

        <Serializable()> _
        Public Class CBPSTAxBOLT
            ''' <summary>
            ''' Bolt data: three X and three Y distances, plus AB, LL, LT and MM. Both AB and MM are
            ''' strings here.
            ''' </summary>
            Public ex1 As Double                   'external
            Public ex2 As Double
            Public ex3 As Double
            Public ey1 As Double                   'external
            Public ey2 As Double
            Public ey3 As Double

            Public AB As String
            Public LL As Double
            Public LT As Double
            Public MM As String

            Public Sub New()
                ex1 = 0.0#
                ex2 = 0.0#
                ex3 = 0.0#
                ey1 = 0.0#
                ey2 = 0.0#
                ey3 = 0.0#
                AB = ""
                LL = 0.0#
                LT = 0.0#
                MM = ""
            End Sub
        End Class


        ''' <summary>
        ''' Plate and bolt are single objects rather than T/B pairs, and the constructor creates
        ''' both.
        ''' </summary>
        Public Plate As CBPSTAxPLATE
        Public Bolt As CBPSTAxBOLT

        Public ActiveFlag As Integer            'データフラグ 0

        ''' <summary>
        ''' Sets the scalar fields and creates the plate and bolt objects. Every string except Pat
        ''' starts as "".
        ''' </summary>
        Public Sub New()
            Kai = 0                         '-1= 使用せず 0～
            Fugo = ""                  '符号
            ProductName = ""           '製品名
            ModelName = ""           '品番

            '基準レベル
            LV = 0.0#
            '
            Plate = New CBPSTAxPLATE()
            Bolt = New CBPSTAxBOLT()
            ActiveFlag = 0
        End Sub
        ''' <summary>クローンの作成</summary>
        Public Function Clone() As CBPSTAxStructure
            ' Deep copy including the plate and bolt objects. Pat carries over as-is, Nothing
            ' included.
            Using ms As MemoryStream = New MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), CBPSTAxStructure)
            End Using
        End Function
    End Class


    '構造体 GGG&JGG
    <Serializable()> _
    Public Partial Class GGGSTAxStructure

        '端部主筋

        '端部スターラップ

        '端部補強筋


        ' '断面形状・・・・・JＧ0,2のみ

        '端部かぶり厚さ

        '20141008追加

    End Class


End Class
End Namespace
