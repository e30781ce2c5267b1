Namespace ISO_Ribbon_Data

    ''' <summary>
    ''' Builds the About two-part button in an info group on the OPTi-Q ribbon, with five dropdown
    ''' commands. Handlers follow the pattern &lt;field&gt;_UpdateState and &lt;field&gt;_Click.
    ''' </summary>
    Friend Class iso_ribbon_help
        Implements IDisposable
#Region "Fields"
        Private m_app As Mindjet.MindManager.Interop.Application
        ''' <summary>
        ''' Icon paths are built from the Program Files folder, and every image loads from its
        ''' "Application Icons" subfolder.
        ''' </summary>
        Private IMresource As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\Norritro Limited\OPTi-Q\Opti-Q Data\Resources"
        ''' <summary>
        ''' Set only by the Settings click. _cOqupdateCmd3_UpdateState declares a local of the same
        ''' name, which hides this field.
        ''' </summary>
        Private DesktopPath As String
        Private WithEvents cmdOPTiQUdpdate As Mindjet.MindManager.Interop.Command
        Private _cOqUpdateCtrl As Mindjet.MindManager.Interop.Control
        Private WithEvents _cOqupdateCmd1 As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqupdateCmd2 As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqupdateCmd3 As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqupdateCmd4 As Mindjet.MindManager.Interop.Command
        Private WithEvents _cOqupdateCmd5 As Mindjet.MindManager.Interop.Command

#End Region

#Region "Constructor"
        Public Sub New(ByVal app As Mindjet.MindManager.Interop.Application)
            Try
                Me.m_app = app

                ' iso_ribbon_reports passes the same caption and urn, so keep the two identical in
                ' both classes.
                Dim imReportsRibbon As Mindjet.MindManager.Interop.ribbonTab = Ribbons.CreateRibbon(Me.m_app, "OPTi-Q" & Chr(153), "urn:ISO_Map_Ribbon")
                ' The group caption carries the major.minor version, for example "OPTi-Q 3.2".
                Dim iMvisioRibbonNavigationGroupTab As Mindjet.MindManager.Interop.RibbonGroup = Ribbons.CreateGroupTab(imReportsRibbon, "OPTi-Q " & MFirstInstallOrUpdate.Version(), "urn:ISO_Map_Ribbon_Tab_info")

                _cOqupdateCmd1 = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd1")
                _cOqupdateCmd1.ImagePath = IMresource & "\Application Icons\BW_Help_16.png"
                _cOqupdateCmd1.Caption = "User Guide (Web)"

                _cOqupdateCmd2 = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd2")
                _cOqupdateCmd2.ImagePath = IMresource & "\Application Icons\BW_Topic2CallOut_16.png"
                _cOqupdateCmd2.Caption = "Quick Guide Toggle"


                _cOqupdateCmd3 = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd3")
                _cOqupdateCmd3.ImagePath = IMresource & "\Application Icons\BW_Settings_16.png"
                _cOqupdateCmd3.Caption = "Settings"

                _cOqupdateCmd4 = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd4")
                _cOqupdateCmd4.ImagePath = IMresource & "\Application Icons\BW_More_Add-ins_16.png"
                _cOqupdateCmd4.Caption = "More great MindManagare Add-ins"

                _cOqupdateCmd5 = Me.m_app.Commands.Add("ISO_MAPS.Connect", "_cOqupdateCmd5")
                _cOqupdateCmd5.ImagePath = IMresource & "\Application Icons\BW_Update_16.png"
                _cOqupdateCmd5.Caption = "Update available - Click to download"

                Me.cmdOPTiQUdpdate = Me.m_app.Commands.Add("ISO_MAPS.Connect", "cmdOPTiQUdpdate")
                Me.cmdOPTiQUdpdate.LargeImagePath = IMresource & "\Application Icons\Norritro_Logo.png"
                Me.cmdOPTiQUdpdate.ToolTip = "Click to view/enter license key. Use dropdown menu to access User Guide, Settings, Website and Updates." & vbLf & "License, User Guide, Updates and other information"
                Me.cmdOPTiQUdpdate.BasicCommand = True
                Me.cmdOPTiQUdpdate.Caption = "About"
                Me.cmdOPTiQUdpdate.AutomaticCallbackContext = False
                ' The About command is the main part of the two-part button. The five commands
                ' below are added to its dropdown.
                Me._cOqUpdateCtrl = iMvisioRibbonNavigationGroupTab.GroupControls.AddTwoPartButton(Me.cmdOPTiQUdpdate, 0)
                ' Add the commands to the OPTi-Q Update Control
                _cOqUpdateCtrl.Controls.AddButton(_cOqupdateCmd1, 0)
                _cOqUpdateCtrl.Controls.AddButton(_cOqupdateCmd2, 0)
                _cOqUpdateCtrl.Controls.AddButton(_cOqupdateCmd3, 0)
                _cOqUpdateCtrl.Controls.AddButton(_cOqupdateCmd4, 0)
                _cOqUpdateCtrl.Controls.AddButton(_cOqupdateCmd5, 0)
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub
#End Region

#Region "Ribbon Controls"

#Region "About OPTi-Q"
        ''' <summary>
        ''' About is shown checked while an update is flagged available, and it is always enabled.
        ''' </summary>
        Public Sub cmdOPTiQUdpdate_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles cmdOPTiQUdpdate.UpdateState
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

        Public Sub cmdOPTiQUdpdate_Click() Handles cmdOPTiQUdpdate.Click
            Commons.p_ModalSplash(True, False)
        End Sub

        Public Sub _cOqupdateCmd1_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqupdateCmd1.UpdateState
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        Public Sub _cOqupdateCmd1_Click() Handles _cOqupdateCmd1.Click
            System.Diagnostics.Process.Start("http://support.vendor.example/help-guides/opti-q/")
        End Sub

        Public Sub _cOqupdateCmd2_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqupdateCmd2.UpdateState
            Try
                ' Count is used as a Boolean, so any open document enables the button. With no
                ' document only pChecked is cleared, and pEnabled keeps the value passed in.
                If m_app.Documents(False).Count Then
                    pEnabled = True
                Else
                    pChecked = False
                End If
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        Public Sub _cOqupdateCmd2_Click() Handles _cOqupdateCmd2.Click
            ' The toggle state lives in HKCU\Software\Opti-Q\Desktop as "1" (guide shown) or "0"
            ' (hidden). If the value is missing, GetValue returns Nothing, neither branch runs and
            ' nothing changes.
            Dim DesktopDocument As Mindjet.MindManager.Interop.Document = Me.m_app.ActiveDocument
            Dim DesktopTopic As Mindjet.MindManager.Interop.Topic
            Dim subKequide As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
            Dim Visible As String = subKequide.GetValue("QGuide")

            ' Visible was read once before this point, so only one of the two branches can run per
            ' click. The value is written back under the same name, "QGuide", that it is read from.
            If Visible = "1" Then
                For Each DesktopTopic In DesktopDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, True)
                    ' Summary, callout and floating topics make up the quick guide, and filtering
                    ' hides them.
                    If DesktopTopic.IsSummaryTopic = True Or DesktopTopic.IsCalloutTopic = True Or DesktopTopic.IsFloatingTopic = True Then
                        DesktopTopic.Filtered = True
                    End If
                Next
                subKequide.SetValue("QGuide", "0")
            End If
            If Visible = "0" Then
                For Each DesktopTopic In DesktopDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, True)
                    If DesktopTopic.IsSummaryTopic = True Or DesktopTopic.IsCalloutTopic = True Or DesktopTopic.IsFloatingTopic = True Then
                        DesktopTopic.Filtered = False
                    End If
                Next
                subKequide.SetValue("QGuide", "1")
            End If
            subKequide.Close()
        End Sub

        ''' <summary>
        ''' Settings is enabled only when the Desktop Path value is set. A missing value is Nothing,
        ''' which compares equal to "" in VB.
        ''' </summary>
        Public Sub _cOqupdateCmd3_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqupdateCmd3.UpdateState
            Try
                Dim subKeUpdate As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
                Dim DesktopPath As String = subKeUpdate.GetValue("Path")
                subKeUpdate.Close()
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
        ''' On OK, opens "OQ Desktop Dashboard.mmap" in the Desktop Path folder and relinks the
        ''' three topics whose text matches exactly, then saves and closes the map.
        ''' </summary>
        Public Sub _cOqupdateCmd3_Click() Handles _cOqupdateCmd3.Click
            Dim frmSettings As New frm_settings
            If frmSettings.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' OpenSubKey returns Nothing when the key is absent. The Desktop key is expected
                ' to exist, since Settings is enabled only when its Path value is non-empty.
                Dim hlKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
                DesktopPath = hlKey.GetValue("Path")
                hlKey.Close()

                Dim subKe As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
                Dim QmanPath As String = subKe.GetValue("QualityManual")
                Dim QorgPath As String = subKe.GetValue("QualityOrganisation")
                Dim QPolicyPath As String = subKe.GetValue("QualityPolicy")
                Dim QProcPath As String = subKe.GetValue("QualityProcedures")
                Dim QWorkPath As String = subKe.GetValue("QualityWorkInstructions")
                Dim QLibPath As String = subKe.GetValue("QualityLibrary")
                subKe.Close()

                Dim mDocument As Mindjet.MindManager.Interop.Document
                Dim mDashTopic As Mindjet.MindManager.Interop.Topic
                mDocument = Me.m_app.Documents(False).Open(DesktopPath & "\OQ Desktop Dashboard.mmap", "", False)

                For Each mDashTopic In mDocument.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, False)
                    ' An empty or missing custom path leaves that topic's existing link as it is.
                    If mDashTopic.Text = "QMS Organisation" And Not QorgPath = "" Then
                        ' The old link is removed first, so the topic ends up pointing only at the
                        ' configured path.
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
                ' Saving before closing writes the new links back to the .mmap file.
                mDocument.Save()
                mDocument.Close()
            End If
            frmSettings.Dispose()
        End Sub

        Public Sub _cOqupdateCmd4_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqupdateCmd4.UpdateState
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub

        Public Sub _cOqupdateCmd4_Click() Handles _cOqupdateCmd4.Click
            Try
                System.Diagnostics.Process.Start("http://www.vendor.example")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        Public Sub _cOqupdateCmd5_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles _cOqupdateCmd5.UpdateState
            ' The caption is rewritten on every refresh while an update is flagged. Once hidden,
            ' this command is never made visible again by this class.
            If My.Settings.settUpdateAvailable Then
                _cOqupdateCmd5.Caption = "Update available - click to download"
                pChecked = True
            Else
                _cOqupdateCmd5.VisibleInRibbon = False
            End If
            pEnabled = True
        End Sub

        Public Sub _cOqupdateCmd5_Click() Handles _cOqupdateCmd5.Click
            Try
                System.Diagnostics.Process.Start("http://www.vendor.example/downloads/")
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub


#End Region

#Region "IDisposable Members"
        ''' <summary>
        ''' Releases each COM wrapper, including the application reference passed to New. Do not use
        ''' the instance afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.cmdOPTiQUdpdate)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqUpdateCtrl)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqupdateCmd1)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqupdateCmd2)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqupdateCmd3)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqupdateCmd4)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me._cOqupdateCmd5)

            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.m_app)
        End Sub
#End Region

#End Region

#Region "Private Methods"
        'Display the error message
        Private Sub HandleError(ByVal ex As System.Exception)
            MsgBox("Error: " & ex.Message & ". Stack: " & ex.StackTrace)
        End Sub

#End Region

    End Class

End Namespace
