Imports Mindjet.MindManager.Interop

''' <summary>Job 1 and 18: loading the add-in into the host, and unloading it.</summary>
Public Class LoadTests

    Public Sub New()
        ResetState()
    End Sub

    <Fact>
    Public Sub FirstRunCreatesATrialAndBuildsOneTabWithThreeGroups()
        Dim app As Application = LoadAddIn()

        Assert.True(ISO_MAPS.OOptions.License.HasUsableLicense)
        Assert.Equal(ISO_MAPS.ClsLicense.EnumKeyRole.KrTrial, ISO_MAPS.OOptions.License.KeyRole)
        Assert.Equal(15, ISO_MAPS.OOptions.License.DaysLeft)
        Dim tab As RibbonTab = Assert.Single(app.Ribbon.Tabs)
        Assert.Equal({"OPTi-Q " & ISO_MAPS.MFirstInstallOrUpdate.Version(), "Desktop", "Documents"}, tab.Groups.Select(Function(g) g.Caption))
        Assert.Equal({1, 4, 19}, tab.Groups.Select(Function(g) g.GroupControls.Count))
        Assert.Equal(5, tab.Groups(0).GroupControls(0).Controls.Count)
    End Sub

End Class
