' Defines the record classes, default values and shared setting slots for the program's data file,
' along with format version numbers and a lookup for bolt and nut sizes. Each record class nested
' directly in FileFormat is marked Serializable and has a Clone that makes a deep copy by writing
' the object to a memory stream with BinaryFormatter and reading it back, so every type reachable
' from such a record must also be Serializable. Constructors give each field a starting value.
' ACCESSxStructure stamps FormatVersion and TableFormatVersion, and DWTNAMExStructure stamps
' EstZumenCtrlxTableVersion, which ties new records to the constants declared here. The Shared
' fields are single process-wide slots that start as Nothing and are read and assigned by callers
' directly.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class FileFormat
	
	'<<モノ毎フォーマット情報としてのバージョン>> （項目に変更が出来たに上げるバージョンであり、項目内容の意味等が変わった場合には上げません）
	Public Const FormatVersion As Integer = 4


	' <<テーブルフォーマット情報としてのバージョン>> （追加項目がNULLでも問題なければ上げません）
	Public Const TableFormatVersion As Integer = 1

    ''' <summary>
    ''' Shared means one slot for the whole process, seen by every user of FileFormat. With no
    ''' initializer the slot starts as Nothing, so it must be assigned before any of its members are
    ''' read.
    ''' </summary>
    Public Shared DefKEY As DEFKEYxStructure

    ''' <summary>
    ''' The Settings slots from here on follow the same Shared pattern. Each has its own type, and
    ''' no code in this class creates or fills any of them.
    ''' </summary>
    Public Shared FrameFormSettings As FFFSTAxStructure
    Public Shared KUIS As KUISTAxStructure
    Public Shared ColumnCoreSettings As CCCSTAxStructure
    Public Shared NodeNameSettings As NNNSTAxStructure
    Public Shared BasePlateSettings As BPLSTAxStructure
    Public Shared ColumnBasePlateSettings As CBPSTAxStructure
    Public Shared GirderGroupSettings As GGGSTAxStructure
    Public Shared SteelBoxBeamSettings As SBBSGSTAxStructure
    Public Shared BRACS As BRACSTAxStructure
    Public Shared WebWallSettings As WWWSTAxStructure
    Public Shared SlabLayoutSettings As SSSSTAxStructure
    Public Shared VOIDS As VOIDSTAxStructure
    Public Shared KABEGS As KABEGSTAxStructure

    Public Shared SiguHoopSet As SiguHoopSetxStructure   '20050502追加
    ''' <summary>
    ''' The Hatch slots sit beside the Settings slots but have distinct types, so they are always
    ''' separate objects. Changing a Hatch value never changes the Settings value of the same name
    ''' stem.
    ''' </summary>
    Public Shared FrameFormHatch As FFFHAIxStructure

    Public Shared NodeNameHatch As NNNHAIxStructure
    Public Shared FoundationCoreHatch As FCCHAIxStructure
    Public Shared ColumnCoreHatch As CCCHAIxStructure
    Public Shared PilePlanHatch As PPTHAIxStructure
    Public Shared GirderGroupHatch As GGGHAIxStructure
    Public Shared WebWallHatch As WWWHAIxStructure
    ' (仮 )
    Public Shared WebWallKeyHatch As WWKHAIxStructure

    Public Shared CrossWallHatch As XWTHAIxStructure
    'キザミ
    Public Shared CrossWallKeyHatch As XWKHAIxStructure

    Public Shared BRATH As BRATHAIxStructure
    Public Shared KobanHatch As KOBTHAIxStructure
    Public Shared SLABH As SLBTHAIxStructure
    Public Shared SUNH As SUNHAIxStructure
    Public Shared SupportHatch As SPTHAIxStructure


    ''' <summary>
    ''' The plus and diff sign groups use two different types, so they cannot be swapped or hold the
    ''' same object.
    ''' </summary>
    Public Shared SignPlusGroup As SCCSIGPxStructure
    Public Shared SignDiffGroup As SCCSIGDxStructure

    ''' <summary>
    ''' These three fields share the JTBOLTxStructure type but are separate Shared slots. A caller
    ''' picks the C, G or B set by choosing the field, not by passing a parameter.
    ''' </summary>
    Public Shared JointBoltC As JTBOLTxStructure
    Public Shared JointBoltG As JTBOLTxStructure
    Public Shared JointBoltB As JTBOLTxStructure


    'STK寸法状態		
    Public Shared ColumnJointJ As CJJSTAxStructure
    ''' <summary>
    ''' ColumnJointJ and ColumnJointT are paired slots of different types and are assigned
    ''' separately.
    ''' </summary>
    Public Shared ColumnJointT As CJTSTAxStructure


    '先行STK寸法状態		
    Public Shared GirderJointJ As GJJSTAxStructure
    ''' <summary>
    ''' GirderJointJ and GirderJointT mirror the column joint pair above with their own types.
    ''' </summary>
    Public Shared GirderJointT As GJTSTAxStructure

    'BSIG状態
    Public Shared BSIG As BSIGSTAxStructure

    ''' <summary>
    ''' Returns three sizes through ByRef arguments, so callers must pass variables rather than
    ''' expressions to receive them. Diameters 16, 20, 22 and 24 take fixed values. Any other Kei,
    ''' including 0 or a negative number, falls through to the ratio formula.
    ''' </summary>
    Public Shared Sub AccessBoltNutSize(ByVal Kei As Integer, ByRef BtH As Double, ByRef NtH As Double, ByRef HabaB As Double)
        Select Case Kei
            Case 16
                BtH = 10 : NtH = 16 : HabaB = 27
            Case 20
                BtH = 13 : NtH = 20 : HabaB = 32
            Case 22
                BtH = 14 : NtH = 22 : HabaB = 36
            Case 24
                BtH = 15 : NtH = 24 : HabaB = 41
            ' Worked example: for Kei = 18, BtH = Int(10.8 + 0.5) = 11, NtH = 18 and HabaB =
            ' Int(28.8 + 0.5) = 29. Adding 0.5 before Int rounds positive values half up. The
            ' table cases are not shortcuts for this formula: Kei = 16 would give HabaB 26 here
            ' against 27 in the table, and Kei = 20 would give BtH 12 against 13.
            Case Else
                'ボルト頭部の高さ mm / ナット高さ mm / ナット対辺幅 mm
                BtH = Int(Kei * 0.6 + 0.5) : NtH = Kei : HabaB = Int(Kei * 1.6 + 0.5)
        End Select
    End Sub




#Region "ACESS情報としての構造体宣言"
    ''' <summary>
    ''' Header record describing the application and table that wrote the data. The Serializable
    ''' attribute is required by Clone, because BinaryFormatter throws on any type that lacks it.
    ''' </summary>
    <Serializable> _
    Public Class ACCESSxStructure
        Public AppName As String         'アプリケーション名称
        Public AppVersion As String      'アプリケーションバージョン
        Public AppMajorVersion As Integer
        Public AppMinorVersion As Integer
        Public AppRevision As Integer
        Public UpdateDateTime As String  '更新日付（文字列書式yyyy/MM/dd hh:mm:ss例:2005/04/30 13:35:22）
        Public UpDateUserName As String  '更新者氏名
        Public DataVersion As Integer    'データ(とりまとめ)形式

        'ファイル下に構築される一つ一つのテーブルに対してのバージョン採番	
        Public TableAppVersion As String         'テーブルを生成したアプリケーションバージョン
        Public TableAppMajorVersion As Integer   'テーブルを生成したアプリケーションメジャーバージョン
        Public TableAppMinorVersion As Integer   'テーブルを生成したアプリケーションマイナーバージョン
        Public TableAppRevision As Integer       'テーブルを生成したアプリケーションリビジョン
        Public TableUpdateDateTime As String     'テーブル追加または変更年月日
        Public TableUpDateUserName As String     'テーブルデータ追加変更者
        Public TableVersion As Integer           'テーブルのバージョン
        Public TableTitle As String              '説明文 タイトル
        Public TableComment As String            '註釈
        Public PolyMakeVersion As Integer        ' Poly系作成バージョン
        Public DetailMakeVersion As Integer      '細目作成バージョン

        ''' <summary>
        ''' Strings start empty rather than Nothing. DataVersion and TableVersion are stamped from
        ''' FormatVersion (4) and TableFormatVersion (1), so a newly built header always reports the
        ''' current format. The TableApp major, minor and revision fields are not assigned and keep
        ''' the Integer default 0.
        ''' </summary>
        Public Sub New()
            AppName = ""
            AppVersion = ""
            AppMajorVersion = 0
            AppMinorVersion = 0
            AppRevision = 0
            UpdateDateTime = ""
            UpDateUserName = ""
            DataVersion = FormatVersion   'データ(とりまとめ)形式
            TableAppVersion = ""
            TableUpdateDateTime = ""
            TableUpDateUserName = ""
            TableVersion = TableFormatVersion 'テーブルバージョン
            TableTitle = ""
            TableComment = ""
            PolyMakeVersion = 0
            DetailMakeVersion = 0
        End Sub

        ''' <summary>
        ''' Deep copy by serialization. After writing, the stream position sits at the end of the
        ''' data, so it is reset to 0 or Deserialize would find nothing to read. Using disposes the
        ''' stream even if Deserialize throws. BinaryFormatter restores fields without running the
        ''' constructor, so the copy keeps the stored version numbers instead of re-stamping the
        ''' current ones.
        ''' </summary>
        Public Function Clone() As ACCESSxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), ACCESSxStructure)
            End Using
        End Function
    End Class

#End Region


#Region "MENUメニュオンオフ登録用"
    ''' <summary>
    ''' MenuName starts empty and Entered starts at 0. Clone gives an independent copy, so edits to
    ''' a copied entry never reach the original list item.
    ''' </summary>
    <Serializable> _
    Public Class MENUONOFFxStructure
        Public MenuName As String
        Public Entered As Integer

        Public Sub New()
            MenuName = ""
            Entered = 0
        End Sub

        Public Function Clone() As MENUONOFFxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), MENUONOFFxStructure)
            End Using
        End Function
    End Class
#End Region


#Region "外観と空間情報 構造体宣言"
    '外観基本情報(共通)
    '--------------------------
    <Serializable> _
    Public Class KEI001xStructure
        Public Title As String                    '図面の説明（タイトル）
        Public Type As Integer                    '型式区分
        ''' <summary>
        ''' Here Xspan is a count of grid lines, while KEI002xStructure.Xspan is an array of
        ''' distances. The two share a name but not a meaning.
        ''' </summary>
        Public Xspan As Integer                 'X軸通り芯総数（構面数＋１）
        Public Yspan As Integer                 'Y軸通り芯総数
        Public Zkai1 As Integer
        Public Zkai2 As Integer
        Public Zkai3 As Integer                 'Z方向の最大階数(地上＋地下)
        Public KKAI As Integer                  'K/B基準階
        Public GL As Double                      'GL(地表面高-Z0level)
        Public NearL As Double                   '隣接距離
        Public Z0level As Double                 '設定地盤面高さ（マイナスは地下）
        Public MaxNID As Integer                '節点の最後のＩＤ
        Public MaxVID As Integer                '垂直プランの最後のＩＤ
        Public MaxHID As Integer                '水平プランの最後のＩＤ

        ''' <summary>
        ''' Defaults give one floor above ground and none below (Zkai2 = 1, Zkai1 = 0) with base
        ''' floor KKAI = 1. NearL starts at 10, and the three Max ID counters start at 0.
        ''' </summary>
        Public Sub New()
            Title = ""
            Type = 0   '型式区分0=普通1=側面
            Xspan = 0     '構面数 
            Yspan = 0
            Zkai1 = 0    '地下デフォルト階数 
            Zkai2 = 1    '地上デフォルト階数
            Zkai3 = 0    '最上階階数
            KKAI = 1     '基準階
            GL = 0   '地盤面高さマイナスは地下
            NearL = 10  '隣接距離
            Z0level = 0
            MaxNID = 0
            MaxVID = 0
            MaxHID = 0
        End Sub
        Public Function Clone() As KEI001xStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEI001xStructure)
            End Using
        End Function
    End Class

    <Serializable> _
    Public Class KEI002xStructure
        Public Xspan() As Double        'それぞれの構面の通り心間距離mm単位 
        Public Yspan() As Double
        Public Zspan() As Double      '上下の階間距離では無いので注意
        ''' <summary>
        ''' The parameterless form allocates one-element arrays holding only index 0, each element
        ''' 0.0.
        ''' </summary>
        Public Sub New()
            ReDim Xspan(0)
            ReDim Yspan(0)
            ReDim Zspan(0)
        End Sub
        ''' <summary>
        ''' The arguments are VB upper bounds, not counts, so New(3, 2, 1) gives arrays of 4, 3 and
        ''' 2 elements. Nothing here links these sizes to the counts in KEI001xStructure; the caller
        ''' must pass matching values.
        ''' </summary>
        Public Sub New(ByVal Xsn As Integer, ByVal Ysn As Integer, ByVal Zsn As Integer)
            ReDim Xspan(Xsn)
            ReDim Yspan(Ysn)
            ReDim Zspan(Zsn)
        End Sub
        ''' <summary>
        ''' The span arrays are rebuilt by deserialization, so the clone's arrays can be resized or
        ''' edited without touching the source's arrays.
        ''' </summary>
        Public Function Clone() As KEI002xStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEI002xStructure)
            End Using
        End Function
    End Class
#End Region

#Region "節点データ構造体定義"
    '    KEINOD節点ファイルの定義
    '    VID 垂直プランのＩＤ整数型)
    '    X座標		実数型
    '    Y座標		実数型
    '    Z座標		実数型
    '    グループＩＤ（運用的なもの）	整数型 運用エディタ
    '--------------------------

    <Serializable> _
    Public Class KEINODExStructure
        Public ID As Integer  '半自動的に生成されるもの
        Public VerticalLinkId1 As Integer    '0は無指定
        Public VerticalLinkId2 As Integer
        Public HorizontalLinkId As Integer
        Public PosiX As Double
        Public PosiY As Double
        Public PosiZ As Double
        Public GroupID As Integer
        Public Sub New()
            ID = 0
            VerticalLinkId1 = 0
            VerticalLinkId2 = 0
            HorizontalLinkId = 0
            PosiX = 0
            PosiY = 0
            PosiZ = 0
            GroupID = 0
        End Sub

        ''' <summary>
        ''' Field-by-field copy. Every field is an Integer or Double, so this gives the same result
        ''' as Clone without the cost of serialization. Passing Nothing raises
        ''' NullReferenceException on the first read. A field added to the class must also be copied
        ''' here, or copies silently carry its default, whereas Clone picks up new fields on its
        ''' own.
        ''' </summary>
        Public Sub New(ByVal Node As KEINODExStructure)
            ID = Node.ID
            VerticalLinkId1 = Node.VerticalLinkId1
            VerticalLinkId2 = Node.VerticalLinkId2
            HorizontalLinkId = Node.HorizontalLinkId
            PosiX = Node.PosiX
            PosiY = Node.PosiY
            PosiZ = Node.PosiZ
            GroupID = Node.GroupID
        End Sub

        Public Function Clone() As KEINODExStructure
            '' MemoryStream を作成し、そこにシリアル化
            '' その後、デシリアライズも行う(deep copy)
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEINODExStructure)
            End Using
        End Function
    End Class


    <Serializable> _
    Public Class VerticalPlanexStructure
        Public VID As Integer            'vertical view のＩＤ
        Public Syu As Integer            '垂直プランの種類項目番号
        Public Tno As Integer            '断面シンボル番号もしくは軸シンボルテーブル参照ＩＤ
        ''' <summary>
        ''' Tname is stored separately from Tno, and nothing in this class keeps the two in step
        ''' when one changes.
        ''' </summary>
        Public Tname As String           'Tnoに連動する項目名称
        Public Kai1 As Integer			      '始点から始まる接続KeiID（階）	
        Public Kai2 As Integer			      '終点で終わる接続KeiID（階）
        Public Sub New()
            VID = 0
            Syu = 0
            Tno = 0
            Tname = ""
            Kai1 = 0
            Kai2 = 0
        End Sub
        Public Function Clone() As VerticalPlanexStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), VerticalPlanexStructure)
            End Using
        End Function
    End Class


    <Serializable> _
    Public Class HorizontalPlanexStructure
        Public HID As Integer            'HorizontalPlan
        Public Syu As Integer            '0=通り芯・面心	10=水平プラン
        Public Zno As Integer     '水平プランの種類項目番号
        ''' <summary>
        ''' Zname is stored separately from Zno, so updating Zno alone leaves a stale name.
        ''' </summary>
        Public Zname As String     'Zno に連動する
        Public ConnectHID As Integer  '接続先の参照ＩＤ
        Public Sub New()
            HID = 0
            Syu = 0
            Zno = 0
            Zname = ""
            ConnectHID = 0
        End Sub
        Public Function Clone() As HorizontalPlanexStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), HorizontalPlanexStructure)
            End Using
        End Function
    End Class
#End Region


#Region "一通りの外観寸法入力ファイルの構造体定義"
    '一通りの外観寸法入力ファイル
    '   Type As KeiFlag structureとして登録される
    <Serializable> _
    Public Class KEIFLAGxStructure
        ''' <summary>
        ''' Type starts as an empty string and Flag starts at 0.
        ''' </summary>
        Public Type As String
        Public Flag As Integer
        Public Sub New()
            Type = ""
            Flag = 0
        End Sub
        Public Function Clone() As KEIFLAGxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEIFLAGxStructure)
            End Using
        End Function
    End Class


    '４　階間ハイゾン情報を表現するための情報
    <Serializable> _
    Public Class KTSPTLxStructure
        ''' <summary>
        ''' Axis selects between the two directions as 0 or 1. The coordinate pairs below are in
        ''' metres, unlike the millimetre spans in KEI002xStructure.
        ''' </summary>
        Public Axis As Integer              '=0 x軸方向 =1y方向 
        Public FrameStart As Integer             '領域[始点（０）終点(1)]
        Public FrameEnd As Integer
        Public StartX As Double              '開始座標系X(m)
        Public StartY As Double              '開始座標系Y(m)
        Public EndX As Double             '終了座標系X(m)
        Public EndY As Double            '終了座標系Y(m)
        '点はプラン上におくことを原則とする
        Public Sub New()
            Axis = 0
            FrameStart = 0
            FrameEnd = 0
            StartX = 0
            StartY = 0
            EndX = 0
            EndY = 0
        End Sub
        Public Function Clone() As KTSPTLxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KTSPTLxStructure)
            End Using
        End Function
    End Class


    '５　円形弧線情報テーブル
    <Serializable> _
    Public Class KEIENKOxStructure
        Public VID As Integer       '平面曲線ＶＩＤ   
        Public Kai1 As Integer      '開始ＫＥＩＩＤ	
        Public Kai2 As Integer      '終了ＫＥＩＩＤ	
        Public CenterX As Double         '円中心座標X(m)
        Public CenterY As Double         '円中心座標Y(m)
        Public Radius As Double          '半径	
        Public SAngle As Double     '開始角度(x軸から測る)	
        Public EAngle As Double      '終了角度(x軸から測る)	
        Public ActiveFlag As Integer '各階にするか否か 0=しない/1=する/10=自動判定	

        ''' <summary>
        ''' ActiveFlag is not assigned here, so a new arc keeps the Integer default 0, which by the
        ''' field's own comment is the "do not" setting rather than automatic (10). SAngle and
        ''' EAngle both start at 0, so a new arc spans no angle until they are set.
        ''' </summary>
        Public Sub New()
            VID = 0
            Kai1 = 0
            Kai2 = 0
            CenterX = 0
            CenterY = 0
            Radius = 0
            SAngle = 0
            EAngle = 0
        End Sub
        Public Function Clone() As KEIENKOxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEIENKOxStructure)
            End Using
        End Function
    End Class

#End Region


#Region "構造種別に依存する標準値"

    <Serializable> _
    Partial Public Class BLDSTDxStructure
        Public Kutai As BLDSTDxKUTAI
        Public Rebar As BLDSTDxREBAR
        Public Kaburi As BLDSTDxKABURI
        Public ColumnFukasi As BLDSTDxCOLUMNFUKASI       '細目寸法線種表示設定  2007.03.02 追加
        Public GirderFukasi As BLDSTDxGIRDERFUKASI
        Public BarJoint As BLDSTDxBARJOINT
        Public GirderBottomAnchor As BLDSTDxGBTMANC
        ''' <summary>
        ''' PlateNutUse is not set by the constructor, so it starts at the Integer default 0.
        ''' </summary>
        Public PlateNutUse As Integer
        ''' <summary>
        ''' GirderRebar and BeamRebar share a type but are built with different Nige spacings: 150,
        ''' 220 and 250 for girders, 100, 155 and 210 for beams. Each is its own object.
        ''' </summary>
        Public GirderRebar As BLDSTDxHARIHAIKIN      '梁筋配筋設定
        Public BeamRebar As BLDSTDxHARIHAIKIN        '小梁筋配筋設定

        ''' <summary>
        ''' The object initializers below override the nested classes' own constructor defaults.
        ''' Chihanryoku becomes 1 instead of 0, the SiguHoop material becomes "SD295" instead of
        ''' "", and both MinKei values become 16 instead of 0. A bare nested instance therefore does
        ''' not carry the building defaults. The girder and beam Nige values are mirrored: U1 to
        ''' U3 equal D1 to D3.
        ''' </summary>
        Public Sub New()
            ' The object initializer assigns its values after the nested constructor has run.
            ' PileStretch is rebuilt with the same three True flags its own constructor already
            ' sets.
            Kutai = New BLDSTDxKUTAI With {
                .WallStretch = True,
                .PileStretch = New BLDSTDxKUTAI.BLDSTDxKUTAIxPILESTRETCH With {.Girder = True, .Beam = True, .Slab = True},
                .Diaphragm = True,
                .PinAki = 0,
                .Chihanryoku = 1,
                .BuzaiConnectDist = 300}

            ' ColumnTeichaku and GirderTeichaku are created empty in this initializer and then
            ' filled by the statements that follow.
            Rebar = New BLDSTDxREBAR With {
                .SiguHoop = New BLDSTDxREBAR.BLDSTDxREBARxSIGUHOOP With {.Pitch = 150, .Mate = "SD295"},
                .GBtmAnchor = 1,
                .CTopHook = 1,
                .ColumnTeichaku = New BLDSTDxREBAR.BLDSTDxREBARxCOLUMN,
                .GirderTeichaku = New BLDSTDxREBAR.BLDSTDxREBARxGIRDER,
                .TeichakuType = 0}
            Rebar.ColumnTeichaku.MinKei = 16
            ' ReDim without Preserve replaces the three-element array the nested constructor
            ' already made. Only indices 1 and 2 are set to empty strings, so index 0 stays
            ' Nothing, and code that reads index 0 gets Nothing rather than an empty string.
            ReDim Rebar.ColumnTeichaku.U(2)
            Rebar.ColumnTeichaku.U(1) = ""
            Rebar.ColumnTeichaku.U(2) = ""
            ReDim Rebar.ColumnTeichaku.D(2)
            Rebar.ColumnTeichaku.D(1) = ""
            Rebar.ColumnTeichaku.D(2) = ""
            ReDim Rebar.ColumnTeichaku.L(2)
            Rebar.ColumnTeichaku.L(1) = ""
            Rebar.ColumnTeichaku.L(2) = ""
            ReDim Rebar.ColumnTeichaku.R(2)
            Rebar.ColumnTeichaku.R(1) = ""
            Rebar.ColumnTeichaku.R(2) = ""
            Rebar.ColumnTeichaku.Cir = ""
            Rebar.GirderTeichaku.MinKei = 16
            ' The girder arrays run to upper bound 3, giving usable slots 1 to 3 against the
            ' column's 1 to 2. Index 0 again stays Nothing.
            ReDim Rebar.GirderTeichaku.U(3)
            Rebar.GirderTeichaku.U(1) = ""
            Rebar.GirderTeichaku.U(2) = ""
            Rebar.GirderTeichaku.U(3) = ""
            ReDim Rebar.GirderTeichaku.D(3)
            Rebar.GirderTeichaku.D(1) = ""
            Rebar.GirderTeichaku.D(2) = ""
            Rebar.GirderTeichaku.D(3) = ""
            ' Top, Btm and TeichakuType are set to 0, the same values the nested constructors
            ' already give them.
            Rebar.GirderTeichaku.Top = 0
            Rebar.GirderTeichaku.Btm = 0
            Rebar.TeichakuType = 0

            ' The X and Y cover sets swap their top and bottom values: GStpX has U 40 and D 80,
            ' GStpY has U 80 and D 40. The FG sets use larger covers throughout, for example D 110
            ' against 80 in X.
            Kaburi = New BLDSTDxKABURI With {
                .ListZu = New BLDSTDxKABURI.BLDSTDxKABURIxLIST With {.Hoop = 40, .StpU = 50, .StpD = 50, .StpLR = 40},
                .Hoop = 40,
                .GStpX = New BLDSTDxKABURI.CoverDistance With {.U = 40, .D = 80, .L = 40, .R = 40},
                .GStpY = New BLDSTDxKABURI.CoverDistance With {.U = 80, .D = 40, .L = 40, .R = 40},
                .FGStpX = New BLDSTDxKABURI.CoverDistance With {.U = 50, .D = 110, .L = 50, .R = 50},
                .FGStpY = New BLDSTDxKABURI.CoverDistance With {.U = 90, .D = 70, .L = 50, .R = 50}}

            ' 32 * 10 is a constant expression and evaluates to 320. The Hokyo values here match
            ' the girder ones below, but each initializer creates a separate object, so editing
            ' one never changes the other.
            ColumnFukasi = New BLDSTDxCOLUMNFUKASI With {
                .Hokyo = New BLDSTDxFUKASIxHOKYO With {.Atu1 = 70, .Atu2 = 200, .Kei1 = 16, .Pitch1 = 300, .Kei2 = 16, .Pitch2 = 300, .Kei3 = 16, .Pitch3 = 300, .TeiType = 1, .TeiD = 20, .TeiMM = 32 * 10},
                .Hoop = New BLDSTDxFUKASIxSUB With {.KeiFlag = 1, .Kei = 16, .PitchFlag = 0, .Pitch = 200, .TeiType = 1, .TeiD = 15, .TeiMM = 200, .Kaburi = 40}}

            ' Unlike the column settings, the girder settings add a Hara entry (KeiFlag 1, Kei
            ' 16). Stp takes the place of the column's Hoop with identical numbers.
            GirderFukasi = New BLDSTDxGIRDERFUKASI With {
                .Hokyo = New BLDSTDxFUKASIxHOKYO With {.Atu1 = 70, .Atu2 = 200, .Kei1 = 16, .Pitch1 = 300, .Kei2 = 16, .Pitch2 = 300, .Kei3 = 16, .Pitch3 = 300, .TeiType = 1, .TeiD = 20, .TeiMM = 32 * 10},
                .Stp = New BLDSTDxFUKASIxSUB With {.KeiFlag = 1, .Kei = 16, .PitchFlag = 0, .Pitch = 200, .TeiType = 1, .TeiD = 15, .TeiMM = 200, .Kaburi = 40},
                .Hara = New BLDSTDxFUKASIxHARA With {.KeiFlag = 1, .Kei = 16}}

            BarJoint = New BLDSTDxBARJOINT With {.Kei1 = 19, .Kei2 = 41}

            GirderBottomAnchor = New BLDSTDxGBTMANC With {.Top = 2, .Btm = 1}


            '梁筋配筋設定
            GirderRebar = New BLDSTDxHARIHAIKIN With {
                .Nige = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxNIGE With {.U1 = 150, .U2 = 220, .U3 = 250, .D3 = 250, .D2 = 220, .D1 = 150},
                .TopYocho = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxTOPYOCHO With {.Tanbu = 15, .Chuou = 20},
                .AnchorMinLength = 8,
                .Hara = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxHARA With {.Yocho = 30, .MinKEI = 16, .Teichaku = 5}}

            '小梁筋配筋設定
            BeamRebar = New BLDSTDxHARIHAIKIN With {
                .Nige = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxNIGE With {.U1 = 100, .U2 = 155, .U3 = 210, .D3 = 210, .D2 = 155, .D1 = 100},
                .TopYocho = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxTOPYOCHO With {.Tanbu = 15, .Chuou = 20},
                .AnchorMinLength = 8,
                .Hara = New BLDSTDxHARIHAIKIN.BLDSTDxHARIHAIKINxHARA With {.Yocho = 30, .MinKEI = 16, .Teichaku = 5}}

        End Sub

        ''' <summary>
        ''' Every nested class reachable from this object carries the Serializable attribute, and
        ''' Clone depends on that. A new nested field type without the attribute would make
        ''' Serialize throw.
        ''' </summary>
        Public Function Clone() As BLDSTDxStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), BLDSTDxStructure)
            End Using
        End Function
        <Serializable> _
        Public Class BLDSTDxKUTAI
            Public WallStretch As Boolean
            Public PileStretch As BLDSTDxKUTAIxPILESTRETCH
            Public Diaphragm As Boolean
            Public PinAki As Integer
            Public Chihanryoku As Integer
            Public BuzaiConnectDist As Double
            ''' <summary>
            ''' These defaults apply only to a bare BLDSTDxKUTAI. Inside BLDSTDxStructure the outer
            ''' initializer sets Chihanryoku to 1.
            ''' </summary>
            Public Sub New()
                Me.WallStretch = True
                Me.PileStretch = New BLDSTDxKUTAIxPILESTRETCH
                Me.Diaphragm = True
                Me.PinAki = 0
                Me.Chihanryoku = 0
                Me.BuzaiConnectDist = 300
            End Sub
            <Serializable> _
            Public Class BLDSTDxKUTAIxPILESTRETCH
                Public Girder As Boolean
                Public Beam As Boolean
                Public Slab As Boolean
                Public Sub New()
                    Girder = True
                    Beam = True
                    Slab = True
                End Sub
            End Class
        End Class
        <Serializable> _
        Public Class BLDSTDxREBAR
            Public SiguHoop As BLDSTDxREBARxSIGUHOOP
            Public GBtmAnchor As Integer
            Public CTopHook As Integer
            Public ColumnTeichaku As BLDSTDxREBARxCOLUMN
            Public GirderTeichaku As BLDSTDxREBARxGIRDER
            Public TeichakuType As Integer
            Public Sub New()
                Me.SiguHoop = New BLDSTDxREBARxSIGUHOOP
                Me.GBtmAnchor = 1
                Me.CTopHook = 1
                Me.ColumnTeichaku = New BLDSTDxREBARxCOLUMN
                Me.GirderTeichaku = New BLDSTDxREBARxGIRDER
                Me.TeichakuType = 0
            End Sub
            <Serializable> _
            Public Class BLDSTDxREBARxSIGUHOOP
                Public Pitch As Double
                Public Mate As String
                ''' <summary>
                ''' Mate starts empty here and Pitch starts at 150. The outer constructor keeps the
                ''' 150 pitch and sets the material name.
                ''' </summary>
                Public Sub New()
                    Pitch = 150
                    Mate = ""
                End Sub
            End Class
            <Serializable> _
            Public Class BLDSTDxREBARxCOLUMN
                Public MinKei As Integer
                Public U() As String
                Public D() As String
                Public L() As String
                Public R() As String
                Public Cir As String
                ''' <summary>
                ''' The four side arrays get upper bound 2 with all elements Nothing.
                ''' BLDSTDxStructure re-creates them anyway before filling indices 1 and 2.
                ''' </summary>
                Public Sub New()
                    Me.MinKei = 0
                    ReDim Me.U(2)
                    ReDim Me.D(2)
                    ReDim Me.L(2)
                    ReDim Me.R(2)
                    Me.Cir = ""
                End Sub
            End Class
            <Serializable> _
            Public Class BLDSTDxREBARxGIRDER
                Public MinKei As Integer
                Public U() As String
                Public D() As String
                Public Top As Integer
                Public Btm As Integer
                ''' <summary>
                ''' The girder side arrays get upper bound 3, one more than the column's, and all
                ''' elements start as Nothing.
                ''' </summary>
                Public Sub New()
                    Me.MinKei = 0
                    ReDim Me.U(3)
                    ReDim Me.D(3)
                    Me.Top = 0
                    Me.Btm = 0
                End Sub
            End Class
        End Class

    End Class
#End Region

#Region "DXF凡例文字記録（お名前）"
    <Serializable> _
    Public Class DWTNAMExStructure
        Public Xname() As String
        Public Yname() As String
        Public Zname() As String
        Public Kei As Integer
        ''' <summary>
        ''' Both constructors stamp Kei with EstZumenCtrlxTableVersion (10), so a new name table
        ''' always records the current layout version.
        ''' </summary>
        Public Sub New()
            ReDim Xname(0)
            ReDim Yname(0)
            ReDim Zname(0)
            Kei = EstZumenCtrlxTableVersion
        End Sub
        ''' <summary>
        ''' The arguments are upper bounds, so New(2, 3, 4) gives arrays of 3, 4 and 5 names, each
        ''' Nothing until assigned.
        ''' </summary>
        Public Sub New(ByVal Xjk As Integer, ByVal Yjk As Integer, ByVal Zjk As Integer)
            ReDim Xname(Xjk)
            ReDim Yname(Yjk)
            ReDim Zname(Zjk)
            Kei = EstZumenCtrlxTableVersion
        End Sub
        ''' <summary>
        ''' Deserialization does not run a constructor, so a cloned or loaded table keeps its stored
        ''' Kei and is not re-stamped with the current version.
        ''' </summary>
        Public Function Clone() As DWTNAMExStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), DWTNAMExStructure)
            End Using
        End Function
    End Class

    <Serializable> _
    Public Class DWTHIDExStructure
        Public Xhide() As Integer
        Public Yhide() As Integer
        Public Zhide() As Integer
        Public Sub New()
            ReDim Xhide(0)
            ReDim Yhide(0)
            ReDim Zhide(0)
        End Sub
        ''' <summary>
        ''' The sized form follows the same upper-bound rule as DWTNAMExStructure, and every element
        ''' starts at Integer 0.
        ''' </summary>
        Public Sub New(ByVal Xjk As Integer, ByVal Yjk As Integer, ByVal Zjk As Integer)
            ReDim Xhide(Xjk)
            ReDim Yhide(Yjk)
            ReDim Zhide(Zjk)
        End Sub
        Public Function Clone() As DWTHIDExStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), DWTHIDExStructure)
            End Using
        End Function
    End Class

#End Region

#Region "DXF図面レイアウト情報　原則タイトルサイズA3程度"

    <Serializable> _
    Public Class KEI401xStructure
        Public StartX As Integer
        Public EndX As Integer
        Public StartY As Integer
        Public EndY As Integer
        Public Kai1 As Integer
        Public Kai2 As Integer
        Public Flag As String    'S（開示位置） P（中心位置）
        Public X As Double   'コントロール先X（軸中心位置）
        Public Y As Double
        Public Z As Double
        Public ActiveFlag As Integer '0=印刷せず/1=印刷する
        ''' <summary>
        ''' Flag starts empty, matching neither of the S or P values named in its comment, and
        ''' ActiveFlag 0 means "do not print". A new layout entry therefore prints nothing until
        ''' both are set.
        ''' </summary>
        Public Sub New()
            StartX = 0
            EndX = 0
            StartY = 0
            EndY = 0
            Kai1 = 0
            Kai2 = 0
            Flag = ""
            X = 0
            Y = 0
            Z = 0
            ActiveFlag = 0
        End Sub
        Public Function Clone() As KEI401xStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEI401xStructure)
            End Using
        End Function
    End Class
#End Region

#Region "図面配置管理情報及び運用"


    <Serializable> _
    Public Class KEI301xStructure
        Public ConnectZ As String
        Public Sub New()
            ' ConnectZ starts empty rather than Nothing, so string comparisons on a new entry need
            ' no null check.
            ConnectZ = ""
        End Sub
        Public Function Clone() As KEI301xStructure
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Clone = CType(bf.Deserialize(ms), KEI301xStructure)
            End Using
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Layout version numbers for the various tables. Within this class only
    ''' EstZumenCtrlxTableVersion is read, by DWTNAMExStructure. Const values are compiled into the
    ''' code that references them, so a change here takes effect in other assemblies only after they
    ''' are rebuilt.
    ''' </summary>
    Public Const EstTmarkCtrlxTableVersion As Integer = 1
    Public Const EstZumenCtrlxTableVersion As Integer = 10
    Public Const EstMojiListCtrlxTableVersion As Integer = 2
    Public Const EstDrawBaseKozoSekoCtrlTableVersion As Integer = 2
    Public Const FusejikuTableVersion As Integer = 3
    Public Const FuseJikuPropertyTableVersion As Integer = 3
    Public Const EstDrawListSelectCtrlxTableVersion As Integer = 1
    Public Const EstDxfCtrlxTableVersion As Integer = 1
    Public Const EstDraCtrlxTableVersion As Integer = 1
    Public Const EstJwcCtrlxTableVersion As Integer = 1
    Public Const SakuzuTableMgrxTableVersion As Integer = 2
    Public Const LayoutListTableVersion As Integer = 1
    Public Const LayoutZumenListTableVersion As Integer = 1
    Public Const LayoutFuseJikuTableVersion As Integer = 3
    Public Const LayoutZumenFuseJikuTableVersion As Integer = 3


#Region "LiveLoadS定義"
    ''' <summary>
    ''' The version constant and the Shared LiveLoadS slot are independent: the constant is not
    ''' written into the slot by any code here.
    ''' </summary>
    Public Const LiveLoadSTAxTableVersion As Integer = 1            ' LiveLoad Format

    Public Shared LiveLoadS As LiveLoadSTAxStructure
#End Region


#Region "LiveLoadH 定義"
    ''' <summary>
    ''' Version number for the LiveLoadH table layout, declared beside the LiveLoadS one.
    ''' </summary>
    Public Const LiveLoadHAIxTableVersion As Integer = 1            ' LiveLoad　Format

#End Region


#Region "LoadCaseBeam関連の定義"

    ''' <summary>
    ''' The four load case version constants all start at 1 and can be raised independently of one
    ''' another.
    ''' </summary>
    Public Const LoadCaseBeamPointxTableVersion As Integer = 1
    Public Const LoadCaseBeamLinexTableVersion As Integer = 1
    Public Const LoadCaseBeamTrianglexTableVersion As Integer = 1
    Public Const LoadCaseBeamTrapezoidxTableVersion As Integer = 1

#End Region

End Class
End Namespace
