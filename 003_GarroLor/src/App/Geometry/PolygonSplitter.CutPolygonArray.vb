' Trims one member polygon at its start and end so that each end stops at a face of the column or
' stud joined there, changing the passed polygon3d in place. The member's record is found in
' KOBAhai and copied into the shared FileFormat.KobanHatch, whose node IDs, auto flags and Sigu
' values drive the rest of the work. The joined members are taken from polygon3d.Connect by their
' BUI (1 for start, 2 for end). For each end, the member line PA–PB is intersected with the side
' faces of every solid of the joined member, and the chosen face plane cuts the matching corners
' of polygon3d's solids. A cut is written back only if the check points stay within
' CalcSub.Tolerance. Any trimmed result is stored in ret, and ret is always merged into the model
' before it is returned.
Option Strict Off
Option Explicit On

Imports System.Math
Imports GarroLor

Namespace App.Geometry
    Partial Friend Class PolygonSplitter

        ''' <summary>
        ''' Trims the start and/or end of polygon polygonNo to the nearest face of the column
        ''' (LineID 3002) or stud (LineID 3702) joined at that end. polygon3d is changed in place.
        ''' When ConnectFlags(12) is off, the result is Nothing. Otherwise the result is a 1-based array,
        ''' with slot 0 never filled, and it is merged into the model before returning.
        ''' </summary>
        Private Shared Function CutPolygonArray(ByVal polygonNo As Integer, ByRef polygon3d As FileFormat.Polygon3DArrayxStructure, ByVal targetNos() As Integer, ByVal cutNos() As Integer, ByVal jointNos() As Integer) As FileFormat.Polygon3DArrayxStructure()

            ' Stays Nothing when ConnectFlags(12) is off, because the ReDim and the merge below
            ' both sit inside that If.
            Dim ret() As FileFormat.Polygon3DArrayxStructure = Nothing
            ' Counts the filled slots of ret. Only polygon3d is ever stored, so it ends as 0 or 1.
            Dim polyCount As Integer = 0

            If Poly3D.MemberFlags.ConnectFlags(12) Then
                ' Sized to PolygonCount only as a working buffer. It is shrunk to polyCount at
                ' Exit_Function.
                ReDim ret(Poly3D.PolygonCount)
                Dim manageFlag As Boolean = False
                Dim pickFlag As Boolean = False

                ' Slot 0 of targetNos is never examined. If polygonNo is absent, both flags stay
                ' False and control drops to Exit_Function with polyCount 0.
                For i As Integer = 1 To UBound(targetNos)
                    If targetNos(i) = polygonNo Then
                        manageFlag = True
                        pickFlag = True
                        Exit For
                    End If
                Next

                If manageFlag AndAlso pickFlag Then

                    ' Per-component point tables (x, y, z) for polygon3d's solids, filled at the
                    ' SetPolygonPoint call. Each row is one solid. Column 0 holds -1 for a row
                    ' given as an axis (points 1 and 2); otherwise columns 1–8 hold the corners.
                    Dim balkaiHaihunList(0, 0) As Double
                    Dim balkaiHaihvnList(0, 0) As Double
                    Dim balkaiHaihwnList(0, 0) As Double

                    Dim hatchFound As Boolean = False
                    '接続している火打梁のレコード番号を取得
                    For i As Integer = 1 To UBound(Poly3D.AllData.KOBAhai)
                        ' Matches on GID = polygon3d.HaiRec. The match is copied into the shared
                        ' FileFormat.KobanHatch, which the steps below read for nodes, flags and
                        ' Fugo.
                        If Poly3D.AllData.KOBAhai(i).GID = polygon3d.HaiRec Then
                            FileFormat.KobanHatch = SetDataClass.SetKOBAhai(Poly3D.AllData.KOBAhai(i))
                            hatchFound = True
                            Exit For
                        End If
                    Next
                    ' Runs even when nothing matched, so KobanHatch may still hold an earlier
                    ' record. The hatchFound test on the next check is what ends the work in that
                    ' case.
                    SCLib4.RemoveSpaces(FileFormat.KobanHatch.Fugo)

                    Dim node1 As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
                    ' A missing record or start node jumps to Exit_Function. ret is then cut to
                    ' slot 0 and merged with nothing trimmed.
                    If Not hatchFound OrElse node1.ID = 0 Then GoTo Exit_Function
                    Dim node2 As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
                    If node2.ID = 0 Then GoTo Exit_Function

                    Dim s1bX As Integer, s1bY As Integer, s1bZ As Integer
                    ' The returned coordinates are not needed further. A failed read of either end
                    ' node still abandons the whole trim.
                    If Not CalcSub.GetNodeCoordinates(node1, s1bX, s1bY, s1bZ, "", "", "") Then GoTo Exit_Function
                    Dim s2bX As Integer, s2bY As Integer, s2bZ As Integer
                    If Not CalcSub.GetNodeCoordinates(node2, s2bX, s2bY, s2bZ, "", "", "") Then GoTo Exit_Function

                    '情報の取得
                    Dim bs1Fl As Integer = s1bZ
                    Dim bs2Fl As Integer = s2bZ

                    '火打梁と接続する土台があるか確認
                    Dim dtaiHaiHai As String = String.Empty
                    ' A zero result from SetBBBstaData for this Fugo ends the work without
                    ' trimming.
                    If SetDataClass.SetBBBstaData(FileFormat.KobanHatch.Fugo, dtaiHaiHai) = 0 Then GoTo Exit_Function

                    ' These start and end coordinates of polygon3d form line PA–PB. The joined
                    ' member's faces are intersected with this line.
                    Dim s1X As Double = polygon3d.SinSx
                    Dim s1Y As Double = polygon3d.SinSy
                    Dim s1Z As Double = polygon3d.SinSz
                    Dim s2X As Double = polygon3d.SinEx
                    Dim s2Y As Double = polygon3d.SinEy
                    Dim s2Z As Double = polygon3d.SinEz

                    Dim PA As New CoordTool.Point3D(s1X, s1Y, s1Z)
                    Dim PB As New CoordTool.Point3D(s2X, s2Y, s2Z)

                    ' Plan (XY) direction from start to end, in degrees. It is passed to
                    ' SetCylinderBox so that a round section gets a box aligned with this member.
                    Dim dtaiHaiHaiAngle1 As Double = CoordTool.PointPointDegree360(s1X, s1Y, s2X, s2Y)

                    'POINT設定
                    SetDataClass.SetPolygonPoint(polygon3d, balkaiHaihunList, balkaiHaihvnList, balkaiHaihwnList)

                    ' Filled by BuildIndexPairs with solid row numbers. itemHaihaiNO lists the
                    ' rows cut at the start and itemHaihoNO those cut at the end. Slot 0 is unused
                    ' because the loops start at 1.
                    Dim itemHaihaiNO(0) As Integer '面のID格納
                    Dim itemHaihoNO(0) As Integer
                    ' These shared fields are zeroed each time the work gets this far, before the
                    ' index lists are built.
                    FileFormat.GirderGroupHatch.DeLengS = 0.0#
                    FileFormat.GirderGroupHatch.Joint.SL = 0.0#
                    FileFormat.GirderGroupHatch.Joint.EL = 0.0#
                    Call BuildIndexPairs(balkaiHaihunList, itemHaihaiNO, itemHaihoNO)

                    Dim KakaribaHaiAngle1 As Double
                    KakaribaHaiAngle1 = Abs(dtaiHaiHaiAngle1)

                    '接続データを作成して、交線を探索
                    Dim newConnect(2) As Integer
                    ' Each Connect entry points by ConnectHaiRec into PolygonArray. Its BUI tells
                    ' which end of this member it sits at.
                    Dim cnt As Integer = UBound(polygon3d.Connect)
                    For i As Integer = 1 To cnt
                        Dim connHaiRec As Integer = polygon3d.Connect(i).ConnectHaiRec
                        Dim buiNo As Integer = polygon3d.Connect(i).BUI

                        ' Only ShasID and SpstID members are kept; every other kind of joined
                        ' member is skipped.
                        Dim lineCode As Integer = Poly3D.AllData.PolygonArray(connHaiRec).LineID

                        If lineCode <> CadLineID.ShasID AndAlso lineCode <> CadLineID.SpstID Then
                            Continue For
                        End If

                        ' A later entry with the same BUI overwrites an earlier one, so the last
                        ' qualifying member per end wins. BUI values other than 1 and 2 are
                        ' ignored, and newConnect(j) = 0 means nothing is joined at that end.
                        If buiNo = 1 Then
                            newConnect(buiNo) = connHaiRec
                        End If

                        If buiNo = 2 Then
                            newConnect(buiNo) = connHaiRec
                        End If

                    Next i

                    '交わる材があったときのみ交点計算を行う
                    manageFlag = False
                    ' From here the two flags are reused. manageFlag records that the start was
                    ' trimmed and pickFlag that the end was trimmed.
                    pickFlag = False
                    ' j = 1 handles the start (AutoFlagS, Sigu.S, newConnect(1), itemHaihaiNO). j
                    ' = 2 handles the end (AutoFlagE, Sigu.E, newConnect(2), itemHaihoNO).
                    For j As Integer = 1 To 2

                        ' An end whose auto flag is 0 is left untouched.
                        If (j = 1) AndAlso (FileFormat.KobanHatch.AutoFlagS = 0) Then
                            Continue For
                        End If
                        If (j = 2) AndAlso (FileFormat.KobanHatch.AutoFlagE = 0) Then
                            Continue For
                        End If

                        Dim tuchiHoriDan As Boolean = False
                        ' Offset used to pull the joined member's corners inward when the Sigu
                        ' value for this end is 1.
                        Dim genSetteiDantouPinAki As Double = JobData.BuildSettings.Kutai.PinAki

                        If (j = 1) AndAlso (FileFormat.KobanHatch.Sigu.S = 1) Then
                            tuchiHoriDan = True
                        End If

                        If (j = 2) AndAlso (FileFormat.KobanHatch.Sigu.E = 1) Then
                            tuchiHoriDan = True
                        End If

                        If (newConnect(j) > 0) Then

                            ' Double.MaxValue marks that no face has been hit yet. The test after
                            ' the solid loop relies on this.
                            Dim Lx As Double = Double.MaxValue
                            Dim crossPlane As New CoordTool.Plane3D()

                            Dim tuchiHoriID As Integer = newConnect(j)
                            Dim hariBalkaiNode1 As New FileFormat.KEINODExStructure
                            Dim hariBalkaiNode2 As New FileFormat.KEINODExStructure

                            ' Column and stud records are looked up in different tables, by
                            ' GroupId and GID respectively. Each is copied into its own shared
                            ' FileFormat record; if no record matches, that shared record keeps
                            ' its previous content.
                            Select Case Poly3D.AllData.PolygonArray(tuchiHoriID).LineID
                                Case CadLineID.ShasID
                                    For k As Integer = 1 To UBound(Poly3D.AllData.CChai)
                                        If Poly3D.AllData.CChai(k).GroupId = Poly3D.AllData.PolygonArray(tuchiHoriID).HaiRec Then

                                            FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(k))

                                            Exit For
                                        End If
                                    Next
                                    SCLib4.RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo)

                                    '柱の端点を取得する
                                    hariBalkaiNode1 = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                                    ' A missing end node skips only this end: nextConnect3
                                    ' continues with the next j.
                                    If hariBalkaiNode1.ID = 0 Then GoTo nextConnect3

                                    hariBalkaiNode2 = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                                    If hariBalkaiNode2.ID = 0 Then GoTo nextConnect3

                                    ' ColumnCoreSettings is filled from CCCSTA for a column here,
                                    ' and from PPPSTA for a stud in the other branch, both at the
                                    ' member's StaRec.
                                    FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(tuchiHoriID).StaRec).Clone
                                Case CadLineID.SpstID
                                    For k As Integer = 1 To UBound(Poly3D.AllData.PPhai)
                                        If Poly3D.AllData.PPhai(k).GID = Poly3D.AllData.PolygonArray(tuchiHoriID).HaiRec Then
                                            FileFormat.PilePlanHatch = SetDataClass.SetPPPhai(Poly3D.AllData.PPhai(k))
                                            Exit For
                                        End If
                                    Next
                                    SCLib4.RemoveSpaces(FileFormat.PilePlanHatch.Fugo)

                                    '間柱の端点を取得する
                                    hariBalkaiNode1 = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.BNodeID)
                                    If hariBalkaiNode1.ID = 0 Then GoTo nextConnect3

                                    hariBalkaiNode2 = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.TNodeID)
                                    If hariBalkaiNode2.ID = 0 Then GoTo nextConnect3

                                    FileFormat.ColumnCoreSettings = JobData.PPPSTA(Poly3D.AllData.PolygonArray(tuchiHoriID).StaRec).Clone
                            End Select

                            Dim h1X As Integer, h1Y As Integer, h1Z As Integer
                            ' As for this member, only the success of the coordinate read is used.
                            ' A failure skips this end.
                            If Not CalcSub.GetNodeCoordinates(hariBalkaiNode1, h1X, h1Y, h1Z, "", "", "") Then GoTo nextConnect3
                            Dim h2X As Integer, h2Y As Integer, h2Z As Integer
                            If Not CalcSub.GetNodeCoordinates(hariBalkaiNode2, h2X, h2Y, h2Z, "", "", "") Then GoTo nextConnect3

                            Dim balCsl(0, 0) As Double, balCsw(0, 0) As Double, balCsh(0, 0) As Double
                            ' The joined member's solids go through the same point-table form as
                            ' polygon3d. BuildCoordinateTable then turns them into rows of box
                            ' corners or axis data.
                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(tuchiHoriID), balCsl, balCsw, balCsh)

                            'planeを生成
                            Dim ptX(0, 0) As Double, ptY(0, 0) As Double, ptZ(0, 0) As Double
                            PolygonBuilder2.BuildCoordinateTable(balCsl, balCsw, balCsh, ptX, ptY, ptZ)

                            For iiiii As Integer = 1 To UBound(ptX, 1)
                                Dim SolidPoint(8) As CoordTool.Point3D

                                ' A row marked -1 is round. Its radius sits in ptY column 0 and
                                ' its axis ends in columns 1 and 2. SetCylinderBox replaces it
                                ' with an eight-corner box so the face test below works the same
                                ' for both shapes.
                                If ptX(iiiii, 0) = -1 Then
                                    Dim radius As Double = ptY(iiiii, 0)
                                    Dim cylStart As New CoordTool.Point3D(ptX(iiiii, 1), ptY(iiiii, 1), ptZ(iiiii, 1))
                                    Dim cylEnd As New CoordTool.Point3D(ptX(iiiii, 2), ptY(iiiii, 2), ptZ(iiiii, 2))
                                    CalcSub.SetCylinderBox(cylStart, cylEnd, radius, dtaiHaiHaiAngle1, SolidPoint)
                                Else
                                    For a As Integer = 1 To 8
                                        SolidPoint(a) = New CoordTool.Point3D(ptX(iiiii, a), ptY(iiiii, a), ptZ(iiiii, a))
                                    Next
                                End If

                                ' When the Sigu value is 1, each corner is moved by PinAki using
                                ' two neighbours on its own four-corner face (1–4 or 5–8). For
                                ' example, corner 1 uses corners 2 and 4, and corner 6 uses
                                ' corners 5 and 7.
                                If tuchiHoriDan Then
                                    ' Moves go into a separate array, so every corner is computed
                                    ' from the unmoved SolidPoint values. The order of the loop
                                    ' therefore does not change the result.
                                    Dim movedPoint(8) As CoordTool.Point3D
                                    Dim sinkenN As Integer
                                    Dim sinkenB As Integer
                                    Dim sinkenH As Integer
                                    For a As Integer = 1 To 8
                                        Select Case a
                                            Case 1
                                                sinkenN = 1 : sinkenB = 2 : sinkenH = 4
                                            Case 2
                                                sinkenN = 2 : sinkenB = 1 : sinkenH = 3
                                            Case 3
                                                sinkenN = 3 : sinkenB = 2 : sinkenH = 4
                                            Case 4
                                                sinkenN = 4 : sinkenB = 1 : sinkenH = 3
                                            Case 5
                                                sinkenN = 5 : sinkenB = 6 : sinkenH = 8
                                            Case 6
                                                sinkenN = 6 : sinkenB = 5 : sinkenH = 7
                                            Case 7
                                                sinkenN = 7 : sinkenB = 6 : sinkenH = 8
                                            Case 8
                                                sinkenN = 8 : sinkenB = 5 : sinkenH = 7
                                        End Select
                                        Dim sinkenPoint As New CoordTool.Point3D
                                        movedPoint(sinkenN) = New CoordTool.Point3D
                                        ' The first move uses neighbour sinkenB. The second starts
                                        ' from that result and uses neighbour sinkenH, with the
                                        ' same distance.
                                        CoordTool.CalcMove3D(SolidPoint(sinkenN), SolidPoint(sinkenB), SolidPoint(sinkenN), genSetteiDantouPinAki, sinkenPoint)
                                        CoordTool.CalcMove3D(sinkenPoint, SolidPoint(sinkenH), SolidPoint(sinkenN), genSetteiDantouPinAki, movedPoint(sinkenN))
                                    Next
                                    For kk As Integer = 1 To 8
                                        SolidPoint(kk) = New CoordTool.Point3D(movedPoint(kk))
                                    Next
                                End If

                                Dim hssPointNumMin As Integer
                                Dim hssPointNumMax As Integer
                                Dim hssPointXMax As Integer
                                Dim hssPointYMax As Integer

                                '当たり判定
                                For i2 As Integer = 1 To 4
                                    ' The four side faces are (1,2,6,5), (2,3,7,6), (3,4,8,7) and
                                    ' (4,1,5,8). Faces 1–2–3–4 and 5–6–7–8 are not tested.
                                    Select Case i2
                                        Case 1
                                            hssPointNumMin = 1
                                            hssPointNumMax = 2
                                            hssPointXMax = 6
                                            hssPointYMax = 5
                                        Case 2
                                            hssPointNumMin = 2
                                            hssPointNumMax = 3
                                            hssPointXMax = 7
                                            hssPointYMax = 6
                                        Case 3
                                            hssPointNumMin = 3
                                            hssPointNumMax = 4
                                            hssPointXMax = 8
                                            hssPointYMax = 7
                                        Case 4
                                            hssPointNumMin = 4
                                            hssPointNumMax = 1
                                            hssPointXMax = 5
                                            hssPointYMax = 8
                                    End Select
                                    Dim bus As New CoordTool.BoundingBox3D
                                    ' The extent of the four face corners bounds the hit test. The
                                    ' plane is infinite, so a crossing must also fall inside this
                                    ' box in X and Y, with a 0.00001 margin; Z is not checked.
                                    CoordTool.MinMax3D(SolidPoint(hssPointNumMin), 0.0, bus)
                                    CoordTool.MinMax3D(SolidPoint(hssPointNumMax), 0.0, bus)
                                    CoordTool.MinMax3D(SolidPoint(hssPointXMax), 0.0, bus)
                                    CoordTool.MinMax3D(SolidPoint(hssPointYMax), 0.0, bus)
                                    ' The plane runs through the first three corners of the face.
                                    ' The fourth corner only widens the bounding box.
                                    Dim ass1 As New CoordTool.Plane3D(SolidPoint(hssPointNumMin), SolidPoint(hssPointNumMax), SolidPoint(hssPointXMax))
                                    Dim crossPoint As New CoordTool.Point3D
                                    ' A result of -1 from CalcCrossLinePlane means no usable
                                    ' crossing point, so that face is ignored.
                                    If CoordTool.CalcCrossLinePlane(PA, PB, ass1, crossPoint) <> -1 AndAlso
                                       (bus.Xmin - 0.00001 <= crossPoint.x And crossPoint.x <= bus.Xmax + 0.00001) AndAlso
                                       (bus.Ymin - 0.00001 <= crossPoint.y And crossPoint.y <= bus.Ymax + 0.00001) Then
                                        Dim newd As Double = 0
                                        ' Distance is measured from the opposite end, so the
                                        ' smallest value picks the face nearest that far end.
                                        ' Example: member from x=0 to x=1000, column faces crossed
                                        ' at x=-100 and x=100 when j=1. The distances from PB are
                                        ' 1100 and 900, so the face at x=100, the one facing the
                                        ' member, is kept.
                                        If j = 1 Then
                                            newd = CoordTool.PointPointDist3D(PB, crossPoint)
                                        Else
                                            newd = CoordTool.PointPointDist3D(PA, crossPoint)
                                        End If
                                        ' Lx keeps the minimum over all four faces of all solids
                                        ' of the joined member. crossPlane keeps a copy of that
                                        ' face's normal and offset.
                                        If Lx > newd Then
                                            Lx = newd
                                            crossPlane = New CoordTool.Plane3D(ass1.NormalX, ass1.NormalY, ass1.NormalZ, ass1.Offset)
                                        End If
                                    End If
                                Next
                            Next
                            ' Reached only if at least one face passed the hit test. Otherwise
                            ' this end stays as it was.
                            If Lx < Double.MaxValue Then
                                Dim PoA As Double = crossPlane.NormalX
                                Dim PoB As Double = crossPlane.NormalY
                                Dim PoC As Double = crossPlane.NormalZ
                                Dim PoD As Double = crossPlane.Offset
                                If j = 1 Then
                                    For i2 As Integer = 1 To UBound(itemHaihaiNO)
                                        Dim IntK As Integer = itemHaihaiNO(i2)
                                        ' Column 0 = -1 marks an axis row, as in the joined
                                        ' member's table.
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            Dim x1 As Double = balkaiHaihunList(IntK, 1)
                                            Dim y1 As Double = balkaiHaihvnList(IntK, 1)
                                            Dim z1 As Double = balkaiHaihwnList(IntK, 1)

                                            Dim x2 As Double = balkaiHaihunList(IntK, 2)
                                            Dim y2 As Double = balkaiHaihvnList(IntK, 2)
                                            Dim z2 As Double = balkaiHaihwnList(IntK, 2)

                                            Dim CX As Double, CY As Double, CZ As Double
                                            ' Only point 1 of an axis row is replaced. If the axis
                                            ' does not cross the plane, the point keeps its value.
                                            If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, PoA, PoB, PoC, PoD, CX, CY, CZ) <> -1 Then
                                                balkaiHaihunList(IntK, 1) = CX : balkaiHaihvnList(IntK, 1) = CY : balkaiHaihwnList(IntK, 1) = CZ
                                            End If
                                        Else
                                            ' Each long edge k to k+4 (k = 1..4) is cut by the
                                            ' plane, and the crossing replaces corner k, the start
                                            ' side of the solid.
                                            For iiiii As Integer = 1 To 4
                                                Dim x1 As Double = balkaiHaihunList(IntK, iiiii)
                                                Dim y1 As Double = balkaiHaihvnList(IntK, iiiii)
                                                Dim z1 As Double = balkaiHaihwnList(IntK, iiiii)
                                                Dim x2 As Double = balkaiHaihunList(IntK, iiiii + 4)
                                                Dim y2 As Double = balkaiHaihvnList(IntK, iiiii + 4)
                                                Dim z2 As Double = balkaiHaihwnList(IntK, iiiii + 4)

                                                Dim CX As Double, CY As Double, CZ As Double
                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, PoA, PoB, PoC, PoD, CX, CY, CZ) <> -1 Then
                                                    balkaiHaihunList(IntK, iiiii) = CX : balkaiHaihvnList(IntK, iiiii) = CY : balkaiHaihwnList(IntK, iiiii) = CZ
                                                End If
                                            Next
                                        End If
                                    Next i2

                                    '当り判定チェック
                                    For i2 As Integer = 1 To UBound(itemHaihaiNO)
                                        Dim IntK As Integer = itemHaihaiNO(i2)
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            ' The cut points are compared with the current points
                                            ' of polygon3d: point 1 for an axis row, corners 3 and
                                            ' 4 for a box. Any distance above CalcSub.Tolerance
                                            ' abandons this end before anything is written to
                                            ' polygon3d.
                                            If CoordTool.PointPointDist3D(polygon3d.Solids(IntK).Points(1).x, polygon3d.Solids(IntK).Points(1).y, polygon3d.Solids(IntK).Points(1).z,
                                                               balkaiHaihunList(IntK, 1), balkaiHaihvnList(IntK, 1), balkaiHaihwnList(IntK, 1)) > CalcSub.Tolerance Then GoTo nextConnect3
                                        Else
                                            For iiiii As Integer = 3 To 4
                                                If CoordTool.PointPointDist3D(polygon3d.Solids(IntK).Points(iiiii).x, polygon3d.Solids(IntK).Points(iiiii).y, polygon3d.Solids(IntK).Points(iiiii).z,
                                                                   balkaiHaihunList(IntK, iiiii), balkaiHaihvnList(IntK, iiiii), balkaiHaihwnList(IntK, iiiii)) > CalcSub.Tolerance Then GoTo nextConnect3
                                            Next
                                        End If
                                    Next
                                    ' Both branches copy points 1–4 from the tables into
                                    ' polygon3d.Solids. This makes the start cut visible to the
                                    ' caller through ByRef.
                                    For i2 As Integer = 1 To UBound(itemHaihaiNO)
                                        Dim IntK As Integer = itemHaihaiNO(i2)
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            For iiiii As Integer = 1 To 4
                                                polygon3d.Solids(IntK).Points(iiiii).x = balkaiHaihunList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).y = balkaiHaihvnList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).z = balkaiHaihwnList(IntK, iiiii)
                                            Next
                                        Else
                                            For iiiii As Integer = 1 To 4
                                                polygon3d.Solids(IntK).Points(iiiii).x = balkaiHaihunList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).y = balkaiHaihvnList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).z = balkaiHaihwnList(IntK, iiiii)
                                            Next
                                        End If
                                    Next i2
                                    ' Marks a successful start trim, which leads to the polygon
                                    ' being stored in ret.
                                    manageFlag = True
                                Else

                                    ' Mirrors the start case for the end. Point 2 of an axis row,
                                    ' or corners 5–8 of a box, are replaced.
                                    For i2 As Integer = 1 To UBound(itemHaihoNO)
                                        Dim IntK As Integer = itemHaihoNO(i2)
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            Dim x1 As Double = balkaiHaihunList(IntK, 1)
                                            Dim y1 As Double = balkaiHaihvnList(IntK, 1)
                                            Dim z1 As Double = balkaiHaihwnList(IntK, 1)

                                            Dim x2 As Double = balkaiHaihunList(IntK, 2)
                                            Dim y2 As Double = balkaiHaihvnList(IntK, 2)
                                            Dim z2 As Double = balkaiHaihwnList(IntK, 2)

                                            Dim CX As Double, CY As Double, CZ As Double
                                            If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, PoA, PoB, PoC, PoD, CX, CY, CZ) <> -1 Then
                                                balkaiHaihunList(IntK, 2) = CX : balkaiHaihvnList(IntK, 2) = CY : balkaiHaihwnList(IntK, 2) = CZ
                                            End If
                                        Else
                                            ' Here the crossing on edge k-4 to k replaces corner
                                            ' k, so corners 1–4 keep their values.
                                            For iiiii As Integer = 5 To 8
                                                Dim x1 As Double = balkaiHaihunList(IntK, iiiii - 4)
                                                Dim y1 As Double = balkaiHaihvnList(IntK, iiiii - 4)
                                                Dim z1 As Double = balkaiHaihwnList(IntK, iiiii - 4)
                                                Dim x2 As Double = balkaiHaihunList(IntK, iiiii)
                                                Dim y2 As Double = balkaiHaihvnList(IntK, iiiii)
                                                Dim z2 As Double = balkaiHaihwnList(IntK, iiiii)

                                                Dim CX As Double, CY As Double, CZ As Double
                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, PoA, PoB, PoC, PoD, CX, CY, CZ) <> -1 Then
                                                    balkaiHaihunList(IntK, iiiii) = CX : balkaiHaihvnList(IntK, iiiii) = CY : balkaiHaihwnList(IntK, iiiii) = CZ
                                                End If
                                            Next
                                        End If
                                    Next i2

                                    '当たり判定チェック
                                    For i2 As Integer = 1 To UBound(itemHaihoNO)
                                        Dim IntK As Integer = itemHaihoNO(i2)
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            ' The end check uses point 2 for an axis row and
                                            ' corners 7 and 8 for a box, with the same tolerance
                                            ' rule as the start.
                                            If CoordTool.PointPointDist3D(polygon3d.Solids(IntK).Points(2).x, polygon3d.Solids(IntK).Points(2).y, polygon3d.Solids(IntK).Points(2).z,
                                                               balkaiHaihunList(IntK, 2), balkaiHaihvnList(IntK, 2), balkaiHaihwnList(IntK, 2)) > CalcSub.Tolerance Then GoTo nextConnect3
                                        Else
                                            For iiiii As Integer = 7 To 8
                                                If CoordTool.PointPointDist3D(polygon3d.Solids(IntK).Points(iiiii).x, polygon3d.Solids(IntK).Points(iiiii).y, polygon3d.Solids(IntK).Points(iiiii).z,
                                                         balkaiHaihunList(IntK, iiiii), balkaiHaihvnList(IntK, iiiii), balkaiHaihwnList(IntK, iiiii)) > CalcSub.Tolerance Then GoTo nextConnect3
                                            Next
                                        End If
                                    Next
                                    ' Writes back points 1–4 for an axis row but only corners 5–8
                                    ' for a box, leaving the start corners of a box as already
                                    ' set.
                                    For i2 As Integer = 1 To UBound(itemHaihoNO)
                                        Dim IntK As Integer = itemHaihoNO(i2)
                                        Dim K1 As Integer = CInt(balkaiHaihunList(IntK, 0))
                                        If K1 = -1 Then
                                            For iiiii As Integer = 1 To 4
                                                polygon3d.Solids(IntK).Points(iiiii).x = balkaiHaihunList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).y = balkaiHaihvnList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).z = balkaiHaihwnList(IntK, iiiii)
                                            Next
                                        Else
                                            For iiiii As Integer = 5 To 8
                                                polygon3d.Solids(IntK).Points(iiiii).x = balkaiHaihunList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).y = balkaiHaihvnList(IntK, iiiii)
                                                polygon3d.Solids(IntK).Points(iiiii).z = balkaiHaihwnList(IntK, iiiii)
                                            Next
                                        End If
                                    Next i2

                                    ' Marks a successful end trim.
                                    pickFlag = True

                                End If
                            End If
                        End If
' Target of every per-end skip. Jumping here moves on to the next j, so a failure at the start
' still lets the end be tried.
nextConnect3:
                    Next j

                    ' Either end trimmed is enough. polygon3d, holding both cuts, is converted
                    ' once into ret(1).
                    If manageFlag Or pickFlag Then
                        polyCount += 1
                        ret(polyCount) = SetDataClass.SetPolygonData(polygon3d)
                    End If

                End If

Exit_Function:
                ' Drops the unused tail, so ret has polyCount + 1 slots. When nothing was trimmed,
                ' ret holds only the empty slot 0.
                ReDim Preserve ret(polyCount)
                ' Runs on every path inside the ConnectFlags(12) block, including early exits, so
                ' an empty ret is merged too.
                Poly3D.MergePolygonsIntoModel(ret)
            End If
            ' Nothing when ConnectFlags(12) is off. Otherwise an array whose slot 1, if present,
            ' holds the trimmed polygon.
            Return ret
        End Function

    End Class
End Namespace
