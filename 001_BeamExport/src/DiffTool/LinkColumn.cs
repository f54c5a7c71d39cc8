/*
 * Records a beam's or slab point's link to a column: the column, whether the link is at its bottom
 * or its top, and a distance. Clone gives the copy its own column object.
 */
using System.Data;
using System.Data.SqlTypes;

namespace DiffTool
{
	/// <summary>
	/// カラム間の梁位置関係クラス
	/// </summary>
	public class LinkColumn
	{
		#region private変数

		// カラム
		private DataColumn column;
		
		// カラムの下に接続してるか
		private bool isBottom;

		// カラムの上に接続してるか
		private bool isTop;
		
		// 距離
		private double distance;

        #endregion
        #region 関数

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="_column">カラム</param>
        /// <param name="_isBottom">カラムの下に接続してるか</param>
        /// <param name="_isTop">カラムの上に接続してるか</param>
        public LinkColumn(DataColumn _column, bool _isBottom, bool _isTop)
        {
            // Distance is not a constructor argument, so it starts at 0 until set through the
            // property.
            this.column = _column;
            this.isBottom = _isBottom;
            this.isTop = _isTop;
        }

        /// <summary>
        /// ディープコピー関数
        /// </summary>
        /// <returns></returns>
        public LinkColumn Clone()
        {
            // MemberwiseClone copies the flags and distance; only the column is replaced with its
            // Clone, and a null column stays null.
            LinkColumn clone = this.MemberwiseClone() as LinkColumn;
            if (this.column != null)
            {
                clone.column = this.column.Clone();
            }
            return clone;
        }

        #endregion
        #region private変数プロパティ

        /// <summary>
        /// カラム
        /// </summary>
        public DataColumn Column
        {
            get { return this.column; }
            set { this.column = value; }
        }

        /// <summary>
        /// カラムの下に接続してるか
        /// </summary>
        public bool IsBottom
        {
            get { return this.isBottom; }
            set { this.isBottom = value; }
        }

        /// <summary>
        /// カラムの上に接続してるか
        /// </summary>
        public bool IsTop
        {
            get { return this.isTop; }
            set { this.isTop = value; }
        }

        /// <summary>
        /// 距離
        /// </summary>
        public double Distance
        {
            // Distance is set only here, and nothing in this class derives it from the column.
            get { return this.distance; }
            set { this.distance = value; }
        }

        #endregion
    }


}
