using BeamExport;
using DiffCommon;
using System.ComponentModel;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// オブジェクトのデータクラス
	/// </summary>
	public class DataObject : ElementData
	{
		#region private変数
		// ライブラリ名
		internal string libraryName;

		// X比
		private double xRatio;
		// Y比
		private double yRatio;

		// 配置点オフセット
		private Vector3 position;

		// 配置高さ
		private double level;

		// 回転角
		private double angle;


		//鉄骨の場合の情報
		private int memberID;
		/// <summary>
		/// memberID and sectionID are set to 0 in the constructor and are not used elsewhere in
		/// this class.
		/// </summary>
		private int sectionID;
        #endregion

        #region プロパティ

        /// <summary>
        /// X比を返す
        /// </summary>
        public double XRatio
		{
			get { return this.xRatio; }
			set { this.xRatio = value; }
		}

		/// <summary>
		/// Y比を返す
		/// </summary>
		public double YRatio
		{
			get { return this.yRatio; }
			set { this.yRatio = value; }
		}

		/// <summary>
		/// 配置座標を返す
		/// </summary>
		public Vector3 Position
		{
			get { return this.position; }
			set { this.position = value; }
		}

		/// <summary>
		/// 配置高さを返す
		/// </summary>
		public double Level
		{
			get { return this.level; }
			set { this.level = value; }
		}

		/// <summary>
		/// 回転角を返す
		/// </summary>
		public double Angle
		{
			get { return this.angle; }
			set { this.angle = value; }
		}


		public int MemberID
		{
			get { return this.memberID; }
			set { this.memberID = value; }
		}

		public int SectionID
		{
			get { return this.sectionID; }
			set { this.sectionID = value; }
		}

		#endregion
		#region 関数

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="tag">タグ</param>
		/// <param name="id">ID</param>
		/// <param name="floorIndex">階Index</param>
		/// <param name="_libName">ライブラリ名</param>
		/// <param name="_xRatio">X比</param>
		/// <param name="_yRatio">Y比</param>
		/// <param name="_position">配置計測点</param>
		/// <param name="_level">配置高さ</param>
		/// <param name="_angle">回転角</param>
		public DataObject(string tag, string guid, string id, int floorIndex, string _libName, double _xRatio, double _yRatio, Vector3 _position, double _level, double _angle)
		{
			// Position is stored by reference, with no copy, and this class has no Clone.
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this.angle = _angle;

			this.xRatio = _xRatio;
			this.yRatio = _yRatio;
			this.position = _position;
			this.level = _level;
			this.libraryName = _libName;

			// Placed library objects carry no section profile, so the type is NoType.
			this.ProfileType = Data.PROFILETYPE.NoType;

			this.memberID = 0;
			this.sectionID = 0;
		}
        #endregion
    }
}
