namespace DiffTool {
    partial class FrmConfInitial {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label PathLabel;
        private System.Windows.Forms.Button OkButton;
        private System.Windows.Forms.Button SelectFolderButton;
        internal System.Windows.Forms.ComboBox RightComboMiddle;
        private System.Windows.Forms.Label MiddleSeparatorLabel;
        internal System.Windows.Forms.ComboBox LeftComboMiddle;
        internal System.Windows.Forms.ComboBox RightComboTop;
        private System.Windows.Forms.Label TopSeparatorLabel;
        internal System.Windows.Forms.ComboBox LeftComboTop;
        internal System.Windows.Forms.ComboBox RightComboBottom;
        private System.Windows.Forms.Label BottomSeparatorLabel;
        internal System.Windows.Forms.ComboBox LeftComboBottom;
        internal System.Windows.Forms.TextBox PathTextBox;
        private System.Windows.Forms.Button CloseButton;
        internal System.Windows.Forms.CheckBox OptionBottomRightCheck;
        internal System.Windows.Forms.CheckBox OptionMiddleRightCheck;
        internal System.Windows.Forms.CheckBox OptionBottomLeftCheck;
        internal System.Windows.Forms.CheckBox OptionMiddleCenterCheck;
        internal System.Windows.Forms.CheckBox OptionMiddleLeftCheck;
        internal System.Windows.Forms.CheckBox OptionCenterLeftCheck;
        internal System.Windows.Forms.CheckBox OptionTopCenterCheck;
        internal System.Windows.Forms.CheckBox OptionTopLeftCheck;
        internal System.Windows.Forms.CheckBox OptionTopRightCheck;
        internal System.Windows.Forms.RadioButton CustomModeRadio;
        internal System.Windows.Forms.RadioButton DefaultModeRadio;
        internal System.Windows.Forms.CheckBox ExtraOptionCheck;
        internal System.Windows.Forms.GroupBox ModeGroup;
        internal System.Windows.Forms.GroupBox OptionsGroup;
        internal System.Windows.Forms.Button DisableButton;
        internal System.Windows.Forms.Button EnableButton;
        internal System.Windows.Forms.Panel ButtonPanel;
        internal System.Windows.Forms.Panel ModePanel;
        internal System.Windows.Forms.CheckBox ShowDetailsCheck;
        internal System.Windows.Forms.CheckBox ConfirmCheck;
        internal System.Windows.Forms.CheckBox ValidateCheck;
        internal System.Windows.Forms.GroupBox ConfirmGroup;
        internal System.Windows.Forms.NumericUpDown MaxValueSpin;
        internal System.Windows.Forms.NumericUpDown MinValueSpin;
        internal System.Windows.Forms.GroupBox IntervalGroup;
        private System.Windows.Forms.Label RangeLabel;
        private System.Windows.Forms.Label RangeSeparatorLabel;
        private System.Windows.Forms.Label MinPrefixLabel;
        private System.Windows.Forms.Label BottomRowLabel;
        private System.Windows.Forms.Label MiddleRowLabel;
        private System.Windows.Forms.Label TopRowLabel;
        private System.Windows.Forms.Panel DelayPanel;
        internal System.Windows.Forms.NumericUpDown DelaySpin;
        private System.Windows.Forms.Label DelayLabel;
        private System.Windows.Forms.Panel RangePanel;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmConfInitial));
            this.PathLabel = new System.Windows.Forms.Label();
            this.PathTextBox = new System.Windows.Forms.TextBox();
            this.OkButton = new System.Windows.Forms.Button();
            this.SelectFolderButton = new System.Windows.Forms.Button();
            this.ModeGroup = new System.Windows.Forms.GroupBox();
            this.ModePanel = new System.Windows.Forms.Panel();
            this.BottomRowLabel = new System.Windows.Forms.Label();
            this.MiddleRowLabel = new System.Windows.Forms.Label();
            this.TopRowLabel = new System.Windows.Forms.Label();
            this.ExtraOptionCheck = new System.Windows.Forms.CheckBox();
            this.RightComboMiddle = new System.Windows.Forms.ComboBox();
            this.MiddleSeparatorLabel = new System.Windows.Forms.Label();
            this.LeftComboMiddle = new System.Windows.Forms.ComboBox();
            this.RightComboTop = new System.Windows.Forms.ComboBox();
            this.TopSeparatorLabel = new System.Windows.Forms.Label();
            this.LeftComboTop = new System.Windows.Forms.ComboBox();
            this.RightComboBottom = new System.Windows.Forms.ComboBox();
            this.BottomSeparatorLabel = new System.Windows.Forms.Label();
            this.LeftComboBottom = new System.Windows.Forms.ComboBox();
            this.CustomModeRadio = new System.Windows.Forms.RadioButton();
            this.DefaultModeRadio = new System.Windows.Forms.RadioButton();
            this.OptionsGroup = new System.Windows.Forms.GroupBox();
            this.OptionTopRightCheck = new System.Windows.Forms.CheckBox();
            this.DisableButton = new System.Windows.Forms.Button();
            this.OptionMiddleRightCheck = new System.Windows.Forms.CheckBox();
            this.EnableButton = new System.Windows.Forms.Button();
            this.OptionBottomLeftCheck = new System.Windows.Forms.CheckBox();
            this.OptionMiddleCenterCheck = new System.Windows.Forms.CheckBox();
            this.OptionMiddleLeftCheck = new System.Windows.Forms.CheckBox();
            this.OptionCenterLeftCheck = new System.Windows.Forms.CheckBox();
            this.OptionTopCenterCheck = new System.Windows.Forms.CheckBox();
            this.OptionTopLeftCheck = new System.Windows.Forms.CheckBox();
            this.OptionBottomRightCheck = new System.Windows.Forms.CheckBox();
            this.CloseButton = new System.Windows.Forms.Button();
            this.ButtonPanel = new System.Windows.Forms.Panel();
            this.ConfirmGroup = new System.Windows.Forms.GroupBox();
            this.ValidateCheck = new System.Windows.Forms.CheckBox();
            this.ConfirmCheck = new System.Windows.Forms.CheckBox();
            this.ShowDetailsCheck = new System.Windows.Forms.CheckBox();
            this.IntervalGroup = new System.Windows.Forms.GroupBox();
            this.RangePanel = new System.Windows.Forms.Panel();
            this.RangeLabel = new System.Windows.Forms.Label();
            this.RangeSeparatorLabel = new System.Windows.Forms.Label();
            this.MinValueSpin = new System.Windows.Forms.NumericUpDown();
            this.MinPrefixLabel = new System.Windows.Forms.Label();
            this.MaxValueSpin = new System.Windows.Forms.NumericUpDown();
            this.DelayPanel = new System.Windows.Forms.Panel();
            this.DelaySpin = new System.Windows.Forms.NumericUpDown();
            this.DelayLabel = new System.Windows.Forms.Label();
            this.ModeGroup.SuspendLayout();
            this.ModePanel.SuspendLayout();
            this.OptionsGroup.SuspendLayout();
            this.ButtonPanel.SuspendLayout();
            this.ConfirmGroup.SuspendLayout();
            this.IntervalGroup.SuspendLayout();
            this.RangePanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MinValueSpin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.MaxValueSpin)).BeginInit();
            this.DelayPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DelaySpin)).BeginInit();
            this.SuspendLayout();
            // 
            // PathLabel
            // 
            this.PathLabel.AutoSize = true;
            this.PathLabel.Location = new System.Drawing.Point(8, 9);
            this.PathLabel.Name = BeamExport.StringTable.DefaultLabelText();
            this.PathLabel.Size = new System.Drawing.Size(153, 12);
            this.PathLabel.TabIndex = 0;
            this.PathLabel.Text = BeamExport.StringTable.PathLabelText();
            // 
            // PathTextBox
            // 
            this.PathTextBox.Location = new System.Drawing.Point(10, 24);
            this.PathTextBox.Name = BeamExport.StringTable.PathTextBoxName();
            this.PathTextBox.ReadOnly = true;
            this.PathTextBox.Size = new System.Drawing.Size(325, 19);
            this.PathTextBox.TabIndex = 1;
            // 
            // OkButton
            // 
            this.OkButton.Location = new System.Drawing.Point(239, 1);
            this.OkButton.Name = BeamExport.StringTable.OkButtonName();
            this.OkButton.Size = new System.Drawing.Size(75, 23);
            this.OkButton.TabIndex = 0;
            this.OkButton.Text = BeamExport.StringTable.OkButtonText();
            this.OkButton.UseVisualStyleBackColor = true;
            this.OkButton.Click += new System.EventHandler(this._btnOk_Click);
            // 
            // SelectFolderButton
            // 
            this.SelectFolderButton.Location = new System.Drawing.Point(341, 22);
            this.SelectFolderButton.Name = BeamExport.StringTable.SelectFolderButtonName();
            this.SelectFolderButton.Size = new System.Drawing.Size(69, 23);
            this.SelectFolderButton.TabIndex = 2;
            this.SelectFolderButton.Text = BeamExport.StringTable.SelectFolderButtonText();
            this.SelectFolderButton.UseVisualStyleBackColor = true;
            this.SelectFolderButton.Click += new System.EventHandler(this._btnSelectFolder_Click);
            // 
            // ModeGroup
            // 
            this.ModeGroup.Controls.Add(this.ModePanel);
            this.ModeGroup.Controls.Add(this.CustomModeRadio);
            this.ModeGroup.Controls.Add(this.DefaultModeRadio);
            this.ModeGroup.Location = new System.Drawing.Point(10, 50);
            this.ModeGroup.Name = BeamExport.StringTable.ModeGroupName();
            this.ModeGroup.Size = new System.Drawing.Size(400, 108);
            this.ModeGroup.TabIndex = 3;
            this.ModeGroup.TabStop = false;
            this.ModeGroup.Text = BeamExport.StringTable.ModeGroupText();
            // 
            // ModePanel
            // 
            this.ModePanel.Controls.Add(this.BottomRowLabel);
            this.ModePanel.Controls.Add(this.MiddleRowLabel);
            this.ModePanel.Controls.Add(this.TopRowLabel);
            this.ModePanel.Controls.Add(this.ExtraOptionCheck);
            this.ModePanel.Controls.Add(this.RightComboMiddle);
            this.ModePanel.Controls.Add(this.MiddleSeparatorLabel);
            this.ModePanel.Controls.Add(this.LeftComboMiddle);
            this.ModePanel.Controls.Add(this.RightComboTop);
            this.ModePanel.Controls.Add(this.TopSeparatorLabel);
            this.ModePanel.Controls.Add(this.LeftComboTop);
            this.ModePanel.Controls.Add(this.RightComboBottom);
            this.ModePanel.Controls.Add(this.BottomSeparatorLabel);
            this.ModePanel.Controls.Add(this.LeftComboBottom);
            this.ModePanel.Location = new System.Drawing.Point(94, 10);
            this.ModePanel.Name = BeamExport.StringTable.ModePanelName();
            this.ModePanel.Size = new System.Drawing.Size(291, 90);
            this.ModePanel.TabIndex = 2;
            // 
            // BottomRowLabel
            // 
            this.BottomRowLabel.AutoSize = true;
            this.BottomRowLabel.Location = new System.Drawing.Point(10, 53);
            this.BottomRowLabel.Name = BeamExport.StringTable.BottomRowLabelName();
            this.BottomRowLabel.Size = new System.Drawing.Size(17, 12);
            this.BottomRowLabel.TabIndex = 8;
            this.BottomRowLabel.Text = BeamExport.StringTable.BottomRowLabelText();
            // 
            // MiddleRowLabel
            // 
            this.MiddleRowLabel.AutoSize = true;
            this.MiddleRowLabel.Location = new System.Drawing.Point(10, 31);
            this.MiddleRowLabel.Name = BeamExport.StringTable.MiddleRowLabelName();
            this.MiddleRowLabel.Size = new System.Drawing.Size(32, 12);
            this.MiddleRowLabel.TabIndex = 4;
            this.MiddleRowLabel.Text = BeamExport.StringTable.MiddleRowLabelText();
            // 
            // TopRowLabel
            // 
            this.TopRowLabel.AutoSize = true;
            this.TopRowLabel.Location = new System.Drawing.Point(10, 8);
            this.TopRowLabel.Name = BeamExport.StringTable.TopRowLabelName();
            this.TopRowLabel.Size = new System.Drawing.Size(32, 12);
            this.TopRowLabel.TabIndex = 0;
            this.TopRowLabel.Text = BeamExport.StringTable.TopRowLabelText();
            // 
            // ExtraOptionCheck
            // 
            this.ExtraOptionCheck.AutoSize = true;
            this.ExtraOptionCheck.Location = new System.Drawing.Point(52, 71);
            this.ExtraOptionCheck.Name = BeamExport.StringTable.ExtraOptionCheckName();
            this.ExtraOptionCheck.Size = new System.Drawing.Size(170, 16);
            this.ExtraOptionCheck.TabIndex = 12;
            this.ExtraOptionCheck.Text = BeamExport.StringTable.ExtraOptionCheckText();
            this.ExtraOptionCheck.UseVisualStyleBackColor = true;
            // 
            // RightComboMiddle
            // 
            this.RightComboMiddle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.RightComboMiddle.FormattingEnabled = true;
            this.RightComboMiddle.Location = new System.Drawing.Point(180, 26);
            this.RightComboMiddle.Name = BeamExport.StringTable.RightComboMiddleName();
            this.RightComboMiddle.Size = new System.Drawing.Size(100, 20);
            this.RightComboMiddle.TabIndex = 7;
            // 
            // MiddleSeparatorLabel
            // 
            this.MiddleSeparatorLabel.AutoSize = true;
            this.MiddleSeparatorLabel.Location = new System.Drawing.Point(157, 29);
            this.MiddleSeparatorLabel.Name = BeamExport.StringTable.MiddleSeparatorLabelName();
            this.MiddleSeparatorLabel.Size = new System.Drawing.Size(17, 12);
            this.MiddleSeparatorLabel.TabIndex = 6;
            this.MiddleSeparatorLabel.Text = BeamExport.StringTable.SeparatorLabelText();
            // 
            // LeftComboMiddle
            // 
            this.LeftComboMiddle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.LeftComboMiddle.FormattingEnabled = true;
            this.LeftComboMiddle.Location = new System.Drawing.Point(52, 26);
            this.LeftComboMiddle.Name = BeamExport.StringTable.LeftComboMiddleName();
            this.LeftComboMiddle.Size = new System.Drawing.Size(100, 20);
            this.LeftComboMiddle.TabIndex = 5;
            // 
            // RightComboTop
            // 
            this.RightComboTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.RightComboTop.FormattingEnabled = true;
            this.RightComboTop.Location = new System.Drawing.Point(180, 3);
            this.RightComboTop.Name = BeamExport.StringTable.RightComboTopName();
            this.RightComboTop.Size = new System.Drawing.Size(100, 20);
            this.RightComboTop.TabIndex = 3;
            // 
            // TopSeparatorLabel
            // 
            this.TopSeparatorLabel.AutoSize = true;
            this.TopSeparatorLabel.Location = new System.Drawing.Point(157, 6);
            this.TopSeparatorLabel.Name = BeamExport.StringTable.TopSeparatorLabelName();
            this.TopSeparatorLabel.Size = new System.Drawing.Size(17, 12);
            this.TopSeparatorLabel.TabIndex = 2;
            this.TopSeparatorLabel.Text = BeamExport.StringTable.SeparatorLabelText();
            // 
            // LeftComboTop
            // 
            this.LeftComboTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.LeftComboTop.FormattingEnabled = true;
            this.LeftComboTop.Location = new System.Drawing.Point(52, 3);
            this.LeftComboTop.Name = BeamExport.StringTable.LeftComboTopName();
            this.LeftComboTop.Size = new System.Drawing.Size(100, 20);
            this.LeftComboTop.TabIndex = 1;
            // 
            // RightComboBottom
            // 
            this.RightComboBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.RightComboBottom.FormattingEnabled = true;
            this.RightComboBottom.Location = new System.Drawing.Point(180, 48);
            this.RightComboBottom.Name = BeamExport.StringTable.RightComboBottomName();
            this.RightComboBottom.Size = new System.Drawing.Size(100, 20);
            this.RightComboBottom.TabIndex = 11;
            // 
            // BottomSeparatorLabel
            // 
            this.BottomSeparatorLabel.AutoSize = true;
            this.BottomSeparatorLabel.Location = new System.Drawing.Point(157, 51);
            this.BottomSeparatorLabel.Name = BeamExport.StringTable.BottomSeparatorLabelName();
            this.BottomSeparatorLabel.Size = new System.Drawing.Size(17, 12);
            this.BottomSeparatorLabel.TabIndex = 10;
            this.BottomSeparatorLabel.Text = BeamExport.StringTable.SeparatorLabelText();
            // 
            // LeftComboBottom
            // 
            this.LeftComboBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.LeftComboBottom.FormattingEnabled = true;
            this.LeftComboBottom.Location = new System.Drawing.Point(52, 48);
            this.LeftComboBottom.Name = BeamExport.StringTable.LeftComboBottomName();
            this.LeftComboBottom.Size = new System.Drawing.Size(100, 20);
            this.LeftComboBottom.TabIndex = 9;
            // 
            // CustomModeRadio
            // 
            this.CustomModeRadio.AutoSize = true;
            this.CustomModeRadio.Location = new System.Drawing.Point(24, 40);
            this.CustomModeRadio.Name = BeamExport.StringTable.CustomModeRadioName();
            this.CustomModeRadio.Size = new System.Drawing.Size(71, 16);
            this.CustomModeRadio.TabIndex = 1;
            this.CustomModeRadio.Text = BeamExport.StringTable.CustomModeRadioText();
            this.CustomModeRadio.UseVisualStyleBackColor = true;
            this.CustomModeRadio.CheckedChanged += new System.EventHandler(this._btnRadioRefFolder_CheckedChanged);
            // 
            // DefaultModeRadio
            // 
            this.DefaultModeRadio.AutoSize = true;
            this.DefaultModeRadio.Checked = true;
            this.DefaultModeRadio.Location = new System.Drawing.Point(24, 18);
            this.DefaultModeRadio.Name = BeamExport.StringTable.DefaultModeRadioName();
            this.DefaultModeRadio.Size = new System.Drawing.Size(44, 16);
            this.DefaultModeRadio.TabIndex = 0;
            this.DefaultModeRadio.TabStop = true;
            this.DefaultModeRadio.Text = BeamExport.StringTable.DefaultModeRadioText();
            this.DefaultModeRadio.UseVisualStyleBackColor = true;
            this.DefaultModeRadio.CheckedChanged += new System.EventHandler(this._btnRadioRefFile_CheckedChanged);
            // 
            // OptionsGroup
            // 
            this.OptionsGroup.Controls.Add(this.OptionTopRightCheck);
            this.OptionsGroup.Controls.Add(this.DisableButton);
            this.OptionsGroup.Controls.Add(this.OptionMiddleRightCheck);
            this.OptionsGroup.Controls.Add(this.EnableButton);
            this.OptionsGroup.Controls.Add(this.OptionBottomLeftCheck);
            this.OptionsGroup.Controls.Add(this.OptionMiddleCenterCheck);
            this.OptionsGroup.Controls.Add(this.OptionMiddleLeftCheck);
            this.OptionsGroup.Controls.Add(this.OptionCenterLeftCheck);
            this.OptionsGroup.Controls.Add(this.OptionTopCenterCheck);
            this.OptionsGroup.Controls.Add(this.OptionTopLeftCheck);
            this.OptionsGroup.Controls.Add(this.OptionBottomRightCheck);
            this.OptionsGroup.Location = new System.Drawing.Point(10, 164);
            this.OptionsGroup.Name = BeamExport.StringTable.OptionsGroupName();
            this.OptionsGroup.Size = new System.Drawing.Size(400, 110);
            this.OptionsGroup.TabIndex = 4;
            this.OptionsGroup.TabStop = false;
            this.OptionsGroup.Text = BeamExport.StringTable.OptionsGroupText();
            // 
            // OptionTopRightCheck
            // 
            this.OptionTopRightCheck.AutoSize = true;
            this.OptionTopRightCheck.Location = new System.Drawing.Point(190, 18);
            this.OptionTopRightCheck.Name = BeamExport.StringTable.OptionTopRightCheckName();
            this.OptionTopRightCheck.Size = new System.Drawing.Size(60, 16);
            this.OptionTopRightCheck.TabIndex = 2;
            this.OptionTopRightCheck.Text = BeamExport.StringTable.OptionTopRightCheckText();
            this.OptionTopRightCheck.UseVisualStyleBackColor = true;
            // 
            // DisableButton
            // 
            this.DisableButton.Location = new System.Drawing.Point(110, 81);
            this.DisableButton.Name = BeamExport.StringTable.DisableButtonName();
            this.DisableButton.Size = new System.Drawing.Size(75, 23);
            this.DisableButton.TabIndex = 10;
            this.DisableButton.Text = BeamExport.StringTable.DisableButtonText();
            this.DisableButton.UseVisualStyleBackColor = true;
            this.DisableButton.Click += new System.EventHandler(this._btnNullCheckbox_Click);
            // 
            // OptionMiddleRightCheck
            // 
            this.OptionMiddleRightCheck.AutoSize = true;
            this.OptionMiddleRightCheck.Location = new System.Drawing.Point(110, 62);
            this.OptionMiddleRightCheck.Name = BeamExport.StringTable.OptionMiddleRightCheckName();
            this.OptionMiddleRightCheck.Size = new System.Drawing.Size(50, 16);
            this.OptionMiddleRightCheck.TabIndex = 7;
            this.OptionMiddleRightCheck.Text = BeamExport.StringTable.OptionMiddleRightCheckText();
            this.OptionMiddleRightCheck.UseVisualStyleBackColor = true;
            // 
            // EnableButton
            // 
            this.EnableButton.Location = new System.Drawing.Point(20, 81);
            this.EnableButton.Name = BeamExport.StringTable.EnableButtonName();
            this.EnableButton.Size = new System.Drawing.Size(75, 23);
            this.EnableButton.TabIndex = 9;
            this.EnableButton.Text = BeamExport.StringTable.EnableButtonText();
            this.EnableButton.UseVisualStyleBackColor = true;
            this.EnableButton.Click += new System.EventHandler(this._btnSelectAllCheckbox_Click);
            // 
            // OptionBottomLeftCheck
            // 
            this.OptionBottomLeftCheck.AutoSize = true;
            this.OptionBottomLeftCheck.Location = new System.Drawing.Point(22, 62);
            this.OptionBottomLeftCheck.Name = BeamExport.StringTable.OptionBottomLeftCheckName();
            this.OptionBottomLeftCheck.Size = new System.Drawing.Size(61, 16);
            this.OptionBottomLeftCheck.TabIndex = 6;
            this.OptionBottomLeftCheck.Text = BeamExport.StringTable.OptionBottomLeftCheckText();
            this.OptionBottomLeftCheck.UseVisualStyleBackColor = true;
            // 
            // OptionMiddleCenterCheck
            // 
            this.OptionMiddleCenterCheck.AutoSize = true;
            this.OptionMiddleCenterCheck.Location = new System.Drawing.Point(190, 40);
            this.OptionMiddleCenterCheck.Name = BeamExport.StringTable.OptionMiddleCenterCheckName();
            this.OptionMiddleCenterCheck.Size = new System.Drawing.Size(36, 16);
            this.OptionMiddleCenterCheck.TabIndex = 5;
            this.OptionMiddleCenterCheck.Text = BeamExport.StringTable.OptionMiddleCenterCheckText();
            this.OptionMiddleCenterCheck.UseVisualStyleBackColor = true;
            // 
            // OptionMiddleLeftCheck
            // 
            this.OptionMiddleLeftCheck.AutoSize = true;
            this.OptionMiddleLeftCheck.Location = new System.Drawing.Point(110, 40);
            this.OptionMiddleLeftCheck.Name = BeamExport.StringTable.OptionMiddleLeftCheckName();
            this.OptionMiddleLeftCheck.Size = new System.Drawing.Size(48, 16);
            this.OptionMiddleLeftCheck.TabIndex = 4;
            this.OptionMiddleLeftCheck.Text = BeamExport.StringTable.OptionMiddleLeftCheckText();
            this.OptionMiddleLeftCheck.UseVisualStyleBackColor = true;
            // 
            // OptionCenterLeftCheck
            // 
            this.OptionCenterLeftCheck.AutoSize = true;
            this.OptionCenterLeftCheck.Location = new System.Drawing.Point(22, 40);
            this.OptionCenterLeftCheck.Name = BeamExport.StringTable.OptionCenterLeftCheckName();
            this.OptionCenterLeftCheck.Size = new System.Drawing.Size(36, 16);
            this.OptionCenterLeftCheck.TabIndex = 3;
            this.OptionCenterLeftCheck.Text = BeamExport.StringTable.OptionCenterLeftCheckText();
            this.OptionCenterLeftCheck.UseVisualStyleBackColor = true;
            // 
            // OptionTopCenterCheck
            // 
            this.OptionTopCenterCheck.AutoSize = true;
            this.OptionTopCenterCheck.Location = new System.Drawing.Point(110, 18);
            this.OptionTopCenterCheck.Name = BeamExport.StringTable.OptionTopCenterCheckName();
            this.OptionTopCenterCheck.Size = new System.Drawing.Size(48, 16);
            this.OptionTopCenterCheck.TabIndex = 1;
            this.OptionTopCenterCheck.Text = BeamExport.StringTable.OptionTopCenterCheckText();
            this.OptionTopCenterCheck.UseVisualStyleBackColor = true;
            // 
            // OptionTopLeftCheck
            // 
            this.OptionTopLeftCheck.AutoSize = true;
            this.OptionTopLeftCheck.Location = new System.Drawing.Point(22, 18);
            this.OptionTopLeftCheck.Name = BeamExport.StringTable.OptionTopLeftCheckName();
            this.OptionTopLeftCheck.Size = new System.Drawing.Size(36, 16);
            this.OptionTopLeftCheck.TabIndex = 0;
            this.OptionTopLeftCheck.Text = BeamExport.StringTable.OptionTopLeftCheckText();
            this.OptionTopLeftCheck.UseVisualStyleBackColor = true;
            // 
            // OptionBottomRightCheck
            // 
            this.OptionBottomRightCheck.AutoSize = true;
            this.OptionBottomRightCheck.Location = new System.Drawing.Point(190, 62);
            this.OptionBottomRightCheck.Name = BeamExport.StringTable.OptionBottomRightCheckName();
            this.OptionBottomRightCheck.Size = new System.Drawing.Size(66, 16);
            this.OptionBottomRightCheck.TabIndex = 8;
            this.OptionBottomRightCheck.Text = BeamExport.StringTable.OptionBottomRightCheckText();
            this.OptionBottomRightCheck.UseVisualStyleBackColor = true;
            // 
            // CloseButton
            // 
            this.CloseButton.Location = new System.Drawing.Point(319, 1);
            this.CloseButton.Name = BeamExport.StringTable.CloseButtonName();
            this.CloseButton.Size = new System.Drawing.Size(75, 23);
            this.CloseButton.TabIndex = 1;
            this.CloseButton.Text = BeamExport.StringTable.CloseButtonText();
            this.CloseButton.UseVisualStyleBackColor = true;
            this.CloseButton.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // ButtonPanel
            // 
            this.ButtonPanel.Controls.Add(this.OkButton);
            this.ButtonPanel.Controls.Add(this.CloseButton);
            this.ButtonPanel.Location = new System.Drawing.Point(16, 444);
            this.ButtonPanel.Name = BeamExport.StringTable.ButtonPanelName();
            this.ButtonPanel.Size = new System.Drawing.Size(397, 24);
            this.ButtonPanel.TabIndex = 8;
            // 
            // ConfirmGroup
            // 
            this.ConfirmGroup.Controls.Add(this.ValidateCheck);
            this.ConfirmGroup.Controls.Add(this.ConfirmCheck);
            this.ConfirmGroup.Controls.Add(this.ShowDetailsCheck);
            this.ConfirmGroup.Location = new System.Drawing.Point(16, 353);
            this.ConfirmGroup.Name = BeamExport.StringTable.ConfirmGroupName();
            this.ConfirmGroup.Size = new System.Drawing.Size(394, 85);
            this.ConfirmGroup.TabIndex = 7;
            this.ConfirmGroup.TabStop = false;
            this.ConfirmGroup.Text = BeamExport.StringTable.ConfirmGroupText();
            // 
            // ValidateCheck
            // 
            this.ValidateCheck.AutoSize = true;
            this.ValidateCheck.Location = new System.Drawing.Point(20, 20);
            this.ValidateCheck.Name = BeamExport.StringTable.ValidateCheckName();
            this.ValidateCheck.Size = new System.Drawing.Size(57, 16);
            this.ValidateCheck.TabIndex = 0;
            this.ValidateCheck.Text = BeamExport.StringTable.ValidateCheckText();
            this.ValidateCheck.UseVisualStyleBackColor = true;
            // 
            // ConfirmCheck
            // 
            this.ConfirmCheck.AutoSize = true;
            this.ConfirmCheck.Location = new System.Drawing.Point(20, 42);
            this.ConfirmCheck.Name = BeamExport.StringTable.ConfirmCheckName();
            this.ConfirmCheck.Size = new System.Drawing.Size(56, 16);
            this.ConfirmCheck.TabIndex = 1;
            this.ConfirmCheck.Text = BeamExport.StringTable.ConfirmCheckText();
            this.ConfirmCheck.UseVisualStyleBackColor = true;
            // 
            // ShowDetailsCheck
            // 
            this.ShowDetailsCheck.AutoSize = true;
            this.ShowDetailsCheck.Location = new System.Drawing.Point(20, 64);
            this.ShowDetailsCheck.Name = BeamExport.StringTable.ShowDetailsCheckName();
            this.ShowDetailsCheck.Size = new System.Drawing.Size(72, 16);
            this.ShowDetailsCheck.TabIndex = 2;
            this.ShowDetailsCheck.Text = BeamExport.StringTable.ShowDetailsCheckText();
            this.ShowDetailsCheck.UseVisualStyleBackColor = true;
            this.ShowDetailsCheck.CheckedChanged += new System.EventHandler(this._cbxExecOnly_CheckedChanged);
            // 
            // IntervalGroup
            // 
            this.IntervalGroup.Controls.Add(this.RangePanel);
            this.IntervalGroup.Controls.Add(this.DelayPanel);
            this.IntervalGroup.Location = new System.Drawing.Point(13, 280);
            this.IntervalGroup.Name = BeamExport.StringTable.IntervalGroupName();
            this.IntervalGroup.Size = new System.Drawing.Size(397, 68);
            this.IntervalGroup.TabIndex = 5;
            this.IntervalGroup.TabStop = false;
            this.IntervalGroup.Text = BeamExport.StringTable.IntervalGroupText();
            // 
            // RangePanel
            // 
            this.RangePanel.Controls.Add(this.RangeLabel);
            this.RangePanel.Controls.Add(this.RangeSeparatorLabel);
            this.RangePanel.Controls.Add(this.MinValueSpin);
            this.RangePanel.Controls.Add(this.MinPrefixLabel);
            this.RangePanel.Controls.Add(this.MaxValueSpin);
            this.RangePanel.Location = new System.Drawing.Point(11, 12);
            this.RangePanel.Name = BeamExport.StringTable.RangePanelName();
            this.RangePanel.Size = new System.Drawing.Size(376, 24);
            this.RangePanel.TabIndex = 11;
            // 
            // RangeLabel
            // 
            this.RangeLabel.AutoSize = true;
            this.RangeLabel.Location = new System.Drawing.Point(7, 5);
            this.RangeLabel.Name = BeamExport.StringTable.DetailLabelText();
            this.RangeLabel.Size = new System.Drawing.Size(59, 12);
            this.RangeLabel.TabIndex = 0;
            this.RangeLabel.Text = BeamExport.StringTable.RangeLabelText();
            this.RangeLabel.Click += new System.EventHandler(this.RangeLabel_Click);
            // 
            // RangeSeparatorLabel
            // 
            this.RangeSeparatorLabel.AutoSize = true;
            this.RangeSeparatorLabel.Location = new System.Drawing.Point(190, 5);
            this.RangeSeparatorLabel.Name = BeamExport.StringTable.RangeSeparatorLabelName();
            this.RangeSeparatorLabel.Size = new System.Drawing.Size(12, 12);
            this.RangeSeparatorLabel.TabIndex = 3;
            this.RangeSeparatorLabel.Text = BeamExport.StringTable.RangeSeparatorLabelText();
            // 
            // MinValueSpin
            // 
            this.MinValueSpin.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            this.MinValueSpin.Location = new System.Drawing.Point(114, 2);
            this.MinValueSpin.Maximum = new decimal(new int[] { 100000, 0, 0, 0 });
            this.MinValueSpin.Minimum = new decimal(new int[] { 100000, 0, 0, -2147483648 });
            this.MinValueSpin.Name = BeamExport.StringTable.MinValueSpinName();
            this.MinValueSpin.Size = new System.Drawing.Size(69, 19);
            this.MinValueSpin.TabIndex = 2;
            this.MinValueSpin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // MinPrefixLabel
            // 
            this.MinPrefixLabel.AutoSize = true;
            this.MinPrefixLabel.Location = new System.Drawing.Point(99, 5);
            this.MinPrefixLabel.Name = BeamExport.StringTable.LoadText_27090_12();
            this.MinPrefixLabel.Size = new System.Drawing.Size(12, 12);
            this.MinPrefixLabel.TabIndex = 1;
            this.MinPrefixLabel.Text = BeamExport.StringTable.MinPrefixLabelText();
            // 
            // MaxValueSpin
            // 
            this.MaxValueSpin.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            this.MaxValueSpin.Location = new System.Drawing.Point(205, 2);
            this.MaxValueSpin.Maximum = new decimal(new int[] { 100000, 0, 0, 0 });
            this.MaxValueSpin.Minimum = new decimal(new int[] { 100000, 0, 0, -2147483648 });
            this.MaxValueSpin.Name = BeamExport.StringTable.MaxValueSpinName();
            this.MaxValueSpin.Size = new System.Drawing.Size(69, 19);
            this.MaxValueSpin.TabIndex = 4;
            this.MaxValueSpin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // DelayPanel
            // 
            this.DelayPanel.Controls.Add(this.DelaySpin);
            this.DelayPanel.Controls.Add(this.DelayLabel);
            this.DelayPanel.Location = new System.Drawing.Point(6, 40);
            this.DelayPanel.Name = BeamExport.StringTable.DelayPanelName();
            this.DelayPanel.Size = new System.Drawing.Size(381, 23);
            this.DelayPanel.TabIndex = 7;
            // 
            // DelaySpin
            // 
            this.DelaySpin.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            this.DelaySpin.Location = new System.Drawing.Point(11, 2);
            this.DelaySpin.Maximum = new decimal(new int[] { 100000, 0, 0, 0 });
            this.DelaySpin.Name = BeamExport.StringTable.DelaySpinName();
            this.DelaySpin.Size = new System.Drawing.Size(69, 19);
            this.DelaySpin.TabIndex = 8;
            this.DelaySpin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.DelaySpin.Value = new decimal(new int[] { 500, 0, 0, 0 });
            // 
            // DelayLabel
            // 
            this.DelayLabel.AutoSize = true;
            this.DelayLabel.Location = new System.Drawing.Point(85, 6);
            this.DelayLabel.Name = BeamExport.StringTable.DelayLabelName();
            this.DelayLabel.Size = new System.Drawing.Size(287, 12);
            this.DelayLabel.TabIndex = 9;
            this.DelayLabel.Text = BeamExport.StringTable.DelayLabelText();
            // 
            // FrmConfInitial
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(419, 472);
            this.Controls.Add(this.IntervalGroup);
            this.Controls.Add(this.ConfirmGroup);
            this.Controls.Add(this.ButtonPanel);
            this.Controls.Add(this.OptionsGroup);
            this.Controls.Add(this.ModeGroup);
            this.Controls.Add(this.SelectFolderButton);
            this.Controls.Add(this.PathTextBox);
            this.Controls.Add(this.PathLabel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject(BeamExport.StringTable.IconResourceKey())));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = BeamExport.StringTable.FormName();
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = BeamExport.StringTable.FormText();
            this.Load += new System.EventHandler(this.FrmConfInitial_Load);
            this.ModeGroup.ResumeLayout(false);
            this.ModeGroup.PerformLayout();
            this.ModePanel.ResumeLayout(false);
            this.ModePanel.PerformLayout();
            this.OptionsGroup.ResumeLayout(false);
            this.OptionsGroup.PerformLayout();
            this.ButtonPanel.ResumeLayout(false);
            this.ConfirmGroup.ResumeLayout(false);
            this.ConfirmGroup.PerformLayout();
            this.IntervalGroup.ResumeLayout(false);
            this.RangePanel.ResumeLayout(false);
            this.RangePanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MinValueSpin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.MaxValueSpin)).EndInit();
            this.DelayPanel.ResumeLayout(false);
            this.DelayPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DelaySpin)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
