/*
 * Stores one door's size, its position along the host element, its bottom height and the Tag of
 * the owning partition wall. The constructor only copies these values and marks the profile type
 * NoType.
 */
using BeamExport;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// 扉のデータクラス
	/// </summary>
	public class DataDoor : ElementData
	{
		#region private変数
		// 幅
		private double width;
		// 高さ
		private double height;
		// 位置
		private double position;
		// 下端 (地上0とした時)
		private double bottom;
		//間仕切り壁との接続タグ
		private string ownerTag;

		//鉄骨の場合の情報
		private int memberID;
		/// <summary>
		/// No constructor sets memberID or sectionID, so both stay 0 until assigned through
		/// MemberID and SectionID.
		/// </summary>
		private int sectionID;
        #endregion

        #region プロパティ

        /// <summary>
        /// 扉の幅を返す
        /// </summary>
        public double Width
		{
			get { return this.width; }
			set { this.width = value; }
		}

		/// <summary>
		/// 扉の高さを返す
		/// </summary>
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// 扉の位置を返す
		/// </summary>
		public double Position
		{
			get { return this.position; }
			set { this.position = value; }
		}

		/// <summary>
		/// 扉の下端を返す
		/// </summary>
		public double Bottom
		{
			get { return this.bottom; }
			set { this.bottom = value; }
		}

		//間仕切り壁との接続タグを返す
		public string OwnerTag
		{
			get { return this.ownerTag; }
			set { this.ownerTag = value; }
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
		/// <param name="tag">扉のTag</param>
		/// <param name="_ownerTag">扉を取り付ける壁のTag</param>
		/// <param name="floorIndex">扉を設置する階のIndex</param>
		/// <param name="_width">扉の幅</param>
		/// <param name="_height">扉の高さ</param>
		/// <param name="_position">扉の原点（床からの高さ）</param>
		/// <param name="_bottom">扉の下端（地上からの高さ）</param>
		public DataDoor(string tag, string _ownerTag, string guid, string id, int floorIndex, double _width, double _height, double _position, double _bottom)
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;

			// OwnerTag links the door to its wall by Tag string only, and no object reference is
			// kept.
			this.ownerTag = _ownerTag;

			this.width = _width;
			this.height = _height;
			// Position is measured from the floor and bottom from ground zero, per the parameter
			// docs, and both are stored without conversion.
			this.position = _position;
			this.bottom = _bottom;

			// NoType marks the door as having no RC or steel profile.
			this.ProfileType = Data.PROFILETYPE.NoType;
		}
		#endregion
	}
}
