' Loads a structural job database into the shared fields of JobData, which every method here
' writes in place rather than returning. ReadAllJobData opens the job file once and reads
' everything. It reads the grid and span records first, because later reads are sized from Nspx,
' Nspy and Nspz. It then reads member standards, placements, bolts and 3D settings, and seeds
' missing control tables from the table database or built-in defaults, writing them back into the
' job. ReadSpan, ReadKeiAll, ReadBuzaiSTA and ReadBuzaiHAI each reload only a subset of the same
' fields, so they depend on whatever earlier calls left in the fields they do not touch.
Namespace GarroLor
Partial Public Class JobData
    ''' <summary>
    ''' The three Arrange parameters only take effect together. ArrangeFrameNo defaults to Nothing,
    ''' which is 0 for an Integer, so leaving it out turns the arrange filter off. Return codes from
    ''' the individual reads are stored in ret but never change the result.
    ''' </summary>
    Public Shared Function ReadAllJobData(Optional ByVal IOjob As String = "", _
                                          Optional ByVal ArrangeFrame As String = "", _
                                          Optional ByVal ArrangeFrameNo As Integer = Nothing, _
                                          Optional ByVal ArrangeLook As Integer = -1) As Boolean
        Dim rBool As Boolean = False
        Dim db As Database
        Dim ret As Integer
        Dim job As String = IOjob

        ' An empty path means the job currently set in BasicTool.JobFile.
        If job = "" Then job = BasicTool.JobFile
        db = New Database(job, "")
        ' AutoAccess is switched off before the explicit Open and switched back on after Close.
        ' All reads in between run against the one Database opened here.
        db.AutoAccess = False

        ' All three conditions must hold. For example, ("X", 3, 0) sets the filter, while ("X", 0,
        ' 0) or ("X", 3, -1) leaves every placement unfiltered.
        If ArrangeFrame <> "" And ArrangeFrameNo > 0 And ArrangeLook >= 0 Then
            db.ArrangeFlag = True
            db.ArrangeFrame = ArrangeFrame
            db.ArrangeFrameNo = ArrangeFrameNo
            db.ArrangeLook = ArrangeLook
        End If

        db.Open()

        ' The counts are reset and an empty KEI002 record is created so that a failed KEI001 read
        ' leaves the counts at zero. In that case later sized reads get 1, 1, 1, not stale values.
        Nspx = 0
        Nspy = 0
        Nspz = 0
        KeiRecord002Value = New FileFormat.KEI002xStructure(Nspx, Nspy, Nspz)

        ' JTBOLTx is a local buffer reused by the three joint-bolt reads below; only its element 1
        ' is kept each time.
        Dim JTBOLTx(0) As FileFormat.JTBOLTxStructure
        ' PolygonArray and DetailArray are reset to a single element 0 holding a fresh structure
        ' before they are read again.
        ReDim PolygonArray(0)
        PolygonArray(0) = New FileFormat.Polygon3DArrayxStructure

        ReDim DetailArray(0)
        DetailArray(0) = New FileFormat.Detail3DArrayxStructure

        ret = db.ReadJobInfo(JobInfo)
        ret = db.ReadMENUONOFF("入力", MenuOnOffInput, "")
        ret = db.ReadMENUONOFF("作図", MenuOnOffDraw, "")
        ret = db.ReadMENUONOFF("数量", MenuOnOffEstm, "")

        ' A return of 0 means success. Nspz is the sum of the three floor counts; for example,
        ' Zkai1=1, Zkai2=5 and Zkai3=2 give Nspz=8.
        ret = db.ReadKEI001(KeiRecord001Value)
        If ret = 0 Then
            Nspx = KeiRecord001Value.Xspan
            Nspy = KeiRecord001Value.Yspan
            Nspz = KeiRecord001Value.Zkai1 + KeiRecord001Value.Zkai2 + KeiRecord001Value.Zkai3

            KijyunKAI = KeiRecord001Value.KKAI
            KijyunGL = KeiRecord001Value.GL
            NearDist = KeiRecord001Value.NearL

            ' KEI002 is rebuilt with the real counts before ReadKEI002, so its span arrays have
            ' room for indices 1 to N in each direction.
            KeiRecord002Value = New FileFormat.KEI002xStructure(Nspx, Nspy, Nspz)
        End If

        ret = db.ReadKEI002(KeiRecord002Value)
        ' The span arrays use 1-based indices with slot 0 unused, so ReDim to the count gives
        ' exactly N usable entries. If ReadKEI002 fails, SpanTX, SpanTY and SpanTZ keep whatever
        ' they held before.
        If ret = 0 Then
            ReDim SpanTX(Nspx)
            ReDim SpanTY(Nspy)
            ReDim SpanTZ(Nspz)

            Dim i As Integer
            For i = 1 To Nspx
                SpanTX(i) = KeiRecord002Value.Xspan(i)
            Next
            For i = 1 To Nspy
                SpanTY(i) = KeiRecord002Value.Yspan(i)
            Next
            For i = 1 To Nspz
                SpanTZ(i) = KeiRecord002Value.Zspan(i)
            Next
        End If

        ret = db.ReadKEI401(KeiRecords401)
        ret = db.ReadKEI402(KeiRecords402, "")

        ' Each size is one more than the span count; for example, 4 X spans give 5. JikuHide is
        ' read with the same sizes.
        ret = db.ReadDWTNAME(Nspx + 1, Nspy + 1, Nspz + 1, JikuName)
        ret = db.ReadDWTHIDE(Nspx + 1, Nspy + 1, Nspz + 1, JikuHide)

        ret = db.ReadKEI301(DummyFloor)

        ret = db.ReadKEITORI(KeiTori)
        ret = db.ReadKEINODE(KeiNode, "")

        ret = db.ReadVerticalPlane(VerticalPlane, "")
        ret = db.ReadHorizontalPlane(HorizontalPlane, "")
        ret = db.ReadKTSPTL(KeiToolLine)
        ret = db.ReadKEIENKO(KeiEnko)

        ret = db.ReadBLDSTD(BuildSettings)
        ret = db.ReadMATESTD(MateFcStd)
        ret = db.ReadMATEZS(MateFcZs, MateFcZsBase)
        ret = db.ReadMATETKSTD(DiaNumber, MateRebarStd)
        ' DiaNumber is filled by ReadMATETKSTD on the previous line and is an input here, so these
        ' two reads must stay in this order. Nspz + 1 follows the same sizing as the axis reads.
        ret = db.ReadMATETKZS(DiaNumber, Nspz + 1, MateRebarZs, MateRebarZsBase)

        ret = db.ReadHIGHBAR(HighBar)
        ret = db.ReadBARJOINT(BarJoint)
        ret = db.ReadGBTMANC(GBtmAnc)
        ret = db.ReadKOZAI(Kozai)
        ret = db.ReadDEFKEY(DefKeyFugo)

        ret = db.ReadFFFSTA(FFFSTA)
        ret = db.ReadKUISTA(KUISTA)
        ret = db.ReadFCCSTA(FCCSTA, "SELECT * FROM FCCSTA")
        ret = db.ReadCCCSTA(CCCSTA, "SELECT * FROM CCCSTA")
        ret = db.ReadPPPSTA(PPPSTA, "SELECT * FROM PPPSTA")
        ret = db.ReadNNNSTA(NNNSTA)
        ret = db.ReadBPLSTA(BPLSTA)
        ret = db.ReadCBPSTA(CBPSTA)
        ' The same GGGSTA query is read four times. The first argument, 1 to 4, selects which rows
        ' go into each of the four arrays; the BBBSTA reads below work the same way.
        ret = db.ReadGGGSTA(1, GGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(2, CGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(3, FGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(4, CFGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadBBBSTA(1, BBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(2, CBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(3, FBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(4, CFBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadSBBSGSTA(1, SBBSGSTA)
        ret = db.ReadSBBSGSTA(2, SCBSGSTA)
        ret = db.ReadBRACSTA(BRACSTA)
        ret = db.ReadWWWSTA(1, WWWSTA)
        ret = db.ReadWWWSTA(2, OWWSTA)
        ret = db.ReadSSSSTA(SSSSTA)
        ret = db.ReadVOIDSTA(VOIDSTA)

        ' KABEGSTA is only loaded when this development flag is on; otherwise the field keeps its
        ' previous value.
        If BasicTool.DevelopmentFlag.ArrangeKabegumi Then
            ret = db.ReadKABEGSTA(KABEGSTA, "Select * FROM KABEGSTA")
        End If

        ret = db.ReadCJTSTA(CJTSTA)
        ret = db.ReadGJTSTA(GJTSTA)

        ret = db.ReadBSIGSTA(BSIGSTA)

        ' GIDMAX is read before the placement tables.
        ret = db.ReadHAIGID(GIDMAX)

        ret = db.ReadFFFHAI(FFhai, "SELECT * FROM FFFHAI")
        ret = db.ReadNNNHAI(NNhai, "SELECT * FROM NNNHAI")
        ret = db.ReadFCCHAI(FChai, "SELECT * FROM FCCHAI")
        ret = db.ReadCCCHAI(CChai, "SELECT * FROM CCCHAI")
        ret = db.ReadPPTHAI(PPhai, "SELECT * FROM PPTHAI")
        ret = db.ReadGGGHAI(GGhai, "SELECT * FROM GGGHAI")
        ret = db.ReadWWWHAI(WWhai, "SELECT * FROM WWWHAI")
        ret = db.ReadXWWHAI(XWhai, "Select * FROM XWWHAI")
        ret = db.ReadBRATHAI(BRAThai, "Select * FROM BRATHAI")
        ret = db.ReadKOBTHAI(KOBAhai, "Select * FROM KOBTHAI")
        ret = db.ReadSLBTHAI(SLABhai, "Select * FROM SLBTHAI")
        ret = db.ReadSUNHAI(SUNhai)
        ret = db.ReadSPTHAI(SPThai)

        ret = db.ReadSCCSIGP(SCSIGP)
        ret = db.ReadSCCSIGD(SCSIGD)
        ret = db.ReadCCCHP(CCCHP)

        ' Only the first record of each bolt kind, C, G or V, is kept. If the read fails or
        ' returns no rows, JTBoltSC, JTBoltSG or JointBoltVbra keeps its previous value.
        ret = db.ReadJTBOLT(JTBOLTx, "C")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JTBoltSC = JTBOLTx(1)
        End If

        ret = db.ReadJTBOLT(JTBOLTx, "G")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JTBoltSG = JTBOLTx(1)
        End If

        ret = db.ReadJTBOLT(JTBOLTx, "V")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JointBoltVbra = JTBOLTx(1)
        End If

        ret = db.ReadCJJPLAN(CJJPlan)
        ret = db.ReadCJJSTA(CJJSTA)

        ret = db.ReadGJJPLAN(GJJPlan)
        ret = db.ReadGJJSTA(GJJSTA)

        ret = db.ReadKOBOLTST(KoBolt)

        ret = db.ReadPolygon3DArray(PolygonArray)
        ret = db.ReadDetail3DArray(0, DetailArray)

        ret = db.ReadVIEW3D(View3DSetting)
        ret = db.ReadEDIT3D(Edit3DSetting)
        ret = db.ReadRefZumen(RefZumen, "Select * FROM REFCTRL")

        ret = db.ReadRefViewJikuEdit(RefViewJikuEdit, "Select * FROM REFVIEWJIKUEDIT")
        ret = db.ReadRefViewArrange(RefViewArrange, "Select * FROM REFVIEWARRANGE")

        ret = db.ReadHISTORYINFO(HistoryInfo, "")

        ' Each girder placement's rebar settings (Nige at both ends, top Yocho, anchor minimum
        ' length and Hara) are overwritten with the building-wide girder settings. BuildSettings
        ' must therefore already be read. A Nothing array or one with only slot 0 is skipped, and
        ' slot 0 is never touched.
        If GGhai IsNot Nothing AndAlso UBound(GGhai) <> 0 Then
            For i As Integer = 1 To UBound(GGhai)
                GGhai(i).Rebar.NigeS.U1 = BuildSettings.GirderRebar.Nige.U1
                GGhai(i).Rebar.NigeS.U2 = BuildSettings.GirderRebar.Nige.U2
                GGhai(i).Rebar.NigeS.U3 = BuildSettings.GirderRebar.Nige.U3
                GGhai(i).Rebar.NigeS.D1 = BuildSettings.GirderRebar.Nige.D1
                GGhai(i).Rebar.NigeS.D2 = BuildSettings.GirderRebar.Nige.D2
                GGhai(i).Rebar.NigeS.D3 = BuildSettings.GirderRebar.Nige.D3

                GGhai(i).Rebar.NigeE.U1 = BuildSettings.GirderRebar.Nige.U1
                GGhai(i).Rebar.NigeE.U2 = BuildSettings.GirderRebar.Nige.U2
                GGhai(i).Rebar.NigeE.U3 = BuildSettings.GirderRebar.Nige.U3
                GGhai(i).Rebar.NigeE.D1 = BuildSettings.GirderRebar.Nige.D1
                GGhai(i).Rebar.NigeE.D2 = BuildSettings.GirderRebar.Nige.D2
                GGhai(i).Rebar.NigeE.D3 = BuildSettings.GirderRebar.Nige.D3

                GGhai(i).Rebar.TopYocho.Tanbu = BuildSettings.GirderRebar.TopYocho.Tanbu
                GGhai(i).Rebar.TopYocho.Chuou = BuildSettings.GirderRebar.TopYocho.Chuou

                GGhai(i).Rebar.AnchorMinLength = BuildSettings.GirderRebar.AnchorMinLength

                GGhai(i).Rebar.Hara.Yocho = BuildSettings.GirderRebar.Hara.Yocho
                GGhai(i).Rebar.Hara.MinKEI = BuildSettings.GirderRebar.Hara.MinKEI
                GGhai(i).Rebar.Hara.Teichaku = BuildSettings.GirderRebar.Hara.Teichaku
            Next
        End If
        ' The same overwrite for KOBAhai uses BuildSettings.BeamRebar instead of GirderRebar.
        ' ReadBuzaiHAI does not repeat either overwrite.
        If KOBAhai IsNot Nothing AndAlso UBound(KOBAhai) <> 0 Then
            For i As Integer = 1 To UBound(KOBAhai)
                KOBAhai(i).Rebar.NigeS.U1 = BuildSettings.BeamRebar.Nige.U1
                KOBAhai(i).Rebar.NigeS.U2 = BuildSettings.BeamRebar.Nige.U2
                KOBAhai(i).Rebar.NigeS.U3 = BuildSettings.BeamRebar.Nige.U3
                KOBAhai(i).Rebar.NigeS.D1 = BuildSettings.BeamRebar.Nige.D1
                KOBAhai(i).Rebar.NigeS.D2 = BuildSettings.BeamRebar.Nige.D2
                KOBAhai(i).Rebar.NigeS.D3 = BuildSettings.BeamRebar.Nige.D3

                KOBAhai(i).Rebar.NigeE.U1 = BuildSettings.BeamRebar.Nige.U1
                KOBAhai(i).Rebar.NigeE.U2 = BuildSettings.BeamRebar.Nige.U2
                KOBAhai(i).Rebar.NigeE.U3 = BuildSettings.BeamRebar.Nige.U3
                KOBAhai(i).Rebar.NigeE.D1 = BuildSettings.BeamRebar.Nige.D1
                KOBAhai(i).Rebar.NigeE.D2 = BuildSettings.BeamRebar.Nige.D2
                KOBAhai(i).Rebar.NigeE.D3 = BuildSettings.BeamRebar.Nige.D3

                KOBAhai(i).Rebar.TopYocho.Tanbu = BuildSettings.BeamRebar.TopYocho.Tanbu
                KOBAhai(i).Rebar.TopYocho.Chuou = BuildSettings.BeamRebar.TopYocho.Chuou

                KOBAhai(i).Rebar.AnchorMinLength = BuildSettings.BeamRebar.AnchorMinLength

                KOBAhai(i).Rebar.Hara.Yocho = BuildSettings.BeamRebar.Hara.Yocho
                KOBAhai(i).Rebar.Hara.MinKEI = BuildSettings.BeamRebar.Hara.MinKEI
                KOBAhai(i).Rebar.Hara.Teichaku = BuildSettings.BeamRebar.Hara.Teichaku
            Next
        End If

        'AllJobデータから品質管理コントロールを読み込む
        Dim mtFCCtlx(0) As FileFormat.MateFcCtrlxStructure
        ' If the job has no Fc control rows (UBound 0), they are copied from the table database
        ' and written into the job. BasicTool.InitDone marks that the job was seeded.
        ret = db.ReadMateFcAll(mtFCCtlx)
        If UBound(mtFCCtlx) = 0 Then
            'テーブルデータベースから読み込む
            Dim tbl As New Database(BasicTool.TableFile, "")
            ret = tbl.ReadTblMateFcAll(mtFCCtlx)
            If ret = 0 And UBound(mtFCCtlx) > 0 Then
                ret = db.WriteMateFcAll(mtFCCtlx)
                BasicTool.InitDone = True
            End If
        End If

        ' This is the same job-first, table-fallback seeding as above, for the Tk control rows.
        Dim mtTKCtlx(0) As FileFormat.MateTkCtrlxStructure
        ret = db.ReadMateTkAll(mtTKCtlx)
        If UBound(mtTKCtlx) = 0 Then
            'テーブルデータベースから読み込む
            Dim tbl As New Database(BasicTool.TableFile, "")
            ret = tbl.ReadTblMateTkAll(mtTKCtlx)
            If ret = 0 And UBound(mtTKCtlx) > 0 Then
                ret = db.WriteMateTkAll(mtTKCtlx)
                BasicTool.InitDone = True
            End If
        End If

        '要素数量表のコントロールデータ　VERSION=1でバージョンアップ
        Dim etCTLX(0) As FileFormat.EstTmarkCtrlxStructure
        ' Records whose TableVersion is below 1 are upgraded to version 1. The loop stops at the
        ' first record already at version 1 or above, so later records are not inspected.
        ret = db.ReadEstTmarkAll(etCTLX, False)
        If ret = 0 And UBound(etCTLX) > 0 Then
            Dim bSave As Boolean
            For i As Integer = 1 To UBound(etCTLX)
                If etCTLX(i).TableVersion < 1 Then
                    etCTLX(i).TableVersion = 1
                    bSave = True
                    For j As Integer = 1 To UBound(etCTLX(i).Diameter)
                        ' Only diameters drawn at 1.2 or larger are checked. Any circle whose
                        ' doubled radius exceeds 1.19 sets CornerRemove; for example, Radius 0.6
                        ' gives 1.2 and sets it, while 0.59 gives 1.18 and does not. The scan
                        ' stops at the first such circle.
                        If etCTLX(i).Diameter(j).DrawSize >= 1.2 Then
                            For k As Integer = 1 To UBound(etCTLX(i).Diameter(j).Circle)
                                If etCTLX(i).Diameter(j).Circle(k).Radius * 2 > 1.19 Then
                                    etCTLX(i).Diameter(j).CornerRemove = 1
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                Else
                    Exit For
                End If
            Next
            ' The table is written back only when at least one record was upgraded.
            If bSave Then
                ret = db.WriteEstTmarkAll(etCTLX, False)
            End If
        End If

        '丸鋼柱ROLC構造の読み込み
        Dim rolc(0) As FileFormat.RolCCtrlxStructure
        ' There are three sources in turn: the job itself, then the table database, then
        ' DefaultDataSet. ret is forced to 0 after the defaults so that they are still written
        ' into the job even if the table read failed.
        ret = db.ReadRolCCtrl(rolc, False)
        If UBound(rolc) = 0 Then
            Dim tbl As New Database(BasicTool.TableFile, "")
            ret = tbl.ReadRolCCtrl(rolc, True)
            If UBound(rolc) = 0 Then
                rolc = DefaultDataSet.SetDefaultRolC()
                ret = 0
            End If
            If ret = 0 And UBound(rolc) > 0 Then
                ret = db.WriteRolCCtrl(rolc, False)
                BasicTool.InitDone = True
            End If
        End If

        ' The RolL controls are seeded with the same three-step fallback as RolC above.
        Dim rolL(0) As FileFormat.RolLCtrlxStructure
        ret = db.ReadRolLCtrl(rolL, False)
        If UBound(rolL) = 0 Then
            Dim tbl As New Database(BasicTool.TableFile, "")
            ret = tbl.ReadRolLCtrl(rolL, True)
            If UBound(rolL) = 0 Then
                rolL = DefaultDataSet.SetDefaultRolL()
                ret = 0
            End If
            If ret = 0 And UBound(rolL) > 0 Then
                ret = db.WriteRolLCtrl(rolL, False)
                BasicTool.InitDone = True
            End If
        End If

        ' Jobs with DataVersion 3 or lower get freshly initialised colours written into view sets
        ' 0, 1 and 2. This uses ColorTool.Init(False), which differs from the Init(True) call
        ' after the database is closed.
        If JobInfo.DataVersion <= 3 Then
            ColorTool.Init(False)
            db.WriteViewSet(0, ColorTool.AllViewArr)    '配筋以外の色
            db.WriteViewSet(1, ColorTool.AllView3D)     '３D設定の色
            db.WriteViewSet(2, ColorTool.AllViewDraw)   '平面設定の色
            BasicTool.InitDone = True
        End If

        ' Live-load standards and placements are only read when the secondary-member calculation
        ' flag is on.
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag Then
            ret = db.ReadLiveLoadSTA(LiveLoadSTA)
            ret = db.ReadLiveLoadHAI(LiveLoadHai, "Select * FROM LiveLoadHAI")
        End If

        ' rBool is set unconditionally, so the function returns True whenever it completes without
        ' an exception.
        rBool = True

        db.Close()
        db.AutoAccess = True
        db = Nothing

        '固定文字列変数に値をセット
        CadLineName.Initialize()
        ColorTool.Init(True)

        Return rBool
    End Function

    ''' <summary>
    ''' Reloads only the grid counts, spans, axis names, KeiTori and KeiNode. No Open, Close or
    ''' AutoAccess call is made here, and JikuHide is not reread.
    ''' </summary>
    Public Shared Sub ReadSpan(Optional ByVal IOjob As String = "")
        Dim db As Database
        Dim job As String = IOjob
        If job = "" Then job = BasicTool.JobFile
        db = New Database(job, "")

        db.ReadKEI001(KeiRecord001Value)

        ' Unlike ReadAllJobData, the counts are taken from KeiRecord001Value even when ReadKEI001
        ' fails, so a failed read leaves whatever that record already held.
        Nspx = KeiRecord001Value.Xspan
        Nspy = KeiRecord001Value.Yspan
        Nspz = KeiRecord001Value.Zkai1 + KeiRecord001Value.Zkai2 + KeiRecord001Value.Zkai3

        KijyunKAI = KeiRecord001Value.KKAI
        KijyunGL = KeiRecord001Value.GL
        NearDist = KeiRecord001Value.NearL

        KeiRecord002Value = New FileFormat.KEI002xStructure(Nspx, Nspy, Nspz)

        ' SpanTX, SpanTY and SpanTZ are only resized and refilled when KEI002 reads successfully.
        If db.ReadKEI002(KeiRecord002Value) = 0 Then
            ReDim SpanTX(Nspx)
            ReDim SpanTY(Nspy)
            ReDim SpanTZ(Nspz)

            Dim i As Integer
            For i = 1 To Nspx
                SpanTX(i) = KeiRecord002Value.Xspan(i)
            Next
            For i = 1 To Nspy
                SpanTY(i) = KeiRecord002Value.Yspan(i)
            Next
            For i = 1 To Nspz
                SpanTZ(i) = KeiRecord002Value.Zspan(i)
            Next
        End If

        db.ReadDWTNAME(Nspx + 1, Nspy + 1, Nspz + 1, JikuName)
        db.ReadKEITORI(KeiTori)
        db.ReadKEINODE(KeiNode, "")
        db = Nothing
    End Sub

    ''' <summary>
    ''' Reads the job info, menu switches, grid records, planes and reference views that
    ''' ReadAllJobData reads, without member standards, placements or colour setup. Like the others,
    ''' it returns True whenever it completes.
    ''' </summary>
    Public Shared Function ReadKeiAll(Optional ByVal IOjob As String = "") As Boolean
        Dim rBool As Boolean = False
        Dim db As Database
        Dim ret As Integer
        Dim job As String = IOjob

        If job = "" Then job = BasicTool.JobFile
        db = New Database(job, "")
        db.AutoAccess = False
        db.Open()

        ' As in ReadAllJobData, the counts start at zero so a failed KEI001 read yields zero-sized
        ' span data.
        Nspx = 0
        Nspy = 0
        Nspz = 0
        KeiRecord002Value = New FileFormat.KEI002xStructure(Nspx, Nspy, Nspz)

        ret = db.ReadJobInfo(JobInfo)

        ret = db.ReadMENUONOFF("入力", MenuOnOffInput, "")
        ret = db.ReadMENUONOFF("作図", MenuOnOffDraw, "")
        ret = db.ReadMENUONOFF("数量", MenuOnOffEstm, "")

        ret = db.ReadKEI001(KeiRecord001Value)
        If ret = 0 Then
            Nspx = KeiRecord001Value.Xspan
            Nspy = KeiRecord001Value.Yspan
            Nspz = KeiRecord001Value.Zkai1 + KeiRecord001Value.Zkai2 + KeiRecord001Value.Zkai3

            KijyunKAI = KeiRecord001Value.KKAI
            KijyunGL = KeiRecord001Value.GL
            NearDist = KeiRecord001Value.NearL

            KeiRecord002Value = New FileFormat.KEI002xStructure(Nspx, Nspy, Nspz)
        End If

        ret = db.ReadKEI002(KeiRecord002Value)
        If ret = 0 Then
            ReDim SpanTX(Nspx)
            ReDim SpanTY(Nspy)
            ReDim SpanTZ(Nspz)

            Dim i As Integer
            For i = 1 To Nspx
                SpanTX(i) = KeiRecord002Value.Xspan(i)
            Next
            For i = 1 To Nspy
                SpanTY(i) = KeiRecord002Value.Yspan(i)
            Next
            For i = 1 To Nspz
                SpanTZ(i) = KeiRecord002Value.Zspan(i)
            Next
        End If

        ret = db.ReadKEI401(KeiRecords401)
        ret = db.ReadKEI402(KeiRecords402, "")

        ' Axis names are sized from the counts just read. Unlike ReadAllJobData, JikuHide is not
        ' reloaded here.
        ret = db.ReadDWTNAME(Nspx + 1, Nspy + 1, Nspz + 1, JikuName)
        ret = db.ReadKEI301(DummyFloor)

        ret = db.ReadKEITORI(KeiTori)
        ret = db.ReadKEINODE(KeiNode, "")
        ret = db.ReadVerticalPlane(VerticalPlane, "")
        ret = db.ReadHorizontalPlane(HorizontalPlane, "")
        ret = db.ReadKTSPTL(KeiToolLine)
        ret = db.ReadKEIENKO(KeiEnko)

        ret = db.ReadRefZumen(RefZumen, "Select * FROM REFCTRL")
        ret = db.ReadRefViewJikuEdit(RefViewJikuEdit, "Select * FROM REFVIEWJIKUEDIT")
        ret = db.ReadRefViewArrange(RefViewArrange, "Select * FROM REFVIEWARRANGE")

        rBool = True

        db.Close()
        db.AutoAccess = True
        db = Nothing

        Return rBool
    End Function

    ''' <summary>
    ''' Rereads only the member standard tables into the shared fields, leaving placements and grid
    ''' data untouched.
    ''' </summary>
    Public Shared Function ReadBuzaiSTA(Optional ByVal IOjob As String = "") As Boolean
        Dim rBool As Boolean = False
        Dim db As Database
        Dim ret As Integer
        Dim job As String = IOjob

        If job = "" Then job = BasicTool.JobFile
        db = New Database(job, "")
        db.AutoAccess = False
        db.Open()

        ret = db.ReadBLDSTD(BuildSettings)

        ret = db.ReadMATESTD(MateFcStd)
        ret = db.ReadMATEZS(MateFcZs, MateFcZsBase)
        ret = db.ReadMATETKSTD(DiaNumber, MateRebarStd)
        ' Nspz is not refreshed by this method. The floor count comes from the last span read by
        ' ReadAllJobData, ReadSpan or ReadKeiAll, so one of those must run first.
        ret = db.ReadMATETKZS(DiaNumber, Nspz + 1, MateRebarZs, MateRebarZsBase)

        ret = db.ReadHIGHBAR(HighBar)
        ret = db.ReadBARJOINT(BarJoint)
        ret = db.ReadGBTMANC(GBtmAnc)
        ret = db.ReadKOZAI(Kozai)
        ret = db.ReadDEFKEY(DefKeyFugo)

        ret = db.ReadFFFSTA(FFFSTA)
        ret = db.ReadKUISTA(KUISTA)
        ret = db.ReadFCCSTA(FCCSTA, "SELECT * FROM FCCSTA")
        ret = db.ReadCCCSTA(CCCSTA, "SELECT * FROM CCCSTA")
        ret = db.ReadPPPSTA(PPPSTA, "SELECT * FROM PPPSTA")
        ret = db.ReadNNNSTA(NNNSTA)
        ret = db.ReadBPLSTA(BPLSTA)
        ret = db.ReadCBPSTA(CBPSTA)
        ret = db.ReadGGGSTA(1, GGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(2, CGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(3, FGGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadGGGSTA(4, CFGSTA, "SELECT * FROM GGGSTA")
        ret = db.ReadBBBSTA(1, BBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(2, CBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(3, FBBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadBBBSTA(4, CFBSTA, "SELECT * FROM BBBSTA")
        ret = db.ReadSBBSGSTA(1, SBBSGSTA)
        ret = db.ReadSBBSGSTA(2, SCBSGSTA)
        ret = db.ReadBRACSTA(BRACSTA)
        ret = db.ReadWWWSTA(1, WWWSTA)
        ret = db.ReadWWWSTA(2, OWWSTA)
        ret = db.ReadSSSSTA(SSSSTA)
        ret = db.ReadVOIDSTA(VOIDSTA)

        ' Only LiveLoadSTA is read under this flag; the live-load placements are left to
        ' ReadBuzaiHAI.
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag Then
            ret = db.ReadLiveLoadSTA(LiveLoadSTA)
        End If
        rBool = True

        db.Close()
        db.AutoAccess = True
        db = Nothing

        Return rBool
    End Function
    ''' <summary>
    ''' Job毎の配置情報を読み込む
    ''' </summary>
    ''' <param name="IOjob">読み込み対象ジョブファイル(通常無記載)</param>
    ''' <returns>常にTrue</returns>
    Public Shared Function ReadBuzaiHAI(Optional ByVal IOjob As String = "", _
                                        Optional ByVal ArrangeFrame As String = "", _
                                        Optional ByVal ArrangeFrameNo As Integer = Nothing, _
                                        Optional ByVal ArrangeLook As Integer = -1) As Boolean

        ' Reloads placements, joint bolts, joint plans, 3D arrays, view and edit settings, and
        ' history, but not the standards or grid data they depend on.
        Dim rBool As Boolean = False
        Dim db As Database
        Dim ret As Integer
        Dim job As String = IOjob

        If job = "" Then job = BasicTool.JobFile
        db = New Database(job, "")
        db.AutoAccess = False


        ' The same all-three rule as ReadAllJobData applies: the arrange filter is set only for a
        ' non-empty frame, a frame number above 0 and a look value of 0 or more.
        If ArrangeFrame <> "" And ArrangeFrameNo > 0 And ArrangeLook >= 0 Then
            db.ArrangeFlag = True
            db.ArrangeFrame = ArrangeFrame
            db.ArrangeFrameNo = ArrangeFrameNo
            db.ArrangeLook = ArrangeLook
        End If

        db.Open()

        Dim JTBOLTx(0) As FileFormat.JTBOLTxStructure

        ReDim PolygonArray(0)
        PolygonArray(0) = New FileFormat.Polygon3DArrayxStructure

        ReDim DetailArray(0)
        DetailArray(0) = New FileFormat.Detail3DArrayxStructure

        ret = db.ReadHAIGID(GIDMAX)
        ret = db.ReadFFFHAI(FFhai, "SELECT * FROM FFFHAI")
        ret = db.ReadNNNHAI(NNhai, "SELECT * FROM NNNHAI")
        ret = db.ReadFCCHAI(FChai, "SELECT * FROM FCCHAI")
        ret = db.ReadCCCHAI(CChai, "SELECT * FROM CCCHAI")
        ret = db.ReadPPTHAI(PPhai, "SELECT * FROM PPTHAI")
        ' The girder and beam placements keep the rebar values stored in the job. The
        ' BuildSettings overwrite done in ReadAllJobData is not applied here.
        ret = db.ReadGGGHAI(GGhai, "SELECT * FROM GGGHAI")
        ret = db.ReadWWWHAI(WWhai, "SELECT * FROM WWWHAI")
        ret = db.ReadXWWHAI(XWhai, "Select * FROM XWWHAI")
        ret = db.ReadBRATHAI(BRAThai, "Select * FROM BRATHAI")
        ret = db.ReadKOBTHAI(KOBAhai, "Select * FROM KOBTHAI")
        ret = db.ReadSLBTHAI(SLABhai, "Select * FROM SLBTHAI")

        ret = db.ReadSUNHAI(SUNhai)
        ret = db.ReadSPTHAI(SPThai)

        ' As in ReadAllJobData, only element 1 of each bolt kind is kept, and a failed or empty
        ' read keeps the previous value.
        ret = db.ReadJTBOLT(JTBOLTx, "C")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JTBoltSC = JTBOLTx(1)
        End If


        ret = db.ReadJTBOLT(JTBOLTx, "G")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JTBoltSG = JTBOLTx(1)
        End If

        ret = db.ReadJTBOLT(JTBOLTx, "V")
        If ret = 0 And UBound(JTBOLTx) > 0 Then
            JointBoltVbra = JTBOLTx(1)
        End If

        ret = db.ReadCJJPLAN(CJJPlan)
        ret = db.ReadCJJSTA(CJJSTA)

        ret = db.ReadGJJPLAN(GJJPlan)
        ret = db.ReadGJJSTA(GJJSTA)

        ret = db.ReadKOBOLTST(KoBolt)
        ret = db.ReadPolygon3DArray(PolygonArray)
        ret = db.ReadDetail3DArray(0, DetailArray)

        ret = db.ReadVIEW3D(View3DSetting)
        ret = db.ReadEDIT3D(Edit3DSetting)

        ' Live-load placements are only reread when the secondary-member calculation flag is on.
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag Then
            ret = db.ReadLiveLoadHAI(LiveLoadHai, "Select * FROM LiveLoadHAI")
        End If

        ret = db.ReadHISTORYINFO(HistoryInfo, "")

        rBool = True

        db.Close()
        db.AutoAccess = True
        db = Nothing

        Return rBool
    End Function

End Class
End Namespace
