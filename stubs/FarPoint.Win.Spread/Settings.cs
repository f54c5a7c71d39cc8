// Stand-in for the FarPoint.Win.Spread grid, which is not served: the enums and the setting objects
// that BeamExport names, written from its calls. Values that only change looks are held and do
// nothing more; those that change behaviour are read in SheetView.cs and FpSpread.cs.
using System.Collections.Generic;
using System.Windows.Forms;

namespace FarPoint.Win
{
    public enum VisualStyles { Off }

    public enum ListAlignment { Left }

    public enum DropDownOptions { FocusListWhenDropDown }

    public enum ComplexBorderSideStyle { None, DoubleLine }

    public class ComplexBorderSide
    {
        public ComplexBorderSide(ComplexBorderSideStyle style) { Style = style; }
        internal ComplexBorderSideStyle Style { get; }
    }

    /// <summary>A cell border: the four sides (left, top, right, bottom), a fifth side and two flags as given.</summary>
    public class ComplexBorder
    {
        public ComplexBorder(ComplexBorderSide left, ComplexBorderSide top, ComplexBorderSide right, ComplexBorderSide bottom,
            ComplexBorderSide fifth, bool flag1, bool flag2)
        {
            Sides = new[] { left, top, right, bottom, fifth };
            Flags = new[] { flag1, flag2 };
        }
        internal ComplexBorderSide[] Sides { get; }
        internal bool[] Flags { get; }
    }
}

namespace FarPoint.Win.SuperEdit
{
    public enum AcceptsArrowKeys { AllArrows }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
}

namespace FarPoint.Win.Spread
{
    public enum CellHorizontalAlignment { General, Left, Center, Right }

    public enum CellVerticalAlignment { General, Center, Bottom }

    /// <summary>RowMode selects whole rows on the screen; Normal selects single cells.</summary>
    public enum OperationMode { Normal, RowMode }

    public enum ScrollBarPolicy { AsNeeded }

    public enum SplitBoxPolicy { Never }

    public enum ClipboardOptions { NoHeaders }

    public enum SelectionPolicy { Single }

    public enum ButtonDrawModes { CurrentCell }

    /// <summary>EnhancedContextMenu lets the user filter rows from a column header's context menu.</summary>
    public enum AutoFilterMode { None, EnhancedContextMenu }

    public enum NoteStyle { Hidden, StickyNote }

    public enum TabStripButtonPolicy { Never }

    public enum TabStripPlacement { Top }

    public enum InputMapMode { WhenFocused, WhenAncestorOfFocused }

    /// <summary>Actions a key can be put to: paste the clipboard text as the active cell's value, or
    /// move to the next row (after the last row, to the first row of the next column).</summary>
    public enum SpreadActions { ClipboardPasteValues, MoveToNextRowWrap }

    public class Keystroke
    {
        public Keystroke(Keys key, Keys modifiers) { KeyData = key | modifiers; }
        internal Keys KeyData { get; }
    }

    /// <summary>Keys put to actions; the control looks a key up here before handling it itself.</summary>
    public class InputMap
    {
        internal readonly Dictionary<Keys, SpreadActions> Actions = new Dictionary<Keys, SpreadActions>();
        public void Put(Keystroke keystroke, SpreadActions action) { Actions[keystroke.KeyData] = action; }
    }

    public class DefaultFocusIndicatorRenderer { }

    public class DefaultScrollBarRenderer { }

    public class FpScrollBarButtonCollection
    {
        public FpScrollBarButtonCollection(string buttons) { Buttons = buttons; }
        internal string Buttons { get; }
    }

    public class SpreadScrollBar
    {
        public FpScrollBarButtonCollection Buttons { get; set; }
        public string Name { get; set; }
        public DefaultScrollBarRenderer Renderer { get; set; }
    }

    public class SpreadSkin
    {
        internal SpreadSkin(string name) { Name = name; }
        internal string Name { get; }
    }

    public static class DefaultSpreadSkins
    {
        public static readonly SpreadSkin Classic = new SpreadSkin("Classic");
    }

    public class TabStrip
    {
        public TabStripButtonPolicy ButtonPolicy { get; set; }
    }

    /// <summary>A style of a part of the sheet (a header's default style, a corner).</summary>
    public class CellStyle
    {
        public CellHorizontalAlignment HorizontalAlignment { get; set; }
        public CellVerticalAlignment VerticalAlignment { get; set; }
        public System.Drawing.Color NoteIndicatorColor { get; set; }
        public string Parent { get; set; }
        public CellType.BaseCellType CellType { get; set; }
    }
}
