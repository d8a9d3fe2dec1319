' Inputs for one search run: query, location parts, result cap, browser mode, pacing delays and
' field selection.
Namespace Models
Public Class SearchSettings
    Public Property Keyword As String = ""
    Public Property Country As String = ""
    Public Property State As String = ""
    Public Property City As String = ""
    Public Property MaxResults As Integer = 50
    Public Property IsHeadless As Boolean = True
    Public Property Speed As ScrapingSpeed = ScrapingSpeed.Fast
    Public Property CustomDelayMs As Integer = 200
    Public Property PerListingDelayMs As Integer = 1500
    ''' <summary>
    ''' Each settings object builds its own ScrapeFieldOptions, so two instances never share field
    ''' selections.
    ''' </summary>
    Public Property SelectedFields As New ScrapeFieldOptions()
End Class
End Namespace
