' Holds the private data records that BlockBuilder uses for bar blocks, bar elements, groups of
' start and end points, record index lists and start/end extents. Each class is a bag of public
' fields. Its constructor leaves every array allocated with one slot, so callers can index slot 0
' or use ReDim Preserve without a Nothing check. Each Clone makes an independent deep copy by
' writing the whole object graph to an in-memory binary stream and reading it back, so arrays and
' Point3D objects in the copy are not shared with the original.
Imports System.Windows.Forms
Imports SCLib
Imports SCLib.SCConst
Imports GarroLor.CoordTool
Imports GarroLor.StrucInfo
Imports System.IO
Imports System.Math

Namespace App.Geometry
Partial Module BlockBuilder
    ''' <summary>
    ''' Clone depends on this attribute. If it is removed, or a field of a non-serializable type is
    ''' added, Serialize throws SerializationException at run time, not at compile time.
    ''' </summary>
    <Serializable()> _
    Private Class BarBlock
        Public ID As Integer
        Public TypeName As String
        Public TkeiMark As String
        Public Nblock As Integer
        Public Pattern As String
        Public Lengths() As Double
        Public Angles() As Double
        Public Fugo() As String
        Public ToriX() As Integer
        Public ToriY() As Integer
        Public ToriZ() As Integer
        Public Torio() As Integer
        Public TotalL As Double
        Public NUM As Integer
        Public Tugite As Integer
        Public BarMat As String
        ''' <summary>
        ''' Declaring upper bound 1 gives SetTKEI and SetMat two slots, indexes 0 and 1, from the
        ''' start. The constructor sets both slots to empty strings.
        ''' </summary>
        Public SetTKEI(1) As String
        Public SetMat(1) As String
        Public Layer As String
        Public HaiIndex As Integer
        Public LayerX As Integer
        Public LayerY As Integer
        Public LayerZ As Integer
        Public LayerHeight As Integer

        Public Sub New()
            ID = 0
            TypeName = ""
            TkeiMark = ""
            Nblock = 0
            Pattern = ""
            ' ReDim to upper bound 0 yields a one-element array, so after construction
            ' Lengths.Length is 1 and UBound(Lengths) is 0, not an empty array.
            ReDim Lengths(0)
            Lengths(0) = 0.0#
            ReDim Angles(0)
            Angles(0) = 0.0#
            ReDim Fugo(0)
            Fugo(0) = ""
            ReDim ToriX(0)
            ToriX(0) = 0
            ReDim ToriY(0)
            ToriY(0) = 0
            ReDim ToriZ(0)
            ToriZ(0) = 0
            ReDim Torio(0)
            Torio(0) = 0
            TotalL = 0.0#
            NUM = 0
            Tugite = 0
            BarMat = ""
            SetTKEI(0) = ""
            SetTKEI(1) = ""
            SetMat(0) = ""
            SetMat(1) = ""
            Layer = ""
            HaiIndex = 0
            LayerX = 0
            LayerY = 0
            LayerZ = 0
            LayerHeight = 0
        End Sub

        '自身を複製するためのクローンメソッド
        Public Function Clone() As BarBlock
            Dim copy As BarBlock
            ' Using disposes the stream once the copy has been read back. The copy holds no
            ' reference to the stream.
            Using stream As New MemoryStream()
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, Me)
                ' Serialize leaves the position at the end of the written bytes. Without
                ' rewinding, Deserialize would start reading at the end and throw.
                stream.Position = 0
                ' The cast succeeds because the graph was written from Me, whose runtime type is
                ' BarBlock.
                copy = DirectCast(formatter.Deserialize(stream), BarBlock)
            End Using
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' Because Clone serializes every field, the Point3D values in Vertex and the point arrays must
    ''' themselves be serializable for a clone to succeed.
    ''' </summary>
    <Serializable()> _
    Private Class BarElement
        Public BlockID As Integer
        Public ID As Integer
        Public TypeName As String
        Public TkeiMark As String
        Public Nblock As Integer
        Public Vertex As Point3D
        Public StartPoints() As Point3D
        Public EndPoints() As Point3D
        Public MidPoints() As Point3D
        Public Angles() As Double
        Public Fugo() As String
        Public TORIX() As Integer
        Public TORIY() As Integer
        Public ToriZ() As Integer
        Public Torio() As Integer
        Public End1() As Integer
        Public End2() As Integer
        Public Tugite As Integer
        Public Pos As Integer
        Public BarMat As String
        Public SetTKEI(1) As String
        Public SetMat(1) As String
        Public Place As Integer
        Public TmpKEI() As Integer
        Public Layer As String
        Public HaiIndex As Integer
        Public LayerX As Integer
        Public LayerY As Integer
        Public LayerZ As Integer
        Public LayerHeight As Integer

        Public Sub New()
            BlockID = 0
            ID = 0
            TypeName = ""
            TkeiMark = ""
            Nblock = 0
            Vertex = New Point3D
            ' Each point array gets a real Point3D in slot 0, so slot 0 can be dereferenced right
            ' after construction.
            ReDim StartPoints(0)
            StartPoints(0) = New Point3D
            ReDim EndPoints(0)
            EndPoints(0) = New Point3D
            ReDim MidPoints(0)
            MidPoints(0) = New Point3D
            ReDim Angles(0)
            ' Unlike in BarBlock, these arrays are only resized and slot 0 keeps its type default.
            ' That default is 0 for Angles and the Integer arrays, and Nothing for Fugo rather
            ' than an empty string.
            ReDim Fugo(0)
            ReDim TORIX(0)
            ReDim TORIY(0)
            ReDim ToriZ(0)
            ReDim Torio(0)
            ReDim End1(0)
            ReDim End2(0)
            Tugite = 0
            Pos = 0
            BarMat = ""
            SetTKEI(0) = ""
            SetTKEI(1) = ""
            SetMat(0) = ""
            SetMat(1) = ""
            Place = 0
            ReDim TmpKEI(0)
            Layer = ""
            HaiIndex = 0
            LayerX = 0
            LayerY = 0
            LayerZ = 0
            LayerHeight = 0
        End Sub

        '自身を複製するためのクローンメソッド
        Public Function Clone() As BarElement
            Dim copy As BarElement
            Using stream As New MemoryStream()
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, Me)
                stream.Position = 0
                copy = DirectCast(formatter.Deserialize(stream), BarElement)
            End Using
            Return copy
        End Function
    End Class

    <Serializable()> _
    Private Class BarGroup
        Public ID As Integer
        Public Nblock As Integer
        Public StartPoints() As Point3D
        Public EndPoints() As Point3D
        Public ToriZ() As Integer

        Public Sub New()
            ID = 0
            Nblock = 0
            ' Here slot 0 of StartPoints and EndPoints stays Nothing, unlike in BarElement, so a
            ' caller must assign a Point3D before dereferencing it.
            ReDim StartPoints(0)
            ReDim EndPoints(0)
            ReDim ToriZ(0)
        End Sub

        '自身を複製するためのクローンメソッド
        Public Function Clone() As BarGroup
            ' Because the copy is deep, the cloned StartPoints, EndPoints and ToriZ are new
            ' arrays, and writing to one of them does not change the original group.
            Dim copy As BarGroup
            Using stream As New MemoryStream()
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, Me)
                stream.Position = 0
                copy = DirectCast(formatter.Deserialize(stream), BarGroup)
            End Using
            Return copy
        End Function
    End Class

    <Serializable()> _
    Private Class BarRecord
        Public PolyRec As Integer
        Public RecN As Integer
        Public Rec() As Integer
        Public Layers() As String
        Public HaiRec() As Integer
        Public States() As String
        Public Staind() As Integer

        ''' <summary>
        ''' PolyRec and RecN start at zero and each array starts with one default slot. No code in
        ''' this class keeps RecN in step with the array lengths, so callers must resize the arrays
        ''' themselves.
        ''' </summary>
        Public Sub New()
            PolyRec = 0
            RecN = 0
            ReDim Rec(0)
            Rec(0) = 0
            ReDim Layers(0)
            Layers(0) = ""
            ReDim HaiRec(0)
            HaiRec(0) = 0
            ReDim States(0)
            States(0) = ""
            ReDim Staind(0)
            Staind(0) = 0
        End Sub

        '自身を複製するためのクローンメソッド
        Public Function Clone() As BarRecord
            Dim copy As BarRecord
            Using stream As New MemoryStream()
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, Me)
                stream.Position = 0
                copy = DirectCast(formatter.Deserialize(stream), BarRecord)
            End Using
            Return copy
        End Function
    End Class

    <Serializable()> _
    Private Class BarExtent
        Public Start As Point3D
        ''' <summary>
        ''' End is a reserved word in Visual Basic, so the field name needs brackets wherever it is
        ''' declared or accessed through Me.
        ''' </summary>
        Public [End] As Point3D

        ''' <summary>
        ''' Both points are created here, so Start and End are never Nothing on a fresh instance.
        ''' The clone receives its own two Point3D objects.
        ''' </summary>
        Public Sub New()
            Start = New Point3D
            [End] = New Point3D
        End Sub

        '自身を複製するためのクローンメソッド
        Public Function Clone() As BarExtent
            Dim copy As BarExtent
            Using stream As New MemoryStream()
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, Me)
                stream.Position = 0
                copy = DirectCast(formatter.Deserialize(stream), BarExtent)
            End Using
            Return copy
        End Function
    End Class
End Module
End Namespace
