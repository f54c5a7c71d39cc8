' Holds the default captions and layout settings for a family of list sheets, plus drawing base
' records, each as a class whose public fields start at built-in values. Each class except
' EstMojiListCommonxStructure carries Serializable. All classes but EstSekoTagCtrlxStructure
' define a Clone that deep-copies the object by writing it through a BinaryFormatter into a
' MemoryStream and reading it back, so nested objects are copied rather than shared. The two
' DrawBase control classes each own a fixed set of EstDrawBasexStructure records, made by passing
' a kind number from 0 to 5 to a constructor that picks one of six preset routines.
' EstSekoTagCtrlxStructure builds six EstSekoTagxStructure records from the numbers 1 to 6 in the
' same way.
Option Explicit On
Namespace GarroLor
Partial Public Class FileFormat
    '*******************************************************************************
    Partial Public Class EstMojiListCommonxStructure
        ''' <summary>
        ''' Makes a deep copy by serializing this object into an in-memory stream and deserializing
        ''' it again, so the result shares no reference-type field with the original.
        ''' BinaryFormatter.Serialize throws a SerializationException unless the runtime type is
        ''' marked Serializable, and every object it reaches through the fields must be serializable
        ''' too, so adding a field of a non-serializable type would make each Clone call fail.
        ''' </summary>
        Public Function Clone() As EstMojiListCommonxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' After Serialize the stream position sits at the end of the data, and rewinding
                ' to 0 is what lets Deserialize read the object back instead of failing at end of
                ' stream.
                ms.Position = 0
                ' Deserialize runs no constructor or field initializer, so every field of the copy
                ' holds the value taken from Me, not the class default; the stream's root object
                ' is Me, so the DirectCast only restores the static type.
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListCommonxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListHariPosNamexStructure
        ''' <summary>
        ''' Default caption text for each position label, one field per label, so a caller can
        ''' change any label without touching the others.
        ''' </summary>
        Public WholeSection As String = "全断面"           'LIST_POS_A
        Public EndPart As String = "端部"                  'LIST_POS_E2
        Public CenterPart As String = "中央"               'LIST_POS_C2
        Public LeftEnd As String = "左端"                  'LIST_POS_LL
        Public CenterRightPart As String = "中央・右端"    'LIST_POS_CR
        Public LeftCenterPart As String = "左端・中央"     'LIST_POS_LC
        Public RightEnd As String = "右端"                 'LIST_POS_RR
        Public CantiBase As String = "元端"                'LIST_POS_CantiBase
        Public CantiTip As String = "先端"                 'LIST_POS_CantiTip
        ''' <summary>
        ''' LeftEndLabel, CenterLabel and RightEndLabel start with the same text as LeftEnd,
        ''' CenterPart and RightEnd, and OciCenter also matches CenterPart; they are still separate
        ''' fields, so changing one leaves the matching ones as they were.
        ''' </summary>
        Public LeftEndLabel As String = "左端"             'LIST_POS_L3
        Public CenterLabel As String = "中央"              'LIST_POS_C3
        Public RightEndLabel As String = "右端"            'LIST_POS_R3
        Public OuterEnd As String = "外端"                 'LIST_POS_OciO
        Public OciCenter As String = "中央"                'LIST_POS_OciC
        Public InnerEnd As String = "内端"                 'LIST_POS_OciI
        ''' <summary>
        ''' The only non-string field in this class; it starts at 0 and is copied by Clone along
        ''' with the strings.
        ''' </summary>
        Public Dan3TanbuType As Integer = 0                'LIST_POS_3段部材
        ''' <summary>
        ''' Uses the same serialize-and-read-back copy as EstMojiListCommonxStructure.Clone, cast to
        ''' this class; with only strings and an Integer inside, the copy is fully independent of
        ''' the source.
        ''' </summary>
        Public Function Clone() As EstMojiListHariPosNamexStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListHariPosNamexStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListTekkinNamexStructure
        ''' <summary>
        ''' Each of the twelve rebar name fields defaults to its own diameter designation, so the
        ''' names appear unchanged until a caller overwrites one; there is no field for any size
        ''' between the ones listed.
        ''' </summary>
        Public TekNameD10 As String = "D10"     '鉄筋 D10
        Public TekNameD13 As String = "D13"     '鉄筋 D13
        Public TekNameD16 As String = "D16"     '鉄筋 D16
        Public TekNameD19 As String = "D19"     '鉄筋 D19
        Public TekNameD22 As String = "D22"     '鉄筋 D22
        Public TekNameD25 As String = "D25"     '鉄筋 D25
        Public TekNameD29 As String = "D29"     '鉄筋 D29
        Public TekNameD32 As String = "D32"     '鉄筋 D32
        Public TekNameD35 As String = "D35"     '鉄筋 D35
        Public TekNameD38 As String = "D38"     '鉄筋 D38
        Public TekNameD41 As String = "D41"     '鉄筋 D41
        Public TekNameD51 As String = "D51"     '鉄筋 D51
        ''' <summary>
        ''' The returned copy carries this object's current twelve names, not the initializer
        ''' defaults.
        ''' </summary>
        Public Function Clone() As EstMojiListTekkinNamexStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListTekkinNamexStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListCCCxStructure
        ''' <summary>
        ''' Both titles live in one settings object together with the frame widths and heights, so a
        ''' single instance and a single Clone carry the settings for both lists.
        ''' </summary>
        Public TitleCCC As String = "柱リスト"
        Public TitlePPP As String = "間柱リスト"
        Public DanOnOff1 As Integer = 0
        Public DanOnOff2 As Integer = 0
        Public MatomeXY As Integer = 1
        Public WakuWidth1 As Double = 20.0#
        Public WakuWidth2 As Double = 8.0#
        Public WakuWidth3 As Double = 50.0#
        Public WakuHeight1 As Double = 6.0#
        Public WakuHeight2 As Double = 6.0#
        Public WakuHeight3 As Double = 35.0#     '枠高さ（1段目）
        Public WakuHeight4 As Double = 35.0#     '枠高さ（2段目）
        Public ColBaseRows As Integer = 3
        ''' <summary>
        ''' Copies the titles, switches and frame sizes, so edits made to the copy do not reach the
        ''' instance it came from.
        ''' </summary>
        Public Function Clone() As EstMojiListCCCxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListCCCxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListGGGxStructure
        ''' <summary>
        ''' Four list titles share this object; the Waku1 fields and the Waku2 fields form two
        ''' separate groups of frame sizes, each with its own widths and heights.
        ''' </summary>
        Public TitleGGG As String = "大梁リスト"
        Public TitleCGG As String = "片持梁リスト"
        Public TitleBBB As String = "小梁リスト"
        Public TitleCBB As String = "片持小梁リスト"
        Public LayoutMode As Integer = 1    '納まり／非納まり兼用
        Public Waku1DanRow As Integer = 3
        Public Waku1Width1 As Double = 25.0#
        Public Waku1Width2 As Double = 50.0#
        Public Waku1Height1 As Double = 6.0#
        Public Waku1Height2 As Double = 6.0#
        Public Waku2Yobi As Integer = 0
        Public Waku2Bikou As Integer = 0
        Public Waku2Width1 As Double = 25.0#
        Public Waku2Width2 As Double = 20.0#
        Public Waku2Width3 As Double = 15.0#
        Public Waku2Width4 As Double = 50.0#
        Public Waku2Width5 As Double = 20.0#
        Public Waku2Height1 As Double = 6.0#
        Public Waku2Height2 As Double = 6.0#
        ''' <summary>
        ''' The deep copy includes all four titles and both frame groups.
        ''' </summary>
        Public Function Clone() As EstMojiListGGGxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListGGGxStructure)
            End Using
        End Function
    End Class

    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListBRAxStructure
        ''' <summary>
        ''' One title plus two widths and two heights; every size field is a Double.
        ''' </summary>
        Public Title As String = "ブレースリスト"
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 55.0#
        Public WakuHeight1 As Double = 6.0#
        Public WakuHeight2 As Double = 6.0#
        ''' <summary>
        ''' Returns a copy made by the BinaryFormatter round trip, cast back to
        ''' EstMojiListBRAxStructure.
        ''' </summary>
        Public Function Clone() As EstMojiListBRAxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListBRAxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListWWWxStructure
        ''' <summary>
        ''' RowsO, RowsI and RowsB each pair with a switch, OnOffO, OnOffI and OnOffB. All three row
        ''' counts start at 7, while only the first two switches start at 1 and the third at 0.
        ''' </summary>
        Public Title As String = "壁リスト"
        Public RowsO As Integer = 7
        Public OnOffO As Integer = 1
        Public RowsI As Integer = 7
        Public OnOffI As Integer = 1
        Public RowsB As Integer = 7
        Public OnOffB As Integer = 0
        ''' <summary>
        ''' Nine widths and two heights; widths 4 and 5 start at 23 and widths 6 to 8 at 18.
        ''' </summary>
        Public WakuWidth1 As Double = 25.0#
        Public WakuWidth2 As Double = 15.0#
        Public WakuWidth3 As Double = 10.0#
        Public WakuWidth4 As Double = 23.0#
        Public WakuWidth5 As Double = 23.0#
        Public WakuWidth6 As Double = 18.0#
        Public WakuWidth7 As Double = 18.0#
        Public WakuWidth8 As Double = 18.0#
        Public WakuWidth9 As Double = 40.0#
        Public WakuHeight1 As Double = 12.0#
        Public WakuHeight2 As Double = 9.0#
        ''' <summary>
        ''' The copy keeps the row counts and switches as they are now, not their initial values.
        ''' </summary>
        Public Function Clone() As EstMojiListWWWxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListWWWxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListBWWxStructure
        ''' <summary>
        ''' Uses the same nine-width, two-height frame field names as EstMojiListWWWxStructure but
        ''' has no row counts or switches; widths 3 through 8 all start at 23.
        ''' </summary>
        Public Title As String = "地下壁リスト"
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 10.0#
        Public WakuWidth3 As Double = 23.0#
        Public WakuWidth4 As Double = 23.0#
        Public WakuWidth5 As Double = 23.0#
        Public WakuWidth6 As Double = 23.0#
        Public WakuWidth7 As Double = 23.0#
        Public WakuWidth8 As Double = 23.0#
        Public WakuWidth9 As Double = 40.0#
        Public WakuHeight1 As Double = 12.0#
        Public WakuHeight2 As Double = 9.0#
        ''' <summary>
        ''' Returns an independent copy of the title and all eleven frame sizes.
        ''' </summary>
        Public Function Clone() As EstMojiListBWWxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListBWWxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListSSSxStructure
        Public Title As String = "スラブリスト"
        ''' <summary>
        ''' AxAyOnOff has no initializer, so it starts at the Integer default of 0; it is the only
        ''' field in the list setting classes left to the language default.
        ''' </summary>
        Public AxAyOnOff As Integer
        ''' <summary>
        ''' This class has ten widths, one more than the wall list classes, and the tenth starts at
        ''' 40.
        ''' </summary>
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 10.0#
        Public WakuWidth3 As Double = 13.0#
        Public WakuWidth4 As Double = 22.0#
        Public WakuWidth5 As Double = 22.0#
        Public WakuWidth6 As Double = 22.0#
        Public WakuWidth7 As Double = 22.0#
        Public WakuWidth8 As Double = 22.0#
        Public WakuWidth9 As Double = 22.0#
        Public WakuWidth10 As Double = 40.0#
        Public WakuHeight1 As Double = 12.0#
        Public WakuHeight2 As Double = 12.0#
        ''' <summary>
        ''' The deep copy includes AxAyOnOff as it currently stands.
        ''' </summary>
        Public Function Clone() As EstMojiListSSSxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListSSSxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListKUIxStructure
        Public Title As String = "杭リスト"
        Public YobiWaku As Integer = 2         '予備項目の項目巾（mm）
        ''' <summary>
        ''' Widths 1 to 5 and 8 are plain frame widths, and the two widths tagged for three-stage
        ''' piles both start at 20.
        ''' </summary>
        Public WakuWidth1 As Double = 10.0#
        Public WakuWidth2 As Double = 15.0#
        Public WakuWidth3 As Double = 15.0#
        Public WakuWidth4 As Double = 15.0#
        Public WakuWidth5 As Double = 15.0#
        Public WakuWidth6 As Double = 20.0#    '3段杭
        Public WakuWidth7 As Double = 20.0#    '3段杭
        Public WakuWidth8 As Double = 40.0#
        Public WakuHeight1 As Double = 18.0#
        Public WakuHeight2 As Double = 6.0#
        ''' <summary>
        ''' Copies YobiWaku and all frame sizes into a new instance.
        ''' </summary>
        Public Function Clone() As EstMojiListKUIxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListKUIxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListKUSxStructure
        ''' <summary>
        ''' Seven widths, all starting at 15, followed by two heights.
        ''' </summary>
        Public Title As String = "杭集計表"
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 15.0#
        Public WakuWidth3 As Double = 15.0#
        Public WakuWidth4 As Double = 15.0#
        Public WakuWidth5 As Double = 15.0#
        Public WakuWidth6 As Double = 15.0#
        Public WakuWidth7 As Double = 15.0#
        Public WakuHeight1 As Double = 9.0#
        Public WakuHeight2 As Double = 8.0#
        ''' <summary>
        ''' Round trip through BinaryFormatter, cast to EstMojiListKUSxStructure.
        ''' </summary>
        Public Function Clone() As EstMojiListKUSxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListKUSxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListCJJxStructure
        ''' <summary>
        ''' KubiOnOff is an Integer switch that starts at 0. This class has six widths, one more
        ''' than EstMojiListGJJxStructure, which otherwise uses the same field names and the same
        ''' starting heights of 18 and 6.
        ''' </summary>
        Public Title As String = "柱継手リスト"
        Public KubiOnOff As Integer = 0
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 25.0#
        Public WakuWidth3 As Double = 40.0#
        Public WakuWidth4 As Double = 12.0#
        Public WakuWidth5 As Double = 15.0#
        Public WakuWidth6 As Double = 40.0#
        Public WakuHeight1 As Double = 18.0#
        Public WakuHeight2 As Double = 6.0#
        ''' <summary>
        ''' Returns a copy that includes KubiOnOff and all six widths.
        ''' </summary>
        Public Function Clone() As EstMojiListCJJxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListCJJxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstMojiListGJJxStructure
        Public Title As String = "梁継手リスト"
        Public KubiOnOff As Integer = 0
        Public WakuWidth1 As Double = 15.0#
        Public WakuWidth2 As Double = 40.0#
        Public WakuWidth3 As Double = 12.0#
        Public WakuWidth4 As Double = 15.0#
        Public WakuWidth5 As Double = 40.0#
        Public WakuHeight1 As Double = 18.0#
        Public WakuHeight2 As Double = 6.0#
        ''' <summary>
        ''' Returns a copy that includes KubiOnOff and all five widths.
        ''' </summary>
        Public Function Clone() As EstMojiListGJJxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstMojiListGJJxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstDrawBaseKozoCtrlxStructure
        ''' <summary>
        ''' TblID, TableName and UseFlag are filled only by the three-argument constructor; the
        ''' empty constructor leaves them at 0 and empty strings.
        ''' </summary>
        Public TblID As Integer = 0
        Public TableName As String = ""
        Public UseFlag As String = ""
        ''' <summary>
        ''' Neither constructor sets TableVersion, so it stays 0 unless a caller assigns it.
        ''' </summary>
        Public TableVersion As Integer = 0
        'レコード
        Public DrawBaseKozoCommon As EstDrawBasexStructure = New EstDrawBasexStructure(0)
        ''' <summary>
        ''' Field initializers run in both constructors before their bodies, so every instance, even
        ''' one made with the empty New, owns four records built with kinds 0 to 3 in order: the
        ''' Common, Fuse, Jiku and Shosai presets.
        ''' </summary>
        Public DrawBaseKozoFuse As EstDrawBasexStructure = New EstDrawBasexStructure(1)
        Public DrawBaseKozoJiku As EstDrawBasexStructure = New EstDrawBasexStructure(2)
        Public DrawBaseKozoShosai As EstDrawBasexStructure = New EstDrawBasexStructure(3)
        '**新しいインスタンス**
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Sets only the three identity fields; the records keep the presets that their
        ''' initializers gave them.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String)
            TblID = no
            TableName = TblName
            UseFlag = use
        End Sub
        '**自分のコピーを返す**
        Public Function Clone() As EstDrawBaseKozoCtrlxStructure
            ' EstDrawBasexStructure is Serializable too, so the four nested records are serialized
            ' with this object, and the copy gets new record instances instead of references to
            ' the originals.
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstDrawBaseKozoCtrlxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstDrawBaseSekoCtrlxStructure
        ''' <summary>
        ''' Follows the same identity-field and constructor pattern as
        ''' EstDrawBaseKozoCtrlxStructure, with TableVersion again left at 0, but holds two records.
        ''' </summary>
        Public TblID As Integer = 0
        Public TableName As String = ""
        Public UseFlag As String = ""
        Public TableVersion As Integer = 0
        'レコード
        Public DrawBaseSekoFuse As EstDrawBasexStructure = New EstDrawBasexStructure(4)
        ''' <summary>
        ''' Kinds 4 and 5 select the NewSekoFuse and NewSekoDanmen presets, so both records exist
        ''' after either constructor.
        ''' </summary>
        Public DrawBaseSekoDanmen As EstDrawBasexStructure = New EstDrawBasexStructure(5)
        '**新しいインスタンス**
        Public Sub New()
        End Sub
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String)
            TblID = no
            TableName = TblName
            UseFlag = use
        End Sub
        '**自分のコピーを返す**
        Public Function Clone() As EstDrawBaseSekoCtrlxStructure
            ' Copies both nested records along with the identity fields and TableVersion.
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstDrawBaseSekoCtrlxStructure)
            End Using
        End Function
    End Class
    '-------------------------------------------------------------------------------
    <Serializable()> Public Class EstDrawBasexStructure
        ''' <summary>
        ''' One drawing base record: a kind number, seven title strings, a scale, a title height and
        ''' a frame switch. Each of the four sides L, D, R and U has its own margin, space switch
        ''' and two area sizes.
        ''' </summary>
        Public ZumenBaseKind As Integer
        Public Title1 As String
        Public Title2 As String
        Public Title3 As String
        Public Title4 As String
        Public Title5 As String
        Public Title6 As String
        Public Title7 As String
        Public Scale As Double
        Public BoxROnOff As Integer     'On:枠を描く Off：枠は描かない 
        Public TitleHeight As Double
        '空けの自動算出フラグ
        Public AutoCalcAki As Integer   'On:自動算出 Off:任意
        '空けの情報
        Public AkiL As Double
        Public AkiD As Double
        Public AkiR As Double
        Public AkiU As Double
        '寸法枠1：外枠を描く　寸法文字A：伏図内名称A
        Public SpaceOnOffL As Integer
        Public TnameAreaL As Double
        Public SunpoAreaL As Double
        '寸法枠1：外枠を描く　寸法文字D：伏図内名称D
        Public SpaceOnOffD As Integer
        Public TnameAreaD As Double
        Public SunpoAreaD As Double
        '寸法枠2：外枠を描く　寸法文字R：伏図内名称R
        Public SpaceOnOffR As Integer
        Public TnameAreaR As Double
        Public SunpoAreaR As Double
        '寸法枠2：外枠を描く　寸法文字U：伏図内名称U
        Public SpaceOnOffU As Integer
        Public TnameAreaU As Double
        Public SunpoAreaU As Double
        ''' <summary>
        ''' Only NewCommon sets CircleOnOff and CircleD; the other presets leave them holding
        ''' whatever value they already had.
        ''' </summary>
        Public CircleOnOff As Integer
        Public CircleD As Double
        '*****************************************************************************************************
        Public Sub New()
            ' Sets every field explicitly, with titles as empty strings rather than Nothing and
            ' numbers as 0. The Kind constructor does not call this, so any field a preset skips
            ' keeps the language default instead, which leaves titles as Nothing.
            ZumenBaseKind = 0
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Title4 = ""
            Title5 = ""
            Title6 = ""
            Title7 = ""
            Scale = 0
            BoxROnOff = 0
            TitleHeight = 0
            AutoCalcAki = 0
            AkiL = 0
            AkiD = 0
            AkiR = 0
            AkiU = 0
            SpaceOnOffL = 0
            TnameAreaL = 0
            SunpoAreaL = 0
            SpaceOnOffD = 0
            TnameAreaD = 0
            SunpoAreaD = 0
            SpaceOnOffR = 0
            TnameAreaR = 0
            SunpoAreaR = 0
            SpaceOnOffU = 0
            TnameAreaU = 0
            SunpoAreaU = 0
            CircleOnOff = 0
            CircleD = 0
        End Sub
        Public Sub New(ByVal Kind As Integer)
            ' Picks a preset by kind: 0 Common, 1 Fuse, 2 Jiku, 3 Shosai, 4 SekoFuse, 5
            ' SekoDanmen. Any other value matches no Case and leaves every field at its language
            ' default. For example, New EstDrawBasexStructure(3) runs NewShosai and ends with
            ' Scale 30, AkiD 40 and TnameAreaL 25, while CircleD stays 0.
            Select Case Kind
                Case 0
                    NewCommon()
                Case 1  '伏図作成ファイル　基礎伏図
                    NewFuse()
                Case 2  '伏図作成ファイル　軸組図
                    NewJiku()
                Case 3  '伏図作成ファイル　詳細図
                    NewShosai()
                Case 4
                    NewSekoFuse()
                Case 5
                    NewSekoDanmen()
            End Select
        End Sub
        Public Sub NewCommon()
            ' This preset sets only three fields. Run from the Kind constructor, it leaves the
            ' titles as Nothing and the scale and margins at 0. Called on an existing record, it
            ' changes only ZumenBaseKind and the circle settings.
            ZumenBaseKind = 0
            '真円
            CircleOnOff = 1
            CircleD = 10
        End Sub
        Public Sub NewFuse()
            ' Each of the five other presets sets ZumenBaseKind to its own kind number and assigns
            ' every field except the circle pair. Calling one on an existing record therefore
            ' overwrites all seven titles, some with empty text, but keeps CircleOnOff and
            ' CircleD.
            ZumenBaseKind = 1
            ' Titles containing @FL, @DW or @XY are stored exactly as written; nothing in this
            ' class replaces those tokens.
            Title1 = "基礎伏図"
            Title2 = "杭伏図"
            Title3 = "@FL 階伏図形式柱リスト"
            Title4 = "柱芯関係図"
            Title5 = "アンカープラン"
            Title6 = "@FL 階柱壁 @FL 階床伏図"
            Title7 = "@DW 階柱壁 @FL 階床伏図"
            Scale = 100.0
            BoxROnOff = 1
            TitleHeight = 10.0
            AutoCalcAki = 1
            AkiL = 20.0
            AkiD = 20.0
            AkiR = 20.0
            AkiU = 20.0
            SpaceOnOffL = 1
            TnameAreaL = 20.0
            SunpoAreaL = 20.0
            SpaceOnOffD = 1
            TnameAreaD = 20.0
            SunpoAreaD = 20.0
            SpaceOnOffR = 0
            TnameAreaR = 20.0
            SunpoAreaR = 20.0
            SpaceOnOffU = 0
            TnameAreaU = 20.0
            SunpoAreaU = 20.0
        End Sub
        Public Sub NewJiku()
            ' Differs from NewFuse in having a single title, BoxROnOff 0 and a bottom margin AkiD
            ' of 40 instead of 20; the side area sizes stay at 20.
            ZumenBaseKind = 2
            Title1 = "@XY 通り軸組図"
            Title2 = ""
            Title3 = ""
            Title4 = ""
            Title5 = ""
            Title6 = ""
            Title7 = ""
            Scale = 100.0
            BoxROnOff = 0
            TitleHeight = 10.0
            AutoCalcAki = 1
            AkiL = 20.0
            AkiD = 40.0
            AkiR = 20.0
            AkiU = 20.0
            SpaceOnOffL = 1
            TnameAreaL = 20.0
            SunpoAreaL = 20.0
            SpaceOnOffD = 1
            TnameAreaD = 20.0
            SunpoAreaD = 20.0
            SpaceOnOffR = 0
            TnameAreaR = 20.0
            SunpoAreaR = 20.0
            SpaceOnOffU = 0
            TnameAreaU = 20.0
            SunpoAreaU = 20.0
        End Sub
        Public Sub NewShosai()
            ' Keeps the NewJiku margins but uses scale 30 and an area of 25 for both TnameAreaL
            ' and SunpoAreaL; it sets two titles.
            ZumenBaseKind = 3
            Title1 = "@XY 通り配筋詳細図"
            Title2 = "@XY 通り鉄骨詳細図"
            Title3 = ""
            Title4 = ""
            Title5 = ""
            Title6 = ""
            Title7 = ""
            Scale = 30.0
            BoxROnOff = 0
            TitleHeight = 10.0
            AutoCalcAki = 1
            AkiL = 20.0
            AkiD = 40.0
            AkiR = 20.0
            AkiU = 20.0
            SpaceOnOffL = 1
            TnameAreaL = 25.0
            SunpoAreaL = 25.0
            SpaceOnOffD = 1
            TnameAreaD = 20.0
            SunpoAreaD = 20.0
            SpaceOnOffR = 0
            TnameAreaR = 20.0
            SunpoAreaR = 20.0
            SpaceOnOffU = 0
            TnameAreaU = 20.0
            SunpoAreaU = 20.0
        End Sub

        Public Sub NewSekoFuse()
            ' Uses scale 50 with the frame switch on and all four margins at 20, matching NewFuse
            ' apart from the scale and the titles.
            ZumenBaseKind = 4
            Title1 = "@FL 階躯体図"
            Title2 = "@FL 階躯体図"
            Title3 = "@FL 階柱壁  @FL 階床鉄骨伏図"
            Title4 = "@DW 階柱壁  @FL 階床鉄骨伏図"
            Title5 = ""
            Title6 = ""
            Title7 = ""
            Scale = 50.0
            BoxROnOff = 1
            TitleHeight = 10.0
            AutoCalcAki = 1
            AkiL = 20.0
            AkiD = 20.0
            AkiR = 20.0
            AkiU = 20.0
            SpaceOnOffL = 1
            TnameAreaL = 20.0
            SunpoAreaL = 20.0
            SpaceOnOffD = 1
            TnameAreaD = 20.0
            SunpoAreaD = 20.0
            SpaceOnOffR = 0
            TnameAreaR = 20.0
            SunpoAreaR = 20.0
            SpaceOnOffU = 0
            TnameAreaU = 20.0
            SunpoAreaU = 20.0
        End Sub

        Public Sub NewSekoDanmen()
            ' Matches the NewJiku margins and switches, including AkiD 40 and BoxROnOff 0, but
            ' with scale 50 and three titles.
            ZumenBaseKind = 5
            Title1 = "@XY 施工断面図（基礎）"
            Title2 = "@XY 施工断面図"
            Title3 = "@XY 通り鉄骨軸組図"
            Title4 = ""
            Title5 = ""
            Title6 = ""
            Title7 = ""
            Scale = 50.0
            BoxROnOff = 0
            TitleHeight = 10.0
            AutoCalcAki = 1
            AkiL = 20.0
            AkiD = 40.0
            AkiR = 20.0
            AkiU = 20.0
            SpaceOnOffL = 1
            TnameAreaL = 20.0
            SunpoAreaL = 20.0
            SpaceOnOffD = 1
            TnameAreaD = 20.0
            SunpoAreaD = 20.0
            SpaceOnOffR = 0
            TnameAreaR = 20.0
            SunpoAreaR = 20.0
            SpaceOnOffU = 0
            TnameAreaU = 20.0
            SunpoAreaU = 20.0
        End Sub

        ''' <summary>
        ''' The copy keeps the current field values, including any changed after a preset ran,
        ''' because no preset runs again during the read-back.
        ''' </summary>
        Public Function Clone() As EstDrawBasexStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FileFormat.EstDrawBasexStructure)
            End Using
        End Function
    End Class
    '*******************************************************************************************
    '    以下データの出力タグブロック名称
    '*******************************************************************************************
    <Serializable()> Partial Public Class EstSekoTagCtrlxStructure
        ''' <summary>
        ''' The identity fields are set only by the three-argument constructor, and unlike the
        ''' DrawBase control classes this class has no TableVersion field.
        ''' </summary>
        Public TblID As Integer = 0
        Public TableName As String = ""
        Public UseFlag As String = ""
        ''' <summary>
        ''' Field initializers create six tag records with the numbers 1 to 6, so both constructors
        ''' produce them.
        ''' </summary>
        Public TagKiso As EstSekoTagxStructure = New EstSekoTagxStructure(1)
        Public TagRcHari As EstSekoTagxStructure = New EstSekoTagxStructure(2)
        Public TagSHari As EstSekoTagxStructure = New EstSekoTagxStructure(3)
        Public TagSlab As EstSekoTagxStructure = New EstSekoTagxStructure(4)
        Public TagTeiban As EstSekoTagxStructure = New EstSekoTagxStructure(5)
        Public TagKaiko As EstSekoTagxStructure = New EstSekoTagxStructure(6)

        '**新しいインスタンス**
        Public Sub New()
        End Sub
        '**新しいインスタンス**
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String)
            ' Leaves the six tag records as their initializers built them.
            TblID = no
            TableName = TblName
            UseFlag = use
        End Sub
    End Class
End Class
End Namespace
