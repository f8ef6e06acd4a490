Imports Microsoft.Win32

''' <summary>
''' The HTTPJolie settings, kept in the registry under HKCU\Software\PellaRa\ and the program's name.
''' </summary>
Public Class clsSettings
    Private Shared regKey As RegistryKey

    Private Const cIpAddress As String = "IpAddress"
    Private Const cPortNum As String = "PortNum"
    Private Const cUseHttpJolie As String = "UseHttpJolie"
    Private Const cUseLocalIP As String = "UseLocalIP"

    Public Shared IpAddress As String
    Public Shared PortNum As Integer
    Public Shared UseHttpJolie As Boolean
    Public Shared UseLocalIP As Boolean

    Public Shared Sub Load()
        ' CreateSubKey opens the key and creates it if it is absent, so first runs get the defaults.
        regKey = Registry.CurrentUser.CreateSubKey("Software\PellaRa\" & My.Application.Info.AssemblyName)
        With regKey
            IpAddress = CStr(.GetValue(cIpAddress, "127.0.0.1"))
            PortNum = CInt(.GetValue(cPortNum, 8080))
            UseHttpJolie = CBool(.GetValue(cUseHttpJolie, "False"))
            UseLocalIP = CBool(.GetValue(cUseLocalIP, "False"))
        End With
    End Sub

    Public Shared Sub Save()
        With regKey
            .SetValue(cIpAddress, IpAddress, RegistryValueKind.String)
            .SetValue(cPortNum, PortNum, RegistryValueKind.DWord)
            .SetValue(cUseHttpJolie, UseHttpJolie.ToString, RegistryValueKind.String)
            .SetValue(cUseLocalIP, UseLocalIP.ToString, RegistryValueKind.String)
        End With
    End Sub
End Class
