' Saves a building-frame settings structure into a key/value settings table, one row per field, as
' part of the partial Database class. The method first settles which database file to use, opens
' it when AutoAccess is set, and has CreateTblBldStdTable prepare the table before anything is
' written. Each field then goes through InsertItem as a dotted key that mirrors the structure
' path, the value as text, and a type label. When AutoAccess is set, Open and Close bracket every
' path, including the early exit for missing data. UpdateJobInfo runs at the end only when the
' last InsertItem result is zero.
Option Strict Off
Option Explicit On

Imports SCADlib

Namespace GarroLor
Partial Public Class Database

    '---------------------------------------------------------------------------------------------
    '　機能：躯体設定テーブル
    '　引数：wdata   新データ　
    '---------------------------------------------------------------------------------------------
    Public Function WriteTblBldStd(ByVal wdata As FileFormat.BLDSTDxStructure) As Integer

        ' The database name is replaced whenever it is empty or lacks the substring ".sirSys". For
        ' example, "job.mdb" becomes BasicTool.TableFile, while "plan.sirSys" is kept as it is.
        ' The chosen name stays in DBname for later calls on this object.
        If (DBname = "") Or (Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile
        ' With AutoAccess set, this method owns the connection: it opens here and must close on
        ' every exit. Without AutoAccess, the caller must already have opened the database and
        ' must close it afterwards.
        If AutoAccess Then Open()
        ' CreateTblBldStdTable runs before the Nothing check, so a call with no data still reaches it.
        CreateTblBldStdTable()

        ' Missing data writes no rows. The connection is closed so that the Open above stays
        ' balanced.
        If wdata Is Nothing Then
            If AutoAccess Then Close()
            ' In an Integer function, Nothing becomes 0, so the caller gets 0 here. UpdateJobInfo
            ' is not called on this path because the method returns before reaching it.
            Return (Nothing)        'データ無しの時はなにもしない
        End If

        ' Each call stores one setting. The arguments are the key, the value as text, a type label
        ' ("Boolean", "Integer", "Double" or "String") and an empty fourth argument. The function
        ' result is overwritten by every call, so only the last InsertItem result is returned and
        ' checked at the end. CStr turns a Boolean into "True" or "False".
        WriteTblBldStd = InsertItem("Kutai.WallStretch", _
                       CStr(wdata.Kutai.WallStretch), "Boolean", "")
        WriteTblBldStd = InsertItem("Kutai.PileStretch.Girder", _
                       CStr(wdata.Kutai.PileStretch.Girder), "Boolean", "")
        WriteTblBldStd = InsertItem("Kutai.PileStretch.Beam", _
                       CStr(wdata.Kutai.PileStretch.Beam), "Boolean", "")
        WriteTblBldStd = InsertItem("Kutai.PileStretch.Slab", _
                       CStr(wdata.Kutai.PileStretch.Slab), "Boolean", "")
        WriteTblBldStd = InsertItem("Kutai.Diaphragm", _
                       CStr(wdata.Kutai.Diaphragm), "Boolean", "")
        ' Integer fields go through CStr. A value of 5, for example, is stored as "5" with the
        ' label "Integer".
        WriteTblBldStd = InsertItem("Kutai.PinAki", _
                       CStr(wdata.Kutai.PinAki), "Integer", "")
        WriteTblBldStd = InsertItem("Kutai.Chihanryoku", _
                       CStr(wdata.Kutai.Chihanryoku), "Integer", "")
        ' CStr formats Double values using the current culture. 1.5 may therefore be stored as
        ' "1.5" or "1,5" depending on the machine's regional settings.
        WriteTblBldStd = InsertItem("Kutai.BuzaiConnectDist", _
                       CStr(wdata.Kutai.BuzaiConnectDist), "Double", "")
        WriteTblBldStd = InsertItem("Rebar.SiguHoop.Pitch", _
                       CStr(wdata.Rebar.SiguHoop.Pitch), "Double", "")
        ' The material is already a String, so it is passed without CStr. Its label is "String".
        WriteTblBldStd = InsertItem("Rebar.SiguHoop.Mate", _
                       wdata.Rebar.SiguHoop.Mate, "String", "")
        WriteTblBldStd = InsertItem("Rebar.GBtmAnchor", _
                       CStr(wdata.Rebar.GBtmAnchor), "Integer", "")
        WriteTblBldStd = InsertItem("Rebar.CTopHook", _
                       CStr(wdata.Rebar.CTopHook), "Integer", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.MinKei", _
                       CStr(wdata.Rebar.ColumnTeichaku.MinKei), "Integer", "")
        ' The array index is part of the key text itself, as in "Rebar.ColumnTeichaku.U(1)". Only
        ' indices 1 and 2 are written for U, D, L and R, and element 0 is never stored.
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.U(1)", _
                       wdata.Rebar.ColumnTeichaku.U(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.U(2)", _
                       wdata.Rebar.ColumnTeichaku.U(2), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.D(1)", _
                       wdata.Rebar.ColumnTeichaku.D(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.D(2)", _
                       wdata.Rebar.ColumnTeichaku.D(2), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.L(1)", _
                       wdata.Rebar.ColumnTeichaku.L(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.L(2)", _
                       wdata.Rebar.ColumnTeichaku.L(2), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.R(1)", _
                       wdata.Rebar.ColumnTeichaku.R(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.R(2)", _
                       wdata.Rebar.ColumnTeichaku.R(2), "String", "")
        ' Cir is a single string value, not an array like U, D, L and R above it.
        WriteTblBldStd = InsertItem("Rebar.ColumnTeichaku.Cir", _
                       wdata.Rebar.ColumnTeichaku.Cir, "String", "")
        ' The girder anchorage group follows the column group, but U and D take indices 1 to 3
        ' here. Top and Btm are single Integer values.
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.MinKei", _
                       CStr(wdata.Rebar.GirderTeichaku.MinKei), "Integer", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.U(1)", _
                       wdata.Rebar.GirderTeichaku.U(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.U(2)", _
                       wdata.Rebar.GirderTeichaku.U(2), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.U(3)", _
                       wdata.Rebar.GirderTeichaku.U(3), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.D(1)", _
                       wdata.Rebar.GirderTeichaku.D(1), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.D(2)", _
                       wdata.Rebar.GirderTeichaku.D(2), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.D(3)", _
                       wdata.Rebar.GirderTeichaku.D(3), "String", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.Top", _
                       CStr(wdata.Rebar.GirderTeichaku.Top), "Integer", "")
        WriteTblBldStd = InsertItem("Rebar.GirderTeichaku.Btm", _
                       CStr(wdata.Rebar.GirderTeichaku.Btm), "Integer", "")
        ' TeichakuType is stored as a plain Integer under the Rebar prefix.
        WriteTblBldStd = InsertItem("Rebar.TeichakuType", _
                       CStr(wdata.Rebar.TeichakuType), "Integer", "")
        ' The cover (Kaburi) settings are all Double. They are grouped as the four ListZu values,
        ' the F values, Hoop, and then per-side U, D, L and R values for the GStpX, GStpY, FGStpX
        ' and FGStpY groups.
        WriteTblBldStd = InsertItem("Kaburi.ListZu.Hoop", _
                       CStr(wdata.Kaburi.ListZu.Hoop), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.ListZu.StpU", _
                       CStr(wdata.Kaburi.ListZu.StpU), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.ListZu.StpD", _
                       CStr(wdata.Kaburi.ListZu.StpD), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.ListZu.StpLR", _
                       CStr(wdata.Kaburi.ListZu.StpLR), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FCom", _
                       CStr(wdata.Kaburi.FCom), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FTop", _
                       CStr(wdata.Kaburi.FTop), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FBtm", _
                       CStr(wdata.Kaburi.FBtm), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.Hoop", _
                       CStr(wdata.Kaburi.Hoop), "Double", "")
        ' Each X/Y group writes its four sides in the same order, U, D, L, R. Any code reading the
        ' keys back must use the same names.
        WriteTblBldStd = InsertItem("Kaburi.GStpX.U", _
                       CStr(wdata.Kaburi.GStpX.U), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpX.D", _
                       CStr(wdata.Kaburi.GStpX.D), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpX.L", _
                       CStr(wdata.Kaburi.GStpX.L), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpX.R", _
                       CStr(wdata.Kaburi.GStpX.R), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpY.U", _
                       CStr(wdata.Kaburi.GStpY.U), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpY.D", _
                       CStr(wdata.Kaburi.GStpY.D), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpY.L", _
                       CStr(wdata.Kaburi.GStpY.L), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.GStpY.R", _
                       CStr(wdata.Kaburi.GStpY.R), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpX.U", _
                       CStr(wdata.Kaburi.FGStpX.U), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpX.D", _
                       CStr(wdata.Kaburi.FGStpX.D), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpX.L", _
                       CStr(wdata.Kaburi.FGStpX.L), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpX.R", _
                       CStr(wdata.Kaburi.FGStpX.R), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpY.U", _
                       CStr(wdata.Kaburi.FGStpY.U), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpY.D", _
                       CStr(wdata.Kaburi.FGStpY.D), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpY.L", _
                       CStr(wdata.Kaburi.FGStpY.L), "Double", "")
        WriteTblBldStd = InsertItem("Kaburi.FGStpY.R", _
                       CStr(wdata.Kaburi.FGStpY.R), "Double", "")
        ' Three Kei values are paired with Pitch1 to Pitch3: the Kei entries are Integer, while
        ' the Pitch and Atu entries are Double. TeiType is an Integer, and TeiD and TeiMM are
        ' Double.
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Atu1", _
            CStr(wdata.ColumnFukasi.Hokyo.Atu1), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Atu2", _
            CStr(wdata.ColumnFukasi.Hokyo.Atu2), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Kei1", _
            CStr(wdata.ColumnFukasi.Hokyo.Kei1), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Pitch1", _
            CStr(wdata.ColumnFukasi.Hokyo.Pitch1), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Kei2", _
            CStr(wdata.ColumnFukasi.Hokyo.Kei2), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Pitch2", _
            CStr(wdata.ColumnFukasi.Hokyo.Pitch2), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Kei3", _
            CStr(wdata.ColumnFukasi.Hokyo.Kei3), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.Pitch3", _
            CStr(wdata.ColumnFukasi.Hokyo.Pitch3), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.TeiType", _
            CStr(wdata.ColumnFukasi.Hokyo.TeiType), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.TeiD", _
            CStr(wdata.ColumnFukasi.Hokyo.TeiD), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hokyo.TeiMM", _
            CStr(wdata.ColumnFukasi.Hokyo.TeiMM), "Double", "")
        ' KeiFlag and PitchFlag are stored as Integer labels, not Boolean. Their text is the
        ' numeric value CStr produces from the field.
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.KeiFlag", _
            CStr(wdata.ColumnFukasi.Hoop.KeiFlag), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.Kei", _
            CStr(wdata.ColumnFukasi.Hoop.Kei), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.PitchFlag", _
            CStr(wdata.ColumnFukasi.Hoop.PitchFlag), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.Pitch", _
            CStr(wdata.ColumnFukasi.Hoop.Pitch), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.TeiType", _
            CStr(wdata.ColumnFukasi.Hoop.TeiType), "Integer", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.TeiD", _
            CStr(wdata.ColumnFukasi.Hoop.TeiD), "Double", "")
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.TeiMM", _
            CStr(wdata.ColumnFukasi.Hoop.TeiMM), "Double", "")
        ' Hoop.Kaburi is part of the ColumnFukasi group and stored as a separate key. It does not
        ' share a key with the Kaburi section above.
        WriteTblBldStd = InsertItem("ColumnFukasi.Hoop.Kaburi", _
            CStr(wdata.ColumnFukasi.Hoop.Kaburi), "Double", "")
        ' GirderFukasi repeats the ColumnFukasi Hokyo layout key for key. Stp takes the place of
        ' Hoop, and Hara adds only KeiFlag and Kei.
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Atu1", _
            CStr(wdata.GirderFukasi.Hokyo.Atu1), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Atu2", _
            CStr(wdata.GirderFukasi.Hokyo.Atu2), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Kei1", _
            CStr(wdata.GirderFukasi.Hokyo.Kei1), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Pitch1", _
            CStr(wdata.GirderFukasi.Hokyo.Pitch1), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Kei2", _
            CStr(wdata.GirderFukasi.Hokyo.Kei2), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Pitch2", _
            CStr(wdata.GirderFukasi.Hokyo.Pitch2), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Kei3", _
            CStr(wdata.GirderFukasi.Hokyo.Kei3), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.Pitch3", _
            CStr(wdata.GirderFukasi.Hokyo.Pitch3), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.TeiType", _
            CStr(wdata.GirderFukasi.Hokyo.TeiType), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.TeiD", _
            CStr(wdata.GirderFukasi.Hokyo.TeiD), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hokyo.TeiMM", _
            CStr(wdata.GirderFukasi.Hokyo.TeiMM), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.KeiFlag", _
            CStr(wdata.GirderFukasi.Stp.KeiFlag), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.Kei", _
            CStr(wdata.GirderFukasi.Stp.Kei), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.PitchFlag", _
            CStr(wdata.GirderFukasi.Stp.PitchFlag), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.Pitch", _
            CStr(wdata.GirderFukasi.Stp.Pitch), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.TeiType", _
            CStr(wdata.GirderFukasi.Stp.TeiType), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.TeiD", _
            CStr(wdata.GirderFukasi.Stp.TeiD), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.TeiMM", _
            CStr(wdata.GirderFukasi.Stp.TeiMM), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Stp.Kaburi", _
            CStr(wdata.GirderFukasi.Stp.Kaburi), "Double", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hara.KeiFlag", _
            CStr(wdata.GirderFukasi.Hara.KeiFlag), "Integer", "")
        WriteTblBldStd = InsertItem("GirderFukasi.Hara.Kei", _
            CStr(wdata.GirderFukasi.Hara.Kei), "Integer", "")
        ' The three BarJoint values are all stored as Integer.
        WriteTblBldStd = InsertItem("BarJoint.Kei1", _
            CStr(wdata.BarJoint.Kei1), "Integer", "")
        WriteTblBldStd = InsertItem("BarJoint.Kei2", _
            CStr(wdata.BarJoint.Kei2), "Integer", "")
        WriteTblBldStd = InsertItem("BarJoint.Rank", _
            CStr(wdata.BarJoint.Rank), "Integer", "")
        ' The key prefix "GBtmAnc" differs from the member name GirderBottomAnchor, so readers
        ' must look up the key as written here. It is also a separate key from "Rebar.GBtmAnchor"
        ' above.
        WriteTblBldStd = InsertItem("GBtmAnc.Top", _
            CStr(wdata.GirderBottomAnchor.Top), "Integer", "")
        WriteTblBldStd = InsertItem("GBtmAnc.Btm", _
            CStr(wdata.GirderBottomAnchor.Btm), "Integer", "")
        ' PlateNutUse is the one key here written with no group prefix.
        WriteTblBldStd = InsertItem("PlateNutUse", _
            CStr(wdata.PlateNutUse), "Integer", "")
        ' GirderRebar stores six offset values (Nige U1 to U3 and D1 to D3), the TopYocho values
        ' for Tanbu and Chuou, AnchorMinLength, and the Hara values. MinKEI is the only Integer in
        ' the group; the rest are Double.
        WriteTblBldStd = InsertItem("GirderRebar.Nige.U1", _
            CStr(wdata.GirderRebar.Nige.U1), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Nige.U2", _
            CStr(wdata.GirderRebar.Nige.U2), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Nige.U3", _
            CStr(wdata.GirderRebar.Nige.U3), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Nige.D1", _
            CStr(wdata.GirderRebar.Nige.D1), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Nige.D2", _
            CStr(wdata.GirderRebar.Nige.D2), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Nige.D3", _
            CStr(wdata.GirderRebar.Nige.D3), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.TopYocho.Tanbu", _
            CStr(wdata.GirderRebar.TopYocho.Tanbu), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.TopYocho.Chuou", _
            CStr(wdata.GirderRebar.TopYocho.Chuou), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.AnchorMinLength", _
            CStr(wdata.GirderRebar.AnchorMinLength), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Hara.Yocho", _
            CStr(wdata.GirderRebar.Hara.Yocho), "Double", "")
        WriteTblBldStd = InsertItem("GirderRebar.Hara.MinKEI", _
            CStr(wdata.GirderRebar.Hara.MinKEI), "Integer", "")
        WriteTblBldStd = InsertItem("GirderRebar.Hara.Teichaku", _
            CStr(wdata.GirderRebar.Hara.Teichaku), "Double", "")
        ' BeamRebar uses exactly the same key layout and type labels as GirderRebar, with only the
        ' prefix changed.
        WriteTblBldStd = InsertItem("BeamRebar.Nige.U1", _
            CStr(wdata.BeamRebar.Nige.U1), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Nige.U2", _
            CStr(wdata.BeamRebar.Nige.U2), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Nige.U3", _
            CStr(wdata.BeamRebar.Nige.U3), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Nige.D1", _
            CStr(wdata.BeamRebar.Nige.D1), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Nige.D2", _
            CStr(wdata.BeamRebar.Nige.D2), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Nige.D3", _
            CStr(wdata.BeamRebar.Nige.D3), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.TopYocho.Tanbu", _
            CStr(wdata.BeamRebar.TopYocho.Tanbu), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.TopYocho.Chuou", _
            CStr(wdata.BeamRebar.TopYocho.Chuou), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.AnchorMinLength", _
            CStr(wdata.BeamRebar.AnchorMinLength), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Hara.Yocho", _
            CStr(wdata.BeamRebar.Hara.Yocho), "Double", "")
        WriteTblBldStd = InsertItem("BeamRebar.Hara.MinKEI", _
            CStr(wdata.BeamRebar.Hara.MinKEI), "Integer", "")
        ' This is the last insert, so its result alone becomes the function's return value. It
        ' also decides whether UpdateJobInfo runs below.
        WriteTblBldStd = InsertItem("BeamRebar.Hara.Teichaku", _
            CStr(wdata.BeamRebar.Hara.Teichaku), "Double", "")


        ' The connection is closed before the result check, so it is released under AutoAccess
        ' whatever the last insert returned.
        If AutoAccess Then Close()
        ' UpdateJobInfo runs only when the returned value is 0. A nonzero result from the final
        ' InsertItem skips it, and that value is returned to the caller.
        If WriteTblBldStd = 0 Then Call UpdateJobInfo()
    End Function

End Class
End Namespace
