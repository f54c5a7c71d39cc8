Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailColumn

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' 鉄筋径と公称径から材質文字列を取得する
    ''' </summary>
    ''' <param name="barDiameter">鉄筋径</param>
    ''' <param name="nominalDiameter">公称径</param>
    ''' <returns>材質文字列（該当なしは空文字）</returns>
    ''' ---------------------------------------------------------------------------
    Private Shared Function FindMate(ByVal barDiameter As String, ByVal nominalDiameter As String) As String
        Dim buf As String = ""
        Dim i As Integer

        For i = 1 To JobData.HighBar.Count - 1
            ' Nominal diameters match within 0.00001 to absorb floating-point error. And does not
            ' short-circuit, so CDbl(nominalDiameter) runs for every row and throws on non-numeric nominalDiameter.
            If JobData.HighBar(i).BarDiameter = barDiameter And Math.Abs(JobData.HighBar(i).NominalDiameter - CDbl(nominalDiameter)) < 0.00001 Then
                buf = JobData.HighBar(i).Mate
                ' The first matching row wins, and later duplicates are ignored.
                Exit For
            End If
        Next
        FindMate = buf

    End Function

End Class
End Namespace
