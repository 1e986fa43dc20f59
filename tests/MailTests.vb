Public Class MailTests
    Inherits FormsTest

    Private ReadOnly mails As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "obvevik-mails-" & Guid.NewGuid.ToString)).FullName
    Private ReadOnly licenceFile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "licence.txt")

    Public Sub New()
        ' Removed first so that a later File.Exists proves this run wrote it.
        IO.File.Delete(licenceFile)
    End Sub

    'The licence mailbox's SMTP stand-in, with the certificate that the setup makes
    Private Sub StartSmtpServer()
        ' The certificate that the setup makes, found relative to the build output folder.
        Dim certificate As String = IO.Path.GetFullPath(IO.Path.Combine(My.Application.Info.DirectoryPath, "../../../../stubs/SmtpServer/localhost.pfx"))
        ' StartServer returns once port 587 accepts connections.
        StartServer("mono", String.Format("""{0}"" ""{1}"" ""{2}""", IO.Path.Combine(My.Application.Info.DirectoryPath, "SmtpServer.exe"), certificate, mails), 587)
    End Sub

    Private Function ReceivedMails() As String()
        Return IO.Directory.GetFiles(mails).Select(Function(f) IO.File.ReadAllText(f)).ToArray
    End Function

    'Fills the form and asks for the licence by mail
    Private Sub Request(ByVal name As String)
        OpenRegistration()
        With frmUserRegistration
            ' The F entry, which the stored request must read back as LICENCE_CIV_F.
            .cmbCivility.SelectedIndex = frmUserRegistration.LICENCE_CIV_F
            .txtName.Text = name
            .txtSurname.Text = "Claire"
            .txtMailAddress.Text = "claire@example.org"
            .txtMailAddressControl.Text = "claire@example.org"
            .txtComments.Text = "Bonjour"
            .btnRequestByMail.PerformClick()
        End With
    End Sub

    Private Function StoredRequest() As String
        Return Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Champollion", "user1", Nothing)
    End Function

    <Fact>
    Public Sub RequestIsStoredAndMailed()
        StartSmtpServer()
        Request("Martin")
        ' The confirmation box appears only after sending ends, so it marks the moment to check.
        WaitFor(Function() messages.Count > 0)

        Dim licence As frmMain.LicenceInfo_V2015 = frmMain.LicenceRead_V2015(StoredRequest())
        Assert.Equal({"Martin", "Claire", "claire@example.org"}, {licence.name, licence.surname, licence.mail})
        Assert.Equal(frmUserRegistration.LICENCE_CIV_F, licence.civility)
        Assert.Equal(frmUserRegistration.LICENCE_STATUS_WAIT, licence.status)
        Assert.Equal(30, licence.remainingDays)
        Assert.True(IO.File.Exists(licenceFile))
        ' Exactly one mail was saved for one request.
        Dim mail As String = Assert.Single(ReceivedMails())
        Assert.Contains("Subject: REQUEST claire@example.org Champollion 2.0", mail)
        Assert.Contains("licence.txt", mail)
        Assert.StartsWith("Votre demande de licence a été prise en compte.", Assert.Single(messages))
        ' The form is hidden once the request has been sent.
        Assert.False(frmUserRegistration.Visible)
    End Sub

    <Fact>
    Public Sub OneLetterNameIsRefused()
        StartSmtpServer()
        Request("M")
        ' A one-letter name is refused before anything is stored or sent.
        Assert.Equal({"Vous devez donner un nom et un prénom."}, messages)
        Assert.Null(StoredRequest())
        ' Gives a stray mail time to arrive before asserting that none did.
        Threading.Thread.Sleep(500)
        Assert.Empty(ReceivedMails())
    End Sub

    <Fact>
    Public Sub MailServerDownLeavesTheRequestOnTheClipboard()
        ' No server is started, so sending fails.
        Request("Martin")
        WaitFor(Function() messages.Count > 0)
        Assert.NotNull(StoredRequest())
        Assert.StartsWith("Votre demande de licence n'a pas pu être prise en compte.", messages(0))
        ' The clipboard then holds licence.txt read in the system's default encoding.
        Assert.Equal(IO.File.ReadAllText(licenceFile, Text.Encoding.Default), Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub WrongKeyIsRefusedAndReported()
        StartSmtpServer()
        Request("Martin")
        ' Waits for both the request mail and its confirmation box.
        WaitFor(Function() ReceivedMails().Length = 1 And messages.Count = 1)
        frmUserRegistration.Show()
        With frmUserRegistration
            .btnLicenceInput.PerformClick()
            ' Five boxes of five characters make a 25-character key.
            .txtKey1.Text = "ZZZZZ" : .txtKey2.Text = "ZZZZZ" : .txtKey3.Text = "ZZZZZ" : .txtKey4.Text = "ZZZZZ" : .txtKey5.Text = "ZZZZZ"
            .btnKeyValidate.PerformClick()
        End With
        ' The second mail is the report of the refused key.
        WaitFor(Function() ReceivedMails().Length = 2)

        ' The key entered is stored even though it is wrong.
        Assert.Equal(StrDup(25, "Z"), Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Champollion", "user2", Nothing))
        Dim answer As String = ReceivedMails().Single(Function(m) m.Contains("Subject: ANSWER claire@example.org Champollion 2.0"))
        Assert.Contains("Status=ERROR", answer)
        Assert.Contains("Mode=MANUAL", answer)
        Assert.Equal("Numéro de licence invalide.", messages.Last)
        ' The request is still waiting after the refusal.
        Assert.Equal(frmUserRegistration.LICENCE_STATUS_WAIT, frmMain.mainLicence_V2015.status)
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        IO.Directory.Delete(mails, True)
    End Sub
End Class
