''' <summary>
''' Shows a splash or About window whose captions and tooltips come from resource strings, and shows
''' or edits the license held in Commons.OOptions. Load fills every caption and picks OK or Continue
''' wording from BShowAsAboutDialogue, then calls p_Resize. p_Resize runs again after a key is
''' entered, so the license area follows the new status. Clicking the panel, the title picture or
''' any splash label closes the window without saving. Continue, Help and Purchase go through
''' p_SaveAndClose, which first stores the show-splash checkbox in the options.
''' </summary>
Public Class FrmSplash

    ''' <summary>
    ''' Read in Load and again in p_Resize, so it must be set before the form is shown. When True,
    ''' the license box and the Enter and Purchase buttons stay visible even for a non-expiring key.
    ''' </summary>
    Friend BShowAsAboutDialogue As Boolean = False
    
#Region " Form events "

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            .StartPosition = FormStartPosition.CenterParent

            ' Each placeholder token %1% to %9% is passed as its own argument, so f_Format gets no
            ' real value for them here. Only the body text below fills a slot with something else.
            .Text = Commons.f_Format(My.Resources.T_SplashCaption, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

            .lblSplashTitle.Text = Commons.f_Format(My.Resources.T_SplashTitle, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            .lblSplashVersion.Text = Commons.f_Format(My.Resources.T_SplashVersion, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            ' The first slot gets the Help button caption, cut at its line break, so the body text
            ' can name that button as it appears on screen.
            .lblSplashBody.Text = Commons.f_Format(My.Resources.T_SplashBody, Format(f_CropShortcut(My.Resources.T_BtnHelpCaption)), "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

            .lblSplashCopyright.Text = Commons.f_Format(My.Resources.T_SplashCopy, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            .grpLicense.Text = Commons.f_Format(My.Resources.T_SplashLicense, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            ' f_CropShortcut runs before and after formatting, so a line break that a substituted
            ' value brings in is also cut off.
            .btnEnter.Text = f_CropShortcut(Commons.f_Format(f_CropShortcut(My.Resources.T_BtnEnterCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
            Commons.p_SetToolTip(.tipEnter, .btnEnter, Commons.f_Format(f_CropShortcut(My.Resources.T_BtnEnterTip), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))

            .chkShowSplash.Text = Commons.f_Format(f_CropShortcut(My.Resources.T_ChkShowSplashCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            ' The tooltip's first slot is filled with the formatted tab caption, cut at its line
            ' break.
            Commons.p_SetToolTip(.tipShowSplash, .chkShowSplash, Commons.f_Format(My.Resources.T_ChkShowSplashTip, Commons.f_Format(f_CropShortcut(My.Resources.T_TabCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"), "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))

            .btnHelp.Text = f_CropShortcut(Commons.f_Format(f_CropShortcut(My.Resources.T_BtnHelpCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
            Commons.p_SetToolTip(.tipHelp, .btnHelp, Commons.f_Format(My.Resources.T_BtnHelpTip, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))

            .btnPurchase.Text = f_CropShortcut(Commons.f_Format(f_CropShortcut(My.Resources.T_BtnPurchaseCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
            Commons.p_SetToolTip(.tipPurchase, .btnPurchase, Commons.f_Format(My.Resources.T_BtnPurchaseTip, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))

            If BShowAsAboutDialogue Then
                .lblLanguage.Visible = True

                .btnContinue.Text = f_CropShortcut(Commons.f_Format(f_CropShortcut(My.Resources.T_BtnOKCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
                Commons.p_SetToolTip(.tipContinue, .btnContinue, Commons.f_Format(f_CropShortcut(My.Resources.T_BtnOKTip), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
            Else
                .lblLanguage.Visible = False

                .btnContinue.Text = f_CropShortcut(Commons.f_Format(f_CropShortcut(My.Resources.T_BtnContinueCaption), "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
                Commons.p_SetToolTip(.tipContinue, .btnContinue, Commons.f_Format(My.Resources.T_BtnContinueTip, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"))
            End If
            ' Gives focus to Continue or OK, so the keyboard acts on that button first.
            .btnContinue.Select()
            p_Resize()
        End With

    End Sub

    Private Sub p_Resize()
        ' True for any key status other than non-expiring, or in About mode. For example, a
        ' non-expiring key at startup gives False, which hides the license box, Enter and
        ' Purchase.
        Dim BShowLicense As Boolean = (Not Commons.OOptions.License.LicenseStatus = ClsLicense.EnumLicenseKeyStatus.LksNonExpiring) _
                                        Or BShowAsAboutDialogue
        With Me
            .lblLicenseStatus.Text = Commons.OOptions.License.LicenseStatusAsString
            .lblLicenseStatus.BackColor = Commons.OOptions.License.LicenseStatusAsColor
            .txtLicense.Visible = BShowLicense
            .btnEnter.Visible = BShowLicense
            If BShowLicense Then
                .txtLicense.Text = Commons.OOptions.License.KeyText
                ' Must come after the text is set. Setting the text raises TextChanged, which
                ' enables Enter, so this line puts it back to disabled until the user edits the
                ' key.
                .btnEnter.Enabled = False
            End If
            .chkShowSplash.Checked = Commons.OOptions.ShowSplash
            ' When the splash is forced, the checkbox is locked, and p_SaveAndClose also skips
            ' writing it back.
            .chkShowSplash.Enabled = Not Commons.OOptions.ForceSplash
            .btnPurchase.Visible = BShowLicense
        End With
    End Sub

    ''' <summary>
    ''' These click handlers close the window directly, so the checkbox value is not saved.
    ''' </summary>
    Private Sub panelSplash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles panelSplash.Click
        p_Close()
    End Sub

    Private Sub picSplashTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSplashTitle.Click
        p_Close()
    End Sub

    Private Sub lblSplashTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSplashTitle.Click
        p_Close()
    End Sub

    Private Sub lblSplashVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSplashVersion.Click
        p_Close()
    End Sub

    Private Sub lblSplashBody_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSplashBody.Click
        p_Close()
    End Sub

    Private Sub lblSplashCopyright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSplashCopyright.Click
        p_Close()
    End Sub

    Private Sub p_txtLicense_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicense.TextChanged
        ' Any edit to the key enables Enter. This includes the load in p_Resize, which disables it
        ' again right after.
        btnEnter.Enabled = True
    End Sub

    Private Sub btnEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnter.Click
        ' Hands the typed key to the license object, then rebuilds the version label and reruns
        ' p_Resize so the status text, colour and visibility follow the new key.
        Commons.OOptions.License.KeyText = txtLicense.Text
        lblSplashVersion.Text = Commons.f_Format(My.Resources.T_SplashVersion, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        p_Resize()
    End Sub

    Private Sub p_Purchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
        ' Opens the purchase address through the shell's default handler, then saves the checkbox
        ' and closes.
        System.Diagnostics.Process.Start(My.Resources.Buy_URL)
        p_SaveAndClose()
    End Sub

    Private Sub frmSplash_KeyDown(ByVal oSender As System.Object, ByVal oKeyEventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        p_ConsumeF1Key(oKeyEventArgs)
    End Sub

    ''' <summary>
    ''' Marks F1 as handled so no other key handling runs, then opens help. Unlike the Help button,
    ''' this leaves the form open.
    ''' </summary>
    Private Sub p_ConsumeF1Key(ByRef oKeyEventArgs As System.Windows.Forms.KeyEventArgs)
        If oKeyEventArgs.KeyValue = Keys.F1 Then
            oKeyEventArgs.Handled = True
            p_MyHelp()
        End If
    End Sub

    Private Sub p_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        p_MyHelp()
        p_SaveAndClose()
    End Sub
    Private Sub p_MyHelp()
        System.Diagnostics.Process.Start(My.Resources.Help_URL)
    End Sub

    Private Sub p_Continue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        p_SaveAndClose()
    End Sub

    ''' <summary>
    ''' ShowSplash is written only when the splash is not forced, so a forced setting keeps its
    ''' stored value.
    ''' </summary>
    Private Sub p_SaveAndClose()
        If Not Commons.OOptions.ForceSplash Then
            Commons.OOptions.ShowSplash = Me.chkShowSplash.Checked
        End If
        p_Close()
    End Sub

    Private Sub p_Close()
        Me.Close()
    End Sub

#End Region 'Form events ------------------------------------------------------------

#Region " Private functions "

    ''' <summary>
    ''' Cuts the caption at the first line feed, then at the first literal %lf% marker. For example,
    ''' "Help" + vbLf + "F1" becomes "Help". A match at index 0 is ignored, so a caption that starts
    ''' with a marker is returned whole.
    ''' </summary>
    Friend Function f_CropShortcut(ByVal sCaption As String) As String
        Dim aShortcuts() As String = {vbLf, "%lf%"}
        For Each sShortcut As String In aShortcuts
            Dim iIndex As Integer = sCaption.IndexOf(sShortcut, StringComparison.Ordinal)
            If iIndex > 0 Then
                sCaption = sCaption.Substring(0, iIndex)
            End If
        Next
        Return sCaption
    End Function

#End Region 'Private functions ------------------------------------------------------

End Class
