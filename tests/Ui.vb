Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: the program's main form as the program makes it, with a message pump on the
' test's thread, and the stand-ins that stubs/run.sh starts (the update server's folder, the board).
Friend Module Ui

    Public ReadOnly server As String = Environment.GetEnvironmentVariable("RENVALIN_SERVER")

    ' Starts the program's window afresh: the module's state as at a start, its default FormMain shown
    Function Open() As FormMain
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        DetLocal = New LocalDetails()
        restartRequired = False
        whichDl = WhichDownloads.dlApp
        whichProc = WhichProcs.prDownload
        Dim form = Global.RenvaLin.My.MyProject.Forms.FormMain
        form.Show()
        Return form
    End Function

    Function WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return done()
    End Function

    Sub Expect(form As FormMain, message As String)
        Assert.True(WaitFor(Function() form.RichMessage.Text = message), $"expected ""{message}"", shown ""{form.RichMessage.Text}""")
    End Sub

    ' The update server's folder with these versions of the program and the package
    Sub Serve(app As Integer, rdc As Integer, vcd As Integer, enc As Integer)
        Dim script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "update-server.sh")
        Process.Start("bash", $"""{script}"" ""{server}"" {app} {rdc} {vcd} {enc}").WaitForExit()
    End Sub

    ' The package folder as a package download leaves it, with the served package
    Sub Install()
        If Directory.Exists(packagePath) Then Directory.Delete(packagePath, True)
        ZipFile.ExtractToDirectory(Path.Combine(server, "pack", "package.zip"), packagePath)
    End Sub

    ' Nothing new on the server for the installed package and the program: a start stays quiet
    Sub Quiet()
        Serve(1, 1, 1, 1)
        Install()
    End Sub

    Sub ClickLink(form As FormMain)
        Dim args As New LinkLabelLinkClickedEventArgs(form.LinkDownload.Links(0), MouseButtons.Left)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.LinkDownload, {args})
    End Sub

    Sub Press(target As Control, Optional button As MouseButtons = MouseButtons.Left)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {New MouseEventArgs(button, 1, 0, 0, 0)})
    End Sub

End Module
