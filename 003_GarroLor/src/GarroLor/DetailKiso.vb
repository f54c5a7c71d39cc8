Option Strict Off
Option Explicit On

Namespace GarroLor
''' <summary>
''' Rebar details of a footing (FFFHAI polygon, LineID 2002, BzType 5) and of its piles (LineID
''' 2052, BzType 6). Each builder returns a 1-based array with the record in slot 1, or only the
''' empty slot 0 when the footing's FFFSTA record is missing. The bars sit in the record's Teks,
''' one group per bar kind from slot 1; each bar is a block, Ltype 0 a straight bar from
''' (X1, Y1, Z1) to (X2, Y2, Z2), Ltype 1 a hoop of radius R about (X3, Y3, Z3).
''' </summary>
Public Class DetailKiso
    ''' <summary>
    ''' Cover to the bar centres, the same fixed 70 mm the foundation column details use.
    ''' </summary>
    Private Const Cover As Double = 70

    ''' <summary>
    ''' The bottom (DKIN, groups 1 and 2) and top (UKIN, groups 3 and 4) mats: YNUM bars of YKEI
    ''' each way, spread evenly within the covers of the footing's plan box.
    ''' </summary>
    Friend Shared Function BuildKisoRecords(ByVal polygon As FileFormat.Polygon3DArrayxStructure, Optional ByVal DetailMatlNum As String = "") As FileFormat.Detail3DArrayxStructure()
        Dim sta As FileFormat.FFFSTAxStructure = FindFooting(polygon)
        If sta Is Nothing Then Return New FileFormat.Detail3DArrayxStructure(0) {}
        Dim px(0, 0), py(0, 0), pz(0, 0) As Double
        SetDataClass.SetPolygonPoint(polygon, px, py, pz)
        Dim lo() As Double = {Double.MaxValue, Double.MaxValue, Double.MaxValue}
        Dim hi() As Double = {Double.MinValue, Double.MinValue, Double.MinValue}
        For s As Integer = 1 To UBound(px, 1)
            For p As Integer = 1 To CInt(px(s, 0))
                lo(0) = Math.Min(lo(0), px(s, p)) : hi(0) = Math.Max(hi(0), px(s, p))
                lo(1) = Math.Min(lo(1), py(s, p)) : hi(1) = Math.Max(hi(1), py(s, p))
                lo(2) = Math.Min(lo(2), pz(s, p)) : hi(2) = Math.Max(hi(2), pz(s, p))
            Next
        Next
        If lo(0) > hi(0) Then Return New FileFormat.Detail3DArrayxStructure(0) {}

        Dim teks As New List(Of FileFormat.Detail3DKisoKuiSubxStructure)
        For m As Integer = 0 To 1
            Dim kin As FileFormat.FFFSTAxStructure.FFFSTAxTEKKIN = If(m = 0, sta.DKIN, sta.UKIN)
            Dim z As Double = If(m = 0, lo(2) + Cover, hi(2) - Cover)
            If kin Is Nothing OrElse kin.YNUM < 1 Then Continue For
            For axis As Integer = 0 To 1
                ' axis 0: bars along X, spread over Y; axis 1: bars along Y, spread over X.
                Dim across As Integer = 1 - axis
                Dim blocks As New List(Of FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock)
                For n As Integer = 0 To kin.YNUM - 1
                    Dim c As Double = Spread(lo(across) + Cover, hi(across) - Cover, n, kin.YNUM)
                    Dim a() As Double = {lo(0) + Cover, lo(1) + Cover}
                    Dim b() As Double = {hi(0) - Cover, hi(1) - Cover}
                    a(across) = c : b(across) = c
                    blocks.Add(New FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock With {
                        .BzType = 5, .Ltype = 0, .X1 = a(0), .Y1 = a(1), .Z1 = z, .X2 = b(0), .Y2 = b(1), .Z2 = z})
                Next
                teks.Add(BarGroup(5, 1 + m * 2 + axis, kin.YKEI, blocks))
            Next
        Next
        Return WrapRecord(5, polygon, sta.Fugo, teks)
    End Function

    ''' <summary>
    ''' For each pile of the footing, the KUISTA record of the footing's symbol gives the head half
    ''' (TKIN main bars and THOOP hoops, groups 1 and 2) and the lower half (BKIN and BHOOP, groups
    ''' 3 and 4). Main bars stand evenly round the circle inside the cover; hoops repeat at their
    ''' pitch down each half.
    ''' </summary>
    Friend Shared Function BuildKuiRecords(ByVal polygon As FileFormat.Polygon3DArrayxStructure, Optional ByVal DetailMatlNum As String = "") As FileFormat.Detail3DArrayxStructure()
        Dim sta As FileFormat.FFFSTAxStructure = FindFooting(polygon)
        If sta Is Nothing OrElse SetDataClass.SetKUIstaData(sta.Fugo) = 0 Then Return New FileFormat.Detail3DArrayxStructure(0) {}
        Dim kui As FileFormat.KUISTAxStructure = FileFormat.KUIS
        Dim px(0, 0), py(0, 0), pz(0, 0) As Double
        SetDataClass.SetPolygonPoint(polygon, px, py, pz)

        Dim groups(4) As List(Of FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock)
        For g As Integer = 1 To 4
            groups(g) = New List(Of FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock)
        Next
        For s As Integer = 1 To UBound(px, 1)
            ' A pile solid has PointNum -1, its radius in PointFlag and its axis ends in points 1
            ' and 2.
            If px(s, 0) <> -1 Then Continue For
            Dim r As Double = py(s, 0) - Cover
            Dim top As Double = Math.Max(pz(s, 1), pz(s, 2))
            Dim bottom As Double = Math.Min(pz(s, 1), pz(s, 2))
            Dim mid As Double = (top + bottom) / 2
            For half As Integer = 0 To 1
                Dim main As FileFormat.KUISTAxStructure.KUISTAxMAINTEK = If(half = 0, kui.TKIN, kui.BKIN)
                Dim hoop As FileFormat.KUISTAxStructure.KUISTAxHOOP = If(half = 0, kui.THOOP, kui.BHOOP)
                Dim z1 As Double = If(half = 0, top, mid)
                Dim z2 As Double = If(half = 0, mid, bottom)
                For n As Integer = 0 To main.NUM1 - 1
                    Dim t As Double = 2 * Math.PI * n / main.NUM1
                    groups(1 + half * 2).Add(New FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock With {
                        .BzType = 6, .Ltype = 0, .X1 = px(s, 1) + r * Math.Cos(t), .Y1 = py(s, 1) + r * Math.Sin(t), .Z1 = z1,
                        .X2 = px(s, 1) + r * Math.Cos(t), .Y2 = py(s, 1) + r * Math.Sin(t), .Z2 = z2})
                Next
                If hoop.PIT > 0 Then
                    For z As Double = z1 - Cover To z2 Step -hoop.PIT
                        groups(2 + half * 2).Add(New FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock With {
                            .BzType = 6, .Ltype = 1, .X3 = px(s, 1), .Y3 = py(s, 1), .Z3 = z, .R = r, .Deg = 360})
                    Next
                End If
            Next
        Next

        Dim teks As New List(Of FileFormat.Detail3DKisoKuiSubxStructure)
        Dim keis() As String = {"", kui.TKIN.KEI1, kui.THOOP.KEI, kui.BKIN.KEI1, kui.BHOOP.KEI}
        For g As Integer = 1 To 4
            If groups(g).Count > 0 Then teks.Add(BarGroup(6, g, keis(g), groups(g)))
        Next
        Return WrapRecord(6, polygon, sta.Fugo, teks)
    End Function

    Private Shared Function FindFooting(ByVal polygon As FileFormat.Polygon3DArrayxStructure) As FileFormat.FFFSTAxStructure
        If JobData.FFFSTA Is Nothing OrElse polygon.StaRec < 1 OrElse polygon.StaRec > UBound(JobData.FFFSTA) Then Return Nothing
        Return JobData.FFFSTA(polygon.StaRec)
    End Function

    ''' <summary>
    ''' Position of bar n of count between a and b: the ends for the first and last, the middle for
    ''' a single bar.
    ''' </summary>
    Private Shared Function Spread(ByVal a As Double, ByVal b As Double, ByVal n As Integer, ByVal count As Integer) As Double
        If count = 1 Then Return (a + b) / 2
        Return a + (b - a) * n / (count - 1)
    End Function

    Private Shared Function BarGroup(ByVal bzType As Integer, ByVal id As Integer, ByVal kei As String,
                                     ByVal blocks As List(Of FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock)) As FileFormat.Detail3DKisoKuiSubxStructure
        Dim group As New FileFormat.Detail3DKisoKuiSubxStructure With {.BzType = bzType, .ID = id, .Kei = kei, .BlockN = blocks.Count}
        blocks.Insert(0, New FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock)
        group.Blocks = blocks.ToArray()
        Return group
    End Function

    Private Shared Function WrapRecord(ByVal bzType As Integer, ByVal polygon As FileFormat.Polygon3DArrayxStructure, ByVal fugo As String,
                                       ByVal teks As List(Of FileFormat.Detail3DKisoKuiSubxStructure)) As FileFormat.Detail3DArrayxStructure()
        teks.Insert(0, New FileFormat.Detail3DKisoKuiSubxStructure)
        Dim record As New FileFormat.Detail3DArrayxStructure With {.BzType = bzType, .Fugo = fugo, .HaiRec = polygon.HaiRec, .Teks = teks.ToArray()}
        Return New FileFormat.Detail3DArrayxStructure() {Nothing, record}
    End Function
End Class
End Namespace
