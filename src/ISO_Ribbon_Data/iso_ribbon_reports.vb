' Adds a Reports group with Create, Open and Delete buttons to the add-in's ribbon tab and keeps
' the three commands for later release. The constructor passes the same tab urn as the help ribbon
' class, plus a Reports group urn, to the shared Ribbons helper. It then registers each command
' and places it as a button in the group. The UpdateState methods report each button as enabled
' and unchecked, and Dispose releases the three commands and then the application.
Namespace ISO_Ribbon_Data

    Friend Class iso_ribbon_reports
        Implements IDisposable
#Region "Fields"
        ''' <summary>
        ''' Host application from the constructor. It is used to register the commands and is
        ''' released last in Dispose.
        ''' </summary>
        Private m_app As Mindjet.MindManager.Interop.Application
        Private IMresource As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\Norritro Limited\OPTi-Q\Opti-Q Data\Resources"
        ''' <summary>
        ''' Declared WithEvents, so a handler with a Handles clause on these fields would receive
        ''' the command's events.
        ''' </summary>
        Private WithEvents createIMreports As Mindjet.MindManager.Interop.Command
        Private WithEvents openIMreports As Mindjet.MindManager.Interop.Command
        Private WithEvents deleteIMreports As Mindjet.MindManager.Interop.Command

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Any failure while building the group is shown by HandleError and ends setup early, so
        ''' fields assigned after the failing call stay Nothing.
        ''' </summary>
        Public Sub New(ByVal app As Mindjet.MindManager.Interop.Application)
            Try
                Me.m_app = app

                Dim imRibbon As Mindjet.MindManager.Interop.RibbonTab = Ribbons.CreateRibbon(Me.m_app, "OPTi-Q" & Chr(153), "urn:ISO_Map_Ribbon")
                Dim reportsGroup As Mindjet.MindManager.Interop.RibbonGroup = Ribbons.CreateGroupTab(imRibbon, "Reports", "urn:ISO_Map_Ribbon_Tab_Reports")

                ' Command names here are "CreateReport", "OpenReport" and "DeleteReport", not the
                ' field names.
                Me.createIMreports = Me.m_app.Commands.Add("ISO_MAPS.Connect", "CreateReport")
                ' Each button uses a large image from the Application Icons folder, sets
                ' BasicCommand, and is added with index 0 to the group's controls.
                Me.createIMreports.LargeImagePath = IMresource & "\Application Icons\NewReport.png"
                Me.createIMreports.BasicCommand = True
                ' The tooltip holds two parts separated by a line feed.
                Me.createIMreports.ToolTip = "Creates a new OPTi-Q" & Chr(153) & " report" & vbLf & "Create Report"
                Me.createIMreports.Caption = "Create"
                reportsGroup.GroupControls.AddButton(Me.createIMreports, 0)


                Me.openIMreports = Me.m_app.Commands.Add("ISO_MAPS.Connect", "OpenReport")
                Me.openIMreports.LargeImagePath = IMresource & "\Application Icons\OpenReport.png"
                Me.openIMreports.BasicCommand = True
                Me.openIMreports.ToolTip = "Opens a current Opti-Q desktop" & vbLf & "Open an existing report"
                Me.openIMreports.Caption = "Open"
                reportsGroup.GroupControls.AddButton(Me.openIMreports, 0)


                Me.deleteIMreports = Me.m_app.Commands.Add("ISO_MAPS.Connect", "DeleteReport")
                Me.deleteIMreports.LargeImagePath = IMresource & "\Application Icons\DeleteReport.png"
                Me.deleteIMreports.BasicCommand = True
                Me.deleteIMreports.ToolTip = "deletes an Opti-Q desktop" & vbLf & "Delete an existing report"
                Me.deleteIMreports.Caption = "Delete"
                reportsGroup.GroupControls.AddButton(Me.deleteIMreports, 0)


            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub
#End Region

#Region "Ribbon Controls"

#Region "createIMreports"
        ''' <summary>
        ''' Returns a fixed state of enabled and unchecked. The open and delete UpdateState methods
        ''' below return the same fixed state.
        ''' </summary>
        Public Sub createIMreports_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub


        Public Sub createIMreports_Click()
        End Sub
#End Region

#Region "openIMreports"
        Public Sub openIMreports_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub


        Public Sub openIMreports_Click()
        End Sub
#End Region

#Region "deleteIMreports"
        Public Sub deleteIMreports_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)
            Try
                pChecked = False
                pEnabled = True
            Catch ex As Exception
                HandleError(ex)
            End Try
        End Sub


        Public Sub deleteIMreports_Click()
        End Sub
#End Region

#End Region

#Region "IDisposable Members"
        ''' <summary>
        ''' Releases the three command references and then the application's reference. The fields
        ''' are not cleared afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.createIMreports)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.openIMreports)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.deleteIMreports)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.m_app)
        End Sub
#End Region

#Region "Private Methods"
        'Display the error message
        Private Sub HandleError(ByVal ex As System.Exception)
            ' Shows the exception message and stack trace in a message box. It is a separate copy
            ' of the help ribbon class's helper.
            MsgBox("Error: " & ex.Message & ". Stack: " & ex.StackTrace)
        End Sub

#End Region

    End Class

End Namespace
