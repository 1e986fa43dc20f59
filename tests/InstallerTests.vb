''' <summary>
''' Installs through frmMain's install button, with the package made either in a folder beside the
''' test binaries or on a local FTP server. Each file is written with its own name, prefixed with
''' "ftp " on the server, so the copy that lands in the install folder shows where it came from. A
''' test passes when every file matches byte for byte, the copied program, run by the installer, has
''' recorded its folder under appPath, and the desktop shortcut names it. Failing installs end the
''' process, so they run in a child mono process whose output is read back.
''' </summary>
Public Class InstallerTests
    Inherits FormsTest

    ''' <summary>
    ''' A new folder for each test instance, deleted by Dispose.
    ''' </summary>
    Private ReadOnly temp As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "obvevik-" & Guid.NewGuid.ToString)).FullName
    Private ReadOnly beside As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "package")
    ''' <summary>
    ''' Not ReadOnly: InstallInto replaces it with the folder the child process is given.
    ''' </summary>
    Private target As String = IO.Path.Combine(temp, "Champollion")
    ''' <summary>
    ''' Lies under the FTP root temp/ftp, so the server serves it as www/package.
    ''' </summary>
    Private ReadOnly ftpPackage As String = IO.Path.Combine(temp, "ftp", "www", "package")

    'A package with the files that installScheme lists, the stand-in as the program
    Private Sub MakePackage(ByVal root As String, ByVal content As String)
        Dim folder As String = IO.Directory.CreateDirectory(root).FullName
        ' The installer's private installScheme lists file names, and an entry in angle brackets
        ' makes the folder that the names after it go into.
        For Each name As String In GetType(frmInstall).GetField("installScheme", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmInstall)
            If name.StartsWith("<") Then
                folder = IO.Directory.CreateDirectory(IO.Path.Combine(root, name.Trim("<"c, ">"c))).FullName
            ElseIf name = "Champollion 2.0.exe" Then
                ' The real executable is copied so that the installer's run of it writes appPath.
                IO.File.Copy(IO.Path.Combine(My.Application.Info.DirectoryPath, name), IO.Path.Combine(folder, name))
            Else
                IO.File.WriteAllText(IO.Path.Combine(folder, name), content & name)
            End If
        Next
    End Sub

    'The installer's FTP host: Debian's pyftpdlib, anonymous and read-only
    Private Function StartFtpServer() As Process
        MakePackage(ftpPackage, "ftp ")
        ' StartServer returns only once port 21 accepts connections.
        Return StartServer("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 21 -d " & IO.Path.Combine(temp, "ftp"), 21)
    End Function

    Private Sub Install()
        frmMain.Show()
        ' Scheduled before the click because ShowDialog blocks; the timer fires inside the
        ' dialog's message loop.
        WhenShown(Sub()
                      frmInstall.lblPath.Text = target
                      frmInstall.btnInstall.PerformClick()
                  End Sub)
        frmMain.btnInstall.PerformClick()
        Assert.True(frmInstall.installSuccess)
    End Sub

    'Every file of the package is in the install folder, the program ran and its shortcut names it
    Private Sub AssertInstalled(ByVal package As String)
        For Each file As String In IO.Directory.GetFiles(package, "*", IO.SearchOption.AllDirectories)
            ' A file's path relative to the package, appended to target, must name an identical
            ' copy.
            Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(target & file.Substring(package.Length)))
        Next
        Assert.Equal(target, Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Champollion", "appPath", ""))
        Assert.Contains("TargetPath=" & target & "\Champollion 2.0.exe", IO.File.ReadAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Champollion 2.0.lnk")))
    End Sub

    <Fact>
    Public Sub InstallsThePackageBesideTheProgram()
        MakePackage(beside, "")
        Install()
        AssertInstalled(beside)
    End Sub

    <Fact>
    Public Sub DownloadsThePackageByFtp()
        StartFtpServer()
        Install()
        AssertInstalled(ftpPackage)
        ' Download progress controls are hidden once the install is done.
        Assert.False(frmInstall.pgbDownLoadFile.Visible Or frmInstall.pgbFilesCount.Visible Or frmInstall.lblDownloadStatus.Visible)
    End Sub

    <Fact>
    Public Sub IncompletePackageFallsBackToFtp()
        MakePackage(beside, "")
        ' With one file gone beside the program, the "ftp " copies must be the ones installed.
        IO.File.Delete(IO.Path.Combine(beside, "Resources", "FR-0000.pdf"))
        StartFtpServer()
        Install()
        AssertInstalled(ftpPackage)
    End Sub

    <Fact>
    Public Sub PathChangeMakesTheShownFolder()
        frmMain.Show()
        WhenShown(Sub()
                      frmInstall.lblPath.Text = target
                      ' Closes the folder dialog that btnPathChange opens, the last open form,
                      ' without choosing a folder.
                      WhenShown(Sub() Application.OpenForms.Cast(Of Form).Last().Close())
                      frmInstall.btnPathChange.PerformClick()
                      frmInstall.Close()
                  End Sub)
        frmMain.btnInstall.PerformClick()
        ' The folder shown must exist even though the dialog was closed without a choice.
        Assert.True(IO.Directory.Exists(target))
        Assert.Equal(target, frmInstall.lblPath.Text)
    End Sub

    'The installer's End closes the process: this installs into folder from tests.exe started anew, and gives what it wrote
    Private Function InstallInAProcessOfItsOwn(ByVal folder As String, ByVal whileRunning As Action) As String
        Dim child As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}""", GetType(TestRunner).Assembly.Location, folder)) _
            With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading starts before the wait, so a full output pipe cannot block the child.
        Dim output As Threading.Tasks.Task(Of String) = child.StandardOutput.ReadToEndAsync()
        whileRunning()
        WaitFor(Function() child.HasExited)
        Return output.Result
    End Function

    'What tests.exe runs when started by InstallInAProcessOfItsOwn
    Public Sub InstallInto(ByVal folder As String)
        ' The child's own temp folder, empty at this point, is unused because it installs into
        ' folder.
        IO.Directory.Delete(temp)
        target = folder
        Install()
    End Sub

    <Fact>
    Public Sub FailedDownloadEndsTheInstall()
        Dim server As Process = StartFtpServer()

        'A file missing on the server
        IO.File.Delete(IO.Path.Combine(ftpPackage, "Resources", "FR-0000.pdf"))
        ' The missing file makes the server answer with FTP error 550, and nothing needs doing
        ' while the child runs.
        Assert.Contains("Erreur pendant l'installation:" & vbCrLf & "The remote server returned an error: (550)", InstallInAProcessOfItsOwn(target, Sub() Return))

        'The connection lost while a file comes: the part received is not kept as the file
        Using big As IO.FileStream = IO.File.Create(IO.Path.Combine(ftpPackage, "Resources", "EN-0000.pdf"))
            ' 200 MB keeps the download running long enough for the server to be killed mid-file.
            big.SetLength(200000000)
        End Using
        ' A second folder keeps this install apart from the first failed one.
        Dim received As String = IO.Path.Combine(target & "2", "Resources", "EN-0000.pdf")
        Dim output As String = InstallInAProcessOfItsOwn(target & "2", Sub()
                                                                           ' Waits for the partial download, written under a
                                                                           ' .tmp name, before cutting the connection.
                                                                           WaitFor(Function() IO.File.Exists(received & ".tmp"))
                                                                           server.Kill()
                                                                       End Sub)
        Assert.Contains("Erreur pendant l'installation:", output)
        Assert.False(IO.File.Exists(received))
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If IO.Directory.Exists(beside) Then IO.Directory.Delete(beside, True)
        ' Recursive, since the FTP package and install folders are inside it.
        IO.Directory.Delete(temp, True)
    End Sub
End Class
