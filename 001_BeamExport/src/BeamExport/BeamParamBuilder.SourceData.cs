/*
 * Turns model members and instruction data into viewer elements and difference records.
 * LoadSourceData must run first: it fills the ModelViewer grid names and Members, and later steps
 * look up Members indexes by Guid. BuildComparisonResults clears ChangeRecords and
 * SecondaryMembers, then calls GroupPairs. It then matches each member kind against cached
 * instruction data by Guid equal to Sign, adding one secondary viewer element per entry and, when
 * the kind is enabled, a changed, added or deleted entry. CollectBuzaiByTool handles the column
 * and beam kinds, whose instruction data comes in groups; CollectBuzaiByType handles single brace,
 * wall and slab items. Changed records are finally summarised into BuzaiRecords.
 */
using DiffCommon;
using DiffReport;
using DiffTool;
using System;
using System.Linq;
using System.Collections.Generic;

namespace BeamExport
{
    /// <summary>
    /// 入力データに関する集計処理クラス
    /// </summary>
    internal partial class BeamParamBuilder
    {
        /// <summary>
        /// 階情報を、指示階の情報を作る
        /// </summary>
        internal static void LoadSourceData()
        {
            // Frame names keep only the first tuple item of each grid entry, in the grid's own
            // order.
            ModelViewer.FrameXNames = DiffBuilder.CurrentGrid.XGrids.Select(a => a.Item1).ToList();
            ModelViewer.FrameYNames = DiffBuilder.CurrentGrid.YGrids.Select(a => a.Item1).ToList();
            // Floors are sorted by their second tuple item, highest first, and only their names
            // are kept; because OrderByDescending is stable, floors with equal values keep grid
            // order.
            ModelViewer.SourceNames = DiffBuilder.CurrentGrid.Floors.OrderByDescending(a => a.Item2).Select(a => a.Item1).ToList();

            // Members is rebuilt on every call. Later lookups by ReferenceId depend on its
            // indexes, so it must be filled before BuildComparisonResults runs.
            ModelViewer.Members = new List<ModelViewer.Element>();
            foreach (DiffBuilder.DiffMember clmSB in DiffBuilder.MemberList)
            {
                try
                {
                    // Each end becomes a point through the cached delegate, and the points keep
                    // the order of Ends.
                    var ptList = clmSB.Ends.Select(DelegateCache.Instance.GetEndPoint).ToList();

                    // A special-end member with a default Kind is dropped only if it is a column,
                    // girder or beam; other kinds with the same flags still get an element.
                    if (clmSB.IsSpecialEnd && clmSB.Kind == default)
                    {
                        if (clmSB.IsColumn || clmSB.IsGirOrBeam)
                        {
                            continue;
                        }
                    }

                    // The checks run top to bottom, so a member flagged as both column and girder
                    // becomes a column. A member matching no flag is treated as a slab.
                    var bzType = (clmSB.IsColumn ? DiffCommon.EnumBuzaiType.柱 :
                                  clmSB.IsGirder ? DiffCommon.EnumBuzaiType.梁 :
                                  clmSB.IsBeam ? DiffCommon.EnumBuzaiType.梁 :
                                  clmSB.IsWall ? DiffCommon.EnumBuzaiType.壁 :
                                  clmSB.IsFoundation ? DiffCommon.EnumBuzaiType.基礎 :
                                  clmSB.IsBrace ? DiffCommon.EnumBuzaiType.ブレース : DiffCommon.EnumBuzaiType.スラブ);
                    var plist = clmSB.XAxisNames;
                    var alist = clmSB.YAxisNames;
                    var levelName = clmSB.LevelName;

                    // Select(a => a).ToList() gives the element a list instance of its own rather
                    // than ptList itself.
                    var shijiTable = new ModelViewer.Element(ptList.Select(a => a).ToList(), bzType, clmSB.Guid, clmSB.FugoText, levelName, plist, alist);
                    ModelViewer.Members.Add(shijiTable);
                }
                catch (Exception e)
                {
                    // A failure on one member is logged and the loop goes on, so Members can hold
                    // fewer entries than MemberList.
                    AppUtilities.LogException(e, "労務単価データ取得に失敗しました");
                }
            }

            return;
        }

        /// <summary>
        /// 差分対象データ集計部材情報取得
        /// </summary>
        internal static void BuildComparisonResults()
        {
            // 柱など各部材の部材情報を作る
            // 断面画像用に部材図情報を作る
            DiffRecords.ChangeRecords = new List<DiffRecords.BuzaiChange>();
            // SecondaryMembers is cleared here because the collectors below append to it and
            // record positions in it.
            ModelViewer.SecondaryMembers = new List<ModelViewer.Element>();
            // The order is fixed: pairing first, then the collectors in this sequence, then
            // BuildDiffEntries. SecondaryMembers indexes therefore follow this kind order.
            GroupPairs();
            CollectBuzaiByTool(EnumBuzai.柱);
            CollectBuzaiByTool(EnumBuzai.間柱);
            CollectBuzaiByTool(EnumBuzai.大梁);
            CollectBuzaiByTool(EnumBuzai.小梁);
            CollectBuzaiByType(DiffCommon.EnumBuzaiType.ブレース);
            CollectBuzaiByType(DiffCommon.EnumBuzaiType.壁);
            CollectBuzaiByType(DiffCommon.EnumBuzaiType.スラブ);
            BuildDiffEntries();

            DiffRecords.BuzaiRecords = new List<DiffRecords.BuzaiRecord>();
            // Only changed records, which have a partner on both sides, are summarised.
            var compairTargets = DiffRecords.ChangeRecords.Where(DelegateCache.Instance.IsChanged).ToList();

            // 差分対象の部材名でグループ分けする
            foreach (var buzaiName in compairTargets.Select(DelegateCache.Instance.GetChangeName).Distinct().ToList())
            {
                // An exception while handling one name skips only that name; no record is added
                // for it and nothing is logged.
                try
                {
                    // 差分対象部材で、
                    var preInformation = compairTargets.Where(new ElementNameMatcher { TargetName = buzaiName }.MatchesName).ToList();
                    // かつ、集計ではない方
                    var information = preInformation.Where(DelegateCache.Instance.NameEqualsCode).ToList();
                    // Records whose name does not equal their code are left out; when none remain,
                    // the name is skipped.
                    if (information.Count == 0)
                        continue;

                    // The first remaining record decides the type for the whole name.
                    var buzaiType = information[0].BuzaiType;

                    // この部材名の部材要素を格納する
                    var changedInformation = information.Find(DelegateCache.Instance.IsChanged);
                    // Find returns the first changed record. Only that record supplies the
                    // parameters below; other records with the same name are not used.
                    if (changedInformation == null)
                        continue;

                    DiffCommon.EnumState EnumState = DiffCommon.EnumState.変更;
                    // A missing floor-name or mark parameter, or one with a null value, yields an
                    // empty string.
                    string mae = (string)(changedInformation.Params.Find(DelegateCache.Instance.IsFloorNameParam)?.Value ?? "");
                    string ato = (string)(changedInformation.Params.Find(DelegateCache.Instance.IsMarkParam)?.Value ?? "");

                    // Only secondary parameters that carry a value are compared. For example, if
                    // three such parameters all test equal, the name adds no record.
                    var items = changedInformation.Params.Where(DelegateCache.Instance.IsSecondaryParam).ToList();
                    items = items.Where(DelegateCache.Instance.HasParamValue).ToList();
                    // 差分がなければ対象外
                    if (!items.Any(DelegateCache.Instance.IsNotEqual))
                        continue;

                    // 差分対象部材情報を作る
                    DiffRecords.BuzaiRecords.Add(new DiffRecords.BuzaiRecord(buzaiType, mae, ato, EnumState, false, false, false, items));
                }
                catch
                {

                }
            }
        }

        /// <summary>
        /// 柱、梁
        /// </summary>
        private static void CollectBuzaiByTool(EnumBuzai ustatus)
        {
            // For the column type, members are gathered by the exact kind; every other kind is
            // gathered by its broader type.
            var etype = ustatus.ToEnumBuzaiType();
            var clmPtsAll = (etype == DiffCommon.EnumBuzaiType.柱) ? DiffBuilder.CollectByBuzai(ustatus) : DiffBuilder.CollectByType(etype);
            // Which cached group list feeds each kind: beams use the beam groups, columns the
            // column groups, and everything else the small-beam groups. Copies are taken so Remove
            // below does not alter the cache.
            var srcShijisAll = (etype == DiffCommon.EnumBuzaiType.梁) ?
                CachedSets.BeamGroups.Select(a => a).ToList() :
                (etype == DiffCommon.EnumBuzaiType.柱) ? CachedSets.ColumnGroups.Select(a => a).ToList() :
                CachedSets.SmallBeamGroups.Select(a => a).ToList();

            // shijisAll is the copy. Removes below shrink it so that only groups with no matching
            // member reach the final loop.
            var shijisAll = srcShijisAll;
            // The column groups hold several column kinds, so columns are narrowed to those whose
            // first entry's kind parameter matches this kind's text.
            if (etype == DiffCommon.EnumBuzaiType.柱)
            {
                shijisAll = shijisAll.Where(new BuzaiTextMatcher { buzaiText = ustatus.ToText() }.MatchesBuzaiText).ToList();
            }

            // 差分対象部材でなければ、図データのみ作成して終了
            if (!(DiffContext.CurrentParams.IsTargetBuzai(ustatus) && DiffContext.CurrentParams.DiffOptions.IsEnabled))
            {
                // When the kind is not targeted or diffing is disabled, each group still gets a
                // viewer element built from its first entry, with no level or axis names, and no
                // diff entry is made.
                foreach (var shijis in shijisAll)
                {
                    var clmName = JoinDistinctNames(shijis);
                    ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shijis[0].Points.Select(a => a).ToList(), etype, shijis[0].Sign, clmName, "", null, null));
                }
                return;
            }

            // 指示情報と図形情報を突き合わせて図データを作る
            foreach (var clmSB in clmPtsAll)
            {
                // A member group is represented by its first member for display code, Guid, ends,
                // level and axis names.
                var clmPol = clmSB[0].DisplayFugo;

                // 断面図情報
                var shijiArea = ModelViewer.Members.FindIndex(a => a.ReferenceId == clmSB[0].Guid);

                // 指示情報作成
                var shijis = shijisAll.Where(a => a[0].Sign == clmSB[0].Guid).ToList();
                // The parameter lists of every member in the group are joined to form the
                // model-side parameters.
                var shijisBase = ConcatLists(clmSB.Select(a => a.ParameterList).ToArray());
                // With no matching group, an added entry is recorded only if IsWithinMember
                // accepts the first member's ends; in every case the member is then skipped.
                if (shijis.Count() == 0)
                {
                    // この部材はダミー等不要部材のため、削除扱い
                    if (IsWithinMember(etype, clmSB[0].Ends, true))
                    {
                        var shijiList = ToDiffParams(shijisBase, true);
                        List<string> sentakusList = null;
                        var toShikiIdxs = clmSB.Select(a => a.PolyIndex).ToList();
                        AddAddedEntry(shijiArea, etype, clmPol, shijiList, sentakusList, toShikiIdxs);
                    }
                    continue;
                }

                // 境界が2重の場合があるので、共通の境界を探す
                var polyIdx = shijis.Count > 1 ? FindNearestPolygon(shijis.Select(a => a[0]).ToList(), clmSB[0]) : 0;
                var retSBs = shijis.Select((stent, i) => (stent, i)).ToList();
                // Every matched group is removed from shijisAll, even when IsWithinMember rejects
                // the member, so it is not reported again as unmatched. The removal does not
                // disturb this loop, which walks the separate retSBs list.
                foreach (var item in retSBs)
                {
                    var shiji = item.stent;
                    var idx = item.i;
                    var clmName = JoinDistinctNames(shiji);
                    ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shiji[0].Points.Select(a => a).ToList(), etype, shiji[0].Sign, clmName, clmSB[0].LevelName, clmSB[0].XAxisNames, clmSB[0].YAxisNames));

                    // The index is read right after Add, so it points at the element just added.
                    var shijiIdx = ModelViewer.SecondaryMembers.Count() - 1;
                    var clmsb2 = ConcatLists(shiji.Select(a => a.Params).ToArray());
                    var sentakus = shiji.Select(a => a.Note).ToList();

                    // この部材を差分対象部材にする場合のみ
                    if (IsWithinMember(etype, clmSB[0].Ends, true))
                    {
                        // 図データと指示情報を紐づける
                        if (idx == polyIdx)
                        {
                            // Only the chosen group is compared parameter by parameter against the
                            // model side.
                            var shijiList = BuildParamDiffs(shijisBase, clmsb2);
                            var toShikiIdxs = clmSB.Select(a => a.PolyIndex).ToList();

                            // 差分対象部材リストに登録
                            AddChangedEntry(shijiArea, shijiIdx, etype, clmPol, clmName, shijiList, sentakus, toShikiIdxs);
                        }
                        else
                        {
                            // 指示情報
                            var nullShijis = ToDiffParams(clmsb2, false);

                            // 差分対象部材リストに登録
                            AddDeletedEntry(shijiIdx, etype, clmPol, nullShijis, sentakus);
                        }
                    }

                    // 指示情報作成済み領域から、削除
                    shijisAll.Remove(shiji);
                }
            }

            // 余っている指示情報があれば、図データを持っていない部材、ということになる
            foreach (var shiji in shijisAll)
            {
                // Groups left here matched no model member. Each gets an element with no level or
                // axes, plus a deleted entry only when AllPointsInBounds accepts its first entry's
                // points.
                var clmName = JoinDistinctNames(shiji);
                ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shiji[0].Points.Select(a => a).ToList(), etype, shiji[0].Sign, clmName, "", null, null));
                var shijiIdx = ModelViewer.SecondaryMembers.Count() - 1;

                // 図データがない件は新規もしくは削除と判断し、差分としてきちんと表示する。
                if (AllPointsInBounds(shiji[0].Points))
                {
                    // 指示情報
                    var ptsAll = ToDiffParams(ConcatLists(shiji.Select(a => a.Params).ToArray()), false);
                    var sentakusList = shiji.Select(a => a.Note).ToList();

                    // The group's joined name is passed because there is no model display code to
                    // use.
                    AddDeletedEntry(shijiIdx, etype, clmName, ptsAll, sentakusList);
                }
            }
        }

        /// <summary>
        /// ブレース、スラブ、壁
        /// </summary>
        private static void CollectBuzaiByType(DiffCommon.EnumBuzaiType ustatus)
        {
            // Any other type gives empty lists and a false isTarget, so only the display branch
            // runs, and it adds nothing.
            var clmPtsAll = ustatus switch
            {
                DiffCommon.EnumBuzaiType.スラブ => DiffBuilder.MemberList.Where(_ => _.IsSlab == true).ToList(),
                DiffCommon.EnumBuzaiType.壁 => DiffBuilder.MemberList.Where(_ => _.IsWall == true).ToList(),
                DiffCommon.EnumBuzaiType.ブレース => DiffBuilder.MemberList.Where(_ => _.IsBrace == true).ToList(),
                _ => new List<DiffBuilder.DiffMember>(),
            };
            var srcShijisAll = ustatus switch
            {
                DiffCommon.EnumBuzaiType.スラブ => CachedSets.SlabItems.Select(a => a).ToList(),
                DiffCommon.EnumBuzaiType.壁 => CachedSets.WallItems.Select(a => a).ToList(),
                DiffCommon.EnumBuzaiType.ブレース => CachedSets.BraceItems.Select(a => a).ToList(),
                _ => new List<ElementData2>(),
            };
            // shijisAll is the copy, so the Removes below leave the cached items untouched.
            var shijisAll = srcShijisAll;
            var isTarget = ustatus switch
            {
                DiffCommon.EnumBuzaiType.スラブ => DiffContext.CurrentParams.IncludeSlab,
                DiffCommon.EnumBuzaiType.壁 => DiffContext.CurrentParams.IncludeWall,
                DiffCommon.EnumBuzaiType.ブレース => DiffContext.CurrentParams.IncludeBrace,
                _ => false,
            };

            // 差分対象部材でなければ、図データのみ作成して終了
            if (!(isTarget && DiffContext.CurrentParams.DiffOptions.IsEnabled))
            {
                foreach (var shiji in shijisAll)
                {
                    var clmName = JoinDistinctNames(new ElementData2[] { shiji });
                    ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shiji.Points.Select(a => a).ToList(), ustatus, shiji.Sign, clmName, "", null, null));
                }
                return;
            }

            // 指示情報と図形情報を突き合わせて図データを作る
            foreach (var clmSB in clmPtsAll)
            {
                // Here each model member stands alone rather than as a group.
                var clmPol = clmSB.DisplayFugo;

                // 断面図情報
                var shijiArea = ModelViewer.Members.FindIndex(a => a.ReferenceId == clmSB.Guid);

                // 指示情報作成
                var shijis = shijisAll.Where(a => a.Sign == clmSB.Guid).ToList();
                // ToList gives a separate copy of the member's parameters for the comparison.
                var shijisBase = clmSB.ParameterList.ToList();
                if (shijis.Count() == 0)
                {
                    // この部材はダミー等不要部材のため、削除扱い
                    var sentakus1 = true;
                    if (ustatus == DiffCommon.EnumBuzaiType.ブレース)
                    {
                        // Braces are range-checked with a flag that is true only when their
                        // parameter named by Έ equals the value from StringTable.ccd(); every
                        // other kind uses true.
                        sentakus1 = ((string)clmSB.ParameterList.Find(DelegateCache.Instance.IsParamKindEta)?.Values[0] ?? "") == StringTable.ccd();
                    }
                    // For walls and slabs the flag stays true; for braces it comes from the check
                    // above.
                    if (IsWithinMember(ustatus, clmSB.Ends, sentakus1))
                    {
                        var shijiList = ToDiffParams(shijisBase, true);
                        List<string> sentakusList = null;
                        AddAddedEntry(shijiArea, ustatus, clmPol, shijiList, sentakusList, new List<int>() { clmSB.PolyIndex });
                    }
                    continue;
                }

                // 境界が2重の場合があるので、共通の境界を探す
                var polyIdx = shijis.Count > 1 ? FindNearestPolygon(shijis, clmSB) : 0;
                var retSBs = shijis.Select((stent, i) => (stent, i)).ToList();
                foreach (var item in retSBs)
                {
                    var shiji = item.stent;
                    var idx = item.i;
                    var clmName = JoinDistinctNames(new ElementData2[] { shiji });
                    // The element is added before the range and wall checks, so it stays in
                    // SecondaryMembers even when no diff entry follows.
                    ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shiji.Points.Select(a => a).ToList(), ustatus, shiji.Sign, clmName, clmSB.LevelName, clmSB.XAxisNames, clmSB.YAxisNames));
                    var shijiIdx = ModelViewer.SecondaryMembers.Count() - 1;

                    var clmsb2 = shiji.Params;
                    var sentakus = new List<string>() { shiji.Note };

                    // この部材を差分対象部材にする場合のみ
                    var sentakus1 = true;
                    if (ustatus == DiffCommon.EnumBuzaiType.ブレース)
                    {
                        // The brace flag is worked out again for each matched item, from the same
                        // member, so it gives the same result each time.
                        sentakus1 = ((string)clmSB.ParameterList.Find(DelegateCache.Instance.IsParamKindEta)?.Values[0] ?? "") == StringTable.ccd();
                    }
                    if (IsWithinMember(ustatus, clmSB.Ends, sentakus1))
                    {
                        // 図データと指示情報を紐づける
                        if (idx == polyIdx)
                        {
                            // 壁の場合、4点の隣り合う辺が直交していなければ対象外とする
                            if (ustatus == DiffCommon.EnumBuzaiType.壁)
                            {
                                var oPtList = clmSB.Ends.Select(DelegateCache.Instance.GetEndPoint).ToList();
                                // Only four-point walls are tested for right angles; walls with
                                // any other point count go straight to the comparison.
                                if (oPtList.Count == 4)
                                {
                                    // Normalising each edge makes the dot product of two adjacent
                                    // edges the cosine of the angle between them.
                                    var edge01 = (oPtList[1] - oPtList[0]).Normalized();
                                    var edge12 = (oPtList[2] - oPtList[1]).Normalized();
                                    var edge23 = (oPtList[3] - oPtList[2]).Normalized();
                                    var edge30 = (oPtList[0] - oPtList[3]).Normalized();

                                    // A rectangle gives dot products of 0 and passes, while a
                                    // parallelogram with 60 degree corners gives 0.5 and is
                                    // dropped; 0.01 allows about 0.6 degrees off a right angle.
                                    double tolerance = 0.01;
                                    if (Math.Abs(edge01.Dot(edge12)) > tolerance ||
                                        Math.Abs(edge12.Dot(edge23)) > tolerance ||
                                        Math.Abs(edge23.Dot(edge30)) > tolerance ||
                                        Math.Abs(edge30.Dot(edge01)) > tolerance)
                                    {
                                        // A rejected wall loses its diff entry but keeps the
                                        // viewer element added above. It is removed here because
                                        // continue skips the removal at the end of the loop.
                                        shijisAll.Remove(shiji);
                                        continue;
                                    }
                                }
                            }

                            // Only the chosen item is compared against the member's parameters. No
                            // polygon indexes are passed, unlike the grouped kinds.
                            var shijiList = BuildParamDiffs(shijisBase, clmsb2);

                            // 差分対象部材リストに登録
                            AddChangedEntry(shijiArea, shijiIdx, ustatus, clmPol, clmName, shijiList, sentakus, null);
                        }
                        else
                        {
                            // 指示情報
                            var nullShijis = ToDiffParams(clmsb2, false);

                            // 差分対象部材リストに登録
                            AddDeletedEntry(shijiIdx, ustatus, clmPol, nullShijis, sentakus);
                        }
                    }

                    // 指示情報作成済み領域から、削除
                    shijisAll.Remove(shiji);
                }
            }

            // 余っている指示情報があれば、図データを持っていない部材、ということになる
            foreach (var shiji in shijisAll)
            {
                // Leftover items are labelled by Id, while matched items use JoinDistinctNames.
                var clmName = shiji.Id;
                ModelViewer.SecondaryMembers.Add(new ModelViewer.Element(shiji.Points.Select(a => a).ToList(), ustatus, shiji.Sign, clmName, "", null, null));
                var shijiIdx = ModelViewer.SecondaryMembers.Count() - 1;

                // 図データがない件は新規もしくは削除と判断し、差分としてきちんと表示する。
                if (AllPointsInBounds(shiji.Points))
                {
                    // 指示情報
                    var ptsAll = ToDiffParams(shiji.Params, false);
                    var sentakusList = new List<string>() { shiji.Note };

                    // The Id-based name stands in for the display code, because no model member
                    // matched this item.
                    AddDeletedEntry(shijiIdx, ustatus, clmName, ptsAll, sentakusList);
                }
            }
        }
    }
}
