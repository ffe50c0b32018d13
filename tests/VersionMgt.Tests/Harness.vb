Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The tests' surroundings: a fresh working folder for each test (a Windows path such as
' C:\bravaLix\Sys is one literal file name there), the download tree that stubs/setup.sh serves,
' the launches that the program stand-in logs, and copies of the exe started under a name.
Friend Module Harness
    Public Const Www As String = "/srv/versionmgt"
    Public ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"   'VersionMgt.exe and the stand-ins
    Public Dir As String        'this test's folder; the program works in Dir/work
    Public LaunchLog As String

    <DllImport("libc", EntryPoint:="symlink")>
    Private Function SymLink(sTarget As String, sLink As String) As Integer
    End Function

    <DllImport("libc", EntryPoint:="chmod")>
    Public Function ChMod(sPath As String, iMode As Integer) As Integer
    End Function

    Public Sub Fresh()
        Dir = IO.Path.Combine(IO.Path.GetTempPath(), "vmt-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        IO.Directory.CreateDirectory(Dir & "/work")
        IO.Directory.CreateDirectory(Dir & "/Desktop")
        Environment.CurrentDirectory = Dir & "/work"
        'the settings file \Dorvera.tbl is read back by DataTable.ReadXml as Dorvera.tbl
        SymLink("\Dorvera.tbl", Dir & "/work/Dorvera.tbl")
        LaunchLog = Dir & "/launches.log"
        Environment.SetEnvironmentVariable("VERSIONMGT_STANDIN_LOG", LaunchLog)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Dir & "/Desktop")
        sUserPath = "" : sDesk = Dir & "/Desktop" : sPath365 = "" : sAppStart = ""
        sTarget = "" : sAppType = "" : sAppName = "" : sAppFolder = "" : sAppURL = ""
        iProductType = 0 : iWith365 = 0
    End Sub

    'Mono starts a program from its path with the backslashes turned into slashes: a link there
    'lets the program installed under the literal name start
    Public Sub Launchable(sLiteral As String)
        Dim sPath As String = sLiteral.Replace("\", "/")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        SymLink(If(sLiteral.StartsWith("/"), sLiteral, Dir & "/work/" & sLiteral), sPath)
    End Sub

    'waits up to 15 s for a condition
    Public Function Eventually(bDone As Func(Of Boolean)) As Boolean
        Dim dEnd As Date = Now.AddSeconds(15)
        Do Until bDone()
            If Now > dEnd Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    'the programs the stand-in saw started: "path | working folder | arguments" lines
    Public Function Launches(Optional nWanted As Integer = 1) As String()
        Eventually(Function() IO.File.Exists(LaunchLog) AndAlso IO.File.ReadAllLines(LaunchLog).Length >= nWanted)
        Return If(IO.File.Exists(LaunchLog), IO.File.ReadAllLines(LaunchLog), New String() {})
    End Function

    'a file that the program placed under its literal (Windows) name
    Public Function Placed(sLiteral As String) As Boolean
        Return IO.File.Exists(sLiteral) OrElse IO.File.Exists(Dir & "/work/" & sLiteral)
    End Function

    Public Sub Click(ctl As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
    End Sub

    'the menu as a person finds it before a click: shown and activated (its first activation starts
    'the product of iProductType, as under a product's name)
    Public Function OpenMenu() As VersionMgt.FrmAll
        Dim frm As New VersionMgt.FrmAll()
        Dim bActive As Boolean = False
        AddHandler frm.Activated, Sub() bActive = True
        frm.Show()
        Eventually(Function()
                       Application.DoEvents()
                       Return bActive
                   End Function)
        Return frm
    End Function

    'clicks a label of the menu in install or run mode, answering the forms that it opens
    Public Function ClickOnMenu(sLabel As String, bInstall As Boolean, answer As Func(Of Form, Boolean)) As Answers
        Dim ans As New Answers(answer)
        Using frm As VersionMgt.FrmAll = OpenMenu()
            frm.RadioInstall.Checked = bInstall
            Click(frm.Controls(sLabel))
        End Using
        ans.Dispose()
        Return ans
    End Function

    'starts a copy of VersionMgt.exe named sName (in sFolder, else Dir/app) from the working folder
    Public Function StartAs(sName As String, Optional sFolder As String = Nothing) As Process
        Dim sApp As String = If(sFolder, Dir & "/app")
        IO.Directory.CreateDirectory(sApp)
        For Each s As String In {"libkernel32.so", "StandIn.exe"}
            IO.File.Copy(Bin & s, sApp & "/" & s, True)
        Next
        IO.File.Copy(Bin & "VersionMgt.exe", sApp & "/" & sName, True)
        Dim psi As New ProcessStartInfo("mono", """" & sApp & "/" & sName & """") With {
            .UseShellExecute = False, .WorkingDirectory = Dir & "/work"}
        Return Process.Start(psi)
    End Function

    'waits for a visible window whose name matches sName (ASCII), then presses sKey in the focused window and types sText
    Public Sub Press(sName As String, sKey As String, Optional sText As String = "")
        Dim p As Process = Process.Start(New ProcessStartInfo("sh", "-c ""timeout 20 xdotool search --sync --onlyvisible --name '" & sName &
                                                              "' >/dev/null; sleep 0.5; xdotool key --clearmodifiers " & sKey &
                                                              "; xdotool type '" & sText & "'""") With {.UseShellExecute = False})
        p.WaitForExit()
    End Sub

    Public Sub Ended(p As Process)
        If Not p.WaitForExit(20000) Then p.Kill()
    End Sub
End Module

' A file that the download stand-in lacks until this is disposed, as when its host can't be reached
Friend Class Withheld
    Implements IDisposable
    Private ReadOnly sFile As String

    Public Sub New(sHostFile As String)
        sFile = Www & "/" & sHostFile
        IO.File.Move(sFile, sFile & ".withheld")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Move(sFile & ".withheld", sFile)
    End Sub
End Class

' Answers the forms that the program opens modally while a test's action runs: a WinForms timer
' hands each new modal form to the test's answer (again, until the answer takes it), and closes
' the message boxes, keeping their texts, and a form whose answer fails, keeping the fault. Answers
' run from the form's own message loop.
Friend Class Answers
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Faults As New List(Of Exception)
    Private ReadOnly oTimer As New Timer With {.Interval = 50}
    Private ReadOnly oTaken As New HashSet(Of Form)
    Private ReadOnly fAnswer As Func(Of Form, Boolean)
    Private ReadOnly dDeadline As Date = Now.AddSeconds(60)

    Public Sub New(Optional answer As Func(Of Form, Boolean) = Nothing)
        fAnswer = answer
        AddHandler oTimer.Tick, AddressOf Tick
        oTimer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            If Now > dDeadline Then
                Faults.Add(New TimeoutException("left open: " & f.Text))
                f.Close()
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                If oTaken.Add(f) Then Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()   'again at the next tick where a box that has just opened ignores it
            ElseIf fAnswer IsNot Nothing AndAlso oTaken.Add(f) Then
                f.BeginInvoke(Sub()
                                  Try
                                      If Not fAnswer(f) Then oTaken.Remove(f)
                                  Catch ex As Exception
                                      Faults.Add(ex)
                                      f.Close()
                                  End Try
                              End Sub)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Dispose()
    End Sub
End Class
