' Stand-in for the maker's engine: the part an add-in calls back (IEngineAPI). It polls the
' folders an add-in subscribes to, keeps the compose-window buttons an add-in adds, and logs.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class Engine
    Implements IEngineAPI

    Private ReadOnly m_app As Outlook.Application

    Private Class Subscription
        Public Module_ As IModuleAPI
        Public EntryId As String
        Public StoreId As String
        Public Seen As HashSet(Of String)
    End Class

    Public Class InspectorButton
        Public Module_ As IModuleAPI
        Public ButtonId As Integer
        Public Caption As String
    End Class

    Private ReadOnly m_subscriptions As New List(Of Subscription)
    Public ReadOnly Buttons As New Dictionary(Of Outlook.Inspector, List(Of InspectorButton))

    Public Sub New(ByVal app As Outlook.Application)
        m_app = app
    End Sub

    Public ReadOnly Property olApp() As Outlook.Application Implements IEngineAPI.olApp
        Get
            Return m_app
        End Get
    End Property

    Public ReadOnly Property LogFile As String
        Get
            Return ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder() & "Engine.log"
        End Get
    End Property

    Public Function YSSubscribeToItemEvent(ByVal addIn As Object, ByVal eventSelector As EventSelectors.EventSelectorType, ByVal folderEntryId As String, ByVal folderStoreId As String) As Integer Implements IEngineAPI.YSSubscribeToItemEvent
        Dim folder As Outlook.MAPIFolder = m_app.Session.GetFolderFromID(folderEntryId, folderStoreId)
        m_subscriptions.Add(New Subscription With {.Module_ = CType(addIn, IModuleAPI), .EntryId = folderEntryId, .StoreId = folderStoreId,
                                                   .Seen = New HashSet(Of String)(Outlook.Mailbox.ItemFiles(folder.Directory))})
        Return m_subscriptions.Count
    End Function

    ''' <summary>Raises the item event once for each item that is new in a subscribed folder.</summary>
    Public Sub Poll()
        For Each subscription As Subscription In m_subscriptions.ToList()
            Dim folder As Outlook.MAPIFolder = m_app.Session.GetFolderFromID(subscription.EntryId, subscription.StoreId)
            For Each file As String In Outlook.Mailbox.ItemFiles(folder.Directory)
                If Not subscription.Seen.Add(file) OrElse Not IO.File.Exists(file) Then Continue For
                Dim item As Object = Outlook.MailItem.Load(file)
                Dim cancel As Boolean = False
                subscription.Module_.YSItemEvent(EventSelectors.EventSelectorType.ePollingCreation, item, cancel, subscription.EntryId, subscription.StoreId)
            Next
        Next
    End Sub

    Public Function YSAddButtonInspector(ByVal addIn As Object, ByVal buttonId As Integer, ByVal position As Integer, ByVal toolbarName As String, ByVal beginGroup As Boolean, ByVal inspector As Outlook.Inspector, ByVal tag As String, ByVal caption As String) As Integer Implements IEngineAPI.YSAddButtonInspector
        If Not Buttons.ContainsKey(inspector) Then Buttons(inspector) = New List(Of InspectorButton)
        Buttons(inspector).Add(New InspectorButton With {.Module_ = CType(addIn, IModuleAPI), .ButtonId = buttonId, .Caption = caption})
        Return buttonId
    End Function

    ''' <summary>Menus are for mail client versions before 12; the stand-in client has none.</summary>
    Public Function YSAddMenuInspector(ByVal addIn As Object, ByVal menuId As Integer, ByVal position As Integer, ByVal toolbarName As String, ByVal menuName As String, ByVal inspector As Outlook.Inspector, ByVal beforeCaption As String, ByVal tag As String, ByVal caption As String) As Integer Implements IEngineAPI.YSAddMenuInspector
        Return menuId
    End Function

    Public Function YSGetFolder(ByVal entryId As String, ByVal storeId As String) As Outlook.MAPIFolder Implements IEngineAPI.YSGetFolder
        Try
            Return m_app.Session.GetFolderFromID(entryId, storeId)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub WriteToLog(ByVal addIn As Object, ByVal functionName As String, ByVal msg As String) Implements IEngineAPI.WriteToLog
        IO.File.AppendAllText(LogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & CType(addIn, IModuleAPI).RegistryName & vbTab & functionName & vbTab & msg & Environment.NewLine)
    End Sub
End Class
