' Holds one job's working data as Shared fields, so one copy exists per process and every JobData
' instance reads and writes the same values. The constructor acts as a whole-job reset. It stores
' the job name in BasicTool.JobFile and zeroes the three span counters. It then replaces each
' field it touches with a freshly constructed object, and each array it touches with a one-element
' array holding a new object at index 0. Fields the constructor does not touch keep their earlier
' values across a reset, so code that moves between jobs must not assume every field was cleared.
Option Strict Off
Option Explicit On
Imports SCLib4.FileFormat
Imports SCLib4

Namespace GarroLor
Partial Public Class JobData

#Region "Friend Variables"
    ''' <summary>
    ''' Not touched by the constructor: it starts at the Integer default of 0 and keeps any later
    ''' assignment across job resets.
    ''' </summary>
    Public Shared GIDMAX As Integer
    ''' <summary>
    ''' Set once when the type is initialised, and the constructor never reassigns it, so a change
    ''' made at run time outlives a new JobData.
    ''' </summary>
    Public Shared DiaNumber As Integer = 12        '鉄筋データダイアログの数
    ''' <summary>
    ''' Nspx, Nspy and Nspz are reset to 0 by the constructor, unlike the SpanTX, SpanTY and SpanTZ
    ''' arrays below.
    ''' </summary>
    Public Shared Nspx As Integer
    Public Shared Nspy As Integer
    Public Shared Nspz As Integer
    ''' <summary>
    ''' The constructor does not ReDim these span arrays, so after a reset they may still hold the
    ''' previous job's values. Take the number of valid spans from Nspx/Nspy/Nspz, not from the
    ''' array length.
    ''' </summary>
    Public Shared SpanTX() As Double
    Public Shared SpanTY() As Double
    Public Shared SpanTZ() As Double
    ''' <summary>
    ''' KijyunKAI, KijyunGL and NearDist are not reset by the constructor and carry over between
    ''' jobs.
    ''' </summary>
    Public Shared KijyunKAI As Integer
    Public Shared KijyunGL As Double
    Public Shared NearDist As Double

    ''' <summary>
    ''' Replaced with a new ACCESSxStructure on every construction.
    ''' </summary>
    Public Shared JobInfo As ACCESSxStructure
    ''' <summary>
    ''' The three menu on/off arrays are each reset to a single element at index 0.
    ''' </summary>
    Public Shared MenuOnOffInput() As MENUONOFFxStructure
    Public Shared MenuOnOffDraw() As MENUONOFFxStructure
    Public Shared MenuOnOffEstm() As MENUONOFFxStructure
    Public Shared KeiRecord001Value As KEI001xStructure
    Public Shared KeiRecord002Value As KEI002xStructure
    ''' <summary>
    ''' KeiRecords401 and KeiRecords402 share the element type KEI401xStructure, so both are filled
    ''' and read with the same record layout.
    ''' </summary>
    Public Shared KeiRecords401() As KEI401xStructure
    Public Shared KeiRecords402() As KEI401xStructure
    Public Shared JikuName As DWTNAMExStructure
    Public Shared JikuHide As DWTHIDExStructure
    Public Shared DummyFloor() As KEI301xStructure
    Public Shared KeiTori() As KEINODExStructure
    Public Shared KeiNode() As KEINODExStructure
    Public Shared VerticalPlane() As VerticalPlanexStructure
    Public Shared HorizontalPlane() As HorizontalPlanexStructure
    Public Shared KeiToolLine() As KTSPTLxStructure
    Public Shared KeiEnko() As KEIENKOxStructure
    Public Shared BuildSettings As BLDSTDxStructure
    Public Shared MateFcStd As MATESTDxStructure
    ''' <summary>
    ''' MateFcZsBase is a single value while MateFcZs is an array; the constructor resets both.
    ''' </summary>
    Public Shared MateFcZsBase As MATESTDxStructure
    Public Shared MateFcZs() As MATESTDxStructure
    ''' <summary>
    ''' TblMateFc and TblMateRebar are not reset by the constructor.
    ''' </summary>
    Public Shared TblMateFc As MATESTDxStructure
    Public Shared MateRebarStd() As MATETKSTDxStructure
    Public Shared MateRebarZsBase() As MATETKSTDxStructure
    ''' <summary>
    ''' Two-dimensional; the constructor ReDims it to (0, 0), leaving exactly one element.
    ''' </summary>
    Public Shared MateRebarZs(,) As MATETKSTDxStructure
    Public Shared TblMateRebar() As MATETKSTDxStructure
    Public Shared HighBar() As HIGHBARxStructure
    Public Shared BarJoint() As BARJOINTxStructure
    Public Shared GBtmAnc() As GBTMANCxStructure
    Public Shared Kozai() As KOZAIxStructure
    Public Shared DefKeyFugo As DEFKEYxStructure
    Public Shared FFFSTA() As FFFSTAxStructure
    Public Shared KUISTA() As KUISTAxStructure
    ''' <summary>
    ''' FCCSTA, CCCSTA and PPPSTA share the element type CCCSTAxStructure.
    ''' </summary>
    Public Shared FCCSTA() As CCCSTAxStructure
    Public Shared CCCSTA() As CCCSTAxStructure
    Public Shared PPPSTA() As CCCSTAxStructure
    Public Shared NNNSTA() As NNNSTAxStructure
    Public Shared BPLSTA() As BPLSTAxStructure
    Public Shared CBPSTA() As CBPSTAxStructure
    ''' <summary>
    ''' These eight arrays (GGGSTA through CFBSTA) all use GGGSTAxStructure as their element type.
    ''' </summary>
    Public Shared GGGSTA() As GGGSTAxStructure
    Public Shared CGGSTA() As GGGSTAxStructure
    Public Shared FGGSTA() As GGGSTAxStructure
    Public Shared CFGSTA() As GGGSTAxStructure
    Public Shared BBBSTA() As GGGSTAxStructure
    Public Shared CBBSTA() As GGGSTAxStructure
    Public Shared FBBSTA() As GGGSTAxStructure
    Public Shared CFBSTA() As GGGSTAxStructure
    ''' <summary>
    ''' SBBSGSTA and SCBSGSTA share the element type SBBSGSTAxStructure.
    ''' </summary>
    Public Shared SBBSGSTA() As SBBSGSTAxStructure
    Public Shared SCBSGSTA() As SBBSGSTAxStructure
    Public Shared BRACSTA() As BRACSTAxStructure
    Public Shared WWWSTA() As WWWSTAxStructure
    ''' <summary>
    ''' OWWSTA reuses WWWSTAxStructure, the same element type as WWWSTA.
    ''' </summary>
    Public Shared OWWSTA() As WWWSTAxStructure
    Public Shared SSSSTA() As SSSSTAxStructure
    Public Shared VOIDSTA() As VOIDSTAxStructure
    Public Shared KABEGSTA() As KABEGSTAxStructure
    Public Shared CJTSTA() As CJTSTAxStructure
    Public Shared GJTSTA() As GJTSTAxStructure
    Public Shared BSIGSTA() As BSIGSTAxStructure
    ''' <summary>
    ''' The six Table arrays share CG400490520xStructure and are not reset by the constructor.
    ''' </summary>
    Public Shared Table400C() As CG400490520xStructure
    Public Shared Table490C() As CG400490520xStructure
    Public Shared Table520C() As CG400490520xStructure
    Public Shared Table400G() As CG400490520xStructure
    Public Shared Table490G() As CG400490520xStructure
    Public Shared Table520G() As CG400490520xStructure
    Public Shared FFhai() As FFFHAIxStructure
    Public Shared NNhai() As NNNHAIxStructure
    Public Shared FChai() As FCCHAIxStructure
    Public Shared CChai() As CCCHAIxStructure
    Public Shared PPhai() As PPTHAIxStructure
    Public Shared GGhai() As GGGHAIxStructure
    Public Shared WWhai() As WWWHAIxStructure
    Public Shared XWhai() As XWTHAIxStructure
    Public Shared BRAThai() As BRATHAIxStructure
    Public Shared KOBAhai() As KOBTHAIxStructure
    Public Shared SLABhai() As SLBTHAIxStructure
    Public Shared SUNhai() As SUNHAIxStructure
    Public Shared SPThai() As SPTHAIxStructure
    Public Shared SCSIGP() As SCCSIGPxStructure
    Public Shared SCSIGD() As SCCSIGDxStructure
    Public Shared CCCHP() As CCCHPxStructure
    ''' <summary>
    ''' JTBoltSC, JTBoltSG and JointBoltVbra are each given a new JTBOLTxStructure by the
    ''' constructor.
    ''' </summary>
    Public Shared JTBoltSC As JTBOLTxStructure
    Public Shared JTBoltSG As JTBOLTxStructure
    Public Shared JointBoltVbra As JTBOLTxStructure
    Public Shared CJJPlan() As CJJPLANxStructure
    Public Shared CJJSTA() As CJJSTAxStructure
    Public Shared GJJPlan() As GJJPLANxStructure
    Public Shared GJJSTA() As GJJSTAxStructure
    Public Shared KoBolt() As KOBOLTSTxStructure

    ''' <summary>
    ''' A Const, so it is fixed when compiled and no code can change it.
    ''' </summary>
    Public Const PolygonCirclRec As Long = 4
    ''' <summary>
    ''' The constructor ReDims PolygonArray and DetailArray to one element but, unlike the other
    ''' arrays, does not construct anything into index 0.
    ''' </summary>
    Public Shared PolygonArray() As Polygon3DArrayxStructure
    Public Shared DetailArray() As Detail3DArrayxStructure
    Public Shared View3DSetting As VIEW3DxStructure
    Public Shared Edit3DSetting As EDIT3DxStructure
    Public Shared RefZumen() As REFCTRLxStructure
    Public Shared RefViewJikuEdit() As REFVIEWxStructure
    Public Shared RefViewArrange() As REFVIEWxStructure
    ''' <summary>
    ''' None of the Est* fields from here through EstmRebarPTN is reset by the constructor, so these
    ''' values persist from one job to the next.
    ''' </summary>
    Public Shared EstMoji As EstMojixStructure
    Public Shared EstTmark() As EstTmarkxStructure
    Public Shared EstPaper As EstPaperxStructure
    Public Shared EstZumenCommon As EstZumenCommonxStructure
    Public Shared EstZumenHariPosName As EstZumenHariPosNamexStructure
    Public Shared EstZumenListFFF As EstZumenListFFFxStructure
    Public Shared EstZumenListKUI As EstZumenListKUIxStructure
    Public Shared EstZumenListCCC As EstZumenListCCCxStructure
    Public Shared EstZumenListGGG As EstZumenListGGGxStructure
    Public Shared EstZumenListBRA As EstZumenListBRAxStructure
    Public Shared EstZumenListWWW As EstZumenListWWWxStructure
    Public Shared EstZumenListWW2 As EstZumenListWW2xStructure
    Public Shared EstZumenListBWW As EstZumenListBWWxStructure
    Public Shared EstZumenListCJJ As EstZumenListCJJxStructure
    Public Shared EstZumenListGJJ As EstZumenListGJJxStructure
    Public Shared EstZumenListSSS As EstZumenListSSSxStructure
    Public Shared EstZumenTekName As EstZumenTekkinNamexStructure
    Public Shared EstDanmenLayoutC As EstDanLayWidCxStructure
    Public Shared EstDanmenLayoutG As EstDanLayWidGxStructure
    Public Shared EstMojiListCommon As EstMojiListCommonxStructure
    Public Shared EstMojiListHariPosName As EstMojiListHariPosNamexStructure
    Public Shared EstMojiListTekName As EstMojiListTekkinNamexStructure
    Public Shared EstMojiListCCC As EstMojiListCCCxStructure
    Public Shared EstMojiListGGG As EstMojiListGGGxStructure
    Public Shared EstMojiListBRA As EstMojiListBRAxStructure
    Public Shared EstMojiListWWW As EstMojiListWWWxStructure
    Public Shared EstMojiListBWW As EstMojiListBWWxStructure
    Public Shared EstMojiListSSS As EstMojiListSSSxStructure
    Public Shared EstMojiListKUI As EstMojiListKUIxStructure
    Public Shared EstMojiListKUS As EstMojiListKUSxStructure
    Public Shared EstMojiListCJJ As EstMojiListCJJxStructure
    Public Shared EstMojiListGJJ As EstMojiListGJJxStructure
    Public Shared EstDrawBaseKozoCommon As EstDrawBasexStructure
    Public Shared EstDrawBaseKozoFuse As EstDrawBasexStructure
    Public Shared EstDrawBaseKozoJiku As EstDrawBasexStructure
    Public Shared EstDrawBaseKozoShosai As EstDrawBasexStructure
    Public Shared EstDrawBaseSekoFuse As EstDrawBasexStructure
    Public Shared EstDrawBaseKozoDanmen As EstDrawBasexStructure
    Public Shared EstSekoTag As EstSekoTagCtrlxStructure
    Public Shared EstSekoKisoTag As EstSekoTagxStructure
    Public Shared EstSekoHariRcTag As EstSekoTagxStructure
    Public Shared EstSekoHariSTag As EstSekoTagxStructure
    Public Shared EstSekoSlabTag As EstSekoTagxStructure
    Public Shared EstSekoTeibanTag As EstSekoTagxStructure
    Public Shared EstSekoKaikoTag As EstSekoTagxStructure
    Public Shared EstOutDxf As EstOutDxfxStructure
    Public Shared EstOutDra As EstOutDraxStructure
    Public Shared EstOutJwc As EstOutJwcxStructure
    Public Shared EstmSet As EstmSetxStructure
    Public Shared EstmListSet As EstmListSetxStructure
    Public Shared KonkyoListSet As KonkyoListSetxStructure
    Public Shared EstmConc() As EstmConcxStructure
    Public Shared EstmConcOpen() As EstmConcOpenxStructure
    Public Shared EstmRebar() As EstmRebarxStructure
    Public Shared EstmSteel() As EstmSteelxStructure
    Public Shared EstmRebarPTN() As EstmRebarPTNxStructure
    ''' <summary>
    ''' LiveLoadSTA and LiveLoadHai are reset by the constructor, unlike the Est* fields just above.
    ''' </summary>
    Public Shared LiveLoadSTA() As LiveLoadSTAxStructure
    Public Shared LiveLoadHai() As LiveLoadHAIxStructure

    ''' <summary>
    ''' Reset to a single new HISTORYINFOxStructure on every construction.
    ''' </summary>
    Public Shared HistoryInfo() As HISTORYINFOxStructure
#End Region

    ''' <summary>
    ''' Because every field is Shared, calling New JobData(job) resets the whole program's job
    ''' state, not just one instance. Any data loaded into these fields before this call is
    ''' discarded, so loading must happen after construction.
    ''' </summary>
    Public Sub New(Job As String)
        ' The job name is stored before any field is rebuilt, so it is already set while the
        ' structure constructors below run.
        BasicTool.JobFile = Job
        ' Zeroing the span counts marks the grid as empty even though SpanTX, SpanTY and SpanTZ
        ' are left as they were.
        Nspx = 0
        Nspy = 0
        Nspz = 0
        JobInfo = New ACCESSxStructure
        ' ReDim x(0) makes a one-element array whose only index is 0. Assigning a new object there
        ' means index 0 holds a fresh value rather than data left from the previous job.
        ReDim MenuOnOffInput(0)
        MenuOnOffInput(0) = New MENUONOFFxStructure
        ReDim MenuOnOffDraw(0)
        MenuOnOffDraw(0) = New MENUONOFFxStructure
        ReDim MenuOnOffEstm(0)
        MenuOnOffEstm(0) = New MENUONOFFxStructure
        KeiRecord001Value = New KEI001xStructure
        KeiRecord002Value = New KEI002xStructure
        ReDim KeiRecords401(0)
        KeiRecords401(0) = New KEI401xStructure
        ReDim KeiRecords402(0)
        KeiRecords402(0) = New KEI401xStructure
        JikuName = New DWTNAMExStructure
        JikuHide = New DWTHIDExStructure
        ReDim DummyFloor(0)
        DummyFloor(0) = New KEI301xStructure
        ReDim KeiTori(0)
        KeiTori(0) = New KEINODExStructure
        ReDim KeiNode(0)
        KeiNode(0) = New KEINODExStructure
        ReDim VerticalPlane(0)
        VerticalPlane(0) = New VerticalPlanexStructure
        ReDim HorizontalPlane(0)
        HorizontalPlane(0) = New HorizontalPlanexStructure
        ReDim KeiToolLine(0)
        KeiToolLine(0) = New KTSPTLxStructure
        ReDim KeiEnko(0)
        KeiEnko(0) = New KEIENKOxStructure
        BuildSettings = New BLDSTDxStructure
        MateFcStd = New MATESTDxStructure
        ReDim MateFcZs(0)
        MateFcZs(0) = New MATESTDxStructure
        MateFcZsBase = New MATESTDxStructure
        ReDim MateRebarStd(0)
        MateRebarStd(0) = New MATETKSTDxStructure
        ' A two-dimensional ReDim to (0, 0) gives a 1 by 1 array, and its single cell is filled
        ' the same way as the one-dimensional arrays.
        ReDim MateRebarZs(0, 0)
        MateRebarZs(0, 0) = New MATETKSTDxStructure
        ReDim MateRebarZsBase(0)
        MateRebarZsBase(0) = New MATETKSTDxStructure
        ReDim HighBar(0)
        HighBar(0) = New HIGHBARxStructure
        ReDim BarJoint(0)
        BarJoint(0) = New BARJOINTxStructure
        ReDim GBtmAnc(0)
        GBtmAnc(0) = New GBTMANCxStructure
        ReDim Kozai(0)
        Kozai(0) = New KOZAIxStructure
        DefKeyFugo = New DEFKEYxStructure
        ReDim FFFSTA(0)
        FFFSTA(0) = New FFFSTAxStructure
        ReDim KUISTA(0)
        KUISTA(0) = New KUISTAxStructure
        ReDim FCCSTA(0)
        FCCSTA(0) = New CCCSTAxStructure
        ReDim CCCSTA(0)
        CCCSTA(0) = New CCCSTAxStructure
        ReDim PPPSTA(0)
        PPPSTA(0) = New CCCSTAxStructure
        ReDim NNNSTA(0)
        NNNSTA(0) = New NNNSTAxStructure
        ReDim BPLSTA(0)
        BPLSTA(0) = New BPLSTAxStructure
        ReDim CBPSTA(0)
        CBPSTA(0) = New CBPSTAxStructure
        ReDim GGGSTA(0)
        GGGSTA(0) = New GGGSTAxStructure
        ReDim CGGSTA(0)
        CGGSTA(0) = New GGGSTAxStructure
        ReDim FGGSTA(0)
        FGGSTA(0) = New GGGSTAxStructure
        ReDim CFGSTA(0)
        CFGSTA(0) = New GGGSTAxStructure
        ReDim BBBSTA(0)
        BBBSTA(0) = New GGGSTAxStructure
        ReDim CBBSTA(0)
        CBBSTA(0) = New GGGSTAxStructure
        ReDim FBBSTA(0)
        FBBSTA(0) = New GGGSTAxStructure
        ReDim CFBSTA(0)
        CFBSTA(0) = New GGGSTAxStructure
        ReDim SBBSGSTA(0)
        SBBSGSTA(0) = New SBBSGSTAxStructure
        ReDim SCBSGSTA(0)
        SCBSGSTA(0) = New SBBSGSTAxStructure
        ReDim BRACSTA(0)
        BRACSTA(0) = New BRACSTAxStructure
        ReDim WWWSTA(0)
        WWWSTA(0) = New WWWSTAxStructure
        ReDim OWWSTA(0)
        OWWSTA(0) = New WWWSTAxStructure
        ReDim SSSSTA(0)
        SSSSTA(0) = New SSSSTAxStructure
        ReDim VOIDSTA(0)
        VOIDSTA(0) = New VOIDSTAxStructure
        ' From here the constructor also assigns fresh single settings objects, using the same
        ' structure types as the STA arrays above.
        FrameFormSettings = New FFFSTAxStructure
        KUIS = New KUISTAxStructure
        ColumnCoreSettings = New CCCSTAxStructure
        NodeNameSettings = New NNNSTAxStructure
        BasePlateSettings = New BPLSTAxStructure
        ColumnBasePlateSettings = New CBPSTAxStructure
        GirderGroupSettings = New GGGSTAxStructure
        SteelBoxBeamSettings = New SBBSGSTAxStructure
        BRACS = New BRACSTAxStructure
        WebWallSettings = New WWWSTAxStructure
        SlabLayoutSettings = New SSSSTAxStructure
        VOIDS = New VOIDSTAxStructure
        ReDim FFhai(0)
        FFhai(0) = New FFFHAIxStructure
        ReDim NNhai(0)
        NNhai(0) = New NNNHAIxStructure
        ReDim FChai(0)
        FChai(0) = New FCCHAIxStructure
        ReDim CChai(0)
        CChai(0) = New CCCHAIxStructure
        ReDim PPhai(0)
        PPhai(0) = New PPTHAIxStructure
        ReDim GGhai(0)
        GGhai(0) = New GGGHAIxStructure
        ReDim WWhai(0)
        WWhai(0) = New WWWHAIxStructure
        ReDim XWhai(0)
        XWhai(0) = New XWTHAIxStructure
        ReDim BRAThai(0)
        BRAThai(0) = New BRATHAIxStructure
        ReDim KOBAhai(0)
        KOBAhai(0) = New KOBTHAIxStructure
        ReDim SLABhai(0)
        SLABhai(0) = New SLBTHAIxStructure
        ReDim SUNhai(0)
        SUNhai(0) = New SUNHAIxStructure
        ReDim SPThai(0)
        SPThai(0) = New SPTHAIxStructure
        ReDim SCSIGP(0)
        SCSIGP(0) = New SCCSIGPxStructure
        ReDim SCSIGD(0)
        SCSIGD(0) = New SCCSIGDxStructure
        ReDim CCCHP(0)
        CCCHP(0) = New CCCHPxStructure
        ' Single hatch objects are rebuilt with the same types as the hai arrays just reset.
        FrameFormHatch = New FFFHAIxStructure
        NodeNameHatch = New NNNHAIxStructure
        FoundationCoreHatch = New FCCHAIxStructure
        ColumnCoreHatch = New CCCHAIxStructure
        PilePlanHatch = New PPTHAIxStructure
        GirderGroupHatch = New GGGHAIxStructure
        WebWallHatch = New WWWHAIxStructure
        CrossWallHatch = New XWTHAIxStructure
        BRATH = New BRATHAIxStructure
        KobanHatch = New KOBTHAIxStructure
        SLABH = New SLBTHAIxStructure
        SUNH = New SUNHAIxStructure
        SupportHatch = New SPTHAIxStructure
        SignDiffGroup = New SCCSIGDxStructure
        JTBoltSC = New JTBOLTxStructure
        JTBoltSG = New JTBOLTxStructure
        JointBoltVbra = New JTBOLTxStructure
        ' JointBoltC and JointBoltG use the JTBOLTxStructure constructor that takes a string,
        ' passing "C" and "G". The other bolt objects use the parameterless form.
        JointBoltC = New JTBOLTxStructure("C")
        JointBoltG = New JTBOLTxStructure("G")
        JointBoltB = New JTBOLTxStructure
        ' ColumnJointJ and GirderJointJ get fresh single objects of the same types as the CJJSTA
        ' and GJJSTA arrays reset below.
        ColumnJointJ = New CJJSTAxStructure
        GirderJointJ = New GJJSTAxStructure
        ReDim CJJPlan(0)
        CJJPlan(0) = New CJJPLANxStructure
        ReDim CJJSTA(0)
        CJJSTA(0) = New CJJSTAxStructure
        ReDim GJJPlan(0)
        GJJPlan(0) = New GJJPLANxStructure
        ReDim GJJSTA(0)
        GJJSTA(0) = New GJJSTAxStructure
        ReDim KoBolt(0)
        KoBolt(0) = New KOBOLTSTxStructure
        ReDim CJTSTA(0)
        CJTSTA(0) = New CJTSTAxStructure
        ReDim GJTSTA(0)
        GJTSTA(0) = New GJTSTAxStructure
        ReDim BSIGSTA(0)
        BSIGSTA(0) = New BSIGSTAxStructure
        ' Only the array bounds are set here, and index 0 is left at its default value. Code
        ' reading PolygonArray(0) or DetailArray(0) right after a reset sees that default, not a
        ' constructed object.
        ReDim PolygonArray(0)
        ReDim DetailArray(0)
        View3DSetting = New VIEW3DxStructure              '３Ｄ透視図表示関連
        Edit3DSetting = New EDIT3DxStructure
        ' RefZumen, RefViewJikuEdit and RefViewArrange are each reset to one new element.
        ReDim RefZumen(0)
        RefZumen(0) = New REFCTRLxStructure
        ReDim RefViewJikuEdit(0)
        RefViewJikuEdit(0) = New REFVIEWxStructure
        ReDim RefViewArrange(0)
        RefViewArrange(0) = New REFVIEWxStructure
        ReDim LiveLoadSTA(0)
        LiveLoadSTA(0) = New LiveLoadSTAxStructure
        ReDim LiveLoadHai(0)
        LiveLoadHai(0) = New LiveLoadHAIxStructure
        ' HistoryInfo is the last array reset, so every array the constructor touches has exactly
        ' one element at index 0 when it finishes.
        ReDim HistoryInfo(0)
        HistoryInfo(0) = New HISTORYINFOxStructure

        ' BasicTool.JobFile is assigned again after all the resets, so it holds Job when
        ' construction finishes even if anything in between assigned a different value.
        BasicTool.JobFile = Job
    End Sub
End Class
End Namespace
