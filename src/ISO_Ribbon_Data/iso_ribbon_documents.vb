' Adds a ribbon tab with a Documents group to the host mind-mapping application and handles the
' UpdateState and Click events of the command buttons in that group. The UpdateState handlers set
' enablement from a desktop folder path stored in the current user's registry. For add, update and
' delete commands they also check the active map's central topic title and the selected topic's
' level and hyperlink. The Click handlers open dashboard maps or documents from that folder, or
' they add, replace, archive or delete hyperlinked files together with their topics. Add and
' update read values that their dialog is expected to leave in a temporary registry key. Before a
' linked file is replaced, archived or deleted, IsInsideFolder checks that its resolved path lies
' under the desktop folder. Dispose releases the COM objects this class holds.
Imports Mindjet.MindManager.Interop

Namespace ISO_Ribbon_Data
''' <summary>
''' Owns the command objects it creates through the application passed to the constructor. It keeps
''' them alive in WithEvents fields so their events keep reaching the handlers below, and it frees
''' them only in Dispose.
''' </summary>
Class iso_ribbon_documents
    Implements IDisposable

    ''' <summary>
    ''' Host application used for every document, selection and command call. Dispose releases it,
    ''' so this instance must not handle events afterwards.
    ''' </summary>
    Private m_app As Mindjet.MindManager.Interop.Application
    ''' <summary>
    ''' Base folder for button icons, built from the Program Files folder of the running process;
    ''' each command appends "\Application Icons\" and a file name to it.
    ''' </summary>
    Dim IMresource As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Example Systems\OPTi-Q\Opti-Q Data\Resources"
    ''' <summary>
    ''' Shared by the click handlers. Each handler reads the registry into this field again before
    ''' using it, so no handler relies on a value left by an earlier call.
    ''' </summary>
    Dim DesktopPath As String
    ''' <summary>
    ''' Custom document path read by the manual, policy and organisation click handlers; it is
    ''' overwritten on each of those clicks.
    ''' </summary>
    Dim CustomPath As String
    ''' <summary>
    ''' Most recently opened dashboard or map; each open handler replaces it before it activates and
    ''' zooms the map.
    ''' </summary>
    Dim cDoc As Document


    ''' <summary>
    ''' Each WithEvents command field is bound to its UpdateState and Click handlers through the
    ''' Handles clauses below; the field must hold the object returned by Commands.Add for those
    ''' handlers to run.
    ''' </summary>
    Private WithEvents IMqualityManual As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityPolicy As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityOrg As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityProcedures As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityWorkInstructions As Mindjet.MindManager.Interop.Command

    Private WithEvents IMDesktop As Mindjet.MindManager.Interop.Command

    Private WithEvents IMReports As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityProceduresAdd As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityProceduresUpdate As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityProceduresDelete As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityWorkInstructionsAdd As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityWorkInstructionsUpdate As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityWorkInstructionsDelete As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityReportsAdd As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityReportsArchive As Mindjet.MindManager.Interop.Command

    Private WithEvents IMqualityReportsDelete As Mindjet.MindManager.Interop.Command


    ''' <summary>
    ''' Creates the ribbon tab and the Documents group, then creates, configures and places every
    ''' command. The nineteen positions given to AddButton and AddSeparator, 0 through 18, are each
    ''' used once, so the numbers alone fix the layout order.
    ''' </summary>
    Public Sub New(ByVal app As Mindjet.MindManager.Interop.Application)
        m_app = app
        Try

            'Create a custom ribbon
            Dim ribbon As Mindjet.MindManager.Interop.RibbonTab = Ribbons.CreateRibbon(m_app, "OPTi-Q" & Chr(153), "urn:ISO_Map_Ribbon")

            'Create a custom group
            Dim group As Mindjet.MindManager.Interop.RibbonGroup = _
            Ribbons.CreateGroupTab(ribbon, "Documents", "urn:ISO_Map_Ribbon_Tab_Documents")

            ' Every command is added under the same first argument and a distinct second id, then
            ' gets an image, a tooltip and a caption before it is placed in the group at an
            ' explicit position.
            Me.IMqualityReportsDelete = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityReportsDelete")
            ' Add, update, archive and delete commands set ImagePath, while the view commands set
            ' LargeImagePath.
            Me.IMqualityReportsDelete.ImagePath = Me.IMresource & "\Application Icons\Delete.png"
            Me.IMqualityReportsDelete.BasicCommand = True
            ' Each tooltip joins two texts with a line feed: a description of the action, then the
            ' name of the document family it belongs to.
            Me.IMqualityReportsDelete.ToolTip = "Delete an existing OPTi-Q" & Chr(153) & " Report" & vbLf & "OPTi-Q" & Chr(153) & " Reports"
            Me.IMqualityReportsDelete.Caption = "Delete"
            group.GroupControls.AddButton(Me.IMqualityReportsDelete, 0)

            ' The desktop view button sits at position 1, between the reports delete button at 0
            ' and the manual button at 2.
            Me.IMDesktop = m_app.Commands.Add("ISO_MAPS.Connect", "IMDesktop")
            Me.IMDesktop.LargeImagePath = Me.IMresource & "\Application Icons\Desktop.png"
            Me.IMDesktop.BasicCommand = True
            Me.IMDesktop.ToolTip = "View the OPTi-Q" & Chr(153) & " Desktop" & vbLf & "OPTi-Q" & Chr(153) & " Desktop"
            Me.IMDesktop.Caption = "Desktop"
            group.GroupControls.AddButton(Me.IMDesktop, 1)

            Me.IMqualityManual = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityManual")
            Me.IMqualityManual.LargeImagePath = Me.IMresource & "\Application Icons\Manual.png"
            Me.IMqualityManual.BasicCommand = True
            Me.IMqualityManual.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Quality Manual" & vbLf & "OPTi-Q" & Chr(153) & " Quality Manual"
            Me.IMqualityManual.Caption = "Manual"
            group.GroupControls.AddButton(Me.IMqualityManual, 2)

            Me.IMqualityPolicy = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityPolicy")
            Me.IMqualityPolicy.LargeImagePath = Me.IMresource & "\Application Icons\Policy.png"
            Me.IMqualityPolicy.BasicCommand = True
            Me.IMqualityPolicy.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Quality Policy" & vbLf & "OPTi-Q" & Chr(153) & " Quality Policy"
            Me.IMqualityPolicy.Caption = "Policy"
            group.GroupControls.AddButton(Me.IMqualityPolicy, 3)

            Me.IMqualityOrg = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityOrg")
            Me.IMqualityOrg.LargeImagePath = Me.IMresource & "\Application Icons\Organisation.png"
            Me.IMqualityOrg.BasicCommand = True
            Me.IMqualityOrg.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Qualty Organistion Chart" & vbLf & "OPTi-Q" & Chr(153) & " Quality Organisation"
            Me.IMqualityOrg.Caption = "Organisation Chart"
            group.GroupControls.AddButton(Me.IMqualityOrg, 4)

            ' Separator at position 5 ends the run of single-document buttons (desktop, manual,
            ' policy, organisation) before the procedures buttons.
            group.GroupControls.AddSeparator(5)

            ' The Procedures view button opens a dashboard map; the Add, Update and Delete buttons
            ' after it act on the selected topic of a map whose central title contains
            ' "Procedure".
            Me.IMqualityProcedures = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityProcedures")
            Me.IMqualityProcedures.LargeImagePath = Me.IMresource & "\Application Icons\Procedures.png"
            Me.IMqualityProcedures.BasicCommand = True
            Me.IMqualityProcedures.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Quality Procedures" & vbLf & "OPTi-Q" & Chr(153) & " Quality Procedures"
            Me.IMqualityProcedures.Caption = "Procedures"
            group.GroupControls.AddButton(Me.IMqualityProcedures, 6)

            Me.IMqualityProceduresAdd = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityProceduresAdd")
            Me.IMqualityProceduresAdd.ImagePath = Me.IMresource & "\Application Icons\Add.png"
            Me.IMqualityProceduresAdd.BasicCommand = True
            Me.IMqualityProceduresAdd.ToolTip = "Create a new OPTi-Q" & Chr(153) & " procedure" & vbLf & "OPTi-Q" & Chr(153) & " Quality Procedures"
            Me.IMqualityProceduresAdd.Caption = "Add"
            group.GroupControls.AddButton(Me.IMqualityProceduresAdd, 7)

            Me.IMqualityProceduresUpdate = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityProceduresUpdate")
            Me.IMqualityProceduresUpdate.ImagePath = Me.IMresource & "\Application Icons\Update.png"
            Me.IMqualityProceduresUpdate.BasicCommand = True
            Me.IMqualityProceduresUpdate.ToolTip = "Remove OPTi-Q" & Chr(153) & " Procedures" & vbLf & "OPTi-Q" & Chr(153) & " Quality Procedures"
            Me.IMqualityProceduresUpdate.Caption = "Update"
            group.GroupControls.AddButton(Me.IMqualityProceduresUpdate, 8)

            Me.IMqualityProceduresDelete = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityProceduresDelete")
            Me.IMqualityProceduresDelete.ImagePath = Me.IMresource & "\Application Icons\Delete.png"
            Me.IMqualityProceduresDelete.BasicCommand = True
            Me.IMqualityProceduresDelete.ToolTip = "Delete OPTi-Q" & Chr(153) & " Procedures" & vbLf & "OPTi-Q" & Chr(153) & " Quality Procedures"
            Me.IMqualityProceduresDelete.Caption = "Delete"
            group.GroupControls.AddButton(Me.IMqualityProceduresDelete, 9)

            ' Separator at position 10 divides the procedures buttons from the work instruction
            ' buttons at 11 to 14.
            group.GroupControls.AddSeparator(10)

            ' The work instruction buttons follow the same view, add, update and delete layout as
            ' the procedures buttons, keyed on the title text "Work Instructions".
            Me.IMqualityWorkInstructions = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityWorkInstructions")
            Me.IMqualityWorkInstructions.LargeImagePath = Me.IMresource & "\Application Icons\WorkInstruction.png"
            Me.IMqualityWorkInstructions.BasicCommand = True
            Me.IMqualityWorkInstructions.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Quality Work Instructions" & vbLf & "OPTi-Q" & Chr(153) & " Quality Work Instructions"
            Me.IMqualityWorkInstructions.Caption = "Work Instructions"
            group.GroupControls.AddButton(Me.IMqualityWorkInstructions, 11)

            Me.IMqualityWorkInstructionsAdd = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityWorkInstructionsAdd")
            Me.IMqualityWorkInstructionsAdd.ImagePath = Me.IMresource & "\Application Icons\Add.png"
            Me.IMqualityWorkInstructionsAdd.BasicCommand = True
            Me.IMqualityWorkInstructionsAdd.ToolTip = "Create a new OPTi-Q" & Chr(153) & "Work Instruction" & vbLf & "OPTi-Q" & Chr(153) & " Work Instructions"
            Me.IMqualityWorkInstructionsAdd.Caption = "Add"
            group.GroupControls.AddButton(Me.IMqualityWorkInstructionsAdd, 12)

            ' The id passed to Commands.Add here differs from the field name; the Handles clauses
            ' bind through the field, so the event handlers do not use this string.
            Me.IMqualityWorkInstructionsUpdate = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityWorkInstructionsRemove")
            Me.IMqualityWorkInstructionsUpdate.ImagePath = Me.IMresource & "\Application Icons\Update.png"
            Me.IMqualityWorkInstructionsUpdate.BasicCommand = True
            Me.IMqualityWorkInstructionsUpdate.ToolTip = "Remove an existing OPTi-Q" & Chr(153) & " work instruction" & vbLf & "OPTi-Q" & Chr(153) & " Work Instructions"
            Me.IMqualityWorkInstructionsUpdate.Caption = "Update"
            group.GroupControls.AddButton(Me.IMqualityWorkInstructionsUpdate, 13)

            Me.IMqualityWorkInstructionsDelete = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityWorkInstructionsDelete")
            Me.IMqualityWorkInstructionsDelete.ImagePath = Me.IMresource & "\Application Icons\Delete.png"
            Me.IMqualityWorkInstructionsDelete.BasicCommand = True
            Me.IMqualityWorkInstructionsDelete.ToolTip = "Delete an existing OPTi-Q" & Chr(153) & " work instruction" & vbLf & "OPTi-Q" & Chr(153) & " Work Instructions"
            Me.IMqualityWorkInstructionsDelete.Caption = "Delete"
            group.GroupControls.AddButton(Me.IMqualityWorkInstructionsDelete, 14)

            ' Separator at position 15 divides the work instruction buttons from the reports
            ' buttons at 16 to 18.
            group.GroupControls.AddSeparator(15)

            ' The reports family has view, add and archive buttons here; its delete button was
            ' placed first, at position 0.
            Me.IMReports = m_app.Commands.Add("ISO_MAPS.Connect", "IMReports")
            Me.IMReports.LargeImagePath = Me.IMresource & "\Application Icons\Library.png"
            Me.IMReports.BasicCommand = True
            Me.IMReports.ToolTip = "View/Amend the OPTi-Q" & Chr(153) & " Reports" & vbLf & "OPTi-Q" & Chr(153) & " Reports"
            Me.IMReports.Caption = "Reports"
            group.GroupControls.AddButton(Me.IMReports, 16)

            Me.IMqualityReportsAdd = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityReportsAdd")
            Me.IMqualityReportsAdd.ImagePath = Me.IMresource & "\Application Icons\Add.png"
            Me.IMqualityReportsAdd.BasicCommand = True
            Me.IMqualityReportsAdd.ToolTip = "Create a new OPTi-Q" & Chr(153) & " Report" & vbLf & "OPTi-Q" & Chr(153) & " Reports"
            Me.IMqualityReportsAdd.Caption = "Add"
            group.GroupControls.AddButton(Me.IMqualityReportsAdd, 17)

            ' Registered under an id that differs from the field name; the Archive handlers are
            ' bound through the field.
            Me.IMqualityReportsArchive = m_app.Commands.Add("ISO_MAPS.Connect", "IMqualityReportsRemove")
            Me.IMqualityReportsArchive.ImagePath = Me.IMresource & "\Application Icons\Archive.png"
            Me.IMqualityReportsArchive.BasicCommand = True
            Me.IMqualityReportsArchive.ToolTip = "Archive an existing OPTi-Q" & Chr(153) & " Report" & vbLf & "OPTi-Q" & Chr(153) & " Reports"
            Me.IMqualityReportsArchive.Caption = "Archive"
            group.GroupControls.AddButton(Me.IMqualityReportsArchive, 18)

        Catch ex As Exception
            ' Any failure while the ribbon is being built is reported and not rethrown, and the
            ' constructor returns normally. Command fields after the point of failure stay
            ' Nothing.
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the desktop button only when the Desktop key holds a non-empty Path value. It is
    ''' checked when the active map's central topic text contains "Desktop", for example a map
    ''' titled "Team Desktop". When no document is open, pChecked is not assigned.
    ''' </summary>
    Sub IMDesktop_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMDesktop.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            ' CreateSubKey opens the key, or creates it if it is missing, so this call yields a
            ' key object even on a first run.
            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            ' GetValue returns Nothing when Path is absent; in Visual Basic string comparison
            ' Nothing equals "", so a missing value disables the button the same way an empty one
            ' does.
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            ' ActiveDocument is read only when at least one document is open, so the check is
            ' skipped while no map is loaded.
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Desktop") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the desktop dashboard map from the registered folder, brings it to the front and zooms
    ''' it. The fixed factor of 1.5 is applied after the fit-to-map zoom.
    ''' </summary>
    Sub IMDesktop_Click() Handles IMDesktop.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        ' The registry value is converted with ToString and used as a folder prefix; the file name
        ' is appended with a leading backslash, so the stored path should not end in one.
        DesktopPath = reg.GetValue("Path").ToString
        cDoc = m_app.Documents.Open(DesktopPath & "\OQ Desktop Dashboard.mmap")
        cDoc.Activate()
        cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
        cDoc.ZoomFactor = 1.5
    End Sub

    ''' <summary>
    ''' Same registry and active-map test as the desktop button, keyed on "Manual" in the central
    ''' topic text.
    ''' </summary>
    Sub IMqualityManual_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityManual.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Manual") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the quality manual. A non-empty custom path under the Custom paths key takes
    ''' precedence over the default manual map in the desktop folder.
    ''' </summary>
    Sub IMqualityManual_Click() Handles IMqualityManual.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString

        Dim reg1 As Microsoft.Win32.RegistryKey
        ' CreateSubKey is used so the Custom paths key exists even before any custom document has
        ' been configured.
        reg1 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
        CustomPath = reg1.GetValue("QualityManual").ToString

        If CustomPath <> "" Then
            ' InStr returns the 1-based position of ".mmap" or 0, and a non-zero result counts as
            ' True. For "C:\Docs\Manual.mmap" it returns 15 and the file opens in the host; for
            ' "C:\Docs\Manual.pdf" it returns 0 and the shell opens it.
            If InStr(CustomPath, ".mmap") Then
                cDoc = m_app.Documents.Open(CustomPath)
                cDoc.Activate()
                cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
            Else
                ' Process.Start hands the path to the shell, which opens it with the application
                ' associated with its type outside the host.
                Process.Start(CustomPath)
            End If
        Else
            ' When no custom path is set, the default manual map is opened from the desktop folder
            ' at a zoom factor of 1.0, applied after the fit.
            cDoc = m_app.Documents.Open(DesktopPath & "\OQ Manual.mmap")
            cDoc.Activate()
            cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
            cDoc.ZoomFactor = 1.0
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other view buttons, it does not look at the open documents; it reads the Path
    ''' value through the shared option reader.
    ''' </summary>
    Sub IMqualityPolicy_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityPolicy.UpdateState
        Try
            ' Enabled only while a desktop path is registered, and never checked.
            pEnabled = Commons.f_ReadStringOption("Path", "", "Software\Opti-Q\Desktop") <> ""
            pChecked = False
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the quality policy only through the shell, never as a map. It uses the QualityPolicy
    ''' custom path when one is set, otherwise the default policy document in the desktop folder.
    ''' </summary>
    Sub IMqualityPolicy_Click() Handles IMqualityPolicy.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString

        Dim reg1 As Microsoft.Win32.RegistryKey
        reg1 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
        CustomPath = reg1.GetValue("QualityPolicy").ToString

        If CustomPath <> "" Then
            Process.Start(CustomPath)
        Else
            Process.Start(DesktopPath & "\QMSQP.doc")
        End If
    End Sub
    ''' <summary>
    ''' Same registry and active-map test as the manual button, keyed on "Organisation" in the
    ''' central topic text.
    ''' </summary>
    Sub IMqualityOrg_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityOrg.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Organisation") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the manual handler, reading the QualityOrganisation custom value. A custom path is
    ''' opened as a map when it contains ".mmap" and through the shell otherwise; with no custom
    ''' path, the default organisation chart map in the desktop folder is opened at factor 1.0.
    ''' </summary>
    Sub IMqualityOrg_Click() Handles IMqualityOrg.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString

        Dim reg1 As Microsoft.Win32.RegistryKey
        reg1 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
        CustomPath = reg1.GetValue("QualityOrganisation").ToString

        If CustomPath <> "" Then
            If InStr(CustomPath, ".mmap") Then
                cDoc = m_app.Documents.Open(CustomPath)
                cDoc.Activate()
                cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
            Else
                Process.Start(CustomPath)
            End If
        Else
            cDoc = m_app.Documents.Open(DesktopPath & "\OQ Org Chart.mmap")
            cDoc.Activate()
            cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
            cDoc.ZoomFactor = 1.0
        End If
    End Sub
    ''' <summary>
    ''' Checked when the central topic text contains "Procedure", which also matches titles
    ''' containing "Procedures".
    ''' </summary>
    Sub IMqualityProcedures_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityProcedures.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Procedure") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the procedures dashboard map from the desktop folder with fit-to-map only; no zoom
    ''' factor is set afterwards.
    ''' </summary>
    Sub IMqualityProcedures_Click() Handles IMqualityProcedures.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString
        cDoc = m_app.Documents.Open(DesktopPath & "\OQ Procedures Dashboard.mmap")
        cDoc.Activate()
        cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
    End Sub
    ''' <summary>
    ''' Enables Add on a procedures map whose selected primary topic is a subtopic but not a main
    ''' topic, so it sits below the first level, and has no hyperlink yet. The AndAlso operators
    ''' keep PrimaryTopic from being read when the title test fails or the selection is empty.
    ''' </summary>
    Sub IMqualityProceduresAdd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityProceduresAdd.UpdateState
        Try

            ' With no documents open the button is disabled and the handler returns before
            ' ActiveDocument is touched.
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Procedure") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso Not m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the add-procedure dialog modally and, on OK, adds a hyperlinked child under the
    ''' selected topic. The dialog is disposed whether or not the user confirmed.
    ''' </summary>
    Sub IMqualityProceduresAdd_Click() Handles IMqualityProceduresAdd.Click
        Dim frm As frmAddProcedure = New frmAddProcedure
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim doc As Mindjet.MindManager.Interop.Document = Nothing
            Dim aTopic As Mindjet.MindManager.Interop.Topic = Nothing
            Try
                Dim DocTitle As String
                Dim DocTarget As String
                Dim DocPrefix As String
                Dim regTemp As Microsoft.Win32.RegistryKey
                ' The link target, prefix and title are read from the Temp key after the dialog
                ' closes with OK; any missing value makes ToString fail, and the catch below shows
                ' that message.
                regTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Temp")
                DocTarget = regTemp.GetValue("Targetx").ToString
                DocPrefix = regTemp.GetValue("Prefix").ToString
                DocTitle = regTemp.GetValue("DocTitle").ToString
                doc = m_app.ActiveDocument
                aTopic = doc.Selection.PrimaryTopic
                ' The new topic's text is prefix, hyphen, title; prefix "QP01" and title
                ' "Purchasing" give "QP01-Purchasing". AddSubTopic returns the new child, which
                ' replaces the parent in aTopic.
                aTopic = aTopic.AddSubTopic(DocPrefix & "-" & DocTitle)
                ' The target is stored as given. The update and delete handlers later prepend the
                ' desktop path to this address, so a relative address beginning with a backslash
                ' resolves inside that folder.
                aTopic.CreateHyperlink(DocTarget)
                ' Removes the topic's border shape in all three shape categories the host defines:
                ' standard, floating and callout.
                aTopic.Shape.SetTypes(Mindjet.MindManager.Interop.MmStandardTopicShape.mmStandardTopicShapeNone, Mindjet.MindManager.Interop.MmFloatingTopicShape.mmFloatingTopicShapeNone, Mindjet.MindManager.Interop.MmCalloutTopicShape.mmCalloutTopicShapeNone)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' The same test as Add except that the selected topic must already have a hyperlink. As a
    ''' result, Add and Update are never enabled together for one selected topic.
    ''' </summary>
    Sub IMqualityProceduresUpdate_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityProceduresUpdate.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Procedure") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True

            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a procedure's linked file. It archives the current file with a date stamp, deletes
    ''' it, copies in the new source file, and relinks the topic to a path relative to the desktop
    ''' folder.
    ''' </summary>
    Sub IMqualityProceduresUpdate_Click() Handles IMqualityProceduresUpdate.Click
        Dim frm As frmSelectProcedure = New frmSelectProcedure
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim doc As Mindjet.MindManager.Interop.Document
            Dim aTopic As Mindjet.MindManager.Interop.Topic
            Dim regTemp As Microsoft.Win32.RegistryKey
            regTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Temp")
            ' The source file path is read from the Temp key; no check is made that it exists
            ' before it is copied further down.
            Dim DocSource As String = regTemp.GetValue("Source")

            Dim reg As Microsoft.Win32.RegistryKey
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
            DesktopPath = reg.GetValue("Path")

            Dim DocType As String = ""
            Dim DocType1 As String = ""
            Dim aDate As Date
            Dim sDate As String
            ' Builds a date with no time part and formats it as a two-digit day, abbreviated month
            ' name and four-digit year, joined by hyphens; the month name follows the current
            ' culture.
            aDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
            sDate = aDate.ToString("dd-MMM-yyyy")

            Dim Archive As String

            Dim start As Integer
            ' InStrRev returns the position of the last "."; Right then keeps the characters after
            ' it. For "C:\in\new.docx" (length 14) the dot is at 10, giving "docx". With no dot,
            ' the extension stays "".
            start = InStrRev(DocSource, ".", , vbBinaryCompare)
            If start > 0 Then
                DocType = Microsoft.VisualBasic.Right(DocSource, Len(DocSource) - start)
            End If
            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            ' The link address is appended directly to the desktop path, so an address such as
            ' "\OQ Procedures\QP01-Purchasing.doc" yields a full path inside that folder.
            Dim DocTarget As String = DesktopPath & aTopic.Hyperlink.Address
            ' The folder check comes before any copy or delete, so a link that resolves outside
            ' the desktop folder leaves both files and the topic unchanged.
            If Not IsInsideFolder(DesktopPath, DocTarget) Then
                MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
                Exit Sub
            End If
            Archive = DesktopPath & "\OQ Archives\Procedures\"
            Dim start1 As Integer
            start1 = InStrRev(DocTarget, ".", , vbBinaryCompare)
            If start1 > 0 Then
                DocType1 = Microsoft.VisualBasic.Right(DocTarget, Len(DocTarget) - start1)
            End If
            ' The archive copy is named from the topic text, a hyphen and the date stamp, with the
            ' old extension. File.Copy without an overwrite flag throws if that name exists, as on
            ' a second replacement of one topic on the same day, and it does so before the
            ' original is deleted.
            IO.File.Copy(DocTarget, Archive & aTopic.Text & "-" & sDate & "." & DocType1)
            ' The original file is deleted only after the archive copy has succeeded.
            IO.File.Delete(DocTarget)
            aTopic.Hyperlink.Delete()
            ' The new file is named from the topic text and the source file's extension, so a
            ' ".pdf" source replacing a ".doc" changes the linked file's type.
            IO.File.Copy(DocSource, DesktopPath & "\OQ Procedures\" & aTopic.Text & "." & DocType)
            ' The new link is relative, starting with a backslash, so later update or delete calls
            ' can rebuild the full path by prefixing the desktop path again.
            aTopic.CreateHyperlink("\OQ Procedures\" & aTopic.Text & "." & DocType)
            MsgBox("Procedure replaced", MsgBoxStyle.Information, "OPTi-Q" & Chr(153) & " Information")
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Enabled under the same conditions as Update: a procedures map with a linked topic below the
    ''' first level selected.
    ''' </summary>
    Sub IMqualityProceduresDelete_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityProceduresDelete.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Procedure") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only a Yes answer deletes; No and Cancel both leave the file and the topic untouched.
    ''' </summary>
    Sub IMqualityProceduresDelete_Click() Handles IMqualityProceduresDelete.Click
        If MsgBox("Delete selected procedure?", MsgBoxStyle.YesNoCancel, "OPTi-Q" & Chr(153) & " Confirmation") = MsgBoxResult.Yes Then
            Dim doc As Document
            Dim aTopic As Topic
            Dim sTopic As String
            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            sTopic = aTopic.Hyperlink.Address
            ' The desktop path is read through the shared option reader and then combined with the
            ' link address to form the file path that is checked and deleted.
            DesktopPath = Commons.f_ReadStringOption("Path", "", "Software\Opti-Q\Desktop")
            If Not IsInsideFolder(DesktopPath, DesktopPath & sTopic) Then
                MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
                Exit Sub
            End If
            ' The file is deleted before the topic, so if the delete throws, the topic and its
            ' link remain in the map.
            IO.File.Delete(DesktopPath & sTopic)
            aTopic.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Checked when the central topic text contains "Work Instructions"; a title with the singular
    ''' "Work Instruction" does not match.
    ''' </summary>
    Sub IMqualityWorkInstructions_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityWorkInstructions.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Work Instructions") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the work instructions dashboard map from the desktop folder with fit-to-map and no
    ''' extra zoom factor.
    ''' </summary>
    Sub IMqualityWorkInstructions_Click() Handles IMqualityWorkInstructions.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString
        cDoc = m_app.Documents.Open(DesktopPath & "\OQ Work Instructions Dashboard.mmap")
        cDoc.Activate()
        cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
    End Sub
    ''' <summary>
    ''' Mirrors the procedures Add test with the title text "Work Instructions": a selected topic
    ''' below the first level that has no hyperlink.
    ''' </summary>
    Sub IMqualityWorkInstructionsAdd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityWorkInstructionsAdd.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Work Instructions") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso Not m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the add-work-instruction dialog and, on OK, adds a linked child named
    ''' prefix-hyphen-title under the selected topic, reading its values from the Temp key. No
    ''' handler here catches a failure in these steps.
    ''' </summary>
    Sub IMqualityWorkInstructionsAdd_Click() Handles IMqualityWorkInstructionsAdd.Click
        Dim frm As frmAddWorkInstruction = New frmAddWorkInstruction
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim doc As Mindjet.MindManager.Interop.Document = Nothing
            Dim aTopic As Mindjet.MindManager.Interop.Topic = Nothing
            Dim DocTitle As String
            Dim DocTarget As String
            Dim DocPrefix As String
            Dim regTemp As Microsoft.Win32.RegistryKey
            regTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Temp")
            DocTarget = regTemp.GetValue("Targetx").ToString
            DocPrefix = regTemp.GetValue("Prefix").ToString
            DocTitle = regTemp.GetValue("DocTitle").ToString

            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            aTopic = aTopic.AddSubTopic(DocPrefix & "-" & DocTitle)
            aTopic.CreateHyperlink(DocTarget)
            ' As for procedures, the new topic's border shape is removed in all three shape
            ' categories.
            aTopic.Shape.SetTypes(Mindjet.MindManager.Interop.MmStandardTopicShape.mmStandardTopicShapeNone, Mindjet.MindManager.Interop.MmFloatingTopicShape.mmFloatingTopicShapeNone, Mindjet.MindManager.Interop.MmCalloutTopicShape.mmCalloutTopicShapeNone)
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Requires a linked topic below the first level on a map whose central title contains "Work
    ''' Instructions".
    ''' </summary>
    Sub IMqualityWorkInstructionsUpdate_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityWorkInstructionsUpdate.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Work Instructions") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Works like the procedures replacement. The old file is archived under the work instructions
    ''' archive folder with a date stamp, and the new file is copied into the work instructions
    ''' folder and linked relatively.
    ''' </summary>
    Sub IMqualityWorkInstructionsUpdate_Click() Handles IMqualityWorkInstructionsUpdate.Click
        Dim frm As frmSelectWorkInstruction = New frmSelectWorkInstruction
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim doc As Mindjet.MindManager.Interop.Document
            Dim aTopic As Mindjet.MindManager.Interop.Topic

            Dim regTemp As Microsoft.Win32.RegistryKey
            regTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Temp")
            Dim DocSource As String = regTemp.GetValue("Source")

            Dim reg As Microsoft.Win32.RegistryKey
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
            DesktopPath = reg.GetValue("Path")

            Dim DocType As String = ""
            Dim DocType1 As String = ""
            Dim aDate As Date
            Dim sDate As String
            aDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
            sDate = aDate.ToString("dd-MMM-yyyy")

            Dim Archive As String

            Dim start As Integer
            ' Extension of the replacement source, taken after its last dot; it becomes the
            ' extension of the copied-in file.
            start = InStrRev(DocSource, ".", , vbBinaryCompare)
            If start > 0 Then
                DocType = Microsoft.VisualBasic.Right(DocSource, Len(DocSource) - start)
            End If
            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            Dim DocTarget As String = DesktopPath & aTopic.Hyperlink.Address
            ' The resolved target must lie under the desktop folder before anything is archived,
            ' deleted or copied.
            If Not IsInsideFolder(DesktopPath, DocTarget) Then
                MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
                Exit Sub
            End If
            Archive = DesktopPath & "\OQ Archives\Work Instructions\"
            Dim start1 As Integer
            start1 = InStrRev(DocTarget, ".", , vbBinaryCompare)
            If start1 > 0 Then
                DocType1 = Microsoft.VisualBasic.Right(DocTarget, Len(DocTarget) - start1)
            End If
            ' For topic "WI07-Packing" with a ".docx" link, the archive file is "WI07-Packing-"
            ' plus the date stamp plus ".docx" in the work instructions archive folder.
            IO.File.Copy(DocTarget, Archive & aTopic.Text & "-" & sDate & "." & DocType1)
            IO.File.Delete(DocTarget)
            aTopic.Hyperlink.Delete()
            ' The hyperlink was removed before this copy, so if the copy throws, the topic is left
            ' with no link and the old file exists only in the archive.
            IO.File.Copy(DocSource, DesktopPath & "\OQ Work Instructions\" & aTopic.Text & "." & DocType)
            aTopic.CreateHyperlink("\OQ Work Instructions\" & aTopic.Text & "." & DocType)
            MsgBox("Work Instruction replaced", MsgBoxStyle.Information, "OPTi-Q" & Chr(153) & " Information")
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Enabled under the same conditions as the work instruction Update button.
    ''' </summary>
    Sub IMqualityWorkInstructionsDelete_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityWorkInstructionsDelete.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Work Instructions") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' On Yes, the linked file under the desktop folder is deleted and the topic is removed; any
    ''' other answer does nothing.
    ''' </summary>
    Sub IMqualityWorkInstructionsDelete_Click() Handles IMqualityWorkInstructionsDelete.Click
        If MsgBox("Delete selected Work Instruction?", MsgBoxStyle.YesNoCancel, "Opti-Q Notification") = MsgBoxResult.Yes Then
            Dim doc As Document
            Dim aTopic As Topic
            Dim sTopic As String
            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            sTopic = aTopic.Hyperlink.Address
            DesktopPath = Commons.f_ReadStringOption("Path", "", "Software\Opti-Q\Desktop")
            If Not IsInsideFolder(DesktopPath, DesktopPath & sTopic) Then
                MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
                Exit Sub
            End If
            ' Same path construction as the check just above: the desktop path with the raw link
            ' address appended.
            IO.File.Delete(DesktopPath & sTopic)
            aTopic.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Checked when the central topic text contains "Reports".
    ''' </summary>
    Sub IMReports_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMReports.UpdateState
        Try
            Dim reg As Microsoft.Win32.RegistryKey
            Dim myPath As String
            Dim myPlan As Document

            reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            myPath = reg.GetValue("Path")
            reg.Close()
            If myPath <> "" Then
                pEnabled = True
            Else
                pEnabled = False
            End If
            If m_app.Documents().Count <> 0 Then
                myPlan = m_app.ActiveDocument
                If myPlan.CentralTopic.Text.Contains("Reports") Then
                    pChecked = True
                Else
                    pChecked = False
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the reports dashboard map, fits it, then applies a fixed zoom factor of 1.5.
    ''' </summary>
    Sub IMReports_Click() Handles IMReports.Click
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path").ToString
        cDoc = m_app.Documents.Open(DesktopPath & "\OQ Reports Dashboard.mmap")
        cDoc.Activate()
        cDoc.Zoom(Mindjet.MindManager.Interop.MmZoomOption.mmZoomOptionFitToMap)
        cDoc.ZoomFactor = 1.5
    End Sub
    ''' <summary>
    ''' Enabled on a reports map for a selected topic below the first level with no hyperlink.
    ''' </summary>
    Sub IMqualityReportsAdd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityReportsAdd.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Reports") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso Not m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a linked report topic under the selection from the Temp key values after the dialog
    ''' returns OK, with no border shape.
    ''' </summary>
    Sub IMqualityReportsAdd_Click() Handles IMqualityReportsAdd.Click
        Dim frm As frmAddReport = New frmAddReport
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim doc As Mindjet.MindManager.Interop.Document = Nothing
            Dim aTopic As Mindjet.MindManager.Interop.Topic = Nothing
            Dim DocTitle As String
            Dim DocTarget As String
            Dim DocPrefix As String
            Dim regTemp As Microsoft.Win32.RegistryKey
            regTemp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Application\Paths\Temp")
            DocTarget = regTemp.GetValue("Targetx").ToString
            DocPrefix = regTemp.GetValue("Prefix").ToString
            DocTitle = regTemp.GetValue("DocTitle").ToString

            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            aTopic = aTopic.AddSubTopic(DocPrefix & "-" & DocTitle)
            aTopic.CreateHyperlink(DocTarget)
            aTopic.Shape.SetTypes(Mindjet.MindManager.Interop.MmStandardTopicShape.mmStandardTopicShapeNone, Mindjet.MindManager.Interop.MmFloatingTopicShape.mmFloatingTopicShapeNone, Mindjet.MindManager.Interop.MmCalloutTopicShape.mmCalloutTopicShapeNone)
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Enabled on a reports map for a selected linked topic below the first level.
    ''' </summary>
    Sub IMqualityReportsArchive_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityReportsArchive.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Reports") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Archives a report with no confirmation prompt. The linked file is copied into the reports
    ''' archive with a date stamp and deleted, and then the topic itself is removed from the map,
    ''' unlike the replacement handlers, which keep the topic.
    ''' </summary>
    Sub IMqualityReportsArchive_Click() Handles IMqualityReportsArchive.Click
        Dim doc As Mindjet.MindManager.Interop.Document
        Dim aTopic As Mindjet.MindManager.Interop.Topic
        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
        DesktopPath = reg.GetValue("Path")

        Dim Archive As String
        Dim DocType1 As String = ""
        Dim aDate As Date
        Dim sDate As String
        aDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
        sDate = aDate.ToString("dd-MMM-yyyy")

        doc = m_app.ActiveDocument
        aTopic = doc.Selection.PrimaryTopic
        ' The full path is the desktop path with the link address appended; the folder check below
        ' runs before any file is touched.
        Dim DocTarget As String = DesktopPath & aTopic.Hyperlink.Address
        If Not IsInsideFolder(DesktopPath, DocTarget) Then
            MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
            Exit Sub
        End If
        Archive = DesktopPath & "\OQ Archives\Reports\"
        Dim start1 As Integer
        start1 = InStrRev(DocTarget, ".", , vbBinaryCompare)
        If start1 > 0 Then
            DocType1 = Microsoft.VisualBasic.Right(DocTarget, Len(DocTarget) - start1)
        End If
        ' For topic "RP03-Audit" with a ".xlsx" link, the copy is "RP03-Audit-" plus the date
        ' stamp plus ".xlsx" in the reports archive folder; an existing file of that name makes
        ' the copy throw before the original is deleted.
        IO.File.Copy(DocTarget, Archive & aTopic.Text & "-" & sDate & "." & DocType1)

        IO.File.Delete(DocTarget)
        ' The hyperlink is deleted before the topic, and the topic itself is removed on the next
        ' line.
        aTopic.Hyperlink.Delete()
        aTopic.Delete()
        MsgBox("Report Archived", MsgBoxStyle.Information, "OPTi-Q" & Chr(153) & " Information")

    End Sub

    ''' <summary>
    ''' Enabled under the same conditions as Archive, so both commands become available for the same
    ''' selected report topics.
    ''' </summary>
    Sub IMqualityReportsDelete_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles IMqualityReportsDelete.UpdateState
        Try
            If m_app.Documents().Count = 0 Then
                pEnabled = False
                Exit Sub
            End If

            If (m_app.ActiveDocument.CentralTopic.Title.Text.Contains("Reports") _
            And Not m_app.ActiveDocument.Selection.IsEmpty) _
            AndAlso (m_app.ActiveDocument.Selection.PrimaryTopic.isSubTopic _
            And Not m_app.ActiveDocument.Selection.PrimaryTopic.IsMainTopic) _
            AndAlso m_app.ActiveDocument.Selection.PrimaryTopic.hasHyperlink Then
                pEnabled = True
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a report's linked file and topic after a Yes answer. Unlike Archive, it keeps no
    ''' copy.
    ''' </summary>
    Sub IMqualityReportsDelete_Click() Handles IMqualityReportsDelete.Click
        If MsgBox("Delete selected Report?", MsgBoxStyle.YesNoCancel, "OPTi-Q" & Chr(153) & " Confirmation") = MsgBoxResult.Yes Then
            Dim reg As Microsoft.Win32.RegistryKey
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
            ' The desktop path is read straight from the registry here, where the procedures and
            ' work instruction delete handlers use the shared option reader.
            DesktopPath = reg.GetValue("Path")
            Dim doc As Document
            Dim aTopic As Topic
            Dim sTopic As String
            doc = m_app.ActiveDocument
            aTopic = doc.Selection.PrimaryTopic
            sTopic = aTopic.Hyperlink.Address
            If Not IsInsideFolder(DesktopPath, DesktopPath & sTopic) Then
                MsgBox("The linked file is not inside the OPTi-Q" & Chr(153) & " desktop folder", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
                Exit Sub
            End If
            IO.File.Delete(DesktopPath & sTopic)
            aTopic.Delete()
        End If
    End Sub


    ''' <summary>
    ''' Releases the runtime callable wrappers for the command objects and the application with
    ''' ReleaseComObject, which decrements each wrapper's reference count.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityManual)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityPolicy)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityOrg)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityProcedures)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityProceduresAdd)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityProceduresUpdate)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityProceduresDelete)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityWorkInstructionsAdd)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityWorkInstructionsUpdate)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityWorkInstructionsDelete)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityWorkInstructions)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityReportsAdd)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityReportsArchive)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityReportsDelete)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMqualityWorkInstructions)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMDesktop)
        Runtime.InteropServices.Marshal.ReleaseComObject(Me.IMReports)
        Runtime.InteropServices.Marshal.ReleaseComObject(m_app)
    End Sub
    ''' <summary>
    ''' Reports an exception with its message and stack trace in a modal box and does not rethrow,
    ''' so the calling handler returns normally after the box is closed.
    ''' </summary>
    Private Sub HandleError(ByVal ex As Exception)
        MsgBox("Error: " & ex.Message & ". Stack: " & ex.StackTrace)
    End Sub
    ''' <summary>
    ''' Returns True when filePath, once resolved, lies under basePath. GetFullPath collapses "."
    ''' and ".." segments, so base "C:\OQ" with "C:\OQ\..\Windows\x.doc" resolves to
    ''' "C:\Windows\x.doc" and returns False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal basePath As String, ByVal filePath As String) As Boolean
        ' An empty or Nothing base path is replaced by "\", which GetFullPath resolves to the root
        ' of the current drive.
        Dim root As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(basePath), "\", basePath))
        ' The separator is appended so a sibling folder that shares the prefix does not pass: with
        ' root "C:\OQ\", "C:\OQ2\a.doc" fails. A base that already ends in a separator is not
        ' given a second one.
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            root &= IO.Path.DirectorySeparatorChar
        End If
        ' The comparison is ordinal and ignores case, so "c:\oq\a.doc" counts as inside "C:\OQ".
        Return IO.Path.GetFullPath(filePath).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
End Namespace
