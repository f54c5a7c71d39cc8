' RebuildPolygons adjusts one polygon's point rows so they meet sloped SharID polygons connected
' to it, then returns the rebuilt polygons and merges them into Poly3D. It first gathers three
' kinds of point data. The first is the polygon's own rows. The second is the rows of one main
' and/or one base ShasID connection, built by BuildJointPoints. The third is one solution row per
' side (1 to 4) for each SharID connection, filled by ExtractPolygonPoints and CopySolutionRow.
' When any SharID connection is sloped, each group of rows that shares a bottom Z is shifted up or
' down to where candidate edges of those side members cross the group's faces. The connected rows
' and the side members are then cut to match. Steps pass state through the shared FileFormat
' fields ColumnCoreHatch, ColumnCoreSettings, GirderGroupHatch and GirderGroupSettings, which are
' reassigned between steps, so the order of assignments and calls matters.
Imports System.Math
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' Returns Nothing when ConnectFlags(17) is off, without merging. Otherwise it returns an array
    ''' whose slot 0 is never filled. Slots 1 and up hold, in order: the rebuilt polygon, then the
    ''' base and main polygons if their joint rows changed, then one entry per side member that was
    ''' cut. The index argument is used only to test membership in indexList.
    ''' </summary>
    Private Shared Function RebuildPolygons(
                           index As Integer,
                           ByRef polygon As FileFormat.Polygon3DArrayxStructure,
                           indexList As Integer()) As FileFormat.Polygon3DArrayxStructure()

        ' Filled by GetNodeCoordinates for the bottom and top nodes of ColumnCoreHatch. The two
        ' floor values are compared with polygon.FloorFrom to choose endNodeId.
        Dim bottomX, bottomY, bottomFloor, topX, topY, topFloor As Integer
        ' Shared outputs for CalcCross (plan crossing) and CalcCrossLinePlane (3D crossing). Each
        ' call overwrites them, so they are read only right after the call that set them.
        Dim crossX, crossY, crossZ As Double
        Dim result As FileFormat.Polygon3DArrayxStructure() = Nothing
        ' resultCount is incremented before each store into result, so the first stored polygon
        ' lands in slot 1 and slot 0 stays empty.
        Dim resultCount As Integer = 0
        ' copyMode is set to 1 and never changed here, so the snapshot of the point rows into
        ' origX/origY/origZ always runs.
        Dim copyMode As Integer = 1
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' locked is reset to False below and never set to True in this method. The "Not locked"
        ' tests therefore depend only on their other conditions.
        Dim locked As Boolean = False
        Dim jointsChanged As Boolean = False
        Dim changed As Boolean = False
        ' Distance read once at entry from JobData.BuildSettings. CalcMove3D uses it to move a
        ' trimmed member end after it has been placed on a cut plane.
        Dim pinGap As Double = JobData.BuildSettings.Kutai.PinAki
        ' Used for the slope test, the same-node offset tests and the candidate swap test. Row
        ' grouping, segment checks and cut decisions use the tighter 0.000001.
        Dim tolerance As Double = 0.001

        ' All work is gated on this flag. Without it nothing is collected or merged and result is
        ' returned as Nothing.
        If Poly3D.MemberFlags.ConnectFlags(17) Then
            ' Sized to PolygonCount + 1 slots up front. The array is trimmed to resultCount once
            ' all appends are done.
            ReDim result(Poly3D.PolygonCount)
            Dim found As Boolean = False
            ' The search starts at position 1, so a match in indexList(0) is never seen.
            i = 1
            Do While i <= UBound(indexList)
                If indexList(i) = index Then
                    found = True
                    Exit Do
                End If
                i += 1
            Loop

            ' When index is absent, no geometry is touched. Execution still reaches the trim and
            ' the merge with a one-slot array whose only slot is empty.
            If found = True Then
                i = 1
                ' Loads the shared FileFormat.ColumnCoreHatch with the first column record whose
                ' GroupId matches this polygon's HaiRec. With no match, the shared record keeps
                ' whatever an earlier call left in it.
                Do While i <= UBound(Poly3D.AllData.CChai)
                    If Poly3D.AllData.CChai(i).GroupId = polygon.HaiRec Then

                        FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(i))
                        Exit Do
                    End If
                    i += 1
                Loop
                ' The Fugo of the loaded record passes through RemoveSpaces before the node IDs on
                ' the same record are used.
                SCLib4.RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo)

                ' GetPolyNode signals a missing node with ID 0. If either the bottom node or the
                ' top node is missing, the method skips all rebuilding for this polygon.
                Dim bottomNode As FileFormat.KEINODExStructure =
                    CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                If bottomNode.ID <> 0 Then
                    Dim topNode As FileFormat.KEINODExStructure =
                        CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)

                    If topNode.ID <> 0 Then
                        ' Coordinates are read for the bottom node and then the top node. If
                        ' GetNodeCoordinates returns False for either, the method skips the
                        ' rebuild and only trims and merges.
                        If CalcSub.GetNodeCoordinates(
                            bottomNode, bottomX, bottomY, bottomFloor, "", "", "") Then
                            If CalcSub.GetNodeCoordinates(
                                topNode, topX, topY, topFloor, "", "", "") Then

                                ' Reset before use. changed marks that some row group was shifted;
                                ' jointsChanged marks that the main or base rows were edited and
                                ' must be re-emitted.
                                locked = False
                                changed = False
                                jointsChanged = False

                                ' As the code below reads these arrays, column 0 of each row holds
                                ' either -1 or a point count n. A -1 row is a two-point row using
                                ' columns 1 and 2, with column 2 as the top point. For a count n,
                                ' columns 1 to n/2 are the bottom ring and n/2+1 to n the top
                                ' ring.
                                Dim pointX(0, 0),
                                pointY(0, 0),
                                pointZ(0, 0) As Double

                                ' The polygon's own rows. Every later step that shifts Z works on
                                ' these arrays in place, and FillPolygonSolids writes them back at
                                ' the end.
                                SetDataClass.SetPolygonPoint(polygon, pointX, pointY, pointZ)

                                ' Point rows of the main and base connected polygons, edited in
                                ' place when the first and last row groups are shifted, then
                                ' written into clones of those polygons.
                                Dim mainX(0, 0),
                                mainY(0, 0),
                                mainZ(0, 0) As Double
                                Dim baseX(0, 0),
                                baseY(0, 0),
                                baseZ(0, 0) As Double
                                Dim mainCenterX(0, 0),
                                mainCenterY(0, 0),
                                mainCenterZ(0, 0) As Double
                                Dim baseCenterX(0, 0),
                                baseCenterY(0, 0),
                                baseCenterZ(0, 0) As Double

                                ' jointType becomes 1 when a main connection is found through
                                ' CChai and 2 when a base connection is found; it is passed to
                                ' ResolveShapeOffset. endNodeId starts at 0 and is later set from
                                ' the floor match.
                                Dim mainColumn, baseColumn, endNodeId, jointType As Integer

                                mainColumn = 0
                                baseColumn = 0
                                endNodeId = 0
                                jointType = 0

                                ' Replaced by a clone of the matching JobData.CChai record when a
                                ' main connection is found. If the base connection is promoted to
                                ' main, it stays as this freshly constructed structure.
                                Dim mainHai As New FileFormat.CCCHAIxStructure

                                ' Set to 1 when the base connection's own Connect entry for one of
                                ' this polygon's SharID connections has BUI 1 (baseAbove) or BUI 2
                                ' (baseBelow).
                                Dim baseBelow, baseAbove As Integer
                                baseBelow = 0
                                baseAbove = 0

                                ' Main and base are looked for only when Connect has an upper
                                ' bound above 1. Entries are read from index 1, so index 0 is
                                ' ignored.
                                If UBound(polygon.Connect) > 1 Then
                                    For ci = 1 To UBound(polygon.Connect)
                                        Dim connIndex = polygon.Connect(ci).ConnectHaiRec
                                        Dim bui = polygon.Connect(ci).BUI

                                        ' Only the upper bound of ConnectHaiRec is checked before
                                        ' it indexes PolygonArray.
                                        If connIndex <= UBound(Poly3D.AllData.PolygonArray) Then
                                            ' Visual Basic Select Case does not fall through. A
                                            ' ShasID connection matches the empty case and goes on
                                            ' to the BUI test; SharID and every other LineID skip
                                            ' to the next connection.
                                            Select Case Poly3D.AllData.PolygonArray(connIndex).LineID
                                                Case CadLineID.ShasID
                                                Case CadLineID.SharID
                                                    Continue For
                                                Case Else

                                                    Continue For
                                            End Select

                                            ' BUI 0 makes the connection the base. Any other value
                                            ' makes it the main, but only if a JobData.CChai group
                                            ' matches its HaiRec. With several qualifying
                                            ' connections, the last one seen wins each role.
                                            If bui = 0 Then
                                                baseColumn = connIndex
                                                jointType = 2
                                            Else
                                                ' This lookup reads JobData.CChai, while the hatch
                                                ' record for the polygon itself was taken from
                                                ' Poly3D.AllData.CChai.
                                                For cj = 1 To UBound(JobData.CChai)
                                                    If JobData.CChai(cj).GroupId =
                                                        Poly3D.AllData.PolygonArray(connIndex).HaiRec Then
                                                        mainHai = JobData.CChai(cj).Clone
                                                        mainColumn = connIndex
                                                        jointType = 1
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next

                                    ' Second pass, only when a base exists. For each SharID
                                    ' connection of this polygon, the base's own Connect list is
                                    ' searched for the same polygon index, and the first match's
                                    ' BUI says whether the base meets it above (1) or below (2).
                                    If baseColumn > 0 Then
                                        For ci = 1 To UBound(polygon.Connect)
                                            Dim connIndex = polygon.Connect(ci).ConnectHaiRec
                                            If connIndex <= UBound(Poly3D.AllData.PolygonArray) Then
                                                If Poly3D.AllData.PolygonArray(connIndex).LineID = CadLineID.SharID Then
                                                    For cj = 1 To UBound(Poly3D.AllData.PolygonArray(baseColumn).Connect)
                                                        If Poly3D.AllData.PolygonArray(baseColumn).Connect(cj).ConnectHaiRec = connIndex Then
                                                            If Poly3D.AllData.PolygonArray(baseColumn).Connect(cj).BUI = 1 Then
                                                                baseAbove = 1
                                                            ElseIf Poly3D.AllData.PolygonArray(baseColumn).Connect(cj).BUI = 2 Then
                                                                baseBelow = 1
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' With no main, the base is promoted unless it meets the
                                    ' SharID connections only above. Example: baseAbove 1 and
                                    ' baseBelow 0 keeps it as base, while baseBelow 1 promotes it.
                                    ' After promotion jointType stays 2 and mainHai is still
                                    ' freshly constructed.
                                    If mainColumn = 0 And baseColumn > 0 AndAlso Not (baseBelow = 0 And baseAbove = 1) Then
                                        mainColumn = baseColumn
                                        baseColumn = 0
                                    End If
                                End If

                                If mainColumn > 0 Then

                                    ' The current ColumnCoreHatch is saved and mainHai is swapped
                                    ' in only around BuildJointPoints. Restoring it afterwards
                                    ' leaves the polygon's own record in place for the rest of the
                                    ' method.
                                    Dim savedHai = FileFormat.ColumnCoreHatch.Clone

                                    FileFormat.ColumnCoreHatch = mainHai.Clone

                                    SetDataClass.SetPolygonPoint(
                                        Poly3D.AllData.PolygonArray(mainColumn), mainX, mainY, mainZ)
                                    ' ColumnCoreSettings is set from the main polygon's StaRec in
                                    ' JobData.CCCSTA right before BuildJointPoints. The final
                                    ' argument is 0 for the main call and 1 for the base call.
                                    FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(mainColumn).StaRec)

                                    BuildJointPoints(
                                        mainX, mainY, mainZ, mainCenterX, mainCenterY, mainCenterZ, 0)

                                    FileFormat.ColumnCoreHatch = savedHai.Clone

                                End If
                                ' The base rows are built with ColumnCoreHatch still holding this
                                ' polygon's record and ColumnCoreSettings taken from the base
                                ' polygon's StaRec.
                                If baseColumn > 0 Then

                                    SetDataClass.SetPolygonPoint(
                                        Poly3D.AllData.PolygonArray(baseColumn), baseX, baseY, baseZ)
                                    FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(baseColumn).StaRec)
                                    BuildJointPoints(baseX,
                                                     baseY,
                                                     baseZ,
                                                     baseCenterX,
                                                     baseCenterY,
                                                     baseCenterZ, 1)

                                End If

                                ' endNodeId is still 0 here. It becomes the top node when topFloor
                                ' equals polygon.FloorFrom, else the bottom node when bottomFloor
                                ' does. If neither floor matches, the node-based side tests below
                                ' match nothing.
                                If endNodeId = 0 Then
                                    If topFloor = polygon.FloorFrom Then
                                        endNodeId = topNode.ID
                                    ElseIf bottomFloor = polygon.FloorFrom Then
                                        endNodeId = bottomNode.ID
                                    End If
                                End If

                                ' girder1 to girder4 hold the PolygonArray index of the SharID
                                ' polygon assigned to each side. A later connection classified to
                                ' the same side replaces the earlier one.
                                Dim side As Integer = 0
                                Dim girder1 As Integer = 0
                                Dim girder2 As Integer = 0
                                Dim girder3 As Integer = 0
                                Dim girder4 As Integer = 0
                                Dim sloped As Boolean = False
                                ' One row per side (1 to 4), indexed by side number. As the
                                ' candidate search reads it, column 0 is -1 for a two-endpoint
                                ' row, with a vertical offset in solY(i,0). Otherwise it is
                                ' positive for a box whose corners 1 to 4 are one end and 5 to 8
                                ' the other, with 1 and 2 at the bottom and 3 and 4 at the top.
                                Dim solX(4, 8),
                                    solY(4, 8),
                                    solZ(4, 8) As Double
                                Dim g1X(0, 0), g1Y(0, 0), g1Z(0, 0) As Double
                                Dim g2X(0, 0), g2Y(0, 0), g2Z(0, 0) As Double
                                Dim g3X(0, 0), g3Y(0, 0), g3Z(0, 0) As Double
                                Dim g4X(0, 0), g4Y(0, 0), g4Z(0, 0) As Double
                                ' Per-side results of the cut search: whether the side member must
                                ' be trimmed, and the plane coefficients to trim it with. Index 0
                                ' is never used.
                                Dim sideCut(4) As Boolean

                                Dim planeA(4), planeB(4), planeC(4), planeD(4) As Double

                                ' Unlike the main/base search, this pass has no guard on the size
                                ' of Connect and reads every entry from index 1.
                                For ci = 1 To UBound(polygon.Connect)
                                    Dim connIndex = polygon.Connect(ci).ConnectHaiRec
                                    If connIndex <= UBound(Poly3D.AllData.PolygonArray) Then

                                        If Poly3D.AllData.PolygonArray(connIndex).LineID = CadLineID.SharID Then

                                            ' The slope flag is set before the hatch and settings
                                            ' checks, so a SharID connection that is later skipped
                                            ' still turns on the sloped rebuild. Example: SinSz
                                            ' 100 and SinEz 100.0005 differ by less than 0.001 and
                                            ' are not counted.
                                            If Abs(Poly3D.AllData.PolygonArray(connIndex).SinSz -
                                                Poly3D.AllData.PolygonArray(connIndex).SinEz) > tolerance Then
                                                sloped = True
                                            End If

                                            ' Only the first GGhai record whose GroupId equals the
                                            ' connection's HaiRec is used. If none matches, the
                                            ' connection is skipped.
                                            Dim hatchIndex As Integer = 0
                                            For cj = 1 To UBound(Poly3D.AllData.GGhai)
                                                If Poly3D.AllData.GGhai(cj).GroupId = Poly3D.AllData.PolygonArray(connIndex).HaiRec Then
                                                    hatchIndex = cj
                                                    Exit For
                                                End If
                                            Next
                                            If hatchIndex > 0 Then
                                                ' The hatch is cloned into the shared
                                                ' GirderGroupHatch. The settings are reset to a new
                                                ' structure so that a match left by an earlier
                                                ' connection cannot carry over.
                                                FileFormat.GirderGroupHatch = Poly3D.AllData.GGhai(hatchIndex).Clone
                                                FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure

                                                ' StaFile chooses which settings table StaRec
                                                ' indexes. Either table is used only if StaRec is
                                                ' within its bounds and the record's Fugo equals the
                                                ' hatch's Fugo.
                                                Select Case Poly3D.AllData.PolygonArray(connIndex).StaFile
                                                    Case "GGGSTA"
                                                        If Poly3D.AllData.PolygonArray(connIndex).StaRec <= UBound(JobData.GGGSTA) Then
                                                            If JobData.GGGSTA(Poly3D.AllData.PolygonArray(connIndex).StaRec).Fugo = FileFormat.GirderGroupHatch.Fugo Then
                                                                FileFormat.GirderGroupSettings = JobData.GGGSTA(Poly3D.AllData.PolygonArray(connIndex).StaRec).Clone
                                                            End If
                                                        End If

                                                    Case "CGGSTA"
                                                        If Poly3D.AllData.PolygonArray(connIndex).StaRec <= UBound(JobData.CGGSTA) Then
                                                            If JobData.CGGSTA(Poly3D.AllData.PolygonArray(connIndex).StaRec).Fugo = FileFormat.GirderGroupHatch.Fugo Then
                                                                FileFormat.GirderGroupSettings = JobData.CGGSTA(Poly3D.AllData.PolygonArray(connIndex).StaRec).Clone
                                                            End If
                                                        End If
                                                    Case Else

                                                End Select
                                                ' A beam whose settings fail to match its hatch
                                                ' Fugo is skipped, and the loop goes on to the next
                                                ' connection in Connect.
                                                If FileFormat.GirderGroupSettings.Fugo <> FileFormat.GirderGroupHatch.Fugo Then
                                                    Continue For
                                                End If

                                                ' Both the start node and the end node must resolve
                                                ' to a non-zero ID; otherwise the connection gets no
                                                ' side.
                                                Dim startNode As FileFormat.KEINODExStructure =
                                                    CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
                                                If startNode.ID <> 0 Then
                                                    Dim endNode As FileFormat.KEINODExStructure =
                                                        CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)
                                                    If endNode.ID <> 0 Then
                                                        Dim nodeSX As Integer = 0
                                                        Dim nodeSY As Integer = 0
                                                        Dim nodeSF As Integer = 0
                                                        Dim nodeEX As Integer = 0
                                                        Dim nodeEY As Integer = 0
                                                        Dim nodeEF As Integer = 0
                                                        ' The Boolean results of these calls are not
                                                        ' checked. The coordinates are compared directly to
                                                        ' decide whether the member runs along X or along Y.
                                                        CalcSub.GetNodeCoordinates(
                                                            startNode, nodeSX, nodeSY, nodeSF, "", "", "")
                                                        CalcSub.GetNodeCoordinates(
                                                            endNode, nodeEX, nodeEY, nodeEF, "", "", "")
                                                        Dim direction As Integer = 0

                                                        ' side and direction are reset for each connection.
                                                        ' Only the same-node branch sets direction, so the
                                                        ' node-based branches leave it at 0.
                                                        side = 0

                                                        ' When both ends are the same node, OffsetRC decides
                                                        ' the side. Example: SX equal to EX with EY -200
                                                        ' gives side 3 and direction -1. Both offset tests
                                                        ' run; if both hold, the second sets side and
                                                        ' direction, while girder3 or girder4 keeps the
                                                        ' index the first test stored.
                                                        If FileFormat.GirderGroupHatch.SNodeID = FileFormat.GirderGroupHatch.ENodeID Then
                                                            If Abs(FileFormat.GirderGroupHatch.OffsetRC.SX -
                                                                FileFormat.GirderGroupHatch.OffsetRC.EX) < tolerance Then
                                                                If FileFormat.GirderGroupHatch.OffsetRC.EY < 0 Then
                                                                    side = 3
                                                                    girder3 = connIndex
                                                                    direction = -1

                                                                Else

                                                                    side = 4
                                                                    girder4 = connIndex
                                                                    direction = 1
                                                                End If

                                                            End If

                                                            If Abs(FileFormat.GirderGroupHatch.OffsetRC.SY -
                                                                FileFormat.GirderGroupHatch.OffsetRC.EY) < tolerance Then
                                                                If FileFormat.GirderGroupHatch.OffsetRC.EX < 0 Then
                                                                    side = 1
                                                                    girder1 = connIndex
                                                                    direction = -1
                                                                Else
                                                                    side = 2
                                                                    girder2 = connIndex
                                                                    direction = 1
                                                                End If

                                                            End If

                                                        ElseIf nodeSX = nodeEX Then
                                                            If endNodeId = FileFormat.GirderGroupHatch.SNodeID Then
                                                                side = 4
                                                                girder4 = connIndex
                                                            ElseIf endNodeId = FileFormat.GirderGroupHatch.ENodeID Then
                                                                side = 3
                                                                girder3 = connIndex
                                                            End If
                                                        ElseIf nodeSY = nodeEY Then
                                                            If endNodeId = FileFormat.GirderGroupHatch.SNodeID Then
                                                                side = 2
                                                                girder2 = connIndex
                                                            ElseIf endNodeId = FileFormat.GirderGroupHatch.ENodeID Then
                                                                side = 1
                                                                girder1 = connIndex
                                                            End If
                                                        End If

                                                        ' ResolveShapeOffset supplies a start and end offset
                                                        ' for this side and jointType. They shorten the
                                                        ' shared GirderGroupHatch before
                                                        ' ExtractPolygonPoints and CopySolutionRow run for
                                                        ' the side.
                                                        If side <> 0 Then

                                                            Dim startOffset As Double = 0
                                                            Dim endOffset As Double = 0
                                                            ResolveShapeOffset(side, jointType, startOffset, endOffset)

                                                            ' A joint length is reduced only when its flag is 1
                                                            ' and the length is positive. Example: SF 1, SL 120
                                                            ' and a startOffset of 20 give SL 100.
                                                            If FileFormat.GirderGroupHatch.Joint.SF = 1 And FileFormat.GirderGroupHatch.Joint.SL > 0 Then
                                                                FileFormat.GirderGroupHatch.Joint.SL = FileFormat.GirderGroupHatch.Joint.SL - startOffset
                                                            End If
                                                            If FileFormat.GirderGroupHatch.Joint.EF = 1 And FileFormat.GirderGroupHatch.Joint.EL > 0 Then
                                                                FileFormat.GirderGroupHatch.Joint.EL = FileFormat.GirderGroupHatch.Joint.EL - endOffset
                                                            End If
                                                            ' A positive DeLengS is reduced by startOffset when
                                                            ' direction is 1 and by endOffset when direction is
                                                            ' -1, and is left alone when direction is 0. A
                                                            ' negative DeLengS is increased by endOffset.
                                                            ' Example: -30 with endOffset 10 becomes -20.
                                                            If FileFormat.GirderGroupHatch.DeLengS > 0 Then
                                                                If direction > 0 Then
                                                                    FileFormat.GirderGroupHatch.DeLengS = FileFormat.GirderGroupHatch.DeLengS - startOffset

                                                                ElseIf direction < 0 Then
                                                                    FileFormat.GirderGroupHatch.DeLengS = FileFormat.GirderGroupHatch.DeLengS - endOffset
                                                                End If

                                                            ElseIf FileFormat.GirderGroupHatch.DeLengS < 0 Then
                                                                FileFormat.GirderGroupHatch.DeLengS = FileFormat.GirderGroupHatch.DeLengS + endOffset

                                                            End If

                                                            ' The side's own point arrays (g1X to g4X) are
                                                            ' filled from the member polygon, then row side of
                                                            ' solX/solY/solZ is written. The g arrays are kept
                                                            ' and edited again later when that side is cut.
                                                            Select Case side
                                                                Case 1

                                                                    ExtractPolygonPoints(girder1, g1X, g1Y, g1Z)
                                                                    CopySolutionRow(side,
                                                                      solX,
                                                                      solY,
                                                                      solZ,
                                                                      g1X,
                                                                      g1Y,
                                                                      g1Z,
                                                                      direction,
                                                                      girder1)
                                                                Case 2
                                                                    ExtractPolygonPoints(girder2, g2X, g2Y, g2Z)
                                                                    CopySolutionRow(side,
                                                                      solX,
                                                                      solY,
                                                                      solZ,
                                                                      g2X,
                                                                      g2Y,
                                                                      g2Z,
                                                                      direction,
                                                                      girder2)
                                                                Case 3

                                                                    ExtractPolygonPoints(girder3, g3X, g3Y, g3Z)
                                                                    CopySolutionRow(side,
                                                                      solX,
                                                                      solY,
                                                                      solZ,
                                                                      g3X,
                                                                      g3Y,
                                                                      g3Z,
                                                                      direction,
                                                                      girder3)
                                                                Case 4

                                                                    ExtractPolygonPoints(girder4, g4X, g4Y, g4Z)
                                                                    CopySolutionRow(side,
                                                                      solX,
                                                                      solY,
                                                                      solZ,
                                                                      g4X,
                                                                      g4Y,
                                                                      g4Z,
                                                                      direction,
                                                                      girder4)

                                                            End Select
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next


                                ' Nothing after this point runs unless a SharID connection was
                                ' sloped. Without it, result holds no polygons and only the empty
                                ' slot 0 is merged.
                                If sloped = True Then

                                    ' levels(0) is never used. One midpoint height is appended per
                                    ' row group, so levels(k) belongs to the k-th group in row
                                    ' order.
                                    Dim levels(0) As Double

                                    Dim levelTop As Double = 0
                                    Dim levelBottom As Double = 0

                                    Dim row As Integer = 1
                                    Dim rowStart As Integer = 0
                                    Dim rowEnd As Integer = 0

                                    ' Consecutive rows join a group while their bottom Z (column
                                    ' 1) stays within 0.000001 of the group's first row. Each row
                                    ' is compared with that first row, not with its neighbour.
                                    Do While row <= UBound(pointX, 1)
                                        rowStart = row
                                        rowEnd = row

                                        For i = row + 1 To UBound(pointX, 1)

                                            If Abs(pointZ(row, 1) - pointZ(i, 1)) > 0.000001 Then

                                                Exit For
                                            End If

                                            rowEnd = i
                                        Next
                                        ' The group's top and bottom come from its first row. A -1
                                        ' row uses column 2 for the top; other rows use their last
                                        ' point.
                                        If pointX(row, 0) = -1 Then
                                            levelTop = pointZ(row, 2)
                                            levelBottom = pointZ(row, 1)
                                        Else
                                            levelTop = pointZ(row, CInt(pointX(row, 0)))
                                            levelBottom = pointZ(row, 1)
                                        End If

                                        ReDim Preserve levels(UBound(levels) + 1)

                                        ' Example: a group whose first row has bottom Z 0 and top
                                        ' Z 300 adds a level of 150.
                                        levels(UBound(levels)) = (levelTop + levelBottom) / 2

                                        row = rowEnd + 1
                                    Loop


                                    ' The snapshot keeps the original Z values for grouping,
                                    ' centroids and face building. pointZ is shifted group by
                                    ' group inside the next loop, and reading it back would move
                                    ' later group boundaries. Row 0 is not copied.
                                    Dim origX(UBound(pointX, 1), UBound(pointX, 2)) As Double
                                    Dim origY(UBound(pointY, 1), UBound(pointY, 2)) As Double
                                    Dim origZ(UBound(pointZ, 1), UBound(pointZ, 2)) As Double
                                    If copyMode = 1 Then
                                        For i = 1 To UBound(pointX, 1)
                                            For j = 0 To UBound(pointX, 2)
                                                origX(i, j) = pointX(i, j)
                                                origY(i, j) = pointY(i, j)
                                                origZ(i, j) = pointZ(i, j)

                                            Next
                                        Next
                                    End If
                                    row = 1


                                    ' isFirst and isLast select which joint rows are re-levelled
                                    ' and how the shift is chosen. firstStart/firstEnd remember
                                    ' the first group's rows for the member trimming after the
                                    ' loop.
                                    Dim isFirst As Boolean = True
                                    Dim isLast As Boolean = False
                                    Dim firstStart As Integer = 1
                                    Dim firstEnd As Integer = 1
                                    ' This counter runs over the same groups, in the same order
                                    ' and by the same rule, as the loop that filled levels, so
                                    ' levelNo k lines up with levels(k).
                                    Dim levelNo As Integer = 0

                                    Dim levelHeight As Double = 0
                                    Dim centerX As Double = 0
                                    Dim centerY As Double = 0
                                    Dim centerZ As Double = 0

                                    Do While row <= UBound(pointX, 1)
                                        rowStart = row
                                        rowEnd = row
                                        For i = row + 1 To UBound(origX, 1)
                                            If Abs(origZ(row, 1) - origZ(i, 1)) > 0.000001 Then
                                                Exit For
                                            End If
                                            rowEnd = i
                                        Next
                                        If origX(row, 0) = -1 Then
                                            levelTop = origZ(row, 2)
                                            levelBottom = origZ(row, 1)
                                        Else
                                            levelTop = origZ(row, CInt(origX(row, 0)))
                                            levelBottom = origZ(row, 1)
                                        End If

                                        ' levelHeight caps how far a box member's edge may be from
                                        ' a level and still be matched to it (twice this height).
                                        levelHeight = levelTop - levelBottom
                                        ' The centroid is the plain average of every point in the
                                        ' group's rows: two per -1 row and n per counted row.
                                        ' Example: one row of 8 points averages those 8.
                                        centerX = 0
                                        centerY = 0
                                        centerZ = 0
                                        Dim pointCount As Integer = 0
                                        For i = rowStart To rowEnd
                                            If origX(i, 0) = -1 Then
                                                j = 1
                                                centerX += origX(i, j)
                                                centerY += origY(i, j)
                                                centerZ += origZ(i, j)
                                                j = 2
                                                centerX += origX(i, j)
                                                centerY += origY(i, j)
                                                centerZ += origZ(i, j)
                                                pointCount += 2

                                            Else
                                                For j = 1 To CInt(origX(i, 0))
                                                    pointCount += 1
                                                    centerX += origX(i, j)
                                                    centerY += origY(i, j)
                                                    centerZ += origZ(i, j)
                                                Next

                                            End If
                                        Next

                                        centerX /= pointCount
                                        centerY /= pointCount
                                        centerZ /= pointCount

                                        levelNo += 1
                                        ' The group reaching the last row is the last group. A
                                        ' single group is both first and last.
                                        If rowEnd = UBound(origX, 1) Then
                                            isLast = True
                                        End If

                                        ' Candidate arrays start with one unused slot 0 and grow
                                        ' by one with each accepted candidate edge. All ten arrays
                                        ' are resized together so they stay aligned by index.
                                        Dim candCount As Integer = 0
                                        Dim candStartX(candCount), candStartY(candCount), candStartZ(candCount) As Double
                                        Dim candEndX(candCount), candEndY(candCount), candEndZ(candCount) As Double
                                        Dim candSide(candCount) As Integer
                                        Dim candFlag(candCount), candTop(candCount), candBottom(candCount) As Double
                                        Dim dist1 As Double = 0
                                        Dim dist2 As Double = 0
                                        Dim minDiff As Double = 0
                                        Dim nearestLevel As Integer = 0
                                        Dim diff As Double = 0

                                        ' Side rows that were never filled keep 0 in column 0 and
                                        ' match neither branch, so sides without a member add no
                                        ' candidates.
                                        For i = 1 To UBound(solX, 1)
                                            ' For a two-endpoint row, the top edge is the
                                            ' endpoints raised by solY(i,0). The endpoint nearer
                                            ' the centroid becomes the candidate's start, and the
                                            ' level match is measured at that endpoint.
                                            If solX(i, 0) = -1 Then
                                                dist1 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                    solX(i, 1), solY(i, 1), solZ(i, 1) + solY(i, 0))
                                                dist2 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                    solX(i, 2), solY(i, 2), solZ(i, 2) + solY(i, 0))
                                                If dist1 <= dist2 Then
                                                    minDiff = Double.MaxValue
                                                    nearestLevel = 0
                                                    For j = 1 To UBound(levels)
                                                        diff = Abs(solZ(i, 1) + solY(i, 0) - levels(j))
                                                        If minDiff > diff Then
                                                            minDiff = diff
                                                            nearestLevel = j
                                                        End If
                                                    Next
                                                    ' And binds tighter than Or, so this accepts when
                                                    ' the nearest level is this group, or when there are
                                                    ' exactly two levels and this is group 1. Top edges
                                                    ' use group 1 in the two-level case; bottom edges
                                                    ' use group 2.
                                                    If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 1 Then
                                                        candCount += 1
                                                        ReDim Preserve candStartX(candCount)
                                                        ReDim Preserve candStartY(candCount)
                                                        ReDim Preserve candStartZ(candCount)
                                                        ReDim Preserve candEndX(candCount)
                                                        ReDim Preserve candEndY(candCount)
                                                        ReDim Preserve candEndZ(candCount)
                                                        ReDim Preserve candSide(candCount)
                                                        ReDim Preserve candFlag(candCount)
                                                        ReDim Preserve candTop(candCount)
                                                        ReDim Preserve candBottom(candCount)
                                                        candStartX(candCount) = solX(i, 1)
                                                        candStartY(candCount) = solY(i, 1)
                                                        candStartZ(candCount) = solZ(i, 1) + solY(i, 0)
                                                        candEndX(candCount) = solX(i, 2)
                                                        candEndY(candCount) = solY(i, 2)
                                                        candEndZ(candCount) = solZ(i, 2) + solY(i, 0)
                                                        candSide(candCount) = i
                                                        ' Flag 0 marks a top-edge candidate. candTop and
                                                        ' candBottom are the start endpoint's Z plus and
                                                        ' minus the offset, so they differ by twice
                                                        ' solY(i,0).
                                                        candFlag(candCount) = 0
                                                        candTop(candCount) = solZ(i, 1) + solY(i, 0)
                                                        candBottom(candCount) = solZ(i, 1) - solY(i, 0)
                                                    End If
                                                ElseIf dist1 > dist2 Then
                                                    minDiff = Double.MaxValue
                                                    nearestLevel = 0
                                                    For j = 1 To UBound(levels)
                                                        diff = Abs(solZ(i, 2) + solY(i, 0) - levels(j))
                                                        If minDiff > diff Then
                                                            minDiff = diff
                                                            nearestLevel = j
                                                        End If
                                                    Next
                                                    If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 1 Then
                                                        candCount += 1
                                                        ReDim Preserve candStartX(candCount)
                                                        ReDim Preserve candStartY(candCount)
                                                        ReDim Preserve candStartZ(candCount)
                                                        ReDim Preserve candEndX(candCount)
                                                        ReDim Preserve candEndY(candCount)
                                                        ReDim Preserve candEndZ(candCount)
                                                        ReDim Preserve candSide(candCount)
                                                        ReDim Preserve candFlag(candCount)
                                                        ReDim Preserve candTop(candCount)
                                                        ReDim Preserve candBottom(candCount)
                                                        candStartX(candCount) = solX(i, 2)
                                                        candStartY(candCount) = solY(i, 2)
                                                        candStartZ(candCount) = solZ(i, 2) + solY(i, 0)
                                                        candEndX(candCount) = solX(i, 1)
                                                        candEndY(candCount) = solY(i, 1)
                                                        candEndZ(candCount) = solZ(i, 1) + solY(i, 0)
                                                        candSide(candCount) = i
                                                        candFlag(candCount) = 0
                                                        candTop(candCount) = solZ(i, 2) + solY(i, 0)
                                                        candBottom(candCount) = solZ(i, 2) - solY(i, 0)
                                                    End If
                                                End If
                                                ' Same search for the bottom edge, with the
                                                ' endpoints lowered by solY(i,0). These candidates
                                                ' get flag 1.
                                                dist1 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                    solX(i, 1), solY(i, 1), solZ(i, 1) - solY(i, 0))
                                                dist2 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                    solX(i, 2), solY(i, 2), solZ(i, 2) - solY(i, 0))
                                                If dist1 <= dist2 Then
                                                    minDiff = Double.MaxValue
                                                    nearestLevel = 0
                                                    For j = 1 To UBound(levels)
                                                        diff = Abs(solZ(i, 1) - solY(i, 0) - levels(j))
                                                        If minDiff > diff Then
                                                            minDiff = diff
                                                            nearestLevel = j
                                                        End If
                                                    Next
                                                    If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 2 Then
                                                        candCount += 1
                                                        ReDim Preserve candStartX(candCount)
                                                        ReDim Preserve candStartY(candCount)
                                                        ReDim Preserve candStartZ(candCount)
                                                        ReDim Preserve candEndX(candCount)
                                                        ReDim Preserve candEndY(candCount)
                                                        ReDim Preserve candEndZ(candCount)
                                                        ReDim Preserve candSide(candCount)
                                                        ReDim Preserve candFlag(candCount)
                                                        ReDim Preserve candTop(candCount)
                                                        ReDim Preserve candBottom(candCount)
                                                        candStartX(candCount) = solX(i, 1)
                                                        candStartY(candCount) = solY(i, 1)
                                                        candStartZ(candCount) = solZ(i, 1) - solY(i, 0)
                                                        candEndX(candCount) = solX(i, 2)
                                                        candEndY(candCount) = solY(i, 2)
                                                        candEndZ(candCount) = solZ(i, 2) - solY(i, 0)
                                                        candSide(candCount) = i
                                                        candFlag(candCount) = 1
                                                        candTop(candCount) = solZ(i, 1) + solY(i, 0)
                                                        candBottom(candCount) = solZ(i, 1) - solY(i, 0)
                                                    End If
                                                ElseIf dist1 > dist2 Then
                                                    minDiff = Double.MaxValue
                                                    nearestLevel = 0
                                                    For j = 1 To UBound(levels)
                                                        diff = Abs(solZ(i, 2) - solY(i, 0) - levels(j))
                                                        If minDiff > diff Then
                                                            minDiff = diff
                                                            nearestLevel = j
                                                        End If
                                                    Next
                                                    If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 2 Then
                                                        candCount += 1
                                                        ReDim Preserve candStartX(candCount)
                                                        ReDim Preserve candStartY(candCount)
                                                        ReDim Preserve candStartZ(candCount)
                                                        ReDim Preserve candEndX(candCount)
                                                        ReDim Preserve candEndY(candCount)
                                                        ReDim Preserve candEndZ(candCount)
                                                        ReDim Preserve candSide(candCount)
                                                        ReDim Preserve candFlag(candCount)
                                                        ReDim Preserve candTop(candCount)
                                                        ReDim Preserve candBottom(candCount)
                                                        candStartX(candCount) = solX(i, 2)
                                                        candStartY(candCount) = solY(i, 2)
                                                        candStartZ(candCount) = solZ(i, 2) - solY(i, 0)
                                                        candEndX(candCount) = solX(i, 1)
                                                        candEndY(candCount) = solY(i, 1)
                                                        candEndZ(candCount) = solZ(i, 1) - solY(i, 0)
                                                        candSide(candCount) = i
                                                        candFlag(candCount) = 1
                                                        candTop(candCount) = solZ(i, 2) + solY(i, 0)
                                                        candBottom(candCount) = solZ(i, 2) - solY(i, 0)
                                                    End If
                                                End If
                                            ElseIf solX(i, 0) > 0 Then
                                                Dim ptAX As Double = 0
                                                Dim ptAY As Double = 0
                                                Dim ptAZ As Double = 0
                                                Dim ptBX As Double = 0
                                                Dim ptBY As Double = 0
                                                Dim ptBZ As Double = 0
                                                Dim topA As Double = 0
                                                Dim topB As Double = 0
                                                Dim bottomA As Double = 0
                                                Dim bottomB As Double = 0
                                                ' Bottom-edge pass. Mode 1 pairs the midpoint of
                                                ' corners 1 and 2 with that of 5 and 6, mode 2 pairs
                                                ' corner 1 with 5, and mode 3 pairs corner 2 with 6.
                                                ' The nearer end becomes the start and its
                                                ' top/bottom Z are kept.
                                                For mode = 1 To 3
                                                    Select Case mode
                                                        Case 1
                                                            ptAX = (solX(i, 1) + solX(i, 2)) / 2
                                                            ptAY = (solY(i, 1) + solY(i, 2)) / 2
                                                            ptAZ = (solZ(i, 1) + solZ(i, 2)) / 2
                                                            ptBX = (solX(i, 5) + solX(i, 6)) / 2
                                                            ptBY = (solY(i, 5) + solY(i, 6)) / 2
                                                            ptBZ = (solZ(i, 5) + solZ(i, 6)) / 2
                                                            topA = (solZ(i, 3) + solZ(i, 4)) / 2
                                                            bottomA = (solZ(i, 1) + solZ(i, 2)) / 2
                                                            topB = (solZ(i, 7) + solZ(i, 8)) / 2
                                                            bottomB = (solZ(i, 5) + solZ(i, 6)) / 2
                                                        Case 2
                                                            ptAX = solX(i, 1)
                                                            ptAY = solY(i, 1)
                                                            ptAZ = solZ(i, 1)
                                                            ptBX = solX(i, 5)
                                                            ptBY = solY(i, 5)
                                                            ptBZ = solZ(i, 5)
                                                            topA = solZ(i, 4)
                                                            bottomA = solZ(i, 1)
                                                            topB = solZ(i, 8)
                                                            bottomB = solZ(i, 5)
                                                        Case 3
                                                            ptAX = solX(i, 2)
                                                            ptAY = solY(i, 2)
                                                            ptAZ = solZ(i, 2)
                                                            ptBX = solX(i, 6)
                                                            ptBY = solY(i, 6)
                                                            ptBZ = solZ(i, 6)
                                                            topA = solZ(i, 3)
                                                            bottomA = solZ(i, 2)
                                                            topB = solZ(i, 7)
                                                            bottomB = solZ(i, 6)
                                                    End Select
                                                    dist1 = CoordTool.PointPointDist3D(centerX, centerY, centerZ, ptAX, ptAY, ptAZ)
                                                    dist2 = CoordTool.PointPointDist3D(centerX, centerY, centerZ, ptBX, ptBY, ptBZ)
                                                    If dist1 <= dist2 Then
                                                        minDiff = Double.MaxValue
                                                        nearestLevel = 0
                                                        For j = 1 To UBound(levels)
                                                            ' The level is matched at corner 1 (or 5) in every
                                                            ' mode, and a level counts only within levelHeight *
                                                            ' 2 + 0.000001. Example: with levelHeight 300, a
                                                            ' level 650 away is never taken, and nearestLevel
                                                            ' stays 0.
                                                            diff = Abs(solZ(i, 1) - levels(j))
                                                            If minDiff > diff And diff <= levelHeight * 2 + 0.000001 Then
                                                                minDiff = diff
                                                                nearestLevel = j
                                                            End If
                                                        Next
                                                        If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 2 Then
                                                            candCount += 1
                                                            ReDim Preserve candStartX(candCount)
                                                            ReDim Preserve candStartY(candCount)
                                                            ReDim Preserve candStartZ(candCount)
                                                            ReDim Preserve candEndX(candCount)
                                                            ReDim Preserve candEndY(candCount)
                                                            ReDim Preserve candEndZ(candCount)
                                                            ReDim Preserve candSide(candCount)
                                                            ReDim Preserve candFlag(candCount)
                                                            ReDim Preserve candTop(candCount)
                                                            ReDim Preserve candBottom(candCount)
                                                            candStartX(candCount) = ptAX
                                                            candStartY(candCount) = ptAY
                                                            candStartZ(candCount) = ptAZ
                                                            candEndX(candCount) = ptBX
                                                            candEndY(candCount) = ptBY
                                                            candEndZ(candCount) = ptBZ
                                                            candSide(candCount) = i
                                                            candFlag(candCount) = 1
                                                            candTop(candCount) = topA
                                                            candBottom(candCount) = bottomA
                                                        End If
                                                    ElseIf dist1 > dist2 Then
                                                        minDiff = Double.MaxValue
                                                        nearestLevel = 0
                                                        For j = 1 To UBound(levels)
                                                            diff = Abs(solZ(i, 5) - levels(j))
                                                            If minDiff > diff And diff <= levelHeight * 2 + 0.000001 Then
                                                                minDiff = diff
                                                                nearestLevel = j
                                                            End If
                                                        Next
                                                        If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 2 Then
                                                            candCount += 1
                                                            ReDim Preserve candStartX(candCount)
                                                            ReDim Preserve candStartY(candCount)
                                                            ReDim Preserve candStartZ(candCount)
                                                            ReDim Preserve candEndX(candCount)
                                                            ReDim Preserve candEndY(candCount)
                                                            ReDim Preserve candEndZ(candCount)
                                                            ReDim Preserve candSide(candCount)
                                                            ReDim Preserve candFlag(candCount)
                                                            ReDim Preserve candTop(candCount)
                                                            ReDim Preserve candBottom(candCount)
                                                            candStartX(candCount) = ptBX
                                                            candStartY(candCount) = ptBY
                                                            candStartZ(candCount) = ptBZ
                                                            candEndX(candCount) = ptAX
                                                            candEndY(candCount) = ptAY
                                                            candEndZ(candCount) = ptAZ
                                                            candSide(candCount) = i
                                                            candFlag(candCount) = 1
                                                            candTop(candCount) = topB
                                                            candBottom(candCount) = bottomB
                                                        End If
                                                    End If
                                                Next
                                                ' Top-edge pass over corners 3/4 and 7/8, with the
                                                ' same three modes. Candidates get flag 0, and the
                                                ' two-level exception accepts them in group 1.
                                                For mode = 1 To 3
                                                    Select Case mode
                                                        Case 1
                                                            ptAX = (solX(i, 3) + solX(i, 4)) / 2
                                                            ptAY = (solY(i, 3) + solY(i, 4)) / 2
                                                            ptAZ = (solZ(i, 3) + solZ(i, 4)) / 2
                                                            ptBX = (solX(i, 7) + solX(i, 8)) / 2
                                                            ptBY = (solY(i, 7) + solY(i, 8)) / 2
                                                            ptBZ = (solZ(i, 7) + solZ(i, 8)) / 2
                                                            topA = (solZ(i, 3) + solZ(i, 4)) / 2
                                                            bottomA = (solZ(i, 1) + solZ(i, 2)) / 2
                                                            topB = (solZ(i, 7) + solZ(i, 8)) / 2
                                                            bottomB = (solZ(i, 5) + solZ(i, 6)) / 2
                                                        Case 2
                                                            ptAX = solX(i, 3)
                                                            ptAY = solY(i, 3)
                                                            ptAZ = solZ(i, 3)
                                                            ptBX = solX(i, 7)
                                                            ptBY = solY(i, 7)
                                                            ptBZ = solZ(i, 7)
                                                            topA = solZ(i, 3)
                                                            bottomA = solZ(i, 2)
                                                            topB = solZ(i, 7)
                                                            bottomB = solZ(i, 6)
                                                        Case 3
                                                            ptAX = solX(i, 4)
                                                            ptAY = solY(i, 4)
                                                            ptAZ = solZ(i, 4)
                                                            ptBX = solX(i, 8)
                                                            ptBY = solY(i, 8)
                                                            ptBZ = solZ(i, 8)
                                                            topA = solZ(i, 4)
                                                            bottomA = solZ(i, 1)
                                                            topB = solZ(i, 8)
                                                            bottomB = solZ(i, 5)
                                                    End Select
                                                    dist1 = CoordTool.PointPointDist3D(centerX, centerY, centerZ, ptAX, ptAY, ptAZ)
                                                    dist2 = CoordTool.PointPointDist3D(centerX, centerY, centerZ, ptBX, ptBY, ptBZ)
                                                    If dist1 <= dist2 Then
                                                        minDiff = Double.MaxValue
                                                        nearestLevel = 0
                                                        For j = 1 To UBound(levels)
                                                            diff = Abs(solZ(i, 3) - levels(j))
                                                            If minDiff > diff And diff <= levelHeight * 2 + 0.000001 Then
                                                                minDiff = diff
                                                                nearestLevel = j
                                                            End If
                                                        Next
                                                        If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 1 Then
                                                            candCount += 1
                                                            ReDim Preserve candStartX(candCount)
                                                            ReDim Preserve candStartY(candCount)
                                                            ReDim Preserve candStartZ(candCount)
                                                            ReDim Preserve candEndX(candCount)
                                                            ReDim Preserve candEndY(candCount)
                                                            ReDim Preserve candEndZ(candCount)
                                                            ReDim Preserve candSide(candCount)
                                                            ReDim Preserve candFlag(candCount)
                                                            ReDim Preserve candTop(candCount)
                                                            ReDim Preserve candBottom(candCount)
                                                            candStartX(candCount) = ptAX
                                                            candStartY(candCount) = ptAY
                                                            candStartZ(candCount) = ptAZ
                                                            candEndX(candCount) = ptBX
                                                            candEndY(candCount) = ptBY
                                                            candEndZ(candCount) = ptBZ
                                                            candSide(candCount) = i
                                                            candFlag(candCount) = 0
                                                            candTop(candCount) = topA
                                                            candBottom(candCount) = bottomA
                                                        End If
                                                    ElseIf dist1 > dist2 Then
                                                        minDiff = Double.MaxValue
                                                        nearestLevel = 0
                                                        For j = 1 To UBound(levels)
                                                            diff = Abs(solZ(i, 7) - levels(j))
                                                            If minDiff > diff And diff <= levelHeight * 2 + 0.000001 Then
                                                                minDiff = diff
                                                                nearestLevel = j
                                                            End If
                                                        Next
                                                        If nearestLevel = levelNo Or UBound(levels) = 2 And levelNo = 1 Then
                                                            candCount += 1
                                                            ReDim Preserve candStartX(candCount)
                                                            ReDim Preserve candStartY(candCount)
                                                            ReDim Preserve candStartZ(candCount)
                                                            ReDim Preserve candEndX(candCount)
                                                            ReDim Preserve candEndY(candCount)
                                                            ReDim Preserve candEndZ(candCount)
                                                            ReDim Preserve candSide(candCount)
                                                            ReDim Preserve candFlag(candCount)
                                                            ReDim Preserve candTop(candCount)
                                                            ReDim Preserve candBottom(candCount)
                                                            candStartX(candCount) = ptBX
                                                            candStartY(candCount) = ptBY
                                                            candStartZ(candCount) = ptBZ
                                                            candEndX(candCount) = ptAX
                                                            candEndY(candCount) = ptAY
                                                            candEndZ(candCount) = ptAZ
                                                            candSide(candCount) = i
                                                            candFlag(candCount) = 0
                                                            candTop(candCount) = topB
                                                            candBottom(candCount) = bottomB
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Next

                                        ' Each candidate is oriented so its start is nearer the
                                        ' centroid. Near-equal distances, within tolerance, are
                                        ' left as they are.
                                        For i = 1 To candCount
                                            dist1 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                candStartX(i), candStartY(i), candStartZ(i))
                                            dist2 = CoordTool.PointPointDist3D(centerX, centerY, centerZ,
                                                candEndX(i), candEndY(i), candEndZ(i))
                                            If Not (Abs(dist1 - dist2) < tolerance) AndAlso dist1 > dist2 Then
                                                CoordTool.SwapValue(candStartX(i), candEndX(i))
                                                CoordTool.SwapValue(candStartY(i), candEndY(i))
                                                CoordTool.SwapValue(candStartZ(i), candEndZ(i))
                                            End If
                                        Next

                                        ' shift is the vertical move for this group, chosen from
                                        ' the candidates' crossings. maxZ and minZ track the
                                        ' highest and lowest crossing for the first and last
                                        ' group.
                                        Dim shift As Double = 0
                                        Dim maxZ As Double = Double.MinValue
                                        Dim minZ As Double = Double.MaxValue
                                        Dim hit(candCount) As Boolean
                                        Dim hitA(candCount), hitB(candCount), hitC(candCount), hitD(candCount) As Double
                                        Dim hitSide(candCount) As Double
                                        Dim minDist As Double = 0
                                        Dim faceX(0), faceY(0), faceZ(0) As Double
                                        Dim p1 As Integer = 0
                                        Dim p2 As Integer = 0
                                        Dim p3 As Integer = 0
                                        Dim p4 As Integer = 0

                                        ' For each candidate, every face edge of the group's rows
                                        ' is tested in plan, and the crossing nearest the
                                        ' candidate's end wins. minDist resets per candidate but
                                        ' not per row.
                                        For cand = 1 To candCount
                                            minDist = Double.MaxValue
                                            Dim bestP1 As Integer = 0
                                            Dim bestP2 As Integer = 0
                                            Dim bestP3 As Integer = 0
                                            Dim bestP4 As Integer = 0
                                            Dim bestA As Double = 0
                                            Dim bestB As Double = 0
                                            Dim bestC As Double = 0
                                            Dim bestD As Double = 0
                                            For i = rowStart To rowEnd
                                                If origX(i, 0) = -1 Then
                                                    ' A -1 row has no ring. ComputeIntersectionPoints
                                                    ' builds a face for it from the row and the
                                                    ' candidate's direction vector.
                                                    ComputeIntersectionPoints(i, origX, origY, origZ,
                                                        candEndX(cand) - candStartX(cand),
                                                        candEndY(cand) - candStartY(cand),
                                                        candEndZ(cand) - candStartZ(cand),
                                                        faceX, faceY, faceZ)
                                                Else
                                                    ' The array size comes from pointX while the values
                                                    ' come from origX. Only Z columns are ever shifted,
                                                    ' so column 0 is the same in both.
                                                    ReDim faceX(CInt(pointX(i, 0)))
                                                    ReDim faceY(CInt(pointX(i, 0)))
                                                    ReDim faceZ(CInt(pointX(i, 0)))
                                                    faceX(0) = origX(i, 0)
                                                    For j = 1 To CInt(origX(i, 0))
                                                        faceX(j) = origX(i, j)
                                                        faceY(j) = origY(i, j)
                                                        faceZ(j) = origZ(i, j)
                                                    Next
                                                End If
                                                ' Example: 8 points give halfCount 4. The edges are
                                                ' (1,2), (2,3), (3,4) and (4,1), and for edge (4,1)
                                                ' the plane points are p1 4, p2 1 and p3 5, with p4
                                                ' 8 above p1.
                                                Dim halfCount As Integer = CInt(faceX(0) / 2)
                                                For j = 1 To halfCount
                                                    p1 = j
                                                    p2 = j + 1
                                                    If p2 > halfCount Then
                                                        p2 = 1
                                                    End If
                                                    p3 = p2 + halfCount
                                                    p4 = p1 + halfCount
                                                    ' CalcCross returns -1 when the plan lines do not
                                                    ' cross. The next test keeps only crossings on the
                                                    ' edge segment: for an edge of length 10, distances
                                                    ' 4 and 6 pass, but 12 and 2 sum to 14 and fail.
                                                    If CoordTool.CalcCross(faceX(p1), faceY(p1), faceX(p2), faceY(p2),
                                                        candStartX(cand), candStartY(cand), candEndX(cand), candEndY(cand),
                                                        crossX, crossY) <> -1 Then
                                                        diff = CoordTool.PointPointDist(faceX(p1), faceY(p1), faceX(p2), faceY(p2))
                                                        dist1 = CoordTool.PointPointDist(faceX(p1), faceY(p1), crossX, crossY)
                                                        dist2 = CoordTool.PointPointDist(faceX(p2), faceY(p2), crossX, crossY)
                                                        If Abs(diff - (dist1 + dist2)) < 0.000001 Then
                                                            diff = CoordTool.PointPointDist(candEndX(cand), candEndY(cand), crossX, crossY)
                                                            If minDist > diff Then
                                                                minDist = diff
                                                                bestP1 = p1
                                                                bestP2 = p2
                                                                bestP3 = p3
                                                                bestP4 = p4
                                                                ' The plane for the best edge comes from
                                                                ' CalcMartinNewell through bottom points p1, p2 and
                                                                ' top point p3, giving coefficients A, B, C, D.
                                                                CoordTool.CalcMartinNewell(
                                                                    faceX(p1), faceY(p1), faceZ(p1),
                                                                    faceX(p2), faceY(p2), faceZ(p2),
                                                                    faceX(p3), faceY(p3), faceZ(p3),
                                                                    bestA, bestB, bestC, bestD)
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            Next
                                            ' bestP1 stays 0 when no face edge was crossed in
                                            ' plan; that candidate gets no hit.
                                            If bestP1 > 0 Then
                                                p1 = bestP1
                                                p2 = bestP2
                                                p3 = bestP3
                                                p4 = bestP4
                                                Dim cutA As Double = bestA
                                                Dim cutB As Double = bestB
                                                Dim cutC As Double = bestC
                                                Dim cutD As Double = bestD
                                                ' The candidate line is intersected with the chosen
                                                ' plane in 3D. A return of -1 means there is no
                                                ' crossing, and the candidate is dropped.
                                                If CoordTool.CalcCrossLinePlane(
                                                    candStartX(cand), candStartY(cand), candStartZ(cand),
                                                    candEndX(cand), candEndY(cand), candEndZ(cand),
                                                    cutA, cutB, cutC, cutD, crossX, crossY, crossZ) <> -1 Then
                                                    diff = 0
                                                    Dim sideValue As Integer = 0
                                                    ' A bottom-edge candidate (flag 1) measures its
                                                    ' crossing against the bottom-ring point p2 and
                                                    ' records sideValue 0. A top-edge candidate (flag 0)
                                                    ' measures against the top-ring point p3 and records
                                                    ' sideValue 1.
                                                    If candFlag(cand) = 1 Then
                                                        diff = crossZ - faceZ(p2)
                                                        sideValue = 0
                                                    ElseIf candFlag(cand) = 0 Then
                                                        diff = crossZ - faceZ(p3)
                                                        sideValue = 1
                                                    End If
                                                    ' The first group takes the shift of its highest
                                                    ' crossing and the last group that of its lowest.
                                                    ' Any other group takes the shift of its last hit
                                                    ' candidate. Example: first-group crossings at 310
                                                    ' and 305 use the 310 one's shift. A group that is
                                                    ' both first and last follows the first rule.
                                                    If isFirst Then
                                                        If maxZ < crossZ Then
                                                            maxZ = crossZ
                                                            shift = diff
                                                        End If
                                                    ElseIf isLast Then
                                                        If minZ > crossZ Then
                                                            minZ = crossZ
                                                            shift = diff
                                                        End If
                                                    Else
                                                        shift = diff
                                                    End If
                                                    hit(cand) = True
                                                    hitA(cand) = cutA
                                                    hitB(cand) = cutB
                                                    hitC(cand) = cutC
                                                    hitD(cand) = cutD
                                                    hitSide(cand) = sideValue
                                                End If
                                            End If
                                        Next

                                        ' A side is marked for cutting only by a hit candidate
                                        ' whose edge is not level (start Z differs from end Z). If
                                        ' several hits mark the same side, the last one's plane is
                                        ' kept.
                                        For cand = 1 To candCount
                                            If hit(cand) Then
                                                If hitSide(cand) = 1 Then
                                                    ' A top-edge hit cuts when it rises above the
                                                    ' shifted top. Example: levelTop 300 with shift 5
                                                    ' gives 305, and a candTop of 320 exceeds it, so the
                                                    ' side is cut.
                                                    If candTop(cand) - (levelTop + shift) > 0.000001 And
                                                        Abs(candStartZ(cand) - candEndZ(cand)) > 0.000001 Then
                                                        sideCut(candSide(cand)) = True
                                                        planeA(candSide(cand)) = hitA(cand)
                                                        planeB(candSide(cand)) = hitB(cand)
                                                        planeC(candSide(cand)) = hitC(cand)
                                                        planeD(candSide(cand)) = hitD(cand)
                                                    End If
                                                ElseIf hitSide(cand) = 0 Then
                                                    ' A bottom-edge hit cuts when the shifted bottom
                                                    ' lies above candBottom.
                                                    If levelBottom + shift - candBottom(cand) > 0.000001 And
                                                        Abs(candStartZ(cand) - candEndZ(cand)) > 0.000001 Then
                                                        sideCut(candSide(cand)) = True
                                                        planeA(candSide(cand)) = hitA(cand)
                                                        planeB(candSide(cand)) = hitB(cand)
                                                        planeC(candSide(cand)) = hitC(cand)
                                                        planeD(candSide(cand)) = hitD(cand)
                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' The shift moves every Z of this group's rows in pointZ;
                                        ' origZ keeps the unshifted values. levelTop and
                                        ' levelBottom are moved too, so the joint rows below take
                                        ' the new heights.
                                        If Abs(shift) > 0.000001 Then
                                            For i = rowStart To rowEnd
                                                If pointX(i, 0) = -1 Then
                                                    pointZ(i, 1) = pointZ(i, 1) + shift
                                                    pointZ(i, 2) = pointZ(i, 2) + shift
                                                Else
                                                    For j = 1 To CInt(pointX(i, 0))
                                                        pointZ(i, j) = pointZ(i, j) + shift
                                                    Next
                                                End If
                                            Next
                                            levelTop += shift
                                            levelBottom += shift
                                            Dim topCount As Integer = 0
                                            Dim bottomCount As Integer = 0
                                            If Not locked Then
                                                ' Only the first group re-levels joints. The base's
                                                ' top ring and the main's bottom ring are set to the
                                                ' shifted top, so both meet this polygon's new top.
                                                If isFirst Then
                                                    If baseColumn > 0 Then
                                                        FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(baseColumn).StaRec)
                                                        p1 = 1
                                                        p2 = UBound(baseX, 1)
                                                        ' Each pattern letter maps to a fixed row count. A
                                                        ' letter not listed leaves topCount at 0 and no rows
                                                        ' are edited, because p2 is overwritten with
                                                        ' topCount.
                                                        Select Case SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
                                                            Case "H"
                                                                topCount = 3
                                                            Case "B"
                                                                topCount = 4
                                                            Case "P"
                                                                topCount = 2
                                                            Case "T"
                                                                topCount = 5
                                                            Case "C"
                                                                topCount = 7
                                                        End Select
                                                        p2 = topCount
                                                        For i = p1 To p2
                                                            ' A -1 row's column 2 is its top point, and for ring
                                                            ' rows the upper half of the columns is the top
                                                            ' ring, so only the base's top is raised here.
                                                            If CInt(baseX(i, 0)) = -1 Then
                                                                baseZ(i, 2) = levelTop
                                                            Else
                                                                For j = CInt(baseX(i, 0) / 2) + 1 To CInt(baseX(i, 0))
                                                                    baseZ(i, j) = levelTop
                                                                Next
                                                            End If
                                                        Next
                                                    End If
                                                    If mainColumn > 0 Then
                                                        FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(mainColumn).StaRec)
                                                        p1 = 1
                                                        p2 = UBound(mainX, 1)
                                                        Select Case SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
                                                            Case "H"
                                                                topCount = 3
                                                            Case "B"
                                                                topCount = 4
                                                            Case "P"
                                                                topCount = 2
                                                            Case "T"
                                                                topCount = 5
                                                            Case "C"
                                                                topCount = 7
                                                        End Select
                                                        p2 = topCount
                                                        ' When the main has more rows than the TPat count,
                                                        ' the rows after them, as many as BPat gives, are
                                                        ' edited instead. Example: TPat "H", BPat "B" and 7
                                                        ' or more rows edit rows 4 to 7.
                                                        If UBound(mainX, 1) > topCount Then
                                                            Select Case SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
                                                                Case "H"
                                                                    bottomCount = 3
                                                                Case "B"
                                                                    bottomCount = 4
                                                                Case "P"
                                                                    bottomCount = 2
                                                                Case "T"
                                                                    bottomCount = 5
                                                                Case "C"
                                                                    bottomCount = 7
                                                            End Select
                                                            p1 = topCount + 1
                                                            p2 = topCount + bottomCount
                                                        End If
                                                        For i = p1 To p2
                                                            If CInt(mainX(i, 0)) = -1 Then
                                                                mainZ(i, 1) = levelTop
                                                            Else
                                                                For j = 1 To CInt(mainX(i, 0) / 2)
                                                                    mainZ(i, j) = levelTop
                                                                Next
                                                            End If
                                                        Next
                                                    End If
                                                    jointsChanged = True
                                                End If
                                            End If
                                            ' The last group, when there is no base, sets the
                                            ' main's bottom ring to the shifted bottom. With a
                                            ' single group both this and the first-group block
                                            ' run, so the main rows end at levelBottom.
                                            If Not locked AndAlso (rowEnd = UBound(pointX, 1) And baseColumn = 0) Then
                                                If mainColumn > 0 Then
                                                    FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.AllData.PolygonArray(mainColumn).StaRec)
                                                    p1 = 1
                                                    p2 = UBound(mainX, 1)
                                                    Select Case SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
                                                        Case "H"
                                                            topCount = 3
                                                        Case "B"
                                                            topCount = 4
                                                        Case "P"
                                                            topCount = 2
                                                        Case "T"
                                                            topCount = 5
                                                        Case "C"
                                                            topCount = 7
                                                    End Select
                                                    p2 = topCount
                                                    If UBound(mainX, 1) > topCount Then
                                                        Select Case SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
                                                            Case "H"
                                                                bottomCount = 3
                                                            Case "B"
                                                                bottomCount = 4
                                                            Case "P"
                                                                bottomCount = 2
                                                            Case "T"
                                                                bottomCount = 5
                                                            Case "C"
                                                                bottomCount = 7
                                                        End Select
                                                        p1 = topCount + 1
                                                        p2 = topCount + bottomCount
                                                    End If
                                                    For i = p1 To p2
                                                        If CInt(mainX(i, 0)) = -1 Then
                                                            mainZ(i, 1) = levelBottom
                                                        Else
                                                            For j = 1 To CInt(mainX(i, 0) / 2)
                                                                mainZ(i, j) = levelBottom
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                                jointsChanged = True
                                            End If
                                            ' changed is set for any group with a non-zero shift,
                                            ' even when no joint rows were edited. It alone
                                            ' decides whether any polygon is emitted.
                                            changed = True
                                        End If
                                        ' The first group's rows are remembered so that member
                                        ' trimming can use its centroid after the loop ends.
                                        If isFirst Then
                                            firstStart = rowStart
                                            firstEnd = rowEnd
                                        End If
                                        row = rowEnd + 1
                                        isFirst = False
                                    Loop

                                    If changed Then
                                        ' The polygon's rebuilt rows are written back and it is
                                        ' stored first. The base and main clones follow only when
                                        ' joint rows were edited.
                                        FillPolygonSolids(polygon, pointX, pointY, pointZ)
                                        resultCount += 1
                                        result(resultCount) = SetDataClass.SetPolygonData(polygon)
                                        If jointsChanged Then
                                            If baseColumn > 0 Then
                                                Dim basePolygon As FileFormat.Polygon3DArrayxStructure =
                                                    Poly3D.AllData.PolygonArray(baseColumn).Clone
                                                FillPolygonSolids(basePolygon, baseX, baseY, baseZ)
                                                resultCount += 1
                                                result(resultCount) = SetDataClass.SetPolygonData(basePolygon)
                                            End If
                                            If mainColumn > 0 Then
                                                Dim mainPolygon As FileFormat.Polygon3DArrayxStructure =
                                                    Poly3D.AllData.PolygonArray(mainColumn).Clone
                                                FillPolygonSolids(mainPolygon, mainX, mainY, mainZ)
                                                resultCount += 1
                                                result(resultCount) = SetDataClass.SetPolygonData(mainPolygon)
                                            End If
                                        End If
                                        ' The first group's centroid is recomputed from the
                                        ' shifted rows. Only its X and Y are used below, in plan
                                        ' distances that pick the member end to trim.
                                        Dim firstCount As Integer = 0
                                        If pointX(firstStart, 0) = -1 Then
                                            levelTop = pointZ(firstStart, 2)
                                            levelBottom = pointZ(firstStart, 1)
                                        Else
                                            levelTop = pointZ(firstStart, CInt(pointX(firstStart, 0)))
                                            levelBottom = pointZ(firstStart, 1)
                                        End If
                                        centerX = 0
                                        centerY = 0
                                        centerZ = 0
                                        firstCount = 0
                                        For i = firstStart To firstEnd
                                            If pointX(i, 0) = -1 Then
                                                j = 1
                                                centerX += pointX(i, j)
                                                centerY += pointY(i, j)
                                                centerZ += pointZ(i, j)
                                                j = 2
                                                centerX += pointX(i, j)
                                                centerY += pointY(i, j)
                                                centerZ += pointZ(i, j)
                                                firstCount += 2
                                            Else
                                                For j = 1 To CInt(pointX(i, 0))
                                                    firstCount += 1
                                                    centerX += pointX(i, j)
                                                    centerY += pointY(i, j)
                                                    centerZ += pointZ(i, j)
                                                Next
                                            End If
                                        Next
                                        centerX /= firstCount
                                        centerY /= firstCount
                                        centerZ /= firstCount

                                        ' The loop reuses side as its counter and visits every
                                        ' side marked for cutting, in order 1 to 4.
                                        For side = 1 To UBound(sideCut)
                                            If sideCut(side) Then
                                                Dim girderIndex As Integer = 0
                                                Dim gX(0, 0) As Double
                                                Dim gY(0, 0) As Double
                                                Dim gZ(0, 0) As Double
                                                Dim stepCount As Integer = 0
                                                Dim nearDist As Double = 0
                                                Dim nearStart As Integer = 0
                                                Dim nearEnd As Integer = 0
                                                Dim nearSide As Integer = 0
                                                Select Case side
                                                    Case 1
                                                        girderIndex = girder1
                                                        ' Arrays are reference types in Visual Basic, so gX
                                                        ' refers to the same array as g1X, and edits made
                                                        ' through gX change the side's array too.
                                                        gX = g1X
                                                        gY = g1Y
                                                        gZ = g1Z
                                                    Case 2
                                                        girderIndex = girder2
                                                        gX = g2X
                                                        gY = g2Y
                                                        gZ = g2Z
                                                    Case 3
                                                        girderIndex = girder3
                                                        gX = g3X
                                                        gY = g3Y
                                                        gZ = g3Z
                                                    Case 4
                                                        girderIndex = girder4
                                                        gX = g4X
                                                        gY = g4Y
                                                        gZ = g4Z
                                                End Select
                                                ' The hatch is reloaded from JobData.GGhai by the
                                                ' member's HaiRec. If nothing matches,
                                                ' GirderGroupHatch keeps whatever an earlier step
                                                ' left in it.
                                                For cj = 1 To UBound(JobData.GGhai)
                                                    If JobData.GGhai(cj).GroupId = Poly3D.AllData.PolygonArray(girderIndex).HaiRec Then
                                                        FileFormat.GirderGroupHatch = JobData.GGhai(cj).Clone
                                                        Exit For
                                                    End If
                                                Next
                                                ' Settings are reset, then taken from GGGSTA or else
                                                ' CGGSTA at StaRec when the Fugo matches, whatever
                                                ' StaFile says. CShape.KEI then sets how many rows
                                                ' make one block.
                                                FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure
                                                If Poly3D.AllData.PolygonArray(girderIndex).StaRec <= UBound(JobData.GGGSTA) AndAlso
                                                    JobData.GGGSTA(Poly3D.AllData.PolygonArray(girderIndex).StaRec).Fugo = FileFormat.GirderGroupHatch.Fugo Then
                                                    FileFormat.GirderGroupSettings = JobData.GGGSTA(Poly3D.AllData.PolygonArray(girderIndex).StaRec).Clone
                                                ElseIf Poly3D.AllData.PolygonArray(girderIndex).StaRec <= UBound(JobData.CGGSTA) AndAlso
                                                    JobData.CGGSTA(Poly3D.AllData.PolygonArray(girderIndex).StaRec).Fugo = FileFormat.GirderGroupHatch.Fugo Then
                                                    FileFormat.GirderGroupSettings = JobData.CGGSTA(Poly3D.AllData.PolygonArray(girderIndex).StaRec).Clone
                                                End If
                                                Select Case FileFormat.GirderGroupSettings.CShape.KEI
                                                    Case "B"
                                                        stepCount = 4
                                                    Case "P"
                                                        stepCount = 2
                                                    Case Else
                                                        stepCount = 3
                                                End Select
                                                nearDist = Double.MaxValue
                                                nearStart = 0
                                                nearEnd = 0
                                                nearSide = 0
                                                i = 1
                                                Dim moveX As Double = 0
                                                Dim moveY As Double = 0
                                                Dim moveZ As Double = 0
                                                Dim girderDist As Double = 0
                                                ' Rows are walked in blocks of stepCount, testing
                                                ' only each block's first row: its start end (column
                                                ' 1, or the average of corners 1 to 4) and its other
                                                ' end. Example: stepCount 3 over 6 rows tests rows 1
                                                ' and 4. The nearest end in plan chooses the block
                                                ' and nearSide.
                                                Do While i <= UBound(gX, 1)
                                                    If gX(i, 0) = -1 Then
                                                        moveX = gX(i, 1)
                                                        moveY = gY(i, 1)
                                                        moveZ = gZ(i, 1)
                                                    Else
                                                        moveX = (gX(i, 1) + gX(i, 2) + gX(i, 3) + gX(i, 4)) / 4
                                                        moveY = (gY(i, 1) + gY(i, 2) + gY(i, 3) + gY(i, 4)) / 4
                                                        moveZ = (gZ(i, 1) + gZ(i, 2) + gZ(i, 3) + gZ(i, 4)) / 4
                                                    End If
                                                    girderDist = CoordTool.PointPointDist(centerX, centerY, moveX, moveY)
                                                    If nearDist > girderDist Then
                                                        nearDist = girderDist
                                                        nearStart = i
                                                        nearEnd = i + stepCount - 1
                                                        nearSide = 0
                                                    End If
                                                    If gX(i, 0) = -1 Then
                                                        moveX = gX(i, 2)
                                                        moveY = gY(i, 2)
                                                        moveZ = gZ(i, 2)
                                                    Else
                                                        moveX = (gX(i, 5) + gX(i, 6) + gX(i, 7) + gX(i, 8)) / 4
                                                        moveY = (gY(i, 5) + gY(i, 6) + gY(i, 7) + gY(i, 8)) / 4
                                                        moveZ = (gZ(i, 5) + gZ(i, 6) + gZ(i, 7) + gZ(i, 8)) / 4
                                                    End If
                                                    girderDist = CoordTool.PointPointDist(centerX, centerY, moveX, moveY)
                                                    If nearDist > girderDist Then
                                                        nearDist = girderDist
                                                        nearStart = i
                                                        nearEnd = i + stepCount - 1
                                                        nearSide = 1
                                                    End If
                                                    i += stepCount
                                                Loop
                                                Dim cutPlaneA As Double = 0
                                                Dim cutPlaneB As Double = 0
                                                Dim cutPlaneC As Double = 0
                                                Dim cutPlaneD As Double = 0
                                                Dim a1 As Integer = 0
                                                Dim a2 As Integer = 0
                                                ' Every row of the chosen block is cut by the side's
                                                ' stored plane. If gX has no rows, nearStart stays 0
                                                ' and no member polygon is emitted for this side.
                                                If nearStart > 0 Then
                                                    cutPlaneA = planeA(side)
                                                    cutPlaneB = planeB(side)
                                                    cutPlaneC = planeC(side)
                                                    cutPlaneD = planeD(side)
                                                    For i = nearStart To nearEnd
                                                        If CInt(gX(i, 0)) = -1 Then
                                                            ' For a two-endpoint row, the segment from point 1
                                                            ' to point 2 is intersected with the plane. A return
                                                            ' of -1 leaves the row as it was.
                                                            If CoordTool.CalcCrossLinePlane(
                                                                gX(i, 1), gY(i, 1), gZ(i, 1), gX(i, 2), gY(i, 2), gZ(i, 2),
                                                                cutPlaneA, cutPlaneB, cutPlaneC, cutPlaneD, moveX, moveY, moveZ) <> -1 Then
                                                                If nearSide = 0 Then
                                                                    ' nearSide 0 moves point 1 only when Sigu.S is 1,
                                                                    ' and nearSide 1 moves point 2 only when Sigu.E is
                                                                    ' 1. In every other case the crossing is computed
                                                                    ' and discarded.
                                                                    If FileFormat.GirderGroupHatch.Sigu.S = 1 Then
                                                                        gX(i, 1) = moveX
                                                                        gY(i, 1) = moveY
                                                                        gZ(i, 1) = moveZ
                                                                        If FileFormat.GirderGroupHatch.Sigu.S = 1 Then
                                                                            ' CalcMove3D gets the point now on the plane, the
                                                                            ' direction toward the opposite end and pinGap, and
                                                                            ' its output replaces the point.
                                                                            CoordTool.CalcMove3D(gX(i, 1), gY(i, 1), gZ(i, 1),
                                                                                gX(i, 1), gY(i, 1), gZ(i, 1),
                                                                                gX(i, 2), gY(i, 2), gZ(i, 2),
                                                                                pinGap, moveX, moveY, moveZ)
                                                                            gX(i, 1) = moveX
                                                                            gY(i, 1) = moveY
                                                                            gZ(i, 1) = moveZ
                                                                        End If
                                                                    End If
                                                                ElseIf FileFormat.GirderGroupHatch.Sigu.E = 1 Then
                                                                    gX(i, 2) = moveX
                                                                    gY(i, 2) = moveY
                                                                    gZ(i, 2) = moveZ
                                                                    If FileFormat.GirderGroupHatch.Sigu.E = 1 Then
                                                                        CoordTool.CalcMove3D(gX(i, 2), gY(i, 2), gZ(i, 2),
                                                                            gX(i, 2), gY(i, 2), gZ(i, 2),
                                                                            gX(i, 1), gY(i, 1), gZ(i, 1),
                                                                            pinGap, moveX, moveY, moveZ)
                                                                        gX(i, 2) = moveX
                                                                        gY(i, 2) = moveY
                                                                        gZ(i, 2) = moveZ
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' For box rows, the four edges joining corner j to
                                                            ' corner j + 4 are each cut, and the corner on the
                                                            ' chosen end is moved the same way.
                                                            For j = 1 To 4
                                                                a1 = j
                                                                a2 = j + 4
                                                                If CoordTool.CalcCrossLinePlane(
                                                                    gX(i, a1), gY(i, a1), gZ(i, a1), gX(i, a2), gY(i, a2), gZ(i, a2),
                                                                    cutPlaneA, cutPlaneB, cutPlaneC, cutPlaneD, moveX, moveY, moveZ) <> -1 Then
                                                                    If nearSide = 0 Then
                                                                        If FileFormat.GirderGroupHatch.Sigu.S = 1 Then
                                                                            gX(i, a1) = moveX
                                                                            gY(i, a1) = moveY
                                                                            gZ(i, a1) = moveZ
                                                                            If FileFormat.GirderGroupHatch.Sigu.S = 1 Then
                                                                                CoordTool.CalcMove3D(gX(i, a1), gY(i, a1), gZ(i, a1),
                                                                                    gX(i, a1), gY(i, a1), gZ(i, a1),
                                                                                    gX(i, a2), gY(i, a2), gZ(i, a2),
                                                                                    pinGap, moveX, moveY, moveZ)
                                                                                gX(i, a1) = moveX
                                                                                gY(i, a1) = moveY
                                                                                gZ(i, a1) = moveZ
                                                                            End If
                                                                        End If
                                                                    ElseIf FileFormat.GirderGroupHatch.Sigu.E = 1 Then
                                                                        gX(i, a2) = moveX
                                                                        gY(i, a2) = moveY
                                                                        gZ(i, a2) = moveZ
                                                                        If FileFormat.GirderGroupHatch.Sigu.E = 1 Then
                                                                            CoordTool.CalcMove3D(gX(i, a2), gY(i, a2), gZ(i, a2),
                                                                                gX(i, a2), gY(i, a2), gZ(i, a2),
                                                                                gX(i, a1), gY(i, a1), gZ(i, a1),
                                                                                pinGap, moveX, moveY, moveZ)
                                                                            gX(i, a2) = moveX
                                                                            gY(i, a2) = moveY
                                                                            gZ(i, a2) = moveZ
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                    ' A clone of the member polygon takes the trimmed
                                                    ' rows and is appended after the polygon and joint
                                                    ' results.
                                                    Dim girderPolygon As FileFormat.Polygon3DArrayxStructure =
                                                        Poly3D.AllData.PolygonArray(girderIndex).Clone
                                                    FillPolygonSolids(girderPolygon, gX, gY, gZ)
                                                    resultCount += 1
                                                    result(resultCount) = SetDataClass.SetPolygonData(girderPolygon)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The array is trimmed to the number of stored polygons. Slot 0 is still empty, so
            ' consumers must start at 1.
            ReDim Preserve result(resultCount)
            ' The merge runs whenever the flag is set, even when no polygon was rebuilt and the
            ' array holds only its empty slot.
            Poly3D.MergePolygonsIntoModel(result)
        End If

        Return result
    End Function

End Class
End Namespace
