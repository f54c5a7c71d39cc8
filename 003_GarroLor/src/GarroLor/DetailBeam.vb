' Produces the beam detail set for one member. CreateDetails copies cover values from the job's
' build settings into shared fields and resets each placement's girder rebar settings to the
' project defaults. It then calls ApplyPolygons, which passes the member number and its polygon
' data to BuildBeamDetails. The result is taken from the shared SourceDetail afterwards and
' returned as a clone. All state here is Shared, so calls affect each other: Initialize resets the
' counter, index and index arrays, while the cover fields and SourceDetail keep their values from
' one call to the next.
Imports SCADlib
Namespace GarroLor
Partial Public Class DetailBeam
    Private Const DefaultDivisions As Integer = 50
    Private Const DefaultSpacing As Double = 20.0
    ''' <summary>
    ''' Read by CreateDetails after ApplyPolygons returns. Nothing in this file clears it, so a
    ''' value left by an earlier call is still present on the next call.
    ''' </summary>
    Private Shared SourceDetail As FileFormat.Detail3DArrayxStructure
    Private Shared TargetDetail As FileFormat.Detail3DArrayxStructure
    ''' <summary>
    ''' Girder and front cover values. CreateDetails reloads them from JobData.BuildSettings.Kaburi
    ''' (GStpX/GStpY and FGStpX/FGStpY) on every call, before ApplyPolygons runs.
    ''' </summary>
    Private Shared GirderXUpper As Double
    Private Shared GirderXDown As Double
    Private Shared GirderXLeft As Double
    Private Shared GirderXRight As Double
    Private Shared GirderYUpper As Double
    Private Shared GirderYDown As Double
    Private Shared GirderYLeft As Double
    Private Shared GirderYRight As Double
    Private Shared FrontXUpper As Double
    Private Shared FrontXDown As Double
    Private Shared FrontXLeft As Double
    Private Shared FrontXRight As Double
    Private Shared FrontYUpper As Double
    Private Shared FrontYDown As Double
    Private Shared FrontYLeft As Double
    ''' <summary>
    ''' Holds the right cover of FGStpY. It is loaded alongside the other Front values in
    ''' CreateDetails.
    ''' </summary>
    Private Shared _lastDistance As Double
    Private Shared ResultOffset As Double
    Private Shared RebarType As RGGKABRxHAITI
    Friend Shared Counter As Integer
    ''' <summary>
    ''' ReDim (2, 1) in Initialize gives each array three rows (0 to 2) and two columns (0 to 1),
    ''' and discards any earlier contents.
    ''' </summary>
    Friend Shared FirstIndices(,) As Integer
    Friend Shared SecondIndices(,) As Integer
    Friend Shared Polygons(,) As Detail3D.Polygon3DStructure_Dbl
    Friend Shared Index As Integer
    Private Shared SpareValueA As Double
    Private Shared SpareValueB As Double
    Private Shared SpareValueC As Double
    Private Shared SpareValueD As Double
    ''' <summary>
    ''' Resets the shared counter, the cursor and the three index and polygon arrays. It does not
    ''' touch the cover fields or SourceDetail.
    ''' </summary>
    Friend Shared Sub Initialize()
        Counter = 0
        ReDim FirstIndices(2, 1)
        ReDim SecondIndices(2, 1)
        ReDim Polygons(2, 1)
        Index = 0
    End Sub
    ''' <summary>
    ''' Returns a one-based array. If SourceDetail is set, the result has two slots, with the clone
    ''' in slot 1. If SourceDetail is Nothing, the result is the single empty slot 0. Callers should
    ''' read from index 1.
    ''' </summary>
    Friend Shared Function CreateDetails(ByVal BuzaiNum As Integer, KoukeiPolygon3D As FileFormat.Polygon3DArrayxStructure, Optional ByVal KagamiString As String = "") As FileFormat.Detail3DArrayxStructure()
        Dim cnt As Integer = 0
        Dim details(0) As FileFormat.Detail3DArrayxStructure
        FrontXUpper = JobData.BuildSettings.Kaburi.FGStpX.U
        GirderXUpper = JobData.BuildSettings.Kaburi.GStpX.U
        FrontXDown = JobData.BuildSettings.Kaburi.FGStpX.D
        GirderXDown = JobData.BuildSettings.Kaburi.GStpX.D
        FrontXLeft = JobData.BuildSettings.Kaburi.FGStpX.L
        GirderXLeft = JobData.BuildSettings.Kaburi.GStpX.L
        FrontXRight = JobData.BuildSettings.Kaburi.FGStpX.R
        GirderXRight = JobData.BuildSettings.Kaburi.GStpX.R
        FrontYUpper = JobData.BuildSettings.Kaburi.FGStpY.U
        GirderYUpper = JobData.BuildSettings.Kaburi.GStpY.U
        FrontYDown = JobData.BuildSettings.Kaburi.FGStpY.D
        GirderYDown = JobData.BuildSettings.Kaburi.GStpY.D
        FrontYLeft = JobData.BuildSettings.Kaburi.FGStpY.L
        GirderYLeft = JobData.BuildSettings.Kaburi.GStpY.L
        _lastDistance = JobData.BuildSettings.Kaburi.FGStpY.R
        GirderYRight = JobData.BuildSettings.Kaburi.GStpY.R
        ' Cleared on every call, so no offset carries over from a previous member.
        ResultOffset = 0
        ' Starting at 1 leaves KOBAhai(0) untouched. Every other placement has its own relief, top
        ' extension, anchor and web bar values overwritten with the project defaults on each call.
        For i As Integer = 1 To UBound(JobData.KOBAhai)
            JobData.KOBAhai(i).Rebar.NigeS.U1 = JobData.BuildSettings.GirderRebar.Nige.U1
            JobData.KOBAhai(i).Rebar.NigeS.U2 = JobData.BuildSettings.GirderRebar.Nige.U2
            JobData.KOBAhai(i).Rebar.NigeS.U3 = JobData.BuildSettings.GirderRebar.Nige.U3
            JobData.KOBAhai(i).Rebar.NigeS.D1 = JobData.BuildSettings.GirderRebar.Nige.D1
            JobData.KOBAhai(i).Rebar.NigeS.D2 = JobData.BuildSettings.GirderRebar.Nige.D2
            JobData.KOBAhai(i).Rebar.NigeS.D3 = JobData.BuildSettings.GirderRebar.Nige.D3
            JobData.KOBAhai(i).Rebar.NigeE.U1 = JobData.BuildSettings.GirderRebar.Nige.U1
            JobData.KOBAhai(i).Rebar.NigeE.U2 = JobData.BuildSettings.GirderRebar.Nige.U2
            JobData.KOBAhai(i).Rebar.NigeE.U3 = JobData.BuildSettings.GirderRebar.Nige.U3
            JobData.KOBAhai(i).Rebar.NigeE.D1 = JobData.BuildSettings.GirderRebar.Nige.D1
            JobData.KOBAhai(i).Rebar.NigeE.D2 = JobData.BuildSettings.GirderRebar.Nige.D2
            JobData.KOBAhai(i).Rebar.NigeE.D3 = JobData.BuildSettings.GirderRebar.Nige.D3
            JobData.KOBAhai(i).Rebar.TopYocho.Tanbu = JobData.BuildSettings.GirderRebar.TopYocho.Tanbu
            JobData.KOBAhai(i).Rebar.TopYocho.Chuou = JobData.BuildSettings.GirderRebar.TopYocho.Chuou
            JobData.KOBAhai(i).Rebar.AnchorMinLength = JobData.BuildSettings.GirderRebar.AnchorMinLength
            JobData.KOBAhai(i).Rebar.Hara.Yocho = JobData.BuildSettings.GirderRebar.Hara.Yocho
            JobData.KOBAhai(i).Rebar.Hara.MinKEI = JobData.BuildSettings.GirderRebar.Hara.MinKEI
            JobData.KOBAhai(i).Rebar.Hara.Teichaku = JobData.BuildSettings.GirderRebar.Hara.Teichaku
        Next
        ' Must run after the cover fields and placement defaults above are set, so that it works
        ' with the current settings.
        ApplyPolygons(BuzaiNum, KoukeiPolygon3D)
        If Not SourceDetail Is Nothing Then
            cnt += 1
            ' ReDim without Preserve drops the old array. With cnt = 1 this makes slots 0 and 1,
            ' and slot 0 is left empty.
            ReDim details(cnt)
            ' Cloned so that later changes to the shared SourceDetail do not alter the returned
            ' array.
            details(cnt) = SourceDetail.Clone()
        End If

        Return details
    End Function
    ''' <summary>
    ''' Returns True no matter what BuildBeamDetails does, so the result cannot signal failure.
    ''' </summary>
    Friend Shared Function ApplyPolygons(ByVal BuzaiNum As Integer, ByRef KoukeiPolygon3D As FileFormat.Polygon3DArrayxStructure, Optional ByVal KagamiString As String = "") As Boolean
        BuildBeamDetails(BuzaiNum, KoukeiPolygon3D)
        Return True
    End Function
End Class
End Namespace
