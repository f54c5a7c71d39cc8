' Builds the reinforcement detail for one column record and writes it as a single batch of
' ColumnElement records. Work runs only for the representative line ID. In that case it loads the
' column's section settings and plan hatch, orders the two end nodes, and stops on a column line
' of near-zero length. It then measures the column solids and asks FindExtremeConnection whether a
' connection lies at the bottom and at the top. For each connected end it adds main-bar geometry
' through AddColumnGeometry or AddColumnSegments, plus one hoop element. That element is either a
' single axis-and-radius element when SectionShape is 1 or an eight-point box built from four
' quadrant corners. Elements collect in TblDetCrnSide from index 1 and go to WriteDetailRecords in
' one call, so shared state on FileFormat, JobData, _detailStructure, _cornerPlate, _holeGrid and
' _detailIndex must be loaded before this runs.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports SP2kagou.Calc3D

Namespace GarroLor
Partial Public Class DetailColumn

    ''' <summary>
    ''' Returns True on every path; the real output is the batch passed to WriteDetailRecords. This
    ''' method itself only reads column: its fields, Solids and Points feed the bounds and the calls
    ''' to FindExtremeConnection, FindConnectedPolygon and AddColumnGeometry.
    ''' </summary>
    Private Shared Function BuildColumnRebar(ByRef column As FileFormat.Polygon3DArrayxStructure) As Boolean
        ' Local copies of the record's fields. SinS* and SinE* are the start and end of the column
        ' line, used for the length check, the bounds fallback and every CalcCrossLinePlane call
        ' below.
        Dim LineID As Integer = column.LineID
        Dim SolidNum As Integer = column.SolidNum
        Dim SakuzuFlag As String = column.SakuzuFlag
        Dim HaiFile As String = column.HaiFile
        Dim HaiRec As Integer = column.HaiRec
        Dim Det3DRec As Integer = column.Det3DRec
        Dim StaFile As String = column.StaFile
        Dim StaRec As Integer = column.StaRec
        Dim Buzai1 As String = column.Buzai1
        Dim FgoID As String = column.JointId
        Dim FgoName As String = column.FgoName
        Dim Buzai2 As String = column.Buzai2
        Dim SinSx As Double = column.SinSx
        Dim SinSy As Double = column.SinSy
        Dim SinSz As Double = column.SinSz
        Dim SinEx As Double = column.SinEx
        Dim SinEy As Double = column.SinEy
        Dim SinEz As Double = column.SinEz
        ' Sh/Ss/Sw and Eh/Es/Ew receive the three coordinates of the start and end nodes; cui
        ' later goes to ResolveNeighborCell and SetRebarMaterialData.
        Dim Sh As Integer
        Dim Ss As Integer
        Dim Sw As Integer
        Dim Eh As Integer
        Dim Es As Integer
        Dim Ew As Integer
        Dim cui As Integer

        ' rti gates all rebar work; it becomes True only when both nodes resolve and the column
        ' line has non-zero length.
        Dim rti As Boolean = False

        ' Any other LineID leaves rti False, so nothing is built or written and the method still
        ' returns True.
        If LineID = CadLineID.RpstID Then
            ' ColumnCoreSettings is shared state read later for the BHOOP and THOOP hoop data and
            ' for DY, which sets the single-element hoop radius.
            FileFormat.ColumnCoreSettings = SetDataClass.SetPPPsta(JobData.PPPSTA(StaRec))
            '①始点と終点の座標を求める
            FileFormat.PilePlanHatch = SetDataClass.SearchJobDataPPhai(HaiRec)
            ' All five _cornerPlate sides take the hoop cover. In this method only M is read, as
            ' the amount subtracted from DY / 2 for the radius. Example: DY 600 and cover 40 give
            ' 260.
            _cornerPlate.D = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.U = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.L = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.R = JobData.BuildSettings.Kaburi.Hoop
            _cornerPlate.M = JobData.BuildSettings.Kaburi.Hoop
            ' The start node comes from BNodeID and the end node from TNodeID of the plan hatch
            ' just loaded.
            Dim S As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.BNodeID)
            Dim E As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.PilePlanHatch.TNodeID)
            Dim Kind As String = ""
            Dim TekMark As String = ""
            Dim PIT As String = ""
            ' A failed lookup on either node leaves rti False and skips all output. Kind, TekMark
            ' and PIT are reset between the two calls, so the end lookup starts from empty
            ' strings.
            If CalcSub.GetNodeCoordinates(S, Sh, Ss, Sw, Kind, TekMark, PIT) = False Then
                rti = False
            Else
                PIT = ""
                TekMark = ""
                Kind = ""
                If CalcSub.GetNodeCoordinates(E, Eh, Es, Ew, PIT, TekMark, Kind) = False Then
                    rti = False
                Else
                    ' Orders the nodes so the start has the smaller third coordinate. All three
                    ' values swap together, so each node stays intact. Example: Sw 5 and Ew 2
                    ' swap, leaving Sw 2 and Ew 5.
                    If Sw > Ew Then
                        CoordTool.SwapValue(Sh, Eh)
                        CoordTool.SwapValue(Ss, Es)
                        CoordTool.SwapValue(Sw, Ew)
                    End If
                    ' The plan hatch position takes the ordered start node's first two
                    ' coordinates.
                    FileFormat.PilePlanHatch.X = Sh
                    FileFormat.PilePlanHatch.Y = Ss
                    ' After these three lines cui holds Sw, the start's third coordinate after the
                    ' ordering above.
                    If Ew = 0 Then cui = Sw + 1
                    cui = Sw
                    If cui = 0 Then cui = Sw
                    ' A column line shorter than 1e-5 between its start and end points counts as
                    ' degenerate and stops the build.
                    If CoordTool.PointPointDist3D(SinSx, SinSy, SinSz, SinEx, SinEy, SinEz) < 0.00001 Then
                        rti = False
                    Else
                        rti = True
                    End If
                End If
            End If
        End If

        If rti = True Then
            Dim BNodeInt1 As Integer
            Dim BNodeInt2 As Integer
            Dim TNodeInt1 As Integer
            Dim TNodeInt2 As Integer

            ' Derives two bottom and two top node integers from cui, returned by reference.
            Call ResolveNeighborCell(cui, BNodeInt1, BNodeInt2, TNodeInt1, TNodeInt2)

            Dim Btyps As String
            Dim Bkei As String
            Dim BPit As Double
            Dim Tkei As String
            Dim PIT As String
            Dim TekMark As String
            Dim TKeiChk As Double
            Dim Ttyps As String
            Dim Kbn0 As Boolean

            ' Hoop type code: the X count and Y count as two digits each, then the type text with
            ' spaces removed. Example: XNUM 3, YNUM 4 and TYPS "A" give "0304A". Btyps serves the
            ' bottom hoop and Ttyps the top.
            Btyps = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)

            Ttyps = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)

            Bkei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
            Tkei = Ttyps

            ' BPit is the hoop pitch. It drives the HNum spacing counts and, in the single-element
            ' bottom hoop, the first hoop's rise above Hi.
            BPit = JobData.BuildSettings.Rebar.SiguHoop.Pitch
            PIT = ""
            ' SplitNumericSuffix returns the mark part of the size text and places the numeric
            ' part in PIT by reference. A numeric part that reads as zero falls back to 13. Both
            ' hoop blocks below recompute TKeiChk before using it.
            TekMark = Detail3D.SplitNumericSuffix(Bkei, PIT)
            TKeiChk = Val(PIT)
            If TKeiChk = 0 Then
                TKeiChk = 13
            End If

            Dim j5 As Integer

            '足場（アンカー）のセット
            Kbn0 = False
            ' SectionShape 1 turns on Kbn0. At each end, Kbn0 picks the single axis-and-radius
            ' hoop element (the existing comments tie it to a circle) instead of the four-corner
            ' box.
            If _detailStructure.SectionShape = 1 Then
                Kbn0 = True
            End If
            ' Slot 0 of TblAshiba carries Kbn0 as its first value; CDbl(True) is -1 in Visual
            ' Basic and CDbl(False) is 0. Main-bar entries follow from index 1.
            Dim TblAshiba(0) As RebarSegment
            TblAshiba(0) = New RebarSegment(CDbl(Kbn0), 0, 0)

            Dim j02 As Integer
            Dim DanFlag As Integer
            Dim Kei As String

            ' One entry per main bar. Slot 0 exists before the loop, so entry j5 always matches
            ' bar j02.
            For j02 = 1 To _detailStructure.ShukinN
                j5 = UBound(TblAshiba) + 1
                ReDim Preserve TblAshiba(j5)
                Kei = RemoveSpaces(_detailStructure.Shukins(j02).Kei)

                ' Copies the bar's first two main points as start and end, plus its direction and
                ' its original part and rotation values. MainPointNot becomes DanFlag, which
                ' drives the direction fallback below.
                TblAshiba(j5) = New RebarSegment With {
                    .Sx = _detailStructure.Shukins(j02).MainPoints(1).x,
                    .Sy = _detailStructure.Shukins(j02).MainPoints(1).y,
                    .Sz = _detailStructure.Shukins(j02).MainPoints(1).z,
                    .Ex = _detailStructure.Shukins(j02).MainPoints(2).x,
                    .Ey = _detailStructure.Shukins(j02).MainPoints(2).y,
                    .Ez = _detailStructure.Shukins(j02).MainPoints(2).z,
                    .Vx = _detailStructure.Shukins(j02).MainVecX,
                    .Vy = _detailStructure.Shukins(j02).MainVecY,
                    .Vz = _detailStructure.Shukins(j02).MainVecZ,
                    .BUI = _detailStructure.Shukins(j02).MainOrgDataBui,
                    .Rot = _detailStructure.Shukins(j02).MainOrgDataRot,
                    .DanFlag = _detailStructure.Shukins(j02).MainPointNot,
                    .KEI = Kei,
                    .Det3DRec = Det3DRec,
                    .Rec = j02,
                    .ShukinNo = CInt(_detailStructure.Shukins(j02).MainPointFlag)}
                DanFlag = TblAshiba(j5).DanFlag

                ' A direction vector that is zero on all three axes is rebuilt from the frame
                ' axes. DanFlag 1 uses XVec and 2 uses YVec; any other flag leaves the vector
                ' zero.
                If Math.Abs(TblAshiba(j5).Vx) < 0.00001 And
                   Math.Abs(TblAshiba(j5).Vy) < 0.00001 And
                   Math.Abs(TblAshiba(j5).Vz) < 0.00001 Then
                    Dim cu As Double

                    Select Case DanFlag
                        Case 1
                            'フレーム面のＸ方向に対して垂直
                            cu = -(_detailStructure.XVec.X * _detailStructure.StPos.X + _detailStructure.XVec.Y * _detailStructure.StPos.Y + _detailStructure.XVec.Z * _detailStructure.StPos.Z)
                            ' cu makes XVec·p + cu = 0 the plane through StPos with normal XVec.
                            ' The sign of the bar start's PlanePointDist chooses the direction:
                            ' negative gives +XVec and positive gives -XVec. A start on the plane
                            ' gives 0 and keeps the zero vector.
                            Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, cu, TblAshiba(j5).Sx, TblAshiba(j5).Sy, TblAshiba(j5).Sz))
                                Case -1
                                    TblAshiba(j5).Vx = _detailStructure.XVec.X
                                    TblAshiba(j5).Vy = _detailStructure.XVec.Y
                                    TblAshiba(j5).Vz = _detailStructure.XVec.Z
                                Case 1
                                    TblAshiba(j5).Vx = -_detailStructure.XVec.X
                                    TblAshiba(j5).Vy = -_detailStructure.XVec.Y
                                    TblAshiba(j5).Vz = -_detailStructure.XVec.Z
                            End Select
                        Case 2
                            'フレーム面のＹ方向に対して垂直
                            cu = -(_detailStructure.YVec.X * _detailStructure.StPos.X + _detailStructure.YVec.Y * _detailStructure.StPos.Y + _detailStructure.YVec.Z * _detailStructure.StPos.Z)
                            ' Same rule as DanFlag 1, against the plane through StPos with normal
                            ' YVec.
                            Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, cu, TblAshiba(j5).Sx, TblAshiba(j5).Sy, TblAshiba(j5).Sz))
                                Case -1
                                    TblAshiba(j5).Vx = _detailStructure.YVec.X
                                    TblAshiba(j5).Vy = _detailStructure.YVec.Y
                                    TblAshiba(j5).Vz = _detailStructure.YVec.Z
                                Case 1
                                    TblAshiba(j5).Vx = -_detailStructure.YVec.X
                                    TblAshiba(j5).Vy = -_detailStructure.YVec.Y
                                    TblAshiba(j5).Vz = -_detailStructure.YVec.Z
                            End Select
                    End Select
                End If
            Next j02

            ' Bounding box of the column solids. The names are crossed: the Z pair tracks x, the Y
            ' pair tracks y and the X pair tracks z. Starting at MinValue and MaxValue lets the
            ' first point replace them.
            Dim ZPLLen As Double = Double.MinValue
            Dim YPLLen As Double = Double.MinValue
            Dim XPLLen As Double = Double.MinValue
            Dim ZMILen As Double = Double.MaxValue
            Dim YMILen As Double = Double.MaxValue
            Dim XMILen As Double = Double.MaxValue
            Dim j04 As Integer

            For j04 = 1 To SolidNum
                ' A solid with PointNum -1 contributes the column line instead of its points. Its
                ' start only lowers the minimums and its end only raises the maximums.
                If column.Solids(j04).PointNum = -1 Then
                    If ZMILen > SinSx Then ZMILen = SinSx
                    If ZPLLen < SinEx Then ZPLLen = SinEx
                    If YMILen > SinSy Then YMILen = SinSy
                    If YPLLen < SinEy Then YPLLen = SinEy
                    If XMILen > SinSz Then XMILen = SinSz
                    If XPLLen < SinEz Then XPLLen = SinEz
                Else
                    Dim j05 As Integer
                    For j05 = 1 To column.Solids(j04).PointNum
                        If ZMILen > column.Solids(j04).Points(j05).x Then
                            ZMILen = column.Solids(j04).Points(j05).x
                        End If
                        If YMILen > column.Solids(j04).Points(j05).y Then
                            YMILen = column.Solids(j04).Points(j05).y
                        End If
                        If XMILen > column.Solids(j04).Points(j05).z Then
                            XMILen = column.Solids(j04).Points(j05).z
                        End If
                        If ZPLLen < column.Solids(j04).Points(j05).x Then
                            ZPLLen = column.Solids(j04).Points(j05).x
                        End If
                        If YPLLen < column.Solids(j04).Points(j05).y Then
                            YPLLen = column.Solids(j04).Points(j05).y
                        End If
                        If XPLLen < column.Solids(j04).Points(j05).z Then
                            XPLLen = column.Solids(j04).Points(j05).z
                        End If
                    Next j05
                End If
            Next j04

            Dim Pnt As Detail3D.Polygon3DStructure_Dbl

            ' Pnt is the box center handed to FindExtremeConnection. Example: x from 100 to 500
            ' gives Pnt.X 300.
            Pnt.X = (ZPLLen + ZMILen) / 2
            Pnt.Y = (YPLLen + YMILen) / 2
            Pnt.Z = (XPLLen + XMILen) / 2

            Dim zpmax As Double = Double.MinValue
            Dim zpmin As Double = Double.MaxValue

            Dim TopConnect As Integer
            Dim BottomConnect As Integer

            ' FindExtremeConnection fills zpmax and zpmin, plus TopConnect and BottomConnect,
            ' which decide whether the top and bottom blocks below run.
            Call FindExtremeConnection(column, Pnt, zpmax, zpmin, TopConnect, BottomConnect)

            Dim solidMaxZ As Double = Double.MinValue
            Dim solidMinZ As Double = Double.MaxValue

            Dim j16 As Integer

            ' Vertical range of the solids. A PointNum -1 solid uses Points 1 and 2; any other
            ' solid uses Points 1 to 8, so those solids need at least eight points. solidMinZ and
            ' solidMaxZ go only to AddColumnGeometry.
            For j16 = 1 To SolidNum
                If column.Solids(j16).PointNum = -1 Then
                    If solidMaxZ < column.Solids(j16).Points(1).z Then
                        solidMaxZ = column.Solids(j16).Points(1).z
                    End If
                    If solidMinZ > column.Solids(j16).Points(1).z Then
                        solidMinZ = column.Solids(j16).Points(1).z
                    End If
                    If solidMaxZ < column.Solids(j16).Points(2).z Then
                        solidMaxZ = column.Solids(j16).Points(2).z
                    End If
                    If solidMinZ > column.Solids(j16).Points(2).z Then
                        solidMinZ = column.Solids(j16).Points(2).z
                    End If
                Else
                    Dim De As Integer
                    For De = 1 To 8
                        If solidMaxZ < column.Solids(j16).Points(De).z Then
                            solidMaxZ = column.Solids(j16).Points(De).z
                        End If
                        If solidMinZ > column.Solids(j16).Points(De).z Then
                            solidMinZ = column.Solids(j16).Points(De).z
                        End If
                    Next De
                End If
            Next j16

            Dim Cnt As Integer

            Cnt = 0
            ' TblDetCrnSide starts with one placeholder at index 0. Each element appended in this
            ' method raises Cnt and uses ReDim Preserve, so Cnt is the last used index.
            Dim TblDetCrnSide(Cnt) As ColumnElement

            Dim U1 As Double
            Dim V1 As Double
            Dim Hi As Double
            Dim zm As Double
            Dim xm As Double
            Dim ym As Double
            Dim zm1 As Double
            Dim Kaburi1 As Double
            Dim HoopZ As Double

            Dim ZPos0 As Double
            Dim YPos0 As Double
            Dim XPos0 As Double

            Dim RebarVal1 As Double
            Dim RebarVal2 As Double
            Dim RebarVal3 As Double
            Dim RebarVal4 As Double
            Dim RebarVal5 As Double

            Dim w As Double
            Dim Vz As Double
            Dim Vx As Double
            Dim Uz As Double
            Dim Cnt8 As Integer
            Dim MovX As Double
            Dim MovY As Double
            Dim MovZ As Double
            Dim StaX As Double
            Dim StaY As Double
            Dim StaZ As Double
            Dim EndX As Double
            Dim EndY As Double
            Dim EndZ As Double
            Dim NxtX As Double
            Dim NxtY As Double
            Dim NxtZ As Double
            Dim j7 As Integer

            ' Bottom block: runs when FindExtremeConnection reported a bottom connection.
            If BottomConnect <> 0 Then
                ' GetPolygonBounds fills six bounds of the bottom hole polygon. In the bCrn call
                ' below, the first three outputs are the minimum variables and the last three the
                ' maximums, so Hi takes the third minimum, the lower level for the bottom hoop.
                Call GetPolygonBounds(_holeGrid(2, _detailIndex), U1, V1, Hi, zm, xm, ym)
                Dim bzpos As Integer
                ' Looks for a connected polygon with code 2002; a positive index is a match.
                Dim bCrn As Integer = FindConnectedPolygon(2002, column, 2, "")
                If bCrn > 0 Then
                    ' Reuses the bounding-box variables for this polygon's bounds. Pnt was already
                    ' computed, so the overwrite does not change it.
                    Call GetPolygonBounds(bCrn, ZMILen, YMILen, XMILen, ZPLLen, YPLLen, XPLLen)
                    ' The polygon is dropped unless the column start (SinSx, SinSy) lies within
                    ' its first two ranges, with the boundaries counting as inside.
                    If ZMILen > SinSx Or SinSx > ZPLLen Or YMILen > SinSy Or SinSy > YPLLen Then bCrn = 0
                    If bCrn > 0 Then
                        ' The polygon's GUID selects the frame hatch loaded into
                        ' FileFormat.FrameFormHatch, whose bottom cover is read later for HoopZ.
                        ' bzpos then takes the polygon found for code 2052; if any step fails,
                        ' bzpos stays 0.
                        Dim Det As Integer = SetDataClass.SearchFFFhaiIndex(JobData.PolygonArray(bCrn).GUID)
                        If Det > 0 Then
                            FileFormat.FrameFormHatch = SetDataClass.SetFFFhai(JobData.FFhai(Det))
                            Det = SetDataClass.SetFFFstaData(JobData.PolygonArray(bCrn).FgoName)
                            bzpos = FindConnectedPolygon(2052, column, 2, "")
                        End If
                    End If
                End If

                ' Adds the bottom geometry of each main bar. Kind is the size text prefixed with
                ' "D". Of the five material values, only RebarVal2 is used; it goes to
                ' AddColumnGeometry, which receives Cnt and the table.
                For j7 = 1 To _detailStructure.ShukinN
                    Kei = RemoveSpaces(_detailStructure.Shukins(j7).Kei)
                    Dim MatName As String = ""
                    Dim Kind As String = "D" & Kei
                    Call Detail3D.SetRebarMaterialData(cui, StaFile, 0, 0, 1, MatName, RebarVal1, RebarVal2, RebarVal3, RebarVal4, RebarVal5, Kind)

                    Call AddColumnGeometry(column,
                                           j7,
                                           Det3DRec,
                                           bzpos,
                                           bCrn,
                                           0,
                                           solidMinZ,
                                           solidMaxZ,
                                           Hi,
                                           SinSz,
                                           _detailStructure.Shukins(j7).Kei,
                                           RebarVal2,
                                           Cnt,
                                           TblDetCrnSide)
                Next j7

                ' Switches to the bottom hoop: size text from BHOOP, type code Btyps, and TKeiChk
                ' set to ToLargerBarSize of the size's numeric part. Bkei keeps this value into
                ' the top block.
                Bkei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                Tkei = Btyps
                BPit = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                TekMark = Detail3D.SplitNumericSuffix(Bkei, PIT)
                TKeiChk = Detail3D.ToLargerBarSize(Val(PIT))
                ' Single-element hoop: the column line meets the plane z = SinSz (normal 0,0,1,
                ' constant -SinSz). The crossing point lands in ZPos0, YPos0 and XPos0 as x, y and
                ' z.
                If Kbn0 Then
                    '円を指定した場合のフープ生成
                    Call CoordTool.CalcCrossLinePlane(SinEx, SinEy, SinEz, SinSx, SinSy, SinSz, 0, 0, 1, -SinSz, ZPos0, YPos0, XPos0)
                    Cnt = Cnt + 1
                    ReDim Preserve TblDetCrnSide(Cnt)
                    ' CCDanmeFlag 2 marks a bottom hoop (the top block uses 1). PointNum holds the
                    ' negated pitch, which sets this element apart from the box elements, whose
                    ' PointNum is 8.
                    TblDetCrnSide(Cnt) = New ColumnElement With {
                        .CCDanmeFlag = 2,
                        .Kind = 13,
                        .TekMark = TekMark,
                        .PIT = CInt(BPit),
                        .Typ = Tkei,
                        .Thickness = Val(PIT),
                        .PointNum = CInt(-BPit),
                        .Det3DRec = Det3DRec,
                        .ShukinRec = 1,
                        .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag)}

                    ' ReDim gives Points indices 0 to 8; only 1 to 8 are filled.
                    ReDim TblDetCrnSide(Cnt).Points(8)

                    ' Point 1 is the axis point at height Hi + BPit and Point 3 the crossing at
                    ' SinSz. Points 2 and 4 each carry the radius DY / 2 - M in x, and Points 5 to
                    ' 8 stay empty.
                    TblDetCrnSide(Cnt).Points(1) = New CoordTool.Point3D With {.x = ZPos0, .y = YPos0, .z = Hi + BPit}
                    TblDetCrnSide(Cnt).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    TblDetCrnSide(Cnt).Points(3) = New CoordTool.Point3D With {.x = ZPos0, .y = YPos0, .z = XPos0}   '前側へ移動 2002/11/20
                    TblDetCrnSide(Cnt).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    TblDetCrnSide(Cnt).Points(5) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(6) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(7) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(8) = New CoordTool.Point3D()
                    ' HNum is one less than CountSegments of the vertical span and the pitch.
                    ' Example: Hi 0, BPit 100 and a crossing at 1000 give a span of 900.
                    TblDetCrnSide(Cnt).HNum = CountSegments(Math.Abs(TblDetCrnSide(Cnt).Points(1).z - TblDetCrnSide(Cnt).Points(3).z), CInt(BPit)) - 1
                Else
                    ' Box hoop: TblPolygon(1 to 4) holds one corner per quadrant, and
                    ' TblPolygon(0).X is a bit mask of the quadrants found, using bits 1, 2, 4 and
                    ' 8.
                    Dim TblPolygon(4) As Detail3D.Polygon3DStructure_Dbl
                    Dim shukinIndex As Integer

                    For shukinIndex = 1 To _detailStructure.ShukinN
                        ' Only bars whose MainOrgDataBui is not -1 and whose MainPointNot is a
                        ' multiple of 100 take part in the bottom hoop.
                        If _detailStructure.Shukins(shukinIndex).MainOrgDataBui <> -1 And _detailStructure.Shukins(shukinIndex).MainPointNot Mod 100 = 0 Then
                            Kei = RemoveSpaces(_detailStructure.Shukins(shukinIndex).Kei)
                            ' w and Vz are the signed plane values of the bar's first point
                            ' against the planes through the column start with normals XVec and
                            ' YVec. Their signs pick the quadrant.
                            Vx = -(_detailStructure.XVec.X * SinSx + _detailStructure.XVec.Y * SinSy + _detailStructure.XVec.Z * SinSz)

                            w = CoordTool.PlanePointDist(_detailStructure.XVec.X,
                                                         _detailStructure.XVec.Y,
                                                         _detailStructure.XVec.Z,
                                                         Vx,
                                                         _detailStructure.Shukins(shukinIndex).MainPoints(1).x,
                                                         _detailStructure.Shukins(shukinIndex).MainPoints(1).y,
                                                         _detailStructure.Shukins(shukinIndex).MainPoints(1).z)

                            Uz = -(_detailStructure.YVec.X * SinSx + _detailStructure.YVec.Y * SinSy + _detailStructure.YVec.Z * SinSz)

                            Vz = CoordTool.PlanePointDist(_detailStructure.YVec.X,
                                                          _detailStructure.YVec.Y,
                                                          _detailStructure.YVec.Z,
                                                          Uz,
                                                          _detailStructure.Shukins(shukinIndex).MainPoints(1).x,
                                                          _detailStructure.Shukins(shukinIndex).MainPoints(1).y,
                                                          _detailStructure.Shukins(shukinIndex).MainPoints(1).z)

                            Cnt8 = 0

                            ' Quadrant from the two signs: both negative gives 1, w positive with
                            ' Vz negative gives 2, both positive gives 3, and w negative with Vz
                            ' positive gives 4. A zero on either axis leaves Cnt8 at 0.
                            Select Case Math.Sign(w)
                                Case -1
                                    Select Case Math.Sign(Vz)
                                        Case -1
                                            Cnt8 = 1
                                        Case 1
                                            Cnt8 = 4
                                    End Select
                                Case 1
                                    Select Case Math.Sign(Vz)
                                        Case -1
                                            Cnt8 = 2
                                        Case 1
                                            Cnt8 = 3
                                    End Select
                            End Select

                            Select Case Cnt8
                                Case 0
                                    ' A bar on either center plane skips to the next bar and sets
                                    ' no bit.
                                    Continue For
                                Case 1
                                    ' The corner is pushed outward from the bar by half the main
                                    ' bar size plus half the hoop size on both axes. Example: if
                                    ' ToLargerBarSize returns 28 and TKeiChk is 13, each offset is
                                    ' 14 + 6.5 = 20.5, with the signs set by the quadrant.
                                    w = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2)
                                    Vz = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2)
                                    ' CInt then Or sets this quadrant's bit; further bars in the
                                    ' same quadrant set the same bit again.
                                    TblPolygon(0).X = CInt(TblPolygon(0).X) Or 1
                                Case 2
                                    w = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2
                                    Vz = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2)
                                    TblPolygon(0).X = CInt(TblPolygon(0).X) Or 2
                                Case 3
                                    w = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2
                                    Vz = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2
                                    TblPolygon(0).X = CInt(TblPolygon(0).X) Or 4
                                Case 4
                                    w = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2)
                                    Vz = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + TKeiChk / 2
                                    TblPolygon(0).X = CInt(TblPolygon(0).X) Or 8
                            End Select

                            ' Both bar end points move by w along XVec and by Vz along YVec. The
                            ' line through the moved points meets the plane z = SinSz, and that
                            ' crossing is the quadrant's corner. A later bar in the same quadrant
                            ' overwrites the earlier corner.
                            Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(1).x, _detailStructure.Shukins(shukinIndex).MainPoints(1).y, _detailStructure.Shukins(shukinIndex).MainPoints(1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, w, MovX, MovY, MovZ)

                            Call CoordTool.CalcMove3D(MovX, MovY, MovZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, Vz, StaX, StaY, StaZ)

                            Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(2).x, _detailStructure.Shukins(shukinIndex).MainPoints(2).y, _detailStructure.Shukins(shukinIndex).MainPoints(2).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, w, MovX, MovY, MovZ)

                            Call CoordTool.CalcMove3D(MovX, MovY, MovZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, Vz, EndX, EndY, EndZ)

                            Call CoordTool.CalcCrossLinePlane(StaX, StaY, StaZ, EndX, EndY, EndZ, 0, 0, 1, -SinSz, TblPolygon(Cnt8).X, TblPolygon(Cnt8).Y, TblPolygon(Cnt8).Z)
                        End If
                    Next shukinIndex

                    ' The box is built only when all four bits are set (1 + 2 + 4 + 8 = 15); a
                    ' missing quadrant gives no bottom hoop.
                    If CInt(TblPolygon(0).X) = 15 Then
                        HoopZ = Hi
                        ' HoopZ starts at Hi and rises by the frame hatch bottom cover when
                        ' _holeGrid(1, _detailIndex) is non-zero.
                        If _holeGrid(1, _detailIndex) <> 0 Then HoopZ = HoopZ + FileFormat.FrameFormHatch.Cover.Btm
                        ' Only a bottom level below the column start height produces a hoop
                        ' element.
                        If Hi < SinSz Then
                            Cnt = Cnt + 1
                            ReDim Preserve TblDetCrnSide(Cnt)
                            TblDetCrnSide(Cnt) = New ColumnElement With {
                                .CCDanmeFlag = 2,
                                .Kind = 13,
                                .TekMark = TekMark,
                                .PIT = CInt(BPit),
                                .Typ = Tkei,
                                .Thickness = Val(PIT),
                                .PointNum = 8,
                                .Det3DRec = Det3DRec,
                                .ShukinRec = 1,
                                .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag)}
                            ReDim TblDetCrnSide(Cnt).Points(8)
                            ' Points 1 to 4 are the corners at HoopZ and Points 5 to 8 the same
                            ' corners at SinSz, in quadrant order 1 to 4.
                            For j7 = 1 To 4
                                TblDetCrnSide(Cnt).Points(j7 + 0) = New CoordTool.Point3D With {.x = TblPolygon(j7).X, .y = TblPolygon(j7).Y, .z = HoopZ}
                                TblDetCrnSide(Cnt).Points(j7 + 4) = New CoordTool.Point3D With {.x = TblPolygon(j7).X, .y = TblPolygon(j7).Y, .z = SinSz}
                            Next j7
                            ' HNum comes from the span between HoopZ and SinSz. Example: HoopZ 50
                            ' and SinSz 1000 give 950 divided over the pitch.
                            TblDetCrnSide(Cnt).HNum = CountSegments(Math.Abs(TblDetCrnSide(Cnt).Points(1).z - TblDetCrnSide(Cnt).Points(5).z), CInt(BPit)) - 1
                        End If
                    End If

                End If

            End If
            ' Top block: runs when a top connection was reported.
            If TopConnect <> 0 Then
                ' GetPolygonBounds now reads the top hole polygon and overwrites Hi and the other
                ' bounds. ym, from the upper set of outputs, anchors the three levels below.
                Call GetPolygonBounds(_holeGrid(1, _detailIndex), U1, V1, Hi, zm, xm, ym)
                ' Levels below ym: zm1 sits DefaultWidth - 20 below, Kaburi1 DefaultWidth - 10
                ' below, and zm2 DefaultWidth + 10 below. Example: ym 3000 and DefaultWidth 100
                ' give 2920, 2910 and 2890.
                zm1 = ym - DefaultWidth + 20
                Kaburi1 = ym - DefaultWidth + 10
                Dim zm2 As Double = ym - DefaultWidth - 10
                Dim Flag1 As Boolean
                Flag1 = False

                Dim j8 As Integer
                For j8 = 1 To _detailStructure.ShukinN
                    ' Each main bar goes to AddColumnSegments with zm1 and zm2. Bkei here is the
                    ' BHOOP size if the bottom block ran, and the THOOP size otherwise.
                    Call AddColumnSegments(HaiFile, j8, Flag1, 0, 0, zm1, zm2, Bkei, Det3DRec, Cnt, TblDetCrnSide)
                Next j8

                ' Switches to the top hoop: THOOP size, type code Ttyps and a recomputed TKeiChk.
                Bkei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                Tkei = Ttyps
                BPit = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                TekMark = Detail3D.SplitNumericSuffix(Bkei, PIT)
                TKeiChk = Detail3D.ToLargerBarSize(Val(PIT))
                If Kbn0 Then
                    ' With CTopHook non-zero, the hoop's top plane is z = Kaburi1; otherwise it is
                    ' z = Kaburi1 + BPit. Example: Kaburi1 2910 and BPit 100 give 3010 when
                    ' CTopHook is 0.
                    If JobData.BuildSettings.Rebar.CTopHook <> 0 Then
                        '円を指定した場合のフープ生成
                        Call CoordTool.CalcCrossLinePlane(SinEx, SinEy, SinEz, SinSx, SinSy, SinSz, 0, 0, 1, -Kaburi1, ZPos0, YPos0, XPos0)
                    Else
                        '円を指定した場合のフープ生成
                        Call CoordTool.CalcCrossLinePlane(SinEx, SinEy, SinEz, SinSx, SinSy, SinSz, 0, 0, 1, -(Kaburi1 + BPit), ZPos0, YPos0, XPos0)
                    End If
                    Cnt = Cnt + 1
                    ReDim Preserve TblDetCrnSide(Cnt)
                    ' Top single-element hoop, marked by CCDanmeFlag 1 and PointNum -BPit. Points
                    ' 1 and 3 run from the crossing on the top plane to the column end (SinEx,
                    ' SinEy, SinEz). Points 2 and 4 carry the radius DY / 2 - M.
                    TblDetCrnSide(Cnt) = New ColumnElement With {
                        .CCDanmeFlag = 1,
                        .Kind = 13,
                        .TekMark = TekMark,
                        .PIT = CInt(BPit),
                        .Typ = Tkei,
                        .Thickness = Val(PIT),
                        .PointNum = CInt(-BPit),
                        .Det3DRec = Det3DRec,
                        .ShukinRec = 1,
                        .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag)}

                    ReDim TblDetCrnSide(Cnt).Points(8)

                    TblDetCrnSide(Cnt).Points(1) = New CoordTool.Point3D With {.x = ZPos0, .y = YPos0, .z = XPos0}
                    TblDetCrnSide(Cnt).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    TblDetCrnSide(Cnt).Points(3) = New CoordTool.Point3D With {.x = SinEx, .y = SinEy, .z = SinEz}   '前側へ移動 2002/11/20
                    TblDetCrnSide(Cnt).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    TblDetCrnSide(Cnt).Points(5) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(6) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(7) = New CoordTool.Point3D()
                    TblDetCrnSide(Cnt).Points(8) = New CoordTool.Point3D()

                    ' HNum comes from the span between the top-plane crossing and SinEz.
                    TblDetCrnSide(Cnt).HNum = CountSegments(Math.Abs(TblDetCrnSide(Cnt).Points(1).z - TblDetCrnSide(Cnt).Points(3).z), CInt(BPit)) - 1
                Else
                    ' Box hoop at the top: TblPolygon(q, 0) is a segment start and TblPolygon(q,
                    ' 1) its crossing with the top plane. TblPolygon(0, 0).X is the quadrant bit
                    ' mask.
                    Dim TblPolygon(4, 1) As Detail3D.Polygon3DStructure_Dbl
                    Dim shukinIndex As Integer

                    For shukinIndex = 1 To _detailStructure.ShukinN
                        Kei = RemoveSpaces(_detailStructure.Shukins(shukinIndex).Kei)

                        ' Bars whose MainOrgDataBui is not 1 and whose MainPointNot is a multiple
                        ' of 100 take part. Every segment between consecutive main points is
                        ' tested, so a bar needs at least two points to contribute.
                        If _detailStructure.Shukins(shukinIndex).MainOrgDataBui <> 1 And _detailStructure.Shukins(shukinIndex).MainPointNot Mod 100 = 0 Then
                            For j7 = 1 To _detailStructure.Shukins(shukinIndex).MainPointNum - 1
                                Vx = -(_detailStructure.XVec.X * SinSx + _detailStructure.XVec.Y * SinSy + _detailStructure.XVec.Z * SinSz)

                                w = CoordTool.PlanePointDist(_detailStructure.XVec.X,
                                                             _detailStructure.XVec.Y,
                                                             _detailStructure.XVec.Z,
                                                             Vx,
                                                             _detailStructure.Shukins(shukinIndex).MainPoints(j7).x,
                                                             _detailStructure.Shukins(shukinIndex).MainPoints(j7).y,
                                                             _detailStructure.Shukins(shukinIndex).MainPoints(j7).z)

                                Uz = -(_detailStructure.YVec.X * SinSx + _detailStructure.YVec.Y * SinSy + _detailStructure.YVec.Z * SinSz)

                                Vz = CoordTool.PlanePointDist(_detailStructure.YVec.X,
                                                              _detailStructure.YVec.Y,
                                                              _detailStructure.YVec.Z,
                                                              Uz,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).x,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).y,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).z)

                                Cnt8 = 0

                                Select Case Math.Sign(w)
                                    Case -1
                                        Select Case Math.Sign(Vz)
                                            Case -1
                                                Cnt8 = 1
                                            Case 1
                                                Cnt8 = 4
                                        End Select
                                    Case 1
                                        Select Case Math.Sign(Vz)
                                            Case -1
                                                Cnt8 = 2
                                            Case 1
                                                Cnt8 = 3
                                        End Select
                                End Select

                                Select Case Cnt8
                                    Case 0
                                        ' Continue For here continues the inner segment loop. Only
                                        ' this segment is skipped; the rest of the bar is still
                                        ' tested.
                                        Continue For
                                    Case 1
                                        w = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2)
                                        Vz = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2)
                                        TblPolygon(0, 0).X = CInt(TblPolygon(0, 0).X) Or 1
                                    Case 2
                                        w = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2
                                        Vz = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2)
                                        TblPolygon(0, 0).X = CInt(TblPolygon(0, 0).X) Or 2
                                    Case 3
                                        w = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2
                                        Vz = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2
                                        TblPolygon(0, 0).X = CInt(TblPolygon(0, 0).X) Or 4
                                    Case 4
                                        w = -(Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2)
                                        Vz = Detail3D.ToLargerBarSize(Val(Kei)) / 2 + Val(TKeiChk) / 2
                                        TblPolygon(0, 0).X = CInt(TblPolygon(0, 0).X) Or 8
                                End Select

                                Dim orgBui As Integer

                                orgBui = _detailStructure.Shukins(shukinIndex).MainOrgDataBui

                                ' MainOrgDataBui -1 keeps the segment's point order, starting at
                                ' point j7 and heading to j7 + 1. Any other value reverses it,
                                ' starting at j7 + 1. Both points receive the same quadrant
                                ' offsets.
                                If orgBui = -1 Then
                                    Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(j7).x,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).y,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).z,
                                                              0, 0, 0,
                                                              _detailStructure.XVec.X,
                                                              _detailStructure.XVec.Y,
                                                              _detailStructure.XVec.Z,
                                                              w, MovX, MovY, MovZ)

                                    Call CoordTool.CalcMove3D(MovX,
                                                              MovY,
                                                              MovZ,
                                                              0, 0, 0,
                                                              _detailStructure.YVec.X,
                                                              _detailStructure.YVec.Y,
                                                              _detailStructure.YVec.Z,
                                                              Vz, StaX, StaY, StaZ)

                                    Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).x,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).y,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).z,
                                                              0, 0, 0,
                                                              _detailStructure.XVec.X,
                                                              _detailStructure.XVec.Y,
                                                              _detailStructure.XVec.Z,
                                                              w, MovX, MovY, MovZ)

                                    Call CoordTool.CalcMove3D(MovX,
                                                              MovY,
                                                              MovZ,
                                                              0, 0, 0,
                                                              _detailStructure.YVec.X,
                                                              _detailStructure.YVec.Y,
                                                              _detailStructure.YVec.Z,
                                                              Vz, NxtX, NxtY, NxtZ)
                                Else
                                    Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).x,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).y,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7 + 1).z,
                                                              0, 0, 0,
                                                              _detailStructure.XVec.X,
                                                              _detailStructure.XVec.Y,
                                                              _detailStructure.XVec.Z,
                                                              w, MovX, MovY, MovZ)

                                    Call CoordTool.CalcMove3D(MovX,
                                                              MovY,
                                                              MovZ,
                                                              0, 0, 0,
                                                              _detailStructure.YVec.X,
                                                              _detailStructure.YVec.Y,
                                                              _detailStructure.YVec.Z,
                                                              Vz, StaX, StaY, StaZ)

                                    Call CoordTool.CalcMove3D(_detailStructure.Shukins(shukinIndex).MainPoints(j7).x,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).y,
                                                              _detailStructure.Shukins(shukinIndex).MainPoints(j7).z,
                                                              0, 0, 0,
                                                              _detailStructure.XVec.X,
                                                              _detailStructure.XVec.Y,
                                                              _detailStructure.XVec.Z,
                                                              w, MovX, MovY, MovZ)

                                    Call CoordTool.CalcMove3D(MovX,
                                                              MovY,
                                                              MovZ,
                                                              0, 0, 0,
                                                              _detailStructure.YVec.X,
                                                              _detailStructure.YVec.Y,
                                                              _detailStructure.YVec.Z,
                                                              Vz, NxtX, NxtY, NxtZ)
                                End If

                                ' The line from the moved start through the moved next point meets
                                ' the top plane. As in the single-element case, CTopHook chooses z
                                ' = Kaburi1 or z = Kaburi1 + BPit.
                                If JobData.BuildSettings.Rebar.CTopHook <> 0 Then
                                    Call CoordTool.CalcCrossLinePlane(StaX, StaY, StaZ, NxtX, NxtY, NxtZ, 0, 0, 1, -Kaburi1, EndX, EndY, EndZ)
                                Else
                                    Call CoordTool.CalcCrossLinePlane(StaX, StaY, StaZ, NxtX, NxtY, NxtZ, 0, 0, 1, -(Kaburi1 + BPit), EndX, EndY, EndZ)
                                End If

                                ' The start and its crossing are stored per quadrant; a later
                                ' segment or bar in the same quadrant overwrites them.
                                TblPolygon(Cnt8, 0).X = StaX
                                TblPolygon(Cnt8, 0).Y = StaY
                                TblPolygon(Cnt8, 0).Z = StaZ

                                TblPolygon(Cnt8, 1).X = EndX
                                TblPolygon(Cnt8, 1).Y = EndY
                                TblPolygon(Cnt8, 1).Z = EndZ
                            Next j7
                        End If
                    Next shukinIndex

                    ' All four quadrant bits (15) are needed for the top box hoop.
                    If CInt(TblPolygon(0, 0).X) = 15 Then
                        Cnt = Cnt + 1
                        ReDim Preserve TblDetCrnSide(Cnt)
                        TblDetCrnSide(Cnt) = New ColumnElement With {
                            .CCDanmeFlag = 1,
                            .Kind = 13,
                            .TekMark = TekMark,
                            .PIT = CInt(BPit),
                            .Typ = Tkei,
                            .Thickness = Val(PIT),
                            .PointNum = 8,
                            .Det3DRec = Det3DRec,
                            .ShukinRec = 1,
                            .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag)}
                        ReDim TblDetCrnSide(Cnt).Points(8)
                        For j7 = 1 To 4
                            Cnt8 = 0
                            ' Points 1 to 4 are the segment starts and Points 5 to 8 their
                            ' crossings with the top plane, in quadrant order.
                            TblDetCrnSide(Cnt).Points(j7 + 0) = New CoordTool.Point3D With {.x = TblPolygon(j7, Cnt8).X, .y = TblPolygon(j7, Cnt8).Y, .z = TblPolygon(j7, Cnt8).Z}
                            Cnt8 = 1
                            TblDetCrnSide(Cnt).Points(j7 + 4) = New CoordTool.Point3D With {.x = TblPolygon(j7, Cnt8).X, .y = TblPolygon(j7, Cnt8).Y, .z = TblPolygon(j7, Cnt8).Z}
                        Next j7

                        ' HNum comes from the vertical span between the first start and its
                        ' crossing.
                        TblDetCrnSide(Cnt).HNum = CountSegments(Math.Abs(TblDetCrnSide(Cnt).Points(1).z - TblDetCrnSide(Cnt).Points(5).z), CInt(BPit)) - 1

                    End If

                End If

            End If
            ' Writes only when at least one element was appended past the placeholder slot,
            ' passing 4 and a Det of 0 with the table.
            If UBound(TblDetCrnSide) > 0 Then
                Dim Det As Double = 0
                Call WriteDetailRecords(4, TblDetCrnSide, Det)
                ' Resets the table to the single placeholder slot.
                ReDim TblDetCrnSide(0)
            End If

        End If
        ' Every path returns True; rti only decides whether the build ran.
        Return True
    End Function
End Class
End Namespace
