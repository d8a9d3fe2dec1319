' Derives a machine identifier as a short formatted SHA-256 digest, trying sources in order. It
' tries the Windows MachineGuid from the 64-bit registry view, then the MAC address of the first
' active non-loopback adapter, then machine name joined with user name. The first source that
' yields text wins, and its result is cached in a shared field for the process lifetime. Later
' calls therefore skip every lookup, and every result has the XXXX-XXXX-XXXX-XXXX shape.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Net.NetworkInformation

Namespace Utilities
Public Class HardwareInfo
    ' Cache for HWID to avoid repeated calculations
    Private Shared _cachedHwid As String = Nothing

    Public Shared Function GetHardwareId() As String
        ' Return cached HWID if available
        If Not String.IsNullOrEmpty(_cachedHwid) Then
            Return _cachedHwid
        End If

        ' Method 1: Try MachineGuid from Registry (fastest, same Id every time)
        Try
            ' Registry64 reads the 64-bit hive even from a 32-bit process, where the default view
            ' would redirect the lookup.
            Dim regKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            Dim cryptoKey = regKey.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
            
            If cryptoKey IsNot Nothing Then
                Dim machineGuid = cryptoKey.GetValue("MachineGuid")
                If machineGuid IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(machineGuid.ToString()) Then
                    _cachedHwid = FormatHash(machineGuid.ToString())
                    Return _cachedHwid
                End If
            End If
        Catch
            ' Continue to fallback method
        End Try

        ' Method 2: Try MAC Address (fallback)
        Try
            Dim interfaces = NetworkInterface.GetAllNetworkInterfaces()
            ' Adapters are visited in the order the system enumerates them, so that order decides
            ' which one wins.
            For Each adapter In interfaces
                ' Skip inactive and loopback adapters
                If adapter.OperationalStatus = OperationalStatus.Up AndAlso
                   adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                    
                    ' PhysicalAddress.ToString gives uppercase hex with no separators, or an empty
                    ' string for adapters without an address; the check below skips those.
                    Dim mac = adapter.GetPhysicalAddress().ToString()
                    If Not String.IsNullOrWhiteSpace(mac) Then
                        _cachedHwid = FormatHash(mac)
                        Return _cachedHwid
                    End If
                End If
            Next
        Catch
            ' Continue to final fallback
        End Try

        ' Method 3: Computer Name + Username (final fallback)
        _cachedHwid = FormatHash(Environment.MachineName & Environment.UserName)
        Return _cachedHwid
    End Function

    ' Format hash as XXXX-XXXX-XXXX-XXXX
    Private Shared Function FormatHash(input As String) As String
        Using sha256 As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = sha256.ComputeHash(Encoding.UTF8.GetBytes(input))
            Dim sb As New StringBuilder()

            ' Only the first 8 of the 32 digest bytes are used, giving 16 hex digits that split
            ' into four groups of four.
            For i As Integer = 0 To 7
                sb.Append(hashBytes(i).ToString("X2"))
            Next

            Dim fullHash = sb.ToString()
            Return $"{fullHash.Substring(0, 4)}-{fullHash.Substring(4, 4)}-{fullHash.Substring(8, 4)}-{fullHash.Substring(12, 4)}"
        End Using
    End Function
End Class
End Namespace
