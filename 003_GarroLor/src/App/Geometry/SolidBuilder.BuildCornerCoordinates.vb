' Builds the eight corner coordinates of an element from the solids of a Polygon3DArrayxStructure,
' with a shape-type string deciding which solid and point supply each corner.
' BuildCornerCoordinates fills a 1-based corner array in one of three ways: by SetCylinderBox, by
' copying points directly, or by deriving points with CalcMove3D and a length from
' FileFormat.BRACS.Shape. It then splits the corners into separate X, Y and Z arrays for the
' caller. RotatePolygonPoints rotates solid points in place when the shared angle in
' FileFormat.BRATH is nonzero. GetShapeCode maps the shared FileFormat.BRACS.Shape.KEI to an
' integer code, and both helpers read that shared FileFormat state rather than parameters, so it
' must be set before they run.
Imports GarroLor
Imports GarroLor.CalcSub
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Class SolidBuilder
    ''' <summary>
    ''' Corners are indexed 1 to 8, and the solid supplying each corner changes with sType. Each
    ''' corner is either point k of some solid or a point CalcMove3D derives from two points of one
    ''' solid. The three output arrays are ByRef because ReDim replaces them. The cases read solids
    ''' up to index 7 (for "2C") and points up to 8, so P1.Solids must hold every solid its case
    ''' names.
    ''' </summary>
    Friend Shared Sub BuildCornerCoordinates(ByVal sType As String, ByVal P1 As GarroLor.FileFormat.Polygon3DArrayxStructure, ByRef FEMP03ELM00X As Double(), ByRef FEMP03ELM00Y As Double(), ByRef FEMP03ELM00Z As Double())
        ' New Point3D(8) declares upper bound 8, giving nine slots; slot 0 is never filled. An
        ' sType not listed below leaves every slot as created.
        Dim FEMP03ELM00 As Point3D() = New Point3D(8) {}
        Dim P1_1 As New Point3D
        Dim P1_2 As New Point3D()
        Select Case sType
            Case "R", "P"
                P1_1 = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                P1_2 = New Point3D(P1.Solids(1).Points(2).x, P1.Solids(1).Points(2).y, P1.Solids(1).Points(2).z)
                ' Only the two points of solid 1 and its PointFlag are used
                ' here. SetCylinderBox receives the corner array and is the only source of corners
                ' in this case.
                Call SetCylinderBox(P1_1, P1_2, P1.Solids(1).PointFlag, FEMP03ELM00)
            ' Corners 1, 2, 5 and 6 come from solid 1 and corners 3, 4, 7 and 8 from solid 2, each
            ' using the point with the same index as the corner.
            Case "B", "C", "M", "H", "BH"
                FEMP03ELM00(1) = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(1).Points(2).x, P1.Solids(1).Points(2).y, P1.Solids(1).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(2).Points(3).x, P1.Solids(2).Points(3).y, P1.Solids(2).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(2).Points(4).x, P1.Solids(2).Points(4).y, P1.Solids(2).Points(4).z)
                FEMP03ELM00(5) = New Point3D(P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(1).Points(6).x, P1.Solids(1).Points(6).y, P1.Solids(1).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(2).Points(7).x, P1.Solids(2).Points(7).y, P1.Solids(2).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(2).Points(8).x, P1.Solids(2).Points(8).y, P1.Solids(2).Points(8).z)
            ' Same index pattern spread over four solids: corners 1 and 5 from solid 1, 2 and 6
            ' from solid 6, 3 and 7 from solid 7, 4 and 8 from solid 2.
            Case "2C"
                FEMP03ELM00(1) = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(6).Points(2).x, P1.Solids(6).Points(2).y, P1.Solids(6).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(7).Points(3).x, P1.Solids(7).Points(3).y, P1.Solids(7).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(2).Points(4).x, P1.Solids(2).Points(4).y, P1.Solids(2).Points(4).z)
                FEMP03ELM00(5) = New Point3D(P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(6).Points(6).x, P1.Solids(6).Points(6).y, P1.Solids(6).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(7).Points(7).x, P1.Solids(7).Points(7).y, P1.Solids(7).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(2).Points(8).x, P1.Solids(2).Points(8).y, P1.Solids(2).Points(8).z)
            ' Like "2C" but with solids 4 and 5 in place of 6 and 7.
            Case "2M"
                FEMP03ELM00(1) = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(4).Points(2).x, P1.Solids(4).Points(2).y, P1.Solids(4).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(5).Points(3).x, P1.Solids(5).Points(3).y, P1.Solids(5).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(2).Points(4).x, P1.Solids(2).Points(4).y, P1.Solids(2).Points(4).z)
                FEMP03ELM00(5) = New Point3D(P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(4).Points(6).x, P1.Solids(4).Points(6).y, P1.Solids(4).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(5).Points(7).x, P1.Solids(5).Points(7).y, P1.Solids(5).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(2).Points(8).x, P1.Solids(2).Points(8).y, P1.Solids(2).Points(8).z)
            ' Corners 1 and 5 are derived points. The rest are copied: 2 and 6 from solid 2, and
            ' 3, 4, 7 and 8 from solid 1.
            Case "L"
                Dim P1_3 As New Point3D()
                Dim P1_4 As New Point3D()
                ' CalcMove3D gets solid 2's point 2 as both of its first two points, point 1 as
                ' the third and Shape.P2 as the length, and writes its result into P1_3. The next
                ' call does the same with points 6 and 5 into P1_4.
                CalcMove3D(P1.Solids(2).Points(2).x, P1.Solids(2).Points(2).y, P1.Solids(2).Points(2).z,
                           P1.Solids(2).Points(2).x, P1.Solids(2).Points(2).y, P1.Solids(2).Points(2).z,
                           P1.Solids(2).Points(1).x, P1.Solids(2).Points(1).y, P1.Solids(2).Points(1).z,
                           FileFormat.BRACS.Shape.P2, P1_3.x, P1_3.y, P1_3.z)
                CalcMove3D(P1.Solids(2).Points(6).x, P1.Solids(2).Points(6).y, P1.Solids(2).Points(6).z,
                           P1.Solids(2).Points(6).x, P1.Solids(2).Points(6).y, P1.Solids(2).Points(6).z,
                           P1.Solids(2).Points(5).x, P1.Solids(2).Points(5).y, P1.Solids(2).Points(5).z,
                           FileFormat.BRACS.Shape.P2, P1_4.x, P1_4.y, P1_4.z)
                FEMP03ELM00(1) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(2).Points(2).x, P1.Solids(2).Points(2).y, P1.Solids(2).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(1).Points(3).x, P1.Solids(1).Points(3).y, P1.Solids(1).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(1).Points(4).x, P1.Solids(1).Points(4).y, P1.Solids(1).Points(4).z)
                FEMP03ELM00(5) = New Point3D(P1_4.x, P1_4.y, P1_4.z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(2).Points(6).x, P1.Solids(2).Points(6).y, P1.Solids(2).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(1).Points(7).x, P1.Solids(1).Points(7).y, P1.Solids(1).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(1).Points(8).x, P1.Solids(1).Points(8).y, P1.Solids(1).Points(8).z)
            ' Four derived points, all using Shape.P2. P1_3 and P1_4 come from solid 2 (point 3
            ' with 4, point 7 with 8), and P1_5 and P1_6 from solid 4 (point 4 with 3, point 8
            ' with 7). They fill corners 4, 8, 3 and 7 respectively; corners 1, 5 are copied from
            ' solid 1 and 2, 6 from solid 3.
            Case "2L"
                Dim P1_3 As New Point3D()
                Dim P1_4 As New Point3D()
                Dim P1_5 As New Point3D()
                Dim P1_6 As New Point3D()
                CalcMove3D(P1.Solids(2).Points(3).x, P1.Solids(2).Points(3).y, P1.Solids(2).Points(3).z,
                           P1.Solids(2).Points(3).x, P1.Solids(2).Points(3).y, P1.Solids(2).Points(3).z,
                           P1.Solids(2).Points(4).x, P1.Solids(2).Points(4).y, P1.Solids(2).Points(4).z,
                           FileFormat.BRACS.Shape.P2, P1_3.x, P1_3.y, P1_3.z)
                CalcMove3D(P1.Solids(2).Points(7).x, P1.Solids(2).Points(7).y, P1.Solids(2).Points(7).z,
                           P1.Solids(2).Points(7).x, P1.Solids(2).Points(7).y, P1.Solids(2).Points(7).z,
                           P1.Solids(2).Points(8).x, P1.Solids(2).Points(8).y, P1.Solids(2).Points(8).z,
                           FileFormat.BRACS.Shape.P2, P1_4.x, P1_4.y, P1_4.z)
                CalcMove3D(P1.Solids(4).Points(4).x, P1.Solids(4).Points(4).y, P1.Solids(4).Points(4).z,
                           P1.Solids(4).Points(4).x, P1.Solids(4).Points(4).y, P1.Solids(4).Points(4).z,
                           P1.Solids(4).Points(3).x, P1.Solids(4).Points(3).y, P1.Solids(4).Points(3).z,
                           FileFormat.BRACS.Shape.P2, P1_5.x, P1_5.y, P1_5.z)
                CalcMove3D(P1.Solids(4).Points(8).x, P1.Solids(4).Points(8).y, P1.Solids(4).Points(8).z,
                           P1.Solids(4).Points(8).x, P1.Solids(4).Points(8).y, P1.Solids(4).Points(8).z,
                           P1.Solids(4).Points(7).x, P1.Solids(4).Points(7).y, P1.Solids(4).Points(7).z,
                           FileFormat.BRACS.Shape.P2, P1_6.x, P1_6.y, P1_6.z)
                FEMP03ELM00(1) = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(3).Points(2).x, P1.Solids(3).Points(2).y, P1.Solids(3).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1_5.x, P1_5.y, P1_5.z)
                FEMP03ELM00(4) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(5) = New Point3D(P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(3).Points(6).x, P1.Solids(3).Points(6).y, P1.Solids(3).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1_6.x, P1_6.y, P1_6.z)
                FEMP03ELM00(8) = New Point3D(P1_4.x, P1_4.y, P1_4.z)
            ' Uses only solid 1, with Shape.P1 as the length instead of P2. P1_3 is one scratch
            ' point reused by four CalcMove3D calls, so each result must be copied into its corner
            ' before the next call overwrites it. Moving a copy below the following call would put
            ' a later result into the wrong corner.
            Case "CT"
                Dim P1_3 As New Point3D()
                ' Corner 1 comes from points 4 and 1, and the later calls pair 3 with 2, 8 with 5
                ' and 7 with 6 for corners 2, 5 and 6. Corners 3, 4, 7 and 8 are the first point
                ' of each pair, copied unchanged.
                CalcMove3D(P1.Solids(1).Points(4).x, P1.Solids(1).Points(4).y, P1.Solids(1).Points(4).z,
                           P1.Solids(1).Points(4).x, P1.Solids(1).Points(4).y, P1.Solids(1).Points(4).z,
                           P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z,
                           FileFormat.BRACS.Shape.P1, P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(1) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                CalcMove3D(P1.Solids(1).Points(3).x, P1.Solids(1).Points(3).y, P1.Solids(1).Points(3).z,
                           P1.Solids(1).Points(3).x, P1.Solids(1).Points(3).y, P1.Solids(1).Points(3).z,
                           P1.Solids(1).Points(2).x, P1.Solids(1).Points(2).y, P1.Solids(1).Points(2).z,
                           FileFormat.BRACS.Shape.P1, P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(2) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(1).Points(3).x, P1.Solids(1).Points(3).y, P1.Solids(1).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(1).Points(4).x, P1.Solids(1).Points(4).y, P1.Solids(1).Points(4).z)
                CalcMove3D(P1.Solids(1).Points(8).x, P1.Solids(1).Points(8).y, P1.Solids(1).Points(8).z,
                           P1.Solids(1).Points(8).x, P1.Solids(1).Points(8).y, P1.Solids(1).Points(8).z,
                           P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z,
                           FileFormat.BRACS.Shape.P1, P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(5) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                CalcMove3D(P1.Solids(1).Points(7).x, P1.Solids(1).Points(7).y, P1.Solids(1).Points(7).z,
                           P1.Solids(1).Points(7).x, P1.Solids(1).Points(7).y, P1.Solids(1).Points(7).z,
                           P1.Solids(1).Points(6).x, P1.Solids(1).Points(6).y, P1.Solids(1).Points(6).z,
                           FileFormat.BRACS.Shape.P1, P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(6) = New Point3D(P1_3.x, P1_3.y, P1_3.z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(1).Points(7).x, P1.Solids(1).Points(7).y, P1.Solids(1).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(1).Points(8).x, P1.Solids(1).Points(8).y, P1.Solids(1).Points(8).z)
            ' All eight corners are solid 1's points in order, with nothing derived.
            Case "FB"
                FEMP03ELM00(1) = New Point3D(P1.Solids(1).Points(1).x, P1.Solids(1).Points(1).y, P1.Solids(1).Points(1).z)
                FEMP03ELM00(2) = New Point3D(P1.Solids(1).Points(2).x, P1.Solids(1).Points(2).y, P1.Solids(1).Points(2).z)
                FEMP03ELM00(3) = New Point3D(P1.Solids(1).Points(3).x, P1.Solids(1).Points(3).y, P1.Solids(1).Points(3).z)
                FEMP03ELM00(4) = New Point3D(P1.Solids(1).Points(4).x, P1.Solids(1).Points(4).y, P1.Solids(1).Points(4).z)
                FEMP03ELM00(5) = New Point3D(P1.Solids(1).Points(5).x, P1.Solids(1).Points(5).y, P1.Solids(1).Points(5).z)
                FEMP03ELM00(6) = New Point3D(P1.Solids(1).Points(6).x, P1.Solids(1).Points(6).y, P1.Solids(1).Points(6).z)
                FEMP03ELM00(7) = New Point3D(P1.Solids(1).Points(7).x, P1.Solids(1).Points(7).y, P1.Solids(1).Points(7).z)
                FEMP03ELM00(8) = New Point3D(P1.Solids(1).Points(8).x, P1.Solids(1).Points(8).y, P1.Solids(1).Points(8).z)
        End Select
        ' Each output is sized to the corner array's upper bound, 8, which discards any array the
        ' caller passed in. Index 0 keeps the Double default of 0 because only 1 to 8 are copied.
        ReDim FEMP03ELM00X(UBound(FEMP03ELM00))
        ReDim FEMP03ELM00Y(UBound(FEMP03ELM00))
        ReDim FEMP03ELM00Z(UBound(FEMP03ELM00))
        ' X(I), Y(I) and Z(I) together hold corner I.
        For I As Integer = 1 To 8
            FEMP03ELM00X(I) = FEMP03ELM00(I).x
            FEMP03ELM00Y(I) = FEMP03ELM00(I).y
            FEMP03ELM00Z(I) = FEMP03ELM00(I).z
        Next
    End Sub

    ''' <summary>
    ''' Rotates, in place, every point of each solid in jimen by passing it with BasePos, move and
    ''' FileFormat.BRATH.Angle to AxisRotate and writing jpRot back into the same slot. Nothing
    ''' changes when the angle is 0 or when Shape.KEI is "R" or "P". Solids with PointNum of 0 or
    ''' less are skipped, and only points 1 to PointNum are touched.
    ''' </summary>
    Private Shared Sub RotatePolygonPoints(ByVal BasePos As Point3D, ByVal move As Point3D, ByRef jimen As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        If FileFormat.BRATH.Angle <> 0 Then
            ' The empty Then branch leaves R and P shapes unrotated; any other KEI falls to the
            ' Else.
            If FileFormat.BRACS.Shape.KEI = "R" Or FileFormat.BRACS.Shape.KEI = "P" Then
            Else
                ' Index 0 of jimen is skipped, matching the 1-based layout used for solids and
                ' points.
                For I As Integer = 1 To UBound(jimen)
                    If jimen(I).PointNum > 0 Then
                        For J As Integer = 1 To jimen(I).PointNum
                            ' The point is copied into jp, and the result is written back one
                            ' field at a time, so AxisRotate works on copies rather than the array
                            ' slot itself.
                            Dim jp As Point3D = New Point3D(jimen(I).Points(J).x, jimen(I).Points(J).y, jimen(I).Points(J).z)
                            Dim jpRot As New Point3D()
                            AxisRotate(jp, BasePos, move, FileFormat.BRATH.Angle, jpRot)
                            jimen(I).Points(J).x = jpRot.x
                            jimen(I).Points(J).y = jpRot.y
                            jimen(I).Points(J).z = jpRot.z
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the shared FileFormat.BRACS.Shape.KEI to a fixed integer code; "H" and "BH" share 101.
    ''' Any kind not listed, such as "CT" or "FB", returns the initial 0. For example, KEI "2M"
    ''' returns 175.
    ''' </summary>
    Private Shared Function GetShapeCode() As Integer
        'リターンコード
        Dim stype As Integer = 0
        Select Case FileFormat.BRACS.Shape.KEI
            Case "C" : stype = 171
            Case "2C" : stype = 172
            Case "M" : stype = 173
            Case "2M" : stype = 175
            Case "L" : stype = 176
            Case "2L" : stype = 178
            Case "H" : stype = 101
            Case "BH" : stype = 101
            Case "R" : stype = 1
            Case "P" : stype = 103
            Case "B" : stype = 102
        End Select
        Return stype
    End Function

End Class
End Namespace
