' J4 install or upgrade a product, J5 run it
Public Class ProductTests
    Public Sub New()
        Fresh()
    End Sub

    'the menu's answers for an install: the browser's folder in the step-one dialog, then the product's
    Private Function Installer(sBrowser As String, sPath As String) As Func(Of Form, Boolean)
        Return Function(f As Form)
                   If TypeOf f Is VersionMgt.FrmBrowser Then
                       With CType(f, VersionMgt.FrmBrowser)
                           .TextBoxPath.Text = sBrowser
                           .Button1.PerformClick()
                       End With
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

    <Fact>
    Public Sub AutoInvoiceInstallsFromTheMenuAfterTheBrowserStep()
        Dim sPath As String = Dir & "/inst\AutoInv"
        Launchable(sPath & "\Sys\AutoInvoice.exe")
        Using frm As New VersionMgt.FrmAll(), ans As New Answers(Installer(Dir & "/inst\bravaLix", sPath))
            frm.Show()
            frm.RadioInstall.Checked = True
            Click(frm.LabelAutoInv)

            Assert.Equal("", String.Join(vbLf, ans.Faults))
            Assert.Equal({"恭喜，已经顺利下载软件包，您可以开始使用了！"}, ans.Messages.ToArray())
        End Using
        Assert.True(Placed(Dir & "/inst\bravaLix\Sys\TaxBrowser.exe"))
        For Each s As String In {"\db\s2ndPY.qdb", "\db\SPBM.tbl", "\Sys\s2ndPY.qdb", "\Sys\System.Data.SqlClient.dll", "\Sys\zxing.dll",
                                 "\Sys\sqlceca40.dll", "\Sys\sqlcecompact40.dll", "\Sys\sqlceer40EN.dll", "\Sys\sqlceme40.dll",
                                 "\Sys\sqlceqp40.dll", "\Sys\sqlcese40.dll", "\Sys\System.Data.SqlServerCe.dll",
                                 "\db\Ver1.txt", "\db\ini.tbl", "\Sys\AutoInvoice.exe"}
            Assert.True(Placed(sPath & s), s)
        Next
        Assert.Equal("TargetPath=" & sPath & "\Sys\AutoInvoice.exe", IO.File.ReadAllLines(sPath & "\AutoInvoice批量开票助手.lnk")(0))
        Assert.Equal(sPath & "\Sys\AutoInvoice.exe", GetQFSettings("AutoInvoice"))
        Assert.Contains("inst\AutoInv\Sys\AutoInvoice.exe | ", Launches()(0))
    End Sub
End Class
