' Builds the main window in code, fills its controls from the saved search settings, and writes
' them back when the window closes and before each run. Start reads the controls into a
' SearchSettings and checks for an active licence or spends one trial use. It then runs the
' scraper on a worker thread; each listing found is posted back to the UI thread and added to the
' bound list that feeds the grid. Both export buttons go through one helper that asks for a file
' name and passes the listings and the checked fields to the CSV or Excel writer. The field check
' boxes come from reflection over ScrapeFieldOptions and keep their PropertyInfo in Tag, so
' loading and reading settings use the same properties.
Imports System.ComponentModel
Imports System.Reflection
Imports Gxtractor.Export
Imports Gxtractor.Models
Imports Gxtractor.Services
Imports Gxtractor.Utilities

Namespace Forms
''' <summary>
''' The main window, built in code: search settings and fields, extraction into the grid, the
''' exports, and the licence key, status and hardware id.
''' </summary>
Public Class FrmMain
    Inherits Form

    Private ReadOnly txtKeyword As New TextBox()
    Private ReadOnly txtCountry As New TextBox()
    Private ReadOnly txtState As New TextBox()
    Private ReadOnly txtCity As New TextBox()
    ''' <summary>
    ''' Valid values are 1 to 1000; a saved MaxResults outside that range makes the assignment in
    ''' New throw.
    ''' </summary>
    Private ReadOnly numMaxResults As New NumericUpDown With {.Minimum = 1, .Maximum = 1000, .Width = 60}
    Private ReadOnly chkHeadless As New CheckBox With {.Text = "Headless", .AutoSize = True}
    Private ReadOnly cboSpeed As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 80}
    ''' <summary>
    ''' Minimum stays at its default of 0, so delays run from 0 to 60000 ms; a saved value outside
    ''' that range throws when it is loaded.
    ''' </summary>
    Private ReadOnly numCustomDelay As New NumericUpDown With {.Maximum = 60000, .Width = 60}
    Private ReadOnly numPerListingDelay As New NumericUpDown With {.Maximum = 60000, .Width = 60}
    ' One check box a ScrapeFieldOptions property; each holds its property in Tag
    Private ReadOnly fieldChecks As New List(Of CheckBox)
    Private ReadOnly btnStart As New Button With {.Text = "Start", .AutoSize = True}
    Private ReadOnly lblCount As Label = Caption("0 listings")
    Private ReadOnly txtLicenseKey As New TextBox With {.Width = 220}
    Private ReadOnly lblLicense As Label = Caption("")
    Private ReadOnly txtHardwareId As New TextBox With {.ReadOnly = True, .Width = 140, .Text = HardwareInfo.GetHardwareId()}
    ''' <summary>
    ''' Changes here refresh the grid, so the list is only changed on the UI thread, through the
    ''' BeginInvoke callback in BtnStart_Click.
    ''' </summary>
    Private ReadOnly listings As New BindingList(Of BusinessListing)

    Public Sub New()
        Text = "Gxtractor"
        Size = New Size(1100, 700)
        StartPosition = FormStartPosition.CenterScreen
        ' The items are the boxed enum values, so setting SelectedItem to settings.Speed matches
        ' by value, and ReadSettings can cast the selection back.
        cboSpeed.Items.AddRange([Enum].GetValues(GetType(ScrapingSpeed)).Cast(Of Object)().ToArray())
        Dim fields = Row()
        For Each p In GetType(ScrapeFieldOptions).GetProperties()
            ' Every public property of ScrapeFieldOptions must be a Boolean whose name starts with
            ' "Include"; "IncludeEmail" becomes "Email". A name shorter than seven characters
            ' makes Substring throw.
            fieldChecks.Add(New CheckBox With {.Text = p.Name.Substring("Include".Length), .Tag = p, .AutoSize = True})
        Next
        fields.Controls.AddRange(fieldChecks.ToArray())
        Dim support As New LinkLabel With {.Text = "Contact support on WhatsApp", .AutoSize = True, .Margin = New Padding(3, 8, 0, 0)}
        ' Mono cannot shell-execute an address on Linux, so xdg-open opens it there
        AddHandler support.LinkClicked, Sub() If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", AppConstants.GetWhatsAppUrl()) Else Process.Start(AppConstants.GetWhatsAppUrl())
        AddHandler btnStart.Click, AddressOf BtnStart_Click

        ' Docked panels stack from the last added down, above the grid that fills the rest
        Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = listings, .ReadOnly = True, .AllowUserToAddRows = False})
        ' Each row is docked to the top, so the order of this array sets the rows' vertical order
        ' on screen.
        For Each panel In {
            Row(Caption("License key"), txtLicenseKey, NewButton("Activate", AddressOf BtnActivate_Click), lblLicense,
                Caption("Hardware ID"), txtHardwareId, support),
            Row(btnStart, NewButton("Export CSV", Sub() Export("CSV files|*.csv", AddressOf CsvExporter.ExportToCsv)),
                NewButton("Export Excel", Sub() Export("Excel files|*.xlsx", AddressOf ExcelExporter.ExportToExcel)), lblCount),
            fields,
            Row(Caption("Keyword"), txtKeyword, Caption("Country"), txtCountry, Caption("State"), txtState, Caption("City"), txtCity,
                Caption("Max results"), numMaxResults, chkHeadless, Caption("Speed"), cboSpeed, Caption("Custom delay (ms)"), numCustomDelay,
                Caption("Per-listing delay (ms)"), numPerListingDelay)}
            panel.Dock = DockStyle.Top
            Controls.Add(panel)
        Next

        ' This runs after cboSpeed is filled and the check boxes exist, so every saved value has a
        ' control to land in.
        Dim settings = AppSettings.LoadSettings()
        txtKeyword.Text = settings.Keyword
        txtCountry.Text = settings.Country
        txtState.Text = settings.State
        txtCity.Text = settings.City
        numMaxResults.Value = settings.MaxResults
        chkHeadless.Checked = settings.IsHeadless
        cboSpeed.SelectedItem = settings.Speed
        numCustomDelay.Value = settings.CustomDelayMs
        numPerListingDelay.Value = settings.PerListingDelayMs
        For Each chk In fieldChecks
            ' The reflected value is converted with CBool, so every field property must hold a
            ' Boolean.
            chk.Checked = CBool(CType(chk.Tag, PropertyInfo).GetValue(settings.SelectedFields))
        Next
        ' At start, the label shows either the licensee or the number of trial runs left.
        UpdateLicenseStatus()
    End Sub

    ''' <summary>
    ''' Text is trimmed, so a keyword of only spaces reads as "". If no speed is selected, CType
    ''' turns Nothing into the enum's zero value.
    ''' </summary>
    Private Function ReadSettings() As SearchSettings
        Dim settings As New SearchSettings With {
            .Keyword = txtKeyword.Text.Trim(), .Country = txtCountry.Text.Trim(), .State = txtState.Text.Trim(), .City = txtCity.Text.Trim(),
            .MaxResults = CInt(numMaxResults.Value), .IsHeadless = chkHeadless.Checked, .Speed = CType(cboSpeed.SelectedItem, ScrapingSpeed),
            .CustomDelayMs = CInt(numCustomDelay.Value), .PerListingDelayMs = CInt(numPerListingDelay.Value)}
        For Each chk In fieldChecks
            ' This writes into the SelectedFields object that SearchSettings already holds, one
            ' property for each check box.
            CType(chk.Tag, PropertyInfo).SetValue(settings.SelectedFields, chk.Checked)
        Next
        Return settings
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Closing saves whatever the controls hold, so the next start restores them.
        AppSettings.SaveSettings(ReadSettings())
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub UpdateLicenseStatus()
        Dim cfg = LicenseService.LoadLicenseConfig()
        lblLicense.Text = If(cfg.IsActive, $"Licensed to {cfg.LastCustomerName} until {cfg.LastExpiryDate}",
                             $"Trial: {TrialManager.TrialUsesRemaining()} extractions left")
    End Sub

    Private Async Sub BtnActivate_Click(sender As Object, e As EventArgs)
        ' Item1 says whether the key was accepted and Item2 is the message shown either way. Item3
        ' holds the customer details and is read only on success.
        Dim result = Await LicenseService.VerifyLicenseAsync(txtLicenseKey.Text)
        If result.Item1 Then
            ' The licence is stored only when the key is accepted; a refusal leaves any earlier
            ' saved licence as it was.
            LicenseService.SaveLicenseConfig(New SavedLicenseConfig With {.LicenseKey = txtLicenseKey.Text.Trim(), .IsActive = True,
                .LastCustomerName = result.Item3.CustomerName, .LastExpiryDate = result.Item3.ExpiryDate})
            UpdateLicenseStatus()
        End If
        MessageBox.Show(result.Item2, Text)
    End Sub

    Private Async Sub BtnStart_Click(sender As Object, e As EventArgs)
        Dim settings = ReadSettings()
        ' ReadSettings has already trimmed the keyword, so spaces alone count as empty.
        If settings.Keyword = "" Then
            MessageBox.Show("Please enter a keyword to search for.", Text)
            Return
        End If
        ' A trial use is counted before the run starts, so a run that fails or finds nothing still
        ' uses one.
        If Not LicenseService.LoadLicenseConfig().IsActive Then
            If Not TrialManager.IsTrialAllowed() Then
                MessageBox.Show("Your three trial extractions are used up. Please activate a license key to go on.", Text)
                Return
            End If
            TrialManager.IncrementTrialCount()
            UpdateLicenseStatus()
        End If
        AppSettings.SaveSettings(settings)
        ' Each run replaces the previous results instead of adding to them.
        listings.Clear()
        lblCount.Text = "0 listings"
        ' The button stays disabled while the scraper runs, so a second run cannot share the list.
        ' It is enabled again after both success and failure.
        btnStart.Enabled = False
        Try
            ' Task.Run keeps the blocking browser calls and sleeps off the UI thread. The callback
            ' runs on the worker thread, so BeginInvoke posts each add to the UI thread without
            ' making the scraper wait. The list Scrape returns is not used here.
            Await Task.Run(Sub() GoogleMapsScraper.Scrape(settings, Sub(listing) BeginInvoke(New Action(
                Sub()
                    listings.Add(listing)
                    lblCount.Text = $"{listings.Count} listings"
                End Sub))))
        Catch ex As Exception
            ' An exception thrown inside Scrape comes back through Await onto the UI thread and
            ' ends the run here.
            MessageBox.Show("Extraction failed: " & ex.Message, Text)
        End Try
        btnStart.Enabled = True
    End Sub

    ''' <summary>
    ''' The columns come from the check boxes at export time, not from the run. A field checked
    ''' after the run is exported as empty, and one unchecked after the run is left out.
    ''' </summary>
    Private Sub Export(filter As String, write As Action(Of String, IEnumerable(Of BusinessListing), ScrapeFieldOptions))
        If listings.Count = 0 Then
            MessageBox.Show("There are no listings to export yet.", Text)
            Return
        End If
        Using dialog As New SaveFileDialog With {.Filter = filter}
            ' Cancelling the dialog writes nothing and shows no message.
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                write(dialog.FileName, listings, ReadSettings().SelectedFields)
                MessageBox.Show("Saved to " & dialog.FileName, Text)
            End If
        End Using
    End Sub

    Private Shared Function Row(ParamArray items As Control()) As FlowLayoutPanel
        ' AutoSize lets each row grow to fit its controls, so the top-docked rows take only the
        ' height they need.
        Dim panel As New FlowLayoutPanel With {.AutoSize = True, .Padding = New Padding(4)}
        panel.Controls.AddRange(items)
        Return panel
    End Function

    Private Shared Function Caption(text As String) As Label
        Return New Label With {.Text = text, .AutoSize = True, .Margin = New Padding(3, 8, 0, 0)}
    End Function

    Private Shared Function NewButton(text As String, onClick As EventHandler) As Button
        Dim result As New Button With {.Text = text, .AutoSize = True}
        AddHandler result.Click, onClick
        Return result
    End Function
End Class
End Namespace
