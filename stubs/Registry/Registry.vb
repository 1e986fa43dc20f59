'Stand-in for Microsoft.Win32.Registry's GetValue and SetValue, compiled into the program in place of
'Mono's. Mono keeps each key that Registry.GetValue has read in memory for the rest of the process, so a
'value that another process writes afterwards (the installed program's "appPath", that the installer
'waits for) is never seen. These open the key at each call and close it, so that it is read anew.
Namespace Global.Microsoft.Win32

    Public NotInheritable Class Registry

        'The subkey of keyName ("HKEY_CURRENT_USER\Software\...") under its hive
        Private Shared Function SubKey(ByVal keyName As String, ByVal writable As Boolean) As RegistryKey
            Dim separator As Integer = keyName.IndexOf("\")
            Dim hive As RegistryKey = RegistryKey.OpenBaseKey([Enum].Parse(GetType(RegistryHive), keyName.Substring(5, separator - 5).Replace("_", ""), True), RegistryView.Default)
            If writable Then Return hive.CreateSubKey(keyName.Substring(separator + 1))
            Return hive.OpenSubKey(keyName.Substring(separator + 1))
        End Function

        'As Mono's: defaultValue when the key or the value is missing
        Public Shared Function GetValue(ByVal keyName As String, ByVal valueName As String, ByVal defaultValue As Object) As Object
            Using key As RegistryKey = SubKey(keyName, False)
                If key Is Nothing Then Return defaultValue
                Return key.GetValue(valueName, defaultValue)
            End Using
        End Function

        Public Shared Sub SetValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Object)
            Using key As RegistryKey = SubKey(keyName, True)
                key.SetValue(valueName, value)
            End Using
        End Sub
    End Class

End Namespace
