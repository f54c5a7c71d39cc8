' Moves one vertex of a building outline, and the vertex after it, onto a side face of another
' solid that the vertex is connected to, when that vertex's AutoFlag is 1. It reads state it does
' not own: WebWallHatch.Point, AllData.PolygonArray and the connects array. From these it builds
' four parallel 1-based lists of candidate faces (plane, bounding box, record id and reach), then
' keeps the face whose crossing with the search ray lies closest to Heimen. RhasID solids give
' four side faces; RharID, RharFs, RkobID, RkobFs, RkabID and SlabID records give two opposite
' faces each. The new positions are written back through outlinePoints, each hit is logged by
' appending to hitRecs and hitPointIds, and the return value is the distance from FlagPoi to the
' chosen crossing, or 0 when nothing is chosen.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports System.Data.SQLite
Imports GarroLor.Poly3D

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder

    ''' <summary>
    ''' Snaps vertex pointId of the ring onto the nearest face of a connected solid. It gathers faces from
    ''' every solid connected to pointId, casts a ray from FlagPoi through Heimen to pick the nearest face
    ''' in reach, then moves the vertex and the one after it in outlinePoints onto that plane. floorFrom, floorTo and normal are
    ''' not read.
    ''' </summary>
    Private Shared Function ProjectRingToSurface(ByVal floorFrom As Integer,
                            ByVal floorTo As Integer,
                            ByVal points As Point3D(),
                           ByVal normal As Vector3D,
                           ByVal pointId As Integer,
                           ByVal startPoint As Point3D,
                           ByVal endPoint As Point3D,
                           ByVal connects() As Polygon3DArrayxStructure.Polygon3DConnect,
           ByRef outlinePoints() As Point3D,
           ByRef hitRecs() As Integer,
           ByRef hitPointIds() As Integer) As Double

        'ポイントオートフラグが１の場合・新ロジック
        '第一引数　変更する建物ＢＵＩ 
        '第二引数　変更する建物dg
        '第三引数　変更する建物多角形頂点、（合計で無い）
        '第四引数　変更する建物ポイントベクトル
        '第五引数  変更する建物新具番号
        '第六引数  変更する建物のポイント点
        '第七引数  オートフラグがオンになっている位置の点 
        '第八引数　配置している建物以外の建物多角形データ
        '第九引数　　配置している建物以外の建物多角形データを参照して求めた位置

        Dim PlaneSumKaku As Double = 0

        ''ポイントオートフラグが１の場合・新ロジック

        If WebWallHatch.Point(pointId).AutoFlag = 1 Then

            ' Copies of the first two ring vertices, used only to compute WVector, so points must
            ' hold at least two entries before this point is reached.
            Dim IkitaiSC As Point3D
            Dim IkitaiEC As Point3D
            IkitaiSC = New Point3D(points(0))
            IkitaiEC = New Point3D(points(1))


            Dim FlagPoi As Point3D
            ' FlagPoi is the midpoint of startPoint and endPoint. The line from it through Heimen is the search
            ' ray used for every face.
            FlagPoi = New Point3D((startPoint.x + endPoint.x) / 2, (startPoint.y + endPoint.y) / 2, (startPoint.z + endPoint.z) / 2)

            Dim Tatekakuwaku() As Point3D
            ' Tatekakuwaku is a 1-based copy of points. With 4 vertices it has slots 0 to 4; slot 0 is
            ' left Nothing and slot n holds points(n - 1).
            ReDim Tatekakuwaku(UBound(points) + 1)

            For Number = 1 To UBound(points) + 1
                Tatekakuwaku(Number) = New Point3D(points(Number - 1))
            Next

            '平面
            Dim Heimen As Point3D
            ' Heimen is the second point of the search ray, with FlagPoi as the first, and is also
            ' the reference point when choosing between faces: the crossing closest to Heimen
            ' wins.
            Heimen = CalcSub.FindEdgeIntersection(pointId, FlagPoi, Tatekakuwaku)


            ' Slot 0 is left as 0 and never read, so UBound(HaInum) equals the number of matching
            ' connections found, and a value of 0 means no connected solid exists.
            Dim HaInum(0) As Integer '検索建物

            ' The loop starts at 1, so connects(0) is never read.
            For Number = 1 To UBound(connects)
                ' The stored value is the HaiRec of the record that ConnectHaiRec points at, not
                ' ConnectHaiRec itself. Two connections that lead to the same HaiRec add it twice,
                ' and its faces are then tested twice, which cannot change the chosen face because
                ' ties keep the first one.
                If connects(Number).BUI = pointId Then
                    ReDim Preserve HaInum(UBound(HaInum) + 1)
                    HaInum(UBound(HaInum)) = AllData.PolygonArray(connects(Number).ConnectHaiRec).HaiRec
                End If
            Next

            ' With no connected record, nothing below runs and the method returns 0 with
            ' outlinePoints, hitRecs and hitPointIds untouched.
            If UBound(HaInum) > 0 Then
                '最短距離で格納
                Dim Ne As Double = Double.MaxValue
                ' WVector is the direction from points(0) to points(1) in the x-y plane. It is only used
                ' when rotating chimney corners.
                Dim WVector As Double = PointPointDegree360(IkitaiSC.x, IkitaiSC.y, IkitaiEC.x, IkitaiEC.y)
                ' Piid stays 0 until a face passes every test in the search loop, and the snap
                ' step runs only when it has become positive.
                Dim Piid As Integer = 0 '建物id
                Dim Polygon3D As New Plane3D
                Dim KobetuHaba As Double = 0

                ' These four arrays are grown together, once per face, and slot 0 of each is
                ' unused, so index kb refers to the same face in all four. Any new face kind must
                ' append to all four, or the search loop will pair a plane with the wrong box or
                ' reach.
                Dim PolyPlaneGon(0) As Plane3D
                Dim BoundingBox3DGon(0) As BoundingBox3D
                Dim HaIid(0) As Integer '建物id
                Dim HaiSaki(0) As Double '建物先端までの長さ

                For Number = 1 To UBound(HaInum)
                    ' The returned value is used directly as an index into AllData.PolygonArray,
                    ' so the search must always yield a valid index for every id in HaInum.
                    Dim HaiPofcount = SetDataClass.SearchPolyData({0, 2302, 2602, 2402, 2502, 2702}, HaInum(Number), AllData.PolygonArray)
                    ' The bound check makes sure a following record exists before it is read.
                    If HaiPofcount + 1 <= UBound(AllData.PolygonArray) Then
                        Select Case (AllData.PolygonArray(HaiPofcount).LineID)
                            Case CadLineID.RharID
                                ' When the record found is RharID (or RkobID) and the very next
                                ' record is RharFs (or RkobFs) with the same HaiRec, the next
                                ' record is used instead, so its solids are the ones turned into
                                ' faces.
                                If AllData.PolygonArray(HaiPofcount + 1).LineID = CadLineID.RharFs _
                                AndAlso AllData.PolygonArray(HaiPofcount + 1).HaiRec = AllData.PolygonArray(HaiPofcount).HaiRec Then
                                    HaiPofcount = HaiPofcount + 1
                                End If
                            Case CadLineID.RkobID
                                If AllData.PolygonArray(HaiPofcount + 1).LineID = CadLineID.RkobFs _
                                AndAlso AllData.PolygonArray(HaiPofcount + 1).HaiRec = AllData.PolygonArray(HaiPofcount).HaiRec Then
                                    HaiPofcount = HaiPofcount + 1
                                End If
                        End Select
                    End If

                    ' Solids are numbered from 1. A solid whose PointNot is True is skipped and
                    ' adds no faces.
                    For Sd As Integer = 1 To AllData.PolygonArray(HaiPofcount).SolidNum
                        If AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNot = False Then
                            Select Case (AllData.PolygonArray(HaiPofcount).LineID)
                                Case CadLineID.RhasID
                                    'ソリッド１出力
                                    Dim SolidPoint(8) As Point3D

                                    ' A PointNum of -1 marks a solid given by two centre points,
                                    ' Points(1) and Points(2), and a half width held in PointFlag,
                                    ' rather than by eight corners.
                                    If AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum = -1 Then
                                        '煙突の場合

                                        Dim Qw As Double = AllData.PolygonArray(HaiPofcount).Solids(Sd).PointFlag
                                        Dim Ec As New Point3D(AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).x, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).y, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).z)


                                        Dim Ez As New Point3D(AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).x, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).y, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).z)

                                        ' Corners 1 to 4 form a square around Ec in the x-y plane
                                        ' and corners 5 to 8 the same square around Ez, in the
                                        ' same order. With Ec at (0, 0, 0) and Qw = 0.5, corners 1
                                        ' to 4 are (-0.5, -0.5, 0), (0.5, -0.5, 0), (0.5, 0.5, 0)
                                        ' and (-0.5, 0.5, 0).
                                        SolidPoint(1) = New Point3D(Ec.x - Qw, Ec.y - Qw, Ec.z)
                                        SolidPoint(2) = New Point3D(Ec.x + Qw, Ec.y - Qw, Ec.z)
                                        SolidPoint(3) = New Point3D(Ec.x + Qw, Ec.y + Qw, Ec.z)
                                        SolidPoint(4) = New Point3D(Ec.x - Qw, Ec.y + Qw, Ec.z)

                                        SolidPoint(5) = New Point3D(Ez.x - Qw, Ez.y - Qw, Ez.z)
                                        SolidPoint(6) = New Point3D(Ez.x + Qw, Ez.y - Qw, Ez.z)
                                        SolidPoint(7) = New Point3D(Ez.x + Qw, Ez.y + Qw, Ez.z)
                                        SolidPoint(8) = New Point3D(Ez.x - Qw, Ez.y + Qw, Ez.z)

                                        ' Each corner is passed to AxisRotate with the axis from
                                        ' Ec to Ez and the angle WVector, and the output point
                                        ' replaces that corner, so the square follows the
                                        ' direction of the first ring edge.
                                        For soind As Integer = 1 To 8
                                            Dim SolidSpPoint As New Point3D(SolidPoint(soind))
                                            AxisRotate(SolidPoint(soind), Ec, Ez, WVector, SolidSpPoint)
                                            SolidPoint(soind) = SolidSpPoint
                                        Next
                                    Else
                                        ' Solids other than the centre-point kind must carry at
                                        ' least eight points, with 1 to 4 as one ring and 5 to 8
                                        ' as the other in matching order, because the face tables
                                        ' below assume that layout.
                                        For soind As Integer = 1 To 8
                                            SolidPoint(soind) = New Point3D( _
                            AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).x, _
                            AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).y, _
                            AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).z)
                                        Next
                                    End If


                                    Dim ABCF As Integer '多角形
                                    Dim ABCM As Integer '多角形
                                    Dim ABCW As Integer '多角形
                                    Dim ABCX As Integer '多角形
                                    Dim ABCY As Integer '多角形
                                    Dim ABCN As Integer '多角形
                                    Dim ABCO As Integer '多角形
                                    Dim ABCV As Integer '多角形
                                    ' Each pass names one side face (ABCF, ABCM, ABCW, ABCX) and
                                    ' the opposite corner for each of its corners (ABCY, ABCN,
                                    ' ABCO, ABCV). Pass 1 is face 1-2-6-5 against 4-3-7-8; pass 2
                                    ' is face 2-3-7-6 against 1-4-8-5, and so on around the box.
                                    For ABCind As Integer = 1 To 4 '４面文ループ
                                        Select Case (ABCind)
                                            Case 1
                                                ABCF = 1
                                                ABCM = 2
                                                ABCW = 6
                                                ABCX = 5
                                                ABCY = 4
                                                ABCN = 3
                                                ABCO = 7
                                                ABCV = 8
                                            Case 2
                                                ABCF = 2
                                                ABCM = 3
                                                ABCW = 7
                                                ABCX = 6
                                                ABCY = 1
                                                ABCN = 4
                                                ABCO = 8
                                                ABCV = 5
                                            Case 3
                                                ABCF = 3
                                                ABCM = 4
                                                ABCW = 8
                                                ABCX = 7
                                                ABCY = 2
                                                ABCN = 1
                                                ABCO = 5
                                                ABCV = 6

                                            Case 4
                                                ABCF = 4
                                                ABCM = 1
                                                ABCW = 5
                                                ABCX = 8
                                                ABCY = 3
                                                ABCN = 2
                                                ABCO = 6
                                                ABCV = 7

                                        End Select

                                        ' A fresh bounding box is grown from the four face corners
                                        ' only. The search loop compares the ray's crossing point
                                        ' against this box, not against the face outline itself.
                                        ReDim Preserve BoundingBox3DGon(UBound(BoundingBox3DGon) + 1)
                                        BoundingBox3DGon(UBound(BoundingBox3DGon)) = New BoundingBox3D
                                        MinMax3D(SolidPoint(ABCF), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))
                                        MinMax3D(SolidPoint(ABCM), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))
                                        MinMax3D(SolidPoint(ABCW), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))
                                        MinMax3D(SolidPoint(ABCX), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))

                                        ReDim Preserve PolyPlaneGon(UBound(PolyPlaneGon) + 1)
                                        ' The plane is defined by the first three face corners;
                                        ' the fourth corner affects only the bounding box.
                                        PolyPlaneGon(UBound(PolyPlaneGon)) = New Plane3D(SolidPoint(ABCF), SolidPoint(ABCM), SolidPoint(ABCW))

                                        ReDim Preserve HaIid(UBound(HaIid) + 1)
                                        HaIid(UBound(HaIid)) = HaInum(Number)

                                        ReDim Preserve HaiSaki(UBound(HaiSaki) + 1)

                                        Dim kobsp1 As Double = 0
                                        Dim kobsp2 As Double = 0
                                        ' The reach of a face is the longest of the four
                                        ' corner-to-opposite-corner distances, which is the depth
                                        ' of the box measured through that face. For a box 2 deep
                                        ' with matching corners, each of the four distances is 2,
                                        ' so HaiSaki is 2.
                                        kobsp2 = PointPointDist3D(SolidPoint(ABCF), SolidPoint(ABCY))
                                        If kobsp1 < kobsp2 Then
                                            kobsp1 = kobsp2
                                        End If
                                        kobsp2 = PointPointDist3D(SolidPoint(ABCM), SolidPoint(ABCN))
                                        If kobsp1 < kobsp2 Then
                                            kobsp1 = kobsp2
                                        End If
                                        kobsp2 = PointPointDist3D(SolidPoint(ABCW), SolidPoint(ABCO))
                                        If kobsp1 < kobsp2 Then
                                            kobsp1 = kobsp2
                                        End If
                                        kobsp2 = PointPointDist3D(SolidPoint(ABCX), SolidPoint(ABCV))
                                        If kobsp1 < kobsp2 Then
                                            kobsp1 = kobsp2
                                        End If

                                        HaiSaki(UBound(HaiSaki)) = kobsp1
                                    Next


                                ' Records of these four kinds give only two faces, front and back,
                                ' and their reach is widened by KobHaba.
                                Case CadLineID.RharID, CadLineID.RharFs, CadLineID.RkobID, CadLineID.RkobFs
                                    'ソリッド２出力
                                    Dim savemini As Double = 0
                                    Dim savemaxi As Double = 0
                                    Dim savemin As Double = 0
                                    Dim savemax As Double = 0
                                    Dim HaiSaki2 As Double = 0 '建物先端までの長さ

                                    ' For a HaiFile that is neither name, HaiSaki2 stays 0, so
                                    ' KobHaba is 0 and the reach is the depth alone.
                                    Select Case (AllData.PolygonArray(HaiPofcount).HaiFile)
                                        Case "GGGHAI"
                                            'gg範囲
                                            GirderGroupHatch = CalcSub.GetGGGHaiByGid(AllData.PolygonArray(HaiPofcount).HaiRec)

                                            savemin = 0
                                            savemax = 0
                                            HaiSaki2 = (GirderGroupHatch.OffsetRC.SZ + GirderGroupHatch.OffsetRC.EZ) / 2
                                        Case "KOBAHAI"
                                            'kobah範囲
                                            KobanHatch = CalcSub.GetKOBAhaiByGid(AllData.PolygonArray(HaiPofcount).HaiRec)

                                            savemin = 0
                                            savemax = 0
                                            HaiSaki2 = (KobanHatch.OffsetRC.SZ + KobanHatch.OffsetRC.EZ) / 2
                                    End Select
                                    ' With both other coordinates 0, KobHaba is the absolute value
                                    ' of HaiSaki2. With OffsetRC.SZ = 100 and EZ = 300, HaiSaki2
                                    ' is 200 and KobHaba is 200; with -100 and -300, KobHaba is
                                    ' still 200.
                                    Dim KobHaba As Double = PointPointDist3D(0.0, 0.0, 0.0, savemin, savemax, HaiSaki2)
                                    '建物具間を足す

                                    'データ出力
                                    Dim SolidPoint() As Point3D
                                    If AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum = -1 Then
                                        '煙突の場合

                                        ReDim SolidPoint(8)

                                        Dim Qw As Double = AllData.PolygonArray(HaiPofcount).Solids(Sd).PointFlag
                                        Dim Ec As New Point3D(AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).x, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).y, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(1).z)


                                        Dim Ez As New Point3D(AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).x, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).y, _
                                 AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(2).z)

                                        ' SolidPoint is sized to nine slots here, and
                                        ' SetCylinderBox receives it along with the two centres
                                        ' and the half width. Slots 1 to 8 are then read through
                                        ' the face tables below.
                                        CalcSub.SetCylinderBox(Ec, Ez, Qw, SolidPoint)
                                    Else
                                        ' When the points are copied, PointNum must be at least 8,
                                        ' because the face tables index up to corner 8.
                                        ReDim SolidPoint(AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum)

                                        For soind As Integer = 1 To AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum
                                            SolidPoint(soind) = New Point3D( _
                             AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).x, _
                             AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).y, _
                             AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).z)
                                        Next

                                    End If

                                    ' Side 1 is face 1-2-6-5 paired with 4-3-7-8, and side 2 swaps
                                    ' the two, so both faces share the same reach.
                                    For side As Integer = 1 To 2
                                        Dim BOOOK(4) As Integer
                                        Dim BOOOKK(4) As Integer
                                        If side = 1 Then
                                            BOOOK(1) = 1
                                            BOOOK(2) = 2
                                            BOOOK(3) = 6
                                            BOOOK(4) = 5
                                            BOOOKK(1) = 4
                                            BOOOKK(2) = 3
                                            BOOOKK(3) = 7
                                            BOOOKK(4) = 8
                                        Else
                                            BOOOK(1) = 4
                                            BOOOK(2) = 3
                                            BOOOK(3) = 7
                                            BOOOK(4) = 8
                                            BOOOKK(1) = 1
                                            BOOOKK(2) = 2
                                            BOOOKK(3) = 6
                                            BOOOKK(4) = 5
                                        End If

                                        ReDim Preserve BoundingBox3DGon(UBound(BoundingBox3DGon) + 1)
                                        BoundingBox3DGon(UBound(BoundingBox3DGon)) = New BoundingBox3D
                                        For ABCind As Integer = 1 To 4 '４面文ループ
                                            MinMax3D(SolidPoint(BOOOK(ABCind)), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))
                                        Next

                                        ReDim Preserve PolyPlaneGon(UBound(PolyPlaneGon) + 1)
                                        PolyPlaneGon(UBound(PolyPlaneGon)) = New Plane3D(SolidPoint(BOOOK(1)), SolidPoint(BOOOK(2)), SolidPoint(BOOOK(3)))

                                        ReDim Preserve HaIid(UBound(HaIid) + 1)
                                        HaIid(UBound(HaIid)) = HaInum(Number)

                                        ReDim Preserve HaiSaki(UBound(HaiSaki) + 1)

                                        Dim kobsp1 As Double = 0
                                        Dim kobsp2 As Double = 0
                                        For ABCind As Integer = 1 To 4 '４面文ループ
                                            kobsp2 = PointPointDist3D(SolidPoint(BOOOK(ABCind)), SolidPoint(BOOOKK(ABCind)))
                                            If kobsp1 < kobsp2 Then
                                                kobsp1 = kobsp2
                                            End If
                                        Next
                                        ' The face's reach is its depth plus KobHaba. With a depth
                                        ' of 50 and KobHaba of 200, a crossing up to 250 plus
                                        ' Tolerance away from FlagPoi is still accepted.
                                        HaiSaki(UBound(HaiSaki)) = kobsp1 + KobHaba

                                    Next

                                ' The point list is split in half. The first half forms one face,
                                ' the second half the opposite face, and the point at the same
                                ' position in the other half is its partner.
                                Case CadLineID.RkabID, CadLineID.SlabID
                                    '円柱
                                    Dim SolidPoint(AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum) As Point3D

                                    For soind As Integer = 1 To AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum
                                        SolidPoint(soind) = New Point3D( _
                        AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).x, _
                        AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).y, _
                        AllData.PolygonArray(HaiPofcount).Solids(Sd).Points(soind).z)
                                    Next
                                    For side As Integer = 1 To 2
                                        ' Integer division drops an odd last point: with PointNum
                                        ' = 9, HalfNum is 4 and point 9 is never used; with
                                        ' PointNum = 8, side 1 pairs 1, 2, 3, 4 with 5, 6, 7, 8.
                                        Dim HalfNum As Integer = AllData.PolygonArray(HaiPofcount).Solids(Sd).PointNum \ 2
                                        Dim BOOOK(HalfNum) As Integer
                                        Dim BOOOKK(HalfNum) As Integer

                                        If side = 1 Then
                                            For as2 As Integer = 1 To HalfNum
                                                BOOOK(as2) = as2
                                                BOOOKK(as2) = as2 + HalfNum
                                            Next
                                        Else
                                            For as2 As Integer = 1 To HalfNum
                                                BOOOK(as2) = as2 + HalfNum
                                                BOOOKK(as2) = as2
                                            Next

                                        End If

                                        ReDim Preserve BoundingBox3DGon(UBound(BoundingBox3DGon) + 1)
                                        BoundingBox3DGon(UBound(BoundingBox3DGon)) = New BoundingBox3D
                                        For ABCind As Integer = 1 To UBound(BOOOK)
                                            MinMax3D(SolidPoint(BOOOK(ABCind)), 0, BoundingBox3DGon(UBound(BoundingBox3DGon)))
                                        Next

                                        ReDim Preserve PolyPlaneGon(UBound(PolyPlaneGon) + 1)
                                        ' The plane needs BOOOK(3), so HalfNum must be at least 3,
                                        ' meaning at least six points.
                                        PolyPlaneGon(UBound(PolyPlaneGon)) = New Plane3D(SolidPoint(BOOOK(1)), SolidPoint(BOOOK(2)), SolidPoint(BOOOK(3)))

                                        ReDim Preserve HaIid(UBound(HaIid) + 1)
                                        HaIid(UBound(HaIid)) = HaInum(Number)

                                        ReDim Preserve HaiSaki(UBound(HaiSaki) + 1)

                                        Dim kobsp1 As Double
                                        Dim kobsp2 As Double
                                        kobsp1 = 0
                                        For ABCind As Integer = 1 To UBound(BOOOK)
                                            kobsp2 = PointPointDist3D(SolidPoint(BOOOK(ABCind)), SolidPoint(BOOOKK(ABCind)))
                                            If kobsp1 < kobsp2 Then
                                                kobsp1 = kobsp2
                                            End If
                                        Next
                                        ' The reach here is the depth only; unlike the two-face
                                        ' case above, no KobHaba is added.
                                        HaiSaki(UBound(HaiSaki)) = kobsp1
                                    Next


                            End Select

                        End If
                    Next

                Next
                '面積１
                For kb As Integer = 1 To UBound(PolyPlaneGon)
                    ' Each collected face is tested against the ray from FlagPoi through Heimen.
                    ' Kp1 receives the crossing point.
                    Dim Kp1 As New Point3D
                    ' The box test is widened by 1 on every side. A face parallel to an axis has a
                    ' box of zero thickness along that axis, so without this margin a crossing
                    ' point with a small rounding error would fail.
                    Dim Sensai As Double = 1
                    ' A result of -1 is treated as no crossing, and that face is skipped.
                    If CalcCrossLinePlane(FlagPoi, Heimen, PolyPlaneGon(kb), Kp1) <> -1 Then

                        ' With Xmin = 10 and Xmax = 20, a crossing at x = 9.5 passes and one at x
                        ' = 8.9 fails; the same test applies on y and z.
                        If (BoundingBox3DGon(kb).Xmin - Sensai <= Kp1.x And _
                                Kp1.x <= BoundingBox3DGon(kb).Xmax + Sensai) Then
                            If (BoundingBox3DGon(kb).Ymin - Sensai <= Kp1.y And _
                                    Kp1.y <= BoundingBox3DGon(kb).Ymax + Sensai) Then
                                If (BoundingBox3DGon(kb).Zmin - Sensai <= Kp1.z And _
                                        Kp1.z <= BoundingBox3DGon(kb).Zmax + Sensai) Then
                                    '判定終わり
                                    Dim distpoint As Double = 0
                                    distpoint = PointPointDist3D(FlagPoi, Kp1)
                                    ' The crossing must lie within the face's reach of FlagPoi,
                                    ' measured along the ray. With HaiSaki = 2, a crossing 2.5
                                    ' away is rejected unless Tolerance is at least 0.5.
                                    If distpoint <= CalcSub.Tolerance + HaiSaki(kb) Then
                                        distpoint = PointPointDist3D(Heimen, Kp1)
                                        ' Among accepted faces, the one whose crossing is nearest
                                        ' Heimen wins. Because the comparison is strict, on a tie
                                        ' the face seen first is kept.
                                        If Ne > distpoint Then
                                            '建物ｎｅｗから建物交点までの距離
                                            '今までの物より小さい場合
                                            '格納
                                            Ne = distpoint
                                            Piid = HaIid(kb)
                                            ' A clone is stored, so the plane later used for
                                            ' snapping is detached from the entry in PolyPlaneGon.
                                            Polygon3D = PolyPlaneGon(kb).Clone
                                            KobetuHaba = HaiSaki(kb)

                                            ' This distance becomes the return value. It is set as
                                            ' soon as a face is chosen, even if neither vertex is
                                            ' moved later.
                                            PlaneSumKaku = PointPointDist3D(FlagPoi, Kp1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next


                ' A hit is recognised only by a positive record id, so a face whose HaiRec is 0 or
                ' negative can never be chosen, even if it passes every test.
                If Piid > 0 Then
                    '建物IDが更新されているので平面上に計算
                    '法線作成
                    ReDim Preserve hitRecs(UBound(hitRecs) + 1) '移動元建物id
                    ' hitRecs and hitPointIds must already be allocated arrays, because UBound is
                    ' read before growing them. Each hit appends one entry to each, which keeps
                    ' the two lists parallel.
                    hitRecs(UBound(hitRecs)) = Piid

                    ReDim Preserve hitPointIds(UBound(hitPointIds) + 1) '新建物BUI
                    hitPointIds(UBound(hitPointIds)) = pointId

                    ' pointId is a 1-based vertex number. c3 is that vertex in outlinePoints, c4 the next one, c5
                    ' the previous one and c6 the one after c4, all wrapping by points.Count. With 4
                    ' vertices and pointId = 4 they are c3 = 3, c4 = 0, c5 = 2 and c6 = 1. pointId must lie
                    ' between 1 and points.Count, and outlinePoints needs at least points.Count points.
                    Dim c3 As Integer = pointId - 1
                    Dim c4 As Integer = c3 + 1
                    If c4 > points.Count - 1 Then
                        c4 = 0
                    End If
                    Dim c5 As Integer = c3 - 1
                    If c5 < 0 Then
                        c5 = points.Count - 1
                    End If
                    Dim c6 As Integer = c4 + 1
                    If c6 > points.Count - 1 Then
                        c6 = 0
                    End If

                    ' New points are made here, so both tests and both intersections read the
                    ' positions as they were before outlinePoints(c3) is replaced.
                    Dim w1 As New Point3D(outlinePoints(c3))
                    Dim w2 As New Point3D(outlinePoints(c4))
                    Dim w3 As New Point3D(outlinePoints(c5))
                    Dim w4 As New Point3D(outlinePoints(c6))
                    Dim w5 As New Point3D '新座標取得エリア

                    '頂点同士つながっているかＣｈｅｋ
                    If VectorVectorDegree3D(w1.x - w3.x, w1.y - w3.y, w1.z - w3.z, _
                                         w2.x - w1.x, w2.y - w1.y, w2.z - w1.z, 0.0001) < 30 Then
                        ' When the edge into w1 and the edge out of it turn by less than 30
                        ' degrees, CalcMove3D is called with w3 as its last argument. w3 then
                        ' serves as the second point of the line through w1 that is intersected
                        ' with the plane below.
                        CalcMove3D(w1, FlagPoi, Heimen, CalcSub.Tolerance, w3)
                    End If
                    If VectorVectorDegree3D(w2.x - w1.x, w2.y - w1.y, w2.z - w1.z, _
                                         w4.x - w2.x, w4.y - w2.y, w4.z - w2.z, 0.0001) < 30 Then
                        ' The same test is applied to the vertex after pointId, using the edge
                        ' into w2 and the edge out to w4, and CalcMove3D is given w4.
                        CalcMove3D(w2, FlagPoi, Heimen, CalcSub.Tolerance, w4)
                    End If
                    '一つ後の頂点を使用して先に移動方向を求める
                    '手前計算　建物移動平面を先に求める

                    '現在の点と新しい点の２点と検出した平面と交点を求める
                    If CalcCrossLinePlane(w1, w3, Polygon3D, w5) <> -1 Then

                        ' The move is accepted only if the sum of the axis differences is under
                        ' Tolerance plus the chosen face's reach. This sum is larger than the
                        ' straight distance: from (0, 0, 0) to (3, 4, 0) it is 7, not 5, so with a
                        ' limit of 6 this move is refused.
                        If Math.Abs(w1.x - w5.x) + Math.Abs(w1.y - w5.y) + Math.Abs(w1.z - w5.z) < CalcSub.Tolerance + KobetuHaba Then
                            ' A new point is stored rather than w5 itself, so outlinePoints(c3)
                            ' stays separate from w5, which the next intersection call receives
                            ' again.
                            outlinePoints(c3) = New Point3D(w5)
                        End If

                    End If

                    ' The next vertex is snapped along the line through w2 and w4 onto the same
                    ' plane, under the same distance limit, independently of whether the first
                    ' vertex moved.
                    If CalcCrossLinePlane(w2, w4, Polygon3D, w5) <> -1 Then
                        If Math.Abs(w2.x - w5.x) + Math.Abs(w2.y - w5.y) + Math.Abs(w2.z - w5.z) < CalcSub.Tolerance + KobetuHaba Then
                            outlinePoints(c4) = New Point3D(w5)
                        End If
                    End If

                End If
            End If
        End If
        ' The result is 0 when AutoFlag is not 1, when there is no connected record, or when no
        ' face passes the tests.
        Return PlaneSumKaku
    End Function

End Class
End Namespace
