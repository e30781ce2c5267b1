' Acts as the COM add-in entry point that the host application loads through IDTExtensibility2.
' OnConnection keeps the host reference, creates the options object, shows the splash and checks
' the licence. The three ribbon objects are built and flg_connected is set only when that check
' passes. OnDisconnection reads the flag to decide whether there are ribbons to dispose.
' OnStartupComplete runs the install-date check after the host has finished starting.
Option Strict Off
Option Explicit On

Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Mindjet.MindManager
Imports Mindjet.MindManager.Interop
Imports Mindjet.MindManager.Interop.Office
Imports System.Windows.Forms

''' <summary>
''' The GUID and ProgId form the COM identity the host uses to create this class, and the ProgId
''' matches AddinProgIdAttr.
''' </summary>
<GuidAttribute("2EA965B8-90F7-40B1-A7A0-CF1132384538"), ProgIdAttribute("ISO_MAPS.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    Public Const AddinProgIdBase As String = "ISO_MAPS"
    Public Const AddinProgIdAttr As String = "ISO_MAPS.Connect"
    Public Const AddInProgIdSuffix As String = ".1"

    ''' <summary>
    ''' Shared, so the host reference can be reached without a Connect instance; it is set in
    ''' OnConnection and set to Nothing on disconnection.
    ''' </summary>
    Public Shared applicationObject As Mindjet.MindManager.Interop.Application
    ''' <summary>
    ''' Opened, and created if absent, under HKCU when the instance is constructed, and closed in
    ''' OnDisconnection.
    ''' </summary>
    Dim Regkey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CALRIDOR")
    Private isoMap_Ribbon_Desktop As ISO_Ribbon_Data.iso_ribbon_desktop_file
    Private isoMap_Ribbon_Documents As ISO_Ribbon_Data.iso_ribbon_documents
    Private isoMap_Ribbon_Help As ISO_Ribbon_Data.iso_ribbon_help
    ''' <summary>
    ''' Stays False unless the licence check passed and all three ribbon constructors returned.
    ''' </summary>
    Private flg_connected As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub


    Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        MFirstInstallOrUpdate.CheckInstallDate()
    End Sub

    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        Regkey.Close()
        ' When the licence check exited early the ribbon fields are still Nothing, so calling
        ' Dispose on them would throw.
        If flg_connected Then
            applicationObject = Nothing

            isoMap_Ribbon_Desktop.Dispose()
            isoMap_Ribbon_Documents.Dispose()
            isoMap_Ribbon_Help.Dispose()
            GC.Collect()

        Else
            applicationObject = Nothing
            GC.Collect()

        End If

    End Sub

    Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection

        applicationObject = CType(application, Mindjet.MindManager.Interop.Application)

        OOptions = New ClsOptions
        p_ModalSplash(False, False)
        ' Leaving here keeps flg_connected False and the ribbons unset, while the host reference
        ' is still held.
        If Not OOptions.License.HasUsableLicense(17) Then Exit Sub ''Add-in not licensed

        isoMap_Ribbon_Help = New ISO_Ribbon_Data.iso_ribbon_help(applicationObject)
        isoMap_Ribbon_Desktop = New ISO_Ribbon_Data.iso_ribbon_desktop_file(applicationObject)
        isoMap_Ribbon_Documents = New ISO_Ribbon_Data.iso_ribbon_documents(applicationObject)

        ' Set last, so the flag becomes True only after all three ribbon objects exist.
        flg_connected = True

    End Sub


End Class
