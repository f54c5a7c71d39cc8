Namespace GarroLor
''' <summary>
''' Shared lookup table of drawing line categories keyed by numeric ID. All state is Shared, so
''' there is one table per application domain. Initialize must run before GetGroupName or GetName;
''' until then Items is Nothing and any lookup throws NullReferenceException.
''' </summary>
Public Class CadLineName
    ''' <summary>
    ''' One table row. ID is a Short, so every ID must stay within -32768 to 32767; the largest used
    ''' here, 6863, fits with room to spare.
    ''' </summary>
    Structure CadLineItem
        ''' <summary>
        ''' Both lookups compare this key against the caller's Integer. No row written in Initialize
        ''' has ID 0, so neither slot 0 nor a zero argument can produce a match.
        ''' </summary>
        Dim ID As Short
        ''' <summary>
        ''' Holds whatever NowGroup was when the row was written, so every row in one block carries
        ''' the same group string, and GetGroupName returns it unchanged.
        ''' </summary>
        Dim GroupName As String
        ''' <summary>
        ''' Every row written in Initialize gets a non-empty Name, so an empty string from GetName
        ''' can only mean that no row matched the ID.
        ''' </summary>
        Dim Name As String
    End Structure

    ''' <summary>
    ''' Slot 0 is never filled and the lookups start at 1, so real rows live at indices 1 through
    ''' the upper bound.
    ''' </summary>
    Public Shared Items() As CadLineItem
    ''' <summary>
    ''' This is both the starting capacity in Initialize and the last index the lookups scan.
    ''' Initialize writes rows one after another from index 1, so more than this many rows makes the
    ''' write at index ItemsNumber + 1 throw IndexOutOfRangeException before the final trim.
    ''' </summary>
    Public Const ItemsNumber As Integer = 238
    ''' <summary>
    ''' Builds the table from scratch. ReDim without Preserve discards earlier contents, so a second
    ''' call replaces the table rather than appending to it.
    ''' </summary>
    Public Shared Sub Initialize()
        ' Incremented before each write, so the first row lands at index 1. After the last row,
        ' idx equals the number of rows written, and the final ReDim Preserve uses it as the new
        ' upper bound.
        Dim idx As Integer = 0
        ' Used only by the clearing loop below; the row writes are indexed by idx instead.
        Dim i As Integer
        ' Starts empty, but NowGroup is set to a group name before the first row is written, so no
        ' row keeps the empty value.
        Dim NowGroup As String = ""

        ' VB array bounds are upper indices: ReDim Items(238) gives 239 slots, 0 through 238.
        ReDim Items(ItemsNumber)
        ' Assigning Nothing to a structure element resets it to its default: ID 0 and both strings
        ' Nothing.
        For i = 1 To ItemsNumber
            ' The loop leaves out slot 0, which keeps the ReDim default of ID 0. The lookups never
            ' read it because they start at 1.
            Items(i) = Nothing
        Next

        ' Each row copies NowGroup at the moment it is written, so a group assignment only affects
        ' the rows after it. Keep each group line above its rows.
        NowGroup = "背景"
        ' ID 1 is the only entry below 900.
        idx += 1 : Items(idx).ID = 1 : Items(idx).GroupName = NowGroup : Items(idx).Name = "背景"

        ' These 13 rows occupy indices 2 through 14. Their IDs skip values, such as 1002 to 1004
        ' and 1008 to 1201. That does no harm because a lookup needs an exact match, not a dense
        ' range.
        NowGroup = "図面情報"
        idx += 1 : Items(idx).ID = 1001 : Items(idx).GroupName = NowGroup : Items(idx).Name = "通り軸線"
        idx += 1 : Items(idx).ID = 1002 : Items(idx).GroupName = NowGroup : Items(idx).Name = "通り名称"
        idx += 1 : Items(idx).ID = 1004 : Items(idx).GroupName = NowGroup : Items(idx).Name = "寸法線"
        idx += 1 : Items(idx).ID = 1005 : Items(idx).GroupName = NowGroup : Items(idx).Name = "寸法値"
        idx += 1 : Items(idx).ID = 1006 : Items(idx).GroupName = NowGroup : Items(idx).Name = "補助線"
        idx += 1 : Items(idx).ID = 1008 : Items(idx).GroupName = NowGroup : Items(idx).Name = "捨線"
        idx += 1 : Items(idx).ID = 1201 : Items(idx).GroupName = NowGroup : Items(idx).Name = "用紙枠線"
        idx += 1 : Items(idx).ID = 1202 : Items(idx).GroupName = NowGroup : Items(idx).Name = "用紙枠文字"
        idx += 1 : Items(idx).ID = 1301 : Items(idx).GroupName = NowGroup : Items(idx).Name = "図面タイトル"
        idx += 1 : Items(idx).ID = 1302 : Items(idx).GroupName = NowGroup : Items(idx).Name = "図面縮尺"
        idx += 1 : Items(idx).ID = 1401 : Items(idx).GroupName = NowGroup : Items(idx).Name = "リスト枠"
        idx += 1 : Items(idx).ID = 1402 : Items(idx).GroupName = NowGroup : Items(idx).Name = "リスト項目"
        idx += 1 : Items(idx).ID = 1403 : Items(idx).GroupName = NowGroup : Items(idx).Name = "リスト内容"

        ' This block sits at indices 15 and 16. Both rows share this group, so GetGroupName(1501)
        ' and GetGroupName(1502) return the same string and only GetName tells them apart.
        NowGroup = "参照図"
        idx += 1 : Items(idx).ID = 1501 : Items(idx).GroupName = NowGroup : Items(idx).Name = "線・円"
        idx += 1 : Items(idx).ID = 1502 : Items(idx).GroupName = NowGroup : Items(idx).Name = "文字"

        ' Row order does not follow ID: these IDs in the 900s come after the 1500s. Lookups scan
        ' every row linearly, so position only decides which row wins if two rows share an ID.
        NowGroup = "地業"
        idx += 1 : Items(idx).ID = 901 : Items(idx).GroupName = NowGroup : Items(idx).Name = "捨てコン線"
        idx += 1 : Items(idx).ID = 902 : Items(idx).GroupName = NowGroup : Items(idx).Name = "捨てコン面"
        idx += 1 : Items(idx).ID = 903 : Items(idx).GroupName = NowGroup : Items(idx).Name = "捨てコン隠線"
        ' The rows at indices 20 through 22 repeat the pattern of indices 17 through 19: the same
        ' three name endings, with IDs 50 higher (951 to 953 against 901 to 903).
        idx += 1 : Items(idx).ID = 951 : Items(idx).GroupName = NowGroup : Items(idx).Name = "割りグリ線"
        idx += 1 : Items(idx).ID = 952 : Items(idx).GroupName = NowGroup : Items(idx).Name = "割りグリ面"
        idx += 1 : Items(idx).ID = 953 : Items(idx).GroupName = NowGroup : Items(idx).Name = "割りグリ隠線"

        ' This block covers indices 23 through 33. IDs 2001 to 2006 follow the same suffix order
        ' as 2101 to 2106 and 2301 to 2306: 符号, 躯体線, 躯体面, 躯体隠線, フカシ線, フカシ面.
        NowGroup = "基礎"
        ' Names such as 符号 and 躯体線 repeat across groups under different IDs. For example, 2002,
        ' 2102 and 2302 all carry 躯体線, so a name identifies a category only together with its
        ' group.
        idx += 1 : Items(idx).ID = 2001 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2002 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2003 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2004 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2005 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2006 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        ' The IDs jump from 2006 to 2010, so 2007 to 2009 have no row. GetName(2008) therefore
        ' scans all 238 rows and returns an empty string.
        idx += 1 : Items(idx).ID = 2010 : Items(idx).GroupName = NowGroup : Items(idx).Name = "鉄筋"
        idx += 1 : Items(idx).ID = 2011 : Items(idx).GroupName = NowGroup : Items(idx).Name = "はかま筋"
        idx += 1 : Items(idx).ID = 2012 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ベース筋"
        idx += 1 : Items(idx).ID = 2013 : Items(idx).GroupName = NowGroup : Items(idx).Name = "つなぎ筋（横筋）"
        idx += 1 : Items(idx).ID = 2014 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"
        ' This block covers indices 34 through 41. It starts at 2052 and has no row for 2051, so
        ' GetGroupName(2051) and GetName(2051) both return an empty string.
        NowGroup = "杭"
        ' IDs within a group need not be consecutive or ascending: 2055 and 2056 are listed before
        ' 2053.
        idx += 1 : Items(idx).ID = 2052 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2055 : Items(idx).GroupName = NowGroup : Items(idx).Name = "杭径：一般部"
        idx += 1 : Items(idx).ID = 2056 : Items(idx).GroupName = NowGroup : Items(idx).Name = "杭径：拡底部"
        idx += 1 : Items(idx).ID = 2053 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2054 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2060 : Items(idx).GroupName = NowGroup : Items(idx).Name = "鉄筋"
        idx += 1 : Items(idx).ID = 2061 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2062 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"

        ' This block covers indices 42 through 53, twelve rows whose IDs run from 2101 up to 2115.
        NowGroup = "基礎柱"
        idx += 1 : Items(idx).ID = 2101 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2102 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2103 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2104 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2105 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2106 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        ' The reinforcement rows start at 2110 after the outline rows end at 2106, so 2107 through
        ' 2109 resolve to nothing.
        idx += 1 : Items(idx).ID = 2110 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2111 : Items(idx).GroupName = NowGroup : Items(idx).Name = "帯筋"
        idx += 1 : Items(idx).ID = 2112 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副帯筋"
        idx += 1 : Items(idx).ID = 2113 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2114 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"
        idx += 1 : Items(idx).ID = 2115 : Items(idx).GroupName = NowGroup : Items(idx).Name = "機械式鉄筋定着"

        ' This block covers indices 54 through 59. It holds only the six outline and surface rows,
        ' so its IDs stop at 2206.
        NowGroup = "根巻"
        idx += 1 : Items(idx).ID = 2201 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2202 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2203 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2204 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2205 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2206 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"

        ' This block covers indices 60 through 72. Tracing GetGroupName(2302): the scan starts at
        ' index 1, passes 2301 at index 60, and first matches at index 61, returning "RC柱".
        ' GetName(2302) reads the same row and returns "躯体線".
        NowGroup = "RC柱"
        idx += 1 : Items(idx).ID = 2301 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2302 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2303 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2304 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2305 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2306 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        idx += 1 : Items(idx).ID = 2310 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2311 : Items(idx).GroupName = NowGroup : Items(idx).Name = "芯鉄筋"
        idx += 1 : Items(idx).ID = 2312 : Items(idx).GroupName = NowGroup : Items(idx).Name = "帯筋"
        idx += 1 : Items(idx).ID = 2313 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副帯筋"
        idx += 1 : Items(idx).ID = 2314 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2315 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"
        idx += 1 : Items(idx).ID = 2316 : Items(idx).GroupName = NowGroup : Items(idx).Name = "機械式鉄筋定着"
        ' This block covers indices 73 through 82 and uses IDs in the 2800s, although it sits
        ' between the 2300s and 2400s blocks. It has no フカシ rows, so after 2804 the next ID is
        ' 2810.
        NowGroup = "RC間柱"
        idx += 1 : Items(idx).ID = 2801 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2802 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2803 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2804 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2810 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2811 : Items(idx).GroupName = NowGroup : Items(idx).Name = "芯鉄筋"
        idx += 1 : Items(idx).ID = 2812 : Items(idx).GroupName = NowGroup : Items(idx).Name = "帯筋"
        idx += 1 : Items(idx).ID = 2813 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副帯筋"
        idx += 1 : Items(idx).ID = 2814 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2815 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"

        ' This block covers indices 83 through 96, fourteen rows with IDs from 2401 to 2417.
        NowGroup = "RC梁"
        idx += 1 : Items(idx).ID = 2401 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2402 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2403 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2404 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2405 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2406 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        idx += 1 : Items(idx).ID = 2410 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2411 : Items(idx).GroupName = NowGroup : Items(idx).Name = "肋筋"
        idx += 1 : Items(idx).ID = 2412 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副肋筋"
        idx += 1 : Items(idx).ID = 2413 : Items(idx).GroupName = NowGroup : Items(idx).Name = "腹筋"
        idx += 1 : Items(idx).ID = 2414 : Items(idx).GroupName = NowGroup : Items(idx).Name = "受け筋"
        idx += 1 : Items(idx).ID = 2415 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2416 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"
        idx += 1 : Items(idx).ID = 2417 : Items(idx).GroupName = NowGroup : Items(idx).Name = "機械式鉄筋定着"

        ' This block covers indices 97 through 109. Its names match the RC梁 block row for row with
        ' IDs 100 higher, except that it has no 機械式鉄筋定着 row.
        NowGroup = "RC小梁"
        idx += 1 : Items(idx).ID = 2501 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2502 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2503 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2504 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2505 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2506 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        idx += 1 : Items(idx).ID = 2510 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 2511 : Items(idx).GroupName = NowGroup : Items(idx).Name = "肋筋"
        idx += 1 : Items(idx).ID = 2512 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副肋筋"
        idx += 1 : Items(idx).ID = 2513 : Items(idx).GroupName = NowGroup : Items(idx).Name = "腹筋"
        idx += 1 : Items(idx).ID = 2514 : Items(idx).GroupName = NowGroup : Items(idx).Name = "受け筋"
        idx += 1 : Items(idx).ID = 2515 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2516 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"

        ' This block covers indices 110 through 124. At fifteen rows, it is the largest group in
        ' the table.
        NowGroup = "壁"
        ' The 2650s and 2660 rows are interleaved with the 2600-series rows. They still land in
        ' this group because NowGroup is unchanged until the next assignment.
        idx += 1 : Items(idx).ID = 2601 : Items(idx).GroupName = NowGroup : Items(idx).Name = "壁符号"
        idx += 1 : Items(idx).ID = 2651 : Items(idx).GroupName = NowGroup : Items(idx).Name = "開口符号"
        idx += 1 : Items(idx).ID = 2602 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2603 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2604 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2605 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2606 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"
        idx += 1 : Items(idx).ID = 2652 : Items(idx).GroupName = NowGroup : Items(idx).Name = "開口線"
        idx += 1 : Items(idx).ID = 2653 : Items(idx).GroupName = NowGroup : Items(idx).Name = "開口面"
        idx += 1 : Items(idx).ID = 2610 : Items(idx).GroupName = NowGroup : Items(idx).Name = "縦筋"
        idx += 1 : Items(idx).ID = 2611 : Items(idx).GroupName = NowGroup : Items(idx).Name = "横筋"
        idx += 1 : Items(idx).ID = 2612 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 2660 : Items(idx).GroupName = NowGroup : Items(idx).Name = "開口補強筋"
        idx += 1 : Items(idx).ID = 2613 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ソノタ鉄筋"
        ' 2699 is the highest ID in this block. No row exists for 2614 through 2650, so those IDs
        ' return empty strings.
        idx += 1 : Items(idx).ID = 2699 : Items(idx).GroupName = NowGroup : Items(idx).Name = "スリット記号"

        ' This block covers indices 125 through 130. Its six rows, IDs 2701 to 2706, follow the
        ' same suffix order as the 基礎 block.
        NowGroup = "スラブ"
        idx += 1 : Items(idx).ID = 2701 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 2702 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 2703 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 2704 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 2705 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ線"
        idx += 1 : Items(idx).ID = 2706 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フカシ面"

        ' This block covers indices 131 through 136. S間柱 repeats these six names with IDs 700
        ' higher, 3701 to 3706, so GetName(3005) and GetName(3705) both return "CFT".
        NowGroup = "S柱"
        idx += 1 : Items(idx).ID = 3001 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3002 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 3003 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 3004 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 3005 : Items(idx).GroupName = NowGroup : Items(idx).Name = "CFT"
        idx += 1 : Items(idx).ID = 3006 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ハンドプレート線"
        NowGroup = "S間柱"
        idx += 1 : Items(idx).ID = 3701 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3702 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 3703 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 3704 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"
        idx += 1 : Items(idx).ID = 3705 : Items(idx).GroupName = NowGroup : Items(idx).Name = "CFT"
        idx += 1 : Items(idx).ID = 3706 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ハンドプレート線"

        ' This block covers indices 143 through 146. This group, S小梁 and ブレース each hold only the
        ' four rows ending in 01 to 04, with the same four names.
        NowGroup = "S梁"
        idx += 1 : Items(idx).ID = 3101 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3102 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 3103 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 3104 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"

        NowGroup = "S小梁"
        idx += 1 : Items(idx).ID = 3201 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3202 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 3203 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 3204 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"

        NowGroup = "ブレース"
        idx += 1 : Items(idx).ID = 3301 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3302 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 3303 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体面"
        idx += 1 : Items(idx).ID = 3304 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体隠線"

        ' This block covers indices 155 through 158. The text "BPL" also appears as a Name in 柱リスト
        ' (ID 6307), so the same string can be either a group or a name.
        NowGroup = "BPL"
        idx += 1 : Items(idx).ID = 3401 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート線"
        idx += 1 : Items(idx).ID = 3402 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート面"
        idx += 1 : Items(idx).ID = 3403 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ボルト線"
        idx += 1 : Items(idx).ID = 3404 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ボルト面"

        NowGroup = "継手"
        ' 3510 is listed first although 3501 is smaller; listing order and ID values are
        ' independent.
        idx += 1 : Items(idx).ID = 3510 : Items(idx).GroupName = NowGroup : Items(idx).Name = "符号"
        idx += 1 : Items(idx).ID = 3501 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート線"
        idx += 1 : Items(idx).ID = 3502 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート隠線"
        ' The IDs jump from 3502 to 3551. Apart from 3510, the IDs 3503 through 3550 return empty
        ' strings.
        idx += 1 : Items(idx).ID = 3551 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ボルト線"

        ' This block covers indices 163 through 165. Here 3603 comes before 3601 in the listing,
        ' just as 3510 did in 継手.
        NowGroup = "仕口"
        idx += 1 : Items(idx).ID = 3603 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート記号"
        idx += 1 : Items(idx).ID = 3601 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート線"
        idx += 1 : Items(idx).ID = 3602 : Items(idx).GroupName = NowGroup : Items(idx).Name = "プレート隠線"
        ' This block covers indices 166 through 173. Its eight IDs run from 5001 to 5008 with no
        ' gaps, so every ID in that range resolves.
        NowGroup = "施工図タグ"
        idx += 1 : Items(idx).ID = 5001 : Items(idx).GroupName = NowGroup : Items(idx).Name = "基礎記号"
        idx += 1 : Items(idx).ID = 5002 : Items(idx).GroupName = NowGroup : Items(idx).Name = "RC梁記号"
        idx += 1 : Items(idx).ID = 5003 : Items(idx).GroupName = NowGroup : Items(idx).Name = "S梁記号"
        idx += 1 : Items(idx).ID = 5004 : Items(idx).GroupName = NowGroup : Items(idx).Name = "スラブ記号"
        idx += 1 : Items(idx).ID = 5005 : Items(idx).GroupName = NowGroup : Items(idx).Name = "底盤記号"
        idx += 1 : Items(idx).ID = 5006 : Items(idx).GroupName = NowGroup : Items(idx).Name = "開口記号"
        idx += 1 : Items(idx).ID = 5007 : Items(idx).GroupName = NowGroup : Items(idx).Name = "壁記号"
        idx += 1 : Items(idx).ID = 5008 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ブレース記号"
        ' This block sits at indices 174 and 175. The 6000s list groups start at 6107, and nothing
        ' uses 6101 through 6106, so those IDs return empty strings.
        NowGroup = "リスト共通（地業）"
        idx += 1 : Items(idx).ID = 6107 : Items(idx).GroupName = NowGroup : Items(idx).Name = "捨てコン"
        idx += 1 : Items(idx).ID = 6108 : Items(idx).GroupName = NowGroup : Items(idx).Name = "割りグリ"

        ' This block covers indices 176 through 181, with IDs 6201 to 6206 and no gaps.
        NowGroup = "基礎リスト"
        idx += 1 : Items(idx).ID = 6201 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 6202 : Items(idx).GroupName = NowGroup : Items(idx).Name = "はかま筋"
        idx += 1 : Items(idx).ID = 6203 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ベース筋"
        idx += 1 : Items(idx).ID = 6204 : Items(idx).GroupName = NowGroup : Items(idx).Name = "つなぎ筋"
        idx += 1 : Items(idx).ID = 6205 : Items(idx).GroupName = NowGroup : Items(idx).Name = "杭"
        idx += 1 : Items(idx).ID = 6206 : Items(idx).GroupName = NowGroup : Items(idx).Name = "軸線"

        ' This block covers indices 182 through 192. 6310 and 6311 are interleaved, so the listing
        ' runs 6301, 6302, 6310, 6303, 6304, 6311, 6305. Every row still receives this group from
        ' NowGroup.
        NowGroup = "柱リスト"
        idx += 1 : Items(idx).ID = 6301 : Items(idx).GroupName = NowGroup : Items(idx).Name = "RC柱躯体線"
        idx += 1 : Items(idx).ID = 6302 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主鉄筋"
        idx += 1 : Items(idx).ID = 6310 : Items(idx).GroupName = NowGroup : Items(idx).Name = "芯鉄筋"
        idx += 1 : Items(idx).ID = 6303 : Items(idx).GroupName = NowGroup : Items(idx).Name = "帯筋"
        idx += 1 : Items(idx).ID = 6304 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副帯筋"
        idx += 1 : Items(idx).ID = 6311 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 6305 : Items(idx).GroupName = NowGroup : Items(idx).Name = "S柱躯体線"
        idx += 1 : Items(idx).ID = 6306 : Items(idx).GroupName = NowGroup : Items(idx).Name = "S柱バンドプレート"
        idx += 1 : Items(idx).ID = 6307 : Items(idx).GroupName = NowGroup : Items(idx).Name = "BPL"
        idx += 1 : Items(idx).ID = 6308 : Items(idx).GroupName = NowGroup : Items(idx).Name = "BPLボルト線"
        idx += 1 : Items(idx).ID = 6309 : Items(idx).GroupName = NowGroup : Items(idx).Name = "根巻躯体線"

        ' This block covers indices 193 through 201, with IDs 6401 to 6409 in ascending order.
        NowGroup = "梁リスト"
        idx += 1 : Items(idx).ID = 6401 : Items(idx).GroupName = NowGroup : Items(idx).Name = "RC梁躯体線"
        idx += 1 : Items(idx).ID = 6402 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主鉄筋"
        idx += 1 : Items(idx).ID = 6403 : Items(idx).GroupName = NowGroup : Items(idx).Name = "肋筋"
        idx += 1 : Items(idx).ID = 6404 : Items(idx).GroupName = NowGroup : Items(idx).Name = "副肋筋"
        idx += 1 : Items(idx).ID = 6405 : Items(idx).GroupName = NowGroup : Items(idx).Name = "腹筋"
        idx += 1 : Items(idx).ID = 6406 : Items(idx).GroupName = NowGroup : Items(idx).Name = "受け筋"
        idx += 1 : Items(idx).ID = 6407 : Items(idx).GroupName = NowGroup : Items(idx).Name = "幅止筋"
        idx += 1 : Items(idx).ID = 6408 : Items(idx).GroupName = NowGroup : Items(idx).Name = "S梁躯体線"
        idx += 1 : Items(idx).ID = 6409 : Items(idx).GroupName = NowGroup : Items(idx).Name = "スラブ躯体線"

        ' This block covers indices 202 through 206. Its names reuse 縦筋 and 横筋 from the 壁 block
        ' under different IDs, 6503 and 6502.
        NowGroup = "壁リスト"
        idx += 1 : Items(idx).ID = 6501 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 6502 : Items(idx).GroupName = NowGroup : Items(idx).Name = "横筋"
        idx += 1 : Items(idx).ID = 6503 : Items(idx).GroupName = NowGroup : Items(idx).Name = "縦筋"
        idx += 1 : Items(idx).ID = 6504 : Items(idx).GroupName = NowGroup : Items(idx).Name = "縦筋左側"
        idx += 1 : Items(idx).ID = 6505 : Items(idx).GroupName = NowGroup : Items(idx).Name = "縦筋右側"

        ' This block covers indices 207 through 211. As in the 杭 block, the two 杭径 rows (6604 and
        ' 6605) are listed before 6602 and 6603.
        NowGroup = "杭リスト"
        idx += 1 : Items(idx).ID = 6601 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"
        idx += 1 : Items(idx).ID = 6604 : Items(idx).GroupName = NowGroup : Items(idx).Name = "杭径：一般部"
        idx += 1 : Items(idx).ID = 6605 : Items(idx).GroupName = NowGroup : Items(idx).Name = "杭径：拡底部"
        idx += 1 : Items(idx).ID = 6602 : Items(idx).GroupName = NowGroup : Items(idx).Name = "主筋"
        idx += 1 : Items(idx).ID = 6603 : Items(idx).GroupName = NowGroup : Items(idx).Name = "帯筋"

        ' This is the only single-row block besides 背景, at index 212 with ID 6701.
        NowGroup = "ブレースリスト"
        idx += 1 : Items(idx).ID = 6701 : Items(idx).GroupName = NowGroup : Items(idx).Name = "躯体線"

        ' This block covers indices 213 through 225. 6813 is listed second, right after 6801, so
        ' IDs 6801 to 6813 are all present but out of order.
        NowGroup = "柱継手リスト"
        idx += 1 : Items(idx).ID = 6801 : Items(idx).GroupName = NowGroup : Items(idx).Name = "柱躯体線"
        idx += 1 : Items(idx).ID = 6813 : Items(idx).GroupName = NowGroup : Items(idx).Name = "柱躯体隠線"
        idx += 1 : Items(idx).ID = 6802 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手外添板"
        idx += 1 : Items(idx).ID = 6803 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手内添板"
        idx += 1 : Items(idx).ID = 6804 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ボルト"
        idx += 1 : Items(idx).ID = 6805 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ボルト穴"
        idx += 1 : Items(idx).ID = 6806 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ウェブ添板"
        idx += 1 : Items(idx).ID = 6807 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手添板"
        idx += 1 : Items(idx).ID = 6808 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手ボルト"
        idx += 1 : Items(idx).ID = 6809 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手ボルト穴"
        idx += 1 : Items(idx).ID = 6810 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジ添板"
        idx += 1 : Items(idx).ID = 6811 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジボルト"
        idx += 1 : Items(idx).ID = 6812 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジボルト穴"

        ' This block covers indices 226 through 238. Its rows pair with the 柱継手リスト rows with IDs
        ' 50 higher, 6801 with 6851 and 6813 with 6863. From the third row on, the names are
        ' identical.
        NowGroup = "梁継手リスト"
        idx += 1 : Items(idx).ID = 6851 : Items(idx).GroupName = NowGroup : Items(idx).Name = "梁躯体線"
        idx += 1 : Items(idx).ID = 6863 : Items(idx).GroupName = NowGroup : Items(idx).Name = "梁躯体隠線"
        idx += 1 : Items(idx).ID = 6852 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手外添板"
        idx += 1 : Items(idx).ID = 6853 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手内添板"
        idx += 1 : Items(idx).ID = 6854 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ボルト"
        idx += 1 : Items(idx).ID = 6855 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ボルト穴"
        idx += 1 : Items(idx).ID = 6856 : Items(idx).GroupName = NowGroup : Items(idx).Name = "フランジ継手ウェブ添板"
        idx += 1 : Items(idx).ID = 6857 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手添板"
        idx += 1 : Items(idx).ID = 6858 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手ボルト"
        idx += 1 : Items(idx).ID = 6859 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手ボルト穴"
        idx += 1 : Items(idx).ID = 6860 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジ添板"
        idx += 1 : Items(idx).ID = 6861 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジボルト"
        ' This write is the 238th row, so idx ends equal to ItemsNumber and the trim below leaves
        ' the upper bound at 238. The lookups scan to ItemsNumber, not to the array's bound, so
        ' the row count must stay equal to ItemsNumber. With fewer rows, the scan would index past
        ' the trimmed bound and throw IndexOutOfRangeException; adding a row means raising
        ' ItemsNumber as well.
        idx += 1 : Items(idx).ID = 6862 : Items(idx).GroupName = NowGroup : Items(idx).Name = "ウェブ継手フランジボルト穴"

        ' Trims the array to the rows actually written. The upper bound becomes idx, and Length is
        ' idx + 1 because slot 0 is kept. For example, with 100 rows the bound is 100 and Length
        ' is 101.
        ReDim Preserve Items(idx)
    End Sub

    ''' <summary>
    ''' Returns the group of the first row whose ID matches, scanning from index 1. IDs must be
    ''' unique across the table, since Exit For means a later row with the same ID is never reached.
    ''' </summary>
    Public Shared Function GetGroupName(ByVal ID As Integer) As String
        Dim i As Integer
        ' Starts empty and stays empty when nothing matches. An unknown ID, 0, or a value outside
        ' the Short range therefore returns "" rather than Nothing.
        Dim Result As String = ""

        ' The bound is the constant, not UBound(Items); this holds only because Initialize writes
        ' exactly ItemsNumber rows. An unmatched ID costs all 238 comparisons, and ID 6862, stored
        ' at index 238, is the slowest hit.
        For i = 1 To ItemsNumber
            ' The Short field widens to Integer for the comparison, so an argument outside the
            ' Short range never matches a row.
            If Items(i).ID = ID Then
                Result = Items(i).GroupName
                ' Stops at the first hit. Each ID is written once in Initialize, so stopping
                ' changes only the time taken, not the result.
                Exit For
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Same scan as GetGroupName but returns the row's Name. The same name can come back for IDs in
    ''' different groups, so pair it with GetGroupName when the category must be told apart.
    ''' </summary>
    Public Shared Function GetName(ByVal ID As Integer) As String
        Dim i As Integer
        Dim Result As String = ""

        ' Example: GetName(6307) matches at index 190 and returns "BPL", the same text used as a
        ' group name at indices 155 through 158. GetGroupName(6307) returns "柱リスト".
        For i = 1 To ItemsNumber
            If Items(i).ID = ID Then
                Result = Items(i).Name
                Exit For
            End If
        Next
        ' An ID above the largest stored value, such as 9999, matches no row and comes back as "".
        Return Result
    End Function

End Class
End Namespace
