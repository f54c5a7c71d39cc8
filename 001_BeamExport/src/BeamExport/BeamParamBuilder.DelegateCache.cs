/*
 * Provides small predicates, selectors and projections for LINQ and List queries over beam-export
 * elements, parameter entries, diff members, slab points and polygon points. ElementSnapshot
 * compares and formats its fifteen section fields. DelegateCache keeps stateless selectors on one
 * shared Instance, plus one static predicate slot that BuzaiTextMatcher fills lazily. Each other
 * sealed class carries one or two public fields that a caller sets before passing one of its
 * methods as a delegate, so the field acts as the query's captured argument. The field is read on
 * every call, so changing it between calls changes later results.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using DiffCommon;
using GarroLor;
using static GarroLor.FileFormat;
using DiffTool;

namespace BeamExport {
	internal partial class BeamParamBuilder {
		internal partial class ElementSnapshot {
			/// <summary>
			/// Uses exact == on all fifteen fields, so any difference makes the snapshots unequal,
			/// including the smallest one in a floating-point dimension. other must not be null.
			/// </summary>
			internal bool IsEqualTo(BeamParamBuilder.ElementSnapshot other) {
				return other.Dim1 == this.Dim1 && other.Dim2 == this.Dim2 && other.Dim3 == this.Dim3 && other.Dim4 == this.Dim4 && other.Dim5 == this.Dim5 && other.Dim6 == this.Dim6 && other.Dim7 == this.Dim7 && other.Dim8 == this.Dim8 && other.Dim9 == this.Dim9 && other.Dim10 == this.Dim10 && other.Extent == this.Extent && other.Depth == this.Depth && other.ElementType == this.ElementType && other.JointShape == this.JointShape && other.IsMirrored == this.IsMirrored;
			}
			/// <summary>
			/// Builds the arguments in a fixed order, so they match placeholders {0} to {14}:
			/// Dim1–Dim10, Extent, Depth, the two enums as ints, and IsMirrored as 1 or 0. If the
			/// format text from StringTable.Γ names an index above 14, string.Format throws
			/// FormatException.
			/// </summary>
			internal string Describe() {
				object[] values = ( new object[]{
					this.Dim1,
					this.Dim2,
					this.Dim3,
					this.Dim4,
					this.Dim5,
					this.Dim6,
					this.Dim7,
					this.Dim8,
					this.Dim9,
					this.Dim10,
					this.Extent,
					this.Depth,
					(int)this.ElementType,
					(int)this.JointShape,
					this.IsMirrored ? 1 : 0
				} );
				return string.Format(StringTable.Γ(), values);
			}
		}
		/// <summary>
		/// Holds one shared instance plus a static delegate field that is filled on first use and
		/// then reused, so a lambda is not allocated again on every call.
		/// </summary>
		[Serializable]
		private sealed class DelegateCache {
			/// <summary>
			/// None of the methods below read instance fields, so one shared instance serves every
			/// caller whose delegate is built from them.
			/// </summary>
			public static readonly BeamParamBuilder.DelegateCache Instance = new BeamParamBuilder.DelegateCache();
			/// <summary>
			/// Starts null. BuzaiTextMatcher.MatchesBuzaiText assigns it on first use and reuses
			/// the same delegate after that.
			/// </summary>
			public static Predicate<BeamParamBuilder.ParamEntry> MemberTypeParamPredicate;
			/// <summary>
			/// The methods below are tiny selectors and filters handed to LINQ or List calls.
			/// </summary>
			internal bool IsColumn(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.柱;
			}
			internal bool IsBeam(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.梁;
			}
			internal bool IsSmallBeam(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.小梁;
			}
			internal bool IsBrace(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.ブレース;
			}
			internal bool IsWall(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.壁;
			}
			internal bool IsSlab(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.スラブ;
			}
			internal bool IsFoundation(BeamParamBuilder.ElementData2 element) {
				return element.BuzaiType == EnumBuzaiType.基礎;
			}
			/// <summary>
			/// Gives the shifted position, Point plus Offset. PlanarSlabPoint below uses Point
			/// alone and ignores Offset.
			/// </summary>
			internal Vector3 SlabPointWorldPosition(SlabPoint point) {
				return point.Point + point.Offset;
			}
			internal string GetGuid(BeamParamBuilder.ElementData2 element) {
				return element.Sign;
			}
			internal bool IsReinforcedConcrete(BeamParamBuilder.ElementData2 element) {
				return element.Kind == EnumKind.RC;
			}
			internal bool IsSteel(BeamParamBuilder.ElementData2 element) {
				return element.Kind == EnumKind.S;
			}
			internal bool IsWidthParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Β();
			}
			internal bool IsHeightParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Α();
			}
			internal bool IsMiddleWidthParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.ΐ();
			}
			internal bool IsMiddleHeightParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Ώ();
			}
			internal bool IsFoundationKind(BeamParamBuilder.ElementData2 element) {
				return element.Kind == EnumKind.基礎;
			}
			internal bool IsPileKind(BeamParamBuilder.ElementData2 element) {
				return element.Kind == EnumKind.杭;
			}
			/// <summary>
			/// Creates a new list on each call, so every tuple owns its own list, and adding to one
			/// pair's list leaves the others untouched.
			/// </summary>
			internal ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>> WrapWithEmptyList(BeamParamBuilder.ElementData2 element) {
				return new ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>(element, new List<BeamParamBuilder.ElementData2>());
			}
			internal bool IsPileCountParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Ύ();
			}
			internal string NameOfDistance(ValueTuple<string, double> pair) {
				return pair.Item1;
			}
			internal double DistanceOfName(ValueTuple<string, double> pair) {
				return pair.Item2;
			}
			internal Vector3 GetEndPoint(DiffBuilder.MemberEnd end) {
				return end.EndPoint;
			}
			internal Vector3 IdentityXyz(Vector3 point) {
				return point;
			}
			internal bool IsChanged(DiffReport.DiffRecords.BuzaiChange change) {
				return change.State == EnumState.変更;
			}
			internal string GetChangeName(DiffReport.DiffRecords.BuzaiChange change) {
				return change.Name;
			}
			internal bool NameEqualsCode(DiffReport.DiffRecords.BuzaiChange change) {
				return change.Name == change.Code;
			}
			internal bool IsFloorNameParam(DiffReport.DiffRecords.ParamEntry entry) {
				return entry.Name == StringTable.Ό();
			}
			internal bool IsMarkParam(DiffReport.DiffRecords.ParamEntry entry) {
				return entry.Name == StringTable.Ί();
			}
			internal bool IsSecondaryParam(DiffReport.DiffRecords.ParamEntry entry) {
				return entry.IsSecParam;
			}
			internal bool HasParamValue(DiffReport.DiffRecords.ParamEntry entry) {
				return entry.Values != null;
			}
			internal bool IsNotEqual(DiffReport.DiffRecords.ParamEntry entry) {
				return !entry.IsEqual;
			}
			internal BeamParamBuilder.ElementData2[] ArrayIdentity(BeamParamBuilder.ElementData2[] group) {
				return group;
			}
			internal bool IsMemberTypeParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Ή();
			}
			internal List<BeamParamBuilder.ParamEntry> GetMemberParams(DiffBuilder.DiffMember member) {
				return member.ParameterList;
			}
			internal int GetPolyIndex(DiffBuilder.DiffMember member) {
				return member.PolyIndex;
			}
			internal BeamParamBuilder.ElementData2 FirstElement(BeamParamBuilder.ElementData2[] group) {
				// The group must not be empty, or the array index throws IndexOutOfRangeException.
				return group[0];
			}
			internal List<BeamParamBuilder.ParamEntry> GetParams(BeamParamBuilder.ElementData2 element) {
				return element.Params;
			}
			internal string GetNote(BeamParamBuilder.ElementData2 element) {
				return element.Note;
			}
			internal bool IsBraceMember(DiffBuilder.DiffMember member) {
				return member.IsBrace;
			}
			internal bool IsSlabMember(DiffBuilder.DiffMember member) {
				return member.IsSlab;
			}
			internal bool IsWallMember(DiffBuilder.DiffMember member) {
				return member.IsWall;
			}
			internal BeamParamBuilder.ElementData2 IdentityElement(BeamParamBuilder.ElementData2 element) {
				return element;
			}
			internal bool IsParamKindEta(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.Έ();
			}
			/// <summary>
			/// Fits the index overload of Select, where index is the zero-based position in the
			/// source sequence. The two Pair methods below work the same way.
			/// </summary>
			internal ValueTuple<BeamParamBuilder.ElementData2, int> PairElementWithIndex(BeamParamBuilder.ElementData2 element, int index) {
				return new ValueTuple<BeamParamBuilder.ElementData2, int>(element, index);
			}
			internal bool IsFoundationMember(DiffBuilder.DiffMember member) {
				return member.IsFoundation;
			}
			internal ValueTuple<BeamParamBuilder.ElementData2[], int> PairArrayWithIndex(BeamParamBuilder.ElementData2[] group, int index) {
				return new ValueTuple<BeamParamBuilder.ElementData2[], int>(group, index);
			}
			internal ValueTuple<BeamParamBuilder.ParamEntry, int> PairParamWithIndex(BeamParamBuilder.ParamEntry entry, int index) {
				return new ValueTuple<BeamParamBuilder.ParamEntry, int>(entry, index);
			}
			/// <summary>
			/// Takes pairs made by PairParamWithIndex, so the entry's original position survives
			/// filtering.
			/// </summary>
			internal bool IsPileNumberEntry(ValueTuple<BeamParamBuilder.ParamEntry, int> pair) {
				return pair.Item1.ParamName == StringTable.LoadText_9130_8();
			}
			internal bool IsPlanXParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.LoadText_14272_8();
			}
			internal bool IsPlanYParam(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamName == StringTable.LoadText_14114_8();
			}
			internal bool IsFoundationParam(BeamParamBuilder.ParamEntry entry) {
				return entry.Kind == EnumKind.基礎;
			}
			internal bool IsPileParam(BeamParamBuilder.ParamEntry entry) {
				return entry.Kind == EnumKind.杭;
			}
			/// <summary>
			/// This triple is the key that ParamKindMatcher compares field by field. All three of
			/// type, name and kind must match.
			/// </summary>
			internal ValueTuple<EnumParamType, string, EnumKind> ParamKindTuple(BeamParamBuilder.ParamEntry entry) {
				return new ValueTuple<EnumParamType, string, EnumKind>(entry.ParamType, entry.ParamName, entry.Kind);
			}
			/// <summary>
			/// AxisIndices holds the X and Y grid line numbers and the floor number of the end.
			/// </summary>
			internal int GetXAxisIndex(DiffBuilder.MemberEnd end) {
				return end.AxisIndices.Item1;
			}
			internal int GetYAxisIndex(DiffBuilder.MemberEnd end) {
				return end.AxisIndices.Item2;
			}
			internal int GetFloorIndex(DiffBuilder.MemberEnd end) {
				return end.AxisIndices.Item3;
			}
			internal string GetHandle(BeamParamBuilder.ElementData2 element) {
				return element.Id;
			}
			internal bool HasActiveParams(DiffReport.DiffRecords.BuzaiChange change) {
				return !change.HasNoActiveParams();
			}
			internal double GetZ(Polygon3DArrayxStructure.Polygon3DPoint point) {
				return point.z;
			}
			internal Vector3 ToXyzOrZero(Polygon3DArrayxStructure.Polygon3DPoint point) {
				// A null point gives null. A null result from ToXYZ is also replaced below, so
				// callers always get a vector, the origin (0,0,0) in both cases.
				Vector3 result = (point != null) ? point.ToXYZ() : null;
				if (result == null) {
					result = new Vector3(0.0, 0.0, 0.0);
				}
				return result;
			}
			/// <summary>
			/// Checks only the position in the sequence, inclusive at both ends. In a ten-point
			/// list, positions 5, 6, 7 and 8 pass. The point argument is there to fit the
			/// element-and-index predicate shape.
			/// </summary>
			internal bool IsIndexFiveToEight(Vector3 point, int index) {
				return 5 <= index && index <= 8;
			}
			internal double GetX(Vector3 point) {
				return point.X;
			}
			internal double GetY(Vector3 point) {
				return point.Y;
			}
			/// <summary>
			/// Passes positions 1 to 4 inclusive. Position 0 and positions above 8 pass neither
			/// this check nor IsIndexFiveToEight.
			/// </summary>
			internal bool IsIndexOneToFour(Vector3 point, int index) {
				return 1 <= index && index <= 4;
			}
			/// <summary>
			/// -1 as the floor number marks it as unset.
			/// </summary>
			internal bool HasFloorIndex(DiffBuilder.MemberEnd end) {
				return end.AxisIndices.Item3 != -1;
			}
			internal Vector3 ScaleXyzThousand(Vector3 point) {
				// Reassigns only the local parameter. The scaled value reaches the caller through
				// the return value alone.
				point = point * 1000.0;
				return point;
			}
			internal Vector3 ToPlanarXyz(Vector3 point) {
				return point.ToPlanar();
			}
			internal Vector3 PlanarSlabPoint(SlabPoint point) {
				return point.Point.ToPlanar();
			}
			internal Vector3 ToXyzOfPoint(Polygon3DArrayxStructure.Polygon3DPoint point) {
				return point.ToXYZ();
			}
		}
		/// <summary>
		/// Guid must be set before MatchesGuid is used as a predicate. It is compared with the
		/// element's Sign field.
		/// </summary>
		private sealed class ElementGuidMatcher {
			public string Guid;
			internal bool MatchesGuid(BeamParamBuilder.ElementData2 element) {
				return element.Sign == this.Guid;
			}
		}
		[StructLayout(LayoutKind.Auto)]
		private struct GroupCollection {
			/// <summary>
			/// LayoutKind.Auto lets the runtime order the fields. GroupResults stays null until a
			/// caller assigns it.
			/// </summary>
			public List<BeamParamBuilder.ElementData2[]> GroupResults;
		}
		private sealed class CandidateItem {
			public BeamParamBuilder.ElementData2 KuiElement;
			/// <summary>
			/// Measures from the first point of each candidate to the first point of KuiElement.
			/// Both Points collections must be non-empty.
			/// </summary>
			internal double DistanceToKui(ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>> pair) {
				return pair.Item1.Points[0].DistanceTo(this.KuiElement.Points[0]);
			}
		}
		private sealed class ClosestMatch {
			public double minDist;
			/// <summary>
			/// Exact equality works here when minDist was taken from the same computed distances,
			/// because identical doubles compare equal. For example, it holds when minDist came
			/// from Min over the values now being filtered.
			/// </summary>
			internal bool EqualsMinDistance(double value) {
				return value == this.minDist;
			}
		}
		private sealed class ElementNameMatcher {
			public string TargetName;
			internal bool MatchesName(DiffReport.DiffRecords.BuzaiChange change) {
				return change.Name == this.TargetName;
			}
		}
		private sealed class BuzaiTextMatcher {
			public string buzaiText;
			internal bool MatchesBuzaiText(BeamParamBuilder.ElementData2[] group) {
				// Requires a non-empty group whose first element has a parameter accepted by
				// IsMemberTypeParam, whose Value holds a string. The match is an ordinal string
				// comparison with buzaiText.
				return this.buzaiText == (string)group[0].Params.Find(((BeamParamBuilder.DelegateCache.MemberTypeParamPredicate == null) ? (BeamParamBuilder.DelegateCache.MemberTypeParamPredicate = new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsMemberTypeParam)) : BeamParamBuilder.DelegateCache.MemberTypeParamPredicate)).Value;
			}
		}
		private sealed class PolygonArrayMatcher {
			public DiffBuilder.DiffMember[] SbArray;
			/// <summary>
			/// Only SbArray[0] is consulted, so the array must hold at least one member.
			/// </summary>
			internal bool MatchesSourceId(DiffReport.ModelViewer.Element element) {
				return element.ReferenceId == this.SbArray[0].Guid;
			}
			internal bool MatchesFirstSource(BeamParamBuilder.ElementData2[] group) {
				return group[0].Sign == this.SbArray[0].Guid;
			}
		}
		private sealed class SinglePolygonMatcher {
			public DiffBuilder.DiffMember SbRecord;
			internal bool MatchesSourceIdOnly(DiffReport.ModelViewer.Element element) {
				return element.ReferenceId == this.SbRecord.Guid;
			}
			internal bool MatchesSourceElement(BeamParamBuilder.ElementData2 element) {
				return element.Sign == this.SbRecord.Guid;
			}
		}
		private sealed class ItemContext {
			public DiffBuilder.DiffMember SbRecord;
			public Predicate<Polygon3DArrayxStructure> PolygonPredicate;
			internal bool MatchesSourceRecord(DiffReport.ModelViewer.Element element) {
				return element.ReferenceId == this.SbRecord.Guid;
			}
			internal bool MatchesFoundationSource(BeamParamBuilder.ElementData2[] group) {
				// Both checks must hold: the first element's Sign must equal the record's Guid and
				// its Kind must be 基礎. A pile element with the same Sign is rejected.
				return group[0].Sign == this.SbRecord.Guid && group[0].Kind == EnumKind.基礎;
			}
			internal bool MatchesPolygonGuid(Polygon3DArrayxStructure polygon) {
				// Accepts only polygons with the same GUID as the record's polygon entry and
				// LineID CadLineID.KuiID; PolyIndex must be a valid index into JobData.PolygonArray.
				return polygon != null && polygon.GUID == JobData.PolygonArray[this.SbRecord.PolyIndex].GUID && polygon.LineID == CadLineID.KuiID;
			}
		}
		private sealed class SegmentContext {
			public ValueTuple<List<BeamParamBuilder.ParamEntry>, Vector3> SirKuiPoint;
			/// <summary>
			/// Compares only the Vector3 parts of the tuples. The parameter lists play no part in
			/// the distance.
			/// </summary>
			internal double DistanceToSirKui(ValueTuple<List<BeamParamBuilder.ParamEntry>, Vector3> pair) {
				return pair.Item2.DistanceTo(this.SirKuiPoint.Item2);
			}
		}
		private sealed class DistanceMinMatcher {
			public double distMin;
			internal bool EqualsDistMin(double value) {
				return value == this.distMin;
			}
		}
		private sealed class ParamKindMatcher {
			public ValueTuple<EnumParamType, string, EnumKind> paramKind;
			internal bool MatchesParamKind(BeamParamBuilder.ParamEntry entry) {
				return entry.ParamType == this.paramKind.Item1 && entry.ParamName == this.paramKind.Item2 && entry.Kind == this.paramKind.Item3;
			}
		}
		private sealed class DistanceSearch {
			public Vector3 SbCoord;
			public List<double> distList;
			internal double DistanceToSbCoord(BeamParamBuilder.ElementData2 element) {
				return element.Centroid.DistanceTo(this.SbCoord);
			}
			internal bool EqualsNearestDistance(double value) {
				// Min is recomputed on every call, so filtering n distances costs about n²
				// comparisons. An empty distList makes Min throw InvalidOperationException.
				return value == this.distList.Min<double>();
			}
		}
		private sealed class GridDistanceSearch {
			public double ReferenceValue;
			public List<double> diffList;
			internal double AbsDiffFromReference(ValueTuple<string, double> pair) {
				// For example, with pairs ("A", 0.0) and ("B", 6000.0) and ReferenceValue 5000.0,
				// the differences are 5000 and 1000, so the smaller difference selects "B".
				return Math.Abs(pair.Item2 - this.ReferenceValue);
			}
			internal bool EqualsMinDiff(double value) {
				// Like EqualsNearestDistance, this recomputes Min for each value and throws on an
				// empty diffList.
				return value == this.diffList.Min<double>();
			}
		}
		private sealed class CjtstFugoMatcher {
			public CCCSTAxStructure CccstRecord;
			/// <summary>
			/// Pairs a CJTST record with the CCCST record whose JCFugo equals its Fugo.
			/// GjtstFugoMatcher below does the same with JointGroupMark.
			/// </summary>
			internal bool MatchesCjtstFugo(CJTSTAxStructure record) {
				return record.Fugo == this.CccstRecord.JCFugo;
			}
		}
		private sealed class GjtstFugoMatcher {
			public GGGSTAxStructure GggstRecord;
			internal bool MatchesGjtstFugo(GJTSTAxStructure record) {
				return record.Fugo == this.GggstRecord.JointGroupMark;
			}
		}
	}
}
