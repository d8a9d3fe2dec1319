Imports Gxtractor.Services

Namespace Forms
''' <summary>
''' Shown at start: re-checks a saved active licence with the server and saves the outcome, then
''' closes so that Program.Main can run the main window.
''' </summary>
Public Class FrmSplash
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(420, 180)
        BackColor = Color.FromArgb(30, 41, 59)
        Controls.Add(New Label With {.Text = "Gxtractor" & vbCrLf & "Checking licence...", .Dock = DockStyle.Fill,
                     .ForeColor = Color.White, .Font = New Font(Font.FontFamily, 16), .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

    Protected Overrides Async Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Dim cfg = LicenseService.LoadLicenseConfig()
        If cfg.IsActive Then
            Dim result = Await LicenseService.VerifyLicenseAsync(cfg.LicenseKey)
            cfg.IsActive = result.Item1
            If result.Item3 IsNot Nothing Then
                cfg.LastCustomerName = result.Item3.CustomerName
                cfg.LastExpiryDate = result.Item3.ExpiryDate
            End If
            LicenseService.SaveLicenseConfig(cfg)
        Else
            Await Task.Delay(1500)
        End If
        Close()
    End Sub
End Class
End Namespace
