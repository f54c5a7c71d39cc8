// Stand-in for the FarPoint.Win.Spread grid, which is not served: the cell types BeamExport sets,
// written from its calls. A cell type turns the text typed or set into the cell's value and the
// value into the text shown; the check box type also makes the cell a check box on the screen.
using System;
using System.Globalization;
using FarPoint.Win.SuperEdit;

namespace FarPoint.Win.Spread.CellType
{
    public abstract class BaseCellType
    {
        /// <summary>The value that the text stands for; by default the text itself.</summary>
        internal virtual object Parse(string text) => text;

        /// <summary>The text shown for the value; null shows as "".</summary>
        internal virtual string Format(object value) => Convert.ToString(value, CultureInfo.CurrentCulture) ?? "";
    }

    /// <summary>Plain text. Multiline or WordWrap cells wrap their text on the screen.</summary>
    public class TextCellType : BaseCellType
    {
        public bool WordWrap { get; set; }
        public bool Multiline { get; set; }
        public int MaxLength { get; set; } = int.MaxValue;

        internal override object Parse(string text) =>
            text != null && text.Length > MaxLength ? text.Substring(0, MaxLength) : text;
    }

    /// <summary>A check box; its value is a bool.</summary>
    public class CheckBoxCellType : BaseCellType
    {
        public string Caption { get; set; } = "";

        internal override object Parse(string text) => bool.TryParse(text, out var b) && b;
    }

    /// <summary>A number held as a double within MinimumValue..MaximumValue, shown with
    /// DecimalPlaces decimals when FixedPoint is set.</summary>
    public class NumberCellType : BaseCellType
    {
        public AcceptsArrowKeys AcceptsArrowKeys { get; set; }
        public int DecimalPlaces { get; set; }
        public double MaximumValue { get; set; } = double.MaxValue;
        public double MinimumValue { get; set; } = double.MinValue;
        public bool FixedPoint { get; set; }

        internal override object Parse(string text)
        {
            if (!double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out var d)) return null;
            return Math.Max(MinimumValue, Math.Min(MaximumValue, d));
        }

        internal override string Format(object value)
        {
            if (!(value is IConvertible) || value is string || value is bool) return base.Format(value);
            var d = Convert.ToDouble(value, CultureInfo.CurrentCulture);
            return FixedPoint ? d.ToString("F" + DecimalPlaces, CultureInfo.CurrentCulture) : d.ToString(CultureInfo.CurrentCulture);
        }
    }

    public class ComboBoxCellType : BaseCellType
    {
        public string[] Items { get; set; } = new string[0];
        public AcceptsArrowKeys AcceptsArrowKeys { get; set; }
        public ListAlignment ListAlignment { get; set; }
        public int MaxDrop { get; set; }
        public bool Editable { get; set; }
        public DropDownOptions DropDownOptions { get; set; }
    }

    public enum RadioOrientation { Horizontal, Vertical }

    public class MultiOptionCellType : BaseCellType
    {
        public string[] Items { get; set; } = new string[0];
        public RadioOrientation Orientation { get; set; }
    }

    /// <summary>Any value; one that can be formatted is shown through FormatString.</summary>
    public class GeneralCellType : BaseCellType
    {
        public string FormatString { get; set; }

        internal override string Format(object value) =>
            value is IFormattable f && !string.IsNullOrEmpty(FormatString) ? f.ToString(FormatString, CultureInfo.CurrentCulture) : base.Format(value);
    }
}
