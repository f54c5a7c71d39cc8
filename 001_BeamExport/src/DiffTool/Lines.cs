/*
 * Holds two parallel lists of node points and node tags; nothing here keeps their lengths equal.
 */
using DiffCommon;
using System.Collections.Generic;
using System.Data.SqlTypes;

namespace DiffTool
{
	/// <summary>
	/// 節点とタグのリスト
	/// </summary>
	public class Lines
	{
		private List<Vector3> nodes;
		private List<string> nodeTags;
		public List<Vector3> Nodes
		{
			get { return this.nodes; }
			set { this.nodes = value; }
		}

		public List<string> NodeTags
		{
			get { return this.nodeTags; }
			set { this.nodeTags = value; }
		}

		/// <summary>
		/// Both lists start empty rather than null.
		/// </summary>
		public Lines()
		{
			this.nodes = new List<Vector3>();
			this.nodeTags = new List<string>();
		}
	}
}
