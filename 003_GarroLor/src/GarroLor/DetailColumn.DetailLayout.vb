' Places a column section's main bars and derives the count text and dimension data for them,
' passing every result through ByRef arrays and counters. LayoutDetailPoints spreads one side's
' bars of two diameters along a line, puts half of the KEI_X bars at each end, records dimension
' positions and appends the nodes, interleaved from both ends, to Haikin_st or Haikin_st2.
' BuildDetailLabel ranks a HaikinStructure array into a grid of distinct X and Y values, sets edge
' bits in each Dankin and builds a comma-separated count string. LayoutDimensionLines computes
' span ends, length and pitch per axis and calls GenerateDistributedCoordinates once in each
' direction.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace GarroLor
Partial Public Class DetailColumn

    '配筋位置から各辺の鉄筋本数表記を作成（角形)
    Private Shared Sub BuildDetailLabel(ByVal KEI_X As Double, ByVal KEI_Y As Double, ByRef Haikin_st() As DetailColumn.HaikinStructure, ByRef sBinState As String)
        ' Haikin_st is treated as 1-based: index 0 is never read and every loop starts at 1.
        ' Dankin is changed in place and sBinState is overwritten, so both are outputs.
        Dim i, j, k As Integer
        ' Array11/Array12 hold each bar's X and Y as used for ranking; they start as Px/Py and
        ' differ only for the shifted KEI_Y bars.
        Dim Array11(UBound(Haikin_st)), Array12(UBound(Haikin_st)) As Double
        Dim sngHi_X, sngHi_Y As Double
        Dim sngOff As Double
        ' Only half the difference of the two ToLargerBarSize results is used: results 25 and 22
        ' give sngOff = 12.5 - 11 = 1.5.
        sngHi_X = Detail3D.ToLargerBarSize(KEI_X)
        sngHi_Y = Detail3D.ToLargerBarSize(KEI_Y)
        sngOff = (sngHi_X / 2) - (sngHi_Y / 2)

        For i = 1 To UBound(Haikin_st)
            Array11(i) = Haikin_st(i).Px
            Array12(i) = Haikin_st(i).Py
            ' A bar is shifted only when its rounded KEI is positive and equals KEI_Y; CInt rounds
            ' KEI but KEI_Y is compared as given, so only an integral KEI_Y can match, and when
            ' KEI_X equals KEI_Y those bars are shifted too.
            If CInt(Haikin_st(i).KEI) > 0 And CInt(Haikin_st(i).KEI) = KEI_Y Then
                ' A direction vector with both parts within 1e-5 of zero leaves the bar where it
                ' is; otherwise it moves sngOff times (VecX, VecY), so the vector's length scales
                ' the shift.
                If Abs(Haikin_st(i).VecX) > 0.00001 Or Abs(Haikin_st(i).VecY) > 0.00001 Then
                    Array11(i) = Haikin_st(i).Px + sngOff * Haikin_st(i).VecX
                    Array12(i) = Haikin_st(i).Py + sngOff * Haikin_st(i).VecY
                End If
            End If
        Next
        '同じ値のものを抜き出し
        Dim saX1(0), saY1(0) As Double

        ' saX1/saY1 start with an unused slot 0 and collect the distinct X and Y values; two
        ' values within 1e-5 count as one and the first seen is kept.
        For i = 1 To UBound(Haikin_st)
            For j = 1 To UBound(saX1)
                If Abs(saX1(j) - Array11(i)) < 0.00001 Then Exit For
            Next j
            ' When the search ran to the end without Exit For, j is UBound + 1, which means no
            ' match, and the value is appended.
            If j > UBound(saX1) Then
                ReDim Preserve saX1(UBound(saX1) + 1)
                saX1(UBound(saX1)) = Array11(i)
            End If
            For j = 1 To UBound(saY1)
                If Abs(saY1(j) - Array12(i)) < 0.00001 Then Exit For
            Next j
            If j > UBound(saY1) Then
                ReDim Preserve saY1(UBound(saY1) + 1)
                saY1(UBound(saY1)) = Array12(i)
            End If
        Next i

        'ソート
        For j = 1 To UBound(saX1) - 1
            ' Compares each slot with every later one and exchanges out-of-order pairs, so
            ' afterwards rank 1 holds the smallest X; the Y loop below does the same.
            For i = j + 1 To UBound(saX1)
                If saX1(j) > saX1(i) Then CoordTool.SwapValue(saX1(j), saX1(i))
            Next i
        Next j
        For j = 1 To UBound(saY1) - 1
            For i = j + 1 To UBound(saY1)
                If saY1(j) > saY1(i) Then CoordTool.SwapValue(saY1(j), saY1(i))
            Next i
        Next j

        ' iaPt(xRank, yRank) holds the Haikin_st index of the bar in that grid cell, or 0 when
        ' empty. Every bar's coordinates were added above, so both searches stop on a match. If
        ' two bars share both ranks, the later index overwrites the earlier one.
        Dim iaPt(UBound(saX1), UBound(saY1)) As Integer
        For k = 1 To UBound(Haikin_st)
            For j = 1 To UBound(saX1)
                If Abs(saX1(j) - Array11(k)) < 0.00001 Then Exit For
            Next j
            For i = 1 To UBound(saY1)
                If Abs(saY1(i) - Array12(k)) < 0.00001 Then Exit For
            Next i
            iaPt(j, i) = k
        Next
        ' Edge bits go into the hundreds part of Dankin (Dankin \ 100) while the last two digits
        ' are kept: smallest X rank sets 8, largest X 2, smallest Y 1, largest Y 4. A corner bar
        ' gets two bits, and with a single distinct X or Y both bits of that axis are set.
        For i = 1 To UBound(saY1)
            For j = 1 To UBound(saX1)
                If iaPt(j, i) <> 0 Then
                    ' Example: Dankin 105 splits into 5 and 1; 1 Or 8 = 9, giving 905. Running
                    ' again leaves 905, so repeated calls do not pile up bits.
                    If j = 1 Then Haikin_st(iaPt(j, i)).Dankin = (Haikin_st(iaPt(j, i)).Dankin Mod 100) + ((Haikin_st(iaPt(j, i)).Dankin \ 100) Or 8) * 100
                    If j = UBound(saX1) Then Haikin_st(iaPt(j, i)).Dankin = (Haikin_st(iaPt(j, i)).Dankin Mod 100) + ((Haikin_st(iaPt(j, i)).Dankin \ 100) Or 2) * 100
                    If i = 1 Then Haikin_st(iaPt(j, i)).Dankin = (Haikin_st(iaPt(j, i)).Dankin Mod 100) + ((Haikin_st(iaPt(j, i)).Dankin \ 100) Or 1) * 100
                    If i = UBound(saY1) Then Haikin_st(iaPt(j, i)).Dankin = (Haikin_st(iaPt(j, i)).Dankin Mod 100) + ((Haikin_st(iaPt(j, i)).Dankin \ 100) Or 4) * 100
                End If
            Next j
        Next i
        ' sBinState gets four fields separated by three commas; a field with no bars stays empty,
        ' so an empty Haikin_st yields just the three commas.
        sBinState = ""

        '上端
        i = 1
        ' n1 counts KEI_X bars and n2 KEI_Y bars, both compared after CInt rounding; when the two
        ' diameters round alike, Select Case takes the first Case and every such bar goes to n1,
        ' and bars of any other diameter are not counted.
        Dim n1, n2 As Integer
        n1 = 0
        n2 = 0
        ' First field: every bar in X rank 1, the smallest-X column, walked over all Y ranks.
        For i = 1 To UBound(saY1)
            If iaPt(1, i) <> 0 Then
                Select Case CInt(Haikin_st(iaPt(1, i)).KEI)
                    Case CInt(KEI_X)
                        n1 = n1 + 1
                    Case CInt(KEI_Y)
                        n2 = n2 + 1
                End Select
            End If
        Next i
        ' Text is count, "-D", diameter, with both kinds joined by a slash: 3 bars of 25 and 2 of
        ' 22 give "3-D25/2-D22", while a single kind gives e.g. "4-D25".
        If n1 <> 0 And n2 <> 0 Then
            sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "") & "/" & Format(n2, "") & "-D" & Format(KEI_Y, "")
        ElseIf n1 <> 0 Then
            sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "")
        ElseIf n2 <> 0 Then
            sBinState = sBinState & Format(n2, "") & "-D" & Format(KEI_Y, "")
        End If
        sBinState = sBinState & ","

        '上端から2段目
        i = 2
        n1 = 0
        n2 = 0
        ' Second field: bars in X rank 2, counted only with at least three distinct X values; with
        ' just two, rank 2 is already the largest-X edge and the field stays empty.
        If UBound(saX1) > 2 Then
            For j = 1 To UBound(saY1)
                If iaPt(i, j) <> 0 Then
                    Select Case CInt(Haikin_st(iaPt(i, j)).KEI)
                        Case CInt(KEI_X)
                            n1 = n1 + 1
                        Case CInt(KEI_Y)
                            n2 = n2 + 1
                    End Select
                End If
            Next j
            If n1 <> 0 And n2 <> 0 Then
                sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "") & "/" & Format(n2, "") & "-D" & Format(KEI_Y, "")
            ElseIf n1 <> 0 Then
                sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "")
            ElseIf n2 <> 0 Then
                sBinState = sBinState & Format(n2, "") & "-D" & Format(KEI_Y, "")
            End If
        End If
        ' This comma is written even when the second field is skipped, which keeps the field
        ' positions fixed.
        sBinState = sBinState & ","

        '左端
        j = 1
        n1 = 0
        n2 = 0
        ' Third field: bars in Y rank 1, the smallest-Y row, walked over all X ranks.
        For i = 1 To UBound(saX1)
            If iaPt(i, j) <> 0 Then
                Select Case CInt(Haikin_st(iaPt(i, j)).KEI)
                    Case CInt(KEI_X)
                        n1 = n1 + 1
                    Case CInt(KEI_Y)
                        n2 = n2 + 1
                End Select
            End If
        Next i
        If n1 <> 0 And n2 <> 0 Then
            sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "") & "/" & Format(n2, "") & "-D" & Format(KEI_Y, "")
        ElseIf n1 <> 0 Then
            sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "")
        ElseIf n2 <> 0 Then
            sBinState = sBinState & Format(n2, "") & "-D" & Format(KEI_Y, "")
        End If
        sBinState = sBinState & ","

        '左端から2段目
        j = 2
        n1 = 0
        n2 = 0
        ' Fourth field: Y rank 2 under the same three-distinct-values rule; no comma follows it.
        If UBound(saY1) > 2 Then
            For i = 1 To UBound(saX1)
                If iaPt(i, j) <> 0 Then
                    Select Case CInt(Haikin_st(iaPt(i, j)).KEI)
                        Case CInt(KEI_X)
                            n1 = n1 + 1
                        Case CInt(KEI_Y)
                            n2 = n2 + 1
                    End Select
                End If
            Next i
            If n1 <> 0 And n2 <> 0 Then
                sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "") & "/" & Format(n2, "") & "-D" & Format(KEI_Y, "")
            ElseIf n1 <> 0 Then
                sBinState = sBinState & Format(n1, "") & "-D" & Format(KEI_X, "")
            ElseIf n2 <> 0 Then
                sBinState = sBinState & Format(n2, "") & "-D" & Format(KEI_Y, "")
            End If
        End If
    End Sub

    '主筋の配置点を求めて配筋データに追加する
    Private Shared Sub LayoutDetailPoints(ByVal nCntX As Integer, ByVal nCntY As Integer, _
                                ByVal X0 As Double, ByVal X1 As Double, ByVal Y0 As Double, ByVal Y1 As Double, _
                                ByVal kx1 As Double, ByVal kx2 As Double, ByVal ky1 As Double, ByVal ky2 As Double, _
                                ByVal altX As Double, ByVal altY As Double, ByVal pitchX As Double, ByVal pitchY As Double, _
                                ByVal lenX As Double, ByVal lenY As Double, ByRef bcddanX As Integer, ByRef bcddanY As Integer, _
                                ByVal KEI_X As Double, ByVal KEI_Y As Double, ByVal HW As Double, _
                                ByVal xxon As Integer, ByVal kakikata As Integer, ByVal tx_UD As Integer, _
                                ByRef dimX(,) As Double, ByRef dimY(,) As Double, ByRef nDimX As Integer, ByRef nDimY As Integer, _
                                ByVal kaiTenpos As Integer, ByVal offX As Double, ByVal offY As Double, ByVal nTarget As Integer, _
                                ByVal cx As Double, ByVal cy As Double, ByVal H_CHK As Double, ByVal V_CHK As Double, _
                                ByVal nSide As Integer, ByVal nLayer As Integer, _
                                ByRef Haikin_st() As DetailColumn.HaikinStructure, ByRef Haikin_st2() As DetailColumn.HaikinStructure)
        ' nCnt slots lie on one side: nCntX bars of KEI_X and nCntY of KEI_Y. Nodes is 1-based;
        ' nNode is passed to AddContourNode and its final value decides how many nodes are copied
        ' out. bcddanX/bcddanY, nDimX/nDimY and the target arrays are added to here, never reset.
        Dim nCnt As Integer = nCntX + nCntY
        Dim Nodes(nCnt) As DetailColumn.HaikinStructure
        Dim nNode As Integer = 0

        ' With no bars nothing is placed and neither target array changes.
        If nCnt > 0 Then
            Dim bsx(nCnt), bsy(nCnt), bsx2(nCnt), bsy2(nCnt) As Double
            Dim i, nHalf, nOn, nn, nx, ny As Integer
            Dim ix, iy, lo, hi As Integer
            Dim Ar_WF_UD As Integer
            Dim d, ds As Double
            Dim kei, vx, vy, px, py As Double

            ' kakikata = 1 lays the bars along X with Y fixed at Y0; any other value lays them
            ' along Y with X fixed at X0. Ar_WF_UD is +1 or -1 for the direction from X0 toward
            ' X1.
            If kakikata = 1 Then
                If X1 > X0 Then
                    Ar_WF_UD = 1
                Else
                    Ar_WF_UD = -1
                End If
                ' bsx2/bsy2 are second points whose difference from bsx/bsy becomes each node's
                ' direction vector. With xxon = 0 every bar points from Y0 toward altY, e.g. Y0 =
                ' 100 and altY = 80 give (0, -20); with xxon set the cross-side part is 0.
                For i = 1 To nCnt
                    bsy(i) = Y0
                    If xxon <> 0 Then
                        bsy2(i) = Y0
                    Else
                        bsy2(i) = altY
                    End If
                Next i

                ' Without a split point (kx1 and kx2 both 0), tx_UD = 1 steps by pitchX from X0
                ' with the first bar on X0; otherwise bars are spread evenly inside lenX with both
                ' ends left free: lenX 600 and nCnt 5 give X0+100 through X0+500.
                If kx1 = 0 And kx2 = 0 Then
                    For i = 1 To nCnt
                        If tx_UD = 1 Then
                            bsx(i) = X0 + (i - 1) * Ar_WF_UD * pitchX
                        Else
                            bsx(i) = X0 + i * Ar_WF_UD * lenX / (nCnt + 1)
                        End If
                    Next i
                Else
                    'Ar_WF_UDの値は符号のみ
                    If Ar_WF_UD = 1 Then
                        ' The split point is kx1 going up and kx2 going down; d is its distance
                        ' from X0 and nOn the share of bars before it. Example: nCnt 5, d 250,
                        ' lenX 600 gives CInt(2.083) = 2 before and 3 after. A share outside
                        ' 0..nCnt falls back to 0, putting every bar after the split.
                        d = kx1 - X0
                        ' CInt rounds to nearest with ties to even, while the Y branch truncates
                        ' with Int, so the same inputs can split differently on the two axes.
                        nOn = CInt(nCnt * d / lenX)
                        If nOn < 0 Or nOn > nCnt Then
                            nOn = 0
                        End If
                        nn = nCnt - nOn
                    Else
                        d = X0 - kx2
                        nOn = CInt(nCnt * d / lenX)
                        If nOn < 0 Or nOn > nCnt Then
                            nOn = 0
                        End If
                        nn = nCnt - nOn
                    End If
                    ' Two bars always split one and one, whatever the ratio.
                    If nCnt = 2 Then
                        nOn = 1
                        nn = 1
                    End If
                    ds = lenX - d

                    ' tx_UD = 1 pins the first bar on X0 and the last on X1, spreading the first
                    ' nOn bars over d and the last nn back from X1 over ds; with a count of 1 its
                    ' loop does not run, so nOn - 1 or nn - 1 is never a zero divisor. Otherwise
                    ' points step by d/nOn and ds/nn and neither X0 nor X1 is used.
                    If tx_UD = 1 Then
                        bsx(1) = X0
                        bsx(nCnt) = X1
                        For i = 2 To nOn
                            bsx(i) = X0 + (i - 1) * Ar_WF_UD * d / (nOn - 1)
                        Next i
                        For i = 2 To nn
                            bsx(nCnt + 1 - i) = X1 - (i - 1) * Ar_WF_UD * ds / (nn - 1)
                        Next i
                    Else
                        For i = 1 To nOn
                            bsx(i) = X0 + i * Ar_WF_UD * d / nOn
                        Next i
                        For i = 1 To nn
                            bsx(nCnt + 1 - i) = X1 - i * Ar_WF_UD * ds / nn
                        Next i
                    End If
                End If

                ' Copying bsx into bsx2 makes the along-side part of every vector zero before the
                ' end bars are adjusted.
                For i = 1 To nCnt
                    bsx2(i) = bsx(i)
                Next i

                ' With xxon set only the two end bars get a nonzero vector, HW long and pointing
                ' outward past the ends; interior bars keep (0, 0). For a single bar both lines
                ' write index 1 and the second wins.
                If xxon <> 0 Then
                    If X1 > X0 Then
                        bsx2(1) = bsx(1) - HW
                        bsx2(nCnt) = bsx(nCnt) + HW
                    Else
                        bsx2(1) = bsx(1) + HW
                        bsx2(nCnt) = bsx(nCnt) - HW
                    End If
                End If

            Else
                ' Same scheme with X and Y exchanged: the side runs along Y, bars sit at X0 and
                ' altX gives the cross-side direction.
                If Y1 > Y0 Then
                    Ar_WF_UD = 1
                Else
                    Ar_WF_UD = -1
                End If
                For i = 1 To nCnt
                    bsx(i) = X0
                    If xxon <> 0 Then
                        bsx2(i) = X0
                    Else
                        bsx2(i) = altX
                    End If
                Next i

                If ky1 = 0 And ky2 = 0 Then
                    For i = 1 To nCnt
                        If tx_UD = 1 Then
                            bsy(i) = Y0 + (i - 1) * Ar_WF_UD * pitchY
                        Else
                            bsy(i) = Y0 + i * Ar_WF_UD * lenY / (nCnt + 1)
                        End If
                    Next i
                Else
                    'Ar_WF_UDの値は符号のみ
                    If Ar_WF_UD = 1 Then
                        d = ky1 - Y0
                        ' Here the share is truncated with Int: 2.083 still gives 2, but 2.9 gives
                        ' 2 where the X branch would give 3.
                        nOn = CInt(Int(nCnt * d / lenY))
                        If nOn < 0 Or nOn > nCnt Then
                            nOn = 0
                        End If
                        nn = nCnt - nOn
                    Else
                        d = Y0 - ky2
                        nOn = CInt(Int(nCnt * d / lenY))
                        If nOn < 0 Or nOn > nCnt Then
                            nOn = 0
                        End If
                        nn = nCnt - nOn
                    End If
                    If nCnt = 2 Then
                        nOn = 1
                        nn = 1
                    End If
                    ds = lenY - d

                    If tx_UD = 1 Then
                        bsy(1) = Y0
                        bsy(nCnt) = Y1
                        For i = 2 To nOn
                            bsy(i) = Y0 + (i - 1) * Ar_WF_UD * d / (nOn - 1)
                        Next i
                        For i = 2 To nn
                            bsy(nCnt + 1 - i) = Y1 - (i - 1) * Ar_WF_UD * ds / (nn - 1)
                        Next i
                    Else
                        For i = 1 To nOn
                            bsy(i) = Y0 + i * Ar_WF_UD * d / nOn
                        Next i
                        For i = 1 To nn
                            bsy(nCnt + 1 - i) = Y1 - i * Ar_WF_UD * ds / nn
                        Next i
                    End If
                End If

                For i = 1 To nCnt
                    bsy2(i) = bsy(i)
                Next i

                If xxon <> 0 Then
                    If Y1 > Y0 Then
                        bsy2(1) = bsy(1) - HW
                        bsy2(nCnt) = bsy(nCnt) + HW
                    Else
                        bsy2(1) = bsy(1) + HW
                        bsy2(nCnt) = bsy(nCnt) - HW
                    End If
                End If
            End If

            'X方向鉄筋（前半）
            nx = 1
            ' Slots are filled in side order: half of the KEI_X bars, half of the KEI_Y bars, an
            ' odd middle KEI_Y, an odd middle KEI_X, then the remaining KEI_Y and KEI_X halves.
            ' nCntX 3 and nCntY 2 give X, Y, X, Y, X. nx is the running slot; the loop index only
            ' counts.
            nHalf = nCntX \ 2
            ny = nx
            ' The For limits are fixed on entry, so advancing nx in the body does not change the
            ' nHalf iterations.
            For i = ny To nx + nHalf - 1
                bcddanX = bcddanX + 1
                kei = KEI_X
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    ' offX moves KEI_X bars across the side while their along-side position stays
                    ' on the layout point.
                    py = bsy(nx) + offX
                Else
                    px = bsx(nx) + offX
                    py = bsy(nx)
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                ' Dimension entries are recorded only when xxon and kaiTenpos are both 0: row 1
                ' holds the unshifted along-side coordinate and row 2 the diameter. dimX/dimY are
                ' not resized here, so they must already have room.
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_X
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_X
                    End If
                End If
                nx = nx + 1
            Next i

            'Y方向鉄筋（前半）
            nHalf = nCntY \ 2
            ' KEI_Y bars follow KEI_X's first half, using offY across the side instead of offX.
            For i = nx To nx + nHalf - 1
                bcddanY = bcddanY + 1
                kei = KEI_Y
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    py = bsy(nx) + offY
                    ' KEI_Y bars also move along the side by half the difference of the two
                    ' ToLargerBarSize results, added when the point lies past H_CHK (V_CHK on the
                    ' Y branch) and subtracted otherwise; with 25 and 22 that is +1.5 or -1.5.
                    If bsx(nx) > H_CHK Then
                        px = bsx(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        px = bsx(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                Else
                    px = bsx(nx) + offY
                    py = bsy(nx)
                    If bsy(nx) > V_CHK Then
                        py = bsy(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        py = bsy(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_Y
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_Y
                    End If
                End If
                nx = nx + 1
            Next i

            'Y方向鉄筋（奇数本の中央）
            If nCntY / 2 <> nCntY \ 2 Then
                ' Odd-count test: / divides as Double and \ as Integer, so 3 gives 1.5 against 1
                ' and the middle KEI_Y bar is placed; even counts skip the block.
                bcddanY = bcddanY + 1
                kei = KEI_Y
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    py = bsy(nx) + offY
                    If bsx(nx) > H_CHK Then
                        px = bsx(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        px = bsx(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                Else
                    px = bsx(nx) + offY
                    py = bsy(nx)
                    If bsy(nx) > V_CHK Then
                        py = bsy(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        py = bsy(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_Y
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_Y
                    End If
                End If
                nx = nx + 1
            End If

            'X方向鉄筋（奇数本の中央）
            If nCntX / 2 <> nCntX \ 2 Then
                ' The odd middle KEI_X bar comes right after any odd middle KEI_Y bar, so with
                ' both counts odd the two middles sit side by side.
                bcddanX = bcddanX + 1
                kei = KEI_X
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    py = bsy(nx) + offX
                Else
                    px = bsx(nx) + offX
                    py = bsy(nx)
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_X
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_X
                    End If
                End If
                nx = nx + 1
            End If

            'Y方向鉄筋（後半）
            nHalf = nCntY \ 2
            ny = nx
            ' Second KEI_Y half mirrors the first on the far side of the middles.
            For i = ny To nx + nHalf - 1
                bcddanY = bcddanY + 1
                kei = KEI_Y
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    py = bsy(nx) + offY
                    If bsx(nx) > H_CHK Then
                        px = bsx(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        px = bsx(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                Else
                    px = bsx(nx) + offY
                    py = bsy(nx)
                    If bsy(nx) > V_CHK Then
                        py = bsy(nx) + (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    Else
                        py = bsy(nx) - (Detail3D.ToLargerBarSize(KEI_X) - Detail3D.ToLargerBarSize(KEI_Y)) / 2
                    End If
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_Y
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_Y
                    End If
                End If
                nx = nx + 1
            Next i

            'X方向鉄筋（後半）
            nHalf = nCntX \ 2
            ny = nx
            ' The last KEI_X half closes the side; nx then ends at nCnt + 1 with every slot used
            ' once.
            For i = ny To nx + nHalf - 1
                bcddanX = bcddanX + 1
                kei = KEI_X
                vx = bsx2(nx) - bsx(nx)
                vy = bsy2(nx) - bsy(nx)
                If kakikata = 1 Then
                    px = bsx(nx)
                    py = bsy(nx) + offX
                Else
                    px = bsx(nx) + offX
                    py = bsy(nx)
                End If
                AddContourNode(vx, vy, nNode, Nodes, kei, px, py, H_CHK, V_CHK, cx, cy, nSide, nLayer)
                If xxon = 0 And kaiTenpos = 0 Then
                    If kakikata = 1 Then
                        nDimX = nDimX + 1
                        dimX(1, nDimX) = bsx(nx)
                        dimX(2, nDimX) = KEI_X
                    Else
                        nDimY = nDimY + 1
                        dimY(1, nDimY) = bsy(nx)
                        dimY(2, nDimY) = KEI_X
                    End If
                End If
                nx = nx + 1
            Next i

            Erase bsx, bsy, bsx2, bsy2

            ' nTarget 0 appends to Haikin_st and 1 to Haikin_st2; any other value drops the nodes.
            ' New entries start after the current UBound, so existing bars are kept.
            Select Case nTarget
                Case 0
                    ix = UBound(Haikin_st)
                    ReDim Preserve Haikin_st(ix + nNode)
                    lo = 1
                    hi = nNode
                    ' Nodes are copied alternately from both ends: nNode 5 gives 1, 5, 2, 4, 3 and
                    ' nNode 4 gives 1, 4, 2, 3. The Step 2 loop runs ceil(nNode/2) times, and the
                    ' lo < hi test keeps an odd count's middle node from being copied twice.
                    For iy = 1 To nNode Step 2
                        ix = ix + 1
                        ' Nine fields are copied one by one; any other field of a new entry keeps
                        ' its default.
                        Haikin_st(ix).KEI = Nodes(lo).KEI
                        Haikin_st(ix).Px = Nodes(lo).Px
                        Haikin_st(ix).Py = Nodes(lo).Py
                        Haikin_st(ix).VecX = Nodes(lo).VecX
                        Haikin_st(ix).VecY = Nodes(lo).VecY
                        Haikin_st(ix).Flag = Nodes(lo).Flag
                        Haikin_st(ix).KX = Nodes(lo).KX
                        Haikin_st(ix).KY = Nodes(lo).KY
                        Haikin_st(ix).Dankin = Nodes(lo).Dankin
                        If lo < hi Then
                            ix = ix + 1
                            Haikin_st(ix).KEI = Nodes(hi).KEI
                            Haikin_st(ix).Px = Nodes(hi).Px
                            Haikin_st(ix).Py = Nodes(hi).Py
                            Haikin_st(ix).VecX = Nodes(hi).VecX
                            Haikin_st(ix).VecY = Nodes(hi).VecY
                            Haikin_st(ix).Flag = Nodes(hi).Flag
                            Haikin_st(ix).KX = Nodes(hi).KX
                            Haikin_st(ix).KY = Nodes(hi).KY
                            Haikin_st(ix).Dankin = Nodes(hi).Dankin
                        End If
                        lo = lo + 1
                        hi = hi - 1
                    Next
                Case 1
                    ' Same interleaved copy, into Haikin_st2.
                    ix = UBound(Haikin_st2)
                    ReDim Preserve Haikin_st2(ix + nNode)
                    lo = 1
                    hi = nNode
                    For iy = 1 To nNode Step 2
                        ix = ix + 1
                        Haikin_st2(ix).KEI = Nodes(lo).KEI
                        Haikin_st2(ix).Px = Nodes(lo).Px
                        Haikin_st2(ix).Py = Nodes(lo).Py
                        Haikin_st2(ix).VecX = Nodes(lo).VecX
                        Haikin_st2(ix).VecY = Nodes(lo).VecY
                        Haikin_st2(ix).Flag = Nodes(lo).Flag
                        Haikin_st2(ix).KX = Nodes(lo).KX
                        Haikin_st2(ix).KY = Nodes(lo).KY
                        Haikin_st2(ix).Dankin = Nodes(lo).Dankin
                        If lo < hi Then
                            ix = ix + 1
                            Haikin_st2(ix).KEI = Nodes(hi).KEI
                            Haikin_st2(ix).Px = Nodes(hi).Px
                            Haikin_st2(ix).Py = Nodes(hi).Py
                            Haikin_st2(ix).VecX = Nodes(hi).VecX
                            Haikin_st2(ix).VecY = Nodes(hi).VecY
                            Haikin_st2(ix).Flag = Nodes(hi).Flag
                            Haikin_st2(ix).KX = Nodes(hi).KX
                            Haikin_st2(ix).KY = Nodes(hi).KY
                            Haikin_st2(ix).Dankin = Nodes(hi).Dankin
                        End If
                        lo = lo + 1
                        hi = hi - 1
                    Next
            End Select
        End If

    End Sub

    '寸法線の位置を求める
    Private Shared Sub LayoutDimensionLines(ByVal OrgX As Double, ByVal OrgY As Double, ByVal colW As Double, ByVal colD As Double, _
                    ByVal covX1 As Double, ByVal covX2 As Double, ByVal covY1 As Double, ByVal covY2 As Double, _
                    ByVal nCnt1 As Integer, ByVal nCnt2 As Integer, ByVal nCnt3 As Integer, ByVal nCnt4 As Integer, _
                    ByVal KEI As Double, ByVal KEI2 As Double, ByVal hoopX As Integer, ByVal hoopY As Integer, _
                    ByRef nDim1 As Integer, ByRef nDim2 As Integer, ByRef nDim3 As Integer, ByRef nDim4 As Integer, _
                    ByRef dim1(,) As Double, ByRef dim2(,) As Double, ByRef dim3(,) As Double, ByRef dim4(,) As Double, _
                    ByVal topFlag As Integer)
        ' nCnt1 + nCnt2 bars go on the Y sides and nCnt3 + nCnt4 on the X sides; each pair reaches
        ' GenerateDistributedCoordinates as nA and nB, with nMode 2 for Y and 1 for X.
        Dim nA, nB, nMode As Integer
        Dim lenX, lenY, pitchX, pitchY, sx0, sx1 As Double
        Dim sy0, sy1 As Double

        ' An axis with no bars is skipped, leaving its nDim counters and arrays untouched.
        If nCnt1 + nCnt2 > 0 Then
            nA = nCnt1
            nB = nCnt2
            nMode = 2
            ' hoopY = 1 keeps twice the ToLargerBarSize result clear at each end, otherwise half
            ' of it. Both covers are averaged at each end, so the span is centred and its length
            ' from sy0 to sy1 equals lenY.
            If hoopY = 1 Then
                lenY = colD - (covY1 + covY2) - 4 * Detail3D.ToLargerBarSize(KEI)
                ' Pitch splits lenY into nA + nB - 1 gaps; with two or fewer bars it is lenY
                ' itself.
                If nA + nB > 2 Then
                    pitchY = lenY / (nA + nB - 1)
                Else
                    pitchY = lenY
                End If
                ' Y decreases from OrgY, so sy0 is the upper end and sy1 the lower.
                sy0 = OrgY - (covY1 + covY2) / 2 - 2 * Detail3D.ToLargerBarSize(KEI)
                sy1 = OrgY - colD + (covY1 + covY2) / 2 + 2 * Detail3D.ToLargerBarSize(KEI)
            Else
                lenY = colD - (covY1 + covY2) - Detail3D.ToLargerBarSize(KEI)
                If nA + nB > 2 Then
                    pitchY = lenY / (nA + nB - 1)
                Else
                    pitchY = lenY
                End If
                ' Example: colD 800, covers 50 and 50, size 25 give lenY 675, sy0 = OrgY - 62.5
                ' and sy1 = OrgY - 737.5; four bars give pitchY 225.
                sy0 = OrgY - (covY1 + covY2) / 2 - Detail3D.ToLargerBarSize(KEI) / 2
                sy1 = OrgY - colD + (covY1 + covY2) / 2 + Detail3D.ToLargerBarSize(KEI) / 2
            End If
            ' dim1 is filled running from sy0 to sy1, then the ends are exchanged so dim2 covers
            ' the same span in the opposite direction.
            GenerateDistributedCoordinates(nA, nB, sy0, sy1, pitchY, lenY, KEI, KEI2, nMode, dim1, nDim1)
            CoordTool.SwapValue(sy0, sy1)
            GenerateDistributedCoordinates(nA, nB, sy0, sy1, pitchY, lenY, KEI, KEI2, nMode, dim2, nDim2)
        End If

        If nCnt3 + nCnt4 > 0 Then
            nA = nCnt3
            nB = nCnt4
            nMode = 1
            ' The X axis mirrors the Y axis but runs upward from OrgX, with hoopX choosing the end
            ' clearance.
            If hoopX = 1 Then
                lenX = colW - (covX1 + covX2) - 4 * Detail3D.ToLargerBarSize(KEI)
                If nA + nB > 2 Then
                    pitchX = lenX / (nA + nB - 1)
                Else
                    pitchX = lenX
                End If
                sx0 = OrgX + (covX1 + covX2) / 2 + 2 * Detail3D.ToLargerBarSize(KEI)
                sx1 = OrgX + colW - (covX1 + covX2) / 2 - 2 * Detail3D.ToLargerBarSize(KEI)
            Else
                lenX = colW - (covX1 + covX2) - Detail3D.ToLargerBarSize(KEI)
                If nA + nB > 2 Then
                    pitchX = lenX / (nA + nB - 1)
                Else
                    pitchX = lenX
                End If
                sx0 = OrgX + (covX1 + covX2) / 2 + Detail3D.ToLargerBarSize(KEI) / 2
                sx1 = OrgX + colW - (covX1 + covX2) / 2 - Detail3D.ToLargerBarSize(KEI) / 2
            End If
            ' dim3 runs from the lower-X end, dim4 from the higher-X end after the exchange.
            GenerateDistributedCoordinates(nA, nB, sx0, sx1, pitchX, lenX, KEI, KEI2, nMode, dim3, nDim3)
            CoordTool.SwapValue(sx0, sx1)
            GenerateDistributedCoordinates(nA, nB, sx0, sx1, pitchX, lenX, KEI, KEI2, nMode, dim4, nDim4)
        End If

    End Sub

End Class
End Namespace
