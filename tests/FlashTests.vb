Imports System.IO

Public Class FlashTests

    Private Const port As String = "/dev/ttyUSB0"
    ''' <summary>
    ''' The board's flash image for this port, at the temp-folder path the flashing tool builds from
    ''' "dprg-", the port's file name and ".bin"; tests read it back after a flash.
    ''' </summary>
    Private Shared ReadOnly image As String = Path.Combine(Path.GetTempPath(), "dprg-ttyUSB0.bin")

    ''' <summary>
    ''' Quiet leaves nothing new on the server and the package installed, so no offer message races
    ''' with the flash messages that Expect waits for.
    ''' </summary>
    Private Shared Function OpenOnPort() As FormMain
        Quiet()
        Dim form = Open()
        form.ComboPorts.SelectedItem = port
        Return form
    End Function

    ''' <summary>
    ''' Returns the first count bytes at offset as ASCII; a write leaves a readable marker there.
    ''' </summary>
    Private Shared Function FlashAt(offset As Integer, count As Integer) As String
        Using flash = File.OpenRead(image)
            Dim bytes(count - 1) As Byte
            flash.Position = offset
            flash.Read(bytes, 0, count)
            Return Text.Encoding.ASCII.GetString(bytes)
        End Using
    End Function

    <Fact>
    Public Sub RefreshListsTheBoardsPort()
        Using form = OpenOnPort()
            form.ComboPorts.Items.Clear()
            form.ButtonPorts.PerformClick()
            Assert.Contains(port, form.ComboPorts.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub EraseLeavesTheFlashBlank()
        ' Fills the image with zeros, &H400000 bytes since the bound is inclusive. An all-&HFF
        ' result after the erase then shows that the erase rewrote the file.
        File.WriteAllBytes(image, New Byte(&H3FFFFF) {})
        Using form = OpenOnPort()
            form.ButtonErase.PerformClick()
            Expect(form, "Press and hold boot button.")
            Expect(form, "Erasing, wait...")
            ' An erase prints no "Writing at" percentage lines, and the bar is expected to run as
            ' a marquee while it lasts.
            Assert.Equal(ProgressBarStyle.Marquee, form.ProgressDownload.Style)
            Expect(form, "Chip was successfully erased.")
            Assert.True(form.ButtonErase.Enabled)
        End Using
        Assert.True(File.ReadAllBytes(image).All(Function(b) b = &HFF))
    End Sub

    <Fact>
    Public Sub WriteFlashesTheChosenFirmware()
        Using form = OpenOnPort()
            ' Both firmwares are written in turn on one form, so the second write must replace all
            ' four regions the first one left.
            For Each choice In {(form.RadioReader, "tb"), (form.RadioVCard, "vb")}
                choice.Item1.Checked = True
                form.ButtonWrite.PerformClick()
                Expect(form, "Writing, wait...")
                ' The bar must move above zero from the tool's percentage lines before completion
                ' is reported.
                Assert.True(WaitFor(Function() form.ProgressDownload.Value > 0))
                Expect(form, "Chip was successfully written.")
                Dim x = choice.Item2
                ' Each region starts with the firmware's prefix and a digit, e.g. "tb2" at &H1000
                ' for the reader. A file written at the wrong offset shows up as a misplaced
                ' digit.
                Assert.Equal({x & "2", x & "4", x & "1", x & "3"}, {FlashAt(&H1000, 3), FlashAt(&H8000, 3), FlashAt(&HE000, 3), FlashAt(&H10000, 3)})
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CancelStopsAnEraseOrAWrite()
        Using form = OpenOnPort()
            form.RadioReader.Checked = True
            For Each button In {form.ButtonErase, form.ButtonWrite}
                button.PerformClick()
                ' The tool waits about two seconds after opening the port. The link is clicked
                ' during that wait, before any erase or write output.
                Expect(form, "Press and hold boot button.")
                ClickLink(form)
                ' The expected text is the button's own caption followed by " cancelled.".
                Expect(form, button.Text & " cancelled.")
                Assert.True(button.Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub FlashingNeedsAPortAFirmwareAndThePackage()
        Using form = OpenOnPort()
            ' With no port selected, the erase is refused before the tool runs.
            form.ComboPorts.SelectedIndex = -1
            form.ButtonErase.PerformClick()
            Expect(form, "Select a port")
            form.ComboPorts.SelectedItem = port
            form.ButtonWrite.PerformClick()
            Expect(form, "Select firmware type")
            ' Items.Add returns the new item's index, which selects a port that does not exist.
            ' The expected message is the exception text SerialPort itself gives, shown in dark
            ' red.
            form.ComboPorts.SelectedIndex = form.ComboPorts.Items.Add("/dev/ttyUSB9")
            form.ButtonErase.PerformClick()
            Assert.Equal(Record.Exception(Sub() Call New IO.Ports.SerialPort("/dev/ttyUSB9").Open()).Message, form.RichMessage.Text)
            Assert.Equal(Color.DarkRed, form.RichMessage.ForeColor)

            form.ComboPorts.SelectedItem = port
            form.RadioVCard.Checked = True
            ' Without one vCard package file, the write is refused. Without dprg.exe, the erase is
            ' refused too, although it needs no firmware file.
            File.Delete(Path.Combine(packagePath, "vb3.epg"))
            form.ButtonWrite.PerformClick()
            Expect(form, "Package is not installed.")
            File.Delete(Path.Combine(packagePath, "dprg.exe"))
            form.ButtonErase.PerformClick()
            Expect(form, "Package is not installed.")
        End Using
    End Sub

End Class
