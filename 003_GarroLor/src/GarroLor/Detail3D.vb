' Builds the three-dimensional reinforcement detail records for a structural job, together with
' the lookup tables those records rely on. MakeDetail3D loads the job and makes member polygons
' when none exist. It then indexes nodes and girders into grid cells and fills the shared material
' tables through LoadRebarTables. Next it asks the column, girder, beam and Kiso builders for
' records polygon by polygon, appends them to JobData.DetailArray, and runs a second pass for bar
' connection and anchorage. The tables cover concrete strength, bar grade and lengths, anchorage
' length, anchor settings and plate data; they are Shared fields, so GetLaValue, GetRebarGrade and
' TryGetPlateData give meaningful results only after LoadRebarTables has run.
Namespace GarroLor
''' <summary>
''' All tables and counters are Shared, so every call in the process reads and replaces the same
''' state. The instance methods GetDetailArrayData, GetBarMateData and GetFCData use an instance
''' only as a call target and work on that shared state as well. MakeDetail3D is the entry point.
''' </summary>
Public Class Detail3D
    ''' <summary>
    ''' MakeDetail3D stores this number into JobInfo.DetailMakeVersion each time it writes records
    ''' to the job database.
    ''' </summary>
    Public Const MakeVersionDetail3D As Integer = 1

    ''' <summary>
    ''' Read by GetBarSpacingFactor in La2010 mode: when True, the chosen factor is raised one step
    ''' at a time until factor × diameter reaches MinProduct.
    ''' </summary>
    Friend Shared EnforceMinimumSpacing As Boolean
    Friend Shared IsPreviewMode As Boolean
    Friend Shared IsAborted As Boolean
    ''' <summary>
    ''' These three counters and IsAborted are reset at the start of every MakeDetail3D call.
    ''' </summary>
    Friend Shared ProgressCountA As Integer
    Friend Shared ProgressCountB As Integer
    Friend Shared ProgressCountC As Integer
    Friend Shared HasPendingRebar As Boolean
    ''' <summary>
    ''' Set to 0 together with DetailCount whenever MakeDetail3D has to rebuild the polygon array.
    ''' </summary>
    Friend Shared PolygonDetailIndex As Integer
    ''' <summary>
    ''' Number of filled records in JobData.DetailArray. Records occupy slots 1..DetailCount and
    ''' slot 0 stays unused. While building, the array's upper bound can run ahead of this count,
    ''' and MakeDetail3D trims the array back to it.
    ''' </summary>
    Friend Shared DetailCount As Integer
    ''' <summary>
    ''' Capacity added each time AppendDetailArray or GetDetailArrayData outgrows its array, so a
    ''' resize happens once per thousand records rather than once per record.
    ''' </summary>
    Friend Const DetailGrowthStep As Integer = 1000
    ''' <summary>
    ''' Taken from the La2010 field of the first enabled L1/L2 control, where 1 means True; selects
    ''' the branch in GetBarSpacingFactor.
    ''' </summary>
    Friend Shared IsLa2010Mode As Boolean
    Friend Shared RebarStockCount As Integer
    Friend Shared RebarL1L2Items() As FileFormat.RebarL1L2xStructure
    ''' <summary>
    ''' Diameter thresholds and factors for the La2010 branch of GetBarSpacingFactor. A diameter up
    ''' to DiameterLowLimit gets LowFactor, one up to DiameterHighLimit gets MidFactor, and anything
    ''' larger gets HighFactor. SetDefaultSpacingFactors assigns 16, 29 and 3, 4, 5 while
    ''' LoadRebarTables runs.
    ''' </summary>
    Friend Shared DiameterLowLimit As Integer
    Friend Shared DiameterHighLimit As Integer
    Friend Shared LowFactor As Double
    Friend Shared MidFactor As Double
    Friend Shared HighFactor As Double
    ''' <summary>
    ''' Lower bound for factor × diameter, applied by GetBarSpacingFactor when EnforceMinimumSpacing
    ''' is set.
    ''' </summary>
    Friend Shared MinProduct As Double
    ''' <summary>
    ''' Upper index of the member-type dimension in every material grid. LoadRebarTables leaves it
    ''' at 18, one slot for each type index used by GetConcreteFc and LoadRebarMaterial, with slot 0
    ''' unused.
    ''' </summary>
    Friend Shared MaterialTypeCount As Integer

    Friend Const HighStrengthLabel As String = "高強度"
    Friend Const EmptyLabel As String = ""
    ''' <summary>
    ''' DefaultFc fills ConcreteFcGrid before job values are applied. It is also what GetConcreteFc
    ''' and LoadRebarMaterial return when a member name is unknown. DefaultRebarGrade plays the same
    ''' part for bar grades.
    ''' </summary>
    Friend Const DefaultFc As Double = 24
    Friend Const DefaultRebarGrade As String = "SD295"
    Friend Const DefaultFcLimit As Double = 40
    Friend Const SecondFcLimit As Double = 35
    Friend Const ThirdFcLimit As Double = 25
    Friend Const SmallBarSize As Double = 10
    Friend Const StandardSpacing As Double = 150
    Friend Const MediumBarSize As Double = 25
    Friend Const SmallCover As Double = 20
    Friend Const WideSpacing As Double = 150
    Friend Const LargeCover As Double = 40
    Friend Const MinCover As Double = 20
    Friend Const MaxSpacing As Double = 150

    '定着長
    Friend Shared LaTable(,,,) As Double
    ''' <summary>
    ''' Control records for the L1/L2 length tables, read from the job file or, when it has none,
    ''' from the table file. Each control carries a UseFlag and a set of rows. Each row has an Fc
    ''' range (Fc1..Fc2), five bar grade slots (BarMate 1..5) and two length sets in L123(0) and
    ''' L123(1). The code uses only the first control whose UseFlag is "1".
    ''' </summary>
    Friend Shared RebarL1L2Controls() As FileFormat.RebarL1L2CtrlxStructure
    ''' <summary>
    ''' Filled from the enabled L1/L2 control while LoadRebarTables runs, and set to Nothing when it
    ''' finishes.
    ''' </summary>
    Friend Shared BarDetails() As BarDetailStructure
    ''' <summary>
    ''' Indexed (kind 1..7, floor 0..Nspz+1, slot 0..2); filled by InitAnchorTable3D.
    ''' </summary>
    Friend Shared AnchorTable3D(,,) As Integer
    ''' <summary>
    ''' Indexed (row 0..8, floor 0..Nspz); filled by InitAnchorTable2D from the job's build
    ''' settings.
    ''' </summary>
    Friend Shared AnchorTable2D(,) As Integer
    ''' <summary>
    ''' Plate rows of the first enabled plate control, kept at their 1-based indexes;
    ''' TryGetPlateData searches them by Designation.
    ''' </summary>
    Friend Shared PlateTexts() As FileFormat.TkPlatexStructure

    ''' <summary>
    ''' Overwritten by the GaugeFlag argument at the start of each MakeDetail3D call.
    ''' </summary>
    Friend Shared ShowGauge As Boolean = True
    ''' <summary>
    ''' SetDefaultSpacingFactors sets this back to 8 each time LoadRebarTables runs.
    ''' </summary>
    Friend Shared DefaultCoverSetting As Double = 8
    Friend Shared DefaultMinLength As Double = 20

    ''' <summary>
    ''' These initial sizes use JobData.Nspz as it stands when the class is first touched.
    ''' LoadRebarTables reallocates ConcreteFcGrid, RebarDetailGrid, ReBarMateGrid and
    ''' RebarDetailByFloor with the current Nspz, so reads are valid only after it runs. The indexes
    ''' are member type 1..18, then floor 0..Nspz+1, then kind and direction (or side), then bar
    ''' size 1..12 where present.
    ''' </summary>
    Friend Shared ConcreteFcGrid(,,,) As ConcreteFcEntry = New ConcreteFcEntry(18, JobData.Nspz + 1, 2, 1) {}
    Friend Shared RebarDetailGrid(,,,,) As RebarDetailEntry = New RebarDetailEntry(18, JobData.Nspz + 1, 2, 1, 12) {}
    Friend Shared ReBarMateGrid(,,,,) As REMateMateStructure = New REMateMateStructure(18, JobData.Nspz + 1, 2, 1, 12) {}
    Friend Shared RebarDetailByFloor(,) As RebarDetailEntry = New RebarDetailEntry(18, JobData.Nspz + 1) {}

    ''' <summary>
    ''' Returns JobData.DetailArray itself, trimmed to DetailCount, with records in slots 1 and up.
    ''' IOjob names the job file and falls back to BasicTool.JobFile when empty and that file
    ''' exists. GaugeFlag controls the progress forms, and PlateNutUse goes to the column and girder
    ''' connection steps. Records are built only when the job holds none; existing records are
    ''' trimmed and saved again. When reading the job fails, the array is trimmed to the current
    ''' DetailCount without building.
    ''' </summary>
    Public Shared Function MakeDetail3D(Optional IOjob As String = "", Optional GaugeFlag As Boolean = True, Optional PlateNutUse As Integer = 0) As FileFormat.Detail3DArrayxStructure()
        Dim nodeX As Integer, nodeY As Integer, nodeZ As Integer
        ' Per-gauge counters indexed by gauge type. Types 1 to 6 count build-pass polygons by
        ' member kind, types 7 to 9 count the connection pass, and index 0 is unused. totalCounts
        ' is filled first so each gauge can show done/total as a percentage.
        Dim doneCounts(9) As Integer
        Dim totalCounts(9) As Integer
        Dim gaugeType As Integer = 0
        Dim gaugeTitles() As String = {"", "柱鉄筋 作成中", "大梁鉄筋 作成中", "小梁鉄筋 作成中", "間柱鉄筋 作成中", "基礎鉄筋 作成中", "杭鉄筋 作成中", "柱主筋 接続処理中", "大梁主筋 接続処理中", "小梁主筋 定着処理中"}
        ' Receives clones of every polygon from KyoJyouCopy before the girder polygons are
        ' trimmed, and is handed back to KyoJyouReturn after both passes.
        Dim savedPolygons(0) As FileFormat.Polygon3DArrayxStructure

        ShowGauge = GaugeFlag
        IsAborted = False
        ProgressCountA = 0
        ProgressCountB = 0
        ProgressCountC = 0

        Dim loadTitles() As String = {"", "データ読み込み中"}
        If ShowGauge Then
            BasicTool.GaugeProgress.GaugeShow(loadTitles, BasicTool.MainOwnerForm)
            BasicTool.GaugeProgress.GaugePercent(0, loadTitles(1))
            BasicTool.GaugeProgress.GaugeForm.BringToFront()
            ' Centres the gauge on the primary screen using Left = (screen width − form width) /
            ' 2, so a 400-pixel form on a 1920-pixel screen sits at 760. CInt rounds the half
            ' pixel that an odd difference leaves.
            BasicTool.GaugeProgress.GaugeForm.Left = CInt((Screen.PrimaryScreen.Bounds.Width - BasicTool.GaugeProgress.GaugeForm.Width) / 2)
            BasicTool.GaugeProgress.GaugeForm.Top = CInt((Screen.PrimaryScreen.Bounds.Height - BasicTool.GaugeProgress.GaugeForm.Height) / 2)
            BasicTool.GaugeProgress.GaugeForm.TopMost = True
            BasicTool.GaugeProgress.GaugeForm.Refresh()
            Application.DoEvents()
        End If

        ' An empty IOjob means the current job file, but only when that file exists on disk;
        ' otherwise the empty name is passed on to ReadAllJobData.
        If IOjob = "" AndAlso IO.File.Exists(BasicTool.JobFile) Then
            IOjob = BasicTool.JobFile
        End If

        ' The load gauge is closed here only when reading succeeds. On failure, control falls
        ' through to the final trim and the gauge is closed at the end instead.
        If JobData.ReadAllJobData(IOjob, "", 0, -1) Then
            If ShowGauge Then
                BasicTool.GaugeProgress.GaugePercent(100, loadTitles(1))
                Application.DoEvents()
                BasicTool.GaugeProgress.GaugeClose()
                Application.DoEvents()
            End If

            ' An upper bound of 0 means no polygons, since slot 0 is unused, and OrElse keeps
            ' UBound away from Nothing. Rebuilding the polygons also sets DetailArray to Nothing
            ' and DetailCount to 0, which forces the build branch below to run for the new
            ' polygons.
            If JobData.PolygonArray Is Nothing OrElse UBound(JobData.PolygonArray, 1) = 0 Then
                JobData.PolygonArray = Poly3D.MakePolygon(Nothing, IOjob, GaugeFlag, Nothing, Nothing, False)
                JobData.DetailArray = Nothing
                PolygonDetailIndex = 0
                DetailCount = 0
            End If

            ' Everything below needs at least one polygon. If MakePolygon produced none, the
            ' method falls through to the final trim and returns without building.
            If JobData.PolygonArray IsNot Nothing AndAlso UBound(JobData.PolygonArray, 1) <> 0 Then
                Poly3D.PolygonCount = UBound(JobData.PolygonArray, 1)

                ' Records are built only when the array is missing or has no record slot; stored
                ' records are otherwise kept as they are.
                If JobData.DetailArray Is Nothing OrElse UBound(JobData.DetailArray, 1) <= 0 Then
                    DetailCount = 0
                    ' Starting capacity of 1000 record slots. AppendDetailArray enlarges it as
                    ' needed, and the array is trimmed to DetailCount after the build pass.
                    ReDim JobData.DetailArray(1000)

                    If ShowGauge Then
                        BasicTool.GaugeProgress.GaugeShow(gaugeTitles, BasicTool.MainOwnerForm)
                        BasicTool.GaugeProgress.GaugeForm.BringToFront()
                        BasicTool.GaugeProgress.GaugeForm.Left = CInt((Screen.PrimaryScreen.Bounds.Width - BasicTool.GaugeProgress.GaugeForm.Width) / 2)
                        BasicTool.GaugeProgress.GaugeForm.Top = CInt((Screen.PrimaryScreen.Bounds.Height - BasicTool.GaugeProgress.GaugeForm.Height) / 2)
                        BasicTool.GaugeProgress.GaugeForm.TopMost = True
                        BasicTool.GaugeProgress.GaugeForm.Refresh()
                        Application.DoEvents()
                    End If

                    '件数集計
                    For n As Integer = 1 To Poly3D.PolygonCount
                        ' Counting pass. A polygon counts toward a gauge only when both its source
                        ' file and its line ID match. CCCHAI and FCCHAI polygons share gauge 1,
                        ' and FFFHAI splits into gauge 5 for KisoID and gauge 6 for KuiID.
                        gaugeType = 0
                        Select Case JobData.PolygonArray(n).HaiFile
                            Case "CCCHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.RhasID Then gaugeType = 1
                            Case "FCCHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.FhasID Then gaugeType = 1
                            Case "GGGHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.RharID Then gaugeType = 2
                            Case "KOBAHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.RkobID Then gaugeType = 3
                            Case "PPPHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.RpstID Then gaugeType = 4
                            Case "FFFHAI"
                                If JobData.PolygonArray(n).LineID = CadLineID.KisoID Then gaugeType = 5
                                If JobData.PolygonArray(n).LineID = CadLineID.KuiID Then gaugeType = 6
                        End Select
                        If gaugeType > 0 Then
                            totalCounts(gaugeType) += 1
                        End If
                    Next n
                    ' The connection pass visits the same CCCHAI/FCCHAI, GGGHAI and KOBAHAI
                    ' polygons as gauges 1 to 3, so their totals are reused. This also keeps each
                    ' divisor nonzero whenever that gauge is updated.
                    totalCounts(7) = totalCounts(1)
                    totalCounts(8) = totalCounts(2)
                    totalCounts(9) = totalCounts(3)

                    ' The node table is built only when empty and is indexed by node ID rather
                    ' than by record order, so it is reused across calls in the same process.
                    If Poly3D.PolyNodes Is Nothing OrElse Poly3D.PolyNodes.Length = 0 Then
                        ReDim Poly3D.PolyNodes(UBound(JobData.KeiNode, 1))
                        For r As Integer = 1 To UBound(JobData.KeiNode, 1)
                            Dim xName As String = ""
                            Dim yName As String = ""
                            Dim zName As String = ""
                            Dim nodeId As Integer = JobData.KeiNode(r).ID
                            If SetDataClass.GetNodeXYZ(JobData.KeiNode(r), nodeX, nodeY, nodeZ, xName, yName, zName) Then
                                ' GetNodeXYZ reports -1 and -2 for some axis positions. These are
                                ' mapped to grid index 0 and to Nspx+2 or Nspy+2, the two outer
                                ' edges of NodeGrid. For example, with Nspx = 5 an X of -2 becomes
                                ' 7, the last index of the grid's first dimension.
                                If nodeX = -1 Then nodeX = 0
                                If nodeX = -2 Then nodeX = JobData.Nspx + 2
                                If nodeY = -1 Then nodeY = 0
                                If nodeY = -2 Then nodeY = JobData.Nspy + 2
                                ' Node IDs can exceed the number of KeiNode records, so the table
                                ' grows to fit the ID; slots with no node stay Nothing.
                                If nodeId > UBound(Poly3D.PolyNodes, 1) Then
                                    ReDim Preserve Poly3D.PolyNodes(nodeId)
                                End If
                                Poly3D.PolyNodes(nodeId) = New Poly3D.PolyNodeClass With {.X = nodeX, .Y = nodeY, .Z = nodeZ, .Xname = xName, .Yname = yName, .Zname = zName, .Node = JobData.KeiNode(r)}
                            End If
                        Next r
                    End If

                    ' Cell grid with x 0..Nspx+2, y 0..Nspy+2 and z 0..Nspz+1. It is filled from
                    ' NNhai, then FChai, then CChai records. A later record replaces an earlier
                    ' one in the same cell, except at the base level of a vertical CChai, which
                    ' keeps an existing entry.
                    If Poly3D.NodeGrid Is Nothing OrElse Poly3D.NodeGrid.Length = 0 Then
                        ReDim Poly3D.NodeGrid(JobData.Nspx + 2, JobData.Nspy + 2, JobData.Nspz + 1)

                        ' Each NNhai record marks the cell of its node. The NodeHaiRef keeps the
                        ' record index, group ID, Fugo and the node's real position, with
                        ' neighbour coordinates zeroed.
                        For wi As Integer = 1 To UBound(JobData.NNhai, 1)
                            Dim wx As Integer = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).X
                            Dim wy As Integer = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).Y
                            Dim wz As Integer = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).Z
                            Poly3D.NodeGrid(wx, wy, wz) = New Poly3D.NodeHaiRef With {.NodeID = JobData.NNhai(wi).NodeID, .HaiIndex = wi, .HaiFile = "NNNHAI", .HaiRec = JobData.NNhai(wi).GID, .Fugo = JobData.NNhai(wi).Fugo, .Xpos = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).Node.PosiX, .Ypos = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).Node.PosiY, .Zpos = Poly3D.PolyNodes(JobData.NNhai(wi).NodeID).Node.PosiZ, .NeighborX = 0, .NeighborY = 0, .NeighborZ = 0}
                        Next wi

                        ' FChai records are entered the same way after NNhai, so they replace any
                        ' NNhai entry in the same cell.
                        For fi As Integer = 1 To UBound(JobData.FChai, 1)
                            Dim fx As Integer = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).X
                            Dim fy As Integer = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).Y
                            Dim fz As Integer = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).Z
                            Poly3D.NodeGrid(fx, fy, fz) = New Poly3D.NodeHaiRef With {.NodeID = JobData.FChai(fi).NodeID, .HaiIndex = fi, .HaiFile = "FCCHAI", .HaiRec = JobData.FChai(fi).GID, .Fugo = JobData.FChai(fi).Fugo, .Xpos = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).Node.PosiX, .Ypos = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).Node.PosiY, .Zpos = Poly3D.PolyNodes(JobData.FChai(fi).NodeID).Node.PosiZ, .NeighborX = 0, .NeighborY = 0, .NeighborZ = 0}
                        Next fi

                        ' Each CChai record links a base node (BNodeID) and a top node (TNodeID).
                        ' The branches below handle ends that differ in plan position separately
                        ' from ends stacked in the same column.
                        For ci As Integer = 1 To UBound(JobData.CChai, 1)
                            Dim baseX As Integer = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).X
                            Dim baseY As Integer = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Y
                            Dim baseZ As Integer = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Z
                            Dim topX As Integer = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).X
                            Dim topY As Integer = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).Y
                            Dim topZ As Integer = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).Z
                            ' Ends at different X or Y: only the two end cells are filled, each
                            ' pointing to the other through NeighborX/Y/Z. The base reference is
                            ' written before the level adjustment below, so its NeighborZ holds
                            ' the unadjusted topZ.
                            If baseX <> topX Or baseY <> topY Then
                                Poly3D.NodeGrid(baseX, baseY, baseZ) = New Poly3D.NodeHaiRef With {.NodeID = JobData.CChai(ci).BNodeID, .HaiIndex = ci, .HaiFile = "CCCHAI", .HaiRec = JobData.CChai(ci).GroupId, .Fugo = JobData.CChai(ci).Fugo, .Xpos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiX, .Ypos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiY, .Zpos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiZ, .NeighborX = topX, .NeighborY = topY, .NeighborZ = topZ}
                                ' When both ends sit on the same level, the top reference moves
                                ' one level up, capped at Nspz+1. For example, baseZ = topZ = 2
                                ' puts it in level 3.
                                If baseZ = topZ AndAlso topZ < JobData.Nspz + 1 Then
                                    topZ += 1
                                End If
                                Poly3D.NodeGrid(topX, topY, topZ) = New Poly3D.NodeHaiRef With {.NodeID = JobData.CChai(ci).TNodeID, .HaiIndex = ci, .HaiFile = "CCCHAI", .HaiRec = JobData.CChai(ci).GroupId, .Fugo = JobData.CChai(ci).Fugo, .Xpos = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).Node.PosiX, .Ypos = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).Node.PosiY, .Zpos = Poly3D.PolyNodes(JobData.CChai(ci).TNodeID).Node.PosiZ, .NeighborX = baseX, .NeighborY = baseY, .NeighborZ = baseZ}
                            Else
                                ' Same one-level bump for a column whose ends share a level, so
                                ' the fill loop below covers at least two levels whenever the cap
                                ' allows.
                                If baseZ = topZ AndAlso topZ < JobData.Nspz + 1 Then
                                    topZ += 1
                                End If
                                Dim colX As Integer = baseX
                                Dim colY As Integer = baseY
                                ' Fills every level from base to top, and every filled cell refers
                                ' to the base node. The base cell is written only when empty, so
                                ' an NNhai or FChai reference already there survives. For base 1
                                ' and top 3, this fills levels 2 and 3, and level 1 only if it is
                                ' free.
                                For colZ As Integer = baseZ To topZ
                                    If colZ <> baseZ OrElse Poly3D.NodeGrid(colX, colY, colZ) Is Nothing Then
                                        Poly3D.NodeGrid(colX, colY, colZ) = New Poly3D.NodeHaiRef With {.NodeID = JobData.CChai(ci).BNodeID, .HaiIndex = ci, .HaiFile = "CCCHAI", .HaiRec = JobData.CChai(ci).GroupId, .Fugo = JobData.CChai(ci).Fugo, .Xpos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiX, .Ypos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiY, .Zpos = Poly3D.PolyNodes(JobData.CChai(ci).BNodeID).Node.PosiZ, .NeighborX = 0, .NeighborY = 0, .NeighborZ = 0}
                                    End If
                                Next colZ
                            End If
                        Next ci
                    End If

                    ' Girder cell grid whose last index is the run direction: 0 for girders
                    ' running along X and 1 for girders running along Y. Cell (x, y, z, d) stands
                    ' for the span from grid line x (or y) to the next one.
                    If Poly3D.GirderGrid Is Nothing OrElse Poly3D.GirderGrid.Length = 0 Then
                        ReDim Poly3D.GirderGrid(JobData.Nspx + 2, JobData.Nspy + 2, JobData.Nspz + 1, 1)
                        For gi As Integer = 1 To UBound(JobData.GGhai, 1)
                            Dim startX As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).SNodeID).X
                            Dim startY As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).SNodeID).Y
                            Dim startZ As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).SNodeID).Z
                            Dim endX As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).ENodeID).X
                            Dim endY As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).ENodeID).Y
                            Dim endZ As Integer = Poly3D.PolyNodes(JobData.GGhai(gi).ENodeID).Z
                            ' And binds tighter than Or, so a girder is skipped when its ends
                            ' differ in both X and Y or lie on different levels. Only straight,
                            ' level girders are entered.
                            If Not (startX <> endX And startY <> endY Or startZ <> endZ) Then
                                Dim direction As Integer = 0
                                ' Ends share X, so the girder runs along Y. The ends are swapped
                                ' into ascending order, and a zero-length girder is widened to one
                                ' cell.
                                If startX = endX Then
                                    direction = 1
                                    Dim gridX As Integer = startX
                                    Dim gridZ As Integer = startZ
                                    If startY > endY Then
                                        CoordTool.SwapValue(startY, endY)
                                    End If
                                    If startY = endY Then
                                        endY += 1
                                    End If
                                    ' One cell per span, so Y from 1 to 3 fills cells 1 and 2.
                                    ' Each cell is allocated even when FindNodeByCoords finds no
                                    ' node, in which case its fields stay at their defaults.
                                    For gridY As Integer = startY To endY - 1
                                        Poly3D.GirderGrid(gridX, gridY, gridZ, direction) = New Poly3D.NodeHaiRef
                                        Dim gridNode As Poly3D.PolyNodeClass = CalcSub.FindNodeByCoords(gridX, gridY, gridZ)
                                        If gridNode IsNot Nothing Then
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NodeID = gridNode.Node.ID
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiIndex = gi
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiFile = "GGGHAI"
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiRec = JobData.GGhai(gi).GroupId
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Fugo = JobData.GGhai(gi).Fugo
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Xpos = gridNode.Node.PosiX
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Ypos = gridNode.Node.PosiY
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Zpos = gridNode.Node.PosiZ
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborX = 0
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborY = 0
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborZ = 0
                                        End If
                                    Next gridY
                                ElseIf startY = endY Then
                                    ' Ends share Y but not X, so the girder runs along X. It is
                                    ' entered the same way, after swapping into ascending X.
                                    direction = 0
                                    Dim gridY As Integer = startY
                                    Dim gridZ As Integer = startZ
                                    If startX > endX Then
                                        CoordTool.SwapValue(startX, endX)
                                    End If
                                    If startX = endX Then
                                        endX += 1
                                    End If
                                    For gridX As Integer = startX To endX - 1
                                        Poly3D.GirderGrid(gridX, gridY, gridZ, direction) = New Poly3D.NodeHaiRef
                                        Dim gridNode As Poly3D.PolyNodeClass = CalcSub.FindNodeByCoords(gridX, gridY, gridZ)
                                        If gridNode IsNot Nothing Then
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NodeID = gridNode.Node.ID
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiIndex = gi
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiFile = "GGGHAI"
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).HaiRec = JobData.GGhai(gi).GroupId
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Fugo = JobData.GGhai(gi).Fugo
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Xpos = gridNode.Node.PosiX
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Ypos = gridNode.Node.PosiY
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).Zpos = gridNode.Node.PosiZ
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborX = 0
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborY = 0
                                            Poly3D.GirderGrid(gridX, gridY, gridZ, direction).NeighborZ = 0
                                        End If
                                    Next gridX
                                End If
                            End If
                        Next gi
                    End If

                    ' Order matters here. LoadRebarTables fills the Shared material tables, then
                    ' DetailBeam is initialised. KyoJyouCopy then saves untouched clones of all
                    ' polygons before trimming the girder polygons. Both passes below therefore
                    ' work on trimmed girders, and KyoJyouReturn can restore the originals later.
                    LoadRebarTables()
                    DetailBeam.Initialize()
                    KyoJyouCopy(savedPolygons)

                    '配筋作成
                    For pd As Integer = 1 To Poly3D.PolygonCount
                        ' Build pass. It uses the same gauge classification as the counting pass,
                        ' but polygons from any other source file are skipped entirely.
                        gaugeType = 0
                        Select Case JobData.PolygonArray(pd).HaiFile
                            Case "CCCHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RhasID Then gaugeType = 1
                            Case "FCCHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.FhasID Then gaugeType = 1
                            Case "GGGHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RharID Then gaugeType = 2
                            Case "KOBAHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RkobID Then gaugeType = 3
                            Case "PPPHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RpstID Then gaugeType = 4
                            Case "FFFHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.KisoID Then gaugeType = 5
                                If JobData.PolygonArray(pd).LineID = CadLineID.KuiID Then gaugeType = 6
                            Case Else
                                Continue For
                        End Select

                        If gaugeType > 0 Then
                            doneCounts(gaugeType) += 1
                            If ShowGauge Then
                                ' Percentage of this gauge's polygons done. CInt rounds halves to
                                ' even, so 1 of 8 (12.5) shows 12 and 3 of 8 (37.5) shows 38.
                                BasicTool.GaugeProgress.GaugePercent(CInt(doneCounts(gaugeType) / totalCounts(gaugeType) * 100), gaugeTitles(gaugeType))
                            End If
                        End If

                        Select Case JobData.PolygonArray(pd).HaiFile
                            Case "CCCHAI", "FCCHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RhasID Or JobData.PolygonArray(pd).LineID = CadLineID.FhasID Then
                                    ' Each builder returns records from index 1. After appending,
                                    ' Det3DRec is set to DetailCount, the index of the polygon's
                                    ' last appended record. When the builder returned no record,
                                    ' the polygon keeps its previous Det3DRec.
                                    Dim columnDetails() As FileFormat.Detail3DArrayxStructure = DetailColumn.BuildDetails(JobData.PolygonArray(pd), "")
                                    AppendDetailArray(columnDetails)
                                    If UBound(columnDetails, 1) > 0 Then
                                        JobData.PolygonArray(pd).Det3DRec = DetailCount
                                    End If
                                End If
                            Case "GGGHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RharID Then
                                    Dim girderDetails() As FileFormat.Detail3DArrayxStructure = DetailGirder.CreateGirderDetails(pd, JobData.PolygonArray(pd), "")
                                    AppendDetailArray(girderDetails)
                                    If UBound(girderDetails, 1) > 0 Then
                                        JobData.PolygonArray(pd).Det3DRec = DetailCount
                                    End If
                                End If
                            Case "KOBAHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RkobID Then
                                    Dim beamDetails() As FileFormat.Detail3DArrayxStructure = DetailBeam.CreateDetails(pd, JobData.PolygonArray(pd), "")
                                    AppendDetailArray(beamDetails)
                                    If UBound(beamDetails, 1) > 0 Then
                                        JobData.PolygonArray(pd).Det3DRec = DetailCount
                                    End If
                                End If
                            Case "PPPHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.RpstID AndAlso UBound(DetailColumn.BuildDetailsFromPolygon(JobData.PolygonArray(pd), ""), 1) > 0 Then
                                    JobData.PolygonArray(pd).Det3DRec = DetailCount
                                End If
                            Case "FFFHAI"
                                If JobData.PolygonArray(pd).LineID = CadLineID.KisoID Then
                                    Dim kisoDetails() As FileFormat.Detail3DArrayxStructure = DetailKiso.BuildKisoRecords(JobData.PolygonArray(pd), "")
                                    AppendDetailArray(kisoDetails)
                                    If UBound(kisoDetails, 1) > 0 Then
                                        JobData.PolygonArray(pd).Det3DRec = DetailCount
                                    End If
                                End If
                                If JobData.PolygonArray(pd).LineID = CadLineID.KuiID Then
                                    Dim kuiDetails() As FileFormat.Detail3DArrayxStructure = DetailKiso.BuildKuiRecords(JobData.PolygonArray(pd), "")
                                    AppendDetailArray(kuiDetails)
                                    If UBound(kuiDetails, 1) > 0 Then
                                        JobData.PolygonArray(pd).Det3DRec = DetailCount
                                    End If
                                End If
                        End Select
                    Next pd

                    ' Drops the spare capacity left by AppendDetailArray so that the upper bound
                    ' equals DetailCount.
                    ReDim Preserve JobData.DetailArray(DetailCount)

                    '主筋接続・定着処理
                    For pz As Integer = 1 To Poly3D.PolygonCount
                        ' Connection pass, run only after the build pass has appended records for
                        ' every polygon. It uses gauges 7 to 9 with the totals copied earlier and
                        ' skips polygons from other source files.
                        gaugeType = 0
                        Select Case JobData.PolygonArray(pz).HaiFile
                            Case "CCCHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RhasID Then gaugeType = 7
                            Case "FCCHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.FhasID Then gaugeType = 7
                            Case "GGGHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RharID Then gaugeType = 8
                            Case "KOBAHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RkobID Then gaugeType = 9
                            Case Else
                                Continue For
                        End Select

                        If gaugeType > 0 Then
                            doneCounts(gaugeType) += 1
                            If ShowGauge Then
                                BasicTool.GaugeProgress.GaugePercent(CInt(doneCounts(gaugeType) / totalCounts(gaugeType) * 100), gaugeTitles(gaugeType))
                            End If
                        End If

                        Select Case JobData.PolygonArray(pz).HaiFile
                            Case "CCCHAI", "FCCHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RhasID Or JobData.PolygonArray(pz).LineID = CadLineID.FhasID Then
                                    ' PlateNutUse from the caller is passed on unchanged to the
                                    ' column and girder steps; the beam step does not receive it.
                                    DetailColumn.ApplyPlateNutRules(JobData.PolygonArray(pz), "", PlateNutUse)
                                End If
                            Case "GGGHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RharID Then
                                    DetailGirder.ApplyPlateNutLayout(pz, JobData.PolygonArray(pz), "", PlateNutUse)
                                End If
                            Case "KOBAHAI"
                                If JobData.PolygonArray(pz).LineID = CadLineID.RkobID Then
                                    DetailBeam.ApplyPolygons(pz, JobData.PolygonArray(pz), "")
                                End If
                        End Select
                    Next pz

                    ' Puts the untrimmed polygon clones back while keeping the Det3DRec values set
                    ' by the build pass. It must follow both passes, which would otherwise see
                    ' untrimmed girders.
                    KyoJyouReturn(savedPolygons)
                Else
                    ' Stored records are kept. Arrays saved by this method are trimmed before
                    ' saving, so the upper bound is the record count.
                    DetailCount = UBound(JobData.DetailArray, 1)
                End If
            End If
        End If

        ' Trims or creates the array at DetailCount. This also runs on the failure and no-polygon
        ' paths, which leaves at least a single empty slot.
        ReDim Preserve JobData.DetailArray(DetailCount)

        ' Saves only when records exist. Polygons are written with their Det3DRec links, then all
        ' records; JobInfo is then read, stamped with MakeVersionDetail3D and written back, so its
        ' other fields are kept.
        If DetailCount > 0 Then
            If IOjob = "" AndAlso IO.File.Exists(BasicTool.JobFile) Then
                IOjob = BasicTool.JobFile
            End If
            ' AutoAccess is turned off, and the database is opened and closed explicitly around
            ' the writes.
            Dim jobDb As New Database(IOjob, "") With {.AutoAccess = False}
            jobDb.Open()
            jobDb.WritePolygon3DArray(JobData.PolygonArray)
            jobDb.WriteDetail3DArray(0, JobData.DetailArray)
            jobDb.ReadJobInfo(JobData.JobInfo)
            JobData.JobInfo.DetailMakeVersion = MakeVersionDetail3D
            jobDb.WriteJobInfo(JobData.JobInfo)
            jobDb.Close()
        End If

        If ShowGauge Then
            BasicTool.GaugeProgress.GaugeClose()
            Application.DoEvents()
        End If

        ' The caller receives the shared JobData.DetailArray, so changes to the returned array
        ' change the job data as well.
        Return JobData.DetailArray

    End Function

    ''' <summary>
    ''' Appends records 1..UBound of details to JobData.DetailArray, skipping index 0 to match the
    ''' builders' 1-based layout. Nothing, or an array with only slot 0, appends nothing and leaves
    ''' DetailCount unchanged.
    ''' </summary>
    Private Shared Sub AppendDetailArray(details() As FileFormat.Detail3DArrayxStructure)

        If details IsNot Nothing Then
            For g As Integer = 1 To UBound(details, 1)
                DetailCount += 1
                ' Grows with headroom. With 1000 as the upper bound, the 1001st record raises it
                ' to 2001 (DetailCount + DetailGrowthStep), so the next thousand records need no
                ' resize.
                If DetailCount > UBound(JobData.DetailArray, 1) Then
                    ReDim Preserve JobData.DetailArray(DetailCount + DetailGrowthStep)
                End If
                JobData.DetailArray(DetailCount) = New FileFormat.Detail3DArrayxStructure
                JobData.DetailArray(DetailCount) = details(g).Clone
            Next g
        End If

    End Sub

    ''' <summary>
    ''' Collects a Clone of every record whose BzType equals the argument, in stored order from
    ''' index 1, with slot 0 left empty. The array is returned at its grown size. Its upper bound is
    ''' 0 when nothing matches, 1000 for up to 1000 matches, 2000 for up to 2000, and so on. The
    ''' slots after the last match keep their default value.
    ''' </summary>
    Public Function GetDetailArrayData(BzType As Integer) As FileFormat.Detail3DArrayxStructure()

        Dim count As Integer = 0
        Dim result(count) As FileFormat.Detail3DArrayxStructure
        ' Scans records 1..UBound, so it reads the array exactly as the last MakeDetail3D call
        ' left it.
        For h As Integer = 1 To UBound(JobData.DetailArray, 1)
            If JobData.DetailArray(h).BzType = BzType Then
                count += 1
                If UBound(result, 1) < count Then
                    ReDim Preserve result(UBound(result, 1) + DetailGrowthStep)
                End If
                result(count) = JobData.DetailArray(h).Clone
            End If
        Next h

        Return result

    End Function

    ''' <summary>
    ''' Chooses a multiplier from the bar diameter dia. Without La2010 mode the result depends on
    ''' kind. Kind 0 gives 3, 4 or 5, and kinds 1 and 2 give 5, 6 or 7, for diameters up to 16, up
    ''' to 38, and above. Any other kind returns 0. For example, dia 22 with kind 1 gives 6.
    ''' </summary>
    Friend Shared Function GetBarSpacingFactor(dia As Double, Optional kind As Integer = 1) As Double

        Dim factor As Double
        If Not IsLa2010Mode Then
            Select Case kind
                Case 0
                    If dia <= 16 Then
                        factor = 3
                    ElseIf dia <= 38 Then
                        factor = 4
                    Else
                        factor = 5
                    End If
                Case 1, 2
                    If dia <= 16 Then
                        factor = 5
                    ElseIf dia <= 38 Then
                        factor = 6
                    Else
                        factor = 7
                    End If
            End Select
        Else
            If dia <= 16 Then
                factor = 3
            ElseIf dia <= 29 Then
                factor = 4
            Else
                factor = 5
            End If

            ' In La2010 mode the configurable limits decide the result. With the defaults from
            ' SetDefaultSpacingFactors (limits 16 and 29, factors 3, 4 and 5), dia 22 gives 4 and
            ' dia 32 gives 5.
            If dia <= DiameterLowLimit Then
                factor = LowFactor
            ElseIf dia <= DiameterHighLimit Then
                factor = MidFactor
            Else
                factor = HighFactor
            End If

            If EnforceMinimumSpacing Then
                ' Raises the factor one step at a time until factor × dia reaches MinProduct. A
                ' zero diameter leaves the loop at once, because the product could never grow.
                ' With MinProduct 40 and dia 10 starting at factor 3, the product 30 is too small;
                ' factor 4 gives 40 and the loop stops.
                Do While factor * dia < MinProduct
                    If dia = 0 Then Exit Do
                    factor += 1
                Loop
            End If
        End If

        Return factor

    End Function

    ''' <summary>
    ''' Maps a bar size to its partner in a fixed table, such as 10 to 11, 22 to 25 and 41 to 46.
    ''' Any value not listed, including non-integers, comes back unchanged. ToSmallerBarSize holds
    ''' the reverse pairs, so a listed value survives a round trip through both.
    ''' </summary>
    Friend Shared Function ToLargerBarSize(x As Double) As Double

        Dim List As Double = x
        Select Case x
            Case 10
                List = 11
            Case 13
                List = 14
            Case 16
                List = 18
            Case 19
                List = 21
            Case 22
                List = 25
            Case 25
                List = 28
            Case 29
                List = 33
            Case 32
                List = 36
            Case 35
                List = 40
            Case 38
                List = 43
            Case 41
                List = 46
            Case Else
                List = x
        End Select

        Return List

    End Function

    ''' <summary>
    ''' Reverse of ToLargerBarSize: 11 to 10, 25 to 22, 46 to 41 and so on, with unlisted values
    ''' returned unchanged. 25 appears in both tables, as a key here (mapping to 22) and there
    ''' (mapping to 28).
    ''' </summary>
    Friend Shared Function ToSmallerBarSize(x As Double) As Double

        Dim List As Double = x
        Select Case x
            Case 11
                List = 10
            Case 14
                List = 13
            Case 18
                List = 16
            Case 21
                List = 19
            Case 25
                List = 22
            Case 28
                List = 25
            Case 33
                List = 29
            Case 36
                List = 32
            Case 40
                List = 35
            Case 43
                List = 38
            Case 46
                List = 41
            Case Else
                List = x
        End Select

        Return List

    End Function

    ''' <summary>
    ''' Plane through three points, written as Simb·x + Simc·y + Simd·z + Sime = 0. The normal is
    ''' the cross product of the edge vectors (p2 − p1) and (p3 − p1), and Sime is minus the dot
    ''' product of that normal with p1. For points (0,0,0), (1,0,0) and (0,1,0) this gives 0, 0, 1,
    ''' 0, the plane z = 0. Collinear or repeated points give all four values 0.
    ''' </summary>
    Friend Shared Sub ComputePlaneCoefficients(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, x3 As Double, y3 As Double, z3 As Double, ByRef Simb As Double, ByRef Simc As Double, ByRef Simd As Double, ByRef Sime As Double)

        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim E As Double
        Dim F As Double

        A = x2 - x1
        B = y2 - y1
        C = z2 - z1
        D = x3 - x1
        E = y3 - y1
        F = z3 - z1

        Simb = B * F - C * E
        Simc = C * D - A * F
        Simd = A * E - B * D

        Sime = -(x1 * (B * F - C * E) + y1 * (C * D - A * F) + z1 * (A * E - B * D))

    End Sub

    ''' <summary>
    ''' Plane with normal (D_x, D_Y, D_Z) through point (C_X, C_Y, C_Z), in the form PX·x + PY·y +
    ''' PZ·z + PN = 0. PN is minus the dot product of the normal with the point. Normal (0,0,1)
    ''' through (5,5,3) gives PN = −3, the plane z = 3. The normal is not normalised, and the result
    ''' is always True.
    ''' </summary>
    Friend Shared Function ComputePlaneFromNormal(D_x As Double, D_Y As Double, D_Z As Double, C_X As Double, C_Y As Double, C_Z As Double, ByRef PX As Double, ByRef PY As Double, ByRef PZ As Double, ByRef PN As Double) As Boolean

        PX = D_x
        PY = D_Y
        PZ = D_Z
        PN = -(PX * C_X + PY * C_Y + PZ * C_Z)

        Return True

    End Function

    ''' <summary>
    ''' Saves a clone of every polygon into SaveArray, leaving slot 0 empty, then trims the live
    ''' girder polygons (LineID RharID) with DetailGirder.TrimSolidsToGirder. Cloning comes first so
    ''' that the saved copies hold the untrimmed shapes.
    ''' </summary>
    Private Shared Sub KyoJyouCopy(ByRef SaveArray() As FileFormat.Polygon3DArrayxStructure)

        ReDim SaveArray(UBound(JobData.PolygonArray, 1))
        For L As Integer = 1 To UBound(JobData.PolygonArray, 1)
            SaveArray(L) = JobData.PolygonArray(L).Clone
            Select Case JobData.PolygonArray(L).LineID
                Case CadLineID.RharID
                    DetailGirder.TrimSolidsToGirder(L, JobData.PolygonArray(L))
            End Select
        Next L

    End Sub

    ''' <summary>
    ''' Restores each polygon from its saved clone while carrying over the Det3DRec set during
    ''' building, so record links survive the restore. SaveArray must match the current polygon
    ''' array in length, as KyoJyouCopy makes it within the same build.
    ''' </summary>
    Private Shared Sub KyoJyouReturn(ByVal SaveArray() As FileFormat.Polygon3DArrayxStructure)

        For L As Integer = 1 To UBound(SaveArray, 1)
            Dim DetRec As Integer = JobData.PolygonArray(L).Det3DRec
            JobData.PolygonArray(L) = SaveArray(L).Clone
            JobData.PolygonArray(L).Det3DRec = DetRec
        Next L

    End Sub

    ''' <summary>
    ''' Fills the Shared material tables from the job database, falling back to the table file for
    ''' L1/L2 controls and anchorage rows. It loads, in order: bar length rows, concrete strength
    ''' per member type and floor, bar grade and lengths per type, floor, kind, direction and size,
    ''' anchorage lengths for four girder types, and finally anchor tables and plate data. Later
    ''' sections read grids filled by earlier ones, so the order matters.
    ''' </summary>
    Private Shared Sub LoadRebarTables()

        Dim fc As Double, l1 As Double, l2 As Double, l3b As Double, l3sd As Double, l3sm As Double
        Dim matIndex As Integer, floor As Integer, floorFrom As Integer, floorTo As Integer, typeIndex As Integer, kind As Integer
        Dim concType As String = ""
        Dim staName As String = ""
        Dim barName As String = ""
        Dim barMate As String = ""

        MaterialTypeCount = 16
        MaterialTypeCount = 17
        MaterialTypeCount = 18

        ' Placeholder row 0 with its sub-arrays sized, so BarDetails is valid even when no enabled
        ' control exists.
        ReDim BarDetails(0)
        ReDim BarDetails(0).BarMat(4)
        ReDim BarDetails(0).JintL(1)
        ReDim BarDetails(0).IpanD(1)
        ReDim BarDetails(0).KobaD(1)
        ReDim BarDetails(0).SlabD(1)
        ReDim BarDetails(0).SlabL(1)
        ReDim BarDetails(0).IpanD_V(1)
        ReDim BarDetails(0).SlabD_V(1)
        ReDim BarDetails(0).SlabL_V(1)

        ReDim RebarL1L2Controls(0)
        ' The job database stays open until the end of this method and serves the L1/L2, MATESTD,
        ' MATEZS and BarLa reads.
        Dim jobDb As New Database(BasicTool.JobFile, "") With {.AutoAccess = False}
        jobDb.Open()
        jobDb.ReadRebarL1L2All(RebarL1L2Controls)
        Dim useTable As Boolean = False
        ' The job file counts as empty when the read gives Nothing or a single Nothing slot; the
        ' table file is then read instead.
        If RebarL1L2Controls Is Nothing Then
            useTable = True
        ElseIf UBound(RebarL1L2Controls, 1) = 0 AndAlso RebarL1L2Controls(0) Is Nothing Then
            useTable = True
        End If
        If useTable Then
            Dim tableDb As New Database(BasicTool.TableFile, "")
            tableDb.ReadTblRebarL1L2All(RebarL1L2Controls)
        End If

        Dim lenIndex As Integer
        Dim laRows() As FileFormat.BarLAxStructure

        For ctrl As Integer = 1 To UBound(RebarL1L2Controls, 1)
            ' Only the first control with UseFlag "1" is used, because of the Exit For below. It
            ' sets IsLa2010Mode and resizes BarDetails to that control's row count, with slot 0
            ' left as the ReDim allocates it.
            If RebarL1L2Controls(ctrl).UseFlag = "1" Then
                IsLa2010Mode = CBool(IIf(RebarL1L2Controls(ctrl).La2010 = 1, True, False))
                ReDim BarDetails(UBound(RebarL1L2Controls(ctrl).TblRebarL1L2, 1))
                For row As Integer = 1 To UBound(RebarL1L2Controls(ctrl).TblRebarL1L2, 1)
                    ReDim BarDetails(row).BarMat(4)
                    ReDim BarDetails(row).IpanD(1)
                    ReDim BarDetails(row).IpanD_V(1)
                    ReDim BarDetails(row).JintL(1)
                    ReDim BarDetails(row).KobaD(1)
                    ReDim BarDetails(row).SlabD(1)
                    ReDim BarDetails(row).SlabD_V(1)
                    ReDim BarDetails(row).SlabL(1)
                    ReDim BarDetails(row).SlabL_V(1)
                    With BarDetails(row)
                        .FcMin = RebarL1L2Controls(ctrl).TblRebarL1L2(row).Fc1
                        .FcMax = RebarL1L2Controls(ctrl).TblRebarL1L2(row).Fc2
                        .BarNum = 0
                        ' Copies BarMate slots 1..5 into BarMat 0..4 and counts the non-empty
                        ' ones. Gaps keep their position, so BarMate "A", "", "B", "", "" gives
                        ' BarNum 2, with the grades at BarMat(0) and BarMat(2).
                        .BarMat(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(1)
                        If .BarMat(0) <> "" Then .BarNum += 1
                        .BarMat(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(2)
                        If .BarMat(1) <> "" Then .BarNum += 1
                        .BarMat(2) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(3)
                        If .BarMat(2) <> "" Then .BarNum += 1
                        .BarMat(3) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(4)
                        If .BarMat(3) <> "" Then .BarNum += 1
                        .BarMat(4) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(5)
                        If .BarMat(4) <> "" Then .BarNum += 1

                        ' Both length sets, L123(0) and L123(1), are copied into slots 0 and 1 of
                        ' each per-length array.
                        .JintL(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L1
                        .IpanD(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L2
                        .KobaD(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L3B
                        .SlabD(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L3Sd
                        .SlabL(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L3Sm
                        .IpanD_V(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L2V
                        .SlabD_V(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L3Vd
                        .SlabL_V(0) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(0).L3Vm

                        .JintL(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L1
                        .IpanD(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L2
                        .KobaD(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L3B
                        .SlabD(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L3Sd
                        .SlabL(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L3Sm
                        .IpanD_V(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L2V
                        .SlabD_V(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L3Vd
                        .SlabL_V(1) = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(1).L3Vm
                    End With
                Next row
                Exit For
            End If
        Next ctrl

        'コンクリート強度
        ConcreteFcGrid = New ConcreteFcEntry(MaterialTypeCount, JobData.Nspz + 1, 1, 1) {}
        ' Every cell starts as an empty type with DefaultFc, so a type or floor that the job
        ' leaves blank still yields a strength.
        For mt As Integer = 1 To MaterialTypeCount
            For floor = 0 To JobData.Nspz + 1
                For kind = 0 To 1
                    For side As Integer = 0 To 1
                        ConcreteFcGrid(mt, floor, kind, side) = New ConcreteFcEntry With {.ConcType = "", .ConcFc = DefaultFc}
                    Next side
                Next kind
            Next floor
        Next mt

        JobData.MateFcStd = New FileFormat.MATESTDxStructure
        jobDb.ReadMATESTD(JobData.MateFcStd)
        JobData.MateFcZsBase = New FileFormat.MATESTDxStructure
        ReDim JobData.MateFcZs(JobData.Nspz + 1)
        For zs As Integer = 0 To JobData.Nspz + 1
            JobData.MateFcZs(zs) = New FileFormat.MATESTDxStructure
        Next zs
        jobDb.ReadMATEZS(JobData.MateFcZs, JobData.MateFcZsBase)

        ' Standard strengths per member type, applied to all floors 0..Nspz+1. Type indexes map to
        ' grades as 1→Grade01, 2→Grade03, 3→Grade05, 4→Grade07, 5..16→Grade08..Grade19, 17→VOID
        ' and 18→Grade06. A grade with an empty FcShu leaves the default in place.
        For matIndex = 1 To MaterialTypeCount
            floorFrom = 0
            floorTo = JobData.Nspz + 1
            typeIndex = matIndex
            concType = ""
            Select Case typeIndex
                Case 1
                    concType = JobData.MateFcStd.Grade01.FcShu
                    fc = JobData.MateFcStd.Grade01.Fc
                Case 2
                    concType = JobData.MateFcStd.Grade03.FcShu
                    fc = JobData.MateFcStd.Grade03.Fc
                Case 3
                    concType = JobData.MateFcStd.Grade05.FcShu
                    fc = JobData.MateFcStd.Grade05.Fc
                Case 4
                    concType = JobData.MateFcStd.Grade07.FcShu
                    fc = JobData.MateFcStd.Grade07.Fc
                Case 5
                    concType = JobData.MateFcStd.Grade08.FcShu
                    fc = JobData.MateFcStd.Grade08.Fc
                Case 6
                    concType = JobData.MateFcStd.Grade09.FcShu
                    fc = JobData.MateFcStd.Grade09.Fc
                Case 7
                    concType = JobData.MateFcStd.Grade10.FcShu
                    fc = JobData.MateFcStd.Grade10.Fc
                Case 8
                    concType = JobData.MateFcStd.Grade11.FcShu
                    fc = JobData.MateFcStd.Grade11.Fc
                Case 9
                    concType = JobData.MateFcStd.Grade12.FcShu
                    fc = JobData.MateFcStd.Grade12.Fc
                Case 10
                    concType = JobData.MateFcStd.Grade13.FcShu
                    fc = JobData.MateFcStd.Grade13.Fc
                Case 11
                    concType = JobData.MateFcStd.Grade14.FcShu
                    fc = JobData.MateFcStd.Grade14.Fc
                Case 12
                    concType = JobData.MateFcStd.Grade15.FcShu
                    fc = JobData.MateFcStd.Grade15.Fc
                Case 13
                    concType = JobData.MateFcStd.Grade16.FcShu
                    fc = JobData.MateFcStd.Grade16.Fc
                Case 14
                    concType = JobData.MateFcStd.Grade17.FcShu
                    fc = JobData.MateFcStd.Grade17.Fc
                Case 15
                    concType = JobData.MateFcStd.Grade18.FcShu
                    fc = JobData.MateFcStd.Grade18.Fc
                Case 16
                    concType = JobData.MateFcStd.Grade19.FcShu
                    fc = JobData.MateFcStd.Grade19.Fc
                Case 17
                    concType = JobData.MateFcStd.VOID.FcShu
                    fc = JobData.MateFcStd.VOID.Fc
                Case 18
                    concType = JobData.MateFcStd.Grade06.FcShu
                    fc = JobData.MateFcStd.Grade06.Fc
            End Select
            For floor = floorFrom To floorTo
                For kind = 0 To 1
                    For side As Integer = 0 To 1
                        If concType <> "" Then
                            ConcreteFcGrid(typeIndex, floor, kind, side).ConcType = concType
                            ConcreteFcGrid(typeIndex, floor, kind, side).ConcFc = fc
                        End If
                    Next side
                Next kind
            Next floor
        Next matIndex

        '階別
        For matIndex = 1 To UBound(JobData.MateFcZs, 1)
            ' Per-floor strengths then replace the standard ones. The MATEZS entry at index n
            ' applies to floor n only, for floors 1..UBound(MateFcZs), which is Nspz+1. Floor 0
            ' keeps the standard values, and an empty FcShu again leaves the cell unchanged.
            floorFrom = matIndex
            floorTo = matIndex
            For floor = floorFrom To floorTo
                For mt As Integer = 1 To MaterialTypeCount
                    typeIndex = mt
                    concType = ""
                    Select Case typeIndex
                        Case 1
                            concType = JobData.MateFcZs(matIndex).Grade01.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade01.Fc
                        Case 2
                            concType = JobData.MateFcZs(matIndex).Grade03.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade03.Fc
                        Case 3
                            concType = JobData.MateFcZs(matIndex).Grade05.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade05.Fc
                        Case 4
                            concType = JobData.MateFcZs(matIndex).Grade07.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade07.Fc
                        Case 5
                            concType = JobData.MateFcZs(matIndex).Grade08.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade08.Fc
                        Case 6
                            concType = JobData.MateFcZs(matIndex).Grade09.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade09.Fc
                        Case 7
                            concType = JobData.MateFcZs(matIndex).Grade10.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade10.Fc
                        Case 8
                            concType = JobData.MateFcZs(matIndex).Grade11.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade11.Fc
                        Case 9
                            concType = JobData.MateFcZs(matIndex).Grade12.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade12.Fc
                        Case 10
                            concType = JobData.MateFcZs(matIndex).Grade13.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade13.Fc
                        Case 11
                            concType = JobData.MateFcZs(matIndex).Grade14.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade14.Fc
                        Case 12
                            concType = JobData.MateFcZs(matIndex).Grade15.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade15.Fc
                        Case 13
                            concType = JobData.MateFcZs(matIndex).Grade16.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade16.Fc
                        Case 14
                            concType = JobData.MateFcZs(matIndex).Grade17.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade17.Fc
                        Case 15
                            concType = JobData.MateFcZs(matIndex).Grade18.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade18.Fc
                        Case 16
                            concType = JobData.MateFcZs(matIndex).Grade19.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade19.Fc
                        Case 17
                            concType = JobData.MateFcZs(matIndex).VOID.FcShu
                            fc = JobData.MateFcZs(matIndex).VOID.Fc
                        Case 18
                            concType = JobData.MateFcZs(matIndex).Grade06.FcShu
                            fc = JobData.MateFcZs(matIndex).Grade06.Fc
                    End Select
                    For kind = 0 To 1
                        For side As Integer = 0 To 1
                            If concType <> "" Then
                                ConcreteFcGrid(mt, floor, kind, side).ConcType = concType
                                ConcreteFcGrid(mt, floor, kind, side).ConcFc = fc
                            End If
                        Next side
                    Next kind
                Next mt
            Next floor
        Next matIndex

        '鉄筋材質
        RebarDetailGrid = New RebarDetailEntry(MaterialTypeCount, JobData.Nspz + 1, 2, 1, 12) {}
        ' The bar grids are reallocated at MaterialTypeCount by the current Nspz and filled with
        ' defaults before job values are written over them.
        RebarDetailByFloor = New RebarDetailEntry(MaterialTypeCount, JobData.Nspz + 1) {}
        ReBarMateGrid = New REMateMateStructure(MaterialTypeCount, JobData.Nspz + 1, 2, 1, 12) {}
        For mt As Integer = 1 To MaterialTypeCount
            For floor = 0 To JobData.Nspz + 1
                For kind = 0 To 2
                    For dir As Integer = 0 To 1
                        For size As Integer = 1 To 12
                            ' Defaults for every cell: grade DefaultRebarGrade, with BarDiameters
                            ' 40, BarPitches 35, CoverDepths 25, HookLengths 10 and SlabLengths
                            ' 150 in both slots. RebarDetailByFloor gets the grade "L" instead.
                            RebarDetailGrid(mt, floor, kind, dir, size) = New RebarDetailEntry With {.RebarGrade = DefaultRebarGrade}
                            RebarDetailByFloor(mt, floor) = New RebarDetailEntry With {.RebarGrade = "L"}
                            ReBarMateGrid(mt, floor, kind, dir, size) = New REMateMateStructure With {.ReBarMate = DefaultRebarGrade}
                            ' Type 17 differs from the other defaults: BarPitches are 25 in slot 0
                            ' and 40 in slot 1, and HookLengths are 20 in both slots.
                            If mt = 17 Then
                                RebarDetailGrid(mt, floor, kind, dir, size).BarDiameters(0) = 40
                                RebarDetailGrid(mt, floor, kind, dir, size).BarDiameters(1) = 40
                                RebarDetailGrid(mt, floor, kind, dir, size).BarPitches(0) = 25
                                RebarDetailGrid(mt, floor, kind, dir, size).BarPitches(1) = 40
                                RebarDetailGrid(mt, floor, kind, dir, size).CoverDepths(0) = 25
                                RebarDetailGrid(mt, floor, kind, dir, size).CoverDepths(1) = 25
                                RebarDetailGrid(mt, floor, kind, dir, size).HookLengths(0) = 20
                                RebarDetailGrid(mt, floor, kind, dir, size).HookLengths(1) = 20
                                RebarDetailGrid(mt, floor, kind, dir, size).SlabLengths(0) = 150
                                RebarDetailGrid(mt, floor, kind, dir, size).SlabLengths(1) = 150
                                RebarDetailByFloor(mt, floor).BarDiameters(0) = 40
                                RebarDetailByFloor(mt, floor).BarDiameters(1) = 40
                                RebarDetailByFloor(mt, floor).BarPitches(0) = 25
                                RebarDetailByFloor(mt, floor).BarPitches(1) = 40
                                RebarDetailByFloor(mt, floor).CoverDepths(0) = 25
                                RebarDetailByFloor(mt, floor).CoverDepths(1) = 25
                                RebarDetailByFloor(mt, floor).HookLengths(0) = 20
                                RebarDetailByFloor(mt, floor).HookLengths(1) = 20
                                RebarDetailByFloor(mt, floor).SlabLengths(0) = 150
                                RebarDetailByFloor(mt, floor).SlabLengths(1) = 150
                            Else
                                For side As Integer = 0 To 1
                                    RebarDetailGrid(mt, floor, kind, dir, size).BarDiameters(side) = 40
                                    RebarDetailGrid(mt, floor, kind, dir, size).BarPitches(side) = 35
                                    RebarDetailGrid(mt, floor, kind, dir, size).CoverDepths(side) = 25
                                    RebarDetailGrid(mt, floor, kind, dir, size).HookLengths(side) = 10
                                    RebarDetailGrid(mt, floor, kind, dir, size).SlabLengths(side) = 150
                                    RebarDetailByFloor(mt, floor).BarDiameters(side) = 40
                                    RebarDetailByFloor(mt, floor).BarPitches(side) = 35
                                    RebarDetailByFloor(mt, floor).CoverDepths(side) = 25
                                    RebarDetailByFloor(mt, floor).HookLengths(side) = 10
                                    RebarDetailByFloor(mt, floor).SlabLengths(side) = 150
                                Next side
                            End If
                        Next size
                    Next dir
                Next kind
            Next floor
        Next mt

        ' Fills RebarDetailGrid and ReBarMateGrid through LoadRebarMaterial with lenIndex 0 for
        ' every floor, kind loop value, direction and listed size name. LoadRebarMaterial resets
        ' concType and fc on entry, so the strengths chosen in the Select below are replaced by
        ' its own lookup.
        lenIndex = 0
        For mt As Integer = 1 To MaterialTypeCount
            typeIndex = mt
            concType = ""
            Select Case typeIndex
                Case 1
                    staName = "FFFSTA"
                    concType = JobData.MateFcStd.Grade01.FcShu
                    fc = JobData.MateFcStd.Grade01.Fc
                Case 2
                    concType = JobData.MateFcStd.Grade03.FcShu
                    fc = JobData.MateFcStd.Grade03.Fc
                Case 3
                    concType = JobData.MateFcStd.Grade05.FcShu
                    fc = JobData.MateFcStd.Grade05.Fc
                Case 4
                    concType = JobData.MateFcStd.Grade07.FcShu
                    fc = JobData.MateFcStd.Grade07.Fc
                Case 5
                    concType = JobData.MateFcStd.Grade08.FcShu
                    fc = JobData.MateFcStd.Grade08.Fc
                Case 6
                    concType = JobData.MateFcStd.Grade09.FcShu
                    fc = JobData.MateFcStd.Grade09.Fc
                Case 7
                    concType = JobData.MateFcStd.Grade10.FcShu
                    fc = JobData.MateFcStd.Grade10.Fc
                Case 8
                    concType = JobData.MateFcStd.Grade11.FcShu
                    fc = JobData.MateFcStd.Grade11.Fc
                Case 9
                    concType = JobData.MateFcStd.Grade12.FcShu
                    fc = JobData.MateFcStd.Grade12.Fc
                Case 10
                    concType = JobData.MateFcStd.Grade13.FcShu
                    fc = JobData.MateFcStd.Grade13.Fc
                Case 11
                    concType = JobData.MateFcStd.Grade14.FcShu
                    fc = JobData.MateFcStd.Grade14.Fc
                Case 12
                    concType = JobData.MateFcStd.Grade15.FcShu
                    fc = JobData.MateFcStd.Grade15.Fc
                Case 13
                    concType = JobData.MateFcStd.Grade16.FcShu
                    fc = JobData.MateFcStd.Grade16.Fc
                Case 14
                    concType = JobData.MateFcStd.Grade17.FcShu
                    fc = JobData.MateFcStd.Grade17.Fc
                Case 15
                    concType = JobData.MateFcStd.Grade18.FcShu
                    fc = JobData.MateFcStd.Grade18.Fc
                Case 16
                    concType = JobData.MateFcStd.Grade19.FcShu
                    fc = JobData.MateFcStd.Grade19.Fc
                Case 17
                    concType = JobData.MateFcStd.VOID.FcShu
                    fc = JobData.MateFcStd.VOID.Fc
                Case 18
                    concType = JobData.MateFcStd.Grade06.FcShu
                    fc = JobData.MateFcStd.Grade06.Fc
            End Select
            For floor = 0 To JobData.Nspz + 1
                For kind = 0 To 2
                    For dir As Integer = 0 To 1
                        For size As Integer = 1 To 12
                            Select Case size
                                Case 1
                                    barName = "D9"
                                Case 2
                                    barName = "D10"
                                Case 3
                                    barName = "D13"
                                Case 4
                                    barName = "D16"
                                Case 5
                                    barName = "D19"
                                Case 6
                                    barName = "D22"
                                Case 7
                                    barName = "D25"
                                Case 8
                                    barName = "D29"
                                Case 9
                                    barName = "D32"
                                Case 10
                                    barName = "D35"
                                Case 11
                                    barName = "D38"
                                Case 12
                                    barName = "D41"
                            End Select
                            ' Called with the member name held in staName and kind 0. A size name
                            ' that LoadRebarMaterial does not recognise returns before anything is
                            ' stored, leaving that cell at its default.
                            LoadRebarMaterial(floor, staName, 0, dir, lenIndex, concType, fc, barMate, l1, l2, l3b, l3sd, l3sm, barName)
                        Next size
                    Next dir
                Next kind
            Next floor
        Next mt

        '定着長
        LaTable = New Double(JobData.Nspz + 1, 4, 1, 12) {}
        ' Anchorage rows, read from the job file, or from the table file when the job has none.
        ReDim laRows(0)
        jobDb.ReadBarLa(laRows)
        ' useTable still holds its value from the L1/L2 read. When that read fell back to the
        ' table file, these rows come from the table file as well.
        If laRows Is Nothing Then
            useTable = True
        ElseIf laRows(0) Is Nothing Then
            useTable = True
        End If
        If useTable Then
            Dim laTableDb As New Database(BasicTool.TableFile, "")
            laTableDb.ReadTblBarLa(laRows)
        End If

        ' Resets the La2010 thresholds and factors used by GetBarSpacingFactor.
        SetDefaultSpacingFactors()

        For floor = 0 To JobData.Nspz + 1
            ' Type indexes 1..4 follow the girder names in the same order as GetLaValue, which
            ' reads LaTable(floor, type, direction, size).
            For beamType As Integer = 1 To 4
                Select Case beamType
                    Case 1
                        staName = "FGGSTA"
                    Case 2
                        staName = "CFGSTA"
                    Case 3
                        staName = "GGGSTA"
                    Case 4
                        staName = "CGGSTA"
                End Select
                ' Concrete strength for this floor and girder type, taken from ConcreteFcGrid at
                ' kind 0 and direction 0, so both directions and all sizes share it.
                GetConcreteFc(floor, staName, 0, 0, 0, concType, fc)
                For dir As Integer = 0 To 1
                    For size As Integer = 1 To 12
                        Select Case size
                            Case 1
                                barName = "D9"
                            Case 2
                                barName = "D10"
                            Case 3
                                barName = "D13"
                            Case 4
                                barName = "D16"
                            Case 5
                                barName = "D19"
                            Case 6
                                barName = "D22"
                            Case 7
                                barName = "D25"
                            Case 8
                                barName = "D29"
                            Case 9
                                barName = "D32"
                            Case 10
                                barName = "D35"
                            Case 11
                                barName = "D38"
                            Case 12
                                barName = "D41"
                        End Select
                        ' Grade for this direction and size, read back from ReBarMateGrid, which
                        ' the LoadRebarMaterial calls above filled.
                        GetRebarGrade(floor, staName, 0, dir, barMate, barName)
                        ' The first anchorage row whose Fc range contains fc and whose non-empty
                        ' grade slots include barMate supplies the La value; spaces are removed
                        ' from both sides before comparing. GoTo then leaves both row loops at
                        ' once. For fc 24, a row covering 21 to 27 with a matching grade gives its
                        ' La. When no row matches, the cell stays 0, which GetLaValue replaces
                        ' with 20.
                        For matIndex = 1 To UBound(laRows, 1)
                            If laRows(matIndex).Fc1 <= fc And fc <= laRows(matIndex).Fc2 Then
                                For mate As Integer = 0 To 4
                                    If SCLib4.RemoveSpaces(laRows(matIndex).BarMate(mate)) <> "" And SCLib4.RemoveSpaces(laRows(matIndex).BarMate(mate)) = SCLib4.RemoveSpaces(barMate) Then
                                        LaTable(floor, beamType, dir, size) = laRows(matIndex).La
                                        GoTo NextBarSize
                                    End If
                                Next mate
                            End If
                        Next matIndex
NextBarSize:
                    Next size
                Next dir
            Next beamType
        Next floor

        ' BarDetails is released and the job database closed. The steps below read build settings
        ' from JobData, and LoadPlateTexts opens its own databases.
        BarDetails = Nothing
        jobDb.Close()

        InitAnchorTable3D(AnchorTable3D)
        InitAnchorTable2D(AnchorTable2D)
        LoadPlateTexts(PlateTexts)

    End Sub

    ''' <summary>
    ''' Sets thresholds 16 and 29 with factors 3, 4 and 5 for the La2010 branch of
    ''' GetBarSpacingFactor, plus DefaultCoverSetting 8. Earlier values are overwritten each time
    ''' LoadRebarTables runs.
    ''' </summary>
    Private Shared Sub SetDefaultSpacingFactors()

        DefaultCoverSetting = 8
        DiameterLowLimit = 16
        DiameterHighLimit = 29
        LowFactor = 3
        MidFactor = 4
        HighFactor = 5

    End Sub

    ''' <summary>
    ''' Row 0 takes the girder bottom anchor settings only at floors 0 (Top) and 1 (Btm); the other
    ''' cells of row 0 stay 0. Rows 1..8 take GBtmAnchor at every floor 0..Nspz.
    ''' </summary>
    Private Shared Sub InitAnchorTable2D(ByRef table(,) As Integer)

        table = New Integer(8, JobData.Nspz) {}
        table(0, 0) = JobData.BuildSettings.GirderBottomAnchor.Top
        table(0, 1) = JobData.BuildSettings.GirderBottomAnchor.Btm
        For kind As Integer = 1 To 8
            For floor As Integer = 0 To JobData.Nspz
                table(kind, floor) = JobData.BuildSettings.Rebar.GBtmAnchor
            Next floor
        Next kind

    End Sub

    ''' <summary>
    ''' Sets slot 0 and slot 2 for each kind and floor, leaving slot 1 at 0. Kinds 1, 2, 4 and 5 get
    ''' 0 and 1, while kinds 3, 6 and 7 get 2 and 1. Kind 2 starts at floor 1, and only kind 3 also
    ''' covers floor Nspz+1; uncovered floors stay all 0.
    ''' </summary>
    Private Shared Sub InitAnchorTable3D(ByRef table(,,) As Integer)

        table = New Integer(7, JobData.Nspz + 1, 2) {}
        Dim kind As Integer = 1
        Dim floor As Integer
        For floor = 0 To JobData.Nspz
            table(kind, floor, 0) = 0
            table(kind, floor, 2) = 1
        Next floor

        kind = 2
        For floor = 1 To JobData.Nspz
            table(kind, floor, 0) = 0
            table(kind, floor, 2) = 1
        Next floor

        kind = 3
        For floor = 0 To JobData.Nspz + 1
            table(kind, floor, 0) = 2
            table(kind, floor, 2) = 1
        Next floor

        kind = 4
        For floor = 0 To JobData.Nspz
            table(kind, floor, 0) = 0
            table(kind, floor, 2) = 1
        Next floor

        kind = 5
        For floor = 0 To JobData.Nspz
            table(kind, floor, 0) = 0
            table(kind, floor, 2) = 1
        Next floor

        kind = 6
        For floor = 0 To JobData.Nspz
            table(kind, floor, 0) = 2
            table(kind, floor, 2) = 1
        Next floor

        kind = 7
        For floor = 0 To JobData.Nspz
            table(kind, floor, 0) = 2
            table(kind, floor, 2) = 1
        Next floor

        ' Normalisation runs before the last override, so kind 1 at floor 0 ends with slot 2 set
        ' to 0 whatever it did.
        NormalizeAnchorTable3D(table)

        kind = 1
        floor = 0
        table(kind, floor, 2) = 0

    End Sub

    ''' <summary>
    ''' Plate data from the first control with UseFlag "1", taken from the job file or, when that
    ''' returns nothing, from the table file. Rows keep their indexes. When no enabled control is
    ''' found, plates keeps the single empty slot from the ReDim, and TryGetPlateData then finds
    ''' nothing.
    ''' </summary>
    Private Shared Sub LoadPlateTexts(ByRef plates() As FileFormat.TkPlatexStructure)

        Dim ctrls() As FileFormat.TkPlateCtrlxStructure = Nothing
        ReDim plates(0)
        Dim jobDb As New Database(BasicTool.JobFile, "")
        jobDb.ReadTkPlateAll(ctrls)
        Dim found As Boolean = True
        If ctrls Is Nothing Then
            found = False
        ElseIf ctrls.Length = 0 Then
            found = False
        End If
        If Not found Then
            Dim tableDb As New Database(BasicTool.TableFile, "")
            tableDb.ReadTblTkPlateAll(ctrls)
            found = True
            If ctrls Is Nothing Then
                found = False
            ElseIf ctrls.Length = 0 Then
                found = False
            End If
        End If

        If found Then
            ' Rows are cloned one by one from index 1, so slot 0 of plates stays empty and Return
            ' ends the search at the first enabled control.
            For i As Integer = 1 To UBound(ctrls, 1)
                If ctrls(i).UseFlag = "1" Then
                    ReDim plates(UBound(ctrls(i).TblTkPlate, 1))
                    For k As Integer = 1 To UBound(ctrls(i).TblTkPlate, 1)
                        plates(k) = ctrls(i).TblTkPlate(k).Clone
                    Next k
                    Return
                End If
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Rule: a slot 0 value of 1 becomes 2 when slot 1 of the same kind and floor is 0. It covers
    ''' kinds 1..7 over floors 0..Nspz+1, and slot 2 is never touched.
    ''' </summary>
    Private Shared Sub NormalizeAnchorTable3D(ByRef table(,,) As Integer)

        For floor As Integer = 0 To JobData.Nspz + 1
            For kind As Integer = 1 To 7
                If table(kind, floor, 0) = 1 And table(kind, floor, 1) = 0 Then
                    table(kind, floor, 0) = 2
                End If
            Next kind
        Next floor

    End Sub

    ''' <summary>
    ''' Looks up type and strength in ConcreteFcGrid for a member name and floor. CCCSTA, PPPSTA and
    ''' FCCSTA all read type 3, and CCCCFT reads type 18. An unknown name returns an empty type with
    ''' DefaultFc.
    ''' </summary>
    Private Shared Sub GetConcreteFc(floor As Integer, buzai As String, kind As Integer, direction As Integer, lenIndex As Integer, ByRef concType As String, ByRef concFc As Double)

        concType = ""
        concFc = DefaultFc
        Dim typeIndex As Integer
        Dim floorIndex As Integer
        Select Case buzai
            Case "FFFSTA"
                typeIndex = 1
            Case "NNNSTA"
                typeIndex = 2
            Case "CCCSTA"
                typeIndex = 3
            Case "PPPSTA"
                typeIndex = 3
            Case "FGGSTA"
                typeIndex = 5
            Case "CFGSTA"
                typeIndex = 6
            Case "GGGSTA"
                typeIndex = 7
            Case "CGGSTA"
                typeIndex = 8
            Case "FBBSTA"
                typeIndex = 9
            Case "CFBSTA"
                typeIndex = 10
            Case "BBBSTA"
                typeIndex = 11
            Case "CBBSTA"
                typeIndex = 12
            Case "WWWSTA"
                typeIndex = 13
            Case "OWWSTA"
                typeIndex = 14
            Case "SSSSTA"
                typeIndex = 15
            Case "SSSFKS"
                typeIndex = 16
            Case "VOIDSTA"
                typeIndex = 17
            Case "FCCSTA"
                typeIndex = 3
            Case "CCCCFT"
                typeIndex = 18
            Case Else
                Return
        End Select

        floorIndex = floor
        ' Only a floor in 0..Nspz+1 reads the grid; otherwise the empty type and DefaultFc set
        ' above are returned. Clearing entry afterwards only drops the local reference.
        If Not (floorIndex < 0 Or JobData.Nspz + 1 < floorIndex) AndAlso Not (kind < 0 And 1 < kind) AndAlso Not (direction < 0 And 2 < direction) Then
            Dim entry As ConcreteFcEntry = ConcreteFcGrid(typeIndex, floorIndex, kind, direction)
            concType = entry.ConcType
            concFc = entry.ConcFc
            entry = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Resolves the bar grade and four lengths for a member name, floor, kind (0..2), direction and
    ''' bar size, then stores them into RebarDetailGrid and ReBarMateGrid at slot lenIndex. Outputs
    ''' start as DefaultFc, DefaultRebarGrade and lengths 40, 35, 25, 10, 150. Returns for an
    ''' unknown size or prefix leave the outputs at these values.
    ''' </summary>
    Private Shared Sub LoadRebarMaterial(floor As Integer, buzai As String, kind As Integer, direction As Integer, lenIndex As Integer, ByRef concType As String, ByRef concFc As Double, ByRef barMate As String, ByRef l1 As Double, ByRef l2 As Double, ByRef l3b As Double, ByRef l3sd As Double, ByRef l3sm As Double, Optional ByRef barName As String = "D25")

        Dim sizeIndex As Integer
        Dim isStud As Boolean = False
        concType = ""
        concFc = DefaultFc
        barMate = DefaultRebarGrade
        l1 = 40
        l2 = 35
        l3b = 25
        l3sd = 10
        l3sm = 150
        Dim typeIndex As Integer
        Dim floorIndex As Integer
        Dim dirIndex As Integer
        Dim prefix As String
        Dim sizeName As String
        Dim stdBarMate As String

        Select Case buzai
            Case "VOIDSTA"
                ' VOIDSTA: lenIndex 0 gives l2 25 and any other value gives 40; l3sd and l3sm
                ' become 20 and 150 in both cases.
                If lenIndex = 0 Then
                    l2 = 25
                    l3sd = 20
                    l3sm = 150
                Else
                    l2 = 40
                    l3sd = 20
                    l3sm = 150
                End If
        End Select

        floorIndex = floor
        If Not (floorIndex < 0 Or JobData.Nspz + 1 < floorIndex) AndAlso Not (kind < 0 And 2 < kind) AndAlso Not (direction < 0 And 2 < direction) Then
            ' Bar name parsing. The first character is the prefix, and a plain positive number
            ' gains a D, so "25" becomes "D25". D sizes map from D10→1 up to D41→11 and D51→12, so
            ' D25 is 6; any other D size returns without storing. A U prefix sets isStud, any
            ' other prefix returns, and an empty name defaults to size 7.
            If barName <> "" Then
                prefix = Left(barName, 1)
                sizeName = SCLib4.RemoveSpaces(barName)
                Dim parsedSize As Integer
                If prefix <> "D" AndAlso Integer.TryParse(SCLib4.RemoveSpaces(barName), parsedSize) AndAlso parsedSize > 0 Then
                    prefix = "D"
                    sizeName = prefix & barName
                End If
                If InStr(prefix, "D") > 0 Then
                    Select Case sizeName
                        Case "D10"
                            sizeIndex = 1
                        Case "D13"
                            sizeIndex = 2
                        Case "D16"
                            sizeIndex = 3
                        Case "D19"
                            sizeIndex = 4
                        Case "D22"
                            sizeIndex = 5
                        Case "D25"
                            sizeIndex = 6
                        Case "D29"
                            sizeIndex = 7
                        Case "D32"
                            sizeIndex = 8
                        Case "D35"
                            sizeIndex = 9
                        Case "D38"
                            sizeIndex = 10
                        Case "D41"
                            sizeIndex = 11
                        Case "D51"
                            sizeIndex = 12
                        Case Else
                            Return
                    End Select
                ElseIf InStr(prefix, "U") > 0 Then
                    isStud = True
                Else
                    Return
                End If
            Else
                sizeIndex = 7
            End If

            ' Fallbacks before the member-specific choice: the strength comes from Grade05 and the
            ' standard grade from MateRebarStd(1).RebarSet05.Main. Direction 2 is folded into 0,
            ' so only directions 0 and 1 index the grids.
            stdBarMate = JobData.MateRebarStd(1).RebarSet05.Main.BarMate
            concType = JobData.MateFcStd.Grade05.FcShu
            concFc = JobData.MateFcStd.Grade05.Fc
            If direction = 2 Then
                dirIndex = 0
            Else
                dirIndex = direction
            End If

            ' Each member name fixes the grid type index, the concrete grade and the rebar set in
            ' MateRebarZs for this floor and size. Kind 0 picks Main, 1 picks Hokyo and 2 picks
            ' Other. Type indexes 5..12 use directional sets and pick the X or Y entry by
            ' dirIndex. An unknown member returns with the Grade05 strength already in the
            ' outputs.
            Select Case buzai
                Case "FFFSTA"
                    typeIndex = 1
                    concType = JobData.MateFcStd.Grade01.FcShu
                    concFc = JobData.MateFcStd.Grade01.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet01.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet01.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet01.Other.BarMate
                    End Select
                Case "NNNSTA"
                    typeIndex = 2
                    concType = JobData.MateFcStd.Grade03.FcShu
                    concFc = JobData.MateFcStd.Grade03.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet03.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet03.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet03.Other.BarMate
                    End Select
                Case "CCCSTA"
                    typeIndex = 3
                    concType = JobData.MateFcStd.Grade05.FcShu
                    concFc = JobData.MateFcStd.Grade05.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Other.BarMate
                    End Select
                Case "PPPSTA"
                    typeIndex = 4
                    concType = JobData.MateFcStd.Grade07.FcShu
                    concFc = JobData.MateFcStd.Grade07.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet07.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet07.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet07.Other.BarMate
                    End Select
                Case "FGGSTA"
                    typeIndex = 5
                    concType = JobData.MateFcStd.Grade08.FcShu
                    concFc = JobData.MateFcStd.Grade08.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet01.OtherY.BarMate
                            End If
                    End Select
                Case "CFGSTA"
                    typeIndex = 6
                    concType = JobData.MateFcStd.Grade09.FcShu
                    concFc = JobData.MateFcStd.Grade09.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet02.OtherY.BarMate
                            End If
                    End Select
                Case "GGGSTA"
                    typeIndex = 7
                    concType = JobData.MateFcStd.Grade10.FcShu
                    concFc = JobData.MateFcStd.Grade10.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet03.OtherY.BarMate
                            End If
                    End Select
                Case "CGGSTA"
                    typeIndex = 8
                    concType = JobData.MateFcStd.Grade11.FcShu
                    concFc = JobData.MateFcStd.Grade11.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet04.OtherY.BarMate
                            End If
                    End Select
                Case "FBBSTA"
                    typeIndex = 9
                    concType = JobData.MateFcStd.Grade12.FcShu
                    concFc = JobData.MateFcStd.Grade12.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet05.OtherY.BarMate
                            End If
                    End Select
                Case "CFBSTA"
                    typeIndex = 10
                    concType = JobData.MateFcStd.Grade13.FcShu
                    concFc = JobData.MateFcStd.Grade13.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet06.OtherY.BarMate
                            End If
                    End Select
                Case "BBBSTA"
                    typeIndex = 11
                    concType = JobData.MateFcStd.Grade14.FcShu
                    concFc = JobData.MateFcStd.Grade14.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet07.OtherY.BarMate
                            End If
                    End Select
                Case "CBBSTA"
                    typeIndex = 12
                    concType = JobData.MateFcStd.Grade15.FcShu
                    concFc = JobData.MateFcStd.Grade15.Fc
                    Select Case kind
                        Case 0
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.MainX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.MainY.BarMate
                            End If
                        Case 1
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.HokyoX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.HokyoY.BarMate
                            End If
                        Case 2
                            If dirIndex = 0 Then
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.OtherX.BarMate
                            Else
                                stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).DirectionalSet08.OtherY.BarMate
                            End If
                    End Select
                Case "WWWSTA"
                    typeIndex = 13
                    concType = JobData.MateFcStd.Grade16.FcShu
                    concFc = JobData.MateFcStd.Grade16.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet08.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet08.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet08.Other.BarMate
                    End Select
                Case "OWWSTA"
                    typeIndex = 14
                    concType = JobData.MateFcStd.Grade17.FcShu
                    concFc = JobData.MateFcStd.Grade17.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet09.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet09.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet09.Other.BarMate
                    End Select
                ' SSSSTA and SSSFKS, like VOIDSTA below, use one grade for every kind.
                Case "SSSSTA"
                    typeIndex = 15
                    concType = JobData.MateFcStd.Grade18.FcShu
                    concFc = JobData.MateFcStd.Grade18.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec01.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec01.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec01.BarMate
                    End Select
                Case "SSSFKS"
                    typeIndex = 16
                    concType = JobData.MateFcStd.Grade19.FcShu
                    concFc = JobData.MateFcStd.Grade19.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec02.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec02.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).Spec02.BarMate
                    End Select
                Case "VOIDSTA"
                    typeIndex = 17
                    concType = JobData.MateFcStd.VOID.FcShu
                    concFc = JobData.MateFcStd.VOID.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).VOID.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).VOID.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).VOID.BarMate
                    End Select
                ' FCCSTA shares type index 3 with CCCSTA but reads Grade04 and RebarSet04. CCCCFT
                ' uses type 18 with the Grade05 and RebarSet05 values.
                Case "FCCSTA"
                    typeIndex = 3
                    concType = JobData.MateFcStd.Grade04.FcShu
                    concFc = JobData.MateFcStd.Grade04.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet04.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet04.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet04.Other.BarMate
                    End Select
                Case "CCCCFT"
                    typeIndex = 18
                    concType = JobData.MateFcStd.Grade05.FcShu
                    concFc = JobData.MateFcStd.Grade05.Fc
                    Select Case kind
                        Case 0
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Main.BarMate
                        Case 1
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Hokyo.BarMate
                        Case 2
                            stdBarMate = JobData.MateRebarZs(floorIndex, sizeIndex).RebarSet05.Other.BarMate
                    End Select
                Case Else
                    Return
            End Select

            ' isStud case: the default grade and lengths go into RebarDetailByFloor for this type
            ' and floor, without an L1/L2 lookup, and the bar grids are left unchanged.
            If isStud Then
                RebarDetailByFloor(typeIndex, floorIndex) = New RebarDetailEntry With {.RebarGrade = barMate}
                RebarDetailByFloor(typeIndex, floorIndex).BarDiameters(lenIndex) = l1
                RebarDetailByFloor(typeIndex, floorIndex).BarPitches(lenIndex) = l2
                RebarDetailByFloor(typeIndex, floorIndex).CoverDepths(lenIndex) = l3b
                RebarDetailByFloor(typeIndex, floorIndex).HookLengths(lenIndex) = l3sd
                RebarDetailByFloor(typeIndex, floorIndex).SlabLengths(lenIndex) = l3sm
                Return
            End If

            ' Length lookup in the first enabled control. The first row whose Fc range contains
            ' concFc and whose slots 1..5 hold exactly stdBarMate supplies the lengths from
            ' L123(lenIndex) and the grade. For concFc 24, a row covering 21 to 27 with stdBarMate
            ' in slot 3 is taken. Without a match the loop ends at Exit For, and the defaults are
            ' stored with DefaultRebarGrade.
            For ctrl As Integer = 0 To UBound(RebarL1L2Controls, 1)
                If RebarL1L2Controls(ctrl) IsNot Nothing AndAlso RebarL1L2Controls(ctrl).UseFlag = "1" Then
                    For row As Integer = 0 To UBound(RebarL1L2Controls(ctrl).TblRebarL1L2, 1)
                        If RebarL1L2Controls(ctrl).TblRebarL1L2(row) IsNot Nothing AndAlso (RebarL1L2Controls(ctrl).TblRebarL1L2(row).Fc1 <= concFc And concFc <= RebarL1L2Controls(ctrl).TblRebarL1L2(row).Fc2) Then
                            For mate As Integer = 1 To 5
                                If RebarL1L2Controls(ctrl).TblRebarL1L2(row).BarMate(mate) = stdBarMate Then
                                    l1 = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(lenIndex).L1
                                    l2 = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(lenIndex).L2
                                    l3b = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(lenIndex).L3B
                                    l3sd = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(lenIndex).L3Sd
                                    l3sm = RebarL1L2Controls(ctrl).TblRebarL1L2(row).L123(lenIndex).L3Sm
                                    barMate = stdBarMate
                                    GoTo StoreDetail
                                End If
                            Next mate
                        End If
                    Next row
                    Exit For
                End If
            Next ctrl

' Stores a new entry, so only slot lenIndex of each length array is set and the other slot of that
' cell becomes 0. ReBarMateGrid gets the same grade, which GetRebarGrade later reads back.
StoreDetail:
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex) = New RebarDetailEntry With {.RebarGrade = barMate}
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex).BarDiameters(lenIndex) = l1
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex).BarPitches(lenIndex) = l2
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex).CoverDepths(lenIndex) = l3b
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex).HookLengths(lenIndex) = l3sd
            RebarDetailGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex).SlabLengths(lenIndex) = l3sm
            ReBarMateGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex) = New REMateMateStructure With {.ReBarMate = barMate}
        End If

    End Sub

    ''' <summary>
    ''' Reads the bar grade stored in ReBarMateGrid for a member name, floor, kind and direction.
    ''' Type indexes match LoadRebarMaterial, except that CCCCFT is not recognised here. Size names
    ''' map from D9→1 through D41→12, so D25 is 7; a numeric name gains a D, and a missing name
    ''' means size 7. A U prefix returns UsBarMate instead. Unknown names or prefixes, and
    ''' out-of-range floors, return DefaultRebarGrade.
    ''' </summary>
    Private Shared Sub GetRebarGrade(floor As Integer, buzai As String, kind As Integer, direction As Integer, ByRef barMate As String, Optional barName As String = Nothing)

        Dim sizeIndex As Integer
        Dim isStud As Boolean = False
        barMate = DefaultRebarGrade
        Dim typeIndex As Integer
        Dim floorIndex As Integer
        Dim prefix As String
        Dim sizeName As String

        Select Case buzai
            Case "FFFSTA"
                typeIndex = 1
            Case "NNNSTA"
                typeIndex = 2
            Case "CCCSTA"
                typeIndex = 3
            Case "PPPSTA"
                typeIndex = 4
            Case "FGGSTA"
                typeIndex = 5
            Case "CFGSTA"
                typeIndex = 6
            Case "GGGSTA"
                typeIndex = 7
            Case "CGGSTA"
                typeIndex = 8
            Case "FBBSTA"
                typeIndex = 9
            Case "CFBSTA"
                typeIndex = 10
            Case "BBBSTA"
                typeIndex = 11
            Case "CBBSTA"
                typeIndex = 12
            Case "WWWSTA"
                typeIndex = 13
            Case "OWWSTA"
                typeIndex = 14
            Case "SSSSTA"
                typeIndex = 15
            Case "SSSFKS"
                typeIndex = 16
            Case "VOIDSTA"
                typeIndex = 17
            Case "FCCSTA"
                typeIndex = 3
            Case Else
                Return
        End Select

        If barName IsNot Nothing Then
            prefix = Left(barName, 1)
            sizeName = SCLib4.RemoveSpaces(barName)
            If IsNumeric(barName) Then
                prefix = "D"
                sizeName = prefix & SCLib4.RemoveSpaces(barName)
            End If
            If InStr(prefix, "D") > 0 Then
                Select Case sizeName
                    Case "D9"
                        sizeIndex = 1
                    Case "D10"
                        sizeIndex = 2
                    Case "D13"
                        sizeIndex = 3
                    Case "D16"
                        sizeIndex = 4
                    Case "D19"
                        sizeIndex = 5
                    Case "D22"
                        sizeIndex = 6
                    Case "D25"
                        sizeIndex = 7
                    Case "D29"
                        sizeIndex = 8
                    Case "D32"
                        sizeIndex = 9
                    Case "D35"
                        sizeIndex = 10
                    Case "D38"
                        sizeIndex = 11
                    Case "D41"
                        sizeIndex = 12
                    Case Else
                        Return
                End Select
            ElseIf InStr(prefix, "U") > 0 Then
                isStud = True
            Else
                Return
            End If
        Else
            sizeIndex = 7
        End If

        floorIndex = floor
        ' The floor must lie in 0..Nspz+1. Direction 2 is read as direction 0, matching how
        ' LoadRebarMaterial stores it.
        If Not (floorIndex < 0 Or JobData.Nspz + 1 < floorIndex) AndAlso Not (kind < 0 And 2 < kind) AndAlso Not (direction < 0 And 2 < direction) Then
            Dim dirIndex As Integer = direction
            If direction = 2 Then dirIndex = 0
            With ReBarMateGrid(typeIndex, floorIndex, kind, dirIndex, sizeIndex)
                If isStud Then
                    barMate = .UsBarMate
                    Return
                End If
                barMate = .ReBarMate
            End With
        End If

    End Sub

    ''' <summary>
    ''' Anchorage length from LaTable for one of four girder names, a floor in 0..Nspz and direction
    ''' 0 or 1; the bar name may carry a D or not. Any unknown input, or a stored 0, gives 20. For
    ''' example, floor 2, GGGSTA, direction 0 and "25" read LaTable(2, 3, 0, 7).
    ''' </summary>
    Friend Shared Function GetLaValue(floor As Integer, buzai As String, direction As Integer, barName As String) As Double

        Dim la As Double = 20
        If Not (floor < 0 Or JobData.Nspz < floor) AndAlso Not (direction < 0 Or 1 < direction) Then
            Dim value As Double
            Dim typeIndex As Integer
            Dim sizeIndex As Integer
            Select Case SCLib4.RemoveSpaces(buzai)
                Case "FGGSTA"
                    typeIndex = 1
                Case "CFGSTA"
                    typeIndex = 2
                Case "GGGSTA"
                    typeIndex = 3
                Case "CGGSTA"
                    typeIndex = 4
                Case Else
                    Return la
            End Select

            Select Case SCLib4.RemoveSpaces(barName)
                Case "D9", "9"
                    sizeIndex = 1
                Case "D10", "10"
                    sizeIndex = 2
                Case "D13", "13"
                    sizeIndex = 3
                Case "D16", "16"
                    sizeIndex = 4
                Case "D19", "19"
                    sizeIndex = 5
                Case "D22", "22"
                    sizeIndex = 6
                Case "D25", "25"
                    sizeIndex = 7
                Case "D29", "29"
                    sizeIndex = 8
                Case "D32", "32"
                    sizeIndex = 9
                Case "D35", "35"
                    sizeIndex = 10
                Case "D38", "38"
                    sizeIndex = 11
                Case "D41", "41"
                    sizeIndex = 12
                Case Else
                    Return la
            End Select

            value = LaTable(floor, typeIndex, direction, sizeIndex)
            If value > 0 Then
                la = value
            End If
        End If

        Return la

    End Function

    ''' <summary>
    ''' Instance wrapper for GetRebarGrade; Bui is passed as kind and H as direction.
    ''' </summary>
    Public Sub GetBarMateData(Kai As Integer, Buzai As String, Bui As Integer, H As Integer, ByRef BarMate As String, Optional ByVal TekKei As String = Nothing)

        GetRebarGrade(Kai, Buzai, Bui, H, BarMate, TekKei)

    End Sub

    ''' <summary>
    ''' Instance wrapper for GetConcreteFc at kind 0 and direction 0.
    ''' </summary>
    Public Sub GetFCData(Kai As Integer, Buzai As String, ByRef ConcType As String, ByRef ConcFC As Double)

        GetConcreteFc(Kai, Buzai, 0, 0, 0, ConcType, ConcFC)

    End Sub

    ''' <summary>
    ''' Gives other classes access to LoadRebarMaterial. Like a direct call, it also stores into the
    ''' grids, and the concrete outputs are discarded.
    ''' </summary>
    Friend Shared Sub SetRebarMaterialData(floor As Integer, buzai As String, kind As Integer, direction As Integer, lenIndex As Integer, ByRef barMate As String, ByRef l1 As Double, ByRef l2 As Double, ByRef l3b As Double, ByRef l3sd As Double, ByRef l3sm As Double, Optional ByRef barName As String = "D25")

        Dim concType As String = ""
        Dim concFc As Double = 0
        LoadRebarMaterial(floor, buzai, kind, direction, lenIndex, concType, concFc, barMate, l1, l2, l3b, l3sd, l3sm, barName)

    End Sub

    ''' <summary>
    ''' Splits text at its first digit or period: it returns everything before that character and
    ''' puts the rest, from that character on, into suffix. "D25" gives "D" and "25". "ABC" gives
    ''' "ABC" and "", because the loop ends with pos one past the end. ".5" gives "" and ".5", and
    ''' empty text gives two empty strings.
    ''' </summary>
    Friend Shared Function SplitNumericSuffix(text As String, ByRef suffix As String) As String

        Dim prefix As String = ""
        suffix = ""
        If text <> "" Then
            Dim pos As Integer
            For pos = 1 To Len(text)
                Dim code As Integer = Asc(Mid(text, pos, 1))
                If (code >= 48 AndAlso code <= 57) OrElse code = 46 Then
                    Exit For
                End If
                prefix = Left(text, pos)
            Next pos
            suffix = Mid(text, pos)
        End If

        Return prefix

    End Function

    ''' <summary>
    ''' Looks up plate data for designation kei in PlateTexts, starting at index 1, and the first
    ''' match wins. teichakuType comes from the build settings even when nothing is found. On a
    ''' match, r1, width, c and thickness are set. sl and snl come from SL/SNL for type 0 or from
    ''' TL/TNL for type 1; any other type leaves them unchanged. Returns True only on a match.
    ''' </summary>
    Friend Shared Function TryGetPlateData(kei As Double, ByRef teichakuType As Integer, ByRef r1 As Double, ByRef width As Double, ByRef c As Double, ByRef thickness As Double, ByRef sl As Double, ByRef snl As Double) As Boolean

        Dim found As Boolean = False
        teichakuType = JobData.BuildSettings.Rebar.TeichakuType
        For o As Integer = 1 To UBound(PlateTexts, 1)
            If PlateTexts(o).Designation = kei Then
                r1 = PlateTexts(o).R1
                width = PlateTexts(o).Width
                c = PlateTexts(o).C
                thickness = PlateTexts(o).Thickness
                If teichakuType = 0 Then
                    sl = PlateTexts(o).SL
                    snl = PlateTexts(o).SNL
                ElseIf teichakuType = 1 Then
                    sl = PlateTexts(o).TL
                    snl = PlateTexts(o).TNL
                End If
                found = True
                Exit For
            End If
        Next o

        Return found

    End Function

    ''' <summary>
    ''' One concrete cell: the strength type name and its strength value.
    ''' </summary>
    Friend Class ConcreteFcEntry
        Friend ConcType As String
        Friend ConcFc As Double
    End Class

    ''' <summary>
    ''' Bar grade plus paired length arrays. Slots 0 and 1 correspond to lenIndex, that is, to
    ''' L123(0) and L123(1) of the L1/L2 rows.
    ''' </summary>
    Friend Class RebarDetailEntry
        Friend RebarGrade As String
        Friend BarDiameters As Double() = New Double(1) {}
        Friend BarPitches As Double() = New Double(1) {}
        Friend CoverDepths As Double() = New Double(1) {}
        Friend HookLengths As Double() = New Double(1) {}
        Friend SlabLengths As Double() = New Double(1) {}
    End Class

    Friend Structure Detail3D_TekBlock
        Public Bui As Integer
        Public KEIJYO As Integer
        Public PosN As Integer
        Public Pos() As Polygon3DStructure_Dbl
        Public R As Double
        Public Deg As Double
    End Structure

    ''' <summary>
    ''' Double-precision point, used for the Pos array of Detail3D_TekBlock.
    ''' </summary>
    Friend Structure Polygon3DStructure_Dbl
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    ''' <summary>
    ''' Bar grade per grid cell. GetRebarGrade returns UsBarMate for names with a U prefix and
    ''' ReBarMate otherwise.
    ''' </summary>
    Friend Structure REMateMateStructure
        Public ReBarMate As String      '鉄筋材質
        Public UsBarMate As String
    End Structure

    ''' <summary>
    ''' One L1/L2 row as LoadRebarTables copies it: the Fc range and up to five grades in
    ''' BarMat(0..4), with BarNum counting the non-empty ones. Each length array holds the two sets
    ''' from L123(0) and L123(1).
    ''' </summary>
    Friend Structure BarDetailStructure
        Public FcMin As Double
        Public FcMax As Double
        Public BarNum As Integer          '使用鉄筋材質数
        Public BarMat() As String         '鉄筋材質
        Public JintL() As Double
        Public IpanD() As Double
        Public KobaD() As Double
        Public SlabD() As Double
        Public SlabL() As Double
        Public IpanD_V() As Double
        Public SlabD_V() As Double
        Public SlabL_V() As Double
    End Structure

    Friend Structure BarDetailLaStructure
        Public FcMin As Double
        Public FcMax As Double
        Public BarNum As Integer          '使用鉄筋材質数
        Public BarMat() As String         '鉄筋材質
        Public La As Double
    End Structure

End Class

End Namespace
