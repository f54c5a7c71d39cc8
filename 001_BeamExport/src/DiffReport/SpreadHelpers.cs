/*
 * Static helpers for a form that confirms differences between two models. They configure FarPoint
 * Spread grids, fill list sheets from the shared DiffRecords.BuzaiRecords and ChangeRecords lists,
 * and rebuild a parameter grid for one chosen record. They also shade that grid from the list
 * checkboxes and copy the ticks back into the records. ShowSectionDetail and ShowChangeDetail take
 * a list row, call FillParamRows, then the matching Color…ParamRows method. Header clicks toggle a
 * whole checkbox column and reshade the grid. Sheet row indices are used directly as indices into
 * the DiffRecords lists, so the lists must not change between filling a sheet and reading it back.
 * Other helpers pair storey levels between two models, compare points and polygons in 3D, and
 * write delimited text fields in which int.MinValue or double.MinValue stands for a blank.
 */
using BeamExport;
using DiffCommon;
using FarPoint.Win;
using FarPoint.Win.Spread;
using FarPoint.Win.Spread.CellType;
using FarPoint.Win.Spread.Model;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace DiffReport
{
    internal class SpreadHelpers
    {
        internal static Color ControlBackColor = SystemColors.Control;
        //白色
        internal static Color WindowBackColor = SystemColors.Window;
        //灰色
        internal static Color LightControlColor = SystemColors.ControlLight;
        /// <summary>
        /// Column 1 of the parameter grid is reset to this colour for records that are neither
        /// added nor deleted, so text left coloured by an earlier record does not carry over.
        /// </summary>
        internal static Color BlackColor = Color.Black;

        /// <summary>
        /// Wraps a CheckBox drawn as a toggle button so it can sit on a ToolStrip. The initial
        /// state comes from 初期Check.
        /// </summary>
        internal static ToolStripControlHost CreateCheckButtonHost(string 文字列, bool 初期Check,
            string tooltip = "")
        {
            ToolStripControlHost result = new ToolStripControlHost(
                new CheckBox
                {
                    Text = 文字列,
                    Appearance = System.Windows.Forms.Appearance.Button,
                    Checked = 初期Check
                });
            // Only an exact empty string falls back to the button text. A null tooltip is not
            // equal to "" and is assigned as null.
            result.ToolTipText = tooltip != "" ? tooltip : 文字列;
            return result;
        }

        /// <summary>
        /// Same as CreateCheckButtonHost but with a RadioButton. IsHeaderViewSelected reads a
        /// RadioButton's Checked state from a host like this.
        /// </summary>
        internal static ToolStripControlHost CreateRadioButtonHost(string 文字列, bool 初期Check,
            string tooltip = "")
        {
            var result = new ToolStripControlHost(
                new RadioButton
                {
                    Text = 文字列,
                    Appearance = System.Windows.Forms.Appearance.Button,
                    Checked = 初期Check
                });
            result.ToolTipText = tooltip != "" ? tooltip : 文字列;
            return result;
        }


        /// <summary>
        /// FpSpreadに共通設定の適用
        /// </summary>
        /// <param name="fp"></param>
        /// <param name="BanSortSpread"></param>
        /// <param name="SetAutoFilter"></param>
        internal static void ApplyCommonSettings(FpSpread fp, bool BanSortSpread = true, bool SetAutoFilter = true)
        {
            //スプレッドのメインメニューで列を右クリックしたときの「列の分割」を無効
            fp.ColumnSplitBoxPolicy = SplitBoxPolicy.Never;
            // Together with the column split box setting above, this stops users from splitting
            // the grid into panes.
            fp.RowSplitBoxPolicy = SplitBoxPolicy.Never;
            fp.HorizontalScrollBarPolicy = ScrollBarPolicy.AsNeeded;
            fp.VerticalScrollBarPolicy = ScrollBarPolicy.AsNeeded;

            fp.AllowUndo = false;
            //ユーザーのタッチジェスチャーのズーム機能を無効
            fp.AllowUserToTouchZoom = false;
            //ユーザーズームの使用を不可に
            fp.AllowUserZoom = false;
            //セル編集モードで選択中の文字列が入力された文字列で置き換えされる
            fp.EditModeReplace = true;
            //クリップボードの設定（ヘッダなし）
            fp.ClipboardOptions = ClipboardOptions.NoHeaders;
            // Per-sheet settings touch only the sheets and columns that exist at the time of the
            // call, so columns added later do not get the centred alignment or the auto filter.
            for (var n = 0; n < fp.Sheets.Count; n++)
            {
                // The flag name speaks of sorting, but here it only limits selection to a single
                // range.
                if (BanSortSpread)
                {
                    //選択範囲オプション
                    fp.Sheets[n].SelectionPolicy = SelectionPolicy.Single;
                }

                //行の大きさを変えさせない
                fp.Sheets[n].Rows.Default.Resizable = false;
                //マルチラインを含むヘッダ
                var mlctHeader = new TextCellType { WordWrap = true, Multiline = true };
                fp.Sheets[n].ColumnHeader.DefaultStyle.CellType = mlctHeader;
                fp.Sheets[n].RowHeader.DefaultStyle.CellType = mlctHeader;
                // Each column gets vertical centring one by one, because the multiline header cell
                // type above only covers the headers.
                for (var i = 0; i < fp.Sheets[n].ColumnCount; i++)
                {
                    fp.Sheets[n].Columns[i].VerticalAlignment = CellVerticalAlignment.Center;
                }
            }

            //コンボボックスを編集後に値確定する
            fp.ComboCloseUp += Fp_ComboCloseUp;
            // Each call subscribes these handlers again. A second call on the same control makes
            // every handler run twice per event.
            fp.SubEditorOpening += Fp_SubEditorOpening;
            fp.ColumnWidthChanged += Fp_ColumnWidthChanged;

            // Cell buttons, such as combo drop arrows, are drawn only for the active cell and not
            // across the whole sheet.
            fp.ButtonDrawMode = ButtonDrawModes.CurrentCell;

            if (SetAutoFilter)
            {
                SetAutoFilterRow(fp);
            }
        }

        /// <summary>
        /// Cancels every sub-editor the cell types would open, so values are typed or picked
        /// directly in the cell.
        /// </summary>
        static void Fp_SubEditorOpening(object sender, SubEditorOpeningEventArgs e)
        {
            e.Cancel = true;
        }

        /// <summary>
        /// コンボボックスを編集後に値確定する
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        static void Fp_ComboCloseUp(object sender, EditorNotifyEventArgs e)
        {
            // Ends editing as soon as the combo list closes, so the picked item is committed
            // straight away and not only when focus leaves the cell.
            FpSpread fp = sender as FpSpread;
            if (fp == null) { return; }
            fp.StopCellEditing();
        }

        /// <summary>
        /// EnterCell時自動で編集モードにする
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        static void Fp_EnterCell(object sender, EnterCellEventArgs e)
        {
            // Unlocked cells go straight into edit mode. Locked cells, which SetCellLock also
            // paints grey, stay read-only.
            FpSpread fp = sender as FpSpread;
            if (fp == null) { return; }
            if (fp.ActiveSheet.ActiveCell.Locked == false)
            {
                fp.EditMode = true;
            }
        }

        /// <summary>
        /// Keeps every resized column at least 10 wide so a drag cannot shrink it out of sight.
        /// Only the active sheet is checked.
        /// </summary>
        static void Fp_ColumnWidthChanged(object sender, FarPoint.Win.Spread.ColumnWidthChangedEventArgs e)
        {
            SheetView sv = ((FpSpread)sender).ActiveSheet;
            foreach (ColumnWidthChangeExtents c in e.ColumnList)
            {
                for (int i = c.FirstColumn; i <= c.LastColumn; i++)
                {
                    // Example: a column dragged to 3 is set back to 10. A width of exactly 10 is
                    // rewritten with the same value.
                    if (sv.Columns[i].Width <= 10)
                    {
                        sv.Columns[i].Width = 10;
                    }
                }
            }
        }

        static void SetInputMaps(FpSpread fp)
        {
            //クリップボードから値のみ貼り付ける
            fp.GetInputMap(InputMapMode.WhenFocused).Put(new Keystroke(Keys.V, Keys.Control), SpreadActions.ClipboardPasteValues);
            //Enterキーで下移動　編集モード
            fp.GetInputMap(InputMapMode.WhenAncestorOfFocused).Put(new Keystroke(Keys.Return, Keys.None), SpreadActions.MoveToNextRowWrap);
            //Enterキーで下移動　通常モード
            fp.GetInputMap(InputMapMode.WhenFocused).Put(new Keystroke(Keys.Return, Keys.None), SpreadActions.MoveToNextRowWrap);
            //クリップボードから文字列を貼り付ける
            fp.GetInputMap(InputMapMode.WhenFocused).Put(new Keystroke(Keys.X, Keys.Control), SpreadActions.ClipboardPasteValues);
        }

        /// <summary>
        /// オートフィルターを作る
        /// </summary>
        /// <param name="fp"></param>
        static void SetAutoFilterRow(FpSpread fp)
        {
            // Turns on the enhanced filter and sort menu on every sheet and column. Rows that this
            // filter hides are skipped by ToggleColumnChecks.
            for (var n = 0; n < fp.Sheets.Count; n++)
            {
                fp.Sheets[n].AutoFilterMode = AutoFilterMode.EnhancedContextMenu;
                //'「より大きい」「より小きい」などのコンテンツメニュー
                fp.Sheets[n].AutoSortEnhancedContextMenu = true;

                for (var i = 0; i < fp.Sheets[n].ColumnCount; i++)
                {
                    fp.Sheets[n].Columns[i].AllowAutoFilter = true;
                    fp.Sheets[n].Columns[i].AllowAutoSort = true;
                }
            }
        }

        internal static void SetNumberColumn(SheetView sv, int 列INDEX, int 小数点以下桁数,
        bool 最小値無限大 = false,
        double 最小値 = double.MinValue,
        bool fixedPoint = true, int 行INDEX = -1)
        {
            // Derives the allowed range from a format string. When 0 < decimals < length, a
            // decimal point is inserted before the last 小数点以下桁数 characters. For example, two
            // decimals in a five-character string put the point after the third character.
            var formatstr = StringTable.Fragment335();
            if (0 < 小数点以下桁数 && 小数点以下桁数 < formatstr.Length)
            {
                formatstr = formatstr.Insert(formatstr.Length - 小数点以下桁数, StringTable.DecimalPoint());
            }
            // If the string does not parse, TryParse leaves maximumValue at 0, and the range
            // collapses to zero or to the explicit minimum.
            double.TryParse(formatstr, out var maximumValue);
            // With 最小値無限大 the floor is 0. Otherwise the range is symmetric, from -max to max.
            var min = 最小値無限大 ? 0 : -maximumValue;
            // double.MinValue is the default and means "not given". Any other explicit minimum
            // replaces the computed one.
            if (最小値 != double.MinValue)
            {
                min = 最小値;
            }

            SetNumberCellType(sv, 列INDEX, 小数点以下桁数, min, maximumValue, fixedPoint);
        }

        /// <summary>
        /// スプレッドの数値セル用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="列INDEX"></param>
        /// <param name="小数点以下桁数"></param>
        /// <param name="minimumValue"></param>
        /// <param name="maximumValue"></param>
        /// <param name="fixedPoint"></param>
        /// <param name="行INDEX"></param>
        internal static void SetNumberCellType(SheetView sv, int 列INDEX, int 小数点以下桁数,
        double minimumValue, double maximumValue, bool fixedPoint = true, int 行INDEX = -1)
        {
            // Arrow keys move inside the editor, and typed values are clamped to the given minimum
            // and maximum with a fixed number of decimals.
            NumberCellType clt = new NumberCellType();
            clt.AcceptsArrowKeys = FarPoint.Win.SuperEdit.AcceptsArrowKeys.AllArrows;
            clt.DecimalPlaces = 小数点以下桁数;
            clt.MaximumValue = maximumValue;
            clt.MinimumValue = minimumValue;
            clt.FixedPoint = fixedPoint;
            // Row -1 applies the type to the whole column. Any other row sets just that one cell.
            if (行INDEX == -1)
            {
                sv.Columns[列INDEX].CellType = clt;
            }
            else
            {
                sv.Cells[行INDEX, 列INDEX].CellType = clt;
            }
        }


        /// <summary>
        /// スプレッドのテキスト入力可用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="iCol"></param>
        /// <param name="iLen"></param>
        /// <param name="Alignment"></param>
        internal static void SetTextCellType(SheetView sv, int iCol, int iLen,
            CellHorizontalAlignment Alignment = CellHorizontalAlignment.Left,
            int 行indx = -1,
            bool multiline = false)
        {
            // MaxLength limits the characters typed into the cell. Row -1 means the whole column,
            // as in SetNumberCellType, and alignment follows the same target.
            TextCellType tct = new TextCellType() { MaxLength = iLen, Multiline = multiline };
            if (行indx == -1)
            {
                sv.Columns[iCol].CellType = tct;
                sv.Columns[iCol].HorizontalAlignment = Alignment;
            }
            else
            {
                sv.Cells[行indx, iCol].CellType = tct;
                sv.Cells[行indx, iCol].HorizontalAlignment = Alignment;
            }
        }

        /// <summary>
        /// スプレッドのコンボボックス用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="iCol"></param>
        /// <param name="list"></param>
        /// <param name="行indx"></param>
        /// <param name="listAlignment"></param>
        internal static void SetComboCellType(SheetView sv, int iCol, string[] list,
            int 行indx = -1,
            FarPoint.Win.ListAlignment listAlignment = ListAlignment.Left)
        {
            // A non-editable combo, so only listed items can be chosen. It shows up to 40 items
            // before scrolling, and the list takes focus when it drops down.
            var lct = new ComboBoxCellType
            {
                Items = list,
                AcceptsArrowKeys = FarPoint.Win.SuperEdit.AcceptsArrowKeys.AllArrows,
                ListAlignment = listAlignment,
                MaxDrop = 40,
                Editable = false,
                DropDownOptions = FarPoint.Win.DropDownOptions.FocusListWhenDropDown
            };
            // Unlike the number and text setters, any negative row here means the whole column.
            if (行indx >= 0)
            {
                sv.Cells[行indx, iCol].CellType = lct;
            }
            else
            {
                sv.Columns[iCol].CellType = lct;
            }
        }
        /// <summary>
        /// スプレッドのコンボボックス値変更用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="targetRowIndx"></param>
        /// <param name="iCol"></param>
        /// <param name="list"></param>
        internal static void UpdateComboItems(SheetView sv, int targetRowIndx, int iCol, string[] list)
        {
            // Reads the cell's current type and casts it. The cell must already hold a
            // ComboBoxCellType, or the cast throws.
            var ct = (ComboBoxCellType)sv.Cells[targetRowIndx, iCol].CellType;

            ct.Items = list;
            if (targetRowIndx >= 0)
            {
                // The changed type is assigned back to the cell so the new item list takes effect
                // there.
                sv.Cells[targetRowIndx, iCol].CellType = ct;
                //リストの0番目を選択時にItemsを変更できないため、以下の処理が必要
                if (list.Count() > 0 && sv.Cells[targetRowIndx, iCol].Text == "")
                {
                    sv.Cells[targetRowIndx, iCol].Text = list[0];
                }
            }
            else
            {
                sv.Columns[iCol].CellType = ct;
            }
        }


        /// <summary>
        /// スプレッドのチェックボックス用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="iCol"></param>
        /// <param name="行indx"></param>
        /// <param name="caption"></param>
        internal static void SetCheckBoxCellType(SheetView sv, int iCol, int 行indx = -1, string caption = "")
        {
            // Any non-negative row targets one cell, and a negative row targets the column. The
            // caption is the text drawn beside the box.
            var cct = new CheckBoxCellType { Caption = caption };
            if (行indx >= 0)
            {
                sv.Cells[行indx, iCol].CellType = cct;
            }
            else
            {
                sv.Columns[iCol].CellType = cct;
            }
        }


        /// <summary>
        /// スプレッドのラジオボタン用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="行INDEX"></param>
        /// <param name="iCol"></param>
        /// <param name="list"></param>
        internal static void SetMultiOptionCellType(SheetView sv, int 行INDEX, int iCol, string[] list,
                        bool 選択設定 = true,
            bool 横表示 = true)
        {
            // Radio-style options laid out horizontally unless 横表示 is false.
            MultiOptionCellType mct = new MultiOptionCellType
            {
                Items = list,
                Orientation = 横表示 ? RadioOrientation.Horizontal : RadioOrientation.Vertical
            };
            if (行INDEX >= 0)
            {
                sv.Cells[行INDEX, iCol].CellType = mct;
                // Selects the first option by writing its text, and only on a single cell with a
                // non-empty list. Column-wide calls never preselect.
                if (選択設定 && list.Count() > 0)
                {
                    sv.Cells[行INDEX, iCol].Text = list[0];
                }
            }
            else
            {
                sv.Columns[iCol].CellType = mct;
            }
        }
        /// <summary>
        /// スプレッドの日付用
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="iCol"></param>
        /// <param name="format"></param>
        internal static void SetGeneralCellType(SheetView sv, int iCol, string format)
        {
            // Whole column only. The format string controls how values are displayed.
            GeneralCellType toDt = new GeneralCellType { FormatString = format };
            sv.Columns[iCol].CellType = toDt;
        }

        internal static void SetNote(SheetView sv, int row, int col, string note)
        {
            // Turns off note editing for the entire sheet, not just this cell.
            sv.AllowNoteEdit = false;
            //セルに注釈を追加
            sv.Cells[row, col].Note = note;
            //コメント付きセルに表示する色
            sv.Cells[row, col].NoteIndicatorColor = Color.Green;
            // The style is set to Hidden and then to StickyNote, so the style the cell ends with
            // is StickyNote, marked by a green indicator.
            sv.Cells[row, col].NoteStyle = NoteStyle.Hidden;
            sv.Cells[row, col].NoteStyle = NoteStyle.StickyNote;
        }

        internal static void FitColumnWidth(SheetView sv, int col)
        {
            sv.Columns[col].Width = sv.Columns[col].GetPreferredWidth();
        }

        /// <summary>
        /// セルのロック・アンロック処理
        /// </summary>
        /// <param name="sv"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        /// <param name="isLock"></param>
        internal static void SetCellLock(SheetView sv, int row, int col, bool isLock)
        {
            // Grey for locked and white for unlocked is the convention the Color…ParamRows methods
            // also use for "not applied" and "applied".
            Cell cell = sv.Cells[row, col];
            cell.Locked = isLock;
            if (isLock)
            {
                cell.BackColor = LightControlColor;
            }
            else
            {
                cell.BackColor = WindowBackColor;
            }
        }

        internal static bool IsHeaderViewSelected(FrmDiffConfirm frm)
        {
            // True when the primary radio button is checked, which selects the section (header)
            // view over the member (detail) view. The hosted control must be a RadioButton, or the
            // cast throws.
            return ((RadioButton)frm.toolStripHostPrimary.Control).Checked;
        }

        internal static void ApplyConfirmView(FrmDiffConfirm frm)
        {
            // Switches between the section list and the change list and recolours the model views
            // to match. It then shows the detail of the active row, or clears the parameter grid
            // when the list has nothing to show.
            if (IsHeaderViewSelected(frm))
            {
                frm.detailSpread.Visible = false;
                frm.headerSpread.Visible = true;
                // Every member is reset to its own colour first, so colours left by the other view
                // do not remain on members this view does not recolour.
                ModelViewer.Members.ForEach(x => x.UpdateColor());
                ModelViewer.SecondaryMembers.ForEach(x => x.UpdateColor());
                // Each section record colours the members whose code and floor both match it by
                // its state. The primary list matches on TypeSuffix and the secondary list on
                // TypeName.
                foreach (var sec in DiffRecords.BuzaiRecords)
                {
                    ModelViewer.Members.Where(x =>
                        x.ReferenceCode == sec.TypeSuffix && x.FloorName == sec.TypePrefix).ToList()
                        .ForEach(x => x.Color = ExtEnumText.GetColor(sec.State));
                    ModelViewer.SecondaryMembers.Where(x =>
                        x.ReferenceCode == sec.TypeName && x.FloorName == sec.TypePrefix).ToList()
                        .ForEach(x => x.Color = ExtEnumText.GetColor(sec.State));
                }

                // With no records, a null list makes FillParamRows set the grid to zero rows and
                // return early.
                if (DiffRecords.BuzaiRecords.Any() == false)
                {
                    FillParamRows(frm.summarySheet, null, EnumState.変更);
                    ModelViewer.ClearHighlights();
                }
                else
                {
                    // The active header row is used as an index into BuzaiRecords.
                    ShowSectionDetail(frm.headerSheet.ActiveRowIndex, frm.summarySheet, frm.headerSheet);
                }
            }
            else
            {
                frm.headerSpread.Visible = false;
                frm.detailSpread.Visible = true;
                ModelViewer.Members.ForEach(x => x.UpdateColor());
                ModelViewer.SecondaryMembers.ForEach(x => x.UpdateColor());
                // Only change records with at least one active parameter are coloured. Each of the
                // two linked objects is coloured when present.
                foreach (var data in DiffRecords.ChangeRecords.Where(x => !x.HasNoActiveParams()))
                {
                    if (data.BuzaiSb != null)
                    {
                        data.BuzaiSb.Color = ExtEnumText.GetColor(data.State);
                    }
                    if (data.BuzaiRvtAc != null)
                    {
                        data.BuzaiRvtAc.Color = ExtEnumText.GetColor(data.State);
                    }
                }
                // The empty check uses the same HasNoActiveParams filter as the colouring loop
                // above.
                if (DiffRecords.ChangeRecords.Any(x => !x.HasNoActiveParams()) == false)
                {
                    FillParamRows(frm.summarySheet, null, EnumState.変更);
                    ModelViewer.ClearHighlights();
                }
                else
                {
                    ShowChangeDetail(frm.detailSheet.ActiveRowIndex, frm.summarySheet, frm.detailSheet);
                }
            }

            // Both picture boxes are repainted so the new colours and highlights appear at once.
            frm.sirbimPicture.Refresh();
            frm.acPicture.Refresh();
        }

        internal static void SetupSectionListSheet(SheetView view)
        {
            // Columns 0–3 are centred text (type, prefix, suffix, state). Columns 4–6 are the
            // section, rebar and steel checkboxes that FillSectionRows and ColorSectionParamRows
            // read.
            SetTextCellType(view, 0, 10, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 1, 10, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 2, 20, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 3, 10, CellHorizontalAlignment.Center, -1, false);
            SetCheckBoxCellType(view, 4, -1, "");
            SetCheckBoxCellType(view, 5, -1, "");
            SetCheckBoxCellType(view, 6, -1, "");
            // The range indexer locks columns 0 through 3, so only the checkbox columns are
            // editable.
            view.Columns[0, 3].Locked = true;
            view.OperationMode = OperationMode.RowMode;
            // RowMode makes a click select the whole row, which the detail display treats as the
            // chosen record.
            view.ColumnHeader.Cells[0, 2].Text = ModelViewer.WindowTitle + StringTable.Fragment294();
        }

        internal static void SetupChangeListSheet(SheetView view)
        {
            // Columns 0–3 show type, name, code and state. Columns 4–12 are checkboxes: 4–10 map
            // to the seven member parameter types, 11 to addition and 12 to deletion.
            SetTextCellType(view, 0, 10, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 1, 20, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 2, 20, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(view, 3, 10, CellHorizontalAlignment.Center, -1, false);
            for (var col = 4; col <= 12; col++)
            {
                SetCheckBoxCellType(view, col, -1, "");
            }
            // Locks columns 0 through 3. The checkbox columns stay editable unless FillChangeRows
            // locks single cells.
            view.Columns[0, 3].Locked = true;
            view.OperationMode = OperationMode.RowMode;
            view.ColumnHeader.Cells[0, 2].Text = ModelViewer.WindowTitle;
        }

        internal static void LockParamColumns(SheetView view)
        {
            // Locks columns 0 through 2 of the parameter grid, which are the label, first value
            // and second value columns that AddParamRow fills.
            view.Columns[0, 2].Locked = true;
        }

        internal static void FillSectionRows(SheetView sv)
        {
            // One row per section record, in list order. ApplyConfirmResults later reads the rows
            // back by the same index.
            sv.RowCount = DiffRecords.BuzaiRecords.Count;
            foreach (var (sec, row) in DiffRecords.BuzaiRecords.Select((x, i) => (x, i)))
            {
                sv.Cells[row, 0].Text = ExtEnumText.ToText(sec.BuzaiType);
                sv.Cells[row, 1].Text = sec.TypePrefix;
                sv.Cells[row, 2].Text = sec.TypeSuffix;
                sv.Cells[row, 3].Text = ExtEnumText.ToText(sec.State);
                sv.Cells[row, 3].ForeColor = ExtEnumText.GetColor(sec.State);
                // Only records in the default state get working checkboxes. Each box is ticked
                // when any parameter in its group differs, and locked to false when the group has
                // no difference.
                if (sec.State == default(EnumState))
                {
                    if (sec.SizeParams.Any(x => !x.IsEqual))
                    {
                        sv.Cells[row, 4].Value = true;
                    }
                    else
                    {
                        SetCellLock(sv, row, 4, true);
                        sv.Cells[row, 4].Value = false;
                    }
                    if (sec.RebarParams.Any(x => !x.IsEqual))
                    {
                        sv.Cells[row, 5].Value = true;
                    }
                    else
                    {
                        SetCellLock(sv, row, 5, true);
                        sv.Cells[row, 5].Value = false;
                    }
                    if (sec.SteelParams.Any(x => !x.IsEqual))
                    {
                        sv.Cells[row, 6].Value = true;
                    }
                    else
                    {
                        SetCellLock(sv, row, 6, true);
                        sv.Cells[row, 6].Value = false;
                    }
                }
                else
                {
                    // For other states the three boxes are only locked. Their values are not set,
                    // and ApplyConfirmResults reads them only for default-state records.
                    SetCellLock(sv, row, 4, true);
                    SetCellLock(sv, row, 5, true);
                    SetCellLock(sv, row, 6, true);
                }
            }
        }

        internal static void FillChangeRows(SheetView sv)
        {
            // Builds one row per change record. It sets which checkboxes can be used and hides
            // rows with nothing visible to confirm.
            sv.RowCount = DiffRecords.ChangeRecords.Count;
            // Row-header numbers count visible rows only. If rows 0 and 2 are visible and row 1 is
            // hidden, row 2 is labelled 2.
            var rowNo = 1;
            foreach (var (change, row) in DiffRecords.ChangeRecords.Select((x, i) => (x, i)))
            {
                sv.Cells[row, 0].Text = ExtEnumText.ToText(change.BuzaiType);
                sv.Cells[row, 3].Text = ExtEnumText.ToText(change.State);
                sv.Cells[row, 3].ForeColor = ExtEnumText.GetColor(change.State);
                // All checkbox cells start as a bool false, so ApplyConfirmResults can cast every
                // one of them, including those that stay locked.
                for (var col = 4; col <= 12; col++)
                {
                    sv.Cells[row, col].Value = false;
                }

                // For changed members, each parameter-type column is locked when that type is
                // absent from the record. Columns 11 and 12, addition and deletion, are always
                // locked.
                if (change.State == default(EnumState))
                {
                    sv.Cells[row, 1].Text = change.Name;
                    sv.Cells[row, 2].Text = change.Code;
                    SetCellLock(sv, row, 4, change.IsParamTypeAbsent(EnumParamType.部材の符号));
                    SetCellLock(sv, row, 5, change.IsParamTypeAbsent(EnumParamType.部材のXY座標));
                    SetCellLock(sv, row, 6, change.IsParamTypeAbsent(EnumParamType.部材のレベル));
                    SetCellLock(sv, row, 7, change.IsParamTypeAbsent(EnumParamType.部材の回転));
                    SetCellLock(sv, row, 8, change.IsParamTypeAbsent(EnumParamType.部材のコンクリート強度));
                    SetCellLock(sv, row, 9, change.IsParamTypeAbsent(EnumParamType.部材のかぶり));
                    SetCellLock(sv, row, 10, change.IsParamTypeAbsent(EnumParamType.部材の継手));
                    SetCellLock(sv, row, 11, true);
                    SetCellLock(sv, row, 12, true);
                    // Each of columns 4–10 is ticked exactly when it was left unlocked, so every
                    // change that can be applied starts out selected.
                    for (var col = 4; col <= 10; col++)
                    {
                        SetCellValueFromLock(sv.Cells[row, col], true);
                    }
                }
                else if (change.State == EnumState.追加)
                {
                    // Added members have a name but no code. Only column 11 stays usable and
                    // starts ticked.
                    sv.Cells[row, 1].Text = change.Name;
                    SetCellLock(sv, row, 2, true);
                    for (var col = 4; col <= 10; col++)
                    {
                        SetCellLock(sv, row, col, true);
                    }
                    SetCellLock(sv, row, 12, true);
                    sv.Cells[row, 11].Value = true;
                }
                else if (change.State == EnumState.削除)
                {
                    // Deleted members have a code but no name. Only column 12 stays usable, and it
                    // starts unticked.
                    SetCellLock(sv, row, 1, true);
                    sv.Cells[row, 2].Text = change.Code;
                    for (var col = 4; col <= 11; col++)
                    {
                        SetCellLock(sv, row, col, true);
                    }
                    sv.Cells[row, 12].Value = false;
                }

                // A row is shown only when some parameter that is neither a section parameter nor
                // hidden is unequal.
                var visible = change.Params.Where(x => !x.IsSecParam && !x.IsHidden).Any(x => !x.IsEqual);
                sv.Rows[row].Visible = visible;
                if (visible)
                {
                    // Hidden rows keep their default header text and do not use up a number.
                    sv.RowHeader.Cells[row, 0].Text = rowNo.ToString();
                    rowNo++;
                }
            }
        }

        static void FillParamRows(SheetView sv, List<DiffRecords.ParamEntry> paramList, EnumState state)
        {
            // Null or empty input empties the grid. The summary grid is cleared this way when
            // there is nothing to show.
            if (paramList == null || paramList.Count == 0)
            {
                sv.RowCount = 0;
                return;
            }
            var kinds = paramList.Select(x => x.Kind).Distinct().ToList();
            sv.RowCount = 0;
            sv.RowCount = paramList.Count + 1000;
            var rowIndex = 0;
            foreach (var kind in kinds)
            {
                // Non-pile kinds are listed in order of first appearance. A kind heading row is
                // added only for the default kind, S and 基礎. Other kinds go straight to their
                // parameter-type subheadings.
                if (kind != EnumParamKind.杭)
                {
                    if (kind == default(EnumParamKind) || kind == EnumParamKind.S || kind == EnumParamKind.基礎)
                    {
                        AddGroupRow(sv, ref rowIndex, ExtEnumText.ToText(kind), true);
                    }
                    var kindParams = paramList.Where(x => !x.IsHidden && x.Kind == kind).ToList();
                    AddParamTypeRows(sv, ref rowIndex, kindParams);
                    continue;
                }

                //杭は番号ごとにまとめる
                var groups = new List<List<DiffRecords.ParamEntry>>();
                // Pile parameters are grouped per pile. Each group starts at an entry whose Name
                // equals the marker text and runs up to the next marker.
                var pileParams = paramList.Where(x => !x.IsHidden && x.Kind == kind).ToList();
                var starts = pileParams.Select((x, i) => (param: x, index: i))
                    .Where(x => x.param.Name == StringTable.LoadText_9130_8()).ToList();
                for (var p = 0; p < starts.Count; p++)
                {
                    var start = starts[p].index;
                    // Example: seven pile entries with markers at indices 1 and 4 give groups
                    // [1..3] and [4..6]. Entry 0 comes before the first marker, so it is in no
                    // group and is not shown.
                    var end = p == starts.Count - 1 ? pileParams.Count : starts[p + 1].index;
                    groups.Add(pileParams.Skip(start).Take(end - start).ToList());
                }
                for (var t = 0; t < groups.Count; t++)
                {
                    // Each pile group gets its own heading, formatted with the kind text and a
                    // 1-based group number.
                    AddGroupRow(sv, ref rowIndex, string.Format(StringTable.Fragment334(), ExtEnumText.ToText(kind), t + 1), true);
                    AddParamTypeRows(sv, ref rowIndex, groups[t]);
                }
            }
            // Trims the headroom rows so RowCount equals the rows written. The colour loops later
            // walk exactly these rows.
            sv.RowCount = rowIndex;

            var color = ExtEnumText.GetColor(state);
            // Deleted records colour only the second value column. Added records colour only the
            // first. Any other state resets column 1 to black and colours column 2 with the state
            // colour.
            if (state == EnumState.削除)
            {
                sv.Columns[2].ForeColor = color;
                return;
            }
            if (state == EnumState.追加)
            {
                sv.Columns[1].ForeColor = color;
                return;
            }
            sv.Columns[1].ForeColor = BlackColor;
            sv.Columns[2].ForeColor = color;
        }

        static void AddParamTypeRows(SheetView sv, ref int rowIndex, List<DiffRecords.ParamEntry> paramList)
        {
            // Parameter types appear in order of first occurrence. Each gets a subheading row
            // followed by its entries in list order.
            foreach (var paramType in paramList.Select(x => x.ParamType).Distinct().ToList())
            {
                var typeParams = paramList.Where(x => x.ParamType == paramType).ToList();
                AddGroupRow(sv, ref rowIndex, ExtEnumText.ToText(paramType), false);
                foreach (var param in typeParams)
                {
                    AddParamRow(sv, ref rowIndex, param);
                }
            }
        }

        static void AddGroupRow(SheetView sv, ref int rowIndex, string text, bool isKindRow = false)
        {
            // Writes one heading row and advances the shared row cursor. Kind headings are light
            // yellow and type subheadings use the gradient caption colour.
            sv.Cells[rowIndex, 0].Text = text;
            sv.Cells[rowIndex, 0].BackColor = isKindRow ? Color.LightYellow : SystemColors.GradientActiveCaption;
            // The heading spans all three columns.
            sv.Cells[rowIndex, 0].ColumnSpan = 3;
            sv.Cells[rowIndex, 0].Font = new Font(StringTable.Fragment247(), 9f, FontStyle.Bold);
            rowIndex++;
        }

        static void AddParamRow(SheetView sv, ref int rowIndex, DiffRecords.ParamEntry param)
        {
            // The ParamType is stored in the label cell's Tag. The Color…ParamRows methods use it
            // to pick the matching checkbox, and rows without it, such as headings, are skipped.
            sv.Cells[rowIndex, 0].HorizontalAlignment = CellHorizontalAlignment.Left;
            sv.Cells[rowIndex, 0].Text = param.Name;
            sv.Cells[rowIndex, 0].Tag = param.ParamType;
            sv.Cells[rowIndex, 1].Value = FormatValue(param.Value, false);
            // If the formatted value contains the text FormatValue places between points, the cell
            // becomes multiline text of up to 1000 characters and the row grows to fit.
            if (sv.Cells[rowIndex, 1].Value?.ToString().Contains(StringTable.LoadText_914_4()) ?? false)
            {
                SetTextCellType(sv, 1, 1000, CellHorizontalAlignment.Left, rowIndex, true);
                sv.Rows[rowIndex].Height = sv.GetPreferredRowHeight(rowIndex);
            }
            // Column 2 holds the compared value only when the entry differs. Equal entries leave
            // it blank, which makes the colouring methods grey the row.
            if (!param.IsEqual)
            {
                // A differing entry with no compared values is greyed. One value is formatted like
                // column 1. Several values are formatted one by one and joined with the field
                // separator.
                if (param.Values == null)
                {
                    sv.Cells[rowIndex, 2].BackColor = LightControlColor;
                }
                else if (param.Values.Count() == 1)
                {
                    sv.Cells[rowIndex, 2].Value = FormatValue(param.Values[0], false);
                    if (sv.Cells[rowIndex, 2].Value?.ToString().Contains(StringTable.LoadText_914_4()) ?? false)
                    {
                        SetTextCellType(sv, 2, 1000, CellHorizontalAlignment.Left, rowIndex, true);
                    }
                    sv.Rows[rowIndex].Height = sv.GetPreferredRowHeight(rowIndex);
                }
                else
                {
                    sv.Cells[rowIndex, 2].Value = param.Values.Select(x => FormatValue(x, false)).ConcatWith(StringTable.FieldSeparator());
                }
            }
            else
            {
                sv.Cells[rowIndex, 2].Text = "";
            }
            rowIndex++;
        }

        /// <summary>
        /// Shades the parameter grid by which section checkboxes are ticked on the chosen row of
        /// listSheet; white means applied and grey means not. Rows with a blank comparison value are
        /// always grey.
        /// </summary>
        internal static void ColorSectionParamRows(SheetView paramSheet, SheetView listSheet, int row)
        {
            // If the state text does not parse, TryParse leaves the default EnumState, and the
            // record is then treated like an unchanged one.
            EnumState 確認結果;
            Enum.TryParse(listSheet.Cells[row, 3].Text, out 確認結果);

            // For an added section only the first value column is relevant, so whole columns are
            // shaded without looking at any checkbox.
            if (確認結果 == EnumState.追加)
            {
                paramSheet.Columns[1].BackColor = WindowBackColor;
                paramSheet.Columns[2].BackColor = LightControlColor;
                return;
            }
            var flg断面寸法 = IsTrue(listSheet.Cells[row, 4].Value);
            var flg配筋情報 = IsTrue(listSheet.Cells[row, 5].Value);
            var flg鉄骨強度 = IsTrue(listSheet.Cells[row, 6].Value);
            for (var i = 0; i < paramSheet.RowCount; i++)
            {
                // Rows whose label Tag is missing or is not an EnumParamType, such as heading
                // rows, keep their colours.
                var paramType = paramSheet.Cells[i, 0].Tag;
                if (paramType == null) continue;
                if (paramType.GetType() !=
                        typeof(EnumParamType)) continue;
                var outputSettingType = (EnumParamType)paramType;
                if (paramSheet.Cells[i, 2].Text.Trim() == "")
                {
                    paramSheet.Cells[i, 1].BackColor = LightControlColor;
                    paramSheet.Cells[i, 2].BackColor = LightControlColor;
                    continue;
                }
                bool flg;
                switch (outputSettingType)
                {
                    case EnumParamType.鉄骨強度:
                        flg = flg鉄骨強度;
                        break;
                    case EnumParamType.配筋情報:
                        flg = flg配筋情報;
                        break;
                    case EnumParamType.断面寸法:
                        flg = flg断面寸法;
                        break;
                    // Parameter types without a checkbox of their own are always shown as applied.
                    default:
                        flg = true;
                        break;
                }
                var result = flg
                    ? WindowBackColor
                    : LightControlColor;
                paramSheet.Cells[i, 1].BackColor = result;
                paramSheet.Cells[i, 2].BackColor = result;
            }
        }

        internal static void ColorChangeParamRows(SheetView paramSheet, SheetView listSheet, int row)
        {
            EnumState 確認結果;
            // The state is read back from the list's text column 3, not from the record, so this
            // works from whatever the list currently shows.
            Enum.TryParse(listSheet.Cells[row, 3].Text, out 確認結果);
            // For added members column 11 decides whether the first value column is white. Column
            // 2 is always grey.
            if (確認結果 == EnumState.追加)
            {
                var flg追加 = IsTrue(listSheet.Cells[row, 11].Value);
                paramSheet.Columns[1].BackColor = flg追加 ? WindowBackColor : LightControlColor;
                paramSheet.Columns[2].BackColor = LightControlColor;
                return;
            }

            // For deleted members column 12 decides whether the second value column is white.
            // Column 1 is always grey.
            if (確認結果 == EnumState.削除)
            {
                var flg削除 = IsTrue(listSheet.Cells[row, 12].Value);
                paramSheet.Columns[1].BackColor = LightControlColor;
                paramSheet.Columns[2].BackColor = flg削除 ? WindowBackColor : LightControlColor;
                return;
            }

            // Columns 4–10 are read in the same order as the parameter types that FillChangeRows
            // used to lock them.
            var flg符合変更 = IsTrue(listSheet.Cells[row, 4].Value);
            var flgXY座標変更 = IsTrue(listSheet.Cells[row, 5].Value);
            var flgLevel変更 = IsTrue(listSheet.Cells[row, 6].Value);
            var flg回転変更 = IsTrue(listSheet.Cells[row, 7].Value);
            var flgCONC変更 = IsTrue(listSheet.Cells[row, 8].Value);
            var flgcover変更 = IsTrue(listSheet.Cells[row, 9].Value);
            var flg継手変更 = IsTrue(listSheet.Cells[row, 10].Value);

            for (var i = 0; i < paramSheet.RowCount; i++)
            {
                var par = paramSheet.Cells[i, 0].Tag;
                if (par == null) continue;
                if (par.GetType() !=
                        typeof(EnumParamType)) continue;
                var outputSettingType = (EnumParamType)par;
                var mode = EnumState.no;
                // A row whose value cell carries an EnumState tag uses that state instead of the
                // checkboxes. No tag, or EnumState.no, means the checkbox mapping applies.
                var tagdata = paramSheet.Cells[i, 1].Tag;
                if (tagdata != null && tagdata.GetType() == typeof(EnumState))
                {
                    mode = (EnumState)tagdata;
                }
                // Same rule as the section version: a blank compared value greys the row,
                // otherwise the matching checkbox decides white or grey.
                if (mode == EnumState.no)
                {
                    if (paramSheet.Cells[i, 2].Text.Trim() == "")
                    {
                        paramSheet.Cells[i, 1].BackColor = LightControlColor;
                        paramSheet.Cells[i, 2].BackColor = LightControlColor;
                        continue;
                    }
                    bool flg;
                    switch (outputSettingType)
                    {
                        case EnumParamType.部材の符号:
                            flg = flg符合変更;
                            break;
                        case EnumParamType.部材のXY座標:
                            flg = flgXY座標変更;
                            break;
                        case EnumParamType.部材のレベル:
                            flg = flgLevel変更;
                            break;
                        case EnumParamType.部材の回転:
                            flg = flg回転変更;
                            break;
                        case EnumParamType.部材のコンクリート強度:
                            flg = flgCONC変更;
                            break;
                        case EnumParamType.部材のかぶり:
                            flg = flgcover変更;
                            break;
                        case EnumParamType.部材の継手:
                            flg = flg継手変更;
                            break;
                        default:
                            flg = true;
                            break;
                    }
                    var result = flg
                        ? WindowBackColor
                        : LightControlColor;
                    paramSheet.Cells[i, 1].BackColor = result;
                    paramSheet.Cells[i, 2].BackColor = result;
                }
                else if (mode == EnumState.追加 || mode == EnumState.削除)
                {
                    // Rows tagged as added or deleted are always grey. Any other tag state leaves
                    // the row's colours unchanged.
                    paramSheet.Cells[i, 1].BackColor = LightControlColor;
                    paramSheet.Cells[i, 2].BackColor = LightControlColor;
                }
            }
        }

        internal static void OnSectionHeaderClick(SheetView listSheet, SheetView paramSheet,
                    FarPoint.Win.Spread.CellClickEventArgs e)
        {
            // A click on the corner cell, where both header flags are set, is ignored.
            if (e.ColumnHeader && e.RowHeader) return;
            // Only the section checkbox columns 4–6 react to header clicks.
            if (e.ColumnHeader && (4 <= e.Column) && (e.Column <= 6))
            {
                ToggleColumnChecks(listSheet, e.Column, paramSheet, true);
            }
        }

        internal static void OnChangeHeaderClick(SheetView listSheet, SheetView paramSheet,
            FarPoint.Win.Spread.CellClickEventArgs e)
        {
            if (e.ColumnHeader && e.RowHeader) return;
            // Only the change checkbox columns 4–12 react to header clicks.
            if (e.ColumnHeader && (4 <= e.Column) && (e.Column <= 12))
            {
                ToggleColumnChecks(listSheet, e.Column, paramSheet, false);
            }
        }

        /// <summary>
        /// The header click flips one checkbox column. The new value is the opposite of the first
        /// editable, visible and unfiltered row, and it is written only to rows that pass the same
        /// test. Nothing happens when no such row exists. The colouring calls that follow take the
        /// parameter grid first.
        /// </summary>
        static void ToggleColumnChecks(SheetView listSheet, int column, SheetView paramSheet, bool isSection)
        {
            // Finds the first row the user could edit in this column: unlocked, visible and not
            // removed by the auto filter.
            var editrow = -1;
            for (var i = 0; i < listSheet.RowCount; i++)
            {
                if (listSheet.Cells[i, column].Locked == false && listSheet.Rows[i].Visible && !listSheet.RowFilter.IsRowFilteredOut(i))
                {
                    editrow = i;
                    break;
                }
            }
            if (editrow == -1) { return; }

            // Example: if that first row is ticked, every eligible row is unticked. If it is
            // unticked, every eligible row becomes ticked, whatever the other rows held.
            var flg = !IsTrue(listSheet.Cells[editrow, column].Value);
            for (var n = 0; n < listSheet.RowCount; n++)
            {
                if (listSheet.Cells[n, column].Locked == true || listSheet.Rows[n].Visible == false || listSheet.RowFilter.IsRowFilteredOut(n))
                {
                    continue;
                }
                listSheet.Cells[n, column].Value = flg;
            }
            // The reshading uses the list's active row, not a clicked row, so the grid shown keeps
            // matching the selected record.
            if (isSection)
            {
                //断面
                ColorSectionParamRows(paramSheet, listSheet, listSheet.ActiveRowIndex);
            }
            else
            {
                //部材
                ColorChangeParamRows(paramSheet, listSheet, listSheet.ActiveRowIndex);
            }
        }

        internal static void ShowSectionDetail(int 対象行,
            SheetView paramSheet, SheetView listSheet)
        {
            // 対象行 must be a valid BuzaiRecords index. It is also the list row the shading reads.
            var secData = DiffRecords.BuzaiRecords[対象行];
            FillParamRows(paramSheet, secData.Params, secData.State);
            ColorSectionParamRows(paramSheet, listSheet, 対象行);
            // Earlier highlights are cleared first so only the current section's members end up
            // highlighted.
            ModelViewer.ClearHighlights();

            //該当部材を強調表示
            var IsFlatFlag = secData.BuzaiType == EnumBuzaiType.小梁 || secData.BuzaiType == EnumBuzaiType.基礎;
            // For 小梁 and 基礎 the floor name is not compared, so same-coded members on every floor
            // are highlighted. The primary list matches on TypeSuffix and the secondary list on
            // TypeName.
            ModelViewer.Members.Where(x =>
            x.ReferenceCode == secData.TypeSuffix &&
            (IsFlatFlag || x.FloorName == secData.TypePrefix)).ToList()
            .ForEach(x => x.IsHighlighted = true);
            ModelViewer.SecondaryMembers.Where(x =>
                x.ReferenceCode == secData.TypeName && (IsFlatFlag || x.FloorName == secData.TypePrefix)).ToList()
                    .ForEach(x => x.IsHighlighted = true);
        }

        internal static void ShowChangeDetail(int 対象行,
            SheetView paramSheet, SheetView listSheet)
        {
            // 対象行 must be a valid ChangeRecords index that lines up with the detail list row.
            var secData = DiffRecords.ChangeRecords[対象行];
            // Section parameters are left out here, matching the filter that decides row
            // visibility in FillChangeRows.
            FillParamRows(paramSheet, secData.Params.Where(x => !x.IsSecParam).ToList(), secData.State);
            ColorChangeParamRows(paramSheet, listSheet, 対象行);
            // After the grid is filled, the record's MarkBuzaiChanged method is called.
            secData.MarkBuzaiChanged();
        }

        internal static object FormatValue(object v, bool sizeOnly = false)
        {
            // Converts point values to display text. The type checks are exact, so other
            // collection types or subclasses pass through unchanged, and null is returned as null.
            if (v != null)
            {
                if (v.GetType() == typeof(List<Vector3>))
                {
                    var lst = (List<Vector3>)v;
                    // A list of exactly two points that both have Z equal to 0 passes true to
                    // ToText, which is then applied to each point. Other lists pass false.
                    var ignoreZFlg = lst.Count == 2 && lst[0].Z == 0 && lst[1].Z == 0;
                    if (sizeOnly == false)
                    {
                        return lst.Select(x => x.ToText(ignoreZFlg)).ConcatWith(StringTable.LoadText_914_4());
                    }
                    // With sizeOnly, each point's field separator is replaced by the sub-separator
                    // and the points are joined with the dash text instead of the multi-line
                    // separator.
                    return lst.Select(x => x.ToText(false).Replace(StringTable.FieldSeparator(), StringTable.SubSeparator()))
                        .ConcatWith(StringTable.DashText());
                }

                if (v.GetType() == typeof(Vector3[]))
                {
                    return ((Vector3[])v).Select(x => x.ToText(true)).ConcatWith(StringTable.LoadText_914_4());
                }

                if (v.GetType() == typeof(List<Vector3[]>))
                {
                    var xyzArrs = (List<Vector3[]>)v;
                    // Every element must be a pair of points. An empty list, or any element that
                    // is not exactly two points, gives an empty string rather than a partial
                    // result.
                    if (xyzArrs.Any() == false || xyzArrs.Any(x => x.Length != 2))
                    {
                        return "";
                    }

                    return xyzArrs.Select(x => x[0].ToText(false) + StringTable.DashText() + x[1].ToText(false))
                        .ConcatWith(StringTable.LoadText_914_4());
                }

                if (v.GetType() == typeof(Vector3))
                {
                    return ((Vector3)v).ToText(true);
                }
            }
            // Values of any other type are returned unchanged, so numbers and strings reach the
            // cell as they are.
            return v;
        }

        /// <summary>
        /// Copies the tick boxes back into the records. Sheet rows must map one to one, by index,
        /// onto BuzaiRecords and ChangeRecords. Every checkbox cell must hold a bool, or the casts
        /// throw. That includes hidden and locked ones, which FillChangeRows sets to false.
        /// </summary>
        internal static void ApplyConfirmResults(FrmDiffConfirm frm)
        {
            // The section loop runs first, so the section flags the change loop copies below
            // already reflect this confirmation.
            for (var row = 0; row < frm.headerSheet.RowCount; row++)
            {
                var sec = DiffRecords.BuzaiRecords[row];
                // Only default-state sections have working checkboxes. Other sections keep their
                // earlier flag values.
                if (sec.State == default(EnumState))
                {
                    sec.IsSectionFlag = (bool)frm.headerSheet.Cells[row, 4].Value;
                    sec.IsRebarFlag = (bool)frm.headerSheet.Cells[row, 5].Value;
                    sec.IsSteelFlag = (bool)frm.headerSheet.Cells[row, 6].Value;
                }
            }
            for (var row = 0; row < frm.detailSheet.RowCount; row++)
            {
                var change = DiffRecords.ChangeRecords[row];
                change.HasSbChange = (bool)frm.detailSheet.Cells[row, 4].Value;
                change.HasLengthChange = (bool)frm.detailSheet.Cells[row, 5].Value;
                change.HasPositionChange = (bool)frm.detailSheet.Cells[row, 6].Value;
                change.HasAngleChange = (bool)frm.detailSheet.Cells[row, 7].Value;
                change.HasRvtChange = (bool)frm.detailSheet.Cells[row, 8].Value;
                change.HasCountChange = (bool)frm.detailSheet.Cells[row, 9].Value;
                change.HasMaterialChange = (bool)frm.detailSheet.Cells[row, 10].Value;
                change.HasNoteChange = (bool)frm.detailSheet.Cells[row, 11].Value;
                change.HasStateChange = (bool)frm.detailSheet.Cells[row, 12].Value;
                // A ticked column 4 first marks the change as marked, locked and dirty.
                if (change.HasSbChange)
                {
                    change.IsMarked = true;
                    change.IsLocked = true;
                    change.IsDirty = true;
                }
                // The linked section record is looked up by name when column 4 is ticked and by
                // code otherwise.
                var TypeNameKey = change.HasSbChange ? change.Name : change.Code;
                var sec = DiffRecords.BuzaiRecords.Find(x => x.TypeName == TypeNameKey);
                // When a section matches, its flags overwrite the three values just set:
                // IsSectionFlag goes to IsMarked, IsSteelFlag to IsLocked and IsRebarFlag to
                // IsDirty.
                if (sec != null)
                {
                    change.IsMarked = sec.IsSectionFlag;
                    change.IsLocked = sec.IsSteelFlag;
                    change.IsDirty = sec.IsRebarFlag;
                }
            }
        }

        internal static void MatchLevels(List<(string, double)> baseLevels, List<(string, double)> revLevels)
        {
            // Pairs base levels with revision levels into new SectionRecords, sorted by Length in
            // descending order. In the unequal-count path both argument lists are changed in
            // place, because matched entries are removed from them.
            DiffRecords.SectionRecords = new List<DiffRecords.ValueRecord>();
            // With equal counts, levels are paired by position and heights are not compared.
            if (baseLevels.Count == revLevels.Count)
            {
                for (var i = 0; i < baseLevels.Count; i++)
                {
                    var baseLevel = baseLevels[i];
                    var revLevel = revLevels[i];
                    DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(baseLevel.Item1, baseLevel.Item2, false, revLevel.Item1, revLevel.Item2));
                }
                DiffRecords.SectionRecords = DiffRecords.SectionRecords.OrderByDescending(x => x.Length).ToList();
                return;
            }

            // Copies are taken before the lists are changed so the fallback below can still pair
            // by original position.
            var baseCopy = baseLevels.ToList();
            var revCopy = revLevels.ToList();

            //高さが一致するものを対応付け
            for (var i = revLevels.Count - 1; i >= 0; i--)
            {
                var RevLevel = revLevels[i];
                // Find returns the default tuple (null, 0) when nothing matches, which is why the
                // Item1 null check below means "no exact match". The loop runs backwards so
                // RemoveAt does not shift entries not yet visited.
                var match = baseLevels.Find(x => x.Item2 == RevLevel.Item2);
                if (match.Item1 != null)
                {
                    DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(match.Item1, match.Item2, false, RevLevel.Item1, RevLevel.Item2));
                    baseLevels.Remove(match);
                    revLevels.RemoveAt(i);
                }
            }

            //残りは高さが最も近いものを対応付け
            foreach (var level in revLevels)
            {
                // Revision levels left over after the base list is used up get no record.
                if (baseLevels.Count == 0)
                {
                    break;
                }
                var diffList = baseLevels.Select(x => Math.Abs(x.Item2 - level.Item2)).ToList();
                // Takes the base level with the smallest absolute height difference, and the first
                // one on ties. Example: base 6000 and 9000 with revision 6100 give differences 100
                // and 2900, so 6000 is chosen.
                var index = diffList.FindIndex(x => x == diffList.Min());
                var nearest = baseLevels[index];
                DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(nearest.Item1, nearest.Item2, false, level.Item1, level.Item2));
                baseLevels.Remove(nearest);
            }

            // Unmatched base levels get a record with the true flag and int.MinValue in place of a
            // revision level. FillLevelSheet shows that value as blank.
            foreach (var rest in baseLevels)
            {
                DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(rest.Item1, rest.Item2, true, "", int.MinValue));
            }
            DiffRecords.SectionRecords = DiffRecords.SectionRecords.OrderByDescending(x => x.Length).ToList();

            //対応付けの順序が崩れていれば順番通りに対応付け
            var weights = DiffRecords.SectionRecords.Where(x => !x.IsVertical).Select(x => x.Weight).ToList();
            var sorted = weights.OrderByDescending(x => x).ToList();
            // After sorting by Length, the Weight values of records not marked IsVertical must
            // also be in descending order. Otherwise the pairing crosses, and everything is paired
            // again by position.
            if (!weights.SequenceEqual(sorted))
            {
                DiffRecords.SectionRecords = new List<DiffRecords.ValueRecord>();
                for (var i = 0; i < baseCopy.Count; i++)
                {
                    var baseLevel = baseCopy[i];
                    // In the positional fallback, base levels beyond the revision count become
                    // unmatched records. Revision levels beyond the base count are dropped.
                    if (i <= revCopy.Count - 1)
                    {
                        var revLevel = revCopy[i];
                        DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(baseLevel.Item1, baseLevel.Item2, false, revLevel.Item1, revLevel.Item2));
                    }
                    else
                    {
                        DiffRecords.SectionRecords.Add(new DiffRecords.ValueRecord(baseLevel.Item1, baseLevel.Item2, true, "", int.MinValue));
                    }
                }
                DiffRecords.SectionRecords = DiffRecords.SectionRecords.OrderByDescending(x => x.Length).ToList();
            }
        }

        internal static void FillLevelSheet(SheetView sv)
        {
            // Setting zero rows first drops old rows before the grid is resized to one row per
            // SectionRecord, in list order.
            sv.RowCount = 0;
            sv.RowCount = DiffRecords.SectionRecords.Count;
            SetTextCellType(sv, 0, 100, CellHorizontalAlignment.Center, -1, false);
            // Both numeric columns use zero decimals, with the range taken from SetNumberColumn's
            // format string.
            SetNumberColumn(sv, 1, 0);
            SetTextCellType(sv, 2, 100, CellHorizontalAlignment.Center, -1, false);
            SetTextCellType(sv, 3, 100, CellHorizontalAlignment.Center, -1, false);
            SetNumberColumn(sv, 4, 0);
            foreach (var (record, row) in DiffRecords.SectionRecords.Select((x, i) => (x, i)))
            {
                sv.Cells[row, 0].Text = record.Label;
                sv.Cells[row, 1].Text = record.Length.ToString();
                sv.Cells[row, 2].Text = record.IsVertical ? StringTable.Fragment299() : "";
                if (record.IsVertical)
                {
                    sv.Cells[row, 2].BackColor = FrmAddLevel.EnabledButtonColor;
                }
                sv.Cells[row, 3].Text = record.Note;
                // int.MinValue marks a missing revision level and is shown as an empty cell.
                sv.Cells[row, 4].Text = record.Weight == int.MinValue ? "" : record.Weight.ToString();
            }
            // Locks columns 0 through 4 of the level sheet.
            sv.Columns[0, 4].Locked = true;
        }

        internal static void ReadLevelSheet(SheetView sv)
        {
            // Sheet rows must map by index onto SectionRecords, as FillLevelSheet laid them out.
            for (var row = 0; row < sv.RowCount; row++)
            {
                var record = DiffRecords.SectionRecords[row];
                record.IsVertical = sv.Cells[row, 2].Text == StringTable.Fragment299();
                record.Note = sv.Cells[row, 3].Text;
                // Records not marked vertical need a number in column 4. double.Parse throws on
                // blank or non-numeric text and uses the current culture.
                record.Weight = record.IsVertical ? int.MinValue : double.Parse(sv.Cells[row, 4].Text);
            }
        }

        internal static bool MatchesPointSet(Vector3[] points1, Vector3[] points2, double tolerance = 10)
        {
            // True when the two arrays have the same count and every point in points2 is within
            // tolerance of some point in points1.
            if (points1.Count() != points2.Count())
            {
                return false;
            }
            // One flag per points2 entry. Each point from points1 marks only the first close entry
            // it finds, so two points near the same target can leave another target unmarked, and
            // the test then fails.
            var matched = points1.Select(x => false).ToArray();
            foreach (var coord1 in points1)
            {
                var index = points2.ToList().FindIndex(x => x.IsWithin(coord1, tolerance));
                if (index != -1)
                {
                    matched[index] = true;
                }
            }
            return !matched.Any(x => !x);
        }

        internal static bool IsOnSegment(List<Vector3> points, List<Vector3> line, double tolerance)
        {
            // Only two-point inputs are accepted. Both points must lie within 10 of the line and
            // project between the line's ends, widened by tolerance on each side.
            if (points.Count != 2 || line.Count != 2)
            {
                return false;
            }
            foreach (var point in points)
            {
                // The ratio is the projection's fraction of the line length. Example: a line of
                // length 100 with ratio 0.5 gives position 50.
                TryProjectOnLine(point, line[0], line[1], out var distance, out _, out var ratio, false);
                if (distance > 10)
                {
                    return false;
                }
                // Converts the ratio to a distance along the line so tolerance is applied in
                // length units rather than as a fraction.
                var position = ratio * line[0].DistanceTo(line[1]);
                if (!(-tolerance < position) || !(position < line[1].DistanceTo(line[0]) + tolerance))
                {
                    return false;
                }
            }
            return true;
        }

        internal static bool MatchesPolygon(List<Vector3> points1, List<Vector3> points2, double tolerance)
        {
            // The polygons must have the same vertex count, all of points2 must lie on the plane
            // of points1's first three points, and the vertices must match in cyclic order in
            // either direction.
            if (points1.Count != points2.Count)
            {
                return false;
            }
            // When the lists are non-empty, points1 needs at least three points for this plane
            // test, or the index throws. Two empty lists skip it and end up returning false.
            foreach (var point in points2)
            {
                if (!IsOnPlane(point, points1[0], points1[1], points1[2]))
                {
                    return false;
                }
            }
            // Tries every starting vertex, forwards and then reversed. Example: A,B,C,D reversed
            // is D,C,B,A, and shifting that by 1 gives C,B,A,D, which matches points2 = C,B,A,D.
            for (var direction = 0; direction <= 1; direction++)
            {
                var ordered = direction == 0 ? points1 : Enumerable.Reverse(points1).ToList();
                for (var shift = 0; shift < ordered.Count; shift++)
                {
                    // Rotates the ordering left by shift: the tail from shift onward, followed by
                    // the first shift points.
                    var rotated = ordered.Skip(shift).ToList();
                    rotated.AddRange(ordered.Take(shift));
                    var same = true;
                    for (var i = 0; i < rotated.Count; i++)
                    {
                        if (!rotated[i].IsWithin(points2[i], tolerance))
                        {
                            same = false;
                            break;
                        }
                    }
                    if (same)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        internal static bool IsOnPlane(Vector3 point, Vector3 p1, Vector3 p2, Vector3 p3)
        {
            // A point counts as on the plane when its height above the plane is below 1. If the
            // three points are collinear, the height is infinite or NaN, and this returns false.
            return HeightAbovePlane(p1, p2, p3, point) < 1;
        }

        internal static double HeightAbovePlane(Vector3 p1, Vector3 p2, Vector3 p3, Vector3 apex)
        {
            // The determinant of the three edges from apex to p1, p2 and p3 gives six times the
            // tetrahedron's volume. The cross product gives twice the base triangle's area.
            var matrix = new Matrix3(p1 - apex, p2 - apex, p3 - apex);
            var volume = Math.Abs(matrix.Determinant) / 6;
            var area = (p2 - p1).Cross(p3 - p1).Length() / 2;
            // Height is 3 × volume / area. Example: base (0,0,0), (1,0,0), (0,1,0) with apex
            // (0,0,2) gives volume 1/3 and area 0.5, so height 2.
            return volume / area * 3;
        }

        internal static bool TryProjectOnLine(Vector3 point, Vector3 start, Vector3 end,
            out double distance, out Vector3 foot, out double ratio, bool includeEnds = false)
        {
            // Outputs are zeroed first so callers get defined values even when the line is
            // rejected.
            distance = 0;
            foot = new Vector3(0, 0, 0);
            ratio = 0;
            var direction = end - start;
            var relative = point - start;
            // A line shorter than 0.1 has no usable direction, so the method returns false with
            // all outputs zero.
            if (direction.Length() < 0.1)
            {
                return false;
            }
            // Example: start (0,0,0), end (10,0,0) and point (4,3,0) give distance 30/10 = 3,
            // ratio 40/100 = 0.4 and foot (4,0,0).
            distance = direction.Cross(relative).Length() / direction.Length();
            ratio = direction.Dot(relative) / Math.Pow(direction.Length(), 2);
            var projection = direction.Dot(relative) / direction.Length();
            foot = start + projection * direction.Normalized();
            // Values very close to 0 or 1 are snapped so that points exactly at an end are classed
            // consistently.
            if (Math.Abs(ratio) < 1e-07)
            {
                ratio = 0;
            }
            if (Math.Abs(1 - ratio) < 1e-08)
            {
                ratio = 1;
            }
            // With includeEnds the ends count as on the segment. Otherwise only points strictly
            // between them do, so ratio 0 or 1 returns false.
            if (includeEnds)
            {
                return 0 <= ratio && ratio <= 1;
            }
            return 0 < ratio && ratio < 1;
        }

        internal static void AppendField(StringBuilder sb, string value, bool withSeparator = true)
        {
            // These overloads append the text from the matching ToField overload, with the same
            // separator and blank rules.
            sb.Append(ToField(value, withSeparator));
        }

        internal static void AppendField(StringBuilder sb, bool value, bool withSeparator = true)
        {
            sb.Append(ToField(value, withSeparator));
        }

        internal static void AppendField(StringBuilder sb, int value, bool withSeparator = true)
        {
            sb.Append(ToField(value, withSeparator));
        }

        internal static void AppendField(StringBuilder sb, double value, bool withSeparator = true, bool markBlank = false)
        {
            sb.Append(ToField(value, withSeparator, markBlank));
        }

        internal static string ToField(string value, bool withSeparator = true)
        {
            // The check for quoting is made on the original text, before quote replacement, using
            // the field separator and the quote marker.
            var needQuote = value.Contains(StringTable.FieldSeparator()) || value.Contains(StringTable.LoadText_510_2());
            // Every quote marker inside the value is replaced by its escaped form before the
            // optional surrounding quotes are added. A null value throws here.
            value = value.Replace(StringTable.LoadText_510_2(), StringTable.LoadText_510_4());
            if (needQuote)
            {
                value = StringTable.LoadText_510_2() + value + StringTable.LoadText_510_2();
            }
            if (withSeparator)
            {
                // The separator is put in front, so the first field on a line should pass false.
                value = StringTable.FieldSeparator() + value;
            }
            return value;
        }

        internal static string ToField(int value, bool withSeparator = true)
        {
            var result = withSeparator ? StringTable.FieldSeparator() : "";
            // int.MinValue is the blank sentinel and produces an empty field, with just the
            // separator if asked for one.
            if (value == int.MinValue)
            {
                return result;
            }
            result += value.ToString();
            return result;
        }

        internal static string ToField(double value, bool withSeparator = true, bool markBlank = false)
        {
            var result = withSeparator ? StringTable.FieldSeparator() : "";
            // double.MinValue gives an empty field, or the dash text when markBlank is set. Other
            // values use the current culture's ToString.
            if (value == double.MinValue && markBlank)
            {
                return result + StringTable.DashText();
            }
            if (value == double.MinValue)
            {
                return result;
            }
            result += value.ToString();
            return result;
        }

        internal static string ToField(bool value, bool withSeparator = true)
        {
            // Booleans are written with the string table's true and false texts, not with
            // bool.ToString.
            return (withSeparator ? StringTable.FieldSeparator() : "") + (value ? StringTable.TrueText() : StringTable.FalseText());
        }

        internal static string DiffText(string value, string compareValue)
        {
            // Returns the value only when it differs from the comparison, otherwise "". Two nulls
            // count as equal.
            if (value != compareValue)
            {
                return value;
            }
            return "";
        }

        internal static string DiffText(double value, double compareValue)
        {
            // A differing value that is double.MinValue still comes back as "", because ToText
            // maps the sentinel to blank.
            if (value != compareValue)
            {
                return ToText(value);
            }
            return "";
        }

        internal static string DiffText(int value, int compareValue)
        {
            if (value != compareValue)
            {
                return ToText(value);
            }
            return "";
        }

        internal static string DiffText(bool value, bool compareValue)
        {
            // Unlike ToField, booleans here use bool.ToString, which gives "True" or "False".
            if (value != compareValue)
            {
                return value.ToString();
            }
            return "";
        }

        internal static int ParseInt(string text, int defaultValue = int.MinValue)
        {
            // Blank or unparseable text gives the default, int.MinValue unless told otherwise,
            // which ToText and ToField write back as blank. Null text throws on Trim.
            if (text.Trim() == "")
            {
                return defaultValue;
            }
            if (!int.TryParse(text, out var result))
            {
                return defaultValue;
            }
            return result;
        }

        internal static double ParseDouble(string text, double defaultValue = double.MinValue)
        {
            // Same rule as ParseInt, with double.MinValue as the blank sentinel and parsing in the
            // current culture.
            if (text.Trim() == "")
            {
                return defaultValue;
            }
            if (!double.TryParse(text, out var result))
            {
                return defaultValue;
            }
            return result;
        }

        internal static bool IsTrue(object value)
        {
            // Only a boxed true counts. Null, strings such as "True" and any other type all give
            // false, which is how unset checkbox cells are treated.
            return value is bool flg && flg;
        }

        internal static string ToText(double value)
        {
            // double.MinValue is written as an empty string, and any other value uses the current
            // culture.
            if (value != double.MinValue)
            {
                return value.ToString();
            }
            return "";
        }

        internal static string ToText(int value)
        {
            if (value != int.MinValue)
            {
                return value.ToString();
            }
            return "";
        }

        internal static void SetCellValueFromLock(Cell cell, bool value)
        {
            // The value argument is not used: the cell is ticked exactly when it is unlocked.
            cell.Value = !cell.Locked;
        }

        /// <summary>
        /// A 3×3 matrix stored as three column vectors. HeightAbovePlane uses its determinant.
        /// </summary>
        private class Matrix3
        {
            internal Vector3 ColumnX;
            internal Vector3 ColumnY;
            internal Vector3 ColumnZ;

            internal Matrix3(Vector3 columnX, Vector3 columnY, Vector3 columnZ)
            {
                ColumnX = columnX;
                ColumnY = columnY;
                ColumnZ = columnZ;
            }

            internal double Determinant
            {
                get
                {
                    // Standard cofactor expansion of a matrix whose columns are ColumnX, ColumnY
                    // and ColumnZ. Its absolute value is the volume of the parallelepiped the
                    // three vectors span.
                    return ColumnX.X * ColumnY.Y * ColumnZ.Z
                        + ColumnY.X * ColumnZ.Y * ColumnX.Z
                        + ColumnZ.X * ColumnX.Y * ColumnY.Z
                        - ColumnX.X * ColumnZ.Y * ColumnY.Z
                        - ColumnZ.X * ColumnY.Y * ColumnX.Z
                        - ColumnY.X * ColumnX.Y * ColumnZ.Z;
                }
            }

            public static Vector3 operator *(Matrix3 m, Vector3 p)
            {
                // Multiplies the matrix by p taken as a column vector, giving p.X·ColumnX +
                // p.Y·ColumnY + p.Z·ColumnZ.
                return new Vector3(
                    m.ColumnX.X * p.X + m.ColumnY.X * p.Y + m.ColumnZ.X * p.Z,
                    m.ColumnX.Y * p.X + m.ColumnY.Y * p.Y + m.ColumnZ.Y * p.Z,
                    m.ColumnX.Z * p.X + m.ColumnY.Z * p.Y + m.ColumnZ.Z * p.Z);
            }

            internal Matrix3 Transpose()
            {
                // Turns each row into a column, so the first new column holds the X parts of the
                // old columns.
                return new Matrix3(
                    new Vector3(ColumnX.X, ColumnY.X, ColumnZ.X),
                    new Vector3(ColumnX.Y, ColumnY.Y, ColumnZ.Y),
                    new Vector3(ColumnX.Z, ColumnY.Z, ColumnZ.Z));
            }
        }
    }
}
