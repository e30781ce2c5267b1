Imports Mindjet.MindManager.Interop

''' <summary>The Documents group, on a desktop made with Create.</summary>
Public Class DocumentsTests
    Private ReadOnly _app As Application
    Private ReadOnly _desktop As String
    ''' <summary>
    ''' The date is taken once, when the instance is built, in the dd-MMM-yyyy form expected as the
    ''' suffix of archived file names.
    ''' </summary>
    Private ReadOnly _today As String = Date.Now.ToString("dd-MMM-yyyy")

    Public Sub New()
        ResetState()
        _app = LoadAddIn()
        ' Each test gets a freshly created Acme desktop as well as a freshly loaded host.
        _desktop = CreateDesktop(_app, "Acme")
    End Sub

    ''' <summary>
    ''' Runs a command and returns whatever map is active afterwards, which for a view command is
    ''' the map it opened.
    ''' </summary>
    Private Function Click(ByVal command As String) As Document
        FindCommand(_app, command).Execute()
        Return _app.ActiveDocument
    End Function

    ''' <summary>
    ''' Writes a source file into the desktop's OQ Templates folder. The content lets a test tell
    ''' later which file was copied where.
    ''' </summary>
    Private Function Source(ByVal name As String, ByVal content As String) As String
        Dim file As String = Path.Combine(_desktop, "OQ Templates", name)
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    ''' <summary>Answers an Add dialog: number, title and source, then OK.</summary>
    Private Shared Function Fill(ByVal prefix As String, ByVal title As String, ByVal file As String) As Action(Of Form)
        ' Fills every field and clicks OK. The returned action can be run more than once against
        ' the same dialog, as the Add test does.
        Return Sub(f)
                   Dim dialog As ISO_MAPS.frmDocumentDialog = CType(f, ISO_MAPS.frmDocumentDialog)
                   dialog.txtPrefix.Text = prefix
                   dialog.txtTitle.Text = title
                   dialog.txtSource.Text = file
                   dialog.btnOK.PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Opens a dashboard, selects the parent topic, then adds title.doc (whose content is the
    ''' title) and returns the topic named prefix-title. For example, ("IMReports", …, "Internal
    ''' Audits", "RP01", "Audit") writes OQ Templates\Audit.doc and expects topic RP01-Audit.
    ''' </summary>
    Private Function AddDocument(ByVal dashboard As String, ByVal add As String, ByVal under As String, ByVal prefix As String, ByVal title As String) As Topic
        Dim doc As Document = Click(dashboard)
        ' The selection is set before Execute because the add command acts on the primary topic.
        doc.Selection.PrimaryTopic = TopicNamed(doc, under)
        Using New DialogAnswers(Fill(prefix, title, Source(title & ".doc", title)))
            FindCommand(_app, add).Execute()
        End Using
        Return TopicNamed(doc, prefix & "-" & title)
    End Function

    <Fact>
    Public Sub ViewButtonsOpenTheirMapsAndTheCheckFollowsTheActiveMap()
        Assert.Equal(Path.Combine(_desktop, "OQ Manual.mmap"), Click("IMqualityManual").FullName)
        Assert.True(IsChecked(FindCommand(_app, "IMqualityManual")))
        Assert.Equal(Path.Combine(_desktop, "OQ Org Chart.mmap"), Click("IMqualityOrg").FullName)
        Assert.Equal(Path.Combine(_desktop, "OQ Procedures Dashboard.mmap"), Click("IMqualityProcedures").FullName)
        Assert.Equal(Path.Combine(_desktop, "OQ Work Instructions Dashboard.mmap"), Click("IMqualityWorkInstructions").FullName)
        Assert.Equal(Path.Combine(_desktop, "OQ Reports Dashboard.mmap"), Click("IMReports").FullName)
        Assert.True(IsChecked(FindCommand(_app, "IMReports")))
        ' Opening the reports map must clear the manual's check, so only the view of the active
        ' map stays checked.
        Assert.False(IsChecked(FindCommand(_app, "IMqualityManual")))
        Assert.Equal(Path.Combine(_desktop, "OQ Desktop Dashboard.mmap"), Click("IMDesktop").FullName)
        Assert.True(IsChecked(FindCommand(_app, "IMDesktop")))
        ' The policy is a document, handed to the shell, which Mono here does not have.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() Click("IMqualityPolicy"))
        Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop").SetValue("Path", "")
        ' With an empty desktop path the policy button must be disabled.
        Assert.False(IsEnabled(FindCommand(_app, "IMqualityPolicy")))
    End Sub

    <Fact>
    Public Sub ACustomManualPathOpensThatMapAndHandsAnyOtherFileToTheShell()
        ' A custom QualityManual value overrides the default target of the manual button.
        Dim custom As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
        custom.SetValue("QualityManual", Path.Combine(_desktop, "OQ Org Chart.mmap"))
        Assert.Equal(Path.Combine(_desktop, "OQ Org Chart.mmap"), Click("IMqualityManual").FullName)

        ' A target that is not a map must go to the shell, which raises the same exception as the
        ' policy button above.
        custom.SetValue("QualityManual", Path.Combine(_desktop, "QMSQP.doc"))
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() Click("IMqualityManual"))
    End Sub

    <Fact>
    Public Sub AddIsOfferedOnAnUnlinkedSubTopicAndLinksTheCopiedProcedure()
        Dim doc As Document = Click("IMqualityProcedures")
        Dim add As Command = FindCommand(_app, "IMqualityProceduresAdd")
        doc.Selection.PrimaryTopic = TopicNamed(doc, "Procedures")
        ' The dashboard's top "Procedures" topic must not offer Add; a sub-topic such as
        ' Management does.
        Assert.False(IsEnabled(add))
        doc.Selection.PrimaryTopic = TopicNamed(doc, "Management")
        Assert.True(IsEnabled(add))
        Dim file As String = Source("SOP.doc", "purchasing")
        Dim keptOpen As Boolean
        ' The first fill leaves the title empty, so OK must keep the form open (recorded in
        ' keptOpen) and raise a message answered by OK. The second fill completes the add.
        Using answers As New DialogAnswers(Sub(f)
                                               Fill("QP01", "", file)(f)
                                               keptOpen = f.Visible
                                               Fill("QP01", "Purchasing", file)(f)
                                           End Sub, DialogAnswers.OK)
            add.Execute()
            Assert.Equal(2, answers.Captions.Count)
        End Using
        Assert.True(keptOpen)

        Dim topic As Topic = TopicNamed(doc, "QP01-Purchasing")
        ' The link starts with a backslash and is relative to the desktop. The file is renamed to
        ' prefix-title while keeping the source's extension, so SOP.doc becomes
        ' QP01-Purchasing.doc with the same content.
        Assert.Equal("\OQ Procedures\QP01-Purchasing.doc", topic.Hyperlink.Address)
        Assert.Equal("purchasing", IO.File.ReadAllText(Path.Combine(_desktop, "OQ Procedures", "QP01-Purchasing.doc")))
        doc.Selection.PrimaryTopic = topic
        ' Once a topic is linked, Add must no longer be offered on it.
        Assert.False(IsEnabled(add))
    End Sub

    <Fact>
    Public Sub AddedWorkInstructionsAndReportsGoToTheirOwnFolders()
        ' Work instructions and reports follow the same naming, each in its own folder: WI01 under
        ' OQ Work Instructions, RP01 under OQ Reports.
        Assert.Equal("\OQ Work Instructions\WI01-Inspection.doc", AddDocument("IMqualityWorkInstructions", "IMqualityWorkInstructionsAdd", "Production", "WI01", "Inspection").Hyperlink.Address)
        Assert.Equal("\OQ Reports\RP01-Audit.doc", AddDocument("IMReports", "IMqualityReportsAdd", "Internal Audits", "RP01", "Audit").Hyperlink.Address)
        Assert.True(File.Exists(Path.Combine(_desktop, "OQ Work Instructions", "WI01-Inspection.doc")))
        Assert.True(File.Exists(Path.Combine(_desktop, "OQ Reports", "RP01-Audit.doc")))
    End Sub

    <Fact>
    Public Sub UpdateArchivesTheOldProcedureAndLinksTheReplacement()
        Dim topic As Topic = AddDocument("IMqualityProcedures", "IMqualityProceduresAdd", "Management", "QP01", "Purchasing")
        _app.ActiveDocument.Selection.PrimaryTopic = topic
        Dim replacement As String = Source("SOP2.docx", "new purchasing")
        ' Only the source is changed; prefix and title stay as the dialog shows them, which the
        ' QP01-Purchasing.docx name below depends on.
        Using New DialogAnswers(Sub(f)
                                    CType(f, ISO_MAPS.frmDocumentDialog).txtSource.Text = replacement
                                    CType(f, ISO_MAPS.frmDocumentDialog).btnOK.PerformClick()
                                End Sub, DialogAnswers.OK)
            FindCommand(_app, "IMqualityProceduresUpdate").Execute()
        End Using

        ' The link takes the replacement's extension, so .doc becomes .docx.
        Assert.Equal("\OQ Procedures\QP01-Purchasing.docx", topic.Hyperlink.Address)
        Assert.Equal("new purchasing", File.ReadAllText(Path.Combine(_desktop, "OQ Procedures", "QP01-Purchasing.docx")))
        Assert.False(File.Exists(Path.Combine(_desktop, "OQ Procedures", "QP01-Purchasing.doc")))
        ' The old file moves to OQ Archives\Procedures with "-" and the date before its extension,
        ' for example QP01-Purchasing-<dd-MMM-yyyy>.doc. "Purchasing" is the content AddDocument
        ' wrote.
        Assert.Equal("Purchasing", File.ReadAllText(Path.Combine(_desktop, "OQ Archives", "Procedures", "QP01-Purchasing-" & _today & ".doc")))
    End Sub

    <Fact>
    Public Sub ArchiveMovesTheReportIntoTheArchiveAndRemovesItsTopic()
        Dim topic As Topic = AddDocument("IMReports", "IMqualityReportsAdd", "Internal Audits", "RP01", "Audit")
        _app.ActiveDocument.Selection.PrimaryTopic = topic
        Using New DialogAnswers(DialogAnswers.OK)
            ' Remove needs only the OK answer; the report moves to OQ Archives\Reports with the
            ' date suffix and its topic is deleted.
            FindCommand(_app, "IMqualityReportsRemove").Execute()
        End Using

        Assert.False(File.Exists(Path.Combine(_desktop, "OQ Reports", "RP01-Audit.doc")))
        Assert.True(File.Exists(Path.Combine(_desktop, "OQ Archives", "Reports", "RP01-Audit-" & _today & ".doc")))
        Assert.DoesNotContain(_app.ActiveDocument.Range(MmRange.mmRangeAllTopics), Function(t) t.Text = "RP01-Audit")
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheConfirmedDocumentAndItsTopic()
        Dim topic As Topic = AddDocument("IMqualityProcedures", "IMqualityProceduresAdd", "Management", "QP01", "Purchasing")
        _app.ActiveDocument.Selection.PrimaryTopic = topic
        ' Answering No must leave the file in place; the second run with Yes removes both the file
        ' and its topic.
        Using New DialogAnswers(DialogAnswers.No)
            FindCommand(_app, "IMqualityProceduresDelete").Execute()
        End Using
        Assert.True(File.Exists(Path.Combine(_desktop, "OQ Procedures", "QP01-Purchasing.doc")))
        Using New DialogAnswers(DialogAnswers.Yes)
            FindCommand(_app, "IMqualityProceduresDelete").Execute()
        End Using

        Assert.False(File.Exists(Path.Combine(_desktop, "OQ Procedures", "QP01-Purchasing.doc")))
        Assert.DoesNotContain(_app.ActiveDocument.Range(MmRange.mmRangeAllTopics), Function(t) t.Text = "QP01-Purchasing")
    End Sub

    <Fact>
    Public Sub DeleteFindsTheDocumentWhenNoOtherButtonWasClicked()
        For Each dashboard In {"Procedures", "Work Instructions"}
            ' A freshly loaded host, with the topic and link built by hand, means Delete has to
            ' work from the hyperlink alone, with no state left by an earlier Add or view command.
            Dim app As Application = LoadAddIn()
            Dim doc As Document = app.Documents.Open(Path.Combine(_desktop, "OQ " & dashboard & " Dashboard.mmap"))
            Dim topic As Topic = doc.CentralTopic.SubTopics(0).AddSubTopic("X01-Old")
            topic.CreateHyperlink("\OQ " & dashboard & "\X01-Old.doc")
            File.WriteAllText(Path.Combine(_desktop, "OQ " & dashboard, "X01-Old.doc"), "old")
            doc.Selection.PrimaryTopic = topic
            Using New DialogAnswers(DialogAnswers.Yes)
                FindCommand(app, If(dashboard = "Procedures", "IMqualityProceduresDelete", "IMqualityWorkInstructionsDelete")).Execute()
            End Using
            Assert.False(File.Exists(Path.Combine(_desktop, "OQ " & dashboard, "X01-Old.doc")), dashboard)
        Next
    End Sub

    <Fact>
    Public Sub DeleteRefusesALinkOutsideTheDesktopFolder()
        Dim outside As String = Path.Combine(NewFolder(), "keep.doc")
        File.WriteAllText(outside, "keep")
        Dim doc As Document = Click("IMReports")
        Dim topic As Topic = TopicNamed(doc, "Internal Audits").AddSubTopic("RP09-Outside")
        ' The link climbs out of the desktop folder and into the new folder that holds keep.doc.
        topic.CreateHyperlink("\..\..\" & Path.GetFileName(Path.GetDirectoryName(outside)) & "\keep.doc")
        doc.Selection.PrimaryTopic = topic
        ' After confirming with Yes, Delete must refuse with an information box (the second
        ' caption, answered OK), leaving both the file and the topic.
        Using answers As New DialogAnswers(DialogAnswers.Yes, DialogAnswers.OK)
            FindCommand(_app, "IMqualityReportsDelete").Execute()
            Assert.Equal("OPTi-Q" & Chr(153) & " Information", answers.Captions(1))
        End Using

        Assert.True(File.Exists(outside))
        Assert.Contains(topic, doc.Range(MmRange.mmRangeAllTopics))
    End Sub

End Class
