' J4 install or upgrade a product, J5 run it, J10 the folder button
Public Class ProductTests
    ''' <summary>
    ''' Each test gets a new folder and reset module variables.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    'the answers for an install: the browser's folder in the step-one dialog (none: closes it), then the product's
    Private Function Installer(sBrowser As String, sPath As String) As Func(Of Form, Boolean)
        ' One answer function serves the whole install: it fills the step-one browser dialog,
        ' accepts any registration, then types the product folder into Main and presses Button1.
        Return Function(f As Form)
                   If TypeOf f Is VersionMgt.FrmBrowser Then
                       ' Closing the dialog leaves the browser unchanged, and the product install
                       ' still goes on, as the tests that pass Nothing show.
                       If sBrowser Is Nothing Then f.Close() : Return True
                       CType(f, VersionMgt.FrmBrowser).TextBoxPath.Text = sBrowser
                       CType(f, VersionMgt.FrmBrowser).Button1.PerformClick()
                   ElseIf TypeOf f Is VersionMgt.DialogRegistry Then
                       CType(f, VersionMgt.DialogRegistry).OK_Button.PerformClick()
                   ElseIf TypeOf f Is VersionMgt.Main Then
                       With CType(f, VersionMgt.Main)
                           If .TextBoxPath.Text = "" Then Return False   'Activated fills it first
                           .TextBoxPath.Text = sPath
                           .Button1.PerformClick()
                       End With
                   End If
                   Return True
               End Function
    End Function

    Private Function ClickAutoInvoice(bInstall As Boolean, answer As Func(Of Form, Boolean)) As Answers
        Return ClickOnMenu("LabelAutoInv", bInstall, answer)
    End Function

    'AutoInvoice as an earlier install left it: an older build, and the db folder with its version unless bNoDb
    Private Function Installed(Optional bNoDb As Boolean = False) As String
        ' A literal folder name inside Dir, as with the browser.
        Dim sPath As String = Dir & "/inst\AutoInv"
        If Not bNoDb Then
            IO.Directory.CreateDirectory(sPath & "\db")
            IO.File.WriteAllText(sPath & "\db\Ver1.txt", "1.0")
        End If
        ' Text that differs from the served build, so a replacement shows in the bytes.
        IO.File.WriteAllText(sPath & "\Sys\AutoInvoice.exe", "older build")
        SaveQFSettings("AutoInvoice", sPath & "\Sys\AutoInvoice.exe", 2)
        Launchable(sPath & "\Sys\AutoInvoice.exe")
        Return sPath
    End Function

    ''' <summary>
    ''' Read once for the class from the download tree; it is what an install or upgrade must leave
    ''' in place.
    ''' </summary>
    Private Shared ReadOnly ServedAutoInvoice As Byte() = IO.File.ReadAllBytes(Www & "/downloads-b.example/AutoInvoice.exe")
    Private Const Done As String = "恭喜，已经顺利下载软件包，您可以开始使用了！"

    <Fact>
    Public Sub AutoInvoiceInstallsFromTheMenuAfterTheBrowserStep()
        Dim sPath As String = Dir & "/inst\AutoInv"
        Launchable(sPath & "\Sys\AutoInvoice.exe")

        ' The browser goes to inst\bravaLix in step one, then AutoInvoice goes to inst\AutoInv.
        Dim ans As Answers = ClickAutoInvoice(True, Installer(Dir & "/inst\bravaLix", sPath))

        Assert.Equal("", String.Join(vbLf, ans.Faults))
        Assert.Equal({Done}, ans.Messages.ToArray())
        Assert.True(Placed(Dir & "/inst\bravaLix\Sys\TaxBrowser.exe"))
        ' Besides the exe, the install must place the SQL CE DLLs, the data files and the version
        ' file.
        For Each s As String In {"\db\s2ndPY.qdb", "\db\SPBM.tbl", "\Sys\s2ndPY.qdb", "\Sys\System.Data.SqlClient.dll", "\Sys\zxing.dll",
                                 "\Sys\sqlceca40.dll", "\Sys\sqlcecompact40.dll", "\Sys\sqlceer40EN.dll", "\Sys\sqlceme40.dll",
                                 "\Sys\sqlceqp40.dll", "\Sys\sqlcese40.dll", "\Sys\System.Data.SqlServerCe.dll",
                                 "\db\Ver1.txt", "\db\ini.tbl", "\Sys\AutoInvoice.exe"}
            Assert.True(Placed(sPath & s), s)
        Next
        ' The saved shortcut's first line names its target.
        Assert.Equal("TargetPath=" & sPath & "\Sys\AutoInvoice.exe", IO.File.ReadAllLines(sPath & "\AutoInvoice批量开票助手.lnk")(0))
        Assert.Equal(sPath & "\Sys\AutoInvoice.exe", GetQFSettings("AutoInvoice"))
        Assert.Contains("inst\AutoInv\Sys\AutoInvoice.exe | ", Launches()(0))
    End Sub

    <Fact>
    Public Sub ADriveRootTypedGetsTheProductsFolder()
        ' A bare drive root for the product gets an AutoInvoice folder added.
        Dim ans As Answers = ClickAutoInvoice(True, Installer("D:\bravaLix", "D:\"))

        ' Exactly one fault: starting the installed exe from a drive path.
        Assert.IsType(Of ComponentModel.Win32Exception)(Assert.Single(ans.Faults))   'the start from a drive path, which Mono drops
        Assert.Equal({Done}, ans.Messages.ToArray())
        Assert.True(Placed("D:\AutoInvoice\Sys\AutoInvoice.exe"))
        Assert.Equal("D:\AutoInvoice\Sys\AutoInvoice.exe", GetQFSettings("AutoInvoice"))
    End Sub

    <Fact>
    Public Sub AnInstallOverAnOlderBuildReplacesItThroughTheBak()
        Dim sPath As String = Installed()

        ' Nothing skips the browser step, so only the product install is checked.
        Dim ans As Answers = ClickAutoInvoice(True, Installer(Nothing, sPath))

        Assert.Equal({Done}, ans.Messages.ToArray())
        Assert.Equal(ServedAutoInvoice, IO.File.ReadAllBytes(sPath & "\Sys\AutoInvoice.exe"))
        Assert.False(Placed(sPath & "\db\AutoInvoice.bak"))
        ' Assert.Single shows that the product was started once.
        Assert.Single(Launches())
    End Sub

    <Fact>
    Public Sub AMissingSqlCeFileGivesTheCodesMessageAndTheInstallGoesOn()
        Dim sPath As String = Dir & "/inst\AutoInv"
        Launchable(sPath & "\Sys\AutoInvoice.exe")
        Dim ans As Answers
        Using New Withheld("files3.example/SQLCE4.0/sqlceme40.dll")
            ans = ClickAutoInvoice(True, Installer(Nothing, sPath))
        End Using

        ' The missing SQL CE file shows its own message first, and the install still reaches its
        ' closing message.
        Assert.Equal({"请保证网络连接，需要下载必要的数据库组件程序以管理本地数据", Done}, ans.Messages.ToArray())
        ' sqlceer40EN.dll, listed before the withheld file, was placed; sqlceqp40.dll, listed
        ' after it, was not.
        Assert.True(Placed(sPath & "\Sys\sqlceer40EN.dll"))
        Assert.False(Placed(sPath & "\Sys\sqlceme40.dll"))
        Assert.False(Placed(sPath & "\Sys\sqlceqp40.dll"))
        Assert.True(Placed(sPath & "\Sys\AutoInvoice.exe"))
    End Sub

    <Fact>
    Public Sub AnInstalledProductRunsAfterUpgradingToTheServersNewerVersion()
        Dim sPath As String = Installed()

        ' Run mode on an installed product: the upgrade runs first, and no installer form is
        ' expected.
        Dim ans As Answers = ClickAutoInvoice(False, Installer(Nothing, Nothing))

        Assert.Equal("", String.Join(vbLf, ans.Faults))
        Assert.Contains("inst\AutoInv\Sys\AutoInvoice.exe | ", Launches()(0))
        Assert.Equal(ServedAutoInvoice, IO.File.ReadAllBytes(sPath & "\Sys\AutoInvoice.exe"))
        ' The version file goes from the 1.0 left by Installed to the server's 1.2.
        Assert.Equal("1.2", IO.File.ReadAllText(sPath & "\db\Ver1.txt"))
        Assert.True(Placed(sPath & "\AutoInvoice批量开票助手.lnk"))
    End Sub

    <Fact>
    Public Sub WithoutItsDbFolderAProductIsNotInstalledAndItsInstallerOpens()
        ' Without the db folder the product counts as not installed, even though its exe and
        ' setting exist.
        Dim sPath As String = Installed(bNoDb:=True)
        Dim sOpened As String = ""

        ClickAutoInvoice(False, Function(f As Form)
                                    If TypeOf f Is VersionMgt.Main Then
                                        With CType(f, VersionMgt.Main)
                                            If .TextBoxPath.Text = "" Then Return False
                                            sOpened = .Button1.Text & " " & .TextBoxPath.Text
                                        End With
                                    End If
                                    ' Every form is closed once read, so nothing gets installed or
                                    ' started.
                                    f.Close()
                                    Return True
                                End Function)

        Assert.Equal("下载安装 " & sPath, sOpened)
        ' No launch log exists, so the product was never started.
        Assert.False(IO.File.Exists(LaunchLog))    'nothing started
    End Sub

    <Fact>
    Public Sub TheFolderButtonFillsThePathBox()
        Dim sChosen As String = ""
        ClickAutoInvoice(True, Function(f As Form)
                                   If TypeOf f Is VersionMgt.Main Then
                                       With CType(f, VersionMgt.Main)
                                           If .TextBoxPath.Text = "" Then Return False
                                           ' The folder dialog opens with this path already
                                           ' chosen, so accepting it puts Dir into the path box.
                                           .FolderBrowserDialog1.SelectedPath = Dir
                                           .ButtonFolder.PerformClick()
                                           sChosen = .TextBoxPath.Text
                                       End With
                                       f.Close()
                                   ElseIf TypeOf f Is VersionMgt.FrmBrowser Then
                                       f.Close()
                                   ElseIf f.AcceptButton IsNot Nothing Then    'the folder dialog
                                       f.AcceptButton.PerformClick()
                                   End If
                                   Return True
                               End Function)
        Assert.Equal(Dir, sChosen)
    End Sub
End Class
