/*
 * Groups the value types and enums shared by DiffTool and BeamExport inside one container class,
 * which has no state of its own. ProfileCoord is a min/max box. AttributeStruct is the record
 * stored in DataRegistry's attribute dictionaries, and it carries two such boxes. Because both are
 * structs, their init and setter methods change only the variable they are called on, so a copy
 * taken from a dictionary or property must be written back for changes to stay.
 */
using System;
using System.Collections.Generic;
using DiffCommon;

using BeamExport;

namespace DiffTool
{
	public class Data
	{
		public Data()
		{
		}
		/// <summary>
		/// Zero in all four fields is the state that both init and default give;
		/// ProfileInfo.SetAdditionalConcrete treats any zero coordinate as not set.
		/// </summary>
		public struct ProfileCoord
		{
			public double maxX;
			public double maxY;
			public double minX;
			public double minY;
			public void init()
			{
				this.maxX = 0.0;
				this.maxY = 0.0;
				this.minX = 0.0;
				this.minY = 0.0;
			}
			public void SetValue(double _maxX, double _maxY, double _minX, double _minY)
			{
				this.maxX = _maxX;
				this.maxY = _maxY;
				this.minX = _minX;
				this.minY = _minY;
			}
		}
		/// <summary>
		/// default(AttributeStruct) differs from init(): under default, name and both lists are
		/// null and index is 0, while init() gives "", empty lists and index -1.
		/// </summary>
		public struct AttributeStruct
		{
			public string name;
			public double doubleValue;
			public int index;
			public int flags;
			public int flag1;
			public int flag2;
			public int flag3;
			public int flag4;
			public List<double> coordsX;
			public List<double> coordsY;
			public Data.ProfileCoord coordsIsCore;
			public Data.ProfileCoord coordsIsNotCore;
			public void init()
			{
				this.name = "";
				this.doubleValue = 0.0;
				this.index = -1;
				this.flags = 0;
				this.flag1 = 0;
				this.flag2 = 0;
				this.flag3 = 0;
				this.flag4 = 0;
				this.coordsX = new List<double>();
				this.coordsY = new List<double>();
				this.coordsIsCore = default(Data.ProfileCoord);
				this.coordsIsCore.init();
				this.coordsIsNotCore = default(Data.ProfileCoord);
				this.coordsIsNotCore.init();
			}
			/// <summary>
			/// Calls SetValue on the coordsIsCore field in place; when called on a struct copy, the
			/// change stays in that copy.
			/// </summary>
			public void SetCoordsIsCore(double maxX, double maxY, double minX, double minY)
			{
				this.coordsIsCore.SetValue(maxX, maxY, minX, minY);
			}
			public void SetCoordsIsNotCore(double maxX, double maxY, double minX, double minY)
			{
				this.coordsIsNotCore.SetValue(maxX, maxY, minX, minY);
			}
		}
		public enum BEAMCATEGORY
		{
			UnKnown,
			Girder,
			Beam,
			Canti,
			Brace,
			Dummy
		}
		public enum DIRECTION
		{
			X,
			Y
		}
		public enum ELEMENT_TYPE
		{
			NO_TYPE,
			COLUMN,
			POST,
			FOUNDATIONCOLUMN,
			BEAM,
			WALL,
			PARAPET,
			SLAB,
			Slab_Deck,
			PILE
		}
		/// <summary>
		/// Has no init, so ArrayD, ArrayS and the strings are null until assigned.
		/// </summary>
		public struct GDLParameter
		{
			public bool IsArray;
			public int dim1;
			public int dim2;
			public Data.PARAMETERTYPE Type;
			public string TypeString;
			public double real;
			public List<double> ArrayD;
			public List<string> ArrayS;
			public string str;
			public string name;
			public string displayName;
		}
		public struct IFCProperty
		{
			public string SetName;
			public string Name;
			public string ValueType;
			public double doubleValue;
			public int intValue;
			public bool boolValue;
			public string stringValue;
		}
		public enum PARAMETERTYPE
		{
			LENGTH,
			STRING,
			ANGLE,
			INTEGER,
			LENGTH_ARRAY,
			ANGLE_ARRAY,
			INTEGER_ARRAY
		}
		public enum PROFILETYPE
		{
			NoType,
			RC,
			H,
			RollH,
			Box,
			RollBox,
			Box_CFT,
			RollBox_CFT,
			Pipe,
			Pipe_CFT,
			Channel,
			Channel_SRC,
			LipC,
			Brace_H,
			Brace_Box,
			Brace_Pipe,
			Brace_R,
			Brace_M,
			Brace_2M,
			Brace_2M_Omote,
			Brace_L,
			Brace_2L,
			Brace_2L_Omote,
			Brace_T,
			Brace_C,
			Brace_2C,
			Brace_2C_Omote,
			Brace_FB,
			Cross,
			CrossRoll,
			XHUT,
			XRollHURollT,
			XHDT,
			XRollHDRollT,
			YHRT,
			YRollHRRollT,
			YHLT,
			YRollHLRollT,
			H_SRC,
			Box_SRC,
			Box_CFT_SRC,
			Pipe_SRC,
			Pipe_CFT_SRC
		}
		public enum STRUCTURE_TYPE
		{
			BASIC,
			COMPOSIT,
			PROFILE,
			CIRCLE,
			NONE
		}
		public enum WALLCATEGORY
		{
			UnKnown,
			WWW,
			ZOW,
			ZUW,
			ZDW,
			ZRW,
			ZLW,
			PRP
		}
		public enum WAY
		{
			X,
			Y
		}
	}
}
