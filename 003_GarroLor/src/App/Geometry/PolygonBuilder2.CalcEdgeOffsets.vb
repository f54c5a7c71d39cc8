Option Explicit On
Imports System.Math

Namespace App.Geometry
Partial Friend Class PolygonBuilder2

    ''' <summary>
    ''' Side 0 takes the top settings and points 1-4 of each solid. Any other value takes the bottom
    ''' settings and points 5-8, but only side 1 shifts the solid index. Returns True only when
    ''' every clearance check that runs succeeds; on False the offsets keep whatever was set before
    ''' the exit.
    ''' </summary>
    Private Shared Function CalcEdgeOffsets(ByVal side As Integer, ByVal solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByRef xOffset1 As Double, ByRef xOffset2 As Double, _
                        ByRef yOffset1 As Double, ByRef yOffset2 As Double) As Boolean

        ' nearOffset and farOffset are shared scratch outputs for every FindCrossClearance call
        ' below. Each call that returns True has overwritten both before they are copied into the
        ' matching pair of offsets, so no measured value carries from one check into the next.
        Dim nearOffset As Double, farOffset As Double

        ' Assigning the function name sets the value that every Exit Function below returns, so
        ' each early exit reports False until the last line sets True.
        CalcEdgeOffsets = False
        ' These locals start blank or zero, and one branch of the side test that follows
        ' overwrites them all.
        Dim pattern As String = ""
        Dim direction As String = ""
        Dim xKind As String = ""
        Dim xHeight As Double = 0
        Dim xWidth As Double = 0
        Dim xFlange As Double = 0
        Dim yKind As String = ""
        Dim yHeight As Double = 0
        Dim yWidth As Double = 0
        Dim yFlange As Double = 0
        Dim webThickness As Integer
        ' Pattern and section-kind strings pass through SCLib4.RemoveSpaces before the Select Case
        ' comparisons below, which match exact strings such as "H", "BH" or "LX". Heights, widths
        ' and flanges are copied unchanged.
        If side = 0 Then
            pattern = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
            ' xKind and yKind later decide, in the H and T patterns, whether a section gets an
            ' offset or a clearance check at all.
            xKind = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TXShape.KEI)
            xHeight = GarroLor.FileFormat.ColumnCoreSettings.TXShape.HH
            xWidth = GarroLor.FileFormat.ColumnCoreSettings.TXShape.BB
            webThickness = GarroLor.FileFormat.ColumnCoreSettings.TXShape.TW
            xFlange = GarroLor.FileFormat.ColumnCoreSettings.TXShape.TF
            yKind = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TYShape.KEI)
            yHeight = GarroLor.FileFormat.ColumnCoreSettings.TYShape.HH
            yWidth = GarroLor.FileFormat.ColumnCoreSettings.TYShape.BB
            webThickness = GarroLor.FileFormat.ColumnCoreSettings.TYShape.TW
            yFlange = GarroLor.FileFormat.ColumnCoreSettings.TYShape.TF
        Else
            pattern = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
            xKind = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BXShape.KEI)
            xHeight = GarroLor.FileFormat.ColumnCoreSettings.BXShape.HH
            xWidth = GarroLor.FileFormat.ColumnCoreSettings.BXShape.BB
            webThickness = GarroLor.FileFormat.ColumnCoreSettings.BXShape.TW
            xFlange = GarroLor.FileFormat.ColumnCoreSettings.BXShape.TF
            yKind = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BYShape.KEI)
            yHeight = GarroLor.FileFormat.ColumnCoreSettings.BYShape.HH
            yWidth = GarroLor.FileFormat.ColumnCoreSettings.BYShape.BB
            webThickness = GarroLor.FileFormat.ColumnCoreSettings.BYShape.TW
            yFlange = GarroLor.FileFormat.ColumnCoreSettings.BYShape.TF
        End If
        ' The same setting is read for both joints.
        direction = GarroLor.FileFormat.ColumnCoreSettings.TOSI
        ' Cleared before any exit, so an early return leaves zeros in the offsets its pattern does
        ' not set.
        xOffset1 = 0
        xOffset2 = 0
        yOffset1 = 0
        yOffset2 = 0

        ' baseIndex is added to every solid index read below: T reads solids baseIndex+3 and
        ' baseIndex+5, and C reads baseIndex+3, +6 and +7. Example: a bottom joint with top
        ' pattern "T" gives baseIndex 5, so T reads solids 8 and 10, while the top joint reads 3
        ' and 5.
        Dim baseIndex As Integer = 0
        ' For the bottom joint the first solid index is chosen from the top pattern, not the
        ' bottom one. A top pattern not listed here leaves it at 0, as does the top joint.
        If side = 1 Then
            ' This value is not taken from the side-specific pattern chosen above; TPat is read
            ' again here even though side is 1.
            Select Case SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
                Case "H"
                    baseIndex = 3
                Case "B"
                    baseIndex = 4
                Case "P"
                    baseIndex = 2
                Case "T", "L"
                    baseIndex = 5
                Case "LX", "LY"
                    baseIndex = 4
                Case "C"
                    baseIndex = 6
            End Select
        End If
        ' H, B, P and L leave through Exit Function, so the result stays False even though H and L
        ' have set offsets by then.
        Select Case pattern
            ' H reads only the section kinds, not the solids. A blank kind leaves its first offset
            ' at 0; otherwise the first offset becomes the full section height. The second offsets
            ' stay 0 either way.
            Case "H"
                If xKind <> "" Then
                    xOffset1 = xHeight
                End If
                If yKind <> "" Then
                    yOffset1 = yHeight
                End If
                Exit Function
            ' B and P leave all four offsets at the zeros set above.
            Case "B", "P"
                Exit Function
            Case "L"
                ' Unlike H, L copies both heights without checking whether the kinds are blank.
                xOffset1 = xHeight
                yOffset1 = yHeight
                Exit Function
            ' Net result: xOffset1 = xHeight - yWidth / 2, xOffset2 = 0, yOffset1 = yHeight.
            ' Example: xHeight 400 and yWidth 200 give xOffset1 300.
            Case "LX"
                ' xOffset2 holds the intermediate xHeight - yWidth / 2, which is then moved to
                ' xOffset1 and cleared, so only the first x offset carries a value when the case
                ' ends.
                xOffset1 = yWidth / 2
                xOffset2 = xHeight - xOffset1
                yOffset1 = yHeight
                xOffset1 = xOffset2
                xOffset2 = 0
            ' Mirror of LX: yOffset1 = yHeight - xWidth / 2, yOffset2 = 0, xOffset1 = xHeight.
            ' Example: yHeight 500 and xWidth 300 give yOffset1 350.
            Case "LY"
                ' This is the same shuffle on the y pair, with yOffset2 holding the intermediate
                ' value.
                yOffset1 = xWidth / 2
                yOffset2 = yHeight - yOffset1
                xOffset1 = xHeight
                yOffset1 = yOffset2
                yOffset2 = 0
            ' T measures each qualifying section against the crossing of centre lines through
            ' solids baseIndex+3 and baseIndex+5. If neither kind qualifies, the case ends with
            ' all four offsets zero and the function returns True.
            Case "T"

                ' Only these section kinds get a clearance calculation; any other kind leaves the
                ' x offsets at 0.
                If xKind = "H" OrElse xKind = "BH" OrElse xKind = "HY" OrElse xKind = "SH" Then
                    ' This is a default for the y pair. The y block below replaces it with
                    ' measured values when the y kind also qualifies.
                    yOffset1 = yHeight
                    ' Dim (4) gives slots 0 to 4, and FindCrossClearance reads only slots 1 to 4.
                    Dim xPolyAX(4) As Double
                    Dim xPolyAY(4) As Double
                    Dim xPolyBX(4) As Double
                    Dim xPolyBY(4) As Double
                    Dim solidA As Integer, solidB As Integer
                    If side = 0 Then
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 1
                        ' Do ... Loop Until runs the body before testing, so the loop copies
                        ' points 1, 2, 3 and 4 and stops when the index reaches 5.
                        Do
                            ' solids must hold entries at solidA and solidB with at least four
                            ' points, or eight for the bottom joint. Otherwise this indexing
                            ' raises an exception, and no error handler is active in this
                            ' function.
                            xPolyAX(pointIndex1) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 4
                        ' solidB sits two indices after solidA, so the top joint with baseIndex 0
                        ' builds its quads from solids 3 and 5.
                        solidB = baseIndex + 5
                        Dim pointIndex2 As Integer = 1
                        Do
                            xPolyBX(pointIndex2) = solids(solidB).Points(pointIndex2).x
                            xPolyBY(pointIndex2) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 4
                    Else
                        ' Points 5-8 are shifted down by 4 so both joints fill slots 1-4; slot 0
                        ' stays unused.
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 5
                        Do
                            xPolyAX(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 8
                        solidB = baseIndex + 5
                        Dim pointIndex2 As Integer = 5
                        Do
                            xPolyBX(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).x
                            xPolyBY(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 8
                    End If
                    ' A failure here returns False with yOffset1 already set to yHeight.
                    If FindCrossClearance(xHeight, xFlange, xPolyAX, xPolyAY, xPolyBX, xPolyBY, nearOffset, farOffset) = False Then Exit Function
                    ' This line is reached only when FindCrossClearance returned True, so both
                    ' values already include xFlange and their sum is at most xHeight.
                    xOffset1 = nearOffset
                    xOffset2 = farOffset
                End If

                ' This block runs whether or not the x block ran, so a T joint can end with both
                ' pairs measured, only one pair measured, or neither.
                If yKind = "H" OrElse yKind = "BH" OrElse yKind = "HY" OrElse yKind = "SH" Then
                    ' When the x kind did not qualify, the first x offset gets the full x height,
                    ' mirroring the default the x block gives yOffset1.
                    If Not (xKind = "H" OrElse xKind = "BH" OrElse xKind = "HY" OrElse xKind = "SH") Then xOffset1 = xHeight
                    ' The quads come from the same solids and points as the x block, so the centre
                    ' lines are the same and only the depth limit and the added flange differ.
                    ' Example: distances 150 and 249 give x offsets 162 and 261 with xFlange 12,
                    ' and y offsets 166 and 265 with yFlange 16.
                    Dim yPolyAX(4) As Double
                    Dim yPolyAY(4) As Double
                    Dim yPolyBX(4) As Double
                    Dim yPolyBY(4) As Double
                    Dim solidA As Integer, solidB As Integer
                    If side = 0 Then
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 1
                        Do
                            yPolyAX(pointIndex1) = solids(solidA).Points(pointIndex1).x
                            yPolyAY(pointIndex1) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 4
                        solidB = baseIndex + 5
                        Dim pointIndex2 As Integer = 1
                        Do
                            yPolyBX(pointIndex2) = solids(solidB).Points(pointIndex2).x
                            yPolyBY(pointIndex2) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 4
                    Else
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 5
                        Do
                            yPolyAX(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).x
                            yPolyAY(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 8
                        solidB = baseIndex + 5
                        Dim pointIndex2 As Integer = 5
                        Do
                            yPolyBX(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).x
                            yPolyBY(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 8
                    End If
                    ' Failing here returns False with whatever the x side left: either the
                    ' measured x offsets with yOffset1 equal to yHeight, or xOffset1 equal to
                    ' xHeight alone.
                    If FindCrossClearance(yHeight, yFlange, yPolyAX, yPolyAY, yPolyBX, yPolyBY, nearOffset, farOffset) = False Then Exit Function
                    ' On success this replaces the yHeight default that the x block set, if that
                    ' block ran.
                    yOffset1 = nearOffset
                    yOffset2 = farOffset
                End If

            ' Each direction runs an x check and then a y check on the same two quads with their
            ' roles swapped. Each pair of offsets is therefore measured from the ends of a
            ' different centre line. Any direction other than "X", including a blank one, takes
            ' the Else branch.
            Case "C"
                ' Some polygons here are stitched from two solids, points 1-2 from one and points
                ' 3-4 from another, so each centre line in FindCrossClearance joins an edge of one
                ' solid to an edge of the other.
                If direction = "X" Then
                    ' In the X branch, quad A is solid baseIndex+3 whole and quad B is stitched
                    ' from baseIndex+6 and baseIndex+7.
                    Dim xPolyAX(4) As Double
                    Dim xPolyAY(4) As Double
                    Dim xPolyBX(4) As Double
                    Dim xPolyBY(4) As Double
                    ' solidA and solidB are only scratch indices that the C branches reassign
                    ' before every copy, so their names do not tell which quad a solid fills.
                    Dim solidA As Integer, solidB As Integer
                    If side = 0 Then
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 1
                        Do
                            xPolyAX(pointIndex1) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 4
                        solidB = baseIndex + 6
                        Dim pointIndex2 As Integer = 1
                        Do
                            xPolyBX(pointIndex2) = solids(solidB).Points(pointIndex2).x
                            xPolyBY(pointIndex2) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 2
                        ' Points 3-4 of baseIndex+7 land in slots 3-4, so the midpoint of that
                        ' edge forms the second end of line B.
                        solidB = baseIndex + 7
                        Dim pointIndex3 As Integer = 3
                        Do
                            xPolyBX(pointIndex3) = solids(solidB).Points(pointIndex3).x
                            xPolyBY(pointIndex3) = solids(solidB).Points(pointIndex3).y
                            pointIndex3 = pointIndex3 + 1
                        Loop Until pointIndex3 > 4
                    Else
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 5
                        Do
                            xPolyAX(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 8
                        ' For the bottom joint, points 5-6 fill slots 1-2 and points 7-8 fill
                        ' slots 3-4 after the shift by 4.
                        solidB = baseIndex + 6
                        Dim pointIndex2 As Integer = 5
                        Do
                            xPolyBX(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).x
                            xPolyBY(pointIndex2 - 4) = solids(solidB).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 6
                        solidB = baseIndex + 7
                        Dim pointIndex3 As Integer = 7
                        Do
                            xPolyBX(pointIndex3 - 4) = solids(solidB).Points(pointIndex3).x
                            xPolyBY(pointIndex3 - 4) = solids(solidB).Points(pointIndex3).y
                            pointIndex3 = pointIndex3 + 1
                        Loop Until pointIndex3 > 8
                    End If
                    ' A failure here returns False with all offsets still zero.
                    If FindCrossClearance(xHeight, xFlange, xPolyAX, xPolyAY, xPolyBX, xPolyBY, nearOffset, farOffset) = False Then Exit Function
                    ' These are written before the y check runs, so a later y failure leaves them
                    ' in place.
                    xOffset1 = nearOffset
                    xOffset2 = farOffset
                    ' New arrays hold the y check. Quad A is now the stitched one from baseIndex+6
                    ' and +7, and quad B is solid baseIndex+3, the reverse of the x check. The
                    ' distances are therefore taken from the ends of the other centre line.
                    Dim yPolyAX(4) As Double
                    Dim yPolyAY(4) As Double
                    Dim yPolyBX(4) As Double
                    Dim yPolyBY(4) As Double
                    If side = 0 Then
                        solidB = baseIndex + 6
                        Dim pointIndex4 As Integer = 1
                        Do
                            yPolyAX(pointIndex4) = solids(solidB).Points(pointIndex4).x
                            yPolyAY(pointIndex4) = solids(solidB).Points(pointIndex4).y
                            pointIndex4 = pointIndex4 + 1
                        Loop Until pointIndex4 > 2
                        solidA = baseIndex + 7
                        Dim pointIndex5 As Integer = 3
                        Do
                            yPolyAX(pointIndex5) = solids(solidA).Points(pointIndex5).x
                            yPolyAY(pointIndex5) = solids(solidA).Points(pointIndex5).y
                            pointIndex5 = pointIndex5 + 1
                        Loop Until pointIndex5 > 4
                        solidB = baseIndex + 3
                        Dim pointIndex6 As Integer = 1
                        Do
                            yPolyBX(pointIndex6) = solids(solidB).Points(pointIndex6).x
                            yPolyBY(pointIndex6) = solids(solidB).Points(pointIndex6).y
                            pointIndex6 = pointIndex6 + 1
                        Loop Until pointIndex6 > 4
                    Else
                        solidB = baseIndex + 6
                        Dim pointIndex4 As Integer = 5
                        Do
                            yPolyAX(pointIndex4 - 4) = solids(solidB).Points(pointIndex4).x
                            yPolyAY(pointIndex4 - 4) = solids(solidB).Points(pointIndex4).y
                            pointIndex4 = pointIndex4 + 1
                        Loop Until pointIndex4 > 6
                        solidA = baseIndex + 7
                        Dim pointIndex5 As Integer = 7
                        Do
                            yPolyAX(pointIndex5 - 4) = solids(solidA).Points(pointIndex5).x
                            yPolyAY(pointIndex5 - 4) = solids(solidA).Points(pointIndex5).y
                            pointIndex5 = pointIndex5 + 1
                        Loop Until pointIndex5 > 8
                        solidB = baseIndex + 3
                        Dim pointIndex6 As Integer = 5
                        Do
                            yPolyBX(pointIndex6 - 4) = solids(solidB).Points(pointIndex6).x
                            yPolyBY(pointIndex6 - 4) = solids(solidB).Points(pointIndex6).y
                            pointIndex6 = pointIndex6 + 1
                        Loop Until pointIndex6 > 8
                    End If
                    ' A failure here returns False after the x offsets have been set.
                    If FindCrossClearance(yHeight, yFlange, yPolyAX, yPolyAY, yPolyBX, yPolyBY, nearOffset, farOffset) = False Then Exit Function
                    yOffset1 = nearOffset
                    yOffset2 = farOffset
                Else


                    ' In the Else branch, quad A is stitched from points 1-2 of baseIndex+3 and
                    ' points 3-4 of baseIndex+7, and quad B is solid baseIndex+6 whole.
                    Dim xPolyAX(4) As Double
                    Dim xPolyAY(4) As Double
                    Dim xPolyBX(4) As Double
                    Dim xPolyBY(4) As Double
                    Dim solidA As Integer, solidB As Integer
                    If side = 0 Then
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 1
                        Do
                            xPolyAX(pointIndex1) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 2
                        solidA = baseIndex + 7
                        Dim pointIndex2 As Integer = 3
                        Do
                            xPolyAX(pointIndex2) = solids(solidA).Points(pointIndex2).x
                            xPolyAY(pointIndex2) = solids(solidA).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 4
                        solidB = baseIndex + 6
                        Dim pointIndex3 As Integer = 1
                        Do
                            xPolyBX(pointIndex3) = solids(solidB).Points(pointIndex3).x
                            xPolyBY(pointIndex3) = solids(solidB).Points(pointIndex3).y
                            pointIndex3 = pointIndex3 + 1
                        Loop Until pointIndex3 > 4
                    Else
                        solidA = baseIndex + 3
                        Dim pointIndex1 As Integer = 5
                        Do
                            xPolyAX(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).x
                            xPolyAY(pointIndex1 - 4) = solids(solidA).Points(pointIndex1).y
                            pointIndex1 = pointIndex1 + 1
                        Loop Until pointIndex1 > 6
                        solidA = baseIndex + 7
                        Dim pointIndex2 As Integer = 7
                        Do
                            xPolyAX(pointIndex2 - 4) = solids(solidA).Points(pointIndex2).x
                            xPolyAY(pointIndex2 - 4) = solids(solidA).Points(pointIndex2).y
                            pointIndex2 = pointIndex2 + 1
                        Loop Until pointIndex2 > 8
                        solidB = baseIndex + 6
                        Dim pointIndex3 As Integer = 5
                        Do
                            xPolyBX(pointIndex3 - 4) = solids(solidB).Points(pointIndex3).x
                            xPolyBY(pointIndex3 - 4) = solids(solidB).Points(pointIndex3).y
                            pointIndex3 = pointIndex3 + 1
                        Loop Until pointIndex3 > 8
                    End If
                    ' Failing this first check leaves every offset at the zero set near the top.
                    If FindCrossClearance(xHeight, xFlange, xPolyAX, xPolyAY, xPolyBX, xPolyBY, nearOffset, farOffset) = False Then Exit Function
                    xOffset1 = nearOffset
                    xOffset2 = farOffset
                    ' The y check swaps roles here too: quad A is solid baseIndex+6 and quad B is
                    ' the stitched quad from baseIndex+3 and +7.
                    Dim yPolyAX(4) As Double
                    Dim yPolyAY(4) As Double
                    Dim yPolyBX(4) As Double
                    Dim yPolyBY(4) As Double
                    If side = 0 Then
                        solidB = baseIndex + 6
                        Dim pointIndex4 As Integer = 1
                        Do
                            yPolyAX(pointIndex4) = solids(solidB).Points(pointIndex4).x
                            yPolyAY(pointIndex4) = solids(solidB).Points(pointIndex4).y
                            pointIndex4 = pointIndex4 + 1
                        Loop Until pointIndex4 > 4
                        solidA = baseIndex + 3
                        Dim pointIndex5 As Integer = 1
                        Do
                            yPolyBX(pointIndex5) = solids(solidA).Points(pointIndex5).x
                            yPolyBY(pointIndex5) = solids(solidA).Points(pointIndex5).y
                            pointIndex5 = pointIndex5 + 1
                        Loop Until pointIndex5 > 2
                        solidA = baseIndex + 7
                        Dim pointIndex6 As Integer = 3
                        Do
                            yPolyBX(pointIndex6) = solids(solidA).Points(pointIndex6).x
                            yPolyBY(pointIndex6) = solids(solidA).Points(pointIndex6).y
                            pointIndex6 = pointIndex6 + 1
                        Loop Until pointIndex6 > 4
                    Else
                        solidB = baseIndex + 6
                        Dim pointIndex4 As Integer = 5
                        Do
                            yPolyAX(pointIndex4 - 4) = solids(solidB).Points(pointIndex4).x
                            yPolyAY(pointIndex4 - 4) = solids(solidB).Points(pointIndex4).y
                            pointIndex4 = pointIndex4 + 1
                        Loop Until pointIndex4 > 8
                        solidA = baseIndex + 3
                        Dim pointIndex5 As Integer = 5
                        Do
                            yPolyBX(pointIndex5 - 4) = solids(solidA).Points(pointIndex5).x
                            yPolyBY(pointIndex5 - 4) = solids(solidA).Points(pointIndex5).y
                            pointIndex5 = pointIndex5 + 1
                        Loop Until pointIndex5 > 6
                        solidA = baseIndex + 7
                        Dim pointIndex6 As Integer = 7
                        Do
                            yPolyBX(pointIndex6 - 4) = solids(solidA).Points(pointIndex6).x
                            yPolyBY(pointIndex6 - 4) = solids(solidA).Points(pointIndex6).y
                            pointIndex6 = pointIndex6 + 1
                        Loop Until pointIndex6 > 8
                    End If
                    ' Failing here leaves the x offsets from above in place while the y pair stays
                    ' zero.
                    If FindCrossClearance(yHeight, yFlange, yPolyAX, yPolyAY, yPolyBX, yPolyBY, nearOffset, farOffset) = False Then Exit Function
                    yOffset1 = nearOffset
                    yOffset2 = farOffset
                End If

        End Select
        ' Only LX, LY, T, C and unmatched patterns reach this line. An unmatched pattern,
        ' including an empty one, returns True with all four offsets zero.
        CalcEdgeOffsets = True

    End Function
    ''' <summary>
    ''' Runs a centre line through each quad, from the midpoint of edge 1-2 to the midpoint of edge
    ''' 3-4, and crosses line A with line B. The two offsets are the distances from A's two ends to
    ''' the crossing, cut to whole units, smaller first, each plus the flange. Only slots 1 to 4 of
    ''' the arrays are read.
    ''' </summary>
    Private Shared Function FindCrossClearance(ByVal depth As Double, ByVal flange As Double, ByVal xsA() As Double, ByVal ysA() As Double, ByVal xsB() As Double, ByVal ysB() As Double, _
                        ByRef nearOffset As Double, ByRef farOffset As Double) As Boolean

        ' False is the value every Exit Function below returns.
        FindCrossClearance = False
        Dim ax1, ay1, ax2, ay2, bx1, by1, bx2, by2 As Double
        ' Each centre-line end is the average of two corners. Example: corners (0,0) and (100,0)
        ' give (50,0), and corners (0,400) and (100,400) give (50,400), so line A runs up the
        ' middle of the quad.
        ax1 = (xsA(1) + xsA(2)) / 2
        ay1 = (ysA(1) + ysA(2)) / 2
        ax2 = (xsA(3) + xsA(4)) / 2
        ay2 = (ysA(3) + ysA(4)) / 2
        ' Line B is built the same way. Its ends only help locate the crossing and play no part in
        ' the distances.
        bx1 = (xsB(1) + xsB(2)) / 2
        by1 = (ysB(1) + ysB(2)) / 2
        bx2 = (xsB(3) + xsB(4)) / 2
        by2 = (ysB(3) + ysB(4)) / 2
        ' crossX and crossY receive the crossing from CalcCross, and any return value other than
        ' -1 is taken as a usable crossing.
        Dim crossX, crossY As Double
        ' A result of -1 returns False with nearOffset and farOffset untouched.
        If GarroLor.CoordTool.CalcCross(ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, crossX, crossY) = -1 Then Exit Function
        ' From here a runtime error in the distance calls does not throw; execution carries on and
        ' the Err check below turns it into False.
        On Error Resume Next
        ' Clearing first means that only an error raised by the lines that follow can set failed.
        Err.Clear()
        Dim dist1, dist2 As Double
        Dim failed As Boolean
        failed = False
        ' Int drops the fraction, so 150.7 becomes 150; the distances are not negative, so this is
        ' plain truncation.
        dist1 = Int(GarroLor.CoordTool.PointPointDist(ax1, ay1, crossX, crossY))
        ' When the crossing lies between A's ends, the two distances add up to about the length of
        ' line A, short by less than 2 because of the truncation.
        dist2 = Int(GarroLor.CoordTool.PointPointDist(ax2, ay2, crossX, crossY))
        ' Swapping keeps nearOffset no larger than farOffset whichever end of A is closer to the
        ' crossing.
        If dist1 > dist2 Then
            GarroLor.CoordTool.SwapValue(dist1, dist2)
        End If
        ' The flange is added at each end, so the sum later compared with depth includes it twice.
        nearOffset = dist1 + flange
        farOffset = dist2 + flange
        ' Err.Number is non-zero if any statement since Err.Clear raised an error, even though
        ' execution went on past it.
        If Err.Number <> 0 Then
            failed = True
        End If
        ' This restores normal error handling before returning, so errors after this point reach
        ' the caller.
        On Error GoTo 0
        If failed = True Then Exit Function
        ' Both offsets are already written to the ByRef arguments, so the caller holds them even
        ' when this check returns False. Example: distances 150.7 and 249.2 become 150 and 249,
        ' flange 12 makes them 162 and 261, and a depth of 400 fails because 423 exceeds it.
        If depth < nearOffset + farOffset Then Exit Function
        ' This is reached only when depth is at least the sum, and equality passes. With distances
        ' 150 and 249 and flange 12, a depth of 423 returns True.
        FindCrossClearance = True

    End Function
    ''' <summary>
    ''' Measures the first two edges of the first face of solid 1: length1 runs from point 1 to 2,
    ''' length2 from point 2 to 3. Solids are read from index 1; slot 0 is skipped.
    ''' </summary>
    Private Shared Sub GetSolidEdgeLengths(ByVal solids() As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid, ByRef length1 As Double, ByRef length2 As Double)

        ' With no solid past index 0 both lengths are 0.
        If UBound(solids) < 1 Then
            length1 = 0
            length2 = 0
            Exit Sub
        End If
        ' Column 0 holds PointNum and PointFlag and points fill columns 1-8, so each solid's
        ' Points must have an upper bound of 8 or less.
        Dim xs(UBound(solids), 8) As Double
        Dim ys(UBound(solids), 8) As Double
        Dim zs(UBound(solids), 8) As Double
        Dim solidIndex As Integer, pointIndex As Integer, faceIndex As Integer
        For solidIndex = 1 To UBound(solids)
            ' Column 0 of xs carries PointNum and column 0 of ys carries PointFlag into
            ' BuildCoordinateTable, while column 0 of zs stays 0.
            xs(solidIndex, 0) = solids(solidIndex).PointNum
            ys(solidIndex, 0) = solids(solidIndex).PointFlag
            ' Points are copied from index 1, so any Points slot 0 is ignored.
            For pointIndex = 1 To UBound(solids(solidIndex).Points)
                xs(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).x
                ys(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).y
                zs(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).z
            Next pointIndex
        Next solidIndex
        Dim faceX(,) As Double
        Dim faceY(,) As Double
        Dim faceZ(,) As Double
        ' The reads below index row 1 up to column 4, beyond these (0, 0) sizes, so they rely on
        ' BuildCoordinateTable returning larger tables.
        ReDim faceX(0, 0)
        ReDim faceY(0, 0)
        ReDim faceZ(0, 0)
        BuildCoordinateTable(xs, ys, zs, faceX, faceY, faceZ)
        ' Only solid 1 is measured; later solids are copied into the tables but not read here.
        solidIndex = 1
        ' A -1 in column 0 of solid 1 gives both lengths the top X section height instead of a
        ' measurement.
        If faceX(solidIndex, 0) = -1 Then
            length2 = GarroLor.FileFormat.ColumnCoreSettings.TXShape.HH
            length1 = length2
            Exit Sub
        End If
        ' Face n occupies columns 1 + 4n to 4 + 4n, so faceIndex 0 selects columns 1 to 4.
        faceIndex = 0
        Dim x1, y1, z1, x2, y2, z2, x3, y3, z3 As Double
        x1 = faceX(solidIndex, 1 + faceIndex * 4)
        y1 = faceY(solidIndex, 1 + faceIndex * 4)
        z1 = faceZ(solidIndex, 1 + faceIndex * 4)
        x2 = faceX(solidIndex, 2 + faceIndex * 4)
        y2 = faceY(solidIndex, 2 + faceIndex * 4)
        z2 = faceZ(solidIndex, 2 + faceIndex * 4)
        x3 = faceX(solidIndex, 3 + faceIndex * 4)
        y3 = faceY(solidIndex, 3 + faceIndex * 4)
        z3 = faceZ(solidIndex, 3 + faceIndex * 4)
        Dim x4, y4, z4 As Double
        x4 = faceX(solidIndex, 4 + faceIndex * 4)
        y4 = faceY(solidIndex, 4 + faceIndex * 4)
        z4 = faceZ(solidIndex, 4 + faceIndex * 4)
        ' Example: points (0,0,0), (300,0,0) and (300,0,400) give length1 300 and length2 400.
        length1 = Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        length2 = Sqrt((x3 - x2) ^ 2 + (y3 - y2) ^ 2 + (z3 - z2) ^ 2)

    End Sub

End Class
End Namespace
