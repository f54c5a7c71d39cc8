/*
 * Builds wall parameters from one polygon and its section record, appending ParamEntry items to
 * member.ParameterList: symbol and floor, plan coordinates and height, rebar data, then fixed
 * trailing fields. AddWallParameters returns false, adding nothing, when UpperLength is below
 * Tolerance, when the member lacks exactly four ends, or when the wall has no length in plan.
 * Otherwise it reads solid 1 of the polygon and reorders its corner points, first by fixed swaps
 * and then by the plan angle. It chooses the wall's start and end from midpoints of point pairs,
 * comparing each pair's distance to an averaged center. Rebar entries draw on different section
 * fields depending on whether the member is 壁 and on HeadType; geometry is divided by 1000 while
 * it is worked out and multiplied back by 1000 when written.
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
        //その他部材

        internal static bool AddWallParameters(WWWSTAxStructure section, Polygon3DArrayxStructure polygon, ref DiffBuilder.DiffMember member, int polyIndex)
        {

            // The two end points serve only the plan-length guard and the plan angle below; the
            // written coordinates come from the solid's own points instead.
            var startPoint = polygon.GetStartPoint();
            var endPoint = polygon.GetEndPoint();
            // A value of section.UpperLength below Tolerance rejects the wall outright, and nothing is added to
            // member.
            if (section.UpperLength < Tolerance) return false;
            // The lowest third axis index over all ends, including zero or negative ones, is used
            // only for the level offset near the end. It differs from floorIndex below, which
            // ignores indices that are not positive.
            var baseFloor = member.Ends.Min(e => e.AxisIndices.Item3);
            // Only members with exactly four end entries are treated as walls. Any other count
            // returns false with member left unchanged.
            if (member.Ends.Count != 4) return false;
            // Walls whose start and end coincide in plan, within Tolerance, are rejected here, so
            // the angle below is always taken between two distinct plan points.
            if (startPoint.ToPlanar().DistanceTo(endPoint.ToPlanar()) <= Tolerance) return false;
            // The break at n == 2 means only solid index 1 is ever processed. With SolidNum 3, n =
            // 1 runs and n = 2 stops the loop. With SolidNum 1 or less the body never runs, and
            // the method still returns true with no parameters added.
            for (int n = 1; n <= polygon.SolidNum - 1; n++)
            {
                if (n == 2) break;
                // A solid with no points, or one flagged PointNot, is skipped. In that case the
                // loop ends without output and the method returns true.
                if (polygon.Solids[n].PointNum != 0 && !polygon.Solids[n].PointNot)
                {
                    // Top and bottom heights come from the points left after Remove0, still in
                    // unscaled units. They give the wall height and base level and are divided by
                    // 1000 only where they are mixed with scaled positions.
                    var topZ = polygon.Solids[n].Points.Remove0().Max(o => o.z);
                    var bottomZ = polygon.Solids[n].Points.Remove0().Min(o => o.z);
                    // Null points become origin vectors, so every index keeps its slot. The code
                    // reads indices 0 to 11, so the list must hold at least twelve entries. Each
                    // element is a new Vector3, so the ref swaps below change only this local list
                    // and not the polygon's points.
                    var points = polygon.Solids[n].Points.Select(o => o != null ? new Vector3(o.x, o.y, o.z) : new Vector3(0d, 0d, 0d)).ToList();
                    // The direction is folded so a wall and its reverse give the same band. For
                    // example, 250 becomes 70 and 300 becomes 120; both fall in the 45 to 135 band
                    // checked below.
                    var angle = PlanarGeometry.Angle(startPoint, endPoint);
                    if (angle > 180) angle -= 180;
                    // Slots 2 and 5, and slots 3 and 8, are always exchanged coordinate by
                    // coordinate through ref swaps. This must happen before the angle-dependent
                    // swaps and the pair midpoints below, which index the points in their swapped
                    // order.
                    AppUtilities.SwapValues(ref points[2].X, ref points[5].X);
                    AppUtilities.SwapValues(ref points[2].Y, ref points[5].Y);
                    AppUtilities.SwapValues(ref points[2].Z, ref points[5].Z);
                    AppUtilities.SwapValues(ref points[3].X, ref points[8].X);
                    AppUtilities.SwapValues(ref points[3].Y, ref points[8].Y);
                    AppUtilities.SwapValues(ref points[3].Z, ref points[8].Z);
                    //壁端部
                    if (45 < angle && angle < 135)
                    {
                        // This runs only for angles strictly between 45 and 135. At 90 every pair
                        // (1,2), (3,4), (5,6), (7,8) is exchanged; at exactly 45 or 135 nothing
                        // changes. The center averages below mix slots from both members of some
                        // pairs, so the swap still affects them.
                        AppUtilities.SwapValues(ref points[1].X, ref points[2].X);
                        AppUtilities.SwapValues(ref points[1].Y, ref points[2].Y);
                        AppUtilities.SwapValues(ref points[1].Z, ref points[2].Z);
                        AppUtilities.SwapValues(ref points[3].X, ref points[4].X);
                        AppUtilities.SwapValues(ref points[3].Y, ref points[4].Y);
                        AppUtilities.SwapValues(ref points[3].Z, ref points[4].Z);
                        AppUtilities.SwapValues(ref points[5].X, ref points[6].X);
                        AppUtilities.SwapValues(ref points[5].Y, ref points[6].Y);
                        AppUtilities.SwapValues(ref points[5].Z, ref points[6].Z);
                        AppUtilities.SwapValues(ref points[7].X, ref points[8].X);
                        AppUtilities.SwapValues(ref points[7].Y, ref points[8].Y);
                        AppUtilities.SwapValues(ref points[7].Z, ref points[8].Z);
                    }

                    // The first center takes X from the average of slots 2 to 7 and Y from the
                    // average of slots 0, 1 and 8 to 11, with Z set to 0. It is then divided by
                    // 1000 to match the scaled midpoints it is compared with.
                    var center = new Vector3(
                                     points.Where((o, index) => index >= 2 && index <= 7).Average(o => o.X),
                                     points.Where((o, index) => (index >= 0 && index <= 1) || (index >= 8 && index <= 11)).Average(o => o.Y),
                                     0d
                                     ) / 1000.0d;
                    // Each candidate start is the midpoint of a point pair, scaled by 1/1000. The
                    // center's Z is 0 while the midpoints keep their height, so the Z values also
                    // enter these distances.
                    var startDistance1 = ((points[1] + points[2]) / 2.0d / 1000.0d).DistanceTo(center);
                    var startDistance2 = ((points[3] + points[4]) / 2.0d / 1000.0d).DistanceTo(center);
                    // The default start is the plan midpoint of slots 1 and 2, lifted to bottomZ
                    // and scaled by 1/1000.
                    var startPosition = (((points[1] + points[2]) / 2.0d).ToPlanar() + bottomZ * new Vector3(0, 0, 1)) / 1000.0d;

                    // The center is recomputed for the end side with different slots: X averages
                    // slots 0 to 5 and Y averages slots 6 to 11. The start distances above already
                    // used the first center, so overwriting it here is harmless.
                    center = new Vector3(
                                 points.Where((o, index) => index >= 0 && index <= 5).Average(o => o.X),
                                 points.Where((o, index) => index >= 6 && index <= 11).Average(o => o.Y),
                                 0d
                                 ) / 1000.0d;
                    var endDistance1 = ((points[5] + points[6]) / 2.0d / 1000.0d).DistanceTo(center);
                    var endDistance2 = ((points[7] + points[8]) / 2.0d / 1000.0d).DistanceTo(center);
                    var endPosition = (((points[5] + points[6]) / 2.0d).ToPlanar() + bottomZ * new Vector3(0, 0, 1)) / 1000.0d;

                    // Example: start distances 1.2 and 1.5 with end distances 2.0 and 1.8 take the
                    // second branch, which replaces only the start's Y with the Y of the slot 3
                    // and 4 midpoint. When the pair 1 distances are larger on both sides, or a
                    // distance ties, no branch runs and the pair 1 and pair 5 midpoints stay.
                    if (startDistance2 > startDistance1 && endDistance2 > endDistance1)
                    {
                        // Both ends move to the second pairs here. Their Z becomes 0, which has no
                        // effect because later code reads only X, Y or ToPlanar.
                        startPosition = ((points[3] + points[4]) / 2.0d).ToPlanar() / 1000.0d;
                        endPosition = ((points[7] + points[8]) / 2.0d).ToPlanar() / 1000.0d;
                    }
                    else if (startDistance2 > startDistance1 && endDistance2 < endDistance1)
                    {
                        // Only the start's Y changes; its X stays at the slot 1 and 2 midpoint.
                        startPosition.Y = (points[3].Y + points[4].Y) / 2.0d / 1000.0d;
                    }
                    else if (startDistance2 < startDistance1 && endDistance2 > endDistance1)
                    {
                        // Only the end's X changes; its Y stays at the slot 5 and 6 midpoint.
                        endPosition.X = (points[7].X + points[8].X) / 2.0d / 1000.0d;
                    }
                    // The first group of entries carries the member symbol and floor.
                    EnumParamType paramType = EnumParamType.部材の符号;
                    // Only ends with a positive third axis index count here. If none is positive,
                    // LINQ Min throws on the empty sequence. The index is 1-based into Floors, so
                    // floorIndex 3 reads Floors[2].
                    var floorIndex = member.Ends.Where(o => o.AxisIndices.Item3 > 0).Min(o => o.AxisIndices.Item3);
                    // The combined label is built by BuildLabel from the section's Fugo and the
                    // floor index. The next entry carries the raw Fugo.
                    member.ParameterList.Add(new ParamEntry(StringTable.LoadText_18506_6(), BuildLabel(section.Fugo, floorIndex, false, EnumOCI.no), EnumIfcKind.stringKind, paramType, EnumKind.no, false, false, true));
                    member.ParameterList.Add(new ParamEntry(StringTable.MarkLabel(), section.Fugo, EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));
                    // Item1 of the floor entry is written as the floor value.
                    member.ParameterList.Add(new ParamEntry(StringTable.FloorLabel(), DiffBuilder.CurrentGrid.Floors[floorIndex - 1].Item1, EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));
                    paramType = EnumParamType.部材のXY座標;
                    // The height is the unscaled difference between the highest and lowest solid
                    // points.
                    var height = topZ - bottomZ;
                    // The four corners trace the wall face: start bottom, end bottom, end top,
                    // start top. They are then multiplied back by 1000. Example: start (1,2), end
                    // (4,2), bottomZ 0, topZ 3000 gives (1000,2000,0), (4000,2000,0),
                    // (4000,2000,3000), (1000,2000,3000).
                    var corners = new List<Vector3>() { startPosition.ToPlanar() + bottomZ / 1000.0 * Vector3.BasisZ, endPosition.ToPlanar() + bottomZ / 1000.0 * Vector3.BasisZ, endPosition.ToPlanar() + topZ / 1000.0 * Vector3.BasisZ, startPosition.ToPlanar() + topZ / 1000.0 * Vector3.BasisZ }.Select(o => 1000.0d * o).ToList();
                    member.ParameterList.Add(new ParamEntry(StringTable.CoordinatesLabel(), corners, EnumIfcKind.xyzKind, paramType, EnumKind.no, false, false, true));
                    // The start and end coordinates are multiplied by 1000, undoing the scaling
                    // applied during the geometry work.
                    member.ParameterList.Add(new ParamEntry(StringTable.StartXLabel(), startPosition.X * 1000.0d, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));
                    member.ParameterList.Add(new ParamEntry(StringTable.StartYLabel(), startPosition.Y * 1000.0d, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));
                    member.ParameterList.Add(new ParamEntry(StringTable.EndXLabel(), endPosition.X * 1000.0d, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));
                    member.ParameterList.Add(new ParamEntry(StringTable.EndYLabel(), endPosition.Y * 1000.0d, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));
                    member.ParameterList.Add(new ParamEntry(StringTable.HeightLabel(), height, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));
                    // The level offset is the bottom height minus Item2 of the floor at baseFloor.
                    // Example: bottomZ 3500 against an Item2 of 3000 gives 500.
                    member.ParameterList.Add(new ParamEntry(StringTable.LevelOffsetLabel(), bottomZ - DiffBuilder.CurrentGrid.Floors[baseFloor - 1].Item2, EnumIfcKind.doubleKind, paramType, EnumKind.no, true, false, false));

                    // 重複チェック
                    var minDistance = 5.0d / 1000.0;
                    // 5/1000 in scaled units equals 5 unscaled units. If the chosen start and end
                    // are closer than that in plan, the loop exits and the method returns true.
                    // The symbol and coordinate entries already added stay in the list, but no
                    // rebar or trailing entries follow.
                    if (startPosition.ToPlanar().DistanceTo(endPosition.ToPlanar()) < minDistance) break;
                    paramType = EnumParamType.部材のレベル;

                    /*--追加項目------------------------------------------------------------------------------------------------*/
                    paramType = EnumParamType.部材のコンクリート強度;
                    paramType = EnumParamType.配筋情報;
                    // HeadType is written as the rebar type for every member before the branches
                    // split.
                    member.ParameterList.Add(new ParamEntry(StringTable.RebarTypeLabel(), section.HeadType, EnumIfcKind.stringKind, paramType, EnumKind.no, false, false, true));

                    // Members of kind 壁 take their rebar from the TOTEK, BottomOuterPlate, TITEK,
                    // BottomInnerPlate and Open fields. All other members take it from the
                    // numbered T?OTEK, Y?OTEK, T?ITEK and Y?ITEK fields.
                    if (member.Buzai == EnumBuzai.壁)
                    {

                        // When HeadType equals the direct-input text, the kind is written as an
                        // empty string. Each of the four groups (main, left, top, right) then
                        // reads one field set for all three rebar types: TOTEK, BottomOuterPlate,
                        // TITEK and BottomInnerPlate. So types 1, 2 and 3 in a group carry
                        // identical values.
                        if (section.HeadType == StringTable.DirectInputType())
                        {
                            // 種類
                            member.ParameterList.Add(new ParamEntry(StringTable.KindLabel(), "", EnumIfcKind.stringKind, paramType, EnumKind.no, false, false, true));

                            // 第１種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar1VerticalLabel(), ParseDigitChars(section.TOTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar1HorizontalLabel(), ParseDigitChars(section.TOTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第１種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar1PitchLabel(), section.TOTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 第２種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar2VerticalLabel(), ParseDigitChars(section.TOTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第２種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar2HorizontalLabel(), ParseDigitChars(section.TOTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第２種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar2PitchLabel(), section.TOTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 第３種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar3VerticalLabel(), ParseDigitChars(section.TOTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第３種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar3HorizontalLabel(), ParseDigitChars(section.TOTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 第３種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.Rebar3PitchLabel(), section.TOTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 左の柱第１種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1VerticalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1HorizontalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第１種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1PitchLabel(), section.BottomOuterPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 左の柱第２種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2VerticalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第２種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2HorizontalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第２種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2PitchLabel(), section.BottomOuterPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 左の柱第３種鉄筋太さ(縦)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3VerticalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第３種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3HorizontalLabel(), ParseDigitChars(section.BottomOuterPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 左の柱第３種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3PitchLabel(), section.BottomOuterPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1VerticalLabel(), ParseDigitChars(section.TITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1HorizontalLabel(), ParseDigitChars(section.TITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第１種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1PitchLabel(), section.TITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2VerticalLabel(), ParseDigitChars(section.TITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2HorizontalLabel(), ParseDigitChars(section.TITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第２種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2PitchLabel(), section.TITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3VerticalLabel(), ParseDigitChars(section.TITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3HorizontalLabel(), ParseDigitChars(section.TITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 上の柱第３種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3PitchLabel(), section.TITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 右の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1VerticalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第１種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1HorizontalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第１種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1PitchLabel(), section.BottomInnerPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 右の柱第２種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2VerticalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第２種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2HorizontalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第２種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2PitchLabel(), section.BottomInnerPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                            // 右の柱第３種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3VerticalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第３種鉄筋太さ(横)
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3HorizontalLabel(), ParseDigitChars(section.BottomInnerPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));
                            // 右の柱第３種鉄筋間隔
                            member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3PitchLabel(), section.BottomInnerPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));

                        }
                        else // 各柱が鉄筋基準記号での入力値
                        {
                            // 準耐の場所
                            member.ParameterList.Add(new ParamEntry(StringTable.JuntaiLocationLabel(), (int)section.LowerLength, EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));

                            // 配筋記号
                            member.ParameterList.Add(new ParamEntry(StringTable.BarMarkLabel(), section.Position, EnumIfcKind.stringKind, paramType, EnumKind.no, false, false, true));

                            //上
                            member.ParameterList.Add(new ParamEntry(StringTable.TopVerticalCountLabel(), ParseDigitChars(section.TOTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //縦本数
                            // The top group reads TOTEK, the same fields the direct-input branch
                            // uses for its main group. KEI values go through ParseDigitChars to
                            // become integers, while PIT is written as it is.
                            member.ParameterList.Add(new ParamEntry(StringTable.TopHorizontalCountLabel(), ParseDigitChars(section.TOTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //横本数
                            member.ParameterList.Add(new ParamEntry(StringTable.TopPitchLabel(), section.TOTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true)); //ピッチ

                            //左
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftVerticalCountLabel(), ParseDigitChars(section.BottomOuterPlate.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //縦本数
                            // The left group reads BottomOuterPlate. There are no right-side
                            // entries in this branch.
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftHorizontalCountLabel(), ParseDigitChars(section.BottomOuterPlate.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //横本数
                            member.ParameterList.Add(new ParamEntry(StringTable.LeftPitchLabel(), section.BottomOuterPlate.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true)); //ピッチ

                            //筋交い
                            member.ParameterList.Add(new ParamEntry(StringTable.BraceKindLabel(), section.OpenTTEK.NUM, EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //種類
                            // The brace kind is written as the raw NUM integer, and only the
                            // diameter passes through ParseDigitChars.
                            member.ParameterList.Add(new ParamEntry(StringTable.BraceDiameterLabel(), ParseDigitChars(section.OpenTTEK.KEI), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //径

                            // The second brace pair is read from OpenYTEK in the same way as the
                            // first pair from OpenTTEK.
                            member.ParameterList.Add(new ParamEntry(StringTable.BraceKind2Label(), section.OpenYTEK.NUM, EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //種類
                            member.ParameterList.Add(new ParamEntry(StringTable.BraceDiameter2Label(), ParseDigitChars(section.OpenYTEK.KEI), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //径

                            //開口補強筋
                            member.ParameterList.Add(new ParamEntry(StringTable.OpeningRebarKindLabel(), section.OpenNTEK.NUM, EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //種類
                            // The opening reinforcement diameter comes from OpenNTEK's KEI, parsed
                            // like the brace diameters.
                            member.ParameterList.Add(new ParamEntry(StringTable.OpeningRebarDiameterLabel(), ParseDigitChars(section.OpenNTEK.KEI), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true)); //径

                        }
                    }
                    else
                    {
                        // For members other than 壁, SteelKind fills the kind entry. Each of the
                        // twelve rebar groups then has its own source field, so unlike the
                        // direct-input branch the three types can differ.
                        member.ParameterList.Add(new ParamEntry(StringTable.KindLabel(), section.SteelKind, EnumIfcKind.stringKind, paramType, EnumKind.no, false, false, true)); //横筋間隔

                        //上
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar1VerticalLabel(), ParseDigitChars(section.T1OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第1種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar1HorizontalLabel(), ParseDigitChars(section.T1OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第1種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar1PitchLabel(), section.T1OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.第1種鉄筋間隔
                        // Types 2 and 3 of the main group read T2OTEK and T3OTEK, following the
                        // label order used in the direct-input branch.
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar2VerticalLabel(), ParseDigitChars(section.T2OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第2種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar2HorizontalLabel(), ParseDigitChars(section.T2OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第2種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar2PitchLabel(), section.T2OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.第2種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar3VerticalLabel(), ParseDigitChars(section.T3OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第3種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar3HorizontalLabel(), ParseDigitChars(section.T3OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.第3種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.Rebar3PitchLabel(), section.T3OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.第3種鉄筋間隔

                        //左
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1VerticalLabel(), ParseDigitChars(section.Y1OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋太さ(縦)
                        // The left groups read Y1OTEK to Y3OTEK under the same left labels that
                        // the wall branch fills from BottomOuterPlate.
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1HorizontalLabel(), ParseDigitChars(section.Y1OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar1PitchLabel(), section.Y1OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2VerticalLabel(), ParseDigitChars(section.Y2OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2HorizontalLabel(), ParseDigitChars(section.Y2OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar2PitchLabel(), section.Y2OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3VerticalLabel(), ParseDigitChars(section.Y3OTEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3HorizontalLabel(), ParseDigitChars(section.Y3OTEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.LeftRebar3PitchLabel(), section.Y3OTEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋間隔

                        //上
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1VerticalLabel(), ParseDigitChars(section.T1ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第1種鉄筋太さ(縦)
                        // The top groups read the inner-side fields T1ITEK to T3ITEK.
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1HorizontalLabel(), ParseDigitChars(section.T1ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第1種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar1PitchLabel(), section.T1ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.梁第1種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2VerticalLabel(), ParseDigitChars(section.T2ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第2種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2HorizontalLabel(), ParseDigitChars(section.T2ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第2種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar2PitchLabel(), section.T2ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.梁第2種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3VerticalLabel(), ParseDigitChars(section.T3ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第3種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3HorizontalLabel(), ParseDigitChars(section.T3ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.梁第3種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.TopRebar3PitchLabel(), section.T3ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.梁第3種鉄筋間隔

                        //右
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1VerticalLabel(), ParseDigitChars(section.Y1ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋太さ(縦)
                        // The right groups read Y1ITEK to Y3ITEK, completing the same label order
                        // as the direct-input wall branch.
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1HorizontalLabel(), ParseDigitChars(section.Y1ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar1PitchLabel(), section.Y1ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第1種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2VerticalLabel(), ParseDigitChars(section.Y2ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2HorizontalLabel(), ParseDigitChars(section.Y2ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar2PitchLabel(), section.Y2ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第2種鉄筋間隔
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3VerticalLabel(), ParseDigitChars(section.Y3ITEK.KEI1), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋太さ(縦)
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3HorizontalLabel(), ParseDigitChars(section.Y3ITEK.KEI2), EnumIfcKind.intKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋太さ(横)
                        member.ParameterList.Add(new ParamEntry(StringTable.RightRebar3PitchLabel(), section.Y3ITEK.PIT, EnumIfcKind.doubleKind, paramType, EnumKind.no, false, false, true));//.柱第3種鉄筋間隔
                    }

                    // The trailing group is reached only after the duplicate check passes. It is
                    // written for both wall and non-wall members.
                    paramType = EnumParamType.部材その他;
                    // The data source entry is fixed text from StringTable, the same for every
                    // member.
                    member.ParameterList.Add(new ParamEntry(StringTable.DataSourceLabel(), StringTable.LoadText_140_4(), EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));
                    // The flag is 0 for 壁 and 1 for any other kind, so a set value means the
                    // member is not of kind 壁.
                    member.ParameterList.Add(new ParamEntry(StringTable.WallFlagLabel(), member.Buzai == EnumBuzai.壁 ? 0 : 1, EnumIfcKind.intKind, paramType, EnumKind.no, true, false, false));
                    member.ParameterList.Add(new ParamEntry(StringTable.CategoryLabel(), StringTable.CategoryValue(), EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));

                    // The member's existing Guid is written as a string entry, so the caller must
                    // have set it before this call.
                    member.ParameterList.Add(new ParamEntry(StringTable.GuidLabel(), member.Guid, EnumIfcKind.stringKind, paramType, EnumKind.no, true, false, false));

                }
            }
            // False comes only from the three early guards. True is returned even when no solid
            // qualified and nothing was added, and also after the duplicate-check break.
            return true;
        }
    }
}
