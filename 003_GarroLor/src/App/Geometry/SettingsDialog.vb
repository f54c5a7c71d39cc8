Imports GarroLor

Namespace App.Geometry
Partial Friend Class SettingsDialog
    Inherits System.Windows.Forms.Form

    Friend Precedent As Integer
    Friend BasicDatum As Integer
    Friend StructData As Integer
    Friend IW_NoData As Integer
    ''' <summary>
    ''' The chosen job database. It stays empty unless OK is pressed with a path in the box.
    ''' </summary>
    Friend DBFile As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ' 参照：前回のフォルダから選ぶ
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using dlg As New OpenFileDialog()
            dlg.Filter = "物件ファイル (*" & BasicTool.DatabaseExtension & ")|*" & BasicTool.DatabaseExtension & "|すべてのファイル (*.*)|*.*"
            dlg.InitialDirectory = BasicTool.DataPath
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                TextBox1.Text = dlg.FileName
            End If
        End Using
    End Sub

    ' OK
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        DBFile = TextBox1.Text
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
