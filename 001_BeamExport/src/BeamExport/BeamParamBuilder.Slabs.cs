/*
 * Converts one slab into two parameter lists that can be compared entry by entry.
 * AddSlabParameters reads thickness, plan outline, level, concrete grade and rebar groups from the
 * file-format slab records and their polygon solids, and appends them to a DiffMember.
 * BuildSlabProperties lists the same parameter names for a DiffTool.DataSlab. Before building the
 * geometry entries, the code decides whether the slab top is sloped and whether the outline comes
 * from the solids or from end positions plus corner offsets. Floor name and floor offset come from
 * the shared DiffBuilder.CurrentGrid, and ParseDigitChars turns rebar text fields into integers.
 */
using DiffCommon;
using DiffTool;
using GarroLor;
using static GarroLor.FileFormat;
using System;
using System.Collections.Generic;
using System.Linq;
using static BeamExport.StringTable;
namespace BeamExport
{
    
    internal partial class BeamParamBuilder
    {
        
        /// <summary>
        /// Appends the slab's entries to member.ParameterList in a fixed order and returns true.
        /// Several inputs must be sized to match. member.Ends needs at least slabShape.Corner
        /// entries. slabShape.Point is read at indices 1 through Corner. polygons.Solids is read at
        /// 1 through SolidNum-2. CurrentGrid.Floors is read at the lowest end floor minus one. An
        /// index out of range throws rather than returning false, and the shown code never returns
        /// false.
        /// </summary>
        internal static bool AddSlabParameters(GarroLor.FileFormat.Polygon3DArrayxStructure polygons, GarroLor.FileFormat.SLBTHAIxStructure slabShape, GarroLor.FileFormat.SSSSTAxStructure slab, ref DiffBuilder.DiffMember member)
        {
            GarroLor.FileFormat.SSSSTAxStructure slabData = slab;
            double thickness = slabData.ATU;
            double haunchThickness = slabData.HN1ATU;
            // The thickness used is the larger of ATU and the magnitude of HN1ATU. For example,
            // ATU 150 with HN1ATU -200 gives 200, while ATU 150 with HN1ATU 100 keeps 150.
            if (Math.Abs(haunchThickness) > thickness)
            {
                thickness = Math.Abs(haunchThickness);
            }
            // A slab thinner than the class Tolerance returns true at once, so it gets no entries
            // at all, not even the identity ones.
            if (thickness < Tolerance)
            {
                return true;
            }
            // The origin placeholder at index 0 makes the list 1-based, so corners[i] holds corner
            // number i. Later loops start at 1 for this reason.
            List<Vector3> corners = new List<Vector3>(){new Vector3(0.0, 0.0, 0.0)};
            for (int corner = 1; corner <= slabShape.Corner; corner++)
            {
                // Corner i is the position of end i-1 plus the offset of shape point i. Ends is
                // 0-based, while Point and corners are 1-based.
                corners.Add(member.Ends[corner - 1].Position + slabShape.Point[corner].Offset.Pos());
            }
            bool isSloped = false;
            double topLevel = 0.0;
            // Each solid's points form two halves, and the upper half runs from half+1 to
            // PointNum. A solid counts as sloped if any upper-half z differs from the first
            // upper-half z by more than Tolerance. The first such solid ends the search.
            for (int solid = 1; solid <= polygons.SolidNum - 2; solid++)
            {
                // Example: with PointNum 8, half is 4, so point 5 sets the reference level and
                // points 6, 7 and 8 are compared against it.
                int half = polygons.Solids[solid].PointNum / 2;
                // topLevel is overwritten for each solid visited, so it ends up holding the first
                // upper z of the last solid examined, or of the sloped one. If SolidNum is below
                // 3, no solid is visited and topLevel stays 0.
                topLevel = polygons.Solids[solid].Points[half + 1].z;
                for (int point = half + 2; point <= polygons.Solids[solid].PointNum; point++)
                {
                    if (Math.Abs(topLevel - polygons.Solids[solid].Points[point].z) > Tolerance)
                    {
                        isSloped = true;
                        break;
                    }
                }
                if (isSloped)
                {
                    break;
                }
            }
            bool useSolidOutline = false;
            // If any two corners lie within 1.0 of each other in both X and Y, the outline is
            // taken from the solids rather than from the corners. Only the first such pair
            // matters.
            for (int corner = 1; corner <= slabShape.Corner; corner++)
            {
                int id = 0;
                for (int other = 1; other <= slabShape.Corner; other++)
                {
                    // Z is ignored, and the test works per axis rather than by distance. Corners
                    // at (0,0) and (0.9,0.9) count as coincident, but (0,0) and (1.0,0) do not.
                    if ((other != corner) && ((Math.Abs(corners[corner].X - corners[other].X) < 1.0) && (Math.Abs(corners[corner].Y - corners[other].Y) < 1.0)))
                    {
                        id++;
                        break;
                    }
                }
                if (id > 0)
                {
                    useSolidOutline = true;
                    break;
                }
            }
            // Slabs with four or fewer corners always use the solid outline, whatever the
            // coincidence test found.
            if (slabShape.Corner <= 4)
            {
                useSolidOutline = true;
            }
            if (!useSolidOutline)
            {
                // Otherwise each corner is moved onto the nearest lower-half solid point by plan
                // distance. X, Y and Z are all replaced, so each corner also takes that point's z.
                for (int corner = 1; corner <= slabShape.Corner; corner++)
                {
                    // The large starting distance lets any real point win the comparison. If no
                    // solid is visited, the corner ends up at (0, 0, 0).
                    double nearestDistance = 9.9999999999999E+13;
                    double nearestX = 0.0;
                    double nearestY = 0.0;
                    double nearestZ = 0.0;
                    for (int solid = 1; solid <= polygons.SolidNum - 2; solid++)
                    {
                        // Only points 1 through PointNum/2 are candidates, which matches the half
                        // the outline branch reads.
                        for (int half = polygons.Solids[solid].PointNum / 2, point = 1; point <= half; point++)
                        {
                            double dx = polygons.Solids[solid].Points[point].x - corners[corner].X;
                            double dy = polygons.Solids[solid].Points[point].y - corners[corner].Y;
                            double distance = Math.Sqrt((dx * dx) + (dy * dy));
                            // The comparison is strict, so when two points are equally near, the
                            // first one found in solid and point order is kept.
                            if (distance < nearestDistance)
                            {
                                nearestDistance = distance;
                                nearestX = polygons.Solids[solid].Points[point].x;
                                nearestY = polygons.Solids[solid].Points[point].y;
                                nearestZ = polygons.Solids[solid].Points[point].z;
                            }
                        }
                    }
                    corners[corner].X = nearestX;
                    corners[corner].Y = nearestY;
                    corners[corner].Z = nearestZ;
                }
            }
            DiffCommon.EnumParamType paramType = DiffCommon.EnumParamType.部材の符号;
            // The slab's floor is the lowest floor index among its ends. It is used 1-based, so
            // CurrentGrid.Floors[floorIndex - 1] must exist. An empty Ends list makes Min throw.
            int floorIndex = member.Ends.Min((DiffBuilder.MemberEnd e) => e.AxisIndices.Item3);
            // These three identity entries come first on every path that gets past the thickness
            // check. They are a label built by BuildLabel from Fugo and the floor index, the raw
            // Fugo, and the floor's Item1 value.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.LoadText_18506_6(), BuildLabel(slab.Fugo, floorIndex, false, DiffTool.EnumOCI.no), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.Ί(), slab.Fugo, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.Ό(), DiffBuilder.CurrentGrid.Floors[floorIndex - 1].Item1, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // The flat branch adds its entries in this order: outline, shape text bwt, thickness,
            // then level.
            if (!isSloped)
            {
                List<Vector3> @add = new List<Vector3>();
                if (useSolidOutline)
                {
                    List<Vector3> solidPoints = new List<Vector3>();
                    for (int solid = 1; solid <= polygons.SolidNum - 2; solid++)
                    {
                        // The list is replaced on every pass, so only the last visited solid,
                        // index SolidNum-2, supplies the outline. If no solid is visited, the
                        // outline is empty.
                        solidPoints = new List<Vector3>();
                        for (int point = 1; point <= polygons.Solids[solid].PointNum / 2; point++)
                        {
                            // Each lower-half point goes through ToXYZ and ToPlanar and is wrapped
                            // in a new Vector3.
                            solidPoints.Add(new Vector3(polygons.Solids[solid].Points[point].ToXYZ().ToPlanar()));
                        }
                    }
                    @add = solidPoints;
                }
                else
                {
                    // The corners go through Remove0 and are copied into a new list by the
                    // identity Select. The outline therefore does not share the list object with
                    // corners.
                    @add = corners.Remove0().Select((Vector3 c) => c).ToList<Vector3>();
                }
                paramType = DiffCommon.EnumParamType.部材のXY座標;
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwr(), @add, DiffCommon.EnumIfcKind.xyzKind, paramType, DiffTool.EnumKind.no, false, false, true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bws(), StringTable.bwt(), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramType = DiffCommon.EnumParamType.断面寸法;
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwu(), thickness, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramType = DiffCommon.EnumParamType.部材のレベル;
                // The level is measured from the floor's Item2 value. For example, topLevel 3500
                // with Item2 3000 gives 500.
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwv(), topLevel - DiffBuilder.CurrentGrid.Floors[floorIndex - 1].Item2, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            }
            else
            {
                // The sloped branch adds one entry more than the flat one, the slope angle. Its
                // order is outline, shape text byk, slope, level, then thickness.
                List<Vector3> outline = new List<Vector3>();
                if (useSolidOutline)
                {
                    List<Vector3> solidPoints = new List<Vector3>();
                    for (int solid = 1; solid <= polygons.SolidNum - 2; solid++)
                    {
                        solidPoints = new List<Vector3>();
                        for (int point = 1; point <= polygons.Solids[solid].PointNum / 2; point++)
                        {
                            solidPoints.Add(new Vector3(polygons.Solids[solid].Points[point].ToXYZ().ToPlanar()));
                        }
                    }
                    outline = solidPoints;
                }
                else
                {
                    outline = corners.Remove0().Select((Vector3 c) => c).ToList<Vector3>();
                }
                paramType = DiffCommon.EnumParamType.部材のXY座標;
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwr(), outline, DiffCommon.EnumIfcKind.xyzKind, paramType, DiffTool.EnumKind.no, false, false, true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bws(), StringTable.byk(), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
                // The plane normal is the normalized cross product of the two edges from
                // outline[0] to outline[1] and outline[2]. An outline with fewer than three points
                // makes the List indexer throw ArgumentOutOfRangeException.
                Vector3 normal = (outline[1] - outline[0]).Normalized().Cross((outline[2] - outline[0]).Normalized()).Normalized();
                normal.ToPlanar();
                Vector3 vertical = new Vector3(0.0, 0.0, normal.Z);
                // The slope is the angle between the normal and its own vertical component. For
                // example, a normal of (0.6, 0, 0.8) gives a vertical of (0, 0, 0.8) and an angle
                // whose cosine is 0.8.
                double slope = vertical.AngleTo(normal);
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byl(), slope, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramType = DiffCommon.EnumParamType.部材のレベル;
                // The slope is used as radians by Math.Cos. With a cosine of 0.8 and thickness
                // 200, slopedThickness is 250, which is the vertical depth of a slab of that
                // thickness on that incline.
                double slopedThickness = thickness / Math.Cos(slope);
                // The level here is the top level minus the floor's Item2 value, minus the
                // vertical depth, unlike the flat branch. The thickness entry below still carries
                // the unscaled thickness.
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwv(), topLevel - DiffBuilder.CurrentGrid.Floors[floorIndex - 1].Item2 - slopedThickness, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramType = DiffCommon.EnumParamType.断面寸法;
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwu(), thickness, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            }
            paramType = DiffCommon.EnumParamType.部材のコンクリート強度;
            // The concrete grade is looked up by floor index through GetMateFC with the fixed
            // argument 18.
            string concreteGrade = GarroLor.JobData.GetMateFC(floorIndex, 18);
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bww(), concreteGrade, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.断面寸法;
            // The (int) casts truncate toward zero, so 12.7 becomes 12 and -12.7 becomes -12.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwx(), (int)slabData.LowerLength, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwy(), (int)slabData.HN1LNG, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.配筋情報;
            // After HeadType come six rebar groups, each added as three entries: KEI1 and KEI2
            // parsed to int by ParseDigitChars, and PIT as a double.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwz(), slabData.HeadType, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxa(), ParseDigitChars(slabData.MEUTEK.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxb(), ParseDigitChars(slabData.MEUTEK.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxc(), slab.MEUTEK.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxd(), ParseDigitChars(slabData.MEDTEK.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxe(), ParseDigitChars(slabData.MEDTEK.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxf(), slab.MEDTEK.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxg(), ParseDigitChars(slabData.MCUTEK.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxh(), ParseDigitChars(slabData.MCUTEK.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxi(), slab.MCUTEK.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxj(), ParseDigitChars(slabData.CenterLowerPlate.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxk(), ParseDigitChars(slabData.CenterLowerPlate.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxl(), slab.CenterLowerPlate.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxm(), ParseDigitChars(slabData.MAXUTEK.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxn(), ParseDigitChars(slabData.MAXUTEK.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxo(), slab.MAXUTEK.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxp(), ParseDigitChars(slabData.MaxLowerPlate.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxq(), ParseDigitChars(slabData.MaxLowerPlate.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxr(), slab.MaxLowerPlate.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            // When HOKO equals bym() or ұ(), the six groups chosen here are the same M-prefixed
            // and center or max lower groups added above, so their values repeat. Otherwise the
            // S-prefixed and side groups are used. All six selections use this same test.
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN topEnd = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.MEUTEK : slabData.SEUTEK;
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN bottomEnd = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.MEDTEK : slabData.SEDTEK;
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN topCenter = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.MCUTEK : slabData.SCUTEK;
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN bottomCenter = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.CenterLowerPlate : slabData.SideCenterLowerPlate;
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN topMax = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.MAXUTEK : slabData.SAYUTEK;
            GarroLor.FileFormat.SSSSTAxStructure.SSSSTAxTEKIN bottomMax = (slab.HOKO == bym()) || (slab.HOKO == ұ()) ? slabData.MaxLowerPlate : slabData.SideAuxLowerPlate;
            // These 18 entries still carry the rebar parameter type, since paramType is not
            // changed after the bxr entry.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxs(), ParseDigitChars(topEnd.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxt(), ParseDigitChars(topEnd.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxu(), topEnd.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxv(), ParseDigitChars(bottomEnd.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxw(), ParseDigitChars(bottomEnd.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxx(), bottomEnd.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxy(), ParseDigitChars(topCenter.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bxz(), ParseDigitChars(topCenter.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bya(), topCenter.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byb(), ParseDigitChars(bottomCenter.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byc(), ParseDigitChars(bottomCenter.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byd(), bottomCenter.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bye(), ParseDigitChars(topMax.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byf(), ParseDigitChars(topMax.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byg(), topMax.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byh(), ParseDigitChars(bottomMax.KEI1), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byi(), ParseDigitChars(bottomMax.KEI2), DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.byj(), bottomMax.PIT, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.部材その他;
            // The closing three entries set the sixth constructor flag to true, as the identity
            // entries do. They are two fixed table texts and the member's Guid.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bwn(), StringTable.LoadText_140_4(), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.Ή(), StringTable.LoadText_14774_2(), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry(StringTable.bsw(), member.Guid, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // Every path that reaches this line has added exactly the same identity, grade, rebar
            // and closing entries. Only the geometry block differs between the flat and sloped
            // branches.
            return true;
        }
        /// <summary>
        /// This builds the counterpart list for a DataSlab, with the same names, kinds and
        /// parameter types in the same order as AddSlabParameters. The two sides are meant to
        /// line up entry by entry, so adding or reordering an entry must be done in both methods.
        /// </summary>
        internal static List<BeamParamBuilder.ParamEntry> BuildSlabProperties(DiffTool.DataSlab slab)
        {
            List<BeamParamBuilder.ParamEntry> list = new List<BeamParamBuilder.ParamEntry>();
            // The identity values come straight from the DataSlab fields TypeName, ID and
            // FloorName, not from a label builder or grid lookup.
            DiffCommon.EnumParamType paramType = DiffCommon.EnumParamType.部材の符号;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.LoadText_18506_6(), slab.TypeName, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ί(), slab.ID, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ό(), slab.FloorName, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            paramType = DiffCommon.EnumParamType.部材のXY座標;
            // Each slab point is taken in plan, giving the same xyzKind outline form as the other
            // side.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwr(), slab.Positions.Select(new Func<SlabPoint, Vector3>(BeamParamBuilder.DelegateCache.Instance.PlanarSlabPoint)).ToList<Vector3>(), DiffCommon.EnumIfcKind.xyzKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bws(), StringTable.bwt(), DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.断面寸法;
            // The thickness-then-level order and the lack of a slope entry follow the flat branch
            // of AddSlabParameters.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwu(), slab.Thickness, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.部材のレベル;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwv(), slab.Level, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.部材のコンクリート強度;
            // From here on, every entry carries the whole slab.IFCProperties object as its value.
            // The entries are told apart only by name, kind and parameter type.
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bww(), slab.IFCProperties, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.断面寸法;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwx(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwy(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.配筋情報;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwz(), slab.IFCProperties, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxa(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxb(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxc(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxd(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxe(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxf(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxg(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxh(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxi(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxj(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxk(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxl(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxm(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxn(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxo(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxp(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxq(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxr(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxs(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxt(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxu(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxv(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxw(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxx(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxy(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bxz(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bya(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byb(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byc(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byd(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bye(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byf(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byg(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byh(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byi(), slab.IFCProperties, DiffCommon.EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.byj(), slab.IFCProperties, DiffCommon.EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            paramType = DiffCommon.EnumParamType.部材その他;
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bwn(), slab.IFCProperties, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.Ή(), slab.IFCProperties, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            list.Add(new BeamParamBuilder.ParamEntry(StringTable.bsw(), slab.IFCProperties, DiffCommon.EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            return list;
        }
        /// <summary>
        /// Keeps each single character of text that equals one of ten strings from the string
        /// table, and parses the kept characters with int.TryParse. All other characters are
        /// dropped.
        /// </summary>
        internal static int ParseDigitChars(string text)
        {
            string digits = "";
            // A null text throws NullReferenceException here. An empty text skips the loop and
            // returns 0.
            for (int index = 0; index < text.Length; index++)
            {
                string ch = text.Substring(index, 1);
                // Each one-character substring is compared with ordinal string equality against
                // the ten table strings. A character matching none of them is discarded without
                // affecting its neighbours.
                if (ch == Һ() || ch == ұ() || ch == һ() || ch == Ә() || ch == ә() || ch == Ө() || ch == ө() || ch == LoadText_784_2() || ch == LoadText_802_2() || ch == LoadText_1560_2())
                {
                    digits += ch;
                }
            }
            // The TryParse result is ignored. When nothing was kept, or the kept string is not a
            // valid int or overflows it, value is left at 0 and 0 is returned.
            int.TryParse(digits, out int value);
            return value;
        }
    }
}
