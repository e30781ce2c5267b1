Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports ISO_MAPS
Imports Mindjet.MindManager.Interop

''' <summary>The web links of the About drop-down and the update check.</summary>
Public Class UpdateTests
    Implements IDisposable
    ''' <summary>
    ''' Port 0 lets the system pick a free loopback port, and Local reads that port back, so the
    ''' listener must be started before any address is built.
    ''' </summary>
    Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly _settings As ISO_MAPS.My.MySettings = ISO_MAPS.My.MySettings.Default

    ''' <summary>
    ''' Each test gets a new instance, so the registry and settings are reset and a new server
    ''' thread is started for every test.
    ''' </summary>
    Public Sub New()
        ResetState()
        _listener.Start()
        ' A background thread, so that a thread still blocked in AcceptTcpClient does not keep the
        ' test process alive.
        Dim server As New Thread(AddressOf Serve) With {.IsBackground = True}
        server.Start()
    End Sub

    ''' <summary>
    ''' The support site, on this machine: it answers every address but the per-version files
    ''' (*.txt), which it does not have. It serves as a proxy too, so that the add-in's own
    ''' addresses reach it through WebRequest.DefaultWebProxy.
    ''' </summary>
    Private Sub Serve()
        ' Stopping the listener in Dispose makes the blocked accept throw one of the two
        ' exceptions caught below, which ends the loop quietly.
        Try
            Do
                ' Connections are served one at a time, and each is answered and closed before the
                ' next is accepted.
                Using client As TcpClient = _listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream)
                    Dim request As String = reader.ReadLine()
                    ' Header lines are read and discarded up to the blank line that ends them; a
                    ' request body is never read.
                    Do While reader.ReadLine() <> ""
                    Loop
                    ' The request line is "METHOD target VERSION". Through the proxy, the target
                    ' is the full URL, so ".../OPTi-Q.3.2.txt" gets 404 and "/" gets 200.
                    Dim status As String = If(request.Split(" "c)(1).EndsWith(".txt"), "404 Not Found", "200 OK")
                    ' HTTP/1.0 with a zero length, so the reply is complete once the connection
                    ' closes.
                    Dim answer As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
                    stream.Write(answer, 0, answer.Length)
                End Using
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private ReadOnly Property Local As String
        Get
            Return "http://127.0.0.1:" & CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The default proxy is process-wide, so it is cleared here to stop later tests from
        ' routing through a stopped listener.
        WebRequest.DefaultWebProxy = Nothing
        _listener.Stop()
    End Sub

    <Fact>
    Public Sub UrlIsValidOnlyForAnAddressThatAnswers()
        Assert.True(MFirstInstallOrUpdate.UrlIsValid(Local & "/"))
        Assert.False(MFirstInstallOrUpdate.UrlIsValid(Local & "/Add-inUpdateChecks/OPTi-Q.3.2.txt"))
        ' A port that was opened and then closed has nothing listening on it, so the connection
        ' fails.
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim port As Integer = CType(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        Assert.False(MFirstInstallOrUpdate.UrlIsValid("http://127.0.0.1:" & port & "/"))
    End Sub

    <Fact>
    Public Sub AfterFourteenDaysAMissingVersionFileFlagsAnUpdate()
        Dim app As Application = LoadAddIn()
        Assert.False(IsChecked(FindCommand(app, "cmdOPTiQUdpdate")))
        Assert.False(IsChecked(FindCommand(app, "_cOqupdateCmd5")))
        Assert.False(FindCommand(app, "_cOqupdateCmd5").VisibleInRibbon)
        ' The two checks differ only in the last-update date. At 10 days back there is no dialog
        ' and no flag; at 15 days back the OPTi-Q Update dialog shows and the flag is set, even
        ' though it is answered No.
        _settings.settOQFirstInstall = Date.UtcNow.AddDays(-30).ToString
        _settings.settOQVersion = MFirstInstallOrUpdate.Version()
        _settings.settOQLastUpdateDate = Date.UtcNow.AddDays(-10)
        ' Sends the add-in's requests to the local server, which has no version file.
        WebRequest.DefaultWebProxy = New WebProxy(Local)
        Using answers As New DialogAnswers()
            MFirstInstallOrUpdate.CheckInstallDate()
            Assert.Empty(answers.Captions)
        End Using
        Assert.False(_settings.settUpdateAvailable)

        _settings.settOQLastUpdateDate = Date.UtcNow.AddDays(-15)
        Using answers As New DialogAnswers(DialogAnswers.No)
            MFirstInstallOrUpdate.CheckInstallDate()
            Assert.Equal({"OPTi-Q Update"}, answers.Captions)
        End Using
        Assert.True(_settings.settUpdateAvailable)
        ' The flag is kept in settings, so a freshly loaded add-in shows the update command
        ' checked and visible.
        app = LoadAddIn()
        Assert.True(IsChecked(FindCommand(app, "cmdOPTiQUdpdate")))
        Assert.True(IsChecked(FindCommand(app, "_cOqupdateCmd5")))
        Assert.True(FindCommand(app, "_cOqupdateCmd5").VisibleInRibbon)
    End Sub

    <Fact>
    Public Sub WebLinksOfTheAboutDropDownReachTheShell()
        Dim app As Application = LoadAddIn()
        ' The shell's failure to open a link surfaces as a Win32Exception. Cmd1 lets it escape,
        ' while Cmd4 and Cmd5 each report it in a dialog, answered OK, whose text starts with the
        ' exception's type name.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() FindCommand(app, "_cOqupdateCmd1").Execute())
        Using answers As New DialogAnswers(DialogAnswers.OK, DialogAnswers.OK)
            FindCommand(app, "_cOqupdateCmd4").Execute()
            FindCommand(app, "_cOqupdateCmd5").Execute()
            Assert.All(answers.Messages, Sub(m) Assert.StartsWith("System.ComponentModel.Win32Exception", m))
            Assert.Equal(2, answers.Messages.Count)
        End Using
    End Sub

End Class
