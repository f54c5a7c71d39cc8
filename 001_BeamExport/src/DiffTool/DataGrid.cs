/*
 * Stores a grid line's name and its two end points. enumAxisXY classifies the line by its
 * direction, reporting X when the line runs parallel to the Y axis, Y when it runs parallel to the
 * X axis, and None otherwise.
 */
using BeamExport;
using DiffCommon;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// グリッドのデータクラス
	/// </summary>
	public class DataGrid : ElementData
	{
		#region private変数
		// 通り芯名称
		private string gridName;
		// 始点コード
		private Vector3 startPosition;
		// 終点コード
		private Vector3 endPosition;
		#endregion

		#region 関数

		#region プロパティ

		/// <summary>
		/// 通り芯がY軸に平行であればX、X軸に平行であればY、それ以外はNone
		/// </summary>
		public EnumAxisXY enumAxisXY
		{
			get
			{
				// A grid running from (0,0,0) to (0,5000,0) gives direction (0,1,0), whose cross
				// product with BasisY has length 0, so the result is X. The tolerance 0.001
				// applies to the length of the unit-vector cross product.
				Vector3 vector = (this.endPosition - this.startPosition).Normalized();
				if (vector.Cross(Vector3.BasisY).Length() < 0.001)
					return EnumAxisXY.X;
				else if (vector.Cross(Vector3.BasisX).Length() < 0.001)
					return EnumAxisXY.Y;
				else
					return EnumAxisXY.None;
			}
		}

		/// <summary>
		/// 通り芯の名称を返す
		/// </summary>
		public string GridName
		{
			get { return this.gridName; }
			set { this.gridName = value; }
		}

		/// <summary>
		/// 通り芯の始点を返す
		/// </summary>
		public Vector3 StartPosition
		{
			get { return this.startPosition; }
			set { this.startPosition = value; }
		}

		/// <summary>
		/// 通り芯の終点を返す
		/// </summary>
		public Vector3 EndPosition
		{
			get { return this.endPosition; }
			set { this.endPosition = value; }
		}
		#endregion

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="tag">タグ</param>
		/// <param name="id">ID</param>
		/// <param name="floorIndex">階Index</param>
		/// <param name="_gridName">通り芯名称</param>
		/// <param name="_startPosition">通り芯の始点</param>
		/// <param name="_endPosition">通り芯の終点</param>
		public DataGrid(string tag, string guid, string id, int floorIndex, string _gridName, Vector3 _startPosition, Vector3 _endPosition)
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;

			// The end points are stored as passed and are not reordered.
			this.startPosition = _startPosition;
			this.endPosition = _endPosition;

			this.gridName = _gridName;
			this.ProfileType = Data.PROFILETYPE.NoType;
		}
		#endregion
	}
}
