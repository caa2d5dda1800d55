' Stand-in for the mail client's object model: the enumerations the add-in names.
Namespace Microsoft.Office.Interop.Outlook
    ''' <summary>
    ''' Only some of Outlook's values are defined here, with Outlook's numbers.
    ''' </summary>
    Public Enum OlObjectClass
        olApplication = 0
        olNamespace = 1
        olFolder = 2
        olExplorer = 34
        olInspector = 35
        olMail = 43
        olMeetingRequest = 53
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderDrafts = 16
        olPublicFoldersAllPublicFolders = 18
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
        olDistributionListItem = 7
    End Enum

    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum
End Namespace
