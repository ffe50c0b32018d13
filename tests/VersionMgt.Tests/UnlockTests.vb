' ModADS.Unlock4File: the downloaded-file mark, through kernel32
Public Class UnlockTests
    Public Sub New()
        Fresh()
    End Sub

    <Fact>
    Public Sub TheDownloadMarkIsRemovedWhereThereIsOne()
        IO.File.WriteAllText("a.exe", "")
        IO.File.WriteAllText("a.exe:Zone.Identifier", "[ZoneTransfer]")
        IO.File.WriteAllText("b.exe", "")
        ' The mark is an alternate data stream, written here both with and without the explicit
        ' :$DATA stream type.
        IO.File.WriteAllText("b.exe:Zone.Identifier:$DATA", "[ZoneTransfer]")
        IO.File.WriteAllText("c.exe", "")

        ' Unlock4File returns 2 for all three files, even c.exe, which has no mark.
        Assert.Equal(2, Unlock4File("a.exe"))
        Assert.Equal(2, Unlock4File("b.exe"))
        Assert.Equal(2, Unlock4File("c.exe"))

        Assert.False(IO.File.Exists("a.exe:Zone.Identifier"))
        Assert.False(IO.File.Exists("b.exe:Zone.Identifier:$DATA"))
        Assert.True(IO.File.Exists("a.exe") AndAlso IO.File.Exists("b.exe") AndAlso IO.File.Exists("c.exe"))
    End Sub
End Class
