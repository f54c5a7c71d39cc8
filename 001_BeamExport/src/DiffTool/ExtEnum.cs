/*
 * Extension methods that turn the element family enum and the member enum into labels and coarser
 * categories for the comparison tool. Each method is a switch or comparison with no state of its
 * own, so the methods can be called in any order. Families not named in a switch fall to a default
 * rather than throwing: empty text, shape C, the floor mapping, or kind no. ToText gives one short
 * label per family, while GetShape, GetMappingBuzai and GetKind sort a family into broader groups.
 * IsBeam and IsCanti classify member kinds, and IsBeam decides the beam split in ToEnumBuzaiType.
 */
namespace DiffTool
{
    public static class ExtEnum
    {
        /// <summary>
        /// Maps each family to a short label. Labels are not unique: P型_2 and S梁P both yield "P",
        /// and C型 and S梁C both yield "C". The label alone therefore cannot be turned back into a
        /// family.
        /// </summary>
        public static string ToText(this EnumFamily clmS)
        {
            switch (clmS)
            {
                case EnumFamily.RC角柱:
                    return "角";
                case EnumFamily.RC円柱:
                    return "丸";
                case EnumFamily.HR型Y_2:
                    return "HRY";
                case EnumFamily.BH型Y_2:
                    return "BHY";
                case EnumFamily.HR型X_2:
                    return "HRX";
                case EnumFamily.BH型X_2:
                    return "BHX";

                // Each CFT variant keeps the base label of its plain counterpart and adds a _CFT
                // suffix. For example, BR型Y_CFT gives BRY_CFT and BR型Y_2 gives BRY.
                case EnumFamily.BR型Y_CFT:
                    return "BRY_CFT";
                case EnumFamily.BR型Y_2:
                    return "BRY";
                case EnumFamily.B型Y_CFT:
                    return "BY_CFT";
                case EnumFamily.B型Y_2:
                    return "BY";
                case EnumFamily.BR型X_CFT:
                    return "BRX_CFT";
                case EnumFamily.BR型X_2:
                    return "BRX";
                case EnumFamily.B型X_CFT:
                    return "BX_CFT";
                case EnumFamily.B型X_2:
                    return "BX";
                case EnumFamily.T型YR:
                    return "TYR";
                case EnumFamily.T型YL:
                    return "TYL";
                case EnumFamily.T型XU:
                    return "TXU";
                case EnumFamily.T型XD:
                    return "TXD";
                case EnumFamily.P型_CFT:
                    return "P_CFT";
                case EnumFamily.P型_2:
                    return "P";
                case EnumFamily.C型:
                    return "C";
                case EnumFamily.RC梁:
                    return "梁α";
                case EnumFamily.RC梁ハンチ付:
                    return "梁ハンチ";
                case EnumFamily.RC梁ドロップハンチ付:
                    return "梁ドロ";
                case EnumFamily.RC梁ハンチ付Minus:
                    return "梁ハンMinu";
                case EnumFamily.RC梁ハンチ付Plus:
                    return "梁ハンチ付Plus";
                case EnumFamily.RC梁右跳出梁:
                    return "梁右跳出";
                case EnumFamily.RC梁左跳出梁:
                    return "梁左跳出";
                case EnumFamily.S梁H:
                    return "H";
                case EnumFamily.S梁BH:
                    return "BH";
                case EnumFamily.S梁B:
                    return "B";
                case EnumFamily.S梁P:
                    return "P";
                case EnumFamily.S梁C:
                    return "C";
                case EnumFamily.S梁CL:
                    return "CL";
                case EnumFamily.S梁3断面H:
                    return "3断面H";
                case EnumFamily.S梁3断面BH:
                    return "3断面BH";
                case EnumFamily.S梁3断面Hドロップハンチ:
                    return "3断面Hドロップハンチ";
                case EnumFamily.S梁3断面BHドロップハンチ:
                    return "3断面BHドロップハンチ";
                case EnumFamily.S梁3断面C:
                    return "3断面C";
                case EnumFamily.S梁右跳出梁H:
                    return "S梁右跳出梁H";
                case EnumFamily.S梁右跳出梁BH:
                    return "S梁右跳出梁BH";
                case EnumFamily.S梁左跳出梁H:
                    return "S梁左跳出梁H";
                case EnumFamily.S梁左跳出梁BH:
                    return "S梁左跳出梁BH";
                // The L and 2L brace labels keep the half-width katakana of the member name, but
                // the other brace labels use full-width ブレース. Code that matches these labels must
                // compare the exact characters.
                case EnumFamily.ﾌﾞﾚｰｽL:
                    return "ﾌﾞﾚｰｽL";
                case EnumFamily.ﾌﾞﾚｰｽ2L:
                    return "ﾌﾞﾚｰｽ2L";
                case EnumFamily.ﾌﾞﾚｰｽM:
                    return "ブレースM";
                case EnumFamily.ﾌﾞﾚｰｽ2M:
                    return "ブレース2M";
                case EnumFamily.ﾌﾞﾚｰｽB:
                    return "ブレースB";
                case EnumFamily.ﾌﾞﾚｰｽBH:
                    return "ブレースBH";
                case EnumFamily.ﾌﾞﾚｰｽC:
                    return "ブレースC";
                case EnumFamily.ﾌﾞﾚｰｽH:
                    return "ブレースH";
                case EnumFamily.ﾌﾞﾚｰｽP:
                    return "ブレースP";
                case EnumFamily.ﾌﾞﾚｰｽR:
                    return "ブレースR";
                case EnumFamily.杭:
                    return "杭";
                // Foundation families get numbered labels in list order, from 基礎３１ giving 基礎１
                // through BOX基礎テーパ付 giving 基礎10. The numbers come from this sequence, not from the
                // digits in the family names.
                case EnumFamily.基礎３１:
                    return "基礎１";
                case EnumFamily.基礎３２:
                    return "基礎２";
                case EnumFamily.基礎３３:
                    return "基礎３";
                case EnumFamily.基礎４１Ｘ:
                    return "基礎４";
                case EnumFamily.基礎４１Ｙ:
                    return "基礎５";
                case EnumFamily.六角基礎Ｘ:
                    return "基礎６";
                case EnumFamily.六角基礎Ｙ:
                    return "基礎７";
                case EnumFamily.三角基礎:
                    return "基礎８";
                case EnumFamily.BOX基礎:
                    return "基礎９";
                case EnumFamily.BOX基礎テーパ付:
                    return "基礎10";
                case EnumFamily.壁:
                    return "壁";
                case EnumFamily.床:
                    return "床";

                // Any family not listed here, including EnumFamily.no, yields an empty string
                // instead of an exception.
                default:
                    return "";
            }
        }

        /// <summary>
        /// Groups steel column families by section shape. The HR and BH variants in both directions
        /// give H, and the eight box variants, with or without CFT, give B.
        /// </summary>
        public static EnumShapeClmS GetShape(this EnumFamily clmS)
        {
            switch (clmS)
            {
                case EnumFamily.HR型Y_2:
                case EnumFamily.BH型Y_2:
                case EnumFamily.HR型X_2:
                case EnumFamily.BH型X_2:
                    return EnumShapeClmS.H;

                case EnumFamily.BR型Y_CFT:
                case EnumFamily.BR型Y_2:
                case EnumFamily.B型Y_CFT:
                case EnumFamily.B型Y_2:
                case EnumFamily.BR型X_CFT:
                case EnumFamily.BR型X_2:
                case EnumFamily.B型X_CFT:
                case EnumFamily.B型X_2:
                    return EnumShapeClmS.B;


                case EnumFamily.T型YR:
                case EnumFamily.T型YL:
                case EnumFamily.T型XU:
                case EnumFamily.T型XD:
                    return EnumShapeClmS.T;

                case EnumFamily.P型_CFT:
                case EnumFamily.P型_2:
                    return EnumShapeClmS.P;
                // The default catches C型 and also every family that is not a steel column. RC
                // columns, beams, braces and foundations therefore also report C, so a caller must
                // already know it holds a steel column for the result to mean anything.
                default:
                    return EnumShapeClmS.C;
            }
        }


        /// <summary>
        /// Sorts a family into a mapping category. beamFlg matters only for the RC and steel beam
        /// families, where true picks the small-beam category; for example, RC梁 with beamFlg true
        /// gives RC小梁. Every other family ignores the flag.
        /// </summary>
        public static EnumMappingBuzai GetMappingBuzai(this EnumFamily family, bool beamFlg = false)
        {
            switch (family)
            {
                case EnumFamily.RC角柱:
                case EnumFamily.RC円柱:
                    return EnumMappingBuzai.RC柱;

                case EnumFamily.HR型Y_2:
                case EnumFamily.BH型Y_2:
                case EnumFamily.HR型X_2:
                case EnumFamily.BH型X_2:

                case EnumFamily.BR型Y_CFT:
                case EnumFamily.BR型Y_2:
                case EnumFamily.B型Y_CFT:
                case EnumFamily.B型Y_2:
                case EnumFamily.BR型X_CFT:
                case EnumFamily.BR型X_2:
                case EnumFamily.B型X_CFT:
                case EnumFamily.B型X_2:

                case EnumFamily.T型YR:
                case EnumFamily.T型YL:
                case EnumFamily.T型XU:
                case EnumFamily.T型XD:

                case EnumFamily.P型_CFT:
                case EnumFamily.P型_2:

                // C型 has no case of its own in GetShape, but here it is still grouped with the
                // steel columns.
                case EnumFamily.C型:

                    return EnumMappingBuzai.S柱;

                case EnumFamily.RC梁:
                case EnumFamily.RC梁ハンチ付:
                case EnumFamily.RC梁ドロップハンチ付:
                case EnumFamily.RC梁ハンチ付Minus:
                case EnumFamily.RC梁ハンチ付Plus:
                case EnumFamily.RC梁右跳出梁:
                case EnumFamily.RC梁左跳出梁:

                    if (beamFlg == false)
                    {
                        return EnumMappingBuzai.RC梁;
                    }
                    else
                    {
                        return EnumMappingBuzai.RC小梁;
                    }

                // All steel beam families share one branch, including the three-section,
                // drop-haunch and cantilevered ones, so the split depends only on beamFlg.
                case EnumFamily.S梁H:
                case EnumFamily.S梁BH:
                case EnumFamily.S梁B:
                case EnumFamily.S梁P:
                case EnumFamily.S梁C:
                case EnumFamily.S梁CL:
                case EnumFamily.S梁3断面H:
                case EnumFamily.S梁3断面BH:
                case EnumFamily.S梁3断面Hドロップハンチ:
                case EnumFamily.S梁3断面BHドロップハンチ:
                case EnumFamily.S梁3断面C:
                case EnumFamily.S梁右跳出梁H:
                case EnumFamily.S梁右跳出梁BH:
                case EnumFamily.S梁左跳出梁H:
                case EnumFamily.S梁左跳出梁BH:
                    if (beamFlg == false)
                    {
                        return EnumMappingBuzai.S梁;
                    }
                    else
                    {
                        return EnumMappingBuzai.S小梁;
                    }

                // All ten brace families map to a single category, whatever their section.
                case EnumFamily.ﾌﾞﾚｰｽL:
                case EnumFamily.ﾌﾞﾚｰｽ2L:
                case EnumFamily.ﾌﾞﾚｰｽM:
                case EnumFamily.ﾌﾞﾚｰｽ2M:
                case EnumFamily.ﾌﾞﾚｰｽB:
                case EnumFamily.ﾌﾞﾚｰｽBH:
                case EnumFamily.ﾌﾞﾚｰｽC:

                case EnumFamily.ﾌﾞﾚｰｽH:
                case EnumFamily.ﾌﾞﾚｰｽP:
                case EnumFamily.ﾌﾞﾚｰｽR:
                    return EnumMappingBuzai.ブレース;

                // The pile family is grouped with the ten foundation families into one category.
                case EnumFamily.基礎３１:
                case EnumFamily.基礎３２:
                case EnumFamily.基礎３３:
                case EnumFamily.基礎４１Ｘ:
                case EnumFamily.基礎４１Ｙ:
                case EnumFamily.六角基礎Ｘ:
                case EnumFamily.六角基礎Ｙ:
                case EnumFamily.三角基礎:
                case EnumFamily.BOX基礎:
                case EnumFamily.BOX基礎テーパ付:
                case EnumFamily.杭:
                    return EnumMappingBuzai.基礎杭;

                case EnumFamily.壁:
                    return EnumMappingBuzai.壁;

                case EnumFamily.床:
                    return EnumMappingBuzai.床;


                // no and any unlisted value map to 床, the same as a real floor, so the result
                // cannot tell a missing family from a floor.
                case EnumFamily.no:
                default:
                    return EnumMappingBuzai.床;
            }
        }

        /// <summary>
        /// Splits column and beam families into RC or steel. Braces, foundations, piles and walls
        /// get no material here.
        /// </summary>
        public static EnumKind GetKind(this EnumFamily family)
        {
            switch (family)
            {
                case EnumFamily.RC角柱:
                case EnumFamily.RC円柱:
                    return EnumKind.RC;

                case EnumFamily.HR型Y_2:
                case EnumFamily.BH型Y_2:
                case EnumFamily.HR型X_2:
                case EnumFamily.BH型X_2:
                case EnumFamily.BR型Y_CFT:
                case EnumFamily.BR型Y_2:
                case EnumFamily.B型Y_CFT:
                case EnumFamily.B型Y_2:
                case EnumFamily.BR型X_CFT:
                case EnumFamily.BR型X_2:
                case EnumFamily.B型X_CFT:
                case EnumFamily.B型X_2:
                case EnumFamily.T型YR:
                case EnumFamily.T型YL:
                case EnumFamily.T型XU:
                case EnumFamily.T型XD:
                case EnumFamily.P型_CFT:
                case EnumFamily.P型_2:
                case EnumFamily.C型:
                    return EnumKind.S;

                case EnumFamily.RC梁:
                case EnumFamily.RC梁ハンチ付:
                case EnumFamily.RC梁ドロップハンチ付:
                case EnumFamily.RC梁ハンチ付Minus:
                case EnumFamily.RC梁ハンチ付Plus:
                case EnumFamily.RC梁右跳出梁:
                case EnumFamily.RC梁左跳出梁:
                    return EnumKind.RC;

                case EnumFamily.S梁H:
                case EnumFamily.S梁BH:
                case EnumFamily.S梁B:
                case EnumFamily.S梁P:
                case EnumFamily.S梁C:
                case EnumFamily.S梁CL:
                case EnumFamily.S梁3断面H:
                case EnumFamily.S梁3断面BH:
                case EnumFamily.S梁3断面Hドロップハンチ:
                case EnumFamily.S梁3断面BHドロップハンチ:
                case EnumFamily.S梁3断面C:
                case EnumFamily.S梁右跳出梁H:
                case EnumFamily.S梁右跳出梁BH:
                case EnumFamily.S梁左跳出梁H:
                case EnumFamily.S梁左跳出梁BH:
                    return EnumKind.S;


                // Floors, walls, braces, foundations, piles and no all reach this branch and give
                // EnumKind.no.
                case EnumFamily.no:
                case EnumFamily.床:
                default:
                    return EnumKind.no;
            }
        }

        /// <summary>
        /// The beam kinds carried by girders: the small beams, cantilevered or on the foundation.
        /// </summary>
        public static bool IsBeam(this EnumBuzai buzai)
        {
            // Girders, including 片持大梁 and 片持基礎大梁, are false here, which sends them to the girder
            // branch of ToEnumBuzaiType.
            return buzai == EnumBuzai.小梁 || buzai == EnumBuzai.片持小梁 || buzai == EnumBuzai.基礎小梁 || buzai == EnumBuzai.片持基礎小梁;
        }

        /// <summary>
        /// True for the four cantilever kinds. 片持小梁 and 片持基礎小梁 are also small beams for IsBeam, so
        /// both predicates can be true for the same value.
        /// </summary>
        public static bool IsCanti(this EnumBuzai buzai)
        {
            return buzai == EnumBuzai.片持大梁 || buzai == EnumBuzai.片持小梁 || buzai == EnumBuzai.片持基礎大梁 || buzai == EnumBuzai.片持基礎小梁;
        }

        /// <summary>
        /// Studs count as columns, so both take the column path of the comparison.
        /// </summary>
        public static DiffCommon.EnumBuzaiType ToEnumBuzaiType(this EnumBuzai buzai)
        {
            switch (buzai)
            {
                case EnumBuzai.柱:
                case EnumBuzai.間柱:
                    return DiffCommon.EnumBuzaiType.柱;
                case EnumBuzai.壁:
                    return DiffCommon.EnumBuzaiType.壁;
                default:
                    // Every other member kind is split by IsBeam. For example, 片持基礎小梁 gives 小梁,
                    // while 片持大梁, or any kind IsBeam does not list, gives 梁.
                    return buzai.IsBeam() ? DiffCommon.EnumBuzaiType.小梁 : DiffCommon.EnumBuzaiType.梁;
            }
        }

        /// <summary>
        /// The kind text a column carries in its Ή parameter, as the job side writes it.
        /// </summary>
        public static string ToText(this EnumBuzai buzai)
        {
            // Only the two column kinds have text, and each comes from a BeamExport.StringTable
            // call. Every other kind, beams and walls included, returns an empty string.
            switch (buzai)
            {
                case EnumBuzai.柱:
                    return BeamExport.StringTable.В();
                case EnumBuzai.間柱:
                    return BeamExport.StringTable.А();
                default:
                    return "";
            }
        }
    }

}
