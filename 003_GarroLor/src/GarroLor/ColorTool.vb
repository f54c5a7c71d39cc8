Option Strict Off
Option Explicit On

Namespace GarroLor
''' <summary>
''' The line colours of the three ViewSet categories: 0 (AllViewArr) every line but the rebar, 1
''' (AllView3D) the 3D view, 2 (AllViewDraw) the plan drawing. Each array is 1-based with one row
''' per CadLineName line ID; slot 0 is a blank row.
''' </summary>
Public Class ColorTool
    Public Shared AllViewArr() As FileFormat.ViewSetxStructure
    Public Shared AllView3D() As FileFormat.ViewSetxStructure
    Public Shared AllViewDraw() As FileFormat.ViewSetxStructure

    ''' <summary>
    ''' Sets the three arrays to the defaults. With FromJob they are then read from the ViewSet
    ''' table of BasicTool.JobFile; a category holding no rows there, or a job file that does not
    ''' exist, keeps its defaults.
    ''' </summary>
    Public Shared Sub Init(ByVal FromJob As Boolean)
        AllViewArr = ViewDefArrInitial()
        AllView3D = ViewDef3DInitial()
        AllViewDraw = ViewDefDrawInitial()
        If Not FromJob OrElse Not System.IO.File.Exists(BasicTool.JobFile) Then Return

        Dim db As New Database(BasicTool.JobFile, "")
        Dim rows() As FileFormat.ViewSetxStructure = Nothing
        If db.ReadViewSet(0, rows) = 0 AndAlso UBound(rows) > 0 Then AllViewArr = rows
        If db.ReadViewSet(1, rows) = 0 AndAlso UBound(rows) > 0 Then AllView3D = rows
        If db.ReadViewSet(2, rows) = 0 AndAlso UBound(rows) > 0 Then AllViewDraw = rows
    End Sub

    Public Shared Function ViewDefArrInitial() As FileFormat.ViewSetxStructure()
        Return DefaultViewSet()
    End Function

    Public Shared Function ViewDef3DInitial() As FileFormat.ViewSetxStructure()
        Return DefaultViewSet()
    End Function

    Public Shared Function ViewDefDrawInitial() As FileFormat.ViewSetxStructure()
        Return DefaultViewSet()
    End Function

    ''' <summary>
    ''' One shown row per line ID: the background white, every line black and solid, except hidden
    ''' lines (名前が「隠線」で終わる), which are dashed, and faces (「面」), which are filled.
    ''' </summary>
    Private Shared Function DefaultViewSet() As FileFormat.ViewSetxStructure()
        If CadLineName.Items Is Nothing Then CadLineName.Initialize()
        Dim n As Integer = UBound(CadLineName.Items)
        Dim rows(n) As FileFormat.ViewSetxStructure
        rows(0) = New FileFormat.ViewSetxStructure
        For i As Integer = 1 To n
            Dim item As CadLineName.CadLineItem = CadLineName.Items(i)
            rows(i) = New FileFormat.ViewSetxStructure With {.LineID = item.ID, .OnOff = 1,
                .Color = If(item.ID = CadLineID.BGcolor, RGB(255, 255, 255), RGB(0, 0, 0)),
                .LineKind = If(item.Name.EndsWith("隠線"), 1, 0),
                .FillType = If(item.Name.EndsWith("面"), 1, 0)}
        Next
        Return rows
    End Function
End Class
End Namespace
