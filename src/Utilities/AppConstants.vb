Imports System

Namespace Utilities
Public Module AppConstants
    ' WhatsApp Support Configuration
    Public Const WHATSAPP_NUMBER As String = "15550100000" ' Change this to your actual support number
    Public Const WHATSAPP_DEFAULT_MESSAGE As String = "Hello! I need help with Gxtractor license."
    
    ' WhatsApp URL Generator
    Public Function GetWhatsAppUrl() As String
        ' Percent-encoding keeps spaces, "!" and other punctuation inside a single query value.
        Dim encodedMessage = Uri.EscapeDataString(WHATSAPP_DEFAULT_MESSAGE)
        Return $"https://wa.me/{WHATSAPP_NUMBER}?text={encodedMessage}"
    End Function
End Module
End Namespace
