' Determines which other members of the shared Poly3D model connect to the start and end of one
' member (xPoly3D, stored at index No) and returns them as connection records tagged 1 for the
' start side and 2 for the end side. The method first writes FileFormat.GirderGroupHatch and then
' reads its vertical offsets, so each call changes that shared field. Every other member is
' screened by its LineID and floor range. RharID members then get a padded box test and an
' edge-to-face intersection search, while members whose LineID is 2102, 2202 or 2302 get an
' axis-to-side-face search that keeps one best hit per side. Both searches work on the
' eight-corner rows that SetPolygonPoint writes into three parallel coordinate arrays, read here
' as x (SinS), y (SinE) and z (ZukeiY).
Imports SCLib
Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' No is the index of xPoly3D inside Poly3D.AllData.PolygonArray and is used only to skip the
    ''' member itself. The returned array keeps an unused element 0. Each later element pairs a side
    ''' (1 = start, 2 = end) with the index of a connected member, so a result whose UBound is 0
    ''' means no connection was found.
    ''' </summary>
    Friend Shared Function GetPolygonConnects(
        ByVal No As Integer,
        ByVal xPoly3D As FileFormat.Polygon3DArrayxStructure
        ) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Starts with one default element at index 0; entries are appended after it with ReDim
        ' Preserve, so callers should read from index 1.
        Dim bPoly3DCollection() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(0) {}
        Dim sx1, sy1, sz1, ex1, ey1, ez1 As Double
        ' These two-dimensional arrays are indexed (row, corner) and are sized by SetPolygonPoint.
        ' Corner 0 of a row can carry a marker, and corners 1–8 hold the box points.
        Dim SinS(0, 0), SinE(0, 0), ZukeiY(0, 0) As Double
        ' These hold the single row chosen as nearest to the start (SS*) and to the end (SE*) of
        ' the member's axis. They are resized to 8 below, so index 0 stays unused.
        Dim SSx(0), SSy(0), SSz(0), SEx(0), SEy(0), SEz(0) As Double
        Dim gx10 As Double

        ' Finds the first group record whose GroupId equals xPoly3D.HaiRec. If none matches,
        ' FileFormat.GirderGroupHatch keeps whatever value an earlier call left in it, and that
        ' value feeds gMaxBuzuku below.
        For i As Integer = 1 To UBound(Poly3D.AllData.GGhai)
            If Poly3D.AllData.GGhai(i).GroupId = xPoly3D.HaiRec Then
                ' Writes to shared state. The offsets read a few steps later come from this
                ' assignment, so the lookup must stay ahead of the gMaxBuzuku calculation.
                FileFormat.GirderGroupHatch = SetGGGhai(Poly3D.AllData.GGhai(i))
                Exit For
            End If
        Next

        ' These are the axis end points of the member being tested. Every test below measures from
        ' these two points, not from the box corners.
        sx1 = xPoly3D.SinSx
        sy1 = xPoly3D.SinSy
        sz1 = xPoly3D.SinSz
        ex1 = xPoly3D.SinEx
        ey1 = xPoly3D.SinEy
        ez1 = xPoly3D.SinEz
        ' Fills one row per section of the member. In each row, corners 1–4 sit on the start side
        ' and corners 5–8 on the end side, which is how the midpoints below are taken.
        SetPolygonPoint(xPoly3D, SinS, SinE, ZukeiY)
        ReDim SSx(8), SSy(8), SSz(8), SEx(8), SEy(8), SEz(8)

        Dim zu1 As Double = Double.MaxValue
        Dim zu2 As Double = Double.MaxValue
        ' The start side uses the row whose midpoint of corners 3 and 4 lies closest to the axis
        ' start. The end side, chosen independently, uses the row whose midpoint of corners 7 and
        ' 8 lies closest to the axis end. For a member with a single row, both sides use that same
        ' row.
        For j As Integer = 1 To UBound(SinS)
            Dim compX As Double = (SinS(j, 3) + SinS(j, 4)) / 2.0!
            Dim compY As Double = (SinE(j, 3) + SinE(j, 4)) / 2.0!
            Dim compZ As Double = (ZukeiY(j, 3) + ZukeiY(j, 4)) / 2.0!
            Dim wrkDist As Double = PointPointDist3D(sx1, sy1, sz1,
                                                     compX, compY, compZ)
            ' The comparison is strict, so when two rows are equally near the earlier row is kept.
            If zu1 > wrkDist Then
                zu1 = wrkDist
                For k As Integer = 1 To 8
                    SSx(k) = SinS(j, k)
                    SSy(k) = SinE(j, k)
                    SSz(k) = ZukeiY(j, k)
                Next
            End If
            ' compX/compY/compZ are reused here for the end-side midpoint. The end choice does not
            ' depend on whether this row won the start choice.
            compX = (SinS(j, 7) + SinS(j, 8)) / 2.0!
            compY = (SinE(j, 7) + SinE(j, 8)) / 2.0!
            compZ = (ZukeiY(j, 7) + ZukeiY(j, 8)) / 2.0!
            wrkDist = PointPointDist3D(ex1, ey1, ez1,
                                       compX, compY, compZ)
            If zu2 > wrkDist Then
                zu2 = wrkDist
                For k As Integer = 1 To 8
                    SEx(k) = SinS(j, k)
                    SEy(k) = SinE(j, k)
                    SEz(k) = ZukeiY(j, k)
                Next
            End If
        Next

        ' gx10 is the plan angle from the axis start to the axis end. It is used later only when a
        ' square section has to be turned, and only if its absolute value exceeds 1e-5.
        gx10 = PointPointDegree(sx1, sy1, ex1, ey1)

        ' SKai1/SKai2 hold the single best member found by the face search for each side, with 0
        ' meaning none. The SKai arrays collect every member found by the RharID search. Their
        ' element 0 is a placeholder, so UBound > 0 means at least one entry.
        Dim SKai1 As Integer = 0
        Dim SKai2 As Integer = 0
        Dim xPoly3D_SKai1() As Integer = New Integer(0) {}
        Dim xPoly3D_SKai2() As Integer = New Integer(0) {}
        ' sDist1/sDist2 are the distance limits a face hit must beat. They start at Tolerance,
        ' grow below by the running maxima, and are lowered to the accepted hit's distance when a
        ' best hit is recorded.
        Dim sDist1 As Double = Tolerance
        Dim sDist2 As Double = Tolerance
        ' syu1/syu2 hold the distance from the current best hit to the opposite axis end. A later
        ' hit replaces the best one only if this distance is smaller.
        Dim syu1 As Double = Double.MaxValue
        Dim syu2 As Double = Double.MaxValue

        ' This is the vertical allowance for face hits: the largest of Tolerance and the two
        ' absolute offsets, plus 1e-6. Example: Tolerance 5, OffsetRC.SZ −20 and OffsetRC.EZ 10
        ' give 20.000001. The 1e-6 keeps the allowance above zero even when all three values are
        ' 0.
        Dim gMaxBuzuku As Double = Math.Max(Tolerance, Math.Max(Math.Abs(FileFormat.GirderGroupHatch.OffsetRC.SZ), Math.Abs(FileFormat.GirderGroupHatch.OffsetRC.EZ))) + 0.000001


        ' These are running maxima of GetBuzaiAtPoint over the whole loop; they are never reset
        ' per member. A value found for an early member therefore still widens the box padding and
        ' distance limits for every later member.
        Dim sDist1_1 As Double = 0.0#
        Dim sDist2_1 As Double = 0.0#
        ' Each member except No is examined once. sVerti and eVerti are fresh for every member, so
        ' the flags set by one LineID branch feed only that member's face search further down.
        For i As Integer = 1 To Poly3D.PolygonCount
            Dim sVerti As Boolean = False '提出された点は壁に垂直に取り付いている
            Dim eVerti As Boolean = False '提出された点は壁に垂直に取り付いている
            ' Skipping No keeps the member from connecting to itself. No other index is excluded.
            If i <> No Then
                Select Case Poly3D.AllData.PolygonArray(i).LineID
                    ' For these two line kinds, the flags are set by exact floor matches: the
                    ' start when both share FloorFrom, and the end when this member's FloorTo
                    ' equals the other's FloorFrom.
                    Case CadLineID.FhasID, CadLineID.NemaID
                        If xPoly3D.FloorFrom = Poly3D.AllData.PolygonArray(i).FloorFrom Then sVerti = True
                        If xPoly3D.FloorTo = Poly3D.AllData.PolygonArray(i).FloorFrom Then eVerti = True
                        If sVerti Or eVerti Then
                            Dim wrkDist As Double = 0.0#
                            ' Both end points are measured whenever either flag is set, so one
                            ' matching side still updates both running maxima.
                            wrkDist = GetBuzaiAtPoint(sx1, sy1, sz1, i)
                            If sDist1_1 < wrkDist Then sDist1_1 = wrkDist
                            wrkDist = GetBuzaiAtPoint(ex1, ey1, ez1, i)
                            If sDist2_1 < wrkDist Then sDist2_1 = wrkDist
                        End If
                    ' For this kind, a side qualifies when its floor (FloorFrom for the start,
                    ' FloorTo for the end) falls inclusively within the other member's
                    ' FloorFrom..FloorTo range.
                    Case CadLineID.RhasID
                        If (Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorFrom) And
                                (xPoly3D.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo) Then
                            sVerti = True
                        End If
                        If (Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorTo) And
                                (xPoly3D.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo) Then
                            eVerti = True
                        End If
                        If sVerti Or eVerti Then
                            Dim wrkDist As Double = 0.0#
                            wrkDist = GetBuzaiAtPoint(sx1, sy1, sz1, i)
                            If sDist1_1 < wrkDist Then sDist1_1 = wrkDist
                            wrkDist = GetBuzaiAtPoint(ex1, ey1, ez1, i)
                            If sDist2_1 < wrkDist Then sDist2_1 = wrkDist
                        End If
                    ' This pre-check only asks whether either end floor falls in the other
                    ' member's range. The flags themselves are set later by the box tests, so
                    ' passing this check alone does not mark a side.
                    Case CadLineID.RharID
                        If (Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorFrom) And
                                (xPoly3D.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo) Or
                                (Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorTo) And
                                (xPoly3D.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo) Then

                            Dim wSinS(0, 0), wSinE(0, 0), wZukeiY(0, 0) As Double
                            Dim wSSx(0), wSSy(0), wSSz(0), wSEx(0), wSEy(0), wSEz(0) As Double
                            Dim wSx1, wSy1, wSz1, wEx1, wEy1, wEz1 As Double
                            Dim startBox As New CoordTool.BoundingBox3D
                            Dim endBox As New CoordTool.BoundingBox3D
                            Dim startConnected As Boolean = False
                            Dim endConnected As Boolean = False

                            ' These are the other member's axis ends. They are added to both boxes
                            ' and serve as the fallback connection points after the face search.
                            wSx1 = Poly3D.AllData.PolygonArray(i).SinSx
                            wSy1 = Poly3D.AllData.PolygonArray(i).SinSy
                            wSz1 = Poly3D.AllData.PolygonArray(i).SinSz
                            wEx1 = Poly3D.AllData.PolygonArray(i).SinEx
                            wEy1 = Poly3D.AllData.PolygonArray(i).SinEy
                            wEz1 = Poly3D.AllData.PolygonArray(i).SinEz
                            ' This repeats the nearest-row choice on member i, giving wSS* for the
                            ' row nearest its start and wSE* for the row nearest its end. The
                            ' boxes below are built from these two rows.
                            SetPolygonPoint(Poly3D.AllData.PolygonArray(i), wSinS, wSinE, wZukeiY)
                            ReDim wSSx(8), wSSy(8), wSSz(8), wSEx(8), wSEy(8), wSEz(8)

                            Dim wzu1 As Double = Double.MaxValue
                            Dim wzu2 As Double = Double.MaxValue
                            For j As Integer = 1 To UBound(wSinS)
                                Dim wcompX As Double = (wSinS(j, 3) + wSinS(j, 4)) / 2.0!
                                Dim wcompY As Double = (wSinE(j, 3) + wSinE(j, 4)) / 2.0!
                                Dim wcompZ As Double = (wZukeiY(j, 3) + wZukeiY(j, 4)) / 2.0!
                                Dim wwrkDist As Double = PointPointDist3D(wSx1, wSy1, wSz1,
                                                                         wcompX, wcompY, wcompZ)
                                If wzu1 > wwrkDist Then
                                    wzu1 = wwrkDist
                                    For k As Integer = 1 To 8
                                        wSSx(k) = wSinS(j, k)
                                        wSSy(k) = wSinE(j, k)
                                        wSSz(k) = wZukeiY(j, k)
                                    Next
                                End If
                                wcompX = (wSinS(j, 7) + wSinS(j, 8)) / 2.0!
                                wcompY = (wSinE(j, 7) + wSinE(j, 8)) / 2.0!
                                wcompZ = (wZukeiY(j, 7) + wZukeiY(j, 8)) / 2.0!
                                wwrkDist = PointPointDist3D(wEx1, wEy1, wEz1,
                                                           wcompX, wcompY, wcompZ)
                                If wzu2 > wwrkDist Then
                                    wzu2 = wwrkDist
                                    For k As Integer = 1 To 8
                                        wSEx(k) = wSinS(j, k)
                                        wSEy(k) = wSinE(j, k)
                                        wSEz(k) = wZukeiY(j, k)
                                    Next
                                End If
                            Next

                            ' Box padding for each side is Tolerance plus the running maximum at
                            ' this point. Example: Tolerance 10 and sDist1_1 25 give startPadding = 35.
                            Dim startPadding As Double = Tolerance + sDist1_1
                            Dim endPadding As Double = Tolerance + sDist2_1
                            ' Both boxes enclose the same points: start-side corners 1–4, end-side
                            ' corners 5–8 and the member's axis ends. They differ only in the
                            ' padding passed, startPadding for the beam start and endPadding for the beam end.
                            startBox = New CoordTool.BoundingBox3D
                            endBox = New CoordTool.BoundingBox3D
                            'startBox 始点側
                            'endBox 終点側
                            For j As Integer = 1 To 4
                                ' Each call widens the box to include the point grown by the given
                                ' padding, so the two boxes differ only in how far they reach past
                                ' the same ten points.
                                MinMax3D(New CoordTool.Point3D(wSSx(j), wSSy(j), wSSz(j)), startPadding, startBox)
                                MinMax3D(New CoordTool.Point3D(wSSx(j), wSSy(j), wSSz(j)), endPadding, endBox)
                            Next
                            For j As Integer = 5 To 8
                                MinMax3D(New CoordTool.Point3D(wSEx(j), wSEy(j), wSEz(j)), startPadding, startBox)
                                MinMax3D(New CoordTool.Point3D(wSEx(j), wSEy(j), wSEz(j)), endPadding, endBox)
                            Next
                            MinMax3D(New CoordTool.Point3D(wSx1, wSy1, wSz1), startPadding, startBox)
                            MinMax3D(New CoordTool.Point3D(wEx1, wEy1, wEz1), startPadding, startBox)
                            MinMax3D(New CoordTool.Point3D(wSx1, wSy1, wSz1), endPadding, endBox)
                            MinMax3D(New CoordTool.Point3D(wEx1, wEy1, wEz1), endPadding, endBox)


                            ' The start box test runs only when this member's FloorFrom lies
                            ' within member i's floor range. It checks plan position (x, y) only,
                            ' so any height difference is ignored at this stage.
                            If Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorFrom And xPoly3D.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                                ' The checks run in order: first the axis start, then start-side
                                ' corners 1–4 of the nearest row. The first one inside the box
                                ' sets sVerti.
                                If startBox.Xmin <= sx1 And sx1 <= startBox.Xmax AndAlso startBox.Ymin <= sy1 And sy1 <= startBox.Ymax Then
                                    sVerti = True
                                ElseIf startBox.Xmin <= SSx(1) And SSx(1) <= startBox.Xmax AndAlso startBox.Ymin <= SSy(1) And SSy(1) <= startBox.Ymax Then
                                    sVerti = True
                                ElseIf startBox.Xmin <= SSx(2) And SSx(2) <= startBox.Xmax AndAlso startBox.Ymin <= SSy(2) And SSy(2) <= startBox.Ymax Then
                                    sVerti = True
                                ElseIf startBox.Xmin <= SSx(3) And SSx(3) <= startBox.Xmax AndAlso startBox.Ymin <= SSy(3) And SSy(3) <= startBox.Ymax Then
                                    sVerti = True
                                ElseIf startBox.Xmin <= SSx(4) And SSx(4) <= startBox.Xmax AndAlso startBox.Ymin <= SSy(4) And SSy(4) <= startBox.Ymax Then
                                    sVerti = True
                                End If
                            End If
                            ' This mirrors the start test, using FloorTo, the axis end and
                            ' end-side corners 5–8 against endBox.
                            If Poly3D.AllData.PolygonArray(i).FloorFrom <= xPoly3D.FloorTo And xPoly3D.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                                If endBox.Xmin <= ex1 And ex1 <= endBox.Xmax AndAlso endBox.Ymin <= ey1 And ey1 <= endBox.Ymax Then
                                    eVerti = True
                                ElseIf endBox.Xmin <= SEx(5) And SEx(5) <= endBox.Xmax AndAlso endBox.Ymin <= SEy(5) And SEy(5) <= endBox.Ymax Then
                                    eVerti = True
                                ElseIf endBox.Xmin <= SEx(6) And SEx(6) <= endBox.Xmax AndAlso endBox.Ymin <= SEy(6) And SEy(6) <= endBox.Ymax Then
                                    eVerti = True
                                ElseIf endBox.Xmin <= SEx(7) And SEx(7) <= endBox.Xmax AndAlso endBox.Ymin <= SEy(7) And SEy(7) <= endBox.Ymax Then
                                    eVerti = True
                                ElseIf endBox.Xmin <= SEx(8) And SEx(8) <= endBox.Xmax AndAlso endBox.Ymin <= SEy(8) And SEy(8) <= endBox.Ymax Then
                                    eVerti = True
                                End If
                            End If

                            ' The face search runs only for sides that passed a box test. A side
                            ' already marked connected is skipped, and the loops stop early once
                            ' every flagged side has connected.
                            If sVerti = True Or eVerti = True Then
                                ' j selects one of the four long edges of this member's box. On
                                ' the start side the edge runs from SS corner j to SS corner j+4.
                                ' On the end side it runs from SE corner j+4 back to SE corner j.
                                For j As Integer = 1 To 4
                                    Dim kkh1 As Integer = j
                                    Dim kkh2 As Integer = j + 4
                                    Dim kkh3 As Integer = j + 4

                                    Dim kkv1 As Integer = j

                                    ' Every row of member i is tried for each edge. Each row
                                    ' supplies two candidate face planes plus two bounding planes
                                    ' that limit where a hit may lie.
                                    For k As Integer = 1 To UBound(wSinS)
                                        Dim tempSinS(0), tempSinE(0) As Double
                                        ' This builds the plan outline of member i's row from
                                        ' corners 3, 4, 8, 7, in that order so the four points go
                                        ' round the quadrilateral. A hit counts only if its x, y
                                        ' falls inside this outline.
                                        ReDim tempSinS(4)
                                        ReDim tempSinE(4)

                                        tempSinS(1) = wSinS(k, 3)
                                        tempSinE(1) = wSinE(k, 3)
                                        tempSinS(2) = wSinS(k, 4)
                                        tempSinE(2) = wSinE(k, 4)
                                        tempSinS(3) = wSinS(k, 8)
                                        tempSinE(3) = wSinE(k, 8)
                                        tempSinS(4) = wSinS(k, 7)
                                        tempSinE(4) = wSinE(k, 7)

                                        Dim pa As Double
                                        Dim pb As Double
                                        Dim pc As Double
                                        Dim pd As Double

                                        ' This is the first candidate face, the plane through
                                        ' corners 1, 4 and 8; the outputs are the plane
                                        ' coefficients.
                                        CalcMartinNewell(wSinS(k, 1), wSinE(k, 1), wZukeiY(k, 1),
                                                         wSinS(k, 4), wSinE(k, 4), wZukeiY(k, 4),
                                                         wSinS(k, 8), wSinE(k, 8), wZukeiY(k, 8),
                                                         pa, pb, pc, pd)

                                        Dim pa5 As Double
                                        Dim pb6 As Double
                                        Dim pc6 As Double
                                        Dim pd6 As Double

                                        ' This is the second candidate face, the plane through
                                        ' corners 2, 6 and 7.
                                        CalcMartinNewell(wSinS(k, 2), wSinE(k, 2), wZukeiY(k, 2),
                                                         wSinS(k, 6), wSinE(k, 6), wZukeiY(k, 6),
                                                         wSinS(k, 7), wSinE(k, 7), wZukeiY(k, 7),
                                                         pa5, pb6, pc6, pd6)

                                        Dim pa7 As Double
                                        Dim pb7 As Double
                                        Dim pc7 As Double
                                        Dim pd7 As Double

                                        ' This bounding plane, through corners 1, 5 and 6, may be
                                        ' rebuilt below depending on the centroid.
                                        CalcMartinNewell(wSinS(k, 1), wSinE(k, 1), wZukeiY(k, 1),
                                                         wSinS(k, 5), wSinE(k, 5), wZukeiY(k, 5),
                                                         wSinS(k, 6), wSinE(k, 6), wZukeiY(k, 6),
                                                         pa7, pb7, pc7, pd7)

                                        Dim pa8 As Double
                                        Dim pb8 As Double
                                        Dim pc8 As Double
                                        Dim pd8 As Double

                                        ' This second bounding plane runs through corners 3, 7 and
                                        ' 8.
                                        CalcMartinNewell(wSinS(k, 3), wSinE(k, 3), wZukeiY(k, 3),
                                                         wSinS(k, 7), wSinE(k, 7), wZukeiY(k, 7),
                                                         wSinS(k, 8), wSinE(k, 8), wZukeiY(k, 8),
                                                         pa8, pb8, pc8, pd8)

                                        ' This is the mean of all eight corners of row k. It is
                                        ' used only to decide whether each bounding plane must be
                                        ' rebuilt from another corner triple.
                                        Dim xx1 As Double = (wSinS(k, 1) + wSinS(k, 2) + wSinS(k, 3) + wSinS(k, 4) + wSinS(k, 5) + wSinS(k, 6) + wSinS(k, 7) + wSinS(k, 8)) / 8.0!
                                        Dim xy1 As Double = (wSinE(k, 1) + wSinE(k, 2) + wSinE(k, 3) + wSinE(k, 4) + wSinE(k, 5) + wSinE(k, 6) + wSinE(k, 7) + wSinE(k, 8)) / 8.0!
                                        Dim xz1 As Double = (wZukeiY(k, 1) + wZukeiY(k, 2) + wZukeiY(k, 3) + wZukeiY(k, 4) + wZukeiY(k, 5) + wZukeiY(k, 6) + wZukeiY(k, 7) + wZukeiY(k, 8)) / 8.0!

                                        Dim xdist As Double = PlanePointDist(pa7, pb7, pc7, pd7, xx1, xy1, xz1)
                                        ' If PlanePointDist gives less than 1e-5 for the centroid
                                        ' against plane 1-5-6, the plane is rebuilt through
                                        ' corners 1, 2 and 6. The side test on hit points below
                                        ' then uses the rebuilt plane.
                                        If xdist < 0.00001 Then
                                            CalcMartinNewell(wSinS(k, 1), wSinE(k, 1), wZukeiY(k, 1),
                                                             wSinS(k, 2), wSinE(k, 2), wZukeiY(k, 2),
                                                             wSinS(k, 6), wSinE(k, 6), wZukeiY(k, 6),
                                                             pa7, pb7, pc7, pd7)
                                        End If

                                        xdist = PlanePointDist(pa8, pb8, pc8, pd8, xx1, xy1, xz1)
                                        ' The same rule applies to the other bounding plane: when
                                        ' the centroid gives less than 1e-5, it is rebuilt from
                                        ' corners 3, 4 and 8.
                                        If xdist < 0.00001 Then
                                            CalcMartinNewell(wSinS(k, 3), wSinE(k, 3), wZukeiY(k, 3),
                                                             wSinS(k, 4), wSinE(k, 4), wZukeiY(k, 4),
                                                             wSinS(k, 8), wSinE(k, 8), wZukeiY(k, 8),
                                                             pa8, pb8, pc8, pd8)

                                        End If


                                        ' The start side is tried against face 1 first, then face
                                        ' 2. The first accepted hit ends the face loop for this
                                        ' edge and row.
                                        If sVerti = True And startConnected = False Then
                                            For l As Integer = 1 To 2
                                                Dim xa, xb, xc, xd As Double
                                                Select Case l
                                                    Case 1
                                                        xa = pa
                                                        xb = pb
                                                        xc = pc
                                                        xd = pd
                                                    Case 2
                                                        xa = pa5
                                                        xb = pb6
                                                        xc = pc6
                                                        xd = pd6
                                                End Select
                                                Dim x1, y1, z1 As Double
                                                'sa,sb,sc は交点
                                                Dim crossCode As Integer = CalcCrossLinePlane(SSx(kkh1), SSy(kkh1), SSz(kkh1),
                                                                                         SSx(kkh2), SSy(kkh2), SSz(kkh2),
                                                                                         xa, xb, xc, xd, x1, y1, z1)
                                                ' A crossCode of −1 means no usable intersection,
                                                ' and that face is skipped. Any other code lets the
                                                ' hit point x1, y1, z1 go on to the bounding-plane
                                                ' test.
                                                If crossCode <> -1 Then
                                                    Dim xdist1 As Double = PlanePointDist(pa7, pb7, pc7, pd7, x1, y1, z1)
                                                    Dim xdist2 As Double = PlanePointDist(pa8, pb8, pc8, pd8, x1, y1, z1)
                                                    ' The hit is rejected when PlanePointDist for either
                                                    ' bounding plane is below −1e-5. The small negative
                                                    ' margin lets points lying almost exactly on a plane
                                                    ' through.
                                                    If xdist1 >= -0.00001 And xdist2 >= -0.00001 Then
                                                        ' After the plan check of the hit itself, the edge's
                                                        ' own start corner must also agree. It must lie
                                                        ' within Tolerance of the hit in 3D, or its plan
                                                        ' position must fall inside the same outline.
                                                        If CalcPointIntoRegion(tempSinS, tempSinE, x1, y1, True) = True Then
                                                            Dim IntoRegion1 As Boolean = False
                                                            If (PointPointDist3D(SSx(kkh1), SSy(kkh1), SSz(kkh1), x1, y1, z1) <= Tolerance) OrElse
                                                            CalcPointIntoRegion(tempSinS, tempSinE, SSx(kkh1), SSy(kkh1), True) = True Then
                                                                IntoRegion1 = True
                                                            End If
                                                            If IntoRegion1 = True Then
                                                                startConnected = True
                                                                ' The Contains check keeps each member index in the
                                                                ' list at most once, even when several edges or rows
                                                                ' hit it.
                                                                If xPoly3D_SKai1.Contains(i) Then
                                                                Else
                                                                    ReDim Preserve xPoly3D_SKai1(UBound(xPoly3D_SKai1) + 1)
                                                                    xPoly3D_SKai1(UBound(xPoly3D_SKai1)) = i
                                                                End If
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' This mirrors the start block, using the end-side edge
                                        ' from SE corner j+4 to SE corner j, and records hits in
                                        ' the end-side list.
                                        If eVerti = True And endConnected = False Then
                                            For l As Integer = 1 To 2
                                                Dim xa, xb, xc, xd As Double
                                                Select Case l
                                                    Case 1
                                                        xa = pa
                                                        xb = pb
                                                        xc = pc
                                                        xd = pd
                                                    Case 2
                                                        xa = pa5
                                                        xb = pb6
                                                        xc = pc6
                                                        xd = pd6
                                                End Select
                                                Dim x1, y1, z1 As Double
                                                'sa,sb,sc は交点
                                                Dim crossCode As Integer = CalcCrossLinePlane(SEx(kkh3), SEy(kkh3), SEz(kkh3),
                                                                                         SEx(kkv1), SEy(kkv1), SEz(kkv1),
                                                                                         xa, xb, xc, xd, x1, y1, z1)
                                                If crossCode <> -1 Then
                                                    Dim xdist1 As Double = PlanePointDist(pa7, pb7, pc7, pd7, x1, y1, z1)
                                                    Dim xdist2 As Double = PlanePointDist(pa8, pb8, pc8, pd8, x1, y1, z1)
                                                    If xdist1 >= -0.00001 And xdist2 >= -0.00001 Then
                                                        If CalcPointIntoRegion(tempSinS, tempSinE, x1, y1, True) = True Then
                                                            Dim IntoRegion2 As Boolean = False
                                                            If (PointPointDist3D(SEx(kkh3), SEy(kkh3), SEz(kkh3), x1, y1, z1) <= Tolerance) OrElse
                                                            CalcPointIntoRegion(tempSinS, tempSinE, SEx(kkh3), SEy(kkh3), True) = True Then
                                                                IntoRegion2 = True
                                                            End If
                                                            If IntoRegion2 = True Then
                                                                endConnected = True
                                                                If xPoly3D_SKai2.Contains(i) Then
                                                                Else
                                                                    ReDim Preserve xPoly3D_SKai2(UBound(xPoly3D_SKai2) + 1)
                                                                    xPoly3D_SKai2(UBound(xPoly3D_SKai2)) = i
                                                                End If
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' A side that was never flagged counts as done. Once both
                                        ' sides are done, no more rows of member i are tried for
                                        ' this edge.
                                        If ((sVerti = False Or (sVerti = True And startConnected = True)) AndAlso
                                            (eVerti = False Or (eVerti = True And endConnected = True))) Then Exit For
                                    Next
                                    ' The same condition then also stops the outer loop over the
                                    ' four edges.
                                    If ((sVerti = False Or (sVerti = True And startConnected = True)) AndAlso
                                        (eVerti = False Or (eVerti = True And endConnected = True))) Then
                                        Exit For
                                    End If
                                Next
                            End If

                            ' This applies when no face was hit: the beam start counts as
                            ' connected if it lies within startPadding of either axis end of member i.
                            If startConnected = False Then
                                ' The fallback compares the beam start with both axis ends of
                                ' member i in 3D. Example: startPadding 35 with the start 30 from
                                ' member i's end point marks the start connected.
                                If sVerti = True Then
                                    Dim wtemp1 As Double = PointPointDist3D(sx1, sy1, sz1, wSx1, wSy1, wSz1)
                                    Dim wtemp2 As Double = PointPointDist3D(sx1, sy1, sz1, wEx1, wEy1, wEz1)
                                    If wtemp1 <= startPadding Or wtemp2 <= startPadding Then
                                        startConnected = True
                                        If xPoly3D_SKai1.Contains(i) Then
                                        Else
                                            ReDim Preserve xPoly3D_SKai1(UBound(xPoly3D_SKai1) + 1)
                                            xPoly3D_SKai1(UBound(xPoly3D_SKai1)) = i
                                        End If
                                    End If
                                End If
                            End If
                            ' This is the end-side version of the same fallback, using endPadding
                            ' and the beam end.
                            If endConnected = False Then
                                If eVerti = True Then
                                    Dim wtemp1 As Double = PointPointDist3D(ex1, ey1, ez1, wSx1, wSy1, wSz1)
                                    Dim wtemp2 As Double = PointPointDist3D(ex1, ey1, ez1, wEx1, wEy1, wEz1)
                                    If wtemp1 <= endPadding Or wtemp2 <= endPadding Then
                                        endConnected = True
                                        If xPoly3D_SKai2.Contains(i) Then
                                        Else
                                            ReDim Preserve xPoly3D_SKai2(UBound(xPoly3D_SKai2) + 1)
                                            xPoly3D_SKai2(UBound(xPoly3D_SKai2)) = i
                                        End If
                                    End If
                                End If
                            End If
                        End If
                End Select

                ' This runs for every non-self member, whatever its LineID. Because the running
                ' maximum is added each time, the limits keep growing. Example: Tolerance 10 with
                ' sDist1_1 fixed at 25 gives 35, 60, 85 over three members, unless a recorded hit
                ' lowers sDist1 in between.
                If sDist1_1 > 0.0# Then sDist1 = sDist1 + sDist1_1
                If sDist2_1 > 0.0# Then sDist2 = sDist2 + sDist2_1
                ' The axis-to-face search that follows runs only for the three LineID values in
                ' the Case list, and only if a branch above set a side flag for this member.
                If sVerti Or eVerti Then
                    Dim workHashLine As Integer = Poly3D.AllData.PolygonArray(i).LineID
                    Select Case workHashLine
                        Case 2102, 2202, 2302
                            Dim sx10, sy10, sz10, ex10, ey10, ez10 As Double
                            Dim SinS2(0, 0), SinE2(0, 0), ZukeiY2(0, 0) As Double
                            Dim sSSx20(0), sSSy20(0) As Double
                            Dim Sflg As Boolean = False
                            Dim Eflg As Boolean = False
                            sx10 = Poly3D.AllData.PolygonArray(i).SinSx
                            sy10 = Poly3D.AllData.PolygonArray(i).SinSy
                            sz10 = Poly3D.AllData.PolygonArray(i).SinSz
                            ex10 = Poly3D.AllData.PolygonArray(i).SinEx
                            ey10 = Poly3D.AllData.PolygonArray(i).SinEy
                            ez10 = Poly3D.AllData.PolygonArray(i).SinEz
                            ' Member i's rows are filled again into new arrays. The square
                            ' expansion below rewrites these arrays in place, so the arrays used
                            ' by the RharID search are left unchanged.
                            SetPolygonPoint(Poly3D.AllData.PolygonArray(i), SinS2, SinE2, ZukeiY2)
                            Dim l1 As Integer = UBound(SinS2, 1)  'm1の数
                            For j As Integer = 1 To l1
                                Dim Semi3 As Double
                                Dim cx1, cy1, cz1, cx2, cy2, cz2 As Double
                                ' A value of −1.0 in corner 0 marks a row given as two centres and
                                ' a half-width (held in SinE2(j, 0)) instead of eight corners.
                                ' Such a row is expanded into two axis-aligned squares.
                                If SinS2(j, 0) = -1.0# Then
                                    Semi3 = SinE2(j, 0)
                                    cx1 = SinS2(j, 1)
                                    cy1 = SinE2(j, 1)
                                    cz1 = ZukeiY2(j, 1)
                                    cx2 = SinS2(j, 2)
                                    cy2 = SinE2(j, 2)
                                    cz2 = ZukeiY2(j, 2)
                                    ' ReDim Preserve can grow only the last dimension, which is
                                    ' the corner index here. This makes room for corners 1–8 when
                                    ' the row arrays came back narrower.
                                    If UBound(SinS2, 2) < 8 Then
                                        ReDim Preserve SinS2(l1, 8)
                                        ReDim Preserve SinE2(l1, 8)
                                        ReDim Preserve ZukeiY2(l1, 8)
                                    End If
                                    ' Corners 1–4 form a square of half-width Semi3 around centre
                                    ' 1 at height cz1, and corners 5–8 form the same square around
                                    ' centre 2. Example: centre (100, 200) with Semi3 50 gives
                                    ' corners (50,150), (150,150), (150,250), (50,250).
                                    SinS2(j, 1) = cx1 - Semi3
                                    SinE2(j, 1) = cy1 - Semi3
                                    ZukeiY2(j, 1) = cz1
                                    SinS2(j, 2) = cx1 + Semi3
                                    SinE2(j, 2) = cy1 - Semi3
                                    ZukeiY2(j, 2) = cz1
                                    SinS2(j, 3) = cx1 + Semi3
                                    SinE2(j, 3) = cy1 + Semi3
                                    ZukeiY2(j, 3) = cz1
                                    SinS2(j, 4) = cx1 - Semi3
                                    SinE2(j, 4) = cy1 + Semi3
                                    ZukeiY2(j, 4) = cz1
                                    SinS2(j, 5) = cx2 - Semi3
                                    SinE2(j, 5) = cy2 - Semi3
                                    ZukeiY2(j, 5) = cz2
                                    SinS2(j, 6) = cx2 + Semi3
                                    SinE2(j, 6) = cy2 - Semi3
                                    ZukeiY2(j, 6) = cz2
                                    SinS2(j, 7) = cx2 + Semi3
                                    SinE2(j, 7) = cy2 + Semi3
                                    ZukeiY2(j, 7) = cz2
                                    SinS2(j, 8) = cx2 - Semi3
                                    SinE2(j, 8) = cy2 + Semi3
                                    ZukeiY2(j, 8) = cz2
                                    ' The squares are turned only when the beam angle is non-zero
                                    ' and both centres coincide in plan, so the row stands
                                    ' vertical. Each corner then goes through AxisRotate with the
                                    ' centre line and gx10.
                                    If Math.Abs(gx10) > 0.00001 And (Math.Abs(cx1 - cx2) < 0.00001 And Math.Abs(cy1 - cy2) < 0.00001) Then
                                        For k As Integer = 1 To 8
                                            Dim tx, ty, tz As Double
                                            AxisRotate(SinS2(j, k), SinE2(j, k), ZukeiY2(j, k),
                                                       cx1, cy1, cz1,
                                                       cx2, cy2, cz2, gx10, tx, ty, tz)
                                            SinS2(j, k) = tx
                                            SinE2(j, k) = ty
                                            ZukeiY2(j, k) = tz
                                        Next
                                    End If
                                End If
                                ' l2 is 4, the number of corners on each end of a row.
                                ' sSSx20/sSSy20 start as the plan outline of corners 1–4.
                                Dim l2 As Integer = 8 \ 2
                                ReDim sSSx20(l2), sSSy20(l2)
                                For l As Integer = 1 To l2
                                    sSSx20(l) = SinS2(j, l)
                                    sSSy20(l) = SinE2(j, l)
                                Next

                                ' These are the lowest and highest z among all eight corners.
                                ' Together with gMaxBuzuku, they set the height band in which an
                                ' axis hit on this row is accepted.
                                Dim sAltitude20 As Double = Double.MaxValue
                                Dim eAltitude20 As Double = Double.MinValue
                                For l As Integer = 1 To l2 * 2
                                    Dim cornerZ As Double = ZukeiY2(j, l)
                                    If sAltitude20 > cornerZ Then sAltitude20 = cornerZ
                                    If eAltitude20 < cornerZ Then eAltitude20 = cornerZ
                                Next

                                ' Each k picks one side face of the row from corners k, k+1 and
                                ' l2+k+1, wrapping round. Example: k = 4 gives 4, 1 (wrapped from
                                ' 5) and 5 (wrapped from 9).
                                For k As Integer = 1 To l2
                                    Dim xb1 As Integer = k
                                    Dim xb2 As Integer = k + 1
                                    If xb2 > l2 Then xb2 = 1
                                    Dim xb3 As Integer = l2 + k + 1
                                    If xb3 > l2 * 2 Then xb3 = l2 + 1

                                    Dim xb4 As Integer = l2 + k
                                    Dim pa2 As Double
                                    Dim pb2 As Double
                                    Dim pc2 As Double
                                    Dim pd2 As Double

                                    ' The side face plane is built from three of its four corners.
                                    ' The line through this member's two axis ends is then
                                    ' intersected with it.
                                    CalcMartinNewell(SinS2(j, xb1), SinE2(j, xb1), ZukeiY2(j, xb1),
                                                     SinS2(j, xb2), SinE2(j, xb2), ZukeiY2(j, xb2),
                                                     SinS2(j, xb3), SinE2(j, xb3), ZukeiY2(j, xb3),
                                                     pa2, pb2, pc2, pd2)

                                    Dim gXa2, gYa2, gZa2 As Double
                                    'sa,sb,sc は交点
                                    Dim crossCode As Integer = CalcCrossLinePlane(sx1, sy1, sz1, ex1, ey1, ez1,
                                                                            pa2, pb2, pc2, pd2, gXa2, gYa2, gZa2)

                                    ' A face with no usable intersection is skipped. The hit point
                                    ' gXa2, gYa2, gZa2 can lie anywhere on the infinite axis line,
                                    ' not only between its ends.
                                    If crossCode <> -1 Then
                                        Dim IntoRegion22 As Boolean = False
                                        ' A hit more than gMaxBuzuku below the row's lowest
                                        ' corner, or above its highest corner, skips this face.
                                        ' Example: corners spanning z 0..3000 with gMaxBuzuku
                                        ' 20.000001 accept hits from −20.000001 to 3020.000001.
                                        If gZa2 < sAltitude20 - gMaxBuzuku OrElse
                                        eAltitude20 + gMaxBuzuku < gZa2 Then Continue For
                                        ' When member i's axis ends differ in plan, the outline is
                                        ' recut at the hit's height. When they coincide in plan,
                                        ' the corner 1–4 outline is kept as is.
                                        If Math.Abs(sx10 - ex10) > 0.00001 Or Math.Abs(sy10 - ey10) > 0.00001 Then
                                            If SinS2(j, 0) = -1.0# Then
                                                Semi3 = SinE2(j, 0)
                                                Dim pa3, pb3, pc3, pd3 As Double
                                                ' The three points all share z = gZa2, so this is
                                                ' the horizontal plane at the height of the hit.
                                                CalcMartinNewell(0, 0, gZa2, 1000, 0, gZa2, 0, 1000, gZa2, pa3, pb3, pc3, pd3)
                                                Dim gXa20, gYa20, gZa20 As Double
                                                ' For a two-centre row, the centre line is cut at
                                                ' the hit's height and a square of half-width Semi3
                                                ' is laid around that point. If the cut fails, the
                                                ' outline keeps corners 1–4.
                                                If CalcCrossLinePlane(cx1, cy1, cz1, cx2, cy2, cz2, pa3, pb3, pc3, pd3, gXa20, gYa20, gZa20) <> -1 Then
                                                    sSSx20(1) = gXa20 - Semi3
                                                    sSSy20(1) = gYa20 - Semi3
                                                    sSSx20(2) = gXa20 + Semi3
                                                    sSSy20(2) = gYa20 - Semi3
                                                    sSSx20(3) = gXa20 + Semi3
                                                    sSSy20(3) = gYa20 + Semi3
                                                    sSSx20(4) = gXa20 - Semi3
                                                    sSSy20(4) = gYa20 + Semi3

                                                    ' The recut square is turned like the expanded
                                                    ' corners, except that this step depends only on
                                                    ' gx10 and not on whether the centres share a plan
                                                    ' position.
                                                    If Math.Abs(gx10) > 0.00001 Then
                                                        For l As Integer = 1 To 4
                                                            Dim tx, ty, tz As Double
                                                            AxisRotate(sSSx20(l), sSSy20(l), gZa2,
                                                                       cx1, cy1, cz1,
                                                                       cx2, cy2, cz2, gx10, tx, ty, tz)
                                                            sSSx20(l) = tx
                                                            sSSy20(l) = ty
                                                        Next
                                                    End If
                                                End If
                                            Else
                                                Dim pa3, pb3, pc3, pd3 As Double
                                                CalcMartinNewell(0, 0, gZa2, 1000, 0, gZa2, 0, 1000, gZa2, pa3, pb3, pc3, pd3)
                                                Dim gXa20, gYa20, gZa20 As Double
                                                ' For an eight-corner row, each edge from corner l
                                                ' to corner l+4 is cut at the hit's height. Where an
                                                ' edge gives no intersection, that outline point
                                                ' falls back to corner l.
                                                For l As Integer = 1 To l2
                                                    If CalcCrossLinePlane(SinS2(j, l), SinE2(j, l), ZukeiY2(j, l),
                                                                          SinS2(j, l2 + l), SinE2(j, l2 + l), ZukeiY2(j, l2 + l),
                                                                          pa3, pb3, pc3, pd3, gXa20, gYa20, gZa20) <> -1 Then
                                                        sSSx20(l) = gXa20
                                                        sSSy20(l) = gYa20
                                                    Else
                                                        sSSx20(l) = SinS2(j, l)
                                                        sSSy20(l) = SinE2(j, l)
                                                    End If
                                                Next
                                            End If

                                        End If

                                        ' The hit must lie inside the member's outline at that
                                        ' height in plan. Each side then applies its own nearness
                                        ' test before a best hit can be recorded.
                                        Dim Work2PointIntoRegion As Boolean = CalcPointIntoRegion(sSSx20, sSSy20, gXa2, gYa2, True)
                                        If Work2PointIntoRegion Then
                                            If sVerti = True Then
                                                IntoRegion22 = False
                                                ' The nearness radius is the smaller of Tolerance
                                                ' and half the beam length. Example: Tolerance 10
                                                ' with a beam 12 long gives 6, so a short beam's two
                                                ' ends cannot both claim the same far hit by radius
                                                ' alone.
                                                Dim fDist10 As Double = Math.Min(Tolerance, PointPointDist3D(sx1, sy1, sz1, ex1, ey1, ez1) / 2.0#)
                                                If PointPointDist3D(sx1, sy1, sz1, gXa2, gYa2, gZa2) <= fDist10 Then
                                                    IntoRegion22 = True
                                                ElseIf CalcPointIntoRegion(sSSx20, sSSy20, sx1, sy1, True) = True Then
                                                    IntoRegion22 = True
                                                End If

                                                ' A hit closer to the start than the current limit
                                                ' sDist1 is recorded if it is also the nearest so
                                                ' far to the opposite (end) point. Recording a hit
                                                ' sets the limit to that hit's distance, so later
                                                ' hits must be closer still.
                                                If IntoRegion22 = True Then
                                                    Dim tempdist2 As Double = PointPointDist3D(gXa2, gYa2, gZa2, sx1, sy1, sz1)
                                                    If sDist1 > tempdist2 Then
                                                        Dim bdist1 As Double = PointPointDist3D(gXa2, gYa2, gZa2, ex1, ey1, ez1)
                                                        If syu1 > bdist1 Then
                                                            syu1 = bdist1
                                                            sDist1 = tempdist2
                                                            SKai1 = i
                                                        End If
                                                    ElseIf SKai1 > 0 Then
                                                        Dim bdist1 As Double = PointPointDist3D(gXa2, gYa2, gZa2, ex1, ey1, ez1)
                                                        If syu1 > bdist1 Then
                                                            syu1 = bdist1
                                                            sDist1 = tempdist2
                                                            SKai1 = i
                                                        End If
                                                    End If
                                                    ' Sflg is set whenever the start nearness test
                                                    ' passes, even if this hit did not become the best
                                                    ' one.
                                                    Sflg = True
                                                End If
                                            End If
                                            ' This is the end-side version of the same selection,
                                            ' with sDist2, syu2 and SKai2, and distances taken
                                            ' from the beam end and the beam start.
                                            If eVerti = True Then
                                                IntoRegion22 = False
                                                Dim fDist10 As Double = Math.Min(Tolerance, PointPointDist3D(sx1, sy1, sz1, ex1, ey1, ez1) / 2.0#)
                                                If PointPointDist3D(ex1, ey1, ez1, gXa2, gYa2, gZa2) <= fDist10 Then
                                                    IntoRegion22 = True
                                                ElseIf CalcPointIntoRegion(sSSx20, sSSy20, ex1, ey1, True) = True Then
                                                    IntoRegion22 = True
                                                End If

                                                If IntoRegion22 = True Then
                                                    Dim tempdist2 As Double = PointPointDist3D(gXa2, gYa2, gZa2, ex1, ey1, ez1)
                                                    If sDist2 > tempdist2 Then
                                                        Dim bdist1 As Double = PointPointDist3D(gXa2, gYa2, gZa2, sx1, sy1, sz1)
                                                        If syu2 > bdist1 Then
                                                            syu2 = bdist1
                                                            sDist2 = tempdist2
                                                            SKai2 = i
                                                        End If
                                                    ElseIf SKai2 > 0 Then
                                                        Dim bdist1 As Double = PointPointDist3D(gXa2, gYa2, gZa2, sx1, sy1, sz1)
                                                        If syu2 > bdist1 Then
                                                            syu2 = bdist1
                                                            sDist2 = tempdist2
                                                            SKai2 = i
                                                        End If
                                                    End If
                                                    Eflg = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' All four faces of a row are tried. Once any face of a row has
                                ' passed a nearness test, the remaining rows of member i are
                                ' skipped.
                                If Sflg = True Or Eflg = True Then Exit For
                            Next
                        Case Else
                    End Select
                End If
            End If

        Next i

        ' Start-side records come first: the single best face member, if any, then each RharID
        ' member in the order found. The same index can appear twice if both searches found it.
        If SKai1 > 0 Or UBound(xPoly3D_SKai1) > 0 Then
            Dim Range1 As Integer = 1
            If SKai1 > 0 Then
                ReDim Preserve bPoly3DCollection(UBound(bPoly3DCollection) + 1)
                bPoly3DCollection(UBound(bPoly3DCollection)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Range1, SKai1)
            End If
            ' The loop starts at 1 because element 0 of the list is only a placeholder.
            For idx As Integer = 1 To UBound(xPoly3D_SKai1)
                ReDim Preserve bPoly3DCollection(UBound(bPoly3DCollection) + 1)
                bPoly3DCollection(UBound(bPoly3DCollection)) =
                    New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Range1, xPoly3D_SKai1(idx))
            Next
        End If

        ' End-side records are appended after all start-side records in the same order, so callers
        ' must check the side value of each record rather than its position.
        If SKai2 > 0 Or UBound(xPoly3D_SKai2) > 0 Then
            Dim Range2 As Integer = 2
            If SKai2 > 0 Then
                ReDim Preserve bPoly3DCollection(UBound(bPoly3DCollection) + 1)
                bPoly3DCollection(UBound(bPoly3DCollection)) =
                    New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Range2, SKai2)
            End If
            For idx As Integer = 1 To UBound(xPoly3D_SKai2)
                ReDim Preserve bPoly3DCollection(UBound(bPoly3DCollection) + 1)
                bPoly3DCollection(UBound(bPoly3DCollection)) =
                    New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Range2, xPoly3D_SKai2(idx))
            Next
        End If

        ' The array always has at least the placeholder element. A UBound of 0 means neither side
        ' found a connected member.
        Return bPoly3DCollection
    End Function

End Class
End Namespace
