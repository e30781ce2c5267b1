' Adds a "Desktop" ribbon group with four commands to the Mindjet MindManager host, and handles
' them to create, open, delete and archive a desktop folder of quality-management maps and
' documents. Creating runs in order: a dialog, then CreateDesktop, which reads the Desktop
' registry values, builds folders, copies templates, links the maps and writes QMS-Properties.xml,
' then ReplaceCompanyPlaceholder. Opening reverses part of that by loading QMS-Properties.xml and
' copying its values back into the current user's registry. The fields DesktopPath, CompName and
' CreationDate carry state between these calls, and the registry keys under the current user are
' shared with the forms this class shows.
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices.Marshal
Imports Mindjet.MindManager.Interop


Namespace ISO_Ribbon_Data
	''' <summary>
	''' Owns the four command objects and the application reference, and releases them as COM
	''' objects in Dispose.
	''' </summary>
	Friend Class iso_ribbon_desktop_file
		Implements System.IDisposable

		Private m_app As Application
		''' <summary>
		''' Root folder of the installed templates and icons, built from the Program Files folder;
		''' every template copy in CreateDesktop reads from below it.
		''' </summary>
		Private IMresource As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\BrimeVia\OPTi-Q\Opti-Q Data\Resources"
		''' <summary>
		''' Dashboard map opened by CreateDesktop; it stays set after that method closes it.
		''' </summary>
		Private wMap As Document
		''' <summary>
		''' Filled from the registry by CreateDesktop, ReplaceCompanyPlaceholder and the archive
		''' handler; each of them reads it again rather than trusting an earlier value.
		''' </summary>
		Private CompName As String
		Private CreationDate As String
		Private DesktopPath As String
		''' <summary>
		''' Loop variables shared across methods: ReplaceCompanyPlaceholder reuses cTopic as its For
		''' Each variable, so a value left here by one method is overwritten by the next.
		''' </summary>
		Private cTopic As Topic, cDoc As Document
		'Desktop Commands
		Private WithEvents createIMdesktop As Command
		''' <summary>
		''' The four command fields are declared WithEvents so that the Handles clauses below can
		''' attach their UpdateState and Click handlers.
		''' </summary>
		Private WithEvents openIMdesktop As Command
		Private WithEvents deleteIMdesktop As Command
		Private WithEvents archiveIMdesktop As Command

		''' <summary>
		''' Builds the ribbon tab and group, then creates each command, sets its icon, tooltip and
		''' caption, and adds it as a button; any exception is shown through HandleError, leaving
		''' later commands unset.
		''' </summary>
		Public Sub New(ByVal app As Application)
			Try
				m_app = app
				'CREATE RIBBON
				Dim iso_ribbon As RibbonTab = Ribbons.CreateRibbon(m_app, "OPTi-Q" & Chr(153), "urn:ISO_Map_Ribbon")
				Dim desktop_grp As RibbonGroup = Ribbons.CreateGroupTab(iso_ribbon, "Desktop", "urn:ISO_Map_Ribbon_Tab_Desktop")
				'Open Desktop
				openIMdesktop = m_app.Commands.Add("ISO_MAPS.Connect", "Open")
				openIMdesktop.LargeImagePath = IMresource & "\Application Icons\OpenIMD.png"
				openIMdesktop.BasicCommand = True
				openIMdesktop.ToolTip = "Opens an existing OPTi-Q" & Chr(153) & " desktop" & vbLf & "Open Desktop"
				openIMdesktop.Caption = "Open"
				desktop_grp.GroupControls.AddButton(openIMdesktop, 0)
				'Create New Desktop
				createIMdesktop = m_app.Commands.Add("ISO_MAPS.Connect", "Create")
				createIMdesktop.ImagePath = IMresource & "\Application Icons\CreateIMD.png"
				createIMdesktop.BasicCommand = True
				createIMdesktop.ToolTip = "Creates a new OPTi-Q" & Chr(153) & " desktop and associated documents." & vbLf & "Create Desktop"
				createIMdesktop.Caption = "Create"
				desktop_grp.GroupControls.AddButton(createIMdesktop, 0)
				'Delete Desktop
				deleteIMdesktop = m_app.Commands.Add("ISO_MAPS.Connect", "Delete")
				deleteIMdesktop.ImagePath = IMresource & "\Application Icons\DeleteIMD.png"
				deleteIMdesktop.BasicCommand = True
				deleteIMdesktop.ToolTip = "Deletes an existing OPTi-Q" & Chr(153) & " desktop" & vbLf & "Delete Desktop"
				deleteIMdesktop.Caption = "Delete"
				desktop_grp.GroupControls.AddButton(deleteIMdesktop, 0)
				'Archive Desktop
				archiveIMdesktop = m_app.Commands.Add("ISO_MAPS.Connect", "Archive")
				archiveIMdesktop.ImagePath = IMresource & "\Application Icons\ArchiveIMD.png"
				archiveIMdesktop.BasicCommand = True
				archiveIMdesktop.ToolTip = "Archives an existing OPTi-Q" & Chr(153) & " desktop" & vbLf & "Archive Desktop"
				archiveIMdesktop.Caption = "Archive"
				desktop_grp.GroupControls.AddButton(archiveIMdesktop, 0)
			Catch ex As Exception
				HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' Keeps the Create command always enabled and never checked.
		''' </summary>
		Public Sub createIMdesktop_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles createIMdesktop.UpdateState
			Try
				pChecked = False
				pEnabled = True
			Catch ex As Exception
				HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' Runs the whole create flow, but only when the creation dialog returns OK; any other
		''' result leaves files and registry untouched.
		''' </summary>
		Public Sub createIMdesktop_Click() Handles createIMdesktop.Click
			' Makes sure the Desktop key exists before the dialog opens, so the OpenSubKey call in
			' CreateDesktop finds a key rather than Nothing.
			Dim desktop As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
			Dim createDesk As New frm_create_desktop
			' ReplaceCompanyPlaceholder must run after CreateDesktop, since it depends on the
			' DesktopPath field that CreateDesktop sets and on the manual map it copies.
			If createDesk.ShowDialog() = Windows.Forms.DialogResult.OK Then
				CreateDesktop()
				ReplaceCompanyPlaceholder()
			End If
		End Sub

		''' <summary>
		''' Builds a new desktop under the Path registry value: it creates folders, copies templates
		''' (overwriting files of the same name), formats and links the dashboard and the sub-maps,
		''' then writes QMS-Properties.xml and shows a notice; it has no error handling, so a
		''' failure stops it part way.
		''' </summary>
		Public Sub CreateDesktop()

			Dim desktop As RegistryKey
			' Precondition: the Desktop key must exist and hold Path, Company and Date; the click
			' handler creates the key, and CStr turns a missing value into an empty string.
			desktop = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
			DesktopPath = CStr(desktop.GetValue("Path"))
			CompName = CStr(desktop.GetValue("Company"))
			CreationDate = CStr(desktop.GetValue("Date"))


			' The status form is shown modelessly and updated step by step; ProgressBar1 values
			' are set by hand, so any new step needs its value placed in sequence.
			Dim frmStat As New frmStatus
			frmStat.Show()
			frmStat.Label2.Text = "\Opti-Q Procedures"
			frmStat.ProgressBar1.Value = 1
			' CreateDirectory also creates any missing parents and does nothing if the folder
			' exists, so running this over an existing desktop does not fail here.
			Directory.CreateDirectory(DesktopPath & "\OQ Procedures")
			'Dir archives
			Directory.CreateDirectory(DesktopPath & "\OQ Archives\Procedures")
			Directory.CreateDirectory(DesktopPath & "\OQ Archives\Work Instructions")
			Directory.CreateDirectory(DesktopPath & "\OQ Archives\Reports")

			frmStat.Label2.Text = "\Opti-Q Work Instructions"
			frmStat.ProgressBar1.Value = 2
			Directory.CreateDirectory(DesktopPath & "\OQ Work Instructions")

			frmStat.Label2.Text = "\Opti-Q Documents"
			frmStat.ProgressBar1.Value = 3
			Directory.CreateDirectory(DesktopPath & "\OQ Reports")

			frmStat.Label2.Text = "\Opti-Q Templates"
			frmStat.ProgressBar1.Value = 3
			'Dir Templates
			Directory.CreateDirectory(DesktopPath & "\OQ Templates\Procedures")
			Directory.CreateDirectory(DesktopPath & "\OQ Templates\Work Instructions")
			Directory.CreateDirectory(DesktopPath & "\OQ Templates\Records")
			Directory.CreateDirectory(DesktopPath & "\OQ Templates\Reports")
			Directory.CreateDirectory(DesktopPath & "\OQ Templates\Plans")

			frmStat.Label2.Text = "\Opti-Q Desktop Dashboard.mmap"
			' The template copies below pass True for overwrite, so an earlier desktop in the same
			' folder has these files replaced.
			frmStat.ProgressBar1.Value = 4
			'MMAP
			File.Copy(IMresource & "\Map Templates\Default Map Template.mmap", DesktopPath & "\OQ Desktop Dashboard.mmap", True)

			frmStat.Label2.Text = "\Opti-Q Org Chart.mmap"
			frmStat.ProgressBar1.Value = 5
			File.Copy(IMresource & "\Map Templates\QA Org Chart Template.mmap", DesktopPath & "\OQ Org Chart.mmap", True)

			'QMSQP.doc
			frmStat.Label2.Text = "\Opti-Q Policy.mmap"
			frmStat.ProgressBar1.Value = 6
			File.Copy(IMresource & "\Procedure Templates\Template-QMSQP.doc", DesktopPath & "\QMSQP.doc", True)
			'OQ Manual.mmap
			frmStat.Label2.Text = "\Opti-Q Manual.mmap"
			frmStat.ProgressBar1.Value = 7
			File.Copy(IMresource & "\Map Templates\QA Manual Template.mmap", DesktopPath & "\OQ Manual.mmap", True)
			'OQ Dash
			frmStat.Label2.Text = "\Opti-Q Procedures Dashboard.mmap"
			frmStat.ProgressBar1.Value = 8
			File.Copy(IMresource & "\Map Templates\QA Procedures Template.mmap", DesktopPath & "\OQ Procedures Dashboard.mmap", True)
			'WI Dash
			frmStat.Label2.Text = "\Opti-Q Work Instructions Dashboard.mmap"
			frmStat.ProgressBar1.Value = 9
			File.Copy(IMresource & "\Map Templates\QA Work Instructions Template.mmap", DesktopPath & "\OQ Work Instructions Dashboard.mmap", True)
			'Reports Dash.
			frmStat.Label2.Text = "\Opti-Q Reports Dashboard.mmap"
			frmStat.ProgressBar1.Value = 10
			File.Copy(IMresource & "\Map Templates\QA Reports Template.mmap", DesktopPath & "\OQ Reports Dashboard.mmap", True)

			frmStat.Label2.Text = "Initializing Opti-Q Desktop Dashboard"
			frmStat.ProgressBar1.Value = 11
			' Opens the freshly copied dashboard; the later hyperlinks use bare file names, which
			' resolve because every linked file was copied into this same folder.
			wMap = m_app.Documents.Open(DesktopPath & "\OQ Desktop Dashboard.mmap", , False)
			'Add title/Properties to mmap
			wMap.CentralTopic.Shape.SetTypes(MmStandardTopicShape.mmStandardTopicShapeRoundedRectangle, MmFloatingTopicShape.mmFloatingTopicShapeNone, MmCalloutTopicShape.mmCalloutTopicShapeNone)
			wMap.CentralTopic.TextColor.SetARGB(255, 255, 255, 255)
			wMap.CentralTopic.Font.Size = 10
			wMap.CentralTopic.Text = "Opti-Q Desktop" & vbNewLine & CompName
			wMap.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
			wMap.CentralTopic.Title.ReadOnly = True

			' Walks every topic in the dashboard and acts only on exact, case-sensitive text
			' matches; each matched topic is linked to its file, and the matching sub-map is
			' opened, given a link back to the dashboard and a company title, then saved and
			' closed.
			For Each cTopic In wMap.Range(MmRange.mmRangeAllTopics)
				'Add links to documents
				If cTopic.Text = "QMS Manual" Then
					cTopic.CreateHyperlink("OQ Manual.mmap")
					cTopic.Title.ReadOnly = True
					cDoc = m_app.Documents.Open(DesktopPath & "\OQ Manual.mmap", , False)
					cDoc.CentralTopic.CreateHyperlink("OQ Desktop Dashboard.mmap")
					cDoc.CentralTopic.Font.Size = 10
					cDoc.CentralTopic.Text = "QMS Manual" & vbNewLine & CompName
					cDoc.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
					cDoc.CentralTopic.Title.ReadOnly = True
					cDoc.Save()
					cDoc.Close()
				End If
				' The policy topic links to a Word file copied earlier, so no map is opened for
				' it.
				If cTopic.Text = "QMS Policy" Then
					cTopic.CreateHyperlink("QMSQP.doc")
					cTopic.Title.ReadOnly = True
				End If
				If cTopic.Text = "QMS Organisation" Then
					cTopic.CreateHyperlink("OQ Org Chart.mmap")
					cTopic.Title.ReadOnly = True
					cDoc = m_app.Documents.Open(DesktopPath & "\OQ Org Chart.mmap", , False)
					cDoc.CentralTopic.CreateHyperlink("OQ Desktop Dashboard.mmap")
					cDoc.CentralTopic.Font.Size = 10
					cDoc.CentralTopic.Text = "QMS Organisation" & vbNewLine & CompName
					cDoc.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
					cDoc.CentralTopic.Title.ReadOnly = True
					cDoc.Save()
					cDoc.Close()
				End If
				If cTopic.Text = "QMS Procedures" Then
					cTopic.CreateHyperlink("OQ Procedures Dashboard.mmap")
					cTopic.Title.ReadOnly = True
					cDoc = m_app.Documents.Open(DesktopPath & "\OQ Procedures Dashboard.mmap", , False)
					cDoc.CentralTopic.CreateHyperlink("OQ Desktop Dashboard.mmap")
					cDoc.CentralTopic.Font.Size = 10
					cDoc.CentralTopic.Text = "QMS Procedures" & vbNewLine & CompName
					cDoc.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
					cDoc.CentralTopic.Title.ReadOnly = True
					cDoc.Save()
					cDoc.Close()
				End If
				If cTopic.Text = "QMS Work Instructions" Then
					cTopic.CreateHyperlink("OQ Work Instructions Dashboard.mmap")
					cTopic.Title.ReadOnly = True
					cDoc = m_app.Documents.Open(DesktopPath & "\OQ Work Instructions Dashboard.mmap", , False)
					cDoc.CentralTopic.CreateHyperlink("OQ Desktop Dashboard.mmap")
					cDoc.CentralTopic.Font.Size = 10
					cDoc.CentralTopic.Text = "QMS Work Instructions" & vbNewLine & CompName
					cDoc.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
					cDoc.CentralTopic.Title.ReadOnly = True
					cDoc.Save()
					cDoc.Close()
				End If
				If cTopic.Text = "QMS Reports" Then
					cTopic.CreateHyperlink("OQ Reports Dashboard.mmap")
					cTopic.Title.ReadOnly = True
					cDoc = m_app.Documents.Open(DesktopPath & "\OQ Reports Dashboard.mmap", , False)
					cDoc.CentralTopic.CreateHyperlink("OQ Desktop Dashboard.mmap")
					cDoc.CentralTopic.Font.Size = 10
					cDoc.CentralTopic.Text = "QMS Reports" & vbNewLine & CompName
					cDoc.CentralTopic.TextLabels.AddTextLabel("Created: " & CreationDate)
					cDoc.CentralTopic.Title.ReadOnly = True
					cDoc.Save()
					cDoc.Close()
				End If
				' Advances once per topic visited, matched or not, so the final value depends on
				' how many topics the dashboard template holds.
				frmStat.ProgressBar1.Value = frmStat.ProgressBar1.Value + 1
			Next

			' The dashboard is saved only after all sub-maps, so the links set in the loop are
			' written in one save.
			wMap.Save()
			wMap.Close()
			'Create QMS-Properties.xml
			Dim xmlDoc As New XmlDocument
			' The XML gets a UTF-8 declaration and a single OPTI-Project root, with children
			' appended later in a fixed order.
			Dim declaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
			xmlDoc.AppendChild(declaration)
			Dim root As XmlElement = xmlDoc.CreateElement("OPTI-Project")


			'Read the key properties from the registry.
			desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
			'Create Company 
			Dim nCompanyName As XmlElement = xmlDoc.CreateElement("CompanyName")
			' Each value read here must exist under its key: GetValue returns Nothing for a
			' missing name, and ToString on Nothing throws.
			nCompanyName.InnerText = desktop.GetValue("Company").ToString
			'Create Author
			Dim nAuthor As XmlElement = xmlDoc.CreateElement("Author")
			nAuthor.InnerText = desktop.GetValue("Author").ToString
			'Create Date 
			Dim nDateCreated As XmlElement = xmlDoc.CreateElement("DateCreated")
			nDateCreated.InnerText = desktop.GetValue("Date").ToString
			'Create Desktop Path 
			Dim nDesktopPath As XmlElement = xmlDoc.CreateElement("DesktopPath")
			nDesktopPath.InnerText = desktop.GetValue("Path").ToString
			'Create QGuide
			Dim nQGuide As XmlElement = xmlDoc.CreateElement("QGuide")
			nQGuide.InnerText = desktop.GetValue("QGuide").ToString
			'Paths
			desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default")
			'Create d Path 
			Dim ndQualityManualPath As XmlElement = xmlDoc.CreateElement("dQualityManualPath")
			' The next six values come from the Default paths key and go into elements prefixed
			' "d"; the six after that come from the Custom key with a "c" prefix.
			ndQualityManualPath.InnerText = desktop.GetValue("QualityManual").ToString
			'd QualityPolicy
			Dim ndQualityPolicy As XmlElement = xmlDoc.CreateElement("dQualityPolicy")
			ndQualityPolicy.InnerText = desktop.GetValue("QualityPolicy").ToString
			'd QualityOrganisation
			Dim ndQualityOrganisation As XmlElement = xmlDoc.CreateElement("dQualityOrganisation")
			ndQualityOrganisation.InnerText = desktop.GetValue("QualityOrganisation").ToString
			'd QualityProcedures
			Dim ndQualityProcedures As XmlElement = xmlDoc.CreateElement("dQualityProcedures")
			ndQualityProcedures.InnerText = desktop.GetValue("QualityProcedures").ToString
			'd QualityWorkInstructions
			Dim ndQualityWorkInstructions As XmlElement = xmlDoc.CreateElement("dQualityWorkInstructions")
			ndQualityWorkInstructions.InnerText = desktop.GetValue("QualityWorkInstructions").ToString
			'd QualityReports
			Dim ndQualityReports As XmlElement = xmlDoc.CreateElement("dQualityReports")
			ndQualityReports.InnerText = desktop.GetValue("QualityReports").ToString
			desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
			'Create c Path 
			Dim ncQualityManualPath As XmlElement = xmlDoc.CreateElement("cQualityManualPath")
			ncQualityManualPath.InnerText = desktop.GetValue("QualityManual").ToString
			'c QualityPolicy
			Dim ncQualityPolicy As XmlElement = xmlDoc.CreateElement("cQualityPolicy")
			ncQualityPolicy.InnerText = desktop.GetValue("QualityPolicy").ToString
			'c QualityOrganisation
			Dim ncQualityOrganisation As XmlElement = xmlDoc.CreateElement("cQualityOrganisation")
			ncQualityOrganisation.InnerText = desktop.GetValue("QualityOrganisation").ToString
			'c QualityProcedures
			Dim ncQualityProcedures As XmlElement = xmlDoc.CreateElement("cQualityProcedures")
			ncQualityProcedures.InnerText = desktop.GetValue("QualityProcedures").ToString
			'c QualityWorkInstructions
			Dim ncQualityWorkInstructions As XmlElement = xmlDoc.CreateElement("cQualityWorkInstructions")
			ncQualityWorkInstructions.InnerText = desktop.GetValue("QualityWorkInstructions").ToString
			'c QualityReports
			Dim ncQualityReports As XmlElement = xmlDoc.CreateElement("cQualityReports")
			ncQualityReports.InnerText = desktop.GetValue("QualityReports").ToString

			' Append order is the file format: openIMdesktop_Click reads the children by position,
			' so index 0 is CompanyName, 4 is QGuide, 5 to 10 are the default paths and 11 to 16
			' the custom paths, 17 children in all.
			root.AppendChild(nCompanyName)
			root.AppendChild(nAuthor)
			root.AppendChild(nDateCreated)
			root.AppendChild(nDesktopPath)
			root.AppendChild(nQGuide)

			root.AppendChild(ndQualityManualPath)
			root.AppendChild(ndQualityPolicy)
			root.AppendChild(ndQualityOrganisation)
			root.AppendChild(ndQualityProcedures)
			root.AppendChild(ndQualityWorkInstructions)
			root.AppendChild(ndQualityReports)

			root.AppendChild(ncQualityManualPath)
			root.AppendChild(ncQualityPolicy)
			root.AppendChild(ncQualityOrganisation)
			root.AppendChild(ncQualityProcedures)
			root.AppendChild(ncQualityWorkInstructions)
			root.AppendChild(ncQualityReports)


			xmlDoc.AppendChild(root)
			' Writes the file to the desktop root, where openIMdesktop_Click later loads it from.
			Dim writer As New XmlTextWriter(DesktopPath & "\QMS-Properties.xml", System.Text.Encoding.UTF8)
			xmlDoc.WriteTo(writer)
			writer.Close()

			frmStat.Label2.Text = "Generation of Opti-Q QMS successful"


			frmStat.Close()

			'notify
			Dim frmnot As New frmNotify()
			' The notice form is disposed whichever button closes it.
			If frmnot.ShowDialog() = DialogResult.OK Then
				frmnot.Dispose()
			Else : frmnot.Dispose()
			End If

		End Sub

		''' <summary>
		''' Replaces every "%Company%" in the notes of the manual map with the Company registry
		''' value, then saves and closes it; DesktopPath must already be set, as CreateDesktop does.
		''' </summary>
		Public Sub ReplaceCompanyPlaceholder()
			Dim desktop As RegistryKey
			desktop = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
			CompName = CStr(desktop.GetValue("Company"))
			Dim doc As Document
			doc = m_app.Documents.Open(DesktopPath & "\OQ Manual.mmap", , False)
			For Each cTopic In doc.Range(MmRange.mmRangeAllTopics)
				Dim str As String = cTopic.Notes.TextRTF
				' InStr with Binary compare is case-sensitive and returns 0 when absent, so only
				' the exact token is replaced; it is matched inside the RTF source, so it must
				' appear there unbroken. For example, a note "Welcome to %Company%" with Company
				' "Example Ltd" becomes "Welcome to Example Ltd".
				If InStr(str, "%Company%", CompareMethod.Binary) <> 0 Then
					str = str.Replace("%Company%", CompName)
					cTopic.Notes.TextRTF = str
					cTopic.Notes.Commit()
				End If
			Next
			doc.Save()
			doc.Close()

		End Sub

		''' <summary>
		''' Keeps the Open command always enabled and never checked.
		''' </summary>
		Public Sub openIMdesktop_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles openIMdesktop.UpdateState
			Try
				pChecked = False
				pEnabled = True
			Catch ex As Exception
				HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' Asks for a desktop root folder, stores it as Path in the registry, opens its dashboard
		''' zoomed, then copies the values in QMS-Properties.xml back into the Desktop, Default and
		''' Custom registry keys.
		''' </summary>
		Public Sub openIMdesktop_Click() Handles openIMdesktop.Click
			Dim desktop As RegistryKey
			desktop = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
			' The null-conditional call gives Nothing when the key is absent, and CStr turns that
			' into an empty string; the value is replaced anyway once a folder is picked.
			DesktopPath = CStr(desktop?.GetValue("Path"))


			Dim openDesktop As New FolderBrowserDialog
			openDesktop.Description = "Please select the Root folder for the QMS you wish to open in OPTi-Q" & Chr(153)
			' Cancelling leaves the registry and open documents unchanged.
			If openDesktop.ShowDialog() <> DialogResult.OK Then Exit Sub
			DesktopPath = openDesktop.SelectedPath
			desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
			desktop.SetValue("Path", DesktopPath)

			' The dashboard is opened before the Try, so a missing dashboard file is not caught by
			' the handler below.
			Dim doc As Document = m_app.Documents.Open(DesktopPath & "\OQ Desktop Dashboard.mmap", , -1)
			doc.Zoom(MmZoomOption.mmZoomOptionFitToMap)
			doc.ZoomFactor = 1.45
			Try

				Dim xmlDoc As New XmlDocument()
				' With no resolver, Load does not fetch external DTDs or entities referenced by
				' the file.
				xmlDoc.XmlResolver = Nothing
				xmlDoc.Load(DesktopPath & "\QMS-Properties.xml")
				' The XPath selects the document root, so the loop body runs at most once.
				Dim nodes As XmlNodeList = xmlDoc.SelectNodes("/OPTI-Project")
				Dim node As XmlNode
				Dim Company As String
				Dim Author As String
				Dim dateString As String
				Dim savedPath As String
				Dim QGuide As String
				Dim dQualityManualPath As String
				Dim dQualityPolicy As String
				Dim dQualityOrganisation As String
				Dim dQualityProcedures As String
				Dim dQualityWorkInstructions As String
				Dim dQualityReports As String
				Dim cQualityManualPath As String
				Dim cQualityPolicy As String
				Dim cQualityOrganisation As String
				Dim cQualityProcedures As String
				Dim cQualityWorkInstructions As String
				Dim cQualityReports As String
				For Each node In nodes

					' Children are read by position, not by name, so the file must keep the
					' 17-element order CreateDesktop writes; fewer children make Item return
					' Nothing and the InnerText read throws into the Catch.
					Company = node.ChildNodes.Item(0).InnerText
					Author = node.ChildNodes.Item(1).InnerText
					dateString = node.ChildNodes.Item(2).InnerText
					savedPath = node.ChildNodes.Item(3).InnerText
					QGuide = node.ChildNodes.Item(4).InnerText
					dQualityManualPath = node.ChildNodes.Item(5).InnerText
					dQualityPolicy = node.ChildNodes.Item(6).InnerText
					dQualityOrganisation = node.ChildNodes.Item(7).InnerText
					dQualityProcedures = node.ChildNodes.Item(8).InnerText
					dQualityWorkInstructions = node.ChildNodes.Item(9).InnerText
					dQualityReports = node.ChildNodes.Item(10).InnerText

					cQualityManualPath = node.ChildNodes.Item(11).InnerText
					cQualityPolicy = node.ChildNodes.Item(12).InnerText
					cQualityOrganisation = node.ChildNodes.Item(13).InnerText
					cQualityProcedures = node.ChildNodes.Item(14).InnerText
					cQualityWorkInstructions = node.ChildNodes.Item(15).InnerText
					cQualityReports = node.ChildNodes.Item(16).InnerText

					' Desktop values are written back under their registry names; savedPath is
					' read but the Path value keeps the folder chosen above.
					desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")
					desktop.SetValue("Company", Company)
					desktop.SetValue("Author", Author)
					desktop.SetValue("Date", dateString)
					desktop.SetValue("QGuide", QGuide)
					desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default")
					desktop.SetValue("QualityManual", dQualityManualPath)
					desktop.SetValue("QualityPolicy", dQualityPolicy)
					desktop.SetValue("QualityOrganisation", dQualityOrganisation)
					desktop.SetValue("QualityProcedures", dQualityProcedures)
					desktop.SetValue("QualityWorkInstructions", dQualityWorkInstructions)
					desktop.SetValue("QualityReports", dQualityReports)

					desktop = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
					desktop.SetValue("QualityManual", cQualityManualPath)
					desktop.SetValue("QualityPolicy", cQualityPolicy)
					desktop.SetValue("QualityOrganisation", cQualityOrganisation)
					desktop.SetValue("QualityProcedures", cQualityProcedures)
					desktop.SetValue("QualityWorkInstructions", cQualityWorkInstructions)
					desktop.SetValue("QualityReports", cQualityReports)

				Next
			Catch ex As Exception
				HandleError(ex)
			End Try

		End Sub

		''' <summary>
		''' Enables Delete only when the host has no documents open, so no map inside the folder
		''' being deleted is still open.
		''' </summary>
		Public Sub deleteIMdesktop_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles deleteIMdesktop.UpdateState
			Try
				If m_app.Documents.Count >= 1 Then
					pChecked = False
					pEnabled = False
				Else
					pChecked = False
					pEnabled = True
				End If
			Catch ex As Exception
				HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' Deletes a folder the user picks plus the Desktop registry key; both branches ask for a
		''' folder and a confirmation, and the first one also asks whether to search when no Path is
		''' stored.
		''' </summary>
		Public Sub deleteIMdesktop_Click() Handles deleteIMdesktop.Click

			Dim key As RegistryKey = Registry.CurrentUser
			Dim desktop As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
			DesktopPath = CStr(desktop?.GetValue("Path"))
			' An empty Path, either from a missing key or a missing value, means no desktop is
			' recorded.
			If DesktopPath = "" Then
				If MsgBox("There is currently no OPTi-Q" & Chr(153) & " desktop to delete." & vbNewLine & _
				"Do you wish to locate the desktop manually?", MsgBoxStyle.YesNo, "OPTi-Q" & Chr(153) & " Information") = MsgBoxResult.Yes Then
					'Let's locate the desktop so we can delete it
					Dim locateIMD As New FolderBrowserDialog
					locateIMD.Description = "Please locate the OPTi-Q" & Chr(153) & " QMS Desktop that you would like to delete."
					If locateIMD.ShowDialog() = DialogResult.OK Then
						Dim toDelete As String = locateIMD.SelectedPath
						If MsgBox("Do you really want to delete this desktop?" & vbNewLine & "ALL associated documents located in this folder will be removed PERMANENTLY." & vbNewLine & _
										"Do you wish to continue?", MsgBoxStyle.YesNo, "OPTi-Q" & Chr(153) & " Confirmation") = MsgBoxResult.Yes Then
							' Deletes the chosen folder with all of its files and subfolders; the
							' folder is whatever the user picked, not checked against the stored
							' Path.
							FileIO.FileSystem.DeleteDirectory(toDelete, FileIO.DeleteDirectoryOption.DeleteAllContents)
							' Removes the Desktop key and everything under it, so a later Create
							' or Open starts from an empty key.
							key.DeleteSubKeyTree("Software\Opti-Q\DeskTop")
						End If
					Else : locateIMD.Dispose()
					End If
				End If
			Else
				Dim locateIMD As New FolderBrowserDialog
				locateIMD.Description = "Please locate the OPTi-Q" & Chr(153) & " QMS Desktop that you would like to delete."
				If locateIMD.ShowDialog() = DialogResult.OK Then
					Dim toDelete As String = locateIMD.SelectedPath
					If MsgBox("Do you really want to delete this desktop?" & vbNewLine & "ALL associated documents located in this folder will be removed PERMANENTLY." & vbNewLine & _
									"Do you wish to continue?", MsgBoxStyle.YesNo, "OPTi-Q" & Chr(153) & " Confirmation") = MsgBoxResult.Yes Then
						FileIO.FileSystem.DeleteDirectory(toDelete, FileIO.DeleteDirectoryOption.DeleteAllContents)
						key.DeleteSubKeyTree("Software\Opti-Q\DeskTop")
					End If
				Else : locateIMD.Dispose()
				End If
			End If
		End Sub

		''' <summary>
		''' Same rule as Delete: Archive is enabled only while no document is open in the host.
		''' </summary>
		Public Sub archiveIMdesktop_UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean) Handles archiveIMdesktop.UpdateState
			Try
				If m_app.Documents.Count >= 1 Then
					pChecked = False
					pEnabled = False
				Else
					pChecked = False
					pEnabled = True
				End If
			Catch ex As Exception
				HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' Copies a user-chosen source folder into a new folder named from the company, under a
		''' user-chosen target.
		''' </summary>
		Public Sub archiveIMdesktop_Click() Handles archiveIMdesktop.Click

			Dim desktop As RegistryKey
			desktop = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
			CompName = CStr(desktop?.GetValue("Company"))
			If MsgBox("This will allow you to archive or back-up your OPTi-Q" & Chr(153) & " desktop, do you wish to proceed?", MsgBoxStyle.YesNo, "OPTi-Q" & Chr(153) & " Confirmation") = MsgBoxResult.Yes Then
				Dim sFol As String, tFol As String
				Dim sFolBrowse As New FolderBrowserDialog
				sFolBrowse.Description = "Please select the source folder of the OPTi-Q" & Chr(153) & " desktop."
				If sFolBrowse.ShowDialog() = DialogResult.OK Then
					sFol = sFolBrowse.SelectedPath
				Else : sFolBrowse.Dispose()
					' Cancelling either folder prompt ends the command with nothing copied.
					Exit Sub
				End If
				' The same dialog object is reused for the target prompt, so it opens on the
				' source folder just chosen.
				sFolBrowse.Description = "Please select the target folder where you would like to archive the OPTi-Q" & Chr(153) & " desktop."
				If sFolBrowse.ShowDialog() = DialogResult.OK Then
					tFol = sFolBrowse.SelectedPath
				Else : sFolBrowse.Dispose()
					Exit Sub
				End If
				' The archive folder is named from the Company value: target "D:\Backup" and
				' company "Example" give "D:\Backup\QMS-Example-Archive"; an empty company gives
				' "QMS--Archive".
				FileIO.FileSystem.CreateDirectory(tFol & "\QMS-" & CompName & "-Archive")
				' CopyDirectory without an overwrite flag throws if a file of the same name
				' already exists in the archive folder, so archiving twice to one target fails on
				' the second run.
				FileIO.FileSystem.CopyDirectory(sFol, tFol & "\QMS-" & CompName & "-Archive")
				MsgBox("Your OPTi-Q" & Chr(153) & " desktop has been archived to: " & tFol & "\QMS-" & CompName & "-Archive", MsgBoxStyle.Information, "OPTi-Q" & Chr(153) & " Notification")
			End If

		End Sub

		''' <summary>
		''' Releases the four command COM objects and the application reference; the class must not
		''' be used after this.
		''' </summary>
		Public Sub Dispose() Implements System.IDisposable.Dispose
			ReleaseComObject(createIMdesktop)
			ReleaseComObject(openIMdesktop)
			ReleaseComObject(deleteIMdesktop)
			ReleaseComObject(archiveIMdesktop)
			ReleaseComObject(m_app)
		End Sub

		''' <summary>
		''' Shows the message and stack trace to the user and does not rethrow, so callers continue
		''' after an error.
		''' </summary>
		Private Sub HandleError(ByVal ex As Exception)
			MsgBox("Error: " & ex.Message & ". Stack: " & ex.StackTrace)
		End Sub

	End Class

End Namespace
