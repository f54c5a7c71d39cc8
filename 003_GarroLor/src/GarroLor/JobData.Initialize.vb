' Resets the job state that JobData keeps in shared fields to an empty baseline. It zeroes four
' scalar counters, replaces each single record and settings field with a newly constructed
' instance, and shrinks the record arrays to one element. It also resets shared fields on
' FileFormat that hold one settings, hatch, joint and bolt instance per structure type. Everything
' it touches is shared, so after the call every reader sees the same blank job, and nothing from
' the previous job's state survives.
Namespace GarroLor
Partial Public Class JobData

    ''' <summary>
    ''' Takes no arguments and returns nothing. It works only by overwriting shared fields, so it
    ''' needs no instance and affects all code that reads JobData or the FileFormat fields it
    ''' assigns.
    ''' </summary>
    Public Shared Sub JobDataInitialize()
        ' The scalar counters go back to zero. The structures and arrays below are rebuilt
        ' separately, so clearing these counters alone would leave stale records in place.
        GIDMAX = 0
        Nspx = 0
        Nspy = 0
        Nspz = 0

        JobInfo = New FileFormat.ACCESSxStructure
        ' ReDim without Preserve throws away the old contents. X(0) gives an array of length 1,
        ' with upper bound 0. Assigning New to element 0 means that slot holds a constructed
        ' instance rather than an unset default. This two-step pattern repeats for most arrays in
        ' the method.
        ReDim MenuOnOffInput(0) : MenuOnOffInput(0) = New FileFormat.MENUONOFFxStructure
        ReDim MenuOnOffDraw(0) : MenuOnOffDraw(0) = New FileFormat.MENUONOFFxStructure
        ReDim MenuOnOffEstm(0) : MenuOnOffEstm(0) = New FileFormat.MENUONOFFxStructure
        KeiRecord001Value = New FileFormat.KEI001xStructure
        KeiRecord002Value = New FileFormat.KEI002xStructure
        ReDim KeiRecords401(0) : KeiRecords401(0) = New FileFormat.KEI401xStructure
        ' KeiRecords402 is built from the same KEI401 structure type as KeiRecords401. The two
        ' arrays share one record layout but are separate arrays, so resetting or filling one
        ' leaves the other alone.
        ReDim KeiRecords402(0) : KeiRecords402(0) = New FileFormat.KEI401xStructure
        JikuName = New FileFormat.DWTNAMExStructure
        JikuHide = New FileFormat.DWTHIDExStructure
        ReDim DummyFloor(0) : DummyFloor(0) = New FileFormat.KEI301xStructure
        ' KeiTori and KeiNode share the KEINODE structure type and are reset the same way.
        ReDim KeiTori(0) : KeiTori(0) = New FileFormat.KEINODExStructure
        ReDim KeiNode(0) : KeiNode(0) = New FileFormat.KEINODExStructure
        ReDim VerticalPlane(0) : VerticalPlane(0) = New FileFormat.VerticalPlanexStructure
        ReDim HorizontalPlane(0) : HorizontalPlane(0) = New FileFormat.HorizontalPlanexStructure
        ReDim KeiToolLine(0) : KeiToolLine(0) = New FileFormat.KTSPTLxStructure
        ReDim KeiEnko(0) : KeiEnko(0) = New FileFormat.KEIENKOxStructure
        BuildSettings = New FileFormat.BLDSTDxStructure
        MateFcStd = New FileFormat.MATESTDxStructure
        ReDim MateFcZs(0) : MateFcZs(0) = New FileFormat.MATESTDxStructure
        MateFcZsBase = New FileFormat.MATESTDxStructure
        ReDim MateRebarStd(0) : MateRebarStd(0) = New FileFormat.MATETKSTDxStructure
        ' MateRebarZs is two-dimensional. ReDim (0, 0) gives a 1×1 array with a single element at
        ' (0, 0), which is then constructed like the one-dimensional arrays.
        ReDim MateRebarZs(0, 0) : MateRebarZs(0, 0) = New FileFormat.MATETKSTDxStructure
        ReDim MateRebarZsBase(0) : MateRebarZsBase(0) = New FileFormat.MATETKSTDxStructure
        ReDim HighBar(0) : HighBar(0) = New FileFormat.HIGHBARxStructure
        ReDim BarJoint(0) : BarJoint(0) = New FileFormat.BARJOINTxStructure
        ReDim GBtmAnc(0) : GBtmAnc(0) = New FileFormat.GBTMANCxStructure
        ReDim Kozai(0) : Kozai(0) = New FileFormat.KOZAIxStructure
        DefKeyFugo = New FileFormat.DEFKEYxStructure

        ' Some of these arrays share a structure type. FCCSTA, CCCSTA and PPPSTA all use CCCSTA.
        ' The eight arrays from GGGSTA through CFBSTA all use GGGSTA. SBBSGSTA and SCBSGSTA share
        ' one type, as do WWWSTA and OWWSTA. Each array still gets its own one-element reset.
        ReDim FFFSTA(0) : FFFSTA(0) = New FileFormat.FFFSTAxStructure
        ReDim KUISTA(0) : KUISTA(0) = New FileFormat.KUISTAxStructure
        ReDim FCCSTA(0) : FCCSTA(0) = New FileFormat.CCCSTAxStructure
        ReDim CCCSTA(0) : CCCSTA(0) = New FileFormat.CCCSTAxStructure
        ReDim PPPSTA(0) : PPPSTA(0) = New FileFormat.CCCSTAxStructure
        ReDim NNNSTA(0) : NNNSTA(0) = New FileFormat.NNNSTAxStructure
        ReDim BPLSTA(0) : BPLSTA(0) = New FileFormat.BPLSTAxStructure
        ReDim CBPSTA(0) : CBPSTA(0) = New FileFormat.CBPSTAxStructure
        ReDim GGGSTA(0) : GGGSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim CGGSTA(0) : CGGSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim FGGSTA(0) : FGGSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim CFGSTA(0) : CFGSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim BBBSTA(0) : BBBSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim CBBSTA(0) : CBBSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim FBBSTA(0) : FBBSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim CFBSTA(0) : CFBSTA(0) = New FileFormat.GGGSTAxStructure
        ReDim SBBSGSTA(0) : SBBSGSTA(0) = New FileFormat.SBBSGSTAxStructure
        ReDim SCBSGSTA(0) : SCBSGSTA(0) = New FileFormat.SBBSGSTAxStructure
        ReDim BRACSTA(0) : BRACSTA(0) = New FileFormat.BRACSTAxStructure
        ReDim WWWSTA(0) : WWWSTA(0) = New FileFormat.WWWSTAxStructure
        ReDim OWWSTA(0) : OWWSTA(0) = New FileFormat.WWWSTAxStructure
        ReDim SSSSTA(0) : SSSSTA(0) = New FileFormat.SSSSTAxStructure
        ReDim VOIDSTA(0) : VOIDSTA(0) = New FileFormat.VOIDSTAxStructure
        ReDim KABEGSTA(0) : KABEGSTA(0) = New FileFormat.KABEGSTAxStructure
        ReDim CJTSTA(0) : CJTSTA(0) = New FileFormat.CJTSTAxStructure
        ReDim GJTSTA(0) : GJTSTA(0) = New FileFormat.GJTSTAxStructure
        ReDim BSIGSTA(0) : BSIGSTA(0) = New FileFormat.BSIGSTAxStructure

        ' These two lines give FileFormat one fresh shared instance for each of the 16 distinct
        ' STA structure types used in the arrays above. The shared instances are separate from the
        ' array elements, so resetting one does not reset the other.
        FileFormat.FrameFormSettings = New FileFormat.FFFSTAxStructure : FileFormat.KUIS = New FileFormat.KUISTAxStructure : FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure : FileFormat.NodeNameSettings = New FileFormat.NNNSTAxStructure : FileFormat.BasePlateSettings = New FileFormat.BPLSTAxStructure : FileFormat.ColumnBasePlateSettings = New FileFormat.CBPSTAxStructure
        FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure : FileFormat.SteelBoxBeamSettings = New FileFormat.SBBSGSTAxStructure : FileFormat.BRACS = New FileFormat.BRACSTAxStructure : FileFormat.WebWallSettings = New FileFormat.WWWSTAxStructure : FileFormat.SlabLayoutSettings = New FileFormat.SSSSTAxStructure : FileFormat.VOIDS = New FileFormat.VOIDSTAxStructure : FileFormat.KABEGS = New FileFormat.KABEGSTAxStructure : FileFormat.ColumnJointT = New FileFormat.CJTSTAxStructure : FileFormat.GirderJointT = New FileFormat.GJTSTAxStructure : FileFormat.BSIG = New FileFormat.BSIGSTAxStructure

        ' The hatch (HAI) arrays and the SCSIGP, SCSIGD and CCCHP arrays get the same one-element
        ' reset as the settings arrays.
        ReDim FFhai(0) : FFhai(0) = New FileFormat.FFFHAIxStructure
        ReDim NNhai(0) : NNhai(0) = New FileFormat.NNNHAIxStructure
        ReDim FChai(0) : FChai(0) = New FileFormat.FCCHAIxStructure
        ReDim CChai(0) : CChai(0) = New FileFormat.CCCHAIxStructure
        ReDim PPhai(0) : PPhai(0) = New FileFormat.PPTHAIxStructure
        ReDim GGhai(0) : GGhai(0) = New FileFormat.GGGHAIxStructure
        ReDim WWhai(0) : WWhai(0) = New FileFormat.WWWHAIxStructure
        ReDim XWhai(0) : XWhai(0) = New FileFormat.XWTHAIxStructure
        ReDim BRAThai(0) : BRAThai(0) = New FileFormat.BRATHAIxStructure
        ReDim KOBAhai(0) : KOBAhai(0) = New FileFormat.KOBTHAIxStructure
        ReDim SLABhai(0) : SLABhai(0) = New FileFormat.SLBTHAIxStructure
        ReDim SUNhai(0) : SUNhai(0) = New FileFormat.SUNHAIxStructure
        ReDim SPThai(0) : SPThai(0) = New FileFormat.SPTHAIxStructure
        ReDim SCSIGP(0) : SCSIGP(0) = New FileFormat.SCCSIGPxStructure
        ReDim SCSIGD(0) : SCSIGD(0) = New FileFormat.SCCSIGDxStructure
        ReDim CCCHP(0) : CCCHP(0) = New FileFormat.CCCHPxStructure

        ' The FileFormat hatch fields are reset here. They cover the HAI structure types plus
        ' SCCSIGD. No FileFormat field is assigned here for SCCSIGP or CCCHP, so those two exist
        ' only as the JobData arrays reset above.
        FileFormat.FrameFormHatch = New FileFormat.FFFHAIxStructure : FileFormat.NodeNameHatch = New FileFormat.NNNHAIxStructure : FileFormat.FoundationCoreHatch = New FileFormat.FCCHAIxStructure : FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure : FileFormat.PilePlanHatch = New FileFormat.PPTHAIxStructure
        FileFormat.GirderGroupHatch = New FileFormat.GGGHAIxStructure : FileFormat.WebWallHatch = New FileFormat.WWWHAIxStructure : FileFormat.CrossWallHatch = New FileFormat.XWTHAIxStructure : FileFormat.BRATH = New FileFormat.BRATHAIxStructure : FileFormat.KobanHatch = New FileFormat.KOBTHAIxStructure : FileFormat.SLABH = New FileFormat.SLBTHAIxStructure : FileFormat.SUNH = New FileFormat.SUNHAIxStructure : FileFormat.SupportHatch = New FileFormat.SPTHAIxStructure : FileFormat.SignDiffGroup = New FileFormat.SCCSIGDxStructure

        ' JTBoltSC, JTBoltSG and JointBoltVbra share the JTBOLT type but each gets its own New
        ' instance.
        JTBoltSC = New FileFormat.JTBOLTxStructure
        JTBoltSG = New FileFormat.JTBOLTxStructure
        JointBoltVbra = New FileFormat.JTBOLTxStructure

        ReDim CJJPlan(0) : CJJPlan(0) = New FileFormat.CJJPLANxStructure
        ReDim CJJSTA(0) : CJJSTA(0) = New FileFormat.CJJSTAxStructure
        ReDim GJJPlan(0) : GJJPlan(0) = New FileFormat.GJJPLANxStructure
        ReDim GJJSTA(0) : GJJSTA(0) = New FileFormat.GJJSTAxStructure
        ReDim KoBolt(0) : KoBolt(0) = New FileFormat.KOBOLTSTxStructure

        ' Only JointBoltC and JointBoltG are built with a letter argument, "C" and "G". JointBoltB
        ' uses the parameterless constructor, so its starting values come from whatever that form
        ' sets.
        FileFormat.JointBoltC = New FileFormat.JTBOLTxStructure("C") : FileFormat.JointBoltG = New FileFormat.JTBOLTxStructure("G") : FileFormat.JointBoltB = New FileFormat.JTBOLTxStructure
        FileFormat.ColumnJointJ = New FileFormat.CJJSTAxStructure : FileFormat.GirderJointJ = New FileFormat.GJJSTAxStructure

        ' Unlike most arrays here, PolygonArray and DetailArray are only resized. Element 0 is
        ' never assigned, so it holds the element type's default, and callers cannot assume a
        ' constructed instance there.
        ReDim PolygonArray(0)
        ReDim DetailArray(0)
        View3DSetting = New FileFormat.VIEW3DxStructure
        Edit3DSetting = New FileFormat.EDIT3DxStructure

        ReDim RefZumen(0) : RefZumen(0) = New FileFormat.REFCTRLxStructure
        ReDim RefViewJikuEdit(0) : RefViewJikuEdit(0) = New FileFormat.REFVIEWxStructure
        ReDim RefViewArrange(0) : RefViewArrange(0) = New FileFormat.REFVIEWxStructure

        EstMoji = New FileFormat.EstMojixStructure
        ' EstTmark is also only resized, so its single element keeps the element type's default
        ' value.
        ReDim EstTmark(0)
        EstZumenCommon = New FileFormat.EstZumenCommonxStructure
        EstZumenHariPosName = New FileFormat.EstZumenHariPosNamexStructure
        EstZumenListFFF = New FileFormat.EstZumenListFFFxStructure
        EstZumenListKUI = New FileFormat.EstZumenListKUIxStructure
        EstZumenListCCC = New FileFormat.EstZumenListCCCxStructure
        EstZumenListGGG = New FileFormat.EstZumenListGGGxStructure
        EstZumenListBRA = New FileFormat.EstZumenListBRAxStructure
        EstZumenListWWW = New FileFormat.EstZumenListWWWxStructure
        EstZumenListSSS = New FileFormat.EstZumenListSSSxStructure
        EstZumenTekName = New FileFormat.EstZumenTekkinNamexStructure
        EstDanmenLayoutC = New FileFormat.EstDanLayWidCxStructure
        EstDanmenLayoutG = New FileFormat.EstDanLayWidGxStructure
        EstMojiListCommon = New FileFormat.EstMojiListCommonxStructure
        EstMojiListHariPosName = New FileFormat.EstMojiListHariPosNamexStructure
        EstMojiListTekName = New FileFormat.EstMojiListTekkinNamexStructure
        EstMojiListCCC = New FileFormat.EstMojiListCCCxStructure
        EstMojiListGGG = New FileFormat.EstMojiListGGGxStructure
        EstMojiListBRA = New FileFormat.EstMojiListBRAxStructure
        EstMojiListWWW = New FileFormat.EstMojiListWWWxStructure
        EstMojiListBWW = New FileFormat.EstMojiListBWWxStructure
        EstMojiListSSS = New FileFormat.EstMojiListSSSxStructure
        EstMojiListKUI = New FileFormat.EstMojiListKUIxStructure
        EstMojiListKUS = New FileFormat.EstMojiListKUSxStructure
        ' The four EstDrawBase instances share one structure type. They differ only by the integer
        ' passed to the constructor, 0 through 3, so each field is built with a different argument
        ' rather than as a copy of the others.
        EstDrawBaseKozoCommon = New FileFormat.EstDrawBasexStructure(0)
        EstDrawBaseKozoFuse = New FileFormat.EstDrawBasexStructure(1)
        EstDrawBaseKozoJiku = New FileFormat.EstDrawBasexStructure(2)
        EstDrawBaseKozoShosai = New FileFormat.EstDrawBasexStructure(3)

        EstPaper = New FileFormat.EstPaperxStructure

        EstOutDxf = New FileFormat.EstOutDxfxStructure
        EstOutDra = New FileFormat.EstOutDraxStructure

        ' The live-load settings, live-load hatch and history arrays are reset last, using the
        ' same one-element pattern. HistoryInfo therefore ends with just one freshly constructed
        ' entry.
        ReDim LiveLoadSTA(0) : LiveLoadSTA(0) = New FileFormat.LiveLoadSTAxStructure
        ReDim LiveLoadHai(0) : LiveLoadHai(0) = New FileFormat.LiveLoadHAIxStructure
        ReDim HistoryInfo(0) : HistoryInfo(0) = New FileFormat.HISTORYINFOxStructure
    End Sub

End Class
End Namespace
