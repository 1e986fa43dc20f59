Imports Microsoft.Win32
Imports System.Security.Cryptography

''' <summary>
''' Registration form that reads and writes the licence data held by frmMain, builds encrypted
''' request payloads from the user's details, sends them by SMTP on bgwSendMail and checks the
''' 25-character key that answers a request. It is hidden rather than closed, so one instance keeps
''' its state between uses.
''' </summary>
Public Class frmUserRegistration
    'Constants
    Public Const LICENCE_CIV_M As Integer = 0
    Public Const LICENCE_CIV_F As Integer = 1
    Public Const LICENCE_CIV_D As Integer = 2

    ''' <summary>
    ''' Bundle of everything SendEmail needs. It is filled on the UI thread and handed to
    ''' bgwSendMail as its argument, so the worker reads no controls.
    ''' </summary>
    Private Class mailContainer
        Public mailRecipients As New List(Of String)
        Public mailfromEmailAddress As String
        Public mailSubject As String
        Public mailBody As String
        Public mailUserName As String
        Public mailPassword As String
        ''' <summary>
        ''' SendEmail passes this to SmtpClient.Port; both callers set 587 and SendEmail always
        ''' enables SSL.
        ''' </summary>
        Public mailPort As Integer
        Public mailServer As String
        ''' <summary>
        ''' Holds file paths rather than contents; each file is opened from disk when SendEmail adds
        ''' it to the message.
        ''' </summary>
        Public mailAttachments As New List(Of String)
    End Class

    ''' <summary>
    ''' When True, bgwSendMail_RunWorkerCompleted shows no message box. btnRequestByMail_Click
    ''' clears it for the visible request, and keyValidateHandle sets it for the silent key report.
    ''' </summary>
    Private quietMail As Boolean
    'BGW Background process
    Private Const SMTP_ERROR As Integer = 1
    Private Const PORT_ERROR As Integer = 2
    Private Const MAIL_SENT As Integer = 0
    ''' <summary>
    ''' Written by bgwSendMail_DoWork on the worker thread and read by
    ''' bgwSendMail_RunWorkerCompleted on the UI thread after the worker has finished.
    ''' </summary>
    Private mailStatus As Integer
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

    ''' <summary>
    ''' Set by the name and surname TextChanged handlers. btnRequestByMail_Click uses it to pick the
    ''' stronger warning that resending will invalidate an existing licence.
    ''' </summary>
    Private fieldsAreModified As Boolean = False

    'webkey received by WebRegister()
    Public webKey As String = ""
    'If user has entered webkey manually modeAuto is False
    Public modeAuto As Boolean = False

    ''' <summary>
    ''' Results of frmMain.LicenceStatusCheck_V2015; keyValidateHandle only tells LICENCE_STATUS_OK
    ''' apart from every other value. The literal statuses 1 and 2 tested on licence records
    ''' elsewhere have the same values as WAIT and OK.
    ''' </summary>
    Public Const LICENCE_STATUS_INITIAL As Integer = 0
    Public Const LICENCE_STATUS_WAIT As Integer = 1
    Public Const LICENCE_STATUS_OK As Integer = 2
    Public Const LICENCE_STATUS_ERROR As Integer = 3

    ''' <summary>
    ''' Refreshes the whole form from a licence record while frmMain's timer is stopped. Nothing
    ''' means no licence: the fields are blanked and the method returns early. Otherwise the fields
    ''' are filled and the status label chosen. When the application is locked or the request is
    ''' still waiting, a key is fetched from the web and validated at once. keyValidateHandle calls
    ''' this method again, so it runs re-entrantly.
    ''' </summary>
    Public Sub Initialize(ByVal licenceLink As Object)
        Dim lic2015 As frmMain.LicenceInfo_V2015 = Nothing
        Dim askForFreshEnd As Boolean = False

        ' The timer is re-enabled on both exits of this method, not when the form later closes.
        frmMain.tmrMain.Enabled = False 'freeze

        btnLicenceInput.Visible = False
        btnRequestByMail.Visible = False
        lblMailMismatch.Visible = False
        lblMailValidStatus.Visible = False
        ' Implicit conversion from Object, so an argument of any other type than the licence
        ' record makes this assignment throw.
        lic2015 = licenceLink

        If IsNothing(lic2015) Then
            'Initialize the window
            cmbCivility.SelectedIndex = LICENCE_CIV_M
            lblLicenceStatus.ForeColor = Color.Red
            lblLicenceStatus.Text = "Champollion 2.0 n'est pas enregistré."
            txtComments.Clear()
            txtName.Clear()
            txtSurname.Clear()
            txtMailAddress.Clear()
            txtMailAddressControl.Clear()
            lblMailMismatch.Visible = False
            lblMailValidStatus.Text = "L'adresse n'est pas valide"
            lblMailValidStatus.ForeColor = Color.Red
            lblMailValidStatus.Visible = True
            frmMain.tmrMain.Enabled = True 'unfreeze
            Exit Sub
        End If

        txtName.Text = lic2015.name
        txtSurname.Text = lic2015.surname
        txtMailAddress.Text = lic2015.mail
        txtComments.Clear()
        ' A civility value outside the three codes leaves the combo box showing whatever was
        ' selected on the previous use.
        Select Case lic2015.civility
            Case LICENCE_CIV_M
                cmbCivility.SelectedIndex = LICENCE_CIV_M
            Case LICENCE_CIV_F
                cmbCivility.SelectedIndex = LICENCE_CIV_F
            Case LICENCE_CIV_D
                cmbCivility.SelectedIndex = LICENCE_CIV_D
        End Select

        'evaluates licence status, ask for retry if neccessary
        If frmMain.appIsLocked Then
            'Never asked, never registered
            lblLicenceStatus.ForeColor = Color.Red
            ' Even while locked, status 1 marks a request that was sent but whose trial has run
            ' out; any other status is shown as unregistered.
            If lic2015.status = 1 Then
                lblLicenceStatus.Text = "Demande en cours - Période d'essai écoulée."
            Else
                lblLicenceStatus.Text = "Champollion 2.0 n'est pas enregistré."
            End If
            askForFreshEnd = True
        Else
            Select Case lic2015.status
                Case 1
                    'Waiting
                    If frmMain.mainLicence_V2015.remainingDays > 0 Then
                        ' remainingDays is read from frmMain's current licence, not from lic2015;
                        ' a waiting request with days left is shown in orange, one with none left
                        ' in red.
                        lblLicenceStatus.ForeColor = Color.Orange
                        lblLicenceStatus.Text = "Champollion 2.0 est en cours d'enregistrement."
                    Else
                        lblLicenceStatus.ForeColor = Color.Red
                        lblLicenceStatus.Text = "Demande en cours - Période d'essai écoulée."
                    End If
                    btnLicenceInput.Visible = True
                    askForFreshEnd = True
                Case 2
                    'Registered
                    lblLicenceStatus.ForeColor = Color.Green
                    lblLicenceStatus.Text = "Champollion 2.0 est enregistré."
            End Select
        End If

        ' The splash screen is shown and DoEvents pumps messages so it paints before
        ' TryWebRegister blocks the UI thread. An empty result skips the automatic validation
        ' below.
        If askForFreshEnd Then 'webRegister makes a delay, it may be inconvenient
            frmSplashInfo.setText("Merci de patienter" & vbCrLf & "pendant que Obvevik 1.2" & vbCrLf & "récupère vos informations de licence.")
            frmSplashInfo.Show()

            Application.DoEvents()
            webKey = frmMain.TryWebRegister
        End If

        pnlKeyInput.Visible = False
        btnKeyValidate.Visible = False
        txtKey1.Clear()
        txtKey2.Clear()
        txtKey3.Clear()
        txtKey4.Clear()
        txtKey5.Clear()

        ' Any status other than 2 keeps the key-entry button available, including records whose
        ' status is neither 1 nor 2.
        If lic2015.status = 2 Then
            btnLicenceInput.Visible = False
        Else
            btnLicenceInput.Visible = True
        End If
        lblMailMismatch.Visible = False
        lblMailValidStatus.Visible = False

        ' Len gives a count that VB treats as True when non-zero, so any non-empty key triggers
        ' validation. A 25-character key goes five per box (characters 1-5, 6-10, 11-15, 16-20,
        ' 21-25). Characters past 25 are dropped, and a shorter key leaves the later boxes short
        ' or empty.
        If Len(webKey) Then
            modeAuto = True
            'reads WebKey
            txtKey1.Text = Mid(webKey, 1, 5)
            txtKey2.Text = Mid(webKey, 6, 5)
            txtKey3.Text = Mid(webKey, 11, 5)
            txtKey4.Text = Mid(webKey, 16, 5)
            txtKey5.Text = Mid(webKey, 21, 5)
            ' Cleared before keyValidateHandle because that method calls Initialize again, and
            ' that nested call tests webKey. A lingering value would validate the same key a
            ' second time.
            webKey = ""

            keyValidateHandle()
            Application.DoEvents()
        End If

        ' Hide runs even when the splash was never shown during this call.
        frmSplashInfo.Hide()
        frmMain.tmrMain.Enabled = True 'unfreeze
    End Sub

    ''' <summary>
    ''' Cancelling only hides the form, keeping every field for the next time it is shown.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        frmMain.tmrMain.Enabled = True 'unfreeze
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A close by the user becomes a hide and is cancelled, so the form object survives; other
    ''' close reasons, such as application shutdown, proceed normally.
    ''' </summary>
    Private Sub frmUserRegistration_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmMain.tmrMain.Enabled = True 'unfreeze
            Me.Hide()

            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the hardware key shown in txtHDDKey. The first disk's identification is cut or padded
    ''' to 10 characters by StringRefill, AES-encrypted and turned into base32 text, then grouped by
    ''' HddKeyFinalFormat. Any failure, including WMI errors, shows a message box and leaves the box
    ''' unchanged.
    ''' </summary>
    Private Sub frmUserRegistration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        System.Console.WriteLine(GetCompIdentification())

        Try
            Dim cryptedHddKeyBuffer As Byte()
            Dim cryptedHddKeyString As String

            ' The Rijndael instance only carries frmMain.hexkey3 and hexkey4 into
            ' frmMain.EncryptStringToBytes; the same pair encrypts the user record in
            ' btnRequestByMail_Click.
            Using aesAlg As Rijndael = Rijndael.Create
                aesAlg.Key = frmMain.hexkey3
                aesAlg.IV = frmMain.hexkey4

                ' StringRefill adds random filler only when the text is shorter than 10
                ' characters, and HddKeyFinalFormat may insert a random slice, so the key shown
                ' need not be the same on every load.
                cryptedHddKeyBuffer = frmMain.EncryptStringToBytes(StringRefill(HddGetSerialNumber(), 10), aesAlg.Key, aesAlg.IV)
                cryptedHddKeyString = frmMain.ToBase32String(cryptedHddKeyBuffer, True)

                txtHDDKey.Text = HddKeyFinalFormat(cryptedHddKeyString)
            End Using
        Catch ex As Exception
            MsgBox("Erreur: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the key panel with empty boxes and prefills them from the clipboard when it holds
    ''' text. The validate button is hidden first; filling the boxes runs KeyLengthCheck, which
    ''' shows it again once they hold 25 characters.
    ''' </summary>
    Private Sub btnLicenceInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLicenceInput.Click
        btnKeyValidate.Visible = False
        pnlKeyInput.Visible = True

        txtKey1.Clear()
        txtKey2.Clear()
        txtKey3.Clear()
        txtKey4.Clear()
        txtKey5.Clear()

        If Clipboard.ContainsText() Then
            Dim cText As String = Clipboard.GetText()
            Dim testChar As Integer
            Dim testValid As Boolean

            ' Spaces are removed before the length test. For example, five groups of five
            ' separated by spaces is 29 characters, which becomes 25 and is split five per box.
            cText = cText.Replace(" ", "")
            If Len(cText) > 25 Then cText = Mid(cText, 1, 25)

            If Len(cText) = 25 Then
                testValid = True
                For testChar = 1 To 25

                    ' InStr is 1-based and returns 0 when the character is absent, so a character
                    ' passes only at positions 1 to 33 of frmMain.cBase32Alphabet. One failing
                    ' character rejects the whole clipboard text and the boxes stay empty.
                    If InStr(frmMain.cBase32Alphabet, Mid(cText, testChar, 1)) = 0 Or InStr(frmMain.cBase32Alphabet, Mid(cText, testChar, 1)) > 33 Then
                        testValid = False
                    End If
                Next

                If testValid Then
                    txtKey1.Text = Mid(cText, 1, 5)
                    txtKey2.Text = Mid(cText, 6, 5)
                    txtKey3.Text = Mid(cText, 11, 5)
                    txtKey4.Text = Mid(cText, 16, 5)
                    txtKey5.Text = Mid(cText, 21, 5)
                    ' Focus moves to the validate button so Enter submits; KeyLengthCheck made it
                    ' visible when the boxes were filled.
                    btnKeyValidate.Select()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keeps the confirmation box, mismatch label, validity label and request button in step with
    ''' the main address. The request button needs both a match with the confirmation and a valid
    ''' format. The validity test runs after the match test, so an invalid address hides the button
    ''' even when both boxes agree. Emptying the address hides every dependent control.
    ''' </summary>
    Private Sub txtMailAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMailAddress.TextChanged
        If Len(txtMailAddress.Text) Then
            txtMailAddressControl.Visible = True
            lblMailControl.Visible = True
            'Mail address are identical
            If txtMailAddress.Text = txtMailAddressControl.Text Then
                btnRequestByMail.Visible = True
                lblMailMismatch.Visible = False
            Else
                btnRequestByMail.Visible = False
                lblMailMismatch.Visible = True
            End If

            If IsEmailIdValid(txtMailAddress.Text) Then
                lblMailValidStatus.Text = "L'adresse est valide"
                lblMailValidStatus.ForeColor = Color.Green
                lblMailValidStatus.Visible = True
            Else
                lblMailValidStatus.Text = "L'adresse n'est pas valide"
                lblMailValidStatus.ForeColor = Color.Red
                lblMailValidStatus.Visible = True

                btnRequestByMail.Visible = False
            End If
        Else
            lblMailValidStatus.Visible = False
            txtMailAddressControl.Visible = False
            lblMailControl.Visible = False
            btnRequestByMail.Visible = False
            lblMailMismatch.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Only compares the two boxes. Format validity is left to txtMailAddress_TextChanged, and
    ''' AllFieldsGranted_V2015 checks it again before any request is sent.
    ''' </summary>
    Private Sub txtMailAddressControl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMailAddressControl.TextChanged
        If txtMailAddress.Text = txtMailAddressControl.Text Then
            btnRequestByMail.Visible = True
            lblMailMismatch.Visible = False
        Else
            btnRequestByMail.Visible = False
            lblMailMismatch.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Builds and sends a licence request, in this order. Prior registry and file values are
    ''' captured first, and the user confirms if a licence already exists. The fields are then
    ''' validated, and the encrypted user record is written to the registry and read back into
    ''' frmMain. Only then is the mail prepared and handed to bgwSendMail. The mail body carries the
    ''' readable details; the attached licence.txt adds hardware identification and the captured
    ''' prior values, all encrypted.
    ''' </summary>
    Private Sub btnRequestByMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRequestByMail.Click
        Dim sMail As mailContainer
        Dim userInfoCrypted As String
        Dim userinfo As String
        Dim mRegHive As String
        Dim plainUserInfo As String
        Dim userstatus As String
        Dim timeStamp As Date

        Dim userInfoBuffer As Byte()
        Dim commentsLine As String

        ' Comments are flattened into key=value lines here so they can be inserted into both the
        ' mail body and the attachment text.
        commentsLine = CommentsEncapsulate(txtComments)

        mRegHive = "HKEY_CURRENT_USER\Software\Champollion"

        'Get AssociatedStaus
        Dim familyStatus As List(Of String)
        familyStatus = New List(Of String)
        ' Registry.GetValue returns the "*" default when the value is missing and Nothing when the
        ' key itself is missing; Nothing entries are later written as <void>.
        familyStatus.Add(Registry.GetValue(frmMain.hiddenkey1, "user", "*")) 'profile 01
        familyStatus.Add(Registry.GetValue(frmMain.hiddenkey2, "user", "*")) 'profile 02
        familyStatus.Add(Registry.GetValue(frmMain.hiddenkey3, "user0", "*")) 'profile 03
        familyStatus.Add(Registry.GetValue(frmMain.hiddenkey4, "apiKey", "*")) 'profile 04
        ' Each file present in frmMain.GetDataPath is read whole, and a missing one adds <void>,
        ' so the list ends with six entries: four registry values, then HDKA and HDKB.
        If IO.File.Exists(frmMain.GetDataPath() & "\HDKA") Then
            familyStatus.Add(IO.File.ReadAllText(frmMain.GetDataPath() & "\HDKA"))
        Else
            familyStatus.Add("<void>")
        End If
        If IO.File.Exists(frmMain.GetDataPath() & "\HDKB") Then
            familyStatus.Add(IO.File.ReadAllText(frmMain.GetDataPath() & "\HDKB"))
        Else
            familyStatus.Add("<void>")
        End If

        'Request a submit despite Licence is set
        userstatus = ""
        ' An existing waiting or granted licence keeps its original timestamp, so a resent request
        ' carries the same time as the first; otherwise a new one is made below.
        If Not IsNothing(frmMain.mainLicence_V2015) Then

            'Retrieve associated timeStamp when licence was granted or renewed
            If frmMain.mainLicence_V2015.status = 2 Or frmMain.mainLicence_V2015.status = 1 Then
                userstatus = frmMain.mainLicence_V2015.timestamp
            End If

            ' Edited name fields on a waiting or granted licence bring up the stronger warning.
            ' Answering No returns before anything is written.
            If fieldsAreModified And (frmMain.mainLicence_V2015.Status = 2 Or frmMain.mainLicence_V2015.status = 1) Then
                If MsgBox("Attention!" & vbCrLf & _
                          "Si vous renouvelez votre demande de licence," & vbCrLf & _
                          "cette licence ne sera plus valide." & vbCrLf & _
                          "Il faudra attendre la réception d'une nouvelle licence" & vbCrLf & _
                          "pour pouvoir utiliser Champollion." & vbCrLf & _
                          "Etes-vous sûr de vouloir continuer ?", _
                          MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Attention, vous vous apprétez à invalider votre licence!") = MsgBoxResult.No Then Exit Sub
            Else
                If frmMain.mainLicence_V2015.Status = 2 Or frmMain.mainLicence_V2015.status = 1 Then
                    If MsgBox("La licence de Champollion est déjà valide." & vbCrLf & _
                                "Etes-vous sûr de vouloir renvoyer une demande pour cette licence ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Licence valide.") = MsgBoxResult.No Then Exit Sub
                End If
            End If
        End If

        'Submit request
        If AllFieldsGranted_V2015() Then
            'Ask for reset loading
            Dim askForRetry As Boolean = False

            ' askForRetry records, before the licence is rewritten, that a waiting request had
            ' already run out of trial days, so the application stays locked afterwards.
            If Not IsNothing(frmMain.mainLicence_V2015) Then
                If frmMain.mainLicence_V2015.status = 1 And frmMain.mainLicence_V2015.remainingDays < 1 Then askForRetry = True
            End If

            btnLicenceInput.Visible = True

            ' userinfo layout: surname in 100 characters, one civility letter, address in 100, the
            ' timestamp, the letter W, name in 100, then frmMain.lastVersion. A field of 100
            ' characters or more becomes 101 characters after StringRefill appends its backspace,
            ' which shifts the later positions by one.
            userinfo = StringRefill(txtSurname.Text, 100)
            Select Case cmbCivility.SelectedIndex
                Case 0
                    userinfo = userinfo & "M"
                Case 1
                    userinfo = userinfo & "F"
                Case 2
                    userinfo = userinfo & "D"
            End Select

            userinfo = userinfo & StringRefill(txtMailAddress.Text, 100)

            If userstatus = "" Then
                timeStamp = Date.Now
                ' Format yields year, month, day, hour, minute and second, then milliseconds
                ' padded to four digits: 18 digits in all. IsValidSerializedDate and TryReadStamp
                ' only use the first 14.
                userstatus = Format(timeStamp.Year, "0000") & Format(timeStamp.Month, "00") & Format(timeStamp.Day, "00") & Format(timeStamp.Hour, "00") & Format(timeStamp.Minute, "00") & Format(timeStamp.Second, "00") & Format(timeStamp.Millisecond, "0000")
            End If

            userinfo = userinfo & userstatus
            userinfo = userinfo & "W"

            userinfo = userinfo & StringRefill(txtName.Text, 100)
            userinfo = userinfo & frmMain.lastVersion

            'Chiffrement des données
            Using aesAlg As Rijndael = Rijndael.Create
                ' Same key and IV pair as the hardware key in frmUserRegistration_Load, so both
                ' payloads are encrypted alike.
                aesAlg.Key = frmMain.hexkey3
                aesAlg.IV = frmMain.hexkey4

                Dim cryptedKeyBuffer As Byte() = frmMain.EncryptStringToBytes(userinfo, aesAlg.Key, aesAlg.IV)
                userInfoCrypted = frmMain.ToBase32String(cryptedKeyBuffer, True)
            End Using

            ' The encrypted record in user1 is what keyValidateHandle later reads as storedStatus
            ' and tests together with the entered key.
            Registry.SetValue(mRegHive, "user1", userInfoCrypted)
            Dim timeStampBack As Date
            ' GetOldestTimeStamp returns the earliest readable stamp from three registry
            ' locations, or the current time, so writing it back does not move the earliest
            ' recorded time forward.
            timeStampBack = GetOldestTimeStamp()
            Call frmMain.timeStampWrite_V2015(timeStampBack)

            ' The record just written is read back so frmMain and this form show the new waiting
            ' state. Initialize then runs with it and may start a web fetch.
            frmMain.mainLicence_V2015 = frmMain.LicenceRead_V2015(userInfoCrypted)
            frmMain.LicenceCheck_V2015()

            Initialize(frmMain.mainLicence_V2015)
            frmMain.appisLocked = False
            ' The lock is set after Initialize and the unlock, so it overrides them when the trial
            ' had already run out before the request or has none left now.
            If Not askForRetry Then If frmMain.mainLicence_V2015.remainingDays < 1 Then askForRetry = True
            If askForRetry Then frmMain.appisLocked = True

            ' Cleared so the completion handler shows the success message or the manual fallback
            ' to the user.
            quietMail = False
            sMail = New mailContainer
            sMail.mailUserName = frmMain.licenceServerAddress
            sMail.mailPassword = frmMain.licenceServerPassword
            ' The licence server account is the SMTP login, the sender and the only recipient.
            sMail.mailPort = 587
            sMail.mailServer = frmMain.licenceServerSMTP
            'ajouter l'adresse de l'auteur comme destinatire implicite
            sMail.mailRecipients.Add(frmMain.licenceServerAddress)
            sMail.mailfromEmailAddress = sMail.mailRecipients(0)
            ' The subject starts with REQUEST; keyValidateHandle uses ANSWER in the same pattern,
            ' so the two kinds of message can be told apart.
            sMail.mailSubject = "REQUEST " & txtMailAddress.Text & " Champollion " & frmMain.lastVersion

            lblMailValidStatus.Visible = False
            ' Refresh and DoEvents paint pnlSending before the encryption and file writing that
            ' follow on the UI thread.
            pnlSending.Location = New Point(4, 251)
            pnlSending.Visible = True
            Refresh()
            Application.DoEvents()

            plainUserInfo = "productName=Obvevik 1.2" & vbCrLf

            plainUserInfo = plainUserInfo & "cryptedUserInfo=" & userInfoCrypted & vbCrLf
            plainUserInfo = plainUserInfo & "timeStamp=" & userStatus & vbCrLf
            plainUserInfo = plainUserInfo & "KEY=" & txtHDDKey.Text & vbCrLf

            plainUserInfo = plainUserInfo + "Civ=" + cmbCivility.SelectedItem + Chr(13) + Chr(10)
            plainUserInfo = plainUserInfo & "Name=" & txtName.Text & vbCrLf
            plainUserInfo = plainUserInfo & "Surname=" & txtSurname.Text & vbCrLf
            plainUserInfo = plainUserInfo & commentsLine & vbCrLf
            plainUserInfo = plainUserInfo & "Mail=" & txtMailAddress.Text & vbCrLf

            ' The mail body is assigned here, so it holds only these lines. The hardware
            ' identification and prior values appended next go only into the encrypted attachment.
            sMail.mailBody = plainUserInfo

            'Append more Info
            plainUserInfo = plainUserInfo & GetCompIdentification()
            plainUserInfo = plainUserInfo & "Previous Status:START" & vbCrLf
            ' Nothing entries, from registry keys that do not exist, become <void>, matching the
            ' placeholder used for missing files.
            For Each rStatus As String In familyStatus
                If Not IsNothing(rStatus) Then
                    plainUserInfo = plainUserInfo & rStatus & vbCrLf
                Else
                    plainUserInfo = plainUserInfo & "<void>" & vbCrLf
                End If
            Next
            plainUserInfo = plainUserInfo & "Previous Status:END" & vbCrLf

            Using aesAlg As Rijndael = Rijndael.Create
                aesAlg.Key = frmMain.hexkey3
                aesAlg.IV = frmMain.hexkey4

                ' The full text is cut or padded to 4096 characters before encryption; longer text
                ' is truncated to 4096 plus the trailing backspace.
                userInfoBuffer = frmMain.EncryptStringToBytes(StringRefill(plainUserInfo, 4096), aesAlg.Key, aesAlg.IV)
                plainUserInfo = frmMain.ToBase32String(userInfoBuffer, True)
            End Using
            ' The instruction header stays readable and comes before the base32 text, so the user
            ' can forward the file by hand if sending fails.
            plainUserInfo = "Pour recevoir votre licence, envoyez le contenu de ce fichier à l'adresse suivante:" & vbCrLf & _
                "licence@registration.example" & vbCrLf & _
                "----------------------------------" & vbCrLf & _
                plainUserInfo
            'Write "licence.txt" in current dir
            FileOpen(1, My.Application.Info.DirectoryPath & "\licence.txt", OpenMode.Output)
            Print(1, plainUserInfo)
            FileClose(1)

            ' licence.txt in the application directory is both the attachment and, on failure, the
            ' text copied to the clipboard and opened by ShowMailContent. Output mode overwrites
            ' it on each request.
            sMail.mailAttachments.Add(My.Application.Info.DirectoryPath & "\licence.txt")

            ' RunWorkerAsync returns at once. The result arrives later in
            ' bgwSendMail_RunWorkerCompleted, while the lines below refresh the form from the
            ' stored record.
            bgwSendMail.RunWorkerAsync(sMail)
            ' The stored record is read and Initialize runs a second time while the mail is still
            ' being sent; that call may again fetch a web key.
            frmMain.mainLicence_V2015 = frmMain.LicenceRead_V2015(userInfoCrypted)
            Initialize(frmMain.mainLicence_V2015)

        End If

    End Sub
    'Parse Comment textbox, delete return lines to allow build to file
    Private Function CommentsEncapsulate(ByRef thisEditor As TextBox) As String
        ' Turns each line into userComments_N=text followed by CRLF, so multi-line comments fit
        ' the key=value format. For example, lines "Bonjour" and "Merci" give
        ' userComments_0=Bonjour and userComments_1=Merci. An empty box has no lines, UBound is
        ' -1, and the result is "".
        Dim sbi As Integer
        Dim sbuf As String

        sbuf = ""
        For sbi = 0 To UBound(thisEditor.Lines)
            sbuf = sbuf & "userComments_" & Format(sbi, "0") & "=" & thisEditor.Lines(sbi) & vbCrLf
        Next
        Return sbuf
    End Function

    'Send Email and return error codes if some
    Private Function SendEmail(ByVal thisMail As mailContainer) As Integer
        ' Sends one message synchronously and turns known failures into codes. SmtpException maps
        ' to SMTP_ERROR; ArgumentOutOfRangeException and InvalidOperationException, raised for bad
        ' port or host settings, map to PORT_ERROR. Other exception types are not caught here.
        ' Attachments are loaded from their paths before any connection is made.
        Dim message As New System.Net.Mail.MailMessage

        Try
            Dim smtpClient As New System.Net.Mail.SmtpClient
            Dim sAttachment As String

            For Each sAttachment In thisMail.mailAttachments
                message.Attachments.Add(New System.Net.Mail.Attachment(sAttachment))
            Next

            message.From = New System.Net.Mail.MailAddress(thisMail.mailfromEmailAddress)

            For Each recipient As String In thisMail.mailRecipients
                message.To.Add(recipient)
            Next

            message.Subject = thisMail.mailSubject
            message.Body = thisMail.mailBody

            smtpClient.Host = thisMail.mailServer
            smtpClient.Port = thisMail.mailPort
            ' The licence server account is used for authentication, and EnableSsl makes the
            ' client upgrade the connection before sending.
            smtpClient.Credentials = New System.Net.NetworkCredential(thisMail.mailUserName, thisMail.mailPassword)
            smtpClient.EnableSsl = True

            Application.DoEvents()
            smtpClient.Send(message)
            Application.DoEvents()
            message.Dispose()
        Catch ex As System.Net.Mail.SmtpException
            message.Dispose()
            Return SMTP_ERROR
        Catch ex As System.ArgumentOutOfRangeException
            message.Dispose()
            Return PORT_ERROR
        Catch ex As System.InvalidOperationException
            message.Dispose()
            Return PORT_ERROR
        End Try

        Return MAIL_SENT
    End Function
    'Tests if email address is in a valid format
    Private Function IsEmailIdValid(ByVal email As String) As Boolean
        ' Validity is whatever System.Net.Mail.MailAddress accepts. Its constructor throws for
        ' empty or malformed text, such as "abc" with no @, and any exception here gives False.
        Try
            Dim address = New System.Net.Mail.MailAddress(email)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects a text block of key=value lines describing the machine: the OS version, WMI values
    ''' for hardware components, then host name and addresses from DNS. Each source has its own Try,
    ''' so a failing query adds a "failure &lt;message&gt;" line and the rest still run. Classes
    ''' with no instances, such as Win32_Battery on a machine without a battery, add no lines.
    ''' </summary>
    Private Function GetCompIdentification() As String
        'WMI query
        Dim searcher As Management.ManagementObjectSearcher = Nothing
        Dim collection As Management.ManagementObjectCollection
        Dim sbuf As String

        sbuf = ""
        Try
            sbuf = sbuf & "OS=" & System.Environment.OSVersion.ToString() & vbCrLf
        Catch ex As Exception
            sbuf = sbuf & "OS=failure <" & ex.Message & ">" & vbCrLf
        End Try

        ' Get Motherboard Serial No.
        Try
            ' Each property selected in the query, Product and SerialNumber, becomes one line per
            ' board.
            searcher = New Management.ManagementObjectSearcher("SELECT Product, SerialNumber FROM Win32_BaseBoard")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                For Each oProperty As Management.PropertyData In mObject.Properties
                    sbuf = sbuf & "BaseBoard." & oProperty.Name & "=" & oProperty.Value
                    sbuf = sbuf & vbCrLf
                Next
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "BaseBoard=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try


        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_NetworkAdapterConfiguration")
            collection = searcher.Get()

            If Not IsNothing(collection) Then
                For Each mObject As Management.ManagementObject In collection
                    If Not IsNothing(mObject) Then
                        ' Adapters without a MAC address give Nothing, Len returns 0 and they are
                        ' skipped; only adapters with an address add a line.
                        If Len(mObject("MacAddress")) Then
                            sbuf = sbuf & "NetworkAdapterConfiguration.MacAddress=" & mObject("MacAddress")
                            sbuf = sbuf & vbCrLf
                        End If
                    End If
                Next
            End If

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "NetworkAdapterConfiguration.MacAddress=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try


        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_Processor")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    ' Each processor adds two lines, its identifier and the system name it
                    ' reports.
                    sbuf = sbuf & "Processor.ProcessorID=" & mObject("ProcessorID")
                    sbuf = sbuf & vbCrLf
                    sbuf = sbuf & "Processor.SystemName=" & mObject("SystemName")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "Processor.ProcessorID=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            'DeviceID
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_Battery")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "Battery.DeviceId=" & mObject("DeviceID")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "Battery.DeviceId=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_Bios")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "Bios.SerialNumber=" & mObject("SerialNumber")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "Bios.SerialNumber=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            'DeviceID
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_IDEController")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "IDEController.DeviceID=" & mObject("DeviceID")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "IDEController.DeviceID=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_PhysicalMemory")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "PhysicalMemory.SerialNumber=" & mObject("SerialNumber")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "PhysicalMemory.SerialNumber=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_SystemEnclosure")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "SystemEnclosure.SerialNumber=" & mObject("SerialNumber")
                    sbuf = sbuf & vbCrLf
                End If
            Next

            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "SystemEnclosure.SerialNumber= <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try


        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_USBController")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "USBController.DeviceID=" & mObject("DeviceID")
                    sbuf = sbuf & vbCrLf
                End If
            Next
            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "USBController.DeviceID=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            searcher = New Management.ManagementObjectSearcher("Select * From Win32_USBHub")
            collection = searcher.Get()

            For Each mObject As Management.ManagementObject In collection
                If Not IsNothing(mObject) Then
                    sbuf = sbuf & "USBHub.DeviceID=" & mObject("DeviceID")
                    sbuf = sbuf & vbCrLf
                End If
            Next
            searcher.Dispose()
        Catch ex As Exception
            sbuf = sbuf & "USBHub.DeviceID=failure <" & ex.Message & ">" & vbCrLf
            searcher.Dispose()
        End Try

        Try
            Dim strHostName As String
            Dim entry As System.Net.IPHostEntry

            'NameHost
            strHostName = System.Net.Dns.GetHostName()
            ' GetHostEntry resolves the host name, and each returned address, IPv4 or IPv6, adds a
            ' line that repeats the host name.
            entry = System.Net.Dns.GetHostEntry(strHostName)

            For Each local_ip As System.Net.IPAddress In entry.AddressList
                sbuf = sbuf & "LocalNewortk.Name=" & strHostName & " IP Address: " & local_ip.ToString() & vbCrLf
            Next
        Catch ex As Exception
            sbuf = sbuf & "LocalNewortk.Name=failuere <" & ex.Message & ">" & vbCrLf
        End Try

        Return sbuf
    End Function


    ''' <summary>
    ''' Runs on a worker thread, so it touches no controls; its only output is mailStatus.
    ''' </summary>
    Private Sub bgwSendMail_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwSendMail.DoWork
        Dim sMail As mailContainer = e.Argument
        mailStatus = SendEmail(sMail)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread when the worker ends. pnlSending is hidden in every case, and with
    ''' quietMail set nothing more happens. On success the form hides. On failure the request file
    ''' is copied to the clipboard and opened so the user can send it by hand.
    ''' </summary>
    Private Sub bgwSendMail_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSendMail.RunWorkerCompleted
        pnlSending.Visible = False
        System.Console.WriteLine("MAILSTATUS={0}", mailStatus)
        If Not quietMail Then
            If mailStatus = MAIL_SENT Then
                MsgBox("Votre demande de licence a été prise en compte." & vbCrLf & _
                   "Vous recevrez votre licence définitive sous 3 jours ouvrés maximum." & vbCrLf & _
                   "Vous pouvez commencer à utiliser Champollion 2.0 pendant ce temps.", MsgBoxStyle.Information)
                Me.Hide()
            Else
                ' Reads the file written by btnRequestByMail_Click. A failed silent report from
                ' keyValidateHandle never reaches this branch, because quietMail is True then.
                Clipboard.SetText(IO.File.ReadAllText(My.Application.Info.DirectoryPath & "\licence.txt", System.Text.Encoding.Default))
                MsgBox("Votre demande de licence n'a pas pu être prise en compte." & vbCrLf & _
                        "Vérifiez que vous êtes bien connecté à internet puis essayez de nouveau." & vbCrLf & vbCrLf & _
                        "Vous pouvez également envoyer par courriel le contenu qui va s'afficher, à l'adresse:" & vbCrLf & _
                        " licence@registration.example" & vbCrLf & _
                        "Vous pouvez également coller (CTRL+V) directement dans votre courriel, les données à transmettre ont été mises en mémoire.", MsgBoxStyle.Critical)
                ShowMailContent(My.Application.Info.DirectoryPath & "\licence.txt")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Counts the characters left up to MaxLength. With MaxLength 500 and 498 typed, b is 2 and the
    ''' label reads "2 signes restants."; 0 and 1 get their own wording.
    ''' </summary>
    Private Sub txtComments_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComments.TextChanged
        Dim b As Integer

        b = txtComments.MaxLength - Len(txtComments.Text)
        Select Case b
            Case 0
                lblRemainingCharacters.Text = "Aucun signe restant."
            Case 1
                lblRemainingCharacters.Text = "Un signe restant."
            Case Else
                lblRemainingCharacters.Text = Format(b, "0") & " signes restants."
        End Select
    End Sub
    ''' <summary>
    ''' Checks fields in a fixed order and stops at the first problem, showing its message and
    ''' returning False. The order is: name and surname of at least two characters each, a civility
    ''' chosen, a valid address, then an identical confirmation. The function name starts as True,
    ''' so passing every check returns True.
    ''' </summary>
    Private Function AllFieldsGranted_V2015() As Boolean
        AllFieldsGranted_V2015 = True
        'Name and Surname at least have 2 characters wide
        If Len(txtName.Text) < 2 Or Len(txtSurname.Text) < 2 Then
            MsgBox("Vous devez donner un nom et un prénom.", MsgBoxStyle.Information)
            AllFieldsGranted_V2015 = False
            Exit Function
        End If
        'Civility is selected
        If cmbCivility.SelectedIndex < 0 Then
            MsgBox("Vous devez choisir une civilité.", MsgBoxStyle.Information)
            AllFieldsGranted_V2015 = False
            Exit Function
        End If

        'Mail address is valid
        If Not IsEmailIdValid(txtMailAddress.Text) Then
            MsgBox("Vous devez indiquer une adresse Mail valide.", MsgBoxStyle.Information)
            AllFieldsGranted_V2015 = False
            Exit Function
        End If

        If txtMailAddress.Text <> txtMailAddressControl.Text Then
            MsgBox("Les deux adresse Mail ne sont pas identiques.", MsgBoxStyle.Information)
            AllFieldsGranted_V2015 = False
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Also raised when Initialize changes the box from a licence record, so the flag can be True
    ''' without user edits. Nothing in this form sets it back to False.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        fieldsAreModified = True
    End Sub

    Private Sub txtSurname_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSurname.TextChanged
        fieldsAreModified = True
    End Sub

    ''' <summary>
    ''' Moving focus after five characters lets typing flow from box to box; txtKey5 has no next
    ''' box. KeyLengthCheck runs on every change.
    ''' </summary>
    Private Sub txtKey1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey1.TextChanged
        If Len(txtKey1.Text) = 5 Then txtKey2.Focus()
        KeyLengthCheck()
    End Sub

    Private Sub txtKey2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey2.TextChanged
        If Len(txtKey2.Text) = 5 Then txtKey3.Focus()
        KeyLengthCheck()
    End Sub

    Private Sub txtKey3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey3.TextChanged
        If Len(txtKey3.Text) = 5 Then txtKey4.Focus()
        KeyLengthCheck()
    End Sub

    Private Sub txtKey4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey4.TextChanged
        If Len(txtKey4.Text) = 5 Then txtKey5.Focus()
        KeyLengthCheck()
    End Sub

    ''' <summary>
    ''' The validate button appears only when the five boxes hold exactly 25 characters between
    ''' them; how they are spread across the boxes is not checked here.
    ''' </summary>
    Private Sub KeyLengthCheck()
        Dim lenKey As Integer
        lenKey = Len(txtKey1.Text) + Len(txtKey2.Text) + Len(txtKey3.Text) + Len(txtKey4.Text) + Len(txtKey5.Text)
        If lenKey = 25 Then
            btnKeyValidate.Visible = True
        Else
            btnKeyValidate.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Records and reports a key validation. The key from the five boxes is stored in registry
    ''' value user2 before any check, then tested by frmMain.LicenceStatusCheck_V2015 against the
    ''' encrypted record in user1. Either outcome is mailed silently as an ANSWER message, and the
    ''' method waits for that mail before going on. On success the timestamp is written, the licence
    ''' reloaded and the application unlocked.
    ''' </summary>
    Public Sub keyValidateHandle()
        Dim userKey As String
        Dim storedStatus As String
        Dim mRegHive As String
        Dim sMail As mailContainer
        Dim plainUserInfo As String
        Dim secureCheck As Boolean = False

        Dim commentsLine As String

        mRegHive = "HKEY_CURRENT_USER\Software\Champollion"

        commentsLine = CommentsEncapsulate(txtComments)
        userKey = txtKey1.Text + txtKey2.Text + txtKey3.Text + txtKey4.Text + txtKey5.Text

        ' A missing value gives "*", which is passed on as the stored record.
        storedStatus = Registry.GetValue(mRegHive, "user1", "*")
        Registry.SetValue(mRegHive, "user2", userKey)

        ' Set before RunWorkerAsync so the completion handler shows no mail result box; this
        ' method reports the outcome itself.
        quietMail = True

        sMail = New mailContainer
        sMail.mailUserName = frmMain.licenceServerAddress
        sMail.mailPassword = frmMain.licenceServerPassword
        sMail.mailPort = 587
        sMail.mailServer = frmMain.licenceServerSMTP
        'ajouter l'adresse de l'auteur comme destinatire implicite
        sMail.mailRecipients.Add(frmMain.licenceServerAddress)
        sMail.mailfromEmailAddress = sMail.mailRecipients(0)
        sMail.mailSubject = "ANSWER " & txtMailAddress.Text & " Champollion " & frmMain.lastVersion

        lblMailValidStatus.Visible = False
        pnlSending.Location = New Point(4, 251)
        pnlSending.Visible = True
        Refresh()
        Application.DoEvents()

        ' Here productName carries the mail subject rather than a product name.
        plainUserInfo = "productName=" & sMail.mailSubject & vbCrLf

        plainUserInfo = plainUserInfo & "cryptedUserInfo=" & storedStatus & vbCrLf
        plainUserInfo = plainUserInfo & "KEY=" & userKey & vbCrLf
        plainUserInfo = plainUserInfo + "Civ=" + cmbCivility.SelectedItem + Chr(13) + Chr(10)
        plainUserInfo = plainUserInfo & "Name=" & txtName.Text & vbCrLf
        plainUserInfo = plainUserInfo & "Surname=" & txtSurname.Text & vbCrLf

        'Appending comments
        plainUserInfo = plainUserInfo & commentsLine

        plainUserInfo = plainUserInfo & "Mail=" & txtMailAddress.Text & vbCrLf

        Try
            plainUserInfo = plainUserInfo & "OS=" & System.Environment.OSVersion.ToString() & vbCrLf
        Catch ex As Exception
            plainUserInfo = plainUserInfo & "OS=failure <" & ex.Message & ">" & vbCrLf
        End Try

        ' Only LICENCE_STATUS_OK counts as success; every other result, including WAIT, takes the
        ' error branch.
        If frmMain.LicenceStatusCheck_V2015(storedStatus, userKey) = LICENCE_STATUS_OK Then
            plainUserInfo = plainUserInfo & "Status=SUCCESS" & vbCrLf

            If modeAuto Then
                plainUserInfo = plainUserInfo & "Mode=AUTO" & vbCrLf
            Else
                plainUserInfo = plainUserInfo & "Mode=MANUAL" & vbCrLf
            End If

            ' timeStampWrite_V2015 is given Nothing here, while btnRequestByMail_Click passes the
            ' oldest stored stamp.
            Call frmMain.timeStampWrite_V2015(Nothing)
            sMail.mailBody = plainUserInfo

            bgwSendMail.RunWorkerAsync(sMail)

            frmMain.mainLicence_V2015 = frmMain.LicenceCheck_V2015()
            ' IsBusy turns False only when the completion callback posted to the UI thread has
            ' run, so the loop must pump messages with DoEvents. Waiting also leaves the worker
            ' idle for a later RunWorkerAsync, such as one from the Initialize that follows.
            While bgwSendMail.IsBusy
                Application.DoEvents()
            End While
            MsgBox("La licence de Champollion 2.0 est correctement enregistrée.", MsgBoxStyle.Information, "Licence de Champollion 2.0")
            frmMain.appisLocked = False
        Else
            plainUserInfo = plainUserInfo & "Status=ERROR" & vbCrLf
            If modeAuto Then
                plainUserInfo = plainUserInfo & "Mode=AUTO" & vbCrLf
            Else
                plainUserInfo = plainUserInfo & "Mode=MANUAL" & vbCrLf
            End If

            sMail.mailBody = plainUserInfo

            bgwSendMail.RunWorkerAsync(sMail)
            frmMain.mainLicence_V2015 = frmMain.LicenceCheck_V2015()
            While bgwSendMail.IsBusy
                Application.DoEvents()
            End While

            'Hide popup is modeauto
            If Not modeAuto Then
                MsgBox("Numéro de licence invalide.", MsgBoxStyle.Critical, "Licence de Champollion 2.0")
            End If
            secureCheck = True 'IF LicenceStatusCheck=AUTO + ERROR, do not retry, or inappropriated GUI will be displayed
        End If

        ' After an automatic failure the form is not refreshed here; the Initialize call that
        ' started the attempt goes on with its remaining steps.
        If modeAuto And secureCheck Then
            modeAuto = False
            Exit Sub
        End If

        ' Reloads the form from the licence just checked. This nested Initialize may itself fetch
        ' and validate a web key.
        Initialize(frmMain.mainLicence_V2015)
        modeAuto = False
    End Sub

    Private Sub btnKeyValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyValidate.Click
        keyValidateHandle()
    End Sub

    Private Sub txtKey5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey5.TextChanged
        KeyLengthCheck()
    End Sub
    ''' <summary>
    ''' Makes a string of exactly length characters when it is shorter: the text, a backspace
    ''' Chr(8), then random characters from code 65 upward until the length is reached. Text of
    ''' length characters or more is cut to length and still gets the backspace, giving length + 1.
    ''' Example: "ABCDEF" with 10 gives ABCDEF, a backspace and three random characters. Randomize
    ''' reseeds from the timer on each call.
    ''' </summary>
    Public Function StringRefill(ByVal sIn As String, ByVal length As Integer) As String
        Dim j As Integer

        If Len(sIn) > length Then
            sIn = Mid(sIn, 1, length)
        End If

        Randomize()
        'Adding a backspace at end
        sIn = sIn & Chr(&H8)
        j = 1
        While Len(sIn) < length
            sIn = sIn & Chr(65 + Rnd() * 32)
            j = j + 1
        End While

        Return sIn
    End Function

    ''' <summary>
    ''' Plain holder for one disk's model, interface type and serial number while HddGetSerialNumber
    ''' pairs two WMI queries.
    ''' </summary>
    Public Class HardDrive
        Private pModel As String = Nothing
        Private pType As String = Nothing
        Private pSerialNo As String = Nothing
        Private pDeviceId As String = Nothing

        Public Property model() As String
            Get
                Return pModel
            End Get
            Set(ByVal value As String)
                pModel = value
            End Set
        End Property

        Public Property type() As String
            Get
                Return pType
            End Get
            Set(ByVal value As String)
                pType = value
            End Set
        End Property

        Public Property serialNo() As String
            Get
                Return pSerialNo
            End Get
            Set(ByVal value As String)
                pSerialNo = value
            End Set
        End Property

        Public Property deviceId() As String
            Get
                Return pDeviceId
            End Get
            Set(ByVal value As String)
                pDeviceId = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Returns the first physical disk's serial number, model and interface type joined together.
    ''' For example, serial S123, model ModelX and type SCSI give S123ModelXSCSI. Drives and
    ''' physical media come from two separate WMI queries paired by position, so entry 0 of each is
    ''' taken as the same disk.
    ''' </summary>
    Public Function HddGetSerialNumber() As String
        Dim list As ArrayList = New ArrayList()
        Dim searcher As Management.ManagementObjectSearcher
        Dim count As Integer

        searcher = New Management.ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
        ' The function name doubles as the result variable. It keeps <NONE> when there are no
        ' media or the first has no serial number.
        HddGetSerialNumber = "<NONE>"

        For Each o As Management.ManagementObject In searcher.Get()
            Dim hdd As HardDrive = New HardDrive
            hdd.model = o("Model").ToString
            hdd.type = o("InterfaceType").ToString()
            list.Add(hdd)
        Next

        searcher = New Management.ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
        count = 0

        For Each o As Management.ManagementObject In searcher.Get()
            ' Media beyond the number of drives found are counted but ignored.
            If count < list.Count Then
                Dim hdd As HardDrive = list.Item(count)
                If o("SerialNumber") Is Nothing Then
                    hdd.serialNo = "None"
                Else
                    ' Trim removes surrounding spaces before the serial is stored and joined.
                    hdd.serialNo = Trim(o("SerialNumber").ToString())
                    If count = 0 Then HddGetSerialNumber = hdd.serialNo & hdd.model & hdd.type
                End If
            End If

            count = count + 1
        Next

        Return HddGetSerialNumber
    End Function

    ''' <summary>
    ''' Prepares the base32 hardware key for display. If frmMain.cBase32Pad occurs, everything after
    ''' its first occurrence is overwritten by an equally long slice of frmMain.keyOne taken from a
    ''' random start. The result is then grouped by four with hyphens: ABCDEFGHIJ becomes
    ''' ABCD-EFGH-IJ, with no trailing hyphen when the length is a multiple of four.
    ''' </summary>
    Public Function HddKeyFinalFormat(ByVal naturalKey As String) As String
        Dim j As Integer
        Dim k As Integer

        k = InStr(naturalKey, frmMain.cBase32Pad)

        If k > 0 Then
            ' j is the number of start positions in keyOne from which a slice of Len(naturalKey) -
            ' k characters still fits; Rnd then picks the start from that count.
            j = Len(frmMain.keyOne) - (Len(naturalKey) - k - 1)
            j = CInt(Rnd() * j) + 1
            ' The Mid statement overwrites characters in place, so the string keeps its length and
            ' the pad character itself stays.
            Mid(naturalKey, k + 1) = Mid(frmMain.keyOne, j, Len(naturalKey) - k)
        End If

        HddKeyFinalFormat = ""
        For j = 1 To Len(naturalKey)
            HddKeyFinalFormat = HddKeyFinalFormat & Mid(naturalKey, j, 1)
            If (j Mod 4 = 0) And j < Len(naturalKey) Then
                HddKeyFinalFormat = HddKeyFinalFormat & "-"
            End If
        Next
        Return HddKeyFinalFormat
    End Function

    ''' <summary>
    ''' Returns the earliest of three stored stamps, starting from the current time. A decoded stamp
    ''' counts only if its year is after 2014 and it is earlier than the best so far. TryReadStamp
    ''' returns the current time on any failure, which is never earlier than baseDate, so unreadable
    ''' values never change the result. Example: if one stamp decodes to three months ago and the
    ''' others fail, that time is returned.
    ''' </summary>
    Public Function GetOldestTimeStamp() As DateTime
        Dim baseDate As Date
        Dim testDate As Date
        Dim statusFound As String

        Const crossPatchDate As Integer = 2014

        baseDate = Date.Now

        ' These are the same three registry values as the first three familyStatus entries in
        ' btnRequestByMail_Click.
        statusFound = Registry.GetValue(frmMain.hiddenkey1, "user", "*")
        testDate = TryReadStamp(statusFound)

        If Not IsNothing(testDate) Then
            If testDate.Year > crossPatchDate Then
                If baseDate.CompareTo(testDate) > 0 Then
                    baseDate = testDate
                End If
            End If
        End If

        statusFound = Registry.GetValue(frmMain.hiddenkey2, "user", "*")
        testDate = TryReadStamp(statusFound)

        If Not IsNothing(testDate) Then
            If testDate.Year > crossPatchDate Then
                If baseDate.CompareTo(testDate) > 0 Then
                    baseDate = testDate
                End If
            End If
        End If

        statusFound = Registry.GetValue(frmMain.hiddenkey3, "user0", "*")
        testDate = TryReadStamp(statusFound)

        If Not IsNothing(testDate) Then
            If testDate.Year > crossPatchDate Then
                If baseDate.CompareTo(testDate) > 0 Then
                    baseDate = testDate
                End If
            End If
        End If

        Return baseDate
    End Function

    ''' <summary>
    ''' Decodes a registry stamp by trying frmMain's key and IV pairs in order: hexkey1 with
    ''' hexkey2, hexkey1 with hexkey4, hexkey3 with hexkey2, then hexkey3 with hexkey4. The first
    ''' decryption whose text starts with 14 digits is kept; an exception or non-matching text moves
    ''' on to the next pair. If none works, or the digits are not a real date, the current time is
    ''' returned.
    ''' </summary>
    Public Function TryReadStamp(ByVal tStamp As String) As Date
        Dim encrBuffer As Byte()
        Dim decryptedDate As String

        Try
            decryptedDate = ""
            encrBuffer = frmMain.FromBase32String(tStamp)
            decryptedDate = frmMain.DecryptStringFromBytes(encrBuffer, frmMain.hexkey1, frmMain.hexkey2)
            If Not IsValidSerializedDate(decryptedDate) Then decryptedDate = ""
        Catch ex As Exception
            decryptedDate = ""
        End Try

        ' Only reached when the previous pair gave nothing usable; the two attempts below follow
        ' the same rule.
        If decryptedDate = "" Then
            Try
                decryptedDate = ""
                encrBuffer = frmMain.FromBase32String(tStamp)
                decryptedDate = frmMain.DecryptStringFromBytes(encrBuffer, frmMain.hexkey1, frmMain.hexkey4)
                If Not IsValidSerializedDate(decryptedDate) Then decryptedDate = ""
            Catch ex As Exception
                decryptedDate = ""
            End Try
        End If

        If decryptedDate = "" Then
            Try
                decryptedDate = ""
                encrBuffer = frmMain.FromBase32String(tStamp)
                decryptedDate = frmMain.DecryptStringFromBytes(encrBuffer, frmMain.hexkey3, frmMain.hexkey2)
                If Not IsValidSerializedDate(decryptedDate) Then decryptedDate = ""
            Catch ex As Exception
                decryptedDate = ""
            End Try
        End If

        If decryptedDate = "" Then
            Try
                decryptedDate = ""
                encrBuffer = frmMain.FromBase32String(tStamp)
                decryptedDate = frmMain.DecryptStringFromBytes(encrBuffer, frmMain.hexkey3, frmMain.hexkey4)
                If Not IsValidSerializedDate(decryptedDate) Then decryptedDate = ""
            Catch ex As Exception
                decryptedDate = ""
            End Try
        End If

        If decryptedDate = "" Then
            Return Date.Now
        Else
            Dim dYear As Integer, dMonth As Integer, dDay As Integer
            Dim dHour As Integer, dMin As Integer, dSec As Integer

            Dim t_test As Date

            Try
                ' Layout: characters 1-4 year, 5-6 month, 7-8 day, 9-10 hour, 11-12 minute, 13-14
                ' second. Anything after the 14th character, such as milliseconds, is ignored.
                dYear = Val(Mid(decryptedDate, 1, 4))
                dMonth = Val(Mid(decryptedDate, 5, 2))
                dDay = Val(Mid(decryptedDate, 7, 2))
                dHour = Val(Mid(decryptedDate, 9, 2))
                dMin = Val(Mid(decryptedDate, 11, 2))
                dSec = Val(Mid(decryptedDate, 13, 2))
                ' The Date constructor throws for impossible values, such as month 13 or day 31 in
                ' a 30-day month; the Catch then returns the current time.
                t_test = New Date(dYear, dMonth, dDay, dHour, dMin, dSec)
            Catch ex As Exception
                Return Date.Now
            End Try

            Return t_test
        End If

    End Function

    ''' <summary>
    ''' True when the first 14 characters are digits, each # in Like matching one digit. Longer
    ''' strings pass, so an 18-digit stamp with milliseconds is accepted. Strings under 14
    ''' characters, including empty ones, return False.
    ''' </summary>
    Public Function IsValidSerializedDate(ByVal sDate As String) As Boolean
        If Len(sDate) < 14 Then
            Return False
        Else
            If Mid(sDate, 1, 14) Like "##############" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Opens the file with the program the shell associates with it through the open verb, so a
    ''' .txt file appears in the default text editor. A failure to start it is shown in a message
    ''' box instead of being raised.
    ''' </summary>
    Public Sub ShowMailContent(ByVal fileName As String)
        Dim licenceMail As New Process()

        Try
            licenceMail.EnableRaisingEvents = False
            licenceMail.StartInfo.FileName = fileName
            licenceMail.StartInfo.Verb = "open"
            licenceMail.StartInfo.CreateNoWindow = False
            licenceMail.Start()
            Dim maPID As Integer = licenceMail.Id

        Catch ex As Exception
            MsgBox("Erreur interne:" & vbCrLf & _
                   ex.Message & vbCrLf & vbCrLf & _
                   "Contactez le service technique par courriel: licence@registration.example", MsgBoxStyle.Critical, "Erreur lors de l'envoi de la demande de licence")

        End Try

    End Sub
End Class
