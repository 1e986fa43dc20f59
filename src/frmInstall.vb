Option Strict Off
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports System.Security.Cryptography



''' <summary>
''' Installs a program's files into a folder the user picks, either by copying them from a "package"
''' folder next to the installer or, when that fails or any file is missing, by downloading each one
''' over FTP. The constructor builds one ordered file list that both paths walk, with bracketed
''' entries switching the subfolder for the entries after them. During a download, FtpDownload
''' writes progress into shared fields and a timer copies them to the label and progress bar. FTP
''' credentials come from resource strings that are base32-decoded and then Rijndael-decrypted.
''' After a successful install the form hides, starts the installed executable and polls the
''' registry until it can place a desktop shortcut.
''' </summary>
Public Class frmInstall
    ''' <summary>
    ''' Set False when Install is clicked and True only after a full copy pass or a full download
    ''' pass completes, so callers can read the outcome once the form is hidden.
    ''' </summary>
    Public installSuccess As Boolean

    ''' <summary>
    ''' Result of one FtpDownload call; status stays Undefined on success, and each caught exception
    ''' adds its message to messages.
    ''' </summary>
    Private Class FtpDownloadStatus
        Public status As FtpStatusCode
        Public messages As List(Of String)
        Public Sub New()
            messages = New List(Of String)
            status = FtpStatusCode.Undefined
        End Sub
    End Class


    ''' <summary>
    ''' Ordered install list; an entry like "&lt;Resources&gt;" is a marker, not a file, and makes
    ''' every later entry go to and come from that subfolder until the next marker.
    ''' </summary>
    Private installScheme As List(Of String)
    ''' <summary>
    ''' Joined by SetIcon into the registry key path "HKEY_CURRENT_USER\Software\&lt;product&gt;"
    ''' where it looks up the installed folder.
    ''' </summary>
    Public Const reg_Hive As String = "HKEY_CURRENT_USER"
    Public Const reg_Software As String = "Software"
    Public Const reg_Product As String = "Champollion"

#Region "cryptoAdds"

    Private hexkey1() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private hexkey2() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' hexkey3 and hexkey4 are 16 bytes each and are passed by FtpDownload as the Rijndael key and
    ''' IV that decrypt the stored FTP login and password.
    ''' </summary>
    Private hexkey3() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
     &H0, &H0, &H0, &H0, &H0}
    Private hexkey4() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
     &H0, &H0, &H0, &H0, &H0}

    Private keyOne As String = "KEY_ONE_PLACEHOLDER"
    Private dummy__________ As String = "01234567890123456789012345678901234"

    ''' <summary>
    ''' FromBase32String uses a character's position in this string as its 5-bit value; trailing
    ''' cBase32Pad characters are trimmed before decoding.
    ''' </summary>
    Private cBase32Alphabet As String = "Z123456789ABCDEFGHIJKLMNPQRSTUVWXY0"
    Private cBase16Alphabet As String = "0123456789ABCDEF"
    Private cBase32Pad As String = "Y"

    ''' <summary>
    ''' Written by FtpDownload during a transfer and read by tmrDownload_Tick; both run on the UI
    ''' thread, with DoEvents in the download loop letting the timer fire.
    ''' </summary>
    Private downloadPercent As Integer
    Private downLoadStatus As String
    Private downloadMustRefresh As Boolean

#Region "Court-circuit actuel"

    ''' <summary>
    ''' Reverses the stored encoding in two stages: base32 text to bytes, then decryption with key1
    ''' as the key and key2 as the IV.
    ''' </summary>
    Public Function StringDecode(ByVal codedString As String, ByRef key1() As Byte, ByRef key2() As Byte) As String
        Return DecryptStringFromBytes(FromBase32String(codedString), key1, key2)
    End Function

#End Region

    ''' <summary>
    ''' Decodes in groups of up to 8 characters: each character adds 5 bits, so a full group is a
    ''' 40-bit value that splits into 5 bytes.
    ''' </summary>
    Public Function FromBase32String(ByVal Data As String) As Byte()
        Dim results As New List(Of Byte)
        Dim dataList As New List(Of Long)

        Data = Data.TrimEnd(cBase32Pad)

        Dim i As Integer = 0
        Do While (i < Data.Length)
            Dim dataValue As Long = 0
            Dim dataBit As Integer = 0
            Do While ((i < Data.Length) And dataBit < 8)
                dataValue = dataValue << 5
                dataValue = dataValue Or cBase32Alphabet.IndexOf(Data(i))
                i += 1
                dataBit += 1
            Loop

            ' Left-aligns a short final group to 40 bits so its bytes come out in order; e.g. a
            ' 2-character group holds 10 bits and is shifted by 30.
            dataValue = dataValue << (5 * (8 - dataBit))
            dataList.Add(dataValue)
        Loop

        For Each dataValue As Long In dataList
            For j As Integer = 0 To 4
                results.Add(dataValue >> ((4 - j) * 8) And &HFFL)
            Next
        Next

        ' Drops the trailing bytes produced only by zero fill; e.g. 10 characters give 2 groups
        ' and 10 bytes, but only floor(50/8) = 6 are real, so 4 are removed.
        Dim realBytes As Integer = Math.Floor(Data.Length * 5 / 8)
        Dim RemovedBytes As Integer = results.Count - realBytes
        results.RemoveRange(results.Count - RemovedBytes, RemovedBytes)

        Return results.ToArray
    End Function

    ''' <summary>
    ''' Decrypts with Rijndael using the provider's default mode and padding and reads the result as
    ''' text through a StreamReader; any failure, such as a wrong key or corrupt input, returns an
    ''' empty string instead of throwing.
    ''' </summary>
    Public Function DecryptStringFromBytes(ByVal cipherText() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As String

        Try
            Dim plainText As String = Nothing
            Using rijAlg As Rijndael = Rijndael.Create()
                rijAlg.Key = Key
                rijAlg.IV = IV

                Dim decryptor As ICryptoTransform = rijAlg.CreateDecryptor(rijAlg.Key, rijAlg.IV)

                Using msDecrypt As New MemoryStream(cipherText)
                    Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                        Using srDecrypt As New StreamReader(csDecrypt)
                            plainText = srDecrypt.ReadToEnd()
                        End Using
                    End Using
                End Using

            End Using
            Return plainText
        Catch
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Order matters: the entries before the first marker go to the root of the install folder, and
    ''' each marker sets the subfolder for the entries after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        installScheme = New List(Of String)
        installScheme.Add("GUID")
        installScheme.Add("Champollion 2.0.cdf-ms")
        installScheme.Add("Champollion 2.0.exe")
        installScheme.Add("Champollion 2.0.exe.cdf-ms")
        installScheme.Add("Champollion 2.0.exe.config")
        installScheme.Add("Champollion 2.0.exe.manifest")
        installScheme.Add("Champollion 2.0.manifest")
        installScheme.Add("ChpPdfEx.cdf-ms")
        installScheme.Add("ChpPdfEx.dll")
        installScheme.Add("ChpPdfEx.manifest")
        installScheme.Add("FreeImageNET.cdf-ms")
        installScheme.Add("FreeImageNET.dll")
        installScheme.Add("FreeImageNET.manifest")
        installScheme.Add("<Custom Controls>")
        installScheme.Add("FreeImaged.dll")
        installScheme.Add("<Resources>")
        installScheme.Add("dBDepart.chp")
        installScheme.Add("dBPlaces.chp")
        installScheme.Add("EN-0000.pdf")
        installScheme.Add("FR-0000.pdf")
        installScheme.Add("std_Splash_48.ico")
    End Sub

#Region "basicInstall"

    Private Sub btnPathChange_Click(sender As Object, e As EventArgs) Handles btnPathChange.Click
        ' Makes sure the folder exists so the dialog can open on it; this creates the folder even
        ' if the user then cancels.
        AssumePathExists(Me.lblPath.Text)
        dlgPath.SelectedPath = Me.lblPath.Text
        If dlgPath.ShowDialog() = DialogResult.OK Then
            Me.lblPath.Text = dlgPath.SelectedPath
        End If
    End Sub

    Private Sub AssumePathExists(fullPath As String)
        ' The trailing backslash makes FileInfo.Directory the path itself rather than its parent;
        ' e.g. "C:\App" becomes "C:\App\", whose directory is C:\App, created with any missing
        ' parents.
        If Not fullPath.EndsWith("\") Then fullPath = fullPath & "\"
        Dim fInf As System.IO.FileInfo = New IO.FileInfo(fullPath)
        Dim desiredDir As System.IO.DirectoryInfo = fInf.Directory
        Console.WriteLine("Assuming that path {0} exists", fullPath)
        If desiredDir.Exists = False Then
            desiredDir.Create()
            Console.WriteLine("Directory created")
        End If
    End Sub

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        installSuccess = False
        Dim sourcePath As String
        Dim installPath As String = ""
        Dim sourceFolder As String
        Dim destinationFolder As String
        Dim downloadNeeded As Boolean
        ' Removes a trailing backslash because every later path is built by appending "\" and a
        ' name.
        If Me.lblPath.Text.EndsWith("\") Then Me.lblPath.Text = Me.lblPath.Text.Substring(0, Me.lblPath.Text.Length - 1)

        Me.btnInstall.Enabled = False
        Me.btnPathChange.Enabled = False

        ' The first pass only checks that each file exists, switching sourceFolder at each marker;
        ' one missing file is enough to switch to downloading.
        sourcePath = Path.Combine(My.Application.Info.DirectoryPath, "package")
        sourceFolder = sourcePath
        Dim pathDir As System.IO.DirectoryInfo = New DirectoryInfo(sourcePath)
        If pathDir.Exists Then
            downloadNeeded = False
            For Each filename In installScheme
                If filename.StartsWith("<") Then
                    sourceFolder = sourcePath & "\" & filename.Substring(1, filename.Length - 2)
                Else
                    If Not File.Exists(sourceFolder & "\" & filename) Then
                        downloadNeeded = True
                        Exit For
                    End If
                End If
            Next

            If downloadNeeded = False Then
                installPath = Me.lblPath.Text
                destinationFolder = installPath
                sourceFolder = sourcePath
                For Each filename In installScheme
                    If filename.StartsWith("<") Then
                        sourceFolder = sourcePath & "\" & filename.Substring(1, filename.Length - 2)
                        destinationFolder = installPath & "\" & filename.Substring(1, filename.Length - 2)
                    Else
                        Try
                            ' Subfolders are created lazily, just before the first file copied
                            ' into them.
                            AssumePathExists(destinationFolder)
                            File.Copy(sourceFolder & "\" & filename, destinationFolder & "\" & filename, True)
                        Catch ex As Exception
                            MsgBox("Erreur lors de l'installation: " & vbCrLf & ex.Message & vbCrLf _
                                   & "Fichier: " & destinationFolder & "\" & filename & vbCrLf _
                                   & "L'installation va reprendre avec une autre méthode.", MsgBoxStyle.Critical, "Champollion 2.0 - Erreur")
                            ' A failed copy abandons the local pass and falls through to the FTP
                            ' download, which copies the whole list again.
                            downloadNeeded = True
                            Exit For
                        End Try

                    End If

                    If filename = "GUID" Then
                        File.ReadAllText(installPath & "\" & filename)
                    End If

                Next
                installSuccess = True
            End If
        Else
            downloadNeeded = True
        End If

        If downloadNeeded Then

#Region "FTP download"
            Me.lblDownloadStatus.Text = "Téléchargement en cours..."
            Me.pgbDownLoadFile.Value = 0
            Me.pgbFilesCount.Value = 0
            Me.pgbDownLoadFile.Visible = True
            Me.pgbFilesCount.Visible = True
            Me.lblDownloadStatus.Visible = True
            Me.tmrDownload.Enabled = True
            sourcePath = "ftp://ftp.installer-host.example/www/package"
            installPath = Me.lblPath.Text
            destinationFolder = installPath
            sourceFolder = sourcePath
            Dim filesCounter As Integer = 0
            For Each filename In installScheme
                ' Counts markers as well as files; e.g. with 21 entries, after 7 the bar shows
                ' 100*7/21 = 33.
                Me.pgbFilesCount.Value = 100 * filesCounter / installScheme.Count
                If filename.StartsWith("<") Then
                    sourceFolder = sourcePath & "\" & filename.Substring(1, filename.Length - 2)
                    destinationFolder = installPath & "\" & filename.Substring(1, filename.Length - 2)
                Else
                    Try
                        AssumePathExists(destinationFolder)
                        Dim download As FtpDownloadStatus = FtpDownload(sourceFolder & "/" & filename, destinationFolder & "\" & filename)
                        ' FtpDownload reports failure as NeedLoginAccount; only that status is
                        ' turned into an exception here, which shows a message and ends the whole
                        ' application.
                        If download.status = FtpStatusCode.NeedLoginAccount Then Throw New WebException(download.messages.Last)
                    Catch ex As Exception
                        MsgBox("Erreur pendant l'installation:" & vbCrLf & ex.Message & vbCrLf _
                               & "Veuillez contacter le service technique:" & vbCrLf & "support@installer-host.example", MsgBoxStyle.Critical, "Erreur interne")
                        End
                    End Try

                End If

                If filename = "GUID" Then
                    File.ReadAllText(installPath & "\" & filename)
                End If
                filesCounter += 1

            Next
            Me.pgbDownLoadFile.Visible = False
            Me.pgbFilesCount.Visible = False
            Me.lblDownloadStatus.Visible = False
            Me.tmrDownload.Enabled = False
            installSuccess = True

#End Region
        End If




        If installSuccess Then

            Me.Hide()
            My.Application.DoEvents()
            Process.Start(installPath & "\Champollion 2.0.exe")
            ' Keeps pumping messages and retrying until SetIcon finds the installed folder in the
            ' registry and writes the shortcut.
            While Not SetIcon()
                My.Application.DoEvents()
            End While
        End If
        Me.Hide()
        Console.WriteLine("Fin")

    End Sub

    ''' <summary>
    ''' Registry.GetValue returns the default "*" when the value is missing and Nothing when the key
    ''' is missing; Len of either is under 2, so both cases return False and the caller retries.
    ''' </summary>
    Private Function SetIcon() As Boolean
        Dim appExe As String = CStr(Registry.GetValue(reg_Hive & "\" & reg_Software & "\" & reg_Product, "appPath", "*"))

        If Len(appExe) < 2 Then
            Console.WriteLine("No application found")
            Return False
        End If
        appExe = appExe & "\Champollion 2.0.exe"

        ' Uses the Windows Script Host COM object to resolve the Desktop folder and write a .lnk
        ' that points at the installed executable.
        Dim WshShell As IWshRuntimeLibrary.WshShell = New IWshRuntimeLibrary.WshShell
        Dim ShortPath As String = CStr(WshShell.SpecialFolders.Item("Desktop")) & "\Champollion 2.0.lnk"
        Dim theShortcut As IWshRuntimeLibrary.IWshShortcut = WshShell.CreateShortcut(ShortPath)
        theShortcut.Description = "Champollion 2.0"
        theShortcut.TargetPath = appExe
        theShortcut.Save()

        Return True
    End Function


#Region "ftpDownload"

    ''' <summary>
    ''' Downloads over FTP into destFile plus ".tmp" and only replaces destFile once the whole
    ''' transfer has been read, so a failed transfer leaves any earlier copy of destFile in place.
    ''' </summary>
    Private Function FtpDownload(fullUrl As String, destFile As String, Optional doNotNotify As Boolean = False) As FtpDownloadStatus
        Dim status As New FtpDownloadStatus()
        Dim ftpResponse As FtpWebResponse = Nothing
        Try

            My.Application.DoEvents()
            Dim inFtp As FtpWebRequest = WebRequest.Create(fullUrl)
            inFtp.Method = "RETR"
            ' The login and password are decoded on each call with hexkey3 as the key and hexkey4
            ' as the IV.
            inFtp.Credentials = New NetworkCredential(StringDecode(My.Resources.cryptedFTPLog, hexkey3, hexkey4), StringDecode(My.Resources.cryptedFTPPass, hexkey3, hexkey4))
            ftpResponse = inFtp.GetResponse
            Dim responseStream As Stream = ftpResponse.GetResponseStream
            Dim totalLength As Integer
            Try
                totalLength = ftpResponse.ContentLength
                ' ContentLength is negative when the server gives no size; the size is then read
                ' from the second token of the second line of the status text, taken as kilobytes
                ' and shifted left by 10, so 150 becomes 153600 bytes.
                If totalLength < 0 Then
                    Dim ftpDescription As String = ftpResponse.StatusDescription
                    ftpDescription = ftpDescription.Split(vbCrLf)(1).Split(" ")(1)

                    totalLength = -1
                    ' The dot is turned into a comma before parsing, so the number is parsed with
                    ' a comma as the decimal separator.
                    If Single.TryParse(ftpDescription.Replace(".", ","), totalLength) Then
                        totalLength = totalLength << 10
                    End If
                    If totalLength <= 0 Then
                        totalLength = -1
                    End If
                End If
            Catch ex As Exception
                ' A failed size lookup only marks NotLoggedIn and falls back to byte-count
                ' reporting; the caller treats only NeedLoginAccount as a failure, so the download
                ' still goes ahead.
                status.status = FtpStatusCode.NotLoggedIn
                status.messages.Add(ex.Message)
                totalLength = -1
            End Try


            Dim fileStream = File.Create(destFile & ".tmp")
            Dim totalBytes As Integer = 0
            Dim bytesRead As Integer
            Dim readBuffer As Byte() = New Byte(65536) {}
            Try
                Do
                    ' The loop ends after a read returns 0; that last pass writes nothing, so
                    ' every received byte is written exactly once.
                    bytesRead = responseStream.Read(readBuffer, 0, 65535)
                    totalBytes += bytesRead

                    If Not doNotNotify Then
                        If totalLength > 0 Then
                            'Report proportion of totalLength downloaded
                            downloadPercent = 100L * totalBytes / (totalLength + 1023)
                            downLoadStatus = String.Format(destFile & vbCrLf _
                                                           & "{0:### ##0} ko téléchargés sur {1:### ##0} - {2}% effectués", totalBytes >> 10, totalLength >> 10, downloadPercent)
                            downloadMustRefresh = True
                        Else
                            'Report number of bytes downloaded
                            downLoadStatus = String.Format(destFile & vbCrLf _
                                                           & "{0:### ##0} ko téléchargés", totalBytes >> 10)
                            downloadMustRefresh = True
                        End If
                    End If
                    My.Application.DoEvents()
                    fileStream.Write(readBuffer, 0, bytesRead)
                Loop Until bytesRead = 0
            Catch ex As Exception
                status.status = FtpStatusCode.NeedLoginAccount
                status.messages.Add(ex.Message)
            End Try

            ' Leaves the status text empty and the bar at 100 between files, so the next timer
            ' tick clears the per-file display.
            downLoadStatus = ""
            downloadPercent = 100
            fileStream.Close()
            Console.WriteLine("Download length {0}", totalBytes)

            ftpResponse.Close()
            ' On a read failure the temporary file is left behind and destFile is not touched.
            If status.status = FtpStatusCode.NeedLoginAccount Then Return status
            If System.IO.File.Exists(destFile) Then Kill(destFile)
            System.IO.File.Copy(destFile & ".tmp", destFile)
            My.Application.DoEvents()
            Kill(destFile & ".tmp")

        Catch ex As Exception
            ' Any other failure, such as a connection, login or file error, is reported the same
            ' way, and the response is closed if one was opened.
            status.status = FtpStatusCode.NeedLoginAccount
            status.messages.Add(ex.Message)
            If ftpResponse IsNot Nothing Then ftpResponse.Close()
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Copies the values FtpDownload last wrote into the label and progress bar; it runs only while
    ''' tmrDownload is enabled during the FTP pass.
    ''' </summary>
    Private Sub tmrDownload_Tick(sender As Object, e As EventArgs) Handles tmrDownload.Tick
        lblDownloadStatus.Text = downLoadStatus
        pgbDownLoadFile.Value = downloadPercent
    End Sub

#End Region

#End Region

End Class
