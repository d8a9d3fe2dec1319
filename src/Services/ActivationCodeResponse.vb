' Reply to an activation request: an existence flag, error text and an ActivationCodeModel
' payload.
Imports System.Text.Json.Serialization

Namespace Services
Public Class ActivationCodeResponse
    Public Property IsExsist As Boolean
    Public Property ErrorDescription As String
    Public Property Response As ActivationCodeModel
End Class
End Namespace
