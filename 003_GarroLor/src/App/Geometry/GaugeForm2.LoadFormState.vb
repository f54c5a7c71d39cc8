' Prepares the gauge form for the current job file and shows a progress panel over the controls
' while it works. JobFilePath is copied into BasicTool, JobData.ReadAllJobData loads the job, and
' a Database opened on BasicTool.JobFile gets default Mate records when its tables come back
' empty. The axis, member and spacing controls are then filled from JobData and BasicTool, so
' those shared objects must already hold this job's data when the controls are built. The panel is
' hidden again as the last step.
Imports GarroLor

Namespace App.Geometry
Partial Class GaugeForm2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is set to True only inside the restore branch below; on any other path the
    ''' function returns the default Boolean value, False.
    ''' </summary>
    Private Function LoadFormState() As Boolean

        ' The panel spans the client width with a 5-pixel margin on each side: a 600-pixel client
        ' area gives Left 5 and Width 590. Vertically it runs from GroupBox1's top to Button4's
        ' bottom edge, so it covers the controls between them.
        GaugeBox.Left = 5
        GaugeBox.Width = Me.ClientSize.Width - GaugeBox.Left * 2
        GaugeBox.Top = GroupBox1.Top
        GaugeBox.Height = Button4.Top + Button4.Height - GaugeBox.Top
        ' The label is centred in the panel. "/" yields a Double that VB rounds when storing it in
        ' the Integer property: width 300 and label 101 give 99.5, stored as 100.
        GaugeLabel.Left = (GaugeBox.ClientSize.Width - GaugeLabel.Width) / 2
        GaugeLabel.Top = (GaugeBox.ClientSize.Height - GaugeLabel.Height) / 2
        ' BringToFront puts the panel above the sibling controls it overlaps, and Refresh repaints
        ' it at once so it is visible during the loading below.
        GaugeBox.BringToFront()
        GaugeBox.Visible = True
        Me.Refresh()

        ' Each member check box starts with the Tag string "None", the value the restore logic
        ' below tests through Tag.ToString before it checks a box.
        CheckBox1.Tag = "None"
        CheckBox2.Tag = "None"
        CheckBox3.Tag = "None"
        CheckBox4.Tag = "None"
        CheckBox5.Tag = "None"
        CheckBox6.Tag = "None"
        CheckBox7.Tag = "None"
        CheckBox8.Tag = "None"
        CheckBox9.Tag = "None"
        CheckBox10.Tag = "None"
        CheckBox11.Tag = "None"
        CheckBox12.Tag = "None"
        CheckBox13.Tag = "None"
        TextBox1.Text = JobFilePath
        ' Moving the caret to the end keeps the tail of a long path, the file name, in view.
        TextBox1.SelectionStart = TextBox1.Text.Length
        TextBox1.Refresh()
        ' JobName is the bare file name, e.g. "Plant.job" gives "Plant". JobFile holds the full
        ' path, which the Database below is opened on.
        BasicTool.JobName = System.IO.Path.GetFileNameWithoutExtension(JobFilePath)
        BasicTool.JobFile = JobFilePath
        ' Everything after this call reads JobData (axis counts, axis names, member arrays and
        ' build settings), so it must run before the controls are filled.
        Call JobData.ReadAllJobData("", "", 0, -1)

        Dim db As New Database(BasicTool.JobFile, "")
        ' The array is created with one element. After the read, an upper bound of 0 is treated as
        ' an empty table: defaults are built and written back, so the database holds records from
        ' then on.
        Dim MateFcAll(0) As FileFormat.MateFcCtrlxStructure
        db.ReadMateFcAll(MateFcAll)
        If UBound(MateFcAll) = 0 Then
            MateFcAll = DefaultDataSet.SetDefaultMateFc()
            db.WriteMateFcAll(MateFcAll)
        End If
        ' Same empty-table rule as the Fc records, applied to the Tk records.
        Dim MateTkAll(0) As FileFormat.MateTkCtrlxStructure
        db.ReadMateTkAll(MateTkAll)
        If UBound(MateTkAll) = 0 Then
            MateTkAll = DefaultDataSet.SetDefaultMateTk()
            db.WriteMateTkAll(MateTkAll)
        End If

        TextBox1.Text = JobFilePath

        ' OwnerDrawFixed makes the combo raise DrawItem to paint each item, with every item 18
        ' pixels high.
        With ComboBox1
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            ' There are Nspx + 1 entries, indexed from 1 into Xname. With Nspx = 3 the list is "X1
            ' (..)" to "X4 (..)", each with that axis name in brackets.
            For i As Integer = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            ' ComboBox1 and ComboBox2 form a range: the first starts on the first X axis and the
            ' second on the last, so the default range covers every X axis.
            .SelectedIndex = 0
        End With

        With ComboBox2
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        ' ComboBox3 and ComboBox4 give the same first-to-last default range over the Nspy + 1 Y
        ' axes.
        With ComboBox3
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox4
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        ' ComboBox5 and ComboBox6 give the same first-to-last default range over the Nspz + 1 Z
        ' axes.
        With ComboBox5
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox6
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        Dim myresult As Boolean = False

        ' A member array needs a Length of at least 2 to enable its box, so a one-element array
        ' counts as empty, like the UBound = 0 test above.
        CheckBox1.Enabled = JobData.CChai.Length >= 2
        ' CheckBox1 can also be enabled when some FFhai entry's Fugo matches an FFFSTA entry whose
        ' Type is below 10. Exit For only leaves the inner loop, and this code only sets the box
        ' to True, so later entries cannot turn it off.
        If JobData.FFhai.Length >= 2 Then
            For Each u_f In JobData.FFhai
                Dim fugo As String = u_f.Fugo
                For Each u_t In JobData.FFFSTA
                    If fugo = u_t.Fugo And u_t.Type < 10 Then CheckBox1.Enabled = True : Exit For
                Next
            Next
        End If
        CheckBox2.Enabled = JobData.FFhai.Length >= 2
        CheckBox4.Enabled = JobData.NNhai.Length >= 2
        CheckBox5.Enabled = JobData.FChai.Length >= 2
        CheckBox6.Enabled = JobData.CChai.Length >= 2
        CheckBox7.Enabled = JobData.PPhai.Length >= 2
        CheckBox8.Enabled = JobData.GGhai.Length >= 2
        CheckBox9.Enabled = JobData.KOBAhai.Length >= 2
        ' "Or" does not short-circuit, so both WWhai and XWhai are read even when the first test
        ' already succeeds.
        CheckBox10.Enabled = JobData.WWhai.Length >= 2 Or JobData.XWhai.Length >= 2
        ' CheckBox11 is enabled when any wall in WWhai has an Open array of Length 2 or more. Each
        ' pass overwrites Enabled, and Exit For stops at the first match so a later wall cannot
        ' clear it.
        If JobData.WWhai.Length >= 2 Then
            For Each wall In JobData.WWhai
                CheckBox11.Enabled = wall.Open.Length >= 2
                If CheckBox11.Enabled Then Exit For
            Next
        End If
        ' XWhai walls are searched only when no WWhai wall enabled CheckBox11, using the same
        ' first-match rule.
        If Not CheckBox11.Enabled And JobData.XWhai.Length >= 2 Then
            For Each xwall In JobData.XWhai
                CheckBox11.Enabled = xwall.Open.Length >= 2
                If CheckBox11.Enabled Then Exit For
            Next
        End If
        CheckBox12.Enabled = JobData.BRAThai.Length >= 2
        CheckBox13.Enabled = JobData.SLABhai.Length >= 2

        ' NumericUpDown.Value throws ArgumentOutOfRangeException when PinAki lies outside the
        ' control's Minimum to Maximum range.
        NumericUpDown3.Value = JobData.BuildSettings.Kutai.PinAki

        ' ComboBox7 to ComboBox12 repeat the X, Y and Z pairs with the same first-to-last
        ' defaults, as a second set of range selectors.
        With ComboBox7
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox8
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox9
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox10
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox11
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox12
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            For i As Integer = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        ' ComboBox13 to ComboBox16 offer the spacing values 4, 6, 8, 16 and 32. Index 1 selects
        ' "6" as the default, and it stays in place when a stored value is not one of the five.
        With ComboBox13
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            .Items.Add("4")
            .Items.Add("6")
            .Items.Add("8")
            .Items.Add("16")
            .Items.Add("32")
            .SelectedIndex = 1
        End With

        With ComboBox14
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            .Items.Add("4")
            .Items.Add("6")
            .Items.Add("8")
            .Items.Add("16")
            .Items.Add("32")
            .SelectedIndex = 1
        End With

        With ComboBox15
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            .Items.Add("4")
            .Items.Add("6")
            .Items.Add("8")
            .Items.Add("16")
            .Items.Add("32")
            .SelectedIndex = 1
        End With

        With ComboBox16
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()
            .Items.Add("4")
            .Items.Add("6")
            .Items.Add("8")
            .Items.Add("16")
            .Items.Add("32")
            .SelectedIndex = 1
        End With

        If myresult Then

            '絞込み範囲
            If BasicTool.AreaFlag = 0 Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If

            '柱脚部材タグオブジェクトの取得
            If CheckBox1.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(1) <> 1 Then
                CheckBox1.Checked = False
            Else
                CheckBox1.Checked = True
            End If

            '継手部材タグオブジェクトの取得
            If CheckBox2.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(2) <> 1 Then
                CheckBox2.Checked = False
            Else
                CheckBox2.Checked = True
            End If

            '補剛繋ぎタグオブジェクトの取得
            If CheckBox3.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(3) <> 1 Then
                CheckBox3.Checked = False
            Else
                CheckBox3.Checked = True
            End If

            '間柱タグオブジェクトの取得
            If CheckBox4.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(4) <> 1 Then
                CheckBox4.Checked = False
            Else
                CheckBox4.Checked = True
            End If

            CheckBox5.Checked = False
            CheckBox5.Visible = False

            '胴差タグオブジェクトの取得
            If CheckBox6.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(6) <> 1 Then
                CheckBox6.Checked = False
            Else
                CheckBox6.Checked = True
            End If

            '屋根タグオブジェクトの取得
            If CheckBox7.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(7) <> 1 Then
                CheckBox7.Checked = False
            Else
                CheckBox7.Checked = True
            End If

            '下弦タグオブジェクトの取得
            If CheckBox8.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(8) <> 1 Then
                CheckBox8.Checked = False
            Else
                CheckBox8.Checked = True
            End If

            '母屋タグオブジェクトの取得
            If CheckBox9.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(9) <> 1 Then
                CheckBox9.Checked = False
            Else
                CheckBox9.Checked = True
            End If

            '壁タグオブジェクトの取得
            If CheckBox10.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(10) <> 1 Then
                CheckBox10.Checked = False
            Else
                CheckBox10.Checked = True
            End If

            '窓タグオブジェクトの取得
            If CheckBox11.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(11) <> 1 Then
                CheckBox11.Checked = False
            Else
                CheckBox11.Checked = True
            End If

            'ブレースタグオブジェクトの取得
            If CheckBox12.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(12) <> 1 Then
                CheckBox12.Checked = False
            Else
                CheckBox12.Checked = True
            End If

            '床タグオブジェクトの取得
            If CheckBox13.Tag.ToString = "None" OrElse BasicTool.GetBuzaiOnOff(13) <> 1 Then
                CheckBox13.Checked = False
            Else
                CheckBox13.Checked = True
            End If

            'MODE1(削除/生成)
            If BasicTool.DeleteFlag = 1 Then
                CheckBox14.Checked = True
            Else
                CheckBox14.Checked = False
            End If

            '敷き直し
            If BasicTool.RemakeFloor = 1 Then
                CheckBox15.Checked = True
            Else
                CheckBox15.Checked = False
            End If

            'グリッド生成
            If BasicTool.MakeGrid = 1 Then
                CheckBox16.Checked = True
            Else
                CheckBox16.Checked = False
            End If

            '原点移動
            If BasicTool.OriginFlag = 1 Then
                CheckBox17.Checked = True
            Else
                CheckBox17.Checked = False
            End If

            '鉄筋マッピング
            If BasicTool.RebarFlag = 0 Then
                CheckBox18.Checked = False
            Else
                CheckBox18.Checked = True
            End If

            '鉄筋絞込み範囲
            If BasicTool.RebarAreaFlag = 0 Then
                RadioButton3.Checked = True
            Else
                RadioButton4.Checked = True
            End If

            '柱主筋修正(胴差)
            If (CheckBox5.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(5) = 1) OrElse (CheckBox6.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(6) = 1) OrElse (CheckBox7.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(7) = 1) Then
                If BasicTool.GetRebarBuzaiFlag(1) = 1 Then
                    CheckBox19.Checked = True
                Else
                    CheckBox19.Checked = False
                End If
            Else
                CheckBox19.Checked = False
            End If
            Select Case BasicTool.GetRebarKakusu(1)
                Case 4
                    ComboBox13.SelectedIndex = 0
                Case 6
                    ComboBox13.SelectedIndex = 1
                Case 8
                    ComboBox13.SelectedIndex = 2
                Case 16
                    ComboBox13.SelectedIndex = 3
                Case 32
                    ComboBox13.SelectedIndex = 4
            End Select

            '梁主筋修正(下弦)
            If CheckBox8.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(8) = 1 Then
                If BasicTool.GetRebarBuzaiFlag(2) = 1 Then
                    CheckBox20.Checked = True
                Else
                    CheckBox20.Checked = False
                End If
            Else
                CheckBox20.Checked = False
            End If
            Select Case BasicTool.GetRebarKakusu(2)
                Case 4
                    ComboBox14.SelectedIndex = 0
                Case 6
                    ComboBox14.SelectedIndex = 1
                Case 8
                    ComboBox14.SelectedIndex = 2
                Case 16
                    ComboBox14.SelectedIndex = 3
                Case 32
                    ComboBox14.SelectedIndex = 4
            End Select

            '梁主筋修正(母屋)
            If CheckBox9.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(9) = 1 Then
                If BasicTool.GetRebarBuzaiFlag(3) = 1 Then
                    CheckBox21.Checked = True
                Else
                    CheckBox21.Checked = False
                End If
            Else
                CheckBox21.Checked = False
            End If
            Select Case BasicTool.GetRebarKakusu(3)
                Case 4
                    ComboBox15.SelectedIndex = 0
                Case 6
                    ComboBox15.SelectedIndex = 1
                Case 8
                    ComboBox15.SelectedIndex = 2
                Case 16
                    ComboBox15.SelectedIndex = 3
                Case 32
                    ComboBox15.SelectedIndex = 4
            End Select

            '梁アンカー
            If BasicTool.RebarBeamAnchor = 1 Then
                CheckBox22.Checked = True
            Else
                CheckBox22.Checked = False
            End If

            '柱主筋修正(間柱)
            If (CheckBox1.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(1) = 1) OrElse (CheckBox2.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(2) = 1) Then
                If BasicTool.GetRebarBuzaiFlag(4) = 1 Then
                    CheckBox23.Checked = True
                Else
                    CheckBox23.Checked = False
                End If
            Else
                CheckBox23.Checked = False
            End If
            Select Case BasicTool.GetRebarKakusu(4)
                Case 4
                    ComboBox16.SelectedIndex = 0
                Case 6
                    ComboBox16.SelectedIndex = 1
                Case 8
                    ComboBox16.SelectedIndex = 2
                Case 16
                    ComboBox16.SelectedIndex = 3
                Case 32
                    ComboBox16.SelectedIndex = 4
            End Select

            LoadFormState = True
        End If

        ' This runs after any restore, so a False SoftwareCenterFlag always leaves CheckBox18
        ' unchecked, whatever BasicTool.RebarFlag held.
        If BasicTool.SoftwareCenterFlag = False Then CheckBox18.Checked = False

        ' Hiding the panel uncovers the controls that were filled while it was shown at the start.
        GaugeBox.Visible = False

    End Function

End Class
End Namespace
