' Plugs a Sent Items filing feature into Outlook through an engine that passes itself to YSStartup
' and then forwards explorer, inspector, button and item events to the interface methods. Explorer
' open seeds registry settings, records the Sent Items folder ids in Globals and subscribes to new
' items there, while inspector open adds a Send And File button to unsent mail. The button shows a
' folder picker and parks the item in m_olItem until FoldersChosen sets SaveSentMessageFolder, or
' packs the folder ids into BillingInformation, and sends. When the sent copy reaches Sent Items,
' YSItemEvent unpacks those ids to move or copy it, or passes it to ProcessSentItem.
Imports Microsoft.Win32

Imports Microsoft.Office.Interop

Imports Redemption

Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Imports SentOrganizer.SentItemsOrganizerShared


''' <summary>
''' Exposed to COM under the ProgId shown so the engine can create it by name. The IModuleAPI
''' members are private here, so code outside the class reaches them through that interface.
''' </summary>
<System.Runtime.InteropServices.ProgId("CSentOrganizer_NET.CSentOrganizer")> Public Class CSentOrganizer
    Implements ElnetoInterfaceEngine.IModuleAPI       'Your class must implement this interface

    ''' <summary>
    ''' Reported as Key and saved as AddInId at startup.
    ''' </summary>
    Private Const m_addInId As Integer = 39
    Private Const m_toolbarName As String = "Elneto Software"
    ''' <summary>
    ''' Menu caption used by YSInspectorOpen when it adds the inspector menu entry on Outlook
    ''' versions below 12.
    ''' </summary>
    Private Const m_menuName As String = "&Actions"
    ''' <summary>
    ''' Registry section, separate from SentOrganizer, where FoldersChosen sets SendItNow instead of
    ''' sending when Word is the mail editor.
    ''' </summary>
    Private Const m_sectionWord As String = "ElnetoSoftwareWord"
    ''' <summary>
    ''' Nothing until YSStartup and again after YSShutdown. WriteToLog and nearly every method call
    ''' through it without a check, so with a Nothing engine they fail into their own error handler
    ''' or the caller's.
    ''' </summary>
    Public m_engine As ElnetoInterfaceEngine.IEngineAPI           'This object provides access to the Outlook Object Model (i.e. applications collection), and provides API access to YTFE functions
    Public m_email As Object 'no longer needed

    ''' <summary>
    ''' Item waiting for a folder choice. SendAndFileWithSearch sets it before showing the picker,
    ''' and FoldersChosen clears it after acting on a choice. A cancel leaves it set until the next
    ''' SendAndFileWithSearch overwrites it. YSButtonAction reads it to decide whether it still has
    ''' to send.
    ''' </summary>
    Private m_olItem As Object

    ''' <summary>
    ''' The three picker forms are created on first use and kept for reuse, and YSShutdown calls
    ''' Terminate before Close on each one that exists.
    ''' </summary>
    Private m_frmChooseOutlookFolders2 As frmChooseOutlookFolders2
    Private m_frmChooseOutlookFolders3 As frmChooseOutlookFolders3
    ''' <summary>
    ''' Declared WithEvents because the choice from this picker comes back through its FoldersChosen
    ''' event rather than through the ShowIt result.
    ''' </summary>
    Private WithEvents m_frmChooseOutlookFolders4 As frmChooseOutlookFolders4
    ''' <summary>
    ''' Created for the first item that ProcessSentItem decides to process and reused for later
    ''' items, with olApp set once at creation.
    ''' </summary>
    Private m_sentItemHandler As CProcessOneSentItem

    ''' <summary>
    ''' Ten fixed slots that MapTheStore fills in order, taking the first one that is still Nothing;
    ''' YSShutdown sets all ten back to Nothing.
    ''' </summary>
    Private WithEvents myRDOStore1 As Redemption.RDOStore
    Private WithEvents myRDOStore2 As Redemption.RDOStore
    Private WithEvents myRDOStore3 As Redemption.RDOStore
    Private WithEvents myRDOStore4 As Redemption.RDOStore
    Private WithEvents myRDOStore5 As Redemption.RDOStore
    Private WithEvents myRDOStore6 As Redemption.RDOStore
    Private WithEvents myRDOStore7 As Redemption.RDOStore
    Private WithEvents myRDOStore8 As Redemption.RDOStore
    Private WithEvents myRDOStore9 As Redemption.RDOStore
    Private WithEvents myRDOStore10 As Redemption.RDOStore

    ''' <summary>
    ''' Login name taken on each explorer open; GetLoginName supplies the fallback when the
    ''' framework gives no name.
    ''' </summary>
    Private m_userName As String

    ''' <summary>
    ''' ANSI ShellExecute, used by RefreshFolders to launch UpdateIndex.exe from the add-in's
    ''' folder. The nShowCmd of 0 passed there is SW_HIDE, so no window appears.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" _
           Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String,
           ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String,
           ByVal nShowCmd As Integer) As Integer

    Private Sub Class_Terminate()
        m_engine = Nothing
    End Sub

    'YTFE API
    'Information properties
    Private ReadOnly Property Key() As String Implements ElnetoInterfaceEngine.IModuleAPI.Key
        Get
            'Procedure:     Key
            'Description:   Provides a unique key to YTFE (can be any string)
            'Returns:       String
            'Modification history:
            '   9/24/07     created
            Key = CStr(m_addInId)
        End Get
    End Property


    Private ReadOnly Property RegistryName() As String Implements ElnetoInterfaceEngine.IModuleAPI.RegistryName
        Get
            'Procedure:     RegistryName
            'Description:   Provides the "known-to-YTFE" module name (i.e. it's
            '               display name). When YTFE loads this module it checks
            '               the registry for a key of this name.
            'Returns:       String
            'Modification history:
            '   08/08/2000  created
            'Notes:         changed to SentOrganizer for config file naming convention
            '               changed from SentItemsOrganizer because of 20 char limit.
            RegistryName = "SentOrganizer"
        End Get
    End Property


    Private ReadOnly Property FriendlyName() As String Implements ElnetoInterfaceEngine.IModuleAPI.FriendlyName
        Get
            'Procedure:     FriendlyName
            'Description:   Provides a friendly name (i.e. for help/about screen)
            'Returns:       String
            'Modification history:
            '   08/08/2000  created
            FriendlyName = "Sent Items Organizer"
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when no UserName value has been stored under the SentOrganizer
    ''' section.
    ''' </summary>
    Private ReadOnly Property User() As String Implements ElnetoInterfaceEngine.IModuleAPI.User
        Get
            'Procedure:     User
            'Description:   Loads the stored user name
            'Returns:       String - the user name
            'Modification history:
            '   5/2/01      created
            User = GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "UserName", "")
        End Get
    End Property

    Private ReadOnly Property Version() As String Implements ElnetoInterfaceEngine.IModuleAPI.Version
        Get
            '* Procedure:     Version
            '* Description:   Provides the Version Information of the DLL
            '* Returns:       String
            Return My.Application.Info.Version.ToString
        End Get
    End Property

    'Startup and shutdown methods
    Private Function YSStartup(ByRef Engine As Object) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSStartup
        'Procedure:     YSStartup
        'Description:   This sub is called when this dll is instantiated by the
        '               YTFE module. The engine passed in is YTFE.
        'Returns:       None
        'Modification history:
        '   30 Jan 1999 created

        On Error GoTo ProcError

        ' The first engine passed in is kept, and a later call with another engine does not
        ' replace it. AddInId is still written on every call. The function never assigns its
        ' result, so it returns 0 both on success and after the error message.
        If (m_engine Is Nothing) Then m_engine = Engine

        'set up registry so YTFE can find this add-in
        SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "AddInId", CStr(m_addInId))

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.Startup")

        Err.Clear()

    End Function

    ''' <summary>
    ''' On Error Resume Next lets every release step run even if an earlier one fails.
    ''' KeepGoingWanted is set to 0 before the engine check, so it is written even if no explorer
    ''' was ever opened; EnsureSettings sets it back to 1 on explorer open.
    ''' </summary>
    Private Function YSShutdown() As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSShutdown
        '* Procedure:     YSShutdown
        '* Description:   Cleans up object variables

        On Error Resume Next

        SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "KeepGoingWanted", CStr(0))

        If Not m_engine Is Nothing Then

            'Release module level reference to Outlook stuff
            m_sentItemHandler = Nothing
            ' The queue collection is created in YSExplorerOpen, so releasing it here drops
            ' anything still queued.
            Globals.m_queuedItems = Nothing
            If Not (m_frmChooseOutlookFolders2 Is Nothing) Then
                ' Terminate is called before Close on each picker, and the field is then cleared.
                m_frmChooseOutlookFolders2.Terminate()
                m_frmChooseOutlookFolders2.Close()
                m_frmChooseOutlookFolders2 = Nothing
            End If
            If Not (m_frmChooseOutlookFolders3 Is Nothing) Then
                m_frmChooseOutlookFolders3.Terminate()
                m_frmChooseOutlookFolders3.Close()
                m_frmChooseOutlookFolders3 = Nothing
            End If
            m_olItem = Nothing
            If Not (m_frmChooseOutlookFolders4 Is Nothing) Then
                m_frmChooseOutlookFolders4.Terminate()
                m_frmChooseOutlookFolders4.Close()
                m_frmChooseOutlookFolders4 = Nothing
            End If

            ' Logged before m_engine is cleared further down, because WriteToLog calls through the
            ' engine. After the engine is cleared the call would fail, and under Resume Next the
            ' failure would pass without a trace.
            WriteToLog("Shutdown", "SentOrganizer is stopping")

            m_sentItemHandler = Nothing

            myRDOStore1 = Nothing
            myRDOStore2 = Nothing
            myRDOStore3 = Nothing
            myRDOStore4 = Nothing
            myRDOStore5 = Nothing
            myRDOStore6 = Nothing
            myRDOStore7 = Nothing
            myRDOStore8 = Nothing
            myRDOStore9 = Nothing
            myRDOStore10 = Nothing

            m_email = Nothing
            m_engine = Nothing

        End If

        Exit Function

    End Function

    ''' <summary>
    ''' The message text is never read, so the result is "noerror" for every input.
    ''' </summary>
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IModuleAPI.YSSendMessage
        'Procedure:     YSSendMessage
        'Description:   This allows a module's API to serve as a sink for
        '               messages from other modules via YTFE.
        'Returns:       "noerror" on execution
        'Modification history:
        '   03 Feb 1999 created

        On Error GoTo ProcError

        YSSendMessage = "noerror"

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.SendMessage")

    End Function

    Private Function GetLoginName() As String
        Dim myLoginName As String


        myLoginName = My.User.Name

        If myLoginName = "" Then
            myLoginName = Environ("USERNAME")
        End If

        GetLoginName = myLoginName

    End Function

    ''' <summary>
    ''' Does nothing when no engine has been set. The order matters: EnsureSettings runs before the
    ''' subscription so the settings that YSItemEvent reads exist, and the Globals ids are filled
    ''' before subscribing so the first event can be matched against them. The subscription id is
    ''' kept only in a local.
    ''' </summary>
    Private Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen
        Dim olApp As Outlook.Application
        Dim olNameSpace As Outlook.NameSpace
        Dim itemEventId As Integer
        Dim SentItemsFolder As Outlook.MAPIFolder

        On Error GoTo ProcError

        If Not (m_engine Is Nothing) Then


            EnsureSettings()

            'Subscribe to item-level events for the Sent Items folder
            olApp = m_engine.olApp
            olNameSpace = olApp.GetNamespace("MAPI")
            SentItemsFolder = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)

            ' YSItemEvent compares incoming folder ids against these two values, and
            ' ProcessSentItem compares the name, to recognise the default Sent Items folder.
            Globals.m_sentItemsFolderEntryId = SentItemsFolder.EntryID
            Globals.m_sentItemsFolderStoreId = SentItemsFolder.StoreID
            Globals.m_sentItemsFolderName = SentItemsFolder.Name

            ' Asks the engine to poll the Sent Items folder, identified by entry id plus store id,
            ' for newly created items. These arrive in YSItemEvent with the ePollingCreation
            ' selector and the same ids.
            itemEventId = m_engine.YSSubscribeToItemEvent(Me, ElnetoInterfaceEngine.EventSelectors.EventSelectorType.ePollingCreation, SentItemsFolder.EntryID, SentItemsFolder.StoreID)


            SentItemsFolder = Nothing
            olNameSpace = Nothing
            olApp = Nothing

            ' A new queue is created on every explorer open, which replaces any queue from an
            ' earlier open.
            Globals.m_queuedItems = New Collection

            m_userName = GetLoginName()

        End If

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ExplorerOpen")

    End Function

    Private Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose

    End Function

    Private Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate

    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate

    End Function

    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer

        'This event does not seem to fire when the inspector is closed.

    End Function

    Private Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen
        'Procedure:     YSInspectorOpen
        'Description:   Adds the Send And File button to unsent mail and meeting items
        'Modification history:
        '   03 Feb 1999 created

        On Error GoTo ProcError

        'Add buttons to toolbar
        If OutlookTypeName(inspector.CurrentItem) = "MailItem" Or _
            OutlookTypeName(inspector.CurrentItem) = "MeetingItem" Then
            ' Mail already sent and opened for reading gets no button. Only items that
            ' OutlookTypeName reports as MailItem or MeetingItem reach this check.
            If inspector.CurrentItem.Sent = False Then
                m_engine.YSAddButtonInspector(Me, 1, 0, "Sent Items Organizer", False, inspector, "SendNFile", "Send And File")
                ' The menu entry is added only when the first two characters of the version parse
                ' below 12. A Version of "11.0.x" gives 11 and gets both button and menu, while
                ' "12.0.x" gives 12 and gets the button alone.
                If CInt(Left(m_engine.olApp.Version, 2)) < 12 Then
                    m_engine.YSAddMenuInspector(Me, 1, 0, "Sent Items Organizer", m_menuName, inspector, "", "SentOrganizer", "Send And File")
                End If
            End If
        End If


        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.YSInspectorOpen")

    End Function

    Private Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose

    End Function

    Private Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate

    End Function

    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate

    End Function

    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSButtonAction
        'Procedure:     YSButtonAction
        'Description:   This function provides the implementation for our button code
        'Modification history:
        '   03 Feb 1999 created
        '* Notes: CancelDefault can be used to cancel the normal button action
        '   if you have custom code to run (set true). If set true then it is
        '   up to the button code to carry on with the default behaviour (if
        '   that is what is wanted).
        Dim myItem As Object
        Dim myInspector As Outlook.Inspector

        On Error GoTo ProcError

        ' The item is taken from the active inspector, and buttonId is not consulted, so every
        ' button this module adds runs the same send-and-file flow.
        myInspector = m_engine.olApp.ActiveInspector()
        myItem = myInspector.CurrentItem

        ' Shows the picker and leaves the item in m_olItem for the FoldersChosen handler, which
        ' clears it once a folder is chosen. A cancelled choice leaves it set and the item unsent,
        ' and an item the handler has sent already is not sent again.
        SendAndFileWithSearch(myItem)

        ' If FoldersChosen ran with Word as the editor, it recorded SendItNow and cleared m_olItem
        ' without sending, so in that case the item is sent here.
        If m_olItem Is Nothing And Not myItem.Sent Then myItem.Send()
        myItem = Nothing
        myInspector = Nothing
        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.YSButtonAction")

    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSMenuAction
        'Procedure:     YSMenuAction
        'Description:   This function provides the implementation for our menu code
        'Modification history:
        '   03 Feb 1999 created
        '* Notes: CancelDefault can used to cancel the normal button action
        '   if you have custom code to run (set true). If set true then it is
        '   up to the button code to carry on with the default behaviour (if
        '   that is what is wanted).
    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSHotkeyAction

    End Function

    ''' <summary>
    ''' Reads the NTLoginName user property of the item and returns its value. It returns an empty
    ''' string when the property is missing or the lookup fails. tmp records how far the method got
    ''' (2, 4, 6, 8) so the error message can name the step.
    ''' </summary>
    Private Function GetSenderNTUserName(ByRef olItem As Object) As String
        Dim myItemProperty As Object
        Dim myItemProperties As Object
        Dim tmp As Integer

        On Error GoTo ProcError

        tmp = 2
        GetSenderNTUserName = ""

        myItemProperties = olItem.ItemProperties
        tmp = 4

        ' A lookup that raises goes to the handler, and one that yields Nothing is logged as a
        ' warning; either way the result stays empty.
        myItemProperty = myItemProperties.Item("NTLoginName")

        tmp = 6

        If myItemProperty Is Nothing Then
            WriteToLog("GetSenderNTUserName", "Warning: Could not find property 'NTLoginName'")
        Else
            WriteToLog("GetSenderNTUserName", "myItemProperty.Value = " & myItemProperty.Value)
            tmp = 8
            GetSenderNTUserName = myItemProperty.Value
        End If

        myItemProperty = Nothing
        myItemProperties = Nothing

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred at line " & tmp & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.GetSenderNTUserName")
        Err.Clear()


    End Function

    ''' <summary>
    ''' Handles only ePollingCreation events whose folder entry and store ids match the recorded
    ''' Sent Items folder, and returns without action for anything else. Cancel is cleared first and
    ''' never set again, so this module never asks the engine to cancel.
    ''' </summary>
    Private Function YSItemEvent(ByRef eventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType, ByRef Item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSItemEvent
        Dim myBillingInfoCode As String
        Dim colonLocation2 As Integer
        Dim colonLocation1 As Integer
        Dim codeDescription As String            'description of billing code, preceding code
        Dim codeAbbreviation As String           'billing code, comes after code info

        On Error GoTo ProcError

        Cancel = False

        If eventSelector = ElnetoInterfaceEngine.EventSelectors.EventSelectorType.ePollingCreation AndAlso _
           (folderEntryId = Globals.m_sentItemsFolderEntryId And _
           folderStoreId = Globals.m_sentItemsFolderStoreId) Then

            Dim IFollowedInstructionsWanted As Boolean
            Dim processIt As Boolean

            ' Marks whether the copy path handled the item. While it stays False, the item falls
            ' back to the ProcessSentItem path below.
            IFollowedInstructionsWanted = False
            If OutlookTypeName(Item) = "MailItem" Then
                Dim myMove As Integer
                ' MoveWanted defaults to 1 when unset. Only the value 0 selects the copy path,
                ' which expects the folder ids that FoldersChosen packed into BillingInformation.
                myMove = CInt(GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveWanted", 1))
                If myMove = 0 Then                                                                      'Copy wanted for another folder
                    WriteToLog("YSItemEvent", "Copy wanted for another folder")
                    ' The packed form is original:entryId:storeId, as written by FoldersChosen.
                    ' The split uses the first two colons, so the original text must not itself
                    ' contain a colon for the ids to land in the right variables. Despite their
                    ' names, myBillingInfoCode receives the entry id and codeDescription receives
                    ' the store id.
                    If Item.BillingInformation <> "" Then
                        colonLocation2 = InStr(1, Item.BillingInformation, ":", vbTextCompare)
                        ' With no colon InStr returns 0 and the block is skipped, so the item goes
                        ' on to the ProcessSentItem path. With a single colon the second InStr
                        ' gives 0, the Mid length turns negative, and control goes to the error
                        ' handler.
                        If colonLocation2 Then
                            colonLocation1 = colonLocation2 + 1
                            colonLocation2 = InStr(colonLocation1, Item.BillingInformation, ":", vbTextCompare)
                            ' Example with "ABC:E1:S1": the first colon is at 4, so colonLocation1
                            ' is 5 and the next colon is at 7. The entry id is Mid(s, 5, 2) =
                            ' "E1", the store id is Mid(s, 8, 9 - 7) = "S1", and the original text
                            ' is Mid(s, 1, 5 - 2) = "ABC".
                            myBillingInfoCode = Mid(Item.BillingInformation, colonLocation1, colonLocation2 - colonLocation1)
                            codeDescription = Mid(Item.BillingInformation, colonLocation2 + 1, Len(Item.BillingInformation) - colonLocation2)
                            codeAbbreviation = Mid(Item.BillingInformation, 1, colonLocation1 - 2)
                            ' Puts the original billing text back on the item before it is handed
                            ' to MoveIt, so the packed ids are removed from the item first.
                            Item.BillingInformation = codeAbbreviation
                            Dim myProcessOneSentItem As CProcessOneSentItem

                            myProcessOneSentItem = New CProcessOneSentItem
                            myProcessOneSentItem.olApp = m_engine.olApp
                            If Not myProcessOneSentItem.MoveIt(Item, myBillingInfoCode, codeDescription, "YSItemEvent") Then
                                WriteToLog("YSItemEvent", "Error occurred.  Could not move/copy item to desired folder.")

                            End If
                            myProcessOneSentItem = Nothing

                            ' Set whether or not MoveIt succeeded. A failed move is therefore only
                            ' logged, and the item is not also passed to ProcessSentItem.
                            IFollowedInstructionsWanted = True

                        End If
                    End If
                End If          'copy wanted for another folder
            End If


            If IFollowedInstructionsWanted = False Then
                Dim myOverride As Integer
                myOverride = CInt(GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", 1))
                ' OverrideSendButton defaults to 1, and any nonzero value sends the item through
                ' ProcessSentItem, which applies its own skip rules. The returned flag is not used
                ' further.
                If myOverride Then
                    WriteToLog("YSItemEvent", "Processing sent item immediately")
                    processIt = ProcessSentItem(Item)
                End If
            End If

        End If

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "SentOrganizer.YSItemEvent")


    End Function

    ''' <summary>
    ''' Modal send-and-file. With OverrideSendButton nonzero it shows frmChooseOutlookFolders2,
    ''' takes the first chosen folder, sets it as SaveSentMessageFolder and sends. With 0 it skips
    ''' the picker and hands the item to ProcessSentItem. The result is set only on that second
    ''' path, so it is False after the picker path. myReason marks progress for the error message.
    ''' </summary>
    Private Function SendAndFileOrig(ByRef olItem As Object) As Boolean
        Dim myReason As Integer
        Dim overrideSendButton As Integer

        Dim rslt As Boolean
        Dim folderList As Collection

        'Outlook objects if using Outlook code
        Dim olApp As Outlook.Application
        Dim myFolder As CFolder
        Dim defaultOutlookFolder As Outlook.MAPIFolder

        On Error GoTo ProcError

        overrideSendButton = CInt(GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", 1))
        WriteToLog("SendAndFileOrig", "OverrideSendButton: " & overrideSendButton)

        If overrideSendButton Then

            myReason = 3            'traversing folder... set here so that always defined

            folderList = New Collection

            olApp = m_engine.olApp

            ' The form is created once and reused. Its inputs are set again before every show, and
            ' HideIt at the end hides it rather than closing it.
            If m_frmChooseOutlookFolders2 Is Nothing Then
                m_frmChooseOutlookFolders2 = New frmChooseOutlookFolders2

            End If
            m_frmChooseOutlookFolders2.Application = olApp
            m_frmChooseOutlookFolders2.SingleFolderOnly = True
            ' An empty collection is handed in and read back after ShowIt, so the form can fill or
            ' replace it with CFolder entries.
            m_frmChooseOutlookFolders2.folderList = folderList
            m_frmChooseOutlookFolders2.emailTo = olItem.To
            m_frmChooseOutlookFolders2.emailSubject = olItem.Subject

            myReason = 10

            rslt = m_frmChooseOutlookFolders2.ShowIt

            myReason = 12

            ' A False from ShowIt, or a True with no folders, leaves the item unsent.
            If rslt Then
                folderList = Nothing
                folderList = m_frmChooseOutlookFolders2.folderList
                myReason = 14
                If folderList.Count > 0 Then
                    myFolder = folderList.Item(1)
                    WriteToLog("SendAndFileOrig", "IOFoldersCollection.Count: " & folderList.Count & "; " & "Folder: " & myFolder.Name)
                    myReason = 15
                    ' The picker supplies only ids, and the engine resolves them to a MAPIFolder.
                    defaultOutlookFolder = m_engine.YSGetFolder(myFolder.EntryId, myFolder.StoreId)
                    WriteToLog("SendAndFileOrig", "Outlook Folder: " & defaultOutlookFolder.Name)
                    myReason = 16
                    ' Must be set before Send, because Outlook reads SaveSentMessageFolder at send
                    ' time to decide where the sent copy is stored.
                    olItem.SaveSentMessageFolder = defaultOutlookFolder
                    myReason = 18
                    olItem.Send()
                    myReason = 20

                    defaultOutlookFolder = Nothing
                    myFolder = Nothing
                Else
                    WriteToLog("SendAndFileOrig", "IOFoldersCollection.Count: " & folderList.Count)
                End If
            Else
                WriteToLog("SendAndFileOrig", "Complete: " & rslt)
            End If

            myReason = 30
            m_frmChooseOutlookFolders2.HideIt()
        Else
            SendAndFileOrig = ProcessSentItem(olItem)
        End If


        Exit Function


ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.SendAndFileOrig")

    End Function

    ''' <summary>
    ''' Same flow as SendAndFileOrig, with frmChooseOutlookFolders3 as the picker. The two differ
    ''' only in the form they show and the names in their log and error messages.
    ''' </summary>
    Private Function SendAndFile(ByRef olItem As Object) As Boolean
        Dim myReason As Integer
        Dim overrideSendButton As Integer

        Dim rslt As Boolean
        Dim folderList As Collection

        'Outlook objects if using Outlook code
        Dim olApp As Outlook.Application
        Dim myFolder As CFolder
        Dim defaultOutlookFolder As Outlook.MAPIFolder

        On Error GoTo ProcError

        overrideSendButton = CInt(GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", 1))
        WriteToLog("SendAndFile", "OverrideSendButton: " & overrideSendButton)

        If overrideSendButton Then

            myReason = 3            'traversing folder... set here so that always defined

            folderList = New Collection

            olApp = m_engine.olApp

            If m_frmChooseOutlookFolders3 Is Nothing Then
                m_frmChooseOutlookFolders3 = New frmChooseOutlookFolders3

            End If
            m_frmChooseOutlookFolders3.Application = olApp
            m_frmChooseOutlookFolders3.SingleFolderOnly = True
            m_frmChooseOutlookFolders3.folderList = folderList
            m_frmChooseOutlookFolders3.emailTo = olItem.To
            m_frmChooseOutlookFolders3.emailSubject = olItem.Subject

            myReason = 10

            rslt = m_frmChooseOutlookFolders3.ShowIt

            myReason = 12

            If rslt Then
                folderList = Nothing
                folderList = m_frmChooseOutlookFolders3.folderList
                myReason = 14
                ' Only the first folder is used, matching the single choice that SingleFolderOnly
                ' asks of the form.
                If folderList.Count > 0 Then
                    myFolder = folderList.Item(1)
                    WriteToLog("SendAndFile", "IOFoldersCollection.Count: " & folderList.Count & "; " & "Folder: " & myFolder.Name)
                    myReason = 15
                    defaultOutlookFolder = m_engine.YSGetFolder(myFolder.EntryId, myFolder.StoreId)
                    WriteToLog("SendAndFile", "Outlook Folder: " & defaultOutlookFolder.Name)
                    myReason = 16
                    olItem.SaveSentMessageFolder = defaultOutlookFolder
                    myReason = 18
                    olItem.Send()
                    myReason = 20

                    defaultOutlookFolder = Nothing
                    myFolder = Nothing
                Else
                    WriteToLog("SendAndFile", "IOFoldersCollection.Count: " & folderList.Count)
                End If
            Else
                WriteToLog("SendAndFile", "Complete: " & rslt)
            End If

            myReason = 30
            m_frmChooseOutlookFolders3.HideIt()
        Else
            SendAndFile = ProcessSentItem(olItem)
        End If


        Exit Function


ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.SendAndFile")

    End Function

    ''' <summary>
    ''' Shows the searching picker and returns without sending or deciding anything. The choice
    ''' arrives later through FoldersChosen, which acts on the item stored in m_olItem. Unlike the
    ''' two functions above it ignores OverrideSendButton, and its result is never set, so it
    ''' returns False.
    ''' </summary>
    Private Function SendAndFileWithSearch(ByRef olItem As Object) As Boolean
        Dim myReason As Integer

        Dim rslt As Boolean
        Dim folderList As Collection

        'Outlook objects if using Outlook code
        Dim olApp As Outlook.Application

        On Error GoTo ProcError


        myReason = 3            'traversing folder... set here so that always defined
        folderList = New Collection
        olApp = m_engine.olApp
        If m_frmChooseOutlookFolders4 Is Nothing Then
            m_frmChooseOutlookFolders4 = New frmChooseOutlookFolders4
        End If
        m_frmChooseOutlookFolders4.Application = olApp
        m_frmChooseOutlookFolders4.SingleFolderOnly = True
        m_frmChooseOutlookFolders4.folderList = folderList
        m_frmChooseOutlookFolders4.emailTo = olItem.To
        m_frmChooseOutlookFolders4.emailSubject = olItem.Subject
        m_olItem = Nothing
        ' Must be stored before ShowIt, because FoldersChosen can fire while the form is showing
        ' and reads the item from this field.
        m_olItem = olItem
        myReason = 10
        rslt = m_frmChooseOutlookFolders4.ShowIt
        ' The local collection is released, since the selection comes back through the event
        ' argument rather than through folderList.
        folderList = Nothing
        myReason = 12

        WriteToLog("SendAndFileWithSearch", "Complete: " & rslt)


        Exit Function


ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.SendAndFileWithSearch")

    End Function

    ''' <summary>
    ''' Acts on the picker's choice for the item in m_olItem. An empty collection means cancel:
    ''' nothing is sent and m_olItem stays set. Otherwise the first folder is applied in one of two
    ''' ways chosen by MoveWanted, the item is sent or flagged for sending, and m_olItem is cleared.
    ''' myReason marks progress for the error message.
    ''' </summary>
    Private Sub m_frmChooseOutlookFolders4_FoldersChosen(ByRef foldersSelected As Collection) Handles m_frmChooseOutlookFolders4.FoldersChosen
        Dim myReason As Integer
        Dim IOFoldersCollection As Collection
        Dim myFolder As CFolder
        Dim folderEntryId As String
        Dim myMAPIFolder As Outlook.MAPIFolder
        Dim tmpMoveHardcoded As Integer
        Dim usingWord As Boolean

        On Error GoTo ProcError

        IOFoldersCollection = foldersSelected

        myReason = 14

        If IOFoldersCollection.Count > 0 Then

            myFolder = IOFoldersCollection.Item(1)
            WriteToLog("FoldersChosen", "IOFoldersCollection.Count: " & IOFoldersCollection.Count & "; " & "Folder: " & myFolder.Name)
            myReason = 15
            WriteToLog("FoldersChosen", "Outlook Folder: " & myFolder.Name)
            myReason = 16
            If Not (m_olItem Is Nothing) Then

                myReason = 17
                tmpMoveHardcoded = CInt(GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveWanted", 1))
                ' With MoveWanted 0 the folder is not given to Outlook. Instead its ids are
                ' appended to the billing text, for YSItemEvent to unpack once the sent copy
                ' appears in Sent Items. Example: billing "ABC", entry "E1" and store "S1" give
                ' "ABC:E1:S1".
                If tmpMoveHardcoded = 0 Then
                    myReason = 18
                    folderEntryId = m_olItem.BillingInformation & ":" & myFolder.EntryId & ":" & myFolder.StoreId
                    m_olItem.BillingInformation = folderEntryId
                Else
                    myReason = 19
                    ' With any other value Outlook files the sent copy itself. If the ids no
                    ' longer resolve, SaveSentMessageFolder is left as it was and the item is
                    ' still sent.
                    myMAPIFolder = m_engine.YSGetFolder(myFolder.EntryId, myFolder.StoreId)
                    If Not myMAPIFolder Is Nothing Then
                        m_olItem.SaveSentMessageFolder = myMAPIFolder
                    End If

                    myMAPIFolder = Nothing
                End If
                WriteToLog("FoldersChosen", "Sending email...")
                myReason = 20
                ' The editor check reads the registry on every choice and is keyed by the running
                ' Outlook version.
                usingWord = Me.UsingWordAsEditor(m_engine.olApp.Version)
                WriteToLog("FoldersChosen", "Using Word: " & usingWord)
                ' With Word as the editor Send is not called here. SendItNow is set to 1 under the
                ' ElnetoSoftwareWord section, and the send is left to whatever reads that
                ' setting.
                If usingWord Then
                    SaveSetting(YSUtil_GetAppTitle, m_sectionWord, "SendItNow", CStr(1))
                Else
                    myReason = 21
                    m_olItem.Send()

                End If
            End If

            myReason = 22
            myFolder = Nothing
            ' Cleared whether or not an item was pending, which tells YSButtonAction that the
            ' choice has been handled.
            m_olItem = Nothing

        Else
            WriteToLog("FoldersChosen", "IOFoldersCollection.Count: " & IOFoldersCollection.Count & " (0 = cancel selected)")
        End If

        IOFoldersCollection = Nothing

        Exit Sub

ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.FoldersChosen")

    End Sub

    ''' <summary>
    ''' Decides whether a sent item goes to the shared CProcessOneSentItem handler. Meeting items
    ''' are skipped (reason 1). Mail with a named SaveSentMessageFolder is skipped (reason 2) unless
    ''' that folder's name equals the Sent Items name. RunNow "On" skips anything (reason 3) and
    ''' overrides the rest. Items of other types keep processWanted True. Returns True whenever no
    ''' error occurs, processed or not.
    ''' </summary>
    Private Function ProcessSentItem(ByRef olItem As Object) As Boolean

        Dim processWanted As Boolean
        Dim myReason As Integer
        Dim skipReason As Integer
        Dim processOneSentItem As Boolean

        Dim runNow As String

        On Error GoTo ProcError

        myReason = 20

        processWanted = True

        WriteToLog("ProcessSentItem", "Typename: " & OutlookTypeName(olItem))

        WriteToLog("ProcessSentItem", "Subject: " & olItem.Subject)

        myReason = 22
        If OutlookTypeName(olItem) = "MeetingItem" Then
            processWanted = False
            skipReason = 1
        End If

        If OutlookTypeName(olItem) = "MailItem" Then
            'Check for saveSentMessage or ttf/ftf
            myReason = 24

            If olItem.SaveSentMessageFolder IsNot Nothing Then           'skip if no folder
                If olItem.SaveSentMessageFolder.Name <> "" Then
                    processWanted = False
                    skipReason = 2
                End If
                myReason = 26
                ' Compared by name only, so mail filed to a folder whose name matches the Sent
                ' Items name counts as unfiled and is processed. Example: a save folder named
                ' "Projects" is skipped with reason 2, while one named like the default Sent Items
                ' folder is processed.
                If olItem.SaveSentMessageFolder.name = Globals.m_sentItemsFolderName Then
                    processWanted = True
                End If
            End If

        End If

        myReason = 28
        ' EnsureSettings writes RunNow as Off on every explorer open, so this skip applies only
        ' after something sets it On later.
        runNow = GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "RunNow", "Off")
        If runNow = "On" Then
            processWanted = False
            skipReason = 3
        End If

        myReason = 30

        WriteToLog("ProcessSentItem", "ProcessingWanted: " & processWanted)
        If Not processWanted Then WriteToLog("ProcessSentItem", "Reasoning: " & skipReason)

        If (OutlookTypeName(olItem) = "MailItem" Or _
            OutlookTypeName(olItem) = "MeetingItem") AndAlso _
            olItem.SaveSentMessageFolder IsNot Nothing Then            'we only want Mail and Meeting reminder items

            WriteToLog("ProcessSentItem", "SaveSentMessageFolder: " & olItem.SaveSentMessageFolder.Name)

        End If


        WriteToLog("ProcessSentItem", "SaveSentMessageFolderName: " & Globals.m_sentItemsFolderName)

        If processWanted Then
            myReason = 32

            If m_sentItemHandler Is Nothing Then
                m_sentItemHandler = New CProcessOneSentItem
                m_sentItemHandler.olApp = m_engine.olApp
            End If

            WriteToLog("ProcessSentItem", "Processing one item")

            processOneSentItem = m_sentItemHandler.processOneSentItem(olItem)
        End If

        WriteToLog("ProcessSentItem", "Leaving")
        ProcessSentItem = True
        Exit Function


ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessSentItem")

    End Function

    ''' <summary>
    ''' Runs on each explorer open. RunNow and KeepGoingWanted are reset every time. The rest is
    ''' first-run setup, detected when Order1 is absent and GetSetting therefore returns the -1
    ''' default.
    ''' </summary>
    Private Sub EnsureSettings()
        Dim myReason As Integer
        Dim SenttemsFolder As Outlook.MAPIFolder

        On Error GoTo ProcError

        WriteToLog("EnsureSettings", "Initializing settings")
        myReason = 2
        SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "RunNow", "Off")
        SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "KeepGoingWanted", CStr(1))

        Dim tmp As Integer

        tmp = GetSetting(YSUtil_GetAppTitle, "SentOrganizer", "Order1", -1)
        If tmp = -1 Then
            Dim tmpstring As String
            tmpstring = My.Application.Info.DirectoryPath & "\FolderList.xml"
            ' Copies the FolderList.xml shipped beside the add-in into the app data folder,
            ' overwriting any copy there. If the copy fails, the handler shows a message and no
            ' defaults are written, so Order1 stays absent and the whole setup is retried on the
            ' next explorer open.
            FileCopy(tmpstring, YSUtil_GetAppDataFolder & "FolderList.xml")                       'overwrite


            ' Order1 is the first default written. Once it exists, the block is skipped on later
            ' opens even if one of the writes after it failed.
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "Order1", CStr(m_confirmationMode))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "Order2", CStr(m_doNothingMode))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "Order3", CStr(m_doNothingMode))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "Order4", CStr(m_doNothingMode))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "SharedDefaults", CStr(1))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "PromptOutlookFolder", "False")
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveWanted", CStr(1))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "OverrideSendButton", CStr(1))

            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "IndexPublicFoldersWanted", CStr(1))

            'priority... set to idle
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "ProcessPriority", "Idle")
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "DelayLength", CStr(100))

            ' The default move target is the default Sent Items folder. It is stored as a display
            ' path from GetFullOutlookPath plus its entry and store ids.
            SenttemsFolder = m_engine.olApp.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)

            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveToFolderName", Me.GetFullOutlookPath(m_engine.olApp.Version, SenttemsFolder))
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveToFolderEntryId", SenttemsFolder.EntryID)
            SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "MoveToFolderStoreId", SenttemsFolder.StoreID)

            SenttemsFolder = Nothing

        End If

        WriteToLog("EnsureSettings", "Leaving")


        Exit Sub
ProcError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.EnsureSettings")

        Err.Clear()


    End Sub

    ''' <summary>
    ''' Takes the store at index from the collection and puts it into the first of the ten store
    ''' fields that is still Nothing. When all ten are filled, the store is not kept and no message
    ''' is shown. The result is never assigned, so it is False, and errors are reported as warnings.
    ''' </summary>
    Private Function MapTheStore(ByRef myRDOStores As Redemption.RDOStores, ByRef index As Integer) As Boolean
        Dim myReason As Integer

        Dim myRDOStore As Redemption.RDOStore

        On Error GoTo ProcError


        myReason = 2
        myRDOStore = myRDOStores.Item(index)
        myReason = 4
        If Not myRDOStore Is Nothing Then
            myReason = 6
            WriteToLog("EnsureSettings", "Mapping store " & myRDOStore.Name)

            'Load the  collection of ost files that we need to watch
            myReason = 8

            If myRDOStore1 Is Nothing Then
                myRDOStore1 = myRDOStore
            ElseIf myRDOStore2 Is Nothing Then
                myRDOStore2 = myRDOStore
            ElseIf myRDOStore3 Is Nothing Then
                myRDOStore3 = myRDOStore
            ElseIf myRDOStore4 Is Nothing Then
                myRDOStore4 = myRDOStore
            ElseIf myRDOStore5 Is Nothing Then
                myRDOStore5 = myRDOStore
            ElseIf myRDOStore6 Is Nothing Then
                myRDOStore6 = myRDOStore
            ElseIf myRDOStore7 Is Nothing Then
                myRDOStore7 = myRDOStore
            ElseIf myRDOStore8 Is Nothing Then
                myRDOStore8 = myRDOStore
            ElseIf myRDOStore9 Is Nothing Then
                myRDOStore9 = myRDOStore
            ElseIf myRDOStore10 Is Nothing Then
                myRDOStore10 = myRDOStore
            End If


            myRDOStore = Nothing

        End If

        Exit Function

ProcError:

        YSUtil_MsgBox("Warning at line " & myReason & ": " & "Could not map the store.  Reason: " & Err.Description, , "SentOrganizer.MapTheStore")

        Err.Clear()

    End Function

    ''' <summary>
    ''' Builds a backslash-separated path for a folder, and any other object class gives an empty
    ''' string. Versions whose text starts with "1" use FolderPath with its leading backslashes
    ''' removed. Other versions climb the Parent chain recursively, normalising each name with
    ''' YSUtil_NormalizePath and "-", until the parent is no longer a folder.
    ''' </summary>
    Public Function GetFullOutlookPath(ByRef olAppVersion As String, ByRef olFolderItem As Outlook.MAPIFolder) As String      'this is done twice, elsewhere

        Dim myReason As Integer

        On Error GoTo ProcError

        GetFullOutlookPath = ""

        If olFolderItem.Class = Outlook.OlObjectClass.olFolder Then

            Dim tmp As String

            If Left(olAppVersion, 1) = "1" Then

                tmp = olFolderItem.FolderPath

                ' Example: "\\Mailbox\Sent Items" loses both leading backslashes and becomes
                ' "Mailbox\Sent Items".
                Do While Left(tmp, 1) = "\"                       'strip off computer name at beginning
                    tmp = Right(tmp, Len(tmp) - 1)
                Loop
            Else
                ' The recursion stops at the top folder, whose parent is not of class olFolder, so
                ' that folder's name starts the path.
                If olFolderItem.Parent.Class = Outlook.OlObjectClass.olFolder Then
                    tmp = GetFullOutlookPath(olAppVersion, olFolderItem.Parent) & "\" & YSUtil_NormalizePath(olFolderItem.Name, "-")
                Else
                    tmp = YSUtil_NormalizePath(olFolderItem.Name, "-")
                End If

            End If

            GetFullOutlookPath = tmp
            Exit Function
        End If

        Exit Function


ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.GetFullOutlookPath")


    End Function

    ''' <summary>
    ''' Forwards to the engine's log with this module as the source. There is no error handler and
    ''' no Nothing check, so a failure raises into the caller's handler.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)

        m_engine.WriteToLog(Me, functionName, msg)

    End Sub

    ''' <summary>
    ''' Updates the folder index after a folder change. For an added generic folder it appends one
    ''' row through AddFolder and sets LoadRefreshWanted, and it ignores non-generic folders when
    ''' adding. For a removal or move, or when the folder cannot be used as RDOFolder2, it starts
    ''' UpdateIndex.exe to rebuild the whole index.
    ''' </summary>
    Private Sub RefreshFolders(ByRef myRDOSession As RDOSession, ByVal StoreId As String, ByVal EntryId As String, ByRef addIt As Boolean)
        Dim myReason As Integer
        Dim myRDOFolder As Redemption.RDOFolder
        Dim myRDOFolder2 As Redemption.RDOFolder2

        On Error GoTo ProcError


        myReason = 2
        myRDOFolder = Globals.GetRDOFolder(myRDOSession, EntryId, StoreId)

        myReason = 4
        WriteToLog("RefreshFolders", "Entering for folder kind " & myRDOFolder.FolderKind & "; " & "addIt: " & addIt)

        myReason = 6

        If addIt Then
            If myRDOFolder.FolderKind = Redemption.rdoFolderKind.fkGeneric Then

                myRDOFolder2 = myRDOFolder                                                  'warning: do not step this back to the more limited interface
                If Not myRDOFolder2 Is Nothing Then
                    AddFolder(myRDOFolder2)
                    SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "LoadRefreshWanted", CStr(1))
                Else
                    WriteToLog("RefreshFolders", "Warning: Could not find folder to add...rebuilding index")
                    Call ShellExecute(0&, "Open", My.Application.Info.DirectoryPath & "\UpdateIndex.exe", "", "", 0)
                End If

            End If
        Else                                                                      'folder deleted or moved... must do a full refresh
            WriteToLog("RefreshFolders", "Folder moved or deleted...rebuilding index")
            Call ShellExecute(0&, "Open", My.Application.Info.DirectoryPath & "\UpdateIndex.exe", "", "", 0)
        End If


        myRDOFolder2 = Nothing
        myRDOFolder = Nothing

        Exit Sub

ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ". Reason: " & Err.Description, , "SentOrganizer.RefreshFolders")


    End Sub

    ''' <summary>
    ''' Appends one row for the folder to MyFolderList.xml in the app data folder and makes an
    ''' existing searching picker reload. The row is built by escaping the name and path into the
    ''' skeleton and is placed directly after the first &lt;rs:insert&gt; tag. RemoveFolder rebuilds
    ''' the same text to find the row, so both must keep the same skeleton and escaping.
    ''' </summary>
    Private Sub AddFolder(ByRef myRDOFolder As Redemption.RDOFolder2)                 'for this kind of xml file, below, also look at "TimerPoll13" in ItemEventReceiver project for routines

        Dim myReason As Integer
        Dim xmlSkeleton As String
        Dim folderData As String
        Dim vName As String
        Dim vPath As String
        Dim indexPath As String

        Dim existingIndex As String
        Dim preInsert As String
        Dim postInsert As String

        On Error GoTo ProcError

        ' The row begins with a newline and a tab, and RemoveFolder's exact match depends on that
        ' prefix too.
        xmlSkeleton = vbNewLine & vbTab & "<z:row FullName='***myFolderName***' FolderPath='***myFullPath***' rs:forcenull='InternetCodepage'/>"

        'turn it to xml
        myReason = 200

        WriteToLog("AddFolder", "Folder Name: " & myRDOFolder.Name)

        myReason = 210

        ' The apostrophe becomes the literal text "Chr$(39)", so it cannot end the
        ' single-quoted attribute early. "R&D's" becomes "R&DChr$(39)s" here
        ' and "R&amp;DChr$(39)s" after the & step.
        vName = Replace(myRDOFolder.Name, "'", "Chr$(39)")       'rdo folders have apostrophes too

        myReason = 212

        WriteToLog("AddFolder", "Folder Name: " & vName)

        myReason = 214

        WriteToLog("AddFolder", "Folder Path: " & myRDOFolder.FolderPath)

        myReason = 216

        vPath = Replace(myRDOFolder.FolderPath, "'", "Chr$(39)")  'folder path may have 'in it

        myReason = 218

        WriteToLog("AddFolder", "Folder Path: " & vPath)


        myReason = 4

        vName = Replace(vName, "&", "&amp;")            'xml friendly
        vPath = Replace(vPath, "&", "&amp;")

        ' Placeholders are matched case-insensitively, and each appears once in the skeleton.
        folderData = Replace(xmlSkeleton, "***myFolderName***", vName, , , CompareMethod.Text)
        folderData = Replace(folderData, "***myFullPath***", vPath, , , CompareMethod.Text)

        myReason = 6
        indexPath = YSUtil_GetAppDataFolder() & "\MyFolderList.xml"
        existingIndex = LoadIndexFile(indexPath)

        'add new entry
        myReason = 8

        Dim tmp1 As Integer

        ' The index must contain <rs:insert>, because the split below assumes the tag was found.
        ' Example: for "AB<rs:insert>CD" (15 characters) tmp1 is 3, preInsert is Left(s, 3 + 11 -
        ' 1) = "AB<rs:insert>", and postInsert is Right(s, 15 - 14 + 1) = "CD", so the new row
        ' goes between them.
        tmp1 = InStr(1, existingIndex, "<rs:insert>", vbTextCompare)
        preInsert = Left(existingIndex, tmp1 + Len("<rs:insert>") - 1)
        postInsert = Right(existingIndex, Len(existingIndex) - (tmp1 + Len("<rs:insert>")) + 1)

        existingIndex = preInsert & folderData & postInsert

        myReason = 12
        SaveIndexFile(indexPath, existingIndex)

        WriteToLog("AddFolder", "Added single new folder to index:")
        WriteToLog("AddFolder", folderData)


        ' The picker exists only once send-and-file has been used. In that case it reloads so the
        ' new folder can be chosen at once.
        If Not m_frmChooseOutlookFolders4 Is Nothing Then
            WriteToLog("AddFolder", "Refreshing shown folder list")
            m_frmChooseOutlookFolders4.ReloadFolderList()
        End If

        Exit Sub

ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.AddFolder")


    End Sub

    ''' <summary>
    ''' Removes every row whose text matches exactly and case-sensitively. The row is built with the
    ''' same skeleton and escaping as in AddFolder.
    ''' </summary>
    Private Sub RemoveFolder(ByRef myRDOFolder As Redemption.RDOFolder)                 'for this kind of xml file, below, also look at "TimerPoll13" in ItemEventReceiver project for routines

        Dim myReason As Integer
        Dim xmlSkeleton As String
        Dim folderData As String
        Dim vName As String
        Dim vPath As String
        Dim indexPath As String

        Dim existingIndex As String
        Dim newIndex As String

        On Error GoTo ProcError

        xmlSkeleton = vbNewLine & vbTab & "<z:row FullName='***myFolderName***' FolderPath='***myFullPath***' rs:forcenull='InternetCodepage'/>"

        'turn it to xml
        myReason = 2

        vName = Replace(myRDOFolder.Name, "'", "Chr$(39)")       'rdo folders have apostrophes too
        vPath = Replace(myRDOFolder.FolderPath, "'", "Chr$(39)")  'folder path may have 'in it

        myReason = 4

        vName = Replace(vName, "&", "&amp;")            'xml friendly
        vPath = Replace(vPath, "&", "&amp;")
        folderData = Replace(xmlSkeleton, "***myFolderName***", vName, , , CompareMethod.Text)
        folderData = Replace(folderData, "***myFullPath***", vPath, , , CompareMethod.Text)

        myReason = 6
        indexPath = YSUtil_GetAppDataFolder() & "\MyFolderList.xml"
        existingIndex = LoadIndexFile(indexPath)

        'remove the entry
        myReason = 8
        ' Replace removes every copy of the exact row. A folder renamed or moved since it was
        ' added no longer matches, and then only a warning is logged.
        newIndex = Replace(existingIndex, folderData, "")


        If newIndex = existingIndex Then
            WriteToLog("RemoveFolder", "Warning: could not find folder to remove: " & folderData)
        Else
            WriteToLog("RemoveFolder", "Removed: " & folderData)
        End If

        myReason = 12
        ' The index is written back, and LoadRefreshWanted is set, even when nothing was removed.
        SaveIndexFile(indexPath, newIndex)

        WriteToLog("RemoveFolder", "Removed single new folder to index:" & folderData)

        Exit Sub

ProcError:

        YSUtil_MsgBox("Error occurred at line " & myReason & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.RemoveFolder")


    End Sub

    Private Sub myRDOStore1_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore1_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore1_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore2_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore2_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore2_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore3_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore3_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore3_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore4_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore4_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore4_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore5_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore5_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore5_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore6_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore6_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore6_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore7_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore7_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore7_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore8_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore8_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore8_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore9_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore9_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore9_OnFolderMoved(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore10_OnFolderCreated(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore10_OnFolderDeleted(ByVal EntryId As String)
    End Sub

    Private Sub myRDOStore10_OnFolderMoved(ByVal EntryId As String)
    End Sub


    ''' <summary>
    ''' On a read failure the message box is shown and the function returns Nothing, which the
    ''' string functions in the callers treat as an empty index.
    ''' </summary>
    Private Function LoadIndexFile(ByRef pathName As String) As String

        On Error GoTo ProcError

        ' Read whole in the encoding SaveIndexFile writes with; a byte count from LOF would
        ' overrun the characters of a file with multibyte characters.
        LoadIndexFile = IO.File.ReadAllText(pathName, System.Text.Encoding.Default)

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.LoadIndexFile")

    End Function

    ''' <summary>
    ''' Overwrites the index file and, on success, sets LoadRefreshWanted to 1. Returns True only
    ''' after the write and the flag both succeed. On error both messages are shown and the result
    ''' stays False.
    ''' </summary>
    Private Function SaveIndexFile(ByRef pathName As String, ByRef contents As String) As Boolean
        Dim fileNumber As Short

        On Error GoTo ProcError

        SaveIndexFile = False

        fileNumber = FreeFile()
        ' Output mode creates the file or truncates an existing one before writing.
        FileOpen(fileNumber, pathName, OpenMode.Output)
        ' PrintLine writes the contents followed by a line break.
        PrintLine(fileNumber, contents)
        FileClose(fileNumber)

        SaveSetting(YSUtil_GetAppTitle, "SentOrganizer", "LoadRefreshWanted", CStr(1))

        SaveIndexFile = True

        Exit Function

ProcError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SentOrganizer.SaveIndexFile")
        YSUtil_MsgBox("Error Info: Trying to write to " & pathName, MsgBoxResult.Ok, "SentOrganizer.SaveIndexFile")

    End Function

    ''' <summary>
    ''' Decides from the registry whether Word is the mail editor. A version starting "9" opens the
    ''' Office 9.0 key and defaults to False, and any other version opens the "&lt;first two
    ''' characters&gt;.0" key and defaults to True. If the key opens (OpenKey returns 0) and
    ''' EditorPreference exists, its lowest bit decides. On error a message is shown and the default
    ''' chosen so far is returned.
    ''' </summary>
    Private Function UsingWordAsEditor(ByRef outlookVersion As String) As Boolean
        Dim errDescription As String
        Dim myReason As Integer
        Dim currentValue As Integer
        Dim myRegistry As CRegistry
        Dim tmp As Integer

        UsingWordAsEditor = False

        On Error GoTo ProcError

        myReason = 2

        myReason = 4
        myRegistry = New CRegistry

        Dim majorAppNumber As String

        If Left(outlookVersion, 1) = "9" Then
            tmp = myRegistry.OpenKey("Software\Microsoft\Office\9.0\Outlook\Options\Mail", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Else
            ' Example: "11.0.x" gives "11" and the key
            ' Software\Microsoft\Office\11.0\Outlook\Options\Mail.
            majorAppNumber = Left(outlookVersion, 2)
            tmp = myRegistry.OpenKey("Software\Microsoft\Office\" & majorAppNumber & ".0\Outlook\Options\Mail", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

            UsingWordAsEditor = True        'newer versions always use Word as the editor
        End If


        myReason = 12
        If tmp = 0 Then
            myReason = 14
            ' -2 is the default passed in, so a missing value can be told apart from a real one
            ' and leaves the version default in place.
            currentValue = myRegistry.GetLong("EditorPreference", -2)
            myReason = 16
            If currentValue <> -2 Then
                ' Example: 3 And 1 = 1 selects Word, while 2 And 1 = 0 does not.
                currentValue = (currentValue And 1)
                myReason = 18
                If currentValue = 1 Then
                    UsingWordAsEditor = True
                Else
                    UsingWordAsEditor = False
                End If
            End If
        End If

        myReason = 20
        ' CloseKey runs whether or not the open succeeded.
        myRegistry.CloseKey()
        myRegistry = Nothing

        Exit Function

ProcError:

        errDescription = Err.Description

        YSUtil_MsgBox("Error occurred.  Failed to fetch mail format." & "  LastLineNumber: " & myReason & "; " & "Reason: " & errDescription, , "UsingWordAsEditor")
        Err.Clear()

    End Function

End Class
