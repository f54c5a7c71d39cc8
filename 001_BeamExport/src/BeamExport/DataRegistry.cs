/*
 * Holds process-wide static state shared by the export code: attribute tables keyed by int,
 * per-floor dictionaries and flat lists of columns, beams, walls, windows, doors, slabs and other
 * objects, label arrays filled from StringTable, and two settings slots. Collection fields without
 * initializers start as null, so each must be assigned before it is read. DataColumn.FloorName
 * reaches levelAttributes through GetAttributeName, so every column name lookup depends on that
 * table being set first. IsBraceProfile is a pure classifier over DiffTool.Data.PROFILETYPE and
 * uses no state.
 */
using System.Collections.Generic;
using DiffTool;

namespace BeamExport
{
	internal class DataRegistry
	{
		internal static ModelLoader modelLoader;
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> beamAttributes;
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> columnAttributes;
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> wallAttributes;
		/// <summary>
		/// Read by GetAttributeName, and through it by DataColumn.FloorName and TypeName. The
		/// values are AttributeStruct structs, so a retrieved entry is a copy, and changes to it
		/// are lost unless it is assigned back under its key.
		/// </summary>
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> levelAttributes;
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> slabAttributes;
		internal static System.Collections.Generic.Dictionary<int, Data.AttributeStruct> doorAttributes;
		internal enum GDLType_Beam
		{
			RC_Haunch,
			S_Haunch,
			RC_DropHaunch,
			S_DropHaunch
		}
		internal static System.Collections.Generic.Dictionary<int, ProfileInfo> profileInfos;
		/// <summary>
		/// Columns are kept in four pairs of a dictionary and a list. Each dictionary maps an int
		/// key to a list, so looking up a missing key throws KeyNotFoundException unless
		/// ContainsKey or TryGetValue is used first.
		/// </summary>
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataColumn>> columnsByFloor;
		internal static System.Collections.Generic.List<DataColumn> columnList;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataColumn>> columnsByFloorAlt;
		internal static System.Collections.Generic.List<DataColumn> columnListAlt;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataColumn>> columnsByFloorExtra;
		internal static System.Collections.Generic.List<DataColumn> columnListExtra;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataColumn>> columnsByFloorOther;
		internal static System.Collections.Generic.List<DataColumn> columnListOther;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataObject>> objectsByFloor;
		internal static System.Collections.Generic.List<DataObject> objectList;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataBeam>> beamsByFloor;
		internal static System.Collections.Generic.List<DataBeam> beamList;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataWall>> wallsByFloor;
		internal static System.Collections.Generic.List<DataWall> wallList;
		/// <summary>
		/// Keyed by string. A null key throws, and adding an existing name with Add throws, while
		/// assigning through the indexer overwrites the earlier entry.
		/// </summary>
		internal static System.Collections.Generic.Dictionary<string, DataWall> wallsByName;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataWindow>> windowsByFloor;
		internal static System.Collections.Generic.List<DataWindow> windowList;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataDoor>> doorsByFloor;
		internal static System.Collections.Generic.List<DataDoor> doorList;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataSlab>> slabsByFloor;
		internal static System.Collections.Generic.List<DataSlab> slabList;
		internal static System.Collections.Generic.Dictionary<string, DataSlab> slabsByName;
		internal static System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<DataObject>> objectsByFloorAlt;
		internal static System.Collections.Generic.List<DataObject> objectListAlt;
		internal static System.Collections.Generic.List<DataGrid> gridList;
		/// <summary>
		/// Holds four labels, the same count as GDLType_Beam has members. Unlike columnLabels, this
		/// field is not readonly, so the whole array can be replaced.
		/// </summary>
		internal static string[] beamLabels = new string[]
		{
			StringTable.btf(),
			StringTable.btg(),
			StringTable.bth(),
			StringTable.bti()
		};
		/// <summary>
		/// readonly fixes only the array reference; its eleven elements can still be overwritten.
		/// </summary>
		internal static readonly string[] columnLabels = new string[]
		{			
			StringTable.btj(),
			StringTable.btk(),
			StringTable.btl(),
			StringTable.btm(),
			StringTable.btn(),
			StringTable.bto(),
			StringTable.btp(),
			StringTable.btq(),
			StringTable.btr(),
			StringTable.bts(),
			StringTable.btt()
		};
		/// <summary>
		/// Both settings slots start explicitly null and must be assigned before members are read
		/// through them.
		/// </summary>
		internal static DiffTool.STBclass stbSettings = null;
		internal static ProfileStrings profileStrings = null;
		/// <summary>
		/// Returns the empty string, not null, when the index has no entry. It throws if
		/// levelAttributes has not been assigned.
		/// </summary>
		internal static string GetAttributeName(int f)
		{
			if (!DataRegistry.levelAttributes.ContainsKey(f))
			{
				return "";
			}
			// An AttributeStruct that was never init()'d has a null name, so this can still return
			// null for a key that is present; DataColumn.FloorName handles that with ??.
			return DataRegistry.levelAttributes[f].name;
		}
		/// <summary>
		/// Returns true for each of the fifteen Brace_ members of PROFILETYPE and false for every
		/// other value, including NoType, Cross and the X/Y composite types.
		/// </summary>
		internal static bool IsBraceProfile(DiffTool.Data.PROFILETYPE f)
		{
			switch (f)
			{
			case DiffTool.Data.PROFILETYPE.Brace_H:
			case DiffTool.Data.PROFILETYPE.Brace_Box:
			case DiffTool.Data.PROFILETYPE.Brace_Pipe:
			case DiffTool.Data.PROFILETYPE.Brace_T:
			case DiffTool.Data.PROFILETYPE.Brace_R:
			case DiffTool.Data.PROFILETYPE.Brace_FB:
			case DiffTool.Data.PROFILETYPE.Brace_C:
			case DiffTool.Data.PROFILETYPE.Brace_2C:
			case DiffTool.Data.PROFILETYPE.Brace_2C_Omote:
			case DiffTool.Data.PROFILETYPE.Brace_L:
			case DiffTool.Data.PROFILETYPE.Brace_2L:
			case DiffTool.Data.PROFILETYPE.Brace_2L_Omote:
			case DiffTool.Data.PROFILETYPE.Brace_M:
			case DiffTool.Data.PROFILETYPE.Brace_2M:
			case DiffTool.Data.PROFILETYPE.Brace_2M_Omote:
				return true;
			default:
				return false;
			}
		}
	}
}
