/*
 * Describes a member's cross-section: profile type, name, index, X-axis dimensions, a Y-axis set
 * for two-axis types, section height and depth, root radii, concrete extents and coordinate boxes.
 * Each constructor fills only the fields of one shape family and stores dimensions as absolute
 * values. The remaining fields keep their defaults: 0, null, false or NoType. Properties read and
 * write the fields directly with no checks. Duplicate builds a resized copy with a generated name,
 * and SetAdditionalConcrete derives concrete margins from the core and non-core boxes once both
 * are filled. DataColumn reads ProfileType, Depth, FlangeWidth, DepthY and Name.
 */
using System;
using System.Collections.Generic;
using DiffCommon;

using BeamExport;

namespace DiffTool
{
	public class ProfileInfo
	{
		private Data.PROFILETYPE profileType;
		private int index;
		private double flangeWidth;
		private double depth;
		private double thickness1;
		private double thickness2;
		private double radiusX;
		private double sectionHeight;
		private double sectionDepthC;
		private double flangeWidthY;
		private double depthY;
		private double thickness1Y;
		private double thickness2Y;
		private double radiusY;
		private double rootRadius1;
		private double rootRadius2;
		private double additionalConcreteWidth;
		private double additionalConcreteHeight;
		private string type;
		private string typeY;
		private string name;
		private string nameY;
		private bool side;
		private bool isReferenceDirection;
		private List<double> coordsX;
		private List<double> coordsY;
		private Data.ProfileCoord coordsIsCore;
		private Data.ProfileCoord coordsIsNotCore;
		/// <summary>
		/// Leaves every field at its default: ProfileType NoType, sizes 0, strings and lists null.
		/// Duplicate starts from this constructor.
		/// </summary>
		public ProfileInfo()
		{
		}
		/// <summary>
		/// Only the name is set; DataColumn uses this for its placeholder when no profile is given.
		/// </summary>
		public ProfileInfo(string _name)
		{
			this.name = _name;
		}
		/// <summary>
		/// Sets the index and marks the type RC; the name stays null.
		/// </summary>
		public ProfileInfo(int _index)
		{
			this.index = _index;
			this.profileType = Data.PROFILETYPE.RC;
		}
		/// <summary>
		/// _b goes to flangeWidth and _a to depth. Math.Abs drops the sign, so -200 is stored as
		/// 200. side stays false here.
		/// </summary>
		public ProfileInfo(Data.PROFILETYPE _profileType, string _name, int _index, double _b, double _a, double _t1, double _t2, double _r1, string _type)
		{
			this.name = _name;
			this.index = _index;
			this.profileType = _profileType;
			this.flangeWidth = System.Math.Abs(_b);
			this.depth = System.Math.Abs(_a);
			this.thickness1 = System.Math.Abs(_t1);
			this.thickness2 = System.Math.Abs(_t2);
			this.rootRadius1 = System.Math.Abs(_r1);
			this.type = _type;
		}
		/// <summary>
		/// side defaults to true and is set false only for the three Omote brace types.
		/// </summary>
		public ProfileInfo(Data.PROFILETYPE _profileType, string _name, int _index, double _b, double _a, double _t1, double _t2, double _r1, double _r2, string _type)
		{
			this.name = _name;
			this.index = _index;
			this.profileType = _profileType;
			this.flangeWidth = System.Math.Abs(_b);
			this.depth = System.Math.Abs(_a);
			this.thickness1 = System.Math.Abs(_t1);
			this.thickness2 = System.Math.Abs(_t2);
			this.rootRadius1 = System.Math.Abs(_r1);
			this.rootRadius2 = System.Math.Abs(_r2);
			this.type = _type;
			this.side = true;
			if (_profileType == Data.PROFILETYPE.Brace_2C_Omote || _profileType == Data.PROFILETYPE.Brace_2L_Omote || _profileType == Data.PROFILETYPE.Brace_2M_Omote)
			{
				this.side = false;
			}
		}
		/// <summary>
		/// Only depth and thickness1 are set, from _a and _t.
		/// </summary>
		public ProfileInfo(Data.PROFILETYPE _profileType, string _name, int _index, double _a, double _t)
		{
			this.name = _name;
			this.index = _index;
			this.profileType = _profileType;
			this.depth = System.Math.Abs(_a);
			this.thickness1 = System.Math.Abs(_t);
		}
		/// <summary>
		/// Two-axis form: X values fill the plain fields and radiusX, and Y values fill the Y
		/// fields and radiusY. rootRadius1 and rootRadius2 stay 0.
		/// </summary>
		public ProfileInfo(Data.PROFILETYPE _profileType, string _name, string _nameY, int _index, double _bX, double _aX, double _t1X, double _t2X, double _rX, string _typeX, double _bY, double _aY, double _t1Y, double _t2Y, double _rY, string _typeY)
		{
			this.name = _name;
			this.nameY = _nameY;
			this.index = _index;
			this.profileType = _profileType;
			this.flangeWidth = System.Math.Abs(_bX);
			this.depth = System.Math.Abs(_aX);
			this.thickness1 = System.Math.Abs(_t1X);
			this.thickness2 = System.Math.Abs(_t2X);
			this.radiusX = System.Math.Abs(_rX);
			this.type = _typeX;
			this.flangeWidthY = System.Math.Abs(_bY);
			this.depthY = System.Math.Abs(_aY);
			this.thickness1Y = System.Math.Abs(_t1Y);
			this.thickness2Y = System.Math.Abs(_t2Y);
			this.radiusY = System.Math.Abs(_rY);
			this.typeY = _typeY;
		}
		/// <summary>
		/// Stores _h as sectionHeight, _a as depth, _c as sectionDepthC and _t as thickness1.
		/// </summary>
		public ProfileInfo(Data.PROFILETYPE _profileType, string _name, int _index, double _h, double _a, double _c, double _t, string _type)
		{
			this.name = _name;
			this.index = _index;
			this.profileType = _profileType;
			this.sectionHeight = System.Math.Abs(_h);
			this.depth = System.Math.Abs(_a);
			this.sectionDepthC = System.Math.Abs(_c);
			this.thickness1 = System.Math.Abs(_t);
			this.type = _type;
		}
		/// <summary>
		/// Copy with a new width (flange width) and height (depth). The generated name is given
		/// to the copy; this instance keeps its own name.
		/// </summary>
		public ProfileInfo Duplicate(double width, double height)
		{
			// width and height are stored without Math.Abs, unlike in the constructors. index,
			// isReferenceDirection, radiusX, radiusY, the coordinate lists and both coordinate
			// boxes are not copied, so they keep their defaults in the new instance.
			ProfileInfo profileInfo = new ProfileInfo();
			profileInfo.depth = height;
			profileInfo.additionalConcreteHeight = this.additionalConcreteHeight;
			profileInfo.additionalConcreteWidth = this.additionalConcreteWidth;
			profileInfo.depthY = this.depthY;
			profileInfo.flangeWidth = width;
			profileInfo.flangeWidthY = this.flangeWidthY;
			profileInfo.sectionDepthC = this.sectionDepthC;
			profileInfo.sectionHeight = this.sectionHeight;
			// The name format is chosen by two tests: whether the type is Channel, and whether
			// rootRadius1 is zero. The two formats with a radius take rootRadius1 as a fifth
			// argument. Height and width use one number format, and the thicknesses use another.
			if (this.profileType == Data.PROFILETYPE.Channel)
			{
                if (this.rootRadius1 == 0.0)
                {
                    profileInfo.name = string.Format(StringTable.bta(), height.ToString(StringTable.Һ()), width.ToString(StringTable.Һ()), this.thickness1.ToString(StringTable.btb()), this.thickness2.ToString(StringTable.btb()));
                }
                else
                {
                    profileInfo.name = string.Format(StringTable.btc(), height.ToString(StringTable.Һ()), width.ToString(StringTable.Һ()), this.thickness1.ToString(StringTable.btb()), this.thickness2.ToString(StringTable.btb()), this.rootRadius1.ToString(StringTable.btb()));
                }
			}
			else if (this.rootRadius1 == 0.0)
			{
                profileInfo.name = string.Format(StringTable.btd(), height.ToString(StringTable.Һ()), width.ToString(StringTable.Һ()), this.thickness1.ToString(StringTable.btb()), this.thickness2.ToString(StringTable.btb()));
			}
			else
			{
                profileInfo.name = string.Format(StringTable.bte(), height.ToString(StringTable.Һ()), width.ToString(StringTable.Һ()), this.thickness1.ToString(StringTable.btb()), this.thickness2.ToString(StringTable.btb()), this.rootRadius1.ToString(StringTable.btb()));
			}
			// The remaining fields are copied from this instance after the name, so the copy keeps
			// this profile's type, thicknesses, radii and side.
			profileInfo.nameY = this.nameY;
			profileInfo.profileType = this.profileType;
			profileInfo.rootRadius1 = this.rootRadius1;
			profileInfo.rootRadius2 = this.rootRadius2;
			profileInfo.side = this.side;
			profileInfo.thickness1 = this.thickness1;
			profileInfo.thickness1Y = this.thickness1Y;
			profileInfo.thickness2 = this.thickness2;
			profileInfo.thickness2Y = this.thickness2Y;
			profileInfo.type = this.type;
			profileInfo.typeY = this.typeY;
			return profileInfo;
		}
		/// <summary>
		/// Setters store values as given, without the Math.Abs that the constructors apply.
		/// </summary>
		public Data.PROFILETYPE ProfileType
		{
			get
			{
				return this.profileType;
			}
			set
			{
				this.profileType = value;
			}
		}
		public double FlangeWidth
		{
			get
			{
				return this.flangeWidth;
			}
			set
			{
				this.flangeWidth = value;
			}
		}
		public double Depth
		{
			get
			{
				return this.depth;
			}
			set
			{
				this.depth = value;
			}
		}
		public double T1
		{
			get
			{
				return this.thickness1;
			}
			set
			{
				this.thickness1 = value;
			}
		}
		public double T2
		{
			get
			{
				return this.thickness2;
			}
			set
			{
				this.thickness2 = value;
			}
		}
		public double RadiusX
		{
			get
			{
				return this.radiusX;
			}
			set
			{
				this.radiusX = value;
			}
		}
		public double SectionHeight
		{
			get
			{
				return this.sectionHeight;
			}
			set
			{
				this.sectionHeight = value;
			}
		}
		public double SectionDepthC
		{
			get
			{
				return this.sectionDepthC;
			}
			set
			{
				this.sectionDepthC = value;
			}
		}
		public double FlangeWidthY
		{
			get
			{
				return this.flangeWidthY;
			}
			set
			{
				this.flangeWidthY = value;
			}
		}
		public double DepthY
		{
			get
			{
				return this.depthY;
			}
			set
			{
				this.depthY = value;
			}
		}
		public double Thickness1Y
		{
			get
			{
				return this.thickness1Y;
			}
			set
			{
				this.thickness1Y = value;
			}
		}
		public double Thickness2Y
		{
			get
			{
				return this.thickness2Y;
			}
			set
			{
				this.thickness2Y = value;
			}
		}
		public double RadiusY
		{
			get
			{
				return this.radiusY;
			}
			set
			{
				this.radiusY = value;
			}
		}
		public double RootRadius1
		{
			get
			{
				return this.rootRadius1;
			}
			set
			{
				this.rootRadius1 = value;
			}
		}
		public double RootRadius2
		{
			get
			{
				return this.rootRadius2;
			}
			set
			{
				this.rootRadius2 = value;
			}
		}
		public double AdditionalConcreteWidth
		{
			get
			{
				return this.additionalConcreteWidth;
			}
			set
			{
				this.additionalConcreteWidth = value;
			}
		}
		public double AdditionalConcreteHeight
		{
			get
			{
				return this.additionalConcreteHeight;
			}
			set
			{
				this.additionalConcreteHeight = value;
			}
		}
		public string Type
		{
			get
			{
				return this.type;
			}
			set
			{
				this.type = value;
			}
		}
		public string TypeY
		{
			get
			{
				return this.typeY;
			}
			set
			{
				this.typeY = value;
			}
		}
		public string Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
			}
		}
		public string NameY
		{
			get
			{
				return this.nameY;
			}
			set
			{
				this.nameY = value;
			}
		}
		public bool Side
		{
			get
			{
				return this.side;
			}
			set
			{
				this.side = value;
			}
		}
		public bool IsReferenceDirection
		{
			get
			{
				return this.isReferenceDirection;
			}
			set
			{
				this.isReferenceDirection = value;
			}
		}
		/// <summary>
		/// Returns the stored list reference itself, which is null unless a setter assigned one;
		/// changes made through it affect this instance.
		/// </summary>
		public List<double> CoordsX
		{
			get
			{
				return this.coordsX;
			}
			set
			{
				this.coordsX = value;
			}
		}
		public List<double> CoordsY
		{
			get
			{
				return this.coordsY;
			}
			set
			{
				this.coordsY = value;
			}
		}
		/// <summary>
		/// ProfileCoord is a struct, so the getter returns a copy. Calling SetValue on the result
		/// does not change this instance; the box must be reassigned through the setter.
		/// </summary>
		public Data.ProfileCoord CoordsIsCore
		{
			get
			{
				return this.coordsIsCore;
			}
			set
			{
				this.coordsIsCore = value;
			}
		}
		public Data.ProfileCoord CoordsIsNotCore
		{
			get
			{
				return this.coordsIsNotCore;
			}
			set
			{
				this.coordsIsNotCore = value;
			}
		}
		/// <summary>
		/// Runs only when all eight coordinates of the two boxes are non-zero; if any is exactly 0,
		/// the earlier concrete values stay unchanged.
		/// </summary>
		public void SetAdditionalConcrete()
		{
			if (System.Math.Abs(this.coordsIsCore.maxX) > 0.0 && System.Math.Abs(this.coordsIsCore.maxY) > 0.0 && System.Math.Abs(this.coordsIsCore.minX) > 0.0 && System.Math.Abs(this.coordsIsCore.minY) > 0.0 && System.Math.Abs(this.coordsIsNotCore.maxX) > 0.0 && System.Math.Abs(this.coordsIsNotCore.maxY) > 0.0 && System.Math.Abs(this.coordsIsNotCore.minX) > 0.0 && System.Math.Abs(this.coordsIsNotCore.minY) > 0.0)
			{
				// Each sum adds the margin on both sides. For example, a core with maxX 0.1 and
				// minX -0.1 inside a non-core box with maxX 0.15 and minX -0.15 gives 0.05 + 0.05
				// = 0.1.
				this.additionalConcreteWidth = this.coordsIsNotCore.maxX - this.coordsIsCore.maxX + (this.coordsIsCore.minX - this.coordsIsNotCore.minX);
				this.additionalConcreteHeight = this.coordsIsNotCore.maxY - this.coordsIsCore.maxY + (this.coordsIsCore.minY - this.coordsIsNotCore.minY);
				// The margins are multiplied by 1000 before rounding, so the 0.1 above becomes
				// 100, which is passed to GeometryUtil.RoundTo with 3.
				this.additionalConcreteWidth = GeometryUtil.RoundTo(this.additionalConcreteWidth * 1000.0, 3);
				this.additionalConcreteHeight = GeometryUtil.RoundTo(this.additionalConcreteHeight * 1000.0, 3);
			}
		}
	}
}
