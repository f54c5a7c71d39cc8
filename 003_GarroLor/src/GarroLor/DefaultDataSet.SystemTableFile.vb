Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Module DefaultDataSet

#Region "標準システムテーブルファイルの生成"
    ''' <summary>
    ''' Builds a default value for each system table and writes it at once through one Database
    ''' opened on File, pairing each build with a write in a fixed sequence. It finishes by writing
    ''' the TblAccess record and dropping the ACCESS table. The SakuzuTableMgr table is the only one
    ''' whose write depends on a flag.
    ''' </summary>
    Public Sub MakeDefaultSystemTableFile(ByVal File As String)
        ' This single wsDb instance receives every write below, so all tables land in the file
        ' passed as File.
        Dim wsDb As New Database(File, "")
        ' Each local holds one table only between its build and its write; none of them is read
        ' again after being written.
        Dim TblBarLAx As FileFormat.BarLAxStructure()
        Dim TblBldHCtrlx() As FileFormat.BldHCtrlxStructure
        Dim TblBldStd As FileFormat.BLDSTDxStructure
        Dim TblC400() As FileFormat.CG400490520xStructure
        Dim TblC490() As FileFormat.CG400490520xStructure
        Dim TblC520() As FileFormat.CG400490520xStructure
        Dim TblColumnBase1() As FileFormat.ColumnBasexStructure
        Dim TblColumnBase2() As FileFormat.ColumnBasexStructure
        Dim TblConvComnCtrlx() As FileFormat.TblConvComnCtrlxStructure
        Dim TblDataCheck As FileFormat.DataCheckxStructure
        Dim TblDefKey As FileFormat.DEFKEYxStructure
        Dim TblEstMojiCtrlx() As FileFormat.EstMojiCtrlxStructure
        Dim TblEstMojiListCtrlx() As FileFormat.EstMojiListCtrlxStructure
        Dim TblEstmSet As FileFormat.EstmSetxStructure
        Dim TblEstOutDraCtrlx() As FileFormat.EstOutDraCtrlxStructure
        Dim TblEstOutDxfCtrlx() As FileFormat.EstOutDxfCtrlxStructure
        Dim TblEstOutJwcCtrlx() As FileFormat.EstOutJwcCtrlxStructure
        Dim TblEstPaper As FileFormat.EstPaperxStructure
        Dim TblEstTmarkCtrlx() As FileFormat.EstTmarkCtrlxStructure
        Dim TblEstZumenCtrlx() As FileFormat.EstZumenCtrlxStructure
        Dim TblG400() As FileFormat.CG400490520xStructure
        Dim TblG490() As FileFormat.CG400490520xStructure
        Dim TblG520() As FileFormat.CG400490520xStructure
        Dim TblHighBar() As FileFormat.HIGHBARxStructure
        Dim TblHYsteel() As FileFormat.HYsteelxStructure
        Dim TblJtBolt(2) As FileFormat.JTBOLTxStructure
        Dim TblKoBoltST() As FileFormat.KOBOLTSTxStructure
        Dim TblKozai() As FileFormat.KOZAIxStructure
        Dim TblMateFcCtrlx() As FileFormat.MateFcCtrlxStructure
        Dim TblMateTkCtrlx() As FileFormat.MateTkCtrlxStructure
        Dim TblRebarL1L2Ctrlx() As FileFormat.RebarL1L2CtrlxStructure
        Dim TblRolCCtrlx() As FileFormat.RolCCtrlxStructure
        Dim TblRolHCtrlx() As FileFormat.RolHCtrlxStructure
        Dim TblRolLCtrlx() As FileFormat.RolLCtrlxStructure
        Dim TblSHsteel() As FileFormat.SHsteelxStructure
        Dim TblSlabHaikinCtrlx() As FileFormat.TblSlabHaikinCtrlxStructure
        Dim TblTkPlateCtrlx() As FileFormat.TkPlateCtrlxStructure

        Dim TblViewSet() As FileFormat.ViewSetxStructure
        Dim TblViewSet3D() As FileFormat.ViewSetxStructure
        Dim TblViewSetDraw() As FileFormat.ViewSetxStructure

        Dim TblWallHaikinCtrlx() As FileFormat.TblWallHaikinCtrlxStructure
        Dim TblEstDrawBaseKozoCtrlx() As FileFormat.EstDrawBaseKozoCtrlxStructure
        Dim TblEstDrawBaseSekoCtrlx() As FileFormat.EstDrawBaseSekoCtrlxStructure
        Dim TblEstSekoTagCtrlx() As FileFormat.EstSekoTagCtrlxStructure
        Dim TblSakuzuTableMgr() As FileFormat.SakuzuTableMgrxStructure
        Dim TblAccess As FileFormat.TblAccessxStructure

        ' Each table follows the same two-step pattern: a builder returns the default rows, and
        ' the matching Write call stores them right after.
        TblBarLAx = BuildRebarTable()
        wsDb.WriteTblBarLa(TblBarLAx)
        TblBldHCtrlx = CreateStandardHSections()
        wsDb.WriteTblBldHAll(TblBldHCtrlx)
        ' BldStd, DataCheck, DefKey and EstmSet have no builder; each is written as a freshly
        ' constructed structure carrying its default field values.
        TblBldStd = New FileFormat.BLDSTDxStructure
        wsDb.WriteTblBldStd(TblBldStd)
        ' The three C tables and the three G tables further down all come from ResolveCgTable
        ' called with the same empty argument. They differ only by the table name given to
        ' WriteTblCG400490520.
        TblC400 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblC400, "TblC400")
        TblC490 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblC490, "TblC490")
        TblC520 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblC520, "TblC520")
        ' The column base writer is told which catalogue it gets by the second argument: 1 for the
        ' first default set, 2 for the second.
        TblColumnBase1 = SetDefaultColumnBase1()
        wsDb.WriteTblColumnBase(TblColumnBase1, 1)
        TblColumnBase2 = SetDefaultColumnBase2()
        wsDb.WriteTblColumnBase(TblColumnBase2, 2)
        TblConvComnCtrlx = BuildConvComnTables()
        wsDb.WriteTblConvComnAll(TblConvComnCtrlx)
        TblDataCheck = New FileFormat.DataCheckxStructure
        wsDb.WriteTblDataCheck(TblDataCheck)
        TblDefKey = New FileFormat.DEFKEYxStructure
        wsDb.WriteTblDefKey(TblDefKey)

        ' The Est*, RolC, RolL and SakuzuTableMgr writers take a second argument, passed as True
        ' in every call here. The Tbl* writers are called without one.
        TblEstMojiCtrlx = SetDefaultEstMoji()
        wsDb.WriteEstMojiAll(TblEstMojiCtrlx, True)
        TblEstMojiListCtrlx = SetDefaultEstMojiList()
        wsDb.WriteEstMojiListAll(TblEstMojiListCtrlx, True)
        TblEstmSet = New FileFormat.EstmSetxStructure
        wsDb.WriteEstmSet(TblEstmSet, True)
        TblEstOutDraCtrlx = SetDefaultEstOutDra()
        wsDb.WriteEstOutDraAll(TblEstOutDraCtrlx, True)
        TblEstOutDxfCtrlx = SetDefaultEstOutDxf()
        wsDb.WriteEstOutDxfAll(TblEstOutDxfCtrlx, True)
        TblEstOutJwcCtrlx = SetDefaultEstOutJwc()
        wsDb.WriteEstOutJwcAll(TblEstOutJwcCtrlx, True)
        TblEstPaper = CreateDefaultPaper()
        wsDb.WriteEstPaper(TblEstPaper, True)
        TblEstTmarkCtrlx = SetDefaultEstTmark()
        wsDb.WriteEstTmarkAll(TblEstTmarkCtrlx, True)
        TblEstZumenCtrlx = SetDefaultEstZumen()
        wsDb.WriteEstZumenAll(TblEstZumenCtrlx, True)

        TblG400 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblG400, "TblG400")
        TblG490 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblG490, "TblG490")
        TblG520 = ResolveCgTable("")
        wsDb.WriteTblCG400490520(TblG520, "TblG520")
        TblHighBar = GetHighBarTable()
        wsDb.WriteTblHighBar(TblHighBar)
        TblHYsteel = CreateHySectionCatalog()
        wsDb.WriteTblHYsteel(TblHYsteel)
        ' TblJtBolt was declared with upper bound 2, giving slots 0 to 2. Following the 1-based
        ' convention, only slots 1 and 2 are set, with "C" and "G", and slot 0 is left unassigned.
        TblJtBolt(1) = New FileFormat.JTBOLTxStructure("C")
        TblJtBolt(2) = New FileFormat.JTBOLTxStructure("G")
        ' This is the only table write that passes an empty string as its second argument.
        wsDb.WriteTblJtBolt(TblJtBolt, "")
        TblKoBoltST = KoboltsTxDefaults()
        wsDb.WriteTblKoBoltST(TblKoBoltST)
        TblKozai = BuildKozaiTable()
        wsDb.WriteTblKozai(TblKozai)
        TblMateFcCtrlx = SetDefaultMateFc()
        wsDb.WriteTblMateFcAll(TblMateFcCtrlx)
        TblMateTkCtrlx = SetDefaultMateTk()
        wsDb.WriteTblMateTkAll(TblMateTkCtrlx)
        ' ReDim to upper bound 1 gives slots 0 and 1. Only slot 1 is created and then filled by
        ' FillRebarTable before the whole array is written.
        ReDim TblRebarL1L2Ctrlx(1)
        TblRebarL1L2Ctrlx(1) = New FileFormat.RebarL1L2CtrlxStructure
        FillRebarTable(TblRebarL1L2Ctrlx(1))
        wsDb.WriteTblRebarL1L2All(TblRebarL1L2Ctrlx)
        TblRolCCtrlx = SetDefaultRolC()
        wsDb.WriteRolCCtrl(TblRolCCtrlx, True)
        TblRolHCtrlx = BuildDefaultRolHTable()
        wsDb.WriteTblRolHAll(TblRolHCtrlx)
        TblRolLCtrlx = SetDefaultRolL()
        wsDb.WriteRolLCtrl(TblRolLCtrlx, True)
        TblSHsteel = CreateSteelSectionTable()
        wsDb.WriteTblSHsteel(TblSHsteel)
        TblSlabHaikinCtrlx = BuildSlabHaikinTables()
        wsDb.WriteTblSlabHaikinAll(TblSlabHaikinCtrlx)

        ' This is a single 1-based entry named 標準テーブル with UseFlag "1", whose plate rows come from
        ' TkPlatexDefaults.
        ReDim TblTkPlateCtrlx(1)
        TblTkPlateCtrlx(1) = New FileFormat.TkPlateCtrlxStructure With {.TableName = "標準テーブル", _
                                                                              .UseFlag = "1", _
                                                                              .TblTkPlate = TkPlatexDefaults()}
        wsDb.WriteTblTkPlateAll(TblTkPlateCtrlx)

        ' The three view-set tables are written under indexes 0, 1 and 2, which pair with the
        ' ViewDefArrInitial, ViewDef3DInitial and ViewDefDrawInitial results respectively.
        TblViewSet = ColorTool.ViewDefArrInitial()
        TblViewSet3D = ColorTool.ViewDef3DInitial()
        TblViewSetDraw = ColorTool.ViewDefDrawInitial()
        wsDb.WriteViewSetTable(0, TblViewSet)
        wsDb.WriteViewSetTable(1, TblViewSet3D)
        wsDb.WriteViewSetTable(2, TblViewSetDraw)

        TblWallHaikinCtrlx = BuildWallHaikinTables()
        wsDb.WriteTblWallHaikinAll(TblWallHaikinCtrlx)
        TblEstDrawBaseKozoCtrlx = SetDefaultEstDrawBaseKozo()
        wsDb.WriteEstDrawBaseKozoAll(TblEstDrawBaseKozoCtrlx, True)
        TblEstDrawBaseSekoCtrlx = SetDefaultEstDrawBaseSeko()
        wsDb.WriteEstDrawBaseSekoAll(TblEstDrawBaseSekoCtrlx, True)
        TblEstSekoTagCtrlx = SetDefaultEstSekoTag()
        wsDb.WriteEstSekoTagAll(TblEstSekoTagCtrlx, True)
        ' When BasicTool.DevelopmentFlag.SakuzuTableManager is off, no SakuzuTableMgr table is
        ' written to the file at all.
        If BasicTool.DevelopmentFlag.SakuzuTableManager Then
            TblSakuzuTableMgr = CreateDefaultSakuzuTableMgr()
            wsDb.WriteSakuzuTableMgr(TblSakuzuTableMgr, True)
        End If

        ' UpdateDateTime takes the local clock at this moment, formatted with a 4-digit year,
        ' zero-padded fields and a 24-hour hour. TableVersion is fixed at 1.
        TblAccess = New FileFormat.TblAccessxStructure With {.AppName = "GarroLor", _
                                                             .AppVersion = BasicTool.SystemVersion, _
                                                             .UpdateDateTime = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), _
                                                             .UpDateUserName = "Sample Works Co.", _
                                                             .TableVersion = 1, _
                                                             .Title = "標準システムテーブル", _
                                                             .Comment = "本システムの標準システムテーブルです  "}
        wsDb.WriteTblAccess(TblAccess)
        ' This drop runs after every write above, so it is the last change this method makes to
        ' the file.
        wsDb.DropTable("ACCESS")

    End Sub
#End Region

    ''' <summary>
    ''' The built-in column base catalogues, No 1 (TblCBP, ColumnBase) and No 2 (TblCBP2,
    ''' ColumnBase2). No product rows of them are in this source, so each is the 1-based array with
    ''' only the blank slot 0; the readers then return what the table holds.
    ''' </summary>
    Public Function SetDefaultColumnBase1() As FileFormat.ColumnBasexStructure()
        ' The array literal has one element, so UBound is 0 and a loop from 1 to UBound runs zero
        ' times.
        Return New FileFormat.ColumnBasexStructure() {New FileFormat.ColumnBasexStructure}
    End Function

    Public Function SetDefaultColumnBase2() As FileFormat.ColumnBasexStructure()
        ' This is built separately from SetDefaultColumnBase1, so the arrays written as catalogue
        ' 1 and catalogue 2 are distinct instances.
        Return New FileFormat.ColumnBasexStructure() {New FileFormat.ColumnBasexStructure}
    End Function

End Module
End Namespace
