' Lets the user view and change three custom document paths kept in the current user's registry,
' and mirrors the project's registry settings into an XML properties file. The constructor fills
' three text boxes from the Custom paths key, and the browse buttons replace a box's text with a
' chosen file. Update saves the boxes to the Custom key. Reset first copies the Default key's
' values into the boxes and then saves them the same way. Both then rebuild QMS-Properties.xml
' from the Desktop, Default and Custom keys, in the folder named by the Desktop key's Path value,
' so the registry write must come first for the file to carry the new values.
Imports Microsoft.Win32
Imports System.Xml

''' <summary>
''' Holds no fields of its own; all state lives in the three path text boxes and in registry keys
''' that are reopened on each use.
''' </summary>
Public Class frm_settings

  Public Sub New()
    InitializeComponent()

        Me.Text = "Configure CalriDex" & Chr(153) & " settings"
        GuidanceLabel.Text = ("The module below can be used to tell CalriDex" & Chr(153) & " where alternative documents/repositories are located." & ControlChars.CrLf _
        & "The Reset to Defaults button will set the locations back to those at the time of installation.")

    ' CreateSubKey opens the Custom key or creates it empty, so on a first run the lookups below
    ' return Nothing and the boxes start blank instead of failing.
    Dim loc As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
    ManualPath.Text = loc.GetValue("QualityManual")
    PolicyPath.Text = loc.GetValue("QualityPolicy")
    OrganisationPath.Text = loc.GetValue("QualityOrganisation")
    loc.Close()
  End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click


        ' Answering No leaves the boxes, the registry and the properties file as they were, and
        ' keeps the form open.
        If MsgBox("This will RESET the current path settings to the default. Do you wish to continue?", MsgBoxStyle.YesNo, "Confirm Reset") = MsgBoxResult.Yes Then

            ' The Desktop key's Path value names the folder that receives the properties file; it
            ' is read first and kept in sPath for the end of this handler.
            Dim projPath As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
            Dim sPath As String = projPath.GetValue("Path")
            projPath.Close()


            ' Copies the three installation-time defaults into the boxes; because ToString is
            ' called on each result, all three values must be present under the Default key.
            Dim vPaths As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default")

            ManualPath.Text = vPaths.GetValue("QualityManual").ToString
            PolicyPath.Text = vPaths.GetValue("QualityPolicy").ToString
            OrganisationPath.Text = vPaths.GetValue("QualityOrganisation").ToString
            vPaths.Close()

            ' Saving the boxes straight after copying them makes Custom equal Default for these
            ' three names, while QualityProcedures, QualityWorkInstructions and QualityReports
            ' keep whatever Custom already held.
            Dim cPaths As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
            cPaths.SetValue("QualityManual", ManualPath.Text)
            cPaths.SetValue("QualityPolicy", PolicyPath.Text)
            cPaths.SetValue("QualityOrganisation", OrganisationPath.Text)
            cPaths.Close()

            'Add to registry/properties file.
            Dim CompanyName, Author, Date_, Path, QGuide, cQualityManual, cQualityPolicy, cQualityOrg, cQualityProcedures, cQualityWorkInstructions, cQualityReports As XmlElement
            Dim dQualityManual, dQualityPolicy, dQualityOrg, dQualityProcedures, dQualityWorkInstructions, dQualityReports As XmlElement

            Dim doc As XmlDocument = New XmlDocument
            Dim dec As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            doc.AppendChild(dec)

            ' Root element; children are appended only after all registry reads finish, in the
            ' fixed order Desktop details, six default paths, six custom paths.
            Dim xPrj As XmlElement = doc.CreateElement("OPTI-Project")

            ' Company, Author, Date, Path and QGuide are all expected under the Desktop key, since
            ' each GetValue result is converted with ToString.
            Dim Details As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")

            CompanyName = doc.CreateElement("CompanyName")
            CompanyName.InnerText = Details.GetValue("Company").ToString()

            Author = doc.CreateElement("Author")
            Author.InnerText = Details.GetValue("Author").ToString()

            Date_ = doc.CreateElement("DateCreated")
            Date_.InnerText = Details.GetValue("Date").ToString()

            Path = doc.CreateElement("DesktopPath")
            Path.InnerText = Details.GetValue("Path").ToString()

            QGuide = doc.CreateElement("QGuide")
            QGuide.InnerText = Details.GetValue("QGuide").ToString()
            Details.Close()

            ''''''''''''''''''''''''''''''
            ' Paths (Default)
            ''''''''''''''''''''''''''''''

            Dim RDetails As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default")

            ' Six Default values are read, three more than the form shows; the element names carry
            ' a d prefix, and only the manual entry ends in Path.
            dQualityManual = doc.CreateElement("dQualityManualPath")
            dQualityManual.InnerText = RDetails.GetValue("QualityManual").ToString()

            dQualityPolicy = doc.CreateElement("dQualityPolicy")
            dQualityPolicy.InnerText = RDetails.GetValue("QualityPolicy").ToString()

            dQualityOrg = doc.CreateElement("dQualityOrganisation")
            dQualityOrg.InnerText = RDetails.GetValue("QualityOrganisation").ToString()

            dQualityProcedures = doc.CreateElement("dQualityProcedures")
            dQualityProcedures.InnerText = RDetails.GetValue("QualityProcedures").ToString()

            dQualityWorkInstructions = doc.CreateElement("dQualityWorkInstructions")
            dQualityWorkInstructions.InnerText = RDetails.GetValue("QualityWorkInstructions").ToString()

            dQualityReports = doc.CreateElement("dQualityReports")
            dQualityReports.InnerText = RDetails.GetValue("QualityReports").ToString()
            RDetails.Close()

            ''''''''''''''''''''''''''''''
            ' Paths (Custom)
            ''''''''''''''''''''''''''''''

            Dim CDetails As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")

            ' Read back from the registry after the SetValue calls above, so these reflect the
            ' text just saved, plus the three custom values this form never edits.
            cQualityManual = doc.CreateElement("cQualityManualPath")
            cQualityManual.InnerText = CDetails.GetValue("QualityManual").ToString()

            cQualityPolicy = doc.CreateElement("cQualityPolicy")
            cQualityPolicy.InnerText = CDetails.GetValue("QualityPolicy").ToString()

            cQualityOrg = doc.CreateElement("cQualityOrganisation")
            cQualityOrg.InnerText = CDetails.GetValue("QualityOrganisation").ToString()

            cQualityProcedures = doc.CreateElement("cQualityProcedures")
            cQualityProcedures.InnerText = CDetails.GetValue("QualityProcedures").ToString()

            cQualityWorkInstructions = doc.CreateElement("cQualityWorkInstructions")
            cQualityWorkInstructions.InnerText = CDetails.GetValue("QualityWorkInstructions").ToString()

            cQualityReports = doc.CreateElement("cQualityReports")
            cQualityReports.InnerText = CDetails.GetValue("QualityReports").ToString()
            CDetails.Close()

            xPrj.AppendChild(CompanyName)
            xPrj.AppendChild(Author)
            xPrj.AppendChild(Date_)
            xPrj.AppendChild(Path)
            xPrj.AppendChild(QGuide)
            xPrj.AppendChild(dQualityManual)
            xPrj.AppendChild(dQualityPolicy)
            xPrj.AppendChild(dQualityOrg)
            xPrj.AppendChild(dQualityProcedures)
            xPrj.AppendChild(dQualityWorkInstructions)
            xPrj.AppendChild(dQualityReports)
            xPrj.AppendChild(cQualityManual)
            xPrj.AppendChild(cQualityPolicy)
            xPrj.AppendChild(cQualityOrg)
            xPrj.AppendChild(cQualityProcedures)
            xPrj.AppendChild(cQualityWorkInstructions)
            xPrj.AppendChild(cQualityReports)

            ' Appending the root after the declaration makes the declaration the first node
            ' written.
            doc.AppendChild(xPrj)

            ' For example, a Path value of C:\Projects\Demo yields
            ' C:\Projects\Demo\QMS-Properties.xml; a trailing backslash in Path would give a
            ' doubled separator.
            Dim propertiesFile As String = sPath & "\QMS-Properties.xml"
            ' Given a file name, XmlTextWriter creates or overwrites the file, and Encoding.UTF8
            ' also writes a byte-order mark at its start.
            Dim xmltw As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(propertiesFile, System.Text.Encoding.UTF8)

            ' WriteTo emits the declaration and the whole tree without indentation; Close flushes
            ' the stream, so the file is incomplete until it returns.
            doc.WriteTo(xmltw)
            xmltw.Close()

      MsgBox("Paths Reset.", MsgBoxStyle.Information, "CalriDex" & Chr(153) & "settings updated")
      ' Only the reset path closes the form itself; the update path relies on UpdateButton's
      ' DialogResult.
      Close()
    End If
  End Sub

  Private Sub UpdateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateButton.Click

    ' Only Yes proceeds; No and Cancel both leave registry and file untouched. UpdateButton has
    ' DialogResult OK, so when the form is shown with ShowDialog it closes after this handler
    ' whatever the answer.
    If MsgBox("You are about to update the current project settings. Do you wish to continue?", MsgBoxStyle.YesNoCancel, "CalriDex" & Chr(153) & " Notifcation") = MsgBoxResult.Yes Then
      ' Same Desktop Path lookup as in Reset, done before any write so the target folder is known.
      Dim projPath As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Desktop")
      Dim sPath As String = projPath.GetValue("Path")
      projPath.Close()
            ' The boxes are saved as typed or browsed; an empty box stores an empty string under
            ' its name.
            Dim cPaths As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")
            cPaths.SetValue("QualityManual", ManualPath.Text)
            cPaths.SetValue("QualityPolicy", PolicyPath.Text)
            cPaths.SetValue("QualityOrganisation", OrganisationPath.Text)
            cPaths.Close()


            'Add to registry/properties file.
            Dim CompanyName, Author, Date_, Path, QGuide, cQualityManual, cQualityPolicy, cQualityOrg, cQualityProcedures, cQualityWorkInstructions, cQualityReports As XmlElement
            Dim dQualityManual, dQualityPolicy, dQualityOrg, dQualityProcedures, dQualityWorkInstructions, dQualityReports As XmlElement

            ' From here the handler builds the same file as Reset, element for element, so a
            ' change to the file layout has to be made in both handlers.
            Dim doc As XmlDocument = New XmlDocument
            Dim dec As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            doc.AppendChild(dec)

            Dim xPrj As XmlElement = doc.CreateElement("OPTI-Project")

            ' Desktop details are read again here for the file, even though sPath already came
            ' from the same key.
            Dim Details As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop")

            CompanyName = doc.CreateElement("CompanyName")
            CompanyName.InnerText = Details.GetValue("Company").ToString()

            Author = doc.CreateElement("Author")
            Author.InnerText = Details.GetValue("Author").ToString()

            Date_ = doc.CreateElement("DateCreated")
            Date_.InnerText = Details.GetValue("Date").ToString()

            Path = doc.CreateElement("DesktopPath")
            Path.InnerText = Details.GetValue("Path").ToString()

            QGuide = doc.CreateElement("QGuide")
            QGuide.InnerText = Details.GetValue("QGuide").ToString()
            Details.Close()

            ''''''''''''''''''''''''''''''
            ' Paths (Default)
            ''''''''''''''''''''''''''''''

            Dim RDetails As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default")

            ' This handler never changes the Default values, so the file records both the
            ' installation paths and the user's choices side by side.
            dQualityManual = doc.CreateElement("dQualityManualPath")
            dQualityManual.InnerText = RDetails.GetValue("QualityManual").ToString()

            dQualityPolicy = doc.CreateElement("dQualityPolicy")
            dQualityPolicy.InnerText = RDetails.GetValue("QualityPolicy").ToString()

            dQualityOrg = doc.CreateElement("dQualityOrganisation")
            dQualityOrg.InnerText = RDetails.GetValue("QualityOrganisation").ToString()

            dQualityProcedures = doc.CreateElement("dQualityProcedures")
            dQualityProcedures.InnerText = RDetails.GetValue("QualityProcedures").ToString()

            dQualityWorkInstructions = doc.CreateElement("dQualityWorkInstructions")
            dQualityWorkInstructions.InnerText = RDetails.GetValue("QualityWorkInstructions").ToString()

            dQualityReports = doc.CreateElement("dQualityReports")
            dQualityReports.InnerText = RDetails.GetValue("QualityReports").ToString()
            RDetails.Close()

            ''''''''''''''''''''''''''''''
            ' Paths (Custom)
            ''''''''''''''''''''''''''''''

            Dim CDetails As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom")

            cQualityManual = doc.CreateElement("cQualityManualPath")
            cQualityManual.InnerText = CDetails.GetValue("QualityManual").ToString()

            cQualityPolicy = doc.CreateElement("cQualityPolicy")
            cQualityPolicy.InnerText = CDetails.GetValue("QualityPolicy").ToString()

            cQualityOrg = doc.CreateElement("cQualityOrganisation")
            cQualityOrg.InnerText = CDetails.GetValue("QualityOrganisation").ToString()

            cQualityProcedures = doc.CreateElement("cQualityProcedures")
            cQualityProcedures.InnerText = CDetails.GetValue("QualityProcedures").ToString()

            cQualityWorkInstructions = doc.CreateElement("cQualityWorkInstructions")
            cQualityWorkInstructions.InnerText = CDetails.GetValue("QualityWorkInstructions").ToString()

            cQualityReports = doc.CreateElement("cQualityReports")
            cQualityReports.InnerText = CDetails.GetValue("QualityReports").ToString()
            CDetails.Close()

            xPrj.AppendChild(CompanyName)
            xPrj.AppendChild(Author)
            xPrj.AppendChild(Date_)
            xPrj.AppendChild(Path)
            xPrj.AppendChild(QGuide)
            xPrj.AppendChild(dQualityManual)
            xPrj.AppendChild(dQualityPolicy)
            xPrj.AppendChild(dQualityOrg)
            xPrj.AppendChild(dQualityProcedures)
            xPrj.AppendChild(dQualityWorkInstructions)
            xPrj.AppendChild(dQualityReports)
            xPrj.AppendChild(cQualityManual)
            xPrj.AppendChild(cQualityPolicy)
            xPrj.AppendChild(cQualityOrg)
            xPrj.AppendChild(cQualityProcedures)
            xPrj.AppendChild(cQualityWorkInstructions)
            xPrj.AppendChild(cQualityReports)

            doc.AppendChild(xPrj)

            Dim propertiesFile As String = sPath & "\QMS-Properties.xml"
            Dim xmltw As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(propertiesFile, System.Text.Encoding.UTF8)

            doc.WriteTo(xmltw)
            xmltw.Close()

    End If

  End Sub

  ''' <summary>
  ''' All three browse buttons share OpenFileDialog1, so its last chosen FileName carries over from
  ''' one button to the next.
  ''' </summary>
  Private Sub ManualBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualBrowseButton.Click
    ' Cancelling the dialog leaves the box unchanged; a chosen file reaches the registry only when
    ' Update is clicked and confirmed.
    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
      ManualPath.Text = OpenFileDialog1.FileName
    End If
  End Sub

  Private Sub PolicyBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PolicyBrowseButton.Click
    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
      PolicyPath.Text = OpenFileDialog1.FileName
    End If
  End Sub

  Private Sub OrganisationBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OrganisationBrowseButton.Click
    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
      OrganisationPath.Text = OpenFileDialog1.FileName
    End If
  End Sub

  ''' <summary>
  ''' Closes without saving: box edits not yet written by Update are discarded, and the next opening
  ''' reloads the boxes from the Custom key.
  ''' </summary>
  Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
    Me.Close()
  End Sub
End Class
