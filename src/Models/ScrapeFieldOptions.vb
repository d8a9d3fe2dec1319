' Flags choosing which listing fields to include; all default to on except coordinates and
' business hours.
Namespace Models
Public Class ScrapeFieldOptions
    Public Property IncludeName As Boolean = True
    Public Property IncludePhone As Boolean = True
    Public Property IncludeEmail As Boolean = True
    Public Property IncludeWebsite As Boolean = True
    Public Property IncludeAddress As Boolean = True
    Public Property IncludeCategory As Boolean = True
    Public Property IncludeRating As Boolean = True
    Public Property IncludeReviews As Boolean = True
    ''' <summary>
    ''' One flag covers both latitude and longitude.
    ''' </summary>
    Public Property IncludeLatLng As Boolean = False
    Public Property IncludeHours As Boolean = False
    Public Property IncludeMapsUrl As Boolean = True
End Class
End Namespace
