' Main reads the first command-line argument as a comma-separated list of fields and acts only
' when there are at least five. It finds VerInfo.exe beside the executable, reads its file
' version, and passes that version, the license number and the application name to
' ScnpHaspCodeSetAppInfo. When setup returns -1, the first field picks the action: check an option
' license and exit with a code built from the sequence number, run a local license check that
' exits with 0 or 1, or acquire the license and then release it in most cases. When setup returns
' 2 and the pass flag is not "true", a ShowURL dialog is shown. Once the version file is found,
' the process ends through Environment.Exit.
Imports System.IO
Imports System.Reflection
Imports SCNPTools
Imports ClientDll
Imports CommonTools
Module AlmeVo
    ''' <summary>
    ''' Holds the application name from the fifth field, which is also used as the message box
    ''' caption.
    ''' </summary>
    Friend apn As String

    ''' <summary>
    ''' アプリケーションのコントロールのエントリーポイント
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread>
    Public Sub Main()
        Dim exeAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim ExePath As String = exeAssembly.Location.ToString()
        ' Keeps the trailing backslash (slash on Linux) so the folder can be searched directly for files.
        Dim exeFullPath As String = ExePath.Substring(0, ExePath.LastIndexOfAny("\/") + 1)
        Dim commandLine As String()
        Dim commandAra As String()
        '実行ファイル
        '(参照：VerInfoとScnpCheck）
        Dim SCNPtargetfiles As String = ""
        Dim fvi As System.Diagnostics.FileVersionInfo
        Dim i As Integer = 0
        commandLine = System.Environment.GetCommandLineArgs

        ' Element 0 of GetCommandLineArgs is the program path, so only element 1 is parsed and any
        ' later arguments are ignored.
        If Not commandLine.Length = 1 Then
            commandAra = commandLine(1).Split(","c)
            ' With fewer than five fields Main returns without doing anything, which keeps the
            ' reads up to index 4 in range.
            If commandAra.Length >= 5 Then
                '1.ライセンスチェックかどうか
                '2.pass
                '3.連番
                '4.ライセンスの連番
                '5,6,7,8名称
                Dim LicenceCheck As String
                Dim Pass As String
                Dim Renban As String
                Dim licenceRet As Integer
                Dim Retflag As Integer
                Dim retLicenceRenban As Integer
                Dim msgtitle As String
                Dim msgtext As String
                'バージョン情報の取得
                For Each chk As String In Directory.GetFiles(exeFullPath)
                    If chk.Contains("VerInfo.exe") Then
                        SCNPtargetfiles = chk
                        Exit For
                    End If
                Next
                ' Without a version file there is nothing to read a version from, so the program
                ' returns silently.
                If Not File.Exists(SCNPtargetfiles) Then
                    Exit Sub
                End If

                fvi = FileVersionInfo.GetVersionInfo(SCNPtargetfiles)
                'パラメータの取得
                LicenceCheck = commandAra(i)

                ' The index i steps through fields 0 to 4 in order: mode, pass flag, sequence
                ' number, license number and name.
                i += 1
                Pass = commandAra(i)

                i += 1
                ' Lower-casing lets "TRUE" or "True" pass the later comparisons with "true".
                Pass = Pass.ToLower

                Renban = commandAra(i)
                i += 1
                ' If the license number is not numeric, TryParse leaves licenceRet at 0.
                Integer.TryParse(commandAra(i), licenceRet)
                i += 1

                apn = commandAra(i)
                i += 1
                msgtitle = "AlmeVo"
                msgtext = "AlmeVo.exe"
                '環境変数取得
                Retflag = ScnpHaspCodeSetAppInfo(licenceRet, apn, fvi.FileMajorPart, fvi.FileMinorPart, fvi.FilePrivatePart, False, exeFullPath, msgtitle, msgtext, True)

                ' Return values other than -1 and 2 skip both branches and reach the exit with
                ' code 0.
                If Retflag = -1 Then

                    'ライセンス確認
                    Select Case LicenceCheck
                        Case "1"

                            'モジュールの起動
                            '認証処理
                            Call ScnpHaspCodeSetOptionName(1, "SIRBIM 差分インポート", 0)


                            Dim licenecseck As Boolean

                            'ライセンスのチェックを行う
                            If ScnpFlag = True Then

                                'ライセンス確認（通常）
                                licenecseck = ScnpHaspCodeGetLicense(False)
                                If GetLicenseRetCode = -101 Then
                                    licenecseck = ScnpHaspCodeGetLicense(False)
                                End If

                            Else
                                'ライセンス確認（通常）
                                licenecseck = ScnpHaspCodeGetLicense(False)
                            End If

                            If licenecseck = True Then

                                'オプションのライセンスがあれば１を返す
                                '戻り値＝連番＋ライセンス有無
                                Dim retLicense As Integer
                                Dim retAppCode As Integer


                                retLicense = If(ScnpHaspCodeCheckOption(1, False), 1, 0)


                                ' The exit here happens only when the sequence field, which is the
                                ' same field as Renban, parses as an integer.
                                If Integer.TryParse(commandAra(2), retLicenceRenban) Then

                                    ' For example, Renban "12" with the option present gives
                                    ' "121", so the exit code is 121. If the joined text overflows
                                    ' Integer, retAppCode stays 0.
                                    Integer.TryParse(String.Format("{0}{1}", Renban, retLicense), retAppCode)

                                    System.Environment.Exit(retAppCode)
                                End If

                            ElseIf GetLicenseRetCode = -52 Then
                                'ライセンス確認でエラー
                                'アップデート中の場合
                                MessageBox.Show("ライブアップデート終了後、再度実行してください", apn)


                            End If

                        Case "3"
                            '認証処理
                            Dim checkversion As Short
                            ' For example, version 3.5 gives 3 * 100 + 5 = 305. A major part above
                            ' 327 overflows Short and throws.
                            checkversion = CShort(fvi.FileMajorPart * 100) + CShort(fvi.FileMinorPart)
                            If SCNPTools.Func.LocalLicenseCheck(CUShort(licenceRet), checkversion) = True Then
                                System.Environment.Exit(0)
                            Else
                                System.Environment.Exit(1)
                            End If
                            Exit Sub

                        Case Else
                            Dim licenecseck As Boolean

                            'ライセンスのチェックを行う
                            If ScnpFlag = True Then

                                licenecseck = ScnpHaspCodeGetLicense(True)
                                ' The license is kept only when this return code comes with pass
                                ' "true". In every other case it is released.
                                If GetLicenseRetCode = -101 And Pass = "true" Then


                                Else

                                    'もどす(アップデート以外）
                                    scnpReleaceLIcense(False)

                                End If

                            End If

                    End Select

                ElseIf Retflag = 2 Then

                    ' The pass flag suppresses the version-up dialog.
                    If Not Pass = "true" Then
                        'バージョンアップチェック
                        Dim showurlForm As New ShowURL
                        showurlForm.ShowDialog()
                        showurlForm.Dispose()
                    End If
                End If

                ' This ends every path that reaches it with code 0, whatever the license outcome.
                System.Environment.Exit(0)

            End If
        End If

    End Sub

End Module
