' Recomputes the corner heights of a vertical see-through wall polygon from the faces it is
' connected to, then merges the corrected polygon into the model. SplitPolygon finds the polygon's
' hatch record and base and top nodes, then sorts its connected faces into an upper list (BUI 1)
' and a lower list (BUI 2). It intersects the polygon's start-to-end line with those faces'
' planes. Lower solid corners are moved onto a horizontal plane at the highest height found below,
' then upper corners onto a chosen upper-face plane, in that order. It reads and writes shared
' state in Poly3D and the PilePlanHatch field.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool
Imports SCLib4

Namespace App.Geometry

    Partial Friend Class PolygonSplitter

        ''' <summary>
        ''' 垂れ壁の透視鉛直面の座標の再計算を行ない3D構造体を返す
        ''' 　送られてくるソリッドが上げ面をもとにしているのか区別できないのでポリゴンの座標から
        ''' 　ソリッドの上げ壁高さを求め直す
        ''' </summary>
        ''' <param name="rassyID">ハイレベル現場GID</param>
        ''' <param name="SINTATE_Pol">透視鉛直面構造体</param>
        ''' <param name="zuID">登録図面GIDリスト</param>
        Private Shared Function SplitPolygon(
            ByVal rassyID As Integer,
            ByRef SINTATE_Pol As Polygon3DArrayxStructure,
            ByVal zuID() As Integer
            ) As Polygon3DArrayxStructure()

            ' r3D only carries the value handed back. On the early exit for a missing hatch record
            ' it is set to Nothing, and that path skips both the trim and the merge.
            Dim r3D As Polygon3DArrayxStructure()
            Dim tmpr3D() As Polygon3DArrayxStructure = Nothing
            ' Counts the corrected faces stored in tmpr3D. It can only go from 0 to 1, and it also
            ' becomes the upper bound when the array is trimmed at the end.
            Dim newPolygonCount As Integer = 0

            ' With ConnectFlags(13) off, nothing is merged and Nothing is returned.
            If Poly3D.MemberFlags.ConnectFlags(13) Then
                ' At most one face is added, at index 1. Slot 0 stays unused, and the trim at the
                ' end cuts the array to 0 To newPolygonCount.
                ReDim tmpr3D(0 To Poly3D.PolygonCount)

                ' The zuID scan below starts at index 1, so zuID(0) is never compared. An array
                ' holding only element 0 leaves this flag False.
                Dim TzukeiFlg As Boolean = False

                '表示対象面ID(透視鉛直元)かチェック
                For i1 As Integer = 1 To UBound(zuID)
                    If zuID(i1) = rassyID Then
                        TzukeiFlg = True
                        Exit For
                    End If
                Next i1

                ' When rassyID is not listed, no face is corrected, but tmpr3D is still trimmed to
                ' 0 To 0 and passed to MergePolygonsIntoModel.
                If TzukeiFlg Then '透視関連面のみ処理する
                    'SINTATE_Polデータ
                    Dim SINx(,) As Double
                    Dim SINy(,) As Double
                    Dim SINz(,) As Double

                    'Upperデータ
                    Dim Ux(,) As Double
                    Dim Uy(,) As Double
                    Dim Uz(,) As Double
                    ' Each coordinate array starts as a single (0,0) element and is filled by
                    ' SetPolygonPoint further down.
                    ReDim SINx(0, 0)
                    ReDim SINy(0, 0)
                    ReDim SINz(0, 0)
                    ReDim Ux(0, 0)
                    ReDim Uy(0, 0)
                    ReDim Uz(0, 0)

                    '上がりの法線求める
                    ' The hatch starts empty, so a polygon with no PPhai record returns Nothing below.
                    PilePlanHatch = New PPTHAIxStructure
                    ' Linear search from index 1 for the PPhai record whose GID equals the
                    ' polygon's HaiRec. The first match wins and is converted by SetPPPhai into
                    ' the shared PilePlanHatch field.
                    For i1 As Integer = 1 To UBound(Poly3D.AllData.PPhai)
                        If Poly3D.AllData.PPhai(i1).GID = SINTATE_Pol.HaiRec Then
                            PilePlanHatch = SetDataClass.SetPPPhai(Poly3D.AllData.PPhai(i1))
                            Exit For
                        End If
                    Next i1
                    ' A GID of 0 is taken to mean no hatch record was found. This return happens
                    ' inside the ConnectFlags(13) branch, so the caller gets Nothing even with the
                    ' flag on, and nothing is merged.
                    If PilePlanHatch.GID = 0 Then
                        '拾いからデータ得られない　複写面はここに入る？
                        r3D = Nothing
                        Return r3D
                    End If

                    ' k4 is the PolygonArray index that SearchPolyData returns for this hatch GID
                    ' with the key pair {0, 2802}. Only a positive k4 is acted on: it gates both
                    ' building upperPol and projecting it.
                    Dim k4 As Integer = SetDataClass.SearchPolyData(New Integer() {0, 2802}, PilePlanHatch.GID, Poly3D.AllData.PolygonArray)
                    Dim upperPol As Polygon3DArrayxStructure = Nothing
                    ' The hatch Fugo with spaces removed. It is used only as the key passed to
                    ' SetPPPstaData.
                    Dim nmoji As String = RemoveSpaces(PilePlanHatch.Fugo)

                    ' The base node (BNodeID) and then the top node (TNodeID) must each resolve to
                    ' a node with a non-zero ID. Otherwise the method falls through with no
                    ' correction, and only the trim and merge run.
                    Dim nbasekei As KEINODExStructure = CalcSub.GetPolyNode(PilePlanHatch.BNodeID)
                    If nbasekei.ID <> 0 Then
                        Dim ntopkei As KEINODExStructure = CalcSub.GetPolyNode(PilePlanHatch.TNodeID)
                        If ntopkei.ID <> 0 Then

                            '最大上がり
                            Dim Saibase As Integer
                            Dim Saibase_topZ As Integer
                            Dim Saibase_topRef As Integer
                            ' GetNodeCoordinates fills three integers by reference and returns
                            ' whether it succeeded. Of the base node's outputs, only
                            ' Saibase_topRef is used afterwards, as the first argument of
                            ' SetPPPstaData.
                            If CalcSub.GetNodeCoordinates(nbasekei, Saibase, Saibase_topZ, Saibase_topRef, "", "", "") Then
                                Dim Saitop As Integer
                                Dim Saitop_topZ As Integer
                                Dim Saitop_topRef As Integer

                                'サッシ高さ対応が見つからない場合は処理しない
                                If CalcSub.GetNodeCoordinates(ntopkei, Saitop, Saitop_topZ, Saitop_topRef, "", "", "") _
                                AndAlso SetDataClass.SetPPPstaData(Saibase_topRef, nmoji) <> 0 Then

                                    SetDataClass.SetPolygonPoint(SINTATE_Pol, SINx, SINy, SINz)

                                    ' upperPol is filled only when SearchPolyData found a polygon.
                                    ' The projection of upperPol further down tests k4 again
                                    ' before touching it.
                                    If k4 > 0 Then
                                        upperPol = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(k4))
                                        SetDataClass.SetPolygonPoint(upperPol, Ux, Uy, Uz)
                                    End If

                                    '上がり高による鉛直面ID取得
                                    'コネクト線（壁線）取得
                                    Dim SINsoko() As Integer
                                    ' Connected face indices into PolygonArray, split by BUI:
                                    ' tenpon takes BUI 1 (upper) and SINsoko takes BUI 2 (lower).
                                    ' Slot 0 of each is a placeholder, so UBound > 0 means at
                                    ' least one face was collected.
                                    Dim tenpon() As Integer
                                    ReDim SINsoko(0)
                                    ReDim tenpon(0)
                                    For C1 As Integer = 1 To UBound(SINTATE_Pol.Connect)
                                        ' Only connected faces whose LineID is RharID or RkobID
                                        ' are sorted, and both cases do the same thing. Any other
                                        ' LineID, or a BUI other than 1 or 2, is ignored.
                                        Select Case Poly3D.AllData.PolygonArray(SINTATE_Pol.Connect(C1).ConnectHaiRec).LineID
                                            Case CadLineID.RharID           ' 遮蔽壁面
                                                Select Case SINTATE_Pol.Connect(C1).BUI
                                                    Case 1
                                                        ReDim Preserve tenpon(UBound(tenpon) + 1)
                                                        tenpon(UBound(tenpon)) = SINTATE_Pol.Connect(C1).ConnectHaiRec
                                                    Case 2
                                                        ReDim Preserve SINsoko(UBound(SINsoko) + 1)
                                                        SINsoko(UBound(SINsoko)) = SINTATE_Pol.Connect(C1).ConnectHaiRec
                                                End Select

                                            Case CadLineID.RkobID ' 透視段階１面
                                                Select Case SINTATE_Pol.Connect(C1).BUI
                                                    Case 1
                                                        ReDim Preserve tenpon(UBound(tenpon) + 1)
                                                        tenpon(UBound(tenpon)) = SINTATE_Pol.Connect(C1).ConnectHaiRec
                                                    Case 2
                                                        ReDim Preserve SINsoko(UBound(SINsoko) + 1)
                                                        SINsoko(UBound(SINsoko)) = SINTATE_Pol.Connect(C1).ConnectHaiRec
                                                End Select
                                            Case Else
                                        End Select
                                    Next C1

                                    ' Set to True once either the lower or the upper pass has
                                    ' moved corners. The polygon is copied into the result only
                                    ' then.
                                    Dim kekka As Boolean = False
                                    ' Plane coefficients A, B, C, d as produced by
                                    ' CalcMartinNewell. The lower pass writes its horizontal plane
                                    ' here. The upper pass later reuses the same variables for the
                                    ' lowest non-tilted upper face.
                                    Dim saA, saB, saC, sad As Double     '上がりの面

                                    ' With AutoFlagB equal to 0 the lower pass is skipped
                                    ' entirely, and only the upper faces can change the solid.
                                    If PilePlanHatch.AutoFlagB = 0 Then

                                    Else

                                        ' The lower pass needs at least one BUI 2 face.
                                        If UBound(SINsoko) > 0 Then

                                            ' sailock records that the line hit a lower face.
                                            ' saiExit stops both loops at the first non-parallel
                                            ' hit. sm is the running maximum height; it starts at
                                            ' Double.MinValue so the first solid examined always
                                            ' raises it.
                                            Dim sailock As Boolean = False
                                            Dim saiExit As Boolean = False
                                            Dim sm As Double = Double.MinValue
                                            Dim crA, crB, crC, crd As Double
                                            Dim SINcrA, SINcrB, SINcrC, SINcrd As Double
                                            For i1 As Integer = 1 To UBound(SINsoko)
                                                ' After SetPolygonPoint, Ax(i2, k), Ay(i2, k) and
                                                ' Az(i2, k) hold corner k of solid i2 of this lower
                                                ' face. Only corners 3, 4, 7 and 8 are read here.
                                                Dim Ax(,) As Double
                                                Dim Ay(,) As Double
                                                Dim Az(,) As Double
                                                ReDim Ax(0, 0)
                                                ReDim Ay(0, 0)
                                                ReDim Az(0, 0)

                                                SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(SINsoko(i1)), Ax, Ay, Az)

                                                Dim saikeisai As Double = sm
                                                For i2 As Integer = 1 To UBound(Ax)
                                                    '範囲チェック
                                                    Dim MAXbox As New BoundingBox3D
                                                    ' XY box around corners 3, 4, 7 and 8, with z forced
                                                    ' to 0. It is a quick reject before the exact
                                                    ' point-in-quad test.
                                                    MinMax3D(New Point3D(Ax(i2, 3), Ay(i2, 3), 0.0), 0, MAXbox)
                                                    MinMax3D(New Point3D(Ax(i2, 4), Ay(i2, 4), 0.0), 0, MAXbox)
                                                    MinMax3D(New Point3D(Ax(i2, 7), Ay(i2, 7), 0.0), 0, MAXbox)
                                                    MinMax3D(New Point3D(Ax(i2, 8), Ay(i2, 8), 0.0), 0, MAXbox)

                                                    Dim ptX() As Double
                                                    Dim ptY() As Double
                                                    ReDim ptX(0 To 4)
                                                    ReDim ptY(0 To 4)
                                                    ' The quad is listed as 3, 4, 8, 7, so each corner
                                                    ' is followed by its partner four places on: 4 goes
                                                    ' to 8 and 7 closes back to 3. This keeps the
                                                    ' outline from crossing itself.
                                                    ptX(1) = Ax(i2, 3)
                                                    ptY(1) = Ay(i2, 3)
                                                    ptX(2) = Ax(i2, 4)
                                                    ptY(2) = Ay(i2, 4)
                                                    ptX(3) = Ax(i2, 8)
                                                    ptY(3) = Ay(i2, 8)
                                                    ptX(4) = Ax(i2, 7)
                                                    ptY(4) = Ay(i2, 7)

                                                    ' pp1 to pp3 is the midpoint of edge 3–4, and pp4 to
                                                    ' pp6 is the midpoint of edge 7–8. For example,
                                                    ' corners 3 = (0,0,100) and 4 = (10,0,100) give the
                                                    ' midpoint (5,0,100).
                                                    Dim pp1 As Double = (Ax(i2, 3) + Ax(i2, 4)) / 2.0
                                                    Dim pp2 As Double = (Ay(i2, 3) + Ay(i2, 4)) / 2.0
                                                    Dim pp3 As Double = (Az(i2, 3) + Az(i2, 4)) / 2.0
                                                    Dim pp4 As Double = (Ax(i2, 7) + Ax(i2, 8)) / 2.0
                                                    Dim pp5 As Double = (Ay(i2, 7) + Ay(i2, 8)) / 2.0
                                                    Dim pp6 As Double = (Az(i2, 7) + Az(i2, 8)) / 2.0
                                                    ' Plane through corners 3, 4 and 7 of this solid, in
                                                    ' crA..crd. The polygon's line is intersected with
                                                    ' it below.
                                                    Call CalcMartinNewell(Ax(i2, 3), Ay(i2, 3), Az(i2, 3),
                                                                          Ax(i2, 4), Ay(i2, 4), Az(i2, 4),
                                                                          Ax(i2, 7), Ay(i2, 7), Az(i2, 7),
                                                                          crA, crB, crC, crd)

                                                    Dim SINn As Integer = 3
                                                    Call CalcMartinNewell(Ax(i2, SINn), Ay(i2, SINn), Az(i2, SINn),
                                                                          Ax(i2, SINn + 1), Ay(i2, SINn + 1), Az(i2, SINn + 1),
                                                                          Ax(i2, SINn + 4), Ay(i2, SINn + 4), Az(i2, SINn + 4),
                                                                          SINcrA, SINcrB, SINcrC, SINcrd)

                                                    ' Mean of the two midpoint heights: for example, pp3
                                                    ' = 100 and pp6 = 120 give 110. sm takes this before
                                                    ' the containment test, so every solid reached
                                                    ' before the first hit can raise sm, including one
                                                    ' that does not contain the start point.
                                                    saikeisai = (pp3 + pp6) / 2
                                                    If sm < saikeisai Then
                                                        sm = saikeisai
                                                    End If

                                                    '範囲内判定
                                                    If (SINTATE_Pol.SinSx >= MAXbox.Xmin And SINTATE_Pol.SinSx <= MAXbox.Xmax) _
                                                    AndAlso (SINTATE_Pol.SinSy >= MAXbox.Ymin And SINTATE_Pol.SinSy <= MAXbox.Ymax) Then
                                                        '範囲内
                                                        If CalcPointIntoRegion(ptX, ptY, SINTATE_Pol.SinSx, SINTATE_Pol.SinSy, True) Then

                                                        Else
                                                            ' The start point is inside the box but outside the
                                                            ' quad, so the next solid is tried.
                                                            Continue For
                                                        End If
                                                    Else
                                                        ' The start point is outside the XY box, so the next
                                                        ' solid is tried without the polygon test.
                                                        Continue For
                                                    End If

                                                    '交点計算
                                                    Dim rX As Double
                                                    Dim rY As Double
                                                    Dim rZ As Double
                                                    ' Intersects the line through the polygon's start
                                                    ' and end points with the lower solid's plane. Only
                                                    ' a result of -1 (parallel) is rejected, so -2 and
                                                    ' -3 are still treated as a hit, with rX, rY, rZ
                                                    ' used as returned.
                                                    If CalcCrossLinePlane(SINTATE_Pol.SinSx, SINTATE_Pol.SinSy, SINTATE_Pol.SinSz,
                                                                          SINTATE_Pol.SinEx, SINTATE_Pol.SinEy, SINTATE_Pol.SinEz,
                                                                          crA, crB, crC, crd,
                                                                            rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                        ' A hit within CalcSub.Tolerance in XY of either
                                                        ' edge midpoint counts as lying on the edge.
                                                        ' Otherwise the hit must fall inside the quad. In
                                                        ' both cases sm keeps the larger of itself and rZ.
                                                        If PointPointDist(pp1, pp2, rX, rY) <= CalcSub.Tolerance OrElse PointPointDist(pp4, pp5, rX, rY) <= CalcSub.Tolerance Then
                                                            '開口OK　線上
                                                            sailock = True
                                                            If rZ > sm Then
                                                                sm = rZ
                                                            End If
                                                        Else
                                                            ' A hit outside the quad leaves sailock unchanged,
                                                            ' but the search still stops just below.
                                                            If CalcPointIntoRegion(ptX, ptY, rX, rY, True) Then   ' 座標（Ｘ,Ｙ）が領域内にある（Ｔｒｕｅ）
                                                                '開口OK
                                                                sailock = True
                                                                If rZ > sm Then
                                                                    sm = rZ
                                                                End If
                                                            End If
                                                        End If
                                                        ' Any non-parallel hit ends the search, even when it
                                                        ' failed both tests and sailock is still False.
                                                        ' Later solids and later lower faces are then not
                                                        ' examined.
                                                        saiExit = True
                                                        Exit For
                                                    End If   '交点計算 End

                                                Next i2
                                                ' Carries the stop from the solid loop out to the
                                                ' face loop.
                                                If saiExit Then
                                                    Exit For
                                                End If
                                            Next i1

                                            ' Without an accepted hit, the lower pass changes
                                            ' nothing, and sm is discarded.
                                            If sailock = True Then

                                                '上がりの面
                                                If sailock = True Then
                                                    ' Three points all at height sm define the
                                                    ' horizontal plane z = sm. For example, sm = 110
                                                    ' gives (0,0,110), (1000,0,110) and (0,1000,110).
                                                    ' Any three non-collinear points at that height
                                                    ' would give the same plane.
                                                    Call CalcMartinNewell(0.0, 0.0, sm,
                                                                          1000.0, 0.0, sm,
                                                                          0.0, 1000.0, sm, '------------------->
                                                                          saA, saB, saC, sad)
                                                    '<-------------------
                                                End If

                                                '当初ソリッド修正------------------
                                                If SINTATE_Pol.Solids(1).PointNum = -1 Then
                                                    '線ソリッドの場合
                                                    Dim x1a As Double = SINTATE_Pol.Solids(1).Points(1).x
                                                    ' A solid with PointNum -1 is a two-point line.
                                                    ' Points(1) slides along the line from 1 to 2 until
                                                    ' it reaches z = sm. If the line is parallel to the
                                                    ' plane, the point stays where it was.
                                                    Dim y1a As Double = SINTATE_Pol.Solids(1).Points(1).y
                                                    Dim z1a As Double = SINTATE_Pol.Solids(1).Points(1).z
                                                    Dim x2a As Double = SINTATE_Pol.Solids(1).Points(2).x
                                                    Dim y2a As Double = SINTATE_Pol.Solids(1).Points(2).y
                                                    Dim z2a As Double = SINTATE_Pol.Solids(1).Points(2).z
                                                    Dim rX As Double
                                                    Dim rY As Double
                                                    Dim rZ As Double
                                                    '上がり座標
                                                    If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                          x2a, y2a, z2a,
                                                                          saA, saB, saC, sad,
                                                                          rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                        ' Points(1) is the lower end of a line solid; the
                                                        ' upper pass moves Points(2) instead.
                                                        SINTATE_Pol.Solids(1).Points(1).x = rX
                                                        SINTATE_Pol.Solids(1).Points(1).y = rY
                                                        SINTATE_Pol.Solids(1).Points(1).z = rZ
                                                    End If

                                                Else
                                                    ' For a box solid, each lower corner s1 (1 to 4)
                                                    ' moves along its edge toward upper corner s1 + 4
                                                    ' until it meets z = sm. For example, corner 1 at z
                                                    ' 100 with corner 5 at z 300 and sm 110 moves to the
                                                    ' point at height 110 on that edge. Edges parallel
                                                    ' to the plane are left as they are.
                                                    For s1 As Integer = 1 To 4
                                                        Dim x1a As Double = SINTATE_Pol.Solids(1).Points(s1).x
                                                        Dim y1a As Double = SINTATE_Pol.Solids(1).Points(s1).y
                                                        Dim z1a As Double = SINTATE_Pol.Solids(1).Points(s1).z
                                                        Dim x2a As Double = SINTATE_Pol.Solids(1).Points(s1 + 4).x
                                                        Dim y2a As Double = SINTATE_Pol.Solids(1).Points(s1 + 4).y
                                                        Dim z2a As Double = SINTATE_Pol.Solids(1).Points(s1 + 4).z
                                                        Dim rX As Double
                                                        Dim rY As Double
                                                        Dim rZ As Double
                                                        '上がり座標
                                                        If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                              x2a, y2a, z2a,
                                                                              saA, saB, saC, sad,
                                                                              rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                            ' SINTATE_Pol is ByRef, so this corrected corner
                                                            ' also reaches the caller's variable, not only the
                                                            ' copy stored in the result.
                                                            SINTATE_Pol.Solids(1).Points(s1).x = rX
                                                            SINTATE_Pol.Solids(1).Points(s1).y = rY
                                                            SINTATE_Pol.Solids(1).Points(s1).z = rZ
                                                        End If
                                                    Next s1
                                                End If

                                                ' The same z = sm projection is applied to the first
                                                ' solid of upperPol when one was found, using the
                                                ' same line-solid and box-solid rules.
                                                If k4 > 0 Then
                                                    If upperPol.Solids(1).PointNum = -1 Then
                                                        '線ソリッドの場合
                                                        Dim x1a As Double = upperPol.Solids(1).Points(1).x
                                                        Dim y1a As Double = upperPol.Solids(1).Points(1).y
                                                        Dim z1a As Double = upperPol.Solids(1).Points(1).z
                                                        Dim x2a As Double = upperPol.Solids(1).Points(2).x
                                                        Dim y2a As Double = upperPol.Solids(1).Points(2).y
                                                        Dim z2a As Double = upperPol.Solids(1).Points(2).z
                                                        Dim rX As Double
                                                        Dim rY As Double
                                                        Dim rZ As Double
                                                        '上がり座標
                                                        If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                              x2a, y2a, z2a,
                                                                              saA, saB, saC, sad,
                                                                             rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                            upperPol.Solids(1).Points(1).x = rX
                                                            upperPol.Solids(1).Points(1).y = rY
                                                            upperPol.Solids(1).Points(1).z = rZ
                                                        End If

                                                    Else
                                                        ' Lower corners 1 to 4 of upperPol, each moved along
                                                        ' its edge to corner s1 + 4.
                                                        For s1 As Integer = 1 To 4
                                                            Dim x1a As Double = upperPol.Solids(1).Points(s1).x
                                                            Dim y1a As Double = upperPol.Solids(1).Points(s1).y
                                                            Dim z1a As Double = upperPol.Solids(1).Points(s1).z
                                                            Dim x2a As Double = upperPol.Solids(1).Points(s1 + 4).x
                                                            Dim y2a As Double = upperPol.Solids(1).Points(s1 + 4).y
                                                            Dim z2a As Double = upperPol.Solids(1).Points(s1 + 4).z
                                                            Dim rX As Double
                                                            Dim rY As Double
                                                            Dim rZ As Double
                                                            '上がり座標
                                                            If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                                  x2a, y2a, z2a,
                                                                                  saA, saB, saC, sad,
                                                                                  rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                                upperPol.Solids(1).Points(s1).x = rX
                                                                upperPol.Solids(1).Points(s1).y = rY
                                                                upperPol.Solids(1).Points(s1).z = rZ
                                                            End If
                                                        Next s1
                                                    End If
                                                End If

                                                ' The lower pass has moved corners, so the polygon
                                                ' will be stored even if the upper pass finds
                                                ' nothing.
                                                kekka = True
                                            End If


                                        End If

                                    End If


                                    ' The upper pass runs after the lower pass and does not depend
                                    ' on AutoFlagB. It needs at least one BUI 1 face.
                                    If UBound(tenpon) > 0 Then
                                        ' testLock records an accepted hit. t0 is the lowest
                                        ' height seen over all upper solids, with its plane in
                                        ' crA..crd. t1 is the lowest among non-tilted faces, with
                                        ' its plane in saA..sad and its face in s0Pid.
                                        Dim testLock As Boolean = False
                                        Dim t1 As Double = Double.MaxValue
                                        Dim t0 As Double = Double.MaxValue

                                        Dim crA, crB, crC, crd As Double          '一番上がり面
                                        Dim crA0, crB0, crC0, crd0 As Double
                                        Dim s0Pid As Integer = 0 '最大面
                                        ' Counts the upper faces found to be tilted. It is
                                        ' compared below against the number of upper faces.
                                        Dim sTpid As Integer = 0      '傾斜面フラグ
                                        For i1 As Integer = 1 To UBound(tenpon)
                                            ' Reset for each upper face.
                                            Dim tpTentokiFlg As Boolean = False     '傾斜面フラグ

                                            Dim Ax(,) As Double
                                            Dim Ay(,) As Double
                                            Dim Az(,) As Double
                                            ReDim Ax(0, 0)
                                            ReDim Ay(0, 0)
                                            ReDim Az(0, 0)

                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(tenpon(i1)), Ax, Ay, Az)

                                            '傾斜していない点面を優先する
                                            If Math.Abs(Poly3D.AllData.PolygonArray(tenpon(i1)).SinEz - Poly3D.AllData.PolygonArray(tenpon(i1)).SinSz) > CalcSub.Tolerance Then
                                                '傾斜面フラグを立てる
                                                tpTentokiFlg = True
                                                ' A face counts as tilted when its start and end
                                                ' heights differ by more than CalcSub.Tolerance. For
                                                ' example, a face with SinSz = SinEz = 300 is flat
                                                ' and is not counted.
                                                sTpid += 1
                                            End If

                                            ' Seeded with t0 but overwritten for every solid,
                                            ' before it is compared.
                                            Dim saikeisai As Double = t0
                                            For i2 As Integer = 1 To UBound(Ax)
                                                '上がりの直近探し
                                                Dim aID As Integer = 1
                                                Dim bID As Integer = 2
                                                Dim cID As Integer = 5
                                                Dim dID As Integer = 6

                                                '範囲チェック 
                                                Dim MAXbox As New BoundingBox3D
                                                MinMax3D(New Point3D(Ax(i2, aID), Ay(i2, aID), 0.0), 0, MAXbox)
                                                MinMax3D(New Point3D(Ax(i2, bID), Ay(i2, bID), 0.0), 0, MAXbox)
                                                MinMax3D(New Point3D(Ax(i2, cID), Ay(i2, cID), 0.0), 0, MAXbox)
                                                MinMax3D(New Point3D(Ax(i2, dID), Ay(i2, dID), 0.0), 0, MAXbox)

                                                Dim ptX() As Double
                                                Dim ptY() As Double
                                                ReDim ptX(0 To 4)
                                                ReDim ptY(0 To 4)
                                                ptX(1) = Ax(i2, aID)
                                                ptY(1) = Ay(i2, aID)
                                                ptX(2) = Ax(i2, bID)
                                                ptY(2) = Ay(i2, bID)
                                                ptX(3) = Ax(i2, dID)
                                                ptY(3) = Ay(i2, dID)
                                                ptX(4) = Ax(i2, cID)
                                                ptY(4) = Ay(i2, cID)

                                                ' Midpoints of edge 1–2 (pp1 to pp3) and edge 5–6
                                                ' (pp4 to pp6), used for the on-edge test and the
                                                ' mean height.
                                                Dim pp1 As Double = (Ax(i2, aID) + Ax(i2, bID)) / 2.0
                                                Dim pp2 As Double = (Ay(i2, aID) + Ay(i2, bID)) / 2.0
                                                Dim pp3 As Double = (Az(i2, aID) + Az(i2, bID)) / 2.0
                                                Dim pp4 As Double = (Ax(i2, cID) + Ax(i2, dID)) / 2.0
                                                Dim pp5 As Double = (Ay(i2, cID) + Ay(i2, dID)) / 2.0
                                                Dim pp6 As Double = (Az(i2, cID) + Az(i2, dID)) / 2.0
                                                ' Plane through corners 1, 2 and 6 of this solid, in
                                                ' crA0..crd0. It becomes a candidate for t0 or t1.
                                                Call CalcMartinNewell(Ax(i2, aID), Ay(i2, aID), Az(i2, aID),
                                                                      Ax(i2, bID), Ay(i2, bID), Az(i2, bID),
                                                                      Ax(i2, dID), Ay(i2, dID), Az(i2, dID),
                                                                      crA0, crB0, crC0, crd0)

                                                ' The mirror of the lower pass, but it takes the
                                                ' minimum. Every solid reached lowers t0 and takes
                                                ' its plane when its mean midpoint height is lower,
                                                ' before any containment test. For example, solids
                                                ' at 300 and 280 leave t0 = 280 with the second
                                                ' solid's plane.
                                                saikeisai = (pp3 + pp6) / 2
                                                If t0 > saikeisai Then
                                                    t0 = saikeisai
                                                    crA = crA0
                                                    crB = crB0
                                                    crC = crC0
                                                    crd = crd0
                                                End If

                                                ' Non-tilted faces also compete for t1, the saA..sad
                                                ' plane and s0Pid, so the flat candidate is tracked
                                                ' separately from the overall lowest.
                                                If Not tpTentokiFlg Then
                                                    If t1 > saikeisai Then
                                                        t1 = saikeisai
                                                        saA = crA0
                                                        saB = crB0
                                                        saC = crC0
                                                        sad = crd0
                                                        s0Pid = tenpon(i1)  '面id保存
                                                    End If
                                                End If

                                                '範囲内判定
                                                If (SINTATE_Pol.SinEx >= MAXbox.Xmin And SINTATE_Pol.SinEx <= MAXbox.Xmax) _
                                                AndAlso (SINTATE_Pol.SinEy >= MAXbox.Ymin And SINTATE_Pol.SinEy <= MAXbox.Ymax) Then
                                                    '範囲内
                                                    If CalcPointIntoRegion(ptX, ptY, SINTATE_Pol.SinEx, SINTATE_Pol.SinEy, True) Then

                                                    Else
                                                        ' The end point is outside the quad, so the next
                                                        ' solid is tried. The upper pass tests the end point
                                                        ' (SinEx, SinEy), where the lower pass tested the
                                                        ' start point.
                                                        Continue For
                                                    End If
                                                Else
                                                    ' The end point is outside the XY box, so the next
                                                    ' solid is tried.
                                                    Continue For
                                                End If

                                                '交点計算
                                                Dim rX As Double
                                                Dim rY As Double
                                                Dim rZ As Double
                                                ' The same start-to-end line, intersected with this
                                                ' upper solid's plane. Unlike the lower pass, there
                                                ' is no early exit, so every upper solid containing
                                                ' the end point is examined and the lowest accepted
                                                ' hit wins.
                                                If CalcCrossLinePlane(SINTATE_Pol.SinSx, SINTATE_Pol.SinSy, SINTATE_Pol.SinSz,
                                                                      SINTATE_Pol.SinEx, SINTATE_Pol.SinEy, SINTATE_Pol.SinEz,
                                                                          crA0, crB0, crC0, crd0,
                                                                            rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                    ' A hit near an edge midpoint is accepted. rZ can
                                                    ' then lower t0, and for a flat face also t1, each
                                                    ' replacing the stored plane.
                                                    If PointPointDist(pp1, pp2, rX, rY) <= CalcSub.Tolerance _
                                                    OrElse PointPointDist(pp4, pp5, rX, rY) <= CalcSub.Tolerance Then
                                                        '開口OK　線上
                                                        testLock = True
                                                        If t0 > rZ Then
                                                            t0 = rZ
                                                            crA = crA0
                                                            crB = crB0
                                                            crC = crC0
                                                            crd = crd0
                                                        End If

                                                        If Not tpTentokiFlg Then
                                                            If t1 > rZ Then
                                                                t1 = rZ
                                                                saA = crA0
                                                                saB = crB0
                                                                saC = crC0
                                                                sad = crd0
                                                                s0Pid = tenpon(i1)  '面id保存
                                                            End If
                                                        End If

                                                    Else
                                                        ' Otherwise the hit must lie inside the quad. If it
                                                        ' does not, the next solid is tried without setting
                                                        ' testLock.
                                                        If CalcPointIntoRegion(ptX, ptY, rX, rY, True) = False Then   ' 座標（Ｘ,Ｙ）が領域内にある（Ｔｒｕｅ）
                                                            Continue For    '開口NG　内部
                                                        Else
                                                            '開口OK
                                                            testLock = True
                                                            If t0 > rZ Then
                                                                t0 = rZ
                                                                crA = crA0
                                                                crB = crB0
                                                                crC = crC0
                                                                crd = crd0
                                                            End If
                                                            If Not tpTentokiFlg Then
                                                                If t1 > rZ Then
                                                                    t1 = rZ
                                                                    saA = crA0
                                                                    saB = crB0
                                                                    saC = crC0
                                                                    sad = crd0
                                                                    s0Pid = tenpon(i1)  '面id保存
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If   '交点計算 End

                                            Next i2
                                        Next i1

                                        ' Only an accepted hit triggers the correction; the
                                        ' minimum heights alone never do.
                                        If testLock = True Then
                                            Dim vA As Double
                                            Dim vB As Double
                                            Dim vC As Double
                                            Dim vD As Double

                                            ' The flat-face plane is chosen only when some but not
                                            ' all upper faces are tilted and a flat candidate was
                                            ' recorded. For example, 3 upper faces with 1 tilted
                                            ' give sTpid 1 < 3, so saA..sad is used. With all 3
                                            ' tilted, or none, the lowest plane crA..crd is used.
                                            If sTpid > 0 And sTpid < UBound(tenpon) And s0Pid > 0 And t1 < Double.MaxValue Then
                                                vA = saA
                                                vB = saB
                                                vC = saC
                                                vD = sad
                                            Else
                                                vA = crA
                                                vB = crB
                                                vC = crC
                                                vD = crd
                                            End If

                                            '当初ソリッド修正------------------
                                            If SINTATE_Pol.Solids(1).PointNum = -1 Then
                                                '線ソリッドの場合
                                                Dim x1a As Double = SINTATE_Pol.Solids(1).Points(1).x
                                                ' For a line solid, Points(2) slides along the line
                                                ' onto the chosen plane; the lower pass moved
                                                ' Points(1) instead.
                                                Dim y1a As Double = SINTATE_Pol.Solids(1).Points(1).y
                                                Dim z1a As Double = SINTATE_Pol.Solids(1).Points(1).z
                                                Dim x2a As Double = SINTATE_Pol.Solids(1).Points(2).x
                                                Dim y2a As Double = SINTATE_Pol.Solids(1).Points(2).y
                                                Dim z2a As Double = SINTATE_Pol.Solids(1).Points(2).z
                                                Dim rX As Double
                                                Dim rY As Double
                                                Dim rZ As Double
                                                '上がり座標
                                                If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                      x2a, y2a, z2a,
                                                                      vA, vB, vC, vD,
                                                                      rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                    SINTATE_Pol.Solids(1).Points(2).x = rX
                                                    SINTATE_Pol.Solids(1).Points(2).y = rY
                                                    SINTATE_Pol.Solids(1).Points(2).z = rZ
                                                End If

                                            Else
                                                ' Upper corners 5 to 8 slide along the edge from
                                                ' their partner s1 - 4. When the lower pass already
                                                ' ran, those partners are lower corners that were
                                                ' moved along these same edges.
                                                For s1 As Integer = 5 To 8
                                                    Dim x1a As Double = SINTATE_Pol.Solids(1).Points(s1 - 4).x
                                                    Dim y1a As Double = SINTATE_Pol.Solids(1).Points(s1 - 4).y
                                                    Dim z1a As Double = SINTATE_Pol.Solids(1).Points(s1 - 4).z
                                                    Dim x2a As Double = SINTATE_Pol.Solids(1).Points(s1).x
                                                    Dim y2a As Double = SINTATE_Pol.Solids(1).Points(s1).y
                                                    Dim z2a As Double = SINTATE_Pol.Solids(1).Points(s1).z
                                                    Dim rX As Double
                                                    Dim rY As Double
                                                    Dim rZ As Double
                                                    '上がり座標
                                                    If CalcCrossLinePlane(x1a, y1a, z1a,
                                                                          x2a, y2a, z2a,
                                                                          vA, vB, vC, vD,
                                                                          rX, rY, rZ) <> -1 Then  '戻り値 0:線と面が交差　-1:平行　-2:-3:面が表になっていない
                                                        SINTATE_Pol.Solids(1).Points(s1).x = rX
                                                        SINTATE_Pol.Solids(1).Points(s1).y = rY
                                                        SINTATE_Pol.Solids(1).Points(s1).z = rZ
                                                    End If
                                                Next s1
                                            End If

                                            ' Marks the polygon as changed by the upper pass.
                                            kekka = True
                                        End If

                                    End If


                                    ' A polygon that neither pass changed is not copied into the
                                    ' result. Its slot stays empty and is trimmed away.
                                    If kekka = True Then
                                        '鉛直面の座標修正完了
                                        newPolygonCount += 1
                                        ' newPolygonCount rises at most once, so the face always lands at
                                        ' index 1.
                                        tmpr3D(newPolygonCount) = SetDataClass.SetPolygonData(SINTATE_Pol)
                                    End If

                                End If
                            End If
                        End If
                    End If

                End If

                '使わない配列の削除
                ReDim Preserve tmpr3D(0 To newPolygonCount)

                ' The trimmed array is merged even when it holds only the empty slot 0, for
                ' example when rassyID was not in zuID or no pass moved any corner.
                Call Poly3D.MergePolygonsIntoModel(tmpr3D)
            End If

            ' The same trimmed array that was merged is returned. Its UBound is 1 when a corrected
            ' face was added and 0 otherwise.
            r3D = tmpr3D

            Return r3D

        End Function


    End Class

End Namespace
