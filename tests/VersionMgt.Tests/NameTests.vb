' J7 start under a name, J8 uninstall, and J4 with J9 through a name: copies of the exe started as a person would
Public Class NameTests
    Public Sub New()
        Fresh()
    End Sub

    'a product as an install left it in Dir/inst\<folder>, at the server's version
    Private Sub Installed(sType As String, sFolder As String, iType As Integer)
        Dim sPath As String = Dir & "/inst\" & sFolder
        IO.Directory.CreateDirectory(sPath & "\db")
        IO.File.WriteAllText(sPath & "\db\Ver" & iType & ".txt", "1.2")
        IO.File.Copy(Bin & "StandIn.exe", sPath & "\Sys\" & sType & ".exe")
        SaveQFSettings(sType, sPath & "\Sys\" & sType & ".exe", 2)
        Launchable(sPath & "\Sys\" & sType & ".exe")
    End Sub

    <Fact>
    Public Sub EachNameRunsItsProduct()
        Installed("TaxInvoices", "Tax", 5)
        Installed("EasyVAT", "EasyVAT", 11)
        Installed("ExpenseBook", "ExpenseBook", 15)

        For Each sName As String In {"进项发票.exe", "\EasyVAT.exe", "\ExpenseBook.exe"}
            Dim p As Process = StartAs(sName)
            If Not sName.Contains("Expense") Then Press("^TaxBrowser$", "alt+F4")    'the browser's step one
            Ended(p)
        Next

        Dim s() As String = Launches(3)
        Assert.Contains("inst\Tax\Sys\TaxInvoices.exe | ", s(0))
        Assert.Contains("inst\EasyVAT\Sys\EasyVAT.exe | ", s(1))
        Assert.Contains("inst\ExpenseBook\Sys\ExpenseBook.exe | ", s(2))
    End Sub

    <Fact>
    Public Sub AProductByNameInstallsItselfAfterTheBrowserCheck()
        Dim sBrowser As String = Dir & "/inst\bravaLix"
        IO.File.WriteAllText(sBrowser & "\Sys\TaxBrowser.exe", "installed")
        SaveQFSettings("TaxBrowser", sBrowser & "\Sys\TaxBrowser.exe", 2)
        Dim sPath As String = Dir & "/inst\EasyVAT"
        Launchable(sPath & "\Sys\EasyVAT.exe")

        Dim p As Process = StartAs("\EasyVAT.exe", sBrowser)    'from the browser's folder, where it finds the browser
        Press("^TaxBrowser$", "alt+F4")                 'the browser's step one
        Press("^EasyVAT", "alt Tab ctrl+a", sPath)      'its installer (Alt let go after alt+F4): the folder typed in
        Press("^EasyVAT", "shift+Tab Return")
        Press("^TaxBrowser$", "alt+F4")                 'the installer's own browser check
        Press("^VersionMgt$", "Return")                 'the install's closing message
        Ended(p)

        Assert.Equal(IO.File.ReadAllBytes(Www & "/downloads-b.example/EasyVAT.exe"), IO.File.ReadAllBytes(sPath & "\Sys\EasyVAT.exe"))
        Assert.Equal(sBrowser & "\Sys\TaxBrowser.exe", GetQFSettings("TaxBrowser"))
        Assert.Equal(sPath & "\Sys\EasyVAT.exe", GetQFSettings("EasyVAT"))
        Assert.Equal("TargetPath=" & sPath & "\Sys\EasyVAT.exe", IO.File.ReadAllLines(sPath & "\EasyVAT批量开票助理.lnk")(0))
        Assert.Contains("inst\EasyVAT\Sys\EasyVAT.exe | ", Launches()(0))
    End Sub

    <Fact>
    Public Sub QuickTaxByNameInstallsIntoQuickHRsFolderWithADesktopShortcut()
        Dim sPath As String = Dir & "/inst\QuickHR"
        SaveQFSettings("QuickHR", sPath & "\Sys\QuickHR.exe", 2)
        Launchable(sPath & "\Sys\QuickTax.exe")

        Dim p As Process = StartAs("\QuickTax.exe")
        Press("^QuickTax", "Return")        'not installed: its installer opens on QuickHR's folder
        Press("^VersionMgt$", "Return")     'the install's closing message
        Ended(p)

        Assert.Contains("inst\QuickHR\Sys\QuickTax.exe | ", Launches()(0))
        Assert.Equal("1.2", IO.File.ReadAllText(sPath & "\db\Ver16.txt"))
        Assert.Equal(IO.File.ReadAllBytes(Www & "/files1.example/QuickTax0.exe"), IO.File.ReadAllBytes(sPath & "\QuickTax薪资管理系统.exe"))
        Assert.Equal("TargetPath=" & sPath & "\QuickTax薪资管理系统.exe", IO.File.ReadAllLines(Dir & "/Desktop\QuickTax薪资管理系统.lnk")(0))
    End Sub

    <Fact>
    Public Sub TheHelpersNamePutsACopyOnTheDesktopAndUninstallRemovesIt()
        Dim sCopy As String = Dir & "/Desktop\bravaLix数电发票全能助手.exe"
        Dim p As Process = StartAs("数电发票全能助手.exe")
        Assert.True(Eventually(Function() IO.File.Exists(sCopy)))
        p.Kill()

        p = StartAs("Uninstall.exe")
        Press("^VersionMgt$", "Return")
        Ended(p)
        Assert.False(IO.File.Exists(sCopy))

        p = StartAs("Uninstall.exe")        'nothing to remove: it says how to remove the programs, and ends
        Press("^VersionMgt$", "Return")
        Assert.True(p.WaitForExit(15000))
    End Sub
End Class
