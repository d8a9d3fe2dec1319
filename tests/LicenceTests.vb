''' <summary>
''' Checks licence key handling against the stub server, the date formatting, the three-use trial
''' counter, and the hardware id format.
''' </summary>
Public Class LicenceTests
    <Fact>
    Public Async Function VerifyRefusesAnEmptyKeyAndPassesOnTheServersRefusal() As Task
        StubHost.Use()
        Dim empty = Await LicenseService.VerifyLicenseAsync("  ")
        Assert.False(empty.Item1)
        Assert.Equal("License key is required.", empty.Item2)
        ' The padded key is echoed back trimmed in the server's refusal message.
        Dim refused = Await LicenseService.VerifyLicenseAsync(" ABCD-1234 ")
        Assert.False(refused.Item1)
        Assert.Equal("License key 'ABCD-1234' is not recognised for this device.", refused.Item2)
        Assert.Null(refused.Item3)
    End Function

    <Fact>
    Public Sub ResolveDateReadsYyyyMmDd()
        Assert.Equal("31 December 2026", ClsLicence.ResolveDate(20261231))
    End Sub

    <Fact>
    Public Sub TrialAllowsThreeExtractionsThenRefuses()
        ' The remaining count is expected to go 3, 2, 1, so the trial counter must be unused when
        ' this test starts.
        For used = 0 To 2
            Assert.Equal(3 - used, TrialManager.TrialUsesRemaining())
            Assert.True(TrialManager.IsTrialAllowed())
            TrialManager.IncrementTrialCount()
        Next
        Assert.False(TrialManager.IsTrialAllowed())
        Assert.Equal(0, TrialManager.TrialUsesRemaining())
    End Sub

    <Fact>
    Public Sub HardwareIdIsFourGroupsOfHexAndStable()
        Dim id = HardwareInfo.GetHardwareId()
        ' The id is four groups of four uppercase hex digits joined by hyphens, and a second call
        ' gives the same value.
        Assert.Matches("^[0-9A-F]{4}(-[0-9A-F]{4}){3}$", id)
        Assert.Equal(id, HardwareInfo.GetHardwareId())
    End Sub
End Class
