' Stored license details, which start inactive with empty strings.
Namespace Models
Public Class SavedLicenseConfig
    Public Property LicenseKey As String = ""
    Public Property LastCustomerName As String = ""
    ''' <summary>
    ''' Kept as text, not as a DateTime.
    ''' </summary>
    Public Property LastExpiryDate As String = ""
    Public Property IsActive As Boolean = False
End Class
End Namespace
