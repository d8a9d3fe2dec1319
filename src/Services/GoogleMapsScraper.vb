' Drives one Chrome session from the search results to each place page in turn, and optionally to
' a business's website. Each finished listing is both returned and handed to onListing as soon as
' it is complete. The results feed is scrolled until enough links are loaded or a scroll adds
' none. Fields are read through Read, which gives "" for anything absent, so a missing part of a
' page leaves a field empty instead of failing the run.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Gxtractor.Models
Imports Gxtractor.Utilities
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Namespace Services
''' <summary>
''' Collects listings from Google Maps with Chromium: the search for the keyword in the place, the
''' results feed scrolled until MaxResults or no more, then each place page, and the business's own
''' website for the email. Only the fields that SelectedFields asks for are read.
''' </summary>
Public Class GoogleMapsScraper
    ''' <summary>
    ''' These links are counted while scrolling, and their href values are the place pages visited
    ''' afterwards.
    ''' </summary>
    Private Const FeedLinks As String = "div[role='feed'] a.hfpxzc"

    Public Shared Function Scrape(settings As SearchSettings, onListing As Action(Of BusinessListing)) As List(Of BusinessListing)
        Dim fields = settings.SelectedFields
        ' For every speed except Custom, the enum's numeric value is used directly as the wait in
        ' milliseconds.
        Dim delay = If(settings.Speed = ScrapingSpeed.Custom, settings.CustomDelayMs, CInt(settings.Speed))
        ' Blank parts are skipped: City "Springfield", State "" and Country "USA" give
        ' "Springfield, USA", so the query becomes "pizza in Springfield, USA".
        Dim place = String.Join(", ", {settings.City, settings.State, settings.Country}.Where(Function(p) Not String.IsNullOrWhiteSpace(p)))
        Dim query = If(place = "", settings.Keyword, $"{settings.Keyword} in {place}")
        Dim results As New List(Of BusinessListing)

        Dim options As New ChromeOptions()
        If settings.IsHeadless Then options.AddArgument("--headless=new")
        options.AddArguments("--no-sandbox", "--window-size=1280,900")
        ' Disposing the driver closes the browser, even when a step inside throws.
        Using driver As New ChromeDriver(options)
            driver.Navigate().GoToUrl($"{GetMapsUrl()}/search/{Uri.EscapeDataString(query)}")
            Thread.Sleep(delay)
            Dim links = driver.FindElements(By.CssSelector(FeedLinks))
            Dim lastCount = -1
            ' Example with 3 results and MaxResults 10: the first check compares 3 with -1 and
            ' scrolls; the count stays at 3, so the next check stops the loop.
            While links.Count < settings.MaxResults AndAlso links.Count <> lastCount
                lastCount = links.Count
                driver.ExecuteScript("var feed = document.querySelector(""div[role='feed']""); if (feed) feed.scrollTop = feed.scrollHeight;")
                Thread.Sleep(delay)
                links = driver.FindElements(By.CssSelector(FeedLinks))
            End While

            ' ToList reads every href before the first navigation, because the link elements
            ' belong to the results page that is left behind. Take drops any links beyond
            ' MaxResults that the last scroll loaded.
            For Each url In links.Take(settings.MaxResults).Select(Function(a) a.GetAttribute("href")).ToList()
                driver.Navigate().GoToUrl(url)
                Thread.Sleep(settings.PerListingDelayMs)
                Dim listing As New BusinessListing()
                If fields.IncludeName Then listing.Name = Read(driver, "h1")
                If fields.IncludeCategory Then listing.Category = Read(driver, "button[jsaction*='category']")
                If fields.IncludeAddress Then listing.Address = Read(driver, "button[data-item-id='address']", "aria-label")
                If fields.IncludePhone Then listing.Phone = Read(driver, "button[data-item-id^='phone']", "aria-label")
                If fields.IncludeRating Then listing.Rating = Read(driver, "div.F7nice span[aria-hidden='true']")
                ' An aria-label such as "128 reviews" becomes "128"; every non-digit is removed,
                ' so "1,234" becomes "1234".
                If fields.IncludeReviews Then listing.ReviewsCount = Regex.Replace(Read(driver, "div.F7nice span[aria-label*='review']", "aria-label"), "\D", "")
                If fields.IncludeHours Then listing.BusinessHours = Read(driver, "div[aria-label*='hours']", "aria-label")
                If fields.IncludeMapsUrl Then listing.MapsUrl = driver.Url
                ' The place URL holds its coordinates as @latitude,longitude
                Dim coordinates = Regex.Match(driver.Url, "@(-?[\d.]+),(-?[\d.]+)")
                If fields.IncludeLatLng AndAlso coordinates.Success Then
                    listing.Latitude = coordinates.Groups(1).Value
                    listing.Longitude = coordinates.Groups(2).Value
                End If
                ' The website is read even when its column is off, because the email step needs
                ' it.
                Dim website = Read(driver, "a[data-item-id='authority']", "href")
                If fields.IncludeWebsite Then listing.Website = website
                ' Visiting the site changes driver.Url, so this must come after every read that
                ' uses the place page. The email is the first match in the site's page source, or
                ' "" when there is none.
                If fields.IncludeEmail AndAlso website <> "" Then
                    driver.Navigate().GoToUrl(website)
                    Thread.Sleep(delay)
                    listing.Email = Regex.Match(driver.PageSource, "[\w.%+-]+@[\w-]+(\.[\w-]+)*\.[A-Za-z]{2,}").Value
                End If
                results.Add(listing)
                ' This is called on the scraper's thread, after the listing has been fully filled.
                onListing(listing)
            Next
        End Using
        Return results
    End Function

    ' The first element's text, or its attribute with any "Label: " before the value left out; "" when absent
    Private Shared Function Read(driver As IWebDriver, css As String, Optional attribute As String = Nothing) As String
        ' FindElements returns an empty collection when nothing matches, whereas FindElement would
        ' throw.
        Dim found = driver.FindElements(By.CssSelector(css))
        If found.Count = 0 Then Return ""
        ' When GetAttribute gives Nothing, it is replaced by "" before trimming.
        Dim value = If(If(attribute Is Nothing, found(0).Text, found(0).GetAttribute(attribute)), "").Trim()
        ' Only aria-label values are cut: "Phone: (555) 010-1234" becomes "(555) 010-1234",
        ' splitting at the first ": ".
        Return If(attribute = "aria-label" AndAlso value.Contains(": "), value.Substring(value.IndexOf(": ") + 2), value)
    End Function
End Class
End Namespace
