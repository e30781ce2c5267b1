' Provides a dialog that collects a company name, author, date and target folder, then records
' them in the current user's registry. The folder button and the company name handler keep
' DesktopPath in step with each other. The Create button checks that a path exists and calls
' CreateRegistryEntries. It then sets DialogResult to OK, so a caller using ShowDialog sees
' success.
Imports Microsoft.Win32
Public Class frm_create_desktop

    Dim DesktopPath, DateCreated, CompName, Author As String
    ''' <summary>
    ''' Written as a string, so the QGuide value is stored as REG_SZ rather than a number.
    ''' </summary>
    Dim Qguide As String = "1"

    Dim RegKey As Microsoft.Win32.RegistryKey
    Public IMresource As String = Environ("ProgramFiles") & "\Opti-Q Data\"

    Sub New()
        Me.InitializeComponent()
        Me.Text = "Create new OPTi-Q" & Chr(153) & " Desktop"

    End Sub
    Public Sub CreateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateButton.Click
        ' ToShortDateString follows the current culture, so the stored date format depends on the
        ' user's regional settings.
        DateCreated = CreationDate.Value.ToShortDateString()
        CompName = CoName.Text
        Author = CreatedBy.Text
        ' Only the save path is required here; company and author are written even when they are
        ' empty strings.
        If DesktopPath = "" Then
            MsgBox("Please choose where to save the desktop.", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
            Exit Sub
        End If
        CreateRegistryEntries()
        ' On a form shown with ShowDialog, assigning DialogResult closes the form and returns OK
        ' to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Public Sub SaveLocationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveLocationButton.Click

        ' Cancelling leaves any earlier DesktopPath and SaveLocation text unchanged.
        If FolderBrowserDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' Built from the company name, here and again when it changes: C:\Docs with company Acme gives
        ' C:\Docs\QMS-Acme\, whose trailing backslash lets the file names below be appended
        ' directly.
        DesktopPath = FolderBrowserDialog1.SelectedPath & "\QMS-" & CompName & "\"
        SaveLocation.Text = DesktopPath

    End Sub
    Public Sub CreateRegistryEntries()
        ' CreateSubKey opens the key if it already exists, so running Create again overwrites the
        ' earlier values.
        RegKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Desktop") ''High Level
        RegKey.SetValue("Company", CompName)
        RegKey.SetValue("Author", Author)
        RegKey.SetValue("Date", DateCreated)
        RegKey.SetValue("Path", DesktopPath)

        RegKey.SetValue("QGuide", Qguide)
        RegKey.Close()
        RegKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Default") ''High Level
        ' Each default path is DesktopPath followed by a fixed file name, giving a full path such
        ' as the chosen folder plus "OQ Manual.mmap".
        RegKey.SetValue("QualityManual", DesktopPath & "OQ Manual.mmap")
        RegKey.SetValue("QualityPolicy", DesktopPath & "QMSQP.doc")
        RegKey.SetValue("QualityOrganisation", DesktopPath & "OQ Org Chart.mmap")
        RegKey.SetValue("QualityProcedures", DesktopPath & "OQ Procedures Dashboard.mmap")
        RegKey.SetValue("QualityWorkInstructions", DesktopPath & "OQ Work Instructions Dashboard.mmap")
        RegKey.SetValue("QualityReports", DesktopPath & "OQ Reports Dashboard.mmap")
        RegKey.Close()

        ' The Custom key receives the same six value names set to empty strings, which replaces
        ' any custom paths stored earlier.
        RegKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Custom") ''High Level
        RegKey.SetValue("QualityManual", "")
        RegKey.SetValue("QualityPolicy", "")
        RegKey.SetValue("QualityOrganisation", "")
        RegKey.SetValue("QualityProcedures", "")
        RegKey.SetValue("QualityWorkInstructions", "")
        RegKey.SetValue("QualityReports", "")
        RegKey.Close()
    End Sub

    ''' <summary>
    ''' Keeps CompName current so a name typed before or after browsing reaches the save path.
    ''' </summary>
    Private Sub CoName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoName.TextChanged
        CompName = CoName.Text
        If DesktopPath <> "" Then
            ' SelectedPath still holds the last folder chosen, so only the company part of the
            ' path changes when the name is edited.
            DesktopPath = FolderBrowserDialog1.SelectedPath & "\QMS-" & CompName & "\"
            SaveLocation.Text = DesktopPath
        End If
    End Sub
End Class
