/*
 * Shows progress in a small dialog. The parameterized constructor picks a counted bar, or a
 * marquee when the maximum is not positive. UpdateProgress moves the bar and replaces all three
 * labels, and UpdateDetail changes only the right-hand label. Both repaint at once, but only
 * UpdateDetail also pumps pending window messages.
 */
using System;
using System.Windows.Forms;

namespace DiffTool {
    /// <summary>
    /// 進捗状況を表示する。
    /// </summary>
    public partial class FrmProgressBar : Form {
        public FrmProgressBar() {
            InitializeComponent();
        }
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="caption">ウィンドウタイトル</param>
        /// <param name="msg">表示する文字列</param>
        /// <param name="maxValue">進捗の最大値</param>
        public FrmProgressBar(string caption, string msg, int maxValue, string msg2 = "", string msg3 = "") {
            InitializeComponent();

            Text = caption;
            // For example, maxValue 10 gives a 0-to-10 bar. A maxValue of 0 or less gives a
            // marquee that does not reflect Value.
            if (maxValue > 0) {
                this.Progress.Maximum = maxValue;
                this.Progress.Minimum = 0;
                this.Progress.Step = 1;
            } else {
                this.Progress.Style = ProgressBarStyle.Marquee;
                this.Progress.MarqueeAnimationSpeed = 10;
            }
            this.CaptionLabel.Text = msg;
            this.StatusLabel.Text = msg2;
            this.DetailLabel.Text = msg3;

            this.Owner = this.MdiParent;
        }

        /// <summary>
        /// Value, ラベルテキスト, ラベルテキスト を更新する。
        /// Progress.Value は、Progress.Maximum を越えるとエラーになるので対応する。
        /// </summary>
        /// <param name="progressBarValue">ProgressBar の Value</param>
        /// <param name="label1Text">ラベルテキスト</param>
        /// <param name="label2Text">ラベルテキスト</param>
        /// <param name="label3Text">ラベルテキスト</param>
        internal void UpdateProgress(int progressBarValue, string label1Text, string label2Text = "", string label3Text = "") {
            // A forward move writes one past the target and then the target, because the
            // visual-style bar animates increases but draws decreases at once. With Maximum 10,
            // target 7 writes 8, then 7.
            if (this.Progress.Value < progressBarValue) {
                if (progressBarValue < this.Progress.Maximum) {
                    this.Progress.Value = progressBarValue + 1;
                    this.Progress.Value = progressBarValue;
                } else {
                    // A target at or past Maximum is clamped to it, and Maximum is briefly raised
                    // so the one-past write is legal. Target 12 with Maximum 10 writes 11, then
                    // 10, then restores Maximum to 10.
                    progressBarValue = this.Progress.Maximum;
                    this.Progress.Maximum += 1;
                    this.Progress.Value = progressBarValue + 1;
                    this.Progress.Value = progressBarValue;
                    this.Progress.Maximum -= 1;
                }
            } else {
                // A backward or equal move is written directly, so it must stay within Minimum and
                // Maximum or the setter throws.
                this.Progress.Value = progressBarValue;
            }


            this.CaptionLabel.Text = label1Text;
            this.StatusLabel.Text = label2Text;
            this.DetailLabel.Text = label3Text;
            Refresh();
        }

        /// <summary>
        /// ラベルテキスト を更新する。
        /// </summary>
        /// <param name="detailText">ラベルテキスト</param>
        internal void UpdateDetail(string detailText) {
            DetailLabel.Text = detailText;
            Refresh();
            Application.DoEvents();
        }

        /// <summary>
        /// Loadイベント
        /// </summary>
        private void FrmProgressBar_Load(object sender, EventArgs e) {
        }
    }
}
