' J1 the menu, J9 the settings store
Public Class StartTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so Fresh runs before every test here.
        Fresh()
    End Sub

    <Fact>
    Public Sub MenuOpensInRunModeAndRadiosSwitchModeAndPrompt()
        Using frm As VersionMgt.FrmAll = OpenMenu()
            Assert.True(frm.RadioRun.Checked)
            Assert.Equal("点击选择要运行的软件：", frm.Lbl2.Text)

            ' The checked radio sets Q_Job, 0 for install and 1 for run, and the Lbl2 prompt
            ' follows it.
            frm.RadioInstall.Checked = True
            Assert.Equal(0, frm.Q_Job)
            Assert.Equal("点击选择要安装或升级的软件：", frm.Lbl2.Text)

            frm.RadioRun.Checked = True
            Assert.Equal(1, frm.Q_Job)
            Assert.Equal("点击选择要运行的软件：", frm.Lbl2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreSavedChangedAndReadBack()
        Assert.True(SaveQFSettings("TaxBrowser", "C:\bravaLix\Sys\TaxBrowser.exe", 2))
        Assert.True(SaveQFSettings("bravaLix", "C:\bravaLix\Sys", 2))
        ' Saving TaxBrowser a second time replaces its path instead of adding another entry, and
        ' the bravaLix entry stays as it was.
        Assert.True(SaveQFSettings("TaxBrowser", "D:\bravaLix\Sys\TaxBrowser.exe", 2))

        ' The store is one file at a rooted path on the current drive.
        Assert.True(IO.File.Exists("\Dorvera.tbl"))
        Assert.Equal("D:\bravaLix\Sys\TaxBrowser.exe", GetQFSettings("TaxBrowser", 2))
        Assert.Equal("C:\bravaLix\Sys", GetQFSettings("bravaLix", 2))
    End Sub

    <Fact>
    Public Sub MissingOrNamelessSettingsGiveNothing()
        Assert.Equal("", GetQFSettings("QuickHR", 2))     'no settings file yet
        ' A whitespace-only name is refused with False before any file is written.
        Assert.False(SaveQFSettings(" ", "x", 2))
        Assert.False(IO.File.Exists("\Dorvera.tbl"))

        SaveQFSettings("QuickHR", "/x\QuickHR\Sys\QuickHR.exe", 2)
        ' Once the file exists, an unknown or empty name still reads back as an empty string.
        Assert.Equal("", GetQFSettings("QuickTax", 2))
        Assert.Equal("", GetQFSettings("", 2))
    End Sub
End Class
