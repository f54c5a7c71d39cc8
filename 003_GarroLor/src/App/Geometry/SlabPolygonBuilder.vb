' Builds 3D slab solids for every slab layout record in Poly3D.CalcData.SLABhai and returns them
' as polygon structures. BuildSlabPolygons resolves each record's corner nodes and finds a section
' record, first in the slab table and then in the void table. It hands the record to
' CalcSLAB_KEINODEnew, which cleans up the corner ring, derives lower and upper outlines from
' nearby member polygons, splits the outline into faces, extrudes each face between level planes
' and may add haunch solids. The helpers share global state: FileFormat.SLABH and
' FileFormat.SlabLayoutSettings are loaded per record before the build and are read, and partly
' rewritten, by the helpers, while FileFormat.GirderGroupSettings is overwritten during the member
' scan. ArrangeDrawPolygons is a separate entry that turns one built structure into plan drawing
' lines. Arrays are 1-based throughout; slot 0 is unused or holds a point count.
Option Strict Off
Option Explicit On

Imports GarroLor

Namespace App.Geometry

    Friend Class SlabPolygonBuilder

#Region "スラブ　構成要素を求める　ポリゴン法"

        ''' <summary>
        ''' 指定階のスラブ設備構成要素を取得する(ポリゴン法）
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function BuildSlabPolygons() As FileFormat.Polygon3DArrayxStructure()

            ' Returns Nothing when MemberFlags.HasSlab is off. Otherwise it returns the built
            ' solids, which are also merged into the model. Index 0 of the result is never filled.
            BuildSlabPolygons = Nothing

            ' solidMax is the current upper bound of the result array and solidNum the last filled
            ' slot; the array grows in steps of 1000 whenever solidNum passes solidMax.
            Dim solidMax As Integer, solidNum As Integer
            solidMax = 1000
            solidNum = 0

            ' Rlin walks the layout records; index 0 of SLABhai is never read.
            Dim Rlin As Integer

            Dim plhrec1 As Integer
            ' plhrec1 is the progress denominator. With 5 entries (indices 1 to 4 in use) it is 4,
            ' so record 2 reports 50 percent. With a single entry the loop body never runs, so no
            ' division by zero happens.
            plhrec1 = Poly3D.CalcData.SLABhai.Length - 1

            ' errFlag marks a record whose corner nodes could not be resolved; such a record is
            ' skipped whole.
            Dim errFlag As Boolean = False

            Dim polygon() As FileFormat.Polygon3DArrayxStructure
            If Poly3D.MemberFlags.HasSlab Then

                ' Slots 1 to 1000 are available before the first growth step.
                ReDim polygon(solidMax)

                For Rlin = 1 To Poly3D.CalcData.SLABhai.Length - 1

                    ' Progress is reported before each record is processed, so the last record
                    ' reports 100 percent before its build has run.
                    If Poly3D.GaugeEnabled Then
                        BasicTool.GaugeProgress.GaugePercent((Rlin / plhrec1) * 100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.SlabIndex))
                    End If

                    'スラブ配置
                    FileFormat.SLABH = SetDataClass.SetSLABhai(Poly3D.CalcData.SLABhai(Rlin))

                    ' From here on FileFormat.SLABH holds the current record. Every helper reads
                    ' it as shared state, so it must be loaded before CalcSLAB_KEINODEnew is
                    ' called.
                    Dim zmin As Integer
                    ' zmin starts one above Nspz, so the floor index of any resolved corner lowers
                    ' it. It ends as the lowest corner floor and becomes both FloorFrom and the
                    ' floor passed to the build. For example, corners on floors 3, 3, 2 and 3 give
                    ' 2.
                    zmin = Poly3D.AllData.Nspz + 1

                    'スラブ　角点座標を求める
                    Dim KEINOD() As FileFormat.KEINODExStructure
                    ' KEINOD, GL, KAI_moto and KAI are sized to Corner so that corner j uses index
                    ' j; slot 0 stays unused.
                    ReDim KEINOD(FileFormat.SLABH.Corner)
                    ' Only KAI is read later, to find the lowest floor; GL and KAI_moto simply
                    ' receive the outputs of GetNodeCoordinates.
                    Dim GL(FileFormat.SLABH.Corner) As Integer, KAI_moto(FileFormat.SLABH.Corner) As Integer, KAI(FileFormat.SLABH.Corner) As Integer  '角ＧＬ，角階

                    ' Reset per record so that a failure in one record does not skip the next.
                    errFlag = False

                    For j = 1 To FileFormat.SLABH.Corner
                        ' A node with ID 0 is treated as "not found", and the remaining corners
                        ' are not examined.
                        KEINOD(j) = CalcSub.GetPolyNode(FileFormat.SLABH.Point(j).NodeID)

                        If KEINOD(j).ID = 0 Then
                            errFlag = True
                            Exit For
                        End If

                        ' GetNodeCoordinates fills the ground level and floor outputs for the
                        ' corner; a False return drops the record.
                        If CalcSub.GetNodeCoordinates(KEINOD(j), GL(j), KAI_moto(j), KAI(j), "", "", "") = False Then
                            errFlag = True
                            Exit For
                        End If

                        'Z方向最小値（0:GL）を求める
                        If zmin > KAI(j) Then zmin = KAI(j)
                    Next

                    ' A single unresolved corner drops the whole record, so nothing is added for a
                    ' partially resolved slab.
                    If errFlag = True Then
                        Continue For
                    End If

                    '下端LEVEL
                    Dim SaSFugo As String
                    ' Fugo with its spaces removed is the section key; an empty key means the
                    ' record produces no solid at all.
                    SaSFugo = SCLib4.RemoveSpaces(FileFormat.SLABH.Fugo)

                    If SaSFugo <> "" Then

                        Dim StaFile As String = ""
                        Dim staRec As Integer
                        staRec = 0

                        ' A nonzero return means the key was found in the slab section table, and
                        ' StaFile names the table that was used.
                        staRec = SetDataClass.SetSLABstaData(SaSFugo)

                        If staRec <> 0 Then
                            StaFile = "SSSSTA"
                        Else
                            ' Fallback to the void table. Here the thickness comes from
                            ' VOIDS.HATU, HN1ATU is set equal to ATU and HN1LNG to 0. Both haunch
                            ' variants in ApplyHaunch need |ATU| to differ from |HN1ATU|, so void
                            ' sections get no haunch.
                            staRec = SetDataClass.SetVOIDstaData(SaSFugo)
                            StaFile = "VOIDSTA"
                            FileFormat.SlabLayoutSettings.ATU = FileFormat.VOIDS.HATU
                            FileFormat.SlabLayoutSettings.HN1ATU = FileFormat.SlabLayoutSettings.ATU
                            FileFormat.SlabLayoutSettings.HN1LNG = 0
                        End If

                        ' The key was found in neither table, so the record is skipped.
                        If staRec = 0 Then Continue For

                        '------------------------------------------------------------------
                        'データは下端LEVEL
                        Dim solidwk1 As FileFormat.Polygon3DArrayxStructure
                        ' solidwk1 receives the structural body solid of the slab, followed by its
                        ' lower and upper outline entries.
                        solidwk1 = New FileFormat.Polygon3DArrayxStructure

                        solidwk1.LineID = CadLineID.SlabID
                        solidwk1.HaiFile = "SLABHAI"
                        solidwk1.HaiRec = FileFormat.SLABH.GID
                        solidwk1.StaFile = StaFile
                        solidwk1.StaRec = staRec
                        solidwk1.JointId = 2701
                        solidwk1.FgoName = SaSFugo
                        ' Buzai1 stores the ATU thickness that was in effect while this record was
                        ' built.
                        solidwk1.Buzai1 = FileFormat.SlabLayoutSettings.ATU
                        solidwk1.Buzai2 = 0

                        solidwk1.GUID = FileFormat.SLABH.GUID
                        solidwk1.ShapeType = FileFormat.Polygon3DArrayxStructure.Polygon3DShape.Type_PolySolid
                        solidwk1.FloorFrom = zmin

                        Dim solidwk2 As FileFormat.Polygon3DArrayxStructure
                        ' solidwk2 receives the finish solid. It only gets solids when Fks.DW or
                        ' Fks.UW is positive; otherwise it is left as created here.
                        solidwk2 = New FileFormat.Polygon3DArrayxStructure

                        solidwk2.LineID = CadLineID.SlabFs
                        solidwk2.HaiFile = "SLABHAI"
                        solidwk2.HaiRec = FileFormat.SLABH.GID
                        solidwk2.StaFile = StaFile
                        solidwk2.StaRec = staRec
                        solidwk2.JointId = 2701
                        solidwk2.FgoName = SaSFugo
                        ' The finish depth is the thickness plus both finish amounts; for example,
                        ' ATU 150, UW 30 and DW 20 give 200.
                        solidwk2.Buzai1 = FileFormat.SlabLayoutSettings.ATU + FileFormat.SLABH.Fks.UW + FileFormat.SLABH.Fks.DW
                        solidwk2.Buzai2 = 0

                        solidwk2.GUID = FileFormat.SLABH.GUID
                        solidwk2.ShapeType = FileFormat.Polygon3DArrayxStructure.Polygon3DShape.Type_PolySolid
                        solidwk2.FloorFrom = zmin

                        'スラブ下端，上端ソリッドを求める
                        CalcSLAB_KEINODEnew(zmin, KEINOD, solidwk1, solidwk2)

                        ' CalcSLAB_KEINODEnew has filled SolidNum and Solids of both work
                        ' structures. The finish solid is stored only when the body solid exists,
                        ' so a finish entry always follows its body entry.
                        If solidwk1.SolidNum > 0 Then
                            solidNum = solidNum + 1
                            ' Example: once 1000 slots are filled, the 1001st solid raises
                            ' solidMax to 2000, and ReDim Preserve keeps the earlier entries.
                            If solidNum > solidMax Then
                                solidMax = solidMax + 1000
                                ReDim Preserve polygon(solidMax)
                            End If
                            ' The body entry takes the next slot; the finish entry, if any, takes
                            ' the slot after it.
                            polygon(solidNum) = solidwk1.Clone()

                            If solidwk2.SolidNum > 0 Then
                                solidNum = solidNum + 1

                                If solidNum > solidMax Then
                                    solidMax = solidMax + 1000
                                    ReDim Preserve polygon(solidMax)
                                End If
                                polygon(solidNum) = solidwk2.Clone()
                            End If
                        End If
                    End If

                Next Rlin

                ' The array is trimmed to the number of filled slots. With no solids it still
                ' exists and holds only slot 0.
                ReDim Preserve polygon(solidNum)

                ' The trimmed array is the value returned to the caller.
                BuildSlabPolygons = polygon

                ' MergePolygonsIntoModel receives the same trimmed array that is returned.
                Poly3D.MergePolygonsIntoModel(polygon)

                ' The final report marks completion after the last record has been built.
                If Poly3D.GaugeEnabled Then
                    BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.SlabIndex))
                End If

            End If

        End Function

#End Region

        ''' <summary>
        ''' スラブ外形線を部材に合わせて求める
        ''' </summary>
        Private Shared Sub CalcEdgeOffsetOutlines(ByVal targetKai As Integer, ByVal nodes() As FileFormat.KEINODExStructure, ByVal corners() As CoordTool.Point3D,
                                                  ByRef lowerLine() As CoordTool.Point3D, ByRef upperLine() As CoordTool.Point3D, Optional ByVal keepUpper As Boolean = False)

            ' Replaces slab outline edges with the axes of nearby member polygons on floor
            ' targetKai. Each member whose LineID is RharID, RkobID, SharID or SkobID and whose
            ' floor range covers targetKai is tested for overlap with the slab thickness band. It
            ' is then matched to the slab edge whose midpoint lies closest to its axis, and
            ' conflicts between members are resolved. Crossings of consecutive edge lines become
            ' the new corners: lowerLine uses the member axes and upperLine uses the axes shifted
            ' by half the member width. Both output arrays must already hold one point per corner,
            ' because entries are only replaced.
            Dim faceAa As Double, faceAb As Double, faceAc As Double, faceAd As Double
            Dim faceBa As Double, faceBb As Double, faceBc As Double, faceBd As Double
            Dim chkX As Double, chkY As Double, chkZ As Double
            Dim tsin1x As Double, tsin1y As Double, tsin1z As Double
            Dim tsin2x As Double, tsin2y As Double, tsin2z As Double
            Dim tsinx As Double, tsiny As Double, tsinz As Double

            Dim iLCor As Integer

            ' rbox gathers the x and y extent of the corners; member sample points outside it are
            ' rejected before any plane test.
            Dim rbox As New CoordTool.BoundingBox3D

            ' iLCor is the corner count, because corners is 1-based with slot 0 unused.
            iLCor = UBound(corners, 1)

            ' lx, ly and lz are plain copies of the corner coordinates, used by the edge loops
            ' below.
            Dim lx(iLCor) As Double, ly(iLCor) As Double, lz(iLCor) As Double

            Dim tLevel As Double

            ' n* are the corners dropped by the slab thickness (the bottom face), and d* are the
            ' corners themselves (the top face).
            Dim nx(iLCor) As Double, ny(iLCor) As Double, nz(iLCor) As Double
            Dim dx(iLCor) As Double, dy(iLCor) As Double, dz(iLCor) As Double

            ' t* hold the midpoint of each edge j, which runs from corner j to corner j+1.
            Dim tx(iLCor) As Double, ty(iLCor) As Double, tz(iLCor) As Double

            ' tLevel is the thickness ATU; it separates the bottom and top planes used in the
            ' overlap test.
            tLevel = FileFormat.SlabLayoutSettings.ATU

            rbox = New CoordTool.BoundingBox3D

            Dim j As Integer
            For j = 1 To iLCor
                lx(j) = corners(j).x
                ly(j) = corners(j).y
                lz(j) = corners(j).z

                'スラブ下端面
                nx(j) = lx(j)
                ny(j) = ly(j)
                nz(j) = lz(j) - tLevel

                '上端面
                dx(j) = lx(j)
                dy(j) = ly(j)
                dz(j) = lz(j)

                ' Each corner widens rbox, with CalcSub.Tolerance passed to MinMax3D.
                CoordTool.MinMax3D(New CoordTool.Point3D(lx(j), ly(j), lz(j)), CalcSub.Tolerance, rbox)
            Next

            For j = 1 To iLCor
                Dim p0 As Integer, p1 As Integer
                p0 = j : p1 = j + 1
                ' The last edge wraps back to corner 1; with 4 corners, edge 4 runs from corner 4
                ' to corner 1.
                If p0 = iLCor Then p1 = 1
                tx(j) = (lx(p0) + lx(p1)) / 2
                ty(j) = (ly(p0) + ly(p1)) / 2
                tz(j) = (lz(p0) + lz(p1)) / 2
            Next

            Dim work_plane_dw As CoordTool.Plane3D, work_plane_up As CoordTool.Plane3D

            ' Both planes are built from the first three corners only, so the outline is treated
            ' as planar. The bottom plane lies ATU below the top plane.
            work_plane_dw = New CoordTool.Plane3D(
                                    nx(1), ny(1), nz(1),
                                    nx(2), ny(2), nz(2),
                                    nx(3), ny(3), nz(3))

            work_plane_up = New CoordTool.Plane3D(
                                    dx(1), dy(1), dz(1),
                                    dx(2), dy(2), dz(2),
                                    dx(3), dy(3), dz(3))

            ' rsen, lbuz11 and rlen are parallel lists of the matched edge number, the member
            ' polygon index and the distance. The dup* lists hold superseded candidates for the
            ' same fields. Slot 0 is a placeholder in every list, so UBound gives the entry count.
            Dim rsen() As Integer, lbuz11() As Integer, rlen() As Double
            Dim dupSen() As Integer, dupBuz() As Integer, dupLen() As Double
            Dim RsnRE As Integer

            ReDim rsen(0), lbuz11(0), rlen(0)
            ReDim dupSen(0), dupBuz(0), dupLen(0)
            RsnRE = 0

            Dim i As Integer
            ' Every member polygon in the model is scanned, and any polygon with another LineID is
            ' ignored by the Select below.
            For i = 1 To Poly3D.PolygonCount
                If i <> RsnRE Then
                    Dim flag1 As Boolean = False
                    ' The inner Select only loads the section settings for the member; the floor
                    ' and overlap tests that follow are shared by all four LineIDs.
                    Select Case Poly3D.AllData.PolygonArray(i).LineID
                        Case CadLineID.RharID, CadLineID.RkobID, CadLineID.SharID, CadLineID.SkobID
                            Select Case Poly3D.AllData.PolygonArray(i).LineID
                                Case CadLineID.RharID
                                    Select Case Poly3D.AllData.PolygonArray(i).StaFile
                                        Case "GGGSTA"
                                            ' FileFormat.GirderGroupSettings is shared state and
                                            ' is overwritten for each member examined here, so its
                                            ' value after this method belongs to the last member
                                            ' scanned.
                                            FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                        Case "CGGSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                    End Select
                                Case CadLineID.RkobID
                                    Select Case Poly3D.AllData.PolygonArray(i).StaFile
                                        Case "BBBSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                        Case "CBBSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                    End Select
                                Case CadLineID.SharID
                                    Select Case Poly3D.AllData.PolygonArray(i).StaFile
                                        Case "GGGSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                        Case "CGGSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                    End Select

                                    ' A StageNumber of 3 excludes the member entirely; this check
                                    ' is applied to SharID and SkobID members only.
                                    If FileFormat.GirderGroupSettings.StageNumber = 3 Then Continue For

                                Case CadLineID.SkobID
                                    Select Case Poly3D.AllData.PolygonArray(i).StaFile
                                        Case "BBBSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                        Case "CBBSTA"
                                            FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(Poly3D.AllData.PolygonArray(i).StaRec))
                                    End Select

                                    If FileFormat.GirderGroupSettings.StageNumber = 3 Then Continue For
                            End Select

                            ' The member must span the target floor, with both ends inclusive; for
                            ' example, a member on floors 2 to 4 is accepted for floor 3.
                            If Poly3D.AllData.PolygonArray(i).FloorFrom <= targetKai And targetKai <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                                flag1 = True
                            End If

                            If flag1 = True Then
                                ' SetPolygonPoint fills (solid, point) arrays. Each member solid
                                ' is read as eight points, and indices 1 to 8 are addressed
                                ' directly below.
                                Dim sinnx(0, 0) As Double, sinny(0, 0) As Double, sinnz(0, 0) As Double

                                Dim sinsx As Double = 0, sinsy As Double = 0, sinex As Double = 0, siney As Double = 0

                                ' The member axis in plan runs from (SinSx, SinSy) to (SinEx,
                                ' SinEy); it is used for edge matching and for replacing edges.
                                sinsx = Poly3D.AllData.PolygonArray(i).SinSx
                                sinsy = Poly3D.AllData.PolygonArray(i).SinSy
                                sinex = Poly3D.AllData.PolygonArray(i).SinEx
                                siney = Poly3D.AllData.PolygonArray(i).SinEy

                                SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(i), sinnx, sinny, sinnz)

                                '判定フラグ
                                flag1 = False
                                ' flag1 is reused: from here it means "this member overlaps the
                                ' slab band".
                                For jj As Integer = 1 To UBound(sinnx, 1)

                                    ' Face A is built through points 1, 5 and 6, and face B
                                    ' through points 3, 7 and 8. Together they bound the member
                                    ' between two opposite side faces.
                                    CoordTool.CalcMartinNewell(
                                           sinnx(jj, 1), sinny(jj, 1), sinnz(jj, 1),
                                           sinnx(jj, 5), sinny(jj, 5), sinnz(jj, 5),
                                           sinnx(jj, 6), sinny(jj, 6), sinnz(jj, 6),
                                           faceAa, faceAb, faceAc, faceAd)

                                    CoordTool.CalcMartinNewell(
                                           sinnx(jj, 3), sinny(jj, 3), sinnz(jj, 3),
                                           sinnx(jj, 7), sinny(jj, 7), sinnz(jj, 7),
                                           sinnx(jj, 8), sinny(jj, 8), sinnz(jj, 8),
                                           faceBa, faceBb, faceBc, faceBd)

                                    ' The average of the eight points is an interior reference
                                    ' used to check which side of each face is inside.
                                    Dim xx As Double = (sinnx(jj, 1) + sinnx(jj, 2) + sinnx(jj, 3) + sinnx(jj, 4) +
                                                        sinnx(jj, 5) + sinnx(jj, 6) + sinnx(jj, 7) + sinnx(jj, 8)) / 8
                                    Dim yy As Double = (sinny(jj, 1) + sinny(jj, 2) + sinny(jj, 3) + sinny(jj, 4) +
                                                        sinny(jj, 5) + sinny(jj, 6) + sinny(jj, 7) + sinny(jj, 8)) / 8
                                    Dim zz As Double = (sinnz(jj, 1) + sinnz(jj, 2) + sinnz(jj, 3) + sinnz(jj, 4) +
                                                        sinnz(jj, 5) + sinnz(jj, 6) + sinnz(jj, 7) + sinnz(jj, 8)) / 8

                                    ' A signed distance below 1e-5 means the centroid is not
                                    ' clearly on the positive side, so face A is rebuilt from
                                    ' points 1, 2 and 6. The overlap test below needs the interior
                                    ' to be on the positive side of both faces.
                                    If CoordTool.PlanePointDist(faceAa, faceAb, faceAc, faceAd, xx, yy, zz) < 0.00001 Then
                                        CoordTool.CalcMartinNewell(
                                           sinnx(jj, 1), sinny(jj, 1), sinnz(jj, 1),
                                           sinnx(jj, 2), sinny(jj, 2), sinnz(jj, 2),
                                           sinnx(jj, 6), sinny(jj, 6), sinnz(jj, 6),
                                           faceAa, faceAb, faceAc, faceAd)
                                    End If

                                    ' The same check for face B, which is rebuilt from points 3, 4
                                    ' and 8 when needed.
                                    If CoordTool.PlanePointDist(faceBa, faceBb, faceBc, faceBd, xx, yy, zz) < 0.00001 Then
                                        CoordTool.CalcMartinNewell(
                                           sinnx(jj, 3), sinny(jj, 3), sinnz(jj, 3),
                                           sinnx(jj, 4), sinny(jj, 4), sinnz(jj, 4),
                                           sinnx(jj, 8), sinny(jj, 8), sinnz(jj, 8),
                                           faceBa, faceBb, faceBc, faceBd)
                                    End If

                                    ' Six sample positions are tried: points 4, 8, 7 and 3, then
                                    ' the midpoints of 4-8 and of 3-7.
                                    For ss As Integer = 1 To 6

                                        Select Case ss
                                            Case 1, 2, 3, 4
                                                Dim ssv0 As Integer = 0

                                                Select Case ss
                                                    Case 1
                                                        ssv0 = 4
                                                    Case 2
                                                        ssv0 = 8
                                                    Case 3
                                                        ssv0 = 7
                                                    Case 4
                                                        ssv0 = 3
                                                End Select

                                                ' ssv0 maps the sample numbers 1 to 4 onto the point
                                                ' indices 4, 8, 7 and 3.
                                                chkX = sinnx(jj, ssv0)
                                                chkY = sinny(jj, ssv0)
                                                chkZ = sinnz(jj, ssv0)

                                            Case 5, 6
                                                Dim siv0 As Integer = 0, ssv0 As Integer = 0

                                                Select Case ss
                                                    Case 5
                                                        siv0 = 4 : ssv0 = 8
                                                    Case 6
                                                        siv0 = 3 : ssv0 = 7
                                                End Select

                                                ' The midpoint of a vertical pair of points gives a
                                                ' sample halfway up the member.
                                                chkX = (sinnx(jj, siv0) + sinnx(jj, ssv0)) / 2
                                                chkY = (sinny(jj, siv0) + sinny(jj, ssv0)) / 2
                                                chkZ = (sinnz(jj, siv0) + sinnz(jj, ssv0)) / 2
                                        End Select

                                        ' A sample counts only if its x and y lie inside rbox and
                                        ' a vertical line through it meets both slab planes.
                                        ' CalcCrossLinePlane returning -1 is treated as "no hit".
                                        ' The hits give the slab bottom and top at that plan
                                        ' position.
                                        If Not (chkX < rbox.Xmin Or rbox.Xmax < chkX) AndAlso Not (chkY < rbox.Ymin Or rbox.Ymax < chkY) AndAlso
                                           CoordTool.CalcCrossLinePlane(chkX, chkY, chkZ, chkX, chkY, chkZ + 1000,
                                                work_plane_dw.NormalX, work_plane_dw.NormalY, work_plane_dw.NormalZ, work_plane_dw.Offset, tsin1x, tsin1y, tsin1z) <> -1 AndAlso
                                           CoordTool.CalcCrossLinePlane(chkX, chkY, chkZ, chkX, chkY, chkZ + 1000,
                                                work_plane_up.NormalX, work_plane_up.NormalY, work_plane_up.NormalZ, work_plane_up.Offset, tsin2x, tsin2y, tsin2z) <> -1 Then

                                            ' Each of the two slab hits is tested against faces A
                                            ' and B; a hit on the non-negative side of both,
                                            ' within 1e-5, lies within the member.
                                            For hix As Integer = 1 To 2

                                                Select Case hix
                                                    Case 1
                                                        tsinx = tsin1x : tsiny = tsin1y : tsinz = tsin1z
                                                    Case 2
                                                        tsinx = tsin2x : tsiny = tsin2y : tsinz = tsin2z
                                                End Select

                                                '干渉判定
                                                Dim c1 As Double = CoordTool.PlanePointDist(faceAa, faceAb, faceAc, faceAd, tsinx, tsiny, tsinz)
                                                Dim c2 As Double = CoordTool.PlanePointDist(faceBa, faceBb, faceBc, faceBd, tsinx, tsiny, tsinz)

                                                ' The 1e-5 tolerance lets a hit lying exactly on a
                                                ' face count as overlapping.
                                                If c1 >= -0.00001 And c2 >= -0.00001 Then
                                                    flag1 = True
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        ' The first overlapping sample ends both the sample loop
                                        ' and the member-solid loop.
                                        If flag1 = True Then Exit For
                                    Next

                                    If flag1 = True Then Exit For
                                Next

                                ' Only overlapping members are matched to a slab edge.
                                If flag1 = True Then
                                    '最短距離をもつ線分を求める
                                    Dim vnL As Integer
                                    ' vnL is the best edge so far (0 means none), and minL is its
                                    ' distance.
                                    Dim minL As Double
                                    Dim HRlen As Double

                                    vnL = 0
                                    minL = Double.MaxValue
                                    ' First pass: only edges whose midpoint lies within
                                    ' CalcSub.Tolerance of the member axis are candidates.
                                    For j = 1 To iLCor
                                        Dim p0 As Integer, p1 As Integer
                                        p0 = j : p1 = j + 1
                                        If p0 = iLCor Then p1 = 1

                                        ' Edges for which IsSegmentVisible returns False are never
                                        ' candidates in either pass. The distance measured is from
                                        ' the edge midpoint to the axis line, in plan.
                                        If CalcSub.IsSegmentVisible(lx(p0), ly(p0), lx(p1), ly(p1), sinsx, sinsy, sinex, siney) = True Then

                                            '建物線分と部材線と距離の最短を求める
                                            HRlen = System.Math.Abs(CoordTool.LinePointDist(sinsx, sinsy, sinex, siney, tx(j), ty(j)))

                                            ' Whenever a candidate is equal to or better than the
                                            ' current best, a previously found best edge is pushed
                                            ' onto the dup lists. For example, edge 2 at 5
                                            ' followed by edge 3 at 1 records (2, i, 5), and edge
                                            ' 3 becomes the best.
                                            If HRlen <= CalcSub.Tolerance Then
                                                If (HRlen < minL) Or System.Math.Abs(HRlen - minL) <= 0.00001 Then
                                                    If vnL > 0 And vnL <> j Then
                                                        '同じ点が検索された場合、建物線分を複数登録する
                                                        ReDim Preserve dupSen(UBound(dupSen) + 1)
                                                        ' dupLen stores the distance of the displaced edge,
                                                        ' not of the new one.
                                                        dupSen(UBound(dupSen)) = vnL
                                                        ReDim Preserve dupBuz(UBound(dupBuz) + 1)
                                                        dupBuz(UBound(dupBuz)) = i
                                                        ReDim Preserve dupLen(UBound(dupLen) + 1)
                                                        dupLen(UBound(dupLen)) = minL
                                                    End If

                                                    ' When distances tie within 1e-5, the later edge
                                                    ' replaces the earlier one.
                                                    vnL = j
                                                    minL = HRlen
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Second pass, used only when the first found nothing. The
                                    ' limit widens to half the member Buzai1; for example, Buzai1
                                    ' 300 allows up to 150.
                                    If vnL = 0 Then
                                        Dim kaicntd As Double
                                        ' kaicntd is the half-width limit; minL is reset so the
                                        ' first candidate in this pass is always taken.
                                        kaicntd = Poly3D.AllData.PolygonArray(i).Buzai1 / 2
                                        minL = Double.MaxValue
                                        For j = 1 To iLCor
                                            Dim p0 As Integer, p1 As Integer
                                            p0 = j : p1 = j + 1
                                            If p0 = iLCor Then p1 = 1
                                            If CalcSub.IsSegmentVisible(lx(p0), ly(p0), lx(p1), ly(p1), sinsx, sinsy, sinex, siney) = True Then

                                                HRlen = System.Math.Abs(CoordTool.LinePointDist(sinsx, sinsy, sinex, siney, tx(j), ty(j)))

                                                ' This pass follows the same tie and displacement
                                                ' rules as the first pass, with only the threshold
                                                ' changed.
                                                If HRlen <= kaicntd Then
                                                    If (HRlen < minL) Or System.Math.Abs(HRlen - minL) <= 0.00001 Then
                                                        If vnL > 0 And vnL <> j Then
                                                            '同じ点が検索された場合、建物線分を複数登録する
                                                            ReDim Preserve dupSen(UBound(dupSen) + 1)
                                                            dupSen(UBound(dupSen)) = vnL
                                                            ReDim Preserve dupBuz(UBound(dupBuz) + 1)
                                                            dupBuz(UBound(dupBuz)) = i
                                                            ReDim Preserve dupLen(UBound(dupLen) + 1)
                                                            dupLen(UBound(dupLen)) = minL
                                                        End If
                                                        vnL = j
                                                        minL = HRlen
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' A matched edge becomes an entry unless an existing entry for
                                    ' the same edge and member already has an equal or shorter
                                    ' distance. A longer stored distance is replaced in place
                                    ' instead of appending.
                                    If vnL > 0 Then
                                        flag1 = True

                                        ' flag1 is reused once more, now meaning "append a new
                                        ' entry".
                                        For flagd As Integer = 1 To UBound(lbuz11)
                                            If rsen(flagd) = vnL And lbuz11(flagd) = i Then
                                                If rlen(flagd) <= minL Then
                                                    flag1 = False
                                                    Exit For
                                                Else
                                                    lbuz11(flagd) = i
                                                    rlen(flagd) = minL
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        ' New entries go at the end of all three parallel lists
                                        ' together, so their indices stay aligned.
                                        If flag1 = True Then
                                            ReDim Preserve rsen(UBound(rsen) + 1)
                                            rsen(UBound(rsen)) = vnL

                                            ReDim Preserve lbuz11(UBound(lbuz11) + 1)
                                            lbuz11(UBound(lbuz11)) = i

                                            ReDim Preserve rlen(UBound(rlen) + 1)
                                            rlen(UBound(rlen)) = minL
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next

            ' Displaced candidates are used only when there are some, and only for edges that no
            ' primary entry claims.
            If UBound(dupSen, 1) <> 0 Then
                ' kabedata marks each edge number that already has a primary entry; it is indexed
                ' by edge number from 0 to the corner count.
                Dim kabedata(UBound(corners)) As Integer
                Dim f_Ln As Integer

                For f_Ln = 0 To UBound(corners)
                    kabedata(f_Ln) = 0
                Next

                ' Only the primary entries from the member scan are marked here.
                For f_Ln = 1 To UBound(lbuz11)
                    kabedata(rsen(f_Ln)) = 1
                Next

                ' For example, with primary edges {1, 3} and a displaced candidate for edge 2,
                ' edge 2 is appended from the dup lists. A displaced candidate for edge 3 is
                ' ignored.
                For f_Ln = 0 To UBound(corners)
                    If kabedata(f_Ln) = 0 Then
                        For mx_i As Integer = 1 To UBound(dupSen)
                            If f_Ln = dupSen(mx_i) Then
                                ReDim Preserve rsen(UBound(rsen) + 1)
                                rsen(UBound(rsen)) = dupSen(mx_i)

                                ReDim Preserve lbuz11(UBound(lbuz11) + 1)
                                lbuz11(UBound(lbuz11)) = dupBuz(mx_i)

                                ReDim Preserve rlen(UBound(rlen) + 1)
                                rlen(UBound(rlen)) = dupLen(mx_i)
                            End If
                        Next
                    End If
                Next
            End If

            ' Without any entry the outlines are left exactly as the caller passed them.
            If UBound(lbuz11, 1) > 0 Then
                ' sLine and wlLine start as copies of the slab edges, so an edge with no member
                ' keeps its own position in both outlines.
                Dim sLine(UBound(corners)) As CoordTool.Line2D
                Dim wlLine(UBound(corners)) As CoordTool.Line2D
                Dim s3 As CoordTool.Point2D = New CoordTool.Point2D
                Dim nsen() As Integer
                Dim nsen1() As Integer
                Dim kabenumber() As Integer

                ' s3 accumulates the corner coordinates to give the centroid in plan, which is
                ' used to choose the side of the offset.
                For b3 As Integer = 1 To UBound(corners)
                    'x座標とy座標の平均を求める
                    s3.x = s3.x + corners(b3).x
                    ' Edge b3 runs to the next corner, wrapping to corner 1 after the last.
                    s3.y = s3.y + corners(b3).y

                    Dim pxxNLL As Integer = b3 + 1
                    If pxxNLL > UBound(corners) Then pxxNLL = 1

                    sLine(b3) = New CoordTool.Line2D With {.sx = corners(b3).x, .sy = corners(b3).y, .ex = corners(pxxNLL).x, .ey = corners(pxxNLL).y}
                    wlLine(b3) = New CoordTool.Line2D With {.sx = corners(b3).x, .sy = corners(b3).y, .ex = corners(pxxNLL).x, .ey = corners(pxxNLL).y}
                Next
                ' The centroid is the plain average of the corners; for example, a square from
                ' (0,0) to (10,10) gives (5,5).
                s3.x = s3.x / UBound(corners)
                s3.y = s3.y / UBound(corners)

                ' nsen records the chosen entry per edge; nsen1 is compared against the hit count
                ' per edge.
                ReDim nsen(UBound(corners))
                ReDim nsen1(UBound(corners))

                ' Each edge re-examines every entry claiming it, sampling points along the edge
                ' against that member.
                For x As Integer = 1 To UBound(corners)
                    nsen(x) = 0 : nsen1(x) = 0

                    Dim c_LB As Integer = x
                    Dim c_LL As Integer = c_LB + 1
                    If c_LL > UBound(corners) Then c_LL = 1

                    Dim bpx As Double = corners(c_LB).x
                    Dim bpy As Double = corners(c_LB).y
                    Dim bpx1 As Double = corners(c_LL).x
                    Dim bpy1 As Double = corners(c_LL).y
                    ' edgeLen sets the spacing of the samples along the edge.
                    Dim edgeLen As Double = CoordTool.PointPointDist(bpx, bpy, bpx1, bpy1)

                    ' An entry whose rsen is set to 0 here is ignored when the lines are rebuilt.
                    For k As Integer = 1 To UBound(lbuz11)
                        If rsen(k) = x Then
                            Dim fsLx As Double = Poly3D.AllData.PolygonArray(lbuz11(k)).SinSx
                            Dim fsLy As Double = Poly3D.AllData.PolygonArray(lbuz11(k)).SinSy
                            Dim fELx As Double = Poly3D.AllData.PolygonArray(lbuz11(k)).SinEx
                            Dim fELy As Double = Poly3D.AllData.PolygonArray(lbuz11(k)).SinEy
                            Dim movX As Double = 0
                            Dim movY As Double = 0
                            Dim hitCount As Integer = 0

                            ' Nine samples at 10 to 90 percent of the edge; for an edge of length
                            ' 1000 they lie at 100, 200 and so on up to 900 from the start corner.
                            For sampleNo As Integer = 1 To 9
                                ' CalcMove steps from the start corner toward the end corner by
                                ' the given distance.
                                CoordTool.CalcMove(bpx, bpy, bpx, bpy, bpx1, bpy1, edgeLen * sampleNo / 10, movX, movY)
                                ' A sample counts as a hit unless LinePointDistArea returns
                                ' Double.MaxValue for it.
                                If Not (Math.Abs(CoordTool.LinePointDistArea(fsLx, fsLy, fELx, fELy, movX, movY) - Double.MaxValue) < 0.00001) Then
                                    hitCount = hitCount + 1
                                End If
                            Next

                            ' An entry with hits becomes the chosen entry for the edge and may
                            ' clear the current entry when one was already chosen.
                            If nsen1(x) < hitCount Then
                                If nsen(x) > 0 Then
                                    rsen(k) = 0
                                End If
                                nsen(x) = k
                            ElseIf hitCount = 0 Then
                                ' A member that no sample point reaches is dropped from the edge.
                                rsen(k) = 0
                            End If
                        End If
                    Next
                Next

                '部材の中心線を枠の内側へ移動する
                For entry As Integer = 1 To UBound(lbuz11)
                    ' Each surviving entry replaces its edge: sLine becomes the member axis, and
                    ' wlLine becomes that axis moved sideways by half the member width. When
                    ' several entries survive for one edge, the last one in the list wins.
                    Dim senNo As Integer = rsen(entry)
                    If senNo <> 0 Then
                        sLine(senNo) = New CoordTool.Line2D With {
                            .sx = Poly3D.AllData.PolygonArray(lbuz11(entry)).SinSx,
                            .sy = Poly3D.AllData.PolygonArray(lbuz11(entry)).SinSy,
                            .ex = Poly3D.AllData.PolygonArray(lbuz11(entry)).SinEx,
                            .ey = Poly3D.AllData.PolygonArray(lbuz11(entry)).SinEy}

                        ' For example, a member with Buzai1 300 moves wlLine 150 from its axis.
                        Dim halfWidth As Double = Poly3D.AllData.PolygonArray(lbuz11(entry)).Buzai1 / 2
                        Dim dirS As CoordTool.Point2D = New CoordTool.Point2D With {.x = sLine(senNo).sx, .y = sLine(senNo).sy}
                        Dim dirE As CoordTool.Point2D = New CoordTool.Point2D With {.x = sLine(senNo).ex, .y = sLine(senNo).ey}

                        ' dirE is turned 90 degrees about the axis start to give a direction
                        ' perpendicular to the axis. The sign of the centroid's signed distance
                        ' from the axis chooses +90 or -90.
                        If CoordTool.LinePointDistArea(sLine(senNo), s3) < 0 Then
                            CoordTool.Rotate(dirS, -90, dirE)
                        Else
                            CoordTool.Rotate(dirS, 90, dirE)
                        End If

                        ' Both ends of the axis are moved the same distance along that
                        ' perpendicular, so wlLine stays parallel to the axis.
                        CoordTool.CalcMove(sLine(senNo).sx, sLine(senNo).sy, dirS.x, dirS.y, dirE.x, dirE.y, halfWidth, wlLine(senNo).sx, wlLine(senNo).sy)
                        CoordTool.CalcMove(sLine(senNo).ex, sLine(senNo).ey, dirS.x, dirS.y, dirE.x, dirE.y, halfWidth, wlLine(senNo).ex, wlLine(senNo).ey)
                    End If
                Next

                ' kabenumber(n) = 1 marks corner n where the lower crossing was rejected; the
                ' upper line then keeps its previous point there too.
                ReDim kabenumber(UBound(corners))
                For kk As Integer = 0 To UBound(corners)
                    kabenumber(kk) = 0
                Next

                ' Edges cur and nxt meet at corner nxt, so their line crossing replaces corner
                ' nxt; the last edge pairs with edge 1.
                For cur As Integer = 1 To UBound(corners)
                    Dim nxt As Integer = cur + 1
                    If nxt > UBound(corners) Then nxt = 1

                    Dim crossPt As CoordTool.Point2D = New CoordTool.Point2D
                    ' sLine crossings give the lower outline.
                    Dim crossRet As Integer = CoordTool.CalcCross(sLine(cur), sLine(nxt), crossPt)
                    Dim setLower As Boolean = True

                    ' A return of -1 is handled as parallel lines. Unless both lines are the same
                    ' segment (start and end each within 1e-5), the corner keeps its previous
                    ' point and is marked.
                    If crossRet = -1 Then
                        If Not (CoordTool.PointPointDist(sLine(cur).sx, sLine(cur).sy, sLine(nxt).sx, sLine(nxt).sy) < 0.00001 And
                                CoordTool.PointPointDist(sLine(cur).ex, sLine(cur).ey, sLine(nxt).ex, sLine(nxt).ey) < 0.00001) Then
                            kabenumber(nxt) = 1
                            setLower = False
                        End If
                    ElseIf crossRet = 1 Then
                        ' A crossing within CalcSub.Tolerance of the original corner is taken at
                        ' once; a farther one needs the check against the shifted lines.
                        Dim cornerDist As Double = CoordTool.PointPointDist(crossPt.x, crossPt.y, corners(nxt).x, corners(nxt).y)
                        If Not (cornerDist <= CalcSub.Tolerance) Then
                            Dim accepted As Boolean = False
                            Dim wlCross As CoordTool.Point2D = New CoordTool.Point2D
                            ' A far crossing is accepted when its distance from the corner is at
                            ' most twice the gap between the axis crossing and the shifted
                            ' crossing, or within 0.1 of that value. For example, 100 from the
                            ' corner with a 60 gap is accepted, since 100 is at most 120.
                            If CoordTool.CalcCross(wlLine(cur), wlLine(nxt), wlCross) <> -1 Then
                                If cornerDist <= CoordTool.PointPointDist(crossPt, wlCross) * 2 Then
                                    accepted = True
                                ElseIf Math.Abs(cornerDist - CoordTool.PointPointDist(crossPt, wlCross) * 2) < 0.1 Then
                                    accepted = True
                                End If
                            End If
                            If Not accepted Then
                                kabenumber(nxt) = 1
                                setLower = False
                            End If
                        End If
                    End If

                    ' Return values other than -1 and 1 skip both checks and set the point.
                    If setLower Then
                        Dim hitX As Double = 0
                        Dim hitY As Double = 0
                        Dim hitZ As Double = 0
                        Dim basePlane As CoordTool.Plane3D = New CoordTool.Plane3D
                        ' The z value comes from the plane through corners 1 to 3: a vertical line
                        ' through the crossing, from z 1000 down to -1000, is cut by that plane.
                        CoordTool.CalcMartinNewell(corners(1), corners(2), corners(3), basePlane)
                        CoordTool.CalcCrossLinePlane(crossPt.x, crossPt.y, 1000, crossPt.x, crossPt.y, -1000, basePlane.NormalX, basePlane.NormalY, basePlane.NormalZ, basePlane.Offset, hitX, hitY, hitZ)
                        lowerLine(nxt) = New CoordTool.Point3D With {.x = crossPt.x, .y = crossPt.y, .z = hitZ}
                    End If

                    ' wlLine crossings give the upper outline; crossPt is reused for them.
                    crossRet = CoordTool.CalcCross(wlLine(cur), wlLine(nxt), crossPt)
                    Dim setUpper As Boolean = True

                    ' The parallel test here compares the sLine endpoints, as in the lower case.
                    If crossRet = -1 Then
                        If Not (CoordTool.PointPointDist(sLine(cur).sx, sLine(cur).sy, sLine(nxt).sx, sLine(nxt).sy) < 0.00001 And
                                CoordTool.PointPointDist(sLine(cur).ex, sLine(cur).ey, sLine(nxt).ex, sLine(nxt).ey) < 0.00001) Then
                            kabenumber(nxt) = 1
                            setUpper = False
                        End If
                    ElseIf crossRet = 1 AndAlso kabenumber(nxt) = 1 Then
                        ' A corner whose lower crossing was rejected also keeps its previous upper
                        ' point.
                        setUpper = False
                    End If

                    ' The upper point takes its z from the same corner plane as the lower point.
                    If setUpper Then
                        Dim hitX As Double = 0
                        Dim hitY As Double = 0
                        Dim hitZ As Double = 0
                        Dim basePlane As CoordTool.Plane3D = New CoordTool.Plane3D
                        CoordTool.CalcMartinNewell(corners(1), corners(2), corners(3), basePlane)
                        CoordTool.CalcCrossLinePlane(crossPt.x, crossPt.y, 1000, crossPt.x, crossPt.y, -1000, basePlane.NormalX, basePlane.NormalY, basePlane.NormalZ, basePlane.Offset, hitX, hitY, hitZ)
                        upperLine(nxt) = New CoordTool.Point3D With {.x = crossPt.x, .y = crossPt.y, .z = hitZ}
                    End If
                Next

                ' Unless keepUpper is True, upperLine is overwritten with a copy of lowerLine, so
                ' both outlines follow the member axes. CalcEdgeOffset passes True to compare the
                ' two lines.
                If Not keepUpper Then
                    ReDim upperLine(UBound(lowerLine))
                    For pointNo As Integer = 1 To UBound(lowerLine)
                        upperLine(pointNo) = New CoordTool.Point3D(lowerLine(pointNo))
                    Next
                End If
            End If

        End Sub

#Region "スラブ　ポリゴンデータ"

        ''' <summary>
        ''' スラブ　ポリゴンデータを求める
        ''' </summary>
        ''' <param name="calcPoly3D"></param>
        ''' <param name="polytype"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function ArrangeDrawPolygons(calcPoly3D As FileFormat.Polygon3DArrayxStructure, polytype As String) As Poly3D.PolyDataArrangeDraw

            ' Turns one built polygon structure into plan lines in two lists, Simple and Detail.
            ' Type "Z" draws the outline of the last solid entry, and every other type draws all
            ' solid entries that are not outline entries.
            Dim PolyData As New Poly3D.PolyDataArrangeDraw

            ' For body structures built by CalcSLAB_KEINODEnew, the last solid entry is the upper
            ' outline.
            If polytype = "Z" Then

                'スラブは開口を制御する
                Dim RidxCount As Integer  '//削除する線分数
                ' Despite their names, Ridx, Ridy, Ridz and Ridr hold the start x, start y, end x
                ' and end y of each removed edge.
                Dim Ridx() As Double, Ridy() As Double, Ridz() As Double, Ridr() As Double  '//開口で削除する線分

                ' Slot 0 of each removal list is unused; RidxCount is the number of removed edges.
                RidxCount = 0
                ReDim Ridx(0)
                ReDim Ridy(0)
                ReDim Ridz(0)
                ReDim Ridr(0)

                With calcPoly3D
                    Dim keisu As Integer
                    ' keisu is the index of the last solid entry, and only that entry is drawn for
                    ' type "Z".
                    keisu = .SolidNum

                    With .Solids(keisu)

                        ' Edge ns runs from point ns to point ns+1, and the last point wraps back
                        ' to point 1.
                        For ns = 1 To .PointNum
                            Dim Nss, Nse As Integer
                            Nss = ns
                            Nse = ns + 1
                            If ns = .PointNum Then
                                Nse = 1
                            End If

                            Dim sx As Double, sy As Double, ex As Double, ey As Double
                            sx = .Points(Nss).x
                            sy = .Points(Nss).y
                            ex = .Points(Nse).x
                            ey = .Points(Nse).y

                            ' An edge that Simple already contains is not added again. It is
                            ' recorded, and after the loop it is removed from both lists, so a
                            ' segment that the outline walks twice ends up absent from the
                            ' drawing.
                            If PolyData.Simple.Contains(sx, sy, ex, ey) = True Then

                                ' The four removal lists grow together so that index ns describes
                                ' one edge.
                                RidxCount = RidxCount + 1

                                ReDim Preserve Ridx(RidxCount)
                                ReDim Preserve Ridy(RidxCount)
                                ReDim Preserve Ridz(RidxCount)
                                ReDim Preserve Ridr(RidxCount)

                                Ridx(RidxCount) = sx
                                Ridy(RidxCount) = sy
                                Ridz(RidxCount) = ex
                                Ridr(RidxCount) = ey

                            Else
                                ' New edges go into both lists, so Simple and Detail keep the same
                                ' outline.
                                PolyData.Simple.AddLine(sx, sy, ex, ey)
                                PolyData.Detail.AddLine(sx, sy, ex, ey)
                            End If
                        Next
                    End With

                    ' 既存のポリゴン線分から穴の線分を削除
                    For ns = 1 To RidxCount
                        ' Removal runs only after all edges are added, so the Contains test above
                        ' sees every earlier edge.
                        PolyData.Simple.RemoveLine(Ridx(ns), Ridy(ns), Ridz(ns), Ridr(ns))
                        PolyData.Detail.RemoveLine(Ridx(ns), Ridy(ns), Ridz(ns), Ridr(ns))
                    Next

                End With

            Else
                'スラブ　平断面
                With calcPoly3D

                    ' Solids are drawn in index order.
                    For tt = 1 To .SolidNum

                        ' Entries with PointNot True, such as the lower and upper outlines, are
                        ' not drawn as solid edges.
                        If .Solids(tt).PointNot = True Then
                            Continue For
                        End If

                        ' Each solid is drawn into both lists with the same polytype.
                        CalcSub.DrawSolidEdges(polytype, .Solids(tt), PolyData.Simple)
                        CalcSub.DrawSolidEdges(polytype, .Solids(tt), PolyData.Detail)

                    Next tt
                End With

            End If

            ' An unknown polytype still goes through the second branch; the result is always a new
            ' PolyDataArrangeDraw.
            ArrangeDrawPolygons = PolyData

        End Function

#End Region

        ''' <summary>
        ''' 指定階のスラブ設備構成要素を取得する
        ''' </summary>
        ''' <param name="targetKai"></param>
        ''' <param name="keinod"></param>
        ''' <param name="outData1"></param>
        ''' <param name="outData2"></param>
        ''' <remarks></remarks>
        Private Shared Sub CalcSLAB_KEINODEnew(
                        ByVal targetKai As Integer, ByVal keinod() As FileFormat.KEINODExStructure,
                        ByRef outData1 As FileFormat.Polygon3DArrayxStructure, ByRef outData2 As FileFormat.Polygon3DArrayxStructure)

            ' Builds the body solids, the two outlines and the optional finish solids for the
            ' current FileFormat.SLABH record at floor targetKai. It merges close corners, fixes
            ' the orientation, drops collinear points and untangles crossing edges, then derives
            ' outlines and decomposes the upper outline into faces. Each face is extruded between
            ' planes at the -ATU and 0 levels (and the finish levels), haunches are applied, and
            ' the results are written into outData1 and outData2. It writes SLABH.Corner,
            ' SLABH.Level.Osae and point NodeIDs back into the shared record.
            Dim nodes() As FileFormat.KEINODExStructure
            Dim corners() As CoordTool.Point3D
            ' Both outline arrays start with one slot; CalcOutlines resizes them to the corner
            ' count.
            Dim lowerLine(0) As CoordTool.Point3D
            Dim upperLine(0) As CoordTool.Point3D
            Dim faces(,) As Integer
            Dim autoFlags() As Integer

            ' rangeMin is the merge distance for corners in plan.
            Dim rangeMin As Double = 50

            ' Nothing is built when ATU is 0 or the record has fewer than 3 corners; the output
            ' structures are left as the caller passed them.
            If Not (FileFormat.SlabLayoutSettings.ATU = 0 Or FileFormat.SLABH.Corner < 3) Then

                ' Level.Osae is written here from ShuFlag (0 gives "U", anything else gives "D"),
                ' and ApplyHaunch reads it later.
                If FileFormat.SLABH.ShuFlag = 0 Then
                    FileFormat.SLABH.Level.Osae = "U"
                Else
                    FileFormat.SLABH.Level.Osae = "D"
                End If

                ' The work arrays are sized to the original corner count and trimmed once merging
                ' is done.
                ReDim nodes(FileFormat.SLABH.Corner)
                ReDim corners(FileFormat.SLABH.Corner)
                ReDim autoFlags(FileFormat.SLABH.Corner)

                ' cornerNum counts the corners kept after merging.
                Dim cornerNum As Integer = 0
                For ai As Integer = 1 To FileFormat.SLABH.Corner
                    Dim found As Boolean = False
                    ' The corner position is the node position plus the point's own offset, and
                    ' the same applies to z below.
                    Dim posX As Double = keinod(ai).PosiX + FileFormat.SLABH.Point(ai).Offset.X
                    Dim posY As Double = keinod(ai).PosiY + FileFormat.SLABH.Point(ai).Offset.Y

                    ' A corner within 50 of any corner already kept is dropped. For example, (0,0)
                    ' and then (30,40), which lie 50 apart, keep only (0,0).
                    For bb As Integer = 1 To cornerNum
                        If CoordTool.PointPointDist(posX, posY, corners(bb).x, corners(bb).y) <= rangeMin Then
                            found = True
                            Exit For
                        End If
                    Next

                    ' Kept corners take the next free slot, and their node data and AutoFlag are
                    ' copied alongside so the indices stay aligned.
                    If Not found Then
                        cornerNum = cornerNum + 1
                        corners(cornerNum) = New CoordTool.Point3D(posX, posY, keinod(ai).PosiZ + FileFormat.SLABH.Point(ai).Offset.Z)
                        nodes(cornerNum) = New FileFormat.KEINODExStructure With {
                            .GroupID = keinod(ai).GroupID,
                            .HorizontalLinkId = keinod(ai).HorizontalLinkId,
                            .ID = keinod(ai).ID,
                            .PosiX = keinod(ai).PosiX,
                            .PosiY = keinod(ai).PosiY,
                            .PosiZ = keinod(ai).PosiZ,
                            .VerticalLinkId1 = keinod(ai).VerticalLinkId1,
                            .VerticalLinkId2 = keinod(ai).VerticalLinkId2}
                        ' autoFlags controls which edges FixCrossingEdges may test.
                        autoFlags(cornerNum) = FileFormat.SLABH.Point(ai).AutoFlag
                    End If
                Next

                ' SLABH.Corner is rewritten to the kept count, because ReverseIfClockwise loops up
                ' to SLABH.Corner and not up to the array size.
                If cornerNum < FileFormat.SLABH.Corner Then
                    ReDim Preserve nodes(cornerNum)
                    ReDim Preserve corners(cornerNum)
                    ReDim Preserve autoFlags(cornerNum)
                    FileFormat.SLABH.Corner = cornerNum
                End If

                ' With more than one corner, a last corner that exactly equals the first is
                ' treated as a closing duplicate and removed.
                If FileFormat.SLABH.Corner > 1 Then
                    Dim lastNo As Integer = FileFormat.SLABH.Corner
                    ' The comparison is exact, so a closing point off by any amount is kept as a
                    ' separate corner.
                    If corners(1).x = corners(lastNo).x And corners(1).y = corners(lastNo).y Then
                        FileFormat.SLABH.Corner = FileFormat.SLABH.Corner - 1
                        FileFormat.SLABH.Point(lastNo).NodeID = 0
                        corners(lastNo).x = 0
                        corners(lastNo).y = 0
                        corners(lastNo).z = 0
                        ReDim Preserve nodes(FileFormat.SLABH.Corner)
                        ReDim Preserve corners(FileFormat.SLABH.Corner)
                    End If
                    ' After this call the ring runs counter-clockwise by signed area.
                    ReverseIfClockwise(nodes, corners, autoFlags)
                End If

                ' Nothing is built when fewer than three non-collinear corners remain or when
                ' crossings remain after FixCrossingEdges. AndAlso skips the crossing check when
                ' the collinear step already failed.
                If RemoveCollinearPoints(nodes, corners) AndAlso FixCrossingEdges(nodes, corners, autoFlags) Then

                    ' Turn direction is aligned before the outlines are derived, so the outlines
                    ' follow the final corner order.
                    AlignTurnDirection(nodes, corners)
                    ' CalcOutlines resizes lowerLine and upperLine to the corner count and falls
                    ' back to the corners when an outline is degenerate or tangled.
                    CalcOutlines(targetKai, nodes, corners, lowerLine, upperLine)
                    ' Corners whose outline points coincide are removed from all four arrays
                    ' together; this needs the outlines, so it must follow CalcOutlines.
                    RemoveDuplicateCorners(nodes, corners, lowerLine, upperLine)

                    ' If the lower outline still has crossing edges, it is reset to a copy of the
                    ' corners.
                    If Not FixCrossingEdges(nodes, lowerLine, autoFlags) Then
                        lowerLine(0) = New CoordTool.Point3D()
                        For pn As Integer = 1 To UBound(corners)
                            lowerLine(pn) = New CoordTool.Point3D(corners(pn))
                        Next
                    End If

                    ' Likewise for the upper outline; from here faces are built from upperLine.
                    If Not FixCrossingEdges(nodes, upperLine, autoFlags) Then
                        upperLine(0) = New CoordTool.Point3D()
                        For pn As Integer = 1 To UBound(corners)
                            upperLine(pn) = New CoordTool.Point3D(corners(pn))
                        Next
                    End If

                    ' DecomposePolygon fills faces(f, 0) with the vertex count of face f and
                    ' faces(f, 1..) with indices into upperLine, as GetFacePoints reads them.
                    ReDim faces(0, 0)
                    CalcSub.DecomposePolygon(upperLine, faces)

                    Dim baseLevel As Double
                    Dim faceNum As Integer, pointMax As Integer
                    ' Levels are measured from each face's plane: the bottom at -ATU, the top at
                    ' 0, the lower finish at -ATU-DW and the upper finish at +UW. For example, ATU
                    ' 150, DW 20 and UW 30 give -150, 0, -170 and 30.
                    baseLevel = -FileFormat.SlabLayoutSettings.ATU
                    faceNum = 0
                    pointMax = 0
                    ' pointMax starts as twice the largest face count, one ring for the bottom and
                    ' one for the top. Triangles become four points later, so columns can still
                    ' grow further below.
                    faceNum = UBound(faces, 1)
                    For fi As Integer = 1 To faceNum
                        If pointMax < faces(fi, 0) * 2 Then
                            pointMax = faces(fi, 0) * 2
                        End If
                    Next

                    ' Row f holds solid f; column 0 holds the point count and columns 1 to 2n hold
                    ' the bottom ring, then the top ring.
                    Dim solidX(faceNum, pointMax) As Double, solidY(faceNum, pointMax) As Double, solidZ(faceNum, pointMax) As Double
                    Dim finishX(faceNum, pointMax) As Double, finishY(faceNum, pointMax) As Double, finishZ(faceNum, pointMax) As Double

                    For faceNo As Integer = 1 To UBound(faces, 1)
                        Dim ptX(0) As Double, ptY(0) As Double, ptZ(0) As Double
                        ' GetFacePoints can turn a triangle into four points, and it updates
                        ' faces(faceNo, 0) through ByRef to match.
                        GetFacePoints(targetKai, faceNo, upperLine, faces, ptX, ptY, ptZ)

                        ' cnt is read after GetFacePoints, so it already includes any added fourth
                        ' point.
                        Dim cnt As Integer = faces(faceNo, 0)
                        ' slab* and fin* hold per vertex the bottom (column 0) and top (column 1)
                        ' points of the body and the finish.
                        Dim slabX(cnt, 1) As Double, slabY(cnt, 1) As Double, slabZ(cnt, 1) As Double
                        Dim finX(cnt, 1) As Double, finY(cnt, 1) As Double, finZ(cnt, 1) As Double
                        Dim pn As Integer = 0

                        Dim dwA As Double = 0, dwB As Double = 0, dwC As Double = 0, dwD As Double = 0
                        Dim upA As Double = 0, upB As Double = 0, upC As Double = 0, upD As Double = 0
                        Dim fdA As Double = 0, fdB As Double = 0, fdC As Double = 0, fdD As Double = 0
                        Dim fuA As Double = 0, fuB As Double = 0, fuC As Double = 0, fuD As Double = 0

                        ' thick is also the length of the vertical probe line used for each
                        ' vertex.
                        Dim thick As Double = FileFormat.SlabLayoutSettings.ATU
                        Dim topLevel As Double = baseLevel + thick
                        Dim finDwLevel As Double = baseLevel - FileFormat.SLABH.Fks.DW
                        Dim finUpLevel As Double = baseLevel + thick + FileFormat.SLABH.Fks.UW

                        ' Default planes through the first three face points, used when no triple
                        ' below passes the normal test.
                        CoordTool.CalcPlaneTranslation(ptX(1), ptY(1), ptZ(1), ptX(2), ptY(2), ptZ(2), ptX(3), ptY(3), ptZ(3), baseLevel, dwA, dwB, dwC, dwD)
                        CoordTool.CalcPlaneTranslation(ptX(1), ptY(1), ptZ(1), ptX(2), ptY(2), ptZ(2), ptX(3), ptY(3), ptZ(3), topLevel, upA, upB, upC, upD)
                        CoordTool.CalcPlaneTranslation(ptX(1), ptY(1), ptZ(1), ptX(2), ptY(2), ptZ(2), ptX(3), ptY(3), ptZ(3), finDwLevel, fdA, fdB, fdC, fdD)
                        CoordTool.CalcPlaneTranslation(ptX(1), ptY(1), ptZ(1), ptX(2), ptY(2), ptZ(2), ptX(3), ptY(3), ptZ(3), finUpLevel, fuA, fuB, fuC, fuD)

                        ' The planes are rebuilt from the first consecutive vertex triple whose
                        ' cross product points upward (nrmZ > 0). This avoids building them from a
                        ' downward or flat triple.
                        For v1 As Integer = 1 To faces(faceNo, 0)
                            Dim v2 As Integer = v1 + 1
                            If v2 > faces(faceNo, 0) Then v2 = 1
                            Dim v3 As Integer = v2 + 1
                            If v3 > faces(faceNo, 0) Then v3 = 1

                            Dim vec1X As Double, vec1Y As Double, vec1Z As Double
                            Dim vec2X As Double, vec2Y As Double, vec2Z As Double
                            Dim nrmX As Double, nrmY As Double, nrmZ As Double
                            CoordTool.KeiVec(ptX(v1), ptY(v1), ptZ(v1), ptX(v2), ptY(v2), ptZ(v2), vec1X, vec1Y, vec1Z)
                            CoordTool.KeiVec(ptX(v1), ptY(v1), ptZ(v1), ptX(v3), ptY(v3), ptZ(v3), vec2X, vec2Y, vec2Z)
                            CoordTool.KeiGaiseki(vec1X, vec1Y, vec1Z, vec2X, vec2Y, vec2Z, nrmX, nrmY, nrmZ)

                            If nrmZ > 0 Then
                                CoordTool.CalcPlaneTranslation(ptX(v1), ptY(v1), ptZ(v1), ptX(v2), ptY(v2), ptZ(v2), ptX(v3), ptY(v3), ptZ(v3), baseLevel, dwA, dwB, dwC, dwD)
                                CoordTool.CalcPlaneTranslation(ptX(v1), ptY(v1), ptZ(v1), ptX(v2), ptY(v2), ptZ(v2), ptX(v3), ptY(v3), ptZ(v3), topLevel, upA, upB, upC, upD)
                                CoordTool.CalcPlaneTranslation(ptX(v1), ptY(v1), ptZ(v1), ptX(v2), ptY(v2), ptZ(v2), ptX(v3), ptY(v3), ptZ(v3), finDwLevel, fdA, fdB, fdC, fdD)
                                CoordTool.CalcPlaneTranslation(ptX(v1), ptY(v1), ptZ(v1), ptX(v2), ptY(v2), ptZ(v2), ptX(v3), ptY(v3), ptZ(v3), finUpLevel, fuA, fuB, fuC, fuD)
                                Exit For
                            End If
                        Next

                        ' Each face vertex gets a vertical line from its own z up by thick. That
                        ' line is cut by all four planes, so the resulting points keep x and y and
                        ' only z changes.
                        For vi As Integer = 1 To faces(faceNo, 0)
                            Dim px0 As Double = ptX(vi)
                            Dim py0 As Double = ptY(vi)
                            Dim pz0 As Double = ptZ(vi)
                            Dim px1 As Double = px0
                            Dim py1 As Double = py0
                            ' The second point only gives the line a direction; the plane hits are
                            ' not limited to its length.
                            Dim pz1 As Double = pz0 + thick

                            Dim c1x As Double, c1y As Double, c1z As Double
                            Dim c2x As Double, c2y As Double, c2z As Double
                            Dim c3x As Double, c3y As Double, c3z As Double
                            Dim c4x As Double, c4y As Double, c4z As Double

                            ' c1 is the body bottom point and c2 the body top point for this
                            ' vertex.
                            CoordTool.CalcCrossLinePlane(px0, py0, pz0, px1, py1, pz1, dwA, dwB, dwC, dwD, c1x, c1y, c1z)
                            CoordTool.CalcCrossLinePlane(px0, py0, pz0, px1, py1, pz1, upA, upB, upC, upD, c2x, c2y, c2z)

                            pn = pn + 1
                            slabX(pn, 0) = c1x
                            slabX(pn, 1) = c2x
                            slabY(pn, 0) = c1y
                            slabY(pn, 1) = c2y
                            slabZ(pn, 0) = c1z
                            slabZ(pn, 1) = c2z

                            ' c3 and c4 are the lower and upper finish points, used only when a
                            ' finish exists.
                            CoordTool.CalcCrossLinePlane(px0, py0, pz0, px1, py1, pz1, fdA, fdB, fdC, fdD, c3x, c3y, c3z)
                            CoordTool.CalcCrossLinePlane(px0, py0, pz0, px1, py1, pz1, fuA, fuB, fuC, fuD, c4x, c4y, c4z)

                            finX(pn, 0) = c3x
                            finX(pn, 1) = c4x
                            finY(pn, 0) = c3y
                            finY(pn, 1) = c4y
                            finZ(pn, 0) = c3z
                            finZ(pn, 1) = c4z
                        Next

                        ' Faces with fewer than 3 points are left with count 0 in column 0. For a
                        ' face of 4 points, columns 1 to 4 hold the bottom ring and columns 5 to 8
                        ' the top ring.
                        If pn >= 3 Then
                            pointMax = pn * 2
                            solidX(faceNo, 0) = pointMax
                            ' The finish count is set only when a finish will be output, so the
                            ' finish arrays otherwise stay at 0.
                            If FileFormat.SLABH.Fks.DW > 0 Or FileFormat.SLABH.Fks.UW > 0 Then
                                finishX(faceNo, 0) = pointMax
                            End If

                            For pt As Integer = 1 To pn
                                For side As Integer = 0 To 1
                                    ' col puts bottom point pt at column pt and top point pt at
                                    ' column pt+pn.
                                    Dim col As Integer = pt + pn * side

                                    ' The column dimension grows when a face is wider than the
                                    ' starting pointMax; ReDim Preserve can only change the last
                                    ' dimension, which is the one grown here.
                                    If UBound(solidX, 2) < col Then
                                        ReDim Preserve solidX(UBound(solidX, 1), col)
                                        ReDim Preserve solidY(UBound(solidX, 1), col)
                                        ReDim Preserve solidZ(UBound(solidX, 1), col)
                                    End If
                                    solidX(faceNo, col) = slabX(pt, side)
                                    solidY(faceNo, col) = slabY(pt, side)
                                    solidZ(faceNo, col) = slabZ(pt, side)

                                    If FileFormat.SLABH.Fks.DW > 0 Or FileFormat.SLABH.Fks.UW > 0 Then
                                        If UBound(finishX, 2) < col Then
                                            ReDim Preserve finishX(UBound(finishX, 1), col)
                                            ReDim Preserve finishY(UBound(finishX, 1), col)
                                            ReDim Preserve finishZ(UBound(finishX, 1), col)
                                        End If
                                        finishX(faceNo, col) = finX(pt, side)
                                        finishY(faceNo, col) = finY(pt, side)
                                        finishZ(faceNo, col) = finZ(pt, side)
                                    End If
                                Next
                            Next
                        End If
                    Next

                    ' ApplyHaunch may replace the arrays with up to five rows; when it does, the
                    ' body structure records HN1ATU in Buzai2.
                    If ApplyHaunch(solidX, solidY, solidZ, finishX, finishY, finishZ, targetKai, nodes, corners) Then
                        outData1.Buzai2 = FileFormat.SlabLayoutSettings.HN1ATU
                    End If

                    ' Each solid's point order is normalized by AlignSolidDirection; column 0
                    ' keeps the count, because the work arrays are filled from index 1.
                    For sn As Integer = 1 To UBound(solidX, 1)
                        Dim num As Integer = CInt(solidX(sn, 0))
                        Dim wx(num) As Double, wy(num) As Double, wz(num) As Double
                        For pt As Integer = 1 To num
                            wx(pt) = solidX(sn, pt)
                            wy(pt) = solidY(sn, pt)
                            wz(pt) = solidZ(sn, pt)
                        Next
                        AlignSolidDirection(wx, wy, wz)
                        For pt As Integer = 1 To num
                            solidX(sn, pt) = wx(pt)
                            solidY(sn, pt) = wy(pt)
                            solidZ(sn, pt) = wz(pt)
                        Next
                    Next

                    ' Finish solids are normalized only when they will be output.
                    If FileFormat.SLABH.Fks.DW > 0 Or FileFormat.SLABH.Fks.UW > 0 Then
                        For sn As Integer = 1 To UBound(finishX, 1)
                            Dim num As Integer = CInt(finishX(sn, 0))
                            Dim wx(num) As Double, wy(num) As Double, wz(num) As Double
                            For pt As Integer = 1 To num
                                wx(pt) = finishX(sn, pt)
                                wy(pt) = finishY(sn, pt)
                                wz(pt) = finishZ(sn, pt)
                            Next
                            AlignSolidDirection(wx, wy, wz)
                            For pt As Integer = 1 To num
                                finishX(sn, pt) = wx(pt)
                                finishY(sn, pt) = wy(pt)
                                finishZ(sn, pt) = wz(pt)
                            Next
                        Next
                    End If

                    ' Two extra entries follow the body solids: the lower outline, then the upper
                    ' outline, both with PointNot True so that solid drawing skips them.
                    outData1.SolidNum = UBound(solidX, 1) + 2
                    ' The Solids array is indexed 0 to SolidNum, and slot 0 is not filled.
                    outData1.Solids = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(outData1.SolidNum) {}
                    For sn As Integer = 1 To outData1.SolidNum - 2
                        ' Points(0) receives column 0, so its x carries the point count from
                        ' solidX.
                        outData1.Solids(sn) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(solidX(sn, 0)), .PointFlag = 0, .PointNot = False}
                        outData1.Solids(sn).Points = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(CInt(solidX(sn, 0))) {}
                        For pt As Integer = 0 To CInt(solidX(sn, 0))
                            outData1.Solids(sn).Points(pt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = solidX(sn, pt), .y = solidY(sn, pt), .z = solidZ(sn, pt)}
                        Next
                    Next

                    '下側外形線
                    outData1.Solids(UBound(solidX, 1) + 1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = UBound(lowerLine, 1), .PointFlag = 0, .PointNot = True}
                    ' The lower outline entry has as many points as lowerLine and uses indices 1
                    ' and up.
                    outData1.Solids(UBound(solidX, 1) + 1).Points = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(UBound(lowerLine, 1)) {}
                    For pt As Integer = 1 To UBound(lowerLine, 1)
                        outData1.Solids(UBound(solidX, 1) + 1).Points(pt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = lowerLine(pt).x, .y = lowerLine(pt).y, .z = lowerLine(pt).z}
                    Next

                    '上側外形線
                    outData1.Solids(UBound(solidX, 1) + 2) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = UBound(upperLine, 1), .PointFlag = 0, .PointNot = True}
                    ' The upper outline is the last entry, which ArrangeDrawPolygons draws for
                    ' type "Z".
                    outData1.Solids(UBound(solidX, 1) + 2).Points = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(UBound(upperLine, 1)) {}
                    For pt As Integer = 1 To UBound(upperLine, 1)
                        outData1.Solids(UBound(solidX, 1) + 2).Points(pt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = upperLine(pt).x, .y = upperLine(pt).y, .z = upperLine(pt).z}
                    Next

                    ' outData2 gets solids only when DW or UW is positive; BuildSlabPolygons
                    ' stores it only when its SolidNum is above 0.
                    If FileFormat.SLABH.Fks.DW > 0 Or FileFormat.SLABH.Fks.UW > 0 Then
                        outData2.SolidNum = UBound(finishX, 1)
                        outData2.Solids = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(outData2.SolidNum) {}
                        For sn As Integer = 1 To outData2.SolidNum
                            outData2.Solids(sn) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(finishX(sn, 0)), .PointFlag = 0, .PointNot = False}
                            outData2.Solids(sn).Points = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(CInt(finishX(sn, 0))) {}
                            For pt As Integer = 0 To CInt(finishX(sn, 0))
                                outData2.Solids(sn).Points(pt) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = finishX(sn, pt), .y = finishY(sn, pt), .z = finishZ(sn, pt)}
                            Next
                        Next
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' 角点の並びが時計回りの場合は反転する
        ''' </summary>
        Private Shared Sub ReverseIfClockwise(ByRef nodes() As FileFormat.KEINODExStructure, ByRef corners() As CoordTool.Point3D, ByRef autoFlags() As Integer)

            ' Signed area by a fan from corner 1. A negative sum means clockwise, and then the
            ' order is reversed, nodes and autoFlags included. Example: (0,0),(0,1),(1,1),(1,0)
            ' sums to -2 and is reversed. The loop bound is SLABH.Corner, so it must match the array size.
            Dim x0 As Double = corners(1).x
            ' Corner 1 is the fan apex; each triangle (1, i, i+1) adds twice its signed area.
            Dim y0 As Double = corners(1).y
            Dim area As Double = 0

            For i As Integer = 2 To FileFormat.SLABH.Corner - 1
                Dim j As Integer = i + 1
                Dim x1 As Double = corners(i).x
                Dim y1 As Double = corners(i).y
                Dim x2 As Double = corners(j).x
                Dim y2 As Double = corners(j).y
                area += (x1 - x0) * (y2 - y0) - (y1 - y0) * (x2 - x0)
            Next

            If Math.Sign(area) = -1 Then
                ' Point p is swapped with point Corner-p+1 field by field; with 5 corners the
                ' pairs are 1-5 and 2-4, and the middle one stays in place.
                For p As Integer = 1 To FileFormat.SLABH.Corner \ 2
                    Dim q As Integer = FileFormat.SLABH.Corner - p + 1
                    CoordTool.SwapValue(corners(p).x, corners(q).x)
                    CoordTool.SwapValue(corners(p).y, corners(q).y)
                    CoordTool.SwapValue(corners(p).z, corners(q).z)
                    CoordTool.SwapValue(autoFlags(p), autoFlags(q))
                    CoordTool.SwapValue(nodes(p).GroupID, nodes(q).GroupID)
                    CoordTool.SwapValue(nodes(p).HorizontalLinkId, nodes(q).HorizontalLinkId)
                    CoordTool.SwapValue(nodes(p).ID, nodes(q).ID)
                    CoordTool.SwapValue(nodes(p).PosiX, nodes(q).PosiX)
                    CoordTool.SwapValue(nodes(p).PosiY, nodes(q).PosiY)
                    CoordTool.SwapValue(nodes(p).PosiZ, nodes(q).PosiZ)
                    CoordTool.SwapValue(nodes(p).VerticalLinkId1, nodes(q).VerticalLinkId1)
                    CoordTool.SwapValue(nodes(p).VerticalLinkId2, nodes(q).VerticalLinkId2)
                Next
            End If

        End Sub

        ''' <summary>
        ''' 一直線上の角点を除外する
        ''' </summary>
        Private Shared Function RemoveCollinearPoints(ByRef nodes() As FileFormat.KEINODExStructure, ByRef corners() As CoordTool.Point3D) As Boolean

            ' Removes corners that lie on a straight line between their neighbours, shifting later
            ' entries down and shrinking nodes and corners. It returns False when fewer than 3
            ' corners are given, fewer than 3 remain, or no turning corner was found. SLABH.Corner
            ' is not updated here.
            Dim result As Boolean = True
            Dim num As Integer = UBound(corners, 1)
            Dim p0 As Integer, p1 As Integer, p2 As Integer
            Dim hasCorner As Boolean = False

            ' Fewer than 3 corners cannot form an outline, so the check stops at once.
            If UBound(corners, 1) < 3 Then
                result = False
            Else
                ' p0 advances only when p1 is kept. After a removal the same p0 is tested again
                ' against its new neighbour, so runs of collinear points are removed one by one.
                p0 = 1
                Do While p0 <= num
                    p1 = p0 + 1
                    If p1 > num Then p1 = num - p0 + 1
                    p2 = p1 + 1
                    If p2 > num Then p2 = num - p1 + 1

                    ' When p0 and p2 coincide within 1e-6, the test is skipped and p0 moves on.
                    If Math.Abs(CoordTool.PointPointDist(corners(p0).x, corners(p0).y, corners(p2).x, corners(p2).y)) > 0.000001 Then
                        Dim straight As Boolean = False
                        ' p1 counts as straight when it lies within 1e-6 of the line p0-p2.
                        If Math.Abs(CoordTool.LinePointDist(corners(p0).x, corners(p0).y, corners(p2).x, corners(p2).y, corners(p1).x, corners(p1).y)) <= 0.000001 Then
                            straight = True
                        End If

                        ' p1 also counts as straight when the heading changes by less than about 3
                        ' degrees; for example, headings of 45 and 47 degrees remove p1.
                        Dim deg1 As Double = CoordTool.PointPointDegree(corners(p0).x, corners(p0).y, corners(p1).x, corners(p1).y)
                        Dim deg2 As Double = CoordTool.PointPointDegree(corners(p1).x, corners(p1).y, corners(p2).x, corners(p2).y)
                        If Math.Abs(deg1 - deg2) < 3.000001 Then
                            straight = True
                        End If

                        ' Removal shifts every later corner and node down by one, so index p1 now
                        ' holds the next point.
                        If straight Then
                            For n As Integer = p1 To num - 1
                                corners(n).x = corners(n + 1).x
                                corners(n).y = corners(n + 1).y
                                corners(n).z = corners(n + 1).z
                                nodes(n).GroupID = nodes(n + 1).GroupID
                                nodes(n).HorizontalLinkId = nodes(n + 1).HorizontalLinkId
                                nodes(n).ID = nodes(n + 1).ID
                                nodes(n).PosiX = nodes(n + 1).PosiX
                                nodes(n).PosiY = nodes(n + 1).PosiY
                                nodes(n).PosiZ = nodes(n + 1).PosiZ
                                nodes(n).VerticalLinkId1 = nodes(n + 1).VerticalLinkId1
                                nodes(n).VerticalLinkId2 = nodes(n + 1).VerticalLinkId2
                            Next
                            ' num shrinks with each removal, and the loop bound follows it.
                            num = num - 1
                            ReDim Preserve corners(num)
                            ReDim Preserve nodes(num)
                        Else
                            ' hasCorner records that at least one real turn exists.
                            hasCorner = True
                            p0 = p0 + 1
                        End If
                    Else
                        p0 = p0 + 1
                    End If
                Loop

                ' A ring in which every point was straight has no area and is rejected.
                If Not hasCorner Then
                    result = False
                ElseIf num < 3 Then
                    result = False
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' 交差する辺を入れ替えて解消する
        ''' </summary>
        Private Shared Function FixCrossingEdges(ByRef nodes() As FileFormat.KEINODExStructure, ByRef points() As CoordTool.Point3D, ByRef autoFlags() As Integer) As Boolean

            ' Untangles edge crossings by swapping the end point of one edge with the start point
            ' of the other, together with its node fields and flag. For example, the ring
            ' (0,0),(1,1),(1,0),(0,1) has crossing edges 1-2 and 3-4; swapping points 2 and 3
            ' gives the square (0,0),(1,0),(1,1),(0,1). Each pass stops at the first swap; it
            ' returns True when a full pass finds no crossing and False when the last of num
            ' passes still swapped.
            Dim crossX As Double = 0, crossY As Double = 0
            Dim result As Boolean = True
            Dim num As Integer = UBound(points, 1)
            Dim s1 As Integer, s2 As Integer, t1 As Integer, t2 As Integer
            ' eps is the plan distance under which two endpoints count as the same point.
            Dim eps As Double = 0.1

            ' At most num passes are made, one swap per pass.
            For p As Integer = 1 To num
                result = True
                For s1 = 1 To num
                    ' Only edges starting at a point whose AutoFlag is nonzero are tested, on
                    ' either side of the pair.
                    If autoFlags(s1) <> 0 Then
                        s2 = s1 + 1
                        If s2 > num Then s2 = 1
                        For t1 = 1 To num
                            If autoFlags(t1) <> 0 Then
                                t2 = t1 + 1
                                If t2 > num Then t2 = 1
                                ' Adjacent edges share an endpoint and always touch, so they are
                                ' never tested.
                                If s1 <> t1 And s1 <> t2 And s2 <> t1 And s2 <> t2 Then
                                    ' Edges with any endpoint pair within eps in both x and y are
                                    ' skipped. A CalcCross result of 0 is handled as a real
                                    ' crossing.
                                    If (Math.Abs(points(s1).x - points(t1).x) > eps OrElse Math.Abs(points(s1).y - points(t1).y) > eps) And
                                       (Math.Abs(points(s1).x - points(t2).x) > eps OrElse Math.Abs(points(s1).y - points(t2).y) > eps) And
                                       (Math.Abs(points(s2).x - points(t1).x) > eps OrElse Math.Abs(points(s2).y - points(t1).y) > eps) And
                                       (Math.Abs(points(s2).x - points(t2).x) > eps OrElse Math.Abs(points(s2).y - points(t2).y) > eps) AndAlso
                                       CoordTool.CalcCross(points(s1).x, points(s1).y, points(s2).x, points(s2).y, points(t1).x, points(t1).y, points(t2).x, points(t2).y, crossX, crossY) = 0 Then

                                        ' Only point s2 and point t1 trade places; the points
                                        ' between them keep their order.
                                        CoordTool.SwapValue(points(s2).x, points(t1).x)
                                        CoordTool.SwapValue(points(s2).y, points(t1).y)
                                        CoordTool.SwapValue(points(s2).z, points(t1).z)
                                        CoordTool.SwapValue(nodes(s2).GroupID, nodes(t1).GroupID)
                                        CoordTool.SwapValue(nodes(s2).HorizontalLinkId, nodes(t1).HorizontalLinkId)
                                        CoordTool.SwapValue(nodes(s2).ID, nodes(t1).ID)
                                        CoordTool.SwapValue(nodes(s2).PosiX, nodes(t1).PosiX)
                                        CoordTool.SwapValue(nodes(s2).PosiY, nodes(t1).PosiY)
                                        CoordTool.SwapValue(nodes(s2).PosiZ, nodes(t1).PosiZ)
                                        CoordTool.SwapValue(nodes(s2).VerticalLinkId1, nodes(t1).VerticalLinkId1)
                                        CoordTool.SwapValue(nodes(s2).VerticalLinkId2, nodes(t1).VerticalLinkId2)
                                        CoordTool.SwapValue(autoFlags(s2), autoFlags(t1))
                                        ' result False makes the pass end here and the next pass
                                        ' start from the beginning.
                                        result = False
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        ' Leaves the s1 loop after a swap.
                        If Not result Then Exit For
                    End If
                Next
                ' A pass with no swap ends the search early with result True.
                If result Then Exit For
            Next

            ' True means no crossing was found in the last pass.
            Return result

        End Function

        ''' <summary>
        ''' 角点の回転方向をそろえる
        ''' </summary>
        Private Shared Sub AlignTurnDirection(ByRef nodes() As FileFormat.KEINODExStructure, ByRef corners() As CoordTool.Point3D)

            ' Reverses the ring when CalcPointTurnDirection returns 1 for its plan points. x and y
            ' are reversed in work arrays, while z and the node fields are swapped in place and x
            ' and y are copied back afterwards.
            Dim xs(UBound(corners, 1)) As Double
            Dim ys(UBound(corners, 1)) As Double

            For h As Integer = 1 To UBound(xs, 1)
                xs(h) = corners(h).x
                ys(h) = corners(h).y
            Next

            ' Any return other than 1 leaves the arrays untouched.
            If CoordTool.CalcPointTurnDirection(xs, ys) = 1 Then
                ' Point j pairs with point n-j+1, where n is the count; an odd count keeps its
                ' middle point.
                For j As Integer = 1 To UBound(xs, 1) \ 2
                    CoordTool.SwapValue(xs(j), xs(UBound(xs, 1) - j + 1))
                    CoordTool.SwapValue(ys(j), ys(UBound(xs, 1) - j + 1))
                    Dim q As Integer = UBound(nodes, 1) - j + 1
                    CoordTool.SwapValue(corners(j).z, corners(q).z)
                    CoordTool.SwapValue(nodes(j).GroupID, nodes(q).GroupID)
                    CoordTool.SwapValue(nodes(j).HorizontalLinkId, nodes(q).HorizontalLinkId)
                    CoordTool.SwapValue(nodes(j).ID, nodes(q).ID)
                    CoordTool.SwapValue(nodes(j).PosiX, nodes(q).PosiX)
                    CoordTool.SwapValue(nodes(j).PosiY, nodes(q).PosiY)
                    CoordTool.SwapValue(nodes(j).PosiZ, nodes(q).PosiZ)
                    CoordTool.SwapValue(nodes(j).VerticalLinkId1, nodes(q).VerticalLinkId1)
                    CoordTool.SwapValue(nodes(j).VerticalLinkId2, nodes(q).VerticalLinkId2)
                Next

                ' The reversed x and y replace the corner coordinates, matching the z values
                ' already swapped above.
                For l As Integer = 1 To UBound(xs, 1)
                    corners(l).x = xs(l)
                    corners(l).y = ys(l)
                Next
            End If

        End Sub

        ''' <summary>
        ''' 下側・上側の外形線を求め、不正な形状の場合は角点に戻す
        ''' </summary>
        Private Shared Sub CalcOutlines(ByVal targetKai As Integer, ByVal nodes() As FileFormat.KEINODExStructure, ByVal corners() As CoordTool.Point3D,
                                        ByRef lowerLine() As CoordTool.Point3D, ByRef upperLine() As CoordTool.Point3D)

            ' Derives the lower and upper outlines and keeps each one only if it is usable. Both
            ' start as copies of the corners and are then offset to the members; afterwards each
            ' is checked for degeneracy and for crossing edges. A degenerate line, or one whose
            ' crossings cannot be repaired within the limit, falls back to the corners.
            Dim v As Integer = 0, w As Integer = 0
            Dim crossX As Double = 0, crossY As Double = 0
            Dim chkNo As Integer = 0, baseNo As Integer = 0, otherNo As Integer = 0, lineS As Integer = 0, lineE As Integer = 0

            ' Both outlines are resized to the corner count here, which is why the caller can pass
            ' one-slot arrays.
            ReDim lowerLine(UBound(corners, 1))
            ReDim upperLine(UBound(corners, 1))

            ' New points are created, so later edits to the outlines never touch corners.
            For i As Integer = 1 To UBound(lowerLine, 1)
                lowerLine(i) = New CoordTool.Point3D(corners(i))
            Next

            For k As Integer = 1 To UBound(upperLine, 1)
                upperLine(k) = New CoordTool.Point3D(corners(k))
            Next

            ' keepUpper False means that when any member matches, upperLine ends up a copy of
            ' lowerLine.
            CalcEdgeOffsetOutlines(targetKai, nodes, corners, lowerLine, upperLine, False)

            ' Pass 1 checks lowerLine and pass 2 checks upperLine; pts is a work copy, so a failed
            ' repair leaves the outline itself untouched.
            For l As Integer = 1 To 2
                Dim pts() As CoordTool.Point3D = Nothing

                Select Case l
                    Case 1
                        ReDim pts(UBound(lowerLine, 1))
                        For o As Integer = 1 To UBound(lowerLine, 1)
                            pts(o) = New CoordTool.Point3D(lowerLine(o))
                        Next
                    Case 2
                        ReDim pts(UBound(upperLine, 1))
                        For o As Integer = 1 To UBound(upperLine, 1)
                            pts(o) = New CoordTool.Point3D(upperLine(o))
                        Next
                End Select

                Dim degenerate As Boolean = False
                Dim unresolved As Boolean = False
                Dim fixCount As Integer

                ' Two points or fewer cannot enclose an area.
                If UBound(pts, 1) <= 2 Then
                    degenerate = True
                Else
                    ' A total perimeter of 1e-5 or less means that all points coincide.
                    Dim total As Double = 0
                    For y As Integer = 1 To UBound(pts, 1)
                        v = y
                        w = v + 1
                        If w > UBound(pts, 1) Then w = 1
                        total += CoordTool.PointPointDist(pts(v).x, pts(v).y, pts(w).x, pts(w).y)
                    Next

                    If total <= 0.00001 Then
                        degenerate = True
                    Else
                        ' Finds the first edge longer than 1e-5; v and w keep its end indices
                        ' after the loop.
                        For ai As Integer = 1 To UBound(pts, 1)
                            v = ai
                            w = v + 1
                            If w > UBound(pts, 1) Then w = 1
                            If CoordTool.PointPointDist(pts(v).x, pts(v).y, pts(w).x, pts(w).y) > 0.00001 Then
                                Exit For
                            End If
                        Next

                        ' The line is degenerate unless some other point lies more than 1e-5 off
                        ' that edge's line; for example, (0,0), (1,0) and (2,0) are degenerate.
                        degenerate = True
                        For n As Integer = 1 To UBound(pts, 1)
                            If n <> v And n <> w AndAlso Math.Abs(CoordTool.LinePointDist(pts(v).x, pts(v).y, pts(w).x, pts(w).y, pts(n).x, pts(n).y)) > 0.00001 Then
                                degenerate = False
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' Repair loop: each pass scans all pairs of non-adjacent edges. After a pass with
                ' changes it starts again as long as at most 4 restores have been made in total,
                ' and beyond that the line counts as unresolved.
                fixCount = 0
                Do
                    Dim changed As Boolean = False
                    For s1 As Integer = 1 To UBound(pts, 1)
                        Dim s2 As Integer = s1 + 1
                        If s2 > UBound(pts, 1) Then s2 = 1

                        For t1 As Integer = 1 To UBound(pts, 1)
                            Dim t2 As Integer = t1 + 1
                            If t2 > UBound(pts, 1) Then t2 = 1

                            ' A CalcCross result of 0 is handled as a crossing of edge s1-s2 with
                            ' edge t1-t2.
                            If s1 <> t1 And s1 <> t2 And s2 <> t1 And s2 <> t2 AndAlso
                               CoordTool.CalcCross(pts(s1).x, pts(s1).y, pts(s2).x, pts(s2).y, pts(t1).x, pts(t1).y, pts(t2).x, pts(t2).y, crossX, crossY) = 0 Then

                                Dim maxDist As Double = Double.MinValue
                                Dim restoreNo As Integer = -1

                                ' The four endpoints of the crossing pair are candidates for
                                ' restoring to their original corner.
                                For cand As Integer = 1 To 4
                                    Select Case cand
                                        Case 1
                                            chkNo = s1 : baseNo = s1 : otherNo = s2 : lineS = t1 : lineE = t2
                                        Case 2
                                            chkNo = s2 : baseNo = s2 : otherNo = s1 : lineS = t1 : lineE = t2
                                        Case 3
                                            chkNo = t1 : baseNo = t1 : otherNo = t2 : lineS = s1 : lineE = s2
                                        Case 4
                                            chkNo = t2 : baseNo = t2 : otherNo = t1 : lineS = s1 : lineE = s2
                                    End Select

                                    ' dist is how far the candidate has moved from its corner; the
                                    ' largest move is preferred.
                                    Dim dist As Double = CoordTool.PointPointDist(pts(chkNo).x, pts(chkNo).y, corners(chkNo).x, corners(chkNo).y)
                                    ' A candidate qualifies only if the edge from its original
                                    ' corner to its partner point no longer crosses the other
                                    ' edge.
                                    If maxDist < dist AndAlso CoordTool.CalcCross(corners(baseNo).x, corners(baseNo).y, pts(otherNo).x, pts(otherNo).y, pts(lineS).x, pts(lineS).y, pts(lineE).x, pts(lineE).y, crossX, crossY) <> 0 Then
                                        maxDist = dist
                                        restoreNo = chkNo
                                    End If
                                Next

                                ' The chosen point goes back to its corner position, including z.
                                If 0 < restoreNo And restoreNo <= UBound(pts, 1) Then
                                    pts(restoreNo).x = corners(restoreNo).x
                                    pts(restoreNo).y = corners(restoreNo).y
                                    pts(restoreNo).z = corners(restoreNo).z
                                    changed = True
                                    fixCount = fixCount + 1
                                End If

                                ' A crossing with no qualifying candidate marks the line
                                ' unresolved, unless a restore already happened earlier in this
                                ' pass.
                                If Not changed Then
                                    unresolved = True
                                    Exit For
                                End If
                            End If
                        Next

                        If unresolved Then Exit For
                    Next

                    If unresolved Then Exit Do

                    ' A pass without changes means no crossing is left, and the loop ends with the
                    ' line accepted.
                    If changed Then
                        If fixCount <= 4 Then
                            Continue Do
                        End If
                        unresolved = True
                    End If
                    Exit Do
                Loop

                ' The fallback rewrites the outline in place with the corner coordinates.
                If degenerate Or unresolved Then
                    Select Case l
                        Case 1
                            For n As Integer = 1 To UBound(lowerLine, 1)
                                lowerLine(n).x = corners(n).x
                                lowerLine(n).y = corners(n).y
                                lowerLine(n).z = corners(n).z
                            Next
                        Case 2
                            For n As Integer = 1 To UBound(upperLine, 1)
                                upperLine(n).x = corners(n).x
                                upperLine(n).y = corners(n).y
                                upperLine(n).z = corners(n).z
                            Next
                    End Select
                ElseIf fixCount > 0 Then
                    ' Only a repaired line needs copying back; an untouched, valid line already
                    ' holds its offset points.
                    Select Case l
                        Case 1
                            For n As Integer = 1 To UBound(lowerLine, 1)
                                lowerLine(n) = New CoordTool.Point3D(pts(n))
                            Next
                        Case 2
                            For n As Integer = 1 To UBound(upperLine, 1)
                                upperLine(n) = New CoordTool.Point3D(pts(n))
                            Next
                    End Select
                End If
            Next

        End Sub

        ''' <summary>
        ''' 分割面の点座標を取得する（三角形は４点に変換する）
        ''' </summary>
        Private Shared Sub GetFacePoints(ByVal targetKai As Integer, ByVal faceNo As Integer, ByVal points() As CoordTool.Point3D, ByRef faces(,) As Integer,
                                         ByRef xs() As Double, ByRef ys() As Double, ByRef zs() As Double)

            ' Loads the points of one face into xs, ys and zs, using indices from faces. Faces
            ' with more than three points are flattened onto the plane of their largest inner
            ' triangle. A triangle is turned into four points by cutting its widest corner, and
            ' faces(faceNo, 0) is updated to 4 for the caller.
            Dim num As Integer = faces(faceNo, 0)
            If num = 3 Then
                num = 4
            End If

            ' Arrays are sized to 4 for a triangle, leaving room for the point added below.
            ReDim xs(num)
            ReDim ys(num)
            ReDim zs(num)

            ' faces(faceNo, m) is an index into points, the outline passed by the caller.
            For m As Integer = 1 To faces(faceNo, 0)
                Dim n As Integer = faces(faceNo, m)
                xs(m) = points(n).x
                ys(m) = points(n).y
                zs(m) = points(n).z
            Next

            ' A triangle is always planar, so only larger faces are flattened.
            If faces(faceNo, 0) > 3 Then
                FlattenToLargestTriangle(xs, ys, zs)
            End If

            Dim maxNo As Integer, nextNo As Integer, prevNo As Integer
            Dim len As Double, len1 As Double = 0, len2 As Double = 0, len3 As Double = 0
            Dim baseX As Double, baseY As Double, baseZ As Double
            Dim nextX As Double = 0, nextY As Double = 0, nextZ As Double = 0
            Dim prevX As Double = 0, prevY As Double = 0, prevZ As Double = 0

            ' The triangle is cut at the vertex with the widest interior angle.
            If faces(faceNo, 0) = 3 Then
                Dim angles() As Double
                Dim maxAngle As Double

                ' len1 is side 1-2, len2 side 2-3 and len3 side 3-1, all measured in plan.
                For p As Integer = 1 To faces(faceNo, 0)
                    Dim q As Integer = p + 1
                    If q > faces(faceNo, 0) Then q = 1
                    len = Math.Sqrt((xs(q) - xs(p)) * (xs(q) - xs(p)) + (ys(q) - ys(p)) * (ys(q) - ys(p)))
                    Select Case p
                        Case 1
                            len1 = len
                        Case 2
                            len2 = len
                        Case 3
                            len3 = len
                    End Select
                Next

                ' Law of cosines: the angle at vertex 1 uses its adjacent sides len3 and len1
                ' against the opposite side len2, and likewise for the others. The arccos result
                ' is scaled to degrees.
                ReDim angles(3)
                ' An error in any of the three lines is ignored, and that angle keeps the 0 it got
                ' from ReDim.
                On Error Resume Next
                angles(1) = CoordTool.Arccos((len3 * len3 + len1 * len1 - len2 * len2) / (2 * len3 * len1)) * 57.29577951308232
                angles(2) = CoordTool.Arccos((len1 * len1 + len2 * len2 - len3 * len3) / (2 * len1 * len2)) * 57.29577951308232
                angles(3) = CoordTool.Arccos((len2 * len2 + len3 * len3 - len1 * len1) / (2 * len2 * len3)) * 57.29577951308232
                On Error GoTo 0

                ' The widest angle wins; equal angles keep the lower vertex number.
                maxAngle = 0
                maxNo = 0
                For cp As Integer = 1 To 3
                    If maxAngle < angles(cp) Then
                        maxAngle = angles(cp)
                        maxNo = cp
                    End If
                Next

                ' nextNo and prevNo are the neighbours of the widest vertex around the triangle.
                nextNo = maxNo + 1
                If nextNo > faces(faceNo, 0) Then nextNo = 1
                prevNo = maxNo - 1
                If prevNo < 1 Then prevNo = faces(faceNo, 0)

                ' The cut is 0.01 long: two new points sit 0.01 from the widest vertex along each
                ' of its sides.
                len = 0.01
                baseX = xs(maxNo)
                baseY = ys(maxNo)
                baseZ = zs(maxNo)
                CoordTool.CalcMove3D(baseX, baseY, baseZ, baseX, baseY, baseZ, xs(nextNo), ys(nextNo), zs(nextNo), len, nextX, nextY, nextZ)
                CoordTool.CalcMove3D(baseX, baseY, baseZ, baseX, baseY, baseZ, xs(prevNo), ys(prevNo), zs(prevNo), len, prevX, prevY, prevZ)

                ' Points from the widest vertex onward shift up one slot to make room.
                For cy As Integer = faces(faceNo, 0) To maxNo Step -1
                    xs(cy + 1) = xs(cy)
                    ys(cy + 1) = ys(cy)
                    zs(cy + 1) = zs(cy)
                Next

                ' The count becomes 4 before nextNo is recomputed, so the wrap uses the new size.
                faces(faceNo, 0) = 4

                ' For example, with the widest angle at vertex 2 the result is vertex 1, the point
                ' toward 1, the point toward 3, then vertex 3.
                nextNo = maxNo + 1
                If nextNo > faces(faceNo, 0) Then nextNo = 1

                ' The widest vertex itself is replaced by the two cut points.
                xs(maxNo) = prevX
                ys(maxNo) = prevY
                zs(maxNo) = prevZ
                xs(nextNo) = nextX
                ys(nextNo) = nextY
                zs(nextNo) = nextZ
            End If

        End Sub

        ''' <summary>
        ''' 内部の最大三角形の平面に高さを合わせる
        ''' </summary>
        Private Shared Sub FlattenToLargestTriangle(ByRef xs() As Double, ByRef ys() As Double, ByRef zs() As Double)

            ' Among all vertex triples that are not collinear, whose centroid lies inside the
            ' polygon and whose sides do not properly cross a polygon edge, picks the largest by
            ' area. Every vertex is then dropped vertically onto that triangle's plane, so only z
            ' changes. Nothing changes when no triple qualifies.
            Dim t1x As Double = 0, t1y As Double = 0, t1z As Double = 0
            Dim t2x As Double = 0, t2y As Double = 0, t2z As Double = 0
            Dim t3x As Double = 0, t3y As Double = 0, t3z As Double = 0
            Dim sx1 As Double = 0, sy1 As Double = 0, sx2 As Double = 0, sy2 As Double = 0
            Dim crossX As Double = 0, crossY As Double = 0
            Dim pa As Double = 0, pb As Double = 0, pc As Double = 0, pd As Double = 0
            Dim hitX As Double = 0, hitY As Double = 0, hitZ As Double = 0

            ' Three points or fewer are already planar.
            If UBound(xs, 1) > 3 Then
                Dim maxArea As Double = Double.MinValue
                Dim dist1 As Double, dist2 As Double
                Dim cenX As Double, cenY As Double
                Dim crossing As Boolean

                ' Every combination v < w < z is tried once.
                For v As Integer = 1 To UBound(xs, 1) - 2
                    For w As Integer = v + 1 To UBound(xs, 1) - 1
                        For z As Integer = w + 1 To UBound(xs, 1)
                            ' Triples within 1e-5 of a straight line are skipped, since they
                            ' define no plane.
                            If Not Math.Abs(CoordTool.LinePointDist(xs(v), ys(v), xs(w), ys(w), xs(z), ys(z))) <= 0.00001 Then
                                cenX = (xs(v) + xs(w) + xs(z)) / 3
                                cenY = (ys(v) + ys(w) + ys(z)) / 3

                                ' A centroid outside the polygon means the triangle is not inside
                                ' the face.
                                If CoordTool.CalcPointIntoRegion(xs, ys, cenX, cenY, True) Then
                                    crossing = False

                                    ' Each polygon edge is tested against all three triangle
                                    ' sides.
                                    For e1 As Integer = 1 To UBound(xs, 1)
                                        Dim e2 As Integer = e1 + 1
                                        If e2 > UBound(xs, 1) Then e2 = 1

                                        ' A polygon edge that is itself a side of the triangle, in
                                        ' either direction, is not tested.
                                        If Not (v = e1 And w = e2) AndAlso Not (v = e1 And z = e2) AndAlso Not (w = e1 And z = e2) AndAlso
                                           Not (v = e2 And w = e1) AndAlso Not (v = e2 And z = e1) AndAlso Not (w = e2 And z = e1) Then

                                            ' side 1 is v-w, side 2 is v-z and side 3 is w-z.
                                            For side As Integer = 1 To 3
                                                Select Case side
                                                    Case 1
                                                        sx1 = xs(v) : sy1 = ys(v) : sx2 = xs(w) : sy2 = ys(w)
                                                    Case 2
                                                        sx1 = xs(v) : sy1 = ys(v) : sx2 = xs(z) : sy2 = ys(z)
                                                    Case 3
                                                        sx1 = xs(w) : sy1 = ys(w) : sx2 = xs(z) : sy2 = ys(z)
                                                End Select

                                                ' A CalcCross result of 0 is handled as the lines
                                                ' crossing, and the checks that follow confirm the
                                                ' point lies inside the triangle side.
                                                If CoordTool.CalcCross(sx1, sy1, sx2, sy2, xs(e1), ys(e1), xs(e2), ys(e2), crossX, crossY) = 0 Then
                                                    Dim segLen As Double = CoordTool.PointPointDist(sx1, sy1, sx2, sy2)
                                                    dist1 = CoordTool.PointPointDist(sx1, sy1, crossX, crossY)
                                                    dist2 = CoordTool.PointPointDist(sx2, sy2, crossX, crossY)
                                                    ' The crossing must lie on the side (its two
                                                    ' distances add up to the side length) and more than
                                                    ' 1e-5 from both ends. For a side of length 10, a
                                                    ' crossing at 4 counts, while one at 0 only touches
                                                    ' and does not count.
                                                    If Math.Abs(segLen - (dist1 + dist2)) < 0.00001 AndAlso
                                                       CoordTool.PointPointDist(sx1, sy1, crossX, crossY) > 0.00001 AndAlso
                                                       CoordTool.PointPointDist(sx2, sy2, crossX, crossY) > 0.00001 Then
                                                        crossing = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If

                                        If crossing Then Exit For
                                    Next

                                    ' The largest qualifying triangle wins; its three points
                                    ' define the plane.
                                    If Not crossing Then
                                        Dim area As Double = CoordTool.CalcTriangleArea(xs(v), ys(v), xs(w), ys(w), xs(z), ys(z))
                                        If maxArea < area Then
                                            t1x = xs(v) : t1y = ys(v) : t1z = zs(v)
                                            t2x = xs(w) : t2y = ys(w) : t2z = zs(w)
                                            t3x = xs(z) : t3y = ys(z) : t3z = zs(z)
                                            maxArea = area
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' maxArea stays at Double.MinValue when no triple qualified, so this check also
                ' covers that case.
                If maxArea > 0 Then
                    CoordTool.CalcMartinNewell(t1x, t1y, t1z, t2x, t2y, t2z, t3x, t3y, t3z, pa, pb, pc, pd)
                    For n As Integer = 1 To UBound(xs, 1)
                        ' A vertical line from 1000 below to 1000 above each vertex is cut by the
                        ' plane; a vertex with no hit keeps its z.
                        If CoordTool.CalcCrossLinePlane(xs(n), ys(n), zs(n) - 1000, xs(n), ys(n), zs(n) + 1000, pa, pb, pc, pd, hitX, hitY, hitZ) <> -1 Then
                            zs(n) = hitZ
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' ソリッドの点の並びをそろえる
        ''' </summary>
        Private Shared Sub AlignSolidDirection(ByRef xs() As Double, ByRef ys() As Double, ByRef zs() As Double)

            ' Expects the bottom ring in the first half and the top ring in the second half, as
            ' the face extrusion lays them out. Only the bottom ring's turn direction is tested.
            Dim halfX(UBound(xs, 1) \ 2) As Double
            Dim halfY(UBound(xs, 1) \ 2) As Double

            For i As Integer = 1 To UBound(xs, 1) \ 2
                halfX(i) = xs(i)
                halfY(i) = ys(i)
            Next

            ' A return of -1 reverses both rings while keeping each bottom point paired with its
            ' top point.
            If CoordTool.CalcPointTurnDirection(halfX, halfY) = -1 Then
                Dim newX(UBound(xs, 1)) As Double
                Dim newY(UBound(ys, 1)) As Double
                Dim newZ(UBound(zs, 1)) As Double
                Dim half As Integer = UBound(xs, 1) \ 2

                ' With 8 points, 1 2 3 4 become 4 3 2 1 and 5 6 7 8 become 8 7 6 5, so pairs (1,5)
                ' and (2,6) stay vertical pairs.
                For o As Integer = 1 To half
                    newX(o) = xs(half - o + 1)
                    newY(o) = ys(half - o + 1)
                    newZ(o) = zs(half - o + 1)
                    newX(o + half) = xs(half - o + 1 + half)
                    newY(o + half) = ys(half - o + 1 + half)
                    newZ(o + half) = zs(half - o + 1 + half)
                Next

                ' Index 0 is not copied back, so the count stored there by the caller survives.
                For q As Integer = 1 To UBound(xs, 1)
                    xs(q) = newX(q)
                    ys(q) = newY(q)
                    zs(q) = newZ(q)
                Next
            End If

        End Sub

        ''' <summary>
        ''' ハンチ形状を作成する
        ''' </summary>
        Private Shared Function ApplyHaunch(ByRef solidX(,) As Double, ByRef solidY(,) As Double, ByRef solidZ(,) As Double,
                                           ByRef finishX(,) As Double, ByRef finishY(,) As Double, ByRef finishZ(,) As Double,
                                           ByVal targetKai As Integer, ByVal nodes() As FileFormat.KEINODExStructure, ByVal corners() As CoordTool.Point3D) As Boolean

            ' Adds haunch geometry to a single 8-point slab solid and returns True when it did.
            ' The cantilever variant runs when any CantiEdgeNo is set and
            ' DevelopmentFlag.CantiSlabHaunchTaper is on: it cuts a length from the base and tilts
            ' the base side by the depth difference. The plain variant runs on non-cantilever
            ' rectangles with a nonzero HN1LNG and splits the solid into a centre panel and four
            ' border strips. Both variants need |ATU| to differ from |HN1ATU|, and both update the
            ' finish arrays when DW or UW is positive.
            Dim result As Boolean = False
            Dim dw As Double = FileFormat.SLABH.Fks.DW
            Dim uw As Double = FileFormat.SLABH.Fks.UW
            Dim row As Integer
            Dim a1 As Integer = 0, a2 As Integer = 0, a3 As Integer = 0, a4 As Integer = 0
            Dim b1 As Integer = 0, b2 As Integer = 0, b3 As Integer = 0, b4 As Integer = 0
            Dim isCanti As Boolean = False

            ' isCanti is True when any of Base1, Base2, Tip1 or Tip2 is positive; it also excludes
            ' the plain variant.
            isCanti = False
            If FileFormat.SLABH.CantiEdgeNo.Base1 > 0 Then
                isCanti = True
            End If
            If FileFormat.SLABH.CantiEdgeNo.Base2 > 0 Then
                isCanti = True
            End If
            If FileFormat.SLABH.CantiEdgeNo.Tip1 > 0 Then
                isCanti = True
            End If
            If FileFormat.SLABH.CantiEdgeNo.Tip2 > 0 Then
                isCanti = True
            End If

            '片持ちスラブ
            If BasicTool.DevelopmentFlag.CantiSlabHaunchTaper Then
                ' The cantilever variant also needs exactly one solid row and a depth difference.
                If isCanti AndAlso UBound(solidX, 1) = 1 AndAlso Math.Abs(FileFormat.SlabLayoutSettings.ATU) <> Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) Then
                    Dim base1 As Integer = FileFormat.SLABH.CantiEdgeNo.Base1
                    Dim base2 As Integer = FileFormat.SLABH.CantiEdgeNo.Base2
                    Dim tip1 As Integer = FileFormat.SLABH.CantiEdgeNo.Tip1
                    Dim tip2 As Integer = FileFormat.SLABH.CantiEdgeNo.Tip2
                    Dim edgeS As Integer = 0
                    Dim edgeE As Integer = 0

                    ' Only a single base edge with a single tip edge is handled; any Base2 or Tip2
                    ' value skips the variant.
                    If Not (base2 > 0 Or tip2 > 0) Then
                        row = 1
                        ' The pattern tables below index into an 8-point layout with the bottom
                        ' ring at 1 to 4 and the top ring at 5 to 8.
                        If solidX(row, 0) = 8 Then
                            Dim pattern As Integer = 0

                            ' Each supported pair of base and tip edges maps to a fixed set of
                            ' indices. a1 and a2 lie on the base side, and a3 and a4 are the
                            ' points toward the tip on the same ring; the b set is the same on the
                            ' other ring. edgeS and edgeE give the edge whose outline offset is
                            ' added.
                            If base1 = 2 And tip1 = 4 Then
                                pattern = 1
                                ' The sign of HN1ATU chooses which ring is the a ring; a value of
                                ' 0 leaves all indices at 0.
                                If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                                    a1 = 6 : a2 = 7 : a3 = 5 : a4 = 8 : b1 = 2 : b2 = 3 : b3 = 1 : b4 = 4
                                ElseIf FileFormat.SlabLayoutSettings.HN1ATU > 0 Then
                                    a1 = 2 : a2 = 3 : a3 = 1 : a4 = 4 : b1 = 6 : b2 = 7 : b3 = 5 : b4 = 8
                                End If
                                ' Pattern 1 uses the outline offset of edge 2-3.
                                edgeS = 2 : edgeE = 3
                            ElseIf base1 = 4 And tip1 = 2 Then
                                pattern = 2
                                If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                                    a1 = 5 : a2 = 8 : a3 = 6 : a4 = 7 : b1 = 1 : b2 = 4 : b3 = 2 : b4 = 3
                                ElseIf FileFormat.SlabLayoutSettings.HN1ATU > 0 Then
                                    a1 = 1 : a2 = 4 : a3 = 2 : a4 = 3 : b1 = 5 : b2 = 8 : b3 = 6 : b4 = 7
                                End If
                                edgeS = 1 : edgeE = 4
                            ElseIf base1 = 3 And tip1 = 1 Then
                                pattern = 3
                                If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                                    a1 = 8 : a2 = 7 : a3 = 5 : a4 = 6 : b1 = 4 : b2 = 3 : b3 = 1 : b4 = 2
                                ElseIf FileFormat.SlabLayoutSettings.HN1ATU > 0 Then
                                    a1 = 4 : a2 = 3 : a3 = 1 : a4 = 2 : b1 = 8 : b2 = 7 : b3 = 5 : b4 = 6
                                End If
                                edgeS = 3 : edgeE = 4
                            ElseIf base1 = 1 And tip1 = 3 Then
                                pattern = 4
                                If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                                    a1 = 5 : a2 = 6 : a3 = 8 : a4 = 7 : b1 = 1 : b2 = 2 : b3 = 4 : b4 = 3
                                ElseIf FileFormat.SlabLayoutSettings.HN1ATU > 0 Then
                                    a1 = 1 : a2 = 2 : a3 = 4 : a4 = 3 : b1 = 5 : b2 = 6 : b3 = 8 : b4 = 7
                                End If
                                edgeS = 1 : edgeE = 2
                            End If

                            ' Other combinations of base and tip edges leave the solid unchanged.
                            If pattern <> 0 Then
                                row = 1
                                Dim minLen As Double = 0
                                ' The span from base to tip is measured along both sides, and the
                                ' shorter one is used.
                                Dim len1 As Double = CoordTool.PointPointDist(solidX(row, a1), solidY(row, a1), solidX(row, a3), solidY(row, a3))
                                Dim len2 As Double = CoordTool.PointPointDist(solidX(row, a2), solidY(row, a2), solidX(row, a4), solidY(row, a4))
                                If len1 < len2 Then
                                    minLen = len1
                                Else
                                    minLen = len2
                                End If

                                If minLen <> 0 Then
                                    ' haunchLen is |HN1LNG| plus the outline offset on the chosen
                                    ' edge; for example, HN1LNG 500 with an offset of 150 gives
                                    ' 650.
                                    Dim haunchLen As Double = Math.Abs(FileFormat.SlabLayoutSettings.HN1LNG)
                                    ' CalcEdgeOffset reruns the edge offset with both outlines
                                    ' kept, to measure that gap.
                                    haunchLen += CalcEdgeOffset(targetKai, nodes, corners, edgeS, edgeE)
                                    Dim levelDiff As Double

                                    ' The solid is split only when HN1LNG is nonzero and the span
                                    ' is longer than haunchLen; otherwise the whole solid is
                                    ' tilted below without a split.
                                    If Not (Math.Abs(FileFormat.SlabLayoutSettings.HN1LNG) = 0 Or minLen <= haunchLen + 0.00001) Then
                                        row = 1
                                        Dim cols As Integer = UBound(solidX, 2)
                                        ' Row 1 and row 2 both start as copies of the original
                                        ' solid.
                                        Dim newX(row + 1, cols) As Double, newY(row + 1, cols) As Double, newZ(row + 1, cols) As Double

                                        For col As Integer = 0 To UBound(solidX, 2)
                                            newX(row, col) = solidX(row, col)
                                            newX(row + 1, col) = solidX(row, col)
                                            newY(row, col) = solidY(row, col)
                                            newY(row + 1, col) = solidY(row, col)
                                            newZ(row, col) = solidZ(row, col)
                                            newZ(row + 1, col) = solidZ(row, col)
                                        Next

                                        row = 1
                                        ' Row 1 becomes the base part: its far points a3, a4, b3
                                        ' and b4 are pulled to haunchLen from the base points.
                                        CoordTool.CalcMove3D(newX(row, a1), newY(row, a1), newZ(row, a1), newX(row, a1), newY(row, a1), newZ(row, a1), newX(row, a3), newY(row, a3), newZ(row, a3), haunchLen, newX(row, a3), newY(row, a3), newZ(row, a3))
                                        CoordTool.CalcMove3D(newX(row, a2), newY(row, a2), newZ(row, a2), newX(row, a2), newY(row, a2), newZ(row, a2), newX(row, a4), newY(row, a4), newZ(row, a4), haunchLen, newX(row, a4), newY(row, a4), newZ(row, a4))
                                        CoordTool.CalcMove3D(newX(row, b1), newY(row, b1), newZ(row, b1), newX(row, b1), newY(row, b1), newZ(row, b1), newX(row, b3), newY(row, b3), newZ(row, b3), haunchLen, newX(row, b3), newY(row, b3), newZ(row, b3))
                                        CoordTool.CalcMove3D(newX(row, b2), newY(row, b2), newZ(row, b2), newX(row, b2), newY(row, b2), newZ(row, b2), newX(row, b4), newY(row, b4), newZ(row, b4), haunchLen, newX(row, b4), newY(row, b4), newZ(row, b4))
                                        row = 2
                                        ' Row 2 becomes the rest: its base points a1, a2, b1 and
                                        ' b2 are pushed to the same haunchLen mark, so the two
                                        ' rows meet there.
                                        CoordTool.CalcMove3D(newX(row, a1), newY(row, a1), newZ(row, a1), newX(row, a1), newY(row, a1), newZ(row, a1), newX(row, a3), newY(row, a3), newZ(row, a3), haunchLen, newX(row, a1), newY(row, a1), newZ(row, a1))
                                        CoordTool.CalcMove3D(newX(row, a2), newY(row, a2), newZ(row, a2), newX(row, a2), newY(row, a2), newZ(row, a2), newX(row, a4), newY(row, a4), newZ(row, a4), haunchLen, newX(row, a2), newY(row, a2), newZ(row, a2))
                                        CoordTool.CalcMove3D(newX(row, b1), newY(row, b1), newZ(row, b1), newX(row, b1), newY(row, b1), newZ(row, b1), newX(row, b3), newY(row, b3), newZ(row, b3), haunchLen, newX(row, b1), newY(row, b1), newZ(row, b1))
                                        CoordTool.CalcMove3D(newX(row, b2), newY(row, b2), newZ(row, b2), newX(row, b2), newY(row, b2), newZ(row, b2), newX(row, b4), newY(row, b4), newZ(row, b4), haunchLen, newX(row, b2), newY(row, b2), newZ(row, b2))

                                        row = 2
                                        ' ReDim without Preserve clears the arrays, and the saved
                                        ' rows are written back in.
                                        ReDim solidX(row, cols)
                                        ReDim solidY(row, cols)
                                        ReDim solidZ(row, cols)
                                        For r1 As Integer = 1 To row
                                            For col As Integer = 0 To cols
                                                solidX(r1, col) = newX(r1, col)
                                                solidY(r1, col) = newY(r1, col)
                                                solidZ(r1, col) = newZ(r1, col)
                                            Next
                                        Next

                                        ' The finish solid is split at the same haunchLen, using
                                        ' the same indices.
                                        If uw > 0 Or dw > 0 Then
                                            row = 1
                                            cols = UBound(finishX, 2)
                                            Dim finNewX(row + 1, cols) As Double, finNewY(row + 1, cols) As Double, finNewZ(row + 1, cols) As Double

                                            For col As Integer = 0 To UBound(finishX, 2)
                                                finNewX(row, col) = finishX(row, col)
                                                finNewX(row + 1, col) = finishX(row, col)
                                                finNewY(row, col) = finishY(row, col)
                                                finNewY(row + 1, col) = finishY(row, col)
                                                finNewZ(row, col) = finishZ(row, col)
                                                finNewZ(row + 1, col) = finishZ(row, col)
                                            Next

                                            row = 1
                                            CoordTool.CalcMove3D(finNewX(row, a1), finNewY(row, a1), finNewZ(row, a1), finNewX(row, a1), finNewY(row, a1), finNewZ(row, a1), finNewX(row, a3), finNewY(row, a3), finNewZ(row, a3), haunchLen, finNewX(row, a3), finNewY(row, a3), finNewZ(row, a3))
                                            CoordTool.CalcMove3D(finNewX(row, a2), finNewY(row, a2), finNewZ(row, a2), finNewX(row, a2), finNewY(row, a2), finNewZ(row, a2), finNewX(row, a4), finNewY(row, a4), finNewZ(row, a4), haunchLen, finNewX(row, a4), finNewY(row, a4), finNewZ(row, a4))
                                            CoordTool.CalcMove3D(finNewX(row, b1), finNewY(row, b1), finNewZ(row, b1), finNewX(row, b1), finNewY(row, b1), finNewZ(row, b1), finNewX(row, b3), finNewY(row, b3), finNewZ(row, b3), haunchLen, finNewX(row, b3), finNewY(row, b3), finNewZ(row, b3))
                                            CoordTool.CalcMove3D(finNewX(row, b2), finNewY(row, b2), finNewZ(row, b2), finNewX(row, b2), finNewY(row, b2), finNewZ(row, b2), finNewX(row, b4), finNewY(row, b4), finNewZ(row, b4), haunchLen, finNewX(row, b4), finNewY(row, b4), finNewZ(row, b4))
                                            row = 2
                                            CoordTool.CalcMove3D(finNewX(row, a1), finNewY(row, a1), finNewZ(row, a1), finNewX(row, a1), finNewY(row, a1), finNewZ(row, a1), finNewX(row, a3), finNewY(row, a3), finNewZ(row, a3), haunchLen, finNewX(row, a1), finNewY(row, a1), finNewZ(row, a1))
                                            CoordTool.CalcMove3D(finNewX(row, a2), finNewY(row, a2), finNewZ(row, a2), finNewX(row, a2), finNewY(row, a2), finNewZ(row, a2), finNewX(row, a4), finNewY(row, a4), finNewZ(row, a4), haunchLen, finNewX(row, a2), finNewY(row, a2), finNewZ(row, a2))
                                            CoordTool.CalcMove3D(finNewX(row, b1), finNewY(row, b1), finNewZ(row, b1), finNewX(row, b1), finNewY(row, b1), finNewZ(row, b1), finNewX(row, b3), finNewY(row, b3), finNewZ(row, b3), haunchLen, finNewX(row, b1), finNewY(row, b1), finNewZ(row, b1))
                                            CoordTool.CalcMove3D(finNewX(row, b2), finNewY(row, b2), finNewZ(row, b2), finNewX(row, b2), finNewY(row, b2), finNewZ(row, b2), finNewX(row, b4), finNewY(row, b4), finNewZ(row, b4), haunchLen, finNewX(row, b2), finNewY(row, b2), finNewZ(row, b2))

                                            row = 2
                                            ReDim finishX(row, cols)
                                            ReDim finishY(row, cols)
                                            ReDim finishZ(row, cols)
                                            For r1 As Integer = 1 To row
                                                For col As Integer = 0 To cols
                                                    finishX(r1, col) = finNewX(r1, col)
                                                    finishY(r1, col) = finNewY(r1, col)
                                                    finishZ(r1, col) = finNewZ(r1, col)
                                                Next
                                            Next
                                        End If
                                    End If

                                    row = 1
                                    ' levelDiff is the depth difference, with its sign flipped for
                                    ' a negative HN1ATU. For example, ATU 150 with HN1ATU 250
                                    ' gives -100, and with -250 gives +100.
                                    levelDiff = FileFormat.SlabLayoutSettings.ATU - Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU)
                                    If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                                        levelDiff = -levelDiff
                                    End If
                                    ' Only a1 and a2 of row 1 move, so the base side of the first
                                    ' piece is tilted, whether or not a split happened.
                                    solidZ(row, a1) = solidZ(row, a1) + levelDiff
                                    solidZ(row, a2) = solidZ(row, a2) + levelDiff
                                    If uw > 0 Or dw > 0 Then
                                        finishZ(row, a1) = finishZ(row, a1) + levelDiff
                                        finishZ(row, a2) = finishZ(row, a2) + levelDiff
                                    End If
                                    ' A tilt without a split still counts as a haunch.
                                    result = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '通常スラブ
            If Not isCanti AndAlso UBound(solidX, 1) = 1 Then
                ' The plain variant also needs exactly one solid row; for a non-cantilever slab,
                ' the cantilever block above has not changed the arrays.
                row = 1
                If solidX(row, 0) = 8 AndAlso Math.Abs(FileFormat.SlabLayoutSettings.ATU) <> Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) AndAlso FileFormat.SlabLayoutSettings.HN1LNG <> 0 Then
                    ' A negative HN1ATU makes the bottom ring (1 to 4) the a ring, and a positive
                    ' one makes the top ring the a ring.
                    If FileFormat.SlabLayoutSettings.HN1ATU < 0 Then
                        a1 = 1 : a2 = 2 : a3 = 3 : a4 = 4 : b1 = 5 : b2 = 6 : b3 = 7 : b4 = 8
                    ElseIf FileFormat.SlabLayoutSettings.HN1ATU > 0 Then
                        a1 = 5 : a2 = 6 : a3 = 7 : a4 = 8 : b1 = 1 : b2 = 2 : b3 = 3 : b4 = 4
                    End If

                    ' Angles are rounded to three decimals, as Int(x*1000+0.5)/1000, before the
                    ' 90-degree checks; 89.99962 rounds to 90.
                    Dim scale As Double = 1000
                    Dim baseDeg As Double
                    Dim angle As Double

                    baseDeg = CoordTool.PointPointDegree(solidX(row, a1), solidY(row, a1), solidX(row, a2), solidY(row, a2))
                    ' Three corners of the a ring must each be right angles; the fourth then
                    ' follows in a quadrilateral.
                    angle = Int(Math.Abs(CoordTool.PointPointDegree(solidX(row, a4), solidY(row, a4), solidX(row, a1), solidY(row, a1)) - baseDeg) * scale + 0.5) / scale
                    If 89.99999 <= angle And angle <= 90.00001 Then
                        baseDeg = CoordTool.PointPointDegree(solidX(row, a2), solidY(row, a2), solidX(row, a3), solidY(row, a3))
                        angle = Int(Math.Abs(CoordTool.PointPointDegree(solidX(row, a1), solidY(row, a1), solidX(row, a2), solidY(row, a2)) - baseDeg) * scale + 0.5) / scale
                        If 89.99999 <= angle And angle <= 90.00001 Then
                            baseDeg = CoordTool.PointPointDegree(solidX(row, a3), solidY(row, a3), solidX(row, a4), solidY(row, a4))
                            angle = Int(Math.Abs(CoordTool.PointPointDegree(solidX(row, a2), solidY(row, a2), solidX(row, a3), solidY(row, a3)) - baseDeg) * scale + 0.5) / scale
                            If 89.99999 <= angle And angle <= 90.00001 Then
                                ' haunch is the inset distance from each side of the outer edge.
                                Dim haunch As Double = FileFormat.SlabLayoutSettings.HN1LNG
                                Dim len12 As Double = Math.Sqrt((solidX(row, a2) - solidX(row, a1)) ^ 2 + (solidY(row, a2) - solidY(row, a1)) ^ 2 + (solidZ(row, a2) - solidZ(row, a1)) ^ 2)
                                Dim len23 As Double = Math.Sqrt((solidX(row, a3) - solidX(row, a2)) ^ 2 + (solidY(row, a3) - solidY(row, a2)) ^ 2 + (solidZ(row, a3) - solidZ(row, a2)) ^ 2)
                                Dim len34 As Double = Math.Sqrt((solidX(row, a4) - solidX(row, a3)) ^ 2 + (solidY(row, a4) - solidY(row, a3)) ^ 2 + (solidZ(row, a4) - solidZ(row, a3)) ^ 2)
                                Dim len41 As Double = Math.Sqrt((solidX(row, a1) - solidX(row, a4)) ^ 2 + (solidY(row, a1) - solidY(row, a4)) ^ 2 + (solidZ(row, a1) - solidZ(row, a4)) ^ 2)
                                Dim move12 As Double, move23 As Double, move34 As Double, move41 As Double

                                ' A side of at most twice the inset is inset to just under half
                                ' its length, so opposite insets never meet. For example, side 800
                                ' with haunch 500 gives 399.95, and side 3000 gives 500.
                                If len12 <= haunch * 2 Then
                                    move12 = len12 / 2 - 0.05
                                Else
                                    move12 = haunch
                                End If
                                If len23 <= haunch * 2 Then
                                    move23 = len23 / 2 - 0.05
                                Else
                                    move23 = haunch
                                End If
                                If len34 <= haunch * 2 Then
                                    move34 = len34 / 2 - 0.05
                                Else
                                    move34 = haunch
                                End If
                                If len41 <= haunch * 2 Then
                                    move41 = len41 / 2 - 0.05
                                Else
                                    move41 = haunch
                                End If

                                Dim p1x As Double = 0, p1y As Double = 0, p1z As Double = 0
                                Dim p2x As Double = 0, p2y As Double = 0, p2z As Double = 0
                                Dim p3x As Double = 0, p3y As Double = 0, p3z As Double = 0
                                Dim p4x As Double = 0, p4y As Double = 0, p4z As Double = 0

                                ' p1 to p4 are the inner panel corners on the a ring: each corner
                                ' is moved first along its side, then along the adjacent side.
                                CoordTool.CalcMove3D(solidX(row, a1), solidY(row, a1), solidZ(row, a1), solidX(row, a1), solidY(row, a1), solidZ(row, a1), solidX(row, a2), solidY(row, a2), solidZ(row, a2), move12, p1x, p1y, p1z)
                                CoordTool.CalcMove3D(solidX(row, a2), solidY(row, a2), solidZ(row, a2), solidX(row, a2), solidY(row, a2), solidZ(row, a2), solidX(row, a1), solidY(row, a1), solidZ(row, a1), move12, p2x, p2y, p2z)
                                CoordTool.CalcMove3D(solidX(row, a3), solidY(row, a3), solidZ(row, a3), solidX(row, a3), solidY(row, a3), solidZ(row, a3), solidX(row, a4), solidY(row, a4), solidZ(row, a4), move34, p3x, p3y, p3z)
                                CoordTool.CalcMove3D(solidX(row, a4), solidY(row, a4), solidZ(row, a4), solidX(row, a4), solidY(row, a4), solidZ(row, a4), solidX(row, a3), solidY(row, a3), solidZ(row, a3), move34, p4x, p4y, p4z)
                                ' The second moves go along the sides 4-1 and 2-3 between the
                                ' already moved points.
                                CoordTool.CalcMove3D(p1x, p1y, p1z, p1x, p1y, p1z, p4x, p4y, p4z, move41, p1x, p1y, p1z)
                                CoordTool.CalcMove3D(p4x, p4y, p4z, p4x, p4y, p4z, p1x, p1y, p1z, move41, p4x, p4y, p4z)
                                CoordTool.CalcMove3D(p2x, p2y, p2z, p2x, p2y, p2z, p3x, p3y, p3z, move23, p2x, p2y, p2z)
                                CoordTool.CalcMove3D(p3x, p3y, p3z, p3x, p3y, p3z, p2x, p2y, p2z, move23, p3x, p3y, p3z)

                                Dim haunchDepth As Double = Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU)
                                Dim slabDepth As Double = Math.Abs(FileFormat.SlabLayoutSettings.ATU)

                                ' The b ring is moved to lie at the haunch depth |HN1ATU| from the
                                ' a ring, which sets the outer thickness of the border strips.
                                CoordTool.CalcMove3D(solidX(row, a1), solidY(row, a1), solidZ(row, a1), solidX(row, a1), solidY(row, a1), solidZ(row, a1), solidX(row, b1), solidY(row, b1), solidZ(row, b1), haunchDepth, solidX(row, b1), solidY(row, b1), solidZ(row, b1))
                                CoordTool.CalcMove3D(solidX(row, a2), solidY(row, a2), solidZ(row, a2), solidX(row, a2), solidY(row, a2), solidZ(row, a2), solidX(row, b2), solidY(row, b2), solidZ(row, b2), haunchDepth, solidX(row, b2), solidY(row, b2), solidZ(row, b2))
                                CoordTool.CalcMove3D(solidX(row, a3), solidY(row, a3), solidZ(row, a3), solidX(row, a3), solidY(row, a3), solidZ(row, a3), solidX(row, b3), solidY(row, b3), solidZ(row, b3), haunchDepth, solidX(row, b3), solidY(row, b3), solidZ(row, b3))
                                CoordTool.CalcMove3D(solidX(row, a4), solidY(row, a4), solidZ(row, a4), solidX(row, a4), solidY(row, a4), solidZ(row, a4), solidX(row, b4), solidY(row, b4), solidZ(row, b4), haunchDepth, solidX(row, b4), solidY(row, b4), solidZ(row, b4))

                                Dim q1x As Double = 0, q1y As Double = 0, q1z As Double = 0
                                Dim q2x As Double = 0, q2y As Double = 0, q2z As Double = 0
                                Dim q3x As Double = 0, q3y As Double = 0, q3z As Double = 0
                                Dim q4x As Double = 0, q4y As Double = 0, q4z As Double = 0

                                ' The inner panel's far ring q lies at the slab depth |ATU| from
                                ' p, along the same direction as the a-to-b pairs.
                                CoordTool.CalcMove3D(p1x, p1y, p1z, solidX(row, a1), solidY(row, a1), solidZ(row, a1), solidX(row, b1), solidY(row, b1), solidZ(row, b1), slabDepth, q1x, q1y, q1z)
                                CoordTool.CalcMove3D(p2x, p2y, p2z, solidX(row, a2), solidY(row, a2), solidZ(row, a2), solidX(row, b2), solidY(row, b2), solidZ(row, b2), slabDepth, q2x, q2y, q2z)
                                CoordTool.CalcMove3D(p3x, p3y, p3z, solidX(row, a3), solidY(row, a3), solidZ(row, a3), solidX(row, b3), solidY(row, b3), solidZ(row, b3), slabDepth, q3x, q3y, q3z)
                                CoordTool.CalcMove3D(p4x, p4y, p4z, solidX(row, a4), solidY(row, a4), solidZ(row, a4), solidX(row, b4), solidY(row, b4), solidZ(row, b4), slabDepth, q4x, q4y, q4z)

                                ' The outer points are saved before ReDim clears the arrays.
                                Dim o1x As Double = solidX(row, a1), o1y As Double = solidY(row, a1), o1z As Double = solidZ(row, a1)
                                Dim o2x As Double = solidX(row, a2), o2y As Double = solidY(row, a2), o2z As Double = solidZ(row, a2)
                                Dim o3x As Double = solidX(row, a3), o3y As Double = solidY(row, a3), o3z As Double = solidZ(row, a3)
                                Dim o4x As Double = solidX(row, a4), o4y As Double = solidY(row, a4), o4z As Double = solidZ(row, a4)
                                Dim u1x As Double = solidX(row, b1), u1y As Double = solidY(row, b1), u1z As Double = solidZ(row, b1)
                                Dim u2x As Double = solidX(row, b2), u2y As Double = solidY(row, b2), u2z As Double = solidZ(row, b2)
                                Dim u3x As Double = solidX(row, b3), u3y As Double = solidY(row, b3), u3z As Double = solidZ(row, b3)
                                Dim u4x As Double = solidX(row, b4), u4y As Double = solidY(row, b4), u4z As Double = solidZ(row, b4)

                                ' The result has five solids of eight points each: row 1 is the
                                ' centre panel, and rows 2 to 5 are the border strips along sides
                                ' 1-2, 2-3, 3-4 and 4-1.
                                ReDim solidX(5, 8)
                                ReDim solidY(5, 8)
                                ReDim solidZ(5, 8)

                                ' The centre panel is the inset rectangle p, with its far ring q
                                ' at slab depth.
                                solidX(row, 0) = 8
                                solidX(row, a1) = p1x : solidY(row, a1) = p1y : solidZ(row, a1) = p1z
                                solidX(row, a2) = p2x : solidY(row, a2) = p2y : solidZ(row, a2) = p2z
                                solidX(row, a3) = p3x : solidY(row, a3) = p3y : solidZ(row, a3) = p3z
                                solidX(row, a4) = p4x : solidY(row, a4) = p4y : solidZ(row, a4) = p4z
                                solidX(row, b1) = q1x : solidY(row, b1) = q1y : solidZ(row, b1) = q1z
                                solidX(row, b2) = q2x : solidY(row, b2) = q2y : solidZ(row, b2) = q2z
                                solidX(row, b3) = q3x : solidY(row, b3) = q3y : solidZ(row, b3) = q3z
                                solidX(row, b4) = q4x : solidY(row, b4) = q4y : solidZ(row, b4) = q4z

                                row = row + 1
                                ' The strip along side 1-2 runs from the outer corners o1 and o2
                                ' to the inset points p2 and p1.
                                solidX(row, 0) = 8
                                solidX(row, a1) = o1x : solidY(row, a1) = o1y : solidZ(row, a1) = o1z
                                solidX(row, a2) = o2x : solidY(row, a2) = o2y : solidZ(row, a2) = o2z
                                solidX(row, a3) = p2x : solidY(row, a3) = p2y : solidZ(row, a3) = p2z
                                solidX(row, a4) = p1x : solidY(row, a4) = p1y : solidZ(row, a4) = p1z
                                solidX(row, b1) = u1x : solidY(row, b1) = u1y : solidZ(row, b1) = u1z
                                solidX(row, b2) = u2x : solidY(row, b2) = u2y : solidZ(row, b2) = u2z
                                solidX(row, b3) = q2x : solidY(row, b3) = q2y : solidZ(row, b3) = q2z
                                solidX(row, b4) = q1x : solidY(row, b4) = q1y : solidZ(row, b4) = q1z

                                row = row + 1
                                ' The strip along side 2-3 runs from p2 through o2 and o3 to p3.
                                solidX(row, 0) = 8
                                solidX(row, a1) = p2x : solidY(row, a1) = p2y : solidZ(row, a1) = p2z
                                solidX(row, a2) = o2x : solidY(row, a2) = o2y : solidZ(row, a2) = o2z
                                solidX(row, a3) = o3x : solidY(row, a3) = o3y : solidZ(row, a3) = o3z
                                solidX(row, a4) = p3x : solidY(row, a4) = p3y : solidZ(row, a4) = p3z
                                solidX(row, b1) = q2x : solidY(row, b1) = q2y : solidZ(row, b1) = q2z
                                solidX(row, b2) = u2x : solidY(row, b2) = u2y : solidZ(row, b2) = u2z
                                solidX(row, b3) = u3x : solidY(row, b3) = u3y : solidZ(row, b3) = u3z
                                solidX(row, b4) = q3x : solidY(row, b4) = q3y : solidZ(row, b4) = q3z

                                row = row + 1
                                ' The strip along side 3-4 runs from p4 and p3 to o3 and o4.
                                solidX(row, 0) = 8
                                solidX(row, a1) = p4x : solidY(row, a1) = p4y : solidZ(row, a1) = p4z
                                solidX(row, a2) = p3x : solidY(row, a2) = p3y : solidZ(row, a2) = p3z
                                solidX(row, a3) = o3x : solidY(row, a3) = o3y : solidZ(row, a3) = o3z
                                solidX(row, a4) = o4x : solidY(row, a4) = o4y : solidZ(row, a4) = o4z
                                solidX(row, b1) = q4x : solidY(row, b1) = q4y : solidZ(row, b1) = q4z
                                solidX(row, b2) = q3x : solidY(row, b2) = q3y : solidZ(row, b2) = q3z
                                solidX(row, b3) = u3x : solidY(row, b3) = u3y : solidZ(row, b3) = u3z
                                solidX(row, b4) = u4x : solidY(row, b4) = u4y : solidZ(row, b4) = u4z

                                row = row + 1
                                ' The strip along side 4-1 runs from o1 through p1 and p4 to o4.
                                solidX(row, 0) = 8
                                solidX(row, a1) = o1x : solidY(row, a1) = o1y : solidZ(row, a1) = o1z
                                solidX(row, a2) = p1x : solidY(row, a2) = p1y : solidZ(row, a2) = p1z
                                solidX(row, a3) = p4x : solidY(row, a3) = p4y : solidZ(row, a3) = p4z
                                solidX(row, a4) = o4x : solidY(row, a4) = o4y : solidZ(row, a4) = o4z
                                solidX(row, b1) = u1x : solidY(row, b1) = u1y : solidZ(row, b1) = u1z
                                solidX(row, b2) = q1x : solidY(row, b2) = q1y : solidZ(row, b2) = q1z
                                solidX(row, b3) = q4x : solidY(row, b3) = q4y : solidZ(row, b3) = q4z
                                solidX(row, b4) = u4x : solidY(row, b4) = u4y : solidZ(row, b4) = u4z

                                ' With Osae "U", a negative HN1ATU and |HN1ATU| greater than ATU,
                                ' all five solids move by the difference, in the direction from
                                ' point k+4 toward point k. For example, ATU 150 with HN1ATU -250
                                ' moves them by 100.
                                If SCLib4.RemoveSpaces(FileFormat.SLABH.Level.Osae) = "U" And (FileFormat.SlabLayoutSettings.ATU < Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) And FileFormat.SlabLayoutSettings.HN1ATU < 0) Then
                                    Dim shift As Double = Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) - FileFormat.SlabLayoutSettings.ATU
                                    For sn As Integer = row - 4 To row
                                        For k As Integer = 1 To 4
                                            Dim ptAx As Double = solidX(sn, k), ptAy As Double = solidY(sn, k), ptAz As Double = solidZ(sn, k)
                                            Dim ptBx As Double = solidX(sn, k + 4), ptBy As Double = solidY(sn, k + 4), ptBz As Double = solidZ(sn, k + 4)
                                            ' The direction is taken from each pair's positions
                                            ' before either point moves, so both points of a pair
                                            ' move by the same vector.
                                            CoordTool.CalcMove3D(solidX(sn, k), solidY(sn, k), solidZ(sn, k), ptBx, ptBy, ptBz, ptAx, ptAy, ptAz, shift, solidX(sn, k), solidY(sn, k), solidZ(sn, k))
                                            CoordTool.CalcMove3D(solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4), ptBx, ptBy, ptBz, ptAx, ptAy, ptAz, shift, solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4))
                                        Next
                                    Next
                                ElseIf SCLib4.RemoveSpaces(FileFormat.SLABH.Level.Osae) = "D" And (FileFormat.SlabLayoutSettings.ATU < Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) And FileFormat.SlabLayoutSettings.HN1ATU > 0) Then
                                    ' With Osae "D" and a positive HN1ATU, the same shift goes the
                                    ' other way, from point k toward point k+4.
                                    Dim shift As Double = Math.Abs(FileFormat.SlabLayoutSettings.HN1ATU) - FileFormat.SlabLayoutSettings.ATU
                                    For sn As Integer = row - 4 To row
                                        For k As Integer = 1 To 4
                                            Dim ptAx As Double = solidX(sn, k), ptAy As Double = solidY(sn, k), ptAz As Double = solidZ(sn, k)
                                            Dim ptBx As Double = solidX(sn, k + 4), ptBy As Double = solidY(sn, k + 4), ptBz As Double = solidZ(sn, k + 4)
                                            CoordTool.CalcMove3D(solidX(sn, k), solidY(sn, k), solidZ(sn, k), ptAx, ptAy, ptAz, ptBx, ptBy, ptBz, shift, solidX(sn, k), solidY(sn, k), solidZ(sn, k))
                                            CoordTool.CalcMove3D(solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4), ptAx, ptAy, ptAz, ptBx, ptBy, ptBz, shift, solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4))
                                        Next
                                    Next
                                End If

                                ' Finish solids are rebuilt from the final body solids. Points 5
                                ' to 8 are pushed UW further along k to k+4, and points 1 to 4 are
                                ' pushed DW further the other way.
                                If uw > 0 Or dw > 0 Then
                                    ReDim finishX(5, 8)
                                    ReDim finishY(5, 8)
                                    ReDim finishZ(5, 8)
                                    For sn As Integer = 1 To 5
                                        finishX(sn, 0) = solidX(sn, 0)
                                        finishY(sn, 0) = solidY(sn, 0)
                                        finishZ(sn, 0) = solidZ(sn, 0)
                                        For k As Integer = 1 To 4
                                            ' Each finish top point lies UW beyond its body top
                                            ' point along the vertical pair.
                                            CoordTool.CalcMove3D(solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4), solidX(sn, k), solidY(sn, k), solidZ(sn, k), solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4), uw, finishX(sn, k + 4), finishY(sn, k + 4), finishZ(sn, k + 4))
                                        Next
                                        For k As Integer = 1 To 4
                                            ' Each finish bottom point lies DW beyond its body
                                            ' bottom point in the opposite direction.
                                            CoordTool.CalcMove3D(solidX(sn, k), solidY(sn, k), solidZ(sn, k), solidX(sn, k + 4), solidY(sn, k + 4), solidZ(sn, k + 4), solidX(sn, k), solidY(sn, k), solidZ(sn, k), dw, finishX(sn, k), finishY(sn, k), finishZ(sn, k))
                                        Next
                                    Next
                                End If

                                ' The five-solid result counts as a haunch, so the caller records
                                ' HN1ATU.
                                result = True
                            End If
                        End If
                    End If
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' 指定辺の外形線のずれ量を求める
        ''' </summary>
        Private Shared Function CalcEdgeOffset(ByVal targetKai As Integer, ByVal nodes() As FileFormat.KEINODExStructure, ByVal corners() As CoordTool.Point3D,
                                               ByVal edgeS As Integer, ByVal edgeE As Integer) As Double

            ' Measures how far the shifted outline lies from the axis outline on one edge. The
            ' axis line through edgeS and edgeE on the lower outline is compared with the midpoint
            ' of the same edge on the upper outline. For example, a member 300 wide gives 150.
            ' Without a matched member both outlines equal the corners and the result is 0.
            Dim result As Double = 0
            Dim lowerLine(UBound(corners, 1)) As CoordTool.Point3D
            Dim upperLine(UBound(corners, 1)) As CoordTool.Point3D

            For l As Integer = 1 To UBound(lowerLine, 1)
                lowerLine(l) = New CoordTool.Point3D(corners(l))
            Next

            For n As Integer = 1 To UBound(upperLine, 1)
                upperLine(n) = New CoordTool.Point3D(corners(n))
            Next

            ' keepUpper True keeps upperLine as the shifted lines instead of a copy of lowerLine.
            CalcEdgeOffsetOutlines(targetKai, nodes, corners, lowerLine, upperLine, True)

            ' Edge numbers beyond the corner count return 0.
            If edgeS <= UBound(corners, 1) And edgeE <= UBound(corners, 1) Then
                ' The distance is taken from the upper midpoint to the lower line and made
                ' positive with Abs.
                Dim mid As CoordTool.Point2D = New CoordTool.Point2D((upperLine(edgeS).x + upperLine(edgeE).x) / 2, (upperLine(edgeS).y + upperLine(edgeE).y) / 2)
                result = Math.Abs(CoordTool.LinePointDist(New CoordTool.Line2D(lowerLine(edgeS).x, lowerLine(edgeS).y, lowerLine(edgeE).x, lowerLine(edgeE).y), mid))
            End If

            Return result

        End Function

        ''' <summary>
        ''' 外形線が重なる角点を除外する
        ''' </summary>
        Private Shared Sub RemoveDuplicateCorners(ByRef nodes() As FileFormat.KEINODExStructure, ByRef corners() As CoordTool.Point3D,
                                                  ByRef lowerLine() As CoordTool.Point3D, ByRef upperLine() As CoordTool.Point3D)

            ' Removes corners whose outline points coincide with the next corner's, within 1e-5 in
            ' x and y, in either the lower or the upper outline. The next corner is dropped, and
            ' the survivors of all four arrays are compacted together so their indices stay
            ' aligned. For example, lower points A, A, B, C keep A, B, C.
            Dim skip(UBound(nodes, 1)) As Boolean
            Dim newNodes(UBound(nodes, 1)) As FileFormat.KEINODExStructure
            Dim newCorners(UBound(corners, 1)) As CoordTool.Point3D
            Dim newLower(UBound(lowerLine, 1)) As CoordTool.Point3D
            Dim newUpper(UBound(upperLine, 1)) As CoordTool.Point3D
            Dim cur As Integer, nxt As Integer
            Dim num As Integer = 0

            ' Corner p is compared with the one after it, wrapping to corner 1.
            For p As Integer = 1 To UBound(nodes, 1)
                cur = p
                nxt = cur + 1
                If nxt > UBound(nodes, 1) Then nxt = 1

                Dim same As Boolean = False
                ' A match on either outline is enough to drop the next corner.
                If Math.Abs(lowerLine(cur).x - lowerLine(nxt).x) < 0.00001 AndAlso Math.Abs(lowerLine(cur).y - lowerLine(nxt).y) < 0.00001 Then
                    same = True
                End If
                If Math.Abs(upperLine(cur).x - upperLine(nxt).x) < 0.00001 AndAlso Math.Abs(upperLine(cur).y - upperLine(nxt).y) < 0.00001 Then
                    same = True
                End If

                If same Then
                    ' The wrap pair (last corner, first corner) never causes a drop, so the first
                    ' corner always survives.
                    If cur = UBound(nodes, 1) Then
                        Continue For
                    End If
                    ' Marking the next corner makes the check on the following pass skip it.
                    skip(nxt) = True
                End If

                ' Unmarked corners are copied in order into the new arrays.
                If Not skip(cur) Then
                    num = num + 1
                    newNodes(num) = nodes(cur).Clone()
                    newCorners(num) = New CoordTool.Point3D(corners(cur))
                    newLower(num) = New CoordTool.Point3D(lowerLine(cur))
                    newUpper(num) = New CoordTool.Point3D(upperLine(cur))
                End If
            Next

            ' The arrays are rewritten and shrunk only when something was dropped; otherwise they
            ' are left exactly as passed.
            If num < UBound(nodes, 1) Then
                For s As Integer = 1 To num
                    nodes(s) = newNodes(s).Clone()
                    corners(s) = New CoordTool.Point3D(newCorners(s))
                    lowerLine(s) = New CoordTool.Point3D(newLower(s))
                    upperLine(s) = New CoordTool.Point3D(newUpper(s))
                Next
                ReDim Preserve nodes(num)
                ReDim Preserve corners(num)
                ReDim Preserve lowerLine(num)
                ReDim Preserve upperLine(num)
            End If

        End Sub

    End Class

End Namespace
