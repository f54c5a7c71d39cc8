' Decides, for one polygon, a state code of 1, 2 or 3 by comparing it with a representative joint
' shape chosen from three candidate shape indices. A result of 2 is returned only when mainShape
' is 0, and 3 only when mainShape is nonzero; every other outcome is 1. With checkCenter set, the
' polygon's cosine/sine mode is compared with the representative's first, and a size comparison
' settles the case where the modes match. Without checkCenter, the number of main joints and the
' mainJointFirst switch steer the choice. Each size comparison reads shape sizes from the shared
' GirderGroupSettings after a box lookup on the representative polygon, then writes the saved
' hatch and settings back.
Namespace App.Geometry
Partial Friend Class PolygonSplitter
    ''' <summary>
    ''' polygonIndex, sideFlag, isMainJoint and isCosMode are indexed by shape number, and main
    ''' joints are counted from 1 to UBound(polygonIndex). width, height and position belong to the
    ''' polygon being judged, while otherPosition and order only matter when sizes tie.
    ''' </summary>
    Private Shared Function ResolveState(polygonCount As Integer, polygon As GarroLor.FileFormat.Polygon3DArrayxStructure, order As Integer, width As Double, height As Double, position As Double, otherPosition As Double, mainJointFirst As Boolean, firstShape As Integer, secondShape As Integer, mainShape As Integer, polygonIndex() As Integer, sideFlag() As Integer, isMainJoint() As Boolean, isCosMode() As Boolean, checkCenter As Boolean) As Integer
        Dim rep As Integer, adopt As Boolean, cosMode As Boolean, shapeWidth As Double, shapeHeight As Double
        Dim savedHatch As GarroLor.FileFormat.GGGHAIxStructure, savedSettings As GarroLor.FileFormat.GGGSTAxStructure
        Dim boxX(,) As Double, boxY(,) As Double, boxZ(,) As Double
        Dim mainCount As Integer, idx As Integer
        adopt = False : cosMode = False
        ' Equal SinEz and SinSz within CalcSub.Tolerance leave the polygon in sine mode; any
        ' larger difference puts it in cosine mode.
        If Math.Abs(polygon.SinEz - polygon.SinSz) > GarroLor.CalcSub.Tolerance Then cosMode = True
        '鉄骨仕口形状に最も合致する仕口形状を代表させる
        If firstShape > 0 Then
            rep = firstShape
        ElseIf secondShape > 0 Then
            rep = secondShape
        ElseIf mainShape > 0 Then
            rep = mainShape
        End If
        '代表する仕口形状が cos_mode True:コサインモード False:サインモード
        '同じ場合は中心が一致するか調査する
        If checkCenter Then
            ' A sine-mode polygon against a cosine-mode representative is adopted without a size
            ' check. A cosine-mode polygon against a sine-mode representative gets 1.
            If Not cosMode And isCosMode(rep) Then
                If mainShape = 0 Then
                    ResolveState = 2 '情報左下を返す
                Else
                    ResolveState = 3
                End If
            ElseIf cosMode And Not isCosMode(rep) Then
                ResolveState = 1
            ElseIf cosMode = isCosMode(rep) Then
                '同じなら中心の座標を求めなければならない!
                savedHatch = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
                savedSettings = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
                ReDim boxX(0 To 0, 0 To 0) : ReDim boxY(0 To 0, 0 To 0) : ReDim boxZ(0 To 0, 0 To 0)
                ' The representative's polygon is found through polygonIndex(rep). The shape sizes
                ' below are read after this call and before the restore, so they reflect the
                ' settings as the call leaves them.
                GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(polygonIndex(rep)), boxX, boxY, boxZ)
                ' A sideFlag of 1 selects the LShape sizes; any other value selects RShape.
                If sideFlag(rep) = 1 Then
                    shapeWidth = GarroLor.FileFormat.GirderGroupSettings.LShape.BB
                    shapeHeight = GarroLor.FileFormat.GirderGroupSettings.LShape.HH
                Else
                    shapeWidth = GarroLor.FileFormat.GirderGroupSettings.RShape.BB
                    shapeHeight = GarroLor.FileFormat.GirderGroupSettings.RShape.HH
                End If
                GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHatch)
                GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSettings)
                adopt = False
                ' Either dimension being larger adopts. For example, height 300 against
                ' shapeHeight 250 adopts even when width 150 is below shapeWidth 200.
                If height > shapeHeight Then adopt = True
                If width > shapeWidth Then adopt = True
                ' Positions decide only when both sizes match within 0.000001. Position 10 against
                ' otherPosition 20 adopts. Equal positions adopt only when order is 0, so order 1
                ' falls through to 1.
                If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso position < otherPosition Then adopt = True
                If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso Math.Abs(position - otherPosition) < 0.000001 AndAlso order = 0 Then adopt = True
                If adopt Then
                    If mainShape = 0 Then
                        ResolveState = 2 '情報左下を返す
                    Else
                        ResolveState = 3
                    End If
                Else
                    ResolveState = 1
                End If
            End If
        Else
            ' The count covers indices 1 through UBound(polygonIndex), so entry 0 of isMainJoint
            ' is never counted.
            mainCount = 0
            For idx = 1 To UBound(polygonIndex)
                If isMainJoint(idx) Then mainCount = mainCount + 1
            Next idx
            ' With main-joint priority, the count alone gives 1 for zero joints and for three or
            ' more. Only counts of 1 and 2 look further.
            If mainJointFirst Then
                '本仕口優先
                Select Case mainCount
                    Case Is = 0
                        ResolveState = 1
                        Exit Function
                    Case Is = 1
                        ' With a single main joint, 1 is returned when mainShape is that joint or
                        ' when mainShape is not positive. Otherwise the same mode-then-size test
                        ' as the checkCenter path runs.
                        If mainShape > 0 Then
                            If isMainJoint(mainShape) Then
                                ResolveState = 1
                                Exit Function
                            Else
                                ' mainShape is positive in this branch, so the mainShape = 0
                                ' alternatives below are not reached, and adoption yields 3.
                                If Not cosMode And isCosMode(rep) Then
                                    If mainShape = 0 Then
                                        ResolveState = 2 '情報左下を返す
                                    Else
                                        ResolveState = 3
                                    End If
                                    Exit Function
                                ElseIf cosMode And Not isCosMode(rep) Then
                                    ResolveState = 1
                                    Exit Function
                                ElseIf cosMode = isCosMode(rep) Then
                                    ' The same snapshot, box lookup, size read and restore
                                    ' sequence as in the checkCenter path, done on the
                                    ' representative's polygon.
                                    savedHatch = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
                                    savedSettings = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
                                    ReDim boxX(0 To 0, 0 To 0) : ReDim boxY(0 To 0, 0 To 0) : ReDim boxZ(0 To 0, 0 To 0)
                                    GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(polygonIndex(rep)), boxX, boxY, boxZ)
                                    If sideFlag(rep) = 1 Then
                                        shapeWidth = GarroLor.FileFormat.GirderGroupSettings.LShape.BB
                                        shapeHeight = GarroLor.FileFormat.GirderGroupSettings.LShape.HH
                                    Else
                                        shapeWidth = GarroLor.FileFormat.GirderGroupSettings.RShape.BB
                                        shapeHeight = GarroLor.FileFormat.GirderGroupSettings.RShape.HH
                                    End If
                                    GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHatch)
                                    GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSettings)
                                    adopt = False
                                    If height > shapeHeight Then adopt = True
                                    If width > shapeWidth Then adopt = True
                                    If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso position < otherPosition Then adopt = True
                                    If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso Math.Abs(position - otherPosition) < 0.000001 AndAlso order = 0 Then adopt = True
                                    If adopt Then
                                        If mainShape = 0 Then
                                            ResolveState = 2
                                            Exit Function
                                        Else
                                            ResolveState = 3
                                            Exit Function
                                        End If
                                    Else
                                        ResolveState = 1
                                        Exit Function
                                    End If
                                End If
                            End If
                        Else
                            ResolveState = 1
                            Exit Function
                        End If
                    Case Is = 2
                        ' With two main joints there is no size check: 3 is returned only when
                        ' mainShape is nonzero and not itself a main joint.
                        If mainShape = 0 Then
                            ResolveState = 1
                            Exit Function
                        Else
                            If isMainJoint(mainShape) Then
                                ResolveState = 1
                                Exit Function
                            Else
                                ResolveState = 3
                                Exit Function
                            End If
                        End If
                    Case Else
                        ResolveState = 1
                        Exit Function
                End Select
            Else
                ' Without main-joint priority, the size comparison runs directly, with no
                ' cosine/sine mode check before it.
                savedHatch = GarroLor.SetDataClass.SetGGGhai(GarroLor.FileFormat.GirderGroupHatch)
                savedSettings = GarroLor.SetDataClass.SetGGGsta(GarroLor.FileFormat.GirderGroupSettings)
                ReDim boxX(0 To 0, 0 To 0) : ReDim boxY(0 To 0, 0 To 0) : ReDim boxZ(0 To 0, 0 To 0)
                GarroLor.CalcSub.GetShariBoxCoordinate(GarroLor.Poly3D.AllData.GGhai, GarroLor.Poly3D.AllData.PolygonArray(polygonIndex(rep)), boxX, boxY, boxZ)
                If sideFlag(rep) = 1 Then
                    shapeWidth = GarroLor.FileFormat.GirderGroupSettings.LShape.BB
                    shapeHeight = GarroLor.FileFormat.GirderGroupSettings.LShape.HH
                Else
                    shapeWidth = GarroLor.FileFormat.GirderGroupSettings.RShape.BB
                    shapeHeight = GarroLor.FileFormat.GirderGroupSettings.RShape.HH
                End If
                GarroLor.FileFormat.GirderGroupHatch = GarroLor.SetDataClass.SetGGGhai(savedHatch)
                GarroLor.FileFormat.GirderGroupSettings = GarroLor.SetDataClass.SetGGGsta(savedSettings)
                adopt = False
                If height > shapeHeight Then adopt = True
                If width > shapeWidth Then adopt = True
                If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso position < otherPosition Then adopt = True
                If Math.Abs(height - shapeHeight) < 0.000001 AndAlso Math.Abs(width - shapeWidth) < 0.000001 AndAlso Math.Abs(position - otherPosition) < 0.000001 AndAlso order = 0 Then adopt = True
                If adopt Then
                    If mainShape = 0 Then
                        ResolveState = 2 '情報左下を返す
                        Exit Function
                    Else
                        '本仕口優先かつ本仕口があればそれを優先する
                        If mainCount = 1 And isMainJoint(mainShape) Then
                            ResolveState = 1
                        Else
                            ResolveState = 3 '採用
                        End If
                        Exit Function
                    End If
                Else
                    '本仕口がなければ最優先、あればオーバー
                    If mainShape = 0 Then
                        ' For a rejected polygon with mainShape 0, the result is 2 only when every
                        ' entry from 1 to UBound(polygonIndex) is a main joint. With UBound 3, a
                        ' mainCount of 3 gives 2 and a mainCount of 2 gives 1.
                        If mainCount = UBound(polygonIndex) Then
                            ResolveState = 2
                            Exit Function
                        Else
                            ResolveState = 1
                            Exit Function
                        End If
                    Else
                        ' For a nonzero mainShape, this gives the same result as the adopted
                        ' branch. Size therefore changes the outcome here only when mainShape is
                        ' 0.
                        If mainCount = 1 And isMainJoint(mainShape) Then
                            ResolveState = 1
                            Exit Function
                        Else
                            ResolveState = 3
                            Exit Function
                        End If
                    End If
                End If
            End If
        End If
    End Function
End Class
End Namespace
