<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Each test starts from a clean registry and new forms; message boxes are answered and their texts kept and written out
Public MustInherit Class FormsTest
    Implements IDisposable

    Protected ReadOnly messages As New List(Of String)
    Private ReadOnly servers As New List(Of Process)
    Private WithEvents answerer As New Timer With {.Interval = 100, .Enabled = True}

    Public Sub New()
        Dim user As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Default)
        user.DeleteSubKeyTree("Software\Champollion", False)
        user.DeleteSubKeyTree("Software\Obvevik", False)
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
            messages.Add(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
            Console.WriteLine(messages.Last)
            box.Close()
        Next
    End Sub

    'A request laid out as btnRequestByMail_Click builds it, stored as user1
    Protected Function StoreRequest() As String
        Dim userinfo As String = frmUserRegistration.StringRefill("Dupont", 100) & "F" & frmUserRegistration.StringRefill("marie@example.org", 100) _
            & "202612151200000000" & "W" & frmUserRegistration.StringRefill("Marie", 100) & frmMain.lastVersion
        Dim crypted As String = frmMain.ToBase32String(frmMain.EncryptStringToBytes(userinfo, frmMain.hexkey3, frmMain.hexkey4), True)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Champollion", "user1", crypted)
        Return crypted
    End Function

    'Runs action from the message loop of the modal window that the next call opens
    Protected Sub WhenShown(ByVal action As Action)
        Dim once As New Timer With {.Interval = 300}
        AddHandler once.Tick, Sub()
                                  once.Dispose()
                                  action()
                              End Sub
        once.Start()
    End Sub

    'Lets the forms' timers and background work run until done is true
    Protected Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(60)
        While Not done() And Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(done(), "timed out")
    End Sub

    'Starts a server of this machine and waits until it takes connections on port
    Protected Function StartServer(ByVal fileName As String, ByVal arguments As String, ByVal port As Integer) As Process
        servers.Add(Process.Start(New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False}))
        WaitFor(Function()
                    Try
                        Using New Net.Sockets.TcpClient("127.0.0.1", port)
                        End Using
                        Return True
                    Catch
                        Return False
                    End Try
                End Function)
        Return servers.Last
    End Function

    Protected Sub OpenRegistration()
        frmMain.Show()
        frmMain.btnRegistration.PerformClick()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        answerer.Dispose()
        For Each server As Process In servers
            If Not server.HasExited Then server.Kill()
            server.WaitForExit()
        Next
        My.Forms.frmUserRegistration = Nothing
        My.Forms.frmSplashInfo = Nothing
        My.Forms.frmInstall = Nothing
        My.Forms.frmMain = Nothing
    End Sub
End Class
