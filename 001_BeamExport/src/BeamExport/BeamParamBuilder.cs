/*
 * Gathers the structural members held in DataRegistry into ElementData2 records, sorts them by
 * kind with the DelegateCache predicates, and stores the grouped result in the static CachedSets.
 * GroupPairs is the entry point. It calls BuildElementList once, then passes the column, beam and
 * small-beam subsets to GroupPairsByTolerance and the foundation subset to
 * GroupFoundationsWithPiles. Elements that share a GUID are joined into arrays: RC and S members
 * are paired with RC first, and foundations are gathered with their piles. Every call replaces
 * CachedSets, so readers see only the latest run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DiffTool;
using DiffCommon;

namespace BeamExport
{
	internal partial class BeamParamBuilder
	{
		internal static bool GroupPairs()
		{
			// A fresh ElementSet is created before any grouping, so groups from an earlier call
			// are dropped rather than merged.
			BeamParamBuilder.CachedSets = new BeamParamBuilder.ElementSet();
			// The list is built once, and every filter below runs over this same snapshot of the
			// registry.
			List<BeamParamBuilder.ElementData2> elements = BeamParamBuilder.BuildElementList();
			List<BeamParamBuilder.ElementData2> columns = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsColumn)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> beams = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsBeam)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> smallBeams = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSmallBeam)).ToList<BeamParamBuilder.ElementData2>();
			// Columns are grouped with isMakeCode false, so their pairing tolerance comes from the
			// middle width and height parameters. Beams and small beams use the full width and
			// height.
			BeamParamBuilder.CachedSets.ColumnGroups = BeamParamBuilder.GroupPairsByTolerance(columns, false);
			BeamParamBuilder.CachedSets.BeamGroups = BeamParamBuilder.GroupPairsByTolerance(beams, true);
			BeamParamBuilder.CachedSets.SmallBeamGroups = BeamParamBuilder.GroupPairsByTolerance(smallBeams, true);
			// Items that pass IsBrace, IsWall or IsSlab are stored as flat lists and are never
			// paired.
			BeamParamBuilder.CachedSets.BraceItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsBrace)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.WallItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsWall)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.SlabItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSlab)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> foundations = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsFoundation)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.FoundationGroups = BeamParamBuilder.GroupFoundationsWithPiles(foundations);
			// No path returns false; exceptions from the helpers propagate to the caller.
			return true;
		}

		internal static List<BeamParamBuilder.ElementData2> BuildElementList()
		{
			// Elements are appended in registry order: columns, beams, walls, slabs, then objects.
			List<BeamParamBuilder.ElementData2> list = new List<BeamParamBuilder.ElementData2>();

			using (List<DataColumn>.Enumerator enumerator = DataRegistry.columnList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataColumn column = enumerator.Current;
					// Bottom comes before Top, so Points[0] and Points[1] are the two ends
					// compared during tolerance pairing.
					List<Vector3> points = new List<Vector3>
					{
						column.Bottom,
						column.Top
					};
					string typeName = column.TypeName;
					string guid_ifc = column.guid_ifc;
					// Only PROFILE maps to S; every other structure type is treated as RC.
					EnumKind em = (Data.STRUCTURE_TYPE.PROFILE != column.StructureType) ? EnumKind.RC : EnumKind.S;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParameterList(column, em);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.柱, points, typeName, guid_ifc, pro, column.GUID, em));
				}
			}
			using (List<DataBeam>.Enumerator enumerator = DataRegistry.beamList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataBeam beam = enumerator.Current;
					// Each beam end has its offset added, so pairing compares the offset positions
					// rather than the raw Start and End.
					List<Vector3> points = new List<Vector3>
					{
						beam.Start + beam.OffsetStart,
						beam.End + beam.OffsetEnd
					};
					string guid_ifc = beam.guid_ifc;
					// The IFC property string read here decides the branch below by comparing it
					// against StringTable values.
					string @string = IfcPropertyExtensions.Get_IFCProperty_String(beam.IFCProperties, StringTable.Ή());
					// On a match the beam becomes a ブレース. It is named by ID instead of TypeName
					// and gets kind no, so it carries neither RC nor S.
					if (@string == StringTable.Ї())
					{
						string iD = beam.ID;
						List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParams(beam, EnumKind.no);
						list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.ブレース, points, iD, guid_ifc, pro, beam.GUID, EnumKind.no));
					}
					else
					{
						string typeName = beam.TypeName;
						EnumKind em = (Data.STRUCTURE_TYPE.PROFILE != beam.StructureType) ? EnumKind.RC : EnumKind.S;
						List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParams(beam, em);
						// Either of two StringTable values gives 小梁; any other value, including no
						// match, gives 梁.
						EnumBuzaiType ty = (@string == StringTable.Ћ() || @string == StringTable.LoadText_9122_8()) ? EnumBuzaiType.小梁 : EnumBuzaiType.梁;
						list.Add(new BeamParamBuilder.ElementData2(ty, points, typeName, guid_ifc, pro, beam.GUID, em));
					}
				}
			}
			using (List<DataWall>.Enumerator enumerator = DataRegistry.wallList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataWall wall = enumerator.Current;
					string typeName = wall.TypeName;
					// The four wall corners are listed in the order startLow, startHigh, endHigh,
					// endLow.
					List<Vector3> points = new List<Vector3>
					{
						wall.startLow,
						wall.startHigh,
						wall.endHigh,
						wall.endLow
					};
					string guid_ifc = wall.guid_ifc;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildWallParams(wall);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.壁, points, typeName, guid_ifc, pro, wall.GUID, EnumKind.no));
				}
			}
			using (List<DataSlab>.Enumerator enumerator = DataRegistry.slabList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataSlab slab = enumerator.Current;
					string typeName = slab.TypeName;
					// Each slab point is mapped through SlabPointWorldPosition, in the same order
					// as slab.Positions.
					List<Vector3> points = slab.Positions.Select(new Func<SlabPoint, Vector3>(BeamParamBuilder.DelegateCache.Instance.SlabPointWorldPosition)).ToList<Vector3>();
					string guid_ifc = slab.guid_ifc;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildSlabProperties(slab);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.スラブ, points, typeName, guid_ifc, pro, slab.GUID, EnumKind.no));
				}
			}
			using (List<DataObject>.Enumerator enumerator = DataRegistry.objectList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataObject foundation = enumerator.Current;
					// An object is in temp mode when its library name equals the last entry of
					// columnLabels. Enumerable.Last throws if columnLabels is empty.
					bool tempMode = foundation.libraryName == DataRegistry.columnLabels.Last<string>();
					List<Vector3> points = new List<Vector3>
					{
						foundation.Position
					};
					string iD = foundation.ID;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParamList(foundation, tempMode);
					// The same tempMode flag picks both the parameter set and the kind, temp or
					// kisogari.
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.基礎, points, iD, foundation.guid_ifc, pro, foundation.GUID, tempMode ? EnumKind.temp : EnumKind.kisogari));
				}
			}
			return list;
		}

		private static List<BeamParamBuilder.ElementData2[]> GroupPairsByTolerance(List<BeamParamBuilder.ElementData2> elements, bool isMakeCode = false)
		{
			BeamParamBuilder.GroupCollection groups = new BeamParamBuilder.GroupCollection();
			groups.GroupResults = new List<BeamParamBuilder.ElementData2[]>();
			// The GUIDs are deduplicated in first-seen order, and each set of members sharing a
			// GUID is handled separately. A set can never be empty, because every GUID comes from
			// the list itself.
			foreach (string guid in elements.Select(new Func<BeamParamBuilder.ElementData2, string>(BeamParamBuilder.DelegateCache.Instance.GetGuid)).Distinct<string>().ToList<string>())
			{
				BeamParamBuilder.ElementGuidMatcher matcher = new BeamParamBuilder.ElementGuidMatcher();
				matcher.Guid = guid;
				List<BeamParamBuilder.ElementData2> sameGuid = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(matcher.MatchesGuid)).ToList<BeamParamBuilder.ElementData2>();
				if (sameGuid.Count == 1)
				{
					BeamParamBuilder.AddSingleGroup(sameGuid[0], ref groups);
				}
				else if (sameGuid.Count == 2)
				{
					// With exactly two members, an RC and S pair is stored with RC first, whatever
					// the input order. For example, [S, RC] becomes [RC, S].
					if (sameGuid[0].Kind == EnumKind.RC && sameGuid[1].Kind == EnumKind.S)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							sameGuid[0],
							sameGuid[1]
						});
					}
					else if (sameGuid[0].Kind == EnumKind.S && sameGuid[1].Kind == EnumKind.RC)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							sameGuid[1],
							sameGuid[0]
						});
					}
					else
					{
						// Two members that are not one RC and one S, such as two RC, are each
						// added through AddSingleGroup.
						BeamParamBuilder.AddSingleGroup(sameGuid[0], ref groups);
						BeamParamBuilder.AddSingleGroup(sameGuid[1], ref groups);
					}
				}
				else
				{
					// With three or more members, the set is split by the IsReinforcedConcrete and
					// IsSteel predicates and matched by end positions.
					List<BeamParamBuilder.ElementData2> rcMembers = sameGuid.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsReinforcedConcrete)).ToList<BeamParamBuilder.ElementData2>();
					List<BeamParamBuilder.ElementData2> steelMembers = sameGuid.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSteel)).ToList<BeamParamBuilder.ElementData2>();
					foreach (BeamParamBuilder.ElementData2 rc in rcMembers)
					{
						double tolerance;
						if (isMakeCode)
						{
							// The tolerance is half the larger section size. For example, width
							// 300 and height 600 give 300.
							tolerance = BeamParamBuilder.ComputeHalfMaxTolerance(rc);
						}
						else
						{
							tolerance = BeamParamBuilder.ComputeHalfMaxMiddleTolerance(rc);
						}
						bool paired = false;
						foreach (BeamParamBuilder.ElementData2 steel in steelMembers)
						{
							// Both ends must be strictly closer than the tolerance, in either the
							// same or the reversed direction. A tolerance of 0 can never match.
							if ((rc.Points[0].DistanceTo(steel.Points[0]) < tolerance && rc.Points[1].DistanceTo(steel.Points[1]) < tolerance) || (rc.Points[0].DistanceTo(steel.Points[1]) < tolerance && rc.Points[1].DistanceTo(steel.Points[0]) < tolerance))
							{
								paired = true;
								groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
								{
									rc,
									steel
								});
								// Each steel member can pair only once, going to the first RC in
								// order that is close enough. The break directly after Remove
								// keeps the foreach from touching the changed list again.
								steelMembers.Remove(steel);
								break;
							}
						}
						if (!paired)
						{
							groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
							{
								rc
							});
						}
					}
					// Steel members left unpaired each become their own single-element group.
					foreach (BeamParamBuilder.ElementData2 steel in steelMembers)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							steel
						});
					}
				}
			}
			return groups.GroupResults;
		}

		internal static double ComputeHalfMaxTolerance(BeamParamBuilder.ElementData2 data)
		{
			// A missing parameter counts as 0. A present Value is unboxed to double, so any other
			// boxed type throws InvalidCastException.
			object width = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsWidthParam))?.Value;
			object height = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsHeightParam))?.Value;
			double widthValue = (width == null) ? 0.0 : ((double)width);
			double heightValue = (height == null) ? 0.0 : ((double)height);
			// If both sizes are missing, the result is 0, and the strict less-than test in
			// GroupPairsByTolerance then never pairs this member.
			return Math.Max(widthValue, heightValue) / 2.0;
		}

		internal static double ComputeHalfMaxMiddleTolerance(BeamParamBuilder.ElementData2 data)
		{
			// This works the same way as ComputeHalfMaxTolerance but reads the middle width and
			// height parameters; GroupPairs uses it for columns.
			object middleWidth = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsMiddleWidthParam))?.Value;
			object middleHeight = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsMiddleHeightParam))?.Value;
			double widthValue = (middleWidth == null) ? 0.0 : ((double)middleWidth);
			double heightValue = (middleHeight == null) ? 0.0 : ((double)middleHeight);
			return Math.Max(widthValue, heightValue) / 2.0;
		}

		private static List<BeamParamBuilder.ElementData2[]> GroupFoundationsWithPiles(List<BeamParamBuilder.ElementData2> elements)
		{
			BeamParamBuilder.GroupCollection groups = new BeamParamBuilder.GroupCollection();
			groups.GroupResults = new List<BeamParamBuilder.ElementData2[]>();
			foreach (string guid in elements.Select(new Func<BeamParamBuilder.ElementData2, string>(BeamParamBuilder.DelegateCache.Instance.GetGuid)).Distinct<string>().ToList<string>())
			{
				BeamParamBuilder.ElementGuidMatcher matcher = new BeamParamBuilder.ElementGuidMatcher();
				matcher.Guid = guid;
				List<BeamParamBuilder.ElementData2> source = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(matcher.MatchesGuid)).ToList<BeamParamBuilder.ElementData2>();
				// Within one GUID, the members are split into foundation-kind and pile-kind lists.
				List<BeamParamBuilder.ElementData2> foundations = source.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsFoundationKind)).ToList<BeamParamBuilder.ElementData2>();
				List<BeamParamBuilder.ElementData2> piles = source.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsPileKind)).ToList<BeamParamBuilder.ElementData2>();
				if (foundations.Count == 1)
				{
					// A single foundation takes every pile that shares its GUID.
					BeamParamBuilder.AddGroupWithKuis(foundations[0], piles, ref groups);
				}
				else if (foundations.Count == 0)
				{
					// With no foundation, each pile is stored as its own group.
					foreach (BeamParamBuilder.ElementData2 item in piles)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							item
						});
					}
				}
				else
				{
					// Each foundation starts with an empty pile list, which the loop below fills.
					List<ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>> foundationPiles = foundations.Select(new Func<BeamParamBuilder.ElementData2, ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>>(BeamParamBuilder.DelegateCache.Instance.WrapWithEmptyList)).ToList<ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>>();
					foreach (BeamParamBuilder.ElementData2 data in piles)
					{
						BeamParamBuilder.CandidateItem csss = new BeamParamBuilder.CandidateItem();
						csss.KuiElement = data;
						BeamParamBuilder.ClosestMatch cstt = new BeamParamBuilder.ClosestMatch();
						// The pile's distance to each foundation is measured. FindIndex returns
						// the first index at the minimum, so a tie goes to the foundation listed
						// earliest.
						List<double> distances = foundationPiles.Select(new Func<ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>, double>(csss.DistanceToKui)).ToList<double>();
						cstt.minDist = distances.Min();
						int index = distances.FindIndex(new Predicate<double>(cstt.EqualsMinDistance));
						foundationPiles[index].Item2.Add(csss.KuiElement);
					}
					foreach (ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>> valueTuple in foundationPiles)
					{
						BeamParamBuilder.AddGroupWithKuis(valueTuple.Item1, valueTuple.Item2, ref groups);
					}
				}
			}
			// After grouping, the pile-count parameter of each group's first element, where
			// present, is set to the group size minus one.
			foreach (BeamParamBuilder.ElementData2[] group in groups.GroupResults)
			{
				BeamParamBuilder.ParamEntry entry = group[0].Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsPileCountParam));
				if (entry != null)
				{
					// For example, a group of one foundation and three piles stores 3, and a
					// single-element group stores 0.
					entry.Value = global::System.Linq.Enumerable.Count<BeamParamBuilder.ElementData2>(group) - 1;
				}
			}
			return groups.GroupResults;
		}

		/// <summary>
		/// This is static state shared by the whole class. It is replaced on every GroupPairs call
		/// and is null until the first call.
		/// </summary>
		internal static BeamParamBuilder.ElementSet CachedSets;
	}
}
