Imports System.Threading
Imports System.Environment
Imports System.IO

Public Class FrmBrowser
    ''' <summary>
    ''' Set through Q_AutoInstall. A value of 1 makes a successful InstallOrUpgrade skip the success
    ''' message, close the form and return before launching the browser. It also changes the title
    ''' in FrmBrowser_Load. A value of 2 starts Timer1 on the first activation when iProductType is
    ''' not 12.
    ''' </summary>
    Dim iJob As Int16 = 0           '自动任务：0-无, 1: 下载安装, 2:删除临时目录
    Dim nUB As Integer = 0
    ''' <summary>
    ''' Starts at -1 and becomes 2 on the first activation or timer tick, so the auto-start check in
    ''' FrmBrowser_Activated runs once. RunMyAPP sets it back to 1 when the browser executable is
    ''' missing, which lets the next activation run that check again.
    ''' </summary>
    Dim iLoaded As Integer = -1
    ''' <summary>
    ''' Re-entrancy guard shared by Button1_Click and Timer1_Tick. While an install is running, a
    ''' second click returns at once. Application.DoEvents calls inside the install can deliver such
    ''' a click.
    ''' </summary>
    Dim iRun As Int16 = 0
    ''' <summary>
    ''' Set through Q_Install. When it is above 0, DownloadEdgeBrowser skips the online version
    ''' lookup and passes "999" to Check2Upgrade.
    ''' </summary>
    Dim iUpgrade As Int16 = 0
    Dim sURL365 As String = "https://downloads.example/"

    Public WriteOnly Property Q_Install() As Int16
        Set(ByVal Value As Int16)
            iUpgrade = Value
        End Set
    End Property

    ''' <summary>
    ''' The Int32 value is narrowed into the Int16 iJob. A value outside the Int16 range raises an
    ''' OverflowException at assignment.
    ''' </summary>
    Public WriteOnly Property Q_AutoInstall() As Int32
        Set(ByVal Value As Int32)
            iJob = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 only when Sys\TaxBrowser.exe already exists, the running executable's path
    ''' contains "浏览器" and iRunDirectly is above 0. In that case it checks the version, may upgrade,
    ''' and launches the browser. Every other case only relabels Button1 and returns 0.
    ''' </summary>
    Public Function CheckBrowserExists(ByVal iRunDirectly As Int16) As Int16

        sAppName = "ixdaTor.exe"
        sAppFolder = "bravaLix"
        sAppType = "TaxBrowser"

        ' Any stored path that does not end in "bravaLix" is replaced with the default location
        ' derived from the startup folder. FrmBrowser_Load repeats the same check.
        If Not sPath365.EndsWith("bravaLix") Then
            sPath365 = GetDefaultPath365(Application.StartupPath)
        End If

        ' The leading space is only for display. InstallOrUpgrade trims it off before using the
        ' text as a path.
        TextBoxPath.Text = " " & sPath365
        sPath4DB = sPath365 & "\Sys\locales"

        sTarget = sPath365 & "\Sys\" & sAppType & ".exe"
        If My.Computer.FileSystem.FileExists(sTarget) Then
            ' Forces the display-only branch when the executable's path lacks the "浏览器" marker,
            ' whatever the caller passed.
            If Application.ExecutablePath.Contains("浏览器") = False Then iRunDirectly = 0
            If iRunDirectly > 0 Then
                Dim sURL As String = "https://versions.example/Ver12.txt"
                Dim s As String = GetVersionNum(sURL)
                sAppURL = sURL365
                sAppType = "TaxBrowser"
                ' An empty result from GetVersionNum (network failure or timeout) skips the
                ' upgrade check. The existing browser is still launched.
                If Not String.IsNullOrEmpty(s) Then Check2Upgrade(s)
                RunMyAPP()
                CheckBrowserExists = 1
            Else
                Button1.Text = "升级更新"
                CheckBrowserExists = 0
            End If
        Else
            Button1.Text = "下载安装"
            CheckBrowserExists = 0
        End If
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If iRun > 0 Then Exit Sub
        iRun = 1
        If InstallOrUpgrade() > 0 Then Me.Close()
        iRun = 0
    End Sub

    Private Sub ButtonDisk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDisk.Click
        ShowMenu4Disks()
    End Sub

    Private Sub ShowMenu4Disks()
        ' Shows the disk menu with its top-left corner at the button's top-left corner in screen
        ' coordinates.
        With ButtonDisk
            Dim p As New Point(0, 0)
            p = .PointToScreen(p)
            With ContextMenuDisk
                .Show(p)
                .Focus()
            End With
        End With
    End Sub

    Private Sub CToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CToolStripMenuItem.Click
        ' Unlike the D: choice, no directory is created here. InstallOrUpgrade creates it when the
        ' install starts.
        TextBoxPath.Text = " C:\bravaLix"
    End Sub

    Private Sub DToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DToolStripMenuItem.Click
        Dim sD As String = "D:\bravaLix"
        Dim iD As Int16 = 0
        ' The folder is created first, so the path box only changes to D: when the folder exists
        ' or could be made. On failure the exception text is shown and the previous path is kept.
        With My.Computer.FileSystem
            If .DirectoryExists(sD) Then
                iD = 1
            Else
                Try
                    .CreateDirectory(sD)
                    iD = 1
                Catch ex As Exception
                    MsgBox(ex.Message, vbInformation)
                End Try
            End If
        End With

        If iD > 0 Then
            TextBoxPath.Text = " D:\bravaLix"
        End If
    End Sub

    Private Function InstallOrUpgrade() As Int16
        ' The box holds the install root chosen by the user. Trim removes the display space added
        ' by the menu handlers and Load.
        sPath365 = TextBoxPath.Text.Trim

        ProgressBar1.Visible = True
        With ProgressBar1
            .Maximum = 32
            .Value = 1
        End With

        Application.DoEvents()

        ' p is reused below as the counter of the file-move retry loop.
        Dim p As Integer = sPath365.LastIndexOf("\")

        Dim i As Int16 = 0
        Try
            With My.Computer.FileSystem
                ' Creating the root first means a bad drive or a permission error stops the
                ' install here, before anything is copied.
                If Not .DirectoryExists(sPath365) Then
                    .CreateDirectory(sPath365)
                End If
            End With
            i = 1
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
        End Try

        If i = 0 Then
            InstallOrUpgrade = 0
            Exit Function
        End If

        ProgressBar1.Value = 2
        Application.DoEvents()

        If iProductType = 12 Then
            sAppName = "ixdaTor.exe"
        Else
            sAppName = "bravaLix数电发票全能助手.exe"
        End If

        ' The running executable copies itself into the install root under a name chosen by
        ' iProductType, once only. An existing copy is never overwritten.
        sTarget = sPath365 & "\" & sAppName

        With My.Computer.FileSystem
            If Not .FileExists(sTarget) Then .CopyFile(Application.ExecutablePath, sTarget)
        End With

        i = 0

        sPath4Sys = sPath365 & "\Sys"
        sPath4DB = sPath365 & "\db\locales"

        sAppType = "TaxBrowser"
        sTarget = sPath4Sys & "\" & sAppType & ".exe"

        ' The Sys executable path is saved before any download, so it is stored even if the later
        ' steps fail.
        SaveQFSettings(sAppType, sTarget, 2)

        Try

            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath365 & "\db") Then
                    .CreateDirectory(sPath365 & "\db")
                End If
                If Not .DirectoryExists(sPath4DB) Then .CreateDirectory(sPath4DB)
                If Not .DirectoryExists(sPath4Sys) Then .CreateDirectory(sPath4Sys)
            End With
            i = 1
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
            i = 0
        End Try

        If i = 0 Then
            InstallOrUpgrade = 0
            Exit Function
        End If

        ' DownloadEdgeBrowser returns 5 only when every component and TaxBrowser.exe are in place.
        ' Any lower value re-enables the button and ends the install with 0.
        If DownloadEdgeBrowser(sPath365) < 5 Then
            Button1.Enabled = True
            InstallOrUpgrade = 0
            Exit Function
        End If
        Timer1.Enabled = False

        sTarget = sPath4Sys & "\" & sAppType & ".exe"

        With My.Computer.FileSystem
            ' State codes in i: 1 means the directories are ready, 10 means the old backup could
            ' not be deleted, 3 means the new file is downloaded to the backup path, 5 means it is
            ' installed, 7 means the final move failed. Only i = 5 leads to the registry dialog
            ' and the launch.
            If .FileExists(sTarget) Then

                Try
                    System.IO.File.SetAttributes(sTarget, System.IO.FileAttributes.Normal)
                Catch ex As Exception
                End Try
                ' The new executable is downloaded beside the database locales as a .bak file,
                ' then moved over the live one. A failed download therefore never damages the
                ' installed copy.
                Dim sBak As String = sPath4DB & "\" & sAppType & ".bak"

                If .FileExists(sBak) Then

                    Try
                        .DeleteFile(sBak)
                        Thread.Sleep(200)
                    Catch ex As Exception
                        i = 10
                    End Try
                    ' Second delete attempt after clearing read-only attributes. If it also fails,
                    ' i stays 10, the download is skipped, and the function returns 0 further
                    ' down.
                    If i = 10 Then
                        Try
                            System.IO.File.SetAttributes(sBak, System.IO.FileAttributes.Normal)
                        Catch ex As Exception
                        End Try
                        Thread.Sleep(200)
                        Try
                            .DeleteFile(sBak)
                            i = 1
                        Catch ex As Exception
                            MsgBox("请手动删除以下文件以进行更新:" & vbCrLf & vbCrLf & sBak, vbCritical)
                        End Try
                    End If
                Else
                    i = 3
                End If

                ' Reached with i = 1 (stale backup deleted on the first try or after clearing
                ' attributes) or i = 3 (no backup existed).
                If i < 10 Then
                    Try
                        My.Computer.Network.DownloadFile(sURL365 & sAppType & ".exe", sBak)
                        Label1.Text = "恭喜，已完成相关软件的下载"
                        i = 3
                    Catch ex As Exception
                        i = 0
                        MsgBox("请确保网络连接以完成软件下载与升级更新:" & sAppType, vbCritical)
                        Label1.Text = "请确保网络连接以进行更新升级"
                    End Try
                    Thread.Sleep(300)
                    If i = 3 Then
                        ' Up to five move attempts 200 ms apart, for when the target is briefly
                        ' locked. For example, if the browser is still running, all five fail, i
                        ' ends at 7, and the user is told the file is in use.
                        For p = 1 To 5
                            Try
                                .MoveFile(sBak, sTarget, True)
                                Label1.Text = "恭喜，已完成相关软件的下载与安装"
                                i = 5
                            Catch ex As Exception
                                i = 7
                            End Try
                            If i = 5 Then Exit For
                            Thread.Sleep(200)
                        Next

                        If i = 7 Then
                            MsgBox("目标文件无法替换更新，可能正在使用，需要退出" & vbCrLf & vbCrLf & sTarget, vbInformation)
                        End If
                    End If
                End If
            Else
                '目标文件不存在
                Try
                    '应用主程序 即 使用下载代码更新
                    My.Computer.Network.DownloadFile(sURL365 & sAppType & ".exe", sTarget)
                    ' When no executable existed yet there is nothing to back up, so the download
                    ' goes straight to the target. A failed download leaves i at 1 and the install
                    ' returns 0.
                    Label1.Text = "恭喜，已完成相关软件的下载与安装"
                    i = 5
                Catch ex As Exception
                    MsgBox("请确保网络连接以完成软件下载:" & sAppType, vbCritical)
                    Label1.Text = "请确保网络连接以进行更新升级"
                End Try

            End If
        End With

        '对主程序解锁
        Unlock4File(sTarget)

        ' The registry dialog receives the Sys folder and runs modally. It is disposed right
        ' after, because each install shows it at most once.
        If i = 5 Then
            With DialogRegistry
                .Q_Path4App = sPath4Sys
                .ShowDialog()
                .Dispose()
            End With
            ProgressBar1.Value = 32
            Application.DoEvents()

            If iJob <> 1 Then
                MsgBox("恭喜，已经顺利下载软件包，您可以开始使用税局专用浏览器了！", vbInformation)
            End If
        Else
            Button1.Enabled = True
            InstallOrUpgrade = 0
            Exit Function
        End If

        If iJob = 1 Then
            Me.Close()
            Return 1
        End If

        Dim oProcess = New Process()
        ' Launches the freshly installed browser with Sys as its working directory, so it finds
        ' its own DLLs and runtimes folder.
        With oProcess.StartInfo
            '设置要启动的应用程序
            .FileName = sTarget
            '设置程序的工作目录
            .WorkingDirectory = sPath4Sys
            '设置启动行程窗体状态
            .WindowStyle = ProcessWindowStyle.Normal
        End With

        '启动行程
        oProcess.Start()
        '等待1200毫秒
        Thread.Sleep(1200)
        '获取行程序。
        iProcessID = oProcess.Id

        '激活行程。
        If iProcessID > 1 Then
            ' The 1200 ms wait gives the new process time to create a window before it is brought
            ' to the front. A failure to activate is ignored because the process is already
            ' running.
            Try
                AppActivate(iProcessID)
            Catch ex As Exception

            End Try
        End If

        Me.Close()
        InstallOrUpgrade = 1
    End Function

    '下载微软Edge 浏览器组件到 sPath365
    Private Function DownloadEdgeBrowser(ByVal sPath365 As String) As Int16
        ' The parameter shadows the shared sPath365. Trimming the trailing backslash and appending
        ' "\bravaLix" change only this local copy, but sPath4Sys is built from it. For example,
        ' "D:\" becomes "D:" (length 2, under 5), so the browser goes to D:\bravaLix\Sys.
        Dim i As Int16
        Dim nTemp As Integer
        Dim sFolder As String
        Dim nPos As Integer
        Dim sPath4Download As String

        Button1.Enabled = False      '禁用按钮以免重复点击
        ProgressBar1.Maximum = 32
        ProgressBar1.Value = 1
        ProgressBar1.Visible = True
        Application.DoEvents()

        nTemp = sPath365.Length

        If sPath365.EndsWith("\") Then
            sPath365 = sPath365.Substring(0, nTemp - 1)
            nTemp = nTemp - 1
        End If
        nPos = sPath365.LastIndexOf("\")

        ' Parent folder of the install root. For "C:\bravaLix" nPos is 2, which gives "C:".
        ' Without a backslash the whole path is used.
        sFolder = If(nPos < 0, sPath365, sPath365.Substring(0, nPos))

        i = 0
        Try
            With My.Computer.FileSystem
                If .DirectoryExists(sFolder) = False Then
                    .CreateDirectory(sFolder)
                End If

                If Not .DirectoryExists(sPath365) Then
                    .CreateDirectory(sPath365)
                End If
                If nTemp < 5 Then       '若只选择了分区 D：，则在根目录下创建 bravaLix 目录

                    sPath365 = sPath365 & "\bravaLix"
                    If Not .DirectoryExists(sPath365) Then
                        .CreateDirectory(sPath365)
                    End If
                End If
            End With
            i = 1
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
        End Try
        If i = 0 Then
            DownloadEdgeBrowser = 0
            Exit Function
        End If

        ' iStep is shared state. It drives the progress bar and is shown as "Step n" in the title
        ' of the failure message, which tells which download failed.
        iStep = 2
        i = 0

        sPath4Sys = sPath365 & "\Sys"
        Dim sPath4Cache As String = sPath4Sys & "\locales"
        sTarget = sPath4Sys & "\TaxBrowser.exe"

        SaveQFSettings("bravaLix", sPath4Sys, 2)

        Try
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4Cache) Then .CreateDirectory(sPath4Cache)

                '检测 2021-01-01 上线版本的缺少的 部分dll
                iStep = 3
                ProgressBar1.Value = 3
                Application.DoEvents()

                sTarget = sPath4Sys & "\Microsoft.Web.WebView2.WinForms.dll"
                ' 如果文件存在且大小不符，先删除再下载
                If .FileExists(sTarget) Then
                    ' A file whose size rounded up to whole KB is more than 2 KB away from 38 is
                    ' replaced. For example, 41,000 bytes gives ceiling(40.04) = 41, and |41 − 38|
                    ' = 3 > 2, so the file is deleted and downloaded again. A 38,500-byte file (38
                    ' KB) is kept.
                    If Math.Abs(CInt(Math.Ceiling(.GetFileInfo(sTarget).Length / 1024)) - 38) > 2 Then
                        .DeleteFile(sTarget)
                        Thread.Sleep(100)

                        My.Computer.Network.DownloadFile(sURL365 & "WebView2WinForms.dll", sTarget)
                    End If
                Else
                    My.Computer.Network.DownloadFile(sURL365 & "WebView2WinForms.dll", sTarget)
                End If
                iStep = 4
                ProgressBar1.Value = 4
                Application.DoEvents()

                sTarget = sPath4Sys & "\Microsoft.Web.WebView2.Core.dll"

                If .FileExists(sTarget) Then
                    ' Same size check with 490 KB as the expected size of the Core DLL.
                    If Math.Abs(CInt(Math.Ceiling(.GetFileInfo(sTarget).Length / 1024)) - 490) > 2 Then
                        .DeleteFile(sTarget)
                        Thread.Sleep(100)
                        My.Computer.Network.DownloadFile(sURL365 & "WebView2Core.dll", sTarget)
                    End If
                Else
                    My.Computer.Network.DownloadFile(sURL365 & "WebView2Core.dll", sTarget)
                End If

                iStep = 5
                ProgressBar1.Value = 5
                Application.DoEvents()

                sTarget = sPath4Sys & "\System.Data.SqlClient.dll"
                ' SqlClient and zxing are downloaded only when missing. Unlike the WebView2 DLLs,
                ' their size is not checked.
                If Not .FileExists(sTarget) Then
                    My.Computer.Network.DownloadFile(sURL365 & "System.Data.SqlClient.dll", sTarget)
                End If

                iStep = 6
                sTarget = sPath4Sys & "\zxing.dll"
                If Not .FileExists(sTarget) Then
                    My.Computer.Network.DownloadFile("https://files.example/zxing.dll", sTarget)
                End If

                iStep = 7

                sTarget = sPath4Sys & "\runtimes\win-x64\native\WebView2Loader.dll"
                ' iStep = 8 marks the x64 loader as present. The whole runtimes block below is
                ' then skipped, including the arm64 and x86 checks.
                If .FileExists(sTarget) Then
                    iStep = 8
                End If

                ProgressBar1.Value = iStep
                Label1.Text = "下载进行中，请耐心等待..."
                Application.DoEvents()

            End With
            i = 1
        Catch exx As Exception
            i = 0
        End Try

        If i = 0 Then
            ' Any exception in the download block lands here. sTarget still names the file that
            ' was being fetched, so its file name is shown to the user.
            nPos = sTarget.LastIndexOf("\")
            If nPos > 0 Then
                MsgBox("请确保网络连接以下载软件安装包" & vbCrLf & vbCrLf & sTarget.Substring(nPos + 1), vbCritical, "Step " & iStep.ToString)
            Else
                MsgBox("请确保网络连接以下载软件安装包", vbCritical, "Step " & iStep.ToString)
            End If
            DownloadEdgeBrowser = 0
            Exit Function
        End If

        If iStep = 7 Then
            '检查 三套 WebView2Loader.dll 
            sPath4Download = sPath4Sys & "\runtimes"
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If
                sPath4Download = sPath4Download & "\win-x64"

                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If
                sPath4Download = sPath4Download & "\native"

                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If

                sTarget = sPath4Sys & "\runtimes\win-x64\native\WebView2Loader.dll"
                ' Any non-zero value works as the baseline here. Each failed loader download sets
                ' i to 0, which aborts the function before TaxBrowser.exe is examined.
                i = 2

                If Not .FileExists(sTarget) Then
                    '文件不存存在，下载
                    Try
                        My.Computer.Network.DownloadFile(sURL365 & "WebView2Loader-x64.dll", sTarget)
                    Catch ex As Exception
                        i = 0
                    End Try
                    If i = 0 Then
                        MsgBox("未能下载WebView2Loader for x64", vbCritical)
                        DownloadEdgeBrowser = 0
                        Exit Function
                    End If
                End If

                sPath4Download = sPath4Sys & "\runtimes\win-arm64"
                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If
                sPath4Download = sPath4Download & "\native"

                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If

                sTarget = sPath4Sys & "\runtimes\win-arm64\native\WebView2Loader.dll"
                If Not .FileExists(sTarget) Then
                    '文件不存存在，下载
                    Try
                        My.Computer.Network.DownloadFile(sURL365 & "WebView2Loader-arm64.dll", sTarget)
                    Catch ex As Exception
                        i = 0
                    End Try
                    If i = 0 Then
                        MsgBox("未能下载WebView2Loader for arm64", vbCritical)
                        DownloadEdgeBrowser = 0
                        Exit Function
                    End If
                End If

                sPath4Download = sPath4Sys & "\runtimes\win-x86"
                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If
                sPath4Download = sPath4Download & "\native"

                If Not .DirectoryExists(sPath4Download) Then
                    .CreateDirectory(sPath4Download)
                End If

                sTarget = sPath4Sys & "\runtimes\win-x86\native\WebView2Loader.dll"
                If Not .FileExists(sTarget) Then
                    '文件不存存在，下载
                    Try
                        My.Computer.Network.DownloadFile(sURL365 & "WebView2Loader-x86.dll", sTarget)
                    Catch ex As Exception
                        i = 0
                    End Try
                    If i = 0 Then
                        MsgBox("未能下载WebView2Loader for x86", vbCritical)
                        DownloadEdgeBrowser = 0
                        Exit Function
                    End If
                End If

            End With
        End If

        sTarget = sPath4Sys & "\TaxBrowser.exe"
        If My.Computer.FileSystem.FileExists(sTarget) Then
            '文件存在，升级更新
            Dim sVersion As String = ""
            ' An existing browser counts as success (i = 5) whatever Check2Upgrade does. A forced
            ' or fetched version only decides whether an upgrade is attempted.
            If iUpgrade > 0 Then
                sVersion = "999"
            Else
                '查阅最新版本号
                Dim sURL As String = "https://versions.example/Ver12.txt"
                sVersion = GetVersionNum(sURL)
            End If

            sAppURL = sURL365
            sAppType = "TaxBrowser"
            If Not String.IsNullOrEmpty(sVersion) Then Check2Upgrade(sVersion)

            i = 5

        Else
            '文件不存在，更新
            '应用主程序 即 使用下载代码更新
            Try
                ' If this download fails, i keeps 1, or 2 when the runtimes block ran. The value
                ' is below 5, so the caller treats the install as failed.
                My.Computer.Network.DownloadFile(sURL365 & "TaxBrowser.exe", sTarget)
                Label1.Text = "恭喜，已完成bravaLix电子税局专用浏览器的下载与安装"
                i = 5

            Catch ex As Exception
                MsgBox("请确保网络连接以完成软件下载与升级更新", vbCritical)
                Label1.Text = "请确保网络连接以进行更新升级"
            End Try

        End If

        ' Only on success is the version file written, once: into the caller's sPath4DB, with
        ' "1.2" used when the version server cannot be reached.
        If i = 5 Then
            '对主程序解锁
            Unlock4File(sTarget)
            ProgressBar1.Value = 30
            Application.DoEvents()

            sTarget = sPath4DB & "\Ver12.txt"
            If Not My.Computer.FileSystem.FileExists(sTarget) Then

                Dim sURL As String = "https://versions.example/Ver12.txt"
                Dim s As String = GetVersionNum(sURL)
                If String.IsNullOrEmpty(s) Then s = "1.2"
                My.Computer.FileSystem.WriteAllText(sTarget, s, False)
            End If

            DownloadEdgeBrowser = i
            Exit Function
        End If

        DownloadEdgeBrowser = i

    End Function

    Private Function GetVersionNum(ByVal sURL As String) As String
        ' The request times out after 1.5 seconds. Any failure, including the timeout, makes the
        ' function return an empty string, which callers treat as "skip the upgrade check".
        Dim Request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(sURL)
        Request.UserAgent = ".NET Framework Test Client"
        Request.Timeout = 1500
        Dim resp As System.Net.HttpWebResponse
        Dim s As String = ""

        Dim i As Int16 = 0

        Try
            resp = DirectCast(Request.GetResponse(), System.Net.HttpWebResponse)
            '-- Get the response stream 
            i = 1

            ' The body is read with the system default ANSI encoding and returned untrimmed.
            Dim sr = New StreamReader(resp.GetResponseStream(), System.Text.Encoding.Default)
            s = sr.ReadToEnd()

        Catch ex As Exception

        Finally
            ' The response is closed only when GetResponse succeeded. Otherwise resp was never
            ' assigned.
            If i > 0 Then resp.Close()
        End Try

        GetVersionNum = s
    End Function

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        '显示菜单
        Dim p As Point
        With Label1
            ' Opens the same disk menu as ButtonDisk, positioned at the label's bottom-left
            ' corner.
            p = .PointToScreen(New Point(0, .Height))
        End With

        With ContextMenuDisk
            .Show(p)
            .Focus()
        End With
    End Sub

    Private Sub RunMyAPP()

        ' Relies on sTarget having been set by the caller. If the file is gone, the form switches
        ' back to install mode, and iLoaded = 1 lets the next activation run its auto-start check
        ' again.
        If Not My.Computer.FileSystem.FileExists(sTarget) Then
            TextBoxPath.Text = " " & sPath365
            Button1.Text = "下载安装"
            iLoaded = 1
            Exit Sub
        End If

        Dim oProcess = New Process()
        With oProcess.StartInfo
            '设置要启动的应用程序
            .FileName = sTarget
            '设置程序的工作目录
            .WorkingDirectory = sPath365 & "\Sys"
            '设置启动行程窗体状态
            .WindowStyle = ProcessWindowStyle.Normal
        End With

        '启动行程
        oProcess.Start()
        '等待1200毫秒
        Thread.Sleep(1200)
        '获取行程序。
        iProcessID = oProcess.Id

        '激活行程。
        If iProcessID > 1 Then
            Try
                AppActivate(iProcessID)
            Catch e As Exception

            End Try
        End If

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        '运行一次
        iLoaded = 2
        ' The timer is disabled at once, so the automatic install runs a single time even if the
        ' install outlasts the interval.
        Timer1.Enabled = False
        iRun = 1
        If InstallOrUpgrade() > 0 Then Me.Close()
        iRun = 0
    End Sub

    Private Sub FrmBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If iJob = 1 Then
            LabelTitle.Text = "第一步: bravaLix 电子税局专用浏览器"
        End If

        ' Same default-path rule as CheckBrowserExists, so the form opens on the default location
        ' unless a bravaLix path is already stored.
        If Not sPath365.EndsWith("bravaLix") Then
            sAppName = "ixdaTor.exe"
            sAppFolder = "bravaLix"
            sAppType = "TaxBrowser"
            sPath365 = GetDefaultPath365(Application.StartupPath)
        End If

        ProgressBar1.Visible = False

        TextBoxPath.Text = " " & sPath365
        sPath4DB = sPath365 & "\Sys\locales"
    End Sub

    Private Sub FrmBrowser_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activated fires on every focus change. The iLoaded guard makes the automatic start run
        ' only once per load.
        If iLoaded < 2 Then
            If iProductType <> 12 Then
                If iJob = 2 Then
                    Timer1.Enabled = True
                End If
            End If
            iLoaded = 2
        End If
    End Sub
End Class
