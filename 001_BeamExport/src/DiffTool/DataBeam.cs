/*
 * Holds one beam's endpoints, vertical end offsets, section sizes, haunch and slant settings, and
 * IFC-derived names. Every constructor with arguments stores the endpoints through _setData. The
 * tagged constructors then use its returned flag to decide which Z offset goes to which end, and
 * take sizes either from plain numbers or from a three-entry ProfileInfo array. The StructureType
 * they set decides how Shape formats the section. IfcTypeName, read from the IFCProperties
 * dictionary on ElementData, drives IsBeam, IsBrace and TypeName. IsSame and IsSameOnPlane compare
 * endpoints within a tolerance, and clone copies the beam with its own start and end points.
 */
using BeamExport;
using DiffCommon;
using System;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// 梁のデータクラス
	/// </summary>
	public class DataBeam : ElementData
	{
		#region private変数
		// スタートのポイント
		private Vector3 start;
		// エンドのポイント
		private Vector3 end;

		// スタートのオフセット
		private Vector3 offsetStart;
		// エンドのオフセット
		private Vector3 offsetEnd;

		// 梁せい
		private double height;
		// 梁幅
		private double width;

        // 梁幅（Start側）
        private double width_start;
        // 梁幅（End側）
        private double width_end;

        // 梁せい（Start側）
        private double height_start;
        // 梁せい（End側）
        private double height_end;

		// 回転角
		private double angle;

		// ハンチ高Start
		private double haunch_start;
		// ハンチ高End
		private double haunch_end;

		// 鉄骨の場合はオブジェクトのIndexを持つ
		public int memberID;
		/// <summary>
		/// Both IDs are public fields that each constructor with arguments sets to 0, so any other
		/// value must be assigned after construction.
		/// </summary>
		public int sectionID;

		// 梁符号
		private int steelNo;

		// ハンチがあるか
		private bool isHaunch = false;

		// Haunchがドロップハンチか
		private bool isDropHaunch = false;

		// 2部材であるか
		private bool hasTwoSection = false;

		// 梁の部材属性
		private Data.BEAMCATEGORY beamCategory;

        /// <summary>
        /// 斜梁かの判定
        /// </summary>
        /// 0：通常梁
        /// 1:傾斜梁（全体の傾きを使用）
        /// 2：傾斜梁（長さをVDで取得）
        public int IsSlanted;

        /// <summary>
        /// 斜梁の時の角度
        /// </summary>
        public double SlantAngle;
        #endregion

        #region プロパティ

        /// <summary>
        /// 梁の部材属性（梁か母屋か否か）
        /// </summary>
		public Data.BEAMCATEGORY BeamCategory
		{
			// Only the three-argument constructor takes a category; the tagged constructors all
			// set UnKnown.
			get { return this.beamCategory; }
			set { this.beamCategory = value; }
		}

		/// <summary>
		/// 梁幅
		/// </summary>
		public double Width
		{
			// Negative widths read as 0, and so does NaN, because NaN > 0 is false; a width of -5
			// is reported as 0.
			get { return this.width > 0 ? this.width : 0; }
		}

		/// <summary>
		/// 梁せい
		/// </summary>
		public double Height
		{
			// Uses the same clamp as Width, so a negative or NaN height reads as 0 and Shape never
			// prints a negative size.
			get { return this.height > 0 ? this.height : 0; }
		}

		/// <summary>
		/// ハンチ高（Start側）
		/// </summary>
		public double Haunch_start
		{
			// No constructor sets the haunch heights, so they stay 0 until assigned through these
			// properties.
			get { return this.haunch_start; }
			set { this.haunch_start = value; }
		}

		/// <summary>
		/// ハンチ高（End側）
		/// </summary>
		public double Haunch_end
		{
			get { return this.haunch_end; }
			set { this.haunch_end = value; }
		}

		/// <summary>
		/// 始点オフセット
		/// </summary>
		public Vector3 OffsetStart
		{
			get { return this.offsetStart; }
			set { this.offsetStart = value; }
		}

		/// <summary>
		/// 終点オフセット
		/// </summary>
		public Vector3 OffsetEnd
		{
			get { return this.offsetEnd; }
			set { this.offsetEnd = value; }
		}

		/// <summary>
		/// 梁符号
		/// </summary>
		public int SteelNo
		{
			get { return this.steelNo; }
			set { this.steelNo = value; }
		}

		/// <summary>
		/// ハンチがあるか
		/// </summary>
		public bool IsHaunch
		{
			get { return this.isHaunch; }
			set { this.isHaunch = value; }
		}

		/// <summary>
		/// Haunchがドロップハンチか
		/// </summary>
		public bool IsDropHaunch
		{
			get { return this.isDropHaunch; }
			set { this.isDropHaunch = value; }
		}

		/// <summary>
		/// 2部材であるか
		/// </summary>
		public bool HasTwoSection
		{
			get { return this.hasTwoSection; }
			set { this.hasTwoSection = value; }
		}

        #endregion

        #region 梁用プロパティー
        /// <summary>
        /// 始点
        /// </summary>
        public Vector3 Start
		{
			get { return this.start; }
			set { this.start = value; }
		}

		/// <summary>
		/// 終点
		/// </summary>
		public Vector3 End
		{
			get { return this.end; }
			set { this.end = value; }
		}

		/// <summary>
		/// No constructor sets the column links, and clone leaves them as MemberwiseClone copied
		/// them.
		/// </summary>
		public LinkColumn Link_Start { get ;set; }
		public LinkColumn Link_End { get; set; }

        #endregion
        #region 関数
        /// <summary>
        /// Leaves every field at its default; IsSameOnPlane uses such an instance only to hold
        /// flattened endpoints.
        /// </summary>
        public DataBeam()
		{

		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="_start">開始ポイント</param>
		/// <param name="_end">終了ポイント</param>
		/// <param name="_beamCategory">梁の部材属性（梁か母屋か否か）</param>
		public DataBeam(Vector3 _start, Vector3 _end, Data.BEAMCATEGORY _beamCategory)
		{
			// データ設定
			_setData(_start, _end);

			// This constructor sets no Tag, GUID, ID, sizes or offsets, so Width, Height and the
			// offsets keep their defaults.
			this.beamCategory = _beamCategory;
			this.memberID = 0;
			this.sectionID = 0;
        }

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="tag">タグ</param>
		/// <param name="id">ID</param>
		/// <param name="floorIndex">階Index</param>
		/// <param name="_start">開始ポイント</param>
		/// <param name="_end">終了ポイント</param>
		/// <param name="_width">矩形時の梁幅</param>
		/// <param name="_height">矩形時の梁せい</param>
		/// <param name="_offset_start_z">開始解習の配置点オフセット</param>
		/// <param name="_offset_end_z">終了解習の配置点オフセット</param>
		/// <param name="isSlanted">梁が傾斜しているか</param>
		/// <param name="slantAngle">梁が傾斜している場合の角度</param>
		public DataBeam(string tag, string guid, string id, int floorIndex, Vector3 _start, Vector3 _end, double _width, double _height, double _offset_start_z, double _offset_end_z, double _angle, int isSlanted, double slantAngle)
		{
			// Tag, GUID, ID and FloorIndex are kept on ElementData, which every element class
			// shares.
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;

			// データ設定
			bool isStart = _setData(_start, _end);

			// The offsets are vertical only, with X and Y at zero, and the flag from _setData
			// picks which given Z belongs to the stored start.
			if (isStart)
			{
				this.offsetStart = new Vector3(0, 0, _offset_start_z);
				this.offsetEnd = new Vector3(0, 0, _offset_end_z);
			}
			else
			{
				this.offsetStart = new Vector3(0, 0, _offset_end_z);
				this.offsetEnd = new Vector3(0, 0, _offset_start_z);
			}

			// These are the rectangular sizes that Shape prints through the BASIC format, clamped
			// by Width and Height.
			this.width = _width;
			this.height = _height;

			// An RC section of BASIC structure with no haunch, so Shape formats it from width and
			// height.
			this.beamCategory = Data.BEAMCATEGORY.UnKnown;
            this.ProfileType = Data.PROFILETYPE.RC;
            this.StructureType = Data.STRUCTURE_TYPE.BASIC;
            this.isHaunch = false;

			this.memberID = 0;
			this.sectionID = 0;


            // The rotation is stored only in the private field, and this class exposes no property
            // for it.
            this.angle = _angle;

			// IsSlanted takes the 0, 1 or 2 code listed on the field, and SlantAngle is stored as
			// given.
			this.IsSlanted =isSlanted;
			this.SlantAngle = slantAngle;
		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="guid"></param>
		/// <param name="id"></param>
		/// <param name="floorIndex"></param>
		/// <param name="_start">開始ポイント</param>
		/// <param name="_end">終了ポイント</param>
		/// <param name="_width">矩形時の梁幅</param>
		/// <param name="_height">矩形時の梁せい</param>
		/// <param name="_width_start">始点の梁幅</param>
		/// <param name="_height_start">始点の梁せい</param>
		/// <param name="_width_end">終点の梁幅</param>
		/// <param name="_height_end">終点の梁せい</param>
		/// <param name="_offset_start_z">開始解習の配置点オフセット</param>
		/// <param name="_offset_end_z">終了解習の配置点オフセット</param>
		/// <param name="isSlanted">梁が傾斜しているか</param>
		/// <param name="slantAngle">梁が傾斜している場合の角度</param>
		public DataBeam(string tag, string guid, string id, int floorIndex, Vector3 _start, Vector3 _end, double _width, double _height, double _width_start, double _height_start, double _width_end, double _height_end, double _offset_start_z, double _offset_end_z, double _angle, bool _isDropHaunch, bool _hasTwoSection, int isSlanted, double slantAngle)
        {
            // This overload is the RC one for beams with separate start and end sizes, and it
            // stores the same identity and offset data as the plain rectangular one.
            this.Tag = tag;
            this.GUID = guid;
            this.ID = id;
            this.FloorIndex = floorIndex;

            // データ設定
            bool isStart = _setData(_start, _end);

            if (isStart)
            {
                this.offsetStart = new Vector3(0, 0, _offset_start_z);
                this.offsetEnd = new Vector3(0, 0, _offset_end_z);
            }
            else
            {
                this.offsetStart = new Vector3(0, 0, _offset_end_z);
                this.offsetEnd = new Vector3(0, 0, _offset_start_z);
            }

            this.width = _width;
            this.height = _height;

            // The end sizes are stored exactly as passed, with nothing checked against the middle
            // width and height.
            this.width_start = _width_start;
            this.height_start = _height_start;
            this.width_end = _width_end;
            this.height_end = _height_end;

            this.beamCategory = Data.BEAMCATEGORY.UnKnown;
            this.ProfileType = Data.PROFILETYPE.RC;
            this.StructureType = Data.STRUCTURE_TYPE.BASIC;
            // Here isHaunch is set to true whatever sizes are passed, even when the start and end
            // sizes equal the middle ones.
            this.isHaunch = true;

            this.isDropHaunch = _isDropHaunch;
            this.hasTwoSection = _hasTwoSection;

            this.memberID = 0;
            this.sectionID = 0;


            this.angle = _angle;

            this.IsSlanted = isSlanted;
            this.SlantAngle = slantAngle;

		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="tag"></param>
		/// <param name="id"></param>
		/// <param name="floorIndex"></param>
		/// <param name="_start"></param>
		/// <param name="_end"></param>
		/// <param name="_profileInfo">配置位置のプロフィール</param>
		/// <param name="_offset_start_z">開始解習の配置点オフセット</param>
		/// <param name="_offset_end_z">終了解習の配置点オフセット</param>
		/// <param name="_isDropHaunch">ドロップハンチか</param>
		/// <param name="_hasTwoSection">2部材か</param>
		/// <param name="isSlanted">梁が傾斜しているか</param>
		/// <param name="slantAngle">梁が傾斜している場合の角度</param>
        public DataBeam(string tag, string guid, string id, int floorIndex, Vector3 _start, Vector3 _end, Data.PROFILETYPE _profileType, double _offset_start_z, double _offset_end_z, ProfileInfo[] _profileInfo, double _angle, bool _isDropHaunch, bool _hasTwoSection, int isSlanted, double slantAngle)
		{
			// For steel profiles, _profileInfo must hold at least three entries: index 0 is the
			// start section, 1 the middle and 2 the end. A shorter array throws
			// IndexOutOfRangeException.
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this.ProfileType = _profileType;
			// データ設定
			bool isStart = _setData(_start, _end);

			if (isStart)
			{
				this.offsetStart = new Vector3(0, 0, _offset_start_z);
				this.offsetEnd = new Vector3(0, 0, _offset_end_z);
			}
			else
			{
				this.offsetStart = new Vector3(0, 0, _offset_end_z);
				this.offsetEnd = new Vector3(0, 0, _offset_start_z);
			}

            this.beamCategory = Data.BEAMCATEGORY.UnKnown;

			// Profile情報を設定
			this.ProfileInfo = _profileInfo[1];

			// H, Box and Channel take width from Depth and height from FlangeWidth, while Pipe
			// uses FlangeWidth for both. Any other profile type leaves the sizes at 0.
			switch (_profileInfo[1].ProfileType)
			{
				case Data.PROFILETYPE.H:
				case Data.PROFILETYPE.Box:
				case Data.PROFILETYPE.Channel:
					this.width = _profileInfo[1].Depth;
					this.height = _profileInfo[1].FlangeWidth;
					break;
				case Data.PROFILETYPE.Pipe:
					this.width = _profileInfo[1].FlangeWidth;
					this.height = _profileInfo[1].FlangeWidth;
					break;
			}

            // The start section is mapped the same way as the middle one, into width_start and
            // height_start.
            this.ProfileInfo_Start = _profileInfo[0];

			switch (_profileInfo[0].ProfileType)
			{
				case Data.PROFILETYPE.H:
				case Data.PROFILETYPE.Box:
				case Data.PROFILETYPE.Channel:
					this.width_start = _profileInfo[0].Depth;
					this.height_start = _profileInfo[0].FlangeWidth;
					break;
				case Data.PROFILETYPE.Pipe:
					this.width_start = _profileInfo[0].FlangeWidth;
					this.height_start = _profileInfo[0].FlangeWidth;
					break;
			}

            // The end section follows the same mapping, into width_end and height_end.
            this.ProfileInfo_End = _profileInfo[2];
			switch (_profileInfo[2].ProfileType)
			{
				case Data.PROFILETYPE.H:
				case Data.PROFILETYPE.Box:
				case Data.PROFILETYPE.Channel:
					this.width_end = _profileInfo[2].Depth;
					this.height_end = _profileInfo[2].FlangeWidth;
					break;
				case Data.PROFILETYPE.Pipe:
					this.width_end = _profileInfo[2].FlangeWidth;
					this.height_end = _profileInfo[2].FlangeWidth;
					break;
			}
            // PROFILE makes Shape return the middle profile's name instead of formatted sizes.
            this.StructureType = Data.STRUCTURE_TYPE.PROFILE;

			// ハンチが存在したら、TRUE
			if (this.ProfileInfo.Name == this.ProfileInfo_Start.Name && this.ProfileInfo.Name == this.ProfileInfo_End.Name)
			{
				// A haunch is detected only by name: if the start, middle and end profiles are
				// named A, B and A, the names differ and isHaunch becomes true. If all three are
				// A, it stays false.
				this.isHaunch = false;
			}
			else
			{
				this.isHaunch = true;
			}

            // The drop-haunch and two-section flags are stored as passed, with nothing checked
            // against the detected haunch.
            this.isDropHaunch = _isDropHaunch;
            this.hasTwoSection = _hasTwoSection;

            this.memberID = 0;
            this.sectionID = 0;


            this.angle = _angle;

            this.IsSlanted = isSlanted;
            this.SlantAngle = slantAngle;
        }

		/// <summary>
		/// 始点と終点を格納
		/// </summary>
		/// <param name="start">始点</param>
		/// <param name="end">終点</param>
		/// <returns></returns>
		private bool _setData(Vector3 start, Vector3 end)
		{
			// Stores the points in the given order with no reordering, and returns true.
			this.start = start;
			this.end = end;
			return true;
		}

		/// <summary>
		/// StartとEndの再格納
		/// </summary>
		public void SwapPoint()
		{
			// Swaps the start and end points and their offsets through Clone copies. Links, start
			// and end sizes, haunch heights and start and end profiles are not swapped.
			Vector3 temp_start = this.start.Clone();
			Vector3 temp_offsetStart = this.offsetStart.Clone();

			this.start = this.end.Clone();
			this.offsetStart = this.offsetEnd.Clone();

			this.end = temp_start.Clone();
			this.offsetEnd = temp_offsetStart.Clone();
		}

		/// <summary>
		/// 同一の梁だった場合に、TRUEを返す
		/// </summary>
		/// <param name="beam"></param>
		/// <param name="gosa"></param>
		/// <param name="IncludeReverse"></param>
		/// <returns></returns>
		public bool IsSame(DataBeam beam, double gosa, bool IncludeReverse)
		{
			// 完全一致
			if (Math.Abs(this.start.DistanceTo(beam.start)) <= gosa && Math.Abs(this.end.DistanceTo(beam.End)) <= gosa)
			{
				// Forward match: each endpoint must lie within gosa of the same-named endpoint of
				// the other beam.
				return true;
			}

			// 逆に一致
			if (IncludeReverse)
			{
				// Reverse match: with this beam at (0,0,0)-(1000,0,0), another at
				// (1000,0,0)-(0,0,0) and gosa 1, the forward test fails and only this test
				// succeeds.
				if (Math.Abs(this.start.DistanceTo(beam.End)) <= gosa && Math.Abs(this.end.DistanceTo(beam.start)) <= gosa)
				{
					return true;
				}
			}
			// No match is reached both when the points differ and when only the reverse matches
			// but IncludeReverse is false.
			return false;
		}

		/// <summary>
		/// 平面上で同一の梁だった場合に、TRUEを返す
		/// </summary>
		/// <param name="beam"></param>
		/// <param name="gosa"></param>
		/// <param name="IncludeReverse"></param>
		/// <returns></returns>
		public bool IsSameOnPlane(DataBeam beam, double gosa, bool IncludeReverse)
		{
			// Both beams are flattened to Z = 0, so beams that differ only in height or slope
			// compare as equal in plan.
			Vector3 temp_start = new Vector3(this.start.X, this.start.Y, 0);
			Vector3 temp_end = new Vector3(this.end.X, this.end.Y, 0);
			// The other beam's flattened endpoints go into a temporary DataBeam, so the original
			// beam is left unchanged.
			DataBeam temp_beam = new DataBeam();
			temp_beam.Start = new Vector3(beam.Start.X, beam.Start.Y, 0);
			temp_beam.End = new Vector3(beam.End.X, beam.End.Y, 0);
			// 完全一致
			if (Math.Abs(temp_start.DistanceTo(temp_beam.start)) <= gosa && Math.Abs(temp_end.DistanceTo(temp_beam.End)) <= gosa)
			{
				return true;
			}

			// 逆に一致
			if (IncludeReverse)
			{
				// Applies the same reverse test as IsSame, but to the flattened points.
				if (Math.Abs(temp_start.DistanceTo(temp_beam.End)) <= gosa && Math.Abs(temp_end.DistanceTo(temp_beam.start)) <= gosa)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// ディープコピー関数
		/// </summary>
		/// <returns></returns>
		public DataBeam clone()
		{
			DataBeam clone = new DataBeam();
			// MemberwiseClone copies every field, and only start and end are then replaced below
			// with their own Clone results.
			clone = this.MemberwiseClone() as DataBeam;
			// A null endpoint stays null in the copy rather than causing an exception.
			if (this.start != null)
			{
				clone.start = this.start.Clone();
			}
			if (this.end != null)
			{
				clone.end = this.end.Clone();
			}
			return clone;
		}

		/// <summary>
		/// 形状名を返す
		/// </summary>
		public string Shape
		{
			get
			{
				// BASIC and CIRCLE format the clamped sizes with format strings from StringTable;
				// CIRCLE uses Width alone. PROFILE returns the middle profile's name, and any
				// other type yields an empty string.
				switch (this.StructureType)
				{
					case Data.STRUCTURE_TYPE.BASIC:
						return string.Format(StringTable.RectSectionFormat(), this.Width, this.Height);
					case Data.STRUCTURE_TYPE.CIRCLE:
						return string.Format(StringTable.CircleSectionFormat(), this.Width);
					case Data.STRUCTURE_TYPE.PROFILE:
						return this.ProfileInfo.Name;
					default:
						return "";
				}
			}
		}

        /// <summary>
        /// 階のNameを返す
        /// </summary>
        public string FloorName
        {
            get
            {
                // A floor index with no registered name gives an empty string rather than null.
                return DataRegistry.GetAttributeName(this.FloorIndex) ?? "";
            }
        }

        /// <summary>
        /// 種別名を返す
        /// </summary>
        public string TypeName
        {
            get
            {
				// Gives FloorName followed by ID for elements that are not beams and whose IFC
				// type matches neither StringTable value; every other beam gets ID alone.
				if (!this.IsBeam && this.IfcTypeName != StringTable.UnprefixedTypeName() && this.IfcTypeName != StringTable.LoadText_9122_8())
					return this.FloorName + this.ID;

                return this.ID;
			}
        }

        /// <summary>
        /// 梁のCategoryを返す
        /// </summary>
        public string IfcTypeName
        {
            get
            {
                // Looks up the type name in IFCProperties under the key from
                // StringTable.IfcTypeNameKey.
                return IfcPropertyExtensions.Get_IFCProperty_String(this.IFCProperties, StringTable.IfcTypeNameKey());
            }
        }

        /// <summary>
        /// ブレースか
        /// </summary>
        public bool IsBrace
        {
            get
            {
                // This is a brace only when the IFC type name equals StringTable.BraceTypeName
                // exactly.
                return this.IfcTypeName == StringTable.BraceTypeName();
            }
        }

        /// <summary>
        /// 大梁か
        /// </summary>
        public bool IsBeam
        {
            get
            {
                // The element counts as a beam when its IFC type name equals either of two
                // StringTable values.
                return this.IfcTypeName == StringTable.BeamTypeName() || this.IfcTypeName == StringTable.LoadText_9122_8();
            }
        }

        #endregion
    }
}
