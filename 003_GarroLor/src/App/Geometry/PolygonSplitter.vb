' Runs a fixed sequence of geometry passes over those entries of the shared
' Poly3D.AllData.PolygonArray whose HaiRec occurs in the given list, and merges each pass's output
' back into that list through Poly3D.MergePolygonList. ProcessPolygons first maps list items to
' 1-based array indices (targets) and counts targets per kind for the progress gauge. It then
' calls ConnectPolygons to rebuild each target's Connect data before any worker runs. The worker
' passes then go by HaiFile group in a set order: NNNHAI and CCCHAI, FCCHAI, two GGGHAI passes,
' WWWHAI, XWWHAI, KOBAHAI, PPPHAI, and optionally CCCHAI diaphragms, each worker receiving the
' target's index, its array entry and the whole targets array. The same four pair arrays are
' handed to the GGGHAI and KOBAHAI workers, so element values one worker writes are what later
' ones see.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.BasicTool

Namespace App.Geometry
    Partial Friend Class PolygonSplitter

        ''' <summary>
        ''' An empty list skips all work. Every pass reads the global PolygonArray entries through
        ''' targets, and ConnectPolygons rewrites their Connect arrays before the first worker pass,
        ''' so the order of the blocks below decides what each worker sees.
        ''' </summary>
        Friend Shared Sub ProcessPolygons(ByRef polygons As List(Of Polygon3DArrayxStructure))
            Dim targets(0) As Integer
            ' Indexed by kind 1 to 17, with slot 0 unused here: totalCounts holds how many targets
            ' of each kind exist, doneCounts how many have been reached so far, and their ratio
            ' drives the gauge.
            Dim doneCounts(17) As Integer
            Dim totalCounts(17) As Integer
            Dim kind As Integer = 0
            Dim subKind As Integer = 0
            If polygons.Count > 0 Then
                ' Both arrays are 1-based with slot 0 left at 0, sized for the worst case where
                ' every polygon matches, then trimmed to count after the scan.
                ReDim targets(Poly3D.PolygonCount)
                Dim sourceIndices(Poly3D.PolygonCount) As Integer
                Dim count As Integer = 0
                Dim result() As Polygon3DArrayxStructure

                ' Walks the global array in order and records each index whose HaiRec matches any
                ' list item, so targets follows array order rather than list order. Exit For stops
                ' an index being added twice when several items share a HaiRec. E.g. PolygonCount
                ' 5 and list HaiRecs matching entries 2 and 4 give count 2 and targets = {0, 2,
                ' 4}.
                For index As Integer = 1 To Poly3D.PolygonCount
                    For Each item As Polygon3DArrayxStructure In polygons
                        If item.HaiRec = Poly3D.AllData.PolygonArray(index).HaiRec Then
                            count += 1
                            targets(count) = index
                            sourceIndices(count) = index
                            Exit For
                        End If
                    Next
                Next
                ReDim Preserve targets(count)
                ReDim Preserve sourceIndices(count)

                ' Counting pass only: it classifies each target by HaiFile and, for some files,
                ' LineID so totalCounts holds the denominator for each kind's gauge. WWWHAI and
                ' XWWHAI also count toward a second kind, 8 and 10.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    Select Case Poly3D.AllData.PolygonArray(targets(index)).HaiFile
                        Case "FCCHAI"
                            kind = 1
                        Case "NNNHAI"
                            kind = 2
                        Case "CCCHAI"
                            ' These Ifs are independent; a LineID matching none of them leaves
                            ' kind at 0, and such a target is not counted.
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RhasID Then kind = 3
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.ShasID Then kind = 4
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SiguID Then kind = 17
                        Case "GGGHAI"
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RharID Then kind = 5
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SharID Then kind = 6
                        Case "WWWHAI"
                            kind = 7
                            subKind = 8
                        Case "XWWHAI"
                            kind = 9
                            subKind = 10
                        Case "KOBAHAI"
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkobID Then kind = 11
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SkobID Then kind = 12
                        Case "PPPHAI"
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RpstID Then kind = 13
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SpstID Then kind = 14
                        Case "BRACHAI"
                            kind = 15
                        Case "SLABHAI"
                            kind = 16
                    End Select
                    If kind > 0 Then totalCounts(kind) += 1
                    If subKind > 0 Then totalCounts(subKind) += 1
                Next

                ' Must run before the worker passes so every target's Connect array is rebuilt
                ' first. targets is passed ByRef and may come back longer, but every loop below
                ' still stops at count.
                ConnectPolygons(polygons, sourceIndices, targets)

                ' result starts as a one-element array, so it is only Nothing after a worker
                ' returns Nothing.
                ReDim result(0)
                ' First worker pass handles NNNHAI targets and CCCHAI targets with LineID RhasID
                ' or ShasID; every other target hits Continue For before the gauge or merge steps.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    Select Case Poly3D.AllData.PolygonArray(targets(index)).HaiFile
                        Case "NNNHAI"
                            kind = 2
                        Case "CCCHAI"
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RhasID Then kind = 3
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.ShasID Then kind = 4
                        Case Else
                            Continue For
                    End Select
                    If kind > 0 Then
                        doneCounts(kind) += 1
                        If Poly3D.GaugeEnabled Then
                            ' Percent of this kind done so far; with 3 NNNHAI targets the gauge
                            ' reads CInt(33.3)=33, CInt(66.7)=67, then 100.
                            GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                        End If
                    End If
                    Select Case Poly3D.AllData.PolygonArray(targets(index)).HaiFile
                        Case "NNNHAI"
                            result = ClipPolygonSolids(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                        Case "CCCHAI"
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RhasID Then
                                result = ClipPolygonToSolids(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.ShasID Then
                                result = CutPolygonSolids(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                            End If
                    End Select
                    ' A worker's output is merged into the caller's list only when it returns an
                    ' array.
                    If result IsNot Nothing Then
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                ' FCCHAI pass, after the NNNHAI and CCCHAI clipping and before any GGGHAI work;
                ' each FCCHAI target goes to AdjustPolygonHeights.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "FCCHAI" Then
                        kind = 1
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "FCCHAI" Then
                            result = AdjustPolygonHeights(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                        End If
                        If result IsNot Nothing Then
                            Poly3D.MergePolygonList(polygons, result)
                        End If
                    End If
                Next

                ' Pair arrays sized like the global polygon array, indices 0 to PolygonCount.
                ' pairA1 and pairA2 go to the RharID and RkobID workers, pairB1 and pairB2 to the
                ' SharID and SkobID workers; the same array objects are passed each time, so
                ' element values written by an earlier worker are visible to later ones.
                Dim pairA1(Poly3D.PolygonCount) As Integer
                Dim pairA2(Poly3D.PolygonCount) As Integer
                Dim pairB1(Poly3D.PolygonCount) As Integer
                Dim pairB2(Poly3D.PolygonCount) As Integer

                ' First of two GGGHAI passes, covering the lower half of the gauge. With 4 RharID
                ' targets it reads CInt(12.5)=12, 25, CInt(37.5)=38, 50, because CInt rounds
                ' halves to even.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "GGGHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RharID Then kind = 5
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SharID Then kind = 6
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "GGGHAI" Then
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RharID Then
                                result = AdjustPolygonEnds(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairA1, pairA2)
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SharID Then
                                result = TrimPolygonsAgainstShapes(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairB1, pairB2)
                            End If
                        End If
                        ' The merge is called for every GGGHAI target, without the Nothing check
                        ' used in the earlier passes.
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                ' Second GGGHAI pass, reached only after the first has run over every target;
                ' RharID targets go to SplitPolygons and SharID targets to BuildSolidPolygons with
                ' the same pair arrays. doneCounts is not reset between the two passes, and this
                ' gauge value is offset by 50.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "GGGHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RharID Then kind = 5
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SharID Then kind = 6
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(50 + CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "GGGHAI" Then
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RharID Then
                                result = SplitPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairA1, pairA2)
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SharID Then
                                result = BuildSolidPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairB1, pairB2)
                            End If
                        End If
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                DoNothing()

                ' WWWHAI pass; only targets with LineID RkabID get kind 7 and go to the
                ' three-argument SplitPolygons. Gauge covers 0 to 50.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "WWWHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkabID Then kind = 7
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "WWWHAI" AndAlso Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkabID Then
                            result = SplitPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                        End If
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                DoNothing()

                ' XWWHAI pass; only targets with LineID RkabID get kind 9 and go to
                ' BuildAdjustedPolygons.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "XWWHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkabID Then kind = 9
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "XWWHAI" AndAlso Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkabID Then
                            result = BuildAdjustedPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                        End If
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                ' KOBAHAI pass; its gauge starts at 50, so with 2 RkobID targets it reads 50 + 25
                ' = 75, then 100.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "KOBAHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkobID Then kind = 11
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SkobID Then kind = 12
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(50 + CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "KOBAHAI" Then
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RkobID Then
                                ' The two calls run in this order with the same pair arrays; only
                                ' SplitPolygon2's result is kept for the merge below.
                                result = SplitPolygon(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairA1, pairA2)
                                result = SplitPolygon2(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairA1, pairA2)
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SkobID Then
                                ' Three calls in sequence on the B pair arrays; only
                                ' CutPolygonArray's result reaches the merge.
                                result = SplitPolygon3(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairB1, pairB2)
                                result = CutPolygonsAtNode(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairB1, pairB2)
                                result = CutPolygonArray(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets, pairB1, pairB2)
                            End If
                        End If
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                ' PPPHAI pass: RpstID targets go to the three-argument SplitPolygon, SpstID
                ' targets to CutPolygonSolids2, with the gauge covering 0 to 50.
                For index As Integer = 1 To count
                    kind = 0
                    subKind = 0
                    If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "PPPHAI" Then
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RpstID Then kind = 13
                        If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SpstID Then kind = 14
                        If kind > 0 Then
                            doneCounts(kind) += 1
                            If Poly3D.GaugeEnabled Then
                                GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 50), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                            End If
                        End If
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "PPPHAI" Then
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.RpstID Then
                                result = SplitPolygon(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SpstID Then
                                result = CutPolygonSolids2(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                            End If
                        End If
                        Poly3D.MergePolygonList(polygons, result)
                    End If
                Next

                DoNothing()

                ' Diaphragm pass, run only when DevelopmentFlag.DiaphragmFlag is set. It takes the
                ' CCCHAI targets left out of the first worker pass (LineID other than RhasID and
                ' ShasID); of those, only SiguID ones get kind 17 and go to RebuildPolygons.
                If DevelopmentFlag.DiaphragmFlag Then
                    For index As Integer = 1 To count
                        kind = 0
                        subKind = 0
                        If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "CCCHAI" AndAlso Poly3D.AllData.PolygonArray(targets(index)).LineID <> CadLineID.RhasID AndAlso Poly3D.AllData.PolygonArray(targets(index)).LineID <> CadLineID.ShasID Then
                            If Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SiguID Then kind = 17
                            If kind > 0 Then
                                doneCounts(kind) += 1
                                If Poly3D.GaugeEnabled Then
                                    GaugeProgress.GaugePercent(CInt(doneCounts(kind) / totalCounts(kind) * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(kind)))
                                End If
                            End If
                            If Poly3D.AllData.PolygonArray(targets(index)).HaiFile = "CCCHAI" AndAlso Poly3D.AllData.PolygonArray(targets(index)).LineID = CadLineID.SiguID Then
                                result = RebuildPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), targets)
                            End If
                            If result IsNot Nothing Then
                                Poly3D.MergePolygonList(polygons, result)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the Connect array of every target polygon from the finder that matches its
        ''' LineID. It runs only when MemberFlags.ConnectFlags(0) is set; otherwise the existing Connect
        ''' data is left as it is. targets is passed ByRef, so any entries appended to it here are
        ''' seen by the caller.
        ''' </summary>
        Private Shared Sub ConnectPolygons(polygons As List(Of Polygon3DArrayxStructure), sourceIndices As Integer(), ByRef targets As Integer())
            ' The gauge denominator is the whole polygon count, not the target count, so with 10
            ' targets out of 40 polygons the gauge climbs to 25 and is then set to 100 after the
            ' loop.
            Dim total As Integer = Poly3D.PolygonCount
            If Poly3D.MemberFlags.ConnectFlags(0) Then
                ' The upper bound is read once when the loop starts, so entries appended to
                ' targets inside it are not visited here.
                For index As Integer = 1 To UBound(targets)
                    If Poly3D.GaugeEnabled Then
                        GaugeProgress.GaugePercent(CInt(index / total * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(0)))
                    End If
                    ' Default when LineID matches no case: one slot holding Nothing, which the
                    ' copy below turns into a single default Polygon3DConnect. The same happens
                    ' for RkabID with a HaiFile other than WWWHAI or XWWHAI.
                    Dim connects(0) As Polygon3DArrayxStructure.Polygon3DConnect
                    Dim lineId As Integer = Poly3D.AllData.PolygonArray(targets(index)).LineID
                    Select Case lineId
                        Case CadLineID.FhasID
                            connects = CalcSub.FindFirstSideConnect(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.NemaID
                            connects = CalcSub.FindSecondSideConnect(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.RhasID
                            connects = CalcSub.BuildConnections(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.ShasID
                            connects = CalcSub.GetConnections(targets(index), Poly3D.AllData.PolygonArray(targets(index)), Poly3D.AllData.CChai)
                        Case CadLineID.RpstID
                            connects = CalcSub.BuildConnects(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.SpstID
                            connects = CalcSub.BuildPolygonConnections(targets(index), Poly3D.AllData.PolygonArray(targets(index)), Poly3D.AllData.PPhai, Poly3D.AllData.GGhai, Poly3D.AllData.KOBAhai)
                        Case CadLineID.RharID
                            connects = CalcSub.GetPolygonConnects(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.SharID
                            connects = CalcSub.FindAdjacentPolygonConnects(targets(index), Poly3D.AllData.PolygonArray(targets(index)), Poly3D.AllData.GGhai, Poly3D.AllData.CChai)
                        Case CadLineID.RkabID
                            Select Case Poly3D.AllData.PolygonArray(targets(index)).HaiFile
                                Case "WWWHAI"
                                    connects = CalcSub.BuildPolygonConnections(targets(index), Poly3D.AllData.PolygonArray(targets(index)), 0)
                                Case "XWWHAI"
                                    connects = CalcSub.FindConnectedPolygons2(targets(index), Poly3D.AllData.PolygonArray(targets(index)), 0)
                            End Select
                        Case CadLineID.BracID
                            connects = CalcSub.BuildPolygonConnections(targets(index), Poly3D.AllData.PolygonArray(targets(index)), Poly3D.AllData.BRAThai, Poly3D.AllData.CChai, Poly3D.AllData.PPhai, Poly3D.AllData.GGhai, Poly3D.AllData.KOBAhai)
                        Case CadLineID.RkobID
                            connects = CalcSub.FindConnectedPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        Case CadLineID.SkobID
                            connects = CalcSub.FindConnectedPolygons(targets(index), Poly3D.AllData.PolygonArray(targets(index)), Poly3D.AllData.KOBAhai, Poly3D.AllData.GGhai, Poly3D.AllData.CChai, Poly3D.AllData.PPhai)
                        Case CadLineID.SlabID
                            connects = CalcSub.FindConnectedPolygons2(targets(index), Poly3D.AllData.PolygonArray(targets(index)))
                        ' SiguID keeps its existing connections; they are still copied into fresh
                        ' objects below.
                        Case CadLineID.SiguID
                            connects = Poly3D.AllData.PolygonArray(targets(index)).Connect
                    End Select
                    ' Connect is replaced by a new array the same length as connects, and every
                    ' slot gets a freshly constructed object, so no slot is left Nothing and no
                    ' entry is the finder's own object.
                    Poly3D.AllData.PolygonArray(targets(index)).Connect = New Polygon3DArrayxStructure.Polygon3DConnect(UBound(connects)) {}
                    For connectIndex As Integer = 0 To UBound(connects)
                        If connects(connectIndex) Is Nothing Then
                            Poly3D.AllData.PolygonArray(targets(index)).Connect(connectIndex) = New Polygon3DArrayxStructure.Polygon3DConnect()
                        Else
                            Poly3D.AllData.PolygonArray(targets(index)).Connect(connectIndex) = New Polygon3DArrayxStructure.Polygon3DConnect(connects(connectIndex).BUI, connects(connectIndex).ConnectHaiRec)
                            ' ConnectHaiRec is compared with the array indices the caller
                            ' collected; an append to targets happens only when the Contains test
                            ' reports targets(index) absent.
                            For sourceIndex As Integer = 1 To UBound(sourceIndices)
                                If connects(connectIndex).ConnectHaiRec = sourceIndices(sourceIndex) AndAlso Not targets.Contains(targets(index)) Then
                                    ReDim Preserve targets(UBound(targets) + 1)
                                    targets(UBound(targets)) = targets(index)
                                End If
                            Next
                        End If
                    Next
                Next
                ' Forces the gauge to 100 whatever the last computed ratio was.
                If Poly3D.GaugeEnabled Then
                    GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.ConnectIndexes(0)))
                End If
            End If
        End Sub

    End Class
End Namespace
