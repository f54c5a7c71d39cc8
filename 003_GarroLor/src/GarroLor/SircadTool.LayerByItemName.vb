' Maps an item name to a numeric layer ID through a fixed table, then looks up the matching layer
' object in a caller-supplied list. Only the shared function below is involved. It keeps no state,
' so calls can come in any order. Many names share one ID, so unrelated items can land on the same
' layer. A name missing from the table, or a table ID with no list entry, yields Nothing.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class SircadTool

#Region "SCAD用Layer判定"
    ''' <summary>
    ''' Works in two steps: the Select Case turns ItemName into an ID, then the list is searched
    ''' only if that ID is positive. For example, "HariHaba" gives 2208 and returns the first list
    ''' entry whose ID is 2208, while "Foo" leaves 0 and returns Nothing without touching the list.
    ''' </summary>
    Public Shared Function GetSircadLayerByItemName(ByVal ScadLayerList As List(Of OutputLayerCAD),
                                                    ByVal ItemName As String) As OutputLayerCAD
        ' Stays Nothing unless a search runs and finds a match, so callers must check the result
        ' before using it.
        Dim ReturnScadLayer As OutputLayerCAD = Nothing
        ' Zero means "no mapping" and is what the guard on 379 tests, so no table entry may use 0
        ' or a negative value.
        Dim LayerIndex As Integer = 0
        ' Each case tests an exact string literal, and nothing is trimmed first. A Nothing
        ' ItemName compares like an empty string, so it matches no case and the function returns
        ' Nothing.
        Select Case ItemName
            Case "ToriLine"
                LayerIndex = 1001
            Case "ToriText"
                LayerIndex = 1002
            Case "SunpoLine"
                LayerIndex = 6105
            Case "SunpoText"
                LayerIndex = 6106
            ' The title and the scale text share ID 1003, so both resolve to the same list entry.
            Case "ZumenTitle"
                LayerIndex = 1003
            Case "ZumenScale"
                LayerIndex = 1003
            Case "ListWaku"
                LayerIndex = 6101
            Case "ListItem"
                LayerIndex = 6103
            Case "ListValue"
                LayerIndex = 6104

            ' These two names use separate IDs in the 2000 range, next to the group that follows.
            Case "Sute"
                LayerIndex = 2008
            Case "Guri"
                LayerIndex = 2009

            Case "KisoFugo"
                LayerIndex = 2001
            Case "KisoLine"
                LayerIndex = 2002
            ' The upper, lower and tunagi rebar names all collapse onto ID 2004.
            Case "KisoRebarU"
                LayerIndex = 2004
            Case "KisoRebarD"
                LayerIndex = 2004
            Case "KisoTunagi"
                LayerIndex = 2004
            Case "KisoJiku"
                ' This ID, 6206, is also the one LFJiku maps to further down.
                LayerIndex = 6206

            ' The three outline names share 2005, and the two reinforcement names share 2011.
            Case "KuiLine"
                LayerIndex = 2005
            Case "KuiJK"
                LayerIndex = 2005
            Case "KuiBT"
                LayerIndex = 2005
            Case "KuiRebar"
                LayerIndex = 2011
            Case "KuiHoop"
                LayerIndex = 2011

            ' The 38xx IDs for this group are separate from the 21xx IDs used by the Hasi group
            ' below.
            Case "KisoHasiFugo"
                LayerIndex = 3801
            Case "KisoHasiLine"
                LayerIndex = 3802
            Case "KisoHasiRebar"
                LayerIndex = 3805
            Case "KisoHasiHoop"
                LayerIndex = 3806
            Case "KisoHasiSubHoop"
                LayerIndex = 3806
            Case "KisoHasiHaba"
                LayerIndex = 3806

            ' The RC and S line variants get different IDs: 2102 for RC, 3002 for S.
            Case "HasiFugo"
                LayerIndex = 2101
            Case "HasiLineRC"
                LayerIndex = 2102
            Case "HasiLineS"
                LayerIndex = 3002

            Case "HasiRebar"
                LayerIndex = 2105
            Case "HasiAxial"
                LayerIndex = 2105
            Case "HasiHoop"
                LayerIndex = 2106
            Case "HasiSubHoop"
                LayerIndex = 2106
            Case "HasiHaba"
                LayerIndex = 2106
            Case "HasiBandS"
                LayerIndex = 6306

            ' This group reuses the Hasi group's IDs one for one, so Maba items and Hasi items
            ' resolve to the same layers.
            Case "MabaFugo"
                LayerIndex = 2101
            Case "MabaLineRC"
                LayerIndex = 2102
            ' The spelling of this case label is what callers must pass; a differently spelled
            ' name falls through to 0.
            Case "MabeLineS"
                LayerIndex = 3002

            Case "MabaRebar"
                LayerIndex = 2105
            Case "MabaAxial"
                LayerIndex = 2105
            Case "MabaHoop"
                LayerIndex = 2106
            Case "MabaSubHoop"
                LayerIndex = 2106
            Case "MabaHaba"
                LayerIndex = 2106
            Case "MabaBandS"
                LayerIndex = 6306

            ' The stirrup, sub-stirrup, hara, naka and haba names all share 2208.
            Case "HariFugo"
                LayerIndex = 2201
            Case "HariLineRC"
                LayerIndex = 2203
            Case "HariLineS"
                LayerIndex = 3103

            Case "HariRebar"
                LayerIndex = 2207
            Case "HariStirrup"
                LayerIndex = 2208
            Case "HariSubStirrup"
                LayerIndex = 2208
            Case "HariHara"
                LayerIndex = 2208
            Case "HariNaka"
                LayerIndex = 2208
            Case "HariHaba"
                LayerIndex = 2208

            ' Same pattern as the Hari group: RC and S lines are split, and the stirrup-type names
            ' share one ID, 2307.
            Case "KobaFugo"
                LayerIndex = 2301
            Case "KobaLineRC"
                LayerIndex = 2302
            Case "KobaLineS"
                LayerIndex = 3202

            Case "KobaRebar"
                LayerIndex = 2306
            Case "KobaStirrup"
                LayerIndex = 2307
            Case "KobaSubStirrup"
                LayerIndex = 2307
            Case "KobaHara"
                LayerIndex = 2307
            Case "KobaNaka"
                LayerIndex = 2307
            Case "KobaHaba"
                LayerIndex = 2307

            Case "BraceFugo"
                LayerIndex = 3301
            Case "BraceLine"
                LayerIndex = 3303

            ' Vertical, horizontal and haba names share 2407.
            Case "WallFugo"
                LayerIndex = 2401
            Case "WallLine"
                LayerIndex = 2403
            Case "WallTate"
                LayerIndex = 2407
            Case "WallYoko"
                LayerIndex = 2407
            Case "WallHaba"
                LayerIndex = 2407

            ' The opening's label and line IDs (2410 and 2406) do not follow the order used by the
            ' wall group.
            Case "WOpenFugo"
                LayerIndex = 2410
            Case "WOpenLine"
                LayerIndex = 2406

            Case "SlabFugo"
                LayerIndex = 2501
            Case "SlabLine"
                LayerIndex = 2502

            ' Steel-part groups from here down use the 3xxx range.
            Case "BasePlate"
                LayerIndex = 3402
            Case "AnkerBolt"
                LayerIndex = 3404

            Case "TugiteFugo"
                LayerIndex = 3501
            Case "TugitePlate"
                LayerIndex = 3502
            Case "TugiteBolt"
                LayerIndex = 3504

            Case "NemakiFugo"
                LayerIndex = 3701
            Case "NemakiLine"
                LayerIndex = 3702

            ' Each of these names gets its own ID, spread over the 2000 and 3000 ranges.
            Case "KisoFs"
                LayerIndex = 2010
            Case "FhasFs"
                LayerIndex = 3804
            Case "NemaFs"
                LayerIndex = 3706

            Case "RhasFs"
                LayerIndex = 2104
            Case "RharFs"
                LayerIndex = 2205
            Case "RkobFs"
                LayerIndex = 2304
            Case "RkabFs"
                LayerIndex = 2405
            Case "SlabFs"
                LayerIndex = 2504

            Case "SiguFg"
                LayerIndex = 3601
            Case "SiguID"
                LayerIndex = 3602

            ' 5005, 5008 and 5009 are not assigned by any case in this group.
            Case "KFgoFF"
                LayerIndex = 5001
            Case "KFgoGG"
                LayerIndex = 5002
            Case "KFgoSG"
                LayerIndex = 5003
            Case "KFgoSS"
                LayerIndex = 5004

            Case "KFgoFS"
                LayerIndex = 5006
            Case "KFgoOP"
                LayerIndex = 5007
            Case "KFgoWW"
                LayerIndex = 5010
            ' This case sets no ID, so LayerIndex stays 0 for this name and the function returns
            ' Nothing.
            Case "KFgoVV"

            Case "LtStID"
                LayerIndex = 6107
            Case "LtGrID"
                LayerIndex = 6108

            ' LFJiku shares 6206 with KisoJiku above.
            Case "LFDnID"
                LayerIndex = 6201
            Case "LFTek1"
                LayerIndex = 6202
            Case "LFTek2"
                LayerIndex = 6203
            Case "LFTek3"
                LayerIndex = 6204
            Case "LFPile"
                LayerIndex = 6205
            Case "LFJiku"
                LayerIndex = 6206

            Case "LCDnID"
                LayerIndex = 6301
            Case "LCTkID"
                LayerIndex = 6302
            Case "LCSkID"
                LayerIndex = 6310

            Case "LCTek1"
                LayerIndex = 6303
            Case "LCTek2"
                LayerIndex = 6304
            ' LCTek3 repeats LCTek2's 6304, and LCSBan's 6306 is also used by HasiBandS and
            ' MabaBandS.
            Case "LCTek3"
                LayerIndex = 6304
            Case "LCSDan"
                LayerIndex = 6305
            Case "LCSBan"
                LayerIndex = 6306
            Case "LCBpID"
                LayerIndex = 6307
            Case "LCBpBt"
                LayerIndex = 6308
            Case "LCNema"
                LayerIndex = 6309

            Case "LGDnID"
                LayerIndex = 6401
            Case "LGTkID"
                LayerIndex = 6402
            Case "LGTek1"
                LayerIndex = 6403
            Case "LGTek2"
                LayerIndex = 6404
            Case "LGTek3"
                LayerIndex = 6405
            Case "LGTek4"
                LayerIndex = 6406
            Case "LGTek5"
                LayerIndex = 6407
            Case "LGSDan"
                LayerIndex = 6408
            Case "LGSlab"
                LayerIndex = 6409

            ' The IDs do not follow case order: LWTtID is 6503 while LWTyID is 6502.
            Case "LWDnID"
                LayerIndex = 6501
            Case "LWTtID"
                LayerIndex = 6503
            Case "LWTyID"
                LayerIndex = 6502
            Case "LWTlID"
                LayerIndex = 6504
            Case "LWTrID"
                LayerIndex = 6505

            ' The three LPDn names share 6601.
            Case "LPDnID"
                LayerIndex = 6601
            Case "LPDnJK"
                LayerIndex = 6601
            Case "LPDnBT"
                LayerIndex = 6601
            Case "LPTkID"
                LayerIndex = 6602
            Case "LPT1ID"
                LayerIndex = 6603

            Case "LBDnID"
                LayerIndex = 6701

            ' The IDs run 6801 to 6813, but the second case takes the last number, 6813.
            Case "LCTDnID"
                LayerIndex = 6801
            Case "LCTDhID"
                LayerIndex = 6813
            Case "LCTFaID"
                LayerIndex = 6802
            Case "LCTFbID"
                LayerIndex = 6803
            Case "LCTFcID"
                LayerIndex = 6804
            Case "LCTFdID"
                LayerIndex = 6805
            Case "LCTFeID"
                LayerIndex = 6806
            Case "LCTWaID"
                LayerIndex = 6807
            Case "LCTWbID"
                LayerIndex = 6808
            Case "LCTWcID"
                LayerIndex = 6809
            Case "LCTWdID"
                LayerIndex = 6810
            Case "LCTWeID"
                LayerIndex = 6811
            Case "LCTWfID"
                LayerIndex = 6812

            ' Each ID here is exactly 50 above its LCT counterpart, for example 6801 to 6851 and
            ' 6813 to 6863.
            Case "LGTDnID"
                LayerIndex = 6851
            Case "LGTDhID"
                LayerIndex = 6863
            Case "LGTFaID"
                LayerIndex = 6852
            Case "LGTFbID"
                LayerIndex = 6853
            Case "LGTFcID"
                LayerIndex = 6854
            Case "LGTFdID"
                LayerIndex = 6855
            Case "LGTFeID"
                LayerIndex = 6856
            Case "LGTWaID"
                LayerIndex = 6857
            Case "LGTWbID"
                LayerIndex = 6858
            Case "LGTWcID"
                LayerIndex = 6859
            Case "LGTWdID"
                LayerIndex = 6860
            Case "LGTWeID"
                LayerIndex = 6861
            Case "LGTWfID"
                LayerIndex = 6862

        End Select
        ' A Nothing list is only dereferenced inside this branch. An unrecognised name therefore
        ' returns Nothing even when no list is passed, but a recognised name with a Nothing list
        ' throws.
        If LayerIndex > 0 Then
            ' Find stops at the first match. If the list holds two definitions with the same ID
            ' value, the later one is never returned. When nothing matches, the element type's
            ' default is returned.
            ReturnScadLayer = ScadLayerList.Find(Function(p) p.ID = LayerIndex)
        End If
        ' Returns either the first matching list entry or Nothing; no new object is created here.
        Return ReturnScadLayer
    End Function

#End Region 'SCAD用Layer判定


End Class
End Namespace
