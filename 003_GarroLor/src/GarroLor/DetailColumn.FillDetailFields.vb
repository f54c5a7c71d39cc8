' Copies overrides from one of two settings groups, chosen by c, into four ByRef values, keeping
' each caller value when its setting is blank or not positive.
Option Strict Off
Option Explicit On
Imports SCLib4


Namespace GarroLor
Partial Public Class DetailColumn

    Private Shared Sub FillDetailFields(
                         ByVal c As String, ByRef d As String, ByRef e As String,
                         ByRef f As Double, ByRef g As String)
        ' Any other value, including an empty string, selects the TSiguHoop group.
        If c = "B" Then
            ' Spaces are removed before testing, so a setting made only of spaces keeps the
            ' caller's d.
            If RemoveSpaces(FileFormat.ColumnCoreSettings.BSiguHoop.KEI) <> "" Then d = RemoveSpaces(FileFormat.ColumnCoreSettings.BSiguHoop.KEI)
            If FileFormat.ColumnCoreSettings.BSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.BSiguHoop.YNUM > 0 Then
                ' Counts are padded to two digits and joined: XNUM 3 and YNUM 12 give "0312".
                e = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") _
                & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
            End If
            If FileFormat.ColumnCoreSettings.BSiguHoop.PIT > 0 Then f = FileFormat.ColumnCoreSettings.BSiguHoop.PIT
            If FileFormat.ColumnCoreSettings.BSiguHoop.Mate <> "" Then g = FileFormat.ColumnCoreSettings.BSiguHoop.Mate
        Else
            If RemoveSpaces(FileFormat.ColumnCoreSettings.TSiguHoop.KEI) <> "" Then d = RemoveSpaces(FileFormat.ColumnCoreSettings.TSiguHoop.KEI)
            ' Both counts must be positive, otherwise e keeps its incoming value.
            If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                e = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") _
                & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
            End If
            ' Zero or negative pitch leaves f as passed in.
            If FileFormat.ColumnCoreSettings.TSiguHoop.PIT > 0 Then f = FileFormat.ColumnCoreSettings.TSiguHoop.PIT
            If FileFormat.ColumnCoreSettings.TSiguHoop.Mate <> "" Then g = FileFormat.ColumnCoreSettings.TSiguHoop.Mate
        End If
    End Sub

End Class
End Namespace
