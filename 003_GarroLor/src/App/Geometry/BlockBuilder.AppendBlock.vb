' Grows and fills per-block records on bar elements, and builds new bar elements by splitting a
' four-corner block into evenly spaced lines. Each element keeps parallel per-block arrays indexed
' 1..Nblock, with slot 0 unused. AppendBlock and SplitBlockIntoPanels resize all of those arrays
' together before writing the new slot. Grid indices are adjusted using shared module state
' (KeiNode, CellGrid, Nspx, Nspy, CCCHP, ColumnCoreSettings). The remaining helpers handle job-row
' lookup, text splitting, unit vectors, code-to-value mapping, point rotation and a division that
' yields an integer.
Imports GarroLor.FileFormat

Imports System.Math
Imports SCLib4
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.JobData
Namespace App.Geometry
Partial Module BlockBuilder

#Region "ブレースチェック"
    ''' <summary>
    ''' Adds one block to BRACE(ibrace) by raising Nblock and resizing every parallel array to that
    ''' new upper bound, so the new block sits at index Nblock. Every array must be resized here, or
    ''' a later write at Nblock goes out of range. Grid indices start as sX1, sY1 and sZ, then may
    ''' be shifted by the ID-specific rules below. Hasami1 decides the stored angle.
    ''' </summary>
    Private Sub AppendBlock(ByRef ibrace As Integer, ByRef BRACE() As BarElement, ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double,
                 ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double, ByVal Fugo As String,
                 ByVal sX1 As Integer, ByVal sY1 As Integer, ByVal sZ As Integer, ByVal Torio As Integer, ByVal Hasami1 As Boolean,
                 Optional ByVal DivX As Integer = 0, Optional ByVal DivY As Integer = 0,
                 Optional ByVal MinX As Double = 0, Optional ByVal MinY As Double = 0, Optional ByVal MaxX As Double = 0, Optional ByVal MaxY As Double = 0)

        '要素を追加
        BRACE(ibrace).Nblock = BRACE(ibrace).Nblock + 1
        ReDim Preserve BRACE(ibrace).StartPoints(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).EndPoints(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).MidPoints(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).Angles(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).Fugo(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).TORIX(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).TORIY(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).ToriZ(BRACE(ibrace).Nblock)
        ReDim Preserve BRACE(ibrace).Torio(BRACE(ibrace).Nblock)
        '要素中心座標データ追加
        BRACE(ibrace).StartPoints(BRACE(ibrace).Nblock) = New Point3D With {.x = X1, .y = Y1, .z = Z1}
        BRACE(ibrace).EndPoints(BRACE(ibrace).Nblock) = New Point3D With {.x = X2, .y = Y2, .z = Z2}
        ' MidPoints and Angles start at zero; Angles is overwritten at the end from Hasami1.
        BRACE(ibrace).MidPoints(BRACE(ibrace).Nblock) = New Point3D With {.x = 0.0, .y = 0.0, .z = 0.0} '中心位置
        BRACE(ibrace).Angles(BRACE(ibrace).Nblock) = 0.0
        BRACE(ibrace).Fugo(BRACE(ibrace).Nblock) = Fugo
        BRACE(ibrace).TORIX(BRACE(ibrace).Nblock) = sX1
        BRACE(ibrace).TORIY(BRACE(ibrace).Nblock) = sY1
        BRACE(ibrace).ToriZ(BRACE(ibrace).Nblock) = sZ
        BRACE(ibrace).Torio(BRACE(ibrace).Nblock) = Torio
        ' For ID 0, if the higher end's Z reaches the node Z of the next level at CellGrid(sX1,
        ' sY1, sZ + 1), the block is moved up one level; CellGrid must therefore have an sZ + 1
        ' entry.
        If BRACE(ibrace).ID = 0 Then
            If CDbl(IIf(Z1 > Z2, Z1, Z2)) >= KeiNode(CellGrid(sX1, sY1, sZ + 1)).PosiZ Then
                BRACE(ibrace).ToriZ(BRACE(ibrace).Nblock) = sZ + 1
            End If
        ElseIf BRACE(ibrace).ID = 100 Then
            '胴縁の場合
            If Torio = 0 Then
                ' For ID 100 along X (Torio 0), the span MinX..MaxX is cut into DivX equal parts,
                ' and each boundary that the larger X passes strictly moves TORIX one step
                ' further, capped at Nspx + 1. The last passing j wins. Example: MinX 0, MaxX
                ' 3000, DivX 3 gives boundaries 1000 and 2000; a max X of 2500 passes both, so
                ' TORIX = sX1 + 2, while exactly 2000 gives only sX1 + 1.
                If DivX > 1 Then
                    Dim j As Integer
                    For j = 2 To DivX
                        If CDbl(IIf(X1 > X2, X1, X2)) > MinX + (MaxX - MinX) / DivX * (j - 1) Then
                            BRACE(ibrace).TORIX(BRACE(ibrace).Nblock) = CInt(IIf(sX1 + (j - 1) < Nspx + 1, sX1 + (j - 1), Nspx + 1))
                        End If
                    Next
                End If
            ElseIf Torio = 1 Then
                ' Same rule along Y for Torio 1, using DivY, MinY..MaxY and the cap Nspy + 1.
                If DivY > 1 Then
                    Dim j As Integer
                    For j = 2 To DivY
                        If CDbl(IIf(Y1 > Y2, Y1, Y2)) > MinY + (MaxY - MinY) / DivY * (j - 1) Then
                            BRACE(ibrace).TORIY(BRACE(ibrace).Nblock) = CInt(IIf(sY1 + (j - 1) < Nspy + 1, sY1 + (j - 1), Nspy + 1))
                        End If
                    Next
                End If
            End If
        End If
        ' The angle slot only records the Hasami1 flag here, as 360 or 0.
        If Hasami1 = True Then
            BRACE(ibrace).Angles(BRACE(ibrace).Nblock) = 360.0
        Else
            BRACE(ibrace).Angles(BRACE(ibrace).Nblock) = 0.0
        End If
    End Sub
    ''' <summary>
    ''' Reads corners StartPoints(1) to (4) of BRACE(INDEX), so the source needs at least four
    ''' blocks. It appends one new single-block element to BRACE2 per interior line. Lines between
    ''' edge 1–2 and edge 4–3 come first, then lines between edge 1–4 and edge 2–3. BRACENUM is
    ''' advanced for each one.
    ''' </summary>
    Private Sub SplitBlockIntoPanels(ByVal ibrace As Integer, ByVal INDEX As Integer, ByVal BRACE() As BarElement, ByRef BRACENUM As Integer, ByRef BRACE2() As BarElement,
                         Optional ByVal XNUM As Integer = 0, Optional ByVal YNUM As Integer = 0, Optional ByVal Hasami1 As String = "")
        ' A zero count means the value from ColumnCoreSettings.BHOOP is used instead.
        If XNUM = 0 Then
            XNUM = ColumnCoreSettings.BHOOP.XNUM
        End If
        If YNUM = 0 Then
            YNUM = ColumnCoreSettings.BHOOP.YNUM
        End If
        ' Removing the two outer edges leaves the interior line count. Line jj sits at fraction
        ' jj/(ik + 1); for example, YNUM 4 gives two lines at 1/3 and 2/3. A count of 2 or less
        ' makes ik zero or negative, so that pass adds nothing.
        Dim nXNUM As Integer = XNUM - 2
        Dim nYNUM As Integer = YNUM - 2
        Dim i1 As Integer
        Dim X1, Y1, Z1, X2, Y2, Z2 As Double
        For i1 = 1 To 2
            Dim ik As Integer
            If i1 = 1 Then
                ik = nYNUM
            Else
                ik = nXNUM
            End If
            For jj = 1 To ik
                BRACENUM = BRACENUM + 1
                ' Each new element gets ID ibrace + 2 and BarMat from the Hasami1 string, and
                ' copies its layer fields from the source element.
                ReDim Preserve BRACE2(BRACENUM) : BRACE2(BRACENUM) = New BarElement With {.ID = ibrace + 2, .BlockID = 0, .TkeiMark = BRACE(INDEX).TkeiMark, .TypeName = BRACE(INDEX).TypeName, .Nblock = 0,
                    .BarMat = Hasami1, .Layer = BRACE(INDEX).Layer, .HaiIndex = BRACE(INDEX).HaiIndex, .LayerX = BRACE(INDEX).LayerX, .LayerY = BRACE(INDEX).LayerY, .LayerZ = BRACE(INDEX).LayerZ, .LayerHeight = BRACE(INDEX).LayerHeight}
                If i1 = 1 Then
                    ' First pass: interpolate the same fraction along corner 1→2 and corner 4→3 to
                    ' get the two ends.
                    X1 = BRACE(INDEX).StartPoints(1).x + (BRACE(INDEX).StartPoints(2).x - BRACE(INDEX).StartPoints(1).x) * (jj / (ik + 1))
                    Y1 = BRACE(INDEX).StartPoints(1).y + (BRACE(INDEX).StartPoints(2).y - BRACE(INDEX).StartPoints(1).y) * (jj / (ik + 1))
                    Z1 = BRACE(INDEX).StartPoints(1).z + (BRACE(INDEX).StartPoints(2).z - BRACE(INDEX).StartPoints(1).z) * (jj / (ik + 1))
                    X2 = BRACE(INDEX).StartPoints(4).x + (BRACE(INDEX).StartPoints(3).x - BRACE(INDEX).StartPoints(4).x) * (jj / (ik + 1))
                    Y2 = BRACE(INDEX).StartPoints(4).y + (BRACE(INDEX).StartPoints(3).y - BRACE(INDEX).StartPoints(4).y) * (jj / (ik + 1))
                    Z2 = BRACE(INDEX).StartPoints(4).z + (BRACE(INDEX).StartPoints(3).z - BRACE(INDEX).StartPoints(4).z) * (jj / (ik + 1))
                Else
                    ' Second pass: interpolate along corner 1→4 and corner 2→3.
                    X1 = BRACE(INDEX).StartPoints(1).x + (-BRACE(INDEX).StartPoints(1).x + BRACE(INDEX).StartPoints(4).x) * (jj / (ik + 1))
                    Y1 = BRACE(INDEX).StartPoints(1).y + (-BRACE(INDEX).StartPoints(1).y + BRACE(INDEX).StartPoints(4).y) * (jj / (ik + 1))
                    Z1 = BRACE(INDEX).StartPoints(1).z + (-BRACE(INDEX).StartPoints(1).z + BRACE(INDEX).StartPoints(4).z) * (jj / (ik + 1))
                    X2 = BRACE(INDEX).StartPoints(2).x + (-BRACE(INDEX).StartPoints(2).x + BRACE(INDEX).StartPoints(3).x) * (jj / (ik + 1))
                    Y2 = BRACE(INDEX).StartPoints(2).y + (-BRACE(INDEX).StartPoints(2).y + BRACE(INDEX).StartPoints(3).y) * (jj / (ik + 1))
                    Z2 = BRACE(INDEX).StartPoints(2).z + (-BRACE(INDEX).StartPoints(2).z + BRACE(INDEX).StartPoints(3).z) * (jj / (ik + 1))
                End If

                '要素を追加
                BRACE2(BRACENUM).Nblock = BRACE2(BRACENUM).Nblock + 1
                ReDim Preserve BRACE2(BRACENUM).StartPoints(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).EndPoints(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).MidPoints(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).Angles(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).Fugo(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).TORIX(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).TORIY(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).ToriZ(BRACE2(BRACENUM).Nblock)
                ReDim Preserve BRACE2(BRACENUM).Torio(BRACE2(BRACENUM).Nblock)
                '要素中心座標データ追加
                BRACE2(BRACENUM).StartPoints(BRACE2(BRACENUM).Nblock) = New Point3D With {.x = X1, .y = Y1, .z = Z1}
                BRACE2(BRACENUM).EndPoints(BRACE2(BRACENUM).Nblock) = New Point3D With {.x = X2, .y = Y2, .z = Z2}
                ' Mark and grid indices come from the source's last block (index Nblock),
                ' whichever line is being built.
                BRACE2(BRACENUM).Fugo(BRACE2(BRACENUM).Nblock) = BRACE(INDEX).Fugo(BRACE(INDEX).Nblock)
                BRACE2(BRACENUM).TORIX(BRACE2(BRACENUM).Nblock) = BRACE(INDEX).TORIX(BRACE(INDEX).Nblock)
                BRACE2(BRACENUM).TORIY(BRACE2(BRACENUM).Nblock) = BRACE(INDEX).TORIY(BRACE(INDEX).Nblock)
                BRACE2(BRACENUM).ToriZ(BRACE2(BRACENUM).Nblock) = BRACE(INDEX).ToriZ(BRACE(INDEX).Nblock)
                BRACE2(BRACENUM).Torio(BRACE2(BRACENUM).Nblock) = 0
                BRACE2(BRACENUM).Angles(BRACE2(BRACENUM).Nblock) = 0.0
            Next
        Next i1
    End Sub
    ''' <summary>
    ''' Fills Kei, HaiIndex and HaiH from the first CCCHP row whose ZKAI matches and whose Fugo
    ''' matches once spaces are removed. With mode 1 and JType "T", the BJ data is used; otherwise
    ''' TJ is used. HaiIndex is two-digit TypX, two-digit TypY, then TypS, so TypX 3, TypY 12 and
    ''' TypS "A" give "0312A".
    ''' </summary>
    Private Function FindJobEntry(ByVal ZKAI As Integer, ByVal Fugo As String, ByRef Kei As String, ByRef HaiIndex As String, ByRef HaiH As Double, Optional ByRef mode As Integer = 0) As Boolean
        Kei = ""
        HaiIndex = ""
        HaiH = 0
        Dim HaiFG As Boolean = False
        ' An upper bound of 0 means only the unused slot 0 exists, so this is treated as empty and
        ' False is returned with cleared outputs.
        If CCCHP Is Nothing OrElse UBound(CCCHP) = 0 Then Return HaiFG
        Dim i1 As Integer
        For i1 = 1 To UBound(CCCHP)
            If CCCHP(i1).ZKAI = ZKAI AndAlso RemoveSpaces(CCCHP(i1).Fugo) = RemoveSpaces(Fugo) Then
                If mode = 1 And CCCHP(i1).JType = "T" Then
                    Kei = RemoveSpaces(CCCHP(i1).BJ.Kei)
                    HaiIndex = CCCHP(i1).BJ.TypX.ToString("00") + CCCHP(i1).BJ.TypY.ToString("00") + RemoveSpaces(CCCHP(i1).BJ.TypS)
                    HaiH = CCCHP(i1).BJ.PIT
                    Exit For
                End If
                Kei = RemoveSpaces(CCCHP(i1).TJ.Kei)
                HaiIndex = CCCHP(i1).TJ.TypX.ToString("00") + CCCHP(i1).TJ.TypY.ToString("00") + RemoveSpaces(CCCHP(i1).TJ.TypS)
                HaiH = CCCHP(i1).TJ.PIT
                Exit For
            End If
        Next i1
        ' Returns True whenever CCCHP has entries, even if no row matches; the outputs then
        ' stay empty and zero.
        HaiFG = True
        Return HaiFG
    End Function
    ''' <summary>
    ''' Returns the text before the first digit or '.' (codes 48–57 and 46), and puts the rest in
    ''' Num. For example, "D13" returns "D" with Num "13". With no digit, i1 ends at Len + 1, so the
    ''' whole string is returned and Num is empty. Empty input leaves both empty.
    ''' </summary>
    Private Function SplitLeadingText(ByVal ss As String, ByRef Num As String) As String
        Dim i1 As Integer
        Dim str As String
        str = ""
        Num = ""
        If ss <> "" Then
            For i1 = 1 To Len(ss)
                Dim c1 As Integer = Asc(Mid(ss, i1, 1))
                If (c1 >= 48 And c1 <= 57) OrElse (c1 = 46) Then
                    Exit For
                Else
                    str = Left(ss, i1)
                End If
            Next i1
            Num = Mid(ss, i1)
        End If
        Return str

    End Function
    ''' <summary>
    ''' Normalizes the vector from (ox, oy, oz) to (ox2, oy2, oz2). Lengths under 0.00001 give a
    ''' zero vector instead of dividing by near zero.
    ''' </summary>
    Private Sub ComputeUnitDirection(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double, ByVal ox2 As Double, ByVal oy2 As Double, ByVal oz2 As Double, ByRef snvx As Double, ByRef snvy As Double, ByRef snvz As Double)
        Dim soL As Double
        soL = Sqrt((ox2 - ox) ^ 2 + (oy2 - oy) ^ 2 + (oz2 - oz) ^ 2)
        If soL < 0.00001 Then
            snvx = 0
            snvy = 0
            snvz = 0
        Else
            snvx = (ox2 - ox) / soL
            snvy = (oy2 - oy) / soL
            snvz = (oz2 - oz) / soL
        End If
    End Sub
    ''' <summary>
    ''' Codes listed in the table map to fixed values. Any other string falls back to Val, so "12"
    ''' gives 12 and text with no leading number gives 0.
    ''' </summary>
    Private Function AngleFromCode(ByVal ff As String) As Double
        Select Case ff
            Case "10" : Return 11
            Case "13" : Return 14
            Case "16" : Return 18
            Case "19" : Return 21
            Case "22" : Return 25
            Case "25" : Return 28
            Case "29" : Return 33
            Case "32" : Return 36
            Case "35" : Return 40
            Case "38" : Return 43
            Case "41" : Return 46
            Case Else
                Return Val(ff)
        End Select
    End Function
    ''' <summary>
    ''' Fills two output points whose meaning differs by branch. A near-zero angle returns the axis
    ''' inputs; otherwise it returns the original point and its rotated copy.
    ''' </summary>
    Private Sub RotatePointAboutAxis(ByVal ikaku As Double, ByVal axisStart As Point3D,
                    ByVal axisOffset As Point3D, ByVal pointToRotate As Point3D,
                    ByRef qp1ax As Double, ByRef qp1ay As Double, ByRef qp1az As Double,
                    ByRef qp2ax As Double, ByRef qp2ay As Double, ByRef qp2az As Double)
        Dim p1ax, p1ay, p1az As Double
        Dim p2ax, p2ay, p2az As Double
        Dim p3ax, p3ay, p3az As Double
        ' With no angle, axisStart and axisOffset are returned as passed.
        If Abs(ikaku) < 0.00001 Then
            qp1ax = axisStart.x
            qp1ay = axisStart.y
            qp1az = axisStart.z
            qp2ax = axisOffset.x
            qp2ay = axisOffset.y
            qp2az = axisOffset.z
            Exit Sub
        Else
            p1ax = axisStart.x
            p1ay = axisStart.y
            p1az = axisStart.z
            p2ax = pointToRotate.x
            p2ay = pointToRotate.y
            p2az = pointToRotate.z
            ' The axis runs from axisStart to axisStart + axisOffset, so axisOffset is an offset from axisStart rather than a point.
            p3ax = p1ax + axisOffset.x
            p3ay = p1ay + axisOffset.y
            p3az = p1az + axisOffset.z
            ' The first output is pointToRotate, and the second is pointToRotate after AxisRotate turns it by ikaku.
            qp1ax = p2ax
            qp1ay = p2ay
            qp1az = p2az
            AxisRotate(p2ax, p2ay, p2az, p1ax, p1ay, p1az, p3ax, p3ay, p3az, ikaku, qp2ax, qp2ay, qp2az)
        End If

    End Sub
    ''' <summary>
    ''' Truncates the quotient with Int. When dividend and divisor differ by under 0.00001, one is
    ''' taken off, so 3000/3000 gives 0 rather than 1. Other exact multiples are not adjusted, so
    ''' 6000/3000 gives 2.
    ''' </summary>
    Private Function FloorDivide(ByVal dividend As Double, ByVal divisor As Double) As Integer
        Dim i1 As Integer
        If Abs(dividend - divisor) < 0.00001 Then
            i1 = Int(dividend / divisor + 0.00001) - 1
        Else
            i1 = Int(dividend / divisor)
        End If
        Return i1
    End Function

#End Region

End Module
End Namespace
