''' <summary>
''' Round-trips a SearchSettings through AppSettings, saving and loading it again, and checks the
''' support link's address.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub SavedSettingsLoadAgain()
        Dim settings As New SearchSettings With {.Keyword = "pizza", .Country = "USA", .State = "IL", .City = "Springfield", .MaxResults = 7,
            .IsHeadless = False, .Speed = ScrapingSpeed.Custom, .CustomDelayMs = 750, .PerListingDelayMs = 300}
        ' Changing one default on and one off shows that the field choices themselves are stored,
        ' not just their defaults.
        settings.SelectedFields.IncludeHours = True
        settings.SelectedFields.IncludeEmail = False
        AppSettings.SaveSettings(settings)
        Dim loaded = AppSettings.LoadSettings()
        Assert.Equal({"pizza", "USA", "IL", "Springfield"}, {loaded.Keyword, loaded.Country, loaded.State, loaded.City})
        Assert.Equal({7, 750, 300}, {loaded.MaxResults, loaded.CustomDelayMs, loaded.PerListingDelayMs})
        Assert.False(loaded.IsHeadless)
        Assert.Equal(ScrapingSpeed.Custom, loaded.Speed)
        Assert.True(loaded.SelectedFields.IncludeHours)
        Assert.False(loaded.SelectedFields.IncludeEmail)
    End Sub

    <Fact>
    Public Sub WhatsAppUrlCarriesTheEncodedMessage()
        ' The message is percent-encoded, with "!" as %21 and each space as %20.
        Assert.Equal("https://wa.me/15550100000?text=Hello%21%20I%20need%20help%20with%20Gxtractor%20license.", AppConstants.GetWhatsAppUrl())
    End Sub
End Class
