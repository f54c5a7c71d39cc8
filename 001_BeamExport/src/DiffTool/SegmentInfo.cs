/*
 * Holds one segment's length, its start and end widths and heights, and an int profile attribute,
 * all set by the constructor; ProfileAttr defaults to 0, and the fields remain writable.
 */
namespace DiffTool
{
	public class SegmentInfo
	{
		internal double Length;
		internal double WidthStart;
		internal double WidthEnd;
		internal double HeightStart;
		internal double HeightEnd;
		internal int ProfileAttr;
		public SegmentInfo(double _Length, double _Width_Start, double _Width_End, double _Height_Start, double _Height_End, int _profileAttr = 0)
		{
			this.Length = _Length;
			this.WidthStart = _Width_Start;
			this.WidthEnd = _Width_End;
			this.HeightStart = _Height_Start;
			this.HeightEnd = _Height_End;
			this.ProfileAttr = _profileAttr;
		}
	}
}
