' Defines serializable data holders for the file format's settings tables. Control classes pair a
' table id, name and use flag with either one record or an array of rows. Row classes hold numeric
' values for steel and rebar tables, text heights, and T-mark geometry made of lines and arcs.
' Constructors create each array of row objects with at least one element already built, so
' element 0 of those arrays is never Nothing on a fresh object. Most classes offer Clone, which
' deep-copies the whole object graph by a BinaryFormatter round trip through memory. That round
' trip works only while every nested type it reaches is serializable; the classes share no state,
' and each instance owns its arrays.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class FileFormat

    'コネクター図面枠有不様式(複数行対応)
    Partial Public Class TblConvComnCtrlxStructure

        ''' <summary>
        ''' Starts with no id, an empty name and flag, and a fresh TblConvComnxStructure whose four
        ''' row arrays already hold one default entry each, so callers can read
        ''' TblConvComn.GGGHara(0) straight away.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            TblConvComn = New TblConvComnxStructure
        End Sub

        ''' <summary>
        ''' Deep copy made by serializing this object and its TblConvComn graph into memory and
        ''' reading it back. The copy shares no arrays or rows with the original, so editing it
        ''' leaves the source table intact.
        ''' </summary>
        Public Function Clone() As FileFormat.TblConvComnCtrlxStructure
            ' Default result only: if Serialize or Deserialize throws, the exception leaves the
            ' method and Nothing is never returned.
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                ' Rewind to the start of the stream, because after Serialize the position sits at
                ' the end and Deserialize would find no data to read.
                MS.Position = 0
                ' The cast matches because the stream holds exactly the object written just above.
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.TblConvComnCtrlxStructure)
            End Using
        End Function

    End Class

    'コネクター図面枠有不様式
    <Serializable()> _
    Public Class TblConvComnxStructure

        '書式設定_コネクター図面_管用
        Public GGGHaraOnOff As Integer       '有り無し 1,0
        ''' <summary>
        ''' One default row exists after construction. The array is stored independently of the
        ''' OnOff flag above, so turning the flag to 0 keeps the rows.
        ''' </summary>
        Public GGGHara() As HarakinxStructure
        '
        '書式設定_コネクター図面_フランジ付管継ぎ手用
        Public FGGHaraOnOff As Integer       '有り無し 1,0
        ''' <summary>
        ''' Same shape as GGGHara: a single default row on a new object.
        ''' </summary>
        Public FGGHara() As HarakinxStructure
        '
        '書式設定_コネクター図面_角型用
        Public BBBHaraOnOff As Integer       '有り無し 1,0
        Public BBBHara() As HarakinxStructure
        '
        '書式設定_コネクター図面_フランジ付管用
        Public FBBHaraOnOff As Integer       '有り無し 1,0
        Public FBBHara() As HarakinxStructure

        ''' <summary>
        ''' Turns all four forms on (1) and gives each array a single HarakinxStructure with DD 0,
        ''' HARD 0 and an empty HARK. ReDim X(0) makes an array of length 1 with upper bound 0, not
        ''' an empty array.
        ''' </summary>
        Public Sub New()
            GGGHaraOnOff = 1 'default
            ReDim GGGHara(0)
            GGGHara(0) = New HarakinxStructure
            FGGHaraOnOff = 1 'default
            ReDim FGGHara(0)
            FGGHara(0) = New HarakinxStructure
            BBBHaraOnOff = 1 'default
            ReDim BBBHara(0)
            BBBHara(0) = New HarakinxStructure
            FBBHaraOnOff = 1 'default
            ReDim FBBHara(0)
            FBBHara(0) = New HarakinxStructure
        End Sub

        ''' <summary>
        ''' The copy includes the four arrays and every HarakinxStructure row in them. This needs
        ''' HarakinxStructure to carry the Serializable attribute, as it does below; otherwise
        ''' Serialize throws on the first row.
        ''' </summary>
        Public Function Clone() As FileFormat.TblConvComnxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.TblConvComnxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Nested row type. The Serializable attribute is required because the outer class's Clone
        ''' serializes these rows along with it.
        ''' </summary>
        <Serializable()> _
        Public Class HarakinxStructure
            Public DD As Double      '径 0.1mm単位
            Public HARD As Integer      '板圧 0.1mm単位
            Public HARK As String
            ''' <summary>
            ''' All zero and an empty string. Only DD, being Double, can hold a fraction of its
            ''' unit; HARD is Integer.
            ''' </summary>
            Public Sub New()
                DD = 0
                HARD = 0
                HARK = ""
            End Sub
            ''' <summary>
            ''' Stores arguments in order: HariD into DD, Dan into HARD, Kei into HARK. Because Dan
            ''' is Integer and Option Strict is off, a Double argument is converted implicitly with
            ''' round-half-to-even, so 12.5 arrives as 12 and 13.5 as 14.
            ''' </summary>
            Public Sub New(ByVal HariD As Double, ByVal Dan As Integer, ByVal Kei As String)
                DD = HariD
                HARD = Dan
                HARK = Kei
            End Sub
        End Class
    End Class

    '図面別設定
    <Serializable()> _
    Public Class DataCheckxStructure

        Public CheckExport As Integer            'エクスポート 1,0:初期値 1
        Public Check3D As Integer                '3D 1,0:初期値 1
        Public CheckDraw As Integer              '図面作成 1,0:初期値 1
        Public CheckEstm As Integer              '集計作成 1,0:初期値 1

        ''' <summary>
        ''' All four steps start enabled. Because every field here is an Integer, a new object
        ''' differs from a zeroed one only in these four assignments.
        ''' </summary>
        Public Sub New()
            CheckExport = 1  '初期設定
            Check3D = 1      '初期設定
            CheckDraw = 1    '初期設定
            CheckEstm = 1    '初期設定
        End Sub

        ''' <summary>
        ''' Every field is a value type, so this serialization copy yields the same values a
        ''' memberwise copy would.
        ''' </summary>
        Public Function Clone() As FileFormat.DataCheckxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.DataCheckxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolHCtrlxStructure

        Public TblID As Integer '*設定値=12
        Public TableName As String '*設定値=""
        Public UseFlag As String '無効時は強制的に外す
        ''' <summary>
        ''' Row array that starts with one default RolHxStructure, so index 0 is usable on a new
        ''' object.
        ''' </summary>
        Public TblRolH() As RolHxStructure

        ''' <summary>
        ''' Empty id, name and flag; the single row comes from the parameterless RolHxStructure
        ''' constructor.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ReDim TblRolH(0)
            TblRolH(0) = New RolHxStructure
        End Sub

        ''' <summary>
        ''' Copies the control record together with every RolHxStructure row in TblRolH. Rows in the
        ''' copy can be edited, or the array resized, without touching the original.
        ''' </summary>
        Public Function Clone() As FileFormat.RolHCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolHCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolHxStructure

        Public KEI As String '*設定値=""
        Public HH As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public TW As Double '*設定値=0,
        Public TF As Double '*設定値=0,
        Public RR As Double '*設定値=0,
        Public MM As Integer '*設定値=0,

        ''' <summary>
        ''' Empty KEI and zero values. MM is the only Integer field; the other numbers are Double.
        ''' </summary>
        Public Sub New()
            KEI = ""
            HH = 0
            BB = 0
            TW = 0
            TF = 0
            RR = 0
            MM = 0
        End Sub

        ''' <summary>
        ''' Returns an independent row; the string KEI is carried through the serialized stream with
        ''' the numbers.
        ''' </summary>
        Public Function Clone() As FileFormat.RolHxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolHxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class BldHCtrlxStructure

        Public TblID As Integer '*設定値=12
        Public TableName As String '*設定値=""
        Public UseFlag As String '無効時は強制的に外す
        Public TblBldH() As BldHxStructure

        ''' <summary>
        ''' Same layout and defaults as RolHCtrlxStructure, but the row array holds BldHxStructure
        ''' objects.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ReDim TblBldH(0)
            TblBldH(0) = New BldHxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of the record and all TblBldH rows through the same memory-stream round trip.
        ''' </summary>
        Public Function Clone() As FileFormat.BldHCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.BldHCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class BldHxStructure

        Public KEI As String '*設定値=""
        Public HH As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public TW As Double '*設定値=0,
        Public TF As Double '*設定値=0,
        Public RR As Double '*設定値=0,
        Public MM As Integer '*設定値=0,

        ''' <summary>
        ''' Field for field identical to RolHxStructure. The two types are distinct, so a row of one
        ''' cannot be stored in the other's table array without building a new object.
        ''' </summary>
        Public Sub New()
            KEI = ""
            HH = 0
            BB = 0
            TW = 0
            TF = 0
            RR = 0
            MM = 0
        End Sub

        ''' <summary>
        ''' Independent copy of one row; changing it does not affect the table entry it came from.
        ''' </summary>
        Public Function Clone() As FileFormat.BldHxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.BldHxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolCCtrlxStructure

        Public TblID As Integer '*設定値=13
        Public TableName As String '*設定値="標準テーブル",
        Public UseFlag As String '無効時は強制的に外す
        Public TblRolC() As RolCxStructure '*設定値=,

        ''' <summary>
        ''' Unlike RolHCtrlxStructure and BldHCtrlxStructure, TableName starts with a fixed
        ''' non-empty name rather than an empty string; TblID is still 0.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = "標準テーブル"
            UseFlag = ""
            ReDim TblRolC(0)
            TblRolC(0) = New RolCxStructure
        End Sub

        ''' <summary>
        ''' Copies the record and every RolCxStructure row; the default table name travels with the
        ''' copy.
        ''' </summary>
        Public Function Clone() As FileFormat.RolCCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolCCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolCxStructure

        Public KEI As String '*設定値="M",
        Public AA As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public T1 As Double '*設定値=0,
        Public T2 As Double '*設定値=0,
        Public R1 As Double '*設定値=0,
        Public R2 As Double '*設定値=0,
        Public MM As Integer '*設定値=0,

        ''' <summary>
        ''' Both constructors start KEI at the same letter and MM at 0, so the two differ only in
        ''' the six dimension values.
        ''' </summary>
        Public Sub New()
            KEI = "M"
            AA = 0
            BB = 0
            T1 = 0
            T2 = 0
            R1 = 0
            R2 = 0
            MM = 0
        End Sub

        ''' <summary>
        ''' AA and BB arrive as Integer and T1 through R2 as Single, all widened to Double fields.
        ''' Widening keeps the Single's binary value, so a Single 2.3 is stored as about
        ''' 2.29999995231628 rather than 2.3; comparisons against Double literals therefore need a
        ''' tolerance.
        ''' </summary>
        Public Sub New(ByVal ParaAA As Integer, ByVal ParaBB As Integer, ByVal ParaT1 As Single, ByVal ParaT2 As Single, ByVal ParaR1 As Single, ByVal ParaR2 As Single)
            KEI = "M"
            AA = ParaAA
            BB = ParaBB
            T1 = ParaT1
            T2 = ParaT2
            R1 = ParaR1
            R2 = ParaR2
            MM = 0
        End Sub

        ''' <summary>
        ''' Returns a detached row; the widened Double values are copied exactly as stored.
        ''' </summary>
        Public Function Clone() As FileFormat.RolCxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolCxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolLCtrlxStructure

        Public TblID As Integer '*設定値=14
        Public TableName As String '*設定値="標準テーブル",
        Public UseFlag As String '無効時は強制的に外す
        Public TblRolL() As RolLxStructure '*設定値=,

        ''' <summary>
        ''' Same default table name as RolCCtrlxStructure; TblRolL holds one default row.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = "標準テーブル"
            UseFlag = ""
            ReDim TblRolL(0)
            TblRolL(0) = New RolLxStructure
        End Sub

        Public Function Clone() As FileFormat.RolLCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolLCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鋼材)
    <Serializable()> _
    Public Class RolLxStructure

        Public KEI As String '*設定値="L",
        Public AA As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public Thickness As Double '*設定値=0,
        Public R1 As Double '*設定値=0,
        Public R2 As Double '*設定値=0,
        Public MM As Integer '*設定値=0,

        Public Sub New()
            KEI = "L"
            AA = 0
            BB = 0
            Thickness = 0
            R1 = 0
            R2 = 0
            MM = 0
        End Sub

        ''' <summary>
        ''' MM is not assigned and keeps the Integer default 0, the same result as the parameterless
        ''' constructor. ParaTT goes into Thickness, and the Single to Double widening behaves as in
        ''' RolCxStructure, so 0.1 is stored as about 0.100000001490116.
        ''' </summary>
        Public Sub New(ByVal ParaAA As Integer, ByVal ParaBB As Integer, ByVal ParaTT As Single, ByVal ParaR1 As Single, ByVal ParaR2 As Single)
            KEI = "L"
            AA = ParaAA
            BB = ParaBB
            Thickness = ParaTT
            R1 = ParaR1
            R2 = ParaR2
        End Sub

        ''' <summary>
        ''' Deep copy of one row, including KEI.
        ''' </summary>
        Public Function Clone() As FileFormat.RolLxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RolLxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当別日付_管理関連
    <Serializable()> _
    Public Class MateFcCtrlxStructure

        Public TblID As Integer '*設定値=1
        Public TableName As String '*設定値=""
        Public UseFlag As String '無効時は強制的に外す
        ''' <summary>
        ''' A single record, not an array, unlike MateTKStd in MateTkCtrlxStructure.
        ''' </summary>
        Public MateFC As MATESTDxStructure '*設定値=1,

        ''' <summary>
        ''' MateFC is created here, so it is never Nothing on a new object.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            MateFC = New MATESTDxStructure
        End Sub

        ''' <summary>
        ''' Copies MateFC too. This succeeds only if MATESTDxStructure is serializable, since
        ''' BinaryFormatter walks every referenced object.
        ''' </summary>
        Public Function Clone() As FileFormat.MateFcCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.MateFcCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当別日付_数量関連
    <Serializable()> _
    Public Class MateTkCtrlxStructure

        Public TblID As Integer '*設定値=1
        Public TableName As String '*設定値=""
        Public UseFlag As String '無効時は強制的に外す
        ''' <summary>
        ''' Array form that starts with one default MATETKSTDxStructure at index 0.
        ''' </summary>
        Public MateTKStd() As MATETKSTDxStructure '*設定値=,

        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ReDim MateTKStd(0)
            MateTKStd(0) = New MATETKSTDxStructure
        End Sub

        ''' <summary>
        ''' Copies each MATETKSTDxStructure row; the same serializability requirement applies to
        ''' that type.
        ''' </summary>
        Public Function Clone() As FileFormat.MateTkCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.MateTkCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鉄筋メーカー)
    <Serializable()> _
    Public Class RebarL1L2CtrlxStructure

        Public TblID As Integer '*設定値=1,
        Public TableName As String '*設定値="",
        Public UseFlag As String '無効時は強制的に外す
        Public La2010 As Integer '*設定値=0,
        Public TblRebarL1L2() As RebarL1L2xStructure '*設定値=,

        ''' <summary>
        ''' La2010 starts at 0. TblRebarL1L2 gets one row whose own constructor fills its nested
        ''' BarMate and L123 arrays.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            La2010 = 0
            ReDim TblRebarL1L2(0)
            TblRebarL1L2(0) = New RebarL1L2xStructure
        End Sub

        ''' <summary>
        ''' The copy reaches three levels: this record, each RebarL1L2xStructure row, and their
        ''' BarMate and L123 arrays. No array is shared with the original.
        ''' </summary>
        Public Function Clone() As FileFormat.RebarL1L2CtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RebarL1L2CtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可(鉄筋メーカー)
    <Serializable()> _
    Public Class RebarL1L2xStructure

        '1~5:
        Public Fc1 As Double
        Public Fc2 As Double
        ''' <summary>
        ''' String array whose element 0 is still Nothing after construction. Code that joins, trims
        ''' or measures every element must handle that slot.
        ''' </summary>
        Public BarMate() As String '*設定値=,,
        ''' <summary>
        ''' Two entries at index 0 and 1, both constructed by the constructor.
        ''' </summary>
        Public L123() As L123xStructure


        ''' <summary>
        ''' The ReDim on L123 comes before its element assignments. Indexing the field first would
        ''' throw, because an array field starts as Nothing.
        ''' </summary>
        Public Sub New()
            ReDim L123(1)
            Fc1 = 0
            Fc2 = 0
            ' Upper bound 5 yields six elements, each Nothing in a fresh String array. The
            ' explicit assignments below are what turn slots 1 to 5 into empty strings.
            ReDim BarMate(5)
            BarMate(1) = ""
            BarMate(2) = ""
            BarMate(3) = ""
            BarMate(4) = ""
            BarMate(5) = ""
            L123(0) = New L123xStructure
            L123(1) = New L123xStructure
        End Sub

        ''' <summary>
        ''' Copies Fc1, Fc2, all six BarMate slots (the Nothing at index 0 stays Nothing) and both
        ''' L123 entries.
        ''' </summary>
        Public Function Clone() As FileFormat.RebarL1L2xStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.RebarL1L2xStructure)
            End Using
        End Function

        '書式設定外部変数の構造体
        <Serializable()> _
        Public Class L123xStructure

            ''' <summary>
            ''' The Serializable attribute on this nested class is what lets
            ''' RebarL1L2xStructure.Clone copy the L123 array.
            ''' </summary>
            Public L1 As Integer '*設定値=0,
            Public L2 As Integer '*設定値=0,
            Public L3B As Integer '*設定値=0,
            Public L3Sd As Integer '*設定値=0,
            Public L3Sm As Double '*設定値=0,
            Public L2V As Integer '*設定値=0,
            Public L3Vd As Integer '*設定値=0,
            Public L3Vm As Double '*設定値=0,

            ''' <summary>
            ''' All eight values start at 0. L3Sm and L3Vm are the only Double fields; the others
            ''' are Integer.
            ''' </summary>
            Public Sub New()
                L1 = 0
                L2 = 0
                L3B = 0
                L3Sd = 0
                L3Sm = 0
                L2V = 0
                L3Vd = 0
                L3Vm = 0
            End Sub

        End Class

    End Class

    '書式設定画面該当不可_鋼材関連_CGコード
    <Serializable()> _
    Public Class TkPlateCtrlxStructure

        Public TblID As Integer '*設定値=1
        Public TableName As String '*設定値=""
        Public UseFlag As String '無効時は強制的に外す
        Public TblTkPlate() As TkPlatexStructure

        ''' <summary>
        ''' Empty id, name and flag, with one all-zero TkPlatexStructure row.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            ReDim TblTkPlate(0)
            TblTkPlate(0) = New TkPlatexStructure
        End Sub

        ''' <summary>
        ''' Copies the record with every TkPlatexStructure row in TblTkPlate.
        ''' </summary>
        Public Function Clone() As FileFormat.TkPlateCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.TkPlateCtrlxStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可_鋼材関連_厚鋼板
    <Serializable()> _
    Public Class TkPlatexStructure

        Public Designation As Double '*設定値=0,
        Public R1 As Double '*設定値=0,
        Public Width As Double '*設定値=0,
        Public C As Double '*設定値=0,
        Public Thickness As Double '*設定値=0,
        Public SL As Double '*設定値=0,
        Public SNL As Double '*設定値=0,
        Public TL As Double '*設定値=0,
        Public TNL As Double '*設定値=0,

        ''' <summary>
        ''' All nine fields, including Designation, are Double and start at zero.
        ''' </summary>
        Public Sub New()
            Designation = 0
            R1 = 0
            Width = 0
            C = 0
            Thickness = 0
            SL = 0
            SNL = 0
            TL = 0
            TNL = 0
        End Sub

        ''' <summary>
        ''' All fields are Doubles, so the copy equals a memberwise copy.
        ''' </summary>
        Public Function Clone() As FileFormat.TkPlatexStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.TkPlatexStructure)
            End Using
        End Function

    End Class

    '書式設定画面該当不可_鋼材関連_CG400490520
    <Serializable()> _
    Public Class CG400490520xStructure

        Public HH As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public TW As Double '*設定値=0,
        Public TF As Double '*設定値=0,
        Public BoltK As Integer '*設定値=0,
        Public Nf As Integer '*設定値=0,
        Public Mf As Integer '*設定値=0,
        Public g1 As Double '*設定値=0,
        Public g2 As Double '*設定値=0,
        Public OA As Double '*設定値=0,
        Public OL As Double '*設定値=0,
        Public IA As Double '*設定値=0,
        Public IH As Double '*設定値=0,
        Public mW As Integer '*設定値=0,
        Public nW As Integer '*設定値=0,
        Public Pc As Double '*設定値=0,
        Public WA As Double '*設定値=0,
        Public WH As Double '*設定値=0,
        Public WL As Double '*設定値=0,
        Public FK As Double '*設定値=0,
        Public WK As Double '*設定値=0,

        ''' <summary>
        ''' All numeric fields start at zero. BoltK, Nf, Mf, mW and nW are Integer; the rest are
        ''' Double.
        ''' </summary>
        Public Sub New()
            HH = 0
            BB = 0
            TW = 0
            TF = 0
            BoltK = 0
            Nf = 0
            Mf = 0
            g1 = 0
            g2 = 0
            OA = 0
            OL = 0
            IA = 0
            IH = 0
            mW = 0
            nW = 0
            Pc = 0
            WA = 0
            WH = 0
            WL = 0
            FK = 0
            WK = 0
        End Sub

        ''' <summary>
        ''' Arguments map by position, and the fifth, vM, is stored in BoltK. The Integer parameters
        ''' are vM, vNf, vMf, vmW and vnW. With Option Strict off, a Double passed to one of them is
        ''' rounded half to even, so 2.5 becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Public Sub New(ByVal vHH As Double, ByVal vBB As Double, ByVal vTW As Double, _
                       ByVal vTF As Double, ByVal vM As Integer, ByVal vNf As Integer, _
                       ByVal vMf As Integer, ByVal vg1 As Double, ByVal vg2 As Double, _
                       ByVal vOA As Double, ByVal vOL As Double, ByVal vIA As Double, _
                       ByVal vIH As Double, ByVal vmW As Integer, ByVal vnW As Integer, _
                       ByVal vPc As Double, ByVal vWA As Double, ByVal vWH As Double, _
                       ByVal vWL As Double, ByVal vFK As Double, ByVal vWK As Double)

            HH = vHH
            BB = vBB
            TW = vTW
            TF = vTF
            BoltK = vM
            Nf = vNf
            Mf = vMf
            g1 = vg1
            g2 = vg2
            OA = vOA
            OL = vOL
            IA = vIA
            IH = vIH
            mW = vmW
            nW = vnW
            Pc = vPc
            WA = vWA
            WH = vWH
            WL = vWL
            FK = vFK
            WK = vWK

        End Sub

        ''' <summary>
        ''' Only value-type fields, so this gives the same values as a memberwise copy.
        ''' </summary>
        Public Function Clone() As FileFormat.CG400490520xStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.CG400490520xStructure)
            End Using
        End Function

    End Class

    '採用鉄筋L
    <Serializable()> _
    Public Class BarLAxStructure

        '1~5:
        Public Fc1 As Double
        Public Fc2 As Double
        ''' <summary>
        ''' Same six-slot layout as RebarL1L2xStructure.BarMate, with index 0 left as Nothing.
        ''' </summary>
        Public BarMate() As String
        Public La As Integer

        ''' <summary>
        ''' Compared with RebarL1L2xStructure, this holds a single Integer La instead of the L123
        ''' array. All values start at zero or an empty string, except BarMate(0).
        ''' </summary>
        Public Sub New()
            Fc1 = 0
            Fc2 = 0
            ReDim BarMate(5)
            BarMate(1) = ""
            BarMate(2) = ""
            BarMate(3) = ""
            BarMate(4) = ""
            BarMate(5) = ""
            La = 0
        End Sub

        ''' <summary>
        ''' Copies the BarMate array as a new array, so edits to its slots stay on the copy.
        ''' </summary>
        Public Function Clone() As FileFormat.BarLAxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.BarLAxStructure)
            End Using
        End Function

    End Class

    'Y鋼材_ＨＹ鋼材
    <Serializable()> _
    Public Class HYsteelxStructure

        Public KEI As String '*設定値="",
        Public HH As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public TW As Double '*設定値=0,
        Public TF As Double '*設定値=0,
        Public RR As Double '*設定値=0,

        ''' <summary>
        ''' Empty KEI and zero Doubles. Unlike RolHxStructure, there is no MM field.
        ''' </summary>
        Public Sub New()
            KEI = ""
            HH = 0
            BB = 0
            TW = 0
            TF = 0
            RR = 0
        End Sub

        ''' <summary>
        ''' Deep copy of one row.
        ''' </summary>
        Public Function Clone() As FileFormat.HYsteelxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.HYsteelxStructure)
            End Using
        End Function

    End Class

    'Y鋼材_細幅
    <Serializable()> _
    Public Class SHsteelxStructure

        Public KEI As String '*設定値="",
        Public HH As Double '*設定値=0,
        Public BB As Double '*設定値=0,
        Public TW As Double '*設定値=0,
        Public TF As Double '*設定値=0,
        Public RR As Double '*設定値=0,

        ''' <summary>
        ''' Same fields and defaults as HYsteelxStructure. It is a separate type, so rows are not
        ''' interchangeable between the two.
        ''' </summary>
        Public Sub New()
            KEI = ""
            HH = 0
            BB = 0
            TW = 0
            TF = 0
            RR = 0
        End Sub

        ''' <summary>
        ''' Deep copy of one row.
        ''' </summary>
        Public Function Clone() As FileFormat.SHsteelxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.SHsteelxStructure)
            End Using
        End Function

    End Class

    '拾い集計文字管理
    <Serializable()> _
    Public Class EstMojiCtrlxStructure

        Public TblID As Integer '*設定値=,
        Public TableName As String '*設定値=，
        Public UseFlag As String '無効時は強制的に外す
        Public Moji As EstMojixStructure

        ''' <summary>
        ''' Moji is built with the parameterless EstMojixStructure constructor, so its
        ''' HoopStpSizeRatio starts at 90.
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            Moji = New EstMojixStructure
        End Sub

        ''' <summary>
        ''' Id, name and flag come from the arguments. Moji still uses the parameterless
        ''' constructor, giving an empty FontName and ratio 90, not the 100 that the font-name
        ''' constructor would set.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String)
            TblID = no
            TableName = TblName
            UseFlag = use
            Moji = New EstMojixStructure
        End Sub

        ''' <summary>
        ''' Copies Moji too, so text heights can be changed on the copy alone.
        ''' </summary>
        Public Function Clone() As FileFormat.EstMojiCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.EstMojiCtrlxStructure)
            End Using
        End Function

    End Class

    '拾い集計文字管理
    <Serializable()> _
    Public Class EstMojixStructure

        Public FontName As String '*設定値="",
        Public MHTitle As Double '*設定値=4.0,
        Public MHScale As Double '*設定値=3.5,
        Public MHKai As Double '*設定値=3.0,
        Public MHFugo As Double '*設定値=3.0,
        Public MHSunpo As Double '*設定値=3.0,
        Public MHItem As Double '*設定値=3.0,
        Public MHValue As Double '*設定値=3.0,

        ''' <summary>
        ''' Has no setting note; the two constructors start it at different values, 90 and 100.
        ''' </summary>
        Public HoopStpSizeRatio As Double
        Public HoopStpMarkType As Integer

        ''' <summary>
        ''' Only FontName and HoopStpSizeRatio differ from the font-name constructor; every height
        ''' value is the same.
        ''' </summary>
        Public Sub New()
            FontName = ""
            MHTitle = 4.0
            MHScale = 3.5
            MHKai = 3.0
            MHFugo = 3.0
            MHSunpo = 3.0
            MHItem = 3.0
            MHValue = 3.0
            HoopStpSizeRatio = 90.0
            HoopStpMarkType = 1
        End Sub

        ''' <summary>
        ''' With a font name supplied, HoopStpSizeRatio starts at 100 instead of 90. The choice of
        ''' constructor therefore changes that field while all heights match.
        ''' </summary>
        Public Sub New(ByVal FntName As String)
            FontName = FntName
            MHTitle = 4.0
            MHScale = 3.5
            MHKai = 3.0
            MHFugo = 3.0
            MHSunpo = 3.0
            MHItem = 3.0
            MHValue = 3.0
            HoopStpSizeRatio = 100.0
            HoopStpMarkType = 1
        End Sub

        ''' <summary>
        ''' Copies the font name, the heights and both hoop settings.
        ''' </summary>
        Public Function Clone() As FileFormat.EstMojixStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.EstMojixStructure)
            End Using
        End Function

    End Class

    '拾い集計Tマーク画面定義
    <Serializable()> _
    Public Class EstTmarkCtrlxStructure

        Public TblID As Integer '*設定値=27
        Public TableName As String '*設定値="Tマーク管理"
        Public UseFlag As String '無効時は強制的に外す
        ''' <summary>
        ''' Starts at 0 in both constructors; no other class in this file carries a version field.
        ''' </summary>
        Public TableVersion As Integer
        Public Diameter() As EstTmarkxStructure

        ''' <summary>
        ''' UseFlag starts empty here, while the other constructor defaults it to "0".
        ''' </summary>
        Public Sub New()
            TblID = 0
            TableName = ""
            UseFlag = ""
            TableVersion = 0

            ' One default EstTmarkxStructure, which itself carries one line and one circle.
            ReDim Diameter(0)
            Diameter(0) = New EstTmarkxStructure
        End Sub

        ''' <summary>
        ''' TableVersion is not assigned here and keeps the Integer default 0, the same as the
        ''' parameterless constructor. Diameter gets one default entry. A table given without a use
        ''' flag gets "0", not in use.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal TblName As String, Optional ByVal use As String = "0")
            TblID = no
            TableName = TblName
            UseFlag = use

            ReDim Diameter(0)
            Diameter(0) = New EstTmarkxStructure
        End Sub

        ''' <summary>
        ''' Copies every Diameter entry with its Line and Circle arrays. This relies on
        ''' EstTmarkCirclexStructure being serializable, which its attribute provides.
        ''' </summary>
        Public Function Clone() As FileFormat.EstTmarkCtrlxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.EstTmarkCtrlxStructure)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' One T-mark entry: a KEI key, drawing size and offset, plus arrays of line segments and
    ''' circular arcs.
    ''' </summary>
    <Serializable()> _
    Public Class EstTmarkxStructure

        Public KEI As String   '*設定値="",  '径
        Public DrawSize As Double '*設定値=1.0,  '描画サイズ（mm）
        Public MarkOffset As Double    '*設定値=0.0, '印字ずらし量
        ''' <summary>
        ''' Line and Circle each start with one all-zero element, not empty. Code that walks every
        ''' element meets a zero-length segment and a zero-radius circle until those are replaced.
        ''' </summary>
        Public Line() As EstTmarkLinexStructure
        Public Circle() As EstTmarkCirclexStructure
        ''' <summary>
        ''' Set to 0 only by the parameterless constructor. The other two leave it at the Integer
        ''' default, which is also 0.
        ''' </summary>
        Public CornerRemove As Integer

        ''' <summary>
        ''' DrawSize defaults to 1.0, not 0, so a fresh mark has a nonzero size.
        ''' </summary>
        Public Sub New()
            KEI = ""
            DrawSize = 1.0
            MarkOffset = 0.0
            CornerRemove = 0
            ReDim Line(0)
            Line(0) = New EstTmarkLinexStructure
            ReDim Circle(0)
            Circle(0) = New EstTmarkCirclexStructure
        End Sub

        ''' <summary>
        ''' Gives the same result as the three-argument form called with Offset 0.0.
        ''' </summary>
        Public Sub New(ByVal Tkei As String, ByVal Size As Double)
            KEI = Tkei '径
            DrawSize = Size '描画サイズ（mm）
            MarkOffset = 0.0 '印字ずらし量
            ReDim Line(0)
            Line(0) = New EstTmarkLinexStructure
            ReDim Circle(0)
            Circle(0) = New EstTmarkCirclexStructure
        End Sub

        ''' <summary>
        ''' Stores Offset as given, with no range check; a negative value is kept as is.
        ''' </summary>
        Public Sub New(ByVal Tkei As String, ByVal Size As Double, ByVal Offset As Double)
            KEI = Tkei '径
            DrawSize = Size '描画サイズ（mm）
            MarkOffset = Offset '印字ずらし量
            ReDim Line(0)
            Line(0) = New EstTmarkLinexStructure
            ReDim Circle(0)
            Circle(0) = New EstTmarkCirclexStructure
        End Sub

        ''' <summary>
        ''' Copies KEI, the sizes and both geometry arrays, so replacing a line in the copy leaves
        ''' the original mark unchanged.
        ''' </summary>
        Public Function Clone() As FileFormat.EstTmarkxStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.EstTmarkxStructure)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' A straight segment from (Sx, Sy) to (Ex, Ey).
    ''' </summary>
    <Serializable()> _
    Public Class EstTmarkLinexStructure

        Public Sx As Double
        Public Sy As Double
        Public Ex As Double
        Public Ey As Double

        Public Sub New()
            Sx = 0.0
            Sy = 0.0
            Ex = 0.0
            Ey = 0.0
        End Sub

        ''' <summary>
        ''' Argument order is start x, start y, end x, end y. For example, New(0, 0, 1, 1) stores Sx
        ''' 0, Sy 0, Ex 1, Ey 1.
        ''' </summary>
        Public Sub New(ByVal xs As Double, ByVal ys As Double, ByVal xe As Double, ByVal ye As Double)
            Sx = xs
            Sy = ys
            Ex = xe
            Ey = ye
        End Sub

        ''' <summary>
        ''' Four Doubles only, so the copy equals a memberwise copy.
        ''' </summary>
        Public Function Clone() As FileFormat.EstTmarkLinexStructure
            Clone = Nothing
            Using MS As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(MS, Me)
                MS.Position = 0
                Clone = DirectCast(bf.Deserialize(MS), FileFormat.EstTmarkLinexStructure)
            End Using
        End Function

    End Class

    <Serializable()> _
    Partial Public Class EstTmarkCirclexStructure

        Public Cx As Double 'X座標
        Public Cy As Double 'Y座標
        Public Radius As Double '半径
        Public RotS As Double '回転開始角度(degree)
        Public RotE As Double '回転終了角度(degree)

        ''' <summary>
        ''' All zero: centre at the origin, zero radius, and start and end angles both 0 degrees.
        ''' </summary>
        Public Sub New()
            Cx = 0.0
            Cy = 0.0
            Radius = 0.0
            RotS = 0.0
            RotE = 0.0
        End Sub

    End Class

End Class
End Namespace
