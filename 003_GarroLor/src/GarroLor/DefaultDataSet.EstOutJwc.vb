' Builds the default output table and returns it as a new array on each call. The table holds one
' control record with a few scalar settings and an ordered list of named layer definitions. The
' function creates the record and writes its parameter fields. It then sizes an oversized layer
' buffer and appends every layer by bumping a running counter. Finally it trims the buffer to that
' counter, so the layer array's upper bound equals the number of layers defined. Both arrays
' follow a 1-based convention: slot 0 of the returned array and slot 0 of the layer array are
' never assigned here.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Module DefaultDataSet

    ''' <summary>
    ''' Returns a two-slot array (bounds 0 to 1) in which only index 1 is filled, so a caller that
    ''' walks the array from index 0 meets an element this function never sets.
    ''' </summary>
    Public Function SetDefaultEstOutjwc() As FileFormat.EstOutJwcCtrlxStructure()
        Dim Out(1) As FileFormat.EstOutJwcCtrlxStructure
        ' i serves both as the array slot and as the constructor's first argument, so the record's
        ' own number matches its position; it stays 1 for the whole function.
        Dim i As Integer = 1

        ' The record is stamped with the display name 標準テーブル, the string "1" and the shared
        ' table-version constant, so its version is whatever that constant holds at the moment of
        ' the call.
        Out(i) = New FileFormat.EstOutJwcCtrlxStructure(i, "標準テーブル", "1", FileFormat.EstJwcCtrlxTableVersion)

        ' The scalar settings are assigned after construction, so these literals override any
        ' values the constructor may have placed in the same fields.
        Out(i).OutputJwc.PARAM1 = 1.1
        Out(i).OutputJwc.PARAM2 = 0.9
        Out(i).OutputJwc.PARAM3 = 0.9
        Out(i).OutputJwc.PARAM4 = 1
        Out(i).OutputJwc.PARAM5 = 1
        Out(i).OutputJwc.PARAM6 = 0
        Out(i).OutputJwc.SunpoMaruD = 0.8


        ' j counts the layers placed so far and is incremented before each assignment. The first
        ' layer therefore lands at index 1, and after the last assignment j equals the number of
        ' layers.
        Dim j As Integer = 0
        ' Allocates a working buffer of 301 slots (0 to 300), which is trimmed at the end. The 165
        ' layers below fit with room to spare, but a list that grew past 300 entries would throw
        ' IndexOutOfRangeException before the trim is reached.
        ReDim Out(i).OutputJwc.Layer(300)

        j = j + 1
        ' Each layer is built from a name, two string codes and two integers. Statement order
        ' alone fixes each layer's index, so inserting an entry mid-list shifts every later index
        ' by one, while appending at the end leaves existing positions unchanged.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SunpoLine", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SunpoText", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ZumenTitle", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ZumenScale", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ListWaku", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ListItem", "0", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ListValue", "0", "0", 0, 3)
        '****************************************************
        j = j + 1
        ' The preceding seven entries all use "0", "0", 0, 3. From here on, the first string code
        ' varies by group, and the second string mostly stays constant within a group.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("Sute", "5", "0", 0, 3)  '捨て
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("Guri", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoFugo", "2", "0", 0, 3)

        j = j + 1
        ' KisoLine is the first entry whose integer pair is 3, 2 instead of ending in 3. The same
        ' pair recurs on KisoHasiLine, each name ending in LineRC, WallLine, NemakiLine, both
        ' WOpen entries and all but the last of the entries ending in Fs.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoLine", "3", "0", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoRebarU", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoRebarD", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoTunagi", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoJiku", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KuiLine", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KuiJK", "5", "0", 0, 3)

        j = j + 1
        ' KuiBT differs from the other Kui entries only in its second string ("1" instead of "0");
        ' LPDnBT further down repeats exactly this argument set.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KuiBT", "5", "1", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KuiRebar", "5", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KuiHoop", "5", "0", 0, 3)

        j = j + 1
        ' The KisoHasi group switches to second string "1" and first integer 1, and the Hasi and
        ' Maba groups below reuse those values for their detail layers.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiFugo", "2", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiLine", "3", "1", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiRebar", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiSubHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoHasiHaba", "5", "1", 1, 3)
        '*********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiFugo", "2", "1", 1, 3)

        j = j + 1
        ' Within each member group, the entry ending in LineRC takes the 3, 2 pair, while the
        ' S-suffixed line and band entries take "8" as the first string.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiLineRC", "3", "1", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiLineS", "8", "0", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiRebar", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiAxial", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiSubHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiHaba", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HasiBandS", "8", "0", 1, 3)
        '****************************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaFugo", "2", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaLineRC", "3", "1", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabeLineS", "8", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaRebar", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaAxial", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaSubHoop", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaHaba", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("MabaBandS", "8", "0", 1, 3)

        '*****************************
        j = j + 1
        ' The Hari and Koba groups move the integer pair to 4, 3 and use second strings "2" and
        ' "3" respectively; their nine entries line up one-to-one by suffix.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariFugo", "2", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariLineRC", "3", "2", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariLineS", "8", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariRebar", "5", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariStirrup", "5", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariSubStirrup", "5", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariHara", "5", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariNaka", "5", "2", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("HariHaba", "5", "2", 4, 3)
        '******************************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaFugo", "2", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaLineRC", "3", "3", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaLineS", "8", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaRebar", "5", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaStirrup", "5", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaSubStirrup", "5", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaHara", "5", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaNaka", "5", "3", 4, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KobaHaba", "5", "3", 4, 3)

        '************************
        j = j + 1
        ' BraceLine uses 2, 3 where the other named line layers use 3, 2; LBDnID near the end
        ' copies BraceLine's four arguments exactly.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("BraceFugo", "2", "3", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("BraceLine", "3", "3", 2, 3)
        '*******************************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WallFugo", "2", "4", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WallLine", "3", "4", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WallTate", "5", "4", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WallYoko", "5", "4", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WallHaba", "5", "4", 2, 3)


        '*********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SlabFugo", "2", "6", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SlabLine", "3", "5", 2, 3)

        '*********************
        j = j + 1
        ' BasePlate and LCBpID further down are the only entries whose integer pair is 2, 2. Both
        ' carry the same four arguments, as AnkerBolt and LCBpBt do.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("BasePlate", "8", "4", 2, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("AnkerBolt", "A", "3", 2, 3)

        '*********************
        j = j + 1
        ' The three Tugite entries share "8", "5", 0, 3. The Sigu entries and the LCTF, LCTW, LGTF
        ' and LGTW families further down reuse exactly this set.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("TugiteFugo", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("TugitePlate", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("TugiteBolt", "8", "5", 0, 3)

        '*********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("NemakiFugo", "7", "7", 2, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("NemakiLine", "9", "7", 3, 2)

        '*********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ToriLine", "0", "0", 0, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("ToriText", "0", "0", 0, 3)


        '*********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WOpenLine", "3", "4", 3, 2)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("WOpenFugo", "3", "4", 3, 2)


        '*********************
        j = j + 1
        ' Each entry in this block copies all four arguments of a line layer defined earlier.
        ' KisoFs matches KisoLine, FhasFs matches KisoHasiLine, NemaFs matches NemakiLine, RhasFs
        ' matches HasiLineRC, RharFs matches HariLineRC, RkobFs matches KobaLineRC, RkabFs matches
        ' WallLine and SlabFs matches SlabLine.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KisoFs", "3", "0", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("FhasFs", "3", "1", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("NemaFs", "9", "7", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("RhasFs", "3", "1", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("RharFs", "3", "2", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("RkobFs", "3", "3", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("RkabFs", "3", "4", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SlabFs", "3", "5", 2, 3)

        '********************
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SiguFg", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("SiguID", "8", "5", 0, 3)

        '********************
        j = j + 1
        ' The eight KFgo entries are identical apart from their names. Together with AnkerBolt and
        ' LCBpBt, they are the only entries whose first string is "A" rather than a digit.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoFF", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoGG", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoSG", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoSS", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoFS", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoOP", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoWW", "A", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("KFgoVV", "A", "4", 2, 3)

        '***建物用*
        j = j + 1
        ' The building section repeats argument sets from the member groups above. For example,
        ' LFDnID matches KisoLine, LCDnID matches KisoHasiLine, LGDnID matches HariLineRC and
        ' LWDnID matches WallLine, so a change to one group's defaults does not carry over to its
        ' counterpart here.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LtStID", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LtGrID", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFDnID", "3", "0", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFTek1", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFTek2", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFTek3", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFPile", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LFJiku", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCDnID", "3", "1", 3, 2)
        j = j + 1
        ' LCTkID and the LCSkID and LCTek entries that follow use "5", "1", 1, 3, the same set as
        ' the Hasi detail layers such as HasiRebar and HasiHoop.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTkID", "5", "1", 1, 3)

        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCSkID", "5", "1", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTek1", "5", "1", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTek2", "5", "1", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTek3", "5", "1", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCSDan", "8", "0", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCSBan", "8", "0", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCBpID", "8", "4", 2, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCBpBt", "A", "3", 2, 3)
        j = j + 1
        ' LCNema carries NemakiLine's arguments and LGSlab (below) carries SlabLine's, continuing
        ' the pattern of building entries mirroring earlier layers.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCNema", "9", "7", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGDnID", "3", "2", 3, 2)
        j = j + 1
        ' LGTkID and LGTek1 through LGTek5 all use "5", "2", 4, 3, matching the Hari detail
        ' layers. LGSDan instead uses "8", "2", 4, 3, matching HariLineS.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTkID", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTek1", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTek2", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTek3", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTek4", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTek5", "5", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGSDan", "8", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGSlab", "3", "5", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LWDnID", "3", "4", 3, 2)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LWTtID", "5", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LWTyID", "5", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LWTlID", "5", "4", 2, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LWTrID", "5", "4", 2, 3)
        j = j + 1
        ' LPDnID and LPDnJK match KuiLine and KuiJK, and LPDnBT matches KuiBT, so the Kui group's
        ' defaults appear twice in the table.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LPDnID", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LPDnJK", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LPDnBT", "5", "1", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LPTkID", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LPT1ID", "5", "0", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LBDnID", "3", "3", 2, 3)
        j = j + 1
        ' LCTDnID and LCTDhID share "8", "0", 1, 3 with HasiBandS, and LGTDnID and LGTDhID below
        ' share "8", "2", 4, 3 with HariLineS.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTDnID", "8", "0", 1, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTDhID", "8", "0", 1, 3)
        j = j + 1
        ' The LCTF run (a to e) and the LCTW run (a to f) have unequal lengths, five and six
        ' entries, all with the Tugite argument set. The LGT runs below repeat the same
        ' five-and-six split.
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTFaID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTFbID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTFcID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTFdID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTFeID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWaID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWbID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWcID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWdID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWeID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LCTWfID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTDnID", "8", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTDhID", "8", "2", 4, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTFaID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTFbID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTFcID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTFdID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTFeID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWaID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWbID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWcID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWdID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWeID", "8", "5", 0, 3)
        j = j + 1
        Out(i).OutputJwc.Layer(j) = New FileFormat.EstOutJwcLayerxStructure("LGTWfID", "8", "5", 0, 3)
        ' Preserve keeps the filled entries while shrinking the buffer to bounds 0 to j; without
        ' it the layers would be discarded. With the entries above, j ends at 165, and slot 0 is
        ' still unassigned, so a loop from 1 to UBound visits exactly the defined layers.
        ReDim Preserve Out(i).OutputJwc.Layer(j)

        ' Hands back the locally built array, which is a reference type. Nothing here keeps a
        ' reference to it, and a later call builds an entirely new set.
        Return Out
    End Function
End Module
End Namespace
