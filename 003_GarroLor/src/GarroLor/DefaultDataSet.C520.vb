' Adds a private routine to the partial DefaultDataSet module.
Namespace GarroLor
Partial Public Module DefaultDataSet
#Region "Private Functions"
    ''' <summary>
    ''' The body is empty, so the passed array stays unchanged.
    ''' </summary>
    Private Sub FillC520(ByRef l As FileFormat.CG400490520xStructure())

    End Sub
#End Region
End Module
End Namespace
