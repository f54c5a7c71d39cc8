Namespace GarroLor
Partial Public Class JobData

    ''' <summary>
    ''' Builds a label such as "Fc24" or "Fc21(軽量1)" for member category Buzai on storey Sou. Buzai
    ''' 1 to 19 pick Grade01 to Grade19, and 20 picks VOID. Any other Buzai reads no layer and gives
    ''' "Fc0".
    ''' </summary>
    Public Shared Function GetMateFC(Sou As Integer, Buzai As Integer) As String
        ' These defaults survive only when no layer is present or Buzai matches no Case, and they
        ' yield "Fc0" with no suffix.
        Dim ret As String = "", Fc As Double = 0, FcShu As String = ""
        'コンクリート強度
        If IsNothing(TblMateFc) Then
            ' If the read leaves TblMateFc Nothing, the next call opens the job file again.
            Dim db As New Database(BasicTool.JobFile, "")
            ' TblMateFc is shared, so the job file is opened only on a call that finds it Nothing,
            ' and later calls reuse the loaded table while it stays set.
            db.ReadMateFc(TblMateFc)
        End If
        ' The job-file table is the first and weakest of four layers. MateFcStd, then
        ' MateFcZsBase, then the entry for storey Sou each overwrite what came before. For
        ' example, if this table gives Grade03 Fc 24 and MateFcStd gives Grade03 Fc 27 with "L1",
        ' Buzai 3 yields "Fc27(軽量1)".
        If TblMateFc IsNot Nothing Then
            ' A Buzai of 0, a negative value or anything above 20 matches no Case, so this layer
            ' leaves Fc and FcShu as they were.
            Select Case Buzai
                ' Each Case takes the strength and the type code from the same grade entry, so the
                ' final pair always comes from a single entry of a single layer.
                Case 1 : Fc = TblMateFc.Grade01.Fc : FcShu = TblMateFc.Grade01.FcShu
                Case 2 : Fc = TblMateFc.Grade02.Fc : FcShu = TblMateFc.Grade02.FcShu
                Case 3 : Fc = TblMateFc.Grade03.Fc : FcShu = TblMateFc.Grade03.FcShu
                Case 4 : Fc = TblMateFc.Grade04.Fc : FcShu = TblMateFc.Grade04.FcShu
                Case 5 : Fc = TblMateFc.Grade05.Fc : FcShu = TblMateFc.Grade05.FcShu
                Case 6 : Fc = TblMateFc.Grade06.Fc : FcShu = TblMateFc.Grade06.FcShu
                Case 7 : Fc = TblMateFc.Grade07.Fc : FcShu = TblMateFc.Grade07.FcShu
                Case 8 : Fc = TblMateFc.Grade08.Fc : FcShu = TblMateFc.Grade08.FcShu
                Case 9 : Fc = TblMateFc.Grade09.Fc : FcShu = TblMateFc.Grade09.FcShu
                Case 10 : Fc = TblMateFc.Grade10.Fc : FcShu = TblMateFc.Grade10.FcShu
                Case 11 : Fc = TblMateFc.Grade11.Fc : FcShu = TblMateFc.Grade11.FcShu
                Case 12 : Fc = TblMateFc.Grade12.Fc : FcShu = TblMateFc.Grade12.FcShu
                Case 13 : Fc = TblMateFc.Grade13.Fc : FcShu = TblMateFc.Grade13.FcShu
                Case 14 : Fc = TblMateFc.Grade14.Fc : FcShu = TblMateFc.Grade14.FcShu
                Case 15 : Fc = TblMateFc.Grade15.Fc : FcShu = TblMateFc.Grade15.FcShu
                Case 16 : Fc = TblMateFc.Grade16.Fc : FcShu = TblMateFc.Grade16.FcShu
                Case 17 : Fc = TblMateFc.Grade17.Fc : FcShu = TblMateFc.Grade17.FcShu
                Case 18 : Fc = TblMateFc.Grade18.Fc : FcShu = TblMateFc.Grade18.FcShu
                Case 19 : Fc = TblMateFc.Grade19.Fc : FcShu = TblMateFc.Grade19.FcShu
                ' Buzai 20 is the only value that reads the VOID entry instead of a numbered
                ' grade.
                Case 20 : Fc = TblMateFc.VOID.Fc : FcShu = TblMateFc.VOID.FcShu
            End Select
        End If
        ' Each present layer replaces both Fc and FcShu, even when its Fc is 0 or its FcShu is
        ' empty, so the last present layer wins. Reordering these blocks changes which setting
        ' takes priority.
        If MateFcStd IsNot Nothing Then
            ' MateFcStd overrides the job-file table whenever it is not Nothing, even where its
            ' chosen grade holds Fc 0. Such a grade turns an earlier "Fc24" into "Fc0".
            Select Case Buzai
                Case 1 : Fc = MateFcStd.Grade01.Fc : FcShu = MateFcStd.Grade01.FcShu
                Case 2 : Fc = MateFcStd.Grade02.Fc : FcShu = MateFcStd.Grade02.FcShu
                Case 3 : Fc = MateFcStd.Grade03.Fc : FcShu = MateFcStd.Grade03.FcShu
                Case 4 : Fc = MateFcStd.Grade04.Fc : FcShu = MateFcStd.Grade04.FcShu
                Case 5 : Fc = MateFcStd.Grade05.Fc : FcShu = MateFcStd.Grade05.FcShu
                Case 6 : Fc = MateFcStd.Grade06.Fc : FcShu = MateFcStd.Grade06.FcShu
                Case 7 : Fc = MateFcStd.Grade07.Fc : FcShu = MateFcStd.Grade07.FcShu
                Case 8 : Fc = MateFcStd.Grade08.Fc : FcShu = MateFcStd.Grade08.FcShu
                Case 9 : Fc = MateFcStd.Grade09.Fc : FcShu = MateFcStd.Grade09.FcShu
                Case 10 : Fc = MateFcStd.Grade10.Fc : FcShu = MateFcStd.Grade10.FcShu
                Case 11 : Fc = MateFcStd.Grade11.Fc : FcShu = MateFcStd.Grade11.FcShu
                Case 12 : Fc = MateFcStd.Grade12.Fc : FcShu = MateFcStd.Grade12.FcShu
                Case 13 : Fc = MateFcStd.Grade13.Fc : FcShu = MateFcStd.Grade13.FcShu
                Case 14 : Fc = MateFcStd.Grade14.Fc : FcShu = MateFcStd.Grade14.FcShu
                Case 15 : Fc = MateFcStd.Grade15.Fc : FcShu = MateFcStd.Grade15.FcShu
                Case 16 : Fc = MateFcStd.Grade16.Fc : FcShu = MateFcStd.Grade16.FcShu
                Case 17 : Fc = MateFcStd.Grade17.Fc : FcShu = MateFcStd.Grade17.FcShu
                Case 18 : Fc = MateFcStd.Grade18.Fc : FcShu = MateFcStd.Grade18.FcShu
                Case 19 : Fc = MateFcStd.Grade19.Fc : FcShu = MateFcStd.Grade19.FcShu
                Case 20 : Fc = MateFcStd.VOID.Fc : FcShu = MateFcStd.VOID.FcShu
            End Select
        End If
        ' MateFcZsBase does not depend on Sou, so it applies the same value on every storey. It is
        ' still outranked by any storey entry that follows.
        If MateFcZsBase IsNot Nothing Then
            Select Case Buzai
                Case 1 : Fc = MateFcZsBase.Grade01.Fc : FcShu = MateFcZsBase.Grade01.FcShu
                Case 2 : Fc = MateFcZsBase.Grade02.Fc : FcShu = MateFcZsBase.Grade02.FcShu
                Case 3 : Fc = MateFcZsBase.Grade03.Fc : FcShu = MateFcZsBase.Grade03.FcShu
                Case 4 : Fc = MateFcZsBase.Grade04.Fc : FcShu = MateFcZsBase.Grade04.FcShu
                Case 5 : Fc = MateFcZsBase.Grade05.Fc : FcShu = MateFcZsBase.Grade05.FcShu
                Case 6 : Fc = MateFcZsBase.Grade06.Fc : FcShu = MateFcZsBase.Grade06.FcShu
                Case 7 : Fc = MateFcZsBase.Grade07.Fc : FcShu = MateFcZsBase.Grade07.FcShu
                Case 8 : Fc = MateFcZsBase.Grade08.Fc : FcShu = MateFcZsBase.Grade08.FcShu
                Case 9 : Fc = MateFcZsBase.Grade09.Fc : FcShu = MateFcZsBase.Grade09.FcShu
                Case 10 : Fc = MateFcZsBase.Grade10.Fc : FcShu = MateFcZsBase.Grade10.FcShu
                Case 11 : Fc = MateFcZsBase.Grade11.Fc : FcShu = MateFcZsBase.Grade11.FcShu
                Case 12 : Fc = MateFcZsBase.Grade12.Fc : FcShu = MateFcZsBase.Grade12.FcShu
                Case 13 : Fc = MateFcZsBase.Grade13.Fc : FcShu = MateFcZsBase.Grade13.FcShu
                Case 14 : Fc = MateFcZsBase.Grade14.Fc : FcShu = MateFcZsBase.Grade14.FcShu
                Case 15 : Fc = MateFcZsBase.Grade15.Fc : FcShu = MateFcZsBase.Grade15.FcShu
                Case 16 : Fc = MateFcZsBase.Grade16.Fc : FcShu = MateFcZsBase.Grade16.FcShu
                Case 17 : Fc = MateFcZsBase.Grade17.Fc : FcShu = MateFcZsBase.Grade17.FcShu
                Case 18 : Fc = MateFcZsBase.Grade18.Fc : FcShu = MateFcZsBase.Grade18.FcShu
                Case 19 : Fc = MateFcZsBase.Grade19.Fc : FcShu = MateFcZsBase.Grade19.FcShu
                Case 20 : Fc = MateFcZsBase.VOID.Fc : FcShu = MateFcZsBase.VOID.FcShu
            End Select
        End If
        ' The storey layer is skipped when the array is Nothing, Sou is past its upper bound, or
        ' that storey has no entry. The earlier value then stands.
        If MateFcZs IsNot Nothing AndAlso Sou <= UBound(MateFcZs) Then
            ' Only the upper bound of MateFcZs is tested before indexing, so Sou is expected to be
            ' 0 or more here.
            If MateFcZs(Sou) IsNot Nothing Then
                ' The storey entry is the last and strongest layer. With Sou 2 and Buzai 5, an
                ' entry holding Fc 30 and an empty code turns an earlier "Fc27(軽量1)" into "Fc30",
                ' because the empty code also replaces "L1".
                Select Case Buzai
                    Case 1 : Fc = MateFcZs(Sou).Grade01.Fc : FcShu = MateFcZs(Sou).Grade01.FcShu
                    Case 2 : Fc = MateFcZs(Sou).Grade02.Fc : FcShu = MateFcZs(Sou).Grade02.FcShu
                    Case 3 : Fc = MateFcZs(Sou).Grade03.Fc : FcShu = MateFcZs(Sou).Grade03.FcShu
                    Case 4 : Fc = MateFcZs(Sou).Grade04.Fc : FcShu = MateFcZs(Sou).Grade04.FcShu
                    Case 5 : Fc = MateFcZs(Sou).Grade05.Fc : FcShu = MateFcZs(Sou).Grade05.FcShu
                    Case 6 : Fc = MateFcZs(Sou).Grade06.Fc : FcShu = MateFcZs(Sou).Grade06.FcShu
                    Case 7 : Fc = MateFcZs(Sou).Grade07.Fc : FcShu = MateFcZs(Sou).Grade07.FcShu
                    Case 8 : Fc = MateFcZs(Sou).Grade08.Fc : FcShu = MateFcZs(Sou).Grade08.FcShu
                    Case 9 : Fc = MateFcZs(Sou).Grade09.Fc : FcShu = MateFcZs(Sou).Grade09.FcShu
                    Case 10 : Fc = MateFcZs(Sou).Grade10.Fc : FcShu = MateFcZs(Sou).Grade10.FcShu
                    Case 11 : Fc = MateFcZs(Sou).Grade11.Fc : FcShu = MateFcZs(Sou).Grade11.FcShu
                    Case 12 : Fc = MateFcZs(Sou).Grade12.Fc : FcShu = MateFcZs(Sou).Grade12.FcShu
                    Case 13 : Fc = MateFcZs(Sou).Grade13.Fc : FcShu = MateFcZs(Sou).Grade13.FcShu
                    Case 14 : Fc = MateFcZs(Sou).Grade14.Fc : FcShu = MateFcZs(Sou).Grade14.FcShu
                    Case 15 : Fc = MateFcZs(Sou).Grade15.Fc : FcShu = MateFcZs(Sou).Grade15.FcShu
                    Case 16 : Fc = MateFcZs(Sou).Grade16.Fc : FcShu = MateFcZs(Sou).Grade16.FcShu
                    Case 17 : Fc = MateFcZs(Sou).Grade17.Fc : FcShu = MateFcZs(Sou).Grade17.FcShu
                    Case 18 : Fc = MateFcZs(Sou).Grade18.Fc : FcShu = MateFcZs(Sou).Grade18.FcShu
                    Case 19 : Fc = MateFcZs(Sou).Grade19.Fc : FcShu = MateFcZs(Sou).Grade19.FcShu
                    ' Buzai 20 on a storey entry reads that storey's VOID, which overrides the
                    ' VOID values of all three earlier layers.
                    Case 20 : Fc = MateFcZs(Sou).VOID.Fc : FcShu = MateFcZs(Sou).VOID.FcShu
                End Select
            End If
        End If
        ' Fc.ToString follows the current culture, so 22.5 gives "Fc22.5" or "Fc22,5" depending on
        ' the system's decimal separator.
        ret = "Fc" & Fc.ToString
        ' Only these five type codes add a suffix. An empty or other code leaves the plain "Fc"
        ' label.
        Select Case FcShu
            ' With Fc 21 and code "L1", the label becomes "Fc21" plus this suffix, which is
            ' "Fc21(軽量1)".
            Case "L1" : ret = ret & "(軽量1)"
            Case "L2" : ret = ret & "(軽量2)"
            ' The special codes S1 to S3 are appended the same way as the lightweight ones. For
            ' example, Fc 36 with "S2" gives "Fc36(特殊2)".
            Case "S1" : ret = ret & "(特殊1)"
            Case "S2" : ret = ret & "(特殊2)"
            Case "S3" : ret = ret & "(特殊3)"
        End Select
        ' The result is never empty, because it always starts with "Fc" followed by the number.
        ' The least it can be is "Fc0".
        Return ret
    End Function

End Class

End Namespace
