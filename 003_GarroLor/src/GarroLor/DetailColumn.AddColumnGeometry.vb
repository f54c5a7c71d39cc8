' Appends geometry records for one bar to the caller's ColumnElement array; the bar is picked by
' shukinIndex from the class-level _detailStructure.Shukins table. The array grows by one slot per
' record, and elementIndex is left on the newest slot. Both overloads start from the bar's first
' main point and may cut its run where the line through its two main points meets the plane given
' as normal (0,0,1) and offset -planeZ. They then finish the bar below that cut point with either
' a straight leg down to a depth built from the FF frame form settings, or a leg, a bend record
' and a horizontal tail when connectX or connectY is nonzero. The second overload also handles
' positive shapeType, which gives a bar reaching below topZ plus two eight-point boxes sized by
' D3.TryGetPlateData, and it reports anchorLength, embedLength and a running minimum z back
' through ByRef parameters. Each bend record reads the record appended just before it, so the
' vertical leg must always be appended first.
Imports System.Data.SQLite
Imports System.Math
Imports SCL = SCLib4.CsvTool
Imports CT = GarroLor.CoordTool
Imports FF = GarroLor.FileFormat
Imports D3 = GarroLor.Detail3D

Namespace GarroLor
Partial Public Class DetailColumn
    ''' <summary>
    ''' DefaultColumnHeight does two jobs in the first overload: it is the fallback leg depth when
    ''' no frame form settings exist, and the z gap the two main points must exceed before a plane
    ''' cut is tried. MinRatio is the floor of embedLength as a share of anchorLength in the second
    ''' overload.
    ''' </summary>
    Const DefaultColumnHeight = 50.0 : Const MinRatio = 0.75

    ''' <summary>
    ''' Appends nothing when MainOrgDataBui is -1. elements must already be an allocated array,
    ''' because every append starts from UBound(elements). elementIndex keeps its incoming value
    ''' when no record is added.
    ''' </summary>
    Private Shared Sub AddColumnGeometry(ByVal polygon As FF.Polygon3DArrayxStructure, ByVal shukinIndex As Integer, ByVal detailRecord As Integer, ByVal connectType As Integer, ByVal connectX As Integer, ByVal connectY As Integer, ByVal altEndZ As Double, ByVal altStartZ As Double, ByVal baseZ As Double, _
                      ByVal planeZ As Double, ByVal barMark As String, ByVal anchorFactor As Double, ByRef elementIndex As Integer, ByRef elements() As ColumnElement)

        ' _t* is the start point and later the end of the bend, _s* is the cut point and later the
        ' tail end, and _g* is point 1 of the bend record.
        Dim _tx, _ty, _tz, _sx, _sy, _sz, _gx, _gy, _gz As Double
        Dim _hogn As String = ""
        ' The returned text becomes the mark and _hogn is read as the bar size; an empty mark
        ' falls back to "D", and Val yields 0 when _hogn has no leading digits, so _tkei can be 0.
        Dim _tekmark As String = "" : _tekmark = D3.SplitNumericSuffix(barMark, _hogn)
        If _tekmark = "" Then _tekmark = "D"
        Dim _tkei As Double = Val(_hogn)
        ' _depz is how far above baseZ the straight leg ends. Example: Type 1, KUIDep 0, Cover.Btm
        ' 70 gives 170; KUIDep 300 gives 370; Type 0 with a hatch gives 70; no settings at all
        ' leaves 50.
        Dim _depz As Double = DefaultColumnHeight
        If FF.FrameFormSettings IsNot Nothing Then
            If FF.FrameFormSettings.Type > 0 Then
                ' A KUIDep of exactly 0.0 counts as unset and is replaced by 100.
                If FF.FrameFormSettings.KUIDep = 0.0 Then
                    _depz = 100.0 + FF.FrameFormHatch.Cover.Btm
                Else
                    _depz = FF.FrameFormSettings.KUIDep + FF.FrameFormHatch.Cover.Btm
                End If
            Else
                ' With Type 0 or below and no hatch, _depz stays at DefaultColumnHeight.
                If FF.FrameFormHatch IsNot Nothing Then _depz = FF.FrameFormHatch.Cover.Btm
            End If
        End If

        If _detailStructure.Shukins(shukinIndex).MainOrgDataBui <> -1 Then

            ' The bar is always read from MainPoints(1) and MainPoints(2); the points are 1-based.
            _tx = _detailStructure.Shukins(shukinIndex).MainPoints(1).x : _ty = _detailStructure.Shukins(shukinIndex).MainPoints(1).y
            _tz = _detailStructure.Shukins(shukinIndex).MainPoints(1).z
            ' Short runs skip the cut. Example: z 1200 and 1180 differ by 20, which is not above
            ' 50, so the start point itself becomes the cut point.
            If Abs(_detailStructure.Shukins(shukinIndex).MainPoints(1).z - _detailStructure.Shukins(shukinIndex).MainPoints(2).z) > DefaultColumnHeight Then
                Call CT.CalcCrossLinePlane(_tx, _ty, _tz, _detailStructure.Shukins(shukinIndex).MainPoints(2).x, _detailStructure.Shukins(shukinIndex).MainPoints(2).y, _detailStructure.Shukins(shukinIndex).MainPoints(2).z, _
                                                     0.0, 0.0, 1.0, -planeZ, _sx, _sy, _sz)
                ' Start below the cut means there is nothing to trim, so the cut collapses onto
                ' the start. Start above the cut adds a Kind 11 record from start down to the cut.
                ' Equal z adds nothing.
                If _tz < _sz Then
                    _sx = _tx : _sy = _ty : _sz = _tz
                ElseIf _tz <> _sz Then
                    ' Append idiom used for every record: take the next index after UBound, then
                    ' ReDim Preserve, which copies the array each time. UBound throws on a Nothing
                    ' array.
                    elementIndex = UBound(elements) + 1
                    ReDim Preserve elements(elementIndex)
                    elements(elementIndex) = New ColumnElement With {
                        .CCDanmeFlag = 2,
                        .Kind = 11,
                        .Thickness = _tkei,
                        .TekMark = _tekmark,
                        .PointNum = 2,
                        .Det3DRec = detailRecord,
                        .ShukinRec = shukinIndex,
                        .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                    }
                    ' ReDim Points(2) gives slots 0 to 2, and only slots 1 and 2 are filled.
                    ReDim elements(elementIndex).Points(2)
                    elements(elementIndex).Points(1) = New CT.Point3D With {.x = _tx, .y = _ty, .z = _tz}
                    elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                End If
            Else
                _sx = _tx : _sy = _ty : _sz = _tz
            End If
            ' Only the last digit of MainPointNot counts. Example: 12 or 2 take this straight leg,
            ' while 21 falls through to the connect test.
            If _detailStructure.Shukins(shukinIndex).MainPointNot Mod 10 = 2 Then
                elementIndex = UBound(elements) + 1
                ReDim Preserve elements(elementIndex)
                elements(elementIndex) = New ColumnElement With {
                    .CCDanmeFlag = 2,
                    .Kind = 11,
                    .Thickness = _tkei,
                    .TekMark = _tekmark,
                    .PointNum = 2,
                    .Det3DRec = detailRecord,
                    .ShukinRec = shukinIndex,
                    .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                }
                ReDim elements(elementIndex).Points(2)
                elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                ' The leg keeps the cut point's x and y and only drops in z to baseZ + _depz.
                elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _depz}
            Else
                ' A nonzero connectX or connectY selects the hooked end; with both zero the bar
                ' gets the same straight leg as the Mod 10 = 2 case.
                If connectX <> 0 Or connectY <> 0 Then
                    If altEndZ <> _sz Then
                        ' The bend height h = baseZ + _depz + GetBarSpacingFactor(_tkei, 1) *
                        ' _tkei / 2. When h lies above the cut z there is no room for the leg, so
                        ' the alternate z pair is tried, but only if altEndZ differs from the
                        ' current cut z. x and y are kept.
                        If baseZ + _depz + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 > _sz Then
                            _tz = altStartZ : _sz = altEndZ
                        End If
                    End If

                    ' If the bend height is still above _sz after the swap, this branch appends
                    ' nothing at all. Example: baseZ 0, _depz 170, factor 4, _tkei 16 gives h =
                    ' 202, so a cut z of 300 passes.
                    If Not (baseZ + _depz + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 > _sz) Then
                        elementIndex = UBound(elements) + 1
                        ReDim Preserve elements(elementIndex)
                        elements(elementIndex) = New ColumnElement With {
                            .CCDanmeFlag = 2,
                            .Kind = 11,
                            .Thickness = _tkei,
                            .TekMark = _tekmark,
                            .PointNum = 2,
                            .Det3DRec = detailRecord,
                            .ShukinRec = shukinIndex,
                            .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                        }
                        ReDim elements(elementIndex).Points(2)
                        elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                        ' The leg stops one bar size above h. In the example above it ends at 218,
                        ' so the leg is 300 - 218 = 82 long.
                        elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _depz + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei}
                        ' Moves the leg's lower end horizontally against (MainVecX, MainVecY) by
                        ' (factor + 1) * _tkei / 2, which is 40 in the example. The result is
                        ' point 1 of the bend record.
                        Call CT.CalcMove3D(_sx, _sy, baseZ + _depz + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei, _
                                          0.0, 0.0, 0.0, _
                                          -_detailStructure.Shukins(shukinIndex).MainVecX, -_detailStructure.Shukins(shukinIndex).MainVecY, 0.0, _
                                          (D3.GetBarSpacingFactor(_tkei, 1) + 1) * _tkei / 2.0, _gx, _gy, _gz)

                        elementIndex = UBound(elements) + 1
                        ReDim Preserve elements(elementIndex)
                        ' The bend record holds three points: point 1, an axis direction, and the
                        ' leg's lower end as point 3. PointNum -90 is later passed to AxisRotate
                        ' as its angle argument.
                        elements(elementIndex) = New ColumnElement With {
                            .CCDanmeFlag = 2,
                            .Kind = 12,
                            .Thickness = _tkei,
                            .TekMark = _tekmark,
                            .PointNum = -90,
                            .Det3DRec = detailRecord,
                            .ShukinRec = shukinIndex,
                            .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                        }
                        ReDim elements(elementIndex).Points(3)
                        elements(elementIndex).Points(1) = New CT.Point3D With {.x = _gx, .y = _gy, .z = _gz}
                        ' (MainVecY, -MainVecX, 0) is the main vector turned a quarter turn in
                        ' plan. Example: a main vector of (1, 0) gives the axis (0, -1, 0).
                        elements(elementIndex).Points(2) = New CT.Point3D With {.x = _detailStructure.Shukins(shukinIndex).MainVecY, .y = -_detailStructure.Shukins(shukinIndex).MainVecX, .z = 0.0}
                        elements(elementIndex).Points(3) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _depz + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei}
                        ' Tail length is _tkei * anchorFactor minus the leg just appended
                        ' (elementIndex - 1, point 1 z minus point 2 z) minus factor * _tkei * PI
                        ' / 2. Example: 16 * 40 = 640, minus 82, minus about 100.5, leaves about
                        ' 457.5.
                        Dim _len As Double = _tkei * anchorFactor - (elements(elementIndex - 1).Points(1).z - elements(elementIndex - 1).Points(2).z) - D3.GetBarSpacingFactor(_tkei, 1) * _tkei * PI / 2.0
                        ' The tail never drops below 150, even when the leg and bend use up the
                        ' whole anchorFactor length or more.
                        If _len < 150.0 Then _len = 150.0
                        ' Turns point 3 about the line from point 1 to point 1 + point 2, using
                        ' PointNum as the angle argument. The result in _t* is where the tail
                        ' starts.
                        Call CT.AxisRotate(elements(elementIndex).Points(3).x, elements(elementIndex).Points(3).y, elements(elementIndex).Points(3).z, elements(elementIndex).Points(1).x, elements(elementIndex).Points(1).y, elements(elementIndex).Points(1).z, _
                                           elements(elementIndex).Points(1).x + elements(elementIndex).Points(2).x, elements(elementIndex).Points(1).y + elements(elementIndex).Points(2).y, elements(elementIndex).Points(1).z + elements(elementIndex).Points(2).z, _
                                           elements(elementIndex).PointNum, _tx, _ty, _tz)
                        ' The tail runs from _t* horizontally against (MainVecX, MainVecY) for
                        ' _len and ends in _s*.
                        Call CT.CalcMove3D(_tx, _ty, _tz, 0.0, 0.0, 0.0, -_detailStructure.Shukins(shukinIndex).MainVecX, -_detailStructure.Shukins(shukinIndex).MainVecY, 0.0, _len, _sx, _sy, _sz)
                        elementIndex = UBound(elements) + 1
                        ReDim Preserve elements(elementIndex)
                        elements(elementIndex) = New ColumnElement With {
                            .CCDanmeFlag = 2,
                            .Kind = 11,
                            .Thickness = _tkei,
                            .TekMark = _tekmark,
                            .PointNum = 2,
                            .Det3DRec = detailRecord,
                            .ShukinRec = shukinIndex,
                            .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                        }
                        ReDim elements(elementIndex).Points(2)
                        elements(elementIndex).Points(1) = New CT.Point3D With {.x = _tx, .y = _ty, .z = _tz}
                        elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                        ' Leaves right after the tail, so the three hook records (leg, bend, tail)
                        ' are always appended together.
                        Return
                    End If

                Else
                    ' With no connect flag the leg goes straight down to baseZ + _depz, with no
                    ' bend.
                    elementIndex = UBound(elements) + 1
                    ReDim Preserve elements(elementIndex)
                    elements(elementIndex) = New ColumnElement With {
                        .CCDanmeFlag = 2,
                        .Kind = 11,
                        .Thickness = _tkei,
                        .TekMark = _tekmark,
                        .PointNum = 2,
                        .Det3DRec = detailRecord,
                        .ShukinRec = shukinIndex,
                        .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                    }
                    ReDim elements(elementIndex).Points(2)
                    elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                    elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _depz}
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same job as the first overload, with two differences. A positive shapeType builds a bar with
    ''' plate boxes instead of a lower end. The leg depth follows pileType instead of
    ''' FrameFormSettings.Type. A negative shapeType appends nothing.
    ''' </summary>
    Private Shared Sub AddColumnGeometry(ByVal shukinIndex As Integer, ByVal shapeType As Integer, ByVal pileType As Integer, _
                          ByVal connectX As Integer, ByVal connectY As Integer, _
                          ByVal altEndZ As Double, ByVal altStartZ As Double, ByVal planeZ As Double, ByVal topZ As Double, ByVal baseZ As Double, _
                          ByRef elementIndex As Integer, ByRef elements() As ColumnElement, ByVal barMark As String, ByVal detailRecord As Integer, _
                          ByRef anchorLength As Double, ByRef embedLength As Double, ByVal anchorFactor As Double, ByRef minZ As Double)
        ' _z is the leg depth above baseZ; _dx, _dy, _dz play the role _g* has in the first
        ' overload.
        Dim _z, _tx, _ty, _tz, _sx, _sy, _sz As Double
        Dim _hogn As String = ""
        Dim _tekmark As String = "" : _tekmark = D3.SplitNumericSuffix(barMark, _hogn)
        If _tekmark = "" Then _tekmark = "D"
        Dim _tkei As Double = Val(_hogn)
        Dim _plateKind As Integer
        Dim _lowerWidth, _upperWidth, _plateParam, _upperHeight, _totalHeight, _plateExtra, _dx, _dy, _dz As Double
        ' Double.MaxValue marks _sz as never set, so the minZ update at the end leaves minZ
        ' unchanged when no branch runs.
        _sz = Double.MaxValue

        ' Plate branch: the bar runs from below topZ up to the cut point, and two boxes are
        ' stacked under its foot.
        If shapeType > 0 Then
            If pileType > 0 Then
                ' FrameFormSettings and FrameFormHatch are read here without Nothing checks, so
                ' both must be set before this overload runs.
                If FF.FrameFormSettings.KUIDep = 0.0 Then
                    _z = 100.0 + FF.FrameFormHatch.Cover.Btm
                Else
                    _z = FF.FrameFormSettings.KUIDep + FF.FrameFormHatch.Cover.Btm
                End If
            Else
                _z = FF.FrameFormHatch.Cover.Btm
            End If

            If _detailStructure.Shukins(shukinIndex).MainOrgDataBui <> -1 Then

                _tx = _detailStructure.Shukins(shukinIndex).MainPoints(1).x : _ty = _detailStructure.Shukins(shukinIndex).MainPoints(1).y
                _tz = _detailStructure.Shukins(shukinIndex).MainPoints(1).z
                ' Unlike the other branches, the plate branch always computes the cut, with no 50
                ' threshold.
                Call CT.CalcCrossLinePlane(_tx, _ty, _tz, _detailStructure.Shukins(shukinIndex).MainPoints(2).x, _detailStructure.Shukins(shukinIndex).MainPoints(2).y, _detailStructure.Shukins(shukinIndex).MainPoints(2).z, _
                                                     0.0, 0.0, 1.0, -planeZ, _sx, _sy, _sz)
                If _tz < _sz Then
                    _sx = _tx : _sy = _ty : _sz = _tz
                ElseIf _tz <> _sz Then
                    elementIndex = UBound(elements) + 1
                    ReDim Preserve elements(elementIndex)
                    elements(elementIndex) = New ColumnElement With {
                        .CCDanmeFlag = 2,
                        .Kind = 11,
                        .Thickness = _tkei,
                        .TekMark = _tekmark,
                        .PointNum = 2,
                        .Det3DRec = detailRecord,
                        .ShukinRec = shukinIndex,
                        .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                    }
                    ReDim elements(elementIndex).Points(2)
                    elements(elementIndex).Points(1) = New CT.Point3D With {.x = _tx, .y = _ty, .z = _tz}
                    elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                End If

                ' Fills the plate dimensions for bar size _tkei; all of them start at 0 as fresh
                ' locals.
                Call D3.TryGetPlateData(_tkei, _plateKind, _lowerWidth, _upperWidth, _plateParam, _upperHeight, _totalHeight, _plateExtra)

                ' A topZ within 1e-5 of Double.MaxValue means no top was given, so the cut z is
                ' used. topZ is ByVal, so the caller's value is untouched.
                If Abs(topZ - Double.MaxValue) < 0.00001 Then topZ = _sz
                anchorLength = topZ - baseZ
                ' embedLength = max(12 * _tkei, 0.75 * anchorLength) - _totalHeight. Example:
                ' _tkei 25 gives 300, and anchorLength 600 gives 450, so 450 wins; with
                ' _totalHeight 40 the result is 410.
                embedLength = 12.0 * _tkei
                If embedLength < anchorLength * MinRatio Then embedLength = anchorLength * MinRatio
                embedLength = embedLength - _totalHeight
                elementIndex = UBound(elements) + 1
                ReDim Preserve elements(elementIndex)
                elements(elementIndex) = New ColumnElement With {
                    .CCDanmeFlag = 2,
                    .Kind = 11,
                    .Thickness = _tkei,
                    .TekMark = _tekmark,
                    .PointNum = 2,
                    .Det3DRec = detailRecord,
                    .ShukinRec = shukinIndex,
                    .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                }
                ReDim elements(elementIndex).Points(2)
                ' The z reduces to topZ - embedLength - _totalHeight, so the bar ends flush with
                ' the bottom of the lower box. Example: topZ 1000 gives 550, with the bar running
                ' up to _sz.
                elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight)}
                elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}

                elementIndex = UBound(elements) + 1
                ReDim Preserve elements(elementIndex)
                elements(elementIndex) = New ColumnElement With {
                    .CCDanmeFlag = 2,
                    .Kind = 14,
                    .Thickness = _tkei,
                    .TekMark = _tekmark,
                    .PointNum = 8,
                    .Det3DRec = detailRecord,
                    .PosFlag = _detailStructure.Shukins(shukinIndex).MainPointNot,
                    .ShukinRec = shukinIndex,
                    .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag,
                    .PlateType = (_plateKind + 1) * 10 + 1,
                    .PlateFlag = _tkei & ":" & _lowerWidth & "*" & _upperWidth & "*" & _plateParam & "*" & _upperHeight & "*" & _totalHeight & "*" & _plateExtra
                }
                ReDim elements(elementIndex).Points(8)
                ' Corners 1 to 4 form the bottom face and 5 to 8 the top face, each going (-,-),
                ' (+,-), (+,+), (-,+) around the cut point's x and y. Each side is _upperWidth
                ' long.
                For _i As Integer = 1 To 4
                    Select Case _i
                        Case 1
                            ' The first box spans topZ - embedLength - _totalHeight + _upperHeight
                            ' up to topZ - embedLength. With _upperHeight 15 in the example, that
                            ' is 565 to 590.
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _upperWidth / 2.0, .y = _sy - _upperWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 2
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _upperWidth / 2.0, .y = _sy - _upperWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 3
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _upperWidth / 2.0, .y = _sy + _upperWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 4
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _upperWidth / 2.0, .y = _sy + _upperWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                    End Select
                Next
                For _i As Integer = 5 To 8
                    Select Case _i
                        Case 5
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _upperWidth / 2.0, .y = _sy - _upperWidth / 2.0, .z = _sz - (_sz - topZ) - embedLength}
                        Case 6
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _upperWidth / 2.0, .y = _sy - _upperWidth / 2.0, .z = _sz - (_sz - topZ) - embedLength}
                        Case 7
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _upperWidth / 2.0, .y = _sy + _upperWidth / 2.0, .z = _sz - (_sz - topZ) - embedLength}
                        Case 8
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _upperWidth / 2.0, .y = _sy + _upperWidth / 2.0, .z = _sz - (_sz - topZ) - embedLength}
                    End Select
                Next

                ' The second box uses _lowerWidth and sits directly under the first one: from the
                ' bar's foot up to where the first box starts, 550 to 565 in the example.
                elementIndex = UBound(elements) + 1
                ReDim Preserve elements(elementIndex)
                elements(elementIndex) = New ColumnElement With {
                    .CCDanmeFlag = 2,
                    .Kind = 14,
                    .Thickness = _tkei,
                    .TekMark = _tekmark,
                    .PointNum = 8,
                    .Det3DRec = detailRecord,
                    .PosFlag = _detailStructure.Shukins(shukinIndex).MainPointNot,
                    .ShukinRec = shukinIndex,
                    .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag,
                    .PlateType = (_plateKind + 1) * 10 + 2,
                    .PlateFlag = _tkei & ":" & _lowerWidth & "*" & _upperWidth & "*" & _plateParam & "*" & _upperHeight & "*" & _totalHeight & "*" & _plateExtra
                }
                ReDim elements(elementIndex).Points(8)
                For _i As Integer = 1 To 4
                    Select Case _i
                        Case 1
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _lowerWidth / 2.0, .y = _sy - _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight)}
                        Case 2
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _lowerWidth / 2.0, .y = _sy - _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight)}
                        Case 3
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _lowerWidth / 2.0, .y = _sy + _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight)}
                        Case 4
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _lowerWidth / 2.0, .y = _sy + _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight)}
                    End Select
                Next
                For _i As Integer = 5 To 8
                    Select Case _i
                        Case 5
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _lowerWidth / 2.0, .y = _sy - _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 6
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _lowerWidth / 2.0, .y = _sy - _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 7
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx + _lowerWidth / 2.0, .y = _sy + _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                        Case 8
                            elements(elementIndex).Points(_i) = New CT.Point3D With {.x = _sx - _lowerWidth / 2.0, .y = _sy + _lowerWidth / 2.0, .z = _sz - (_sz - topZ) - (embedLength + _totalHeight - _upperHeight)}
                    End Select
                Next

            End If

        ElseIf shapeType = 0 Then
            ' Same depth rule as the first overload, but chosen by pileType and with no fallback
            ' to 50. Example: KUIDep 0 and Cover.Btm 70 give 170 when pileType is positive, and 70
            ' otherwise.
            If pileType > 0 Then
                If FF.FrameFormSettings.KUIDep = 0.0 Then
                    _z = 100.0 + FF.FrameFormHatch.Cover.Btm
                Else
                    _z = FF.FrameFormSettings.KUIDep + FF.FrameFormHatch.Cover.Btm
                End If
            Else
                _z = FF.FrameFormHatch.Cover.Btm
            End If

            ' From here the logic matches the first overload step for step, with _z in place of
            ' _depz.
            If _detailStructure.Shukins(shukinIndex).MainOrgDataBui <> -1 Then
                _tx = _detailStructure.Shukins(shukinIndex).MainPoints(1).x : _ty = _detailStructure.Shukins(shukinIndex).MainPoints(1).y
                _tz = _detailStructure.Shukins(shukinIndex).MainPoints(1).z
                ' The cut is tried only when the main points differ by more than
                ' DefaultColumnHeight in z; otherwise the start is the cut point.
                If Abs(_detailStructure.Shukins(shukinIndex).MainPoints(1).z - _detailStructure.Shukins(shukinIndex).MainPoints(2).z) > DefaultColumnHeight Then
                    Call CT.CalcCrossLinePlane(_tx, _ty, _tz, _detailStructure.Shukins(shukinIndex).MainPoints(2).x, _detailStructure.Shukins(shukinIndex).MainPoints(2).y, _detailStructure.Shukins(shukinIndex).MainPoints(2).z, _
                                                         0.0, 0.0, 1.0, -planeZ, _sx, _sy, _sz)
                    ' A start below the cut collapses the cut onto it; a start above adds a
                    ' trimmed record; equal z adds nothing.
                    If _tz < _sz Then
                        _sx = _tx : _sy = _ty : _sz = _tz
                    ElseIf _tz <> _sz Then
                        elementIndex = UBound(elements) + 1
                        ReDim Preserve elements(elementIndex)
                        elements(elementIndex) = New ColumnElement With {
                            .CCDanmeFlag = 2,
                            .Kind = 11,
                            .Thickness = _tkei,
                            .TekMark = _tekmark,
                            .PointNum = 2,
                            .Det3DRec = detailRecord,
                            .ShukinRec = shukinIndex,
                            .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                        }
                        ReDim elements(elementIndex).Points(2)
                        elements(elementIndex).Points(1) = New CT.Point3D With {.x = _tx, .y = _ty, .z = _tz}
                        elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                    End If
                Else
                    _sx = _tx : _sy = _ty : _sz = _tz
                End If
                ' Only the last digit of MainPointNot decides a straight leg.
                If _detailStructure.Shukins(shukinIndex).MainPointNot Mod 10 = 2 Then
                    elementIndex = UBound(elements) + 1
                    ReDim Preserve elements(elementIndex)
                    elements(elementIndex) = New ColumnElement With {
                        .CCDanmeFlag = 2,
                        .Kind = 11,
                        .Thickness = _tkei,
                        .TekMark = _tekmark,
                        .PointNum = 2,
                        .Det3DRec = detailRecord,
                        .ShukinRec = shukinIndex,
                        .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                    }
                    ReDim elements(elementIndex).Points(2)
                    elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                    ' _z was set by the pileType test above, so the leg ends at baseZ + _z.
                    elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _z}
                Else
                    If connectX <> 0 Or connectY <> 0 Then
                        If altEndZ <> _sz Then
                            ' When the bend height baseZ + _z + factor * _tkei / 2 lies above the
                            ' cut z, the alternate z pair is tried if altEndZ differs.
                            If baseZ + _z + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 > _sz Then
                                _tz = altStartZ : _sz = altEndZ
                            End If
                        End If

                        ' Without room for the bend even after the swap, nothing is appended, and
                        ' _sz keeps whatever z it ended with for the minZ update below.
                        If Not (baseZ + _z + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 > _sz) Then
                            elementIndex = UBound(elements) + 1
                            ReDim Preserve elements(elementIndex)
                            elements(elementIndex) = New ColumnElement With {
                                .CCDanmeFlag = 2,
                                .Kind = 11,
                                .Thickness = _tkei,
                                .TekMark = _tekmark,
                                .PointNum = 2,
                                .Det3DRec = detailRecord,
                                .ShukinRec = shukinIndex,
                                .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                            }
                            ReDim elements(elementIndex).Points(2)
                            elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                            ' The leg ends one bar size above the bend height.
                            elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _z + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei}
                            ' The offset against the main vector by (factor + 1) * _tkei / 2 gives
                            ' point 1 of the bend record.
                            Call CT.CalcMove3D(_sx, _sy, baseZ + _z + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei, _
                                              0.0, 0.0, 0.0, _
                                              -_detailStructure.Shukins(shukinIndex).MainVecX, -_detailStructure.Shukins(shukinIndex).MainVecY, 0.0, _
                                              (D3.GetBarSpacingFactor(_tkei, 1) + 1) * _tkei / 2.0, _dx, _dy, _dz)

                            elementIndex = UBound(elements) + 1
                            ReDim Preserve elements(elementIndex)
                            ' The bend record keeps the same layout as in the first overload, so
                            ' the _len step below can read the leg at elementIndex - 1.
                            elements(elementIndex) = New ColumnElement With {
                                .CCDanmeFlag = 2,
                                .Kind = 12,
                                .Thickness = _tkei,
                                .TekMark = _tekmark,
                                .PointNum = -90,
                                .Det3DRec = detailRecord,
                                .ShukinRec = shukinIndex,
                                .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                            }
                            ReDim elements(elementIndex).Points(3)
                            elements(elementIndex).Points(1) = New CT.Point3D With {.x = _dx, .y = _dy, .z = _dz}
                            ' The axis is the main vector turned a quarter turn in plan.
                            elements(elementIndex).Points(2) = New CT.Point3D With {.x = _detailStructure.Shukins(shukinIndex).MainVecY, .y = -_detailStructure.Shukins(shukinIndex).MainVecX, .z = 0.0}
                            elements(elementIndex).Points(3) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _z + D3.GetBarSpacingFactor(_tkei, 1) * _tkei / 2.0 + _tkei}
                            ' The tail length subtracts the leg's z span and factor * _tkei * PI /
                            ' 2 from _tkei * anchorFactor.
                            Dim _len As Double = _tkei * anchorFactor - (elements(elementIndex - 1).Points(1).z - elements(elementIndex - 1).Points(2).z) - D3.GetBarSpacingFactor(_tkei, 1) * _tkei * PI / 2.0
                            ' The floor of 150 also applies when anchorFactor is 0 or the
                            ' subtraction goes negative.
                            If _len < 150.0 Then _len = 150.0
                            ' Point 3, rotated about the bend axis by the PointNum argument, gives
                            ' the tail start in _t*.
                            Call CT.AxisRotate(elements(elementIndex).Points(3).x, elements(elementIndex).Points(3).y, elements(elementIndex).Points(3).z, elements(elementIndex).Points(1).x, elements(elementIndex).Points(1).y, elements(elementIndex).Points(1).z, _
                                               elements(elementIndex).Points(1).x + elements(elementIndex).Points(2).x, elements(elementIndex).Points(1).y + elements(elementIndex).Points(2).y, elements(elementIndex).Points(1).z + elements(elementIndex).Points(2).z, _
                                               elements(elementIndex).PointNum, _tx, _ty, _tz)
                            ' The tail end lands in _s*, so minZ sees its z after this branch.
                            Call CT.CalcMove3D(_tx, _ty, _tz, 0.0, 0.0, 0.0, -_detailStructure.Shukins(shukinIndex).MainVecX, -_detailStructure.Shukins(shukinIndex).MainVecY, 0.0, _len, _sx, _sy, _sz)
                            elementIndex = UBound(elements) + 1
                            ReDim Preserve elements(elementIndex)
                            elements(elementIndex) = New ColumnElement With {
                                .CCDanmeFlag = 2,
                                .Kind = 11,
                                .Thickness = _tkei,
                                .TekMark = _tekmark,
                                .PointNum = 2,
                                .Det3DRec = detailRecord,
                                .ShukinRec = shukinIndex,
                                .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                            }
                            ReDim elements(elementIndex).Points(2)
                            ' The tail goes from the rotated point to the moved point, in that
                            ' order.
                            elements(elementIndex).Points(1) = New CT.Point3D With {.x = _tx, .y = _ty, .z = _tz}
                            elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                        End If

                    Else
                        ' Neither connect flag is set, so a plain vertical leg is used with no
                        ' bend.
                        elementIndex = UBound(elements) + 1
                        ReDim Preserve elements(elementIndex)
                        elements(elementIndex) = New ColumnElement With {
                            .CCDanmeFlag = 2,
                            .Kind = 11,
                            .Thickness = _tkei,
                            .TekMark = _tekmark,
                            .PointNum = 2,
                            .Det3DRec = detailRecord,
                            .ShukinRec = shukinIndex,
                            .ShukinNo = _detailStructure.Shukins(shukinIndex).MainPointFlag
                        }
                        ReDim elements(elementIndex).Points(2)
                        elements(elementIndex).Points(1) = New CT.Point3D With {.x = _sx, .y = _sy, .z = _sz}
                        ' The leg is plumb: it keeps the cut point's x and y down to baseZ + _z.
                        elements(elementIndex).Points(2) = New CT.Point3D With {.x = _sx, .y = _sy, .z = baseZ + _z}
                    End If
                End If

            End If
        End If
        ' minZ keeps the lowest _sz seen across calls. _sz is the cut point in the plate branch
        ' and the tail end after a hook. It stays at Double.MaxValue when nothing set it (shapeType
        ' below 0, or MainOrgDataBui = -1), which leaves minZ as it was.
        If minZ > _sz Then minZ = _sz
    End Sub
End Class
End Namespace
