' Adds a private FillG520 procedure with an empty body to the DefaultDataSet module.
Imports System.Reflection
Imports SbimComLib

Namespace GarroLor


'リストから新規データセットを作るやつ


Partial Public Module DefaultDataSet
    Private Sub FillG520(ByRef l As FileFormat.CG400490520xStructure())

    End Sub
End Module

End Namespace
