' J6 the XML invoice reader
Public Class ReaderTests
    Public Sub New()
        Fresh()
    End Sub

    <Fact>
    Public Sub TheReaderIsInstalledInInstallModeAndStartedInRunMode()
        Const sReader As String = "C:\XML365\InvoiceReader.exe"
        Using frm As VersionMgt.FrmAll = OpenMenu(), ans As New Answers()
            frm.RadioInstall.Checked = True
            'Shell, which starts it with /install, refuses here a fresh copy: it is not marked executable
            Dim ex As Exception = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Click(frm.LabelXML))
            Assert.IsType(Of IO.FileNotFoundException)(ex.InnerException)
            Assert.Equal(IO.File.ReadAllBytes(Www & "/downloads-a.example/InvoiceReader.exe"), IO.File.ReadAllBytes(sReader))
            Assert.True(IO.File.Exists("XML格式数电票阅读器.exe"))     'RenameFile puts it in the working folder here
            Assert.False(IO.File.Exists("bravaLix\xmlReader.exe"))

            ChMod(sReader, &O755)
            Launchable(sReader)
            frm.RadioRun.Checked = True
            Click(frm.LabelXML)
            Assert.Empty(ans.Messages)
        End Using
        Assert.Equal({Dir & "/work/" & sReader & " | " & Dir & "/work | "}, Launches())
    End Sub
End Class
