' Brace records are turned into 3D solids and then drawn. BuildPolygonArray walks
' Poly3D.CalcData.BRAThai from index 1. For each brace it resolves both end nodes and their grid
' coordinates and looks up a section from the brace symbol with spaces removed. It has
' BuildBeamSolids build the solids, merges the valid results into the model and returns them.
' BuildPolygonDraw takes one of those polygons and reloads its brace and section records through
' HaiRec and StaRec. It then writes a simple outline and per-solid detail edges to DwgFile. Both
' methods overwrite the shared FileFormat.BRATH, so whatever reads it afterwards sees the last
' brace handled.
Option Strict Off
Option Explicit On

Imports GarroLor
Imports SCLib4

Namespace App.Geometry
Partial Friend Class SolidBuilder
    ''' <summary>
    ''' Builds a 1-based array of brace polygons, one for each brace that passes every check. Index
    ''' 0 is never filled by the loop. Braces with a missing node, failed coordinates, a blank
    ''' symbol, no matching section or no solids are skipped without being counted. For example,
    ''' 1500 valid braces grow the upper bound from 1000 to 2000 and then trim it to 1500.
    ''' </summary>
    Friend Shared Function BuildPolygonArray() As FileFormat.Polygon3DArrayxStructure()
        Dim Polygon3DArray() As FileFormat.Polygon3DArrayxStructure = Nothing
        Dim i, endLevel, endGridY As Integer
        Dim START_N, END_N As FileFormat.KEINODExStructure
        Dim endGridX As Integer
        Dim startGridX, startGridY, startLevel As Integer
        Dim FUGO As String
        Dim CsID As Integer
        Dim Dn As Integer

        ' Dn is the array's current upper bound. It starts at 1000 and grows in steps of 1000 so
        ' that ReDim Preserve does not run on every brace.
        Dn = 1000
        Dim Count As Integer = 0
        Dim omaxcnt As Integer
        ' omaxcnt is the denominator for the progress percentage, and i runs up to it, so the last
        ' iteration reports exactly 100. The `/` operator divides as floating point, so with 201
        ' records (omaxcnt 200) i = 50 gives CInt(25.0) = 25. With a single record the loop body
        ' never runs, so there is no division by zero.
        omaxcnt = Poly3D.CalcData.BRAThai.Length - 1
        ' When MemberFlags.HasBrace is False, the function returns Nothing rather than an empty
        ' array, and no progress is shown.
        If Not Poly3D.MemberFlags.HasBrace Then Exit Function
        ' Element 0 plus 1000 slots are allocated up front.
        ReDim Polygon3DArray(Dn)

        ' Index 0 of BRAThai is skipped, matching the 1-based numbering of the result array.
        For i = 1 To Poly3D.CalcData.BRAThai.Length - 1
            If Poly3D.GaugeEnabled Then
                Call BasicTool.GaugeProgress.GaugePercent(CInt(i / omaxcnt * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.BraceIndex))
            End If
            ' FileFormat.BRATH is shared and is replaced on every pass. The node IDs, symbol, GID
            ' and GUID read below all come from the current brace, and GetShapeCode and
            ' BuildBeamSolids run while it holds that brace.
            FileFormat.BRATH = SetDataClass.SetBRAThai(Poly3D.CalcData.BRAThai(i))
            START_N = CalcSub.GetPolyNode(FileFormat.BRATH.SNodeID)
            END_N = CalcSub.GetPolyNode(FileFormat.BRATH.ENodeID)
            ' A node ID of 0 is treated as no node found, and the brace is skipped before any
            ' coordinates are requested.
            If START_N.ID = 0 OrElse END_N.ID = 0 Then
                GoTo NEXTiLp
            End If
            ' startGridX, startGridY and startLevel are filled for the start node, and endGridX, endGridY and endLevel for the end node. startLevel and endLevel
            ' later become FloorFrom and FloorTo.
            If CalcSub.GetNodeCoordinates(START_N, startGridX, startGridY, startLevel, "", "", "") = False Then
                GoTo NEXTiLp
            End If
            If CalcSub.GetNodeCoordinates(END_N, endGridX, endGridY, endLevel, "", "", "") = False Then
                GoTo NEXTiLp
            End If
            ' The symbol is compared only after spaces are removed, so a symbol of nothing but
            ' spaces counts as blank and the brace is skipped.
            FUGO = RemoveSpaces(FileFormat.BRATH.Fugo)
            If FUGO = "" Then
                GoTo NEXTiLp
            End If
            ' A result of 0 means no section matched the symbol. Any other value is kept in
            ' StaRec, and BuildPolygonDraw later uses it to index JobData.BRACSTA.
            CsID = SetDataClass.SetBRACstaData(FUGO)
            If CsID = 0 Then
                GoTo NEXTiLp
            End If

            ' A fresh structure is made on each pass so that values from a previous brace do not
            ' carry over into this one.
            Dim polygon As New FileFormat.Polygon3DArrayxStructure
            polygon.LineID = CadLineID.BracID
            polygon.HaiFile = "BRACHAI"
            ' HaiRec keeps the brace GID. BuildPolygonDraw passes it back to GetBRAThaiByGid to
            ' reload this same brace.
            polygon.HaiRec = FileFormat.BRATH.GID
            polygon.StaFile = "BRACSTA"
            polygon.StaRec = CsID
            polygon.JointId = 3301
            polygon.FgoName = FUGO
            polygon.GUID = FileFormat.BRATH.GUID
            polygon.ShapeType = GetShapeCode()
            ' The start node's level becomes FloorFrom and the end node's level becomes FloorTo,
            ' whichever of the two is higher.
            polygon.FloorFrom = startLevel
            polygon.FloorTo = endLevel
            ' polygon is handed over so BuildBeamSolids can fill its solids. Only SolidNum is
            ' checked here, and a value of zero or less drops the brace.
            Call BuildBeamSolids(START_N, END_N, startGridX, startGridY, startLevel, endGridX, endGridY, endLevel, polygon)
            If polygon.SolidNum <= 0 Then
                GoTo NEXTiLp
            End If
            ' Count is increased before the store, so the first kept polygon lands at index 1.
            Count = Count + 1
            ' The array grows only when Count passes Dn. For example, the 1001st polygon raises Dn
            ' to 2000 before it is stored.
            If Count > Dn Then
                Dn = Dn + 1000
                ReDim Preserve Polygon3DArray(Dn)
            End If
            ' The value stored is polygon.Clone() rather than polygon itself.
            Polygon3DArray(Count) = polygon.Clone()

' Every skip in the loop jumps here. Count is left unchanged, and the gauge still advances on the
' next pass.
NEXTiLp:
        Next i
        ' The upper bound is trimmed to Count. If no brace was kept, the array still has one
        ' element, the unused index 0, rather than being Nothing.
        ReDim Preserve Polygon3DArray(Count)
        ' The trimmed array, including its empty index 0, is merged into the model before the
        ' final progress report and the return.
        Poly3D.MergePolygonsIntoModel(Polygon3DArray)
        If Poly3D.GaugeEnabled Then
            Call BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.BraceIndex))
        End If

        ' The caller receives the same array that was merged.
        BuildPolygonArray = Polygon3DArray
    End Function

    ''' <summary>
    ''' Draws one brace polygon from BuildPolygonArray. The outline goes into the result's Simple
    ''' target and each solid's edges into its Detail target. The path is chosen by the section's
    ''' Shape.KEI. "R" and "P" shapes are drawn per solid from two axis points and a radius. Other
    ''' shapes assemble one eight-corner outline from specific solids and trim it at the planes
    ''' through SinS and SinE.
    ''' </summary>
    Friend Shared Function BuildPolygonDraw(polygon As FileFormat.Polygon3DArrayxStructure, DwgFile As String, Plane3D As CoordTool.Plane3D) As Poly3D.PolyDataArrangeDraw
        BuildPolygonDraw = New Poly3D.PolyDataArrangeDraw
        Dim dirX, dirY, dirZ As Double

        '始点
        Dim P1 As CoordTool.Point3D
        '終点
        Dim P2 As CoordTool.Point3D
        ' This overwrites the shared FileFormat.BRATH and FileFormat.BRACS with the records for polygon,
        ' whatever was loaded before.
        FileFormat.BRATH = SetDataClass.SetBRAThai(CalcSub.GetBRAThaiByGid(polygon.HaiRec))
        ' polygon.StaRec holds the CsID stored by BuildPolygonArray, used here as the BRACSTA index.
        FileFormat.BRACS = SetDataClass.SetBRACsta(JobData.BRACSTA(polygon.StaRec))

        ' The shape kind comes from the BRACS record that was just reloaded, not from
        ' polygon.ShapeType.
        Select Case FileFormat.BRACS.Shape.KEI
            ' For these kinds, Points(1) and Points(2) of each solid are the two axis end points,
            ' and PointFlag carries the radius.
            Case "R", "P"
                Dim V(8) As CoordTool.Point3D
                Dim P21 As CoordTool.Point3D
                Dim P22 As CoordTool.Point3D
                Dim radius As Double
                ' Only solid 1 is used for the simple outline. The loop below draws every solid,
                ' solid 1 included, into Detail.
                P21 = New CoordTool.Point3D(polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z)
                P22 = New CoordTool.Point3D(polygon.Solids(1).Points(2).X, polygon.Solids(1).Points(2).Y, polygon.Solids(1).Points(2).Z)
                radius = polygon.Solids(1).PointFlag
                ' SetCylinderBox fills V from the two axis points and the radius. KeiVec then
                ' gives the direction from P21 to P22 for the end planes.
                Call CalcSub.SetCylinderBox(P21, P22, radius, V)
                Call CoordTool.KeiVec(P21.X, P21.Y, P21.Z, P22.X, P22.Y, P22.Z, dirX, dirY, dirZ)

                ' Each Plane3D is built from one end point and the axis direction. V is projected
                ' with flag 0 at the start and flag 1 at the end.
                Call CalcSub.ProjectPointsToPlane(V, New CoordTool.Plane3D(P21.X, P21.Y, P21.Z, dirX, dirY, dirZ), 0)
                Call CalcSub.ProjectPointsToPlane(V, New CoordTool.Plane3D(P22.X, P22.Y, P22.Z, dirX, dirY, dirZ), 1)
                Call CalcSub.DrawSectionOutline(DwgFile, Plane3D, polygon.LineID, polygon.Solids(1), V, BuildPolygonDraw.Simple, False)
                Dim solidIdx As Integer
                For solidIdx = 1 To polygon.SolidNum
                    ' ReDim without Preserve gives V fresh elements for each solid, so no corners
                    ' from the previous solid remain.
                    ReDim V(8)
                    P21 = New CoordTool.Point3D(polygon.Solids(solidIdx).Points(1).X, polygon.Solids(solidIdx).Points(1).Y, polygon.Solids(solidIdx).Points(1).Z)
                    P22 = New CoordTool.Point3D(polygon.Solids(solidIdx).Points(2).X, polygon.Solids(solidIdx).Points(2).Y, polygon.Solids(solidIdx).Points(2).Z)
                    radius = polygon.Solids(solidIdx).PointFlag
                    Call CalcSub.SetCylinderBox(P21, P22, radius, V)
                    Call CoordTool.KeiVec(P21.X, P21.Y, P21.Z, P22.X, P22.Y, P22.Z, dirX, dirY, dirZ)

                    Call CalcSub.ProjectPointsToPlane(V, New CoordTool.Plane3D(P21.X, P21.Y, P21.Z, dirX, dirY, dirZ), 0)
                    Call CalcSub.ProjectPointsToPlane(V, New CoordTool.Plane3D(P22.X, P22.Y, P22.Z, dirX, dirY, dirZ), 1)
                    Call CalcSub.DrawSectionOutline(DwgFile, Plane3D, polygon.LineID, polygon.Solids(solidIdx), V, BuildPolygonDraw.Detail, False)
                Next
            ' Every other kind builds one eight-point outline v1 and draws it into Simple, then
            ' draws each solid into Detail. The corner solids each shape reads set a minimum
            ' SolidNum: 2 for "B"/"C"/"M"/"H"/"BH", 7 for "2C", 5 for "2M" and 4 for "2L".
            Case Else
                Dim v1(8) As CoordTool.Point3D
                ' P1 and P2 start as default points and are replaced inside each listed shape
                ' case.
                P1 = New CoordTool.Point3D()
                P2 = New CoordTool.Point3D()

                Select Case FileFormat.BRACS.Shape.KEI
                    ' Corners 1, 2, 5 and 6 come from solid 1, and corners 3, 4, 7 and 8 come from
                    ' the same point numbers of solid 2.
                    Case "B", "C", "M", "H", "BH"
                        v1(1) = New CoordTool.Point3D(polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z)
                        v1(2) = New CoordTool.Point3D(polygon.Solids(1).Points(2).X, polygon.Solids(1).Points(2).Y, polygon.Solids(1).Points(2).Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(2).Points(3).X, polygon.Solids(2).Points(3).Y, polygon.Solids(2).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(2).Points(4).X, polygon.Solids(2).Points(4).Y, polygon.Solids(2).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(polygon.Solids(1).Points(5).X, polygon.Solids(1).Points(5).Y, polygon.Solids(1).Points(5).Z)
                        v1(6) = New CoordTool.Point3D(polygon.Solids(1).Points(6).X, polygon.Solids(1).Points(6).Y, polygon.Solids(1).Points(6).Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(2).Points(7).X, polygon.Solids(2).Points(7).Y, polygon.Solids(2).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(2).Points(8).X, polygon.Solids(2).Points(8).Y, polygon.Solids(2).Points(8).Z)
                        ' SinS and SinE set the line whose direction and end points define the two
                        ' trimming planes used after this Select.
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)

                    ' Each CalcMove3D call passes one corner of solid 1 twice, then a second
                    ' corner of solid 1 and Shape.P1, and writes the result into an HH point.
                    ' These results replace outline corners 1, 2, 5 and 6, while corners 3, 4, 7
                    ' and 8 come from solid 1 unchanged.
                    Case "CT"
                        Dim HH1 As New CoordTool.Point3D()
                        Dim HH5 As New CoordTool.Point3D()
                        Dim HH2 As New CoordTool.Point3D()
                        Dim HH6 As New CoordTool.Point3D()

                        CoordTool.CalcMove3D(polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z,
                polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z,
                polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z, FileFormat.BRACS.Shape.P1, HH1.X, HH1.Y, HH1.Z)
                        CoordTool.CalcMove3D(polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z,
                polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z,
                polygon.Solids(1).Points(5).X, polygon.Solids(1).Points(5).Y, polygon.Solids(1).Points(5).Z, FileFormat.BRACS.Shape.P1, HH5.X, HH5.Y, HH5.Z)
                        CoordTool.CalcMove3D(polygon.Solids(1).Points(3).X, polygon.Solids(1).Points(3).Y, polygon.Solids(1).Points(3).Z,
                polygon.Solids(1).Points(3).X, polygon.Solids(1).Points(3).Y, polygon.Solids(1).Points(3).Z,
                polygon.Solids(1).Points(2).X, polygon.Solids(1).Points(2).Y, polygon.Solids(1).Points(2).Z, FileFormat.BRACS.Shape.P1, HH2.X, HH2.Y, HH2.Z)
                        CoordTool.CalcMove3D(polygon.Solids(1).Points(7).X, polygon.Solids(1).Points(7).Y, polygon.Solids(1).Points(7).Z,
                polygon.Solids(1).Points(7).X, polygon.Solids(1).Points(7).Y, polygon.Solids(1).Points(7).Z,
                polygon.Solids(1).Points(6).X, polygon.Solids(1).Points(6).Y, polygon.Solids(1).Points(6).Z, FileFormat.BRACS.Shape.P1, HH6.X, HH6.Y, HH6.Z)

                        ' The moved points are copied into new Point3D values so the outline does
                        ' not share HH1 through HH6.
                        v1(1) = New CoordTool.Point3D(HH1.X, HH1.Y, HH1.Z)
                        v1(2) = New CoordTool.Point3D(HH2.X, HH2.Y, HH2.Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(1).Points(3).X, polygon.Solids(1).Points(3).Y, polygon.Solids(1).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(HH5.X, HH5.Y, HH5.Z)
                        v1(6) = New CoordTool.Point3D(HH6.X, HH6.Y, HH6.Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(1).Points(7).X, polygon.Solids(1).Points(7).Y, polygon.Solids(1).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)

                    ' All eight corners come from solid 1 at matching point numbers, so this case
                    ' needs only one solid.
                    Case "FB"
                        v1(1) = New CoordTool.Point3D(polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z)
                        v1(2) = New CoordTool.Point3D(polygon.Solids(1).Points(2).X, polygon.Solids(1).Points(2).Y, polygon.Solids(1).Points(2).Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(1).Points(3).X, polygon.Solids(1).Points(3).Y, polygon.Solids(1).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(polygon.Solids(1).Points(5).X, polygon.Solids(1).Points(5).Y, polygon.Solids(1).Points(5).Z)
                        v1(6) = New CoordTool.Point3D(polygon.Solids(1).Points(6).X, polygon.Solids(1).Points(6).Y, polygon.Solids(1).Points(6).Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(1).Points(7).X, polygon.Solids(1).Points(7).Y, polygon.Solids(1).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)


                    ' The outline takes corners 1 and 5 from solid 1, 2 and 6 from solid 6, 3 and
                    ' 7 from solid 7, and 4 and 8 from solid 2.
                    Case "2C"
                        v1(1) = New CoordTool.Point3D(polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z)
                        v1(2) = New CoordTool.Point3D(polygon.Solids(6).Points(2).X, polygon.Solids(6).Points(2).Y, polygon.Solids(6).Points(2).Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(7).Points(3).X, polygon.Solids(7).Points(3).Y, polygon.Solids(7).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(2).Points(4).X, polygon.Solids(2).Points(4).Y, polygon.Solids(2).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(polygon.Solids(1).Points(5).X, polygon.Solids(1).Points(5).Y, polygon.Solids(1).Points(5).Z)
                        v1(6) = New CoordTool.Point3D(polygon.Solids(6).Points(6).X, polygon.Solids(6).Points(6).Y, polygon.Solids(6).Points(6).Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(7).Points(7).X, polygon.Solids(7).Points(7).Y, polygon.Solids(7).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(2).Points(8).X, polygon.Solids(2).Points(8).Y, polygon.Solids(2).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)

                    ' This is the same pattern as "2C", but solids 4 and 5 take the place of
                    ' solids 6 and 7.
                    Case "2M"
                        v1(1) = New CoordTool.Point3D(polygon.Solids(1).Points(1).X, polygon.Solids(1).Points(1).Y, polygon.Solids(1).Points(1).Z)
                        v1(2) = New CoordTool.Point3D(polygon.Solids(4).Points(2).X, polygon.Solids(4).Points(2).Y, polygon.Solids(4).Points(2).Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(5).Points(3).X, polygon.Solids(5).Points(3).Y, polygon.Solids(5).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(2).Points(4).X, polygon.Solids(2).Points(4).Y, polygon.Solids(2).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(polygon.Solids(1).Points(5).X, polygon.Solids(1).Points(5).Y, polygon.Solids(1).Points(5).Z)
                        v1(6) = New CoordTool.Point3D(polygon.Solids(4).Points(6).X, polygon.Solids(4).Points(6).Y, polygon.Solids(4).Points(6).Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(5).Points(7).X, polygon.Solids(5).Points(7).Y, polygon.Solids(5).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(2).Points(8).X, polygon.Solids(2).Points(8).Y, polygon.Solids(2).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)


                    ' Here the move distance is Shape.P2. Corners 2 and 6 are moved from points 1
                    ' and 5 of solid 2 toward its points 2 and 6, corners 1 and 5 are solid 2's
                    ' own points, and corners 3, 4, 7 and 8 come from solid 1.
                    Case "L"

                        Dim HH2 As New CoordTool.Point3D()
                        Dim HH6 As New CoordTool.Point3D()
                        CoordTool.CalcMove3D(polygon.Solids(2).Points(1).X, polygon.Solids(2).Points(1).Y, polygon.Solids(2).Points(1).Z,
                polygon.Solids(2).Points(1).X, polygon.Solids(2).Points(1).Y, polygon.Solids(2).Points(1).Z,
                polygon.Solids(2).Points(2).X, polygon.Solids(2).Points(2).Y, polygon.Solids(2).Points(2).Z, FileFormat.BRACS.Shape.P2, HH2.X, HH2.Y, HH2.Z)
                        CoordTool.CalcMove3D(polygon.Solids(2).Points(5).X, polygon.Solids(2).Points(5).Y, polygon.Solids(2).Points(5).Z,
                polygon.Solids(2).Points(5).X, polygon.Solids(2).Points(5).Y, polygon.Solids(2).Points(5).Z,
                polygon.Solids(2).Points(6).X, polygon.Solids(2).Points(6).Y, polygon.Solids(2).Points(6).Z, FileFormat.BRACS.Shape.P2, HH6.X, HH6.Y, HH6.Z)

                        v1(1) = New CoordTool.Point3D(polygon.Solids(2).Points(1).X, polygon.Solids(2).Points(1).Y, polygon.Solids(2).Points(1).Z)
                        v1(2) = New CoordTool.Point3D(HH2.X, HH2.Y, HH2.Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(1).Points(3).X, polygon.Solids(1).Points(3).Y, polygon.Solids(1).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(polygon.Solids(2).Points(5).X, polygon.Solids(2).Points(5).Y, polygon.Solids(2).Points(5).Z)
                        v1(6) = New CoordTool.Point3D(HH6.X, HH6.Y, HH6.Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(1).Points(7).X, polygon.Solids(1).Points(7).Y, polygon.Solids(1).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)

                    ' Corners 1 and 5 are moved within solid 2, and corners 2 and 6 within solid
                    ' 4, both by Shape.P2. Corners 3 and 7 come from solid 3, and corners 4 and 8
                    ' from solid 1.
                    Case "2L"
                        Dim HH1 As New CoordTool.Point3D()
                        Dim HH5 As New CoordTool.Point3D()
                        Dim HHb2 As New CoordTool.Point3D()
                        Dim HHb5 As New CoordTool.Point3D()
                        CoordTool.CalcMove3D(polygon.Solids(2).Points(2).X, polygon.Solids(2).Points(2).Y, polygon.Solids(2).Points(2).Z,
                polygon.Solids(2).Points(2).X, polygon.Solids(2).Points(2).Y, polygon.Solids(2).Points(2).Z,
                polygon.Solids(2).Points(1).X, polygon.Solids(2).Points(1).Y, polygon.Solids(2).Points(1).Z, FileFormat.BRACS.Shape.P2, HH1.X, HH1.Y, HH1.Z)
                        CoordTool.CalcMove3D(polygon.Solids(2).Points(6).X, polygon.Solids(2).Points(6).Y, polygon.Solids(2).Points(6).Z,
                polygon.Solids(2).Points(6).X, polygon.Solids(2).Points(6).Y, polygon.Solids(2).Points(6).Z,
                polygon.Solids(2).Points(5).X, polygon.Solids(2).Points(5).Y, polygon.Solids(2).Points(5).Z, FileFormat.BRACS.Shape.P2, HH5.X, HH5.Y, HH5.Z)
                        CoordTool.CalcMove3D(polygon.Solids(4).Points(1).X, polygon.Solids(4).Points(1).Y, polygon.Solids(4).Points(1).Z,
                polygon.Solids(4).Points(1).X, polygon.Solids(4).Points(1).Y, polygon.Solids(4).Points(1).Z,
                polygon.Solids(4).Points(2).X, polygon.Solids(4).Points(2).Y, polygon.Solids(4).Points(2).Z, FileFormat.BRACS.Shape.P2, HHb2.X, HHb2.Y, HHb2.Z)
                        CoordTool.CalcMove3D(polygon.Solids(4).Points(5).X, polygon.Solids(4).Points(5).Y, polygon.Solids(4).Points(5).Z,
                polygon.Solids(4).Points(5).X, polygon.Solids(4).Points(5).Y, polygon.Solids(4).Points(5).Z,
                polygon.Solids(4).Points(6).X, polygon.Solids(4).Points(6).Y, polygon.Solids(4).Points(6).Z, FileFormat.BRACS.Shape.P2, HHb5.X, HHb5.Y, HHb5.Z)

                        v1(1) = New CoordTool.Point3D(HH1.X, HH1.Y, HH1.Z)
                        v1(2) = New CoordTool.Point3D(HHb2.X, HHb2.Y, HHb2.Z)
                        v1(3) = New CoordTool.Point3D(polygon.Solids(3).Points(3).X, polygon.Solids(3).Points(3).Y, polygon.Solids(3).Points(3).Z)
                        v1(4) = New CoordTool.Point3D(polygon.Solids(1).Points(4).X, polygon.Solids(1).Points(4).Y, polygon.Solids(1).Points(4).Z)
                        v1(5) = New CoordTool.Point3D(HH5.X, HH5.Y, HH5.Z)
                        v1(6) = New CoordTool.Point3D(HHb5.X, HHb5.Y, HHb5.Z)
                        v1(7) = New CoordTool.Point3D(polygon.Solids(3).Points(7).X, polygon.Solids(3).Points(7).Y, polygon.Solids(3).Points(7).Z)
                        v1(8) = New CoordTool.Point3D(polygon.Solids(1).Points(8).X, polygon.Solids(1).Points(8).Y, polygon.Solids(1).Points(8).Z)
                        P1 = New CoordTool.Point3D(polygon.SinSx, polygon.SinSy, polygon.SinSz)
                        P2 = New CoordTool.Point3D(polygon.SinEx, polygon.SinEy, polygon.SinEz)

                End Select
                ' The trimming direction runs from P1 toward P2. Both planes below share it and
                ' differ only in the end point they pass through.
                Call CoordTool.KeiVec(P1.X, P1.Y, P1.Z, P2.X, P2.Y, P2.Z, dirX, dirY, dirZ)
                Call CalcSub.ProjectPointsToPlane(v1, New CoordTool.Plane3D(P1.X, P1.Y, P1.Z, dirX, dirY, dirZ), 0)
                Call CalcSub.ProjectPointsToPlane(v1, New CoordTool.Plane3D(P2.X, P2.Y, P2.Z, dirX, dirY, dirZ), 1)
                ' DrawSolidEdges takes a solid, so the projected v1 corners are copied into a new
                ' eight-point Polygon3DSolid, filling points 1 to 8 in order.
                Dim A As New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(8)
                For j As Integer = 1 To 8
                    A.Points(j).X = v1(j).X
                    A.Points(j).Y = v1(j).Y
                    A.Points(j).Z = v1(j).Z
                Next
                ' The assembled outline goes only to Simple. Detail receives the edges of every
                ' stored solid, up to SolidNum.
                Call CalcSub.DrawSolidEdges(DwgFile, A, BuildPolygonDraw.Simple)
                For j As Integer = 1 To polygon.SolidNum
                    Call CalcSub.DrawSolidEdges(DwgFile, polygon.Solids(j), BuildPolygonDraw.Detail)
                Next
        End Select

    End Function

End Class
End Namespace
