' Stand-in for WMI (System.Management), which Mono lacks: its ManagementObjectSearcher throws
' NotImplementedException. Compiled into the program on non-Windows only (see the .vbproj); on
' Windows the real WMI serves. Only what the program calls is here: the query
' "SELECT * FROM Win32_USBControllerDevice" and the Dependent property of its objects.
' The USB devices are the keys HKLM\SYSTEM\CurrentControlSet\Enum\USB\<VID&PID>\<serial> of the
' registry (under Mono the file-backed registry in MONO_REGISTRY_PATH), which is where a plugged
' device is recorded (the stand-in cradle writes its key there, see stubs/Cradle).
Namespace Global.System.Management

    ''' <summary>
    ''' Runs a WMI query. Only the class Win32_USBControllerDevice is known; its objects are
    ''' made when Get is called.
    ''' </summary>
    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private Const USB_ENUM_KEY As String = "SYSTEM\CurrentControlSet\Enum\USB"

        Private m_Query As String

        ''' <summary>
        ''' The program's queries all run in the scope root\CIMV2, so the scope is not kept.
        ''' </summary>
        Public Sub New(ByVal scope As String, ByVal queryString As String)
            m_Query = queryString
        End Sub

        ''' <summary>
        ''' One object per USB device key in the registry, with Dependent in WMI's form
        ''' \\HOST\root\cimv2:Win32_PnPEntity.DeviceID="USB\\VID_xxxx&amp;PID_xxxx\\SERIAL".
        ''' Another class gives a ManagementException (Invalid class), as WMI does.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim result As New ManagementObjectCollection
            Dim fromPos As Integer = m_Query.ToUpper().LastIndexOf(" FROM ")
            If fromPos < 0 OrElse String.Compare(m_Query.Substring(fromPos + 6).Trim(), "Win32_USBControllerDevice", True) <> 0 Then
                Throw New ManagementException("Invalid class")
            End If
            Dim usbKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(USB_ENUM_KEY)
            If usbKey Is Nothing Then
                Return result
            End If
            Try
                For Each deviceName As String In usbKey.GetSubKeyNames()
                    Dim deviceKey As Microsoft.Win32.RegistryKey = usbKey.OpenSubKey(deviceName)
                    If deviceKey Is Nothing Then
                        Continue For
                    End If
                    Try
                        For Each instanceName As String In deviceKey.GetSubKeyNames()
                            ' The file-backed registry keeps key names in lower case; Windows
                            ' reports device IDs in upper case.
                            Dim dependent As String = "\\" & Environment.MachineName & "\root\cimv2:Win32_PnPEntity.DeviceID=""USB\\" _
                                & deviceName.ToUpper() & "\\" & instanceName.ToUpper() & """"
                            result.Add(New ManagementObject(dependent))
                        Next
                    Finally
                        deviceKey.Close()
                    End Try
                Next
            Finally
                usbKey.Close()
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Nothing is held open, so there is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
