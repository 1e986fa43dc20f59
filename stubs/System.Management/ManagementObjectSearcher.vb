'Stand-in for WMI (System.Management), which Mono does not implement. It answers the two classes that
'the machine key needs from this machine's disks in /sys/block: Win32_DiskDrive (Model, InterfaceType)
'and Win32_PhysicalMedia (SerialNumber), a value that the machine doesn't give being an empty string.
'Any other class raises the ManagementException that WMI raises for a class it doesn't hold.
Namespace System.Management

    Public Class ManagementException
        Inherits SystemException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PropertyData
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ManagementObject
        Public ReadOnly Property Properties As New List(Of PropertyData)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties.Find(Function(p) p.Name = propertyName)?.Value
            End Get
        End Property
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly queryString As String

        Public Sub New(ByVal queryString As String)
            Me.queryString = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim className As String = queryString.Substring(queryString.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) + 6).Trim()
            Dim collection As New ManagementObjectCollection

            If Not {"Win32_DiskDrive", "Win32_PhysicalMedia"}.Contains(className, StringComparer.OrdinalIgnoreCase) Then
                Throw New ManagementException("Invalid class ")
            End If
            'The disks are the block devices that have a device behind them
            For Each disk As String In IO.Directory.GetDirectories("/sys/block").Where(Function(d) IO.Directory.Exists(d & "/device")).OrderBy(Function(d) d)
                Dim mObject As New ManagementObject
                If className.Equals("Win32_DiskDrive", StringComparison.OrdinalIgnoreCase) Then
                    mObject.Properties.Add(New PropertyData With {.Name = "Model", .Value = SysValue(disk & "/device/model")})
                    mObject.Properties.Add(New PropertyData With {.Name = "InterfaceType", .Value = SysValue(disk & "/device/uevent", "DRIVER=")})
                Else
                    Dim serial As String = SysValue(disk & "/serial")
                    If serial = "" Then serial = SysValue(disk & "/device/serial")
                    mObject.Properties.Add(New PropertyData With {.Name = "SerialNumber", .Value = serial})
                End If
                collection.Add(mObject)
            Next
            Return collection
        End Function

        'The text of a sysfs file, or of its line that starts with key; "" when there is none
        Private Shared Function SysValue(ByVal path As String, Optional ByVal key As String = "") As String
            If Not IO.File.Exists(path) Then Return ""
            Return If(IO.File.ReadAllLines(path).FirstOrDefault(Function(l) l.StartsWith(key)), key).Substring(key.Length).Trim()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
