''' <summary>
''' Checks the main form at start: it opens unlocked with no licence, and its buttons open the
''' installer and the registration form.
''' </summary>
Public Class StartTests
    Inherits FormsTest

    <Fact>
    Public Sub StartsUnlockedWithNoRequestStored()
        frmMain.Show()
        Assert.Null(frmMain.mainLicence_V2015)
        Assert.False(frmMain.appIsLocked)
    End Sub

    <Fact>
    Public Sub ButtonsOpenTheInstallerAndTheRegistration()
        Dim installerShown As Boolean
        frmMain.Show()
        ' The installer is inspected and closed inside this handler, when it is shown.
        WhenShown(Sub()
                      installerShown = frmInstall.Visible And frmInstall.PictureBox1.Image IsNot Nothing
                      frmInstall.Close()
                  End Sub)
        frmMain.btnInstall.PerformClick()
        Assert.True(installerShown)

        frmMain.btnRegistration.PerformClick()
        Assert.True(frmUserRegistration.Visible)
    End Sub
End Class
