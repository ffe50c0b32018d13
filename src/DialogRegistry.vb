''' <summary>
''' Registers the browser so Windows can start it by name: the caller sets its folder through
''' Q_Path4App before Load copies it into TextBoxPath; OK writes that value into the current user's
''' App Paths key for TaxBrowser.exe, while Cancel writes nothing; both set DialogResult and close.
''' </summary>
Public Class DialogRegistry
    Dim sPath4App As String = ""    '浏览器 TaxBrowser.exe 所在目录

    Public WriteOnly Property Q_Path4App As String
        Set(value As String)
            sPath4App = value
        End Set
    End Property

    Private Sub DialogRegistry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBoxPath.Text = sPath4App
    End Sub

    '在系统中登记浏览器，以便按名称启动
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Using oKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\TaxBrowser.exe")
            ' The default value holds the full exe path (C:\bravaLix\Sys gives
            ' C:\bravaLix\Sys\TaxBrowser.exe), and Path holds the folder alone.
            oKey.SetValue("", sPath4App & "\TaxBrowser.exe")
            oKey.SetValue("Path", sPath4App)
        End Using
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
