' Declares serializable record classes, all nested in the partial FileFormat class, for layer
' tables, label and mark tables, live-load indices, live-load regions and beam load cases. Each
' class holds only public fields, which its constructors set to fixed defaults or to the values
' passed in. Each Clone makes a deep copy by writing the whole object graph through a
' BinaryFormatter into a MemoryStream and reading it back, so every field type it reaches must
' carry the Serializable attribute. The live-load and load-case classes record a TableVersion
' taken from a class-level value when they are constructed.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace GarroLor
Partial Public Class FileFormat


    ''' <summary>
    ''' Holds eleven label strings. Each one defaults to "D" followed by the number in its own field
    ''' name, so Text22 starts as "D22" and Text41 as "D41".
    ''' </summary>
    <Serializable()> Public Class ScadTekNamexStructure
        Public TblID As Integer
        Public Text10, Text13, Text16, Text19, Text22, Text25, Text29, Text32, Text35, Text38, Text41 As String

        Public Sub New()
            TblID = 0
            Text10 = "D10" : Text13 = "D13" : Text16 = "D16" : Text19 = "D19"
            Text22 = "D22" : Text25 = "D25" : Text29 = "D29" : Text32 = "D32"
            Text35 = "D35" : Text38 = "D38" : Text41 = "D41"
        End Sub

        ''' <summary>
        ''' Makes a deep copy by serializing this instance and deserializing it again, so the copy
        ''' shares no reference with the original. The same pattern is repeated in every Clone in
        ''' this file.
        ''' </summary>
        Public Function Clone() As ScadTekNamexStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ' The stream is left at its end after Serialize, so it must be rewound before
                ' reading. Without this, Deserialize would find no data and throw.
                ms.Position = 0
                ' Deserialize returns Object, which is converted to the declared return type
                ' implicitly. That conversion compiles only with Option Strict off.
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' A record of strings and integers with a left and a right kind/text pair. All strings start
    ''' empty and all integers start at zero.
    ''' </summary>
    <Serializable()> Public Class ScadSKouzaixStructure
        Public TblID As Integer
        Public SmarkSYM As String
        Public Kozai As String
        Public ListKindL As Integer
        Public ListTextL As String
        Public ListKindR As Integer
        Public ListTextR As String
        Public DrawKind As Integer
        Public DrawText As String
        Public TokkiFlag As Integer

        Public Sub New()
            TblID = 0
            SmarkSYM = "" : Kozai = ""
            ListKindL = 0 : ListTextL = "" : ListKindR = 0 : ListTextR = ""
            DrawKind = 0 : DrawText = "" : TokkiFlag = 0
        End Sub

        Public Function Clone() As ScadSKouzaixStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    <Serializable()> Public Class ScadTcornerxStructure
        Public TblID As Integer
        ''' <summary>
        ''' Forty-seven Double marks, numbered 01 to 47, stored as separate fields rather than an
        ''' array.
        ''' </summary>
        Public Mark01, Mark02, Mark03, Mark04, Mark05, Mark06, Mark07, Mark08, Mark09, Mark10,
            Mark11, Mark12, Mark13, Mark14, Mark15, Mark16, Mark17, Mark18, Mark19, Mark20,
            Mark21, Mark22, Mark23, Mark24, Mark25, Mark26, Mark27, Mark28, Mark29, Mark30,
            Mark31, Mark32, Mark33, Mark34, Mark35, Mark36, Mark37, Mark38, Mark39, Mark40,
            Mark41, Mark42, Mark43, Mark44, Mark45, Mark46, Mark47 As Double

        Public Sub New()
            ' Every mark starts at 1, not 0, so a freshly built table already holds 1 in all
            ' forty-seven slots.
            TblID = 0 : Mark01 = 1 : Mark02 = 1 : Mark03 = 1 : Mark04 = 1 : Mark05 = 1 : Mark06 = 1 : Mark07 = 1 : Mark08 = 1 : Mark09 = 1 : Mark10 = 1
            Mark11 = 1 : Mark12 = 1 : Mark13 = 1 : Mark14 = 1 : Mark15 = 1 : Mark16 = 1 : Mark17 = 1 : Mark18 = 1 : Mark19 = 1 : Mark20 = 1
            Mark21 = 1 : Mark22 = 1 : Mark23 = 1 : Mark24 = 1 : Mark25 = 1 : Mark26 = 1 : Mark27 = 1 : Mark28 = 1 : Mark29 = 1 : Mark30 = 1
            Mark31 = 1 : Mark32 = 1 : Mark33 = 1 : Mark34 = 1 : Mark35 = 1 : Mark36 = 1 : Mark37 = 1 : Mark38 = 1 : Mark39 = 1 : Mark40 = 1
            Mark41 = 1 : Mark42 = 1 : Mark43 = 1 : Mark44 = 1 : Mark45 = 1 : Mark46 = 1 : Mark47 = 1
        End Sub

        Public Function Clone() As ScadTcornerxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class


    <Serializable()> Public Class ScadLayerCtrlxStructure
        Public TblID As Integer
        Public TableNo As Integer
        Public TableName As String
        Public UseFlag As String
        Public CadType As Integer

        ''' <summary>
        ''' This array is serialized with its owner, so Clone also copies every ScadLayerxStructure
        ''' it holds.
        ''' </summary>
        Public Layer() As ScadLayerxStructure

        Public Sub New()
            TblID = 0
            TableNo = 0
            TableName = "" : UseFlag = "" : CadType = 0

            ' ReDim Layer(0) gives a one-slot array whose single element is Nothing, not an empty
            ' array. Code that reads Layer(0) before filling it gets Nothing.
            ReDim Layer(0)

        End Sub

        ''' <summary>
        ''' Copies the table number, name, use flag and CAD type from the arguments, while TblID
        ''' stays 0. The Layer array starts with the same single Nothing slot as in the
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New(No As Integer, TblName As String, UseFlg As String, UseCadType As Integer)
            TblID = 0
            TableNo = No
            TableName = TblName : UseFlag = UseFlg : CadType = UseCadType

            ReDim Layer(0)

        End Sub

        Public Function Clone() As ScadLayerCtrlxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' One layer row with an ID, three descriptive strings, a name, a line kind and a colour
    ''' number.
    ''' </summary>
    <Serializable()> Public Class ScadLayerxStructure
        Public TblID As Integer
        Public TableNo As Integer       'TableNo-CtrlID;greater than 0
        Public LayID As Integer         'CAD LayerID
        Public LayBui As String         'Äë°ÌÞ°
        Public LayKind As String        '²¸¿Ù
        Public LayAttrib As String      '°ÄØË¯Ä
        Public LayName As String        '²¸¿Ù·°Ìß
        Public LayLineKind As Integer   '¾²¸Ø¼Ý
        Public LayColorNo As Integer    '²Á°Ý®À

        Public Sub New()
            TblID = 0
            TableNo = 0
            LayID = 0
            LayBui = "" : LayKind = "" : LayAttrib = ""
            LayName = "" : LayLineKind = 0 : LayColorNo = 0
        End Sub

        ''' <summary>
        ''' This overload leaves TableNo at 0. Use the eight-argument overload when the row must
        ''' carry a table number.
        ''' </summary>
        Public Sub New(ID As Integer, Bui As String, Kind As String, Attrib As String,
                    LayerName As String, LineKind As Integer, ColorNo As Integer)
            TblID = 0
            TableNo = 0
            LayID = ID
            LayBui = Bui : LayKind = Kind : LayAttrib = Attrib
            LayName = LayerName : LayLineKind = LineKind : LayColorNo = ColorNo
        End Sub

        ''' <summary>
        ''' Same as the seven-argument overload, except that TableNo is taken from TblNo instead of
        ''' being left at 0.
        ''' </summary>
        Public Sub New(TblNo As Integer, ID As Integer, Bui As String,
                    Kind As String, Attrib As String, LayerName As String,
                    LineKind As Integer, ColorNo As Integer)

            TblID = 0
            TableNo = TblNo
            LayID = ID
            LayBui = Bui : LayKind = Kind : LayAttrib = Attrib
            LayName = LayerName : LayLineKind = LineKind : LayColorNo = ColorNo
        End Sub

        Public Function Clone() As ScadLayerxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' A reduced layer row with only a number, a name, a line kind and a colour. It has no TableNo,
    ''' so it is not tied to a control table.
    ''' </summary>
    <Serializable()> Public Class ScadLayZokuxStructure
        Public TblID As Integer
        Public LayNo As Integer         'CAD LayerID
        Public LayName As String        '²¸¿Ù·°Ìß
        Public LayLineKind As Integer   '¾²¸Ø¼Ý
        Public LayColorNo As Integer    '²Á°Ý®À

        Public Sub New()
            TblID = 0
            LayNo = 0
            LayName = "" : LayLineKind = 0 : LayColorNo = 0
        End Sub

        Public Sub New(No As Integer, LayerName As String,
                    LineKind As Integer, ColorNo As Integer)

            TblID = 0
            LayNo = No
            LayName = LayerName : LayLineKind = LineKind : LayColorNo = ColorNo
        End Sub

        Public Function Clone() As ScadLayZokuxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class


    ''' <summary>
    ''' Three Double line widths, all 0 by default. The second constructor takes them in the order
    ''' of the fields.
    ''' </summary>
    <Serializable()> Public Class ScadLineKindxStructure
        Public TblID As Integer
        Public LineHoso As Double       '¾²¸Ø¼Ý,ÍÞ°ÄÞ
        Public LineRegular As Double    '¾²¸Ø¼Ý,Ì×°À
        Public LineFuto As Double       '¾²¸Ø¼Ý,ÌÞÄ²

        Public Sub New()
            TblID = 0 : LineHoso = 0 : LineRegular = 0 : LineFuto = 0
        End Sub

        Public Sub New(HosoW As Double, RegW As Double, FutoW As Double)
            TblID = 0 : LineHoso = HosoW : LineRegular = RegW : LineFuto = FutoW
        End Sub

        Public Function Clone() As ScadLineKindxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' An edit record of two IDs, two strings, an index and a value string, all zero or empty by
    ''' default.
    ''' </summary>
    <Serializable()> Public Class ScadSakuzuEditxStructure
        Public TblID As Integer
        Public ID As Integer
        Public Bunrui As String
        Public FileTitle As String
        Public IndexNo As Integer
        Public ValueText As String

        Public Sub New()
            TblID = 0 : ID = 0 : Bunrui = "" : FileTitle = ""
            IndexNo = 0 : ValueText = ""
        End Sub

        Public Function Clone() As ScadSakuzuEditxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class
#Region "Live Loadﾃｰﾌﾞﾙ"
    '== Live Load ==
    '床用指標 / Live Load (slab)
    '梁用指標 / Live Load (beam)
    '骨組用指標 / Live Load (frame)
    '地震用指標 / Live Load (seismic)
    <Serializable()> Public Class LiveLoadSTAxStructure
        ''' <summary>
        ''' A symbol that keys this set of four live-load index values.
        ''' </summary>
        Public Fugo As String
        Public LiveLoadBeam As Double  '梁用指標
        Public LiveLoadSlab As Double  '床用指標
        Public LiveLoadFrame As Double '骨組用指標
        Public LiveLoadSeismic As Double  '地震用指標
        Public Comment As String   '文字列
        ''' <summary>
        ''' Because BinaryFormatter does not run constructors when it deserializes, an object read
        ''' back keeps the TableVersion it was saved with. A newly built object gets the current
        ''' value from the constructor instead.
        ''' </summary>
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更

        Public Sub New()
            Fugo = ""
            LiveLoadBeam = 0.0
            LiveLoadSlab = 0.0
            LiveLoadFrame = 0.0
            LiveLoadSeismic = 0.0
            Comment = ""
            ' New objects are stamped with the class-level LiveLoadSTAxTableVersion.
            TableVersion = LiveLoadSTAxTableVersion
        End Sub

        Public Function Clone() As LiveLoadSTAxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' A live-load region with its group and item IDs, a symbol, a list of corner points and an
    ''' up/down indicator.
    ''' </summary>
    <Serializable()> Public Class LiveLoadHAIxStructure
        Public GID As Integer
        Public HID As Integer
        Public Fugo As String   'NICK NAME
        Public Corner As Integer
        ''' <summary>
        ''' Corner is used as the upper bound of this array, so the array holds Corner + 1 points,
        ''' not Corner.
        ''' </summary>
        Public Point() As LiveLoadHAIPOINTxStructure
        Public UpDown As Integer
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更
        Public Sub New()
            GID = 0
            HID = 0
            Fugo = ""
            Corner = 0
            ' With Corner = 0 this gives one slot, which is filled on the next line. Unlike Layer
            ' in ScadLayerCtrlxStructure, this slot is never left as Nothing.
            ReDim Point(Corner)
            Point(Corner) = New LiveLoadHAIPOINTxStructure
            UpDown = 0
            TableVersion = LiveLoadHAIxTableVersion
        End Sub

        ''' <summary>
        ''' Builds ncorner + 1 points, each starting with NodeID 0 and a zero offset.
        ''' </summary>
        Public Sub New(ncorner As Integer)
            GID = 0
            HID = 0
            Fugo = ""
            Corner = ncorner
            ' For example, ncorner = 4 gives Point(0) to Point(4), which is five entries. A
            ' negative ncorner gives an empty array, and the loop below then does nothing.
            ReDim Point(Corner)
            ' Each slot gets its own new instance, so changing one point's offset never affects
            ' another point.
            For i = 0 To Corner
                Point(i) = New LiveLoadHAIPOINTxStructure
            Next
            UpDown = 0
            TableVersion = LiveLoadHAIxTableVersion
        End Sub

        Public Function Clone() As LiveLoadHAIxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function

        ''' <summary>
        ''' A corner point made of a node ID and an X/Y/Z offset. It has no Clone of its own and is
        ''' copied only when its parent LiveLoadHAIxStructure is cloned.
        ''' </summary>
        <Serializable()> Public Class LiveLoadHAIPOINTxStructure
            Public NodeID As Integer
            Public Offset As OffsetxStructure
            Public Sub New()
                NodeID = 0
                ' A fresh OffsetxStructure is created here so that Offset is never Nothing on a
                ' new point.
                Offset = New OffsetxStructure
            End Sub

            <Serializable()> Public Class OffsetxStructure
                Public X As Double
                Public Y As Double
                Public Z As Double

                Public Sub New()
                    X = 0.0
                    Y = 0.0
                    Z = 0.0
                End Sub

            End Class
        End Class
    End Class
#End Region

#Region "Loader"
    ''' <summary>
    ''' A point load: position L in metres and load P in kN, with a remark string.
    ''' </summary>
    <Serializable()> Public Class LoadCaseBeamPointxStructure
        Public L As Double 'm
        Public P As Double 'kN
        Public Comment As String '備考
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更

        Public Sub New()
            ' TableVersion comes from LoadCaseBeamPointxTableVersion, which works the same way as
            ' the version field on the live-load classes.
            L = 0.0 : P = 0.0 : Comment = "" : TableVersion = LoadCaseBeamPointxTableVersion
        End Sub

        Public Function Clone() As LoadCaseBeamPointxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A uniform line load, given as one intensity in kN/m with a remark string.
    ''' </summary>
    <Serializable()> Public Class LoadCaseBeamLinexStructure
        Public LoadIntensity As Double 'kN/m
        Public Comment As String '備考
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更

        Public Sub New()
            LoadIntensity = 0.0 : Comment = "" : TableVersion = LoadCaseBeamLinexTableVersion
        End Sub

        Public Function Clone() As LoadCaseBeamLinexStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A triangular load with two positions in metres, an angle in degrees and an intensity in
    ''' kN/m.
    ''' </summary>
    <Serializable()> Public Class LoadCaseBeamTrianglexStructure
        Public Ls As Double 'm
        Public Le As Double 'm
        Public A As Double 'deg
        Public W As Double 'kN/m
        Public Comment As String '備考
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更

        Public Sub New()
            ' All numbers start at 0, so a new triangle load has zero extent and zero intensity
            ' until it is filled in.
            Ls = 0.0 : Le = 0.0 : A = 0.0 : W = 0.0 : Comment = "" : TableVersion = LoadCaseBeamTrianglexTableVersion
        End Sub

        Public Function Clone() As LoadCaseBeamTrianglexStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Has the same field layout as the triangle load. Only the class and its version constant,
    ''' LoadCaseBeamTrapezoidxTableVersion, tell the two apart.
    ''' </summary>
    <Serializable()> Public Class LoadCaseBeamTrapezoidxStructure
        Public Ls As Double 'm
        Public Le As Double 'm
        Public A As Double 'deg
        Public W As Double 'kN/m
        Public Comment As String '備考
        Public TableVersion As Integer 'Versionごとにテーブル追加と変更

        Public Sub New()
            ' TableVersion comes from the trapezoid's own version constant, so its version can
            ' change independently of the triangle's.
            Ls = 0.0 : Le = 0.0 : A = 0.0 : W = 0.0 : Comment = "" : TableVersion = LoadCaseBeamTrapezoidxTableVersion
        End Sub

        Public Function Clone() As LoadCaseBeamTrapezoidxStructure
            Using ms = New MemoryStream
                Dim bin = New BinaryFormatter
                bin.Serialize(ms, Me)
                ms.Position = 0
                Return bin.Deserialize(ms)
            End Using
        End Function
    End Class

#End Region
End Class
End Namespace
