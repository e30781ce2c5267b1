Imports Microsoft.Win32
Imports System.Drawing
Imports System.Text.RegularExpressions

''' <summary>
''' Holds one license key and what was decoded from it. A key has four dash-separated blocks:
''' product, serial, scrambled role-and-expiry, and checksum. Loading a key resets all state, sets
''' error bits as the checks fail, and fills the inbound fields; status, colour and message
''' properties are then derived from those bits. Create builds a new key from the outbound fields
''' and the persisted serial counter. The current key is persisted in serialised form under
''' LicenseName2.
''' </summary>
Friend Class ClsLicense
#Region "======== Private members ========"
    ''' <summary>
    ''' KeyRegex uses this separator, while p_LoadKey and Create split and join on a literal "-", so
    ''' the two must stay equal.
    ''' </summary>
    Private Const SectionSep As String = "-"
    Private Const NNoProduct As Integer = 0
    Private Const SerialisationName As String = "Serialisation"
    Private Const LicenseName2 As String = "License2"
    Private Const NMinSerial As Integer = 1
    ''' <summary>
    ''' 65535 is FFFF, the largest serial that fits the regex's one-to-four hex digit serial block.
    ''' </summary>
    Private Const NMaxSerial As Integer = 65535
    Private Const NMaxOpenText As Integer = 15

    ''' <summary>
    ''' Error bits are distinct powers of two, so any combination can be held in _iErrorFlags at
    ''' once.
    ''' </summary>
    Private Const KMissingError As Integer = 1
    Private Const KRegexError As Integer = 2
    Private Const KChecksumError As Integer = 4
    Private Const KProductError As Integer = 8
    Private Const KExpiryError As Integer = 16

    Private _oRegistryBaseKey As RegistryKey = Nothing
    Private _sRegex As String = ""
    Private _eKeyRole As EnumKeyRole = EnumKeyRole.KrNormal
    Private _sKeyText As String = ""

    Private _iInboundProduct As Integer = 0
    Private _iOutboundProduct As Integer = 0

    ''' <summary>
    ''' Sentinel meaning "no expiry". HasExpiryDate, ExpiryDate and ExpiryDateAsString all compare
    ''' against it rather than against a real date.
    ''' </summary>
    Private ReadOnly _dNoExpiryDate As Date = DateSerial(0, 0, 0)
    Private _dExpiryDate As Date = DateSerial(0, 0, 0)

    Private _iExpiryWarningPeriod As Integer = 0
    Private _sOpenText As String = ""
    Private _iInboundSerial As Integer = 1
    Private _iErrorFlags As Integer = 0
    Private _bExpiryWarning As Boolean = False
    Private _sChecksum As String = ""
    Private _iMarkerCount As Integer = -1
#End Region

#Region "======== Constructors ========"
    ''' <summary>
    ''' Outbound product and warning period are set before the stored key is loaded. Loading
    ''' compares the inbound product against _iOutboundProduct and computes the expiry warning from
    ''' _iExpiryWarningPeriod, and Reset inside p_LoadKey leaves both of them untouched.
    ''' </summary>
    Friend Sub New(ByVal iOutboundProduct As Integer, ByVal iExpiryWarningPeriod As Integer)
        Reset()
        _iOutboundProduct = iOutboundProduct
        _iExpiryWarningPeriod = iExpiryWarningPeriod

        _sKeyText = Commons.f_ReadStringOption(LicenseName2, "", "")
        If _sKeyText.Length > 0 Then
            _sKeyText = Commons.f_Unserialise(_sKeyText)
        End If
        ' Going through KeyTextRaw parses the stored text and writes it straight back to the
        ' option store.
        KeyTextRaw = _sKeyText
    End Sub
#End Region

#Region "======== Check interface ========"
    ''' <summary>
    ''' Returns Not bHasTellTale unless a trial is created. Example: with a key present and no
    ''' tell-tale it returns True and changes nothing; with no key and a tell-tale present it
    ''' returns False.
    ''' </summary>
    Friend Function SetTrial(ByVal bHasTellTale As Boolean,
                             ByVal iOutboundProduct As Integer,
                             ByVal iTrialDays As Integer,
                             ByVal iWarningPeriod As Integer) _
                             As Boolean
        Dim r = Not bHasTellTale

        If _sKeyText.Length = 0 AndAlso Not bHasTellTale Then
            With Me
                .Reset()
                .OutboundProduct = iOutboundProduct
                .KeyRole = EnumKeyRole.KrTrial
                .ExpiryDate = DateAdd(DateInterval.Day, iTrialDays, Date.Now)
                ' Set after ExpiryDate on purpose, because the ExpiryWarningPeriod setter
                ' re-applies the expiry date so the warning is recomputed with the new period.
                .ExpiryWarningPeriod = iWarningPeriod
                ' Create increments the persisted outbound serial. Loading its result resets state
                ' and re-derives role and expiry from the key. Only year, month and day are
                ' encoded, so the time of day from Date.Now is lost.
                .KeyTextRaw = .Create
                r = True
            End With
        End If

        Return r
    End Function
#End Region

    ''' <summary>
    ''' Outbound product, warning period and the cached regex survive a reset; every per-key field
    ''' returns to its "no license" value.
    ''' </summary>
    Friend Sub Reset()
        '---- Prepare relevant information
        _sKeyText = ""
        _eKeyRole = EnumKeyRole.KrNormal
        _iInboundProduct = 0
        _dExpiryDate = _dNoExpiryDate
        _sOpenText = ""
        _iInboundSerial = 1
        _iErrorFlags = 0
        _bExpiryWarning = False
        _sChecksum = ""
        _iMarkerCount = -1
    End Sub

#Region "======== Public helpers for data Input/output ========"
    Friend Property KeyText As String
        Get
            Dim r As EnumKeyRole = _eKeyRole
            ' An unparsable key counts as Normal here, so the text the user typed is still shown
            ' back; valid Pretrial and Trial keys yield "".
            If HasFormatError Then
                r = EnumKeyRole.KrNormal
            End If
            Select Case r
                Case EnumKeyRole.KrNormal, EnumKeyRole.KrDiagnostic
                    Return _sKeyText
                Case Else
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)
            KeyTextRaw = value
        End Set
    End Property

    Friend Property KeyTextRaw As String
        Get
            Return _sKeyText
        End Get
        Set(ByVal value As String)
            ' p_LoadKey resets state first, so every setter call replaces all decoded key data,
            ' including error flags.
            p_LoadKey(value)
            ' Whatever was loaded is persisted, including empty or invalid text.
            Commons.p_WriteStringOption(LicenseName2, Commons.f_Serialise(_sKeyText), "")
        End Set
    End Property

    Friend Property KeyRole As EnumKeyRole
        Get
            Return _eKeyRole
        End Get
        Set(ByVal value As EnumKeyRole)
            _eKeyRole = value
        End Set
    End Property

    Friend Property KeyRoleAsString As String
        Get
            Return CInt(_eKeyRole).ToString
        End Get
        Set(ByVal value As String)
            ' Matching is on the enum's integer as text. For example, "1" gives Trial, while "2",
            ' "7" or "X" all fall to Normal.
            Select Case value
                Case CInt(EnumKeyRole.KrPretrial).ToString
                    KeyRole = EnumKeyRole.KrPretrial
                Case CInt(EnumKeyRole.KrTrial).ToString
                    KeyRole = EnumKeyRole.KrTrial
                Case CInt(EnumKeyRole.KrDiagnostic).ToString
                    KeyRole = EnumKeyRole.KrDiagnostic
                Case Else
                    KeyRole = EnumKeyRole.KrNormal
            End Select
        End Set
    End Property

    Friend Property InboundProduct As Integer
        Get
            Return _iInboundProduct
        End Get
        Set(ByVal value As Integer)
            _iInboundProduct = value
            ' The product error is recomputed on every assignment, so a later matching value
            ' clears it.
            p_WriteErrorFlag(KProductError, _iInboundProduct <> _iOutboundProduct)
        End Set
    End Property

    Friend Property InboundProductAsString As String
        Get
            Return InboundProduct.ToString
        End Get
        Set(ByVal value As String)
            Try
                ' Non-numeric text gives product 0, which raises the product error unless the
                ' outbound product is also 0.
                InboundProduct = CInt(value)
            Catch ex As Exception
                InboundProduct = 0
            End Try
        End Set
    End Property

    Friend Property OutboundProduct As Integer
        Get
            Return _iOutboundProduct
        End Get
        Set(ByVal value As Integer)
            _iOutboundProduct = value
        End Set
    End Property

    Friend Property OutboundProductAsString As String
        Get
            Return OutboundProduct.ToString
        End Get
        Set(ByVal value As String)
            Try
                OutboundProduct = CInt(value)
            Catch ex As Exception
                OutboundProduct = 0
            End Try
        End Set
    End Property

    Friend ReadOnly Property HasExpiryDate As Boolean
        Get
            Return _dExpiryDate <> _dNoExpiryDate
        End Get
    End Property

    Friend Property ExpiryDate As Date
        Get
            Return _dExpiryDate
        End Get
        Set(ByVal value As Date)
            ' Assigning the sentinel clears both the expiry error and the warning. Any other date
            ' recomputes them against the current time.
            _dExpiryDate = value
            If _dExpiryDate = _dNoExpiryDate Then
                _bExpiryWarning = False
                p_WriteErrorFlag(KExpiryError, False)
            Else
                ' Expired only after the whole expiry day has passed: with expiry on the 10th, the
                ' flag is set from midnight of the 11th.
                p_WriteErrorFlag(KExpiryError,
                                 Date.Now > DateAdd(DateInterval.Day, 1, _dExpiryDate))
                If _iExpiryWarningPeriod > 0 Then
                    ' With a 7-day period and expiry on the 10th, the warning is on after midnight
                    ' of the 3rd until expiry. A period of 0 leaves the previous warning value
                    ' untouched.
                    _bExpiryWarning =
                        Not (f_ReadErrorFlag(KExpiryError)) And
                        Date.Now > DateAdd(DateInterval.Day, -1 * _iExpiryWarningPeriod, _dExpiryDate)
                End If
            End If
        End Set
    End Property

    Friend Property ExpiryDateAsString As String
        Get
            Dim iDay As Integer
            Dim iMonth As Integer
            Dim iYear As Integer
            Dim sDate As String = 0.ToString

            If HasExpiryDate Then
                iYear = DatePart(DateInterval.Year, _dExpiryDate)
                iMonth = DatePart(DateInterval.Month, _dExpiryDate)
                iDay = DatePart(DateInterval.Day, _dExpiryDate)
                ' Encodes as YYMMDD. For example, 5 March 2024 gives "24" + "03" + "05" =
                ' "240305". Without an expiry date the result is "0".
                sDate = Strings.Right(Format(iYear, "0#"), 2) + Format(iMonth, "0#") + Format(iDay, "0#")
            End If

            Return sDate
        End Get
        Set(ByVal value As String)
            Dim dCandidate As Date = _dNoExpiryDate
            Try
                ' "0" means no expiry. Non-numeric text, or text shorter than six characters,
                ' throws and also ends at the sentinel.
                If Not CLng(value) = 0 Then
                    ' The year is two digits here, so the resulting century follows DateSerial's
                    ' handling of two-digit years.
                    dCandidate = DateSerial(CInt(value.Substring(0, 2)),
                                            CInt(value.Substring(2, 2)),
                                            CInt(value.Substring(4, 2)))
                End If
            Catch ex As Exception
                dCandidate = _dNoExpiryDate
            End Try
            ExpiryDate = dCandidate
        End Set
    End Property

    Friend Property ExpiryWarningPeriod As Integer
        Get
            Return _iExpiryWarningPeriod
        End Get
        Set(ByVal value As Integer)
            _iExpiryWarningPeriod = value
            ' Re-assigning the current date reruns the expiry setter, refreshing the error flag
            ' and warning for the new period.
            ExpiryDate = ExpiryDate
        End Set
    End Property

    Friend ReadOnly Property DaysLeft As Long
        Get
            Dim iDaysLeft As Long = 0
            If HasExpiryDate Then
                ' Counts up to the end of the expiry day (expiry plus one day), clamped to zero
                ' once that point has passed.
                iDaysLeft = DateDiff(DateInterval.Day, Date.Now, DateAdd(DateInterval.Day, 1, ExpiryDate))
                If iDaysLeft < 0 Then
                    iDaysLeft = 0
                End If
            End If

            Return iDaysLeft
        End Get
    End Property

    Friend ReadOnly Property LicenseStatus As EnumLicenseKeyStatus
        Get
            Dim r As EnumLicenseKeyStatus = EnumLicenseKeyStatus.LksInvalid
            ' Order matters. A missing key also counts as a format error, so it must be tested
            ' first to be reported as Missing rather than Invalid.
            If f_ReadErrorFlag(KMissingError) Then
                ' Cave: format- and key checks must be done in this order!
                r = EnumLicenseKeyStatus.LksMissing
            ElseIf HasFormatError Then
                r = EnumLicenseKeyStatus.LksInvalid
            ElseIf HasExpiryDate Then
                If f_ReadErrorFlag(KExpiryError) Then
                    r = EnumLicenseKeyStatus.LksExpired
                ElseIf HasExpiryWarning Then
                    r = EnumLicenseKeyStatus.LksExpiring
                Else
                    r = EnumLicenseKeyStatus.LksUnexpired
                End If
            ElseIf _iErrorFlags = 0 Then
                ' No error flag set: here the key checks since all error flags must be set before
                r = EnumLicenseKeyStatus.LksNonExpiring
            End If
            Return r
        End Get
    End Property

    Friend ReadOnly Property HasUsableLicense(Optional ByVal iMarkerCount As Integer = -1) As Boolean
        Get
            Dim r As Boolean = False
            Select Case LicenseStatus
                ' Expiring still counts as usable; only Missing, Invalid and Expired do not.
                Case EnumLicenseKeyStatus.LksMissing, EnumLicenseKeyStatus.LksInvalid, EnumLicenseKeyStatus.LksExpired
                    r = False
                Case EnumLicenseKeyStatus.LksExpiring, EnumLicenseKeyStatus.LksNonExpiring, EnumLicenseKeyStatus.LksUnexpired
                    r = True
            End Select
            Return r
        End Get
    End Property

    Friend ReadOnly Property LicenseStatusAsString As String
        Get
            Dim sTemplate As String
            Select Case LicenseStatus
                Case EnumLicenseKeyStatus.LksMissing
                    sTemplate = My.Resources.T_LicenseKeyMissing
                Case EnumLicenseKeyStatus.LksUnexpired
                    sTemplate = My.Resources.T_LicenseTrialIsExpiring
                Case EnumLicenseKeyStatus.LksExpiring
                    sTemplate = My.Resources.T_LicenseTrialExpiringNow
                Case EnumLicenseKeyStatus.LksExpired
                    sTemplate = My.Resources.T_LicenseTrialExpired
                Case EnumLicenseKeyStatus.LksNonExpiring
                    sTemplate = My.Resources.T_LicenseValid
                Case Else
                    sTemplate = My.Resources.T_LicenseInvalid
            End Select

            ' Arguments are passed in this order: expiry date, days left, error flags, purchase
            ' caption, then the literal texts %5% to %9%.
            Return Commons.f_Format(sTemplate,
                                    Format(ExpiryDate, "d"),
                                    DaysLeft.ToString,
                                    _iErrorFlags.ToString,
                                    Commons.f_Format(My.Resources.T_BtnPurchaseCaption, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"),
                                    "%5%", "%6%", "%7%", "%8%", "%9%")
        End Get
    End Property

    Friend ReadOnly Property LicenseStatusAsColor As Color
        Get
            Dim r As Color
            Select Case LicenseStatus
                Case EnumLicenseKeyStatus.LksMissing, EnumLicenseKeyStatus.LksInvalid, EnumLicenseKeyStatus.LksExpired
                    r = Color.LightCoral
                Case EnumLicenseKeyStatus.LksExpiring
                    r = Color.Yellow
                Case EnumLicenseKeyStatus.LksNonExpiring, EnumLicenseKeyStatus.LksUnexpired
                    r = Color.PaleGreen
            End Select
            Return r
        End Get
    End Property

    Friend ReadOnly Property HasPurchaseWarning As Boolean
        Get
            Dim r As Boolean = True
            ' Expiring shows the purchase warning even though HasUsableLicense is still True for
            ' it.
            Select Case LicenseStatus
                Case EnumLicenseKeyStatus.LksMissing, EnumLicenseKeyStatus.LksInvalid, EnumLicenseKeyStatus.LksExpiring, EnumLicenseKeyStatus.LksExpired
                    r = True
                Case EnumLicenseKeyStatus.LksNonExpiring, EnumLicenseKeyStatus.LksUnexpired
                    r = False
            End Select

            Return r
        End Get
    End Property

    Friend ReadOnly Property HasFormatError As Boolean
        Get
            ' Product and expiry errors are not format errors; they are judged separately in
            ' LicenseStatus.
            Return _
                f_ReadErrorFlag(KMissingError) Or
                f_ReadErrorFlag(KRegexError) Or
                f_ReadErrorFlag(KChecksumError)
        End Get
    End Property

#End Region

#Region "======== Private helpers for state handling ========"
    ''' <summary>
    ''' Called without bStatus it sets the bit; passing False clears it.
    ''' </summary>
    Private Sub p_WriteErrorFlag(ByVal iFlag As Integer, Optional ByVal bStatus As Boolean = True)
        If bStatus Then
            _iErrorFlags = _iErrorFlags Or iFlag
        Else
            _iErrorFlags = _iErrorFlags And Not iFlag
        End If
    End Sub

    Private Function f_ReadErrorFlag(ByVal iFlag As Integer) As Boolean
        ' True only when every bit in iFlag is set.
        Return (_iErrorFlags And iFlag) = iFlag
    End Function

    Friend ReadOnly Property HasExpiryWarning As Boolean
        Get
            Return _bExpiryWarning
        End Get
    End Property
#End Region

#Region "======== Private helpers for unique key creation ========"
    Friend Property InboundSerial As Integer
        Get
            Return _iInboundSerial
        End Get
        Set(ByVal value As Integer)
            _iInboundSerial = value
        End Set
    End Property

    Friend Property InboundSerialAsString As String
        Get
            ' The serial is shown as uppercase hex, matching the hex serial block of a key.
            Return Commons.f_Hex(InboundSerial, 0).ToUpper
        End Get
        Set(ByVal value As String)
            Try
                ' KExpiryError's value 16 is used as the radix, so the text is parsed as
                ' hexadecimal. Bad text falls back to serial 1.
                InboundSerial = Convert.ToInt32(value, KExpiryError)
            Catch ex As Exception
                InboundSerial = 1
            End Try
        End Set
    End Property

    Friend Property OutboundSerial As Integer
        Get
            ' The outbound serial is stored in the option store under SerialisationName with
            ' bounds 1 and NMaxSerial, so it persists across instances.
            Return Commons.f_ReadIntegerOption(SerialisationName, 1, NMaxSerial, 1, "")
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values restart at 1. Create's increment at 65535 writes 65536, which
            ' wraps to 1.
            If value < 1 Or value > NMaxSerial Then
                value = 1
            End If
            Commons.p_WriteIntegerOption(SerialisationName, value, "")
        End Set
    End Property

    Friend Property OutboundSerialAsString As String
        Get
            Return Hex(OutboundSerial).ToUpper
        End Get
        Set(ByVal value As String)
            Try
                ' Same hexadecimal parsing as InboundSerialAsString, with the same fallback to 1.
                OutboundSerial = Convert.ToInt32(value, KExpiryError)
            Catch ex As Exception
                OutboundSerial = 1
            End Try
        End Set
    End Property

    Friend Property OpenText As String
        Get
            Return _sOpenText
        End Get
        Set(ByVal value As String)
            ' Separators are stripped before trimming, uppercasing and cutting to 15 characters.
            ' For example, "ab.cd@ef" becomes "ABCDEF".
            value = value.Replace(" ", "")
            value = value.Replace("@", "")
            value = value.Replace(".", "")
            value = value.Replace("_", "")
            value = value.Replace("-", "")
            _sOpenText = Strings.Left(value.Trim.ToUpper, NMaxOpenText)
        End Set
    End Property
#End Region

#Region "======== Private helpers for Key unscrambling ========"
    ''' <summary>
    ''' Built once and cached in _sRegex. The blocks are 1–4 decimal digits, 1–4 hex, 2–7 hex, and
    ''' one or more hex digits for the checksum.
    ''' </summary>
    Private ReadOnly Property KeyRegex As String
        Get
            If _sRegex.Length = 0 Then
                _sRegex += "\d{1,4}"
                _sRegex += SectionSep
                _sRegex += "[0-9A-F]{1,4}"
                _sRegex += SectionSep
                _sRegex += "[0-9A-F]{2,7}"
                _sRegex += SectionSep
                _sRegex += "([0-9A-F]+)"
            End If
            Return _sRegex
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first failed check, so at most one of the missing, regex and checksum bits is
    ''' set by one load.
    ''' </summary>
    Private Sub p_LoadKey(ByVal sText As String)
        'init to no license
        Reset()

        ' Store for inspection
        _sKeyText = sText

        ' Is the key within expected format?
        If (_sKeyText.Length = 0) Then
            p_WriteErrorFlag(KMissingError)
            Exit Sub
        End If
        If Not Regex.IsMatch(_sKeyText, KeyRegex) Then
            p_WriteErrorFlag(KRegexError)
            Exit Sub
        End If

        ' Normal Processing
        Dim sKeyParts() As String
        Try
            '---- Key conforms to format and can be unpacked
            sKeyParts = _sKeyText.Split({"-"c})
            ' The fourth block is the checksum, kept for Dump even when it fails to match.
            _sChecksum = sKeyParts(3)

            ' Check checksum
            If Commons.f_Hash(sKeyParts(0) + sKeyParts(1) + sKeyParts(2)) <> _sChecksum Then
                p_WriteErrorFlag(KChecksumError)
                Exit Sub
            End If

            '---- Extract infos from the validated combo
            InboundProductAsString = sKeyParts(0)
            InboundSerialAsString = sKeyParts(1)
            '---- Decode plugboarded infos
            '-- Permute same-length block
            sKeyParts(2) = Commons.f_PlugBoard(sKeyParts(2))
            '-- Extract remaing blocks
            KeyRoleAsString = sKeyParts(2).Substring(0, 1)
            ' Create and p_LoadKey both apply f_PlugBoard to this block, so the round trip needs
            ' it to undo itself. Everything after the role digit is the YYMMDD expiry or "0".
            ExpiryDateAsString = sKeyParts(2).Substring(1)
        Catch ex As Exception
            ' Any unexpected failure while unpacking, such as a too-short block, is reported as a
            ' regex (format) error.
            p_WriteErrorFlag(KRegexError)
        End Try
    End Sub
#End Region

#Region "======== Create new key ========"
    ''' <summary>
    ''' Example: product 12, serial 1, role Trial and expiry 5 March 2024 give a third block of
    ''' "1240305" before scrambling. The key is then "12-1-" + scrambled block + "-" + hash. The
    ''' product must stay within four decimal digits for the key to match KeyRegex.
    ''' </summary>
    Friend Function Create() As String
        Dim sKeyParts(3) As String

        '---- Populate outbound fields
        sKeyParts(0) = OutboundProductAsString
        sKeyParts(1) = OutboundSerialAsString
        ' The current serial goes into the key and the persisted counter advances, so each Create
        ' call uses a new serial.
        OutboundSerial += 1
        sKeyParts(2) = KeyRoleAsString
        ' The role digit followed by "0" or YYMMDD gives 2 or 7 characters, within the regex's 2–7
        ' range.
        sKeyParts(2) += ExpiryDateAsString
        '---- Plugboard the most critical fields  
        sKeyParts(2) = Commons.f_PlugBoard(sKeyParts(2))
        '---- Compute and insert 4th block: the checksum
        '     ! This cannot be checked here!
        sKeyParts(3) = Commons.f_Hash(sKeyParts(0) + sKeyParts(1) + sKeyParts(2))

        Return Join(sKeyParts, "-")
    End Function
#End Region

#Region "======== license Dump ========"
    ''' <summary>
    ''' Builds a multi-line diagnostic text from the properties. Reading OutboundSerial here does
    ''' not advance the counter.
    ''' </summary>
    Friend Function Dump(ByVal sCaption As String,
                         ByVal bExtended As Boolean) _
                         As String
        Dim sDump = ""

        sDump += Commons.f_Format("%1%", sCaption)
        sDump += Commons.f_Format("%n%Visible key <%1%>", KeyText)
        sDump += Commons.f_Format("%n%Raw key <%1%>", KeyTextRaw)
        sDump += Commons.f_Format("%n% Key Role: ""%1%"" (%2%)", KeyRoleAsString, KeyRole.ToString)
        sDump += Commons.f_Format("%n% Outbound product: ""%1%"" (%2%)", OutboundProductAsString, OutboundProduct.ToString)
        sDump += Commons.f_Format("%n% Inbound product: ""%1%"" (%2%)", InboundProductAsString, InboundProduct.ToString)
        sDump += Commons.f_Format("%n% Has expiry date: %1%", HasExpiryDate.ToString)
        If HasExpiryDate Then
            sDump += Commons.f_Format("%n%  Expiry date: ""%1%"" (%2%) (%3% days left)",
                                      ExpiryDateAsString,
                                      Format(ExpiryDate, "d"),
                                      DaysLeft.ToString)
        End If
        sDump += Commons.f_Format("%n% Expiry warning period: %1% days", ExpiryWarningPeriod.ToString)
        sDump += Commons.f_Format("%n% Outbound serial: %1%", OutboundSerial.ToString)
        sDump += Commons.f_Format("%n% Inbound serial: %1%", InboundSerial.ToString)
        sDump += Commons.f_Format("%n% Open text: ""%1%""", OpenText)
        sDump += Commons.f_Format("%n% Checksum: ""%1%""", _sChecksum)

        sDump += Commons.f_Format("%n% Key Missing error: %1%", f_ReadErrorFlag(KMissingError).ToString)
        sDump += Commons.f_Format("%n% Key Checksum error: %1%", f_ReadErrorFlag(KChecksumError).ToString)
        sDump += Commons.f_Format("%n% Key Regex error: %1%", f_ReadErrorFlag(KRegexError).ToString)
        sDump += Commons.f_Format("%n% Key Format error: %1%", HasFormatError.ToString)
        sDump += Commons.f_Format("%n% Product error: %1%", f_ReadErrorFlag(KProductError).ToString)
        sDump += Commons.f_Format("%n% Key Expiry error: %1%", f_ReadErrorFlag(KExpiryError).ToString)
        sDump += Commons.f_Format("%n% Key Expiry warning: %1%", HasExpiryWarning.ToString)

        sDump += Commons.f_Format("%n% Has usable license: %1%", HasUsableLicense.ToString)
        sDump += Commons.f_Format("%n% License status: %1% (%2%)", LicenseStatus.ToString, LicenseStatusAsString)
        sDump += Commons.f_Format("%n% Has Purchase warning: %1%", HasPurchaseWarning.ToString)

        Return sDump
    End Function
#End Region

#Region "======== Destructor ========"
    ''' <summary>
    ''' Closes the held registry key once. Later calls do nothing because the field is cleared.
    ''' </summary>
    Friend Sub Destroy()
        If _oRegistryBaseKey IsNot Nothing Then
            _oRegistryBaseKey.Close()
            _oRegistryBaseKey = Nothing
        End If
    End Sub
#End Region

#Region "======== Enums ========"
    ''' <summary>
    ''' These values are the single digit written as the first character of a key's third block.
    ''' </summary>
    Friend Enum EnumKeyRole
        KrPretrial = 0
        KrTrial = 1
        KrNormal = 2
        KrDiagnostic = 9
    End Enum

    ''' <summary>
    ''' LicenseStatus, HasUsableLicense, LicenseStatusAsString, LicenseStatusAsColor and
    ''' HasPurchaseWarning all branch on these values.
    ''' </summary>
    Friend Enum EnumLicenseKeyStatus
        LksMissing = 0
        LksInvalid = 1
        LksUnexpired = 2
        LksExpiring = 3
        LksExpired = 4
        LksNonExpiring = 5
    End Enum
#End Region
End Class
