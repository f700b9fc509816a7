Imports System.IO

Public Class StartTests

    <Fact>
    Public Sub StartListsPortsReadsThePackageAndFinishesAnUpdate()
        ' The last three Serve arguments come back from the installed package as its version, {1,
        ' 2, 3}.
        Serve(1, 1, 2, 3)
        Install()
        ' The executable's name with "_" appended is the file an update download leaves. The start
        ' must delete it and report the update with the running assembly's version.
        Dim leftover = Path.Combine(applicationPath, applicationExeName) & "_"
        File.WriteAllText(leftover, "")
        Using form = Open()
            Assert.Equal(IO.Ports.SerialPort.GetPortNames(), form.ComboPorts.Items.Cast(Of String)())
            Assert.True(DetLocal.vPackInstalled)
            Assert.Equal({1, 2, 3}, DetLocal.vPackVer)
            Assert.False(File.Exists(leftover))
            Assert.StartsWith("The program was updated to version " & GetType(FormMain).Assembly.GetName().Version.ToString(), form.RichMessage.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PackageWithAVersionMissingIsNotInstalled()
        ' A zero among the package versions counts as not installed. A missing package folder
        ' gives the same result, and CheckPack creates the folder again.
        Serve(1, 1, 0, 1)
        Install()
        CheckPack()
        Assert.False(DetLocal.vPackInstalled)
        Directory.Delete(packagePath, True)
        CheckPack()
        Assert.False(DetLocal.vPackInstalled)
        Assert.True(Directory.Exists(packagePath))
    End Sub

    <Fact>
    Public Sub MenuButtonOpensTheMenuAndAboutShowsTheVersion()
        Quiet()
        Using form = Open()
            ' A right press is ignored; only the left button opens the menu.
            Press(form.PictureMenu, MouseButtons.Right)
            Assert.False(form.MenuMain.Visible)
            Press(form.PictureMenu)
            Assert.True(form.MenuMain.Visible)
            form.MenuAbout.PerformClick()
            Dim name = GetType(FormMain).Assembly.GetName()
            ' The About text starts with the assembly name and version, each followed by a tab,
            ' then a fixed label.
            Assert.StartsWith($"{name.Name}{vbTab}{name.Version}{vbTab}2022-05-10", form.RichMessage.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MessageClearsByItsButtonAndByItself()
        Quiet()
        Using form = Open()
            form.Toast("One", Color.Black)
            Press(form.PictureClear, MouseButtons.Right)
            Assert.True(form.RichMessage.Visible)
            Press(form.PictureClear)
            Assert.False(form.RichMessage.Visible)
            Assert.Equal("", form.RichMessage.Text)
            ' Given 1 as the fourth argument, the message must hide by itself within the
            ' five-second wait.
            form.Toast("Two", Color.Black, , 1)
            Assert.True(WaitFor(Function() Not form.RichMessage.Visible, 5))
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheProgram()
        Quiet()
        Dim form = Open()
        form.MenuExit.PerformClick()
        ' Exit disposes the form itself, so no Using is needed.
        Assert.True(form.IsDisposed)
    End Sub

End Class
