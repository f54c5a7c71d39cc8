' Keeps the shared JobData arrays in step with the job database and derives the column joint table
' from them. GetMateSteel and the two Set...Fks helpers only read shared arrays, while
' DeletePolyAll, GetGIDGUID and GirderBeamSideLeftRight change shared state and then write it
' through a Database set to AutoAccess False, opened, written and closed in that order.
' GirderBeamSideLeftRight and the Set...Fks helpers use the same direction test to decide when a
' member's left and right values are exchanged. ConvertCJTSTA2CJJSTA rebuilds CJJSTA in memory
' from the CCCSTA column states and their matching CJTSTA joint data, and does not touch the
' database.
Option Strict Off
Option Explicit On

Imports GarroLor.FileFormat

Namespace GarroLor
''' <summary>
''' データベース　フォーマットデータ
''' </summary>
Partial Public Class JobData

    ''' <summary>
    ''' Returns the steel name joined to its suffix for the first Kozai entry whose MM equals the
    ''' argument, or an empty string when nothing matches.
    ''' </summary>
    Public Shared Function GetMateSteel(MM As Integer) As String
        Dim steel As String = ""
        ' The search starts at index 1, so Kozai(0) is never matched; if Kozai holds only index 0,
        ' the loop does not run and "" is returned.
        For i As Integer = 1 To UBound(Kozai)
            If Kozai(i).MM = MM Then
                steel = Kozai(i).Kozai & Kozai(i).Suffix
                Exit For
            End If
        Next
        Return steel
    End Function

    ''' <summary>
    ''' Empties both the polygon and detail arrays, in memory and in the job database, leaving each
    ''' with one default element at index 0.
    ''' </summary>
    Public Shared Sub DeletePolyAll(Optional IOjob As String = "")
        ' The arrays are shared, so callers lose their in-memory polygons and details here even
        ' before the database write happens.
        ReDim PolygonArray(0)
        PolygonArray(0) = New Polygon3DArrayxStructure
        ReDim DetailArray(0)
        DetailArray(0) = New Detail3DArrayxStructure
        ' An empty IOjob means the current JobFile is used; the same fallback appears in
        ' GetGIDGUID and GirderBeamSideLeftRight.
        If IOjob = "" Then IOjob = JobFile
        ' AutoAccess is off, so the explicit Open before the writes and Close after them are
        ' required.
        Dim db As New Database(IOjob, "") With {.AutoAccess = False}
        db.Open()
        db.WritePolygon3DArray(PolygonArray)
        ' Detail data is written under key 0 as a single default entry, matching the array reset
        ' above.
        db.WriteDetail3DArray(0, DetailArray)
        db.Close()
    End Sub


    ''' <summary>
    ''' Hands out the next group ID from the counter stored in the job database and a fresh GUID;
    ''' Gid and NewGuid are both outputs.
    ''' </summary>
    Public Shared Sub GetGIDGUID(ByRef Gid As Integer, ByRef NewGuid As String, Optional IOjob As String = "")
        Dim job As String = IOjob
        If job = "" Then job = JobFile
        Dim db As New Database(job, "") With {.AutoAccess = False}

        db.Open()
        ' A nonzero result from ReadHAIGID restarts the counter at 1; otherwise the value read
        ' into GIDMAX is incremented, so a stored 41 yields Gid 42.
        If db.ReadHAIGID(GIDMAX) <> 0 Then
            GIDMAX = 1
        Else
            GIDMAX = GIDMAX + 1
        End If
        Gid = GIDMAX
        ' The new value is written back before Close so that the next call continues from it.
        db.WriteHAIGID(GIDMAX)
        db.Close()

        ' A standard GUID string is 36 characters with four hyphens; removing them leaves 32 hex
        ' digits.
        NewGuid = System.Guid.NewGuid.ToString.Replace("-", "")
    End Sub

    ''' <summary>
    ''' Normalises the side of girder (GGhai) and koban (KOBAhai) members so their left and right
    ''' values follow the member's drawn direction, and saves only the arrays that changed.
    ''' </summary>
    Public Shared Sub GirderBeamSideLeftRight(SetDataVersion As Integer, Optional IOjob As String = "")
        ' nijo is the tolerance, 0.1, used both to ignore members with no side values and to
        ' ignore members that are nearly level in y.
        Dim nijo As Double = 0.1
        Dim gghflg As Boolean = False
        Dim kobflg As Boolean = False
        Dim ggh_sposi As CoordTool.Point2D
        Dim ggh_eposi As CoordTool.Point2D
        Dim kobah_sposi As CoordTool.Point2D
        Dim kobah_eposi As CoordTool.Point2D
        Dim isgx As Integer
        Dim ngx As Double
        Dim ngy As Double
        Dim tmp As Double
        ' Index 0 is not used as a member, so an array with UBound 0 has nothing to check.
        If GGhai Is Nothing = False AndAlso UBound(GGhai) <> 0 Then
            For i As Integer = 1 To UBound(GGhai)
                ' Members whose four side values are all within 0.1 of zero are skipped, because
                ' exchanging them would change nothing.
                If Math.Abs(GGhai(i).Thickness.LW) > nijo Or Math.Abs(GGhai(i).Thickness.RW) > nijo _
                    Or Math.Abs(GGhai(i).Kbr.L) > nijo Or Math.Abs(GGhai(i).Kbr.R) > nijo Then
                    ' Start and end points are the node positions from KeiNode plus the member's
                    ' own offsets at each end.
                    ggh_sposi = New CoordTool.Point2D With {
                        .x = KeiNode(GGhai(i).SNodeID).PosiX + GGhai(i).OffsetRC.SX,
                        .y = KeiNode(GGhai(i).SNodeID).PosiY + GGhai(i).OffsetRC.SY
                    }
                    ggh_eposi = New CoordTool.Point2D With {
                        .x = KeiNode(GGhai(i).ENodeID).PosiX + GGhai(i).OffsetRC.EX,
                        .y = KeiNode(GGhai(i).ENodeID).PosiY + GGhai(i).OffsetRC.EY
                    }
                    ' A member of practically zero length has no direction, so it is left
                    ' untouched.
                    If CoordTool.PointPointDist(ggh_sposi, ggh_eposi) < 0.000001 Then Continue For
                    isgx = 0
                    ' The dominant axis decides the test; when |dx| equals |dy| the y test is
                    ' used. For example, start (0,0) and end (5000,100) is an x member.
                    If Math.Abs(ggh_sposi.x - ggh_eposi.x) > Math.Abs(ggh_sposi.y - ggh_eposi.y) Then
                        isgx = 0
                    Else
                        isgx = 1
                    End If
                    Dim sw As Boolean = False
                    ' An x member is exchanged when it runs toward +x; a y member is exchanged
                    ' when it runs toward -y by more than 0.1. Start (0,0) and end (0,-3000) is
                    ' exchanged; end (0,3000) is not.
                    If isgx = 0 Then
                        '-ｘ方向 
                        If ggh_eposi.x - ggh_sposi.x > 0.0 Then
                            sw = True
                        End If
                    Else
                        '-ｙ方向 
                        If Math.Abs(ggh_sposi.y - ggh_eposi.y) > nijo Then
                            If ggh_eposi.y - ggh_sposi.y < 0.0 Then
                                sw = True
                            End If
                        End If
                    End If
                    ' Both the thickness pair and the Kbr pair are exchanged together so the two
                    ' sides stay consistent; ngx and tmp hold the old left values during the
                    ' exchange.
                    If sw Then
                        '左右を入れ替える
                        ngx = GGhai(i).Thickness.LW
                        ngy = GGhai(i).Thickness.RW
                        tmp = GGhai(i).Kbr.L
                        GGhai(i).Thickness.LW = ngy
                        GGhai(i).Thickness.RW = ngx
                        GGhai(i).Kbr.L = GGhai(i).Kbr.R
                        GGhai(i).Kbr.R = tmp
                        gghflg = True	'更新
                    End If
                End If
            Next i
        End If

        ' Same rule as the girder loop, applied to KOBAhai using its Fks pair in place of
        ' Thickness.
        If KOBAhai Is Nothing = False AndAlso UBound(KOBAhai) <> 0 Then
            For i As Integer = 1 To UBound(KOBAhai)
                If Math.Abs(KOBAhai(i).Fks.LW) > nijo Or Math.Abs(KOBAhai(i).Fks.RW) > nijo _
                    Or Math.Abs(KOBAhai(i).Kbr.L) > nijo Or Math.Abs(KOBAhai(i).Kbr.R) > nijo Then
                    kobah_sposi = New CoordTool.Point2D With {
                        .x = KeiNode(KOBAhai(i).SNodeID).PosiX + KOBAhai(i).OffsetRC.SX,
                        .y = KeiNode(KOBAhai(i).SNodeID).PosiY + KOBAhai(i).OffsetRC.SY
                    }
                    kobah_eposi = New CoordTool.Point2D With {
                        .x = KeiNode(KOBAhai(i).ENodeID).PosiX + KOBAhai(i).OffsetRC.EX,
                        .y = KeiNode(KOBAhai(i).ENodeID).PosiY + KOBAhai(i).OffsetRC.EY
                    }
                    ' As above, a zero-length koban member is skipped.
                    If CoordTool.PointPointDist(kobah_sposi, kobah_eposi) < 0.000001 Then Continue For
                    isgx = 0
                    If Math.Abs(kobah_sposi.x - kobah_eposi.x) > Math.Abs(kobah_sposi.y - kobah_eposi.y) Then
                        isgx = 0
                    Else
                        isgx = 1
                    End If
                    Dim sw As Boolean = False
                    If isgx = 0 Then
                        '-ｘ方向 
                        If kobah_eposi.x - kobah_sposi.x > 0.0 Then
                            sw = True
                        End If
                    Else
                        '-ｙ方向 
                        If Math.Abs(kobah_sposi.y - kobah_eposi.y) > nijo Then
                            If kobah_eposi.y - kobah_sposi.y < 0.0 Then
                                sw = True
                            End If
                        End If
                    End If
                    ' Exchanging sets kobflg so that KOBAhai is written out below.
                    If sw Then
                        '左右を入れ替える
                        ngx = KOBAhai(i).Fks.LW
                        ngy = KOBAhai(i).Fks.RW
                        tmp = KOBAhai(i).Kbr.L
                        KOBAhai(i).Fks.LW = ngy
                        KOBAhai(i).Fks.RW = ngx
                        KOBAhai(i).Kbr.L = KOBAhai(i).Kbr.R
                        KOBAhai(i).Kbr.R = tmp
                        kobflg = True	'更新
                    End If
                End If
            Next i
        End If

        ' The database is opened only when at least one member was exchanged, and each array is
        ' written only if it changed.
        If gghflg = True Or kobflg = True Then
            Dim job_db As String = IOjob
            If job_db = "" Then job_db = JobFile
            Dim db As New Database(job_db, "") With {.AutoAccess = False}
            db.Open()
            If gghflg = True Then
                db.WriteGGGHAI(GGhai, False)
            End If
            If kobflg = True Then
                db.WriteKOBTHAI(KOBAhai)
            End If
            db.Close()
            ' AutoAccess is turned back on after Close, before the object is dropped.
            db.AutoAccess = True
            db = Nothing
        End If
    End Sub

    '開発者チェック
    Public Shared Sub SetGGHFks(ByRef LW As Double, ByRef RW As Double)
        ' Returns the current GirderGroupHatch side thicknesses, exchanged only when the
        ' development flag is on and the member direction meets the same rule as
        ' GirderBeamSideLeftRight.
        LW = GirderGroupHatch.Thickness.LW
        RW = GirderGroupHatch.Thickness.RW
        ' There is no zero-length guard here; a zero-length member falls into the y test, fails
        ' the 0.1 check and is not exchanged.
        If DevelopmentFlag.GirderBeamSideLeftRight = True Then
            Dim nijo As Double = 0.1
            Dim ggh_sposi As New CoordTool.Point2D With {
                .x = KeiNode(GirderGroupHatch.SNodeID).PosiX + GirderGroupHatch.OffsetRC.SX,
                .y = KeiNode(GirderGroupHatch.SNodeID).PosiY + GirderGroupHatch.OffsetRC.SY
            }
            Dim ggh_eposi As New CoordTool.Point2D With {
                .x = KeiNode(GirderGroupHatch.ENodeID).PosiX + GirderGroupHatch.OffsetRC.EX,
                .y = KeiNode(GirderGroupHatch.ENodeID).PosiY + GirderGroupHatch.OffsetRC.EY
            }
            Dim isgx As Integer = 0
            If Math.Abs(ggh_sposi.x - ggh_eposi.x) > Math.Abs(ggh_sposi.y - ggh_eposi.y) Then
                isgx = 0
            Else
                isgx = 1
            End If
            Dim sw As Boolean = False
            If isgx = 0 Then
                '-ｘ方向 
                If ggh_eposi.x - ggh_sposi.x > 0.0 Then
                    sw = True
                End If
            Else
                '-ｙ方向 
                If Math.Abs(ggh_sposi.y - ggh_eposi.y) > nijo Then
                    If ggh_eposi.y - ggh_sposi.y < 0.0 Then
                        sw = True
                    End If
                End If
            End If
            ' Only the output values are exchanged; GirderGroupHatch itself is left as it was.
            If sw Then
                LW = GirderGroupHatch.Thickness.RW
                RW = GirderGroupHatch.Thickness.LW
            End If
        End If
    End Sub

    '開発者チェック
    Public Shared Sub SetKOBAHFks(ByRef LW As Double, ByRef RW As Double)
        ' Koban counterpart of SetGGHFks, reading KobanHatch.Fks; KobanHatch is not modified.
        LW = KobanHatch.Fks.LW
        RW = KobanHatch.Fks.RW

        ' The direction test is identical to the one in the KOBAhai loop of
        ' GirderBeamSideLeftRight.
        If DevelopmentFlag.GirderBeamSideLeftRight = True Then
            Dim nijo As Double = 0.1
            Dim kobah_sposi As New CoordTool.Point2D With {
                .x = KeiNode(KobanHatch.SNodeID).PosiX + KobanHatch.OffsetRC.SX,
                .y = KeiNode(KobanHatch.SNodeID).PosiY + KobanHatch.OffsetRC.SY
            }
            Dim kobah_eposi As New CoordTool.Point2D With {
                .x = KeiNode(KobanHatch.ENodeID).PosiX + KobanHatch.OffsetRC.EX,
                .y = KeiNode(KobanHatch.ENodeID).PosiY + KobanHatch.OffsetRC.EY
            }
            Dim isgx As Integer = 0
            If Math.Abs(kobah_sposi.x - kobah_eposi.x) > Math.Abs(kobah_sposi.y - kobah_eposi.y) Then
                isgx = 0
            Else
                isgx = 1
            End If
            Dim sw As Boolean = False
            If isgx = 0 Then
                '-ｘ方向 
                If kobah_eposi.x - kobah_sposi.x > 0.0 Then
                    sw = True
                End If
            Else
                '-ｙ方向 
                If Math.Abs(kobah_sposi.y - kobah_eposi.y) > nijo Then
                    If kobah_eposi.y - kobah_sposi.y < 0.0 Then
                        sw = True
                    End If
                End If
            End If
            If sw Then
                LW = KobanHatch.Fks.RW
                RW = KobanHatch.Fks.LW
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds CJJSTA from scratch, one entry per qualifying column state. The first
    ''' CJTSTA entry with a matching Fugo is used.
    ''' </summary>
    Public Shared Sub ConvertCJTSTA2CJJSTA()
        ' CJJSTA is reset to index 0 only, so if CJTSTA has no entries past index 0 the result is
        ' an empty table.
        ReDim CJJSTA(0)

        Dim jj As Integer = 0
        If UBound(CJTSTA) > 0 Then
            For f As Integer = 1 To UBound(CCCSTA)
                ' Column states are skipped when ST is 1, when they have no joint Fugo, or when
                ' TPat is "B" or "P"; only those remaining produce an entry.
                If CCCSTA(f).ST = 1 Then Continue For
                If CCCSTA(f).JCFugo = "" Then Continue For
                If CCCSTA(f).TPat = "B" OrElse CCCSTA(f).TPat = "P" Then Continue For
                ' chgx is reset for each column state and set only once a matching joint is found.
                Dim chgx As Boolean = False
                For i As Integer = 1 To UBound(CJTSTA)
                    If CJTSTA(i).Fugo = CCCSTA(f).JCFugo Then

                        ' A "T" column whose X shape is BT or CT, or an "H" column with any Y
                        ' shape, takes its joint data the other way round: the CJTSTA Y data feeds
                        ' the X joint and the X data feeds the Y joint.
                        If CCCSTA(f).TPat = "T" Then
                            If CCCSTA(f).TXShape.KEI = "BT" Or CCCSTA(f).TXShape.KEI = "CT" Then
                                chgx = True
                            End If
                        ElseIf CCCSTA(f).TPat = "H" Then
                            If CCCSTA(f).TYShape.KEI <> "" Then
                                chgx = True
                            End If
                        End If

                        ' The entry takes its Fugo, pattern and both shapes from the column state;
                        ' XJOIN and YJOIN are filled below only for shapes whose KEI is not empty.
                        Dim cjj As New CJJSTAxStructure With {
                            .Fugo = CCCSTA(f).Fugo,
                            .PAT = CCCSTA(f).TPat,
                            .XShape = New CJJSTAxStructure.ShapexStructure With {
                                .KEI = CCCSTA(f).TXShape.KEI, .HH = CCCSTA(f).TXShape.HH, .BB = CCCSTA(f).TXShape.BB, .RR = CCCSTA(f).TXShape.RR,
                                .TF = CCCSTA(f).TXShape.TF, .TW = CCCSTA(f).TXShape.TW, .MM = CCCSTA(f).TXShape.MM
                            },
                            .YShape = New CJJSTAxStructure.ShapexStructure With {
                            .KEI = CCCSTA(f).TYShape.KEI, .HH = CCCSTA(f).TYShape.HH, .BB = CCCSTA(f).TYShape.BB, .RR = CCCSTA(f).TYShape.RR,
                                .TF = CCCSTA(f).TYShape.TF, .TW = CCCSTA(f).TYShape.TW, .MM = CCCSTA(f).TYShape.MM
                            }
                        }

                        ' Copies are taken so the edits below never reach CJTSTA.
                        Dim fx As CJTSTAxStructure.FlangexStructure = CJTSTA(i).XFlange.Clone
                        Dim fy As CJTSTAxStructure.FlangexStructure = CJTSTA(i).YFlange.Clone
                        Dim wx As CJTSTAxStructure.WebH3xStructure = CJTSTA(i).XWebH3.Clone
                        Dim wx4 As CJTSTAxStructure.WebH4xStructure = CJTSTA(i).XWebH4.Clone
                        Dim wy As CJTSTAxStructure.WebH3xStructure = CJTSTA(i).YWebH3.Clone
                        Dim wy4 As CJTSTAxStructure.WebH4xStructure = CJTSTA(i).YWebH4.Clone

                        ' The exchanged set is cloned again from CJTSTA, so the copies taken above
                        ' are replaced rather than edited.
                        If chgx = True Then
                            fx = CJTSTA(i).YFlange.Clone
                            fy = CJTSTA(i).XFlange.Clone
                            wx = CJTSTA(i).YWebH3.Clone
                            wx4 = CJTSTA(i).YWebH4.Clone
                            wy = CJTSTA(i).XWebH3.Clone
                            wy4 = CJTSTA(i).XWebH4.Clone
                        End If

                        ' The X joint is built only when an X shape exists; otherwise XJOIN keeps
                        ' its default.
                        If CCCSTA(f).TXShape.KEI <> "" Then
                            Dim kei As String = CCCSTA(f).TXShape.KEI
                            ' The H-family shape codes are all treated as "H" for the edge spacing
                            ' formulas; any other code is used as given.
                            Select Case CCCSTA(f).TXShape.KEI
                                Case "H", "BH", "HY", "SH"
                                    kei = "H"
                            End Select

                            ' ColumnCoreSettings is set to this column state right before
                            ' GetJointPlateDimensions, so the assignment has to stay ahead of that
                            ' call.
                            ColumnCoreSettings = CCCSTA(f).Clone

                            Dim hgx As Double = 0.0
                            Dim hgy As Double = 0.0
                            ' For the X side, the first two arguments are read back afterwards as
                            ' the plate depths dh3 and dh4; the Y side below uses the last two.
                            GetJointPlateDimensions(hgx, hgy, 0.0, 0.0)

                            Dim dh3 As Double = hgx
                            Dim dh4 As Double = hgy
                            ' The X side uses the X-shape flange thickness and the Y-shape web
                            ' thickness.
                            Dim tf As Double = CCCSTA(f).TXShape.TF
                            Dim tw As Double = CCCSTA(f).TYShape.TW

                            ' Flange bolt count is mf times nf, and FlaPES is the rest of half the
                            ' plate length. Example: OutsideLength 500, e1 40, nf 3, pitch 60
                            ' gives 250 - 40 - 2*60 = 90.
                            cjj.XJOIN = New CJJSTAxStructure.JOINxStructure With {
                                .FBN = RoundToGrid(fx.mf * fx.nf, 0), .FBKEI = CJTSTA(i).BoltKEI, .FT1 = fx.OutsideThickness, .FT2 = fx.InsideThickness,
                                .FlaPN = RoundToGrid(fx.nf - 1, 0), .FlaPP = fx.pitch, .FlaPE = fx.e1, .FlaPES = RoundToGrid(fx.OutsideLength / 2.0 - fx.e1 - (fx.nf - 1) * fx.pitch, 0),
                                .FlaGP = fx.g2, .FlaGE = 0.0, .FlaGES = RoundToGrid(fx.g1 / 2.0, 0), .FNN = 0, .FlaGN = 0, .FlaBH = fx.KubiL
                            }

                            ' A zigzag layout takes the fixed values 9 and 1; otherwise half of mf
                            ' gives FNN and one less gives FlaGN, so mf 4 gives FNN 2 and FlaGN 1.
                            If fx.isZigzag = 1 Then
                                cjj.XJOIN.FNN = 9
                                cjj.XJOIN.FlaGN = 1
                            Else
                                cjj.XJOIN.FNN = RoundToGrid(fx.mf / 2.0, 0)
                                cjj.XJOIN.FlaGN = RoundToGrid(Val(cjj.XJOIN.FNN) - 1.0, 0)
                            End If
                            ' FlaGE is what remains of half the free width after the gauge lines.
                            ' Example: OutsideWidth 300, g1 120, FlaGN 1, g2 60 gives 90 - 60 =
                            ' 30.
                            cjj.XJOIN.FlaGE = RoundToGrid((fx.OutsideWidth - fx.g1) / 2.0 - cjj.XJOIN.FlaGN * fx.g2, 0)

                            ' When KubiL is 30 or less, the flange value is replaced by
                            ' GetBoltEdgeDistance for the full grip, e.g. flange 16 plus plates 12
                            ' and 12 gives a grip of 40.
                            If fx.KubiL <= 30.0 Then
                                Dim grip As Double = CCCSTA(f).TXShape.TF + fx.OutsideThickness + fx.InsideThickness
                                Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                cjj.XJOIN.FlaBH = bh
                            End If

                            ' An mw of at least 1 marks an H3 web plate; the row count minus 1
                            ' gives the gauge count, and the bolt count is mw times
                            ' BoltColumnCount.
                            If wx.mw >= 1 Then
                                cjj.XJOIN.W1N = wx.BoltColumnCount
                                cjj.XJOIN.W1H3 = dh3
                                cjj.XJOIN.W1BN = RoundToGrid(wx.mw * wx.BoltColumnCount, 0)
                                cjj.XJOIN.W1BKei = CJTSTA(i).BoltKEI
                                cjj.XJOIN.W1P3 = wx.pC
                                cjj.XJOIN.W1T3 = wx.PlateThickness
                                cjj.XJOIN.Web1GN = wx.mw - 1
                                cjj.XJOIN.Web1GP = wx.pC
                                cjj.XJOIN.Web1GE = wx.EdgeDistance
                                cjj.XJOIN.Web1BH = wx.KubiL

                                Dim edgeSpacing As Double = 0.0
                                ' edgeSpacing is the distance from the plate edge line to the bolts. It
                                ' depends on whether both plate depths exist. Example (H, both
                                ' present): dh3 500, plate width 300, tf 16, tw 10, edge 40 gives
                                ' (500 - 300 - 16 - 5) / 2 + 40 + 16 = 145.5.
                                If kei = "H" Then
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh3 - wx.PlateWidth - tf - tw / 2.0) / 2.0 + wx.EdgeDistance + tf
                                    Else
                                        ' With only one plate depth, the H case subtracts two
                                        ' flange thicknesses: dh3 500, width 300, tf 16, edge 40
                                        ' gives (500 - 300 - 32)/2 + 40 + 16 = 140.
                                        edgeSpacing = (dh3 - wx.PlateWidth - 2.0 * tf) / 2.0 + wx.EdgeDistance + tf
                                    End If
                                Else
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh3 - wx.PlateWidth - tf - tw / 2.0) / 2.0 + wx.EdgeDistance + tf
                                    Else
                                        ' The non-H single-depth case subtracts tf once, so the
                                        ' same numbers give (500 - 300 - 16)/2 + 56 = 148.
                                        edgeSpacing = (dh3 - wx.PlateWidth - tf) / 2.0 + wx.EdgeDistance + tf
                                    End If
                                End If
                                cjj.XJOIN.Web1GES = RoundToGrid(edgeSpacing, 1)	'作図はこれを使用
                                ' When BoltColumnCount is 0, Web1PN and Web1PP keep their
                                ' defaults, and Web1PES below then uses those defaults.
                                If wx.BoltColumnCount >= 1 Then
                                    cjj.XJOIN.Web1PN = wx.BoltColumnCount - 1
                                    cjj.XJOIN.Web1PP = wx.pL
                                End If
                                cjj.XJOIN.Web1PE = wx.EdgeDistance
                                ' Example: PlateLength 400, EdgeDistance 40, three bolt columns
                                ' (Web1PN 2) at pL 60 gives 200 - 40 - 120 = 40.
                                cjj.XJOIN.Web1PES = RoundToGrid(wx.PlateLength / 2.0 - wx.EdgeDistance - Val(cjj.XJOIN.Web1PN) * cjj.XJOIN.Web1PP, 0)
                                ' The web grip is the column web plus two splice plates, one on
                                ' each side.
                                If wx.KubiL <= 30.0 Then
                                    Dim grip As Double = CCCSTA(f).TXShape.TW + cjj.XJOIN.W1T3 * 2.0
                                    Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                    cjj.XJOIN.Web1BH = bh
                                End If
                            End If
                            ' The H4 web plate follows the H3 layout, using dh4 in place of dh3
                            ' and the W2 and Web2 fields.
                            If wx4.mw >= 1 Then
                                cjj.XJOIN.W2N = wx4.BoltColumnCount
                                cjj.XJOIN.W2H4 = dh4
                                cjj.XJOIN.W2BN = RoundToGrid(wx4.mw * wx4.BoltColumnCount, 0)
                                cjj.XJOIN.W2BKei = CJTSTA(i).BoltKEI
                                cjj.XJOIN.W2P4 = wx4.pC
                                cjj.XJOIN.W2T4 = wx4.PlateThickness
                                cjj.XJOIN.Web2GN = wx4.mw - 1
                                cjj.XJOIN.Web2GP = wx4.pC
                                cjj.XJOIN.Web2GE = wx4.EdgeDistance
                                cjj.XJOIN.Web2BH = wx4.KubiL

                                Dim edgeSpacing As Double = 0.0
                                If kei = "H" Then
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh4 - wx4.PlateWidth - tf - tw / 2.0) / 2.0 + wx4.EdgeDistance + tf
                                    Else
                                        edgeSpacing = (dh4 - wx4.PlateWidth - 2.0 * tf) / 2.0 + wx4.EdgeDistance + tf
                                    End If
                                Else
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh4 - wx4.PlateWidth - tw / 2.0) / 2.0 + wx4.EdgeDistance
                                    Else
                                        edgeSpacing = (dh4 - wx4.PlateWidth - tf) / 2.0 + wx4.EdgeDistance + tf
                                    End If
                                End If
                                cjj.XJOIN.Web2GES = RoundToGrid(edgeSpacing, 1)	'作図はこれを使用
                                If wx4.BoltColumnCount >= 1 Then
                                    cjj.XJOIN.Web2PN = wx4.BoltColumnCount - 1
                                    cjj.XJOIN.Web2PP = wx4.pL
                                End If
                                cjj.XJOIN.Web2PE = wx4.EdgeDistance
                                cjj.XJOIN.Web2PES = RoundToGrid(wx4.PlateLength / 2.0 - wx4.EdgeDistance - Val(cjj.XJOIN.Web2PN) * cjj.XJOIN.Web2PP, 0)
                                If wx4.KubiL <= 30.0 Then
                                    Dim grip As Double = CCCSTA(f).TXShape.TW + cjj.XJOIN.W2T4 * 2.0
                                    Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                    cjj.XJOIN.Web2BH = bh
                                End If
                            Else
                                cjj.XJOIN.W2H4 = dh4
                            End If
                        End If

                        ' The Y joint mirrors the X joint, using the Y shape and the possibly
                        ' exchanged fy, wy and wy4.
                        If CCCSTA(f).TYShape.KEI <> "" Then
                            Dim kei As String = CCCSTA(f).TYShape.KEI
                            Select Case CCCSTA(f).TYShape.KEI
                                Case "H", "BH", "HY", "SH"
                                    kei = "H"
                            End Select

                            ColumnCoreSettings = CCCSTA(f)

                            Dim hx As Double = 0.0
                            Dim hy As Double = 0.0
                            ' Here the last two arguments are read back as the Y-side plate
                            ' depths.
                            GetJointPlateDimensions(0.0, 0.0, hx, hy)

                            Dim dh3 As Double = hx
                            Dim dh4 As Double = hy
                            ' The Y side uses the Y-shape flange thickness and the X-shape web
                            ' thickness, the reverse of the X side.
                            Dim tf As Double = CCCSTA(f).TYShape.TF
                            Dim tw As Double = CCCSTA(f).TXShape.TW

                            cjj.YJOIN = New CJJSTAxStructure.JOINxStructure With {
                                .FBN = RoundToGrid(fy.mf * fy.nf, 0), .FBKEI = CJTSTA(i).BoltKEI, .FT1 = fy.OutsideThickness, .FT2 = fy.InsideThickness,
                                .FlaPN = RoundToGrid(fy.nf - 1, 0), .FlaPP = fy.pitch, .FlaPE = fy.e1, .FlaPES = RoundToGrid(fy.OutsideLength / 2.0 - fy.e1 - (fy.nf - 1) * fy.pitch, 0),
                                .FlaGP = fy.g2, .FlaGE = 0.0, .FlaGES = RoundToGrid(fy.g1 / 2.0, 0), .FNN = 0, .FlaGN = 0, .FlaBH = fy.KubiL
                            }

                            ' Same zigzag rule as on the X side.
                            If fy.isZigzag = 1 Then
                                cjj.YJOIN.FNN = 9
                                cjj.YJOIN.FlaGN = 1
                            Else
                                cjj.YJOIN.FNN = RoundToGrid(fy.mf / 2.0, 0)
                                cjj.YJOIN.FlaGN = RoundToGrid(Val(cjj.YJOIN.FNN) - 1.0, 0)
                            End If
                            cjj.YJOIN.FlaGE = (fy.OutsideWidth - fy.g1) / 2.0 - cjj.YJOIN.FlaGN * Val(fy.g2)

                            ' The flange grip uses the Y-shape flange thickness plus both splice
                            ' plates.
                            If fy.KubiL <= 30.0 Then
                                Dim grip As Double = CCCSTA(f).TYShape.TF + fy.OutsideThickness + fy.InsideThickness
                                Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                cjj.YJOIN.FlaBH = bh
                            End If

                            ' Same web layout as the X side's H3 plate, filled from wy and dh3.
                            If wy.mw >= 1 Then
                                cjj.YJOIN.W1N = wy.BoltColumnCount
                                cjj.YJOIN.W1H3 = dh3
                                cjj.YJOIN.W1BN = RoundToGrid(wy.mw * wy.BoltColumnCount, 0)
                                cjj.YJOIN.W1BKei = CJTSTA(i).BoltKEI
                                cjj.YJOIN.W1P3 = wy.pC
                                cjj.YJOIN.W1T3 = wy.PlateThickness
                                cjj.YJOIN.Web1GN = wy.mw - 1
                                cjj.YJOIN.Web1GP = wy.pC
                                cjj.YJOIN.Web1GE = wy.EdgeDistance
                                cjj.YJOIN.Web1BH = wy.KubiL

                                Dim edgeSpacing As Double = 0.0
                                If kei = "H" Then
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh3 - wy.PlateWidth - tf - tw / 2.0) / 2.0 + wy.EdgeDistance + tf
                                    Else
                                        edgeSpacing = (dh3 - wy.PlateWidth - 2.0 * tf) / 2.0 + wy.EdgeDistance + tf
                                    End If
                                Else
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh3 - wy.PlateWidth - tf - tw / 2.0) / 2.0 + wy.EdgeDistance + tf
                                    Else
                                        edgeSpacing = (dh3 - wy.PlateWidth - tf) / 2.0 + wy.EdgeDistance + tf
                                    End If
                                End If
                                cjj.YJOIN.Web1GES = RoundToGrid(edgeSpacing, 1)	'作図はこれを使用

                                If wy.BoltColumnCount >= 1 Then
                                    cjj.YJOIN.Web1PN = wy.BoltColumnCount - 1
                                    cjj.YJOIN.Web1PP = wy.pL
                                End If
                                cjj.YJOIN.Web1PE = wy.EdgeDistance
                                cjj.YJOIN.Web1PES = RoundToGrid(wy.PlateLength / 2.0 - wy.EdgeDistance - Val(cjj.YJOIN.Web1PN) * cjj.YJOIN.Web1PP, 0)
                                If wy.KubiL <= 30.0 Then
                                    Dim grip As Double = CCCSTA(f).TXShape.TW + cjj.YJOIN.W1T3 * 2.0
                                    Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                    cjj.YJOIN.Web1BH = bh
                                End If
                            End If
                            ' Same as the X side's H4 plate, filled from wy4 and dh4.
                            If wy4.mw >= 1 Then
                                cjj.YJOIN.W2N = wy4.BoltColumnCount
                                cjj.YJOIN.W2H4 = dh4
                                cjj.YJOIN.W2BN = RoundToGrid(wy4.mw * wy4.BoltColumnCount, 0)
                                cjj.YJOIN.W2BKei = CJTSTA(i).BoltKEI
                                cjj.YJOIN.W2P4 = wy4.pC
                                cjj.YJOIN.W2T4 = wy4.PlateThickness
                                cjj.YJOIN.Web2GN = wy4.mw - 1
                                cjj.YJOIN.Web2GP = wy4.pC
                                cjj.YJOIN.Web2GE = wy4.EdgeDistance
                                cjj.YJOIN.Web2BH = wy4.KubiL

                                Dim edgeSpacing As Double = 0.0
                                If kei = "H" Then
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh4 - wy4.PlateWidth - tf - tw / 2.0) / 2.0 + wy4.EdgeDistance + tf
                                    Else
                                        edgeSpacing = (dh4 - wy4.PlateWidth - 2.0 * tf) / 2.0 + wy4.EdgeDistance + tf
                                    End If
                                Else
                                    If dh3 > 0.0 And dh4 > 0.0 Then
                                        edgeSpacing = (dh4 - wy4.PlateWidth - tw / 2.0) / 2.0 + wy4.EdgeDistance
                                    Else
                                        edgeSpacing = (dh4 - wy4.PlateWidth - tf) / 2.0 + wy4.EdgeDistance + tf
                                    End If
                                End If
                                cjj.YJOIN.Web2GES = RoundToGrid(edgeSpacing, 1)	'作図はこれを使用

                                If wy4.BoltColumnCount >= 1 Then
                                    cjj.YJOIN.Web2PN = wy4.BoltColumnCount - 1
                                    cjj.YJOIN.Web2PP = wy4.pL
                                End If
                                cjj.YJOIN.Web2PE = wy4.EdgeDistance
                                cjj.YJOIN.Web2PES = RoundToGrid(wy4.PlateLength / 2.0 - wy4.EdgeDistance - Val(cjj.YJOIN.Web2PN) * cjj.YJOIN.Web2PP, 0)
                                If wy4.KubiL <= 30.0 Then
                                    Dim grip As Double = CCCSTA(f).TXShape.TW + cjj.YJOIN.W2T4 * 2.0
                                    Dim bh As Double = GetBoltEdgeDistance(CJTSTA(i).BoltMate, CJTSTA(i).BoltKEI, grip)
                                    cjj.YJOIN.Web2BH = bh
                                End If
                            Else
                                cjj.YJOIN.W2H4 = dh4
                            End If
                        End If
                        ' CJJSTA grows by one for each qualifying column state, so jj is always
                        ' its upper bound and index 0 stays unused.
                        jj = jj + 1
                        ReDim Preserve CJJSTA(jj)
                        ' A clone is stored, so later changes to cjj do not reach the table; Exit
                        ' For then stops at the first matching CJTSTA entry.
                        CJJSTA(jj) = cjj.Clone
                        Exit For
                    End If
                Next i
            Next f
        End If

    End Sub

End Class

End Namespace
