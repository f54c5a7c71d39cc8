' Groups joint settings for seven member kinds (Column, Post, Wall, Girder, Beam, Slab, Kiso);
' each field is its own BARJOINTxSUB, created together with the structure.
Namespace GarroLor
Partial Public Class FileFormat

    ''' <summary>
    ''' 接合条件
    ''' </summary> 
    <Serializable()> _
    Partial Public Class BARJOINTxStructure
        Public Column As New BARJOINTxSUB
        Public Post As New BARJOINTxSUB
        Public Wall As New BARJOINTxSUB
        Public Girder As New BARJOINTxSUB
        Public Beam As New BARJOINTxSUB
        Public Slab As New BARJOINTxSUB
        Public Kiso As New BARJOINTxSUB

    End Class


End Class
End Namespace
