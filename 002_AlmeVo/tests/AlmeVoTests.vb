Imports System.IO
Imports System.Reflection

' Each job of AlmeVo.exe, started as the program is started: mono bin/AlmeVo.exe <mode>,<pass>,<serial>,<appId>,<appName>.
' Where the program opens windows, it runs instead inside this test assembly started as an exe (Child.Main),
' which prints the type and title of each window it opens and closes it.
Public Class AlmeVoTests

    Private Shared ReadOnly Bin As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "bin"))

    Private Shared Function Run(ByVal exe As String, ByVal args As String, ByRef output As String) As Integer
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            Dim errors = p.StandardError.ReadToEndAsync()
            ' Mono's WinForms may warn on stderr that X took no locale modifiers; that is no output of the program.
            output = p.StandardOutput.ReadToEnd() & errors.Result.Replace("Could not set X locale modifiers" & vbLf, "")
            If Not p.WaitForExit(60000) Then p.Kill()
            Return p.ExitCode
        End Using
    End Function

    ' Runs bin/AlmeVo.exe; it writes nothing, so any output is an unhandled exception.
    Private Shared Function RunAlmeVo(ByVal args As String) As Integer
        Dim output As String = Nothing
        Dim code As Integer = Run(Path.Combine(Bin, "AlmeVo.exe"), args, output)
        Assert.Equal("", output)
        Return code
    End Function

    Private Shared Function RunChild(ByVal args As String, ByRef output As String) As Integer
        Return Run(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AlmeVo.Tests.exe"), args, output)
    End Function

    <Fact>
    Public Sub Mode1_EndsWithoutLicence_AfterHaspReportsNoKey()
        Dim output As String = Nothing
        Assert.Equal(0, RunChild("1,false,12,7,App", output))
        ' HaspCode reports the missing dongle driver, then that no HASP key was found.
        Assert.Equal(2, Split(output, "MessageBoxForm App Ver.1.00").Length - 1)
    End Sub

    <Fact>
    Public Sub Mode3_RefusesWithoutLocalLicence()
        Assert.Equal(1, RunAlmeVo("3,false,12,7,App"))
    End Sub

    <Fact>
    Public Sub OtherMode_EndsWithoutLicence()
        Assert.Equal(0, RunAlmeVo("2,true,12,7,App"))
    End Sub

    <Fact>
    Public Sub TooFewFields_EndQuietly()
        Assert.Equal(0, RunAlmeVo("1,false,12,7"))
    End Sub

    <Fact>
    Public Sub Registration2_OpensShowURL()
        Dim output As String = Nothing
        Assert.Equal(0, RunChild("1,false,12,7,App 2", output))
        Assert.StartsWith("ShowURL ", output)
        Assert.Single(Split(output.Trim(), vbLf))
    End Sub

    <Fact>
    Public Sub Registration2_WithPassTrue_OpensNothing()
        Dim output As String = Nothing
        Assert.Equal(0, RunChild("1,TRUE,12,7,App 2", output))
        Assert.Equal("", output)
    End Sub

End Class

Public Module Child

    ' Started by the tests above as "AlmeVo.Tests.exe <AlmeVo's argument> [registration answer]": gives the
    ' licence service stand-in that answer, then runs AlmeVo.exe's Main from bin/ under this command line.
    <STAThread>
    Public Sub Main(ByVal args() As String)
        If args.Length > 1 Then ClientDll.SetAppInfoRetCode = CInt(args(1))
        Dim seen As New List(Of Form)
        AddHandler Application.Idle,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso Not seen.Contains(f) Then
                        seen.Add(f)
                        Console.WriteLine(f.GetType().Name & " " & f.Text)
                        f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                        Exit For
                    End If
                Next
            End Sub
        Dim bin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "bin")
        ' AlmeVo's own libraries (System.Resources.Extensions for its icons) are found beside it, as when it is started.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e) Assembly.LoadFrom(Path.Combine(bin, New AssemblyName(e.Name).Name & ".dll"))
        Assembly.LoadFrom(Path.Combine(bin, "AlmeVo.exe")).EntryPoint.Invoke(Nothing, Nothing)
    End Sub

End Module
