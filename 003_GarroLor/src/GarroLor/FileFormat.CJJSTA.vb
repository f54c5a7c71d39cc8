Imports SCLIB4.CommonConst
Imports SCLIB4.CommonFields
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace GarroLor
Partial Public Class FileFormat
    Partial Public Class KOBTHAIxStructure
        Partial Public Class FUGOPOSxStructure
            Partial Public Class FUGOPOSxSUB
                ''' <summary>
                ''' Starts the flag as an empty string and both coordinates at zero. These are the
                ''' same defaults as the FUGOPOSxSUB nested under
                ''' SLBTHAIxStructure.FUGOPOSxStructure, but the two are separate types because they
                ''' are nested in different classes. An instance of one cannot be assigned to a
                ''' field typed as the other.
                ''' </summary>
                Public Sub New()
                    Flag = ""
                    Xpos = 0
                    Ypos = 0
                End Sub
            End Class
        End Class
        '************************************************************
        '* 荷重データのメモリー領域確保
        '************************************************************
        <Serializable()> Public Class LoadCasexStructure
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '|    COMMONの領域
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '節点荷重
            Public LoadPoint() As LoadCaseBeamPointxStructure = New LoadCaseBeamPointxStructure(0) {}
            '単位長さ荷重
            Public LoadLine() As LoadCaseBeamLinexStructure = New LoadCaseBeamLinexStructure(0) {}
            '単位長さ荷重 三角
            Public LoadTriangle() As LoadCaseBeamTrianglexStructure = New LoadCaseBeamTrianglexStructure(0) {}
            '単位長さ荷重 台形
            Public LoadTrapezoid() As LoadCaseBeamTrapezoidxStructure = New LoadCaseBeamTrapezoidxStructure(0) {}
            ''' ************************************************************
            ''' * メソッド名 : Clone()
            ''' * 機能説明 : 設計クラスのディープコピー
            ''' ************************************************************ 
            Public Function Clone() As FileFormat.KOBTHAIxStructure.LoadCasexStructure
                ' Deep copy by a BinaryFormatter round trip. The whole object graph reachable from
                ' Me is written to an in-memory stream and read back as brand new objects. That
                ' graph includes all four load arrays and every element they hold, so the copy
                ' shares no references with the original. If any reachable object's type lacks the
                ' Serializable attribute, Serialize throws a SerializationException, which reaches
                ' the caller unhandled.
                Dim cloneData As FileFormat.KOBTHAIxStructure.LoadCasexStructure
                Using ms As New MemoryStream()
                    Dim bf As New BinaryFormatter()
                    'シリアル化
                    bf.Serialize(ms, Me)
                    ' Rewinds the stream to the start. Serialize leaves the position at the end of
                    ' the written data, so without this Deserialize would find nothing to read and
                    ' throw.
                    ms.Position = 0
                    'デシリアル化
                    cloneData = DirectCast(bf.Deserialize(ms), FileFormat.KOBTHAIxStructure.LoadCasexStructure)
                End Using
                ' The Using block has already disposed the stream by this point. That is harmless
                ' because Deserialize has fully rebuilt the new graph in memory before the block
                ' ends.
                Return cloneData
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Slab record in which Corner is the highest index of Point, not a count, so Point has Corner
    ''' + 1 entries. Both constructors set up that relation and put a fresh SLBPOINTxStructure in
    ''' every slot. After construction nothing links the two fields, so code that resizes Point or
    ''' changes Corner has to keep the other in step itself.
    ''' </summary>
    <Serializable()> Public Class SLBTHAIxStructure
        Public GID As Integer
        Public HID As Integer
        Public Fugo As String
        Public ShuFlag As Integer
        Public Corner As Integer
        ''' <summary>
        ''' Upper bound equals Corner on construction. Each element is its own SLBPOINTxStructure,
        ''' so changing one corner's Offset does not affect another corner.
        ''' </summary>
        Public Point() As SLBPOINTxStructure
        Public OffsetFlag As Integer
        'S5仕様のスラブ準拠
        Public Level As LevelxStructure
        Public Fks As FUKASIxStructure
        ''' <summary>
        ''' Inside SLBTHAIxStructure the name FUGOPOSxStructure resolves to the nested class
        ''' declared below. It does not resolve to the one under KOBTHAIxStructure, so this field
        ''' always holds the SLBTHAIxStructure version.
        ''' </summary>
        Public FugoPos As FUGOPOSxStructure
        'end　S5仕様のスラブ準拠
        Public GUID As String
        ''' <summary>
        ''' Created in both constructors, so a new slab starts with all four of its integers at zero
        ''' rather than with a Nothing reference.
        ''' </summary>
        Public CantiEdgeNo As CANTIEDGENOxStructure
        Public LiveLoadFugo As String   '積載荷重符号
        ''' <summary>
        ''' Default constructor builds a one-corner slab. Corner is 0, so Point becomes a
        ''' single-element array whose slot 0 holds a new point.
        ''' </summary>
        Public Sub New()
            GID = 0
            HID = 0
            Fugo = ""
            ShuFlag = 0
            Corner = 0
            ' Point is still Nothing here, so ReDim Preserve simply allocates a one-element array;
            ' there are no old values to keep.
            ReDim Preserve Point(Corner)
            Point(Corner) = New SLBPOINTxStructure
            OffsetFlag = 0
            'S5仕様のスラブ準拠
            Level = New LevelxStructure
            Fks = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure
            'end　S5仕様のスラブ準拠

            GUID = ""
            CantiEdgeNo = New CANTIEDGENOxStructure
            LiveLoadFugo = ""
        End Sub
        ''' <summary>
        ''' ncorner is taken as the upper bound of Point: ncorner = 4 produces Point(0) through
        ''' Point(4), five points in total. With ncorner = -1 the array is empty and the loop below
        ''' does not run.
        ''' </summary>
        Public Sub New(ByVal ncorner As Integer)
            GID = 0
            HID = 0
            Fugo = ""
            ShuFlag = 0
            Corner = ncorner
            ReDim Preserve Point(Corner)
            ' The loop runs from 0 to Corner inclusive, matching the array bounds exactly, so no
            ' slot is left as Nothing. Reusing one instance across slots would make every corner
            ' share a single Offset.
            For i As Integer = 0 To Corner
                Point(i) = New SLBPOINTxStructure
            Next
            OffsetFlag = 0
            'S5仕様のスラブ準拠
            Level = New LevelxStructure
            Fks = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure()
            'end　S5仕様のスラブ準拠
            GUID = ""
            CantiEdgeNo = New CANTIEDGENOxStructure
            LiveLoadFugo = ""
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.SLBTHAIxStructure
            ' Same serialize-and-read-back deep copy as the load-case Clone. The Point array,
            ' every SLBPOINTxStructure with its Offset, and the Level, Fks, FugoPos and
            ' CantiEdgeNo records are all rebuilt. Every nested class here carries Serializable,
            ' which the formatter needs for each object it reaches.
            Dim cloneData As FileFormat.SLBTHAIxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ' Position must return to zero before reading, or Deserialize starts at the end of
                ' the stream and fails.
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.SLBTHAIxStructure)
            End Using
            Return cloneData
        End Function
        ''' <summary>
        ''' One slab corner: a NodeID integer, a three-component Offset and AutoFlag. Each instance
        ''' owns its own Offset object.
        ''' </summary>
        <Serializable()> Public Class SLBPOINTxStructure
            Public NodeID As Integer
            Public Offset As OffsetxStructure
            Public AutoFlag As Integer
            Public Sub New()
                NodeID = 0
                Offset = New OffsetxStructure
                ' AutoFlag starts at 1, unlike the zero defaults used for the other integers in
                ' this file. A fresh point therefore begins with the flag set, and code testing
                ' for 0 sees it only after an explicit change.
                AutoFlag = 1
            End Sub
            ''' <summary>
            ''' Plain three-component Double vector, all zeros on construction. It is created per
            ''' point so offsets are never shared.
            ''' </summary>
            <Serializable()> Public Class OffsetxStructure
                Public X As Double
                Public Y As Double
                Public Z As Double
                Public Sub New()
                    X = 0
                    Y = 0
                    Z = 0
                End Sub
            End Class
        End Class
        '＜データ構造＞->S5仕様のスラブ準拠
        <Serializable()> Public Class LevelxStructure '高さデータ
            ''' <summary>
            ''' Osae is a string and Level a Double; a new instance starts with an empty string and
            ''' 0.
            ''' </summary>
            Public Osae As String
            Public Level As Double
            Public Sub New()
                Osae = ""
                Level = 0
            End Sub
        End Class
        ''' <summary>
        ''' Two Double values, DW and UW, both zero until set; the class holds no references, so
        ''' copying it involves only values.
        ''' </summary>
        <Serializable()> Public Class FUKASIxStructure '深さデータ
            Public DW As Double
            Public UW As Double
            Public Sub New()
                DW = 0
                UW = 0
            End Sub
        End Class
        ''' <summary>
        ''' Holds two independent position records, FuseU and FuseD, which the constructor always
        ''' creates. Reading FuseU.Xpos on a new slab returns 0 rather than failing on Nothing.
        ''' </summary>
        <Serializable()> Public Class FUGOPOSxStructure '符号位置
            Public FuseU As FUGOPOSxSUB
            Public FuseD As FUGOPOSxSUB
            '  DCAL_TEXT_FUGO上側
            '  DCAL_TEXT_FUGO下側
            Public Sub New()
                ' FuseU and FuseD are distinct instances, so moving one label position leaves the
                ' other where it was.
                FuseU = New FUGOPOSxSUB
                FuseD = New FUGOPOSxSUB
            End Sub
            ''' <summary>
            ''' Flag is a string defaulting to empty, and Xpos/Ypos are Doubles defaulting to zero.
            ''' </summary>
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
                Public Sub New()
                    Flag = ""
                    Xpos = 0
                    Ypos = 0
                End Sub
            End Class
        End Class
        '＜データ構造＞->end　S5仕様のスラブ準拠
        <Serializable()> Public Class CANTIEDGENOxStructure
            Public Base1 As Integer
            Public Base2 As Integer
            Public Tip1 As Integer
            Public Tip2 As Integer
            Public Sub New()
                Base1 = 0
                Base2 = 0
                Tip1 = 0
                Tip2 = 0
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Record holding two coordinate pairs, STX/STY and ENX/ENY, plus two separate ATTACHxStructure
    ''' instances and one BLOCKxStructure. Existing notes tie SUN to a PLANE case.
    ''' </summary>
    <Serializable()> Public Class SUNHAIxStructure
        Public FrameKind As Integer
        Public FrameID As Integer
        Public HOU As Integer
        Public STX As Double
        Public STY As Double
        Public ENX As Double
        Public ENY As Double
        Public SUN As Double  '※Ps延長(PLANE時)
        Public AttachS As ATTACHxStructure
        Public AttachE As ATTACHxStructure
        Public BLOCK As BLOCKxStructure
        ''' <summary>
        ''' Every nested record is created here, so AttachS, AttachE and BLOCK are never Nothing on
        ''' a new instance. The numeric fields all start at zero.
        ''' </summary>
        Public Sub New()
            FrameKind = 0
            FrameID = 0
            HOU = 0
            STX = 0
            STY = 0
            ENX = 0
            ENY = 0
            SUN = 0
            ' AttachS and AttachE get separate instances; assigning one reference to both would
            ' make edits to one end appear at the other.
            AttachS = New ATTACHxStructure
            AttachE = New ATTACHxStructure
            BLOCK = New BLOCKxStructure
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.SUNHAIxStructure
            ' Deep copy through BinaryFormatter, as in the other Clone methods. AttachS, AttachE
            ' and BLOCK are rebuilt as new objects, so the copy's end attachments can be edited
            ' without touching the original.
            Dim cloneData As FileFormat.SUNHAIxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.SUNHAIxStructure)
            End Using
            Return cloneData
        End Function
        ''' <summary>
        ''' Pairs a Tbl string with a GID integer. Both start empty or zero, so an unset attachment
        ''' is an empty Tbl with GID 0.
        ''' </summary>
        <Serializable()> Public Class ATTACHxStructure
            Public Tbl As String
            Public GID As Integer
            Public Sub New()
                Tbl = ""
                GID = 0
            End Sub
        End Class
        <Serializable()> Public Class BLOCKxStructure 'Ver1.09
            '   ブロック（柱形状による）
            '   端部を四角形の重ね梁で構成する場合に重ね梁のオフセットを格納しておく
            '   Ps梁゛は端部にAttachKind1,2をセット
            Public StepFlag As Integer
            ''' <summary>
            ''' OffSet, Faki and Saki are Doubles and StepFlag an Integer, all zero by default. The
            ''' existing notes describe OffSet as the stacked-beam offset stored per end block.
            ''' </summary>
            Public OffSet As Double
            Public Faki As Double
            Public Saki As Double
            Public Sub New()
                StepFlag = 0
                OffSet = 0
                Faki = 0
                Saki = 0
            End Sub
        End Class
    End Class
    '********************************************
    '*      風もようデータの構造定義
    '********************************************
    <Serializable()> Public Class SPTHAIxStructure
        ''' <summary>
        ''' Flat record of integers and coordinate Doubles with no nested objects. Every field is a
        ''' value type, so a fresh instance is all zeros.
        ''' </summary>
        Public FrameKind As Integer
        Public FrameID As Integer
        Public STX As Double
        Public STY As Double
        Public ENX As Double
        Public ENY As Double
        ''' <summary>
        ''' DRW is an integer display setting that defaults to 0.
        ''' </summary>
        Public DRW As Integer  '////Ver1.08(表示方法追加）追加
        Public Sub New()
            FrameKind = 0
            FrameID = 0
            STX = 0
            STY = 0
            ENX = 0
            ENY = 0
            DRW = 0
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.SPTHAIxStructure
            ' All fields are value types, so the formatter round trip produces the same result a
            ' field-by-field shallow copy would; no references exist to separate.
            Dim cloneData As FileFormat.SPTHAIxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.SPTHAIxStructure)
            End Using
            Return cloneData
        End Function
    End Class

    '********************************************
    '*      コンクリート柱符号データの構造定義
    '********************************************
    <Serializable()> Public Class SCCSIGPxStructure
        ''' <summary>
        ''' Pat is the only string in this record and starts empty rather than Nothing.
        ''' </summary>
        Public Pat As String  '符号
        Public TOSI As Integer  '////Ver1.10 追加
        Public Ghou As Integer   '////Ver1.10 符号化の「柱符号化サイズ」関連の変更(追加）
        Public SJIN As Integer  '////Ver1.08(表示設定追加）
        Public SFE As Double
        Public SFTp As Integer
        Public TPTp As Integer  '////Ver1.08(表示設定追加）
        ''' <summary>
        ''' Every field starts at zero or an empty string; the record has no nested objects.
        ''' </summary>
        Public Sub New()
            Pat = ""
            TOSI = 0
            Ghou = 0   '////Ver1.10 符号化の「柱符号化サイズ」関連の変更(追加）
            SJIN = 0
            SFE = 0
            SFTp = 0
            TPTp = 0
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.SCCSIGPxStructure
            ' Deep copy by serialization. With only Integer, Double and String fields, the copy
            ' simply holds equal values.
            Dim cloneData As FileFormat.SCCSIGPxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.SCCSIGPxStructure)
            End Using
            Return cloneData
        End Function
    End Class
    '********************************************
    '*      コンクリート柱符号データの構造定義
    '********************************************
    <Serializable()> Public Class SCCSIGDxStructure
        ''' <summary>
        ''' Extends the SCCSIGPxStructure fields with NodeID, coordinates and many paired values. X,
        ''' Y and Z are declared Integer, unlike the Double coordinates elsewhere in this file, so
        ''' they can only hold whole numbers.
        ''' </summary>
        Public NodeID As Integer
        Public X As Integer
        Public Y As Integer
        Public Z As Integer
        Public Pat As String  '符号
        Public TOSI As Integer  '////Ver1.10 追加
        Public Ghou As Integer   '////Ver1.10 符号化の「柱符号化サイズ」関連の変更(追加）
        Public SJIN As Integer  '////Ver1.08(表示設定追加）
        Public TPTp As Integer  '////Ver1.08(表示設定追加）
        ''' <summary>
        ''' By naming, each Double ending in TT pairs with an Integer ending in MM: TpTT/TPMM,
        ''' P1TT/P1MM, P2XTT/P2XMM, P2YTT/P2YMM, SFXTT/SFXMM and SFYTT/SFYMM.
        ''' </summary>
        Public TpTT As Double
        Public TPMM As Integer  ' Ver2.05 Add
        Public HU As Double
        Public HL As Double
        Public P1F As String
        Public P1TT As Double
        Public P1MM As Integer  ' Ver2.05 Add
        Public P1PU As Double
        Public P1PL As Double
        Public P2XTT As Double
        Public P2XMM As Integer  ' Ver2.05 Add
        Public P2YTT As Double
        Public P2YMM As Integer  ' Ver2.05 Add
        Public SFTp As Integer
        Public SFMM As Integer
        Public SFXW As Double
        Public SFYW As Double
        Public SFR As Double
        Public SFE As Double
        '////Ver1.08 追加
        Public SpanDistanceA As Double
        Public SpanDistanceB As Double
        Public SpanDistanceC As Double
        Public SpanDistanceD As Double
        Public SpanDistanceE As Double
        Public SpanDistanceF As Double
        Public SpanDistanceG As Double
        Public SpanDistanceH As Double
        Public SDMM As Integer  ' Ver2.05 Add
        Public SFXTT As Double  '////Ver1.08(表示設定追加）
        Public SFXMM As Integer '////Ver1.08(表示設定追加）
        Public SFYTT As Double  '////Ver1.08(表示設定追加）
        Public SFYMM As Integer '////Ver1.08(表示設定追加）
        ''' <summary>
        ''' GUID starts as an empty string; nothing in this class generates an identifier.
        ''' </summary>
        Public GUID As String
        ''' <summary>
        ''' Sets every numeric field to 0 and every string to empty, so a new record has no Nothing
        ''' fields.
        ''' </summary>
        Public Sub New()
            NodeID = 0
            X = 0
            Y = 0
            Z = 0
            Pat = ""
            TOSI = 0   '////Ver1.10 追加
            Ghou = 0   '////Ver1.10 符号化の「柱符号化サイズ」関連の変更(追加）
            SJIN = 0
            TPTp = 0
            TpTT = 0
            TPMM = 0  ' Ver2.05 Add
            HU = 0
            HL = 0
            P1F = ""
            P1TT = 0
            P1MM = 0  ' Ver2.05 Add
            P1PU = 0
            P1PL = 0
            P2XTT = 0
            P2XMM = 0  ' Ver2.05 Add
            P2YTT = 0
            P2YMM = 0  ' Ver2.05 Add
            SFTp = 0
            SFMM = 0
            SFXW = 0
            SFYW = 0
            SFR = 0
            SFE = 0
            SpanDistanceA = 0
            SpanDistanceB = 0
            SpanDistanceC = 0
            SpanDistanceD = 0
            SpanDistanceE = 0
            SpanDistanceF = 0
            SpanDistanceG = 0
            SpanDistanceH = 0
            SDMM = 0  ' Ver2.05 Add
            SFXTT = 0  '////Ver1.08(表示）追加
            SFXTT = 0  '////Ver1.08(表示）追加
            SFXMM = 0  '////Ver1.08(表示）追加
            SFYTT = 0  '////Ver1.08(表示）追加
            SFYMM = 0  '////Ver1.08(表示）追加
            GUID = ""
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.SCCSIGDxStructure
            ' BinaryFormatter deep copy; every field here is a value type or string, so the copy
            ' is independent of the original.
            Dim cloneData As FileFormat.SCCSIGDxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.SCCSIGDxStructure)
            End Using
            Return cloneData
        End Function
    End Class
    '********************************************
    '*      コンクリート柱断面データの構造定義
    '********************************************
    <Serializable()> Public Class CCCHPxStructure
        ''' <summary>
        ''' Column section record holding four HoopxStructure entries (TH, BH, TJ, BJ) and eight
        ''' JudgxStructure results. By naming, each result pairs with one hoop record and one
        ''' direction: AnsTHX and AnsTHY go with TH, AnsBHX and AnsBHY with BH, and so on.
        ''' </summary>
        Public ZKAI As Integer
        Public Fugo As String   '断面
        Public DX As Double
        Public DY As Double
        Public Htype As String  'H帯筋形状
        Public TH As HoopxStructure
        Public BH As HoopxStructure  '////H帯筋折曲がり代（下）
        Public JType As String  '中子帯筋形状
        '////中子帯筋が無い場合、Kind に (*)、Num に 0 が設定されています。
        Public TJ As HoopxStructure
        Public BJ As HoopxStructure  '////中子帯筋折曲がり代（下）
        Public Hflag As String
        Public Jflag As String
        '//計算結果追加
        Public AnsTHX As JudgxStructure
        Public AnsTHY As JudgxStructure
        Public AnsBHX As JudgxStructure
        Public AnsBHY As JudgxStructure
        Public AnsTJX As JudgxStructure
        Public AnsTJY As JudgxStructure
        Public AnsBJX As JudgxStructure
        Public AnsBJY As JudgxStructure
        ''' <summary>
        ''' ActiveFlag is an integer that starts at 0 on construction.
        ''' </summary>
        Public ActiveFlag As Integer 'add 2016/04/4 データ整合チェック機能追加
        ''' <summary>
        ''' Every hoop and result record is allocated here. A section that has not yet been
        ''' calculated therefore reads as zeros and empty Judg strings, not Nothing.
        ''' </summary>
        Public Sub New()
            ZKAI = 0
            Fugo = ""
            DX = 0
            DY = 0
            Htype = ""
            TH = New HoopxStructure
            BH = New HoopxStructure
            JType = ""
            '////中子帯筋が無い場合、Kind に (*)、Num に 0 が設定されています。
            TJ = New HoopxStructure
            BJ = New HoopxStructure
            Hflag = ""
            Jflag = ""
            AnsTHX = New JudgxStructure
            AnsTHY = New JudgxStructure
            AnsBHX = New JudgxStructure
            AnsBHY = New JudgxStructure
            AnsTJX = New JudgxStructure
            AnsTJY = New JudgxStructure
            AnsBJX = New JudgxStructure
            AnsBJY = New JudgxStructure
            ActiveFlag = 0 'add 2016/04/4 データ整合チェック機能追加
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.CCCHPxStructure
            ' Deep copy: the four hoop records and the eight result records are all rebuilt, so
            ' editing the copy's results leaves the source section unchanged.
            Dim cloneData As FileFormat.CCCHPxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.CCCHPxStructure)
            End Using
            Return cloneData
        End Function
        '帯筋・中子帯筋　計算結果 'Result of calculation of hoop and 'Result of calculation of inner hoop
        '帯筋・中子帯筋　断面チェック
        <Serializable()> Public Class HoopxStructure
            ''' <summary>
            ''' Kei and TypS are strings, TypX and TypY integers and PIT a Double; all start empty
            ''' or zero.
            ''' </summary>
            Public Kei As String
            Public TypX As Integer
            Public TypY As Integer
            Public TypS As String
            Public PIT As Double
            Public Sub New()
                Kei = ""
                TypX = 0
                TypY = 0
                TypS = ""
                PIT = 0
            End Sub
        End Class
        ''' <summary>計算結果 'Result of calculation </summary>
        ''' <remarks></remarks>
        <Serializable()> Public Class JudgxStructure
            ''' <summary>
            ''' One check result: A, Aw, b, X and Pw are Doubles, n is an Integer and Judg a string,
            ''' all empty or zero until a calculation writes them.
            ''' </summary>
            Public A As Double
            Public n As Integer
            Public Aw As Double
            Public b As Double
            Public X As Double
            Public Pw As Double
            Public Judg As String
            Public Sub New()
                A = 0
                n = 0
                Aw = 0
                b = 0
                X = 0
                Pw = 0
                Judg = ""
            End Sub
        End Class
    End Class

    ''' <summary>ボルト計算書出力</summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class JTBOLTxStructure
        ''' <summary>
        ''' Buzai is a string; the parameterised constructor copies its argument here unchanged.
        ''' </summary>
        Public Buzai As String      ''' <summary>部材(C,G,CG)</summary>
        ''' <summary>
        ''' Dtype is set to 0 or 1 only by the string constructor's Select Case; the default
        ''' constructor always leaves it 0.
        ''' </summary>
        Public Dtype As Integer     ''' <summary>鉄骨柱[0]-鉄骨梁[1]</summary>
        Public BoltM As String      ''' <summary>ボルト材質</summary>
        Public BoltK100 As Integer  ''' <summary>M10ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK125 As Integer  ''' <summary>M12ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK150 As Integer  ''' <summary>M14ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK175 As Integer  ''' <summary>M16ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK200 As Integer  ''' <summary>M18ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK250 As Integer  ''' <summary>M20ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK300 As Integer  ''' <summary>M22ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK350 As Integer  ''' <summary>M24ボルトトルシア型高力ボルト無孔部径</summary>
        Public BoltK400 As Integer  ''' <summary>M27ボルトトルシア型高力ボルト無孔部径</summary>
        Public H34KEISAN As Integer 'h3.h4自動計算[1]
        Public NotHaitiFag As Boolean
        ''' <summary>
        ''' Leaves Buzai and BoltM empty but fills the BoltK table with the same values the string
        ''' constructor uses. A change to the table has to be made in both constructors to keep them
        ''' identical.
        ''' </summary>
        Public Sub New()
            Buzai = ""      ''' <summary>部材(C,G,CG)</summary>
            Dtype = 0      'Add 2017.11.10
            BoltM = ""      ''' <summary>ボルト材質</summary>
            BoltK100 = 16  ''' <summary>M10ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK125 = 16  ''' <summary>M12ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK150 = 20  ''' <summary>M14ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK175 = 20  ''' <summary>M16ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK200 = 22  ''' <summary>M18ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK250 = 22  ''' <summary>M20ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK300 = 22  ''' <summary>M22ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK350 = 22  ''' <summary>M24ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK400 = 22  ''' <summary>M27ボルトトルシア型高力ボルト無孔部径</summary>
            H34KEISAN = 0 'h3.h4自動計算[0]
            NotHaitiFag = False
        End Sub
        ''' <summary>
        ''' Buzai takes CGstr exactly as passed. Dtype becomes 0 for "C" and 1 for "G". Any other
        ''' value, including "CG" or Nothing, matches no Case and keeps the 0 assigned just above.
        ''' This constructor also sets BoltM to the fixed "F10T" string, where New() leaves it
        ''' empty.
        ''' </summary>
        Public Sub New(ByVal CGstr As String)
            Dtype = 0      'Add 2017.11.10
            '2013/04/24---------------------------ココから追加
            Buzai = CGstr      ''' <summary>部材(C,G,CG)</summary>
            ' Select Case compares the whole string, so "C " with a trailing space or a lowercase
            ' "g" does not match either Case.
            Select Case CGstr
                Case "C" : Dtype = 0
                Case "G" : Dtype = 1
            End Select
            '2013/04/24---------------------------ここまで追加
            BoltM = "F10T"      ''' <summary>ボルト材質</summary>
            ' This table repeats the BoltK values in New() one for one.
            BoltK100 = 16  ''' <summary>M10ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK125 = 16  ''' <summary>M12ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK150 = 20  ''' <summary>M14ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK175 = 20  ''' <summary>M16ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK200 = 22  ''' <summary>M18ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK250 = 22  ''' <summary>M20ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK300 = 22  ''' <summary>M22ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK350 = 22  ''' <summary>M24ボルトトルシア型高力ボルト無孔部径</summary>
            BoltK400 = 22  ''' <summary>M27ボルトトルシア型高力ボルト無孔部径</summary>
            H34KEISAN = 0  'h3.h4自動計算[0]
            NotHaitiFag = False
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.JTBOLTxStructure
            ' Deep copy by serialization; all fields are values or strings, so the result matches
            ' the original field for field.
            Dim cloneData As FileFormat.JTBOLTxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.JTBOLTxStructure)
            End Using
            Return cloneData
        End Function
    End Class

    ''' <summary>
    ''' Joint plan record that mirrors its data per axis. XShape, FranX, WebX1, WebX2 and
    ''' h34xL/h34xR cover X, and YShape, FranY, WebY1, WebY2 and h34yL/h34yR cover Y. CalFlag,
    ''' H97Flag, MrituHosei, AlfaJ and Hantei exist once as single values and again as separate X
    ''' and Y values.
    ''' </summary>
    <Serializable()> Public Class CJJPLANxStructure
        Public KaiName As String
        Public Fugo As String
        Public JCFugo As String
        Public prnFlag As Integer
        Public lockFlag As Integer
        Public Pat As String
        ''' <summary>
        ''' Typed as the ShapexStructure nested in this class, which adds h3, h4 and BltMei. It is
        ''' not interchangeable with CJJSTAxStructure.ShapexStructure, which lacks those fields.
        ''' </summary>
        Public XShape As ShapexStructure
        Public YShape As ShapexStructure
        Public Mritu As Double
        Public SoeZai As Integer

        '接合ボルト材料記号(S400-13、S400-16、等)
        Public BltZai As String
        ''' <summary>
        ''' FranX and FranY are separate FRANGExStructure instances, and each axis has two distinct
        ''' WEBxStructure records.
        ''' </summary>
        Public FranX As FRANGExStructure
        Public WebX1 As WEBxStructure
        Public WebX2 As WEBxStructure
        Public h34xL As Integer
        Public h34xR As Integer
        Public FranY As FRANGExStructure
        Public WebY1 As WEBxStructure
        Public WebY2 As WEBxStructure
        Public h34yL As Integer
        Public h34yR As Integer

        '章固定用１
        Public CalFlag As Boolean
        ''' <summary>
        ''' The single-value set below (CalFlag through Hantei) is independent of the X/Y set;
        ''' nothing here copies values between them.
        ''' </summary>
        Public H97Flag As Integer
        Public MrituHosei As Double
        Public AlfaJ As Double
        Public Hantei As Boolean

        ''' <summary>
        ''' Per-axis flags and values, all false or zero on construction.
        ''' </summary>
        Public CalFlagX As Boolean 'Add 2016/11/28 掲載認定
        Public CalFlagY As Boolean 'Add 2016/11/28 掲載認定
        Public H97FlagX As Integer
        Public H97FlagY As Integer
        Public MrituHoseiX As Double
        Public MrituHoseiY As Double
        Public AlfaJX As Double
        Public AlfaJY As Double
        Public HanteiX As Boolean 'Add 2016/11/28 掲載認定
        Public HanteiY As Boolean 'Add 2016/11/28 掲載認定

        Public ActiveFlag As Integer 'add 2016/04/4 データ整合チェック機能追加

        ''' <summary>
        ''' Allocates every nested shape, flange and web record, so none of the X or Y parts is
        ''' Nothing on a new instance.
        ''' </summary>
        Public Sub New()
            KaiName = ""
            Fugo = ""
            prnFlag = 0
            lockFlag = 0
            Pat = ""
            XShape = New ShapexStructure
            YShape = New ShapexStructure
            Mritu = 0
            SoeZai = 0
            BltZai = ""
            FranX = New FRANGExStructure
            WebX1 = New WEBxStructure
            WebX2 = New WEBxStructure
            h34xL = 0
            h34xR = 0
            FranY = New FRANGExStructure
            WebY1 = New WEBxStructure
            WebY2 = New WEBxStructure
            h34yL = 0
            h34yR = 0

            CalFlag = False
            H97Flag = 0
            MrituHosei = 0
            AlfaJ = 0
            Hantei = False

            CalFlagX = False 'Add 2016/11/28 掲載認定
            CalFlagY = False 'Add 2016/11/28 掲載認定
            H97FlagX = 0
            H97FlagY = 0
            MrituHoseiX = 0
            MrituHoseiY = 0
            AlfaJX = 0
            AlfaJY = 0
            HanteiX = False 'Add 2016/11/28 掲載認定
            HanteiY = False 'Add 2016/11/28 掲載認定

            ActiveFlag = 0 'add 2016/04/4 データ整合チェック機能追加
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.CJJPLANxStructure
            ' Deep copy: both shapes, both flange records and all four web records are rebuilt as
            ' new objects.
            Dim cloneData As FileFormat.CJJPLANxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.CJJPLANxStructure)
            End Using
            Return cloneData
        End Function
        ''' <summary>
        ''' Section dimensions held as Doubles, plus MM as an integer, the h3 and h4 Doubles and a
        ''' BltMei string; all start at zero or empty.
        ''' </summary>
        <Serializable()> Public Class ShapexStructure
            Public KEI As String
            Public HH As Double
            Public BB As Double
            Public TW As Double
            Public TF As Double
            Public RR As Double
            Public MM As Integer
            Public h3 As Double
            Public h4 As Double
            Public BltMei As String
            Public Sub New()
                KEI = ""
                HH = 0
                BB = 0
                TW = 0
                TF = 0
                RR = 0
                MM = 0
                h3 = 0
                h4 = 0
                BltMei = ""
            End Sub
        End Class

        ''' <summary>
        ''' Holds bolt counts (Blt_nf, Blt_mf) and spacing values, plus two plate sets with suffixes
        ''' 1 and 2, each given as pl_Atu, pl_Wid and pl_Len. chidori is an integer.
        ''' </summary>
        <Serializable()> Public Class FRANGExStructure
            Public Blt_nf As Integer
            Public Blt_mf As Integer
            Public KubiLen As Double
            Public g1 As Double
            Public g2 As Double
            Public PIT As Double
            Public Aki As Double
            Public chidori As Integer
            Public pl_Atu1 As Double
            Public pl_Wid1 As Double
            Public pl_Len1 As Double
            Public pl_Atu2 As Double
            Public pl_Wid2 As Double
            Public pl_Len2 As Double
            Public Sub New()
                Blt_nf = 0
                Blt_mf = 0
                KubiLen = 0
                g1 = 0
                g2 = 0
                PIT = 0
                Aki = 0
                chidori = 0
                pl_Atu1 = 0
                pl_Wid1 = 0
                pl_Len1 = 0
                pl_Atu2 = 0
                pl_Wid2 = 0
                pl_Len2 = 0
            End Sub
        End Class

        ''' <summary>
        ''' Web counterpart to the flange record, with one plate set and two counts, Blt_mw and
        ''' Blt_nw.
        ''' </summary>
        <Serializable()> Public Class WEBxStructure
            Public Blt_mw As Integer
            Public Blt_nw As Integer
            Public KubiLen As Double
            Public Pc As Double
            Public pL As Double
            Public Aki As Double
            Public Aki0 As Double
            Public pl_Atu As Double
            Public pl_Wid As Double
            Public pl_Len As Double
            Public Sub New()
                Blt_mw = 0
                Blt_nw = 0
                KubiLen = 0
                Pc = 0
                pL = 0
                Aki = 0
                Aki0 = 0
                pl_Atu = 0
                pl_Wid = 0
                pl_Len = 0
            End Sub
        End Class
    End Class
    '''<summary>CJJSTA登録用構造(H形鋼指示継手)</summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class CJJSTAxStructure
        ''' <summary>
        ''' Fugo and PAT are strings, and the shape and join data come as separate X and Y
        ''' instances.
        ''' </summary>
        Public Fugo As String
        Public PAT As String
        ''' <summary>
        ''' Uses the ShapexStructure nested in this class, which has seven fields and no h3/h4.
        ''' </summary>
        Public XShape As ShapexStructure
        Public YShape As ShapexStructure
        ''' <summary>
        ''' XJOIN and YJOIN are distinct JOINxStructure objects, so X and Y join data can differ.
        ''' </summary>
        Public XJOIN As JOINxStructure
        Public YJOIN As JOINxStructure
        Public ActiveFlag As Integer 'add 2016/04/4 データ整合チェック機能追加

        Public Sub New()
            Fugo = ""
            PAT = ""
            XShape = New ShapexStructure
            YShape = New ShapexStructure
            XJOIN = New JOINxStructure
            YJOIN = New JOINxStructure
            ActiveFlag = 0 'add 2016/04/4 データ整合チェック機能追加
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.CJJSTAxStructure
            ' Deep copy by serialization: XShape, YShape, XJOIN and YJOIN are all rebuilt, leaving
            ' the copy independent of the source.
            Dim cloneData As FileFormat.CJJSTAxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.CJJSTAxStructure)
            End Using
            Return cloneData
        End Function
        <Serializable()> Public Class ShapexStructure
            Public KEI As String
            Public HH As Double
            Public BB As Double
            Public TW As Double
            Public TF As Double
            Public RR As Double
            Public MM As Integer
            ''' <summary>
            ''' Assigns MM before RR; the order has no effect because every field simply gets its
            ''' own zero.
            ''' </summary>
            Public Sub New()
                KEI = ""
                HH = 0
                BB = 0
                TW = 0
                TF = 0
                MM = 0
                RR = 0
            End Sub
        End Class
        ''' <summary>
        ''' Flat join record in groups: flange fields prefixed Fla, first web fields prefixed W1 and
        ''' Web1, and second web fields prefixed W2 and Web2. The W2 group has one extra Double,
        ''' W2T5, that the W1 group lacks.
        ''' </summary>
        <Serializable()> Public Class JOINxStructure
            Public FNN As Integer
            Public FBN As Integer
            Public FBKEI As String
            Public FT1 As Double
            Public FT2 As Double
            Public FlaPN As Integer
            Public FlaPP As Double
            Public FlaPE As Double
            Public FlaPES As Double
            Public FlaGN As Integer
            Public FlaGP As Double
            Public FlaGE As Double
            Public FlaGES As Double
            Public FlaBH As Double
            Public W1N As Integer
            Public W1H3 As Double
            Public W1BN As Integer
            Public W1BKei As String
            Public W1P3 As Double
            Public W1T3 As Double
            Public Web1PN As Integer
            Public Web1PP As Double
            Public Web1PE As Double
            Public Web1PES As Double
            Public Web1GN As Integer
            Public Web1GP As Double
            Public Web1GE As Double
            Public Web1GES As Double
            Public Web1BH As Double
            Public W2N As Integer
            Public W2H4 As Double
            Public W2BN As Integer
            Public W2BKei As String
            Public W2P4 As Double
            Public W2T4 As Double
            Public W2T5 As Double
            Public Web2PN As Integer
            Public Web2PP As Double
            Public Web2PE As Double
            Public Web2PES As Double
            Public Web2GN As Integer
            Public Web2GP As Double
            Public Web2GE As Double
            Public Web2GES As Double
            Public Web2BH As Double

            ''' <summary>
            ''' Zeroes every number and empties FBKEI, W1BKei and W2BKei.
            ''' </summary>
            Public Sub New()
                FNN = 0
                FBN = 0
                FBKEI = ""
                FT1 = 0
                FT2 = 0
                FlaPN = 0
                FlaPP = 0
                FlaPE = 0
                FlaPES = 0
                FlaGN = 0
                FlaGP = 0
                FlaGE = 0
                FlaGES = 0
                FlaBH = 0
                W1N = 0
                W1H3 = 0
                W1BN = 0
                W1BKei = ""
                W1P3 = 0
                W1T3 = 0
                Web1PN = 0
                Web1PP = 0
                Web1PE = 0
                Web1PES = 0
                Web1GN = 0
                Web1GP = 0
                Web1GE = 0
                Web1GES = 0
                Web1BH = 0
                W2N = 0
                W2H4 = 0
                W2BN = 0
                W2BKei = ""
                W2P4 = 0
                W2T4 = 0
                W2T5 = 0
                Web2PN = 0
                Web2PP = 0
                Web2PE = 0
                Web2PES = 0
                Web2GN = 0
                Web2GP = 0
                Web2GE = 0
                Web2GES = 0
                Web2BH = 0
            End Sub
        End Class

    End Class
    <Serializable()> Partial Public Class CJTSTAxStructure
        ''' <summary>
        ''' Fugo, Type, BoltKEI and BoltMate are strings that start empty. The X and Y flange and
        ''' web records are separate instances per axis.
        ''' </summary>
        Public Fugo As String
        Public Type As String
        Public BoltKEI As String
        Public BoltMate As String   ' "F8T" or "F10T"
        Public PlateMM As Integer
        Public ShapeHX As Double
        Public ShapeHY As Double
        ''' <summary>
        ''' ShapeClearance is the only field here with a non-zero default.
        ''' </summary>
        Public ShapeClearance As Double
        Public XFlange As FlangexStructure
        Public XWebH3 As WebH3xStructure
        Public XWebH4 As WebH4xStructure
        Public YFlange As FlangexStructure
        Public YWebH3 As WebH3xStructure
        Public YWebH4 As WebH4xStructure
        Public ActiveFlag As Integer 'add 2016/04/4 データ整合チェック機能追加
        ''' <summary>
        ''' Creates all six nested flange and web records, so none is Nothing on a new instance.
        ''' </summary>
        Public Sub New()
            Fugo = ""
            Type = ""
            BoltKEI = ""
            BoltMate = ""
            PlateMM = 0
            ShapeHX = 0
            ShapeHY = 0
            ' Sets the clearance to 10.0, whereas every other numeric field starts at 0.
            ShapeClearance = 10.0
            XFlange = New FlangexStructure
            XWebH3 = New WebH3xStructure
            XWebH4 = New WebH4xStructure
            YFlange = New FlangexStructure
            YWebH3 = New WebH3xStructure
            YWebH4 = New WebH4xStructure
            ActiveFlag = 0 'add 2016/04/4 データ整合チェック機能追加
        End Sub
        ''' ************************************************************
        ''' * メソッド名 : Clone()
        ''' * 機能説明 : 設計クラスのディープコピー
        ''' ************************************************************ 
        Public Function Clone() As FileFormat.CJTSTAxStructure
            ' BinaryFormatter deep copy of this record and its six nested objects. Serialize
            ' throws if any reachable type lacks the Serializable attribute.
            Dim cloneData As FileFormat.CJTSTAxStructure
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                'シリアル化
                bf.Serialize(ms, Me)
                ' Rewinding is required; reading from the end position would make Deserialize
                ' fail.
                ms.Position = 0
                'デシリアル化
                cloneData = DirectCast(bf.Deserialize(ms), FileFormat.CJTSTAxStructure)
            End Using
            ' Returns a graph that shares no objects with Me, so edits to the clone's flange or
            ' web records do not reach the original.
            Return cloneData
        End Function
        <Serializable()> Partial Public Class FlangexStructure
        End Class


    End Class

End Class
End Namespace
