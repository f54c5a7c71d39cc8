using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DiffCommon;
using DiffReport;
using DiffTool;
using GarroLor;

namespace BeamExport {
    /// <summary>
    /// Static helpers behind the comparison setup dialog; every method reads or writes the shared
    /// DiffContext state, so they must run on the UI thread that owns the form.
    /// </summary>
    internal class ConfigDialogHelper {
        internal static void ShowConfigDialog() {
            using (var frmConfInitial = new FrmConfInitial()) {
                frmConfInitial.ShowDialog();
            }
        }

        /// <summary>
        /// Overwrites the report and change list in the temp folder; TempFolder.Initialize must
        /// have set TempPath first, or the files land relative to the working directory.
        /// </summary>
        internal static void WriteOutputFiles() {
            // The project name is replaced by the loaded job file just before writing, overriding
            // the path typed into the dialog.
            DiffContext.CurrentParams.ProjectName = BasicTool.JobFile;
            File.WriteAllText(TempFolder.TempPath + StringTable.LoadText_4618_20(),
                DiffContext.CurrentParams.BuildReportText(EnumTransType.差分変換), Encoding.GetEncoding(StringTable.LoadText_4294_18()));
            File.WriteAllText(TempFolder.TempPath + StringTable.LoadText_3870_20(),
                DiffRecords.ChangeRecords.Select(f => f.ToDiffText()).ConcatWith(StringTable.LoadText_914_4()), Encoding.GetEncoding(StringTable.LoadText_4294_18()));
        }

        internal static void NoOpOne() {
        }

        internal static void NoOpTwo() {
        }

        /// <summary>
        /// Turns the dialog state into a fresh DiffParameters; any earlier parameters are
        /// discarded, so every field the run needs must be set here.
        /// </summary>
        internal static void ReadDialogSettings(FrmConfInitial f) {

            // Combo indexes are zero based while grid lines are numbered from one; an empty
            // selection (-1) becomes 0.
            var row = f.LeftComboTop.SelectedIndex + 1;
            var rowTo = f.RightComboTop.SelectedIndex + 1;
            var col = f.LeftComboMiddle.SelectedIndex + 1;
            var colTo = f.RightComboMiddle.SelectedIndex + 1;
            // Floors are read from the displayed text rather than the index because the floor list
            // is shown in reverse order.
            var level = ParseComboIndex(f.LeftComboBottom.Text);
            var levelTo = ParseComboIndex(f.RightComboBottom.Text);
            DiffContext.CurrentParams = new DiffContext.DiffParameters {
                ProjectName = f.PathTextBox.Text,
                IsAllRange = f.DefaultModeRadio.Checked,
                IncludeSameLevel = f.ExtraOptionCheck.Checked,
                XRange = (Math.Min(row, rowTo), Math.Max(row, rowTo)),
                YRange = (Math.Min(col, colTo), Math.Max(col, colTo)),
                ZRange = (Math.Min(level, levelTo), Math.Max(level, levelTo)),
                IncludeColumn = f.OptionTopLeftCheck.Checked,
                IncludeStud = f.OptionTopCenterCheck.Checked,
                IncludeGirder = f.OptionCenterLeftCheck.Checked,
                IncludeBeam = f.OptionMiddleLeftCheck.Checked,
                IncludeWall = f.OptionMiddleCenterCheck.Checked,
                IncludeBrace = f.OptionBottomLeftCheck.Checked,
                IncludeSlab = f.OptionMiddleRightCheck.Checked,
                IncludeFoundation = f.OptionBottomRightCheck.Checked,
                Offset = new Vector3((double) f.MinValueSpin.Value, (double) f.MaxValueSpin.Value, 0),
            };

            // Height and the extra output options exist only in edit mode; in other modes they
            // keep their default values.
            if (DiffContext.CurrentTransType == EnumTransType.編集) {
                DiffContext.CurrentParams.DefaultHeight = (double) f.DelaySpin.Value;
                DiffContext.CurrentParams.ExtraOptions = new DiffRecords.DiffOptions {
                    IncludeSb = f.ConfirmCheck.Checked,
                    IncludeRvt = f.ValidateCheck.Checked,
                    IncludeCount = f.ShowDetailsCheck.Checked
                };
            }
        }

        internal static void SetAllCheckBoxes(FrmConfInitial f, bool isAllSelect) {
            GetEnabledCheckBoxes(f).ForEach(c => c.Checked = isAllSelect);
        }


        /// <summary>
        /// The order here sets the order of the returned list; disabled boxes are left out so
        /// select all and the none checked test ignore member types absent from the job.
        /// </summary>
        internal static List<CheckBox> GetEnabledCheckBoxes(FrmConfInitial f) {
            var cret = new List<CheckBox>();
            AddIfEnabled(f.OptionTopLeftCheck, ref cret);
            AddIfEnabled(f.OptionTopCenterCheck, ref cret);
            AddIfEnabled(f.OptionCenterLeftCheck, ref cret);
            AddIfEnabled(f.OptionMiddleLeftCheck, ref cret);
            AddIfEnabled(f.OptionMiddleCenterCheck, ref cret);
            AddIfEnabled(f.OptionBottomLeftCheck, ref cret);
            AddIfEnabled(f.OptionMiddleRightCheck, ref cret);
            AddIfEnabled(f.OptionBottomRightCheck, ref cret);
            return cret;
        }

        /// <summary>
        /// Returns true only when a file was chosen, imported and its section names matched;
        /// cancelling the file dialog returns false without changing the panels.
        /// </summary>
        internal static bool SaveAndValidate(FrmConfInitial f) {
            var fname = f.PathTextBox.Text;
            if (fname == "") {
                fname = AppConfig.SettingsStorage.SettingsFolder;
            }

            if (!AppUtilities.ShowOpenFileDialog(f, ref fname, StringTable.LoadText_3208_12(), StringTable.LoadText_3190_48(), StringTable.LoadText_2328_20(), false)) {
                return false;
            }

            var ret = false;

            try {
                // The form is disabled during import so the user cannot start a second load;
                // finally re-enables it even when import throws.
                f.Enabled = false;
                f.PathTextBox.Text = fname;
                if (JobFileHelper.ImportJob(fname)) {
                    if (ValidateSectionNames(f)) {
                        PopulateControls(f);
                        ret = true;
                    }
                }
            } catch (Exception e) {
                AppUtilities.LogException(e, "");
            } finally {
                f.Enabled = true;
            }

            // Panels follow the outcome, so a failed load leaves the options unusable until a good
            // file is loaded.
            SetPanelsEnabled(f, ret);

            // Remembers the chosen folder for the next open; a failure to store it is ignored so
            // it cannot undo a successful load.
            try {
                AppConfig.SettingsStorage.SettingsFolder = Path.GetDirectoryName(fname) + StringTable.LoadText_2088_2();
            } catch { }

            return ret;
        }

        /// <summary>
        /// In edit mode the grid sections must match the stored profiles one to one, by count and
        /// then by name in the same order; other modes skip the check.
        /// </summary>
        static bool ValidateSectionNames(FrmConfInitial f) {
            if (DiffContext.CurrentTransType == EnumTransType.編集) {
                // Offsets are applied first because the section list is read from the grid after
                // shifting.
                DiffBuilder.ApplyGridOffsets(new Vector3((double) f.MinValueSpin.Value,
                    (double) f.MaxValueSpin.Value, 0));

                var jobLevels = DiffBuilder.CurrentGrid.Floors.Select(s => (s.Item1, s.Item2)).ToList();
                var cadLevels = DataRegistry.levelAttributes.Values.Select(a => (a.name, a.doubleValue)).ToList();

                if (jobLevels.Count != cadLevels.Count) {
                    MessageBox.Show(StringTable.LoadText_1844_80(), AppConfig.SystemName,
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                var ok = true;

                for (int i = 0; i < jobLevels.Count; i++) {
                    // Only names are compared; the numeric values paired with them are ignored.
                    if (jobLevels[i].Item1 != cadLevels[i].Item1) {
                        ok = false;
                        break;
                    }
                }

                if (!ok) {
                    MessageBox.Show(StringTable.LoadText_14776_34(), AppConfig.SystemName,
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                return true;
            }

            return true;
        }

        private static void PopulateControls(FrmConfInitial f) {

            f.Enabled = true;
            SetPanelsEnabled(f, true);

            // Entries are numbered from one in list order so that SelectedIndex + 1 in
            // ReadDialogSettings gives the same number.
            var listY = JobData.JikuName.Xname.Remove0().Select((name, i) => string.Format(StringTable.LoadText_23326_20(), i + 1, name)).ToList();
            var listX = JobData.JikuName.Yname.Remove0().Select((name, i) => string.Format(StringTable.LoadText_6398_20(), i + 1, name)).ToList();
            // Floors are reversed so the highest floor is at the top; the start floor combo
            // therefore defaults to the last (lowest) entry and the end floor to the first.
            var listZ = JobData.JikuName.Zname.Remove0().Select((name, i) => string.Format(StringTable.LoadText_6046_20(), i + 1, name)).Reverse()
                .ToList();

            f.DefaultModeRadio.Checked = true;
            f.ModePanel.Enabled = false;

            FillComboBox(f.LeftComboTop, listY.ToArray());
            FillComboBox(f.RightComboTop, listY.ToArray(), false);

            FillComboBox(f.LeftComboMiddle, listX.ToArray());
            FillComboBox(f.RightComboMiddle, listX.ToArray(), false);

            FillComboBox(f.LeftComboBottom, listZ.ToArray(), false);
            FillComboBox(f.RightComboBottom, listZ.ToArray());

            // A member type is offered only when one of its tables holds two or more entries.
            f.OptionTopLeftCheck.Enabled = JobData.CCCSTA.Length >= 2 || JobData.FCCSTA.Length >= 2;
            f.OptionTopCenterCheck.Enabled = JobData.PPPSTA.Length >= 2;
            f.OptionCenterLeftCheck.Enabled = JobData.GGGSTA.Length >= 2 || JobData.CGGSTA.Length >= 2 || JobData.FGGSTA.Length >= 2 ||
                           JobData.CFGSTA.Length >= 2;
            f.OptionMiddleLeftCheck.Enabled = JobData.BBBSTA.Length >= 2 || JobData.CBBSTA.Length >= 2 || JobData.FBBSTA.Length >= 2
                           || JobData.CFBSTA.Length >= 2;
            f.OptionMiddleCenterCheck.Enabled = JobData.WWWSTA.Length >= 2
                           || JobData.OWWSTA.Length >= 2;
            f.OptionBottomLeftCheck.Enabled = JobData.BRACSTA.Length >= 2;
            f.OptionMiddleRightCheck.Enabled = JobData.SSSSTA.Length >= 2;
            f.OptionBottomRightCheck.Enabled = JobData.FFFSTA.Length >= 2;

            // Each offered member type starts checked and each unavailable one unchecked.
            SyncCheckedToEnabled(f.OptionTopLeftCheck);
            SyncCheckedToEnabled(f.OptionTopCenterCheck);
            SyncCheckedToEnabled(f.OptionCenterLeftCheck);
            SyncCheckedToEnabled(f.OptionMiddleLeftCheck);
            SyncCheckedToEnabled(f.OptionMiddleCenterCheck);
            SyncCheckedToEnabled(f.OptionBottomLeftCheck);
            SyncCheckedToEnabled(f.OptionMiddleRightCheck);
            SyncCheckedToEnabled(f.OptionBottomRightCheck);

            if (DiffContext.CurrentTransType == EnumTransType.編集) {
                f.ShowDetailsCheck.Checked = true;
            }
        }

        internal static void SetPanelsEnabled(FrmConfInitial f, bool enabled) {
            f.ModeGroup.Enabled = enabled;
            f.OptionsGroup.Enabled = enabled;
            f.ConfirmGroup.Enabled = enabled;
            f.IntervalGroup.Enabled = enabled;
        }

        /// <summary>
        /// Fails, with an error box, when no enabled member type is checked.
        /// </summary>
        internal static bool ValidateCheckBoxes(FrmConfInitial f) {
            var message = new List<string>();

            if (!GetEnabledCheckBoxes(f).Any(c => c.Checked)) {
                message.Add(StringTable.LoadText_31298_34());
            }

            if (message.Any()) {
                MessageBox.Show(StringTable.LoadText_30604_36() + message.ConcatWith(StringTable.LoadText_914_4()),
                    f.Text, MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                return false;
            }

            return true;
        }

        internal static void ConfirmAndClose(FrmConfInitial f) {
            if (!ValidateCheckBoxes(f)) {
                return;
            }

            ReadDialogSettings(f);

            // The job is imported again with defaults so the run uses a freshly loaded file, not
            // the state left from browsing.
            if (!JobFileHelper.ImportJobWithDefaults(f.PathTextBox.Text)) {
                return;
            }

            JobFileHelper.RebuildDetail3D();

            f.DialogResult = DialogResult.OK;
            f.Close();
        }

        /// <summary>
        /// Steps run in order: validate, read settings, reload, compare attributes, export, then
        /// confirm; any step returning false leaves the dialog open unchanged.
        /// </summary>
        internal static void ConfirmAndRun(FrmConfInitial f) {
            if (!ValidateCheckBoxes(f)) {
                return;
            }

            ReadDialogSettings(f);

            if (!JobFileHelper.ImportJobWithDefaults(f.PathTextBox.Text)) {
                return;
            }

            if (!SyncAttributeLists(f)) {
                return;
            }

            if (!BeamParamBuilder.RunExport()) {
                return;
            }

            using (var frm = new FrmDiffConfirm()) {
                // The setup form is hidden while the confirmation dialog is open and shown again
                // whatever the outcome; files are written only on OK.
                f.Visible = false;
                if (frm.ShowDialog() == DialogResult.OK) {
                    WriteOutputFiles();
                    f.DialogResult = DialogResult.OK;
                }

                f.Visible = true;
            }
        }

        internal static void NoOpThree(FrmConfInitial f) {
        }

        internal static void NoOpError(string message, Exception e) {
        }


        /// <summary>
        /// Always returns true; MatchLevels does not affect the result.
        /// </summary>
        internal static bool SyncAttributeLists(FrmConfInitial f) {
            var ret = true;

            DiffBuilder.ApplyGridOffsets(new Vector3((double) f.MinValueSpin.Value, (double) f.MaxValueSpin.Value,
                0));
            var jobLevels = DiffBuilder.CurrentGrid.Floors.Select(s => (s.Item1, s.Item2)).ToList();
            var cadLevels = DataRegistry.levelAttributes.Values.Select(a => (a.name, a.doubleValue)).ToList();

            SpreadHelpers.MatchLevels(jobLevels, cadLevels);
            return ret;
        }


        private static void FillComboBox(ComboBox comboBox, string[] source, bool selectTop = true) {
            comboBox.Items.Clear();
            comboBox.Items.AddRange(source);
            // Precondition: source must not be empty, since an empty list gives index -1 here only
            // by chance and 0 throws.
            comboBox.SelectedIndex = selectTop ? 0 : source.Count() - 1;
        }

        internal static void EnableEscapeToClose(Form form) {
            form.KeyDown += OnFormKeyDown;
            form.KeyPreview = true;
        }

        /// <summary>
        /// Escape disposes the form directly instead of closing it with a DialogResult.
        /// </summary>
        static void OnFormKeyDown(object sender, KeyEventArgs e) {
            if (e.KeyCode == Keys.Escape) {
                e.Handled = true;
                ((Form)sender).Dispose();
            }
        }

        internal static string GetVersionString() {
            return string.Format(StringTable.LoadText_21946_20(), typeof(ConfigDialogHelper).Assembly.GetName().Version);
        }

        internal static void DeleteFolderTree(string nPath) {
            var directory = new DirectoryInfo(nPath);
            ClearReadOnlyRecursive(directory);
            // Read-only flags are cleared first because Directory.Delete fails on read-only
            // entries.
            directory.Delete(true);
        }

        internal static void ClearReadOnlyRecursive(DirectoryInfo di) {
            if ((di.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly) {
                di.Attributes = FileAttributes.Normal;
            }

            foreach (var fileInfo in di.GetFiles()) {
                if ((fileInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly) {
                    fileInfo.Attributes = FileAttributes.Normal;
                }
            }

            foreach (var dir in di.GetDirectories()) {
                ClearReadOnlyRecursive(dir);
            }
        }

        /// <summary>
        /// Drops the first character and parses up to the separator, e.g. a prefix then "12" before
        /// the separator gives 12; a failed parse gives 0, and a missing separator makes Remove
        /// throw.
        /// </summary>
        internal static int ParseComboIndex(string comboName) {
            var rest = comboName.Remove(0, 1);
            var index = rest.IndexOf(StringTable.LoadText_398_2());
            int.TryParse(rest.Remove(index), out var val);
            return val;
        }

        private static void AddIfEnabled(CheckBox checkBox, ref List<CheckBox> enabledBoxes) {
            if (checkBox.Enabled) {
                enabledBoxes.Add(checkBox);
            }
        }

        internal static void SyncCheckedToEnabled(CheckBox checkBox) {
            checkBox.Checked = checkBox.Enabled;
        }
    }
}
