' Holds one extracted business record, with every value kept as text that defaults to empty.
Namespace Models
Public Class BusinessListing
    ''' <summary>
    ''' Each new instance gets its own GUID string, so listings with identical data stay distinct.
    ''' </summary>
    Public Property Id As String = Guid.NewGuid.ToString()
    Public Property Name As String = ""
    Public Property Phone As String = ""
    Public Property Email As String = ""
    Public Property Website As String = ""
    Public Property Address As String = ""
    Public Property Category As String = ""
    Public Property Rating As String = ""
    Public Property ReviewsCount As String = ""
    Public Property Latitude As String = ""
    Public Property Longitude As String = ""
    Public Property BusinessHours As String = ""
    Public Property MapsUrl As String = ""
    ''' <summary>
    ''' Taken in local time when the object is constructed, not when the other values are filled in.
    ''' </summary>
    Public Property ExtractedAt As DateTime = DateTime.Now
End Class
End Namespace
