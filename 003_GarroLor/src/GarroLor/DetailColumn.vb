' Drives three-dimensional foundation-column detail drawing through Shared state. Each entry
' function loads cover and step values from JobData.BuildSettings into the Shared fields, prepares
' the polygon, runs a building routine, then checks _detailResult to decide what to return. The
' building routines pass results through _detailResult and _detailStructure rather than return
' values, so concurrent calls would overwrite each other's values. BuildDetails and
' BuildDetailsFromPolygon return an array whose slot 0 stays Nothing, while ApplyPlateNutRules
' picks base-plate or top nuts by setting and index.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailColumn

    Private Shared _originOffset As Double
    Private Shared _fineStepX As Double
    Private Shared _stepX As Double
    Private Shared _fineStepY As Double
    Private Shared _stepY As Double
    Private Shared _hoop As Double
    Private Shared _baseOffset As Double 'かぶり厚さFG 
    Private Shared _innerOffset As Double 'かぶり厚さFG-30
    Private Shared _outerOffset As Double 'かぶり厚さFG-20
    Private Shared _clearance As Double
    Private Shared _offsetY As Double
    Private Const InnerMargin As Integer = 30
    Private Const CutLength As Integer = 50
    Private Const MinLength As Integer = 50
    Private Const MaxLength As Integer = 150
    Private Const HoleCount As Integer = 12
    Private Const OuterMargin As Integer = 20
    Private Const DefaultWidth As Double = 40
    Private Shared _cornerPlate As RCCKABRxHAITI 'ﾊﾞｰ配置の構造体の宣言
    Private Shared _ribPlate As RGGKABRxHAITI 'ﾊﾞｰ配置の構造体の宣言
    ''' <summary>
    ''' Entry functions test this for Nothing to decide whether any detail was produced.
    ''' </summary>
    Private Shared _detailResult As FileFormat.Detail3DArrayxStructure  'ボリューム１（ハッチなし）
    ''' <summary>
    ''' Set only by BuildDetailsFromPolygon, from the slot-1 element, just before hatching.
    ''' </summary>
    Private Shared _detailStructure As FileFormat.Detail3DArrayxStructure  'ボリューム２（ハッチあり）
    Private Shared _detailIndex As Integer
    Private Shared _holeGrid(,) As Integer


 
    ''' <summary>
    ''' 基礎柱詳細３Ｄ作図処理（下端と上端の作図をまとめて行うルーチン）
    ''' </summary>
    Friend Shared Function BuildDetails(ByRef PolygonLine As FileFormat.Polygon3DArrayxStructure,
                                                    Optional ByVal DetailMatlNum As String = "") As FileFormat.Detail3DArrayxStructure()
        '---------------------------------------------------------------------------
        '   基礎柱詳細３Ｄ作図処理
        '---------------------------------------------------------------------------
        Dim DetNum As Integer = 0: BuildDetails = New FileFormat.Detail3DArrayxStructure(0) {}

        'ワード入力の整理番号：柱脚固有情報からFGを取得する
        _originOffset = 0.0
        ' Fine and regular X and Y steps are reread on every call, so changed settings apply to
        ' the next build.
        _fineStepX = JobData.BuildSettings.Kaburi.FGStpX.D
        _stepX = JobData.BuildSettings.Kaburi.GStpX.D
        _fineStepY = JobData.BuildSettings.Kaburi.FGStpY.D
        _stepY = JobData.BuildSettings.Kaburi.GStpY.D
        _hoop = JobData.BuildSettings.Kaburi.Hoop
        ' Fixed at 70, which makes the inner offset 40 and the outer offset 50, the same
        ' differences as InnerMargin (30) and OuterMargin (20).
        _baseOffset = 70 'フーチング内の最大かぶり厚さＦＧを70ミリに一旦固定
        _innerOffset = _baseOffset - 30
        _outerOffset = _baseOffset - 20

        '最下部登録
        Dim PolygonLineCln As New FileFormat.Polygon3DArrayxStructure
        ' PolygonLine is ByRef, so AdjustPolygonSlopes works on the caller's polygon paired with a
        ' new PolygonLineCln, and CopyPolygonData later takes the same pair.
        AdjustPolygonSlopes(PolygonLine, PolygonLineCln)

        '3D作図圏外
        Dim 取り合いフラグ As Integer = 1

        '作図データの作成
        BuildColumnDetail(PolygonLine)

        '取り合いがある場合(デフォルト）
        If (取り合いフラグ <> 0) Then
            ' The flag is set to 1 just above, so this copy runs on every call.
            CopyPolygonData(PolygonLine, PolygonLineCln)
        End If

        '3D作図配列数のセット
        If Not (_detailResult Is Nothing) Then
            ' When _detailResult is Nothing, the caller gets the one-slot array made at the top,
            ' holding only Nothing.
            DetNum += 1
            ' With DetNum = 1 the array has two slots. Slot 0 stays Nothing and the result sits in
            ' slot 1.
            Dim details(DetNum) As FileFormat.Detail3DArrayxStructure
            details(DetNum) = _detailResult.Clone
            BuildDetails = details
        End If
    End Function

    ''' <summary>
    ''' 基礎柱全体ボルト作図処理
    ''' </summary>
    Friend Shared Function ApplyPlateNutRules(ByRef PolygonLine As FileFormat.Polygon3DArrayxStructure,
                                               Optional ByVal DetailMatlNum As String = "",
                                               Optional ByVal BX As Integer = 0) As Boolean

        'ワード入力の整理番号：柱脚固有情報からFGを取得する
        _originOffset = 0.0
        _fineStepX = JobData.BuildSettings.Kaburi.FGStpX.D
        _stepX = JobData.BuildSettings.Kaburi.GStpX.D
        _fineStepY = JobData.BuildSettings.Kaburi.FGStpY.D
        _stepY = JobData.BuildSettings.Kaburi.GStpY.D
        _hoop = JobData.BuildSettings.Kaburi.Hoop
        _baseOffset = 70
        _innerOffset = _baseOffset - 30
        _outerOffset = _baseOffset - 20

        '最下部登録
        Dim PolygonLineCln As New FileFormat.Polygon3DArrayxStructure
        AdjustPolygonSlopes(PolygonLine, PolygonLineCln)

        '作図データの作成
        ApplyPlateNutRules = True

        If ApplyPlateNutRules = False Then
            PolygonLineCln = New FileFormat.Polygon3DArrayxStructure
            AdjustPolygonSlopes(PolygonLine, PolygonLineCln)
            ApplyPlateNutRules = True
        End If


        'ベースプレートナットの作成
        If JobData.BuildSettings.PlateNutUse = 0 Or (JobData.BuildSettings.PlateNutUse = BoltCreateType.両方 And BX = 0) Then
            ' PlateNutUse 0 selects this branch whatever BX is; with the both-type setting only BX
            ' = 0 does. A polygon whose Det3DRec is zero gets no nuts.
            If PolygonLine.Det3DRec <> 0 Then
                BuildRebarDetails(PolygonLine)
            End If
        End If

        'トップコームナットの作成
        If JobData.BuildSettings.PlateNutUse = 1 Or (JobData.BuildSettings.PlateNutUse = BoltCreateType.両方 And BX = 1) Then
            ' PlateNutUse 1, or the both-type setting with BX = 1, reaches here; under the
            ' both-type setting a BX other than 0 or 1 builds neither kind.
            If PolygonLine.Det3DRec <> 0 Then
                BuildColumnDetails(PolygonLine)

            End If
        End If

        '取り合いがある場合
        If ApplyPlateNutRules Then
            ' ApplyPlateNutRules is True at this point, so the polygon pair is copied back on
            ' every call and the flag is cleared before the return.
            CopyPolygonData(PolygonLine, PolygonLineCln)
            ApplyPlateNutRules = False
        End If
        ' The result is True on every path, so callers cannot learn from it whether any nut was
        ' made.
        Return True
    End Function


    ''' <summary>
    ''' 基礎柱配筋用心作図処理
    ''' </summary>
    Friend Shared Function BuildDetailsFromPolygon(ByVal PolygonLine As FileFormat.Polygon3DArrayxStructure, Optional ByVal DetailMatlNum As String = "") As FileFormat.Detail3DArrayxStructure()
        '---------------------------------------------------------------------------
        '   基礎柱配筋用心作図処理
        '---------------------------------------------------------------------------
        Dim DetNum As Integer = 0 : BuildDetailsFromPolygon = New FileFormat.Detail3DArrayxStructure(0) {}

        'ワード入力の整理番号：柱脚固有情報からFGを取得する
        _originOffset = 0.0
        ' Only hoop and offsets are refreshed here; the step fields keep values from an earlier
        ' BuildDetails or ApplyPlateNutRules call, or zero if neither has run.
        _hoop = JobData.BuildSettings.Kaburi.Hoop
        _baseOffset = 70
        _innerOffset = _baseOffset - 30
        _outerOffset = _baseOffset - 20

        '作図データの作成
        BuildDetailGeometry(PolygonLine)

        '3D作図配列数のセット
        Dim details(0) As FileFormat.Detail3DArrayxStructure
        ' As in BuildDetails, a result yields a two-slot array with slot 0 left Nothing.
        If Not (_detailResult Is Nothing) Then
            DetNum += 1
            ReDim details(DetNum)
            details(DetNum) = _detailResult.Clone
            BuildDetailsFromPolygon = details

            ' The count is raised before storing, so a count of 3 becomes 4 and the clone goes
            ' into JobData.DetailArray(4).
            Detail3D.DetailCount += 1
            JobData.DetailArray(Detail3D.DetailCount) = _detailResult.Clone

        End If
        If Not (_detailResult Is Nothing) Then
            ' This block runs only when the one above did, so DetNum is 1 here and the hatching in
            ' BuildColumnRebar follows the setting of _detailStructure.
            _detailStructure = details(DetNum).Clone

            'ハッチング処理
            BuildColumnRebar(PolygonLine)
        End If

    End Function

End Class
End Namespace
