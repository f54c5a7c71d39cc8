' Selects solids by their point flag, tests a point against two corners, classifies a building
' level from heights and offsets, and fits a bounding box around eight-corner shapes. The methods
' share no state: each reads only its arguments and returns its result through its return value or
' ByRef parameters. Arrays are 1-based throughout, and slot 0 is left unused.
Imports System.Math
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Namespace App.Geometry
    Partial Friend Class PolygonSplitter
        ''' <summary>
        ''' Fills ChoiceID1 and ChoiceID2 with the 1-based indices of solids not marked PointNot.
        ''' ChoiceID1 takes flag 1, or flag 2 if no solid has flag 1. ChoiceID2 takes flag 3, or
        ''' flag 2 if no solid has flag 3. If only flag 2 occurs, both lists hold the same solids.
        ''' </summary>
        Private Shared Sub CollectSolidIndices(ByVal Polydatalist As Polygon3DArrayxStructure, ByRef ChoiceID1() As Integer, ByRef ChoiceID2() As Integer)
            ReDim ChoiceID1(Polydatalist.SolidNum)
            ReDim ChoiceID2(Polydatalist.SolidNum)
            Dim PointFlag1 As Integer
            Dim PointFlag2 As Integer
            Dim PointFlagAll(3) As Boolean

            Dim cID11 As Integer
            Dim cID22 As Integer
            For n = 1 To 3
                PointFlagAll(n) = False
            Next

            ' Flags outside 1 to 3 are never recorded here. If neither candidate flag is found,
            ' the chosen flag stays 0, so solids with flag 0 are collected.
            For i = 1 To Polydatalist.SolidNum
                If Polydatalist.Solids(i).PointNot Then Continue For
                If Polydatalist.Solids(i).PointFlag > 0 And Polydatalist.Solids(i).PointFlag < 4 Then
                    PointFlagAll(CInt(Polydatalist.Solids(i).PointFlag)) = True
                End If
            Next

            If PointFlagAll(3) Then
                PointFlag2 = 3
            ElseIf PointFlagAll(2) Then
                PointFlag2 = 2
            End If

            If PointFlagAll(1) Then
                PointFlag1 = 1
            ElseIf PointFlagAll(2) Then
                PointFlag1 = 2
            End If

            cID11 = 0
            cID22 = 0
            For i = 1 To Polydatalist.SolidNum
                If Polydatalist.Solids(i).PointNot Then Continue For
                If CInt(Polydatalist.Solids(i).PointFlag) = PointFlag1 Then
                    cID11 += 1
                    ChoiceID1(cID11) = i
                End If
                If CInt(Polydatalist.Solids(i).PointFlag) = PointFlag2 Then
                    cID22 += 1
                    ChoiceID2(cID22) = i
                End If
            Next
            ' Trims each array to its match count, with slot 0 unused. With no matches, only slot
            ' 0 remains.
            ReDim Preserve ChoiceID1(cID11)
            ReDim Preserve ChoiceID2(cID22)

        End Sub
        ''' <summary>
        ''' Compares the x and y components only, each within CalcSub.Tolerance, first against the
        ''' right corner and then against the left.
        ''' </summary>
        Private Shared Function IsPointNearAnyCorner(ByVal x11 As Point3D, ByVal x_r As Double, ByVal y_r As Double, ByVal z_r As Double, ByVal x_l As Double, ByVal y_l As Double, ByVal z_l As Double) As Boolean
            IsPointNearAnyCorner = False
            If Abs(x11.x - (x_r)) < CalcSub.Tolerance And Abs(x11.y - (y_r)) < CalcSub.Tolerance Then
                IsPointNearAnyCorner = True
            ElseIf Abs(x11.x - (x_l)) < CalcSub.Tolerance And Abs(x11.y - (y_l)) < CalcSub.Tolerance Then
                IsPointNearAnyCorner = True
            End If
        End Function
        ''' <summary>
        ''' Starts from BuildingId (1 gives 2, 2 gives 3, anything else gives 1). The height checks
        ''' below can override that value.
        ''' </summary>
        Private Shared Function ClassifyBuildLevel(ByVal Wwwha As WWWHAIxStructure, ByVal Keinod_Non As KEINODExStructure, ByVal Keinod_Res1 As KEINODExStructure, ByVal Keinod_Res2 As KEINODExStructure, ByVal Keinod_Res3 As KEINODExStructure) As Integer
            Select Case Wwwha.BuildingId
                Case 1
                    ClassifyBuildLevel = 2
                Case 2
                    ClassifyBuildLevel = 3
                Case Else
                    ClassifyBuildLevel = 1
            End Select

            ' When both nodes are the same, only the sign of the corner offsets decides. If both
            ' checks fail, the BuildingId result is kept.
            If Keinod_Non.ID = Keinod_Res2.ID Then
                If Wwwha.Point(1).Offset.Z < 0 Then
                    ClassifyBuildLevel = 3
                ElseIf Wwwha.Point(4).Offset.Z > 0 Then
                    ClassifyBuildLevel = 2
                End If
            Else
                ' HW_1 minus Keinod_Non.PosiZ equals Point(1).Offset.Z, so an offset of 0.5 above
                ' tolerance gives 3. This branch always replaces the BuildingId result.
                Dim HW_1 As Double = Keinod_Non.PosiZ + Wwwha.Point(1).Offset.Z
                Dim HW_4 As Double = Keinod_Res2.PosiZ + Wwwha.Point(4).Offset.Z
                If HW_1 - Keinod_Non.PosiZ > CalcSub.Tolerance Then
                    ClassifyBuildLevel = 3
                ElseIf Keinod_Res2.PosiZ - HW_4 > CalcSub.Tolerance Then
                    ClassifyBuildLevel = 2
                Else
                    ClassifyBuildLevel = 1
                End If

            End If
        End Function
        ''' <summary>
        ''' Replaces lsBox with a fresh box, then widens it with all eight corner columns of every
        ''' row from 1 to UBound(pX). Row 0 is skipped.
        ''' </summary>
        Private Shared Sub ExpandBoundingBox(ByVal pX(,) As Double, ByVal pY(,) As Double, ByVal pZ(,) As Double, ByRef lsBox As CoordTool.BoundingBox3D)
            lsBox = New CoordTool.BoundingBox3D
            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer
            For Cntp = 1 To UBound(pX)
                ' The two passes cover columns 1, 5, 8, 4 and then 2, 6, 7, 3, so all eight
                ' corners are visited. Visiting order does not change a min/max result.
                For m = 1 To 2
                    Select Case m
                        Case 1
                            i1 = 1
                            i2 = 5
                            i3 = 8
                            i4 = 4
                        Case 2
                            i1 = 2
                            i2 = 6
                            i3 = 7
                            i4 = 3
                    End Select
                    CoordTool.MinMax3D(New Point3D(pX(Cntp, i1), pY(Cntp, i1), pZ(Cntp, i1)), 0, lsBox)
                    CoordTool.MinMax3D(New Point3D(pX(Cntp, i2), pY(Cntp, i2), pZ(Cntp, i2)), 0, lsBox)
                    CoordTool.MinMax3D(New Point3D(pX(Cntp, i3), pY(Cntp, i3), pZ(Cntp, i3)), 0, lsBox)
                    CoordTool.MinMax3D(New Point3D(pX(Cntp, i4), pY(Cntp, i4), pZ(Cntp, i4)), 0, lsBox)
                Next
            Next

        End Sub


    End Class

End Namespace
