/*
 * Builds the comparison parameter list for one steel beam member from its section record, its
 * solid geometry and the current grid. AddMemberParameters first replaces non-positive section
 * dimensions with fixed values. For records whose TypeS is not StringTable.TypeSText(), it swaps
 * sides with ResolveOci and SwapByOci, then fills missing haunch lengths with ApplyEdgeLengths,
 * ScanSolidFlags and MeasureSolidSpan. It then resolves the KEI, picks a shape, optionally snaps
 * the ends with FindEndPoints and applies pin offsets. Finally it appends grouped entries to
 * member.ParameterList, reading shared settings from DiffContext.CurrentParams,
 * DiffBuilder.CurrentGrid and GarroLor.JobData.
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
        /// Builds the comparison parameters for one steel beam member and appends them to
        /// member.ParameterList. It returns false without adding anything when the section shape stays
        /// NoType, which happens whenever TypeS differs from StringTable.TypeSText(). Otherwise it
        /// returns true.
        /// </summary>
        internal static bool AddMemberParameters(Polygon3DArrayxStructure polygon, GGGSTAxStructure section, ref DiffBuilder.DiffMember member, EnumBuzai buzai, string startCode, string endCode, int l, string side, bool n, int pinStart, int pinEnd, double q, double r, double s, double t, double u)
        {
            // All later reads and edits of the section go through matcher.GggstRecord, and the
            // same matcher is the predicate that later selects the joint record from GJTSTA.
            GjtstFugoMatcher matcher = new GjtstFugoMatcher();
            matcher.GggstRecord = section;
            // This is true for the foundation girder and foundation beam kinds, including
            // cantilevered ones. Together with isBeam, it suppresses the level text and changes the key
            // built by BuildLabel.
            bool isFoundationBeam = member.Buzai == EnumBuzai.基礎大梁 || member.Buzai == EnumBuzai.片持基礎大梁 || member.Buzai == EnumBuzai.基礎小梁 || member.Buzai == EnumBuzai.片持基礎小梁;
            // isBeam lowers the pin offset, stops end-point snapping, blanks the level text,
            // changes the key built by BuildLabel and sets the S_黒丸 value to "大梁".
            bool isBeam = member.Buzai.IsBeam();
            buzai.IsCanti();
            // Any height or width that is zero or negative becomes 9999, and any web or flange
            // thickness that is zero or negative becomes 99. This is done for the left, right and
            // centre shapes, so no later step sees a non-positive dimension. These values go into
            // the shape text and the section-size entries unchanged.
            if (matcher.GggstRecord.LShape.HH <= 0.0)
            {
                matcher.GggstRecord.LShape.HH = 9999.0;
            }
            if (matcher.GggstRecord.LShape.BB <= 0.0)
            {
                matcher.GggstRecord.LShape.BB = 9999.0;
            }
            if (matcher.GggstRecord.LShape.TW <= 0.0)
            {
                matcher.GggstRecord.LShape.TW = 99.0;
            }
            if (matcher.GggstRecord.LShape.TF <= 0.0)
            {
                matcher.GggstRecord.LShape.TF = 99.0;
            }
            if (matcher.GggstRecord.RShape.HH <= 0.0)
            {
                matcher.GggstRecord.RShape.HH = 9999.0;
            }
            if (matcher.GggstRecord.RShape.BB <= 0.0)
            {
                matcher.GggstRecord.RShape.BB = 9999.0;
            }
            if (matcher.GggstRecord.RShape.TW <= 0.0)
            {
                matcher.GggstRecord.RShape.TW = 99.0;
            }
            if (matcher.GggstRecord.RShape.TF <= 0.0)
            {
                matcher.GggstRecord.RShape.TF = 99.0;
            }
            if (matcher.GggstRecord.CShape.HH <= 0.0)
            {
                matcher.GggstRecord.CShape.HH = 9999.0;
            }
            if (matcher.GggstRecord.CShape.BB <= 0.0)
            {
                matcher.GggstRecord.CShape.BB = 9999.0;
            }
            if (matcher.GggstRecord.CShape.TW <= 0.0)
            {
                matcher.GggstRecord.CShape.TW = 99.0;
            }
            if (matcher.GggstRecord.CShape.TF <= 0.0)
            {
                matcher.GggstRecord.CShape.TF = 99.0;
            }
            if (matcher.GggstRecord.TypeS != StringTable.TypeSText())
            {
                // ResolveOci must run before ApplyEdgeLengths. The lengths measured from the
                // solids then land on the sides as they stand after any swap.
                ResolveOci(ref matcher.GggstRecord, startCode, endCode);
                ApplyEdgeLengths(polygon, ref matcher.GggstRecord);
                // When neither end has a haunch length, the left shape becomes a copy of the
                // centre shape.
                if (matcher.GggstRecord.LeftLengthS <= 0.0 && matcher.GggstRecord.RightLengthS <= 0.0)
                {
                    matcher.GggstRecord.LShape = matcher.GggstRecord.CShape.Clone();
                    matcher.GggstRecord.RShape = matcher.GggstRecord.RShape.Clone();
                }
                // When only one side has a length, the other side takes the centre shape and
                // copies that length. For example, LeftLengthS 500 and RightLengthS 0 give
                // RightLengthS 500, with RShape cloned from CShape.
                if (matcher.GggstRecord.LeftLengthS > 0.0 && matcher.GggstRecord.RightLengthS <= 0.0)
                {
                    matcher.GggstRecord.RShape = matcher.GggstRecord.CShape.Clone();
                    matcher.GggstRecord.RightLengthS = matcher.GggstRecord.LeftLengthS;
                }
                else if (matcher.GggstRecord.LeftLengthS <= 0.0 && matcher.GggstRecord.RightLengthS > 0.0)
                {
                    matcher.GggstRecord.LShape = matcher.GggstRecord.CShape.Clone();
                    matcher.GggstRecord.LeftLengthS = matcher.GggstRecord.RightLengthS;
                }
            }
            // A KEI of "ー" is resolved to "上" or "下" from l and side. With l == 1, "右上" gives "下" and
            // anything else gives "上". With any other l the mapping is reversed. Every other KEI
            // passes through unchanged.
            string kei = matcher.GggstRecord.CShape.KEI;
            if (l == 1)
            {
                if (side == "右上")
                {
                    if (matcher.GggstRecord.CShape.KEI == "ー")
                    {
                        kei = "下";
                    }
                }
                else
                {
                    if (matcher.GggstRecord.CShape.KEI == "ー")
                    {
                        kei = "上";
                    }
                }
            }
            else if (side == "右上")
            {
                if (matcher.GggstRecord.CShape.KEI == "ー")
                {
                    kei = "上";
                }
            }
            else
            {
                if (matcher.GggstRecord.CShape.KEI == "ー")
                {
                    kei = "下";
                }
            }
            EnumTekkotsuShape enumTekkotsuShape = EnumTekkotsuShape.NoType;
            // The switch uses the resolved kei, not the raw KEI, so a KEI of "ー" always ends as
            // Channel_R or Channel_L. Any KEI not listed gives H. Records whose TypeS differs
            // leave the shape at NoType, and the method then returns false at the default branch.
            if (matcher.GggstRecord.TypeS == StringTable.TypeSText())
            {
                switch (kei)
                {
                    case "上":
                        enumTekkotsuShape = EnumTekkotsuShape.Channel_R;
                        break;
                    case "下":
                        enumTekkotsuShape = EnumTekkotsuShape.Channel_L;
                        break;
                    case "○":
                    case "パイプ":
                        enumTekkotsuShape = EnumTekkotsuShape.Box_x;
                        break;
                    case "C":
                    case "C型":
                        enumTekkotsuShape = EnumTekkotsuShape.Pipe;
                        break;
                    default:
                        enumTekkotsuShape = EnumTekkotsuShape.H;
                        break;
                }
            }
            // Ends[0] is treated as the start and Ends[1] as the end throughout. The pin offsets,
            // coordinates, rotation sign and S_Top all depend on this order.
            Vector3 start = member.Ends[0].EndPoint;
            Vector3 end = member.Ends[1].EndPoint;
            // End points are snapped to solid face centroids only for members that are not IsBeam
            // and not "C"/"C型". Other members keep the end points from member.Ends.
            if (!isBeam && kei != "C" && kei != "C型")
            {
                FindEndPoints(polygon, start, end, out start, out end);
            }
            // This gives the 0-based level index of the lower of the two ends (axis indices are
            // 1-based). It is read only when neither isBeam nor isFoundationBeam is set.
            int lowerLevel = Math.Min(member.Ends[0].AxisIndices.Item3, member.Ends[1].AxisIndices.Item3) - 1;
            // kind stays EnumKind.S for every entry except the two display flags at the end.
            EnumKind kind = EnumKind.S;
            switch (enumTekkotsuShape)
            {
                case EnumTekkotsuShape.H:
                case EnumTekkotsuShape.Pipe:
                case EnumTekkotsuShape.Box_x:
                case EnumTekkotsuShape.Channel_R:
                case EnumTekkotsuShape.Channel_L:
                    {
                        // The shape text and the section-size entries use only the centre shape's
                        // dimensions. The left and right shapes serve only the haunch handling
                        // above.
                        double hh = matcher.GggstRecord.CShape.HH;
                        double bb = matcher.GggstRecord.CShape.BB;
                        double tw = matcher.GggstRecord.CShape.TW;
                        double tf = matcher.GggstRecord.CShape.TF;
                        BeamParamBuilder.ElementSnapshot snapshot;
                        string shapeText = BuildShapeText(hh, bb, tw, tf, enumTekkotsuShape, false, out snapshot);
                        // For beams the pin offset is the current parameter's PinAki minus the
                        // Kutai PinAki from the job build settings. For example, 100 and 30 give
                        // 70. Other members use the current value in full.
                        double pinAki = DiffContext.CurrentParams.PinAki;
                        if (isBeam)
                        {
                            pinAki -= GarroLor.JobData.BuildSettings.Kutai.PinAki;
                        }
                        // pinStart and pinEnd choose which ends are pulled inward along the member by pinAki.
                        // For example, start (0,0,0), end (6000,0,0) and pinAki 50 move the start
                        // to (50,0,0). The end step runs afterwards, toward the already-moved
                        // start, which is still the same direction along the line.
                        if (pinStart == 1)
                        {
                            start += pinAki * (end - start).Normalized();
                        }
                        if (pinEnd == 1)
                        {
                            end += pinAki * (start - end).Normalized();
                        }
                        EnumParamType paramType = EnumParamType.部材の符号;
                        // The first group describes the member's identity: the snapshot text, the
                        // shape text, the key, a fixed type key, the Fugo and the floor text.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiSign", snapshot.Describe(), EnumIfcKind.stringKind, paramType, kind, modify: false, _IfcSort: false, editable: false));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiTypeText", shapeText, EnumIfcKind.stringKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        // The key passes the smaller 1-based level index of the two ends, not the
                        // 0-based lowerLevel. The foundation and beam flags are combined with a
                        // non-short-circuit OR.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiKey", BuildLabel(matcher.GggstRecord.Fugo, System.Linq.Enumerable.Min(member.Ends, (DiffBuilder.MemberEnd aa) => aa.AxisIndices.Item3), isBeam | isFoundationBeam, EnumOCI.no), EnumIfcKind.stringKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiTypeKey", "鍛", EnumIfcKind.stringKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiNumber", matcher.GggstRecord.Fugo, EnumIfcKind.stringKind, paramType, kind, modify: true, _IfcSort: false, editable: false));
                        // Because of the conditional, Floors[lowerLevel] is read only for members
                        // that are neither beams nor foundation beams. For those members,
                        // lowerLevel must be a valid index into Floors.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_BuzaiNumberText", isBeam | isFoundationBeam ? "" : DiffBuilder.CurrentGrid.Floors[lowerLevel].Item1, EnumIfcKind.stringKind, paramType, kind, modify: true, _IfcSort: false, editable: false));
                        paramType = EnumParamType.部材のXY座標;
                        // Coordinates are written after the pin offsets and any snapping, so they
                        // show the shortened, snapped ends. S_XYList holds both ends projected to
                        // the plane, and the four scalars repeat the same X and Y values.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_XYList", new List<Vector3>
        {
            start.ToPlanar(),
            end.ToPlanar()
        }, EnumIfcKind.xyzKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_XStart", start.X, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: false));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_YStart", start.Y, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: false));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_XEnd", end.X, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: false));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_YEnd", end.Y, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: false));
                        // A member counts as sloped only when its end heights differ by more than
                        // Tolerance. A level member writes S_IsRotate 0 and S_Rotate 0.0.
                        if (Math.Abs(start.Z - end.Z) > Tolerance)
                        {
                            Vector3 direction = end - start;
                            // The angle is measured from the member's plan projection to the
                            // member itself, then negated when the member descends from start to
                            // end. For example, a member rising from start to end keeps the angle
                            // as computed, while the same member drawn from its upper end has the
                            // opposite sign.
                            double rotation = direction.ToPlanar().SignedAngleTo(direction, true);
                            if (direction.Z < 0.0)
                            {
                                rotation = -rotation;
                            }
                            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_IsRotate", 1, EnumIfcKind.intKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_Rotate", rotation, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        }
                        else
                        {
                            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_IsRotate", 0, EnumIfcKind.intKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_Rotate", 0.0, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        }
                        paramType = EnumParamType.部材のレベル;
                        // A level index equal to Floors.Count + 2 is written out as -1. Any other
                        // value is passed through as computed.
                        int levelNumber = member.Ends[0].AxisIndices.Item3 - 1;
                        if (levelNumber == DiffBuilder.CurrentGrid.Floors.Count + 2)
                        {
                            levelNumber = -1;
                        }
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_LevelNumber", levelNumber, EnumIfcKind.intKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        // S_Top is the start height after the pin shift minus the elevation of the
                        // start end's floor. It indexes Floors with Item3 - 1 directly, not with
                        // the remapped level number. For example, Item3 3, floor elevation 7000
                        // and start.Z 7200 give 200.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_Top", start.Z - DiffBuilder.CurrentGrid.Floors[member.Ends[0].AxisIndices.Item3 - 1].Item2, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        paramType = EnumParamType.断面寸法;
                        // B_KEI records the raw centre KEI, so a "ー" is written as "ー" even though
                        // the shape was chosen from its resolved value.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("B_KEI", matcher.GggstRecord.CShape.KEI, EnumIfcKind.stringKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        // Only a KEI of exactly "C" zeroes the width and flange thickness. "C型"
                        // keeps its BB and TF values.
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("BW", matcher.GggstRecord.CShape.KEI == "C" ? 0.0 : matcher.GggstRecord.CShape.BB, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("BSW", matcher.GggstRecord.CShape.KEI == "C" ? 0.0 : matcher.GggstRecord.CShape.TF, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("H", matcher.GggstRecord.CShape.HH, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("TW", matcher.GggstRecord.CShape.TW, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        member.ParameterList.Add(new BeamParamBuilder.ParamEntry("RR", matcher.GggstRecord.CShape.RR, EnumIfcKind.doubleKind, paramType, kind, modify: false, _IfcSort: false, editable: true));
                        break;
                    }
                default:
                    return false;
            }
            // The first joint record, after Remove0, whose Fugo the matcher accepts is used. When
            // none matches, the whole joint group is left out and the method still goes on to add
            // the remaining entries.
            GJTSTAxStructure gJTSTAxStructure = GarroLor.JobData.GJTSTA.Remove0().ToList().Find(matcher.MatchesGjtstFugo);
            EnumParamType paramGroup;
            if (gJTSTAxStructure != null)
            {
                paramGroup = EnumParamType.部材の継手;
                // The joint entries copy the flange and web bolt counts, gauges, pitches, edge
                // distances and splice plate sizes straight from the matched record, without any
                // conversion.
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_TakabugawaKey", gJTSTAxStructure.Fugo, EnumIfcKind.stringKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointBoltKei", gJTSTAxStructure.BoltKEI, EnumIfcKind.stringKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointBoltMate", gJTSTAxStructure.BoltMate, EnumIfcKind.stringKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_KutiSuuryou", gJTSTAxStructure.ShapeClearance, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeIsZig", gJTSTAxStructure.Flange.isZigzag, EnumIfcKind.intKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeN_L", gJTSTAxStructure.Flange.nf, EnumIfcKind.intKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeN_C", gJTSTAxStructure.Flange.mf, EnumIfcKind.intKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeKubiLength", gJTSTAxStructure.Flange.KubiL, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeG1", gJTSTAxStructure.Flange.g1, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeG2", gJTSTAxStructure.Flange.g2, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePitch", gJTSTAxStructure.Flange.pitch, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangeE", gJTSTAxStructure.Flange.e1, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_L_BTK", gJTSTAxStructure.Flange.OutsideThickness, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_L_BW", gJTSTAxStructure.Flange.OutsideWidth, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_L_BL", gJTSTAxStructure.Flange.OutsideLength, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_C_BTK", gJTSTAxStructure.Flange.InsideThickness, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_C_BW", gJTSTAxStructure.Flange.InsideWidth, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointFlangePlate_C_BL", gJTSTAxStructure.Flange.InsideLength, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebN_L", gJTSTAxStructure.Web.mw, EnumIfcKind.intKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebN_C", gJTSTAxStructure.Web.nw, EnumIfcKind.intKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebKubiLength", gJTSTAxStructure.Web.KubiL, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebPC", gJTSTAxStructure.Web.pC, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebPL", gJTSTAxStructure.Web.pL, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebE", gJTSTAxStructure.Web.e1, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebPlateBTK", gJTSTAxStructure.Web.PlateThickness, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebPlateBW", gJTSTAxStructure.Web.PlateWidth, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
                member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_JointWebPlateBL", gJTSTAxStructure.Web.PlateLength, EnumIfcKind.doubleKind, paramGroup, kind, modify: false, _IfcSort: false, editable: true));
            }
            // This last group is added for every member that passed the shape check, whether or
            // not a joint record was found.
            paramGroup = EnumParamType.部材その他;
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("B_ShapeLayer", StringTable.LoadText_26_2(), EnumIfcKind.stringKind, paramGroup, kind, modify: true, _IfcSort: false, editable: false));
            // Beams get the fixed text "大梁". Every other member, foundation beams included, gets
            // the text loaded from StringTable.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_黒丸", isBeam ? "大梁" : StringTable.LoadText_4692_4(), EnumIfcKind.stringKind, paramGroup, kind, modify: true, _IfcSort: false, editable: false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_KEY", member.Guid, EnumIfcKind.stringKind, paramGroup, kind, modify: true, _IfcSort: false, editable: false));
            // Both display flags depend only on pinStart, the start-side pin setting. They use
            // EnumKind.no rather than kind.
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_DiagZaiDisp", pinStart == 0 ? StringTable.DispOffText() : StringTable.DispOnText(), EnumIfcKind.stringKind, paramGroup, EnumKind.no, modify: true, _IfcSort: false, editable: false));
            member.ParameterList.Add(new BeamParamBuilder.ParamEntry("S_DiagZaiDisp2", pinStart == 0 ? StringTable.DispOffText() : StringTable.DispOnText(), EnumIfcKind.stringKind, paramGroup, EnumKind.no, modify: true, _IfcSort: false, editable: false));
            return true;
        }

        /// <summary>
        /// This picks an OCI mode from the two end codes startCode and endCode, then swaps the right/left shapes,
        /// bracket offsets and haunch lengths according to that mode. Only records with TypeS "SRC"
        /// use the startCode/endCode pair. All others, and any unmatched pair, get EnumOCI.OCI.
        /// </summary>
        internal static EnumOCI ResolveOci(ref GGGSTAxStructure section, string startCode, string endCode)
        {
            // EnumOCI.OCI is the default. With it SwapByOci does nothing, so for any TypeS other
            // than "SRC" no side is swapped.
            EnumOCI enumOCI = EnumOCI.OCI;
            if (section.TypeS == "SRC")
            {
                // For example, "OS2" then "OCI" gives OS2, and "OCI" then "OCI" gives OS, and both
                // of these swap. "OCI" then "OS2" gives OCI and swaps nothing. Any other pair also
                // falls back to OCI.
                enumOCI = ((startCode == "OCI" && endCode == "OS2") ? EnumOCI.OCI : ((startCode == "OS2" && endCode == "OCI") ? EnumOCI.OS2 : ((startCode == "OS2" && endCode == "OS2") ? EnumOCI.OS3 : ((startCode == "OCI" && endCode == "OCI") ? EnumOCI.OS : EnumOCI.OCI))));
            }
            // The shapes, both bracket offsets and the haunch lengths are all swapped under the
            // same mode, so each side's shape stays paired with its own offsets and length.
            SwapByOci(enumOCI, ref section.RShape, ref section.LShape);
            SwapByOci(enumOCI, ref section.RightBracing.e1, ref section.LeftBracing.e1);
            SwapByOci(enumOCI, ref section.RightBracing.e2, ref section.LeftBracing.e2);
            SwapByOci(enumOCI, ref section.RightLengthS, ref section.LeftLengthS);
            return enumOCI;
        }

        /// <summary>
        /// Swaps the right and left values unless the mode is the plain one (no or OCI), in which
        /// the start and end sides already lie as the section defines them.
        /// </summary>
        internal static void SwapByOci<T>(EnumOCI oci, ref T right, ref T left)
        {
            // Both EnumOCI.no and EnumOCI.OCI leave the values in place. OS, OS2, OS3 and any
            // other mode exchange them.
            if (oci != EnumOCI.no && oci != EnumOCI.OCI)
            {
                AppUtilities.SwapValues(ref right, ref left);
            }
        }

        /// <summary>
        /// Fills a missing left or right haunch length from the solids of the polygon. A side is
        /// filled only when its length is not yet positive, a solid flagged for that side was
        /// found, and that side's KEI is one of the listed section kinds.
        /// </summary>
        internal static void ApplyEdgeLengths(Polygon3DArrayxStructure polygon, ref GGGSTAxStructure section)
        {
            bool hasLeft = false;
            bool hasRight = false;
            int leftIndex = 0;
            int rightIndex = 0;
            List<string> list = new List<string>
    {
        "H",
        "デッキ",
        "円鋼管",
        "角鋼管",
        "○"
    };
            // A polygon with three or fewer solids has no haunch solids, so both lengths stay
            // unchanged.
            if (polygon.SolidNum <= 3)
            {
                return;
            }
            // Only polygons with exactly 6 or 9 solids are scanned. Solid indices are 1-based, so
            // solids 2, 5 and 8 are the middle ones of each group of three. Any other count above
            // three scans nothing. A later scan overwrites the index found by an earlier one.
            switch (polygon.SolidNum)
            {
                case 6:
                    ScanSolidFlags(polygon, 2, ref hasLeft, ref hasRight, ref leftIndex, ref rightIndex);
                    ScanSolidFlags(polygon, 5, ref hasLeft, ref hasRight, ref leftIndex, ref rightIndex);
                    break;
                case 9:
                    ScanSolidFlags(polygon, 2, ref hasLeft, ref hasRight, ref leftIndex, ref rightIndex);
                    ScanSolidFlags(polygon, 5, ref hasLeft, ref hasRight, ref leftIndex, ref rightIndex);
                    ScanSolidFlags(polygon, 8, ref hasLeft, ref hasRight, ref leftIndex, ref rightIndex);
                    break;
            }
            // The non-short-circuit & still evaluates both sides. The result is the same as a
            // plain AND of all three conditions.
            if (section.LeftLengthS <= 0.0 & hasLeft && list.Contains(section.LShape.KEI))
            {
                section.LeftLengthS = MeasureSolidSpan(polygon, leftIndex);
            }
            if (section.RightLengthS <= 0.0 & hasRight && list.Contains(section.RShape.KEI))
            {
                section.RightLengthS = MeasureSolidSpan(polygon, rightIndex);
            }
        }

        /// <summary>
        /// Marks the given solid as the left or right haunch solid by the last character of its
        /// PointFlag text. A flag ending in "左" sets the left side and one ending in "右" sets the
        /// right side. Any other ending changes nothing.
        /// </summary>
        internal static void ScanSolidFlags(Polygon3DArrayxStructure polygon, int solid, ref bool isLeft, ref bool isRight, ref int leftIndex, ref int rightIndex)
        {
            string obje = polygon.Solids[solid].PointFlag.ToString();
            int lastIndex = obje.Length - 1;
            // LastIndexOf equals the last index only when the text ends with that character. For
            // example, "...左" matches here, while "左...中" does not.
            if (lastIndex == obje.LastIndexOf("左"))
            {
                isLeft = true;
                leftIndex = solid;
            }
            else if (lastIndex != obje.LastIndexOf("中") && lastIndex == obje.LastIndexOf("右"))
            {
                isRight = true;
                rightIndex = solid;
            }
        }

        /// <summary>
        /// This returns the distance between the midpoint of points 3 and 4 and the midpoint of
        /// points 7 and 8 of the solid. Point indices are 1-based, so the solid needs at least eight
        /// points.
        /// </summary>
        internal static double MeasureSolidSpan(Polygon3DArrayxStructure polygon, int solid)
        {
            // For example, points 3 and 4 at (0,0,0) and (0,100,0) give a midpoint of (0,50,0).
            // Points 7 and 8 at (800,0,0) and (800,100,0) give (800,50,0), so the span is 800.
            Vector3 startMid = (polygon.Solids[solid].Points[3].ToXYZ() + polygon.Solids[solid].Points[4].ToXYZ()) / 2.0;
            Vector3 endMid = (polygon.Solids[solid].Points[7].ToXYZ() + polygon.Solids[solid].Points[8].ToXYZ()) / 2.0;
            return startMid.DistanceTo(endMid);
        }

        /// <summary>
        /// Snaps a and b in plan to the nearest solid face centroid, keeping their original
        /// heights. The first pass averages up to the first four points of each solid. The second
        /// pass averages points 5 onward. Both passes compare plan distances only, since the
        /// centroids and inputs are projected first.
        /// </summary>
        internal static void FindEndPoints(Polygon3DArrayxStructure polygon, Vector3 a, Vector3 b, out Vector3 outa, out Vector3 outb)
        {
            double bestA = double.MaxValue;
            double bestB = double.MaxValue;
            Vector3 nearestA = a.Clone();
            Vector3 nearestB = b.Clone();
            // The best distances are shared by both passes. A second-pass centroid replaces an
            // earlier choice only when it is strictly nearer than everything found so far.
            for (int i = 1; i <= polygon.SolidNum; i++)
            {
                Vector3 centroid = new Vector3(0.0, 0.0, 0.0);
                int count = 0;
                // The loop stops after point 4, so count is at most 4. A solid with fewer points
                // averages only those it has.
                for (int j = 1; j <= polygon.Solids[i].PointNum; j++)
                {
                    centroid += polygon.Solids[i].Points[j].ToXYZ().ToPlanar();
                    count++;
                    if (j == 4)
                    {
                        break;
                    }
                }
                // For example, points at (0,0), (100,0), (100,200) and (0,200) give a centroid of
                // (50,100).
                centroid /= count;
                double distance = a.ToPlanar().DistanceTo(centroid);
                if (distance < bestA)
                {
                    nearestA = centroid.Clone();
                    bestA = distance;
                }
                distance = b.ToPlanar().DistanceTo(centroid);
                if (distance < bestB)
                {
                    nearestB = centroid.Clone();
                    bestB = distance;
                }
            }
            // outa is taken from the first pass before the second pass runs. So the start can snap
            // only to a centroid of the first four points, while the end can snap to either pass.
            outa = nearestA.Clone();
            outa.Z = a.Z;
            for (int k = 1; k <= polygon.SolidNum; k++)
            {
                Vector3 centroid = new Vector3(0.0, 0.0, 0.0);
                int count = 0;
                // This pass averages every point from index 5 up to PointNum.
                for (int l = 5; l <= polygon.Solids[k].PointNum; l++)
                {
                    centroid += polygon.Solids[k].Points[l].ToXYZ().ToPlanar();
                    count++;
                }
                centroid /= count;
                double distance = a.ToPlanar().DistanceTo(centroid);
                if (distance < bestA)
                {
                    nearestA = centroid.Clone();
                    bestA = distance;
                }
                distance = b.ToPlanar().DistanceTo(centroid);
                if (distance < bestB)
                {
                    nearestB = centroid.Clone();
                    bestB = distance;
                }
            }
            // Only X and Y come from the snapped centroid. Z is restored from b, as it was from a
            // for the start, so later height-based entries use the original heights.
            outb = nearestB.Clone();
            outb.Z = b.Z;
        }
    }
}
