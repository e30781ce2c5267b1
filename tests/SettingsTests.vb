Imports System.Xml.Linq
Imports Mindjet.MindManager.Interop

''' <summary>The Quick Guide toggle and Settings in the About drop-down.</summary>
Public Class SettingsTests
    Private ReadOnly _app As Application

    Public Sub New()
        ResetState()
        _app = LoadAddIn()
    End Sub

    Private Shared Function Properties(ByVal desktop As String, ByVal name As String) As String
        ' Returns the text of one top-level element of the desktop's properties file. A missing
        ' element makes Element return Nothing, so .Value throws.
        Return XElement.Load(Path.Combine(desktop, "QMS-Properties.xml")).Element(name).Value
    End Function

    <Fact>
    Public Sub QuickGuideToggleHidesAndShowsTheGuideTopics()
        CreateDesktop(_app, "Acme")
        Dim toggle As Command = FindCommand(_app, "_cOqupdateCmd2")
        FindCommand(_app, "IMDesktop").Execute()
        ' The guide topics are the dashboard's callout, summary and floating topics; exactly three
        ' are expected.
        Dim guide = _app.ActiveDocument.Range(MmRange.mmRangeAllTopics).Where(Function(t) t.IsCalloutTopic Or t.IsSummaryTopic Or t.IsFloatingTopic).ToList()
        Assert.Equal(3, guide.Count)
        Assert.True(IsEnabled(toggle))

        toggle.Execute()
        ' Toggling hides only the guide topics; ordinary topics such as QMS Manual stay visible.
        Assert.All(guide, Sub(t) Assert.True(t.Filtered))
        Assert.False(TopicNamed(_app.ActiveDocument, "QMS Manual").Filtered)
        ' The state is kept in the registry as the strings "0" and "1", and the second toggle
        ' restores it.
        Assert.Equal("0", Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop").GetValue("QGuide"))
        toggle.Execute()
        Assert.All(guide, Sub(t) Assert.False(t.Filtered))
        Assert.Equal("1", Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop").GetValue("QGuide"))
    End Sub

    <Fact>
    Public Sub SettingsStoresTheCustomPathsAndRelinksTheDashboard()
        Dim settings As Command = FindCommand(_app, "_cOqupdateCmd3")
        ' Settings stays disabled until a desktop exists.
        Assert.False(IsEnabled(settings))
        Dim desktop As String = CreateDesktop(_app, "Acme")
        Assert.True(IsEnabled(settings))
        Dim manual As String = Path.Combine(desktop, "Other Manual.mmap")
        Using New DialogAnswers(Sub(f)
                                    Dim form As ISO_MAPS.frm_settings = CType(f, ISO_MAPS.frm_settings)
                                    ' The manual field starts empty, so no custom manual path is
                                    ' set yet.
                                    Assert.Equal("", form.ManualPath.Text)
                                    form.ManualPath.Text = manual
                                    form.PolicyPath.Text = Path.Combine(desktop, "Policy.pdf")
                                    form.UpdateButton.PerformClick()
                                End Sub, DialogAnswers.Yes)
            settings.Execute()
        End Using

        ' Update, confirmed with Yes, must write the new path both to the Custom registry key and
        ' to cQualityManualPath in the properties file, without touching CompanyName.
        Assert.Equal(manual, Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Custom").GetValue("QualityManual"))
        Assert.Equal(manual, Properties(desktop, "cQualityManualPath"))
        Assert.Equal("Acme", Properties(desktop, "CompanyName"))
        Dim dashboard As Document = _app.Documents.Open(Path.Combine(desktop, "OQ Desktop Dashboard.mmap"))
        ' The dashboard links for the manual and the policy take the full custom paths, while the
        ' untouched organisation link keeps its bare file name.
        Assert.Equal(manual, TopicNamed(dashboard, "QMS Manual").Hyperlink.Address)
        Assert.Equal(Path.Combine(desktop, "Policy.pdf"), TopicNamed(dashboard, "QMS Policy").Hyperlink.Address)
        Assert.Equal("OQ Org Chart.mmap", TopicNamed(dashboard, "QMS Organisation").Hyperlink.Address)
    End Sub

    <Fact>
    Public Sub ResetToDefaultsPutsTheDefaultPathsBack()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom").SetValue("QualityManual", "elsewhere.mmap")
        ' Reset is confirmed with Yes and its closing message answered with OK.
        Using New DialogAnswers(Sub(f) CType(f, ISO_MAPS.frm_settings).ResetButton.PerformClick(), DialogAnswers.Yes, DialogAnswers.OK)
            FindCommand(_app, "_cOqupdateCmd3").Execute()
        End Using

        Dim defaults As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Default")
        Dim custom As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Custom")
        For Each name In {"QualityManual", "QualityPolicy", "QualityOrganisation"}
            ' Each of the three Custom values must equal the matching Default one, and the
            ' properties file must follow the manual's default.
            Assert.Equal(defaults.GetValue(name), custom.GetValue(name))
        Next
        Assert.Equal(defaults.GetValue("QualityManual"), Properties(desktop, "cQualityManualPath"))
    End Sub

End Class
