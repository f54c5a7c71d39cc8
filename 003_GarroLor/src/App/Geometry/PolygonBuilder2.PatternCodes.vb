' Derives stiffener width codes for three slots and the sign marks for upper and lower chord
' widths, reading the shared FileFormat settings instead of taking them as arguments.
' BuildPatternCodes walks slots 0 to 2. It picks the top or bottom pattern string for each slot
' and skips slots whose joint or anchor conditions fail. It then maps each pattern letter to a
' numeric code. GetSignMarks copies the width values and flags for the chosen chord and turns each
' flag's sign into a "+" or "-" mark, depending on the pattern and the cross-section shape. Those
' settings must be loaded before either method is called.
Imports SCL = SCLib4.SCLib4
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonBuilder2

#Region "Beam"

    ''' <summary>
    ''' 補剛材配置優先順位取得
    ''' </summary>
    ''' <param name="BH"></param>
    ''' <returns>補剛材配置優先順位[0]:垂直,[1]:水平,[2]:斜め</returns>
    ''' <remarks>islsプロジェクト、apr_001_010_CBeamのGSHPOS_SET関数をベースに作成</remarks>
    Friend Shared Function BuildPatternCodes(ByVal BH As Integer) As Integer()

        ' Slots 0, 1 and 2 start at 0, and a skipped slot or an unrecognised pattern leaves its 0
        ' in the returned array.
        Dim iType(2) As Integer

        ' Running total of the codes assigned so far, read only by the comparison with BH.
        Dim iCnt As Integer = 0
        Dim j As Integer = 0
        While (j <= 2)

            Dim strPos As String = ""
            Dim maxWidth As Integer = 0
            Select Case (j)
                Case 0
                    strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
                Case 1
                    strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
                    ' Slot 1 is filled only when the joint flag is nonzero and the joint position
                    ' exceeds ANKSB; otherwise the jump leaves slot 1 at 0 and iCnt unchanged.
                    If (FileFormat.ColumnCoreHatch.Joint.Flag = 0) Then
                        GoTo label
                    End If
                    If (FileFormat.ColumnCoreHatch.Joint.Pos <= FileFormat.BasePlateSettings.ANKSB) Then
                        GoTo label
                    End If
                Case 2
                    strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
                    ' Slot 2 is skipped only when ANKSB is exactly zero.
                    If (FileFormat.BasePlateSettings.ANKSB = 0R) Then
                        GoTo label
                    End If
            End Select

            If j = 1 And iCnt + maxWidth > BH Then
                strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
            End If

            ' 最大補剛材幅取得
            Select Case strPos
                Case "H"    ' 羽付き区間
                    maxWidth = 3
                Case "B"    ' BOX出来
                    maxWidth = 4
                Case "P"    ' ペラ付き
                    maxWidth = 2
                Case "T", "L"   ' T付き,L付き
                    maxWidth = 5
                Case "LX", "LY"
                    maxWidth = 4
                Case "C"     ' CT型スチフナー
                    maxWidth = 7
            End Select

            ' Example: with TPat "T", BPat "P" and a set joint flag whose Pos exceeds a nonzero
            ' ANKSB, the result is {5, 2, 2}; with the joint flag at 0 it becomes {5, 0, 2}.
            ' Spaces are stripped first, so " T " still matches.
            iType(j) = maxWidth
            iCnt += maxWidth

' Skipped and filled slots both land here, so j always advances and the loop ends after slot 2.
label:
            j += 1
        End While

        Return iType
    End Function

    ''' <summary>
    ''' 補剛材TYPE別内幅、外幅符号及び幅更新値取得
    ''' </summary>
    ''' <param name="Type">０…上弦材、１…下弦材</param>
    ''' <param name="WX"></param>
    ''' <param name="FX"></param>
    ''' <param name="FXValue"></param>
    ''' <param name="WY"></param>
    ''' <param name="FY"></param>
    ''' <param name="FYValue"></param>
    ''' <remarks> islsプロジェクト、apr_001_010_CBeamのGSHKBU_SET関数、GSHKBD_SET関数を
    ''' 統合して作成</remarks>
    Private Shared Sub GetSignMarks(ByVal Type As Integer, ByRef WX As Double, ByRef FX As String, ByRef FXValue As Double,
                                    ByRef WY As Double, ByRef FY As String, ByRef FYValue As Double)

        ' 内幅、外幅符号初期化
        FX = "C"
        ' "C" is the default mark, and it survives for H, B, P, C and any unrecognised pattern.
        FY = "C"

        Dim strPos As String
        Dim XShape As String
        ' Any Type other than 0, not only 1, takes the lower chord branch.
        If (Type = 0) Then

            ' 上弦材
            WX = FileFormat.ColumnCoreSettings.TKbr.WX ' 内幅
            FXValue = FileFormat.ColumnCoreSettings.TKbr.FX ' 外幅フラグ（＋または－）
            WY = FileFormat.ColumnCoreSettings.TKbr.WY ' 更新値
            FYValue = FileFormat.ColumnCoreSettings.TKbr.FY '更新値フラグ
            strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
            XShape = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI)

        Else

            ' 下弦材
            WX = FileFormat.ColumnCoreSettings.BKbr.WX ' 内幅
            FXValue = FileFormat.ColumnCoreSettings.BKbr.FX ' 外幅フラグ（＋または－）
            WY = FileFormat.ColumnCoreSettings.BKbr.WY ' 更新値
            FYValue = FileFormat.ColumnCoreSettings.BKbr.FY '更新値フラグ
            strPos = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
            XShape = SCL.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI)

        End If

        ' The pattern decides which of the two marks is replaced, while the flag values themselves
        ' are always returned unchanged.
        Select Case strPos
            Case "H"    ' 羽付き区間
                Exit Sub

            Case "B"    ' BOX
                Exit Sub

            Case "P"    ' ペラ付き
                Exit Sub

            Case "T"    ' T付き
                ' For T, an H-family cross-section shape sets only the FY mark; any other shape
                ' sets only FX, so the untouched mark stays "C".
                If (XShape = "H" OrElse XShape = "BH" OrElse XShape = "HY" OrElse XShape = "SH") Then

                    ' H型材を含む
                    If (FYValue < 0) Then
                        FY = "-"
                    Else
                        FY = "+"
                    End If
                Else
                    If (FXValue < 0) Then
                        FX = "-"
                    Else
                        FX = "+"
                    End If
                End If

            Case "L"    ' L付き
                ' A flag of exactly zero is non-negative and yields "+"; L, LX and LY all set both
                ' marks by the same sign rule.
                If (FXValue < 0) Then
                    FX = "-"
                Else
                    FX = "+"
                End If
                If (FYValue < 0) Then
                    FY = "-"
                Else
                    FY = "+"
                End If

            Case "LX"    ' LX付き
                If (FXValue < 0) Then
                    FX = "-"
                Else
                    FX = "+"
                End If
                If (FYValue < 0) Then
                    FY = "-"
                Else
                    FY = "+"
                End If

            Case "LY"    ' LY付き
                If (FXValue < 0) Then
                    FX = "-"
                Else
                    FX = "+"
                End If
                If (FYValue < 0) Then
                    FY = "-"
                Else
                    FY = "+"
                End If

            ' The CT type sets neither mark, so both remain "C" while the width values are still
            ' returned.
            Case "C"     ' CT型スチフナー
        End Select

    End Sub

#End Region

End Class
End Namespace
