/*
 * Builds, for one beam, an ordered list of ParamEntry records grouped by EnumParamType. A fixed
 * header of identity, plan-coordinate and level entries comes first, then either an RC set or a
 * non-RC set taken from the beam's IFCProperties, then a shared tail. Separately, GetOciKind turns
 * two end kinds of an RC section into an EnumOCI, falling back to ComputeFlags. ComputeFlags
 * compares this polygon's end levels with those of connected polygons on the same LineID, read
 * from GarroLor.JobData. SnapEndpointsToSolids and ComputeEndpoints both derive beam end points as
 * midpoints of solid vertices: the first picks the solid nearest to given points, the second
 * counts solids per section part.
 */
using DiffCommon;
using DiffTool;
using static GarroLor.FileFormat;
using System;
using System.Collections.Generic;
using System.Linq;
namespace BeamExport
{
    internal partial class BeamParamBuilder
    {
        /// <summary>
        /// Returns a new list on each call, with entries appended in a fixed order: the header
        /// groups, then the RC or non-RC group, then three entries shared by both. Nearly every
        /// entry stores the kind argument; the two 部材その他 entries inside the non-RC branch store
        /// EnumKind.no instead.
        /// </summary>
        internal static List<BeamParamBuilder.ParamEntry> BuildParams(DataBeam beam, EnumKind kind)
        {
            List<BeamParamBuilder.ParamEntry> list = new List<BeamParamBuilder.ParamEntry>();
            // paramType is reassigned before each group and read by every Add after it, so moving
            // an entry across a reassignment silently changes its group. In this method the three
            // trailing constructor flags take only two patterns, (false, false, true) and (true,
            // false, false); keep a new entry's pattern in line with the entries it sits among.
            EnumParamType paramType = DiffCommon.EnumParamType.部材の符号;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.cas(), beam.Shape, EnumIfcKind.stringKind, paramType, kind, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.LoadText_18506_6(), beam.TypeName, EnumIfcKind.stringKind, paramType, kind, false, false, true));
            // Unlike its neighbours, this entry's value is a StringTable string rather than a beam
            // field, so it is identical for every beam.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bvj(), StringTable.cat(), EnumIfcKind.stringKind, paramType, kind, false, false, true));
            // ID and FloorName use the (true, false, false) pattern, as do the four raw coordinate
            // doubles below and every 部材その他 entry in the method.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ί(), beam.ID, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ό(), beam.FloorName, EnumIfcKind.stringKind, paramType, kind, true, false, false));

            paramType = DiffCommon.EnumParamType.部材のXY座標;
            // Start and End are flattened with ToPlanar and stored together as one xyzKind entry;
            // the same X and Y values are also added as four separate doubles below, so a change
            // in either coordinate shows up in both forms.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byn(), new List<DiffCommon.Vector3>() { beam.Start.ToPlanar(), beam.End.ToPlanar() }, EnumIfcKind.xyzKind, paramType, kind, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byo(), beam.Start.X, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byp(), beam.Start.Y, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byq(), beam.End.X, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byr(), beam.End.Y, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
            // IsSlanted is registered as intKind, while SlantAngle beside it is doubleKind.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.cau(), beam.IsSlanted, EnumIfcKind.intKind, paramType, kind, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.cav(), beam.SlantAngle, EnumIfcKind.doubleKind, paramType, kind, false, false, true));

            paramType = DiffCommon.EnumParamType.部材のレベル;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bvk(), beam.FloorIndex, EnumIfcKind.intKind, paramType, kind, false, false, true));
            // Only the Z component of OffsetStart is recorded in the level group.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwv(), beam.OffsetStart.Z, EnumIfcKind.doubleKind, paramType, kind, false, false, true));

            // Any kind other than RC, EnumKind.no included, takes the else branch.
            if (kind == EnumKind.RC)
            {
                // Each of the 62 配筋情報 entries receives the whole IFCProperties collection together
                // with a StringTable name, not a single extracted value; apart from the name, only
                // the EnumIfcKind differs between them.
                paramType = DiffCommon.EnumParamType.配筋情報;
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdm(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdn(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdo(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdp(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdq(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdr(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cds(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdt(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdu(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdv(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdw(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdx(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdy(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdz(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cea(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceb(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cec(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ced(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cee(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cef(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceg(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceh(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cei(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cej(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cek(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cel(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cem(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cen(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceo(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cep(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceq(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cer(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ces(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cet(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ceu(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cev(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cew(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cex(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cey(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cez(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfa(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfb(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfc(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfd(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfe(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cff(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfg(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfh(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfi(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfj(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfk(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfl(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfm(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfn(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfo(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfp(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfq(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfr(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfs(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cft(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfu(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfv(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));

                // A single entry makes up the 部材のコンクリート強度 group.
                paramType = DiffCommon.EnumParamType.部材のコンクリート強度;
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.bww(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));

                paramType = DiffCommon.EnumParamType.部材その他;
                // These six RC-only entries use the (true, false, false) pattern, unlike the rest
                // of the RC branch.
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfw(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfx(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfy(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cfz(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cga(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cgb(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, true, false, false));
            }
            else
            {
                // The non-RC branch starts with six 断面寸法 entries. The names п and џ used here are
                // the same StringTable entries that ComputeEndpoints compares section KEI values
                // against.
                paramType = DiffCommon.EnumParamType.断面寸法;
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cbg(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.п(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cci(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.џ(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccj(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.LoadText_4_2(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));

                // The 27-entry 部材の継手 group is added only when IFCProperties contains the cck key,
                // so beams without that key produce a shorter list. The key itself is also the
                // group's first entry.
                if (beam.IFCProperties.ContainsKey(StringTable.cck()))
                {
                    paramType = DiffCommon.EnumParamType.部材の継手;
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cck(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccl(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccm(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccn(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cco(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccp(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccq(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccr(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccs(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cct(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccu(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccv(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccw(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccx(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccy(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.ccz(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cda(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdb(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdc(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdd(), beam.IFCProperties, EnumIfcKind.intKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cde(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdf(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdg(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdh(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdi(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdj(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                    list.Add(new BeamParamBuilder.ParamEntry(StringTable.cdk(), beam.IFCProperties, EnumIfcKind.doubleKind, paramType, kind, false, false, true));
                }

                paramType = DiffCommon.EnumParamType.部材その他;
                // These two pass EnumKind.no instead of the kind argument, so their stored kind is
                // EnumKind.no whatever the caller passed, even though only the non-RC branch adds
                // them.
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cbe(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));
                list.Add(new BeamParamBuilder.ParamEntry(StringTable.cbf(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));
            }

            // Shared tail for both branches: three 部材その他 entries appended after the
            // branch-specific ones, so they are always the last three items in the list.
            paramType = DiffCommon.EnumParamType.部材その他;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwn(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ή(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bsw(), beam.IFCProperties, EnumIfcKind.stringKind, paramType, kind, true, false, false));

            return list;
        }
        /// <summary>
        /// Works out which end of an RC beam is the top or the bottom of a haunch and returns it as
        /// an EnumOCI. When the result is not no, the paired left and right values in section are
        /// swapped through SwapByOci. The section is passed by ref, so the caller's copy is
        /// changed.
        /// </summary>
        private static EnumOCI GetOciKind(int mode, Polygon3DArrayxStructure polygon, ref GGGSTAxStructure section, string startKind, string endKind)
        {
            // kindIndex 0 means undecided. It stays 0 whenever TypeRC differs from Ҹ, and the
            // method then returns no without touching section.
            int kindIndex = 0;
            if (section.TypeRC == StringTable.Ҹ())
            {
                // The four kind pairs are mutually exclusive. The Ҹ/ҹ pair maps to 0, the same as
                // a pair that matches none of the four, so both fall through to the geometric test
                // below; 1, 2 and 3 are taken directly from the end kinds.
                if (startKind == StringTable.Ҹ() && endKind == StringTable.ҹ())
                {
                    kindIndex = 0;
                }
                if (startKind == StringTable.ҹ() && endKind == StringTable.Ҹ())
                {
                    kindIndex = 1;
                }
                if (startKind == StringTable.ҹ() && endKind == StringTable.ҹ())
                {
                    kindIndex = 2;
                }
                if (startKind == StringTable.Ҹ() && endKind == StringTable.Ҹ())
                {
                    kindIndex = 3;
                }
                if (kindIndex == 0)
                {
                    int startBottom;
                    int startTop;
                    int endBottom;
                    int endTop;
                    // Only startTop and endTop decide the result here; the bottom flags are
                    // produced but not read. A top flag is 1 unless ComputeFlags found a connected
                    // polygon with a matching top level at that end. Example: a match only at the
                    // start gives 0 and 1, so kindIndex 1 (上端); no match at either end gives 3
                    // (上下端); a match only at the end gives 0, and the method returns no.
                    BeamParamBuilder.ComputeFlags(mode, polygon, section, out startBottom, out startTop, out endBottom, out endTop);
                    if (startTop == 1 && endTop == 0)
                    {
                        kindIndex = 0;
                    }
                    if (startTop == 0 && endTop == 1)
                    {
                        kindIndex = 1;
                    }
                    if (startTop == 0 && endTop == 0)
                    {
                        kindIndex = 2;
                    }
                    if (startTop == 1 && endTop == 1)
                    {
                        kindIndex = 3;
                    }
                }
            }
            // Reaching here with 0 skips every SwapByOci call, so section is left as it was passed
            // in.
            if (kindIndex == 0)
            {
                return EnumOCI.no;
            }
            EnumOCI oci;
            // Maps kindIndex 1, 2 and 3 to 上端, 下端 and 上下端.
            switch (kindIndex)
            {
                case 1:
                    oci = EnumOCI.上端;
                    break;
                case 2:
                    oci = EnumOCI.下端;
                    break;
                case 3:
                    oci = EnumOCI.上下端;
                    break;
                default:
                    oci = EnumOCI.no;
                    break;
            }
            // The six calls touch disjoint right/left field pairs, so their order does not matter.
            // Each call also receives oci, so SwapByOci is given the classification along with the
            // pair.
            BeamParamBuilder.SwapByOci<double>(oci, ref section.RightBottomWidth, ref section.LeftBottomWidth);
            BeamParamBuilder.SwapByOci<double>(oci, ref section.RightDeckDepth, ref section.LeftDeckDepth);
            BeamParamBuilder.SwapByOci<double>(oci, ref section.RightLengthRc, ref section.LeftLengthRc);
            BeamParamBuilder.SwapByOci(oci, ref section.RTEK, ref section.LTEK);
            BeamParamBuilder.SwapByOci(oci, ref section.RightStiffener, ref section.LeftStiffener);
            BeamParamBuilder.SwapByOci<double>(oci, ref section.SCUTOFF, ref section.ECUTOFF);

            return oci;
        }
        /// <summary>
        /// Sets four end flags. Each starts at 1 and is set to 0 when a connected polygon on the
        /// same LineID has a matching level at that end; a cleared flag is never set back to 1, so
        /// one matching connection is enough. Mode 1 matches within one sixth of the plan gap
        /// between the nearest ends, mode 2 within Tolerance, and any other mode clears nothing.
        /// </summary>
        private static void ComputeFlags(int mode, Polygon3DArrayxStructure polygon, GGGSTAxStructure section, out int startBottom, out int startTop, out int endBottom, out int endTop)
        {
            startBottom = 1;
            startTop = 1;
            endBottom = 1;
            endTop = 1;
            // Own bottom level is the end's top level minus that side's deck depth: LeftDeckDepth
            // for the start and RightDeckDepth for the end.
            double leftDepth = section.LeftDeckDepth;
            double rightDepth = section.RightDeckDepth;
            int count = polygon.Connect.Count<Polygon3DArrayxStructure.Polygon3DConnect>();
            // Connect index 0 is never visited; iteration runs from 1 to Count minus one.
            for (int index = 1; index < count; index++)
            {
                // Any exception thrown while handling one connection is swallowed; that connection
                // then leaves the flags unchanged and the loop moves on to the next.
                try
                {
                    int lineID = polygon.LineID;
                    int connectHaiRec = polygon.Connect[index].ConnectHaiRec;
                    // When BUI is 1 the connection is treated as side 0, the start: own points are
                    // taken start-to-end and the top level is SinSz. Any other BUI is side 1, the
                    // end: the points are read reversed and the top level is SinEz.
                    int side = (polygon.Connect[index].BUI == 1) ? 0 : 1;
                    DiffCommon.Vector3 ownStart = (polygon.Connect[index].BUI == 1) ? DiffTool.SbimExtensions.GetStartPoint(polygon) : DiffTool.SbimExtensions.GetEndPoint(polygon);
                    DiffCommon.Vector3 ownEnd = (polygon.Connect[index].BUI == 1) ? DiffTool.SbimExtensions.GetEndPoint(polygon) : DiffTool.SbimExtensions.GetStartPoint(polygon);
                    double topLevel = (polygon.Connect[index].BUI == 1) ? polygon.SinSz : polygon.SinEz;
                    // Example: BUI 1, SinSz 3000 and LeftDeckDepth 600 give topLevel 3000 and
                    // bottomLevel 2400.
                    double bottomLevel = (polygon.Connect[index].BUI == 1) ? (topLevel - leftDepth) : (topLevel - rightDepth);
                    // Only a connected polygon with the same LineID as this one is compared; any
                    // other connection leaves the flags untouched.
                    if (lineID == GarroLor.JobData.PolygonArray[connectHaiRec].LineID)
                    {
                        string staFile = GarroLor.JobData.PolygonArray[connectHaiRec].StaFile;
                        int staRec = GarroLor.JobData.PolygonArray[connectHaiRec].StaRec;
                        // The other polygon's section is looked up by StaFile among eight section
                        // arrays at index StaRec; a StaFile matching none of the first seven
                        // strings falls through to CFBSTA.
                        GGGSTAxStructure otherSection = (staFile == StringTable.е()) ? GarroLor.JobData.GGGSTA[staRec] : ((staFile == StringTable.з()) ? GarroLor.JobData.CGGSTA[staRec] : ((staFile == StringTable.д()) ? GarroLor.JobData.FGGSTA[staRec] : ((staFile == StringTable.ж()) ? GarroLor.JobData.CFGSTA[staRec] : ((staFile == StringTable.л()) ? GarroLor.JobData.BBBSTA[staRec] : ((staFile == StringTable.н()) ? GarroLor.JobData.CBBSTA[staRec] : ((staFile == StringTable.к()) ? GarroLor.JobData.FBBSTA[staRec] : GarroLor.JobData.CFBSTA[staRec]))))));
                        double otherLeftDepth = otherSection.LeftDeckDepth;
                        double otherRightDepth = otherSection.RightDeckDepth;
                        // The other polygon's orientation is chosen by plan distance. If our start
                        // is nearer its start than our end is to its end, its order is kept, with
                        // SinSz and LeftDeckDepth; otherwise it is read reversed, with SinEz and
                        // RightDeckDepth. Example: gaps of 50 and 4000 keep its order. Equal gaps
                        // take the reversed branch.
                        double startDistance = ownStart.ToPlanar().DistanceTo(DiffTool.SbimExtensions.GetStartPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar());
                        double endDistance = ownEnd.ToPlanar().DistanceTo(DiffTool.SbimExtensions.GetEndPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar());
                        DiffCommon.Vector3 otherStart = (startDistance < endDistance) ? DiffTool.SbimExtensions.GetStartPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar() : DiffTool.SbimExtensions.GetEndPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar();
                        DiffCommon.Vector3 otherEnd = (startDistance < endDistance) ? DiffTool.SbimExtensions.GetEndPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar() : DiffTool.SbimExtensions.GetStartPoint(GarroLor.JobData.PolygonArray[connectHaiRec]).ToPlanar();
                        double otherTopLevel = (startDistance < endDistance) ? GarroLor.JobData.PolygonArray[connectHaiRec].SinSz : GarroLor.JobData.PolygonArray[connectHaiRec].SinEz;
                        double otherBottomLevel = (startDistance < endDistance) ? (otherTopLevel - otherLeftDepth) : (otherTopLevel - otherRightDepth);
                        // distance is the smaller of the two end gaps and serves as the base of
                        // the mode 1 tolerance.
                        double distance = (startDistance < endDistance) ? startDistance : endDistance;
                        // The absolute line angle is accepted between 0 and 45 or between 135 and
                        // 180 degrees, near-parallel in either direction; angles strictly between
                        // 45 and 135 skip the level comparison.
                        double angle = Math.Abs(JobFileHelper.GetLineAngle(ownStart, ownEnd, otherStart, otherEnd));
                        if ((0.0 <= angle && angle <= 45.0) || (135.0 <= angle && angle <= 180.0))
                        {
                            if (mode == 1)
                            {
                                // The mode 1 tolerance scales with the gap: a distance of 1200
                                // gives 200, so a level difference of 150 clears the flag and 250
                                // does not. A distance of 0 allows only exact equality.
                                if (Math.Abs(bottomLevel - otherBottomLevel) <= distance / 6.0)
                                {
                                    // side is always 0 or 1, so exactly one of the two flags can
                                    // change.
                                    if (side == 0)
                                    {
                                        startBottom = 0;
                                    }
                                    if (side == 1)
                                    {
                                        endBottom = 0;
                                    }
                                }
                                // The top comparison is independent of the bottom one, and only
                                // the top flags feed GetOciKind's result.
                                if (Math.Abs(topLevel - otherTopLevel) <= distance / 6.0)
                                {
                                    if (side == 0)
                                    {
                                        startTop = 0;
                                    }
                                    if (side == 1)
                                    {
                                        endTop = 0;
                                    }
                                }
                            }
                            if (mode == 2)
                            {
                                // Mode 2 uses the fixed Tolerance instead, whatever the distance
                                // between the ends.
                                if (Math.Abs(bottomLevel - otherBottomLevel) <= BeamParamBuilder.Tolerance)
                                {
                                    if (side == 0)
                                    {
                                        startBottom = 0;
                                    }
                                    if (side == 1)
                                    {
                                        endBottom = 0;
                                    }
                                }
                                if (Math.Abs(topLevel - otherTopLevel) <= BeamParamBuilder.Tolerance)
                                {
                                    if (side == 0)
                                    {
                                        startTop = 0;
                                    }
                                    if (side == 1)
                                    {
                                        endTop = 0;
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
        }
        /// <summary>
        /// Returns DistanceTo between the unflattened points, unlike the ToPlanar plan distances in
        /// ComputeFlags, together with PlanarGeometry.Angle of the same pair.
        /// </summary>
        private static void MeasureDistanceAngle(DiffCommon.Vector3 start, DiffCommon.Vector3 end, out double distance, out double angle)
        {
            distance = start.DistanceTo(end);
            angle = PlanarGeometry.Angle(start, end);
        }
        /// <summary>
        /// Replaces start with the midpoint of points 3 and 4 of the solid nearest the given start,
        /// and end with the midpoint of points 7 and 8 of the solid nearest the given end. The two
        /// choices are made independently, so they may come from different solids.
        /// </summary>
        internal static void SnapEndpointsToSolids(Polygon3DArrayxStructure polygon, ref DiffCommon.Vector3 start, ref DiffCommon.Vector3 end)
        {
            // The inputs are cloned first because start and end are overwritten inside the loop,
            // and every distance must be measured from the original positions, not from the latest
            // pick.
            DiffCommon.Vector3 originalStart = start.Clone();
            DiffCommon.Vector3 originalEnd = end.Clone();
            // Starting at double.MaxValue lets the first solid's candidates win. With SolidNum of
            // 0 or less the loop never runs and both points come back unchanged.
            double minStartDistance = 1.7976931348623157E+308;
            double minEndDistance = 1.7976931348623157E+308;
            int solidNum = polygon.SolidNum;
            // checked makes the loop counter throw OverflowException instead of wrapping.
            checked
            {
                // Solids are indexed from 1 through SolidNum. Strict less-than keeps the earlier
                // solid on ties: two candidates both 10 away leave the lower index chosen.
                for (int i = 1; i <= solidNum; i++)
                {
                    DiffCommon.Vector3 startCandidate = (polygon.Solids[i].Points[3].ToXYZ() + polygon.Solids[i].Points[4].ToXYZ()) / 2.0;
                    double distance = originalStart.DistanceTo(startCandidate);
                    if (distance < minStartDistance)
                    {
                        minStartDistance = distance;
                        start = startCandidate.Clone();
                    }
                    DiffCommon.Vector3 endCandidate = (polygon.Solids[i].Points[7].ToXYZ() + polygon.Solids[i].Points[8].ToXYZ()) / 2.0;
                    distance = originalEnd.DistanceTo(endCandidate);
                    if (distance < minEndDistance)
                    {
                        minEndDistance = distance;
                        end = endCandidate.Clone();
                    }
                }
            }
        }
        /// <summary>
        /// Finds the end points by counting how many solids each section part occupies in
        /// polygon.Solids. Part 1 (CShape) always counts, part 2 (LShape) only for a positive
        /// LeftLengthS, part 3 (RShape) only for a positive RightLengthS, in that order. start and
        /// end are overwritten from the final startSolid and endSolid; their incoming values are
        /// ignored.
        /// </summary>
        internal static void ComputeEndpoints(Polygon3DArrayxStructure polygon, GGGSTAxStructure section, ref DiffCommon.Vector3 start, ref DiffCommon.Vector3 end)
        {
            string kei = "";
            string startKei = "";
            string endKei = "";
            // checked makes the solidCount and index additions throw OverflowException rather than
            // wrap.
            checked
            {
                int solidCount = 0;
                int startSolid = 0;
                int endSolid = 0;
                // The list order fixes the counting order, so the left part's solids are assumed
                // to follow part 1's and the right part's to follow both.
                List<int> parts = new List<int>() { 1 };
                if (section.LeftLengthS > 0.0)
                {
                    parts.Add(2);
                }
                if (section.RightLengthS > 0.0)
                {
                    parts.Add(3);
                }
                foreach (int current in parts)
                {
                    switch (current)
                    {
                        case 1:
                            // Part 1 sets kei, startKei and endKei together, switching all three
                            // to LShape.KEI when CShape.KEI equals cdl.
                            kei = section.CShape.KEI;
                            startKei = section.CShape.KEI;
                            endKei = section.CShape.KEI;
                            if (kei == StringTable.cdl())
                            {
                                kei = section.LShape.KEI;
                                startKei = section.LShape.KEI;
                                endKei = section.LShape.KEI;
                            }
                            // A part's chosen solid is solidCount + 2, the second solid after
                            // those of earlier parts, unless its kei is э, in which case it is
                            // solidCount + 1.
                            startSolid = ((kei != StringTable.э()) ? (solidCount + 2) : (solidCount + 1));
                            endSolid = ((kei != StringTable.э()) ? (solidCount + 2) : (solidCount + 1));
                            break;
                        case 2:
                            // Part 2 changes only the start side, overriding part 1's start solid;
                            // endKei and endSolid stay as part 1 left them.
                            kei = section.LShape.KEI;
                            startKei = section.LShape.KEI;
                            startSolid = ((kei != StringTable.э()) ? (solidCount + 2) : (solidCount + 1));
                            break;
                        case 3:
                            // Part 3 likewise changes only the end side, overriding part 1's end
                            // solid.
                            kei = section.RShape.KEI;
                            endKei = section.RShape.KEI;
                            endSolid = ((kei != StringTable.э()) ? (solidCount + 2) : (solidCount + 1));
                            break;
                    }
                    // solidCount grows by the solids this part's kei occupies: 3 for the five kei
                    // listed, 4 for п, 1 for э, 0 otherwise. Example: part 1 with a 3-solid kei
                    // sets startSolid and endSolid to 2 and solidCount to 3; part 2 with п sets
                    // startSolid to 5 and solidCount to 7; with no part 3, end stays on solid 2.
                    if (kei == StringTable.џ() || kei == StringTable.ҳ() || kei == StringTable.Ҳ() || kei == StringTable.Ұ() || kei == StringTable.о())
                    {
                        solidCount += 3;
                    }
                    else if (kei == StringTable.п())
                    {
                        solidCount += 4;
                    }
                    else if (kei == StringTable.э())
                    {
                        solidCount++;
                    }
                }
                // For a kei other than э, start is the midpoint of points 3 and 4 and end the
                // midpoint of points 7 and 8, as in SnapEndpointsToSolids. For э, start is point 1
                // and end point 2, each shifted along Z by that solid's PointFlag: point 1 at (0,
                // 0, 2800) with PointFlag 200 gives (0, 0, 3000).
                start = ((startKei != StringTable.э()) ? ((polygon.Solids[startSolid].Points[3].ToXYZ() + polygon.Solids[startSolid].Points[4].ToXYZ()) / 2.0) : (polygon.Solids[startSolid].Points[1].ToXYZ() + (polygon.Solids[startSolid].PointFlag * new DiffCommon.Vector3(0.0, 0.0, 1.0))));
                end = ((endKei != StringTable.э()) ? ((polygon.Solids[endSolid].Points[7].ToXYZ() + polygon.Solids[endSolid].Points[8].ToXYZ()) / 2.0) : (polygon.Solids[endSolid].Points[2].ToXYZ() + (polygon.Solids[endSolid].PointFlag * new DiffCommon.Vector3(0.0, 0.0, 1.0))));
            }
        }
    }
}
