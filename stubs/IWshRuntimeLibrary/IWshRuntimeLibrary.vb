'Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which this machine lacks:
'the members that frmInstall.SetIcon calls. A shortcut is saved as a small text file
'that names its target and description.
Namespace Global.IWshRuntimeLibrary

    Public Class WshShell
        Public ReadOnly Property SpecialFolders As New WshSpecialFolders

        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut
            Return New IWshShortcut With {.FullName = PathLink}
        End Function
    End Class

    Public Class WshSpecialFolders
        'This user's folder of that name, made when it is missing, as Windows always has it
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Dim folder As Environment.SpecialFolder = [Enum].Parse(GetType(Environment.SpecialFolder), Index)
                Return IO.Directory.CreateDirectory(Environment.GetFolderPath(folder)).FullName
            End Get
        End Property
    End Class

    Public Class IWshShortcut
        Public FullName As String
        Public Description As String
        Public TargetPath As String

        Public Sub Save()
            IO.File.WriteAllText(FullName, "TargetPath=" & TargetPath & vbCrLf & "Description=" & Description & vbCrLf)
        End Sub
    End Class

End Namespace
