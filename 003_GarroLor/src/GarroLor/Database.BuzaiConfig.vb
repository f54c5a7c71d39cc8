' Turns one string key/value pair into a typed write on a FileFormat.BLDSTDxStructure that the
' caller owns. The key is a dotted path, and a single Select Case picks the member it names. The
' string value is converted with CBool, CInt or CDbl to suit that member, or stored as it stands
' for the members that take the raw text. Each call writes at most one member, so a full setting
' is built by calling once per pair, and a later pair with the same key overwrites an earlier one.
Option Strict Off
Option Explicit On
Imports SCLib4
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Setting is passed ByRef, so the nested assignments reach the caller's variable and not a
    ''' local copy. If a conversion throws, the exception goes back to the caller, and the targeted
    ''' member keeps its previous value because the assignment never runs. Members set by earlier
    ''' calls are left alone.
    ''' </summary>
    Private Sub ApplyRebarSetting(ByVal key As String, ByVal value As String, ByRef setting As FileFormat.BLDSTDxStructure)
        ' A key must equal one of the literal strings exactly, with no trimming. There is no Case
        ' Else, so an unknown or misspelled key returns without any change and without an error.
        Select Case key
            Case "Kutai.WallStretch"
                ' CBool takes "True"/"False" and also numeric text: "0" gives False and any other
                ' number, such as "1" or "-1", gives True. Empty or other text throws
                ' InvalidCastException.
                setting.Kutai.WallStretch = CBool(value)
            Case "Kutai.PileStretch.Girder"
                setting.Kutai.PileStretch.Girder = CBool(value)
            Case "Kutai.PileStretch.Beam"
                setting.Kutai.PileStretch.Beam = CBool(value)
            Case "Kutai.PileStretch.Slab"
                setting.Kutai.PileStretch.Slab = CBool(value)
            Case "Kutai.Diaphragm"
                setting.Kutai.Diaphragm = CBool(value)
            Case "Kutai.PinAki"
                ' CInt rounds fractional text to even, so "2.5" gives 2 and "3.5" gives 4.
                ' Non-numeric or empty text throws InvalidCastException, and a value outside the
                ' Integer range throws OverflowException.
                setting.Kutai.PinAki = CInt(value)
            Case "Kutai.Chihanryoku"
                setting.Kutai.Chihanryoku = CInt(value)
            Case "Kutai.BuzaiConnectDist"
                ' CDbl parses with the current culture, so the decimal and group separators in
                ' value must match the culture of the running thread.
                setting.Kutai.BuzaiConnectDist = CDbl(value)

            Case "Rebar.SiguHoop.Pitch"
                setting.Rebar.SiguHoop.Pitch = CDbl(value)
            Case "Rebar.SiguHoop.Mate"
                ' This is one of the string members. The value is stored exactly as given,
                ' including empty text or Nothing, and is not checked here.
                setting.Rebar.SiguHoop.Mate = value
            Case "Rebar.GBtmAnchor"
                setting.Rebar.GBtmAnchor = CInt(value)
            Case "Rebar.CTopHook"
                setting.Rebar.CTopHook = CInt(value)
            Case "Rebar.ColumnTeichaku.MinKei"
                setting.Rebar.ColumnTeichaku.MinKei = CInt(value)
            ' The index is part of the key text. For ColumnTeichaku, this method writes only
            ' elements 1 and 2 of U, D, L and R, and never element 0. A further element needs its
            ' own Case.
            Case "Rebar.ColumnTeichaku.U(1)"
                setting.Rebar.ColumnTeichaku.U(1) = value
            Case "Rebar.ColumnTeichaku.U(2)"
                setting.Rebar.ColumnTeichaku.U(2) = value
            Case "Rebar.ColumnTeichaku.D(1)"
                setting.Rebar.ColumnTeichaku.D(1) = value
            Case "Rebar.ColumnTeichaku.D(2)"
                setting.Rebar.ColumnTeichaku.D(2) = value
            Case "Rebar.ColumnTeichaku.L(1)"
                setting.Rebar.ColumnTeichaku.L(1) = value
            Case "Rebar.ColumnTeichaku.L(2)"
                setting.Rebar.ColumnTeichaku.L(2) = value
            Case "Rebar.ColumnTeichaku.R(1)"
                setting.Rebar.ColumnTeichaku.R(1) = value
            Case "Rebar.ColumnTeichaku.R(2)"
                setting.Rebar.ColumnTeichaku.R(2) = value
            Case "Rebar.ColumnTeichaku.Cir"
                setting.Rebar.ColumnTeichaku.Cir = value
            Case "Rebar.GirderTeichaku.MinKei"
                setting.Rebar.GirderTeichaku.MinKei = CInt(value)
            Case "Rebar.GirderTeichaku.U(1)"
                setting.Rebar.GirderTeichaku.U(1) = value
            Case "Rebar.GirderTeichaku.U(2)"
                setting.Rebar.GirderTeichaku.U(2) = value
            ' GirderTeichaku goes up to element 3 of U and D, one more than ColumnTeichaku. These
            ' assignments still need the arrays to exist with that many elements; if they do not,
            ' the write throws.
            Case "Rebar.GirderTeichaku.U(3)"
                setting.Rebar.GirderTeichaku.U(3) = value
            Case "Rebar.GirderTeichaku.D(1)"
                setting.Rebar.GirderTeichaku.D(1) = value
            Case "Rebar.GirderTeichaku.D(2)"
                setting.Rebar.GirderTeichaku.D(2) = value
            Case "Rebar.GirderTeichaku.D(3)"
                setting.Rebar.GirderTeichaku.D(3) = value
            Case "Rebar.GirderTeichaku.Top"
                setting.Rebar.GirderTeichaku.Top = CInt(value)
            Case "Rebar.GirderTeichaku.Btm"
                setting.Rebar.GirderTeichaku.Btm = CInt(value)
            Case "Rebar.TeichakuType"
                setting.Rebar.TeichakuType = CInt(value)

            ' Every Kaburi member is parsed with CDbl, so fractional text such as "42.5" keeps its
            ' decimals here. The CInt members round such text instead.
            Case "Kaburi.ListZu.Hoop"
                setting.Kaburi.ListZu.Hoop = CDbl(value)
            Case "Kaburi.ListZu.StpU"
                setting.Kaburi.ListZu.StpU = CDbl(value)
            Case "Kaburi.ListZu.StpD"
                setting.Kaburi.ListZu.StpD = CDbl(value)
            Case "Kaburi.ListZu.StpLR"
                setting.Kaburi.ListZu.StpLR = CDbl(value)
            Case "Kaburi.FCom"
                setting.Kaburi.FCom = CDbl(value)
            Case "Kaburi.FTop"
                setting.Kaburi.FTop = CDbl(value)
            Case "Kaburi.FBtm"
                setting.Kaburi.FBtm = CDbl(value)
            Case "Kaburi.Hoop"
                setting.Kaburi.Hoop = CDbl(value)
            Case "Kaburi.GStpX.U"
                setting.Kaburi.GStpX.U = CDbl(value)
            Case "Kaburi.GStpX.D"
                setting.Kaburi.GStpX.D = CDbl(value)
            Case "Kaburi.GStpX.L"
                setting.Kaburi.GStpX.L = CDbl(value)
            Case "Kaburi.GStpX.R"
                setting.Kaburi.GStpX.R = CDbl(value)
            Case "Kaburi.GStpY.U"
                setting.Kaburi.GStpY.U = CDbl(value)
            Case "Kaburi.GStpY.D"
                setting.Kaburi.GStpY.D = CDbl(value)
            Case "Kaburi.GStpY.L"
                setting.Kaburi.GStpY.L = CDbl(value)
            Case "Kaburi.GStpY.R"
                setting.Kaburi.GStpY.R = CDbl(value)
            Case "Kaburi.FGStpX.U"
                setting.Kaburi.FGStpX.U = CDbl(value)
            Case "Kaburi.FGStpX.D"
                setting.Kaburi.FGStpX.D = CDbl(value)
            Case "Kaburi.FGStpX.L"
                setting.Kaburi.FGStpX.L = CDbl(value)
            Case "Kaburi.FGStpX.R"
                setting.Kaburi.FGStpX.R = CDbl(value)
            Case "Kaburi.FGStpY.U"
                setting.Kaburi.FGStpY.U = CDbl(value)
            Case "Kaburi.FGStpY.D"
                setting.Kaburi.FGStpY.D = CDbl(value)
            Case "Kaburi.FGStpY.L"
                setting.Kaburi.FGStpY.L = CDbl(value)
            Case "Kaburi.FGStpY.R"
                setting.Kaburi.FGStpY.R = CDbl(value)

            ' The ColumnFukasi.Hokyo and GirderFukasi.Hokyo blocks use the same member names and
            ' conversions: Kei and TeiType as Integer, Atu, Pitch, TeiD and TeiMM as Double. A
            ' change to one block usually needs the matching change in the other.
            Case "ColumnFukasi.Hokyo.Atu1"
                setting.ColumnFukasi.Hokyo.Atu1 = CDbl(value)
            Case "ColumnFukasi.Hokyo.Atu2"
                setting.ColumnFukasi.Hokyo.Atu2 = CDbl(value)
            Case "ColumnFukasi.Hokyo.Kei1"
                setting.ColumnFukasi.Hokyo.Kei1 = CInt(value)
            Case "ColumnFukasi.Hokyo.Pitch1"
                setting.ColumnFukasi.Hokyo.Pitch1 = CDbl(value)
            Case "ColumnFukasi.Hokyo.Kei2"
                setting.ColumnFukasi.Hokyo.Kei2 = CInt(value)
            Case "ColumnFukasi.Hokyo.Pitch2"
                setting.ColumnFukasi.Hokyo.Pitch2 = CDbl(value)
            Case "ColumnFukasi.Hokyo.Kei3"
                setting.ColumnFukasi.Hokyo.Kei3 = CInt(value)
            Case "ColumnFukasi.Hokyo.Pitch3"
                setting.ColumnFukasi.Hokyo.Pitch3 = CDbl(value)
            Case "ColumnFukasi.Hokyo.TeiType"
                setting.ColumnFukasi.Hokyo.TeiType = CInt(value)
            Case "ColumnFukasi.Hokyo.TeiD"
                setting.ColumnFukasi.Hokyo.TeiD = CDbl(value)
            Case "ColumnFukasi.Hokyo.TeiMM"
                setting.ColumnFukasi.Hokyo.TeiMM = CDbl(value)
            Case "ColumnFukasi.Hoop.KeiFlag"
                setting.ColumnFukasi.Hoop.KeiFlag = CInt(value)
            Case "ColumnFukasi.Hoop.Kei"
                setting.ColumnFukasi.Hoop.Kei = CInt(value)
            Case "ColumnFukasi.Hoop.PitchFlag"
                setting.ColumnFukasi.Hoop.PitchFlag = CInt(value)
            Case "ColumnFukasi.Hoop.Pitch"
                setting.ColumnFukasi.Hoop.Pitch = CDbl(value)
            Case "ColumnFukasi.Hoop.TeiType"
                setting.ColumnFukasi.Hoop.TeiType = CInt(value)
            Case "ColumnFukasi.Hoop.TeiD"
                setting.ColumnFukasi.Hoop.TeiD = CDbl(value)
            Case "ColumnFukasi.Hoop.TeiMM"
                setting.ColumnFukasi.Hoop.TeiMM = CDbl(value)
            Case "ColumnFukasi.Hoop.Kaburi"
                setting.ColumnFukasi.Hoop.Kaburi = CDbl(value)

            ' Unlike ColumnFukasi, the GirderFukasi group has no Hoop members. Its Kaburi value
            ' lives under Stp instead.
            Case "GirderFukasi.Hokyo.Atu1"
                setting.GirderFukasi.Hokyo.Atu1 = CDbl(value)
            Case "GirderFukasi.Hokyo.Atu2"
                setting.GirderFukasi.Hokyo.Atu2 = CDbl(value)
            Case "GirderFukasi.Hokyo.Kei1"
                setting.GirderFukasi.Hokyo.Kei1 = CInt(value)
            Case "GirderFukasi.Hokyo.Pitch1"
                setting.GirderFukasi.Hokyo.Pitch1 = CDbl(value)
            Case "GirderFukasi.Hokyo.Kei2"
                setting.GirderFukasi.Hokyo.Kei2 = CInt(value)
            Case "GirderFukasi.Hokyo.Pitch2"
                setting.GirderFukasi.Hokyo.Pitch2 = CDbl(value)
            Case "GirderFukasi.Hokyo.Kei3"
                setting.GirderFukasi.Hokyo.Kei3 = CInt(value)
            Case "GirderFukasi.Hokyo.Pitch3"
                setting.GirderFukasi.Hokyo.Pitch3 = CDbl(value)
            Case "GirderFukasi.Hokyo.TeiType"
                setting.GirderFukasi.Hokyo.TeiType = CInt(value)
            Case "GirderFukasi.Hokyo.TeiD"
                setting.GirderFukasi.Hokyo.TeiD = CDbl(value)
            Case "GirderFukasi.Hokyo.TeiMM"
                setting.GirderFukasi.Hokyo.TeiMM = CDbl(value)
            ' This key differs from ColumnFukasi.Hoop.Kaburi only in its middle segment, so the
            ' two must not be swapped when new keys are added.
            Case "GirderFukasi.Stp.Kaburi"
                setting.GirderFukasi.Stp.Kaburi = CDbl(value)
            Case "GirderFukasi.Hara.KeiFlag"
                setting.GirderFukasi.Hara.KeiFlag = CInt(value)
            Case "GirderFukasi.Hara.Kei"
                setting.GirderFukasi.Hara.Kei = CInt(value)

            ' Rank is parsed with CInt like the Kei values, so text such as "1.5" is rounded to 2
            ' and not rejected.
            Case "BarJoint.Kei1"
                setting.BarJoint.Kei1 = CInt(value)
            Case "BarJoint.Kei2"
                setting.BarJoint.Kei2 = CInt(value)
            Case "BarJoint.Rank"
                setting.BarJoint.Rank = CInt(value)

            ' These keys do not follow the member path: "GBtmAnc" writes GirderBottomAnchor.
            ' Rebar.GBtmAnchor above is a separate member with its own key, so the two never write
            ' the same field.
            Case "GBtmAnc.Top"
                setting.GirderBottomAnchor.Top = CInt(value)
            Case "GBtmAnc.Btm"
                setting.GirderBottomAnchor.Btm = CInt(value)
            ' PlateNutUse sits directly on setting, so its key has no group prefix.
            Case "PlateNutUse"
                setting.PlateNutUse = CInt(value)

            ' The GirderRebar block is repeated under BeamRebar below, with the same member names
            ' and conversions. The two stay independent because each key prefix writes only its
            ' own group.
            Case "GirderRebar.Nige.U1"
                setting.GirderRebar.Nige.U1 = CDbl(value)
            Case "GirderRebar.Nige.U2"
                setting.GirderRebar.Nige.U2 = CDbl(value)
            Case "GirderRebar.Nige.U3"
                setting.GirderRebar.Nige.U3 = CDbl(value)
            Case "GirderRebar.Nige.D1"
                setting.GirderRebar.Nige.D1 = CDbl(value)
            Case "GirderRebar.Nige.D2"
                setting.GirderRebar.Nige.D2 = CDbl(value)
            Case "GirderRebar.Nige.D3"
                setting.GirderRebar.Nige.D3 = CDbl(value)
            Case "GirderRebar.TopYocho.Tanbu"
                setting.GirderRebar.TopYocho.Tanbu = CDbl(value)
            Case "GirderRebar.TopYocho.Chuou"
                setting.GirderRebar.TopYocho.Chuou = CDbl(value)
            Case "GirderRebar.AnchorMinLength"
                setting.GirderRebar.AnchorMinLength = CDbl(value)
            Case "GirderRebar.Hara.Yocho"
                setting.GirderRebar.Hara.Yocho = CDbl(value)
            ' The key is spelled MinKEI here and in BeamRebar, but MinKei under
            ' Rebar.ColumnTeichaku and Rebar.GirderTeichaku. Input must use each spelling exactly,
            ' or the pair falls through and is ignored.
            Case "GirderRebar.Hara.MinKEI"
                setting.GirderRebar.Hara.MinKEI = CInt(value)
            Case "GirderRebar.Hara.Teichaku"
                setting.GirderRebar.Hara.Teichaku = CDbl(value)

            ' These keys mirror GirderRebar one for one, apart from the prefix. A value under one
            ' prefix never reaches the other group.
            Case "BeamRebar.Nige.U1"
                setting.BeamRebar.Nige.U1 = CDbl(value)
            Case "BeamRebar.Nige.U2"
                setting.BeamRebar.Nige.U2 = CDbl(value)
            Case "BeamRebar.Nige.U3"
                setting.BeamRebar.Nige.U3 = CDbl(value)
            Case "BeamRebar.Nige.D1"
                setting.BeamRebar.Nige.D1 = CDbl(value)
            Case "BeamRebar.Nige.D2"
                setting.BeamRebar.Nige.D2 = CDbl(value)
            Case "BeamRebar.Nige.D3"
                setting.BeamRebar.Nige.D3 = CDbl(value)
            Case "BeamRebar.TopYocho.Tanbu"
                setting.BeamRebar.TopYocho.Tanbu = CDbl(value)
            Case "BeamRebar.TopYocho.Chuou"
                setting.BeamRebar.TopYocho.Chuou = CDbl(value)
            Case "BeamRebar.AnchorMinLength"
                setting.BeamRebar.AnchorMinLength = CDbl(value)
            Case "BeamRebar.Hara.Yocho"
                setting.BeamRebar.Hara.Yocho = CDbl(value)
            ' As with the GirderRebar key, this count goes through CInt, so fractional text is
            ' rounded and non-numeric text throws.
            Case "BeamRebar.Hara.MinKEI"
                setting.BeamRebar.Hara.MinKEI = CInt(value)
            Case "BeamRebar.Hara.Teichaku"
                setting.BeamRebar.Hara.Teichaku = CDbl(value)
        End Select
    End Sub

End Class
End Namespace
