/*
 * Turns one wall record into an ordered, flat list of parameter entries, each pairing a label from
 * StringTable with a value taken from the wall, a value kind, a parameter group and three flags.
 * The list is built in a fixed sequence: identification entries, corner coordinates and sizes, one
 * int entry whose value picks a reinforcement layout, then one of three blocks of reinforcement
 * entries, and finally two closing string entries. The only state is the local list and the
 * current group held in paramType, so each entry lands in whichever group was last assigned. The
 * order of Add calls matters, because the branch decisions read the most recently added entry
 * through paramList.Last() rather than reading the wall again.
 */
using System.Collections.Generic;
using System.Linq;
using DiffCommon;
using NativeDataList = System.Collections.Generic.List<System.Collections.Generic.List<dynamic>>;

namespace BeamExport { 
    internal partial class BeamParamBuilder {
        /// <summary>
        /// Static and self-contained: it reads only the given wall and the StringTable labels and
        /// builds a fresh list on every call, so calls share nothing. A null wall throws
        /// NullReferenceException at the first property access, before anything is returned. Every
        /// entry is constructed with DiffTool.EnumKind.no, so the kind argument never varies within
        /// this method.
        /// </summary>
        internal static List<ParamEntry> BuildWallParams(DiffTool.DataWall wall) {
            // Entries are appended and never removed or reordered. The list's final order is
            // therefore exactly the order of the Add calls below, including the branch that runs.
            var paramList = new List<ParamEntry>();
            // paramType sets the parameter group for every entry added until it is reassigned. The groups
            // are set in this order: 部材の符号, 部材のXY座標, 部材その他, 配筋情報, then 部材その他 again.
            var paramType = EnumParamType.部材の符号;
            // The type name uses the flag pattern false,false,true, which it shares with the
            // coordinate list and every reinforcement entry. The ID, floor name, scalar
            // coordinates and closing entries use true,false,false instead. Keep a new entry's
            // flags in line with the neighbours it resembles.
            paramList.Add(new ParamEntry(StringTable.LoadText_18506_6(), wall.TypeName,
                EnumIfcKind.stringKind, paramType,DiffTool.EnumKind.no,false,false,true));
            // The ID and the floor name below are plain strings taken unchanged from the wall and
            // are both filed under 部材の符号.
            paramList.Add(new ParamEntry(StringTable.Ί(), wall.ID,
               EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            paramList.Add(new ParamEntry(StringTable.Ό(), wall.FloorName,
               EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // From here through the start offset, all seven entries are grouped under 部材のXY座標.
            // This group covers the corner list, the scalar coordinates, the height and the
            // offset.
            paramType = EnumParamType.部材のXY座標;
            // Bundles the four corners into one xyz entry in the order startLow, endLow, endHigh,
            // startHigh. That runs along the low edge from start to end and back along the high
            // edge, so consecutive points trace the outline. Swapping the last two would make the
            // sequence cross over itself.
            paramList.Add(new ParamEntry(StringTable.byn(), new List<Vector3> { wall.startLow, wall.endLow, wall.endHigh, wall.startHigh },
               EnumIfcKind.xyzKind, paramType, DiffTool.EnumKind.no, false, false, true));
            // Only X and Y of the two low corners get their own double entries; no separate Z or
            // high-corner entries are added. The high corners appear only inside the xyz list
            // above.
            paramList.Add(new ParamEntry(StringTable.byo(), wall.startLow.X,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            paramList.Add(new ParamEntry(StringTable.byp(), wall.startLow.Y,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // The end point mirrors the start point: X first, then Y, from endLow.
            paramList.Add(new ParamEntry(StringTable.byq(), wall.endLow.X,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            paramList.Add(new ParamEntry(StringTable.byr(), wall.endLow.Y,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // Height and start offset are copied as doubles with no conversion or rounding here,
            // so any units come straight from the wall record.
            paramList.Add(new ParamEntry(StringTable.bys(), wall.wallHeight,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            paramList.Add(new ParamEntry(StringTable.byt(), wall.startOffsetValue,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // This switch makes the int entry below the only entry in the first 部材その他 block. The
            // group is used again for the two closing entries after the reinforcement block.
            paramType = EnumParamType.部材その他;
            // This int entry must stay the last one added before the check below, because
            // paramList.Last() is what decides the reinforcement layout. Inserting any entry between the
            // two would make the check read that entry instead.
            paramList.Add(new ParamEntry(StringTable.byu(), wall.IFCProperties,
              EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // Reads back the Value of the entry just added rather than wall directly, so this relies
            // on ParamEntry holding that value as an int. A value of 0 selects layout 11 and any
            // other value selects 12. The cast throws if the stored Value is not a boxed int.
            var layout = (int)paramList.Last().Value == 0 ? 11 : 12;
            // Every entry from here until the next reset of paramType is grouped under 配筋情報. Moving this
            // line below the following Add would put that string entry in the 部材その他 group instead.
            paramType = EnumParamType.配筋情報;
            // The string entry added here is the one the layout 11 branch tests through paramList.Last().
            // This call must directly follow the layout computation and come before the if.
            paramList.Add(new ParamEntry(StringTable.bwz(), wall.IFCProperties,
             EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no,false,false,true));
            // layout can only be 11 or 12, so the else branch runs exactly when the int entry was
            // non-zero. For example, a stored 0 leads to the string test below, while a stored 3
            // goes straight to the 37-entry block further down.
            if (layout == 11) {
                // Compares the Value of the bwz entry with the text from StringTable.byv() using
                // C#'s string ==, which is ordinal and case-sensitive. A null Value passes the
                // cast, compares unequal and so takes the 14-entry else branch. A non-string Value
                // makes the cast throw InvalidCastException.
                if ((string)paramList.Last().Value == StringTable.byv()) {
                    // First of 37 entries in this branch: one string entry followed by twelve
                    // groups of int, int, double, from byx/byy/byz through cad/cae/caf. Together
                    // with the 12 earlier entries and the 2 closing ones, the list ends with 51
                    // entries.
                    paramList.Add(new ParamEntry(StringTable.byw(), wall.IFCProperties,
                             EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    // Each trio in this run follows the same int, int, double kinds. Inserting or
                    // dropping a single entry would shift that pattern for every label after it.
                    paramList.Add(new ParamEntry(StringTable.byx(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.byy(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.byz(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bza(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzb(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzc(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzd(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bze(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    // cxy sits in the double slot of the third trio, between bze and bzf. The
                    // kinds around it depend on this position.
                    paramList.Add(new ParamEntry(StringTable.cxy(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzf(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzg(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzh(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzi(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzj(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzk(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzl(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzm(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzn(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzo(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzp(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzq(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzr(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzs(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzt(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzu(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzv(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzw(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzx(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzy(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.bzz(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.caa(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cab(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cac(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cad(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cae(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    // caf closes the twelfth trio. It is the last reinforcement entry added before
                    // paramType goes back to 部材その他.
                    paramList.Add(new ParamEntry(StringTable.caf(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                } else {
                    // The 14 entries of this branch use labels that do not occur in either
                    // 37-entry block: bwx, cxz and cag through car. cag is the only string among
                    // them, caj and cal are doubles, and the other eleven are ints. With this
                    // branch the returned list has 28 entries.
                    paramList.Add(new ParamEntry(StringTable.bwx(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cag(), wall.IFCProperties,
                  EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cah(), wall.IFCProperties,
                EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cai(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.caj(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    // cxz is an int placed between the double caj and the int cak. Unlike the
                    // other blocks, this one does not repeat a fixed int, int, double pattern.
                    paramList.Add(new ParamEntry(StringTable.cxz(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cak(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cal(), wall.IFCProperties,
                   EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    // From cam through car the block ends with six consecutive int entries, and no
                    // double follows them.
                    paramList.Add(new ParamEntry(StringTable.cam(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.can(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cao(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.cap(), wall.IFCProperties,
                   EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.caq(), wall.IFCProperties,
                 EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                    paramList.Add(new ParamEntry(StringTable.car(), wall.IFCProperties,
                EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                }
            } else {
                // Adds the same 37 labels, with the same kinds and flags and in the same order, as
                // the branch taken when layout is 11 and the string matches. Both cases therefore
                // produce lists of identical shape. A change to one block is not carried over to
                // the other.
                paramList.Add(new ParamEntry(StringTable.byw(), wall.IFCProperties,
                    EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.byx(), wall.IFCProperties,
                EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.byy(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.byz(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bza(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzb(), wall.IFCProperties,
             EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzc(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzd(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bze(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.cxy(), wall.IFCProperties,
                EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzf(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzg(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzh(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzi(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzj(), wall.IFCProperties,
             EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzk(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzl(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzm(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzn(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzo(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzp(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzq(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzr(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzs(), wall.IFCProperties,
             EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzt(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzu(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzv(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzw(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzx(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzy(), wall.IFCProperties,
                    EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.bzz(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.caa(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.cab(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.cac(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.cad(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                paramList.Add(new ParamEntry(StringTable.cae(), wall.IFCProperties,
               EnumIfcKind.intKind, paramType, DiffTool.EnumKind.no, false, false, true));
                // This is the final entry of the layout 12 block, matching caf at the end of the
                // first 37-entry block.
                paramList.Add(new ParamEntry(StringTable.caf(), wall.IFCProperties,
               EnumIfcKind.doubleKind, paramType, DiffTool.EnumKind.no, false, false, true));
            }
            // paramType is reset so the two closing string entries go back into the 部材その他 group after the
            // reinforcement entries.
            paramType = EnumParamType.部材その他;
            // Whichever branch ran, these two string entries come last. They use the
            // true,false,false flag pattern of the scalar entries, not the false,false,true
            // pattern of the reinforcement block.
            paramList.Add(new ParamEntry(StringTable.bwn(), wall.IFCProperties,
                EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // This is the final Add, so after it paramList.Last() would return this entry rather
            // than any reinforcement entry.
            paramList.Add(new ParamEntry(StringTable.Ή(), wall.IFCProperties,
              EnumIfcKind.stringKind, paramType, DiffTool.EnumKind.no, true, false, false));
            // Returns the list the method built. The caller receives 51 entries for layout 12 or
            // for the matched layout 11 case, and 28 entries for the other layout 11 case.
            return paramList;
        }
    }
}
