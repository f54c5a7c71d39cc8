/*
 * Shows a configuration dialog and trims its designer layout at construction by hiding some
 * controls and moving the ones below them up. On load it replaces the shared DiffContext
 * parameters and the DataRegistry model loader, then sets the icon and title. The button handlers
 * pass the form to ConfigDialogHelper, and the two mode radios switch ModePanel on or off.
 */
using System;
using System.Windows.Forms;

namespace DiffTool {
    public partial class FrmConfInitial : Form {
        public FrmConfInitial() {
            InitializeComponent();

            OptionTopRightCheck.Visible = false;
            ConfirmGroup.Visible = false;
            RangePanel.Visible = false;

            // Hiding RangePanel does not change its Height, so the gap can still be measured after
            // it is hidden. With designer sizes 24 and 85, IntervalGroup shrinks from 68 to 44,
            // DelayPanel moves from 40 to 16, and ButtonPanel's top and the form height drop by 24
            // + 85 + 10 = 119 (444 to 325 for the panel).
            IntervalGroup.Height -= RangePanel.Height;
            DelayPanel.Top -= RangePanel.Height;
            ButtonPanel.Top -= RangePanel.Height + ConfirmGroup.Height + 10;
            Height -= RangePanel.Height + ConfirmGroup.Height + 10;

            StartPosition = FormStartPosition.CenterScreen;
        }

        #region 画面イベント
        /// <summary>画面読み込みイベント</summary>
        private void FrmConfInitial_Load(object sender, EventArgs e) {
            // A fresh parameter object on every load replaces whatever an earlier showing left in
            // CurrentParams.
            BeamExport.DiffContext.CurrentParams = new BeamExport.DiffContext.DiffParameters();

            BeamExport.ConfigDialogHelper.SetPanelsEnabled(this, false);
            BeamExport.ConfigDialogHelper.EnableEscapeToClose(this);

            this.Icon = BeamExport.AppConfig.AppIcon;
            this.Text = BeamExport.StringTable.AppTitle();
            #region 版数記入
            // This appends to the title set just above, so the two assignments must stay in this
            // order.
            this.Text = this.Text + BeamExport.ConfigDialogHelper.GetVersionString();
            #endregion
            BeamExport.DataRegistry.modelLoader = new BeamExport.ModelLoader();
            BeamExport.DataRegistry.modelLoader.LoadProject();
        }

        /// <summary>「フォルダ選択」ボタンクリックイベント</summary>
        private void _btnSelectFolder_Click(object sender, EventArgs e) {
            BeamExport.ConfigDialogHelper.SaveAndValidate(this);
        }

        /// <summary>「単体ファイル」ラジオボタンクリックイベント</summary>
        private void _btnRadioRefFile_CheckedChanged(object sender, EventArgs e) {
            // This runs when this radio becomes checked and when it becomes unchecked, and it
            // disables the panel without reading Checked.
            ModePanel.Enabled = false;
        }

        /// <summary>「フォルダ」ラジオボタンクリックイベント</summary>
        private void _btnRadioRefFolder_CheckedChanged(object sender, EventArgs e) {

            ModePanel.Enabled = true;
        }
        /// <summary>すべて選択ボタンクリックイベント</summary>
        private void _btnSelectAllCheckbox_Click(object sender, EventArgs e) {
            BeamExport.ConfigDialogHelper.SetAllCheckBoxes(this, true);
        }

        /// <summary>すべて未選択ボタンクリックイベント</summary>
        private void _btnNullCheckbox_Click(object sender, EventArgs e) {
            BeamExport.ConfigDialogHelper.SetAllCheckBoxes(this, false);
        }

        /// <summary>OKボタンクリックイベント</summary>
        private void _btnOk_Click(object sender, EventArgs e) {
            BeamExport.ConfigDialogHelper.ConfirmAndRun(this);
        }

        /// <summary>キャンセルボタンクリックイベント</summary>
        private void _btnCancel_Click(object sender, EventArgs e) {
            Close();
        }

        /// <summary>チェックボックス変更イベント</summary>
        private void _cbxExecOnly_CheckedChanged(object sender, EventArgs e) {

        }
        #endregion

        private void RangeLabel_Click(object sender, EventArgs e) {

        }
    }
}
