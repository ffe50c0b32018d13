Imports System.Threading

Public Class FrmAll
    ''' <summary>
    ''' Holds the job mode: 1 means run, 0 means install, and -1 means uninstall. LoadInitial sets
    ''' it from the executable path, and the two radio buttons change it afterwards.
    ''' </summary>
    Private iJobMode As Int16 = 0
    ''' <summary>
    ''' Tracks load state: 0 means not initialised yet, -1 means the uninstall path ran and the form
    ''' must exit, 1 means LoadInitial finished, and 2 means the one-time work in Activated is done.
    ''' </summary>
    Private iLoaded As Int32 = 0
    ''' <summary>
    ''' A caller can preset the mode before the form loads. Load reads it only to tick RadioRun, and
    ''' LoadInitial then overwrites iJobMode from the executable path.
    ''' </summary>
    Public Property Q_Job As Int16
        Get
            Return iJobMode
        End Get
        Set(value As Int16)
            iJobMode = value
        End Set
    End Property

    Private Sub FrmAll_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If iJobMode > 0 Then
            RadioRun.Checked = True
        End If
        ' Only direct children of the form are scanned, so labels nested inside panels get no
        ' hover effect. The handlers cast the sender to Label, so every control whose name starts
        ' with "Label" must be a Label.
        For Each ctl As Control In Me.Controls
            If ctl.Name.StartsWith("Label") Then
                AddHandler ctl.MouseEnter, AddressOf Label_MouseEnter
                AddHandler ctl.MouseLeave, AddressOf Label_MouseLeave
            End If
        Next
        ' sDesk is shared state that defaults to the user's desktop. LoadInitial and the uninstall
        ' path build the launcher copy's path from it.
        If String.IsNullOrEmpty(sDesk) Then
            sDesk = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If
        ' LoadInitial is also reached from Activated while iLoaded is still 0. This guard keeps it
        ' to a single run.
        If iLoaded = 0 Then
            LoadInitial()
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' If the browser process is already running, its window is brought forward. Otherwise the
        ' browser form opens, but only when CheckBrowserExists(1) returns less than 1.
        Dim m_ProcessID As Int32 = GetProcessIDof("TaxBrowser")

        If m_ProcessID > 0 Then
            Try
                ' Activation failures are swallowed, so a process without a usable window just
                ' leaves the click with no effect.
                AppActivate(m_ProcessID)
            Catch ex As Exception

            End Try
        Else
            ' The form's default instance is disposed after the modal dialog, so the next
            ' reference to FrmBrowser yields a fresh form.
            Dim FrmA As VersionMgt.FrmBrowser = FrmBrowser
            If FrmA.CheckBrowserExists(1) < 1 Then
                FrmA.ShowDialog()
                FrmA.Dispose()
            End If
            FrmA = Nothing
        End If
    End Sub
    Private Sub Label_MouseEnter(sender As Object, e As EventArgs)
        Dim lablex As Label = CType(sender, Label)
        ' A new Font is built from the old one with the hover style applied. The old Font is
        ' disposed only after the label holds the new one.
        Dim fOld As Font = lablex.Font
        lablex.Font = New Font(fOld, FontStyle.Underline)
        fOld.Dispose()
    End Sub

    Private Sub Label_MouseLeave(sender As Object, e As EventArgs)
        Dim lablex As Label = CType(sender, Label)
        Dim fOld As Font = lablex.Font
        lablex.Font = New Font(fOld, FontStyle.Regular)
        fOld.Dispose()
    End Sub

    ''' <summary>
    ''' Switching to run mode sets iJobMode to 1 and changes the prompt to ask which software to
    ''' run.
    ''' </summary>
    Private Sub RadioRun_CheckedChanged(sender As Object, e As EventArgs) Handles RadioRun.CheckedChanged
        If RadioRun.Checked Then
            iJobMode = 1
            Lbl2.Text = "点击选择要运行的软件："
        End If
    End Sub

    ''' <summary>
    ''' Switching to install mode sets iJobMode to 0 and changes the prompt to ask which software to
    ''' install or upgrade.
    ''' </summary>
    Private Sub RadioInstall_CheckedChanged(sender As Object, e As EventArgs) Handles RadioInstall.CheckedChanged
        If RadioInstall.Checked Then
            iJobMode = 0
            Lbl2.Text = "点击选择要安装或升级的软件："
        End If
    End Sub

    Private Sub LabelBrowser_Click(sender As Object, e As EventArgs) Handles LabelBrowser.Click
        ' If the shared sPath365 does not end with the suite folder name, it is rebuilt from the
        ' startup path before any browser form uses it.
        If Not sPath365.EndsWith("bravaLix") Then
            sPath365 = GetDefaultPath365(Application.StartupPath)
        End If
        ' In run mode, an existing browser process is activated. Otherwise the browser form opens
        ' with Q_AutoInstall = 2, and only when the browser check fails.
        If iJobMode = 1 Then
            Dim m_ProcessID As Int32 = GetProcessIDof("TaxBrowser")

            If m_ProcessID > 0 Then
                Try
                    AppActivate(m_ProcessID)
                Catch ex As Exception

                End Try
            Else
                Dim iret As Int32
                Dim FrmA As VersionMgt.FrmBrowser = FrmBrowser
                iret = FrmA.CheckBrowserExists(1)
                If iret < 1 Then
                    FrmA.Q_AutoInstall = 2
                    FrmA.ShowDialog()
                    FrmA.Dispose()
                End If
                FrmA = Nothing
            End If
        Else
            ' In install mode the browser form always opens, with Q_AutoInstall = 0 and Q_Install
            ' = 1, and no existence check is made first.
            Dim FrmA As VersionMgt.FrmBrowser = FrmBrowser
            FrmA.Q_AutoInstall = 0
            FrmA.Q_Install = 1
            FrmA.ShowDialog()
            FrmA.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Runs the shared per-product flow. In run mode it first tries to activate an already running
    ''' product and returns if one is found. Otherwise it makes sure the browser is present for
    ''' types 1 to 14, resolves sAppStart and sTarget, and opens the Main form in run or install
    ''' mode.
    ''' </summary>
    Private Sub ClickProduct(iType As Integer)
        iProductType = iType
        If iJobMode = 1 Then    ' Choose to run
            SetVariables4ProductType()
            Dim m_ProcessID As Int32 = GetProcessIDof(sAppType)
            If m_ProcessID > 0 Then
                Try
                    AppActivate(m_ProcessID)
                Catch ex As Exception

                End Try
                Return
            End If
        End If
        If Not sPath365.EndsWith("bravaLix") Then
            sPath365 = GetDefaultPath365(Application.StartupPath)
        End If
        ' And does not short-circuit, and only types 1 through 14 need the browser. Types 15, 16
        ' and 17 skip this check.
        If iProductType > 0 And iProductType < 15 Then
            Dim iret As Int32
            Dim FrmA As VersionMgt.FrmBrowser = FrmBrowser
            iret = FrmA.CheckBrowserExists(0)
            If iret < 1 Then
                FrmA.Q_AutoInstall = 1
                FrmA.ShowDialog()
                FrmA.Dispose()
            End If
            FrmA = Nothing
        End If

        ' The product settings are reapplied before the target path is built.
        ' SetVariables4ProductType resets sAppFolder to its default on each call, so this also
        ' clears any folder left over from earlier.
        iProductType = iType
        SetVariables4ProductType()
        ' For example, sAppStart "D:\X" with type 5 gives "D:\X\Sys\TaxInvoices.exe".
        sTarget = sAppStart + "\Sys\" + sAppType + ".exe"
        Dim ExistV As String = ""
        If Not My.Computer.FileSystem.FileExists(sTarget) Then
            ' The QuickTax settings are read under the QuickHR key, and the folder is forced to
            ' QuickHR.
            If sAppType = "QuickTax" Then
                ExistV = GetQFSettings("QuickHR", 2)
                sAppFolder = "QuickHR"
            Else
                ExistV = GetQFSettings(sAppType, 2)
                ' A stored path ending in .exe is dropped if that file is gone. A stored value
                ' that does not end in .exe is kept as it is.
                If ExistV.EndsWith(".exe") Then
                    If Not My.Computer.FileSystem.FileExists(ExistV) Then
                        ExistV = ""
                    End If
                End If
            End If
            If String.IsNullOrEmpty(ExistV) Then

                ' The drive is D: when sPath365 starts with "D" and C: otherwise.
                Dim sDrv As String = "C:"
                If sPath365.StartsWith("D") Then
                    sDrv = "D:"
                End If
                If String.IsNullOrEmpty(sAppFolder) Then
                    sAppStart = sDrv + "\bravaLix"
                Else
                    sAppStart = sDrv + "\" + sAppFolder
                End If
            Else
                Dim iPos As Int32
                ' The executable name is cut off first, then a trailing \Sys. For example,
                ' "E:\QuickHR\Sys\QuickTax.exe" becomes "E:\QuickHR\Sys", which becomes
                ' "E:\QuickHR".
                If ExistV.EndsWith(".exe") Then
                    iPos = ExistV.LastIndexOf("\")
                    ExistV = ExistV.Substring(0, iPos)
                End If
                If ExistV.EndsWith("\Sys") Then
                    iPos = ExistV.LastIndexOf("\")
                    ExistV = ExistV.Substring(0, iPos)
                End If
                sAppStart = ExistV
            End If
            sTarget = sAppStart + "\Sys\" + sAppType + ".exe"
        End If
        ' In run mode, Main opens only when CheckTargetExists(1) returns less than 1. In install
        ' mode, Main always opens with Q_Install = 1.
        If iJobMode = 1 Then    ' To run
            Dim FrmA As VersionMgt.Main = Main
            Dim iret As Int32
            iret = FrmA.CheckTargetExists(1)
            If iret < 1 Then
                FrmA.Q_Install = 1
                FrmA.ShowDialog()
                FrmA.Dispose()
            End If
            FrmA = Nothing
        Else    'To install
            Dim FrmA As VersionMgt.Main = Main
            FrmA.Q_Install = 1
            FrmA.ShowDialog()
            FrmA.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Each label passes a product code that matches a case in SetVariables4ProductType: 1, 6, 5
    ''' and 3.
    ''' </summary>
    Private Sub LabelAutoInv_Click(sender As Object, e As EventArgs) Handles LabelAutoInv.Click
        ClickProduct(1)
    End Sub

    Private Sub LabelSend_Click(sender As Object, e As EventArgs) Handles LabelSend.Click
        ClickProduct(6)
    End Sub

    Private Sub LabelTaxInv_Click(sender As Object, e As EventArgs) Handles LabelTaxInv.Click
        ClickProduct(5)
    End Sub

    Private Sub LabelEasyTax_Click(sender As Object, e As EventArgs) Handles LabelEasyTax.Click
        ClickProduct(3)
    End Sub

    Private Sub LabelXML_Click(sender As Object, e As EventArgs) Handles LabelXML.Click
        ' The install radio forces a fresh download and install. Otherwise an existing reader is
        ' simply launched.
        If RadioInstall.Checked Then
            CheckReader2Install(1)
        Else
            CheckReader2Install(0)
        End If
    End Sub
    ''' <summary>
    ''' With iForce 0, an existing reader is launched and the method returns. With iForce 1, or when
    ''' no reader exists, a temporary file in sSysPath is downloaded, copied over sTarget, renamed
    ''' to a display name, and the copy is launched with /install. If the delete, download or copy
    ''' fails, the user sees a message and the method stops.
    ''' </summary>
    Private Sub CheckReader2Install(iForce As Int16)

        Dim iRet As Int16
        Dim sAppPath As String = "C:\XML365", sSysPath As String
        If My.Computer.FileSystem.DirectoryExists(sAppPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sAppPath)
        End If
        sTarget = sAppPath + "\InvoiceReader.exe"
        If My.Computer.FileSystem.FileExists(sTarget) Then
            If iForce = 0 Then
                Shell(sTarget, AppWinStyle.NormalFocus)
                Return
            Else
                Try
                    ' File attributes are reset to Normal so the overwriting CopyFile further down
                    ' can replace a read-only copy.
                    System.IO.File.SetAttributes(sTarget, IO.FileAttributes.Normal)
                Catch ex As Exception

                End Try
            End If
        End If

        ' A trailing "\Sys" (4 characters) is stripped from the folder. For example, "C:\X\Sys"
        ' becomes "C:\X".
        sSysPath = sAppFolder
        If sAppFolder.EndsWith("\Sys") Then
            Dim iLen As Int32 = sAppFolder.Length
            sSysPath = sAppFolder.Substring(0, iLen - 4)
        End If
        Dim sTmpTarget As String = sSysPath + "\xmlReader.exe"
        iRet = 0
        ' A stale temporary file is deleted first. If it cannot be removed, the user is told to
        ' delete it by hand and nothing is downloaded.
        With My.Computer.FileSystem
            Try
                If .FileExists(sTmpTarget) Then
                    .DeleteFile(sTmpTarget)
                End If
            Catch ex As Exception
                iRet = -1
                MsgBox("需要手动删除：" + sTmpTarget, MsgBoxStyle.Critical)
            End Try
        End With
        If iRet < 0 Then
            Return
        End If
        Try
            My.Computer.Network.DownloadFile("https://downloads-a.example/InvoiceReader.exe", sTmpTarget)
            ' The method pauses briefly after the download before the file is touched again.
            Thread.Sleep(300)
        Catch ex As Exception
            iRet = -1
            MsgBox("Failed to download:" + vbCrLf + ex.Message, MsgBoxStyle.Critical, "xmlReader")
        End Try
        If iRet < 0 Then
            Return
        End If
        Unlock4File(sTmpTarget)
        Try
            My.Computer.FileSystem.CopyFile(sTmpTarget, sTarget, True)
        Catch ex As Exception
            iRet = -1
            MsgBox("Failed to copy." + vbCrLf + ex.Message, MsgBoxStyle.Critical, "InvoiceReader")
        End Try
        If iRet < 0 Then
            Return
        End If

        ' After the copy succeeds, the temporary file is renamed to its display name, replacing
        ' any earlier one. Failures at this step are ignored, and the install still launches.
        Dim sFakeTarget As String = sSysPath + "\XML格式数电票阅读器.exe"
        With My.Computer.FileSystem
            Try
                If .FileExists(sFakeTarget) Then
                    .DeleteFile(sFakeTarget)
                End If
                .RenameFile(sTmpTarget, "XML格式数电票阅读器.exe")
            Catch ex As Exception

            End Try
        End With
        Shell(sTarget + " /install", AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' The sTarget declared here is local and shadows the shared sTarget, so ClickProduct's target
    ''' path is not changed by this method.
    ''' </summary>
    Private Sub LoadInitial()
        Dim iret As Int16, sArgs As String, sTarget As String
        iLoaded = 0
        sAppStart = Application.StartupPath
        ' When running from a Debug build folder, sAppStart is fixed to the suite folder on drive
        ' D.
        If sAppStart.EndsWith("Debug") Then
            sAppStart = "D:\bravaLix"
        End If
        sArgs = Environment.CommandLine
        ' USERPROFILE is used first, with APPDATA as the fallback.
        sUserPath = Environ("USERPROFILE")
        If String.IsNullOrEmpty(sUserPath) Then
            sUserPath = Environ("APPDATA")
        End If
        If String.IsNullOrEmpty(sDesk) Then
            sDesk = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If
        sTarget = Application.ExecutablePath
        sFixedDrives = GetFixedDrivesList()
        ' Run mode is the default. Keywords in the full executable path, folders included, then
        ' switch the mode. Contains is case-sensitive, which is why both "install" and "Install"
        ' are tested. "Uninstall" must be tested before "install", because "Uninstall" contains
        ' "install" and would otherwise fall into install mode.
        iJobMode = 1

        If sTarget.Contains(".zip") Then
            iJobMode = 0
        ElseIf sTarget.Contains("Upgrade") Then
            iJobMode = 0
        ElseIf sTarget.Contains("Uninstall") Then
            iJobMode = -1
        ElseIf sTarget.Contains("install") Then
            iJobMode = 0
        ElseIf sTarget.Contains("Install") Then
            iJobMode = 0
        End If
        ' Ticking the radio button fires its handler, which also updates the prompt text.
        If iJobMode = 0 Then
            RadioInstall.Checked = True
        End If

        ' The uninstall path removes the desktop copy of the launcher if there is one, or
        ' otherwise just shows a message. Setting iLoaded to -1 then makes Activated exit the
        ' application.
        If iJobMode < 0 Then   ' to Uninst
            sTarget = sDesk + "\bravaLix数电发票全能助手.exe"
            If My.Computer.FileSystem.FileExists(sTarget) Then
                My.Computer.FileSystem.DeleteFile(sTarget)
                MsgBox("已从桌面移除bravaLix数电发票全能助手", MsgBoxStyle.Information)
            Else
                MsgBox("bravaLix系列软件都是绿色软件，删除对应文件与文件夹即可移除", MsgBoxStyle.Information)
            End If
            iLoaded = -1
            Return
        End If

        ' The path is reduced to the file name. For example, "C:\Apps\EasyTax1.exe" becomes
        ' "EasyTax1.exe".
        iret = sTarget.LastIndexOf("\")
        sTarget = sTarget.Substring(iret + 1)
        iProductType = 0

        ' The first matching keyword decides the product, so order matters. For example,
        ' "AutoEasyTax.exe" matches "Auto" and gets type 1. The launcher's own name keeps type 0
        ' and places a copy of itself on the desktop.
        If sTarget.Contains("全能助手") Then    ' 从其他位置启动
            iProductType = 0
            If String.IsNullOrEmpty(sDesk) Then
                sDesk = My.Computer.FileSystem.SpecialDirectories.Desktop
            End If
            sTarget = sDesk + "\bravaLix数电发票全能助手.exe"
            If Not My.Computer.FileSystem.FileExists(sTarget) Then
                My.Computer.FileSystem.CopyFile(Application.ExecutablePath, sTarget)
            End If
        ElseIf sTarget.Contains("Auto") Then
            iProductType = 1
        ElseIf sTarget.StartsWith("EasyVAT") Then
            iProductType = 11
        ElseIf sTarget.Contains("Browser") Then
            iProductType = 12
        ElseIf sTarget.Contains("browser") Then
            iProductType = 12
        ElseIf sTarget.Contains("浏览器") Then
            iProductType = 12
        ElseIf sTarget.Contains("EasyTax") Then
            iProductType = 3
        ElseIf sTarget.Contains("进项") Then
            iProductType = 5
        ElseIf sTarget.Contains("销项") Then
            iProductType = 6
        ElseIf sTarget.StartsWith("e-Invoice") Then
            iProductType = 7
        ElseIf sTarget.StartsWith("EasyADM") Then
            iProductType = 8
        ElseIf sTarget.StartsWith("Expense") Then
            ' sAppType is also set by case 15 of SetVariables4ProductType, so the value assigned
            ' here is overwritten with the same string.
            sAppType = "ExpenseBook"
            iProductType = 15
        ElseIf sTarget.StartsWith("QuickTax") Then
            iProductType = 16
        ElseIf sTarget.StartsWith("QuickHR") Then
            iProductType = 17
        End If
        SetVariables4ProductType()

        ' iWith365 is 1 for types 1 to 15, and 0 for the launcher and for types 16 and 17.
        iWith365 = 0
        If iProductType > 0 And iProductType < 16 Then
            iWith365 = 1
        End If

        iLoaded = 1
    End Sub
    ''' <summary>
    ''' The folder and URL are reset to their defaults, then overridden for each type. Types 0, 2, 4
    ''' and any unlisted code leave sAppType and sAppName as they were before. Case order does not
    ''' affect matching.
    ''' </summary>
    Private Sub SetVariables4ProductType()
        sAppFolder = "bravaLix"
        sAppURL = "https://downloads-a.example/"
        Select Case iProductType
            Case 0
            Case 1
                sAppType = "AutoInvoice"
                sAppURL = "https://downloads-b.example/"
                sAppName = "AutoInvoice批量开票助手.exe"
            Case 2

            Case 11
                sAppType = "EasyVAT"
                sAppURL = "https://downloads-b.example/"
                sAppFolder = sAppType
                sAppName = "EasyVAT批量开票助理.exe"
            Case 3
                sAppType = "EasyTax"
                sAppName = "EasyTax进项税的批量勾选认证.exe"
                sAppFolder = "EasyTax"
            Case 4
            Case 5
                sAppType = "TaxInvoices"
                sAppName = "bravaLix进项发票归档与查验.exe"
            Case 6
                sAppType = "SalesInvoices"
                sAppName = "bravaLix销项数电票归档与发送.exe"
            Case 7
                sAppType = "e-Invoice"
                sAppName = "e-Invoice 电子发票归档系统.exe"
                sAppFolder = "e-Invoice"
                sAppURL = "https://downloads-c.example/"
            Case 8
                sAppType = "EasyADM"
                sAppName = "EasyADM 电子发票归档与报销.exe"
                sAppFolder = "e-Invoice"
                sAppURL = "https://downloads-c.example/"
            Case 12
                sAppType = "TaxBrowser"
                sAppName = "ixdaTor.exe"
            Case 15
                sAppType = "ExpenseBook"
                sAppName = "ExpenseBook 快捷报销登记系统.exe"
                sAppFolder = "ExpenseBook"
                sAppURL = "https://downloads-c.example/"
            Case 16
                sAppType = "QuickTax"
                sAppName = "QuickTax薪资管理系统.exe"
                sAppFolder = "QuickHR"
                sAppURL = "https://downloads-d.example/"
            Case 17
                sAppType = "QuickHR"
                sAppName = "QuickHR薪资管理系统.exe"
                sAppFolder = "QuickHR"
                sAppURL = "https://downloads-d.example/"
        End Select
    End Sub

    ''' <summary>
    ''' Runs on every activation as a small state machine. At 0 it loads, at -1 it exits, at 1 it
    ''' moves to 2 and dispatches once, and at 2 it returns at once. With type 0 the form stays open
    ''' as the chooser. Any other type hides the form, handles that product, and closes it.
    ''' </summary>
    Private Sub FrmAll_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If iLoaded = 0 Then
            LoadInitial()
        End If
        If iLoaded < 0 Then
            Me.Close()
            Application.Exit()
            Return
        End If
        If iLoaded < 2 Then
            iLoaded = 2
        Else
            Return
        End If
        If iProductType <= 0 Then
        Else
            ' The form is hidden before any modal dialog opens, so only the product's dialog is
            ' visible.
            Me.Hide()
            ' Type 12 opens only the browser: a running one is activated, and otherwise the
            ' browser form opens in mode 2 if the check fails.
            If iProductType = 12 Then
                Dim m_ProcessID As Int32 = GetProcessIDof("TaxBrowser")

                If m_ProcessID > 0 Then
                    Try
                        AppActivate(m_ProcessID)
                    Catch ex As Exception

                    End Try
                Else
                    Dim iret As Int32
                    Dim FrmA As VersionMgt.FrmBrowser = FrmBrowser
                    iret = FrmA.CheckBrowserExists(1)
                    If iret < 1 Then
                        FrmA.Q_AutoInstall = 2
                        FrmA.ShowDialog()
                        FrmA.Dispose()
                    End If
                    FrmA = Nothing
                End If
            Else
                ClickProduct(iProductType)
            End If
            Me.Close()
        End If
    End Sub

End Class
