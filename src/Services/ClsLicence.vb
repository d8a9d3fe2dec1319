Imports System.Globalization
Imports System.Net
Imports System.Text.Json
Imports Gxtractor.Utilities

Namespace Services
Public Class ClsLicence
    ''' <summary>
    ''' Asks the licence server about the key for this machine. Nothing when the server cannot be
    ''' reached or its answer cannot be read.
    ''' </summary>
    Public Shared Function ValidateLicense(licenseKey As String) As ActivationCodeResponse
        Try
            Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
                client.QueryString.Add("key", licenseKey)
                client.QueryString.Add("hwid", HardwareInfo.GetHardwareId())
                Return JsonSerializer.Deserialize(Of ActivationCodeResponse)(client.DownloadString(GetLicenseServerUrl()))
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ' 20261231 -> "31 December 2026"; a number that is no date is shown as it is
    Public Shared Function ResolveDate(yyyymmdd As Long) As String
        Dim value As Date
        If Date.TryParseExact(yyyymmdd.ToString(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then
            Return value.ToString("d MMMM yyyy", CultureInfo.InvariantCulture)
        End If
        Return yyyymmdd.ToString()
    End Function
End Class
End Namespace
