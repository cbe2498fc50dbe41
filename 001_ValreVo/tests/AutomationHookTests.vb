Imports ValreVo

Public Class AutomationHookTests

    <Fact>
    Public Sub CreatingTheHookWithoutAnInstallationFails()
        ' With no Renvonix installation in the registry the hook cannot find the API and the
        ' error reaches the caller, which then runs without the CAD link.
        Assert.ThrowsAny(Of Exception)(Function() New AutomationHook())
    End Sub

    <Fact>
    Public Sub VersionStringsParseIntoFourNumbers()
        Assert.Equal(New Integer() {10, 2, 0, 17}, AutomationHook.parseVersionString("10.2.0.17"))
        Assert.Empty(AutomationHook.parseVersionString("10.2.17"))
        Assert.Empty(AutomationHook.parseVersionString("10.2.x.17"))
    End Sub

End Class
