'Stand-in for the installed program, Champollion 2.0, which is not to be had here: started from its
'folder, it records that folder in HKEY_CURRENT_USER\Software\Champollion "appPath", as the installer
'waits for, and ends.
Module Program
    Sub Main()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Champollion", "appPath", IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location))
    End Sub
End Module
