' Stand-in for the Redemption library: the enumerations the add-in names.
Public Enum rdoFolderKind
    fkRoot = 0
    fkGeneric = 1
    fkSearch = 2
End Enum

''' <summary>
''' Names only five of the library's default folder kinds.
''' </summary>
Public Enum rdoDefaultFolders
    olFolderDeletedItems = 3
    olFolderOutbox = 4
    olFolderSentMail = 5
    olFolderInbox = 6
    olPublicFoldersAllPublicFolders = 18
End Enum

Public Enum rdoExchangeConnectionMode
    olNoExchange = 0
    olOffline = 100
    olCachedOffline = 200
    olDisconnected = 300
    olCachedDisconnected = 400
    olCachedConnectedHeaders = 500
    olCachedConnectedDrizzle = 600
    olCachedConnectedFull = 700
    olOnline = 800
End Enum
