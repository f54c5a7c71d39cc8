' Lets the user pick a job file and a table file, lists the job's grid axes and the member kinds
' found in it, and gathers range, member and rebar options into Detail. On Shown, LoadJob locks
' the sections and calls InitializeFromJob. That method copies the job into the temp folder, reads
' it through JobData and makes sure default materials exist. It then writes the polygons on the
' copy, fills the controls and restores the saved choices from BasicTool. Check box Tags carry
' state between methods: "None" marks a member absent from the job, and neither loading nor
' Button2 will check such a box. OK writes the choices into Detail and back into BasicTool, so the
' next load starts from them.
Imports System.IO
Imports GarroLor

Namespace App.Geometry
Partial Friend Class GaugeForm2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the caller or by Button1. InitializeFromJob points it at the temp copy while it works
    ''' and puts the caller's path back at its end.
    ''' </summary>
    Friend JobFilePath As String
    Friend Precedent As Integer
    Friend BasicDatum As Integer
    Friend StructData As Integer
    Friend IW_NoData As Integer
    ''' <summary>
    ''' Filled from the controls by OK. Cancel leaves it as the caller set it.
    ''' </summary>
    Friend Detail As DetailData
    ''' <summary>
    ''' OK sets 1. Cancel, or closing the window, leaves the caller's value.
    ''' </summary>
    Friend ResultCode As Integer

    ''' <summary>
    ''' One field per input, in the order Main writes them. Flags are 0/1 as BasicTool stores them,
    ''' the axis pickers give their list index and the Kakusu pickers the count itself.
    ''' </summary>
    Friend Class DetailData
        ''' <summary>
        ''' Written to BasicTool.AreaFlag by OK; the load step checks RadioButton2 for any nonzero
        ''' AreaFlag.
        ''' </summary>
        Public Precedent As Short           ' RadioButton2 範囲指定
        ''' <summary>
        ''' The six axis fields hold list indexes, so 0 means X1, Y1 or Z1. With Nspx = 3 the X
        ''' lists hold X1..X4, and JiyuuMado defaults to 3.
        ''' </summary>
        Public BasicDatum As Integer        ' ComboBox1 X
        Public JiyuuMado As Integer         ' ComboBox2 X
        Public hngZ As Integer              ' ComboBox3 Y
        Public SrcEckErckr As Integer       ' ComboBox4 Y
        Public Slb2Way As Integer           ' ComboBox5 Z
        Public MltSrcObjct As Integer       ' ComboBox6 Z
        ''' <summary>
        ''' Slot 0 is unused: OK fills 1..13, matching CheckBox1..13 and the numbering of
        ''' BasicTool.SetBuzaiOnOff and GetBuzaiOnOff.
        ''' </summary>
        Public Wlpp(13) As Short            ' CheckBox1..13 部材
        ''' <summary>
        ''' Loaded from JobData.BuildSettings.Kutai.PinAki; OK passes it back only through Detail,
        ''' not through BasicTool.
        ''' </summary>
        Public VrBndSp As Decimal           ' NumericUpDown3 ピン空き
        Public SettingU As Short            ' CheckBox14 削除/生成
        Public SettingReach As Short        ' CheckBox15 敷き直し
        Public CurveKind3 As Short          ' CheckBox16 グリッド
        Public SettingReach0 As Short       ' CheckBox17 原点移動
        ''' <summary>
        ''' SettingF and SettingG reach the caller only through Detail: OK stores neither in
        ''' BasicTool, and loading does not set NumericUpDown1 or NumericUpDown2.
        ''' </summary>
        Public SettingF As Decimal          ' NumericUpDown1 X
        Public SettingG As Decimal          ' NumericUpDown2 Y
        Public WallY As Short               ' CheckBox18 鉄筋マッピング
        Public WallK As Short               ' RadioButton4 鉄筋範囲指定
        Public SettingUG As Integer         ' ComboBox7 X
        Public SettingUH As Integer         ' ComboBox8 X
        Public SettingUI As Integer         ' ComboBox9 Y
        Public WallJ As Integer             ' ComboBox10 Y
        Public SettingUJ As Integer         ' ComboBox11 Z
        Public WakuRate As Integer          ' ComboBox12 Z
        ''' <summary>
        ''' Slot 0 is unused; slots 1..4 take CheckBox19, 20, 21 and 23 in that order, so CheckBox23
        ''' is slot 4.
        ''' </summary>
        Public Wp(4) As Short               ' CheckBox19, 20, 21, 23 主筋修正
        ''' <summary>
        ''' Slot 0 is unused; each of 1..4 holds one of 4, 6, 8, 16 or 32, parsed from the text of
        ''' ComboBox13..16.
        ''' </summary>
        Public hnsr(4) As Short             ' ComboBox13..16 角数
        Public HoseiBouAutoFlg As Short     ' CheckBox22 梁アンカー
    End Class

    Private Sub GaugeForm2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitializeControls()
        TextBox2.Text = BasicTool.TableFile
        ' Hooked here, not by Handles: the designer's ClientSize raises Resize before TextBox1 exists.
        AddHandler Resize, AddressOf GaugeForm2_Resize
        ' Restores the width saved by the last OK. If this changes the width, it raises Resize
        ' through the handler added just above, so the combo boxes are fitted to it.
        Width = BasicTool.ConvSetFormWidth
    End Sub

    ' The job is read once the form is on screen, so the gauge panel can be painted over it.
    Private Sub GaugeForm2_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        LoadJob()
    End Sub

    Private Sub GaugeForm2_Resize(sender As Object, e As EventArgs)
        ResizeComboBoxes()
    End Sub

    ''' <summary>
    ''' Everything is locked while the job loads; afterwards only the members found in it open.
    ''' </summary>
    Private Sub LoadJob()
        ' Disabling first keeps the user out of the controls while the lists are cleared and
        ' refilled. The sections are enabled again even when InitializeFromJob returns False, and
        ' its result is not used here.
        SetSectionsEnabled(False)
        InitializeFromJob()
        SetSectionsEnabled(True)
    End Sub

    ' 物件ファイルの参照
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using dlg As New OpenFileDialog()
            dlg.Filter = "物件ファイル (*" & BasicTool.DatabaseExtension & ")|*" & BasicTool.DatabaseExtension
            ' Preselects the current job so the dialog opens at its folder.
            dlg.FileName = JobFilePath
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                JobFilePath = dlg.FileName
                ' A reload refills every list and restores the saved choices again for the new
                ' job.
                LoadJob()
            End If
        End Using
    End Sub

    ' テーブルファイルの参照
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Using dlg As New OpenFileDialog()
            dlg.Filter = "テーブルファイル (*" & BasicTool.SystemExtension & ")|*" & BasicTool.SystemExtension
            dlg.FileName = TextBox2.Text
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                ' The table path goes into BasicTool at once, so it stays changed even if the form
                ' is later cancelled.
                BasicTool.TableFile = dlg.FileName
                TextBox2.Text = dlg.FileName
                LoadJob()
            End If
        End Using
    End Sub

    ' 全選択 (Button2) / 全解除 (Button3). Only members found in the job can be checked.
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click, Button3.Click
        For Each box As CheckBox In {CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox8, CheckBox9, CheckBox10, CheckBox11, CheckBox12, CheckBox13}
            ' Reading Tag with ToString relies on InitializeFromJob having set every Tag. A member
            ' absent from the job stays unchecked even on select-all.
            box.Checked = sender Is Button2 AndAlso box.Tag.ToString <> "None"
        Next
    End Sub

    ''' <summary>
    ''' OK: the choices go to Detail for the caller and are saved through BasicTool, where
    ''' InitializeFromJob restores them on the next start. Cancel (Button5) only closes.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Slot 0 is Nothing so that the loops below use 1-based numbers matching the Detail arrays
        ' and the BasicTool setters.
        Dim members() As CheckBox = {Nothing, CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox8, CheckBox9, CheckBox10, CheckBox11, CheckBox12, CheckBox13}
        Dim rebars() As CheckBox = {Nothing, CheckBox19, CheckBox20, CheckBox21, CheckBox23}
        Dim kakusu() As ComboBox = {Nothing, ComboBox13, ComboBox14, ComboBox15, ComboBox16}
        With Detail
            .Precedent = If(RadioButton2.Checked, 1, 0)
            .BasicDatum = ComboBox1.SelectedIndex
            .JiyuuMado = ComboBox2.SelectedIndex
            .hngZ = ComboBox3.SelectedIndex
            .SrcEckErckr = ComboBox4.SelectedIndex
            .Slb2Way = ComboBox5.SelectedIndex
            .MltSrcObjct = ComboBox6.SelectedIndex
            For i As Integer = 1 To 13
                .Wlpp(i) = If(members(i).Checked, 1, 0)
                ' The saved flag is what InitializeFromJob reads back through GetBuzaiOnOff on the
                ' next load.
                BasicTool.SetBuzaiOnOff(i, .Wlpp(i))
            Next
            .VrBndSp = NumericUpDown3.Value
            .SettingU = If(CheckBox14.Checked, 1, 0)
            .SettingReach = If(CheckBox15.Checked, 1, 0)
            .CurveKind3 = If(CheckBox16.Checked, 1, 0)
            .SettingReach0 = If(CheckBox17.Checked, 1, 0)
            .SettingF = NumericUpDown1.Value
            .SettingG = NumericUpDown2.Value
            .WallY = If(CheckBox18.Checked, 1, 0)
            .WallK = If(RadioButton4.Checked, 1, 0)
            .SettingUG = ComboBox7.SelectedIndex
            .SettingUH = ComboBox8.SelectedIndex
            .SettingUI = ComboBox9.SelectedIndex
            .WallJ = ComboBox10.SelectedIndex
            .SettingUJ = ComboBox11.SelectedIndex
            .WakuRate = ComboBox12.SelectedIndex
            For i As Integer = 1 To 4
                .Wp(i) = If(rebars(i).Checked, 1, 0)
                ' Uses Text, not SelectedIndex, because the items are the counts themselves: index
                ' 1 shows "6" and gives 6.
                .hnsr(i) = CShort(kakusu(i).Text)
                BasicTool.SetRebarBuzaiFlag(i, .Wp(i))
                BasicTool.SetRebarKakusu(i, .hnsr(i))
            Next
            .HoseiBouAutoFlg = If(CheckBox22.Checked, 1, 0)
            ' These BasicTool values are the ones the found block of InitializeFromJob restores on
            ' the next load.
            BasicTool.AreaFlag = .Precedent
            BasicTool.DeleteFlag = .SettingU
            BasicTool.RemakeFloor = .SettingReach
            BasicTool.MakeGrid = .CurveKind3
            BasicTool.OriginFlag = .SettingReach0
            BasicTool.RebarFlag = .WallY
            BasicTool.RebarAreaFlag = .WallK
            BasicTool.RebarBeamAnchor = .HoseiBouAutoFlg
        End With
        ' Saved so that the Load handler can reopen the form at this width.
        BasicTool.ConvSetFormWidth = Width
        ResultCode = 1
        ' Setting DialogResult closes the form when it is shown with ShowDialog; Cancel never
        ' reaches this, so ResultCode stays as the caller set it.
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox16 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox15 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents GaugeLabel As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox17 As System.Windows.Forms.CheckBox
    Friend WithEvents GaugeBox As System.Windows.Forms.Panel
    Friend WithEvents NumericUpDown3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboBox12 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox11 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox

    Private Function InitializeFromJob() As Boolean
        Dim result As Boolean

        ' Lays the gauge panel over the whole options area, from GroupBox1's top to Button4's
        ' bottom, with 5 px side margins. A client width of 600 gives a panel 590 wide.
        GaugeBox.Left = 5
        GaugeBox.Width = Me.ClientSize.Width - GaugeBox.Left * 2
        GaugeBox.Top = GroupBox1.Top
        GaugeBox.Height = Button4.Top + Button4.Height - GaugeBox.Top
        ' Centres the label. The / yields a Double that is rounded on assignment, so (590 - 101) /
        ' 2 = 244.5 becomes 244.
        GaugeLabel.Left = (GaugeBox.ClientSize.Width - GaugeLabel.Width) / 2
        GaugeLabel.Top = (GaugeBox.ClientSize.Height - GaugeLabel.Height) / 2
        GaugeBox.BringToFront()
        GaugeBox.Visible = True
        ' Painting now matters because the rest of this method runs on the UI thread; the panel
        ' would otherwise not appear until the method ends.
        Me.Refresh()

        ' Every member starts as absent, and the polygon scan below clears the Tag of each kind it
        ' finds. CheckBox3 has no case in that scan, so its Tag stays "None".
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
        ' Putting the caret at the end keeps the file name of a long path in view.
        TextBox1.SelectionStart = TextBox1.Text.Length
        TextBox1.Refresh()

        Dim originalPath As String
        ' Kept so that JobFilePath, BasicTool.JobName and BasicTool.JobFile can be restored at the
        ' end, and so that TextBox1 can show the user's file rather than the copy.
        originalPath = JobFilePath
        Dim TempPath As String
        TempPath = Path.GetTempPath()
        '一時フォルダ
        If (File.Exists(JobFilePath)) Then
            Dim strFile As String = originalPath
            Dim strFileName As String = Path.GetFileName(strFile)
            ' Only the file name is kept, so the copy sits directly in the temp folder.
            Dim strNewPath As String = Path.Combine(TempPath, strFileName)

            If Directory.Exists(TempPath) Then
                'フォルダがある時
                Try
                    ' Overwrite is True, so a copy with the same file name left in the temp folder
                    ' from an earlier run is replaced. Jobs with the same file name in different
                    ' folders share one temp path. A job already at that path is used as it is,
                    ' because a file cannot be copied onto itself.
                    If Path.GetFullPath(strFile) <> Path.GetFullPath(strNewPath) Then File.Copy(strFile, strNewPath, True)
                    If File.Exists(strNewPath) Then
                        ' The path moves to the copy only when the copy really exists. If
                        ' File.Copy throws, the catch shows the error and the function returns
                        ' before any database write, so the original file is left untouched.
                        JobFilePath = strNewPath
                    Else
                        ' The load then goes on with JobFilePath still naming the original file.
                        MessageBox.Show("copyファイルなし1")
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    GaugeBox.Visible = False
                    ' result is still False here, and the gauge is already hidden.
                    Return result
                End Try
            Else
                '無い時
                Directory.CreateDirectory(TempPath)
                ' A job cannot already be inside a folder that was just missing, so it is copied
                ' without the same-path test.
                Try
                    File.Copy(strFile, strNewPath, True)
                    ' If the copy is not there, the load continues silently on the original path.
                    If File.Exists(strNewPath) Then
                        JobFilePath = strNewPath
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    GaugeBox.Visible = False
                    Return result
                End Try

            End If
        End If

        ' From here BasicTool.JobFile names the copy whenever copying succeeded, so the reads,
        ' default writes and polygon write below go to that copy.
        BasicTool.JobName = Path.GetFileNameWithoutExtension(JobFilePath)
        BasicTool.JobFile = JobFilePath
        ' Everything below reads JobData after this call: Nspx, Nspy, Nspz, JikuName, PolygonArray
        ' and BuildSettings.
        JobData.ReadAllJobData("", "", 0, -1)

        Dim jobDb As Database
        jobDb = New Database(BasicTool.JobFile, "")
        ' Starts as a one-slot array. If the read leaves its upper bound at 0, the defaults are
        ' built and written into the job, so a later load finds them.
        Dim MateFc(0) As GarroLor.FileFormat.MateFcCtrlxStructure
        jobDb.ReadMateFcAll(MateFc)
        If UBound(MateFc) = 0 Then
            MateFc = GarroLor.DefaultDataSet.SetDefaultMateFc()
            jobDb.WriteMateFcAll(MateFc)
        End If
        Dim MateTk(0) As GarroLor.FileFormat.MateTkCtrlxStructure
        jobDb.ReadMateTkAll(MateTk)

        ' Same rule for MateTk: an upper bound of 0 after the read triggers the defaults and a
        ' write-back.
        If UBound(MateTk) = 0 Then
            MateTk = GarroLor.DefaultDataSet.SetDefaultMateTk()
            jobDb.WriteMateTkAll(MateTk)
        End If
        GarroLor.ColorTool.Init(True)

        ' Polygons are cleared before MakePolygon runs over all items, with an empty filter and
        ' allFlag True. JobData.PolygonArray is then written into the job through a second
        ' Database object, and the LineID scan below reads that same array.
        JobData.DeletePolyAll("")

        Dim filterText As String
        filterText = ""
        Dim allFlag As Boolean
        allFlag = True
        Dim polyNodes() As Poly3D.PolyNodeClass = Nothing
        Poly3D.MakePolygon(Nothing, filterText, allFlag, Nothing, polyNodes, False)
        Dim db As Database
        db = New Database(BasicTool.JobFile, "")
        db.WritePolygon3DArray(JobData.PolygonArray)

        ' Shows the user's path again, not the temp copy that is still open.
        TextBox1.Text = originalPath
        Dim found As Boolean

        'コンボボックス、X、Y、Z
        With ComboBox1
            ' Each axis picker is owner-drawn with fixed 18 px rows and is emptied before it is
            ' refilled, so reloads do not add duplicates.
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            ' Nspx spans give Nspx + 1 lines. With Nspx = 3 the list holds X1..X4 at indexes 0..3,
            ' each followed by its name from JikuName.Xname.
            For i = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            ' Start pickers select the first line and end pickers (ComboBox2, 4, 6) the last, so
            ' the default range covers the whole grid.
            .SelectedIndex = 0
        End With

        With ComboBox2
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            ' With Nspx = 3 this selects index 3, which is X4.
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox3
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox4
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox5
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox6
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With
        'アイテム設定
        found = False
        '一致する図形があればfound=True
        Dim nx As Integer
        ' The scan starts at 1, so slot 0 of PolygonArray is never examined. Each listed LineID
        ' opens its member's box by clearing the Tag, paired R and S ids share one box, and found
        ' turns True when any listed kind occurs.
        For nx = 1 To UBound(JobData.PolygonArray)
            Select Case JobData.PolygonArray(nx).LineID
                Case CadLineID.KisoID
                    CheckBox1.Tag = ""
                    found = True
                Case CadLineID.KuiID
                    CheckBox2.Tag = ""
                    found = True
                Case CadLineID.NemaID
                    CheckBox4.Tag = ""
                    found = True
                Case CadLineID.FhasID
                    CheckBox5.Tag = ""
                    found = True
                Case CadLineID.RhasID, CadLineID.ShasID
                    CheckBox6.Tag = ""
                    found = True
                Case CadLineID.RpstID, CadLineID.SpstID
                    CheckBox7.Tag = ""
                    found = True
                Case CadLineID.RharID, CadLineID.SharID
                    CheckBox8.Tag = ""
                    found = True
                Case CadLineID.RkobID, CadLineID.SkobID
                    CheckBox9.Tag = ""
                    found = True
                Case CadLineID.RkabID
                    CheckBox10.Tag = ""
                    found = True
                Case CadLineID.RkaiID
                    CheckBox11.Tag = ""
                    found = True
                Case CadLineID.BracID
                    CheckBox12.Tag = ""
                    found = True
                Case CadLineID.SlabID
                    CheckBox13.Tag = ""
                    found = True

            End Select

        Next nx

        ' NumericUpDown.Value throws ArgumentOutOfRangeException when PinAki lies outside the
        ' control's Minimum..Maximum.
        NumericUpDown3.Value = JobData.BuildSettings.Kutai.PinAki

        ' ComboBox7..12 repeat the X, Y and Z start and end pattern for the rebar range, again
        ' defaulting to the whole grid.
        With ComboBox7
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox8
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspx + 1
                .Items.Add("X" & i.ToString & " (" & JobData.JikuName.Xname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox9
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox10
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspy + 1
                .Items.Add("Y" & i.ToString & " (" & JobData.JikuName.Yname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox11
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = 0
        End With

        With ComboBox12
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            Dim i As Integer
            For i = 1 To JobData.Nspz + 1
                .Items.Add("Z" & i.ToString & " (" & JobData.JikuName.Zname(i) & ")")
            Next i
            .SelectedIndex = .Items.Count - 1
        End With

        With ComboBox13
            .DrawMode = DrawMode.OwnerDrawFixed
            .ItemHeight = 18
            .Items.Clear()

            ' Counts 4, 6, 8, 16 and 32 sit at indexes 0..4. Index 1 ("6") is the default and is
            ' kept when the saved count is none of these.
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

        ' Saved choices are restored only when the job holds at least one listed member. Otherwise
        ' the boxes keep their current Checked states and the method returns False.
        If found = True Then

            '同じデータで起動

            If BasicTool.AreaFlag = 0 Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If

            ' A box is checked only when its member is present (Tag not "None") and its saved flag
            ' is 1, so a member saved as on but missing from this job comes up unchecked.
            If CheckBox1.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(1) = 1 Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
            If CheckBox2.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(2) = 1 Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
            If CheckBox3.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(3) = 1 Then
                CheckBox3.Checked = True
            Else
                CheckBox3.Checked = False
            End If
            If CheckBox4.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(4) = 1 Then
                CheckBox4.Checked = True
            Else
                CheckBox4.Checked = False
            End If
            ' CheckBox5 is hidden and unchecked here whatever the scan found or the saved flag
            ' says.
            CheckBox5.Checked = False
            CheckBox5.Visible = False
            If CheckBox6.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(6) = 1 Then
                CheckBox6.Checked = True
            Else
                CheckBox6.Checked = False
            End If
            If CheckBox7.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(7) = 1 Then
                CheckBox7.Checked = True
            Else
                CheckBox7.Checked = False
            End If

            If CheckBox8.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(8) = 1 Then
                CheckBox8.Checked = True
            Else
                CheckBox8.Checked = False
            End If
            If CheckBox9.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(9) = 1 Then
                CheckBox9.Checked = True
            Else
                CheckBox9.Checked = False
            End If
            If CheckBox10.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(10) = 1 Then
                CheckBox10.Checked = True
            Else
                CheckBox10.Checked = False
            End If
            If CheckBox11.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(11) = 1 Then
                CheckBox11.Checked = True
            Else
                CheckBox11.Checked = False
            End If
            If CheckBox12.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(12) = 1 Then
                CheckBox12.Checked = True
            Else
                CheckBox12.Checked = False
            End If
            If CheckBox13.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(13) = 1 Then
                CheckBox13.Checked = True
            Else
                CheckBox13.Checked = False
            End If

            If BasicTool.DeleteFlag = 1 Then
                CheckBox14.Checked = True
            Else
                CheckBox14.Checked = False
            End If
            If BasicTool.RemakeFloor = 1 Then
                CheckBox15.Checked = True
            Else
                CheckBox15.Checked = False
            End If

            If BasicTool.MakeGrid = 1 Then
                CheckBox16.Checked = True
            Else
                CheckBox16.Checked = False
            End If
            If BasicTool.OriginFlag = 1 Then
                CheckBox17.Checked = True
            Else
                CheckBox17.Checked = False
            End If
            ' These tests differ: RebarFlag and RebarAreaFlag count any nonzero value as on, while
            ' DeleteFlag, RemakeFloor, MakeGrid and OriginFlag need exactly 1. A value of 2 checks
            ' CheckBox18 but leaves CheckBox14 unchecked.
            If BasicTool.RebarFlag = 0 Then
                CheckBox18.Checked = False
            Else
                CheckBox18.Checked = True
            End If
            If BasicTool.RebarAreaFlag = 0 Then
                RadioButton3.Checked = True
            Else
                RadioButton4.Checked = True
            End If
            ' CheckBox19, rebar slot 1, can come up checked only if member 5, 6 or 7 is present
            ' and saved as on. The test uses the saved flags, not the boxes just set, so member 5
            ' still counts although CheckBox5 was hidden.
            If (CheckBox5.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(5) = 1) OrElse _
                (CheckBox6.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(6) = 1) OrElse _
                (CheckBox7.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(7) = 1) Then
                If BasicTool.GetRebarBuzaiFlag(1) = 1 Then
                    CheckBox19.Checked = True
                Else
                    CheckBox19.Checked = False
                End If
            Else
                CheckBox19.Checked = False
            End If
            ' A saved count of 16 selects index 3; any count outside the list leaves the default
            ' index 1.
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
            ' CheckBox20, rebar slot 2, depends on member 8 being present and saved as on.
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
            ' CheckBox21, rebar slot 3, depends on member 9 being present and saved as on.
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

            If BasicTool.RebarBeamAnchor = 1 Then
                CheckBox22.Checked = True
            Else
                CheckBox22.Checked = False
            End If

            ' CheckBox23, rebar slot 4, depends on member 1 or member 2 being present and saved as
            ' on.
            If (CheckBox1.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(1) = 1) OrElse _
            (CheckBox2.Tag.ToString <> "None" AndAlso BasicTool.GetBuzaiOnOff(2) = 1) Then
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

            ' This is the only path that returns True.
            result = True
        End If

        ' This runs whether or not members were found. Without SoftwareCenterFlag the
        ' rebar-mapping box is forced off, and OK then saves RebarFlag as 0 unless the box is
        ' checked again first.
        If BasicTool.SoftwareCenterFlag = False Then
            CheckBox18.Checked = False
        End If
        ' Puts back the caller's path so Button1, Button6 and OK see the user's file; the next
        ' load makes a fresh copy.
        JobFilePath = originalPath
        BasicTool.JobName = Path.GetFileNameWithoutExtension(JobFilePath)
        BasicTool.JobFile = JobFilePath
        ' Hiding the panel uncovers the controls just filled; LoadJob then enables them.
        GaugeBox.Visible = False

        Return result
    End Function

End Class
End Namespace
