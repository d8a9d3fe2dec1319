''' <summary>
''' Runs the real scraper against the stub Maps pages for "pizza" in Springfield, IL, USA. It checks
''' which places come back and their field values, and that the callback saw the same listings in
''' the same order as the returned list. Turbo speed and a zero per-listing delay keep the runs
''' short.
''' </summary>
Public Class ScraperTests
    Private Shared Function Scrape(maxResults As Integer, fields As ScrapeFieldOptions) As List(Of BusinessListing)
        StubHost.Use()
        Dim handedOn As New List(Of BusinessListing)
        ' The query sent is "pizza in Springfield, IL, USA".
        Dim found = GoogleMapsScraper.Scrape(New SearchSettings With {.Keyword = "pizza", .City = "Springfield", .State = "IL", .Country = "USA",
            .MaxResults = maxResults, .Speed = ScrapingSpeed.Turbo, .PerListingDelayMs = 0, .SelectedFields = fields}, AddressOf handedOn.Add)
        ' Equal compares the two lists element by element, so the callback must see every listing,
        ' in order.
        Assert.Equal(found, handedOn)
        Return found
    End Function

    <Fact>
    Public Sub FindsJustThePlacesOfTheKeywordInTheTownWithTheirFields()
        Dim found = Scrape(10, New ScrapeFieldOptions With {.IncludeLatLng = True, .IncludeHours = True})
        ' The names come back in the order the results feed lists them.
        Assert.Equal({"Luigi's Pizza", "Slice House", "Corner Pizza Cart"}, found.Select(Function(l) l.Name))
        Dim luigis = found(0)
        Assert.Equal({"(555) 010-1234", "orders@luigis-pizza.test", "12 Main St, Springfield", "Pizza restaurant", "4.6", "128", "39.7990", "-89.6440", "Mon-Sun 11am-10pm"},
                     {luigis.Phone, luigis.Email, luigis.Address, luigis.Category, luigis.Rating, luigis.ReviewsCount, luigis.Latitude, luigis.Longitude, luigis.BusinessHours})
        ' The href is read as the browser resolves it, so only the end of the address is checked.
        Assert.EndsWith("/site/luigis-pizza.test", luigis.Website)
        Assert.Contains("/maps/place/", luigis.MapsUrl)
        ' The cart has neither a website nor a phone
        Assert.Equal({"", "", ""}, {found(2).Phone, found(2).Website, found(2).Email})
    End Sub

    <Fact>
    Public Sub LeavesUncheckedFieldsEmptyAndStopsAtMaxResults()
        ' MaxResults of 2 stops the scraper after the first two places in the feed.
        Dim found = Scrape(2, New ScrapeFieldOptions With {.IncludePhone = False, .IncludeEmail = False})
        Assert.Equal({"Luigi's Pizza", "Slice House"}, found.Select(Function(l) l.Name))
        ' Latitude and hours are empty because those fields are off unless asked for.
        Assert.Equal({"", "", "", ""}, {found(0).Phone, found(0).Email, found(0).Latitude, found(0).BusinessHours})
        Assert.Equal("Pizza restaurant", found(0).Category)
    End Sub
End Class
