Namespace GarroLor
''' <summary>
''' The layer tests that SircadTool hands to List.Find and FindAll, one method per layer, kept on
''' one shared instance so AddressOf can name them. The *ListType* tests pick a member's rows by
''' Attribute, its member code (CCC columns, GGG girders, BBB beams, WWW walls, KUI piles, BRA
''' braces). IsId/IsLayer tests pick a row by its layer ID; a trailing letter also asks for that
''' DataType, as rows of one ID differ by type.
''' </summary>
Public Class PredicateCache
    ''' <summary>
    ''' Created once, the first time the type is used, and never replaced. PredicateCache declares
    ''' no other fields, so each test reads only its argument and the single instance gives the same
    ''' answer wherever it is used.
    ''' </summary>
    Public Shared ReadOnly Instance As New PredicateCache

    ''' <summary>
    ''' Compares the whole Attribute value with the code. VB string equality treats a Nothing
    ''' Attribute as an empty string, so such a row gives False. A Nothing row instead throws
    ''' NullReferenceException inside Find or FindAll.
    ''' </summary>
    Public Function IsGirderListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "GGG"
    End Function

    Public Function IsBeamListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "BBB"
    End Function

    Public Function IsBraceListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "BRA"
    End Function

    Public Function IsColumnListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "CCC"
    End Function

    Public Function IsPileListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "KUI"
    End Function

    ''' <summary>
    ''' Like the other ListType tests, this one looks only at Attribute, so rows of every layer ID
    ''' with this member code pass. FindAll with it returns them in list order.
    ''' </summary>
    Public Function IsWallListType(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.Attribute = "WWW"
    End Function

    ''' <summary>
    ''' Tests ID alone, so rows of this ID with any DataType pass. Find returns the first such row
    ''' and FindAll returns all of them.
    ''' </summary>
    Public Function IsId2301(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2301
    End Function

    Public Function IsId2401(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2401
    End Function

    Public Function IsId2501(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2501
    End Function

    Public Function IsId2502(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2502
    End Function

    Public Function IsId3301(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 3301
    End Function

    Public Function IsId3501(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 3501
    End Function

    Public Function IsId3502(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 3502
    End Function

    Public Function IsId3504(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 3504
    End Function

    Public Function IsId6401(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6401
    End Function

    Public Function IsId6402(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6402
    End Function

    Public Function IsId6403(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6403
    End Function

    Public Function IsId6404(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6404
    End Function

    Public Function IsId6405(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6405
    End Function

    Public Function IsId6406(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6406
    End Function

    Public Function IsId6407(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6407
    End Function

    Public Function IsId6408(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6408
    End Function

    ''' <summary>
    ''' IsId6501 and IsId6503 accept any DataType, while ID 6502 between them is tested only through
    ''' the two type-specific methods below.
    ''' </summary>
    Public Function IsId6501(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6501
    End Function

    ''' <summary>
    ''' AndAlso reads DataType only after the ID has matched. Together with IsId6502B this splits ID
    ''' 6502 rows by type: DataType "A" passes only here, "B" passes only there, and any other
    ''' DataType passes neither.
    ''' </summary>
    Public Function IsId6502A(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6502 AndAlso n.DataType = "A"
    End Function

    Public Function IsId6502B(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6502 AndAlso n.DataType = "B"
    End Function

    Public Function IsId6503(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6503
    End Function

    Public Function IsId6601(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6601
    End Function

    Public Function IsId6602(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6602
    End Function

    Public Function IsId6603(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6603
    End Function

    Public Function IsId6701(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6701
    End Function

    ''' <summary>
    ''' The IsLayer tests use the same ID comparison as the IsId tests. Only the name differs, and
    ''' the result would be the same under either prefix.
    ''' </summary>
    Public Function IsLayer2101(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2101
    End Function

    Public Function IsLayer2201(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 2201
    End Function

    ''' <summary>
    ''' Only DataType "B" of ID 6301 passes. The class offers no test for other types of this ID,
    ''' nor for ID 6301 regardless of type.
    ''' </summary>
    Public Function IsLayer6301B(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6301 AndAlso n.DataType = "B"
    End Function

    Public Function IsLayer6302B(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6302 AndAlso n.DataType = "B"
    End Function

    Public Function IsLayer6303B(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6303 AndAlso n.DataType = "B"
    End Function

    ''' <summary>
    ''' IsLayer6304C and IsLayer6304D share ID 6304 and differ only in the DataType letter, so a row
    ''' can satisfy at most one of them.
    ''' </summary>
    Public Function IsLayer6304C(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6304 AndAlso n.DataType = "C"
    End Function

    Public Function IsLayer6304D(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6304 AndAlso n.DataType = "D"
    End Function

    ''' <summary>
    ''' From here on the IsLayer tests again ignore DataType, unlike the four tests just above.
    ''' </summary>
    Public Function IsLayer6305(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6305
    End Function

    Public Function IsLayer6306(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6306
    End Function

    Public Function IsLayer6310(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6310
    End Function

    ''' <summary>
    ''' IsLayer6401 to IsLayer6408 test exactly the same conditions as IsId6401 to IsId6408, so both
    ''' methods of each pair return the same result for any row.
    ''' </summary>
    Public Function IsLayer6401(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6401
    End Function

    Public Function IsLayer6402(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6402
    End Function

    Public Function IsLayer6403(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6403
    End Function

    Public Function IsLayer6404(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6404
    End Function

    Public Function IsLayer6405(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6405
    End Function

    Public Function IsLayer6406(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6406
    End Function

    Public Function IsLayer6407(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6407
    End Function

    Public Function IsLayer6408(ByVal n As SircadTool.OutputLayerCAD) As Boolean
        Return n.ID = 6408
    End Function
End Class
End Namespace
