' Builds the 3D detail data for an inner girder from the job's build settings. CreateGirderDetails
' first loads the cover values into shared fields and copies the girder rebar defaults onto the
' girder entries. It then calls the build routine and returns a clone of the shared DetailTemplate
' if one is set. ApplyPlateNutLayout picks one of two build routines from the plate nut setting
' and a selection number. Because the steps pass state through Shared fields, loading must come
' before building, and building before reading the template.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailGirder

    Private Const MaxDetailLength As Integer = 50, EndOffset As Double = 20, SplitOffset As Double = 30, HookLength As Double = 12
    Private Const ReductionRatio As Double = 0.75

    ''' <summary>
    ''' Cover offsets for each face (upper, lower, left, right) and axis, held as Shared fields, so
    ''' each CreateGirderDetails call overwrites them for all later users.
    ''' </summary>
    Private Shared CoarseXUpper As Double, CoarseXLower As Double, CoarseXLeft As Double, CoarseXRight As Double, CoarseYUpper As Double, CoarseYLower As Double
    Private Shared CoarseYLeft As Double, CoarseYRight As Double, FineXUpper As Double, FineXLower As Double, FineXLeft As Double, FineXRight As Double
    Private Shared FineYUpper As Double, FineYLower As Double, FineYLeft As Double, FineYRight As Double, Shift As Double

    Private Shared RebarCache As RGGKABRxHAITI
    Shared DetailTemplate As FileFormat.Detail3DArrayxStructure
    Shared DetailBackup As FileFormat.Detail3DArrayxStructure

    Private Shared ArchWidthScale As Double, ArchHeightScale As Double, AnchorOffsetX As Double, AnchorOffsetY As Double


    Friend Shared Function CreateGirderDetails(ByVal index As Integer, ByVal polygons As FileFormat.Polygon3DArrayxStructure, Optional ByVal _
    TKNmd As String = "") As FileFormat.Detail3DArrayxStructure()

        Dim count As Integer, details As FileFormat.Detail3DArrayxStructure(), i As Integer

        count = 0
        ReDim details(0)

        '内桁の3D外形座標
        With JobData.BuildSettings.Kaburi
            FineXUpper = .FGStpX.U '上面
            CoarseXUpper = .GStpX.U '上面500
            FineXLower = .FGStpX.D '下面
            CoarseXLower = .GStpX.D '下面500
            FineXLeft = .FGStpX.L '側面(左)
            CoarseXLeft = .GStpX.L '側面(左)500
            FineXRight = .FGStpX.R '側面(右)
            CoarseXRight = .GStpX.R '側面(右)500
            FineYUpper = .FGStpY.U '上面
            CoarseYUpper = .GStpY.U '上面500
            FineYLower = .FGStpY.D '下面
            CoarseYLower = .GStpY.D '下面500
            FineYLeft = .FGStpY.L '側面(左)
            CoarseYLeft = .GStpY.L '側面(左)500
            FineYRight = .FGStpY.R '側面(右)
            CoarseYRight = .GStpY.R '側面(右)500
            ' Shift is reset to zero on every call, so no offset carries over from an earlier run.
            Shift = 0.0#
        End With

        ' The loop starts at 1, so element 0 of GGhai is never updated. If GGhai holds only
        ' element 0, nothing is copied.
        For i = 1 To UBound(JobData.GGhai)
            JobData.GGhai(i).Rebar.NigeS.U1 = JobData.BuildSettings.GirderRebar.Nige.U1
            JobData.GGhai(i).Rebar.NigeS.U2 = JobData.BuildSettings.GirderRebar.Nige.U2
            JobData.GGhai(i).Rebar.NigeS.U3 = JobData.BuildSettings.GirderRebar.Nige.U3
            JobData.GGhai(i).Rebar.NigeS.D1 = JobData.BuildSettings.GirderRebar.Nige.D1
            JobData.GGhai(i).Rebar.NigeS.D2 = JobData.BuildSettings.GirderRebar.Nige.D2
            JobData.GGhai(i).Rebar.NigeS.D3 = JobData.BuildSettings.GirderRebar.Nige.D3
            ' The end side (NigeE) gets the same Nige values as the start side (NigeS).
            JobData.GGhai(i).Rebar.NigeE.U1 = JobData.BuildSettings.GirderRebar.Nige.U1
            JobData.GGhai(i).Rebar.NigeE.U2 = JobData.BuildSettings.GirderRebar.Nige.U2
            JobData.GGhai(i).Rebar.NigeE.U3 = JobData.BuildSettings.GirderRebar.Nige.U3
            JobData.GGhai(i).Rebar.NigeE.D1 = JobData.BuildSettings.GirderRebar.Nige.D1
            JobData.GGhai(i).Rebar.NigeE.D2 = JobData.BuildSettings.GirderRebar.Nige.D2
            JobData.GGhai(i).Rebar.NigeE.D3 = JobData.BuildSettings.GirderRebar.Nige.D3
            JobData.GGhai(i).Rebar.TopYocho.Tanbu = JobData.BuildSettings.GirderRebar.TopYocho.Tanbu
            JobData.GGhai(i).Rebar.TopYocho.Chuou = JobData.BuildSettings.GirderRebar.TopYocho.Chuou
            JobData.GGhai(i).Rebar.AnchorMinLength = JobData.BuildSettings.GirderRebar.AnchorMinLength
            JobData.GGhai(i).Rebar.Hara.Yocho = JobData.BuildSettings.GirderRebar.Hara.Yocho
            JobData.GGhai(i).Rebar.Hara.MinKEI = JobData.BuildSettings.GirderRebar.Hara.MinKEI
            JobData.GGhai(i).Rebar.Hara.Teichaku = JobData.BuildSettings.GirderRebar.Hara.Teichaku
        Next i

        '内桁の3D外形座標
        BuildGirderDetail(index, polygons)

        ' DetailTemplate is read only after the build call. If it is Nothing, the result is a
        ' one-element array whose only slot is left unset.
        If DetailTemplate IsNot Nothing Then

            '--------------
            '3Dボックス
            '--------------
            count = count + 1
            ' ReDim without Preserve is harmless here because count only reaches 1. The result is
            ' 1-based: details(0) is empty and details(1) holds the clone.
            ReDim details(count)
            details(count) = DetailTemplate.Clone()

        End If

        CreateGirderDetails = details

    End Function

    Friend Shared Function ApplyPlateNutLayout(ByVal index As Integer, ByRef polygons As FileFormat.Polygon3DArrayxStructure, Optional ByVal TKNmd As String = "", _
    Optional ByVal SelectNo As Integer = 0) As Boolean

        ' And binds tighter than Or, so this reads PlateNutUse = 0 Or (PlateNutUse = 2 And
        ' SelectNo = 0). For example, setting 2 with SelectNo 0 runs BuildGirderDetails.
        If JobData.BuildSettings.PlateNutUse = 0 Or JobData.BuildSettings.PlateNutUse = 2 And SelectNo = 0 Then

            BuildGirderDetails(index, polygons)
        End If

        ' This uses the same grouping: setting 1, or setting 2 with SelectNo 1. Setting 2 with any
        ' other SelectNo runs neither routine, and no single call can satisfy both conditions.
        If JobData.BuildSettings.PlateNutUse = 1 Or JobData.BuildSettings.PlateNutUse = 2 And SelectNo = 1 Then

            CreateGirderDetail(index, polygons)
        End If


        ' The result is True on every path, whichever branch ran or if none did.
        ApplyPlateNutLayout = True

    End Function

End Class
End Namespace
