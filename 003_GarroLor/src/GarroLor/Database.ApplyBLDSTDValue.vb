' Copies one stored setting, given as a dotted tag and its text value, into the matching field of
' a building-standard structure record. ApplyStructureValue does all of this in one Select Case on
' the exact tag. The chosen branch converts the text with CBool, CInt or CDbl to suit the field's
' type, or stores it unchanged for text fields, and writes the result into the record passed
' ByRef. A caller builds a full record by calling it once per tag/value pair. Each call touches at
' most one field, so call order matters only when a tag repeats, and then the last value wins.
Imports SCLib4
Imports System.Data.SQLite
Imports SCLib4.FileFormat

Namespace GarroLor
Partial Public Class Database

#Region "更新履歴 2015.1021 〜 LengthStructure"

    ''' <summary>
    ''' Sets the single field named by tag from str. bldstd is ByRef so the write lands in the
    ''' caller's variable; if the record type is a value type, passing it ByVal would make every
    ''' assignment here vanish on return. A tag that matches no Case leaves the record untouched and
    ''' raises nothing, so an unknown key is ignored silently.
    ''' </summary>
    Private Sub ApplyStructureValue(ByVal tag As String, ByVal str As String, ByVal ver As String, ByRef bldstd As FileFormat.BLDSTDxStructure)

        ' Tags are compared as exact strings, so under the default binary comparison
        ' "kutai.PinAki" would not match "Kutai.PinAki". The tag text is a storage key written out
        ' by hand, not built from the member path, so renaming a field must leave its Case string
        ' alone or values stored under that key stop loading.
        Select Case tag
            Case "Kutai.WallStretch"                        '壁を構台と連結して伸ばす
                ' CBool accepts "True"/"False" in any letter case and numeric text, where zero
                ' gives False and any other number True; text such as "yes" or an empty string
                ' throws InvalidCastException, which escapes this method since nothing here
                ' catches it.
                bldstd.Kutai.WallStretch = CBool(str)
            Case "Kutai.PileStretch.Girder"                 '杭連結時に大梁を伸ばす
                bldstd.Kutai.PileStretch.Girder = CBool(str)
            Case "Kutai.PileStretch.Beam"                   '杭連結時に小梁を伸ばす
                bldstd.Kutai.PileStretch.Beam = CBool(str)
            Case "Kutai.PileStretch.Slab"                   '杭連結時に床Slabを伸ばす
                bldstd.Kutai.PileStretch.Slab = CBool(str)
            Case "Kutai.Diaphragm"                          'デフォルトのダイアフラムの有無
                bldstd.Kutai.Diaphragm = CBool(str)
            Case "Kutai.PinAki"                             'ピン部材間隔
                ' CInt rounds rather than truncates, using banker's rounding: "2.5" becomes 2 and
                ' "3.5" becomes 4, so a fractional stored value is changed without notice.
                bldstd.Kutai.PinAki = CInt(str)
            Case "Kutai.Chihanryoku"                        '土圧強制を小梁にも付与する
                bldstd.Kutai.Chihanryoku = CInt(str)
            Case "Kutai.BuzaiConnectDist"                   '構台部材連結最大距離
                ' CDbl parses with the current culture, so "1.5" read on a system whose decimal
                ' separator is a comma may parse differently or fail; the same holds for every
                ' CDbl and CInt below.
                bldstd.Kutai.BuzaiConnectDist = CDbl(str)

            '-----------------------------------------------
            Case "Rebar.SiguHoop.Pitch"                     'シグマ欄のピッチ
                bldstd.Rebar.SiguHoop.Pitch = CDbl(str)
            Case "Rebar.SiguHoop.Mate"                      'シグマ欄の材料
                ' The material is text and is stored exactly as given, with no conversion, so
                ' unlike the numeric cases this branch does no parsing that could throw on bad
                ' content.
                bldstd.Rebar.SiguHoop.Mate = str
            Case "Rebar.GBtmAnchor"                         '大梁下端の定着アンカー
                bldstd.Rebar.GBtmAnchor = CInt(str)
            Case "Rebar.CTopHook"                           '単独柱上端のフック
                bldstd.Rebar.CTopHook = CInt(str)

            Case "Rebar.ColumnTeichaku.MinKei"              '柱主筋定着の出の鉄筋径による長さ
                bldstd.Rebar.ColumnTeichaku.MinKei = CInt(str)
            ' Array slots are addressed by tags that spell the index literally; only slots 1 and 2
            ' of U, D, L and R are filled here, slot 0 is never written, and a tag such as
            ' "Rebar.ColumnTeichaku.U(3)" matches nothing.
            Case "Rebar.ColumnTeichaku.U(1)"                '柱上端となる梁からの柱主筋の定着長さi
                bldstd.Rebar.ColumnTeichaku.U(1) = str
            Case "Rebar.ColumnTeichaku.U(2)"
                bldstd.Rebar.ColumnTeichaku.U(2) = str
            Case "Rebar.ColumnTeichaku.D(1)"                '柱下端となる梁の下端主筋としての柱主筋の定着長さi
                bldstd.Rebar.ColumnTeichaku.D(1) = str
            Case "Rebar.ColumnTeichaku.D(2)"
                bldstd.Rebar.ColumnTeichaku.D(2) = str
            Case "Rebar.ColumnTeichaku.L(1)"                '当該柱の左となる梁の定着長さi
                bldstd.Rebar.ColumnTeichaku.L(1) = str
            Case "Rebar.ColumnTeichaku.L(2)"
                bldstd.Rebar.ColumnTeichaku.L(2) = str
            Case "Rebar.ColumnTeichaku.R(1)"                '当該柱の右となる梁の定着長さi
                bldstd.Rebar.ColumnTeichaku.R(1) = str
            Case "Rebar.ColumnTeichaku.R(2)"
                bldstd.Rebar.ColumnTeichaku.R(2) = str
            Case "Rebar.ColumnTeichaku.Cir"                 '単独柱上端の定着長さ
                bldstd.Rebar.ColumnTeichaku.Cir = str
            ' The girder group mirrors the column group's MinKei, but its U and D arrays take
            ' three slots, 1 to 3, and it has no L, R or Cir entries.
            Case "Rebar.GirderTeichaku.MinKei"              '大梁主筋定着の出の鉄筋径による長さ
                bldstd.Rebar.GirderTeichaku.MinKei = CInt(str)
            Case "Rebar.GirderTeichaku.U(1)"                '大梁上端となる柱に接した側の定着長さi
                bldstd.Rebar.GirderTeichaku.U(1) = str
            Case "Rebar.GirderTeichaku.U(2)"
                bldstd.Rebar.GirderTeichaku.U(2) = str
            Case "Rebar.GirderTeichaku.U(3)"
                bldstd.Rebar.GirderTeichaku.U(3) = str
            Case "Rebar.GirderTeichaku.D(1)"                '大梁下端となる柱に接した側の定着長さi
                bldstd.Rebar.GirderTeichaku.D(1) = str
            Case "Rebar.GirderTeichaku.D(2)"
                bldstd.Rebar.GirderTeichaku.D(2) = str
            Case "Rebar.GirderTeichaku.D(3)"
                bldstd.Rebar.GirderTeichaku.D(3) = str
            Case "Rebar.GirderTeichaku.Top"                 '大梁上端の鉄筋を既定で入れる
                bldstd.Rebar.GirderTeichaku.Top = CInt(str)
            Case "Rebar.GirderTeichaku.Btm"                 '大梁下端の鉄筋を既定で入れる
                bldstd.Rebar.GirderTeichaku.Btm = CInt(str)
            Case "Rebar.TeichakuType"                       'デフォルトの定着タイプ
                bldstd.Rebar.TeichakuType = CInt(str)

            Case "Kaburi.ListZu.Hoop"                       'フープ部かぶり
                ' Cover values are all parsed as Double, so decimal text like "40.5" keeps its
                ' fraction instead of being rounded as the integer fields are.
                bldstd.Kaburi.ListZu.Hoop = CDbl(str)
            Case "Kaburi.ListZu.StpU"                       'スタラップ部上かぶり
                bldstd.Kaburi.ListZu.StpU = CDbl(str)
            Case "Kaburi.ListZu.StpD"                       'スタラップ部下かぶり
                bldstd.Kaburi.ListZu.StpD = CDbl(str)
            Case "Kaburi.ListZu.StpLR"                      'スタラップ部左右かぶり
                bldstd.Kaburi.ListZu.StpLR = CDbl(str)
            Case "Kaburi.FCom"                              '基礎部のかぶり
                bldstd.Kaburi.FCom = CDbl(str)
            Case "Kaburi.FTop"                              '杭天端の基礎コンクリートかぶり
                bldstd.Kaburi.FTop = CDbl(str)
            Case "Kaburi.FBtm"                              '杭下端の基礎コンクリートかぶり
                bldstd.Kaburi.FBtm = CDbl(str)
            Case "Kaburi.Hoop"                              'かぶり（建物）
                bldstd.Kaburi.Hoop = CDbl(str)

            ' GStpX, GStpY, FGStpX and FGStpY each take four sides, U, D, L and R, under their own
            ' tags; the four blocks write separate records, and a value set for one axis is never
            ' copied to the other.
            Case "Kaburi.GStpX.U"
                bldstd.Kaburi.GStpX.U = CDbl(str)
            Case "Kaburi.GStpX.D"
                bldstd.Kaburi.GStpX.D = CDbl(str)
            Case "Kaburi.GStpX.L"
                bldstd.Kaburi.GStpX.L = CDbl(str)
            Case "Kaburi.GStpX.R"
                bldstd.Kaburi.GStpX.R = CDbl(str)

            Case "Kaburi.GStpY.U"
                bldstd.Kaburi.GStpY.U = CDbl(str)
            Case "Kaburi.GStpY.D"
                bldstd.Kaburi.GStpY.D = CDbl(str)
            Case "Kaburi.GStpY.L"
                bldstd.Kaburi.GStpY.L = CDbl(str)
            Case "Kaburi.GStpY.R"
                bldstd.Kaburi.GStpY.R = CDbl(str)

            Case "Kaburi.FGStpX.U"
                bldstd.Kaburi.FGStpX.U = CDbl(str)
            Case "Kaburi.FGStpX.D"
                bldstd.Kaburi.FGStpX.D = CDbl(str)
            Case "Kaburi.FGStpX.L"
                bldstd.Kaburi.FGStpX.L = CDbl(str)
            Case "Kaburi.FGStpX.R"
                bldstd.Kaburi.FGStpX.R = CDbl(str)

            Case "Kaburi.FGStpY.U"
                bldstd.Kaburi.FGStpY.U = CDbl(str)
            Case "Kaburi.FGStpY.D"
                bldstd.Kaburi.FGStpY.D = CDbl(str)
            Case "Kaburi.FGStpY.L"
                bldstd.Kaburi.FGStpY.L = CDbl(str)
            Case "Kaburi.FGStpY.R"
                bldstd.Kaburi.FGStpY.R = CDbl(str)

                '柱深度設定フォームに用いる
            Case "ColumnFukasi.Hokyo.Atu1"
                bldstd.ColumnFukasi.Hokyo.Atu1 = CDbl(str)
            Case "ColumnFukasi.Hokyo.Atu2"
                bldstd.ColumnFukasi.Hokyo.Atu2 = CDbl(str)
            Case "ColumnFukasi.Hokyo.Kei1"
                ' Thicknesses and pitches in this block are Double, but bar sizes Kei1 to Kei3 and
                ' TeiType are Integer, so "13.0" for Kei1 becomes 13 while "12.5" becomes 12 by
                ' banker's rounding.
                bldstd.ColumnFukasi.Hokyo.Kei1 = CInt(str)
            Case "ColumnFukasi.Hokyo.Pitch1"
                bldstd.ColumnFukasi.Hokyo.Pitch1 = CDbl(str)
            Case "ColumnFukasi.Hokyo.Kei2"
                bldstd.ColumnFukasi.Hokyo.Kei2 = CInt(str)
            Case "ColumnFukasi.Hokyo.Pitch2"
                bldstd.ColumnFukasi.Hokyo.Pitch2 = CDbl(str)
            Case "ColumnFukasi.Hokyo.Kei3"
                bldstd.ColumnFukasi.Hokyo.Kei3 = CInt(str)
            Case "ColumnFukasi.Hokyo.Pitch3"
                bldstd.ColumnFukasi.Hokyo.Pitch3 = CDbl(str)
            Case "ColumnFukasi.Hokyo.TeiType"
                bldstd.ColumnFukasi.Hokyo.TeiType = CInt(str)
            Case "ColumnFukasi.Hokyo.TeiD"
                bldstd.ColumnFukasi.Hokyo.TeiD = CDbl(str)
            Case "ColumnFukasi.Hokyo.TeiMM"
                bldstd.ColumnFukasi.Hokyo.TeiMM = CDbl(str)

            Case "ColumnFukasi.Hoop.KeiFlag"
                ' KeiFlag and PitchFlag are integers stored beside Kei and Pitch; each is set by
                ' its own tag, so loading one of a pair does not change the other.
                bldstd.ColumnFukasi.Hoop.KeiFlag = CInt(str)
            Case "ColumnFukasi.Hoop.Kei"
                bldstd.ColumnFukasi.Hoop.Kei = CInt(str)
            Case "ColumnFukasi.Hoop.PitchFlag"
                bldstd.ColumnFukasi.Hoop.PitchFlag = CInt(str)
            Case "ColumnFukasi.Hoop.Pitch"
                bldstd.ColumnFukasi.Hoop.Pitch = CDbl(str)
            Case "ColumnFukasi.Hoop.TeiType"
                bldstd.ColumnFukasi.Hoop.TeiType = CInt(str)
            Case "ColumnFukasi.Hoop.TeiD"
                bldstd.ColumnFukasi.Hoop.TeiD = CDbl(str)
            Case "ColumnFukasi.Hoop.TeiMM"
                bldstd.ColumnFukasi.Hoop.TeiMM = CDbl(str)
            Case "ColumnFukasi.Hoop.Kaburi"
                bldstd.ColumnFukasi.Hoop.Kaburi = CDbl(str)

                '梁深度設定フォームに用いる
            Case "GirderFukasi.Hokyo.Atu1"
                ' The girder Hokyo block uses the same tags and conversions as the column one,
                ' differing only in the GirderFukasi prefix, and writes a separate record.
                bldstd.GirderFukasi.Hokyo.Atu1 = CDbl(str)
            Case "GirderFukasi.Hokyo.Atu2"
                bldstd.GirderFukasi.Hokyo.Atu2 = CDbl(str)
            Case "GirderFukasi.Hokyo.Kei1"
                bldstd.GirderFukasi.Hokyo.Kei1 = CInt(str)
            Case "GirderFukasi.Hokyo.Pitch1"
                bldstd.GirderFukasi.Hokyo.Pitch1 = CDbl(str)
            Case "GirderFukasi.Hokyo.Kei2"
                bldstd.GirderFukasi.Hokyo.Kei2 = CInt(str)
            Case "GirderFukasi.Hokyo.Pitch2"
                bldstd.GirderFukasi.Hokyo.Pitch2 = CDbl(str)
            Case "GirderFukasi.Hokyo.Kei3"
                bldstd.GirderFukasi.Hokyo.Kei3 = CInt(str)
            Case "GirderFukasi.Hokyo.Pitch3"
                bldstd.GirderFukasi.Hokyo.Pitch3 = CDbl(str)
            Case "GirderFukasi.Hokyo.TeiType"
                bldstd.GirderFukasi.Hokyo.TeiType = CInt(str)
            Case "GirderFukasi.Hokyo.TeiD"
                bldstd.GirderFukasi.Hokyo.TeiD = CDbl(str)
            Case "GirderFukasi.Hokyo.TeiMM"
                bldstd.GirderFukasi.Hokyo.TeiMM = CDbl(str)

            Case "GirderFukasi.Stp.KeiFlag"
                ' Stp takes the place that Hoop has in the column group, with the same eight
                ' fields and conversions.
                bldstd.GirderFukasi.Stp.KeiFlag = CInt(str)
            Case "GirderFukasi.Stp.Kei"
                bldstd.GirderFukasi.Stp.Kei = CInt(str)
            Case "GirderFukasi.Stp.PitchFlag"
                bldstd.GirderFukasi.Stp.PitchFlag = CInt(str)
            Case "GirderFukasi.Stp.Pitch"
                bldstd.GirderFukasi.Stp.Pitch = CDbl(str)
            Case "GirderFukasi.Stp.TeiType"
                bldstd.GirderFukasi.Stp.TeiType = CInt(str)
            Case "GirderFukasi.Stp.TeiD"
                bldstd.GirderFukasi.Stp.TeiD = CDbl(str)
            Case "GirderFukasi.Stp.TeiMM"
                bldstd.GirderFukasi.Stp.TeiMM = CDbl(str)
            Case "GirderFukasi.Stp.Kaburi"
                bldstd.GirderFukasi.Stp.Kaburi = CDbl(str)

            Case "GirderFukasi.Hara.KeiFlag"
                ' Hara carries only KeiFlag and Kei here; pitch and anchorage entries exist for
                ' Stp but have no Hara tags.
                bldstd.GirderFukasi.Hara.KeiFlag = CInt(str)
            Case "GirderFukasi.Hara.Kei"
                bldstd.GirderFukasi.Hara.Kei = CInt(str)

                'BarJointの設定
            Case "BarJoint.Kei1"
                ' Kei1, Kei2 and Rank are all read as Integer, so non-numeric text throws and
                ' fractional text is rounded.
                bldstd.BarJoint.Kei1 = CInt(str)
            Case "BarJoint.Kei2"
                bldstd.BarJoint.Kei2 = CInt(str)
            Case "BarJoint.Rank"
                bldstd.BarJoint.Rank = CInt(str)

                'GirderBottomAnchor
            Case "GBtmAnc.Top"
                ' The tag prefix is the short "GBtmAnc" while the field is GirderBottomAnchor, a
                ' record apart from Rebar.GBtmAnchor above; the two tags write different fields
                ' and neither sets the other.
                bldstd.GirderBottomAnchor.Top = CInt(str)
            Case "GBtmAnc.Btm"
                bldstd.GirderBottomAnchor.Btm = CInt(str)

            Case "PlateNutUse"
                ' PlateNutUse sits directly on the record rather than in a sub-group, so its tag
                ' has no dotted prefix.
                bldstd.PlateNutUse = CInt(str)
                '20180125追加
            Case "GirderRebar.Nige.U1"
                ' Nige holds six Double values, three upper (U1 to U3) and three lower (D1 to D3),
                ' each under its own tag.
                bldstd.GirderRebar.Nige.U1 = CDbl(str)
            Case "GirderRebar.Nige.U2"
                bldstd.GirderRebar.Nige.U2 = CDbl(str)
            Case "GirderRebar.Nige.U3"
                bldstd.GirderRebar.Nige.U3 = CDbl(str)
            Case "GirderRebar.Nige.D1"
                bldstd.GirderRebar.Nige.D1 = CDbl(str)
            Case "GirderRebar.Nige.D2"
                bldstd.GirderRebar.Nige.D2 = CDbl(str)
            Case "GirderRebar.Nige.D3"
                bldstd.GirderRebar.Nige.D3 = CDbl(str)
            Case "GirderRebar.TopYocho.Tanbu"
                bldstd.GirderRebar.TopYocho.Tanbu = CDbl(str)
            Case "GirderRebar.TopYocho.Chuou"
                bldstd.GirderRebar.TopYocho.Chuou = CDbl(str)
            Case "GirderRebar.AnchorMinLength"
                bldstd.GirderRebar.AnchorMinLength = CDbl(str)
            Case "GirderRebar.Hara.Yocho"
                bldstd.GirderRebar.Hara.Yocho = CDbl(str)
            Case "GirderRebar.Hara.MinKEI"
                ' Both the tag and the field spell "MinKEI" in upper case; with exact matching, a
                ' stored tag "GirderRebar.Hara.MinKei" would not reach this case.
                bldstd.GirderRebar.Hara.MinKEI = CInt(str)
            Case "GirderRebar.Hara.Teichaku"
                bldstd.GirderRebar.Hara.Teichaku = CDbl(str)
            '追加20180308
            Case "BeamRebar.Nige.U1"
                ' BeamRebar repeats the GirderRebar tags one for one with a different prefix and
                ' writes its own record, so setting a girder value never fills the beam one.
                bldstd.BeamRebar.Nige.U1 = CDbl(str)
            Case "BeamRebar.Nige.U2"
                bldstd.BeamRebar.Nige.U2 = CDbl(str)
            Case "BeamRebar.Nige.U3"
                bldstd.BeamRebar.Nige.U3 = CDbl(str)
            Case "BeamRebar.Nige.D1"
                bldstd.BeamRebar.Nige.D1 = CDbl(str)
            Case "BeamRebar.Nige.D2"
                bldstd.BeamRebar.Nige.D2 = CDbl(str)
            Case "BeamRebar.Nige.D3"
                bldstd.BeamRebar.Nige.D3 = CDbl(str)
            Case "BeamRebar.TopYocho.Tanbu"
                bldstd.BeamRebar.TopYocho.Tanbu = CDbl(str)
            Case "BeamRebar.TopYocho.Chuou"
                bldstd.BeamRebar.TopYocho.Chuou = CDbl(str)
            Case "BeamRebar.AnchorMinLength"
                bldstd.BeamRebar.AnchorMinLength = CDbl(str)
            Case "BeamRebar.Hara.Yocho"
                bldstd.BeamRebar.Hara.Yocho = CDbl(str)
            Case "BeamRebar.Hara.MinKEI"
                ' The same upper-case spelling applies here: "BeamRebar.Hara.MinKei" would miss
                ' this case.
                bldstd.BeamRebar.Hara.MinKEI = CInt(str)
            Case "BeamRebar.Hara.Teichaku"
                ' Teichaku is a Double here, while the Rebar group's Teichaku settings above are
                ' text arrays, so the same word maps to different types depending on the group.
                bldstd.BeamRebar.Hara.Teichaku = CDbl(str)
        End Select

    End Sub
#End Region


End Class
End Namespace
