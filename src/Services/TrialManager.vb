' Keeps a per-user usage counter in the current-user registry hive and compares it against a limit
' of three. Reads treat a missing key, missing value or any error as zero. IncrementTrialCount
' creates the key if needed and writes the count back as a DWORD, ignoring failures.
Imports Microsoft.Win32

Namespace Services
Public Module TrialManager
    Private Const REG_ROOT As String = "Software\Evvidex\Gxtractor"
    Private Const REG_KEY As String = "AppUsageMetric_v1"
    Private Const TRIAL_LIMIT As Integer = 3

    Public Function GetTrialCount() As Integer
        Try
            Using key = Registry.CurrentUser.OpenSubKey(REG_ROOT, False)
                If key Is Nothing Then Return 0
                Dim val = key.GetValue(REG_KEY, 0)
                ' CInt throws if the stored value is not numeric; the Catch then reports zero.
                Return CInt(val)
            End Using
        Catch
            Return 0
        End Try
    End Function

    Public Sub IncrementTrialCount()
        Try
            Using key = Registry.CurrentUser.CreateSubKey(REG_ROOT, True)
                If key IsNot Nothing Then
                    Dim current = CInt(key.GetValue(REG_KEY, 0))
                    key.SetValue(REG_KEY, current + 1, RegistryValueKind.DWord)
                End If
            End Using
        Catch
        End Try
    End Sub

    Public Function IsTrialAllowed() As Boolean
        Return GetTrialCount() < TRIAL_LIMIT
    End Function

    Public Function TrialUsesRemaining() As Integer
        Return Math.Max(0, TRIAL_LIMIT - GetTrialCount())
    End Function
End Module
End Namespace
