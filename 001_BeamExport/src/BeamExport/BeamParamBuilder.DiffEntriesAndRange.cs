/*
 * Builds the foundation part of a difference report by comparing current members from
 * DiffBuilder.MemberList with cached old element groups, and provides the range tests and record
 * helpers this relies on. BuildDiffEntries matches each current foundation member with old groups
 * at its position. A member with no match becomes an added entry, the nearest matching group
 * becomes a changed entry whose parameters MatchItemPairs pairs up, and old groups left over
 * become deleted entries. Each old group also gets a viewer element appended to
 * ModelViewer.SecondaryMembers, and entries refer to that element by its index, so the append must
 * come before the entry is recorded. Every range test ends in IsCellInSelection, and every entry
 * goes into the shared DiffRecords.ChangeRecords list.
 */
using DiffCommon;
using DiffReport;
using DiffTool;
using GarroLor;
using static GarroLor.FileFormat;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BeamExport
{
	internal partial class BeamParamBuilder
	{
		private static void BuildDiffEntries()
		{
			// The member type is fixed here, so only foundation members and foundation groups are
			// handled and every entry and viewer element carries this type.
			EnumBuzaiType eBuzaiType = EnumBuzaiType.基礎;
			List<DiffBuilder.DiffMember> foundationMembers = DiffBuilder.MemberList.Where(new Func<DiffBuilder.DiffMember, bool>(DelegateCache.Instance.IsFoundationMember)).ToList<DiffBuilder.DiffMember>();
			// ToList builds a new list, so the Remove calls below take matched groups out of this
			// list and not out of CachedSets.FoundationGroups. Whatever is left after the member
			// loop is the set of old groups that matched no current member.
			List<ElementData2[]> oldGroups = BeamParamBuilder.CachedSets.FoundationGroups.Select(new Func<ElementData2[], ElementData2[]>(DelegateCache.Instance.ArrayIdentity)).ToList<ElementData2[]>();
			// When foundations are excluded, the old groups are only added to the viewer with no
			// diff entries, and the method returns before any current member is looked at.
			if (!(DiffContext.CurrentParams.IncludeFoundation))
			{
				foreach (ElementData2[] array in oldGroups)
				{
					string text = BeamParamBuilder.JoinDistinctNames(array);
					ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(array[0].Points.Select(new Func<Vector3, Vector3>(DelegateCache.Instance.IdentityXyz)).ToList<Vector3>(), eBuzaiType, array[0].Sign, text, "", null, null));
				}
				return;
			}
			foreach (DiffBuilder.DiffMember member in foundationMembers)
			{
				ItemContext context = new ItemContext();
				context.SbRecord = member;
				string fgo = context.SbRecord.DisplayFugo;
				// This is the index of the member's viewer element in ModelViewer.Members, or -1
				// when there is none. It becomes the new-side number of added and changed entries.
				int item = ModelViewer.Members.FindIndex(new Predicate<ModelViewer.Element>(context.MatchesSourceRecord));
				List<ElementData2[]> matchingGroups = oldGroups.Where(new Func<ElementData2[], bool>(context.MatchesFoundationSource)).ToList<ElementData2[]>();
				List<ParamEntry> memberParams = context.SbRecord.ParameterList.ToList<ParamEntry>();
				// No old group at this position means the member is new, and it is recorded only
				// when its ends fall inside the selected range.
				if (!matchingGroups.Any<ElementData2[]>())
				{
					if (BeamParamBuilder.IsWithinMember(eBuzaiType, context.SbRecord.Ends, true))
					{
						List<DiffRecords.ParamEntry> parameterList = BeamParamBuilder.ToDiffParams(memberParams, true);
						// The row number list holds the member's own PolyIndex, followed by its
						// index in JobData.PolygonArray only when FindIndex finds it. FindIndex
						// returns -1 on no match.
						int rowNumber = JobData.PolygonArray.ToList<Polygon3DArrayxStructure>().FindIndex(new Predicate<Polygon3DArrayxStructure>(context.MatchesPolygonGuid));
						List<int> rowNumberList = new List<int>
						{
							context.SbRecord.PolyIndex
						};
						if (rowNumber != -1)
						{
							rowNumberList.Add(rowNumber);
						}
						BeamParamBuilder.AddAddedEntry(item, eBuzaiType, fgo, parameterList, null, rowNumberList);
					}
				}
				else
				{
					// When several old groups share this member's position, the one whose first
					// element lies nearest the member's end-point centroid becomes the changed
					// entry. The other groups in matchingGroups go to the else branch below and are
					// reported as deleted.
					int nearestIndex = (matchingGroups.Count > 1) ? BeamParamBuilder.FindNearestPolygon(matchingGroups.Select(new Func<ElementData2[], ElementData2>(DelegateCache.Instance.FirstElement)).ToList<ElementData2>(), context.SbRecord) : 0;
					foreach (ValueTuple<ElementData2[], int> pair in matchingGroups.Select(new Func<ElementData2[], int, ValueTuple<ElementData2[], int>>(DelegateCache.Instance.PairArrayWithIndex)))
					{
						ElementData2[] array = pair.Item1;
						int index = pair.Item2;
						string levelName = array[0].Id;
						// A viewer element is appended for every matched group, including groups
						// whose member turns out to be out of range. This keeps polyIndex on the
						// next line pointing at the element just added.
						ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(array[0].Points.Select(new Func<Vector3, Vector3>(DelegateCache.Instance.IdentityXyz)).ToList<Vector3>(), eBuzaiType, array[0].Sign, levelName, context.SbRecord.LevelName, context.SbRecord.XAxisNames, context.SbRecord.YAxisNames));
						// This is the index of the element just appended, and it serves as the
						// old-side number of the changed or deleted entry.
						int polyIndex = ModelViewer.SecondaryMembers.Count - 1;
						// The parameters of all elements in the group are joined in element order
						// into one list, and their notes, in the same order, become the axis name
						// list.
						List<ParamEntry> uclList = BeamParamBuilder.ConcatLists(array.Select(new Func<ElementData2, List<ParamEntry>>(DelegateCache.Instance.GetParams)).ToArray<List<ParamEntry>>());
						List<string> axisNameList = array.Select(new Func<ElementData2, string>(DelegateCache.Instance.GetNote)).ToList<string>();
						// The range test uses the current member's ends and not the old group's
						// points, so every matched group of one member passes or fails together.
						if (BeamParamBuilder.IsWithinMember(eBuzaiType, context.SbRecord.Ends, true))
						{
							if (index == nearestIndex)
							{
								List<DiffRecords.ParamEntry> parameterList2 = BeamParamBuilder.MatchItemPairs(memberParams, uclList);
								int rowNumber2 = JobData.PolygonArray.ToList<Polygon3DArrayxStructure>().FindIndex(new Predicate<Polygon3DArrayxStructure>(context.MatchesPolygonGuid));
								List<int> rowNumberList2 = new List<int>
								{
									context.SbRecord.PolyIndex
								};
								if (rowNumber2 != -1)
								{
									rowNumberList2.Add(rowNumber2);
								}
								BeamParamBuilder.AddChangedEntry(item, polyIndex, eBuzaiType, fgo, levelName, parameterList2, axisNameList, rowNumberList2);
							}
							else
							{
								List<DiffRecords.ParamEntry> parameterList3 = BeamParamBuilder.ToDiffParams(uclList, false);
								BeamParamBuilder.AddDeletedEntry(polyIndex, eBuzaiType, fgo, parameterList3, axisNameList);
							}
						}
						// The group is removed even when the member is out of range, so an
						// out-of-range matched group produces no entry here or in the trailing
						// loop. Removing from oldGroups is allowed during this loop because the
						// loop walks matchingGroups, a separate list.
						oldGroups.Remove(array);
					}
				}
			}
			// For the remaining unmatched old groups, the label from JoinDistinctNames serves as
			// both the viewer name and the deleted entry's name.
			foreach (ElementData2[] array in oldGroups)
			{
				string text = BeamParamBuilder.JoinDistinctNames(array);
				ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(array[0].Points.Select(new Func<Vector3, Vector3>(DelegateCache.Instance.IdentityXyz)).ToList<Vector3>(), eBuzaiType, array[0].Sign, text, "", null, null));
				int polyIndex = ModelViewer.SecondaryMembers.Count - 1;
				// Unmatched groups have no current member ends to test, so the range is checked
				// against the group's coordinates with AllPointsInBounds.
				if (BeamParamBuilder.AllPointsInBounds(array[0].Points))
				{
					List<ParamEntry> uclList = BeamParamBuilder.ConcatLists(array.Select(new Func<ElementData2, List<ParamEntry>>(DelegateCache.Instance.GetParams)).ToArray<List<ParamEntry>>());
					List<string> axisNameList = array.Select(new Func<ElementData2, string>(DelegateCache.Instance.GetNote)).ToList<string>();
					List<DiffRecords.ParamEntry> parameterList = BeamParamBuilder.ToDiffParams(uclList, false);
					BeamParamBuilder.AddDeletedEntry(polyIndex, eBuzaiType, text, parameterList, axisNameList);
				}
			}
		}

		/// <summary>
		/// Splits a flat parameter list into groups, one per pile, and tags each group with a plan
		/// point built from its X and Y parameter values, with Z set to 0. MatchItemPairs measures
		/// distances between these points. Each group must contain both an X and a Y plan entry:
		/// Find returns null otherwise, and reading Value then throws.
		/// </summary>
		internal static List<ValueTuple<List<ParamEntry>, Vector3>> GroupByPileNumber(List<ParamEntry> uclList)
		{
			List<ValueTuple<List<ParamEntry>, Vector3>> list = new List<ValueTuple<List<ParamEntry>, Vector3>>();
			List<ValueTuple<ParamEntry, int>> pileStarts = uclList.Select(new Func<ParamEntry, int, ValueTuple<ParamEntry, int>>(DelegateCache.Instance.PairParamWithIndex)).Where(new Func<ValueTuple<ParamEntry, int>, bool>(DelegateCache.Instance.IsPileNumberEntry)).ToList<ValueTuple<ParamEntry, int>>();
			for (int i = 0; i < pileStarts.Count; i++)
			{
				int begin = pileStarts[i].Item2;
				// Each group runs from one entry that passes the IsPileNumberEntry filter up to
				// the next such entry, or to the end of the list for the last group. With filtered
				// positions 0 and 4 in a list of 9 entries, the groups are entries 0..3 and 4..8.
				// Entries before the first filtered position belong to no group.
				int end = (i == pileStarts.Count - 1) ? uclList.Count : pileStarts[i + 1].Item2;
				List<ParamEntry> valueUclList = uclList.Skip(begin).Take(end - begin).ToList<ParamEntry>();
				Vector3 airXyz = new Vector3((double)valueUclList.Find(new Predicate<ParamEntry>(DelegateCache.Instance.IsPlanXParam)).Value, (double)valueUclList.Find(new Predicate<ParamEntry>(DelegateCache.Instance.IsPlanYParam)).Value, 0.0);
				list.Add(new ValueTuple<List<ParamEntry>, Vector3>(valueUclList, airXyz));
			}
			return list;
		}

		/// <summary>
		/// Compares foundation-level parameters by kind, then pairs pile groups by plan distance.
		/// Each current group takes the nearest coming group still unclaimed, and that group is
		/// removed so no coming group is paired twice. The coming list is the old side, as the
		/// caller passes the old group's parameters second.
		/// </summary>
		private static List<DiffRecords.ParamEntry> MatchItemPairs(List<ParamEntry> current, List<ParamEntry> coming)
		{
			List<ParamEntry> currentFoundation = current.Where(new Func<ParamEntry, bool>(DelegateCache.Instance.IsFoundationParam)).ToList<ParamEntry>();
			List<ParamEntry> comingFoundation = coming.Where(new Func<ParamEntry, bool>(DelegateCache.Instance.IsFoundationParam)).ToList<ParamEntry>();
			List<DiffRecords.ParamEntry> diffs = BeamParamBuilder.BuildParamDiffs(currentFoundation, comingFoundation);
			List<ParamEntry> currentPiles = current.Where(new Func<ParamEntry, bool>(DelegateCache.Instance.IsPileParam)).ToList<ParamEntry>();
			List<ParamEntry> comingPiles = coming.Where(new Func<ParamEntry, bool>(DelegateCache.Instance.IsPileParam)).ToList<ParamEntry>();
			List<ValueTuple<List<ParamEntry>, Vector3>> currentPileGroups = BeamParamBuilder.GroupByPileNumber(currentPiles);
			List<ValueTuple<List<ParamEntry>, Vector3>> comingXMatrix = BeamParamBuilder.GroupByPileNumber(comingPiles);
			// The count is taken before pairing removes groups from comingXMatrix.
			int comingCount = comingXMatrix.Count<ValueTuple<List<ParamEntry>, Vector3>>();
			foreach (ValueTuple<List<ParamEntry>, Vector3> sirKui in currentPileGroups)
			{
				SegmentContext segment = new SegmentContext();
				segment.SirKuiPoint = sirKui;
				DistanceMinMatcher matcher = new DistanceMinMatcher();
				// Once every coming group has been claimed, the remaining current groups are
				// skipped by this loop.
				if (comingXMatrix.Any<ValueTuple<List<ParamEntry>, Vector3>>())
				{
					List<double> distances = comingXMatrix.Select(new Func<ValueTuple<List<ParamEntry>, Vector3>, double>(segment.DistanceToSirKui)).ToList<double>();
					matcher.distMin = distances.Min();
					// FindIndex returns the first position holding the minimum, so ties go to the
					// earliest coming group. For example, distances [5, 2, 2] give index 1.
					int index = distances.FindIndex(new Predicate<double>(matcher.EqualsDistMin));
					ValueTuple<List<ParamEntry>, Vector3> nearest = comingXMatrix[index];
					diffs.AddRange(BeamParamBuilder.BuildParamDiffs(segment.SirKuiPoint.Item1, nearest.Item1));
					comingXMatrix.RemoveAt(index);
				}
			}
			// Coming groups that were never paired are put in the values-array slot, the same form
			// used for deleted members.
			foreach (ValueTuple<List<ParamEntry>, Vector3> unpaired in comingXMatrix)
			{
				diffs.AddRange(BeamParamBuilder.ToDiffParams(unpaired.Item1, false));
			}
			for (int i = comingCount; i < currentPileGroups.Count; i++)
			{
				diffs.AddRange(BeamParamBuilder.ToDiffParams(currentPileGroups[i].Item1, true));
			}
			return diffs;
		}

		/// <summary>
		/// Produces one diff entry per distinct (type, name, kind) key found in either list. Find
		/// takes only the first entry with that key from each list, so later duplicates are
		/// ignored. Both present gives the coming values and the current value. Only coming present
		/// gives a null current value. Only current present gives a null values array.
		/// </summary>
		private static List<DiffRecords.ParamEntry> BuildParamDiffs(List<ParamEntry> current, List<ParamEntry> coming)
		{
			List<DiffRecords.ParamEntry> diffs = new List<DiffRecords.ParamEntry>();
			// Item1 of the key is the parameter type, Item2 the name and Item3 the kind, and the
			// constructors below read them in that order.
			List<ValueTuple<EnumParamType, string, EnumKind>> paramKinds = current.Concat(coming).ToList<ParamEntry>().Select(new Func<ParamEntry, ValueTuple<EnumParamType, string, EnumKind>>(DelegateCache.Instance.ParamKindTuple)).Distinct<ValueTuple<EnumParamType, string, EnumKind>>().ToList<ValueTuple<EnumParamType, string, EnumKind>>();
			foreach (ValueTuple<EnumParamType, string, EnumKind> paramKind in paramKinds)
			{
				ParamKindMatcher matcher = new ParamKindMatcher();
				matcher.paramKind = paramKind;
				ParamEntry currentEntry = current.Find(new Predicate<ParamEntry>(matcher.MatchesParamKind));
				ParamEntry comingEntry = coming.Find(new Predicate<ParamEntry>(matcher.MatchesParamKind));
				if (currentEntry != null && comingEntry != null)
				{
					// When both sides exist, the disabled flag is taken from the current entry and
					// the value type from the coming entry.
					diffs.Add(new DiffRecords.ParamEntry(matcher.paramKind.Item2, comingEntry.Values, currentEntry.Value, matcher.paramKind.Item1, !currentEntry.IsEnabled, ExtEnumText.ToDiffEnum(matcher.paramKind.Item3), comingEntry.ValueType));
				}
				else if (comingEntry != null)
				{
					object deleteValue = null;
					diffs.Add(new DiffRecords.ParamEntry(matcher.paramKind.Item2, comingEntry.Values, deleteValue, matcher.paramKind.Item1, !comingEntry.IsEnabled, ExtEnumText.ToDiffEnum(matcher.paramKind.Item3), comingEntry.ValueType));
				}
				else if (currentEntry != null)
				{
					object[] currentValue = null;
					diffs.Add(new DiffRecords.ParamEntry(matcher.paramKind.Item2, currentValue, currentEntry.Value, matcher.paramKind.Item1, !currentEntry.IsEnabled, ExtEnumText.ToDiffEnum(matcher.paramKind.Item3), currentEntry.ValueType));
				}
			}
			return diffs;
		}

		/// <summary>
		/// When asAdded is true, each entry goes into the current-value slot with no values array, which
		/// is how added members are recorded. When asAdded is false, each entry goes into the
		/// values-array slot with no current value, which is how deleted members are recorded.
		/// </summary>
		private static List<DiffRecords.ParamEntry> ToDiffParams(List<ParamEntry> uclList, bool asAdded)
		{
			List<DiffRecords.ParamEntry> list = new List<DiffRecords.ParamEntry>();
			if (asAdded)
			{
				foreach (ParamEntry item in uclList)
				{
					list.Add(new DiffRecords.ParamEntry(item.ParamName, null, item.Value, item.ParamType, !item.IsEnabled, ExtEnumText.ToDiffEnum(item.Kind), item.ValueType));
				}
			}
			else
			{
				foreach (ParamEntry item in uclList)
				{
					list.Add(new DiffRecords.ParamEntry(item.ParamName, item.Values, null, item.ParamType, !item.IsEnabled, ExtEnumText.ToDiffEnum(item.Kind), item.ValueType));
				}
			}
			return list;
		}

		/// <summary>
		/// Decides whether a member's ends touch the selected range, with a different rule for each
		/// member type. Columns and foundations test the first end's axis index triple. Beams,
		/// small beams and braces test the span between the first two ends. Walls and slabs test
		/// the X–Y index rectangle around all ends at the lowest floor index. Any other type
		/// returns false. Min and Max throw on an empty list.
		/// </summary>
		internal static bool IsWithinMember(EnumBuzaiType eBuzaiType, List<DiffBuilder.MemberEnd> celList, bool isKasakai = true)
		{
			bool result;
			switch (eBuzaiType)
			{
			case EnumBuzaiType.柱:
			case EnumBuzaiType.基礎:
				result = BeamParamBuilder.IsTupleInSelection(celList[0].AxisIndices, false);
				break;
			case EnumBuzaiType.梁:
				result = BeamParamBuilder.SpansIntersect(celList[0], celList[1], false);
				break;
			case EnumBuzaiType.小梁:
				// Small beams pass true, which makes SpansIntersect derive the level from the
				// lower end's Z coordinate. Braces pass the inverse of isKasakai, so with the
				// default true they take the same path as beams.
				result = BeamParamBuilder.SpansIntersect(celList[0], celList[1], true);
				break;
			case EnumBuzaiType.ブレース:
				result = BeamParamBuilder.SpansIntersect(celList[0], celList[1], !isKasakai);
				break;
			case EnumBuzaiType.壁:
				result = BeamParamBuilder.AnyCellInRange(celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetXAxisIndex)), celList.Max(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetXAxisIndex)), celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetYAxisIndex)), celList.Max(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetYAxisIndex)), celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetFloorIndex)), false);
				break;
			case EnumBuzaiType.スラブ:
				result = BeamParamBuilder.AnyCellInRange(celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetXAxisIndex)), celList.Max(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetXAxisIndex)), celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetYAxisIndex)), celList.Max(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetYAxisIndex)), celList.Min(new Func<DiffBuilder.MemberEnd, int>(DelegateCache.Instance.GetFloorIndex)), true);
				break;
			default:
				result = false;
				break;
			}
			return result;
		}

		/// <summary>
		/// Returns true when the whole range is selected, or when every point lies strictly inside
		/// a box set by the grid coordinates at the range limits and widened by 100 on each side.
		/// Range limits are 1-based, hence the -1. For example, lower X 0 and upper X 6000 accept
		/// only -100 &lt; x &lt; 6100. An empty point list passes.
		/// </summary>
		internal static bool AllPointsInBounds(List<Vector3> airXyzList)
		{
			bool result;
			if (DiffContext.CurrentParams.IsAllRange)
			{
				result = true;
			}
			else
			{
				Vector3 lower = new Vector3(DiffBuilder.CurrentGrid.XGrids[DiffContext.CurrentParams.XRange.Item1 - 1].Item2, DiffBuilder.CurrentGrid.YGrids[DiffContext.CurrentParams.YRange.Item1 - 1].Item2, DiffBuilder.CurrentGrid.Floors[DiffContext.CurrentParams.ZRange.Item1 - 1].Item2);
				Vector3 upper = new Vector3(DiffBuilder.CurrentGrid.XGrids[DiffContext.CurrentParams.XRange.Item2 - 1].Item2, DiffBuilder.CurrentGrid.YGrids[DiffContext.CurrentParams.YRange.Item2 - 1].Item2, DiffBuilder.CurrentGrid.Floors[DiffContext.CurrentParams.ZRange.Item2 - 1].Item2);
				foreach (Vector3 point in airXyzList)
				{
					if (lower.X - 100.0 >= point.X || point.X >= upper.X + 100.0 || lower.Y - 100.0 >= point.Y || point.Y >= upper.Y + 100.0 || lower.Z - 100.0 >= point.Z || point.Z >= upper.Z + 100.0)
					{
						return false;
					}
				}
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Returns the position whose distance from the member's EndPointCentroid satisfies the
		/// nearest-distance predicate. A single element returns 0 without computing any distance.
		/// FindIndex yields -1 if the predicate accepts no entry.
		/// </summary>
		private static int FindNearestPolygon(List<ElementData2> celJList, DiffBuilder.DiffMember clmSB)
		{
			DistanceSearch search = new DistanceSearch();
			if (celJList.Count == 1)
			{
				return 0;
			}
			search.SbCoord = clmSB.EndPointCentroid;
			search.distList = celJList.Select(new Func<ElementData2, double>(search.DistanceToSbCoord)).ToList<double>();
			return search.distList.FindIndex(new Predicate<double>(search.EqualsNearestDistance));
		}

		/// <summary>
		/// The lists are joined in array order, building a new list at each step, and an empty
		/// array gives an empty list.
		/// </summary>
		private static List<ParamEntry> ConcatLists(List<ParamEntry>[] uclLists)
		{
			List<ParamEntry> list = new List<ParamEntry>();
			foreach (List<ParamEntry> second in uclLists)
			{
				list = list.Concat(second).ToList<ParamEntry>();
			}
			return list;
		}

		/// <summary>
		/// Collects the distinct handles of the group's elements. A single distinct handle is
		/// returned as it is, and several are joined by ConcatWith using a StringTable fragment.
		/// </summary>
		private static string JoinDistinctNames(ElementData2[] celJList)
		{
			List<string> list = celJList.Select(new Func<ElementData2, string>(DelegateCache.Instance.GetHandle)).Distinct<string>().ToList<string>();
			string result;
			if (list.Count == 1)
			{
				result = list[0];
			}
			else
			{
				result = list.ConcatWith(StringTable.Fragment188());
			}
			return result;
		}

		/// <summary>
		/// Reports a change when the level or grid changed, when any member record exists, or when
		/// any change record passes HasActiveParams. The checks run in that order and stop at the
		/// first true one.
		/// </summary>
		internal static bool HasAnyChange()
		{
			bool result;
			if (DiffContext.CurrentParams.DiffOptions.IsLevelChanged)
			{
				result = true;
			}
			else if (DiffContext.CurrentParams.DiffOptions.IsGridChanged)
			{
				result = true;
			}
			else if (DiffRecords.BuzaiRecords.Any<DiffRecords.BuzaiRecord>())
			{
				result = true;
			}
			else
			{
				result = DiffRecords.ChangeRecords.Any(new Func<DiffRecords.BuzaiChange, bool>(DelegateCache.Instance.HasActiveParams));
			}
			return result;
		}

		internal static void AddAddedEntry(int newLoopNo, EnumBuzaiType eBuzaiType, string valueName, List<DiffRecords.ParamEntry> parameterList, List<string> axisNameList, List<int> rowNumberList)
		{
			// Added entries use -1 as the old-side number, put the name in the new-side slot and
			// leave the old-side name empty.
			DiffRecords.ChangeRecords.Add(new DiffRecords.BuzaiChange(newLoopNo, -1, eBuzaiType, valueName, "", EnumState.追加, false, false, false, false, false, false, false, false, false, parameterList, axisNameList, rowNumberList, null));
		}

		internal static void AddDeletedEntry(int maeLoopNo, EnumBuzaiType eBuzaiType, string valueName, List<DiffRecords.ParamEntry> parameterList, List<string> axisNameList)
		{
			// Deleted entries mirror added ones, with -1 as the new side and the name on the old
			// side. They also differ by setting the last boolean flag to true and by carrying no
			// row numbers.
			DiffRecords.ChangeRecords.Add(new DiffRecords.BuzaiChange(-1, maeLoopNo, eBuzaiType, "", valueName, EnumState.削除, false, false, false, false, false, false, false, false, true, parameterList, axisNameList, null, null));
		}

		internal static void AddChangedEntry(int newLoopNo, int maeLoopNo, EnumBuzaiType eBuzaiType, string nValueName, string mValueName, List<DiffRecords.ParamEntry> parameterList, List<string> axisNameList, List<int> rowNumberList = null)
		{
			DiffRecords.ChangeRecords.Add(new DiffRecords.BuzaiChange(newLoopNo, maeLoopNo, eBuzaiType, nValueName, mValueName, EnumState.変更, false, false, false, false, false, false, false, false, false, parameterList, axisNameList, rowNumberList, null));
		}

		/// <summary>
		/// Returns the 1-based number of the floor whose height is nearest z, with ties going to
		/// the lower floor. For example, floors at 0, 3000 and 6000 with z = 3100 give differences
		/// 3100, 100 and 2900, so the method returns 2.
		/// </summary>
		internal static int FindGridIndex(double z)
		{
			GridDistanceSearch search = new GridDistanceSearch();
			search.ReferenceValue = z;
			search.diffList = DiffBuilder.CurrentGrid.Floors.Select(new Func<ValueTuple<string, double>, double>(search.AbsDiffFromReference)).ToList<double>();
			return search.diffList.FindIndex(new Predicate<double>(search.EqualsMinDiff)) + 1;
		}

		/// <summary>
		/// Tests the rectangle of X and Y axis indices spanned by the two ends. For example, ends
		/// at (2,1,3) and (4,1,3) check cells x 2..4, y 1. With isKasakai the level comes from the
		/// lower Z coordinate and is tested without the level offset; otherwise the lower axis
		/// index Item3 is tested with the offset.
		/// </summary>
		internal static bool SpansIntersect(DiffBuilder.MemberEnd min, DiffBuilder.MemberEnd max, bool isKasakai)
		{
			bool result;
			if (isKasakai)
			{
				int levelNo = BeamParamBuilder.FindGridIndex(Math.Min(min.EndPoint.Z, max.EndPoint.Z));
				result = BeamParamBuilder.AnyCellInRange(Math.Min(min.AxisIndices.Item1, max.AxisIndices.Item1), Math.Max(min.AxisIndices.Item1, max.AxisIndices.Item1), Math.Min(min.AxisIndices.Item2, max.AxisIndices.Item2), Math.Max(min.AxisIndices.Item2, max.AxisIndices.Item2), levelNo, false);
			}
			else
			{
				result = BeamParamBuilder.AnyCellInRange(Math.Min(min.AxisIndices.Item1, max.AxisIndices.Item1), Math.Max(min.AxisIndices.Item1, max.AxisIndices.Item1), Math.Min(min.AxisIndices.Item2, max.AxisIndices.Item2), Math.Max(min.AxisIndices.Item2, max.AxisIndices.Item2), Math.Min(min.AxisIndices.Item3, max.AxisIndices.Item3), true);
			}
			return result;
		}

		/// <summary>
		/// Bounds are inclusive, and the loop stops at the first selected cell. If minX &gt; maxX
		/// or minY &gt; maxY, no cell is tested and the result is false.
		/// </summary>
		internal static bool AnyCellInRange(int minX, int maxX, int minY, int maxY, int z, bool kijunMm)
		{
			for (int i = minX; i <= maxX; i++)
			{
				for (int j = minY; j <= maxY; j++)
				{
					if (BeamParamBuilder.IsCellInSelection(i, j, z, kijunMm))
					{
						return true;
					}
				}
			}
			return false;
		}

		internal static bool IsLevelInSelection(int z, bool kijunMm = false)
		{
			// Passing the lower X and Y range bounds makes the X and Y checks pass whenever each
			// range is well-formed, so the result depends on z alone.
			return BeamParamBuilder.IsCellInSelection(DiffContext.CurrentParams.XRange.Item1, DiffContext.CurrentParams.YRange.Item1, z, kijunMm);
		}

		internal static bool IsTupleInSelection(ValueTuple<int, int, int> zi, bool kijunMm = false)
		{
			return BeamParamBuilder.IsCellInSelection(zi.Item1, zi.Item2, zi.Item3, kijunMm);
		}

		/// <summary>
		/// Without kijunMm, all three indices must lie inside their inclusive ranges. With kijunMm,
		/// X and Y are checked the same way, but Z passes when z-1 is in range, or when z itself is
		/// in range and IncludeSameLevel is set. For example, with ZRange (2,3), z = 4 passes
		/// through z-1 = 3, while z = 2 passes only with IncludeSameLevel.
		/// </summary>
		private static bool IsCellInSelection(int buzaiXYzi, int buzaiYi, int buzaiZi, bool kijunMm = false)
		{
			bool result;
			if (DiffContext.CurrentParams.IsAllRange)
			{
				result = true;
			}
			else if (!kijunMm)
			{
				result = (DiffContext.CurrentParams.XRange.Item1 <= buzaiXYzi && buzaiXYzi <= DiffContext.CurrentParams.XRange.Item2 && DiffContext.CurrentParams.YRange.Item1 <= buzaiYi && buzaiYi <= DiffContext.CurrentParams.YRange.Item2 && DiffContext.CurrentParams.ZRange.Item1 <= buzaiZi && buzaiZi <= DiffContext.CurrentParams.ZRange.Item2);
			}
			else
			{
				result = (DiffContext.CurrentParams.XRange.Item1 <= buzaiXYzi && buzaiXYzi <= DiffContext.CurrentParams.XRange.Item2 && DiffContext.CurrentParams.YRange.Item1 <= buzaiYi && buzaiYi <= DiffContext.CurrentParams.YRange.Item2 && ((DiffContext.CurrentParams.IncludeSameLevel && DiffContext.CurrentParams.ZRange.Item1 <= buzaiZi && buzaiZi <= DiffContext.CurrentParams.ZRange.Item2) || (1 <= buzaiZi && DiffContext.CurrentParams.ZRange.Item1 <= buzaiZi - 1 && buzaiZi - 1 <= DiffContext.CurrentParams.ZRange.Item2)));
			}
			return result;
		}

		/// <summary>
		/// Before-side labels start with the part of Zname[maxZ] after the first LevelSeparator. If
		/// there is no separator, IndexOf gives -1, so the whole name is kept. If that part is
		/// empty, a number built from LevelNumberFormat and maxZ is used instead. The value name
		/// follows, then the text of ext unless ext is no.
		/// </summary>
		private static string BuildLabel(string valueName, int maxZ, bool isAfter = false, EnumOCI ext = EnumOCI.no)
		{
			string result = "";
			if (!isAfter)
			{
				string str = JobData.JikuName.Zname[maxZ].Substring(JobData.JikuName.Zname[maxZ].IndexOf(StringTable.LevelSeparator()) + 1);
				if (str == "")
				{
					str = string.Format(StringTable.LevelNumberFormat(), maxZ);
				}
				result += str;
			}
			result += valueName;
			if (ext != EnumOCI.no)
			{
				result += ExtEnumText.ToText(ext);
			}
			return result;
		}
	}
}
