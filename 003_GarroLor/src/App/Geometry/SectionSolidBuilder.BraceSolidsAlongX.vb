' Builds 3D solids for a straight member between two points whose x values differ, split into a
' main member and optional left and right extensions whose lengths come from the girder group
' settings. Both ends are first shifted along the side and up vectors of a local frame. Each part
' is then built by a builder chosen from its section type code, and every builder grows the solids
' array passed by reference. Each extension's solids are then joined to the main member, either
' stretched to a set length along their own edges or given the main member's face, then reshaped
' for three-solid sections and given pin offsets. A last pass flags the main member's solids when
' its section code is DM.
Namespace App.Geometry
Partial Class SectionSolidBuilder

    ''' <summary>
    ''' Takes both end points by value and solids by reference, and solids is the only result. The
    ''' ends are used in three forms: the arguments themselves for the frame and the offsets, the
    ''' saved copies in startX to endZ, and partStart and partEnd, which each part may move and
    ''' which are reset after every part.
    ''' </summary>
    Private Shared Sub BuildSolids2(ByVal startPoint As GarroLor.CoordTool.Point3D,
                           ByVal endPoint As GarroLor.CoordTool.Point3D,
                           ByRef solids() As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

        ' Set to 0 here and passed unchanged by this method to every builder and to
        ' AppendEdgeSolids.
        Dim direction As Integer

        ' Set to 2 and 3 only when the left or right extension exists; the pin offset step
        ' compares each part code against them to decide which side's offsets to apply.
        Dim leftPartCode As Integer = 0
        Dim rightPartCode As Integer = 0
        ' Number of filled slots in partCodes, from 1 to 3, and the upper bound of both part
        ' loops.
        Dim partCount As Integer = 0

        ' The offset end coordinates, saved once so that every part can restart from the same span
        ' after the main member pulls its own ends inward.
        Dim startX, startY, startZ, endX, endY, endZ As Double
        Dim partStart, partEnd As GarroLor.CoordTool.Point3D

        Dim solidBase As Integer = 0
        ' Index in solids of each extension's first solid, recorded just before that extension is
        ' built; the join step uses it as st3.
        Dim leftFirstSolid As Integer = 0
        Dim rightFirstSolid As Integer = 0

        direction = 0

        ' When both nodes share the same x, nothing is built and solids is left as it was.
        If startPoint.x <> endPoint.x Then '断面は覆工断面　　元データ

            Dim axisVec As New GarroLor.CoordTool.Vector3D
            Dim sideVec As New GarroLor.CoordTool.Vector3D
            Dim upVec As New GarroLor.CoordTool.Vector3D

            ' The frame must exist before the two offsets below, since they are applied along
            ' sideVec and upVec. It is computed from the ends as they are passed in.
            GarroLor.CalcSub.ComputeAxisFrame(startPoint, endPoint, axisVec, sideVec, upVec)

            ' Both ends get the same two offsets, CKbr.e2 and minus half of CShape.HH, along sideVec and
            ' upVec. The segment therefore keeps its direction and the frame still fits it. For
            ' example, HH = 600 shifts both ends by 300.
            GarroLor.CalcSub.TransformPointOffset(startPoint.x, startPoint.y, startPoint.z, GarroLor.FileFormat.GirderGroupSettings.CenterBracing.e2, -GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2,
                                sideVec.x, sideVec.y, sideVec.z, upVec.x, upVec.y, upVec.z,
                                startPoint.x, startPoint.y, startPoint.z)

            GarroLor.CalcSub.TransformPointOffset(endPoint.x, endPoint.y, endPoint.z, GarroLor.FileFormat.GirderGroupSettings.CenterBracing.e2, -GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2,
                                sideVec.x, sideVec.y, sideVec.z, upVec.x, upVec.y, upVec.z,
                                endPoint.x, endPoint.y, endPoint.z)

            ' Index 0 is unused. Slots 1 to partCount list the parts to build in order: 1 is the main
            ' member, 2 the left extension and 3 the right extension. partCount never exceeds 3.
            Dim partCodes(3) As Integer

            ' The main member is always added, and always into slot 1, so it is always built
            ' before any extension.
            partCount = partCount + 1
            partCodes(partCount) = 1

            leftPartCode = 0
            rightPartCode = 0
            ' A length of zero or less means that side has no extension, and its part code stays
            ' 0.
            If GarroLor.FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                partCount = partCount + 1
                partCodes(partCount) = 2
                leftPartCode = 2
            End If

            ' The right extension is added after the left, so partCodes holds 1, 1 2, 1 3 or 1 2
            ' 3.
            If GarroLor.FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                partCount = partCount + 1
                partCodes(partCount) = 3
                rightPartCode = 3
            End If


            solidBase = 0
            leftFirstSolid = 0
            rightFirstSolid = 0

            ' Read after TransformPointOffset has written the offset coordinates back, so these
            ' are the shifted ends.
            startX = startPoint.x
            startY = startPoint.y
            startZ = startPoint.z
            endX = endPoint.x
            endY = endPoint.y
            endZ = endPoint.z

            ' Working copies of the offset ends. CalcMove3D writes into them for the main member,
            ' while startX to endZ keep the unmoved values.
            partStart = New GarroLor.CoordTool.Point3D(startX, startY, startZ)
            partEnd = New GarroLor.CoordTool.Point3D(endX, endY, endZ)

            For z As Integer = 1 To partCount

                ' KEI1 is the section type code that picks the builder. KEI2 is passed to the
                ' builder: 3 for a main member with no extensions, 0 for a main member with at
                ' least one, 1 for the left extension and 2 for the right.
                Dim KEI1 As String = ""
                Dim KEI2 As Integer = 0
                Dim kyori As Double = 0

                ' Part 1 moves its own ends inward. Parts 2 and 3 only pick their section code and
                ' record where their solids will start.
                Select Case partCodes(z)
                    Case 1
                        KEI1 = RemoveSpaces(GarroLor.FileFormat.GirderGroupSettings.CShape.KEI)
                        If partCount = 1 Then KEI2 = 3 Else KEI2 = 0
                        ' With a DM code the main member is built with the left extension's
                        ' section type; the second loop at the end of the method flags those
                        ' solids.
                        If KEI1 = "DM" Then KEI1 = RemoveSpaces(GarroLor.FileFormat.GirderGroupSettings.LShape.KEI)
                        ' The main member's start is moved LLLS from startPoint toward endPoint, leaving that
                        ' length to the left extension. For example, a 5000 span with LLLS = 500
                        ' starts the main member 500 in.
                        If GarroLor.FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                            kyori = GarroLor.FileFormat.GirderGroupSettings.LeftLengthS
                            ' CalcMove3D writes into its last three arguments, here partStart, a
                            ' point kyori along the line from its second point toward its third.
                            ' In every call in this method the first and second points are the
                            ' same.
                            GarroLor.CoordTool.CalcMove3D(startX, startY, startZ,
                                                         startX, startY, startZ,
                                                         endX, endY, endZ,
                                                         kyori, partStart.x, partStart.y, partStart.z)
                        End If
                        ' The end is moved RLLS back from endPoint toward startPoint, using the original startPoint as the
                        ' direction, so this does not depend on the left move.
                        If GarroLor.FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                            kyori = GarroLor.FileFormat.GirderGroupSettings.RightLengthS
                            GarroLor.CoordTool.CalcMove3D(endX, endY, endZ,
                                                         endX, endY, endZ,
                                                         startX, startY, startZ,
                                                         kyori, partEnd.x, partEnd.y, partEnd.z)
                        End If
                    Case 2
                        ' Extensions take their section type from their own shape settings, not
                        ' from the main member's.
                        KEI1 = RemoveSpaces(GarroLor.FileFormat.GirderGroupSettings.LShape.KEI)
                        ' leftFirstSolid here and rightFirstSolid below are the index that the
                        ' extension's first solid will take, one past the solids built so far.
                        leftFirstSolid = UBound(solids) + 1
                        KEI2 = 1
                    Case 3
                        KEI1 = RemoveSpaces(GarroLor.FileFormat.GirderGroupSettings.RShape.KEI)
                        rightFirstSolid = UBound(solids) + 1
                        KEI2 = 2
                End Select

                ' Each builder receives the part's ends, the shared frame, the part code and KEI2,
                ' and grows solids. A code that matches no case adds no solids for that part.
                Select Case KEI1
                    Case "H", "HY", "SH", "BH"
                        BuildSectionSolids(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "CT"
                        BuildShapeSolids2(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "C"
                        ' The development flag swaps the C builder. The join step below counts 3
                        ' or 5 solids per part under the same flag.
                        If GarroLor.BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                            BuildMirroredSectionSolids(partStart, partEnd,
                               axisVec, sideVec, upVec,
                               direction, partCodes(z), KEI2,
                               solids)
                        Else
                            BuildSectionSolids3(partStart, partEnd,
                               axisVec, sideVec, upVec,
                               direction, partCodes(z), KEI2,
                               solids)
                        End If
                    Case "2C"
                        ' Same flag as for C; the join step counts 6 solids per part without it
                        ' and 10 with it.
                        If GarroLor.BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                            BuildSectionSolids2(partStart, partEnd,
                               axisVec, sideVec, upVec,
                               direction, partCodes(z), KEI2,
                               solids)
                        Else
                            BuildSectionSolids4(partStart, partEnd,
                               axisVec, sideVec, upVec,
                               direction, partCodes(z), KEI2,
                               solids)
                        End If
                    Case "M"
                        BuildMirroredSectionSolids(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "2M"
                        BuildSectionSolids2(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "L"
                        BuildHalfWidthSectionSolids(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "2L"
                        BuildFullWidthSectionSolids(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "B"
                        BuildShapeSolids(partStart, partEnd,
                           axisVec, sideVec, upVec,
                           direction, partCodes(z), KEI2,
                           solids)
                    Case "P"
                        ' The P builder takes neither the frame nor KEI2.
                        AppendEdgeSolids(partStart, partEnd,
                           direction, partCodes(z),
                           solids)
                End Select

                ' The main member was built on ends pulled in by the extension lengths. Resetting
                ' partStart and partEnd here gives each extension the full offset span. The main member is
                ' always partCodes(1), so it is always built first.
                partStart = New GarroLor.CoordTool.Point3D(startX, startY, startZ)
                partEnd = New GarroLor.CoordTool.Point3D(endX, endY, endZ)

                ' st1 is the main member's first solid, st2 the side (1 for left, 2 for right) and
                ' st3 the extension's first solid.
                Dim st1, st2, st3 As Integer

                ' The main member's solids are taken to start at index 1. It is built first, so
                ' its solids come before those of any extension.
                st1 = 1

                Select Case partCodes(z)
                    Case 2
                        st2 = 1
                        st3 = leftFirstSolid
                    Case 3
                        st2 = 2
                        st3 = rightFirstSolid
                    ' The main member gets no join step, so all three stay 0.
                    Case Else
                        st2 = 0
                        st1 = 0
                        st3 = 0
                End Select

                ' Only the extensions, with st2 of 1 or 2, are joined, reshaped and given pin
                ' offsets.
                If st2 > 0 Then
                    ' One-by-one arrays passed to BuildNodeGrids. They are released right after
                    ' the join loop and are not read in this method.
                    Dim xx1(0, 0) As Double
                    Dim xx2(0, 0) As Double
                    Dim xx3(0, 0) As Double
                    Dim cntMax As Integer = 0
                    ' cntMax is the number of solids each part of this section type is taken to
                    ' have, and BuildNodeGrids gets the range st1 to st1 + cntMax - 1. For
                    ' example, B gives 4 solids, indices 1 to 4.
                    Select Case KEI1
                        Case "B", "2L"
                            BuildNodeGrids(st1, st1 + 3,
                               solids,
                               xx1, xx2, xx3,
                               KEI1)
                            cntMax = 4
                        Case "P", "L", "CT"
                            BuildNodeGrids(st1, st1 + 1,
                               solids,
                               xx1, xx2, xx3,
                               KEI1)
                            cntMax = 2
                        Case "C"
                            If GarroLor.BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                BuildNodeGrids(st1, st1 + 2,
                                   solids,
                                   xx1, xx2, xx3,
                                   KEI1)
                                cntMax = 3
                            Else
                                BuildNodeGrids(st1, st1 + 4,
                                   solids,
                                   xx1, xx2, xx3,
                                   KEI1)
                                cntMax = 5
                            End If
                        Case "2C"
                            If GarroLor.BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                                BuildNodeGrids(st1, st1 + 5,
                                   solids,
                                   xx1, xx2, xx3,
                                   KEI1)
                                cntMax = 6
                            Else
                                BuildNodeGrids(st1, st1 + 9,
                                   solids,
                                   xx1, xx2, xx3,
                                   KEI1)
                                cntMax = 10
                            End If
                        Case "2M"
                            BuildNodeGrids(st1, st1 + 5,
                               solids,
                               xx1, xx2, xx3,
                               KEI1)
                            cntMax = 6
                        ' H, HY, SH, BH, M and any other code are treated as three solids.
                        Case Else
                            BuildNodeGrids(st1, st1 + 2,
                               solids,
                               xx1, xx2, xx3,
                               KEI1)
                            cntMax = 3
                    End Select

                    Dim x1, x2 As Double
                    ' x1 and x2 are the z spans between points 1 and 3 of the main member's first
                    ' solid and of the extension's first solid, and SA is their difference. For
                    ' example, spans of 200 and 250 give SA = 50. Both are read before any
                    ' extension point moves.
                    x1 = Math.Abs(solids(st1).Points(3).z - solids(st1).Points(1).z)
                    x2 = Math.Abs(solids(st3).Points(3).z - solids(st3).Points(1).z)
                    Dim SA As Double = x2 - x1

                    ' Solid tEg of the extension is paired with solid tEg of the main member: sts1
                    ' walks the main member's solids and sts2 walks the extension's.
                    For tEg As Integer = 0 To cntMax - 1

                        Dim sts1, sts2 As Integer
                        sts1 = st1 + tEg
                        sts2 = st3 + tEg

                        Dim DanmenType As Integer = st2

                        Select Case DanmenType

                            Case 1

                                ' With type D no point of the main member is copied. Instead, each
                                ' edge running from points 1 to 4 toward points 5 to 8 is given
                                ' length LeftLengthS, keeping its direction. An edge of 700 with
                                ' LeftLengthS = 500 then ends 500 from its start.
                                If GarroLor.FileFormat.GirderGroupSettings.TypeS = "D" Then '刃先までの延長

                                    For i2 As Integer = 5 To 8
                                        GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(i2 - 4).x, solids(sts2).Points(i2 - 4).y, solids(sts2).Points(i2 - 4).z,
                                                                  solids(sts2).Points(i2 - 4).x, solids(sts2).Points(i2 - 4).y, solids(sts2).Points(i2 - 4).z,
                                                                  solids(sts2).Points(i2).x, solids(sts2).Points(i2).y, solids(sts2).Points(i2).z,
                                                                  GarroLor.FileFormat.GirderGroupSettings.LeftLengthS, solids(sts2).Points(i2).x, solids(sts2).Points(i2).y, solids(sts2).Points(i2).z)
                                    Next

                                Else

                                    ' Otherwise the extension takes points from the main member. A
                                    ' two-solid section only moves its point 2 onto the main
                                    ' member's point 1.
                                    Select Case cntMax

                                        Case 2

                                            solids(sts2).Points(2).x = solids(sts1).Points(2 - 1).x
                                            solids(sts2).Points(2).y = solids(sts1).Points(2 - 1).y
                                            solids(sts2).Points(2).z = solids(sts1).Points(2 - 1).z

                                        Case Else

                                            ' The extension's points 5 to 8 take the main member's
                                            ' points 1 to 4, so that face of the extension
                                            ' coincides with the main member's.
                                            For i2 As Integer = 5 To 8
                                                solids(sts2).Points(i2).x = solids(sts1).Points(i2 - 4).x
                                                solids(sts2).Points(i2).y = solids(sts1).Points(i2 - 4).y
                                                solids(sts2).Points(i2).z = solids(sts1).Points(i2 - 4).z
                                            Next

                                    End Select

                                    ' Only three-solid sections are reshaped further, each of the
                                    ' three in its own way, so that the copied face fits the
                                    ' extension's z span x2 rather than the main member's x1.
                                    If cntMax = 3 Then

                                        Select Case tEg
                                            ' First solid: points 7 and 8 are placed x2 from
                                            ' points 6 and 5 along their edges. With x2 = 250,
                                            ' both edges become 250 long.
                                            Case 0

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                            solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                            solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                            x2, solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                            solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                            solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                            x2, solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z)

                                            ' Second solid: the same two edges are set to length
                                            ' x2 from the other side, moving points 5 and 6 while
                                            ' points 8 and 7 stay.
                                            Case 1

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                            solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                            solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                            x2, solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                            solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                            solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                            x2, solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z)

                                            ' Third solid: each end of the 5 to 8 and 6 to 7 edges
                                            ' moves SA toward the other. Points 7 and 8 move
                                            ' toward the already moved 6 and 5, so each edge
                                            ' shortens by twice SA. With SA = 50, a 400 edge
                                            ' becomes 300.
                                            Case 2

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                           solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                           solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                           SA, solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                           solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                           solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                           SA, solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                    solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z,
                                                                    solids(sts2).Points(6).x, solids(sts2).Points(6).y, solids(sts2).Points(6).z,
                                                                    SA, solids(sts2).Points(7).x, solids(sts2).Points(7).y, solids(sts2).Points(7).z)


                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                                solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z,
                                                                                solids(sts2).Points(5).x, solids(sts2).Points(5).y, solids(sts2).Points(5).z,
                                                                                SA, solids(sts2).Points(8).x, solids(sts2).Points(8).y, solids(sts2).Points(8).z)

                                        End Select

                                    End If

                                End If


                            ' The right extension mirrors the left: it works on points 1 to 4
                            ' instead of 5 to 8 and uses RightLengthS.
                            Case 2

                                If GarroLor.FileFormat.GirderGroupSettings.TypeS = "D" Then '刃先までの延長

                                    ' With type D, each edge running from points 5 to 8 back
                                    ' toward points 1 to 4 is given length RightLengthS, so points
                                    ' 1 to 4 move and 5 to 8 stay.
                                    For i2 As Integer = 1 To 4
                                        GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(i2 + 4).x, solids(sts2).Points(i2 + 4).y, solids(sts2).Points(i2 + 4).z,
                                                                solids(sts2).Points(i2 + 4).x, solids(sts2).Points(i2 + 4).y, solids(sts2).Points(i2 + 4).z,
                                                                solids(sts2).Points(i2).x, solids(sts2).Points(i2).y, solids(sts2).Points(i2).z,
                                                                GarroLor.FileFormat.GirderGroupSettings.RightLengthS, solids(sts2).Points(i2).x, solids(sts2).Points(i2).y, solids(sts2).Points(i2).z)
                                    Next

                                Else

                                    ' Otherwise the extension's points 1 to 4 take the main
                                    ' member's points 5 to 8. A two-solid section only moves its
                                    ' point 1 onto the main member's point 2.
                                    Select Case cntMax

                                        Case 2

                                            solids(sts2).Points(1).x = solids(sts1).Points(1 + 1).x
                                            solids(sts2).Points(1).y = solids(sts1).Points(1 + 1).y
                                            solids(sts2).Points(1).z = solids(sts1).Points(1 + 1).z

                                        Case Else

                                            For i2 As Integer = 1 To 4
                                                solids(sts2).Points(i2).x = solids(sts1).Points(i2 + 4).x
                                                solids(sts2).Points(i2).y = solids(sts1).Points(i2 + 4).y
                                                solids(sts2).Points(i2).z = solids(sts1).Points(i2 + 4).z
                                            Next

                                    End Select

                                    ' The same three-solid reshaping as on the left, applied to
                                    ' the 2 to 3 and 1 to 4 edges.
                                    If cntMax = 3 Then

                                        Select Case tEg
                                            ' Points 3 and 4 are placed x2 from points 2 and 1.
                                            Case 0

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                        solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                        solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                        x2, solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                        solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                        solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                        x2, solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z)

                                            ' Points 1 and 2 are placed x2 from points 4 and 3.
                                            Case 1

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                        solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                        solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                        x2, solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                        solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                        solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                        x2, solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z)

                                            ' Points 1 and 2 move SA toward 4 and 3, then 3 and 4
                                            ' move SA toward the moved 2 and 1, shortening each
                                            ' edge by twice SA.
                                            Case 2

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                            solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                            solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                            SA, solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                           solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                           solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                           SA, solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                        solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z,
                                                                        solids(sts2).Points(2).x, solids(sts2).Points(2).y, solids(sts2).Points(2).z,
                                                                        SA, solids(sts2).Points(3).x, solids(sts2).Points(3).y, solids(sts2).Points(3).z)

                                                GarroLor.CoordTool.CalcMove3D(solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                            solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z,
                                                                            solids(sts2).Points(1).x, solids(sts2).Points(1).y, solids(sts2).Points(1).z,
                                                                            SA, solids(sts2).Points(4).x, solids(sts2).Points(4).y, solids(sts2).Points(4).z)

                                        End Select

                                    End If

                                End If

                        End Select

                    Next

                    ' The grids are dropped here and rebuilt for the next extension.
                    xx1 = Nothing
                    xx2 = Nothing
                    xx3 = Nothing

                    ' leftPartCode and rightPartCode hold 2 and 3 only when the left or right extension exists, and 0
                    ' otherwise. No part code is 0, so an absent side never gets pin offsets.
                    If partCodes(z) = leftPartCode Then
                        ' The range runs from st3 to the last solid, which is the whole extension
                        ' just built. It runs after the joins, so the offsets act on the moved
                        ' points.
                        ApplyPinOffsets(1, st3,
                           UBound(solids),
                           solids,
                           1)
                    End If

                    If partCodes(z) = rightPartCode Then
                        ApplyPinOffsets(2, st3,
                           UBound(solids),
                           solids,
                           3)
                    End If

                End If

            Next

            ' A separate pass over the parts, run after all of them are built. Only the main
            ' member is checked.
            For z As Integer = 1 To partCount

                Dim AshiKei As Integer = partCodes(z)

                If AshiKei = 1 Then

                    ' The same DM test that gave the main member the left extension's section type
                    ' when it was built.
                    Dim KEI1 As String = RemoveSpaces(GarroLor.FileFormat.GirderGroupSettings.CShape.KEI)

                    If KEI1 = "DM" Then

                        Dim pEg1, pEg2 As Integer
                        ' Each part is taken to own three solids, so part z covers indices z*3-2
                        ' to z*3. The main member is always z = 1, so solids(1) to solids(3) are flagged.
                        pEg2 = z * 3
                        pEg1 = pEg2 - 2

                        For i2 As Integer = pEg1 To pEg2
                            solids(i2).PointNot = True
                        Next

                    End If

                End If

            Next

        End If

    End Sub


End Class
End Namespace
