' Stand-in for the Outlook object model's enumerations (Microsoft.Office.Interop.Outlook), with
' the values Outlook gives them.
Namespace Microsoft.Office.Interop.Outlook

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

    ''' <summary>
    ''' Outlook's enum has more members than these, such as olFolderJunk.
    ''' </summary>
    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    ''' <summary>
    ''' Outlook's OlObjectClass has many more members than the ones listed here.
    ''' </summary>
    Public Enum OlObjectClass
        olApplication = 0
        olNamespace = 1
        olFolder = 2
        olExplorer = 34
        olInspector = 35
        olAppointment = 26
        olContact = 40
        olDistributionList = 69
        olDocument = 41
        olJournal = 42
        olMail = 43
        olNote = 44
        olPost = 45
        olReport = 46
        olRemote = 47
        olTask = 48
        olTaskRequest = 49
        olTaskRequestUpdate = 50
        olTaskRequestAccept = 51
        olTaskRequestDecline = 52
        olMeetingRequest = 53
        olMeetingCancellation = 54
        olMeetingResponseNegative = 55
        olMeetingResponsePositive = 56
        olMeetingResponseTentative = 57
        olSharing = 104
        olStorageItem = 113
    End Enum

    Public Enum OlExchangeConnectionMode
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

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlEditorType
        olEditorText = 1
        olEditorHTML = 2
        olEditorRTF = 3
        olEditorWord = 4
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
        olPromptForSave = 2
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olRTF = 1
        olMSG = 3
        olHTML = 5
        olMSGUnicode = 9
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum OlDownloadState
        olHeaderOnly = 0
        olFullItem = 1
    End Enum

    Public Enum OlRemoteStatus
        olRemoteStatusNone = 0
        olUnMarked = 1
        olMarkedForDownload = 2
        olMarkedForCopy = 3
        olMarkedForDelete = 4
    End Enum

End Namespace
