' Saves and loads a license configuration as indented JSON in a per-user application-data folder,
' and checks a key through ClsLicence.ValidateLicense. Loading and saving swallow every exception,
' so a missing or malformed file yields a fresh SavedLicenseConfig and a failed write is silently
' lost. VerifyLicenseAsync runs the blocking validation on a thread-pool task, then checks in
' order: blank key, null result, not found, missing payload, status, expiry. It returns a success
' flag, a user-facing message and the response model, which is kept for status and expiry
' failures.
Imports System.IO
Imports System.Text.Json
Imports Gxtractor.Models

Namespace Services
Public Class LicenseService

    ''' <summary>
    ''' Computed once when the class is first used, which is also when the folder gets created.
    ''' </summary>
    Private Shared ReadOnly LicenseFilePath As String = GetLicenseFilePath()

    Private Shared Function GetLicenseFilePath() As String
        Dim appDir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Gxtractor")
        If Not Directory.Exists(appDir) Then
            Directory.CreateDirectory(appDir)
        End If
        Return System.IO.Path.Combine(appDir, "license.json")
    End Function

    Public Shared Function LoadLicenseConfig() As SavedLicenseConfig
        Try
            If File.Exists(LicenseFilePath) Then
                Dim json = File.ReadAllText(LicenseFilePath)
                Dim config = JsonSerializer.Deserialize(Of SavedLicenseConfig)(json)
                ' Deserialize returns Nothing for the JSON literal null; that case falls through
                ' to the default config.
                If config IsNot Nothing Then Return config
            End If
        Catch
        End Try
        Return New SavedLicenseConfig()
    End Function

    Public Shared Sub SaveLicenseConfig(cfg As SavedLicenseConfig)
        Try
            Dim options = New JsonSerializerOptions With {.WriteIndented = True}
            Dim json = JsonSerializer.Serialize(cfg, options)
            File.WriteAllText(LicenseFilePath, json)
        Catch
        End Try
    End Sub

    Public Shared Async Function VerifyLicenseAsync(licenseKey As String) As Task(Of Tuple(Of Boolean, String, ActivationCodeModel))
        Dim currentKey = licenseKey
        If String.IsNullOrWhiteSpace(currentKey) Then
            Return Tuple.Create(False, "License key is required.", DirectCast(Nothing, ActivationCodeModel))
        End If

        ' Only the validator's copy is trimmed; the check above already rejects keys made only of
        ' whitespace.
        Dim dto = Await Task.Run(Function() ClsLicence.ValidateLicense(currentKey.Trim()))

        If dto Is Nothing Then
            Return Tuple.Create(False, "Null response from license validation engine.", DirectCast(Nothing, ActivationCodeModel))
        End If

        If dto.IsExsist = False Then
            Dim message As String = If(String.IsNullOrWhiteSpace(dto.ErrorDescription), "Invalid activation license key or device unauthorized.", dto.ErrorDescription)
            Return Tuple.Create(False, message, DirectCast(Nothing, ActivationCodeModel))
        End If

        If dto.Response Is Nothing Then
            Return Tuple.Create(False, "Empty response payload from server.", DirectCast(Nothing, ActivationCodeModel))
        End If

        ' Any status other than 1 fails, but the response is still returned so callers can show
        ' its details.
        If dto.Response.Status <> 1 Then
            Return Tuple.Create(False, "License has been disabled or expired.", dto.Response)
        End If

        ' Expiry is checked only when the value has exactly 8 characters and parses as a number;
        ' anything else skips the check and the key counts as valid.
        If Not String.IsNullOrWhiteSpace(dto.Response.ExpiryDate) AndAlso dto.Response.ExpiryDate.Length = 8 Then
            ' yyyyMMdd numbers sort like the dates they encode, because year digits outrank month
            ' digits and month digits outrank day digits.
            Dim todayInt As Long = CLng(Date.Now.ToString("yyyyMMdd"))
            Dim expiryInt As Long = 0

            If Long.TryParse(dto.Response.ExpiryDate, expiryInt) Then
                ' An expiry equal to today still passes; only earlier days fail.
                If expiryInt < todayInt Then
                    Dim humanReadableDate As String = ClsLicence.ResolveDate(expiryInt)
                    Return Tuple.Create(False, $"License expired on {humanReadableDate}.", dto.Response)
                End If
            End If
        End If

        Return Tuple.Create(True, "License is valid and active.", dto.Response)
    End Function
End Class
End Namespace
