' Builds the 3D polygon model of a structural job, and the 2D outline data drawn from it, keeping
' all intermediate state in shared fields of Poly3D. MakePolygon gathers member records into
' AllData and CalcData, either from the caller or from JobData, and folds them into JobData. It
' then maps nodes to grid cells in PolyNodes, NodeGrid and GirderGrid, links columns to girders in
' ColumnLinkGrid, runs the App.Geometry builders in a fixed order and merges their polygons by
' LineID, HaiFile and HaiRec. MakeArrangeOutLine repeats the data setup and turns each polygon
' into PolyDataArrangeDraw lines and circles for one frame. MemberFlags must exist before any
' CalcHaiData_Copy function runs, since each copy marks the steps its member type needs. The grids
' must be filled before the builders are called, because the builders read them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace GarroLor
Partial Public Class Poly3D

    ''' <summary>
    ''' Written into JobData.JobInfo.PolyMakeVersion each time MakePolygon rebuilds the whole
    ''' polygon set without CalcHaiData.
    ''' </summary>
    Public Const MakeVersionPoly3D% = 8

    ''' <summary>
    ''' Highest index AllData.PolygonArray can take before MergePolygonsIntoModel must grow it; once
    ''' a merge or setup finishes, it is set back to equal PolygonCount.
    ''' </summary>
    Friend Shared PolygonCapacity As Integer
    ''' <summary>
    ''' Number of polygons held at indexes 1 to PolygonCount of AllData.PolygonArray, slot 0 being a
    ''' blank entry; a value of -1 makes the next setup discard the array and start again from one
    ''' slot.
    ''' </summary>
    Friend Shared PolygonCount As Integer
    ''' <summary>
    ''' Number of slots MergePolygonsIntoModel adds each time PolygonCount passes PolygonCapacity,
    ''' so the array is not resized on every append.
    ''' </summary>
    Friend Const GrowthStep As Integer = 1000
    ''' <summary>
    ''' Working copy of the member records the caller handed in; SetCCChai reads its girders, and
    ''' MakePolygon filters its result against the caller's own records.
    ''' </summary>
    Friend Shared CalcData As CalcHaitiData
    ''' <summary>
    ''' Model-wide copy of member records and polygons; the grids are built from its records and its
    ''' PolygonArray holds the merged polygons.
    ''' </summary>
    Friend Shared AllData As CalcHaitiData
    ''' <summary>
    ''' Collects which generate and connect steps the copied member types need; BuildItemNames turns
    ''' it into the step list shown on the gauge.
    ''' </summary>
    Friend Shared MemberFlags As ComponentFlags
    ''' <summary>
    ''' Grid position and axis names of each node; MakePolygon stores entries at the node's ID,
    ''' while a NodeInfo array passed in is copied position for position.
    ''' </summary>
    Friend Shared PolyNodes() As PolyNodeClass
    ''' <summary>
    ''' Per grid cell (x, y, z), the node, foundation or column record occupying it; sized from
    ''' AllData to Nspx + 2, Nspy + 2 and Nspz + 1.
    ''' </summary>
    Friend Shared NodeGrid(,,) As NodeHaiRef
    ''' <summary>
    ''' Per grid cell, the girder spanning from it; the last index is 0 for spans along X and 1 for
    ''' spans along Y.
    ''' </summary>
    Friend Shared GirderGrid(,,,) As NodeHaiRef
    ''' <summary>
    ''' Per grid cell, the SCSIGP section entry picked for the column pattern at that node; filled
    ''' by SetColumnLinkGrid.
    ''' </summary>
    Friend Shared SectionGrid(,,) As FileFormat.SCCSIGPxStructure
    ''' <summary>
    ''' Set by SetColumnLinkGrid when any node cell has a girder linked; together with the
    ''' development flag it is required before the diaphragm builder runs.
    ''' </summary>
    Friend Shared DiaphragmPresent As Boolean
    ''' <summary>
    ''' Per grid cell, the column based there and the girders that end there; filled by
    ''' SetColumnLinkGrid.
    ''' </summary>
    Friend Shared ColumnLinkGrid(,,) As ColumnLink
    ''' <summary>
    ''' Whether the progress gauge is shown; MakePolygon sets it from its GaugeFlag argument and
    ''' then turns it off for small inputs.
    ''' </summary>
    Friend Shared GaugeEnabled As Boolean = True

    ''' <summary>
    ''' One set of member records, with span counts and polygons. Arrays follow a 1-based
    ''' convention: slot 0 is a blank record and real records start at 1, which is why every loop
    ''' over them runs from 1 to UBound.
    ''' </summary>
    Public Class CalcHaitiData
        ''' <summary>
        ''' Starts True in the constructor; callers set it False when the set was filled from caller
        ''' data and True when it was taken from JobData.
        ''' </summary>
        Friend IsEmpty As Boolean
        Public Nspx As Integer
        Public Nspy As Integer
        Public Nspz As Integer
        Public FFhai() As FileFormat.FFFHAIxStructure    'mod20220426
        Public NNhai() As FileFormat.NNNHAIxStructure    'mod20220426
        Public FChai() As FileFormat.FCCHAIxStructure    'mod20220426
        Public CChai() As FileFormat.CCCHAIxStructure    'mod20220426
        Public PPhai() As FileFormat.PPTHAIxStructure    'mod20220426
        Public GGhai() As FileFormat.GGGHAIxStructure    'mod20220426
        Public WWhai() As FileFormat.WWWHAIxStructure    'mod20220426
        Public XWhai() As FileFormat.XWTHAIxStructure    'mod20220426
        Public BRAThai() As FileFormat.BRATHAIxStructure    'mod20220426
        Public KOBAhai() As FileFormat.KOBTHAIxStructure    'mod20220426
        Public SLABhai() As FileFormat.SLBTHAIxStructure    'mod20220426
        Public PolygonArray() As FileFormat.Polygon3DArrayxStructure    'mod20220426
        Public Sub New()
            'デフォルトコンストラクタの宣言　VB2008~ は必要
            IsEmpty = True
            ' Each array gets only its blank slot 0, so UBound is 0 and the 1-based loops over a
            ' fresh instance do nothing; PolygonArray stays Nothing.
            ReDim FFhai(0)
            FFhai(0) = New FileFormat.FFFHAIxStructure
            ReDim NNhai(0)
            NNhai(0) = New FileFormat.NNNHAIxStructure
            ReDim FChai(0)
            FChai(0) = New FileFormat.FCCHAIxStructure
            ReDim CChai(0)
            CChai(0) = New FileFormat.CCCHAIxStructure
            ReDim PPhai(0)
            PPhai(0) = New FileFormat.PPTHAIxStructure
            ReDim GGhai(0)
            GGhai(0) = New FileFormat.GGGHAIxStructure
            ReDim WWhai(0)
            WWhai(0) = New FileFormat.WWWHAIxStructure
            ReDim XWhai(0)
            XWhai(0) = New FileFormat.XWTHAIxStructure
            ReDim BRAThai(0)
            BRAThai(0) = New FileFormat.BRATHAIxStructure
            ReDim KOBAhai(0)
            KOBAhai(0) = New FileFormat.KOBTHAIxStructure
            ReDim SLABhai(0)
            SLABhai(0) = New FileFormat.SLBTHAIxStructure
        End Sub
        ''' <summary>
        ''' MemberwiseClone copies the field references, so the clone shares its arrays with this
        ''' instance.
        ''' </summary>
        Public Function Clone() As CalcHaitiData
            Return DirectCast(Me.MemberwiseClone(), CalcHaitiData)
        End Function
    End Class

    ''' <summary>
    ''' Records which generation and connection steps apply to the current data, and gives each step
    ''' a position in the gauge's step list.
    ''' </summary>
    Friend Class ComponentFlags
        Friend HasFoundation As Boolean
        Friend HasFoundationColumn As Boolean
        Friend HasBaseWrap As Boolean
        Friend HasColumn As Boolean
        Friend HasPost As Boolean
        Friend HasGirder As Boolean
        Friend HasWall As Boolean
        Friend HasMiscWall As Boolean
        Friend HasBrace As Boolean
        Friend HasBeam As Boolean
        Friend HasSlab As Boolean
        Friend HasJointPlate As Boolean
        ''' <summary>
        ''' Eighteen flags, indexes 0 to 17, in the order in which MarkItemByName maps the connect
        ''' constants to them.
        ''' </summary>
        Friend ConnectFlags() As Boolean
        ''' <summary>
        ''' Step names in display order, built by BuildItemNames; index 0 is never a step.
        ''' </summary>
        Friend ItemNames() As String
        Friend ItemCodes() As Integer
        ''' <summary>
        ''' Position of each generate step in ItemNames, or 0 when that step is absent.
        ''' </summary>
        Friend FoundationIndex As Integer
        Friend FoundationColumnIndex As Integer
        Friend BaseWrapIndex As Integer
        Friend ColumnIndex As Integer
        Friend PostIndex As Integer
        Friend GirderIndex As Integer
        Friend WallIndex As Integer
        Friend MiscWallIndex As Integer
        Friend BraceIndex As Integer
        Friend BeamIndex As Integer
        Friend SlabIndex As Integer
        Friend JointPlateIndex As Integer
        ''' <summary>
        ''' Position in ItemNames of each connect step, indexed like ConnectFlags; 0 means the step
        ''' is absent.
        ''' </summary>
        Friend ConnectIndexes() As Integer
        ''' <summary>
        ''' MarkItemByName matches these strings exactly, and they are also the text shown as step
        ''' names.
        ''' </summary>
        Friend Const FoundationGenerate As String = "基礎生成"
        Friend Const FoundationColumnGenerate As String = "基礎柱生成"
        Friend Const BaseWrapGenerate As String = "根巻生成"
        Friend Const ColumnGenerate As String = "柱生成"
        Friend Const PostGenerate As String = "間柱生成"
        Friend Const GirderGenerate As String = "梁生成"
        Friend Const WallGenerate As String = "壁生成"
        Friend Const MiscWallGenerate As String = "雑壁生成"
        Friend Const BraceGenerate As String = "ブレース生成"
        Friend Const BeamGenerate As String = "小梁生成"
        Friend Const SlabGenerate As String = "スラブ生成"
        Friend Const JointPlateGenerate As String = "仕口プレート生成"
        Friend Const MemberConnectSearch As String = "部材接続検索"
        Friend Const FoundationColumnConnect As String = "基礎柱接続計算"
        Friend Const BaseWrapConnect As String = "根巻接続計算"
        Friend Const RcColumnConnect As String = "RC柱接続計算"
        Friend Const SColumnConnect As String = "S柱接続計算"
        Friend Const RcGirderConnect As String = "RC大梁接続計算"
        Friend Const SGirderConnect As String = "S大梁接続計算"
        Friend Const WallLengthConnect As String = "壁（長さ方向）接続計算"
        Friend Const WallHeightConnect As String = "壁（高さ方向）接続計算"
        Friend Const MiscWallLengthConnect As String = "雑壁（長さ方向）接続計算"
        Friend Const MiscWallHeightConnect As String = "雑壁（高さ方向）接続計算"
        Friend Const RcBeamConnect As String = "RC小梁接続計算"
        Friend Const SBeamConnect As String = "S小梁接続計算"
        Friend Const RcPostConnect As String = "RC間柱接続計算"
        Friend Const SPostConnect As String = "S間柱接続計算"
        Friend Const BraceConnect As String = "ブレース接続計算"
        Friend Const SlabConnect As String = "スラブ接続計算"
        Friend Const JointConnect As String = "仕口部接続計算"

        Friend Sub New()
            HasFoundation = False
            HasFoundationColumn = False
            HasBaseWrap = False
            HasColumn = False
            HasPost = False
            HasGirder = False
            HasWall = False
            HasMiscWall = False
            HasBrace = False
            HasBeam = False
            HasSlab = False
            HasJointPlate = False
            ' ReDim to 17 gives 18 entries, one per connect constant.
            ReDim ConnectFlags(17)
            For l As Integer = 0 To UBound(ConnectFlags)
                ConnectFlags(l) = False
            Next
            ReDim ItemNames(0)
            ReDim ItemCodes(0)
            FoundationIndex = 0
            FoundationColumnIndex = 0
            BaseWrapIndex = 0
            ColumnIndex = 0
            PostIndex = 0
            GirderIndex = 0
            WallIndex = 0
            MiscWallIndex = 0
            BraceIndex = 0
            BeamIndex = 0
            SlabIndex = 0
            JointPlateIndex = 0
            ReDim ConnectIndexes(17)
            For n As Integer = 0 To UBound(ConnectIndexes)
                ConnectIndexes(n) = 0
            Next
        End Sub

        ''' <summary>
        ''' Sets the flag whose constant equals k; a string matching no constant is ignored. Flags
        ''' are only ever set here, so they accumulate until a new ComponentFlags replaces this one.
        ''' </summary>
        Friend Sub MarkItemByName(k As String)
            Select Case k
                Case FoundationGenerate
                    HasFoundation = True
                Case FoundationColumnGenerate
                    HasFoundationColumn = True
                Case BaseWrapGenerate
                    HasBaseWrap = True
                Case ColumnGenerate
                    HasColumn = True
                Case PostGenerate
                    HasPost = True
                Case GirderGenerate
                    HasGirder = True
                Case WallGenerate
                    HasWall = True
                Case MiscWallGenerate
                    HasMiscWall = True
                Case BraceGenerate
                    HasBrace = True
                Case BeamGenerate
                    HasBeam = True
                Case SlabGenerate
                    HasSlab = True
                Case JointPlateGenerate
                    HasJointPlate = True
                Case MemberConnectSearch
                    ConnectFlags(0) = True
                Case FoundationColumnConnect
                    ConnectFlags(1) = True
                Case BaseWrapConnect
                    ConnectFlags(2) = True
                Case RcColumnConnect
                    ConnectFlags(3) = True
                Case SColumnConnect
                    ConnectFlags(4) = True
                Case RcGirderConnect
                    ConnectFlags(5) = True
                Case SGirderConnect
                    ConnectFlags(6) = True
                Case WallLengthConnect
                    ConnectFlags(7) = True
                Case WallHeightConnect
                    ConnectFlags(8) = True
                Case MiscWallLengthConnect
                    ConnectFlags(9) = True
                Case MiscWallHeightConnect
                    ConnectFlags(10) = True
                Case RcBeamConnect
                    ConnectFlags(11) = True
                Case SBeamConnect
                    ConnectFlags(12) = True
                Case RcPostConnect
                    ConnectFlags(13) = True
                Case SPostConnect
                    ConnectFlags(14) = True
                Case BraceConnect
                    ConnectFlags(15) = True
                Case SlabConnect
                    ConnectFlags(16) = True
                Case JointConnect
                    ConnectFlags(17) = True
            End Select
        End Sub

        ''' <summary>
        ''' Rebuilds ItemNames, ItemCodes and every index from the flags: generate steps come first
        ''' in fixed order, then connect steps by flag number. For example, with HasColumn,
        ''' HasGirder and ConnectFlags(3) set, ItemNames(1..4) become ColumnGenerate,
        ''' GirderGenerate, MemberConnectSearch and RcColumnConnect, with ColumnIndex 1, GirderIndex
        ''' 2, ConnectIndexes(0) 3 and ConnectIndexes(3) 4.
        ''' </summary>
        Friend Sub BuildItemNames()
            ' Starting again from one slot lets the method run more than once; indexes are cleared
            ' so that a step no longer flagged reads as 0.
            ReDim ItemNames(0)
            ReDim ItemCodes(0)
            FoundationIndex = 0
            FoundationColumnIndex = 0
            BaseWrapIndex = 0
            ColumnIndex = 0
            PostIndex = 0
            GirderIndex = 0
            WallIndex = 0
            MiscWallIndex = 0
            BraceIndex = 0
            BeamIndex = 0
            SlabIndex = 0
            JointPlateIndex = 0
            ReDim ConnectIndexes(17)
            Dim cnt As Integer
            Dim p As Integer
            Dim q As Integer
            Dim r As String
            For m As Integer = 0 To UBound(ConnectIndexes)
                ConnectIndexes(m) = 0
            Next
            ' cnt is the last filled position; each flagged step takes cnt + 1, and both arrays
            ' are grown together so they keep the same length.
            cnt = 0
            If HasFoundation Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = FoundationGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                FoundationIndex = cnt
            End If
            If HasFoundationColumn Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = FoundationColumnGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                FoundationColumnIndex = cnt
            End If
            If HasBaseWrap Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = BaseWrapGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                BaseWrapIndex = cnt
            End If
            If HasColumn Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = ColumnGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                ColumnIndex = cnt
            End If
            If HasPost Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = PostGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                PostIndex = cnt
            End If
            If HasGirder Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = GirderGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                GirderIndex = cnt
            End If
            If HasWall Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = WallGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                WallIndex = cnt
            End If
            If HasMiscWall Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = MiscWallGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                MiscWallIndex = cnt
            End If
            If HasBrace Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = BraceGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                BraceIndex = cnt
            End If
            If HasBeam Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = BeamGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                BeamIndex = cnt
            End If
            If HasSlab Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = SlabGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                SlabIndex = cnt
            End If
            If HasJointPlate Then
                cnt = cnt + 1
                ReDim Preserve ItemNames(cnt)
                ItemNames(cnt) = JointPlateGenerate
                ReDim Preserve ItemCodes(cnt)
                ItemCodes(cnt) = 0
                JointPlateIndex = cnt
            End If
            ' Any connect step from 1 to 17 forces flag 0, so the member connection search always
            ' appears ahead of the connect steps that follow it.
            For p = 1 To 17
                If ConnectFlags(p) Then
                    ConnectFlags(0) = True
                End If
            Next
            ' Connect steps are appended after the generate steps, in flag order from 0 to 17.
            For q = 0 To 17
                If ConnectFlags(q) Then
                    r = ""
                    Select Case q
                        Case 0
                            r = MemberConnectSearch
                        Case 1
                            r = FoundationColumnConnect
                        Case 2
                            r = BaseWrapConnect
                        Case 3
                            r = RcColumnConnect
                        Case 4
                            r = SColumnConnect
                        Case 5
                            r = RcGirderConnect
                        Case 6
                            r = SGirderConnect
                        Case 7
                            r = WallLengthConnect
                        Case 8
                            r = WallHeightConnect
                        Case 9
                            r = MiscWallLengthConnect
                        Case 10
                            r = MiscWallHeightConnect
                        Case 11
                            r = RcBeamConnect
                        Case 12
                            r = SBeamConnect
                        Case 13
                            r = RcPostConnect
                        Case 14
                            r = SPostConnect
                        Case 15
                            r = BraceConnect
                        Case 16
                            r = SlabConnect
                        Case 17
                            r = JointConnect
                    End Select
                    ' ItemCodes stays 0 for every step.
                    cnt = cnt + 1
                    ReDim Preserve ItemNames(cnt)
                    ItemNames(cnt) = r
                    ReDim Preserve ItemCodes(cnt)
                    ItemCodes(cnt) = 0
                    ConnectIndexes(q) = cnt
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Grid indexes and axis names of one node, together with its node record.
    ''' </summary>
    Public Class PolyNodeClass
        ''' <summary>
        ''' Grid indexes as SetDataClass.GetNodeXYZ returns them; MakePolygon remaps -1 and -2
        ''' before storing them.
        ''' </summary>
        Public X As Integer
        Public Y As Integer
        Public Z As Integer
        Public Xname As String
        Public Yname As String
        Public Zname As String
        '追加20120821
        Public Node As FileFormat.KEINODExStructure
        Public Sub New()
            ' vbEmpty is 0, so a new instance sits at grid cell (0, 0, 0) with empty names.
            X = VB.Constants.vbEmpty
            Y = VB.Constants.vbEmpty
            Z = VB.Constants.vbEmpty
            Xname = ""
            Yname = ""
            Zname = ""
            Node = New FileFormat.KEINODExStructure
        End Sub
        Public Function Clone() As PolyNodeClass
            Return DirectCast(Me.MemberwiseClone(), PolyNodeClass)
        End Function
    End Class

    ''' <summary>
    ''' A grid cell's reference back to the member record occupying it: HaiFile names the array,
    ''' HaiIndex is the position in AllData's array and HaiRec is the record's GID or GroupId.
    ''' </summary>
    Friend Class NodeHaiRef
        Public NodeID As Integer
        Public HaiIndex As Integer
        Public HaiFile As String
        Public HaiRec As Integer
        Public Fugo As String
        Public Xpos As Double
        Public Ypos As Double
        Public Zpos As Double
        ''' <summary>
        ''' For an inclined column, the grid cell of its other end; 0 for every other entry.
        ''' </summary>
        Public NeighborX As Integer
        Public NeighborY As Integer
        Public NeighborZ As Integer
        ''' <summary>
        ''' HaiFile is not set here and stays Nothing until the grid code fills it.
        ''' </summary>
        Public Sub New()
            NodeID = VB.Constants.vbEmpty
            HaiIndex = VB.Constants.vbEmpty
            Fugo = ""
            Xpos = VB.Constants.vbEmpty
            Ypos = VB.Constants.vbEmpty
            Zpos = VB.Constants.vbEmpty
            NeighborX = VB.Constants.vbEmpty
            NeighborY = VB.Constants.vbEmpty
            NeighborZ = VB.Constants.vbEmpty
        End Sub
        Public Function Clone() As NodeHaiRef
            Return DirectCast(Me.MemberwiseClone(), NodeHaiRef)
        End Function
    End Class

    ''' <summary>
    ''' One girder that ends at a column node.
    ''' </summary>
    Friend Class GirderLink
        Public GGGHaiGID As Integer
        Public GGGStaIndex As Integer
        ''' <summary>
        ''' 0 when GGGStaIndex points into JobData.GGGSTA, 1 when it points into JobData.CGGSTA.
        ''' </summary>
        Public Kind As Integer
        ''' <summary>
        ''' 1 when the node is the girder's start node, 2 when it is the end node.
        ''' </summary>
        Public SE As Integer
        Public Sub New()
            GGGHaiGID = VB.Constants.vbEmpty
            GGGStaIndex = VB.Constants.vbEmpty
            Kind = VB.Constants.vbEmpty
            SE = VB.Constants.vbEmpty
        End Sub
    End Class

    ''' <summary>
    ''' Column based at a grid cell and the girders linked at that cell; all indexes stay 0 when no
    ''' column is based there.
    ''' </summary>
    Friend Class ColumnLink
        Public CCCHaiGID As Integer
        Public CCCStaIndex As Integer
        Public BPltStaIndex As Integer
        Public CCJStaIndex As Integer
        Public GirderInfo() As GirderLink
        Public Sub New()
            CCCHaiGID = VB.Constants.vbEmpty
            CCCStaIndex = VB.Constants.vbEmpty
            BPltStaIndex = VB.Constants.vbEmpty
            CCJStaIndex = VB.Constants.vbEmpty
            ' GirderInfo(0) is a blank placeholder; SetCCChai appends real links from index 1.
            ReDim GirderInfo(0)
            GirderInfo(0) = New GirderLink
        End Sub
        Public Function Clone() As ColumnLink
            Return DirectCast(Me.MemberwiseClone(), ColumnLink)
        End Function
    End Class


    ''' <summary>
    ''' Drawing data for one polygon in one frame; Simple and Detail hold separate lines and circles
    ''' for the two display levels.
    ''' </summary>
    Public Class PolyDataArrangeDraw
        '画面上に表示するときの座標値
        Public Simple As ArrangeDrawItem    '意匠部材の描画座標情報、大梁などで2D意匠と3D意匠の座標が異なる部材で使用
        Public Detail As ArrangeDrawItem    '詳細部材の描画座標情報、大梁などで2D意匠と3D意匠の座標が異なる部材で使用
        Public Sub New()
            'デフォルトコンストラクタの宣言　VB2008~ は必要
            Simple = New ArrangeDrawItem()
            Detail = New ArrangeDrawItem()
        End Sub
        ''' <summary>
        ''' Lines and circles of one display level, with exact-match duplicate checks on add and
        ''' tolerant matching on lookup and removal.
        ''' </summary>
        Public Class ArrangeDrawItem
            Public Lines As List(Of ArrangeLine)
            Public Circles As List(Of ArrangeCircle)
            Public Sub New()
            'デフォルトコンストラクタの宣言　 VB2008~ は必要
                Lines = New List(Of ArrangeLine)
                Circles = New List(Of ArrangeCircle)
            End Sub
            ''' <summary>
            ''' Adds the segment unless an equal one is already stored in either direction.
            ''' Comparison is exact, so (0,0)-(1,0) is refused after (1,0)-(0,0), but a point that
            ''' differs by 1e-9 is added as a new line.
            ''' </summary>
            Public Sub AddLine(PS As CoordTool.Point2D, PE As CoordTool.Point2D)
                Dim AL As ArrangeLine = New ArrangeLine(PS, PE)
                For Each TAL As ArrangeLine In Lines
                    If TAL.LineS.x = AL.LineS.x And TAL.LineS.y = AL.LineS.y Then
                        If TAL.LineE.x = AL.LineE.x And TAL.LineE.y = AL.LineE.y Then
                            Exit Sub
                        End If
                    End If
                    If TAL.LineS.x = AL.LineE.x And TAL.LineS.y = AL.LineE.y Then
                        If TAL.LineE.x = AL.LineS.x And TAL.LineE.y = AL.LineS.y Then
                            Exit Sub
                        End If
                    End If
                Next
                Lines.Add(AL)
            End Sub
            ''' <summary>
            ''' Same rule as the point overload, taking raw coordinates.
            ''' </summary>
            Public Sub AddLine(Sx As Double, Sy As Double, Ex As Double, Ey As Double)
                Dim AL As ArrangeLine = New ArrangeLine(Sx, Sy, Ex, Ey)
                For Each TAL As ArrangeLine In Lines
                    If TAL.LineS.x = AL.LineS.x And TAL.LineS.y = AL.LineS.y Then
                        If TAL.LineE.x = AL.LineE.x And TAL.LineE.y = AL.LineE.y Then
                            Exit Sub
                        End If
                    End If
                    If TAL.LineS.x = AL.LineE.x And TAL.LineS.y = AL.LineE.y Then
                        If TAL.LineE.x = AL.LineS.x And TAL.LineE.y = AL.LineS.y Then
                            Exit Sub
                        End If
                    End If
                Next
                Lines.Add(AL)
            End Sub
            ''' <summary>
            ''' Adds the circle unless a stored one has the same radius, the same centre and the
            ''' same four further points, all compared exactly. Points are matched by role, so the
            ''' same points given in another order count as a new circle.
            ''' </summary>
            Public Sub AddCircle(R As Double, cp As CoordTool.Point2D, LD As CoordTool.Point2D, RD As CoordTool.Point2D, RU As CoordTool.Point2D, LU As CoordTool.Point2D)
                Dim TC As ArrangeCircle = New ArrangeCircle(R, cp, LD, RD, RU, LU)
                For Each AC As ArrangeCircle In Circles
                    If AC.Radius = TC.Radius And AC.Center.x = TC.Center.x And AC.Center.y = TC.Center.y Then
                        If AC.CircleLD.x = TC.CircleLD.x And AC.CircleLD.y = TC.CircleLD.y Then
                            If AC.CircleRD.x = TC.CircleRD.x And AC.CircleRD.y = TC.CircleRD.y Then
                                If AC.CircleRU.x = TC.CircleRU.x And AC.CircleRU.y = TC.CircleRU.y Then
                                    If AC.CircleLU.x = TC.CircleLU.x And AC.CircleLU.y = TC.CircleLU.y Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                Circles.Add(TC)
            End Sub

            ''' <summary>
            ''' Same rule as the point overload, taking raw coordinates.
            ''' </summary>
            Public Sub AddCircle(R As Double, cx As Double, cy As Double, LDx As Double, LDy As Double, RDx As Double, RDy As Double, RUx As Double, RUy As Double, LUx As Double, LUy As Double)
                Dim TC As ArrangeCircle = New ArrangeCircle(R, cx, cy, LDx, LDy, RDx, RDy, RUx, RUy, LUx, LUy)
                For Each AC As ArrangeCircle In Circles
                    If AC.Radius = TC.Radius And AC.Center.x = TC.Center.x And AC.Center.y = TC.Center.y Then
                        If AC.CircleLD.x = TC.CircleLD.x And AC.CircleLD.y = TC.CircleLD.y Then
                            If AC.CircleRD.x = TC.CircleRD.x And AC.CircleRD.y = TC.CircleRD.y Then
                                If AC.CircleRU.x = TC.CircleRU.x And AC.CircleRU.y = TC.CircleRU.y Then
                                    If AC.CircleLU.x = TC.CircleLU.x And AC.CircleLU.y = TC.CircleLU.y Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                Circles.Add(TC)
            End Sub


            ''' <summary>
            ''' True when a stored segment matches in either direction within 0.000001 on each
            ''' coordinate; for example, a stored (1.0000005, 0)-(0, 0) matches a query of (0,
            ''' 0)-(1, 0). Unlike AddLine, this tolerance lets values that differ only by rounding
            ''' count as equal.
            ''' </summary>
            Public Function Contains(Sx As Double, Sy As Double, Ex As Double, Ey As Double) As Boolean
                Contains = False
                For n As Integer = 0 To Lines.Count - 1
                    If Math.Abs(Lines.Item(n).LineS.x - Sx) <= 0.000001 And Math.Abs(Lines.Item(n).LineS.y - Sy) <= 0.000001 Then
                        If Math.Abs(Lines.Item(n).LineE.x - Ex) <= 0.000001 And Math.Abs(Lines.Item(n).LineE.y - Ey) <= 0.000001 Then
                            Return True
                        End If
                    End If
                    If Math.Abs(Lines.Item(n).LineS.x - Ex) <= 0.000001 And Math.Abs(Lines.Item(n).LineS.y - Ey) <= 0.000001 Then
                        If Math.Abs(Lines.Item(n).LineE.x - Sx) <= 0.000001 And Math.Abs(Lines.Item(n).LineE.y - Sy) <= 0.000001 Then
                            Return True
                        End If
                    End If
                Next
                Return False
            End Function

            Public Function Contains(PS As CoordTool.Point2D, PE As CoordTool.Point2D) As Boolean
                Return Contains(PS.x, PS.y, PE.x, PE.y)
            End Function

            ''' <summary>
            ''' Rebuilds Lines from a copy of every segment that does not match within 0.000001 in
            ''' either direction, so every match is dropped, not only the first. DelALList collects
            ''' the segments kept.
            ''' </summary>
            Public Sub RemoveLine(Sx As Double, Sy As Double, Ex As Double, Ey As Double)
                Dim DelALList As New List(Of ArrangeLine)
                DelALList.Clear()
                Dim AL As ArrangeLine
                For n As Integer = 0 To Lines.Count - 1
                    If Math.Abs(Lines.Item(n).LineS.x - Sx) <= 0.000001 And Math.Abs(Lines.Item(n).LineS.y - Sy) <= 0.000001 Then
                        If Math.Abs(Lines.Item(n).LineE.x - Ex) <= 0.000001 And Math.Abs(Lines.Item(n).LineE.y - Ey) <= 0.000001 Then
                            Continue For
                        End If
                    End If
                    If Math.Abs(Lines.Item(n).LineS.x - Ex) <= 0.000001 And Math.Abs(Lines.Item(n).LineS.y - Ey) <= 0.000001 Then
                        If Math.Abs(Lines.Item(n).LineE.x - Sx) <= 0.000001 And Math.Abs(Lines.Item(n).LineE.y - Sy) <= 0.000001 Then
                            Continue For
                        End If
                    End If
                    AL = New ArrangeLine(Lines.Item(n).LineS, Lines.Item(n).LineE)
                    DelALList.Add(AL)
                Next
                ' Clearing and refilling keeps the same List object, so any holder of a reference
                ' to Lines sees the result.
                Lines.Clear()
                For Each n As ArrangeLine In DelALList
                    Lines.Add(n)
                Next
            End Sub

            Public Sub RemoveLine(PS As CoordTool.Point2D, PE As CoordTool.Point2D)
                RemoveLine(PS.x, PS.y, PE.x, PE.y)
            End Sub

            ''' <summary>
            ''' A segment from LineS to LineE.
            ''' </summary>
            Public Class ArrangeLine
                Public LineS As CoordTool.Point2D
                Public LineE As CoordTool.Point2D
                Public Sub New()
                    'デフォルトコンストラクタの宣言　VB2008~ は必要
                    LineS = New CoordTool.Point2D
                    LineE = New CoordTool.Point2D
                End Sub
                ''' <summary>
                ''' Builds new points from the given coordinates, so the segment does not hold the
                ''' caller's point objects.
                ''' </summary>
                Public Sub New(PS As CoordTool.Point2D, PE As CoordTool.Point2D)
                    LineS = New CoordTool.Point2D(PS.x, PS.y)
                    LineE = New CoordTool.Point2D(PE.x, PE.y)
                End Sub
                Public Sub New(Sx As Double, Sy As Double, Ex As Double, Ey As Double)
                    LineS = New CoordTool.Point2D(Sx, Sy)
                    LineE = New CoordTool.Point2D(Ex, Ey)
                End Sub

                Public Function Clone() As ArrangeLine
                    Return DirectCast(Me.MemberwiseClone(), ArrangeLine)
                End Function
            End Class

            ''' <summary>
            ''' A circle given by radius, centre and four further points; AddCircle compares all of
            ''' them for equality.
            ''' </summary>
            Public Class ArrangeCircle
                Public Radius As Double
                Public Center As CoordTool.Point2D
                Public CircleLD As CoordTool.Point2D
                Public CircleRD As CoordTool.Point2D
                Public CircleRU As CoordTool.Point2D
                Public CircleLU As CoordTool.Point2D
                Public Sub New()
                    'デフォルトコンストラクタの宣言　 VB2008~ は必要
                    Radius = 0
                    Center = New CoordTool.Point2D
                    CircleLD = New CoordTool.Point2D
                    CircleRD = New CoordTool.Point2D
                    CircleRU = New CoordTool.Point2D
                    CircleLU = New CoordTool.Point2D
                End Sub
                Public Sub New(R As Double, cp As CoordTool.Point2D, LD As CoordTool.Point2D, RD As CoordTool.Point2D, RU As CoordTool.Point2D, LU As CoordTool.Point2D)
                    Radius = R
                    Center = New CoordTool.Point2D(cp.x, cp.y)
                    CircleLD = New CoordTool.Point2D(LD.x, LD.y)
                    CircleRD = New CoordTool.Point2D(RD.x, RD.y)
                    CircleRU = New CoordTool.Point2D(RU.x, RU.y)
                    CircleLU = New CoordTool.Point2D(LU.x, LU.y)
                End Sub

                Public Sub New(R As Double, cx As Double, cy As Double, LDx As Double, LDy As Double, RDx As Double, RDy As Double, RUx As Double, RUy As Double, LUx As Double, LUy As Double)
                    Radius = R
                    Center = New CoordTool.Point2D(cx, cy)
                    CircleLD = New CoordTool.Point2D(LDx, LDy)
                    CircleRD = New CoordTool.Point2D(RDx, RDy)
                    CircleRU = New CoordTool.Point2D(RUx, RUy)
                    CircleLU = New CoordTool.Point2D(LUx, LUy)
                End Sub
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Builds the 3D polygons for the job and returns them in a 1-based array. With no CalcHaiData,
    ''' the whole model is rebuilt, stored in JobData.PolygonArray and recorded in the database.
    ''' With CalcHaiData, only polygons whose HaiRec matches one of those records are returned,
    ''' unless ReturnPolyAll asks for all of them. Passing both AllHaiData and CalcHaiData skips
    ''' reading the job file. NodeInfo, when given, replaces the node positions read from
    ''' JobData.KeiNode.
    ''' </summary>
    Public Shared Function MakePolygon(Optional ByVal CalcHaiData As CalcHaitiData = Nothing, Optional ByVal IOjob As String = "", Optional ByVal GaugeFlag As Boolean = True, Optional ByVal AllHaiData As CalcHaitiData = Nothing, Optional ByRef NodeInfo() As Poly3D.PolyNodeClass = Nothing, Optional ByVal ReturnPolyAll As Boolean = False) As FileFormat.Polygon3DArrayxStructure()
        '3D用ポリゴン作成
        Dim polycnt As List(Of FileFormat.Polygon3DArrayxStructure) = New List(Of FileFormat.Polygon3DArrayxStructure)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim S3di As Integer
        polycnt.Clear()
        ' Shared state is reset on each call; MemberFlags must exist before any CalcHaiData_Copy
        ' function runs, because those functions mark steps on it.
        CalcData = New CalcHaitiData
        AllData = New CalcHaitiData
        MemberFlags = New ComponentFlags
        GaugeEnabled = GaugeFlag
        ' HaiChk sums the upper bounds of the caller's eleven record arrays; without CalcHaiData
        ' it stays at Integer.MaxValue, so the gauge follows GaugeFlag. For example, eleven arrays
        ' of three records each give 33, which is below 50, so the gauge is turned off.
        Dim HaiChk As Integer = Integer.MaxValue
        If Not CalcHaiData Is Nothing Then
            HaiChk = 0
            HaiChk += UBound(CalcHaiData.FFhai)
            HaiChk += UBound(CalcHaiData.NNhai)
            HaiChk += UBound(CalcHaiData.FChai)
            HaiChk += UBound(CalcHaiData.CChai)
            HaiChk += UBound(CalcHaiData.PPhai)
            HaiChk += UBound(CalcHaiData.GGhai)
            HaiChk += UBound(CalcHaiData.WWhai)
            HaiChk += UBound(CalcHaiData.XWhai)
            HaiChk += UBound(CalcHaiData.BRAThai)
            HaiChk += UBound(CalcHaiData.KOBAhai)
            HaiChk += UBound(CalcHaiData.SLABhai)
        End If
        If HaiChk < 50 Then
            GaugeEnabled = False
        End If
        ' Element 1 is the message shown; GaugeShow receives the whole array.
        Dim sMessage1() As String = {"", "データ読み込み中"}
        If GaugeEnabled Then
            BasicTool.GaugeProgress.GaugeShow(sMessage1, BasicTool.MainOwnerForm)
            BasicTool.GaugeProgress.GaugePercent(0, sMessage1(1))
            BasicTool.GaugeProgress.GaugeForm.BringToFront()
            ' Centres the gauge on the primary screen and keeps it above other windows; DoEvents
            ' lets it paint before the long work starts.
            BasicTool.GaugeProgress.GaugeForm.Left = (Screen.PrimaryScreen.Bounds.Width - BasicTool.GaugeProgress.GaugeForm.Width) / 2
            BasicTool.GaugeProgress.GaugeForm.Top = (Screen.PrimaryScreen.Bounds.Height - BasicTool.GaugeProgress.GaugeForm.Height) / 2
            BasicTool.GaugeProgress.GaugeForm.TopMost = True
            BasicTool.GaugeProgress.GaugeForm.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
        ' An empty IOjob falls back to BasicTool.JobFile when that file exists; otherwise it stays
        ' empty and is passed to ReadAllJobData as it is.
        If IOjob = "" Then
            If System.IO.File.Exists(BasicTool.JobFile) Then
                IOjob = BasicTool.JobFile
            End If
        End If
        ' With both data sets supplied, the job file is not read, because OrElse short-circuits.
        ' Otherwise the block runs only when ReadAllJobData returns True; when it returns False,
        ' the method goes straight to building the result.
        If Not (CalcHaiData Is Nothing Or AllHaiData Is Nothing) OrElse JobData.ReadAllJobData(IOjob, "", 0, -1) Then
            ' With no full-model data, AllData starts from the job's own records, and the
            ' CalcHaiData records are merged into it below.
            If AllHaiData Is Nothing Then
                AllData = CalcHaiData_CreateDefaultValues()
                AllData.IsEmpty = True
            Else
                ' The caller's full-model records are copied into new arrays, so merging into
                ' AllData below does not resize or reorder the caller's arrays.
                AllData.IsEmpty = False
                AllData.Nspx = AllHaiData.Nspx
                AllData.Nspy = AllHaiData.Nspy
                AllData.Nspz = AllHaiData.Nspz

                AllData.FFhai = CalcHaiData_CopyFFFhai(AllHaiData.FFhai)
                AllData.FChai = CalcHaiData_CopyFCChai(AllHaiData.FChai)
                AllData.NNhai = CalcHaiData_CopyNNNhai(AllHaiData.NNhai)
                AllData.CChai = CalcHaiData_CopyCCChai(AllHaiData.CChai)
                AllData.PPhai = CalcHaiData_CopyPPPhai(AllHaiData.PPhai)
                AllData.GGhai = CalcHaiData_CopyGGGhai(AllHaiData.GGhai)
                AllData.WWhai = CalcHaiData_CopyWWWhai(AllHaiData.WWhai)
                AllData.XWhai = CalcHaiData_CopyXWWhai(AllHaiData.XWhai)
                AllData.BRAThai = CalcHaiData_CopyBRAThai(AllHaiData.BRAThai)
                AllData.KOBAhai = CalcHaiData_CopyKOBAhai(AllHaiData.KOBAhai)
                AllData.SLABhai = CalcHaiData_CopySLABhai(AllHaiData.SLABhai)

                ' Folds AllData's records into the JobData arrays before any builder looks them up
                ' there; CalcData still holds its constructor's blank arrays at this point, so it
                ' adds nothing yet.
                PrepareHaiData()
                ' Polygons are copied separately, because PrepareHaiData does not handle them.
                AllData.PolygonArray = CalcHaiData_CopyPolygonArray(AllHaiData.PolygonArray) '20120814

            End If
            ' Same steps for the caller's subset; when it is absent, CalcData is also taken from
            ' JobData.
            If CalcHaiData Is Nothing Then
                CalcData = CalcHaiData_CreateDefaultValues()
                CalcData.IsEmpty = True
            Else
                CalcData.IsEmpty = False
                CalcData.Nspx = CalcHaiData.Nspx
                CalcData.Nspy = CalcHaiData.Nspy
                CalcData.Nspz = CalcHaiData.Nspz

                CalcData.FFhai = CalcHaiData_CopyFFFhai(CalcHaiData.FFhai)
                CalcData.FChai = CalcHaiData_CopyFCChai(CalcHaiData.FChai)
                CalcData.NNhai = CalcHaiData_CopyNNNhai(CalcHaiData.NNhai)
                CalcData.CChai = CalcHaiData_CopyCCChai(CalcHaiData.CChai)
                CalcData.PPhai = CalcHaiData_CopyPPPhai(CalcHaiData.PPhai)
                CalcData.GGhai = CalcHaiData_CopyGGGhai(CalcHaiData.GGhai)
                CalcData.WWhai = CalcHaiData_CopyWWWhai(CalcHaiData.WWhai)
                CalcData.XWhai = CalcHaiData_CopyXWWhai(CalcHaiData.XWhai)
                CalcData.BRAThai = CalcHaiData_CopyBRAThai(CalcHaiData.BRAThai)
                CalcData.KOBAhai = CalcHaiData_CopyKOBAhai(CalcHaiData.KOBAhai)
                CalcData.SLABhai = CalcHaiData_CopySLABhai(CalcHaiData.SLABhai)

                ' Runs again, so CalcData's records, folded after AllData's, replace any JobData
                ' record with the same id.
                PrepareHaiData()
                CalcData.PolygonArray = CalcHaiData_CopyPolygonArray(CalcHaiData.PolygonArray) '20120814
                '製図用の自動生成への反映
                'FFhai
                CalcHaiData_CopyFFFhai(AllData.FFhai, CalcData.FFhai)
                'FChai
                CalcHaiData_CopyFCChai(AllData.FChai, CalcData.FChai)
                'NNhai
                CalcHaiData_CopyNNNhai(AllData.NNhai, CalcData.NNhai)
                'CChai
                CalcHaiData_CopyCCChai(AllData.CChai, CalcData.CChai)
                'PPhai
                CalcHaiData_CopyPPPhai(AllData.PPhai, CalcData.PPhai)
                'GGhai
                CalcHaiData_CopyGGGhai(AllData.GGhai, CalcData.GGhai)
                'WWhai
                CalcHaiData_CopyWWWhai(AllData.WWhai, CalcData.WWhai)
                'XWhai
                CalcHaiData_CopyXWWhai(AllData.XWhai, CalcData.XWhai)
                'BRAThai
                CalcHaiData_CopyBRAThai(AllData.BRAThai, CalcData.BRAThai)
                'KOBAhai
                CalcHaiData_CopyKOBAhai(AllData.KOBAhai, CalcData.KOBAhai)
                'SLABhai
                CalcHaiData_CopySLABhai(AllData.SLABhai, CalcData.SLABhai)
                'PolygonArray
                CalcHaiData_CopyPolygonArray(AllData.PolygonArray, CalcData.PolygonArray)

            End If

            '初期化
            ''mod20220426
            If AllData.PolygonArray Is Nothing OrElse UBound(AllData.PolygonArray) <= 0 OrElse PolygonCount = -1 Then
                ' The array is reset to a single blank slot when it is missing, holds nothing
                ' beyond slot 0, or PolygonCount was set to -1; otherwise the count is taken from
                ' its upper bound, for example 120 for an array sized 0 to 120.
                PolygonCount = 0
                AllData.PolygonArray = New FileFormat.Polygon3DArrayxStructure(PolygonCount) {}
            Else
                PolygonCount = UBound(AllData.PolygonArray)
            End If

            ' Capacity starts equal to the count, so the first append in MergePolygonsIntoModel
            ' grows the array by GrowthStep.
            PolygonCapacity = PolygonCount

            If NodeInfo Is Nothing Then
                ' PolyNodes is sized by the number of KeiNode records but indexed by node ID, and
                ' it grows below whenever an ID exceeds that size.
                ReDim PolyNodes(UBound(JobData.KeiNode))
                '--- 2018/08/30 ---
                For k = 1 To UBound(JobData.KeiNode)
                    Dim pcs As String = ""
                    Dim nms As String = ""
                    Dim lvs As String = ""
                    Dim PolyNodeID As Integer = JobData.KeiNode(k).ID
                    ' Nodes that GetNodeXYZ cannot place leave their PolyNodes slot as Nothing.
                    If SetDataClass.GetNodeXYZ(JobData.KeiNode(k), i, j, S3di, pcs, nms, lvs) Then
                        '20120531 連番修正　追加
                        If i = -1 Then
                            i = 0
                        End If
                        If i = -2 Then '20131123　追加　部材分割で追加されるGNode情報の変更
                            ' -1 moves to index 0, and -2 moves to Nspx + 2, the last X index
                            ' NodeGrid has when AllData.Nspx equals JobData.Nspx; with Nspx 5,
                            ' that is 7. Y is treated the same way using Nspy.
                            i = JobData.Nspx + 2
                        End If
                        If j = -1 Then
                            j = 0
                        End If
                        If j = -2 Then '20131123　追加　部材分割で追加されるGNode情報の変更
                            j = JobData.Nspy + 2
                        End If
                        ' Grows PolyNodes when a node ID is above the current upper bound; for
                        ' example, ID 250 with 200 KeiNode records raises the bound to 250, and
                        ' lower IDs keep their slots.
                        If PolyNodeID > UBound(PolyNodes) Then
                            ReDim Preserve PolyNodes(PolyNodeID)
                        End If
                        PolyNodes(PolyNodeID) = New PolyNodeClass
                        PolyNodes(PolyNodeID).X = i
                        PolyNodes(PolyNodeID).Y = j
                        PolyNodes(PolyNodeID).Z = S3di
                        PolyNodes(PolyNodeID).Xname = pcs
                        PolyNodes(PolyNodeID).Yname = nms
                        PolyNodes(PolyNodeID).Zname = lvs
                        '追加20120821
                        PolyNodes(PolyNodeID).Node = JobData.KeiNode(k)
                    End If
                Next
                '--- --- ---
            Else
                '--- 2018/08/30 ---
                ReDim PolyNodes(UBound(NodeInfo))
                ' A supplied NodeInfo is cloned position for position, so its index must already
                ' be the node ID that the member records refer to.
                For k = 1 To UBound(NodeInfo)
                    PolyNodes(k) = NodeInfo(k).Clone
                Next
                '--- --- ---
            End If

            ''Add20120718
            ReDim NodeGrid(AllData.Nspx + 2, AllData.Nspy + 2, AllData.Nspz + 1)
            ' GirderGrid has the same cell range as NodeGrid, plus a direction index of 0 or 1.
            ' Both are sized from AllData, so every node a record refers to must have grid indexes
            ' inside these bounds.
            ReDim GirderGrid(AllData.Nspx + 2, AllData.Nspy + 2, AllData.Nspz + 1, 1)
            ' Node records claim their cell; a later record in the same cell, including those from
            ' the foundation and column loops that follow, replaces the earlier entry.
            For i = 1 To UBound(AllData.NNhai)
                Dim Index1 As Integer = PolyNodes(AllData.NNhai(i).NodeID).X
                Dim Index2 As Integer = PolyNodes(AllData.NNhai(i).NodeID).Y
                Dim Index3 As Integer = PolyNodes(AllData.NNhai(i).NodeID).Z
                NodeGrid(Index1, Index2, Index3) = New NodeHaiRef
                NodeGrid(Index1, Index2, Index3).NodeID = AllData.NNhai(i).NodeID
                NodeGrid(Index1, Index2, Index3).HaiIndex = i
                NodeGrid(Index1, Index2, Index3).HaiFile = "NNNHAI"
                NodeGrid(Index1, Index2, Index3).HaiRec = AllData.NNhai(i).GID
                NodeGrid(Index1, Index2, Index3).Fugo = AllData.NNhai(i).Fugo
                NodeGrid(Index1, Index2, Index3).Xpos = PolyNodes(AllData.NNhai(i).NodeID).Node.PosiX
                NodeGrid(Index1, Index2, Index3).Ypos = PolyNodes(AllData.NNhai(i).NodeID).Node.PosiY
                NodeGrid(Index1, Index2, Index3).Zpos = PolyNodes(AllData.NNhai(i).NodeID).Node.PosiZ
                NodeGrid(Index1, Index2, Index3).NeighborX = 0
                NodeGrid(Index1, Index2, Index3).NeighborY = 0
                NodeGrid(Index1, Index2, Index3).NeighborZ = 0
            Next
            ' Foundation column records, filled with the same layout as node records.
            For i = 1 To UBound(AllData.FChai)
                Dim Index1 As Integer = PolyNodes(AllData.FChai(i).NodeID).X
                Dim Index2 As Integer = PolyNodes(AllData.FChai(i).NodeID).Y
                Dim Index3 As Integer = PolyNodes(AllData.FChai(i).NodeID).Z
                NodeGrid(Index1, Index2, Index3) = New NodeHaiRef
                NodeGrid(Index1, Index2, Index3).NodeID = AllData.FChai(i).NodeID
                NodeGrid(Index1, Index2, Index3).HaiIndex = i
                NodeGrid(Index1, Index2, Index3).HaiFile = "FCCHAI"
                NodeGrid(Index1, Index2, Index3).HaiRec = AllData.FChai(i).GID
                NodeGrid(Index1, Index2, Index3).Fugo = AllData.FChai(i).Fugo
                NodeGrid(Index1, Index2, Index3).Xpos = PolyNodes(AllData.FChai(i).NodeID).Node.PosiX
                NodeGrid(Index1, Index2, Index3).Ypos = PolyNodes(AllData.FChai(i).NodeID).Node.PosiY
                NodeGrid(Index1, Index2, Index3).Zpos = PolyNodes(AllData.FChai(i).NodeID).Node.PosiZ
                NodeGrid(Index1, Index2, Index3).NeighborX = 0
                NodeGrid(Index1, Index2, Index3).NeighborY = 0
                NodeGrid(Index1, Index2, Index3).NeighborZ = 0
            Next
            ' An inclined column stores both end cells pointing at each other; a vertical column
            ' fills every cell from its base level up to its top level.
            For i = 1 To UBound(AllData.CChai)
                '柱Start
                Dim Index1 As Integer = PolyNodes(AllData.CChai(i).BNodeID).X
                Dim Index2 As Integer = PolyNodes(AllData.CChai(i).BNodeID).Y
                Dim Index3 As Integer = PolyNodes(AllData.CChai(i).BNodeID).Z
                '柱End
                Dim Index1End As Integer = PolyNodes(AllData.CChai(i).TNodeID).X
                Dim Index2End As Integer = PolyNodes(AllData.CChai(i).TNodeID).Y
                Dim Index3End As Integer = PolyNodes(AllData.CChai(i).TNodeID).Z
                ' Base and top differ in X or Y, so the column is inclined.
                If (Index1 <> Index1End) Or (Index2 <> Index2End) Then
                    ' Ends at the same level get the top moved up one level, as long as that stays
                    ' within Nspz + 1.
                    If Index3 = Index3End Then
                        If Index3End < AllData.Nspz + 1 Then
                            Index3End = Index3End + 1
                        End If
                    End If
                    '柱Start
                    NodeGrid(Index1, Index2, Index3) = New NodeHaiRef
                    NodeGrid(Index1, Index2, Index3).NodeID = AllData.CChai(i).BNodeID
                    NodeGrid(Index1, Index2, Index3).HaiIndex = i
                    NodeGrid(Index1, Index2, Index3).HaiFile = "CCCHAI"
                    NodeGrid(Index1, Index2, Index3).HaiRec = AllData.CChai(i).GroupId
                    NodeGrid(Index1, Index2, Index3).Fugo = AllData.CChai(i).Fugo
                    NodeGrid(Index1, Index2, Index3).Xpos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiX
                    NodeGrid(Index1, Index2, Index3).Ypos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiY
                    NodeGrid(Index1, Index2, Index3).Zpos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiZ
                    NodeGrid(Index1, Index2, Index3).NeighborX = Index1End
                    NodeGrid(Index1, Index2, Index3).NeighborY = Index2End
                    NodeGrid(Index1, Index2, Index3).NeighborZ = Index3End
                    '柱End
                    NodeGrid(Index1End, Index2End, Index3End) = New NodeHaiRef
                    NodeGrid(Index1End, Index2End, Index3End).NodeID = AllData.CChai(i).TNodeID
                    NodeGrid(Index1End, Index2End, Index3End).HaiIndex = i
                    NodeGrid(Index1End, Index2End, Index3End).HaiFile = "CCCHAI"
                    NodeGrid(Index1End, Index2End, Index3End).HaiRec = AllData.CChai(i).GroupId
                    NodeGrid(Index1End, Index2End, Index3End).Fugo = AllData.CChai(i).Fugo
                    NodeGrid(Index1End, Index2End, Index3End).Xpos = PolyNodes(AllData.CChai(i).TNodeID).Node.PosiX
                    NodeGrid(Index1End, Index2End, Index3End).Ypos = PolyNodes(AllData.CChai(i).TNodeID).Node.PosiY
                    NodeGrid(Index1End, Index2End, Index3End).Zpos = PolyNodes(AllData.CChai(i).TNodeID).Node.PosiZ
                    NodeGrid(Index1End, Index2End, Index3End).NeighborX = Index1
                    NodeGrid(Index1End, Index2End, Index3End).NeighborY = Index2
                    NodeGrid(Index1End, Index2End, Index3End).NeighborZ = Index3
                Else
                    '柱Start
                    If Index3 < 0 Then
                        ' A negative base level is clamped to 0 so that the loop below stays
                        ' inside the grid.
                        Index3 = 0
                    End If
                    ' With base and top at the same level, the top is raised one level, so a base
                    ' at z 2 fills cells 2 and 3; at Nspz + 1 it is left as it is and only one
                    ' cell is filled.
                    If Index3 = Index3End Then
                        If Index3End < AllData.Nspz + 1 Then
                            Index3End = Index3End + 1
                        End If
                    End If
                    Dim l As Integer = Index1
                    Dim m As Integer = Index2
                    For n As Integer = Index3 To Index3End
                        ' The base cell is written only when it is empty, so a node or foundation
                        ' record already there is kept; cells above it are overwritten. For base 1
                        ' and top 3, cell 1 may keep its node entry while cells 2 and 3 take the
                        ' column.
                        If n <> Index3 OrElse NodeGrid(l, m, n) Is Nothing Then
                            NodeGrid(l, m, n) = New NodeHaiRef
                            ' Every filled cell refers to the base node and its position,
                            ' including the cells at upper levels.
                            NodeGrid(l, m, n).NodeID = AllData.CChai(i).BNodeID
                            NodeGrid(l, m, n).HaiIndex = i
                            NodeGrid(l, m, n).HaiFile = "CCCHAI"
                            NodeGrid(l, m, n).HaiRec = AllData.CChai(i).GroupId
                            NodeGrid(l, m, n).Fugo = AllData.CChai(i).Fugo
                            NodeGrid(l, m, n).Xpos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiX
                            NodeGrid(l, m, n).Ypos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiY
                            NodeGrid(l, m, n).Zpos = PolyNodes(AllData.CChai(i).BNodeID).Node.PosiZ
                            NodeGrid(l, m, n).NeighborX = 0
                            NodeGrid(l, m, n).NeighborY = 0
                            NodeGrid(l, m, n).NeighborZ = 0
                        End If
                    Next
                End If
            Next
            For i = 1 To UBound(AllData.GGhai)
                Dim Index1 As Integer = PolyNodes(AllData.GGhai(i).SNodeID).X
                Dim Index2 As Integer = PolyNodes(AllData.GGhai(i).SNodeID).Y
                Dim Index3 As Integer = PolyNodes(AllData.GGhai(i).SNodeID).Z
                'End
                Dim Index1End As Integer = PolyNodes(AllData.GGhai(i).ENodeID).X
                Dim Index2End As Integer = PolyNodes(AllData.GGhai(i).ENodeID).Y
                Dim Index3End As Integer = PolyNodes(AllData.GGhai(i).ENodeID).Z
                ' And binds tighter than Or, so the test reads Not ((X differs And Y differs) Or Z
                ' differs). Only girders with both ends on one level that run along a single axis
                ' are placed; diagonal or sloped girders are skipped.
                If Not ((Index1 <> Index1End) And (Index2 <> Index2End) Or (Index3 <> Index3End)) Then
                    '梁Start,End
                    Dim ss As Integer = 0
                    ''2014/7/12 Z方向の計算結果にNGあり
                    If (Index1 = Index1End) Then ' Y方向
                        ' Same X, so the girder runs along Y and uses direction index 1.
                        ss = 1
                        Dim mm As Integer = Index1
                        Dim nn As Integer = Index3
                        If nn < 0 Then
                            nn = 0
                        End If
                        ' Ends are ordered so that the loop runs upward; a girder from y 4 to y 2
                        ' becomes 2 to 4.
                        If Index2 > Index2End Then ''修正20110829
                            CoordTool.SwapValue(Index2, Index2End)
                        End If
                        ' A zero-length span is widened to one cell.
                        If Index2 = Index2End Then ' 2018/07/09
                            Index2End = Index2End + 1
                        End If

                        '--- 2019/03/07 ---
                        For s As Integer = Index2 To Index2End - 1
                            ' One cell per span segment, from the lower end up to one below the
                            ' upper end; for 2 to 4, that is cells 2 and 3. Each cell gets a new
                            ' NodeHaiRef even when no node is found there, in which case the entry
                            ' keeps its default values.
                            GirderGrid(mm, s, nn, ss) = New NodeHaiRef
                            Dim TmpNode As Poly3D.PolyNodeClass
                            ' Position data comes from the node that CalcSub.FindNodeByCoords
                            ' returns for the cell, not from the girder's own end nodes.
                            TmpNode = CalcSub.FindNodeByCoords(mm, s, nn)
                            If Not TmpNode Is Nothing Then
                                GirderGrid(mm, s, nn, ss).NodeID = TmpNode.Node.ID
                                GirderGrid(mm, s, nn, ss).HaiIndex = i
                                GirderGrid(mm, s, nn, ss).HaiFile = "GGGHAI"
                                GirderGrid(mm, s, nn, ss).HaiRec = AllData.GGhai(i).GroupId
                                GirderGrid(mm, s, nn, ss).Fugo = AllData.GGhai(i).Fugo
                                GirderGrid(mm, s, nn, ss).Xpos = TmpNode.Node.PosiX
                                GirderGrid(mm, s, nn, ss).Ypos = TmpNode.Node.PosiY
                                GirderGrid(mm, s, nn, ss).Zpos = TmpNode.Node.PosiZ
                                GirderGrid(mm, s, nn, ss).NeighborX = 0
                                GirderGrid(mm, s, nn, ss).NeighborY = 0
                                GirderGrid(mm, s, nn, ss).NeighborZ = 0

                            End If
                        Next
                        '--- --- ---
                    ElseIf Index2 = Index2End Then ' X方向
                        ' Same Y, so the girder runs along X and uses direction index 0; the steps
                        ' mirror the Y case.
                        ss = 0
                        Dim mm As Integer = Index2
                        Dim nn As Integer = Index3
                        If nn < 0 Then
                            nn = 0
                        End If
                        If Index1 > Index1End Then ''修正20110829
                            CoordTool.SwapValue(Index1, Index1End)
                        End If
                        If Index1 = Index1End Then
                            Index1End = Index1End + 1
                        End If
                        '--- 2019/03/07 ---
                        For s As Integer = Index1 To Index1End - 1
                            GirderGrid(s, mm, nn, ss) = New NodeHaiRef
                            Dim TmpNode As Poly3D.PolyNodeClass = CalcSub.FindNodeByCoords(s, mm, nn)
                            If Not TmpNode Is Nothing Then
                                GirderGrid(s, mm, nn, ss).NodeID = TmpNode.Node.ID
                                GirderGrid(s, mm, nn, ss).HaiIndex = i
                                GirderGrid(s, mm, nn, ss).HaiFile = "GGGHAI"
                                GirderGrid(s, mm, nn, ss).HaiRec = AllData.GGhai(i).GroupId
                                GirderGrid(s, mm, nn, ss).Fugo = AllData.GGhai(i).Fugo
                                GirderGrid(s, mm, nn, ss).Xpos = TmpNode.Node.PosiX
                                GirderGrid(s, mm, nn, ss).Ypos = TmpNode.Node.PosiY
                                GirderGrid(s, mm, nn, ss).Zpos = TmpNode.Node.PosiZ
                                GirderGrid(s, mm, nn, ss).NeighborX = 0
                                GirderGrid(s, mm, nn, ss).NeighborY = 0
                                GirderGrid(s, mm, nn, ss).NeighborZ = 0
                            End If
                        Next
                        '--- --- ---

                    End If
                End If
            Next
            ' Must follow the grid filling, since it sizes its own grids from NodeGrid and reads
            ' PolyNodes and AllData.CChai.
            SetColumnLinkGrid()

            '20150813
            JobData.ConvertCJTSTA2CJJSTA()
            ' These JobData conversions run after the grids are built and before any polygon
            ' builder.
            JobData.ConvertGJTSTA2GJJSTA()

            ' The data-loading gauge closes here, and a second gauge listing the build steps
            ' replaces it.
            If GaugeEnabled Then
                BasicTool.GaugeProgress.GaugePercent(100, sMessage1(1))
                System.Windows.Forms.Application.DoEvents()
                BasicTool.GaugeProgress.GaugeClose()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' MemberFlags now holds every step marked by the copy functions, so the step list is
            ' complete only at this point.
            MemberFlags.BuildItemNames()
            If GaugeEnabled Then
                ' The step names become the gauge's message list; the null check guards the form
                ' before it is positioned.
                BasicTool.GaugeProgress.GaugeShow(MemberFlags.ItemNames, BasicTool.MainOwnerForm)
                If Not BasicTool.GaugeProgress.GaugeForm Is Nothing Then
                    BasicTool.GaugeProgress.GaugeForm.BringToFront()
                    BasicTool.GaugeProgress.GaugeForm.Left = (Screen.PrimaryScreen.Bounds.Width - BasicTool.GaugeProgress.GaugeForm.Width) / 2
                    BasicTool.GaugeProgress.GaugeForm.Top = (Screen.PrimaryScreen.Bounds.Height - BasicTool.GaugeProgress.GaugeForm.Height) / 2
                    BasicTool.GaugeProgress.GaugeForm.TopMost = True
                    BasicTool.GaugeProgress.GaugeForm.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            '　 終了戻り値設定
            '-----------------------------------------------------------------------------------------------------------------------
            Dim returnPoly3D() As FileFormat.Polygon3DArrayxStructure = Nothing

            ' MergePolygonList reads each builder's array from index 1 and folds it into polycnt
            ' by LineID, HaiFile and HaiRec. Order matters: a later builder's polygon with the
            ' same key replaces the earlier one in place.
            returnPoly3D = App.Geometry.Polygon3DBuilder.BuildPolygonArray()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.PolygonBuilder2.BuildFchPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.StructurePolygonBuilder.BuildPolygonArray()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.PolygonBuilder2.BuildCchPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.PolygonBuilder2.BuildPphPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.SolidBuilder2.BuildPolygonArray()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.ElementGeometryBuilder.BuildWwhaiPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.SolidBuilder.BuildPolygonArray()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.SectionSolidBuilder.BuildSolids()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.SlabPolygonBuilder.BuildSlabPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            returnPoly3D = App.Geometry.ElementGeometryBuilder.BuildXwwhaiPolygons()
            MergePolygonList(polycnt, returnPoly3D)

            ' The diaphragm builder runs only when the development flag is on and a girder is
            ' linked at some column node; a result of length 1 holds only slot 0, which
            ' MergePolygonList would skip anyway.
            If BasicTool.DevelopmentFlag.DiaphragmFlag AndAlso DiaphragmPresent Then
                returnPoly3D = App.Geometry.PolygonBuilder.BuildPolygonArray()
                If returnPoly3D.Count > 1 Then
                    MergePolygonList(polycnt, returnPoly3D)
                End If
            End If

            App.Geometry.PolygonSplitter.ProcessPolygons(polycnt)

            ' Keeps PolygonCount + 1 slots, dropping any spare capacity, and brings
            ' PolygonCapacity back in line with the count.
            ReDim Preserve AllData.PolygonArray(PolygonCount)
            PolygonCapacity = PolygonCount

            ' Closes the step gauge opened after BuildItemNames.
            If GaugeEnabled Then
                BasicTool.GaugeProgress.GaugeClose()
                System.Windows.Forms.Application.DoEvents()
            End If
        End If

        ' Result array with slot 0; it is filled below in one of three ways.
        Dim rReturnValue(0) As FileFormat.Polygon3DArrayxStructure
        S3di = 0
        ' Full rebuild: JobData.PolygonArray and the result each get their own clones of every
        ' polygon, with a blank slot 0.
        If CalcHaiData Is Nothing Then
            ReDim JobData.PolygonArray(UBound(AllData.PolygonArray))
            ReDim rReturnValue(UBound(AllData.PolygonArray))
            JobData.PolygonArray(0) = New FileFormat.Polygon3DArrayxStructure
            rReturnValue(0) = New FileFormat.Polygon3DArrayxStructure
            For i = 1 To UBound(AllData.PolygonArray)
                JobData.PolygonArray(i) = AllData.PolygonArray(i).Clone
                rReturnValue(i) = AllData.PolygonArray(i).Clone
            Next
            '---- Detail3Dの初期化 2018/08/30
            JobData.DetailArray = Nothing
            ' Detail data and its counters are cleared, and the empty state is written through
            ' Database.
            Detail3D.PolygonDetailIndex = 0
            Detail3D.DetailCount = 0

            Dim db As New Database("", "")
            db.WriteDetail3DArray(0, JobData.DetailArray)
            db.ReadJobInfo(JobData.JobInfo)
            ' The job info is read first and written back with only the version field changed.
            JobData.JobInfo.PolyMakeVersion = MakeVersionPoly3D
            db.WriteJobInfo(JobData.JobInfo)
        Else
            ' Filtered result: a polygon is kept when its HaiRec matches the id of any record the
            ' caller passed, checking the member types in this order. GoTo NextI stops at the
            ' first match, so each polygon is added at most once; S3di counts the polygons kept.
            If Not ReturnPolyAll Then
                For i = 1 To UBound(AllData.PolygonArray)
                    For k = 1 To UBound(CalcHaiData.FFhai)
                        ' Only HaiRec is compared for this type, so the polygon's HaiFile plays no
                        ' part in the match.
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.FFhai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.FChai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.FChai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.NNhai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.NNhai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.CChai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.CChai(k).GroupId Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.PPhai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.PPhai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.GGhai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.GGhai(k).GroupId Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.WWhai)
                        ' Walls compare HaiFile as well: the wall itself matches on WWWHAI and its
                        ' GroupId, and each entry in Open matches on WWKHAI and that entry's
                        ' GroupId.
                        If AllData.PolygonArray(i).HaiFile = "WWWHAI" And AllData.PolygonArray(i).HaiRec = CalcHaiData.WWhai(k).GroupId Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        Else
                            For m As Integer = 1 To UBound(CalcHaiData.WWhai(k).Open)
                                If AllData.PolygonArray(i).HaiFile = "WWKHAI" And AllData.PolygonArray(i).HaiRec = CalcHaiData.WWhai(k).Open(m).GroupId Then
                                    S3di = S3di + 1
                                    ReDim Preserve rReturnValue(S3di)
                                    rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                                    GoTo NextI
                                End If
                            Next
                        End If

                    Next
                    ' XWhai records follow the same rule, with XWWHAI for the record and XWKHAI
                    ' for the entries in its Open.
                    For k = 1 To UBound(CalcHaiData.XWhai)
                        If AllData.PolygonArray(i).HaiFile = "XWWHAI" And AllData.PolygonArray(i).HaiRec = CalcHaiData.XWhai(k).GroupId Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        Else
                            For m As Integer = 1 To UBound(CalcHaiData.XWhai(k).Open)
                                If AllData.PolygonArray(i).HaiFile = "XWKHAI" And AllData.PolygonArray(i).HaiRec = CalcHaiData.XWhai(k).Open(m).GroupId Then
                                    S3di = S3di + 1
                                    ReDim Preserve rReturnValue(S3di)
                                    rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                                    GoTo NextI
                                End If
                            Next
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.BRAThai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.BRAThai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.KOBAhai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.KOBAhai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            GoTo NextI
                        End If
                    Next
                    For k = 1 To UBound(CalcHaiData.SLABhai)
                        If AllData.PolygonArray(i).HaiRec = CalcHaiData.SLABhai(k).GID Then
                            S3di = S3di + 1
                            ReDim Preserve rReturnValue(S3di)
                            rReturnValue(S3di) = AllData.PolygonArray(i).Clone
                            ' This is the last type, so Exit For falls through to NextI just as
                            ' GoTo would.
                            Exit For
                        End If
                    Next
NextI:
                Next
            Else
                ' ReturnPolyAll returns every polygon and also replaces JobData.PolygonArray, as
                ' the full rebuild does, but without the detail reset or the job info update.
                ReDim JobData.PolygonArray(UBound(AllData.PolygonArray))
                ReDim rReturnValue(UBound(AllData.PolygonArray))
                JobData.PolygonArray(0) = New FileFormat.Polygon3DArrayxStructure
                rReturnValue(0) = New FileFormat.Polygon3DArrayxStructure
                For i = 1 To UBound(AllData.PolygonArray)
                    JobData.PolygonArray(i) = AllData.PolygonArray(i).Clone
                    rReturnValue(i) = AllData.PolygonArray(i).Clone
                Next

            End If
        End If
        Return rReturnValue
    End Function

    ''' <summary>
    ''' Converts each polygon in PolyData into PolyDataArrangeDraw lines and circles for the given
    ''' frame and plane. The result has the same bounds as PolyData, so DA(n) belongs to
    ''' PolyData(n); slot 0, and polygons whose LineID has no case, stay as empty draw data. Member
    ''' data is set up as in MakePolygon, except that AllData is a plain copy of CalcData, with no
    ''' merging.
    ''' </summary>
    Public Shared Function MakeArrangeOutLine(PolyData() As FileFormat.Polygon3DArrayxStructure, Frame As String, FramePlane As CoordTool.Plane3D, Optional ByVal CalcHaiData As CalcHaitiData = Nothing, Optional ByRef NodeInfo() As Poly3D.PolyNodeClass = Nothing) As PolyDataArrangeDraw()
        ' The gauge is switched off at the start, so the gauge steps in this method stay inactive.
        GaugeEnabled = False
        If UBound(PolyData) < 100 Then
            GaugeEnabled = False
        End If
        '配置図用委線ポリゴン作成

        Dim sMessage1() As String = {"", "部材線分抽出中"}
        If GaugeEnabled Then
            BasicTool.GaugeProgress.GaugeShow(sMessage1, BasicTool.MainOwnerForm)
            BasicTool.GaugeProgress.GaugePercent(0, sMessage1(1))
            BasicTool.GaugeProgress.GaugeForm.BringToFront()
            BasicTool.GaugeProgress.GaugeForm.Left = (Screen.PrimaryScreen.Bounds.Width - BasicTool.GaugeProgress.GaugeForm.Width) / 2
            BasicTool.GaugeProgress.GaugeForm.Top = (Screen.PrimaryScreen.Bounds.Height - BasicTool.GaugeProgress.GaugeForm.Height) / 2
            BasicTool.GaugeProgress.GaugeForm.TopMost = True
            BasicTool.GaugeProgress.GaugeForm.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Every slot, including 0, starts with an empty PolyDataArrangeDraw, so Simple and Detail
        ' can be read for any index.
        Dim DA(UBound(PolyData)) As PolyDataArrangeDraw
        Dim i As Integer
        Dim j As Integer
        Dim S3di As Integer
        For n As Integer = 0 To UBound(PolyData)
            DA(n) = New PolyDataArrangeDraw
        Next

        ' Ensures the shared fields exist when this runs before any MakePolygon call; MemberFlags
        ' must exist before the copy functions mark steps on it.
        If CalcData Is Nothing Then
            CalcData = New CalcHaitiData
        End If

        If MemberFlags Is Nothing Then
            MemberFlags = New ComponentFlags
        End If
        '-----------------------------------------------------------------
        '2017/5/29
        '-----------------------------------------------------------------
        If CalcHaiData Is Nothing Then
            CalcData = CalcHaiData_CreateDefaultValues()
            CalcData.IsEmpty = True
        Else
            CalcData.IsEmpty = False
            CalcData.Nspx = CalcHaiData.Nspx
            CalcData.Nspy = CalcHaiData.Nspy
            CalcData.Nspz = CalcHaiData.Nspz

            CalcData.FFhai = CalcHaiData_CopyFFFhai(CalcHaiData.FFhai)
            CalcData.FChai = CalcHaiData_CopyFCChai(CalcHaiData.FChai)
            CalcData.NNhai = CalcHaiData_CopyNNNhai(CalcHaiData.NNhai)
            CalcData.CChai = CalcHaiData_CopyCCChai(CalcHaiData.CChai)
            CalcData.PPhai = CalcHaiData_CopyPPPhai(CalcHaiData.PPhai)
            CalcData.GGhai = CalcHaiData_CopyGGGhai(CalcHaiData.GGhai)
            CalcData.WWhai = CalcHaiData_CopyWWWhai(CalcHaiData.WWhai)
            CalcData.XWhai = CalcHaiData_CopyXWWhai(CalcHaiData.XWhai)
            CalcData.BRAThai = CalcHaiData_CopyBRAThai(CalcHaiData.BRAThai)
            CalcData.KOBAhai = CalcHaiData_CopyKOBAhai(CalcHaiData.KOBAhai)
            CalcData.SLABhai = CalcHaiData_CopySLABhai(CalcHaiData.SLABhai)

            ' Folds the caller's records into JobData so the draw builders can find them there.
            PrepareHaiData()
            CalcData.PolygonArray = CalcHaiData_CopyPolygonArray(CalcHaiData.PolygonArray) '20120814
        End If

        ' AllData is rebuilt from CalcData alone, so here it holds exactly CalcData's records and
        ' polygons in new arrays.
        AllData = New CalcHaitiData With {
            .IsEmpty = False,
            .Nspx = CalcData.Nspx,
            .Nspy = CalcData.Nspy,
            .Nspz = CalcData.Nspz,
            .FFhai = CalcHaiData_CopyFFFhai(CalcData.FFhai),
            .FChai = CalcHaiData_CopyFCChai(CalcData.FChai),
            .NNhai = CalcHaiData_CopyNNNhai(CalcData.NNhai),
            .CChai = CalcHaiData_CopyCCChai(CalcData.CChai),
            .PPhai = CalcHaiData_CopyPPPhai(CalcData.PPhai),
            .GGhai = CalcHaiData_CopyGGGhai(CalcData.GGhai),
            .WWhai = CalcHaiData_CopyWWWhai(CalcData.WWhai),
            .XWhai = CalcHaiData_CopyXWWhai(CalcData.XWhai),
            .BRAThai = CalcHaiData_CopyBRAThai(CalcData.BRAThai),
            .KOBAhai = CalcHaiData_CopyKOBAhai(CalcData.KOBAhai),
            .SLABhai = CalcHaiData_CopySLABhai(CalcData.SLABhai),
            .PolygonArray = CalcHaiData_CopyPolygonArray(CalcData.PolygonArray)}

        '初期化
        ''mod20220426
        If AllData.PolygonArray Is Nothing OrElse UBound(AllData.PolygonArray) <= 0 OrElse PolygonCount = -1 Then
            ' Same reset rule as in MakePolygon.
            PolygonCount = 0
            AllData.PolygonArray = New FileFormat.Polygon3DArrayxStructure(PolygonCount) {}
        Else
            PolygonCount = UBound(AllData.PolygonArray)
        End If

        PolygonCapacity = PolygonCount

        If NodeInfo Is Nothing Then
            ' Unlike MakePolygon, grid indexes of -1 and -2 from GetNodeXYZ are stored exactly as
            ' returned.
            ReDim PolyNodes(UBound(JobData.KeiNode))
            For k As Integer = 1 To UBound(JobData.KeiNode)
                Dim pcs As String = ""
                Dim nms As String = ""
                Dim lvs As String = ""
                Dim PolyNodeID As Integer = JobData.KeiNode(k).ID
                If SetDataClass.GetNodeXYZ(JobData.KeiNode(k), i, j, S3di, pcs, nms, lvs) Then
                    If PolyNodeID > UBound(PolyNodes) Then
                        ReDim Preserve PolyNodes(PolyNodeID)
                    End If
                    PolyNodes(PolyNodeID) = New PolyNodeClass
                    PolyNodes(PolyNodeID).X = i
                    PolyNodes(PolyNodeID).Y = j
                    PolyNodes(PolyNodeID).Z = S3di
                    PolyNodes(PolyNodeID).Xname = pcs
                    PolyNodes(PolyNodeID).Yname = nms
                    PolyNodes(PolyNodeID).Zname = lvs
                    '追加20120821
                    PolyNodes(PolyNodeID).Node = JobData.KeiNode(k)
                End If
            Next
        Else
            ReDim PolyNodes(UBound(NodeInfo))
            For k As Integer = 1 To UBound(NodeInfo)
                PolyNodes(k) = NodeInfo(k).Clone
            Next
        End If

        For n As Integer = 1 To UBound(PolyData)
            If GaugeEnabled Then
                ' Percentage of polygons done; for example, n = 50 with an upper bound of 200
                ' gives 25.
                BasicTool.GaugeProgress.GaugePercent(CInt(n / UBound(PolyData) * 100), sMessage1(1))
            End If
            ' The LineID selects the builder that turns the polygon into draw data; 901 and 951
            ' produce nothing and also skip the line clean-up below.
            Select Case PolyData(n).LineID
                Case Is = 901, 951
                    '処理なし
                    Continue For
                Case Is = 2002, 2005
                    DA(n) = App.Geometry.Polygon3DBuilder.ArrangeSolidLines(PolyData(n), Frame, FramePlane)
                Case Is = 2052
                    DA(n) = App.Geometry.Polygon3DBuilder.ArrangeSolidShapes(PolyData(n), Frame, FramePlane)
                Case Is = 2202, 2205
                    DA(n) = App.Geometry.StructurePolygonBuilder.CreateDrawData(PolyData(n), Frame, FramePlane)
                Case Is = 2102, 2105, 2302, 2305, 2802
                    DA(n) = App.Geometry.PolygonBuilder2.ArrangeDrawData(PolyData(n), Frame, FramePlane)
                Case Is = 3002, 3702
                    DA(n) = App.Geometry.PolygonBuilder2.ArrangeWindowWallDraw(PolyData(n), Frame, FramePlane)
                Case Is = 2402, 2405, 2502, 2505
                    DA(n) = App.Geometry.SolidBuilder2.CreateLineDrawing(PolyData(n), Frame, FramePlane)
                Case Is = 3102, 3202
                    DA(n) = App.Geometry.SolidBuilder2.CreatePolyDataDrawing(PolyData(n), Frame, FramePlane)
                Case Is = 3302
                    DA(n) = App.Geometry.SolidBuilder.BuildPolygonDraw(PolyData(n), Frame, FramePlane)
                Case Is = 2702, 2705
                    DA(n) = App.Geometry.SlabPolygonBuilder.ArrangeDrawPolygons(PolyData(n), Frame)
                Case Is = 2602, 2605
                    DA(n) = App.Geometry.ElementGeometryBuilder.BuildArrangedDraw(PolyData(n), Frame, FramePlane)
                Case Is = 2652
                    DA(n) = App.Geometry.ElementGeometryBuilder.BuildArrangedDraw(PolyData(n), Frame, FramePlane)
                Case Is = 3401
                    DA(n) = App.Geometry.PolygonBuilder2.ArrangeDiaphragmDraw(PolyData(n), Frame, FramePlane)
                Case Is = 3403
                    DA(n) = App.Geometry.PolygonBuilder2.ArrangeSteelDiaphragmDraw(PolyData(n), Frame, FramePlane)
            End Select
            '重複する線分の削除
            RemoveDupulicationLines(DA(n).Simple.Lines)
            ' Both display levels are chained into connected order; a set with a gap is left as
            ' the builder made it.
            RemoveDupulicationLines(DA(n).Detail.Lines)
        Next
        If GaugeEnabled Then
            BasicTool.GaugeProgress.GaugeClose()
            System.Windows.Forms.Application.DoEvents()
        End If
        Return DA
    End Function

    ''' <summary>
    ''' This fills ColumnLinkGrid and SectionGrid, which the joint plate builder reads, over the
    ''' cells of NodeGrid. ColumnLinkGrid(x, y, z) holds the column whose base node is at (x, y, z),
    ''' with its CCCSTA, BPLSTA and CJTSTA indexes, and, through SetCCChai, every girder that
    ''' ends at the node there. SectionGrid(x, y, z) holds the SCSIGP entry for the column
    ''' pattern at that node: the top end (TPat) of the column below it, else the base end (BPat)
    ''' of the column above. DiaphragmPresent is set when any node has a girder linked.
    ''' </summary>
    Private Shared Sub SetColumnLinkGrid()
        ' NodeIndex maps a grid cell to the position k of its node in JobData.KeiNode; 0 means no
        ' node, which works because KeiNode is read from 1.
        Dim NodeIndex(UBound(NodeGrid, 1), UBound(NodeGrid, 2), UBound(NodeGrid, 3)) As Integer
        ReDim ColumnLinkGrid(UBound(NodeGrid, 1), UBound(NodeGrid, 2), UBound(NodeGrid, 3))
        ReDim SectionGrid(UBound(NodeGrid, 1), UBound(NodeGrid, 2), UBound(NodeGrid, 3))
        DiaphragmPresent = False
        ' Nodes missing from PolyNodes, or past its end, are left out; a later node at the same
        ' cell replaces an earlier one.
        For k As Integer = 1 To UBound(JobData.KeiNode)
            Dim id As Integer = JobData.KeiNode(k).ID
            If id <= UBound(PolyNodes) AndAlso Not PolyNodes(id) Is Nothing Then
                NodeIndex(PolyNodes(id).X, PolyNodes(id).Y, PolyNodes(id).Z) = k
            End If
        Next
        ' Every cell gets its own empty ColumnLink and section entry, so no cell inside the grid
        ' range is Nothing.
        For x As Integer = 0 To UBound(NodeGrid, 1)
            For y As Integer = 0 To UBound(NodeGrid, 2)
                For z As Integer = 0 To UBound(NodeGrid, 3)
                    ColumnLinkGrid(x, y, z) = New ColumnLink
                    SectionGrid(x, y, z) = New FileFormat.SCCSIGPxStructure
                Next
            Next
        Next
        For i As Integer = 1 To UBound(AllData.CChai)
            Dim b As PolyNodeClass = PolyNodes(AllData.CChai(i).BNodeID)
            Dim t As PolyNodeClass = PolyNodes(AllData.CChai(i).TNodeID)
            ' Columns for which SetCCCstaData returns 0 for their base level and Fugo are skipped
            ' entirely.
            Dim sta As Integer = SetDataClass.SetCCCstaData(b.Z, AllData.CChai(i).Fugo)
            If sta = 0 Then Continue For
            Dim StaFile As String = ""
            ' The base plate index is kept only when StaFile shows that SetBPLstaData took it from
            ' the BPL table.
            Dim bpl As Integer = SetDataClass.SetBPLstaData(b.Z, AllData.CChai(i).Fugo, StaFile)
            With ColumnLinkGrid(b.X, b.Y, b.Z)
                .CCCHaiGID = AllData.CChai(i).GroupId
                .CCCStaIndex = sta
                If StaFile = SetDataClass.StaFileBPL Then .BPltStaIndex = bpl
                For j As Integer = 1 To UBound(JobData.CJTSTA)
                    ' Takes the first CJTSTA entry whose Fugo equals the column's JCFugo.
                    If JobData.CJTSTA(j).Fugo = JobData.CCCSTA(sta).JCFugo Then .CCJStaIndex = j : Exit For
                Next
            End With
            ' Patterns are compared after spaces are removed from the CCCSTA text. The top cell is
            ' overwritten on each match, while the base cell is filled only while empty, so the
            ' top pattern of the column below wins over the base pattern of the column above,
            ' whatever their order in CChai.
            For j As Integer = 1 To UBound(JobData.SCSIGP)
                If JobData.SCSIGP(j).Pat = SCLib4.RemoveSpaces(JobData.CCCSTA(sta).TPat) Then SectionGrid(t.X, t.Y, t.Z) = JobData.SCSIGP(j)
                If JobData.SCSIGP(j).Pat = SCLib4.RemoveSpaces(JobData.CCCSTA(sta).BPat) AndAlso SectionGrid(b.X, b.Y, b.Z).Pat = "" Then SectionGrid(b.X, b.Y, b.Z) = JobData.SCSIGP(j)
            Next
        Next
        For x As Integer = 0 To UBound(NodeGrid, 1)
            For y As Integer = 0 To UBound(NodeGrid, 2)
                For z As Integer = 0 To UBound(NodeGrid, 3)
                    ' SetCCChai runs only for cells holding a node; a single return of 1 is enough
                    ' to set DiaphragmPresent.
                    If NodeIndex(x, y, z) <> 0 AndAlso SetCCChai(x, y, z, NodeIndex, ColumnLinkGrid(x, y, z)) = 1 Then DiaphragmPresent = True
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends to ncc a GirderLink for each girder in CalcData.GGhai whose start or end node is the
    ''' node at cell (k, fs, p). It uses the first GGGSTA entry, or failing that the first CGGSTA
    ''' entry, that has StageNumber other than 1, CShape.KEI other than "P", the same Fugo, and
    ''' BlockNumber &lt;= p &lt;= SegmentNumber. Returns 1 when anything was appended, otherwise 0,
    ''' the function's default value.
    ''' </summary>
    Private Shared Function SetCCChai(k As Integer, fs As Integer, p As Integer, NodeIndex(,,) As Integer, ByRef ncc As ColumnLink) As Integer
        Dim i As Integer
        For i = 1 To UBound(CalcData.GGhai)
            ' A GroupId already linked at this cell is skipped, so two GGhai records sharing a
            ' GroupId give only one link; the placeholder in slot 0 is not compared.
            If Not ncc.GirderInfo Is Nothing Then
                For j As Integer = 1 To UBound(ncc.GirderInfo)
                    If ncc.GirderInfo(j).GGGHaiGID = CalcData.GGhai(i).GroupId Then
                        GoTo NextI
                    End If
                Next
            End If
            ' The cell's node ID is found through NodeIndex and KeiNode; SetColumnLinkGrid calls
            ' this only for cells where NodeIndex is not 0.
            If CalcData.GGhai(i).SNodeID = JobData.KeiNode(NodeIndex(k, fs, p)).ID Then
                For j As Integer = 1 To UBound(JobData.GGGSTA)
                    If JobData.GGGSTA(j).StageNumber <> 1 Then
                        If JobData.GGGSTA(j).CShape.KEI <> "P" Then
                            If JobData.GGGSTA(j).Fugo = CalcData.GGhai(i).Fugo Then
                                ' p is the cell's level, so the entry must cover it; BlockNumber 2
                                ' and SegmentNumber 4 match levels 2, 3 and 4, but not 5.
                                If JobData.GGGSTA(j).BlockNumber <= p And JobData.GGGSTA(j).SegmentNumber >= p Then
                                    Dim itemcnt As Integer = 0
                                    If Not ncc.GirderInfo Is Nothing Then
                                        itemcnt = UBound(ncc.GirderInfo)
                                    End If
                                    itemcnt = itemcnt + 1
                                    ' ReDim Preserve keeps earlier links; when only the
                                    ' placeholder is present, itemcnt becomes 1.
                                    ReDim Preserve ncc.GirderInfo(itemcnt)
                                    ncc.GirderInfo(itemcnt) = New GirderLink
                                    ncc.GirderInfo(itemcnt).Kind = 0
                                    ncc.GirderInfo(itemcnt).SE = 1
                                    ncc.GirderInfo(itemcnt).GGGHaiGID = CalcData.GGhai(i).GroupId
                                    ncc.GirderInfo(itemcnt).GGGStaIndex = j
                                    SetCCChai = 1
                                    ' Once linked at its start, the girder is not checked against
                                    ' its end, so a girder starting and ending at the same node is
                                    ' linked once, with SE 1.
                                    GoTo NextI
                                End If
                            End If
                        End If
                    End If
                Next
                ' Reached only when no GGGSTA entry matched; CGGSTA links carry Kind 1.
                For j As Integer = 1 To UBound(JobData.CGGSTA)
                    If JobData.CGGSTA(j).StageNumber <> 1 Then
                        If JobData.CGGSTA(j).CShape.KEI <> "P" Then
                            If JobData.CGGSTA(j).Fugo = CalcData.GGhai(i).Fugo Then
                                If JobData.CGGSTA(j).BlockNumber <= p And JobData.CGGSTA(j).SegmentNumber >= p Then
                                    Dim itemcnt As Integer = 0
                                    If Not ncc.GirderInfo Is Nothing Then
                                        itemcnt = UBound(ncc.GirderInfo)
                                    End If
                                    itemcnt = itemcnt + 1
                                    ReDim Preserve ncc.GirderInfo(itemcnt)
                                    ncc.GirderInfo(itemcnt) = New GirderLink
                                    ncc.GirderInfo(itemcnt).Kind = 1
                                    ncc.GirderInfo(itemcnt).SE = 1
                                    ncc.GirderInfo(itemcnt).GGGHaiGID = CalcData.GGhai(i).GroupId
                                    ncc.GirderInfo(itemcnt).GGGStaIndex = j
                                    SetCCChai = 1
                                    GoTo NextI
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' End-node search, following the same rules and recording SE 2.
            If CalcData.GGhai(i).ENodeID = JobData.KeiNode(NodeIndex(k, fs, p)).ID Then
                For j As Integer = 1 To UBound(JobData.GGGSTA)
                    If JobData.GGGSTA(j).StageNumber <> 1 Then
                        If JobData.GGGSTA(j).CShape.KEI <> "P" Then
                            If JobData.GGGSTA(j).Fugo = CalcData.GGhai(i).Fugo Then
                                If JobData.GGGSTA(j).BlockNumber <= p And JobData.GGGSTA(j).SegmentNumber >= p Then
                                    Dim itemcnt As Integer = 0
                                    If Not ncc.GirderInfo Is Nothing Then
                                        itemcnt = UBound(ncc.GirderInfo)
                                    End If
                                    itemcnt = itemcnt + 1
                                    ReDim Preserve ncc.GirderInfo(itemcnt)
                                    ncc.GirderInfo(itemcnt) = New GirderLink
                                    ncc.GirderInfo(itemcnt).Kind = 0
                                    ncc.GirderInfo(itemcnt).SE = 2
                                    ncc.GirderInfo(itemcnt).GGGHaiGID = CalcData.GGhai(i).GroupId
                                    ncc.GirderInfo(itemcnt).GGGStaIndex = j
                                    SetCCChai = 1
                                    GoTo NextI
                                End If
                            End If
                        End If
                    End If
                Next
                For j As Integer = 1 To UBound(JobData.CGGSTA)
                    If JobData.CGGSTA(j).StageNumber <> 1 Then
                        If JobData.CGGSTA(j).CShape.KEI <> "P" Then
                            If JobData.CGGSTA(j).Fugo = CalcData.GGhai(i).Fugo Then
                                If JobData.CGGSTA(j).BlockNumber <= p And JobData.CGGSTA(j).SegmentNumber >= p Then
                                    Dim itemcnt As Integer = 0
                                    If Not ncc.GirderInfo Is Nothing Then
                                        itemcnt = UBound(ncc.GirderInfo)
                                    End If
                                    itemcnt = itemcnt + 1
                                    ReDim Preserve ncc.GirderInfo(itemcnt)
                                    ncc.GirderInfo(itemcnt) = New GirderLink
                                    ncc.GirderInfo(itemcnt).Kind = 1
                                    ncc.GirderInfo(itemcnt).SE = 2
                                    ncc.GirderInfo(itemcnt).GGGHaiGID = CalcData.GGhai(i).GroupId
                                    ncc.GirderInfo(itemcnt).GGGStaIndex = j
                                    SetCCChai = 1
                                    ' Exit For here leads straight to NextI, as GoTo does in the
                                    ' other branches.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

            End If
NextI:
        Next


    End Function

    ''' <summary>
    ''' The job as JobData holds it: the span counts and every member array, each cloned through
    ''' its CalcHaiData_Copy* function, which also marks in MemberFlags the steps those members
    ''' need. PolygonArray stays Nothing, so the polygons are built afresh.
    ''' </summary>
    Private Shared Function CalcHaiData_CreateDefaultValues() As CalcHaitiData
        Return New CalcHaitiData With {
            .Nspx = JobData.Nspx,
            .Nspy = JobData.Nspy,
            .Nspz = JobData.Nspz,
            .FFhai = CalcHaiData_CopyFFFhai(JobData.FFhai),
            .FChai = CalcHaiData_CopyFCChai(JobData.FChai),
            .NNhai = CalcHaiData_CopyNNNhai(JobData.NNhai),
            .CChai = CalcHaiData_CopyCCChai(JobData.CChai),
            .PPhai = CalcHaiData_CopyPPPhai(JobData.PPhai),
            .GGhai = CalcHaiData_CopyGGGhai(JobData.GGhai),
            .WWhai = CalcHaiData_CopyWWWhai(JobData.WWhai),
            .XWhai = CalcHaiData_CopyXWWhai(JobData.XWhai),
            .BRAThai = CalcHaiData_CopyBRAThai(JobData.BRAThai),
            .KOBAhai = CalcHaiData_CopyKOBAhai(JobData.KOBAhai),
            .SLABhai = CalcHaiData_CopySLABhai(JobData.SLABhai)}
    End Function

    ''' <summary>
    ''' Member records handed in by the caller (AllData, then CalcData) are folded into the JobData
    ''' arrays by GID, replacing a record with the same GID and appending the others, so that the
    ''' builders' lookups in JobData (SetDataClass.SearchJobData*) find them. Records built from
    ''' JobData itself need no such step. Nothing is folded while no job has been loaded.
    ''' </summary>
    Private Shared Sub PrepareHaiData()
        If JobData.CChai Is Nothing Then Return
        ' AllData is folded first, so for the same id it is CalcData's record that is left in
        ' JobData.
        For Each d As CalcHaitiData In {AllData, CalcData}
            If d Is Nothing Then Continue For
            CalcHaiData_CopyFFFhai(JobData.FFhai, d.FFhai)
            CalcHaiData_CopyFCChai(JobData.FChai, d.FChai)
            CalcHaiData_CopyNNNhai(JobData.NNhai, d.NNhai)
            CalcHaiData_CopyCCChai(JobData.CChai, d.CChai)
            CalcHaiData_CopyPPPhai(JobData.PPhai, d.PPhai)
            CalcHaiData_CopyGGGhai(JobData.GGhai, d.GGhai)
            CalcHaiData_CopyWWWhai(JobData.WWhai, d.WWhai)
            CalcHaiData_CopyXWWhai(JobData.XWhai, d.XWhai)
            CalcHaiData_CopyBRAThai(JobData.BRAThai, d.BRAThai)
            CalcHaiData_CopyKOBAhai(JobData.KOBAhai, d.KOBAhai)
            CalcHaiData_CopySLABhai(JobData.SLABhai, d.SLABhai)
        Next
    End Sub

    '追加20111102
    Private Shared Function CalcHaiData_CopyPolygonArray(PolygonArray() As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure()
        ' Returns a new array with a blank slot 0 and clones of polygons 1 to n; Nothing gives an
        ' empty array with upper bound -1, which the reset checks in MakePolygon and
        ' MakeArrangeOutLine treat as having no polygons.
        Dim rPolygonArray(-1) As FileFormat.Polygon3DArrayxStructure
        If Not PolygonArray Is Nothing Then
            ReDim rPolygonArray(UBound(PolygonArray) - LBound(PolygonArray))
            rPolygonArray(0) = New FileFormat.Polygon3DArrayxStructure
            For i As Integer = 1 To UBound(PolygonArray) - LBound(PolygonArray)
                rPolygonArray(i) = PolygonArray(i).Clone
            Next
        End If
        Return rPolygonArray
    End Function

    ''' <summary>
    ''' Returns a new array with a blank slot 0 and clones of records 1 to n; Nothing gives an empty
    ''' array with upper bound -1. When at least one record is present (length above 1), it also
    ''' marks in MemberFlags this type's generate step and the connect steps it takes part in; for
    ''' example, three records give length 4 and mark the steps, while an array holding only slot 0
    ''' marks nothing.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyFFFhai(FFhai() As FileFormat.FFFHAIxStructure) As FileFormat.FFFHAIxStructure()
        Dim rFFhai(-1) As FileFormat.FFFHAIxStructure
        If Not FFhai Is Nothing Then
            ' VB arrays start at 0, so the new array has UBound + 1 slots, matching the source.
            ReDim rFFhai(UBound(FFhai) - LBound(FFhai))
            rFFhai(0) = New FileFormat.FFFHAIxStructure
            For i As Integer = 1 To UBound(FFhai) - LBound(FFhai)
                rFFhai(i) = FFhai(i).Clone
            Next
            If rFFhai.Length > 1 Then

                MemberFlags.MarkItemByName("基礎生成")
                MemberFlags.MarkItemByName("基礎柱接続計算")
                MemberFlags.MarkItemByName("根巻接続計算")
                MemberFlags.MarkItemByName("RC柱接続計算")
            End If
        End If
        Return rFFhai
    End Function

    ''' <summary>
    ''' Same copy rule as the FFhai version, marking the foundation column generate step and its
    ''' connect steps.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyFCChai(FCChai() As FileFormat.FCCHAIxStructure) As FileFormat.FCCHAIxStructure()
        Dim rFCChai(-1) As FileFormat.FCCHAIxStructure
        If Not FCChai Is Nothing Then
            ReDim rFCChai(UBound(FCChai) - LBound(FCChai))
            rFCChai(0) = New FileFormat.FCCHAIxStructure
            For i As Integer = 1 To UBound(FCChai) - LBound(FCChai)
                rFCChai(i) = FCChai(i).Clone
            Next
            If rFCChai.Length > 1 Then

                MemberFlags.MarkItemByName("基礎柱生成")
                MemberFlags.MarkItemByName("基礎柱接続計算")
                MemberFlags.MarkItemByName("根巻接続計算")
                MemberFlags.MarkItemByName("RC柱接続計算")
                MemberFlags.MarkItemByName("RC大梁接続計算")
            End If
        End If
        Return rFCChai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the steps for node records.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyNNNhai(NNNhai() As FileFormat.NNNHAIxStructure) As FileFormat.NNNHAIxStructure()
        Dim rNNNhai(-1) As FileFormat.NNNHAIxStructure
        If Not NNNhai Is Nothing Then
            ReDim rNNNhai(UBound(NNNhai) - LBound(NNNhai))
            rNNNhai(0) = New FileFormat.NNNHAIxStructure
            For i As Integer = 1 To UBound(NNNhai) - LBound(NNNhai)
                rNNNhai(i) = NNNhai(i).Clone
            Next
            If rNNNhai.Length > 1 Then

                MemberFlags.MarkItemByName("根巻生成")
                MemberFlags.MarkItemByName("S柱接続計算")
                MemberFlags.MarkItemByName("RC大梁接続計算")
            End If
        End If
        Return rNNNhai
    End Function

    ''' <summary>
    ''' Same copy rule; column records mark the most connect steps apart from girders, including the
    ''' joint plate step.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyCCChai(CCChai() As FileFormat.CCCHAIxStructure) As FileFormat.CCCHAIxStructure()
        Dim rCCChai(-1) As FileFormat.CCCHAIxStructure
        If Not CCChai Is Nothing Then
            ReDim rCCChai(UBound(CCChai) - LBound(CCChai))
            rCCChai(0) = New FileFormat.CCCHAIxStructure
            For i As Integer = 1 To UBound(CCChai) - LBound(CCChai)
                rCCChai(i) = CCChai(i).Clone
            Next
            If rCCChai.Length > 1 Then

                MemberFlags.MarkItemByName("柱生成")
                MemberFlags.MarkItemByName("仕口プレート生成")
                MemberFlags.MarkItemByName("RC柱接続計算")
                MemberFlags.MarkItemByName("S柱接続計算")
                MemberFlags.MarkItemByName("RC大梁接続計算")
                MemberFlags.MarkItemByName("S大梁接続計算")
                MemberFlags.MarkItemByName("壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("RC小梁接続計算")
                MemberFlags.MarkItemByName("S小梁接続計算")
                MemberFlags.MarkItemByName("ブレース接続計算")
            End If
        End If
        Return rCCChai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the steps for PPhai records.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyPPPhai(PPPhai() As FileFormat.PPTHAIxStructure) As FileFormat.PPTHAIxStructure()
        Dim rPPPhai(-1) As FileFormat.PPTHAIxStructure
        If Not PPPhai Is Nothing Then
            ReDim rPPPhai(UBound(PPPhai) - LBound(PPPhai))
            rPPPhai(0) = New FileFormat.PPTHAIxStructure
            For i As Integer = 1 To UBound(PPPhai) - LBound(PPPhai)
                rPPPhai(i) = PPPhai(i).Clone
            Next
            If rPPPhai.Length > 1 Then

                MemberFlags.MarkItemByName("間柱生成")
                MemberFlags.MarkItemByName("RC小梁接続計算")
                MemberFlags.MarkItemByName("S小梁接続計算")
                MemberFlags.MarkItemByName("RC間柱接続計算")
                MemberFlags.MarkItemByName("S間柱接続計算")
                MemberFlags.MarkItemByName("ブレース接続計算")

            End If
        End If
        Return rPPPhai
    End Function

    ''' <summary>
    ''' Same copy rule; girder records mark the joint plate step and almost every connect step.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyGGGhai(GGGhai() As FileFormat.GGGHAIxStructure) As FileFormat.GGGHAIxStructure()
        Dim rGGGhai(-1) As FileFormat.GGGHAIxStructure
        If Not GGGhai Is Nothing Then
            ReDim rGGGhai(UBound(GGGhai) - LBound(GGGhai))
            rGGGhai(0) = New FileFormat.GGGHAIxStructure
            For i As Integer = 1 To UBound(GGGhai) - LBound(GGGhai)
                rGGGhai(i) = GGGhai(i).Clone
            Next
            If rGGGhai.Length > 1 Then

                MemberFlags.MarkItemByName("梁生成")
                MemberFlags.MarkItemByName("仕口プレート生成")
                MemberFlags.MarkItemByName("基礎柱接続計算")
                MemberFlags.MarkItemByName("根巻接続計算")
                MemberFlags.MarkItemByName("RC柱接続計算")
                MemberFlags.MarkItemByName("S柱接続計算")
                MemberFlags.MarkItemByName("RC大梁接続計算")
                MemberFlags.MarkItemByName("S大梁接続計算")
                MemberFlags.MarkItemByName("壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("RC小梁接続計算")
                MemberFlags.MarkItemByName("S小梁接続計算")
                MemberFlags.MarkItemByName("RC間柱接続計算")
                MemberFlags.MarkItemByName("S間柱接続計算")
                MemberFlags.MarkItemByName("ブレース接続計算")
                MemberFlags.MarkItemByName("スラブ接続計算")
            End If
        End If
        Return rGGGhai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the wall generate step and the four wall connect steps.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyWWWhai(WWWhai() As FileFormat.WWWHAIxStructure) As FileFormat.WWWHAIxStructure()
        Dim rWWWhai(-1) As FileFormat.WWWHAIxStructure
        If Not WWWhai Is Nothing Then
            ReDim rWWWhai(UBound(WWWhai) - LBound(WWWhai))
            rWWWhai(0) = New FileFormat.WWWHAIxStructure
            For i As Integer = 1 To UBound(WWWhai) - LBound(WWWhai)
                rWWWhai(i) = WWWhai(i).Clone
            Next
            If rWWWhai.Length > 1 Then

                MemberFlags.MarkItemByName("壁生成")
                MemberFlags.MarkItemByName("壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（高さ方向）接続計算")
            End If
        End If
        Return rWWWhai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the MiscWallGenerate step and the same four connect steps as WWhai.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyXWWhai(XWWhai() As FileFormat.XWTHAIxStructure) As FileFormat.XWTHAIxStructure()
        Dim rXWWhai(-1) As FileFormat.XWTHAIxStructure
        If Not XWWhai Is Nothing Then
            ReDim rXWWhai(UBound(XWWhai) - LBound(XWWhai))
            rXWWhai(0) = New FileFormat.XWTHAIxStructure
            For i As Integer = 1 To UBound(XWWhai) - LBound(XWWhai)
                rXWWhai(i) = XWWhai(i).Clone
            Next
            If rXWWhai.Length > 1 Then

                MemberFlags.MarkItemByName("雑壁生成")
                MemberFlags.MarkItemByName("壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（長さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（高さ方向）接続計算")
            End If
        End If
        Return rXWWhai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the brace generate and brace connect steps.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyBRAThai(BRAThai() As FileFormat.BRATHAIxStructure) As FileFormat.BRATHAIxStructure()
        Dim rBRAThai(-1) As FileFormat.BRATHAIxStructure
        If Not BRAThai Is Nothing Then
            ReDim rBRAThai(UBound(BRAThai) - LBound(BRAThai))
            rBRAThai(0) = New FileFormat.BRATHAIxStructure
            For i As Integer = 1 To UBound(BRAThai) - LBound(BRAThai)
                rBRAThai(i) = BRAThai(i).Clone
            Next
            If rBRAThai.Length > 1 Then

                MemberFlags.MarkItemByName("ブレース生成")
                MemberFlags.MarkItemByName("ブレース接続計算")
            End If
        End If
        Return rBRAThai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the steps for KOBAhai records.
    ''' </summary>
    Private Shared Function CalcHaiData_CopyKOBAhai(KOBAhai() As FileFormat.KOBTHAIxStructure) As FileFormat.KOBTHAIxStructure()
        Dim rKOBAhai(-1) As FileFormat.KOBTHAIxStructure
        If Not KOBAhai Is Nothing Then
            ReDim rKOBAhai(UBound(KOBAhai) - LBound(KOBAhai))
            rKOBAhai(0) = New FileFormat.KOBTHAIxStructure
            For i As Integer = 1 To UBound(KOBAhai) - LBound(KOBAhai)
                rKOBAhai(i) = KOBAhai(i).Clone
            Next
            If rKOBAhai.Length > 1 Then

                MemberFlags.MarkItemByName("小梁生成")
                MemberFlags.MarkItemByName("壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("RC小梁接続計算")
                MemberFlags.MarkItemByName("S小梁接続計算")
                MemberFlags.MarkItemByName("RC間柱接続計算")
                MemberFlags.MarkItemByName("S間柱接続計算")
                MemberFlags.MarkItemByName("ブレース接続計算")
                MemberFlags.MarkItemByName("スラブ接続計算")
            End If
        End If
        Return rKOBAhai
    End Function

    ''' <summary>
    ''' Same copy rule, marking the slab generate step and the connect steps slabs take part in.
    ''' </summary>
    Private Shared Function CalcHaiData_CopySLABhai(SLABhai() As FileFormat.SLBTHAIxStructure) As FileFormat.SLBTHAIxStructure()
        Dim rSLABhai(-1) As FileFormat.SLBTHAIxStructure
        If Not SLABhai Is Nothing Then
            ReDim rSLABhai(UBound(SLABhai) - LBound(SLABhai))
            rSLABhai(0) = New FileFormat.SLBTHAIxStructure
            For i As Integer = 1 To UBound(SLABhai) - LBound(SLABhai)
                rSLABhai(i) = SLABhai(i).Clone
            Next
            If rSLABhai.Length > 1 Then

                MemberFlags.MarkItemByName("スラブ生成")
                MemberFlags.MarkItemByName("基礎柱接続計算")
                MemberFlags.MarkItemByName("壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("雑壁（高さ方向）接続計算")
                MemberFlags.MarkItemByName("RC間柱接続計算")
                MemberFlags.MarkItemByName("S間柱接続計算")
                MemberFlags.MarkItemByName("スラブ接続計算")
            End If
        End If
        Return rSLABhai
    End Function

    ''' <summary>
    ''' Merges FFhai into rFFhai by GID: a record whose GID is already in rFFhai replaces it in
    ''' place, and the others are appended in order, each taking the value returned by
    ''' SetDataClass.SetFFFhai. For example, target GIDs 10, 20 and source GIDs 20, 30 leave 10 at
    ''' 1, put the new 20 at 2 and append 30 at 3. Slot 0 of neither array is compared.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyFFFhai(ByRef rFFhai() As FileFormat.FFFHAIxStructure, FFhai() As FileFormat.FFFHAIxStructure)
        Dim AddCnt As Integer = 0
        ' AddIndex collects the source positions to append, from index 1, growing by one as each
        ' is found.
        Dim AddIndex(UBound(FFhai)) As Integer
        For i As Integer = 1 To UBound(FFhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rFFhai)
                If rFFhai(j).GID = FFhai(i).GID Then
                    'すでにデータがある場合
                    rFFhai(j) = SetDataClass.SetFFFhai(FFhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        'データの追加
        If AddCnt > 0 Then
            ' Appending happens after the search, so records added in this call are never
            ' compared; two source records with one new GID are therefore both appended.
            Dim NowUbound As Integer = UBound(rFFhai)
            ReDim Preserve rFFhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rFFhai(NowUbound + i) = SetDataClass.SetFFFhai(FFhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge as the FFhai version, keyed by GID and built through SetDataClass.SetFCChai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyFCChai(ByRef rFCChai() As FileFormat.FCCHAIxStructure, FCChai() As FileFormat.FCCHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(FCChai)) As Integer
        For i As Integer = 1 To UBound(FCChai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rFCChai)
                If rFCChai(j).GID = FCChai(i).GID Then
                    'すでにデータがある場合
                    rFCChai(j) = SetDataClass.SetFCChai(FCChai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rFCChai)
            ReDim Preserve rFCChai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rFCChai(NowUbound + i) = SetDataClass.SetFCChai(FCChai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GID and built through SetDataClass.SetNNNhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyNNNhai(ByRef rNNNhai() As FileFormat.NNNHAIxStructure, NNNhai() As FileFormat.NNNHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(NNNhai)) As Integer
        For i As Integer = 1 To UBound(NNNhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rNNNhai)
                If rNNNhai(j).GID = NNNhai(i).GID Then
                    'すでにデータがある場合
                    rNNNhai(j) = SetDataClass.SetNNNhai(NNNhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rNNNhai)
            ReDim Preserve rNNNhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rNNNhai(NowUbound + i) = SetDataClass.SetNNNhai(NNNhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, but keyed by GroupId and built through SetDataClass.SetCCChai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyCCChai(ByRef rCCChai() As FileFormat.CCCHAIxStructure, CCChai() As FileFormat.CCCHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(CCChai)) As Integer
        For i As Integer = 1 To UBound(CCChai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rCCChai)
                If rCCChai(j).GroupId = CCChai(i).GroupId Then
                    'すでにデータがある場合
                    rCCChai(j) = SetDataClass.SetCCChai(CCChai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rCCChai)
            ReDim Preserve rCCChai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rCCChai(NowUbound + i) = SetDataClass.SetCCChai(CCChai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GID and built through SetDataClass.SetPPPhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyPPPhai(ByRef rPPPhai() As FileFormat.PPTHAIxStructure, PPPhai() As FileFormat.PPTHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(PPPhai)) As Integer
        For i As Integer = 1 To UBound(PPPhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rPPPhai)
                If rPPPhai(j).GID = PPPhai(i).GID Then
                    'すでにデータがある場合
                    rPPPhai(j) = SetDataClass.SetPPPhai(PPPhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rPPPhai)
            ReDim Preserve rPPPhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rPPPhai(NowUbound + i) = SetDataClass.SetPPPhai(PPPhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GroupId and built through SetDataClass.SetGGGhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyGGGhai(ByRef rGGGhai() As FileFormat.GGGHAIxStructure, GGGhai() As FileFormat.GGGHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(GGGhai)) As Integer
        For i As Integer = 1 To UBound(GGGhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rGGGhai)
                If rGGGhai(j).GroupId = GGGhai(i).GroupId Then
                    'すでにデータがある場合
                    rGGGhai(j) = SetDataClass.SetGGGhai(GGGhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rGGGhai)
            ReDim Preserve rGGGhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rGGGhai(NowUbound + i) = SetDataClass.SetGGGhai(GGGhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GroupId and built through SetDataClass.SetWWWhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyWWWhai(ByRef rWWWhai() As FileFormat.WWWHAIxStructure, WWWhai() As FileFormat.WWWHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(WWWhai)) As Integer
        For i As Integer = 1 To UBound(WWWhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rWWWhai)
                If rWWWhai(j).GroupId = WWWhai(i).GroupId Then
                    'すでにデータがある場合
                    rWWWhai(j) = SetDataClass.SetWWWhai(WWWhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rWWWhai)
            ReDim Preserve rWWWhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rWWWhai(NowUbound + i) = SetDataClass.SetWWWhai(WWWhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GroupId and built through SetDataClass.SetXWWhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyXWWhai(ByRef rXWWhai() As FileFormat.XWTHAIxStructure, XWWhai() As FileFormat.XWTHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(XWWhai)) As Integer
        For i As Integer = 1 To UBound(XWWhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rXWWhai)
                If rXWWhai(j).GroupId = XWWhai(i).GroupId Then
                    'すでにデータがある場合
                    rXWWhai(j) = SetDataClass.SetXWWhai(XWWhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rXWWhai)
            ReDim Preserve rXWWhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rXWWhai(NowUbound + i) = SetDataClass.SetXWWhai(XWWhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GID and built through SetDataClass.SetBRAThai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyBRAThai(ByRef rBRAThai() As FileFormat.BRATHAIxStructure, BRAThai() As FileFormat.BRATHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(BRAThai)) As Integer
        For i As Integer = 1 To UBound(BRAThai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rBRAThai)
                If rBRAThai(j).GID = BRAThai(i).GID Then
                    'すでにデータがある場合
                    rBRAThai(j) = SetDataClass.SetBRAThai(BRAThai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rBRAThai)
            ReDim Preserve rBRAThai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rBRAThai(NowUbound + i) = SetDataClass.SetBRAThai(BRAThai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GID and built through SetDataClass.SetKOBAhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyKOBAhai(ByRef rKOBAhai() As FileFormat.KOBTHAIxStructure, KOBAhai() As FileFormat.KOBTHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(KOBAhai)) As Integer
        For i As Integer = 1 To UBound(KOBAhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rKOBAhai)
                If rKOBAhai(j).GID = KOBAhai(i).GID Then
                    'すでにデータがある場合
                    rKOBAhai(j) = SetDataClass.SetKOBAhai(KOBAhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rKOBAhai)
            ReDim Preserve rKOBAhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rKOBAhai(NowUbound + i) = SetDataClass.SetKOBAhai(KOBAhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge, keyed by GID and built through SetDataClass.SetSLABhai.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopySLABhai(ByRef rSLABhai() As FileFormat.SLBTHAIxStructure, SLABhai() As FileFormat.SLBTHAIxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(SLABhai)) As Integer
        For i As Integer = 1 To UBound(SLABhai)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rSLABhai)
                If rSLABhai(j).GID = SLABhai(i).GID Then
                    'すでにデータがある場合
                    rSLABhai(j) = SetDataClass.SetSLABhai(SLABhai(i))
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rSLABhai)
            ReDim Preserve rSLABhai(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rSLABhai(NowUbound + i) = SetDataClass.SetSLABhai(SLABhai(AddIndex(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges polygons by the triple LineID, HaiFile and HaiRec, replacing matches with clones and
    ''' appending clones of the rest.
    ''' </summary>
    Private Shared Sub CalcHaiData_CopyPolygonArray(ByRef rPolygonArray() As FileFormat.Polygon3DArrayxStructure, PolygonArray() As FileFormat.Polygon3DArrayxStructure)
        Dim AddCnt As Integer = 0
        Dim AddIndex(UBound(PolygonArray)) As Integer
        For i As Integer = 1 To UBound(PolygonArray)
            Dim IsFind As Boolean = False
            For j As Integer = 1 To UBound(rPolygonArray)
                If rPolygonArray(j).LineID = PolygonArray(i).LineID AndAlso
                    rPolygonArray(j).HaiFile = PolygonArray(i).HaiFile AndAlso
                    rPolygonArray(j).HaiRec = PolygonArray(i).HaiRec Then
                    'すでにデータがある場合
                    rPolygonArray(j) = PolygonArray(i).Clone
                    IsFind = True
                    Exit For
                End If
            Next
            If IsFind = False Then
                'データがない場合
                AddCnt += 1
                ReDim Preserve AddIndex(AddCnt)
                AddIndex(AddCnt) = i
            End If
        Next
        If AddCnt > 0 Then
            Dim NowUbound As Integer = UBound(rPolygonArray)
            ' A target with upper bound -1 first gets its blank slot 0, so appended polygons start
            ' at index 1.
            If NowUbound < 0 Then
                NowUbound = 0
                ReDim rPolygonArray(0)
                rPolygonArray(0) = New FileFormat.Polygon3DArrayxStructure
            End If
            ReDim Preserve rPolygonArray(NowUbound + AddCnt)
            For i As Integer = 1 To AddCnt
                rPolygonArray(NowUbound + i) = PolygonArray(AddIndex(i)).Clone
            Next
        End If
    End Sub

    ''' <summary>
    ''' Folds a 1-based polygon array into the list by LineID, HaiFile and HaiRec; matches are
    ''' replaced in place and new polygons appended, so list order is the order of first arrival.
    ''' The list is searched from index 0 and the array read from index 1; Nothing adds nothing.
    ''' Each polygon is compared with the whole list, so the cost grows with list length times array
    ''' length.
    ''' </summary>
    Friend Shared Sub MergePolygonList(ByRef rPolygonArray As List(Of FileFormat.Polygon3DArrayxStructure), PolygonArray() As FileFormat.Polygon3DArrayxStructure)
        If Not PolygonArray Is Nothing Then
            For i As Integer = 1 To UBound(PolygonArray)
                Dim IsFind As Boolean = False
                For j As Integer = 0 To rPolygonArray.Count - 1
                    If rPolygonArray(j).LineID = PolygonArray(i).LineID AndAlso
                        rPolygonArray(j).HaiFile = PolygonArray(i).HaiFile AndAlso
                        rPolygonArray(j).HaiRec = PolygonArray(i).HaiRec Then
                        'すでにデータがある場合
                        rPolygonArray(j) = PolygonArray(i).Clone
                        IsFind = True
                        Exit For
                    End If
                Next
                If IsFind = False Then
                    'データがない場合
                    rPolygonArray.Add(PolygonArray(i).Clone)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same merge rule applied to AllData.PolygonArray, using PolygonCount and PolygonCapacity to
    ''' grow the array in GrowthStep blocks and trimming it at the end.
    ''' </summary>
    Friend Shared Sub MergePolygonsIntoModel(PolygonArray() As FileFormat.Polygon3DArrayxStructure)
        If Not PolygonArray Is Nothing Then
            ' Starts over with a blank slot 0 and room for GrowthStep polygons when the array is
            ' missing, empty, or PolygonCount is -1.
            If AllData.PolygonArray Is Nothing OrElse UBound(AllData.PolygonArray) <= 0 OrElse PolygonCount = -1 Then
                PolygonCount = 0
                PolygonCapacity = GrowthStep
                AllData.PolygonArray = New FileFormat.Polygon3DArrayxStructure(PolygonCapacity) {}
            End If

            For i As Integer = 1 To UBound(PolygonArray)
                Dim IsFind As Boolean = False
                ' Only slots 1 to PolygonCount are searched, so unused capacity is never compared.
                For j As Integer = 1 To PolygonCount
                    If AllData.PolygonArray(j).LineID = PolygonArray(i).LineID AndAlso
                        AllData.PolygonArray(j).HaiFile = PolygonArray(i).HaiFile AndAlso
                        AllData.PolygonArray(j).HaiRec = PolygonArray(i).HaiRec Then
                        'すでにデータがある場合
                        AllData.PolygonArray(j) = PolygonArray(i).Clone
                        IsFind = True
                        Exit For
                    End If
                Next
                If IsFind = False Then
                    'データがない場合
                    PolygonCount += 1
                    ' Grows by GrowthStep only when the count passes capacity; with count 1000 and
                    ' capacity 1000, one more polygon gives count 1001 and capacity 2000.
                    If PolygonCapacity < PolygonCount Then
                        PolygonCapacity += GrowthStep
                        ReDim Preserve AllData.PolygonArray(PolygonCapacity)
                    End If
                    AllData.PolygonArray(PolygonCount) = PolygonArray(i).Clone
                End If
            Next
            ' Trims back to the count so that the array's upper bound again equals PolygonCount,
            ' which the setup in MakePolygon reads back as the count.
            ReDim Preserve AllData.PolygonArray(PolygonCount)
            PolygonCapacity = PolygonCount
        End If
    End Sub

    ''' <summary>
    ''' Reorders the segments into one connected chain, starting from the first segment, with each
    ''' segment turned to start where the previous one ended. It needs at least three segments. If
    ''' at any point no unused segment touches the chain's end within 0.000001, it returns with
    ''' Lines untouched; the list is replaced only when every segment has been chained.
    ''' </summary>
    Private Shared Sub RemoveDupulicationLines(ByRef Lines As List(Of PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine))
        '入力された線分を不連続にならないように結び、重複する線分を削除する。
        If Lines IsNot Nothing AndAlso Lines.Count <> 0 AndAlso Lines.Count >= 3 Then
            '内部線分作成用のリスト
            Dim WorkLines As List(Of PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine) = New List(Of PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine)
            '内部線分の最後の線分
            Dim WorkLastLine As PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine = Lines.Item(0).Clone
            Dim CurrentLine As PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine
            '作成済みフラグ
            Dim WorkFlg(Lines.Count - 1) As Boolean
            Dim MakeNewLine As Boolean
            Dim AllMake As Boolean

            ' Segment 0 seeds the chain and is marked as used.
            WorkLines.Add(WorkLastLine)
            WorkFlg(0) = True

            '入力された線分をグルーピング
            Do
                MakeNewLine = False
                CurrentLine = New PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine
                ' Scans for the first unused segment whose start or end touches the chain's end; a
                ' start match is added as it is, an end match reversed.
                For i As Integer = 1 To Lines.Count - 1
                    If WorkFlg(i) Then
                        Continue For
                    End If
                    ' For (0,0)-(1,0), (1,1)-(1,0) and (1,1)-(0,0), the chain ends at (1,0); the
                    ' second segment matches by its end and is added reversed as (1,0)-(1,1), then
                    ' the third matches by its start, closing the path at (0,0).
                    If Math.Abs(WorkLastLine.LineE.x - Lines.Item(i).LineS.x) < 0.000001 AndAlso Math.Abs(WorkLastLine.LineE.y - Lines.Item(i).LineS.y) < 0.000001 Then
                        CurrentLine = New PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine(Lines.Item(i).LineS, Lines.Item(i).LineE)
                        WorkLines.Add(CurrentLine)
                        WorkLastLine = CurrentLine.Clone
                        WorkFlg(i) = True
                        MakeNewLine = True
                        Exit For
                    ElseIf Math.Abs(WorkLastLine.LineE.x - Lines.Item(i).LineE.x) < 0.000001 AndAlso Math.Abs(WorkLastLine.LineE.y - Lines.Item(i).LineE.y) < 0.000001 Then
                        CurrentLine = New PolyDataArrangeDraw.ArrangeDrawItem.ArrangeLine(Lines.Item(i).LineE, Lines.Item(i).LineS)
                        WorkLines.Add(CurrentLine)
                        WorkLastLine = CurrentLine.Clone
                        WorkFlg(i) = True
                        MakeNewLine = True
                        Exit For
                    End If
                Next
                ' No segment continues the chain, so the method exits with Lines as given.
                If MakeNewLine = False Then
                    Exit Sub
                End If
                ' The loop ends once every segment has been used.
                AllMake = True
                For i As Integer = 0 To Lines.Count - 1
                    If WorkFlg(i) = False Then
                        AllMake = False
                        Exit For
                    End If
                Next
            Loop Until AllMake

            '入力内容を消去
            Lines.Clear()
            ' Lines is cleared and refilled, so the caller's List object is kept.
            For i As Integer = 0 To WorkLines.Count - 1
                Lines.Add(WorkLines.Item(i))
            Next
        End If
    End Sub
End Class
End Namespace
