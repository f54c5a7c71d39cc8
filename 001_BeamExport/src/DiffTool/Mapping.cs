/*
 * Groups a beam with two columns, a direction and two points, and every value is set through its
 * property.
 */
using DiffCommon;
using System.Data;
using System.Data.SqlTypes;

namespace DiffTool
{
	/// <summary>
	/// 部材と柱情報
	/// </summary>
	public class Mapping
	{
		#region private変数
		private DataColumn masterColumn;
		private DataColumn slaveColumn;
		private DataBeam sourceBeam;
		private Data.DIRECTION direction;
		private Vector3 position1;
		private Vector3 position2;
        #endregion

        #region プロパティ
        public DataBeam DataBeam
		{
			get { return this.sourceBeam; }
			set { this.sourceBeam = value; }
		}

		/// <summary>
		/// DataColumnStr reads masterColumn and DataColumnEnd reads slaveColumn.
		/// </summary>
		public DataColumn DataColumnStr
		{
			get { return this.masterColumn; }
			set { this.masterColumn = value; }
		}

		public DataColumn DataColumnEnd
		{
			get { return this.slaveColumn; }
			set { this.slaveColumn = value; }
		}

		public Data.DIRECTION Direction
		{
			get { return this.direction; }
			set { this.direction = value; }
		}

		public Vector3 Position1
		{
			get { return this.position1; }
			set { this.position1 = value; }
		}

		public Vector3 Position2
		{
			get { return this.position2; }
			set { this.position2 = value; }
		}

		/// <summary>
		/// Everything starts at its default, with null references and the default direction.
		/// </summary>
		public Mapping()
		{
		}
		#endregion
	}
}
