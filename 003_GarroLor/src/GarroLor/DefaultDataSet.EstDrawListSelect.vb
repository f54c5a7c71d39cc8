' Builds the default drawing selection list as an array of EstDrawListSelectxStructure entries,
' each created from one fixed string key. Slot 0 is left empty, and the keys follow in a set
' order.
Option Strict Off
Option Explicit On

Imports SCraftLib
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Module DefaultDataSet

    '図面選択リスト（仮）
    Friend Function GetDefaultDrawListSelects() As FileFormat.EstDrawListSelectxStructure()
        ' The array has 33 elements, indexes 0 to 32. Index 0 is Nothing, so callers that walk
        ' from 0 or index by position must skip or handle that slot. Real entries start at 1: the
        ' 18 "Danmen" keys fill indexes 1 to 18, and the 14 "Moji" keys fill 19 to 32. Inserting
        ' or reordering keys shifts every later index.
        Dim listItems() As FileFormat.EstDrawListSelectxStructure =
        {
            Nothing,
            New FileFormat.EstDrawListSelectxStructure("DanmenFFF"),
            New FileFormat.EstDrawListSelectxStructure("DanmenKUI"),
            New FileFormat.EstDrawListSelectxStructure("DanmenFCC"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCCC"),
            New FileFormat.EstDrawListSelectxStructure("DanmenPPP"),
            New FileFormat.EstDrawListSelectxStructure("DanmenFGG"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCFG"),
            New FileFormat.EstDrawListSelectxStructure("DanmenGGG"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCGG"),
            New FileFormat.EstDrawListSelectxStructure("DanmenFBB"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCFB"),
            New FileFormat.EstDrawListSelectxStructure("DanmenBBB"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCBB"),
            New FileFormat.EstDrawListSelectxStructure("DanmenBRC"),
            New FileFormat.EstDrawListSelectxStructure("DanmenWWW"),
            New FileFormat.EstDrawListSelectxStructure("DanmenBWW"),
            New FileFormat.EstDrawListSelectxStructure("DanmenCJJ"),
            New FileFormat.EstDrawListSelectxStructure("DanmenGJJ"),
            New FileFormat.EstDrawListSelectxStructure("MojiCCC"),
            New FileFormat.EstDrawListSelectxStructure("MojiPPP"),
            New FileFormat.EstDrawListSelectxStructure("MojiGGG"),
            New FileFormat.EstDrawListSelectxStructure("MojiCGG"),
            New FileFormat.EstDrawListSelectxStructure("MojiBBB"),
            New FileFormat.EstDrawListSelectxStructure("MojiCBB"),
            New FileFormat.EstDrawListSelectxStructure("MojiBRC"),
            New FileFormat.EstDrawListSelectxStructure("MojiWWW"),
            New FileFormat.EstDrawListSelectxStructure("MojiBWW"),
            New FileFormat.EstDrawListSelectxStructure("MojiSSS"),
            New FileFormat.EstDrawListSelectxStructure("MojiKUI"),
            New FileFormat.EstDrawListSelectxStructure("MojiKUS"),
            New FileFormat.EstDrawListSelectxStructure("MojiCJJ"),
            New FileFormat.EstDrawListSelectxStructure("MojiGJJ")
        }
        ' The array literal is evaluated on each call, so every caller gets a new array. Replacing
        ' elements in one result does not change what later calls return.
        Return listItems
    End Function

End Module
End Namespace
