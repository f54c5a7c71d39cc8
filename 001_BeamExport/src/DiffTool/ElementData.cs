/*
 * Base class holding the fields every element shares: identity strings, floor index, structure and
 * profile types, profile sections, and IFC and GDL parameter dictionaries. Subclass constructors
 * fill the identity fields directly. The GDL helpers read from the GDLParameters dictionary, and
 * guid_ifc reads from IFCProperties.
 */
using BeamExport;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Windows.Forms;

namespace DiffTool
{
	/// <summary>
	/// 要素のデータクラス
	/// </summary>
	public class ElementData
	{
		#region private変数
		// タグ
		private string tag;
		//GUID
		private string guid;
		// ID
		private string id;
		/// 形状情報
		private ProfileInfo profileInfo;

		/// 配置位置Startの形状情報
		private ProfileInfo profileInfo_Start;
		/// 配置位置Endの形状情報
		private ProfileInfo profileInfo_End;


		// 配置階
		private int floorIndex;

		// 形状タイプ
		private Data.STRUCTURE_TYPE structureType;
		// プロフィールタイプ
		private Data.PROFILETYPE profileType;

		/// GDLパラメータリスト
		private Dictionary<string, Data.GDLParameter> gdlParamList;
        #endregion

        #region プロパティ
        /// <summary>
        /// タグを返す
        /// </summary>
        public string Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}
		/// <summary>
		/// GUIDを返す
		/// </summary>
		public string GUID
		{
			get { return this.guid; }
			set { this.guid = value; }
		}
		/// <summary>
		/// IDを返す
		/// </summary>
		public string ID
		{
			get { return this.id; }
			set { this.id = value; }
		}
		/// <summary>
		/// フロアインデックスを返す
		/// </summary>
		public int FloorIndex
		{
			get { return this.floorIndex; }
			set { this.floorIndex = value; }
		}

		/// <summary>
		/// 構造体タイプを返す
		/// </summary>
		public Data.STRUCTURE_TYPE StructureType
		{
			get { return this.structureType; }
			set { this.structureType = value; }
		}

		/// <summary>
		/// プロフィール種類を返す
		/// </summary>
		public Data.PROFILETYPE ProfileType
		{
			get { return this.profileType; }
			set { this.profileType = value; }
		}
		
		/// <summary>
		/// IFCパラメータリストを返す
		/// </summary>
		public Dictionary<string, Data.IFCProperty> IFCProperties { get; set; }

		/// <summary>
		/// GDLパラメータリストを返す
		/// </summary>
		public Dictionary<string, Data.GDLParameter> GDLParameters
		{
			get { return this.gdlParamList; }
			set { this.gdlParamList = value; }
		}
		/// <summary>
		/// 形状情報を返す
		/// </summary>
		public ProfileInfo ProfileInfo
		{
			// DataBeam's profile constructor fills all three profile slots, with the middle
			// section here and the end sections below.
			get { return this.profileInfo; }
			set { this.profileInfo = value; }
		}

		/// <summary>
		/// 配置位置Startの形状情報を返す
		/// </summary>
		public ProfileInfo ProfileInfo_Start
		{
			get { return this.profileInfo_Start; }
			set { this.profileInfo_Start = value; }
		}

		/// <summary>
		/// 配置位置Endの形状情報を返す
		/// </summary>
		public ProfileInfo ProfileInfo_End
		{
			get { return this.profileInfo_End; }
			set { this.profileInfo_End = value; }
		}
        #endregion

        #region 関数
        /// <summary>
        /// GDLパラメータの値Doubleを取得
        /// </summary>
        public double GetGDLParameterValue_Double(string name)
		{
			// A missing name gives 0. The dictionary itself must already be assigned through
			// GDLParameters, because ContainsKey on a null field throws.
			if (this.gdlParamList.ContainsKey(name))
			{
				return this.gdlParamList[name].real;
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// GDLパラメータの値Stringを取得
		/// </summary>
		public string GetGDLParameterValue_String(string name)
		{
			// A missing name gives an empty string, and the dictionary must be assigned first, as
			// for the Double lookup.
			if (this.gdlParamList.ContainsKey(name))
			{
				return this.gdlParamList[name].str;
			}
			else
			{
				return "";
			}
		}

		public string guid_ifc
		{
			get
			{
				// Reads the IFC GUID from IFCProperties under the key from StringTable.IfcGuidKey,
				// which differs from the GUID field.
				return IfcPropertyExtensions.Get_IFCProperty_String(IFCProperties, StringTable.IfcGuidKey());
			}
		}
        #endregion
    }
}
