' Turns each FFhai record in Poly3D.CalcData into up to five Polygon3DArrayxStructure solids and
' passes the collected array to Poly3D.MergePolygonsIntoModel. It also converts one such structure
' into Simple and Detail drawing data. For every record, BuildPolygonArray resolves the node, the
' coordinates and the station record. CreateShapeData then runs CreateZahyou, CreateOffsetData,
' CalcKeiData, CalcEnd, CalcAdd, ExpandType11Points and CalcCenter in that order, and each step
' fills 2-D coordinate arrays that the next one reads. The steps share FrameFormHatch,
' FrameFormSettings and SectionValid, and CreateZahyou and CalcKeiData overwrite
' FrameFormSettings.DXY and FH2, so the sequence must be kept.
Option Strict Off
Option Explicit On

Imports System.Math
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
    ''' <summary>
    ''' The coordinate arrays in this class share one layout. Indices start at 1, each row is one
    ''' solid, and column 0 of a row holds its point count, or -1 for the rows from CalcCenter. In
    ''' the outline rows the first half of the points is the lower ring and the second half is the
    ''' upper ring. CreateShapeData uses row 0 of Px as a header.
    ''' </summary>
    Friend Class Polygon3DBuilder

        ''' <summary>
        ''' Distance added on every side of the Yaku outline. CalcAdd offsets each edge by
        ''' InnerMargin, plus that side's Fks width for the four-corner Types. BuildPolygonArray
        ''' adds InnerMargin * 2 to Yaku's Buzai sizes, so the two uses must change together. For
        ''' example, BB1 1000 with zero Fks widths gives a Buzai1 of 1100.
        ''' </summary>
        Private Shared InnerMargin As Double = 50

        ''' <summary>
        ''' Counterpart of InnerMargin for the W outline. CalcAdd uses it for the kPx2 offsets, and
        ''' BuildPolygonArray adds it twice to W's Buzai1 and Buzai2. Both uses must stay in step.
        ''' </summary>
        Private Shared OuterMargin As Double = 50

        ''' <summary>
        ''' CreateZahyou sets this for the current record, and CalcCenter reads it later in the same
        ''' CreateShapeData call. It is False when either section size came out 0. In that case
        ''' CalcCenter leaves its arrays 0 by 0, and the KAll entry gets no solids.
        ''' </summary>
        Private Shared SectionValid As Boolean

        ''' <summary>
        ''' When HasFoundation is on, builds and merges polygons for every FFF record; otherwise it
        ''' returns Nothing and merges nothing.
        ''' </summary>
        Friend Shared Function BuildPolygonArray() As FileFormat.Polygon3DArrayxStructure()
            ' Stays Nothing when HasFoundation is off. Otherwise it is a 1-based array whose
            ' element 0 is never filled.
            Dim FFFPoly() As FileFormat.Polygon3DArrayxStructure = Nothing
            ' Initial upper bound of FFFPoly. Whenever PolyCnt passes it, the array grows by
            ' another 1000 slots. For example, a PolyCnt of 1001 raises it to 2000 and keeps
            ' entries 0 to 1000.
            Dim MaxPolySize As Integer = 1000
            Dim PolyCnt As Integer = 0
            ' Used only for the gauge percentage. The loop starts at 1, so DataMax equals the
            ' number of records visited.
            Dim DataMax As Integer = Poly3D.CalcData.FFhai.Length - 1
            Dim X As Integer, Y As Integer, Z1 As Integer

            If Poly3D.MemberFlags.HasFoundation Then
                ReDim FFFPoly(MaxPolySize)
                For DataCnt As Integer = 1 To Poly3D.CalcData.FFhai.Length - 1
                    If Poly3D.GaugeEnabled Then
                        ' The percentage is the record index over DataMax, rounded by CInt. With
                        ' DataMax 3, record 1 shows 33 and record 3 shows 100.
                        BasicTool.GaugeProgress.GaugePercent(CInt(DataCnt / DataMax * 100),
                                                   Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.FoundationIndex))
                    End If

                    ' FrameFormHatch is shared state. CreateShapeData, CalcEnd, CalcAdd and
                    ' CalcCenter read Offset, Angle and Fks from it rather than from parameters,
                    ' so it must be set here before any of them run for this record.
                    FrameFormHatch = SetDataClass.SetFFFhai(Poly3D.CalcData.FFhai(DataCnt))
                    Dim keinode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FrameFormHatch.NodeID)
                    ' Records whose node comes back from CalcSub.GetPolyNode with ID 0 are skipped
                    ' without producing any entries.
                    If keinode.ID = 0 Then Continue For

#Region "座標計算"
                    Dim XName As String = ""
                    Dim YName As String = ""
                    Dim ZName As String = ""
                    ' CalcSub.GetNodeCoordinates fills X, Y and Z1 by reference. Z1 becomes
                    ' FloorFrom for all five entries, and a False return skips the record.
                    If CalcSub.GetNodeCoordinates(keinode, X, Y, Z1, XName, YName, ZName) = False Then Continue For
#End Region

                    ' Fugo with its spaces removed becomes the FgoName of Hai and HaiAndYaku and
                    ' the key passed to SetFFFstaData. An empty result skips the record.
                    Dim prm As String = SCLib4.RemoveSpaces(FrameFormHatch.Fugo)
                    If prm = "" Then Continue For
                    Dim StaRec As Integer = SetDataClass.SetFFFstaData(prm)
                    ' A StaRec of 0 skips the record. Otherwise the value is stored as StaRec in
                    ' all five entries.
                    If StaRec = 0 Then Continue For

#Region "水平方向の図面を作成"
                    ' Hai keeps the plain BB1 by BB2 section size. Its solids come from the Px
                    ' arrays built by CalcKeiData, which ExpandType11Points widens to eight points
                    ' for Type 11.
                    Dim Hai As New FileFormat.Polygon3DArrayxStructure With {
                            .LineID = CadLineID.KisoID, .HaiFile = "FFFHAI", .HaiRec = FrameFormHatch.GID,
                            .StaFile = "FFFSTA", .StaRec = StaRec, .JointId = 2001, .FgoName = prm,
                            .Buzai1 = FrameFormSettings.BB1, .Buzai2 = FrameFormSettings.BB2,
                            .GUID = FrameFormHatch.GUID, .ShapeType = get_Shape(), .FloorFrom = Z1
                        }

                    ' HaiAndYaku is sized with the Fks widths added on both sides. This matches
                    ' CalcEnd, which shifts the left, bottom, right and top faces by LW, DW, RW
                    ' and UW. With BB1 1000, LW 100 and RW 50, Buzai1 is 1150.
                    Dim HaiAndYaku As New FileFormat.Polygon3DArrayxStructure With {
                            .LineID = CadLineID.KisoFs, .HaiFile = "FFFHAI", .HaiRec = FrameFormHatch.GID,
                            .StaFile = "FFFSTA", .StaRec = StaRec, .JointId = 2001, .FgoName = prm,
                            .Buzai1 = FrameFormSettings.BB1 + FrameFormHatch.Fks.LW + FrameFormHatch.Fks.RW,
                            .Buzai2 = FrameFormSettings.BB2 + FrameFormHatch.Fks.DW + FrameFormHatch.Fks.UW,
                            .GUID = FrameFormHatch.GUID, .ShapeType = get_Shape(), .FloorFrom = Z1
                        }

                    ' Yaku and W carry JointId 0 and an empty FgoName. Their Buzai sizes add
                    ' InnerMargin or OuterMargin twice on top of the Fks widths, the same margins
                    ' CalcAdd uses for the kPx1 and kPx2 outlines. Yaku's solids exist only when
                    ' FrameFormSettings.STE is above 0.
                    Dim Yaku As New FileFormat.Polygon3DArrayxStructure With {
                            .LineID = CadLineID.SuteID, .HaiFile = "FFFHAI", .HaiRec = FrameFormHatch.GID,
                            .StaFile = "FFFSTA", .StaRec = StaRec, .JointId = 0, .FgoName = "",
                            .Buzai1 = FrameFormSettings.BB1 + FrameFormHatch.Fks.LW + FrameFormHatch.Fks.RW + InnerMargin * 2,
                            .Buzai2 = FrameFormSettings.BB2 + FrameFormHatch.Fks.DW + FrameFormHatch.Fks.UW + InnerMargin * 2,
                            .GUID = FrameFormHatch.GUID, .ShapeType = get_Shape(), .FloorFrom = Z1
                        }

                    ' W gets its solids from kPx2, which CalcAdd fills only when
                    ' FrameFormSettings.GRI is above 0.
                    Dim W As New FileFormat.Polygon3DArrayxStructure With {
                            .LineID = CadLineID.GuriID, .HaiFile = "FFFHAI", .HaiRec = FrameFormHatch.GID,
                            .StaFile = "FFFSTA", .StaRec = StaRec, .JointId = 0, .FgoName = "",
                            .Buzai1 = FrameFormSettings.BB1 + FrameFormHatch.Fks.LW + FrameFormHatch.Fks.RW + OuterMargin * 2,
                            .Buzai2 = FrameFormSettings.BB2 + FrameFormHatch.Fks.DW + FrameFormHatch.Fks.UW + OuterMargin * 2,
                            .GUID = FrameFormHatch.GUID, .ShapeType = get_Shape(), .FloorFrom = Z1
                        }

                    ' KAll always uses ShapeType 1 and zero Buzai sizes. CreateShapeData later
                    ' overwrites Buzai1 with the base height kept in PyC(0, 0). Its solids are the
                    ' vertical segments placed by CalcCenter.
                    Dim KAll As New FileFormat.Polygon3DArrayxStructure With {
                            .LineID = CadLineID.KuiID, .HaiFile = "FFFHAI", .HaiRec = FrameFormHatch.GID,
                            .StaFile = "FFFSTA", .StaRec = StaRec, .JointId = 0, .FgoName = "",
                            .Buzai1 = 0, .Buzai2 = 0,
                            .GUID = FrameFormHatch.GUID, .ShapeType = 1, .FloorFrom = Z1
                        }

                    ' All five structures are passed ByRef and filled in place with their
                    ' SinS/SinE points, SolidNum and Solids.
                    CreateShapeData(keinode, Hai, HaiAndYaku, Yaku, W, KAll)
#End Region

                    ' The four other entries are collected only when Hai produced at least one
                    ' solid. Any entry whose SolidNum is 0 is left out of FFFPoly.
                    If Hai.SolidNum > 0 Then
                        PolyCnt += 1
                        ' PolyCnt rises by one at a time, so a single 1000-slot step always makes
                        ' enough room before the store.
                        If PolyCnt > MaxPolySize Then
                            MaxPolySize += 1000
                            ReDim Preserve FFFPoly(MaxPolySize)
                        End If
                        FFFPoly(PolyCnt) = Hai.Clone()

                        If HaiAndYaku.SolidNum > 0 Then
                            PolyCnt += 1
                            If PolyCnt > MaxPolySize Then
                                MaxPolySize += 1000
                                ReDim Preserve FFFPoly(MaxPolySize)
                            End If
                            FFFPoly(PolyCnt) = HaiAndYaku.Clone()
                        End If

                        If Yaku.SolidNum > 0 Then
                            PolyCnt += 1
                            If PolyCnt > MaxPolySize Then
                                MaxPolySize += 1000
                                ReDim Preserve FFFPoly(MaxPolySize)
                            End If
                            FFFPoly(PolyCnt) = Yaku.Clone()
                        End If

                        If W.SolidNum > 0 Then
                            PolyCnt += 1
                            If PolyCnt > MaxPolySize Then
                                MaxPolySize += 1000
                                ReDim Preserve FFFPoly(MaxPolySize)
                            End If
                            FFFPoly(PolyCnt) = W.Clone()
                        End If

                        If KAll.SolidNum > 0 Then
                            PolyCnt += 1
                            If PolyCnt > MaxPolySize Then
                                MaxPolySize += 1000
                                ReDim Preserve FFFPoly(MaxPolySize)
                            End If
                            FFFPoly(PolyCnt) = KAll.Clone()
                        End If

                    End If
                Next DataCnt

                ' Trims the unused slots. If no record produced anything, PolyCnt is 0 and the
                ' merge receives a one-element array holding only the unfilled element 0.
                ReDim Preserve FFFPoly(PolyCnt)
                ' Merging happens once for the whole array, after every record has been processed,
                ' not per record.
                Poly3D.MergePolygonsIntoModel(FFFPoly)
                If Poly3D.GaugeEnabled Then BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.FoundationIndex))
            End If

            ' Returns Nothing when HasFoundation is off; the merge has then not been called.
            Return FFFPoly
        End Function

        ''' <summary>
        ''' Builds drawing lines for one structure. Simple gets an outline whose form depends on
        ''' DXY, and Detail always gets every solid's edges through CalcSub.DrawSolidEdges. A DXY
        ''' other than "Z", "X" or "Y" leaves Simple empty and fills only Detail.
        ''' </summary>
        Friend Shared Function ArrangeSolidLines(Poly3DArray As FileFormat.Polygon3DArrayxStructure,
                                           DXY As String, cv As Plane3D) As Poly3D.PolyDataArrangeDraw
            Dim newPloyData As New Poly3D.PolyDataArrangeDraw

            Select Case DXY
                Case "Z"
                    ' For "Z" only Solids(1) is used, and only the first half of its points, which
                    ' in the outline rows is the lower ring. With PointNum 8, Half is 4 and the
                    ' lines are 1-2, 2-3, 3-4 and 4-1.
                    Dim Half As Integer = Poly3DArray.Solids(1).PointNum \ 2
                    For I As Integer = 1 To Half
                        Dim End1 As Integer = I + 1
                        ' The last segment wraps back to point 1 so the plan ring is closed.
                        If I = Half Then End1 = 1
                        Dim Ex1 As Double = Poly3DArray.Solids(1).Points(I).x
                        Dim Ey1 As Double = Poly3DArray.Solids(1).Points(I).y
                        Dim Ex2 As Double = Poly3DArray.Solids(1).Points(End1).x
                        Dim Ey2 As Double = Poly3DArray.Solids(1).Points(End1).y
                        newPloyData.Simple.AddLine(Ex1, Ey1, Ex2, Ey2)
                    Next I

                Case "X", "Y"
                    ' Side views draw every solid, not just the first, so both sections of a
                    ' two-section Hai appear.
                    For I As Integer = 1 To Poly3DArray.SolidNum
                        CalcSub.DrawSolidEdges(DXY, Poly3DArray.Solids(I), newPloyData.Simple)
                    Next

            End Select

            '断面詳細
            For I As Integer = 1 To Poly3DArray.SolidNum
                ' Detail is built the same way for every DXY. For "X" and "Y", Simple and Detail
                ' therefore receive identical edges, and they differ only in the "Z" plan view.
                CalcSub.DrawSolidEdges(DXY, Poly3DArray.Solids(I), newPloyData.Detail)
            Next

            Return newPloyData
        End Function

        ''' <summary>
        ''' Counterpart of ArrangeSolidLines for solids stored as a segment and a size. It reads
        ''' Points(1), Points(2) and PointFlag, which CreateShapeData fills for the KAll entry with
        ''' the segment ends from CalcCenter and KEI / 2.
        ''' </summary>
        Friend Shared Function ArrangeSolidShapes(Poly3DArray As FileFormat.Polygon3DArrayxStructure,
                                           DXY As String, cv As Plane3D) As Poly3D.PolyDataArrangeDraw
            Dim newPloyData As New Poly3D.PolyDataArrangeDraw
            Select Case DXY
                Case "Z"
                    For I As Integer = 1 To Poly3DArray.SolidNum
                        ' PointFlag is used as the circle size, and the plan circle is centred on
                        ' Points(1) alone.
                        Dim Kiso As Double = Poly3DArray.Solids(I).PointFlag
                        Dim Pk1 As New Point2D(Poly3DArray.Solids(I).Points(1).x, Poly3DArray.Solids(I).Points(1).y)

                        ' P1 to P4 are the corners of a square 2 * Kiso wide around the centre,
                        ' counter-clockwise from the lower left. With centre (1000, 2000) and Kiso
                        ' 200 they are (800, 1800), (1200, 1800), (1200, 2200) and (800, 2200).
                        Dim P1 As New Point2D(Pk1.X - Kiso, Pk1.Y - Kiso)
                        Dim P2 As New Point2D(Pk1.X + Kiso, Pk1.Y - Kiso)
                        Dim P3 As New Point2D(Pk1.X + Kiso, Pk1.Y + Kiso)
                        Dim P4 As New Point2D(Pk1.X - Kiso, Pk1.Y + Kiso)

                        newPloyData.Simple.AddCircle(Kiso, Pk1, P1, P2, P3, P4)
                    Next

                Case "X", "Y"

                    Dim KFront(Poly3DArray.SolidNum) As Double

                    For I As Integer = 1 To Poly3DArray.SolidNum
                        Dim KisoBox(8) As Point3D
                        ' Points 1 and 2 are the two ends of the segment, taken with their z
                        ' values, so the box follows the full segment length.
                        Dim Point1 As New Point3D(Poly3DArray.Solids(I).Points(1).x, Poly3DArray.Solids(I).Points(1).y,
                                                  Poly3DArray.Solids(I).Points(1).z)
                        Dim Point2 As New Point3D(Poly3DArray.Solids(I).Points(2).x, Poly3DArray.Solids(I).Points(2).y,
                                                  Poly3DArray.Solids(I).Points(2).z)
                        Dim F As Double = Poly3DArray.Solids(I).PointFlag

                        ' CalcSub.SetCylinderBox fills the eight-slot KisoBox from the two segment
                        ' ends and the size F. The array is declared inside the loop, so each
                        ' solid starts with a fresh box.
                        CalcSub.SetCylinderBox(Point1, Point2, F, KisoBox)

                        ' The final False marks the Simple pass. The Detail loop below passes True
                        ' to the same routine.
                        CalcSub.DrawSectionOutline(DXY, cv, Poly3DArray.LineID, Poly3DArray.Solids(I), KisoBox, newPloyData.Simple, False)
                    Next
            End Select

            '断面詳細
            For I As Integer = 1 To Poly3DArray.SolidNum
                ' Detail repeats the same box construction for every DXY, including "Z", where
                ' Simple holds circles instead.
                Dim KisoBox(8) As Point3D
                Dim Point1 As New Point3D(Poly3DArray.Solids(I).Points(1).x, Poly3DArray.Solids(I).Points(1).y,
                        Poly3DArray.Solids(I).Points(1).z)
                Dim Point2 As New Point3D(Poly3DArray.Solids(I).Points(2).x, Poly3DArray.Solids(I).Points(2).y,
                        Poly3DArray.Solids(I).Points(2).z)
                Dim F As Double = Poly3DArray.Solids(I).PointFlag

                CalcSub.SetCylinderBox(Point1, Point2, F, KisoBox)

                CalcSub.DrawSectionOutline(DXY, cv, Poly3DArray.LineID, Poly3DArray.Solids(I), KisoBox, newPloyData.Detail, True)
            Next

            Return newPloyData
        End Function

        ''' <summary>
        ''' Computes all geometry for the current FrameFormHatch record and writes it into the five
        ''' structures. The base point endP is the node position plus FrameFormHatch.Offset. The
        ''' plan outline is built around (Ox, Oy), rotated by Angle, extruded by CalcKeiData, and
        ''' offset by CalcEnd and CalcAdd, while CalcCenter places the segments for WKAll. Each
        ''' structure's SinS/SinE pair records the vertical range its solids are meant to occupy.
        ''' </summary>
        Private Shared Sub CreateShapeData(FlangeNode As FileFormat.KEINODExStructure,
                                  ByRef Hai As FileFormat.Polygon3DArrayxStructure,
                                  ByRef HaiAndYaku As FileFormat.Polygon3DArrayxStructure,
                                  ByRef Yaku As FileFormat.Polygon3DArrayxStructure,
                                  ByRef W As FileFormat.Polygon3DArrayxStructure,
                                  ByRef WKAll As FileFormat.Polygon3DArrayxStructure)
            Dim startP As New Point3D
            Dim endP As New Point3D
            Dim flangeC As New Point3D

            startP.X = FlangeNode.PosiX
            startP.Y = FlangeNode.PosiY
            startP.Z = FlangeNode.PosiZ

            ' flangeC shares endP's plan position and sits FH1 above it. With a node at Z 0,
            ' Offset.Z 100 and FH1 1500, endP.Z is 100 and flangeC.Z is 1600.
            endP.X = startP.X + FrameFormHatch.Offset.X
            flangeC.X = endP.X
            endP.Y = startP.Y + FrameFormHatch.Offset.Y
            flangeC.Y = endP.Y
            endP.Z = startP.Z + FrameFormHatch.Offset.Z
            flangeC.Z = endP.Z + FrameFormSettings.FH1

            Dim V As Double, Z As Double, ArrayCount As Integer
            ' Six vertices is the largest ArrayCount that CreateOffsetData sets, and index 0 stays
            ' unused.
            Dim Vx(6) As Double
            Dim Vy(6) As Double

            ' Ox and Oy stay at the unrotated base point. They serve as the rotation centre for
            ' the outline and the box, and CalcCenter receives them as its centre.
            Dim Ox As Double = endP.X
            Dim Oy As Double = endP.Y

#Region "座標セット作成"
            ' CreateZahyou must run first. It sets V, Z and SectionValid and may rewrite
            ' FrameFormSettings.DXY, all of which CreateOffsetData and CalcCenter read.
            CreateZahyou(V, Z)
            CreateOffsetData(ArrayCount, Vx, Vy, Ox, Oy, V, Z)
#End Region

            ' The vertices are turned around (Ox, Oy) by FrameFormHatch.Angle before extrusion.
            ' CalcEnd and CalcAdd therefore offset the already rotated outline.
            If FrameFormHatch.Angle <> 0 Then
                For I As Integer = 1 To ArrayCount
                    CoordTool.Rotate(Ox, Oy, FrameFormHatch.Angle, Vx(I), Vy(I))
                Next
            End If

            Dim XX(8) As Double
            Dim YY(8) As Double
            Dim ZZ(8) As Double

            ' XX, YY and ZZ describe a CX by CY box centred on (Ox, Oy). Its lower face is FH1
            ' above endP, and its upper face is 1000 higher. CalcKeiData uses points from the
            ' lower face as the upper ring of the second section.
            XX(1) = Ox - FrameFormSettings.CX / 2
            YY(1) = Oy - FrameFormSettings.CY / 2
            ZZ(1) = endP.Z + FrameFormSettings.FH1

            XX(2) = Ox + FrameFormSettings.CX / 2
            YY(2) = Oy - FrameFormSettings.CY / 2
            ZZ(2) = endP.Z + FrameFormSettings.FH1

            XX(3) = Ox + FrameFormSettings.CX / 2
            YY(3) = Oy + FrameFormSettings.CY / 2
            ZZ(3) = endP.Z + FrameFormSettings.FH1

            XX(4) = Ox - FrameFormSettings.CX / 2
            YY(4) = Oy + FrameFormSettings.CY / 2
            ZZ(4) = endP.Z + FrameFormSettings.FH1

            XX(5) = XX(1)
            YY(5) = YY(1)
            ZZ(5) = ZZ(1) + 1 * 1000

            XX(6) = XX(2)
            YY(6) = YY(2)
            ZZ(6) = ZZ(2) + 1 * 1000

            XX(7) = XX(3)
            YY(7) = YY(3)
            ZZ(7) = ZZ(3) + 1 * 1000

            XX(8) = XX(4)
            YY(8) = YY(4)
            ZZ(8) = ZZ(4) + 1 * 1000

            ' The box is rotated by the same angle about the same centre, so it stays aligned with
            ' the outline.
            If FrameFormHatch.Angle <> 0 Then
                For I As Integer = 1 To 8
                    CoordTool.Rotate(Ox, Oy, FrameFormHatch.Angle, XX(I), YY(I))
                Next
            End If

            Dim Px(,) As Double = New Double(0, 0) {}
            Dim Py(,) As Double = New Double(0, 0) {}
            Dim Pz(,) As Double = New Double(0, 0) {}

            ' CalcKeiData replaces the 0-by-0 starting arrays with (sections, 2 * ArrayCount)
            ' arrays and fills them.
            CalcKeiData(endP.Z, ArrayCount, Vx, Vy, XX, YY, ZZ, Px, Py, Pz)

            Erase Vx
            Erase Vy

            Erase XX
            Erase YY
            Erase ZZ

            ' Row 0 becomes a header. Px(0, 0) holds the section count, 1 or 2, and the next three
            ' cells are cleared. CalcEnd and CalcAdd read only row 1, so the header does not
            ' affect them.
            Px(0, 0) = UBound(Px)
            Px(0, 1) = 0 : Px(0, 2) = 0 : Px(0, 3) = 0

            Dim Hx(,) As Double = New Double(0, 0) {}
            Dim Hy(,) As Double = New Double(0, 0) {}
            Dim Hz(,) As Double = New Double(0, 0) {}

            ' Hx, Hy and Hz stay 0 by 0 when all four Fks widths are 0 or the Type is not a
            ' four-corner Type. HaiAndYaku then gets a SolidNum of 0.
            CalcEnd(Px, Py, Pz, Hx, Hy, Hz)

            Dim kPx1(,) As Double = New Double(0, 0) {}
            Dim kPy1(,) As Double = New Double(0, 0) {}
            Dim kPz1(,) As Double = New Double(0, 0) {}
            Dim kPx2(,) As Double = New Double(0, 0) {}
            Dim kPy2(,) As Double = New Double(0, 0) {}
            Dim kPz2(,) As Double = New Double(0, 0) {}

            ' kPx1 or kPx2 stays 0 by 0 when STE or GRI is not above 0. Yaku or W then has no
            ' solids and is not collected.
            CalcAdd(Px, Py, Pz, kPx1, kPy1, kPz1, kPx2, kPy2, kPz2)

            ' Runs after CalcAdd so that the offset outlines, built from Type 11's six-point rows,
            ' are expanded to eight points together with Px.
            ExpandType11Points(Px, Py, Pz, kPx1, kPy1, kPz1, kPx2, kPy2, kPz2)

            Dim PxC(,) As Double = New Double(0, 0) {}
            Dim PyC(,) As Double = New Double(0, 0) {}
            Dim PzC(,) As Double = New Double(0, 0) {}

            ' CalcCenter receives the unrotated centre (Ox, Oy) and endP.Z and rotates its own
            ' points. It leaves the arrays 0 by 0 when SectionValid is False.
            CalcCenter(Ox, Oy, endP.Z, PxC, PyC, PzC)
            ' Set after CalcCenter because CalcCenter redimensions PyC. It holds the base height
            ' Pz(1, 1), which equals endP.Z, and is copied into WKAll.Buzai1 below.
            PyC(0, 0) = Pz(1, 1)

            Hai.SinSx = endP.X
            Hai.SinSy = endP.Y
            Hai.SinSz = endP.Z
            Hai.SinEx = flangeC.X
            Hai.SinEy = flangeC.Y
            Hai.SinEz = flangeC.Z

            ' SolidNum is the section count N from CalcKeiData, which is at least 1.
            Hai.SolidNum = UBound(Px)
            ReDim Hai.Solids(Hai.SolidNum)
            For SolidCnt As Integer = 1 To Hai.SolidNum
                Hai.Solids(SolidCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = Px(SolidCnt, 0),
                        .PointFlag = 0,
                        .PointNot = False
                    }

                ' Points are sized 0 to PointNum and filled from column 0 onward. Points(0)
                ' therefore receives the header cells, whose x is the point count and whose y and
                ' z are 0.
                ReDim Hai.Solids(SolidCnt).Points(Px(SolidCnt, 0))
                For PointCnt As Integer = 0 To Px(SolidCnt, 0)
                    Hai.Solids(SolidCnt).Points(PointCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = Px(SolidCnt, PointCnt),
                            .y = Py(SolidCnt, PointCnt),
                            .z = Pz(SolidCnt, PointCnt)
                        }
                Next
            Next

            HaiAndYaku.SinSx = endP.X
            HaiAndYaku.SinSy = endP.Y
            HaiAndYaku.SinSz = endP.Z
            HaiAndYaku.SinEx = flangeC.X
            HaiAndYaku.SinEy = flangeC.Y
            HaiAndYaku.SinEz = flangeC.Z
            ' SolidNum is 1 when CalcEnd produced the shifted section and 0 otherwise. For a
            ' two-section Hai, only the lower section takes part in CalcEnd.
            HaiAndYaku.SolidNum = UBound(Hx)
            ReDim HaiAndYaku.Solids(HaiAndYaku.SolidNum)
            For SolidCnt As Integer = 1 To HaiAndYaku.SolidNum
                HaiAndYaku.Solids(SolidCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = Hx(SolidCnt, 0),
                        .PointFlag = 0,
                        .PointNot = False
                    }
                ReDim HaiAndYaku.Solids(SolidCnt).Points(Hx(SolidCnt, 0))

                For PointCnt As Integer = 0 To Hx(SolidCnt, 0)
                    HaiAndYaku.Solids(SolidCnt).Points(PointCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = Hx(SolidCnt, PointCnt),
                            .y = Hy(SolidCnt, PointCnt),
                            .z = Hz(SolidCnt, PointCnt)
                        }
                Next
            Next

            ' Yaku occupies the band STE below endP, matching the two rings CalcAdd gives kPx1.
            Yaku.SinSx = endP.X
            Yaku.SinSy = endP.Y
            Yaku.SinSz = endP.Z - FrameFormSettings.STE
            Yaku.SinEx = flangeC.X
            Yaku.SinEy = flangeC.Y
            Yaku.SinEz = endP.Z
            Yaku.SolidNum = UBound(kPx1)
            ReDim Yaku.Solids(Yaku.SolidNum)
            For SolidCnt As Integer = 1 To Yaku.SolidNum
                Yaku.Solids(SolidCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = kPx1(SolidCnt, 0),
                        .PointFlag = 0,
                        .PointNot = False
                    }
                ReDim Yaku.Solids(SolidCnt).Points(kPx1(SolidCnt, 0))

                For PointCnt As Integer = 0 To kPx1(SolidCnt, 0)
                    Yaku.Solids(SolidCnt).Points(PointCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = kPx1(SolidCnt, PointCnt),
                            .y = kPy1(SolidCnt, PointCnt),
                            .z = kPz1(SolidCnt, PointCnt)
                        }
                Next
            Next

            ' W lies directly under Yaku, from STE + GRI below endP up to STE below it.
            W.SinSx = endP.X
            W.SinSy = endP.Y
            W.SinSz = endP.Z - FrameFormSettings.STE - FrameFormSettings.GRI
            W.SinEx = flangeC.X
            W.SinEy = flangeC.Y
            W.SinEz = endP.Z - FrameFormSettings.STE
            W.SolidNum = UBound(kPx2)
            ReDim W.Solids(W.SolidNum)
            For SolidCnt As Integer = 1 To W.SolidNum
                W.Solids(SolidCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = kPx2(SolidCnt, 0),
                        .PointFlag = 0,
                        .PointNot = False
                    }
                ReDim W.Solids(SolidCnt).Points(kPx2(SolidCnt, 0))

                For PointCnt As Integer = 0 To kPx2(SolidCnt, 0)
                    W.Solids(SolidCnt).Points(PointCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = kPx2(SolidCnt, PointCnt),
                            .y = kPy2(SolidCnt, PointCnt),
                            .z = kPz2(SolidCnt, PointCnt)
                        }
                Next
            Next

            ' WKAll's Buzai1 is replaced by the base height from PyC(0, 0), not by a width.
            WKAll.Buzai1 = PyC(0, 0)
            WKAll.SinSx = endP.X
            WKAll.SinSy = endP.Y
            WKAll.SinSz = endP.Z
            WKAll.SinEx = flangeC.X
            WKAll.SinEy = flangeC.Y
            WKAll.SinEz = flangeC.Z
            ' One solid per point placed by CalcCenter, so Type 40 gives 4 solids and Types 0 and
            ' 1 give none.
            WKAll.SolidNum = UBound(PxC)
            ReDim WKAll.Solids(WKAll.SolidNum)
            For SolidCnt As Integer = 1 To WKAll.SolidNum
                ' PointNum is -1 rather than a count, and PointFlag carries KEI / 2 from
                ' CalcCenter. ArrangeSolidShapes reads PointFlag as the size of its circle and
                ' box.
                WKAll.Solids(SolidCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = -1,
                        .PointFlag = PyC(SolidCnt, 0),
                        .PointNot = False
                    }
                ' Points 1 and 2 are the segment ends, and points 3 and 4 hold (0, 0, 1).
                ' Points(0) is left unset.
                ReDim WKAll.Solids(SolidCnt).Points(4)

                For PointCnt As Integer = 1 To 4
                    WKAll.Solids(SolidCnt).Points(PointCnt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = PxC(SolidCnt, PointCnt),
                            .y = PyC(SolidCnt, PointCnt),
                            .z = PzC(SolidCnt, PointCnt)
                        }
                Next
            Next
        End Sub


        ''' <summary>
        ''' Derives the two section sizes V and Z from FrameFormSettings.Type, Aki, PIT, BB1 and
        ''' BB2, with the formula set chosen by DXY. V and Z drive the cut scaling in
        ''' CreateOffsetData for Types 12, 21 and 32 and decide SectionValid. A Type with no case
        ''' for the active DXY leaves V and Z at the caller's 0, which falls back to BB1 and BB2 and
        ''' marks the section invalid.
        ''' </summary>
        Private Shared Sub CreateZahyou(ByRef V As Double, ByRef Z As Double)
            Dim ROOT2 As Double = Sqrt(2.0#)
            Dim ROOT3 As Double = Sqrt(3.0#)

            Select Case FrameFormSettings.Type
                ' For these Types, a DXY of "Y" is rewritten as "X" in the shared settings, so
                ' every later reader sees "X". The non-"X" branch below has no cases for these six
                ' Types.
                Case 11, 12, 21, 31, 32, 33
                    If FrameFormSettings.DXY = "Y" Then
                        FrameFormSettings.DXY = "X"
                    End If
            End Select

            ' Example for Type 40 with Aki 150 and PIT 700: V = 150 * 2 + 700 = 1000, and Z equals
            ' V.
            If FrameFormSettings.DXY = "X" Then
                Select Case FrameFormSettings.Type
                    Case 0
                        V = FrameFormSettings.BB1
                        Z = FrameFormSettings.BB2
                    Case 1
                        V = FrameFormSettings.BB1
                        Z = FrameFormSettings.BB2
                    Case 10
                        V = FrameFormSettings.Aki * 2
                        Z = V
                    Case 11
                        V = FrameFormSettings.BB1
                        Z = FrameFormSettings.BB2
                    Case 12
                        V = FrameFormSettings.Aki * 2
                        Z = V
                    Case 20
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = FrameFormSettings.Aki * 2
                    Case 21
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT / ROOT2
                        Z = V
                    Case 30
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = FrameFormSettings.Aki * 2
                    Case 31
                        ' Example with Aki 100 and PIT 200: V = 400 / 1.732 + 200 = 430.94, and Z
                        ' = 200 + 200 * 1.732 / 2 = 373.2.
                        V = FrameFormSettings.Aki * 4 / ROOT3 + FrameFormSettings.PIT
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3 / 2
                    Case 32
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = V
                    Case 33
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = 2 * FrameFormSettings.Aki + FrameFormSettings.PIT * ROOT3 / 2
                    Case 34
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = 2 * FrameFormSettings.Aki + FrameFormSettings.PIT * ROOT3 / 2
                    Case 40
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = V
                    Case 41
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 50
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT2
                        Z = V
                    Case 51
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 60
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 70
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 71
                        V = FrameFormSettings.Aki * 4 / ROOT3 + FrameFormSettings.PIT * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 80
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 81
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 90
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = V
                    Case 100
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 101
                        V = FrameFormSettings.Aki * 4 / ROOT3 + FrameFormSettings.PIT * 3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 110
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 120
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Z = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                End Select
            Else
                ' Any DXY other than "X" takes this branch. Its formulas mostly swap the X-branch
                ' roles of V and Z; for example, Type 20 gives V = 2 * Aki and Z = 2 * Aki + PIT.
                Select Case FrameFormSettings.Type
                    Case 0
                        V = FrameFormSettings.BB1
                        Z = FrameFormSettings.BB2
                    Case 1
                        V = FrameFormSettings.BB1
                        Z = FrameFormSettings.BB2
                    Case 10
                        V = FrameFormSettings.Aki * 2
                        Z = V
                    Case 20
                        V = FrameFormSettings.Aki * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 30
                        V = FrameFormSettings.Aki * 2
                        Z = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                    Case 34
                        V = 2 * FrameFormSettings.Aki + FrameFormSettings.PIT * ROOT3 / 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                    Case 40
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = V
                    Case 41
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 2
                    Case 50
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT2
                        Z = V
                    Case 51
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                    Case 60
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                    Case 70
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                    Case 71
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = FrameFormSettings.Aki * 4 / ROOT3 + FrameFormSettings.PIT * 2
                    Case 80
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                    Case 81
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                    Case 90
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = V
                    Case 100
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                    Case 101
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = FrameFormSettings.Aki * 4 / ROOT3 + FrameFormSettings.PIT * 3
                    Case 110
                        V = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * ROOT3
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                    Case 120
                        V = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Z = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                End Select
            End If

            ' V is rounded up to a multiple of 10 through integer division, and Z is set equal to
            ' it. V 95 gives (94 \ 10) * 10 + 10 = 100, V 100 stays 100, and V 101 becomes 110.
            Select Case FrameFormSettings.Type
                Case 12, 21, 32
                    '型枠12,21,32の場合には、その計算断面を10単位の
                    '大きめの大きさに変える。
                    V = ((V - 1) \ 10) * 10 + 10
                    Z = V
            End Select

            ' Starts True on every call, so a previous record's False does not carry over.
            SectionValid = True

            ' A 0 size means the Type had no formula for this DXY or the formula gave 0. The size
            ' is replaced by BB1 or BB2 and the section is marked invalid, which later makes
            ' CalcCenter skip its points.
            If V = 0 Then
                V = FrameFormSettings.BB1
                SectionValid = False
            End If

            If Z = 0 Then
                Z = FrameFormSettings.BB2
                SectionValid = False
            End If

            ' CLng rounds to the nearest whole number and sends halves to the even neighbour, so
            ' 430.94 becomes 431 and 372.5 would become 372.
            V = CLng(V)
            Z = CLng(Z)
        End Sub

        ''' <summary>
        ''' Fills Vx and Vy, indices 1 to ArrayCount, with the plan outline of the section placed
        ''' around (Ox, Oy) within BB1 by BB2, and returns ArrayCount. The Types with special
        ''' outlines are exactly those for which get_Shape returns a non-zero code. Every other Type
        ''' takes the four-corner rectangle, whose fixed corner numbering CalcEnd and CalcAdd depend
        ''' on.
        ''' </summary>
        Private Shared Sub CreateOffsetData(ByRef ArrayCount As Integer, ByRef Vx() As Double, ByRef Vy() As Double,
                                   ByVal Ox As Double, ByVal Oy As Double, ByVal V As Double, ByVal Z As Double)
            Dim ROOT2 As Double = Sqrt(2.0#)
            Dim H1 As Double, H2 As Double, W1 As Double, W2 As Double, W3 As Double, W4 As Double, DX1 As Double
            Dim W5 As Double, W6 As Double, DY1 As Double, H3 As Double, H4 As Double, BaseX As Double, BaseY As Double
            Dim ROOT3 As Double = Sqrt(3.0#)

            Select Case FrameFormSettings.Type
                ' Three corners of a right triangle whose right angle sits at (Ox - Aki, Oy +
                ' Aki). With Ox = Oy = 0, Aki 100, BB1 600 and BB2 500, the points are (-100,
                ' -400), (500, 100) and (-100, 100).
                Case 11
                    ArrayCount = 3
                    Vx(1) = Ox - FrameFormSettings.Aki
                    Vy(1) = Oy + FrameFormSettings.Aki - FrameFormSettings.BB2
                    Vx(2) = Ox - FrameFormSettings.Aki + FrameFormSettings.BB1
                    Vy(2) = Oy + FrameFormSettings.Aki
                    Vx(3) = Ox - FrameFormSettings.Aki
                    Vy(3) = Oy + FrameFormSettings.Aki

                ' Six points on the BB1 by BB2 box, measured from its top-left corner. Two points
                ' lie on the top edge, W3 apart and centred. Two lie on the sides, H1 = Aki above
                ' the bottom. Two lie on the bottom edge, W1 = Aki / ROOT3 in from each side. With
                ' Aki 100, W1 is 57.7 and W3 is 115.5.
                Case 31
                    ArrayCount = 6
                    H1 = FrameFormSettings.Aki
                    H2 = FrameFormSettings.BB2 - H1
                    W1 = FrameFormSettings.Aki * 2 / ROOT3 - FrameFormSettings.Aki / ROOT3
                    W3 = FrameFormSettings.Aki * 2 / ROOT3
                    W4 = (FrameFormSettings.BB1 - W3) / 2
                    BaseX = Ox - FrameFormSettings.BB1 / 2
                    BaseY = Oy + FrameFormSettings.BB2 / 2
                    Vx(1) = BaseX + W4
                    Vy(1) = BaseY
                    Vx(2) = BaseX
                    Vy(2) = BaseY - H2
                    Vx(3) = BaseX + W1
                    Vy(3) = BaseY - H2 - H1
                    Vx(4) = BaseX + W4 + W3 + W4 - W1
                    Vy(4) = BaseY - H2 - H1
                    Vx(5) = BaseX + W4 + W3 + W4
                    Vy(5) = BaseY - H2
                    Vx(6) = BaseX + W4 + W3
                    Vy(6) = BaseY

                ' For "X" this is a hexagon with points at the middle of the left and right sides,
                ' and the top and bottom edges are shortened by DX1 = BB2 / (2 * ROOT3) at each
                ' end. Any other DXY gives the same shape turned a quarter, with DY1 = BB1 / (2 *
                ' ROOT3) taken off both ends of the left and right edges. BB2 600 gives a DX1 of
                ' 173.2.
                Case 71, 101
                    ArrayCount = 6
                    If FrameFormSettings.DXY = "X" Then
                        DX1 = FrameFormSettings.BB2 / (2 * ROOT3)
                        Vx(1) = Ox - FrameFormSettings.BB1 / 2
                        Vy(1) = Oy
                        Vx(2) = Vx(1) + DX1
                        Vy(2) = Oy - FrameFormSettings.BB2 / 2
                        Vx(3) = Vx(1) + FrameFormSettings.BB1 - DX1
                        Vy(3) = Vy(2)
                        Vx(4) = Ox + FrameFormSettings.BB1 / 2
                        Vy(4) = Oy
                        Vx(5) = Vx(3)
                        Vy(5) = Oy + FrameFormSettings.BB2 / 2
                        Vx(6) = Vx(2)
                        Vy(6) = Vy(5)
                    Else
                        DY1 = FrameFormSettings.BB1 / (2 * ROOT3)
                        Vx(1) = Ox
                        Vy(1) = Oy - FrameFormSettings.BB2 / 2
                        Vx(2) = Vx(1) + FrameFormSettings.BB1 / 2
                        Vy(2) = Oy - FrameFormSettings.BB2 / 2 + DY1
                        Vx(3) = Vx(2)
                        Vy(3) = Oy + FrameFormSettings.BB2 / 2 - DY1
                        Vx(4) = Ox
                        Vy(4) = Oy + FrameFormSettings.BB2 / 2
                        Vx(5) = Ox - FrameFormSettings.BB1 / 2
                        Vy(5) = Vy(3)
                        Vx(6) = Vx(5)
                        Vy(6) = Vy(2)
                    End If

                ' A rectangle whose two upper corners are cut. The cuts run from side points H1
                ' above the bottom to a top edge of width W2 = 2 * Aki / ROOT3, which is centred
                ' in the box.
                Case 33
                    ArrayCount = 6
                    H1 = FrameFormSettings.Aki + FrameFormSettings.Aki * Tan(0.2617993877991494)
                    H2 = FrameFormSettings.BB2 - H1
                    W2 = FrameFormSettings.Aki / ROOT3 * 2
                    W1 = (FrameFormSettings.BB1 - W2) / 2
                    BaseX = Ox - FrameFormSettings.BB1 / 2
                    BaseY = Oy + FrameFormSettings.BB2 / 2
                    Vx(1) = BaseX + W1
                    Vy(1) = BaseY
                    Vx(2) = BaseX
                    Vy(2) = BaseY - H2
                    Vx(3) = Vx(2)
                    Vy(3) = BaseY - H2 - H1
                    Vx(4) = BaseX + W1 + W2 + W1
                    Vy(4) = Vy(3)
                    Vx(5) = Vx(4)
                    Vy(5) = Vy(2)
                    Vx(6) = BaseX + W1 + W2
                    Vy(6) = Vy(1)

                ' For "X" the two lower corners are cut, running from side points H3 below the top
                ' to a bottom edge of width W6. Any other DXY cuts the two right corners instead,
                ' running from points W5 in from the left to a right edge of height H4.
                Case 41
                    ArrayCount = 6
                    If FrameFormSettings.DXY = "X" Then
                        H3 = FrameFormSettings.Aki + FrameFormSettings.Aki * Tan(0.39269908169872414)
                        W6 = 2 * FrameFormSettings.Aki * Tan(0.39269908169872414)
                        W5 = (FrameFormSettings.BB1 - W6) / 2
                        Vx(1) = Ox - FrameFormSettings.BB1 / 2
                        Vy(1) = Oy + FrameFormSettings.BB2 / 2
                        Vx(2) = Vx(1)
                        Vy(2) = Vy(1) - H3
                        Vx(3) = Vx(1) + W5
                        Vy(3) = Vy(1) - FrameFormSettings.BB2
                        Vx(4) = Vx(1) + W5 + W6
                        Vy(4) = Vy(3)
                        Vx(5) = Ox + FrameFormSettings.BB1 / 2
                        Vy(5) = Vy(2)
                        Vx(6) = Vx(5)
                        Vy(6) = Vy(1)
                    Else
                        W5 = FrameFormSettings.Aki + FrameFormSettings.Aki * Tan(0.39269908169872414)
                        H4 = 2 * FrameFormSettings.Aki * Tan(0.39269908169872414)
                        H3 = (FrameFormSettings.BB2 - H4) / 2
                        Vx(1) = Ox - FrameFormSettings.BB1 / 2
                        Vy(1) = Oy - FrameFormSettings.BB2 / 2
                        Vx(2) = Vx(1) + W5
                        Vy(2) = Vy(1)
                        Vx(3) = Ox + FrameFormSettings.BB1 / 2
                        Vy(3) = Vy(2) + H3
                        Vx(4) = Vx(3)
                        Vy(4) = Oy + FrameFormSettings.BB2 / 2 - H3
                        Vx(5) = Vx(2)
                        Vy(5) = Oy + FrameFormSettings.BB2 / 2
                        Vx(6) = Vx(1)
                        Vy(6) = Vy(5)
                    End If

                ' A rectangle with its lower-right corner cut from (left + W5, bottom) to (right,
                ' top - H3). W5 and H3 are scaled by BB1 / V and BB2 / Z, so the cut follows the
                ' rounded section size from CreateZahyou.
                Case 12, 21, 32
                    ArrayCount = 5
                    W5 = (FrameFormSettings.Aki + FrameFormSettings.Aki / Tan(1.1780972450961724)) * (FrameFormSettings.BB1 / V)
                    H3 = (FrameFormSettings.Aki + FrameFormSettings.Aki / Tan(1.1780972450961724)) * (FrameFormSettings.BB2 / Z)
                    Vx(1) = Ox - FrameFormSettings.BB1 / 2
                    Vy(1) = Oy + FrameFormSettings.BB2 / 2
                    Vx(2) = Vx(1)
                    Vy(2) = Oy - FrameFormSettings.BB2 / 2
                    Vx(3) = Vx(2) + W5
                    Vy(3) = Vy(2)
                    Vx(4) = Ox + FrameFormSettings.BB1 / 2
                    Vy(4) = Vy(1) - H3
                    Vx(5) = Vx(4)
                    Vy(5) = Vy(1)

                ' Corners run counter-clockwise from the lower left, with y upward. With Ox = Oy =
                ' 0, BB1 1000 and BB2 800 they are (-500, -400), (500, -400), (500, 400) and
                ' (-500, 400). CalcEnd and CalcAdd rely on this order, in which edge 1 is the
                ' bottom, 2 the right, 3 the top and 4 the left.
                Case Else
                    ArrayCount = 4
                    Vx(1) = Ox - FrameFormSettings.BB1 / 2
                    Vy(1) = Oy - FrameFormSettings.BB2 / 2
                    Vx(2) = Ox + FrameFormSettings.BB1 / 2
                    Vy(2) = Oy - FrameFormSettings.BB2 / 2
                    Vx(3) = Ox + FrameFormSettings.BB1 / 2
                    Vy(3) = Oy + FrameFormSettings.BB2 / 2
                    Vx(4) = Ox - FrameFormSettings.BB1 / 2
                    Vy(4) = Oy + FrameFormSettings.BB2 / 2
            End Select
        End Sub

        ''' <summary>
        ''' Extrudes the plan outline into one or two sections. Row 1 runs from Z to Z + FH2 using
        ''' the outline. When FH1 differs from FH2, row 2 runs from Z + FH2 to Z + FH1: its lower
        ''' ring copies row 1's upper ring and its upper ring is the box's lower face. With Z 0, FH1
        ''' 1500 and FH2 500, row 1 spans 0 to 500 and row 2 spans 500 to 1500.
        ''' </summary>
        Private Shared Sub CalcKeiData(ByVal Z As Double, ByVal ArrayCount As Integer, ByVal Vx() As Double, ByVal Vy() As Double,
                              ByVal XX() As Double, ByVal YY() As Double, ByVal ZZ() As Double,
                              ByRef Px(,) As Double, ByRef Py(,) As Double, ByRef Pz(,) As Double)
            Dim N As Integer = 0
            Dim PointMax As Integer = 0

            '第2断面数
            If FrameFormSettings.FH1 = FrameFormSettings.FH2 Then
                ' Equal heights need only one section, and row 1 then reaches FH1.
                N = 1
            Else
                ' Types with special outlines always get a single section. FH2 is overwritten with
                ' FH1 in the shared settings, which keeps the second-section test below False and
                ' raises row 1 to the full FH1 height.
                Select Case FrameFormSettings.Type
                    Case 11, 12, 21, 31, 32, 33, 41, 71, 101
                        If FrameFormSettings.FH1 <> FrameFormSettings.FH2 Then
                            FrameFormSettings.FH2 = FrameFormSettings.FH1
                        End If
                        N = 1
                    Case Else
                        N = 2
                End Select
            End If

            ' Each ring has ArrayCount points, so a row holds 2 * ArrayCount: 8 for the rectangle
            ' and 6 for Type 11.
            PointMax = ArrayCount * 2

            ReDim Px(N, PointMax)
            ReDim Py(N, PointMax)
            ReDim Pz(N, PointMax)

            For J As Integer = 1 To N
                Px(J, 0) = PointMax
            Next J

            ' Points 1 to ArrayCount form the lower ring at Z. The remaining points repeat the
            ' same plan positions at Z + FH2.
            For I As Integer = 1 To PointMax
                If I <= ArrayCount Then
                    Px(1, I) = Vx(I)
                    Py(1, I) = Vy(I)
                    Pz(1, I) = Z
                Else
                    Px(1, I) = Vx(I - ArrayCount)
                    Py(1, I) = Vy(I - ArrayCount)
                    Pz(1, I) = Z + FrameFormSettings.FH2
                End If
            Next I

            '第2断面
            If FrameFormSettings.FH1 <> FrameFormSettings.FH2 Then
                ' Row 2's lower ring, points 1 to ArrayCount, reuses row 1's upper ring, so the
                ' two sections meet without a gap. Its upper ring comes from the box.
                For I As Integer = 1 To PointMax
                    If I <= ArrayCount Then
                        Px(2, I) = Px(1, I + ArrayCount)
                        Py(2, I) = Py(1, I + ArrayCount)
                        Pz(2, I) = Pz(1, I + ArrayCount)
                    Else
                        Px(2, I) = XX(I - ArrayCount)
                        Py(2, I) = YY(I - ArrayCount)
                        Pz(2, I) = ZZ(I - ArrayCount)
                    End If
                Next I
            End If

        End Sub

        ''' <summary>
        ''' Builds the single shifted section for HaiAndYaku by moving the faces of row 1 of Px by
        ''' the four Fks widths through CoordTool.CalcMove3D. It handles only the four-corner Types,
        ''' whose eight points are a lower ring 1 to 4 and an upper ring 5 to 8 in rectangle order,
        ''' which is why SUU1 is fixed at 8. Other Types leave Hx, Hy and Hz untouched.
        ''' </summary>
        Private Shared Sub CalcEnd(ByVal Px(,) As Double, ByVal Py(,) As Double, ByVal Pz(,) As Double,
                          ByRef Hx(,) As Double, ByRef Hy(,) As Double, ByRef Hz(,) As Double)
            Dim MX As Double, MY As Double, MZ As Double

            Dim SUU1 As Integer = 8

            Dim hkx(SUU1) As Double
            Dim hky(SUU1) As Double
            Dim hkz(SUU1) As Double

            Dim hkw1 As Double = FrameFormHatch.Fks.LW
            Dim hkw2 As Double = FrameFormHatch.Fks.DW
            Dim hkw3 As Double = FrameFormHatch.Fks.RW
            Dim hkw4 As Double = FrameFormHatch.Fks.UW
            ' With all four widths 0 there is nothing to shift, and Hx stays 0 by 0.
            If (hkw1 = 0 And hkw2 = 0 And hkw3 = 0 And hkw4 = 0) = True Then Exit Sub

            Select Case FrameFormSettings.Type
                Case 0, 1, 10, 20, 30, 34, 40, 50, 51, 60, 70, 80, 81, 90, 100, 110, 120

                    For PointCnt As Integer = 1 To SUU1
                        hkx(PointCnt) = Px(1, PointCnt)
                        hky(PointCnt) = Py(1, PointCnt)
                        hkz(PointCnt) = Pz(1, PointCnt)
                    Next PointCnt

                    ' LW moves the left corners 1, 4, 5 and 8. DW moves the bottom corners 1, 2, 5
                    ' and 6, RW the right corners 2, 3, 6 and 7, and UW the top corners 4, 3, 8
                    ' and 7. Only widths above 0 are applied, so a negative width is ignored.
                    If hkw1 > 0 Then
                        CoordTool.CalcMove3D(hkx(1), hky(1), hkz(1), hkx(2), hky(2), hkz(2), hkx(1), hky(1), hkz(1), hkw1, MX, MY, MZ)
                        hkx(1) = MX : hky(1) = MY : hkz(1) = MZ
                        ' Each call reads corners already moved by earlier calls; for example,
                        ' corner 4 is moved relative to the new corner 1. Reordering these calls
                        ' or the four width blocks changes the result.
                        CoordTool.CalcMove3D(hkx(4), hky(4), hkz(4), hkx(2), hky(2), hkz(2), hkx(1), hky(1), hkz(1), hkw1, MX, MY, MZ)
                        hkx(4) = MX : hky(4) = MY : hkz(4) = MZ
                        CoordTool.CalcMove3D(hkx(5), hky(5), hkz(5), hkx(6), hky(6), hkz(6), hkx(5), hky(5), hkz(5), hkw1, MX, MY, MZ)
                        hkx(5) = MX : hky(5) = MY : hkz(5) = MZ
                        CoordTool.CalcMove3D(hkx(8), hky(8), hkz(8), hkx(6), hky(6), hkz(6), hkx(5), hky(5), hkz(5), hkw1, MX, MY, MZ)
                        hkx(8) = MX : hky(8) = MY : hkz(8) = MZ
                    End If

                    If hkw2 > 0 Then
                        CoordTool.CalcMove3D(hkx(1), hky(1), hkz(1), hkx(4), hky(4), hkz(4), hkx(1), hky(1), hkz(1), hkw2, MX, MY, MZ)
                        hkx(1) = MX : hky(1) = MY : hkz(1) = MZ
                        CoordTool.CalcMove3D(hkx(2), hky(2), hkz(2), hkx(4), hky(4), hkz(4), hkx(1), hky(1), hkz(1), hkw2, MX, MY, MZ)
                        hkx(2) = MX : hky(2) = MY : hkz(2) = MZ
                        CoordTool.CalcMove3D(hkx(5), hky(5), hkz(5), hkx(8), hky(8), hkz(8), hkx(5), hky(5), hkz(5), hkw2, MX, MY, MZ)
                        hkx(5) = MX : hky(5) = MY : hkz(5) = MZ
                        CoordTool.CalcMove3D(hkx(6), hky(6), hkz(6), hkx(8), hky(8), hkz(8), hkx(5), hky(5), hkz(5), hkw2, MX, MY, MZ)
                        hkx(6) = MX : hky(6) = MY : hkz(6) = MZ
                    End If

                    If hkw3 > 0 Then
                        CoordTool.CalcMove3D(hkx(2), hky(2), hkz(2), hkx(1), hky(1), hkz(1), hkx(2), hky(2), hkz(2), hkw3, MX, MY, MZ)
                        hkx(2) = MX : hky(2) = MY : hkz(2) = MZ
                        CoordTool.CalcMove3D(hkx(3), hky(3), hkz(3), hkx(1), hky(1), hkz(1), hkx(2), hky(2), hkz(2), hkw3, MX, MY, MZ)
                        hkx(3) = MX : hky(3) = MY : hkz(3) = MZ
                        CoordTool.CalcMove3D(hkx(6), hky(6), hkz(6), hkx(5), hky(5), hkz(5), hkx(6), hky(6), hkz(6), hkw3, MX, MY, MZ)
                        hkx(6) = MX : hky(6) = MY : hkz(6) = MZ
                        CoordTool.CalcMove3D(hkx(7), hky(7), hkz(7), hkx(5), hky(5), hkz(5), hkx(6), hky(6), hkz(6), hkw3, MX, MY, MZ)
                        hkx(7) = MX : hky(7) = MY : hkz(7) = MZ
                    End If

                    If hkw4 > 0 Then
                        CoordTool.CalcMove3D(hkx(4), hky(4), hkz(4), hkx(1), hky(1), hkz(1), hkx(4), hky(4), hkz(4), hkw4, MX, MY, MZ)
                        hkx(4) = MX : hky(4) = MY : hkz(4) = MZ
                        CoordTool.CalcMove3D(hkx(3), hky(3), hkz(3), hkx(1), hky(1), hkz(1), hkx(4), hky(4), hkz(4), hkw4, MX, MY, MZ)
                        hkx(3) = MX : hky(3) = MY : hkz(3) = MZ
                        CoordTool.CalcMove3D(hkx(8), hky(8), hkz(8), hkx(5), hky(5), hkz(5), hkx(8), hky(8), hkz(8), hkw4, MX, MY, MZ)
                        hkx(8) = MX : hky(8) = MY : hkz(8) = MZ
                        CoordTool.CalcMove3D(hkx(7), hky(7), hkz(7), hkx(5), hky(5), hkz(5), hkx(8), hky(8), hkz(8), hkw4, MX, MY, MZ)
                        hkx(7) = MX : hky(7) = MY : hkz(7) = MZ
                    End If

                    Dim Ekolo1 As Integer = 1
                    Dim Ekolo2 As Integer = 8

                    ' Hx gets one row of eight points, and Ekolo1 and Ekolo2 are its bounds.
                    ReDim Hx(Ekolo1, Ekolo2)
                    ReDim Hy(Ekolo1, Ekolo2)
                    ReDim Hz(Ekolo1, Ekolo2)

                    Dim K As Integer = 0
                    ' Copies the moved corners in order: the lower ring (KolC 0) to positions 1 to
                    ' 4 and the upper ring (KolC 1) to 5 to 8, so K ends at 8.
                    For KolC As Integer = 0 To 1

                        Dim Corner As Integer = 1 + KolC * 4
                        Dim Corner2 As Integer = 2 + KolC * 4
                        Dim Corner3 As Integer = 4 + KolC * 4
                        K = K + 1
                        Hx(1, K) = hkx(Corner)
                        Hy(1, K) = hky(Corner)
                        Hz(1, K) = hkz(Corner)

                        Corner = 2 + KolC * 4
                        Corner2 = 1 + KolC * 4
                        Corner3 = 3 + KolC * 4
                        K = K + 1
                        Hx(1, K) = hkx(Corner)
                        Hy(1, K) = hky(Corner)
                        Hz(1, K) = hkz(Corner)

                        Corner = 3 + KolC * 4
                        Corner2 = 4 + KolC * 4
                        Corner3 = 2 + KolC * 4
                        K = K + 1
                        Hx(1, K) = hkx(Corner)
                        Hy(1, K) = hky(Corner)
                        Hz(1, K) = hkz(Corner)

                        Corner = 4 + KolC * 4
                        Corner2 = 3 + KolC * 4
                        Corner3 = 1 + KolC * 4
                        K = K + 1
                        Hx(1, K) = hkx(Corner)
                        Hy(1, K) = hky(Corner)
                        Hz(1, K) = hkz(Corner)
                    Next KolC

                    ' Column 0 holds the point count 8, which CreateShapeData uses as PointNum and
                    ' as the Points bound.
                    Hx(1, 0) = K
            End Select

        End Sub

        ''' <summary>
        ''' Builds the Yaku outline (kPx1) and the W outline (kPx2) beneath the base. Each edge of
        ''' row 1's lower ring is offset, and neighbouring offset edges are intersected. Each result
        ''' row has N points: the upper ring at indices N \ 2 + 1 to N, and the lower ring at 1 to N
        ''' \ 2, lying STE or GRI lower.
        ''' </summary>
        Private Shared Sub CalcAdd(ByVal Px(,) As Double, ByVal Py(,) As Double, ByVal Pz(,) As Double,
                          ByRef kPx1(,) As Double, ByRef kPy1(,) As Double, ByRef kPz1(,) As Double,
                          ByRef kPx2(,) As Double, ByRef kPy2(,) As Double, ByRef kPz2(,) As Double)
            Dim CalcLp As Integer = 1
            ' N is the point count of row 1, which is 2 * ArrayCount, so N \ 2 is the number of
            ' plan vertices and edges.
            Dim N As Integer = CInt(Px(1, 0))
            Dim kei As Double = 0.0#

            If FrameFormSettings.STE > 0 Then
                ReDim kPx1(CalcLp, N)
                ReDim kPy1(CalcLp, N)
                ReDim kPz1(CalcLp, N)

                Dim PoliP1(N \ 2, 1) As Double
                Dim PoliP2(N \ 2, 1) As Double

                For K As Integer = 1 To N \ 2
                    Select Case K
                        Case 1
                            ' Edge K runs from vertex K to vertex K + 1. On the rectangle, edge 1
                            ' is the bottom, 2 the right, 3 the top and 4 the left, so each edge
                            ' gets the Fks width of that side, the same pairing CalcEnd uses.
                            kei = InnerMargin + FrameFormHatch.Fks.DW
                        Case 2
                            kei = InnerMargin + FrameFormHatch.Fks.RW
                        Case 3
                            kei = InnerMargin + FrameFormHatch.Fks.UW
                        Case 4
                            kei = InnerMargin + FrameFormHatch.Fks.LW
                    End Select
                    ' The empty case keeps the side-specific distance for the four-corner Types.
                    ' Every other Type uses InnerMargin alone, which also covers edges 5 and 6 of
                    ' six-point outlines that have no case above.
                    Select Case FrameFormSettings.Type
                        Case 0, 1, 10, 20, 30, 34, 40, 50, 51, 60, 70, 80, 81, 90, 100, 110, 120
                        Case Else
                            kei = InnerMargin
                    End Select

                    Dim J As Integer = K + 1
                    If J > N \ 2 Then J = 1
                    ' The vector (Py(J) - Py(K), -(Px(J) - Px(K))) is the edge direction turned a
                    ' quarter clockwise. For the rectangle's bottom edge from (-500, -400) to
                    ' (500, -400), the direction is (1000, 0) and the passed vector is (0, -1000),
                    ' pointing away from the centre. Both ends of the edge go to
                    ' CoordTool.CalcMove with this vector and kei. The results land in column 0
                    ' for the start and column 1 for the end.
                    CoordTool.CalcMove(Px(1, K), Py(1, K), 0.0#, 0.0#, Py(1, J) - Py(1, K), -(Px(1, J) - Px(1, K)), kei, PoliP1(K, 0), PoliP2(K, 0))
                    CoordTool.CalcMove(Px(1, J), Py(1, J), 0.0#, 0.0#, Py(1, J) - Py(1, K), -(Px(1, J) - Px(1, K)), kei, PoliP1(K, 1), PoliP2(K, 1))
                Next K

                For K As Integer = 1 To N \ 2
                    Dim J As Integer = K + 1
                    If J > N \ 2 Then J = 1
                    Dim k2 As Integer = J + N \ 2

                    Dim CrossX As Double = 0.0#
                    Dim CrossY As Double = 0.0#

                    ' The corner shared by edges K and J is the crossing of their offset lines
                    ' from CoordTool.CalcCross, and it is stored at J + N \ 2. For N 8 and K 4, J
                    ' wraps to 1 and the corner goes to index 5.
                    CoordTool.CalcCross(PoliP1(K, 0), PoliP2(K, 0), PoliP1(K, 1), PoliP2(K, 1),
                              PoliP1(J, 0), PoliP2(J, 0), PoliP1(J, 1), PoliP2(J, 1), CrossX, CrossY)
                    kPx1(CalcLp, k2) = CrossX
                    kPy1(CalcLp, k2) = CrossY
                    ' The upper ring sits at the base height Pz(1, 1), which equals endP.Z.
                    kPz1(CalcLp, k2) = Pz(1, 1)
                Next K
                ' Column 0 records N points, the same count as the source row.
                kPx1(CalcLp, 0) = N
                For K As Integer = 1 To N \ 2
                    Dim k2 As Integer = K + N \ 2
                    kPx1(CalcLp, K) = kPx1(CalcLp, k2)
                    kPy1(CalcLp, K) = kPy1(CalcLp, k2)
                    ' The lower ring repeats the upper plan points STE lower. With endP.Z 0 and
                    ' STE 100, the rings are at 0 and -100.
                    kPz1(CalcLp, K) = kPz1(CalcLp, k2) - FrameFormSettings.STE
                Next K
            End If

            ' W is computed from the same base outline as Yaku, not from the Yaku outline, and
            ' uses OuterMargin. Its upper ring sits at the Yaku bottom, and its lower ring is GRI
            ' further down.
            If FrameFormSettings.GRI > 0 Then
                ReDim kPx2(CalcLp, N)
                ReDim kPy2(CalcLp, N)
                ReDim kPz2(CalcLp, N)

                Dim WPoliP1(N \ 2, 1) As Double
                Dim WPoliP2(N \ 2, 1) As Double

                For K As Integer = 1 To N \ 2
                    Select Case K
                        Case 1
                            kei = OuterMargin + FrameFormHatch.Fks.DW
                        Case 2
                            kei = OuterMargin + FrameFormHatch.Fks.RW
                        Case 3
                            kei = OuterMargin + FrameFormHatch.Fks.UW
                        Case 4
                            kei = OuterMargin + FrameFormHatch.Fks.LW
                    End Select
                    Select Case FrameFormSettings.Type
                        Case 0, 1, 10, 20, 30, 34, 40, 50, 51, 60, 70, 80, 81, 90, 100, 110, 120
                        Case Else
                            kei = OuterMargin
                    End Select

                    Dim J As Integer = K + 1
                    If J > N \ 2 Then J = 1
                    CoordTool.CalcMove(Px(1, K), Py(1, K), 0.0#, 0.0#, Py(1, J) - Py(1, K), -(Px(1, J) - Px(1, K)), kei, WPoliP1(K, 0), WPoliP2(K, 0))
                    CoordTool.CalcMove(Px(1, J), Py(1, J), 0.0#, 0.0#, Py(1, J) - Py(1, K), -(Px(1, J) - Px(1, K)), kei, WPoliP1(K, 1), WPoliP2(K, 1))
                Next K

                For K As Integer = 1 To N \ 2
                    Dim J As Integer = K + 1
                    If J > N \ 2 Then J = 1
                    Dim k2 As Integer = J + N \ 2

                    Dim CrossX As Double = 0.0#
                    Dim CrossY As Double = 0.0#

                    CoordTool.CalcCross(WPoliP1(K, 0), WPoliP2(K, 0), WPoliP1(K, 1), WPoliP2(K, 1),
                              WPoliP1(J, 0), WPoliP2(J, 0), WPoliP1(J, 1), WPoliP2(J, 1), CrossX, CrossY)
                    kPx2(CalcLp, k2) = CrossX
                    kPy2(CalcLp, k2) = CrossY
                    kPz2(CalcLp, k2) = Pz(1, 1) - FrameFormSettings.STE
                Next K
                kPx2(CalcLp, 0) = N
                For K As Integer = 1 To N \ 2
                    Dim k2 As Integer = K + N \ 2
                    kPx2(CalcLp, K) = kPx2(CalcLp, k2)
                    kPy2(CalcLp, K) = kPy2(CalcLp, k2)
                    ' With endP.Z 0, STE 100 and GRI 50, the W rings are at -100 and -150.
                    kPz2(CalcLp, K) = kPz2(CalcLp, k2) - FrameFormSettings.GRI
                Next K
            End If

        End Sub

        ''' <summary>
        ''' For Type 11 only, turns each six-point row of Px, kPx1 and kPx2, which holds two
        ''' triangle rings, into an eight-point row laid out like the rectangle. Vertex 3 of each
        ''' ring is replaced by two points derived through CoordTool.CalcMove3D with LAR_L, 0.01:
        ''' one uses point 2 and the other uses point 1.
        ''' </summary>
        Private Shared Sub ExpandType11Points(ByRef Px(,) As Double, ByRef Py(,) As Double, ByRef Pz(,) As Double,
                                     ByRef kPx1(,) As Double, ByRef kPy1(,) As Double, ByRef kPz1(,) As Double,
                                     ByRef kPx2(,) As Double, ByRef kPy2(,) As Double, ByRef kPz2(,) As Double)
            If FrameFormSettings.Type = 11 Then

                Dim LAR_L As Double = 1 / 100

                For K As Integer = 1 To UBound(Px, 1)
                    ' Only rows with exactly 6 points are changed. A row already at 8 is left
                    ' alone, so repeating the call has no effect.
                    If Px(K, 0) = 6 Then
                        ' ReDim Preserve may change only the last dimension, which is all that is
                        ' needed to add points 7 and 8.
                        If UBound(Px, 2) < 8 Then
                            ReDim Preserve Px(UBound(Px, 1), 8)
                            ReDim Preserve Py(UBound(Px, 1), 8)
                            ReDim Preserve Pz(UBound(Px, 1), 8)
                        End If

                        ' Moves the upper ring from slots 4 to 6 into slots 5 to 7, working from
                        ' the top down so no point is overwritten before it is copied. Slot 4
                        ' keeps a stale copy until the next step rewrites it.
                        For m As Integer = 7 To 5 Step -1
                            Px(K, m) = Px(K, m - 1)
                            Py(K, m) = Py(K, m - 1)
                            Pz(K, m) = Pz(K, m - 1)
                        Next m

                        For d As Integer = 0 To 1
                            ' The ring's vertex 3 (slot 7 for the upper ring after the shift) is
                            ' saved first. The first call overwrites that slot, and the second
                            ' call still needs the old value.
                            Dim x3 As Double = Px(K, 3 + 4 * d)
                            Dim y3 As Double = Py(K, 3 + 4 * d)
                            Dim z3 As Double = Pz(K, 3 + 4 * d)

                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, Px(K, 2 + 4 * d), Py(K, 2 + 4 * d), Pz(K, 2 + 4 * d), LAR_L,
                                        Px(K, 3 + 4 * d), Py(K, 3 + 4 * d), Pz(K, 3 + 4 * d))
                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, Px(K, 1 + 4 * d), Py(K, 1 + 4 * d), Pz(K, 1 + 4 * d), LAR_L,
                                       Px(K, 4 + 4 * d), Py(K, 4 + 4 * d), Pz(K, 4 + 4 * d))
                        Next d
                        ' The new count of 8 lets CreateShapeData size Points to match the grown
                        ' arrays.
                        Px(K, 0) = 8
                    End If
                Next K

                ' Applies the same expansion to the kPx1 rows. When STE is not above 0, kPx1 is 0
                ' by 0 and the loop does not run.
                For K As Integer = 1 To UBound(kPx1, 1)
                    If kPx1(K, 0) = 6 Then
                        If UBound(kPx1, 2) < 8 Then
                            ReDim Preserve kPx1(UBound(kPx1, 1), 8)
                            ReDim Preserve kPy1(UBound(kPx1, 1), 8)
                            ReDim Preserve kPz1(UBound(kPx1, 1), 8)
                        End If

                        For m As Integer = 7 To 5 Step -1
                            kPx1(K, m) = kPx1(K, m - 1)
                            kPy1(K, m) = kPy1(K, m - 1)
                            kPz1(K, m) = kPz1(K, m - 1)
                        Next m

                        For d As Integer = 0 To 1
                            Dim x3 As Double = kPx1(K, 3 + 4 * d)
                            Dim y3 As Double = kPy1(K, 3 + 4 * d)
                            Dim z3 As Double = kPz1(K, 3 + 4 * d)

                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, kPx1(K, 2 + 4 * d), kPy1(K, 2 + 4 * d), kPz1(K, 2 + 4 * d), LAR_L,
                                        kPx1(K, 3 + 4 * d), kPy1(K, 3 + 4 * d), kPz1(K, 3 + 4 * d))
                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, kPx1(K, 1 + 4 * d), kPy1(K, 1 + 4 * d), kPz1(K, 1 + 4 * d), LAR_L,
                                       kPx1(K, 4 + 4 * d), kPy1(K, 4 + 4 * d), kPz1(K, 4 + 4 * d))
                        Next d

                        kPx1(K, 0) = 8
                    End If
                Next K

                ' Applies the same expansion to the kPx2 rows, which exist only when GRI is above
                ' 0.
                For K As Integer = 1 To UBound(kPx2, 1)
                    If kPx2(K, 0) = 6 Then
                        If UBound(kPx2, 2) < 8 Then
                            ReDim Preserve kPx2(UBound(kPx2, 1), 8)
                            ReDim Preserve kPy2(UBound(kPx2, 1), 8)
                            ReDim Preserve kPz2(UBound(kPx2, 1), 8)
                        End If
                        For m As Integer = 7 To 5 Step -1
                            kPx2(K, m) = kPx2(K, m - 1)
                            kPy2(K, m) = kPy2(K, m - 1)
                            kPz2(K, m) = kPz2(K, m - 1)
                        Next m

                        For d As Integer = 0 To 1
                            Dim x3 As Double = kPx2(K, 3 + 4 * d)
                            Dim y3 As Double = kPy2(K, 3 + 4 * d)
                            Dim z3 As Double = kPz2(K, 3 + 4 * d)

                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, kPx2(K, 2 + 4 * d), kPy2(K, 2 + 4 * d), kPz2(K, 2 + 4 * d), LAR_L,
                                        kPx2(K, 3 + 4 * d), kPy2(K, 3 + 4 * d), kPz2(K, 3 + 4 * d))
                            CoordTool.CalcMove3D(x3, y3, z3, x3, y3, z3, kPx2(K, 1 + 4 * d), kPy2(K, 1 + 4 * d), kPz2(K, 1 + 4 * d), LAR_L,
                                       kPx2(K, 4 + 4 * d), kPy2(K, 4 + 4 * d), kPz2(K, 4 + 4 * d))
                        Next d

                        kPx2(K, 0) = 8
                    End If
                Next K
            End If

        End Sub

        ''' <summary>
        ''' Places Type \ 10 points in a grid inside the BB1 by BB2 section around (Cx, Cy) and
        ''' rotates them by FrameFormHatch.Angle. Each point is written as a vertical segment from
        ''' Cz - KUIL to Cz + KUIDep. Grid counts, pitches and skipped cells depend on Type and DXY.
        ''' </summary>
        Private Shared Sub CalcCenter(ByVal Cx As Double, ByVal Cy As Double, ByVal Cz As Double,
                             ByRef Px(,) As Double, ByRef Py(,) As Double, ByRef Pz(,) As Double)
            ' Nothing is written when CreateZahyou marked the section invalid. The arrays stay 0
            ' by 0, and WKAll gets no solids.
            If SectionValid = False Then Exit Sub

            ' STE here is a local count, Type \ 10, not FrameFormSettings.STE. Type 40 gives 4,
            ' Type 120 gives 12, and Types 0 and 1 give 0; tkx and tky are sized to it.
            Dim STE As Integer = FrameFormSettings.Type \ 10
            Dim tkx(STE) As Double
            Dim tky(STE) As Double
            Dim Hazure As Double = Sqrt(2.0#)
            Dim sq3 As Double = Sqrt(3.0#)

            If STE > 0 Then
                Dim NyX As Integer = 0, NyY As Integer = 0
                Dim DSx As Double = 0.0#, DSy As Double = 0.0#
                Dim AX As Double, AY As Double
                Dim PitchX As Integer, PitchY As Integer
                Dim KeiR As Double, ctcx As Double, ctcy As Double, WPITx As Double, WPITy As Double
                Dim LEnx As Double, LEny As Double
                Dim k As Integer

                ' NyX and NyY are the grid counts across BB1 and BB2. DSx and DSy are the span of
                ' that grid and are used only to compute AX and AY.
                If FrameFormSettings.DXY = "X" Then
                    Select Case FrameFormSettings.Type
                        Case 0
                            DSx = FrameFormSettings.BB1
                            DSy = FrameFormSettings.BB2
                        Case 1
                            DSx = FrameFormSettings.BB1
                            DSy = FrameFormSettings.BB2
                        Case 10
                            NyX = 1
                            NyY = 1
                            DSx = FrameFormSettings.Aki * 2
                            DSy = DSx
                        Case 11
                            NyX = 1
                            NyY = 1
                            DSx = FrameFormSettings.BB1
                            DSy = FrameFormSettings.BB2
                        Case 12
                            NyX = 1
                            NyY = 1
                            DSx = FrameFormSettings.Aki * 2
                            DSy = DSx
                        Case 20
                            NyX = 2
                            NyY = 1
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2
                        Case 21
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2
                        Case 30
                            NyX = 3
                            NyY = 1
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = FrameFormSettings.Aki * 2
                        Case 31
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 4 / sq3 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3 / 2
                        Case 32
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = DSx
                        Case 33
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = 2 * FrameFormSettings.Aki + FrameFormSettings.PIT * sq3 / 2
                        Case 34
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = 2 * FrameFormSettings.Aki + FrameFormSettings.PIT * sq3 / 2
                        Case 40
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = DSx
                        Case 41
                            NyX = 3
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 50
                            NyX = 2
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * Hazure
                            DSy = DSx
                        Case 51
                            NyX = 2
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 60
                            NyX = 3
                            NyY = 2
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 70
                            NyX = 3
                            NyY = 3
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 71
                            NyX = 3
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 4 / sq3 + FrameFormSettings.PIT * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 80
                            NyX = 4
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 81
                            NyX = 3
                            NyY = 3
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 90
                            NyX = 3
                            NyY = 3
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = DSx
                        Case 100
                            NyX = 4
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 101
                            NyX = 4
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 4 / sq3 + FrameFormSettings.PIT * 3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 110
                            NyX = 4
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 120
                            NyX = 4
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                            DSy = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                    End Select
                Else
                    Select Case FrameFormSettings.Type
                        Case 0
                            DSx = FrameFormSettings.BB1
                            DSy = FrameFormSettings.BB2
                        Case 1
                            DSx = FrameFormSettings.BB1
                            DSy = FrameFormSettings.BB2
                        Case 10
                            NyX = 1
                            NyY = 1
                            DSx = FrameFormSettings.Aki * 2
                            DSy = DSx
                        Case 20
                            NyX = 1
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 30
                            NyX = 1
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2
                            DSy = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Case 34
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3 / 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                        Case 40
                            NyX = 2
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = DSx
                        Case 41
                            NyX = 2
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 2
                        Case 50
                            NyX = 3
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * Hazure
                            DSy = DSx
                        Case 51
                            NyX = 3
                            NyY = 2
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                        Case 60
                            NyX = 2
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Case 70
                            NyX = 3
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Case 71
                            NyX = 3
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = FrameFormSettings.Aki * 4 / sq3 + FrameFormSettings.PIT * 2
                        Case 80
                            NyX = 2
                            NyY = 4
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Case 81
                            NyX = 3
                            NyY = 3
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                        Case 90
                            NyX = 3
                            NyY = 3
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = DSx
                        Case 100
                            NyX = 3
                            NyY = 4
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Case 101
                            NyX = 3
                            NyY = 4
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = FrameFormSettings.Aki * 4 / sq3 + FrameFormSettings.PIT * 3
                        Case 110
                            NyX = 3
                            NyY = 4
                            DSx = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * sq3
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                        Case 120
                            NyX = 3
                            NyY = 4
                            DSx = (FrameFormSettings.Aki + FrameFormSettings.PIT) * 2
                            DSy = FrameFormSettings.Aki * 2 + FrameFormSettings.PIT * 3
                    End Select
                End If

                ' AX and AY are the free margin on each side of the span. They matter only when a
                ' direction has a single point, which is then centred; for Type 10, ctcx = Aki +
                ' (BB1 - 2 * Aki) / 2 = BB1 / 2.
                AX = (FrameFormSettings.BB1 - DSx) / 2
                AY = (FrameFormSettings.BB2 - DSy) / 2

                PitchX = NyX
                PitchY = NyY
                ' For these Types, in the non-"X" case, the Y grid gets 2 * NyY - 1 rows so that
                ' alternating cells can be skipped below.
                If FrameFormSettings.DXY = "Y" Then
                    Select Case FrameFormSettings.Type
                        Case 50, 51, 70, 71, 81, 100, 101, 110
                            PitchY = 2 * NyY - 1
                    End Select
                End If

                KeiR = FrameFormSettings.KEI
                If KeiR < 7 Then KeiR = 7
                If KeiR > 20 Then KeiR = 20

                ' With several points in a direction, the first sits Aki in from the edge and the
                ' rest are spread evenly up to Aki from the far edge. BB1 1000, Aki 150 and NyX 2
                ' give a ctcx of 150 and a WPITx of 700.
                If NyX = 1 Then
                    ctcx = FrameFormSettings.Aki + AX
                    WPITx = FrameFormSettings.PIT
                Else
                    ctcx = FrameFormSettings.Aki
                    WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / (NyX - 1)
                End If

                If NyY = 1 Then
                    ctcy = FrameFormSettings.Aki + AY
                    WPITy = FrameFormSettings.PIT
                Else
                    ctcy = FrameFormSettings.Aki
                    WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / (NyY - 1)
                End If

                ' Per-Type overrides. Many Types expand the X grid to 2 * NyX - 1 columns with a
                ' smaller pitch so that a checkerboard of cells can be dropped in the loop below.
                If FrameFormSettings.DXY = "X" Then
                    Select Case FrameFormSettings.Type
                        Case 10
                            ctcx = FrameFormSettings.BB1 / 2
                            ctcy = FrameFormSettings.BB2 / 2
                        Case 11
                            ctcx = FrameFormSettings.Aki
                            WPITx = FrameFormSettings.BB1 - ctcx
                            ctcy = FrameFormSettings.Aki
                            WPITy = FrameFormSettings.BB2 - ctcy
                        Case 12
                            ctcx = FrameFormSettings.BB1 / 2
                            ctcy = FrameFormSettings.BB2 / 2
                        Case 31
                            PitchX = 2 * NyX - 1
                            ctcx = FrameFormSettings.Aki * (2 / Sqrt(3))
                            ' ctcx is rounded up to a whole number when it has a fraction: Aki 100
                            ' gives 115.47, which becomes 116.
                            ctcx = IIf(ctcx - Int(ctcx) = 0, ctcx, Int(ctcx + 1))
                            WPITx = (FrameFormSettings.BB1 - ctcx * 2) / 2
                        Case 33
                            PitchX = 2 * NyX - 1
                            WPITx = WPITx / 2
                        Case 34
                            PitchX = 2 * NyX - 1
                            WPITx = WPITx / 2
                        Case 50
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 51
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 70
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 4
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 71
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 4
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 81
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 4
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 100
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 6
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 101
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 6
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 110
                            PitchX = 2 * NyX - 1
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 6
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                    End Select
                Else
                    Select Case FrameFormSettings.Type
                        Case 34
                            PitchY = 2 * NyY - 1
                            WPITy = WPITy / 2
                        Case 50
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 51
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 2
                        Case 70
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 4
                        Case 71
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 4
                        Case 81
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 4
                        Case 100
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 6
                        Case 101
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 6
                        Case 110
                            WPITx = (FrameFormSettings.BB1 - FrameFormSettings.Aki * 2) / 2
                            WPITy = (FrameFormSettings.BB2 - FrameFormSettings.Aki * 2) / 6
                    End Select
                End If

                ' LEnx and LEny are the left and top edges of the section, so x grows from the
                ' left and y falls from the top.
                LEnx = Cx - FrameFormSettings.BB1 / 2
                LEny = Cy + FrameFormSettings.BB2 / 2
                k = 0
                ' Cells are skipped by Type-specific rules. For Type 50 with "X", the 3 by 3 grid
                ' keeps only cells where ix + iy is even: (1,1), (1,3), (2,2), (3,1) and (3,3).
                ' That makes five points, matching Type \ 10.
                For ix As Integer = 1 To PitchX
                    For iy As Integer = 1 To PitchY
                        ' Type 32 keeps (1,1), (1,2) and (2,1). Type 12 skips every cell, since ix
                        ' + iy is at least 2, and relies on the single-point step below. Type 21
                        ' keeps (1,2) and (2,1).
                        If FrameFormSettings.Type = 32 And ix + iy > 3 Then GoTo Tuge1
                        If FrameFormSettings.Type = 12 And ix + iy > 1 Then GoTo Tuge1
                        If FrameFormSettings.Type = 21 And ((ix = 1 And iy = 1) Or (ix = 2 And iy = 2)) Then GoTo Tuge1
                        If FrameFormSettings.DXY = "X" Then
                            If FrameFormSettings.Type = 41 And iy = 2 And ix <> 2 Then GoTo Tuge1
                            If FrameFormSettings.Type = 34 And ((ix + iy) Mod 2) = 0 Then GoTo Tuge1
                        Else
                            If FrameFormSettings.Type = 41 And ix = 2 And iy <> 2 Then GoTo Tuge1
                            If FrameFormSettings.Type = 34 And ((ix + iy) Mod 2) = 1 Then GoTo Tuge1
                        End If
                        If FrameFormSettings.Type = 50 And ((ix + iy) Mod 2) = 1 Then GoTo Tuge1
                        If FrameFormSettings.Type = 51 And ((ix + iy) Mod 2) = 1 Then GoTo Tuge1
                        If (FrameFormSettings.Type = 81 Or FrameFormSettings.Type = 110) And ((ix + iy) Mod 2) = 1 Then GoTo Tuge1
                        If (FrameFormSettings.Type = 31 Or FrameFormSettings.Type = 33) And ((ix + iy) Mod 2) = 0 Then GoTo Tuge1
                        If (FrameFormSettings.Type = 70 Or FrameFormSettings.Type = 71 Or FrameFormSettings.Type = 100 Or FrameFormSettings.Type = 101) And ((ix + iy) Mod 2) = 0 Then GoTo Tuge1

                        k = k + 1
                        ' Example for Type 40 with Cx = Cy = 0, BB1 = BB2 = 1000 and Aki 150. x
                        ' comes out at -350 and 350 and y at 350 and -350, giving the four points
                        ' 150 in from each corner.
                        tkx(k) = LEnx + ctcx + WPITx * (ix - 1)
                        tky(k) = LEny - ctcy - WPITy * (iy - 1)
Tuge1:
                    Next iy
                Next ix

                ' A single point is always moved to the section centre, whatever the grid gave.
                ' This covers Types 10 to 19, including Type 12, whose grid produced nothing.
                If STE = 1 Then
                    tkx(1) = Cx
                    tky(1) = Cy
                End If

                ' Points are rotated about (Cx, Cy) by the same angle used for the outline, so
                ' they keep their place relative to it.
                If FrameFormHatch.Angle <> 0 Then
                    For I As Integer = 1 To STE
                        CoordTool.Rotate(Cx, Cy, FrameFormHatch.Angle, tkx(I), tky(I))
                    Next
                End If
            End If

            ' Each row is one segment. Column 0 holds -1 in Px and KEI / 2 in Py, which
            ' CreateShapeData copies to PointNum and PointFlag. When STE is 0, only row 0 exists
            ' and no segments are made.
            ReDim Px(STE, 4)
            ReDim Py(STE, 4)
            ReDim Pz(STE, 4)
            For Cnt As Integer = 1 To STE
                Px(Cnt, 0) = -1 : Py(Cnt, 0) = FrameFormSettings.KEI / 2

                ' Point 1 is the lower end, KUIL below Cz, and point 2 is the upper end, KUIDep
                ' above it. Points 3 and 4 are fixed at (0, 0, 1).
                Px(Cnt, 1) = tkx(Cnt) : Py(Cnt, 1) = tky(Cnt) : Pz(Cnt, 1) = Cz - FrameFormSettings.KUIL
                Px(Cnt, 2) = tkx(Cnt) : Py(Cnt, 2) = tky(Cnt) : Pz(Cnt, 2) = Cz + FrameFormSettings.KUIDep
                Px(Cnt, 3) = 0.0# : Py(Cnt, 3) = 0.0# : Pz(Cnt, 3) = 1.0#
                Px(Cnt, 4) = 0.0# : Py(Cnt, 4) = 0.0# : Pz(Cnt, 4) = 1.0#
            Next Cnt

        End Sub

        ''' <summary>
        ''' Maps Type to the ShapeType code stored on Hai, HaiAndYaku, Yaku and W. The code is
        ''' non-zero exactly for the Types that CreateOffsetData gives a special outline and
        ''' CalcKeiData limits to one section, and 0 for the four-corner Types. Types 12, 21 and 32
        ''' share code 12 because they share one outline.
        ''' </summary>
        Private Shared Function get_Shape() As Integer
            get_Shape = 0
            Select Case FrameFormSettings.Type
                Case 11
                    get_Shape = 11
                Case 12, 21, 32
                    get_Shape = 12
                Case 31
                    get_Shape = 13
                Case 33
                    get_Shape = 14
                Case 41
                    get_Shape = 15
                Case 71, 101
                    get_Shape = 16
                Case Else
                    get_Shape = 0
            End Select
        End Function

    End Class
End Namespace
