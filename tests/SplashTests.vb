Imports System.ComponentModel
Imports System.Drawing
Imports Extensibility
Imports ISO_MAPS
Imports Mindjet.MindManager.Interop

''' <summary>The splash and About form, the licence key and the splash's links.</summary>
Public Class SplashTests

    Public Sub New()
        ResetState()
    End Sub

    ''' <summary>Connects the add-in to a new host, answering the dialogs that open meanwhile.</summary>
    Private Shared Function Connect(ByVal ParamArray answers() As Action(Of Form)) As DialogAnswers
        ' The answers stay readable after the Using block ends, so callers can inspect what was
        ' shown during the connection.
        Dim dialogs As New DialogAnswers(answers)
        Using dialogs
            ' VB needs Call to invoke a method on a New expression as a statement.
            Call New ISO_MAPS.Connect().OnConnection(New Application, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        End Using
        Return dialogs
    End Function

    <Fact>
    Public Sub StartupSplashShowsTheTrialAndKeepsShowSplashFromContinue()
        Dim caption As String = "", version As String = "", status As String = "", colour As Color
        Connect(Sub(f)
                    Dim splash As FrmSplash = CType(f, FrmSplash)
                    caption = splash.Text
                    version = splash.lblSplashVersion.Text
                    status = splash.lblLicenseStatus.Text
                    colour = splash.lblLicenseStatus.BackColor
                    ' Clearing the box and pressing Continue must turn ShowSplash off.
                    splash.chkShowSplash.Checked = False
                    splash.btnContinue.PerformClick()
                End Sub)

        Assert.Equal("OPTi-Q" & Chr(153) & " for MindManager Professional 17.0", caption)
        Assert.Equal("Version " & MFirstInstallOrUpdate.Version() & " (build 0)", version)
        ' The status names the days left and the end date, which is today plus 15 in short date
        ' format.
        Assert.Equal("Trial license: 15 days left, until " & Format(Date.Now.AddDays(15), "d") & ".", status)
        Assert.Equal(Color.PaleGreen, colour)
        Assert.False(OOptions.ShowSplash)
        ' A second connection with no answers must record no dialog, so the splash stays hidden
        ' once ShowSplash is off.
        Assert.Empty(Connect().Captions)
    End Sub

    <Fact>
    Public Sub AMissingLicenceForcesTheSplashAndBuildsNoRibbon()
        LoadAddIn()
        OOptions.ShowSplash = False
        ' With the key cleared, the splash must appear even though ShowSplash is off, and its box
        ' must be disabled.
        OOptions.License.KeyText = ""
        Dim boxEnabled As Boolean = True
        Dim again As New Application
        Using New DialogAnswers(Sub(f)
                                    boxEnabled = CType(f, FrmSplash).chkShowSplash.Enabled
                                    CType(f, FrmSplash).btnContinue.PerformClick()
                                End Sub)
            Call New ISO_MAPS.Connect().OnConnection(again, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        End Using

        Assert.Equal(ClsLicense.EnumLicenseKeyStatus.LksMissing, OOptions.License.LicenseStatus)
        Assert.False(boxEnabled)
        ' A missing licence must leave the new host with no ribbon tab.
        Assert.Empty(again.Ribbon.Tabs)
    End Sub

    <Fact>
    Public Sub AnExpiredTrialBuildsNoRibbon()
        LoadAddIn()
        OOptions.License.KeyText = ""
        ' The SetTrial call with these arguments must leave the licence expired, as the status
        ' check below requires.
        OOptions.License.SetTrial(False, 819, -30, 5)
        Dim again As New Application
        Using New DialogAnswers(Sub(f) CType(f, FrmSplash).btnContinue.PerformClick())
            Call New ISO_MAPS.Connect().OnConnection(again, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        End Using

        Assert.Equal(ClsLicense.EnumLicenseKeyStatus.LksExpired, OOptions.License.LicenseStatus)
        Assert.Empty(again.Ribbon.Tabs)
    End Sub

    <Fact>
    Public Sub AnEnteredKeyIsStoredSerialisedAndAMalformedOrEmptyOneShowsItsStatus()
        Dim app As Application = LoadAddIn()
        Dim shown As New List(Of String), colours As New List(Of Color)
        Using New DialogAnswers(Sub(f)
                                    Dim splash As FrmSplash = CType(f, FrmSplash)
                                    ' Entering a malformed key and then an empty one must each
                                    ' show its own status, both in LightCoral.
                                    For Each key In {"819-2-ABCDEF1-123", ""}
                                        splash.txtLicense.Text = key
                                        splash.btnEnter.PerformClick()
                                        shown.Add(splash.lblLicenseStatus.Text)
                                        colours.Add(splash.lblLicenseStatus.BackColor)
                                    Next
                                    splash.btnContinue.PerformClick()
                                End Sub)
            ' This command opens the splash, here answered by the callback above.
            FindCommand(app, "cmdOPTiQUdpdate").Execute()
        End Using

        Assert.StartsWith("Invalid license key (error 4).", shown(0))
        Assert.StartsWith("No license key.", shown(1))
        Assert.Equal({Color.LightCoral, Color.LightCoral}, colours)
        Dim stored As String = CStr(Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Options").GetValue("License2"))
        ' The empty key, entered last, is the one stored, and it unserialises to an empty string.
        Assert.Equal("", Commons.f_Unserialise(stored))
        OOptions.License.KeyText = "819-2-ABCDEF1-123"
        stored = CStr(Registry.CurrentUser.OpenSubKey("Software\Opti-Q\Options").GetValue("License2"))
        ' The stored value is the serialised key rather than the raw text, and f_Unserialise turns
        ' it back.
        Assert.NotEqual("819-2-ABCDEF1-123", stored)
        Assert.Equal("819-2-ABCDEF1-123", Commons.f_Unserialise(stored))
    End Sub

    <Fact>
    Public Sub HelpF1AndPurchaseHandTheirAddressesToTheShell()
        Dim app As Application = LoadAddIn()
        Dim raised As New List(Of Exception)
        Dim open As Boolean
        Using New DialogAnswers(Sub(f)
                                    Dim splash As FrmSplash = CType(f, FrmSplash)
                                    ' OnKeyDown is protected on Form, so it is reached through
                                    ' reflection. Invoke wraps any exception in a
                                    ' TargetInvocationException.
                                    Dim onKeyDown = GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                    raised.Add(Record(Sub() onKeyDown.Invoke(splash, {New KeyEventArgs(Keys.F1)})))
                                    ' F1 must leave the splash open.
                                    open = splash.Visible
                                    raised.Add(Record(Sub() splash.btnHelp.PerformClick()))
                                    raised.Add(Record(Sub() splash.btnPurchase.PerformClick()))
                                    splash.btnContinue.PerformClick()
                                End Sub)
            FindCommand(app, "cmdOPTiQUdpdate").Execute()
        End Using

        Assert.True(open)
        ' Each entry is unwrapped when it has an inner exception, so the three actions must all
        ' raise Win32Exception. An action that raised nothing leaves Nothing in the list, and the
        ' check fails.
        Assert.All(raised, Sub(e) Assert.IsType(Of Win32Exception)(If(e?.InnerException, e)))
    End Sub

    ''' <summary>
    ''' Runs the action and returns the exception it raised, or Nothing if it completed.
    ''' </summary>
    Private Shared Function Record(ByVal action As Action) As Exception
        Try
            action()
        Catch ex As Exception
            Return ex
        End Try
        Return Nothing
    End Function

End Class
