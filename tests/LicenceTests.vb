''' <summary>
''' Round-trips a stored request through LicenceRead_V2015, a wrong key through
''' LicenceStatusCheck_V2015 and LicenceCheck_V2015, trial stamps through GetOldestTimeStamp and
''' bytes through both base32 directions.
''' </summary>
Public Class LicenceTests
    Inherits FormsTest

    <Fact>
    Public Sub ReadsBackARequest()
        Dim licence As frmMain.LicenceInfo_V2015 = frmMain.LicenceRead_V2015(StoreRequest())
        Assert.Equal({"Marie", "Dupont", "marie@example.org", "202612151200000000"}, {licence.name, licence.surname, licence.mail, licence.timestamp})
        Assert.Equal(frmUserRegistration.LICENCE_CIV_F, licence.civility)
        Assert.Equal(frmUserRegistration.LICENCE_STATUS_WAIT, licence.status)
        ' No stamp is written yet, so the oldest is now and all 30 days remain.
        Assert.Equal(30, licence.remainingDays)
        ' Eight characters decode to at most 5 bytes, not a whole block, so decryption fails and
        ' Nothing comes back.
        Assert.Null(frmMain.LicenceRead_V2015("ABCDEFGH"))
    End Sub

    <Fact>
    Public Sub WrongKeyIsRefusedAndTheLicenceKeepsWaiting()
        Dim request As String = StoreRequest()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Champollion", "user2", StrDup(25, "Z"))
        Assert.Equal(frmUserRegistration.LICENCE_STATUS_ERROR, frmMain.LicenceStatusCheck_V2015(request, StrDup(25, "Z")))
        ' The refused key leaves the request's WAIT status.
        Assert.Equal(frmUserRegistration.LICENCE_STATUS_WAIT, frmMain.LicenceCheck_V2015().status)
        ' Not locked while trial days remain, even though the key was refused.
        Assert.False(frmMain.appIsLocked)
    End Sub

    <Fact>
    Public Sub ExpiredTrialLocksTheApp()
        ' Thirty-one days ago gives 30 - 31 = -1 days left, so the app is locked.
        frmMain.timeStampWrite_V2015(Date.Now.AddDays(-31))
        Assert.Null(frmMain.LicenceCheck_V2015())
        Assert.True(frmMain.appIsLocked)

        StoreRequest()
        frmMain.Show()
        Assert.True(frmMain.appIsLocked)
        frmMain.btnRegistration.PerformClick()
        Assert.Equal("Demande en cours - Période d'essai écoulée.", frmUserRegistration.lblLicenceStatus.Text)
    End Sub

    <Fact>
    Public Sub TrialStampsAreReadBack()
        Assert.Equal(Date.Now, frmUserRegistration.GetOldestTimeStamp(), TimeSpan.FromSeconds(5))
        Dim stamp As Date = Date.Now.AddDays(-10)
        frmMain.timeStampWrite_V2015(stamp)
        Assert.Equal(stamp, frmUserRegistration.GetOldestTimeStamp(), TimeSpan.FromSeconds(1))
    End Sub

    <Fact>
    Public Sub Base32ReadsBackWhatItWrote()
        ' Lengths 0 to 11 cover every remainder modulo 5, so short last blocks are checked with
        ' and without padding.
        For length As Integer = 0 To 11
            Dim data() As Byte = Enumerable.Range(0, length).Select(Function(i) CByte((i * 37 + 5) Mod 256)).ToArray
            Assert.Equal(data, frmMain.FromBase32String(frmMain.ToBase32String(data, True)))
            Assert.Equal(data, frmMain.FromBase32String(frmMain.ToBase32String(data, False)))
        Next
    End Sub
End Class
