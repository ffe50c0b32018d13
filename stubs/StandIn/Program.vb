' Stand-in for every program that VersionMgt installs and starts (TaxBrowser, the invoicing
' products, InvoiceReader): it shows that it was started, with its own path, working folder and
' arguments. Where VERSIONMGT_STANDIN_LOG names a file, it appends that line there and ends.
Module Program
    Sub Main()
        Dim sLine As String = Reflection.Assembly.GetEntryAssembly().Location & " | " & IO.Directory.GetCurrentDirectory() & " | " & Command()
        Dim sLog As String = Environ("VERSIONMGT_STANDIN_LOG")
        If String.IsNullOrEmpty(sLog) Then
            System.Windows.Forms.MessageBox.Show(sLine, "Stand-in started")
        Else
            IO.File.AppendAllText(sLog, sLine & vbLf)
        End If
    End Sub
End Module
