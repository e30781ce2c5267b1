' Builds the information group of the add-in's ribbon tab and answers MindManager's polling and
' click events for its buttons. The constructor registers six commands, puts the About command on
' a two-part button and hangs the other five on its dropdown. The WithEvents fields then route
' each command's UpdateState and Click events to the matching handler. UpdateState handlers fill
' the ByRef pEnabled and pChecked arguments from fixed values, user settings, the open documents,
' or values under the current user's Software\Opti-Q registry keys. Dispose releases the COM
' references held in the fields, which the handlers rely on until then.
Namespace ISO_Ribbon_Data

    Friend Class iso_ribbon_help
        Implements IDisposable
#Region "Fields"
        ''' <summary>
        ''' Host application passed to the constructor. It is used to create commands, read open
        ''' documents and open the dashboard map, and it is released last in Dispose.
        ''' </summary>
        Private m_app As Mindjet.MindManager.Interop.Application
        ''' <summary>
        ''' Folder of icon images under the Program Files folder of the running process. Each
        ''' command's image path appends a subfolder and file name to it.
        ''' </summary>
        Private IMresource As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\Norritro Limited\OPTi-Q\Opti-Q Data\Resources"
        ''' <summary>
        ''' Set only by the Settings click. _cOqSettingsCmd_UpdateState declares a local of the same
        ''' name, which hides this field.
        ''' </summary>
        Private DesktopPath As String
        ''' <summary>
        ''' WithEvents on the command fields is what lets the Handles clauses below receive events.
        ''' Assigning a new object to a field moves its handlers to that object.
        ''' </summary>
        Private WithEvents cmdOPTiQAbout As Mindjet.MindManager.Interop.Command
        ''' <summary>
        ''' The two-part About button returned by AddTwoPartButton. Its Controls collection holds
        ''' the five dropdown buttons.
        ''' </summary>
        Private _cOqAboutCtrl As Mindjet.MindManager.Interop.Control
        Private WithEvents _cOqUserGuideCmd As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqQuickGuideCmd As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqSettingsCmd As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqMoreAddinsCmd As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqUpdateCmd As Mindjet.MindManager.Interop.Command

#End Region

#Region "Constructor"
        Public Sub New(ByVal app As Mindjet.MindManager.Interop.Application)
            Try
                Me.m_app = app

                Dim imRibbon As Mindjet.MindManager.Interop.RibbonTab = Ribbons.CreateRibbon(Me.m_app, "OPTi-Q" & Chr(153), "urn:ISO_Map_Ribbon")
                Dim infoGroup As Mindjet.MindManager.Interop.RibbonGroup = Ribbons.CreateGroupTab(imRibbon, "OPTi-Q " & MFirstInstallOrUpdate.Version(), "urn:ISO_Map_Ribbon_Tab_info")

                ' Each command is registered under the same "ISO_MAPS.Connect" prefix with its own
                ' name. The names run _cOqupdateCmd1 to _cOqupdateCmd5 and do not follow the field
                ' names.
                _cOqUserGuideCmd = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd1")
                _cOqUserGuideCmd.ImagePath = IMresource & "\Application Icons\BW_Help_16.png"
                _cOqUserGuideCmd.Caption = "User Guide (Web)"

                _cOqQuickGuideCmd = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd2")
                _cOqQuickGuideCmd.ImagePath = IMresource & "\Application Icons\BW_Topic2CallOut_16.png"
                _cOqQuickGuideCmd.Caption = "Quick Guide Toggle"


                _cOqSettingsCmd = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd3")
                _cOqSettingsCmd.ImagePath = IMresource & "\Application Icons\BW_Settings_16.png"
                _cOqSettingsCmd.Caption = "Settings"

                _cOqMoreAddinsCmd = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd4")
                _cOqMoreAddinsCmd.ImagePath = IMresource & "\Application Icons\BW_More_Add-ins_16.png"
                _cOqMoreAddinsCmd.Caption = "More great MindManagare Add-ins"

                _cOqUpdateCmd = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd5")
                _cOqUpdateCmd.ImagePath = IMresource & "\Application Icons\BW_Update_16.png"
                _cOqUpdateCmd.Caption = "Update available - Click to download"

                ' Of the six commands, only this one sets BasicCommand, AutomaticCallbackContext,
                ' ToolTip and a large image; the other five set only an image path and a caption.
                Me.cmdOPTiQAbout = Me.m_app.Commands.Add("ISO_MAPS.Connect", "cmdOPTiQUdpdate")
                Me.cmdOPTiQAbout.LargeImagePath = IMresource & "\Application Icons\Norritro_Logo.png"
                Me.cmdOPTiQAbout.ToolTip = "Click to view/enter license key. Use dropdown menu to access User Guide, Settings, Website and Updates." & vbLf & "License, User Guide, Updates and other information"
                Me.cmdOPTiQAbout.BasicCommand = True
                Me.cmdOPTiQAbout.Caption = "About"
                Me.cmdOPTiQAbout.AutomaticCallbackContext = False
                ' The About command must be fully set up before this call. The dropdown buttons
                ' can only be added after it, because they go into the Controls collection of the
                ' control it returns.
                Me._cOqAboutCtrl = infoGroup.GroupControls.AddTwoPartButton(Me.cmdOPTiQAbout, 0)
                ' Add the commands to the OPTi-Q About control
                _cOqAboutCtrl.Controls.AddButton(_cOqUserGuideCmd, 0)
                _cOqAboutCtrl.Controls.AddButton(_cOqQuickGuideCmd, 0)
                _cOqAboutCtrl.Controls.AddButton(_cOqSettingsCmd, 0)
                _cOqAboutCtrl.Controls.AddButton(_cOqMoreAddinsCmd, 0)
                _cOqAboutCtrl.Controls.AddButton(_cOqUpdateCmd, 0)
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub
#End Region

#Region "Ribbon Controls"

#Region "About OPTi-Q"
        ''' <summary>
        ''' The checked state mirrors settUpdateAvailable, which CheckForUpdate sets when it finds
        ''' an update, so the About button stays marked while that flag is on. The button is always
        ''' enabled.
        ''' </summary>
        Public Sub cmdOPTiQAbout_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles cmdOPTiQAbout.UpdateState
            Try
                If My.Settings.settUpdateAvailable Then
                    pChecked = True
                Else
                    pChecked = False
                End If
                pEnabled = True
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        Public Sub cmdOPTiQAbout_Click() Handles cmdOPTiQAbout.Click
            Commons.p_ModalSplash(True, False)
        End Sub

        ''' <summary>
        ''' Always enabled and never checked. The click hands a web address to Process.Start, which
        ''' opens it in the default handler.
        ''' </summary>
        Public Sub _cOqUserGuideCmd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqUserGuideCmd.UpdateState
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        Public Sub _cOqUserGuideCmd_Click() Handles _cOqUserGuideCmd.Click
            System.Diagnostics.Process.Start("http://support.vendor.example/help-guides/opti-q/")
        End Sub

        ''' <summary>
        ''' Count is converted to Boolean here, so a count of 0 is False and any other count is
        ''' True.
        ''' </summary>
        Public Sub _cOqQuickGuideCmd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqQuickGuideCmd.UpdateState
            Try
                If m_app.Documents(False).Count Then
                    pEnabled = True
                Else
                    pChecked = False
                End If
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Toggles the visibility of summary, callout and floating topics in the active document.
        ''' The current state is kept in the QGuide registry value: "1" means these topics are shown
        ''' and "0" means they are hidden.
        ''' </summary>
        Public Sub _cOqQuickGuideCmd_Click() Handles _cOqQuickGuideCmd.Click
            Dim DesktopDocument As Mindjet.MindManager.Interop.Document = Me.m_app.ActiveDocument
            Dim DesktopTopic As Mindjet.MindManager.Interop.Topic
            ' CreateSubKey opens the key for writing, creating it first if it is missing, so
            ' SetValue below can store the new state.
            Dim guideKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            ' A missing value, or any value other than "1" or "0", matches neither branch below.
            ' The click then changes nothing except closing the key.
            Dim Visible As String = guideKey.GetValue("QGuide")

            ' Visible was read once before this point, so only one of the two branches can run per
            ' click. The value is written back under the same name, "QGuide", that it is read from.
            If Visible = "1" Then
                For Each DesktopTopic In DesktopDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, True)
                    ' Or, unlike OrElse, evaluates all three properties for each topic. A topic of
                    ' any one of the three kinds is affected.
                    If DesktopTopic.IsSummaryTopic = True Or DesktopTopic.IsCalloutTopic = True Or DesktopTopic.IsFloatingTopic = True Then
                        DesktopTopic.Filtered = True
                    End If
                Next
                guideKey.SetValue("QGuide", "0")
            End If
            If Visible = "0" Then
                For Each DesktopTopic In DesktopDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, True)
                    If DesktopTopic.IsSummaryTopic = True Or DesktopTopic.IsCalloutTopic = True Or DesktopTopic.IsFloatingTopic = True Then
                        DesktopTopic.Filtered = False
                    End If
                Next
                guideKey.SetValue("QGuide", "1")
            End If
            guideKey.Close()
        End Sub

        ''' <summary>
        ''' Enabled only when the Path value under the Desktop key is non-empty. A missing value
        ''' reads as Nothing, which VB compares equal to an empty string, so the button stays
        ''' disabled until a path is stored.
        ''' </summary>
        Public Sub _cOqSettingsCmd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqSettingsCmd.UpdateState
            Try
                Dim desktopKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
                Dim DesktopPath As String = desktopKey.GetValue("Path")
                desktopKey.Close()
                If DesktopPath <> "" Then
                    pEnabled = True
                Else
                    pEnabled = False
                End If
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' When the settings form returns OK, this rereads the stored paths and rewrites three
        ''' hyperlinks in the dashboard map kept in the Desktop Path folder. Cancel or any other
        ''' result only disposes the form.
        ''' </summary>
        Public Sub _cOqSettingsCmd_Click() Handles _cOqSettingsCmd.Click
            Dim frmSettings As New frm_settings
            If frmSettings.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' OpenSubKey opens the key read-only. The method runs from a button that
                ' UpdateState enabled only while Path was non-empty.
                Dim hlKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
                DesktopPath = hlKey.GetValue("Path")
                hlKey.Close()

                ' A custom path left empty keeps the existing hyperlink on its topic.
                Dim customKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
                Dim QmanPath As String = customKey.GetValue("QualityManual")
                Dim QorgPath As String = customKey.GetValue("QualityOrganisation")
                Dim QPolicyPath As String = customKey.GetValue("QualityPolicy")
                customKey.Close()

                Dim mDocument As Mindjet.MindManager.Interop.Document
                Dim mDashTopic As Mindjet.MindManager.Interop.Topic
                ' The map file name is fixed; for example, a Path of C:\Q opens C:\Q\OQ Desktop
                ' Dashboard.mmap.
                mDocument = Me.m_app.Documents(False).Open(DesktopPath & "\OQ Desktop Dashboard.mmap", "", False)

                ' Topics are matched by exact text, and every topic with a matching title is
                ' updated, not just the first. The old hyperlink is deleted before the new one is
                ' created.
                For Each mDashTopic In mDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, False)
                    If mDashTopic.Text = "QMS Organisation" And Not QorgPath = "" Then
                        mDashTopic.Hyperlink.Delete()
                        mDashTopic.CreateHyperlink(QorgPath)
                    End If
                    If mDashTopic.Text = "QMS Policy" And Not QPolicyPath = "" Then
                        mDashTopic.Hyperlink.Delete()
                        mDashTopic.CreateHyperlink(QPolicyPath)
                    End If
                    If mDashTopic.Text = "QMS Manual" And Not QmanPath = "" Then
                        mDashTopic.Hyperlink.Delete()
                        mDashTopic.CreateHyperlink(QmanPath)
                    End If
                Next
                ' Save runs before Close so the new links are written to the file.
                mDocument.Save()
                mDocument.Close()
            End If
            frmSettings.Dispose()
        End Sub

        ''' <summary>
        ''' Always enabled and never checked.
        ''' </summary>
        Public Sub _cOqMoreAddinsCmd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqMoreAddinsCmd.UpdateState
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' A failure to start the browser is shown with the full exception text, not through
        ''' HandleError.
        ''' </summary>
        Public Sub _cOqMoreAddinsCmd_Click() Handles _cOqMoreAddinsCmd.Click
            Try
                System.Diagnostics.Process.Start("http://www.vendor.example")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' With the update flag on, the caption is reset and the button is shown as checked; with
        ''' the flag off, the command is hidden from the ribbon. pEnabled is always True. There is
        ''' no Try here, so any exception reaches the caller.
        ''' </summary>
        Public Sub _cOqUpdateCmd_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqUpdateCmd.UpdateState
            If My.Settings.settUpdateAvailable Then
                _cOqUpdateCmd.Caption = "Update available - click to download"
                pChecked = True
            Else
                _cOqUpdateCmd.VisibleInRibbon = False
            End If
            pEnabled = True
        End Sub

        Public Sub _cOqUpdateCmd_Click() Handles _cOqUpdateCmd.Click
            Try
                System.Diagnostics.Process.Start("http://www.vendor.example/downloads/")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub


#End Region

#Region "IDisposable Members"
        ''' <summary>
        ''' Releases the COM reference behind each command field and the About control, then the
        ''' application's reference last. The fields are not set to Nothing, so the object must not
        ''' be used afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.cmdOPTiQAbout)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqAboutCtrl)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqUserGuideCmd)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqQuickGuideCmd)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqSettingsCmd)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqMoreAddinsCmd)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqUpdateCmd)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.m_app)
        End Sub
#End Region

#End Region

#Region "Private Methods"
        'Display the error message
        Private Sub HandleError(ByVal ex As System.Exception)
            ' Shows the message and stack trace in a message box. Some handlers above show
            ' MsgBox(ex.ToString) instead.
            MsgBox("Error: " & ex.Message & ". Stack: " & ex.StackTrace)
        End Sub

#End Region

    End Class

End Namespace
