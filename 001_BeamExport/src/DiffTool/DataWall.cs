using BeamExport;
using DiffCommon;
using System;
using System.Data.SqlTypes;
using System.Linq;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// 壁のデータクラス
	/// </summary>
	public class DataWall : ElementData
	{
		#region private変数
		/// 壁の始点(低い点）
		internal Vector3 startLow;
		/// 壁の終点(低い点）
		internal Vector3 endLow;
		/// 壁の始点(高い点）
		internal Vector3 startHigh;
		/// 壁の終点(高い点）
		internal Vector3 endHigh;

		/// 壁の始点(低い点）のオフセット
		internal Vector3 startLowOffset;
		/// 壁の終点(低い点）のオフセット
		internal Vector3 endLowOffset;
		/// 入力時の壁の始点(低い点）
		internal Vector3 startEdge;
		/// 入力時の壁の終点(低い点）
		internal Vector3 endEdge;

		/// 壁の厚み
		internal double wallWidth;
		/// 壁の高さ
		internal double wallHeight;
		/// 壁の開始オフセット
		internal double startOffsetValue;

		/// <summary>
		/// Set by _setData when the given start and end were swapped, so that the input start is
		/// the end point nearer the XY minimum corner.
		/// </summary>
		private bool normalSwapFlag;
        #endregion

        #region 関数
        public DataWall()
		{

		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="tag"></param>
		/// <param name="guid"></param>
		/// <param name="id"></param>
		/// <param name="floorIndex"></param>
		/// <param name="_start_low"></param>
		/// <param name="_end_low"></param>
		/// <param name="_start_high"></param>
		/// <param name="_end_high"></param>
		/// <param name="_width"></param>
		/// <param name="_height"></param>
		/// <param name="_startOffset"></param>
		/// <param name="_structureType"></param>
		public DataWall(string tag, string guid, string id, int floorIndex, Vector3 _start_low, Vector3 _end_low, Vector3 _start_high, Vector3 _end_high, double _width, double _height, double _startOffset, Data.STRUCTURE_TYPE _structureType, Data.ELEMENT_TYPE _element_Type)
		{
			this.Tag = tag;
			this.GUID = guid;
			this.ID = id;
			this.FloorIndex = floorIndex;
			this._setData(_start_low, _end_low, _start_high, _end_high);

			// startEdge and endEdge keep the wall's ends in the order they were given, even after
			// _setData has reordered startLow and endLow.
			if (this.normalSwapFlag)
			{
				this.startEdge = this.endLow;
				this.endEdge = this.startLow;
			}
			else
			{
				this.startEdge = this.startLow;
				this.endEdge = this.endLow;
			}

			this.startLowOffset = new Vector3(0, 0, 0);
			this.endLowOffset = new Vector3(0, 0, 0);

			this.wallWidth = _width;
			this.wallHeight = _height;

			this.ProfileType = Data.PROFILETYPE.RC;
			this.StructureType = _structureType;
			this.startOffsetValue = _startOffset;
		}

		/// <summary>
		/// 壁の終点(低い点）プロパティ
		/// </summary>
		public Vector3 End_Low
		{
			get { return this.endLow; }
			set { this.endLow = value; }
		}
		/// <summary>
		/// Startの接線を使用したX位置を取得
		/// </summary>
		/// <returns></returns>
		public double GetPositionX(double position, double width)
		{
			// Only X and Y take the offsets; Z stays that of the stored low points.
			Vector3 ns = new Vector3(this.startLow.X + this.startLowOffset.X, this.startLow.Y + this.startLowOffset.Y, this.startLow.Z);
			Vector3 ne = new Vector3(this.endLow.X + this.endLowOffset.X, this.endLow.Y + this.endLowOffset.Y, this.endLow.Z);

			double temp_right;

			double GosaAllRange = ns.DistanceTo(ne);
			double elementDistance, normalDistance;

			// 部材の向きが同じか判断
			bool DifferSameDirect = true;
			// With a tolerance of 10, the wall counts as keeping its input direction when both
			// offset ends lie near the input ends; only when it does not is the range check at the
			// end applied.
			if (ns.IsWithin(this.startEdge, 10) && ne.IsWithin(this.endEdge, 10))
			{
				DifferSameDirect = false;//同方向
			}
			elementDistance = this.startLow.DistanceTo(this.End_Low);

			if (this.normalSwapFlag)
			{
				// 壁の長さ
				double width_S = this.startLow.DistanceTo(this.endLow);
				// 壁の始点（低い点）から入力時の始点の壁線上への投影点までの距離
				normalDistance = this.startLow.DistanceTo(GeometryUtil.ProjectOntoLine(this.startLow, this.endLow, this.startEdge));

				// When the projection of the input start falls within the wall's length, the
				// distance to the far end is added to the opening's left edge (position -
				// width/2); otherwise it is subtracted.
				if (width_S > normalDistance)
				{
					temp_right = position - width / 2 + this.startEdge.DistanceTo(ne);
				}
				else
				{
					temp_right = position - width / 2 - this.startEdge.DistanceTo(ne);
				}
				// For a swapped wall the position is mirrored from the other end. For example,
				// with a wall length of 5000, temp_right 1200 and width 900, the result is 5000 -
				// 1200 - 900 = 2900.
				temp_right = elementDistance - temp_right - width;
			}
			else
			{
				// 壁の長さ
				double Line_StartWall = this.endLow.DistanceTo(this.startLow);
				// 壁の終点（低い点）から入力時の始点の壁線上への投影点までの距離
				normalDistance = this.endLow.DistanceTo(GeometryUtil.ProjectOntoLine(this.endLow, this.startLow, this.startEdge));

				if (Line_StartWall > normalDistance)
				{
					temp_right = position - width / 2 + this.startEdge.DistanceTo(ns);
				}
				else
				{
					temp_right = position - width / 2 - this.startEdge.DistanceTo(ns);
				}
			}

			// 部材が逆方向であれば
			if (DifferSameDirect)
			{
				double temp_length = GosaAllRange;
				// Out of range is marked with double.MinValue instead of an exception; callers
				// must check for that value.
				if (temp_right > temp_length || temp_right < 0)
				{
					temp_right = double.MinValue;
				}
			}

			return temp_right;
		}

		/// <summary>
		/// 座標を並べ替えて格納
		/// XYの最小値に近い側を始点とする
		/// </summary>
		/// <param name="startLow"></param>
		/// <param name="endLow"></param>
		/// <param name="startHigh"></param>
		/// <param name="endHigh"></param>
		private void _setData(Vector3 startLow, Vector3 endLow, Vector3 startHigh, Vector3 endHigh)
		{
			// MaxValue never wins the Min, so minX and minY are just the smaller X and Y of startLow
			// and endLow.
			double distance_Left = double.MaxValue;
			double distance_Right = double.MaxValue;

			double distanceEnd;
			double distanceStart;
			Vector3 planarStart = new Vector3(startLow.X, startLow.Y, 0);
			Vector3 planarEnd = new Vector3(endLow.X, endLow.Y, 0);

			double minX = Math.Min(distance_Left, Math.Min(startLow.X, endLow.X));
			double minY = Math.Min(distance_Right, Math.Min(startLow.Y, endLow.Y));
			Vector3 minCorner = new Vector3(minX, minY, 0);
			// 2D図なので、Zを0で計算
			distanceStart = Math.Abs(minCorner.DistanceTo(planarStart));
			distanceEnd = Math.Abs(minCorner.DistanceTo(planarEnd));

			// The end nearer the bounding-box minimum corner becomes the start, and ties keep the
			// given order. For example, with startLow=(10,0) and endLow=(0,0) the corner is (0,0), so
			// endLow becomes the start and the flag is set. The high points startHigh and endHigh are
			// swapped together with the low points.
			if (distanceStart <= distanceEnd)
			{
				this.startLow = startLow;
				this.endLow = endLow;
				this.startHigh = startHigh;
				this.endHigh = endHigh;
				this.normalSwapFlag = false;
			}
			else
			{
				this.startLow = endLow;
				this.endLow = startLow;
				this.startHigh = endHigh;
				this.endHigh = startHigh;
				this.normalSwapFlag = true;
			}
		}


		/// <summary>
		/// ディープコピー関数
		/// </summary>
		/// <returns></returns>
		public DataWall clone()
		{
			DataWall clone = new DataWall();

			// Only the four corner points are deep-copied; the offsets and the edge points are
			// still shared with the original.
			clone = this.MemberwiseClone() as DataWall;

			if (this.startLow != null)
			{
				clone.startLow = this.startLow.Clone();
			}
			if (this.startHigh != null)
			{
				clone.startHigh = this.startHigh.Clone();
			}
			if (this.endLow != null)
			{
				clone.endLow = this.endLow.Clone();
			}
			if (this.endHigh != null)
			{
				clone.endHigh = this.endHigh.Clone();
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
                // Unlike DataBeam, walls always put the floor name in front of the ID.
                return this.FloorName + this.ID;
            }
        }
        #endregion
    }
}
