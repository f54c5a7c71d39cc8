/*
 * Extension helpers that turn GarroLor column, girder, footing, brace, pile and polygon records
 * into the values the diff tool compares: family and member-kind enums, GDL names, cloned
 * sub-records and 3D points. The family methods choose a case by comparing a record's pattern or
 * shape text with StringTable values. For columns, GetShape of the family from GetFamily decides
 * how GetShapeEnds groups the solids of a Polygon3DArrayxStructure and averages their corner
 * points into two end points. The polygon lookups here count solids and points from index 1. No
 * method keeps state; each reads only its arguments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security;
using GarroLor;
using static GarroLor.CoordTool;
using static GarroLor.FileFormat;
using DiffCommon;

namespace DiffTool
{
    public static class SbimExtensions
    {
        /// <summary>
        /// True only when KEIJYO equals StringTable ұ(), the same value GetFamily compares TCFT and
        /// BCFT against.
        /// </summary>
        public static bool IsRect(this CCCSTAxStructure sta)
            => sta.KEIJYO == BeamExport.StringTable.ұ();

        /// <summary>
        /// Builds a new RGGSTAxMAINTEK and assigns the fourteen listed fields from dat; any field
        /// not listed keeps what the parameterless initializer gives it.
        /// </summary>
        public static GGGSTAxStructure.RGGSTAxMAINTEK Clone(this GGGSTAxStructure.RGGSTAxMAINTEK dat)
        {
            return new GGGSTAxStructure.RGGSTAxMAINTEK
            {
                u1futo = dat.u1futo,
                u1hoso = dat.u1hoso,
                u2futo = dat.u2futo,
                u2hoso = dat.u2hoso,
                u3futo = dat.u3futo,
                u3hoso = dat.u3hoso,
                d1futo = dat.d1futo,
                d1hoso = dat.d1hoso,
                d2futo = dat.d2futo,
                d2hoso = dat.d2hoso,
                d3futo = dat.d3futo,
                d3hoso = dat.d3hoso,
                FKEI = dat.FKEI,
                HKEI = dat.HKEI
            };
        }
        /// <summary>
        /// Assigns the four fields KEI, NUM, PIT and TYPS to a new GirderStirrupSet; other fields
        /// keep their initializer values.
        /// </summary>
        public static GGGSTAxStructure.GirderStirrupSet Clone(this GGGSTAxStructure.GirderStirrupSet dat)
        {
            return new GGGSTAxStructure.GirderStirrupSet
            {
                KEI = dat.KEI,
                NUM = dat.NUM,
                PIT = dat.PIT,
                TYPS = dat.TYPS
            };
        }
        /// <summary>
        /// Only HH, BB, TW, TF and RR are compared, with plain == and no tolerance; KEI and MM are
        /// ignored, so two shapes with different KEI text can still be equal here.
        /// </summary>
        public static bool EqSize(this GGGSTAxStructure.SGGSTAxSHAPE dat1, GGGSTAxStructure.SGGSTAxSHAPE dat2)
        {
            return dat1.HH == dat2.HH && dat1.BB == dat2.BB && dat1.TW == dat2.TW && dat1.TF == dat2.TF && dat1.RR == dat2.RR;
        }
        /// <summary>
        /// Copies all seven listed members, including KEI and MM, which EqSize ignores.
        /// </summary>
        public static GGGSTAxStructure.SGGSTAxSHAPE Clone(this GGGSTAxStructure.SGGSTAxSHAPE dat)
        {
            return new GGGSTAxStructure.SGGSTAxSHAPE
            {
                KEI = dat.KEI,
                HH = dat.HH,
                BB = dat.BB,
                TW = dat.TW,
                TF = dat.TF,
                MM = dat.MM,
                RR = dat.RR
            };
        }
        /// <summary>
        /// Picks the top (TKIN) or bottom (BKIN) group; n == 1 selects KEI1 and any other n selects
        /// KEI2. Only an empty string triggers the fallback to the group's standard KEI. For
        /// example, topFlg true, n 2 and TKIN.KEI2 "" returns TKINSTD.KEI, while a null KEI2 is
        /// returned as null.
        /// </summary>
        public static string GetD(this KUISTAxStructure dat, bool topFlg, int n)
        {
            string iD = topFlg
                ? (n == 1 ? dat.TKIN.KEI1 : dat.TKIN.KEI2)
                : (n == 1 ? dat.BKIN.KEI1 : dat.BKIN.KEI2);
            if (iD == "")
                iD = topFlg ? dat.TKINSTD.KEI : dat.BKINSTD.KEI;
            return iD;
        }
        /// <summary>
        /// Same selection as GetD, but a count of zero or below falls back to the standard NUM. For
        /// example, topFlg false, n 1 and BKIN.NUM1 0 returns BKINSTD.NUM.
        /// </summary>
        public static int GetN(this KUISTAxStructure dat, bool topFlg, int n)
        {
            int iN = topFlg
                ? (n == 1 ? dat.TKIN.NUM1 : dat.TKIN.NUM2)
                : (n == 1 ? dat.BKIN.NUM1 : dat.BKIN.NUM2);
            if (iN <= 0)
                iN = topFlg ? dat.TKINSTD.NUM : dat.BKINSTD.NUM;
            return iN;
        }

        /// <summary>
        /// Reads the pattern, both shapes, their RR values and the CFT flag from the top or bottom
        /// set, then classifies the section from them.
        /// </summary>
        public static EnumFamily GetFamily(this CCCSTAxStructure sta, bool isTopFlg = true)
        {
            string pat, xShape, yShape;
            double xRR, yRR;
            bool isCFT;
            if (isTopFlg)
            {
                pat = sta.TPat;
                xRR = sta.TXShape.RR;
                yRR = sta.TYShape.RR;
                isCFT = sta.TCFT == BeamExport.StringTable.ұ();
                xShape = sta.TXShape.KEI;
                yShape = sta.TYShape.KEI;
            }
            else
            {
                pat = sta.BPat;
                xRR = sta.BXShape.RR;
                yRR = sta.BYShape.RR;
                isCFT = sta.BCFT == BeamExport.StringTable.ұ();
                xShape = sta.BXShape.KEI;
                yShape = sta.BYShape.KEI;
            }

            // Each case compares pat with a StringTable value and the first match wins; a pattern
            // that matches none gives C型.
            switch (pat)
            {
                case var _ when pat == BeamExport.StringTable.џ():
                    // An empty X shape text means the family is taken from the Y shape. A shape
                    // text equal to any of џ(), Ҳ() or ҳ() gives HR型; any other text gives BH型.
                    if (xShape == "")
                    {
                        if (yShape != BeamExport.StringTable.џ() && yShape != BeamExport.StringTable.Ҳ() & yShape != BeamExport.StringTable.ҳ())
                            return EnumFamily.BH型Y_2;
                        return EnumFamily.HR型Y_2;
                    }

                    if (xShape != BeamExport.StringTable.џ() && xShape != BeamExport.StringTable.Ҳ() & xShape != BeamExport.StringTable.ҳ())
                        return EnumFamily.BH型X_2;
                    return EnumFamily.HR型X_2;
                // A nonzero RR on the governing shape selects the BR型 family and zero selects B型;
                // the CFT flag then picks the _CFT member over _2. For example, X shape set, xRR 0
                // and isCFT true gives B型X_CFT.
                case var _ when pat == BeamExport.StringTable.п():
                    if (xShape == "")
                    {
                        if (yRR != 0)
                            return !isCFT ? EnumFamily.BR型Y_2 : EnumFamily.BR型Y_CFT;
                        return !isCFT ? EnumFamily.B型Y_2 : EnumFamily.B型Y_CFT;
                    }

                    if (xRR != 0)
                        return !isCFT ? EnumFamily.BR型X_2 : EnumFamily.BR型X_CFT;
                    return !isCFT ? EnumFamily.B型X_2 : EnumFamily.B型X_CFT;
                case var _ when pat == BeamExport.StringTable.ў():
                    // The offset from ComputeTopology is discarded. T3, T2 and T1 map to their own
                    // families; EnumT.no and any other value fall to T型XD.
                    sta.ComputeTopology(out EnumT type, out double _, isTopFlg);
                    switch (type)
                    {
                        case EnumT.T3:
                            return EnumFamily.T型XU;
                        case EnumT.T2:
                            return EnumFamily.T型YL;
                        case EnumT.T1:
                            return EnumFamily.T型YR;
                        default:
                            return EnumFamily.T型XD;
                    }
                // Shape text and RR play no part here; only the CFT flag splits the two results.
                case var _ when pat == BeamExport.StringTable.э():
                    return !isCFT ? EnumFamily.P型_2 : EnumFamily.P型_CFT;
                default:
                    return EnumFamily.C型;
            }
        }

        /// <summary>
        /// Maps the brace shape text to a brace family. Both о() and any unmatched text give
        /// ﾌﾞﾚｰｽC, so an unknown shape cannot be told apart from о() in the result.
        /// </summary>
        public static EnumFamily GetFamilyBrace(this BRACSTAxStructure sta)
        {
            var shape = sta.Shape.KEI;
            switch (shape)
            {
                case var _ when shape == BeamExport.StringTable.Ң():
                    return EnumFamily.ﾌﾞﾚｰｽM;
                case var _ when shape == BeamExport.StringTable.ң():
                    return EnumFamily.ﾌﾞﾚｰｽ2M;
                case var _ when shape == BeamExport.StringTable.Ү():
                    return EnumFamily.ﾌﾞﾚｰｽL;
                case var _ when shape == BeamExport.StringTable.ү():
                    return EnumFamily.ﾌﾞﾚｰｽ2L;
                case var _ when shape == BeamExport.StringTable.о():
                    return EnumFamily.ﾌﾞﾚｰｽC;
                case var _ when shape == BeamExport.StringTable.п():
                    return EnumFamily.ﾌﾞﾚｰｽB;
                case var _ when shape == BeamExport.StringTable.Ұ():
                    return EnumFamily.ﾌﾞﾚｰｽBH;
                case var _ when shape == BeamExport.StringTable.џ():
                    return EnumFamily.ﾌﾞﾚｰｽH;
                case var _ when shape == BeamExport.StringTable.ь():
                    return EnumFamily.ﾌﾞﾚｰｽR;
                case var _ when shape == BeamExport.StringTable.э():
                    return EnumFamily.ﾌﾞﾚｰｽP;
                default:
                    return EnumFamily.ﾌﾞﾚｰｽC;
            }
        }
        /// <summary>
        /// Type codes 12, 21 and 32 share 基礎３２, and 71 and 101 share the hexagonal pair. For 41, 71
        /// and 101, DXY equal to Ш() picks the X member, and anything else picks Y. Unlisted types
        /// give BOX基礎 when FH1 equals FH2, otherwise the tapered BOX family; type 1 is always BOX基礎
        /// whatever FH1 and FH2 hold.
        /// </summary>
        public static EnumFamily GetFamily(this FFFSTAxStructure sta)
        {
            var type = sta.Type;
            switch (type)
            {
                case 1:
                    return EnumFamily.BOX基礎;
                case 11:
                    return EnumFamily.三角基礎;
                case 31:
                    return EnumFamily.基礎３１;
                case 12:
                case 21:
                case 32:
                    return EnumFamily.基礎３２;
                case 33:
                    return EnumFamily.基礎３３;
                case 41:
                    return (sta.DXY == BeamExport.StringTable.Ш()) ? EnumFamily.基礎４１Ｘ : EnumFamily.基礎４１Ｙ;
                case 71:
                case 101:
                    return (sta.DXY == BeamExport.StringTable.Ш()) ? EnumFamily.六角基礎Ｘ : EnumFamily.六角基礎Ｙ;
                default:
                    return (sta.FH1 == sta.FH2) ? EnumFamily.BOX基礎 : EnumFamily.BOX基礎テーパ付;
            }
        }
        /// <summary>
        /// The identifier at the end of a footing's GDL name. Like the names themselves it is a
        /// hidden text; no file gives it, so it is empty.
        /// </summary>
        public static string Isitu => "";

        /// <summary>
        /// Uses the same Type grouping and DXY test as GetFamily, so a footing's name and family
        /// stay paired; a new type code needs a case in both switches. The default name does not
        /// depend on FH1 or FH2, so both default BOX families share it.
        /// </summary>
        public static string GetGDLName(this FFFSTAxStructure sta)
        {
            switch (sta.Type)
            {
                case 1:
                    return BeamExport.StringTable.Ґ();
                case 11:
                    return BeamExport.StringTable.ґ();
                case 31:
                    return BeamExport.StringTable.Ғ();
                case 12:
                case 21:
                case 32:
                    return BeamExport.StringTable.ғ();
                case 33:
                    return BeamExport.StringTable.Җ();
                case 41:
                    return (sta.DXY == BeamExport.StringTable.Ш()) ? BeamExport.StringTable.Қ() : BeamExport.StringTable.җ();
                case 71:
                case 101:
                    return (sta.DXY == BeamExport.StringTable.Ш()) ? BeamExport.StringTable.Ҝ() : BeamExport.StringTable.қ();
                default:
                    return BeamExport.StringTable.ҝ();
            }
        }

        /// <summary>
        /// Only an RR of exactly zero is replaced by 0.5; any other value, negative included, is
        /// returned unchanged.
        /// </summary>
        public static double GetRR(this GGGSTAxStructure.SGGSTAxSHAPE shape)
        {
            return shape.RR != 0 ? shape.RR : 0.5;
        }

        /// <summary>
        /// Stage 0, 1 and 3 count as RC and stage 2 and 3 as S, so a record can be both.
        /// </summary>
        public static bool IsRC(this GGGSTAxStructure sta)
            => sta.StageNumber == 1 || sta.StageNumber == 3 || sta.StageNumber == 0;
        public static bool IsS(this GGGSTAxStructure sta)
            => sta.StageNumber == 2 || sta.StageNumber == 3;

        /// <summary>
        /// True only for StageNumber 3, the one stage that passes both tests.
        /// </summary>
        public static bool IsSRC(this GGGSTAxStructure sta)
            => sta.IsRC() && sta.IsS();

        /// <summary>
        /// Kind 1 is always vertical and Kind 2 never is. Any other Kind is decided by floors, e.g.
        /// Kind 0 with Skai 3 and EndFloor 5 gives true, and equal floors give false.
        /// </summary>
        public static bool IsVertical(this BRATHAIxStructure bra)
        {
            if (bra.Kind == 1)
                return true;
            if (bra.Kind == 2)
                return false;
            return bra.Skai != bra.EndFloor;
        }

        /// <summary>
        /// The outputs start as EnumT.no and 0, so any pattern other than ў() returns them
        /// unchanged. xShape.KEI must not be null, because Contains is called on it.
        /// </summary>
        internal static void ComputeTopology(this CCCSTAxStructure sta, out EnumT type, out double offset, bool isTopFlg = true)
        {
            type = EnumT.no;
            offset = 0;
            string pat = isTopFlg ? sta.TPat : sta.BPat;
            CCCSTAxStructure.SCCSTAxSHAPE xShape = isTopFlg ? sta.TXShape : sta.BXShape;
            CCCSTAxStructure.SCCSTAxSHAPE yShape = isTopFlg ? sta.TYShape : sta.BYShape;
            CCCSTAxStructure.SCCSTAxKABURI kbr = isTopFlg ? sta.TKbr : sta.BKbr;
            if (pat == BeamExport.StringTable.ў())
            {
                // When the X shape text contains џ(), FY decides between T2 (FY zero or more) and
                // T3. The offset uses the X shape: HH 600, WY 400 and FX 100 give 300 - (400 -
                // 100) = 0.
                if (xShape.KEI.Contains(BeamExport.StringTable.џ()))
                {
                    type = kbr.FY >= 0 ? EnumT.T2 : EnumT.T3;
                    offset = xShape.HH / 2 - (kbr.WY - kbr.FX);
                }
                else
                {
                    // Otherwise FX zero or more gives T1 and a negative FX leaves EnumT.no. The
                    // offset uses the Y shape with WX and FY swapped into the same formula.
                    type = kbr.FX >= 0 ? EnumT.T1 : EnumT.no;
                    offset = yShape.HH / 2 - (kbr.WX - kbr.FY);
                }
            }
        }

        /// <summary>
        /// Maps HaiFile text to a member kind. Several texts are sent to Otherwise explicitly,
        /// which gives the same result as any unmatched text.
        /// </summary>
        public static EnumBuzaiSB enumBuzai(this Polygon3DArrayxStructure poly)
        {
            var buzaiName = poly.HaiFile;
            switch (buzaiName)
            {
                case var _ when buzaiName == BeamExport.StringTable.ю():
                    return EnumBuzaiSB.基礎杭;
                case var _ when buzaiName == BeamExport.StringTable.я():
                case var _ when buzaiName == BeamExport.StringTable.ё():
                    return EnumBuzaiSB.Otherwise;
                case var _ when buzaiName == BeamExport.StringTable.ђ():
                case var _ when buzaiName == BeamExport.StringTable.ѓ():
                case var _ when buzaiName == BeamExport.StringTable.є():
                    return EnumBuzaiSB.柱;
                case var _ when buzaiName == BeamExport.StringTable.ѕ():
                case var _ when buzaiName == BeamExport.StringTable.і():
                    return EnumBuzaiSB.梁;
                case var _ when buzaiName == BeamExport.StringTable.ї():
                    return EnumBuzaiSB.ブレース;
                case var _ when buzaiName == BeamExport.StringTable.ј():
                case var _ when buzaiName == BeamExport.StringTable.љ():
                    return EnumBuzaiSB.壁;
                case var _ when buzaiName == BeamExport.StringTable.њ():
                case var _ when buzaiName == BeamExport.StringTable.ћ():
                    return EnumBuzaiSB.Otherwise;
                case var _ when buzaiName == BeamExport.StringTable.ќ():
                    return EnumBuzaiSB.床;
                default:
                    return EnumBuzaiSB.Otherwise;
            }
        }

        /// <summary>
        /// A null point becomes the origin, so in the averages below a missing point pulls the
        /// result toward (0, 0, 0) instead of throwing.
        /// </summary>
        public static Vector3 ToXYZ(this Polygon3DArrayxStructure.Polygon3DPoint point)
        {
            if (!(point is null))
            {
                return new Vector3(point.x, point.y, point.z);
            }
            return new Vector3(0d, 0d, 0d);
        }
        /// <summary>
        /// Both keys must be non-empty. A null key compares unequal to "" and so counts as present.
        /// </summary>
        internal static bool HasFlangeKeys(this CCCSTAxStructure.RCCSTAxSINTEK sintek)
           => (sintek.FKEI != "" && sintek.HKEI != "");

        /// <summary>
        /// SetPolygonPoint fills the three arrays by ref, and the grid takes its size from xS
        /// alone; yS and zS must be at least that large or indexing throws. If the arrays are left
        /// as they are, the result is a 0×0 grid.
        /// </summary>
        internal static Vector3[,] ToPointGrid(this Polygon3DArrayxStructure poly)
        {
            double[,] xS = new double[0, 0], yS = new double[0, 0], zS = new double[0, 0];
            SetDataClass.SetPolygonPoint(poly, ref xS, ref yS, ref zS);
            Vector3[,] map = new Vector3[xS.GetLength(0), xS.GetLength(1)];
            for (int i = 0; i < xS.GetLength(0); i++)
                for (int j = 0; j < xS.GetLength(1); j++)
                    map[i, j] = new Vector3(xS[i, j], yS[i, j], zS[i, j]);
            return map;
        }
        /// <summary>
        /// Start and end points come straight from the SinS and SinE fields, with no averaging.
        /// </summary>
        internal static Vector3 GetStartPoint(this Polygon3DArrayxStructure poly)
            => new Vector3(poly.SinSx, poly.SinSy, poly.SinSz);

        internal static Vector3 GetEndPoint(this Polygon3DArrayxStructure poly)
            => new Vector3(poly.SinEx, poly.SinEy, poly.SinEz);

        /// <summary>
        /// With useCentroid set, sta and useTopOnly are not read; otherwise the column's families
        /// decide how the solids are grouped.
        /// </summary>
        internal static void GetEndPointsByMode(this Polygon3DArrayxStructure poly, CCCSTAxStructure sta, bool useCentroid, out Vector3 p1, out Vector3 p2, bool useTopOnly)
        {
            if (useCentroid)
                poly.GetCentroidEnds(out p1, out p2);
            else
                poly.GetTopBottomEnds(sta, out p1, out p2, useTopOnly);
        }

        /// <summary>
        /// A PointNum of -1 on solid 1 means its points 1 and 2 are taken directly as the two ends.
        /// Otherwise points 1–4 and points 5–8 of solid 1 are averaged into one end each. The list
        /// keeps index 0, so the Where index matches the Points index.
        /// </summary>
        internal static void GetCentroidEnds(this Polygon3DArrayxStructure poly, out Vector3 p1, out Vector3 p2)
        {
            if (poly.Solids[1].PointNum == -1)
            {
                p1 = poly.Solids[1].Points[1].ToXYZ();
                p2 = poly.Solids[1].Points[2].ToXYZ();
            }
            else
            {
                var p1Points = poly.Solids[1].Points.ToList().Where((point, index) => 1 <= index && index <= 4).Select(c => c.ToXYZ()).ToList();
                p1 = new Vector3(p1Points.Average(c => c.X), p1Points.Average(c => c.Y), p1Points.Average(c => c.Z));
                var p2Points = poly.Solids[1].Points.ToList().Where((point, index) => 5 <= index && index <= 8).Select(c => c.ToXYZ()).ToList();
                p2 = new Vector3(p2Points.Average(c => c.X), p2Points.Average(c => c.Y), p2Points.Average(c => c.Z));
            }
            // The ends are ordered so that p1 has the lower Z; equal Z keeps the original order.
            if (p1.Z > p2.Z)
            {
                BeamExport.AppUtilities.SwapValues(ref p1, ref p2);
            }
        }

        /// <summary>
        /// With useTopOnly, both ends come from the top family's shape over the leading solids.
        /// Otherwise p2 comes from the top shape over the leading solids and p1 from the bottom
        /// shape over the trailing solids; temp takes the end that is dropped.
        /// </summary>
        internal static void GetTopBottomEnds(this Polygon3DArrayxStructure poly, CCCSTAxStructure sta, out Vector3 p1, out Vector3 p2, bool useTopOnly, bool isTopFlg = true)
        {
            if (useTopOnly)
            {
                GetShapeEnds(poly, sta.GetFamily(true).GetShape(), out p1, out p2, true);
            }
            else
            {
                Vector3 temp;
                GetShapeEnds(poly, sta.GetFamily(true).GetShape(), out temp, out p2, true);
                GetShapeEnds(poly, sta.GetFamily(false).GetShape(), out p1, out temp, false);
            }
        }
        /// <summary>
        /// Each shape kind covers a fixed count of solids: H 3, B 4, T 5, C 7, P 2. isStart uses
        /// solids 1..n; otherwise the last n, SolidNum-n+1..SolidNum. For example, SolidNum 10 with
        /// C and isStart false gives 4..10. A kind not listed matches no branch below, so p1 and p2
        /// stay at the origin.
        /// </summary>
        internal static void GetShapeEnds(Polygon3DArrayxStructure poly, EnumShapeClmS shapeKind, out Vector3 p1, out Vector3 p2, bool isStart = true)
        {
            var tp = new
            {
                startNum = 0,
                endNum = 0
            };
            p1 = new Vector3(0, 0, 0);
            p2 = new Vector3(0, 0, 0);

            int nowSolidNum = 0;
            switch (shapeKind)
            {
                case EnumShapeClmS.H:
                    nowSolidNum = 3;
                    break;
                case EnumShapeClmS.B:
                    nowSolidNum = 4;
                    break;
                case EnumShapeClmS.T:
                    nowSolidNum = 5;
                    break;
                case EnumShapeClmS.C:
                    nowSolidNum = 7;
                    break;
                case EnumShapeClmS.P:
                    nowSolidNum = 2;
                    break;
            }
            // Reassigning tp compiles only because this initializer repeats startNum and endNum
            // with the same types and order as the first one.
            tp = new
            {
                startNum = isStart ? 1 : poly.SolidNum - nowSolidNum + 1,
                endNum = isStart ? nowSolidNum : poly.SolidNum
            };

            // H and B pool points 1–4 and points 5–8 over every solid in the range, so three
            // solids give twelve points per end. An empty range leaves the pools empty, and
            // Average then throws InvalidOperationException.
            if (shapeKind == EnumShapeClmS.H || shapeKind == EnumShapeClmS.B)
            {
                var p1Points = new List<Vector3>();
                var p2Points = new List<Vector3>();
                for (int i = tp.startNum; i <= tp.endNum; i++)
                {
                    p1Points = p1Points.Concat(poly.Solids[i].Points.Where((point, index) => 1 <= index && index <= 4).Select(c => c.ToXYZ())).ToList();
                    p2Points = p2Points.Concat(poly.Solids[i].Points.Where((point, index) => 5 <= index && index <= 8).Select(c => c.ToXYZ())).ToList();
                }
                p1 = new Vector3(p1Points.Average(c => c.X), p1Points.Average(c => c.Y), p1Points.Average(c => c.Z));
                p2 = new Vector3(p2Points.Average(c => c.X), p2Points.Average(c => c.Y), p2Points.Average(c => c.Z));
            }
            else if (shapeKind == EnumShapeClmS.P)
            {
                // P takes point 1 and point 2 of each solid in the range. The range is matched
                // against positions in Solids, so solid 0 is included only if startNum is 0.
                var p1Points = poly.Solids.Where((solid, index) => tp.startNum <= index && index <= tp.endNum).Select(c => c.Points[1].ToXYZ()).ToList();
                var p2Points = poly.Solids.Where((solid, index) => tp.startNum <= index && index <= tp.endNum).Select(c => c.Points[2].ToXYZ()).ToList();
                p1 = new Vector3(p1Points.Average(a => a.X), p1Points.Average(a => a.Y), p1Points.Average(a => a.Z));
                p2 = new Vector3(p2Points.Average(a => a.X), p2Points.Average(a => a.Y), p2Points.Average(a => a.Z));
            }
            else if (shapeKind == EnumShapeClmS.T)
            {
                var p1Points = new List<Vector3>();
                var p2Points = new List<Vector3>();
                // The loop stops at endNum - 2, leaving the last two solids of the range out of
                // the averages; a start range of 1..5 pools only solids 1..3.
                for (int i = tp.startNum; i <= tp.endNum - 2; i++)
                {
                    p1Points = p1Points.Concat(poly.Solids[i].Points.Where((point, index) => 1 <= index && index <= 4).Select(c => c.ToXYZ())).ToList();
                    p2Points = p2Points.Concat(poly.Solids[i].Points.Where((point, index) => 5 <= index && index <= 8).Select(c => c.ToXYZ())).ToList();
                }
                p1 = new Vector3(p1Points.Average(a => a.X), p1Points.Average(a => a.Y), p1Points.Average(a => a.Z));
                p2 = new Vector3(p2Points.Average(a => a.X), p2Points.Average(a => a.Y), p2Points.Average(a => a.Z));
            }
            else if (shapeKind == EnumShapeClmS.C)
            {
                var p1Points = new List<Vector3>();
                var p2Points = new List<Vector3>();
                for (int i = tp.startNum; i <= tp.endNum; i++)
                {
                    p1Points = p1Points.Concat(poly.Solids[i].Points.Where((point, index) => 1 <= index && index <= 4).Select(c => c.ToXYZ())).ToList();
                    p2Points = p2Points.Concat(poly.Solids[i].Points.Where((point, index) => 5 <= index && index <= 8).Select(c => c.ToXYZ())).ToList();
                }
                // For C, X and Y are the midpoint of the pooled points' bounding box rather than
                // their mean, so uneven point spacing does not shift the centre. For example, X
                // values 0, 0, 0 and 100 give 50, not 25. Z is still the mean.
                Vector3 p1max = new Vector3(p1Points.Max(c => c.X), p1Points.Max(c => c.Y), 0); //p1side
                Vector3 p1min = new Vector3(p1Points.Min(c => c.X), p1Points.Min(c => c.Y), 0);
                Vector3 p2max = new Vector3(p2Points.Max(c => c.X), p2Points.Max(c => c.Y), 0); //p2side
                Vector3 p2min = new Vector3(p2Points.Min(c => c.X), p2Points.Min(c => c.Y), 0);

                double p1Depth = p1Points.Average(c => c.Z);
                double p2Depth = p2Points.Average(c => c.Z);

                p1 = new Vector3((p1max.X + p1min.X) / 2, (p1max.Y + p1min.Y) / 2, p1Depth);//p1Center
                p2 = new Vector3((p2max.X + p2min.X) / 2, (p2max.Y + p2min.Y) / 2, p2Depth);
            }
        }
        /// <summary>
        /// Unlike the other end helpers, this applies no averaging and no Z ordering.
        /// </summary>
        internal static void GetStartAndEnd(this Polygon3DArrayxStructure poly, out Vector3 p1, out Vector3 p2)
        {
            p1 = poly.GetStartPoint();
            p2 = poly.GetEndPoint();
        }
        internal static void GetBraceEnds(this Polygon3DArrayxStructure poly, BRACSTAxStructure sta, out Vector3 p1, out Vector3 p2)
        {
            // Shapes ь() and э() use points 1 and 2 of solid 1 directly. Every other shape pools
            // points 1–4 and points 5–8 over all solids 1..SolidNum. No Z swap follows, so p1 and
            // p2 keep the polygon's order.
            if (sta.Shape.KEI == BeamExport.StringTable.ь() || sta.Shape.KEI == BeamExport.StringTable.э())
            {
                p1 = poly.Solids[1].Points[1].ToXYZ();
                p2 = poly.Solids[1].Points[2].ToXYZ();
            }
            else
            {
                var p1Points = new List<Vector3>();
                var p2Points = new List<Vector3>();
                for (int i = 1; i <= poly.SolidNum; i++)
                {
                    p1Points = p1Points.Concat(poly.Solids[i].Points.Where((point, index) => 1 <= index && index <= 4).Select(a => a.ToXYZ()).ToList()).ToList();
                    p2Points = p2Points.Concat(poly.Solids[i].Points.Where((point, index) => 5 <= index && index <= 8).Select(a => a.ToXYZ()).ToList()).ToList();
                }
                p1 = new Vector3(p1Points.Average(c => c.X), p1Points.Average(c => c.Y), p1Points.Average(c => c.Z));
                p2 = new Vector3(p2Points.Average(c => c.X), p2Points.Average(c => c.Y), p2Points.Average(c => c.Z));
            }
        }
        /// <summary>
        /// Returns the midpoints of point pairs (1,2), (5,6), (8,7) and (4,3), in that order; for
        /// example, (0,0,0) and (2,0,0) give (1,0,0).
        /// </summary>
        internal static List<Vector3> GetSolidCorners(this Polygon3DArrayxStructure.Polygon3DSolid solid)
            => new List<Vector3>
            {
            (solid.Points[1].ToXYZ() + solid.Points[2].ToXYZ())/2,
            (solid.Points[5].ToXYZ() + solid.Points[6].ToXYZ())/2,
            (solid.Points[8].ToXYZ() + solid.Points[7].ToXYZ())/2,
            (solid.Points[4].ToXYZ() + solid.Points[3].ToXYZ())/2,
            };

        /// <summary>
        /// Reads only solid 1. The list keeps index 0, so points[k] is Points[k]. Each footing
        /// family averages its own set of vertices, while the triangular footing returns vertex 3
        /// itself.
        /// </summary>
        internal static Vector3 GetFootingCenter(this Polygon3DArrayxStructure poly, FFFSTAxStructure sta)
        {
            var points = poly.Solids[1].Points.Select(a => a.ToXYZ()).ToList();

            EnumFamily kiso = sta.GetFamily();
            switch (kiso)
            {
                case EnumFamily.三角基礎:
                    return points[3];
                case EnumFamily.基礎３１:
                case EnumFamily.基礎３３:
                    // 基礎３１ and 基礎３３ average the same four vertices as 基礎４１Ｘ.
                    return (points[1] + points[3] + points[4] + points[6]) / 4;


                case EnumFamily.基礎３２:
                    // a1 from IntersectSegments is used as a length along the unit direction from
                    // point 2 toward point 3, giving d. The centre is then the mean of points 1,
                    // 2, 5 and d.
                    DiffReport.GeometryUtils.IntersectSegments(points[2], points[3], points[4], points[5], out bool a_, out bool b_, out double a1, out double b1, true, false);
                    var d = points[2] + a1 * (points[3] - points[2]).Normalized();
                    return (points[1] + points[2] + points[5] + d) / 4;
                case EnumFamily.基礎４１Ｘ:
                    return (points[1] + points[3] + points[4] + points[6]) / 4;

                case EnumFamily.基礎４１Ｙ:
                    return (points[1] + points[2] + points[4] + points[5]) / 4;

                case EnumFamily.六角基礎Ｘ:
                case EnumFamily.六角基礎Ｙ:
                    return (points[2] + points[3] + points[5] + points[6]) / 4;

                default:
                    return (points[1] + points[2] + points[3] + points[4]) / 4;
            }
        }

        internal static double GetFootingValue(this Polygon3DArrayxStructure poly, FFFSTAxStructure sta)
        {
            return 0;
        }

        /// <summary>
        /// Point3D and Vector3 convert field for field in both directions; unlike the polygon-point
        /// overload, this one has no null check.
        /// </summary>
        public static Vector3 ToXYZ(this Point3D p)
        {
            return new Vector3(p.x, p.y, p.z);
        }
        public static Point3D ToPoint3D(this Vector3 p)
        {
            return new Point3D(p.X, p.Y, p.Z);
        }
        /// <summary>
        /// Packs the node's PosiX, PosiY and PosiZ into one vector.
        /// </summary>
        public static Vector3 Pos(this KEINODExStructure kEINOD)
        {
            return new Vector3(kEINOD.PosiX, kEINOD.PosiY, kEINOD.PosiZ);
        }
        /// <summary>
        /// Column and PPTHAI offsets carry separate B and T triples, each packed unchanged into a
        /// Vector3.
        /// </summary>
        public static Vector3 PosB(this CCCHAIxStructure.OFFSETxStructure offset)
        {

            return new Vector3(offset.BX, offset.BY, offset.BZ);
        }
        public static Vector3 PosT(this CCCHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.TX, offset.TY, offset.TZ);
        }
        public static Vector3 PosB(this PPTHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.BX, offset.BY, offset.BZ);
        }
        public static Vector3 PosT(this PPTHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.TX, offset.TY, offset.TZ);
        }
        /// <summary>
        /// Girder, KOBTHAI and brace offsets carry S and E triples; each helper returns one triple
        /// unchanged.
        /// </summary>
        public static Vector3 PosS(this GGGHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.SX, offset.SY, offset.SZ);
        }
        public static Vector3 PosE(this GGGHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.EX, offset.EY, offset.EZ);
        }
        public static Vector3 PosS(this KOBTHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.SX, offset.SY, offset.SZ);
        }
        public static Vector3 PosE(this KOBTHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.EX, offset.EY, offset.EZ);
        }
        public static Vector3 PosS(this BRATHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.SX, offset.SY, offset.SZ);
        }
        public static Vector3 PosE(this BRATHAIxStructure.OFFSETxStructure offset)
        {
            return new Vector3(offset.EX, offset.EY, offset.EZ);
        }
        /// <summary>
        /// The wall, XWT and slab point offsets each pack their X, Y and Z unchanged.
        /// </summary>
        public static Vector3 Pos(this WWWHAIxStructure.WWWPOINTxStructure.OffsetxStructure data)
        {
            return new Vector3(data.X, data.Y, data.Z);
        }
        public static Vector3 Pos(this XWTHAIxStructure.XWWPOINTxStructure.OffsetxStructure data)
        {
            return new Vector3(data.X, data.Y, data.Z);
        }
        public static Vector3 Pos(this SLBTHAIxStructure.SLBPOINTxStructure.OffsetxStructure data)
        {
            return new Vector3(data.X, data.Y, data.Z);
        }
    }
}
