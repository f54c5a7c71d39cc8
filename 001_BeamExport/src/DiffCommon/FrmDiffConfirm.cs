/*
 * Shows a side-by-side comparison dialog: two picture boxes render ModelViewer.Members (SIRBIM)
 * and ModelViewer.SecondaryMembers (AC), and three spreads list section rows, change rows and a
 * per-row summary. InitializeComponent builds the layout, and OnFormLoad then wires the remaining
 * handlers, fills the sheets through SpreadHelpers, pairs members with DiffRecords, builds both
 * trees and sets the initial view. Both pictures share one ModelViewer.Workspace (View, Drag,
 * Bounds), so a zoom or pan on either one changes what both draw, and handlers refresh the
 * opposite picture. Row changes in either list sheet push details into summarySheet and trigger a
 * repaint. The accept button commits through SpreadHelpers.ApplyConfirmResults before returning
 * OK.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using BeamExport;
using DiffReport;
using Message = System.Windows.Forms.Message;
using ToolStripControlHost = System.Windows.Forms.ToolStripControlHost;
using TreeNode = System.Windows.Forms.TreeNode;
using TreeNodeMouseClickEventArgs = System.Windows.Forms.TreeNodeMouseClickEventArgs;
using TreeView = System.Windows.Forms.TreeView;
using TreeViewEventArgs = System.Windows.Forms.TreeViewEventArgs;

#endregion

#pragma warning disable 1591

namespace DiffCommon
{
    /// <summary>
    /// Comparison dialog whose controls come from InitializeComponent and whose data and shared
    /// view state are set up in OnFormLoad.
    /// </summary>
    public class FrmDiffConfirm : Form
    {
        /// <summary>
        /// These radio-button hosts are created in OnFormLoad, not in InitializeComponent, so they
        /// are null until Load has run.
        /// </summary>
        internal ToolStripControlHost toolStripHostPrimary;
        internal ToolStripControlHost toolStripHostSecondary;
        IContainer components;
        SplitContainer mainSplit;
        SplitContainer viewSplit;
        SplitContainer pictureSplit;
        internal FarPoint.Win.Spread.FpSpread headerSpread;
        internal FarPoint.Win.Spread.SheetView headerSheet;
        internal FarPoint.Win.Spread.FpSpread detailSpread;
        internal FarPoint.Win.Spread.SheetView detailSheet;
        internal FarPoint.Win.Spread.FpSpread summarySpread;
        internal FarPoint.Win.Spread.SheetView summarySheet;
        SplitContainer outerSplit;
        SplitContainer treeSplit;
        internal TreeView categoryTree;
        System.Windows.Forms.ToolStrip toolStrip;
        System.Windows.Forms.MenuStrip menuStrip;
        System.Windows.Forms.ToolStripMenuItem drawingTabMenuItem;
        System.Windows.Forms.ToolStripMenuItem hidePlacedMenuItem;
        System.Windows.Forms.Button acceptButton;
        System.Windows.Forms.Button backButton;
        System.Windows.Forms.ToolStripButton zoomButton;
        System.Windows.Forms.ToolStripButton mirrorButton;
        System.Windows.Forms.Label categoryLabel;
        System.Windows.Forms.Label checkLabel;
        /// <summary>
        /// Check tree that filters which members are drawn; its subclass drops left double-clicks.
        /// </summary>
        internal DiffTreeView checkTree;
        internal PictureBox sirbimPicture;
        internal PictureBox acPicture;

        public FrmDiffConfirm()
        {
            // Builds every control and subscribes Load, so OnFormLoad runs after this layout
            // exists.
            InitializeComponent();
        }

        void OnFormLoad(object sender, EventArgs e)
        {
            // Primary host starts selected (true) and secondary unselected; clicking either one
            // reruns ApplyConfirmView.
            toolStripHostPrimary = SpreadHelpers.CreateRadioButtonHost(StringTable.Fragment292(), true, "");
            toolStripHostSecondary = SpreadHelpers.CreateRadioButtonHost(StringTable.Fragment293(), false, "");
            toolStripHostPrimary.Click += OnToolStripHostClick;
            toolStripHostSecondary.Click += OnToolStripHostClick;
            menuStrip.Items.Add(toolStripHostPrimary);
            menuStrip.Items.Add(toolStripHostSecondary);
            // Each picture gets its own handler set, and each handler passes its own picture along
            // with the shared workspace state.
            sirbimPicture.MouseWheel += OnSirbimMouseWheel;
            acPicture.MouseWheel += OnAcMouseWheel;
            sirbimPicture.Click += OnPictureClick;
            acPicture.Click += OnPictureClick;
            sirbimPicture.MouseClick += OnSirbimMouseClick;
            acPicture.MouseClick += OnAcMouseClick;
            sirbimPicture.MouseDown += OnSirbimMouseDown;
            acPicture.MouseDown += OnAcMouseDown;
            sirbimPicture.MouseMove += OnSirbimMouseMove;
            acPicture.MouseMove += OnAcMouseMove;
            sirbimPicture.Paint += OnSirbimPaint;
            acPicture.Paint += OnAcPaint;
            categoryTree.NodeMouseDoubleClick += OnCategoryTreeDoubleClick;
            checkTree.AfterCheck += OnCheckTreeAfterCheck;

            SpreadHelpers.ApplyCommonSettings(headerSpread, true, true);
            SpreadHelpers.ApplyCommonSettings(summarySpread, true, true);
            SpreadHelpers.ApplyCommonSettings(detailSpread, true, true);

            // The sheet column layouts are set up before rows are filled on lines below, because
            // the fill calls write into those columns.
            SpreadHelpers.SetupSectionListSheet(headerSheet);
            SpreadHelpers.SetupChangeListSheet(detailSheet);
            SpreadHelpers.LockParamColumns(summarySheet);
            headerSpread.Dock = DockStyle.Fill;
            summarySpread.Dock = DockStyle.Fill;
            detailSpread.Dock = DockStyle.Fill;
            SpreadHelpers.FillSectionRows(headerSheet);
            SpreadHelpers.FillChangeRows(detailSheet);

            // Runs after the radio hosts are on the menu and the rows are filled; the same call
            // runs again whenever a radio host is clicked.
            SpreadHelpers.ApplyConfirmView(this);

            // A fresh WorkspaceState on each load means view, drag and bounds from an earlier
            // opening do not carry over; every handler below reads this instance.
            ModelViewer.Workspace = new ModelViewer.WorkspaceState();
            foreach (ModelViewer.Element element in ModelViewer.Members)
            {
                // A member pairs with a record only when both ReferenceCode/TypeSuffix and
                // FloorName/TypePrefix match. If there is no match, the member gets NotFound
                // rather than a default state.
                DiffRecords.BuzaiRecord record = DiffRecords.BuzaiRecords.Find((DiffRecords.BuzaiRecord k) => k.TypeSuffix == element.ReferenceCode && k.TypePrefix == element.FloorName);
                // Find returns the first matching record, so when several records match, the
                // earliest one in BuzaiRecords sets the state.
                element.ConnectionState = record == null ? EnumState.NotFound : record.State;
            }
            // Picks the first change record that still has an active parameter; on -1 the active
            // row is left unchanged. The index is applied directly as a detailSheet row number.
            int selRowIx = DiffRecords.ChangeRecords.FindIndex((DiffRecords.BuzaiChange k) => !k.HasNoActiveParams());
            if (selRowIx != -1)
            {
                detailSheet.ActiveRowIndex = selRowIx;
            }

            headerSheet.OperationMode = FarPoint.Win.Spread.OperationMode.RowMode;
            detailSheet.OperationMode = FarPoint.Win.Spread.OperationMode.RowMode;
            ModelViewer.BuildFrameTree(categoryTree, ModelViewer.FrameXNames, ModelViewer.FrameYNames, ModelViewer.SourceNames);
            // The check tree is built from both member lists together, so one tree filters both
            // pictures.
            ModelViewer.BuildElementTree(checkTree, ModelViewer.Members.Concat(ModelViewer.SecondaryMembers).ToList(), ModelViewer.SourceNames);

            // Both calls write the same View fields through out parameters, so the second call's
            // values, computed for acPicture, are the ones kept.
            ModelViewer.ResetViewAngles(ModelViewer.DrawEnum.全体, ref ModelViewer.Workspace.View.RotationDegrees, out ModelViewer.Workspace.View.ElevationDegrees, out ModelViewer.Workspace.View.NeedsRedraw, out ModelViewer.Workspace.View.CenterX, out ModelViewer.Workspace.View.CenterY, sirbimPicture);
            ModelViewer.ResetViewAngles(ModelViewer.DrawEnum.全体, ref ModelViewer.Workspace.View.RotationDegrees, out ModelViewer.Workspace.View.ElevationDegrees, out ModelViewer.Workspace.View.NeedsRedraw, out ModelViewer.Workspace.View.CenterX, out ModelViewer.Workspace.View.CenterY, acPicture);
            // Enlarges Scale by one percent; for example, 200 becomes 202.
            ModelViewer.Workspace.Bounds.Scale += ModelViewer.Workspace.Bounds.Scale / 100d;
            sirbimPicture.Refresh();
            acPicture.Refresh();

            Icon = ModelViewer.AppIcon;
            // Column 2's header is the window title with a fixed suffix, and the summary header
            // gets the bare title.
            detailSheet.ColumnHeader.Cells[0, 2].Text = ModelViewer.WindowTitle + StringTable.Fragment294();
            summarySheet.ColumnHeader.Cells[0, 2].Text = ModelViewer.WindowTitle;
            // Appends the version string to the designer title "differenceCheck".
            Text = Text + ConfigDialogHelper.GetVersionString();
            WindowState = FormWindowState.Maximized;
        }
        /// <summary>
        /// Both paint handlers pass the same View and Bounds and differ only in member list, target
        /// picture and draw type; Bounds goes by ref, so rendering can update it for the other
        /// picture too.
        /// </summary>
        void OnSirbimPaint(object sender, PaintEventArgs e) => ModelViewer.RenderView(e.Graphics, ModelViewer.Workspace.View, ModelViewer.Members, sirbimPicture, ref ModelViewer.Workspace.Bounds, EnumDrawType.SIRBIM);
        void OnAcPaint(object sender, PaintEventArgs e) => ModelViewer.RenderView(e.Graphics, ModelViewer.Workspace.View, ModelViewer.SecondaryMembers, acPicture, ref ModelViewer.Workspace.Bounds, EnumDrawType.AC);
        void OnPictureClick(object sender, EventArgs e)
        {
            // TabStop is false on both pictures, so a click does not move focus to them; these
            // calls set focus explicitly so wheel events can reach a picture.
            sirbimPicture.Focus();
            acPicture.Focus();
        }
        /// <summary>
        /// The bool argument tells OnMouseClickSelect which side was clicked (true here).
        /// sectionViewSelected is read again on every click.
        /// </summary>
        void OnSirbimMouseClick(object sender, MouseEventArgs e)
        {
            bool sectionViewSelected = SpreadHelpers.IsHeaderViewSelected(this);
            ModelViewer.OnMouseClickSelect(sender, e, sirbimPicture, acPicture, ModelViewer.Workspace.View, ModelViewer.Workspace.Bounds, ModelViewer.Members, ModelViewer.SecondaryMembers, true, sectionViewSelected, this);
        }

        void OnAcMouseClick(object sender, MouseEventArgs e)
        {
            bool sectionViewSelected = SpreadHelpers.IsHeaderViewSelected(this);
            // false marks the AC side, as opposed to true in the SIRBIM handler.
            ModelViewer.OnMouseClickSelect(sender, e, sirbimPicture, acPicture, ModelViewer.Workspace.View, ModelViewer.Workspace.Bounds, ModelViewer.Members, ModelViewer.SecondaryMembers, false, sectionViewSelected, this);
        }

        void OnSirbimMouseWheel(object sender, MouseEventArgs e)
        {
            // Zooming changes the shared Bounds, so the other picture is refreshed to match.
            ModelViewer.OnMouseWheelZoom(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, sirbimPicture, ref ModelViewer.Workspace.Bounds);
            acPicture.Refresh();
        }

        void OnAcMouseWheel(object sender, MouseEventArgs e)
        {
            ModelViewer.OnMouseWheelZoom(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, acPicture, ref ModelViewer.Workspace.Bounds);
            sirbimPicture.Refresh();
        }

        /// <summary>
        /// Mouse-down records the drag start in the shared Drag state that the move handlers read.
        /// </summary>
        void OnSirbimMouseDown(object sender, MouseEventArgs e) => ModelViewer.OnMouseDownStart(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, sirbimPicture);

        void OnAcMouseDown(object sender, MouseEventArgs e) => ModelViewer.OnMouseDownStart(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, acPicture);

        void OnSirbimMouseMove(object sender, MouseEventArgs e)
        {
            // Panning moves the shared Bounds, so the AC picture is refreshed after a drag on the
            // SIRBIM one, and vice versa below.
            ModelViewer.OnMouseMovePan(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, sirbimPicture, ref ModelViewer.Workspace.Bounds);
            acPicture.Refresh();
        }

        void OnAcMouseMove(object sender, MouseEventArgs e)
        {
            ModelViewer.OnMouseMovePan(sender, e, ModelViewer.Workspace.View, ModelViewer.Workspace.Drag, acPicture, ref ModelViewer.Workspace.Bounds);
            sirbimPicture.Refresh();
        }

        void OnToolStripHostClick(object sender, EventArgs e) => SpreadHelpers.ApplyConfirmView(this);

        void OnZoomButtonClick(object sender, EventArgs e)
        {
            // Both toolbar buttons apply the same call to each picture in turn, always SIRBIM
            // first, then AC.
            ModelViewer.OnPictureResize(sender, e, sirbimPicture, ModelViewer.Workspace.View);
            ModelViewer.OnPictureResize(sender, e, acPicture, ModelViewer.Workspace.View);
        }

        void OnMirrorButtonClick(object sender, EventArgs e)
        {
            ModelViewer.OnZoomIn(sender, e, sirbimPicture, ModelViewer.Workspace.View, ref ModelViewer.Workspace.Bounds);
            ModelViewer.OnZoomIn(sender, e, acPicture, ModelViewer.Workspace.View, ref ModelViewer.Workspace.Bounds);
        }

        /// <summary>
        /// View goes by ref, so a double-clicked category node can replace the shared view for both
        /// pictures.
        /// </summary>
        void OnCategoryTreeDoubleClick(object sender, TreeNodeMouseClickEventArgs e) => ModelViewer.OnTreeNodeClick(e, ref ModelViewer.Workspace.View, categoryTree, sirbimPicture, acPicture);

        void OnCheckTreeAfterCheck(object sender, TreeViewEventArgs e)
        {
            // Checked changes made in code raise AfterCheck with TreeViewAction.Unknown; returning
            // here keeps the assignments below from recursing into this handler.
            if (e.Action == TreeViewAction.Unknown)
            {
                return;
            }
            DiffTreeView tree = checkTree;
            tree.SelectedNode = e.Node;
            ModelViewer.SetChildrenChecked(e.Node);
            ModelViewer.UpdateParentCheck(e.Node);
            // Nodes whose root has this text act on every root; the loops start at index 1 and
            // skip the root at index 0.
            if (ModelViewer.GetRootNodeText(e.Node) == StringTable.Fragment206())
            {
                switch (e.Node.Level)
                {
                    // Toggling that root copies its state to every other root and their children,
                    // then sets IsChecked directly on all members of both lists.
                    case 0:
                        for (int i = 1; i < tree.Nodes.Count; i++)
                        {
                            tree.Nodes[i].Checked = e.Node.Checked;
                            ModelViewer.SetChildrenChecked(tree.Nodes[i]);
                        }
                        ModelViewer.Members.Concat(ModelViewer.SecondaryMembers).ToList().ForEach(k => k.IsChecked = e.Node.Checked);
                        break;
                    // A child of the index-0 root checks same-text children under every other
                    // root. For example, checking "X" there sets "X" under roots 1 and 2, and
                    // members are updated using each of those roots' text.
                    case 1:
                        for (int i = 1; i < tree.Nodes.Count; i++)
                        {
                            for (int j = 0; j < tree.Nodes[i].Nodes.Count; j++)
                            {
                                if (tree.Nodes[i].Nodes[j].Text != e.Node.Text)
                                { continue; }
                                tree.Nodes[i].Nodes[j].Checked = e.Node.Checked;
                                ModelViewer.SetChildrenChecked(tree.Nodes[i].Nodes[j]);
                                ModelViewer.UpdateParentCheck(tree.Nodes[i].Nodes[j]);
                                ModelViewer.ApplyCheckForNodeText(tree.Nodes[i].Text, tree.Nodes[i].Nodes[j].Text, e.Node.Checked, ModelViewer.Members, ModelViewer.SecondaryMembers);
                            }
                        }
                        break;
                }
            }
            else
            {
                // Nodes at level 2 or deeper match no case in either switch, so only their tree
                // check state changes.
                switch (e.Node.Level)
                {
                    case 0:
                        // Index 0 is skipped, so a level-0 node whose text matches the index-0
                        // root updates no members here. Any other matching root applies the check
                        // to each of its children.
                        for (int i = 1; i < tree.Nodes.Count; i++)
                        {
                            if (tree.Nodes[i].Text != e.Node.Text) { continue; }
                            for (int j = 0; j < tree.Nodes[i].Nodes.Count; j++)
                            {
                                ModelViewer.ApplyCheckForNodeText(tree.Nodes[i].Text, tree.Nodes[i].Nodes[j].Text, e.Node.Checked, ModelViewer.Members, ModelViewer.SecondaryMembers);
                            }
                        }
                        break;
                    // A child under an ordinary root updates only the members for that one parent
                    // and child text pair.
                    case 1:
                        var parentText = e.Node.Parent.Text;
                        var nodeText = e.Node.Text;
                        ModelViewer.ApplyCheckForNodeText(parentText, nodeText, e.Node.Checked, ModelViewer.Members, ModelViewer.SecondaryMembers);
                        break;
                }
            }
            // Both pictures repaint once after every member flag change.
            sirbimPicture.Refresh();
            acPicture.Refresh();
        }
        void OnHeaderLeaveCell(object sender, FarPoint.Win.Spread.LeaveCellEventArgs e)
        {
            // e.NewRow is the row being entered, so the summary follows the selection, not the row
            // just left.
            SpreadHelpers.ShowSectionDetail(e.NewRow, summarySheet, headerSheet);
            acPicture.Refresh();
            sirbimPicture.Refresh();
        }

        void OnDetailLeaveCell(object sender, FarPoint.Win.Spread.LeaveCellEventArgs e)
        {
            SpreadHelpers.ShowChangeDetail(e.NewRow, summarySheet, detailSheet);
            acPicture.Refresh();
            sirbimPicture.Refresh();
        }

        /// <summary>
        /// ApplyConfirmResults runs before DialogResult is set, because setting DialogResult closes
        /// a modal form. If the commit throws, the dialog stays open.
        /// </summary>
        void ClickButtonSaiYu(object sender, EventArgs e)
        {
            SpreadHelpers.ApplyConfirmResults(this);
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Closing a modal form this way returns Cancel, and ApplyConfirmResults is not called on
        /// this path.
        /// </summary>
        void ClickButtonModoru(object sender, EventArgs e) => Close();
        void OnDetailButtonClicked(object sender, FarPoint.Win.Spread.EditorNotifyEventArgs e)
        {
            // Columns 4–12 are the checkbox columns of detailSheet; row colouring runs only for
            // unlocked cells in that range.
            if (detailSheet.ActiveColumnIndex >= 4 && detailSheet.ActiveColumnIndex <= 12 && !detailSheet.ActiveCell.Locked)
            {
                SpreadHelpers.ColorChangeParamRows(summarySheet, detailSheet, detailSheet.ActiveRowIndex);
            }
        }

        void OnHeaderButtonClicked(object sender, FarPoint.Win.Spread.EditorNotifyEventArgs e)
        {
            // The header sheet uses the narrower range 4–6 for the same unlocked-cell check.
            if (headerSheet.ActiveColumnIndex >= 4 && headerSheet.ActiveColumnIndex <= 6 && !headerSheet.ActiveCell.Locked)
            {
                SpreadHelpers.ColorSectionParamRows(summarySheet, headerSheet, headerSheet.ActiveRowIndex);
            }
        }

        void OnHeaderCellClick(object sender, FarPoint.Win.Spread.CellClickEventArgs e) => SpreadHelpers.OnSectionHeaderClick(headerSheet, summarySheet, e);

        void OnDetailCellClick(object sender, FarPoint.Win.Spread.CellClickEventArgs e) => SpreadHelpers.OnChangeHeaderClick(detailSheet, summarySheet, e);

        protected override void Dispose(bool disposing)
        {
            // components is disposed only when disposing from code, not from a finalizer.
            if (disposing && components != null)
            { components.Dispose(); }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Nesting: outerSplit holds the two trees on the left and mainSplit on the right.
        /// mainSplit holds viewSplit and summarySpread. viewSplit stacks the toolbar and
        /// pictureSplit above the header and detail spreads, and pictureSplit puts SIRBIM left and
        /// AC right. Spread, button and Load events are also subscribed here.
        /// </summary>
        void InitializeComponent()
        {
            var icompo = new System.ComponentModel.ComponentResourceManager(typeof(FrmDiffConfirm));
            var defaultCellTypeFocusIndicatorRenderer = new FarPoint.Win.Spread.DefaultFocusIndicatorRenderer();
            var defaultCellTypeScrollBarRenderer = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            var defaultCellTypeScrollBarRenderer1 = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            var cellTypeCellType = new FarPoint.Win.Spread.CellType.TextCellType();
            var defaultCellTypeScrollBarRenderer2 = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            var defaultCellTypeScrollBarRenderer3 = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            System.Globalization.CultureInfo enUSCellType = new System.Globalization.CultureInfo("en-US", false);
            var cellTypeCellType1 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType2 = new FarPoint.Win.Spread.CellType.TextCellType();
            var checkBoxCellColumnCellType = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType1 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType2 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType3 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType4 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType5 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType6 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType7 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var checkBoxCellColumnCellType8 = new FarPoint.Win.Spread.CellType.CheckBoxCellType();
            var defaultCellTypeScrollBarRenderer4 = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            var defaultCellTypeScrollBarRenderer5 = new FarPoint.Win.Spread.DefaultScrollBarRenderer();
            var cellTypeCellType3 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType4 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType5 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType6 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType7 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType8 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType9 = new FarPoint.Win.Spread.CellType.TextCellType();
            var textCellType10 = new FarPoint.Win.Spread.CellType.TextCellType();
            var textCellType11 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType10 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType11 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType12 = new FarPoint.Win.Spread.CellType.TextCellType();
            var cellTypeCellType13 = new FarPoint.Win.Spread.CellType.TextCellType();
            TreeNode treeNode1 = new TreeNode(StringTable.Fragment196());
            TreeNode treeNode2 = new TreeNode(StringTable.Fragment197());
            TreeNode treeNode3 = new TreeNode(StringTable.Fragment198());
            TreeNode treeNode4 = new TreeNode(StringTable.Fragment199(), new TreeNode[] { treeNode2, treeNode3 });
            TreeNode treeNode5 = new TreeNode(StringTable.Fragment200());
            TreeNode treeNode6 = new TreeNode(StringTable.Fragment201());
            TreeNode treeNode7 = new TreeNode(StringTable.Fragment202());
            TreeNode treeNode8 = new TreeNode(StringTable.Fragment203());
            TreeNode treeNode9 = new TreeNode(StringTable.Fragment204());
            TreeNode treeNode10 = new TreeNode(StringTable.Fragment205(), new TreeNode[] { treeNode5, treeNode6, treeNode7, treeNode8, treeNode9 });
            TreeNode treeNode11 = new TreeNode(StringTable.Fragment206());
            TreeNode treeNode12 = new TreeNode(StringTable.BranchTextA());
            TreeNode treeNode13 = new TreeNode(StringTable.BranchTextB());
            TreeNode treeNode14 = new TreeNode(StringTable.LoadText_14582_6(), new TreeNode[] { treeNode12, treeNode13 });
            TreeNode treeNode15 = new TreeNode(StringTable.BranchTextA());
            TreeNode treeNode16 = new TreeNode(StringTable.BranchTextB());
            TreeNode treeNode17 = new TreeNode(StringTable.BranchTextC());
            TreeNode treeNode18 = new TreeNode(StringTable.LoadText_14552_6(), new TreeNode[] { treeNode15, treeNode16, treeNode17 });
            mainSplit = new SplitContainer();
            viewSplit = new SplitContainer();
            toolStrip = new System.Windows.Forms.ToolStrip();
            zoomButton = new System.Windows.Forms.ToolStripButton();
            mirrorButton = new System.Windows.Forms.ToolStripButton();
            pictureSplit = new SplitContainer();
            sirbimPicture = new PictureBox();
            acPicture = new PictureBox();
            headerSpread = new FarPoint.Win.Spread.FpSpread();
            headerSheet = new FarPoint.Win.Spread.SheetView();
            detailSpread = new FarPoint.Win.Spread.FpSpread();
            detailSheet = new FarPoint.Win.Spread.SheetView();
            summarySpread = new FarPoint.Win.Spread.FpSpread();
            summarySheet = new FarPoint.Win.Spread.SheetView();
            outerSplit = new SplitContainer();
            treeSplit = new SplitContainer();
            categoryLabel = new Label();
            categoryTree = new TreeView();
            checkLabel = new Label();
            checkTree = new DiffTreeView();
            menuStrip = new System.Windows.Forms.MenuStrip();
            drawingTabMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            hidePlacedMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            acceptButton = new System.Windows.Forms.Button();
            backButton = new System.Windows.Forms.Button();
            ((ISupportInitialize)(mainSplit)).BeginInit();
            mainSplit.Panel1.SuspendLayout();
            mainSplit.Panel2.SuspendLayout();
            mainSplit.SuspendLayout();
            ((ISupportInitialize)(viewSplit)).BeginInit();
            viewSplit.Panel1.SuspendLayout();
            viewSplit.Panel2.SuspendLayout();
            viewSplit.SuspendLayout();
            toolStrip.SuspendLayout();
            ((ISupportInitialize)(pictureSplit)).BeginInit();
            pictureSplit.Panel1.SuspendLayout();
            pictureSplit.Panel2.SuspendLayout();
            pictureSplit.SuspendLayout();
            ((ISupportInitialize)(sirbimPicture)).BeginInit();
            ((ISupportInitialize)(acPicture)).BeginInit();
            ((ISupportInitialize)(headerSpread)).BeginInit();
            ((ISupportInitialize)(headerSheet)).BeginInit();
            ((ISupportInitialize)(detailSpread)).BeginInit();
            ((ISupportInitialize)(detailSheet)).BeginInit();
            ((ISupportInitialize)(summarySpread)).BeginInit();
            ((ISupportInitialize)(summarySheet)).BeginInit();
            ((ISupportInitialize)(outerSplit)).BeginInit();
            outerSplit.Panel1.SuspendLayout();
            outerSplit.Panel2.SuspendLayout();
            outerSplit.SuspendLayout();
            ((ISupportInitialize)(treeSplit)).BeginInit();
            treeSplit.Panel1.SuspendLayout();
            treeSplit.Panel2.SuspendLayout();
            treeSplit.SuspendLayout();
            menuStrip.SuspendLayout();
            SuspendLayout();
            //; 
            // splitContainer1
            //; 
            mainSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            mainSplit.Dock = System.Windows.Forms.DockStyle.Fill;
            mainSplit.Location = new System.Drawing.Point(0, 0);
            mainSplit.Name = "splitContainer1";
            //; 
            // splitContainer1.Panel1
            //; 
            mainSplit.Panel1.Controls.Add(viewSplit);
            //; 
            // splitContainer1.Panel2
            //; 
            mainSplit.Panel2.Controls.Add(summarySpread);
            mainSplit.Size = new System.Drawing.Size(1649, 478);
            mainSplit.SplitterDistance = 1093;
            mainSplit.TabIndex = 2;
            //; 
            // splitContainer2
            //; 
            viewSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            viewSplit.Dock = System.Windows.Forms.DockStyle.Fill;
            viewSplit.Location = new System.Drawing.Point(0, 0);
            viewSplit.Name = "splitContainer2";
            viewSplit.Orientation = System.Windows.Forms.Orientation.Horizontal;
            //; 
            // splitContainer2.Panel1
            //; 
            viewSplit.Panel1.Controls.Add(toolStrip);
            viewSplit.Panel1.Controls.Add(pictureSplit);
            viewSplit.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            //; 
            // splitContainer2.Panel2
            //; 
            viewSplit.Panel2.Controls.Add(headerSpread);
            viewSplit.Panel2.Controls.Add(detailSpread);
            viewSplit.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            viewSplit.RightToLeft = System.Windows.Forms.RightToLeft.No;
            viewSplit.Size = new System.Drawing.Size(1093, 478);
            viewSplit.SplitterDistance = 262;
            viewSplit.TabIndex = 2;
            //; 
            // toolStrip
            //; 
            toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { zoomButton, mirrorButton });
            toolStrip.Location = new System.Drawing.Point(0, 0);
            toolStrip.Name = "toolStrip";
            toolStrip.Size = new System.Drawing.Size(1091, 25);
            toolStrip.TabIndex = 1;
            toolStrip.Text = "toolStrip";
            //; 
            // 図ズーム中
            //; 
            zoomButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            zoomButton.Image = (System.Drawing.Image)icompo.GetObject("図ズーム中.Image");
            zoomButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            zoomButton.Name = "図ズーム中";
            zoomButton.Size = new System.Drawing.Size(23, 22);
            zoomButton.Text = "図ズーム中";
            zoomButton.Click += OnZoomButtonClick;
            //; 
            // ミラー
            //; 
            mirrorButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            mirrorButton.Image = (System.Drawing.Image)icompo.GetObject("ミラー.Image");
            mirrorButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            mirrorButton.Name = "ミラー";
            mirrorButton.Size = new System.Drawing.Size(23, 22);
            mirrorButton.Text = "ミラー";
            mirrorButton.Click += OnMirrorButtonClick;
            //; 
            // splitContainer3
            //; 
            pictureSplit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            pictureSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            pictureSplit.Location = new System.Drawing.Point(0, 28);
            pictureSplit.Name = "splitContainer3";
            //; 
            // splitContainer3.Panel1
            //; 
            pictureSplit.Panel1.Controls.Add(sirbimPicture);
            //; 
            // splitContainer3.Panel2
            //; 
            pictureSplit.Panel2.Controls.Add(acPicture);
            pictureSplit.Size = new System.Drawing.Size(1131, 229);
            pictureSplit.SplitterDistance = 627;
            pictureSplit.TabIndex = 0;
            //; 
            // picBox1
            //; 
            sirbimPicture.BackColor = System.Drawing.Color.White;
            sirbimPicture.Dock = System.Windows.Forms.DockStyle.Fill;
            sirbimPicture.Location = new System.Drawing.Point(0, 0);
            sirbimPicture.Name = "picBox1";
            sirbimPicture.Size = new System.Drawing.Size(625, 227);
            sirbimPicture.TabIndex = 7;
            sirbimPicture.TabStop = false;
            //; 
            // picBox2
            //; 
            acPicture.BackColor = System.Drawing.Color.White;
            acPicture.Dock = System.Windows.Forms.DockStyle.Fill;
            acPicture.Location = new System.Drawing.Point(0, 0);
            acPicture.Name = "picBox2";
            acPicture.Size = new System.Drawing.Size(498, 227);
            acPicture.TabIndex = 7;
            acPicture.TabStop = false;
            //; 
            // PageShugaku
            //; 
            headerSpread.AccessibleDescription = "新旧図面, PageShugaku, Row 0, Column 0, ";
            headerSpread.FocusRenderer = defaultCellTypeFocusIndicatorRenderer;
            headerSpread.HorizontalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            headerSpread.HorizontalScrollBar.Name = "";
            headerSpread.HorizontalScrollBar.Renderer = defaultCellTypeScrollBarRenderer;
            headerSpread.Location = new System.Drawing.Point(3, 75);
            headerSpread.Name = "PageShugaku";
            headerSpread.Sheets.AddRange(new FarPoint.Win.Spread.SheetView[] { headerSheet });
            headerSpread.Size = new System.Drawing.Size(601, 66);
            headerSpread.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Classic;
            headerSpread.TabIndex = 5;
            headerSpread.VerticalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            headerSpread.VerticalScrollBar.Name = "";
            headerSpread.VerticalScrollBar.Renderer = defaultCellTypeScrollBarRenderer1;
            headerSpread.VisualStyles = FarPoint.Win.VisualStyles.Off;
            headerSpread.LeaveCell += OnHeaderLeaveCell;
            headerSpread.CellClick += OnHeaderCellClick;
            headerSpread.ButtonClicked += OnHeaderButtonClicked;
            //; 
            // SheetView1
            //; 
            headerSheet.Reset();
            headerSheet.SheetName = "Sheet1";
            headerSheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1;
            headerSheet.ColumnCount = 7;
            headerSheet.ColumnHeader.RowCount = 2;
            headerSheet.RowCount = 3;
            headerSheet.ColumnFooter.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.ColumnFooter.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.ColumnFooter.DefaultStyle.Parent = "FooterDefault";
            headerSheet.ColumnFooter.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.ColumnFooterSheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.ColumnFooterSheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.ColumnFooterSheetCornerStyle.Parent = "RowHeaderCorner";
            headerSheet.ColumnFooterSheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.ColumnHeader.Cells.Get(0, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 0).RowSpan = 2;
            headerSheet.ColumnHeader.Cells.Get(0, 0).Value = "番号";
            headerSheet.ColumnHeader.Cells.Get(0, 0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 1).RowSpan = 2;
            headerSheet.ColumnHeader.Cells.Get(0, 1).Value = "符号";
            headerSheet.ColumnHeader.Cells.Get(0, 1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 2).RowSpan = 2;
            headerSheet.ColumnHeader.Cells.Get(0, 2).Value = "新";
            headerSheet.ColumnHeader.Cells.Get(0, 2).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 3).ColumnSpan = 4;
            headerSheet.ColumnHeader.Cells.Get(0, 3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(0, 3).Value = "データ数";
            headerSheet.ColumnHeader.Cells.Get(0, 3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 3).Value = "織図";
            headerSheet.ColumnHeader.Cells.Get(1, 3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 4).Value = "新";
            headerSheet.ColumnHeader.Cells.Get(1, 4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Bottom;
            headerSheet.ColumnHeader.Cells.Get(1, 5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 5).Value = "旧";
            headerSheet.ColumnHeader.Cells.Get(1, 5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.ColumnHeader.Cells.Get(1, 6).Value = "差分";
            headerSheet.ColumnHeader.Cells.Get(1, 6).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.ColumnHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.ColumnHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.ColumnHeader.DefaultStyle.Parent = "FooterDefault";
            headerSheet.ColumnHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.Columns.Get(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(2).CellType = cellTypeCellType;
            headerSheet.Columns.Get(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(2).Locked = false;
            headerSheet.Columns.Get(2).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(3).Label = "織図";
            headerSheet.Columns.Get(3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(3).Width = 75F;
            headerSheet.Columns.Get(4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(4).Label = "新";
            headerSheet.Columns.Get(4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(4).Width = 89F;
            headerSheet.Columns.Get(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(5).Label = "旧";
            headerSheet.Columns.Get(5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(5).Width = 89F;
            headerSheet.Columns.Get(6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            headerSheet.Columns.Get(6).Label = "差分";
            headerSheet.Columns.Get(6).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            headerSheet.Columns.Get(6).Width = 89F;
            headerSheet.FilterBar.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.FilterBar.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.FilterBar.DefaultStyle.Parent = "FilterBarDefault";
            headerSheet.FilterBar.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.FilterBarHeaderStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.FilterBarHeaderStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.FilterBarHeaderStyle.Parent = "RowHeaderCorner";
            headerSheet.FilterBarHeaderStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.RowHeader.Columns.Default.Resizable = false;
            headerSheet.RowHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.RowHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.RowHeader.DefaultStyle.Parent = "RowHeaderCorner";
            headerSheet.RowHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.SheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            headerSheet.SheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            headerSheet.SheetCornerStyle.Parent = "RowHeaderCorner";
            headerSheet.SheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            headerSheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1;
            //; 
            // PageJiko
            //; 
            detailSpread.AccessibleDescription = "差分設定, PageJiko, Row 0, Column 0, ";
            detailSpread.FocusRenderer = defaultCellTypeFocusIndicatorRenderer;
            detailSpread.HorizontalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            detailSpread.HorizontalScrollBar.Name = "";
            detailSpread.HorizontalScrollBar.Renderer = defaultCellTypeScrollBarRenderer2;
            detailSpread.Location = new System.Drawing.Point(3, 3);
            detailSpread.Name = "PageJiko";
            detailSpread.Sheets.AddRange(new FarPoint.Win.Spread.SheetView[] { detailSheet });
            detailSpread.Size = new System.Drawing.Size(1059, 66);
            detailSpread.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Classic;
            detailSpread.TabIndex = 4;
            detailSpread.VerticalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            detailSpread.VerticalScrollBar.Name = "";
            detailSpread.VerticalScrollBar.Renderer = defaultCellTypeScrollBarRenderer3;
            detailSpread.VisualStyles = FarPoint.Win.VisualStyles.Off;
            detailSpread.LeaveCell += OnDetailLeaveCell;
            detailSpread.CellClick += OnDetailCellClick;
            detailSpread.ButtonClicked += OnDetailButtonClicked;
            //; 
            // SheetView2
            //; 
            detailSheet.Reset();
            detailSheet.SheetName = "Sheet1";
            detailSheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1;
            detailSheet.ColumnCount = 13;
            detailSheet.ColumnHeader.RowCount = 2;
            detailSheet.RowCount = 2;
            detailSheet.Cells.Get(0, 6).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(detailSheet.Cells.Get(0, 6).ParseFormatInfo)).NumberDecimalDigits = 0;
            detailSheet.Cells.Get(0, 6).ParseFormatString = "#,#0";
            detailSheet.Cells.Get(0, 6).Value = false;
            detailSheet.Cells.Get(1, 6).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(detailSheet.Cells.Get(1, 6).ParseFormatInfo)).NumberDecimalDigits = 0;
            detailSheet.Cells.Get(1, 6).ParseFormatString = "#,#0";
            detailSheet.Cells.Get(1, 6).Value = false;
            detailSheet.ColumnFooter.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.ColumnFooter.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.ColumnFooter.DefaultStyle.Parent = "FooterDefault";
            detailSheet.ColumnFooter.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.ColumnFooterSheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.ColumnFooterSheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.ColumnFooterSheetCornerStyle.Parent = "RowHeaderCorner";
            detailSheet.ColumnFooterSheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.ColumnHeader.Cells.Get(0, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 0).RowSpan = 2;
            detailSheet.ColumnHeader.Cells.Get(0, 0).Value = "番号";
            detailSheet.ColumnHeader.Cells.Get(0, 0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 1).RowSpan = 2;
            detailSheet.ColumnHeader.Cells.Get(0, 1).Value = "階";
            detailSheet.ColumnHeader.Cells.Get(0, 1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 2).RowSpan = 2;
            detailSheet.ColumnHeader.Cells.Get(0, 2).Value = "通り";
            detailSheet.ColumnHeader.Cells.Get(0, 2).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 3).RowSpan = 2;
            detailSheet.ColumnHeader.Cells.Get(0, 3).Value = "織図";
            detailSheet.ColumnHeader.Cells.Get(0, 3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 4).ColumnSpan = 9;
            detailSheet.ColumnHeader.Cells.Get(0, 4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 4).Value = "データ数";
            detailSheet.ColumnHeader.Cells.Get(0, 4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(0, 6).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 4).Value = "新";
            detailSheet.ColumnHeader.Cells.Get(1, 4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 5).Value = "符号";
            detailSheet.ColumnHeader.Cells.Get(1, 5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 6).Value = "差分";
            detailSheet.ColumnHeader.Cells.Get(1, 6).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 7).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 7).Value = "数量";
            detailSheet.ColumnHeader.Cells.Get(1, 7).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 8).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 8).Value = "概要";
            detailSheet.ColumnHeader.Cells.Get(1, 8).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 9).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 9).Value = "材料";
            detailSheet.ColumnHeader.Cells.Get(1, 9).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 10).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 10).Value = "単価";
            detailSheet.ColumnHeader.Cells.Get(1, 10).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 11).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 11).Value = "金額";
            detailSheet.ColumnHeader.Cells.Get(1, 11).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 12).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.ColumnHeader.Cells.Get(1, 12).Value = "合計";
            detailSheet.ColumnHeader.Cells.Get(1, 12).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.ColumnHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.ColumnHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.ColumnHeader.DefaultStyle.Parent = "FooterDefault";
            detailSheet.ColumnHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.Columns.Get(0).Width = 56F;
            detailSheet.Columns.Get(1).CellType = cellTypeCellType1;
            detailSheet.Columns.Get(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(1).Locked = false;
            detailSheet.Columns.Get(1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(1).Width = 113F;
            detailSheet.Columns.Get(2).Width = 113F;
            detailSheet.Columns.Get(3).CellType = cellTypeCellType2;
            detailSheet.Columns.Get(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(3).Locked = false;
            detailSheet.Columns.Get(3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(3).Width = 73F;
            detailSheet.Columns.Get(4).CellType = checkBoxCellColumnCellType;
            detailSheet.Columns.Get(4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(4).Label = "新";
            detailSheet.Columns.Get(4).Locked = false;
            detailSheet.Columns.Get(4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(5).CellType = checkBoxCellColumnCellType1;
            detailSheet.Columns.Get(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(5).Label = "符号";
            detailSheet.Columns.Get(5).Locked = false;
            detailSheet.Columns.Get(5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(5).Width = 83F;
            detailSheet.Columns.Get(6).CellType = checkBoxCellColumnCellType2;
            detailSheet.Columns.Get(6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(6).Label = "差分";
            detailSheet.Columns.Get(6).Locked = false;
            detailSheet.Columns.Get(6).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(6).Width = 68F;
            detailSheet.Columns.Get(7).CellType = checkBoxCellColumnCellType3;
            detailSheet.Columns.Get(7).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(7).Label = "数量";
            detailSheet.Columns.Get(7).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(8).CellType = checkBoxCellColumnCellType4;
            detailSheet.Columns.Get(8).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(8).Label = "概要";
            detailSheet.Columns.Get(8).Width = 111F;
            detailSheet.Columns.Get(9).CellType = checkBoxCellColumnCellType5;
            detailSheet.Columns.Get(9).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(9).Label = "材料";
            detailSheet.Columns.Get(9).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(9).Width = 82F;
            detailSheet.Columns.Get(10).CellType = checkBoxCellColumnCellType6;
            detailSheet.Columns.Get(10).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(10).Label = "単価";
            detailSheet.Columns.Get(10).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            detailSheet.Columns.Get(11).CellType = checkBoxCellColumnCellType7;
            detailSheet.Columns.Get(11).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(11).Label = "金額";
            detailSheet.Columns.Get(12).CellType = checkBoxCellColumnCellType8;
            detailSheet.Columns.Get(12).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            detailSheet.Columns.Get(12).Label = "合計";
            detailSheet.FilterBar.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.FilterBar.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.FilterBar.DefaultStyle.Parent = "FilterBarDefault";
            detailSheet.FilterBar.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.FilterBarHeaderStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.FilterBarHeaderStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.FilterBarHeaderStyle.Parent = "RowHeaderCorner";
            detailSheet.FilterBarHeaderStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.RowHeader.Columns.Default.Resizable = false;
            detailSheet.RowHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.RowHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.RowHeader.DefaultStyle.Parent = "RowHeaderCorner";
            detailSheet.RowHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.SheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            detailSheet.SheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            detailSheet.SheetCornerStyle.Parent = "RowHeaderCorner";
            detailSheet.SheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            detailSheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1;
            //; 
            // fpSpread2
            //; 
            summarySpread.AccessibleDescription = "図面情報, fpSpread2, Row 0, Column 0, ";
            summarySpread.FocusRenderer = defaultCellTypeFocusIndicatorRenderer;
            summarySpread.HorizontalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            summarySpread.HorizontalScrollBar.Name = "";
            summarySpread.HorizontalScrollBar.Renderer = defaultCellTypeScrollBarRenderer4;
            summarySpread.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded;
            summarySpread.Location = new System.Drawing.Point(3, 4);
            summarySpread.Name = "fpSpread2";
            summarySpread.Sheets.AddRange(new FarPoint.Win.Spread.SheetView[] { summarySheet });
            summarySpread.Size = new System.Drawing.Size(516, 452);
            summarySpread.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Classic;
            summarySpread.TabIndex = 4;
            summarySpread.TabStrip.ButtonPolicy = FarPoint.Win.Spread.TabStripButtonPolicy.Never;
            summarySpread.TabStripPlacement = FarPoint.Win.Spread.TabStripPlacement.Top;
            summarySpread.VerticalScrollBar.Buttons = new FarPoint.Win.Spread.FpScrollBarButtonCollection("Normal");
            summarySpread.VerticalScrollBar.Name = "";
            summarySpread.VerticalScrollBar.Renderer = defaultCellTypeScrollBarRenderer5;
            summarySpread.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded;
            summarySpread.VisualStyles = FarPoint.Win.VisualStyles.Off;
            //; 
            // SheetView3
            //; 
            summarySheet.Reset();
            summarySheet.SheetName = "Sheet1";
            summarySheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1;
            summarySheet.ColumnCount = 3;
            summarySheet.RowCount = 40;
            summarySheet.Cells.Get(0, 0).BackColor = System.Drawing.SystemColors.GradientActiveCaption;
            summarySheet.Cells.Get(0, 0).ColumnSpan = 3;
            summarySheet.Cells.Get(0, 0).Font = new System.Drawing.Font("ＭＳ ゴシック", 9F, System.Drawing.FontStyle.Bold);
            summarySheet.Cells.Get(0, 0).Value = "図面情報";
            summarySheet.Cells.Get(1, 0).Value = "着色色";
            summarySheet.Cells.Get(1, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.Cells.Get(1, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(1, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(1, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(2, 0).Value = "未定義色";
            summarySheet.Cells.Get(2, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.Cells.Get(2, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(2, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(2, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(3, 0).Value = "";
            summarySheet.Cells.Get(4, 0).BackColor = System.Drawing.SystemColors.GradientActiveCaption;
            summarySheet.Cells.Get(4, 0).ColumnSpan = 3;
            summarySheet.Cells.Get(4, 0).Font = new System.Drawing.Font("ＭＳ ゴシック", 9F, System.Drawing.FontStyle.Bold);
            summarySheet.Cells.Get(4, 0).Value = "画像情報";
            summarySheet.Cells.Get(4, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(4, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(4, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(4, 1).Value = 12345;
            summarySheet.Cells.Get(5, 0).Value = "画面サイズ";
            summarySheet.Cells.Get(5, 1).CellType = cellTypeCellType3;
            summarySheet.Cells.Get(5, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(5, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(5, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(5, 1).Value = "N/A";
            summarySheet.Cells.Get(6, 0).Value = "画像サイズ";
            summarySheet.Cells.Get(6, 1).CellType = cellTypeCellType4;
            summarySheet.Cells.Get(6, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(6, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(6, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(6, 1).Value = "N/A";
            summarySheet.Cells.Get(7, 0).Value = "描画中点\r\r始め回数";
            summarySheet.Cells.Get(7, 1).CellType = cellTypeCellType5;
            summarySheet.Cells.Get(7, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.Cells.Get(7, 1).Value = "N/A";
            summarySheet.Cells.Get(8, 0).Value = "終り方回数";
            summarySheet.Cells.Get(8, 1).CellType = cellTypeCellType6;
            summarySheet.Cells.Get(8, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.Cells.Get(8, 1).Value = "N/A";
            summarySheet.Cells.Get(9, 0).Value = "Ｘ方向拡大率";
            summarySheet.Cells.Get(9, 1).CellType = cellTypeCellType7;
            summarySheet.Cells.Get(9, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(9, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(9, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(9, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(9, 1).Value = "N/A";
            summarySheet.Cells.Get(10, 0).Value = "Ｙ方向拡大率";
            summarySheet.Cells.Get(10, 1).CellType = cellTypeCellType8;
            summarySheet.Cells.Get(10, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(10, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(10, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(10, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(10, 1).Value = "-";
            summarySheet.Cells.Get(11, 0).Value = "Ｚ方向拡大率";
            summarySheet.Cells.Get(11, 1).CellType = cellTypeCellType9;
            summarySheet.Cells.Get(11, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(11, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(11, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(11, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(11, 1).Value = "-";
            summarySheet.Cells.Get(12, 0).Value = "Ｘ方向移動量";
            summarySheet.Cells.Get(12, 1).CellType = textCellType10;
            summarySheet.Cells.Get(12, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(12, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(12, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(12, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(12, 1).Value = "-";
            summarySheet.Cells.Get(13, 0).Value = "Ｙ方向移動量";
            summarySheet.Cells.Get(13, 1).CellType = textCellType11;
            summarySheet.Cells.Get(13, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(13, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(13, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(13, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(13, 1).Value = "-";
            summarySheet.Cells.Get(14, 0).Value = "Ｚ方向移動量";
            summarySheet.Cells.Get(14, 1).CellType = cellTypeCellType10;
            summarySheet.Cells.Get(14, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(14, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(14, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(14, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(14, 1).Value = "-";
            summarySheet.Cells.Get(15, 0).Value = "回転角(rad.)";
            summarySheet.Cells.Get(15, 1).CellType = cellTypeCellType11;
            summarySheet.Cells.Get(15, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(15, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(15, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(15, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(15, 1).Value = "-";
            summarySheet.Cells.Get(16, 0).Value = "回転角(度)";
            summarySheet.Cells.Get(16, 1).CellType = cellTypeCellType12;
            summarySheet.Cells.Get(16, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right;
            summarySheet.Cells.Get(16, 1).ParseFormatInfo = (System.Globalization.NumberFormatInfo)enUSCellType.NumberFormat.Clone();
            ((System.Globalization.NumberFormatInfo)(summarySheet.Cells.Get(16, 1).ParseFormatInfo)).NumberDecimalDigits = 0;
            summarySheet.Cells.Get(16, 1).ParseFormatString = "#,#0";
            summarySheet.Cells.Get(16, 1).Value = "-";
            summarySheet.ColumnFooter.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.ColumnFooter.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.ColumnFooter.DefaultStyle.Parent = "FooterDefault";
            summarySheet.ColumnFooter.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.ColumnFooterSheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.ColumnFooterSheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.ColumnFooterSheetCornerStyle.Parent = "RowHeaderCorner";
            summarySheet.ColumnFooterSheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.ColumnHeader.Cells.Get(0, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.ColumnHeader.Cells.Get(0, 0).Value = "レイヤー名";
            summarySheet.ColumnHeader.Cells.Get(0, 0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            summarySheet.ColumnHeader.Cells.Get(0, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.ColumnHeader.Cells.Get(0, 1).Value = "レイヤー内部名";
            summarySheet.ColumnHeader.Cells.Get(0, 1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            summarySheet.ColumnHeader.Cells.Get(0, 2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.ColumnHeader.Cells.Get(0, 2).Value = "配置番号";
            summarySheet.ColumnHeader.Cells.Get(0, 2).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            summarySheet.ColumnHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.ColumnHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.ColumnHeader.DefaultStyle.Parent = "FooterDefault";
            summarySheet.ColumnHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.Columns.Get(0).BackColor = System.Drawing.SystemColors.GradientInactiveCaption;
            summarySheet.Columns.Get(0).CellType = cellTypeCellType13;
            summarySheet.Columns.Get(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center;
            summarySheet.Columns.Get(0).Label = "レイヤー名";
            summarySheet.Columns.Get(0).Locked = false;
            summarySheet.Columns.Get(0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            summarySheet.Columns.Get(0).Width = 190F;
            summarySheet.Columns.Get(1).Label = "レイヤー内部名";
            summarySheet.Columns.Get(1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center;
            summarySheet.Columns.Get(1).Width = 150F;
            summarySheet.Columns.Get(2).Label = "配置番号";
            summarySheet.Columns.Get(2).Width = 150F;
            summarySheet.FilterBar.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.FilterBar.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.FilterBar.DefaultStyle.Parent = "FilterBarDefault";
            summarySheet.FilterBar.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.FilterBarHeaderStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.FilterBarHeaderStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.FilterBarHeaderStyle.Parent = "RowHeaderCorner";
            summarySheet.FilterBarHeaderStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.RowHeader.Columns.Default.Resizable = false;
            summarySheet.RowHeader.DefaultStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.RowHeader.DefaultStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.RowHeader.DefaultStyle.Parent = "RowHeaderCorner";
            summarySheet.RowHeader.DefaultStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.RowHeader.Visible = false;
            summarySheet.SheetCornerStyle.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General;
            summarySheet.SheetCornerStyle.NoteIndicatorColor = System.Drawing.Color.Red;
            summarySheet.SheetCornerStyle.Parent = "RowHeaderCorner";
            summarySheet.SheetCornerStyle.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.General;
            summarySheet.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1;
            //; 
            // splitContainer4
            //; 
            outerSplit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            outerSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            outerSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            outerSplit.Location = new System.Drawing.Point(0, 37);
            outerSplit.Name = "splitContainer4";
            //; 
            // splitContainer4.Panel1
            //; 
            outerSplit.Panel1.Controls.Add(treeSplit);
            //; 
            // splitContainer4.Panel2
            //; 
            outerSplit.Panel2.Controls.Add(mainSplit);
            outerSplit.Size = new System.Drawing.Size(1793, 478);
            outerSplit.SplitterDistance = 140;
            outerSplit.TabIndex = 3;
            //; 
            // splitContainer3
            //; 
            treeSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            treeSplit.Dock = System.Windows.Forms.DockStyle.Fill;
            treeSplit.Location = new System.Drawing.Point(0, 0);
            treeSplit.Name = "splitContainer3";
            treeSplit.Orientation = System.Windows.Forms.Orientation.Horizontal;
            //; 
            // splitContainer3.Panel1
            //; 
            treeSplit.Panel1.Controls.Add(categoryLabel);
            treeSplit.Panel1.Controls.Add(categoryTree);
            //; 
            // splitContainer3.Panel2
            //; 
            treeSplit.Panel2.Controls.Add(checkLabel);
            treeSplit.Panel2.Controls.Add(checkTree);
            treeSplit.Size = new System.Drawing.Size(140, 478);
            treeSplit.SplitterDistance = 201;
            treeSplit.TabIndex = 4;
            //; 
            // TrWzTab
            //; 
            categoryLabel.AutoSize = true;
            categoryLabel.Location = new System.Drawing.Point(3, 4);
            categoryLabel.Name = "TrWzTab";
            categoryLabel.Size = new System.Drawing.Size(108, 12);
            categoryLabel.TabIndex = 2;
            categoryLabel.Text = "図面グループ";
            //; 
            // treeView1
            //; 
            categoryTree.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            categoryTree.Location = new System.Drawing.Point(0, 24);
            categoryTree.Name = "treeView1";
            treeNode1.Name = StringTable.Fragment271();
            treeNode1.Text = StringTable.Fragment196();
            treeNode2.Name = StringTable.Fragment272();
            treeNode2.Text = StringTable.Fragment197();
            treeNode3.Name = StringTable.Fragment273();
            treeNode3.Text = StringTable.Fragment198();
            treeNode4.Name = StringTable.Fragment274();
            treeNode4.Text = StringTable.Fragment199();
            treeNode5.Name = StringTable.Fragment275();
            treeNode5.Text = StringTable.Fragment200();
            treeNode6.Name = StringTable.Fragment276();
            treeNode6.Text = StringTable.Fragment201();
            treeNode7.Name = StringTable.Fragment277();
            treeNode7.Text = StringTable.Fragment202();
            treeNode8.Name = StringTable.Fragment278();
            treeNode8.Text = StringTable.Fragment203();
            treeNode9.Name = StringTable.Fragment279();
            treeNode9.Text = StringTable.Fragment204();
            treeNode10.Name = StringTable.Fragment280();
            treeNode10.Text = StringTable.Fragment205();
            categoryTree.Nodes.AddRange(new TreeNode[] { treeNode1, treeNode4, treeNode10 });
            categoryTree.Size = new System.Drawing.Size(136, 175);
            categoryTree.TabIndex = 1;
            //; 
            // TwWzTab
            //; 
            checkLabel.AutoSize = true;
            checkLabel.Location = new System.Drawing.Point(3, 4);
            checkLabel.Name = "TwWzTab";
            checkLabel.Size = new System.Drawing.Size(77, 12);
            checkLabel.TabIndex = 3;
            checkLabel.Text = "図面タブ順序";
            //; 
            // treeView2
            //; 
            checkTree.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            checkTree.CheckBoxes = true;
            checkTree.Location = new System.Drawing.Point(0, 24);
            checkTree.Name = "treeView2";
            treeNode11.Name = StringTable.Fragment271();
            treeNode11.Text = StringTable.Fragment206();
            treeNode12.Name = StringTable.Fragment272();
            treeNode12.Text = StringTable.BranchTextA();
            treeNode13.Name = StringTable.Fragment273();
            treeNode13.Text = StringTable.BranchTextB();
            treeNode14.Name = StringTable.LoadText_14582_6();
            treeNode14.Text = StringTable.LoadText_14582_6();
            treeNode15.Name = StringTable.Fragment275();
            treeNode15.Text = StringTable.BranchTextA();
            treeNode16.Name = StringTable.Fragment276();
            treeNode16.Text = StringTable.BranchTextB();
            treeNode17.Name = StringTable.Fragment277();
            treeNode17.Text = StringTable.BranchTextC();
            treeNode18.Name = StringTable.LoadText_14552_6();
            treeNode18.Text = StringTable.LoadText_14552_6();
            checkTree.Nodes.AddRange(new TreeNode[] { treeNode11, treeNode14, treeNode18 });
            checkTree.Size = new System.Drawing.Size(135, 248);
            checkTree.TabIndex = 2;
            //; 
            // menuStrip
            //; 
            menuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { drawingTabMenuItem });
            menuStrip.Location = new System.Drawing.Point(0, 0);
            menuStrip.Name = "menuStrip";
            menuStrip.Size = new System.Drawing.Size(1803, 24);
            menuStrip.TabIndex = 5;
            menuStrip.Text = "menuStrip";
            //; 
            // 図面TabToolStripMenuItem
            //; 
            drawingTabMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { hidePlacedMenuItem });
            drawingTabMenuItem.Name = "図面TabToolStripMenuItem";
            drawingTabMenuItem.Size = new System.Drawing.Size(53, 20);
            drawingTabMenuItem.Text = "図面Tab";
            drawingTabMenuItem.Visible = false;
            //; 
            // 配置済表示
            //; 
            hidePlacedMenuItem.Name = "配置済表示";
            hidePlacedMenuItem.Size = new System.Drawing.Size(178, 22);
            hidePlacedMenuItem.Text = "配置済図面を非表示";
            //; 
            // 採用
            //; 
            acceptButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            acceptButton.Location = new System.Drawing.Point(1637, 521);
            acceptButton.Name = "採用";
            acceptButton.Size = new System.Drawing.Size(75, 23);
            acceptButton.TabIndex = 6;
            acceptButton.Text = "採用";
            acceptButton.UseVisualStyleBackColor = true;
            acceptButton.Click += ClickButtonSaiYu;
            //; 
            // 戻る
            //; 
            backButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            backButton.Location = new System.Drawing.Point(1718, 521);
            backButton.Name = "戻る";
            backButton.Size = new System.Drawing.Size(75, 23);
            backButton.TabIndex = 7;
            backButton.Text = "戻る";
            backButton.UseVisualStyleBackColor = true;
            backButton.Click += ClickButtonModoru;
            //; 
            // FormDiffConfirm
            //; 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(1803, 546);
            Controls.Add(backButton);
            Controls.Add(acceptButton);
            Controls.Add(outerSplit);
            Controls.Add(menuStrip);
            Icon = (System.Drawing.Icon)icompo.GetObject("$this.Icon");
            MainMenuStrip = menuStrip;
            MinimizeBox = false;
            Name = "FormDiffConfirm";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "differenceCheck";
            Load += OnFormLoad;
            mainSplit.Panel1.ResumeLayout(false);
            mainSplit.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(mainSplit)).EndInit();
            mainSplit.ResumeLayout(false);
            viewSplit.Panel1.ResumeLayout(false);
            viewSplit.Panel1.PerformLayout();
            viewSplit.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(viewSplit)).EndInit();
            viewSplit.ResumeLayout(false);
            toolStrip.ResumeLayout(false);
            toolStrip.PerformLayout();
            pictureSplit.Panel1.ResumeLayout(false);
            pictureSplit.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(pictureSplit)).EndInit();
            pictureSplit.ResumeLayout(false);
            ((ISupportInitialize)(sirbimPicture)).EndInit();
            ((ISupportInitialize)(acPicture)).EndInit();
            ((ISupportInitialize)(headerSpread)).EndInit();
            ((ISupportInitialize)(headerSheet)).EndInit();
            ((ISupportInitialize)(detailSpread)).EndInit();
            ((ISupportInitialize)(detailSheet)).EndInit();
            ((ISupportInitialize)(summarySpread)).EndInit();
            ((ISupportInitialize)(summarySheet)).EndInit();
            outerSplit.Panel1.ResumeLayout(false);
            outerSplit.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(outerSplit)).EndInit();
            outerSplit.ResumeLayout(false);
            treeSplit.Panel1.ResumeLayout(false);
            treeSplit.Panel1.PerformLayout();
            treeSplit.Panel2.ResumeLayout(false);
            treeSplit.Panel2.PerformLayout();
            ((ISupportInitialize)(treeSplit)).EndInit();
            treeSplit.ResumeLayout(false);
            menuStrip.ResumeLayout(false);
            menuStrip.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Tree view that stops left double-click messages before TreeView's own handling.
        /// </summary>
        internal class DiffTreeView : TreeView
        {
            protected override void WndProc(ref Message m)
            {
                // 0x203 is the Win32 left-button double-click message; it is answered with a zero
                // result and never reaches the base TreeView.
                if (m.Msg is 0x203)
                {
                    //; 消去　ダブルクリック
                    m.Result = IntPtr.Zero;
                }
                else
                {
                    // Every other message gets the normal TreeView handling.
                    base.WndProc(ref m);
                }
            }
        }
    }
}
