/*
 * Holds only compile-time string constants, grouped in nested classes by member type: columns,
 * beams, braces, walls, slabs, foundations and placement, plus library part file names and member
 * kind labels. Other code can use a C# name instead of repeating the literal key text. Nothing
 * here has state or behavior. Every member is a const string, so its value is built into each
 * place that uses it when that code is compiled. The nesting only scopes names, as in
 * Tags.Column.Core.TopPitchBand or Tags.Beam.SteelBeam.JgWebPitch. The same key text recurs across
 * groups, and a few constants share one value under two names or differ only in letter case.
 */
using System;


namespace BeamExport
{
    // C#の構成要素をグループ化し、その名前を参照してアクセスする。

    class Tags
    {

        #region tag

        #region Col
        // EDI 敷地レオイアウトガイドで指定されたタグ
        internal const string Guid = "guid";
        /// <summary>
        /// These top-level constants are reached directly, as in Tags.Shape, without a nested
        /// class. A name here can match one in a nested class while holding different text:
        /// Tags.Coordinates is Japanese text, but Tags.Slab.Coordinates is the ASCII word.
        /// </summary>
        internal const string ProfileData = "ProfileData";
        internal const string Shape = "Shape";
        internal const string Fgo = "Fgo";
        internal const string CreateType = "CreateType";
        /// <summary>
        /// Symbol, FloorName, Coordinates, StructureType, Part, MemberPart and WallType hold
        /// Japanese text, unlike the ASCII keys around them. Any file or stream that carries these
        /// keys must keep their non-ASCII characters intact for the text to match.
        /// </summary>
        internal const string Symbol = "符号";
        internal const string FloorName = "階名";
        /// <summary>
        /// The five Kaburi_ keys differ only in their last letter, U, D, R, L or M. Each is an
        /// independent literal, so changing one value leaves the other four unchanged.
        /// </summary>
        internal const string KaburiU = "Kaburi_U";
        internal const string KaburiD = "Kaburi_D";
        internal const string KaburiR = "Kaburi_R";
        internal const string KaburiL = "Kaburi_L";
        internal const string KaburiM = "Kaburi_M";
        internal const string Coordinates = "座標";
        internal const string StructureType = "構造種別";
        internal const string Part = "部位";
        /// <summary>
        /// MemberPart holds exactly the same text as Part, so both names give one identical key.
        /// Editing either value alone would make them diverge, and the compiler would not warn
        /// about it.
        /// </summary>
        internal const string MemberPart = "部位";
        internal const string WallType = "壁種別";

        #endregion
        /// <summary>
        /// LibraryParts holds part file names ending in .gsm plus one tool label. The values
        /// contain spaces, Japanese characters and suffixes such as _2 or _DH. Any comparison
        /// against them depends on the exact characters.
        /// </summary>
        internal class LibraryParts
        {
            /// <summary>
            /// StandardTool is the only entry in this class without the .gsm extension.
            /// </summary>
            internal const string StandardTool = "標準ツール";
            internal const string RcColumnSlanted = "SSC標準 RC柱 斜め傾斜_2.gsm";
            /// <summary>
            /// RcBeamDh and RcBeam differ only by the _DH before the extension. A prefix test on
            /// the shared text before _2 would accept both names, so only a full-text comparison
            /// tells these two parts apart.
            /// </summary>
            internal const string RcBeamDh = "SSC標準 RC梁_2_DH.gsm";
            internal const string RcBeam = "SSC標準 RC梁_2.gsm";
            /// <summary>
            /// Four steel beam variants follow: _2_DH, _Pipe, _Box and the plain _2. Unlike the
            /// other two, the Pipe and Box names carry no _2 suffix.
            /// </summary>
            internal const string SteelBeamDh = "SSC標準 S梁_2_DH.gsm";
            internal const string SteelBeamPipe = "SSC標準 S梁_Pipe.gsm";
            internal const string SteelBeamBox = "SSC標準 S梁_Box.gsm";
            internal const string SteelBeam = "SSC標準 S梁_2.gsm";
        }
        /// <summary>
        /// Every value here is Japanese text. Foundation's value is a prefix of both
        /// FoundationBeam's and FoundationSmallBeam's values. A StartsWith or Contains test against
        /// Foundation would therefore also accept those two, while an equality test keeps all three
        /// apart.
        /// </summary>
        internal class MemberKinds
        {
            internal const string Girder = "大梁";
            internal const string FoundationBeam = "基礎梁";
            /// <summary>
            /// SmallBeam's text is the ending of FoundationSmallBeam's text. An EndsWith or
            /// Contains test on SmallBeam would match both, so only equality separates them.
            /// </summary>
            internal const string SmallBeam = "小梁";
            internal const string FoundationSmallBeam = "基礎小梁";
            internal const string Brace = "ブレース";
            internal const string Wall = "壁";
            internal const string Slab = "床";
            internal const string Foundation = "基礎";
        }
        /// <summary>
        /// Column keeps keys shared by all columns at its top level. It splits section data into
        /// Core, whose keys are mostly reinforcement sizes, counts and pitches, and SteelColumn,
        /// whose keys describe section shapes and JC_ joint values.
        /// </summary>
        internal class Column
        {
            /// <summary>
            /// 柱_EDI
            /// </summary>
            internal const string StrengthConcrete = "strength_concrete";
            /// <summary>
            /// Fc and FcAlt both hold the upper-case text FC, so either name yields the same key.
            /// Beam.RcGirder.Fc, Footing.Fc and Pile.Fc hold Fc instead. The same-looking constant
            /// name therefore gives different text depending on the class it is read from.
            /// </summary>
            internal const string Fc = "FC";
            internal const string FcAlt = "FC";
            /// <summary>
            /// BottomOffset and Height have the same text in Wall. Each class defines its own copy,
            /// so the two agree only while both literals stay identical.
            /// </summary>
            internal const string BottomOffset = "bottomOffset";
            internal const string Height = "height";
            internal const string TopOffset = "topOffset";
            internal const string RelativeTopStory = "relativeTopStory";
            /// <summary>
            /// IsSlanted and SlantAngle repeat the text of the Beam and Brace constants with those
            /// names. They are separate constants that happen to share values.
            /// </summary>
            internal const string IsSlanted = "isSlanted";
            internal const string SlantAngle = "slantAngle";
            internal const string SlantDirectionAngle = "slantDirectionAngle";
            internal const string AxisRotationAngle = "axisRotationAngle";
            internal const string CoreAnchor = "coreAnchor";
            /// <summary>
            /// OrigoPosX and OrigoPosY are distinct strings from Placement.PosX (posX) and the beam
            /// keys posx and posy, even though all of them relate to X and Y.
            /// </summary>
            internal const string OrigoPosX = "origoPosX";
            internal const string OrigoPosY = "origoPosY";
            /// <summary>
            /// 柱_EDI コアサイズ
            /// </summary>
            internal class Core
            {
                /// <summary>
                /// FloorInd has the same text as Beam.FloorInd, Beam.RcGirder.FloorInd,
                /// Brace.FloorInd and Placement.FloorInd, so all five constants resolve to
                /// floorInd.
                /// </summary>
                internal const string FloorInd = "floorInd";
                internal const string CoreWidth = "coreWidth";
                internal const string CoreDepth = "coreDepth";
                /// <summary>
                /// The TOP_ keys here, 33 of them, are mirrored one for one by the 33 BASE_ keys
                /// below, with the same suffixes in the same order. For example, TOP_pitch_band
                /// pairs with BASE_pitch_band.
                /// </summary>
                internal const string TopDReinforcementMain = "TOP_D_reinforcement_main";
                internal const string TopDReinforcement2ndMain = "TOP_D_reinforcement_2nd_main";
                internal const string TopStrengthReinforcementMain = "TOP_strength_reinforcement_main";
                internal const string TopStrengthReinforcement2ndMain = "TOP_strength_reinforcement_2nd_main";
                /// <summary>
                /// Each count key combines three parts: main or 2nd_main, the axis X or Y, and the
                /// ordinal 1st or 2nd. That gives 2×2×2 = 8 keys per end. For example,
                /// TOP_count_2nd_main_Y_2nd is 2nd_main on Y with ordinal 2nd.
                /// </summary>
                internal const string TopCountMainX1st = "TOP_count_main_X_1st";
                internal const string TopCount2ndMainX1st = "TOP_count_2nd_main_X_1st";
                internal const string TopCountMainX2nd = "TOP_count_main_X_2nd";
                internal const string TopCount2ndMainX2nd = "TOP_count_2nd_main_X_2nd";
                internal const string TopCountMainY1st = "TOP_count_main_Y_1st";
                internal const string TopCount2ndMainY1st = "TOP_count_2nd_main_Y_1st";
                internal const string TopCountMainY2nd = "TOP_count_main_Y_2nd";
                internal const string TopCount2ndMainY2nd = "TOP_count_2nd_main_Y_2nd";
                /// <summary>
                /// The band group has five keys: D_, strength_, pitch_, and count_..._dir_ for X
                /// and Y. It has the same shape as the siguband group further down. The axial group
                /// instead has no strength_ key and adds two center_ keys.
                /// </summary>
                internal const string TopDReinforcementBand = "TOP_D_reinforcement_band";
                internal const string TopStrengthReinforcementBand = "TOP_strength_reinforcement_band";
                internal const string TopPitchBand = "TOP_pitch_band";
                internal const string TopCountBandDirX = "TOP_count_band_dir_X";
                internal const string TopCountBandDirY = "TOP_count_band_dir_Y";
                /// <summary>
                /// The axial group pairs each plain key with a 2nd_ variant, for D_reinforcement
                /// and for the X and Y counts, but its two center_ keys have no 2nd_ form.
                /// </summary>
                internal const string TopDReinforcementAxial = "TOP_D_reinforcement_axial";
                internal const string TopDReinforcement2ndAxial = "TOP_D_reinforcement_2nd_axial";
                internal const string TopCountAxialX = "TOP_count_axial_X";
                internal const string TopCount2ndAxialX = "TOP_count_2nd_axial_X";
                internal const string TopCountAxialY = "TOP_count_axial_Y";
                internal const string TopCount2ndAxialY = "TOP_count_2nd_axial_Y";
                internal const string TopCenterAxialX = "TOP_center_axial_X";
                internal const string TopCenterAxialY = "TOP_center_axial_Y";
                /// <summary>
                /// The bar_spacing group has only D_, strength_ and pitch_ keys, with no count
                /// keys.
                /// </summary>
                internal const string TopDBarSpacing = "TOP_D_bar_spacing";
                internal const string TopStrengthBarSpacing = "TOP_strength_bar_spacing";
                internal const string TopPitchBarSpacing = "TOP_pitch_bar_spacing";
                internal const string TopDReinforcementSiguband = "TOP_D_reinforcement_siguband";
                internal const string TopStrengthReinforcementSiguband = "TOP_strength_reinforcement_siguband";
                internal const string TopPitchSiguband = "TOP_pitch_siguband";
                internal const string TopCountSigubandDirX = "TOP_count_siguband_dir_X";
                internal const string TopCountSigubandDirY = "TOP_count_siguband_dir_Y";
                /// <summary>
                /// The BASE_ block repeats the TOP_ block's suffixes in the same order. Each BASE_
                /// key differs from its TOP_ partner only in the prefix.
                /// </summary>
                internal const string BaseDReinforcementMain = "BASE_D_reinforcement_main";
                internal const string BaseDReinforcement2ndMain = "BASE_D_reinforcement_2nd_main";
                internal const string BaseStrengthReinforcementMain = "BASE_strength_reinforcement_main";
                internal const string BaseStrengthReinforcement2ndMain = "BASE_strength_reinforcement_2nd_main";
                internal const string BaseCountMainX1st = "BASE_count_main_X_1st";
                internal const string BaseCount2ndMainX1st = "BASE_count_2nd_main_X_1st";
                internal const string BaseCountMainX2nd = "BASE_count_main_X_2nd";
                internal const string BaseCount2ndMainX2nd = "BASE_count_2nd_main_X_2nd";
                internal const string BaseCountMainY1st = "BASE_count_main_Y_1st";
                internal const string BaseCount2ndMainY1st = "BASE_count_2nd_main_Y_1st";
                internal const string BaseCountMainY2nd = "BASE_count_main_Y_2nd";
                internal const string BaseCount2ndMainY2nd = "BASE_count_2nd_main_Y_2nd";
                internal const string BaseDReinforcementBand = "BASE_D_reinforcement_band";
                internal const string BaseStrengthReinforcementBand = "BASE_strength_reinforcement_band";
                internal const string BasePitchBand = "BASE_pitch_band";
                internal const string BaseCountBandDirX = "BASE_count_band_dir_X";
                internal const string BaseCountBandDirY = "BASE_count_band_dir_Y";
                internal const string BaseDReinforcementAxial = "BASE_D_reinforcement_axial";
                internal const string BaseDReinforcement2ndAxial = "BASE_D_reinforcement_2nd_axial";
                internal const string BaseCountAxialX = "BASE_count_axial_X";
                internal const string BaseCount2ndAxialX = "BASE_count_2nd_axial_X";
                internal const string BaseCountAxialY = "BASE_count_axial_Y";
                internal const string BaseCount2ndAxialY = "BASE_count_2nd_axial_Y";
                internal const string BaseCenterAxialX = "BASE_center_axial_X";
                internal const string BaseCenterAxialY = "BASE_center_axial_Y";
                internal const string BaseDBarSpacing = "BASE_D_bar_spacing";
                internal const string BaseStrengthBarSpacing = "BASE_strength_bar_spacing";
                internal const string BasePitchBarSpacing = "BASE_pitch_bar_spacing";
                internal const string BaseDReinforcementSiguband = "BASE_D_reinforcement_siguband";
                internal const string BaseStrengthReinforcementSiguband = "BASE_strength_reinforcement_siguband";
                internal const string BasePitchSiguband = "BASE_pitch_siguband";
                internal const string BaseCountSigubandDirX = "BASE_count_siguband_dir_X";
                internal const string BaseCountSigubandDirY = "BASE_count_siguband_dir_Y";
                /// <summary>
                /// From MAT onward, the keys change from underscore-separated words to short
                /// mixed-case names. MAT has the same text as Placement.MatUpper and differs only
                /// in case from Placement.Mat.
                /// </summary>
                internal const string MAT = "MAT";
                internal const string H = "H";
                /// <summary>
                /// BB and DD also appear with the same text in Foundation.Footing. They also appear
                /// as the second part of the L, C and R girder keys LBB, CDD and so on.
                /// </summary>
                internal const string BB = "BB";
                internal const string DD = "DD";
                internal const string Type = "Type";
                internal const string DH = "DH";
                internal const string DV = "DV";
                /// <summary>
                /// The T-prefixed keys from TFuto to THabaPich, 28 of them, are matched by the
                /// B-prefixed keys from BFuto to BHabaPich. Both runs have the same remainder in
                /// the same order.
                /// </summary>
                internal const string TFuto = "TFuto";
                internal const string THoso = "THoso";
                internal const string TFutoKind = "TFutoKind";
                internal const string THosoKind = "THosoKind";
                /// <summary>
                /// The Futo and Hoso keys alternate, Futo first, for each of X1, X2, Y1 and Y2.
                /// That gives two keys per position and eight per end.
                /// </summary>
                internal const string TFutoX1 = "TFutoX1";
                internal const string THosoX1 = "THosoX1";
                internal const string TFutoX2 = "TFutoX2";
                internal const string THosoX2 = "THosoX2";
                internal const string TFutoY1 = "TFutoY1";
                internal const string THosoY1 = "THosoY1";
                internal const string TFutoY2 = "TFutoY2";
                internal const string THosoY2 = "THosoY2";
                internal const string THoop = "THoop";
                /// <summary>
                /// THoopObiAbaraKind uses the same ObiAbaraKind ending as the girder stirrup keys
                /// LSObiAbaraKind, CSObiAbaraKind and RSObiAbaraKind.
                /// </summary>
                internal const string THoopObiAbaraKind = "THoopObiAbaraKind";
                internal const string THoopPich = "THoopPich";
                internal const string THoopNumX = "THoopNumX";
                internal const string THoopNumY = "THoopNumY";
                /// <summary>
                /// The Shin keys repeat the Futo/Hoso pairing with a bare form, an X form and a Y
                /// form. Two Kaburi keys follow for X and Y.
                /// </summary>
                internal const string TShinFuto = "TShinFuto";
                internal const string TShinHoso = "TShinHoso";
                internal const string TShinFutoX = "TShinFutoX";
                internal const string TShinHosoX = "TShinHosoX";
                internal const string TShinFutoY = "TShinFutoY";
                internal const string TShinHosoY = "TShinHosoY";
                internal const string TShinXKaburi = "TShinXKaburi";
                internal const string TShinYKaburi = "TShinYKaburi";
                internal const string THaba = "THaba";
                internal const string THabaKind = "THabaKind";
                internal const string THabaPich = "THabaPich";
                /// <summary>
                /// The B-prefixed run mirrors the T-prefixed run above with only the first letter
                /// changed. For example, THoopNumX pairs with BHoopNumX.
                /// </summary>
                internal const string BFuto = "BFuto";
                internal const string BHoso = "BHoso";
                internal const string BFutoKind = "BFutoKind";
                internal const string BHosoKind = "BHosoKind";
                internal const string BFutoX1 = "BFutoX1";
                internal const string BHosoX1 = "BHosoX1";
                internal const string BFutoX2 = "BFutoX2";
                internal const string BHosoX2 = "BHosoX2";
                internal const string BFutoY1 = "BFutoY1";
                internal const string BHosoY1 = "BHosoY1";
                internal const string BFutoY2 = "BFutoY2";
                internal const string BHosoY2 = "BHosoY2";
                internal const string BHoop = "BHoop";
                internal const string BHoopObiAbaraKind = "BHoopObiAbaraKind";
                internal const string BHoopPich = "BHoopPich";
                internal const string BHoopNumX = "BHoopNumX";
                internal const string BHoopNumY = "BHoopNumY";
                internal const string BShinFuto = "BShinFuto";
                internal const string BShinHoso = "BShinHoso";
                internal const string BShinFutoX = "BShinFutoX";
                internal const string BShinHosoX = "BShinHosoX";
                internal const string BShinFutoY = "BShinFutoY";
                internal const string BShinHosoY = "BShinHosoY";
                internal const string BShinXKaburi = "BShinXKaburi";
                internal const string BShinYKaburi = "BShinYKaburi";
                internal const string BHaba = "BHaba";
                internal const string BHabaKind = "BHabaKind";
                internal const string BHabaPich = "BHabaPich";
                /// <summary>
                /// THoopType and BHoopType come after both runs rather than next to THoop and
                /// BHoop. Only their names tie them to those groups.
                /// </summary>
                internal const string THoopType = "THoopType";
                internal const string BHoopType = "BHoopType";
            }
            /// <summary>
            /// SteelColumn keys come in four parts. First are the Top_ and BASE_ section keys, each
            /// in a Y and an X variant. Then come the JC_ joint keys, then two Japanese
            /// end-condition keys.
            /// </summary>
            internal class SteelColumn
            {
                internal const string SType = "SType";
                /// <summary>
                /// The Top_ keys end in a lower-case axis letter, as in Top_Typey and Top_Bx, while
                /// the constant names use an upper-case Y or X. The Y set comes before the X set.
                /// </summary>
                internal const string TopTypeY = "Top_Typey";
                internal const string TopTypeX = "Top_Typex";
                internal const string TopMaterialY = "Top_Materialy";
                internal const string TopMaterialX = "Top_Materialx";
                internal const string TopBY = "Top_By";
                internal const string TopHY = "Top_Hy";
                internal const string TopTwY = "Top_twy";
                internal const string TopTfY = "Top_tfy";
                internal const string TopRY = "Top_ry";
                internal const string TopBX = "Top_Bx";
                internal const string TopHX = "Top_Hx";
                internal const string TopTwX = "Top_twx";
                internal const string TopTfX = "Top_tfx";
                internal const string TopRX = "Top_rx";
                /// <summary>
                /// BASE_ is upper case here, while Top_ has only an initial capital. Core's TOP_
                /// and this class's Top_ are therefore different prefixes and never produce the
                /// same key.
                /// </summary>
                internal const string BaseTypeY = "BASE_Typey";
                internal const string BaseTypeX = "BASE_Typex";
                internal const string BaseMaterialY = "BASE_Materialy";
                internal const string BaseMaterialX = "BASE_Materialx";
                internal const string BaseBY = "BASE_By";
                internal const string BaseHY = "BASE_Hy";
                internal const string BaseTwY = "BASE_twy";
                internal const string BaseTfY = "BASE_tfy";
                internal const string BaseRY = "BASE_ry";
                internal const string BaseBX = "BASE_Bx";
                internal const string BaseHX = "BASE_Hx";
                internal const string BaseTwX = "BASE_twx";
                internal const string BaseTfX = "BASE_tfx";
                internal const string BaseRX = "BASE_rx";
                internal const string JcName = "JC_name";
                internal const string JcNameBolt = "JC_name_bolt";
                internal const string JcStrengthBolt = "JC_strength_bolt";
                internal const string JcStrengthPlate = "JC_strength_plate";
                internal const string JcType = "JC_Type";
                /// <summary>
                /// JcOffsetHX and JcOffsetHY end in HX and HY in upper case, unlike the lower-case
                /// axis letters in the section keys above.
                /// </summary>
                internal const string JcOffsetHX = "JC_offset_HX";
                internal const string JcOffsetHY = "JC_offset_HY";
                internal const string JcClearance = "JC_clearance";
                /// <summary>
                /// The JC_ keys form six groups: Flange, WebLong and WebShort for X, then the same
                /// three for Y. The suffixes match between X and Y, so JC_XFlange_pitch pairs with
                /// JC_YFlange_pitch.
                /// </summary>
                internal const string JcXFlangeIsZigzag = "JC_XFlange_isZigzag";
                internal const string JcXFlangeNf = "JC_XFlange_nf";
                internal const string JcXFlangeMf = "JC_XFlange_mf";
                internal const string JcXFlangeKubiL = "JC_XFlange_KubiL";
                internal const string JcXFlangeG1 = "JC_XFlange_g1";
                internal const string JcXFlangeG2 = "JC_XFlange_g2";
                internal const string JcXFlangePitch = "JC_XFlange_pitch";
                internal const string JcXFlangeE1 = "JC_XFlange_e1";
                /// <summary>
                /// The flange groups carry two plate triples, outside_ and inside_, each with
                /// thickness, width and length. The web groups carry a single plate_ triple.
                /// </summary>
                internal const string JcXFlangeOutsideThickness = "JC_XFlange_outside_thickness";
                internal const string JcXFlangeOutsideWidth = "JC_XFlange_outside_width";
                internal const string JcXFlangeOutsideLength = "JC_XFlange_outside_length";
                internal const string JcXFlangeInsideThickness = "JC_XFlange_inside_thickness";
                internal const string JcXFlangeInsideWidth = "JC_XFlange_inside_width";
                internal const string JcXFlangeInsideLength = "JC_XFlange_inside_length";
                /// <summary>
                /// WebLong and WebShort share the same nine suffixes and differ only in the Long or
                /// Short word. In the web groups mw comes before nw, the reverse of nf before mf in
                /// the flange groups.
                /// </summary>
                internal const string JcXWebLongMw = "JC_XWebLong_mw";
                internal const string JcXWebLongNw = "JC_XWebLong_nw";
                internal const string JcXWebLongKubiL = "JC_XWebLong_KubiL";
                internal const string JcXWebLongPitchDepth = "JC_XWebLong_pitch_depth";
                internal const string JcXWebLongPitch = "JC_XWebLong_pitch";
                internal const string JcXWebLongE1 = "JC_XWebLong_e1";
                internal const string JcXWebLongPlateThickness = "JC_XWebLong_plate_thickness";
                internal const string JcXWebLongPlateWidth = "JC_XWebLong_plate_width";
                internal const string JcXWebLongPlateLength = "JC_XWebLong_plate_length";
                internal const string JcXWebShortMw = "JC_XWebShort_mw";
                internal const string JcXWebShortNw = "JC_XWebShort_nw";
                internal const string JcXWebShortKubiL = "JC_XWebShort_KubiL";
                internal const string JcXWebShortPitchDepth = "JC_XWebShort_pitch_depth";
                internal const string JcXWebShortPitch = "JC_XWebShort_pitch";
                internal const string JcXWebShortE1 = "JC_XWebShort_e1";
                internal const string JcXWebShortPlateThickness = "JC_XWebShort_plate_thickness";
                internal const string JcXWebShortPlateWidth = "JC_XWebShort_plate_width";
                internal const string JcXWebShortPlateLength = "JC_XWebShort_plate_length";
                /// <summary>
                /// The Y flange group repeats the 14 X flange suffixes in the same order.
                /// </summary>
                internal const string JcYFlangeIsZigzag = "JC_YFlange_isZigzag";
                internal const string JcYFlangeNf = "JC_YFlange_nf";
                internal const string JcYFlangeMf = "JC_YFlange_mf";
                internal const string JcYFlangeKubiL = "JC_YFlange_KubiL";
                internal const string JcYFlangeG1 = "JC_YFlange_g1";
                internal const string JcYFlangeG2 = "JC_YFlange_g2";
                internal const string JcYFlangePitch = "JC_YFlange_pitch";
                internal const string JcYFlangeE1 = "JC_YFlange_e1";
                internal const string JcYFlangeOutsideThickness = "JC_YFlange_outside_thickness";
                internal const string JcYFlangeOutsideWidth = "JC_YFlange_outside_width";
                internal const string JcYFlangeOutsideLength = "JC_YFlange_outside_length";
                internal const string JcYFlangeInsideThickness = "JC_YFlange_inside_thickness";
                internal const string JcYFlangeInsideWidth = "JC_YFlange_inside_width";
                internal const string JcYFlangeInsideLength = "JC_YFlange_inside_length";
                internal const string JcYWebLongMw = "JC_YWebLong_mw";
                internal const string JcYWebLongNw = "JC_YWebLong_nw";
                internal const string JcYWebLongKubiL = "JC_YWebLong_KubiL";
                internal const string JcYWebLongPitchDepth = "JC_YWebLong_pitch_depth";
                internal const string JcYWebLongPitch = "JC_YWebLong_pitch";
                internal const string JcYWebLongE1 = "JC_YWebLong_e1";
                internal const string JcYWebLongPlateThickness = "JC_YWebLong_plate_thickness";
                internal const string JcYWebLongPlateWidth = "JC_YWebLong_plate_width";
                internal const string JcYWebLongPlateLength = "JC_YWebLong_plate_length";
                internal const string JcYWebShortMw = "JC_YWebShort_mw";
                internal const string JcYWebShortNw = "JC_YWebShort_nw";
                internal const string JcYWebShortKubiL = "JC_YWebShort_KubiL";
                internal const string JcYWebShortPitchDepth = "JC_YWebShort_pitch_depth";
                internal const string JcYWebShortPitch = "JC_YWebShort_pitch";
                internal const string JcYWebShortE1 = "JC_YWebShort_e1";
                internal const string JcYWebShortPlateThickness = "JC_YWebShort_plate_thickness";
                internal const string JcYWebShortPlateWidth = "JC_YWebShort_plate_width";
                internal const string JcYWebShortPlateLength = "JC_YWebShort_plate_length";
                /// <summary>
                /// The two end-condition keys are Japanese text, unlike the ASCII JC_ and section
                /// keys above them. Beam.SteelBeam and Brace instead use separate Japanese start
                /// and end condition keys.
                /// </summary>
                internal const string TopEndCondition = "柱頭材端条件";
                internal const string BaseEndCondition = "柱脚材端条件";
            }
        }
        /// <summary>
        /// Beam keeps line-placement keys at its top level and nests RcGirder and SteelBeam. The
        /// begCX to level texts also appear in Brace, and begCX to endCY also appear in Wall.
        /// </summary>
        internal class Beam
        {
            /// <summary>
            /// BegCX, BegCY, EndCX and EndCY have the same text in Beam, Brace and Wall. Each class
            /// keeps its own copy.
            /// </summary>
            internal const string BegCX = "begCX";
            internal const string BegCY = "begCY";
            internal const string EndCX = "endCX";
            internal const string EndCY = "endCY";
            internal const string IsSlanted = "isSlanted";
            internal const string SlantAngle = "slantAngle";
            internal const string FloorInd = "floorInd";
            internal const string Level = "level";
            internal const string Edge = "Edge";
            /// <summary>
            /// Cantilever is the only Japanese key among Beam's top-level constants.
            /// </summary>
            internal const string Cantilever = "片持梁";

            /// <summary>
            /// 大梁_EDI
            /// </summary>
            internal class RcGirder
            {
                /// <summary>
                /// Inside RcGirder this FloorInd hides Beam.FloorInd. Tags.Beam.RcGirder.FloorInd
                /// and Tags.Beam.FloorInd are two constants with equal text.
                /// </summary>
                internal const string FloorInd = "floorInd";
                internal const string StbSectionNumBeam = "StbSectionNum_Beam";
                /// <summary>
                /// RcGirder repeats one 20-key block three times, with START_, CENTER_ and END_
                /// prefixes. Each block has four D_/strength_ keys, twelve count keys and four
                /// stirrup keys.
                /// </summary>
                internal const string StartDReinforcementMain = "START_D_reinforcement_main";
                internal const string StartDReinforcement2ndMain = "START_D_reinforcement_2nd_main";
                internal const string StartStrengthReinforcementMain = "START_strength_reinforcement_main";
                internal const string StartStrengthReinforcement2ndMain = "START_strength_reinforcement_2nd_main";
                /// <summary>
                /// Each count key combines main or 2nd_main, top or bottom, and an ordinal 1st, 2nd
                /// or 3rd, giving 2×2×3 = 12 keys. The column counts instead use X and Y with only
                /// 1st and 2nd.
                /// </summary>
                internal const string StartCountMainTop1st = "START_count_main_top_1st";
                internal const string StartCount2ndMainTop1st = "START_count_2nd_main_top_1st";
                internal const string StartCountMainTop2nd = "START_count_main_top_2nd";
                internal const string StartCount2ndMainTop2nd = "START_count_2nd_main_top_2nd";
                internal const string StartCountMainTop3rd = "START_count_main_top_3rd";
                internal const string StartCount2ndMainTop3rd = "START_count_2nd_main_top_3rd";
                internal const string StartCountMainBottom1st = "START_count_main_bottom_1st";
                internal const string StartCount2ndMainBottom1st = "START_count_2nd_main_bottom_1st";
                internal const string StartCountMainBottom2nd = "START_count_main_bottom_2nd";
                internal const string StartCount2ndMainBottom2nd = "START_count_2nd_main_bottom_2nd";
                internal const string StartCountMainBottom3rd = "START_count_main_bottom_3rd";
                internal const string StartCount2ndMainBottom3rd = "START_count_2nd_main_bottom_3rd";
                /// <summary>
                /// Each stirrup block has D_, strength_, pitch_ and count_ keys. It has no 2nd_
                /// variant, unlike the main reinforcement keys.
                /// </summary>
                internal const string StartDStirrup = "START_D_stirrup";
                internal const string StartStrengthStirrup = "START_strength_stirrup";
                internal const string StartPitchStirrup = "START_pitch_stirrup";
                internal const string StartCountStirrup = "START_count_stirrup";
                /// <summary>
                /// The CENTER_ block has the same 20 suffixes in the same order as START_.
                /// </summary>
                internal const string CenterDReinforcementMain = "CENTER_D_reinforcement_main";
                internal const string CenterDReinforcement2ndMain = "CENTER_D_reinforcement_2nd_main";
                internal const string CenterStrengthReinforcementMain = "CENTER_strength_reinforcement_main";
                internal const string CenterStrengthReinforcement2ndMain = "CENTER_strength_reinforcement_2nd_main";
                internal const string CenterCountMainTop1st = "CENTER_count_main_top_1st";
                internal const string CenterCount2ndMainTop1st = "CENTER_count_2nd_main_top_1st";
                internal const string CenterCountMainTop2nd = "CENTER_count_main_top_2nd";
                internal const string CenterCount2ndMainTop2nd = "CENTER_count_2nd_main_top_2nd";
                internal const string CenterCountMainTop3rd = "CENTER_count_main_top_3rd";
                internal const string CenterCount2ndMainTop3rd = "CENTER_count_2nd_main_top_3rd";
                internal const string CenterCountMainBottom1st = "CENTER_count_main_bottom_1st";
                internal const string CenterCount2ndMainBottom1st = "CENTER_count_2nd_main_bottom_1st";
                internal const string CenterCountMainBottom2nd = "CENTER_count_main_bottom_2nd";
                internal const string CenterCount2ndMainBottom2nd = "CENTER_count_2nd_main_bottom_2nd";
                internal const string CenterCountMainBottom3rd = "CENTER_count_main_bottom_3rd";
                internal const string CenterCount2ndMainBottom3rd = "CENTER_count_2nd_main_bottom_3rd";
                internal const string CenterDStirrup = "CENTER_D_stirrup";
                internal const string CenterStrengthStirrup = "CENTER_strength_stirrup";
                internal const string CenterPitchStirrup = "CENTER_pitch_stirrup";
                internal const string CenterCountStirrup = "CENTER_count_stirrup";
                /// <summary>
                /// The END_ block completes the three-way repeat with the same 20 suffixes.
                /// </summary>
                internal const string EndDReinforcementMain = "END_D_reinforcement_main";
                internal const string EndDReinforcement2ndMain = "END_D_reinforcement_2nd_main";
                internal const string EndStrengthReinforcementMain = "END_strength_reinforcement_main";
                internal const string EndStrengthReinforcement2ndMain = "END_strength_reinforcement_2nd_main";
                internal const string EndCountMainTop1st = "END_count_main_top_1st";
                internal const string EndCount2ndMainTop1st = "END_count_2nd_main_top_1st";
                internal const string EndCountMainTop2nd = "END_count_main_top_2nd";
                internal const string EndCount2ndMainTop2nd = "END_count_2nd_main_top_2nd";
                internal const string EndCountMainTop3rd = "END_count_main_top_3rd";
                internal const string EndCount2ndMainTop3rd = "END_count_2nd_main_top_3rd";
                internal const string EndCountMainBottom1st = "END_count_main_bottom_1st";
                internal const string EndCount2ndMainBottom1st = "END_count_2nd_main_bottom_1st";
                internal const string EndCountMainBottom2nd = "END_count_main_bottom_2nd";
                internal const string EndCount2ndMainBottom2nd = "END_count_2nd_main_bottom_2nd";
                internal const string EndCountMainBottom3rd = "END_count_main_bottom_3rd";
                internal const string EndCount2ndMainBottom3rd = "END_count_2nd_main_bottom_3rd";
                internal const string EndDStirrup = "END_D_stirrup";
                internal const string EndStrengthStirrup = "END_strength_stirrup";
                internal const string EndPitchStirrup = "END_pitch_stirrup";
                internal const string EndCountStirrup = "END_count_stirrup";
                internal const string DReinforcementWeb = "D_reinforcement_web";
                internal const string CountWeb = "count_web";
                /// <summary>
                /// The four egge keys do not share a casing pattern: START_egge_bottom,
                /// START_egge_Top, End_egge_bottom and END_egge_top. Each differs in the case of
                /// its prefix or last word, so each must be written exactly as given.
                /// </summary>
                internal const string StartEggeBottom = "START_egge_bottom";
                internal const string StartEggeTop = "START_egge_Top";
                internal const string EndEggeBottom = "End_egge_bottom";
                internal const string EndEggeTop = "END_egge_top";
                internal const string StartCutOff = "START_CutOff";
                internal const string EndCutOff = "END_CutOff";
                /// <summary>
                /// From Type onward the keys are short mixed-case names. Type, Length, DeLeng, PosX
                /// and PosY have the same text as SteelBeam's constants with those names. The value
                /// posx differs only in case from Placement.PosX's posX.
                /// </summary>
                internal const string Type = "Type";
                internal const string Length = "Length";
                internal const string DeLeng = "DeLeng";
                internal const string PosX = "posx";
                internal const string PosY = "posy";
                /// <summary>
                /// LBB/LDD, CBB/CDD and RBB/RDD put a leading L, C or R before the BB and DD texts
                /// that Column.Core and Foundation.Footing use without a prefix.
                /// </summary>
                internal const string LBB = "LBB";
                internal const string LDD = "LDD";
                internal const string CBB = "CBB";
                internal const string CDD = "CDD";
                internal const string RBB = "RBB";
                internal const string RDD = "RDD";
                /// <summary>
                /// Llen, Rlen, eL, eR, Llvl and Rlvl appear with the same text in SteelBeam. The
                /// values eL and eR start in lower case, although their constant names EL and ER
                /// are upper case.
                /// </summary>
                internal const string Llen = "Llen";
                internal const string Rlen = "Rlen";
                internal const string EL = "eL";
                internal const string ER = "eR";
                internal const string Llvl = "Llvl";
                internal const string Rlvl = "Rlvl";
                /// <summary>
                /// This Fc holds mixed-case Fc, while Column.Fc holds FC. Code handling both
                /// columns and girders gets different key text through the same-named constant.
                /// </summary>
                internal const string Fc = "Fc";
                /// <summary>
                /// For each of L, C and R there is a quartet of Futo, Hoso, FutoKind and HosoKind.
                /// Twelve position keys per letter follow below.
                /// </summary>
                internal const string LFuto = "LFuto";
                internal const string LHoso = "LHoso";
                internal const string LFutoKind = "LFutoKind";
                internal const string LHosoKind = "LHosoKind";
                internal const string CFuto = "CFuto";
                internal const string CHoso = "CHoso";
                internal const string CFutoKind = "CFutoKind";
                internal const string CHosoKind = "CHosoKind";
                internal const string RFuto = "RFuto";
                internal const string RHoso = "RHoso";
                internal const string RFutoKind = "RFutoKind";
                internal const string RHosoKind = "RHosoKind";
                /// <summary>
                /// Each position key reads: letter, then F or H, then U or D, then a digit from 1
                /// to 3. That gives 2×2×3 = 12 keys per letter, for example CHD2.
                /// </summary>
                internal const string LFU1 = "LFU1";
                internal const string LHU1 = "LHU1";
                internal const string LFU2 = "LFU2";
                internal const string LHU2 = "LHU2";
                internal const string LFU3 = "LFU3";
                internal const string LHU3 = "LHU3";
                internal const string LFD1 = "LFD1";
                internal const string LHD1 = "LHD1";
                internal const string LFD2 = "LFD2";
                internal const string LHD2 = "LHD2";
                internal const string LFD3 = "LFD3";
                internal const string LHD3 = "LHD3";
                internal const string CFU1 = "CFU1";
                internal const string CHU1 = "CHU1";
                internal const string CFU2 = "CFU2";
                internal const string CHU2 = "CHU2";
                internal const string CFU3 = "CFU3";
                internal const string CHU3 = "CHU3";
                internal const string CFD1 = "CFD1";
                internal const string CHD1 = "CHD1";
                internal const string CFD2 = "CFD2";
                internal const string CHD2 = "CHD2";
                internal const string CFD3 = "CFD3";
                internal const string CHD3 = "CHD3";
                internal const string RFU1 = "RFU1";
                internal const string RHU1 = "RHU1";
                internal const string RFU2 = "RFU2";
                internal const string RHU2 = "RHU2";
                internal const string RFU3 = "RFU3";
                internal const string RHU3 = "RHU3";
                internal const string RFD1 = "RFD1";
                internal const string RHD1 = "RHD1";
                internal const string RFD2 = "RFD2";
                internal const string RHD2 = "RHD2";
                internal const string RFD3 = "RFD3";
                internal const string RHD3 = "RHD3";
                /// <summary>
                /// Each of L, C and R has four stirrup-related keys: STPkei, STPType, STPPit and
                /// SObiAbaraKind. Here kei is lower case while Type and Pit are capitalized.
                /// </summary>
                internal const string LSTPkei = "LSTPkei";
                internal const string LSTPType = "LSTPType";
                internal const string LSTPPit = "LSTPPit";
                internal const string LSObiAbaraKind = "LSObiAbaraKind";
                internal const string CSTPkei = "CSTPkei";
                internal const string CSTPType = "CSTPType";
                internal const string CSTPPit = "CSTPPit";
                internal const string CSObiAbaraKind = "CSObiAbaraKind";
                internal const string RSTPkei = "RSTPkei";
                internal const string RSTPType = "RSTPType";
                internal const string RSTPPit = "RSTPPit";
                internal const string RSObiAbaraKind = "RSObiAbaraKind";
                internal const string HaraKei = "HaraKei";
                internal const string HaraNum = "HaraNum";
            }

            /// <summary>
            /// SteelBeam starts with the section keys of a single shape, then JG_ joint keys, then
            /// placement keys, then section keys repeated for L, C and R. It ends with Japanese
            /// end-condition keys.
            /// </summary>
            internal class SteelBeam
            {
                internal const string Type = "Type";
                internal const string B = "B";
                /// <summary>
                /// The values tf, tw and r are lower case, like the suffixes of the SteelColumn
                /// section keys.
                /// </summary>
                internal const string Tf = "tf";
                internal const string H = "H";
                internal const string Tw = "tw";
                internal const string R = "r";
                internal const string Material = "Material";
                internal const string LAki = "LAki";
                internal const string RAki = "RAki";

                /// <summary>
                /// JG_ keys follow the suffixes of SteelColumn's JC_ keys, but with one Flange and
                /// one Web group instead of X/Y and Long/Short variants. For example,
                /// JG_Flange_pitch has the same suffix as JC_XFlange_pitch.
                /// </summary>
                internal const string JgName = "JG_name";
                internal const string JgNameBolt = "JG_name_bolt";
                internal const string JgStrengthBolt = "JG_strength_bolt";
                internal const string JgStrengthPlate = "JG_strength_plate";
                internal const string JgClearance = "JG_clearance";
                // フランジ
                internal const string JgFlangeIsZigzag = "JG_Flange_isZigzag";
                /// <summary>
                /// As in SteelColumn's flange groups, nf comes before mf here.
                /// </summary>
                internal const string JgFlangeNf = "JG_Flange_nf";
                internal const string JgFlangeMf = "JG_Flange_mf";
                internal const string JgFlangeKubiL = "JG_Flange_KubiL";
                internal const string JgFlangeG1 = "JG_Flange_g1";
                internal const string JgFlangeG2 = "JG_Flange_g2";
                internal const string JgFlangePitch = "JG_Flange_pitch";
                internal const string JgFlangeE1 = "JG_Flange_e1";
                /// <summary>
                /// Like the JC_ flange groups, the flange has both outside_ and inside_ thickness,
                /// width and length keys.
                /// </summary>
                internal const string JgFlangeOutsideThickness = "JG_Flange_outside_thickness";
                internal const string JgFlangeOutsideWidth = "JG_Flange_outside_width";
                internal const string JgFlangeOutsideLength = "JG_Flange_outside_length";
                internal const string JgFlangeInsideThickness = "JG_Flange_inside_thickness";
                internal const string JgFlangeInsideWidth = "JG_Flange_inside_width";
                internal const string JgFlangeInsideLength = "JG_Flange_inside_length";
                // ウェブ
                internal const string JgWebMw = "JG_Web_mw";
                /// <summary>
                /// As in the JC_ web groups, mw precedes nw, and the web has a single plate_
                /// triple.
                /// </summary>
                internal const string JgWebNw = "JG_Web_nw";
                internal const string JgWebKubiL = "JG_Web_KubiL";
                internal const string JgWebPitchDepth = "JG_Web_pitch_depth";
                internal const string JgWebPitch = "JG_Web_pitch";
                internal const string JgWebE1 = "JG_Web_e1";
                internal const string JgWebPlateThickness = "JG_Web_plate_thickness";
                internal const string JgWebPlateWidth = "JG_Web_plate_width";
                internal const string JgWebPlateLength = "JG_Web_plate_length";
                // 配置
                internal const string PosX = "posx";
                internal const string PosY = "posy";
                internal const string DeLeng = "DeLeng";
                internal const string Length = "Length";

                /// <summary>
                /// Each of L, C and R has seven keys: TP, H, B, tw, tf, r and M, with the letter in
                /// front. H, B, tw, tf and r repeat the single-shape keys at the top of this class.
                /// </summary>
                internal const string LTP = "LTP";
                internal const string LH = "LH";
                internal const string LB = "LB";
                internal const string Ltw = "Ltw";
                internal const string Ltf = "Ltf";
                internal const string Lr = "Lr";
                internal const string LM = "LM";

                /// <summary>
                /// The C-prefixed set has the same seven suffixes in the same order as the L set.
                /// </summary>
                internal const string CTP = "CTP";
                internal const string CH = "CH";
                internal const string CB = "CB";
                internal const string Ctw = "Ctw";
                internal const string Ctf = "Ctf";
                internal const string Cr = "Cr";
                internal const string CM = "CM";

                /// <summary>
                /// The R-prefixed set completes the L, C, R repetition with the same seven
                /// suffixes.
                /// </summary>
                internal const string RTP = "RTP";
                internal const string RH = "RH";
                internal const string RB = "RB";
                internal const string Rtw = "Rtw";
                internal const string Rtf = "Rtf";
                internal const string Rr = "Rr";
                internal const string RM = "RM";

                /// <summary>
                /// These six keys have the same text as RcGirder's Llen to Rlvl constants.
                /// </summary>
                internal const string Llen = "Llen";
                internal const string Rlen = "Rlen";
                internal const string EL = "eL";
                internal const string ER = "eR";
                internal const string Llvl = "Llvl";
                internal const string Rlvl = "Rlvl";

                /// <summary>
                /// JointLengthL and JointLengthR end in upper-case L and R. They use underscores,
                /// unlike the other L/R keys in this class.
                /// </summary>
                internal const string JointLengthL = "Joint_Length_L";
                internal const string JointLengthR = "Joint_Length_R";

                /// <summary>
                /// StartEndCondition and EndEndCondition hold the same Japanese text as Brace's
                /// constants with those names.
                /// </summary>
                internal const string StartEndCondition = "始端材端条件";
                internal const string EndEndCondition = "終端材端条件";

            }
        }
        /// <summary>
        /// Brace repeats Beam's top-level line keys, from begCX to level, and adds numbered P and R
        /// keys, section keys, Z_ keys and Japanese kind and end-condition keys.
        /// </summary>
        internal class Brace
        {
            internal const string BegCX = "begCX";
            internal const string BegCY = "begCY";
            internal const string EndCX = "endCX";
            internal const string EndCY = "endCY";
            internal const string IsSlanted = "isSlanted";
            internal const string SlantAngle = "slantAngle";
            internal const string FloorInd = "floorInd";
            internal const string Level = "level";
            /// <summary>
            /// P1 to P5 and R1, R2 are plain numbered keys with no further structure in this class.
            /// </summary>
            internal const string P1 = "P1";
            internal const string P2 = "P2";
            internal const string P3 = "P3";
            internal const string P4 = "P4";
            internal const string P5 = "P5";
            internal const string R1 = "R1";
            internal const string R2 = "R2";
            /// <summary>
            /// Material has the same text as SteelBeam.Material, and SType has the same text as
            /// SteelColumn.SType.
            /// </summary>
            internal const string Material = "Material";
            internal const string SType = "SType";
            /// <summary>
            /// ZStart and ZEnd use the underscore form Z_Start and Z_End, unlike the camel-case
            /// begCX and endCX above.
            /// </summary>
            internal const string ZStart = "Z_Start";
            internal const string ZEnd = "Z_End";
            internal const string Type = "Type";
            /// <summary>
            /// Kind is Japanese text, as are the two end-condition keys after it.
            /// </summary>
            internal const string Kind = "種別";
            internal const string StartEndCondition = "始端材端条件";
            internal const string EndEndCondition = "終端材端条件";
        }
        /// <summary>
        /// Wall shares begCX to endCY with Beam and Brace, and bottomOffset and height with Column.
        /// It adds a thickness key, bar keys and Open_ keys.
        /// </summary>
        internal class Wall
        {
            internal const string BegCX = "begCX";
            internal const string BegCY = "begCY";
            internal const string EndCX = "endCX";
            internal const string EndCY = "endCY";
            internal const string BottomOffset = "bottomOffset";
            internal const string Height = "height";
            /// <summary>
            /// Thickness has the same text as Slab.Thickness. BarArrangement and WeightFinish also
            /// appear with the same text in Slab.
            /// </summary>
            internal const string Thickness = "thickness";
            internal const string BarArrangement = "Bar_Arrangement";
            internal const string WTYP = "WTYP";
            internal const string OW = "OW";
            /// <summary>
            /// The bar keys form four blocks: VERTICAL and HORIZONTAL for OUTSIDE, then for INSIDE.
            /// Each block has a1, a2 and a3, each with D1, D2 and pitch, so 4×3×3 = 36 keys.
            /// </summary>
            internal const string VerticalOutsideA1D1 = "VERTICAL_OUTSIDE_a1_D1";
            internal const string VerticalOutsideA1D2 = "VERTICAL_OUTSIDE_a1_D2";
            internal const string VerticalOutsideA1Pitch = "VERTICAL_OUTSIDE_a1_pitch";
            internal const string VerticalOutsideA2D1 = "VERTICAL_OUTSIDE_a2_D1";
            internal const string VerticalOutsideA2D2 = "VERTICAL_OUTSIDE_a2_D2";
            internal const string VerticalOutsideA2Pitch = "VERTICAL_OUTSIDE_a2_pitch";
            internal const string VerticalOutsideA3D1 = "VERTICAL_OUTSIDE_a3_D1";
            internal const string VerticalOutsideA3D2 = "VERTICAL_OUTSIDE_a3_D2";
            internal const string VerticalOutsideA3Pitch = "VERTICAL_OUTSIDE_a3_pitch";
            internal const string HorizontalOutsideA1D1 = "HORIZONTAL_OUTSIDE_a1_D1";
            internal const string HorizontalOutsideA1D2 = "HORIZONTAL_OUTSIDE_a1_D2";
            internal const string HorizontalOutsideA1Pitch = "HORIZONTAL_OUTSIDE_a1_pitch";
            internal const string HorizontalOutsideA2D1 = "HORIZONTAL_OUTSIDE_a2_D1";
            internal const string HorizontalOutsideA2D2 = "HORIZONTAL_OUTSIDE_a2_D2";
            internal const string HorizontalOutsideA2Pitch = "HORIZONTAL_OUTSIDE_a2_pitch";
            internal const string HorizontalOutsideA3D1 = "HORIZONTAL_OUTSIDE_a3_D1";
            internal const string HorizontalOutsideA3D2 = "HORIZONTAL_OUTSIDE_a3_D2";
            internal const string HorizontalOutsideA3Pitch = "HORIZONTAL_OUTSIDE_a3_pitch";
            /// <summary>
            /// The INSIDE blocks repeat the OUTSIDE suffixes in the same order.
            /// </summary>
            internal const string VerticalInsideA1D1 = "VERTICAL_INSIDE_a1_D1";
            internal const string VerticalInsideA1D2 = "VERTICAL_INSIDE_a1_D2";
            internal const string VerticalInsideA1Pitch = "VERTICAL_INSIDE_a1_pitch";
            internal const string VerticalInsideA2D1 = "VERTICAL_INSIDE_a2_D1";
            internal const string VerticalInsideA2D2 = "VERTICAL_INSIDE_a2_D2";
            internal const string VerticalInsideA2Pitch = "VERTICAL_INSIDE_a2_pitch";
            internal const string VerticalInsideA3D1 = "VERTICAL_INSIDE_a3_D1";
            internal const string VerticalInsideA3D2 = "VERTICAL_INSIDE_a3_D2";
            internal const string VerticalInsideA3Pitch = "VERTICAL_INSIDE_a3_pitch";
            internal const string HorizontalInsideA1D1 = "HORIZONTAL_INSIDE_a1_D1";
            internal const string HorizontalInsideA1D2 = "HORIZONTAL_INSIDE_a1_D2";
            internal const string HorizontalInsideA1Pitch = "HORIZONTAL_INSIDE_a1_pitch";
            internal const string HorizontalInsideA2D1 = "HORIZONTAL_INSIDE_a2_D1";
            internal const string HorizontalInsideA2D2 = "HORIZONTAL_INSIDE_a2_D2";
            internal const string HorizontalInsideA2Pitch = "HORIZONTAL_INSIDE_a2_pitch";
            internal const string HorizontalInsideA3D1 = "HORIZONTAL_INSIDE_a3_D1";
            internal const string HorizontalInsideA3D2 = "HORIZONTAL_INSIDE_a3_D2";
            internal const string HorizontalInsideA3Pitch = "HORIZONTAL_INSIDE_a3_pitch";
            internal const string WeightFinish = "Weight_Finish";
            internal const string OIB = "OIB";
            /// <summary>
            /// A second, shorter set without OUTSIDE/INSIDE or a1 to a3 follows. It has VERTICAL
            /// and HORIZONTAL, each with D1, D2 and pitch.
            /// </summary>
            internal const string VerticalD1 = "VERTICAL_D1";
            internal const string VerticalD2 = "VERTICAL_D2";
            internal const string VerticalPitch = "VERTICAL_pitch";
            internal const string HorizontalD1 = "HORIZONTAL_D1";
            internal const string HorizontalD2 = "HORIZONTAL_D2";
            internal const string HorizontalPitch = "HORIZONTAL_pitch";
            /// <summary>
            /// Each Open_ pair has a count key and a D key, for VERTICAL, HORIZONTAL and DIAGONAL.
            /// These are the only wall keys that start with the mixed-case Open_ prefix.
            /// </summary>
            internal const string OpenVerticalCount = "Open_VERTICAL_count";
            internal const string OpenVerticalD = "Open_VERTICAL_D";
            internal const string OpenHorizontalCount = "Open_HORIZONTAL_count";
            internal const string OpenHorizontalD = "Open_HORIZONTAL_D";
            internal const string OpenDiagonalCount = "Open_DIAGONAL_count";
            internal const string OpenDiagonalD = "Open_DIAGONAL_D";
        }
        /// <summary>
        /// Slab keys cover outline, identifiers, thickness, level and roof values, then 36 bar
        /// keys, cantilever edge keys, structure type and concrete strength.
        /// </summary>
        internal class Slab
        {
            /// <summary>
            /// Slab.Coordinates is the ASCII word, while Tags.Coordinates at the top is Japanese
            /// text. They are different keys.
            /// </summary>
            internal const string Coordinates = "Coordinates";
            internal const string TypeID = "typeID";
            /// <summary>
            /// ApiSlabID and ApiRoofID end in upper-case ID, but typeID starts in lower case.
            /// </summary>
            internal const string ApiSlabID = "API_SlabID";
            internal const string ApiRoofID = "API_RoofID";
            internal const string Thickness = "thickness";
            internal const string Level = "level";
            /// <summary>
            /// The value planeRoofangle has a lower-case a in angle, unlike slantAngle elsewhere.
            /// It matches only if written exactly so.
            /// </summary>
            internal const string PlaneRoofAngle = "planeRoofangle";
            internal const string PosSign = "posSign";
            internal const string WeightFinish = "Weight_Finish";
            internal const string BarArrangement = "Bar_Arrangement";
            internal const string LengthHaunch = "length_haunch";
            /// <summary>
            /// The bar keys combine SHORT or LONG, TOP or BOTTOM, and END, CENTER or AX_AY, each
            /// with D1, D2 and pitch. Within each of SHORT and LONG the order is END, CENTER,
            /// AX_AY, with TOP before BOTTOM, giving 2×3×2×3 = 36 keys.
            /// </summary>
            internal const string ShortTopEndD1 = "SHORT_TOP_END_D1";
            internal const string ShortTopEndD2 = "SHORT_TOP_END_D2";
            internal const string ShortTopEndPitch = "SHORT_TOP_END_pitch";
            internal const string ShortBottomEndD1 = "SHORT_BOTTOM_END_D1";
            internal const string ShortBottomEndD2 = "SHORT_BOTTOM_END_D2";
            internal const string ShortBottomEndPitch = "SHORT_BOTTOM_END_pitch";
            internal const string ShortTopCenterD1 = "SHORT_TOP_CENTER_D1";
            internal const string ShortTopCenterD2 = "SHORT_TOP_CENTER_D2";
            internal const string ShortTopCenterPitch = "SHORT_TOP_CENTER_pitch";
            internal const string ShortBottomCenterD1 = "SHORT_BOTTOM_CENTER_D1";
            internal const string ShortBottomCenterD2 = "SHORT_BOTTOM_CENTER_D2";
            internal const string ShortBottomCenterPitch = "SHORT_BOTTOM_CENTER_pitch";
            internal const string ShortTopAxAyD1 = "SHORT_TOP_AX_AY_D1";
            internal const string ShortTopAxAyD2 = "SHORT_TOP_AX_AY_D2";
            internal const string ShortTopAxAyPitch = "SHORT_TOP_AX_AY_pitch";
            internal const string ShortBottomAxAyD1 = "SHORT_BOTTOM_AX_AY_D1";
            internal const string ShortBottomAxAyD2 = "SHORT_BOTTOM_AX_AY_D2";
            internal const string ShortBottomAxAyPitch = "SHORT_BOTTOM_AX_AY_pitch";
            /// <summary>
            /// The LONG block repeats the SHORT block's 18 suffixes in the same order.
            /// </summary>
            internal const string LongTopEndD1 = "LONG_TOP_END_D1";
            internal const string LongTopEndD2 = "LONG_TOP_END_D2";
            internal const string LongTopEndPitch = "LONG_TOP_END_pitch";
            internal const string LongBottomEndD1 = "LONG_BOTTOM_END_D1";
            internal const string LongBottomEndD2 = "LONG_BOTTOM_END_D2";
            internal const string LongBottomEndPitch = "LONG_BOTTOM_END_pitch";
            internal const string LongTopCenterD1 = "LONG_TOP_CENTER_D1";
            internal const string LongTopCenterD2 = "LONG_TOP_CENTER_D2";
            internal const string LongTopCenterPitch = "LONG_TOP_CENTER_pitch";
            internal const string LongBottomCenterD1 = "LONG_BOTTOM_CENTER_D1";
            internal const string LongBottomCenterD2 = "LONG_BOTTOM_CENTER_D2";
            internal const string LongBottomCenterPitch = "LONG_BOTTOM_CENTER_pitch";
            internal const string LongTopAxAyD1 = "LONG_TOP_AX_AY_D1";
            internal const string LongTopAxAyD2 = "LONG_TOP_AX_AY_D2";
            internal const string LongTopAxAyPitch = "LONG_TOP_AX_AY_pitch";
            internal const string LongBottomAxAyD1 = "LONG_BOTTOM_AX_AY_D1";
            internal const string LongBottomAxAyD2 = "LONG_BOTTOM_AX_AY_D2";
            internal const string LongBottomAxAyPitch = "LONG_BOTTOM_AX_AY_pitch";
            internal const string SlabType = "SlabType";
            /// <summary>
            /// The four Canti_Edge keys pair Base and Tip with the digits 1 and 2.
            /// </summary>
            internal const string CantiEdgeBase1 = "Canti_Edge_Base1";
            internal const string CantiEdgeBase2 = "Canti_Edge_Base2";
            internal const string CantiEdgeTip1 = "Canti_Edge_Tip1";
            internal const string CantiEdgeTip2 = "Canti_Edge_Tip2";
            /// <summary>
            /// Slab.StructureType holds text with a space in it. Tags.StructureType at the top is a
            /// different, Japanese key.
            /// </summary>
            internal const string StructureType = "Structure Type";
            /// <summary>
            /// StrengthConcrete has the same text as Column.StrengthConcrete and
            /// Footing.StrengthConcrete.
            /// </summary>
            internal const string StrengthConcrete = "strength_concrete";
        }
        /// <summary>
        /// Foundation holds no constants of its own, only the nested Footing and Pile classes.
        /// </summary>
        internal class Foundation
        {
            /// <summary>
            /// Footing mixes short upper-case keys, lower-case offsets ex and ey, and spaced or
            /// Japanese-free words such as Number of piles.
            /// </summary>
            internal class Footing
            {
                /// <summary>
                /// NumberOfPiles holds text with spaces, so it must be stored and compared with its
                /// spaces intact.
                /// </summary>
                internal const string NumberOfPiles = "Number of piles";
                /// <summary>
                /// MateCol has the same text as Pile.MateCol.
                /// </summary>
                internal const string MateCol = "MATE_COL";
                internal const string B1 = "B1";
                internal const string B2 = "B2";
                internal const string LV = "LV";
                /// <summary>
                /// The T keys pair an N ending with a D ending for B1, B2 and NA: TB1N/TB1D,
                /// TB2N/TB2D and TNAN/TNAD. The six D keys below repeat the pattern with D in
                /// front.
                /// </summary>
                internal const string TB1N = "TB1N";
                internal const string TB1D = "TB1D";
                internal const string TB2N = "TB2N";
                internal const string TB2D = "TB2D";
                internal const string TNAN = "TNAN";
                internal const string TNAD = "TNAD";
                internal const string DB1N = "DB1N";
                internal const string DB1D = "DB1D";
                internal const string DB2N = "DB2N";
                internal const string DB2D = "DB2D";
                internal const string DNAN = "DNAN";
                internal const string DNAD = "DNAD";
                internal const string TunagiKEI = "TunagiKEI";
                internal const string TunagiDN = "TunagiDN";
                internal const string D1 = "D1";
                internal const string D = "D";
                /// <summary>
                /// The constants OffsetA to OffsetC hold all-upper-case text, OFFSETA to OFFSETC.
                /// </summary>
                internal const string OffsetA = "OFFSETA";
                internal const string OffsetB = "OFFSETB";
                internal const string OffsetC = "OFFSETC";
                internal const string D2 = "D2";
                internal const string BB = "BB";
                internal const string DD = "DD";
                internal const string Ex = "ex";
                internal const string Ey = "ey";
                /// <summary>
                /// Footing has both Fc and StrengthConcrete. Fc here is mixed case, unlike
                /// Column.Fc.
                /// </summary>
                internal const string Fc = "Fc";
                internal const string StrengthConcrete = "strength_concrete";
                /// <summary>
                /// The three Kaburi_ keys end in Com, Top and Btm. They are separate from the
                /// top-level Kaburi_ keys, which end in a single letter.
                /// </summary>
                internal const string KaburiCom = "Kaburi_Com";
                internal const string KaburiTop = "Kaburi_Top";
                internal const string KaburiBtm = "Kaburi_Btm";
            }
            /// <summary>
            /// Pile mixes short keys, rebar Kaburi keys, paired Kei/Num and Kei/Pich keys, and two
            /// Japanese symbol keys.
            /// </summary>
            internal class Pile
            {
                internal const string MateCol = "MATE_COL";
                /// <summary>
                /// R holds lower-case r, the same text as SteelBeam.R.
                /// </summary>
                internal const string R = "r";
                internal const string L = "L";
                internal const string Kt = "kt";
                internal const string LV = "LV";
                internal const string Fc = "Fc";
                internal const string RebarKaburi = "RebarKaburi";
                internal const string RebarKaburiKakutou = "RebarKaburiKakutou";
                /// <summary>
                /// Kuitou keys pair Kei with Num for A1 and A2. The AHoop and BHoop keys pair Kei
                /// with Pich, as the Core hoop keys do.
                /// </summary>
                internal const string KuitouA1Kei = "KuitouA1Kei";
                internal const string KuitouA1Num = "KuitouA1Num";
                internal const string KuitouA2Kei = "KuitouA2Kei";
                internal const string KuitouA2Num = "KuitouA2Num";
                internal const string KuitouAHoopKei = "KuitouAHoopKei";
                internal const string KuitouAHoopPich = "KuitouAHoopPich";
                internal const string KuitouBHoopKei = "KuitouBHoopKei";
                internal const string KuitouBHoopPich = "KuitouBHoopPich";
                /// <summary>
                /// Kuikyaku keys pair Kei with Num for the digits 1 and 2.
                /// </summary>
                internal const string Kuikyaku1Kei = "Kuikyaku1Kei";
                internal const string Kuikyaku1Num = "Kuikyaku1Num";
                internal const string Kuikyaku2Kei = "Kuikyaku2Kei";
                internal const string Kuikyaku2Num = "Kuikyaku2Num";
                /// <summary>
                /// FoundationSymbol and PileSymbol are Japanese text that starts differently from
                /// Tags.Symbol but ends with the same two characters.
                /// </summary>
                internal const string FoundationSymbol = "基礎符号";
                internal const string PileSymbol = "杭符号";
            }
        }
        /// <summary>
        /// Placement keys are camel case. Here posX and posY differ from the beam posx and posy
        /// keys only in the case of X and Y.
        /// </summary>
        internal class Placement
        {
            internal const string FloorInd = "floorInd";
            internal const string Angle = "angle";
            internal const string XRatio = "xRatio";
            internal const string YRatio = "yRatio";
            internal const string PosX = "posX";
            internal const string PosY = "posY";
            internal const string Level = "level";
            /// <summary>
            /// Mat and MatUpper differ only in letter case, mat versus MAT. MatUpper has the same
            /// text as Column.Core.MAT.
            /// </summary>
            internal const string Mat = "mat";
            internal const string MatUpper = "MAT";
        }

        #endregion


    }

}
