''' <summary>
''' Checks the licence registration form and the splash form through their controls, each test
''' opening the form in the state set up by FormsTest. Most tests set text or click buttons and then
''' assert the labels, visibility and texts that the form's own handlers derive. StoreRequest runs
''' before any step that needs a pending request, such as the licence check or the key input button.
''' </summary>
Public Class RegistrationTests
    Inherits FormsTest

    <Fact>
    Public Sub OpensWithTheMachineKey()
        OpenRegistration()
        ' The machine key is groups of four signs joined by dashes, with a last group of one to
        ' four, so "ABCD-EFGH-IJ" matches.
        Assert.Matches("^([^-]{4}-)+[^-]{1,4}$", frmUserRegistration.txtHDDKey.Text)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub InitializeShowsTheLicenceStatus()
        OpenRegistration()
        frmUserRegistration.txtName.Text = "Marie"
        ' With no licence, the status reads unregistered, the name is cleared and key input stays
        ' hidden.
        frmUserRegistration.Initialize(Nothing)
        Assert.Equal("Champollion 2.0 n'est pas enregistré.", frmUserRegistration.lblLicenceStatus.Text)
        Assert.Equal("", frmUserRegistration.txtName.Text)
        Assert.False(frmUserRegistration.btnLicenceInput.Visible)

        frmSplashInfo.setText("")
        StoreRequest()
        ' The check writes its wait message into the splash text but must leave the splash hidden.
        frmMain.mainLicence_V2015 = frmMain.LicenceCheck_V2015()
        frmUserRegistration.Initialize(frmMain.mainLicence_V2015)
        Assert.Equal("Champollion 2.0 est en cours d'enregistrement.", frmUserRegistration.lblLicenceStatus.Text)
        ' The name emptied by the first Initialize is expected to be filled again from the
        ' licence.
        Assert.Equal("Marie", frmUserRegistration.txtName.Text)
        Assert.True(frmUserRegistration.btnLicenceInput.Visible)
        Assert.StartsWith("Merci de patienter", frmSplashInfo.txtInfo.Text)
        Assert.False(frmSplashInfo.Visible)
    End Sub

    <Fact>
    Public Sub MailAddressIsChecked()
        OpenRegistration()
        With frmUserRegistration
            .txtMailAddress.Text = "marie@example.org"
            ' And evaluates both sides, so both controls must be visible.
            Assert.True(.txtMailAddressControl.Visible And .lblMailMismatch.Visible)
            Assert.Equal("L'adresse est valide", .lblMailValidStatus.Text)
            Assert.False(.btnRequestByMail.Visible)

            .txtMailAddressControl.Text = "marie@example.org"
            ' The request button shows only once the confirmation equals the address.
            Assert.False(.lblMailMismatch.Visible)
            Assert.True(.btnRequestByMail.Visible)

            .txtMailAddress.Text = "marie"
            Assert.Equal("L'adresse n'est pas valide", .lblMailValidStatus.Text)
            Assert.False(.btnRequestByMail.Visible)

            .txtMailAddress.Text = ""
            ' An empty address hides the confirmation field, both labels and the button together.
            Assert.False(.txtMailAddressControl.Visible Or .lblMailValidStatus.Visible Or .lblMailMismatch.Visible Or .btnRequestByMail.Visible)
        End With
    End Sub

    <Fact>
    Public Sub CommentsCountTheSignsLeft()
        OpenRegistration()
        With frmUserRegistration
            ' The limit is 500 signs: 499 gives the singular, 500 gives none, and empty gives the
            ' full count.
            .txtComments.Text = StrDup(499, "a")
            Assert.Equal("Un signe restant.", .lblRemainingCharacters.Text)
            .txtComments.Text = StrDup(500, "a")
            Assert.Equal("Aucun signe restant.", .lblRemainingCharacters.Text)
            .txtComments.Text = ""
            Assert.Equal("500 signes restants.", .lblRemainingCharacters.Text)
        End With
    End Sub

    <Fact>
    Public Sub KeyIsTakenFromTheClipboard()
        StoreRequest()
        OpenRegistration()
        With frmUserRegistration
            Clipboard.SetText("Z1234 56789 ABCDE FGHIJ KLMNP")
            ' The pasted key is split on spaces into the five boxes.
            .btnLicenceInput.PerformClick()
            Assert.Equal({"Z1234", "56789", "ABCDE", "FGHIJ", "KLMNP"}, {.txtKey1.Text, .txtKey2.Text, .txtKey3.Text, .txtKey4.Text, .txtKey5.Text})
            Assert.True(.btnKeyValidate.Visible)
            .txtKey5.Text = "KLMN"
            ' Validation is offered only while every box holds a full group.
            Assert.False(.btnKeyValidate.Visible)

            Clipboard.SetText("Z1234 56789 ABCDE FGHIJ KLMNO")
            .btnLicenceInput.PerformClick()
            ' A key differing only in its last group is rejected; the concatenation checks that
            ' the first and fifth boxes are both empty.
            Assert.Equal("", .txtKey1.Text & .txtKey5.Text)
        End With
    End Sub

    <Fact>
    Public Sub ClosingHidesTheFormAndUnfreezesTheMainForm()
        OpenRegistration()
        ' Disabling the timer stands for the main form being frozen while registration is open.
        frmMain.tmrMain.Enabled = False
        frmUserRegistration.btnCancel.PerformClick()
        Assert.False(frmUserRegistration.Visible)
        Assert.True(frmMain.tmrMain.Enabled)

        frmUserRegistration.Show()
        frmMain.tmrMain.Enabled = False
        frmUserRegistration.Close()
        ' Close only hides the form, so the same instance can be shown again.
        Assert.False(frmUserRegistration.Visible Or frmUserRegistration.IsDisposed)
        Assert.True(frmMain.tmrMain.Enabled)
    End Sub

    <Fact>
    Public Sub SplashShowsItsTextAndHidesOnClose()
        frmSplashInfo.setText("Bonjour")
        frmSplashInfo.Show()
        Assert.Equal("Bonjour", frmSplashInfo.txtInfo.Text)
        ' The close button hides the splash without disposing it, so Show works afterwards.
        frmSplashInfo.btnClose.PerformClick()
        Assert.False(frmSplashInfo.Visible)
        frmSplashInfo.Show()
        Assert.True(frmSplashInfo.Visible)
    End Sub
End Class
