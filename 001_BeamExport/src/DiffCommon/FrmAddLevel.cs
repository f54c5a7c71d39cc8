/*
 * Shows a dialog where rows of a five-column level sheet are reordered, with column 2 marking the
 * rows that may move. On load the sheet is filled through SpreadHelpers. The up and down buttons
 * then swap the active row's columns 2 to 4 with a neighbouring row, while columns 0 and 1 stay in
 * place. Button state is recomputed after each move and whenever the active cell leaves a cell,
 * and OK reads the sheet back through SpreadHelpers.
 */
using BeamExport;
using DiffReport;
using FarPoint.Win;
using FarPoint.Win.Spread;
using FarPoint.Win.Spread.Model;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace DiffCommon
{
	public class FrmAddLevel : Form
	{
		internal readonly static Color EnabledButtonColor = Color.Yellow;

		internal readonly static Color DisabledButtonColor = Color.Gray;

		internal const string AddedSuffix = "(追加)";

		private IContainer components = null;

		private FpSpread levelSpread;

		private SheetView levelSheet;

		private Button okButton;

		private Button upButton;

		private Button downButton;

		private GroupBox levelGroupBox;

		private Button cancelButton;

		public FrmAddLevel()
		{
			this.InitializeComponent();
		}

		/// <summary>
		/// Header cell (0,3) is overwritten with the window title, and the move buttons start from
		/// row 0's state.
		/// </summary>
		private void FrmAddLevel_Load(object sender, EventArgs e)
		{
			base.Icon = ModelViewer.AppIcon;
			SheetView sheetView = this.levelSheet;
			SpreadHelpers.ApplyCommonSettings(this.levelSpread, false, false);
			sheetView.ColumnHeader.Cells[0, 3].Value = ModelViewer.WindowTitle;
			this.upButton.BackColor = FrmAddLevel.EnabledButtonColor;
			this.downButton.BackColor = FrmAddLevel.EnabledButtonColor;
			SpreadHelpers.FillLevelSheet(sheetView);
			this.UpdateMoveButtons(0);
		}

		private void levelSpread_LeaveCell(object sender, LeaveCellEventArgs e)
		{
			this.UpdateMoveButtons(e.NewRow);
		}

		/// <summary>
		/// Enables buttons only for rows whose column 2 has text: row 0 allows only down, the last
		/// row only up, and other rows both; with 6 rows, row 5 enables only up.
		/// </summary>
		private void UpdateMoveButtons(int row)
		{
			SheetView sheetView = this.levelSheet;
			if (sheetView.Cells[row, 2].Text != "")
			{
				if (row == 0)
				{
					FrmAddLevel.SetButtonEnabled(this.upButton, false);
					FrmAddLevel.SetButtonEnabled(this.downButton, true);
					return;
				}
				if (row != sheetView.RowCount - 1)
				{
					FrmAddLevel.SetButtonEnabled(this.upButton, true);
					FrmAddLevel.SetButtonEnabled(this.downButton, true);
					return;
				}
				FrmAddLevel.SetButtonEnabled(this.downButton, false);
				FrmAddLevel.SetButtonEnabled(this.upButton, true);
				return;
			}
			FrmAddLevel.SetButtonEnabled(this.upButton, false);
			FrmAddLevel.SetButtonEnabled(this.downButton, false);
		}

		/// <summary>
		/// Keeps the background color in step with Enabled, so disabled buttons show gray.
		/// </summary>
		internal static void SetButtonEnabled(Button button, bool enable)
		{
			button.Enabled = enable;
			button.BackColor = (enable ? FrmAddLevel.EnabledButtonColor : FrmAddLevel.DisabledButtonColor);
		}

		private void upButton_Click(object sender, EventArgs e)
		{
			SheetView sheetView = this.levelSheet;
			// Swaps a block of 1 row by 3 columns starting at column 2, so columns 0 and 1 keep
			// their order; this relies on the up button being disabled at row 0, which keeps the
			// target row from going negative.
			sheetView.SwapRange(sheetView.ActiveRowIndex, 2, sheetView.ActiveRowIndex - 1, 2, 1, 3, false);
			sheetView.SetActiveCell(sheetView.ActiveRowIndex - 1, sheetView.ActiveColumnIndex);
			this.UpdateMoveButtons(sheetView.ActiveRowIndex);
		}

		private void downButton_Click(object sender, EventArgs e)
		{
			SheetView sheetView = this.levelSheet;
			sheetView.SwapRange(sheetView.ActiveRowIndex, 2, sheetView.ActiveRowIndex + 1, 2, 1, 3, false);
			sheetView.SetActiveCell(sheetView.ActiveRowIndex + 1, sheetView.ActiveColumnIndex);
			this.UpdateMoveButtons(sheetView.ActiveRowIndex);
		}

		/// <summary>
		/// Reads the sheet back before setting OK and closing; Cancel closes without this read.
		/// </summary>
		private void okButton_Click(object sender, EventArgs e)
		{
			SpreadHelpers.ReadLevelSheet(this.levelSheet);
			base.DialogResult = DialogResult.OK;
			base.Close();
		}

		private void cancelButton_Click(object sender, EventArgs e)
		{
			base.Close();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			DefaultFocusIndicatorRenderer focusIndicatorRenderer = new DefaultFocusIndicatorRenderer();
			DefaultScrollBarRenderer horizontalScrollBarRenderer = new DefaultScrollBarRenderer();
			DefaultScrollBarRenderer verticalScrollBarRenderer = new DefaultScrollBarRenderer();
			CultureInfo cultureInfo = new CultureInfo(StringTable.Fragment195(), false);
			ComplexBorder complexBorder = new ComplexBorder(new ComplexBorderSide(ComplexBorderSideStyle.None), new ComplexBorderSide(ComplexBorderSideStyle.None), new ComplexBorderSide(ComplexBorderSideStyle.DoubleLine), new ComplexBorderSide(ComplexBorderSideStyle.None), new ComplexBorderSide(ComplexBorderSideStyle.None), false, false);
			this.levelSpread = new FpSpread();
			this.levelSheet = new SheetView();
			this.okButton = new Button();
			this.upButton = new Button();
			this.downButton = new Button();
			this.levelGroupBox = new GroupBox();
			this.cancelButton = new Button();
			((ISupportInitialize)this.levelSpread).BeginInit();
			((ISupportInitialize)this.levelSheet).BeginInit();
			this.levelGroupBox.SuspendLayout();
			this.SuspendLayout();
			// levelSpread
			this.levelSpread.AccessibleDescription = StringTable.Fragment295();
			this.levelSpread.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.levelSpread.FocusRenderer = focusIndicatorRenderer;
			this.levelSpread.HorizontalScrollBar.Buttons = new FpScrollBarButtonCollection(StringTable.Fragment220());
			this.levelSpread.HorizontalScrollBar.Name = "";
			this.levelSpread.HorizontalScrollBar.Renderer = horizontalScrollBarRenderer;
			this.levelSpread.HorizontalScrollBarPolicy = ScrollBarPolicy.AsNeeded;
			this.levelSpread.Location = new Point(15, 18);
			this.levelSpread.Name = StringTable.Fragment296();
			this.levelSpread.Sheets.AddRange(new SheetView[] { this.levelSheet });
			this.levelSpread.Size = new Size(473, 166);
			this.levelSpread.Skin = DefaultSpreadSkins.Classic;
			this.levelSpread.TabIndex = 0;
			this.levelSpread.VerticalScrollBar.Buttons = new FpScrollBarButtonCollection(StringTable.Fragment220());
			this.levelSpread.VerticalScrollBar.Name = "";
			this.levelSpread.VerticalScrollBar.Renderer = verticalScrollBarRenderer;
			this.levelSpread.VerticalScrollBarPolicy = ScrollBarPolicy.AsNeeded;
			this.levelSpread.VisualStyles = VisualStyles.Off;
			this.levelSpread.LeaveCell += new LeaveCellEventHandler(this.levelSpread_LeaveCell);
			// levelSheet
			this.levelSheet.Reset();
			this.levelSheet.SheetName = StringTable.Fragment222();
			this.levelSheet.ReferenceStyle = ReferenceStyle.R1C1;
			this.levelSheet.ColumnCount = 5;
			this.levelSheet.ColumnHeader.RowCount = 2;
			this.levelSheet.RowCount = 6;
			this.levelSheet.Cells.Get(0, 0).Value = StringTable.Fragment297();
			this.levelSheet.Cells.Get(0, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(0, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(0, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(0, 1).Value = 12000;
			this.levelSheet.Cells.Get(0, 3).Value = StringTable.Fragment297();
			this.levelSheet.Cells.Get(0, 4).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(0, 4).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(0, 4).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(0, 4).Value = 12000;
			this.levelSheet.Cells.Get(1, 0).Value = StringTable.Fragment298();
			this.levelSheet.Cells.Get(1, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(1, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(1, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(1, 1).Value = 10000;
			this.levelSheet.Cells.Get(1, 2).BackColor = Color.FromArgb(255, 255, 0);
			this.levelSheet.Cells.Get(1, 2).ForeColor = Color.FromArgb(0, 0, 0);
			this.levelSheet.Cells.Get(1, 2).Value = StringTable.Fragment299();
			this.levelSheet.Cells.Get(2, 0).Value = StringTable.Fragment300();
			this.levelSheet.Cells.Get(2, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(2, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(2, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(2, 1).Value = 8000;
			this.levelSheet.Cells.Get(2, 3).Value = StringTable.Fragment300();
			this.levelSheet.Cells.Get(2, 4).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(2, 4).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(2, 4).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(2, 4).Value = 8000;
			this.levelSheet.Cells.Get(3, 0).Value = StringTable.Fragment301();
			this.levelSheet.Cells.Get(3, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(3, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(3, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(3, 1).Value = 6000;
			this.levelSheet.Cells.Get(3, 2).BackColor = Color.FromArgb(255, 255, 0);
			this.levelSheet.Cells.Get(3, 2).Value = StringTable.Fragment299();
			this.levelSheet.Cells.Get(3, 3).BackColor = Color.FromArgb(255, 255, 255);
			this.levelSheet.Cells.Get(3, 4).BackColor = Color.FromArgb(255, 255, 255);
			this.levelSheet.Cells.Get(4, 0).Value = StringTable.Fragment197();
			this.levelSheet.Cells.Get(4, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(4, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(4, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(4, 1).Value = 4000;
			this.levelSheet.Cells.Get(4, 3).Value = StringTable.Fragment197();
			this.levelSheet.Cells.Get(4, 4).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(4, 4).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(4, 4).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(4, 4).Value = 4000;
			this.levelSheet.Cells.Get(5, 0).Value = StringTable.Fragment198();
			this.levelSheet.Cells.Get(5, 1).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(5, 1).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(5, 1).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(5, 1).Value = 0;
			this.levelSheet.Cells.Get(5, 3).Value = StringTable.Fragment198();
			this.levelSheet.Cells.Get(5, 4).ParseFormatInfo = (NumberFormatInfo)cultureInfo.NumberFormat.Clone();
			((NumberFormatInfo)this.levelSheet.Cells.Get(5, 4).ParseFormatInfo).NumberDecimalDigits = 0;
			this.levelSheet.Cells.Get(5, 4).ParseFormatString = StringTable.LoadText_54_2();
			this.levelSheet.Cells.Get(5, 4).Value = 0;
			this.levelSheet.ColumnFooter.DefaultStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.ColumnFooter.DefaultStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.ColumnFooter.DefaultStyle.Parent = StringTable.Fragment223();
			this.levelSheet.ColumnFooter.DefaultStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.ColumnFooterSheetCornerStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.ColumnFooterSheetCornerStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.ColumnFooterSheetCornerStyle.Parent = StringTable.Fragment224();
			this.levelSheet.ColumnFooterSheetCornerStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.ColumnHeader.Cells.Get(0, 0).ColumnSpan = 3;
			this.levelSheet.ColumnHeader.Cells.Get(0, 0).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(0, 0).Value = StringTable.Fragment265();
			this.levelSheet.ColumnHeader.Cells.Get(0, 0).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(0, 3).ColumnSpan = 2;
			this.levelSheet.ColumnHeader.Cells.Get(0, 3).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(0, 3).Value = StringTable.Fragment266();
			this.levelSheet.ColumnHeader.Cells.Get(0, 3).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 0).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 0).Value = StringTable.LevelNameLabel();
			this.levelSheet.ColumnHeader.Cells.Get(1, 0).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 1).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 1).Value = StringTable.Fragment302();
			this.levelSheet.ColumnHeader.Cells.Get(1, 1).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 2).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 2).Value = StringTable.Fragment303();
			this.levelSheet.ColumnHeader.Cells.Get(1, 2).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 3).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 3).Value = StringTable.LevelNameLabel();
			this.levelSheet.ColumnHeader.Cells.Get(1, 3).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 4).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.ColumnHeader.Cells.Get(1, 4).Value = StringTable.Fragment302();
			this.levelSheet.ColumnHeader.Cells.Get(1, 4).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.ColumnHeader.DefaultStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.ColumnHeader.DefaultStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.ColumnHeader.DefaultStyle.Parent = StringTable.Fragment223();
			this.levelSheet.ColumnHeader.DefaultStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.Columns.Get(0).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.Columns.Get(0).Label = StringTable.LevelNameLabel();
			this.levelSheet.Columns.Get(0).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.Columns.Get(0).Width = 100f;
			this.levelSheet.Columns.Get(1).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.Columns.Get(1).Label = StringTable.Fragment302();
			this.levelSheet.Columns.Get(1).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.Columns.Get(1).Width = 100f;
			this.levelSheet.Columns.Get(2).Border = complexBorder;
			this.levelSheet.Columns.Get(2).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.Columns.Get(2).Label = StringTable.Fragment303();
			this.levelSheet.Columns.Get(2).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.Columns.Get(2).Width = 58f;
			this.levelSheet.Columns.Get(3).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.Columns.Get(3).Label = StringTable.LevelNameLabel();
			this.levelSheet.Columns.Get(3).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.Columns.Get(3).Width = 100f;
			this.levelSheet.Columns.Get(4).HorizontalAlignment = CellHorizontalAlignment.Center;
			this.levelSheet.Columns.Get(4).Label = StringTable.Fragment302();
			this.levelSheet.Columns.Get(4).VerticalAlignment = CellVerticalAlignment.Center;
			this.levelSheet.Columns.Get(4).Width = 100f;
			this.levelSheet.FilterBar.DefaultStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.FilterBar.DefaultStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.FilterBar.DefaultStyle.Parent = StringTable.Fragment231();
			this.levelSheet.FilterBar.DefaultStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.FilterBarHeaderStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.FilterBarHeaderStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.FilterBarHeaderStyle.Parent = StringTable.Fragment224();
			this.levelSheet.FilterBarHeaderStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.RowHeader.Cells.Get(0, 0).BackColor = SystemColors.Control;
			this.levelSheet.RowHeader.Cells.Get(2, 0).BackColor = SystemColors.Control;
			this.levelSheet.RowHeader.Cells.Get(3, 0).BackColor = SystemColors.Control;
			this.levelSheet.RowHeader.Cells.Get(4, 0).BackColor = SystemColors.Control;
			this.levelSheet.RowHeader.Cells.Get(5, 0).BackColor = SystemColors.Control;
			this.levelSheet.RowHeader.Columns.Default.Resizable = false;
			this.levelSheet.RowHeader.Columns.Get(0).Width = 61f;
			this.levelSheet.RowHeader.DefaultStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.RowHeader.DefaultStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.RowHeader.DefaultStyle.Parent = StringTable.Fragment224();
			this.levelSheet.RowHeader.DefaultStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.RowHeader.Visible = false;
			this.levelSheet.Rows.Get(0).Height = 19f;
			this.levelSheet.Rows.Get(2).Height = 19f;
			this.levelSheet.Rows.Get(3).Height = 19f;
			this.levelSheet.Rows.Get(4).Height = 19f;
			this.levelSheet.Rows.Get(5).Height = 19f;
			this.levelSheet.SheetCornerStyle.HorizontalAlignment = CellHorizontalAlignment.General;
			this.levelSheet.SheetCornerStyle.NoteIndicatorColor = Color.Red;
			this.levelSheet.SheetCornerStyle.Parent = StringTable.Fragment224();
			this.levelSheet.SheetCornerStyle.VerticalAlignment = CellVerticalAlignment.General;
			this.levelSheet.ReferenceStyle = ReferenceStyle.A1;
			// okButton
			this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.okButton.Location = new Point(434, 231);
			this.okButton.Name = StringTable.Fragment304();
			this.okButton.Size = new Size(75, 23);
			this.okButton.TabIndex = 2;
			this.okButton.Text = StringTable.Fragment305();
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += new EventHandler(this.okButton_Click);
			// upButton
			this.upButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.upButton.Location = new Point(215, 186);
			this.upButton.Name = StringTable.Fragment306();
			this.upButton.Size = new Size(28, 23);
			this.upButton.TabIndex = 3;
			this.upButton.Text = StringTable.Fragment307();
			this.upButton.UseVisualStyleBackColor = true;
			this.upButton.Click += new EventHandler(this.upButton_Click);
			// downButton
			this.downButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.downButton.Location = new Point(249, 186);
			this.downButton.Name = StringTable.Fragment308();
			this.downButton.Size = new Size(29, 23);
			this.downButton.TabIndex = 4;
			this.downButton.Text = StringTable.Fragment309();
			this.downButton.UseVisualStyleBackColor = true;
			this.downButton.Click += new EventHandler(this.downButton_Click);
			// levelGroupBox
			this.levelGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.levelGroupBox.Controls.Add(this.levelSpread);
			this.levelGroupBox.Controls.Add(this.downButton);
			this.levelGroupBox.Controls.Add(this.upButton);
			this.levelGroupBox.Location = new Point(11, 10);
			this.levelGroupBox.Name = StringTable.Fragment310();
			this.levelGroupBox.Size = new Size(498, 215);
			this.levelGroupBox.TabIndex = 6;
			this.levelGroupBox.TabStop = false;
			this.levelGroupBox.Text = StringTable.Fragment311();
			// cancelButton
			this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.cancelButton.Location = new Point(14, 231);
			this.cancelButton.Name = StringTable.Fragment312();
			this.cancelButton.Size = new Size(75, 23);
			this.cancelButton.TabIndex = 1;
			this.cancelButton.Text = StringTable.Fragment289();
			this.cancelButton.UseVisualStyleBackColor = true;
			this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
			// FrmAddLevel
			this.AutoScaleDimensions = new SizeF(6f, 12f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(519, 259);
			this.Controls.Add(this.levelGroupBox);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.cancelButton);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.Fragment313();
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.Fragment314();
			this.Load += new EventHandler(this.FrmAddLevel_Load);
			((ISupportInitialize)this.levelSpread).EndInit();
			((ISupportInitialize)this.levelSheet).EndInit();
			this.levelGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
