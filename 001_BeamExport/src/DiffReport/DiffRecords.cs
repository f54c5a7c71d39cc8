/*
 * Defines the records used to compare structural members between two models and to write the
 * results out as text. ParamEntry holds one compared parameter: a stored Value and the candidate
 * Values it is checked against. BuzaiRecord and BuzaiChange each group a list of ParamEntry for
 * one member, and their counts and checks depend on ParamEntry.IsEqual. IsEqual reads its
 * tolerance from BeamExport.DiffContext.CurrentParams each time it runs, so results follow the
 * current settings. Each ToDiffText builds rows with AppendField and appends one ParamEntry line
 * per parameter after its own header row. BuzaiChange reaches ModelViewer elements through two
 * stored indexes, where -1 means there is no element on that side.
 */
using System.Collections.Generic;
using DiffCommon;
using System.Text;
using System.Linq;
using static DiffReport.SpreadHelpers;

namespace DiffReport
{

    /// <summary>
    /// 差分検討用の各種クラス
    /// </summary>
    class DiffRecords
    {
        #region 差分検討モジュールの各種クラス

        /// <summary>
        /// 差分検討用部材リストに保持する部材情報
        /// </summary>
        internal class BuzaiRecord
        {
            /// <summary>
            /// Prefix and suffix are joined with no separator, so prefix "G" and suffix "1" give
            /// "G1"; a null part adds nothing to the result.
            /// </summary>
            internal string TypeName { get { return this.TypePrefix + this.TypeSuffix; } }
            internal DiffCommon.EnumBuzaiType BuzaiType { get; set; }
            internal string TypePrefix { get; set; }
            internal string TypeSuffix { get; set; }
            internal DiffCommon.EnumState State { get; set; }
            internal bool IsSectionFlag { get; set; }
            internal bool IsRebarFlag { get; set; }
            internal bool IsSteelFlag { get; set; }
            /// <summary>
            /// SizeParams, RebarParams and SteelParams below filter this list each time they are
            /// read. Params must be set before they are read, because Where throws on a null
            /// source.
            /// </summary>
            internal List<DiffRecords.ParamEntry> Params { get; set; }
            /// <summary>
            /// Each read returns a new filtered list, so adding to or removing from it leaves
            /// Params unchanged.
            /// </summary>
            internal List<DiffRecords.ParamEntry> SizeParams { get { return this.Params.Where(i => i.ParamType == EnumParamType.断面寸法).ToList(); } }
            internal List<DiffRecords.ParamEntry> RebarParams { get { return this.Params.Where(i => i.ParamType == EnumParamType.配筋情報).ToList(); } }
            internal List<DiffRecords.ParamEntry> SteelParams { get { return this.Params.Where(i => i.ParamType == EnumParamType.鉄骨強度).ToList(); } }

            /// <summary>
            /// 部材情報コンストラクタ
            /// </summary>
            /// <param name="ty">部材種別</param>
            /// <param name="tyName">部材型式</param>
            /// <param name="tyNo">部材型式番号</param>
            /// <param name="pSt">部材状態</param>
            /// <param name="_inputParams">入力条件群</param>
            internal BuzaiRecord(DiffCommon.EnumBuzaiType ty, string tyName, string tyNo, DiffCommon.EnumState pSt, bool isSection, bool isRebar, bool isSteel, List<DiffRecords.ParamEntry> _inputParams)
            {
                // The parameter list is stored as the reference passed in. Unlike BuzaiChange, a
                // null list is not replaced with an empty one here.
                this.BuzaiType = ty;
                this.TypePrefix = tyName;
                this.TypeSuffix = tyNo;
                this.State = pSt;
                this.IsSectionFlag = isSection;
                this.IsRebarFlag = isRebar;
                this.IsSteelFlag = isSteel;
                this.Params = _inputParams;
            }
            internal string ToDiffText()
            {
                StringBuilder sb = new StringBuilder();
                
                // The false argument appears to start a row without a leading separator, and later
                // AppendField calls add a comma before their field. The header carries the count of
                // unequal parameters, while the lines after it list every parameter.
                AppendField(sb, this.BuzaiType.ToText(), false);
                AppendField(sb, this.TypePrefix);
                AppendField(sb, this.TypeSuffix);
                AppendField(sb, this.State.ToText());
                AppendField(sb, this.IsSectionFlag);
                AppendField(sb, this.IsRebarFlag);
                AppendField(sb, this.IsSteelFlag);
                // IsEqual is evaluated for every entry at export time using the current tolerance.
                // For example, three parameters of which one differs give a count of 1.
                var temp = this.Params.Where(i => !i.IsEqual).ToList();
                AppendField(sb, temp.Count);
                sb.AppendLine();
                // Lines follow the order of Params, with one ParamEntry.ToDiffText line for each
                // entry.
                this.Params.ForEach(i =>
                {
                    sb.AppendLine(i.ToDiffText());
                });

                return sb.ToString();
            }
        }

        /// <summary>
        /// 差分検討用モデル要素に保持する部材情報。
        /// </summary>
        internal class BuzaiChange
        {

            /// <summary>
            /// indexSb indexes ModelViewer.Members and indexRvtAc indexes
            /// ModelViewer.SecondaryMembers. A value of -1 means there is no element on that side;
            /// BuzaiSb, BuzaiRvtAc, MarkBuzaiChanged and MatchesIndex all depend on this rule.
            /// </summary>
            private int indexSb;
            private int indexRvtAc;

            internal DiffCommon.EnumBuzaiType BuzaiType { get; set; }
            internal string Name { get; set; }
            internal string Code { get; set; }
            internal DiffCommon.EnumState State { get; set; }
            internal bool HasSbChange { get; set; }
            internal bool HasLengthChange { get; set; }
            internal bool HasPositionChange { get; set; }
            internal bool HasAngleChange { get; set; }
            internal bool HasRvtChange { get; set; }
            internal bool HasCountChange { get; set; }
            internal bool HasMaterialChange { get; set; }
            internal bool HasNoteChange { get; set; }
            internal bool HasStateChange { get; set; }
            internal List<DiffRecords.ParamEntry> Params { get; set; }
            /// <summary>
            /// The constructor replaces null with an empty list for Labels, Ids, OtherIds and
            /// Params, so the other methods use them without null checks. OtherIds is not written
            /// by ToDiffText.
            /// </summary>
            internal List<string> Labels { get; set; }
            internal List<int> Ids { get; set; }
            internal List<int> OtherIds { get; set; }
            /// <summary>
            /// These three flags start false and are written by ToDiffText, but they do not affect
            /// IsChange.
            /// </summary>
            internal bool IsMarked { get; set; }
            internal bool IsDirty { get; set; }
            internal bool IsLocked { get; set; }

            /// <summary>
            /// 除外条件・断面条件を除いた条件に不一致が無いか
            /// </summary>
            /// <returns>不一致が無い場合はTrue</returns>
            internal bool HasNoActiveParams()
            {
                // Returns true when every parameter is hidden, equal, or one of the three section
                // types listed in IsSecParam. An empty Params list also gives true.
                return !this.Params.Any(i => !i.IsHidden && !i.IsEqual && !i.IsSecParam);
            }

            /// <summary>
            /// 指定種別の条件に不一致が無いか
            /// </summary>
            /// <returns>不一致が無い場合はTrue</returns>
            internal bool IsParamTypeAbsent(EnumParamType enumParamType)
            {
                // Hidden entries are ignored. If Params has no visible entry of the given type,
                // the result is true.
                return !this.Params.Where(i => i.ParamType == enumParamType && !i.IsHidden).Any(i => !i.IsEqual);
            }

            /// <summary>
            /// コンストラクタ
            /// </summary>
            /// <param name="_InputParams">条件群</param>
            internal BuzaiChange(int indexSb, int indexRvtAc, DiffCommon.EnumBuzaiType ty, string tyName, string tyNo, DiffCommon.EnumState pSt, bool _sbChg, bool _lengthChg, bool _positionChg, bool _angleChg, bool _rvtChg, bool _countChg, bool _materialChg, bool _noteChg, bool _stateChg, List<DiffRecords.ParamEntry> _InputParams,
                List<string> _labels = null, List<int> _ids = null,
                List<int> _otherIds = null)
            {
                this.indexSb = indexSb;
                this.indexRvtAc = indexRvtAc;
                this.BuzaiType = ty;
                this.Name = tyName;
                this.Code = tyNo;
                this.State = pSt;
                this.HasSbChange = _sbChg;
                this.HasLengthChange = _lengthChg;
                this.HasPositionChange = _positionChg;
                this.HasAngleChange = _angleChg;
                this.HasRvtChange = _rvtChg;
                this.HasCountChange = _countChg;
                this.HasMaterialChange = _materialChg;
                this.HasNoteChange = _noteChg;
                this.HasStateChange = _stateChg;
                // Null optional arguments become empty lists here, which lets ToDiffText write a
                // count of 0 for them.
                this.Labels = _labels == null ? new List<string>() : _labels;
                this.IsMarked = false;
                this.IsDirty = false;
                this.IsLocked = false;
                OtherIds = _otherIds == null ? new List<int>() : _otherIds;
                Ids = _ids == null ? new List<int>() : _ids;
                Params = _InputParams == null ? new List<ParamEntry>() : _InputParams;
            }


            /// <summary>
            /// 変更有無
            /// </summary>
            internal bool IsChange
            {
                get
                {
                    // HasAngleChange is part of this check, so an angle-only change makes
                    // IsChange true.
                    return this.HasSbChange || this.HasLengthChange || this.HasPositionChange ||
                    this.HasAngleChange ||
                    this.HasRvtChange || this.HasCountChange || this.HasMaterialChange ||
                    this.HasNoteChange || this.HasStateChange;
                }
            }
            /// <summary>
            /// Returns null for -1. Any other index is looked up directly in the shared ModelViewer
            /// list.
            /// </summary>
            internal ModelViewer.Element BuzaiSb { get { if (this.indexSb != -1)return ModelViewer.Members[this.indexSb]; return null; } }
            internal ModelViewer.Element BuzaiRvtAc { get { if (this.indexRvtAc != -1)return ModelViewer.SecondaryMembers[this.indexRvtAc]; return null; } }
            internal void MarkBuzaiChanged()
            {
                // Highlights are cleared before the lookups, so afterwards only this record's
                // elements are highlighted.
                ModelViewer.ClearHighlights();
                // An exception from either lookup is caught and ignored. If the Sb lookup throws,
                // the RvtAc element is not highlighted either.
                try
                {
                    if (indexSb != -1) { ModelViewer.Members[indexSb].IsHighlighted = true; }
                    if (indexRvtAc != -1) { ModelViewer.SecondaryMembers[indexRvtAc].IsHighlighted = true; }
                }
                catch
                {
                }
            }
            /// <summary>
            /// When sbSide is true the value is compared with the Sb-side index, otherwise with the
            /// RvtAc-side index.
            /// </summary>
            internal bool MatchesIndex(int index, bool sbSide)
            {
                // A caller looking for an element with no partner can pass -1, which matches a
                // side whose index is -1.
                int sideIndex = sbSide == true ? this.indexSb : this.indexRvtAc;
                return index == sideIndex;
            }

            /// <summary>
            /// Writes one header row of 18 fields, then the parameter count and one line per
            /// parameter, then the label count and the labels, then the id count and the ids, one
            /// per line.
            /// </summary>
            internal string ToDiffText()
            {
                StringBuilder sb = new StringBuilder();
                
                AppendField(sb, this.indexSb, false);
                AppendField(sb, this.indexRvtAc);
                AppendField(sb, this.BuzaiType.ToText());
                AppendField(sb, this.Name);
                AppendField(sb, this.Code);
                AppendField(sb, this.State.ToText());
                AppendField(sb, this.HasSbChange);
                AppendField(sb, this.HasLengthChange);
                AppendField(sb, this.HasPositionChange);
                AppendField(sb, this.HasAngleChange);
                AppendField(sb, this.HasRvtChange);
                AppendField(sb, this.HasCountChange);
                AppendField(sb, this.HasMaterialChange);
                AppendField(sb, this.HasNoteChange);
                AppendField(sb, this.HasStateChange);
                AppendField(sb, this.IsMarked);
                AppendField(sb, this.IsDirty);
                AppendField(sb, this.IsLocked);
                sb.AppendLine();
                
                // temp is a copy of Params, so its Count equals Params.Count.
                var temp = this.Params.ToList();
                AppendField(sb, temp.Count, false);
                sb.AppendLine();
                this.Params.ForEach(i =>
                {
                    sb.AppendLine(i.ToDiffText());
                });

                AppendField(sb, this.Labels.Count, false);
                sb.AppendLine();
                this.Labels.ForEach(i =>
                {
                    sb.AppendLine(i);
                });

                AppendField(sb, this.Ids.Count, false);
                sb.AppendLine();
                this.Ids.ForEach(i =>
                {
                    sb.AppendLine(i.ToString());
                });

                return sb.ToString();
            }
        }


        /// <summary>
        /// 差分検討用条件リスト保持
        /// </summary>
        internal class ParamEntry
        {
            /// <summary>
            /// Value is the member's own value and Values are the candidates it must match.
            /// IsHidden marks a parameter that is left out of the HasNoActiveParams and
            /// IsParamTypeAbsent checks.
            /// </summary>
            internal DiffCommon.EnumParamKind Kind { get; set; }
            internal DiffCommon.EnumParamType ParamType { get; set; }
            internal string Name { get; set; }
            internal object[] Values { get; set; }
            internal object Value { get; set; }
            internal bool IsHidden { get; set; }
            internal DiffCommon.EnumIfcKind IfcKind { get; set; }

            /// <summary>
            /// 条件情報格納クラス
            /// </summary>
            /// <param name="_parameterName">格納対象とする条件名称</param>
            /// <param name="_targetValue">格納対象として成立する値群</param>
            /// <param name="_value">表現対象として格納する値</param>
            /// <param name="_parameterType">保持条件種別</param>
            /// <param name="_isExclude">一致性検討対象外として扱う条件の場合はTrue</param>
            /// <param name="_parameterKind">特殊な属性保持条件の場合はその条件属性を設定</param>
            /// <param name="_parameterValueType">特殊な属性保持条件の場合はその条件属性を設定</param>
            internal ParamEntry(string _parameterName, object[] _targetValue, object _value, DiffCommon.EnumParamType _parameterType, bool _isExclude = false, DiffCommon.EnumParamKind _parameterKind = DiffCommon.EnumParamKind.no, DiffCommon.EnumIfcKind _parameterValueType = DiffCommon.EnumIfcKind.stringKind)
            {
                this.ParamType = _parameterType;
                this.Kind = _parameterKind;
                this.Name = _parameterName;
                this.Values = _targetValue;
                // Only an exact System.Double is rounded to 10 decimal places. For example,
                // 0.30000000000000004 is stored as 0.3, so tiny arithmetic noise does not show up
                // in the stored or written value.
                if (_value != null && _value.GetType() == typeof(System.Double))
                {
                    double dVal = (double)_value;
                    double rVal = System.Math.Round(dVal, 10);
                    if (dVal != rVal)
                    {
                        _value = rVal;
                    }
                }
                this.Value = _value;
                this.IsHidden = _isExclude;
                this.IfcKind = _parameterValueType;
            }

            /// <summary>
            /// 条件情報が一致か
            /// </summary>
            internal bool IsEqual
            {
                get
                {
                    // The tolerance for point lists and bounding pairs is the configured PointTolerance plus
                    // 0.01, so with PointTolerance 0.5 two points count as equal up to 0.51 apart. Single
                    // points, single doubles and two-point arrays use a fixed 0.1 instead.
                    double dValAns = BeamExport.DiffContext.CurrentParams.PointTolerance + 0.01; // 各数値の誤差に0.01を加算
                    // A missing Value, a missing Values array, or a Values array holding a single
                    // null always counts as a mismatch.
                    if (this.Value == null) { return false; }
                    if (this.Values == null) { return false; }
                    if (this.Values.Length == 1 && this.Values[0] == null) { return false; }

                    // For a single point, every element of Values must be a Vector3 within 0.1 of
                    // Value. An empty Values array skips the loop and reaches the final true.
                    if (this.Value.GetType() == typeof(DiffCommon.Vector3))
                    {
                        foreach (object item in this.Values)
                        {
                            if (item.GetType() != typeof(DiffCommon.Vector3)) { return false; }
                            DiffCommon.Vector3 XYZThis = (DiffCommon.Vector3)this.Value;
                            DiffCommon.Vector3 XYZTarget = (DiffCommon.Vector3)item;
                            if (!XYZThis.IsWithin(XYZTarget, 0.1)) { return false; }
                        }
                    }
                    else
                    {
                        // double1つ
                        if (this.Value.GetType() == typeof(double) && (this.Values.Length == 1 && this.Values[0].GetType() == typeof(double)))
                        {
                            double thisValue = (double)this.Value;
                            double diffValue = (double)this.Values[0];
                            return System.Math.Abs(thisValue - diffValue) < 0.1;
                        }

                        // List<XYZ>
                        if (this.Value.GetType() == typeof(List<DiffCommon.Vector3>) && (this.Values.Length == 1 && this.Values[0].GetType() == typeof(List<DiffCommon.Vector3>)))
                        {
                            var valueArray = ((List<DiffCommon.Vector3>)this.Value).ToArray();
                            var targetArray = ((List<DiffCommon.Vector3>)this.Values[0]).ToArray();
                            // The helper is chosen by the point count of Value only: three or more
                            // points go to MatchesPolygon, exactly two go to IsOnSegment, and zero
                            // or one go to MatchesPointSet.
                            if (valueArray.Length >= 3) { return MatchesPolygon(valueArray.ToList(), targetArray.ToList(), dValAns); }
                            else if (valueArray.Length == 2) { return IsOnSegment(valueArray.ToList(), targetArray.ToList(), dValAns); }
                            else { return MatchesPointSet(valueArray, targetArray, dValAns); }
                        }

                        // XYZ[]
                        if (this.Value.GetType() == typeof(DiffCommon.Vector3[]) && (this.Values.Length == 1 && this.Values[0].GetType() == typeof(DiffCommon.Vector3[])))
                        {
                            var valueArray = ((DiffCommon.Vector3[])this.Value).ToArray();
                            var targetArray = ((DiffCommon.Vector3[])this.Values[0]).ToArray();
                            // Two-point arrays match in either direction. A point list
                            // (0,0,0)-(1,0,0) equals (1,0,0)-(0,0,0) because the crossed pairing
                            // is also tried.
                            if (valueArray.Length == 2 && targetArray.Length == 2)
                            {
                                double marg = 0.1;
                                return (valueArray[0].IsWithin(targetArray[0], marg) && valueArray[1].IsWithin(targetArray[1], marg)) || (valueArray[0].IsWithin(targetArray[1], marg) && valueArray[1].IsWithin(targetArray[0], marg));
                            }
                            else { return MatchesPointSet(valueArray, targetArray, 0.1); }
                        }

                        // BoundingList
                        if (this.Value.GetType() == typeof(List<DiffCommon.Vector3[]>) && (this.Values.Length == 1 && this.Values[0].GetType() == typeof(List<DiffCommon.Vector3[]>)))
                        {
                            var valueArray = ((List<DiffCommon.Vector3[]>)this.Value).ToArray();
                            var targetArray = ((List<DiffCommon.Vector3[]>)this.Values[0]).ToArray();
                            // Both lists must have the same number of boxes. Boxes are paired by
                            // index, not searched for.
                            if (valueArray.Length != targetArray.Length)
                            {
                                return false;
                            }
                            for (int i = 0; i < valueArray.Length; i++)
                            {
                                // Only the first two points of each box are compared. A box with
                                // fewer than two points throws IndexOutOfRangeException here.
                                var valueBox = new DiffCommon.Vector3[] { valueArray[i][0], valueArray[i][1] };
                                var targetBox = new DiffCommon.Vector3[] { targetArray[i][0], targetArray[i][1] };
                                if (!MatchesPointSet(valueBox, targetBox, dValAns))
                                {
                                    return false;
                                }
                            }
                            return true;
                        }

                        // In the general case, every element of Values must satisfy Value.Equals.
                        // For boxed values this also compares types, so a boxed int 1 does not
                        // equal a boxed double 1.0.
                        if (!(this.Value.GetType() == typeof(double) && this.Values.GetType() == typeof(List<double>)))
                        {
                            foreach (object item in this.Values)
                            {
                                if (!this.Value.Equals(item))
                                {
                                    return false;
                                }
                            }
                        }
                    }
                    return true;
                }
            }
            internal object ValueOutput
            {
                get { return this.Value; }
            }
            internal string ToDiffText()
            {
                StringBuilder sb = new StringBuilder();
                
                AppendField(sb, this.Kind.ToText(), false);
                AppendField(sb, this.ParamType.ToText());
                AppendField(sb, this.Name );
                // A null Value is written as the StringTable.Λ text. Any other Value goes through
                // FormatValue.
                AppendField(sb, (this.Value == null) ? BeamExport.StringTable.Λ() : FormatValue(this.Value, true).ToString() );
                AppendField(sb, this.IsHidden);
                // The boolKind, doubleKind and intKind checks come first. The fourth text is used
                // only when IfcKind equals the enum's default value and none of those three
                // matched; the last text covers every remaining kind.
                AppendField(sb,
                this.IfcKind == DiffCommon.EnumIfcKind.boolKind ? BeamExport.StringTable.Ρ() : this.IfcKind == DiffCommon.EnumIfcKind.doubleKind ? BeamExport.StringTable.Π() : this.IfcKind == DiffCommon.EnumIfcKind.intKind ? BeamExport.StringTable.Ο() : this.IfcKind == default(DiffCommon.EnumIfcKind) ? BeamExport.StringTable.Ξ() : BeamExport.StringTable.Μ()
                );
                // Writing IsEqual evaluates the full comparison above, with the tolerance that is
                // current when this runs.
                AppendField(sb, this.IsEqual);
                
                // If formatting one candidate throws, the fields already appended stay in the line
                // and the remaining candidates are dropped.
                try
                {
                    if(this.Values == null)
                    {
                        AppendField(sb, BeamExport.StringTable.Λ());
                    }
                    else
                    {
                         this.Values.ToList().ForEach(i => { AppendField(sb, FormatValue(i, true).ToString() ); });
                    }
                }
                catch 
                {
                }

                return sb.ToString();
            }
            internal bool IsSecParam
            {
                get
                {
                    // These are the same three types that SizeParams, RebarParams and SteelParams
                    // filter on in BuzaiRecord. HasNoActiveParams uses this property to leave them
                    // out.
                    return this.ParamType == EnumParamType.断面寸法 || this.ParamType == EnumParamType.配筋情報 || this.ParamType == EnumParamType.鉄骨強度;
                }
            }
        }
        
        /// <summary>
        /// Holds three inclusion switches, all true by default, and writes them with the constant
        /// eklMaxLen into a short report block.
        /// </summary>
        internal class DiffOptions
        {
            private const int eklMaxLen = 1;
            internal bool IncludeSb { get; set; }
            internal bool IncludeRvt { get; set; }
            internal bool IncludeCount { get; set; }
            internal DiffOptions()
            {
                this.IncludeSb = true;
                this.IncludeRvt = true;
                this.IncludeCount = true;
            }
            /// <summary>
            /// Writes a heading line, then the constant and each flag through its StringTable
            /// format string, and ends with a blank line that separates this block from later text.
            /// </summary>
            internal string ToReportText()
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(BeamExport.StringTable.Η());
                sb.AppendLine(string.Format(BeamExport.StringTable.LoadText_18386_24(), eklMaxLen));
                sb.AppendLine(string.Format(BeamExport.StringTable.Θ(), IncludeSb));
                sb.AppendLine(string.Format(BeamExport.StringTable.Ι(), IncludeRvt));
                sb.AppendLine(string.Format(BeamExport.StringTable.Κ(), IncludeCount));
                sb.AppendLine();
                return sb.ToString();
            }
        }

        /// <summary>
        /// Plain data holder with public fields. The parameterless constructor leaves Label and
        /// Note null and Length and Weight at 0.
        /// </summary>
        internal class ValueRecord
        {
            internal string Label;
            internal double Length;
            internal bool IsVertical;
            internal string Note;
            internal double Weight;
            internal ValueRecord()
            {
                IsVertical = false;
            }
            internal ValueRecord(string _label, double _length, bool _isVertical, string _note, double _weight)
            {
                this.Label = _label;
                this.Length = _length;
                this.IsVertical = _isVertical;
                this.Note = _note;
                this.Weight = _weight;
            }
        }

        /// <summary>
        /// These shared lists are static fields of DiffRecords, so they stay null until assigned,
        /// and every user sees the same lists.
        /// </summary>
        internal static List<ValueRecord> SectionRecords;
        internal static List<BuzaiRecord> BuzaiRecords;
        internal static List<BuzaiChange> ChangeRecords;

        #endregion

        /// <summary>
        /// The constructor is empty; the class is used only through its nested types and static
        /// lists.
        /// </summary>
        public DiffRecords()
        {

        }
    }
}
