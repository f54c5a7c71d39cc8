' Saves a building-standard settings structure into the SQLite database with one InsertBldstdItem
' call per setting. Each call passes a dotted key name, the value as text and a type tag.
' WriteBLDSTD runs the whole flow: it opens the connection if AutoAccess is set, calls
' CreateBldstdTable, then writes every field in a fixed order. It then closes the connection under
' AutoAccess and calls UpdateJobInfo and WriteArrays(True), but only if the last insert returned
' 0. AutoAccess is the shared state that decides whether this method owns the open/close pair or
' leaves it to the caller.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns the result code of the final InsertBldstdItem call, or 0 when wdata is Nothing. A
    ''' nonzero return also means the job-info update and WriteArrays are skipped.
    ''' </summary>
    Public Function WriteBLDSTD(wdata As FileFormat.BLDSTDxStructure) As Integer

        ' With AutoAccess on, the method opens here and closes on both exit paths, so table
        ' creation and all inserts share one open connection. With AutoAccess off it neither opens
        ' nor closes, and the connection state is left to the caller.
        If Me.AutoAccess Then Me.Open()

        ' This runs before the Nothing check, so CreateBldstdTable is called even when there is
        ' nothing to write.
        Call Me.CreateBldstdTable()

        '記録を書き込み
        Dim ret As Integer
        ' ret still holds its default of 0 here. A Nothing input therefore returns the same code a
        ' successful write gives, yet UpdateJobInfo and WriteArrays at the end are never reached
        ' on this path.
        If wdata Is Nothing Then
            ' This Close mirrors the Open above on the early exit; without it an AutoAccess
            ' connection would stay open after the return.
            If Me.AutoAccess Then Me.Close()
            Return ret
        End If

        ' Each call passes the key name, the value as text, a type tag and an empty string as the
        ' fourth argument. Every call overwrites ret, so earlier results are not kept and only the
        ' code from the last call reaches the check near the end. For a Boolean, CStr gives "True"
        ' or "False", stored under the "Boolean" tag.
        ret = Me.InsertBldstdItem("Kutai.WallStretch",
                           CStr(wdata.Kutai.WallStretch),
                           "Boolean", "")

        ' Nested members are flattened into dotted keys, e.g. wdata.Kutai.PileStretch.Girder is
        ' stored under "Kutai.PileStretch.Girder". The key is a literal string, so renaming a
        ' property leaves the stored key unchanged, while editing a literal changes the name any
        ' reader must look up.
        ret = Me.InsertBldstdItem("Kutai.PileStretch.Girder",
                           CStr(wdata.Kutai.PileStretch.Girder),
                           "Boolean", "")

        ret = Me.InsertBldstdItem("Kutai.PileStretch.Beam",
                           CStr(wdata.Kutai.PileStretch.Beam),
                           "Boolean", "")

        ret = Me.InsertBldstdItem("Kutai.PileStretch.Slab",
                           CStr(wdata.Kutai.PileStretch.Slab),
                           "Boolean", "")

        ret = Me.InsertBldstdItem("Kutai.Diaphragm",
                           CStr(wdata.Kutai.Diaphragm),
                           "Boolean", "")

        ' Integer values pass through CStr with no decimal part, e.g. 3 becomes "3", and are
        ' tagged "Integer".
        ret = Me.InsertBldstdItem("Kutai.PinAki",
                           CStr(wdata.Kutai.PinAki),
                           "Integer", "")

        ret = Me.InsertBldstdItem("Kutai.Chihanryoku",
                           CStr(wdata.Kutai.Chihanryoku),
                           "Integer", "")

        ' CStr on a Double formats with the current culture. So 12.5 is written as "12.5" where
        ' the decimal separator is a period, but as "12,5" where it is a comma. Code that parses
        ' the "Double" rows has to use a matching culture.
        ret = Me.InsertBldstdItem("Kutai.BuzaiConnectDist",
                           CStr(wdata.Kutai.BuzaiConnectDist),
                           "Double", "")

        '筋共通
        ret = Me.InsertBldstdItem("Rebar.SiguHoop.Pitch",
                           CStr(wdata.Rebar.SiguHoop.Pitch),
                           "Double", "")
        ' Members passed without CStr are sent through as they are and tagged "String".
        ret = Me.InsertBldstdItem("Rebar.SiguHoop.Mate",
                           wdata.Rebar.SiguHoop.Mate,
                           "String", "")
        ' Rebar.GBtmAnchor is its own key, separate from the GBtmAnc.Top and GBtmAnc.Btm rows
        ' written later, even though the names look alike.
        ret = Me.InsertBldstdItem("Rebar.GBtmAnchor",
                           CStr(wdata.Rebar.GBtmAnchor),
                           "Integer", "")
        ' CTopHook is written as an Integer row like GBtmAnchor above. The Rebar block mixes
        ' Double, String and Integer tags, so each key must be read back by its own tag.
        ret = Me.InsertBldstdItem("Rebar.CTopHook",
                           CStr(wdata.Rebar.CTopHook),
                           "Integer", "")

        '柱の定着
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.MinKei",
                           CStr(wdata.Rebar.ColumnTeichaku.MinKei),
                           "Integer", "")
        ' Each array element gets its own row, with the index written into the key text, so
        ' "Rebar.ColumnTeichaku.U(1)" holds element 1. For U, D, L and R only indices 1 and 2 are
        ' written, and no other element of these arrays is stored.
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.U(1)",
                           wdata.Rebar.ColumnTeichaku.U(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.U(2)",
                           wdata.Rebar.ColumnTeichaku.U(2),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.D(1)",
                           wdata.Rebar.ColumnTeichaku.D(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.D(2)",
                           wdata.Rebar.ColumnTeichaku.D(2),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.L(1)",
                           wdata.Rebar.ColumnTeichaku.L(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.L(2)",
                           wdata.Rebar.ColumnTeichaku.L(2),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.R(1)",
                           wdata.Rebar.ColumnTeichaku.R(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.R(2)",
                           wdata.Rebar.ColumnTeichaku.R(2),
                           "String", "")
        ' Cir is a single value, not indexed like the U/D/L/R pairs above, and is stored under the
        ' "String" tag.
        ret = Me.InsertBldstdItem("Rebar.ColumnTeichaku.Cir",
                           wdata.Rebar.ColumnTeichaku.Cir,
                           "String", "")

        '大梁の定着
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.MinKei",
                           CStr(wdata.Rebar.GirderTeichaku.MinKei),
                           "Integer", "")
        ' The girder anchorage arrays are written for indices 1 to 3, one more slot than the
        ' column arrays, so the two groups do not share a key layout.
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.U(1)",
                           wdata.Rebar.GirderTeichaku.U(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.U(2)",
                           wdata.Rebar.GirderTeichaku.U(2),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.U(3)",
                           wdata.Rebar.GirderTeichaku.U(3),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.D(1)",
                           wdata.Rebar.GirderTeichaku.D(1),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.D(2)",
                           wdata.Rebar.GirderTeichaku.D(2),
                           "String", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.D(3)",
                           wdata.Rebar.GirderTeichaku.D(3),
                           "String", "")
        ' Top and Btm are written as Integer rows, while the U and D entries just above are String
        ' rows.
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.Top",
                           CStr(wdata.Rebar.GirderTeichaku.Top),
                           "Integer", "")
        ret = Me.InsertBldstdItem("Rebar.GirderTeichaku.Btm",
                           CStr(wdata.Rebar.GirderTeichaku.Btm),
                           "Integer", "")

        '定着方式
        ret = Me.InsertBldstdItem("Rebar.TeichakuType",
                           CStr(wdata.Rebar.TeichakuType),
                           "Integer", "")

        '被り関連
        'hoop筋
        ret = Me.InsertBldstdItem("Kaburi.ListZu.Hoop",
                           CStr(wdata.Kaburi.ListZu.Hoop),
                           "Double", "")
        ' The ListZu cover values are all Double rows. Each key ends with the member name: Hoop,
        ' StpU, StpD or StpLR.
        ret = Me.InsertBldstdItem("Kaburi.ListZu.StpU",
                           CStr(wdata.Kaburi.ListZu.StpU),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.ListZu.StpD",
                           CStr(wdata.Kaburi.ListZu.StpD),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.ListZu.StpLR",
                           CStr(wdata.Kaburi.ListZu.StpLR),
                           "Double", "")

        '常に（筋共通)
        ret = Me.InsertBldstdItem("Kaburi.FCom",
                           CStr(wdata.Kaburi.FCom),
                           "Double", "")

        '大梁/小梁
        ret = Me.InsertBldstdItem("Kaburi.FTop",
                           CStr(wdata.Kaburi.FTop),
                           "Double", "")
        ' FTop and FBtm follow FCom as separate Double rows under the Kaburi prefix.
        ret = Me.InsertBldstdItem("Kaburi.FBtm",
                           CStr(wdata.Kaburi.FBtm),
                           "Double", "")
        ' Kaburi.Hoop is a different key from Kaburi.ListZu.Hoop above, and both are written.
        ret = Me.InsertBldstdItem("Kaburi.Hoop",
                           CStr(wdata.Kaburi.Hoop),
                           "Double", "")
        'スタックシート上　2012/02/09
        ret = Me.InsertBldstdItem("Kaburi.GStpX.U",
                           CStr(wdata.Kaburi.GStpX.U),
                           "Double", "")
        ' GStpX and GStpY each write four sides, U, D, L and R, giving eight rows. The X/Y group
        ' name and the side letter form the last two parts of the key.
        ret = Me.InsertBldstdItem("Kaburi.GStpX.D",
                           CStr(wdata.Kaburi.GStpX.D),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpX.L",
                           CStr(wdata.Kaburi.GStpX.L),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpX.R",
                           CStr(wdata.Kaburi.GStpX.R),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpY.U",
                           CStr(wdata.Kaburi.GStpY.U),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpY.D",
                           CStr(wdata.Kaburi.GStpY.D),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpY.L",
                           CStr(wdata.Kaburi.GStpY.L),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.GStpY.R",
                           CStr(wdata.Kaburi.GStpY.R),
                           "Double", "")
        'フラットスラブ上
        ret = Me.InsertBldstdItem("Kaburi.FGStpX.U",
                           CStr(wdata.Kaburi.FGStpX.U),
                           "Double", "")
        ' The FGStpX/FGStpY block repeats the GStpX/GStpY layout with an F prefix, adding another
        ' eight Double rows.
        ret = Me.InsertBldstdItem("Kaburi.FGStpX.D",
                           CStr(wdata.Kaburi.FGStpX.D),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpX.L",
                           CStr(wdata.Kaburi.FGStpX.L),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpX.R",
                           CStr(wdata.Kaburi.FGStpX.R),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpY.U",
                           CStr(wdata.Kaburi.FGStpY.U),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpY.D",
                           CStr(wdata.Kaburi.FGStpY.D),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpY.L",
                           CStr(wdata.Kaburi.FGStpY.L),
                           "Double", "")
        ret = Me.InsertBldstdItem("Kaburi.FGStpY.R",
                           CStr(wdata.Kaburi.FGStpY.R),
                           "Double", "")

        '柱深さ
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Atu1",
                           CStr(wdata.ColumnFukasi.Hokyo.Atu1),
                           "Double", "")
        ' ColumnFukasi.Hokyo alternates an Integer Kei and a Double Pitch for slots 1 to 3.
        ' Because the tag changes from row to row, each row is read back by its own type.
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Atu2",
                           CStr(wdata.ColumnFukasi.Hokyo.Atu2),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Kei1",
                           CStr(wdata.ColumnFukasi.Hokyo.Kei1),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Pitch1",
                           CStr(wdata.ColumnFukasi.Hokyo.Pitch1),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Kei2",
                           CStr(wdata.ColumnFukasi.Hokyo.Kei2),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Pitch2",
                           CStr(wdata.ColumnFukasi.Hokyo.Pitch2),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Kei3",
                           CStr(wdata.ColumnFukasi.Hokyo.Kei3),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.Pitch3",
                           CStr(wdata.ColumnFukasi.Hokyo.Pitch3),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.TeiType",
                           CStr(wdata.ColumnFukasi.Hokyo.TeiType),
                           "Integer", "")
        ' TeiType is tagged Integer, while TeiD and TeiMM are Double; the same three members
        ' appear in every Fukasi group below.
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.TeiD",
                           CStr(wdata.ColumnFukasi.Hokyo.TeiD),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hokyo.TeiMM",
                           CStr(wdata.ColumnFukasi.Hokyo.TeiMM),
                           "Double", "")
        'hoop筋
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.KeiFlag",
                           CStr(wdata.ColumnFukasi.Hoop.KeiFlag),
                           "Integer", "")
        ' ColumnFukasi.Hoop writes a flag row next to Kei and next to Pitch (KeiFlag and
        ' PitchFlag), both tagged Integer.
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.Kei",
                           CStr(wdata.ColumnFukasi.Hoop.Kei),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.PitchFlag",
                           CStr(wdata.ColumnFukasi.Hoop.PitchFlag),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.Pitch",
                           CStr(wdata.ColumnFukasi.Hoop.Pitch),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.TeiType",
                           CStr(wdata.ColumnFukasi.Hoop.TeiType),
                           "Integer", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.TeiD",
                           CStr(wdata.ColumnFukasi.Hoop.TeiD),
                           "Double", "")
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.TeiMM",
                           CStr(wdata.ColumnFukasi.Hoop.TeiMM),
                           "Double", "")
        ' Kaburi here is a member of ColumnFukasi.Hoop and is stored under its own key, apart from
        ' the top-level Kaburi rows.
        ret = Me.InsertBldstdItem("ColumnFukasi.Hoop.Kaburi",
                           CStr(wdata.ColumnFukasi.Hoop.Kaburi),
                           "Double", "")

        '大梁/小梁
        'あばら筋関連
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Atu1",
                           CStr(wdata.GirderFukasi.Hokyo.Atu1),
                           "Double", "")
        ' GirderFukasi.Hokyo mirrors ColumnFukasi.Hokyo key for key, with the same tags; only the
        ' first part of the key differs.
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Atu2",
                           CStr(wdata.GirderFukasi.Hokyo.Atu2),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Kei1",
                           CStr(wdata.GirderFukasi.Hokyo.Kei1),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Pitch1",
                           CStr(wdata.GirderFukasi.Hokyo.Pitch1),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Kei2",
                           CStr(wdata.GirderFukasi.Hokyo.Kei2),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Pitch2",
                           CStr(wdata.GirderFukasi.Hokyo.Pitch2),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Kei3",
                           CStr(wdata.GirderFukasi.Hokyo.Kei3),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.Pitch3",
                           CStr(wdata.GirderFukasi.Hokyo.Pitch3),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.TeiType",
                           CStr(wdata.GirderFukasi.Hokyo.TeiType),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.TeiD",
                           CStr(wdata.GirderFukasi.Hokyo.TeiD),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Hokyo.TeiMM",
                           CStr(wdata.GirderFukasi.Hokyo.TeiMM),
                           "Double", "")
        'スタッド筋等
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.KeiFlag",
                           CStr(wdata.GirderFukasi.Stp.KeiFlag),
                           "Integer", "")
        ' The Stp group writes the same eight members as ColumnFukasi.Hoop, in the same order and
        ' with the same tags, Kaburi included.
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.Kei",
                           CStr(wdata.GirderFukasi.Stp.Kei),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.PitchFlag",
                           CStr(wdata.GirderFukasi.Stp.PitchFlag),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.Pitch",
                           CStr(wdata.GirderFukasi.Stp.Pitch),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.TeiType",
                           CStr(wdata.GirderFukasi.Stp.TeiType),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.TeiD",
                           CStr(wdata.GirderFukasi.Stp.TeiD),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.TeiMM",
                           CStr(wdata.GirderFukasi.Stp.TeiMM),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderFukasi.Stp.Kaburi",
                           CStr(wdata.GirderFukasi.Stp.Kaburi),
                           "Double", "")
        'あばら筋のスタッド筋
        ret = Me.InsertBldstdItem("GirderFukasi.Hara.KeiFlag",
                           CStr(wdata.GirderFukasi.Hara.KeiFlag),
                           "Integer", "")
        ' The Hara group writes only KeiFlag and Kei, with no pitch or anchorage rows.
        ret = Me.InsertBldstdItem("GirderFukasi.Hara.Kei",
                           CStr(wdata.GirderFukasi.Hara.Kei),
                           "Integer", "")

        '柱梁仕口
        ret = Me.InsertBldstdItem("BarJoint.Kei1",
                           CStr(wdata.BarJoint.Kei1),
                           "Integer", "")
        ' BarJoint writes Kei1, Kei2 and Rank, all as Integer rows.
        ret = Me.InsertBldstdItem("BarJoint.Kei2",
                           CStr(wdata.BarJoint.Kei2),
                           "Integer", "")
        ret = Me.InsertBldstdItem("BarJoint.Rank",
                           CStr(wdata.BarJoint.Rank),
                           "Integer", "")

        '大梁 小梁のアンカー
        ret = Me.InsertBldstdItem("GBtmAnc.Top",
                           CStr(wdata.GirderBottomAnchor.Top),
                           "Integer", "")
        ' These keys use the short prefix "GBtmAnc" although the values come from
        ' wdata.GirderBottomAnchor, so the stored key and the member path differ.
        ret = Me.InsertBldstdItem("GBtmAnc.Btm",
                           CStr(wdata.GirderBottomAnchor.Btm),
                           "Integer", "")
        'プレートナット
        ret = Me.InsertBldstdItem("PlateNutUse",
                           CStr(wdata.PlateNutUse),
                           "Integer", "")
        'A級配筋符号　2018/06/25
        '大梁の定型寸法
        ret = Me.InsertBldstdItem("GirderRebar.Nige.U1",
                           CStr(wdata.GirderRebar.Nige.U1),
                           "Double", "")
        ' Nige is written as six Double rows, U1 to U3 and then D1 to D3.
        ret = Me.InsertBldstdItem("GirderRebar.Nige.U2",
                           CStr(wdata.GirderRebar.Nige.U2),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderRebar.Nige.U3",
                           CStr(wdata.GirderRebar.Nige.U3),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderRebar.Nige.D1",
                           CStr(wdata.GirderRebar.Nige.D1),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderRebar.Nige.D2",
                           CStr(wdata.GirderRebar.Nige.D2),
                           "Double", "")
        ret = Me.InsertBldstdItem("GirderRebar.Nige.D3",
                           CStr(wdata.GirderRebar.Nige.D3),
                           "Double", "")

        '大梁：トップの余長
        ret = Me.InsertBldstdItem("GirderRebar.TopYocho.Tanbu",
                           CStr(wdata.GirderRebar.TopYocho.Tanbu),
                           "Double", "")
        ' TopYocho gives two Double rows, Tanbu and Chuou, under the GirderRebar prefix.
        ret = Me.InsertBldstdItem("GirderRebar.TopYocho.Chuou",
                           CStr(wdata.GirderRebar.TopYocho.Chuou),
                           "Double", "")
        'アンカー最小長 mm
        ret = Me.InsertBldstdItem("GirderRebar.AnchorMinLength",
                           CStr(wdata.GirderRebar.AnchorMinLength),
                           "Double", "")

        '大梁：あばら筋
        ret = Me.InsertBldstdItem("GirderRebar.Hara.Yocho",
                           CStr(wdata.GirderRebar.Hara.Yocho),
                           "Double", "")
        ' MinKEI is tagged Integer, while Yocho and Teichaku on either side of it are Double.
        ret = Me.InsertBldstdItem("GirderRebar.Hara.MinKEI",
                           CStr(wdata.GirderRebar.Hara.MinKEI),
                           "Integer", "")
        ret = Me.InsertBldstdItem("GirderRebar.Hara.Teichaku",
                           CStr(wdata.GirderRebar.Hara.Teichaku),
                           "Double", "")

        '小梁の定型寸法
        ret = Me.InsertBldstdItem("BeamRebar.Nige.U1",
                           CStr(wdata.BeamRebar.Nige.U1),
                           "Double", "")
        ' The BeamRebar block repeats the GirderRebar block key for key and tag for tag, with only
        ' the prefix changed.
        ret = Me.InsertBldstdItem("BeamRebar.Nige.U2",
                           CStr(wdata.BeamRebar.Nige.U2),
                           "Double", "")
        ret = Me.InsertBldstdItem("BeamRebar.Nige.U3",
                           CStr(wdata.BeamRebar.Nige.U3),
                           "Double", "")
        ret = Me.InsertBldstdItem("BeamRebar.Nige.D1",
                           CStr(wdata.BeamRebar.Nige.D1),
                           "Double", "")
        ret = Me.InsertBldstdItem("BeamRebar.Nige.D2",
                           CStr(wdata.BeamRebar.Nige.D2),
                           "Double", "")
        ret = Me.InsertBldstdItem("BeamRebar.Nige.D3",
                           CStr(wdata.BeamRebar.Nige.D3),
                           "Double", "")

        '小梁：トップの余長
        ret = Me.InsertBldstdItem("BeamRebar.TopYocho.Tanbu",
                           CStr(wdata.BeamRebar.TopYocho.Tanbu),
                           "Double", "")
        ret = Me.InsertBldstdItem("BeamRebar.TopYocho.Chuou",
                           CStr(wdata.BeamRebar.TopYocho.Chuou),
                           "Double", "")
        'アンカー最小長 mm
        ret = Me.InsertBldstdItem("BeamRebar.AnchorMinLength",
                           CStr(wdata.BeamRebar.AnchorMinLength),
                           "Double", "")

        '小梁：あばら筋
        ret = Me.InsertBldstdItem("BeamRebar.Hara.Yocho",
                           CStr(wdata.BeamRebar.Hara.Yocho),
                           "Double", "")
        ' As in the girder block, MinKEI is the only Integer among the three Hara rows.
        ret = Me.InsertBldstdItem("BeamRebar.Hara.MinKEI",
                           CStr(wdata.BeamRebar.Hara.MinKEI),
                           "Integer", "")
        ' This is the last insert, so its return value is the one left in ret and tested after
        ' Close.
        ret = Me.InsertBldstdItem("BeamRebar.Hara.Teichaku",
                           CStr(wdata.BeamRebar.Hara.Teichaku),
                           "Double", "")

        ' The connection is closed before the result check. UpdateJobInfo and WriteArrays
        ' therefore run after this method's AutoAccess connection has been released.
        If Me.AutoAccess Then Me.Close()

        ' 0 is treated as success; any other code from the final insert skips both follow-up
        ' calls.
        If ret = 0 Then

            '配筋関連データ更新日を更新
            Me.UpdateJobInfo()

            ' Called with True, and only after UpdateJobInfo on the success path.
            Call Me.WriteArrays(True)

        End If

        ' Returns the last insert's code whether or not the follow-up calls ran. Nothing here
        ' catches exceptions, so an error from any call propagates and skips the AutoAccess Close.
        Return ret

    End Function

End Class
End Namespace
