/*
 * Turns section profile names into ProfileInfo records kept in the shared
 * DataRegistry.profileInfos dictionary, keyed by an integer id. ParseAttributeLine reads one
 * comma-separated line into an AttributeStruct, files it in DataRegistry.wallAttributes and hands
 * its name to the loader for its shape, using the line's index as the id.
 * LoadProfilesFromProperties does the same from an IFC property set with duplicate checking on, so
 * a known name reuses its id and a new name gets the next free id. Each shape loader tries the
 * separators in DataRegistry.profileStrings.SplitChar until one splits the name into enough
 * fields, reads the dimensions from the last fields backwards, and adds the record only if its id
 * is not yet taken.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DiffTool;
using static DiffTool.Data;

namespace BeamExport
{
    /// <summary>
    /// Holds no state of its own; every method is static and writes only into the DataRegistry
    /// dictionaries, so the order of the load calls decides which record stays when two calls use
    /// the same id.
    /// </summary>
    class ProfileLoader
    {
        /// <summary>
        /// Scans the keys of profileInfos and returns (true, key) for a record whose Name equals
        /// profileName exactly (ordinal, case-sensitive). With no match it returns (false, largest
        /// key + 1), the id a caller should use next. maxKey starts at 0, so an empty dictionary
        /// gives 1, keys {3, 7} with no match give 8, and negative keys never raise it.
        /// </summary>
        static Tuple<bool, int> FindProfileByName(string profileName)
        {
            int maxKey = 0;
            foreach (int item in DataRegistry.profileInfos.Keys)
            {
                if (DataRegistry.profileInfos[item].Name == profileName)
                {
                    return new Tuple<bool, int>(true, item);
                }

                maxKey = Math.Max(item, maxKey);
            }

            return new Tuple<bool, int>(false, maxKey+1);
        }

        /// <summary>
        /// RC図形の検索個数更新
        /// </summary>
        /// <param name="profileName">プロファイル名</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int RegisterProfile(string profileName, int pcid, DiffTool.Data.AttributeStruct attribute, bool isCheckDouble = false)
        {
            //プロファイル情報
            ProfileInfo io = new ProfileInfo(pcid);
            // With isCheckDouble the name decides the id: a match returns the stored id at once
            // and leaves the registry untouched, and a miss replaces the caller's pcid with
            // largest key + 1.
            if (isCheckDouble)
            { 
                var info = FindProfileByName(profileName);
                if (info.Item1) { 

                    return info.Item2; 
                }

                pcid = info.Item2;
                // The record built above still carries the old pcid, and ProfileInfo takes its id
                // only through the constructor, so it is rebuilt with the new one.
                io = new ProfileInfo(pcid);
            }

            // If the id is already taken, the existing record is kept, the new attribute data is
            // dropped and pcid is still returned; without duplicate checking the first
            // registration for an id therefore stays.
            if (!DataRegistry.profileInfos.ContainsKey(pcid))
            {
                // Coordinates are copied only when coordsX is non-null; coordsY is copied
                // alongside it without a null check of its own.
                if (attribute.coordsX != null)
                {

                    io.CoordsX = attribute.coordsX;
                    io.CoordsY = attribute.coordsY;
                    
                }

                // The core and not-core bounds are copied in every case, and SetAdditionalConcrete
                // runs only after all coordinate fields are set and before the record is placed in
                // the registry.
                io.CoordsIsCore = attribute.coordsIsCore;
                io.CoordsIsNotCore = attribute.coordsIsNotCore;
                io.SetAdditionalConcrete();
                DataRegistry.profileInfos.Add(pcid, io);
            }

            return pcid;
        }

        /// <summary>
        /// H鋼図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadHProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            string[] array = new string[0];                         // スラッシュ区切りリスト
            // i is the 1-based distance from the end of array; every field read advances it, so
            // the fields are consumed last to first.
            int i = 1;                                              // 末尾から見ていくリストのオフセット
            double b = 0;                                           // フランジ幅
            double a = 0;                                           // ウェブ高さ
            double t1 = 0;                                          // ウェブ厚
            double t2 = 0;                                          // フランジ厚
            string strMosale = "";                                  // 模擬部材種類
            double rMosale = 0.0;

            ProfileInfo profileInfo = null;

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Only the first separator that yields enough fields is used, because the loop
                // breaks after building a record. If none does, profileInfo stays null, nothing is
                // registered and pcid comes back unchanged.
                array = profileName.Split(s);

                // H鋼：RollH鋼の場合、最小長さは5
                // H鋼：H鋼の場合、最小長さは4
                if ((profileType == PROFILETYPE.RollH && array.Length >= 5) ||
                    (profileType == PROFILETYPE.H && array.Length >= 4))
                {
                    // 模擬
                    if (profileType == PROFILETYPE.RollH)
                    {
                        // RollH names carry one extra trailing field, read first into rMosale,
                        // which shifts every other field one place toward the front. For fields
                        // [x, 400, 200, 8, 13, 5], RollH gives rMosale 5, t2 13, t1 8, b 200 and a
                        // 400; plain H reading [x, 400, 200, 8, 13] gets the same dimensions with
                        // rMosale 0.
                        string sTempW = array[array.Length - i];
                        i++;

                        // Tries every suffix from the shortest to the whole field and keeps the
                        // last one that parses, which is the one starting furthest left. For
                        // "12.5" the suffixes "5", ".5", "2.5" and "12.5" all parse, giving 12.5;
                        // for "PL9" only "9" parses, giving 9. If no suffix parses the value stays
                        // 0. TryParse uses the current culture and accepts a leading sign or
                        // whitespace, so "X-400" reads as -400.
                        for (int j = sTempW.Length - 1; j >= 0; j--)
                        {
                            double u;
                            if (Double.TryParse(sTempW.Substring(j), out u))
                            {
                                rMosale = u;
                            }
                        }
                    }

                    // t2
                    string sTemp = array[array.Length - i];
                    i++;

                    // Same suffix parse as above; t2 is the last field for H and the second last
                    // for RollH.
                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t2 = u;
                        }

                    }

                    // t1
                    sTemp = array[array.Length - i];
                    i++;

                    // t1 comes from the field just before t2, parsed the same way.
                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t1 = u;
                        }

                    }

                    // b
                    sTemp = array[array.Length - i];
                    i++;

                    // b comes from the field just before t1.
                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            b = u;
                        }

                    }

                    // a
                    sTemp = array[array.Length - i];
                    // a is the fourth field from the end, or the fifth for RollH; any fields
                    // before it, such as a leading name part, are never read. sTemp keeps this
                    // field afterwards for the mock-kind lookup.
                    i++;

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            a = u;
                        }

                    }

                    // 模擬部材種類
                    strMosale = "";

                    // The mock kind is the trimmed text inside the last parentheses of the a
                    // field. At least one character must sit between '(' and ')', and a ')' before
                    // the '(' gives a negative span and is ignored. Any text that is not one of
                    // the two roll kinds, including no parentheses at all, falls back to the first
                    // kind; plain H keeps an empty kind.
                    if (profileType == PROFILETYPE.RollH)
                    {
                        // 模擬データを集計する
                        int n = sTemp.LastIndexOf('(');             // 縦() 
                        int o = sTemp.LastIndexOf(')');             // 縦()
                        if (n != -1 && o != -1 && 1 < o - n)
                        {
                            strMosale = sTemp.Substring(n + 1, o - n - 1).Trim();
                        }

                        if (strMosale != StringTable.RollMockKind1() && strMosale != StringTable.RollMockKind2())
                        {
                            strMosale = StringTable.RollMockKind1();
                        }

                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // The duplicate check runs only after the name has parsed, so a name that
                        // never qualifies does not consume a new id. A known name returns its
                        // stored id and skips the build; otherwise the record is built under the
                        // next free id.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    // rMosale stays 0 for plain H, since only RollH reads the extra trailing
                    // field.
                    profileInfo = new ProfileInfo(profileType, profileName, pcid, b, a, t1, t2, rMosale, strMosale);
                    break;
                }
            }

            // Coordinates are attached after the record is built, and the add is skipped when the
            // id exists, so an existing record for this id is never replaced; pcid is returned
            // either way.
            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// Box図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadBoxProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            string[] array = new string[0];                         // スラッシュ区切りリスト
            // Same backwards offset as in LoadHProfile; here the number of fields read depends on
            // whether t2 is present.
            int i = 1;                                              // 末尾から見ていくリストのオフセット
            double b = 0;                                           // フランジ幅
            double a = 0;                                           // ウェブ高さ
            double t1 = 0;                                          // ウェブ厚
            double t2 = 0;                                          // フランジ厚
            string strMosale = "";                                  // 模擬部材種類
            double rMosale = 0.0;

            ProfileInfo profileInfo = null;

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Box and Box_CFT need three fields and the roll variants four, one more for their
                // trailing mock value; the first separator that reaches the minimum is used.
                array = profileName.Split(s);

                // Box：RollBox鋼の場合、最小長さは4
                // Box：RollBox_CFT鋼の場合、最小長さは4
                // Box：Box鋼の場合、最小長さは3
                // Box：Box_CFT鋼の場合、最小長さは3
                if ((profileType == PROFILETYPE.RollBox && array.Length >= 4) ||
                    (profileType == PROFILETYPE.RollBox_CFT && array.Length >= 4) ||
                    (profileType == PROFILETYPE.Box && array.Length >= 3) ||
                    (profileType == PROFILETYPE.Box_CFT && array.Length >= 3))
                {
                    // 模擬
                    if (profileType == PROFILETYPE.RollBox || profileType == PROFILETYPE.RollBox_CFT)
                    {
                        // RollBox and RollBox_CFT read the trailing mock value first, with the
                        // same suffix parse as in LoadHProfile.
                        string sTempW = array[array.Length - i];
                        i++;

                        for (int j = sTempW.Length - 1; j >= 0; j--)
                        {
                            double u;
                            if (Double.TryParse(sTempW.Substring(j), out u))
                            {
                                rMosale = u;
                            }
                        }
                    }

                    // t2
                    string sTemp;
                    // t2 is optional and is read only when there is one field more than the
                    // minimum. For Box, [300, 200, 9] gives t1 9, b 200, a 300 and no t2, while
                    // [300, 200, 9, 12] gives t2 12 as well. Without t2 the later reads start one
                    // place nearer the end.
                    if ((profileType == PROFILETYPE.RollBox && array.Length >= 5) ||
                        (profileType == PROFILETYPE.RollBox_CFT && array.Length >= 5) ||
                        (profileType == PROFILETYPE.Box && array.Length >= 4) ||
                        (profileType == PROFILETYPE.Box_CFT && array.Length >= 4))
                    {
                        sTemp = array[array.Length - i];
                        i++;

                        for (int j = sTemp.Length - 1; j >= 0; j--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(j), out u))
                            {
                                t2 = u;
                            }
                        }
                    }

                    // t1
                    sTemp = array[array.Length - i];
                    // t1 is the last field for a Box name with no t2, and the one before t2
                    // otherwise.
                    i++;

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t1 = u;
                        }

                    }

                    // b
                    sTemp = array[array.Length - i];
                    i++;

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            b = u;
                        }

                    }

                    // a
                    sTemp = array[array.Length - i];
                    // a is read last, and sTemp keeps this field for the mock-kind lookup below.
                    i++;

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            a = u;
                        }

                    }

                    // t2が未定義なら
                    if (t2 == 0)
                    { 
                        // A missing t2, or one parsed as 0, takes the value of t1, so [300, 200,
                        // 9] ends with t1 = t2 = 9.
                        t2 = t1;
                    }

                    // 模擬部材種類
                    strMosale = "";

                    // Roll box kinds come from the last parentheses of the a field, with the same
                    // span rule as for H names; anything not among the four known box kinds falls
                    // back to the fourth.
                    if (profileType == PROFILETYPE.RollBox || profileType == PROFILETYPE.RollBox_CFT)
                    {
                        // 模擬データを集計する
                        int n = sTemp.LastIndexOf('(');             // 縦() 
                        int o = sTemp.LastIndexOf(')');             // 縦()
                        if (n != -1 && o != -1 && 1 < o - n)
                        {
                            strMosale = sTemp.Substring(n + 1, o - n - 1).Trim();
                        }

                        if (strMosale != StringTable.BoxMockKind1() && strMosale != StringTable.BoxMockKind2() && strMosale != StringTable.BoxMockKind3() && strMosale != StringTable.BoxMockKind4())
                        {
                            strMosale = StringTable.BoxMockKind4();
                        }

                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // Same duplicate rule as in LoadHProfile: a match returns its id before a
                        // record is built.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    profileInfo = new ProfileInfo(profileType, profileName, pcid, b, a, t1, t2, rMosale, strMosale);
                    break;
                }
            }

            // Registered the same way as H records: coordinates only when coordsX is non-null, and
            // no replacement of an id already present.
            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// Pipe図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadPipeProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            string[] array = new string[0];                         // スラッシュ区切りリスト
            double d = 0;                                           // 外径、弧長さ
            double t = 0;                                           // 肉厚

            ProfileInfo profileInfo = null;

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Any name that splits into at least two fields qualifies for both Pipe and
                // Pipe_CFT, and only the last two are read, so extra leading fields are never
                // looked at.
                array = profileName.Split(s);

                // Pipe：Pipe鋼の場合、最小長さは2
                // Pipe：Pipe_CFT鋼の場合、最小長さは2
                if (array.Length >= 2)
                {
                    // t
                    string sTemp = array[array.Length - 1];

                    // t comes from the last field and d from the one before it; fields [x, 216.3,
                    // 8.2] give d 216.3 and t 8.2.
                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t = u;
                        }

                    }

                    // d
                    sTemp = array[array.Length - 2];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            d = u;
                        }

                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // Same duplicate rule as the other loaders: a known name returns its id
                        // and nothing is built.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    // Pipe records use the constructor that takes only d and t; no mock value or
                    // mock kind is parsed for them.
                    profileInfo = new ProfileInfo(profileType, profileName, pcid, d, t);
                    break;
                }
            }

            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// Channel図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadChannelProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            string[] array = new string[0];                         // スラッシュ区切りリスト
            double b = 0;                                           // フランジ幅
            double a = 0;                                           // ウェブ高さ
            double t1 = 0;                                          // ウェブ厚
            double t2 = 0;                                          // フランジ厚
            string strMosale = "";                                  // 模擬部材種類

            ProfileInfo profileInfo = null;

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Channel names read fixed positions from the end: t2 last, then t1, b, and a
                // fourth from last. Fields [x, 150, 75, 6.5, 10] give a 150, b 75, t1 6.5 and t2
                // 10. There is no trailing mock value.
                array = profileName.Split(s);

                // Channel：Channel鋼の場合、最小長さは4
                if (array.Length >= 4)
                {
                    // t2
                    string sTemp = array[array.Length - 1];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t2 = u;
                        }
                    }

                    // t1
                    sTemp = array[array.Length - 2];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t1 = u;
                        }
                    }

                    // b
                    sTemp = array[array.Length - 3];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            b = u;
                        }}

                    // a
                    sTemp = array[array.Length - 4];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            a = u;
                        }

                    }

                    // 模擬部材種類
                    strMosale = "";

                    // 模擬データを集計する
                    int n = sTemp.LastIndexOf('(');             // 縦() 
                    // The mock kind is taken from the a field, which is still in sTemp; missing,
                    // empty or unknown kinds become the first channel kind, so a channel record
                    // never has an empty kind.
                    int o = sTemp.LastIndexOf(')');             // 縦()
                    if (n != -1 && o != -1 && 1 < o - n)
                    {
                        strMosale = sTemp.Substring(n + 1, o - n - 1).Trim();
                    }

                    if (strMosale != StringTable.ChannelMockKind1() && strMosale != StringTable.ChannelMockKind2() && strMosale != StringTable.ChannelMockKind3())
                    {
                        strMosale = StringTable.ChannelMockKind1();
                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // Same duplicate rule as the other loaders.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    // The 0 is the mock value, which channel names do not carry.
                    profileInfo = new ProfileInfo(profileType, profileName, pcid, b, a, t1, t2, 0, strMosale);
                    break;
                }
            }

            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// LipC図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadLipChannelProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            string[] array = new string[0];                         // スラッシュ区切りリスト
            double b = 0;                                           // フランジ幅
            double a = 0;                                           // ウェブ高さ
            double t1 = 0;                                          // ウェブ厚
            double t2 = 0;                                          // フランジ厚
            string strMosale = "";                                  // 模擬部材種類

            ProfileInfo profileInfo = null;

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Parsed like LoadChannelProfile: the same four fields from the end, the same span
                // rule for the parentheses, and the same channel mock-kind set and default.
                array = profileName.Split(s);

                // LipC：LipC鋼の場合、最小長さは4
                if (array.Length >= 4)
                {
                    // t2
                    string sTemp = array[array.Length - 1];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t2 = u;
                        }
                    }

                    // t1
                    sTemp = array[array.Length - 2];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            t1 = u;
                        }
                    }

                    // b
                    sTemp = array[array.Length - 3];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            b = u;
                        }}

                    // a
                    sTemp = array[array.Length - 4];

                    for (int j = sTemp.Length - 1; j >= 0; j--)
                    {
                        double u;
                        if (Double.TryParse(sTemp.Substring(j), out u))
                        {
                            a = u;
                        }

                    }

                    // 模擬部材種類
                    strMosale = "";

                    // 模擬データを集計する
                    int n = sTemp.LastIndexOf('(');             // 縦() 
                    int o = sTemp.LastIndexOf(')');             // 縦()
                    if (n != -1 && o != -1 && 1 < o - n)
                    {
                        strMosale = sTemp.Substring(n + 1, o - n - 1).Trim();
                    }

                    if (strMosale != StringTable.ChannelMockKind1() && strMosale != StringTable.ChannelMockKind2() && strMosale != StringTable.ChannelMockKind3())
                    {
                        strMosale = StringTable.ChannelMockKind1();
                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // Same duplicate rule as the other loaders.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    profileInfo = new ProfileInfo(profileType, profileName, pcid, a, b, t1, t2, strMosale);
                    break;
                }
            }

            // Registered the same way as the other shapes, without replacing an id already
            // present.
            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// Cross図形の検索個数更新
        /// </summary>
        /// <param name="profileType">プロファイルタイプ</param>
        /// <param name="profileName">プロファイル名（寸法を含む）</param>
        /// <param name="pcid">プロファイルID</param>
        /// <param name="attribute">属性情報</param>
        internal static int LoadCrossProfile(PROFILETYPE profileType, string profileName, int pcid, AttributeStruct attribute, bool isCheckDouble = false)
        {
            // k is the offset from the end of a half, shared by both halves and reset to 1 between
            // them.
            int k = 1;                                              // 末尾から見ていくリストのオフセット
            double b = 0;                                           // フランジ幅
            double a = 0;                                           // ウェブ高さ
            double t1 = 0;                                          // ウェブ厚
            double t2 = 0;                                          // フランジ厚
            double rMosale = 0;
            // Counterparts of b, a, t1, t2 and rMosale for the second half, read from text1.
            double bb = 0;                                          // フランジ幅
            double aa = 0;                                          // ウェブ高さ
            double t12 = 0;                                         // ウェブ厚
            double t22 = 0;                                         // フランジ厚
            double rMosale2 = 0;
            string[] array0 = new string[0];                        // スラッシュ区切りリスト（H鋼）     
            string[] array1 = new string[0];                        // スラッシュ区切りリスト（RollH鋼）    
            // The two halves of profileName, cut at two markers; they stay empty when either
            // marker is missing, and an empty half splits into a single field, which fails every
            // minimum below.
            string text0 = "";
            string text1 = "";
            string strMosale = "";                                  // 模擬部材種類（H鋼）     
            string strMosale2 = "";                                 // 模擬部材種類（RollH鋼）    
            ProfileInfo profileInfo = null;

            // 図形ID分割
            if (profileName.Contains(StringTable.LoadText_724_6()) && profileName.Contains(StringTable.LoadText_646_6()))
            {
                // Which marker comes first decides the cut. Each half starts three characters past
                // its marker's index, and the half that runs up to the other marker stops one
                // character before it. Indexes found in profileName still hold in the shortened
                // string because it is a prefix, so positions do not shift. With the
                // LoadText_646_6 marker at 2 and the LoadText_724_6 marker at 20, text0 is
                // everything from 23 and text1 is characters 5 to 18.
                if (profileName.IndexOf(StringTable.CrossOrderMarker()) > profileName.IndexOf(StringTable.LoadText_646_6()))
                {
                    text0 = profileName.Substring(profileName.IndexOf(StringTable.LoadText_724_6()) + 3);
                    text1 = profileName.Substring(0, profileName.IndexOf(StringTable.LoadText_724_6()) - 1);
                    text1 = text1.Substring(profileName.IndexOf(StringTable.LoadText_646_6()) + 3);
                }
                else
                {
                    text1 = profileName.Substring(profileName.IndexOf(StringTable.LoadText_646_6()) + 3);
                    text0 = profileName.Substring(0, profileName.IndexOf(StringTable.LoadText_646_6()) - 1);
                    text0 = text0.Substring(profileName.IndexOf(StringTable.LoadText_724_6()) + 3);
                }
            }

            array0 = new string[0];
            array1 = new string[0];

            // プロファイル区切り文字ごとに判定
            foreach (char s in DataRegistry.profileStrings.SplitChar)
            {
                // Both halves are split with the same separator, and that separator is accepted
                // only if both reach the minimum.
                array0 = text0.Split(s);
                array1 = text1.Split(s);

                // 図形タイプによって、最小長さが異なる
                int minLength = (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XRollHDRollT || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT) ? 5 : 4;
                // Roll variants need five fields per half because each half carries a trailing
                // mock value; the other types need four.
                if (array0.Length >= minLength && array1.Length >= minLength)
                {
                    // Roll系の場合のみ末尾に模擬値がある
                    // H鋼
                    if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XRollHDRollT || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT)
                    {
                        // Each half is read from its end the way an H name is: the mock value for
                        // roll types, then t2, t1, b and a, each with the longest-suffix parse.
                        string sTemp = array0[array0.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                rMosale = u;
                            }
                        }
                    }

                    // t2
                    {
                        string sTemp = array0[array0.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                t2 = u;
                            }
                        }
                    }

                    // t1
                    {
                        string sTemp = array0[array0.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                t1 = u;
                            }
                        }
                    }

                    // b
                    {
                        string sTemp = array0[array0.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                b = u;
                            }

                        }
                    }

                    // a
                    {
                        string sTemp = array0[array0.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                a = u;
                            }

                        }
                    }

                    // 初期化
                    k = 1;

                    // Roll系の場合のみ末尾に模擬値がある
                    // RollH鋼
                    if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XRollHDRollT || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT)
                    {
                        {
                            // k was reset, so the second half is read again from its last field,
                            // and its results go into the second set of variables.
                            string sTemp = array1[array1.Length - k];
                            k++;

                            for (int l = sTemp.Length - 1; l >= 0; l--)
                            {
                                double u;
                                if (Double.TryParse(sTemp.Substring(l), out u))
                                {
                                    rMosale2 = u;
                                }
                            }
                        }
                    }

                    // t22
                    {
                        string sTemp = array1[array1.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                t22 = u;
                            }
                        }
                    }

                    // t12
                    {
                        string sTemp = array1[array1.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                t12 = u;
                            }
                        }
                    }

                    // bb
                    {
                        string sTemp = array1[array1.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                bb = u;
                            }

                        }
                    }

                    // aa
                    {
                        string sTemp = array1[array1.Length - k];
                        k++;

                        for (int l = sTemp.Length - 1; l >= 0; l--)
                        {
                            double u;
                            if (Double.TryParse(sTemp.Substring(l), out u))
                            {
                                aa = u;
                            }

                        }
                    }

                    // 接続状態の設定
                    if (profileType == PROFILETYPE.XHUT || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XHDT || profileType == PROFILETYPE.XRollHDRollT)
                    {
                        // Prefixes are added only after every number has been read, so they never
                        // shift the parsed fields. For text1, the X types take one of two prefixes
                        // by whether they are roll variants, CrossRoll and the roll Y types share
                        // a third, and every other type, including Cross, YHRT and YHLT, takes a
                        // fourth.
                        if (profileType == PROFILETYPE.XRollHDRollT || profileType == PROFILETYPE.XRollHURollT)
                        {
                            text1 = StringTable.LoadText_15524_20() + text1;
                        }
                        else
                        {
                            text1 = StringTable.LoadText_15262_14() + text1;
                        }
                    }
                    else if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT)
                    {
                        text1 = StringTable.LoadText_9652_20() + text1;
                    }
                    else
                    {
                        text1 = StringTable.LoadText_2738_14() + text1;
                    }

                    // text0 mirrors the rule with X and Y swapped: the Y types take the first two
                    // prefixes, CrossRoll and the roll X types the third, and the rest the fourth.
                    if (profileType == PROFILETYPE.YHLT || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YHRT || profileType == PROFILETYPE.YRollHRRollT)
                    {
                        if (profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT)
                        {
                            text0 = StringTable.LoadText_15524_20() + text0;
                        }
                        else
                        {
                            text0 = StringTable.LoadText_15262_14() + text0;
                        }
                    }
                    else if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XRollHDRollT)
                    {
                        text0 = StringTable.LoadText_9652_20() + text0;
                    }
                    else
                    {
                        text0 = StringTable.LoadText_2738_14() + text0;
                    }

                    // 模擬部材種類
                    strMosale = "";
                    strMosale2 = "";

                    {
                        // 模擬データを集計する
                        int n = profileName.IndexOf(StringTable.LoadText_724_6()); // 縦()[ 
                        int m = profileName.IndexOf(StringTable.LoadText_646_6()); // 縦()[
                        // Only the text before the earlier marker is searched for mock kinds; if
                        // either marker is missing, Math.Min gives -1 and both kinds stay empty
                        // before the defaults below.
                        int n3 = Math.Min(n, m);
                        if (n3 > -1)
                        {
                            string sTemp = profileName.Substring(0, n3);

                            // 模擬データを集計する
                            int o = sTemp.LastIndexOf('(');             // 縦() 
                            int p = sTemp.LastIndexOf(')');             // 縦()
                            // The last parenthesized group becomes strMosale2 and the group before
                            // it strMosale; the text from the last '(' on is cut off before the
                            // second search. For a prefix "A(p)B(q)", strMosale2 is "q" and
                            // strMosale is "p". A missing or empty last group leaves both kinds
                            // empty.
                            if (o != -1 && p != -1 && 1 < p - o)
                            {
                                strMosale2 = sTemp.Substring(o + 1, p - o - 1).Trim();
                                sTemp = sTemp.Substring(0, o);

                                // 模擬データを集計する
                                int o2 = sTemp.LastIndexOf('(');             // 縦() 
                                int p2 = sTemp.LastIndexOf(')');             // 縦()
                                if (o2 != -1 && p2 != -1 && 1 < p2 - o2)
                                {
                                    strMosale = sTemp.Substring(o2 + 1, p2 - o2 - 1).Trim();

                                }

                            }
                        }

                        // The Y types check strMosale against the two joint kinds, and CrossRoll
                        // with the roll X types check it against the two roll kinds, each falling
                        // back to the first kind of its set. Cross, XHUT and XHDT keep the parsed
                        // text, which may be empty.
                        if (profileType == PROFILETYPE.YHLT || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YHRT || profileType == PROFILETYPE.YRollHRRollT)
                        {
                            if (strMosale != StringTable.JointMockKind1() && strMosale != StringTable.JointMockKind2())
                            {
                                strMosale = StringTable.JointMockKind1();
                            }

                        }
                        else if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.XRollHURollT || profileType == PROFILETYPE.XRollHDRollT)
                        {
                            if (strMosale != StringTable.RollMockKind1() && strMosale != StringTable.RollMockKind2())
                            {
                                strMosale = StringTable.RollMockKind1();
                            }

                        }

                        // strMosale2 mirrors this: the X types check it against the joint kinds,
                        // CrossRoll and the roll Y types against the roll kinds, while Cross, YHRT
                        // and YHLT keep the parsed text.
                        if (profileType == PROFILETYPE.XHDT || profileType == PROFILETYPE.XRollHDRollT || profileType == PROFILETYPE.XHUT || profileType == PROFILETYPE.XRollHURollT)
                        {
                            if (strMosale2 != StringTable.JointMockKind1() && strMosale2 != StringTable.JointMockKind2())
                            {
                                strMosale2 = StringTable.JointMockKind1();
                            }

                        }
                        else if (profileType == PROFILETYPE.CrossRoll || profileType == PROFILETYPE.YRollHLRollT || profileType == PROFILETYPE.YRollHRRollT)
                        {
                            if (strMosale2 != StringTable.RollMockKind1() && strMosale2 != StringTable.RollMockKind2())
                            {
                                strMosale2 = StringTable.RollMockKind1();
                            }

                        }

                    }

                    // 重複しているか
                    if (isCheckDouble)
                    {
                        // The whole profileName, not either half, is the name matched for
                        // duplicates.
                        var temp = FindProfileByName(profileName);
                        if (temp.Item1)
                        {

                            return temp.Item2;
                        }

                        pcid = temp.Item2;

                    }

                    // The record gets the prefixed halves together with both dimension sets and
                    // both mock values and kinds.
                    profileInfo = new ProfileInfo(profileType, text0, text1, pcid, b, a, t1, t2, rMosale, strMosale, bb, aa, t12, t22, rMosale2, strMosale2);
                    break;
                }
            }

            // Registered the same way as the other shapes, without replacing an id already
            // present.
            if (profileInfo != null)
            {
                if (attribute.coordsX != null)
                {
                    profileInfo.CoordsX = attribute.coordsX;
                    profileInfo.CoordsY = attribute.coordsY;
                }

                if (!DataRegistry.profileInfos.ContainsKey(pcid))
                {
                    DataRegistry.profileInfos.Add(pcid, profileInfo);
                }
            }

            return pcid;
        }

        /// <summary>
        /// プロファイル名からプロファイルタイプを返す
        /// </summary>
        /// <param name="profileName"></param>
        /// <returns></returns>
        internal static PROFILETYPE ParseProfileType(string profileName)
        {
            return PROFILETYPE.NoType;
        }

        /// <summary>
        /// 該当のタイプで一番長い文字列を持つものを返す
        /// </summary>
        /// <param name="text"></param>
        /// <param name="candidates"></param>
        /// <param name="candidateType"></param>
        /// <param name="profileType"></param>
        /// <param name="profileName"></param>
        static void SelectLongestMatch(string text, List<string> candidates, PROFILETYPE candidateType, ref PROFILETYPE profileType, ref string profileName)
        {
            foreach (string item in candidates)
            {
                if (text.Contains(item))
                {
                    if (item.Length > profileName.Length)
                    { 
                        profileType = candidateType;
                        profileName = item;
                    }
                }
            }
        }

        /// <summary>
        /// プロパティからプロファイルを登録する
        /// </summary>
        /// <param name="properties"></param>
        /// <param name="profileCount"></param>
        internal static void LoadProfilesFromProperties(Dictionary<string, IFCProperty> properties, ref int profileCount)
        {
            PROFILETYPE profileType;
            AttributeStruct attributeStruct;

            // Properties carry no coordinate data, so a new, unfilled AttributeStruct is passed to
            // every loader.
            attributeStruct = new AttributeStruct();

            // プロファイルの切り分け
            var profilename = "";
            // A missing name property leaves the name empty.
            if (properties.ContainsKey(StringTable.LoadText_13730_22()))
            {
                profilename = properties[StringTable.LoadText_13730_22()].stringValue;
            }

            // Every loader below runs with isCheckDouble on, so a name already in profileInfos
            // returns its stored id and a new name that parses gets largest key + 1. Writing the
            // result back into profileCount lets the caller read the id this name ended up with; a
            // name that does not parse returns profileCount unchanged.
            profileType = ProfileLoader.ParseProfileType(profilename);

            // プロファイルタイプにより処理を切り分け
            switch (profileType)
            {
                // RC図形
                case PROFILETYPE.RC:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        profileCount = ProfileLoader.RegisterProfile(profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.H:
                case PROFILETYPE.RollH:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        profileCount = ProfileLoader.LoadHProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.Box:
                case PROFILETYPE.Box_CFT:
                case PROFILETYPE.RollBox:
                case PROFILETYPE.RollBox_CFT:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        profileCount = ProfileLoader.LoadBoxProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.Pipe:
                case PROFILETYPE.Pipe_CFT:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        profileCount = ProfileLoader.LoadPipeProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.Channel:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        profileCount = ProfileLoader.LoadChannelProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.LipC:
                    {
                        // HashTableに追加　検索結果の個数カウント
                        ProfileLoader.LoadLipChannelProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.Cross:
                case PROFILETYPE.XHUT:
                case PROFILETYPE.XHDT:
                case PROFILETYPE.YHRT:
                case PROFILETYPE.YHLT:
                    {
                        profileCount = ProfileLoader.LoadCrossProfile(profileType, profilename, profileCount, attributeStruct, true);
                        break;
                    }
                case PROFILETYPE.Channel_SRC:
                case PROFILETYPE.CrossRoll:
                case PROFILETYPE.XRollHURollT:
                case PROFILETYPE.XRollHDRollT:
                case PROFILETYPE.YRollHRRollT:
                // Types with no loader here, including the roll cross variants and Channel_SRC,
                // fall through, and profileCount keeps its value.
                default:
                    break;
            }
        }

        /// <summary>
        /// プロファイル情報の格納
        /// </summary>
        /// <param name="line">属性情報</param>
        /// <param name="attribute">格納先</param>
        internal static void ParseAttributeLine(string line, DiffTool.Data.AttributeStruct attribute)
        {
            // Expected layout: index, name, three flags, point count l, then l X/Y pairs, then
            // four core bounds (max X, max Y, min X, min Y) and four not-core bounds in the same
            // order, 14 + 2l fields in all. With l = 0 the bounds sit in fields 6 to 13.
            string[] items = line.Split(',');

            // The check only guarantees six fields. The fields after the coordinates are indexed
            // without a length check.
            if (items.Length > 5)
            {
                // Lines with six or fewer fields skip this block and leave attribute and both
                // registries unchanged; from here attribute is reset with init() and refilled.
                attribute.init();

                // インデックス
                int.TryParse(items[0], out attribute.index);

                // プロファイル名
                attribute.name = items[1];


                // 追加フラグ
                int.TryParse(items[2], out attribute.flag1);

                // 前回フラグ
                   int.TryParse(items[3], out attribute.flag2);

                // 最終フラグ
                   int.TryParse(items[4], out attribute.flag3);

                // 座標の個数
                int l;
                // A failed int.TryParse sets its out value to 0, so a bad index becomes id 0 and a
                // bad count reads no points.
                int.TryParse(items[5], out l);

                // 座標
                double x;
                double y;

                // i steps by 2 per pass, taking an X and a Y each time. So l counts points, not
                // values. For example, l = 2 gives 2 points read from fields 6 to 9.
                for (int i = 0; i < l * 2; i++)
                {
                    // 座標X
                    double.TryParse(items[5 + i + 1], out x);
                    // Coordinates are scaled by 1000 as they are stored, so 1.25 becomes 1250; a
                    // field that fails to parse adds 0.
                    attribute.coordsX.Add(x * 1000.0f);
                    i++;

                    // 座標Y
                    double.TryParse(items[5 + i + 1], out y);
                    attribute.coordsY.Add(y * 1000.0f);

                }

                // 接続状況の取得
                double.TryParse(items[6 + l * 2], out double coreMaxX);
                double.TryParse(items[7 + l * 2], out double coreMaxY);
                double.TryParse(items[8 + l * 2], out double coreMinX);
                double.TryParse(items[9 + l * 2], out double coreMinY);

                // The bound fields start right after the last coordinate: with l = 2 the core
                // bounds are fields 10 to 13 and the not-core bounds fields 14 to 17, so the line
                // needs 18 fields.
                attribute.SetCoordsIsCore(coreMaxX, coreMaxY, coreMinX, coreMinY);

                double.TryParse(items[10 + l * 2], out double notCoreMaxX);
                double.TryParse(items[11 + l * 2], out double notCoreMaxY);
                double.TryParse(items[12 + l * 2], out double notCoreMinX);
                double.TryParse(items[13 + l * 2], out double notCoreMinY);

                attribute.SetCoordsIsNotCore(notCoreMaxX, notCoreMaxY, notCoreMinX, notCoreMinY);

                // wallAttributes holds the latest line for each index, replacing any earlier one,
                // while profileInfos keeps the first record for that id because the loaders skip
                // ids already present.
                if (DataRegistry.wallAttributes.ContainsKey(attribute.index))
                {
                    DataRegistry.wallAttributes[attribute.index] = attribute;
                }
                else
                { 
                    DataRegistry.wallAttributes.Add(attribute.index, attribute);
                }

                // The loaders run without duplicate checking, so the profile id is the line's
                // index even when another index already holds the same name.
                var profiletype = ProfileLoader.ParseProfileType(attribute.name);
                switch (profiletype)
                {
                    // プロファイル対象外
                    case PROFILETYPE.Channel_SRC:
                    case PROFILETYPE.Brace_H:
                    case PROFILETYPE.Brace_Box:
                    case PROFILETYPE.Brace_Pipe:
                    case PROFILETYPE.Brace_R:
                    case PROFILETYPE.Brace_M:
                    case PROFILETYPE.Brace_2M:
                    case PROFILETYPE.Brace_2M_Omote:
                    case PROFILETYPE.Brace_L:
                    case PROFILETYPE.Brace_2L:
                    case PROFILETYPE.Brace_2L_Omote:
                    case PROFILETYPE.Brace_T:
                    case PROFILETYPE.Brace_C:
                    case PROFILETYPE.Brace_2C:
                    case PROFILETYPE.Brace_2C_Omote:
                    case PROFILETYPE.Brace_FB:
                    // Brace types, Channel_SRC and any other unlisted type register no profile,
                    // although the attribute has already been stored above.
                    default:
                        break;

                    case PROFILETYPE.RC:
                        // RC records take both the coordinates and the core and not-core bounds
                        // from this attribute; the other loaders copy only the coordinates.
                        RegisterProfile(attribute.name, attribute.index, attribute);
                        break;

                    case PROFILETYPE.H:
                    case PROFILETYPE.RollH:
                        LoadHProfile(profiletype, attribute.name, attribute.index, attribute);
                        break;

                    case PROFILETYPE.Box:
                    case PROFILETYPE.RollBox:
                    case PROFILETYPE.Box_CFT:
                    case PROFILETYPE.RollBox_CFT:
                        LoadBoxProfile(profiletype, attribute.name, attribute.index, attribute);
                        break;

                    case PROFILETYPE.Pipe:
                    case PROFILETYPE.Pipe_CFT:
                        LoadPipeProfile(profiletype, attribute.name, attribute.index, attribute);
                        break;

                    case PROFILETYPE.Channel:
                        LoadChannelProfile(profiletype, attribute.name, attribute.index, attribute);
                        break;

                    case PROFILETYPE.LipC:
                        LoadLipChannelProfile(profiletype, attribute.name, attribute.index, attribute);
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
                        // Unlike LoadProfilesFromProperties, this switch also sends the roll cross
                        // variants to LoadCrossProfile.
                        LoadCrossProfile(profiletype, attribute.name, attribute.index, attribute);
                        break;
                }
            }
        }

    }
}
