/*
 * Builds the export parameter list for one straight column or stud member by appending ParamEntry
 * items to the member passed by ref. AddMemberParameters first decides whether the member is
 * slanted, using the polygon's start and end sine values and the plan angle between the member
 * axis and the section. It then appends entries in a fixed order: identity entries, then geometry,
 * rebar and concrete entries for non-slanted members, then cover entries and closing identity
 * entries. ComputeAxisAngles supplies the elevation and azimuth, in radians, that drive the axis
 * and rotation entries. Floor names and elevations come from DiffBuilder.CurrentGrid, and material
 * defaults come from JobData.
 */
using System;
using System.Linq;
using static GarroLor.FileFormat;
using GarroLor;
using DiffCommon;
using DiffTool;

namespace BeamExport
{
    /// <summary>
    /// SIB出力用の計算クラス
    /// </summary>
    partial class BeamParamBuilder
    {
        /// <summary>
        /// Returns true once every entry has been appended, or false for a slanted member, which is
        /// left holding only the first five identity entries. The floor argument is 1-based.
        /// Callers read the result from member.ParameterList, so the order of the Add calls is the
        /// order the entries are written in.
        /// </summary>
        internal static bool AddMemberParameters(Polygon3DArrayxStructure polygon, CCCSTAxStructure section, ref DiffBuilder.DiffMember member, int floor, int index, (double left, double right, double up, double down, double round) cover, (double left, double right, double up, double down, double hoop) margin, bool withoutFloor = false)
        {
            /* 情報の取得 */
            bool isStud = member.Buzai == EnumBuzai.間柱 ? true : false;
            // Ends[0] is treated as the start and Ends[1] as the end, so the member needs at least
            // two ends; height and axis angles are measured from Ends[0] to Ends[1].
            var start = member.Ends[0].EndPoint;
            var end = member.Ends[1].EndPoint;
            // The section's plan angle is taken from points 1 and 2 of the second solid and is in
            // degrees, because it is later passed through ToRadians and compared with 90-degree
            // multiples.
            double sectionAngle = PlanarGeometry.Angle(polygon.Solids[1].Points[1].ToXYZ(), polygon.Solids[1].Points[2].ToXYZ());
            // A member counts as straight in either of two cases: its start and end sines match
            // within Tolerance on both axes, or its plan direction lines up with the section
            // within 1 degree at some multiple of 90 degrees.
            bool isSlanted = true;
            //Kinds:斜めかどうか?
            if ((Math.Abs(polygon.SinSx - polygon.SinEx) < Tolerance && Math.Abs(polygon.SinSy - polygon.SinEy) < Tolerance))
            {
                isSlanted = false;
            }
            else
            {
                // Example: a member heading 120 degrees in plan with a 30-degree section gives 90
                // and is treated as not slanted. A member heading 75 degrees gives 45, stays
                // slanted, and makes the method return false further down.
                double angle = PlanarGeometry.Angle(start, end) - sectionAngle;
                // Each test allows 1 degree either side. The single test against 0.0 covers both
                // signs, so angles from -1 to +1 all match.
                if (Math.Abs(angle - 90.0) < 1.0 || Math.Abs(angle + 90.0) < 1.0
                    || Math.Abs(angle - 270.0) < 1.0 || Math.Abs(angle + 270.0) < 1.0
                    || Math.Abs(angle - 180.0) < 1.0 || Math.Abs(angle + 180.0) < 1.0
                    || Math.Abs(angle - 0.0) < 1.0)
                {
                    isSlanted = false;
                }
            }
            EnumKind kind = EnumKind.RC;
            // Selects the concrete strength category in priority order: 4 when there is no floor,
            // 7 for a stud, 6 for a section carrying the CFT marker, and 5 otherwise. For example,
            // a non-stud CFT section on a real floor gets 6.
            int fcType = withoutFloor ? 4 : isStud ? 7 : section.TCFT == StringTable.CftMarker() ? 6 : 5;
            string concreteStrength = JobData.GetMateFC(floor, fcType);
            // Unlike fcType, the rebar category ignores stud and floor status and depends only on
            // the CFT marker.
            int rebarType = section.TCFT == StringTable.CftMarker() ? 6 : 5;
            // The axis index for the rebar specs comes from the first end only, and is 0 when the
            // member has no floor.
            int axisIndex = withoutFloor ? 0 : member.Ends[0].AxisIndices.Item3;
            var paramType = EnumParamType.部材の符号;
            member.ParameterList.Add(new ParamEntry(StringTable.SectionSizeKey(), FormatDimensions(section.DX, section.DY, section.IsRect()), EnumIfcKind.stringKind, paramType, kind));
            // The label uses the smallest Item3 axis index across all ends, so it can differ from
            // axisIndex, which comes from Ends[0] alone.
            member.ParameterList.Add(new ParamEntry(StringTable.LoadText_18506_6(), BuildLabel(section.Fugo, member.Ends.Min(e => e.AxisIndices.Item3), false, EnumOCI.no), EnumIfcKind.stringKind, paramType, kind));
            member.ParameterList.Add(new ParamEntry(StringTable.SlantKey(), isSlanted ? StringTable.SlantYes() : StringTable.SlantNo(), EnumIfcKind.stringKind, paramType, kind));
            member.ParameterList.Add(new ParamEntry(StringTable.SymbolKey(), section.Fugo, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            // Floors is indexed as floor - 1, so floor 1 reads the first grid entry. With
            // withoutFloor set, an empty name is written instead of reading the grid.
            member.ParameterList.Add(new ParamEntry(StringTable.FloorNameKey(), withoutFloor ? "" : DiffBuilder.CurrentGrid.Floors[floor - 1].Item1, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            // Everything inside this branch applies only to non-slanted members. Slanted ones skip
            // straight to the early false return.
            if (!isSlanted)
            {
                //ここから斜め部材でない場所の処理
                paramType = EnumParamType.部材のレベル;
                // The level index is written zero-based, one less than the floor argument. The
                // grid is read here even when withoutFloor is set, so floor must still be a valid
                // 1-based number.
                member.ParameterList.Add(new ParamEntry(StringTable.LevelIndexKey(), floor - 1, EnumIfcKind.intKind, paramType, kind));
                paramType = EnumParamType.部材のXY座標;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment019(), polygon.GetStartPoint().X, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment020(), polygon.GetStartPoint().Y, EnumIfcKind.stringKind, paramType, kind));
                paramType = EnumParamType.部材のレベル;
                // The base offset is measured from the floor's elevation (Item2). For example, a
                // start Z of 3500 on a floor at 3000 gives 500, and an end Z of 6500 then gives a
                // height of 3000.
                member.ParameterList.Add(new ParamEntry(StringTable.BaseOffsetKey(), start.Z - DiffBuilder.CurrentGrid.Floors[floor - 1].Item2, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.HeightKey(), end.Z - start.Z, EnumIfcKind.doubleKind, paramType, kind));
                paramType = EnumParamType.部材のXY座標;
                double elevation, azimuth;
                // hasAxis is false only for a member with no plan extent, such as a plumb column.
                // In that case the elevation is pi/2 and the azimuth is 0.
                bool hasAxis = ComputeAxisAngles(start, end, out elevation, out azimuth);
                member.ParameterList.Add(new ParamEntry(StringTable.HasAxisKey(), hasAxis ? 1 : 0, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.AxisAngleKey(), elevation, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment021(), azimuth, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment022(), 4, EnumIfcKind.intKind, paramType, kind));
                paramType = EnumParamType.部材の回転;
                double rotation = sectionAngle.ToRadians();
                // The section angle is converted to radians, and a quarter turn is added when the
                // member's plan direction runs along the X axis (|azimuth| close to pi/2). For
                // example, a 30-degree section on a member running along +X is written as 120
                // degrees.
                if (hasAxis && Math.Abs(Math.Abs(azimuth) - Math.PI / 2) < Tolerance)
                {
                    rotation += Math.PI / 2;
                }
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment023(), rotation.ToDegrees(), EnumIfcKind.doubleKind, paramType, kind));
                paramType = EnumParamType.断面寸法;
                member.ParameterList.Add(new ParamEntry(StringTable.WidthKey(), section.DX, EnumIfcKind.doubleKind, EnumParamType.部材その他, kind, true, false, false));
                member.ParameterList.Add(new ParamEntry(StringTable.DepthKey(), section.DY, EnumIfcKind.doubleKind, EnumParamType.部材その他, kind, true, false, false));
                paramType = EnumParamType.配筋情報;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment118(), section.TKIN.FKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment119(), section.TKIN.HKEI, EnumIfcKind.stringKind, paramType, kind));
                int rebarKind = 0;
                // The third GetRebarSpec argument picks the bar group: 0 for the KIN main bars, 1
                // for the HOOP bars and 2 for the HABA bars. The spec is looked up per bar size
                // from axisIndex and rebarType.
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment120(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.TKIN.FKEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment121(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.TKIN.HKEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment122(), section.TKIN.x1futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment123(), section.TKIN.x1hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment124(), section.TKIN.x2futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment125(), section.TKIN.x2hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment126(), section.TKIN.y1futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment127(), section.TKIN.y1hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment128(), section.TKIN.y2futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment129(), section.TKIN.y2hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment130(), section.THOOP.KEI, EnumIfcKind.stringKind, paramType, kind));
                rebarKind = 1;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment131(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.THOOP.KEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment132(), section.THOOP.PIT, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment133(), section.THOOP.XNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment134(), section.THOOP.YNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment135(), section.TSIN.FKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment136(), section.TSIN.HKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment137(), section.TSIN.xfuto, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment138(), section.TSIN.xhoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment139(), section.TSIN.yfuto, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment140(), section.TSIN.yhoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment141(), section.TSIN.Dsx, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment142(), section.TSIN.Dsy, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment143(), section.THABA.KEI, EnumIfcKind.stringKind, paramType, kind));
                rebarKind = 2;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment144(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.THABA.KEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment145(), section.THABA.PIT, EnumIfcKind.doubleKind, paramType, kind));
                // The SiguHoop entries fall back to other values when a field is blank or zero.
                // KEI and the X/Y counts fall back to the matching hoop values. Mate and PIT fall
                // back to the job-wide SiguHoop settings. For example, a PIT of 0 writes the
                // settings pitch.
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment146(), section.TSiguHoop.KEI.Trim() != "" ? section.TSiguHoop.KEI : section.THOOP.KEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment147(), section.TSiguHoop.Mate.Trim() != "" ? section.TSiguHoop.Mate : JobData.BuildSettings.Rebar.SiguHoop.Mate, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment148(), section.TSiguHoop.PIT != 0 ? section.TSiguHoop.PIT : JobData.BuildSettings.Rebar.SiguHoop.Pitch, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment149(), section.TSiguHoop.XNUM != 0 ? section.TSiguHoop.XNUM : section.THOOP.XNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment150(), section.TSiguHoop.YNUM != 0 ? section.TSiguHoop.YNUM : section.THOOP.YNUM, EnumIfcKind.intKind, paramType, kind));
                // This repeats the KIN, HOOP, SIN, HABA and SiguHoop sequence for the B-prefixed
                // section data, with the same rebarKind order and fallback rules.
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment151(), section.BKIN.FKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment152(), section.BKIN.HKEI, EnumIfcKind.stringKind, paramType, kind));
                rebarKind = 0;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment153(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.BKIN.FKEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment154(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.BKIN.HKEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment155(), section.BKIN.x1futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment156(), section.BKIN.x1hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment157(), section.BKIN.x2futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment158(), section.BKIN.x2hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment159(), section.BKIN.y1futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment160(), section.BKIN.y1hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment161(), section.BKIN.y2futo, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment162(), section.BKIN.y2hoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment130(), section.BHOOP.KEI, EnumIfcKind.stringKind, paramType, kind));
                rebarKind = 1;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment163(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.BHOOP.KEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment164(), section.BHOOP.PIT, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment165(), section.BHOOP.XNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment166(), section.BHOOP.YNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment167(), section.BSIN.FKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment168(), section.BSIN.HKEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment169(), section.BSIN.xfuto, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment170(), section.BSIN.xhoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment171(), section.BSIN.yfuto, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment172(), section.BSIN.yhoso, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment173(), section.BSIN.Dsx, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment174(), section.BSIN.Dsy, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment175(), section.BHABA.KEI, EnumIfcKind.stringKind, paramType, kind));
                rebarKind = 2;
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment176(), JobFileHelper.GetRebarSpec(axisIndex, rebarType, rebarKind, 0, section.BHABA.KEI), EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment177(), section.BHABA.PIT, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment178(), section.BSiguHoop.KEI.Trim() != "" ? section.BSiguHoop.KEI : section.BHOOP.KEI, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment179(), section.BSiguHoop.Mate.Trim() != "" ? section.BSiguHoop.Mate : JobData.BuildSettings.Rebar.SiguHoop.Mate, EnumIfcKind.stringKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment180(), section.BSiguHoop.PIT != 0 ? section.BSiguHoop.PIT : JobData.BuildSettings.Rebar.SiguHoop.Pitch, EnumIfcKind.doubleKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment181(), section.BSiguHoop.XNUM != 0 ? section.BSiguHoop.XNUM : section.BHOOP.XNUM, EnumIfcKind.intKind, paramType, kind));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment182(), section.BSiguHoop.YNUM != 0 ? section.BSiguHoop.YNUM : section.BHOOP.YNUM, EnumIfcKind.intKind, paramType, kind));
                paramType = EnumParamType.部材のコンクリート強度;
                // The concrete strength looked up earlier from floor and fcType is written only
                // for non-slanted members.
                member.ParameterList.Add(new ParamEntry(StringTable.ConcreteStrengthKey(), concreteStrength, EnumIfcKind.stringKind, paramType, EnumKind.RC));
            }
            else
            {
                // At this point the first five identity entries are already in the list. Returning
                // false does not remove them.
                return false;
            }
            paramType = EnumParamType.部材のかぶり;
            // A DX of zero writes a single round cover value. Otherwise four side covers are
            // written in left, right, down, up order.
            if (section.DX == 0)
            {
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment183(), (int)cover.round, EnumIfcKind.intKind, paramType, EnumKind.RC));
            }
            else
            {
                // The cover values are cast to int, which truncates toward zero, so 40.7 is
                // written as 40.
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment184(), (int)cover.left, EnumIfcKind.intKind, paramType, EnumKind.RC));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment185(), (int)cover.right, EnumIfcKind.intKind, paramType, EnumKind.RC));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment186(), (int)cover.down, EnumIfcKind.intKind, paramType, EnumKind.RC));
                member.ParameterList.Add(new ParamEntry(StringTable.Fragment187(), (int)cover.up, EnumIfcKind.intKind, paramType, EnumKind.RC));
            }
            paramType = EnumParamType.部材のXY座標;
            paramType = EnumParamType.部材その他;
            // These closing entries are appended to every member that reaches this point: the
            // fixed source text, a stud or column label chosen by isStud, and the member's Guid.
            member.ParameterList.Add(new ParamEntry(StringTable.SourceKey(), StringTable.LoadText_140_4(), EnumIfcKind.stringKind, paramType, kind, true, false, false));
            member.ParameterList.Add(new ParamEntry(StringTable.MemberKindKey(), isStud ? StringTable.StudLabel() : StringTable.ColumnLabel(), EnumIfcKind.stringKind, paramType, kind, true, false, false));
            member.ParameterList.Add(new ParamEntry(StringTable.GuidKey(), member.Guid, EnumIfcKind.stringKind, paramType, kind, true, false, false));
            return true;
        }
        /// <summary>
        /// Returns the member axis direction as two radian angles. Elevation is the signed angle
        /// between the start-to-end vector and its planar projection. Azimuth is the angle from +Y
        /// to that projection, made negative when the projection points toward +X.
        /// </summary>
        private static bool ComputeAxisAngles(DiffCommon.Vector3 start, DiffCommon.Vector3 end, out double elevation, out double azimuth)
        {
            var delta = end - start;
            // A member with no X or Y extent has no planar direction to measure from. It is
            // reported as pointing straight up (pi/2) with zero azimuth, and the method returns
            // false.
            if (delta.X == 0 && delta.Y == 0)
            {
                elevation = Math.PI / 2;
                azimuth = 0;
                return false;
            }
            else
            {
                var direction = end - start;
                var planar = direction.ToPlanar();
                var yAxis = new Vector3(0, 1, 0);
                elevation = direction.SignedAngleTo(planar, false);
                azimuth = yAxis.SignedAngleTo(planar, false);
                // yAxis.X is always 0, so the sign flips whenever the planar X is positive. For
                // example, a member running along +X gives an azimuth of about -pi/2, while one
                // running along -X keeps about +pi/2.
                if (yAxis.X < planar.X)
                {
                    azimuth *= -1;
                }
                return true;
            }
        }
    }
}
