' Assembles, for each of several element groups, a fixed-length list of CAD output layers picked
' from one input list by PredicateCache tests. Most routines first narrow the input with a
' list-type predicate, then pull one leading layer from the full input and the rest from the
' narrowed subset. Entries are placed in a set order, so a layer's position in the result comes
' from the order written here rather than from the input. Each routine replaces the caller's list
' through the ByRef parameter instead of adding to it.
Namespace GarroLor
Partial Public Class SircadTool

#Region "Functions"

    ''' <summary>
    ''' Always yields nine entries. A layer with no match still takes its slot as the default value
    ''' returned by List.Find, so the count and positions stay fixed.
    ''' </summary>
    Private Shared Sub GatherCccLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        ' Only the later slots search this subset; the first slot searches the full input, so the
        ' 2101 layer is found even if IsColumnListType rejects it.
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsColumnListType)
        ' Find returns the first match, so if several layers pass a predicate, later ones are
        ' ignored.
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsLayer2101),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6301B),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6305),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6302B),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6310),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6303B),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6304C),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6304D),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6306)
        }
    End Sub

    ''' <summary>
    ''' Same pattern with IsGirderListType and nine slots. Note the order: 6408 sits second, between
    ''' 6401 and 6402, not last.
    ''' </summary>
    Private Shared Sub GatherGggLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsGirderListType)
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsLayer2201),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6401),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6408),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6402),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6403),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6404),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6405),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6406),
            lstBC.Find(AddressOf PredicateCache.Instance.IsLayer6407)
        }
    End Sub

    ''' <summary>
    ''' Mirrors the girder routine, with the same numbered order (6401, 6408, 6402…6407), but uses
    ''' the IsId predicates and the IsBeamListType subset. The two routines therefore share numbers
    ''' but may match different layers.
    ''' </summary>
    Private Shared Sub GatherBbbLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsBeamListType)
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId2301),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6401),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6408),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6402),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6403),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6404),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6405),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6406),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6407)
        }
    End Sub

    ''' <summary>
    ''' Five slots. The first comes from the full input; 6501, 6503, 6502A and 6502B come from the
    ''' IsWallListType subset, in that order.
    ''' </summary>
    Private Shared Sub GatherWwwLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsWallListType)
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId2401),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6501),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6503),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6502A),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6502B)
        }
    End Sub

    ''' <summary>
    ''' Unlike the others, this routine has no leading slot taken from the full input. All three
    ''' entries come from the IsPileListType subset.
    ''' </summary>
    Private Shared Sub GatherKuiLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsPileListType)
        _layerOUT = New List(Of OutputLayerCAD) From {
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6601),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6602),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6603)
        }
    End Sub

    ''' <summary>
    ''' Two slots. 3301 comes from the full input, and 6701 comes from the IsBraceListType subset.
    ''' </summary>
    Private Shared Sub GatherBraLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        Dim lstBC = _xlayer.FindAll(AddressOf PredicateCache.Instance.IsBraceListType)
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId3301),
            lstBC.Find(AddressOf PredicateCache.Instance.IsId6701)
        }
    End Sub

    ''' <summary>
    ''' There is no list-type filtering here. All three slots search the full input, and 3503 is not
    ''' among them.
    ''' </summary>
    Private Shared Sub GatherJointLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId3501),
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId3502),
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId3504)
        }
    End Sub

    ''' <summary>
    ''' Two slots, both searched in the full input without a list-type filter.
    ''' </summary>
    Private Shared Sub GatherSlbLayers(ByVal _xlayer As List(Of OutputLayerCAD), ByRef _layerOUT As List(Of OutputLayerCAD))
        _layerOUT = New List(Of OutputLayerCAD) From {
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId2501),
            _xlayer.Find(AddressOf PredicateCache.Instance.IsId2502)
        }
    End Sub

#End Region

End Class
End Namespace
