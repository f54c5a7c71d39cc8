Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "見積図面テーブルの作成"
    ''' <summary>
    ''' Creates any missing drawing-list tables and adds the columns that older databases lack.
    ''' usePrefix selects between two naming schemes; both build the same fourteen tables in the
    ''' same order. Returns True unless an exception is raised while the tables are created or
    ''' upgraded.
    ''' </summary>
    Private Function CreateEstZumenTables(ByVal usePrefix As Boolean) As Boolean
        ' Number of tables. The name array, the SQL array and the create loop below all rely on
        ' this count. A new table needs this number raised, a name in both branches, and a CREATE
        ' statement in the same position.
        Dim tableCount As Integer = 14
        ' Sized tableCount + 1 because a VB array bound is the upper index. Slots 1 to 14 hold the
        ' statements and slot 0 is never filled or read.
        Dim sqlList As String() = New String(tableCount) {}
        ' SQL文格納用
        Dim result As Boolean = 1
        ' Holds one name per slot and is filled before any SQL runs. After the ReDim below it has
        ' slots 0 to tableCount. Slot 0 stays Nothing and is not read: the version query reads
        ' slot 1 and the create loop starts at 1, so no code in this function touches slot 0.
        Dim tableNames As String()
        '構成部材／テーブル名
        ReDim tableNames(tableCount)
        ' The one cursor for both fill passes, and each pass ends it at 14, the value of
        ' tableCount. If a fifteenth name or statement were appended without raising tableCount,
        ' its assignment would target slot 15 and throw IndexOutOfRangeException. Both passes run
        ' before the first Try, so that exception would leave the function instead of turning into
        ' a False result.
        Dim idx As Integer
        idx = 0

        '＝構成部材／テーブル名＝
        If usePrefix Then
            ' The index is raised before each assignment, so the first name goes into slot 1. Slot
            ' 1 must stay the Ctrl table because the version query below reads tableNames(1).
            idx = idx + 1
            ' Slot layout shared by both branches: 1 Ctrl, 2 Common, 3 HariPosName, 4 FFF, 5 KUI,
            ' 6 CCC, 7 GGG, 8 BRA, 9 WW2, 10 BWW, 11 CJJ, 12 GJJ, 13 SSS, 14 TekkinName. The
            ' CREATE blocks further down build their statements in exactly this order.
            tableNames(idx) = "TblEstZumenCtrl"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenCommon"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenHariPosName"
            idx = idx + 1
            ' Slots 4 to 13 hold the ten list tables. Their names share the "TblEstZumenList" stem
            ' and differ only in the three-letter suffix, and that suffix is the key the upgrade
            ' blocks search for with InStr.
            tableNames(idx) = "TblEstZumenListFFF"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListKUI"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListCCC"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListGGG"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListBRA"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListWW2"
            idx = idx + 1
            ' BWW and WW2 share only "WW". InStr for "WW2" therefore finds nothing in this name,
            ' and InStr for "BWW" finds nothing in the WW2 name, so each version 3 check reaches a
            ' single table.
            tableNames(idx) = "TblEstZumenListBWW"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListCJJ"
            idx = idx + 1
            ' CJJ and GJJ differ in their first letter only. Their upgrade blocks add the same
            ' columns with the same types, but the checks are separate, and each key matches only
            ' its own table.
            tableNames(idx) = "TblEstZumenListGJJ"
            idx = idx + 1
            tableNames(idx) = "TblEstZumenListSSS"
            idx = idx + 1
            ' Slot 14 is the last one filled. idx now equals tableCount and the name array is
            ' full.
            tableNames(idx) = "TblEstZumenTekkinName"
        Else
            ' Unprefixed names carry the same key substrings ("Ctrl", "Common", "HariPosName",
            ' "FFF", "KUI", "CCC", "GGG", "BRA", "WW2", "BWW", "CJJ", "GJJ"). That lets the
            ' upgrade blocks below match tables with InStr under either naming scheme.
            idx = idx + 1
            ' Each unprefixed name is the prefixed one without the leading "Tbl", in the same
            ' slot. The version query reads tableNames(1), so with usePrefix False it queries
            ' EstZumenCtrl instead of TblEstZumenCtrl. Each naming scheme is therefore versioned
            ' by its own control table, and the stored version of one scheme has no effect on the
            ' other.
            tableNames(idx) = "EstZumenCtrl"
            idx = idx + 1
            tableNames(idx) = "EstZumenCommon"
            idx = idx + 1
            tableNames(idx) = "EstZumenHariPosName"
            idx = idx + 1
            tableNames(idx) = "EstZumenListFFF"
            idx = idx + 1
            tableNames(idx) = "EstZumenListKUI"
            idx = idx + 1
            tableNames(idx) = "EstZumenListCCC"
            idx = idx + 1
            tableNames(idx) = "EstZumenListGGG"
            idx = idx + 1
            tableNames(idx) = "EstZumenListBRA"
            idx = idx + 1
            tableNames(idx) = "EstZumenListWW2"
            idx = idx + 1
            tableNames(idx) = "EstZumenListBWW"
            idx = idx + 1
            tableNames(idx) = "EstZumenListCJJ"
            idx = idx + 1
            tableNames(idx) = "EstZumenListGJJ"
            idx = idx + 1
            tableNames(idx) = "EstZumenListSSS"
            idx = idx + 1
            ' Whichever branch ran, idx ends at 14 here. The statement pass below can then rely on
            ' the same fourteen slots, and the name in each slot is the one its CREATE block
            ' expects.
            tableNames(idx) = "EstZumenTekkinName"
        End If

        ' Restarts the count so each statement lands in the same slot as its table name. The
        ' CREATE blocks below must keep the order of the name list, because each one takes its
        ' table name from tableNames(idx).
        idx = 0
        ' Sets idx to 1, the Ctrl slot. Every CREATE block opens with this same increment, so the
        ' fourteen blocks land in slots 1 to 14 in turn. Moving a block without moving its name
        ' would give a column list to the wrong table name. The upgrade checks test only the name,
        ' so they would follow the name and not the column list.
        idx = idx + 1
        ' Control table; the version check reads its UseFlag and TableVersion columns. CREATE
        ' TABLE IF NOT EXISTS leaves an existing table untouched, so a column added to any
        ' statement here reaches only new databases. Older tables get it only through an AddColumn
        ' call in a version block below.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Fragments are appended in order, and every fragment but the last ends in a comma. With
        ' prefixed names the finished statement reads: CREATE TABLE  If Not EXISTS
        ' TblEstZumenCtrl( TblID Integer(4) Primary Key,TableName TEXT(50) ,UseFlag TEXT(1)
        ' ,TableVersion Integer(4) ). SQLite reads keywords without regard to case, so "If Not
        ' EXISTS" acts as IF NOT EXISTS.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        ' TableName is not read in this function. The version query selects every column, but it
        ' looks only at the one named TableVersion, after filtering rows on UseFlag.
        sqlList(idx) = sqlList(idx) & "TableName TEXT(50) ,"
        ' UseFlag has TEXT affinity under SQLite's rules. An integer 1 written into it is stored
        ' as the text '1', so that row still satisfies the UseFlag='1' filter of the version
        ' query.
        sqlList(idx) = sqlList(idx) & "UseFlag TEXT(1) ,"
        ' This is the column the version check reads. Older databases without it are read as
        ' version 0, and the first upgrade block adds it to the Ctrl table.
        sqlList(idx) = sqlList(idx) & "TableVersion Integer(4) )"

        ' Slot 2. This statement lists 18 columns. BDsepOnOff is the only one an existing table
        ' can gain, so an older Common table is expected to hold the other 17 already; nothing in
        ' this function adds them.
        idx = idx + 1
        ' General settings table. Of its columns, only BDsepOnOff has an upgrade step (version 9).
        ' The rest are present only when the table is created here.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        ' Under SQLite's affinity rules, a declared type containing INT, such as Integer(1) or
        ' Integer(2), gives INTEGER affinity. TEXT(n) gives TEXT affinity and REAL gives REAL.
        ' That holds whether the type is written in upper or mixed case.
        sqlList(idx) = sqlList(idx) & "TitleOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "TitleHeight REAL ,"
        sqlList(idx) = sqlList(idx) & "TitleAki REAL ,"
        sqlList(idx) = sqlList(idx) & "TitleScaleAki REAL ,"
        sqlList(idx) = sqlList(idx) & "SunpoAki REAL ,"
        sqlList(idx) = sqlList(idx) & "SunpoLength REAL ,"
        sqlList(idx) = sqlList(idx) & "SunpoSpace REAL ,"
        sqlList(idx) = sqlList(idx) & "TumeOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "ListFormHOOP Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ListFormSTP Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "BDsepOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "KozaiMark1 TEXT(100) ,"
        sqlList(idx) = sqlList(idx) & "KozaiMark2 TEXT(100) ,"
        sqlList(idx) = sqlList(idx) & "KozaiMark3 TEXT(100) ,"
        sqlList(idx) = sqlList(idx) & "KozaiMark4 TEXT(100) ,"
        sqlList(idx) = sqlList(idx) & "KozaiMark5 TEXT(100) ,"
        ' The last fragment closes the column list with ")" instead of a comma. To append a column
        ' to any of these statements, change the previous last fragment to end in a comma and move
        ' the ")" to the new one. Otherwise SQLite rejects the statement when the loop runs it,
        ' even if the table already exists, and the loop's Catch makes the function return False.
        sqlList(idx) = sqlList(idx) & "KozaiMark6 TEXT(100) )"
        '＝★梁リスト・位置名☆
        idx = idx + 1
        ' Beam position name table. Only OciO, OciC and OciI are added to older databases (version
        ' 8).
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 3. The statement lists 17 columns, 15 of them TEXT(20). OciO, OciC and OciI are the
        ' three an older table can gain, so the other 14 must already be present there.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "A TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "E2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "C2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "LL TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "CR TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "LC TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "RR TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "CantiBase TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "CantiTip TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "L3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "C3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "R3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "OciO TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "OciC TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "OciI TEXT(20) ,"
        ' Dan3TanbuType is the only integer column of this table, and no upgrade block adds it.
        sqlList(idx) = sqlList(idx) & "Dan3TanbuType Integer(1) )"

        ' No01：基礎
        idx = idx + 1
        ' FFF list table. WakuOnOff, ComOnOff4, DanOnOff1 and DanOnOff2 are the columns added to
        ' older databases, in the version 1 block.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 4. The statement lists 44 columns. The four that an upgrade can add are its last
        ' four fragments, so the other 40 must already exist in an older FFF table.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "TunagiOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "TunagiKEI TEXT(3) ,"
        sqlList(idx) = sqlList(idx) & "TunagiPitch REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso0UOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso0ULength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso0DOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso0DLength REAL ,"
        ' The Kiso0, Kiso1 and Kiso2 groups each repeat the same six suffixes: UOnOff, ULength,
        ' DOnOff, DLength, DHookType and DHookLength. A further group would need six more
        ' fragments in the same pattern. Like every other column before WakuOnOff, it would reach
        ' only new tables unless a version block adds it.
        sqlList(idx) = sqlList(idx) & "Kiso0DHookType Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso0DHookLength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso1UOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso1ULength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso1DOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso1DLength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso1DHookType Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso1DHookLength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso2UOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso2ULength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso2DOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso2DLength REAL ,"
        sqlList(idx) = sqlList(idx) & "Kiso2DHookType Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Kiso2DHookLength REAL ,"
        sqlList(idx) = sqlList(idx) & "FoundColLength REAL ,"
        sqlList(idx) = sqlList(idx) & "FoundDeLength REAL ,"
        sqlList(idx) = sqlList(idx) & "KuiLength REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "WakuOnOff Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "ComOnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff2 Integer(1) )"

        ' No02：ＫＵＩ桁
        idx = idx + 1
        ' KUI list table. It receives upgrade columns at versions 1, 4 (AutoCalcSize) and 5
        ' (DrawBottomType), so its CREATE column list and those blocks must stay in step.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 5. The statement lists 75 columns. The 18 from TblID to KuiKeiMark form the base,
        ' 55 follow for version 1, and AutoCalcSize and DrawBottomType come last. An older KUI
        ' table must hold the 18 base columns, because no block adds them.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "KuiKeiMark TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Waku1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order11 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Text2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1Text3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1Text4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1Text5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1Text6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff12 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2OnOff13 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order11 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order12 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Order13 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item2Text2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item2Text3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item2Text4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item2Text5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item2Text6 TEXT(20) ,"
        ' Written INTEGER(1) here, which is the same type text the version 4 and version 5 blocks
        ' pass to AddColumn for these two columns.
        sqlList(idx) = sqlList(idx) & "AutoCalcSize INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DrawBottomType INTEGER(1) )"

        ' No03：柱
        idx = idx + 1
        ' CCC list table. Upgrade columns arrive at versions 1, 2, 6 and 7. The later columns here
        ' (AutoCalcSize, NoCountHosoKei, ShinTekkinSunpo, RebarNumberOnOff, ListHoopKaburi,
        ' ListRebarInterval) match those blocks in order.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 6. The statement lists 97 columns. The 23 from TblID to ItemText11 form the base,
        ' then come the 68 version 1 columns from ItemText12 to Zprm18, then AutoCalcSize (version
        ' 2), NoCountHosoKei (version 6) and the four version 7 columns.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "TitleFCC TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleCCC TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitlePPP TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        ' NoDataDraw belongs to the base layout, here and in the GGG table. Neither table has an
        ' upgrade step for it.
        sqlList(idx) = sqlList(idx) & "NoDataDraw INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff2 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff2 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth4 REAL ,"
        sqlList(idx) = sqlList(idx) & "Waku2 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff14 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff11 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff16 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff15 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff11 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff12 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff13 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff14 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff15 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff16 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order11 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order12 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order13 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order14 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order15 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order16 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order17 INTEGER(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText15 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText16 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText17 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText18 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText19 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText20 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText21 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText22 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText23 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff7 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff8 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff9 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Rebar17 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff11 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff5 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff6 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Zprm11 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Zprm12 REAL ,"
        sqlList(idx) = sqlList(idx) & "Zprm13 REAL ,"
        sqlList(idx) = sqlList(idx) & "Zprm14 REAL ,"
        sqlList(idx) = sqlList(idx) & "Zprm15 INTEGER(1) ,"
        sqlList(idx) = sqlList(idx) & "Zprm16 REAL ,"
        sqlList(idx) = sqlList(idx) & "Zprm17 REAL ,"
        sqlList(idx) = sqlList(idx) & "Zprm18 REAL ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize INTEGER(1) ,"
        ' Declared TEXT(3). SQLite ignores the number in a type name, so longer text is still
        ' stored; any limit has to come from the code that writes it.
        sqlList(idx) = sqlList(idx) & "NoCountHosoKei TEXT(3) ,"
        ' These last four fragments have no space before the comma. SQLite does not need one, so
        ' the statement parses the same way as the others.
        sqlList(idx) = sqlList(idx) & "ShinTekkinSunpo INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "RebarNumberOnOff INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "ListHoopKaburi REAL,"
        sqlList(idx) = sqlList(idx) & "ListRebarInterval REAL)"

        ' No04：梁
        idx = idx + 1
        ' GGG list table. It has the most upgrade steps (versions 1, 2, 7 and 10), so a column
        ' added here for existing databases needs a matching AddColumn in a new version block.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 7. The statement lists 97 columns: 33 base columns from TblID to ItemText10, then
        ' 49 for version 1, five for version 2, nine for version 7 and MojiOnOff18 for version 10.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "TitleFGG TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleCFG TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleGGG TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleCGG TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleFBB TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleCFB TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleBBB TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "TitleCBB TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "SlabAtuGGG REAL ,"
        sqlList(idx) = sqlList(idx) & "SlabAtuFGU REAL ,"
        sqlList(idx) = sqlList(idx) & "SlabAtuFGD REAL ,"
        sqlList(idx) = sqlList(idx) & "SuteAtu REAL ,"
        sqlList(idx) = sqlList(idx) & "GuriAtu REAL ,"
        sqlList(idx) = sqlList(idx) & "SlabSuteGuriDeLength REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight4 REAL ,"
        sqlList(idx) = sqlList(idx) & "NoDataDraw Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff12 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order11 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order12 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText15 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "DanOnOff20 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "FGZprm11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "FGZprm12 REAL ,"
        sqlList(idx) = sqlList(idx) & "FGZprm13 REAL ,"
        sqlList(idx) = sqlList(idx) & "FGZprm14 REAL ,"
        sqlList(idx) = sqlList(idx) & "FGZprm15 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "FGZprm16 REAL ,"
        sqlList(idx) = sqlList(idx) & "FGZprm17 REAL ,"
        sqlList(idx) = sqlList(idx) & "FGZprm18 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "GZprm12 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm13 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm14 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm15 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "GZprm16 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm17 REAL ,"
        sqlList(idx) = sqlList(idx) & "GZprm18 REAL ,"
        ' AutoCalcSize and the four split frame sizes after it (WakuWidth2A, WakuWidth2B,
        ' WakuHeight3A, WakuHeight3B) are this table's version 2 columns.
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2A REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2B REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3A REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3B REAL ,"
        ' From MainRebarListType to the end of the list, every column except MojiOnOff18 belongs
        ' to the version 7 block.
        sqlList(idx) = sqlList(idx) & "MainRebarListType INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "SuteGuriSunpo INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "RebarNumberOnOff INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "ItiRanAllFloor INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "ListStirrupKaubriUD REAL,"
        sqlList(idx) = sqlList(idx) & "ListStirrupKaubriLR REAL,"
        sqlList(idx) = sqlList(idx) & "ListRebarInterval REAL,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff2 INTEGER(1),"
        ' MojiOnOff18 sits between two version 7 columns in this list, but the version 10 block
        ' adds it. So a stored version of 7, 8 or 9 adds only this column to an existing GGG
        ' table.
        sqlList(idx) = sqlList(idx) & "MojiOnOff18 INTEGER(1),"
        sqlList(idx) = sqlList(idx) & "WakuWidth4 REAL )"

        ' No05：ブレース
        idx = idx + 1
        ' BRA list table. Its Item1 columns and ItemText4 to ItemText8 are added at version 1, and
        ' AutoCalcSize at version 3.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 8. The statement lists 31 columns. The 11 base columns are TblID, Title, Scale, two
        ' frame widths, three frame heights and ItemText1 to ItemText3. Then come the 19 version 1
        ' columns and AutoCalcSize from version 3.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) )"

        idx = idx + 1
        ' WW2 list table. Its only upgrade column is AutoCalcSize (version 3).
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 9. The statement lists 53 columns, and only AutoCalcSize can be added later. An
        ' older WW2 table must already hold the other 52, including DrawHeight and all twenty
        ' ItemText columns.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "DrawHeight REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff11 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order11 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText15 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText16 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText17 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText18 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText19 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText20 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) )"

        idx = idx + 1
        ' BWW list table. Its only upgrade column is AutoCalcSize (version 3).
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 10. The statement lists 51 columns. Compared with WW2, it has WakuHeight4 and
        ' MojiOnOff2 and lacks WakuWidth3. It has ten Item1 flags and orders and nineteen ItemText
        ' columns, where WW2 has eleven and twenty.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "DrawHeight REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight4 REAL ,"
        sqlList(idx) = sqlList(idx) & "MojiOnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText15 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText16 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText17 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText18 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText19 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) )"

        idx = idx + 1
        ' CJJ list table. DanMsize is added at version 1 and AutoCalcSize at version 3.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 11. The statement lists 51 columns, with DanMsize and AutoCalcSize last. Those two
        ' are the only columns an upgrade adds, so the first 49 must already exist in an older CJJ
        ' table.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "DrawHeight REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight4 REAL ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff10 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order10 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText15 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText16 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText17 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText18 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText19 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "DanMsize REAL ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) )"

        idx = idx + 1
        ' GJJ list table. It has the same upgrade columns as CJJ: DanMsize at version 1 and
        ' AutoCalcSize at version 3.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 12. The statement lists 42 columns. Compared with CJJ, it has no DrawHeight or
        ' WakuHeight4, nine Item1 flags and orders, and fourteen ItemText columns. Its last two
        ' columns are the same as CJJ's.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "Scale REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight3 REAL ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff1 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff2 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff3 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff4 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff5 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff6 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff7 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff8 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1OnOff9 Integer(1) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order1 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order2 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order3 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order4 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order5 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order6 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order7 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order8 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "Item1Order9 Integer(2) ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText12 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText14 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "DanMsize REAL ,"
        sqlList(idx) = sqlList(idx) & "AutoCalcSize Integer(1) )"

        idx = idx + 1
        ' SSS list table. No version block matches "SSS", so an existing table of this name never
        ' gets new columns from this function.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 13. The statement lists 19 columns and, unlike the other list tables, has no Scale
        ' column. A change to this list reaches new databases only.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "Title TEXT(50) ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth2 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth3 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuWidth4 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight1 REAL ,"
        sqlList(idx) = sqlList(idx) & "WakuHeight2 REAL ,"
        sqlList(idx) = sqlList(idx) & "ItemText1 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText2 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText3 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText4 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText5 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText6 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText7 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText8 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText9 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "ItemText11 TEXT(20) )"

        ' 鉄筋名称
        idx = idx + 1
        ' Rebar name table. No version block matches "TekkinName", so it is only ever created here
        ' and never extended.
        sqlList(idx) = "CREATE TABLE  If Not EXISTS " & "" & tableNames(idx) & "" & "( "
        ' Slot 14. The statement lists TblID plus twelve TEXT(20) columns, one per TekName suffix.
        ' A thirteenth would reach new databases only, because no upgrade block covers this table.
        sqlList(idx) = sqlList(idx) & "TblID Integer(4) Primary Key,"
        sqlList(idx) = sqlList(idx) & "TekNameD10 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD13 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD16 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD19 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD22 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD25 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD29 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD32 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD35 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD38 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD41 TEXT(20) ,"
        sqlList(idx) = sqlList(idx) & "TekNameD51 TEXT(20) )"

        ' 部材テーブル名存在のチェック
        Dim version As Integer
        ' 10 matches the highest upgrade block below. A database read as version 10 therefore
        ' skips every AddColumn call. If a version 11 block is added, this value and the one set
        ' when no control row is found must both be raised with it.
        version = 10
        Dim tableFound As Boolean
        ' Set to True only after a control row has been read without an exception. When it stays
        ' False, the version is forced back to 10 further down.
        tableFound = False
        ' The version query has its own Try. A failure here changes only the version and never
        ' result, and the CREATE loop below still runs.
        Try
            Dim sql As String
            ' Only rows whose UseFlag is the text '1' count. Only the first of them is read, so a
            ' second matching row has no effect on the version.
            sql = "Select * FROM " & tableNames(1)
            ' The literal '1' is compared as text. A row holding '0', another text, or NULL in
            ' UseFlag is not returned. If every row is filtered out, the control table counts as
            ' absent for the version check.
            sql = sql & " WHERE UseFlag='1'"
            ' _command is a shared field. The create loop reassigns its CommandText for every
            ' table, so the SELECT text set here lasts only until the first CREATE statement.
            _command.CommandText = sql

            Dim reader As SQLiteDataReader
            ' For a new file, or for a naming scheme whose control table does not exist yet,
            ' SQLite rejects this query with an exception. Control then moves straight to the
            ' Catch with tableFound still False.
            reader = _command.ExecuteReader
            ' Reset before reading, so a control row with no TableVersion column, or a NULL in it,
            ' leaves the version at 0. Every upgrade block then runs.
            version = 0
            ' The return value of Read is not tested. HasRows decides whether the fields are
            ' examined, and with no matching row nothing is read from the reader.
            reader.Read()
            ' With no row whose UseFlag is '1', tableFound stays False and the version later
            ' becomes 10. The tables are then treated as current and no columns are added.
            If reader.HasRows Then
                Dim lastField As Integer
                Dim fieldNo As Integer
                ' Ordinals start at 0, so the last one is FieldCount - 1. For a control table
                ' created by the statement above, the fields are TblID, TableName, UseFlag and
                ' TableVersion. lastField is then 3, and the loop finds TableVersion on its fourth
                ' pass.
                lastField = reader.FieldCount - 1
                For fieldNo = 0 To lastField
                    ' A NULL TableVersion is skipped, which leaves the version at 0 instead of
                    ' failing in CInt.
                    If Not reader.IsDBNull(fieldNo) Then
                        ' Matching by name finds TableVersion in any position, including a control
                        ' table that gained the column after its other columns. The value is
                        ' converted with CInt. An integer passes through unchanged, and a REAL is
                        ' rounded to even, so 7.5 becomes 8 and 6.5 becomes 6. Non-numeric text,
                        ' or a value beyond the Integer range, throws; the Catch then sets 0, and
                        ' because tableFound is still False, the version ends as 10.
                        If reader.GetName(fieldNo) = "TableVersion" Then
                            '＝バージョン番号＝
                            version = CInt(reader("TableVersion"))
                            ' Stops the scan once the value is taken. A table cannot have two
                            ' columns of the same name, so no later field could be TableVersion.
                            Exit For
                        End If
                    End If
                Next
                ' Marks that a control row exists. This happens even if TableVersion was missing
                ' or NULL, which is how a version 0 database reaches the upgrade blocks.
                tableFound = True
            End If
            ' Runs only when no exception occurred. The same command object is reused for the
            ' CREATE statements below.
            reader.Close()

        Catch ex As Exception
            ' Covers a missing control table and any read error. Because tableFound is still False
            ' at this point, the check below replaces this 0 with 10.
            version = 0
        End Try

        'テーブルがなければ
        If tableFound = False Then
            ' No usable control row means the tables are treated as new. Example: on an empty file
            ' the query fails and the version is set to 10. The CREATE statements then build every
            ' table with all columns, and no AddColumn call runs.
            version = 10
        End If

        ' A separate Try from the version query: any exception from here on sets result to 0.
        ' Tables handled before the failing step keep whatever was done to them, since nothing in
        ' this function undoes an earlier CREATE or AddColumn call. The function reads
        ' TableVersion but never writes it, so a second call with the same stored value repeats
        ' the same upgrade calls for every table that reaches the branch below.
        Try
            Dim lastTable As Integer
            Dim tableNo As Integer
            ' Runs over slots 1 to tableCount only, matching the way both arrays were filled.
            lastTable = tableCount
            ' Tables are handled one at a time in slot order. Every upgrade block that applies to
            ' a table runs before the next table's CREATE. Worked example: at a stored version of
            ' 0, with every table reaching the branch, the calls number 1 for Ctrl, 1 for Common,
            ' 3 for HariPosName, 4 for FFF, 57 for KUI, 74 for CCC, 64 for GGG, 20 for BRA, 1 each
            ' for WW2 and BWW, 2 each for CJJ and GJJ, and none for SSS and TekkinName. That is
            ' 230 AddColumn calls in all.
            For tableNo = 1 To lastTable
                ' The slot number ties statement and name together. sqlList(tableNo) was built
                ' from tableNames(tableNo), and the upgrade checks below test the same
                ' tableNames(tableNo).
                _command.CommandText = sqlList(tableNo)
                Dim ret As Integer
                ' An exception from any CREATE statement, or from ClearTable or AddColumn below,
                ' leaves the loop at once. Later tables are then not created and the function
                ' returns False.
                ret = _command.ExecuteNonQuery
                ' The upgrade steps for a table run only when this call returns a negative number.
                ' For a zero or positive return, neither ClearTable nor any AddColumn call is made
                ' for that table.
                If ret < 0 Then
                    ' Called for every table that reaches this branch, before any column is added.
                    ' It runs whatever the stored version is.
                    ClearTable(tableNames(tableNo))
                    ' The version blocks are cumulative, not exclusive: every block numbered above
                    ' the stored version runs, in ascending order. Example: a stored version of 6
                    ' runs blocks 7, 8, 9 and 10. CCC and GGG then get their version 7 columns,
                    ' HariPosName gets OciO, OciC and OciI, Common gets BDsepOnOff, and GGG gets
                    ' MojiOnOff18.
                    If version < 1 Then
                        ' Tables are matched by substring, and the same check works for both
                        ' naming schemes. Any new table whose name contains one of these keys
                        ' would also receive that block's columns.
                        If InStr(tableNames(tableNo), "Ctrl") > 0 Then
                            ' Brings the Ctrl table up to the layout the version check reads. This
                            ' function only reads TableVersion and never writes it, so the stored
                            ' number stays as it was after the columns are added.
                            AddColumn(tableNames(tableNo), "TableVersion", "INTEGER(4)")
                        End If
                        ' The FFF table's columns from version 1. They also appear in its CREATE
                        ' statement, so a newly created table already has them.
                        If InStr(tableNames(tableNo), "FFF") > 0 Then
                            ' Each key used in these checks occurs in exactly one of the fourteen
                            ' names, under either naming scheme, so each check reaches one table
                            ' only. These four calls are all of FFF's upgrades, because no later
                            ' block names this table.
                            AddColumn(tableNames(tableNo), "WakuOnOff", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "ComOnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff1", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff2", "INTEGER(1)")
                        End If
                        ' The KUI table's version 1 columns. They match its CREATE statement from
                        ' Waku1 through Item2Text6. AutoCalcSize and DrawBottomType follow in
                        ' later blocks.
                        If InStr(tableNames(tableNo), "KUI") > 0 Then
                            ' InStr returns the 1-based position of the key, or 0 when the key is
                            ' absent. For "TblEstZumenListKUI" it returns 16, and for
                            ' "EstZumenListKUI" 13; both are above 0. This block makes 55 calls.
                            ' With AutoCalcSize at version 4 and DrawBottomType at version 5, a
                            ' version 0 KUI table gets 57, which together with its 18 base columns
                            ' makes the 75 in its CREATE statement.
                            AddColumn(tableNames(tableNo), "Waku1", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff3", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff9", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff10", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1Order2", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order3", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order4", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order5", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order6", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order7", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order8", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order9", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order10", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order11", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Text2", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item1Text3", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item1Text4", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item1Text5", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item1Text6", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item2OnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff3", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff9", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff10", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff12", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2OnOff13", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item2Order2", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order3", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order4", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order5", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order6", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order7", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order8", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order9", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order10", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order11", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order12", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Order13", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item2Text2", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item2Text3", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item2Text4", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item2Text5", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "Item2Text6", "TEXT(20)")
                        End If
                        ' The CCC table's version 1 columns. They match its CREATE statement from
                        ' ItemText12 through Zprm18.
                        If InStr(tableNames(tableNo), "CCC") > 0 Then
                            ' 68 calls, the largest version 1 block. A version 0 CCC table goes on
                            ' to get AutoCalcSize, NoCountHosoKei and the four version 7 columns,
                            ' 74 calls in all. Together with its 23 base columns, those make the
                            ' 97 columns listed in its CREATE statement.
                            AddColumn(tableNames(tableNo), "ItemText12", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "DanOnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "MojiOnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "WakuWidth4", "REAL")
                            AddColumn(tableNames(tableNo), "Waku2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "MojiOnOff14", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "MojiOnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "MojiOnOff16", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff1", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "MojiOnOff15", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff3", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff9", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff10", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff12", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff13", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff14", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff15", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff16", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1Order1", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order2", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order3", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order4", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order5", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order6", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order7", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order8", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order9", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order10", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order11", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order12", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order13", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order14", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order15", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order16", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order17", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "ItemText13", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText14", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText15", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText16", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText17", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText18", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText19", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText20", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText21", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText22", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText23", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "DanOnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff9", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Rebar17", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Zprm11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Zprm12", "REAL")
                            AddColumn(tableNames(tableNo), "Zprm13", "REAL")
                            AddColumn(tableNames(tableNo), "Zprm14", "REAL")
                            AddColumn(tableNames(tableNo), "Zprm15", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Zprm16", "REAL")
                            AddColumn(tableNames(tableNo), "Zprm17", "REAL")
                            AddColumn(tableNames(tableNo), "Zprm18", "REAL")
                        End If
                        ' The GGG table's version 1 columns. They match its CREATE statement from
                        ' Item1OnOff1 through GZprm18. WakuWidth2A, WakuHeight3A and later columns
                        ' come from the version 2, 7 and 10 blocks.
                        If InStr(tableNames(tableNo), "GGG") > 0 Then
                            ' 49 calls. With the version 2, 7 and 10 blocks added, a version 0 GGG
                            ' table receives 64 AddColumn calls. Together with its 33 base
                            ' columns, those make the 97 listed in its CREATE statement.
                            AddColumn(tableNames(tableNo), "Item1OnOff1", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff3", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff9", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff10", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff12", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1Order1", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order2", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order3", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order4", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order5", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order6", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order7", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order8", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order9", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order10", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order11", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order12", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "ItemText11", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText12", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText13", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText14", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText15", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "DanOnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff8", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "DanOnOff20", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "FGZprm11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "FGZprm12", "REAL")
                            AddColumn(tableNames(tableNo), "FGZprm13", "REAL")
                            AddColumn(tableNames(tableNo), "FGZprm14", "REAL")
                            AddColumn(tableNames(tableNo), "FGZprm15", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "FGZprm16", "REAL")
                            AddColumn(tableNames(tableNo), "FGZprm17", "REAL")
                            AddColumn(tableNames(tableNo), "FGZprm18", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm11", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "GZprm12", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm13", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm14", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm15", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "GZprm16", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm17", "REAL")
                            AddColumn(tableNames(tableNo), "GZprm18", "REAL")
                        End If
                        ' The BRA table's version 1 columns. ItemText1 to ItemText3 are not listed
                        ' because they belong to the base layout.
                        If InStr(tableNames(tableNo), "BRA") > 0 Then
                            ' 19 calls. With AutoCalcSize at version 3, a version 0 BRA table gets
                            ' 20, covering every column of its CREATE statement after the first
                            ' 11.
                            AddColumn(tableNames(tableNo), "Item1OnOff1", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff3", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff4", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff5", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff6", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1OnOff7", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "Item1Order1", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order2", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order3", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order4", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order5", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order6", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "Item1Order7", "INTEGER(2)")
                            AddColumn(tableNames(tableNo), "ItemText4", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText5", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText6", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText7", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "ItemText8", "TEXT(20)")
                        End If
                        ' DanMsize is the CJJ table's only version 1 column. AutoCalcSize follows
                        ' at version 3.
                        If InStr(tableNames(tableNo), "CJJ") > 0 Then
                            ' DanMsize is added as REAL, the same type as in the CJJ CREATE
                            ' statement, and the GJJ check below does the same for its own table.
                            AddColumn(tableNames(tableNo), "DanMsize", "REAL")
                        End If
                        ' DanMsize is the GJJ table's only version 1 column. AutoCalcSize follows
                        ' at version 3.
                        If InStr(tableNames(tableNo), "GJJ") > 0 Then
                            AddColumn(tableNames(tableNo), "DanMsize", "REAL")
                        End If
                    End If
                    ' Version 2 adds automatic sizing to CCC, plus GGG's split frame widths and
                    ' heights (WakuWidth2A/2B, WakuHeight3A/3B).
                    If version < 2 Then
                        ' One call for CCC. A stored version of exactly 1 skips the version 1
                        ' block above but runs this block and every later one.
                        If InStr(tableNames(tableNo), "CCC") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                        ' Five GGG columns. The four split frame sizes are REAL, like the other
                        ' frame widths and heights in its CREATE statement.
                        If InStr(tableNames(tableNo), "GGG") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "WakuWidth2A", "REAL")
                            AddColumn(tableNames(tableNo), "WakuWidth2B", "REAL")
                            AddColumn(tableNames(tableNo), "WakuHeight3A", "REAL")
                            AddColumn(tableNames(tableNo), "WakuHeight3B", "REAL")
                        End If
                    End If
                    ' Version 3 adds AutoCalcSize to the remaining list tables. SSS is the only
                    ' list table that never gets it.
                    If version < 3 Then
                        ' Five checks, one column each. Worked example: at a stored version of 2,
                        ' blocks 3 to 10 run. BRA, WW2, BWW, CJJ and GJJ get one call each, KUI
                        ' two, CCC five, GGG ten, HariPosName three and Common one, which is 26
                        ' AddColumn calls in all.
                        If InStr(tableNames(tableNo), "BRA") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                        If InStr(tableNames(tableNo), "WW2") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                        If InStr(tableNames(tableNo), "BWW") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                        If InStr(tableNames(tableNo), "CJJ") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                        If InStr(tableNames(tableNo), "GJJ") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                    End If
                    ' Version 4 adds AutoCalcSize to KUI only.
                    If version < 4 Then
                        ' KUI gets AutoCalcSize one version after the other list tables. A
                        ' database stored at 3 therefore adds it to KUI alone, and then goes on
                        ' with blocks 5 to 10.
                        If InStr(tableNames(tableNo), "KUI") > 0 Then
                            AddColumn(tableNames(tableNo), "AutoCalcSize", "INTEGER(1)")
                        End If
                    End If

                    ' Version 5 adds DrawBottomType to KUI only.
                    If version < 5 Then
                        ' A database stored at 4 starts here. KUI gains DrawBottomType, and CCC,
                        ' GGG, HariPosName and Common follow in the later blocks.
                        If InStr(tableNames(tableNo), "KUI") > 0 Then
                            AddColumn(tableNames(tableNo), "DrawBottomType", "INTEGER(1)")
                        End If
                    End If

                    ' Version 6 adds NoCountHosoKei to CCC only.
                    If version < 6 Then
                        ' Passes TEXT(3), the same type text as in the CCC CREATE statement.
                        If InStr(tableNames(tableNo), "CCC") > 0 Then
                            AddColumn(tableNames(tableNo), "NoCountHosoKei", "TEXT(3)")
                        End If
                    End If

                    ' Version 7 adds the list rebar settings to CCC and GGG. RebarNumberOnOff and
                    ' ListRebarInterval are added to both tables.
                    If version < 7 Then
                        ' Four CCC columns. RebarNumberOnOff and ListRebarInterval are also added
                        ' to GGG in the next check, while ShinTekkinSunpo and ListHoopKaburi go to
                        ' CCC only.
                        If InStr(tableNames(tableNo), "CCC") > 0 Then
                            AddColumn(tableNames(tableNo), "ShinTekkinSunpo", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "RebarNumberOnOff", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "ListHoopKaburi", "REAL")
                            AddColumn(tableNames(tableNo), "ListRebarInterval", "REAL")
                        End If
                        ' Nine GGG columns. CCC also has MojiOnOff2 and WakuWidth4, added there by
                        ' its version 1 block. Here they go to GGG only, because the key is "GGG".
                        If InStr(tableNames(tableNo), "GGG") > 0 Then
                            AddColumn(tableNames(tableNo), "MainRebarListType", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "SuteGuriSunpo", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "RebarNumberOnOff", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "ItiRanAllFloor", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "ListStirrupKaubriUD", "REAL")
                            AddColumn(tableNames(tableNo), "ListStirrupKaubriLR", "REAL")
                            AddColumn(tableNames(tableNo), "ListRebarInterval", "REAL")
                            AddColumn(tableNames(tableNo), "MojiOnOff2", "INTEGER(1)")
                            AddColumn(tableNames(tableNo), "WakuWidth4", "REAL")
                        End If
                    End If

                    ' Version 8 adds OciO, OciC and OciI to the beam position name table.
                    If version < 8 Then
                        ' Three text columns, the only upgrade for slot 3. A database stored at 7
                        ' runs this block, then block 9 for Common and block 10 for GGG.
                        If InStr(tableNames(tableNo), "HariPosName") > 0 Then
                            AddColumn(tableNames(tableNo), "OciO", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "OciC", "TEXT(20)")
                            AddColumn(tableNames(tableNo), "OciI", "TEXT(20)")
                        End If
                    End If

                    ' Version 9 adds BDsepOnOff to the Common table. The type is written
                    ' "Integer(1)" instead of "INTEGER(1)"; SQLite reads type names without regard
                    ' to case.
                    If version < 9 Then
                        ' The only upgrade for slot 2. A database stored at 8 runs this call and
                        ' the version 10 call for GGG, two AddColumn calls in all.
                        If InStr(tableNames(tableNo), "Common") > 0 Then
                            AddColumn(tableNames(tableNo), "BDsepOnOff", "Integer(1)")
                        End If
                    End If
                    ' The highest block. Its number must stay equal to the default version set
                    ' above, or a new database would run this block against tables that were just
                    ' created.
                    If version < 10 Then
                        ' A database stored at 9 reaches only this block, so GGG receives one
                        ' AddColumn call and every other table none. A stored value of 10 or
                        ' higher, such as 12, skips every block, and the tables are left with
                        ' whatever columns they already have.
                        If InStr(tableNames(tableNo), "GGG") > 0 Then
                            AddColumn(tableNames(tableNo), "MojiOnOff18", "INTEGER(1)")
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            'エラー
            result = 0
        End Try

        ' Returns True unless the catch above ran. result starts as 1, which Option Strict Off
        ' converts to True, and the catch sets it to 0, which converts to False. A failed version
        ' query never changes it.
        CreateEstZumenTables = result
    End Function
#End Region

End Class
End Namespace
