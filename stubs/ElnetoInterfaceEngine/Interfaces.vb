' Stand-in for the maker's engine: the interfaces an add-in and its options page implement, and
' the engine calls they make back.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Interface IModuleAPI
    ReadOnly Property Key() As String
    ReadOnly Property RegistryName() As String
    ReadOnly Property FriendlyName() As String
    ReadOnly Property User() As String
    ReadOnly Property Version() As String
    Function YSStartup(ByRef Engine As Object) As Integer
    Function YSShutdown() As Integer
    Function YSSendMessage(ByRef theMessage As String) As String
    Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer
    Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer
    Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer
    Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer
    Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer
    Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer
    Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer
    Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
    Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
    Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
    Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
    Function YSItemEvent(ByRef eventSelector As EventSelectors.EventSelectorType, ByRef Item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
End Interface

Public Interface IModulePropAPI
    Sub SetHost(ByRef theHost As Object)
    ReadOnly Property Dirty() As Boolean
    WriteOnly Property Enabled() As Boolean
    Sub ResetHotHelp()
    Sub Apply()
    Sub LoadValues()
    Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String
End Interface

Public Interface IEngineAPI
    ReadOnly Property olApp() As Outlook.Application
    Function YSSubscribeToItemEvent(ByVal addIn As Object, ByVal eventSelector As EventSelectors.EventSelectorType, ByVal folderEntryId As String, ByVal folderStoreId As String) As Integer
    Function YSAddButtonInspector(ByVal addIn As Object, ByVal buttonId As Integer, ByVal position As Integer, ByVal toolbarName As String, ByVal beginGroup As Boolean, ByVal inspector As Outlook.Inspector, ByVal tag As String, ByVal caption As String) As Integer
    Function YSAddMenuInspector(ByVal addIn As Object, ByVal menuId As Integer, ByVal position As Integer, ByVal toolbarName As String, ByVal menuName As String, ByVal inspector As Outlook.Inspector, ByVal beforeCaption As String, ByVal tag As String, ByVal caption As String) As Integer
    Function YSGetFolder(ByVal entryId As String, ByVal storeId As String) As Outlook.MAPIFolder
    Sub WriteToLog(ByVal addIn As Object, ByVal functionName As String, ByVal msg As String)
End Interface

Public Class EventSelectors
    Public Enum EventSelectorType
        ePollingCreation = 1
        ePollingChange = 2
        ePollingDeletion = 3
    End Enum
End Class

''' <summary>The engine's message manager; the options page only imports it.</summary>
Public Class CMsgMgr
End Class
