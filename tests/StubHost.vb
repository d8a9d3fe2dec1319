Imports System.Threading
Imports GxtractorStubs

' Starts the stand-in server once, for the tests that need it, and points the program at it
Module StubHost
    Private ReadOnly Server As New Lazy(Of Thread)(
        Function()
            Environment.SetEnvironmentVariable("GXTRACTOR_LICENSE_URL", "http://127.0.0.1:18765/licence")
            Environment.SetEnvironmentVariable("GXTRACTOR_MAPS_URL", "http://127.0.0.1:18765/maps")
            Return StubServer.Start(18765)
        End Function)

    Public Sub Use()
        Server.Value.ToString()
    End Sub
End Module
