''' <summary>
''' Tracks install and upgrade dates in user settings and decides when to ask the user about a newer
''' release. CheckInstallDate records a first install or a version rise, then always calls
''' CheckForUpdate. CheckForUpdate waits more than 14 whole days from settOQLastUpdateDate before
''' probing the web through CheckUpdates and UrlIsValid. A found update is stored in
''' settUpdateAvailable, which the help ribbon reads to mark its About and Update buttons. Version
''' supplies the major.minor string used for the stored version, the ribbon label and the
''' per-version check file.
''' </summary>
Module MFirstInstallOrUpdate
    Public Sub CheckInstallDate()
        ' An empty settOQFirstInstall marks a first run. The install and last-update dates are
        ' then set to the current UTC time, and the current version is stored.
        If My.Settings.settOQFirstInstall.Length < 1 Then
            My.Settings.settOQFirstInstall = System.DateTime.UtcNow
            My.Settings.settOQLastUpdateDate = System.DateTime.UtcNow
            My.Settings.settOQVersion = Version()
            My.Settings.Save()
        ElseIf New System.Version(My.Settings.settOQVersion) < New System.Version(Version) Then
            My.Settings.settOQVersion = Version()
            My.Settings.settOQLastUpdateDate = System.DateTime.UtcNow
            My.Settings.Save()
        End If
        CheckForUpdate()
    End Sub

    Public Sub CheckForUpdate()
        Dim lastUpdateCheck As Date = My.Settings.settOQLastUpdateDate
        ' A never-set Date is Date.MinValue. It is reset to now, so the 14-day wait starts from
        ' this run.
        If lastUpdateCheck = Date.MinValue Then
            lastUpdateCheck = System.DateTime.UtcNow
            My.Settings.settOQLastUpdateDate = lastUpdateCheck
            My.Settings.Save()
        End If
        ' Days counts whole days, so 14 days 23 hours gives 14 and fails the > 14 test. AndAlso
        ' runs the network check only after the wait has passed, and the prompt shows only if no
        ' update is already flagged.
        Dim timeSinceUpdateCheck As TimeSpan = DateTime.UtcNow - lastUpdateCheck
        If timeSinceUpdateCheck.Days > 14 AndAlso CheckUpdates() AndAlso My.Settings.settUpdateAvailable = False Then
            If MsgBox("There is an OPTi-Q update available!" & vbCrLf & vbCrLf & _
                        "Do you want to download it now?", MsgBoxStyle.YesNo, "OPTi-Q Update") = MsgBoxResult.Yes Then
                Try
                    Process.Start(My.Resources.Download_URL)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
            ' The flag is set whether the user answers Yes or No, so this prompt does not repeat
            ' while the flag stays on.
            My.Settings.settUpdateAvailable = True
            My.Settings.Save()
        End If
    End Sub

    Public Function Version() As String
        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Return myFileVersionInfo.FileMajorPart & "." & myFileVersionInfo.FileMinorPart
    End Function

    ''' <summary>
    ''' Returns True only when the site root responds but the text file named for the current
    ''' version does not. An unreachable root, or an existing per-version file, means no update.
    ''' </summary>
    Public Function CheckUpdates() As Boolean
        Dim checkVersion As String = "http://www.support.vendor.example/Add-inUpdateChecks/OPTi-Q." & Version() & ".txt"
        Dim siteAnswers As Boolean = MFirstInstallOrUpdate.UrlIsValid("http://www.support.vendor.example")
        If siteAnswers = True Then
            If MFirstInstallOrUpdate.UrlIsValid(checkVersion) = True Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function UrlIsValid(ByVal url As String) As Boolean
        If url.ToLower().StartsWith("www.") Then
            url = "http://" & url
        End If
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse = Nothing

        ' GetResponse throws on error statuses and on connection failures, and all of these map to
        ' False. Finally closes the response only when one was obtained, and it also runs after
        ' Return True.
        Try
            request = System.Net.WebRequest.Create(url)
            response = request.GetResponse()
            Return True
        Catch
            Return False
        Finally
            If Not response Is Nothing Then response.Close()
        End Try
    End Function
End Module
