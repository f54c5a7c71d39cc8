/*
 * Static helpers bridge the export tool to the GarroLor job-data layer. A job file is first copied
 * to one fixed temp path, and that copy is what GarroLor reads, so `ImportJob` or
 * `ImportJobWithDefaults` must run before the lookups, which read the global `GarroLor.JobData`
 * tables the import fills. `ImportJobWithDefaults` also seeds missing joint-material tables and
 * rebuilds polygon data in the temp copy, and `RebuildDetail3D` writes detail data back into a new
 * copy. The remaining methods are thin adapters that turn GarroLor's ref parameters into out
 * parameters, map enums to codes, or classify members by the angles between connected lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DiffCommon;
using DiffTool;

namespace BeamExport {
    internal class JobFileHelper {
        /// <summary>
        /// Loads a job through the temp copy and reports any failure to the user in a message box.
        /// Copy errors, read errors and a false result from `ReadAllJobData` all lead to the same
        /// box and a false return. An exception's message is appended after a separator text only
        /// when one was caught. On a plain false read, only the base text is shown.
        /// </summary>
        internal static bool ImportJob(string jobFile) {
            bool result = false;
            string errorMessage = "";
            try {
                string tempFile = CopyToTempJobFile(jobFile);
                // Sets `BasicTool.JobFile` to the temp copy before the read, so GarroLor works on
                // the copy and not on the caller's file.
                GarroLor.BasicTool.JobFile = tempFile;
                if (GarroLor.JobData.ReadAllJobData(tempFile, "", 0, -1)) {
                    result = true;
                }
            }
            catch (Exception ex) {
                errorMessage = ex.Message;
            }
            if (!result) {
                string message = StringTable.LoadText_918_38();
                if (errorMessage != "") {
                    message = message + StringTable.LoadText_914_4() + errorMessage;
                }
                System.Windows.Forms.MessageBox.Show(
                    message, AppConfig.SystemName,
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Hand);
            }
            return result;
        }

        /// <summary>
        /// 指定した配置図ファイルを読み込む。
        /// 原図の編集ファイルは書き出さない。
        /// </summary>
        /// <param name="jobFile"></param>
        internal static bool ImportJobWithDefaults(string jobFile) {
            // This variant has no try/catch, so copy, read and database exceptions reach the
            // caller. Only a false read turns into a false return.
            string tempFile = CopyToTempJobFile(jobFile);
            GarroLor.BasicTool.JobFile = tempFile;
            if (!GarroLor.JobData.ReadAllJobData(tempFile, "", 0, -1)) {
                return false;
            }
            // DBからRead関数を呼び出して、JobData上のデータを作成
            GarroLor.Database db = new GarroLor.Database(tempFile, "");
            // グループ接合部材料
            GarroLor.FileFormat.MateFcCtrlxStructure[] mateFcs = new GarroLor.FileFormat.MateFcCtrlxStructure[0];
            // Defaults are written only when the read leaves the array empty. A job that already
            // holds even one entry keeps its own data.
            db.ReadMateFcAll(ref mateFcs);
            // グループ接合部材料が未定義ならば初期値セット
            if (!mateFcs.Any()) {
                mateFcs = GarroLor.DefaultDataSet.SetDefaultMateFc();
                db.WriteMateFcAll(mateFcs);
            }
            // トルシア接合部材料
            GarroLor.FileFormat.MateTkCtrlxStructure[] mateTks = new GarroLor.FileFormat.MateTkCtrlxStructure[0];
            db.ReadMateTkAll(ref mateTks);
            // トルシア接合部材料が未定義ならば初期値セット
            if (!mateTks.Any()) {
                mateTks = GarroLor.DefaultDataSet.SetDefaultMateTk();
                db.WriteMateTkAll(mateTks);
            }
            // 色ペンルール
            GarroLor.ColorTool.Init(true);
            // 解析用のポリゴンデータある場合は再作成
            GarroLor.JobData.DeletePolyAll(tempFile);
            GarroLor.Poly3D.PolyNodeClass[] polyNodes = null;
            GarroLor.Poly3D.MakePolygon(null, tempFile, true, null,
                ref polyNodes);
            // A second Database on the same temp file stores whatever `JobData.PolygonArray` holds
            // once `MakePolygon` has returned.
            new GarroLor.Database(tempFile, "").
                WritePolygon3DArray(GarroLor.JobData.PolygonArray);
            return true;
        }

        /// <summary>
        /// Does nothing unless `RebuildDetails` is set in the current parameters. Otherwise it
        /// regenerates detail data in `JobData` and writes it to a database opened on a fresh temp
        /// copy.
        /// </summary>
        internal static void RebuildDetail3D() {
            if (DiffContext.CurrentParams.RebuildDetails) {
                GarroLor.Detail3D.MakeDetail3D("", true, 0);
                // This copies the job file in CurrentParams.ProjectName over the shared temp file
                // before writing, so the detail data goes into a fresh copy, not the copy loaded
                // earlier.
                GarroLor.Database db = new GarroLor.Database(CopyToTempJobFile(DiffContext.CurrentParams.ProjectName), "");
                db.WriteDetail3DArray(0, GarroLor.JobData.DetailArray);
            }
        }

        /// <summary>
        /// Every call copies to the same temp path and overwrites it. Each call therefore replaces
        /// the copy any earlier import or rebuild left there.
        /// </summary>
        internal static string CopyToTempJobFile(string sourceFile) {
            string tempFile = TempFolder.TempPath + StringTable.LoadText_270_20();
            System.IO.File.Copy(sourceFile, tempFile, true);
            return tempFile;
        }

        /// <summary>
        /// 指定のIDのノードが所属する階、構面の情報を取得する
        /// </summary>
        internal static void GetNodePlaneIndices(
            int id,
            out int fl, out int hid, out int vid, out DiffCommon.Vector3 pos) {
            // Plane lookups that miss return -1 in `fl`, `hid` and `vid`.
            var targetNodeID = id;
            // Find returns null when no node has this ID, and targetNode.VerticalLinkId1 in the lambdas below
            // would then throw. Plane lookups that miss only yield -1 through the
            // null-conditional.
            var targetNode = GarroLor.JobData.KeiNode
                .Remove0().ToList().Find(f => f.ID == targetNodeID);
            List<GarroLor.FileFormat.VerticalPlanexStructure> relay_ib =
                GarroLor.JobData.VerticalPlane.Remove0().ToList();
            // `Syu` 1 planes feed `fl` and `Syu` 2 planes feed `hid`. Each plane matches when its
            // VID equals either of the node's two vertical links, and `Find` takes the first such
            // plane in table order.
            var targetVer1 = relay_ib.Where(
                f => f.Syu == 1).ToList()
                .Find(f => f.VID == targetNode.VerticalLinkId1 ||
                f.VID == targetNode.VerticalLinkId2);
            fl = targetVer1?.Tno ?? -1;
            var targetVer2 = relay_ib.Where(
                f => f.Syu == 2).ToList()
                .Find(f => f.VID == targetNode.VerticalLinkId1 ||
                f.VID == targetNode.VerticalLinkId2);
            hid = targetVer2?.Tno ?? -1;
            // The horizontal plane is matched on the node's single horizontal link, and its `Zno`
            // becomes `vid`.
            var targetHor = GarroLor.JobData.HorizontalPlane
                .Remove0().ToList().Find(f => f.HID == targetNode.HorizontalLinkId);
            vid = targetHor?.Zno ?? -1;
            pos = targetNode.Pos();
        }

        /// <summary>
        /// Maps a member kind to an integer code. Any enum value not listed falls back to 8, the
        /// same code as 基礎大梁.
        /// </summary>
        internal static int GetBuzaiCode(DiffTool.EnumBuzai en) {
            switch (en) {
                case DiffTool.EnumBuzai.片持基礎小梁: return 13;
                case DiffTool.EnumBuzai.基礎小梁: return 12;
                case DiffTool.EnumBuzai.片持小梁: return 15;
                case DiffTool.EnumBuzai.小梁: return 14;
                case DiffTool.EnumBuzai.片持基礎大梁: return 9;
                case DiffTool.EnumBuzai.基礎大梁: return 8;
                case DiffTool.EnumBuzai.片持大梁: return 11;
                case DiffTool.EnumBuzai.大梁: return 10;
                default: return 8;
            }
        }

        /// <summary>
        /// Blank or whitespace-only ropeSt returns an empty spec, and so does one specific
        /// placeholder text, both without consulting the job data. Otherwise the spec comes from
        /// `JobData.GetMateRebar`.
        /// </summary>
        internal static string GetRebarSpec(int mateQC, int mateDD, int eDist, int sDist, string ropeSt) {
            if (ropeSt.Trim() == "") { return ""; }
            if (ropeSt.Trim() == StringTable.LoadText_32_2()) { return ""; }
            return GarroLor.JobData.GetMateRebar(mateQC, mateDD, eDist, sDist, ropeSt);
        }

        /// <summary>
        /// 数量表記で使う時だけ
        /// 〇〇D19といった鉄筋記号から先頭の数字を除外して、除外した数値部分も別変数で返す
        /// </summary>
        internal static void SplitNumericSuffix(string str, out string mozi, out double su) {
            mozi = "";
            su = 0d;
            // An empty input leaves `mozi` empty and `su` at 0.
            if (str == "") { return; }
            // 数値として除外すべき文字をスキャンし、文字ごとに振り分ける
            string strsuti = "";
            // Characters are sorted one at a time; only the leading numeric characters go into
            // strsuti, and everything from the first other character on goes into mozi.
            for (int i = 0; i < str.Length; i++) {
                var mojiMin = str.Substring(i, 1);
                // Once `mozi` has any character, this test is false for the rest of the string. A
                // listed character that comes after a non-listed one therefore stays in `mozi`.
                if (mozi == "" && (mojiMin == StringTable.Һ() || mojiMin == StringTable.ұ() ||
                    mojiMin == StringTable.һ() || mojiMin == StringTable.Ә() ||
                    mojiMin == StringTable.ә() || mojiMin == StringTable.Ө() ||
                    mojiMin == StringTable.ө() || mojiMin == StringTable.LoadText_784_2() ||
                    mojiMin == StringTable.LoadText_802_2() || mojiMin == StringTable.LoadText_1560_2() ||
                    mojiMin == StringTable.р())) {
                    strsuti += mojiMin;
                } else {
                    mozi += mojiMin;
                }
            }
            // `TryParse` sets `su` to 0 when nothing was collected or the collected text is not a
            // number.
            double.TryParse(strsuti, out su);
        }

        /// <summary>
        /// 節点に接続する部材のIDと位置を取得する
        /// </summary>
        internal static void SearchConnectedMembers(
            GarroLor.FileFormat.GGGSTAxStructure gg, int grpID, int sider, GarroLor.FileFormat.KEINODExStructure node, DiffCommon.Vector3 pos,
            out List<int> all_b_id, out List<int> all_tub_id, out List<DiffCommon.Vector3> all_b_pos, out List<DiffCommon.Vector3> all_tub_pos) {
            // `keyLongs` is passed by ref to both GarroLor calls, so the second call starts with
            // whatever the first one left in it.
            var keyLongs = new string[0];
            all_b_id = new List<int>();
            all_tub_id = new List<int>();
            all_b_pos = new List<DiffCommon.Vector3>();
            all_tub_pos = new List<DiffCommon.Vector3>();
            int[] ichiban_b_id = new int[0]; int[] ichiban_tub_id = new int[0];
            GarroLor.CoordTool.Point3D[] ichiban_b_pos = new GarroLor.CoordTool.Point3D[0], ichiban_tub_pos = new GarroLor.CoordTool.Point3D[0];
            // First pass: the members found here come first in each output list.
            GarroLor.CalcSub.CollectIntersectingMembers(
                gg, grpID, sider, node,
                pos.ToPoint3D(),
                ref keyLongs,
                ref ichiban_b_id, ref ichiban_tub_id, 8, ref ichiban_b_pos, ref ichiban_tub_pos);
            all_b_id.AddRange(ichiban_b_id.ToList());
            all_tub_id.AddRange(ichiban_tub_id.ToList());
            all_b_pos.AddRange(ichiban_b_pos.Select(f => f.ToXYZ()).ToList());
            all_tub_pos.AddRange(ichiban_tub_pos.Select(f => f.ToXYZ()).ToList());

            int[] ni_b_id = new int[0]; int[] ni_tub_id = new int[0];
            GarroLor.CoordTool.Point3D[] ni_b_pos = new GarroLor.CoordTool.Point3D[0], ni_tub_pos = new GarroLor.CoordTool.Point3D[0];
            // Second pass, with a different numeric argument. Its results are appended after the
            // first pass's, so index positions are in call order.
            GarroLor.CalcSub.CollectOverlapCandidates(
                gg, grpID, sider, node,
                pos.ToPoint3D(),
                ref keyLongs,
                ref ni_b_id, ref ni_tub_id, 2, ref ni_b_pos, ref ni_tub_pos);
            all_b_id.AddRange(ni_b_id.ToList());
            all_tub_id.AddRange(ni_tub_id.ToList());
            all_b_pos.AddRange(ni_b_pos.Select(f => f.ToXYZ()).ToList());
            all_tub_pos.AddRange(ni_tub_pos.Select(f => f.ToXYZ()).ToList());
        }

        /// <summary>
        /// Decides for each end (start and end) whether it counts as 0 or 1, then maps the pair to
        /// an `EnumOCI` value. `OutIn` texts set an end directly. When either end is still unset,
        /// the geometry search below runs.
        /// </summary>
        internal static DiffTool.EnumOCI ClassifyOutInConnection(GarroLor.FileFormat.GGGHAIxStructure gg, GarroLor.FileFormat.GGGSTAxStructure ggg) {
            var macI = 0;
            var macO = 0;
            var isMacI = false;
            var isMacO = false;
            if (gg.OutIn.S == StringTable.Ҹ()) { macI = 0; isMacI = true; }
            if (gg.OutIn.S == StringTable.ҹ()) { macI = 1; isMacI = true; }
            if (gg.OutIn.E == StringTable.Ҹ()) { macO = 0; isMacO = true; }
            if (gg.OutIn.E == StringTable.ҹ()) { macO = 1; isMacO = true; }
            // The search runs if either end lacks an explicit value. Because it only ever sets a
            // value to 1, a 0 can only come from `OutIn` or from finding no matching angle.
            if (!isMacI || !isMacO) {
                var sn = GarroLor.CalcSub.GetPolyNode(gg.SNodeID);
                var en = GarroLor.CalcSub.GetPolyNode(gg.ENodeID);
                // End points include the member's offsets, so angles are measured along the offset
                // line, not between the raw node positions.
                var start = sn.Pos() + gg.OffsetRC.PosS();
                var end = en.Pos() + gg.OffsetRC.PosE();
                List<DiffCommon.Vector3> all_tub_pos, all_b_pos;
                List<int> all_tub_id, all_b_id;
                SearchConnectedMembers(ggg, gg.GroupId, 0, sn, start,
                    out all_b_id, out all_tub_id, out all_tub_pos, out all_b_pos);
                // The loop starts at index 1. Angles within 45° of 0 or of ±180 set the end to 1
                // and stop the loop. For example, 30° or -150° sets 1, while 90° leaves the value
                // unchanged.
                for (int i = 1; i < all_tub_pos.Count; i++) {
                    var degree = GetLineAngle(start, end, all_tub_pos[i], all_b_pos[i]);
                    if (-180 <= degree && degree <= -135) { macI = 1; break; }
                    if (-45 <= degree && degree <= 0) { macI = 1; break; }
                    if (0 <= degree && degree <= 45) { macI = 1; break; }
                    if (135 <= degree && degree <= 180) { macI = 1; break; }
                }
                SearchConnectedMembers(ggg, gg.GroupId, 1, en, end,
                    out all_b_id, out all_tub_id, out all_tub_pos, out all_b_pos);
                for (int i = 1; i < all_tub_pos.Count; i++) {
                    var degree = GetLineAngle(start, end, all_tub_pos[i], all_b_pos[i]);
                    if (-180 <= degree && degree <= -135) { macO = 1; break; }
                    if (-45 <= degree && degree <= 0) { macO = 1; break; }
                    if (0 <= degree && degree <= 45) { macO = 1; break; }
                    if (135 <= degree && degree <= 180) { macO = 1; break; }
                }
            }
            // `macI` and `macO` are always 0 or 1, so these four checks cover every pair. (0,1)
            // gives OCI, (1,0) gives ICO, (1,1) gives ICI and (0,0) gives OCO.
            if (macI == 0 && macO == 1) { return DiffTool.EnumOCI.OCI; }
            if (macI == 1 && macO == 0) { return DiffTool.EnumOCI.ICO; }
            if (macI == 1 && macO == 1) { return DiffTool.EnumOCI.ICI; }
            if (macI == 0 && macO == 0) { return DiffTool.EnumOCI.OCO; }
            return DiffTool.EnumOCI.OCI;
        }

        internal static bool GetPolyNodeCoords(GarroLor.FileFormat.KEINODExStructure node,
            out int gridX, out int gridY, out int gridZ, out string xName, out string yName, out string zName) {
            // The outs are zeroed or emptied first because GetNodeCoordinates takes them by ref.
            // This is also the value they hold if the lookup fails.
            gridX = 0; gridY = 0; gridZ = 0; xName = ""; yName = ""; zName = "";
            return GarroLor.CalcSub.GetNodeCoordinates(
                node, ref gridX, ref gridY, ref gridZ, ref xName, ref yName, ref zName);
        }

        /// <summary>
        /// Thin wrapper: `sta` starts empty, is filled through GarroLor's ref parameter, and the
        /// callee's int result is returned unchanged.
        /// </summary>
        internal static int SetGggStaData(GarroLor.FileFormat.GGGHAIxStructure gg, int kai, string fugo, out string sta) {
            sta = "";
            return GarroLor.SetDataClass.SetGGGstaData(gg, kai, fugo, ref sta);
        }

        /// <summary>
        /// Same pattern as `SetGggStaData`, with the text key as the only input.
        /// </summary>
        internal static int SetWwwStaData(string fugo, out string sta) {
            sta = "";
            return GarroLor.SetDataClass.SetWWWstaData(fugo, ref sta);
        }

        /// <summary>
        /// Same pattern as `SetGggStaData`, with the text key as the only input.
        /// </summary>
        internal static int SetBbbStaData(string fugo, out string sta) {
            sta = "";
            return GarroLor.SetDataClass.SetBBBstaData(fugo, ref sta);
        }

        /// <summary>
        /// `isBP` picks the B-side pattern and shape over the T-side ones. Depending on those
        /// texts, the angle comes from `AngleS.X` or `AngleS.Y`, and a pattern that matches neither
        /// group gives 0.0.
        /// </summary>
        internal static double GetAngleByPattern(GarroLor.FileFormat.CCCSTAxStructure cc, GarroLor.FileFormat.CCCHAIxStructure cccHai, bool isBP = false) {
            var DanpenSt = isBP ? cc.BPat : cc.TPat;
            var sst = isBP ? cc.BXShape.KEI : cc.TXShape.KEI;
            // 梁フランジ位置や中央のスタッドの場合
            if ((DanpenSt == StringTable.џ() || DanpenSt == StringTable.ў())) {
                // Within the first pattern group, four shape texts pick `AngleS.X` and any other
                // shape picks `AngleS.Y`.
                if (sst == StringTable.џ() || sst == StringTable.Ұ() || sst == StringTable.ҳ() ||
                    sst == StringTable.Ҳ()) {
                    return cccHai.AngleS.X;
                } else {
                    return cccHai.AngleS.Y;
                }
            }
            // スラブ位置スタッドの場合
            if (DanpenSt == StringTable.о() || DanpenSt == StringTable.п()) {
                return cccHai.AngleS.X;
            }
            // 該当無しの場合
            return 0.0d;
        }

        /// <summary>
        /// Only X and Y are passed, so the angle is measured in plan and Z is ignored.
        /// </summary>
        internal static double GetLineAngle(DiffCommon.Vector3 p1, DiffCommon.Vector3 p2, DiffCommon.Vector3 p3, DiffCommon.Vector3 p4) {
            return GarroLor.CoordTool.LineLineDegree(
                p1.X, p1.Y, p2.X, p2.Y, p3.X, p3.Y, p4.X, p4.Y);
        }

        /// <summary>
        /// `WEIGHT` and `AA` start at 0 and are filled by the table search through ref. The boolean
        /// result is returned as is.
        /// </summary>
        internal static bool SearchRolLTable(double H, double B, double t, out double WEIGHT, out double AA) {
            WEIGHT = 0; AA = 0;
            return GarroLor.SetDataClass.SearchSteelTableRolL(H, B, t, ref WEIGHT, ref AA, false);
        }

        /// <summary>
        /// Same adapter as `SearchRolLTable`, with four section dimensions as inputs.
        /// </summary>
        internal static bool SearchRolCTable(double SS, double D, double ttf, double ttw, out double WEIGHT, out double AA) {
            WEIGHT = 0; AA = 0;
            return GarroLor.SetDataClass.SearchSteelTableRolC(SS, D, ttf, ttw, ref WEIGHT, ref AA, false);
        }
    }
}
