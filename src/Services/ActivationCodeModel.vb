Namespace Services
''' <summary>
''' The licence record the server returns: Status 1 is enabled, ExpiryDate is yyyyMMdd.
''' </summary>
Public Class ActivationCodeModel
    Public Property Status As Integer
    Public Property ExpiryDate As String
    Public Property CustomerName As String
End Class
End Namespace
