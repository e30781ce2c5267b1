' Holds the add-in's options and owns its license object. The constructor reads the stored splash
' preference, then puts the license into trial mode and records a telltale setting when trial
' setup returns True. The telltale setting's name comes from a template formatted with the product
' number, and is computed once per instance. The splash is shown when the user asks for it or when
' the license reports a purchase warning. Destroy releases the license and clears the reference.
Option Strict On
Option Explicit On

Friend Class ClsOptions
    Friend Const BTraceEvents As Boolean = False
    Private Const NTrialPeriod As Integer = 15 'days
    Private Const NExpiryWarningPeriod As Integer = 5 'days

    Private Const NOutboundProduct As Integer = 819

    Private Const TelltaleValue As String = "Compatibility.OPTi-Q"
    'License telltale value part. Used to test whether a settings 

    Private Const TShowSplash As String = "ShowSplash"
    Friend Const BModalSplash As Boolean = True
    Private Const BDefShowSplash As Boolean = True

    Private Const STellTaleKey As String = "" 'segment of key used to test whether a base key holds settings
    '                                          'not used as extend settings key is always present

    Private _bHasTelltale As Boolean = False 'set only when the settings have been found to be valid
    Private _bShowSplash As Boolean = True

    Private _oLicense As ClsLicense = New ClsLicense(NOutboundProduct, NExpiryWarningPeriod)

    Friend Sub New()
        MyBase.New()
        _bShowSplash = Commons.f_ReadBooleanOption(TShowSplash, BDefShowSplash, "")
        p_InitLicenseKey()
    End Sub

    Friend Sub Destroy()
        If _oLicense IsNot Nothing Then
            _oLicense.Destroy()
            _oLicense = Nothing
        End If
    End Sub

    Private Sub p_InitLicenseKey()
        ' Passes in whether the telltale setting already exists; on True the setter writes it, so
        ' later runs see existing settings.
        If _oLicense.SetTrial(HasTellTale, NOutboundProduct, NTrialPeriod, NExpiryWarningPeriod) Then 'no real key
            HasTellTale = True
        End If
    End Sub

    Private Property HasTellTale() As Boolean
        Get
            ' STellTaleKey is an empty constant, so this test always passes and each read queries
            ' the stored setting again.
            If STellTaleKey.Length = 0 Then
                _bHasTelltale = Commons.f_ReadStringOption(f_TelltaleValue,
                                                        "", Commons.MmSettingsKey).Length > 0

            End If
            Return _bHasTelltale
        End Get
        Set(value As Boolean)
            ' Only a change from False to True writes anything; setting False leaves the stored
            ' value and the flag alone.
            If value And Not _bHasTelltale Then
                Commons.p_WriteStringOption(f_TelltaleValue, Utilities.f_GetRunningHostVersion, Commons.MmSettingsKey)
                _bHasTelltale = True
            End If
        End Set
    End Property

    Private Function f_TelltaleValue() As String
        ' A Static local in an instance method is initialised on the first call for this instance
        ' and reused after that.
        Static sTelltaleValue As String = Commons.f_Format(TelltaleValue, NOutboundProduct.ToString,
                                "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        Return sTelltaleValue
    End Function

    Friend ReadOnly Property License() As ClsLicense
        Get
            Return _oLicense
        End Get
    End Property

    Friend Property ShowSplash() As Boolean
        Get
            ' ForceSplash can turn the splash on even when the user has turned it off.
            Return _bShowSplash Or ForceSplash
        End Get
        Set(value As Boolean)
            ' Writes only on a real change, and stores just the user's choice, never the forced
            ' state.
            If value <> _bShowSplash Then
                _bShowSplash = value
                Commons.p_WriteBooleanOption(TShowSplash, _bShowSplash, "")
            End If
        End Set
    End Property

    Friend ReadOnly Property ShowToolTips() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend ReadOnly Property ForceSplash() As Boolean
        Get
            Return _oLicense.HasPurchaseWarning
        End Get
    End Property

    Friend ReadOnly Property PurchaseUrl() As String
        Get
            Return My.Resources.T_URLPurchase.Trim
        End Get
    End Property

    Friend ReadOnly Property HelpUrl() As String
        Get
            Return My.Resources.T_URLHelp.Trim
        End Get
    End Property

    Friend ReadOnly Property SupportUrl() As String
        Get
            Return My.Resources.T_URLSupport.Trim
        End Get
    End Property

End Class
