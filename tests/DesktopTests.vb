Imports System.Xml.Linq
Imports Mindjet.MindManager.Interop

''' <summary>The Desktop group: create, open, delete and archive a desktop.</summary>
Public Class DesktopTests
    Private ReadOnly _app As Application

    Public Sub New()
        ResetState()
        _app = LoadAddIn()
    End Sub

    Private Function OpenMap(ByVal file As String) As Document
        Return _app.Documents.Open(file)
    End Function

    <Fact>
    Public Sub CreateBuildsTheLinkedDesktopForTheCompany()
        ' CreateDesktop returns the new desktop folder, which every later path in this test is
        ' built from.
        Dim desktop As String = CreateDesktop(_app, "Acme")

        ' Nested folders are written with a backslash and turned into forward slashes before
        ' combining. Each folder name is passed as the assertion message, so a failure names the
        ' folder that is missing.
        For Each folder In {"OQ Procedures", "OQ Work Instructions", "OQ Reports", "OQ Archives\Reports", "OQ Templates\Plans"}
            Assert.True(Directory.Exists(Path.Combine(desktop, folder.Replace("\", "/"))), folder)
        Next
        Assert.True(File.Exists(Path.Combine(desktop, "QMSQP.doc")))
        Dim dashboard As Document = OpenMap(Path.Combine(desktop, "OQ Desktop Dashboard.mmap"))
        ' The central topic holds two lines joined by CR-LF: the map title, then the company name
        ' typed at creation.
        Assert.Equal("Opti-Q Desktop" & vbCrLf & "Acme", dashboard.CentralTopic.Text)
        ' The dashboard links hold bare file names rather than full paths, so each link resolves
        ' against the desktop folder it sits in.
        Assert.Equal("OQ Manual.mmap", TopicNamed(dashboard, "QMS Manual").Hyperlink.Address)
        Assert.Equal("QMSQP.doc", TopicNamed(dashboard, "QMS Policy").Hyperlink.Address)
        Assert.Equal("OQ Reports Dashboard.mmap", TopicNamed(dashboard, "QMS Reports").Hyperlink.Address)
        Dim manual As Document = OpenMap(Path.Combine(desktop, "OQ Manual.mmap"))
        Assert.Equal("QMS Manual" & vbCrLf & "Acme", manual.CentralTopic.Text)
        ' The manual's central topic links back to the dashboard, so the two maps point at each
        ' other.
        Assert.Equal("OQ Desktop Dashboard.mmap", manual.CentralTopic.Hyperlink.Address)
        ' The company name must be placed into the scope note's sentence. The note is read through
        ' TextRTF but compared with plain text.
        Assert.Equal("This manual describes the quality management system of Acme.", TopicNamed(manual, "1 Scope").Notes.TextRTF)
        Dim properties As XElement = XElement.Load(Path.Combine(desktop, "QMS-Properties.xml"))
        ' Only the first five element names are checked, and in this order. The next line shows
        ' that the first two values are the company and the author, and the count fixes the file
        ' at 17 elements.
        Assert.Equal({"CompanyName", "Author", "DateCreated", "DesktopPath", "QGuide"}, properties.Elements().Take(5).Select(Function(e) e.Name.LocalName))
        Assert.Equal({"Acme", "Ann Author"}, properties.Elements().Take(2).Select(Function(e) e.Value))
        Assert.Equal(17, properties.Elements().Count())
        ' Apart from the dashboard and manual opened above, no map may be left among the host's
        ' documents, so a map that Create leaves open fails here.
        Assert.Empty(_app.Documents(False).Cast(Of Document).Where(Function(d) d IsNot dashboard AndAlso d IsNot manual))
    End Sub

    <Fact>
    Public Sub CreateAsksForALocationAndFollowsTheNameTypedAfterBrowsing()
        Dim parent As String = NewFolder()
        ' The form first clicks Create while no location is set, which must raise the "choose
        ' where" message answered by the first OK. Browsing is then cancelled once and completed
        ' once with parent. The name changes to Bolt before the second Create, so the desktop has
        ' to take the name typed last: parent\QMS-Bolt and not QMS-Acme.
        Using answers As New DialogAnswers(Sub(f)
                                               Dim form As ISO_MAPS.frm_create_desktop = CType(f, ISO_MAPS.frm_create_desktop)
                                               form.CoName.Text = "Acme"
                                               form.CreateButton.PerformClick()
                                               form.SaveLocationButton.PerformClick()
                                               form.SaveLocationButton.PerformClick()
                                               form.CoName.Text = "Bolt"
                                               form.CreateButton.PerformClick()
                                           End Sub, DialogAnswers.OK, DialogAnswers.Cancel, DialogAnswers.Folder(parent), DialogAnswers.OK)
            FindCommand(_app, "Create").Execute()
            Assert.Equal("Please choose where to save the desktop.", answers.Messages(0))
        End Using

        ' The stored path is the parent plus "QMS-", the company and a trailing backslash.
        Assert.Equal(parent & "\QMS-Bolt\", Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop").GetValue("Path"))
        Assert.True(File.Exists(Path.Combine(parent, "QMS-Bolt", "OQ Manual.mmap")))
        Assert.False(Directory.Exists(Path.Combine(parent, "QMS-Acme")))
    End Sub

    <Fact>
    Public Sub OpenArchiveAndDeleteRunWithNoDesktopRegistered()
        Using New DialogAnswers(DialogAnswers.Cancel)
            FindCommand(_app, "Open").Execute()
        End Using
        ' Cancelling the folder dialog must neither create the Desktop key nor open a map.
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop"))
        Assert.Equal(0, _app.Documents.Count)

        Dim source As String = NewFolder()
        Dim target As String = NewFolder()
        File.WriteAllText(Path.Combine(source, "a.txt"), "a")
        ' Archive is answered Yes, then the source folder, the target folder and a final OK.
        Using New DialogAnswers(DialogAnswers.Yes, DialogAnswers.Folder(source), DialogAnswers.Folder(target), DialogAnswers.OK)
            FindCommand(_app, "Archive").Execute()
        End Using
        ' With no company registered, the company part of the archive folder name is empty. "QMS-"
        ' + "" + "-Archive" gives "QMS--Archive", where the Acme test below gets
        ' "QMS-Acme-Archive".
        Assert.True(File.Exists(Path.Combine(target, "QMS--Archive", "a.txt")))

        Using answers As New DialogAnswers(DialogAnswers.No)
            FindCommand(_app, "Delete").Execute()
            ' With nothing registered, Delete's first box is the information box, answered No.
            Assert.Equal("OPTi-Q" & Chr(153) & " Information", answers.Captions(0))
        End Using
    End Sub

    <Fact>
    Public Sub OpenStoresThePathOpensTheDashboardAndReadsThePropertiesBack()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        ' Bolt is created after Acme, so opening Acme proves that the registry values come from
        ' the opened folder and not from the last creation.
        Dim other As String = CreateDesktop(_app, "Bolt")
        Using New DialogAnswers(DialogAnswers.Folder(desktop))
            FindCommand(_app, "Open").Execute()
        End Using

        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        Assert.Equal(desktop, key.GetValue("Path"))
        Assert.Equal("Acme", key.GetValue("Company"))
        Assert.Equal(Path.Combine(desktop, "OQ Desktop Dashboard.mmap"), _app.ActiveDocument.FullName)
        ' The desktop view command's check mark must follow the dashboard that Open made active.
        Assert.True(IsChecked(FindCommand(_app, "IMDesktop")))
    End Sub

    <Fact>
    Public Sub OpenOfAFolderWithoutPropertiesKeepsTheRegistry()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        ' Without its properties file the folder can't be read back, which must lead to the
        ' "Error: " message answered by OK.
        File.Delete(Path.Combine(desktop, "QMS-Properties.xml"))
        Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop").SetValue("Company", "Kept")
        Using answers As New DialogAnswers(DialogAnswers.Folder(desktop), DialogAnswers.OK)
            FindCommand(_app, "Open").Execute()
            Assert.StartsWith("Error: ", answers.Messages(0))
        End Using

        ' A failed read must leave the Company value that was set before the Open untouched.
        Assert.Equal("Kept", Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop").GetValue("Company"))
        Assert.NotNull(_app.ActiveDocument)
    End Sub

    <Fact>
    Public Sub DeleteIsOnlyOfferedWithNoMapOpenAndRemovesTheConfirmedFolder()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        Dim delete As Command = FindCommand(_app, "Delete")
        ' Delete is enabled here because no map is open.
        Assert.True(IsEnabled(delete))
        _app.Documents.Open(Path.Combine(desktop, "OQ Manual.mmap")).Close()
        _app.Documents.Open(Path.Combine(desktop, "OQ Manual.mmap"))
        ' With the manual open, Delete must be disabled. The manual is closed again on the next
        ' line so that Delete can run.
        Assert.False(IsEnabled(delete))
        _app.ActiveDocument.Close()

        ' Answering No at the confirmation after choosing the folder must keep the folder. Only
        ' Yes removes it, and the whole Desktop key with it.
        Using New DialogAnswers(DialogAnswers.Folder(desktop), DialogAnswers.No)
            delete.Execute()
        End Using
        Assert.True(Directory.Exists(desktop))
        Using New DialogAnswers(DialogAnswers.Folder(desktop), DialogAnswers.Yes)
            delete.Execute()
        End Using
        Assert.False(Directory.Exists(desktop))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop"))
    End Sub

    <Fact>
    Public Sub DeleteWithNoStoredPathAsksToLocateTheDesktop()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        ' An empty Path value counts as no stored path. Delete must first ask to locate the
        ' desktop (Yes), then take the folder, then confirm (Yes).
        Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop").SetValue("Path", "")
        Using answers As New DialogAnswers(DialogAnswers.Yes, DialogAnswers.Folder(desktop), DialogAnswers.Yes)
            FindCommand(_app, "Delete").Execute()
            Assert.Equal("OPTi-Q" & Chr(153) & " Information", answers.Captions(0))
        End Using
        Assert.False(Directory.Exists(desktop))
    End Sub

    <Fact>
    Public Sub ArchiveCopiesTheDesktopIntoTheCompanysArchiveFolder()
        Dim desktop As String = CreateDesktop(_app, "Acme")
        Dim target As String = NewFolder()
        ' The answers are Yes, the desktop to archive, the folder that receives the archive, and
        ' OK.
        Using New DialogAnswers(DialogAnswers.Yes, DialogAnswers.Folder(desktop), DialogAnswers.Folder(target), DialogAnswers.OK)
            FindCommand(_app, "Archive").Execute()
        End Using

        ' The archive folder is named "QMS-", the company, then "-Archive". Nested folders such as
        ' OQ Archives\Reports must be copied as well.
        Dim archive As String = Path.Combine(target, "QMS-Acme-Archive")
        Assert.True(File.Exists(Path.Combine(archive, "OQ Desktop Dashboard.mmap")))
        Assert.True(File.Exists(Path.Combine(archive, "QMS-Properties.xml")))
        Assert.True(Directory.Exists(Path.Combine(archive, "OQ Archives", "Reports")))
    End Sub

End Class
