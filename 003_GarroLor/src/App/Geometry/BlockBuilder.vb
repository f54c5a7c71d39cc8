' Runs as a command-line helper that reads a two-character mode and its arguments, does one job,
' and reports back through files. S1 and S2 show a dialog and write the user's choices to an
' output file in Shift_JIS. S3 copies a SQLite file into a fresh temporary folder and changes its
' password. S4 deletes a folder. ExportReadProgress recreates a folder, loads job data into shared
' GarroLor state, and runs the JobFileWriter exporters in a fixed order. The file jobs end by
' writing a "ReadResult" file containing "OK", so a caller can poll for it.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite


Namespace App.Geometry
Partial Module BlockBuilder
    Private CellGrid(,,) As Integer
    Private Const MaxSlots As Integer = 32

    Public SSC_DetailArray As GarroLor.FileFormat.Detail3DArrayxStructure()


    '-------------------------------------------------------------------
    <STAThread>
    Sub Main()

        Dim i As Integer

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim cL As String()
        cL = System.Environment.GetCommandLineArgs()

        ' Launched with no arguments, the program does nothing. The first argument must hold at
        ' least three characters or the Substring calls below throw.
        If cL.Length = 1 Then
            Exit Sub
        End If

        ' The first two characters select the mode, and everything after the third character is
        ' the payload. The separator character itself is skipped and never checked.
        Dim S As String = cL(1).Substring(0, 2)
        Dim DBPath As String = cL(1).Substring(3)
        ' Windows splits the command line on spaces, so any later arguments are joined back with
        ' single spaces. For example, "S1:out.txt/1" "2" "3" "4" gives the payload "out.txt/1 2 3
        ' 4".
        For i = 2 To cL.Count - 1
            DBPath = DBPath + " " + cL(i)
        Next

        ' An unknown mode matches no case, and the program exits without output.
        Select Case S
            Case "S1"
                ' The payload is split on "/" into positional parts, so no part may contain "/".
                ' Too few parts makes the indexing throw.
                Dim B() As String = DBPath.Split("/"c)
                ShowSettingsAndSave(B(0), B(1))

            Case "S2"
                Dim B() As String = DBPath.Split("/"c)
                ShowDetailAndSave(B(0), B(1), B(2))

            Case "S3"
                Dim B() As String = DBPath.Split("/"c)
                PrepareSqliteCopy(B(0), B(1))

            Case "S4"
                DeleteFolder(DBPath)

        End Select

    End Sub


    ''' <summary>
    ''' Shows the settings dialog seeded with four integers and writes the chosen database path to
    ''' OutFile. Params must be at least four space-separated integers, or the indexing or CInt
    ''' throws.
    ''' </summary>
    Private Sub ShowSettingsAndSave(ByVal OutFile As String, ByVal Params As String)

        ' The default is an empty string, so a dialog closed without a choice still produces an
        ' output file, just an empty one.
        Dim DbFile As String = ""

        Dim B As String() = Params.Split(" "c)

        Dim Frm As New SettingsDialog() With {
            .Precedent = CInt(B(0)),
            .BasicDatum = CInt(B(1)),
            .StructData = CInt(B(2)),
            .IW_NoData = CInt(B(3))
        }
        Frm.StartPosition = FormStartPosition.Manual ' 起動位置開始
        ' This second assignment overrides the Manual setting above, so the dialog opens centred.
        Frm.StartPosition = FormStartPosition.CenterScreen ' 中央配置
        Frm.ShowDialog()
        If (Frm.DBFile <> "") Then
            DbFile = Frm.DBFile
            ' A chosen path also sets the shared data directory to that file's folder.
            GarroLor.BasicTool.DataPath = System.IO.Path.GetDirectoryName(DbFile)
        End If

        ' 後始末 
        Frm.Dispose()

        ' The second argument, False, overwrites any earlier output. The caller has to read it
        ' back as Shift_JIS.
        Dim sw As New System.IO.StreamWriter(OutFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw.Write(DbFile)
        sw.Close()

    End Sub
    ''' <summary>
    ''' Shows the detail dialog for the job file DBFile, seeded with four integers from Params. It
    ''' then writes the dialog's result code and detail values to OutFile, one value per line.
    ''' </summary>
    Private Sub ShowDetailAndSave(ByVal OutFile As String, ByVal DBFile As String, ByVal Params As String)

        Dim B As String() = Params.Split(" "c)

        Dim V2 As New GaugeForm2() With {
            .JobFilePath = DBFile,
            .Precedent = CInt(B(0)),
            .BasicDatum = CInt(B(1)),
            .StructData = CInt(B(2)),
            .IW_NoData = CInt(B(3))
        }
        V2.StartPosition = FormStartPosition.Manual
        ' A fresh DetailData is created before showing the dialog, so the writes below never read
        ' Nothing, even if the form never fills it.
        V2.Detail = New GaugeForm2.DetailData()
        ' Starts the result code at 0 so a closed dialog that never sets it still reports 0.
        V2.ResultCode = 0
        V2.StartPosition = FormStartPosition.CenterScreen
        V2.ShowDialog()

        Dim sw As New System.IO.StreamWriter(OutFile, False, System.Text.Encoding.GetEncoding("shift_jis"))

        ' The line order here is the file format. The reader depends on positions, so adding,
        ' removing or reordering lines shifts every later value.
        sw.WriteLine(V2.ResultCode)
        sw.WriteLine(V2.Detail.Precedent)
        sw.WriteLine(V2.Detail.BasicDatum)
        sw.WriteLine(V2.Detail.JiyuuMado)
        sw.WriteLine(V2.Detail.hngZ)
        sw.WriteLine(V2.Detail.SrcEckErckr)
        sw.WriteLine(V2.Detail.Slb2Way)
        sw.WriteLine(V2.Detail.MltSrcObjct)
        ' Only indices 1 to 13 of Wlpp are written, and index 0 is skipped.
        sw.WriteLine(V2.Detail.Wlpp(1))
        sw.WriteLine(V2.Detail.Wlpp(2))
        sw.WriteLine(V2.Detail.Wlpp(3))
        sw.WriteLine(V2.Detail.Wlpp(4))
        sw.WriteLine(V2.Detail.Wlpp(5))
        sw.WriteLine(V2.Detail.Wlpp(6))
        sw.WriteLine(V2.Detail.Wlpp(7))
        sw.WriteLine(V2.Detail.Wlpp(8))
        sw.WriteLine(V2.Detail.Wlpp(9))
        sw.WriteLine(V2.Detail.Wlpp(10))
        sw.WriteLine(V2.Detail.Wlpp(11))
        sw.WriteLine(V2.Detail.Wlpp(12))
        sw.WriteLine(V2.Detail.Wlpp(13))
        sw.WriteLine(V2.Detail.VrBndSp)
        sw.WriteLine(V2.Detail.SettingU)
        sw.WriteLine(V2.Detail.SettingReach)
        sw.WriteLine(V2.Detail.CurveKind3)
        sw.WriteLine(V2.Detail.SettingReach0)
        sw.WriteLine(V2.Detail.SettingF)
        sw.WriteLine(V2.Detail.SettingG)
        sw.WriteLine(V2.Detail.WallY)
        sw.WriteLine(V2.Detail.WallK)
        sw.WriteLine(V2.Detail.SettingUG)
        sw.WriteLine(V2.Detail.SettingUH)
        sw.WriteLine(V2.Detail.SettingUI)
        sw.WriteLine(V2.Detail.WallJ)
        sw.WriteLine(V2.Detail.SettingUJ)
        sw.WriteLine(V2.Detail.WakuRate)
        ' Wp and hnsr each contribute indices 1 to 4, again without index 0.
        sw.WriteLine(V2.Detail.Wp(1))
        sw.WriteLine(V2.Detail.Wp(2))
        sw.WriteLine(V2.Detail.Wp(3))
        sw.WriteLine(V2.Detail.Wp(4))
        sw.WriteLine(V2.Detail.hnsr(1))
        sw.WriteLine(V2.Detail.hnsr(2))
        sw.WriteLine(V2.Detail.hnsr(3))
        sw.WriteLine(V2.Detail.hnsr(4))
        sw.WriteLine(V2.Detail.HoseiBouAutoFlg)

        sw.Close()
        ' 後始末
        V2.Dispose()

    End Sub

    ''' <summary>
    ''' ChildPath is joined with the file name by plain string concatenation, so it must end with a
    ''' directory separator.
    ''' </summary>
    Private Sub ExportReadProgress(ByVal ReadFile As String, ByVal ChildPath As String)
        Dim ReadComp As String = ChildPath + "ReadResult"

        ' Any earlier export in ChildPath is deleted permanently before a new one starts. That
        ' way, stale files or an old ReadResult are never mistaken for current output.
        If System.IO.Directory.Exists(ChildPath) Then
            My.Computer.FileSystem.DeleteDirectory(ChildPath, FileIO.UIOption.OnlyErrorDialogs,
                                                   FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.DoNothing)
        End If
        System.IO.Directory.CreateDirectory(ChildPath)
        Application.DoEvents()


        ' A missing source file leaves an empty folder with no ReadResult file, which the caller
        ' can tell apart from success.
        If Not System.IO.File.Exists(ReadFile) Then
            Exit Sub
        End If


        ' Index 0 is unused. Indices 1 to 28 pair one progress message with one stage, and each
        ' writer below gets its stage number as an index into both arrays.
        Dim msg(28) As String
        Dim pCntMax(28) As Integer
        Dim i As Integer

        pCntMax(1) = 0
        msg(1) = "データ確認中"
        pCntMax(2) = 0
        msg(2) = "データ確認中（建物概要）"
        pCntMax(3) = 0
        msg(3) = "データ確認中（スパン長）"
        pCntMax(4) = 0
        msg(4) = "データ確認中（通り軸名）"
        pCntMax(5) = 0
        msg(5) = "データ確認中（節点座標）"
        pCntMax(6) = 0
        msg(6) = "データ確認中（基礎定義）"
        pCntMax(7) = 0
        msg(7) = "データ確認中（杭定義）"
        pCntMax(8) = 0
        msg(8) = "データ確認中（根巻定義）"
        pCntMax(9) = 0
        msg(9) = "データ確認中（基礎柱定義）"
        pCntMax(10) = 0
        msg(10) = "データ確認中（柱定義）"
        pCntMax(11) = 0
        msg(11) = "データ確認中（間柱定義）"
        pCntMax(12) = 0
        msg(12) = "データ確認中（梁定義）"
        pCntMax(13) = 0
        msg(13) = "データ確認中（小梁定義）"
        pCntMax(14) = 0
        msg(14) = "データ確認中（壁定義）"
        pCntMax(15) = 0
        msg(15) = "データ確認中（ブレース定義）"
        pCntMax(16) = 0
        msg(16) = "データ確認中（スラブ定義）"
        pCntMax(17) = 0
        msg(17) = "データ確認中（基礎配置）"
        pCntMax(18) = 0
        msg(18) = "データ確認中（根巻配置）"
        pCntMax(19) = 0
        msg(19) = "データ確認中（基礎柱配置）"
        pCntMax(20) = 0
        msg(20) = "データ確認中（柱配置）"
        pCntMax(21) = 0
        msg(21) = "データ確認中（間柱配置）"
        pCntMax(22) = 0
        msg(22) = "データ確認中（梁配置）"
        pCntMax(23) = 0
        msg(23) = "データ確認中（小梁配置）"
        pCntMax(24) = 0
        msg(24) = "データ確認中（壁配置）"
        pCntMax(25) = 0
        msg(25) = "データ確認中（雑壁配置）"
        pCntMax(26) = 0
        msg(26) = "データ確認中（ブレース配置）"
        pCntMax(27) = 0
        msg(27) = "データ確認中（スラブ配置）"
        pCntMax(28) = 0
        msg(28) = "データ確認中（躯体モデル）"

        GarroLor.BasicTool.GaugeProgress.GaugeShow(msg, Nothing)

        GarroLor.BasicTool.GaugeProgress.GaugePercent(pCntMax(1), msg(1))
        ' JobName and JobFile are set before ReadAllJobData, which loads into shared state that
        ' every writer below reads. This order has to be kept.
        GarroLor.BasicTool.JobName = System.IO.Path.GetFileNameWithoutExtension(ReadFile)
        GarroLor.BasicTool.JobFile = ReadFile
        GarroLor.JobData.ReadAllJobData("", "", 0, -1)
        pCntMax(1) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(pCntMax(1), msg(1))

        ' The writers run in the same order as the messages, one stage each, from 2 to 28.
        JobFileWriter.WriteKei001File(ChildPath, 2, msg, pCntMax)
        JobFileWriter.WriteKei002Spans(ChildPath, 3, msg, pCntMax)
        JobFileWriter.WriteAxisNamesFile(ChildPath, 4, msg, pCntMax)
        JobFileWriter.WriteNodeFile(ChildPath, 5, msg, pCntMax)
        JobFileWriter.WriteFffStaFile(ChildPath, 6, msg, pCntMax)
        JobFileWriter.WriteKuiStaFile(ChildPath, 7, msg, pCntMax)
        JobFileWriter.WriteNnnStaFile(ChildPath, 8, msg, pCntMax)
        JobFileWriter.WriteFccStaFile(ChildPath, 9, msg, pCntMax)
        JobFileWriter.WriteCccStaFile(ChildPath, 10, msg, pCntMax)
        JobFileWriter.WritePppStaFile(ChildPath, 11, msg, pCntMax)
        JobFileWriter.WriteGirderStaFiles(ChildPath, 12, msg, pCntMax)
        JobFileWriter.WriteBeamStaFiles(ChildPath, 13, msg, pCntMax)
        JobFileWriter.WriteWwwStaFiles(ChildPath, 14, msg, pCntMax)
        JobFileWriter.WriteBraStaFile(ChildPath, 15, msg, pCntMax)
        JobFileWriter.WriteSssStaFile(ChildPath, 16, msg, pCntMax)
        JobFileWriter.WriteFffHaiFile(ChildPath, 17, msg, pCntMax)
        JobFileWriter.WriteNnnHaiFile(ChildPath, 18, msg, pCntMax)
        JobFileWriter.WriteFccHaiFile(ChildPath, 19, msg, pCntMax)
        JobFileWriter.WriteCccHaiFile(ChildPath, 20, msg, pCntMax)
        JobFileWriter.WritePppHaiFile(ChildPath, 21, msg, pCntMax)
        JobFileWriter.WriteGggHaiFile(ChildPath, 22, msg, pCntMax)
        JobFileWriter.WriteBbbHaiFile(ChildPath, 23, msg, pCntMax)
        JobFileWriter.WriteWwwHaiFile(ChildPath, 24, msg, pCntMax)
        JobFileWriter.WriteXwwHaiFile(ChildPath, 25, msg, pCntMax)
        JobFileWriter.WriteBraHaiFile(ChildPath, 26, msg, pCntMax)
        JobFileWriter.WriteSssHaiFile(ChildPath, 27, msg, pCntMax)
        JobFileWriter.WritePolyDataFile(ChildPath, 28, msg, pCntMax)

        ' Once every writer has returned, all stages are forced to 100 so the gauge shows
        ' completion before it closes.
        For i = 1 To UBound(pCntMax)
            pCntMax(i) = 100
        Next

        GarroLor.BasicTool.GaugeProgress.GaugePercent(pCntMax(1), msg(1))
        GarroLor.BasicTool.GaugeProgress.GaugeClose()

        ' The marker file is written last, so its presence means every export step finished.
        Dim sw As New System.IO.StreamWriter(ReadComp, False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw.WriteLine("OK")
        sw.Close()


    End Sub


    ''' <summary>
    ''' The deletion is permanent and skips the recycle bin. A missing folder is not an error, and
    ''' cancelling does not throw.
    ''' </summary>
    Private Sub DeleteFolder(ByVal ChildPath As String)
        If System.IO.Directory.Exists(ChildPath) Then
            My.Computer.FileSystem.DeleteDirectory(ChildPath, FileIO.UIOption.OnlyErrorDialogs,
                                                   FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.DoNothing)
        End If
    End Sub

    ''' <summary>
    ''' Works only on a copy of ReadFile inside a freshly recreated TmpPath, so the source file
    ''' itself is never opened. As above, TmpPath needs a trailing separator.
    ''' </summary>
    Private Sub PrepareSqliteCopy(ByVal ReadFile As String, ByVal TmpPath As String)

        Dim ReadComp As String = TmpPath + "ReadResult"
        Dim TmpSQL As String = TmpPath + "Temp.db"

        If System.IO.Directory.Exists(TmpPath) Then
            My.Computer.FileSystem.DeleteDirectory(TmpPath, FileIO.UIOption.OnlyErrorDialogs,
                                                   FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.DoNothing)
        End If
        System.IO.Directory.CreateDirectory(TmpPath)
        Application.DoEvents()


        If Not System.IO.File.Exists(ReadFile) Then
            Exit Sub
        End If

        ' The third argument, True, overwrites any earlier Temp.db.
        System.IO.File.Copy(ReadFile, TmpSQL, True)
        Application.DoEvents()

        Dim ConStr As String = String.Format("data source={0};password={1}", TmpSQL, "YOUR_DB_PASSWORD")
        Dim cn As New SQLiteConnection(ConStr)
        cn.Open()
        ' The password change runs inside a transaction on the open connection, and that
        ' transaction is committed before the connection closes.
        Dim cm As New SQLiteCommand With {.Connection = cn, .Transaction = cn.BeginTransaction}

        cn.ChangePassword(String.Empty)
        cm.Transaction.Commit()
        cn.Close()
        cm.Dispose()
        cn.Dispose()
        Application.DoEvents()

        ' "OK" is written only after the connection is closed, so a caller that sees it can open
        ' Temp.db.
        Dim sw As New System.IO.StreamWriter(ReadComp, False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw.WriteLine("OK")
        sw.Close()
        sw.Dispose()
        Application.DoEvents()

    End Sub

End Module
End Namespace
