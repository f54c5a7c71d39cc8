namespace DiffTool {
    partial class FrmProgressBar {
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label DetailLabel;
        internal System.Windows.Forms.Label CaptionLabel;
        internal System.Windows.Forms.Label StatusLabel;
        internal System.Windows.Forms.ProgressBar Progress;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.CaptionLabel = new System.Windows.Forms.Label();
            this.StatusLabel = new System.Windows.Forms.Label();
            this.Progress = new System.Windows.Forms.ProgressBar();
            this.DetailLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // CaptionLabel
            // 
            this.CaptionLabel.AutoSize = true;
            this.CaptionLabel.Location = new System.Drawing.Point(12, 9);
            this.CaptionLabel.Name = BeamExport.StringTable.CaptionLabelName();
            this.CaptionLabel.Size = new System.Drawing.Size(35, 12);
            this.CaptionLabel.TabIndex = 0;
            this.CaptionLabel.Text = BeamExport.StringTable.DefaultLabelText();
            // 
            // StatusLabel
            // 
            this.StatusLabel.AutoSize = true;
            this.StatusLabel.Location = new System.Drawing.Point(237, 9);
            this.StatusLabel.Name = BeamExport.StringTable.StatusLabelName();
            this.StatusLabel.Size = new System.Drawing.Size(35, 12);
            this.StatusLabel.TabIndex = 1;
            this.StatusLabel.Text = BeamExport.StringTable.StatusLabelText();
            // 
            // Progress
            // 
            this.Progress.Location = new System.Drawing.Point(10, 24);
            this.Progress.Name = BeamExport.StringTable.ProgressBarName();
            this.Progress.Size = new System.Drawing.Size(496, 23);
            this.Progress.TabIndex = 2;
            // 
            // DetailLabel
            // 
            this.DetailLabel.Location = new System.Drawing.Point(343, 9);
            this.DetailLabel.Name = BeamExport.StringTable.DetailLabelText();
            this.DetailLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.DetailLabel.Size = new System.Drawing.Size(165, 12);
            this.DetailLabel.TabIndex = 3;
            this.DetailLabel.Text = BeamExport.StringTable.DetailLabelText();
            this.DetailLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // FrmProgressBar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(514, 56);
            this.ControlBox = false;
            this.Controls.Add(this.DetailLabel);
            this.Controls.Add(this.Progress);
            this.Controls.Add(this.StatusLabel);
            this.Controls.Add(this.CaptionLabel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = BeamExport.StringTable.ProgressFormText();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = BeamExport.StringTable.ProgressFormText();
            this.Load += new System.EventHandler(this.FrmProgressBar_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
