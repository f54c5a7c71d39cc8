' Geometry helpers for a grid of nodes held in the shared Poly3D.PolyNodes array, which is indexed
' from 1 and in which a node's GroupID, when it falls within the array, redirects to the entry
' that stands for it. Lookups by node id or by grid index read that array. FindNearestNodes chains
' a scan over the array with walks along each axis and CoordTool distance functions, to find a
' nearest node or grid line within Tolerance. The remaining methods read no grid state: they build
' three-vector frames from a segment, move points along two directions, project, rotate and clip
' the eight corner points or segment rows of a cell against planes, and compute a 2D direction
' angle. Grid bounds come from Nspx, Nspy and Nspz in Poly3D.AllData.
Namespace GarroLor
Partial Public Class CalcSub

    Friend Const SnapTolerance As Double = 0.01
    ''' <summary>
    ''' Distance limit used by FindNearestNodes both to accept the nearest node on its own and to
    ''' accept a grid line; being Shared and writable, a change here alters every later search.
    ''' </summary>
    Friend Shared Tolerance As Double = 450.0

    ''' <summary>
    ''' Resolves a node index to the node it stands for: when the node's GroupID lies in
    ''' 1..UBound(PolyNodes) the entry at that GroupID is returned, otherwise the entry itself. For
    ''' example, node 7 with GroupID 3 yields node 3's record, while GroupID 0 or a GroupID past the
    ''' array end keeps index 7. Only one hop is taken, so a GroupID that points at another grouped
    ''' node is not followed further.
    ''' </summary>
    Public Shared Function GetPolyNode(ByVal NodeID As Integer) As FileFormat.KEINODExStructure
        Dim index As Integer = NodeID
        If (0 < Poly3D.PolyNodes(index).Node.GroupID And Poly3D.PolyNodes(index).Node.GroupID <= UBound(Poly3D.PolyNodes)) Then
            index = Poly3D.PolyNodes(index).Node.GroupID
        End If
        Return Poly3D.PolyNodes(index).Node
    End Function

    ''' <summary>
    ''' Linear scan of PolyNodes from index 1 for an entry whose grid indices X, Y and Z equal the
    ''' arguments. There is no early exit, so when several entries share a position the last one
    ''' wins. Returns Nothing when no entry matches, and applies no GroupID redirection.
    ''' </summary>
    Friend Shared Function FindNodeByCoords(ByVal gridX As Integer, ByVal gridY As Integer, ByVal gridZ As Integer) As Poly3D.PolyNodeClass '格子点情報を取得する
        Dim index As Integer
        Dim result As Poly3D.PolyNodeClass
        result = Nothing

        For index = 1 To UBound(Poly3D.PolyNodes)
            If (Poly3D.PolyNodes(index).X = gridX And Poly3D.PolyNodes(index).Y = gridY And Poly3D.PolyNodes(index).Z = gridZ) Then
                result = Poly3D.PolyNodes(index).Clone
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The used slots of the result start at 1, and slot 0 stays Nothing. The array has length 1
    ''' when no in-range node exists and length 2 when it holds the nearest node's representative.
    ''' It has length 3 when that node is farther than Tolerance and a line toward one of its six
    ''' axis neighbours passes within Tolerance of the point; slot 2 then holds that neighbour.
    ''' Callers tell the cases apart by UBound.
    ''' </summary>
    Friend Shared Function FindNearestNodes(ByVal posX As Double, ByVal posY As Double, ByVal posZ As Double) As Poly3D.PolyNodeClass()

        Dim index As Integer
        Dim found As Boolean = False
        Dim minDist As Double = Double.MaxValue
        Dim dist As Double = Nothing
        ' ReDim below replaces this array each time a nearer node turns up, so its initial
        ' contents never reach the caller unless nothing is in range.
        Dim nodes As Poly3D.PolyNodeClass() = New Poly3D.PolyNodeClass(0) {}

        For index = 1 To UBound(Poly3D.PolyNodes)
            ' Grid indices 0 through Nsp+1 on each axis are searched; anything outside that range
            ' is skipped.
            If (Poly3D.PolyNodes(index).X < 0 Or Poly3D.AllData.Nspx + 1 < Poly3D.PolyNodes(index).X) Then GoTo NextLoop     'X座標外は除外
            If (Poly3D.PolyNodes(index).Y < 0 Or Poly3D.AllData.Nspy + 1 < Poly3D.PolyNodes(index).Y) Then GoTo NextLoop     'Y座標外は除外
            If (Poly3D.PolyNodes(index).Z < 0 Or Poly3D.AllData.Nspz + 1 < Poly3D.PolyNodes(index).Z) Then GoTo NextLoop     'Z座標外は除外

            dist = CoordTool.PointPointDist3D(posX, posY, posZ, Poly3D.PolyNodes(index).Node.PosiX, Poly3D.PolyNodes(index).Node.PosiY, Poly3D.PolyNodes(index).Node.PosiZ)
            ' The strict comparison keeps the first node found at a tied distance.
            If (minDist > dist) Then
                minDist = dist
                Dim nodeIndex As Integer = index
                ' The stored node is the GroupID representative, while minDist keeps the distance
                ' to the scanned node itself, whose position may differ from the representative's.
                If (0 < Poly3D.PolyNodes(nodeIndex).Node.GroupID And Poly3D.PolyNodes(nodeIndex).Node.GroupID <= UBound(Poly3D.PolyNodes)) Then
                    nodeIndex = Poly3D.PolyNodes(nodeIndex).Node.GroupID
                End If
                ' ReDim without Preserve drops any earlier candidate, so only the current nearest
                ' one survives.
                ReDim nodes(1)
                nodes(1) = Poly3D.PolyNodes(nodeIndex).Clone
                found = True
            End If
NextLoop:
        Next
        ' Example with Tolerance 450: a nearest node 300 away is returned alone, while one 600
        ' away starts the line search below. Nothing is searched when no node was in range.
        If (found AndAlso minDist > Tolerance) Then
            'X、Y、Z軸によるマッピングを行う
            Dim basePoint As New CoordTool.Point3D(nodes(1).Node.PosiX, nodes(1).Node.PosiY, nodes(1).Node.PosiZ)
            ' baseId is compared with each neighbour's resolved id, so that a neighbour belonging
            ' to the same group as the base does not form a line.
            Dim baseId As Integer = nodes(1).Node.ID
            If (0 < nodes(1).Node.GroupID And nodes(1).Node.GroupID <= UBound(Poly3D.PolyNodes)) Then
                baseId = nodes(1).Node.GroupID
            End If
            Dim gridX As Integer = nodes(1).X
            Dim gridY As Integer = nodes(1).Y
            Dim gridZ As Integer = nodes(1).Z
            ' minDist is reset here, so from now on it tracks line distances rather than node
            ' distances.
            minDist = Double.MaxValue
            Dim direction As Integer
            For direction = 1 To 6
                Dim neighbor As New Poly3D.PolyNodeClass
                Select Case direction
                    ' Each case walks the grid outward from the base node's grid position along
                    ' one axis and direction, passing the base node's ID as the id the walk tests
                    ' against.
                    Case 1 : neighbor = FindNeighborAlongX(nodes(1).Node.ID, gridX, gridY, gridZ, 1)    'X方向
                    Case 2 : neighbor = FindNeighborAlongX(nodes(1).Node.ID, gridX, gridY, gridZ, -1)
                    Case 3 : neighbor = FindNeighborAlongY(nodes(1).Node.ID, gridX, gridY, gridZ, 1)    'Y方向
                    Case 4 : neighbor = FindNeighborAlongY(nodes(1).Node.ID, gridX, gridY, gridZ, -1)
                    Case 5 : neighbor = FindNeighborAlongZ(nodes(1).Node.ID, gridX, gridY, gridZ, 1)    'Z方向
                    Case 6 : neighbor = FindNeighborAlongZ(nodes(1).Node.ID, gridX, gridY, gridZ, -1)
                End Select
                ' A walk that reaches the grid edge before looking up any in-range node can come
                ' back as Nothing; that direction is then skipped.
                If (neighbor Is Nothing) Then GoTo NextLoop2
                Dim neighborPoint As New CoordTool.Point3D(neighbor.Node.PosiX, neighbor.Node.PosiY, neighbor.Node.PosiZ)
                Dim neighborId As Integer = neighbor.Node.ID
                If (0 < neighbor.Node.GroupID And neighbor.Node.GroupID <= UBound(Poly3D.PolyNodes)) Then
                    neighborId = neighbor.Node.GroupID
                End If
                If (Not (baseId = neighborId)) Then
                    ' Distance from the query point to the line through the base node and the
                    ' neighbour. Only a line within Tolerance and closer than every earlier one
                    ' replaces slot 2.
                    dist = CoordTool.LinePointDist3D(basePoint, neighborPoint, New CoordTool.Point3D(posX, posY, posZ))
                    If (minDist > dist And dist <= Tolerance) Then '一番近いラインを見つけて設定する。
                        minDist = dist
                        ' Preserve keeps slot 1, and slot 2 is overwritten whenever a later line
                        ' is closer.
                        ReDim Preserve nodes(2)
                        nodes(2) = neighbor.Clone
                    End If
                End If
NextLoop2:
            Next

        End If
        Return nodes
    End Function

    ''' <summary>
    ''' Steps from gridX by stepDir (+1 or -1) one grid cell at a time, looking up the node at each
    ''' position. It stops at the first node whose GroupID is 0, provided groupId is non-zero. The
    ''' upward walk stops past Nspx+1 and the downward walk below 1, so index 0 is never visited.
    ''' Every position the walk reaches must hold a node, since node.Node is read without a Nothing
    ''' check. If a bound is hit first, the last node looked up is returned.
    ''' </summary>
    Private Shared Function FindNeighborAlongX(ByVal groupId As Integer, ByVal gridX As Integer, ByVal gridY As Integer, ByVal gridZ As Integer, ByVal stepDir As Integer) As Poly3D.PolyNodeClass 'X軸方向
        Dim offset As Integer
        Dim found As Boolean
        ' This first lookup is what comes back when the loop exits on its first bound check, e.g.
        ' gridX = Nspx+1 with stepDir +1.
        Dim node As Poly3D.PolyNodeClass = FindNodeByCoords(gridX + stepDir, gridY, gridZ)
        offset = stepDir
        found = False
        Do
            If (Math.Sign(stepDir) > 0) Then
                If (Poly3D.AllData.Nspx + 1 < gridX + offset) Then Exit Do
            Else
                If (gridX + offset < 1) Then Exit Do
            End If
            node = FindNodeByCoords(gridX + offset, gridY, gridZ)
            ' Because the node's GroupID must be 0 here, the second test amounts to groupId being
            ' non-zero.
            If (node.Node.GroupID = 0 And (Not (groupId = node.Node.GroupID))) Then
                found = True
            End If
            offset = offset + stepDir
        Loop Until (found = True)
        Return node
    End Function

    ''' <summary>
    ''' Same walk as FindNeighborAlongX, run along the Y index and bounded by 1 and Nspy+1.
    ''' </summary>
    Private Shared Function FindNeighborAlongY(ByVal groupId As Integer, ByVal gridX As Integer, ByVal gridY As Integer, ByVal gridZ As Integer, ByVal stepDir As Integer) As Poly3D.PolyNodeClass 'Y軸方向
        Dim offset As Integer
        Dim found As Boolean
        Dim node As Poly3D.PolyNodeClass = FindNodeByCoords(gridX, gridY + stepDir, gridZ)
        offset = stepDir
        found = False
        Do
            If (Math.Sign(stepDir) > 0) Then
                If (Poly3D.AllData.Nspy + 1 < gridY + offset) Then Exit Do
            Else
                If (gridY + offset < 1) Then Exit Do
            End If
            node = FindNodeByCoords(gridX, gridY + offset, gridZ)
            If (node.Node.GroupID = 0 And (Not (groupId = node.Node.GroupID))) Then
                found = True
            End If
            offset = offset + stepDir
        Loop Until (found = True)
        Return node
    End Function

    ''' <summary>
    ''' Same walk as FindNeighborAlongX, run along the Z index and bounded by 1 and Nspz+1.
    ''' </summary>
    Private Shared Function FindNeighborAlongZ(ByVal groupId As Integer, ByVal gridX As Integer, ByVal gridY As Integer, ByVal gridZ As Integer, ByVal stepDir As Integer) As Poly3D.PolyNodeClass 'Z軸方向
        Dim offset As Integer
        Dim found As Boolean
        Dim node As Poly3D.PolyNodeClass = FindNodeByCoords(gridX, gridY, gridZ + stepDir)
        offset = stepDir
        found = False
        Do
            If (Math.Sign(stepDir) > 0) Then
                If (Poly3D.AllData.Nspz + 1 < gridZ + offset) Then Exit Do
            Else
                If (gridZ + offset < 1) Then Exit Do
            End If
            node = FindNodeByCoords(gridX, gridY, gridZ + offset)
            If (node.Node.GroupID = 0 And (Not (groupId = node.Node.GroupID))) Then
                found = True
            End If
            offset = offset + stepDir
        Loop Until (found = True)
        Return node
    End Function

    ''' <summary>
    ''' Uses node.ID as the array index and fills in the grid indices and axis names of its GroupID
    ''' representative. The Boolean result is True on every path; an ID outside the array bounds
    ''' raises an index exception instead of returning False.
    ''' </summary>
    Public Shared Function GetNodeCoordinates(ByVal node As FileFormat.KEINODExStructure, ByRef gridX As Integer, ByRef gridY As Integer, ByRef gridZ As Integer, Optional ByRef xName As String = "", Optional ByRef yName As String = "", Optional ByRef zName As String = "") As Boolean
        Dim index As Integer = node.ID

        If (0 < Poly3D.PolyNodes(index).Node.GroupID And Poly3D.PolyNodes(index).Node.GroupID <= UBound(Poly3D.PolyNodes)) Then
            index = Poly3D.PolyNodes(index).Node.GroupID
        End If

        gridX = Poly3D.PolyNodes(index).X
        gridY = Poly3D.PolyNodes(index).Y
        gridZ = Poly3D.PolyNodes(index).Z
        xName = Poly3D.PolyNodes(index).Xname
        yName = Poly3D.PolyNodes(index).Yname
        zName = Poly3D.PolyNodes(index).Zname

        Return True
    End Function
    ''' <summary>
    ''' Reads the Z grid index straight from the array, without the GroupID redirection that
    ''' GetNodeCoordinates applies.
    ''' </summary>
    Friend Shared Function GetNodeZ(ByVal nodeIndex As Integer) As Integer
        Return Poly3D.PolyNodes(nodeIndex).Z
    End Function
    ''' <summary>
    ''' Returns the smaller of two nodes' Z grid indices, also without GroupID redirection; e.g. Z
    ''' values 5 and 3 give 3, and equal values give that value.
    ''' </summary>
    Friend Shared Function MinNodeZ(ByVal nodeIndex1 As Integer, ByVal nodeIndex2 As Integer) As Integer
        Dim z1 As Integer = Poly3D.PolyNodes(nodeIndex1).Z
        Dim z2 As Integer = Poly3D.PolyNodes(nodeIndex2).Z
        Dim minZ As Integer = z1
        If (z1 > z2) Then
            minZ = z2
        End If

        Return minZ
    End Function

    ''' 
    ''' <summary>経緯線変換（直交座標２点から経緯線直交方向を算出する）</summary>
    ''' <param name="startX">始点X座標</param>
    ''' <param name="startY">始点Y座標</param>
    ''' <param name="startZ">始点Z座標</param>
    ''' <param name="endX">終点X座標</param>
    ''' <param name="endY">終点Y座標</param>
    ''' <param name="endZ">終点Z座標</param>
    ''' <param name="vector1I">経緯線直交方向ベクトルi</param>
    ''' <param name="vector1J">経緯線直交方向ベクトルj</param>
    ''' <param name="vector1K">経緯線直交方向ベクトルk</param>
    ''' <param name="vector2I">経緯線方向ベクトルi</param>
    ''' <param name="vector2J">経緯線方向ベクトルj</param>
    ''' <param name="vector2K">経緯線方向ベクトルk</param>
    ''' <param name="vector3I">鉛直方向ベクトルi</param>
    ''' <param name="vector3J">鉛直方向ベクトルj</param>
    ''' <param name="vector3K">鉛直方向ベクトルk</param>
    ''' <remarks>左ねじの方向を基本とする → 座標軸を変換する</remarks>
    Friend Shared Sub ComputeAxisFrame(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByRef vector1I As Double, ByRef vector1J As Double, ByRef vector1K As Double, ByRef vector2I As Double, ByRef vector2J As Double, ByRef vector2K As Double, ByRef vector3I As Double, ByRef vector3J As Double, ByRef vector3K As Double)
        ' Builds three unit vectors from a segment: v1 is the segment direction, v2 a horizontal
        ' perpendicular (k = 0) with j kept non-negative, and v3 = v1 × v2 turned so that k is
        ' non-negative. Example: start (0,0,0) and end (3,4,0) give v1 = (3,4,0), v2 = (4,-3,0)
        ' flipped to (-4,3,0), and v3 = (0,0,-25) flipped to (0,0,25). After scaling, v1 =
        ' (0.6,0.8,0), v2 = (-0.8,0.6,0) and v3 = (0,0,1). Start and end must differ, because v1
        ' is divided by its own length.
        Dim length As Double = Nothing
        vector1I = endX - startX
        vector1J = endY - startY
        vector1K = endZ - startZ

        ' When the segment runs along the i axis only, fixed j and k unit vectors are used instead
        ' of the cross construction.
        If (vector1J = 0 And vector1K = 0) Then
            '鉛直軸と平行・・・洞窟をすでにずらしている
            vector2I = 0
            vector2J = 1
            vector2K = 0
            vector3I = 0
            vector3J = 0
            vector3K = 1
        Else
            ' (j, -i, 0) is perpendicular to v1 and lies in the horizontal plane.
            vector2I = vector1J
            vector2J = -vector1I
            vector2K = 0
            ' The cross product is taken from the unscaled vectors before any sign flip. Its k
            ' part works out to -(i² + j²), so it is never positive, and the check below turns v3
            ' upward whenever i or j is non-zero.
            vector3I = vector1J * vector2K - vector1K * vector2J
            vector3J = vector1K * vector2I - vector1I * vector2K
            vector3K = vector1I * vector2J - vector1J * vector2I
            ' Flipping v2 does not recompute v3; v3's orientation is set only by its own k check.
            If (Math.Sign(vector2J) = -1) Then
                vector2J = -vector2J : vector2K = -vector2K : vector2I = -vector2I
            End If
            If (Math.Sign(vector3K) = -1) Then
                vector3J = -vector3J : vector3K = -vector3K : vector3I = -vector3I
            End If
        End If
        length = Math.Sqrt(vector2I * vector2I + vector2J * vector2J + vector2K * vector2K)
        vector2I = vector2I / length : vector2J = vector2J / length : vector2K = vector2K / length
        length = Math.Sqrt(vector3I * vector3I + vector3J * vector3J + vector3K * vector3K)
        vector3I = vector3I / length : vector3J = vector3J / length : vector3K = vector3K / length
        length = Math.Sqrt(vector1I * vector1I + vector1J * vector1J + vector1K * vector1K)
        vector1I = vector1I / length : vector1J = vector1J / length : vector1K = vector1K / length

    End Sub
    ''' <summary>
    ''' Point and vector overload; the fields are passed ByRef, so the three vectors receive the
    ''' results.
    ''' </summary>
    Friend Shared Sub ComputeAxisFrame(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByRef vector1 As CoordTool.Vector3D, ByRef vector2 As CoordTool.Vector3D, ByRef vector3 As CoordTool.Vector3D)
        ComputeAxisFrame(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vector1.x, vector1.y, vector1.z, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z)
    End Sub
    ''' <summary>
    ''' Same construction with the roles swapped: v2 is the segment direction, v1 = (j, -i, 0) is
    ''' the horizontal perpendicular with i kept non-negative, and v3 = v2 × v1 with k kept
    ''' non-negative. Example: start (0,0,0) and end (3,4,0) give v1 = (4,-3,0), which is not
    ''' flipped, and v3 = (0,0,-25), which is flipped. After scaling, v1 = (0.8,-0.6,0), v2 =
    ''' (0.6,0.8,0) and v3 = (0,0,1). A segment along the j axis only takes fixed i and k unit
    ''' vectors.
    ''' </summary>
    Friend Shared Sub ComputeAlignedFrame(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByRef vector1I As Double, ByRef vector1J As Double, ByRef vector1K As Double, ByRef vector2I As Double, ByRef vector2J As Double, ByRef vector2K As Double, ByRef vector3I As Double, ByRef vector3J As Double, ByRef vector3K As Double)
        Dim length As Double = Nothing
        vector2I = endX - startX
        vector2K = endZ - startZ
        vector2J = endY - startY

        If (vector2I = 0 And vector2K = 0) Then
            '鉛直軸と平行・・・洞窟をすでにずらしている
            vector1I = 1
            vector1K = 0
            vector1J = 0
            vector3I = 0
            vector3K = 1
            vector3J = 0
        Else
            vector1I = vector2J
            vector1J = -vector2I
            vector1K = 0
            ' The k part equals -(i² + j²) of the direction, so the check below makes v3 point
            ' upward.
            vector3I = vector2J * vector1K - vector2K * vector1J
            vector3J = vector2K * vector1I - vector2I * vector1K
            vector3K = vector2I * vector1J - vector2J * vector1I
            If (Math.Sign(vector1I) = -1) Then
                vector1J = -vector1J : vector1K = -vector1K : vector1I = -vector1I
            End If
            If (Math.Sign(vector3K) = -1) Then
                vector3J = -vector3J : vector3K = -vector3K : vector3I = -vector3I
            End If
        End If
        length = Math.Sqrt(vector1I * vector1I + vector1K * vector1K + vector1J * vector1J)
        vector1I = vector1I / length : vector1K = vector1K / length : vector1J = vector1J / length
        length = Math.Sqrt(vector3I * vector3I + vector3K * vector3K + vector3J * vector3J)
        vector3I = vector3I / length : vector3K = vector3K / length : vector3J = vector3J / length
        length = Math.Sqrt(vector2I * vector2I + vector2K * vector2K + vector2J * vector2J)
        vector2I = vector2I / length : vector2K = vector2K / length : vector2J = vector2J / length

    End Sub
    ''' <summary>
    ''' Point and vector overload of ComputeAlignedFrame; the results come back through the vectors'
    ''' fields.
    ''' </summary>
    Friend Shared Sub ComputeAlignedFrame(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByRef vector1 As CoordTool.Vector3D, ByRef vector2 As CoordTool.Vector3D, ByRef vector3 As CoordTool.Vector3D)
        ComputeAlignedFrame(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vector1.x, vector1.y, vector1.z, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z)
    End Sub
    ''' 
    ''' <summary>経緯線変換（直交座標２点から経緯線直交方向を算出する）</summary>
    ''' <param name="startX">始点X座標</param>
    ''' <param name="startY">始点Y座標</param>
    ''' <param name="startZ">始点Z座標</param>
    ''' <param name="endX">終点X座標</param>
    ''' <param name="endY">終点Y座標</param>
    ''' <param name="endZ">終点Z座標</param>
    ''' <param name="vector1I">経緯線直交方向ベクトルi</param>
    ''' <param name="vector1J">経緯線直交方向ベクトルj</param>
    ''' <param name="vector1K">経緯線直交方向ベクトルk</param>
    ''' <param name="vector2I">経緯線方向ベクトルi</param>
    ''' <param name="vector2J">経緯線方向ベクトルj</param>
    ''' <param name="vector2K">経緯線方向ベクトルk</param>
    ''' <param name="vector3I">鉛直方向ベクトルi</param>
    ''' <param name="vector3J">鉛直方向ベクトルj</param>
    ''' <param name="vector3K">鉛直方向ベクトルk</param>
    ''' <remarks>左ねじの方向を基本とする → 座標軸を変換する</remarks>
    Friend Shared Sub ComputeOrthoFrame(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByRef vector1I As Double, ByRef vector1J As Double, ByRef vector1K As Double, ByRef vector2I As Double, ByRef vector2J As Double, ByRef vector2K As Double, ByRef vector3I As Double, ByRef vector3J As Double, ByRef vector3K As Double)
        ' Here v3 is the segment direction, and v1 = (k, 0, -i) and v2 = (0, k, -j) are each
        ' perpendicular to it. Their dot product is i·j, so they are perpendicular to each other
        ' only when the direction lacks an i or a j part. Example: end − start = (0,0,5) gives v1
        ' = (1,0,0), v2 = (0,1,0) and v3 = (0,0,1). With k = 0, v1 is zero when i is 0 and v2 is
        ' zero when j is 0, and each is then divided by a zero length.
        Dim length As Double = Nothing
        vector3I = endX - startX
        vector3J = endY - startY
        vector3K = endZ - startZ

        vector1I = vector3K
        vector1J = 0
        vector1K = -vector3I
        vector2I = 0
        vector2J = vector3K
        vector2K = -vector3J

        length = Math.Sqrt(vector1I * vector1I + vector1J * vector1J + vector1K * vector1K)
        vector1I = vector1I / length : vector1J = vector1J / length : vector1K = vector1K / length
        length = Math.Sqrt(vector2I * vector2I + vector2J * vector2J + vector2K * vector2K)
        vector2I = vector2I / length : vector2J = vector2J / length : vector2K = vector2K / length
        length = Math.Sqrt(vector3I * vector3I + vector3J * vector3J + vector3K * vector3K)
        vector3I = vector3I / length : vector3J = vector3J / length : vector3K = vector3K / length

    End Sub
    ''' <summary>
    ''' Point and vector overload of ComputeOrthoFrame.
    ''' </summary>
    Friend Shared Sub ComputeOrthoFrame(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByRef vector1 As CoordTool.Vector3D, ByRef vector2 As CoordTool.Vector3D, ByRef vector3 As CoordTool.Vector3D)
        ComputeOrthoFrame(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vector1.x, vector1.y, vector1.z, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z)
    End Sub

    ''' <summary>
    ''' Applies CoordTool.CalcMove3D twice: first with direction dir1 and distance1, then from that
    ''' intermediate point with direction dir2 and distance2. The first step's output feeds the
    ''' second step, so the order of the two directions is kept.
    ''' </summary>
    Friend Shared Sub TransformPointByRotations(ByVal posX As Double, ByVal posY As Double, ByVal posZ As Double, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1I As Double, ByVal dir1J As Double, ByVal dir1K As Double, ByVal dir2I As Double, ByVal dir2J As Double, ByVal dir2K As Double, ByRef resultX As Double, ByRef resultY As Double, ByRef resultZ As Double)
        Dim midX As Double = Nothing
        Dim midY As Double = Nothing
        Dim midZ As Double = Nothing
        CoordTool.CalcMove3D(posX, posY, posZ, 0, 0, 0, dir1I, dir1J, dir1K, distance1, midX, midY, midZ)
        CoordTool.CalcMove3D(midX, midY, midZ, 0, 0, 0, dir2I, dir2J, dir2K, distance2, resultX, resultY, resultZ)
    End Sub
    ''' <summary>
    ''' Vector overload of TransformPointByRotations; the results come back through result's fields.
    ''' </summary>
    Friend Shared Sub TransformPointFromVectors(ByVal point As CoordTool.Point3D, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1 As CoordTool.Vector3D, ByVal dir2 As CoordTool.Vector3D, ByRef result As CoordTool.Point3D)
        TransformPointByRotations(point.x, point.y, point.z,
              distance1, distance2, dir1.x, dir1.y, dir1.z, dir2.x, dir2.y, dir2.z,
              result.x, result.y, result.z)
    End Sub
    ''' <summary>
    ''' The body matches TransformPointByRotations step for step, so both return the same point for
    ''' the same arguments.
    ''' </summary>
    Friend Shared Sub TransformPointReversed(ByVal posX As Double, ByVal posY As Double, ByVal posZ As Double, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1I As Double, ByVal dir1J As Double, ByVal dir1K As Double, ByVal dir2I As Double, ByVal dir2J As Double, ByVal dir2K As Double, ByRef resultX As Double, ByRef resultY As Double, ByRef resultZ As Double)
        Dim midX As Double = Nothing
        Dim midY As Double = Nothing
        Dim midZ As Double = Nothing
        CoordTool.CalcMove3D(posX, posY, posZ, 0, 0, 0, dir1I, dir1J, dir1K, distance1, midX, midY, midZ)
        CoordTool.CalcMove3D(midX, midY, midZ, 0, 0, 0, dir2I, dir2J, dir2K, distance2, resultX, resultY, resultZ)
    End Sub
    ''' <summary>
    ''' Forwards to TransformPointByRotations, whose body TransformPointReversed repeats, so the
    ''' outcome is the same.
    ''' </summary>
    Friend Shared Sub TransformPointReversedFromVectors(ByVal point As CoordTool.Point3D, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1 As CoordTool.Vector3D, ByVal dir2 As CoordTool.Vector3D, ByRef result As CoordTool.Point3D)
        TransformPointByRotations(point.x, point.y, point.z,
              distance1, distance2, dir1.x, dir1.y, dir1.z, dir2.x, dir2.y, dir2.z,
              result.x, result.y, result.z)
    End Sub
    ''' <summary>
    ''' The body also matches TransformPointByRotations step for step.
    ''' </summary>
    Friend Shared Sub TransformPointOffset(ByVal posX As Double, ByVal posY As Double, ByVal posZ As Double, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1I As Double, ByVal dir1J As Double, ByVal dir1K As Double, ByVal dir2I As Double, ByVal dir2J As Double, ByVal dir2K As Double, ByRef resultX As Double, ByRef resultY As Double, ByRef resultZ As Double)
        Dim midX As Double = Nothing
        Dim midY As Double = Nothing
        Dim midZ As Double = Nothing
        CoordTool.CalcMove3D(posX, posY, posZ, 0, 0, 0, dir1I, dir1J, dir1K, distance1, midX, midY, midZ)
        CoordTool.CalcMove3D(midX, midY, midZ, 0, 0, 0, dir2I, dir2J, dir2K, distance2, resultX, resultY, resultZ)
    End Sub
    ''' <summary>
    ''' Forwards to TransformPointByRotations, whose steps TransformPointOffset repeats.
    ''' </summary>
    Friend Shared Sub TransformPointOffsetFromVectors(ByVal point As CoordTool.Point3D, ByVal distance1 As Double, ByVal distance2 As Double, ByVal dir1 As CoordTool.Vector3D, ByVal dir2 As CoordTool.Vector3D, ByRef result As CoordTool.Point3D)
        TransformPointByRotations(point.x, point.y, point.z,
              distance1, distance2, dir1.x, dir1.y, dir1.z, dir2.x, dir2.y, dir2.z,
              result.x, result.y, result.z)
    End Sub

    ''' <summary>
    ''' Treats points(1..8) as four edges from points(i) to points(i + 4) and moves one end of each
    ''' edge onto the plane. Side 0 overwrites the start (slots 1–4) and side 1 the end (slots 5–8);
    ''' e.g. i = 2 with side 1 writes the crossing into points(6). An edge for which
    ''' CalcCrossLinePlane returns -1 keeps both ends. The array needs indices up to 8.
    ''' </summary>
    Friend Shared Sub ProjectPointsToPlane(ByRef points() As CoordTool.Point3D, ByVal plane As CoordTool.Plane3D, ByVal side As Integer)
        Dim index As Integer
        For index = 1 To 4
            Dim crossPoint As New CoordTool.Point3D
            ' Edge i is read before one of its ends is written, and no later edge reads slot i or
            ' i + 4, so writing in place does not disturb the other edges.
            If (CoordTool.CalcCrossLinePlane(points(index), points(index + 4), plane, crossPoint) = -1) Then
            Else
                points(index + 4 * side).x = crossPoint.x
                points(index + 4 * side).y = crossPoint.y
                points(index + 4 * side).z = crossPoint.z
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rotates points(1..8) by angle about the line from axisStart to axisEnd through
    ''' CoordTool.AxisRotate; an angle of exactly 0 leaves the points unchanged.
    ''' </summary>
    Friend Shared Sub RotatePointsAboutAxis(ByVal angle As Double, ByVal axisStart As CoordTool.Point3D, ByVal axisEnd As CoordTool.Point3D, ByRef points() As CoordTool.Point3D)
        Dim index As Integer
        Dim pointX As Double = Nothing
        Dim pointY As Double = Nothing
        Dim pointZ As Double = Nothing
        If (Not (angle = 0)) Then
            For index = 1 To 8
                ' The coordinates are copied into locals first, keeping the inputs apart from the
                ' outputs, which write back into the same element.
                pointX = points(index).x
                pointY = points(index).y
                pointZ = points(index).z
                CoordTool.AxisRotate(pointX, pointY, pointZ,
                                     axisStart.x, axisStart.y, axisStart.z,
                                     axisEnd.x, axisEnd.y, axisEnd.z,
                                     angle,
                                     points(index).x, points(index).y, points(index).z)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cuts the segments stored in targetX/Y/Z against one face plane of cell cellIndex. Column 0
    ''' of each row holds -1 for one segment from column 1 to 2, or a point count n for segments col
    ''' to col + n/2 with col from 1 to n/2. Side 0 puts the crossing in place of a segment's first
    ''' point, and side 1 in place of its second. Rows default to 1..UBound(targetX), and a positive
    ''' startIndex or endIndex narrows that range. A negative cellIndex does nothing.
    ''' </summary>
    Friend Shared Sub ClipCellFaces(ByVal axis As Integer, ByVal cellIndex As Integer, ByVal cellX As Double(,), ByVal cellY As Double(,), ByVal cellZ As Double(,), ByVal side As Integer, ByRef targetX As Double(,), ByRef targetY As Double(,), ByRef targetZ As Double(,), Optional ByVal startIndex As Integer = -1, Optional ByVal endIndex As Integer = -1, Optional ByVal vertical As Boolean = False)
        Dim planeA As Double = Nothing
        Dim planeB As Double = Nothing
        Dim planeC As Double = Nothing
        Dim planeD As Double = Nothing
        Dim firstIndex As Integer
        Dim lastIndex As Integer
        Dim row As Integer
        Dim col As Integer

        Dim crossX As Double = Nothing
        Dim crossY As Double = Nothing
        Dim crossZ As Double = Nothing
        Dim moveX As Double = Nothing
        Dim moveY As Double = Nothing
        Dim moveZ As Double = Nothing
        If (cellIndex >= 0) Then
            If (vertical = False) Then
                ' The plane runs through three vertices of the cell row, whose column 0 holds its
                ' point count n. Axis 0 uses vertices 1–3, and axis 1 skips ahead by n/2, so n = 8
                ' gives vertices 5–7. The A, B, C and D returned by CalcMartinNewell are later
                ' used as the plane A·x + B·y + C·z + D = 0.
                Dim offset As Integer = CInt(cellX(cellIndex, 0) / 2 * axis)
                Call CoordTool.CalcMartinNewell(cellX(cellIndex, 1 + offset), cellY(cellIndex, 1 + offset), cellZ(cellIndex, 1 + offset),
                                                cellX(cellIndex, 2 + offset), cellY(cellIndex, 2 + offset), cellZ(cellIndex, 2 + offset),
                                                cellX(cellIndex, 3 + offset), cellY(cellIndex, 3 + offset), cellZ(cellIndex, 3 + offset),
                                                planeA, planeB, planeC, planeD)
            Else
                ' In vertical mode, fixed vertex triples are used instead: 1, 2 and 5 for axis 0,
                ' and 4, 3 and 7 for axis 1.
                If (axis = 0) Then '垂直方向の修正は0軸目のみ
                    Call CoordTool.CalcMartinNewell(cellX(cellIndex, 1), cellY(cellIndex, 1), cellZ(cellIndex, 1),
                                                    cellX(cellIndex, 2), cellY(cellIndex, 2), cellZ(cellIndex, 2),
                                                    cellX(cellIndex, 5), cellY(cellIndex, 5), cellZ(cellIndex, 5),
                                                    planeA, planeB, planeC, planeD)
                End If
                If (axis = 1) Then '1軸目
                    Call CoordTool.CalcMartinNewell(cellX(cellIndex, 4), cellY(cellIndex, 4), cellZ(cellIndex, 4),
                                                    cellX(cellIndex, 3), cellY(cellIndex, 3), cellZ(cellIndex, 3),
                                                    cellX(cellIndex, 7), cellY(cellIndex, 7), cellZ(cellIndex, 7),
                                                    planeA, planeB, planeC, planeD)
                End If
            End If
            firstIndex = 1
            lastIndex = UBound(targetX)
            If (startIndex > 0) Then
                firstIndex = startIndex
            End If
            If (endIndex > 0) Then
                lastIndex = endIndex
            End If
            For row = firstIndex To lastIndex
                ' A -1 marker means the row holds a single segment in columns 1 and 2.
                If (targetX(row, 0) = -1) Then
                    col = 1
                    If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                     targetX(row, col + 1), targetY(row, col + 1), targetZ(row, col + 1),
                                                     planeA, planeB, planeC, planeD,
                                                     crossX, crossY, crossZ) = -1) Then
                        ' A segment for which CalcCrossLinePlane returns -1 is left untouched.
                        Continue For
                    End If
                    Select Case side
                        Case 0
                            ' Side 0 moves the far point when its z is not above the crossing by
                            ' more than 0.00001. Example: a crossing at z 10 with the far point at
                            ' z 9 gives 1 > -0.00001, so that point moves; a far point at z 12
                            ' gives -2 and stays.
                            If (crossZ - targetZ(row, col + 1) > -0.00001) Then
                                ' CalcMove3D is given the crossing, the normal (A, B, C) and a
                                ' distance of 0.1 signed by C. shiftedD then defines the parallel
                                ' plane A·x + B·y + C·z + D = 0 that passes through the moved
                                ' point.
                                Call CoordTool.CalcMove3D(crossX, crossY, crossZ,
                                                          0, 0, 0,
                                                          planeA, planeB, planeC, System.Math.Sign(planeC) * 0.1,
                                                          moveX, moveY, moveZ)
                                Dim shiftedD As Double = -(planeA * moveX + planeB * moveY + planeC * moveZ)
                                ' The segment is cut by the shifted plane while its original first
                                ' point is still in place, and the crossing is written to that
                                ' point only afterwards; swapping these steps would cut a
                                ' different line. When C is 0 the signed distance is 0, and the
                                ' shifted plane equals the original.
                                If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                                 targetX(row, col + 1), targetY(row, col + 1), targetZ(row, col + 1),
                                                                 planeA, planeB, planeC, shiftedD,
                                                                 moveX, moveY, moveZ) = -1) Then
                                Else
                                    targetX(row, col + 1) = moveX
                                    targetY(row, col + 1) = moveY
                                    targetZ(row, col + 1) = moveZ
                                End If
                            End If
                            targetX(row, col) = crossX
                            targetY(row, col) = crossY
                            targetZ(row, col) = crossZ
                        Case 1
                            ' Mirror of side 0: the first point is tested for not lying below the
                            ' crossing and moved against C's sign, and the crossing then replaces
                            ' the second point.
                            If (targetZ(row, col) - crossZ > -0.00001) Then
                                Call CoordTool.CalcMove3D(crossX, crossY, crossZ,
                                                          0, 0, 0,
                                                          planeA, planeB, planeC, -System.Math.Sign(planeC) * 0.1,
                                                          moveX, moveY, moveZ)
                                Dim shiftedD As Double = -(planeA * moveX + planeB * moveY + planeC * moveZ)
                                If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                                 targetX(row, col + 1), targetY(row, col + 1), targetZ(row, col + 1),
                                                                 planeA, planeB, planeC, shiftedD,
                                                                 moveX, moveY, moveZ) = -1) Then
                                Else
                                    targetX(row, col) = moveX
                                    targetY(row, col) = moveY
                                    targetZ(row, col) = moveZ
                                End If
                            End If
                            targetX(row, col + 1) = crossX
                            targetY(row, col + 1) = crossY
                            targetZ(row, col + 1) = crossZ
                    End Select
                Else
                    ' Otherwise column 0 is a point count: e.g. n = 8 gives half = 4 and pairs
                    ' columns 1–5, 2–6, 3–7 and 4–8.
                    Dim half As Integer = CInt(targetX(row, 0) / 2)
                    For col = 1 To half
                        If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                         targetX(row, col + half), targetY(row, col + half), targetZ(row, col + half),
                                                         planeA, planeB, planeC, planeD,
                                                         crossX, crossY, crossZ) = -1) Then
                            Continue For
                        Else
                            ' The same z tests and 0.1 shift as in the single-segment branch, with
                            ' col + half as the partner point.
                            Select Case side
                                Case 0
                                    If (crossZ - targetZ(row, col + half) > -0.00001) Then
                                        Call CoordTool.CalcMove3D(crossX, crossY, crossZ,
                                                                  0, 0, 0,
                                                                  planeA, planeB, planeC, System.Math.Sign(planeC) * 0.1,
                                                                  moveX, moveY, moveZ)
                                        Dim shiftedD As Double = -(planeA * moveX + planeB * moveY + planeC * moveZ)
                                        If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                                         targetX(row, col + half), targetY(row, col + half), targetZ(row, col + half),
                                                                         planeA, planeB, planeC, shiftedD,
                                                                         moveX, moveY, moveZ) = -1) Then
                                        Else
                                            targetX(row, col + half) = moveX
                                            targetY(row, col + half) = moveY
                                            targetZ(row, col + half) = moveZ
                                        End If
                                    End If
                                    targetX(row, col) = crossX
                                    targetY(row, col) = crossY
                                    targetZ(row, col) = crossZ
                                Case 1
                                    If (targetZ(row, col) - crossZ > -0.00001) Then
                                        Call CoordTool.CalcMove3D(crossX, crossY, crossZ,
                                                                  0, 0, 0,
                                                                  planeA, planeB, planeC, -System.Math.Sign(planeC) * 0.1,
                                                                  moveX, moveY, moveZ)
                                        Dim shiftedD As Double = -(planeA * moveX + planeB * moveY + planeC * moveZ)
                                        If (CoordTool.CalcCrossLinePlane(targetX(row, col), targetY(row, col), targetZ(row, col),
                                                                         targetX(row, col + half), targetY(row, col + half), targetZ(row, col + half),
                                                                         planeA, planeB, planeC, shiftedD,
                                                                         moveX, moveY, moveZ) = -1) Then
                                        Else
                                            targetX(row, col) = moveX
                                            targetY(row, col) = moveY
                                            targetZ(row, col) = moveZ
                                        End If
                                    End If
                                    targetX(row, col + half) = crossX
                                    targetY(row, col + half) = crossY
                                    targetZ(row, col + half) = crossZ
                            End Select
                        End If
                    Next col
                End If

            Next row
        End If

    End Sub

    ''' <summary>２次元ArcTanateの計算</summary>
    ''' <param name="angle">ArcTanateの値（結果）</param>
    ''' <param name="x1">First X</param>
    ''' <param name="y1">First Y</param>
    ''' <param name="x2">Second X</param>
    ''' <param name="y2">Second Y</param>
    ''' <remarks></remarks>
    Friend Shared Sub ComputeDirectionAngle(ByRef angle As Double, ByVal x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) 'SARCTAN.F

        ' Gives the angle in radians, within [0, 2π), of the vector from (x2, y2) to (x1, y1).
        ' Differences in x of at most 0.001 give π/2 or 3π/2, and differences in y of at most
        ' 0.001 give 0 or π, so nearly axial vectors snap to an axis. Coinciding points give π/2,
        ' because the x test runs first. Only angle is written, although y1, x2 and y2 are ByRef.
        Dim dx As Double = Nothing
        Dim dy As Double = Nothing
        Dim ratio As Double = Nothing

        If (System.Math.Abs(x1 - x2) <= 0.001) Then
            If (y1 - y2 >= 0) Then
                angle = Math.PI / 2
            Else
                angle = 3 * Math.PI / 2
            End If
            Exit Sub
        End If

        If (System.Math.Abs(y1 - y2) <= 0.001) Then
            If (x1 - x2 >= 0) Then
                angle = 0.0
            Else
                angle = 1 * Math.PI
            End If
            Exit Sub
        End If

        dx = x1 - x2
        dy = y1 - y2
        ratio = dy / dx
        angle = System.Math.Atan(ratio)

        ' Atan covers only (-π/2, π/2), so a negative result with dx > 0 gets 2π added, and any
        ' result with dx < 0 gets π added. Example: (x1, y1) = (0, 0) and (x2, y2) = (1, 1) give
        ' dx = dy = -1 and Atan(1) = π/4, plus π = 5π/4. With dx = 1 and dy = -1, the result is
        ' -π/4 + 2π = 7π/4.
        If (dx >= 0) Then
            If (dy < 0) Then
                angle = angle + 2 * Math.PI
            End If
        Else
            angle = angle + 1 * Math.PI
        End If

    End Sub

End Class
End Namespace
