' J2 install or upgrade the tax browser, J3 run it
Public Class BrowserTests
    ''' <summary>
    ''' The key that DialogRegistry writes under HKEY_CURRENT_USER; the tests read it back to check
    ''' the registration, or delete it to check that none happens.
    ''' </summary>
    Private Const AppPaths As String = "Software\Microsoft\Windows\CurrentVersion\App Paths\TaxBrowser.exe"

    ''' <summary>
    ''' Fresh gives each test its own folder and resets the shared module variables, so no test sees
    ''' another's files, settings or launches.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    'installs the browser from the menu in install mode into sPath, answering OK to the registration
    Private Function InstallFromMenu(sPath As String) As Answers
        ' Each form is answered once, because True keeps it taken: the browser form gets the
        ' folder and Button1, then is closed so its modal loop ends, and any registration dialog
        ' gets OK so the App Paths key is written.
        Return ClickOnMenu("LabelBrowser", True, Function(f As Form)
                                                     If TypeOf f Is VersionMgt.FrmBrowser Then
                                                         CType(f, VersionMgt.FrmBrowser).TextBoxPath.Text = sPath
                                                         CType(f, VersionMgt.FrmBrowser).Button1.PerformClick()
                                                         f.Close()
                                                     ElseIf TypeOf f Is VersionMgt.DialogRegistry Then
                                                         CType(f, VersionMgt.DialogRegistry).OK_Button.PerformClick()
                                                     End If
                                                     Return True
                                                 End Function)
    End Function

    <Fact>
    Public Sub BrowserInstallsIntoATypedFolderRegistersAndStarts()
        ' Only the part after the slash holds backslashes, so on Mono "inst\bravaLix" and what
        ' follows it form one literal file name inside Dir; Launchable adds the slash form so that
        ' the installed exe can be started.
        Dim sPath As String = Dir & "/inst\bravaLix"
        Launchable(sPath & "\Sys\TaxBrowser.exe")

        Dim ans As Answers = InstallFromMenu(sPath)

        ' Joining the faults makes a failure print every exception at once; an empty string means
        ' no answer threw and no form timed out.
        Assert.Equal("", String.Join(vbLf, ans.Faults))
        Assert.Equal({"恭喜，已经顺利下载软件包，您可以开始使用税局专用浏览器了！"}, ans.Messages.ToArray())
        ' Every file the browser needs must land under Sys, with WebView2Loader.dll once for each
        ' of the x64, arm64 and x86 runtimes.
        For Each s As String In {"Microsoft.Web.WebView2.WinForms.dll", "Microsoft.Web.WebView2.Core.dll", "System.Data.SqlClient.dll", "zxing.dll",
                                 "runtimes\win-x64\native\WebView2Loader.dll", "runtimes\win-arm64\native\WebView2Loader.dll",
                                 "runtimes\win-x86\native\WebView2Loader.dll", "TaxBrowser.exe"}
            Assert.True(Placed(sPath & "\Sys\" & s), s)
        Next
        ' The version file is named after product type 12, as in the Check2Upgrade test below.
        Assert.Equal("1.2", IO.File.ReadAllText(sPath & "\db\locales\Ver12.txt"))
        ' The TaxBrowser setting holds the exe itself, and the bravaLix setting holds its Sys
        ' folder.
        Assert.Equal(sPath & "\Sys\TaxBrowser.exe", GetQFSettings("TaxBrowser"))
        Assert.Equal(sPath & "\Sys", GetQFSettings("bravaLix"))
        Using oKey = My.Computer.Registry.CurrentUser.OpenSubKey(AppPaths)
            Assert.Equal(sPath & "\Sys\TaxBrowser.exe", oKey.GetValue(""))
            Assert.Equal(sPath & "\Sys", oKey.GetValue("Path"))
        End Using
        ' sPath365 keeps the browser's root folder, without Sys.
        Assert.Equal(sPath, sPath365)     'where the products look for it next
        ' The first launch line begins with the started exe's path, which proves that the
        ' installed browser ran.
        Assert.Contains("inst\bravaLix\Sys\TaxBrowser.exe | ", Launches()(0))
    End Sub

    <Fact>
    Public Sub ASecondInstallReplacesTheBrowserThroughTheBak()
        Dim sPath As String = Dir & "/inst\bravaLix"
        Launchable(sPath & "\Sys\TaxBrowser.exe")
        InstallFromMenu(sPath)
        IO.File.WriteAllText(sPath & "\Sys\TaxBrowser.exe", "older build")

        Dim ans As Answers = InstallFromMenu(sPath)

        Assert.Equal("", String.Join(vbLf, ans.Faults))
        Assert.Equal(IO.File.ReadAllBytes(Www & "/downloads.example/TaxBrowser.exe"), IO.File.ReadAllBytes(sPath & "\Sys\TaxBrowser.exe"))
        ' The .bak used during the swap must be gone afterwards.
        Assert.False(Placed(sPath & "\db\locales\TaxBrowser.bak"))
        ' Launches(2) waits for two lines: one start after each install.
        Assert.Equal(2, Launches(2).Length)
    End Sub

    <Fact>
    Public Sub BrowserStepOnDLeadsTheProductToDAndCancelRegistersNothing()
        My.Computer.Registry.CurrentUser.DeleteSubKey(AppPaths, False)
        Dim sProductPath As String = ""
        ' The product label in install mode runs the browser step first: the D menu item picks
        ' drive D and Button1 installs there, after which the product's installer shows where it
        ' will go.
        Dim ans As Answers = ClickOnMenu("LabelAutoInv", True, Function(f As Form)
                                                                   If TypeOf f Is VersionMgt.FrmBrowser Then
                                                                       CType(f, VersionMgt.FrmBrowser).DToolStripMenuItem.PerformClick()
                                                                       CType(f, VersionMgt.FrmBrowser).Button1.PerformClick()
                                                                   ElseIf TypeOf f Is VersionMgt.DialogRegistry Then
                                                                       CType(f, VersionMgt.DialogRegistry).Cancel_Button.PerformClick()
                                                                   ElseIf TypeOf f Is VersionMgt.Main Then
                                                                       sProductPath = CType(f, VersionMgt.Main).TextBoxPath.Text
                                                                       ' Returning False puts the form back, so a later
                                                                       ' tick hands it in again once its path box has been
                                                                       ' filled.
                                                                       If sProductPath = "" Then Return False
                                                                       f.Close()
                                                                   End If
                                                                   Return True
                                                               End Function)
        Assert.Equal("", String.Join(vbLf, ans.Faults))
        ' On Mono this drive path is a literal file name in the working folder.
        Assert.True(IO.File.Exists("D:\bravaLix\Sys\TaxBrowser.exe"))
        Assert.Equal("D:\bravaLix", sPath365)
        Assert.Equal("D:\bravaLix", sProductPath)
        ' OpenSubKey returns Nothing for a key that does not exist.
        Assert.Null(My.Computer.Registry.CurrentUser.OpenSubKey(AppPaths))
    End Sub

    <Fact>
    Public Sub AnUnreachableDownloadGivesTheCodesMessageAndNoCrash()
        Dim ans As Answers
        ' zxing.dll is missing from the download tree only inside this block, and Using puts it
        ' back even if the install throws.
        Using New Withheld("files.example/zxing.dll")
            ans = InstallFromMenu(Dir & "/inst\bravaLix")
        End Using
        Assert.Equal("", String.Join(vbLf, ans.Faults))
        ' The message names the file that could not be fetched, after a blank line.
        Assert.Equal({"请确保网络连接以下载软件安装包" & vbCrLf & vbCrLf & "zxing.dll"}, ans.Messages.ToArray())
        ' A failed download leaves no browser exe behind.
        Assert.False(Placed(Dir & "/inst\bravaLix\Sys\TaxBrowser.exe"))
    End Sub

    <Fact>
    Public Sub ADriveRootTypedGetsItsBravaLixFolder()
        Dim ans As Answers = InstallFromMenu("D:\")

        ' The install itself completes; the single fault is the start from a drive path.
        Assert.IsType(Of ComponentModel.Win32Exception)(Assert.Single(ans.Faults))   'the start from a drive path, which Mono drops
        Assert.Equal({"恭喜，已经顺利下载软件包，您可以开始使用税局专用浏览器了！"}, ans.Messages.ToArray())
        Assert.True(IO.File.Exists("D:\bravaLix\Sys\TaxBrowser.exe"))
        Assert.Equal("D:\bravaLix\Sys", GetQFSettings("bravaLix"))
    End Sub

    <Fact>
    Public Sub DefaultBrowserFolderIsTheBravaLixFolderOnCOrD()
        ' With no bravaLix folder present, an empty path, a Unix path and a folder on E all give
        ' C:\bravaLix.
        Assert.Equal("C:\bravaLix", GetDefaultPath365(""))
        Assert.Equal("C:\bravaLix", GetDefaultPath365("/usr/lib/versionmgt"))
        Assert.Equal("C:\bravaLix", GetDefaultPath365("E:\bravaLix"))
        ' A D: path that already ends in bravaLix is kept as it is.
        Assert.Equal("D:\tools\bravaLix", GetDefaultPath365("D:\tools\bravaLix"))
        IO.Directory.CreateDirectory("D:\bravaLix")
        ' Once D:\bravaLix exists it wins over an unrelated path on C.
        Assert.Equal("D:\bravaLix", GetDefaultPath365("C:\Program Files\VersionMgt"))
        IO.Directory.CreateDirectory("C:\bravaLix")
        ' When both C:\bravaLix and D:\bravaLix exist, C is chosen.
        Assert.Equal("C:\bravaLix", GetDefaultPath365("/usr/lib/versionmgt"))
    End Sub

    <Fact>
    Public Sub Check2UpgradeReplacesTheProgramOnlyForANewerVersion()
        ' Check2Upgrade works from these module variables, with its paths relative to the working
        ' folder.
        sPath4DB = "db" : iProductType = 12 : sAppType = "TaxBrowser" : sAppURL = "https://downloads.example/"
        sTarget = "Sys\TaxBrowser.exe"
        IO.File.WriteAllText(sTarget, "installed")
        IO.File.WriteAllText("db\Ver12.txt", "1.2")

        ' The argument is compared with the 1.2 in db\Ver12.txt: neither 1.2 nor the older 1.1
        ' replaces the program, and the result is 5 either way.
        Assert.Equal(5, Check2Upgrade("1.2"))
        Assert.Equal(5, Check2Upgrade("1.1"))
        Assert.Equal("installed", IO.File.ReadAllText(sTarget))

        ' 1.3 is newer, so the program is downloaded from sAppURL, the version file takes 1.3, and
        ' no TaxBrowser0.bak stays behind.
        Assert.Equal(5, Check2Upgrade("1.3"))
        Assert.Equal(IO.File.ReadAllBytes(Www & "/downloads.example/TaxBrowser.exe"), IO.File.ReadAllBytes(sTarget))
        Assert.Equal("1.3", IO.File.ReadAllText("db\Ver12.txt"))
        Assert.False(IO.File.Exists("db\TaxBrowser0.bak"))

        IO.File.WriteAllText(sTarget, "installed")
        sAppURL = "https://files2.example/"     'a host without it
        ' With no answer given, Answers only closes message boxes and records their texts.
        Using ans As New Answers()
            ' A host that lacks the file gives 2 and the network message, and leaves the program
            ' and its version file unchanged.
            Assert.Equal(2, Check2Upgrade("1.4"))
            Assert.Equal({"请确保网络连接以完成软件下载与升级更新"}, ans.Messages.ToArray())
        End Using
        Assert.Equal("installed", IO.File.ReadAllText(sTarget))
        Assert.Equal("1.3", IO.File.ReadAllText("db\Ver12.txt"))
    End Sub

    <Fact>
    Public Sub WithNothingInstalledTheRunLabelsOpenTheInstaller()
        Dim opened As New List(Of String)
        Using frm As VersionMgt.FrmAll = OpenMenu(),
              ans As New Answers(Function(f As Form)
                                     If TypeOf f Is VersionMgt.FrmBrowser Then
                                         With CType(f, VersionMgt.FrmBrowser)
                                             ' Stops the form from installing on its own before
                                             ' its button text and path box are read.
                                             .Timer1.Enabled = False     'the run label's automatic install
                                             opened.Add(.Button1.Text & .TextBoxPath.Text)
                                         End With
                                         f.Close()
                                     End If
                                     Return True
                                 End Function)
            Click(frm.LabelBrowser)
            ' A LinkLabel's link can't be clicked from code through a public method, so the
            ' protected OnLinkClicked is invoked for the first link.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(frm.LinkLabel1, {New LinkLabelLinkClickedEventArgs(frm.LinkLabel1.Links(0))})
        End Using
        ' Both ways of running open the installer on the default C:\bravaLix.
        Assert.Equal({"下载安装 C:\bravaLix", "下载安装 C:\bravaLix"}, opened.ToArray())
    End Sub

    <Fact>
    Public Sub UnderABrowserNameTheInstalledBrowserStartsAfterItsVersionCheck()
        Dim sPath As String = Dir & "/inst\bravaLix"
        ' The literal file already exists, so the run label finds the browser installed and checks
        ' its version instead of opening the installer.
        IO.File.WriteAllText(sPath & "\Sys\TaxBrowser.exe", "installed")
        Launchable(sPath & "\Sys\TaxBrowser.exe")

        Ended(StartAs("浏览器.exe", sPath))    'started from the browser's folder, where the installer copies the exe

        Assert.Contains("inst\bravaLix\Sys\TaxBrowser.exe | ", Launches()(0))
        ' After this start the version file is under Sys\locales, not under db\locales as after
        ' the menu install.
        Assert.Equal("1.2", IO.File.ReadAllText(sPath & "\Sys\locales\Ver12.txt"))
    End Sub
End Class
