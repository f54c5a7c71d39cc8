namespace BeamExport
{
    using DiffCommon;
    using DiffTool;
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;

    internal partial class BeamParamBuilder
    {
        /// <summary>
        /// Builds the ordered list of attributes to compare for one column. A fixed common part
        /// comes first: mark, position, level, rotation and the IFC property keys. An RC or timber
        /// part follows, chosen by f.Kind. Any other kind gets only the common part. Order matters
        /// because entries are appended in sequence and each group is labelled by the current value
        /// of _部材の符号.
        /// </summary>
        internal static List<ParamEntry> BuildParameterList(DataColumn f, EnumKind g)
        {
            List<ParamEntry> list = new List<ParamEntry>();
            // _部材の符号 holds the group for the entries that follow. It is reassigned before each
            // group, so moving an Add across a reassignment moves that attribute into a different
            // group.
            EnumParamType _部材の符号 = EnumParamType.部材の符号;
            list.Add(new ParamEntry(StringTable.cas(), f.Shape, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.LoadText_18506_6(), f.TypeName, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            // This entry compares a fixed string from StringTable rather than a column field, so
            // its value is the same for every column.
            list.Add(new ParamEntry(StringTable.bvj(), StringTable.cat(), EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            // The ID and floor name use the flag pattern true, false, false. The other common
            // entries use false, false, true.
            list.Add(new ParamEntry(StringTable.Ί(), f.ID, EnumIfcKind.stringKind, _部材の符号, g, true, false, false));
            list.Add(new ParamEntry(StringTable.Ό(), f.FloorName, EnumIfcKind.stringKind, _部材の符号, g, true, false, false));
            _部材の符号 = EnumParamType.部材のXY座標;
            list.Add(new ParamEntry(StringTable.Fragment019(), f.Bottom.X, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment020(), f.Bottom.Y, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            // The slant flag and the core anchor are stored as integers, while the two angles are
            // doubles. The value kind decides how each pair is compared.
            list.Add(new ParamEntry(StringTable.cau(), f.IsSlanted, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.cav(), f.SlantAngle, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment021(), f.SlantDirectionAngle, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment022(), f.CoreAnchor, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
            _部材の符号 = EnumParamType.部材のレベル;
            // Bottom offset and height go to the level group. The RC branch adds its floor index
            // to the same group later.
            list.Add(new ParamEntry(StringTable.byt(), f.OffsetBottom.Z, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
            list.Add(new ParamEntry(StringTable.bys(), f.ColumnHeight, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
            _部材の符号 = EnumParamType.部材の回転;
            list.Add(new ParamEntry(StringTable.Fragment023(), f.Angle, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
            _部材の符号 = EnumParamType.部材その他;
            // Several entries share f.IFCProperties as the value source. The label string passed
            // first tells them apart and serves as the key into that dictionary.
            list.Add(new ParamEntry(StringTable.bwn(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, true, false, false));
            list.Add(new ParamEntry(StringTable.Ή(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, true, false, false));
            list.Add(new ParamEntry(StringTable.bsw(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, true, false, false));
            // RC columns get the floor index, the section width and height, a long run of
            // reinforcement entries, and then the concrete strength and cover.
            if (f.Kind == EnumKind.RC)
            {
                _部材の符号 = EnumParamType.部材のレベル;
                list.Add(new ParamEntry(StringTable.bvk(), f.FloorIndex, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                _部材の符号 = EnumParamType.断面寸法;
                // These two entries pass EnumParamType.部材その他 directly rather than the 断面寸法 just
                // assigned to _部材の符号. They use the same true, false, false flag pattern as the
                // identity entries above.
                list.Add(new ParamEntry(StringTable.Β(), f.Width, EnumIfcKind.doubleKind, EnumParamType.部材その他, g, true, false, false));
                list.Add(new ParamEntry(StringTable.Α(), f.Height, EnumIfcKind.doubleKind, EnumParamType.部材その他, g, true, false, false));
                // Every reinforcement entry below reads from f.IFCProperties under its own label.
                // Only the value kind differs, as string, int or double.
                _部材の符号 = EnumParamType.配筋情報;
                list.Add(new ParamEntry(StringTable.Fragment118(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment119(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment120(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment121(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment122(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment123(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment124(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment125(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment126(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment127(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment128(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment129(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment130(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment131(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment132(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment133(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment134(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment135(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment136(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment137(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment138(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment139(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment140(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment141(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment142(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment143(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment144(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment145(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment146(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment147(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment148(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment149(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment150(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment151(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment152(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment153(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment154(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment155(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment156(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment157(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment158(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment159(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment160(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment161(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment162(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                // The key from Fragment130 is added a second time here, so it appears twice in the
                // RC list.
                list.Add(new ParamEntry(StringTable.Fragment130(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment163(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment164(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment165(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment166(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment167(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment168(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment169(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment170(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment171(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment172(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment173(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment174(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment175(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment176(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment177(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment178(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment179(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment180(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment181(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment182(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                // This entry and those below pass EnumKind.RC rather than g, so they carry the RC
                // kind whatever kind the caller passed in.
                _部材の符号 = EnumParamType.部材のコンクリート強度;
                list.Add(new ParamEntry(StringTable.bww(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, EnumKind.RC, false, false, true));
                // The cover group follows the concrete strength group. Both are assigned just
                // before use so that later entries do not inherit the reinforcement group.
                _部材の符号 = EnumParamType.部材のかぶり;
                // Only one of the two cover layouts is added, never both. When the model carries
                // the key from Fragment183, that single integer entry replaces the four entries
                // below. The choice follows the first column given, so the other model is checked
                // against keys picked from this one.
                if (f.IFCProperties.ContainsKey(StringTable.Fragment183()))
                {
                    list.Add(new ParamEntry(StringTable.Fragment183(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                }
                else
                {
                    list.Add(new ParamEntry(StringTable.Fragment184(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment185(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment186(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment187(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                }
            }
            else if (f.Kind == EnumKind.木造)
            {
                // Every entry in this fixed run is added regardless of whether its key exists in
                // f.IFCProperties.
                _部材の符号 = EnumParamType.断面寸法;
                list.Add(new ParamEntry(StringTable.caw(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment024(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment025(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment026(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment027(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment028(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment029(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment030(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment031(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment032(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment033(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment034(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment035(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment036(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment037(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment038(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment039(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment040(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment041(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment042(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment043(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                // This entry is added only when the key is present in this column's properties. An
                // absent key adds nothing, so the timber list length varies from column to column.
                if (f.IFCProperties.ContainsKey(StringTable.Fragment044()))
                {
                    // The group is switched to concrete strength for this one entry. The next
                    // block switches it back before adding anything.
                    _部材の符号 = EnumParamType.部材のコンクリート強度;
                    list.Add(new ParamEntry(StringTable.Fragment044(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                }
                // The presence of the Fragment045 key gates the whole block of sixty-odd entries
                // below. A column without it gets none of them.
                if (f.IFCProperties.ContainsKey(StringTable.Fragment045()))
                {
                    _部材の符号 = EnumParamType.断面寸法;
                    list.Add(new ParamEntry(StringTable.Fragment045(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment046(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment047(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment048(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment049(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment050(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment051(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment052(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment053(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment054(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment055(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment056(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment057(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment058(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment059(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment060(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment061(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment062(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment063(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment064(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment065(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment066(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment067(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment068(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment069(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment070(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment071(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment072(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment073(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment074(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment075(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment076(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment077(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment078(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment079(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment080(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment081(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment082(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment083(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment084(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment085(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment086(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment087(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment088(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment089(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment090(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment091(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment092(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment093(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment094(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment095(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment096(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment097(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment098(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment099(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment100(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment101(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment102(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment103(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment104(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment105(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment106(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment107(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment108(), f.IFCProperties, EnumIfcKind.intKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment109(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment110(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment111(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment112(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment113(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment114(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment115(), f.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, g, false, false, true));
                }
                // The joint entries are added for every timber column, whether or not either
                // optional block above was added. The type is reset here because the optional
                // blocks may have left it at either of two other values.
                _部材の符号 = EnumParamType.部材の継手;
                list.Add(new ParamEntry(StringTable.Fragment116(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment117(), f.IFCProperties, EnumIfcKind.stringKind, _部材の符号, g, false, false, true));
            }
            // The list returned is never null. For a kind other than RC or timber it holds the
            // common entries only.
            return list;
        }

        /// <summary>
        /// Runs the whole comparison behind a three-step progress window. It returns true only when
        /// the run finished without an exception and HasAnyChange reported a difference. It returns
        /// false when nothing changed, after showing a notice, and false after any exception, which
        /// is logged and shown.
        /// </summary>
        internal static bool RunExport()
        {
            bool flag = true;
            try
            {
                // This runs before the progress window is created, so any work it does is not
                // reflected in the bar. An exception here goes straight to the catch block and no
                // window is shown.
                DiffBuilder.TryBuildAll();
                // The total of 3 matches the three UpdateProgress calls below. Adding or removing
                // a step needs this count changed too.
                using (FrmProgressBar bar = new FrmProgressBar(StringTable.Fragment189(), "", 3, "", ""))
                {
                    bar.Show();
                    bar.UpdateProgress(1, StringTable.Fragment190(), "", "");
                    // The source data is loaded before the comparison results are built.
                    // BuildComparisonResults runs after it in this same block, so the load must
                    // finish first.
                    LoadSourceData();
                    // Steps 2 and 3 are reported back to back with no work between them, so the
                    // bar moves from 2 to 3 at once.
                    bar.UpdateProgress(2, StringTable.Fragment191(), "", "");
                    bar.UpdateProgress(3, StringTable.Fragment192(), "", "");
                    BuildComparisonResults();
                    // The window is closed before any message box below is shown, so the notice is
                    // not stacked on top of the progress window.
                    bar.Close();
                }
                // This is checked only after the comparison has finished. An unchanged result is
                // reported to the user and returned as false, the same value an error returns.
                if (!HasAnyChange())
                {
                    // The flag is cleared before the message box is shown. The return value does
                    // not depend on how the user dismisses the notice.
                    flag = false;
                    MessageBox.Show(StringTable.Fragment193(), AppConfig.SystemName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (Exception exception)
            {
                // The exception is logged before the message box. The message box blocks until the
                // user dismisses it, so the log is written even if the user leaves the dialog
                // open.
                AppUtilities.LogException(exception, "");
                // The exception message is appended to the fixed text. An exception with an empty
                // message shows the fixed text alone.
                MessageBox.Show(StringTable.Fragment194() + exception.Message, AppConfig.SystemName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                // Every exception from any step ends here and makes the method return false.
                // Callers cannot tell a failed run from one with no changes by the return value
                // alone.
                flag = false;
            }
            return flag;
        }
    }
}
