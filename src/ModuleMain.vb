Option Explicit On
Option Infer On
Option Strict On

Imports System.Net.NetworkInformation
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Xml

Module ModuleMain

    Public Delegate Sub MethodHandler()
    Public Enum WhichDownloads
        dlApp
        dlPack
    End Enum
    Public Enum WhichProcs
        prDownload
        prEsp
    End Enum
    Public Enum WhichOperations
        opErase
        opUpload
    End Enum
    ''' <summary>
    ''' Describes what is on this machine: vPackVer holds the three package version parts in Rdc,
    ''' Vcd, Enc order as read by CheckPack, and vAppVer is the compiled-in versionApp; the two
    ''' "available" flags are only ever set to True by CheckUpdates.
    ''' </summary>
    Public Structure LocalDetails
        Public vPackVer() As Integer
        Public vPackInstalled As Boolean
        Public vNewPackAvailable As Boolean
        Public vAppVer As Integer
        Public vNewAppAvailable As Boolean
    End Structure
    ''' <summary>
    ''' Filled by GetHostData from the server's configuration file; the R names are the remote paths
    ''' appended to hdHost for download, and the L names are their last path segment, used as file
    ''' names on this machine.
    ''' </summary>
    Public Structure HostDetails
        Public hdWebsite As String
        Public hdHost As String
        Public hdPackNameR As String
        Public hdPackNameL As String
        Public hdPackVer() As Integer
        Public hdAppNameR As String
        Public hdAppNameL As String
        Public hdAppVer As Integer
    End Structure

    ''' <summary>
    ''' Shared state: DownloadErrorHandle picks which local file to delete from whichDl, so it must
    ''' still name the download that failed, and a value set by one CheckUpdates call carries over
    ''' into the next.
    ''' </summary>
    Public whichDl As WhichDownloads
    Public whichProc As WhichProcs
    Public whichOperate As WhichOperations
    Public DetLocal As LocalDetails
    Public DetHost As HostDetails
    Public restartRequired As Boolean = False
    Public ReadOnly applicationPath As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
    Public ReadOnly applicationExeName As String = IO.Path.GetFileName(Application.ExecutablePath)
    Public ReadOnly packagePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\UploaderDW"
    ''' <summary>
    ''' Falls back to the built-in address only when the hostAddress app setting is absent.
    ''' </summary>
    Public ReadOnly hostAddress As String = If(Configuration.ConfigurationManager.AppSettings("hostAddress"), "https://updates.example/srv/raw/main")
    Public Const confFile As String = "dpx_data.xml"
    Public Const versionDate As String = "2022-05-10"
    Private Const versionApp As Integer = 1
    Public Const versionFileName As String = "verinfo.xml"
    ''' <summary>
    ''' Passed as the last argument of every Toast call here except the "New package is available"
    ''' toast, which passes 0.
    ''' </summary>
    Public Const notifAutoClear As Integer = 15

    ''' <summary>
    ''' CheckPack must run before CheckUpdates, because CheckUpdates compares against vPackVer index
    ''' by index and needs its three elements.
    ''' </summary>
    Public Sub CheckPack()

        DetLocal.vAppVer = versionApp
        ' ReDim without Preserve gives a fresh array of three zeros, so values from an earlier
        ' call never survive a failed read.
        ReDim DetLocal.vPackVer(2)

        If IO.Directory.Exists(packagePath) Then
            If IO.File.Exists(IO.Path.Combine(packagePath, versionFileName)) Then
                Using sr = New IO.StreamReader(IO.Path.Combine(packagePath, versionFileName))
                    ' A missing node throws on InnerText and non-numeric text throws in
                    ' Integer.Parse; both are swallowed, leaving the parts parsed before the
                    ' failure set and the rest at zero.
                    Try
                        Dim str = sr.ReadToEnd()
                        Dim doc = New XmlDocument()
                        doc.LoadXml(str)
                        DetLocal.vPackVer(0) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Rdc").InnerText)
                        DetLocal.vPackVer(1) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Vcd").InnerText)
                        DetLocal.vPackVer(2) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Enc").InnerText)
                    Catch
                    End Try
                End Using
            End If
        Else
            ' With no folder there is no version file, so the pack counts as not installed, and a
            ' later package download has a directory to write into.
            IO.Directory.CreateDirectory(packagePath)
        End If
        ' Installed only if all three parts are non-zero, e.g. Rdc=2, Vcd=0, Enc=5 gives False.
        DetLocal.vPackInstalled = (DetLocal.vPackVer(0) <> 0 AndAlso DetLocal.vPackVer(1) <> 0 AndAlso DetLocal.vPackVer(2) <> 0)

    End Sub

    ''' <summary>
    ''' Returns as soon as the asynchronous download starts, so only a failure to start it reaches
    ''' DownloadErrorHandle here, for example a malformed url rejected by the Uri constructor.
    ''' </summary>
    Public Sub DownloadFile(url As String, fileName As String)

        EnableControls(False)

        ' These lines must come after EnableControls(False), which hides and resets the progress
        ' bar.
        FormMain.ProgressDownload.Enabled = True
        FormMain.ProgressDownload.Visible = True

        FormMain.Toast("Downloading...", System.Drawing.Color.Black, "Cancel", notifAutoClear)
        whichProc = WhichProcs.prDownload

        ' Clears any earlier copy first; a failure to delete, such as a locked file, is ignored.
        Try : IO.File.Delete(fileName) : Catch : End Try

        Try
            FormMain.Downloader.DownloadFileAsync(New Uri(url), fileName)
        Catch
            DownloadErrorHandle()
        End Try

    End Sub

    Public Sub DownloadErrorHandle()

        ' IIf returns Object, hence the CStr; the chosen path matches the target that CheckUpdates
        ' builds for the same whichDl value.
        Dim fileName = CStr(IIf(whichDl = WhichDownloads.dlPack, IO.Path.Combine(packagePath, DetHost.hdPackNameL), IO.Path.Combine(applicationPath, DetHost.hdAppNameL)))
        Try : IO.File.Delete(fileName) : Catch : End Try

        Dim toast = CStr(IIf(whichDl = WhichDownloads.dlPack, "Package", "Application"))

        FormMain.Toast($"{toast} download failed.", System.Drawing.Color.DarkRed, "Retry", notifAutoClear)
        EnableControls(True)

    End Sub

    ''' <summary>
    ''' Cleared first so repeated calls do not duplicate port entries.
    ''' </summary>
    Public Sub GetSerialPortNames(combo As ComboBox)

        combo.Items.Clear()
        For Each port In My.Computer.Ports.SerialPortNames
            combo.Items.Add(port)
        Next

    End Sub

    ''' <summary>
    ''' Closes the main form, blocks for 100 ms, then launches a new process from the same
    ''' executable path.
    ''' </summary>
    Public Sub RestartApp()

        FormMain.Close()
        Task.Delay(100).Wait()
        Process.Start(IO.Path.Combine(applicationPath, applicationExeName))

    End Sub

    ''' <summary>
    ''' Only the form's top-level controls are toggled. The progress bar is reset to 0, continuous
    ''' and hidden whatever en is.
    ''' </summary>
    Public Sub EnableControls(en As Boolean)

        For Each c As Control In FormMain.Controls
            c.Enabled = en
        Next

        FormMain.ProgressDownload.Value = 0
        FormMain.ProgressDownload.Style = ProgressBarStyle.Continuous
        FormMain.ProgressDownload.Visible = False

    End Sub

    ''' <summary>
    ''' Undoes the red menu icon and Firebrick menu text that CheckUpdates applies during an
    ''' automatic check.
    ''' </summary>
    Public Sub SetDefaultColors()

        FormMain.PictureMenu.Image = My.Resources.menu
        FormMain.MenuUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        FormMain.MenuPackage.ForeColor = System.Drawing.SystemColors.ControlText

    End Sub

    ''' <summary>
    ''' Returns False on any failure. DownloadStream yields an empty string instead of throwing, so
    ''' LoadXml then fails into the Catch. When autoCheck is True, no toasts are shown.
    ''' </summary>
    Public Async Function GetHostData(Optional autoCheck As Boolean = False) As Task(Of Boolean)

        If Not autoCheck Then FormMain.Toast("Connecting to server...", System.Drawing.Color.Black, Nothing, notifAutoClear)

        Try
            Dim strXML As String = Await DownloadStream($"{hostAddress}/{confFile}")
            Dim doc As XmlDocument = New XmlDocument()
            Dim index As Integer

            doc.LoadXml(strXML)

            ReDim DetHost.hdPackVer(2)
            DetHost.hdHost = doc.SelectSingleNode("DpxInfo/Host").InnerText
            DetHost.hdWebsite = doc.SelectSingleNode("DpxInfo/Site").InnerText
            DetHost.hdAppNameR = doc.SelectSingleNode("DpxInfo/Files/Win").InnerText
            ' CInt is used here, not Integer.Parse, so decimal text is rounded rather than
            ' rejected, e.g. "3.7" becomes 4.
            DetHost.hdAppVer = CInt(doc.SelectSingleNode("DpxInfo/AppVer/Win").InnerText)
            DetHost.hdPackNameR = doc.SelectSingleNode("DpxInfo/Files/Pack").InnerText
            DetHost.hdPackVer(0) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Rdc").InnerText)
            DetHost.hdPackVer(1) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Vcd").InnerText)
            DetHost.hdPackVer(2) = Integer.Parse(doc.SelectSingleNode("DpxInfo/PackVer/Enc").InnerText)

            ' Takes the text after the last slash: "files/pack.zip" gives index 5+1=6 and
            ' "pack.zip"; with no slash, LastIndexOf gives -1, index 0 and the whole string.
            index = DetHost.hdPackNameR.LastIndexOf("/") + 1
            DetHost.hdPackNameL = DetHost.hdPackNameR.Substring(index, DetHost.hdPackNameR.Length - index)
            index = DetHost.hdAppNameR.LastIndexOf("/") + 1
            DetHost.hdAppNameL = DetHost.hdAppNameR.Substring(index, DetHost.hdAppNameR.Length - index)

        Catch
            If Not autoCheck Then FormMain.Toast("Cannot connect to server.", System.Drawing.Color.DarkRed, Nothing, notifAutoClear)
            Return False

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Being Async Sub, callers cannot await it. Flags are only raised, never cleared, so once set
    ''' they stay set for later calls.
    ''' </summary>
    Public Async Sub CheckUpdates(Optional autoCheck As Boolean = False)

        If Await GetHostData(autoCheck) Then

            If DetHost.hdAppVer > DetLocal.vAppVer Then DetLocal.vNewAppAvailable = True

            ' Parts are compared index by index, and any host part larger than the local one flags
            ' a new pack, e.g. host {1,2,3} against local {1,1,5} is flagged at index 1.
            For index As Integer = 0 To DetHost.hdPackVer.Length - 1
                If DetHost.hdPackVer(index) > DetLocal.vPackVer(index) Then
                    DetLocal.vNewPackAvailable = True
                    Exit For
                End If
            Next

            If autoCheck Then
                If DetLocal.vNewAppAvailable OrElse DetLocal.vNewPackAvailable Then
                    ' An application update takes precedence over a package update for which menu
                    ' item turns Firebrick.
                    FormMain.PictureMenu.Image = My.Resources.menu_red
                    If DetLocal.vNewAppAvailable Then
                        FormMain.MenuUpdate.ForeColor = System.Drawing.Color.Firebrick
                    ElseIf DetLocal.vNewPackAvailable Then
                        FormMain.MenuPackage.ForeColor = System.Drawing.Color.Firebrick
                    End If
                End If
            End If

            ' On a manual package request a pending application update comes first, so whichDl is
            ' switched to dlApp for the Update action.
            If Not autoCheck AndAlso whichDl = WhichDownloads.dlPack Then
                If DetLocal.vNewAppAvailable Then
                    whichDl = WhichDownloads.dlApp

                    FormMain.Toast("First update the program.", System.Drawing.Color.DarkCyan, "Update", notifAutoClear)
                Else
                    DownloadFile($"{DetHost.hdHost}/{DetHost.hdPackNameR}", IO.Path.Combine(packagePath, DetHost.hdPackNameL))

                End If
            Else

                If Not autoCheck AndAlso whichDl = WhichDownloads.dlApp AndAlso Not DetLocal.vNewAppAvailable Then
                    FormMain.Toast("No new version available.", System.Drawing.Color.DarkCyan, Nothing, notifAutoClear)
                Else
                    If DetLocal.vNewAppAvailable Then
                        whichDl = WhichDownloads.dlApp

                        FormMain.Toast("New version is available.", System.Drawing.Color.Black, "Update", notifAutoClear)
                    Else
                        If DetLocal.vNewPackAvailable Then
                            whichDl = WhichDownloads.dlPack

                            If DetLocal.vPackInstalled Then
                                FormMain.Toast("New package is available.", System.Drawing.Color.Black, "Download", 0)
                            Else
                                ' With no package installed, the download starts without asking,
                                ' and this includes automatic checks.
                                DownloadFile($"{DetHost.hdHost}/{DetHost.hdPackNameR}", IO.Path.Combine(packagePath, DetHost.hdPackNameL))
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The "?h1" query and the NoCacheNoStore policy make the request go to the server instead of a
    ''' cached copy. Any failure returns String.Empty rather than throwing.
    ''' </summary>
    Public Async Function DownloadStream(url As String) As Task(Of String)

        Dim result As String = String.Empty

        Using wc = New Net.WebClient()

            wc.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            Try
                result = Await wc.DownloadStringTaskAsync($"{url}?h1")
            Catch
            End Try

        End Using

        Return result

    End Function

End Module
