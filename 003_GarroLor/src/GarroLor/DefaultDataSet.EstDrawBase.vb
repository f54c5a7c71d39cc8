' Builds the factory-default drafting tables, tag styles, drafting-table manager rows and
' live-load table, and seeds a new job with one placeholder definition for each structural member
' kind. Each Set/Create function returns a fresh array whose filled rows start at index 1 and
' leaves index 0 unassigned, so callers must read these arrays as 1-based. The drafting, tag and
' output defaults are all titled 標準テーブル, and the manager default refers to them by that same name
' through its UseName fields. The ScadSakuzu default links back to the manager by id 1.
' SetNewJobDefaultSTA works differently: it overwrites the shared JobData arrays, writes each one
' to the job database, and collects any failures for a single dialog.
Namespace GarroLor
Partial Public Module DefaultDataSet

#Region "積算作図"

    ''' <summary>
    ''' Returns the default structural drawing layout as a one-row table covering three sections:
    ''' plan views (Fuse), axis-frame elevations (Jiku) and detail views (Shosai), plus a common
    ''' circle setting.
    ''' </summary>
    Public Function SetDefaultEstDrawBaseKozo() As FileFormat.EstDrawBaseKozoCtrlxStructure()
        Dim KozoInf() As FileFormat.EstDrawBaseKozoCtrlxStructure
        Dim i As Integer

        ' (1 - 1) + 1 evaluates to 1, so the array has indices 0 and 1; only index 1 is filled
        ' below, matching the 1-based row numbering used throughout this module.
        ReDim KozoInf((1 - 1) + 1)
        i = 1
        ' The id passed to the constructor equals the array index, so row 1 has id 1. The title
        ' 標準テーブル is the name that CreateDefaultSakuzuTableMgr uses in UseNameEstKozo.
        KozoInf(i) = New FileFormat.EstDrawBaseKozoCtrlxStructure(i, "標準テーブル", "1")
        ' CircleOnOff uses 1 for on and 0 for off, the same 0/1 convention as the BoxROnOff,
        ' AutoCalcAki and SpaceOnOff flags below.
        KozoInf(i).DrawBaseKozoCommon.CircleOnOff = 1
        KozoInf(i).DrawBaseKozoCommon.CircleD = 10
        ' Title strings keep tokens such as @FL, @DW and @XY verbatim; this code does no
        ' substitution on them.
        KozoInf(i).DrawBaseKozoFuse.Title1 = "基礎伏図"
        KozoInf(i).DrawBaseKozoFuse.Title2 = "杭伏図"
        KozoInf(i).DrawBaseKozoFuse.Title3 = "@FL 階伏図形式柱リスト"
        KozoInf(i).DrawBaseKozoFuse.Title4 = "柱芯関係図"
        KozoInf(i).DrawBaseKozoFuse.Title5 = "アンカープラン"
        KozoInf(i).DrawBaseKozoFuse.Title6 = "@FL 階柱壁 @FL 階床伏図"
        KozoInf(i).DrawBaseKozoFuse.Title7 = "@DW 階柱壁 @FL 階床伏図"
        ' Plan views default to scale 100 and axis frames also use 100, while details use 30, so
        ' changing one section's scale does not affect the others.
        KozoInf(i).DrawBaseKozoFuse.Scale = 100
        KozoInf(i).DrawBaseKozoFuse.BoxROnOff = 1
        KozoInf(i).DrawBaseKozoFuse.TitleHeight = 10
        ' AutoCalcAki is on, and the four Aki margins (L, D, R, U for left, bottom, right, top)
        ' are still given explicit values of 20.
        KozoInf(i).DrawBaseKozoFuse.AutoCalcAki = 1
        KozoInf(i).DrawBaseKozoFuse.AkiL = 20
        KozoInf(i).DrawBaseKozoFuse.AkiD = 20
        KozoInf(i).DrawBaseKozoFuse.AkiR = 20
        KozoInf(i).DrawBaseKozoFuse.AkiU = 20
        ' Only the left and bottom sides reserve name and dimension space (SpaceOnOff 1); right
        ' and top are off. Their Tname and Sunpo widths are still set to 20, so turning those
        ' sides on later has a usable width.
        KozoInf(i).DrawBaseKozoFuse.SpaceOnOffL = 1
        KozoInf(i).DrawBaseKozoFuse.TnameAreaL = 20
        KozoInf(i).DrawBaseKozoFuse.SunpoAreaL = 20
        KozoInf(i).DrawBaseKozoFuse.SpaceOnOffD = 1
        KozoInf(i).DrawBaseKozoFuse.TnameAreaD = 20
        KozoInf(i).DrawBaseKozoFuse.SunpoAreaD = 20
        KozoInf(i).DrawBaseKozoFuse.SpaceOnOffR = 0
        KozoInf(i).DrawBaseKozoFuse.TnameAreaR = 20
        KozoInf(i).DrawBaseKozoFuse.SunpoAreaR = 20
        KozoInf(i).DrawBaseKozoFuse.SpaceOnOffU = 0
        KozoInf(i).DrawBaseKozoFuse.TnameAreaU = 20
        KozoInf(i).DrawBaseKozoFuse.SunpoAreaU = 20
        ' The axis-frame section mirrors the plan layout with two differences: it has no BoxROnOff
        ' and it has a single title. Its bottom margin AkiD is 40 instead of 20.
        KozoInf(i).DrawBaseKozoJiku.Title1 = "@XY 通り軸組図"
        KozoInf(i).DrawBaseKozoJiku.Scale = 100
        KozoInf(i).DrawBaseKozoJiku.TitleHeight = 10
        KozoInf(i).DrawBaseKozoJiku.AutoCalcAki = 1
        KozoInf(i).DrawBaseKozoJiku.AkiL = 20
        KozoInf(i).DrawBaseKozoJiku.AkiD = 40
        KozoInf(i).DrawBaseKozoJiku.AkiR = 20
        KozoInf(i).DrawBaseKozoJiku.AkiU = 20
        KozoInf(i).DrawBaseKozoJiku.SpaceOnOffL = 1
        KozoInf(i).DrawBaseKozoJiku.TnameAreaL = 20
        KozoInf(i).DrawBaseKozoJiku.SunpoAreaL = 20
        KozoInf(i).DrawBaseKozoJiku.SpaceOnOffD = 1
        KozoInf(i).DrawBaseKozoJiku.TnameAreaD = 20
        KozoInf(i).DrawBaseKozoJiku.SunpoAreaD = 20
        KozoInf(i).DrawBaseKozoJiku.SpaceOnOffR = 0
        KozoInf(i).DrawBaseKozoJiku.TnameAreaR = 20
        KozoInf(i).DrawBaseKozoJiku.SunpoAreaR = 20
        KozoInf(i).DrawBaseKozoJiku.SpaceOnOffU = 0
        KozoInf(i).DrawBaseKozoJiku.TnameAreaU = 20
        KozoInf(i).DrawBaseKozoJiku.SunpoAreaU = 20
        ' The detail section uses the larger bottom margin of 40 like Jiku. Its left name and
        ' dimension areas are widened to 25, while the other sides stay at 20.
        KozoInf(i).DrawBaseKozoShosai.Title1 = "@XY 通り配筋詳細図"
        KozoInf(i).DrawBaseKozoShosai.Title2 = "@XY 通り鉄骨詳細図"
        KozoInf(i).DrawBaseKozoShosai.Scale = 30
        KozoInf(i).DrawBaseKozoShosai.TitleHeight = 10
        KozoInf(i).DrawBaseKozoShosai.AutoCalcAki = 1
        KozoInf(i).DrawBaseKozoShosai.AkiL = 20
        KozoInf(i).DrawBaseKozoShosai.AkiD = 40
        KozoInf(i).DrawBaseKozoShosai.AkiR = 20
        KozoInf(i).DrawBaseKozoShosai.AkiU = 20
        KozoInf(i).DrawBaseKozoShosai.SpaceOnOffL = 1
        KozoInf(i).DrawBaseKozoShosai.TnameAreaL = 25
        KozoInf(i).DrawBaseKozoShosai.SunpoAreaL = 25
        KozoInf(i).DrawBaseKozoShosai.SpaceOnOffD = 1
        KozoInf(i).DrawBaseKozoShosai.TnameAreaD = 20
        KozoInf(i).DrawBaseKozoShosai.SunpoAreaD = 20
        KozoInf(i).DrawBaseKozoShosai.SpaceOnOffR = 0
        KozoInf(i).DrawBaseKozoShosai.TnameAreaR = 20
        KozoInf(i).DrawBaseKozoShosai.SunpoAreaR = 20
        KozoInf(i).DrawBaseKozoShosai.SpaceOnOffU = 0
        KozoInf(i).DrawBaseKozoShosai.TnameAreaU = 20
        KozoInf(i).DrawBaseKozoShosai.SunpoAreaU = 20

        Return KozoInf

    End Function

    ''' <summary>
    ''' Returns the default construction drawing layout as a one-row table with a plan section
    ''' (Fuse) and a section-view section (Danmen). Both use scale 50, and the side margin and area
    ''' scheme matches the structural defaults.
    ''' </summary>
    Public Function SetDefaultEstDrawBaseSeko() As FileFormat.EstDrawBaseSekoCtrlxStructure()
        Dim SekoInf() As FileFormat.EstDrawBaseSekoCtrlxStructure
        Dim i As Integer

        ReDim SekoInf((1 - 1) + 1)
        i = 1
        SekoInf(i) = New FileFormat.EstDrawBaseSekoCtrlxStructure(i, "標準テーブル", "1")
        ' Title1 and Title2 are the same string; they are stored as separate fields and are
        ' independently editable.
        SekoInf(i).DrawBaseSekoFuse.Title1 = "@FL 階躯体図"
        SekoInf(i).DrawBaseSekoFuse.Title2 = "@FL 階躯体図"
        SekoInf(i).DrawBaseSekoFuse.Title3 = "@FL 階柱壁  @FL 階床鉄骨伏図"
        SekoInf(i).DrawBaseSekoFuse.Title4 = "@DW 階柱壁  @FL 階床鉄骨伏図"
        SekoInf(i).DrawBaseSekoFuse.Scale = 50
        SekoInf(i).DrawBaseSekoFuse.BoxROnOff = 1
        SekoInf(i).DrawBaseSekoFuse.TitleHeight = 10
        SekoInf(i).DrawBaseSekoFuse.AutoCalcAki = 1
        SekoInf(i).DrawBaseSekoFuse.AkiL = 20
        SekoInf(i).DrawBaseSekoFuse.AkiD = 20
        SekoInf(i).DrawBaseSekoFuse.AkiR = 20
        SekoInf(i).DrawBaseSekoFuse.AkiU = 20
        SekoInf(i).DrawBaseSekoFuse.SpaceOnOffL = 1
        SekoInf(i).DrawBaseSekoFuse.TnameAreaL = 20
        SekoInf(i).DrawBaseSekoFuse.SunpoAreaL = 20
        SekoInf(i).DrawBaseSekoFuse.SpaceOnOffD = 1
        SekoInf(i).DrawBaseSekoFuse.TnameAreaD = 20
        SekoInf(i).DrawBaseSekoFuse.SunpoAreaD = 20
        SekoInf(i).DrawBaseSekoFuse.SpaceOnOffR = 0
        SekoInf(i).DrawBaseSekoFuse.TnameAreaR = 20
        SekoInf(i).DrawBaseSekoFuse.SunpoAreaR = 20
        SekoInf(i).DrawBaseSekoFuse.SpaceOnOffU = 0
        SekoInf(i).DrawBaseSekoFuse.TnameAreaU = 20
        SekoInf(i).DrawBaseSekoFuse.SunpoAreaU = 20
        ' Danmen has three titles and, like the structural elevation sections, a bottom margin of
        ' 40.
        SekoInf(i).DrawBaseSekoDanmen.Title1 = "@XY 施工断面図（基礎）"
        SekoInf(i).DrawBaseSekoDanmen.Title2 = "@XY 施工断面図"
        SekoInf(i).DrawBaseSekoDanmen.Title3 = "@XY 通り鉄骨軸組図"
        SekoInf(i).DrawBaseSekoDanmen.Scale = 50
        SekoInf(i).DrawBaseSekoDanmen.TitleHeight = 10
        SekoInf(i).DrawBaseSekoDanmen.AutoCalcAki = 1
        SekoInf(i).DrawBaseSekoDanmen.AkiL = 20
        SekoInf(i).DrawBaseSekoDanmen.AkiD = 40
        SekoInf(i).DrawBaseSekoDanmen.AkiR = 20
        SekoInf(i).DrawBaseSekoDanmen.AkiU = 20
        SekoInf(i).DrawBaseSekoDanmen.SpaceOnOffL = 1
        SekoInf(i).DrawBaseSekoDanmen.TnameAreaL = 20
        SekoInf(i).DrawBaseSekoDanmen.SunpoAreaL = 20
        SekoInf(i).DrawBaseSekoDanmen.SpaceOnOffD = 1
        SekoInf(i).DrawBaseSekoDanmen.TnameAreaD = 20
        SekoInf(i).DrawBaseSekoDanmen.SunpoAreaD = 20
        SekoInf(i).DrawBaseSekoDanmen.SpaceOnOffR = 0
        SekoInf(i).DrawBaseSekoDanmen.TnameAreaR = 20
        SekoInf(i).DrawBaseSekoDanmen.SunpoAreaR = 20
        SekoInf(i).DrawBaseSekoDanmen.SpaceOnOffU = 0
        SekoInf(i).DrawBaseSekoDanmen.TnameAreaU = 20
        SekoInf(i).DrawBaseSekoDanmen.SunpoAreaU = 20

        Return SekoInf

    End Function

#Region "基礎タグPref"

    ''' <summary>
    ''' Returns the default tag style table with one row covering six tag kinds: foundation, RC
    ''' beam, steel beam, slab, a fifth kind (Teiban) and openings (Kaiko).
    ''' </summary>
    Public Function SetDefaultEstSekoTag() As FileFormat.EstSekoTagCtrlxStructure()
        Dim TagInf() As FileFormat.EstSekoTagCtrlxStructure
        Dim i As Integer

        ReDim TagInf((1 - 1) + 1)
        i = 1
        TagInf(i) = New FileFormat.EstSekoTagCtrlxStructure(i, "標準テーブル", "1")
        ' Kind numbers run 1 to 6 in the order the tag groups are filled here, so each group
        ' carries a distinct Kind.
        TagInf(i).TagKiso.Kind = 1
        TagInf(i).TagKiso.MojiSizeB = 2
        TagInf(i).TagKiso.MojiSizeS = 2
        TagInf(i).TagKiso.MojiSizeN = 2
        TagInf(i).TagKiso.TagStyle = 1
        ' TagStyleSunpo (0.3) is set only for the foundation and slab tags. The other groups leave
        ' it at the value the constructor gives.
        TagInf(i).TagKiso.TagStyleSunpo = 0.3
        TagInf(i).TagKiso.T1 = 5
        TagInf(i).TagKiso.T2 = 8
        TagInf(i).TagKiso.H1 = 3.25
        TagInf(i).TagKiso.H2 = 3.25
        TagInf(i).TagKiso.I1 = 1.0
        TagInf(i).TagKiso.I2 = 5.0
        TagInf(i).TagRcHari.Kind = 2
        TagInf(i).TagRcHari.MojiSizeB = 2
        TagInf(i).TagRcHari.MojiSizeS = 2
        TagInf(i).TagRcHari.MojiSizeN = 2
        TagInf(i).TagRcHari.TagStyle = 1
        ' The RC beam tag is the only group whose ItemType is 1; the steel beam, slab and Teiban
        ' groups set 0.
        TagInf(i).TagRcHari.ItemType = 1
        TagInf(i).TagRcHari.T1 = 5
        TagInf(i).TagRcHari.T2 = 8
        TagInf(i).TagRcHari.H1 = 3.25
        TagInf(i).TagRcHari.H2 = 3.25
        TagInf(i).TagRcHari.H3 = 3.25
        TagInf(i).TagRcHari.H4 = 3.25
        TagInf(i).TagRcHari.I1 = 1.0
        TagInf(i).TagSHari.Kind = 3
        TagInf(i).TagSHari.MojiSizeB = 2
        TagInf(i).TagSHari.MojiSizeS = 2
        TagInf(i).TagSHari.MojiSizeN = 2
        TagInf(i).TagSHari.TagStyle = 1
        TagInf(i).TagSHari.ItemType = 0
        TagInf(i).TagSHari.T1 = 13
        TagInf(i).TagSHari.H1 = 3.25
        TagInf(i).TagSHari.H2 = 3.25
        TagInf(i).TagSHari.H3 = 3.25
        TagInf(i).TagSHari.I1 = 1.0
        TagInf(i).TagSlab.Kind = 4
        TagInf(i).TagSlab.MojiSizeB = 2
        TagInf(i).TagSlab.MojiSizeS = 2
        TagInf(i).TagSlab.MojiSizeN = 2
        TagInf(i).TagSlab.TagStyle = 1
        TagInf(i).TagSlab.TagStyleSunpo = 0.3
        TagInf(i).TagSlab.ItemType = 0
        ' ItemOnOff1 is explicitly turned off for the slab and Teiban tags, and it is the only
        ' field of that kind set in this table.
        TagInf(i).TagSlab.ItemOnOff1 = 0
        TagInf(i).TagSlab.T1 = 5
        TagInf(i).TagSlab.T2 = 8
        TagInf(i).TagSlab.H1 = 3.25
        TagInf(i).TagSlab.H2 = 3.25
        TagInf(i).TagTeiban.Kind = 5
        TagInf(i).TagTeiban.MojiSizeB = 2
        TagInf(i).TagTeiban.MojiSizeS = 2
        TagInf(i).TagTeiban.MojiSizeN = 2
        TagInf(i).TagTeiban.TagStyle = 1
        TagInf(i).TagTeiban.ItemType = 0
        TagInf(i).TagTeiban.ItemOnOff1 = 0
        TagInf(i).TagTeiban.T1 = 5
        TagInf(i).TagTeiban.T2 = 8
        TagInf(i).TagTeiban.H1 = 3.25
        TagInf(i).TagTeiban.H2 = 3.25
        TagInf(i).TagKaiko.Kind = 6
        TagInf(i).TagKaiko.MojiSizeB = 2
        TagInf(i).TagKaiko.MojiSizeS = 2
        TagInf(i).TagKaiko.MojiSizeN = 2
        ' The opening tag sets no TagStyle or ItemType, only text sizes, T1 of 13 and I1 of 1.0.
        TagInf(i).TagKaiko.T1 = 13
        TagInf(i).TagKaiko.I1 = 1.0

        Return TagInf

    End Function

#End Region

#Region "積算作図テーブル管理"
    ''' <summary>
    ''' Returns the default drafting-table manager row. It bundles which named table each drafting
    ''' category uses, so the names below must match the titles of the default tables built in this
    ''' module.
    ''' </summary>
    Friend Function CreateDefaultSakuzuTableMgr() As FileFormat.SakuzuTableMgrxStructure()
        Dim MinifileInf() As FileFormat.SakuzuTableMgrxStructure
        Dim i As Integer

        ReDim MinifileInf((1 - 1) + 1)
        i = 1
        ' Row id 1 is passed with a title, a comment, the flag "1", and the manager's table
        ' version constant, so a stored row can carry the version it was written under.
        MinifileInf(i) = New FileFormat.SakuzuTableMgrxStructure(i,
                                                          "標準作図設定管理",
                                                          "出荷時の作図設定",
                                                          "1",
                                                          FileFormat.SakuzuTableMgrxTableVersion)
        MinifileInf(i).UseNameEstMoji = "標準テーブル"
        ' The T-mark table is the only entry that names 営繕協会テーブル instead of 標準テーブル.
        MinifileInf(i).UseNameEstTmark = "営繕協会テーブル"
        MinifileInf(i).UseNameEstDanList = "標準テーブル"
        MinifileInf(i).UseNameEstMojiList = "標準テーブル"
        MinifileInf(i).UseNameEstKozo = "標準テーブル"
        MinifileInf(i).UseNameEstSeko = "標準テーブル"
        MinifileInf(i).UseNameEstSekoTag = "標準テーブル"
        MinifileInf(i).UseNameEstOutDxf = "標準テーブル"
        MinifileInf(i).UseNameEstOutDracad = "標準テーブル"
        MinifileInf(i).UseNameEstOutJwcad = "標準テーブル"
        ' UseNameScadSakuzuTable matches the St3Title set in CreateDefaultScadSakuzu, which links
        ' the manager to that default row.
        MinifileInf(i).UseNameScadSakuzuTable = "標準テーブル"
        ' NewJobSakuzuTableName repeats this row's own title from the constructor, so a new job
        ' selects this manager row by name.
        MinifileInf(i).NewJobSakuzuTableName = "標準作図設定管理"

        Return MinifileInf

    End Function

    ''' <summary>
    ''' Returns the default ScadSakuzu row. It points back to the manager row through
    ''' SakuzuTableMgrID and reuses the 標準テーブル name.
    ''' </summary>
    Friend Function CreateDefaultScadSakuzu() As FileFormat.ScadSakuzuCtrlxStructure()
        Dim MinifileInf() As FileFormat.ScadSakuzuCtrlxStructure
        Dim i As Integer

        ReDim MinifileInf((1 - 1) + 1)
        i = 1
        ' Unlike the other tables, this one is built with the parameterless constructor, so the
        ' id, title and use flag are assigned as fields below instead of being passed as
        ' arguments.
        MinifileInf(i) = New FileFormat.ScadSakuzuCtrlxStructure
        MinifileInf(i).TblID = 1
        MinifileInf(i).St3Title = "標準テーブル"
        MinifileInf(i).St3Comment = "SIRCAD出荷時の標準作図設定"
        ' St3FileName is left empty in the default row.
        MinifileInf(i).St3FileName = ""
        MinifileInf(i).MgrTableName = "標準テーブル"
        MinifileInf(i).MgrTableComment = "SIRCAD出荷時の標準作図設定"
        ' SakuzuTableMgrID 1 is the id given to the single row that CreateDefaultSakuzuTableMgr
        ' builds.
        MinifileInf(i).SakuzuTableMgrID = 1
        MinifileInf(i).UseFlag = "1"

        Return MinifileInf

    End Function

#End Region
#End Region

#Region "荷重表"

    ''' <summary>
    ''' Returns the default live-load table, with one row per room usage labelled in Fugo and four
    ''' load values for beam, slab, frame and seismic design.
    ''' </summary>
    Public Function SetDefaultLiveLoadSTA() As FileFormat.LiveLoadSTAxStructure()
        ' Dim (7) allocates indices 0 to 7; rows 1 to 7 are filled and index 0 stays unassigned,
        ' keeping the 1-based layout.
        Dim RtnLoadSTA(7) As FileFormat.LiveLoadSTAxStructure
        Dim i As Integer

        i = 1
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "居室、寝室、病室"}
        With RtnLoadSTA(i)
            ' In every row the beam and slab loads are equal, and each row decreases from beam to
            ' frame to seismic. For example, row 2 gives 2900 ≥ 1800 ≥ 800.
            .LiveLoadBeam = 1800
            .LiveLoadSlab = 1800
            .LiveLoadFrame = 1300
            .LiveLoadSeismic = 600
        End With

        i = 2
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "事務室"}
        With RtnLoadSTA(i)
            .LiveLoadBeam = 2900
            .LiveLoadSlab = 2900
            .LiveLoadFrame = 1800
            .LiveLoadSeismic = 800
        End With

        i = 3
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "教室"}
        With RtnLoadSTA(i)
            .LiveLoadBeam = 2300
            .LiveLoadSlab = 2300
            .LiveLoadFrame = 2100
            .LiveLoadSeismic = 1100
        End With

        i = 4
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "百貨店、店舗の売場"}
        With RtnLoadSTA(i)
            .LiveLoadBeam = 2900
            .LiveLoadSlab = 2900
            .LiveLoadFrame = 2400
            .LiveLoadSeismic = 1300
        End With

        i = 5
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "客席、集会室（固定席）"}
        With RtnLoadSTA(i)
            .LiveLoadBeam = 2900
            .LiveLoadSlab = 2900
            .LiveLoadFrame = 2600
            .LiveLoadSeismic = 1600
        End With

        i = 6
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "客席、集会室（その他）"}
        With RtnLoadSTA(i)
            .LiveLoadBeam = 3500
            .LiveLoadSlab = 3500
            .LiveLoadFrame = 3200
            .LiveLoadSeismic = 2100
        End With

        i = 7
        RtnLoadSTA(i) = New FileFormat.LiveLoadSTAxStructure With {.Fugo = "車庫、自動車通路"}
        With RtnLoadSTA(i)
            ' Garages and car aisles carry the largest beam and slab load in the table (5400).
            ' Their seismic value of 2000 is below that of row 6 (2100), so no column is sorted by
            ' usage order.
            .LiveLoadBeam = 5400
            .LiveLoadSlab = 5400
            .LiveLoadFrame = 3900
            .LiveLoadSeismic = 2000
        End With

        Return RtnLoadSTA

    End Function

#End Region

    ''' <summary>
    ''' Seeds a new job with exactly one default definition each for foundation, column, foundation
    ''' girder, foundation beam, wall and slab. Each definition is written to the job file, and all
    ''' write errors are reported together. Nspz sets the column's top floor.
    ''' </summary>
    Public Sub SetNewJobDefaultSTA(Nspz As Integer)
        ' The database is bound to the current JobFile. The empty second argument is passed as
        ' given.
        Dim db As New Database(JobFile, "")
        Dim rtn As Integer
        Dim rtnMsg As New List(Of String)

        ' AutoAccess is turned off before Open and restored to True only after Close, so the six
        ' writes run inside one explicitly opened session.
        db.AutoAccess = False
        db.Open()

        ' ReDim without Preserve discards whatever the job held for this kind, so afterwards
        ' JobData.FFFSTA holds only the new entry at index 1.
        ReDim JobData.FFFSTA(1)
        JobData.FFFSTA(1) = New FileFormat.FFFSTAxStructure With {
            .Fugo = "F0", .Type = 0, .DXY = "X", .BB1 = 1600, .BB2 = 1600, .FH1 = 700, .FH2 = 700, .STE = 50, .GRI = 60,
            .DKIN = New FileFormat.FFFSTAxStructure.FFFSTAxTEKKIN With {.YNUM = 2, .YKEI = "D13", .TNUM = 2, .TKEI = "D13"},
            .UKIN = New FileFormat.FFFSTAxStructure.FFFSTAxTEKKIN With {.YNUM = 2, .YKEI = "D13", .TNUM = 2, .TKEI = "D13"},
            .CX = 600.0#, .CY = 600.0#, .Typ = "", .KSOU = "1", .KLVL = 0.0#, .ActiveFlag = 0
        }
        rtn = db.WriteFFFSTA(JobData.FFFSTA, False)
        ' A nonzero return code marks a failed write. The message is queued with a label naming
        ' the definition, and the remaining writes still run.
        If rtn <> 0 Then
            rtnMsg.Add("基礎定義：" & db.GetErrorMsg(rtn))
        End If

        ReDim JobData.CCCSTA(1)
        ' The column spans floor Bkai 1 up to Tkai Nspz; for example, with Nspz = 5, C0 covers
        ' floors 1 to 5.
        JobData.CCCSTA(1) = New FileFormat.CCCSTAxStructure With {
            .Bkai = 1,
            .Tkai = Nspz,
            .Fugo = "C0",
            .ST = 3, .KEIJYO = "1",
            .DX = 1000.0#, .DY = 1000.0#,
            .TypeRC = "A",
            .TKIN = New FileFormat.CCCSTAxStructure.RCCSTAxMAINTEK With {.FKEI = "D25", .x1futo = 2, .y1futo = 2},
            .BKIN = New FileFormat.CCCSTAxStructure.RCCSTAxMAINTEK With {.FKEI = "D25", .x1futo = 2, .y1futo = 2},
            .THOOP = New FileFormat.CCCSTAxStructure.RCCSTAxHOOP With {.KEI = "D13", .XNUM = 2, .YNUM = 2, .TYPS = "", .PIT = 100.0#},
            .BHOOP = New FileFormat.CCCSTAxStructure.RCCSTAxHOOP With {.KEI = "D13", .XNUM = 2, .YNUM = 2, .TYPS = "", .PIT = 100.0#},
            .TypeS = "A", .TPat = "C", .TCFT = "",
            .TXShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {.KEI = "H", .HH = 500.0#, .BB = 200.0#, .TW = 10.0#, .TF = 16.0#, .RR = 20.0#, .MM = 1},
            .TYShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {.KEI = "H", .HH = 500.0#, .BB = 200.0#, .TW = 10.0#, .TF = 16.0#, .RR = 20.0#, .MM = 1},
            .BPat = "C", .BCFT = "",
            .BXShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {.KEI = "H", .HH = 500.0#, .BB = 200.0#, .TW = 10.0#, .TF = 16.0#, .RR = 20.0#, .MM = 1},
            .BYShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {.KEI = "H", .HH = 500.0#, .BB = 200.0#, .TW = 10.0#, .TF = 16.0#, .RR = 20.0#, .MM = 1},
            .TOSI = "X", .ActiveFlag = 0
        }
        rtn = db.WriteCCCSTA(JobData.CCCSTA, False)
        If rtn <> 0 Then
            rtnMsg.Add("柱定義：" & db.GetErrorMsg(rtn))
        End If

        ReDim JobData.FGGSTA(1)
        ' The foundation girder FG0 and the foundation beam FB0 use the same GGGSTAxStructure and
        ' identical dimensions. They differ only in Fugo and KIND, and in the write call used for
        ' each.
        JobData.FGGSTA(1) = New FileFormat.GGGSTAxStructure With {
            .Fugo = "FG0", .KIND = "FGG", .StageNumber = 1, .TypeRC = "A",
            .LeftBottomWidth = 350.0#, .LeftDeckDepth = 700.0#,
            .CenterBottomWidth = 350.0#, .CenterDeckDepth = 700.0#,
            .RightBottomWidth = 350.0#, .RightDeckDepth = 700.0#,
            .LTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .CTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .RTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .LeftStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .CSTP = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .RightStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .StiffenerCount = 1, .HARD = 1, .HARK = "D10", .ActiveFlag = 0
        }
        ' Foundation girders go through WriteGGGSTA with a leading 3 and a trailing False, while
        ' foundation beams at 433 use WriteBBBSTA with no trailing flag.
        rtn = db.WriteGGGSTA(3, JobData.FGGSTA, False)
        If rtn <> 0 Then
            rtnMsg.Add("基礎梁定義：" & db.GetErrorMsg(rtn))
        End If

        ReDim JobData.FBBSTA(1)
        JobData.FBBSTA(1) = New FileFormat.GGGSTAxStructure With {
            .Fugo = "FB0", .KIND = "FBB", .StageNumber = 1, .TypeRC = "A",
            .LeftBottomWidth = 350.0#, .LeftDeckDepth = 700.0#,
            .CenterBottomWidth = 350.0#, .CenterDeckDepth = 700.0#,
            .RightBottomWidth = 350.0#, .RightDeckDepth = 700.0#,
            .LTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .CTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .RTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {.FKEI = "D25", .u1futo = 2, .d1futo = 2},
            .LeftStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .CSTP = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .RightStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {.KEI = "D13", .NUM = 2, .TYPS = "", .PIT = 200.0#},
            .StiffenerCount = 1, .HARD = 1, .HARK = "D10", .ActiveFlag = 0
        }
        rtn = db.WriteBBBSTA(3, JobData.FBBSTA)
        If rtn <> 0 Then
            rtnMsg.Add("基礎小梁定義：" & db.GetErrorMsg(rtn))
        End If

        ReDim JobData.WWWSTA(1)
        ' The wall W0 uses D10 bars at pitch 200 for all four bar sets, with UpperLength 150.
        JobData.WWWSTA(1) = New FileFormat.WWWSTAxStructure With {
            .Fugo = "W0", .KIND = "WWW", .Position = "O", .UpperLength = 150.0#,
            .HeadType = "D",
            .TOTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .BottomOuterPlate = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .TITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .BottomInnerPlate = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .ActiveFlag = 0
        }
        rtn = db.WriteWWWSTA(1, JobData.WWWSTA)
        If rtn <> 0 Then
            rtnMsg.Add("一般壁定義：" & db.GetErrorMsg(rtn))
        End If

        ReDim JobData.SSSSTA(1)
        ' The slab S0 uses the same D10 at pitch 200 for all eight bar sets, and its deck fields
        ' are zeroed.
        JobData.SSSSTA(1) = New FileFormat.SSSSTAxStructure With {
            .Fugo = "S0", .SteelKind = "1", .ATU = 150.0#, .HeadType = "D", .HOKO = "M",
            .MEUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .MEDTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .MCUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .CenterLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .SEUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .SEDTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .SCUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .SideCenterLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {.KEI1 = "D10", .PIT = 200.0#},
            .HN1ATU = 150.0#, .Haunch2UpperLength = 150.0#, .ActiveFlag = 0,
            .DeckDepth = 0, .DeckPit = 0, .DeckWay = 0
        }
        rtn = db.WriteSSSSTA(JobData.SSSSTA)
        If rtn <> 0 Then
            rtnMsg.Add("一般スラブ定義：" & db.GetErrorMsg(rtn))
        End If

        ' Errors are shown once, in a single dialog listing every failed definition under the job
        ' name; nothing is shown if all six writes succeed.
        If rtnMsg.Count > 0 Then
            DbErrorMessageShowDialog(JobName, rtnMsg)
        End If

        ' The database is closed before AutoAccess is restored, reversing the setup order at the
        ' start of the method.
        db.Close()
        db.AutoAccess = True
        db = Nothing

    End Sub
End Module
End Namespace
