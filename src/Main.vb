Imports System.Windows.Forms
''' <summary>
''' Installer and updater form: the chosen folder decides where the product is placed, missing
''' support files are downloaded, the main executable is replaced through a staging copy, and then
''' the installed program is started. Progress runs on a 0 to 32 scale shared by all the download
''' steps. Many results are passed back through shared fields such as sTarget, sPath4Sys, sPath4DB
''' and iProcessID rather than through return values.
''' </summary>
Public Class Main
    ''' <summary>
    ''' Not read by any of the methods below.
    ''' </summary>
    Dim iJob As Short = 0
    Dim nUB As Integer = 0
    ''' <summary>
    ''' Load state: 0 means not yet initialised, 1 means initialised but the path box is not filled
    ''' yet, 2 means ready, and -1 means the form must close because a running copy of the product
    ''' blocks the upgrade.
    ''' </summary>
    Dim iLoaded As Integer = 0
    Dim iUpgrade As Short = 0

    ''' <summary>
    ''' Write-only setter that stores a value in iUpgrade; no method below reads that field.
    ''' </summary>
    Public WriteOnly Property Q_Install As Short
        Set(value As Short)
            iUpgrade = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 if any process named sAppType (a process name, without ".exe") is running, and 0
    ''' otherwise. When several match, iProcessID ends up holding the Id of the last one in the
    ''' array.
    ''' </summary>
    Private Function FindExistingProcess() As Short
        Dim p As Process()

        p = Process.GetProcessesByName(sAppType)
        Dim nCount As Integer = p.Length
        If nCount < 1 Then
            Return 0
        Else
            For i = 0 To nCount - 1 Step 1
                iProcessID = p(i).Id
            Next
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Scans all processes and stores in iProcessID the Id of the first one whose name starts with
    ''' sKeyName. If none matches, iProcessID keeps its earlier value.
    ''' </summary>
    Private Sub ListProcesses(sKeyName As String)
        Dim i As Integer
        Dim objProcess As Process()

        objProcess = Process.GetProcesses()
        For i = 0 To objProcess.Length - 1
            If objProcess(i).ProcessName.StartsWith(sKeyName) Then
                iProcessID = objProcess(i).Id
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fetches the body of sURL as text and returns it. It returns an empty string on any failure,
    ''' including the 1.5 second timeout, because the exception is swallowed.
    ''' </summary>
    Private Function GetVersionNum(sURL As String) As String
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create(sURL)
        Dim response As Net.HttpWebResponse
        Dim nRt As Short = 0
        Dim sVer As String = ""

        request.UserAgent = ".NET Framework Test Client"
        request.Timeout = 1500
        Try
            response = request.GetResponse()
            ' nRt records that a response object exists, so that Finally only closes a response
            ' that was actually obtained.
            nRt = 1
            Dim reader As New IO.StreamReader(response.GetResponseStream(), System.Text.Encoding.Default)
            sVer = reader.ReadToEnd()
        Catch ex As Exception
        Finally
            If nRt > 0 Then response.Close()
        End Try
        Return sVer
    End Function

    ''' <summary>
    ''' Treats the product as installed only when the target executable and the db folder both exist
    ''' (nRt reaches 2). Otherwise it sets the button caption for a fresh install and returns 0.
    ''' When installed, it makes sure a shortcut exists in sAppStart and either launches the program
    ''' (iRunDirectly &gt; 0) or sets the upgrade caption; both of those paths return 1.
    ''' </summary>
    Public Function CheckTargetExists(iRunDirectly As Short) As Integer
        Dim nRt As Integer = 0

        sPath4DB = sAppStart & "\db"
        With My.Computer.FileSystem
            If .FileExists(sTarget) Then
                nRt = 1
                If .DirectoryExists(sPath4DB) Then nRt += 1
            End If
        End With

        If nRt < 2 Then
            Button1.Text = "下载安装"
            Return 0
        Else
            CreateMyShortcut(sTarget, sAppName, sAppStart)
            If iRunDirectly > 0 Then
                RunMyAPP()
                Return 1
            Else
                Button1.Text = "升级更新"
                Return 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks the server version text first, so Check2Upgrade runs before launch and only when a
    ''' non-empty version string came back. It then starts sTarget with the Sys subfolder as its
    ''' working directory.
    ''' </summary>
    Private Sub RunMyAPP()
        Dim sVerNumFile As String = "https://files1.example/Ver" & iProductType.ToString() & ".txt"
        Dim sVerNum = GetVersionNum(sVerNumFile)

        If Not String.IsNullOrEmpty(sVerNum) Then
            Check2Upgrade(sVerNum)
        End If

        Dim oProcess As New Process()
        Dim oStartInfo As ProcessStartInfo = oProcess.StartInfo

        oStartInfo.FileName = sTarget
        oStartInfo.WorkingDirectory = sAppStart & "\Sys"
        oStartInfo.WindowStyle = ProcessWindowStyle.Normal

        oProcess.Start()
        ' The 1.2 second wait gives the new process time to create a window before AppActivate
        ' tries to bring it to the front. Activation errors are ignored because the program is
        ' already running.
        Threading.Thread.Sleep(1200)    '暂停1.2秒
        iProcessID = oProcess.Id

        If iProcessID > 1 Then
            Try
                AppActivate(iProcessID)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The Load event normally runs LoadInitial first; this call only guards against Activated
    ''' firing while iLoaded is still 0.
    ''' </summary>
    Private Sub Mgr_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If iLoaded = 0 Then LoadInitial()

        ' LoadInitial sets -1 when a running copy was found. Closing here, and not inside Load,
        ' lets the message box be seen before the form goes away.
        If iLoaded < 0 Then
            Close()
            Exit Sub
        End If

        ' Moving from 1 to 2 fills the path box only on the first activation, so a path the user
        ' typed is not overwritten when the window is activated again.
        If iLoaded = 1 Then
            iLoaded = 2
            TextBoxPath.Text = sAppStart
        End If
    End Sub

    Private Sub Mgr_Load(sender As Object, e As EventArgs) Handles Me.Load
        If iLoaded = 0 Then LoadInitial()
    End Sub

    ''' <summary>
    ''' Sets iLoaded to 1 before anything else, so a re-entrant Load or Activated event cannot start
    ''' a second initialisation.
    ''' </summary>
    Private Sub LoadInitial()
        '初始化控件
        ProgressBar1.Visible = False
        iLoaded = 1
        ' Strips the ".exe" suffix for the title, so "Tax.exe" gives "Tax". The test is > 0, so a
        ' name that begins with ".exe" is shown unchanged.
        Dim i = sAppName.LastIndexOf(".exe")
        If i > 0 Then
            LabelTitle.Text = sAppName.Substring(0, i)
        Else
            LabelTitle.Text = sAppName
        End If

        If FindExistingProcess() > 0 Then MsgBox("当前运行的" & LabelTitle.Text & " 需要退出，才能继续升级", MsgBoxStyle.Information, "软件升级") : iLoaded = -1 : Exit Sub

        sPath4DB = sAppStart & "\db"
        With My.Computer.FileSystem
            ' iTogether is 1 when a db folder already exists under sAppStart.
            If .DirectoryExists(sPath4DB) Then iTogether = 1 Else iTogether = 0
        End With

    End Sub

    ''' <summary>
    ''' Runs the whole install or upgrade. It normalises the path, optionally prepares the helper
    ''' environment, creates the folders, downloads the support files, replaces the main executable
    ''' and then launches it. Each failure path re-enables Button1 so the user can retry.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If String.IsNullOrEmpty(TextBoxPath.Text) Then TextBoxPath.Focus() : Exit Sub
        Button1.Enabled = False

        Dim sPath As String = TextBoxPath.Text.Trim()
        Dim nPath As Integer = sPath.Length

        ' Normalises input such as "D:\Apps\Sys\" to "D:\Apps": first the trailing backslash is
        ' removed, then a trailing "\Sys". nPath follows the length so the substring cut stays in
        ' range.
        If sPath.EndsWith("\") Then
            sPath = sPath.Substring(0, nPath - 1)
            nPath -= 1
        End If
        If sPath.EndsWith("\Sys") Then
            nPath -= 4
            sPath = sPath.Substring(0, nPath)
        End If

        ' sAppStart gets the normalised path before any product subfolder is appended below.
        sAppStart = sPath


        If iWith365 > 0 Then
            If Not sPath365.EndsWith("bravaLix") Then
                sPath365 = Module1.GetDefaultPath365(Application.StartupPath)
            End If
            Label1.Text = "检查环境：ixdaTor...."
            ' These three shared values are saved before the FrmBrowser dialog and restored after
            ' it, so the rest of this method runs with the values in effect before the dialog.
            Dim sType As String = sAppType, sName As String = sAppName, sURL As String = sAppURL
            With FrmBrowser
                If .CheckBrowserExists(1) < 1 Then
                    .Q_AutoInstall = 1
                    .ShowDialog()
                    .Dispose()
                End If
            End With
            sAppType = sType : sAppName = sName : sAppURL = sURL
            sTarget = sPath365 & "\Sys\TaxBrowser.exe"
            ' Without the helper's Sys executable the install cannot continue; the button is
            ' re-enabled so the user can try again.
            If Not My.Computer.FileSystem.FileExists(sTarget) Then Button1.Enabled = True : Exit Sub

            Label1.Text = "恭喜，即将完成下载与安装..."

            sTarget = sPath365 & "\bravaLix数电发票全能助手.exe"
            With My.Computer.FileSystem
                If .FileExists(sTarget) = False Then
                    ' Copies this running executable into the helper folder under a fixed name,
                    ' but only if no copy is already there.
                    .CopyFile(Application.ExecutablePath, sTarget)
                End If
            End With
        End If

        ProgressBar1.Visible = True
        With ProgressBar1
            .Maximum = 32
            .Value = 1
        End With

        ' DoEvents repaints the label and progress bar, because all the work runs on the UI
        ' thread.
        Application.DoEvents()

        Dim i As Integer = sPath.LastIndexOf("\")
        ' sPath4Work is the parent folder: "D:\Apps\Tax" gives "D:\Apps", and a path with no
        ' backslash is used as it is.
        Dim sPath4Work As String = If(i < 0, sPath, sPath.Substring(0, i))
        Dim iRet As Short = 0

        Try
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4Work) Then .CreateDirectory(sPath4Work)
                If Not .DirectoryExists(sPath) Then .CreateDirectory(sPath)
                ' A path shorter than 7 characters (for example "D:" or "D:\Tax") gets a subfolder
                ' named after sAppType, so files are not spread across a drive root or a very
                ' short folder. sAppStart keeps the path without the subfolder.
                If nPath < 7 Then
                    sPath += "\" & sAppType
                    If Not .DirectoryExists(sPath) Then .CreateDirectory(sPath)
                End If
            End With

            iRet = 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        If iRet = 0 Then Button1.Enabled = True : Exit Sub

        ProgressBar1.Value = 2
        Application.DoEvents()

        If iWith365 > 0 Then
            sTarget = sPath & "\bravaLix数电发票全能助手.exe"
            With My.Computer.FileSystem
                If .FileExists(sTarget) = False Then
                    .CopyFile(Application.ExecutablePath, sTarget)
                End If
            End With
        End If

        iRet = 0

        sPath4Sys = sPath & "\Sys"
        sPath4DB = sPath & "\db"
        sTarget = sPath4Sys & "\" & sAppType & ".exe"

        ' Settings are saved before the Sys and db folders are created and before any download
        ' succeeds.
        SaveQFSettings(sAppType, sTarget, 2)

        Try
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4DB) Then .CreateDirectory(sPath4DB)
                If Not .DirectoryExists(sPath4Sys) Then .CreateDirectory(sPath4Sys)
            End With

        Catch ex As Exception
        End Try

        Try
            With My.Computer.FileSystem
                ' Product type 12 skips all of these support downloads, and only type 1 also gets
                ' the two data files in db. Any failed download jumps to the catch with sTarget
                ' still naming the file that failed.
                If iProductType <> 12 Then
                    If iProductType = 1 Then
                        sTarget = sPath4DB & "\s2ndPY.qdb"
                        If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sAppURL & "s2ndPY.qdb", sTarget)
                        sTarget = sPath4DB & "\SPBM.tbl"
                        If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sAppURL & "SPBM.tbl", sTarget)
                    End If

                    sTarget = sPath4Sys & "\s2ndPY.qdb"
                    If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile("https://files2.example/s2ndPY.qdb", sTarget)

                    sTarget = sPath4Sys & "\System.Data.SqlClient.dll"
                    If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile("https://files4.example/System.Data.SqlClient.dll", sTarget)

                    If sAppType.Contains("Invoice") Then
                        sTarget = sPath4Sys & "\zxing.dll"
                        If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile("https://files3.example/zxing.dll", sTarget)
                    End If

                    If iWith365 = 0 Then ProgressBar1.Value = 5
                    Application.DoEvents()
                End If
            End With

            iRet = 1

        Catch ex As Exception
            iRet = 0
        End Try

        If iRet = 0 Then
            ' Shows only the file name of the failed download: "C:\x\Sys\zxing.dll" is shown as
            ' "zxing.dll".
            i = sTarget.LastIndexOf("\")
            If i > 0 Then
                MsgBox("请确保网络连接以下载软件安装包" & vbCrLf & vbCrLf & sTarget.Substring(i + 1), MsgBoxStyle.Critical)
            Else
                MsgBox("请确保网络连接以下载软件安装包", MsgBoxStyle.Critical)
            End If
            Button1.Enabled = True
            Exit Sub
        End If

        iRet = 0

        Dim iExist As Short = 0

        ' Types 15, 16 and 17 also get a launcher executable in the install folder. iExist = 1
        ' marks that it was downloaded in this run, and that suppresses the second shortcut at the
        ' end.
        Select Case iProductType
            Case 15, 16, 17
                sTarget = sPath & "\" & sAppName
                If Not My.Computer.FileSystem.FileExists(sTarget) Then
                    Try
                        My.Computer.Network.DownloadFile("https://files1.example/" & sAppType & "0.exe", sTarget)
                        iExist = 1
                    Catch ex As Exception
                    End Try
                End If
        End Select

        If iExist = 1 Then
            Threading.Thread.Sleep(300)
            Unlock4File(sTarget)
            ' No folder is passed, so this shortcut goes to the desktop.
            CreateMyShortcut(sTarget, sAppName)
        End If

        iRet = 0

        '下载
        If iProductType <> 2 AndAlso iProductType <> 12 Then
            If iWith365 = 0 Then ProgressBar1.Value = 6
            Application.DoEvents()

            sTarget = sPath4DB & "\Ver" & iProductType.ToString() & ".txt"
            Try
                With My.Computer.FileSystem
                    If Not .FileExists(sTarget) Then
                        My.Computer.Network.DownloadFile("https://files1.example/Ver" & iProductType.ToString() & ".txt", sTarget)
                    End If
                End With

            Catch ex As Exception
            End Try

            sTarget = sPath4DB & "\ini.tbl"
            Try
                With My.Computer.FileSystem
                    If Not .FileExists(sTarget) Then
                        My.Computer.Network.DownloadFile(sAppURL & "ini.tbl", sTarget)
                    End If
                End With
            Catch ex As Exception
            End Try


            ' Progress jumps to 31 only when every database component is present. A failure is
            ' reported inside Check4SqlCE and does not stop the install.
            If Check4SqlCE(sPath4Sys) > 0 Then
                If iWith365 = 0 Then ProgressBar1.Value = 31
            End If
        End If

        Timer1.Enabled = False
        sTarget = sPath4Sys & "\" & sAppType & ".exe"


        ' iRet codes for the executable step: 2 means the staging file is clear, 3 means the new
        ' copy is downloaded, 4 means the replace failed, and 5 means it is installed.
        iRet = 0
        With My.Computer.FileSystem
            ' For an upgrade, the new executable is downloaded to a .bak file in db and then moved
            ' over the old one, so a failed download leaves the installed program intact.
            If .FileExists(sTarget) Then

                Try
                    System.IO.File.SetAttributes(sTarget, IO.FileAttributes.Normal)
                Catch ex As Exception
                End Try

                Dim sSource As String = sPath4DB & "\" & sAppType & ".bak"

                If .FileExists(sSource) Then
                    Try
                        .DeleteFile(sSource)
                        Threading.Thread.Sleep(200)
                        iRet = 2
                    Catch ex As Exception
                        iRet = 1
                    End Try

                    ' The first delete failed, so the attributes are reset (for example read-only)
                    ' and the delete is tried once more after a short pause.
                    If iRet = 1 Then
                        Try
                            System.IO.File.SetAttributes(sSource, IO.FileAttributes.Normal)
                        Catch ex As Exception
                        End Try

                        Threading.Thread.Sleep(200)

                        Try
                            .DeleteFile(sSource)
                            iRet = 2
                        Catch ex As Exception
                            MsgBox("请手动删除以下文件以进行更新:" & vbCrLf & vbCrLf & sSource, MsgBoxStyle.Critical)
                        End Try
                    End If
                Else
                    iRet = 2
                End If

                If iRet = 2 Then
                    Try
                        My.Computer.Network.DownloadFile(sAppURL & sAppType & ".exe", sSource)
                        Label1.Text = "恭喜，已完成相关软件的下载"
                        iRet = 3
                    Catch ex As Exception
                        MsgBox("请确保网络连接以完成软件下载与升级更新", MsgBoxStyle.Critical)
                        Label1.Text = "请确保网络连接以进行更新升级"
                    End Try

                    Threading.Thread.Sleep(300)

                    ' Up to 5 move attempts, 200 ms apart, give a program that is still exiting
                    ' time to release the file. iRet stays 4 if all of them fail.
                    If iRet = 3 Then
                        Dim iTry As Integer = 1
                        While iTry < 6
                            Try
                                .MoveFile(sSource, sTarget, True)
                                Label1.Text = "恭喜，已完成相关软件的下载与安装"
                                iRet = 5
                            Catch ex As Exception
                                iRet = 4
                            End Try
                            If iRet = 5 Then Exit While

                            Threading.Thread.Sleep(200)

                            iTry += 1
                        End While
                        If iRet = 4 Then
                            MsgBox("目标文件无法替换更新，可能正在使用，需要退出" & vbCrLf & vbCrLf & sTarget, MsgBoxStyle.Information)
                        End If
                    End If
                End If
            Else

                ' On a fresh install, the executable is downloaded straight to its final path.
                Try
                    My.Computer.Network.DownloadFile(sAppURL & sAppType & ".exe", sTarget)
                    Label1.Text = "恭喜，已完成相关软件的下载与安装"
                    iRet = 5
                Catch ex As Exception
                    MsgBox("请确保网络连接以完成软件下载与升级更新", MsgBoxStyle.Critical)
                    Label1.Text = "请确保网络连接以进行更新升级"
                End Try
            End If
        End With

        Unlock4File(sTarget)

        If iRet = 5 Then
            ' The install-folder shortcut is skipped when the launcher for types 15 to 17 was
            ' created in this run.
            If iExist = 0 Then CreateMyShortcut(sTarget, sAppName, sPath)

            ProgressBar1.Value = 32
            Application.DoEvents()

            MsgBox("恭喜，已经顺利下载软件包，您可以开始使用了！", MsgBoxStyle.Information)

            ' Starts the newly installed program from the Sys folder, waits 1.2 seconds, brings it
            ' to the front and closes this form. Button1 stays disabled on this path because the
            ' form is closing.
            Dim oProcess As New Process()
            Dim oStartInfo As ProcessStartInfo = oProcess.StartInfo

            oStartInfo.FileName = sTarget
            oStartInfo.WorkingDirectory = sPath4Sys
            oStartInfo.WindowStyle = ProcessWindowStyle.Normal

            oProcess.Start()
            Threading.Thread.Sleep(1200)    '暂停1.2秒
            iProcessID = oProcess.Id

            If iProcessID > 1 Then
                Try
                    AppActivate(iProcessID)
                Catch ex As Exception
                End Try
            End If
            Me.Close()
            Exit Sub
        End If

        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Makes sure all seven database component DLLs are in the given folder, downloading only the
    ''' missing ones. It stops at the first failed download, shows one message and returns -1;
    ''' otherwise it returns 1, even when nothing needed downloading.
    ''' </summary>
    Private Function Check4SqlCE(sPath4Sys1 As String) As Short
        Dim sArrFs(6) As String
        Dim sFile As String
        Dim nRt As Short = 1

        sArrFs(0) = "sqlceca40"
        sArrFs(1) = "sqlcecompact40"
        sArrFs(2) = "sqlceer40EN"
        sArrFs(3) = "sqlceme40"
        sArrFs(4) = "sqlceqp40"
        sArrFs(5) = "sqlcese40"
        sArrFs(6) = "System.Data.SqlServerCe"
        Dim sURL As String = "https://files3.example/SQLCE4.0/"

        With My.Computer.FileSystem
            For i = 0 To 6
                sFile = sPath4Sys1 & "\" & sArrFs(i) & ".dll"
                If Not .FileExists(sFile) Then
                    Try
                        My.Computer.Network.DownloadFile(sURL & sArrFs(i) & ".dll", sFile)

                    Catch ex As Exception
                        nRt = -1
                    End Try
                    If nRt < 0 Then Exit For
                End If
            Next
        End With
        If nRt < 0 Then MsgBox("请保证网络连接，需要下载必要的数据库组件程序以管理本地数据", MsgBoxStyle.Critical)
        Return nRt
    End Function

    ''' <summary>
    ''' Installs the helper runtime into the given folder. The parameter shadows the shared
    ''' sPath365, so appending the subfolder changes only the local copy, while sPath4Sys and
    ''' sTarget are updated for the caller. It returns 0 on a folder, download or libcef failure, 2
    ''' when only the final executable download fails, and 5 when the executable is present.
    ''' </summary>
    Private Function Download4bravaLix(sPath365 As String) As Short
        Button1.Enabled = False
        With ProgressBar1
            .Maximum = 32
            .Value = 1
            .Visible = True
        End With
        Application.DoEvents()

        Dim nPath As Integer = sPath365.Length

        If sPath365.EndsWith("\") Then
            sPath365 = sPath365.Substring(0, nPath - 1)
            nPath -= 1
        End If

        Dim i As Integer = sPath365.LastIndexOf("\")
        Dim sPath4Work As String = If(i < 0, sPath365, sPath365.Substring(0, i))
        Dim iRet As Short = 0

        Try
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4Work) Then .CreateDirectory(sPath4Work)
                If Not .DirectoryExists(sPath365) Then .CreateDirectory(sPath365)
                ' A path shorter than 5 characters (such as "D:") gets the fixed subfolder
                ' appended, so the files do not land in a drive root.
                If nPath < 5 Then
                    sPath365 += "\bravaLix"
                    If Not .DirectoryExists(sPath365) Then .CreateDirectory(sPath365)
                End If
            End With

            iRet = 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        If iRet = 0 Then Exit Function

        ' 2. 准备资源
        iStep = 2
        iRet = 0

        sPath4Sys = sPath365 & "\Sys"
        Dim sPath4Locales As String = sPath4Sys & "\locales"
        sTarget = sPath4Sys & "\bravaLix.exe"

        SaveQFSettings("bravaLix", sPath4Sys, 2)

        Dim sURL = "https://files4.example/"
        ' Each file is downloaded only if it is missing, so rerunning after a failure fetches only
        ' what is still absent. The first exception ends the whole batch, and sTarget then names
        ' the file that failed.
        Try
            With My.Computer.FileSystem
                If Not .DirectoryExists(sPath4Locales) Then .CreateDirectory(sPath4Locales)


                sTarget = sPath4Locales & "\Ver" & iProductType.ToString() & ".txt"
                If Not .FileExists(sTarget) Then
                    My.Computer.Network.DownloadFile("https://files1.example/Ver" & iProductType.ToString() & ".txt", sTarget)
                End If

                sTarget = sPath4Sys & "\v8_context_snapshot.bin"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "v8_context_snapshot.bin", sTarget)

                sTarget = sPath4Sys & "\snapshot_blob.bin"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "snapshot_blob.bin", sTarget)

                sTarget = sPath4Sys & "\resources.pak"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "resources.pak", sTarget)

                iStep = 3
                ProgressBar1.Value = 3
                Application.DoEvents()

                sTarget = sPath4Sys & "\icudtl.dat"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "icudtl.dat", sTarget)

                sTarget = sPath4Sys & "\chrome_elf.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "chrome_elf.dll", sTarget)

                sTarget = sPath4Sys & "\chrome_200_percent.pak"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "chrome_200_percent.pak", sTarget)

                sTarget = sPath4Sys & "\chrome_100_percent.pak"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "chrome_100_percent.pak", sTarget)

                iStep = 4
                ProgressBar1.Value = 4
                Application.DoEvents()

                sTarget = sPath4Sys & "\CefSharp.WinForms.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.WinForms.dll", sTarget)

                sTarget = sPath4Sys & "\CefSharp.OffScreen.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.OffScreen.dll", sTarget)

                sTarget = sPath4Sys & "\CefSharp.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.dll", sTarget)

                sTarget = sPath4Sys & "\CefSharp.BrowserSubprocess.exe"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.BrowserSubprocess.exe", sTarget)

                sTarget = sPath4Sys & "\CefSharp.BrowserSubprocess.Core.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.BrowserSubprocess.Core.dll", sTarget)

                sTarget = sPath4Sys & "\System.Data.SqlClient.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "System.Data.SqlClient.dll", sTarget)

                iStep = 5
                ProgressBar1.Value = 5
                Application.DoEvents()

                sTarget = sPath4Sys & "\CefSharp.Core.Runtime.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.Core.Runtime.dll", sTarget)

                sTarget = sPath4Sys & "\CefSharp.Core.dll"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "CefSharp.Core.dll", sTarget)

                sTarget = sPath4Locales & "\en-US.pak"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "en-US.pak", sTarget)

                sTarget = sPath4Locales & "\zh-CN.pak"
                If Not .FileExists(sTarget) Then My.Computer.Network.DownloadFile(sURL & "zh-CN.pak", sTarget)

                iStep = 6
                ProgressBar1.Value = 6
                Label1.Text = "下载进行中，请耐心等待..."
                Application.DoEvents()
            End With

            iRet = 1

        Catch ex As Exception
            iRet = 0
        End Try

        If iRet = 0 Then
            i = sTarget.LastIndexOf("\")
            If i > 0 Then
                MsgBox("请确保网络连接以下载软件安装包" & vbCrLf & vbCrLf & sTarget.Substring(i + 1), MsgBoxStyle.Critical)
            Else
                MsgBox("请确保网络连接以下载软件安装包", MsgBoxStyle.Critical)
            End If
            Exit Function
        End If

        ' libcef.dll is fetched with resumable chunked download. After a failed first try there
        ' are up to 11 more attempts (iTry 0 to 10), and each one resumes from the partial file
        ' that the previous attempt left behind.
        sTarget = sPath4Sys & "\libcef.dll"
        If Not My.Computer.FileSystem.FileExists(sTarget) Then
            Label1.Text = "下载的文件比较大，请耐心等候..."
            Application.DoEvents()
            If DownloadBigFile(sURL & "libcef.dll", sTarget, 185765) < 1 Then
                Label1.Text = "下载的文件比较大，请确保网络连接通畅..."
                Application.DoEvents()
                Dim iTry As Integer = 0
                While iTry < 11
                    If DownloadBigFile(sURL & "libcef.dll", sTarget, 185765) > 0 Then Exit While
                    iTry += 1
                End While
            End If
        End If

        ' Success is judged by whether the file exists rather than by the return codes, because
        ' DownloadBigFile only renames the partial file when it is complete.
        If My.Computer.FileSystem.FileExists(sTarget) Then
            iRet = 2
            iStep = 15
            ProgressBar1.Value = 31
            Application.DoEvents()
            Label1.Text = "恭喜，即将完成下载与安装"
            Application.DoEvents()
        Else
            Label1.Text = "网络连接不流畅，无法顺利下载 libcef.dll"
            Application.DoEvents()
            iRet = 0
        End If

        If iRet = 0 Then Exit Function

        sTarget = sPath4Sys & "\bravaLix.exe"
        If My.Computer.FileSystem.FileExists(sTarget) Then
            iRet = 5
        Else
            Try
                My.Computer.Network.DownloadFile(sURL & "bravaLix.exe", sTarget)
                Label1.Text = "恭喜，已完成电子税局助手的下载与安装"
                iRet = 5
            Catch ex1 As Exception
                MsgBox("请确保网络连接以完成软件下载与升级更新", MsgBoxStyle.Critical)
                Label1.Text = "请确保网络连接以进行更新升级"
            End Try
        End If

        If iRet = 5 Then
            ProgressBar1.Value = 30
            Application.DoEvents()

            Unlock4File(sTarget)
        Else
            Return iRet
        End If

        Return iRet
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

    End Sub

    ''' <summary>
    ''' Lets the user pick an install folder. The text box changes only when the dialog returns a
    ''' non-empty path.
    ''' </summary>
    Private Sub ButtonFolder_Click(sender As Object, e As EventArgs) Handles ButtonFolder.Click
        Dim sPath As String

        sPath = ""
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.MyComputer
            .ShowNewFolderButton = True
            .ShowDialog()
            sPath = .SelectedPath()
            .Dispose()
            If Not String.IsNullOrEmpty(sPath) Then
                TextBoxPath.Text = sPath
            End If
        End With
    End Sub

    ''' <summary>
    ''' Creates a .lnk file for sTargetApp in sDir, or on the desktop when sDir is empty; the
    ''' desktop path is cached in sDesk after the first lookup. The link name drops ".exe", so
    ''' "Tax.exe" gives "Tax.lnk". An existing link is left as it is.
    ''' </summary>
    Private Sub CreateMyShortcut(sTargetApp As String, sLnkName As String, Optional sDir As String = "")
        If String.IsNullOrEmpty(sDir) Then
            If String.IsNullOrEmpty(sDesk) Then sDesk = My.Computer.FileSystem.SpecialDirectories.Desktop
            sDir = sDesk
        End If
        Dim sLink As String = sLnkName
        If sLnkName.EndsWith(".exe") Then
            Dim nLen = sLnkName.Length
            sLink = sLnkName.Substring(0, nLen - 4)
        End If
        If Not My.Computer.FileSystem.FileExists(sDir & "\" & sLink & ".lnk") Then
            Dim WshShell As Object
            Dim shortcut As Object
            Dim i As Integer

            WshShell = CreateObject("WScript.Shell")
            ' From here on, any COM or string error jumps to L0, so a failed shortcut never
            ' interrupts the install.
            On Error GoTo L0
            i = sTargetApp.LastIndexOf("\")
            shortcut = WshShell.CreateShortcut(sDir & "\" & sLink & ".lnk")
            shortcut.TargetPath = sTargetApp
            ' The working directory is the target's folder: "D:\A\Sys\x.exe" gives "D:\A\Sys".
            shortcut.WorkingDirectory = sTargetApp.Substring(0, i)
            shortcut.Save()
            shortcut = Nothing
        End If
L0:
    End Sub

    ''' <summary>
    ''' Downloads into fileName &amp; "0", resuming from its current length if it already exists,
    ''' and renames it to fileName once its size in KB reaches nSize. Returns 2 if fileName already
    ''' exists, 1 when complete, 0 when the data is too short (the partial file is kept for the next
    ''' call), and -1 on an error.
    ''' </summary>
    Private Function DownloadBigFile(sUrl As String, fileName As String, nSize As Integer) As Short
        Dim iRet As Short = 0

        If IO.File.Exists(fileName) Then
            iRet = 2
            Return 2
        End If

        Dim i As Integer = 0
        Dim iCnt As Integer = 0
        ' Counts the chunks per progress tick. Each read is at most 2560 bytes (2.5 KB), so nSize
        ' / 2.5 / 24 chunks is about one 24th of the file. For 185765 KB that is 3096.08 + 2,
        ' converted to 3098.
        Dim iStep As Integer = nSize / 2.5 / 24 + 2
        Dim fileTemp As String = fileName & "0"

        Dim fBuf(2560) As Byte
        Dim nRead As Integer = 0

        Dim uri As New Uri(sUrl)

        If IO.File.Exists(fileTemp) Then
            Dim fSysN As IO.FileStream = IO.File.OpenRead(fileTemp)
            Dim n As Integer = fSysN.Length
            fSysN.Close()
            ' iLen is the number of bytes in one 24th of the file: 185765 / 24 * 1024 + 1 is about
            ' 7925974. Dividing the existing partial length by it gives how many ticks have
            ' already been done, so the progress bar resumes at the right place.
            Dim iLen As Integer = (nSize / 24 * 1024 + 1)
            i = Math.Floor(n / iLen)
            If i > 0 Then
                ' The bar is only moved while i is below 26, so it never passes 31 (6 + 25) while
                ' data is still downloading.
                If i < 26 Then ProgressBar1.Value = 6 + i
                Application.DoEvents()
            End If

            Dim fDown As IO.FileStream = IO.File.OpenWrite(fileTemp)

            Dim request As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(uri), System.Net.HttpWebRequest)
            ' The Range request asks the server for bytes from offset n onward, and the seek
            ' places the write position at the end of the existing data so the two parts join.
            request.AddRange(n)

            Dim response As System.Net.HttpWebResponse = Nothing
            ' 开始下载 
            Try
                response = CType(request.GetResponse(), System.Net.HttpWebResponse)
                fDown.Seek(n, IO.SeekOrigin.Current)
                nRead = response.GetResponseStream().Read(fBuf, 0, 2560)

                While nRead > 0
                    fDown.Write(fBuf, 0, nRead)
                    nRead = response.GetResponseStream().Read(fBuf, 0, 2560)
                    iCnt += 1
                    If iCnt = iStep Then
                        i += 1
                        If i < 26 Then ProgressBar1.Value = 6 + i
                        Application.DoEvents()
                        iCnt = 0
                    End If
                End While

                fDown.Close()
                response.GetResponseStream().Close()
                iRet = 1
            Catch
                fDown.Close()
                If response IsNot Nothing Then response.Close()
                iRet = -1
            End Try
        Else
            Dim fDown As IO.FileStream = IO.File.Create(fileTemp)

            Dim request As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(uri), System.Net.HttpWebRequest)
            Dim response As System.Net.HttpWebResponse = Nothing

            ' 开始下载 
            Try
                response = CType(request.GetResponse(), System.Net.HttpWebResponse)
                nRead = response.GetResponseStream().Read(fBuf, 0, 2560)

                While nRead > 0
                    fDown.Write(fBuf, 0, nRead)
                    nRead = response.GetResponseStream().Read(fBuf, 0, 2560)
                    iCnt += 1
                    If iCnt = iStep Then
                        i += 1
                        If i < 26 Then ProgressBar1.Value = 6 + i
                        Application.DoEvents()
                        iCnt = 0
                    End If
                End While

                fDown.Close()
                response.GetResponseStream().Close()
                iRet = 1
            Catch
                fDown.Close()
                If response IsNot Nothing Then response.Close()
                iRet = -1
            End Try
        End If

        If iRet > 0 Then
            Dim n As Integer = 0
            Try
                n = Math.Ceiling(My.Computer.FileSystem.GetFileInfo(fileTemp).Length / 1024)
            Catch ex As Exception
            End Try

            ' Compares whole kilobytes rounded up with nSize. A short result returns 0 without
            ' renaming, so the next call resumes the partial file.
            If n < nSize Then
                Return 0
            End If

            Dim j = fileName.LastIndexOf("\")
            Dim fName As String = fileName.Substring(j + 1)

            ' RenameFile takes only the new file name, not a full path, so the folder part of
            ' fileName is removed first.
            My.Computer.FileSystem.RenameFile(fileTemp, fName)

            ProgressBar1.Value = 31
            Application.DoEvents()
        End If

        Return iRet
    End Function

End Class
