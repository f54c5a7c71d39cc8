/*
 * Turns one column into the flat list of ParamEntry records that the comparison works on, and
 * drives the export run that loads data, builds comparison results and reports the outcome.
 * BuildParameterList reads geometric fields straight off the column and looks everything else up
 * in column.IFCProperties. It groups entries by a running label that is reassigned between groups.
 * The branch taken depends on column.Kind, and inside each branch some groups appear only when a
 * marker key exists in IFCProperties, so list length varies per column. RunExport calls
 * DiffBuilder.TryBuildAll, LoadSourceData, BuildComparisonResults and HasAnyChange in that fixed
 * order and turns any exception into a logged error and a false result.
 */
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
        /// part follows, chosen by column.Kind. Any other kind gets only the common part. Order matters
        /// because entries are appended in sequence and each group is labelled by the current value
        /// of _部材の符号.
        /// </summary>
        internal static List<ParamEntry> BuildParameterList(DataColumn column, EnumKind kind)
        {
            // A new list is created on each call, so the caller owns the result and entries from
            // one column never mix with another's. Its length is 17 for a kind other than RC or
            // 木造. An RC column adds 71 or 74 more, and a 木造 column adds between 23 and 95.
            List<ParamEntry> list = new List<ParamEntry>();
            // Running group label: every Add that passes _部材の符号 takes whatever value it holds at
            // that moment, so moving an Add across one of the reassignments below silently changes
            // its group. It starts at 部材の符号 for the identification entries.
            EnumParamType _部材の符号 = EnumParamType.部材の符号;
            // The first three entries carry the shape, the type name and a constant value from
            // StringTable rather than a column field, so the third entry's value is the same for
            // every column.
            list.Add(new ParamEntry(StringTable.cas(), column.Shape, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.LoadText_18506_6(), column.TypeName, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.bvj(), StringTable.cat(), EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            // ID and FloorName pass the flag triple true, false, false, whereas the surrounding
            // entries pass false, false, true. The same true, false, false pattern recurs for the
            // three common IFC keys and for width and height in the RC branch, so a copied line
            // must keep the triple of the entry it imitates.
            list.Add(new ParamEntry(StringTable.Ί(), column.ID, EnumIfcKind.stringKind, _部材の符号, kind, true, false, false));
            list.Add(new ParamEntry(StringTable.Ό(), column.FloorName, EnumIfcKind.stringKind, _部材の符号, kind, true, false, false));
            // Plan-position and slant values are grouped under 部材のXY座標. Bottom.X and Bottom.Y are
            // tagged stringKind, while the slant angles use doubleKind and IsSlanted and
            // CoreAnchor use intKind.
            _部材の符号 = EnumParamType.部材のXY座標;
            list.Add(new ParamEntry(StringTable.Fragment019(), column.Bottom.X, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment020(), column.Bottom.Y, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.cau(), column.IsSlanted, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.cav(), column.SlantAngle, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment021(), column.SlantDirectionAngle, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.Fragment022(), column.CoreAnchor, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
            // The level group reads Z from OffsetBottom rather than from Bottom, whose X and Y
            // feed the position group above, and adds ColumnHeight as a double.
            _部材の符号 = EnumParamType.部材のレベル;
            list.Add(new ParamEntry(StringTable.byt(), column.OffsetBottom.Z, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
            list.Add(new ParamEntry(StringTable.bys(), column.ColumnHeight, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
            // Rotation forms its own group with a single entry holding column.Angle as a double.
            _部材の符号 = EnumParamType.部材の回転;
            list.Add(new ParamEntry(StringTable.Fragment023(), column.Angle, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
            // The three common IFC lookups that follow are labelled 部材その他. This label stays in
            // force for any kind that takes neither branch.
            _部材の符号 = EnumParamType.部材その他;
            // Several entries share column.IFCProperties as the value source. The label string passed
            // first tells them apart and serves as the key into that dictionary.
            list.Add(new ParamEntry(StringTable.bwn(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, true, false, false));
            list.Add(new ParamEntry(StringTable.Ή(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, true, false, false));
            list.Add(new ParamEntry(StringTable.bsw(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, true, false, false));
            // The branch is picked from column.Kind, yet the entries inside still record the kind
            // argument. A caller passing a kind that differs from column.Kind therefore gets RC or
            // 木造 entries tagged with that other kind, except for the RC strength and cover entries
            // further down, which pass EnumKind.RC.
            if (column.Kind == EnumKind.RC)
            {
                // FloorIndex joins the level group even though the common level entries came
                // earlier, so level entries are not contiguous in the list for an RC column.
                _部材の符号 = EnumParamType.部材のレベル;
                list.Add(new ParamEntry(StringTable.bvk(), column.FloorIndex, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                _部材の符号 = EnumParamType.断面寸法;
                // Width and height take their group from the literal 部材その他 argument, not from
                // _部材の符号, and share the true, false, false flag triple with ID and FloorName.
                list.Add(new ParamEntry(StringTable.Β(), column.Width, EnumIfcKind.doubleKind, EnumParamType.部材その他, kind, true, false, false));
                list.Add(new ParamEntry(StringTable.Α(), column.Height, EnumIfcKind.doubleKind, EnumParamType.部材その他, kind, true, false, false));
                // Every reinforcement entry below reads from column.IFCProperties under its own label.
                // Only the value kind differs, as string, int or double.
                _部材の符号 = EnumParamType.配筋情報;
                // The reinforcement run is 66 unconditional entries; none is guarded by
                // ContainsKey, so every RC column yields all 66 whatever keys its properties hold.
                list.Add(new ParamEntry(StringTable.Fragment118(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment119(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment120(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment121(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                // From here the value kind switches between string, int and double from one entry
                // to the next, so reordering or copying lines must carry each label's kind along
                // with it.
                list.Add(new ParamEntry(StringTable.Fragment122(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment123(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment124(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment125(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment126(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment127(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment128(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment129(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment130(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment131(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment132(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment133(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment134(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment135(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment136(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment137(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment138(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment139(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment140(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment141(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment142(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment143(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment144(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment145(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment146(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment147(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment148(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment149(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment150(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment151(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment152(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment153(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment154(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment155(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment156(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment157(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment158(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment159(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment160(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment161(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment162(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment130(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment163(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment164(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment165(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment166(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment167(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment168(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment169(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment170(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment171(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment172(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment173(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment174(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment175(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment176(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment177(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment178(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment179(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment180(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment181(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment182(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                // This entry and those below pass EnumKind.RC rather than kind, so they carry the RC
                // kind whatever kind the caller passed in.
                _部材の符号 = EnumParamType.部材のコンクリート強度;
                // One string entry forms the concrete-strength group, and the cover group follows
                // it.
                list.Add(new ParamEntry(StringTable.bww(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, EnumKind.RC, false, false, true));
                // The cover group's shape depends on one key. If it is present, a single combined
                // entry is used; if it is absent, four separate entries are added instead.
                _部材の符号 = EnumParamType.部材のかぶり;
                // Example: if IFCProperties holds the Fragment183 key, the RC branch adds 1 + 2 +
                // 66 + 1 + 1 = 71 entries; without it, 1 + 2 + 66 + 1 + 4 = 74. With the 17 common
                // entries the list is 88 or 91 long.
                if (column.IFCProperties.ContainsKey(StringTable.Fragment183()))
                {
                    list.Add(new ParamEntry(StringTable.Fragment183(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                }
                else
                {
                    // These four are added without checking that their own keys exist, so a column
                    // lacking the combined key still gets four cover entries.
                    list.Add(new ParamEntry(StringTable.Fragment184(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment185(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment186(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment187(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, EnumKind.RC, false, false, true));
                }
            }
            else if (column.Kind == EnumKind.木造)
            {
                // Every entry in this fixed run is added regardless of whether its key exists in
                // column.IFCProperties.
                _部材の符号 = EnumParamType.断面寸法;
                // The first 21 木造 entries are unconditional: one string followed by 20 doubles,
                // all in the 断面寸法 group.
                list.Add(new ParamEntry(StringTable.caw(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment024(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment025(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment026(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment027(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment028(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment029(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment030(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment031(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment032(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment033(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment034(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment035(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment036(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment037(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment038(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment039(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment040(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment041(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment042(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment043(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                // An optional single entry, present only when its own key is in IFCProperties, is
                // labelled 部材のコンクリート強度.
                if (column.IFCProperties.ContainsKey(StringTable.Fragment044()))
                {
                    _部材の符号 = EnumParamType.部材のコンクリート強度;
                    list.Add(new ParamEntry(StringTable.Fragment044(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                }
                // A second marker key gates a block of 71 entries. Its absence drops the whole
                // block at once, and the keys inside the block are not checked one by one.
                if (column.IFCProperties.ContainsKey(StringTable.Fragment045()))
                {
                    // The label is reset to 断面寸法 here because the optional entry above may have
                    // switched it to 部材のコンクリート強度. Without this line the block would inherit that
                    // label whenever the earlier key was present.
                    _部材の符号 = EnumParamType.断面寸法;
                    list.Add(new ParamEntry(StringTable.Fragment045(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment046(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment047(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment048(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                    // After four string entries the block mixes double and int kinds. Apart from
                    // the label, the value kind is the only thing that differs from one entry to
                    // the next.
                    list.Add(new ParamEntry(StringTable.Fragment049(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment050(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment051(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment052(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment053(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment054(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment055(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment056(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment057(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment058(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment059(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment060(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment061(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment062(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment063(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment064(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment065(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment066(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment067(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment068(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment069(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment070(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment071(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment072(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment073(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment074(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment075(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment076(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment077(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment078(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment079(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment080(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment081(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment082(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment083(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment084(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment085(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment086(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment087(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment088(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment089(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment090(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment091(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment092(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment093(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment094(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment095(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment096(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment097(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment098(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment099(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment100(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment101(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment102(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment103(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment104(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment105(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment106(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment107(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment108(), column.IFCProperties, EnumIfcKind.intKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment109(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment110(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment111(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment112(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment113(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment114(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                    list.Add(new ParamEntry(StringTable.Fragment115(), column.IFCProperties, EnumIfcKind.doubleKind, _部材の符号, kind, false, false, true));
                }
                // The joint group is assigned outside both ifs, so its two string entries end
                // every 木造 list regardless of the optional blocks. Example: with neither marker
                // key the branch adds 21 + 2 = 23 entries (40 in all); with both it adds 21 + 1 +
                // 71 + 2 = 95 (112 in all).
                _部材の符号 = EnumParamType.部材の継手;
                list.Add(new ParamEntry(StringTable.Fragment116(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
                list.Add(new ParamEntry(StringTable.Fragment117(), column.IFCProperties, EnumIfcKind.stringKind, _部材の符号, kind, false, false, true));
            }
            // For a kind that is neither RC nor 木造, the list ends after the 17 common entries.
            return list;
        }

        /// <summary>
        /// Runs one export and returns true only when every step completed without an exception and
        /// HasAnyChange reported a change. It returns false after an error or when nothing changed,
        /// and in both cases the user has already been shown a message box.
        /// </summary>
        internal static bool RunExport()
        {
            // Starts as success; the no-change path and the catch block are the only places that
            // clear it.
            bool flag = true;
            try
            {
                // TryBuildAll runs before the progress window is created, so an exception from it
                // reaches the catch without the window ever being shown.
                DiffBuilder.TryBuildAll();
                // The progress window is sized for three steps. The using block disposes it even
                // when a later step throws, and that happens before the catch block runs.
                using (FrmProgressBar bar = new FrmProgressBar(StringTable.Fragment189(), "", 3, "", ""))
                {
                    bar.Show();
                    // Step 1 is reported before LoadSourceData starts, so its text is on screen
                    // while the loading runs.
                    bar.UpdateProgress(1, StringTable.Fragment190(), "", "");
                    LoadSourceData();
                    // Steps 2 and 3 are reported back to back with no work between them, and the
                    // comparison then runs while step 3 is displayed.
                    bar.UpdateProgress(2, StringTable.Fragment191(), "", "");
                    bar.UpdateProgress(3, StringTable.Fragment192(), "", "");
                    // BuildComparisonResults is called only after LoadSourceData has returned, and
                    // HasAnyChange is called only after both have finished.
                    BuildComparisonResults();
                    // Closing here removes the progress window before any no-change message
                    // appears; the using block then disposes it.
                    bar.Close();
                }
                // This is reached only when no exception occurred. An export that finds no change
                // counts as unsuccessful and returns false.
                if (!HasAnyChange())
                {
                    flag = false;
                    // The no-change notice uses the Asterisk icon, distinct from the Hand icon
                    // used for errors in the catch block.
                    MessageBox.Show(StringTable.Fragment193(), AppConfig.SystemName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (Exception exception)
            {
                // Any exception from any step, including TryBuildAll, lands here. It is logged
                // first and then shown to the user.
                AppUtilities.LogException(exception, "");
                // The user sees a StringTable prefix followed by exception.Message only; anything
                // beyond the message is left to the log.
                MessageBox.Show(StringTable.Fragment194() + exception.Message, AppConfig.SystemName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                flag = false;
            }
            // True only on the path where no exception occurred and HasAnyChange returned true.
            return flag;
        }
    }
}
