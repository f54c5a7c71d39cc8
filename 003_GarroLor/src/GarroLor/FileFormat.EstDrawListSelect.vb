' Declares data classes that hold estimate drawing data and DXF export settings, nested inside
' FileFormat. FuseJikuPropSekoTagxStructure stores a position, direction and scale along with a
' growing list of FuseJikuPropTagItemxStructure tag and value pairs. EstOutDxfCtrlxStructure
' describes one output table and owns its own EstOutDxfxStructure of line types, text sizes, fonts
' and layers. The classes that offer Clone make an independent deep copy by serializing themselves
' to memory and reading the bytes back.
Option Explicit On
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text


Namespace GarroLor
Partial Public Class FileFormat

    '-------------------------------------------------------
    '
    '　　見積り計算書の　描画用データ格納
    '
    '-------------------------------------------------------

    Partial Public Class FuseJikuPropSekoTagxStructure

        '------------------------------------------------------------
        'コンストラクタ
        '------------------------------------------------------------
        Public Sub New()
            ' Every numeric field starts at zero, so a fresh object has no items and no recorded
            ' line, circle or text ranges.
            LayerID = 0
            Pos = 0
            X = 0
            Y = 0
            VecX = 0
            VecY = 0
            ItemNum = 0
            ' Creates a one-slot array whose index 0 stays Nothing; ItemAdd fills from index 1
            ' onward, so callers should loop from 1 to ItemNum.
            ReDim Item(0)
            RecLineS = 0
            RecLineE = 0
            RecCircleS = 0
            RecCircleE = 0
            RecTextS = 0
            RecTextE = 0
            Scale = 0
        End Sub

        '------------------------------------------------------------
        '配列要素追加
        '------------------------------------------------------------
        Public Sub ItemAdd(TagData As String, ValueData As String)

            ' Increments the count before resizing so that the count always equals the highest
            ' used index; after two calls ItemNum is 2 and Item has length 3, with entries at 1
            ' and 2.
            ItemNum += 1
            ' Preserve keeps the pairs already stored while adding one empty slot at the new top
            ' index.
            ReDim Preserve Item(ItemNum)
            ' The slot added by the resize holds Nothing, so a new item object is created before
            ' its fields are set.
            If Item(ItemNum) Is Nothing Then Item(ItemNum) = New FuseJikuPropTagItemxStructure
            Item(ItemNum).Tag = TagData
            Item(ItemNum).Value = ValueData
        End Sub

        '---------------------------------------------------------------------------
        'オブジェクトの複製を作成する
        '---------------------------------------------------------------------------
        Public Function Clone() As FuseJikuPropSekoTagxStructure
            ' The whole object graph, including the Item array and every pair in it, is written
            ' and then read back, so the copy shares no references with the original.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                bf.Serialize(ms, Me)
                ' Rewinds the stream to its start; without this, Deserialize would begin reading
                ' at the end of the written data and find nothing.
                ms.Position = 0

                Return DirectCast(bf.Deserialize(ms), FuseJikuPropSekoTagxStructure)
            End Using
        End Function

    End Class

    <System.Serializable()>
    Public Class FuseJikuPropTagItemxStructure
        Public Tag As String               'タグの文字列
        Public Value As String               'データの文字列
        '------------------------------------------------------------
        'コンストラクタ
        '------------------------------------------------------------
        Public Sub New()
            Tag = ""
            Value = ""
        End Sub

        Public Sub New(TagData As String, ValueData As String)
            Tag = TagData
            Value = ValueData
        End Sub


        '---------------------------------------------------------------------------
        'オブジェクトの複製を作成する
        '---------------------------------------------------------------------------
        Public Function Clone() As FuseJikuPropTagItemxStructure
            ' Uses the same memory round trip as the other Clone methods, which yields a separate
            ' item with its own Tag and Value references.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                bf.Serialize(ms, Me)
                ms.Position = 0

                Return DirectCast(bf.Deserialize(ms), FuseJikuPropTagItemxStructure)
            End Using
        End Function

    End Class


    '-------------------------------------------------------
    '
    '　　見積図面リスト設定用データ
    '
    '-------------------------------------------------------
    <System.Serializable()>
    Public Class EstDrawListSelectxStructure

        Public SelectZumenKey As String     '選択図面のキー
        Public TableVersion As Integer      '図面テーブルのバージョン
        Public FirstLevel As Integer        '　耐震施工が、階の上か下か（0=1Fより上3=1Fより下）
        Public SecondLevel As Integer       '耐震・免震の場合の上下（0=1Fより上3=1Fより下）
        Public CantiFlag As Boolean         '片持梁があるかのフラグ

        Public Sub New()
            SelectZumenKey = ""
            TableVersion = 0
            FirstLevel = 0
            SecondLevel = 0
            CantiFlag = False
        End Sub

        ''' <summary>
        ''' Sets only the key; the remaining fields keep their type defaults of 0 and False, which
        ''' match the parameterless constructor.
        ''' </summary>
        Public Sub New(Key As String)
            SelectZumenKey = Key
        End Sub

        '---------------------------------------------------------------------------
        'オブジェクトの複製を作成する
        '---------------------------------------------------------------------------
        Public Function Clone() As EstDrawListSelectxStructure
            ' The copy is independent, so changing its key or levels leaves the source selection
            ' unchanged.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                bf.Serialize(ms, Me)
                ms.Position = 0

                Return DirectCast(bf.Deserialize(ms), EstDrawListSelectxStructure)
            End Using
        End Function

    End Class

    <System.Serializable()>
    Public Class EstOutDxfCtrlxStructure

        Public TableId As Integer                'テーブルのID
        Public TableName As String               'テーブル名
        ''' <summary>
        ''' Kept as a string, so output is enabled only when it holds "1", as the field comment
        ''' states, and not a number.
        ''' </summary>
        Public UseFlag As String                 'DXF出力を行うか　1:行う
        Public TableVersion As Integer           '図面テーブル用
        Public DxfSettings As EstOutDxfxStructure     '設定値

        '------------------------------------------------------------
        'コンストラクタ
        '------------------------------------------------------------
        Public Sub New()
            TableId = 0
            TableName = ""
            UseFlag = ""
            TableVersion = 0
            ' Both constructors create a new settings object, so DxfSettings is never Nothing
            ' right after construction and each table owns its own settings.
            DxfSettings = New EstOutDxfxStructure
        End Sub

        ''' <summary>
        ''' TblVer is optional and falls back to 0, the same value the parameterless constructor
        ''' uses.
        ''' </summary>
        Public Sub New(no As Integer, TblName As String, use As String, Optional TblVer As Integer = 0)

            TableId = no
            TableName = TblName
            UseFlag = use
            TableVersion = TblVer
            DxfSettings = New EstOutDxfxStructure
        End Sub

        '---------------------------------------------------------------------------
        'オブジェクトの複製を作成する
        '---------------------------------------------------------------------------
        Public Function Clone() As EstOutDxfCtrlxStructure
            ' Because DxfSettings is part of the serialized graph, the cloned table receives its
            ' own deep copy of the settings.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                bf.Serialize(ms, Me)
                ms.Position = 0

                Return DirectCast(bf.Deserialize(ms), EstOutDxfCtrlxStructure)
            End Using
        End Function

    End Class

    <System.Serializable()>
    Partial Public Class EstOutDxfxStructure
        Public LTYPEname1 As String         '線種名１
        Public LTYPEname2 As String         '線種名２
        Public LTYPEname3 As String         '線種名３
        Public LTYPEname4 As String         '線種名４
        Public LTYPEname5 As String         '線種名５
        Public FullCharScale As Double      '全角文字の時の大きさ（文字のY方向の大きさ）
        Public HalfCharScale As Double      '半角文字の時の大きさ（文字のY方向の大きさ）
        ''' <summary>
        ''' Only 0 and 1 are described: 0 keeps each text's angle and 1 writes every angle as zero.
        ''' </summary>
        Public TextType As Integer          '0=Jw CAD文字の角度を保持して出力する 1=Jw CAD文字の角度を０で出力する
        Public StyleName As String          'スタイル名
        Public TextFont As String           'テキスト（ASCII）フォント名
        Public BigFont As String            '日本語用フォント名
        Public SunpoType As Integer         '寸法の書き方（0=m表示、mm表示、1=mm表示のみ）
        ''' <summary>
        ''' Selects the color mode: 0 uses an explicit color, 1 uses ByLayer and 2 uses ByBlock.
        ''' </summary>
        Public ByLayerFlag As Integer       '表示色（0=色指定 1=ByLayer 2=ByBlock)
        Public SunpoMaruD As Double
        ''' <summary>
        ''' Holds the per-layer settings for the export; no array is created in this class, so it is
        ''' Nothing until it is assigned elsewhere.
        ''' </summary>
        Public Layer() As EstOutDxfLayerxStructure      '設定値


    End Class

End Class

End Namespace
