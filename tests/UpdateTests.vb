Imports System.IO
Imports System.IO.Compression

Public Class UpdateTests

    ''' <summary>
    ''' GetPixel returns an unnamed colour, and Color.Firebrick would not equal it because it is a
    ''' named colour. This value has the same ARGB components.
    ''' </summary>
    Private Shared ReadOnly firebrick As Color = Color.FromArgb(178, 34, 34)

    ''' <summary>
    ''' The top-left pixel of the menu button shows whether the button's image has switched to the
    ''' firebrick one.
    ''' </summary>
    Private Shared Function MenuButtonColor(form As FormMain) As Color
        Return CType(form.PictureMenu.Image, Bitmap).GetPixel(0, 0)
    End Function

    <Fact>
    Public Sub StartDownloadsAMissingPackage()
        Serve(1, 1, 1, 1)
        ' Without a package folder, the start downloads the package. It must unpack the files and
        ' delete the zip.
        If Directory.Exists(packagePath) Then Directory.Delete(packagePath, True)
        Using form = Open()
            Expect(form, "Package download completed.")
            Assert.True(File.Exists(Path.Combine(packagePath, "tb1.epg")))
            Assert.False(File.Exists(Path.Combine(packagePath, "package.zip")))
        End Using
    End Sub

    <Fact>
    Public Sub StartOffersANewerPackageAndItsLinkDownloadsIt()
        Quiet()
        ' Quiet installs package 1,1,1, and this raises the vCard version to 2. The download must
        ' bring the installed version to {1, 2, 1} and restore the menu colours.
        Serve(1, 1, 2, 1)
        Using form = Open()
            Expect(form, "New package is available.")
            Assert.Equal("Download", form.LinkDownload.Text)
            Assert.Equal(Color.Firebrick, form.MenuPackage.ForeColor)
            Assert.Equal(firebrick, MenuButtonColor(form))
            ClickLink(form)
            Expect(form, "Package download completed.")
            Assert.Equal(SystemColors.ControlText, form.MenuPackage.ForeColor)
            Assert.NotEqual(firebrick, MenuButtonColor(form))
            CheckPack()
            Assert.Equal({1, 2, 1}, DetLocal.vPackVer)
        End Using
    End Sub

    <Fact>
    Public Sub StartOffersANewerProgram()
        Quiet()
        ' A higher first argument means a newer program, which is offered with "Update" rather
        ' than "Download".
        Serve(2, 1, 1, 1)
        Using form = Open()
            Expect(form, "New version is available.")
            Assert.Equal("Update", form.LinkDownload.Text)
            Assert.Equal(Color.Firebrick, form.MenuUpdate.ForeColor)
            Assert.Equal(firebrick, MenuButtonColor(form))
        End Using
    End Sub

    <Fact>
    Public Sub CheckForUpdateSaysWhenTheProgramIsNotNewer()
        Quiet()
        Using form = Open()
            form.MenuUpdate.PerformClick()
            Expect(form, "No new version available.")
        End Using
    End Sub

    <Fact>
    Public Sub UpdateDownloadsAndUnpacksTheProgramThenAsksForARestart()
        Quiet()
        ' The unpacked file's write time is set to the year 2000, so a later year proves the
        ' update unpacked over it.
        Dim exe = Path.Combine(applicationPath, applicationExeName)
        Dim unpacked = Path.Combine(applicationPath, "RenvaLin.exe")
        Using form = Open()
            form.ComboPorts.SelectedItem = "/dev/ttyUSB0"
            form.ButtonErase.PerformClick() ' a flash before the update leaves its link to the download
            Expect(form, "Chip was successfully erased.")
            Serve(2, 1, 1, 1)
            File.SetLastWriteTime(unpacked, New Date(2000, 1, 1))
            Try
                ' Text in place of the program zip makes unpacking fail. The executable must stay
                ' and no "_" file may be left behind.
                File.WriteAllText(Path.Combine(server, "win", "RenvaLin.zip"), "not a zip")
                form.MenuUpdate.PerformClick()
                Expect(form, "New version is available.")
                ClickLink(form)
                Expect(form, "Unpaking error")
                Assert.True(File.Exists(exe))
                Assert.False(File.Exists(exe & "_"))
                ' Serving again rewrites the server folder, which restores a valid program zip.
                Serve(2, 1, 1, 1)
                form.MenuUpdate.PerformClick()
                Expect(form, "New version is available.")
                ClickLink(form)
                Expect(form, "Application download completed.")
                Assert.Equal("Restart", form.LinkDownload.Text)
                Assert.True(File.Exists(exe & "_"))
                Assert.True(File.GetLastWriteTime(unpacked).Year > 2000)
            Finally
                ' This runs even if an assertion failed, moving any "_" file back to the
                ' executable's name so later tests start without an update leftover.
                If File.Exists(exe & "_") Then File.Move(exe & "_", exe)
            End Try
            ' Once a restart is pending, both the package and the update menus answer only with
            ' the restart message.
            form.MenuPackage.PerformClick()
            Expect(form, "The program must be restarted.")
            form.MenuUpdate.PerformClick()
            Expect(form, "The program must be restarted.")
        End Using
    End Sub

    <Fact>
    Public Sub DownloadPackageAsksForTheProgramFirstWhenItIsNewer()
        Quiet()
        ' When a newer program is available, a package download is refused until the program is
        ' updated.
        Serve(2, 1, 1, 1)
        Using form = Open()
            Expect(form, "New version is available.")
            form.MenuPackage.PerformClick()
            Expect(form, "First update the program.")
            Assert.Equal("Update", form.LinkDownload.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadPackageCanBeCancelledAndRetried()
        Quiet()
        ' the package's host answers no request: the download runs until it is cancelled
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 8766)
        silent.Start()
        Dim conf = Path.Combine(server, "dpx_data.xml")
        File.WriteAllText(conf, File.ReadAllText(conf).Replace(":8765</Host>", ":8766</Host>"))
        Try
            Using form = Open()
                form.MenuPackage.PerformClick()
                Expect(form, "Downloading...")
                ' Clicking the link while downloading cancels the download and turns the link into
                ' "Retry". Clicking again restarts the download, and cancelling the Downloader
                ' directly must give the same failure.
                ClickLink(form)
                Expect(form, "Package download failed.")
                Assert.Equal("Retry", form.LinkDownload.Text)
                ClickLink(form)
                Expect(form, "Downloading...")
                Assert.True(form.Downloader.IsBusy)
                form.Downloader.CancelAsync()
                Expect(form, "Package download failed.")
            End Using
        Finally
            ' Stopping the listener in Finally closes its port even when an assertion failed.
            silent.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ServerWithoutItsConfigurationCannotBeReached()
        Quiet()
        Using form = Open()
            ' An HTML page in place of the configuration and a missing configuration must both be
            ' reported as an unreachable server.
            File.WriteAllText(Path.Combine(server, "dpx_data.xml"), "<html>Not found</html>")
            form.MenuUpdate.PerformClick()
            Expect(form, "Cannot connect to server.")
            File.Delete(Path.Combine(server, "dpx_data.xml"))
            form.MenuPackage.PerformClick()
            Expect(form, "Cannot connect to server.")
        End Using
    End Sub

    <Fact>
    Public Sub PackageThatCannotBeUnpackedLeavesNothingOutside()
        Quiet()
        Dim package = Path.Combine(server, "pack", "package.zip")
        Using form = Open()
            File.WriteAllText(package, "not a zip")
            form.MenuPackage.PerformClick()
            Expect(form, "Unpaking error")
            File.Delete(package)
            Using zip = ZipFile.Open(package, ZipArchiveMode.Create)
                ' An entry whose path climbs out of the package folder must end in an unpacking
                ' error without any file created beside that folder.
                zip.CreateEntry("../outside.txt")
            End Using
            form.MenuPackage.PerformClick()
            Expect(form, "Unpaking error")
            Assert.False(File.Exists(Path.Combine(packagePath, "..", "outside.txt")))
        End Using
    End Sub

End Class
