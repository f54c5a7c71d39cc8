/*
 * Loads element records from text files in the temp folder into the static collections of
 * DataRegistry. Each record becomes a beam, column, pile, wall, slab, grid or object, with
 * coordinates rounded to three decimals and placed at its level's relative elevation. LoadProject
 * resets the collections and then runs the loaders in a fixed order. The attribute loader must
 * come first, because every later loader looks up levels, type names, composite thicknesses and
 * profiles in the dictionaries it fills. Steel sections met while building columns and beams are
 * matched against, or appended to, the section tables of DataRegistry.stbSettings. Any exception
 * inside a loader makes it return false, and LoadProject stops at the first false.
 */
namespace BeamExport
{
    using DiffCommon;
    using DiffTool;
    using static DiffTool.Data;
    using static DiffTool.STBclass.StbModelClass.StbSectionsClass.StbSecSteel_Class;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;

    /// <summary>
    /// Holds no element data itself; results go to DataRegistry, except the level list kept in
    /// NamedValues. An instance can load again because LoadProject rebuilds the element collections
    /// each time, though the attribute dictionaries are rebuilt only when the attribute file
    /// exists.
    /// </summary>
    internal class ModelLoader
    {
        /// <summary>
        /// Level names with elevations relative to the first level, rebuilt by LoadAttributes once
        /// the synthetic level, if any, is added. It keeps its previous value, or null on a fresh
        /// instance, when the attribute file is absent.
        /// </summary>
        internal List<NamedValue> NamedValues;
        /// <summary>
        /// Set by LoadProject from TempFolder.TempPath and handed to each loader as its folder
        /// argument. Loaders build their paths by plain string concatenation with a StringTable
        /// value, not Path.Combine, so the separator has to come from one of those two parts.
        /// </summary>
        private string projectFolder;
        internal const string AttributeFileName = "Attribute.csv";
        internal const string ColumnFileName = "Column.csv";
        internal const string BeamFileName = "Beam.csv";
        internal const string WallFileName = "Wall.csv";
        internal const string WindowFileName = "Window.csv";
        internal const string DoorFileName = "Door.csv";
        internal const string SlabFileName = "Slab.csv";
        internal const string ObjectFileName = "Object.csv";
        internal const string GridFileName = "Grid.csv";

        /// <summary>
        /// Replaces every element collection in DataRegistry with a new empty instance, so a second
        /// load does not append to the first. The per-floor beam, column, wall, window and door
        /// dictionaries must be empty here, because AddFloor uses Dictionary.Add, which throws on a
        /// key already present. The attribute and profile dictionaries are not touched;
        /// LoadAttributes recreates them.
        /// </summary>
        private void ResetCollections()
        {
            DataRegistry.beamsByFloor = new Dictionary<int, List<DataBeam>>();
            DataRegistry.beamList = new List<DataBeam>();
            DataRegistry.columnsByFloor = new Dictionary<int, List<DataColumn>>();
            DataRegistry.columnList = new List<DataColumn>();
            DataRegistry.columnsByFloorAlt = new Dictionary<int, List<DataColumn>>();
            DataRegistry.columnListAlt = new List<DataColumn>();
            DataRegistry.columnsByFloorExtra = new Dictionary<int, List<DataColumn>>();
            DataRegistry.columnListExtra = new List<DataColumn>();
            DataRegistry.columnsByFloorOther = new Dictionary<int, List<DataColumn>>();
            DataRegistry.columnListOther = new List<DataColumn>();
            DataRegistry.objectsByFloor = new Dictionary<int, List<DataObject>>();
            DataRegistry.objectList = new List<DataObject>();
            DataRegistry.wallsByFloor = new Dictionary<int, List<DataWall>>();
            DataRegistry.wallList = new List<DataWall>();
            DataRegistry.wallsByName = new Dictionary<string, DataWall>();
            DataRegistry.windowsByFloor = new Dictionary<int, List<DataWindow>>();
            DataRegistry.windowList = new List<DataWindow>();
            DataRegistry.doorsByFloor = new Dictionary<int, List<DataDoor>>();
            DataRegistry.doorList = new List<DataDoor>();
            DataRegistry.slabsByFloor = new Dictionary<int, List<DataSlab>>();
            DataRegistry.slabList = new List<DataSlab>();
            DataRegistry.slabsByName = new Dictionary<string, DataSlab>();
            DataRegistry.objectsByFloorAlt = new Dictionary<int, List<DataObject>>();
            DataRegistry.objectListAlt = new List<DataObject>();
            DataRegistry.gridList = new List<DataGrid>();
        }

        /// <summary>
        /// Creates an empty list for one level in the five per-floor dictionaries that are prepared
        /// ahead of time. Slabs, objects and piles get their per-floor lists lazily in their own
        /// add code instead. It must be called once per level index, because a second Add with the
        /// same key throws ArgumentException.
        /// </summary>
        private void AddFloor(int floorIndex)
        {
            DataRegistry.beamsByFloor.Add(floorIndex, new List<DataBeam>());
            DataRegistry.columnsByFloor.Add(floorIndex, new List<DataColumn>());
            DataRegistry.wallsByFloor.Add(floorIndex, new List<DataWall>());
            DataRegistry.windowsByFloor.Add(floorIndex, new List<DataWindow>());
            DataRegistry.doorsByFloor.Add(floorIndex, new List<DataDoor>());
        }

        /// <summary>
        /// Returns true when every loader that runs succeeds, and false at the first failing loader
        /// or on an exception from the reset or the path lookup. A missing temp folder is not a
        /// failure: it returns true with all element collections empty. Each loader also treats its
        /// own absent input file as success, so true does not mean anything was loaded.
        /// </summary>
        internal bool LoadProject()
        {
            try
            {
                // Must run before LoadAttributes, whose AddFloor calls need the freshly created
                // per-floor dictionaries.
                this.ResetCollections();
                this.projectFolder = TempFolder.TempPath;
                if (Directory.Exists(this.projectFolder))
                {
                    // The other loaders read levelAttributes, slabAttributes, doorAttributes,
                    // wallAttributes and profileInfos filled here, and they skip any element whose
                    // floor index is not a known level.
                    if (!this.LoadAttributes(this.projectFolder))
                    {
                        return false;
                    }
                    if (!this.LoadColumns(this.projectFolder))
                    {
                        return false;
                    }
                    // Columns and beams both append to the STB section tables, so the order of
                    // these two calls decides the order of newly added section entries.
                    if (!this.LoadBeams(this.projectFolder))
                    {
                        return false;
                    }
                    if (!this.LoadWalls(this.projectFolder))
                    {
                        return false;
                    }
                    if (!this.LoadSlabs(this.projectFolder))
                    {
                        return false;
                    }
                    if (!this.LoadGrids(this.projectFolder))
                    {
                        return false;
                    }
                    // Objects run last. Those recognised as beams are appended after the beams
                    // read from the beam file, into the same beamsByFloor and beamList.
                    if (!this.LoadObjects(this.projectFolder))
                    {
                        return false;
                    }
                }
            }
            catch
            {
                // An exception escaping a loader, or one from ResetCollections or
                // TempFolder.TempPath, is swallowed and reported only as false.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Parses one comma-separated property line into a dictionary keyed by property name. The
        /// line holds a count, then for each property its set name, name, value type and a type
        /// tag, followed by a value whose form depends on the tag. String values are
        /// length-prefixed as a length, a space and exactly that many characters, then one
        /// separator, so they may contain commas. For example, with the tag that ParseGdlParameters
        /// maps to STRING, the tail "5 ab,cd," yields the text "ab,cd". Real, integer and boolean
        /// values end at the next comma.
        /// </summary>
        private Dictionary<string, IFCProperty> ParseIfcProperties(string line)
        {
            Dictionary<string, IFCProperty> dictionary = new Dictionary<string, IFCProperty>();
            IFCProperty item;
            string lengthText;
            string valueText;
            string valueType;
            string typeTag;
            string propertyName;
            string setName;
            string rest = line;
            // The leading count is read with TryParse, so a non-numeric count gives 0 and an empty
            // dictionary, but the count field must still be followed by a comma or Substring
            // throws.
            valueText = rest.Substring(0, rest.IndexOf(','));
            rest = rest.Substring(valueText.Length + 1);
            int.TryParse(valueText, out var count);
            for (int i = 0; i < count; i++)
            {
                // Each property starts from default values, so only the value field that matches
                // its tag is filled and the others stay at their defaults.
                item = default(IFCProperty);
                setName = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(setName.Length + 1);
                item.SetName = setName;
                propertyName = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(propertyName.Length + 1);
                item.Name = propertyName;
                valueType = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(valueType.Length + 1);
                item.ValueType = valueType;
                typeTag = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(typeTag.Length + 1);
                // In the string branch, int.Parse throws on a non-numeric length, unlike the
                // TryParse calls elsewhere. A missing space or a length running past the line also
                // throws, and the calling loader then reports a failed load.
                if (typeTag == StringTable.buz())
                {
                    lengthText = rest.Substring(0, rest.IndexOf(' '));
                    rest = rest.Substring(lengthText.Length + 1);
                    valueText = rest.Substring(0, int.Parse(lengthText));
                    rest = rest.Substring(valueText.Length + 1);
                    item.stringValue = valueText;
                }
                else if (typeTag == StringTable.bvf())
                {
                    valueText = rest.Substring(0, rest.IndexOf(','));
                    rest = rest.Substring(valueText.Length + 1);
                    // double.TryParse without a culture argument uses the current culture, so the
                    // decimal separator must match the machine's settings. A value that does not
                    // parse becomes 0.
                    double.TryParse(valueText, out item.doubleValue);
                }
                else if (typeTag == StringTable.bva())
                {
                    valueText = rest.Substring(0, rest.IndexOf(','));
                    rest = rest.Substring(valueText.Length + 1);
                    int.TryParse(valueText, out item.intValue);
                }
                else if (typeTag == StringTable.bvg())
                {
                    valueText = rest.Substring(0, rest.IndexOf(','));
                    rest = rest.Substring(valueText.Length + 1);
                    // Only an exact match with StringTable.ұ() gives true; any other text gives
                    // false.
                    item.boolValue = (valueText == StringTable.ұ());
                }
                // No value text is consumed for a tag outside the four branches. When a property
                // name repeats, the first occurrence is kept and later ones are dropped.
                if (!dictionary.ContainsKey(item.Name))
                {
                    dictionary.Add(item.Name, item);
                }
            }
            return dictionary;
        }

        /// <summary>
        /// Parses a GDL parameter line laid out like the property line: a count, then for each
        /// parameter its name and a type tag, then a value. The tag picks a PARAMETERTYPE. String
        /// values use the same length-prefixed form as ParseIfcProperties, while length, integer
        /// and angle values are all read as doubles into the real field. LoadObjects reads the
        /// results through the object's GetGDLParameterValue_Double and GetGDLParameterValue_String
        /// calls.
        /// </summary>
        private Dictionary<string, GDLParameter> ParseGdlParameters(string line)
        {
            Dictionary<string, GDLParameter> dictionary = new Dictionary<string, GDLParameter>();
            GDLParameter item;
            string lengthText;
            string typeTag;
            string valueText;
            string parameterName;
            string rest = line;
            int count = 0;
            valueText = rest.Substring(0, rest.IndexOf(','));
            rest = rest.Substring(valueText.Length + 1);
            int.TryParse(valueText, out count);
            for (int i = 0; i < count; i++)
            {
                item = default(GDLParameter);
                parameterName = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(parameterName.Length + 1);
                item.name = parameterName;
                typeTag = rest.Substring(0, rest.IndexOf(','));
                rest = rest.Substring(typeTag.Length + 1);
                // The tags shared with ParseIfcProperties mean the same kinds there: buz() marks
                // text and bva() marks integers.
                if (typeTag == StringTable.buz())
                {
                    item.Type = PARAMETERTYPE.STRING;
                }
                else if (typeTag == StringTable.bva())
                {
                    item.Type = PARAMETERTYPE.INTEGER;
                }
                else if (typeTag == StringTable.buf())
                {
                    item.Type = PARAMETERTYPE.LENGTH;
                }
                else if (typeTag == StringTable.bvb())
                {
                    item.Type = PARAMETERTYPE.ANGLE;
                }
                else if (typeTag == StringTable.bvc())
                {
                    item.Type = PARAMETERTYPE.INTEGER_ARRAY;
                }
                else if (typeTag == StringTable.bvd())
                {
                    item.Type = PARAMETERTYPE.LENGTH_ARRAY;
                }
                else if (typeTag == StringTable.bve())
                {
                    item.Type = PARAMETERTYPE.ANGLE_ARRAY;
                }
                if (item.Type == PARAMETERTYPE.STRING)
                {
                    lengthText = rest.Substring(0, rest.IndexOf(' '));
                    rest = rest.Substring(lengthText.Length + 1);
                    valueText = rest.Substring(0, int.Parse(lengthText));
                    rest = rest.Substring(valueText.Length + 1);
                    item.str = valueText;
                }
                else
                {
                    // Integer, length and angle arrays are left out of the dictionary. The loop
                    // moves on without consuming any value text for them, so the line must carry
                    // no value for arrays.
                    if (item.Type != PARAMETERTYPE.LENGTH && item.Type != PARAMETERTYPE.INTEGER && item.Type != PARAMETERTYPE.ANGLE)
                    {
                        continue;
                    }
                    valueText = rest.Substring(0, rest.IndexOf(','));
                    rest = rest.Substring(valueText.Length + 1);
                    // Integer parameters are also parsed as doubles here; LoadObjects reads
                    // numeric parameters through GetGDLParameterValue_Double.
                    double.TryParse(valueText, out item.real);
                }
                // When a parameter name repeats, the first parameter is kept.
                if (!dictionary.ContainsKey(item.name))
                {
                    dictionary.Add(item.name, item);
                }
            }
            return dictionary;
        }

        /// <summary>
        /// Reads the attribute file as six sections in a fixed order: beam attributes, column
        /// attributes, profile rows, levels, slab attributes and door attributes. The first section
        /// has one discarded line before its count; each later section has two. After every count
        /// comes one more discarded line, then that many rows. A missing file returns true and
        /// leaves every attribute dictionary and NamedValues holding whatever they held before. A
        /// short file makes ReadLine return null, the following Split throws, and the method
        /// returns false.
        /// </summary>
        private bool LoadAttributes(string folder)
        {
            string path = folder + StringTable.bux();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            bool succeeded = true;
            try
            {
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                // All seven dictionaries are recreated before any row is read, so a failure midway
                // leaves them partly filled rather than holding earlier data.
                DataRegistry.beamAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.columnAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.wallAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.levelAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.slabAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.doorAttributes = new Dictionary<int, AttributeStruct>();
                DataRegistry.profileInfos = new Dictionary<int, ProfileInfo>();
                // The same variable is reused for every row. Calling init() between sections
                // resets the fields a section does not set, such as doubleValue and the four
                // flags.
                AttributeStruct attributeStruct = default(AttributeStruct);
                attributeStruct.init();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out var count);
                reader.ReadLine();
                // Rows with fewer than two fields are skipped but still count toward the section's
                // total. A later row with the same index replaces the earlier entry, and an index
                // that fails to parse becomes key 0.
                for (int index = 0; index < count; index++)
                {
                    string[] array = reader.ReadLine().Split(',');
                    if (array.Length > 1)
                    {
                        int.TryParse(array[0], out attributeStruct.index);
                        attributeStruct.name = array[1];
                        if (DataRegistry.beamAttributes.ContainsKey(attributeStruct.index))
                        {
                            DataRegistry.beamAttributes[attributeStruct.index] = attributeStruct;
                        }
                        else
                        {
                            DataRegistry.beamAttributes.Add(attributeStruct.index, attributeStruct);
                        }
                    }
                }
                attributeStruct.init();
                reader.ReadLine();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out count);
                reader.ReadLine();
                for (int i = 0; i < count; i++)
                {
                    // Column attribute rows use the same index and name layout, and the same
                    // replacement rule, as the beam rows.
                    string[] columnRow = reader.ReadLine().Split(',');
                    if (columnRow.Length > 1)
                    {
                        int.TryParse(columnRow[0], out attributeStruct.index);
                        attributeStruct.name = columnRow[1];
                        if (DataRegistry.columnAttributes.ContainsKey(attributeStruct.index))
                        {
                            DataRegistry.columnAttributes[attributeStruct.index] = attributeStruct;
                        }
                        else
                        {
                            DataRegistry.columnAttributes.Add(attributeStruct.index, attributeStruct);
                        }
                    }
                }
                attributeStruct.init();
                reader.ReadLine();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out count);
                reader.ReadLine();
                for (int j = 0; j < count; j++)
                {
                    // Profile rows are passed whole to ProfileLoader.ParseAttributeLine. This
                    // method does not split them; it only takes their number from the section's
                    // count line.
                    ProfileLoader.ParseAttributeLine(reader.ReadLine(), attributeStruct);
                }
                attributeStruct.init();
                reader.ReadLine();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out count);
                reader.ReadLine();
                // Level rows hold an index, a name and an elevation, and elevations are stored
                // relative to the first row. With rows at 1000, 4000 and 7500, the stored values
                // are 0, 3000 and 6500. If the first row has fewer than three fields, baseLevel
                // stays 0 and the later elevations are kept as read.
                double baseLevel = 0.0;
                for (int levelIndex = 0; levelIndex < count; levelIndex++)
                {
                    string[] levelRow = reader.ReadLine().Split(',');
                    if (levelRow.Length > 2)
                    {
                        int.TryParse(levelRow[0], out attributeStruct.index);
                        attributeStruct.name = levelRow[1];
                        double.TryParse(levelRow[2], out attributeStruct.doubleValue);
                        if (levelIndex == 0)
                        {
                            baseLevel = attributeStruct.doubleValue;
                        }
                        attributeStruct.doubleValue -= baseLevel;
                        if (DataRegistry.levelAttributes.ContainsKey(attributeStruct.index))
                        {
                            DataRegistry.levelAttributes[attributeStruct.index] = attributeStruct;
                        }
                        else
                        {
                            DataRegistry.levelAttributes.Add(attributeStruct.index, attributeStruct);
                            // Only a new level index gets per-floor lists. A repeated index
                            // replaces the stored level but must not call AddFloor again, which
                            // would throw on the existing key.
                            this.AddFloor(attributeStruct.index);
                        }
                    }
                }
                // A project with exactly one level gets a second, synthetic level: its index is
                // one higher, its name has the StringTable.buy() suffix appended, and it sits 3000
                // above. For a single level 0 at elevation 0, level 1 is added at 3000. The values
                // come from attributeStruct as left by the last level row that was parsed.
                if (DataRegistry.levelAttributes.Count == 1)
                {
                    attributeStruct.index++;
                    attributeStruct.name += StringTable.buy();
                    attributeStruct.doubleValue += 3000.0;
                    DataRegistry.levelAttributes.Add(attributeStruct.index, attributeStruct);
                    this.AddFloor(attributeStruct.index);
                }
                // NamedValues mirrors levelAttributes, synthetic level included, in the
                // dictionary's enumeration order.
                NamedValues = System.Linq.Enumerable.ToList(System.Linq.Enumerable.Select(DataRegistry.levelAttributes.Values, attribute => new NamedValue(attribute.name, attribute.doubleValue)));
                attributeStruct.init();
                reader.ReadLine();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out count);
                reader.ReadLine();
                for (int k = 0; k < count; k++)
                {
                    // The column and wall loaders look up their type attribute key in this
                    // dictionary and search the name for marker texts to choose the element type.
                    string[] typeRow = reader.ReadLine().Split(',');
                    if (typeRow.Length > 1)
                    {
                        int.TryParse(typeRow[0], out attributeStruct.index);
                        attributeStruct.name = typeRow[1];
                        if (DataRegistry.slabAttributes.ContainsKey(attributeStruct.index))
                        {
                            DataRegistry.slabAttributes[attributeStruct.index] = attributeStruct;
                        }
                        else
                        {
                            DataRegistry.slabAttributes.Add(attributeStruct.index, attributeStruct);
                        }
                    }
                }
                attributeStruct.init();
                reader.ReadLine();
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out count);
                reader.ReadLine();
                for (int m = 0; m < count; m++)
                {
                    // Door attribute rows need at least seven fields: index, name, a double kept
                    // in doubleValue and four integer flags. The wall and slab loaders use
                    // doubleValue as the thickness of a composite, and the wall loader also checks
                    // the name for the parapet marker.
                    string[] compositeRow = reader.ReadLine().Split(',');
                    if (compositeRow.Length > 6)
                    {
                        int.TryParse(compositeRow[0], out attributeStruct.index);
                        attributeStruct.name = compositeRow[1];
                        double.TryParse(compositeRow[2], out attributeStruct.doubleValue);
                        int.TryParse(compositeRow[3], out attributeStruct.flag1);
                        int.TryParse(compositeRow[4], out attributeStruct.flag2);
                        int.TryParse(compositeRow[5], out attributeStruct.flag3);
                        int.TryParse(compositeRow[6], out attributeStruct.flag4);
                        if (DataRegistry.doorAttributes.ContainsKey(attributeStruct.index))
                        {
                            DataRegistry.doorAttributes[attributeStruct.index] = attributeStruct;
                        }
                        else
                        {
                            DataRegistry.doorAttributes.Add(attributeStruct.index, attributeStruct);
                        }
                    }
                }
            }
            catch
            {
                succeeded = false;
            }
            finally
            {
                // The reader is closed on every path: success, an exception, and the early returns
                // inside the try.
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads the column file: a discarded line and a count, then for each record a discarded
        /// line, an identity row, a discarded line and a geometry row. Records on a known level
        /// also have a discarded line and an IFC property line. The identity row gives the wrapper
        /// key, parent GUID, GUID, floor index and type attribute key. The type attribute's name
        /// decides whether the record is a column, post, foundation column or pile. Columns, posts
        /// and foundation columns go into the column collections, and piles into the pile
        /// collections.
        /// </summary>
        private bool LoadColumns(string folder)
        {
            string path = folder + StringTable.buv();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            DataColumn dataColumn = null;
            STRUCTURE_TYPE structureType;
            ELEMENT_TYPE elementType;
            Dictionary<string, IFCProperty> iFCProperties;
            double posX;
            double posY;
            double elevation;
            double width;
            double depth;
            double height;
            double sectionSize;
            double baseOffset;
            double topOffset;
            double rotation;
            int profileKey;
            int floorIndex;
            int typeAttributeKey;
            int structureCode;
            int fcGuid;
            string guid;
            string wrapperKey;
            string parentKey;
            string attributeName;
            bool succeeded = true;
            try
            {
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                reader.ReadLine();
                // A non-numeric count becomes 0, so the file yields no columns and the method
                // still returns true.
                string line = reader.ReadLine();
                int.TryParse(line, out var count);
                for (int i = 0; i < count; i++)
                {
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    // -9999 marks a floor that was not read. Unless a level really has that index,
                    // the levelAttributes check below then skips the record.
                    floorIndex = -9999;
                    dataColumn = null;
                    elementType = ELEMENT_TYPE.COLUMN;
                    reader.ReadLine();
                    string[] array = reader.ReadLine().Split(',');
                    // An identity row with fewer than five fields leaves every identity value at
                    // its reset default.
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        // FormatGuid throws on text that is not a GUID, which ends the whole
                        // column load, not just this record.
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                        if (DataRegistry.slabAttributes.ContainsKey(typeAttributeKey))
                        {
                            attributeName = DataRegistry.slabAttributes[typeAttributeKey].name;
                            // The markers are tested in order, so a name containing both the POST
                            // marker and the FOUNDATIONCOLUMN marker becomes a post. A name with
                            // none of them, or a type key missing from slabAttributes, keeps
                            // COLUMN.
                            if (attributeName.Contains(StringTable.А()))
                            {
                                elementType = ELEMENT_TYPE.POST;
                            }
                            else if (attributeName.Contains(StringTable.ύ()))
                            {
                                elementType = ELEMENT_TYPE.FOUNDATIONCOLUMN;
                            }
                            else if (attributeName.Contains(StringTable.LoadText_18_4()))
                            {
                                elementType = ELEMENT_TYPE.PILE;
                            }
                        }
                    }
                    reader.ReadLine();
                    array = reader.ReadLine().Split(',');
                    // The geometry row needs at least 22 fields. Field 21 is the structure code: 0
                    // is a plain section, 3 a circular one, and any other value a profile looked
                    // up by key. Field 4 is that profile key into profileInfos.
                    if (array.Length > 21)
                    {
                        int.TryParse(array[4], out profileKey);
                        int.TryParse(array[21], out structureCode);
                        if (structureCode == 0)
                        {
                            structureType = STRUCTURE_TYPE.BASIC;
                            // Plain-section piles are dropped. The two lines read here are the
                            // record's property block, consumed so that the next iteration starts
                            // at the next record.
                            if (elementType == ELEMENT_TYPE.PILE)
                            {
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                continue;
                            }
                        }
                        else if (structureCode == 3)
                        {
                            structureType = STRUCTURE_TYPE.CIRCLE;
                        }
                        else
                        {
                            structureType = STRUCTURE_TYPE.PROFILE;
                        }
                        // Remaining fields by index: 1 goes to pn, 8 to fcGuid and 9 to pnDisp.
                        // Fields 10 and 11 are the plan position, 12 the base offset, 13 the top
                        // offset, 14 the height, 15 the width and 16 the depth. Field 18 is the
                        // slope angle in degrees, 19 the rotation in degrees and 20 the section
                        // size; field 17 is not read.
                        int.TryParse(array[1], out var pn);
                        int.TryParse(array[8], out fcGuid);
                        int.TryParse(array[9], out var pnDisp);
                        double.TryParse(array[10], out posX);
                        double.TryParse(array[11], out posY);
                        double.TryParse(array[12], out baseOffset);
                        double.TryParse(array[13], out topOffset);
                        double.TryParse(array[14], out height);
                        double.TryParse(array[15], out width);
                        double.TryParse(array[16], out depth);
                        double.TryParse(array[18], out var slopeAngle);
                        double.TryParse(array[19], out rotation);
                        double.TryParse(array[20], out sectionSize);
                        if (DataRegistry.levelAttributes.ContainsKey(floorIndex))
                        {
                            elevation = DataRegistry.levelAttributes[floorIndex].doubleValue;
                            // Sizes and angles are rounded to three decimals before use. The start
                            // point is rounded as a whole, while the end point is rounded only
                            // through its lean shift.
                            baseOffset = GeometryUtil.RoundTo(baseOffset, 3);
                            height = GeometryUtil.RoundTo(height, 3);
                            width = GeometryUtil.RoundTo(width, 3);
                            depth = GeometryUtil.RoundTo(depth, 3);
                            slopeAngle = GeometryUtil.RoundTo(slopeAngle, 3);
                            sectionSize = GeometryUtil.RoundTo(sectionSize, 3);
                            // The start point sits at the level's relative elevation plus the base
                            // offset, and the end point one column height above that. The top
                            // offset read from the file is replaced by 0 before it is passed on.
                            // Example: a level at 3000, base offset -100 and height 3200 give
                            // start z 2900 and end z 6100.
                            double baseZ = elevation + baseOffset;
                            Vector3 startPoint = new Vector3(posX, posY, baseZ).RoundTo(3);
                            elevation = DataRegistry.levelAttributes[floorIndex].doubleValue + height + baseOffset;
                            topOffset = 0.0;
                            Vector3 endPoint = new Vector3(posX, posY, elevation);
                            // A slope other than 90 degrees leans the column, moving the top in +Y
                            // by height / tan(slope). For height 3000 and slope 60 the shift is
                            // 3000 / 1.7321, rounded to 1732.051. The 0.0001 tolerance keeps an
                            // exact 90 from going through the tangent.
                            if (System.Math.Abs(slopeAngle - 90.0) > 0.0001)
                            {
                                double shift = height / System.Math.Tan(GeometryUtil.ToRadians(slopeAngle));
                                shift = GeometryUtil.RoundTo(shift, 3);
                                endPoint = new Vector3(posX, posY + shift, elevation);
                            }
                            // The leaned top is then turned about the start point by the rotation,
                            // still in degrees here, so the lean follows the column's orientation.
                            // A rotation within 0.0001 of 0 skips the call.
                            if (System.Math.Abs(rotation - 0.0) > 0.0001)
                            {
                                GeometryUtil.RotatePoint(startPoint, rotation, ref endPoint);
                            }
                            // Both angles become radians only after RotatePoint has used the
                            // degree value, and the DataColumn constructors receive radians.
                            slopeAngle = GeometryUtil.ToRadians(slopeAngle);
                            rotation = GeometryUtil.ToRadians(rotation);
                            line = reader.ReadLine();
                            line = reader.ReadLine();
                            // The IFC properties are parsed before the switch because the profile
                            // branch reads the reference-direction flag from them and may build
                            // profile definitions from them.
                            iFCProperties = this.ParseIfcProperties(line);
                            switch (structureType)
                            {
                                case STRUCTURE_TYPE.BASIC:
                                    dataColumn = new DataColumn(wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, baseOffset, topOffset, width, depth, sectionSize, pn, slopeAngle, rotation, pnDisp, height, fcGuid);
                                    break;
                                // Circular columns use another DataColumn overload, fed with the
                                // depth where the plain case passes width and depth.
                                case STRUCTURE_TYPE.CIRCLE:
                                    dataColumn = new DataColumn(wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, baseOffset, topOffset, depth, rotation, pn, slopeAngle, rotation, pnDisp, height, fcGuid);
                                    break;
                                case STRUCTURE_TYPE.PROFILE:
                                    // A profile known from the attribute file is used directly.
                                    // ProfileInfo is a class held in profileInfos, so setting
                                    // IsReferenceDirection changes the instance seen by every user
                                    // of that key, and the latest column decides the value.
                                    if (DataRegistry.profileInfos.ContainsKey(profileKey))
                                    {
                                        ProfileInfo profileInfo = DataRegistry.profileInfos[profileKey];
                                        profileInfo.IsReferenceDirection = IfcPropertyExtensions.Get_IFCProperty_Bool(iFCProperties, StringTable.buw());
                                        // CreateProfileColumn's parameter names do not match what
                                        // is passed. The base offset arrives as cLevel, the top
                                        // offset as bLevel, the width as angle, the depth as
                                        // refAngle, the section size as height and the column
                                        // height as offset.
                                        dataColumn = this.CreateProfileColumn(profileInfo, wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, baseOffset, topOffset, width, depth, iFCProperties, sectionSize, pn, slopeAngle, rotation, pnDisp, height, fcGuid);
                                    }
                                    else
                                    {
                                        // Otherwise ProfileLoader.LoadProfilesFromProperties may
                                        // build the profile from this element's IFC properties. It
                                        // takes the key by reference, so the second lookup uses
                                        // whatever key it leaves behind.
                                        ProfileLoader.LoadProfilesFromProperties(iFCProperties, ref profileKey);
                                        if (DataRegistry.profileInfos.ContainsKey(profileKey))
                                        {
                                            ProfileInfo loadedProfile = DataRegistry.profileInfos[profileKey];
                                            loadedProfile.IsReferenceDirection = IfcPropertyExtensions.Get_IFCProperty_Bool(iFCProperties, StringTable.buw());
                                            dataColumn = this.CreateProfileColumn(loadedProfile, wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, baseOffset, topOffset, width, depth, iFCProperties, sectionSize, pn, slopeAngle, rotation, pnDisp, height, fcGuid);
                                        }
                                        else
                                        {
                                            // With no profile either way, a column of
                                            // PROFILETYPE.NoType is built without profile data and
                                            // named from wallAttributes. The indexer throws
                                            // KeyNotFoundException when the key is missing there
                                            // too, which ends the column load with false.
                                            dataColumn = new DataColumn(wrapperKey, parentKey, guid, floorIndex, PROFILETYPE.NoType, startPoint, endPoint, baseOffset, topOffset, null, rotation, pn, slopeAngle, rotation, pnDisp, height, fcGuid, DataRegistry.wallAttributes[profileKey].name);
                                        }
                                    }
                                    break;
                            }
                            // dataColumn stays null when CreateProfileColumn meets a profile type
                            // it has no case for, and such records are dropped without notice.
                            if (dataColumn != null)
                            {
                                dataColumn.IFCProperties = iFCProperties;
                                // Columns, posts and foundation columns share the main column
                                // collections. Piles, which reach this point only with a non-plain
                                // section, go to the separate pile collections.
                                if (elementType == ELEMENT_TYPE.COLUMN || elementType == ELEMENT_TYPE.POST || elementType == ELEMENT_TYPE.FOUNDATIONCOLUMN)
                                {
                                    this.RegisterColumn(dataColumn, floorIndex);
                                }
                                else if (elementType == ELEMENT_TYPE.PILE)
                                {
                                    this.RegisterPile(dataColumn, floorIndex, guid);
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                // An exception stops at the failing record. Columns registered and STB sections
                // appended before it stay in place.
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads the beam file: for each record an identity row, a geometry row, a segment table
        /// and an IFC property line, each after discarded lines. The segment table describes the
        /// cross-section along the length: one segment is a uniform or tapered beam, and three
        /// segments are a haunched beam with start, middle and end parts. Plain sections become
        /// DataBeam objects directly, while profiled ones go through CreateProfileBeam, which also
        /// records their steel sections in the STB tables.
        /// </summary>
        private bool LoadBeams(string folder)
        {
            string path = folder + StringTable.buu();
            if (!File.Exists(path))
            {
                return true;
            }
            ProfileInfo profileInfo = null;
            ProfileInfo middleProfile = null;
            ProfileInfo endProfile = null;
            StreamReader reader = null;
            DataBeam dataBeam = null;
            STRUCTURE_TYPE structureType;
            Vector3 startPoint;
            Vector3 endPoint;
            Dictionary<string, IFCProperty> iFCProperties;
            double startX;
            double startY;
            double elevation;
            double endX;
            double endY;
            double endElevation;
            double width;
            double height;
            double slopeAngle;
            double rotation;
            double startOffset;
            double endOffset;
            int floorIndex;
            int profileKey;
            int typeAttributeKey;
            int structureCode;
            string guid;
            string wrapperKey;
            string parentKey;
            bool succeeded = true;
            try
            {
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                SegmentInfo segment;
                List<SegmentInfo> segments;
                int segmentCount;
                double segLength;
                double segWidthStart;
                double segHeightStart;
                double segWidthEnd;
                double segHeightEnd;
                double startWidth;
                double startHeight;
                double endWidth;
                double endHeight;
                double haunchStart;
                double haunchEnd;
                bool isSingleTaper;
                bool hasUniformStart;
                string line = reader.ReadLine();
                line = reader.ReadLine();
                string[] array;
                int.TryParse(line, out var count);
                for (int i = 0; i < count; i++)
                {
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    floorIndex = -9999;
                    dataBeam = null;
                    // Every per-record value is reset so nothing carries over from the previous
                    // beam. This matters for the haunch lengths and flags, which the uniform path
                    // never sets.
                    segments = new List<SegmentInfo>();
                    profileInfo = null;
                    middleProfile = null;
                    endProfile = null;
                    startWidth = 0.0;
                    startHeight = 0.0;
                    width = 0.0;
                    height = 0.0;
                    endWidth = 0.0;
                    endHeight = 0.0;
                    haunchStart = 0.0;
                    haunchEnd = 0.0;
                    isSingleTaper = false;
                    hasUniformStart = false;
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    // The identity row has the same layout as in the other loaders: wrapper key,
                    // parent GUID reformatted through FormatGuid, GUID, floor index and type
                    // attribute key.
                    array = line.Split(',');
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                    }
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    array = line.Split(',');
                    // Geometry fields by index: 0 is the haunch position and 2 the profile key.
                    // Fields 13 to 16 are the start and end plan coordinates, 17 the height, 18
                    // the start offset, 19 the width, 21 the slope in degrees, 22 the rotation and
                    // 24 the structure code. The structure type derived here is replaced below by
                    // one based on the first segment's profile attribute.
                    if (array.Length > 21)
                    {
                        int.TryParse(array[0], out var haunchPos);
                        int.TryParse(array[2], out profileKey);
                        int.TryParse(array[24], out structureCode);
                        structureType = structureCode == 0 ? STRUCTURE_TYPE.BASIC : STRUCTURE_TYPE.PROFILE;
                        double.TryParse(array[13], out startX);
                        double.TryParse(array[14], out startY);
                        double.TryParse(array[15], out endX);
                        double.TryParse(array[16], out endY);
                        double.TryParse(array[18], out startOffset);
                        double.TryParse(array[19], out width);
                        double.TryParse(array[17], out height);
                        double.TryParse(array[21], out slopeAngle);
                        double.TryParse(array[22], out rotation);
                        line = reader.ReadLine();
                        line = reader.ReadLine();
                        array = line.Split(',');
                        // The segment block is a count row, one discarded line, then one row per
                        // segment: profile key, length, start width, start height, end width and
                        // end height. SegmentInfo takes these as length, the two widths, the two
                        // heights and then the profile key. After the loop, profileKey holds the
                        // last segment's key.
                        int.TryParse(array[0], out segmentCount);
                        line = reader.ReadLine();
                        for (int s = 0; s < segmentCount; s++)
                        {
                            line = reader.ReadLine();
                            array = line.Split(',');
                            int.TryParse(array[0], out profileKey);
                            double.TryParse(array[1], out segLength);
                            double.TryParse(array[2], out segWidthStart);
                            double.TryParse(array[3], out segHeightStart);
                            double.TryParse(array[4], out segWidthEnd);
                            double.TryParse(array[5], out segHeightEnd);
                            // Rounding to three decimals before the exact equality tests below
                            // means sizes that differ only past the third decimal count as equal.
                            segWidthStart = GeometryUtil.RoundTo(segWidthStart, 3);
                            segHeightStart = GeometryUtil.RoundTo(segHeightStart, 3);
                            segWidthEnd = GeometryUtil.RoundTo(segWidthEnd, 3);
                            segHeightEnd = GeometryUtil.RoundTo(segHeightEnd, 3);
                            segment = new SegmentInfo(segLength, segWidthStart, segWidthEnd, segHeightStart, segHeightEnd, profileKey);
                            segments.Add(segment);
                        }
                        // Beams are built only on a known level. Their axis sits at the level's
                        // relative elevation, and the offsets travel separately from the points.
                        if (DataRegistry.levelAttributes.ContainsKey(floorIndex))
                        {
                            elevation = DataRegistry.levelAttributes[floorIndex].doubleValue;
                            startX = GeometryUtil.RoundTo(startX, 3);
                            startY = GeometryUtil.RoundTo(startY, 3);
                            elevation = GeometryUtil.RoundTo(elevation, 3);
                            endX = GeometryUtil.RoundTo(endX, 3);
                            endY = GeometryUtil.RoundTo(endY, 3);
                            width = GeometryUtil.RoundTo(width, 3);
                            height = GeometryUtil.RoundTo(height, 3);
                            slopeAngle = GeometryUtil.RoundTo(slopeAngle, 3);
                            startPoint = new Vector3(startX, startY, elevation);
                            endElevation = elevation;
                            endPoint = new Vector3(endX, endY, endElevation);
                            // The end offset adds the rise of the slope over the plan length,
                            // planLength * tan(slope), where 0.017453292519943295 is pi/180 and
                            // converts degrees to radians. A beam 6000 long at 5 degrees rises
                            // 6000 * 0.0874887 = 524.932, so a start offset of 100 gives an end
                            // offset of 624.932.
                            endOffset = GeometryUtil.RoundTo(startPoint.DistanceTo(endPoint) * System.Math.Tan(0.017453292519943295 * slopeAngle), 3) + startOffset;
                            line = reader.ReadLine();
                            line = reader.ReadLine();
                            iFCProperties = this.ParseIfcProperties(line);
                            // A first segment with profile attribute -1 means a plain section, and
                            // any other value a profile. An empty segment list makes segments[0]
                            // throw here, which ends the whole beam load.
                            structureType = segments[0].ProfileAttr == -1 ? STRUCTURE_TYPE.BASIC : STRUCTURE_TYPE.PROFILE;
                            // A single uniform segment gives the same start, middle and end sizes.
                            if (segments.Count == 1 && segments[0].WidthStart == segments[0].WidthEnd && segments[0].HeightStart == segments[0].HeightEnd)
                            {
                                startWidth = segments[0].WidthStart;
                                startHeight = segments[0].HeightStart;
                                width = segments[0].WidthStart;
                                height = segments[0].HeightStart;
                                endWidth = segments[0].WidthStart;
                                endHeight = segments[0].HeightStart;
                            }
                            else if (segments.Count == 1)
                            {
                                startWidth = segments[0].WidthStart;
                                startHeight = segments[0].HeightStart;
                                width = segments[0].WidthEnd;
                                height = segments[0].HeightEnd;
                                endWidth = segments[0].WidthEnd;
                                endHeight = segments[0].HeightEnd;
                                haunchStart = 0.0;
                                haunchEnd = 0.0;
                                isSingleTaper = true;
                                hasUniformStart = false;
                            }
                            else
                            {
                                // Two segments, or more than three, cannot be mapped to start,
                                // middle and end, so the record is skipped. Its property line has
                                // already been read, so the reader stays on record boundaries.
                                if (segments.Count != 3)
                                {
                                    continue;
                                }
                                // With three segments, the start size comes from the first
                                // segment's start, the middle from the second's start and the end
                                // from the third's end. The first and third lengths become the
                                // haunch lengths, so segments of 800, 4400 and 800 give haunches
                                // of 800 and 800. hasUniformStart is true when the first segment's
                                // start and end sizes match.
                                startWidth = segments[0].WidthStart;
                                startHeight = segments[0].HeightStart;
                                width = segments[1].WidthStart;
                                height = segments[1].HeightStart;
                                endWidth = segments[2].WidthEnd;
                                endHeight = segments[2].HeightEnd;
                                haunchStart = segments[0].Length;
                                haunchEnd = segments[2].Length;
                                isSingleTaper = false;
                                hasUniformStart = segments[0].WidthStart == segments[0].WidthEnd && segments[0].HeightStart == segments[0].HeightEnd;
                            }
                            switch (structureType)
                            {
                                case STRUCTURE_TYPE.BASIC:
                                    // Plain uniform beams use the short DataBeam constructor with
                                    // the rotation. Every other plain beam uses the constructor
                                    // that takes start and end sizes, and receives its haunch
                                    // lengths afterwards.
                                    if (segments.Count == 1 && segments[0].WidthStart == segments[0].WidthEnd && segments[0].HeightStart == segments[0].HeightEnd)
                                    {
                                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, width, height, startOffset, endOffset, rotation, haunchPos, slopeAngle);
                                    }
                                    else
                                    {
                                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, width, height, startWidth, startHeight, endWidth, endHeight, startOffset, endOffset, 0.0, hasUniformStart, isSingleTaper, haunchPos, slopeAngle);
                                        dataBeam.Haunch_start = haunchStart;
                                        dataBeam.Haunch_end = haunchEnd;
                                    }
                                    break;
                                case STRUCTURE_TYPE.PROFILE:
                                    {
                                        // The three profile slots are start, middle and end. The
                                        // start slot is the registry's own instance, and the
                                        // middle and end slots come from Duplicate, resized to the
                                        // middle and end width and height.
                                        ProfileInfo[] profiles = new ProfileInfo[3];
                                        profileKey = segments[0].ProfileAttr;
                                        if (DataRegistry.profileInfos.ContainsKey(profileKey))
                                        {
                                            profileInfo = DataRegistry.profileInfos[profileKey];
                                        }
                                        else
                                        {
                                            // Same fallback as for columns: ProfileLoader may
                                            // build the profile from the IFC properties and update
                                            // the key.
                                            ProfileLoader.LoadProfilesFromProperties(iFCProperties, ref profileKey);
                                            if (DataRegistry.profileInfos.ContainsKey(profileKey))
                                            {
                                                profileInfo = DataRegistry.profileInfos[profileKey];
                                            }
                                        }
                                        string profileInfoName = "";
                                        // Without a profile, the three slots stay null and only a
                                        // name is kept, taken from wallAttributes; a key missing
                                        // there throws and ends the beam load. CreateProfileBeam
                                        // then builds placeholder profiles carrying that name.
                                        if (profileInfo == null)
                                        {
                                            profileInfoName = DataRegistry.wallAttributes[profileKey].name;
                                        }
                                        else
                                        {
                                            profiles[0] = profileInfo;
                                            middleProfile = profileInfo.Duplicate(width, height);
                                            profiles[1] = middleProfile;
                                            endProfile = profileInfo.Duplicate(endWidth, endHeight);
                                            profiles[2] = endProfile;
                                        }
                                        // Arguments map onto CreateProfileBeam's parameters by
                                        // position. Width and height fill the relative centre
                                        // parameters, rotation fills angle, hasUniformStart fills
                                        // isTension and isSingleTaper fills isWallMirror. The
                                        // reference direction is passed as false.
                                        dataBeam = this.CreateProfileBeam(profiles, wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, startOffset, endOffset, width, height, rotation, false, hasUniformStart, isSingleTaper, haunchPos, slopeAngle, profileInfoName);
                                        dataBeam.Haunch_start = haunchStart;
                                        dataBeam.Haunch_end = haunchEnd;
                                        // Both axis points are raised by the highest Y coordinate
                                        // of the start profile. With CoordsY of -150, 0 and 150,
                                        // both points go up by 150.
                                        if (profileInfo != null && profileInfo.CoordsY != null && profileInfo.CoordsY.Count > 0)
                                        {
                                            double maxY = double.MinValue;
                                            // The loop scans every Y coordinate for the maximum.
                                            // The non-empty guard above keeps double.MinValue from
                                            // ever being added to the points.
                                            for (int c = 0; c < System.Linq.Enumerable.Count(profileInfo.CoordsY); c++)
                                            {
                                                maxY = System.Math.Max(maxY, profileInfo.CoordsY[c]);
                                            }
                                            dataBeam.Start = new Vector3(dataBeam.Start.X, dataBeam.Start.Y, dataBeam.Start.Z + maxY);
                                            dataBeam.End = new Vector3(dataBeam.End.X, dataBeam.End.Y, dataBeam.End.Z + maxY);
                                        }
                                        break;
                                    }
                            }
                            if (dataBeam != null)
                            {
                                dataBeam.IFCProperties = iFCProperties;
                                this.RegisterBeam(dataBeam, floorIndex, guid);
                            }
                        }
                    }
                }
            }
            catch
            {
                // Beams and STB section entries added before the failing record are not rolled
                // back.
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads the wall file: for each record an identity row and a geometry row with at least 30
        /// fields. Walls on a known level also have a property block whose fourth line is the IFC
        /// property line. Each wall gets four corner points, bottom and top at the start and end,
        /// with the top pair shifted sideways for a slanted wall. Walls are stored by floor, in
        /// wallList, and by wrapper key in wallsByName.
        /// </summary>
        private bool LoadWalls(string folder)
        {
            string path = folder + StringTable.bur();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            DataWall wallData = null;
            List<DataWall> list = null;
            STRUCTURE_TYPE structureType;
            Vector3 bottomStart;
            Vector3 bottomEnd;
            Vector3 topStart;
            Vector3 topEnd;
            ELEMENT_TYPE elementType;
            double startX;
            double startY;
            double elevation;
            double endX;
            double endY;
            double endElevation;
            double thickness;
            double height;
            double baseOffset;
            double slantAngle;
            int floorIndex;
            int typeAttributeKey;
            int profileKey;
            int compositeKey;
            int structureCode;
            string guid;
            string wrapperKey;
            string parentKey;
            string attributeName;
            bool succeeded = true;
            try
            {
                int count;
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                string line = reader.ReadLine();
                line = reader.ReadLine();
                int.TryParse(line, out count);
                for (int i = 0; i < count; i++)
                {
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    attributeName = "";
                    floorIndex = -9999;
                    // -9999 for the floor and type key keeps a record without a readable identity
                    // row from matching a level or a slab attribute, unless such a key really
                    // exists.
                    typeAttributeKey = -9999;
                    wallData = null;
                    elementType = ELEMENT_TYPE.WALL;
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    string[] array = line.Split(',');
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                    }
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    array = line.Split(',');
                    // Geometry fields by index: 3 is the profile key and 4 the composite key.
                    // Fields 13 to 16 are the start and end plan coordinates, 18 the height, 19
                    // the base offset, 20 the thickness, 23 the slant angle in degrees and 26 the
                    // structure code (0 plain, 1 composite, otherwise profile).
                    if (array.Length > 29)
                    {
                        int.TryParse(array[3], out profileKey);
                        int.TryParse(array[4], out compositeKey);
                        double.TryParse(array[13], out startX);
                        double.TryParse(array[14], out startY);
                        double.TryParse(array[15], out endX);
                        double.TryParse(array[16], out endY);
                        double.TryParse(array[19], out baseOffset);
                        double.TryParse(array[20], out thickness);
                        double.TryParse(array[18], out height);
                        double.TryParse(array[23], out slantAngle);
                        int.TryParse(array[26], out structureCode);
                        // A wall becomes a parapet if the parapet marker appears in the name of
                        // its type attribute, of its composite for composite walls, or of its
                        // profile for profile walls. Each check can only set PARAPET, never clear
                        // it.
                        if (DataRegistry.slabAttributes.ContainsKey(typeAttributeKey))
                        {
                            attributeName = DataRegistry.slabAttributes[typeAttributeKey].name;
                            if (attributeName.Contains(StringTable.bus()))
                            {
                                elementType = ELEMENT_TYPE.PARAPET;
                            }
                        }
                        if (structureCode == 0)
                        {
                            structureType = STRUCTURE_TYPE.BASIC;
                        }
                        else if (structureCode == 1)
                        {
                            structureType = STRUCTURE_TYPE.COMPOSIT;
                            // For a composite wall, the thickness read from the row is replaced by
                            // the composite's thickness from doorAttributes when the composite key
                            // is known.
                            if (DataRegistry.doorAttributes.ContainsKey(compositeKey))
                            {
                                thickness = DataRegistry.doorAttributes[compositeKey].doubleValue;
                            }
                            if (DataRegistry.doorAttributes.ContainsKey(compositeKey))
                            {
                                if (DataRegistry.doorAttributes[compositeKey].name.Contains(StringTable.bus()))
                                {
                                    elementType = ELEMENT_TYPE.PARAPET;
                                }
                            }
                        }
                        else
                        {
                            structureType = STRUCTURE_TYPE.PROFILE;
                            if (DataRegistry.wallAttributes.ContainsKey(profileKey))
                            {
                                if (DataRegistry.wallAttributes[profileKey].name.Contains(StringTable.bus()))
                                {
                                    elementType = ELEMENT_TYPE.PARAPET;
                                }
                            }
                        }
                        if (DataRegistry.levelAttributes.ContainsKey(floorIndex))
                        {
                            // The bottom edge is at the level's relative elevation plus the base
                            // offset, and the top edge one height above it, with both ends at the
                            // same elevations. Example: a level at 3000, base offset 0 and height
                            // 2800 give bottom z 3000 and top z 5800.
                            elevation = DataRegistry.levelAttributes[floorIndex].doubleValue + baseOffset;
                            startX = GeometryUtil.RoundTo(startX, 3);
                            startY = GeometryUtil.RoundTo(startY, 3);
                            elevation = GeometryUtil.RoundTo(elevation, 3);
                            endX = GeometryUtil.RoundTo(endX, 3);
                            endY = GeometryUtil.RoundTo(endY, 3);
                            endElevation = elevation;
                            thickness = GeometryUtil.RoundTo(thickness, 3);
                            height = GeometryUtil.RoundTo(height, 3);
                            bottomStart = new Vector3(startX, startY, elevation);
                            bottomEnd = new Vector3(endX, endY, endElevation);
                            topStart = new Vector3(startX, startY, elevation + height);
                            topEnd = new Vector3(endX, endY, endElevation + height);
                            // A slant other than 90 degrees moves both top points sideways by
                            // height / tan(slant), while the bottom points stay put. A copy of the
                            // top end is rotated -90 degrees about the top start to get a
                            // direction across the wall, which is normalised and scaled. A height
                            // of 3000 at 80 degrees gives a shift of 3000 / 5.6713, rounded to
                            // 528.981.
                            if (System.Math.Abs(90.0 - slantAngle - 0.0) > 0.0001)
                            {
                                double shift;
                                Vector3 offsetPoint = new Vector3(topEnd.X, topEnd.Y, topEnd.Z);
                                shift = height / System.Math.Tan(GeometryUtil.ToRadians(slantAngle));
                                shift = GeometryUtil.RoundTo(shift, 3);
                                GeometryUtil.RotatePoint(topStart, -90.0, ref offsetPoint);
                                // Both points of this difference lie at the top height, so the
                                // direction has no vertical part and the shift stays horizontal.
                                Vector3 direction = offsetPoint - topStart;
                                direction = direction.Normalized();
                                direction *= shift;
                                topStart += direction;
                                topEnd += direction;
                            }
                            // DataWall receives the structure type and element type chosen above,
                            // together with the four corners.
                            wallData = new DataWall(wrapperKey, parentKey, guid, floorIndex, bottomStart, bottomEnd, topStart, topEnd, thickness, height, baseOffset, structureType, elementType);
                            if (wallData != null)
                            {
                                // The four lines read here are the wall's property block, and only
                                // the fourth is parsed as IFC properties.
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                wallData.IFCProperties = this.ParseIfcProperties(line);
                                if (DataRegistry.wallsByFloor.ContainsKey(floorIndex))
                                {
                                    DataRegistry.wallsByFloor[floorIndex].Add(wallData);
                                }
                                else
                                {
                                    list = new List<DataWall>();
                                    list.Add(wallData);
                                    DataRegistry.wallsByFloor.Add(floorIndex, list);
                                }
                                DataRegistry.wallList.Add(wallData);
                                // wallsByName uses Dictionary.Add, so a second wall with the same
                                // wrapper key throws ArgumentException and the wall load returns
                                // false after logging. By then that wall is already in
                                // wallsByFloor and wallList.
                                DataRegistry.wallsByName.Add(wrapperKey, wallData);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Within this class, only this loader logs its exception, through
                // AppUtilities.LogException, before returning false.
                AppUtilities.LogException(ex, "");
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads the slab file: for each record an identity row and a property row with at least 15
        /// fields. Slabs on a known level also have a vertex row and an IFC property line, each
        /// after a discarded line. The outline is a list of 3D vertices whose Z values are relative
        /// to the level. Slabs go into slabsByFloor, slabList and slabsByName.
        /// </summary>
        private bool LoadSlabs(string folder)
        {
            string path = folder + StringTable.buq();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            DataSlab dataSlab = null;
            List<DataSlab> list = null;
            STRUCTURE_TYPE structureType;
            List<Vector3> vertexList;
            double vertexX;
            double vertexY;
            double vertexZ;
            double elevation;
            double offset;
            double thickness;
            int floorIndex;
            int typeAttributeKey;
            int compositeKey;
            int structureCode;
            int vertexCount;
            string guid;
            string wrapperKey;
            string parentKey;
            bool succeeded = true;
            try
            {
                int count;
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                string line = reader.ReadLine();
                line = reader.ReadLine();
                int.TryParse(line, out count);
                for (int n = 0; n < count; n++)
                {
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    floorIndex = -9999;
                    dataSlab = null;
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    string[] array = line.Split(',');
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                    }
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    array = line.Split(',');
                    if (array.Length > 14)
                    {
                        // Fields by index: 1 is the composite key, 8 the thickness, 9 the offset
                        // and 11 the structure code. Only code 1 counts as composite and takes its
                        // thickness from doorAttributes; 0 and every other code are plain.
                        int.TryParse(array[1], out compositeKey);
                        double.TryParse(array[8], out thickness);
                        double.TryParse(array[9], out offset);
                        int.TryParse(array[11], out structureCode);
                        if (structureCode == 0)
                        {
                            structureType = STRUCTURE_TYPE.BASIC;
                        }
                        else if (structureCode == 1)
                        {
                            structureType = STRUCTURE_TYPE.COMPOSIT;
                            if (DataRegistry.doorAttributes.ContainsKey(compositeKey))
                            {
                                thickness = DataRegistry.doorAttributes[compositeKey].doubleValue;
                            }
                        }
                        else
                        {
                            structureType = STRUCTURE_TYPE.BASIC;
                        }
                        if (DataRegistry.levelAttributes.ContainsKey(floorIndex))
                        {
                            line = reader.ReadLine();
                            line = reader.ReadLine();
                            array = line.Split(',');
                            // The vertex row is a count followed by x, y and z for each vertex, so
                            // n vertices need more than 3n fields. A rectangle row of 13 fields, 4
                            // followed by twelve numbers, passes, while fewer than three vertices
                            // is skipped. Each vertex Z is added to the level's relative
                            // elevation.
                            int.TryParse(array[0], out vertexCount);
                            if (vertexCount > 2 && array.Length > vertexCount * 3)
                            {
                                elevation = DataRegistry.levelAttributes[floorIndex].doubleValue;
                                vertexList = new List<Vector3>();
                                for (int i = 0; i < vertexCount; i++)
                                {
                                    double.TryParse(array[1 + i * 3], out vertexX);
                                    double.TryParse(array[2 + i * 3], out vertexY);
                                    double.TryParse(array[3 + i * 3], out vertexZ);
                                    vertexList.Add(new Vector3(vertexX, vertexY, elevation + vertexZ));
                                }
                                dataSlab = new DataSlab(wrapperKey, parentKey, guid, floorIndex, vertexList, thickness, offset, structureType);
                                if (dataSlab != null)
                                {
                                    line = reader.ReadLine();
                                    line = reader.ReadLine();
                                    dataSlab.IFCProperties = this.ParseIfcProperties(line);
                                    if (DataRegistry.slabsByFloor.ContainsKey(floorIndex))
                                    {
                                        DataRegistry.slabsByFloor[floorIndex].Add(dataSlab);
                                    }
                                    else
                                    {
                                        list = new List<DataSlab>();
                                        list.Add(dataSlab);
                                        DataRegistry.slabsByFloor.Add(floorIndex, list);
                                    }
                                    DataRegistry.slabList.Add(dataSlab);
                                    // As with walls, a duplicate wrapper key throws on
                                    // slabsByName.Add after the slab is already in slabsByFloor
                                    // and slabList, and the slab load returns false.
                                    DataRegistry.slabsByName.Add(wrapperKey, dataSlab);
                                }
                            }
                            else
                            {
                                // A slab with an unusable vertex row still consumes its two
                                // property lines, so the next record starts in the right place.
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                            }
                        }
                    }
                }
            }
            catch
            {
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads the object file and turns library objects into beams or column objects according
        /// to their name. For each record it reads an identity row and an object row. Objects on a
        /// known level also have an IFC property line and a GDL parameter line. Names listed in
        /// DataRegistry.beamLabels become DataBeam objects built from GDL parameters, names in
        /// columnLabels become DataObject entries in the object collections, and any other object
        /// is read but not stored.
        /// </summary>
        private bool LoadObjects(string folder)
        {
            string path = folder + StringTable.bue();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            DataObject dataObject = null;
            Vector3 position;
            double offsetZ;
            double posX;
            double posY;
            double elevation;
            double width;
            double depth;
            double rotation;
            int floorIndex;
            int typeAttributeKey;
            string guid;
            string wrapperKey;
            string parentKey;
            string objectName;
            bool isMirrored;
            bool succeeded = true;
            try
            {
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                string line = reader.ReadLine();
                line = reader.ReadLine();
                int.TryParse(line, out var count);
                for (int i = 0; i < count; i++)
                {
                    objectName = "";
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    floorIndex = -9999;
                    dataObject = null;
                    posX = 0.0;
                    posY = 0.0;
                    width = 0.0;
                    depth = 0.0;
                    rotation = 0.0;
                    isMirrored = false;
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    string[] array = line.Split(',');
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                    }
                    line = reader.ReadLine();
                    line = reader.ReadLine();
                    array = line.Split(',');
                    // Object row fields by index: 0 is the object name, 3 and 4 the plan position,
                    // 5 the width, 6 the depth, 7 the Z offset, 8 the rotation in degrees and 9
                    // the mirror flag, which is true only when it equals StringTable.ұ().
                    if (array.Length > 4)
                    {
                        objectName = array[0];
                        double.TryParse(array[3], out posX);
                        double.TryParse(array[4], out posY);
                        double.TryParse(array[5], out width);
                        double.TryParse(array[6], out depth);
                        double.TryParse(array[7], out offsetZ);
                        double.TryParse(array[8], out rotation);
                        isMirrored = array[9] == StringTable.ұ();
                        if (DataRegistry.levelAttributes.ContainsKey(floorIndex))
                        {
                            posX = GeometryUtil.RoundTo(posX, 3);
                            posY = GeometryUtil.RoundTo(posY, 3);
                            elevation = DataRegistry.levelAttributes[floorIndex].doubleValue;
                            // The object's position sits at the level elevation; its Z offset is
                            // kept separately and becomes the base of the beam offsets below.
                            position = new Vector3(posX, posY, elevation);
                            offsetZ = GeometryUtil.RoundTo(offsetZ, 3);
                            width = GeometryUtil.RoundTo(width, 3);
                            depth = GeometryUtil.RoundTo(depth, 3);
                            offsetZ = GeometryUtil.RoundTo(offsetZ, 3);
                            rotation = GeometryUtil.RoundTo(rotation, 3);
                            dataObject = new DataObject(wrapperKey, parentKey, guid, floorIndex, objectName, width, depth, position, offsetZ, rotation);
                            if (dataObject != null)
                            {
                                // Two lines for IFC properties and two for GDL parameters follow,
                                // in that order. The beam and column branches below rely on the
                                // GDL values having been parsed first.
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                dataObject.IFCProperties = this.ParseIfcProperties(line);
                                line = reader.ReadLine();
                                line = reader.ReadLine();
                                dataObject.GDLParameters = ParseGdlParameters(line);
                                // Beam objects take their length from a GDL parameter, and a
                                // length that is not positive builds no beam.
                                if (System.Linq.Enumerable.Contains(DataRegistry.beamLabels, objectName))
                                {
                                    ProfileInfo profileInfo = null;
                                    ProfileInfo[] profiles = null;
                                    DataBeam dataBeam = null;
                                    Vector3 startPoint = new Vector3(posX, posY, elevation);
                                    double length = dataObject.GetGDLParameterValue_Double(StringTable.buf());
                                    if (!(length <= 0.0))
                                    {
                                        // The end point starts one length along +X from the
                                        // object's position and is then turned about the position
                                        // by the object's rotation in degrees. With position
                                        // (1000, 2000) and length 6000, the end is (7000, 2000)
                                        // before rotation.
                                        Vector3 endPoint = new Vector3(posX + length, posY, elevation);
                                        GeometryUtil.RotatePoint(startPoint, rotation, ref endPoint);
                                        double startOffset = offsetZ;
                                        double endOffset = startOffset;
                                        // Both offsets start from the object's Z offset and add
                                        // separate start and end GDL values, so a slope shows up
                                        // as different offsets rather than different point
                                        // heights.
                                        startOffset += dataObject.GetGDLParameterValue_Double(StringTable.bug());
                                        endOffset += dataObject.GetGDLParameterValue_Double(StringTable.buh());
                                        double haunchStart;
                                        double haunchEnd;
                                        // Objects named beamLabels[0] or beamLabels[2] use the
                                        // DataBeam constructor with start, middle and end sizes
                                        // taken from GDL parameters. The label-2 test fills the
                                        // argument slot that LoadBeams fills with hasUniformStart,
                                        // and the mirror flag fills the slot used for
                                        // isSingleTaper. This indexing needs beamLabels to hold at
                                        // least three entries.
                                        if (objectName == DataRegistry.beamLabels[0] || objectName == DataRegistry.beamLabels[2])
                                        {
                                            double startWidth = dataObject.GetGDLParameterValue_Double(StringTable.buj());
                                            double startHeight = dataObject.GetGDLParameterValue_Double(StringTable.buk());
                                            double middleWidth = dataObject.GetGDLParameterValue_Double(StringTable.ΐ());
                                            double middleHeight = dataObject.GetGDLParameterValue_Double(StringTable.Ώ());
                                            double endWidth = dataObject.GetGDLParameterValue_Double(StringTable.bul());
                                            double endHeight = dataObject.GetGDLParameterValue_Double(StringTable.bum());
                                            haunchStart = dataObject.GetGDLParameterValue_Double(StringTable.bun());
                                            haunchEnd = dataObject.GetGDLParameterValue_Double(StringTable.buo());
                                            int haunchPos = 0;
                                            double sectionHeightY = 0.0;
                                            dataBeam = new DataBeam(wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, middleWidth, middleHeight, startWidth, startHeight, endWidth, endHeight, startOffset, endOffset, 0.0, objectName == DataRegistry.beamLabels[2], isMirrored, haunchPos, sectionHeightY);
                                        }
                                        else
                                        {
                                            // Other beam labels become profiled beams.
                                            // CreateProfileFromParameters builds one ProfileInfo
                                            // per slot from parameter names formatted with three
                                            // different StringTable keys, for start, middle and
                                            // end. The call passes true for the reference
                                            // direction, the beamLabels[3] test for isTension and
                                            // the mirror flag for isWallMirror, so beamLabels
                                            // needs a fourth entry here.
                                            profiles = new ProfileInfo[3];
                                            profileInfo = CreateProfileFromParameters(dataObject, StringTable.Ү());
                                            profiles[0] = profileInfo;
                                            profileInfo = CreateProfileFromParameters(dataObject, StringTable.о());
                                            profiles[1] = profileInfo;
                                            profileInfo = CreateProfileFromParameters(dataObject, StringTable.ь());
                                            profiles[2] = profileInfo;
                                            int haunchPos = 0;
                                            double sectionHeightY = 0.0;
                                            dataBeam = this.CreateProfileBeam(profiles, wrapperKey, parentKey, guid, floorIndex, startPoint, endPoint, startOffset, endOffset, 0.0, 0.0, 0.0, true, objectName == DataRegistry.beamLabels[3], isMirrored, haunchPos, sectionHeightY, "");
                                            haunchStart = dataObject.GetGDLParameterValue_Double(StringTable.bun());
                                            haunchEnd = dataObject.GetGDLParameterValue_Double(StringTable.buo());
                                        }
                                        // Haunch lengths and both parameter sets are copied onto
                                        // the beam, which then joins the same collections as the
                                        // beams from the beam file.
                                        dataBeam.Haunch_start = haunchStart;
                                        dataBeam.Haunch_end = haunchEnd;
                                        dataBeam.IFCProperties = dataObject.IFCProperties;
                                        dataBeam.GDLParameters = dataObject.GDLParameters;
                                        this.RegisterBeam(dataBeam, floorIndex, guid);
                                    }
                                }
                                else if (System.Linq.Enumerable.Contains(DataRegistry.columnLabels, objectName))
                                {
                                    Vector3 columnPosition = new Vector3(posX, posY, elevation);
                                    DataObject columnObject = new DataObject(wrapperKey, parentKey, guid, floorIndex, objectName, width, depth, columnPosition, offsetZ, rotation);
                                    columnObject.IFCProperties = dataObject.IFCProperties;
                                    columnObject.GDLParameters = dataObject.GDLParameters;
                                    this.RegisterObject(columnObject, floorIndex, guid);
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Reads grid lines: for each record an identity row and a grid row with a label, start X,
        /// start Y, angle in degrees and length. Each grid becomes a flat segment at Z 0 running
        /// from the start point, one length along +X, turned about the start by the angle. For
        /// example, start (0, 0) with length 12000 gives an end of (12000, 0, 0) before rotation.
        /// Grids are not filtered by level; all of them go to gridList with their floor index
        /// attached.
        /// </summary>
        private bool LoadGrids(string folder)
        {
            string path = folder + StringTable.bub();
            if (!File.Exists(path))
            {
                return true;
            }
            StreamReader reader = null;
            int floorIndex;
            int typeAttributeKey;
            string guid;
            string wrapperKey;
            string parentKey;
            string label;
            bool succeeded = true;
            try
            {
                reader = new StreamReader(path, Encoding.GetEncoding(StringTable.buc()));
                reader.ReadLine();
                int.TryParse(reader.ReadLine(), out var count);
                for (int i = 0; i < count; i++)
                {
                    label = "";
                    guid = "";
                    wrapperKey = "";
                    parentKey = "";
                    floorIndex = -9999;
                    reader.ReadLine();
                    string[] array = reader.ReadLine().Split(',');
                    if (array.Length > 4)
                    {
                        wrapperKey = array[0];
                        parentKey = FormatGuid(array[1], StringTable.bud());
                        guid = array[2];
                        int.TryParse(array[3], out floorIndex);
                        int.TryParse(array[4], out typeAttributeKey);
                    }
                    reader.ReadLine();
                    array = reader.ReadLine().Split(',');
                    if (array.Length > 5)
                    {
                        label = array[0];
                        double.TryParse(array[1], out var startX);
                        double.TryParse(array[2], out var startY);
                        double.TryParse(array[3], out var angle);
                        double.TryParse(array[4], out var length);
                        // Start, angle and length are each rounded to three decimals before the
                        // end point is derived, so the end inherits the rounded start.
                        Vector3 startPoint = new Vector3(GeometryUtil.RoundTo(startX, 3), GeometryUtil.RoundTo(startY, 3), 0.0);
                        Vector3 endPoint = startPoint + new Vector3(1.0, 0.0, 0.0) * GeometryUtil.RoundTo(length, 3);
                        GeometryUtil.RotatePoint(startPoint, GeometryUtil.RoundTo(angle, 3), ref endPoint);
                        DataRegistry.gridList.Add(new DataGrid(wrapperKey, parentKey, guid, floorIndex, label, startPoint, endPoint));
                        // This extra line read after adding the grid completes the record.
                        reader.ReadLine();
                    }
                }
            }
            catch
            {
                succeeded = false;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
            }
            return succeeded;
        }

        /// <summary>
        /// Makes a steel or RC column from a resolved profile and makes sure its section exists in
        /// the STB steel section tables. For each steel type it searches the matching table by
        /// exact equality of the dimensions. On a hit, the table's name is copied into
        /// profileInfo.Name; on a miss, a new entry is appended under the profile's current name.
        /// RC profiles need no table entry, and any profile type without a case returns null.
        /// </summary>
        private DataColumn CreateProfileColumn(ProfileInfo profileInfo, string wrapperKey, string parentKey, string guid, int index, Vector3 startPos, Vector3 endPos, double cLevel, double bLevel, double angle, double refAngle, Dictionary<string, IFCProperty> iFCProperties, double height, int pn, double pnAngle, double pnRefAngle, int pnDisp, double offset, int FCGUID)
        {
            int foundIndex;
            DataColumn dataColumn = null;
            // The dimensions are read once into locals; this method writes back only the Name and
            // NameY fields of profileInfo.
            double depth = profileInfo.Depth;
            double flangeWidth = profileInfo.FlangeWidth;
            double thickness1 = profileInfo.T1;
            double thickness2 = profileInfo.T2;
            double radius1 = profileInfo.RootRadius1;
            double radiusX = profileInfo.RadiusX;
            double depthY = profileInfo.DepthY;
            double flangeWidthY = profileInfo.FlangeWidthY;
            double thickness1Y = profileInfo.Thickness1Y;
            double thickness2Y = profileInfo.Thickness2Y;
            double radiusY = profileInfo.RadiusY;
            string type = profileInfo.Type;
            string typeY = profileInfo.TypeY;
            bool isReferenceDirection = profileInfo.IsReferenceDirection;
            PROFILETYPE profileType = profileInfo.ProfileType;
            switch (profileType)
            {
                case PROFILETYPE.RC:
                    dataColumn = new DataColumn(wrapperKey, parentKey, guid, index, startPos, endPos, cLevel, bLevel, angle, refAngle, height, pn, pnAngle, pnRefAngle, pnDisp, offset, FCGUID);
                    break;
                case PROFILETYPE.H:
                case PROFILETYPE.RollH:
                    {
                        foundIndex = -1;
                        // A root radius of exactly 0 marks a built-up H, matched on depth, flange
                        // width, both thicknesses and the reference-direction flag. Any other
                        // radius is a rolled H, matched also on radius and type. For example, 400,
                        // 200, 8 and 13 with radius 16 is looked up only in StbSecRoll_H.
                        if (radius1 == 0.0)
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].IsReferenceDirection == isReferenceDirection)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].name;
                                    break;
                                }
                            }
                            // A new entry copies the same fields that were compared, so the next
                            // column with identical dimensions finds it instead of adding another.
                            if (foundIndex == -1)
                            {
                                StbSecBuild_HClass newSection = new StbSecBuild_HClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.name = profileInfo.Name;
                                newSection.IsReferenceDirection = profileInfo.IsReferenceDirection;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H.Add(newSection);
                            }
                        }
                        else
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].r == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].type == type && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].IsReferenceDirection == isReferenceDirection)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_HClass newSection = new StbSecRoll_HClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r = radius1;
                                newSection.type = type;
                                newSection.name = profileInfo.Name;
                                newSection.IsReferenceDirection = profileInfo.IsReferenceDirection;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H.Add(newSection);
                            }
                        }
                        dataColumn = new DataColumn(wrapperKey, parentKey, guid, index, profileInfo.ProfileType, startPos, endPos, cLevel, bLevel, profileInfo, height, pn, pnAngle, pnRefAngle, pnDisp, offset, FCGUID, "");
                        break;
                    }
                case PROFILETYPE.Box:
                case PROFILETYPE.RollBox:
                case PROFILETYPE.Box_CFT:
                case PROFILETYPE.RollBox_CFT:
                    {
                        foundIndex = -1;
                        // Boxes follow the same radius rule. Built-up boxes match on A, B, t1 and
                        // t2, and rolled boxes on A, B, a single thickness t, the radius and the
                        // type. The CFT variants share the tables of their plain forms.
                        if (radius1 == 0.0)
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].t2 == thickness2)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecBuild_BOXClass newSection = new StbSecBuild_BOXClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.name = profileInfo.Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX.Add(newSection);
                            }
                        }
                        else
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].t == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].r == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_BOXClass newSection = new StbSecRoll_BOXClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t = thickness1;
                                newSection.r = radius1;
                                newSection.type = type;
                                newSection.name = profileInfo.Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX.Add(newSection);
                            }
                        }
                        dataColumn = new DataColumn(wrapperKey, parentKey, guid, index, profileInfo.ProfileType, startPos, endPos, cLevel, bLevel, profileInfo, height, pn, pnAngle, pnRefAngle, pnDisp, offset, FCGUID, "");
                        break;
                    }
                case PROFILETYPE.Pipe:
                case PROFILETYPE.Pipe_CFT:
                    foundIndex = -1;
                    for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe); j++)
                    {
                        // Pipes match on diameter and wall thickness only, with Depth supplying
                        // the diameter.
                        if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].D == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].t == thickness1)
                        {
                            foundIndex = j;
                            profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].name;
                            break;
                        }
                    }
                    if (foundIndex == -1)
                    {
                        StbSecPipeClass newSection = new StbSecPipeClass();
                        newSection.D = depth;
                        newSection.t = thickness1;
                        newSection.name = profileInfo.Name;
                        DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe.Add(newSection);
                    }
                    dataColumn = new DataColumn(wrapperKey, parentKey, guid, index, profileInfo.ProfileType, startPos, endPos, cLevel, bLevel, profileInfo, height, pn, pnAngle, pnRefAngle, pnDisp, offset, FCGUID, "");
                    break;
                case PROFILETYPE.Cross:
                case PROFILETYPE.CrossRoll:
                case PROFILETYPE.XHUT:
                case PROFILETYPE.XRollHURollT:
                case PROFILETYPE.XHDT:
                case PROFILETYPE.XRollHDRollT:
                case PROFILETYPE.YHRT:
                case PROFILETYPE.YRollHRRollT:
                case PROFILETYPE.YHLT:
                case PROFILETYPE.YRollHLRollT:
                    {
                        foundIndex = -1;
                        // Compound sections register two parts. The first part uses the X
                        // dimensions: Y-shaped types look in the rolled T table, the rolled cross
                        // and rolled X types in the rolled H table, and the rest in the built-up H
                        // table. The two rolled tables also compare RadiusX as r.
                        if (profileInfo.ProfileType == PROFILETYPE.YHLT || profileInfo.ProfileType == PROFILETYPE.YRollHLRollT || profileInfo.ProfileType == PROFILETYPE.YHRT || profileInfo.ProfileType == PROFILETYPE.YRollHRRollT)
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].r == radiusX && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_TClass newSection = new StbSecRoll_TClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r = radiusX;
                                newSection.type = type;
                                newSection.name = profileInfo.Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T.Add(newSection);
                            }
                        }
                        else if (profileInfo.ProfileType == PROFILETYPE.CrossRoll || profileInfo.ProfileType == PROFILETYPE.XRollHURollT || profileInfo.ProfileType == PROFILETYPE.XRollHDRollT)
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].r == radiusX && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_HClass newSection = new StbSecRoll_HClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r = radiusX;
                                newSection.type = type;
                                newSection.name = profileInfo.Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H.Add(newSection);
                            }
                        }
                        else
                        {
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t2 == thickness2)
                                {
                                    foundIndex = j;
                                    profileInfo.Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecBuild_HClass newSection = new StbSecBuild_HClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.name = profileInfo.Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H.Add(newSection);
                            }
                        }
                        // The second part uses the Y dimensions and writes NameY. X-shaped types
                        // add a T to StbSecRoll_T, the rolled cross and rolled Y types a rolled H,
                        // and the remaining cross and Y types a built-up H. A hit copies the found
                        // name into NameY; a miss appends an entry under the current NameY.
                        if (profileInfo.ProfileType == PROFILETYPE.XHDT || profileInfo.ProfileType == PROFILETYPE.XRollHDRollT || profileInfo.ProfileType == PROFILETYPE.XHUT || profileInfo.ProfileType == PROFILETYPE.XRollHURollT)
                        {
                            foundIndex = -1;
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].A == depthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].B == flangeWidthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t1 == thickness1Y && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t2 == thickness2Y && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].r == radiusY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].type == typeY)
                                {
                                    foundIndex = j;
                                    profileInfo.NameY = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_TClass newSection = new StbSecRoll_TClass();
                                newSection.A = depthY;
                                newSection.B = flangeWidthY;
                                newSection.t1 = thickness1Y;
                                newSection.t2 = thickness2Y;
                                newSection.r = radiusY;
                                newSection.type = typeY;
                                newSection.name = profileInfo.NameY;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T.Add(newSection);
                            }
                        }
                        else
                        {
                            foundIndex = -1;
                            if (profileInfo.ProfileType == PROFILETYPE.CrossRoll || profileInfo.ProfileType == PROFILETYPE.YRollHLRollT || profileInfo.ProfileType == PROFILETYPE.YRollHRRollT)
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].A == depthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].B == flangeWidthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t1 == thickness1Y && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t2 == thickness2Y && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].r == radiusY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].type == typeY)
                                    {
                                        foundIndex = j;
                                        profileInfo.NameY = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecRoll_HClass newSection = new StbSecRoll_HClass();
                                    newSection.A = depthY;
                                    newSection.B = flangeWidthY;
                                    newSection.t1 = thickness1Y;
                                    newSection.t2 = thickness2Y;
                                    newSection.r = radiusY;
                                    newSection.type = typeY;
                                    newSection.name = profileInfo.NameY;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H.Add(newSection);
                                }
                            }
                            else
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].A == depthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].B == flangeWidthY && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t1 == thickness1Y && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t2 == thickness2Y)
                                    {
                                        foundIndex = j;
                                        profileInfo.NameY = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecBuild_HClass newSection = new StbSecBuild_HClass();
                                    newSection.A = depthY;
                                    newSection.B = flangeWidthY;
                                    newSection.t1 = thickness1Y;
                                    newSection.t2 = thickness2Y;
                                    newSection.name = profileInfo.NameY;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H.Add(newSection);
                                }
                            }
                        }
                        dataColumn = new DataColumn(wrapperKey, parentKey, guid, index, profileInfo.ProfileType, startPos, endPos, cLevel, bLevel, profileInfo, height, pn, pnAngle, pnRefAngle, pnDisp, offset, FCGUID, "");
                        break;
                    }
            }
            return dataColumn;
        }

        /// <summary>
        /// Builds a beam from three profiles (start, middle and end) and makes sure each one's
        /// section is in the STB steel tables, using the same exact-match find-or-append rule as
        /// CreateProfileColumn. The first profile's type selects the case, and all three profiles
        /// are processed under it; RC needs no table. When the array has no first profile,
        /// placeholder profiles named profileInfoName are made. Types without a case leave the
        /// result null.
        /// </summary>
        private DataBeam CreateProfileBeam(ProfileInfo[] profileInfos, string wrapperKey, string parentKey, string guid, int index, Vector3 startPtn, Vector3 endPtn, double cLevel, double bLevel, double relativeCenterPostionX, double relativeCenterPostionY, double angle, bool isReferenceDirection, bool isTension, bool isWallMirror, int haunchPos, double sectionHeightY, string profileInfoName = "")
        {
            int foundIndex;
            DataBeam dataBeam = null;
            // Callers pass a three-element array. When slot 0 is non-null, the loops below also
            // read slots 1 and 2, so those must be non-null as well.
            if (profileInfos != null && profileInfos[0] != null)
            {
                switch (profileInfos[0].ProfileType)
                {
                    case PROFILETYPE.RC:
                        // For RC beams, the relative centre parameters go where the plain DataBeam
                        // constructor takes width and height; LoadBeams fills them with the beam's
                        // width and height.
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, relativeCenterPostionX, relativeCenterPostionY, cLevel, bLevel, angle, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.H:
                    case PROFILETYPE.RollH:
                    case PROFILETYPE.Brace_H:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            double radius1 = profileInfos[p].RootRadius1;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // Built-up H sections here match on A, B, t1 and t2 only, without the
                            // reference-direction test that CreateProfileColumn applies, so a beam
                            // can reuse an entry added for a column with either flag.
                            if (radius1 == 0.0)
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].t2 == thickness2)
                                    {
                                        foundIndex = j;
                                        profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecBuild_HClass newSection = new StbSecBuild_HClass();
                                    newSection.A = depth;
                                    newSection.B = flangeWidth;
                                    newSection.t1 = thickness1;
                                    newSection.t2 = thickness2;
                                    newSection.name = profileInfos[p].Name;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_H.Add(newSection);
                                }
                            }
                            else
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].r == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].type == type)
                                    {
                                        foundIndex = j;
                                        profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecRoll_HClass newSection = new StbSecRoll_HClass();
                                    newSection.A = depth;
                                    newSection.B = flangeWidth;
                                    newSection.t1 = thickness1;
                                    newSection.t2 = thickness2;
                                    newSection.r = radius1;
                                    newSection.type = type;
                                    newSection.name = profileInfos[p].Name;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_H.Add(newSection);
                                }
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Box:
                    case PROFILETYPE.RollBox:
                    case PROFILETYPE.Brace_Box:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            double radius1 = profileInfos[p].RootRadius1;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // Boxes use the same radius rule as H sections to choose between the
                            // built-up and rolled box tables.
                            if (radius1 == 0.0)
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].t2 == thickness2)
                                    {
                                        foundIndex = j;
                                        profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecBuild_BOXClass newSection = new StbSecBuild_BOXClass();
                                    newSection.A = depth;
                                    newSection.B = flangeWidth;
                                    newSection.t1 = thickness1;
                                    newSection.t2 = thickness2;
                                    newSection.name = profileInfos[p].Name;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecBuild_BOX.Add(newSection);
                                }
                            }
                            else
                            {
                                for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX); j++)
                                {
                                    if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].t == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].t == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].r == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].type == type)
                                    {
                                        foundIndex = j;
                                        profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX[j].name;
                                        break;
                                    }
                                }
                                if (foundIndex == -1)
                                {
                                    StbSecRoll_BOXClass newSection = new StbSecRoll_BOXClass();
                                    newSection.A = depth;
                                    newSection.B = flangeWidth;
                                    newSection.t = thickness1;
                                    newSection.t = thickness2;
                                    newSection.r = radius1;
                                    newSection.type = type;
                                    newSection.name = profileInfos[p].Name;
                                    DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_BOX.Add(newSection);
                                }
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Pipe:
                    case PROFILETYPE.Brace_Pipe:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            foundIndex = -1;
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].D == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].t == thickness1)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecPipeClass newSection = new StbSecPipeClass();
                                newSection.D = depth;
                                newSection.t = thickness1;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecPipe.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Brace_R:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double depth = profileInfos[p].Depth;
                            foundIndex = -1;
                            // Round bars match their Depth value against the table's R field.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoundBar); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoundBar[j].R == depth)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoundBar[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoundBarClass newSection = new StbSecRoundBarClass();
                                newSection.R = depth;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoundBar.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Channel:
                    case PROFILETYPE.Brace_M:
                    case PROFILETYPE.Brace_2M:
                    case PROFILETYPE.Brace_2M_Omote:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            double radius1 = profileInfos[p].RootRadius1;
                            double radius2 = profileInfos[p].RootRadius2;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // Channels and the M-type braces all go to the rolled C table, matched
                            // on both root radii as well as the four dimensions and the type.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].r1 == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].r2 == radius2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_CClass newSection = new StbSecRoll_CClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r1 = radius1;
                                newSection.r2 = radius2;
                                newSection.type = type;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_C.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.LipC:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double sectionHeight = profileInfos[p].SectionHeight;
                            double depth = profileInfos[p].Depth;
                            double sectionDepthC = profileInfos[p].SectionDepthC;
                            double thickness1 = profileInfos[p].T1;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // Lip channels compare H with SectionHeight, A with Depth, C with
                            // SectionDepthC and t with T1.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].H == sectionHeight && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].C == sectionDepthC && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].t == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecLipCClass newSection = new StbSecLipCClass();
                                newSection.H = sectionHeight;
                                newSection.A = depth;
                                newSection.C = sectionDepthC;
                                newSection.t = thickness1;
                                newSection.type = type;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Brace_C:
                    case PROFILETYPE.Brace_2C:
                    case PROFILETYPE.Brace_2C_Omote:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // C-type braces also use the LipC table but map fields differently:
                            // flange width goes to H and T2 to C.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].H == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].t == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].C == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecLipCClass newSection = new StbSecLipCClass();
                                newSection.A = depth;
                                newSection.H = flangeWidth;
                                newSection.t = thickness1;
                                newSection.C = thickness2;
                                newSection.type = type;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecLipC.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Brace_L:
                    case PROFILETYPE.Brace_2L:
                    case PROFILETYPE.Brace_2L_Omote:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            double radius1 = profileInfos[p].RootRadius1;
                            double radius2 = profileInfos[p].RootRadius2;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // L braces use the rolled L table and compare both root radii along
                            // with the four dimensions and the type.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].r1 == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].r2 == radius2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_LClass newSection = new StbSecRoll_LClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r1 = radius1;
                                newSection.r2 = radius2;
                                newSection.type = type;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_L.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Brace_T:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            double depth = profileInfos[p].Depth;
                            double thickness1 = profileInfos[p].T1;
                            double thickness2 = profileInfos[p].T2;
                            double radius1 = profileInfos[p].RootRadius1;
                            string type = profileInfos[p].Type;
                            foundIndex = -1;
                            // T braces use the rolled T table with RootRadius1 as r.
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].A == depth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].B == flangeWidth && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t1 == thickness1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].t2 == thickness2 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].r == radius1 && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].type == type)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecRoll_TClass newSection = new StbSecRoll_TClass();
                                newSection.A = depth;
                                newSection.B = flangeWidth;
                                newSection.t1 = thickness1;
                                newSection.t2 = thickness2;
                                newSection.r = radius1;
                                newSection.type = type;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecRoll_T.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                    case PROFILETYPE.Brace_FB:
                        for (int p = 0; p < profileInfos.Length; p++)
                        {
                            // Flat bars take their thickness from Depth and match on it and the
                            // flange width.
                            double thickness = profileInfos[p].Depth;
                            double flangeWidth = profileInfos[p].FlangeWidth;
                            foundIndex = -1;
                            for (int j = 0; j < System.Linq.Enumerable.Count(DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecFlatBar); j++)
                            {
                                if (DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecFlatBar[j].t == thickness && DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecFlatBar[j].B == flangeWidth)
                                {
                                    foundIndex = j;
                                    profileInfos[p].Name = DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecFlatBar[j].name;
                                    break;
                                }
                            }
                            if (foundIndex == -1)
                            {
                                StbSecFlatBarClass newSection = new StbSecFlatBarClass();
                                newSection.t = thickness;
                                newSection.B = flangeWidth;
                                newSection.name = profileInfos[p].Name;
                                DataRegistry.stbSettings.StbModel.StbSections.StbSecSteel.StbSecFlatBar.Add(newSection);
                            }
                        }
                        dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
                        break;
                }
            }
            else
            {
                // This path is for beams whose profile could not be resolved: three new
                // ProfileInfo objects carry only the name, and nothing is added to the STB tables.
                profileInfos[0] = new ProfileInfo(profileInfoName);
                profileInfos[1] = new ProfileInfo(profileInfoName);
                profileInfos[2] = new ProfileInfo(profileInfoName);
                dataBeam = new DataBeam(wrapperKey, parentKey, guid, index, startPtn, endPtn, profileInfos[0].ProfileType, cLevel, bLevel, profileInfos, angle, isTension, isWallMirror, haunchPos, sectionHeightY);
            }
            return dataBeam;
        }

        /// <summary>
        /// Adds a beam to its floor's list, creating the list if AddFloor never set that floor up,
        /// and to the flat beamList. The int argument is the floor index.
        /// </summary>
        private void RegisterBeam(DataBeam bData, int nextKey, string lowLevelGUID)
        {
            if (DataRegistry.beamsByFloor.ContainsKey(nextKey))
            {
                DataRegistry.beamsByFloor[nextKey].Add(bData);
            }
            else
            {
                List<DataBeam> list = new List<DataBeam>();
                list.Add(bData);
                DataRegistry.beamsByFloor.Add(nextKey, list);
            }
            DataRegistry.beamList.Add(bData);
        }

        /// <summary>
        /// Follows the same pattern for columns, posts and foundation columns, using columnsByFloor
        /// and columnList.
        /// </summary>
        private void RegisterColumn(DataColumn cData, int parentKey)
        {
            if (DataRegistry.columnsByFloor.ContainsKey(parentKey))
            {
                DataRegistry.columnsByFloor[parentKey].Add(cData);
            }
            else
            {
                List<DataColumn> list = new List<DataColumn>();
                list.Add(cData);
                DataRegistry.columnsByFloor.Add(parentKey, list);
            }
            DataRegistry.columnList.Add(cData);
        }

        /// <summary>
        /// Piles go to columnsByFloorOther and columnListOther. ResetCollections clears these, but
        /// AddFloor never pre-fills them, so their per-floor lists always come from this method.
        /// </summary>
        private void RegisterPile(DataColumn colData, int parentKey, string lowLevelGUID)
        {
            if (DataRegistry.columnsByFloorOther.ContainsKey(parentKey))
            {
                DataRegistry.columnsByFloorOther[parentKey].Add(colData);
            }
            else
            {
                List<DataColumn> list = new List<DataColumn>();
                list.Add(colData);
                DataRegistry.columnsByFloorOther.Add(parentKey, list);
            }
            DataRegistry.columnListOther.Add(colData);
        }

        /// <summary>
        /// Column-like objects from LoadObjects go to objectsByFloor and objectList, with a
        /// per-floor list created on demand.
        /// </summary>
        private void RegisterObject(DataObject objData, int nextKey, string lowLevelGUID)
        {
            if (DataRegistry.objectsByFloor.ContainsKey(nextKey))
            {
                DataRegistry.objectsByFloor[nextKey].Add(objData);
            }
            else
            {
                List<DataObject> list = new List<DataObject>();
                list.Add(objData);
                DataRegistry.objectsByFloor.Add(nextKey, list);
            }
            DataRegistry.objectList.Add(objData);
        }

        /// <summary>
        /// Builds one steel ProfileInfo from an object's GDL parameters, whose names are made by
        /// formatting StringTable patterns with the given key. An empty string for the first
        /// parameter makes it a channel, and anything else an H. The other parameters give the
        /// section height, flange width, two thicknesses and a radius. The profile name is
        /// formatted from those values, using a radius variant when the radius is non-zero.
        /// </summary>
        private static ProfileInfo CreateProfileFromParameters(DataObject data, string wrapperKey)
        {
            PROFILETYPE profileType;
            double sectionHeight;
            double flangeWidth;
            double thickness1;
            double thickness2;
            double radius;
            string profileName;
            string lipFlange;
            if (data.GetGDLParameterValue_String(string.Format(StringTable.btu(), wrapperKey)) == "" || data.GetGDLParameterValue_String(string.Format(StringTable.btu(), wrapperKey)) == "")
            {
                profileType = PROFILETYPE.Channel;
                lipFlange = StringTable.Ү();
            }
            else
            {
                profileType = PROFILETYPE.H;
                lipFlange = StringTable.џ();
            }
            sectionHeight = data.GetGDLParameterValue_Double(string.Format(StringTable.btv(), wrapperKey));
            flangeWidth = data.GetGDLParameterValue_Double(string.Format(StringTable.btw(), wrapperKey));
            thickness1 = data.GetGDLParameterValue_Double(string.Format(StringTable.btx(), wrapperKey));
            thickness2 = data.GetGDLParameterValue_Double(string.Format(StringTable.bty(), wrapperKey));
            radius = data.GetGDLParameterValue_Double(string.Format(StringTable.btz(), wrapperKey));
            if (profileType == PROFILETYPE.Channel)
            {
                if (radius == 0.0)
                {
                    profileName = string.Format(StringTable.bta(), flangeWidth.ToString(StringTable.Һ()), sectionHeight.ToString(StringTable.Һ()), thickness1.ToString(StringTable.btb()), thickness2.ToString(StringTable.btb()));
                }
                else
                {
                    profileName = string.Format(StringTable.btc(), flangeWidth.ToString(StringTable.Һ()), sectionHeight.ToString(StringTable.Һ()), thickness1.ToString(StringTable.btb()), thickness2.ToString(StringTable.btb()), radius.ToString(StringTable.btb()));
                }
            }
            else if (radius == 0.0)
            {
                profileName = string.Format(StringTable.btd(), flangeWidth.ToString(StringTable.Һ()), sectionHeight.ToString(StringTable.Һ()), thickness1.ToString(StringTable.btb()), thickness2.ToString(StringTable.btb()));
            }
            else
            {
                profileName = string.Format(StringTable.bua(), flangeWidth.ToString(StringTable.Һ()), sectionHeight.ToString(StringTable.Һ()), thickness1.ToString(StringTable.btb()), thickness2.ToString(StringTable.btb()), radius.ToString(StringTable.btb()));
            }
            return new ProfileInfo(profileType, profileName, 0, sectionHeight, flangeWidth, thickness1, thickness2, radius, lipFlange);
        }

        /// <summary>
        /// Parses the text as a GUID and writes it back with the given standard format specifier.
        /// Text that is not a GUID throws FormatException, and so does an unknown specifier.
        /// </summary>
        private static string FormatGuid(string text, string format)
        {
            Guid guid = new Guid(text);
            return guid.ToString(format);
        }

        /// <summary>
        /// Pairs a level's name with its elevation relative to the first level, as collected into
        /// NamedValues.
        /// </summary>
        internal class NamedValue
        {
            internal string Name;
            internal double Value;

            internal NamedValue(string name, double value)
            {
                Name = name;
                Value = value;
            }
        }
    }
}
