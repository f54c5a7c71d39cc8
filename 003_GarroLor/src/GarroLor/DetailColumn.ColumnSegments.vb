' Builds the drawing elements for one column main bar record in the shared _detailStructure and
' appends them to the caller's points array. Both routines read the record's two MainPoints and
' order them by MainOrgDataBui. They cut the bar line with horizontal planes at given floor levels
' through CoordTool.CalcCrossLinePlane. They then push ColumnElement entries whose Thickness and
' TekMark come from the record's Kei. AddColumnSegments and the kai = 0 branch of AddColumnPlates
' produce a straight run, plus, below the under level, a three-point Kind 12 element and a short
' tail; kai > 0 instead cuts at a computed level and adds two eight-point plates.
Imports System.Math

Namespace GarroLor
Partial Public Class DetailColumn

  '柱の中芯を求める処理
  Private Shared Sub AddColumnSegments(pos As String,
                    shukiRec As Integer, topUnder As Boolean, topLength As Double, underLength As Double,
                    topFL As Double, underFL As Double, kaText As String, DetRec As Integer,
                    ByRef endPointNum As Integer, ByRef points() As ColumnElement)
    ' The results come back through the ByRef endPointNum and points. topUnder is passed ByVal and
    ' is overwritten below, so the caller's value is never read. Nothing is appended when
    ' MainOrgDataBui is 1 or when the plane cut lands exactly on the first point.
    Dim ptx1, pty1, ptz1, ptx2, pty2, ptz2 As Double
    Dim d, e, f As Double
    Dim sikiX1, sikiY1, sikiZ1 As Double
    Dim triX1, triY1, triZ1, triX2, triY2, triZ2 As Double
    Dim boxX, boxY, boxZ As Double

    Dim tekMark As String = ""
    Dim tekName As String = ""
    Dim tekNo As Double

    ' Splits "D" plus the record's Kei into a mark and a numeric suffix returned through tekName.
    ' An empty mark falls back to "D". tekNo, the parsed suffix, is stored as Thickness and is
    ' also the unit for every offset computed below.
    tekMark = Detail3D.SplitNumericSuffix("D" & _detailStructure.Shukins(shukiRec).Kei, tekName)

    If tekMark = "" Then
      tekMark = "D"
    End If

    ' Val stops at the first non-numeric character and yields 0 for an empty suffix, which makes
    ' every tekNo-based offset zero.
    tekNo = Val(tekName)

    ' With MainOrgDataBui = 1 the whole routine is skipped, so only -1 and other non-1 values
    ' reach the geometry.
    If _detailStructure.Shukins(shukiRec).MainOrgDataBui <> 1 Then
      'もとデータがXYのマイナス方向なので反転

      Select Case _detailStructure.Shukins(shukiRec).MainOrgDataBui
        ' For -1 the stored order is kept, and any other value swaps the points. In both cases pt1
        ' is the end every appended run starts from, and pt2 only fixes the line's direction.
        Case -1
          ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
          pty1 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
          ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
          ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
          pty2 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
          ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
        Case Else
          ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
          pty1 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
          ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
          ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
          pty2 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
          ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
      End Select

      ' True selects the under-FL branch with the box, triangle and tail; the checks below can
      ' only switch it to False, which selects the slab-top branch.
      topUnder = True
      '上下がどっちか確認
      If pos = "FCCHAI" Then
        ' topLength acts as a selector, not a length. 0 always picks slab top, 1 picks it when
        ' MainPointNot ends in 2, and 2 picks it when MainPointNot does not end in 0; any other
        ' value keeps True. Example: topLength 1 with MainPointNot 12 gives 12 Mod 10 = 2, so
        ' False.
        Select Case topLength
          Case 0
            'FCCHAIの場合、梁と接する場合は避ける
            topUnder = False
          Case 1
            '上階はFLの点が柱側なので、FLと接する柱側は避ける
            If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 = 2 Then
              topUnder = False
            End If
          Case 2
            '下階はFLの点がボックス側なので、FLと接しない場合は避ける
            If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 <> 0 Then
              topUnder = False
            End If
        End Select
      Else
        '通常の仕上に対して
        Select Case underLength
          ' underLength is a selector here too. 0 always picks slab top, 1 picks it when
          ' MainPointNot ends in 2, and every other value, 2 included, keeps the under branch.
          Case 0
            topUnder = False
          Case 1
            If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 = 2 Then
              topUnder = False
            End If
        End Select
      End If

      ' The plane coefficients (0, 0, 1, -topFL) describe z = topFL, so the cut is where the bar
      ' line reaches that level. Example: pt1 (0,0,0), pt2 (0,0,5000) and topFL 3000 give
      ' (0,0,3000).
      If topUnder = False Then
        'スラブ上
        CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -topFL, sikiX1, sikiY1, sikiZ1)
        ' Only an exact zero distance is rejected, so a run is skipped just when pt1 already lies
        ' on the plane.
        If Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1)) <> 0 Then

          ' UBound needs points to be an allocated array. The new element always goes one past the
          ' current top index, and endPointNum reports that index back to the caller.
          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)

          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
          ' Points is filled from index 1, so ReDim to 2 gives the two used slots plus an unused
          ' index 0.
          ReDim points(endPointNum).Points(2)
          points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = ptx1, .y = pty1, .z = ptz1}
          points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}
        End If
      Else

        'スラブ下(ボックス下)
        CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -underFL, sikiX1, sikiY1, sikiZ1)
        ' Here the cut is at z = underFL, and a non-zero run adds three elements in a fixed order:
        ' run, Kind 12 element, tail.
        If Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1)) <> 0 Then
          ' d is half of (spacing factor + 1) times tekNo. Example: a factor of 3 and tekNo 13
          ' give d = 4 * 13 / 2 = 26.
          d = Detail3D.GetBarSpacingFactor(tekNo, 2)
          d = (d + 1) * tekNo / 2
          '2点目x3点目移動
          CoordTool.CalcMove3D(sikiX1, sikiY1, sikiZ1, 0, 0, 0, _
                               _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                               d, ptx2, pty2, ptz2)

          ' The previous call offset the cut point by d along the direction from the origin to
          ' MainVec and wrote it into pt2, so the original second point is gone from here on. This
          ' call places the box corner from pt2 toward pt1, along siki-to-pt1. The distance is d,
          ' plus the height gap ptz2 - sikiZ1, plus half a bar size.
          CoordTool.CalcMove3D(ptx2, pty2, ptz2, sikiX1, sikiY1, sikiZ1, _
                               ptx1, pty1, ptz1, d + (ptz2 - sikiZ1) + tekNo / 2, boxX, boxY, boxZ)


          '元の点に戻す
          CoordTool.CalcMove3D(boxX, boxY, boxZ, 0, 0, 0, _
                                _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                               -d, sikiX1, sikiY1, sikiZ1)

          ' The preceding move shifted the box corner back by -d along MainVec and stored it in
          ' siki. So this run ends at that shifted point, not at the plain plane cut.
          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)

          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
          ReDim points(endPointNum).Points(2)
          points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = ptx1, .y = pty1, .z = ptz1}
          points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}

          'スラブラインの長さ求める
          e = Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1))

          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)

          ' Kind 12 with PointNum -180 holds three points. Points(1) is the box corner and
          ' Points(3) is the shifted cut point. Points(2) is not a position: it is the cross
          ' product of (siki - pt1) with the negated MainVec, a vector perpendicular to both.
          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 12, .Thickness = tekNo, .TekMark = tekMark, .PointNum = -180, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
          ReDim points(endPointNum).Points(3)
          points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = boxX, .y = boxY, .z = boxZ}
          ' Example: pt1 (0,0,0), siki (0,0,100) and MainVec (1,0,0) give (0, -100, 0). The vector
          ' becomes zero when the run is parallel to MainVec.
          points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = (sikiY1 - pty1) * -_detailStructure.Shukins(shukiRec).MainVecZ - (sikiZ1 - ptz1) * -_detailStructure.Shukins(shukiRec).MainVecY,
                                                      .y = (sikiZ1 - ptz1) * -_detailStructure.Shukins(shukiRec).MainVecX - (sikiX1 - ptx1) * -_detailStructure.Shukins(shukiRec).MainVecZ,
                                                      .z = (sikiX1 - ptx1) * -_detailStructure.Shukins(shukiRec).MainVecY - (sikiY1 - pty1) * -_detailStructure.Shukins(shukiRec).MainVecX}
          points(endPointNum).Points(3) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}


          f = (((Detail3D.GetBarSpacingFactor(tekNo, 2)) + 1) * tekNo / 2)

          '三角の内容物の移動
          '2点目x3点目移動
          CoordTool.CalcMove3D(sikiX1, sikiY1, sikiZ1, 0, 0, 0, _
                               _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                               d * 2, triX1, triY1, triZ1)

          ' tri1 is the shifted cut point moved 2d along MainVec. The tail runs from tri1 toward
          ' pt1, parallel to the bar, for 4 * tekNo. Example: d 26 and tekNo 13 start the tail 52
          ' off the cut point and make it 52 long.
          CoordTool.CalcMove3D(triX1, triY1, triZ1, sikiX1, sikiY1, sikiZ1, _
                               ptx1, pty1, ptz1, 4 * tekNo, triX2, triY2, triZ2)

          ' The tail is the last of the three elements the under branch appends; the slab-top
          ' branch appends only one.
          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)

          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
          ReDim points(endPointNum).Points(2)
          points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = triX1, .y = triY1, .z = triZ1}
          points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = triX2, .y = triY2, .z = triZ2}
        End If
      End If

    End If
  End Sub

  '柱の中芯を求める処理
  '数字は階数
  Private Shared Sub AddColumnPlates(kai As Integer, pos As String,
                    shukiRec As Integer, underLength As Double, baseFL As Double,
                    DetRec As Integer, topKai As Integer, underKai As Integer,
                    topFL As Double, underFL As Double,
                    ByRef endPointNum As Integer, ByRef points() As ColumnElement)
    ' kai chooses the mode. Above 0 builds a short run plus two plates; exactly 0 repeats the run,
    ' bend and tail logic with topKai and underKai as selectors; negative values add nothing.
    ' topFL and underFL matter only for kai = 0, and baseFL and underLength only for kai > 0.
    Dim ptx1, pty1, ptz1, ptx2, pty2, ptz2 As Double
    Dim d, e, f As Double
    Dim sikiX1, sikiY1, sikiZ1 As Double
    Dim triX1, triY1, triZ1, triX2, triY2, triZ2 As Double
    Dim boxX, boxY, boxZ As Double
    Dim topUnder As Boolean


    Dim tekMark As String = ""
    Dim tekName As String = ""
    Dim tekNo As Double


    Dim plateNo As Integer
    Dim sxmin, sx, sy, szmin, sz, sz2 As Double

    ' Same mark and size parsing as AddColumnSegments; here tekNo also keys the plate size lookup.
    tekMark = Detail3D.SplitNumericSuffix("D" & _detailStructure.Shukins(shukiRec).Kei, tekName)
    If tekMark = "" Then
      tekMark = "D"
    End If
    tekNo = Val(tekName)

    If kai > 0 Then

      ' As elsewhere, MainOrgDataBui = 1 skips all output for this record.
      If _detailStructure.Shukins(shukiRec).MainOrgDataBui <> 1 Then
        'もとデータがXYのマイナス方向なので反転

        Select Case _detailStructure.Shukins(shukiRec).MainOrgDataBui
          Case -1
            ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
            pty1 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
            ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
            ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
            pty2 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
            ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
          Case Else
            ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
            pty1 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
            ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
            ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
            pty2 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
            ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
        End Select


        ' Fills plateNo and the sizes sxmin, sx, sy, szmin, sz and sz2 for this bar size. sz2 is
        ' carried only inside PlateFlag below.
        Detail3D.TryGetPlateData(tekNo,
                       plateNo, sxmin, sx, sy, szmin, sz, sz2)


        ' An underLength of -1 takes the level from baseFL less _baseOffset. Otherwise f lies d
        ' above baseFL - underLength, where d is 12 bar sizes but at least underLength * MinRatio.
        ' Example: tekNo 13 gives d 156; with baseFL 3000, underLength 400 and 400 * MinRatio
        ' below 156, f = 3000 - 400 + 156 = 2756.
        If underLength <> -1 Then
          d = 12 * tekNo

          If d < underLength * MinRatio Then d = underLength * MinRatio

          f = baseFL - underLength + d
        Else
          f = baseFL - _baseOffset
        End If

        ' A level below pt1 would put the cut behind the start of the bar, so f is lifted to szmin
        ' above pt1.
        If f < ptz1 Then
          f = ptz1 + szmin
        End If

        CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -f, sikiX1, sikiY1, sikiZ1)
        ' A strictly positive run length is required; when pt1 lies on the plane, neither the run
        ' nor the plates are added.
        If Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1)) > 0 Then
          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)
          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
          ReDim points(endPointNum).Points(2)
          points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = ptx1, .y = pty1, .z = ptz1}
          points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}

          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)
          ' The first plate has PlateType (plateNo + 1) * 10 + 1: plateNo 2 gives 31, and the
          ' second plate then gets 32. PlateFlag packs tekNo and the six sizes as
          ' tekNo:sxmin*sx*sy*szmin*sz*sz2, and PosFlag copies MainPointNot.
          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 14, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 8, .Det3DRec = DetRec, .PosFlag = _detailStructure.Shukins(shukiRec).MainPointNot, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag _
              , .PlateType = (plateNo + 1) * 10 + 1, .PlateFlag = CStr(tekNo) + ":" + CStr(sxmin) + "*" + CStr(sx) + "*" + CStr(sy) + "*" + CStr(szmin) + "*" + CStr(sz) + "*" + CStr(sz2)}
          ReDim points(endPointNum).Points(8)


          ' Points 1 to 4 form an sx by sy rectangle, aligned to X and Y whatever the bar
          ' direction, centered where the bar line crosses z = f - sz.
          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -(f - sz), sikiX1, sikiY1, sikiZ1)

          Dim c As Integer
          ' Corners go (-x,-y), (+x,-y), (+x,+y), (-x,+y), counterclockwise seen from +Z. The
          ' second ring keeps the same order, so index n + 4 pairs with index n.
          For c = 1 To 4
            Select Case c
              Case 1
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sx / 2, .y = sikiY1 - sy / 2, .z = sikiZ1}
              Case 2
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sx / 2, .y = sikiY1 - sy / 2, .z = sikiZ1}
              Case 3
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sx / 2, .y = sikiY1 + sy / 2, .z = sikiZ1}
              Case 4
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sx / 2, .y = sikiY1 + sy / 2, .z = sikiZ1}
            End Select
          Next

          ' The second ring sits at z = f - szmin, which is also the lower face of the inner
          ' plate, so the two plates meet at that height.
          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -(f - szmin), sikiX1, sikiY1, sikiZ1)


          For c = 5 To 8
            Select Case c
              Case 5
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sx / 2, .y = sikiY1 - sy / 2, .z = sikiZ1}
              Case 6
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sx / 2, .y = sikiY1 - sy / 2, .z = sikiZ1}
              Case 7
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sx / 2, .y = sikiY1 + sy / 2, .z = sikiZ1}
              Case 8
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sx / 2, .y = sikiY1 + sy / 2, .z = sikiZ1}
            End Select
          Next

          endPointNum = UBound(points) + 1
          ReDim Preserve points(endPointNum)
          ' The second plate has CCDanmeFlag 2. It is a square that uses sxmin as the half-width
          ' source in both X and Y, spanning from z = f - szmin up to z = f.
          points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 2, .Kind = 14, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 8, .Det3DRec = DetRec, .PosFlag = _detailStructure.Shukins(shukiRec).MainPointNot, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag _
              , .PlateType = (plateNo + 1) * 10 + 2, .PlateFlag = CStr(tekNo) + ":" + CStr(sxmin) + "*" + CStr(sx) + "*" + CStr(sy) + "*" + CStr(szmin) + "*" + CStr(sz) + "*" + CStr(sz2)}
          ReDim points(endPointNum).Points(8)

          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -(f - szmin), sikiX1, sikiY1, sikiZ1)

          For c = 1 To 4

            Select Case c
              Case 1
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sxmin / 2, .y = sikiY1 - sxmin / 2, .z = sikiZ1}
              Case 2
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sxmin / 2, .y = sikiY1 - sxmin / 2, .z = sikiZ1}
              Case 3
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sxmin / 2, .y = sikiY1 + sxmin / 2, .z = sikiZ1}
              Case 4
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sxmin / 2, .y = sikiY1 + sxmin / 2, .z = sikiZ1}
            End Select
          Next

          ' The top ring is at the run's end level f, so this plate's upper face is level with the
          ' end of the Kind 11 run.
          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -f, sikiX1, sikiY1, sikiZ1)
          For c = 5 To 8
            Select Case c
              Case 5
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sxmin / 2, .y = sikiY1 - sxmin / 2, .z = sikiZ1}
              Case 6
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sxmin / 2, .y = sikiY1 - sxmin / 2, .z = sikiZ1}
              Case 7
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 + sxmin / 2, .y = sikiY1 + sxmin / 2, .z = sikiZ1}
              Case 8
                points(endPointNum).Points(c) = New CoordTool.Point3D With {.x = sikiX1 - sxmin / 2, .y = sikiY1 + sxmin / 2, .z = sikiZ1}
            End Select
          Next
        End If

      End If

    ElseIf kai = 0 Then


      ' For kai = 0 the reorder, selector and geometry copy AddColumnSegments. A change in one
      ' copy must be mirrored in the other for both to draw the same shape.
      If _detailStructure.Shukins(shukiRec).MainOrgDataBui <> 1 Then
        'もとデータがXYのマイナス方向なので反転
        Select Case _detailStructure.Shukins(shukiRec).MainOrgDataBui
          Case -1
            ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
            pty1 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
            ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
            ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
            pty2 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
            ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
          Case Else
            ptx1 = _detailStructure.Shukins(shukiRec).MainPoints(2).x
            pty1 = _detailStructure.Shukins(shukiRec).MainPoints(2).y
            ptz1 = _detailStructure.Shukins(shukiRec).MainPoints(2).z
            ptx2 = _detailStructure.Shukins(shukiRec).MainPoints(1).x
            pty2 = _detailStructure.Shukins(shukiRec).MainPoints(1).y
            ptz2 = _detailStructure.Shukins(shukiRec).MainPoints(1).z
        End Select


        ' Here topUnder is local and starts True. topKai 0, topKai 1 with MainPointNot ending in
        ' 2, or topKai 2 with MainPointNot not ending in 0 switch to slab top; without FCCHAI,
        ' underKai 0, or 1 with MainPointNot ending in 2, do the same.
        topUnder = True
        '上下がどっちか確認
        If pos = "FCCHAI" Then
          Select Case topKai
            Case 0
              'FCCHAIの場合、梁と接する場合は避ける
              topUnder = False
            Case 1
              '上階はFLの点が柱側なので、FLと接する柱側は避ける
              If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 = 2 Then
                topUnder = False
              End If
            Case 2
              '下階はFLの点がボックス側なので、FLと接しない場合は避ける
              If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 <> 0 Then
                topUnder = False
              End If
          End Select
        Else
          '通常の仕上に対して
          Select Case underKai
            Case 0
              topUnder = False
            Case 1
              If _detailStructure.Shukins(shukiRec).MainPointNot Mod 10 = 2 Then
                topUnder = False
              End If
          End Select
        End If

        If topUnder = False Then
          'スラブ上
          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -topFL, sikiX1, sikiY1, sikiZ1)
          ' Same single-run rule as the slab-top case in AddColumnSegments: nothing is added when
          ' pt1 sits exactly on z = topFL.
          If Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1)) <> 0 Then
            endPointNum = UBound(points) + 1
            ReDim Preserve points(endPointNum)
            points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
            ReDim points(endPointNum).Points(2)
            points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = ptx1, .y = pty1, .z = ptz1}
            points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}
          End If
        Else

          'スラブ下(ボックス下)
          CoordTool.CalcCrossLinePlane(ptx1, pty1, ptz1, ptx2, pty2, ptz2, 0, 0, 1, -underFL, sikiX1, sikiY1, sikiZ1)
          If Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1)) <> 0 Then
            ' Same d as in AddColumnSegments. The first move below again overwrites pt2 before the
            ' box corner is placed.
            d = Detail3D.GetBarSpacingFactor(tekNo, 2)
            d = (d + 1) * tekNo / 2
            '2点目x3点目移動
            CoordTool.CalcMove3D(sikiX1, sikiY1, sikiZ1, 0, 0, 0, _
                                 _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                                 d, ptx2, pty2, ptz2)

            CoordTool.CalcMove3D(ptx2, pty2, ptz2, sikiX1, sikiY1, sikiZ1, _
                                 ptx1, pty1, ptz1, d + (ptz2 - sikiZ1) + tekNo / 2, boxX, boxY, boxZ)

            '元の点に戻す
            CoordTool.CalcMove3D(boxX, boxY, boxZ, 0, 0, 0, _
                                  _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                                 -d, sikiX1, sikiY1, sikiZ1)

            ' This run ends at the cut point after it was shifted back by -d from the box corner.
            endPointNum = UBound(points) + 1
            ReDim Preserve points(endPointNum)
            points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
            ReDim points(endPointNum).Points(2)
            points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = ptx1, .y = pty1, .z = ptz1}
            points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}

            'スラブラインの長さ求める
            e = Sqrt((sikiX1 - ptx1) * (sikiX1 - ptx1) + (sikiY1 - pty1) * (sikiY1 - pty1) + (sikiZ1 - ptz1) * (sikiZ1 - ptz1))

            endPointNum = UBound(points) + 1
            ReDim Preserve points(endPointNum)

            points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 12, .Thickness = tekNo, .TekMark = tekMark, .PointNum = -180, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
            ReDim points(endPointNum).Points(3)
            points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = boxX, .y = boxY, .z = boxZ}
            ' The same cross product as in AddColumnSegments, taken as a direction vector rather
            ' than offset from any point.
            points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = (sikiY1 - pty1) * -_detailStructure.Shukins(shukiRec).MainVecZ - (sikiZ1 - ptz1) * -_detailStructure.Shukins(shukiRec).MainVecY,
                                                        .y = (sikiZ1 - ptz1) * -_detailStructure.Shukins(shukiRec).MainVecX - (sikiX1 - ptx1) * -_detailStructure.Shukins(shukiRec).MainVecZ,
                                                        .z = (sikiX1 - ptx1) * -_detailStructure.Shukins(shukiRec).MainVecY - (sikiY1 - pty1) * -_detailStructure.Shukins(shukiRec).MainVecX}
            points(endPointNum).Points(3) = New CoordTool.Point3D With {.x = sikiX1, .y = sikiY1, .z = sikiZ1}


            f = (((Detail3D.GetBarSpacingFactor(tekNo, 2)) + 1) * tekNo / 2)

            '三角の内容物の移動
            '2点目x3点目移動
            CoordTool.CalcMove3D(sikiX1, sikiY1, sikiZ1, 0, 0, 0, _
                                 _detailStructure.Shukins(shukiRec).MainVecX, _detailStructure.Shukins(shukiRec).MainVecY, _detailStructure.Shukins(shukiRec).MainVecZ, _
                                 d * 2, triX1, triY1, triZ1)

            ' The tail starts 2d along MainVec from the shifted cut point and runs toward pt1 for
            ' four bar sizes.
            CoordTool.CalcMove3D(triX1, triY1, triZ1, sikiX1, sikiY1, sikiZ1, _
                                 ptx1, pty1, ptz1, 4 * Val(tekNo), triX2, triY2, triZ2)

            ' This tail is the last of the three elements the kai = 0 under branch appends.
            endPointNum = UBound(points) + 1
            ReDim Preserve points(endPointNum)
            points(endPointNum) = New ColumnElement() With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = tekNo, .TekMark = tekMark, .PointNum = 2, .Det3DRec = DetRec, .ShukinRec = shukiRec, .ShukinNo = _detailStructure.Shukins(shukiRec).MainPointFlag}
            ReDim points(endPointNum).Points(2)
            points(endPointNum).Points(1) = New CoordTool.Point3D With {.x = triX1, .y = triY1, .z = triZ1}
            points(endPointNum).Points(2) = New CoordTool.Point3D With {.x = triX2, .y = triY2, .z = triZ2}


          End If
        End If
      End If
    End If


  End Sub

End Class
End Namespace
