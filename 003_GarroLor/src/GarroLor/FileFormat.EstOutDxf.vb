' Holds drawing-export settings: a DXF settings record (five line type names, text style,
' dimension options and a default layer table), a per-layer record (item name, layer name, colour
' number, line type number, line width), and a control record that pairs a table identity and use
' flag with its own output object. The settings constructor fills the layer table once with fixed
' defaults, and callers then read or edit entries by index from 1 upward. Each of the three
' classes with a Clone method copies itself the same way: it serializes to a memory stream with
' BinaryFormatter, rewinds, and deserializes, so the copy shares no objects with the source.
Namespace GarroLor
Partial Public Class FileFormat

    ''' <summary>
    ''' EstOutDxfxStructure Clone
    ''' </summary>
Partial Public Class EstOutDxfxStructure
    ''' <summary>
    ''' Builds a complete default configuration. Line type names, text scales and font, the
    ''' dimension settings and the whole layer table are all set here, so a new instance is ready to
    ''' export without further setup.
    ''' </summary>
    Sub New()
        LTYPEname1 = "CONTINUOUS"
        LTYPEname2 = "DOT2"
        LTYPEname3 = "CENTER2"
        LTYPEname4 = "PHANTOM2"
        LTYPEname5 = "HIDDEN"
        ' Full-width and half-width characters start at the same scale factor, 0.9.
        FullCharScale = 0.9
        HalfCharScale = 0.9
        TextType = 0
        StyleName = "STYLE1"
        TextFont = "ＭＳ ゴシック"
        BigFont = ""
        SunpoType = 0
        ByLayerFlag = 0
        SunpoMaruD = 0.8
        ' i starts at 0 and is raised before each store, so the first entry lands at Layer(1) and
        ' Layer(0) is left Nothing; any loop over Layer must start at 1 or skip Nothing.
        Dim i As Integer = 0
        ' Allocates indices 0 to 300 as scratch room. More than 300 entries would throw
        ' IndexOutOfRangeException before the trim below runs.
        ReDim Layer(300)
        ' Arguments in order are item name, layer name (a numeric string), colour number, line
        ' type number and line width. Every entry in this table uses width 0.05, and only line
        ' types 1, 2 and 3 appear.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SunpoLine", "1", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SunpoText", "1", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ZumenTitle", "2", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ZumenScale", "2", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ListWaku", "3", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ListItem", "4", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ListValue", "5", 7, 1, 0.05)
        ' LayerName is not unique across the table; "100" here is reused later by LtStID, so a
        ' lookup must go by ItemName, or by index, to get one entry.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("Sute", "100", 8, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("Guri", "101", 8, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoFugo", "10", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoLine", "11", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoRebarU", "12", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoRebarD", "13", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoTunagi", "14", 9, 1, 0.05)
        ' One of the few entries with line type 3; LFJiku later repeats this same layer, colour
        ' and line type.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoJiku", "15", 9, 3, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KuiLine", "16", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KuiJK", "124", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KuiBT", "125", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KuiRebar", "17", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KuiHoop", "18", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiFugo", "20", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiLine", "21", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiRebar", "22", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiHoop", "23", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiSubHoop", "24", 5, 1, 0.05)
        ' Entries ending in Haba or BandS, and the Naka entries further down, take line type 2,
        ' while their neighbours keep 1.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoHasiHaba", "25", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiFugo", "30", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiLineRC", "31", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiLineS", "32", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiRebar", "33", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiAxial", "34", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiHoop", "35", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiSubHoop", "36", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiHaba", "37", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HasiBandS", "38", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaFugo", "40", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaLineRC", "41", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabeLineS", "42", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaRebar", "43", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaAxial", "44", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaHoop", "45", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaSubHoop", "46", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaHaba", "47", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("MabaBandS", "48", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariFugo", "50", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariLineRC", "51", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariLineS", "52", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariRebar", "53", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariStirrup", "54", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariSubStirrup", "55", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariHara", "56", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariNaka", "57", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("HariHaba", "58", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaFugo", "60", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaLineRC", "61", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaLineS", "62", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaRebar", "63", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaStirrup", "64", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaSubStirrup", "65", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaHara", "66", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaNaka", "67", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KobaHaba", "68", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("BraceFugo", "70", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("BraceLine", "71", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WallFugo", "80", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WallLine", "81", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WallTate", "82", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WallYoko", "83", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WallHaba", "84", 1, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SlabFugo", "90", 18, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SlabLine", "91", 18, 1, 0.05)
        ' Colour 6 groups base plate, anchor bolt, brace and Nemaki line entries, the same colour
        ' the later LCBp and LCNema entries use.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("BasePlate", "110", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("AnkerBolt", "111", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("TugiteFugo", "120", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("TugitePlate", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("TugiteBolt", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("NemakiFugo", "67", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("NemakiLine", "87", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ToriLine", "126", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("ToriText", "127", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WOpenLine", "128", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("WOpenFugo", "129", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KisoFs", "130", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("FhasFs", "131", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("NemaFs", "132", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("RhasFs", "133", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("RharFs", "134", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("RkobFs", "135", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("RkabFs", "136", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SlabFs", "137", 18, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SiguFg", "138", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("SiguID", "139", 4, 1, 0.05)
        ' From here on the items carry short codes. Most reuse the layer name and colour of an
        ' earlier descriptive entry, so two items write to the same layer.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoFF", "140", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoGG", "141", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoSG", "142", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoSS", "143", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoFS", "144", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoOP", "145", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoWW", "146", 7, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("KFgoVV", "147", 7, 1, 0.05)
        ' LtStID and LtGrID mirror Sute and Guri exactly: layer "100" and "101", colour 8, line
        ' type 1.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LtStID", "100", 8, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LtGrID", "101", 8, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFDnID", "11", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFTek1", "12", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFTek2", "13", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFTek3", "14", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFPile", "16", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LFJiku", "15", 9, 3, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCDnID", "31", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTkID", "33", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCSkID", "34", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTek1", "35", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTek2", "36", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTek3", "37", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCSDan", "32", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCSBan", "38", 5, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCBpID", "110", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCBpBt", "111", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCNema", "87", 6, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGDnID", "51", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTkID", "53", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTek1", "54", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTek2", "55", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTek3", "56", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTek4", "57", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTek5", "58", 3, 2, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGSDan", "52", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGSlab", "91", 18, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LWDnID", "81", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LWTtID", "82", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LWTyID", "83", 1, 1, 0.05)
        ' LWTlID and LWTrID share layer "82" with LWTtID, so all three land on one layer.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LWTlID", "82", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LWTrID", "82", 1, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LPDnID", "16", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LPDnJK", "124", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LPDnBT", "125", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LPTkID", "17", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LPT1ID", "18", 9, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LBDnID", "71", 6, 1, 0.05)
        ' The LCT and LGT groups map many items onto just a few layers. "121" and "123" on colour
        ' 4 match TugitePlate and TugiteBolt, and "32" and "52" match the column and beam steel
        ' section layers.
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTDnID", "32", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTDhID", "32", 5, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTFaID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTFbID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTFcID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTFdID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTFeID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWaID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWbID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWcID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWdID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWeID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LCTWfID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTDnID", "52", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTDhID", "52", 3, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTFaID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTFbID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTFcID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTFdID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTFeID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWaID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWbID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWcID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWdID", "121", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWeID", "123", 4, 1, 0.05)
        i += 1 : Layer(i) = New EstOutDxfLayerxStructure("LGTWfID", "123", 4, 1, 0.05)
        ' Trims the array to the last index used. With the 165 entries above, UBound is 165 and
        ' Length is 166, because slot 0 is kept.
        ReDim Preserve Layer(i)
    End Sub
    ''' <summary>
    ''' Returns a deep copy, so layer entries in the copy can be edited without touching this
    ''' instance. Serialize throws SerializationException if any object reachable from here is not
    ''' marked serializable.
    ''' </summary>
    Public Function Clone() As EstOutDxfxStructure
        Dim CloneObj As EstOutDxfxStructure
        Using work As New System.IO.MemoryStream()
            Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            f.Serialize(work, Me)
            ' The stream is at its end after writing; without the rewind Deserialize would find no
            ' data and throw.
            work.Position = 0
            ' Deserialize returns Object, and it is narrowed here to the class type by an implicit
            ' conversion.
            CloneObj = f.Deserialize(work)
        End Using
        Clone = CloneObj
    End Function
End Class


''' <summary>
''' EstOutDxfLayerxStructure Clone
''' </summary>
<System.Serializable()>
Public Class EstOutDxfLayerxStructure
    Public ItemName As String      '項目名
    Public LayerName As String     'レイヤ名
    Public ColorNo As Integer      '色No
    Public LineNo As Integer       '線種No
    Public LineWidth As Double     '線太さ
    ''' <summary>
    ''' Defaults for an empty record: colour 256, line type 1, width 0.05. BinaryFormatter does not
    ''' run constructors when it deserializes, so a Clone takes every field from the source, not
    ''' from here.
    ''' </summary>
    Sub New()
        ItemName = ""
        LayerName = ""
        ColorNo = 256
        LineNo = 1
        LineWidth = 0.05
    End Sub
    ''' <summary>
    ''' The parameters map one to one onto the five fields. Layer here is the layer name string, not
    ''' the array of the same name in the settings class.
    ''' </summary>
    Sub New(Item As String, Layer As String, ColNo As Integer, LineStyle As Integer, LineWid As Double)
        ItemName = Item
        LayerName = Layer
        ColorNo = ColNo
        LineNo = LineStyle
        LineWidth = LineWid
    End Sub
    ''' <summary>
    ''' Every field is a string or a number, so this copy simply reproduces the five values. It
    ''' gives an independent record that can be changed without affecting the table it came from.
    ''' </summary>
    Public Function Clone() As EstOutDxfLayerxStructure
        Dim CloneObj As EstOutDxfLayerxStructure
        Using work As New System.IO.MemoryStream()
            Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            f.Serialize(work, Me)
            work.Position = 0
            CloneObj = f.Deserialize(work)
        End Using
        Clone = CloneObj
    End Function
End Class

''' <summary>
''' EstOutDraCtrlxStructure Clone
''' </summary>
<System.Serializable()>
Public Class EstOutDraCtrlxStructure
    ''' <summary>
    ''' Identity of one output table: a numeric id, a name and a version number, with UseFlag
    ''' deciding whether it is written out.
    ''' </summary>
    Public TblID As Integer
    Public TableName As String
    Public UseFlag As String   '出力する場合、""
    Public TableVersion As Integer   'テーブルバージョン
    Public OutDra As EstOutDraxStructure   '出力用
    Sub New()
        TblID = 0
        TableName = ""
        UseFlag = ""
        TableVersion = 0
        ' Each control record gets its own EstOutDraxStructure, so two records never share layer
        ' settings unless one is assigned to the other.
        OutDra = New EstOutDraxStructure
    End Sub
    ''' <summary>
    ''' TblVer is optional and defaults to 0, so callers that pass only id, name and flag get the
    ''' same version as the parameterless constructor.
    ''' </summary>
    Sub New(no As Integer, TblName As String, use As String, Optional TblVer As Integer = 0)
        TblID = no
        TableName = TblName
        UseFlag = use
        TableVersion = TblVer
        OutDra = New EstOutDraxStructure
    End Sub
    ''' <summary>
    ''' The copy includes OutDra and everything it holds, so Serialize needs EstOutDraxStructure and
    ''' its layer entries to be serializable too, or it throws.
    ''' </summary>
    Public Function Clone() As EstOutDraCtrlxStructure
        Dim CloneObj As EstOutDraCtrlxStructure
        Using work As New System.IO.MemoryStream()
            Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            f.Serialize(work, Me)
            work.Position = 0
            CloneObj = f.Deserialize(work)
        End Using
        Clone = CloneObj
    End Function
End Class


''' <summary>
''' EstOutDraxStructure
''' </summary>
<System.Serializable()>
Partial Public Class EstOutDraxStructure
    ''' <summary>
    ''' Nothing until assigned: neither this class nor the control record's constructors fill it, so
    ''' check for Nothing before reading entries.
    ''' </summary>
    Public Layer() As EstOutDraLayerxStructure  'レイヤ設定
End Class

End Class
End Namespace
