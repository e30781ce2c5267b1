#Region "Directives"
Option Explicit On
Option Strict On
#End Region ' Directives

Imports Mindjet.MindManager.Interop
Imports Microsoft.Win32
Imports ISO_MAPS.Utilities

Module Commons

#Region "Constants"

#Region "Cosmetic"
   ''' <summary>
   ''' Tokens expanded by f_Format, not the control characters themselves.
   ''' </summary>
   Friend Const Lf As String = "%lf%"            ' Sequence generating Line Feed (#010)
   Friend Const Cr As String = "%cr%"            ' Sequence generating Carriage Return (#013)
#End Region ' Cosmetic

#Region "Values"
   Friend Const NNoIndex As Integer = -99999    ' Flag for no item number
   ''' <summary>
   ''' Sentinel values that real item numbers and coordinates must never equal. KNotACoord is a
   ''' Single, so compare against the constant itself rather than a Double literal.
   ''' </summary>
   Friend Const KNotACoord As Single = 987654.3!   ' Flag for no coordinate
#End Region ' Values

#Region "Tags"
   Friend Const NoTag As String = "No tag"          ' Tag not assigned
#End Region ' Tags

#Region "Text processing"
   ''' <summary>
   ''' f_CleanTopicText collapses runs of this string, so changing it changes that cleaning too.
   ''' </summary>
   Friend Const Indent As String = "  "           ' String that denotes an indent
#End Region ' Text processing

#Region "Registry"
   Friend MmSettingsKey As String = "Software\Mindjet\MindManager\17\Settings"
   Friend Const MmLocalLibraryDirectory As String = "LocalLibraryDirectory"
#End Region ' Registry

#Region "Cipher"
   ''' <summary>
   ''' Key shared by f_Serialise and f_Unserialise. Changing it makes previously serialised strings
   ''' unreadable.
   ''' </summary>
   Friend Const Scramble As String = "dk9w &i*"
   ''' <summary>
   ''' f_PlugBoard indexes this by hex digit value 0-15, so it must keep exactly 16 characters.
   ''' </summary>
   Private Const PlugBoard As String = "9C5BF2A7E0631D84"
#End Region ' Cipher

#Region "File formats"
   Friend Const ChmFileExt As String = ".chm"               ' Help file extension
   Friend Const ChmApp As String = "hh.exe"           ' Help file viewer
   Friend Const MmapFileExt As String = ".mmap"       ' Mindmanager template file extension
#End Region ' File formats

#End Region ' Constants

#Region "Variables"

#Region "Properties of MindManager host objects"

   Friend MMindManager As Mindjet.MindManager.Interop.Application = Nothing   ' Application object
#End Region ' Properties of MindManager host objects

#Region "Options"
   Friend OOptions As ClsOptions ' Options affecting UI
#End Region ' Options

#Region "Splash screen"
   Friend OFrmSplash As FrmSplash = Nothing         ' Splashscreen seen during startup
#End Region ' Splash screen

#Region "Miscellany"
   Friend SMmomVersion As String = ""    ' The version of the Mindmanager model used to implement the host
#End Region ' Miscellany

#End Region ' Variables

#Region "Arrays"
   Friend SNonFilePrefixes As String() = {"http:", "https:", "ftp:", "telnet:", "mailto:"} ' Prefixes of links that are not files
   Friend SWebLinkPrefixes As String() = {"http:", "https:", "ftp:", "telnet:"}            ' Prefixes of web links
   Friend SEmailLinkPrefixes As String() = {"mailto:"}                                     ' Prefixes of email links
#End Region ' Arrays
 
#Region "SplashScreen"
   ' ******************************************************************************
   ' p_ModalSplash: Display splash screen
   ' 
   '  Parameters: bForce         If true, show splash screen
   '              bShowAsAbout   If true, show as About dialogue
   '
   '  Returns: Nothing
   '
   ' Implements: IPSubsMethods.tlb::IPSubs.p_ModalSplash
   '
   ' Splash screen is not displayed if one is already displayed
   ' ******************************************************************************
   Friend Sub p_ModalSplash(bForce As Boolean, bShowAsAboutDialogue As Boolean)

      ' OFrmSplash is set only while the modal dialog is open, because ShowDialog blocks until it
      ' closes. bForce overrides the user option.
      If (OOptions.ShowSplash Or bForce) Then
         OFrmSplash = New FrmSplash
         OFrmSplash.ShowDialog()
         OFrmSplash.Dispose()
         OFrmSplash = Nothing
      End If
   End Sub
   ' ******************************************************************************
   ' p_TimedSplash: Display splash screen
   ' 
   '  Parameters: bShow     If true, show splash screen
   '
   '  Returns: Nothing
   '
   ' Implements: IPSubsMethods.tlb::IPSubs.p_TimedSplash
   '
   ' Splash screen is not displayed if one is already displayed
   ' ******************************************************************************
   Friend Sub p_TimedSplash(bShow As Boolean)
      ' Creates the form only when none exists and splashes are enabled; this routine does not
      ' show it.
      If ((OFrmSplash Is Nothing) And OOptions.ShowSplash) Then
         OFrmSplash = New FrmSplash
      End If
   End Sub
#End Region ' SplashScreen

#Region "Error handling"
   ' ******************************************************************************
   ' p_HandleError
   '
   ' Parameters: sContext       Location issuing message
   '             sMessage       Associated message
   '             oEx            Optional exception
   '
   ' Returns:    Nothing
   '
   ' Implements: IPSubs.tlb::IPSubs.p_HandleError
   '
   ' Reports the supplied parameters as an error message titled "Error".  Outputs the
   ' message to Trace.  If an exception is specified, outputs supplementary diagnostic
   ' information, if available, from the exception.
   ' ******************************************************************************
   Friend Sub p_HandleError(sContext As String, sMessage As String, Optional ByRef oEx As Exception = Nothing)
      Dim sError As String

      ' Build message
      sError = "Error: " + sContext
      ' sMessage must not be Nothing; pass an empty string to report the context alone.
      If sMessage.Length > 0 Then sError = sError + vbCrLf + sMessage
      If oEx IsNot Nothing Then sError += vbCrLf + f_GetExceptionText(oEx)

      ' Trace and report
      p_Trace(sError)
      ' f_MessageBox passes the text through f_Format again. Any %...% token inside exception text
      ' is therefore expanded in the box but not in the trace.
      f_MessageBox(sError, MsgBoxStyle.Critical)

   End Sub
#End Region

#Region "Tracing"
   ' ******************************************************************************
   ' p_Trace
   '
   ' Parameters: sMessage     Message to be displayed
   '             bOutputSpan  If true, outputs span since last invocation of p_Trace
   '
   ' Returns:    Nothing
   '
   ' Implements: IPSubs.tlb::IPSubs.p_Trace
   '
   ' Prefixes the message with the application identifier, a sequence number and the
   ' current time (including milliseconds) and outputs the result to Trace.
   ' ******************************************************************************
   Friend Sub p_Trace(sMessage As String, Optional bOutputSpan As Boolean = False)
      ' Static locals are initialised once, on the first call, so the first span reported is near
      ' zero. kLastTime is updated on every call, so a span measures from the previous call
      ' whether or not that call asked for one.
      Static kLastTime As Date = Now      ' Time of last invocation
      Static iTraceSequenceNumber As Integer = 0    ' Sequence number of last invocation
      Dim kTime As Date = Now
      Dim oSpan As TimeSpan
      Dim sSpan As String = ""

      ' Compute interval since last invocation if required
      If bOutputSpan Then
         oSpan = kTime - kLastTime
         ' With "000.00", 7.5 ms prints "+007.50mS"; spans of a second or more widen beyond three
         ' integer digits.
         sSpan = String.Format(" (+{0}mS)", Format(oSpan.TotalMilliseconds, "000.00"))
      End If
      kLastTime = kTime

      ' Embellish trace call
      iTraceSequenceNumber += 1
      ' The identifier literal matches the %progidbase% expansion in f_Format. "0000" pads the
      ' sequence to four digits, and from 10000 on it widens.
      Trace.WriteLine(String.Format("{0} {1} #{2}{3}: {4}", "ISO_MAPS", Format(kTime, "HH:mm:ss.ffff"), Format(iTraceSequenceNumber, "0000"), sSpan, sMessage))

   End Sub
#End Region

#Region "Exceptions"
   ' ******************************************************************************
   ' f_GetExceptionText
   '
   ' Parameters: oEx      Exception
   '             sCaption Optional message to precede exception details
   '
   ' Returns:    Exception message including inner exceptions
   '
   ' Extracts full diagnostic message from the supplied exception.  Extracts
   ' details from any inner exception(s) that may be present.
   '
   ' ******************************************************************************
   Friend Function f_GetExceptionText(oEx As Exception, Optional sCaption As String = "") As String
      ' Inner calls pass no caption, so each inner block starts with an empty line before
      ' "Message:".
      Dim sText As String = _
         f_Format("%1%%n%Message: %2%%n%Source: %3%%n%Stack: %4%", sCaption,
                  oEx.Message, oEx.Source, oEx.StackTrace)

      ' Add (recursively) details from inner exceptions, if present
      If oEx.InnerException IsNot Nothing Then
         ' An inner exception with an empty message ends the chain, so it and anything nested
         ' below it are omitted.
         If oEx.InnerException.Message.Length > 0 Then sText = sText & vbCrLf & f_GetExceptionText(oEx.InnerException)
      End If

      Return sText
   End Function
#End Region

#Region "Item identifiers"
   ' ******************************************************************************
   ' f_GetNextPrivateID
   '
   ' Returns:    next available private ID 
   '
   ' Process-unique item numbering when application's locally-held data is persisted
   ' ******************************************************************************
   Friend Function f_GetNextPrivateID() As Long
      ' Static, so numbering restarts with each process, and the first ID returned is 10001.
      Static kIDBase As Long = 10000

      kIDBase = kIDBase + 1

      Return kIDBase

   End Function
#End Region ' Item identifiers

#Region "Text manipulation"
   ' ******************************************************************************
   ' f_CleanTopicText
   '
   ' Parameters: sText    Text to be handled
   '
   ' Returns:    Processed text
   '
   ' Implements: IPSubs.tlb::IPSubs.f_CleanTopicText
   '
   ' Removes EOL and insignificant trailing spaces and replaces interior <CRLF> by spc.
   ' Replaces internal repeat spaces with single spaces
   ' ******************************************************************************
   Friend Function f_CleanTopicText(sText As String) As String
      ' Folding " " + CRLF first stops a space that precedes a line end from becoming two spaces
      ' after the next steps.
      sText = sText.Replace(" " + vbCrLf, vbLf)
      sText = sText.Replace(vbCrLf, vbLf)
      sText = sText.Replace(vbLf, " ")
      ' Every run of two or more spaces becomes one. Trim runs first, so leading and trailing runs
      ' vanish entirely.
      Return Text.RegularExpressions.Regex.Replace(sText.Trim, " {2,}", " ")
   End Function
#End Region ' Text manipulation

#Region "Messages"
   ' ******************************************************************************
   ' f_MessageBox: Displays message
   '
   ' Parameters: sMessage       Message to be displayed, may be a resource key
   '             iStyle         Available MessageBoxIcons
   '
   ' Returns:      Integer equivalent of message result.
   '
   ' ******************************************************************************
   Friend Function f_MessageBox(
               sMessage As String,
               Optional iStyle As MsgBoxStyle = MsgBoxStyle.Information
            ) As MsgBoxResult

      ' 80 columns, let title appear
      f_MessageBox = MsgBox(f_Wrap(f_Format(sMessage), 80), iStyle, My.Resources.T_AppName)
   End Function
#End Region ' Messages

#Region "String Formatting"
   '******************************************************************************
   ' f_Format: Handles string formatting
   '
   ' Parameters: sMessage      String to be modified
   '             s1...s9       Expansions for substrings %1%...%9% (optional)
   '
   ' Returns: String in which special entities are expanded
   '
   ' Expands:
   ' Target      Result
   ' %lf%        Line feed (#10)
   ' %cr%        Carriage return (#13)
   ' %reg%       Registered trademark symbol (#174)
   ' %tm%        Trademark symbol (#153)
   ' %copy%      Copyright symbol (#169)
   ' %appname%   Application name
   ' %progidbase% Host program ID base
   ' %appversion% Application version
   ' %appbuild%  Application build ID
   ' %hostbase%  ID of host application
   ' %hostedition% Host edition
   ' %hostversion% Host version
   ' %1%...%9%   Unused string variables
   ' %n%         Carriage return/line feed (#13, #10)
   '******************************************************************************
   Friend Function f_Format(
                  sMessage As String,
                  Optional s1 As String = "%1%",
                  Optional s2 As String = "%2%",
                  Optional s3 As String = "%3%",
                  Optional s4 As String = "%4%",
                  Optional s5 As String = "%5%",
                  Optional s6 As String = "%6%",
                  Optional s7 As String = "%7%",
                  Optional s8 As String = "%8%",
                  Optional s9 As String = "%9%"
               ) As String

      sMessage = sMessage.Replace(Cr, ControlChars.Cr)
      sMessage = sMessage.Replace(Lf, ControlChars.Lf)
      sMessage = sMessage.Replace("%reg%", Chr(174))
      ' Chr maps codes through the current ANSI code page, so 153, 169 and 174 give these symbols
      ' only where that page places them.
      sMessage = sMessage.Replace("%tm%", Chr(153))
      sMessage = sMessage.Replace("%copy%", Chr(169))
      sMessage = sMessage.Replace("%n%", Chr(13) & Chr(10))
      sMessage = sMessage.Replace("%appname%", My.Resources.T_AppName)
      sMessage = sMessage.Replace("%progidbase%", "ISO_MAPS")
      sMessage = sMessage.Replace("%appversion%", f_GetAppVersion())
      sMessage = sMessage.Replace("%appbuild%", f_GetAppBuild())
      sMessage = sMessage.Replace("%hostbase%", f_GetHostBase())
      sMessage = sMessage.Replace("%hostedition%", f_GetTargetHostEdition())
      sMessage = sMessage.Replace("%hostversion%", f_GetRunningHostVersion())
      ' Numbered arguments go in last, after all named tokens, so tokens inside argument text stay
      ' literal. The exception is a %2%..%9% inside an earlier argument, which the later argument
      ' still replaces. An unsupplied argument defaults to its own placeholder, which leaves that
      ' placeholder in place.
      sMessage = sMessage.Replace("%1%", s1)
      sMessage = sMessage.Replace("%2%", s2)
      sMessage = sMessage.Replace("%3%", s3)
      sMessage = sMessage.Replace("%4%", s4)
      sMessage = sMessage.Replace("%5%", s5)
      sMessage = sMessage.Replace("%6%", s6)
      sMessage = sMessage.Replace("%7%", s7)
      sMessage = sMessage.Replace("%8%", s8)
      sMessage = sMessage.Replace("%9%", s9)
      Return sMessage

   End Function
#End Region ' String Formatting

#Region "Text processing"
   ' ******************************************************************************
   ' f_Wrap: Adds linefeeds so that no line exceeds the specified number of columns
   '
   ' Parameters: sText     The text to be modified
   '             iColumns  The maximun line length
   '
   ' Returns:    The modified string
   '
   ' Adds newline character at or before each space at which the current segment
   ' exceeds the specified number of columns.
   ' If sText contains single newline characters (chr(10)), they are lost.
   ' ******************************************************************************
   Friend Function f_Wrap(sText As String, Optional iColumns As Integer = 40) As String
      Dim kPos As Integer = 0            ' Position at start of current line
      Dim kPosEOL As Integer           ' Position of end of line
      Dim kPosBreak As Integer         ' Position of last space before or at end of line

      ' Manage text as uniform lines terminated with newlines

      sText = sText.Replace(vbCrLf, vbLf) + vbLf
      ' The vbLf appended just above means the last line also ends in a linefeed, so IndexOf below
      ' always finds one. It is stripped again after the loop.
      Do While kPos < sText.Length
         kPosEOL = sText.IndexOf(vbLf, kPos, StringComparison.Ordinal)
         If kPosEOL < 0 Then
            Exit Do
         End If
         If kPosEOL - kPos > iColumns Then
            ' Searches backwards from kPos + iColumns over iColumns characters, so candidate
            ' breaks lie in kPos + 1 .. kPos + iColumns. The guard above keeps that start index
            ' inside the string, because kPosEOL lies beyond it.
            kPosBreak = sText.LastIndexOf(" ", kPos + iColumns, iColumns, StringComparison.Ordinal)
            If kPosBreak < 0 Then
               kPosBreak = kPos + iColumns ' Accept overlength
               sText = sText.Insert(kPosBreak, " ") ' so the linefeed below drops no character
            End If
            ' The linefeed overwrites the character at kPosBreak, so a found space disappears and
            ' the length is unchanged. Example at 10 columns: "aaaa bbbbbb cc" breaks at the space
            ' at index 4, giving "aaaa" and "bbbbbb cc". The second line is 9 characters and is
            ' left alone.
            sText = sText.Substring(0, kPosBreak) + vbLf + sText.Substring(kPosBreak + 1)
            kPos = kPosBreak + vbLf.Length
         Else
            kPos = kPosEOL + (vbLf.Length)
         End If
      Loop

      ' Restore input data
      sText = sText.Substring(0, sText.Length - (vbLf.Length))
      ' Every linefeed leaves as vbCrLf. This includes lone vbLf characters that arrived in sText,
      ' which were treated as line ends.
      Return sText.Replace(vbLf, vbCrLf)
   End Function

   ' ******************************************************************************
   ' f_Pad: Returns supplied string modified with leading spaces.
   '
   ' Parameters: sText     The string to be padded
   '             sPadLeft  Text to be inserted after each vbcrlf and before each item  (optional)
   '             sPadRight Text to be appended to vbCrLf (optional)
   ' Returns:    The modified string
   '
   ' Adds sPadLeft/sPadRight before and after each newline character.
   ' ******************************************************************************
   Friend Function f_Pad(sText As String, Optional sPadLeft As String = "", Optional sPadRight As String = " ") As String
      ' Example with sPadLeft "> " and the default sPadRight " ": "a" & vbCrLf & "b" becomes "> a
      ' " & vbCrLf & "> b ". Text without vbCrLf still gets both pads once.
      Return sPadLeft + sText.Replace(vbCrLf, sPadRight + vbCrLf + sPadLeft) + sPadRight
   End Function

   ' ******************************************************************************
   ' f_Quote: Returns supplied string enclosed in angle brackets
   '
   ' Parameters: sText     The string to be quoted
   '             sOmit     Text to be removed from sText before quoting (optional)
   ' Returns:    The modified string
   ' ******************************************************************************
   Friend Function f_Quote(sText As String, Optional sOmit As String = "") As String
      ' Every occurrence of sOmit is removed, not only a leading or trailing one.
      If sOmit.Length > 0 Then
         sText = sText.Replace(sOmit, "")
      End If
      Return "<" + sText + ">"
   End Function
#End Region ' Text processing

#Region "Random number handling"
   ' ******************************************************************************
   ' f_Random: Returns random integer as hexadecimal string
   ' 
   '  Parameters: None
   '
   '  Returns: String
   '
   ' Implements: IPSubs.tlb::IPSubs.f_Random
   '
   ' ******************************************************************************
   Friend Function f_Random() As String
      ' One generator serves the whole process. A new Random per call would reseed from the clock
      ' and could repeat values for calls close together.
      Static oRandom As Random = Nothing   ' Random number generator

      If oRandom Is Nothing Then
         oRandom = New Random
      End If

      ' Next returns 0 to Int32.MaxValue - 1, so the text has one to eight digits with no leading
      ' zeros.
      Return Hex(oRandom.Next())

   End Function
#End Region ' Random number handling

#Region "Document manipulation"

   Friend Function f_IsDocumentValid(mDocument As Mindjet.MindManager.Interop.Document) As Boolean

      f_IsDocumentValid = False
      ' Only maps and map templates qualify. The type is tested before IsValid, and mDocument must
      ' not be Nothing.
      If (mDocument.Type = MmDocumentType.mmDocumentTypeMap) Or (mDocument.Type = MmDocumentType.mmDocumentTypeMapTemplate) Then
         If mDocument.IsValid Then
            f_IsDocumentValid = True
         End If
      End If
   End Function

#End Region ' Document manipulation

#Region "Object manipulation"

#Region "Casting"
   ' ******************************************************************************
   ' f_ObjectToDocumentObject:
   '
   ' Parameters: oObject                Object to be cast
   '
   ' Returns:    DocumentObject        Corresponding document object
   '
   ' Returns object as DocumentObject
   ' ******************************************************************************
   Friend Function f_ObjectToDocumentObject(oObject As Object) As Mindjet.MindManager.Interop.DocumentObject

      f_ObjectToDocumentObject = Nothing

      ' A failed cast is caught and yields Nothing, so callers test the result rather than catch.
      Try
         If Not (oObject Is Nothing) Then
            f_ObjectToDocumentObject = CType(oObject, Mindjet.MindManager.Interop.DocumentObject)
         End If
      Catch ex As Exception
         f_ObjectToDocumentObject = Nothing
      End Try

   End Function

   ' ******************************************************************************
   ' f_ObjectToDocument:
   '
   ' Parameters: oObject                Object to be cast
   '
   ' Returns:    Document      Corresponding document, or Nothing if cast failed
   '
   ' Returns object as MindManager document.
   ' ******************************************************************************
   Friend Function f_ObjectToDocument(ByRef oObject As Object) As Mindjet.MindManager.Interop.Document

      ' Nothing in, or a failed cast, gives Nothing out.
      f_ObjectToDocument = Nothing
      If Not (oObject Is Nothing) Then
         Try
            If Not (oObject Is Nothing) Then
               f_ObjectToDocument = CType(oObject, Mindjet.MindManager.Interop.Document)
            End If
         Catch ex As Exception
            f_ObjectToDocument = Nothing
         End Try
      End If

   End Function
#End Region ' Casting

#End Region ' Object manipulation

#Region "Path detection"

   ' ******************************************************************************
   ' f_GetAssemblyPath: Returns path to folder containing loading assembly
   '
   ' Parameters:  none
   '
   ' Returns:  Filesystem path as String
   '
   ' Implements: ipsubs2.tlb\IPsubs2::f_GetAssemblyPath
   '
   ' Primarily intended for use by companion assemblies implementing plug-ins
   ' ******************************************************************************
   Friend Function f_GetAssemblyPath() As String
      ' Cached in a Static after the first call. The value always ends with a directory separator,
      ' as the sPath + sFile concatenations in p_ShellExecute and p_OpenCHM expect.
      Static sPath As String = ""

      If sPath.Length = 0 Then
         Dim Uri1 As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)

         ' CodeBase is a file URI. AbsolutePath keeps escapes such as %20 for a space, which
         ' UnescapeDataString turns back into characters.
         sPath = System.IO.Path.GetDirectoryName(System.Uri.UnescapeDataString(Uri1.AbsolutePath)) + System.IO.Path.DirectorySeparatorChar
      End If

      Return sPath

   End Function
#End Region ' Path detection

#Region "Operating system status"
   ' ******************************************************************************
   ' f_GetWinVersion 
   '
   ' Parameters: None
   '
   ' Returns:    Version
   '
   ' Implements: IPSubs.tlb::IPSubs.f_GetWinVersion
   '
   ' Returns WIndows version
   ' ******************************************************************************
   Friend Function f_GetWinVersion() As String
      ' Environment.OSVersion reports the version Windows exposes to the host process, which
      ' depends on the host's compatibility manifest.
      Dim oOS As OperatingSystem = Environment.OSVersion

      f_GetWinVersion = oOS.VersionString

   End Function
#End Region ' Operating system status

#Region "Application launch"
   ' ******************************************************************************
   ' p_ShellExecute
   '
   ' Parameters: sPath           Location of program to be executed
   '             sFile           Name of program
   '             sArguments      Arguments for startup of program (optional)
   '             sVerb           Verb to be applied, eg open, print (optional)
   '
   ' Returns:    Nothing
   '
   ' Implements: IPSubs.tlb:IPSubs.p_ShellExecute
   '
   ' ******************************************************************************
   Friend Sub p_ShellExecute(sPath As String, sFile As String, Optional sArguments As String = "", Optional sVerb As String = "")
      Dim sVerbs As String = ""
      Dim bVerbOK As Boolean = False
      Dim oProcess As Diagnostics.Process = New Diagnostics.Process()

      With oProcess
         ' No separator is inserted, so sPath must be empty or end with one. FileName is set
         ' before Verbs is read below, because Verbs is looked up from the registered type of that
         ' file.
         .StartInfo.FileName = sPath + sFile
         .StartInfo.UseShellExecute = True
         .StartInfo.RedirectStandardOutput = False
         If sArguments.Length > 0 Then
            .StartInfo.Arguments = sArguments
         End If
         If sVerb.Length > 0 Then
            Dim sVerb1 As String
            For Each sVerb1 In .StartInfo.Verbs
               sVerbs = sVerbs & sVerb1 & ", "
               ' Case-insensitive match; the registered spelling is what gets assigned.
               If sVerb.ToUpper = sVerb1.ToUpper Then
                  bVerbOK = True
                  .StartInfo.Verb = sVerb1
                  Exit For
               End If
            Next
            ' An unmatched verb is only traced, and sVerbs then lists every available verb. The
            ' process still starts with the default verb.
            If Not bVerbOK Then
               p_Trace(f_Format("Unknown verb <%1%> in verbs <%2%>when launching <%3%%4%>", sVerb, sVerbs, sPath, sFile))
            End If
         End If
         ' Start errors, such as a missing file, are not caught here and reach the caller.
         .Start()
         ' Blocks the calling thread for 250 ms after every launch.
         Threading.Thread.Sleep(250)
         .Dispose()
      End With

   End Sub

   ' ******************************************************************************
   ' p_OpenCHM
   '
   ' Parameters: sPath      Directory containing CHM file
   '             sFile      Name of CHM file
   '             sPageId    ID of page to be displayed
   '
   ' Returns:    Nothing
   '
   ' Implements: ISO_MAPS.tlb:ISO_MAPS.p_OpenCHM
   '
   ' ******************************************************************************
   Friend Sub p_OpenCHM(sPath As String, sFile As String, Optional sPageId As String = "")
      Dim sArguments As String = ""
      Dim poProcess As Diagnostics.Process = New Diagnostics.Process()

      With poProcess
         ' Given without a path, so the shell's search locates it.
         .StartInfo.FileName = ChmApp
         .StartInfo.UseShellExecute = True
         .StartInfo.RedirectStandardOutput = False
         If sPageId.Length > 0 Then
            ' The -mapid switch must come before the file. Page "42" and file "C:\Help\a.chm"
            ' give: -mapid 42 "C:\Help\a.chm".
            sArguments = sArguments & f_Format(" -mapid %1%", sPageId)
         End If
         sArguments = sArguments & f_Format(" ""%1%""", sPath + sFile)
         ' Trim drops the leading space left by whichever part came first.
         .StartInfo.Arguments = sArguments.Trim
         .Start()
         Threading.Thread.Sleep(250)
         .Dispose()
      End With

   End Sub

#End Region ' Application launch

#Region "String assembly"
   ' ******************************************************************************
   ' p_Append: Appends a string with separator if conditions permit
   '
   ' Parameters: sText          The string to be modified
   '             sSeparator     The text to separate appended components
   '             sSuffix        The string to be appended
   '             bEnable        Optional flag to allow or suppress appending
   '
   ' Returns:    The modified string
   '
   ' ******************************************************************************
   Friend Sub p_Append(ByRef sText As String, sSeparator As String, sSuffix As String, Optional bEnable As Boolean = True)
      If bEnable Then
         ' No separator before the first item, but an empty sSuffix still adds a separator to
         ' non-empty text. "a", ", ", "b" gives "a, b"; "", ", ", "b" gives "b".
         If sText.Length = 0 Then
            sText = sText + sSuffix
         Else
            sText = sText + sSeparator + sSuffix
         End If
      End If
   End Sub

   ' ******************************************************************************
   ' f_Append: Appends a string with separator
   '
   ' Parameters: sText          The string to be modified
   '             sSeparator     The text to separate appended components
   '             sSuffix        The string to be appended
   '
   ' Returns:    The modified string
   '
   ' ******************************************************************************
   Friend Function f_Append(sText As String, sSeparator As String, sSuffix As String) As String
      ' Same rule as p_Append, but returns the result and leaves the caller's string untouched.
      If sText.Length = 0 Then
         Return sText + sSuffix
      Else
         Return sText + sSeparator + sSuffix
      End If
   End Function

   ' ******************************************************************************
   ' p_AppendLine: Appends a new line to a string with newline separator if necessary
   '
   ' Parameters: sText          The string to be modified
   '             sSuffix        The string to be appended
   '
   ' Returns:    The modified string
   ' ******************************************************************************
   Friend Sub p_AppendLine(ByRef sText As String, sSuffix As String)
      If sText.Length > 0 Then
         sText = sText + vbCrLf
      End If
      sText = sText + sSuffix
   End Sub
#End Region ' String assembly

#Region "Enumeration handling"
   ' ******************************************************************************
   ' f_CleanEnumName: Shortens enumeration names by stripping all up to the first
   ' underscore character
   '
   ' Parameters: sEnumName      The string to be processed
   '             bPrefix        If true, returns prefix rather than suffix
   '
   ' Returns:    The modified string
   '
   ' ******************************************************************************
   Friend Function f_CleanEnumName(sEnumName As String, Optional bPrefix As Boolean = False) As String
      Dim iPos As Integer = sEnumName.IndexOf("_", StringComparison.Ordinal)

      If bPrefix Then
         ' Retain prefix
         If iPos > 0 Then
            ' The prefix keeps its underscore: "mm_Type" gives "mm_" here and "Type" in the other
            ' branch. A leading underscore (iPos = 0) or no underscore gives an empty prefix.
            sEnumName = sEnumName.Substring(0, iPos + 1)
         Else
            sEnumName = ""
         End If
      Else
         ' Remove prefix
         If iPos >= 0 Then
            ' Without an underscore the name is returned unchanged.
            sEnumName = sEnumName.Substring(iPos + 1)
         End If
      End If

      Return sEnumName

   End Function

#End Region ' Enumeration handling

#Region "Padding"
   ' ******************************************************************************
   ' f_Space: Returns string with specified number of spaces
   ' 
   '  Parameters: iChars      Number of spaces
   '
   '  Returns: String
   '
   ' ******************************************************************************
   Friend Function f_Space(iChars As Integer) As String
      Dim sResult As String = ""

      ' Zero or negative counts give an empty string.
      Do While iChars > 0
         sResult = sResult + " "
         iChars -= 1
      Loop

      Return sResult

   End Function

   ' ******************************************************************************
   ' f_Indent Returns string with all lines indented by three spaces
   ' 
   '  Parameters: sText    Text to be indented
   '
   '  Returns: New string
   '
   ' ******************************************************************************
   Friend Function f_Indent(sText As String) As String
      ' Uses three spaces, not the two-space Indent constant.
      sText = sText.Replace(vbCrLf, vbCrLf + ("   "))

      ' Trailing "   ", if present, confuses subsequent processing
      If sText.EndsWith(("   ")) Then
         ' TrimEnd removes all trailing white space, including a final line break and any trailing
         ' spaces of the input. "a" & vbCrLf becomes "   a".
         sText = sText.TrimEnd()
      End If

      Return "   " + sText

   End Function
#End Region ' Padding

#Region "Options"

   Friend Function f_OpenOptionsRegKey(Optional sKeyname As String = "") As RegistryKey

      Dim oOptions As RegistryKey

      ' The default key name comes from a resource passed through f_Format, so it can contain
      ' tokens such as %appname%.
      If sKeyname.Length = 0 Then
         sKeyname = f_Format(My.Resources.T_RegKeyOptions)
      End If
      ' Opened writable under HKCU and created when absent. The caller owns the returned key and
      ' must Close it.
      oOptions = Registry.CurrentUser.OpenSubKey(sKeyname, RegistryKeyPermissionCheck.ReadWriteSubTree)
      If oOptions Is Nothing Then
         oOptions = Registry.CurrentUser.CreateSubKey(sKeyname, RegistryKeyPermissionCheck.ReadWriteSubTree)
      End If

      Return oOptions

   End Function

   Friend Function f_ReadBooleanOption(sValueName As String, bDefault As Boolean, Optional sKeyname As String = "") As Boolean
      Dim bRV As Boolean = bDefault
      Dim oOptions As RegistryKey = f_OpenOptionsRegKey(sKeyname)
      Dim iValue As Integer

      If Not (oOptions Is Nothing) Then
         ' If value does not exist, Windows returns the default
         ' Nonzero values, which may have been changed during testing, are treated as true
         iValue = CType(oOptions.GetValue(sValueName, IIf(bDefault, 1, 0)), Integer)
         ' The default is not written back to the registry.
         bRV = (iValue <> 0)
         oOptions.Close()
      End If

      Return bRV
   End Function

   Friend Sub p_WriteBooleanOption(sValueName As String, bValue As Boolean, Optional sKeyname As String = "")
      Dim oOptions As RegistryKey
      Try
         oOptions = f_OpenOptionsRegKey(sKeyname)
         ' Stored as DWORD 1 or 0, the form f_ReadBooleanOption expects.
         oOptions.SetValue(sValueName, IIf(bValue, 1, 0), RegistryValueKind.DWord)
         oOptions.Close()
      Catch ex As Exception
         ' Failures are reported to the user through p_HandleError and are not rethrown.
         p_HandleError("While reading HKCU", sValueName, ex)
      End Try
   End Sub

   Friend Function f_ReadIntegerOption(sValueName As String, iMin As Integer, iMax As Integer, iDefault As Integer, Optional sKeyname As String = "") As Integer
      Dim iRV As Integer = iDefault
      Dim oOptions As RegistryKey = f_OpenOptionsRegKey(sKeyname)

      If Not (oOptions Is Nothing) Then
         iRV = CInt(oOptions.GetValue(sValueName, iDefault))
         ' Clamping applies only when iMax >= iMin, so passing iMin > iMax reads the value
         ' unclamped. Example: limits 1..10 turn a stored 15 into 10.
         If iMax >= iMin Then iRV = CInt(f_ApplyLimits(iRV, iMin, iMax))
         oOptions.Close()
      End If

      Return iRV

   End Function

   Friend Sub p_WriteIntegerOption(sValueName As String, iValue As Integer, Optional sKeyname As String = "")
      Dim oOptions As RegistryKey
      Try
         oOptions = f_OpenOptionsRegKey(sKeyname)
         oOptions.SetValue(sValueName, iValue, RegistryValueKind.DWord)
         oOptions.Close()
      Catch ex As Exception
         p_HandleError("While writing HKCU", sValueName, ex)
      End Try
   End Sub

   Friend Function f_ReadStringOption(sValueName As String, sDefault As String, Optional sKeyname As String = "") As String
      Dim sRV As String = sDefault
      Dim oOptions As RegistryKey = f_OpenOptionsRegKey(sKeyname)

      If Not (oOptions Is Nothing) Then
         ' CStr turns a DWORD value into its decimal text.
         sRV = CStr(oOptions.GetValue(sValueName, sDefault))
         oOptions.Close()
      End If

      Return sRV

   End Function

   Friend Sub p_WriteStringOption(sValueName As String, sValue As String, Optional sKeyname As String = "")
      Dim oOptions As RegistryKey
      Try
         oOptions = f_OpenOptionsRegKey(sKeyname)
         oOptions.SetValue(sValueName, sValue, RegistryValueKind.String)
         oOptions.Close()
      Catch ex As Exception
         p_HandleError("While writing HKCU", sValueName, ex)
      End Try
   End Sub

#End Region ' Options

#Region "Mathematical limit application"
   ' ******************************************************************************
   ' f_ApplyLimits: Tests a value against supplied min and max values
   '
   ' Parameters: kValue    Value to be tested
   '             kMin   Minimum value
   '             kMax   Maximum value
   '
   ' Returns:    kValue if it lies between kMin and kMax inclusive, else kMin or kMax
   '             as appropriate
   '
   ' ******************************************************************************
   Friend Function f_ApplyLimits(kValue As Double, kMin As Double, kMax As Double) As Double
      ' An inverted range disables limiting, and the value passes through unchanged.
      If kMin > kMax Then Return kValue
      If kValue < kMin Then Return kMin
      If kValue > kMax Then Return kMax
      Return kValue
   End Function

   ' ******************************************************************************
   ' f_HigherOf: Returns the higher of two values
   '
   ' Parameters: i1       First value
   '             i2       Second value
   '
   ' Returns:    i1 if i1 >= i2 else i2
   '
   ' ******************************************************************************
   Friend Function f_HigherOf(i1 As Integer, i2 As Integer) As Integer
      Dim iResult As Integer = i1
      If i1 < i2 Then iResult = i2
      Return iResult
   End Function
#End Region ' Mathematical limit application

#Region "Cipher"
   ' ******************************************************************************
   ' f_Serialise
   '
   ' Parameters: sIn               String to be processed
   '
   ' Returns:    New string
   '
   ' Implements: IPSubs.tlb::IPSubs.f_Serialise
   '
   ' Changes a string into a form suitable for serialisation.
   ' ******************************************************************************
   Friend Function f_Serialise(sIn As String) As String
      ' Scrambles first, then converts to hex. The XOR can yield control characters, and hex
      ' limits the stored form to 0-9 and A-F, two digits per character.
      Return f_StringToHex(f_Scramble(sIn, Scramble))
   End Function

   ' ******************************************************************************
   ' f_Unserialise
   '
   ' Parameters: sIn               String to be processed
   '
   ' Returns:    New string
   '
   ' Implements: IPSubs.tlb::IPSubs.f_Serialise
   '
   ' Changes a string from serialised form to recover original form.
   ' ******************************************************************************
   Friend Function f_Unserialise(sIn As String) As String
      ' Exact reverse order of f_Serialise; f_Scramble undoes itself when reapplied with the same
      ' key.
      Return f_Scramble(f_StringFromHex(sIn), Scramble)
   End Function

   ' ******************************************************************************/
   ' f_Hex 
   '
   ' Parameters: iValue            Integer to be converted to hex
   '             iDigits           Number of digits in result (optional, 0 by default)
   '
   ' Returns:    String containing hex representation of iValue, 0-padded on left
   '             if necessary
   '
   ' Implements: IPSubs.tlb::IPSubs.f_Hex
   '
   ' Changes a integer into a hexadecimal string, left-padded with zeroes to minimum
   ' length iDigits as necessary.  Argument iDigits is ignored if 0, otherwise should
   ' be in the range 1 to 8.
   ' ******************************************************************************
   Friend Function f_Hex(iValue As Integer, Optional iDigits As Integer = 0) As String
      Dim sRV As String

      If iDigits = 0 Then
         sRV = Hex(iValue)
      Else
         ' Example: iValue 10 with iDigits 4 gives "0000A", then "000A". A value wider than
         ' iDigits loses its leading digits: &H1FF with 2 gives "FF".
         sRV = Right((StrDup(iDigits, "0") & Hex(iValue)), iDigits)
      End If
      sRV = sRV.ToUpper
      Return sRV

   End Function

   ' ******************************************************************************
   ' f_StringToHex
   '
   ' Parameters: sIn               String to be processed
   '             sSep              Optional separator to be inserted between
   '                               pair of digits (defaults to no separator)
   '
   ' Returns:    New string
   '
   ' Implements: IPSubs.tlb::IPSubs.f_StringToHex
   '
   ' Changes a string to another representing its ASCII codes in hexadecimal.
   ' If sSep is supplied, the specified character is inserted between pairs of
   ' hexadecimal digits.  sSep should be a character in the range (' ' to '~'), ie
   ' displayable ISO/ANSI/ASCII characters, to ensure portability.
   ' ******************************************************************************
   Friend Function f_StringToHex(sIn As String, Optional sSep As String = "") As String
      ' Each character takes exactly two digits through f_Hex(..., 2), so only codes 0-255 survive
      ' a round trip through f_StringFromHex. The separator goes only between pairs, never first.
      Dim sResult As String = ""
      Dim i As Integer

      ' Replace each character with hex translation
      For i = 1 To sIn.Length
         ' Insert separator if specified
         If (sResult.Length > 0) Then sResult = sResult + sSep
         ' Follow with hex ASCII code
         sResult = sResult + f_Hex(Asc(sIn.Substring(i - 1, 1)), 2)
      Next

      Return sResult

   End Function

   ' ******************************************************************************
   ' f_StringFromHex
   '
   ' Parameters: sIn               String to be processed
   '
   ' Returns:    new string
   '
   ' Implements: IPSubs.tlb::IPSubs.f_StringFromHex
   '
   ' Changes a string from hex digit ascii representation to original mixture.
   ' ******************************************************************************
   Friend Function f_StringFromHex(sIn As String) As String
      Dim i As Integer
      Dim sResult As String = ""

      Try
         ' Reads two digits per character. Any non-hex pair, or an odd length leaving one digit,
         ' replaces the whole result with the error text below instead of a partial string.
         For i = 1 To sIn.Length Step 2
            sResult = sResult + Chr(Convert.ToInt16(sIn.Substring(i - 1, 2), 16)).ToString
         Next i
      Catch ex As Exception
         sResult = "f_StringFromHex conversion error"
      End Try

      f_StringFromHex = sResult

   End Function

   ' ******************************************************************************
   ' f_StringIsHex
   '
   ' Parameters: sIn Test string
   '
   ' Returns:    Boolean result of test
   '
   ' Implements: IPSubs.tlb::IPSubs.f_StringIsHex
   '
   ' Result is true iff the string s consists entirely of hex digits
   ' ******************************************************************************
   Friend Function f_StringIsHex(sIn As String) As Boolean
      Dim c As Char

      ' An empty string is not hex.
      If sIn.Length = 0 Then Return False

      f_StringIsHex = True
      For Each c In sIn
         If Not (f_CharIsHex(c)) Then
            f_StringIsHex = False
            Exit For
         End If
      Next c

   End Function

   ' ******************************************************************************
   ' f_CharIsHex
   '
   ' Parameters: c Test character
   '
   ' Returns:    Boolean result of test
   '
   ' Implements: IPSubs.tlb::IPSubs.f_IsCharHex
   '
   ' Result is true iff the character c contains a hex digit
   ' ******************************************************************************
   Friend Function f_CharIsHex(cIn As Char) As Boolean
      ' Lowercasing first lets A-F and a-f both pass.
      Dim iC As Integer = Asc(Char.ToLower(cIn))
      Return (iC >= Asc("0") And iC <= Asc("9")) Or (iC >= Asc("a") And iC <= Asc("f"))
   End Function

   ' ******************************************************************************
   ' f_Hash
   '
   ' Parameters: sSource Source string
   '
   ' Returns:    Hash code, an uppercase hex string
   '
   ' Implements: IPSubs2.tlb::IPSubs2.f_hash
   '
   ' Intended to be a simple irreversible algorithm to generate a fixed-length
   ' pseudo-random signature of gibberish for a string of arbitrary origin, length and
   ' scrambing.
   ' ******************************************************************************
   Friend Function f_Hash(sSource As String) As String
      Dim i As Integer
      Dim k As Integer
      Dim kScramble As Long = 319

      kScramble = kScramble + sSource.Length * 29

      ' Process each character of the input string
      Try
         ' An empty string skips the loop and hashes to a value fixed by the starting 319 alone.
         For i = 1 To sSource.Length

            ' Use current character to scramble sequence element
            k = Asc(sSource.Substring(i - 1, 1))
            kScramble = kScramble + i * k
            ' Position i weights a character upward and (length - i) * 7 weights it downward, so
            ' the same character adds differently at different positions.
            kScramble = kScramble + (sSource.Length - i) * 7 * k
         Next i
      Catch ex As Exception
      End Try

      ' Prepare result from hex code of scrambling sequence
      Dim sHex As String = Hex(kScramble).ToUpper
      ' Example for "A" (code 65): 319 + 29 = 348, plus 1 * 65 and 0 * 7 * 65, gives 413, hex
      ' "19D". CInt rounds halves to even, so 3 digits split at 2, 5 at 2 and 7 at 4.
      i = Int(CInt(sHex.Length / 2))

      ' The result is the first half passed through f_PlugBoard, then the hex of three times the
      ' digit count, then the second half reversed. For "A" this is f_PlugBoard("19") & "9" & "D".
      Return f_PlugBoard(sHex.Substring(0, i)) + Hex(sHex.Length * 3) + StrReverse(sHex.Substring(i, sHex.Length - i))

   End Function

   ' ******************************************************************************
   ' f_Scramble
   '
   ' Parameters: sIn               String to be processed
   '             sPass             Scramble sequence
   '
   ' Returns:    New string
   '
   ' Implements: IPSubs.tlb::IPSubs.f_scramble
   '
   ' Scrambles each character of the first parameter with bytes cycling through sPass,
   ' including padding if necessary in case of overflow.  Since both bytes and character
   ' codes are binary, the unscramble operation is achieved trivially by repeating.
   ' ******************************************************************************
   Friend Function f_Scramble(sIn As String, sPass As String) As String
      Dim i As Integer
      Dim iPassPtr As Integer
      Dim sResult As String = sIn

      ' If either argument null, return supplied value
      If sIn.Length > 0 And sPass.Length > 0 Then

         sResult = ""

         ' Initialise pointer into sPass
         iPassPtr = 0

         ' XORs with the key character at the same position modulo the key length. Applying it
         ' again with the same sPass restores sIn. An empty sIn or sPass returns sIn unchanged.
         For i = 0 To sIn.Length - 1
            ' Scramble next character
            sResult = sResult & Chr(Asc(sIn.Substring(i, 1)) Xor Asc(sPass.Substring(iPassPtr, 1)))
            ' Advance pointer
            iPassPtr += 1
            ' Wrap pointer if necessary
            If iPassPtr > sPass.Length - 1 Then iPassPtr = 0
         Next
      End If

      f_Scramble = sResult

   End Function

   ' ******************************************************************************
   ' f_PlugBoard
   '
   ' Parameters: sInput  Hex-encoded binary string from which bytes are to be extracted (e.g. "05 FF 4B")
   '
   ' Returns:    Character string (possibly null)
   '
   ' Implements: none
   '
   ' Converts hex value to ascii character.  Used in context without validation of input
   ' argument.
   ' ******************************************************************************
   Friend Function f_PlugBoard(sInput As String) As String
      Dim i As Integer
      Dim sResult As String = ""
      Dim s As String

      sInput = sInput.ToUpper

      ' Carry out translation of hex digits
      For i = 0 To sInput.Length - 1
         s = sInput.Substring(i, 1)
         Try
            ' A non-hex character makes Convert throw and is copied through unchanged.
            sResult = sResult + PlugBoard.Substring(Convert.ToInt32(s, 16), 1)
         Catch ex As Exception
            ' Exception usually results from non-hex digit value (eg punctuation); ignore these
            sResult = sResult + s
         End Try
      Next

      ' Reverse result to invoke varying permutation
      Return StrReverse(sResult)

   End Function

#End Region ' Cipher

#Region "ToolTips"
   ' ******************************************************************************
   ' p_SetToolTip: Sets ToolTip if enabled
   '
   ' Parameters: oTip          Control's ToolTip object
   '             oControl      Target control
   '             sText         Tip text (may be resreferenced)
   '   
   ' Returns:    Nothing
   '   
   ' ******************************************************************************
   Friend Sub p_SetToolTip(oTip As ToolTip, oControl As System.Windows.Forms.Control, sText As String)
      ' When tips are off nothing is changed, so tips already set on the control remain.
      If OOptions.ShowToolTips Then
         With oTip
            .SetToolTip(oControl, f_ToolTipText(sText))
            ' ToolTipTitle belongs to the ToolTip component, not to one control, so every control
            ' sharing oTip shows the title from the most recent call.
            .ToolTipTitle = f_ToolTipText(sText, True)
            ' 20000 ms keeps the tip up for 20 seconds.
            .AutoPopDelay = 20000
            .ToolTipIcon = ToolTipIcon.Info
         End With
      End If
   End Sub

   ' ******************************************************************************
   ' f_ToolTipText:
   '
   ' Parameters: sTip       Supplied ToolTip text
   '             bGetTitle  If true, returns text after first linefeed as Tip title,
   '                        else text before first linefeed
   '
   ' Returns:    String     Title or text
   '
   ' ******************************************************************************
   Friend Function f_ToolTipText(sTip As String, Optional bGetTitle As Boolean = False) As String
      ' Text before the first vbLf is the tip and text after it is the title. Without a vbLf the
      ' title is empty.
      Dim k As Integer = sTip.IndexOf(vbLf, StringComparison.Ordinal)
      If bGetTitle Then
         If k >= 0 Then
            sTip = sTip.Substring(k + vbLf.Length)
         Else
            sTip = ""
         End If
      Else
         If k >= 0 Then sTip = sTip.Substring(0, k)
      End If
      ' Both parts are token-expanded, then wrapped at 60 columns.
      Return f_Wrap(f_Format(sTip), 60)
   End Function
#End Region

End Module
