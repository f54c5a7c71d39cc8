using System;
using System.Collections.Generic;
using System.Linq;
using DiffTool;
using DiffCommon;

namespace BeamExport
{
	internal partial class BeamParamBuilder
	{
		/// <summary>
		/// Rebuilds the cached sets from scratch on every call. Columns, beams and small beams are
		/// paired RC with steel. Braces, walls and slabs are kept as flat lists, and foundations
		/// are grouped with their piles. The method always returns true.
		/// </summary>
		internal static bool GroupPairs()
		{
			BeamParamBuilder.CachedSets = new BeamParamBuilder.ElementSet();
			List<BeamParamBuilder.ElementData2> elements = BeamParamBuilder.BuildElementList();
			List<BeamParamBuilder.ElementData2> columns = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsColumn)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> beams = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsBeam)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> smallBeams = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSmallBeam)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.ColumnGroups = BeamParamBuilder.GroupPairsByTolerance(columns, false);
			BeamParamBuilder.CachedSets.BeamGroups = BeamParamBuilder.GroupPairsByTolerance(beams, true);
			BeamParamBuilder.CachedSets.SmallBeamGroups = BeamParamBuilder.GroupPairsByTolerance(smallBeams, true);
			BeamParamBuilder.CachedSets.BraceItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsBrace)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.WallItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsWall)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.SlabItems = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSlab)).ToList<BeamParamBuilder.ElementData2>();
			List<BeamParamBuilder.ElementData2> foundations = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsFoundation)).ToList<BeamParamBuilder.ElementData2>();
			BeamParamBuilder.CachedSets.FoundationGroups = BeamParamBuilder.GroupFoundationsWithPiles(foundations);
			return true;
		}

		/// <summary>
		/// Builds a single element list from the registry lists in a fixed order: columns, beams,
		/// walls, slabs, then foundation objects. Element order inside each category follows this
		/// order.
		/// </summary>
		internal static List<BeamParamBuilder.ElementData2> BuildElementList()
		{
			List<BeamParamBuilder.ElementData2> list = new List<BeamParamBuilder.ElementData2>();

			using (List<DataColumn>.Enumerator enumerator = DataRegistry.columnList.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DataColumn current = enumerator.Current;
					List<Vector3> list2 = new List<Vector3>
					{
						current.Bottom,
						current.Top
					};
					string typeName = current.TypeName;
					string guid_ifc = current.guid_ifc;
					// Any structure type other than a profile is treated as RC, so a member is
					// classed as steel only when its type is a profile.
					EnumKind em = (Data.STRUCTURE_TYPE.PROFILE != current.StructureType) ? EnumKind.RC : EnumKind.S;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParameterList(current, em);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.柱, list2, typeName, guid_ifc, pro, current.GUID, em));
				}
			}
			using (List<DataBeam>.Enumerator enumerator2 = DataRegistry.beamList.GetEnumerator())
			{
				while (enumerator2.MoveNext())
				{
					DataBeam current2 = enumerator2.Current;
					// Beam end points include their offsets, so the distances used for pairing are
					// measured at the offset positions.
					List<Vector3> list3 = new List<Vector3>
					{
						current2.Start + current2.OffsetStart,
						current2.End + current2.OffsetEnd
					};
					string guid_ifc2 = current2.guid_ifc;
					string @string = IfcPropertyExtensions.Get_IFCProperty_String(current2.IFCProperties, StringTable.Ή());
					// A beam whose IFC string property matches the first value is taken as a
					// brace. It is labelled with its ID rather than its type name, and it carries
					// no RC or steel kind, so it never takes part in RC and steel pairing.
					if (@string == StringTable.Ї())
					{
						string iD = current2.ID;
						List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParams(current2, EnumKind.no);
						list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.ブレース, list3, iD, guid_ifc2, pro, current2.GUID, EnumKind.no));
					}
					else
					{
						string typeName2 = current2.TypeName;
						EnumKind em2 = (Data.STRUCTURE_TYPE.PROFILE != current2.StructureType) ? EnumKind.RC : EnumKind.S;
						List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParams(current2, em2);
						// Either of two property values makes the member a small beam. Any other
						// value makes it a main beam.
						EnumBuzaiType ty = (@string == StringTable.Ћ() || @string == StringTable.LoadText_9122_8()) ? EnumBuzaiType.小梁 : EnumBuzaiType.梁;
						list.Add(new BeamParamBuilder.ElementData2(ty, list3, typeName2, guid_ifc2, pro, current2.GUID, em2));
					}
				}
			}
			using (List<DataWall>.Enumerator enumerator3 = DataRegistry.wallList.GetEnumerator())
			{
				while (enumerator3.MoveNext())
				{
					DataWall current3 = enumerator3.Current;
					string typeName3 = current3.TypeName;
					List<Vector3> list4 = new List<Vector3>
					{
						current3.startLow,
						current3.startHigh,
						current3.endHigh,
						current3.endLow
					};
					string guid_ifc3 = current3.guid_ifc;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildWallParams(current3);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.壁, list4, typeName3, guid_ifc3, pro, current3.GUID, EnumKind.no));
				}
			}
			using (List<DataSlab>.Enumerator enumerator4 = DataRegistry.slabList.GetEnumerator())
			{
				while (enumerator4.MoveNext())
				{
					DataSlab current4 = enumerator4.Current;
					string typeName2 = current4.TypeName;
					List<Vector3> list5 = current4.Positions.Select(new Func<SlabPoint, Vector3>(BeamParamBuilder.DelegateCache.Instance.SlabPointWorldPosition)).ToList<Vector3>();
					string guid_ifc4 = current4.guid_ifc;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildSlabProperties(current4);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.スラブ, list5, typeName2, guid_ifc4, pro, current4.GUID, EnumKind.no));
				}
			}
			using (List<DataObject>.Enumerator enumerator5 = DataRegistry.objectList.GetEnumerator())
			{
				while (enumerator5.MoveNext())
				{
					DataObject current5 = enumerator5.Current;
					// A foundation object counts as temporary only when its library name equals
					// the last column label. Every other object is marked as the other foundation
					// kind.
					bool tempMode = current5.libraryName == DataRegistry.columnLabels.Last<string>();
					List<Vector3> list6 = new List<Vector3>
					{
						current5.Position
					};
					string iD2 = current5.ID;
					List<BeamParamBuilder.ParamEntry> pro = BeamParamBuilder.BuildParamList(current5, tempMode);
					list.Add(new BeamParamBuilder.ElementData2(EnumBuzaiType.基礎, list6, iD2, current5.guid_ifc, pro, current5.GUID, tempMode ? EnumKind.temp : EnumKind.kisogari));
				}
			}
			return list;
		}

		/// <summary>
		/// Groups members by identifier. Each resulting array holds one element, or an RC and steel
		/// pair with RC first.
		/// </summary>
		private static List<BeamParamBuilder.ElementData2[]> GroupPairsByTolerance(List<BeamParamBuilder.ElementData2> tmp, bool isMakeCode = false)
		{
			BeamParamBuilder.GroupCollection groups = new BeamParamBuilder.GroupCollection();
			groups.GroupResults = new List<BeamParamBuilder.ElementData2[]>();
			foreach (string guid in tmp.Select(new Func<BeamParamBuilder.ElementData2, string>(BeamParamBuilder.DelegateCache.Instance.GetGuid)).Distinct<string>().ToList<string>())
			{
				BeamParamBuilder.ElementGuidMatcher matcher = new BeamParamBuilder.ElementGuidMatcher();
				matcher.Guid = guid;
				List<BeamParamBuilder.ElementData2> list = tmp.Where(new Func<BeamParamBuilder.ElementData2, bool>(matcher.MatchesGuid)).ToList<BeamParamBuilder.ElementData2>();
				if (list.Count == 1)
				{
					BeamParamBuilder.AddSingleGroup(list[0], ref groups);
				}
				else if (list.Count == 2)
				{
					// Every two-element group puts the RC member first and the steel member
					// second, whatever order they arrived in.
					if (list[0].Kind == EnumKind.RC && list[1].Kind == EnumKind.S)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							list[0],
							list[1]
						});
					}
					else if (list[0].Kind == EnumKind.S && list[1].Kind == EnumKind.RC)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							list[1],
							list[0]
						});
					}
					else
					{
						BeamParamBuilder.AddSingleGroup(list[0], ref groups);
						BeamParamBuilder.AddSingleGroup(list[1], ref groups);
					}
				}
				else
				{
					// With three or more members sharing one identifier, pairing falls back to
					// geometry. Members that are neither RC nor steel are in neither list and get
					// no group here.
					List<BeamParamBuilder.ElementData2> list2 = list.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsReinforcedConcrete)).ToList<BeamParamBuilder.ElementData2>();
					List<BeamParamBuilder.ElementData2> list3 = list.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsSteel)).ToList<BeamParamBuilder.ElementData2>();
					foreach (BeamParamBuilder.ElementData2 data in list2)
					{
						double num;
						// Beams and small beams use the first tolerance parameter pair and columns
						// use the second, depending on the flag passed by the caller.
						if (isMakeCode)
						{
							num = BeamParamBuilder.ComputeHalfMaxTolerance(data);
						}
						else
						{
							num = BeamParamBuilder.ComputeHalfMaxTolerance2(data);
						}
						bool flag = false;
						foreach (BeamParamBuilder.ElementData2 data2 in list3)
						{
							// An RC member pairs with a steel member when both end points lie
							// within the tolerance, in either direction, so a steel member drawn
							// from the opposite end still matches. The comparison is strict, so a
							// zero tolerance never pairs anything.
							if ((data.Points[0].DistanceTo(data2.Points[0]) < num && data.Points[1].DistanceTo(data2.Points[1]) < num) || (data.Points[0].DistanceTo(data2.Points[1]) < num && data.Points[1].DistanceTo(data2.Points[0]) < num))
							{
								flag = true;
								groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
								{
									data,
									data2
								});
								// Removing the matched steel member keeps it from pairing with a
								// second RC member; the loop breaks at once, so the list is not
								// enumerated after the removal.
								list3.Remove(data2);
								break;
							}
						}
						if (!flag)
						{
							groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
							{
								data
							});
						}
					}
					// Steel members left unmatched after every RC member has been tried become
					// single-element groups, so no member from either kind is dropped.
					foreach (BeamParamBuilder.ElementData2 data3 in list3)
					{
						groups.GroupResults.Add(new BeamParamBuilder.ElementData2[]
						{
							data3
						});
					}
				}
			}
			return groups.GroupResults;
		}

		internal static double ComputeHalfMaxTolerance(BeamParamBuilder.ElementData2 data)
		{
			object width = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsWidthParam))?.Value;
			object height = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsHeightParam))?.Value;
			double widthValue = (width == null) ? 0.0 : ((double)width);
			double heightValue = (height == null) ? 0.0 : ((double)height);
			// A missing or null parameter counts as zero. The tolerance is half the larger of the
			// two values, so 600 and 400 give 300, the distance allowed at each end.
			return Math.Max(widthValue, heightValue) / 2.0;
		}

		internal static double ComputeHalfMaxTolerance2(BeamParamBuilder.ElementData2 data)
		{
			object middleWidth = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsMiddleWidthParam))?.Value;
			object middleHeight = data.Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsMiddleHeightParam))?.Value;
			double widthValue = (middleWidth == null) ? 0.0 : ((double)middleWidth);
			double heightValue = (middleHeight == null) ? 0.0 : ((double)middleHeight);
			return Math.Max(widthValue, heightValue) / 2.0;
		}

		/// <summary>
		/// Groups foundation objects by element ID, attaching piles to the foundation they belong
		/// to.
		/// </summary>
		private static List<BeamParamBuilder.ElementData2[]> GroupFoundationsWithPiles(List<BeamParamBuilder.ElementData2> elements)
		{
			BeamParamBuilder.GroupCollection groups = new BeamParamBuilder.GroupCollection();
			groups.GroupResults = new List<BeamParamBuilder.ElementData2[]>();
			foreach (string guid in elements.Select(new Func<BeamParamBuilder.ElementData2, string>(BeamParamBuilder.DelegateCache.Instance.GetGuid)).Distinct<string>().ToList<string>())
			{
				BeamParamBuilder.ElementGuidMatcher matcher = new BeamParamBuilder.ElementGuidMatcher();
				matcher.Guid = guid;
				List<BeamParamBuilder.ElementData2> source = elements.Where(new Func<BeamParamBuilder.ElementData2, bool>(matcher.MatchesGuid)).ToList<BeamParamBuilder.ElementData2>();
				List<BeamParamBuilder.ElementData2> foundations = source.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsFoundationKind)).ToList<BeamParamBuilder.ElementData2>();
				List<BeamParamBuilder.ElementData2> piles = source.Where(new Func<BeamParamBuilder.ElementData2, bool>(BeamParamBuilder.DelegateCache.Instance.IsPileKind)).ToList<BeamParamBuilder.ElementData2>();
				if (foundations.Count == 1)
				{
					BeamParamBuilder.AddGroupWithKuis(foundations[0], piles, ref groups);
				}
				else if (foundations.Count == 0)
				{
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
					// Each foundation starts with an empty pile list that the nearest-distance
					// loop below fills.
					List<ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>> foundationPiles = foundations.Select(new Func<BeamParamBuilder.ElementData2, ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>>(BeamParamBuilder.DelegateCache.Instance.WrapWithEmptyList)).ToList<ValueTuple<BeamParamBuilder.ElementData2, List<BeamParamBuilder.ElementData2>>>();
					foreach (BeamParamBuilder.ElementData2 data in piles)
					{
						BeamParamBuilder.CandidateItem csss = new BeamParamBuilder.CandidateItem();
						csss.KuiElement = data;
						BeamParamBuilder.ClosestMatch cstt = new BeamParamBuilder.ClosestMatch();
						// Each pile joins the foundation whose distance from it is smallest. On a
						// tie FindIndex picks the first such foundation in list order, so the
						// earliest one wins.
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
			// After grouping, the first element of each group gets a count of the other elements
			// in it, so a foundation with three piles records 3. A group whose first element has
			// no matching parameter is left unchanged.
			foreach (BeamParamBuilder.ElementData2[] group in groups.GroupResults)
			{
				// In a pile-only group the first element is the pile itself, so the count is set
				// to 0 when that pile has the parameter.
				BeamParamBuilder.ParamEntry entry = group[0].Params.Find(new Predicate<BeamParamBuilder.ParamEntry>(BeamParamBuilder.DelegateCache.Instance.IsPileCountParam));
				if (entry != null)
				{
					entry.Value = global::System.Linq.Enumerable.Count<BeamParamBuilder.ElementData2>(group) - 1;
				}
			}
			return groups.GroupResults;
		}

		internal static BeamParamBuilder.ElementSet CachedSets;
	}
}
