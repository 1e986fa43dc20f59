''' <summary>
''' Reads the stored licence request from the registry on load, checks it and sets appIsLocked
''' before either button is used. A request is stored as text encrypted with hexkey3/hexkey4 and
''' base32-encoded in "user1", and the key that unlocks it is read from "user2". LicenceRead_V2015
''' decrypts the request and cuts it into a LicenceInfo_V2015. LicenceStatusCheck_V2015 builds the
''' expected key by encrypting that stored text again with hexkey1/hexkey2. Trial days count from
''' frmUserRegistration.GetOldestTimeStamp, whose stamps timeStampWrite_V2015 writes, so the stamps
''' must be written before a trial can be judged.
''' </summary>
Public Class frmMain
    'Length of the trial, in days
    Private Const TRIAL_DAYS As Integer = 30
    ''' <summary>
    ''' Registry key of the request ("user1") and of the licence key entered for it ("user2"); a
    ''' missing value reads back as "*".
    ''' </summary>
    Private Const REG_HIVE As String = frmInstall.reg_Hive & "\" & frmInstall.reg_Software & "\" & frmInstall.reg_Product

    ''' <summary>
    ''' Filled only by LicenceRead_V2015: civility is 0, 1 or 2 for M, F or D, status stays 0 unless
    ''' the request says "W" or the key checks out, and remainingDays is worked out at read time
    ''' rather than stored.
    ''' </summary>
    Public Class LicenceInfo_V2015
        Public name As String
        Public surname As String
        Public mail As String
        Public civility As Integer
        Public status As Integer
        Public remainingDays As Integer
        Public timestamp As String
    End Class

    'Nothing while no request was ever stored
    Public mainLicence_V2015 As LicenceInfo_V2015
    ''' <summary>
    ''' Set only by LicenceCheck_V2015.
    ''' </summary>
    Public appIsLocked As Boolean
    ''' <summary>
    ''' Appended after the 320 fixed characters of a request; LicenceRead_V2015 does not read it.
    ''' </summary>
    Public lastVersion As String = "2.0"

    ''' <summary>
    ''' ConfigurationManager.AppSettings gives Nothing for a key that the configuration file lacks.
    ''' </summary>
    Public licenceServerAddress As String = Configuration.ConfigurationManager.AppSettings("licenceServerAddress")
    Public licenceServerPassword As String = Configuration.ConfigurationManager.AppSettings("licenceServerPassword")
    Public licenceServerSMTP As String = Configuration.ConfigurationManager.AppSettings("licenceServerSMTP")
    Public licenceWebAddress As String = Configuration.ConfigurationManager.AppSettings("licenceWebAddress")

    'Where the trial stamps are kept
    Public hiddenkey1 As String = "HKEY_CURRENT_USER\Software\Obvevik\Profile01"
    Public hiddenkey2 As String = "HKEY_CURRENT_USER\Software\Obvevik\Profile02"
    ''' <summary>
    ''' This profile keeps the stamp under "user0", where the other two keep it under "user".
    ''' </summary>
    Public hiddenkey3 As String = "HKEY_CURRENT_USER\Software\Obvevik\Profile03"
    Public hiddenkey4 As String = "HKEY_CURRENT_USER\Software\Obvevik\Profile04"

#Region "cryptoAdds"

    ''' <summary>
    ''' hexkey1/hexkey2 are the Rijndael key and IV for trial stamps and licence keys, and
    ''' hexkey3/hexkey4 those for requests; 16 bytes each fits a 128-bit key and the 128-bit block's
    ''' IV.
    ''' </summary>
    Public hexkey1() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Public hexkey2() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Public hexkey3() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Public hexkey4() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    Public keyOne As String = "KEY_ONE_PLACEHOLDER"

    ''' <summary>
    ''' Each 5-bit index reaches only the first 32 characters (Z through W), so the pad Y never
    ''' appears as data.
    ''' </summary>
    Public cBase32Alphabet As String = "Z123456789ABCDEFGHIJKLMNPQRSTUVWXY0"
    Public cBase32Pad As String = "Y"

    'frmInstall's own decoding and decryption serve here too: its alphabet and pad are these
    Public Function FromBase32String(ByVal Data As String) As Byte()
        Return frmInstall.FromBase32String(Data)
    End Function

    'Inverse of FromBase32String: 5 bytes give 8 characters, the last group padded when pad is set
    Public Function ToBase32String(ByVal Data() As Byte, ByVal pad As Boolean) As String
        Dim result As New Text.StringBuilder

        For i As Integer = 0 To Data.Length - 1 Step 5
            Dim dataValue As Long = 0
            ' Only the last block can be short: for 12 bytes the blocks hold 5, 5 and 2.
            Dim dataBytes As Integer = Math.Min(5, Data.Length - i)
            For j As Integer = 0 To 4
                ' Shifting all five times, even past the real bytes, keeps the block left-aligned
                ' in 40 bits with missing bytes as zeros.
                dataValue = dataValue << 8
                If j < dataBytes Then dataValue = dataValue Or Data(i + j)
            Next

            ' Ceiling keeps a partial last character: one byte 0xFF gives ceil(8/5)=2 characters,
            ' index 31 (W) from shift 35 and 0x3FC And 31 = 28 (T) from shift 30, so "WT" followed
            ' by six Y when padded.
            Dim dataChars As Integer = Math.Ceiling(dataBytes * 8 / 5)
            For j As Integer = 0 To dataChars - 1
                result.Append(cBase32Alphabet((dataValue >> (5 * (7 - j))) And &H1F))
            Next
            If pad Then result.Append(StrDup(8 - dataChars, cBase32Pad))
        Next
        Return result.ToString
    End Function

    Public Function DecryptStringFromBytes(ByVal cipherText() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As String
        Return frmInstall.DecryptStringFromBytes(cipherText, Key, IV)
    End Function

    'Inverse of DecryptStringFromBytes
    Public Function EncryptStringToBytes(ByVal plainText As String, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()
        ' Rijndael.Create uses CBC with PKCS7 padding by default, so any text, even an empty one,
        ' gives at least 16 bytes.
        Using rijAlg As Security.Cryptography.Rijndael = Security.Cryptography.Rijndael.Create()
            Using msEncrypt As New IO.MemoryStream()
                Using csEncrypt As New Security.Cryptography.CryptoStream(msEncrypt, rijAlg.CreateEncryptor(Key, IV), Security.Cryptography.CryptoStreamMode.Write)
                    ' Closing the writer flushes the text and closes the CryptoStream, which
                    ' writes the final padded block.
                    Using swEncrypt As New IO.StreamWriter(csEncrypt)
                        swEncrypt.Write(plainText)
                    End Using
                End Using
                ' Read only after the inner Usings have ended; before that the last block would be
                ' missing.
                Return msEncrypt.ToArray()
            End Using
        End Using
    End Function

#End Region

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Runs before any button can be clicked, so registration and the lock always see a checked
        ' licence, or Nothing.
        mainLicence_V2015 = LicenceCheck_V2015()
    End Sub

    Private Sub btnInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInstall.Click
        frmInstall.ShowDialog()
    End Sub

    Private Sub btnRegistration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRegistration.Click
        ' Must precede Show so that the form shows this licence, which may be Nothing.
        frmUserRegistration.Initialize(mainLicence_V2015)
        frmUserRegistration.Show()
    End Sub

#Region "licence"

    Public Function GetDataPath() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Champollion")
    End Function

    Private Function TrialDaysLeft() As Integer
        ' TimeSpan.Days truncates: a stamp 31 days old gives 30 - 31 = -1, and one 29.9 days old
        ' still gives 1 day left.
        Return TRIAL_DAYS - (Date.Now - frmUserRegistration.GetOldestTimeStamp()).Days
    End Function

    'Keeps the trial stamp (now, when Nothing) in the places that GetOldestTimeStamp reads
    Public Sub timeStampWrite_V2015(ByVal stamp As Date)
        ' A Date's Nothing is its default value, so an unset date, passed as Date.MinValue, is
        ' taken as now.
        If stamp = Nothing Then stamp = Date.Now
        ' Fourteen digits to the second, encrypted with the stamp key pair and padded to whole
        ' groups of 8.
        Dim stampCrypted As String = ToBase32String(EncryptStringToBytes(Format(stamp, "yyyyMMddHHmmss"), hexkey1, hexkey2), True)
        Microsoft.Win32.Registry.SetValue(hiddenkey1, "user", stampCrypted)
        Microsoft.Win32.Registry.SetValue(hiddenkey2, "user", stampCrypted)
        Microsoft.Win32.Registry.SetValue(hiddenkey3, "user0", stampCrypted)
    End Sub

    'Reads a request as btnRequestByMail_Click builds it:
    'surname (100), civility, mail (100), timestamp (18), "W", name (100), version
    Public Function LicenceRead_V2015(ByVal userInfoCrypted As String) As LicenceInfo_V2015
        Dim userInfo As String
        Dim licence As New LicenceInfo_V2015

        Try
            ' Any failure to decode or decrypt, such as a length that isn't a whole number of
            ' blocks, yields Nothing rather than an exception.
            userInfo = DecryptStringFromBytes(FromBase32String(userInfoCrypted), hexkey3, hexkey4)
        Catch ex As Exception
            Return Nothing
        End Try
        ' 320 = 100 + 1 + 100 + 18 + 1 + 100, the fixed fields; the version after them is
        ' optional.
        If Len(userInfo) < 320 Then Return Nothing

        ' InStr is 1-based and gives 0 when not found, so "F" gives 1 and an unknown letter gives
        ' -1, which is refused.
        licence.civility = InStr("MFD", Mid(userInfo, 101, 1)) - 1
        If licence.civility < 0 Then Return Nothing
        ' Only the text before the first Chr(8) is kept; a field with none keeps all 100
        ' characters.
        licence.surname = Split(Mid(userInfo, 1, 100), Chr(8))(0)
        licence.mail = Split(Mid(userInfo, 102, 100), Chr(8))(0)
        licence.timestamp = Mid(userInfo, 202, 18)
        If Mid(userInfo, 220, 1) = "W" Then licence.status = frmUserRegistration.LICENCE_STATUS_WAIT
        licence.name = Split(Mid(userInfo, 221, 100), Chr(8))(0)
        ' Comes from the trial stamps, not from the request's own timestamp.
        licence.remainingDays = TrialDaysLeft()
        Return licence
    End Function

    'The key of a request is the start of its crypted text
    Public Function LicenceStatusCheck_V2015(ByVal storedStatus As String, ByVal userKey As String) As Integer
        ' Unpadded base32 of at least 16 bytes is at least 26 characters, so Mid always has 25 to
        ' compare with the 25-character key.
        If userKey = Mid(ToBase32String(EncryptStringToBytes(storedStatus, hexkey1, hexkey2), False), 1, 25) Then
            Return frmUserRegistration.LICENCE_STATUS_OK
        End If
        Return frmUserRegistration.LICENCE_STATUS_ERROR
    End Function

    Public Function LicenceCheck_V2015() As LicenceInfo_V2015
        Dim storedStatus As String = Microsoft.Win32.Registry.GetValue(REG_HIVE, "user1", "*")
        Dim licence As LicenceInfo_V2015 = Nothing

        ' With no stored request, nothing is decrypted and the trial alone decides.
        If storedStatus <> "*" Then licence = LicenceRead_V2015(storedStatus)
        If IsNothing(licence) Then
            appIsLocked = TrialDaysLeft() < 1
            Return Nothing
        End If

        ' A missing "user2" reads as "*", which never equals 25 characters, so the result is
        ' ERROR.
        If LicenceStatusCheck_V2015(storedStatus, Microsoft.Win32.Registry.GetValue(REG_HIVE, "user2", "*")) = frmUserRegistration.LICENCE_STATUS_OK Then
            ' On ERROR the status read from the request, WAIT when it says "W", is kept.
            licence.status = frmUserRegistration.LICENCE_STATUS_OK
        End If
        ' A request that is still waiting keeps the program open until the trial ends.
        appIsLocked = licence.status <> frmUserRegistration.LICENCE_STATUS_OK And licence.remainingDays < 1
        Return licence
    End Function

    'Asks the licence web address for the key of the stored request
    Public Function TryWebRegister() As String
        Try
            Using client As New Net.WebClient
                ' A missing request is sent as "*"; the escaped base32 text goes in the query.
                Dim answer As String = Trim(client.DownloadString(licenceWebAddress & "?request=" & _
                    Uri.EscapeDataString(Microsoft.Win32.Registry.GetValue(REG_HIVE, "user1", "*"))))
                ' Only a trimmed answer of exactly 25 characters, a key's length, is returned.
                If Len(answer) = 25 Then Return answer
            End Using
        Catch ex As Exception
            ' Errors only reach the console; the caller gets "", as for an answer of the wrong
            ' length.
            Console.WriteLine("TryWebRegister: {0}", ex.Message)
        End Try
        Return ""
    End Function

#End Region

End Class
