' Builds the 3D solids for a brace member running between two nodes and stores them in a polygon
' array structure. BuildBeamSolids turns the node positions into core points using the BRATH
' offsets. It then applies end stretch and joint pin clearance, and passes the trimmed ends to
' BuildMemberSolids. BuildMemberSolids sets up a local frame, shifts the ends for the Osae setting
' and calls the builder for the BRACS section code. Both methods read the shared BRATH, BRACS and
' BuildSettings state, so that state must describe the current brace before either is called.
Imports SCLib4
Imports GarroLor.FileFormat
Imports GarroLor.JobData
Imports GarroLor.EditTool
Imports System.Math
Imports GarroLor.SBIM
Imports GarroLor.CalcSub
Imports GarroLor.ZumParts
Imports GarroLor.CoordTool
Imports GarroLor.Poly3D

Namespace App.Geometry

Partial Friend Class SolidBuilder
#Region "ブレース部材のソリッド生成"
    ''' <summary>節点間のブレース部材のソリッドを生成する</summary>
    ''' <param name="startNode">始点の節点</param>
    ''' <param name="endNode">終点の節点</param>
    ''' <param name="poly">生成したソリッドの格納先</param>
    ''' <remarks></remarks>
    Private Shared Sub BuildBeamSolids(ByVal startNode As KEINODExStructure, ByVal endNode As KEINODExStructure,
                            ByVal startGridX As Integer, ByVal startGridY As Integer,
                            ByVal startLevel As Integer, ByVal endGridX As Integer,
                            ByVal endGridY As Integer, ByVal endLevel As Integer,
                            ByRef poly As Polygon3DArrayxStructure)

        ' Buzai1 and Buzai2 stay 0 when the section code matches none of the Select Case branches
        ' below.
        Dim Buzai1, Buzai2 As Double
        Dim NodeS As New Point3D
        Dim NodeE As New Point3D
        Dim SinS As New Point3D
        Dim SinE As New Point3D
        Dim BeamS As New Point3D
        Dim BeamE As New Point3D
        Dim Solids() As Polygon3DArrayxStructure.Polygon3DSolid
        Dim MoveP As New Point3D

        ' Index 0 is a placeholder, and the copy loop at the end reads solids only from index 1
        ' up.
        ReDim Solids(0)
        Solids(0) = New Polygon3DArrayxStructure.Polygon3DSolid()

        NodeS.x = startNode.PosiX
        NodeE.x = endNode.PosiX
        NodeS.y = startNode.PosiY
        NodeE.y = endNode.PosiY
        NodeS.z = startNode.PosiZ
        NodeE.z = endNode.PosiZ

        '始点/終点の芯位置
        SinS.x = NodeS.x + BRATH.Offset.SX
        SinE.x = NodeE.x + BRATH.Offset.EX
        SinS.y = NodeS.y + BRATH.Offset.SY
        SinE.y = NodeE.y + BRATH.Offset.EY
        SinS.z = NodeS.z + BRATH.Offset.SZ
        SinE.z = NodeE.z + BRATH.Offset.EZ

        ' BeamS and BeamE are working copies that stretch and pin clearance change, while SinS and
        ' SinE keep the untrimmed core points that are written to poly.
        BeamS = New Point3D(SinS)
        BeamE = New Point3D(SinE)

        ' A brace whose core points coincide within 1e-6 produces nothing, and poly is left
        ' untouched.
        If Not (PointPointDist3D(SinS, SinE) < 0.000001) Then
            Dim SpanMax As Integer = AllData.Nspz
            If startLevel < 1 Then
                startLevel = 1
            End If
            If startLevel > SpanMax + 1 Then
                startLevel = SpanMax + 1
            End If
            If endLevel < 1 Then
                endLevel = 1
            End If
            If endLevel > SpanMax + 1 Then
                endLevel = SpanMax + 1
            End If

            Dim PinAki As Double
            Dim StrS, StrE As Point3D

            ' Section codes are compared after spaces are removed, so padded codes still match.
            Select Case SCLib4.RemoveSpaces(BRACS.Shape.KEI)
                Case "C", "2C", "M", "2M", "L", "2L", "H", "B", "BH", "CT", "FB"
                    Buzai1 = BRACS.Shape.P1
                    Buzai2 = BRACS.Shape.P2
                    ' Doubled sections double P2, so "2L" with P2 = 6 stores Buzai2 = 12.
                    If SCLib4.RemoveSpaces(BRACS.Shape.KEI) = "2M" Or SCLib4.RemoveSpaces(BRACS.Shape.KEI) = "2L" Or SCLib4.RemoveSpaces(BRACS.Shape.KEI) = "2C" Then
                        Buzai2 *= 2
                    End If
                ' Round sections use one size, P1, for both stored values.
                Case "R", "P"
                    Buzai1 = BRACS.Shape.P1
                    Buzai2 = Buzai1
            End Select

            PinAki = BuildSettings.Kutai.PinAki

            '伸縮
            StrS = New Point3D(BeamS)
            ' Stretched ends go into StrS and StrE first so that a stretch which fails the length
            ' test below can be thrown away.
            StrE = New Point3D(BeamE)
            ' Each end is moved along the member line by CalcMove3D only when its stretch amount
            ' is not effectively zero.
            If Abs(BRATH.Stretch.S) > 0.000001 Then
                CalcMove3D(BeamS, BeamE, BeamS, BRATH.Stretch.S, MoveP)
                StrS = New Point3D(MoveP)
            End If
            If Abs(BRATH.Stretch.E) > 0.000001 Then
                CalcMove3D(BeamE, BeamS, BeamE, BRATH.Stretch.E, MoveP)
                StrE = New Point3D(MoveP)
            End If
            ' A stretch is kept only if the stretched length is more than twice the pin clearance,
            ' leaving room to trim both ends. With PinAki = 30 and a stretched length of 50, 50 is
            ' not above 60, so the unstretched core points are used.
            If Not (PointPointDist3D(StrS, StrE) < 0.000001) AndAlso PointPointDist3D(StrS, StrE) > PinAki * 2 Then
                BeamS = New Point3D(StrS)
                BeamE = New Point3D(StrE)
            End If

            '仕口のピン空き
            If BRATH.Sigu.S = 1 Then
                ' Sigu.S = 1 marks a pinned start joint, and the start is moved along the axis by
                ' PinAki.
                CalcMove3D(BeamS, BeamS, BeamE, PinAki, MoveP)
                BeamS = New Point3D(MoveP)
            End If
            If BRATH.Sigu.E = 1 Then
                ' When both ends are pinned and the length left after the start trim is PinAki or
                ' less, the end is collapsed onto the start. The zero-length check below then
                ' skips building any solid.
                If BRATH.Sigu.S = 1 AndAlso PointPointDist3D(BeamS, BeamE) <= PinAki Then
                    BeamE = New Point3D(BeamS)
                Else
                    CalcMove3D(BeamE, BeamE, BeamS, PinAki, MoveP)
                    BeamE = New Point3D(MoveP)
                End If
            End If

            ' Trimming can shorten the member to zero, so length is checked again before any solid
            ' is built.
            If Not (PointPointDist3D(BeamS, BeamE) < 0.000001) Then
                BuildMemberSolids(BeamS, BeamE, Solids)
                poly.Buzai1 = Buzai1
                poly.Buzai2 = Buzai2
                poly.SinSx = SinS.x
                poly.SinSy = SinS.y
                poly.SinSz = SinS.z
                poly.SinEx = SinE.x
                poly.SinEy = SinE.y
                poly.SinEz = SinE.z
                ' SolidNum counts solids from index 1, because index 0 of the built array is never
                ' copied.
                poly.SolidNum = UBound(Solids, 1)
                ReDim poly.Solids(UBound(Solids, 1))
                ' Each solid and its points are copied field by field into new Polygon3DSolid and
                ' Polygon3DPoint objects before they are stored in poly.
                For SolIdx As Integer = 1 To UBound(Solids, 1)
                    poly.Solids(SolIdx) = New Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = Solids(SolIdx).PointNum,
                        .PointFlag = Solids(SolIdx).PointFlag,
                        .PointNot = Solids(SolIdx).PointNot}
                    ReDim poly.Solids(SolIdx).Points(UBound(Solids(SolIdx).Points, 1))
                    For PtIdx As Integer = 0 To UBound(Solids(SolIdx).Points, 1)
                        poly.Solids(SolIdx).Points(PtIdx) = New Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = Solids(SolIdx).Points(PtIdx).x,
                            .y = Solids(SolIdx).Points(PtIdx).y,
                            .z = Solids(SolIdx).Points(PtIdx).z}
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>断面形状に応じて部材のソリッドを生成する</summary>
    ''' <param name="startP">始点</param>
    ''' <param name="endP">終点</param>
    ''' <param name="solids">生成したソリッド</param>
    ''' <remarks></remarks>
    Private Shared Sub BuildMemberSolids(ByVal startP As Point3D, ByVal endP As Point3D,
                            ByRef solids() As Polygon3DArrayxStructure.Polygon3DSolid)

        ' DirFlag records which frame routine was used and is passed to every section builder and
        ' to RotatePolygonPoints.
        Dim DirFlag As Integer
        Dim VecX As New Vector3D
        Dim VecY As New Vector3D
        Dim VecZ As New Vector3D
        Dim PS As New Point3D(startP.x, startP.y, startP.z)
        Dim PE As New Point3D(endP.x, endP.y, endP.z)

        ' Members whose plan run is longer in X use ComputeAxisFrame. All others use
        ' ComputeAlignedFrame, including those with equal X and Y runs and members that are
        ' vertical in plan.
        If Abs(PS.x - PE.x) > Abs(PS.y - PE.y) Then
            DirFlag = 0
            ComputeAxisFrame(PS, PE, VecX, VecY, VecZ)
            ' Osae "U" shifts both ends by half of P1 and "D" by the full P1 along the frame. Any
            ' other value leaves the ends where they are.
            If BRATH.Level.Osae = "U" Then
                TransformPointOffset(PS.x, PS.y, PS.z, 0, -BRACS.Shape.P1 / 2, VecY.x, VecY.y, VecY.z, VecZ.x, VecZ.y, VecZ.z, PS.x, PS.y, PS.z)
                TransformPointOffset(PE.x, PE.y, PE.z, 0, -BRACS.Shape.P1 / 2, VecY.x, VecY.y, VecY.z, VecZ.x, VecZ.y, VecZ.z, PE.x, PE.y, PE.z)
            ElseIf BRATH.Level.Osae = "D" Then
                TransformPointOffset(PS.x, PS.y, PS.z, 0, -BRACS.Shape.P1, VecY.x, VecY.y, VecY.z, VecZ.x, VecZ.y, VecZ.z, PS.x, PS.y, PS.z)
                TransformPointOffset(PE.x, PE.y, PE.z, 0, -BRACS.Shape.P1, VecY.x, VecY.y, VecY.z, VecZ.x, VecZ.y, VecZ.z, PE.x, PE.y, PE.z)
            End If
        Else
            DirFlag = 1
            ComputeAlignedFrame(PS, PE, VecX, VecY, VecZ)
            If BRATH.Level.Osae = "U" Then
                TransformPointReversed(PS.x, PS.y, PS.z, 0, -BRACS.Shape.P1 / 2, VecX.x, VecX.y, VecX.z, VecZ.x, VecZ.y, VecZ.z, PS.x, PS.y, PS.z)
                TransformPointReversed(PE.x, PE.y, PE.z, 0, -BRACS.Shape.P1 / 2, VecX.x, VecX.y, VecX.z, VecZ.x, VecZ.y, VecZ.z, PE.x, PE.y, PE.z)
            ElseIf BRATH.Level.Osae = "D" Then
                TransformPointReversed(PS.x, PS.y, PS.z, 0, -BRACS.Shape.P1, VecX.x, VecX.y, VecX.z, VecZ.x, VecZ.y, VecZ.z, PS.x, PS.y, PS.z)
                TransformPointReversed(PE.x, PE.y, PE.z, 0, -BRACS.Shape.P1, VecX.x, VecX.y, VecX.z, VecZ.x, VecZ.y, VecZ.z, PE.x, PE.y, PE.z)
            End If
        End If

        ' Section codes with no case here leave solids as it came in.
        Select Case SCLib4.RemoveSpaces(BRACS.Shape.KEI)
            Case "C"
                BuildShapePolygons(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "2C"
                BuildSolidPolygons(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "M"
                BuildSymmetricMemberSolids(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "2M"
                BuildAsymmetricMemberSolids(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "L"
                BuildHalfWidthSolid(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "2L"
                BuildFullWidthSolid(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "H"
                BuildChamferedSolid(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "CT"
                AddFlangedSection(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            ' "BH" uses the same builder as "H".
            Case "BH"
                BuildChamferedSolid(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "R"
                AppendSingleSolid(PS, PE, DirFlag, solids)
            Case "P"
                AppendDoubleSolid(PS, PE, DirFlag, solids)
            Case "B"
                AddOffsetRingSection(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
            Case "FB"
                AddRectangularSection(PS, PE, VecX, VecY, VecZ, DirFlag, solids)
        End Select

        ' Rotation runs last, after the section builder has filled solids, and it is applied to
        ' every generated solid.
        RotatePolygonPoints(PS, PE, solids)
    End Sub
#End Region
End Class

End Namespace
