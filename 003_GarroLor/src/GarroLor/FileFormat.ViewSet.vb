' Defines serializable data holders nested in FileFormat: 3D detail geometry, display and 3D view
' settings, reference-drawing layers, change history, column base plates, table access
' information, and wall and slab reinforcement tables. Constructors give fields neutral defaults,
' and array fields start with one freshly created element instead of Nothing. Every top-level
' class except TblConvComnCtrlxStructure has a Clone method. Clone writes the object graph to a
' MemoryStream with BinaryFormatter and reads it back, so nested objects and arrays in the copy
' are new instances. Nested helper classes have no Clone of their own and are copied as part of
' their parent.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class Detail3DSubHoopStpxStructure
        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As Detail3DSubHoopStpxStructure
            ' Clone round-trips Me through BinaryFormatter. This works only if this class and
            ' every object it references are marked Serializable. Otherwise Serialize throws a
            ' SerializationException and no copy is returned.
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewinds the stream after writing. Without this, Deserialize would begin at the
                ' end of the written data and throw instead of rebuilding the object.
                ms.Position = 0
                ' DirectCast matches because the stream holds exactly this type's graph. The
                ' returned object shares no references with Me, so editing it leaves the original
                ' unchanged.
                Return DirectCast(bf.Deserialize(ms), Detail3DSubHoopStpxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' The attribute lets BinaryFormatter write this class in Clone. The nested block class carries
    ''' its own attribute because the formatter checks each type in the graph separately.
    ''' </summary>
    <Serializable()> _
    Public Class Detail3DKisoKuiSubxStructure
        Public BzType As Integer  '種別
        Public ID As Integer  'ID
        Public Kei As String  '径
        ''' <summary>
        ''' BlockN is kept apart from the Blocks array. On a new instance BlockN is 0 while
        ''' Blocks.Length is 1, so the count and the array length are not tied together by this
        ''' class.
        ''' </summary>
        Public BlockN As Integer  'ブロックデータ数
        Public Blocks() As Detail3DKisoKuiSubxBlock  'ブロックデータ

        '*** コンストラクタ ***
        Public Sub New()
            BzType = 0
            ID = 0
            Kei = ""
            BlockN = 0
            ' ReDim Blocks(0) sets the upper bound to 0, which gives one slot. The next line fills
            ' that slot so Blocks(0) is never Nothing on a new instance.
            ReDim Blocks(0)
            Blocks(0) = New Detail3DKisoKuiSubxBlock()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As Detail3DKisoKuiSubxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                ' The formatter also writes Blocks and each block's Points array. The copy's
                ' nested arrays and points can therefore be changed without touching the original
                ' structure.
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Detail3DKisoKuiSubxStructure)
            End Using
        End Function

        '***********************************************
        '***
        '    3D文書 杭芯データ 子要素 3Dデータブロック構造体
        '***
        '***********************************************
        <Serializable()> _
        Public Class Detail3DKisoKuiSubxBlock
            Public BzType As Integer  '部材種別
            Public Bui As Integer  '部位
            Public Ltype As Integer  'ライン種類
            Public PointNum As Integer  'データ数
            Public Points() As Detail3DPointxStructure  'データポイント
            ''' <summary>
            ''' X1..Z1 and X2..Z2 are two 3D coordinates held as plain fields beside the Points
            ''' array. Clone copies them by value along with the rest of the block.
            ''' </summary>
            Public X1 As Double
            Public Y1 As Double
            Public Z1 As Double
            Public X2 As Double
            Public Y2 As Double
            Public Z2 As Double
            ''' <summary>
            ''' X3, Y3 and Z3, together with R and Deg, all start at 0. Deg is in degrees, so any
            ''' trigonometric use must convert it to radians first.
            ''' </summary>
            Public X3 As Double '円中心
            Public Y3 As Double '円中心
            Public Z3 As Double '円中心
            Public R As Double   ' 　7/25　追加
            Public Deg As Double '　7/25　追加 度

            '*** コンストラクタ ***
            Public Sub New()
                BzType = 0
                Bui = 0
                Ltype = 0
                PointNum = 0
                ' This uses the same one-element start as the parent's Blocks. A new block has
                ' PointNum 0, yet Points(0) already exists as a point at the origin.
                ReDim Points(0)
                Points(0) = New Detail3DPointxStructure()
                X1 = 0
                Y1 = 0
                Z1 = 0
                X2 = 0
                Y2 = 0
                Z2 = 0
                X3 = 0
                Y3 = 0
                Z3 = 0
                R = 0    ' 　7/25　追加
                Deg = 0  ' 　7/25　追加
            End Sub


        End Class

    End Class

    <Serializable()> _
    Public Class Detail3DSolidxStructure

        Public PointNum As Integer  'データ数
        ''' <summary>
        ''' PointFlag and PointNot are declared Double, not Integer or Boolean. Any test against
        ''' them compares floating-point values, and both start at 0.
        ''' </summary>
        Public PointFlag As Double
        Public PointNot As Double
        Public Points() As Detail3DPointxStructure  'データポイント

        '*** コンストラクタ ***
        Public Sub New()
            PointNum = 0
            PointFlag = 0
            PointNot = 0
            ' Points begins with one origin point while PointNum reads 0. Code that walks the
            ' points should go by PointNum, not by Points.Length.
            ReDim Points(0)
            Points(0) = New Detail3DPointxStructure()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As Detail3DSolidxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Detail3DSolidxStructure)
            End Using
        End Function

    End Class

    <Serializable()> _
    Public Class Detail3DPointxStructure
        Public x As Double
        Public y As Double
        Public z As Double

        '*** コンストラクタ ***
        Public Sub New()
            ' The parameterless constructor yields the origin (0, 0, 0). This is also the point
            ' placed in slot 0 of each Points array above.
            x = 0
            y = 0
            z = 0
        End Sub

        ''' <summary>
        ''' Sets all three coordinates in one call. For example, New(1.5, 0, -2) gives x 1.5, y 0
        ''' and z -2.
        ''' </summary>
        Public Sub New(ByVal px As Double, ByVal py As Double, ByVal pz As Double)
            x = px
            y = py
            z = pz
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As Detail3DPointxStructure
            ' A point holds only three Doubles, so this copy has the same effect as copying x, y
            ' and z by hand. It still goes through the formatter like the larger classes.
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Detail3DPointxStructure)
            End Using
        End Function

    End Class

    <Serializable()> _
    Public Class Detail3DPlatexStructrue
        Public PosFlag As Integer
        Public Kei As String
        Public PlateSize As String
        Public PlateType As Integer
        Public PointNum As Integer  'データ数
        Public Points() As Detail3DPointxStructure   'データポイント

        '*** コンストラクタ ***
        Public Sub New()
            PosFlag = 0
            Kei = ""
            PlateSize = ""
            ' PlateType is the only number in this class that starts nonzero, at 2. The other
            ' numbers start at 0 and both strings start empty.
            PlateType = 2
            PointNum = 0
            ReDim Points(0)
            Points(0) = New Detail3DPointxStructure()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As Detail3DPlatexStructrue
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Detail3DPlatexStructrue)
            End Using
        End Function

    End Class

    '==========================================================================
    ' 表示項目設定 構造体
    '==========================================================================
    <Serializable()> _
    Public Class ViewSetxStructure
        Public LineID As Integer
        Public OnOff As Integer     '決定(ファイル管理用)
        Public Color As Integer
        Public LineKind As Integer  '実線、点線
        ''' <summary>
        ''' LineWidth and FontSize are Double and start at 0.0. A new setting therefore has zero
        ''' width and zero font size until a caller fills them in.
        ''' </summary>
        Public LineWidth As Double
        Public FillType As Integer  ' 0:フィルなし、1:フィルあり、(2)
        ''' <summary>
        ''' FontName starts as an empty string, not Nothing, so string calls on it do not fail on a
        ''' fresh instance.
        ''' </summary>
        Public FontName As String
        Public FontSize As Double

        '*** コンストラクタ ***
        Public Sub New()
            LineID = 0
            OnOff = 0 ' 0:非表示,1:表示、(2)
            Color = 0
            LineKind = 0 ' 0:実線, 1:点線, 2:1点鎖線  -->0:実線, 1:破線, 2:1点鎖線
            LineWidth = 0.0
            FillType = 0 ' 0:フィルなし、1:フィルあり、(2)
            FontName = ""
            FontSize = 0.0
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As ViewSetxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), ViewSetxStructure)
            End Using
        End Function

    End Class

    <Serializable()> _
    Public Class VIEW3DxStructure
        Public ViewApp As Integer
        Public ViewArea As Integer
        Public ViewXs As Integer
        Public ViewXe As Integer
        Public ViewYs As Integer
        Public ViewYe As Integer
        Public ViewZs As Integer
        Public ViewZe As Integer
        Public DrawFlagTori As Boolean
        Public DrawFlagRC As Boolean
        Public DrawFlagS As Boolean
        Public DrawFlagTekkin As Boolean
        Public DrawFlagPlateBolt As Boolean
        Public SegFlagRC As Boolean
        Public SegFlagS As Boolean
        Public SegFlagTekkin As Boolean
        Public DrawFlagSinTekkin As Boolean
        Public UseFlagMechRebar As Boolean
        Public DrawFlagMechRebar As Boolean
        Public SegFlagPlateBolt As Boolean
        Public TransparentRC As Double
        Public TransparentWall As Double
        Public TransparentSlab As Double
        Public RateKui As Double
        Public RateTekkin As Double
        Public XvlApp As String
        Public XvlCircleDiv As Integer
        Public FileNameXVL As String
        Public FileNameVRML As String
        Public FileNameSCviewer As String
        Public FileName3DDXF As String

        '*** コンストラクタ ***
        '*** 初期値は標準設定
        Public Sub New()
            ' These are the defaults for a new view. ViewApp is 1 and all six range bounds are 0.
            ' Concrete and steel drawing (DrawFlagRC, DrawFlagS) are on. DrawFlagTori,
            ' DrawFlagTekkin and DrawFlagPlateBolt are off, and every Seg flag is off.
            ViewApp = 1
            ViewArea = 0
            ViewXs = 0
            ViewXe = 0
            ViewYs = 0
            ViewYe = 0
            ViewZs = 0
            ViewZe = 0
            DrawFlagTori = False
            DrawFlagRC = True
            DrawFlagS = True
            DrawFlagTekkin = False
            DrawFlagPlateBolt = False   'ボルトプレート設置　2012/09/28
            SegFlagRC = False
            SegFlagS = False
            SegFlagTekkin = False
            DrawFlagSinTekkin = True
            ' UseFlagMechRebar starts False while DrawFlagMechRebar starts True. The constructor
            ' sets them independently and does not make one depend on the other.
            UseFlagMechRebar = False
            DrawFlagMechRebar = True
            SegFlagPlateBolt = False
            ' TransparentRC starts at 1.0 and the wall and slab values at 0.7, all Double.
            ' EDIT3DxStructure stores its transparency fields as Integer instead.
            TransparentRC = 1.0
            TransparentWall = 0.7
            TransparentSlab = 0.7
            ' RateKui starts at 5.0 and RateTekkin at 1.0. Both are Double factors kept with the
            ' view.
            RateKui = 5.0
            RateTekkin = 1.0
            XvlApp = ""
            ' XvlCircleDiv defaults to 16. The three file-name strings and XvlApp start empty, not
            ' Nothing.
            XvlCircleDiv = 16
            FileNameXVL = ""
            FileNameVRML = ""
            FileNameSCviewer = ""
            FileName3DDXF = ""
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As VIEW3DxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), VIEW3DxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class EDIT3DxStructure
        Public ViewArea As Integer
        Public ViewXs As Integer
        Public ViewXe As Integer
        Public ViewYs As Integer
        Public ViewYe As Integer
        Public ViewZs As Integer
        Public ViewZe As Integer
        ''' <summary>
        ''' Transparency here is Integer with a default of 255. Under Option Strict Off, assigning a
        ''' Double such as 0.7 from VIEW3DxStructure compiles silently and rounds to 1.
        ''' </summary>
        Public TransparentRC As Integer
        Public TransparentWall As Integer
        Public TransparentSlab As Integer
        ''' <summary>
        ''' The Rebar fields repeat ViewArea and the six range bounds as a second, separate set. All
        ''' start at 0, and RebarFlag starts at 0 as well.
        ''' </summary>
        Public RebarFlag As Integer
        Public RebarViewArea As Integer
        Public RebarViewXs As Integer
        Public RebarViewXe As Integer
        Public RebarViewYs As Integer
        Public RebarViewYe As Integer
        Public RebarViewZs As Integer
        Public RebarViewZe As Integer
        '*** コンストラクタ ***
        Public Sub New()
            ViewArea = 0
            ViewXs = 0
            ViewXe = 0
            ViewYs = 0
            ViewYe = 0
            ViewZs = 0
            ViewZe = 0
            TransparentRC = 255
            TransparentWall = 255
            TransparentSlab = 255
            RebarFlag = 0
            RebarViewArea = 0
            RebarViewXs = 0
            RebarViewXe = 0
            RebarViewYs = 0
            RebarViewYe = 0
            RebarViewZs = 0
            RebarViewZe = 0
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As EDIT3DxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), EDIT3DxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFLINExStructure

        ''' <summary>
        ''' Holds start point (SX, SY) and end point (EX, EY) in two dimensions. A new line has both
        ''' points at 0, so its length is 0.
        ''' </summary>
        Public SX As Double
        Public SY As Double
        Public EX As Double
        Public EY As Double
        ''' <summary>
        ''' Startless and Endless are plain Boolean flags. Both are False on a new line.
        ''' </summary>
        Public Startless As Boolean
        Public Endless As Boolean

        '*** コンストラクタ ***
        Public Sub New()
            SX = 0
            SY = 0
            EX = 0
            EY = 0
            Startless = False
            Endless = False
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFLINExStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFLINExStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFCIRCLExStructure

        ''' <summary>
        ''' Centre (CX, CY), Radius, RotS and RotE are all Double and start at 0. A freshly created
        ''' circle therefore has zero radius.
        ''' </summary>
        Public CX As Double
        Public CY As Double
        Public Radius As Double
        Public RotS As Double
        Public RotE As Double

        '*** コンストラクタ ***
        Public Sub New()
            CX = 0
            CY = 0
            Radius = 0
            RotS = 0
            RotE = 0
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFCIRCLExStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFCIRCLExStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFPOINTxStructure

        Public PX As Double
        Public PY As Double

        '*** コンストラクタ ***
        Public Sub New()
            PX = 0
            PY = 0
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFPOINTxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFPOINTxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFTEXTxStructure

        Public Text As String
        Public OX As Double
        Public OY As Double
        ''' <summary>
        ''' Osae is an Integer code kept as it stands. Rot and Height are Double, and all three
        ''' start at 0.
        ''' </summary>
        Public Osae As Integer
        Public Rot As Double
        Public Height As Double

        '*** コンストラクタ ***
        Public Sub New()
            Text = ""
            OX = 0
            OY = 0
            Osae = 0
            Rot = 0
            Height = 0
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFTEXTxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFTEXTxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFLAYERxStructure

        Public LayerName As String
        ''' <summary>
        ''' DefaultOnOff starts True, so a new layer counts as on until a caller changes it.
        ''' </summary>
        Public DefaultOnOff As Boolean
        Public Line() As REFLINExStructure
        Public Circle() As REFCIRCLExStructure
        Public Point() As REFPOINTxStructure
        Public Text() As REFTEXTxStructure

        '*** コンストラクタ ***
        Public Sub New()
            LayerName = ""
            DefaultOnOff = True
            ' Each of the four element arrays starts with one default entry. On a new layer,
            ' Line(0), Circle(0), Point(0) and Text(0) all exist, and a layer with no real lines
            ' still has Line.Length 1.
            ReDim Line(0)
            Line(0) = New REFLINExStructure()
            ReDim Circle(0)
            Circle(0) = New REFCIRCLExStructure()
            ReDim Point(0)
            Point(0) = New REFPOINTxStructure()
            ReDim Text(0)
            Text(0) = New REFTEXTxStructure()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFLAYERxStructure
            ' Copies the layer together with every element in its four arrays. Each REFLINE,
            ' REFCIRCLE, REFPOINT and REFTEXT object in the copy is new.
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFLAYERxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class REFCTRLxStructure

        Public RefID As Integer
        Public Title As String
        Public FrameKind As Integer
        Public Layer() As REFLAYERxStructure

        '*** コンストラクタ ***
        Public Sub New()
            RefID = 0
            Title = ""
            FrameKind = 0
            ReDim Layer(0)
            ' A new control starts with one default layer, so Layer(0) can be read at once. Clone
            ' below copies the whole tree of layers and their elements in one pass.
            Layer(0) = New REFLAYERxStructure()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFCTRLxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFCTRLxStructure)
            End Using
        End Function

    End Class

    <Serializable()> _
    Public Class REFVIEWxStructure

        Public FrameKind As Integer
        Public FrameID1 As Integer
        Public FrameID2 As Integer
        ''' <summary>
        ''' ViewRefID and ViewLayer are separate arrays, each starting with one element (0 and an
        ''' empty string). The constructor does not link their lengths.
        ''' </summary>
        Public ViewRefID() As Integer
        Public ViewLayer() As String

        '*** コンストラクタ ***
        Public Sub New()
            FrameKind = 0
            FrameID1 = 0
            FrameID2 = 0
            ReDim ViewRefID(0)
            ViewRefID(0) = 0
            ReDim ViewLayer(0)
            ViewLayer(0) = ""
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As REFVIEWxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), REFVIEWxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class HISTORYINFOxStructure  '2013/01/18
        ''' <summary>
        ''' The coordinates STX..ENZ are Integer, so fractional values assigned to them are rounded
        ''' under Option Strict Off.
        ''' </summary>
        Public GID As Integer
        Public STX As Integer
        Public STY As Integer
        Public STZ As Integer
        Public ENX As Integer
        Public ENY As Integer
        Public ENZ As Integer
        Public TableName As String
        Public ColumnName As String
        Public Comment As String
        ''' <summary>
        ''' UpdateDate is a String, not a DateTime. Sorting or comparing by it is a text comparison,
        ''' not a comparison of date values.
        ''' </summary>
        Public UpdateDate As String
        Public NickName As String
        Public PcName As String
        Public OldContents As String
        Public NewContents As String

        '*** コンストラクタ ***
        Public Sub New()
            ' The string fields start as empty strings, not Nothing, so they can be written or
            ' concatenated without a null check.
            GID = 0
            STX = 0
            STY = 0
            STZ = 0
            ENX = 0
            ENX = 0
            ENZ = 0
            TableName = ""
            ColumnName = ""
            Comment = ""
            UpdateDate = ""
            NickName = ""
            PcName = ""
            OldContents = ""
            NewContents = ""

        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As HISTORYINFOxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), HISTORYINFOxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ColumnBasexStructure
        Public ProductName As String
        Public ModelName As String
        ''' <summary>
        ''' Plate and Bolt are object fields, not arrays. Their classes carry Serializable, so Clone
        ''' copies them as new objects too.
        ''' </summary>
        Public Plate As CBPSTAxPLATE
        Public Bolt As CBPSTAxBOLT

        '*** コンストラクタ ***
        Public Sub New()
            ProductName = ""
            ModelName = ""
            ' Creating both parts here means Plate and Bolt are non-Nothing on a new instance, and
            ' callers can set their fields directly.
            Plate = New CBPSTAxPLATE()
            Bolt = New CBPSTAxBOLT()
        End Sub

        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As ColumnBasexStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), ColumnBasexStructure)
            End Using
        End Function


        '***********************************************
        '***
        '    多角形ベースプレート 構造体
        '***
        '***********************************************
        <Serializable()>
        Public Class CBPSTAxPLATE

            Public Type As String  '要素の支柱形状
            Public Bx As Double  'ベースプレート幅(Ｘ方向)
            Public By As Double  'ベースプレート幅(Ｙ方向)
            Public TT As Double  '板厚
            Public dx As Double  '孔芯々距離(Ｘ方向)
            Public dy As Double  '孔芯々距離(Ｙ方向)
            Public ex As Double  'プレバス芯々縁端距離(Ｘ方向)
            Public ey As Double  'プレバス芯々縁端距離(Ｙ方向)
            Public MM As String  '材質

            '*** コンストラクタ
            Public Sub New()
                ' All sizes start at 0, and Type and MM start empty. This class has no Clone of
                ' its own; ColumnBasexStructure.Clone copies it as part of the parent.
                Type = ""
                Bx = 0
                By = 0
                TT = 0
                dx = 0
                dy = 0
                ex = 0
                ey = 0
                MM = ""
            End Sub
        End Class

        '***********************************************
        '***
        '    多角形ベースプレートのボルト 構造体
        '***
        '***********************************************
        <Serializable()>
        Public Class CBPSTAxBOLT
            Public ex1 As Double  'アンカーボルト芯々距離(Ｘ方向1)
            Public ex2 As Double  'アンカーボルト芯々距離(Ｘ方向2)
            Public ex3 As Double  'アンカーボルト芯々距離(Ｘ方向3)
            Public ey1 As Double  'アンカーボルト芯々距離(Ｙ方向1)
            Public ey2 As Double  'アンカーボルト芯々距離(Ｙ方向2)
            Public ey3 As Double  'アンカーボルト芯々距離(Ｙ方向3)
            Public AB As String   'アンカーボルト呼び名
            Public LL As Double   'アンカーボルト伸び長さ
            Public LT As Double   'アンカーボルトフック長さ
            Public MM As String   '材質

            '*** コンストラクタ
            Public Sub New()
                ' The six bolt distances and both lengths start at 0, and AB and MM start empty.
                ' Copies are made through ColumnBasexStructure.Clone.
                ex1 = 0
                ex2 = 0
                ex3 = 0
                ey1 = 0
                ey2 = 0
                ey3 = 0
                AB = ""
                LL = 0
                LT = 0
                MM = ""
            End Sub
        End Class

    End Class

    <Serializable()> _
    Public Class TblAccessxStructure
        Public AppName As String
        Public AppVersion As String
        ''' <summary>
        ''' UpdateDateTime is kept as text like the other string fields here, and all start empty.
        ''' </summary>
        Public UpdateDateTime As String
        Public UpDateUserName As String
        ''' <summary>
        ''' TableVersion is the only number in this class and starts at 0.
        ''' </summary>
        Public TableVersion As Integer
        Public Title As String
        Public Comment As String

        '*** コンストラクタ ***
        Public Sub New()
            AppName = ""
            AppVersion = ""
            UpdateDateTime = ""
            UpDateUserName = ""
            TableVersion = 0
            Title = ""
            Comment = ""

        End Sub
        '***
        '*** structureをシリアライズ
        '***
        Public Function Clone() As TblAccessxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), TblAccessxStructure)
            End Using
        End Function
    End Class


    '壁配筋　2018/03/22--ここから
    <Serializable()> _
    Public Class TblWallHaikinCtrlxStructure
        Public TblID As Integer
        Public TableName As String
        ''' <summary>
        ''' UseFlag is a String, not a Boolean, and starts empty. Tests on it compare text.
        ''' </summary>
        Public UseFlag As String
        Public TblWallHaikin() As TblWallHaikinxStructure
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ' A new control holds one default wall entry, so TblWallHaikin(0) exists before any
            ' data is loaded.
            ReDim TblWallHaikin(0)
            TblWallHaikin(0) = New TblWallHaikinxStructure   '追加
        End Sub

        ''' <summary>
        ''' Copies the control with every TblWallHaikinxStructure in its array, including each
        ''' entry's rebar sub-objects.
        ''' </summary>
        Public Function Clone() As TblWallHaikinCtrlxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), TblWallHaikinCtrlxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class TblWallHaikinxStructure
        Public Fugo As String
        Public OIB As String
        Public ATU As Double
        Public JYU As Double
        Public HTyp As String
        Public TOTEK As WWWSTAxTEKIN
        Public YOTEK As WWWSTAxTEKIN
        Public TITEK As WWWSTAxTEKIN
        Public YITEK As WWWSTAxTEKIN
        Public OpenTTEK As WWWSTAxOPENTEK
        Public OpenYTEK As WWWSTAxOPENTEK
        Public OpenNTEK As WWWSTAxOPENTEK
        Public ActiveFlag As Integer

        Public Sub New()
            Fugo = ""
            ATU = 0
            HTyp = ""
            ActiveFlag = 0
            ' OIB is the only string here with a non-empty default, "O". The other strings start
            ' empty and the numbers at 0.
            OIB = "O"
            JYU = 0
            ' Each rebar field gets its own instance, so changing TOTEK.PIT leaves YOTEK.PIT
            ' untouched. If two fields are later pointed at one object, Clone keeps them sharing a
            ' single object in the copy, because BinaryFormatter preserves references within a
            ' graph.
            TOTEK = New WWWSTAxTEKIN
            YOTEK = New WWWSTAxTEKIN
            TITEK = New WWWSTAxTEKIN
            YITEK = New WWWSTAxTEKIN
            OpenTTEK = New WWWSTAxOPENTEK
            OpenYTEK = New WWWSTAxOPENTEK
            OpenNTEK = New WWWSTAxOPENTEK
        End Sub
        Public Function Clone() As TblWallHaikinxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), TblWallHaikinxStructure)
            End Using
        End Function
        <Serializable()> _
        Public Class WWWSTAxTEKIN
            Public KEI1 As String
            Public KEI2 As String
            Public PIT As Double

            ''' <summary>
            ''' KEI1 and KEI2 start empty and PIT starts at 0. This class has no Clone and is copied
            ''' with its parent wall entry.
            ''' </summary>
            Public Sub New()
                KEI1 = ""
                KEI2 = ""
                PIT = 0
            End Sub
        End Class
        <Serializable()> _
        Public Class WWWSTAxOPENTEK
            Public NUM As Integer
            Public KEI As String
            Public Sub New()
                ' NUM is an Integer starting at 0 and KEI starts empty. The three Open fields of
                ' the parent each get a separate instance.
                NUM = 0
                KEI = ""
            End Sub
        End Class
    End Class
    '壁配筋　2018/03/22--ここまで


    <Serializable()> _
    Public Class TblSlabHaikinCtrlxStructure
        Public TblID As Integer
        Public TableName As String
        Public UseFlag As String
        Public TblSlabHaikin() As TblSlabHaikinxStructure
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ' This mirrors the wall control. A new slab control holds one default entry,
            ' TblSlabHaikin(0).
            ReDim TblSlabHaikin(0)
            TblSlabHaikin(0) = New TblSlabHaikinxStructure   '追加
        End Sub
        Public Function Clone() As TblSlabHaikinCtrlxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), TblSlabHaikinCtrlxStructure)
            End Using
        End Function
    End Class

    <Serializable()> _
    Public Class TblSlabHaikinxStructure
        Public Fugo As String
        Public SYU As String
        Public ATU As Double
        Public JYU As Double
        Public HTyp As String
        Public HOKO As String
        Public MEUTEK As SSSSTAxTEKIN
        Public MEDTEK As SSSSTAxTEKIN
        Public MCUTEK As SSSSTAxTEKIN
        Public MCDTEK As SSSSTAxTEKIN
        Public MAXUTEK As SSSSTAxTEKIN
        Public MAXDTEK As SSSSTAxTEKIN
        Public SEUTEK As SSSSTAxTEKIN
        Public SEDTEK As SSSSTAxTEKIN
        Public SCUTEK As SSSSTAxTEKIN
        Public SCDTEK As SSSSTAxTEKIN
        Public SAYUTEK As SSSSTAxTEKIN
        Public SAYDTEK As SSSSTAxTEKIN
        Public HN1ATU As Double
        Public HN1LNG As Double
        Public HN2ATU As Double
        Public HN2LNG As Double
        Public ActiveFlag As Integer

        Public Sub New()
            Fugo = ""
            SYU = ""
            ATU = 0
            JYU = 0
            HTyp = ""
            HOKO = ""
            ' Twelve rebar fields, from MEUTEK to SAYDTEK, each receive their own SSSSTAxTEKIN. No
            ' two fields share an object on a fresh instance.
            MEUTEK = New SSSSTAxTEKIN
            MEDTEK = New SSSSTAxTEKIN
            MCUTEK = New SSSSTAxTEKIN
            MCDTEK = New SSSSTAxTEKIN
            MAXUTEK = New SSSSTAxTEKIN
            MAXDTEK = New SSSSTAxTEKIN
            SEUTEK = New SSSSTAxTEKIN
            SEDTEK = New SSSSTAxTEKIN
            SCUTEK = New SSSSTAxTEKIN
            SCDTEK = New SSSSTAxTEKIN
            SAYUTEK = New SSSSTAxTEKIN
            SAYDTEK = New SSSSTAxTEKIN
            ' HN1ATU, HN1LNG, HN2ATU and HN2LNG are Double and start at 0, as does ActiveFlag.
            HN1ATU = 0
            HN1LNG = 0
            HN2ATU = 0
            HN2LNG = 0
            ActiveFlag = 0
        End Sub
        Public Function Clone() As TblSlabHaikinxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), TblSlabHaikinxStructure)
            End Using
        End Function
        <Serializable()> _
        Public Class SSSSTAxTEKIN
            ''' <summary>
            ''' This has the same three fields as WWWSTAxTEKIN but is a separate type. A wall rebar
            ''' object cannot be assigned to a slab field without copying KEI1, KEI2 and PIT one by
            ''' one.
            ''' </summary>
            Public KEI1 As String
            Public KEI2 As String
            Public PIT As Double
            Public Sub New()
                KEI1 = ""
                KEI2 = ""
                PIT = 0
            End Sub
        End Class
    End Class

    '変換　2018/03/26--ここから
    <Serializable()> _
    Partial Public Class TblConvComnCtrlxStructure    '2012/02/07
        Public TblID As Integer
        Public TableName As String
        Public UseFlag As String
        ''' <summary>
        ''' TblConvComn holds a single TblConvComnxStructure, not an array as in the wall and slab
        ''' control classes. No field gets a default in this declaration, so the strings and
        ''' TblConvComn start as Nothing unless a constructor sets them.
        ''' </summary>
        Public TblConvComn As TblConvComnxStructure
    End Class
    '変換　2018/03/26--ここまで

End Class
End Namespace
