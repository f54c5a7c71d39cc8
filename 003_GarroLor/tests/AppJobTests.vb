Imports System.Data.SQLite
Imports System.IO
Imports System.Text
Imports GarroLor

' A job database written and read through GarroLor's Database code, and each job of App.exe started as the README
' starts it: MONO_IOMAP=all mono App.exe <code>:<payload>, in a folder of its own that is also its HOME (the settings
' XML goes under HOME/.config). Where a job opens a window, it runs instead inside this test assembly started as an
' exe (Child.Main), which answers the window through its controls.
Public Class AppJobTests
    Implements IDisposable

    ' This assembly's folder (tests/bin) and the program's (bin).
    Private Shared ReadOnly Here As String = Path.GetDirectoryName(GetType(AppJobTests).Assembly.Location)
    Private Shared ReadOnly Bin As String = Path.GetFullPath(Path.Combine(Here, "..", "..", "..", "bin"))

    ' The folder each test runs in.
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' Runs exe with args in dir and fails on a non-zero exit or a hang. answer goes to Child.Main.
    Private Shared Sub Run(ByVal exe As String, ByVal args As String, ByVal dir As String, Optional ByVal answer As String = Nothing)
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args)
        info.UseShellExecute = False
        info.WorkingDirectory = dir
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("HOME") = dir
        info.EnvironmentVariables("TMPDIR") = Path.Combine(dir, "temp")
        info.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        If answer IsNot Nothing Then info.EnvironmentVariables("CHILD_ANSWER") = answer
        Using p As Process = Process.Start(info)
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then p.Kill()
            Assert.True(p.HasExited AndAlso p.ExitCode = 0, output.Result & errors.Result)
        End Using
    End Sub

    Private Sub RunApp(ByVal args As String)
        Run(Path.Combine(Bin, "App.exe"), args, Dir)
    End Sub

    Private Sub RunChild(ByVal args As String, ByVal answer As String)
        Run(Path.Combine(Here, "GarroLor.Tests.exe"), args, Dir, answer)
    End Sub

    <Fact>
    Public Sub S1_Ok_WritesChosenFileAndSavesItsFolder()
        Dim chosen As String = Path.Combine(Dir, "物件", "job1.sirDB")
        RunChild("S1:out.txt/1 2 3 4", chosen)
        ' Shift_JIS, no newline.
        Assert.Equal(Encoding.GetEncoding("shift_jis").GetBytes(chosen), File.ReadAllBytes(Path.Combine(Dir, "out.txt")))
        Dim info As XDocument = XDocument.Load(Path.Combine(Dir, ".config", "SSCSIRBIMv1", "Data.Info.AC26.xml"))
        Assert.Equal(Path.Combine(Dir, "物件"), info.Root.Element("DataPath").Value)
    End Sub

    <Fact>
    Public Sub S1_Cancel_WritesEmptyFile()
        RunChild("S1:out.txt/1 2 3 4", Nothing)
        Assert.Equal(0, New FileInfo(Path.Combine(Dir, "out.txt")).Length)
    End Sub

    <Fact>
    Public Sub JobTables_ReadBackAsWritten_AndKeyed()
        Dim job As String = Path.Combine(Dir, "job.sirDB")
        SmallJob.Write(job)
        Assert.True(JobData.ReadAllJobData(job))
        Assert.Equal({1, 1, 1}, {JobData.Nspx, JobData.Nspy, JobData.Nspz})
        Assert.Equal({6000.0, 5000.0, 3500.0}, {JobData.SpanTX(1), JobData.SpanTY(1), JobData.SpanTZ(1)})
        Assert.Equal("Y2", JobData.JikuName.Yname(2))
        Assert.Equal({6000.0, 5000.0, 3500.0}, {JobData.KeiNode(7).PosiX, JobData.KeiNode(7).PosiY, JobData.KeiNode(7).PosiZ})
        Assert.Equal({4, 8}, {UBound(JobData.CChai), JobData.CChai(4).TNodeID})
        Assert.Equal({8, 5}, {JobData.GGhai(4).SNodeID, JobData.GGhai(4).ENodeID})
        Assert.Equal(1000.0, JobData.CCCSTA(1).DX)
        Assert.Equal("FG0", JobData.FGGSTA(1).Fugo)
        Assert.Throws(Of SQLiteException)(Function() ReadWithoutPassword(job, "SELECT count(*) FROM sqlite_master"))
    End Sub

    <Fact>
    Public Sub S2_Ok_WritesResultAndChoices()
        SmallJob.Write(Path.Combine(Dir, "job.sirDB"))
        RunChild("S2:out.txt/job.sirDB/1 2 3 4", "")
        Dim lines As String() = File.ReadAllLines(Path.Combine(Dir, "out.txt"), Encoding.GetEncoding("shift_jis"))
        Assert.Equal(45, lines.Length)
        Assert.Equal("1", lines(0))
        ' The axis pickers run over the whole grid (X1-X2, Y1-Y2, 1FL-2FL), and select all checks just the
        ' members found in the job: 柱 (6) and 大梁 (8).
        Assert.Equal("010101", String.Join("", lines, 2, 6))
        Assert.Equal("0000010100000", String.Join("", lines, 8, 13))
    End Sub

    <Fact>
    Public Sub S3_TurnsKeyedCopyIntoPlainFile()
        Dim job As String = Path.Combine(Dir, "job.sirDB")
        Using cn As New SQLiteConnection("data source=" & job & ";password=YOUR_DB_PASSWORD")
            cn.Open()
            Dim cm As New SQLiteCommand(cn) With {.CommandText = "CREATE TABLE T (V INTEGER); INSERT INTO T VALUES (42)"}
            cm.ExecuteNonQuery()
        End Using
        ' Mono parses the arguments as a shell does: "\\" gives one backslash, so S3 gets the folder ".\tmp\".
        RunApp("S3:job.sirDB/.\\tmp\\")
        Assert.Equal({"OK"}, File.ReadAllLines(Path.Combine(Dir, "tmp", "ReadResult")))
        ' The copy now opens without a password; the job itself still does not.
        Assert.Equal(42L, ReadWithoutPassword(Path.Combine(Dir, "tmp", "Temp.db"), "SELECT V FROM T"))
        Assert.Throws(Of SQLiteException)(Function() ReadWithoutPassword(job, "SELECT V FROM T"))
    End Sub

    Private Shared Function ReadWithoutPassword(ByVal file As String, ByVal sql As String) As Object
        Using cn As New SQLiteConnection("data source=" & file)
            cn.Open()
            Return New SQLiteCommand(cn) With {.CommandText = sql}.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub S4_DeletesFolder()
        Directory.CreateDirectory(Path.Combine(Dir, "tmp", "sub"))
        File.WriteAllText(Path.Combine(Dir, "tmp", "sub", "a.txt"), "a")
        RunApp("S4:tmp")
        Assert.False(Directory.Exists(Path.Combine(Dir, "tmp")))
    End Sub

End Class

Public Module Child

    ' Started by the tests above as "GarroLor.Tests.exe <App.exe's argument>", with CHILD_ANSWER set or not: runs
    ' App.exe's Main under this command line. S1's dialog gets CHILD_ANSWER as its file and OK, or Cancel without it.
    ' S2's, once its job is loaded, gets all members found in the job selected and OK.
    <STAThread>
    Public Sub Main()
        Dim answer As String = Environment.GetEnvironmentVariable("CHILD_ANSWER")
        Dim answered As New List(Of Form)
        AddHandler Application.Idle,
            Sub()
                For Each f As Form In Application.OpenForms
                    If Not f.Visible OrElse answered.Contains(f) Then Continue For
                    Dim find = Function(name As String) f.Controls.Find(name, True)(0)
                    Select Case f.GetType().Name
                        Case "SettingsDialog"
                            answered.Add(f)
                            If answer Is Nothing Then
                                DirectCast(find("Button3"), Button).PerformClick()
                            Else
                                find("TextBox1").Text = answer
                                DirectCast(find("Button2"), Button).PerformClick()
                            End If
                        Case "GaugeForm2"
                            If find("TextBox1").Text <> "" AndAlso find("Button4").Enabled AndAlso Not find("GaugeBox").Visible Then
                                answered.Add(f)
                                DirectCast(find("Button2"), Button).PerformClick()
                                DirectCast(find("Button4"), Button).PerformClick()
                            End If
                    End Select
                    Exit For
                Next
            End Sub
        GetType(GarroLor.Database).Assembly.EntryPoint.Invoke(Nothing, Nothing)
    End Sub

End Module
