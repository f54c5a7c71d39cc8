' Holds editable table settings as a three-level tree: a category holds an array of table files,
' and each file holds an array of item definitions. Small records for CAD output layers,
' layer-table files and indicator entries sit alongside it. SetScadTableFileHead turns a table
' name into the .tbl file name that the file-level constructor stores in FileHead. Each level's
' Clone calls the Clone of the level below, so cloning a category copies every non-Nothing file
' and item instead of sharing them. All classes carry the Serializable attribute.
Imports System.ComponentModel
Imports Microsoft.SqlServer.Server

Namespace GarroLor
Partial Public Class SircadTool

#Region "つなぎTBL-----------------------------------------------------------------"
    ''' <summary>
    ''' Matching ignores the caller's case because the name is upper-cased first: "dw-michi" becomes
    ''' "DW-MICHI" and yields "DW-Michi.tbl". The first three results keep mixed case, while the
    ''' rest repeat the upper-cased name. A name with no Case, such as "XYZ", falls through to the
    ''' empty string, and a Nothing argument throws NullReferenceException at ToUpper.
    ''' </summary>
    Public Shared Function SetScadTableFileHead(FileName As String) As String
        ' Starting empty makes unmatched names return "" rather than Nothing.
        Dim FileHead As String = ""
        Select Case FileName.ToUpper
            Case "DW-MICHI"
                FileHead = "DW-Michi.tbl"
            Case "DW-MSLT"
                FileHead = "DW-Mslt.tbl"
            Case "DW-MROT"
                FileHead = "DW-Mrot.tbl"
            Case "KAKO-PR2"
                FileHead = "KAKO-PR2.tbl"
            Case "DW-CMN"
                FileHead = "DW-CMN.tbl"
            Case "DW-FUSE"
                FileHead = "DW-FUSE.tbl"
            Case "DW-HEIM"
                FileHead = "DW-HEIM.tbl"
            Case "DW-SHIN"
                FileHead = "DW-SHIN.tbl"
            Case "DW-JIKU"
                FileHead = "DW-JIKU.tbl"
            Case "DW-RKAK"
                FileHead = "DW-RKAK.tbl"
            Case "DW-SKAK"
                FileHead = "DW-SKAK.tbl"
            Case "DW-LSTF2"
                FileHead = "DW-LSTF2.tbl"
            Case "DW-LISTC"
                FileHead = "DW-LISTC.tbl"
            Case "DW-LISTG"
                FileHead = "DW-LISTG.tbl"
            Case "DW-LISTW"
                FileHead = "DW-LISTW.tbl"
            Case "DW-LSTOW"
                FileHead = "DW-LSTOW.tbl"
            Case "DW-LTKUI"
                FileHead = "DW-LTKUI.tbl"
            Case "DW-LISTB"
                FileHead = "DW-LISTB.tbl"
            Case "DW-LTPF2"
                FileHead = "DW-LTPF2.tbl"
            Case "DW-LTPC2"
                FileHead = "DW-LTPC2.tbl"
            Case "DW-LTPRG"
                FileHead = "DW-LTPRG.tbl"
            Case "DW-LTPRW"
                FileHead = "DW-LTPRW.tbl"
            Case "DW-LPROW"
                FileHead = "DW-LPROW.tbl"
            Case "DW-LRKUI"
                FileHead = "DW-LRKUI.tbl"
            Case "DW-LTPRB"
                FileHead = "DW-LTPRB.tbl"

            Case "DP-FUSE"
                FileHead = "DP-FUSE.tbl"
            Case "DP-JIKU"
                FileHead = "DP-JIKU.tbl"

            Case "DW-SSPAR"
                FileHead = "DW-SSPAR.tbl"
        End Select
        Return FileHead
    End Function


#End Region

#Region "テーブル入出力------------------"

#End Region

#Region "ライン-----------------------"
    <Serializable()>
    Public Class ScadTableEditableClass
        Public Bunrui As String
        ''' <summary>
        ''' Both constructors create a one-slot array whose single element is Nothing until a caller
        ''' fills or resizes it.
        ''' </summary>
        Public File() As ScadTableEditableFileClass
        Public Sub New()
            ReDim File(0)
            Bunrui = ""
        End Sub
        Sub New(BunruiText As String)
            ReDim File(0)
            Bunrui = BunruiText
        End Sub
        Public Function Clone() As ScadTableEditableClass
            ' MemberwiseClone copies Bunrui and the File reference, so the array is replaced below
            ' to keep the clone from sharing files with the original.
            Dim result As ScadTableEditableClass = DirectCast(MemberwiseClone(), ScadTableEditableClass)
            If File IsNot Nothing Then
                ' The new array has the same length as the source, and slots that are Nothing in
                ' the source stay Nothing here.
                result.File = New ScadTableEditableFileClass(File.Length - 1) {}
                For n As Integer = 0 To File.Length - 1
                    If File(n) IsNot Nothing Then result.File(n) = File(n).Clone()
                Next
            End If
            Return result
        End Function
    End Class
    <Serializable()>
    Public Class ScadTableEditableFileClass
        ''' <summary>
        ''' Only the two-argument constructor sets this field, so the parameterless one leaves it
        ''' Nothing, and an unknown name gives the empty string.
        ''' </summary>
        Public FileHead As String
        Public FileName As String
        Public Description As String
        Public EditableItem() As ScadTableEditableItemClass
        Public Sub New()
            ReDim EditableItem(0)
            FileName = ""
            Description = ""
        End Sub
        Sub New(FileText As String, Desc As String)
            FileHead = SetScadTableFileHead(FileText)
            ReDim EditableItem(0)
            FileName = FileText
            Description = Desc
        End Sub
        Public Function Clone() As ScadTableEditableFileClass
            ' As in the category Clone, the copied EditableItem reference is swapped for a new
            ' array of cloned items.
            Dim result As ScadTableEditableFileClass = DirectCast(MemberwiseClone(), ScadTableEditableFileClass)
            If EditableItem IsNot Nothing Then
                result.EditableItem = New ScadTableEditableItemClass(EditableItem.Length - 1) {}
                For n As Integer = 0 To EditableItem.Length - 1
                    If EditableItem(n) IsNot Nothing Then result.EditableItem(n) = EditableItem(n).Clone()
                Next
            End If
            Return result
        End Function
    End Class
    <Serializable()>
    Public Class ScadTableEditableItemClass
        Public Index As Integer
        Public Description As String
        Public ItemType As Integer = 0  '0:通常テキスト,1:整数テーブル,2:最大最小,3:最大最小実数
        Public TextLength As Integer
        Public Unit As String
        Public MinValue As Double
        Public MaxValue As Double
        Public ComboText() As String
        Public ComboValue() As Integer
        ''' <summary>
        ''' Index stays 0 and ItemType keeps its initializer value 0, so a default item acts as a
        ''' plain text item.
        ''' </summary>
        Public Sub New()
            Description = ""
            ReDim ComboText(0)
            ReDim ComboValue(0)
            Unit = ""
        End Sub
        ''' <summary>
        ''' For a type 0 item only the index and description are set, and TextLength, MinValue and
        ''' MaxValue keep their default 0.
        ''' </summary>
        Sub New(ItemIndex As Integer, ItemDescription As String)
            Index = ItemIndex
            Description = ItemDescription
            ItemType = 0
            ReDim ComboText(0)
            ReDim ComboValue(0)
            Unit = ""
        End Sub
        ''' <summary>
        ''' For a type 1 item TextLength is recorded, while Unit stays empty and the range fields
        ''' stay 0.
        ''' </summary>
        Sub New(ItemIndex As Integer, ItemDescription As String, ItemTextLength As Integer)
            Index = ItemIndex
            Description = ItemDescription
            ItemType = 1
            Unit = ""
            TextLength = ItemTextLength
            ReDim ComboText(0)
            ReDim ComboValue(0)
        End Sub
        Sub New(ItemIndex As Integer, ItemDescription As String, ValueMin As Double, ValueMax As Double, Optional UnitText As String = "", Optional DecimalFlag As Boolean = False)
            Index = ItemIndex
            Description = ItemDescription
            ItemType = 2
            ' DecimalFlag turns range type 2 into 3, so (5, "x", 0.0, 10.0, "mm", True) gives
            ' ItemType 3 with MinValue 0 and MaxValue 10. No check is made that ValueMin is below
            ' ValueMax.
            If DecimalFlag Then ItemType = 3 '実数の場合
            Unit = UnitText
            MinValue = ValueMin
            MaxValue = ValueMax
            ReDim ComboText(0)
            ReDim ComboValue(0)
        End Sub
        Sub New(ItemIndex As Integer, ItemDescription As String, ItemText() As String, ItemValue() As Integer)
            Index = ItemIndex
            Description = ItemDescription
            ' Type 4 stores the caller's ComboText and ComboValue arrays by reference, so later
            ' changes by the caller show up in this item until it is cloned. No check is made that
            ' the two arrays have the same length.
            ItemType = 4
            Unit = ""
            ComboText = ItemText
            ComboValue = ItemValue
        End Sub
        Public Function Clone() As ScadTableEditableItemClass
            Dim result As ScadTableEditableItemClass = DirectCast(MemberwiseClone(), ScadTableEditableItemClass)
            ' Array.Clone is shallow, which is enough here because String is immutable and Integer
            ' is a value type.
            If ComboText IsNot Nothing Then result.ComboText = DirectCast(ComboText.Clone(), String())
            If ComboValue IsNot Nothing Then result.ComboValue = DirectCast(ComboValue.Clone(), Integer())
            Return result
        End Function
    End Class

    <Serializable()>
    Public Class ScadTableData
        Public Dat As New List(Of String)
        Public Function Clone() As ScadTableData
            Dim result As ScadTableData = DirectCast(MemberwiseClone(), ScadTableData)
            ' The new list holds the same strings, so adding or removing lines in the clone leaves
            ' the original's Dat unchanged.
            If Dat IsNot Nothing Then result.Dat = New List(Of String)(Dat)
            Return result
        End Function
    End Class
#End Region

    <Serializable()>
    Public Class OutputLayerCAD
        Public ID As Integer = 0
        Public DataType As String = ""
        Public DataKind As String = ""
        Public Attribute As String = ""
        Public LayerName As String = ""
        Public GroupName As String = ""
        Public ColorNo As Integer = 0
        Public LineNo As Integer = 3
        Public Function Clone() As OutputLayerCAD
            ' A memberwise copy is a full copy here because every field is an Integer or an
            ' immutable String.
            Return DirectCast(MemberwiseClone(), OutputLayerCAD)
        End Function
    End Class

    ''' <summary>
    ''' Unlike the other records this class has no Clone, so assigning it to another variable shares
    ''' the same instance.
    ''' </summary>
    <Serializable()>
    Public Class ReadLayerTable
        Public UseFlag As Boolean = False
        Public FileName As String = ""
        Public FilePath As String = ""
    End Class

    <Serializable>
    Public Class IndicatorRecord
        ''' <summary>
        ''' Friend fields are reachable only from code in the same assembly. Enabled is held as a
        ''' string, not a Boolean.
        ''' </summary>
        Friend Enabled As String = ""
        Friend Title As String = ""
        Friend Note As String = ""
        Friend Order As Integer
    End Class
End Class
End Namespace
