Imports Extensibility
Imports Mindjet.MindManager.Interop

''' <summary>Loading the add-in into the host, and unloading it.</summary>
Public Class LoadTests

    Public Sub New()
        ' Only the state is reset here; each test loads the add-in itself because some of them
        ' need the Connect instance.
        ResetState()
    End Sub

    <Fact>
    Public Sub FirstRunCreatesATrialAndBuildsOneTabWithThreeGroups()
        Dim app As Application = LoadAddIn()

        Assert.True(ISO_MAPS.OOptions.License.HasUsableLicense)
        Assert.Equal(ISO_MAPS.ClsLicense.EnumKeyRole.KrTrial, ISO_MAPS.OOptions.License.KeyRole)
        ' After ResetState the first load must start a 15-day trial.
        Assert.Equal(15, ISO_MAPS.OOptions.License.DaysLeft)
        Dim tab As RibbonTab = Assert.Single(app.Ribbon.Tabs)
        Assert.Equal({"OPTi-Q " & ISO_MAPS.MFirstInstallOrUpdate.Version(), "Desktop", "Documents"}, tab.Groups.Select(Function(g) g.Caption))
        ' The three groups hold 1, 4 and 19 controls. The first group's only control carries five
        ' controls of its own.
        Assert.Equal({1, 4, 19}, tab.Groups.Select(Function(g) g.GroupControls.Count))
        Assert.Equal(5, tab.Groups(0).GroupControls(0).Controls.Count)
    End Sub

    <Fact>
    Public Sub StartupCompleteStampsTheInstallOnTheFirstRunOnly()
        Dim addin As ISO_MAPS.Connect = Nothing
        ' LoadAddIn hands back the Connect instance through addin, so the test can call its events
        ' directly.
        LoadAddIn(addin)
        addin.OnStartupComplete(Nothing)

        Dim settings As ISO_MAPS.My.MySettings = ISO_MAPS.My.MySettings.Default
        Dim stamped As String = settings.settOQFirstInstall
        Assert.NotEqual("", stamped)
        Assert.Equal(ISO_MAPS.MFirstInstallOrUpdate.Version(), settings.settOQVersion)
        Assert.InRange(settings.settOQLastUpdateDate, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
        ' The update date is moved back three days. The second call must keep the first-install
        ' stamp and must not refresh that date, which stays older than two days.
        settings.settOQLastUpdateDate = Date.UtcNow.AddDays(-3)
        addin.OnStartupComplete(Nothing)
        Assert.Equal(stamped, settings.settOQFirstInstall)
        Assert.True(settings.settOQLastUpdateDate < Date.UtcNow.AddDays(-2))
    End Sub

    <Fact>
    Public Sub UnloadDropsTheHostAfterALicensedAndAnUnlicensedConnection()
        Dim addin As ISO_MAPS.Connect = Nothing
        LoadAddIn(addin)
        ' An empty key makes the first disconnection an unlicensed one.
        ISO_MAPS.OOptions.License.KeyText = ""
        ' The ribbons release their commands with ReleaseComObject, which refuses objects that
        ' are not COM objects, as everything is here.
        Dim raised As ArgumentException = Assert.Throws(Of ArgumentException)(Sub() addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing))
        Assert.Contains("ReleaseComObject", raised.StackTrace)
        ' Even though the disconnection throws, the shared host reference must already be cleared.
        Assert.Null(ISO_MAPS.Connect.applicationObject)

        LoadAddIn(addin)
        ' After a fresh load, the licensed disconnection must complete without an exception and
        ' also clear the host reference.
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Assert.Null(ISO_MAPS.Connect.applicationObject)
    End Sub

End Class
