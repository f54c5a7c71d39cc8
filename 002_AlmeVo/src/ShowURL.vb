''' <summary>
''' Shows a small form titled with the assembly name whose two buttons are centred as a pair at
''' construction; one opens a download page in the default browser, the other closes the form.
''' </summary>
Public Class ShowURL
    ''' <summary>
    ''' Pixel gap between the buttons, counted in the centring width.
    ''' </summary>
    Const spc As Integer = 5

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Init()
    End Sub
    ''' <summary>
    ''' 初期化
    ''' </summary>
    Private Sub Init()
        '-------------------------------
        'フォームのアイコン
        '-------------------------------
        Me.Icon = My.Resources.SCIcon()
        '-------------------------------
        'フォームのタイトルをAssemblyNameとする
        '-------------------------------
        Me.Text = My.Application.Info.AssemblyName

        Dim w As Integer = Me.ClientSize.Width
        Dim w1 As Integer = btOpen.Width
        Dim w2 As Integer = btEnd.Width
        ' For example, a client width of 300 and two 75-pixel buttons give 150 - 77.5 = 72.5,
        ' which CInt rounds to even, giving 72.
        Dim lft As Integer = CInt(w / 2 - ((w1 + spc + w2) / 2))
        btOpen.Location = New Point(lft, btOpen.Location.Y)
        btEnd.Location = New Point(btOpen.Right + spc, btOpen.Location.Y)
    End Sub

    Private Sub btOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOpen.Click
        System.Diagnostics.Process.Start("https://www.example-soft.example/download.html")
    End Sub

    Private Sub btEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btEnd.Click
        Me.Close()
    End Sub
End Class
