' Loads and saves SearchSettings as indented JSON in settings.json, in the same application-data
' folder LicenseService uses. Loading falls back to a new SearchSettings when the file is absent,
' unreadable, malformed or holds JSON null. Saving drops any exception, so callers get no signal
' that a write failed.
Imports System.IO
Imports System.Text.Json
Imports Gxtractor.Models

Namespace Utilities
Public Class AppSettings
    ''' <summary>
    ''' Evaluated once on first use of the class, creating the folder at that point.
    ''' </summary>
    Private Shared ReadOnly SettingsFilePath As String = GetSettingsFilePath()

    ' Get the full path to settings.json in AppData
    Private Shared Function GetSettingsFilePath() As String
        ' Get user's AppData folder
        Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim appFolder = System.IO.Path.Combine(appDataPath, "Gxtractor")
        
        ' Create folder if it doesn't exist
        If Not Directory.Exists(appFolder) Then
            Directory.CreateDirectory(appFolder)
        End If
        
        Return System.IO.Path.Combine(appFolder, "settings.json")
    End Function

    Public Shared Function LoadSettings() As SearchSettings
        Try
            If File.Exists(SettingsFilePath) Then
                Dim json = File.ReadAllText(SettingsFilePath)
                ' Properties absent from the file keep SearchSettings' own defaults, because the
                ' deserializer sets only what the JSON contains.
                Dim settings = JsonSerializer.Deserialize(Of SearchSettings)(json)
                If settings IsNot Nothing Then
                    Return settings
                End If
            End If
        Catch ex As Exception
            ' Ignore errors and return default
        End Try
        Return New SearchSettings()
    End Function

    Public Shared Sub SaveSettings(settings As SearchSettings)
        Try
            Dim options = New JsonSerializerOptions With {
                .WriteIndented = True
            }
            Dim json = JsonSerializer.Serialize(settings, options)
            File.WriteAllText(SettingsFilePath, json)
        Catch ex As Exception
            ' Ignore errors
        End Try
    End Sub
End Class
End Namespace
