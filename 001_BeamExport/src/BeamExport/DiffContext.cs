using System.Text;
using DiffCommon;
using DiffReport;
using DiffTool;
using static DiffReport.SpreadHelpers;

namespace BeamExport {
    /// <summary>
    /// 変換の種類
    /// </summary>
    internal enum EnumTransType {
        差分変換, 編集
    }

    /// <summary>
    /// 差分変換の実行条件（ダイアログで選ばれた値）
    /// </summary>
    internal class DiffContext {
        internal static DiffParameters CurrentParams = new DiffParameters();

        /// <summary>
        /// Nothing assigns this, so every run is a 差分変換.
        /// </summary>
        internal static EnumTransType CurrentTransType = EnumTransType.差分変換;

        internal class DiffParameters {
            internal string ProjectName = "";
            /// <summary>
            /// True when the whole model is compared; the ranges below then are not checked.
            /// </summary>
            internal bool IsAllRange;
            /// <summary>
            /// In the level-based range test a member on the last level of the range also counts.
            /// </summary>
            internal bool IncludeSameLevel;
            /// <summary>
            /// 1-based grid numbers, lower first.
            /// </summary>
            internal (int, int) XRange;
            internal (int, int) YRange;
            internal (int, int) ZRange;
            internal bool IncludeColumn;
            internal bool IncludeStud;
            internal bool IncludeGirder;
            internal bool IncludeBeam;
            internal bool IncludeWall;
            internal bool IncludeBrace;
            internal bool IncludeSlab;
            internal bool IncludeFoundation;
            internal Vector3 Offset = new Vector3();
            internal double DefaultHeight;
            internal DiffRecords.DiffOptions ExtraOptions = new DiffRecords.DiffOptions();
            internal CompareSwitches DiffOptions = new CompareSwitches();
            /// <summary>
            /// Pin clearance of beams and the tolerance added to point comparisons.
            /// </summary>
            internal double PinAki;
            internal double PointTolerance;
            /// <summary>
            /// Set when the detail drawings are to be rebuilt into the job file.
            /// </summary>
            internal bool RebuildDetails;

            /// <summary>
            /// Columns, studs, girders (with cantilever and foundation girders), beams (likewise)
            /// and walls each follow their own check box.
            /// </summary>
            internal bool IsTargetBuzai(EnumBuzai buzai) {
                switch (buzai) {
                    case EnumBuzai.柱: return IncludeColumn;
                    case EnumBuzai.間柱: return IncludeStud;
                    case EnumBuzai.大梁:
                    case EnumBuzai.片持大梁:
                    case EnumBuzai.基礎大梁:
                    case EnumBuzai.片持基礎大梁: return IncludeGirder;
                    case EnumBuzai.小梁:
                    case EnumBuzai.片持小梁:
                    case EnumBuzai.基礎小梁:
                    case EnumBuzai.片持基礎小梁: return IncludeBeam;
                    case EnumBuzai.壁: return IncludeWall;
                    default: return false;
                }
            }

            /// <summary>
            /// One line per setting, fields written as in the change list; the edit-mode options
            /// follow only for an edit.
            /// </summary>
            internal string BuildReportText(EnumTransType transType) {
                var sb = new StringBuilder();
                AppendField(sb, (int)transType, false);
                AppendField(sb, ProjectName);
                sb.AppendLine();
                AppendField(sb, IsAllRange, false);
                AppendField(sb, IncludeSameLevel);
                AppendField(sb, XRange.Item1);
                AppendField(sb, XRange.Item2);
                AppendField(sb, YRange.Item1);
                AppendField(sb, YRange.Item2);
                AppendField(sb, ZRange.Item1);
                AppendField(sb, ZRange.Item2);
                sb.AppendLine();
                AppendField(sb, IncludeColumn, false);
                AppendField(sb, IncludeStud);
                AppendField(sb, IncludeGirder);
                AppendField(sb, IncludeBeam);
                AppendField(sb, IncludeWall);
                AppendField(sb, IncludeBrace);
                AppendField(sb, IncludeSlab);
                AppendField(sb, IncludeFoundation);
                sb.AppendLine();
                AppendField(sb, Offset.X, false);
                AppendField(sb, Offset.Y);
                AppendField(sb, DefaultHeight);
                sb.AppendLine();
                if (transType == EnumTransType.編集) {
                    sb.Append(ExtraOptions.ToReportText());
                }
                return sb.ToString();
            }
        }

        internal class CompareSwitches {
            internal bool IsEnabled = true;
            /// <summary>
            /// Nothing in the tree sets these; a run reports a change only through its records.
            /// </summary>
            internal bool IsLevelChanged;
            internal bool IsGridChanged;
        }
    }
}
