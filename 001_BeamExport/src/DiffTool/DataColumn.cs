/*
 * Represents one column between a Bottom and a Top point, with z-only offsets, section size and
 * slant data. The constructor chosen fixes StructureType: BASIC for a rectangle, CIRCLE for a
 * single size, and PROFILE for a steel section read from a ProfileInfo. Kind, Shape, Width and
 * Height all derive from that choice. FloorName and TypeName read DataRegistry.levelAttributes
 * through GetAttributeName, so that table must be assigned before either is read. Clone copies the
 * Vector3 members, so a copy's points can change without affecting the source.
 */
using DiffCommon;

using BeamExport;

namespace DiffTool
{
	public class DataColumn : ElementData
	{
		public Vector3 Bottom;
		public Vector3 Top;
		/// <summary>
		/// Raw section size, read through Width and Height, which map non-positive values to 0.
		/// </summary>
		private double width;
		private double height;
		private Vector3 offsetBottom;
		private Vector3 offsetTop;
		public double Angle;
		private int sectionId;
		public int IsSlanted;
		public double SlantAngle;
		public double SlantDirectionAngle;
		public int CoreAnchor;
		public double ColumnHeight;
		public int RelativeTopStory;
		/// <summary>
		/// Rectangular column: width and height are kept separately, ProfileType is RC and
		/// StructureType is BASIC.
		/// </summary>
		public DataColumn(string tag, string guid, string id, int floorIndex, Vector3 _bottom, Vector3 _top, double _bottomOffset_z, double _topOffset_z, double _width, double _height, double _angle, int isSlanted, double slantAngle, double slantDirectionAngle, int coreAnchor, double columnHeight, int relativeTopStory)
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this.Bottom = _bottom;
			this.Top = _top;
			this.offsetBottom = new Vector3(0.0, 0.0, _bottomOffset_z);
			this.offsetTop = new Vector3(0.0, 0.0, _topOffset_z);
			this.Angle = _angle;
			this.width = _width;
			this.height = _height;
			this.ProfileType = Data.PROFILETYPE.RC;
			this.StructureType = Data.STRUCTURE_TYPE.BASIC;
			this.sectionId = 0;
			this.IsSlanted = isSlanted;
			this.SlantAngle = slantAngle;
			this.SlantDirectionAngle = slantDirectionAngle;
			this.CoreAnchor = coreAnchor;
			this.ColumnHeight = columnHeight;
			this.RelativeTopStory = relativeTopStory;
		}
		/// <summary>
		/// Single-size column: _height fills both width and height, and StructureType CIRCLE makes
		/// Shape print one value.
		/// </summary>
		public DataColumn(string tag, string guid, string id, int floorIndex, Vector3 _bottom, Vector3 _top, double _bottomOffset_z, double _topOffset_z, double _height, double _angle, int isSlanted, double slantAngle, double slantDirectionAngle, int coreAnchor, double columnHeight, int relativeTopStory)
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this.Bottom = _bottom;
			this.Top = _top;
			this.offsetBottom = new Vector3(0.0, 0.0, _bottomOffset_z);
			this.offsetTop = new Vector3(0.0, 0.0, _topOffset_z);
			this.Angle = _angle;
			this.width = _height;
			this.height = _height;
			this.ProfileType = Data.PROFILETYPE.RC;
			this.StructureType = Data.STRUCTURE_TYPE.CIRCLE;
			this.sectionId = 0;
			this.IsSlanted = isSlanted;
			this.SlantAngle = slantAngle;
			this.SlantDirectionAngle = slantDirectionAngle;
			this.CoreAnchor = coreAnchor;
			this.ColumnHeight = columnHeight;
			this.RelativeTopStory = relativeTopStory;
		}
		/// <summary>
		/// ProfileType comes from _profileType, while width and height come from
		/// _profileInfo.ProfileType; the two are not checked against each other.
		/// </summary>
		public DataColumn(string tag, string guid, string id, int floorIndex, Data.PROFILETYPE _profileType, Vector3 _bottom, Vector3 _top, double _bottomOffset_z, double _topOffset_z, ProfileInfo _profileInfo, double _angle, int isSlanted, double slantAngle, double slantDirectionAngle, int coreAnchor, double columnHeight, int relativeTopStory, string name = "")
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this.ProfileInfo = _profileInfo;
			this.Bottom = _bottom;
			this.Top = _top;
			this.offsetBottom = new Vector3(0.0, 0.0, _bottomOffset_z);
			this.offsetTop = new Vector3(0.0, 0.0, _topOffset_z);
			this.Angle = _angle;
			if (_profileInfo != null)
			{
				// Only H, Box, Pipe and the cross/X/Y types set the size; for any other profile
				// type, width and height stay 0. For example, an H with Depth 400 and FlangeWidth
				// 200 gives width 400 and height 200, while a Pipe with FlangeWidth 300 gives 300
				// for both.
				switch (_profileInfo.ProfileType)
				{
				case Data.PROFILETYPE.H:
				case Data.PROFILETYPE.Box:
					this.width = _profileInfo.Depth;
					this.height = _profileInfo.FlangeWidth;
					break;
				case Data.PROFILETYPE.Pipe:
					this.width = _profileInfo.FlangeWidth;
					this.height = _profileInfo.FlangeWidth;
					break;
				case Data.PROFILETYPE.Cross:
				case Data.PROFILETYPE.XHUT:
				case Data.PROFILETYPE.XHDT:
				case Data.PROFILETYPE.YHRT:
				case Data.PROFILETYPE.YHLT:
					this.width = _profileInfo.Depth;
					this.height = _profileInfo.DepthY;
					break;
				}
			}
			else
			{
				// With no profile, a placeholder holding only the given name is stored.
				// ProfileInfo is therefore non-null afterwards, and Shape returns that name. The
				// placeholder's ProfileType is NoType and its sizes are 0.
				_profileInfo = new ProfileInfo(name);
				this.ProfileInfo = _profileInfo;
			}
			this.ProfileType = _profileType;
			this.StructureType = Data.STRUCTURE_TYPE.PROFILE;
			this.sectionId = 0;
			this.IsSlanted = isSlanted;
			this.SlantAngle = slantAngle;
			this.SlantDirectionAngle = slantDirectionAngle;
			this.CoreAnchor = coreAnchor;
			this.ColumnHeight = columnHeight;
			this.RelativeTopStory = relativeTopStory;
		}
		public double Width
		{
			get
			{
				// The negated comparison also catches NaN, so negative, zero and NaN sizes all
				// read as 0.
				if (!(this.width > 0.0))
				{
					return 0.0;
				}
				return this.width;
			}
		}
		public double Height
		{
			get
			{
				if (!(this.height > 0.0))
				{
					return 0.0;
				}
				return this.height;
			}
		}
		public Vector3 OffsetBottom
		{
			get
			{
				return this.offsetBottom;
			}
			set
			{
				this.offsetBottom = value;
			}
		}
		public Vector3 OffsetTop
		{
			get
			{
				return this.offsetTop;
			}
			set
			{
				this.offsetTop = value;
			}
		}
		public int SectionID
		{
			get
			{
				return this.sectionId;
			}
			set
			{
				this.sectionId = value;
			}
		}
		public DataColumn Clone()
		{
			// MemberwiseClone copies fields shallowly. The four Vector3 members are then replaced
			// with their Clone() results, while other references such as ProfileInfo stay shared
			// with the original. Null points are left null.
			DataColumn dataColumn = MemberwiseClone() as DataColumn;
			if (this.Top != null)
			{
				dataColumn.Top = this.Top.Clone();
			}
			if (this.Bottom != null)
			{
				dataColumn.Bottom = this.Bottom.Clone();
			}
			if (this.offsetBottom != null)
			{
				dataColumn.offsetBottom = this.offsetBottom.Clone();
			}
			if (this.offsetTop != null)
			{
				dataColumn.offsetTop = this.offsetTop.Clone();
			}
			return dataColumn;
		}
		public EnumKind Kind
		{
			get
			{
				// CIRCLE, BASIC and every other non-PROFILE type report RC.
				if (this.StructureType != Data.STRUCTURE_TYPE.PROFILE)
				{
					return EnumKind.RC;
				}
				return EnumKind.S;
			}
		}
		public string Shape
		{
			get
			{
				switch (this.StructureType)
				{
				case Data.STRUCTURE_TYPE.BASIC:
					return string.Format(StringTable.bsy(), this.Width, this.Height);
				case Data.STRUCTURE_TYPE.CIRCLE:
					return string.Format(StringTable.bsz(), this.Width);
				case Data.STRUCTURE_TYPE.PROFILE:
					return this.ProfileInfo.Name;
				}
				// COMPOSIT and NONE fall through to the empty string.
				return "";
			}
		}
		public string FloorName
		{
			get
			{
				// ?? covers a stored AttributeStruct whose name is null.
				return DataRegistry.GetAttributeName(this.FloorIndex) ?? "";
			}
		}
		public string TypeName
		{
			get
			{
				// When FloorIndex has no level entry, this is just ID.
				return this.FloorName + this.ID;
			}
		}
	}
}
