' Builds derived job data from member and joint tables held in shared arrays and from the
' database. ConvertGJTSTA2GJJSTA rebuilds GJJSTA by matching each eligible GGGSTA member to its
' joint group in GJTSTA. It turns that joint's bolt and plate sizes into layout values, using
' RoundToGrid for rounded distances and GetBoltEdgeDistance for bolt heights. ConvertDanmenLayoutC
' and ConvertDanmenLayoutG each merge a stored section layout with the marks currently in a member
' table, then write the merged list back. Arrays here are 1-based with slot 0 unused, so an upper
' bound of 0 means empty.
Option Strict Off
Option Explicit On

Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class JobData

    Public Shared Sub ConvertGJTSTA2GJJSTA()

        ' GJJSTA is rebuilt from scratch on each call; it is left with only slot 0 when no member
        ' qualifies.
        ReDim GJJSTA(0)
        Dim iSta As Integer = 0

        ' UBound fails on Nothing, so GJTSTA and GGGSTA must be allocated. Slot 0 is
        ' unused in these arrays.
        If UBound(GJTSTA) > 0 Then
            For i = 1 To UBound(GGGSTA)
                ' Members of stage 1, members without a joint group mark, and sections of kind B,
                ' P, C or DM get no entry.
                If GGGSTA(i).StageNumber <> 1 AndAlso GGGSTA(i).JointGroupMark <> "" AndAlso
                    GGGSTA(i).CShape.KEI <> "B" AndAlso GGGSTA(i).CShape.KEI <> "P" AndAlso GGGSTA(i).CShape.KEI <> "C" AndAlso GGGSTA(i).CShape.KEI <> "DM" Then

                    ' Only the first GJTSTA entry whose Fugo equals the mark is used; the Exit For
                    ' below stops the search there.
                    For j = 1 To UBound(GJTSTA)
                        If GJTSTA(j).Fugo = GGGSTA(i).JointGroupMark Then

                            Dim gjjsta1 As New GJJSTAxStructure With {
                                .Fugo = GGGSTA(i).Fugo,
                                .Shape = New GJJSTAxStructure.ShapexStructure With {
                                    .SectionName = GGGSTA(i).CShape.KEI,
                                    .Height = GGGSTA(i).CShape.HH,
                                    .Width = GGGSTA(i).CShape.BB,
                                    .FlangeThickness = GGGSTA(i).CShape.TF,
                                    .WebThickness = GGGSTA(i).CShape.TW,
                                    .RR = GGGSTA(i).CShape.RR,
                                    .Count = GGGSTA(i).CShape.MM
                                }
                            }
                            ' (gjjsta1.JOIN)
                            gjjsta1.JOIN = New GJJSTAxStructure.JOINxStructure

                            ' (gjjsta1.JOIN.フランジ)
                            Dim temp As Double = Math.Max(GJTSTA(j).Flange.InsideLength, GJTSTA(j).Flange.OutsideLength)

                            ' CInt rounds half to even, so a fractional product is rounded.
                            ' Example: mf = 4, nf = 3 gives 4 / 2 * 3 = 6 bolts.
                            gjjsta1.JOIN.FlangeBoltCount = CInt(GJTSTA(j).Flange.mf / 2 * GJTSTA(j).Flange.nf)
                            gjjsta1.JOIN.FlangeBoltSection = GJTSTA(j).BoltKEI
                            gjjsta1.JOIN.FlangeThickness1 = GJTSTA(j).Flange.OutsideThickness
                            gjjsta1.JOIN.FlangeThickness2 = GJTSTA(j).Flange.InsideThickness

                            gjjsta1.JOIN.FlangePlateCount = GJTSTA(j).Flange.nf - 1
                            gjjsta1.JOIN.FlangePlatePitch = GJTSTA(j).Flange.pitch
                            gjjsta1.JOIN.FlangePlateEdge = GJTSTA(j).Flange.e1
                            ' Edge spacing is half the longer of the two flange plate lengths
                            ' (temp), less the end distance and the pitched bolt rows. Example:
                            ' lengths 400 and 410, e1 = 40, nf = 3, pitch = 60 gives 205 - 40 -
                            ' 120 = 45.
                            gjjsta1.JOIN.FlangePlateEdgeSpacing = RoundToGrid(temp / 2 - GJTSTA(j).Flange.e1 - (GJTSTA(j).Flange.nf - 1) * GJTSTA(j).Flange.pitch)

                            gjjsta1.JOIN.FlangeGussetPitch = GJTSTA(j).Flange.g2
                            gjjsta1.JOIN.FlangeGussetEdgeSpacing = RoundToGrid(GJTSTA(j).Flange.g1 / 2)

                            gjjsta1.JOIN.FlangeBoltHeight = GJTSTA(j).Flange.KubiL

                            ' A zigzag flange fixes 9 rows and one gusset gap; otherwise rows are
                            ' half of mf and gaps are one fewer than rows.
                            If GJTSTA(j).Flange.isZigzag = 1 Then
                                gjjsta1.JOIN.FlangeBoltRows = 9
                                gjjsta1.JOIN.FlangeGussetCount = 1
                            Else
                                gjjsta1.JOIN.FlangeBoltRows = CInt(GJTSTA(j).Flange.mf / 2)
                                gjjsta1.JOIN.FlangeGussetCount = gjjsta1.JOIN.FlangeBoltRows - 1
                            End If
                            ' Reads FlangeGussetCount, so it must follow the If above. Example:
                            ' OutsideWidth 300, g1 150, one gap of g2 = 40 gives (300 - 150 - 40)
                            ' / 2 = 55.
                            gjjsta1.JOIN.FlangeGussetEdge = RoundToGrid((GJTSTA(j).Flange.OutsideWidth - GJTSTA(j).Flange.g1 - gjjsta1.JOIN.FlangeGussetCount * GJTSTA(j).Flange.g2) / 2)

                            ' A KubiL of 30 or less replaces the value copied above with a
                            ' computed one; the grip is the member flange plus both splice plates.
                            If GJTSTA(j).Flange.KubiL <= 30 Then
                                Dim grip As Double = GGGSTA(i).CShape.TF + GJTSTA(j).Flange.OutsideThickness + GJTSTA(j).Flange.InsideThickness
                                Dim bh = GetBoltEdgeDistance(GJTSTA(j).BoltMate, GJTSTA(j).BoltKEI, grip)
                                gjjsta1.JOIN.FlangeBoltHeight = bh
                            End If

                            '(gjjsta1.JOIN.ウェブ)
                            gjjsta1.JOIN.WebBoltRows = GJTSTA(j).Web.mw
                            ' Example: mw = 3 rows and nw = 2 gives 6 web bolts.
                            gjjsta1.JOIN.WebBoltCount = GJTSTA(j).Web.mw * GJTSTA(j).Web.nw

                            gjjsta1.JOIN.WebBoltSection = GJTSTA(j).BoltKEI
                            gjjsta1.JOIN.WebPitch = GJTSTA(j).Web.pC
                            gjjsta1.JOIN.WebThickness = GJTSTA(j).Web.PlateThickness

                            gjjsta1.JOIN.WebPN = GJTSTA(j).Web.mw - 1
                            gjjsta1.JOIN.WebPP = GJTSTA(j).Web.pC
                            ' Plate width left over after the pitched rows, split between both
                            ' ends. Example: PlateWidth 230, pC 60, mw 3 gives (230 - 120) / 2 =
                            ' 55.
                            gjjsta1.JOIN.WebPE = RoundToGrid((GJTSTA(j).Web.PlateWidth - GJTSTA(j).Web.pC * (GJTSTA(j).Web.mw - 1)) / 2)
                            ' Centres the plate on the member depth, then adds e1. Example: HH
                            ' 400, PlateWidth 230, e1 40 gives 85 + 40 = 125.
                            gjjsta1.JOIN.WebPES = RoundToGrid((GGGSTA(i).CShape.HH - GJTSTA(j).Web.PlateWidth) / 2 + GJTSTA(j).Web.e1)

                            gjjsta1.JOIN.WebGN = GJTSTA(j).Web.nw - 1
                            gjjsta1.JOIN.WebGP = GJTSTA(j).Web.pL
                            gjjsta1.JOIN.WebGE = GJTSTA(j).Web.e1
                            ' Reads WebGN and WebGP from the result, so those two assignments must
                            ' stay above this line.
                            gjjsta1.JOIN.WebGES = RoundToGrid(GJTSTA(j).Web.PlateLength / 2 - GJTSTA(j).Web.e1 - gjjsta1.JOIN.WebGN * gjjsta1.JOIN.WebGP)

                            gjjsta1.JOIN.WebBH = GJTSTA(j).Web.KubiL

                            ' The grip counts the web plate twice, one splice plate on each side
                            ' of the member web, both taken as WebThickness.
                            If GJTSTA(j).Web.KubiL <= 30 Then
                                Dim grip As Double = GGGSTA(i).CShape.TW + gjjsta1.JOIN.WebThickness * 2
                                Dim bh = GetBoltEdgeDistance(GJTSTA(j).BoltMate, GJTSTA(j).BoltKEI, grip)
                                gjjsta1.JOIN.WebBH = bh
                            End If

                            ' Growing by one with ReDim Preserve keeps GJJSTA exactly sized, with
                            ' entries in GGGSTA order.
                            iSta += 1
                            ReDim Preserve GJJSTA(iSta)
                            GJJSTA(iSta) = gjjsta1.Clone

                            Exit For
                        End If
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Rounds half up by adding 0.5001 and flooring with Int, so 2.5 gives 3 and -2.5 gives -2.
    ''' Mode 1 then moves results that are 1 away from a multiple of 5 onto it: 11 becomes 10, 14
    ''' becomes 15, and 12 and 13 stay. A negative remainder matches no case, so negatives are left
    ''' as they are. Every call here uses mode 0.
    ''' </summary>
    Private Shared Function RoundToGrid(value As Double, Optional mode As Integer = 0) As Integer
        Dim i As Integer

        i = Int(value + 0.5001)
        If mode = 1 Then
            Select Case i Mod 5
                Case 0
                Case 1
                    i -= 1
                Case 4
                    i += 1
            End Select
        End If
        Return i
    End Function

    ''' <summary>
    ''' Adds a length allowance for the bolt size to the grip, 5 more for the listed material codes,
    ''' then rounds to a multiple of 5. An unlisted size leaves length at 0, so 0 is returned.
    ''' </summary>
    Private Shared Function GetBoltEdgeDistance(boltMaterial As String, boltSize As String, grip As Double) As Double

        Dim length As Integer

        Select Case boltMaterial
            Case "F8T", "S8T", "F10T", "S10T", "F14T", "S14T"
                Select Case boltSize
                    Case "M16"
                        ' Assigning to the Integer length rounds half to even; the added 0.01
                        ' pushes exact halves upward, so a grip of 12.5 gives 42.51 and then 43.
                        length = grip + 30 + 0.01
                    Case "M20"
                        length = grip + 35 + 0.01
                    Case "M22"
                        length = grip + 40 + 0.01
                    Case "M24"
                        length = grip + 45 + 0.01
                    Case "M27"
                        length = grip + 50 + 0.01
                    Case "M30"
                        length = grip + 55 + 0.01
                End Select
            Case Else
                Select Case boltSize
                    Case "M16"
                        length = grip + 25 + 0.01
                    Case "M20"
                        length = grip + 30 + 0.01
                    Case "M22"
                        length = grip + 35 + 0.01
                    Case "M24"
                        length = grip + 40 + 0.01
                    Case "M27"
                        length = grip + 45 + 0.01
                    Case "M30"
                        length = grip + 50 + 0.01
                End Select
        End Select

        ' Remainders 0 to 2 round down and 3 or 4 round up. Example: grip 28 with M22 and F10T
        ' gives 68, remainder 3, returned as 70; grip 30 with M20 gives 65 unchanged.
        Select Case length Mod 5
            Case 0, 1, 2 : length = length - length Mod 5
            Case Else : length = length - length Mod 5 + 5
        End Select
        Return length

    End Function

    ''' <summary>
    ''' Fills A1 and A2 along X and B1 and B2 along Y from the column core settings for the pattern.
    ''' Returns False with all four at 0 for patterns B and P. Returns True otherwise, including for
    ''' unmatched patterns, where all four stay 0.
    ''' </summary>
    Private Shared Function GetJointPlateDimensions(ByRef A1 As Double, ByRef A2 As Double, ByRef B1 As Double, ByRef B2 As Double) As Boolean
        Dim LPat1 As String, LXShapeKEI As String, LXShapeHH As Double, LXShapeBB As Double
        Dim LXShapeTW As Double, LXShapeTF As Double
        Dim LYShapeKEI As String, LyShapeHH As Double, LyShapeBB As Double
        Dim LYShapeTW As Double, LYShapeTF As Double
        Dim TOSI As String = ""
        Dim DZ1 As Double, DZ2 As Double, WH As Double
        Dim ret As Boolean

        Dim DType As Integer
        DType = 0
        ' Without JTBoltSC, DType stays 0 and the T shapes are used; any nonzero Dtype selects the
        ' B shapes.
        If JTBoltSC IsNot Nothing Then
            DType = JTBoltSC.Dtype
        End If
        If DType = 0 Then
            LPat1 = ColumnCoreSettings.TPat
            LXShapeKEI = ColumnCoreSettings.TXShape.KEI : LXShapeHH = ColumnCoreSettings.TXShape.HH : LXShapeBB = ColumnCoreSettings.TXShape.BB
            LXShapeTW = ColumnCoreSettings.TXShape.TW : LXShapeTF = ColumnCoreSettings.TXShape.TF
            LYShapeKEI = ColumnCoreSettings.TYShape.KEI : LyShapeHH = ColumnCoreSettings.TYShape.HH : LyShapeBB = ColumnCoreSettings.TYShape.BB
            LYShapeTW = ColumnCoreSettings.TYShape.TW : LYShapeTF = ColumnCoreSettings.TYShape.TF
        Else
            LPat1 = ColumnCoreSettings.BPat
            LXShapeKEI = ColumnCoreSettings.BXShape.KEI : LXShapeHH = ColumnCoreSettings.BXShape.HH : LXShapeBB = ColumnCoreSettings.BXShape.BB
            LXShapeTW = ColumnCoreSettings.BXShape.TW : LXShapeTF = ColumnCoreSettings.BXShape.TF
            LYShapeKEI = ColumnCoreSettings.BYShape.KEI : LyShapeHH = ColumnCoreSettings.BYShape.HH : LyShapeBB = ColumnCoreSettings.BYShape.BB
            LYShapeTW = ColumnCoreSettings.BYShape.TW : LYShapeTF = ColumnCoreSettings.BYShape.TF
        End If
        TOSI = ColumnCoreSettings.TOSI
        ret = False
        ' Outputs are cleared first, so any value a path does not set is returned as 0.
        A1 = 0.0#
        A2 = 0.0#
        B1 = 0.0#
        B2 = 0.0#

        Select Case LPat1
            Case "H"
                ' For H, a side whose shape kind is empty keeps 0.
                If LXShapeKEI <> "" Then A1 = LXShapeHH
                If LYShapeKEI <> "" Then B1 = LyShapeHH
            Case "B", "P"
                Return ret
            Case "L"
                A1 = LXShapeHH : B1 = LyShapeHH
            Case "LX"
                ' Net result: A1 = X height minus half the Y width, with A2 and B2 left at 0.
                ' Example: X HH 600 and Y BB 300 give A1 = 450.
                A1 = LyShapeBB / 2 : A2 = LXShapeHH - A1 : B1 = LyShapeHH : A1 = A2 : A2 = 0#
            Case "LY"
                ' Mirror of LX: B1 = Y height minus half the X width, A1 = X height, B2 = 0.
                B1 = LXShapeBB / 2 : B2 = LyShapeHH - B1 : A1 = LXShapeHH : B1 = B2 : B2 = 0#
            Case "T"
                ' With zero offsets and WH, both halves equal half the depth, so A1 = A2 = HH / 2.
                ' The checks fall back to the full depth only when a half goes negative or exceeds
                ' HH, and the swap keeps A1 not below A2. If both kinds contain H, the second
                ' block sets A1 to the full X height while A2 keeps its half value.
                If InStr(LXShapeKEI, "H") > 0 Then
                    B1 = LyShapeHH
                    DZ1 = LXShapeHH / 2 + 0.0#
                    DZ2 = LXShapeHH / 2 - 0.0#
                    WH = 0.0#
                    A1 = DZ1 - WH : A2 = DZ2 + WH
                    If A1 < 0# Or LXShapeHH < A2 Then A1 = LXShapeHH : A2 = 0.0#
                    If A2 < 0# Or LXShapeHH < A1 Then A1 = LXShapeHH : A2 = 0.0#
                    If A1 < A2 Then CoordTool.SwapValue(A1, A2)
                End If
                If InStr(LYShapeKEI, "H") > 0 Then
                    A1 = LXShapeHH
                    DZ1 = LyShapeHH / 2 + 0.0#
                    DZ2 = LyShapeHH / 2 - 0.0#
                    WH = 0.0#
                    B1 = DZ1 - WH : B2 = DZ2 + WH
                    If B1 < 0# Or LyShapeHH < B2 Then B1 = LyShapeHH : B2 = 0.0#
                    If B2 < 0# Or LyShapeHH < B1 Then B1 = LyShapeHH : B2 = 0.0#
                    If B1 < B2 Then CoordTool.SwapValue(B1, B2)
                End If
            ' Same halving as T, applied to both axes whatever the shape kinds.
            Case "C"
                DZ1 = LXShapeHH / 2 + 0.0#
                DZ2 = LXShapeHH / 2 - 0.0#
                WH = 0.0#
                A1 = DZ1 - WH : A2 = DZ2 + WH
                If A1 < 0# Or LXShapeHH < A2 Then A1 = LXShapeHH : A2 = 0.0#
                If A2 < 0# Or LXShapeHH < A1 Then A1 = LXShapeHH : A2 = 0.0#
                If A1 < A2 Then CoordTool.SwapValue(A1, A2)

                DZ1 = LyShapeHH / 2 + 0.0#
                DZ2 = LyShapeHH / 2 - 0.0#
                B1 = DZ1 - WH : B2 = DZ2 + WH
                If B1 < 0# Or LyShapeHH < B2 Then B1 = LyShapeHH : B2 = 0.0#
                If B2 < 0# Or LyShapeHH < B1 Then B1 = LyShapeHH : B2 = 0.0#
                If B1 < B2 Then CoordTool.SwapValue(B1, B2)
        End Select
        ret = True

        Return ret

    End Function

    ''' <summary>
    ''' Merges the stored C layout for Flag with the marks in the matching member table and writes
    ''' the result back. Rows with a blank mark or a mark still present keep their order and are
    ''' renumbered from 1; new marks follow with zero width. Example: stored G1, blank, G9 with
    ''' marks G1, G2 gives G1 as 1, blank as 2 and G2 as 3, and G9 is dropped.
    ''' </summary>
    Public Shared Sub ConvertDanmenLayoutC(ByVal Flag As Integer)

        Dim EstDanLayWidC(0) As EstDanLayWidCxStructure
        Dim EstDanLayWidC_Temp(0) As EstDanLayWidCxStructure
        Dim CCCSTA(0) As CCCSTAxStructure
        Dim fugos(0) As String
        Dim fugoCount As Integer
        Dim mark(0) As Boolean
        Dim KIND As String
        Dim orderNo As Integer

        Dim DB As New Database("", "")

        '断面配置図(C)
        DB.ReadEstDanmenLayoutC(Flag, EstDanLayWidC)
        ' With no stored rows nothing is written, so new marks are never added to an empty layout.
        If UBound(EstDanLayWidC) = 0 Then Exit Sub

        '全ての符号を求める()
        Select Case Flag
            ' A Flag outside 1 to 3 leaves CCCSTA empty, so only stored rows with a blank mark
            ' survive.
            Case 1
                DB.ReadFCCSTA(CCCSTA, "SELECT * FROM FCCSTA")
            Case 2
                DB.ReadCCCSTA(CCCSTA, "SELECT * FROM CCCSTA")
            Case 3
                DB.ReadPPPSTA(CCCSTA, "SELECT * FROM PPPSTA")
        End Select

        fugoCount = 0
        ReDim fugos(UBound(CCCSTA))
        For i = 1 To UBound(CCCSTA)
            ' Contains scans the whole array, including slots not yet filled, so each mark is
            ' collected once, in first-seen order.
            If Not fugos.Contains(CCCSTA(i).Fugo) Then
                fugoCount += 1
                fugos(fugoCount) = CCCSTA(i).Fugo
            End If
        Next
        ReDim Preserve fugos(fugoCount)

        Call SortAndGroupItems(fugos, False)
        ' mark is sized after SortAndGroupItems, so its indexes match fugos as it stands after
        ' that call.
        ReDim mark(UBound(fugos))
        KIND = ""
        Select Case Flag
            Case 1 : KIND = "FCC"
            Case 2 : KIND = "CCC"
            Case 3 : KIND = "PPP"
        End Select
        orderNo = 0

        fugoCount = 0
        ' Capacity covers every stored row plus every mark, the most the two loops below can add.
        ReDim EstDanLayWidC_Temp(UBound(EstDanLayWidC) + UBound(fugos))

        For i = 1 To UBound(EstDanLayWidC)

            Dim f As Boolean = False

            If EstDanLayWidC(i).Fugo = "" Then
                f = True
            Else
                For j = 1 To UBound(fugos)
                    ' A stored mark listed twice keeps both rows; mark only records that a row
                    ' already covers the mark.
                    If EstDanLayWidC(i).Fugo = fugos(j) Then
                        f = True
                        mark(j) = True
                        Exit For
                    End If
                Next
            End If

            If f Then
                fugoCount += 1
                EstDanLayWidC_Temp(fugoCount) = EstDanLayWidC(i).Clone

                orderNo += 1

                EstDanLayWidC_Temp(fugoCount).OrderNo = orderNo

            End If

        Next

        ' Marks no stored row covered are appended after the kept rows, continuing the order
        ' numbers.
        For i = 1 To UBound(fugos)
            If Not mark(i) Then

                orderNo += 1

                Dim d As New EstDanLayWidCxStructure With
                    {
                        .KIND = KIND, .OrderNo = orderNo, .Fugo = fugos(i), .Width = 0.0#
                    }
                fugoCount += 1
                EstDanLayWidC_Temp(fugoCount) = d

            End If
        Next
        ' Trims unused capacity so the write sees only filled rows.
        ReDim Preserve EstDanLayWidC_Temp(fugoCount)

        DB.WriteEstDanmenLayoutC(Flag, EstDanLayWidC_Temp)

    End Sub

    ''' <summary>
    ''' Same merge as ConvertDanmenLayoutC for G layouts: Flag 1 to 4 reads GGGSTA, 5 to 8 reads
    ''' BBBSTA with Flag - 4, and KIND follows Flag.
    ''' </summary>
    Public Shared Sub ConvertDanmenLayoutG(ByVal Flag As Integer)

        Dim EstDanLayWidG(0) As EstDanLayWidGxStructure
        Dim EstDanLayWidG_Temp(0) As EstDanLayWidGxStructure
        ' This local GGGSTA hides the GGGSTA array used by ConvertGJTSTA2GJJSTA, so the read below
        ' leaves that array unchanged.
        Dim GGGSTA(0) As GGGSTAxStructure
        Dim fugos(0) As String
        Dim fugoCount As Integer
        Dim mark(0) As Boolean
        Dim KIND As String
        Dim orderNo As Integer

        Dim DB As New Database("", "")

        '断面配置図(G)
        DB.ReadEstDanmenLayoutG(Flag, EstDanLayWidG)
        If UBound(EstDanLayWidG) = 0 Then Exit Sub

        '全ての符号を求める()

        Select Case Flag
            ' A Flag outside 1 to 8 leaves GGGSTA empty, so only stored rows with a blank mark
            ' survive.
            Case 1 To 4
                DB.ReadGGGSTA(Flag, GGGSTA, "SELECT * FROM GGGSTA")
            Case 5 To 8
                DB.ReadBBBSTA(Flag - 4, GGGSTA, "SELECT * FROM BBBSTA")
        End Select

        fugoCount = 0
        ReDim fugos(UBound(GGGSTA))
        For i = 1 To UBound(GGGSTA)
            If Not fugos.Contains(GGGSTA(i).Fugo) Then
                fugoCount += 1
                fugos(fugoCount) = GGGSTA(i).Fugo
            End If
        Next
        ReDim Preserve fugos(fugoCount)

        Call SortAndGroupItems(fugos, False)
        ReDim mark(UBound(fugos))
        KIND = ""
        Select Case Flag
            Case 1 : KIND = "GGG"
            Case 2 : KIND = "CGG"
            Case 3 : KIND = "FGG"
            Case 4 : KIND = "CFG"
            Case 5 : KIND = "BBB"
            Case 6 : KIND = "CBB"
            Case 7 : KIND = "FBB"
            Case 8 : KIND = "CFB"
        End Select
        orderNo = 0

        fugoCount = 0
        ReDim EstDanLayWidG_Temp(UBound(EstDanLayWidG) + UBound(fugos))

        For i = 1 To UBound(EstDanLayWidG)

            Dim f As Boolean = False

            If EstDanLayWidG(i).Fugo = "" Then
                f = True
            Else
                For j = 1 To UBound(fugos)
                    If EstDanLayWidG(i).Fugo = fugos(j) Then
                        f = True
                        mark(j) = True
                        Exit For
                    End If
                Next
            End If

            If f Then
                fugoCount += 1
                EstDanLayWidG_Temp(fugoCount) = EstDanLayWidG(i).Clone

                orderNo += 1

                EstDanLayWidG_Temp(fugoCount).OrderNo = orderNo

            End If

        Next

        For i = 1 To UBound(fugos)
            If Not mark(i) Then

                orderNo += 1

                Dim d As New EstDanLayWidGxStructure With
                    {
                        .KIND = KIND, .OrderNo = orderNo, .Fugo = fugos(i), .Width = 0.0#
                    }
                fugoCount += 1
                EstDanLayWidG_Temp(fugoCount) = d

            End If
        Next
        ' Trims unused capacity so the write sees only filled rows.
        ReDim Preserve EstDanLayWidG_Temp(fugoCount)

        DB.WriteEstDanmenLayoutG(Flag, EstDanLayWidG_Temp)

    End Sub

End Class
End Namespace
