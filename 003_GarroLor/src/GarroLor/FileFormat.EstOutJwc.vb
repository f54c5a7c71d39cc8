' Builds and copies the default settings for a drawing export: the PARAM1 to PARAM6 values,
' SunpoMaruD, and a table of layer entries. Each entry pairs an item name with group and layer
' strings and with colour and line-style numbers. The EstOutJwcxStructure constructor fills that
' table in a fixed order. Its Clone returns a deep copy made by a binary serialization round trip.
' Two more record types, a drawing-table manager entry and a layout with paper size and a drawing
' array, follow the same pattern: a constructor that sets every field, plus a Clone. Option Strict
' Off lets implicit narrowing conversions and late binding compile throughout.
Option Strict Off
Option Explicit On
Namespace GarroLor
Partial Public Class FileFormat
    Partial Public Class EstOutJwcxStructure
        '   ＣＡＤ設定
        '   デフォルト設定
        Public Sub New()
            ' Every instance made through this constructor gets identical defaults. The PARAM
            ' values and SunpoMaruD are literal constants with no derivation in this code, so
            ' editing one changes the starting value for every new object.
            PARAM1 = 1.1
            PARAM2 = 0.9
            PARAM3 = 0.9
            PARAM4 = 1
            PARAM5 = 1
            PARAM6 = 0
            SunpoMaruD = 0.8        '寸法丸の大きさ（デフォルト）
            ' idx counts the rows added so far. Each row increments it before assigning, so the
            ' first entry lands in Layer(1) and Layer(0) is never assigned and stays Nothing. A
            ' loop over Layer that starts at 0 meets Nothing before any real entry.
            Dim idx As Integer = 0

            ' Allocates indices 0 to 300 as working room, which is trimmed at the end. If the rows
            ' below went past 300, the assignment would raise IndexOutOfRangeException, so growing
            ' the table beyond that means raising this bound as well.
            ReDim Layer(300)
            ' The arguments go, in order, to ItemName, GroupName, LayerName, ColorNo and LineNo.
            ' This row therefore yields ItemName "SunpoLine", GroupName "0", LayerName "0",
            ' ColorNo 0 and LineNo 3. Row order here is index order in Layer, so inserting a row
            ' shifts the index of every row after it.
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SunpoLine", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SunpoText", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ZumenTitle", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ZumenScale", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ListWaku", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ListItem", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ListValue", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("Sute", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("Guri", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoFugo", "2", "0", 0, 3)
            ' Rows with ColorNo 3, like this one, pair it with LineNo 2, unlike the LineNo 3 used
            ' by most rows.
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoLine", "3", "0", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoRebarU", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoRebarD", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoTunagi", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoJiku", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KuiLine", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KuiJK", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KuiBT", "5", "1", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KuiRebar", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KuiHoop", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiFugo", "2", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiLine", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiRebar", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiSubHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoHasiHaba", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiFugo", "2", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiLineRC", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiLineS", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiRebar", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiAxial", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiSubHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiHaba", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HasiBandS", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaFugo", "2", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaLineRC", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabeLineS", "8", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaRebar", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaAxial", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaSubHoop", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaHaba", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("MabaBandS", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariFugo", "2", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariLineRC", "3", "2", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariLineS", "8", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariRebar", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariStirrup", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariSubStirrup", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariHara", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariNaka", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("HariHaba", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaFugo", "2", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaLineRC", "3", "3", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaLineS", "8", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaRebar", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaStirrup", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaSubStirrup", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaHara", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaNaka", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KobaHaba", "5", "3", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("BraceFugo", "2", "3", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("BraceLine", "3", "3", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WallFugo", "2", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WallLine", "3", "4", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WallTate", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WallYoko", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WallHaba", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SlabFugo", "2", "6", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SlabLine", "3", "5", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("BasePlate", "8", "4", 2, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("AnkerBolt", "A", "3", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("TugiteFugo", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("TugitePlate", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("TugiteBolt", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("NemakiFugo", "7", "7", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("NemakiLine", "9", "7", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ToriLine", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("ToriText", "0", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WOpenLine", "3", "4", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("WOpenFugo", "3", "4", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KisoFs", "3", "0", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("FhasFs", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("NemaFs", "9", "7", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("RhasFs", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("RharFs", "3", "2", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("RkobFs", "3", "3", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("RkabFs", "3", "4", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SlabFs", "3", "5", 2, 3)

            ' From here on, blank lines split the rows into small sets that share the same group,
            ' layer, colour and line values within most sets. They differ mainly by item name.
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SiguFg", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("SiguID", "8", "5", 0, 3)

            ' The eight KFgo rows carry identical values ("A", "4", 2, 3) and differ only in item
            ' name, so changing one of their defaults usually means changing all eight.
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoFF", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoGG", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoSG", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoSS", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoFS", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoOP", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoWW", "A", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("KFgoVV", "A", "4", 2, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LtStID", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LtGrID", "5", "0", 0, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFDnID", "3", "0", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFTek1", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFTek2", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFTek3", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFPile", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LFJiku", "5", "0", 0, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCDnID", "3", "1", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTkID", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCSkID", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTek1", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTek2", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTek3", "5", "1", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCSDan", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCSBan", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCBpID", "8", "4", 2, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCBpBt", "A", "3", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCNema", "9", "7", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGDnID", "3", "2", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTkID", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTek1", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTek2", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTek3", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTek4", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTek5", "5", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGSDan", "8", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGSlab", "3", "5", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LWDnID", "3", "4", 3, 2)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LWTtID", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LWTyID", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LWTlID", "5", "4", 2, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LWTrID", "5", "4", 2, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LPDnID", "5", "0", 0, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LPDnJK", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LPDnBT", "5", "1", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LPTkID", "5", "0", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LPT1ID", "5", "0", 0, 3)

            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LBDnID", "3", "3", 2, 3)

            ' The LCT rows and the later LGT rows form matching sets of thirteen each: Dn, Dh,
            ' five F rows and six W rows. Their F and W rows use the same values ("8", "5", 0, 3).
            ' Only the Dn and Dh rows differ between the two sets, in layer and colour.
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTDnID", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTDhID", "8", "0", 1, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTFaID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTFbID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTFcID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTFdID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTFeID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWaID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWbID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWcID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWdID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWeID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LCTWfID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTDnID", "8", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTDhID", "8", "2", 4, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTFaID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTFbID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTFcID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTFdID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTFeID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWaID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWbID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWcID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWdID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWeID", "8", "5", 0, 3)
            idx += 1 : Layer(idx) = New EstOutJwcLayerxStructure("LGTWfID", "8", "5", 0, 3)

            ' Shrinks the array so its upper bound is exactly idx, keeping the contents. With the
            ' 165 rows above, Layer ends with indices 0 to 165. UBound(Layer) then equals the row
            ' count, and Layer.Length is one more because slot 0 is still Nothing.
            ReDim Preserve Layer(idx)
        End Sub
        ''' <summary>
        ''' Returns a deep copy. The whole object graph, including the Layer array and each layer
        ''' entry, is written to an in-memory stream and read back as new objects, so edits to the
        ''' copy do not reach the original. BinaryFormatter throws SerializationException unless
        ''' this type and every object it references are marked serializable.
        ''' </summary>
        Public Function Clone() As EstOutJwcxStructure
            Dim dst As EstOutJwcxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewinds the stream before reading. Deserialize reads from the current position,
                ' which after Serialize sits at the end of the written data, so without this the
                ' read would find nothing to deserialize.
                ms.Position = 0
                dst = DirectCast(bf.Deserialize(ms), EstOutJwcxStructure)
            End Using
            Return dst
        End Function
    End Class    'EstOutJwcxStructure

    ''' <summary>
    ''' The attribute lets the BinaryFormatter copy in EstOutJwcxStructure.Clone write the entries
    ''' held in the Layer array. Without it, that Clone would throw.
    ''' </summary>
    <Serializable()>
    Public Class EstOutJwcLayerxStructure
        Public ItemName As String    '部位レイヤー名
        ''' <summary>
        ''' GroupName and LayerName are strings. The defaults use single characters, digits and also
        ''' "A", so values here are not limited to numbers.
        ''' </summary>
        Public GroupName As String
        Public LayerName As String
        ''' <summary>
        ''' ColorNo and LineNo are plain integers set straight from the constructor. Nothing here
        ''' checks their range.
        ''' </summary>
        Public ColorNo As Integer
        Public LineNo As Integer

        ''' <summary>
        ''' The parameterless form leaves all three strings empty and both numbers at zero. Together
        ''' with the Serializable attribute, it gives a blank entry that fields can be assigned into
        ''' later.
        ''' </summary>
        Public Sub New()
            ItemName = ""
            GroupName = ""
            LayerName = ""
            ColorNo = 0
            LineNo = 0
        End Sub
        Public Sub New(ByVal Item As String, ByVal Group As String, ByVal Layer As String,
                    ByVal ColNo As Integer, ByVal LineStyle As Integer)
            ' Arguments are copied into the fields without checks, so an empty or Nothing name is
            ' stored exactly as given. The parameter named LineStyle becomes LineNo.
            ItemName = Item
            GroupName = Group
            LayerName = Layer
            ColorNo = ColNo
            LineNo = LineStyle
        End Sub
        Public Function Clone() As EstOutJwcLayerxStructure
            Dim dst As EstOutJwcLayerxStructure
            ' MemberwiseClone copies field by field. All fields are immutable strings or integers,
            ' so the shallow copy can be changed without affecting the original.
            dst = DirectCast(Me.MemberwiseClone(), EstOutJwcLayerxStructure)
            Return dst
        End Function
    End Class    'EstOutJwcLayerxStructure

    '作図データ管理テーブルデータ構造体（メンバー）
    <Serializable()>
    Public Class SakuzuTableMgrxStructure
        Public ID As Integer
        ''' <summary>
        ''' The two constructors set this field differently: the parameterless one uses
        ''' SakuzuTableMgrxTableVersion, the other uses its TblVer argument.
        ''' </summary>
        Public TableVersion As Integer
        Public MgrTableName As String
        Public Comment As String
        Public UseFlag As String
        ''' <summary>
        ''' Each UseNameEst string and UseNameScadSakuzuTable starts empty in both constructors.
        ''' They receive values only by later assignment.
        ''' </summary>
        Public UseNameEstMoji As String
        Public UseNameEstTmark As String
        Public UseNameEstDanList As String
        Public UseNameEstMojiList As String
        Public UseNameEstKozo As String
        Public UseNameEstSeko As String
        Public UseNameEstSekoTag As String
        Public UseNameEstOutDxf As String
        Public UseNameEstOutDracad As String
        Public UseNameEstOutJwcad As String
        Public UseNameScadSakuzuTable As String
        Public NewJobSakuzuTableName As String
        Public Sub New()
            ID = 0
            ' Takes the value of SakuzuTableMgrxTableVersion. In contrast, the parameterised
            ' constructor's optional TblVer defaults to 0, so an entry built that way without
            ' TblVer carries version 0 rather than this value.
            TableVersion = SakuzuTableMgrxTableVersion
            MgrTableName = ""
            Comment = ""
            UseFlag = ""
            UseNameEstMoji = ""
            UseNameEstTmark = ""
            UseNameEstDanList = ""
            UseNameEstMojiList = ""
            UseNameEstKozo = ""
            UseNameEstSeko = ""
            UseNameEstSekoTag = ""
            UseNameEstOutDxf = ""
            UseNameEstOutDracad = ""
            UseNameEstOutJwcad = ""
            UseNameScadSakuzuTable = ""
            ' Only the parameterless constructor gives NewJobSakuzuTableName a non-empty value.
            ' The parameterised constructor sets it to an empty string, so the two ways of
            ' building an entry differ here.
            NewJobSakuzuTableName = "標準作図設定管理"
        End Sub
        ''' <summary>
        ''' Builds an entry from an ID, a manager table name, a comment and a use flag. Every other
        ''' string field is reset to empty, with no validation of the arguments.
        ''' </summary>
        Public Sub New(ByVal no As Integer, ByVal MgrTblName As String, ByVal Comnt As String, ByVal use As String, Optional ByVal TblVer As Integer = 0)
            ID = no
            MgrTableName = MgrTblName
            Comment = Comnt
            UseFlag = use
            ' When the caller omits TblVer, this stores 0, for example New
            ' SakuzuTableMgrxStructure(1, "x", "", "1").TableVersion is 0.
            TableVersion = TblVer
            UseNameEstMoji = ""
            UseNameEstTmark = ""
            UseNameEstDanList = ""
            UseNameEstMojiList = ""
            UseNameEstKozo = ""
            UseNameEstSeko = ""
            UseNameEstSekoTag = ""
            UseNameEstOutDxf = ""
            UseNameEstOutDracad = ""
            UseNameEstOutJwcad = ""
            UseNameScadSakuzuTable = ""
            NewJobSakuzuTableName = ""
        End Sub
        Public Function Clone() As SakuzuTableMgrxStructure
            Dim dst As SakuzuTableMgrxStructure
            ' A shallow copy is enough here because every field is an Integer or a String. Unlike
            ' LayoutListxStructure, this type holds no array that the copy could share.
            dst = DirectCast(Me.MemberwiseClone(), SakuzuTableMgrxStructure)
            Return dst
        End Function
    End Class    'SakuzuTableMgrxStructure

    '20210729追加グループ：レイアウトデータ管理
    <Serializable()>
    Partial Public Class LayoutListxStructure
        Public LayoutName As String
        Public PaperSizeType As Integer
        Public PaperLandscape As Boolean
        Public PaperSizeW As Double
        Public PaperSizeH As Double
        ''' <summary>
        ''' ZumenList holds the drawings of this layout. Because it is an array of reference
        ''' objects, copying the layout needs the serializing Clone below rather than a memberwise
        ''' copy.
        ''' </summary>
        Public ZumenList() As ZumenListxStructure
        Public TableVersion As Integer
        Public Sub New()
            LayoutName = ""
            PaperSizeType = 0
            ' A new layout defaults to landscape with zero width and height, and PaperSizeType and
            ' TableVersion are set to 0.
            PaperLandscape = True
            PaperSizeW = 0
            PaperSizeH = 0
            TableVersion = 0
            ' ReDim ZumenList(0) creates a one-element array, not an empty one. A fresh layout
            ' therefore has ZumenList.Length equal to 1, with its only element, index 0, set to
            ' Nothing until a drawing is assigned.
            ReDim ZumenList(0)
        End Sub
        ''' <summary>
        ''' Copies through serialization rather than MemberwiseClone. A memberwise copy would share
        ''' the same ZumenList array between the original and the copy, while this round trip builds
        ''' a new array and new ZumenListxStructure objects. It throws SerializationException if any
        ''' object reachable from the layout is not marked serializable.
        ''' </summary>
        Public Function Clone() As LayoutListxStructure
            Dim dst As LayoutListxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Same rewind as in EstOutJwcxStructure.Clone. Deserialize must start at the
                ' beginning of the written data.
                ms.Position = 0
                dst = DirectCast(bf.Deserialize(ms), LayoutListxStructure)
            End Using
            Return dst
        End Function

        ''' <summary>
        ''' Layout図面管理クラス
        ''' </summary>
        ''' <remarks>20210729追加グループ：レイアウトデータ管理</remarks>
        <Serializable()>
        Partial Public Class ZumenListxStructure
        End Class
    End Class

End Class
End Namespace
