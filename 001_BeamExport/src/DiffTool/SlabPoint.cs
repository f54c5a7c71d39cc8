/*
 * Represents one slab outline vertex with its point, offset, a flag, an optional column link and a
 * distance. Clone gives the copy its own point and link.
 */
using DiffCommon;
using System.Data.SqlTypes;

namespace DiffTool
{
    /// <summary>
    /// ポイントクラス
    /// </summary>
    public class SlabPoint
	{
		#region private変数

		//ポイント座標
		private Vector3 point;

		//オフセット
		private Vector3 offset;
		
		//フラグ
        private bool setFlag;

        // カラムとの接続
        private LinkColumn link;

        // カラムからの距離
        private double distance;

        #endregion

        #region 関数
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="_point">ポイント座標</param>
        public SlabPoint(Vector3 _point)
        {
            // The offset starts as a zero vector and the flag as false, while link and distance
            // keep their defaults of null and 0.
            this.point = _point;
            this.offset = new Vector3(0, 0, 0);
            this.setFlag = false;

        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="_point">ポイント座標</param>
        /// <param name="_setFlag">フラグ</param>
        public SlabPoint(Vector3 _point, bool _setFlag)
        {
            // This overload differs only in that the caller sets the flag.
            this.point = _point;
            this.offset = new Vector3(0, 0, 0);
            this.setFlag = _setFlag;
        }

        /// <summary>
        /// ディープコピー関数
        /// </summary>
        /// <returns></returns>
        public SlabPoint Clone()
        {
            // Only point and link are replaced with their own Clone copies. The offset, flag and
            // distance stay as MemberwiseClone copied them.
            SlabPoint clone = this.MemberwiseClone() as SlabPoint;
            if (this.point != null)
            {
                clone.point = this.point.Clone();
            }
            if (this.link != null)
            {
                clone.link = this.link.Clone();
            }
            return clone;
        }

        #endregion
        #region private変数プロパティ

        /// <summary>
        ///ポイント座標
        /// </summary>
        public Vector3 Point
		{
			get { return this.point; }
			set { this.point = value; }
		}

		/// <summary>
		///オフセット
		/// </summary>
		public Vector3 Offset
		{
			get { return this.offset; }
			set { this.offset = value; }
		}

		/// <summary>
		///フラグ
		/// </summary>
		public bool SetFlag
		{
			get { return this.setFlag; }
			set { this.setFlag = value; }
		}

        /// <summary>
        /// カラムとの接続情報
        /// </summary>
        public LinkColumn Link
        {
            // Nothing in this class sets the link; it stays null until assigned here.
            get { return this.link; }
            set { this.link = value; }
        }

        /// <summary>
        /// カラムからの距離
        /// </summary>
        public double Distance
        {
            get { return this.distance; }
            set { this.distance = value; }
        }

        #endregion
    }


}
