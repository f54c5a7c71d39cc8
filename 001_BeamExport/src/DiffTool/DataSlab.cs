/*
 * Stores a slab outline as SlabPoint objects, plus thickness, level, grid range and category data.
 * Both the constructor and AddPointsFromLineList pass raw points through _setData, which builds a
 * new list oriented by GeometryUtil.GetTurnDirection. Assigning Positions directly skips that
 * orientation step. Clone copies each SlabPoint so that the copy's outline can change without
 * touching the original, and TypeName joins the floor name with the ID.
 */
using BeamExport;
using DiffCommon;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// スラブのデータクラス
	/// </summary>
	public class DataSlab : ElementData
	{
		#region private変数
		/// <summary>
		/// ポイントのリスト
		/// </summary>
		private List<SlabPoint> positions;

		/// <summary>
		/// スラブの厚み
		/// </summary>
		private double thickness;

		/// <summary>
		/// スラブの基準レベル
		/// </summary>
		private double level;


        /// <summary>
        /// スタートのグリッドX
        /// </summary>
        private int startGridX;

        /// <summary>
        /// スタートのグリッドY
        /// </summary>
        private int startGridY;

        /// <summary>
        /// 終了のグリッドX
        /// </summary>
        private int endGridX;

        /// <summary>
        /// 終了のグリッドY
        /// </summary>
        private int endGridY;

        /// <summary>
        /// The usage and category values are assigned only through their properties, and the
        /// constructor sets wallCategory to UnKnown.
        /// </summary>
        private Data.WAY way; // 用途名
		/// <summary>
		/// 壁の属性
		/// </summary>
		private Data.WALLCATEGORY wallCategory;


		/// <summary>
		/// 部材種類
		/// </summary>
		private Data.ELEMENT_TYPE element_Type;

		//法線方向が点列と逆かを判定するフラグ
		private bool normalSwapFlag;

		//鉄骨の場合の情報
		private int memberID;
		/// <summary>
		/// Both IDs are set to 0 by the constructor and change only through MemberID and SectionID.
		/// </summary>
		private int sectionID;

        #endregion

        #region 関数
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="id"></param>
        /// <param name="floorIndex"></param>
        /// <param name="_positions"></param>
        /// <param name="_thickness"></param>
        /// <param name="_level"></param>
        /// <param name="structureType"></param>
        public DataSlab(string tag, string guid, string id, int floorIndex, List<Vector3> _positions, double _thickness, double _level, Data.STRUCTURE_TYPE structureType)
        {
            this.Tag = tag;
            this.GUID = guid;
            this.ID = id;
            this.FloorIndex = floorIndex;

            // The outline passes through _setData, so the stored order may be the reverse of
            // _positions.
            this._setData(_positions);

            this.thickness = _thickness;
            this.level = _level;

            // The category is UnKnown and the profile RC, while the structure type comes from the
            // caller.
            this.wallCategory = Data.WALLCATEGORY.UnKnown;
            this.ProfileType = Data.PROFILETYPE.RC;
            this.StructureType = structureType;

            // Nothing in this class sets the flag to true; only SwapFlag can change it.
            this.normalSwapFlag = false;

            this.memberID = 0;
            this.sectionID = 0;
        }

        /// <summary>
        /// 厚さを返す
        /// </summary>
        public double Thickness
        {
            get { return this.thickness; }
            set { this.thickness = value; }
        }

        /// <summary>
        /// レベルを返す
        /// </summary>
        public double Level
        {
            get { return this.level; }
            set { this.level = value; }
        }

        /// <summary>
        /// ポイントのリストを返す
        /// </summary>
		public List<SlabPoint> Positions
        {
            // The setter stores the given list as it is, with no orientation check.
            get { return this.positions; }
            set { this.positions = value; }
        }

        /// <summary>
        /// スタートのグリッドXを返す
        /// </summary>
        public int StartGridX
        {
            get { return this.startGridX; }
            set { this.startGridX = value; }
        }

        /// <summary>
        /// スタートのグリッドYを返す
        /// </summary>
        public int StartGridY
        {
            get { return this.startGridY; }
            set { this.startGridY = value; }
        }

        /// <summary>
        /// 終了のグリッドXを返す
        /// </summary>
        public int EndGridX
        {
            get { return this.endGridX; }
            set { this.endGridX = value; }
        }

        /// <summary>
        /// 終了のグリッドYを返す
        /// </summary>
        public int EndGridY
        {
            get { return this.endGridY; }
            set { this.endGridY = value; }
        }

        /// <summary>
        /// 壁の用途を返す
        /// </summary>
        public Data.WAY WAY
        {
			get { return this.way; }
			set { this.way = value; }
		}

        /// <summary>
        /// 壁の属性を返す
        /// </summary>
		public Data.WALLCATEGORY WallCategory
		{
			get { return this.wallCategory; }
			set { this.wallCategory = value; }
		}

        /// <summary>
        /// 要素タイプを返す
        /// </summary>
		public Data.ELEMENT_TYPE Element_Type
		{
			get { return this.element_Type; }
			set { this.element_Type = value; }
		}

        /// <summary>
        /// 法線方向が点列と逆かを判定するフラグを返す
        /// </summary>
        public bool SwapFlag
		{
			get { return this.normalSwapFlag; }
			set { this.normalSwapFlag = value; }
		}

        /// <summary>
        /// インデックスを返す
        /// </summary>
        public int MemberID
		{
			get { return this.memberID; }
			set { this.memberID = value; }
		}

        /// <summary>
        /// シェイプインデックスを返す
        /// </summary>
		public int SectionID
		{
			get { return this.sectionID; }
			set { this.sectionID = value; }
		}

        /// <summary>
        /// 線リストの始点からポイントを設定する
        /// </summary>
        /// <param name="lineList">線リスト</param>
		public void AddPointsFromLineList(List<Line> lineList)
		{
			// Only each line's start point is used, so a closed loop of N lines gives N points.
			// The result replaces any previous outline.
			List<Vector3> positions = new List<Vector3>();
			foreach (Line line in lineList)
			{
				positions.Add(line.Start.Clone());
			}
			this._setData(positions);
		}

		/// <summary>
		/// シーケンスを格納
		/// </summary>
		/// <param name="positions"></param>
		private void _setData(List<Vector3> positions)
		{
			// A new list is always built, so earlier points are discarded.
			this.positions = new List<SlabPoint>();

			// 点列の回転方向が1であれば、順に格納
			if (GeometryUtil.GetTurnDirection(positions) == 1)
			{
				// A result of 1 keeps the input order; any other value reverses it, so [A,B,C]
				// becomes [C,B,A].
				for (int i = 0; i < positions.Count; i++)
				{
					this.positions.Add(new SlabPoint(positions[i]));
				}
			}
			// それ以外は、逆順に格納
			else
			{
				for (int i = positions.Count - 1; i >= 0; i--)
				{
					this.positions.Add(new SlabPoint(positions[i]));
				}
			}
		}


		/// <summary>
		/// ディープコピー関数
		/// </summary>
		/// <returns></returns>
		public DataSlab Clone()
		{
			// Positions is replaced by a new list of SlabPoint.Clone copies, so the clone's
			// outline can be edited apart from the original.
			DataSlab clone = this.MemberwiseClone() as DataSlab;

			clone.positions = new List<SlabPoint>();
			// With a null outline, the clone gets an empty list rather than null.
			if (this.positions != null)
			{
				foreach (SlabPoint X in this.positions)
				{
					clone.Positions.Add(X.Clone());
				}
			}

			return clone;
		}

		/// <summary>
		/// 階のNameを返す
		/// </summary>
		public string FloorName
		{
			get
			{
				// A missing floor name becomes an empty string.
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
				// Unlike DataBeam.TypeName, this always prefixes the floor name, giving FloorName
				// + ID.
				return this.FloorName + this.ID;
			}
		}
		#endregion
	}


}
