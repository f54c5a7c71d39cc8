' Rebuilds a set of 3D solids into two output arrays, one of eight-point solids and one of
' four-point solids, and does so only when ColumnCoreHatch.Joint.Flag is 1. RebuildSolids first
' flattens the source solids into three parallel 2D arrays that hold x, y and z by point column.
' It picks pattern and shape codes from the T or B settings according to SetDataClass.SetCJJpos.
' It then runs a fixed sequence of DrawBoltedJoint and CollectSegments calls for each pattern
' code. Those calls share the Bas and Top arrays and their counters BasNum and TopNum, and the
' counters then decide how many rows are trimmed, kept and turned back into Polygon3DSolid values.
Imports SCLib4
Imports GarroLor
Imports GarroLor.FileFormat

Namespace App.Geometry
    Partial Friend Class PolygonBuilder2

        ''' <summary>
        ''' Reads srcSolids and writes results only into boxSolids and plateSolids. Both are
        ''' replaced only when at least one row of their kind was produced; otherwise they keep
        ''' whatever the caller passed in. Rows and points are handled from index 1, and index 0 of
        ''' each output array is not filled.
        ''' </summary>
        Private Shared Sub RebuildSolids(ByVal srcSolids() As Polygon3DArrayxStructure.Polygon3DSolid, ByRef boxSolids() As Polygon3DArrayxStructure.Polygon3DSolid, ByRef plateSolids() As Polygon3DArrayxStructure.Polygon3DSolid)

            ' FlRng and PtRng are passed to AccumulateOffsets and then serve as the upper row
            ' bounds of the Bas and Top working arrays.
            Dim FlRng As Integer
            Dim PtRng As Integer
            ' These lengths and positions go to GetSignMarks together with XMark and YMark.
            Dim XMarkLen As Double
            Dim XMarkPos As Double
            Dim YMarkLen As Double
            Dim YMarkPos As Double

            ' These hold space-stripped codes. Pat selects the pattern branch below, and XShape
            ' and YShape decide which direction letter each branch passes to DrawBoltedJoint.
            Dim Pat As String = ""
            Dim XShape As String = ""
            Dim YShape As String = ""

            ' Everything runs inside this test, so when the flag is anything other than 1 neither
            ' output array is touched.
            If ColumnCoreHatch.Joint.Flag = 1 Then

                ' These are parallel arrays with one row per source solid and one column per
                ' point: x goes in Sold0, y in FlZn0 and z in ptP0. Column 0 holds PointNum in
                ' Sold0 and PointFlag in FlZn0, and row 0 is not filled.
                Dim Sold0(,) As Double
                Dim FlZn0(,) As Double
                Dim ptP0(,) As Double

                Dim BasNum As Integer
                Dim TopNum As Integer
                Dim TempPhaseNo0 As Integer

                ' Bas rows use the same column layout with eight points and later become
                ' boxSolids. Top rows use columns 0 to 4 and later become plateSolids.
                Dim BasSld(,) As Double
                Dim BasFlZn(,) As Double
                Dim BasPtP(,) As Double

                Dim TopSld(,) As Double
                Dim TopFlZn(,) As Double
                Dim TopPtP(,) As Double

                Dim TempNum As Integer

                ' These are scratch rows that CollectSegments fills. They are then fed back into
                ' DrawBoltedJoint one segment at a time in place of Sold0, FlZn0 and ptP0.
                Dim TempBasSld(,) As Double
                Dim TempBasFlZn(,) As Double
                Dim TempBasPtP(,) As Double

                Dim TempUreftype() As Integer
                Dim TempUrefbk() As Integer
                Dim TempCHKlen() As Integer

                ' A value of 0 selects the T-prefixed settings and the straight copy below. Any
                ' other value selects the B-prefixed settings and the skip-and-swap copy.
                Dim isTop As Integer = SetDataClass.SetCJJpos()

                If isTop = 0 Then
                    Pat = RemoveSpaces(ColumnCoreSettings.TPat)
                    XShape = RemoveSpaces(ColumnCoreSettings.TXShape.KEI)
                    YShape = RemoveSpaces(ColumnCoreSettings.TYShape.KEI)
                Else
                    Pat = RemoveSpaces(ColumnCoreSettings.BPat)
                    XShape = RemoveSpaces(ColumnCoreSettings.BXShape.KEI)
                    YShape = RemoveSpaces(ColumnCoreSettings.BYShape.KEI)
                End If

                ' Row capacity is fixed here, before any pattern runs. The final trim only shrinks
                ' these arrays and never grows them.
                AccumulateOffsets(FlRng, PtRng)

                ' Bas rows have columns 0 to 8, meaning a leading column plus eight points. Top
                ' rows have columns 0 to 4, meaning a leading column plus four points.
                ReDim BasSld(FlRng, 8)
                ReDim BasFlZn(FlRng, 8)
                ReDim BasPtP(FlRng, 8)
                ReDim TopSld(PtRng, 4)
                ReDim TopFlZn(PtRng, 4)
                ReDim TopPtP(PtRng, 4)

                ' The segment scratch starts with a count of zero and one-element arrays, and
                ' CollectSegments receives them at each segment pass.
                TempNum = 0
                ReDim TempBasSld(0, 0)
                ReDim TempBasFlZn(0, 0)
                ReDim TempBasPtP(0, 0)
                ReDim TempUreftype(0)
                ReDim TempUrefbk(0)
                ReDim TempCHKlen(0)

                ' Sized to the source upper bound so that row ii can mirror srcSolids(ii). The
                ' skip branch below resizes these arrays again.
                ReDim Sold0(UBound(srcSolids, 1), 8)
                ReDim FlZn0(UBound(srcSolids, 1), 8)
                ReDim ptP0(UBound(srcSolids, 1), 8)

                Dim XMark As String
                Dim YMark As String
                Dim ii As Integer
                Dim PtN As Integer
                Dim jj As Integer

                ' Straight copy: each source solid lands in the same row number.
                If isTop = 0 Then
                    For ii = 1 To UBound(srcSolids, 1)
                        Sold0(ii, 0) = srcSolids(ii).PointNum
                        FlZn0(ii, 0) = srcSolids(ii).PointFlag
                        PtN = srcSolids(ii).PointNum
                        ' A PointNum of -1 is treated as a four-point solid. Such a row reads
                        ' points 1 to 4 and keeps -1 in column 0, which is the same marker the
                        ' plate output uses at the end.
                        If PtN = -1 Then
                            PtN = 4
                        End If
                        ' The copy expects Points to hold at least PtN entries starting at index
                        ' 1.
                        For jj = 1 To PtN
                            Sold0(ii, jj) = srcSolids(ii).Points(jj).x
                            FlZn0(ii, jj) = srcSolids(ii).Points(jj).y
                            ptP0(ii, jj) = srcSolids(ii).Points(jj).z
                        Next
                    Next
                Else
                    ' The skip count comes from TPat even though this branch otherwise uses the B
                    ' settings. For H, B, LX, LY, T, L and C the count equals the number of steps
                    ' that pattern runs below (3, 4, 4, 4, 5, 5 and 6). A code that matches no
                    ' case leaves 0, so nothing is skipped.
                    TempPhaseNo0 = 0
                    Dim TopPat As String = RemoveSpaces(ColumnCoreSettings.TPat)
                    Select Case TopPat
                        Case "P"
                            TempPhaseNo0 = 2
                        Case "H"
                            TempPhaseNo0 = 3
                        Case "LX", "LY"
                            TempPhaseNo0 = 4
                        Case "B"
                            TempPhaseNo0 = 4
                        Case "T", "L"
                            TempPhaseNo0 = 5
                        Case "C"
                            TempPhaseNo0 = 6
                    End Select

                    ' Example: with a source upper bound of 10 and TPat "H", the rows become 1 to
                    ' 7 and are filled from source solids 4 to 10.
                    ReDim Sold0(UBound(srcSolids, 1) - TempPhaseNo0, 8)
                    ReDim FlZn0(UBound(srcSolids, 1) - TempPhaseNo0, 8)
                    ReDim ptP0(UBound(srcSolids, 1) - TempPhaseNo0, 8)

                    BasNum = 0
                    For TopNum = TempPhaseNo0 + 1 To UBound(srcSolids, 1)
                        BasNum += 1
                        ' Four-point solids marked with -1 are copied in order.
                        If srcSolids(TopNum).PointNum = -1 Then
                            Sold0(BasNum, 0) = srcSolids(TopNum).PointNum
                            FlZn0(BasNum, 0) = srcSolids(TopNum).PointFlag
                            For kk As Integer = 1 To 4
                                Sold0(BasNum, kk) = srcSolids(TopNum).Points(kk).x
                                FlZn0(BasNum, kk) = srcSolids(TopNum).Points(kk).y
                                ptP0(BasNum, kk) = srcSolids(TopNum).Points(kk).z
                            Next
                        Else
                            ' For other solids the two halves of the eight points are swapped.
                            ' Source points 5 to 8 fill columns 1 to 4 and source points 1 to 4
                            ' fill columns 5 to 8, so each such solid must carry eight points.
                            Sold0(BasNum, 0) = srcSolids(TopNum).PointNum
                            FlZn0(BasNum, 0) = srcSolids(TopNum).PointFlag
                            For kk As Integer = 1 To 4
                                Sold0(BasNum, kk) = srcSolids(TopNum).Points(kk + 4).x
                                FlZn0(BasNum, kk) = srcSolids(TopNum).Points(kk + 4).y
                                ptP0(BasNum, kk) = srcSolids(TopNum).Points(kk + 4).z
                            Next
                            For kk As Integer = 5 To 8
                                Sold0(BasNum, kk) = srcSolids(TopNum).Points(kk - 4).x
                                FlZn0(BasNum, kk) = srcSolids(TopNum).Points(kk - 4).y
                                ptP0(BasNum, kk) = srcSolids(TopNum).Points(kk - 4).z
                            Next
                        End If
                    Next
                End If

                ' Both marks start as "C" before GetSignMarks receives them. Step 3 of T and step
                ' 2 or 4 of LX and LY branch on these values.
                XMark = "C"
                YMark = "C"
                GetSignMarks(isTop, XMarkLen, XMark, XMarkPos, YMarkLen, YMark, YMarkPos)

                ' BasNum and TopNum are the shared row counters that every DrawBoltedJoint call
                ' receives. TempPhaseNo0 is reused from here on as the step number: it is
                ' incremented at the start of each step, so it equals iStep.
                BasNum = 0
                TopNum = 0
                TempPhaseNo0 = 0

                ' Pattern "P" and any unmatched code run no steps. In that case both counters stay
                ' 0 and neither output is replaced.
                Select Case Pat
                    Case "P"

                    Case "H"
                        Dim HDir As String = ""
                        ' Each shape test checks the same four codes. The Y test runs second, so
                        ' "Y" wins when both shapes match, and the direction stays empty when
                        ' neither matches.
                        If XShape = "H" OrElse XShape = "BH" OrElse XShape = "HY" OrElse XShape = "SH" Then
                            HDir = "X"
                        End If
                        If YShape = "H" OrElse YShape = "BH" OrElse YShape = "HY" OrElse YShape = "SH" Then
                            HDir = "Y"
                        End If
                        ' Each step makes two calls on the same phase with different numeric
                        ' arguments. The first call passes True and the second passes False.
                        For iStep As Integer = 1 To 3
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 0, 1, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 1, 3, 0, False)
                                Case 2
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 1, 1, 0, False)
                                Case 3
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 2, 2, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, HDir, 2, 4, 0, False)
                            End Select
                        Next

                    ' Pattern B makes one call per step and passes False in every call. It uses
                    ' the same argument pairs as H, but as separate steps.
                    Case "B"
                        Dim BDir As String = ""
                        If XShape = "B" Then
                            BDir = "X"
                        End If
                        If YShape = "B" Then
                            BDir = "Y"
                        End If
                        For iStep As Integer = 1 To 4
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, BDir, 0, 1, 0, False)
                                Case 2
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, BDir, 0, 3, 0, False)
                                Case 3
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, BDir, 2, 4, 0, False)
                                Case 4
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, BDir, 2, 2, 0, False)
                            End Select
                        Next

                    Case "T"
                        Dim TDir1 As String = ""
                        Dim TDir2 As String = ""
                        ' TDir1 and TDir2 always name opposite axes. When both shapes match, the Y
                        ' test decides again, making TDir1 "Y" and TDir2 "X".
                        If XShape = "H" OrElse XShape = "BH" OrElse XShape = "HY" OrElse XShape = "SH" Then
                            TDir1 = "X"
                            TDir2 = "Y"
                        End If
                        If YShape = "H" OrElse YShape = "BH" OrElse YShape = "HY" OrElse YShape = "SH" Then
                            TDir1 = "Y"
                            TDir2 = "X"
                        End If
                        Dim sideNum As Integer
                        For iStep As Integer = 1 To 5
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, 0, 1, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, 1, 3, 0, False)
                                Case 2
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, 1, 1, 0, False)
                                Case 3
                                    ' A "-" in either mark selects 2, and anything else selects 4.
                                    ' Example: XMark "C" and YMark "-" give 2, while "C" and "C"
                                    ' give 4.
                                    sideNum = 0
                                    If YMark = "-" Or XMark = "-" Then
                                        sideNum = 2
                                    Else
                                        sideNum = 4
                                    End If
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, 4, sideNum, 0, False)
                                    ' CollectSegments runs after the step 3 call and supplies
                                    ' TempNum and the scratch rows. Each segment is then drawn
                                    ' with segNo as its phase number. Unlike the other patterns,
                                    ' this loop passes segNo + 1 in place of TempUreftype and
                                    ' passes True.
                                    CollectSegments(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, TempNum, TempBasSld, TempBasFlZn, TempBasPtP, TempUreftype, TempUrefbk, TempCHKlen)
                                    For segNo As Integer = 1 To TempNum
                                        DrawBoltedJoint(isTop, segNo, TempBasSld, TempBasFlZn, TempBasPtP, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir1, segNo + 1, TempUrefbk(segNo), TempCHKlen(segNo), True)
                                    Next
                                ' Steps 4 and 5 repeat the call pairs of steps 2 and 3 of H along
                                ' TDir2. The last call passes 1 in the third numeric slot.
                                Case 4
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir2, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir2, 1, 1, 0, False)
                                Case 5
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir2, 2, 2, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, TDir2, 2, 4, 1, False)
                            End Select
                        Next

                    ' L uses the same axis choice as T. Steps 1 to 3 on LDir1 match the three
                    ' steps of H, steps 4 and 5 on LDir2 match steps 2 and 3 of H, and L has no
                    ' segment pass.
                    Case "L"
                        Dim LDir1 As String = ""
                        Dim LDir2 As String = ""
                        If XShape = "H" OrElse XShape = "BH" OrElse XShape = "HY" OrElse XShape = "SH" Then
                            LDir1 = "X"
                            LDir2 = "Y"
                        End If
                        If YShape = "H" OrElse YShape = "BH" OrElse YShape = "HY" OrElse YShape = "SH" Then
                            LDir1 = "Y"
                            LDir2 = "X"
                        End If
                        For iStep As Integer = 1 To 5
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 0, 1, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 1, 3, 0, False)
                                Case 2
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 1, 1, 0, False)
                                Case 3
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 2, 2, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir1, 2, 4, 0, False)
                                Case 4
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir2, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir2, 1, 1, 0, False)
                                Case 5
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir2, 2, 2, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LDir2, 2, 4, 0, False)
                            End Select
                        Next

                    Case "LX", "LY"
                        Dim LXDir As String = ""
                        Dim LYDir As String = ""
                        ' The LX and LY directions are set independently from the CT and BT codes,
                        ' so both can be set at once, or either can stay empty. Steps 1 and 2 use
                        ' LXDir, and steps 3 and 4 use LYDir.
                        If XShape = "CT" Or XShape = "BT" Then
                            LXDir = "X"
                        Else
                            LXDir = ""
                        End If
                        If YShape = "CT" Or YShape = "BT" Then
                            LYDir = "Y"
                        Else
                            LYDir = ""
                        End If
                        Dim jntNoX As Integer
                        Dim jntFlgX As Integer
                        Dim jntNoY As Integer
                        Dim jntFlgY As Integer
                        For iStep As Integer = 1 To 4
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, 1, 1, 0, False)
                                Case 2
                                    ' Only pattern LX gives step 2 a segment pass. Pattern LY
                                    ' takes the fixed pair with 2/0 and 4/1 here instead.
                                    If Pat = "LX" Then
                                        jntNoX = 0
                                        jntFlgX = 0
                                        ' Equal marks select joint 2 with flag 0, and different
                                        ' marks select 4 with flag 1. Step 4 of LY uses the
                                        ' reverse mapping.
                                        If YMark = XMark Then
                                            jntNoX = 2
                                            jntFlgX = 0
                                        Else
                                            jntNoX = 4
                                            jntFlgX = 1
                                        End If
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, 2, jntNoX, jntFlgX, True)
                                        ' The segment loop here passes TempUreftype and False, in
                                        ' contrast to the segNo + 1 and True used by pattern T.
                                        CollectSegments(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, TempNum, TempBasSld, TempBasFlZn, TempBasPtP, TempUreftype, TempUrefbk, TempCHKlen)
                                        For segNo As Integer = 1 To TempNum
                                            DrawBoltedJoint(isTop, segNo, TempBasSld, TempBasFlZn, TempBasPtP, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, TempUreftype(segNo), TempUrefbk(segNo), TempCHKlen(segNo), False)
                                        Next
                                    Else
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, 2, 2, 0, True)
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LXDir, 2, 4, 1, False)
                                    End If
                                Case 3
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, 1, 1, 0, False)
                                Case 4
                                    ' Example: with both marks "C", LX uses 2/0 at step 2, while
                                    ' LY uses 4/1 at step 4.
                                    If Pat = "LY" Then
                                        jntNoY = 0
                                        jntFlgY = 0
                                        If YMark = XMark Then
                                            jntNoY = 4
                                            jntFlgY = 1
                                        Else
                                            jntNoY = 2
                                            jntFlgY = 0
                                        End If
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, 2, jntNoY, jntFlgY, True)
                                        CollectSegments(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, TempNum, TempBasSld, TempBasFlZn, TempBasPtP, TempUreftype, TempUrefbk, TempCHKlen)
                                        For segNo As Integer = 1 To TempNum
                                            DrawBoltedJoint(isTop, segNo, TempBasSld, TempBasFlZn, TempBasPtP, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, TempUreftype(segNo), TempUrefbk(segNo), TempCHKlen(segNo), False)
                                        Next
                                    Else
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, 2, 2, 0, True)
                                        DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, LYDir, 2, 4, 1, False)
                                    End If
                            End Select
                        Next

                    Case "C"
                        Dim CXDir As String = ""
                        Dim CYDir As String = ""
                        ' CXDir and CYDir are chosen independently and can both be set. Steps 1 to
                        ' 3 work along CXDir and steps 4 to 6 along CYDir.
                        If XShape = "H" OrElse XShape = "BH" OrElse XShape = "HY" OrElse XShape = "SH" Then
                            CXDir = "X"
                        End If
                        If YShape = "H" OrElse YShape = "BH" OrElse YShape = "HY" OrElse YShape = "SH" Then
                            CYDir = "Y"
                        End If
                        For iStep As Integer = 1 To 6
                            TempPhaseNo0 += 1
                            Select Case iStep
                                Case 1
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CXDir, 0, 1, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CXDir, 1, 3, 0, False)
                                Case 2
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CXDir, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CXDir, 1, 1, 0, False)
                                Case 3
                                    ' Steps 3 and 6 make no direct call on Sold0. They draw only
                                    ' the segments that CollectSegments returns for that phase.
                                    CollectSegments(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, TempNum, TempBasSld, TempBasFlZn, TempBasPtP, TempUreftype, TempUrefbk, TempCHKlen)
                                    For segNo As Integer = 1 To TempNum
                                        DrawBoltedJoint(isTop, segNo, TempBasSld, TempBasFlZn, TempBasPtP, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CXDir, TempUreftype(segNo), TempUrefbk(segNo), TempCHKlen(segNo), False)
                                    Next
                                Case 4
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CYDir, 0, 1, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CYDir, 1, 3, 0, False)
                                Case 5
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CYDir, 0, 3, 0, True)
                                    DrawBoltedJoint(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CYDir, 1, 1, 0, False)
                                Case 6
                                    CollectSegments(isTop, TempPhaseNo0, Sold0, FlZn0, ptP0, TempNum, TempBasSld, TempBasFlZn, TempBasPtP, TempUreftype, TempUrefbk, TempCHKlen)
                                    For segNo As Integer = 1 To TempNum
                                        DrawBoltedJoint(isTop, segNo, TempBasSld, TempBasFlZn, TempBasPtP, BasNum, BasSld, BasFlZn, BasPtP, TopNum, TopSld, TopFlZn, TopPtP, CYDir, TempUreftype(segNo), TempUrefbk(segNo), TempCHKlen(segNo), False)
                                    Next
                            End Select
                        Next
                End Select

                ' Trimming happens only when the reserved capacity exceeds the rows written. ReDim
                ' without Preserve clears the contents, and Preserve can only resize the last
                ' dimension, so the rows are first copied out to work arrays. Example: FlRng 20
                ' and BasNum 7 copy rows 0 to 20 out, reallocate rows 0 to 7, and copy those eight
                ' rows back.
                If UBound(BasSld, 1) > BasNum Then
                    Dim WkSld(UBound(BasSld, 1), UBound(BasSld, 2)) As Double
                    Dim WkFlZn(UBound(BasFlZn, 1), UBound(BasFlZn, 2)) As Double
                    Dim WkPtP(UBound(BasPtP, 1), UBound(BasPtP, 2)) As Double
                    For row As Integer = 0 To UBound(BasSld, 1)
                        For col As Integer = 0 To UBound(BasSld, 2)
                            WkSld(row, col) = BasSld(row, col)
                            WkFlZn(row, col) = BasFlZn(row, col)
                            WkPtP(row, col) = BasPtP(row, col)
                        Next
                    Next
                    ' After this ReDim the arrays hold only zeros, so the copy-back loop below
                    ' restores rows 0 to BasNum from the work arrays.
                    ReDim BasSld(BasNum, 8)
                    ReDim BasFlZn(BasNum, 8)
                    ReDim BasPtP(BasNum, 8)
                    For row As Integer = 0 To BasNum
                        For col As Integer = 0 To UBound(BasSld, 2)
                            BasSld(row, col) = WkSld(row, col)
                            BasFlZn(row, col) = WkFlZn(row, col)
                            BasPtP(row, col) = WkPtP(row, col)
                        Next
                    Next
                End If

                ' The Top arrays get the same shrink-by-copy treatment, keeping rows 0 to TopNum
                ' across columns 0 to 4.
                If UBound(TopSld, 1) > TopNum Then
                    Dim WkTopSld(UBound(TopSld, 1), UBound(TopSld, 2)) As Double
                    Dim WkTopFlZn(UBound(TopFlZn, 1), UBound(TopFlZn, 2)) As Double
                    Dim WkTopPtP(UBound(TopPtP, 1), UBound(TopPtP, 2)) As Double
                    For row As Integer = 0 To UBound(TopSld, 1)
                        For col As Integer = 0 To UBound(TopSld, 2)
                            WkTopSld(row, col) = TopSld(row, col)
                            WkTopFlZn(row, col) = TopFlZn(row, col)
                            WkTopPtP(row, col) = TopPtP(row, col)
                        Next
                    Next
                    ReDim TopSld(TopNum, 4)
                    ReDim TopFlZn(TopNum, 4)
                    ReDim TopPtP(TopNum, 4)
                    For row As Integer = 0 To TopNum
                        For col As Integer = 0 To UBound(TopSld, 2)
                            TopSld(row, col) = WkTopSld(row, col)
                            TopFlZn(row, col) = WkTopFlZn(row, col)
                            TopPtP(row, col) = WkTopPtP(row, col)
                        Next
                    Next
                End If

                ' Each box row becomes an eight-point solid. Its PointFlag comes from column 0 of
                ' BasFlZn, which is the column that holds the flag in the FlZn layout. Points 1 to
                ' 8 are rebuilt from the three parallel arrays.
                If BasNum > 0 Then
                    ReDim boxSolids(BasNum)
                    For idx As Integer = 1 To BasNum
                        boxSolids(idx) = New Polygon3DArrayxStructure.Polygon3DSolid(8) With {.PointNum = 8, .PointFlag = BasFlZn(idx, 0)}
                        For ptNo As Integer = 1 To 8
                            boxSolids(idx).Points(ptNo).x = BasSld(idx, ptNo)
                            boxSolids(idx).Points(ptNo).y = BasFlZn(idx, ptNo)
                            boxSolids(idx).Points(ptNo).z = BasPtP(idx, ptNo)
                        Next
                    Next
                End If

                ' Each plate row becomes a four-point solid marked with PointNum -1, the same
                ' marker the input copy reads as four points.
                If TopNum > 0 Then
                    ReDim plateSolids(TopNum)
                    For idx As Integer = 1 To TopNum
                        plateSolids(idx) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = TopFlZn(idx, 0)}
                        For ptNo As Integer = 1 To 4
                            plateSolids(idx).Points(ptNo).x = TopSld(idx, ptNo)
                            plateSolids(idx).Points(ptNo).y = TopFlZn(idx, ptNo)
                            plateSolids(idx).Points(ptNo).z = TopPtP(idx, ptNo)
                        Next
                    Next
                End If

            End If

        End Sub

    End Class

End Namespace
