' Declares plain data records, nested inside FileFormat, that group the fields of several kinds of
' building parts, plus their nested sub-records and simple settings. No record does any
' calculation. Each constructor puts strings to empty text and numbers to zero, with a few fixed
' defaults. It also creates every nested sub-record, so a new instance has no Nothing sub-objects.
' Each top-level record's Clone makes a full copy by writing the object through a BinaryFormatter
' into memory and reading it back, so the copy shares no nested objects or arrays with the source.
' The expected order is construct, fill in fields, then Clone when an independent copy is needed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.Serialization.Formatters.Binary
Namespace GarroLor
' V199計算で使用
Partial Public Class FileFormat

#Region "大梁"
    '==============================================================================
    '     シンボル情報 v199
    '==============================================================================
    ' 大梁
    Partial Public Class GGGSTAxStructure

        Public BlockNumber As Integer
        Public SegmentNumber As Integer            '符号
        Public Fugo As String
        Public KIND As String         '種類
        Public StageNumber As Integer         'スパン数
        Public TypeRC As String

        ''' <summary>
        ''' The Left, Center and Right fields come in matching groups across this class: width and
        ''' depth, TEK, stirrup set, shape and bracing. The constructor gives each position its own
        ''' instance, so editing the left entry never changes the center or right one.
        ''' </summary>
        Public LeftBottomWidth As Double       '幅
        Public LeftDeckDepth As Double       '目標スパン
        Public CenterBottomWidth As Double       '幅
        Public CenterDeckDepth As Double       '目標スパン
        Public RightBottomWidth As Double       '幅
        Public RightDeckDepth As Double       '目標スパン

        ''' <summary>
        ''' The RC and S pairs of left/right lengths are kept apart, one pair next to the RC fields
        ''' and one next to the shape fields. Both pairs start at zero.
        ''' </summary>
        Public LeftLengthRc As Double          ' 継手の距離
        Public RightLengthRc As Double

        Public LTEK As RGGSTAxMAINTEK
        Public CTEK As RGGSTAxMAINTEK
        Public RTEK As RGGSTAxMAINTEK
        Public LeftStiffener As GirderStirrupSet
        Public CSTP As GirderStirrupSet
        Public RightStiffener As GirderStirrupSet
        Public StiffenerCount As Integer
        Public HARD As Integer
        Public HARK As String

        Public SCUTOFF As Double            'カットオフ長さ
        Public ECUTOFF As Double            'カットオフ長さ

        Public TypeS As String      '１スパンの形状　for RC
        Public LShape As SGGSTAxSHAPE
        Public CShape As SGGSTAxSHAPE
        Public RShape As SGGSTAxSHAPE
        Public LeftLengthS As Double          ' 継手の距離
        Public RightLengthS As Double

        Public LeftBracing As SGGSTAxKABURI
        Public CenterBracing As SGGSTAxKABURI
        Public RightBracing As SGGSTAxKABURI

        ''' <summary>
        ''' A new instance starts with ActiveFlag at 0. Nothing in this class reads or changes it
        ''' afterwards.
        ''' </summary>
        Public ActiveFlag As Integer  '有効・無効フラグ
        Public SRot As Double                   '水勾配
        Public JointGroupMark As String       '上符号
        Public JointBoltMark As String       '下符号

        ''' <summary>
        ''' Returns a deep copy: BinaryFormatter writes the whole object graph (the TEK records,
        ''' stirrup sets, shapes and bracings) and reads it back as new objects, so changes to the
        ''' copy never reach the original. Serialization throws a SerializationException if this
        ''' class or any type it references is not marked serializable.
        ''' </summary>
        Public Function Clone() As GGGSTAxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Serialize leaves the stream at its end, so it must be rewound. Without this,
                ' Deserialize would start reading past the data and fail.
                ms.Position = 0
                ' DirectCast cannot fail here, because the root of the graph just written is this
                ' same type.
                Clone = DirectCast(bf.Deserialize(ms), GGGSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Groups two text fields with six upper (u1–u3) and six lower (d1–d3) integer pairs. The
        ''' constructor sets them all explicitly, so both strings start as empty text rather than
        ''' Nothing.
        ''' </summary>
        <Serializable()> _
        Public Class RGGSTAxMAINTEK
            Public FKEI As String         '部材記号
            Public HKEI As String         '部材記号

            Public u1futo As Integer
            Public u1hoso As Integer
            Public u2futo As Integer
            Public u2hoso As Integer
            Public u3futo As Integer
            Public u3hoso As Integer

            Public d1futo As Integer
            Public d1hoso As Integer
            Public d2futo As Integer
            Public d2hoso As Integer
            Public d3futo As Integer
            Public d3hoso As Integer

            Public Sub New()
                FKEI = ""
                HKEI = ""
                u1futo = 0
                u1hoso = 0
                u2futo = 0
                u2hoso = 0
                u3futo = 0
                u3hoso = 0
                d1futo = 0
                d1hoso = 0
                d2futo = 0
                d2hoso = 0
                d3futo = 0
                d3hoso = 0
            End Sub
        End Class
        ''' <summary>
        ''' KEI, NUM, TYPS and PIT start empty or zero, and nothing in this class fills them.
        ''' </summary>
        <Serializable()> _
        Public Class GirderStirrupSet
            Public KEI As String         '部材記号
            Public NUM As Integer
            Public TYPS As String
            Public PIT As Double

            Public Sub New()
                KEI = ""
                NUM = 0
                TYPS = ""
                PIT = 0.0
            End Sub
        End Class
        ''' <summary>
        ''' A shape record with its own Clone, so one shape can be copied on its own without cloning
        ''' the whole parent record.
        ''' </summary>
        <Serializable()> _
        Public Class SGGSTAxSHAPE
            Public KEI As String         '部材記号
            Public HH As Double
            Public BB As Double
            Public TW As Double
            Public TF As Double
            Public RR As Double
            Public MM As Integer

            Public Sub New()
                KEI = ""
                HH = 0.0
                BB = 0.0
                TW = 0.0
                TF = 0.0
                RR = 0.0
                MM = 0
            End Sub

            ''' <summary>
            ''' Uses the same serialize-and-rewind round trip as the parent Clone, giving a copy
            ''' that shares nothing with this shape.
            ''' </summary>
            Public Function Clone() As SGGSTAxSHAPE
                Using ms As New IO.MemoryStream()
                    Dim bf As New BinaryFormatter()
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Clone = DirectCast(bf.Deserialize(ms), SGGSTAxSHAPE)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' Holds two distances. The brackets around e2 in the constructor only escape the
        ''' identifier and do not change which field is set.
        ''' </summary>
        <Serializable()> _
        Public Class SGGSTAxKABURI
            Public e1 As Double
            Public e2 As Double

            Public Sub New()
                e1 = 0.0
                [e2] = 0.0
            End Sub
        End Class


        ''' <summary>
        ''' Every string starts as empty text, every number as zero, and each of the fifteen nested
        ''' records gets a fresh instance of its own, so no two fields refer to the same object.
        ''' </summary>
        Public Sub New()
            BlockNumber = 0
            SegmentNumber = 0
            Fugo = ""
            KIND = ""
            StageNumber = 0
            TypeRC = ""
            LeftBottomWidth = 0.0
            LeftDeckDepth = 0.0
            CenterBottomWidth = 0.0
            CenterDeckDepth = 0.0
            RightBottomWidth = 0.0
            RightDeckDepth = 0.0

            LeftLengthRc = 0.0
            RightLengthRc = 0.0

            ' The TEK and stirrup objects are created in left, center, right order. Order does not
            ' matter here, but each New must stay separate, or two positions would share one
            ' object.
            LTEK = New RGGSTAxMAINTEK
            LeftStiffener = New GirderStirrupSet
            CTEK = New RGGSTAxMAINTEK
            CSTP = New GirderStirrupSet
            RTEK = New RGGSTAxMAINTEK
            RightStiffener = New GirderStirrupSet
            StiffenerCount = 0
            HARD = 0
            HARK = ""

            SCUTOFF = 0.0
            ECUTOFF = 0.0

            ' TypeS and the three shapes are set up apart from TypeRC and the TEK records. A new
            ' record therefore carries empty data for both groups until one is filled in.
            TypeS = ""
            LShape = New SGGSTAxSHAPE
            CShape = New SGGSTAxSHAPE
            RShape = New SGGSTAxSHAPE

            LeftLengthS = 0.0
            RightLengthS = 0.0

            LeftBracing = New SGGSTAxKABURI
            CenterBracing = New SGGSTAxKABURI
            RightBracing = New SGGSTAxKABURI

            ActiveFlag = 0
            SRot = 0
            JointGroupMark = ""   '上符号
            JointBoltMark = ""   '下符号

        End Sub
    End Class
#End Region


#Region "基礎梁構造体"
    ''' <summary>
    ''' A record with a single nested shape plus type, block and spacing values. Its shape field
    ''' names replace the short forms used in the shape records above, but the layout of seven
    ''' members is the same.
    ''' </summary>
    <Serializable()> _
    Public Class SBBSGSTAxStructure
        Public Fugo As String
        Public KIND As String         '種類
        Public StageNumber As Integer         'スパン数
        Public Shape As SBBSGSTAxSHAPE
        Public TypeName As String
        Public BlockNumber As Integer
        Public BlockLabel As Integer
        Public BlockDistance As Double
        Public Thickness1 As Double
        Public Thickness2 As Double
        Public Pitch As Double

        Public ActiveFlag As Integer  '有効・無効フラグ

        <Serializable()> _
        Public Class SBBSGSTAxSHAPE
            Public Label As String         '部材記号
            Public Height As Double
            Public Width As Double
            Public WebThickness As Double
            Public FlangeThickness As Double
            Public Radius As Double
            Public Multiplier As Integer

            Public Sub New()
                Label = ""
                Height = 0.0
                Width = 0.0
                WebThickness = 0.0
                FlangeThickness = 0.0
                Radius = 0.0
                Multiplier = 0
            End Sub
        End Class

        ' 複製作成
        Public Function Clone() As SBBSGSTAxStructure
            ' Rewinding the stream between Serialize and Deserialize is what makes the round trip
            ' read the bytes just written. The nested Shape is copied as a new object.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), SBBSGSTAxStructure)
            End Using
        End Function

        Public Sub New()
            Fugo = ""
            KIND = ""
            StageNumber = 0
            ' Shape is created here so callers can set Shape fields straight after construction
            ' without first assigning a new shape.
            Shape = New SBBSGSTAxSHAPE

            TypeName = ""
            BlockNumber = 0
            BlockLabel = 0
            BlockDistance = 0.0
            Thickness1 = 0.0
            Thickness2 = 0.0
            Pitch = 0.0

            ' ActiveFlag starts at 0, the same as in the other records in this file.
            ActiveFlag = 0        '有効・無効フラグ
        End Sub
    End Class
#End Region

#Region "筋交い"
    '==============================================================================
    '  筋交い
    '==============================================================================
    <Serializable()> _
    Public Class BRACSTAxStructure
        ''' <summary>
        ''' Holds a label, one nested shape of five numeric parameters plus an integer, and the same
        ''' ActiveFlag as the other records.
        ''' </summary>
        Public Fugo As String
        Public Shape As BRACSTAxSHAPE
        Public ActiveFlag As Integer  '有効・無効フラグ

        <Serializable()> _
        Public Class BRACSTAxSHAPE
            Public KEI As String         '部材記号
            Public P1 As Double
            Public P2 As Double
            Public P3 As Double
            Public P4 As Double
            Public P5 As Double
            Public MM As Integer

            Public Sub New()
                KEI = ""
                P1 = 0.0
                P2 = 0.0
                P3 = 0.0
                P4 = 0.0
                P5 = 0.0
                MM = 0
            End Sub
        End Class

        ' 複製作成
        Public Function Clone() As BRACSTAxStructure
            ' Deep copy via the BinaryFormatter round trip. The nested BRACSTAxSHAPE is
            ' duplicated, not shared.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), BRACSTAxStructure)
            End Using
        End Function

        Public Sub New()
            Fugo = ""
            Shape = New BRACSTAxSHAPE
            ActiveFlag = 0        '有効・無効フラグ
        End Sub
    End Class
#End Region

#Region "間柱"
    '==============================================================================
    '　間柱
    '==============================================================================

    <Serializable()> _
    Public Class WWWSTAxStructure
        ''' <summary>
        ''' Holds sixteen WWWSTAxTEKIN fields and three WWWSTAxOPENTEK fields next to its text and
        ''' length values. The constructor creates a separate instance for each one.
        ''' </summary>
        Public Fugo As String
        Public KIND As String         '種類
        Public Position As String
        Public UpperLength As Double
        Public LowerLength As Double
        Public HeadType As String
        Public TOTEK As WWWSTAxTEKIN
        Public BottomOuterPlate As WWWSTAxTEKIN
        Public TITEK As WWWSTAxTEKIN
        Public BottomInnerPlate As WWWSTAxTEKIN
        Public OpenTTEK As WWWSTAxOPENTEK
        Public OpenYTEK As WWWSTAxOPENTEK
        Public OpenNTEK As WWWSTAxOPENTEK
        Public ActiveFlag As Integer
        '2016.11　追加
        Public SteelKind As String
        Public T1OTEK As WWWSTAxTEKIN
        Public T2OTEK As WWWSTAxTEKIN
        Public T3OTEK As WWWSTAxTEKIN
        Public Y1OTEK As WWWSTAxTEKIN
        Public Y2OTEK As WWWSTAxTEKIN
        Public Y3OTEK As WWWSTAxTEKIN
        Public T1ITEK As WWWSTAxTEKIN
        Public T2ITEK As WWWSTAxTEKIN
        Public T3ITEK As WWWSTAxTEKIN
        Public Y1ITEK As WWWSTAxTEKIN
        Public Y2ITEK As WWWSTAxTEKIN
        Public Y3ITEK As WWWSTAxTEKIN

        <Serializable()> _
         Public Class WWWSTAxTEKIN
            Public KEI1 As String         '部材記号1
            Public KEI2 As String         '部材記号2
            Public PIT As Double

            Public Sub New()
                KEI1 = ""
                KEI2 = ""
                PIT = 0.0
            End Sub
        End Class
        <Serializable()> _
        Public Class WWWSTAxOPENTEK
            Public NUM As Integer
            Public KEI As String

            Public Sub New()
                NUM = 0
                KEI = ""
            End Sub
        End Class
        ' 複製作成
        Public Function Clone() As WWWSTAxStructure
            ' The copy includes all nineteen nested records as new objects, so editing, for
            ' example, T1OTEK on the clone leaves the source untouched.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), WWWSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' StageNumber-style counts are absent here; apart from the nested records, only strings
        ''' and lengths get values, and Position is the one string given non-empty text.
        ''' </summary>
        Public Sub New()
            Fugo = ""
            KIND = ""
            UpperLength = 0.0
            HeadType = ""

            TOTEK = New WWWSTAxTEKIN
            BottomOuterPlate = New WWWSTAxTEKIN
            TITEK = New WWWSTAxTEKIN
            BottomInnerPlate = New WWWSTAxTEKIN

            OpenTTEK = New WWWSTAxOPENTEK
            OpenYTEK = New WWWSTAxOPENTEK
            OpenNTEK = New WWWSTAxOPENTEK

            ActiveFlag = 0

            ' Position is the only string in this record that starts with non-empty text, "O".
            ' Code that tests Position sees "O" on any record that was never edited.
            Position = "O"

            LowerLength = 0.0

            SteelKind = ""
            T1OTEK = New WWWSTAxTEKIN
            T2OTEK = New WWWSTAxTEKIN
            T3OTEK = New WWWSTAxTEKIN

            Y1OTEK = New WWWSTAxTEKIN
            Y2OTEK = New WWWSTAxTEKIN
            Y3OTEK = New WWWSTAxTEKIN

            T1ITEK = New WWWSTAxTEKIN
            T2ITEK = New WWWSTAxTEKIN
            T3ITEK = New WWWSTAxTEKIN

            Y1ITEK = New WWWSTAxTEKIN
            Y2ITEK = New WWWSTAxTEKIN
            Y3ITEK = New WWWSTAxTEKIN

        End Sub
    End Class
#End Region

#Region "母屋＿配置構造"
    '==============================================================================
    '　母屋
    '==============================================================================
    <Serializable()> _
    Public Class SSSSTAxStructure
        ''' <summary>
        ''' Holds twelve SSSSTAxTEKIN fields, two sets of haunch lengths, and three deck values, one
        ''' of them the integer DeckWay. The constructor gives each nested record its own instance.
        ''' </summary>
        Public Fugo As String
        Public SteelKind As String
        Public ATU As Double
        Public LowerLength As Double
        Public HeadType As String
        Public HOKO As String
        Public MEUTEK As SSSSTAxTEKIN
        Public MEDTEK As SSSSTAxTEKIN
        Public MCUTEK As SSSSTAxTEKIN
        Public CenterLowerPlate As SSSSTAxTEKIN
        Public MAXUTEK As SSSSTAxTEKIN
        Public MaxLowerPlate As SSSSTAxTEKIN
        Public SEUTEK As SSSSTAxTEKIN
        Public SEDTEK As SSSSTAxTEKIN
        Public SCUTEK As SSSSTAxTEKIN
        Public SideCenterLowerPlate As SSSSTAxTEKIN
        Public SAYUTEK As SSSSTAxTEKIN
        Public SideAuxLowerPlate As SSSSTAxTEKIN
        Public HN1ATU As Double
        Public HN1LNG As Double
        Public Haunch2UpperLength As Double
        Public HN2LNG As Double
        Public ActiveFlag As Integer
        '2015 追加
        Public DeckDepth As Double
        Public DeckPit As Double
        Public DeckWay As Integer

        <Serializable()> _
        Public Class SSSSTAxTEKIN
            Public KEI1 As String         '部材記号1
            Public KEI2 As String         '部材記号2
            Public PIT As Double

            Public Sub New()
                KEI1 = ""
                KEI2 = ""
                PIT = 0.0
            End Sub
        End Class

        ' 複製作成
        Public Function Clone() As SSSSTAxStructure
            ' Deep copy through BinaryFormatter. All twelve nested records are duplicated along
            ' with the numeric and text fields.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), SSSSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Every field is set: strings to empty text, lengths and deck values to zero, and each
        ''' nested record to a fresh instance.
        ''' </summary>
        Public Sub New()
            Fugo = ""
            SteelKind = ""
            ATU = 0.0
            LowerLength = 0.0
            HeadType = ""
            HOKO = ""
            MEUTEK = New SSSSTAxTEKIN
            MEDTEK = New SSSSTAxTEKIN
            MCUTEK = New SSSSTAxTEKIN
            CenterLowerPlate = New SSSSTAxTEKIN
            MAXUTEK = New SSSSTAxTEKIN
            MaxLowerPlate = New SSSSTAxTEKIN
            SEUTEK = New SSSSTAxTEKIN
            SEDTEK = New SSSSTAxTEKIN
            SCUTEK = New SSSSTAxTEKIN
            SideCenterLowerPlate = New SSSSTAxTEKIN
            SAYUTEK = New SSSSTAxTEKIN
            SideAuxLowerPlate = New SSSSTAxTEKIN
            HN1ATU = 0.0
            HN1LNG = 0.0
            Haunch2UpperLength = 0.0
            HN2LNG = 0.0
            ActiveFlag = 0
            DeckDepth = 0.0
            DeckPit = 0.0
            DeckWay = 0

        End Sub
    End Class
#End Region

#Region "壁マイナス詳細構造体"
    <Serializable()> _
    Public Class VOIDSTAxStructure
        Public Fugo As String
        Public HATU As Double
        Public HeadType As String
        Public VPAT As String
        Public VoidWidthB As Double
        Public VoidDepthD As Double
        Public VPIT As Double
        Public SEUS As VOIDSTAxSTEK
        Public SEDS As VOIDSTAxSTEK
        Public SideUpperHaunch As VOIDSTAxHTEK
        Public SEDH As VOIDSTAxHTEK
        Public SCUS As VOIDSTAxSTEK
        Public CenterLowerSteel As VOIDSTAxSTEK
        Public CenterUpperHaunch As VOIDSTAxHTEK
        Public CenterLowerHaunch As VOIDSTAxHTEK
        Public LEUS As VOIDSTAxSTEK
        Public LEDS As VOIDSTAxSTEK
        Public LeftUpperHaunch As VOIDSTAxHTEK
        Public LEDH As VOIDSTAxHTEK
        Public LCUS As VOIDSTAxSTEK
        Public LeftCenterLowerSteel As VOIDSTAxSTEK
        Public LeftCenterUpperHaunch As VOIDSTAxHTEK
        Public LeftCenterLowerHaunch As VOIDSTAxHTEK

        ''' <summary>
        ''' The array has EstZumenCtrlxTableVersion elements (indexes 0 to that value minus 1). It
        ''' is created zero-filled with every new instance, so its length follows that constant and
        ''' not anything set later.
        ''' </summary>
        Public SATU(EstZumenCtrlxTableVersion - 1) As Double      ' 床レベル変更対応
        Public ActiveFlag As Integer

        <Serializable()> _
        Public Class VOIDSTAxSTEK
            Public NUM1 As Integer
            Public KEI1 As String
            Public NUM2 As Integer
            Public KEI2 As String

            Public Sub New()
                NUM1 = 0
                KEI1 = ""
                NUM2 = 0
                KEI2 = ""
            End Sub
        End Class

        <Serializable()> _
         Public Class VOIDSTAxHTEK
            Public KEI1 As String         '部材記号1
            Public KEI2 As String         '部材記号2
            Public PIT As Double

            Public Sub New()
                KEI1 = ""
                KEI2 = ""
                PIT = 0.0
            End Sub
        End Class

        ' 複製作成
        Public Function Clone() As VOIDSTAxStructure
            ' The round trip copies the SATU array and every nested record, so the clone owns its
            ' own array and sub-objects.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), VOIDSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Only the sixteen nested records are created here. Fugo, HeadType, VPAT and the other
        ''' strings keep Nothing, the numbers keep zero, and SATU keeps the array from its
        ''' declaration.
        ''' </summary>
        Public Sub New()
            SEUS = New VOIDSTAxSTEK
            SEDS = New VOIDSTAxSTEK
            SideUpperHaunch = New VOIDSTAxHTEK
            SEDH = New VOIDSTAxHTEK
            SCUS = New VOIDSTAxSTEK
            CenterLowerSteel = New VOIDSTAxSTEK
            CenterUpperHaunch = New VOIDSTAxHTEK
            CenterLowerHaunch = New VOIDSTAxHTEK
            LEUS = New VOIDSTAxSTEK
            LEDS = New VOIDSTAxSTEK
            LeftUpperHaunch = New VOIDSTAxHTEK
            LEDH = New VOIDSTAxHTEK
            LCUS = New VOIDSTAxSTEK
            LeftCenterLowerSteel = New VOIDSTAxSTEK
            LeftCenterUpperHaunch = New VOIDSTAxHTEK
            LeftCenterLowerHaunch = New VOIDSTAxHTEK
        End Sub
    End Class
#End Region

#Region "GS_壁"
    '壁一段
    <Serializable()> _
    Public Class KABEGSTAxStructure
        ''' <summary>
        ''' Holds a label, a reference-point value, three counts and three arrays of parts. The
        ''' counts are plain fields and are not tied to the array lengths by any code here.
        ''' </summary>
        Public Fugo As String
        Public OrgPos As Integer
        Public MainPartCount As Integer              '間柱数
        Public SubPartCount As Integer              '根太数
        Public NBRA As Integer              '筋交数
        ''' <summary>
        ''' Each array is 0-based. The constructors always leave at least one element unless a
        ''' negative size is passed to the sized constructor.
        ''' </summary>
        Public MABAH() As KABEGSTAxParts  '開口
        Public SubParts() As KABEGSTAxParts  '根太
        Public VerticalParts() As KABEGSTAxParts  '筋交

        <Serializable()> _
        Public Class KABEGSTAxParts
            ''' <summary>
            ''' BzKind and BraceMark are text, and the two S/E groups hold start and end values as
            ''' offsets, flags, joint data and stretch. The nested Sigu and Stretch start as new
            ''' zeroed records.
            ''' </summary>
            Public Fugo As String
            Public BzKind As String               '部材種類（頭、腰、間柱、開口、筋交、管柱）
            Public BraceMark As String               '部材符号
            Public BlockNumber As Integer
            Public SegmentNumber As Integer
            Public Offset_SX As Double
            Public Offset_SZ As Double
            Public Offset_Sd As Double
            Public Offset_EX As Double
            Public Offset_EZ As Double
            Public Offset_Ed As Double
            ''' <summary>
            ''' AutoFlagS and AutoFlagE start at 1, while every other numeric field in a new part
            ''' starts at 0.
            ''' </summary>
            Public AutoFlagS As Integer
            Public AutoFlagE As Integer
            Public Sigu As SiguxStructure
            Public Angle As Double
            Public Stretch As StretchxStructure
            ''' <summary>
            ''' The existing comment gives 0 and 1 as the meaningful values. The field is a plain
            ''' Integer and nothing here limits it to those values.
            ''' </summary>
            Public Shape As Integer              ' 形状フラグ    0:引数なし、1:ハッチング(直線)
            Public GroupId As Integer             ' 2017.09 新規追加

            ''' <summary>
            ''' Creates its own SiguxStructure and StretchxStructure, so parts in the same array
            ''' never share joint or stretch data.
            ''' </summary>
            Public Sub New()
                Fugo = ""
                BzKind = ""
                BraceMark = ""
                BlockNumber = 0
                SegmentNumber = 0
                Offset_SX = 0.0
                Offset_SZ = 0.0
                Offset_Sd = 0.0
                Offset_EX = 0.0
                Offset_EZ = 0.0
                Offset_Ed = 0.0
                AutoFlagS = 1
                AutoFlagE = 1
                Sigu = New SiguxStructure
                Angle = 0.0
                Stretch = New StretchxStructure
                GroupId = 0
                Shape = 0
            End Sub
        End Class

        <Serializable()> _
        Public Class SiguxStructure       ' 仕口情報
            Public S As Integer
            Public E As Integer

            Public Sub New()
                S = 0
                [E] = 0
            End Sub
        End Class

        <Serializable()> _
        Public Class StretchxStructure    ' 伸縮情報
            Public S As Double
            Public E As Double

            Public Sub New()
                S = 0.0
                [E] = 0.0
            End Sub
        End Class

        ' 複製作成
        Public Function Clone() As KABEGSTAxStructure
            ' Copies all three part arrays element by element along with each part's nested
            ' records. The clone's arrays have the same lengths as the source's.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), KABEGSTAxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Gives each of the three arrays exactly one fresh part at index 0 and sets OrgPos to 1.
        ''' MainPartCount, SubPartCount and NBRA stay 0 even though each array holds one element.
        ''' </summary>
        Public Sub New()
            Fugo = ""
            OrgPos = 1                       ' 基準点
            ReDim SubParts(0)                      ' 1で初期化
            SubParts(0) = New KABEGSTAxParts
            ReDim MABAH(0)                      ' 1で初期化
            MABAH(0) = New KABEGSTAxParts
            ReDim VerticalParts(0)                      ' 1で初期化
            VerticalParts(0) = New KABEGSTAxParts

        End Sub
        ''' <summary>
        ''' The arguments are upper bounds, not counts: ReDim x(n) makes n + 1 elements, so New(2,
        ''' 0, 3) gives MABAH 3 parts, SubParts 1 and VerticalParts 4. The first argument sizes
        ''' MABAH and the second SubParts. A value of -1 gives an empty array because the loop does
        ''' not run. OrgPos is not set and stays 0, unlike the parameterless constructor.
        ''' </summary>
        Public Sub New(nspp As Integer, nsbb As Integer, nbrac As Integer)   ' 根太数 筋交数
            Fugo = ""
            ' Every slot is filled with its own new part right after the ReDim, so no element is
            ' left as Nothing.
            ReDim SubParts(nsbb)
            For i = 0 To nsbb
                SubParts(i) = New KABEGSTAxParts
            Next
            ReDim MABAH(nspp)
            For i = 0 To nspp
                MABAH(i) = New KABEGSTAxParts
            Next
            ReDim VerticalParts(nbrac)
            For i = 0 To nbrac
                VerticalParts(i) = New KABEGSTAxParts
            Next

        End Sub

    End Class
#End Region

#Region "壁伏図情報"
    <Serializable()> _
    Public Class SiguHoopSetxStructure
        Public Rate As Double             ' アタマ、足　割合
        Public Multiplier As Double              ' ダブルの場合の倍率
        Public Pitch As Double              ' ダブルの場合のピッチ
        Public KeiFlag As Integer         ' ダブルの場合の径 0:自動  1:手入力
        Public Label As String              ' ダブルの場合の径
        ''' <summary>
        ''' The comments give 1–3 for NumX and 2–4 for NumY. Nothing in this class enforces those
        ''' ranges.
        ''' </summary>
        Public NumX As Integer            ' フープの数 1 or 2 or 3
        Public NumY As Integer            ' フープの数  2 or 3 or 4
        Public ThreeFlag As Integer       ' 3重筋 1:採用する　0:採用しない
        Public ThreePit As Double         ' 3重筋ピッチ

        ' 複製作成
        Public Function Clone() As SiguHoopSetxStructure
            ' BinaryFormatter round trip. All fields are value types or strings, so the copy has
            ' no shared mutable state.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), SiguHoopSetxStructure)
            End Using
        End Function

        ''' <summary>
        ''' A new instance starts with rate 0.3, multiplier 1.5, pitch 150, label "D10", two hoops
        ''' in each direction and the third layer off with pitch 150. Integer literals such as 150
        ''' widen to Double without loss.
        ''' </summary>
        Public Sub New()
            Rate = 0.3
            Multiplier = 1.5
            Pitch = 150
            KeiFlag = 0
            Label = "D10"
            NumX = 2
            NumY = 2
            ThreeFlag = 0
            ThreePit = 150
        End Sub
    End Class

#End Region

#Region "斜め壁情報"
    ' ＦＦＦ方式壁情報
    <Serializable()> _
    Public Class FFFHAIxStructure
        ''' <summary>
        ''' Holds the wall's integer IDs and coordinates, its label and angle, and six nested
        ''' records for offset rule, level, clearance, extensions, cover and label positions. The
        ''' separate GUID string sits alongside the integer GID.
        ''' </summary>
        Public GID As Integer                 ' 部材ＩＤ
        Public NodeID As Integer
        Public X As Integer
        Public Y As Integer
        Public Z As Integer
        Public Fugo As String                 ' 壁符号
        Public Yori As YORIxStructure
        Public Angle As Double
        Public Level As LevelxStructure
        Public Offset As OffsetxStructure     ' クリアランス
        Public Fks As FUKASIxStructure        ' フカシ
        Public Cover As KABURIxStructure        ' カブリ
        Public FugoPos As FUGOPOSxStructure   '  符号位置
        Public GUID As String                 ' 部材ＩＤ

        <Serializable()> _
        Public Class YORIxStructure       ' 寄り
            ''' <summary>
            ''' Fx and Fy are text codes, with "A" and "C" listed in the comments. New instances
            ''' start with empty text, which matches neither.
            ''' </summary>
            Public Fx As String           ' A=付き、C=芯
            Public X As Double
            Public Fy As String           ' A=付き、C=芯
            Public Y As Double

            Public Sub New()
                Fx = ""
                X = 0.0
                Fy = ""
                Y = 0.0
            End Sub
        End Class

        <Serializable()> _
        Public Class LevelxStructure      ' レベル
            ''' <summary>
            ''' Flag chooses the source of the level: 0 for automatic, 1 for manual, when LevelValue
            ''' holds the entered value.
            ''' </summary>
            Public Flag As Integer        ' 0:自動  1:手入力
            ''' <summary>
            ''' Step is a reserved word in Visual Basic (For … Step), so the brackets are required
            ''' to use it as a field name, both here and in the constructor.
            ''' </summary>
            Public [Step] As Integer        ' 基準となる階
            Public LevelValue As Double         ' 手入力のときの値

            Public Sub New()
                Flag = 0
                [Step] = 0
                LevelValue = 0.0
            End Sub
        End Class

        <Serializable()> _
        Public Class OffsetxStructure     ' オフセット
            Public X As Double
            Public Y As Double
            Public Z As Double

            Public Sub New()
                X = 0.0
                Y = 0.0
                Z = 0.0
            End Sub
        End Class


        <Serializable()> _
        Public Class FUKASIxStructure    ' フカシ
            Public LW As Double           ' 左フカシ
            Public DW As Double           ' 下フカシ
            Public RW As Double           ' 右フカシ
            Public UW As Double           ' 上フカシ

            Public Sub New()
                LW = 0.0
                DW = 0.0
                RW = 0.0
                UW = 0.0
            End Sub
        End Class

        <Serializable()> _
        Public Class KABURIxStructure    ' かぶり
            Public Com As Double          ' 全部材
            Public Top As Double          ' 頭
            Public Btm As Double          ' 腰

            Public Sub New()
                Com = 0.0
                Top = 0.0
                Btm = 0.0
            End Sub
        End Class

        <Serializable()> _
        Public Class FUGOPOSxStructure   ' 符号位置
            ''' <summary>
            ''' Each of the four label positions gets its own FUGOPOSxSUB instance from the
            ''' constructor below.
            ''' </summary>
            Public FuseU As FUGOPOSxSUB   '  符号位置（付け梁）
            Public FuseD As FUGOPOSxSUB   '  符号位置（付け梁）
            Public JikuX As FUGOPOSxSUB   '  符号位置（通り芯）
            Public JikuY As FUGOPOSxSUB   '  符号位置（通り芯）

            Public Sub New()
                FuseU = New FUGOPOSxSUB
                FuseD = New FUGOPOSxSUB
                JikuX = New FUGOPOSxSUB
                JikuY = New FUGOPOSxSUB
            End Sub

            <Serializable()> _
            Public Class FUGOPOSxSUB
                ''' <summary>
                ''' The comment lists 0 and 1, but the field is a String that starts as empty text,
                ''' so comparisons must use text values such as "0" and "1".
                ''' </summary>
                Public Flag As String     ' 0:左 1:右
                Public Xpos As Double
                Public Ypos As Double

                Public Sub New()
                    Flag = ""
                    Xpos = 0.0
                    Ypos = 0.0
                End Sub
            End Class

        End Class
        ' 複製作成
        Public Function Clone() As FFFHAIxStructure
            ' Deep copy. Yori, Level, Offset, Fks, Cover and the four nested label positions under
            ' FugoPos are all duplicated.
            Using ms As New IO.MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = DirectCast(bf.Deserialize(ms), FFFHAIxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Sets the numeric IDs and coordinates to zero, the texts to empty, and creates every
        ''' nested record so callers can write to sub-fields straight away.
        ''' </summary>
        Public Sub New()
            GID = 0
            NodeID = 0
            X = 0
            Y = 0
            Z = 0
            Fugo = ""
            Yori = New YORIxStructure
            ' The Integer literal 0 widens to the Double Angle field without loss.
            Angle = 0
            Level = New LevelxStructure
            Offset = New OffsetxStructure
            Fks = New FUKASIxStructure
            Cover = New KABURIxStructure
            FugoPos = New FUGOPOSxStructure
            GUID = ""      ' 部材ＩＤ

        End Sub
    End Class
#End Region

End Class
End Namespace
