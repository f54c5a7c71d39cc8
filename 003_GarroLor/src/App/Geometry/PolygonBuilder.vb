' Builds at most one 3D polygon record per grid node where a column meets girders, holding plate
' pieces sliced through the column section at the girders' heights. BuildPolygonArray walks every
' node and loads the upper and lower column data into the shared cur and low fields. It then calls
' CollectGirderSolids, which reads two tool rows from each girder's polygon. StitchColumnJoint
' turns those rows into sorted cut planes through FindCutPlanes and slices the column section with
' CutSectionByPlane and the shape builders. Every helper reads FileFormat.ColumnCoreHatch,
' ColumnCoreSettings, SignPlusGroup, BasePlateSettings and the girder structures as implicit
' input, so callers must assign them first.
Imports GarroLor

Namespace App.Geometry

    ''' <summary>
    ''' All members are Shared and there is no instance state. The eleven fields below carry
    ''' per-node data between BuildPolygonArray, StitchColumnJoint and FindCutPlanes.
    ''' </summary>
    Friend Class PolygonBuilder

        ''' <summary>
        ''' StitchColumnJoint sets this, and both FindCutPlanes and StitchColumnJoint's piece Select
        ''' read it. With 1 the top cut becomes a "T" piece and the bottom cut a "B" piece. With 2
        ''' this is mirrored, and with 0 every piece is "C".
        ''' </summary>
        Private Shared placementMode As Integer
        ''' <summary>
        ''' The cur fields hold the record, settings, section group, base plate and joint data of
        ''' the column above the node. The low fields hold the same data for the column below.
        ''' BuildPolygonArray resets both sets for every node. StitchColumnJoint copies one set onto
        ''' the other when only one column exists.
        ''' </summary>
        Private Shared curHai As FileFormat.CCCHAIxStructure
        Private Shared lowHai As FileFormat.CCCHAIxStructure
        Private Shared curSta As FileFormat.CCCSTAxStructure
        Private Shared lowSta As FileFormat.CCCSTAxStructure
        Private Shared curSign As FileFormat.SCCSIGPxStructure
        Private Shared lowSign As FileFormat.SCCSIGPxStructure
        Private Shared lowBasePlate As FileFormat.BPLSTAxStructure
        Private Shared curBasePlate As FileFormat.BPLSTAxStructure
        Private Shared lowJoint As FileFormat.CJTSTAxStructure
        Private Shared curJoint As FileFormat.CJTSTAxStructure

        ''' <summary>
        ''' Returns the built polygons in a 1-based array, with slot 0 left empty, trimmed to the
        ''' number built. When any exist it also merges them into the model through
        ''' Poly3D.MergePolygonsIntoModel. A node is skipped when it has no usable column, no girder
        ''' tool rows, or no sliced solids.
        ''' </summary>
        Friend Shared Function BuildPolygonArray() As FileFormat.Polygon3DArrayxStructure()

            Dim polygons() As FileFormat.Polygon3DArrayxStructure = Nothing
            ' The buffer grows in steps of 1000. polygons(0) is never filled, so each index equals
            ' the running count.
            Dim capacity As Integer = 1000
            Dim polygonCount As Integer = 0
            ' Nodes run to Nspx + 1, Nspy + 1 and Nspz + 1 on each axis. For example, Nspx = 2,
            ' Nspy = 1 and Nspz = 3 give 3 * 2 * 4 = 24 nodes for the progress gauge.
            Dim cellTotal As Integer = (JobData.Nspx + 1) * (JobData.Nspy + 1) * (JobData.Nspz + 1)
            Dim cellCount As Integer = 0
            Dim pointMax As Integer = 0

            ReDim polygons(capacity)
            For floor As Integer = 1 To JobData.Nspz + 1
                For row As Integer = 1 To JobData.Nspy + 1
                    For col As Integer = 1 To JobData.Nspx + 1

                        cellCount += 1
                        If Poly3D.GaugeEnabled Then
                            ' Percentage of nodes visited so far. With 24 nodes, the 6th node
                            ' reports CInt(6 / 24 * 100) = 25.
                            BasicTool.GaugeProgress.GaugePercent(CInt(cellCount / cellTotal * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.JointPlateIndex))
                        End If

                        ' Both floor indices start at the node's level. From floor 2 up, the lower
                        ' column is looked up one level down: floor 3 gives upper 3 and lower 2.
                        ' At floor 1 both stay 1, so the same grid cell is read twice.
                        Dim upperFloor As Integer = floor
                        Dim lowerFloor As Integer = floor
                        If floor > 1 Then lowerFloor = floor - 1

                        ' An array sized (0, 0) stands for a missing part. StitchColumnJoint and
                        ' the girder test below check UBound(..., 1) = 0 to tell that nothing was
                        ' loaded.
                        Dim girderX(0, 0) As Double, girderY(0, 0) As Double, girderZ(0, 0) As Double
                        Dim upperX(0, 0) As Double, upperY(0, 0) As Double, upperZ(0, 0) As Double
                        Dim lowerX(0, 0) As Double, lowerY(0, 0) As Double, lowerZ(0, 0) As Double
                        Dim maxFlange As Double = 0.0
                        Dim maxWeb As Double = 0.0
                        ' A record number of 0 means no polygon was found for that column. These
                        ' values also decide which column connections are listed.
                        Dim upperRec As Integer = 0
                        Dim lowerRec As Integer = 0
                        Dim connectMode As Integer = 0

                        ' Slot 0 of every Connect list is an empty placeholder and real entries
                        ' start at index 1. The merge into polygon.Connect relies on this layout.
                        Dim connects(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
                        connects(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect

                        ' All ten cur and low structures are reset per node, so data from the
                        ' previous node is not reused by GetColumnOffset, GetPieceCounts or the
                        ' piece builders.
                        curHai = New FileFormat.CCCHAIxStructure()
                        curSta = New FileFormat.CCCSTAxStructure
                        curSign = New FileFormat.SCCSIGPxStructure
                        curBasePlate = New FileFormat.BPLSTAxStructure
                        curJoint = New FileFormat.CJTSTAxStructure

                        lowHai = New FileFormat.CCCHAIxStructure()
                        lowSta = New FileFormat.CCCSTAxStructure
                        lowSign = New FileFormat.SCCSIGPxStructure
                        lowBasePlate = New FileFormat.BPLSTAxStructure
                        lowJoint = New FileFormat.CJTSTAxStructure

                        Dim girderConnects() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
                        Dim level As Integer
                        Dim solidX(,) As Double, solidY(,) As Double, solidZ(,) As Double
                        Dim staRec As Integer
                        Dim polygon As FileFormat.Polygon3DArrayxStructure
                        Dim connectIndex As Integer

                        '上階の柱
                        If upperFloor <= JobData.Nspz AndAlso Poly3D.ColumnLinkGrid(col, row, upperFloor).CCCHaiGID <> 0 AndAlso Poly3D.ColumnLinkGrid(col, row, upperFloor).CCCStaIndex <> 0 Then
                            ' Upper column: only levels up to Nspz can hold one, and both its
                            ' group ID and its settings index must be nonzero. The record is reset
                            ' before the search so that a failed lookup does not keep the previous
                            ' node's column.
                            FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure()
                            ' Linear search of JobData.CChai from index 1 for the first record
                            ' whose GroupId equals the grid's group ID.
                            For idx As Integer = 1 To UBound(JobData.CChai)
                                If JobData.CChai(idx).GroupId = Poly3D.ColumnLinkGrid(col, row, upperFloor).CCCHaiGID Then
                                    FileFormat.ColumnCoreHatch = JobData.CChai(idx)
                                    Exit For
                                End If
                            Next idx
                            ' Settings, section group, joint and base plate data are loaded only
                            ' when the record found has a Fugo. A joint or base plate index of 0
                            ' gives a fresh, empty structure instead of a JobData entry.
                            If FileFormat.ColumnCoreHatch.Fugo <> "" Then
                                FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.ColumnLinkGrid(col, row, upperFloor).CCCStaIndex).Clone()
                                ' The upper column takes its section group from the node's own
                                ' level.
                                FileFormat.SignPlusGroup = Poly3D.SectionGrid(col, row, upperFloor).Clone()
                                If Poly3D.ColumnLinkGrid(col, row, upperFloor).CCJStaIndex > 0 Then
                                    FileFormat.ColumnJointT = JobData.CJTSTA(Poly3D.ColumnLinkGrid(col, row, upperFloor).CCJStaIndex).Clone()
                                Else
                                    FileFormat.ColumnJointT = New FileFormat.CJTSTAxStructure
                                End If
                                If Poly3D.ColumnLinkGrid(col, row, upperFloor).BPltStaIndex > 0 Then
                                    FileFormat.BasePlateSettings = JobData.BPLSTA(Poly3D.ColumnLinkGrid(col, row, upperFloor).BPltStaIndex).Clone()
                                Else
                                    FileFormat.BasePlateSettings = New FileFormat.BPLSTAxStructure
                                End If
                                ' Looks up the column's stored polygon by file name, group ID and
                                ' line ID 3002. A result of 0 means no polygon exists, and the
                                ' column then plays no part.
                                upperRec = FindPolygonRecord("CCCHAI", FileFormat.ColumnCoreHatch.GroupId, 3002)
                                If upperRec <> 0 Then
                                    GetPolygonCoords(upperRec, upperX, upperY, upperZ)
                                    ' connectMode 1 means the upper column drives the joint. Its
                                    ' data is kept in the cur fields, which StitchColumnJoint
                                    ' reads later.
                                    connectMode = 1
                                    curHai = FileFormat.ColumnCoreHatch.Clone()
                                    curSta = FileFormat.ColumnCoreSettings.Clone()
                                    curSign = FileFormat.SignPlusGroup.Clone()
                                    curBasePlate = FileFormat.BasePlateSettings.Clone()
                                    curJoint = FileFormat.ColumnJointT.Clone()
                                End If
                            End If
                        End If

                        '下階の柱
                        If Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCCHaiGID <> 0 AndAlso Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCCStaIndex <> 0 Then
                            ' Lower column, handled like the upper one but stored in the low
                            ' fields. At floor 1, lowerFloor equals upperFloor, so this reads the
                            ' same grid cell as the upper block.
                            FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure()
                            Dim signFloor As Integer
                            For idx As Integer = 1 To UBound(JobData.CChai)
                                If JobData.CChai(idx).GroupId = Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCCHaiGID Then
                                    FileFormat.ColumnCoreHatch = JobData.CChai(idx)
                                    Exit For
                                End If
                            Next idx
                            If FileFormat.ColumnCoreHatch.Fugo <> "" Then
                                FileFormat.ColumnCoreSettings = JobData.CCCSTA(Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCCStaIndex).Clone()
                                ' The lower column's section group comes from one level above it,
                                ' capped at Nspz + 1. For example, floor 3 (lowerFloor 2) reads
                                ' level 3, and floor 1 (lowerFloor 1) reads level 2 when Nspz is
                                ' at least 1.
                                signFloor = lowerFloor
                                If signFloor < JobData.Nspz + 1 Then signFloor += 1
                                FileFormat.SignPlusGroup = Poly3D.SectionGrid(col, row, signFloor).Clone()
                                If Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCJStaIndex > 0 Then
                                    FileFormat.ColumnJointT = JobData.CJTSTA(Poly3D.ColumnLinkGrid(col, row, lowerFloor).CCJStaIndex).Clone()
                                Else
                                    FileFormat.ColumnJointT = New FileFormat.CJTSTAxStructure
                                End If
                                If Poly3D.ColumnLinkGrid(col, row, lowerFloor).BPltStaIndex > 0 Then
                                    FileFormat.BasePlateSettings = JobData.BPLSTA(Poly3D.ColumnLinkGrid(col, row, lowerFloor).BPltStaIndex).Clone()
                                Else
                                    FileFormat.BasePlateSettings = New FileFormat.BPLSTAxStructure
                                End If
                                lowerRec = FindPolygonRecord("CCCHAI", FileFormat.ColumnCoreHatch.GroupId, 3002)
                                If lowerRec <> 0 Then
                                    ' The lower column's coordinates and data go only to the low
                                    ' fields. Upper data already held in the cur fields stays as
                                    ' it is.
                                    GetPolygonCoords(lowerRec, lowerX, lowerY, lowerZ)
                                    lowHai = FileFormat.ColumnCoreHatch.Clone()
                                    lowSta = FileFormat.ColumnCoreSettings.Clone()
                                    lowSign = FileFormat.SignPlusGroup.Clone()
                                    lowBasePlate = FileFormat.BasePlateSettings.Clone()
                                    lowJoint = FileFormat.ColumnJointT.Clone()
                                    ' The lower column takes over with connectMode 2 when no upper
                                    ' column was found. It also takes over at floor 1, where both
                                    ' blocks saw the same column. Otherwise an upper column keeps
                                    ' mode 1.
                                    If upperFloor = lowerFloor Or connectMode = 0 Then connectMode = 2
                                End If
                            End If
                        End If

                        '接続有の時
                        If connectMode <> 0 Then
                            ' In mode 1 the upper column's data becomes the current FileFormat
                            ' state. When a lower column polygon was also found, it is listed as a
                            ' connection.
                            If connectMode = 1 Then
                                ' Continue For moves on to the next col, skipping the rest of this
                                ' node.
                                If curHai Is Nothing Then Continue For
                                FileFormat.ColumnCoreHatch = curHai.Clone()
                                FileFormat.ColumnCoreSettings = curSta.Clone()
                                FileFormat.SignPlusGroup = curSign.Clone()
                                FileFormat.BasePlateSettings = curBasePlate.Clone()
                                FileFormat.ColumnJointT = curJoint.Clone()
                                '接続ブロックレコード登録
                                If lowerRec > 0 Then
                                    ' ReDim Preserve grows connects by one slot and keeps earlier
                                    ' entries. In mode 1 the lower column's polygon is listed with
                                    ' BUI 0.
                                    Dim newIndex As Integer = UBound(connects)
                                    newIndex += 1
                                    ReDim Preserve connects(newIndex)
                                    connects(newIndex) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect With {
                                        .BUI = 0,
                                        .ConnectHaiRec = lowerRec
                                    }
                                End If
                            Else
                                '接続ブロックレコード登録
                                If upperRec > 0 And upperRec <> lowerRec Then
                                    ' In mode 2, an upper column polygon different from the lower
                                    ' one is listed with BUI 1. At floor 1 both lookups return the
                                    ' same record number, so nothing is added.
                                    Dim newIndex As Integer = UBound(connects)
                                    newIndex += 1
                                    ReDim Preserve connects(newIndex)
                                    connects(newIndex) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect With {
                                        .BUI = 1,
                                        .ConnectHaiRec = upperRec
                                    }
                                End If
                                ' From here the lower column's data is the current FileFormat
                                ' state that GetColumnOffset and StitchColumnJoint read.
                                If lowHai Is Nothing Then Continue For
                                FileFormat.ColumnCoreHatch = lowHai.Clone()
                                FileFormat.ColumnCoreSettings = lowSta.Clone()
                                FileFormat.SignPlusGroup = lowSign.Clone()
                                FileFormat.BasePlateSettings = lowBasePlate.Clone()
                                FileFormat.ColumnJointT = lowJoint.Clone()
                            End If

                            ' Fresh girder Connect list with its placeholder slot.
                            ' CollectGirderSolids resets it again and appends one entry per girder
                            ' that yields tool rows.
                            ReDim girderConnects(0)
                            girderConnects(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
                            ' Girders are read at the node's own level in mode 1 and at lowerFloor
                            ' + 1 in mode 2. These match above floor 1, but at floor 1 mode 2
                            ' reads level 2.
                            level = floor
                            If connectMode = 2 Then
                                level = lowerFloor + 1
                            End If
                            ' Fills girderX/Y/Z with two tool rows per usable girder. It also
                            ' returns the largest flange and web thickness among the node's
                            ' girders.
                            CollectGirderSolids(col, row, level, connectMode, girderX, girderY, girderZ, maxFlange, maxWeb, girderConnects)
                            ' With no tool rows, the girder arrays have row bound 0 and the node
                            ' produces nothing.
                            If UBound(girderX, 1) <> 0 Then
                                ReDim solidX(0, 0), solidY(0, 0), solidZ(0, 0)
                                ' Slices the column at each girder height. solidX comes back with
                                ' one row per plate piece, or stays (0, 0) when nothing was cut.
                                StitchColumnJoint(col, row, floor, solidX, solidY, solidZ, upperX, upperY, upperZ, lowerX, lowerY, lowerZ, girderX, girderY, girderZ, maxFlange, maxWeb)
                                If UBound(solidX, 1) <> 0 Then
                                    staRec = 0
                                    ' staRec is the first SCSIGP entry whose Pat matches the
                                    ' current section group's Pat, or 0 when none matches.
                                    For idx As Integer = 1 To UBound(JobData.SCSIGP)
                                        If FileFormat.SignPlusGroup.Pat = JobData.SCSIGP(idx).Pat Then
                                            staRec = idx
                                            Exit For
                                        End If
                                    Next idx
                                    ' HaiRec and GUID come from whichever column is current after
                                    ' StitchColumnJoint, and FgoName comes from its settings.
                                    ' FloorFrom and FloorTo both hold the node level.
                                    polygon = New FileFormat.Polygon3DArrayxStructure With {
                                        .LineID = CadLineID.SiguID,
                                        .HaiFile = "CCCHAI",
                                        .HaiRec = FileFormat.ColumnCoreHatch.GroupId,
                                        .StaFile = "SCSGD",
                                        .StaRec = staRec,
                                        .JointId = 3603,
                                        .FgoName = FileFormat.ColumnCoreSettings.Fugo,
                                        .Buzai1 = 0.0,
                                        .Buzai2 = 0.0,
                                        .GUID = FileFormat.ColumnCoreHatch.GUID,
                                        .ShapeType = 0,
                                        .FloorFrom = floor,
                                        .FloorTo = floor,
                                        .SinSx = 0.0,
                                        .SinSy = 0.0,
                                        .SinSz = 0.0,
                                        .SinEx = 0.0,
                                        .SinEy = 0.0,
                                        .SinEz = 0.0
                                    }
                                    ' SolidNum counts the pieces. Solids is sized one larger so
                                    ' index 0 stays an empty placeholder, matching the 1-based
                                    ' rows of solidX.
                                    polygon.SolidNum = UBound(solidX, 1)
                                    polygon.Solids = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(polygon.SolidNum) {}
                                    polygon.Solids(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
                                    For solidIdx As Integer = 1 To UBound(solidX, 1)
                                        '三角形対応
                                        If solidX(solidIdx, 0) = -1 Then
                                            ' A header of -1 marks a 4-point solid. Four points
                                            ' are allocated while PointNum keeps the -1.
                                            pointMax = 4
                                        Else
                                            pointMax = CInt(solidX(solidIdx, 0))
                                        End If
                                        ' Column 0 of each row carries the solid's header: point
                                        ' count in X, PointFlag in Y, and the PointNot value in Z,
                                        ' nonzero meaning True.
                                        polygon.Solids(solidIdx) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                                            .PointFlag = solidY(solidIdx, 0),
                                            .PointNot = solidZ(solidIdx, 0) <> 0,
                                            .PointNum = CInt(solidX(solidIdx, 0))
                                        }
                                        ' Points(0) is an empty placeholder, and coordinates
                                        ' occupy indices 1 to pointMax.
                                        polygon.Solids(solidIdx).Points = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(pointMax) {}
                                        For pointIdx As Integer = 0 To pointMax
                                            If pointIdx = 0 Then
                                                polygon.Solids(solidIdx).Points(pointIdx) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                                            Else
                                                polygon.Solids(solidIdx).Points(pointIdx) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                                                    .x = solidX(solidIdx, pointIdx),
                                                    .y = solidY(solidIdx, pointIdx),
                                                    .z = solidZ(solidIdx, pointIdx)
                                                }
                                            End If
                                        Next pointIdx
                                    Next solidIdx
                                    ' Sized to hold the real entries of both lists, with index 0
                                    ' unused. For example, one column connection (UBound 1) and
                                    ' two girder connections (UBound 2) give Connect(0 To 3).
                                    ' Column entries are filled first, then girder entries.
                                    polygon.Connect = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(UBound(connects) + UBound(girderConnects)) {}
                                    connectIndex = 0
                                    If UBound(connects) > 0 Then
                                        For idx As Integer = 1 To UBound(connects)
                                            connectIndex += 1
                                            polygon.Connect(connectIndex) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect With {
                                                .BUI = connects(idx).BUI,
                                                .ConnectHaiRec = connects(idx).ConnectHaiRec
                                            }
                                        Next idx
                                    End If
                                    If UBound(girderConnects) > 0 Then
                                        For idx As Integer = 1 To UBound(girderConnects)
                                            connectIndex += 1
                                            polygon.Connect(connectIndex) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect With {
                                                .BUI = girderConnects(idx).BUI,
                                                .ConnectHaiRec = girderConnects(idx).ConnectHaiRec
                                            }
                                        Next idx
                                    End If
                                    ' Only polygons with at least one solid are stored. The 1001st
                                    ' polygon raises capacity to 2000, and ReDim Preserve keeps
                                    ' the earlier entries.
                                    If polygon.SolidNum > 0 Then
                                        polygonCount += 1 '配列追加
                                        If polygonCount > capacity Then
                                            capacity += 1000
                                            ReDim Preserve polygons(capacity)
                                        End If
                                        polygons(polygonCount) = polygon.Clone()
                                    End If
                                End If
                            End If
                        End If
                    Next col
                Next row
            Next floor

            ' Trims the array to the count built. When nothing was built, only the empty slot 0
            ' remains.
            ReDim Preserve polygons(polygonCount)
            If polygonCount > 0 Then
                ' Polygons are merged into the model only when at least one was built.
                Poly3D.MergePolygonsIntoModel(polygons)
            End If
            ' Sets the gauge to 100 regardless of the last node's percentage.
            If Poly3D.GaugeEnabled Then
                BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.JointPlateIndex))
            End If

            Return polygons

        End Function

        ''' <summary>
        ''' For each girder listed at a node, looks up the girder's record and polygon and works out
        ''' which column side it meets. It shortens the girder's joint lengths by the column
        ''' half-size on that side, then lets AddToolInfo append two tool rows. Outputs are the tool
        ''' rows, the largest flange and web values, and one connect entry per girder that added
        ''' rows. It reads FileFormat.ColumnCoreSettings and ColumnCoreHatch, so the caller loads
        ''' the driving column first. Returns 1 at the end and 0 on an early exit.
        ''' </summary>
        Private Shared Function CollectGirderSolids(ByVal col As Integer, ByVal row As Integer, ByVal floor As Integer, ByVal mode As Integer,
                                                    ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                                    ByRef maxFlange As Double, ByRef maxWeb As Double,
                                                    ByRef connects() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect) As Integer

            Dim result As Integer = 0
            Dim toolCount As Integer = 0
            Dim rowMax As Integer = 0
            If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo IsNot Nothing Then
                ' Each girder adds at most two rows, so the buffer holds twice the number of
                ' girder slots and never fewer than 8. For example, four girders (Length 5) need 8
                ' rows, and six girders need 12.
                rowMax = (Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo.Length - 1) * 2
            End If
            If rowMax < 8 Then rowMax = 8
            Dim toolX(rowMax, 8) As Double, toolY(rowMax, 8) As Double, toolZ(rowMax, 8) As Double
            ' connects is reset before the early returns, so a node without girders returns a list
            ' holding only the placeholder.
            ReDim connects(0)
            connects(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            Dim partX(,) As Double, partY(,) As Double, partZ(,) As Double
            ' Offsets that differ by less than 0.001 count as equal when deciding whether a girder
            ' with the same node at both ends runs along X or Y.
            Dim tolerance As Double = 0.001
            ' The flange and web maxima restart at zero for each node.
            maxFlange = 0.0
            maxWeb = 0.0
            ' Early returns leave outX/Y/Z as passed in. BuildPolygonArray has sized them (0, 0),
            ' so the node is skipped.
            If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo Is Nothing Then Return result
            If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo.Length - 1 <= 0 Then Return result

            Dim recIndex As Integer = 0
            Dim flange As Double, web As Double
            ' GirderInfo is read from index 1, and slot 0 is not visited.
            For girderIdx As Integer = 1 To Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo.Length - 1
                If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx) IsNot Nothing Then
                    '桁用ハイファイル情報取得
                    FileFormat.GirderGroupHatch = New FileFormat.GGGHAIxStructure()
                    For idx As Integer = 1 To UBound(JobData.GGhai)
                        If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).GGGHaiGID = JobData.GGhai(idx).GroupId Then
                            FileFormat.GirderGroupHatch = JobData.GGhai(idx).Clone()
                            Exit For
                        End If
                    Next idx
                    If FileFormat.GirderGroupHatch.Fugo <> "" Then
                        Dim side As Integer = 0
                        Dim startX As Integer = 0
                        Dim startY As Integer = 0
                        Dim startZ As Integer = 0
                        Dim endX As Integer = 0
                        Dim endY As Integer = 0
                        Dim endZ As Integer = 0
                        Dim startNode As FileFormat.KEINODExStructure = JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID)
                        Dim nameA As String = ""
                        Dim nameB As String = ""
                        Dim nameC As String = ""
                        ' Node positions come back as integer grid coordinates, which the equality
                        ' tests below compare exactly.
                        CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, nameA, nameB, nameC)
                        Dim endNode As FileFormat.KEINODExStructure = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID)
                        nameC = ""
                        nameB = ""
                        nameA = ""
                        CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, nameC, nameB, nameA)
                        '三次元方向フラグ
                        Dim direction As Integer = 0
                        Dim sign As Integer = 0

                        ' Same node at both ends: the girder is placed by its offsets alone. Equal
                        ' X offsets make it run along Y, on side 3 when EY is negative and side 4
                        ' otherwise. Equal Y offsets give side 1 or 2 by the sign of EX, and this
                        ' second test wins when both hold. For example, SX = EX = 0, SY = 0, EY =
                        ' -500 gives direction 1, side 3, sign -1.
                        If FileFormat.GirderGroupHatch.SNodeID = FileFormat.GirderGroupHatch.ENodeID Then
                            If Math.Abs(FileFormat.GirderGroupHatch.OffsetRC.SX - FileFormat.GirderGroupHatch.OffsetRC.EX) < tolerance Then
                                direction = 1
                                If FileFormat.GirderGroupHatch.OffsetRC.EY < 0 Then
                                    side = 3
                                    sign = -1
                                Else
                                    side = 4
                                    sign = 1
                                End If
                            End If
                            If Math.Abs(FileFormat.GirderGroupHatch.OffsetRC.SY - FileFormat.GirderGroupHatch.OffsetRC.EY) < tolerance Then
                                direction = 0
                                If FileFormat.GirderGroupHatch.OffsetRC.EX < 0 Then
                                    side = 1
                                    sign = -1
                                Else
                                    side = 2
                                    sign = 1
                                End If
                            End If
                            ' Neither offset pair matched within tolerance, so the plan line
                            ' through both offset node positions decides. Horizontal(45) being
                            ' true selects sides 1 and 2; otherwise sides 3 and 4 are used.
                            If side = 0 Then
                                Dim line As New CoordTool.Line3D
                                line.sx = JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).PosiX + FileFormat.GirderGroupHatch.OffsetRC.SX
                                line.sy = JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).PosiY + FileFormat.GirderGroupHatch.OffsetRC.SY
                                line.sz = 0.0
                                line.ex = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).PosiX + FileFormat.GirderGroupHatch.OffsetRC.EX
                                line.ey = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).PosiY + FileFormat.GirderGroupHatch.OffsetRC.EY
                                line.ez = 0.0
                                If line.Horizontal(45) Then
                                    direction = 0
                                    If FileFormat.GirderGroupHatch.OffsetRC.EX < 0 Then
                                        side = 1
                                        sign = -1
                                    Else
                                        side = 2
                                        sign = 1
                                    End If
                                Else
                                    direction = 1
                                    If FileFormat.GirderGroupHatch.OffsetRC.EY < 0 Then
                                        side = 3
                                        sign = -1
                                    Else
                                        side = 4
                                        sign = 1
                                    End If
                                End If
                            End If
                        ElseIf Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).SE = 2 Then
                            If startY = endY Then
                                direction = 0
                                side = 1
                            ElseIf startX = endX Then
                                direction = 1
                                side = 3
                            End If
                        ElseIf Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).SE = 1 Then
                            If startY = endY Then
                                direction = 0
                                side = 2
                            ElseIf startX = endX Then
                                direction = 1
                                side = 4
                            End If
                        End If

                        ' Still no side, for example when the grid positions differ in both X and
                        ' Y. The plan line then sets direction and SE picks the side. A SE other
                        ' than 1 or 2 leaves side 0, for which GetColumnOffset writes no offset.
                        If side = 0 Then
                            Dim line As New CoordTool.Line3D
                            line.sx = JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).PosiX + FileFormat.GirderGroupHatch.OffsetRC.SX
                            line.sy = JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).PosiY + FileFormat.GirderGroupHatch.OffsetRC.SY
                            line.sz = 0.0
                            line.ex = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).PosiX + FileFormat.GirderGroupHatch.OffsetRC.EX
                            line.ey = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).PosiY + FileFormat.GirderGroupHatch.OffsetRC.EY
                            line.ez = 0.0
                            If line.Horizontal(45) Then
                                direction = 0
                            Else
                                direction = 1
                            End If
                            If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).SE = 2 Then
                                If direction = 0 Then
                                    side = 1
                                Else
                                    side = 3
                                End If
                            ElseIf Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).SE = 1 Then
                                If direction = 0 Then
                                    side = 2
                                Else
                                    side = 4
                                End If
                            End If
                        End If

                        Dim offsetStart As Double, offsetEnd As Double
                        ' Kind 0 reads the girder settings from GGGSTA, and other kinds read from
                        ' CGGSTA. flange and web start as the LShape TF and TW values.
                        If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).Kind = 0 Then
                            FileFormat.GirderGroupSettings = JobData.GGGSTA(Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).GGGStaIndex).Clone()
                            flange = FileFormat.GirderGroupSettings.LShape.TF
                            web = FileFormat.GirderGroupSettings.LShape.TW
                            ' For TypeS "O", the RShape TF and TW values replace the LShape ones
                            ' when a neighbouring girder passes the test below. The neighbour sits
                            ' one grid step before the start for SE = 1 and one step after the end
                            ' otherwise. For example, an X-running girder with SE = 1 and startX =
                            ' 3 checks nearX = 2.
                            If FileFormat.GirderGroupSettings.TypeS = "O" Then
                                Dim nearX As Integer = 0
                                Dim nearY As Integer = 0
                                Dim checkNear As Boolean = False
                                If Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).SE = 1 Then
                                    If startX = endX Then
                                        nearX = startX
                                        nearY = startY - 1
                                        ' A neighbour position at 0 or below is not checked, so
                                        ' the LShape values stay.
                                        If nearY > 0 Then
                                            checkNear = True
                                        Else
                                            flange = FileFormat.GirderGroupSettings.LShape.TF
                                            web = FileFormat.GirderGroupSettings.LShape.TW
                                        End If
                                    ElseIf startY = endY Then
                                        nearY = startY
                                        nearX = startX - 1
                                        If nearX <= 0 Then
                                            flange = FileFormat.GirderGroupSettings.LShape.TF
                                            web = FileFormat.GirderGroupSettings.LShape.TW
                                        Else
                                            checkNear = True
                                        End If
                                    End If
                                Else
                                    If startX = endX Then
                                        nearX = startX
                                        nearY = endY + 1
                                        ' On the far end, the neighbour must lie below Nspy + 1
                                        ' (or Nspx + 1 for X-running girders) to be checked.
                                        If nearY < JobData.Nspy + 1 Then
                                            checkNear = True
                                        Else
                                            flange = FileFormat.GirderGroupSettings.LShape.TF
                                            web = FileFormat.GirderGroupSettings.LShape.TW
                                        End If
                                    ElseIf startY = endY Then
                                        nearY = startY
                                        nearX = endX + 1
                                        If nearX >= JobData.Nspx + 1 Then
                                            flange = FileFormat.GirderGroupSettings.LShape.TF
                                            web = FileFormat.GirderGroupSettings.LShape.TW
                                        Else
                                            checkNear = True
                                        End If
                                    End If
                                End If
                                '近接する桁がある場合
                                If checkNear Then
                                    ' The neighbour counts only if the grid holds a GGGHAI girder
                                    ' there. Then any GGGSTA entry with StageNumber other than 1,
                                    ' the neighbour's Fugo, and BlockNumber <= floor <=
                                    ' SegmentNumber switches to the RShape values.
                                    If Poly3D.GirderGrid(nearX, nearY, floor, direction) IsNot Nothing AndAlso Poly3D.GirderGrid(nearX, nearY, floor, direction).HaiFile = "GGGHAI" Then
                                        For staIdx As Integer = 1 To UBound(JobData.GGGSTA)
                                            If JobData.GGGSTA(staIdx).StageNumber <> 1 AndAlso JobData.GGGSTA(staIdx).Fugo = JobData.GGhai(Poly3D.GirderGrid(nearX, nearY, floor, direction).HaiIndex).Fugo AndAlso (JobData.GGGSTA(staIdx).BlockNumber <= floor And floor <= JobData.GGGSTA(staIdx).SegmentNumber) Then
                                                flange = FileFormat.GirderGroupSettings.RShape.TF
                                                web = FileFormat.GirderGroupSettings.RShape.TW
                                                Exit For
                                            End If
                                        Next staIdx
                                    End If
                                End If
                            End If
                        Else
                            FileFormat.GirderGroupSettings = JobData.CGGSTA(Poly3D.ColumnLinkGrid(col, row, floor).GirderInfo(girderIdx).GGGStaIndex).Clone()
                            flange = FileFormat.GirderGroupSettings.LShape.TF
                            web = FileFormat.GirderGroupSettings.LShape.TW
                        End If

                        ' Maxima over all girders at the node. For example, flanges 12 and 16 give
                        ' maxFlange 16, which StitchColumnJoint turns into the plate thickness.
                        If maxFlange < flange Then maxFlange = flange
                        If maxWeb < web Then maxWeb = web

                        ReDim partX(0, 0), partY(0, 0), partZ(0, 0)
                        ' Girder polygons are found with line ID 3102. A girder without one adds
                        ' no tool rows and no connection, but its thickness has already counted
                        ' toward the maxima.
                        recIndex = FindPolygonRecord("GGGHAI", FileFormat.GirderGroupHatch.GroupId, 3102)
                        If recIndex <> 0 Then
                            ' Loads the girder polygon in the row layout GetPolygonCoords
                            ' produces. partX(1, 0) then gives AddToolInfo the first solid's point
                            ' count.
                            GetPolygonCoords(recIndex, partX, partY, partZ)
                            offsetStart = 0.0
                            offsetEnd = 0.0
                            ' GetColumnOffset sets offsetStart only for sides 2 and 4, and
                            ' offsetEnd only for sides 1 and 3. The other value therefore stays 0.
                            GetColumnOffset(side, mode, offsetStart, offsetEnd)
                            ' Joint lengths are shortened by the column half-size on the girder's
                            ' side. For example, SL = 300 with offsetStart = 250 leaves 50.
                            ' Lengths of 0 or less are left unchanged.
                            If FileFormat.GirderGroupHatch.Joint.SL > 0 Then
                                FileFormat.GirderGroupHatch.Joint.SL = FileFormat.GirderGroupHatch.Joint.SL - offsetStart
                            End If
                            If FileFormat.GirderGroupHatch.Joint.EL > 0 Then
                                FileFormat.GirderGroupHatch.Joint.EL = FileFormat.GirderGroupHatch.Joint.EL - offsetEnd
                            End If
                            ' DeLengS is shortened by the start offset when sign is positive. It
                            ' is shortened by the end offset when sign is negative or DeLengS
                            ' itself is negative; VB And binds tighter than Or here. These changes
                            ' go into the shared GirderGroupHatch, which AddToolInfo reads next.
                            If FileFormat.GirderGroupHatch.DeLengS > 0 And sign > 0 Then
                                FileFormat.GirderGroupHatch.DeLengS = FileFormat.GirderGroupHatch.DeLengS - offsetStart
                            End If
                            If FileFormat.GirderGroupHatch.DeLengS > 0 And sign < 0 Or FileFormat.GirderGroupHatch.DeLengS < 0 Then
                                FileFormat.GirderGroupHatch.DeLengS = FileFormat.GirderGroupHatch.DeLengS - offsetEnd
                            End If
                            ' A return of 1 means two tool rows were appended. The girder's
                            ' polygon is then listed with BUI 1 in mode 2 and BUI 2 otherwise.
                            If AddToolInfo(side, partX, partY, partZ, toolCount, toolX, toolY, toolZ, sign, recIndex) = 1 Then
                                Dim newIndex As Integer = UBound(connects)
                                newIndex += 1
                                ReDim Preserve connects(newIndex)
                                connects(newIndex) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect With {
                                    .BUI = CInt(IIf(mode = 2, 1, 2)),
                                    .ConnectHaiRec = recIndex
                                }
                            End If
                        End If
                    End If
                End If
            Next girderIdx

            ' Copies rows 0 to toolCount into arrays sized exactly. For example, two girders with
            ' rows give outX(4, 8). With no rows appended this is (0, 8), whose row bound 0 makes
            ' the caller skip the node.
            ReDim outX(toolCount, 8), outY(toolCount, 8), outZ(toolCount, 8)
            For rowIdx As Integer = 0 To toolCount
                For colIdx As Integer = 0 To 8
                    outX(rowIdx, colIdx) = toolX(rowIdx, colIdx)
                    outY(rowIdx, colIdx) = toolY(rowIdx, colIdx)
                    outZ(rowIdx, colIdx) = toolZ(rowIdx, colIdx)
                Next colIdx
            Next rowIdx
            toolX = Nothing
            toolY = Nothing
            toolZ = Nothing

            ' Returns 1 whether or not any rows were added. BuildPolygonArray tests the row bound
            ' of the output instead of this value.
            result = 1
            Return result

        End Function

        '柱断面のオフセット取得
        Private Shared Function GetColumnOffset(ByVal side As Integer, ByVal mode As Integer, ByRef startOffset As Double, ByRef endOffset As Double) As Integer

            ' Computes the column's half-extents toward minus and plus X and Y, adding the column
            ' offset for patterns "H", "B" and "P". It then hands back one of them: side 2 gives
            ' plusX and side 4 gives plusY in startOffset; side 1 gives minusX and side 3 gives
            ' minusY in endOffset. Mode 2 reads the T-prefixed pattern, shapes and offsets, and
            ' other modes read the B-prefixed ones. Always returns 0.
            Dim result As Integer = 0
            Dim pattern As String = ""
            Dim xShape As New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
            Dim yShape As New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
            Dim offX As Double = 0.0
            Dim offY As Double = 0.0
            Dim axis As String = ""

            If mode = 2 Then
                pattern = FileFormat.ColumnCoreSettings.TPat
                xShape = FileFormat.ColumnCoreSettings.TXShape
                yShape = FileFormat.ColumnCoreSettings.TYShape
                offX = FileFormat.ColumnCoreHatch.OffsetRC.TX
                offY = FileFormat.ColumnCoreHatch.OffsetRC.TY
            Else
                pattern = FileFormat.ColumnCoreSettings.BPat
                xShape = FileFormat.ColumnCoreSettings.BXShape
                yShape = FileFormat.ColumnCoreSettings.BYShape
                offX = FileFormat.ColumnCoreHatch.OffsetRC.BX
                offY = FileFormat.ColumnCoreHatch.OffsetRC.BY
            End If
            ' The X shape is used when its KEI is set, otherwise the Y shape. With neither set,
            ' axis stays empty and no shape size enters the "H", "B" or "P" extents.
            If xShape.KEI <> "" Then
                axis = "X"
            ElseIf yShape.KEI <> "" Then
                axis = "Y"
            End If

            Dim plusY As Double = 0.0
            Dim minusY As Double = 0.0
            Dim minusX As Double = 0.0
            Dim plusX As Double = 0.0

            Select Case pattern
                Case "H" '長方形(正方形)
                    Select Case axis
                        Case "X"
                            ' Half of HH along the shape's axis and half of BB across it, shifted
                            ' by the offset. For example, HH = 600 and offX = 50 give minusX = 250
                            ' and plusX = 350.
                            minusX = xShape.HH / 2 - offX
                            plusX = xShape.HH / 2 + offX
                            plusY = xShape.BB / 2 + offY
                            minusY = xShape.BB / 2 - offY
                        Case "Y"
                            minusY = yShape.HH / 2 - offY
                            plusY = yShape.HH / 2 + offY
                            minusX = yShape.BB / 2 - offX
                            plusX = yShape.BB / 2 + offX
                    End Select

                ' Along X the long size is HH and the short size BB; along Y it is the reverse.
                ' The long size always spans X. For example, an X shape with HH = 800, BB = 400
                ' and no offset gives 400 on both X sides and 200 on both Y sides.
                Case "B", "P" '半楕円形、楕円
                    Dim longSize As Double = 0.0
                    Dim shortSize As Double = 0.0
                    Select Case axis
                        Case "X"
                            shortSize = xShape.BB
                            longSize = xShape.HH
                        Case "Y"
                            longSize = yShape.BB
                            shortSize = yShape.HH
                    End Select
                    minusX = longSize / 2.0 - offX
                    plusX = longSize / 2.0 + offX
                    minusY = shortSize / 2.0 - offY
                    plusY = shortSize / 2.0 + offY

                ' For "T" the extents ignore the offset. When the Y shape's KEI is in the list,
                ' its values overwrite what the X shape set.
                Case "T" '台形
                    Select Case xShape.KEI
                        Case "H", "BH", "HY", "SH"
                            minusX = xShape.HH / 2.0
                            plusX = xShape.HH / 2.0
                            plusY = xShape.BB / 2.0
                            minusY = xShape.BB / 2.0
                    End Select
                    Select Case yShape.KEI
                        Case "H", "BH", "HY", "SH"
                            minusX = yShape.HH / 2.0
                            plusX = yShape.HH / 2.0
                            plusY = yShape.BB / 2.0
                            minusY = yShape.BB / 2.0
                    End Select

                ' For "C" each extent is the larger half-size of the two shapes. For example, X
                ' shape HH 600, BB 400 and Y shape HH 500, BB 700 give minusX = plusX = max(300,
                ' 350) = 350, and plusY = minusY = max(200, 250) = 250.
                Case "C" 'キャップ型
                    Dim xHeight1 As Double = xShape.HH / 2.0
                    Dim xHeight2 As Double = xShape.HH / 2.0
                    Dim xWidth1 As Double = xShape.BB / 2.0
                    Dim xWidth2 As Double = xShape.BB / 2.0
                    Dim yHeight1 As Double = yShape.HH / 2.0
                    Dim yHeight2 As Double = yShape.HH / 2.0
                    Dim yWidth1 As Double = yShape.BB / 2.0
                    Dim yWidth2 As Double = yShape.BB / 2.0
                    If xHeight1 > yWidth1 Then
                        minusX = xHeight1
                    Else
                        minusX = yWidth1
                    End If
                    If xHeight2 > yWidth2 Then
                        plusX = xHeight2
                    Else
                        plusX = yWidth2
                    End If
                    If xWidth1 > yHeight2 Then
                        plusY = xWidth1
                    Else
                        plusY = yHeight2
                    End If
                    If xWidth2 > yHeight1 Then
                        minusY = xWidth2
                    Else
                        minusY = yHeight1
                    End If
            End Select

            ' Only one output is written per call, so the caller clears both first. Side 0 writes
            ' neither.
            Select Case side
                Case 2, 4
                    If side = 2 Then
                        startOffset = plusX
                    Else
                        startOffset = plusY
                    End If
                Case 1, 3
                    If side = 1 Then
                        endOffset = minusX
                    Else
                        endOffset = minusY
                    End If
            End Select

            Return result

        End Function

        ''' <summary>
        ''' Chooses which two consecutive solids of a girder polygon serve as its tool rows at this
        ''' column and appends them to toolX/Y/Z, returning 1. Otherwise it returns 0 and appends
        ''' nothing. It reads and changes the shared GirderGroupHatch joint fields and
        ''' GirderGroupSettings lengths. DeLengS and sign are used to drop girders whose end does
        ''' not face this side. Column 0 of each row holds the point count in X and the side in Y,
        ''' which FindCutPlanes reads back.
        ''' </summary>
        Private Shared Function AddToolInfo(ByVal side As Integer, ByVal partX(,) As Double, ByVal partY(,) As Double, ByVal partZ(,) As Double,
                                           ByRef toolCount As Integer, ByRef toolX(,) As Double, ByRef toolY(,) As Double, ByRef toolZ(,) As Double,
                                           ByVal sign As Integer, ByVal recIndex As Integer) As Integer

            Dim result As Integer = 0

            ' For a positive DeLengS, only the side matching sign is kept: sign -1 drops sides 2
            ' and 4, and sign 1 drops sides 1 and 3. For example, DeLengS = 200, sign = -1, side =
            ' 2 returns 0. On the kept end, LeftLengthS and SL, or RightLengthS and EL, are
            ' cleared.
            If FileFormat.GirderGroupHatch.DeLengS > 0 Then
                If sign < 0 And (side = 2 Or side = 4) Then Return result
                If sign > 0 And (side = 1 Or side = 3) Then Return result
                If sign < 0 Then
                    FileFormat.GirderGroupSettings.LeftLengthS = 0.0
                    FileFormat.GirderGroupHatch.Joint.SL = 0.0
                End If
                If sign > 0 Then
                    FileFormat.GirderGroupSettings.RightLengthS = 0.0
                    FileFormat.GirderGroupHatch.Joint.EL = 0.0
                End If
            ElseIf FileFormat.GirderGroupHatch.DeLengS < 0 Then
                If side = 2 Or side = 4 Then Return result
                FileFormat.GirderGroupSettings.LeftLengthS = 0.0
                FileFormat.GirderGroupHatch.Joint.SL = 0.0
            End If

            '１節点目の切り取りを行う時(適用節点)
            If FileFormat.GirderGroupSettings.LeftLengthS = 0 And FileFormat.GirderGroupHatch.Joint.SF = 1 Then
                ' A zero cut length with the joint flag SF set to 1 takes the joint length SL
                ' instead; EF and EL work the same way for the right length below.
                FileFormat.GirderGroupSettings.LeftLengthS = FileFormat.GirderGroupHatch.Joint.SL
            End If
            '２節点目の切り取りを行う時(適用節点)
            If FileFormat.GirderGroupSettings.RightLengthS = 0 And FileFormat.GirderGroupHatch.Joint.EF = 1 Then
                FileFormat.GirderGroupSettings.RightLengthS = FileFormat.GirderGroupHatch.Joint.EL
            End If

            ' lastIndex counts rows in steps of 3 starting from 1. startIndex and endIndex record
            ' where the start and end counts stop, and staying at 1 means nothing was counted. For
            ' example, SF = 1, SL = 150, LeftLengthS = 100, EF = 0, DeLengS = 0 and RightLengthS =
            ' 80 give lastIndex 4, then 7 with startIndex 7, then endIndex 10.
            Dim lastIndex As Integer = 1
            Dim endIndex As Integer = lastIndex
            Dim startIndex As Integer = lastIndex
            ' When a girder's DeLengS is shorter than the cut length on its end, the start joint
            ' flag and length are cleared and no rows are counted.
            If FileFormat.GirderGroupHatch.DeLengS > 0 And sign > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.LeftLengthS Then
                FileFormat.GirderGroupHatch.Joint.SF = 0
                FileFormat.GirderGroupHatch.Joint.SL = 0.0
            ElseIf (FileFormat.GirderGroupHatch.DeLengS > 0 And sign < 0 Or FileFormat.GirderGroupHatch.DeLengS < 0) And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.RightLengthS Then
                FileFormat.GirderGroupHatch.Joint.SF = 0
                FileFormat.GirderGroupHatch.Joint.SL = 0.0
            Else
                ' Otherwise, a joint length longer than the cut length counts 3 rows on that end.
                ' For DeLengS 0, any nonzero cut length counts 3 more. For a nonzero DeLengS, a
                ' cut length shorter than DeLengS counts 3 more.
                If FileFormat.GirderGroupHatch.Joint.SF = 1 And FileFormat.GirderGroupHatch.Joint.SL > 0 And FileFormat.GirderGroupHatch.Joint.SL > FileFormat.GirderGroupSettings.LeftLengthS Then
                    lastIndex += 3
                    startIndex = lastIndex
                End If
                If FileFormat.GirderGroupHatch.Joint.EF = 1 And FileFormat.GirderGroupHatch.Joint.EL > 0 And FileFormat.GirderGroupHatch.Joint.EL > FileFormat.GirderGroupSettings.RightLengthS Then
                    lastIndex += 3
                    endIndex = lastIndex
                End If
                If FileFormat.GirderGroupHatch.DeLengS = 0 Then
                    If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                        lastIndex += 3
                        startIndex = lastIndex
                    End If
                    If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                        lastIndex += 3
                        endIndex = lastIndex
                    End If
                Else
                    If FileFormat.GirderGroupHatch.DeLengS > 0 And sign > 0 And FileFormat.GirderGroupSettings.LeftLengthS > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) > FileFormat.GirderGroupSettings.LeftLengthS Then
                        lastIndex += 3
                        startIndex = lastIndex
                    End If
                    If (FileFormat.GirderGroupHatch.DeLengS > 0 And sign < 0 Or FileFormat.GirderGroupHatch.DeLengS < 0) And FileFormat.GirderGroupSettings.RightLengthS > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) > FileFormat.GirderGroupSettings.RightLengthS Then
                        lastIndex += 3
                        endIndex = lastIndex
                    End If
                End If
            End If

            ' Scans the girder polygon's PointFlag values. cutIndex ends as the last solid flagged
            ' 2, crossIndex as the first flagged 3, and sideIndex as the first flagged 1; each is
            ' 0 when absent.
            Dim cutIndex As Integer = 0
            Dim crossIndex As Integer = 0
            Dim sideIndex As Integer = 0
            Dim useIndex As Integer
            Dim pointNum As Integer
            For solidIdx As Integer = 1 To Poly3D.AllData.PolygonArray(recIndex).SolidNum
                Dim flag As Double = Poly3D.AllData.PolygonArray(recIndex).Solids(solidIdx).PointFlag
                If flag = 2 Then
                    '削り廻し
                    If cutIndex < solidIdx Then cutIndex = solidIdx
                ElseIf flag = 3 Then
                    '交差
                    If crossIndex = 0 Then crossIndex = solidIdx
                ElseIf flag = 1 AndAlso sideIndex = 0 Then
                    sideIndex = solidIdx
                End If
            Next solidIdx
            ' Resolves the row pair, testing in order. With no counted rows, both are 1. With no
            ' side or cross solids, cross becomes the last flag-2 solid (one less for sides 1 and
            ' 3) and cut becomes 1. With all three present, cut becomes the side solid. With cut
            ' solids but no side solid, cut becomes 1. Otherwise, with no cross solid, cross
            ' becomes 1 and cut becomes the side solid.
            If startIndex = 1 And endIndex = 1 Then
                cutIndex = 1
                crossIndex = 1
            ElseIf sideIndex = 0 And crossIndex = 0 Then
                crossIndex = cutIndex
                cutIndex = 1
                '側面の時
                If side = 1 Or side = 3 Then
                    crossIndex -= 1
                End If
            ElseIf cutIndex > 0 And sideIndex > 0 And crossIndex > 0 Then
                cutIndex = sideIndex
            ElseIf cutIndex > 0 And sideIndex = 0 Then
                cutIndex = 1
            ElseIf crossIndex = 0 Then
                crossIndex = 1
                cutIndex = sideIndex
            End If
            ' For DeLengS 0 the row pair is taken from these flag results. The counted startIndex
            ' and endIndex then matter only to the first test above.
            If FileFormat.GirderGroupHatch.DeLengS = 0 Then
                startIndex = cutIndex
                endIndex = crossIndex
            End If
            useIndex = 0
            ' Sides 1 and 3 take the end row. Sides 2 and 4 take the start row, and so does side
            ' 0.
            If side = 1 Or side = 3 Then
                useIndex = endIndex
            Else
                useIndex = startIndex
            End If
            pointNum = 0
            ' The point count of the polygon's first solid labels both tool rows. A count of 0
            ' appends nothing and returns 0.
            pointNum = CInt(partX(1, 0))
            If pointNum = 0 Then
                Return result
            End If
            ' Appends rows useIndex and useIndex + 1, so toolCount rises by exactly two per
            ' girder. This makes the first row of each pair odd, which FindCutPlanes uses through
            ' the tool row's parity.
            For srcRow As Integer = useIndex To useIndex + 1
                toolCount += 1
                toolX(toolCount, 0) = pointNum
                toolY(toolCount, 0) = side
                For face As Integer = 0 To 1
                    ' Corners are copied only when the girder arrays are not 4 points wide. A
                    ' source row beyond the polygon ends the copy, leaving the appended tool row
                    ' with its header only.
                    If UBound(partX, 2) <> 4 Then
                        If UBound(partX, 1) < srcRow Then Exit For
                        For corner As Integer = 1 To 4
                            Dim srcCol As Integer = corner + 4 * face
                            ' For a girder with positive DeLengS and negative sign, or negative
                            ' DeLengS, the faces swap: tool corners 1 to 4 come from source
                            ' columns 5 to 8 and vice versa.
                            If FileFormat.GirderGroupHatch.DeLengS > 0 And sign < 0 Or FileFormat.GirderGroupHatch.DeLengS < 0 Then
                                Dim otherFace As Integer = CInt(IIf(face = 0, 1, 0))
                                srcCol = corner + 4 * otherFace
                            End If
                            toolX(toolCount, corner + 4 * face) = partX(srcRow, srcCol)
                            toolY(toolCount, corner + 4 * face) = partY(srcRow, srcCol)
                            toolZ(toolCount, corner + 4 * face) = partZ(srcRow, srcCol)
                        Next corner
                    End If
                Next face
            Next srcRow
            result = 1

            Return result

        End Function

        '三次元ポリゴン座標を取得
        Private Shared Function GetPolygonCoords(ByVal recIndex As Integer, ByRef coordX(,) As Double, ByRef coordY(,) As Double, ByRef coordZ(,) As Double) As Integer

            ' Unpacks a PolygonArray record into the parallel X, Y and Z arrays used throughout
            ' this class, one row per solid from row 1. Column 0 holds the header: PointNum in X,
            ' PointFlag in Y, and CDbl(PointNot) in Z, which is -1 for True in VB. Columns 1
            ' onward hold the points. Returns 1.
            Dim result As Integer = 0
            Dim polygon As FileFormat.Polygon3DArrayxStructure = Poly3D.AllData.PolygonArray(recIndex).Clone()
            Dim solidCount As Integer = polygon.SolidNum
            Dim pointMax As Integer = 0
            Dim drawFlag As Integer = polygon.SakuzuFlag
            Dim pointNum As Integer

            ' Width is the largest point count, with -1 counted as 4. For example, solids of 8, -1
            ' and 4 points give 8 point columns.
            For solidIdx As Integer = 1 To solidCount
                pointNum = polygon.Solids(solidIdx).PointNum
                If pointNum = -1 Then pointNum = 4
                If pointMax < pointNum Then pointMax = pointNum
            Next solidIdx
            ReDim coordX(solidCount, pointMax), coordY(solidCount, pointMax), coordZ(solidCount, pointMax)

            ' Row 0 carries only the polygon's SakuzuFlag in X, and its other cells stay 0.
            coordX(0, 0) = drawFlag
            For solidIdx As Integer = 1 To solidCount
                pointMax = polygon.Solids(solidIdx).PointNum
                If pointMax = -1 Then pointMax = 4
                If UBound(coordX, 2) < pointMax Then
                    ReDim Preserve coordX(solidCount, pointMax), coordY(solidCount, pointMax), coordZ(solidCount, pointMax)
                End If
                For pointIdx As Integer = 0 To pointMax
                    If pointIdx = 0 Then
                        coordX(solidIdx, pointIdx) = polygon.Solids(solidIdx).PointNum
                        coordY(solidIdx, pointIdx) = polygon.Solids(solidIdx).PointFlag
                        coordZ(solidIdx, pointIdx) = CDbl(polygon.Solids(solidIdx).PointNot)
                    Else
                        coordX(solidIdx, pointIdx) = polygon.Solids(solidIdx).Points(pointIdx).x
                        coordY(solidIdx, pointIdx) = polygon.Solids(solidIdx).Points(pointIdx).y
                        coordZ(solidIdx, pointIdx) = polygon.Solids(solidIdx).Points(pointIdx).z
                    End If
                Next pointIdx
            Next solidIdx

            result = 1

            Return result

        End Function

        ''' <summary>
        ''' Returns the index of the first model polygon matching file name, record number and line
        ''' ID, searching from 1. Returns 0 when none matches, which every caller treats as not
        ''' found.
        ''' </summary>
        Private Shared Function FindPolygonRecord(ByVal haiFile As String, ByVal haiRec As Integer, ByVal lineId As Integer) As Integer

            Dim result As Integer = 0

            For idx As Integer = 1 To UBound(Poly3D.AllData.PolygonArray)
                If Poly3D.AllData.PolygonArray(idx).HaiFile = haiFile AndAlso Poly3D.AllData.PolygonArray(idx).HaiRec = haiRec AndAlso Poly3D.AllData.PolygonArray(idx).LineID = lineId Then
                    result = idx
                    Exit For
                End If
            Next idx

            Return result

        End Function

        '柱と梁の接合部を作成
        Private Shared Sub StitchColumnJoint(ByVal col As Integer, ByVal row As Integer, ByVal floor As Integer,
                                             ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                             ByVal upperX(,) As Double, ByVal upperY(,) As Double, ByVal upperZ(,) As Double,
                                             ByVal lowerX(,) As Double, ByVal lowerY(,) As Double, ByVal lowerZ(,) As Double,
                                             ByVal girderX(,) As Double, ByVal girderY(,) As Double, ByVal girderZ(,) As Double,
                                             ByVal maxFlange As Double, ByVal maxWeb As Double)

            ' Builds the plate pieces for one node. It takes an end section of the lower column
            ' and finds one cut per distinct girder height. It sizes the buffers with
            ' GetPieceCounts, then slices the column section at each cut through
            ' CutSectionByPlane. It runs only when SFTp is nonzero and at least one column is
            ' present. It fills outX/Y/Z with one row per piece, leaving them (0, 0) when no piece
            ' is expected. When only one column exists, that column's arrays and data stand in for
            ' the other.
            Dim outCount As Integer
            Dim upperSide As Integer
            Dim pieceSide As Integer
            Dim rowIdx As Integer
            Dim colIdx As Integer
            Dim ptCount As Integer
            Dim endX(,) As Double, endY(,) As Double, endZ(,) As Double
            Dim cutX(,) As Double, cutY(,) As Double, cutZ(,) As Double
            Dim cutSide() As Integer
            Dim level As Integer
            Dim cutCount As Integer
            Dim thickness() As Double
            Dim flangeSize As Double
            Dim upperPieces As Integer = 0
            Dim upperPoints As Integer = 0
            Dim lowerPieces As Integer = 0
            Dim lowerPoints As Integer = 0
            Dim pointMax As Integer
            Dim pieceX(,) As Double, pieceY(,) As Double, pieceZ(,) As Double
            Dim pieceCount As Integer
            Dim dirY As Double, dirX As Double
            Dim midX As Double, midY As Double, midZ As Double
            Dim planeA As Double = 0
            Dim planeB As Double = 0
            Dim planeC As Double = 0
            Dim planeD As Double = 0

            If FileFormat.SignPlusGroup.SFTp <> 0 AndAlso Not (UBound(upperX, 1) = 0 And UBound(lowerX, 1) = 0) Then
                ' With both columns present, the lower column's data replaces the upper's in the
                ' cur fields, so every later step uses the lower column.
                If UBound(upperX, 1) > 0 AndAlso UBound(lowerX, 1) > 0 Then
                    curSta = lowSta.Clone()
                    curHai = lowHai.Clone()
                    curJoint = lowJoint.Clone()
                    curBasePlate = lowBasePlate.Clone()
                    curSign = lowSign
                End If
                outCount = 0
                ' Outputs start as (0, 0), the empty result the caller tests for.
                ReDim outX(0, 0), outY(0, 0), outZ(0, 0)
                upperSide = 1
                pieceSide = 0

                '上階の柱が無い時は下階の柱を複写
                If UBound(upperX, 1) = 0 Then
                    ' Only the upper array is missing, so it is rebuilt as a copy of the lower
                    ' one. Its width comes from the first solid's point count, with -1 counted as
                    ' 4. The arrays are passed ByVal, so this ReDim replaces only the local array.
                    rowIdx = UBound(lowerX, 1)
                    colIdx = CInt(lowerX(1, 0))
                    If colIdx = -1 Then colIdx = 4
                    ReDim upperX(rowIdx, colIdx), upperY(rowIdx, colIdx), upperZ(rowIdx, colIdx)
                    For rowIdx = 0 To UBound(lowerX, 1)
                        ptCount = CInt(lowerX(rowIdx, 0))
                        If ptCount = -1 Then ptCount = 4
                        For colIdx = 0 To ptCount
                            upperX(rowIdx, colIdx) = lowerX(rowIdx, colIdx)
                            upperY(rowIdx, colIdx) = lowerY(rowIdx, colIdx)
                            upperZ(rowIdx, colIdx) = lowerZ(rowIdx, colIdx)
                        Next colIdx
                    Next rowIdx
                    ' upperSide drops to pieceSide (0), and the cur fields take the lower column's
                    ' data.
                    upperSide = pieceSide
                    curHai = lowHai.Clone()
                    curSta = lowSta.Clone()
                    curBasePlate = lowBasePlate.Clone()
                    curJoint = lowJoint.Clone()
                    curSign = lowSign.Clone()
                End If

                '下階の柱が無い時は上階の柱を複写
                If UBound(lowerX, 1) = 0 Then
                    ' Only the lower array is missing: it becomes a copy of the upper one,
                    ' pieceSide takes upperSide (1), and the low fields take the upper column's
                    ' data. pieceSide therefore ends as 1 only in this case and as 0 otherwise.
                    rowIdx = UBound(upperX, 1)
                    colIdx = CInt(upperX(1, 0))
                    If colIdx = -1 Then colIdx = 4
                    ReDim lowerX(rowIdx, colIdx), lowerY(rowIdx, colIdx), lowerZ(rowIdx, colIdx)
                    For rowIdx = 0 To UBound(upperX, 1)
                        ptCount = CInt(upperX(rowIdx, 0))
                        If ptCount = -1 Then ptCount = 4
                        For colIdx = 0 To ptCount
                            lowerX(rowIdx, colIdx) = upperX(rowIdx, colIdx)
                            lowerY(rowIdx, colIdx) = upperY(rowIdx, colIdx)
                            lowerZ(rowIdx, colIdx) = upperZ(rowIdx, colIdx)
                        Next colIdx
                    Next rowIdx
                    pieceSide = upperSide
                    lowHai = curHai.Clone()
                    lowSta = curSta.Clone()
                    lowBasePlate = curBasePlate.Clone()
                    lowJoint = curJoint.Clone()
                    lowSign = curSign.Clone()
                End If

                ' Sets the placement order read by FindCutPlanes and by the piece Select below:
                ' the top cut gets a "T" piece and the bottom cut a "B" piece.
                placementMode = 1
                ' Working arrays start empty, and ExtractEndFace and FindCutPlanes resize them.
                ReDim endX(0, 0), endY(0, 0), endZ(0, 0)
                ReDim cutX(0, 0), cutY(0, 0), cutZ(0, 0)
                ReDim cutSide(0)
                ' MergeColumnSections, reached through ExtractEndFace, reads the settings, joint
                ' data and base plate from these shared structures, so they are set to the lower
                ' column first.
                FileFormat.ColumnCoreHatch = lowHai.Clone()
                FileFormat.ColumnCoreSettings = lowSta.Clone()
                FileFormat.ColumnJointT = lowJoint.Clone()
                FileFormat.BasePlateSettings = lowBasePlate.Clone()
                FileFormat.SignPlusGroup = lowSign
                ' Above floor 1 the first merged section row is used as the end face; at floor 1
                ' the last one is.
                level = 0
                If floor > 1 Then
                    level = 0
                Else
                    level = 1
                End If
                ExtractEndFace(lowerX, lowerY, lowerZ, endX, endY, endZ, level)
                ' Produces one cut per distinct girder height, sorted from the top down, each with
                ' two points. cutSide is 1 for a cut taken from an even tool row and 2 for one
                ' taken from an odd row.
                FindCutPlanes(girderX, girderY, girderZ, endX, endY, endZ, cutX, cutY, cutZ, cutSide)
                ' cutCount is the number of distinct girder heights. With a single cut, only the
                ' upper piece count enters the row capacity below.
                cutCount = UBound(cutX, 1)
                ReDim thickness(cutCount)
                flangeSize = 0.0
                ' Every cut gets the same thickness, derived from the thickest flange at the node.
                ' For example, maxFlange 16 gives 22.
                For ptCount = 1 To cutCount
                    flangeSize = maxFlange
                    thickness(ptCount) = GetPieceThickness(flangeSize)
                Next ptCount

                ' GetPieceCounts reads the shared settings and section group, so it is called once
                ' with the cur data loaded and once with the low data. Both calls use pieceSide.
                FileFormat.ColumnCoreHatch = curHai.Clone()
                FileFormat.ColumnCoreSettings = curSta.Clone()
                FileFormat.BasePlateSettings = curBasePlate.Clone()
                FileFormat.SignPlusGroup = curSign.Clone()
                GetPieceCounts(pieceSide, upperPieces, upperPoints)
                FileFormat.ColumnCoreHatch = lowHai.Clone()
                FileFormat.ColumnCoreSettings = lowSta.Clone()
                FileFormat.BasePlateSettings = lowBasePlate.Clone()
                FileFormat.SignPlusGroup = lowSign.Clone()
                GetPieceCounts(pieceSide, lowerPieces, lowerPoints)
                ' Row capacity is the upper count once plus the lower count for each further cut.
                ' For example, pattern "H" with TOSI 0 gives 2 pieces each, so 3 cuts need 2 + 2 *
                ' 2 = 6 rows. The width is the larger point count.
                rowIdx = upperPieces + lowerPieces * (cutCount - 1)
                If rowIdx <> 0 Then
                    If upperPoints > lowerPoints Then
                        pointMax = upperPoints
                    Else
                        pointMax = lowerPoints
                    End If
                    ' Piece buffers are sized once for all cuts. Each builder raises pieceCount
                    ' before writing, so pieces fill rows from 1.
                    ReDim pieceX(rowIdx, pointMax), pieceY(rowIdx, pointMax), pieceZ(rowIdx, pointMax)
                    pieceCount = 0
                    For cut As Integer = 1 To UBound(cutX, 1)
                        ' With the Diaphragm setting on, only the first and last cuts produce
                        ' pieces; otherwise every cut does.
                        If Not JobData.BuildSettings.Kutai.Diaphragm OrElse Not (cut > 1 And cut < UBound(cutX, 1)) Then
                            ' The third plane point is offset from cut point 1 by the swapped
                            ' components of the cut's direction, and all three points share
                            ' cutZ(cut, 1), so the plane is level at that height. For example,
                            ' points (0, 0, 3000) and (100, 0, 3000) give a third point (0, 100,
                            ' 3000).
                            dirY = cutY(cut, 2) - cutY(cut, 1)
                            dirX = cutX(cut, 2) - cutX(cut, 1)
                            midX = cutX(cut, 1) + dirY
                            midY = cutY(cut, 1) + dirX
                            midZ = cutZ(cut, 1)
                            CoordTool.CalcMartinNewell(cutX(cut, 1), cutY(cut, 1), midZ, cutX(cut, 2), cutY(cut, 2), midZ, midX, midY, midZ, planeA, planeB, planeC, planeD)
                            ' The lower column's data is reloaded before each cut, because the
                            ' builders read these shared structures.
                            FileFormat.ColumnCoreHatch = lowHai.Clone()
                            FileFormat.ColumnCoreSettings = lowSta.Clone()
                            FileFormat.BasePlateSettings = lowBasePlate.Clone()
                            FileFormat.SignPlusGroup = lowSign.Clone()
                            ' In mode 1 the top cut is "T" and the bottom cut is "B", and inner
                            ' cuts follow cutSide, where 1 gives "T". Mode 2 mirrors this and mode
                            ' 0 uses "C" everywhere. The part letter sets where the thickness lies
                            ' around the cut height in the builders. The lower arrays are always
                            ' sliced.
                            Select Case placementMode
                                Case 0
                                    CutSectionByPlane("C", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                Case 1
                                    If cut = 1 Then
                                        CutSectionByPlane("T", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    ElseIf cut = UBound(cutX, 1) Then
                                        CutSectionByPlane("B", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    ElseIf cutSide(cut) = 1 Then
                                        CutSectionByPlane("T", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    Else
                                        CutSectionByPlane("B", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    End If
                                Case 2
                                    If cut = 1 Then
                                        CutSectionByPlane("B", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    ElseIf cut = UBound(cutX, 1) Then
                                        CutSectionByPlane("T", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    ElseIf cutSide(cut) = 1 Then
                                        CutSectionByPlane("B", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    Else
                                        CutSectionByPlane("T", pieceSide, thickness(cut), pieceCount, pieceX, pieceY, pieceZ, lowerX, lowerY, lowerZ, planeA, planeB, planeC, planeD)
                                    End If
                            End Select
                        End If
                    Next cut
                    ' Copies the pieces actually built into outputs sized to pieceCount. The ReDim
                    ' uses the width computed above before pointMax is reused as each row's point
                    ' count, with -1 taken as 4.
                    ReDim outX(pieceCount, pointMax), outY(pieceCount, pointMax), outZ(pieceCount, pointMax)
                    For pieceIdx As Integer = 1 To pieceCount
                        outCount += 1
                        pointMax = CInt(pieceX(pieceIdx, 0))
                        If pointMax = -1 Then pointMax = 4
                        For colIdx = 0 To pointMax
                            outX(outCount, colIdx) = pieceX(pieceIdx, colIdx)
                            outY(outCount, colIdx) = pieceY(pieceIdx, colIdx)
                            outZ(outCount, colIdx) = pieceZ(pieceIdx, colIdx)
                        Next colIdx
                    Next pieceIdx
                    endX = Nothing
                    endY = Nothing
                    endZ = Nothing
                    cutX = Nothing
                    cutY = Nothing
                    cutZ = Nothing
                    pieceX = Nothing
                    pieceY = Nothing
                    pieceZ = Nothing
                End If
            End If

        End Sub

        '柱断面を平面で切断してピースを作成
        Private Shared Sub CutSectionByPlane(ByVal part As String, ByVal sideIndex As Integer, ByVal thickness As Double, ByRef solidCount As Integer,
                                             ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                             ByVal secX(,) As Double, ByVal secY(,) As Double, ByVal secZ(,) As Double,
                                             ByVal planeA As Double, ByVal planeB As Double, ByVal planeC As Double, ByVal planeD As Double)

            ' Slices a column section with a plane. For each solid row it intersects the edges
            ' running from front face points 1 to n/2 to back face points n/2 + 1 to n, giving one
            ' outline point per edge in cutX/Y/Z. It then passes the outline to the builder for
            ' the pattern. It does nothing when the first row has no points or thickness is 0.
            ' sideIndex 0 reads TPat and 1 reads BPat.
            Dim sectionCount As Integer = 0
            Dim crossX As Double = 0.0
            Dim crossY As Double = 0.0
            Dim crossZ As Double = 0.0

            If Not (secX(1, 0) = 0 Or thickness = 0) Then
                Dim pattern As String = ""
                Dim rowMax As Integer
                Dim firstPoints As Integer
                Dim halfPoints As Integer
                Dim cutX(,) As Double, cutY(,) As Double, cutZ(,) As Double
                Dim firstRow As Integer, lastRow As Integer, bottomCount As Integer, rowIdx As Integer
                Select Case sideIndex
                    Case 0
                        pattern = FileFormat.ColumnCoreSettings.TPat
                    Case 1
                        pattern = FileFormat.ColumnCoreSettings.BPat
                End Select
                ' Rows per pattern block: "H" 3, "B" 4, "P" 2, "T" 5, "C" 7, the same counts
                ' MergeColumnSections uses.
                Select Case pattern
                    Case "H"
                        sectionCount = 3
                    Case "B"
                        sectionCount = 4
                    Case "P"
                        sectionCount = 2
                    Case "T"
                        sectionCount = 5
                    Case "C"
                        sectionCount = 7
                End Select
                rowMax = UBound(secX, 1)
                ' An 8-point solid gives 4 outline points per row. A -1 (4-point) solid gives a
                ' single point.
                firstPoints = CInt(secX(1, 0))
                If firstPoints = -1 Then
                    halfPoints = 1
                Else
                    halfPoints = CInt(firstPoints / 2)
                End If
                ' One outline row per block row, holding halfPoints points. Column 0 is filled
                ' only for -1 rows.
                ReDim cutX(sectionCount, halfPoints), cutY(sectionCount, halfPoints), cutZ(sectionCount, halfPoints)
                firstRow = 1
                lastRow = sectionCount
                bottomCount = 0
                ' On the B side, a section with more rows than one block is read as starting with
                ' a block sized by TPat, which is skipped. For example, TPat "H" with 6 rows uses
                ' rows 4 to 6.
                If rowMax > sectionCount And sideIndex = 1 Then
                    Select Case FileFormat.ColumnCoreSettings.TPat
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
                    firstRow = bottomCount + 1
                    lastRow = rowMax
                End If
                rowIdx = 0
                ' rowIdx renumbers the chosen source rows from 1 for the builders.
                For srcRow As Integer = firstRow To lastRow
                    rowIdx += 1
                    ' A -1 row keeps its header and crosses only the segment from point 1 to point
                    ' 2.
                    If secX(srcRow, 0) = -1 Then
                        cutX(rowIdx, 0) = secX(srcRow, 0)
                        cutY(rowIdx, 0) = secY(srcRow, 0)
                        If CoordTool.CalcCrossLinePlane(secX(srcRow, 1), secY(srcRow, 1), secZ(srcRow, 1), secX(srcRow, 2), secY(srcRow, 2), secZ(srcRow, 2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                            cutX(rowIdx, 1) = crossX
                            cutY(rowIdx, 1) = crossY
                            cutZ(rowIdx, 1) = crossZ
                        End If
                    Else
                        ' Edge i runs from front point i to back point i + halfPoints. For an
                        ' 8-point box and a level plane, this gives the four corners at the
                        ' plane's height. A miss (-1) leaves that point at 0.
                        For pointIdx As Integer = 1 To CInt(secX(srcRow, 0) / 2)
                            Dim frontPt As Integer = pointIdx
                            Dim backPt As Integer = frontPt + halfPoints
                            If CoordTool.CalcCrossLinePlane(secX(srcRow, frontPt), secY(srcRow, frontPt), secZ(srcRow, frontPt), secX(srcRow, backPt), secY(srcRow, backPt), secZ(srcRow, backPt), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                cutX(rowIdx, pointIdx) = crossX
                                cutY(rowIdx, pointIdx) = crossY
                                cutZ(rowIdx, pointIdx) = crossZ
                            End If
                        Next pointIdx
                    End If
                Next srcRow
                ' Only "T" and "C" also receive sideIndex, because they read shape data for that
                ' end. Other pattern values add no pieces.
                Select Case pattern
                    Case "B"
                        BuildSemiEllipsePieces(part, thickness, solidCount, outX, outY, outZ, cutX, cutY, cutZ)
                    Case "P"
                        BuildEllipsePieces(part, thickness, solidCount, outX, outY, outZ, cutX, cutY, cutZ)
                    Case "H"
                        BuildRectPieces(part, thickness, solidCount, outX, outY, outZ, cutX, cutY, cutZ)
                    Case "T"
                        BuildTrapezoidPieces(part, sideIndex, thickness, solidCount, outX, outY, outZ, cutX, cutY, cutZ)
                    Case "C"
                        BuildCapPieces(part, sideIndex, thickness, solidCount, outX, outY, outZ, cutX, cutY, cutZ)
                End Select
            End If

        End Sub

        '半楕円形
        Private Shared Sub BuildSemiEllipsePieces(ByVal part As String, ByVal thickness As Double, ByRef solidCount As Integer,
                                                  ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                                  ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double)

            ' Builds the "B" pattern piece. Each chosen outline point is written twice: as point
            ' i, offset by frontOffset, and as point i + 4, offset by backOffset. Both offsets are
            ' CalcMove3D distances along the vertical through the point, which makes a plate
            ' between the two offsets. With TOSI 0 and SFTp 1 to 3 it uses points 2 and 3 of row 3
            ' and points 1 and 4 of row 4. With TOSI 1 it uses rows 1 and 2, then moves the
            ' corners by SFE. Other settings add nothing.
            Dim ptX As Double = 0, ptY As Double = 0, ptZ As Double = 0
            Dim shift As Double = 0, frontOffset As Double = 0, backOffset As Double = 0
            Dim first As Integer = 0, second As Integer = 0
            Dim tosi As Integer = FileFormat.SignPlusGroup.TOSI
            Dim sftp As Integer = FileFormat.SignPlusGroup.SFTp
            If tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
            End If
            Dim sec As Integer, pt As Integer, idx As Integer
            ' The part letter places the plate relative to the cut: "T" spans -thickness to 0, "B"
            ' spans 0 to thickness, and "C" puts half on each side.
            Select Case part
                Case "T"
                    frontOffset = -thickness
                    backOffset = 0.0
                Case "C"
                    frontOffset = -thickness / 2.0
                    backOffset = thickness / 2.0
                Case "B"
                    frontOffset = 0.0
                    backOffset = thickness
            End Select
            sec = 0
            pt = 0
            idx = 0
            If tosi = 0 Then
                Select Case sftp
                    Case 1, 2, 3
                        solidCount += 1
                        outX(solidCount, 0) = 8
                        ' The loop covers half of the 8 points set in the header, and the back
                        ' points are filled at idx + 4.
                        For idx = 1 To CInt(outX(solidCount, 0) / 2)
                            Select Case idx
                                Case 1 : sec = 3 : pt = 2
                                Case 2 : sec = 4 : pt = 1
                                Case 3 : sec = 4 : pt = 4
                                Case 4 : sec = 3 : pt = 3
                            End Select
                            ptX = cutX(sec, pt)
                            ptY = cutY(sec, pt)
                            ptZ = cutZ(sec, pt)
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, idx), outY(solidCount, idx), outZ(solidCount, idx))
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, idx + 4), outY(solidCount, idx + 4), outZ(solidCount, idx + 4))
                        Next idx
                End Select
            ElseIf tosi = 1 Then
                Select Case sftp
                    Case 1, 2, 3
                        solidCount += 1
                        outX(solidCount, 0) = 8
                        ' Points 1 and 2 come from row 1 and points 3 and 4 from row 2, each
                        ' keeping its point index.
                        For pt = 1 To CInt(outX(solidCount, 0) / 2)
                            If pt < 3 Then
                                sec = 1
                            Else
                                sec = 2
                            End If
                            ptX = cutX(sec, pt)
                            ptY = cutY(sec, pt)
                            ptZ = cutZ(sec, pt)
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, pt), outY(solidCount, pt), outZ(solidCount, pt))
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, pt + 4), outY(solidCount, pt + 4), outZ(solidCount, pt + 4))
                        Next pt
                        ' The edges 1-2, 4-3, 1-4 and 2-3 of each face (5-6 and so on for the
                        ' back) are handled in turn. The edge's second point is moved by shift
                        ' along the edge, then the first point, using the already moved second
                        ' point. As a result, each corner is moved once along each of its two
                        ' edges.
                        For idx = 0 To 1
                            For pt = 1 To 4
                                Select Case pt
                                    Case 1 : first = 1 + 4 * idx : second = 2 + 4 * idx
                                    Case 2 : first = 4 + 4 * idx : second = 3 + 4 * idx
                                    Case 3 : first = 1 + 4 * idx : second = 4 + 4 * idx
                                    Case 4 : first = 2 + 4 * idx : second = 3 + 4 * idx
                                End Select
                                CoordTool.CalcMove3D(outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), shift, ptX, ptY, ptZ)
                                outX(solidCount, second) = ptX
                                outY(solidCount, second) = ptY
                                outZ(solidCount, second) = ptZ
                                CoordTool.CalcMove3D(outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), shift, ptX, ptY, ptZ)
                                outX(solidCount, first) = ptX
                                outY(solidCount, first) = ptY
                                outZ(solidCount, first) = ptZ
                            Next pt
                        Next idx
                End Select
            End If

        End Sub

        '楕円
        Private Shared Sub BuildEllipsePieces(ByVal part As String, ByVal thickness As Double, ByRef solidCount As Integer,
                                              ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                              ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double)

            ' Builds the single "P" pattern piece. TOSI 0 is treated as 1 and an SFTp outside 1 to
            ' 3 as 1, so one piece is always added. The -1 header is kept, and shift (SFE when
            ' TOSI was 1) is added to the Y header. The one outline point is offset into points 1
            ' and 2, and points 3 and 4 are set to (0, 0, 1).
            Dim shift As Double = 0, frontOffset As Double = 0, backOffset As Double = 0
            Dim ptX As Double, ptY As Double, ptZ As Double
            Dim tosi As Integer = FileFormat.SignPlusGroup.TOSI
            Dim sftp As Integer = FileFormat.SignPlusGroup.SFTp
            If tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
            End If
            If tosi = 0 Then
                tosi = 1
            End If
            If sftp < 1 Or 3 < sftp Then
                sftp = 1
            End If
            Dim sec As Integer
            Select Case part
                Case "T"
                    frontOffset = -thickness
                    backOffset = 0.0
                Case "C"
                    frontOffset = -thickness / 2.0
                    backOffset = thickness / 2.0
                Case "B"
                    frontOffset = 0.0
                    backOffset = thickness
            End Select
            sec = 0
            If tosi = 1 Then
                Select Case sftp
                    Case 1, 2, 3
                        solidCount += 1
                        sec = 1
                        outX(solidCount, 0) = cutX(sec, 0)
                        outY(solidCount, 0) = cutY(sec, 0) + shift
                        ptX = cutX(sec, 1)
                        ptY = cutY(sec, 1)
                        ptZ = cutZ(sec, 1)
                        CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, 1), outY(solidCount, 1), outZ(solidCount, 1))
                        CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, 2), outY(solidCount, 2), outZ(solidCount, 2))
                        outX(solidCount, 3) = 0
                        outY(solidCount, 3) = 0
                        outZ(solidCount, 3) = 1
                        outX(solidCount, 4) = 0
                        outY(solidCount, 4) = 0
                        outZ(solidCount, 4) = 1
                End Select
            End If

        End Sub

        '長方形(正方形)
        Private Shared Sub BuildRectPieces(ByVal part As String, ByVal thickness As Double, ByRef solidCount As Integer,
                                           ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                           ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double)

            ' Builds the "H" pattern plates. With TOSI 0, two 8-point pieces are cut from outline
            ' rows 1 to 3, each taking two corners from row 3 and one each from rows 1 and 2. With
            ' TOSI 1, a single piece spans rows 1 and 2. Other settings add nothing.
            Dim ptX As Double = 0, ptY As Double = 0, ptZ As Double = 0
            Dim shift As Double = 0, frontOffset As Double = 0, backOffset As Double = 0
            Dim first As Integer = 0, second As Integer = 0
            Dim tosi As Integer = FileFormat.SignPlusGroup.TOSI
            Dim sftp As Integer = FileFormat.SignPlusGroup.SFTp
            If tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
            End If
            Dim sec As Integer, pt As Integer, idx As Integer
            Select Case part
                Case "T"
                    frontOffset = -thickness
                    backOffset = 0.0
                Case "C"
                    frontOffset = -thickness / 2.0
                    backOffset = thickness / 2.0
                Case "B"
                    frontOffset = 0.0
                    backOffset = thickness
            End Select
            sec = 0
            pt = 0
            idx = 0
            If tosi = 0 Then
                Select Case sftp
                    Case 1, 2, 3
                        ' TOSI 0 writes two pieces, so solidCount rises by two, matching the 2
                        ' that GetPieceCounts reports for "H".
                        For piece As Integer = 1 To 2
                            solidCount += 1
                            outX(solidCount, 0) = 8
                            For idx = 1 To CInt(outX(solidCount, 0) / 2)
                                Select Case idx
                                    Case 1
                                        If piece = 1 Then sec = 1 : pt = 4 Else sec = 3 : pt = 2
                                    Case 2
                                        If piece = 1 Then sec = 3 : pt = 1 Else sec = 1 : pt = 3
                                    Case 3
                                        If piece = 1 Then sec = 3 : pt = 4 Else sec = 2 : pt = 2
                                    Case 4
                                        If piece = 1 Then sec = 2 : pt = 1 Else sec = 3 : pt = 3
                                End Select
                                ptX = cutX(sec, pt)
                                ptY = cutY(sec, pt)
                                ptZ = cutZ(sec, pt)
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, idx), outY(solidCount, idx), outZ(solidCount, idx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, idx + 4), outY(solidCount, idx + 4), outZ(solidCount, idx + 4))
                            Next idx
                        Next piece
                End Select
            ElseIf tosi = 1 Then
                Select Case sftp
                    Case 1, 2, 3
                        solidCount += 1
                        outX(solidCount, 0) = 8
                        For pt = 1 To CInt(outX(solidCount, 0) / 2)
                            If pt < 3 Then
                                sec = 1
                            Else
                                sec = 2
                            End If
                            ptX = cutX(sec, pt)
                            ptY = cutY(sec, pt)
                            ptZ = cutZ(sec, pt)
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, pt), outY(solidCount, pt), outZ(solidCount, pt))
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, pt + 4), outY(solidCount, pt + 4), outZ(solidCount, pt + 4))
                        Next pt
                        ' Only the edges joining the row 1 points to the row 2 points (1-4 and
                        ' 2-3, and 5-8 and 6-7 at the back) are moved by shift, in the same
                        ' second-then-first order as the other builders.
                        For idx = 0 To 1
                            For pt = 1 To 2
                                Select Case pt
                                    Case 1 : first = 1 + 4 * idx : second = 4 + 4 * idx
                                    Case 2 : first = 2 + 4 * idx : second = 3 + 4 * idx
                                End Select
                                CoordTool.CalcMove3D(outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), shift, ptX, ptY, ptZ)
                                outX(solidCount, second) = ptX
                                outY(solidCount, second) = ptY
                                outZ(solidCount, second) = ptZ
                                CoordTool.CalcMove3D(outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), outX(solidCount, second), outY(solidCount, second), outZ(solidCount, second), outX(solidCount, first), outY(solidCount, first), outZ(solidCount, first), shift, ptX, ptY, ptZ)
                                outX(solidCount, first) = ptX
                                outY(solidCount, first) = ptY
                                outZ(solidCount, first) = ptZ
                            Next pt
                        Next idx
                End Select
            End If

        End Sub

        '台形
        Private Shared Sub BuildTrapezoidPieces(ByVal part As String, ByVal sideIndex As Integer, ByVal thickness As Double, ByRef solidCount As Integer,
                                                ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                                ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double)

            ' Builds the "T" pattern plates from a five-row outline. The bracket sign picks
            ' between two mirrored corner tables. It comes from FY of the Kbr data when the X
            ' shape KEI is "H", "BH", "HY" or "SH", and from FX otherwise. Extra corners are found
            ' where an edge of one outline row crosses the vertical plane through an edge of
            ' another. With TOSI 0, SFTp 1 or 2 gives five 8-point pieces and SFTp 3 gives three
            ' pieces. With TOSI 1, SFTp 1 or 3 gives three 8-point pieces and SFTp 2 gives one
            ' 12-point piece.
            Dim ptX As Double = 0, ptY As Double = 0, ptZ As Double = 0
            Dim planeA As Double = 0, planeB As Double = 0, planeC As Double = 0, planeD As Double = 0
            Dim cross1X As Double = 0, cross1Y As Double = 0, cross1Z As Double = 0
            Dim cross2X As Double = 0, cross2Y As Double = 0, cross2Z As Double = 0
            Dim cross3X As Double = 0, cross3Y As Double = 0, cross3Z As Double = 0
            Dim cross4X As Double = 0, cross4Y As Double = 0, cross4Z As Double = 0
            Dim frontOffset As Double = 0, backOffset As Double = 0
            Dim sec As Integer = 0, pt As Integer = 0, pt2 As Integer = 0
            Dim shift As Double
            Dim tosi As Integer = FileFormat.SignPlusGroup.TOSI
            Dim sftp As Integer = FileFormat.SignPlusGroup.SFTp
            shift = 0.0
            If tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
            End If
            Dim kei As String = ""
            Dim bracketSign As String
            Dim nrm1 As Integer, nrm2 As Integer, edge1 As Integer, edge2 As Integer, ptIdx As Integer, half As Integer
            ' sideIndex 0 reads the T-prefixed settings and 1 the B-prefixed ones, for both the
            ' KEI and the bracket value.
            Select Case sideIndex
                Case 0
                    kei = FileFormat.ColumnCoreSettings.TXShape.KEI
                Case 1
                    kei = FileFormat.ColumnCoreSettings.BXShape.KEI
            End Select
            Select Case kei
                Case "H", "BH", "HY", "SH"
                    If sideIndex = 1 Then
                        bracketSign = CStr(IIf(FileFormat.ColumnCoreSettings.BKbr.FY < 0, "-", ""))
                    Else
                        bracketSign = CStr(IIf(FileFormat.ColumnCoreSettings.TKbr.FY < 0, "-", ""))
                    End If
                Case Else
                    If sideIndex = 1 Then
                        bracketSign = CStr(IIf(FileFormat.ColumnCoreSettings.BKbr.FX < 0, "-", ""))
                    Else
                        bracketSign = CStr(IIf(FileFormat.ColumnCoreSettings.TKbr.FX < 0, "-", ""))
                    End If
            End Select
            Select Case part
                Case "T"
                    frontOffset = -thickness
                    backOffset = 0.0
                Case "C"
                    frontOffset = -thickness / 2.0
                    backOffset = thickness / 2.0
                Case "B"
                    frontOffset = 0.0
                    backOffset = thickness
            End Select

            If tosi = 0 Then
                Select Case sftp
                    Case 1, 2
                        sec = 3
                        If bracketSign <> "-" Then
                            nrm1 = 2 : nrm2 = 3
                        Else
                            nrm1 = 4 : nrm2 = 1
                        End If
                        ' The third point is the second one raised by 1000, so each plane is the
                        ' vertical plane through the two chosen outline points.
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        ' cross1 and cross2 are where row 4's edges 1-4 and 2-3 meet the vertical
                        ' plane through the chosen row 3 edge.
                        sec = 4 : edge1 = 1 : edge2 = 4
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross1X, cross1Y, cross1Z)
                        sec = 4 : edge1 = 2 : edge2 = 3
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross2X, cross2Y, cross2Z)
                        ' cross3 uses the vertical plane through row 4's edge 1-4, crossed with an
                        ' edge of row 2 (plus sign) or row 1 (minus sign).
                        sec = 4 : nrm1 = 1 : nrm2 = 4
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        If bracketSign <> "-" Then
                            sec = 2 : edge1 = 3 : edge2 = 2
                        Else
                            sec = 1 : edge1 = 4 : edge2 = 1
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross3X, cross3Y, cross3Z)
                        ' cross4 uses the vertical plane through row 4's edge 2-3. For the plus
                        ' sign only nrm1 and nrm2 are set, so the crossed segment is row 1 with
                        ' the edge1 and edge2 values 3 and 2 left from the cross3 step.
                        sec = 4 : nrm1 = 2 : nrm2 = 3
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        If bracketSign <> "-" Then
                            sec = 1 : nrm1 = 3 : nrm2 = 2
                        Else
                            sec = 2 : edge1 = 4 : edge2 = 1
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross4X, cross4Y, cross4Z)
                        ' Five pieces are built. A table entry with sec 0 uses one of the cross
                        ' points directly; other entries read outline row sec at point pt.
                        For piece As Integer = 1 To 5
                            solidCount += 1
                            outX(solidCount, 0) = 8
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1
                                                ' For the plus sign, piece 1 matches the first "H"
                                                ' piece; for the minus sign it matches the second.
                                                If bracketSign <> "-" Then sec = 1 : pt = 4 Else sec = 3 : pt = 2
                                            Case 2
                                                If bracketSign <> "-" Then sec = 3 : pt = 1 Else sec = 1 : pt = 3
                                            Case 3
                                                If bracketSign <> "-" Then sec = 3 : pt = 4 Else sec = 2 : pt = 2
                                            Case 4
                                                If bracketSign <> "-" Then sec = 2 : pt = 1 Else sec = 3 : pt = 3
                                        End Select
                                    Case 2
                                        Select Case ptIdx
                                            Case 1
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 3 Else pt = 1
                                            Case 2
                                                sec = 0 : ptX = cross1X : ptY = cross1Y : ptZ = cross1Z
                                            Case 3
                                                sec = 0 : ptX = cross3X : ptY = cross3Y : ptZ = cross3Z
                                            Case 4
                                                If bracketSign <> "-" Then sec = 2 : pt = 2 Else sec = 1 : pt = 4
                                        End Select
                                    Case 3
                                        Select Case ptIdx
                                            Case 1
                                                sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                            Case 2
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 2 Else pt = 4
                                            Case 3
                                                If bracketSign <> "-" Then sec = 1 : pt = 3 Else sec = 2 : pt = 1
                                            Case 4
                                                sec = 0 : ptX = cross4X : ptY = cross4Y : ptZ = cross4Z
                                        End Select
                                    ' Pieces 4 and 5 join cross1 and cross2 with points of rows 4
                                    ' and 5.
                                    Case 4
                                        Select Case ptIdx
                                            Case 1
                                                sec = 0 : ptX = cross1X : ptY = cross1Y : ptZ = cross1Z
                                            Case 2
                                                sec = 5 : pt = 1
                                            Case 3
                                                sec = 5 : pt = 4
                                            Case 4
                                                sec = 4 : pt = 1
                                        End Select
                                    Case 5
                                        Select Case ptIdx
                                            Case 1
                                                sec = 5 : pt = 2
                                            Case 2
                                                sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                            Case 3
                                                sec = 4 : pt = 2
                                            Case 4
                                                sec = 5 : pt = 3
                                        End Select
                                End Select
                                ' With sec 0, the cross point already placed in ptX/Y/Z is used
                                ' unchanged.
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + 4), outY(solidCount, ptIdx + 4), outZ(solidCount, ptIdx + 4))
                            Next ptIdx
                        Next piece

                    ' SFTp 999 gives three pieces, one of 8 points and two of 12, built around two
                    ' cross points from the planes through row 4's edges.
                    Case 999
                        sec = 4 : nrm1 = 1 : nrm2 = 4
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        If bracketSign <> "-" Then
                            sec = 2 : edge1 = 2 : edge2 = 3
                        Else
                            sec = 1 : edge1 = 1 : edge2 = 4
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross1X, cross1Y, cross1Z)
                        sec = 4 : nrm1 = 2 : nrm2 = 3
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        If bracketSign <> "-" Then
                            sec = 1 : edge1 = 2 : edge2 = 3
                        Else
                            sec = 2 : edge1 = 1 : edge2 = 4
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross2X, cross2Y, cross2Z)
                        For piece As Integer = 1 To 3
                            solidCount += 1
                            If piece = 1 Then
                                outX(solidCount, 0) = 8
                            Else
                                outX(solidCount, 0) = 12
                            End If
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1
                                                If bracketSign <> "-" Then sec = 1 : pt = 4 Else sec = 3 : pt = 2
                                            Case 2
                                                If bracketSign <> "-" Then sec = 3 : pt = 1 Else sec = 1 : pt = 3
                                            Case 3
                                                If bracketSign <> "-" Then sec = 3 : pt = 4 Else sec = 2 : pt = 2
                                            Case 4
                                                If bracketSign <> "-" Then sec = 2 : pt = 1 Else sec = 3 : pt = 3
                                        End Select
                                    Case 2
                                        Select Case ptIdx
                                            Case 1
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 3 Else pt = 1
                                            Case 2
                                                sec = 5 : pt = 1
                                            Case 3
                                                sec = 5 : pt = 4
                                            Case 4
                                                sec = 4 : pt = 1
                                            Case 5
                                                sec = 0 : ptX = cross1X : ptY = cross1Y : ptZ = cross1Z
                                            Case 6
                                                If bracketSign <> "-" Then sec = 2 : pt = 2 Else sec = 1 : pt = 4
                                        End Select
                                    Case 3
                                        Select Case ptIdx
                                            Case 1
                                                sec = 5 : pt = 2
                                            Case 2
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 2 Else pt = 4
                                            Case 3
                                                If bracketSign <> "-" Then sec = 1 : pt = 3 Else sec = 2 : pt = 1
                                            Case 4
                                                sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                            Case 5
                                                sec = 4 : pt = 2
                                            Case 6
                                                sec = 5 : pt = 3
                                        End Select
                                End Select
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + 4), outY(solidCount, ptIdx + 4), outZ(solidCount, ptIdx + 4))
                            Next ptIdx
                        Next piece

                    ' SFTp 3 gives three pieces of 8, 10 and 10 points. The back face starts at
                    ' half + 1, so a 10-point piece has points 1 to 5 in front and 6 to 10 behind.
                    Case 3
                        For piece As Integer = 1 To 3
                            solidCount += 1
                            If piece = 1 Then
                                outX(solidCount, 0) = 8
                            Else
                                outX(solidCount, 0) = 10
                            End If
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1
                                                If bracketSign <> "-" Then sec = 1 : pt = 4 Else sec = 3 : pt = 2
                                            Case 2
                                                If bracketSign <> "-" Then sec = 3 : pt = 1 Else sec = 1 : pt = 3
                                            Case 3
                                                If bracketSign <> "-" Then sec = 3 : pt = 4 Else sec = 2 : pt = 2
                                            Case 4
                                                If bracketSign <> "-" Then sec = 2 : pt = 1 Else sec = 3 : pt = 3
                                        End Select
                                    Case 2
                                        Select Case ptIdx
                                            Case 1
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 3 Else pt = 1
                                            Case 2
                                                sec = 5 : pt = 1
                                            Case 3
                                                sec = 5 : pt = 4
                                            Case 4
                                                sec = 4 : pt = 1
                                            Case 5
                                                If bracketSign <> "-" Then sec = 2 : pt = 2 Else sec = 1 : pt = 4
                                        End Select
                                    Case 3
                                        Select Case ptIdx
                                            Case 1
                                                sec = 5 : pt = 2
                                            Case 2
                                                sec = 3
                                                If bracketSign <> "-" Then pt = 2 Else pt = 4
                                            Case 3
                                                If bracketSign <> "-" Then sec = 1 : pt = 3 Else sec = 2 : pt = 1
                                            Case 4
                                                sec = 4 : pt = 2
                                            Case 5
                                                sec = 5 : pt = 3
                                        End Select
                                End Select
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + half), outY(solidCount, ptIdx + half), outZ(solidCount, ptIdx + half))
                            Next ptIdx
                        Next piece
                End Select

            ElseIf tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
                Select Case sftp
                    ' TOSI 1 with SFTp 1 or 3: the four cross points are found as above, but
                    ' starting from a plane through row 1's edge. Three 8-point pieces are then
                    ' built from them.
                    Case 1, 3
                        sec = 1
                        If bracketSign <> "-" Then
                            nrm1 = 1 : nrm2 = 4
                        Else
                            nrm1 = 2 : nrm2 = 3
                        End If
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        sec = 4 : edge1 = 1 : edge2 = 4
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross1X, cross1Y, cross1Z)
                        sec = 4 : edge1 = 2 : edge2 = 3
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross2X, cross2Y, cross2Z)
                        sec = 4 : nrm1 = 1 : nrm2 = 4
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        sec = 2
                        If bracketSign <> "-" Then
                            edge1 = 2 : edge2 = 3
                        Else
                            edge1 = 1 : edge2 = 4
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross3X, cross3Y, cross3Z)
                        sec = 4 : nrm1 = 2 : nrm2 = 3
                        CoordTool.CalcMartinNewell(cutX(sec, nrm1), cutY(sec, nrm1), cutZ(sec, nrm1), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2), cutX(sec, nrm2), cutY(sec, nrm2), cutZ(sec, nrm2) + 1000, planeA, planeB, planeC, planeD)
                        sec = 1
                        If bracketSign <> "-" Then
                            edge1 = 2 : edge2 = 3
                        Else
                            edge1 = 1 : edge2 = 4
                        End If
                        CoordTool.CalcCrossLinePlane(cutX(sec, edge1), cutY(sec, edge1), cutZ(sec, edge1), cutX(sec, edge2), cutY(sec, edge2), cutZ(sec, edge2), planeA, planeB, planeC, planeD, cross4X, cross4Y, cross4Z)
                        For piece As Integer = 1 To 3
                            solidCount += 1
                            outX(solidCount, 0) = 8
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1
                                                sec = 0 : ptX = cross1X : ptY = cross1Y : ptZ = cross1Z
                                            Case 2
                                                sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                            Case 3
                                                sec = 4 : pt = 3 : pt2 = 2
                                            Case 4
                                                sec = 4 : pt = 4 : pt2 = 1
                                        End Select
                                    Case 2
                                        Select Case ptIdx
                                            Case 1
                                                sec = 0 : ptX = cross1X : ptY = cross1Y : ptZ = cross1Z
                                            Case 2
                                                sec = 0 : ptX = cross3X : ptY = cross3Y : ptZ = cross3Z
                                            Case 3
                                                If bracketSign <> "-" Then sec = 2 : pt = 3 : pt2 = 2 Else sec = 1 : pt = 1 : pt2 = 4
                                            Case 4
                                                If bracketSign <> "-" Then sec = 2 : pt = 4 : pt2 = 1 Else sec = 1 : pt = 2 : pt2 = 3
                                        End Select
                                    Case 3
                                        Select Case ptIdx
                                            Case 1
                                                If bracketSign <> "-" Then
                                                    sec = 1 : pt = 1 : pt2 = 4
                                                Else
                                                    sec = 0 : ptX = cross4X : ptY = cross4Y : ptZ = cross4Z
                                                End If
                                            Case 2
                                                If bracketSign <> "-" Then
                                                    sec = 1 : pt = 2 : pt2 = 3
                                                Else
                                                    sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                                End If
                                            Case 3
                                                If bracketSign <> "-" Then
                                                    sec = 0 : ptX = cross4X : ptY = cross4Y : ptZ = cross4Z
                                                Else
                                                    sec = 2 : pt = 3 : pt2 = 2
                                                End If
                                            Case 4
                                                If bracketSign <> "-" Then
                                                    sec = 0 : ptX = cross2X : ptY = cross2Y : ptZ = cross2Z
                                                Else
                                                    sec = 2 : pt = 4 : pt2 = 1
                                                End If
                                        End Select
                                End Select
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                    ' An outline point is first moved by shift along the line to
                                    ' point pt2 of the same row. Cross points are not moved.
                                    CoordTool.CalcMove3D(cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), cutX(sec, pt2), cutY(sec, pt2), cutZ(sec, pt2), cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), shift, ptX, ptY, ptZ)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + half), outY(solidCount, ptIdx + half), outZ(solidCount, ptIdx + half))
                            Next ptIdx
                        Next piece

                    ' SFTp 2 gives one 12-point piece from rows 1, then 4 and 2 (or 2 and 4 for
                    ' the minus sign). Entries without sec keep the row set by the entry before,
                    ' and every point is moved by shift along its edge.
                    Case 2
                        solidCount += 1
                        outX(solidCount, 0) = 12
                        half = CInt(outX(solidCount, 0) / 2)
                        For ptIdx = 1 To half
                            Select Case ptIdx
                                Case 1
                                    sec = 1 : pt = 1 : pt2 = 4
                                Case 2
                                    pt = 2 : pt2 = 3
                                Case 3
                                    If bracketSign <> "-" Then
                                        sec = 4
                                    Else
                                        sec = 2
                                    End If
                                    pt = 3 : pt2 = 2
                                Case 4
                                    pt = 4 : pt2 = 1
                                Case 5
                                    If bracketSign <> "-" Then
                                        sec = 2
                                    Else
                                        sec = 4
                                    End If
                                    pt = 3 : pt2 = 2
                                Case 6
                                    pt = 4 : pt2 = 1
                            End Select
                            CoordTool.CalcMove3D(cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), cutX(sec, pt2), cutY(sec, pt2), cutZ(sec, pt2), cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), shift, ptX, ptY, ptZ)
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + half), outY(solidCount, ptIdx + half), outZ(solidCount, ptIdx + half))
                        Next ptIdx
                End Select
            End If

        End Sub

        'キャップ型
        Private Shared Sub BuildCapPieces(ByVal part As String, ByVal sideIndex As Integer, ByVal thickness As Double, ByRef solidCount As Integer,
                                          ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double,
                                          ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double)

            ' Builds the "C" pattern plates from a seven-row outline. orientation switches between
            ' two corner tables, and tosiAxis picks alternative corners inside them. Inner corners
            ' come from CrossEdgeWithFace. With TOSI 0, SFTp 1 or 2 gives eight 8-point pieces and
            ' SFTp 3 gives four 10-point pieces. With TOSI 1, SFTp 1 or 3 gives three 8-point
            ' pieces and SFTp 2 gives one 16-point piece.
            Dim ptX As Double = 0, ptY As Double = 0, ptZ As Double = 0
            Dim planeA As Double = 0, planeB As Double = 0, planeC As Double = 0, planeD As Double = 0
            Dim frontOffset As Double = 0, backOffset As Double = 0
            Dim sec As Integer = 0, pt As Integer = 0, crossFlag As Integer = 0, pt2 As Integer = 0
            Dim shift As Double
            Dim tosi As Integer = FileFormat.SignPlusGroup.TOSI
            Dim sftp As Integer = FileFormat.SignPlusGroup.SFTp
            shift = 0.0
            If tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
            End If
            Dim widthX As Double = 0.0
            Dim widthY As Double = 0.0
            Dim tosiAxis As String
            Dim orientation As Integer
            Dim half As Integer, ptIdx As Integer
            ' The widths come from BB of the X and Y shapes at the end chosen by sideIndex.
            Select Case sideIndex
                Case 0
                    widthX = FileFormat.ColumnCoreSettings.TXShape.BB
                    widthY = FileFormat.ColumnCoreSettings.TYShape.BB
                Case 1
                    widthX = FileFormat.ColumnCoreSettings.BXShape.BB
                    widthY = FileFormat.ColumnCoreSettings.BYShape.BB
            End Select
            tosiAxis = FileFormat.ColumnCoreSettings.TOSI
            orientation = 0
            ' orientation is 0 when the X width is larger, or when the widths are equal and the
            ' settings' TOSI string is "X". For example, widths 400 and 700 give orientation 1.
            If widthX > widthY Or (widthX = widthY And FileFormat.ColumnCoreSettings.TOSI = "X") Then
                orientation = 0
            Else
                orientation = 1
            End If
            Select Case part
                Case "T"
                    frontOffset = -thickness
                    backOffset = 0.0
                Case "C"
                    frontOffset = -thickness / 2.0
                    backOffset = thickness / 2.0
                Case "B"
                    frontOffset = 0.0
                    backOffset = thickness
            End Select

            If tosi = 0 Then
                Select Case sftp
                    Case 1, 2
                        For piece As Integer = 1 To 8
                            solidCount += 1
                            outX(solidCount, 0) = 8
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                If orientation = 0 Then
                                    Select Case piece
                                        Case 1
                                            Select Case ptIdx
                                                Case 1 : sec = 6 : pt = 2
                                                Case 2 : sec = 4 : pt = 3
                                                Case 3
                                                    sec = 0
                                                    ' Crosses row 4's edge 2-3 with the vertical plane
                                                    ' through row 1's edge 1-4. sec 0 then keeps that
                                                    ' point as it is.
                                                    CrossEdgeWithFace(1, 1, 4, 4, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 2, 3, 1, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 2
                                            Select Case ptIdx
                                                Case 1 : sec = 1 : pt = 4
                                                Case 2 : sec = 3 : pt = 1
                                                Case 3
                                                    If tosiAxis = "X" Then sec = 6 : pt = 3 Else sec = 3 : pt = 4
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 2, 3, 1, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 3
                                            Select Case ptIdx
                                                Case 1 : sec = 3 : pt = 2
                                                Case 2 : sec = 1 : pt = 3
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 2, 3, 1, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    If tosiAxis = "X" Then sec = 7 : pt = 2 Else sec = 3 : pt = 3
                                            End Select
                                        Case 4
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(1, 2, 3, 5, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2 : sec = 5 : pt = 2
                                                Case 3
                                                    If tosiAxis = "X" Then sec = 7 : pt = 3 Else sec = 6 : pt = 3
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 2, 3, 1, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 5
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 1, 4, 2, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2
                                                    If tosiAxis = "X" Then sec = 7 : pt = 4 Else sec = 6 : pt = 4
                                                Case 3 : sec = 5 : pt = 1
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(2, 2, 3, 5, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 6
                                            Select Case ptIdx
                                                Case 1
                                                    If tosiAxis = "X" Then sec = 3 : pt = 3 Else sec = 7 : pt = 3
                                                Case 2
                                                    If tosiAxis = "X" Then sec = 7 : pt = 1 Else sec = 7 : pt = 2
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 1, 4, 2, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4 : sec = 2 : pt = 2
                                            End Select
                                        Case 7
                                            Select Case ptIdx
                                                Case 1 : sec = 2 : pt = 1
                                                Case 2
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 1, 4, 2, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 3
                                                    If tosiAxis = "X" Then sec = 6 : pt = 4 Else sec = 7 : pt = 1
                                                Case 4
                                                    If tosiAxis = "X" Then sec = 3 : pt = 4 Else sec = 7 : pt = 4
                                            End Select
                                        Case 8
                                            Select Case ptIdx
                                                Case 1 : sec = 4 : pt = 4
                                                Case 2 : sec = 6 : pt = 1
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(6, 1, 4, 2, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(2, 1, 4, 4, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                    End Select
                                Else
                                    Select Case piece
                                        Case 1
                                            Select Case ptIdx
                                                Case 1 : sec = 6 : pt = 2
                                                Case 2 : sec = 4 : pt = 3
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 1, 4, 4, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    If tosiAxis = "X" Then sec = 6 : pt = 3 Else sec = 3 : pt = 4
                                            End Select
                                        Case 2
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 2, 3, 1, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2 : sec = 1 : pt = 4
                                                Case 3 : sec = 3 : pt = 1
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 1, 4, 4, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 3
                                            Select Case ptIdx
                                                Case 1 : sec = 3 : pt = 2
                                                Case 2 : sec = 1 : pt = 3
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(5, 2, 3, 1, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 2, 3, 5, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 4
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 2, 3, 5, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2 : sec = 5 : pt = 2
                                                Case 3
                                                    If tosiAxis = "X" Then sec = 7 : pt = 3 Else sec = 6 : pt = 3
                                                Case 4
                                                    If tosiAxis = "X" Then sec = 7 : pt = 2 Else sec = 3 : pt = 3
                                            End Select
                                        Case 5
                                            Select Case ptIdx
                                                Case 1
                                                    If tosiAxis = "X" Then sec = 7 : pt = 1 Else sec = 7 : pt = 2
                                                Case 2
                                                    If tosiAxis = "X" Then sec = 7 : pt = 4 Else sec = 6 : pt = 4
                                                Case 3 : sec = 5 : pt = 1
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 2, 3, 5, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Case 6
                                            Select Case ptIdx
                                                Case 1
                                                    If tosiAxis = "X" Then sec = 3 : pt = 3 Else sec = 7 : pt = 3
                                                Case 2
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 2, 3, 5, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(5, 4, 1, 2, 3, 2, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4 : sec = 2 : pt = 2
                                            End Select
                                        Case 7
                                            Select Case ptIdx
                                                Case 1 : sec = 2 : pt = 1
                                                Case 2
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 1, 4, 2, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 1, 4, 4, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    If tosiAxis = "X" Then sec = 3 : pt = 4 Else sec = 7 : pt = 4
                                            End Select
                                        Case 8
                                            Select Case ptIdx
                                                Case 1 : sec = 4 : pt = 4
                                                Case 2 : sec = 6 : pt = 1
                                                Case 3
                                                    If tosiAxis = "X" Then sec = 6 : pt = 4 Else sec = 7 : pt = 1
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(3, 1, 4, 4, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                    End Select
                                End If
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + 4), outY(solidCount, ptIdx + 4), outZ(solidCount, ptIdx + 4))
                            Next ptIdx
                        Next piece

                    ' SFTp 3 gives four 10-point pieces taken only from outline points, with the
                    ' back face written at ptIdx + half.
                    Case 3
                        For piece As Integer = 1 To 4
                            solidCount += 1
                            outX(solidCount, 0) = 10
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1 : sec = 6 : pt = 2
                                            Case 2 : sec = 4 : pt = 3
                                            Case 3 : sec = 1 : pt = 4
                                            Case 4 : sec = 3 : pt = 1
                                            Case 5
                                                If tosiAxis = "X" Then sec = 6 : pt = 3 Else sec = 3 : pt = 4
                                        End Select
                                    Case 2
                                        Select Case ptIdx
                                            Case 1
                                                If tosiAxis = "X" Then sec = 7 : pt = 2 Else sec = 3 : pt = 3
                                            Case 2 : sec = 3 : pt = 2
                                            Case 3 : sec = 1 : pt = 3
                                            Case 4 : sec = 5 : pt = 2
                                            Case 5
                                                If tosiAxis = "X" Then sec = 7 : pt = 3 Else sec = 6 : pt = 3
                                        End Select
                                    Case 3
                                        Select Case ptIdx
                                            Case 1
                                                If tosiAxis = "X" Then sec = 3 : pt = 3 Else sec = 7 : pt = 3
                                            Case 2
                                                If tosiAxis = "X" Then sec = 7 : pt = 1 Else sec = 7 : pt = 2
                                            Case 3
                                                If tosiAxis = "X" Then sec = 7 : pt = 4 Else sec = 6 : pt = 4
                                            Case 4 : sec = 5 : pt = 1
                                            Case 5 : sec = 2 : pt = 2
                                        End Select
                                    Case 4
                                        Select Case ptIdx
                                            Case 1 : sec = 4 : pt = 4
                                            Case 2 : sec = 6 : pt = 1
                                            Case 3
                                                If tosiAxis = "X" Then sec = 6 : pt = 4 Else sec = 7 : pt = 1
                                            Case 4
                                                If tosiAxis = "X" Then sec = 3 : pt = 4 Else sec = 7 : pt = 4
                                            Case 5 : sec = 2 : pt = 1
                                        End Select
                                End Select
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + half), outY(solidCount, ptIdx + half), outZ(solidCount, ptIdx + half))
                            Next ptIdx
                        Next piece
                End Select

            ElseIf tosi = 1 Then
                shift = FileFormat.SignPlusGroup.SFE
                Select Case sftp
                    ' TOSI 1 with SFTp 1 or 3 gives three pieces. The first spans rows 1 and 2 for
                    ' orientation 0, or rows 4 and 5 for orientation 1. Outline points are moved
                    ' by SFE along the line to pt2 before the plate offsets, and entries without
                    ' sec reuse the row from the entry before.
                    Case 1, 3
                        For piece As Integer = 1 To 3
                            solidCount += 1
                            outX(solidCount, 0) = 8
                            half = CInt(outX(solidCount, 0) / 2)
                            For ptIdx = 1 To half
                                Select Case piece
                                    Case 1
                                        Select Case ptIdx
                                            Case 1
                                                pt = 1 : pt2 = 4
                                                If orientation = 0 Then
                                                    sec = 1
                                                Else
                                                    sec = 4
                                                End If
                                            Case 2
                                                pt = 2 : pt2 = 3
                                            Case 3
                                                pt = 3 : pt2 = 2
                                                If orientation = 0 Then
                                                    sec = 2
                                                Else
                                                    sec = 5
                                                End If
                                            Case 4
                                                pt = 4 : pt2 = 1
                                        End Select
                                    Case 2
                                        If orientation = 0 Then
                                            Select Case ptIdx
                                                Case 1 : sec = 4 : pt = 1 : pt2 = 4
                                                Case 2 : pt = 2 : pt2 = 3
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(1, 4, 1, 4, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(1, 4, 1, 4, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        Else
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 1, 4, 2, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 1, 4, 2, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 3 : sec = 2 : pt = 3 : pt2 = 2
                                                Case 4 : pt = 4 : pt2 = 1
                                            End Select
                                        End If
                                    Case 3
                                        If orientation = 0 Then
                                            Select Case ptIdx
                                                Case 1
                                                    sec = 0
                                                    CrossEdgeWithFace(1, 2, 3, 5, 4, 1, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 2
                                                    sec = 0
                                                    CrossEdgeWithFace(1, 2, 3, 5, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 3 : sec = 5 : pt = 3 : pt2 = 2
                                                Case 4 : pt = 4 : pt2 = 1
                                            End Select
                                        Else
                                            Select Case ptIdx
                                                Case 1 : sec = 1 : pt = 1 : pt2 = 4
                                                Case 2 : pt = 2 : pt2 = 3
                                                Case 3
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 2, 3, 1, 2, 3, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                                Case 4
                                                    sec = 0
                                                    CrossEdgeWithFace(4, 2, 3, 1, 1, 4, cutX, cutY, cutZ, planeA, planeB, planeC, planeD, ptX, ptY, ptZ, crossFlag)
                                            End Select
                                        End If
                                End Select
                                If sec > 0 Then
                                    ptX = cutX(sec, pt)
                                    ptY = cutY(sec, pt)
                                    ptZ = cutZ(sec, pt)
                                    CoordTool.CalcMove3D(cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), cutX(sec, pt2), cutY(sec, pt2), cutZ(sec, pt2), cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), shift, ptX, ptY, ptZ)
                                End If
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                                CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + 4), outY(solidCount, ptIdx + 4), outZ(solidCount, ptIdx + 4))
                            Next ptIdx
                        Next piece

                    ' SFTp 2 gives one 16-point piece with eight points per face. It takes points
                    ' 1 and 2 of rows 4 and 1 and points 3 and 4 of rows 5 and 2, each moved by
                    ' shift.
                    Case 2
                        solidCount += 1
                        outX(solidCount, 0) = 16
                        half = CInt(outX(solidCount, 0) / 2)
                        For ptIdx = 1 To half
                            Select Case ptIdx
                                Case 1 : sec = 4 : pt = 1 : pt2 = 4
                                Case 2 : pt = 2 : pt2 = 3
                                Case 3 : sec = 1 : pt = 1 : pt2 = 4
                                Case 4 : pt = 2 : pt2 = 3
                                Case 5 : sec = 5 : pt = 3 : pt2 = 2
                                Case 6 : pt = 4 : pt2 = 1
                                Case 7 : sec = 2 : pt = 3 : pt2 = 2
                                Case 8 : pt = 4 : pt2 = 1
                            End Select
                            CoordTool.CalcMove3D(cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), cutX(sec, pt2), cutY(sec, pt2), cutZ(sec, pt2), cutX(sec, pt), cutY(sec, pt), cutZ(sec, pt), shift, ptX, ptY, ptZ)
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, frontOffset, outX(solidCount, ptIdx), outY(solidCount, ptIdx), outZ(solidCount, ptIdx))
                            CoordTool.CalcMove3D(ptX, ptY, ptZ, ptX, ptY, ptZ - 1000, ptX, ptY, ptZ, backOffset, outX(solidCount, ptIdx + half), outY(solidCount, ptIdx + half), outZ(solidCount, ptIdx + half))
                        Next ptIdx
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Intersects the segment between two points of outline row edgeSec with the vertical plane
        ''' through points facePt1 and facePt2 of row faceSec. The third plane point is facePt2
        ''' raised by 1000. The crossing goes to crossX/Y/Z, and the CalcCrossLinePlane result (-1
        ''' on a miss) goes to crossFlag. The plane coefficients are returned as well.
        ''' </summary>
        Private Shared Sub CrossEdgeWithFace(ByVal faceSec As Integer, ByVal facePt1 As Integer, ByVal facePt2 As Integer,
                                             ByVal edgeSec As Integer, ByVal edgePt1 As Integer, ByVal edgePt2 As Integer,
                                             ByVal cutX(,) As Double, ByVal cutY(,) As Double, ByVal cutZ(,) As Double,
                                             ByVal planeA As Double, ByVal planeB As Double, ByVal planeC As Double, ByVal planeD As Double,
                                             ByRef crossX As Double, ByRef crossY As Double, ByRef crossZ As Double, ByRef crossFlag As Integer)

            CoordTool.CalcMartinNewell(cutX(faceSec, facePt1), cutY(faceSec, facePt1), cutZ(faceSec, facePt1), cutX(faceSec, facePt2), cutY(faceSec, facePt2), cutZ(faceSec, facePt2), cutX(faceSec, facePt2), cutY(faceSec, facePt2), cutZ(faceSec, facePt2) + 1000, planeA, planeB, planeC, planeD)
            crossFlag = CoordTool.CalcCrossLinePlane(cutX(edgeSec, edgePt1), cutY(edgeSec, edgePt1), cutZ(edgeSec, edgePt1), cutX(edgeSec, edgePt2), cutY(edgeSec, edgePt2), cutZ(edgeSec, edgePt2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ)

        End Sub

        'ピース数と頂点数を取得
        Private Shared Sub GetPieceCounts(ByVal sideIndex As Integer, ByRef pieceCount As Integer, ByRef pointCount As Integer)

            ' Reports how many pieces, and points per piece, the builders make for the section
            ' pattern and the section group's TOSI and SFTp. StitchColumnJoint uses these to size
            ' its arrays before slicing. sideIndex 0 reads TPat and 1 reads BPat. For combinations
            ' not listed, the outputs keep their incoming values. For "B" and "H" the point count
            ' ends at 8 in every case.
            Dim pattern As String = ""
            Dim tosi As Integer, sftp As Integer
            Select Case sideIndex
                Case 0
                    pattern = FileFormat.ColumnCoreSettings.TPat
                Case 1
                    pattern = FileFormat.ColumnCoreSettings.BPat
            End Select
            tosi = FileFormat.SignPlusGroup.TOSI
            sftp = FileFormat.SignPlusGroup.SFTp
            Select Case pattern
                Case "B"
                    If tosi = 0 Then
                        If sftp >= 1 And sftp <= 3 Then
                            pieceCount = 1
                        End If
                    ElseIf tosi = 1 AndAlso (sftp >= 1 And sftp <= 3) Then
                        pieceCount = 1
                        pointCount = 4
                    End If
                    pointCount = 8
                Case "P"
                    If tosi = 1 AndAlso (sftp >= 1 And sftp <= 3) Then
                        pieceCount = 1
                    End If
                    pointCount = 4
                Case "H"
                    If tosi = 0 Then
                        If sftp >= 1 And sftp <= 3 Then
                            pieceCount = 2
                        End If
                    ElseIf tosi = 1 AndAlso (sftp >= 1 And sftp <= 3) Then
                        pieceCount = 1
                    End If
                    pointCount = 8
                Case "T"
                    If tosi = 0 Then
                        Select Case sftp
                            Case 1, 2
                                pieceCount = 5
                                pointCount = 12
                            Case 3
                                pieceCount = 3
                                pointCount = 10
                        End Select
                    ElseIf tosi = 1 Then
                        Select Case sftp
                            Case 1, 3
                                pieceCount = 3
                                pointCount = 8
                            Case 2
                                pieceCount = 1
                                pointCount = 12
                        End Select
                    End If
                ' For "C", the 16 set first remains only when no TOSI and SFTp case below matches.
                Case "C"
                    pointCount = 16
                    If tosi = 0 Then
                        Select Case sftp
                            Case 1, 2
                                pieceCount = 8
                                pointCount = 8
                            Case 3
                                pieceCount = 4
                                pointCount = 10
                        End Select
                    ElseIf tosi = 1 Then
                        Select Case sftp
                            Case 1, 3
                                pieceCount = 3
                                pointCount = 8
                            Case 2
                                pieceCount = 1
                                pointCount = 16
                        End Select
                    End If
            End Select

        End Sub

        '板厚を取得
        Private Shared Function GetPieceThickness(ByVal flangeSize As Double) As Double

            ' Maps a flange thickness to a plate thickness one entry further along a fixed list: a
            ' value in [12, 16) gives 19, and 16 gives 22. Values below 6 give 9. From 40 below
            ' 105, the result is the lower bound of the value's 5-wide band plus 10, so 42 gives
            ' 50. Beyond that the band loop finds nothing and the floor of 9 applies. The Single
            ' result widens to Double on return.
            Dim base As Integer
            Dim thick As Single = 0
            Dim table(13) As Single
            table(1) = 4.5F
            table(2) = 6.0F
            table(3) = 9.0F
            table(4) = 12.0F
            table(5) = 16.0F
            table(6) = 19.0F
            table(7) = 22.0F
            table(8) = 25.0F
            table(9) = 28.0F
            table(10) = 32.0F
            table(11) = 36.0F
            table(12) = 40.0F
            table(13) = 45.0F
            If flangeSize <= 4.5 Then
                thick = table(2)
            ElseIf 4.5 <= flangeSize And flangeSize < 6 Then
                thick = table(3)
            ElseIf 6 <= flangeSize And flangeSize < 9 Then
                thick = table(4)
            ElseIf 9 <= flangeSize And flangeSize < 12 Then
                thick = table(5)
            ElseIf 12 <= flangeSize And flangeSize < 16 Then
                thick = table(6)
            ElseIf 16 <= flangeSize And flangeSize < 19 Then
                thick = table(7)
            ElseIf 19 <= flangeSize And flangeSize < 22 Then
                thick = table(8)
            ElseIf 22 <= flangeSize And flangeSize < 25 Then
                thick = table(9)
            ElseIf 25 <= flangeSize And flangeSize < 28 Then
                thick = table(10)
            ElseIf 28 <= flangeSize And flangeSize < 32 Then
                thick = table(11)
            ElseIf 32 <= flangeSize And flangeSize < 36 Then
                thick = table(12)
            ElseIf 36 <= flangeSize And flangeSize < 40 Then
                thick = table(13)
            Else
                ' At 40 and above, the band is searched in steps of 5, ending with the band that
                ' starts at 100.
                For base = 40 To 100 Step 5
                    If base <= flangeSize And flangeSize < base + 5 Then
                        thick = base + 10
                        Exit For
                    End If
                Next base
            End If
            ' Keeps the result at 9 or more, which also covers the 6 chosen for values up to 4.5.
            If thick < 9 Then thick = 9

            Return thick

        End Function

        '柱端部の断面を取得
        Private Shared Sub ExtractEndFace(ByVal partX(,) As Double, ByVal partY(,) As Double, ByVal partZ(,) As Double,
                                          ByRef faceX(,) As Double, ByRef faceY(,) As Double, ByRef faceZ(,) As Double, ByVal level As Integer)

            ' Reduces a column polygon to one end section. MergeColumnSections collapses each
            ' block of rows into one row. Level 0 then takes the first merged row and level 1 the
            ' last, copied into row 1 of face arrays 8 points wide. A first row with no points
            ' leaves the face arrays as passed in.
            If partX(1, 0) <> 0 Then
                Dim mergedX(0, 0) As Double
                Dim mergedY(0, 0) As Double
                Dim mergedZ(0, 0) As Double
                MergeColumnSections(partX, partY, partZ, mergedX, mergedY, mergedZ)
                ' The face arrays hold a single row 1, 8 points wide, whatever the merged width.
                ReDim faceX(1, 8), faceY(1, 8), faceZ(1, 8)
                Dim srcRow As Integer = 0
                Select Case level
                    Case 0
                        srcRow = 1
                    Case 1
                        srcRow = UBound(mergedX, 1)
                End Select
                ' A -1 row copies its header and four points. Other rows copy as many points as
                ' the header gives.
                If mergedX(srcRow, 0) = -1 Then
                    For pointIdx As Integer = 0 To 4
                        faceX(1, pointIdx) = mergedX(srcRow, pointIdx)
                        faceY(1, pointIdx) = mergedY(srcRow, pointIdx)
                        faceZ(1, pointIdx) = mergedZ(srcRow, pointIdx)
                    Next pointIdx
                Else
                    For pointIdx As Integer = 0 To CInt(mergedX(srcRow, 0))
                        faceX(1, pointIdx) = mergedX(srcRow, pointIdx)
                        faceY(1, pointIdx) = mergedY(srcRow, pointIdx)
                        faceZ(1, pointIdx) = mergedZ(srcRow, pointIdx)
                    Next pointIdx
                End If
                mergedX = Nothing
                mergedY = Nothing
                mergedZ = Nothing
            End If

        End Sub

        '柱の上下断面をまとめる
        Private Shared Sub MergeColumnSections(ByVal partX(,) As Double, ByVal partY(,) As Double, ByVal partZ(,) As Double,
                                               ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double)

            ' Collapses the column polygon's rows into one outline per block. Part 0 is the block
            ' for TPat. Part 1 is a BPat block, used only when the joint flag and position are
            ' nonzero and the position exceeds ANKSB. Part 2 is another BPat block, used when
            ' ANKSB is nonzero. Blocks follow one another in the source rows, each with as many
            ' rows as its pattern needs. It reads ColumnCoreSettings, ColumnCoreHatch.Joint and
            ' BasePlateSettings, which the caller sets first.
            Dim edge1 As Integer = 0, edge2 As Integer = 0, edge3 As Integer = 0
            Dim planeA As Double = 0.0
            Dim planeB As Double = 0.0
            Dim planeC As Double = 0.0
            Dim planeD As Double = 0.0
            Dim crossX As Double = 0.0
            Dim crossY As Double = 0.0
            Dim crossZ As Double = 0.0
            Dim fullLength As Double = 0.0
            Dim crossLength As Double = 0.0

            If UBound(partX, 1) <> 0 Then
                Dim sectionCounts(2) As Integer
                Dim sectionSides(2) As Integer
                Dim solidCount As Integer = 0
                Dim pointMax As Integer = 0
                Dim offset As Integer = 0
                Dim totalCount As Integer = 0
                Dim pieceIdx As Integer = 0
                Dim pointNum As Integer = 0
                Dim pattern As String = ""
                Dim bracket As Double = 0.0
                Dim xKei As String, yKei As String

                For part As Integer = 0 To 2
                    Select Case part
                        Case 0
                            pattern = FileFormat.ColumnCoreSettings.TPat
                            sectionSides(part) = 0
                        Case 1
                            pattern = FileFormat.ColumnCoreSettings.BPat
                            sectionSides(part) = 1
                            ' For example, a Joint.Pos of 300 with ANKSB 500 skips this block.
                            If FileFormat.ColumnCoreHatch.Joint.Flag = 0 Or FileFormat.ColumnCoreHatch.Joint.Pos = 0 Or FileFormat.ColumnCoreHatch.Joint.Pos <= FileFormat.BasePlateSettings.ANKSB Then
                                Continue For
                            End If
                        Case 2
                            pattern = FileFormat.ColumnCoreSettings.BPat
                            sectionSides(part) = 1
                            If FileFormat.BasePlateSettings.ANKSB = 0 Then
                                Continue For
                            End If
                    End Select
                    Select Case pattern
                        Case "H"
                            pieceIdx = 3
                        Case "B"
                            pieceIdx = 4
                        Case "P"
                            pieceIdx = 2
                        Case "T"
                            pieceIdx = 5
                        Case "C"
                            pieceIdx = 7
                    End Select
                    If part = 1 And totalCount + pieceIdx > UBound(partX, 1) Then
                        pattern = FileFormat.ColumnCoreSettings.BPat
                        sectionSides(part) = 1
                        Select Case pattern
                            Case "H"
                                pieceIdx = 3
                            Case "B"
                                pieceIdx = 4
                            Case "P"
                                pieceIdx = 2
                            Case "T"
                                pieceIdx = 5
                            Case "C"
                                pieceIdx = 7
                        End Select
                    End If
                    ' offset tracks the first source row of the next block. The output width is
                    ' the largest first-row point count among the used blocks, with -1 counted as
                    ' 4.
                    sectionCounts(part) = pieceIdx
                    totalCount += pieceIdx
                    solidCount += 1
                    pointNum = CInt(partX(offset + 1, 0))
                    If pointNum = -1 Then pointNum = 4
                    If pointMax < pointNum Then pointMax = pointNum
                    offset += sectionCounts(part)
                Next part

                ReDim outX(solidCount, pointMax), outY(solidCount, pointMax), outZ(solidCount, pointMax)
                xKei = ""
                yKei = ""
                pieceIdx = 0
                offset = 0
                Dim srcRow As Integer
                ' A second pass over the same blocks. Each used block becomes output row pieceIdx,
                ' with its header copied from the block's first row.
                For part As Integer = 0 To 2
                    If sectionCounts(part) <> 0 Then
                        Dim swapFlag As Integer
                        Dim sideIndex As Integer = sectionSides(part)
                        If sideIndex = 0 Then
                            pattern = FileFormat.ColumnCoreSettings.TPat
                            xKei = FileFormat.ColumnCoreSettings.TXShape.KEI
                            yKei = FileFormat.ColumnCoreSettings.TYShape.KEI
                        Else
                            pattern = FileFormat.ColumnCoreSettings.BPat
                            xKei = FileFormat.ColumnCoreSettings.BXShape.KEI
                            yKei = FileFormat.ColumnCoreSettings.BYShape.KEI
                        End If
                        pieceIdx += 1
                        outX(pieceIdx, 0) = partX(offset + 1, 0)
                        swapFlag = 0
                        Select Case pattern
                            ' For "H" and "B", points 1 and 2 of each face come from the block's
                            ' first row and points 3 and 4 from its second.
                            Case "H", "B"
                                For face As Integer = 0 To 1
                                    For ptIdx As Integer = 1 To 4
                                        If ptIdx < 3 Then
                                            srcRow = 1 + offset
                                        Else
                                            srcRow = 2 + offset
                                        End If
                                        outX(pieceIdx, ptIdx + 4 * face) = partX(srcRow, ptIdx + 4 * face)
                                        outY(pieceIdx, ptIdx + 4 * face) = partY(srcRow, ptIdx + 4 * face)
                                        outZ(pieceIdx, ptIdx + 4 * face) = partZ(srcRow, ptIdx + 4 * face)
                                    Next ptIdx
                                Next face

                            ' For "P", the first row's header and four points are copied
                            ' unchanged.
                            Case "P"
                                For ptIdx As Integer = 0 To 4
                                    outX(pieceIdx, ptIdx) = partX(1 + offset, ptIdx)
                                    outY(pieceIdx, ptIdx) = partY(1 + offset, ptIdx)
                                    outZ(pieceIdx, ptIdx) = partZ(1 + offset, ptIdx)
                                Next ptIdx

                            ' For "T", the outline is built as for "H", then on each face the
                            ' edges 1-2 and 3-4 are clipped to a plane from the block's fourth
                            ' row. swapFlag is set when the bracket value for a listed KEI is
                            ' negative, and it reverses each edge so the other end is replaced.
                            Case "T"
                                swapFlag = 0
                                Select Case xKei
                                    Case "H", "BH", "HY", "SH"
                                        If sectionSides(part) = 0 Then
                                            bracket = FileFormat.ColumnCoreSettings.TKbr.FY
                                        Else
                                            bracket = FileFormat.ColumnCoreSettings.BKbr.FY
                                        End If
                                        If bracket < 0 Then swapFlag = 1
                                End Select
                                Select Case yKei
                                    Case "H", "BH", "HY", "SH"
                                        If sectionSides(part) = 0 Then
                                            bracket = FileFormat.ColumnCoreSettings.TKbr.FX
                                        Else
                                            bracket = FileFormat.ColumnCoreSettings.BKbr.FX
                                        End If
                                        If bracket < 0 Then swapFlag = 1
                                End Select
                                CoordTool.CalcMartinNewell(partX(4 + offset, 3), partY(4 + offset, 3), partZ(4 + offset, 3), partX(4 + offset, 4), partY(4 + offset, 4), partZ(4 + offset, 4), partX(4 + offset, 8), partY(4 + offset, 8), partZ(4 + offset, 8), planeA, planeB, planeC, planeD)
                                For face As Integer = 0 To 1
                                    For ptIdx As Integer = 1 To 4
                                        If ptIdx < 3 Then
                                            srcRow = 1 + offset
                                        Else
                                            srcRow = 2 + offset
                                        End If
                                        outX(pieceIdx, ptIdx + 4 * face) = partX(srcRow, ptIdx + 4 * face)
                                        outY(pieceIdx, ptIdx + 4 * face) = partY(srcRow, ptIdx + 4 * face)
                                        outZ(pieceIdx, ptIdx + 4 * face) = partZ(srcRow, ptIdx + 4 * face)
                                    Next ptIdx
                                    For ptIdx As Integer = 1 To 3 Step 2
                                        Dim fromPt As Integer = ptIdx + 4 * face
                                        Dim toPt As Integer = ptIdx + 1 + 4 * face
                                        If swapFlag = 1 Then
                                            CoordTool.SwapValue(fromPt, toPt)
                                        End If
                                        ' Without the swap, the crossing replaces point 2 of edge
                                        ' 1-2 and point 3 of edge 3-4; with the swap it replaces
                                        ' points 1 and 4.
                                        If CoordTool.CalcCrossLinePlane(outX(pieceIdx, fromPt), outY(pieceIdx, fromPt), outZ(pieceIdx, fromPt), outX(pieceIdx, toPt), outY(pieceIdx, toPt), outZ(pieceIdx, toPt), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                            Select Case ptIdx
                                                Case 1
                                                    outX(pieceIdx, toPt) = crossX
                                                    outY(pieceIdx, toPt) = crossY
                                                    outZ(pieceIdx, toPt) = crossZ
                                                Case 3
                                                    outX(pieceIdx, fromPt) = crossX
                                                    outY(pieceIdx, fromPt) = crossY
                                                    outZ(pieceIdx, fromPt) = crossZ
                                            End Select
                                        End If
                                    Next ptIdx
                                Next face

                            ' For "C", each of the four corners is where an edge of one block row
                            ' crosses a face plane of another row. If the first crossing lies
                            ' within the edge's length from edge1, the plane switches to the face
                            ' through edge2, edge3 and edge3 + 4 of that row. The crossing on each
                            ' face then becomes corner and corner + 4.
                            Case "C"
                                For corner As Integer = 1 To 4
                                    Select Case corner
                                        Case 1
                                            CoordTool.CalcMartinNewell(partX(2 + offset, 3), partY(2 + offset, 3), partZ(2 + offset, 3), partX(2 + offset, 4), partY(2 + offset, 4), partZ(2 + offset, 4), partX(2 + offset, 8), partY(2 + offset, 8), partZ(2 + offset, 8), planeA, planeB, planeC, planeD)
                                            srcRow = 4 + offset
                                            edge1 = 2 : edge2 = 1 : edge3 = 4
                                        Case 2
                                            CoordTool.CalcMartinNewell(partX(4 + offset, 1), partY(4 + offset, 1), partZ(4 + offset, 1), partX(4 + offset, 2), partY(4 + offset, 2), partZ(4 + offset, 2), partX(4 + offset, 6), partY(4 + offset, 6), partZ(4 + offset, 6), planeA, planeB, planeC, planeD)
                                            srcRow = 1 + offset
                                            edge1 = 2 : edge2 = 1 : edge3 = 4
                                        Case 3
                                            CoordTool.CalcMartinNewell(partX(1 + offset, 1), partY(1 + offset, 1), partZ(1 + offset, 1), partX(1 + offset, 2), partY(1 + offset, 2), partZ(1 + offset, 2), partX(1 + offset, 6), partY(1 + offset, 6), partZ(1 + offset, 6), planeA, planeB, planeC, planeD)
                                            srcRow = 5 + offset
                                            edge1 = 4 : edge2 = 3 : edge3 = 2
                                        Case 4
                                            CoordTool.CalcMartinNewell(partX(5 + offset, 3), partY(5 + offset, 3), partZ(5 + offset, 3), partX(5 + offset, 4), partY(5 + offset, 4), partZ(5 + offset, 4), partX(5 + offset, 8), partY(5 + offset, 8), partZ(5 + offset, 8), planeA, planeB, planeC, planeD)
                                            srcRow = 2 + offset
                                            edge1 = 4 : edge2 = 3 : edge3 = 2
                                    End Select
                                    fullLength = Math.Sqrt((partX(srcRow, edge1) - partX(srcRow, edge2)) ^ 2 + (partY(srcRow, edge1) - partY(srcRow, edge2)) ^ 2 + (partZ(srcRow, edge1) - partZ(srcRow, edge2)) ^ 2)
                                    If CoordTool.CalcCrossLinePlane(partX(srcRow, edge1), partY(srcRow, edge1), partZ(srcRow, edge1), partX(srcRow, edge2), partY(srcRow, edge2), partZ(srcRow, edge2), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                        crossLength = Math.Sqrt((partX(srcRow, edge1) - crossX) ^ 2 + (partY(srcRow, edge1) - crossY) ^ 2 + (partZ(srcRow, edge1) - crossZ) ^ 2)
                                        If fullLength > crossLength Then
                                            CoordTool.CalcMartinNewell(partX(srcRow, edge2), partY(srcRow, edge2), partZ(srcRow, edge2), partX(srcRow, edge3), partY(srcRow, edge3), partZ(srcRow, edge3), partX(srcRow, edge3 + 4), partY(srcRow, edge3 + 4), partZ(srcRow, edge3 + 4), planeA, planeB, planeC, planeD)
                                        End If
                                    End If
                                    For face As Integer = 0 To 1
                                        If CoordTool.CalcCrossLinePlane(partX(srcRow, edge1 + 4 * face), partY(srcRow, edge1 + 4 * face), partZ(srcRow, edge1 + 4 * face), partX(srcRow, edge2 + 4 * face), partY(srcRow, edge2 + 4 * face), partZ(srcRow, edge2 + 4 * face), planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                            outX(pieceIdx, corner + 4 * face) = crossX
                                            outY(pieceIdx, corner + 4 * face) = crossY
                                            outZ(pieceIdx, corner + 4 * face) = crossZ
                                        End If
                                    Next face
                                Next corner
                        End Select
                        offset += sectionCounts(part)
                    End If
                Next part
            End If

        End Sub

        '梁との交差位置から切断面を求める
        Private Shared Sub FindCutPlanes(ByVal girderX(,) As Double, ByVal girderY(,) As Double, ByVal girderZ(,) As Double,
                                         ByVal faceX(,) As Double, ByVal faceY(,) As Double, ByVal faceZ(,) As Double,
                                         ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double, ByRef outSide() As Integer)

            ' Turns each girder tool row into a cut at the height where the girder meets the
            ' column end face. It finds the face the girder hits and intersects the girder's four
            ' long edges with that face's plane. It keeps the midpoints of edge pairs 1-4 and 2-3
            ' as the cut's two points. Cuts within 25 of an earlier one in both heights are
            ' dropped, the rest are sorted from the top down, and placementMode then swaps each
            ' average height for one edge's height.
            Dim idx As Integer = 0
            Dim other As Integer = 0
            Dim cutCount As Integer = 0
            Dim face1 As Integer = 0
            Dim face2 As Integer = 0
            Dim offset As Double = 0.0
            Dim p1X As Double = 0.0, p1Y As Double = 0.0, p1Z As Double = 0.0
            Dim p2X As Double = 0.0, p2Y As Double = 0.0, p2Z As Double = 0.0
            Dim p3X As Double = 0.0, p3Y As Double = 0.0, p3Z As Double = 0.0
            Dim planeA As Double = 0.0
            Dim planeB As Double = 0.0
            Dim planeC As Double = 0.0
            Dim planeD As Double = 0.0
            Dim hitX As Double = 0.0
            Dim hitY As Double = 0.0
            Dim hitZ As Double = 0.0
            Dim midB As Double = 0.0
            Dim srcIndex() As Integer
            Dim sumX(,) As Double, sumY(,) As Double, sumZ(,) As Double
            Dim hitXs(,) As Double, hitYs(,) As Double, hitZs(,) As Double
            Dim side As Integer = 0
            Dim face As Integer = 0
            Dim faceCount As Integer = 0
            ' Work arrays are sized to the number of tool rows, since each row adds at most one
            ' cut.
            Dim rowMax As Integer = UBound(girderX, 1)
            ReDim sumX(rowMax, 2), sumY(rowMax, 2), sumZ(rowMax, 2)
            ReDim srcIndex(rowMax)
            ReDim hitXs(rowMax, 4), hitYs(rowMax, 4), hitZs(rowMax, 4)
            cutCount = 0
            Dim ptA As Integer, ptB As Integer
            Dim q1X As Double = 0, q1Y As Double = 0, q1Z As Double = 0
            Dim q2X As Double = 0, q2Y As Double = 0, q2Z As Double = 0
            Dim q3X As Double = 0, q3Y As Double = 0, q3Z As Double = 0
            Dim edgeFrom As Integer, edgeTo As Integer, found As Integer
            Dim midA As Double

            For idx = 1 To UBound(girderX, 1)
                side = CInt(girderY(idx, 0))
                ' An outline face with a positive point count uses FindNearestFace. Its plane
                ' passes through two consecutive front points and the back point of the second.
                If faceX(1, 0) > 0 Then
                    face = FindNearestFace(girderX, girderY, girderZ, faceX, faceY, faceZ, idx, side, faceCount)
                    If face > 0 Then
                        face1 = face
                        face2 = face1 + 1
                        ' face2 wraps from the last face to the first, so face 4 of 4 pairs with
                        ' face 1.
                        If face2 > faceCount Then face2 = 1
                        CoordTool.CalcMartinNewell(faceX(1, face1), faceY(1, face1), faceZ(1, face1), faceX(1, face2), faceY(1, face2), faceZ(1, face2), faceX(1, face2 + 4), faceY(1, face2 + 4), faceZ(1, face2 + 4), planeA, planeB, planeC, planeD)
                    End If
                ElseIf faceX(1, 0) = -1 Then
                    ' A -1 face carries a distance in its Y header. Three points are built from
                    ' the face points, shifted by that distance along the girder's edge 1-2 (sides
                    ' 1 and 3) or 5-6 (sides 2 and 4). The normal is flipped so that A <= 0 on
                    ' side 1, A >= 0 on side 2, and likewise B on sides 3 and 4. The points are
                    ' then moved along the normal by the distance to give the final plane, and
                    ' face becomes -1.
                    offset = faceY(1, 0)
                    If side = 1 Or side = 3 Then
                        ptA = 1
                        ptB = 2
                    Else
                        ptA = 5
                        ptB = 6
                    End If
                    CoordTool.CalcMove3D(faceX(1, 1), faceY(1, 1), faceZ(1, 1), girderX(idx, ptA), girderY(idx, ptA), girderZ(idx, ptA), girderX(idx, ptB), girderY(idx, ptB), girderZ(idx, ptB), offset, p1X, p1Y, p1Z)
                    CoordTool.CalcMove3D(faceX(1, 1), faceY(1, 1), faceZ(1, 1), girderX(idx, ptA), girderY(idx, ptA), girderZ(idx, ptA), girderX(idx, ptB), girderY(idx, ptB), girderZ(idx, ptB), -offset, p2X, p2Y, p2Z)
                    CoordTool.CalcMove3D(faceX(1, 2), faceY(1, 2), faceZ(1, 2), girderX(idx, ptA), girderY(idx, ptA), girderZ(idx, ptA), girderX(idx, ptB), girderY(idx, ptB), girderZ(idx, ptB), -offset, p3X, p3Y, p3Z)
                    CoordTool.CalcMartinNewell(p1X, p1Y, p1Z, p2X, p2Y, p2Z, p3X, p3Y, p3Z, planeA, planeB, planeC, planeD)
                    If side = 1 And planeA > 0 Or side = 2 And planeA < 0 Then
                        planeA = -planeA
                        planeB = -planeB
                        planeC = -planeC
                    End If
                    If side = 3 And planeB > 0 Or side = 4 And planeB < 0 Then
                        planeA = -planeA
                        planeB = -planeB
                        planeC = -planeC
                    End If
                    CoordTool.CalcMove3D(p1X, p1Y, p1Z, 0, 0, 0, planeA, planeB, planeC, offset, q1X, q1Y, q1Z)
                    CoordTool.CalcMove3D(p2X, p2Y, p2Z, 0, 0, 0, planeA, planeB, planeC, offset, q2X, q2Y, q2Z)
                    CoordTool.CalcMove3D(p3X, p3Y, p3Z, 0, 0, 0, planeA, planeB, planeC, offset, q3X, q3Y, q3Z)
                    CoordTool.CalcMartinNewell(q1X, q1Y, q1Z, q2X, q2Y, q2Z, q3X, q3Y, q3Z, planeA, planeB, planeC, planeD)
                    face = -1
                End If
                ' Each long edge runs from corner i to corner i + 4, reversed for sides 1 and 3.
                ' An edge that misses the plane keeps a hit of 0.
                If face <> 0 Then
                    For corner As Integer = 1 To 4
                        edgeFrom = corner
                        edgeTo = corner + 4
                        If side = 1 Or side = 3 Then
                            CoordTool.SwapValue(edgeFrom, edgeTo)
                        End If
                        If CoordTool.CalcCrossLinePlane(girderX(idx, edgeFrom), girderY(idx, edgeFrom), girderZ(idx, edgeFrom), girderX(idx, edgeTo), girderY(idx, edgeTo), girderZ(idx, edgeTo), planeA, planeB, planeC, planeD, hitX, hitY, hitZ) <> -1 Then
                            hitXs(idx, corner) = hitX
                            hitYs(idx, corner) = hitY
                            hitZs(idx, corner) = hitZ
                        End If
                    Next corner
                    found = 0
                    ' Duplicate check on the averaged heights. For example, an existing cut at
                    ' 3000 and 3000 absorbs a new one at 3010 and 2990, but 3030 and 2990 starts a
                    ' new cut. The first matching cut ends the search.
                    midA = (hitZs(idx, 1) + hitZs(idx, 4)) / 2
                    midB = (hitZs(idx, 2) + hitZs(idx, 3)) / 2
                    For other = 1 To cutCount
                        If sumZ(other, 1) = midA And sumZ(other, 2) = midB Then
                            found = 1
                            Exit For
                        End If
                        If Math.Abs(sumZ(other, 1) - midA) <= 25 And Math.Abs(sumZ(other, 2) - midB) <= 25 Then
                            found = 1
                            Exit For
                        End If
                    Next other
                    If found = 0 Then
                        ' A new cut stores side and face in column 0 and records its tool row for
                        ' the placement step and outSide.
                        cutCount += 1
                        sumX(cutCount, 0) = side
                        sumY(cutCount, 0) = face
                        sumX(cutCount, 1) = (hitXs(idx, 1) + hitXs(idx, 4)) / 2
                        sumX(cutCount, 2) = (hitXs(idx, 2) + hitXs(idx, 3)) / 2
                        sumY(cutCount, 1) = (hitYs(idx, 1) + hitYs(idx, 4)) / 2
                        sumY(cutCount, 2) = (hitYs(idx, 2) + hitYs(idx, 3)) / 2
                        sumZ(cutCount, 1) = (hitZs(idx, 1) + hitZs(idx, 4)) / 2
                        sumZ(cutCount, 2) = (hitZs(idx, 2) + hitZs(idx, 3)) / 2
                        srcIndex(cutCount) = idx
                    End If
                End If
            Next idx

            '高さ順に並べ替え
            For idx = 1 To cutCount
                ' An exchange sort that puts higher cuts first, swapping a pair when either height
                ' of the earlier one is lower. srcIndex is swapped inside the column loop three
                ' times, which leaves it swapped once.
                For other = idx + 1 To cutCount
                    If sumZ(idx, 1) < sumZ(other, 1) Or sumZ(idx, 2) < sumZ(other, 2) Then
                        For col As Integer = 0 To 2
                            CoordTool.SwapValue(sumX(idx, col), sumX(other, col))
                            CoordTool.SwapValue(sumY(idx, col), sumY(other, col))
                            CoordTool.SwapValue(sumZ(idx, col), sumZ(other, col))
                            CoordTool.SwapValue(srcIndex(idx), srcIndex(other))
                        Next col
                    End If
                Next other
            Next idx

            ' In mode 1 the top cut takes the heights of edges 4 and 3 and the bottom cut those of
            ' edges 1 and 2. An inner cut takes edges 4 and 3 when its tool row is even, and edges
            ' 1 and 2 when odd. Mode 2 reverses each choice. X and Y keep the averaged points.
            Select Case placementMode
                Case 1
                    idx = 1
                    sumZ(idx, 1) = hitZs(srcIndex(idx), 4)
                    sumZ(idx, 2) = hitZs(srcIndex(idx), 3)
                    idx = cutCount
                    sumZ(idx, 1) = hitZs(srcIndex(idx), 1)
                    sumZ(idx, 2) = hitZs(srcIndex(idx), 2)
                    For idx = 2 To cutCount - 1
                        If srcIndex(idx) Mod 2 = 0 Then
                            sumZ(idx, 1) = hitZs(srcIndex(idx), 4)
                            sumZ(idx, 2) = hitZs(srcIndex(idx), 3)
                        Else
                            sumZ(idx, 1) = hitZs(srcIndex(idx), 1)
                            sumZ(idx, 2) = hitZs(srcIndex(idx), 2)
                        End If
                    Next idx
                Case 2
                    idx = 1
                    sumZ(idx, 1) = hitZs(srcIndex(idx), 1)
                    sumZ(idx, 2) = hitZs(srcIndex(idx), 2)
                    idx = cutCount
                    sumZ(idx, 1) = hitZs(srcIndex(idx), 4)
                    sumZ(idx, 2) = hitZs(srcIndex(idx), 3)
                    For idx = 2 To cutCount - 1
                        If srcIndex(idx) Mod 2 = 0 Then
                            sumZ(idx, 1) = hitZs(srcIndex(idx), 1)
                            sumZ(idx, 2) = hitZs(srcIndex(idx), 2)
                        Else
                            sumZ(idx, 1) = hitZs(srcIndex(idx), 4)
                            sumZ(idx, 2) = hitZs(srcIndex(idx), 3)
                        End If
                    Next idx
            End Select

            ' Outputs are sized to the cuts kept. outSide is 1 for an even tool row and 2 for an
            ' odd one, and StitchColumnJoint receives it as cutSide.
            ReDim outX(cutCount, 2), outY(cutCount, 2), outZ(cutCount, 2)
            ReDim outSide(cutCount)
            For idx = 1 To cutCount
                For col As Integer = 0 To 2
                    outX(idx, col) = sumX(idx, col)
                    outY(idx, col) = sumY(idx, col)
                    outZ(idx, col) = sumZ(idx, col)
                Next col
                If srcIndex(idx) Mod 2 = 0 Then
                    outSide(idx) = 1
                Else
                    outSide(idx) = 2
                End If
            Next idx
            hitXs = Nothing
            hitYs = Nothing
            hitZs = Nothing
            sumX = Nothing
            sumY = Nothing
            sumZ = Nothing

        End Sub

        '梁の中心線に最も近い柱の面を求める
        Private Shared Function FindNearestFace(ByVal girderX(,) As Double, ByVal girderY(,) As Double, ByVal girderZ(,) As Double,
                                                ByVal faceX(,) As Double, ByVal faceY(,) As Double, ByVal faceZ(,) As Double,
                                                ByVal index As Integer, ByVal side As Integer, ByRef faceCount As Integer) As Integer

            ' Returns the column face whose plane the girder centre line crosses nearest the
            ' line's end. When the opposite face is also crossed, a crossing counts only if its
            ' distance from the line's start is at most half the distance between the two
            ' crossings. Returns 0 when no face qualifies. faceCount is reported as half the
            ' outline's point count.
            Dim result As Integer = 0
            Dim startX As Double = 0.0
            Dim startY As Double = 0.0
            Dim startZ As Double = 0.0
            Dim endX As Double = 0.0
            Dim endY As Double = 0.0
            Dim endZ As Double = 0.0
            Dim planeA As Double = 0, planeB As Double = 0, planeC As Double = 0, planeD As Double = 0
            Dim hitX As Double = 0, hitY As Double = 0, hitZ As Double = 0
            Dim oppA As Double = 0, oppB As Double = 0, oppC As Double = 0, oppD As Double = 0
            Dim oppX As Double = 0, oppY As Double = 0, oppZ As Double = 0
            Dim nearest As Double
            Dim face1 As Integer, face2 As Integer, opp1 As Integer, opp2 As Integer

            ' The centre line runs between the average of corners 1 to 4 and the average of
            ' corners 5 to 8. It is reversed for sides 1 and 3, so the start and end roles swap.
            For corner As Integer = 1 To 4
                startX += girderX(index, corner)
                startY += girderY(index, corner)
                startZ += girderZ(index, corner)
                endX += girderX(index, corner + 4)
                endY += girderY(index, corner + 4)
                endZ += girderZ(index, corner + 4)
            Next corner
            startX /= 4
            startY /= 4
            startZ /= 4
            endX /= 4
            endY /= 4
            endZ /= 4
            If side = 1 Or side = 3 Then
                CoordTool.SwapValue(startX, endX)
                CoordTool.SwapValue(startY, endY)
                CoordTool.SwapValue(startZ, endZ)
            End If
            result = 0
            ' Any finite distance is below this starting value, so the first crossing that passes
            ' the test is taken.
            nearest = Single.MaxValue
            If faceX(1, 0) > 0 Then
                ' For example, an 8-point outline has 4 faces.
                faceCount = CInt(faceX(1, 0) / 2)
                For faceIdx As Integer = 1 To faceCount
                    face1 = faceIdx
                    face2 = face1 + 1
                    If face2 > faceCount Then face2 = 1
                    CoordTool.CalcMartinNewell(faceX(1, face1), faceY(1, face1), faceZ(1, face1), faceX(1, face2), faceY(1, face2), faceZ(1, face2), faceX(1, face2 + 4), faceY(1, face2 + 4), faceZ(1, face2 + 4), planeA, planeB, planeC, planeD)
                    ' CalcCrossLinePlane returns -1 when the line misses this face, and likewise
                    ' for the opposite face below.
                    Dim hitFlag As Integer = CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, hitX, hitY, hitZ)
                    opp1 = face1
                    Dim oppFlag As Integer
                    ' The opposite face lies faceCount / 2 steps further on, wrapping past the
                    ' last. With 4 faces, face 1 pairs with face 3 and face 4 with face 2.
                    For stepIdx As Double = 1 To faceCount / 2
                        opp1 += 1
                        If opp1 > faceCount Then opp1 = 1
                    Next stepIdx
                    opp2 = opp1 + 1
                    If opp2 > faceCount Then opp2 = 1
                    CoordTool.CalcMartinNewell(faceX(1, opp1), faceY(1, opp1), faceZ(1, opp1), faceX(1, opp2), faceY(1, opp2), faceZ(1, opp2), faceX(1, opp2 + 4), faceY(1, opp2 + 4), faceZ(1, opp2 + 4), oppA, oppB, oppC, oppD)
                    oppFlag = CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, oppA, oppB, oppC, oppD, oppX, oppY, oppZ)
                    If hitFlag <> -1 Then
                        Dim endDistance As Double = Math.Sqrt((endX - hitX) ^ 2 + (endY - hitY) ^ 2 + (endZ - hitZ) ^ 2)
                        If nearest > endDistance Then
                            If oppFlag <> -1 Then
                                Dim startDistance As Double = Math.Sqrt((startX - hitX) ^ 2 + (startY - hitY) ^ 2 + (startZ - hitZ) ^ 2)
                                Dim halfWidth As Double = Math.Sqrt((oppX - hitX) ^ 2 + (oppY - hitY) ^ 2 + (oppZ - hitZ) ^ 2) / 2
                                ' For example, crossings 600 apart put the limit at 300, so a line
                                ' starting 250 from this face's crossing qualifies. The 0.000001
                                ' margin absorbs rounding.
                                If startDistance <= halfWidth + 0.000001 Then
                                    result = faceIdx
                                    nearest = endDistance
                                End If
                            Else
                                result = faceIdx
                                nearest = endDistance
                            End If
                        End If
                    End If
                Next faceIdx
            End If

            Return result

        End Function

    End Class

End Namespace
