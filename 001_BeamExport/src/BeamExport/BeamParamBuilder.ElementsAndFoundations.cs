/*
 * Builds flat lists of named comparison parameters for foundation members and their piles from two
 * sources: structural records through FillFoundationParams and model data objects through
 * BuildParamList. Both paths append entries in much the same order of names and groups, tagged
 * first with the 基礎 kind and then with the 杭 kind. FillFoundationParams calls
 * ComputeSectionGeometry, which derives a centre, a rotation and up to three widths from the
 * outline points of the second solid, chosen by the type code, before it writes the location,
 * rotation and width entries. The nested classes hold the elements, the comparison result lists
 * and the parameter entries, and the two grouping helpers append arrays to a GroupCollection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DiffCommon;

using static System.Math;
using GarroLor;
using static GarroLor.FileFormat;

using DiffTool;

namespace BeamExport
{
    internal partial class BeamParamBuilder
    {
        /// <summary>
        /// Static and not readonly, so a change made by any caller is seen by every other user of
        /// this class.
        /// </summary>
        internal static double Tolerance = 0.0001;

        /// <summary>
        /// Builds a group with one element, used when there is nothing to pair it with.
        /// </summary>
        private static void AddSingleGroup(ElementData2 dat, ref GroupCollection groups)
        {
            // The array holds a reference to dat rather than a copy, so later changes to that
            // element also show through the group.
            groups.GroupResults.Add(new ElementData2[] { dat });

        }

        /// <summary>
        /// Builds one group with the foundation first and then its piles; either may be null, and a
        /// null one is simply left out.
        /// </summary>
        private static void AddGroupWithKuis(ElementData2 kiso, List<ElementData2> kuis, ref GroupCollection groups)
        {
            // Order of insertion decides the array layout: the foundation, when present, is at
            // index 0 and the piles follow in list order. When both arguments are null, an empty
            // array is still added as a group.
            List<ElementData2> buzais = new List<ElementData2>();

            if (kiso != null)
            {
                buzais.Add(kiso);
            }

            if (kuis != null)
            {
                buzais.AddRange(kuis);
            }

            // ToArray copies the list, so adding to or removing from kuis afterwards does not
            // change the stored group, although the elements themselves are shared.
            groups.GroupResults.Add(buzais.ToArray());
        }

        /// <summary>
        /// Holds only constants, so an instance carries no state and the values are read through
        /// the type name.
        /// </summary>
        internal class PointCounts
        {
            internal const int PointCountQuad = 4;

            /// <summary>
            /// Being const, these values are compiled into every caller, so changing one only takes
            /// effect once the callers are rebuilt. The six three-point names and the five
            /// twelve-point names share their values, so a lookup by value cannot tell which name
            /// was meant.
            /// </summary>
            internal const int PointCountTriA = 3;
            internal const int PointCountTriB = 3;
            internal const int PointCountTriC = 3;
            internal const int PointCountTriD = 3;
            internal const int PointCountTriE = 3;
            internal const int PointCountTriF = 3;

            internal const int PointCountHexA = 12;
            internal const int PointCountHexB = 12;
            internal const int PointCountHexC = 12;
            internal const int PointCountDodeca = 12;
            internal const int PointCountDodecaAlt = 12;

            public PointCounts()
            {
            }
        }

        /// <summary>
        /// 要素
        /// </summary>
        internal class ElementData2
        {
            /// <summary>
            /// 部材タイプ
            /// </summary>
            internal EnumBuzaiType BuzaiType;

            /// <summary>
            /// 部材ID
            /// </summary>
            internal string Id;

            /// <summary>
            ///  符号
            /// </summary>
            internal string Sign;

            /// <summary>
            /// 座標
            /// </summary>
            internal List<Vector3> Points;

            /// <summary>
            /// 基礎or杭
            /// </summary>
            internal DiffTool.EnumKind Kind;

            /// <summary>
            /// IFCProperties 
            /// </summary>
            internal List<ParamEntry> Params;

            /// <summary>
            /// 番号（連番でつけているので、被りチェックしたい部分にはGUIDをつける）
            /// </summary>
            internal string Note;

            /// <summary>
            /// Stores the points and parameter lists by reference without copying, so later changes
            /// to the caller's lists show up in this element. fugo goes to Sign, number goes to
            /// Note, and when no kind is passed Kind defaults to EnumKind.no.
            /// </summary>
            internal ElementData2(EnumBuzaiType buziTy, List<Vector3> points, string id, string fugo, List<ParamEntry> prop, string number, DiffTool.EnumKind _kind = DiffTool.EnumKind.no)
            {
                this.BuzaiType = buziTy;
                this.Sign = fugo;
                this.Points = points;
                this.Kind = _kind;
                this.Id = id;

                this.Params = prop;
                Note = number;

            }

            /// <summary>
            /// Computed from Points on every read and never cached, so changes to Points show up at
            /// once.
            /// </summary>
            internal Vector3 Centroid
            {
                get
                {
                    return DiffReport.GeometryUtils.Centroid(Points);
                }
            }
        }


        /// <summary>
        /// 比較結果
        /// </summary>
        internal class ElementSet
        {
            /// <summary>
            /// The first three fields hold groups of related elements as arrays, while braces,
            /// walls and slabs are kept as flat lists of single elements.
            /// </summary>
            internal List<ElementData2[]> ColumnGroups;
            internal List<ElementData2[]> BeamGroups;
            internal List<ElementData2[]> SmallBeamGroups;

            internal List<ElementData2> BraceItems;
            internal List<ElementData2> WallItems;

            internal List<ElementData2> SlabItems;

            /// <summary>
            /// 変更あり
            /// </summary>
            internal List<ElementData2[]> FoundationGroups;


            /// <summary>
            /// All seven lists start empty rather than null, so callers can Add to them straight
            /// away without a null check.
            /// </summary>
            internal ElementSet()
            {
                ColumnGroups = new List<ElementData2[]>();
                BeamGroups = new List<ElementData2[]>();
                SmallBeamGroups = new List<ElementData2[]>();

                BraceItems = new List<ElementData2>();
                WallItems = new List<ElementData2>();

                SlabItems = new List<ElementData2>();

                FoundationGroups = new List<ElementData2[]>();

            }
        }


        /// <summary>
        /// IFC比較パラメータの情報
        /// </summary>
        internal class ParamEntry
        {
            internal DiffCommon.EnumParamType ParamType;

            internal string ParamName;

            internal object Value;

            /// <summary>
            /// Filled from the constructor's modify argument; the callers below pass it
            /// positionally as true for the GUID and shape entries.
            /// </summary>
            internal bool IsFixed;

            internal DiffTool.EnumKind Kind;

            /// <summary>
            /// Filled from the constructor's _IfcSort argument, which none of the calls in this
            /// file set.
            /// </summary>
            internal bool IsOptional;

            /// <summary>
            /// ユーザーが編集できる値か
            /// </summary>
            internal bool IsEnabled;

            /// <summary>
            /// IFCPropertyが使用するKey
            /// </summary>
            internal DiffCommon.EnumIfcKind ValueType;


            /// <summary>
            /// IFCの比較（基礎用）
            /// </summary>
            internal ParamEntry(string propName, System.Collections.Generic.Dictionary<string, DiffTool.Data.IFCProperty> data, DiffCommon.EnumIfcKind kind, DiffCommon.EnumParamType paramType, DiffTool.EnumKind _kind = DiffTool.EnumKind.no, bool modify = false, bool _IfcSort = false, bool editable = true)
            {
                // The dictionary-based constructors store the value that is looked up for
                // propName, not the dictionary itself. Which lookup runs depends on the
                // dictionary's declared element type.
                this.ParamName = propName;

                object value = DiffTool.IfcPropertyExtensions.Get_IFCProperty(data, propName, kind);
                this.Value = value;
                this.IsFixed = modify;
                this.ParamType = paramType;
                this.Kind = _kind;
                this.IsOptional = _IfcSort;
                IsEnabled = editable;
                ValueType = kind;

            }

            /// <summary>
            /// どうでもいい値の格納用
            /// </summary>
            internal ParamEntry(string propName, object data, DiffCommon.EnumIfcKind kind, DiffCommon.EnumParamType paramType, DiffTool.EnumKind _kind = DiffTool.EnumKind.no, bool modify = false, bool _IfcSort = false, bool editable = true)
            {
                // Overload resolution picks this constructor whenever the second argument is
                // neither of the two dictionary types, so strings, ints and doubles land here and
                // are stored exactly as given (value types boxed). A dictionary passed with the
                // static type object would also land here and be stored whole instead of being
                // looked up.
                this.ParamName = propName;
                this.Value = data;
                this.IsFixed = modify;
                this.ParamType = paramType;
                this.Kind = _kind;
                this.IsOptional = _IfcSort;
                IsEnabled = editable;
                ValueType = kind;

            }

            /// <summary>
            /// GDLの比較（杭）
            /// </summary>
            internal ParamEntry(string propName, System.Collections.Generic.Dictionary<string, DiffTool.Data.GDLParameter> data, DiffCommon.EnumIfcKind kind, DiffCommon.EnumParamType paramType, DiffTool.EnumKind _kind = DiffTool.EnumKind.no, bool modify = false, bool _IfcSort = false, bool editable = true)
            {
                this.ParamName = propName;

                // Same as the property-dictionary constructor, except that the value is read
                // through Get_Property from the GDL parameter dictionary.
                object value = DiffTool.IfcPropertyExtensions.Get_Property(data, propName, kind);
                this.Value = value;
                this.IsFixed = modify;
                this.ParamType = paramType;
                this.Kind = _kind;
                this.IsOptional = _IfcSort;
                IsEnabled = editable;
                ValueType = kind;

            }

            /// <summary>
            /// Wraps the single value in a new one-element array on every read.
            /// </summary>
            internal object[] Values
            {
                get
                {
                    // Writing into the returned array does not change Value, because each read
                    // builds a fresh array.
                    return new object[] { Value };
                }
            }
        }


        /// <summary>
        /// 座標
        /// </summary>
        internal partial class ElementSnapshot
        {
            internal double Dim1;
            internal double Dim2;
            internal double Dim3;
            internal double Dim4;

            internal double Dim5;
            internal double Dim6;
            internal double Dim7;
            internal double Dim8;
            internal double Dim9;
            internal double Dim10;
            internal double Extent;
            internal double Depth;

            internal DiffTool.TekkotsuType ElementType;
            internal DiffTool.EnumTekkotsuShape JointShape;
            internal bool IsMirrored;

            internal ElementSnapshot(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4, double x5, double y5, double x6, double y6, DiffTool.TekkotsuType _type, DiffTool.EnumTekkotsuShape _shape, bool isMae)
            {
                // The six x/y pairs are stored in order: x1,y1 go to Dim1,Dim2 and so on up to
                // x5,y5 into Dim9,Dim10. The sixth pair goes to Extent and Depth, not to further
                // Dim fields.
                Dim1 = x1;
                Dim2 = y1;
                Dim3 = x2;
                Dim4 = y2;
                Dim5 = x3;
                Dim6 = y3;
                Dim7 = x4;
                Dim8 = y4;
                Dim9 = x5;
                Dim10 = y5;
                Extent = x6;
                Depth = y6;
                ElementType = _type;
                JointShape = _shape;
                IsMirrored = isMae;
            }

        }


        /// <summary>
        /// GDLまたはIFCパラメータから、要素データ作成
        /// </summary>
        internal static bool FillFoundationParams(GarroLor.FileFormat.Polygon3DArrayxStructure poly, GarroLor.FileFormat.FFFSTAxStructure st, GarroLor.FileFormat.FFFHAIxStructure ha, ref DiffBuilder.DiffMember member)
        {
            // Reads the story index from the first end's third axis index, so member.Ends must
            // have at least one entry. This value drives both the floor-relative Z adjustment and
            // the integer LEVEL entries.
            int iStB = member.Ends[0].AxisIndices.Item3;

            // Looked up even when it goes unused; it is subtracted from Z only when iStB is
            // greater than 1. ha.NodeID must index into KeiNode.
            double floorHightDouble = JobData.KeiNode[ha.NodeID].PosiZ;

            //符号から、末尾の識別文字列を削除
            string symbol = SbimExtensions.GetGDLName(st).Replace(SbimExtensions.Isitu, "");

            // The pile solids come from a separate lookup by the member's GUID and the pile CAD
            // line ID. The foundation outline used for geometry comes from poly instead. A null
            // result leaves the pile count at 0 and skips the whole pile section at the end.
            Polygon3DArrayxStructure solids = DiffBuilder.FindPolygon(member.Guid, CadLineID.KuiID);

            //削除するためのキー
            DiffTool.EnumKind kind = DiffTool.EnumKind.基礎;

            ParamEntry prop;

            DiffCommon.EnumParamType param;


            //符号
            param = DiffCommon.EnumParamType.部材の符号;
            // Both the editable symbol entry and the read-only number entry take their value from
            // st.Fugo.
            prop = new ParamEntry(Settei.Fugo, st.Fugo, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);

            prop = new ParamEntry(Settei.BuzaiNo, st.Fugo, DiffCommon.EnumIfcKind.stringKind, param, kind, editable: false);
            // Set after construction because this call does not pass modify, which would otherwise
            // leave IsFixed false.
            prop.IsFixed = true;
            member.ParameterList.Add(prop);




            //基礎名
            prop = new ParamEntry(Settei.BuzaiKeisyoNo, symbol, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);

            //杭の本数
            int pileCount = 0;

            if (solids != null)
            {
                SetDataClass.SearchJobDataFFhai(poly.HaiRec);
                // The pile count is one less than the solid count because solid [0] is not a pile;
                // the pile loop below likewise starts at index 1. A model with solids for the
                // footing and three piles gives 4 - 1 = 3.
                pileCount = solids.Solids.Count() - 1;
            }

            // Stored as an int entry under Settei.Type; with no pile solids it stays 0, which is
            // the same value BuildParamList writes for this name.
            prop = new ParamEntry(Settei.Type, pileCount, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);


            //座標
            DiffCommon.Vector3 point;
            //計算できないため、先に回転角度を求める
            double angle, WidthX, WidthY, WidthZ;

            // Centre, angle and widths must be computed before the location, rotation and section
            // parameters are added, because all of them read these outputs.
            ComputeSectionGeometry(poly, st, out point, out angle, out WidthX, out WidthY, out WidthZ);

            // Only records on a story above the first have the floor height subtracted, so Z
            // becomes relative to that floor. On the first story Z stays absolute.
            if (iStB > 1)
            {
                // Worked example: a centre at Z = 3500 on story 2 whose floor node is at 3000 is
                // written as 500, while the same point on story 1 stays 3500.
                point.Z = point.Z - floorHightDouble;
            }

            //レベル
            param = DiffCommon.EnumParamType.部材のレベル;
            // The level is stored zero-based, one less than the story index read from the first
            // end.
            prop = new ParamEntry("LEVEL", iStB - 1, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);


            param = DiffCommon.EnumParamType.部材のXY座標;
            // X and Y come from the outline centre found by ComputeSectionGeometry, not from any
            // node of the member.
            prop = new ParamEntry(Settei.LocX, point.X, DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry(Settei.LocY, point.Y, DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);

            //回転
            param = DiffCommon.EnumParamType.部材の回転;
            // The angle comes back from the outline in degrees and is stored in radians, so a 90°
            // foundation is written as about 1.5708.
            prop = new ParamEntry(Settei.Angle, GeometryUtil.ToRadians(angle), DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);


            //断面寸法
            param = DiffCommon.EnumParamType.断面寸法;


            // These two entries come from BB1 and BB2. For the type 1 branch and the final else
            // branch, a second WIDTH1 entry taken from FH1 is added further down, so the list can
            // hold WIDTH1 twice with different sources.
            prop = new ParamEntry("WIDTH1", st.BB1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);

            prop = new ParamEntry("WIDTH2", st.BB2, DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);

            // A second "LEVEL" entry holds the Z height as a double, kept apart from the integer
            // story index by its value kind.
            param = DiffCommon.EnumParamType.部材のレベル;
            prop = new ParamEntry("LEVEL", point.Z, DiffCommon.EnumIfcKind.doubleKind, param, kind);
            member.ParameterList.Add(prop);






            //配筋情報
            param = DiffCommon.EnumParamType.配筋情報;
            // Each bar group is written as a pair: an int entry from a …NUM field and then a
            // string entry from the matching …KEI field. The names and their order match the rebar
            // block in BuildParamList, so entries from the two paths carry the same names.
            prop = new ParamEntry("YUNI", st.UKIN.YNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("YUKI", st.UKIN.YKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);

            prop = new ParamEntry("TUNI", st.UKIN.TNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("TUKI", st.UKIN.TKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);


            prop = new ParamEntry("NUNI", st.UKIN.NNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("NUKI", st.UKIN.NKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);


            // The second three pairs come from DKIN rather than UKIN and use the S-prefixed names.
            prop = new ParamEntry("YSUNI", st.DKIN.YNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("YSKI", st.DKIN.YKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);

            prop = new ParamEntry("TSUNI", st.DKIN.TNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("TSKI", st.DKIN.TKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);

            prop = new ParamEntry("SUNI", st.DKIN.NNUM, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("SUKI", st.DKIN.NKEI, DiffCommon.EnumIfcKind.stringKind, param, kind);
            member.ParameterList.Add(prop);




            //断面寸法
            param = DiffCommon.EnumParamType.断面寸法;


            // The section widths written depend on the foundation type code and must match the
            // branch in ComputeSectionGeometry for the same code, which fills WidthX, WidthY and
            // WidthZ.
            if (st.Type == 1)
            {
                //基礎スラブ
                prop = new ParamEntry("WIDTH1", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);



            }
            else if (st.Type == 11)
            {
                // For type 11, ComputeSectionGeometry sets WidthX to st.Aki. With Aki = 300, for
                // example, WIDTH3 is written as 300 and WIDTH is taken from FH1.
                prop = new ParamEntry("WIDTH", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH3", WidthX, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

            }
            else if (st.Type == 31)
            {
                //基礎柱
                prop = new ParamEntry("WIDTH", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                // Type 31 is the only branch that writes WIDTH5, and it is also the only geometry
                // case that fills WidthZ.
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH3", WidthX, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH4", WidthY, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH5", WidthZ, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);
            }
            else if (st.Type == 12 || st.Type == 21 || st.Type == 32 || st.Type == 33 || st.Type == 41)
            {
                // Type 33 shares its geometry case with 31 but lands here, so only WIDTH3 and
                // WIDTH4 are written and its zero WidthZ is never stored.
                prop = new ParamEntry("WIDTH", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH3", WidthX, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH4", WidthY, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

            }
            else if (st.Type == 71 || st.Type == 101)
            {
                // Types 71 and 101 get a single computed width, matching their geometry case,
                // which fills only WidthX.
                prop = new ParamEntry("WIDTH", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH3", WidthX, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);
            }
            else
            {
                //布基礎
                prop = new ParamEntry("WIDTH1", st.FH1, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                // Every type code not listed above ends up here, including those handled by the
                // default geometry case. This branch reads record fields only, so the zero widths
                // left by that case are never written.
                member.ParameterList.Add(prop);

                prop = new ParamEntry("WIDTH2", st.FH2, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("CENTERX", st.CX, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                prop = new ParamEntry("CENTERY", st.CY, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                member.ParameterList.Add(prop);

                // The two entries under these names are always written as 0.0 and are not read
                // from the record.
                member.ParameterList.Add(new ParamEntry(Settei.TekipX, 0.0, DiffCommon.EnumIfcKind.doubleKind, param, kind));
                member.ParameterList.Add(new ParamEntry(Settei.TekipY, 0.0, DiffCommon.EnumIfcKind.doubleKind, param, kind));


            }




            //部材かぶり
            param = DiffCommon.EnumParamType.部材のかぶり;
            // The (int) cast truncates any fractional part toward zero, so 70.6 would be stored as
            // 70.
            prop = new ParamEntry("COV_COM", (int)ha.Cover.Com, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("COV_TOP", (int)ha.Cover.Top, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);
            prop = new ParamEntry("COV_BTM", (int)ha.Cover.Btm, DiffCommon.EnumIfcKind.intKind, param, kind);
            member.ParameterList.Add(prop);

            //部材その他パラメータ
            param = DiffCommon.EnumParamType.部材その他;


            // The GUID and shape entries are added as fixed and not editable, so the comparison
            // lists them but the user cannot change them.
            prop = new ParamEntry(Settei.IFC_GUID, Settei.GenerateGUID, DiffCommon.EnumIfcKind.stringKind, param, kind, true, editable: false);
            member.ParameterList.Add(prop);

            // Type 1 uses one shape name and every other type uses the other.
            prop = new ParamEntry(Settei.Fugo, st.Type == 1 ? Settei.MukiShapeName : Settei.KinShapeName, DiffCommon.EnumIfcKind.stringKind, param, kind, true, editable: false);
            // Settei.Fugo is used a second time here, now under the 部材その他 group with a shape name
            // as its value. The two entries share a name and differ by parameter type.
            member.ParameterList.Add(prop);



            // From here on every parameter is tagged as a pile, so pile entries can be told apart
            // from foundation entries in the same list.
            kind = DiffTool.EnumKind.杭;

            // The placement record is looked up once before the loop, so every pile gets the same
            // level, computed as that record's level plus its Z offset.
            if (solids != null)
            {
                // The result of this lookup is read inside the loop, so it must not be null
                // whenever pile solids exist.
                FFFHAIxStructure haiSet = SetDataClass.SearchJobDataFFhai(poly.HaiRec);

                // Index 0 is skipped so that only the pile solids are visited, which keeps the
                // number of pile parameter sets equal to the pile count written above. Each pass
                // appends another full set under the same names, so one foundation record carries
                // one repeated block per pile.
                for (int i = 1; i < solids.Solids.Count(); i++)
                {

                    //全杭分ループさせる

                    //符号
                    string fugo = st.Fugo;

                    param = DiffCommon.EnumParamType.部材の符号;
                    // Every pile carries the foundation's own st.Fugo as its symbol, so piles
                    // under the same foundation cannot be told apart by this entry.
                    prop = new ParamEntry("SYMBOL", fugo, DiffCommon.EnumIfcKind.stringKind, param, kind);
                    member.ParameterList.Add(prop);




                    //レベル
                    param = DiffCommon.EnumParamType.部材のレベル;
                    // Each pile receives the same zero-based story index as the foundation.
                    prop = new ParamEntry("LEVEL", iStB - 1, DiffCommon.EnumIfcKind.intKind, param, kind);
                    member.ParameterList.Add(prop);


                    //座標
                    param = DiffCommon.EnumParamType.部材のXY座標;

                    // Point [2] of each pile solid is taken as the pile position; only X and Y are
                    // kept as parameters, and the level comes from the placement record below.
                    point = SbimExtensions.ToXYZ(solids.Solids[i].Points[2]);
                    // Each pile solid must have at least three points for index 2 to exist.
                    prop = new ParamEntry(Settei.LocX, point.X, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);
                    prop = new ParamEntry(Settei.LocY, point.Y, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);


                    //断面寸法
                    param = DiffCommon.EnumParamType.断面寸法;


                    // The record holds a diameter and the comparison parameter is a half of it, so
                    // a value of 1200 is written as 600.
                    prop = new ParamEntry("DFDP", st.KEI / 2d, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);

                    // The length and depth entries are copied unchanged from the record, with no
                    // halving or unit conversion.
                    prop = new ParamEntry("DUIL", st.KUIL, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);

                    prop = new ParamEntry("DUID", st.KUIDep, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);




                    //レベル
                    param = DiffCommon.EnumParamType.部材のレベル;
                    prop = new ParamEntry("LEVEL", haiSet.Level.LevelValue + haiSet.Offset.Z, DiffCommon.EnumIfcKind.doubleKind, param, kind);
                    member.ParameterList.Add(prop);






                    //杭製品

                    GarroLor.SetDataClass.SetKUIstaData(st.Fugo);
                }
            }

            // This is the only return in the method and it returns true, so callers cannot use the
            // result to detect a problem.
            return true;
        }



        /// <summary>
        /// IFCまたはGDLパラメータから、要素データ作成
        /// </summary>
        internal static List<ParamEntry> BuildParamList(DiffTool.DataObject dataObj, bool isKui)
        {
            // Returns the parameters for one object only. Unlike FillFoundationParams, which
            // appends one block per pile, a pile here produces a single set.
            List<ParamEntry> cBuzais = new List<ParamEntry>();

            if (!isKui)
            {
                DiffTool.EnumKind kind = DiffTool.EnumKind.基礎;

                DiffCommon.EnumParamType param;

                //符号
                param = DiffCommon.EnumParamType.部材の符号;


                // Both the editable symbol and the read-only number come from dataObj.ID,
                // mirroring the record path's use of st.Fugo for both.
                cBuzais.Add(new ParamEntry(Settei.Fugo, dataObj.ID, DiffCommon.EnumIfcKind.stringKind, param, kind));

                cBuzais.Add(new ParamEntry(Settei.BuzaiNo, dataObj.ID, DiffCommon.EnumIfcKind.stringKind, param, kind, editable: false) { IsFixed = true });

                cBuzais.Add(new ParamEntry(Settei.BuzaiKeisyoNo, dataObj.libraryName, DiffCommon.EnumIfcKind.stringKind, param, kind));

                //杭の本数
                cBuzais.Add(new ParamEntry(Settei.Type, 0, DiffCommon.EnumIfcKind.intKind, param, kind));


                //レベル
                param = DiffCommon.EnumParamType.部材のレベル;
                // FloorIndex is stored as it is read, whereas the record path subtracts 1 from its
                // story index.
                cBuzais.Add(new ParamEntry("LEVEL", dataObj.FloorIndex, DiffCommon.EnumIfcKind.intKind, param, kind));


                //座標
                param = DiffCommon.EnumParamType.部材のXY座標;
                cBuzais.Add(new ParamEntry(Settei.LocX, dataObj.Position.X, DiffCommon.EnumIfcKind.doubleKind, param, kind));
                cBuzais.Add(new ParamEntry(Settei.LocY, dataObj.Position.Y, DiffCommon.EnumIfcKind.doubleKind, param, kind));


                //回転
                param = DiffCommon.EnumParamType.部材の回転;

                // The angle is stored with no conversion, whereas the record path converts its
                // angle from degrees to radians before storing it.
                cBuzais.Add(new ParamEntry(Settei.Angle, dataObj.Angle, DiffCommon.EnumIfcKind.doubleKind, param, kind));


                //断面寸法
                param = DiffCommon.EnumParamType.断面寸法;



                // These WIDTH1 and WIDTH2 entries are added without checking for the key, so they
                // may appear twice when the key check below also adds them.
                cBuzais.Add(new ParamEntry("WIDTH1", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                cBuzais.Add(new ParamEntry("WIDTH2", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));


                param = DiffCommon.EnumParamType.部材のレベル;
                // This double LEVEL entry is looked up in the GDL dictionary. The int LEVEL entry
                // above comes from FloorIndex, so the two are told apart by their value kind.
                cBuzais.Add(new ParamEntry("LEVEL", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));








                //配筋情報
                param = DiffCommon.EnumParamType.配筋情報;
                // These are the same rebar names in the same order as the record path, but each
                // value is looked up in GDLParameters.
                cBuzais.Add(new ParamEntry("YUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("YUKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));

                cBuzais.Add(new ParamEntry("TUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("TUKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));


                cBuzais.Add(new ParamEntry("NUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("NUKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));



                cBuzais.Add(new ParamEntry("YSUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("YSKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));

                cBuzais.Add(new ParamEntry("TSUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("TSKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));

                cBuzais.Add(new ParamEntry("SUNI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("SUKI", dataObj.GDLParameters, DiffCommon.EnumIfcKind.stringKind, param, kind));





                //断面寸法
                param = DiffCommon.EnumParamType.断面寸法;



                // Section widths vary by foundation type, so only the keys that exist on the
                // object are added; this avoids entries for widths that the type does not have.
                if (dataObj.GDLParameters.ContainsKey("WIDTH"))
                    cBuzais.Add(new ParamEntry("WIDTH", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                // ContainsKey requires GDLParameters to be non-null; on a null dictionary these
                // checks throw.
                if (dataObj.GDLParameters.ContainsKey("WIDTH1"))
                    cBuzais.Add(new ParamEntry("WIDTH1", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("WIDTH2"))
                    cBuzais.Add(new ParamEntry("WIDTH2", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("WIDTH3"))
                    cBuzais.Add(new ParamEntry("WIDTH3", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("WIDTH4"))
                    cBuzais.Add(new ParamEntry("WIDTH4", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("WIDTH5"))
                    cBuzais.Add(new ParamEntry("WIDTH5", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("CENTERX"))
                    cBuzais.Add(new ParamEntry("CENTERX", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey("CENTERY"))
                    cBuzais.Add(new ParamEntry("CENTERY", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey(Settei.TekipX))
                    cBuzais.Add(new ParamEntry(Settei.TekipX, dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                if (dataObj.GDLParameters.ContainsKey(Settei.TekipY))
                    cBuzais.Add(new ParamEntry(Settei.TekipY, dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));


                //部材かぶり
                param = DiffCommon.EnumParamType.部材のかぶり;
                // The cover values are read from IFCProperties rather than GDLParameters.
                cBuzais.Add(new ParamEntry("COV_COM", dataObj.IFCProperties, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("COV_TOP", dataObj.IFCProperties, DiffCommon.EnumIfcKind.intKind, param, kind));

                cBuzais.Add(new ParamEntry("COV_BTM", dataObj.IFCProperties, DiffCommon.EnumIfcKind.intKind, param, kind));

                //部材その他パラメータ
                param = DiffCommon.EnumParamType.部材その他;

                // Both entries here are fixed and not editable, matching the GUID and shape
                // entries in the record path.
                cBuzais.Add(new ParamEntry(DiffCommon.Settei.IFC_GUID, dataObj.IFCProperties, DiffCommon.EnumIfcKind.stringKind, param, kind, true, editable: false));

                cBuzais.Add(new ParamEntry(Settei.Fugo, dataObj.IFCProperties, DiffCommon.EnumIfcKind.stringKind, param, kind, true, editable: false));

                // SYUBETU has no counterpart in FillFoundationParams, so lists from the two paths
                // differ by this one entry.
                cBuzais.Add(new ParamEntry("SYUBETU", dataObj.IFCProperties, DiffCommon.EnumIfcKind.intKind, param, kind, true, editable: false));
            }
            else
            {
                DiffTool.EnumKind kind = DiffTool.EnumKind.杭;

                DiffCommon.EnumParamType param;

                //符号
                param = DiffCommon.EnumParamType.部材の符号;
                // The pile symbol comes from IFCProperties, while the record path copies the
                // foundation's st.Fugo into it.
                cBuzais.Add(new ParamEntry("SYMBOL", dataObj.IFCProperties, DiffCommon.EnumIfcKind.stringKind, param, kind));



                //レベル
                param = DiffCommon.EnumParamType.部材のレベル;
                cBuzais.Add(new ParamEntry("LEVEL", dataObj.FloorIndex, DiffCommon.EnumIfcKind.intKind, param, kind));


                //座標
                param = DiffCommon.EnumParamType.部材のXY座標;
                cBuzais.Add(new ParamEntry(Settei.LocX, dataObj.Position.X, DiffCommon.EnumIfcKind.doubleKind, param, kind));
                cBuzais.Add(new ParamEntry(Settei.LocY, dataObj.Position.Y, DiffCommon.EnumIfcKind.doubleKind, param, kind));


                //断面寸法
                param = DiffCommon.EnumParamType.断面寸法;


                // DFDP is taken as stored, while the record path writes half of st.KEI under the
                // same name.
                cBuzais.Add(new ParamEntry("DFDP", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                cBuzais.Add(new ParamEntry("DUIL", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

                cBuzais.Add(new ParamEntry("DUID", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));




                //レベル
                param = DiffCommon.EnumParamType.部材のレベル;
                cBuzais.Add(new ParamEntry("LEVEL", dataObj.GDLParameters, DiffCommon.EnumIfcKind.doubleKind, param, kind));

            }

            // The list is new on every call and belongs to the caller.
            return cBuzais;
        }


        /// <summary>
        /// 断面の点から、図形の中心・回転角度・各幅を求める
        /// </summary>
        internal static void ComputeSectionGeometry(Polygon3DArrayxStructure poly, FFFSTAxStructure st, out Vector3 center, out double angle, out double widthX, out double widthY, out double widthZ)
        {
            //初期化
            center = new Vector3(0d, 0d, 0d);
            // Cases that do not assign a width leave it at 0, and the angle stays 0 in case 11.
            angle = 0d;
            widthX = 0d;
            widthY = 0d;
            widthZ = 0d;


            //トータル点リスト
            List<Vector3> pSolid = poly.Solids[1].Points.Select(ax => SbimExtensions.ToXYZ(ax)).ToList();

            // pSolid comes from Solids[1], the second solid, and each case indexes it directly.
            // Case 1 needs at least 3 points, case 11 needs 4, the default case needs 5, cases
            // 12/21/32 need 6, and cases 31/33/41/71/101 need 7.
            switch (st.Type)
            {
                // Worked example: with [1] = (0,0,0) and [2] = (2000,0,0) the centre is
                // (1000,0,0). The widths stay 0 because the caller's type 1 branch writes only
                // FH1.
                case 1:
                    //[1]と[2]の中点を求めて、図形の中心にする
                    center = (pSolid[1] + pSolid[2]) / 2d;

                    //[1]と[2]のX,Y座標から、Z軸の回転角度を求める。
                    angle = PlanarGeometry.Angle(pSolid[1], pSolid[2]);
                    break;

                // st.Aki is used for both offsets and also becomes widthX. The angle is not set,
                // so a type 11 foundation is always written with rotation 0.
                case 11:
                    //立ち上がりの中心が0点
                    Vector3 baseCenter = PlanarGeometry.OffsetPointByVector(pSolid[3], pSolid[3], pSolid[2], st.Aki);

                    //立ち上がりの中心から図形の中心を求める
                    center = PlanarGeometry.OffsetPointByVector(baseCenter, pSolid[3], pSolid[1], st.Aki);

                    widthX = st.Aki;

                    break;

                // Worked example for the shared centre: corners [1] = (0,0,0), [3] = (0,1000,0),
                // [4] = (1000,1000,0) and [6] = (1000,0,0) average to (500,500,0).
                case 31:
                case 33:
                    // The centre is the average of the four corner points [1], [3], [4] and [6].
                    center = (pSolid[1] + pSolid[3] + pSolid[4] + pSolid[6]) / 4d;

                    // Both 31 and 33 take their rotation from the [1]→[6] edge.
                    angle = PlanarGeometry.Angle(pSolid[1], pSolid[6]);

                    double dist;
                    Vector3 bottomMid, topMid;

                    if (st.Type == 31)
                    {
                        // OffsetPoint is given half the [1]–[6] distance along [1]→[6] to form
                        // bottomMid, and the next step does the same with [3]–[4] to form topMid.
                        dist = pSolid[1].DistanceTo(pSolid[6]) / 2d;
                        bottomMid = PlanarGeometry.OffsetPoint(pSolid[1], pSolid[1], pSolid[6], dist);

                        dist = pSolid[3].DistanceTo(pSolid[4]) / 2d;
                        topMid = PlanarGeometry.OffsetPoint(pSolid[3], pSolid[3], pSolid[4], dist);

                        // The top midpoint is moved toward [3] by the distance from point [2] to
                        // the line between the two midpoints. The three widths are then measured
                        // from the moved point.
                        dist = PlanarGeometry.DistanceToLine(topMid, bottomMid, pSolid[2]);
                        topMid = PlanarGeometry.OffsetPoint(topMid, topMid, pSolid[3], dist);

                        widthX = topMid.DistanceTo(pSolid[2]);
                        widthY = topMid.DistanceTo(pSolid[3]);
                        widthZ = topMid.DistanceTo(pSolid[1]);
                    }
                    else
                    {
                        // For type 33, the point built from [1]→[6] is then offset toward [1] by
                        // half the [3]–[4] distance. widthZ is left at 0, which does no harm
                        // because the caller writes WIDTH5 only for type 31.
                        double halfDist = pSolid[1].DistanceTo(pSolid[6]) / 2d;
                        Vector3 mid = PlanarGeometry.OffsetPoint(pSolid[1], pSolid[1], pSolid[6], halfDist);

                        halfDist = pSolid[3].DistanceTo(pSolid[4]) / 2d;
                        mid = PlanarGeometry.OffsetPoint(mid, mid, pSolid[1], halfDist);

                        widthX = mid.DistanceTo(pSolid[1]);
                        widthY = mid.DistanceTo(pSolid[2]);
                    }

                    break;

                case 12:
                case 21:
                case 32:
                    //Z=0の中点
                    Vector3 zero = (pSolid[3] + pSolid[4]) / 2d;

                    center = (pSolid[1] + pSolid[2] + pSolid[5] + zero) / 4d;

                    //回転角度を求める。
                    angle = PlanarGeometry.Angle(pSolid[1], pSolid[5]);

                    j_widths:
                    widthX = zero.DistanceTo(pSolid[3]);
                    // Because zero is the midpoint of [3] and [4], both widths come out as half
                    // their distance. For example, [3] = (0,0,0) and [4] = (800,0,0) give widthX =
                    // widthY = 400.
                    widthY = zero.DistanceTo(pSolid[4]);

                    break;

                case 41:
                    // The point indices used depend on the direction text, because the outline is
                    // laid out differently for each direction.
                    if (st.DXY == StringTable.DirectionText())
                    {
                        // Matched direction: the centre averages [1], [3], [4] and [6], and the
                        // widths are measured to [3] and [2].
                        center = (pSolid[1] + pSolid[3] + pSolid[4] + pSolid[6]) / 4d;

                        double half = pSolid[3].DistanceTo(pSolid[4]) / 2d;
                        Vector3 basePoint = PlanarGeometry.OffsetPoint(pSolid[3], pSolid[3], pSolid[4], half);

                        half = pSolid[1].DistanceTo(pSolid[6]) / 2d;
                        basePoint = PlanarGeometry.OffsetPoint(basePoint, basePoint, pSolid[3], half);

                        widthX = basePoint.DistanceTo(pSolid[3]);
                        widthY = basePoint.DistanceTo(pSolid[2]);
                    }
                    else
                    {
                        // Other direction: the centre averages [1], [2], [4] and [5], and the base
                        // point is built from [4]→[5] and [2]–[1].
                        center = (pSolid[1] + pSolid[2] + pSolid[4] + pSolid[5]) / 4d;

                        double half = pSolid[4].DistanceTo(pSolid[5]) / 2d;
                        Vector3 basePoint = PlanarGeometry.OffsetPoint(pSolid[4], pSolid[4], pSolid[5], half);

                        half = pSolid[2].DistanceTo(pSolid[1]) / 2d;
                        basePoint = PlanarGeometry.OffsetPoint(basePoint, basePoint, pSolid[4], half);

                        widthX = basePoint.DistanceTo(pSolid[3]);
                        widthY = basePoint.DistanceTo(pSolid[4]);
                    }

                    // The rotation always follows the edge [1]→[6], whichever direction branch was
                    // taken.
                    angle = PlanarGeometry.Angle(pSolid[1], pSolid[6]);

                    break;

                case 71:
                case 101:

                    // The centre is the average of points [2], [3], [6] and [5]; with corners at
                    // (0,0,0), (1000,0,0), (1000,600,0) and (0,600,0) it is (500,300,0).
                    center = (pSolid[2] + pSolid[3] + pSolid[6] + pSolid[5]) / 4d;

                    // When the direction is not the one matched, the edge angle is turned back by
                    // 90°, so an edge at 90° gives 0°.
                    angle = st.DXY == StringTable.DirectionText() ? PlanarGeometry.Angle(pSolid[2], pSolid[3]) : PlanarGeometry.Angle(pSolid[2], pSolid[3]) - 90d;

                    // The single width is the distance from point [1] to the line through [2] and
                    // [6].
                    widthX = PlanarGeometry.DistanceToLine(pSolid[2], pSolid[6], pSolid[1]);

                    break;

                default:
                    //三角基礎とかのようなとき
                    center = (pSolid[1] + pSolid[2] + pSolid[3] + pSolid[4]) / 4d;

                    // The rotation follows the [1]→[2] edge as in case 1, and all three widths
                    // stay 0, so types reaching this case rely on the caller's else branch, which
                    // reads widths from the record.
                    angle = PlanarGeometry.Angle(pSolid[1], pSolid[2]);
                    break;

            }

        }

    }
}
