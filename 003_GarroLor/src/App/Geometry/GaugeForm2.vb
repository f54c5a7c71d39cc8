' Keeps a settings form's controls consistent: it wires event handlers at startup, locks or opens
' dependent controls as checkboxes and radio buttons change, owner-draws combo box items, and
' sizes the paired dropdown rows. InitializeControls must run first, because it sets the "None"
' tags that SetSectionsEnabled and SetRebarRowEnabled read, and it attaches every handler below.
' Each output checkbox change goes through SetRebarTarget, which writes a rebar box's tag and then
' calls UpdateUnifyUnitControls. That method rebuilds the whole unit section from the
' software-center flag, CheckBox18, RadioButton4 and those tags, so the order in which events
' arrive does not change the result. SetSectionsEnabled locks or reopens whole sections and uses
' the same rules when reopening.
Imports VIBlib4
Imports TypeLib4
Imports ToolLib4
Imports System.Runtime.InteropServices
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports FolderExport4
Namespace App.Geometry
Partial Friend Class GaugeForm2
    Inherits Form

    ''' <summary>
    ''' The unit-section controls declared here (CheckBox18 to CheckBox23, ComboBox7, ComboBox13 to
    ''' ComboBox16 and their labels) are enabled only through UpdateUnifyUnitControls,
    ''' InitializeControls and SetSectionsEnabled; Label31, TextBox2 and Button6 are toggled
    ''' together with the basic-settings row in SetSectionsEnabled.
    ''' </summary>
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox18 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox23 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox22 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox15 As System.Windows.Forms.ComboBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox14 As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox13 As System.Windows.Forms.ComboBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents CheckBox19 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox16 As System.Windows.Forms.ComboBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button

    ''' <summary>
    ''' Sets tags, handlers and the starting enabled state, then places the hidden GaugeBox overlay.
    ''' Tags must be assigned before any handler can fire, because SetRebarRowEnabled and
    ''' SetSectionsEnabled call Tag.ToString on these boxes.
    ''' </summary>
    Private Sub InitializeControls()
        ' 調整大小
        GroupBox1.Width = (GroupBox4.Left + GroupBox4.Width) - GroupBox1.Left
        ' 申請表上方架構
        ' 方案事件委派
        AddHandler RadioButton1.CheckedChanged, AddressOf SchemeOption_CheckedChanged
        AddHandler RadioButton2.CheckedChanged, AddressOf SchemeOption_CheckedChanged
        ' 方案下拉式選單外型事件委派
        AddHandler ComboBox1.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox2.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox3.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox4.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox5.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox6.DrawItem, AddressOf DrawComboBoxItem
        ' 模組資料
        ' 可指定的對象
        CheckBox1.Tag = "None"
        ' A Tag of "None" marks a checkbox as not selectable: when SetSectionsEnabled reopens the
        ' form it skips any box still tagged "None" and leaves its Enabled state as it was.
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
        ' 處理客製項目
        CheckBox3.Visible = False
        ' 基本功能事件委派
        AddHandler CheckBox1.CheckedChanged, AddressOf BasicFunction_CheckedChanged
        ' CheckBox1 and CheckBox2 get a second CheckedChanged handler further down
        ' (OutputType_CheckedChanged); handlers run in the order they were added, so CheckBox3 is
        ' updated before CheckBox23's tag changes.
        AddHandler CheckBox2.CheckedChanged, AddressOf BasicFunction_CheckedChanged
        AddHandler CheckBox10.CheckedChanged, AddressOf MeasureUnit_CheckedChanged
        ' 處理客製項目
        AddHandler CheckBox17.CheckedChanged, AddressOf CustomItem_CheckedChanged
        ' 系統設定
        ' 設定工時微調物件
        NumericUpDown1.Value = 0
        ' The three adjust boxes start at 0, and entering any of them selects its whole text so a
        ' typed value replaces the old one.
        NumericUpDown2.Value = 0
        AddHandler NumericUpDown1.Enter, AddressOf WorkHourAdjust_Enter
        AddHandler NumericUpDown2.Enter, AddressOf WorkHourAdjust_Enter
        NumericUpDown3.Value = 0
        AddHandler NumericUpDown3.Enter, AddressOf WorkHourAdjust_Enter
        ' 值物件委派
        AddHandler RadioButton3.CheckedChanged, AddressOf ValueOption_CheckedChanged
        AddHandler RadioButton4.CheckedChanged, AddressOf ValueOption_CheckedChanged
        ' 設定下拉式選單
        AddHandler ComboBox7.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox8.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox9.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox10.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox11.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox12.DrawItem, AddressOf DrawComboBoxItem
        ' 統一單位
        ' 可指定的對象
        CheckBox19.Tag = "None"
        ' The rebar boxes start tagged "None", so each row stays locked until an output checkbox
        ' passes its owner to SetRebarTarget. CheckBox22 gets no tag and follows CheckBox18 alone.
        CheckBox20.Tag = "None"
        CheckBox21.Tag = "None"
        CheckBox23.Tag = "None"
        ' 選項事件委派
        AddHandler CheckBox18.CheckedChanged, AddressOf UnifyUnit_CheckedChanged
        AddHandler CheckBox19.CheckedChanged, AddressOf TypeOption_CheckedChanged
        AddHandler CheckBox20.CheckedChanged, AddressOf CategoryOption_CheckedChanged
        AddHandler CheckBox21.CheckedChanged, AddressOf MaterialOption_CheckedChanged
        AddHandler CheckBox23.CheckedChanged, AddressOf AreaOption_CheckedChanged
        ' 設定下拉式選單
        AddHandler ComboBox13.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox14.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox15.DrawItem, AddressOf DrawComboBoxItem
        AddHandler ComboBox16.DrawItem, AddressOf DrawComboBoxItem
        ' 輸出設定
        ' 設定可輸出的選項
        AddHandler CheckBox5.CheckedChanged, AddressOf OutputOption_CheckedChanged
        ' CheckBox5, CheckBox6 and CheckBox7 share one handler because any of them makes
        ' CheckBox19 available; CheckBox8 and CheckBox9 each feed their own rebar box.
        AddHandler CheckBox6.CheckedChanged, AddressOf OutputOption_CheckedChanged
        AddHandler CheckBox7.CheckedChanged, AddressOf OutputOption_CheckedChanged
        AddHandler CheckBox8.CheckedChanged, AddressOf CheckBox8_CheckedChanged
        AddHandler CheckBox9.CheckedChanged, AddressOf CheckBox9_CheckedChanged
        ' 輸出類型
        AddHandler CheckBox1.CheckedChanged, AddressOf OutputType_CheckedChanged
        AddHandler CheckBox2.CheckedChanged, AddressOf OutputType_CheckedChanged
        ' 判斷是否啟用介面
        If Not GarroLor.BasicTool.SoftwareCenterFlag Then
            ' 統一單位
            CheckBox18.Checked = False
            ' With the flag off the unit section and system settings are cleared and locked. If
            ' CheckBox18 was checked, unchecking it raises UnifyUnit_CheckedChanged, and
            ' UpdateUnifyUnitControls then also computes everything as off.
            CheckBox18.Enabled = False
            RadioButton3.Enabled = False
            RadioButton4.Enabled = False
            Label17.Enabled = False
            ComboBox7.Enabled = False
            Label18.Enabled = False
            ComboBox8.Enabled = False
            Label19.Enabled = False
            ComboBox9.Enabled = False
            Label20.Enabled = False
            ComboBox10.Enabled = False
            Label21.Enabled = False
            ComboBox11.Enabled = False
            Label22.Enabled = False
            ComboBox12.Enabled = False
            GroupBox5.Enabled = False
            CheckBox19.Enabled = False
            Label23.Enabled = False
            Label24.Enabled = False
            ComboBox13.Enabled = False
            CheckBox20.Enabled = False
            Label25.Enabled = False
            Label26.Enabled = False
            ComboBox14.Enabled = False
            CheckBox21.Enabled = False
            Label27.Enabled = False
            Label28.Enabled = False
            ComboBox15.Enabled = False
            CheckBox22.Enabled = False
            CheckBox23.Enabled = False
            Label29.Enabled = False
            Label30.Enabled = False
            ComboBox16.Enabled = False
            ' 系統設定
            GroupBox4.Enabled = False
        End If
        ' GaugeBox covers the form from GroupBox1's top to Button4's bottom, with a 5-pixel margin
        ' on each side; for a client width of 800 it is 790 wide.
        GaugeBox.Left = 5
        GaugeBox.Width = ClientSize.Width - GaugeBox.Left * 2
        GaugeBox.Top = GroupBox1.Top
        GaugeBox.Height = Button4.Top + Button4.Height - GaugeBox.Top
        ' Centers the label inside the overlay: with a client width of 790 and a label 200 wide,
        ' Left = (790 - 200) / 2 = 295.
        GaugeLabel.Left = CInt((GaugeBox.ClientSize.Width - GaugeLabel.Width) / 2)
        GaugeLabel.Top = CInt((GaugeBox.ClientSize.Height - GaugeLabel.Height) / 2)
        GaugeBox.BringToFront()
        ' The overlay stays on top of the other controls but hidden until something sets Visible.
        GaugeBox.Visible = False
    End Sub
    ' 範囲指定の時だけ X/Y/Z の範囲を選べる
    Private Sub SchemeOption_CheckedChanged(sender As Object, e As EventArgs)
        ' Switching between the two radio buttons raises CheckedChanged on both, so this runs
        ' twice; each run gives the same result because it reads only RadioButton2.
        For Each item As Control In {Label2, ComboBox1, Label3, ComboBox2, Label4, ComboBox3, Label5, ComboBox4, Label6, ComboBox5, Label7, ComboBox6}
            item.Enabled = RadioButton2.Checked
        Next
    End Sub
    ' CheckBox3 is open only while both CheckBox1 and CheckBox2 are checked, as in SetSectionsEnabled.
    Private Sub BasicFunction_CheckedChanged(sender As Object, e As EventArgs)
        CheckBox3.Enabled = CheckBox1.Checked AndAlso CheckBox2.Checked
    End Sub
    ' CheckBox11 follows CheckBox10, as in SetSectionsEnabled.
    Private Sub MeasureUnit_CheckedChanged(sender As Object, e As EventArgs)
        CheckBox11.Enabled = CheckBox10.Checked
    End Sub
    ' 原点移動の X/Y は CheckBox17 に従う
    Private Sub CustomItem_CheckedChanged(sender As Object, e As EventArgs)
        Label13.Enabled = CheckBox17.Checked
        NumericUpDown1.Enabled = CheckBox17.Checked
        Label14.Enabled = CheckBox17.Checked
        NumericUpDown2.Enabled = CheckBox17.Checked
    End Sub
    ' 入力欄に入ったら値を全選択
    Private Sub WorkHourAdjust_Enter(sender As Object, e As EventArgs)
        ' Selecting from 0 to the text length highlights the whole value; a text of "12" gives
        ' Select(0, 2).
        Dim box As NumericUpDown = TryCast(sender, NumericUpDown)
        box.Select(0, box.Text.Length)
    End Sub
    Private Sub ValueOption_CheckedChanged(sender As Object, e As EventArgs)
        ' All unit-section events go to UpdateUnifyUnitControls, which recomputes every dependent
        ' control rather than only the one that changed.
        UpdateUnifyUnitControls()
    End Sub
    Private Sub UnifyUnit_CheckedChanged(sender As Object, e As EventArgs)
        UpdateUnifyUnitControls()
    End Sub
    Private Sub TypeOption_CheckedChanged(sender As Object, e As EventArgs)
        UpdateUnifyUnitControls()
    End Sub
    Private Sub CategoryOption_CheckedChanged(sender As Object, e As EventArgs)
        UpdateUnifyUnitControls()
    End Sub
    Private Sub MaterialOption_CheckedChanged(sender As Object, e As EventArgs)
        UpdateUnifyUnitControls()
    End Sub
    Private Sub AreaOption_CheckedChanged(sender As Object, e As EventArgs)
        UpdateUnifyUnitControls()
    End Sub
    ' Each rebar box belongs to the members its saved flag is restored with: CheckBox19 to 5/6/7,
    ' CheckBox20 to 8, CheckBox21 to 9 and CheckBox23 to 1/2.
    Private Sub OutputOption_CheckedChanged(sender As Object, e As EventArgs)
        ' CheckBox19 stays available while at least one of CheckBox5, CheckBox6 or CheckBox7 is
        ' checked, and is closed only when all three are off.
        SetRebarTarget(CheckBox19, CheckBox5.Checked OrElse CheckBox6.Checked OrElse CheckBox7.Checked)
    End Sub
    Private Sub CheckBox8_CheckedChanged(sender As Object, e As EventArgs)
        SetRebarTarget(CheckBox20, CheckBox8.Checked)
    End Sub
    Private Sub CheckBox9_CheckedChanged(sender As Object, e As EventArgs)
        SetRebarTarget(CheckBox21, CheckBox9.Checked)
    End Sub
    Private Sub OutputType_CheckedChanged(sender As Object, e As EventArgs)
        SetRebarTarget(CheckBox23, CheckBox1.Checked OrElse CheckBox2.Checked)
    End Sub
    ' A rebar box whose members are all off gets the tag "None" and is cleared.
    Private Sub SetRebarTarget(box As CheckBox, isTarget As Boolean)
        If isTarget Then
            ' A non-"None" tag makes the box selectable again, but its earlier Checked state is
            ' not restored; the user has to check it again.
            box.Tag = ""
        Else
            box.Tag = "None"
            ' If the box was checked, clearing it raises its own CheckedChanged, which already
            ' runs UpdateUnifyUnitControls once before the call below.
            box.Checked = False
        End If
        UpdateUnifyUnitControls()
    End Sub
    ''' <summary>
    ''' The rebar controls open only with SoftwareCenterFlag and CheckBox18 checked. The range
    ''' pickers follow RadioButton4; a rebar box opens while its tag is not "None", and its picker
    ''' while it is checked.
    ''' </summary>
    Private Sub UpdateUnifyUnitControls()
        ' Every control in the section is set on each call, so the result depends only on the
        ' current flag, checkbox, radio and tag state.
        Dim isAllowed As Boolean = GarroLor.BasicTool.SoftwareCenterFlag
        CheckBox18.Enabled = isAllowed
        Dim isRebar As Boolean = isAllowed AndAlso CheckBox18.Checked
        RadioButton3.Enabled = isRebar
        RadioButton4.Enabled = isRebar
        For Each item As Control In {GroupBox5, Label17, ComboBox7, Label18, ComboBox8, Label19, ComboBox9, Label20, ComboBox10, Label21, ComboBox11, Label22, ComboBox12}
            ' The range pickers need both the rebar mode and RadioButton4: with CheckBox18 checked
            ' and RadioButton3 selected, all thirteen controls in this list are disabled.
            item.Enabled = isRebar AndAlso RadioButton4.Checked
        Next
        ' Each row pairs a rebar box with its two labels and its combo box.
        SetRebarRowEnabled(isRebar, CheckBox19, Label23, Label24, ComboBox13)
        SetRebarRowEnabled(isRebar, CheckBox20, Label25, Label26, ComboBox14)
        SetRebarRowEnabled(isRebar, CheckBox21, Label27, Label28, ComboBox15)
        SetRebarRowEnabled(isRebar, CheckBox23, Label29, Label30, ComboBox16)
        CheckBox22.Enabled = isRebar
    End Sub
    Private Sub SetRebarRowEnabled(isRebar As Boolean, box As CheckBox, ParamArray items() As Control)
        ' A box tagged "None" and its row stay disabled even when the box is still checked; the
        ' labels and combo box also need the box checked. For example, with rebar mode on,
        ' CheckBox20 tagged "" and unchecked, CheckBox20 is enabled while Label25, Label26 and
        ' ComboBox14 are not.
        box.Enabled = isRebar AndAlso box.Tag.ToString <> "None"
        For Each item As Control In items
            item.Enabled = isRebar AndAlso box.Tag.ToString <> "None" AndAlso box.Checked
        Next
    End Sub
    ' 設定下拉式選單的樣式
    Private Sub DrawComboBoxItem(sender As Object, e As DrawItemEventArgs)
        ' 清空畫面
        e.DrawBackground()
        e.DrawFocusRectangle()
        ' 取得當前方框範圍
        Dim itemBounds As Rectangle = e.Bounds
        ' The sender is one of the combo boxes wired to this handler in InitializeControls.
        Dim box As ComboBox = TryCast(sender, ComboBox)
        ' 分辨是否啟用
        If box.Enabled Then
            box.ForeColor = SystemColors.WindowText
        Else
            box.ForeColor = SystemColors.GrayText
        End If
        ' An index of -1 is drawn for the edit area when nothing is selected; only the background
        ' and focus rectangle are painted then.
        If e.Index > -1 Then
            ' 繪出選項文字
            Using textBrush As New SolidBrush(e.ForeColor)
                ' The text is centered vertically in the item bounds: a bounds height of 20 and a
                ' font height of 14 put it at Top + 3.
                e.Graphics.DrawString(box.Items(e.Index), e.Font, textBrush, itemBounds.Left, itemBounds.Top + CInt((itemBounds.Height - e.Font.Height) / 2))
            End Using
        End If
    End Sub
    ' 選獲得控制項集合
    Private Function GetAllControls(parent As Control) As Control()
        ' 創造變數
        Dim list As ArrayList = New ArrayList()
        ' 把控制項存入 For Each 用陣列
        For Each child As Control In parent.Controls
            ' Walks the tree depth-first, adding each child before its own descendants; the parent
            ' passed in is not part of the result.
            list.Add(child)
            ' 存入控制項內所有子控制項
            list.AddRange(GetAllControls(child))
        Next
        ' ToArray with the Control type returns an array typed for Control, so it can be returned
        ' as Control().
        Return list.ToArray(GetType(Control))
    End Function
    ' 選定 From 中的所有 ComboBox
    Private Function GetComboBoxes(parent As Control) As List(Of ComboBox)
        ' 創造變數
        Dim result As List(Of ComboBox) = New List(Of ComboBox)
        ' 把控制項存入 For Each 用陣列
        For Each ctrl As Control In GetAllControls(parent)
            ' TypeOf also matches classes derived from ComboBox.
            If TypeOf ctrl Is ComboBox Then
                ' 將項目存入就集合
                result.Add(TryCast(ctrl, ComboBox))
            End If
        Next
        Return result
    End Function
    ' 更改樣式
    Private Sub SetSectionsEnabled(isEnabled As Boolean)
        ' Disabling is always applied, but enabling happens only while the form's own Tag text is
        ' empty; otherwise the call changes nothing.
        If isEnabled = False OrElse Tag.ToString = "" Then
            ' 鎖定基本設定
            Label1.Enabled = isEnabled
            TextBox1.Enabled = isEnabled
            Button1.Enabled = isEnabled
            Label31.Enabled = isEnabled
            TextBox2.Enabled = isEnabled
            Button6.Enabled = isEnabled
            ' 鎖定申請表上方架構
            RadioButton1.Enabled = isEnabled
            RadioButton2.Enabled = isEnabled
            ' When reopening, the scheme dropdowns and their labels stay locked unless
            ' RadioButton2 is checked, which matches SchemeOption_CheckedChanged.
            If isEnabled = True AndAlso RadioButton2.Checked = False Then
                ' Label2 labels the scheme dropdowns, so when enabling it follows RadioButton2 like
                ' the scheme dropdowns.
                Label2.Enabled = False
                ComboBox1.Enabled = False
                Label3.Enabled = False
                ComboBox2.Enabled = False
                Label4.Enabled = False
                ComboBox3.Enabled = False
                Label5.Enabled = False
                ComboBox4.Enabled = False
                Label6.Enabled = False
                ComboBox5.Enabled = False
                Label7.Enabled = False
                ComboBox6.Enabled = False
            Else
                Label2.Enabled = isEnabled
                ComboBox1.Enabled = isEnabled
                Label3.Enabled = isEnabled
                ComboBox2.Enabled = isEnabled
                Label4.Enabled = isEnabled
                ComboBox3.Enabled = isEnabled
                Label5.Enabled = isEnabled
                ComboBox4.Enabled = isEnabled
                Label6.Enabled = isEnabled
                ComboBox5.Enabled = isEnabled
                Label7.Enabled = isEnabled
                ComboBox6.Enabled = isEnabled
            End If
            ' 模組資料
            GroupBox1.Enabled = isEnabled
            ' When reopening, each tag-guarded checkbox is enabled only if its tag is not "None".
            ' Boxes tagged "None" keep their current state, and CheckBox5 stays disabled in both
            ' branches.
            If isEnabled = True Then
                ' 可指定的對象
                ' CheckBox1啟用
                If CheckBox1.Tag.ToString <> "None" Then
                    CheckBox1.Enabled = isEnabled
                End If
                ' CheckBox2啟用
                If CheckBox2.Tag.ToString <> "None" Then
                    CheckBox2.Enabled = isEnabled
                End If
                ' CheckBox4啟用
                If CheckBox4.Tag.ToString <> "None" Then
                    CheckBox4.Enabled = isEnabled
                End If
                ' CheckBox5永遠禁用 
                CheckBox5.Enabled = False
                ' CheckBox6啟用
                If CheckBox6.Tag.ToString <> "None" Then
                    CheckBox6.Enabled = isEnabled
                End If
                ' CheckBox7啟用
                If CheckBox7.Tag.ToString <> "None" Then
                    CheckBox7.Enabled = isEnabled
                End If
                ' CheckBox8啟用
                If CheckBox8.Tag.ToString <> "None" Then
                    CheckBox8.Enabled = isEnabled
                End If
                ' CheckBox9啟用
                If CheckBox9.Tag.ToString <> "None" Then
                    CheckBox9.Enabled = isEnabled
                End If
                ' CheckBox10啟用
                If CheckBox10.Tag.ToString <> "None" Then
                    CheckBox10.Enabled = isEnabled
                End If
                ' CheckBox12啟用
                If CheckBox12.Tag.ToString <> "None" Then
                    CheckBox12.Enabled = isEnabled
                End If
                ' CheckBox13啟用
                If CheckBox13.Tag.ToString <> "None" Then
                    CheckBox13.Enabled = isEnabled
                End If
                ' 處理客製項目
                If CheckBox1.Checked = True AndAlso CheckBox2.Checked = True Then
                    ' CheckBox3 and CheckBox11 carry no tag check; they are derived from CheckBox1
                    ' with CheckBox2 and from CheckBox10, as in their CheckedChanged handlers.
                    CheckBox3.Enabled = True
                Else
                    CheckBox3.Enabled = False
                End If
                ' 基本功能
                ' 寫入測量單位
                If CheckBox10.Checked = True Then
                    CheckBox11.Enabled = True
                Else
                    CheckBox11.Enabled = False
                End If
            Else
                ' 可指定的對象
                ' CheckBox1禁用
                CheckBox1.Enabled = isEnabled
                ' CheckBox2禁用
                CheckBox2.Enabled = isEnabled
                ' CheckBox3禁用
                CheckBox3.Enabled = isEnabled
                ' CheckBox4禁用
                CheckBox4.Enabled = isEnabled
                ' CheckBox5禁用
                CheckBox5.Enabled = False
                ' CheckBox6禁用
                CheckBox6.Enabled = isEnabled
                ' CheckBox7禁用
                CheckBox7.Enabled = isEnabled
                ' CheckBox8禁用
                CheckBox8.Enabled = isEnabled
                ' CheckBox9禁用
                CheckBox9.Enabled = isEnabled
                ' CheckBox10禁用
                CheckBox10.Enabled = isEnabled
                ' CheckBox11禁用
                CheckBox11.Enabled = isEnabled
                ' CheckBox12禁用
                CheckBox12.Enabled = isEnabled
                ' CheckBox13禁用
                CheckBox13.Enabled = isEnabled
            End If
            ' These two buttons are toggled with the module-data section.
            Button2.Enabled = isEnabled
            Button3.Enabled = isEnabled
            ' 輸出設定
            GroupBox2.Enabled = isEnabled
            Label8.Enabled = isEnabled
            CheckBox14.Enabled = isEnabled
            Label9.Enabled = isEnabled
            Label10.Enabled = isEnabled
            CheckBox15.Enabled = isEnabled
            Label11.Enabled = isEnabled
            CheckBox16.Enabled = isEnabled
            ' When reopening, the origin-shift inputs follow CheckBox17 as in
            ' CustomItem_CheckedChanged; CheckBox17 itself is not changed here.
            If isEnabled = True AndAlso CheckBox17.Checked = False Then
                Label13.Enabled = False
                NumericUpDown1.Enabled = False
                Label14.Enabled = False
                NumericUpDown2.Enabled = False
            Else
                Label13.Enabled = isEnabled
                NumericUpDown1.Enabled = isEnabled
                Label14.Enabled = isEnabled
                NumericUpDown2.Enabled = isEnabled
            End If
            ' The third adjust box and its labels are not tied to CheckBox17 and follow isEnabled
            ' directly.
            Label15.Enabled = isEnabled
            NumericUpDown3.Enabled = isEnabled
            Label16.Enabled = isEnabled
            ' 統一單位
            GroupBox3.Enabled = isEnabled
            ' CheckBox18 and, further down, GroupBox4 open only when the software-center flag is
            ' also set, so reopening the form never enables them with the flag off.
            CheckBox18.Enabled = isEnabled AndAlso GarroLor.BasicTool.SoftwareCenterFlag
            ' When enabling, the unit controls in the Else branch are not set here; their state
            ' comes from UpdateUnifyUnitControls, or stays locked while the software-center flag is off.
            If isEnabled = True Then
                ' 統一單位
                If GarroLor.BasicTool.SoftwareCenterFlag Then UpdateUnifyUnitControls()
            Else
                ' 顯示單位
                RadioButton3.Enabled = isEnabled
                RadioButton4.Enabled = isEnabled
                Label17.Enabled = isEnabled
                ComboBox7.Enabled = isEnabled
                Label18.Enabled = isEnabled
                ComboBox8.Enabled = isEnabled
                Label19.Enabled = isEnabled
                ComboBox9.Enabled = isEnabled
                Label20.Enabled = isEnabled
                ComboBox10.Enabled = isEnabled
                Label21.Enabled = isEnabled
                ComboBox11.Enabled = isEnabled
                Label22.Enabled = isEnabled
                ComboBox12.Enabled = isEnabled
                GroupBox5.Enabled = isEnabled
                ' 可指定的對象
                ' CheckBox19禁用
                CheckBox19.Enabled = isEnabled
                ' Type - 類型
                Label23.Enabled = isEnabled
                Label24.Enabled = isEnabled
                ComboBox13.Enabled = isEnabled
                ' Category - 類別
                CheckBox20.Enabled = isEnabled
                Label25.Enabled = isEnabled
                Label26.Enabled = isEnabled
                ComboBox14.Enabled = isEnabled
                ' Material - 材質/產品編號
                CheckBox21.Enabled = isEnabled
                Label27.Enabled = isEnabled
                Label28.Enabled = isEnabled
                ComboBox15.Enabled = isEnabled
                ' WorkUnit - 工作單位
                CheckBox22.Enabled = isEnabled
                ' Area - 區域
                CheckBox23.Enabled = isEnabled
                Label29.Enabled = isEnabled
                Label30.Enabled = isEnabled
                ComboBox16.Enabled = isEnabled
            End If
            ' 系統設定
            GroupBox4.Enabled = isEnabled AndAlso GarroLor.BasicTool.SoftwareCenterFlag
            Button4.Enabled = isEnabled
            Button5.Enabled = isEnabled
        End If
    End Sub
    ' 調整下拉式選單
    Private Sub ResizeComboBoxes()
        Dim wide As Integer
        ' TextBox1's left offset is used as the spare margin kept at the right edge of each row.
        Dim space As Integer = TextBox1.Left
        ' While this is active, a failing assignment is skipped and the following lines still run;
        ' On Error GoTo 0 at the end turns this off.
        On Error Resume Next
        ' 設定父控制項與原先下拉選單的寬度
        wide = (GroupBox1.ClientSize.Width - Label2.Left - Label2.Width - Label3.Width - space) / 2
        ' 申請表上方架構
        ' 設定項目起始值
        ComboBox1.Width = wide
        ' Each row is combo, label, combo, and the half-width comes from the group's client width:
        ' with width 600, Label2.Left 10, Label2.Width 40, Label3.Width 30 and margin 20, wide =
        ' (600 - 10 - 40 - 30 - 20) / 2 = 250. ComboBox1 and ComboBox2 are both set to 250 wide,
        ' and Label3 sits right after ComboBox1.
        Label3.Left = ComboBox1.Left + ComboBox1.Width
        ComboBox2.Left = Label3.Left + Label3.Width
        ComboBox2.Width = wide
        ComboBox3.Width = wide
        Label5.Left = ComboBox3.Left + ComboBox3.Width
        ComboBox4.Left = Label5.Left + Label5.Width
        ComboBox4.Width = wide
        ComboBox5.Width = wide
        Label7.Left = ComboBox5.Left + ComboBox5.Width
        ComboBox6.Left = Label7.Left + Label7.Width
        ComboBox6.Width = wide
        ' 設定父控制項與原先下拉選單的寬度
        wide = (GroupBox5.ClientSize.Width - Label17.Left - Label17.Width - Label18.Width - space) / 2
        ' 顯示單位
        ' 設定項目起始值
        ComboBox7.Width = wide
        ' The unit-section rows use the same layout as above, but take their width from GroupBox5
        ' and from Label17 and Label18.
        Label18.Left = ComboBox7.Left + ComboBox7.Width
        ComboBox8.Left = Label18.Left + Label18.Width
        ComboBox8.Width = wide
        ComboBox9.Width = wide
        Label20.Left = ComboBox9.Left + ComboBox9.Width
        ComboBox10.Left = Label20.Left + Label20.Width
        ComboBox10.Width = wide
        ComboBox11.Width = wide
        Label22.Left = ComboBox11.Left + ComboBox11.Width
        ComboBox12.Left = Label22.Left + Label22.Width
        ComboBox12.Width = wide
        ' Turns off the error skipping, so errors after this point are raised again.
        On Error GoTo 0
    End Sub
End Class
End Namespace
