''' <summary>
''' Main window that flashes or erases an esp32 chip over a serial port by running dprg.exe from the
''' package folder, and that downloads and unpacks package or application updates with a WebClient.
''' A flash run goes EspWrite, then the process output and error handlers, which set the shared
''' flags and the progress bar, then ProcOperation_Exited and EspFinished, which turns the exit code
''' and those flags into a message. Process handlers run off the UI thread and reach controls only
''' through Invoke. Finished downloads are extracted in Downloader_DownloadFileCompleted, which
''' moves the current executable aside under a trailing underscore that FormMain_Load later deletes.
''' Toast and ToastClear own the one message line, its action link and clear icon, and the link's
''' text decides what a click does.
''' </summary>
Public Class FormMain

    ''' <summary>
    ''' Its progress and completion events are handled below through Handles, so it must stay
    ''' WithEvents.
    ''' </summary>
    Friend WithEvents Downloader As New Net.WebClient
    ''' <summary>
    ''' Set only while a flash or erase process runs: EspWrite creates it and EspFinished sets it
    ''' back to Nothing, so the closing check and the link click use it as a busy flag.
    ''' </summary>
    Dim ProcOperation As Process = Nothing
    ''' <summary>
    ''' Set when the tool prints "Hard resetting"; EspFinished reports success only if this is set
    ''' and the exit code is 0.
    ''' </summary>
    Dim operateDone As Boolean = False
    ''' <summary>
    ''' Set by any non-empty line on standard error, which changes how exit codes 2, -1 and 137 are
    ''' reported.
    ''' </summary>
    Dim operateError As Boolean = False
    ''' <summary>
    ''' Stays False until the write at 0x00010000 appears, so earlier "Writing" lines do not drive
    ''' the progress bar.
    ''' </summary>
    Dim startProgress As Boolean = False

#Region "FORM"
    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        If WindowState = FormWindowState.Maximized Then WindowState = FormWindowState.Normal
        ' Enables these protocols for every connection in the process, including the WebClient
        ' downloads and host queries.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Ssl3 Or Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls
        ' NoCacheNoStore makes every request go to the server instead of reusing a cached
        ' response.
        Downloader.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)
        AddHandler LinkDownload.LinkClicked, AddressOf LinkDownload_LinkClicked
        AddHandler LinkDownload.TextChanged, AddressOf LinkDownload_TextChanged
        GetSerialPortNames(ComboPorts)
        ToastClear()
        ProgressDownload.MarqueeAnimationSpeed = 50
        ProgressDownload.SendToBack()
        ' A leftover executable ending in "_" is the previous version moved aside by a finished
        ' application update, so finding it means this start runs the new version.
        If IO.File.Exists(IO.Path.Combine(applicationPath, applicationExeName) & "_") Then
            Try
                IO.File.Delete(IO.Path.Combine(applicationPath, applicationExeName) & "_")
                Dim vers As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
                Toast("The program was updated to version " & vers, Color.DarkGreen, , notifAutoClear)
            Catch
            End Try
        End If
        CheckPack()
    End Sub

    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CheckUpdates(True)
    End Sub

    ''' <summary>
    ''' autoClear is in seconds and 0 keeps the message until it is cleared by hand. A Nothing
    ''' lnkMsg leaves the link visible but with no text.
    ''' </summary>
    Public Sub Toast(msg As String, col As Color, Optional lnkMsg As String = Nothing, Optional autoClear As Integer = notifAutoClear)
        With LinkDownload
            .Text = lnkMsg
            .Visible = True
            .Enabled = True
        End With
        With RichMessage
            .ForeColor = col
            .Text = msg
            .Enabled = True
            .Visible = True
        End With
        PictureClear.Visible = True
        With TimerNotifClear
            ' The timer is restarted on each call, so a new message gets the full delay and is not
            ' cleared by an older countdown.
            .Stop()
            If Not autoClear = 0 Then
                .Interval = autoClear * 1000
                .Start()
            End If
        End With
        ' Lets the label repaint at once, since some callers go on with slow work on the UI
        ' thread.
        Application.DoEvents()
    End Sub

    Private Sub ToastClear()
        With RichMessage
            .Text = String.Empty
            .Visible = False
            .ForeColor = Color.Black
        End With
        PictureClear.Visible = False
        LinkDownload.Visible = False
    End Sub

    Private Sub Downloader_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles Downloader.DownloadProgressChanged
        ProgressDownload.Value = e.ProgressPercentage
    End Sub

#End Region

#Region "DOWNLOADER"
    Private Sub ButtonWrite_Click(sender As Object, e As EventArgs) Handles ButtonWrite.Click
        whichOperate = WhichOperations.opUpload
        EspWrite()
    End Sub

    Private Sub ButtonErase_Click(sender As Object, e As EventArgs) Handles ButtonErase.Click
        whichOperate = WhichOperations.opErase
        EspWrite()
    End Sub

    ''' <summary>
    ''' Shared by erase and write: it checks the input, starts dprg.exe with redirected output, and
    ''' returns at once, with the result reported later by EspFinished.
    ''' </summary>
    Private Sub EspWrite()
        If ComboPorts.Text = Nothing Then
            Toast("Select a port", Color.DarkRed, , notifAutoClear)
            Return
        End If
        If whichOperate = WhichOperations.opUpload AndAlso Not (RadioReader.Checked Or RadioVCard.Checked) Then
            Toast("Select firmware type", Color.DarkRed, , notifAutoClear)
            Return
        End If
        ' Opening and closing the port once finds a missing or busy port before the tool is
        ' started, and the exception text is shown as the message.
        Using testPort As New IO.Ports.SerialPort(ComboPorts.Text)
            Try
                testPort.Open()
                testPort.Close()
            Catch ex As Exception
                Toast(ex.Message, Color.DarkRed, , notifAutoClear)
                Return
            End Try
        End Using
        ' These flags are per run and are read by EspFinished, so they are reset before the new
        ' process can raise any events.
        operateDone = False
        operateError = False
        startProgress = False
        whichProc = WhichProcs.prEsp
        EnableControls(False)
        Toast("Starting...", Color.Black, "Cancel", notifAutoClear)
        ProcOperation = New Process
        AddHandler ProcOperation.OutputDataReceived, AddressOf ProcOperation_OutputDataReceived
        AddHandler ProcOperation.ErrorDataReceived, AddressOf ProcOperation_ErrorDataReceived
        ' Without EnableRaisingEvents the Exited event never fires and the run would never be
        ' finished.
        ProcOperation.EnableRaisingEvents = True
        AddHandler ProcOperation.Exited, AddressOf ProcOperation_Exited
        Dim startInfo As New ProcessStartInfo With {.FileName = IO.Path.Combine(packagePath, "dprg.exe")}
        If whichOperate = WhichOperations.opErase Then
            startInfo.Arguments = String.Format("--port {0} erase_flash", ComboPorts.Text)
        Else
            Dim bootAppFile As String
            Dim bootloaderFile As String
            Dim applicationFile As String
            Dim partitionsFile As String
            If RadioReader.Checked Then
                bootAppFile = "tb1"
                bootloaderFile = "tb2"
                applicationFile = "tb3"
                partitionsFile = "tb4"
            Else
                bootAppFile = "vb1"
                bootloaderFile = "vb2"
                applicationFile = "vb3"
                partitionsFile = "vb4"
            End If
            ' The four files go to flash offsets 0xe000, 0x1000, 0x10000 and 0x8000; the write to
            ' 0x10000 is the one the output handler uses to start progress.
            startInfo.Arguments = String.Format("--chip esp32 --port {0} --baud 921600 --before default_reset --after hard_reset write_flash -z --flash_mode dio --flash_freq 80m --flash_size detect 0xe000 {1}.epg 0x1000 {2}.epg 0x10000 {3}.epg 0x8000 {4}.epg", ComboPorts.Text, bootAppFile, bootloaderFile, applicationFile, partitionsFile)
        End If
        With startInfo
            .RedirectStandardOutput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
            .WorkingDirectory = packagePath
            ' UseShellExecute must be False for the output and error redirection set above.
            .UseShellExecute = False
        End With
        ProcOperation.StartInfo = startInfo
        Try
            ProcOperation.Start()
        Catch ex As Exception
            ' A start failure goes through the normal finish path; ExitCode then throws, exCode
            ' stays 99 and the user sees "Package is not installed."
            EspFinished()
            Return
        End Try
        ' Async reading must begin only after Start, or the calls throw.
        ProcOperation.BeginOutputReadLine()
        ProcOperation.BeginErrorReadLine()
    End Sub

    ''' <summary>
    ''' Raised on a worker thread. For normal exits, WaitForExit with no timeout also waits until
    ''' the redirected output has been read, so "Hard resetting" is seen before EspFinished checks
    ''' operateDone. Codes -1 and 137 skip the wait.
    ''' </summary>
    Private Sub ProcOperation_Exited(sender As Object, e As EventArgs)
        If ProcOperation.ExitCode <> -1 AndAlso ProcOperation.ExitCode <> 137 Then ProcOperation.WaitForExit()
        EspFinished()
    End Sub

    Private Sub EspFinished()
        RemoveHandler ProcOperation.OutputDataReceived, AddressOf ProcOperation_OutputDataReceived
        RemoveHandler ProcOperation.ErrorDataReceived, AddressOf ProcOperation_ErrorDataReceived
        Dim usrMsg As String = Nothing
        Dim usrColor As Color
        ' 99 stays only if ExitCode throws, such as when the process never started.
        Dim exCode As Integer = 99
        Try
            exCode = ProcOperation.ExitCode
        Catch
        End Try
        usrColor = Color.DarkRed
        ' Example: exit code 0 without "Hard resetting" leaves usrMsg Nothing and falls through to
        ' "Write: error". Exit code 2 with any stderr line reads as a missing package, and without
        ' one as a timeout.
        Select Case exCode
            Case 0
                If operateDone Then
                    usrColor = Color.DarkGreen
                    usrMsg = "Chip was successfully "
                    usrMsg += IIf(whichOperate = WhichOperations.opErase, "erased.", "written.")
                End If
            Case 1
                usrMsg = "Operation ended."
            Case -1, 137
                If Not operateError Then
                    usrMsg = IIf(whichOperate = WhichOperations.opErase, "Erase", "Write")
                    usrMsg &= " cancelled."
                End If
            Case 2
                If operateError Then
                    usrMsg = "Package is not installed."
                Else
                    usrMsg = IIf(whichOperate = WhichOperations.opErase, "Erase", "Write")
                    usrMsg &= " timed out."
                End If
            Case 99
                usrMsg = "Package is not installed."
        End Select
        If usrMsg Is Nothing Then
            usrMsg = IIf(whichOperate = WhichOperations.opErase, "Erase", "Write")
            usrMsg &= ": error"
        End If
        ' Invoke marshals to the UI thread, since this runs from the Exited event or the UI thread
        ' after a start failure.
        Invoke(New MethodHandler(Sub()
                                     Toast(usrMsg, usrColor, , notifAutoClear)
                                     EnableControls(True)
                                 End Sub))
        ProcOperation.Close()
        ProcOperation = Nothing
        Try
            ' Ends every running process named dprg, not only the one started here, so a leftover
            ' instance does not hold the port.
            For Each cProcess In Process.GetProcessesByName("dprg")
                cProcess.Kill()
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Output lines arrive on a worker thread and are matched in order: tool banner, "Connecting",
    ''' the write at 0x00010000, later "Writing" lines, then "Hard resetting".
    ''' </summary>
    Private Sub ProcOperation_OutputDataReceived(sender As Object, e As DataReceivedEventArgs)
        If e.Data IsNot Nothing AndAlso Not String.IsNullOrEmpty(e.Data) Then
            If e.Data.Contains("esptool") Then
                Invoke(New MethodHandler(Sub() Toast("Press and hold boot button.", Color.Black, "Cancel", notifAutoClear)))
                Exit Sub
            End If
            If e.Data.Contains("Connecting") Then
                Dim usrMsg As String = IIf(whichOperate = WhichOperations.opErase, "Erasing", "Writing")
                usrMsg &= ", wait..."
                Invoke(New MethodHandler(Sub()
                                             Toast(usrMsg, Color.Black, , notifAutoClear)
                                             ' Erase output gives no percentages, so only erase
                                             ' switches the bar to Marquee.
                                             If whichOperate = WhichOperations.opErase Then
                                                 ProgressDownload.Style = ProgressBarStyle.Marquee
                                             End If
                                             ProgressDownload.Visible = True
                                         End Sub))
                Exit Sub
            End If
            If e.Data.Contains("Writing at 0x00010000") Then
                startProgress = True
                ExtractProgress(e.Data)
                Exit Sub
            End If
            If e.Data.Contains("Writing") Then
                If startProgress Then
                    ExtractProgress(e.Data)
                    Exit Sub
                End If
            ElseIf e.Data.Contains("Hard resetting") Then
                operateDone = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the text between the first "(" and the next ")" minus its last two characters.
    ''' Example: "Writing at 0x00010000... (12 %)" gives "12". The string is assigned to the Integer
    ''' Value through implicit conversion.
    ''' </summary>
    Private Sub ExtractProgress(data As String)
        Dim posIn As Integer = data.IndexOf("(")
        Dim posFin As Integer = data.IndexOf(")", posIn)
        Dim usrPercent As String = data.Substring(posIn + 1, posFin - posIn - 3)
        Invoke(New MethodHandler(Sub() ProgressDownload.Value = usrPercent))
    End Sub

    ''' <summary>
    ''' Only the presence of stderr text is kept; its content is thrown away.
    ''' </summary>
    Private Sub ProcOperation_ErrorDataReceived(sender As Object, e As DataReceivedEventArgs)
        If e.Data IsNot Nothing AndAlso Not String.IsNullOrEmpty(e.Data) Then
            operateError = True
        End If
    End Sub

#End Region

#Region "MENUS"
    Private Sub RichMessage_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles RichMessage.LinkClicked
        ' Opens the clicked link with the shell's default handler.
        Process.Start(e.LinkText)
    End Sub

    Private Sub PictureMenu_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureMenu.MouseDown
        If Not e.Button = MouseButtons.Left Then Return
        PictureMenu.Height = 16
        Dim pb As PictureBox = TryCast(sender, PictureBox)
        Dim pos As Point = New Point(0, pb.Height)
        ' Drops the menu from the picture box's bottom-left corner, in screen coordinates.
        pos = pb.PointToScreen(pos)
        MenuMain.Show(pos)
    End Sub

    Private Sub PictureMenu_MouseLeave(sender As Object, e As EventArgs) Handles PictureMenu.MouseLeave
        PictureMenu.Height = 16
    End Sub

    Private Sub PictureMenu_MouseEnter(sender As Object, e As EventArgs) Handles PictureMenu.MouseEnter
        PictureMenu.Height = 17
    End Sub

    ''' <summary>
    ''' Clicking the clear icon hides the message and undoes the 14-pixel hover size.
    ''' </summary>
    Private Sub PictureClear_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureClear.MouseDown
        If Not e.Button = MouseButtons.Left Then Return
        ToastClear()
        PictureClear.Height = 13
        PictureClear.Width = 13
    End Sub

    Private Sub PictureClear_MouseEnter(sender As Object, e As EventArgs) Handles PictureClear.MouseEnter
        PictureClear.Height = 14
        PictureClear.Width = 14
    End Sub

    Private Sub PictureClear_MouseLeave(sender As Object, e As EventArgs) Handles PictureClear.MouseLeave
        PictureClear.Height = 13
        PictureClear.Width = 13
    End Sub

    Private Sub LinkDownload_TextChanged(sender As Object, e As EventArgs)
        Using usrGraphics As Graphics = LinkDownload.CreateGraphics
            Dim usrLength As SizeF = usrGraphics.MeasureString(LinkDownload.Text, LinkDownload.Font)
            ' Right-aligns the link against the clear icon by measuring its new text, so the link
            ' grows to the left.
            LinkDownload.Left = PictureClear.Left - usrLength.Width
        End Using
    End Sub

    ''' <summary>
    ''' A cancelled or failed download goes to DownloadErrorHandle and skips extraction.
    ''' </summary>
    Private Sub Downloader_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles Downloader.DownloadFileCompleted
        If e.Cancelled OrElse Not e.Error Is Nothing Then
            DownloadErrorHandle()
            Return
        End If
        Dim usrPath As String = IIf(whichDl = WhichDownloads.dlPack, packagePath, applicationPath)
        Dim downloadedFullFile As String = IIf(whichDl = WhichDownloads.dlPack, DetHost.hdPackNameL, DetHost.hdAppNameL)
        'App
        If whichDl = WhichDownloads.dlApp Then
            ' Deletes any older moved-aside copy first, so the rename below does not fail because
            ' the target already exists.
            Try : IO.File.Delete(IO.Path.Combine(usrPath, applicationExeName) & "_") : Catch : End Try
            Try
                ' Renaming the running executable frees its name for the extracted one. The copy
                ' is hidden and is restored if extraction fails.
                My.Computer.FileSystem.RenameFile(IO.Path.Combine(usrPath, applicationExeName), applicationExeName & "_")
                IO.File.SetAttributes(IO.Path.Combine(usrPath, applicationExeName) & "_", IO.File.GetAttributes(IO.Path.Combine(usrPath, applicationExeName) & "_") Or IO.FileAttributes.Hidden)
            Catch
            End Try
        End If
        Dim extractError As Boolean = False
        Try
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(IO.Path.Combine(usrPath, downloadedFullFile))
                For Each Entry In archive.Entries
                    Dim entryTarget As String = IO.Path.Combine(usrPath, Entry.FullName)
                    ' One entry that resolves outside usrPath stops the whole extraction as an
                    ' error. Entries already written stay on disk.
                    If Not IsInsideFolder(usrPath, entryTarget) Then
                        Throw New IO.IOException("Entry path is outside the destination folder.")
                    End If
                    IO.Compression.ZipFileExtensions.ExtractToFile(Entry, entryTarget, True)
                Next
            End Using
        Catch ex As Exception
            extractError = True
        End Try
        ' The downloaded zip is deleted whether extraction worked or not.
        Try : IO.File.Delete(IO.Path.Combine(usrPath, downloadedFullFile)) : Catch : End Try
        If extractError Then
            ' Rollback: removes any partly extracted executable and gives the moved-aside copy its
            ' old name and visibility back.
            If whichDl = WhichDownloads.dlApp AndAlso IO.File.Exists(IO.Path.Combine(usrPath, applicationExeName) & "_") Then
                Try
                    IO.File.Delete(IO.Path.Combine(usrPath, applicationExeName))
                    My.Computer.FileSystem.RenameFile(IO.Path.Combine(usrPath, applicationExeName) & "_", applicationExeName)
                    IO.File.SetAttributes(IO.Path.Combine(usrPath, applicationExeName), IO.File.GetAttributes(IO.Path.Combine(usrPath, applicationExeName)) And Not IO.FileAttributes.Hidden)
                Catch
                End Try
            End If
            Toast("Unpaking error", Color.DarkRed, , notifAutoClear)
        ElseIf whichDl = WhichDownloads.dlPack Then
            SetDefaultColors()
            Toast("Package download completed.", Color.DarkGreen, , notifAutoClear)
        Else
            Toast("Application download completed.", Color.DarkGreen, "Restart", notifAutoClear)
            ' Blocks further menu downloads until RestartApp runs, as checked in DownloadByMenus.
            restartRequired = True
        End If
        EnableControls(True)
    End Sub

    ''' <summary>
    ''' Adding a trailing separator to the root keeps a sibling such as "pkgx" from matching "pkg".
    ''' Example: base "C:\pkg" and entry "..\x.dll" resolve to "C:\x.dll", which does not start with
    ''' "C:\pkg\", so the result is False. An empty base means the current directory, and case is
    ''' ignored.
    ''' </summary>
    Private Shared Function IsInsideFolder(baseFolder As String, candidate As String) As Boolean
        Dim root As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then root &= IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(candidate).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub LinkDownload_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        If Not e.Button = MouseButtons.Left Then Return
        ' While a flash process runs, any link click kills it, whatever the link text. Exited then
        ' reports the cancel.
        If whichProc = WhichProcs.prEsp AndAlso ProcOperation IsNot Nothing Then
            ProcOperation.Kill()
            Return
        End If
        ' Outside a run, the link text picks the action: cancel a download, restart, or start the
        ' download for the current whichDl.
        If LinkDownload.Text = "Cancel" Then
            Downloader.CancelAsync()
        ElseIf LinkDownload.Text = "Restart" Then
            RestartApp()
        Else
            If whichDl = WhichDownloads.dlPack Then
                DownloadFile(DetHost.hdHost & "/" & DetHost.hdPackNameR, IO.Path.Combine(packagePath, DetHost.hdPackNameL))
            Else
                DownloadFile(DetHost.hdHost & "/" & DetHost.hdAppNameR, IO.Path.Combine(applicationPath, DetHost.hdAppNameL))
            End If
        End If
    End Sub

    Private Sub RichMessage_LocationChanged(sender As Object, e As EventArgs) Handles RichMessage.LocationChanged
        ' The link and the clear icon follow the message label's vertical position.
        LinkDownload.Top = RichMessage.Top
        PictureClear.Top = LinkDownload.Top + 1
    End Sub

    Private Sub FormMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Closing during a download or a flash needs confirmation. A yes cancels the download or
        ' kills the process, then the close goes on.
        If Downloader.IsBusy OrElse ProcOperation IsNot Nothing Then
            Dim toClose As String = IIf(Downloader.IsBusy, "downloading", "operating")
            If MsgBox(String.Format("The program is {0}.{1}Should it be closed?", toClose, vbNewLine), vbCritical + vbYesNo + vbDefaultButton2 + vbQuestion) = vbNo Then
                e.Cancel = True
            Else
                If Downloader.IsBusy Then
                    Downloader.CancelAsync()
                ElseIf ProcOperation IsNot Nothing Then
                    ProcOperation.Kill()
                End If
            End If
        End If
    End Sub

    Private Sub RichMessage_ContentsResized(sender As Object, e As ContentsResizedEventArgs) Handles RichMessage.ContentsResized
        ' The label's height follows its text, plus two pixels.
        RichMessage.Height = e.NewRectangle.Height + 2
    End Sub

    Private Sub MenuAbout_Click(sender As Object, e As EventArgs) Handles MenuAbout.Click
        Dim versInfo As Reflection.AssemblyName = Reflection.Assembly.GetExecutingAssembly.GetName
        Dim vers As String = versInfo.Name & vbTab & versInfo.Version.ToString & vbTab & versionDate & vbNewLine & DetHost.hdWebsite
        ' 20 keeps the about text for 20 seconds, not the default delay.
        Toast(vers, Color.DarkBlue, , 20)
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As EventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    Private Sub TimerNotifClear_Tick(sender As Object, e As EventArgs) Handles TimerNotifClear.Tick
        TimerNotifClear.Stop()
        ' Clears only while the clear icon is enabled. Otherwise the message stays after the timer
        ' stops.
        If PictureClear.Enabled Then ToastClear()
    End Sub

    Private Sub ButtonPorts_Click(sender As Object, e As EventArgs) Handles ButtonPorts.Click
        GetSerialPortNames(ComboPorts)
    End Sub

    Private Async Sub MenuPackage_Click(sender As Object, e As EventArgs) Handles MenuPackage.Click
        whichDl = WhichDownloads.dlPack
        Await DownloadByMenus()
    End Sub

    Private Async Sub MenuUpdate_Click(sender As Object, e As EventArgs) Handles MenuUpdate.Click
        whichDl = WhichDownloads.dlApp
        Await DownloadByMenus()
    End Sub


    ''' <summary>
    ''' Shared by both download menu items after whichDl is set. A pending restart blocks any new
    ''' download, and CheckUpdates runs only when GetHostData returns True.
    ''' </summary>
    Private Async Function DownloadByMenus() As Task
        SetDefaultColors()
        If restartRequired Then
            Toast("The program must be restarted.", Color.DarkRed, "Restart", notifAutoClear)
            Return
        End If
        Dim updateCheck As Boolean = Await GetHostData(False)
        If Not updateCheck Then Return
        CheckUpdates(False)
    End Function

#End Region


End Class
