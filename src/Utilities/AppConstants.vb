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

    ' Server addresses; the environment variables GXTRACTOR_LICENSE_URL and GXTRACTOR_MAPS_URL replace them
    Public Const LICENSE_SERVER_URL As String = "https://licence.example.com/api/validate" ' Change this to your licence server
    Public Const MAPS_URL As String = "https://www.google.com/maps"

    Public Function GetLicenseServerUrl() As String
        Return If(Environment.GetEnvironmentVariable("GXTRACTOR_LICENSE_URL"), LICENSE_SERVER_URL)
    End Function

    Public Function GetMapsUrl() As String
        Return If(Environment.GetEnvironmentVariable("GXTRACTOR_MAPS_URL"), MAPS_URL)
    End Function
End Module
End Namespace
