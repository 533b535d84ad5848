Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop
Imports ElnetoShared

''' <summary>
''' The ProgId lets COM clients create this class by name.
''' </summary>
<System.Runtime.InteropServices.ProgId("CSubscription_NET.CSubscription")> _
Public Class CSubscription
#Region " Data members and accessor methods for 'public data members'."
    '-----------------------------------------------------------------------------------
    ' Data members and accessors for Data Members
    '-----------------------------------------------------------------------------------
#Region "Subscriber Data Member..."
    ''' <summary>
    ''' The subscriber's RegistryName selects the registry section that holds the run timestamps. It
    ''' must be set before FindFirstItem.
    ''' </summary>
    Private m_subscriber As ElnetoInterfaceEngine.IModuleAPI
    Public Property Subscriber() As ElnetoInterfaceEngine.IModuleAPI
        Get
            Subscriber = m_subscriber
        End Get
        Set(ByVal value As ElnetoInterfaceEngine.IModuleAPI)
            m_subscriber = value
        End Set
    End Property
#End Region
#Region "Status Data Member..."
    Private m_status As String
    Public Property Status() As String
        Get
            Status = m_status
        End Get
        Set(ByVal value As String)
            m_status = value
        End Set
    End Property
#End Region
#Region "EventSelector Data member..."
    Private m_eventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType
    Public Property EventSelector() As ElnetoInterfaceEngine.EventSelectors.EventSelectorType
        Get
            EventSelector = m_eventSelector
        End Get
        Set(ByVal value As ElnetoInterfaceEngine.EventSelectors.EventSelectorType)
            m_eventSelector = value
        End Set
    End Property
#End Region
#Region "Current Folder Name Data Member..."
    Private m_currentFolderName As String
    Public ReadOnly Property CurrentFolderName() As String
        Get
            CurrentFolderName = m_currentFolderName
        End Get
    End Property
#End Region
#Region "Current Folder Entry Id Data Member..."
    Private m_currentFolderEntryId As String
    Public ReadOnly Property CurrentFolderEntryId() As String
        Get
            CurrentFolderEntryId = m_currentFolderEntryId
        End Get
    End Property
#End Region
#Region "Current Folder Store Id Data Member..."
    Private m_currentFolderStoreId As String
    Public ReadOnly Property CurrentFolderStoreId() As String
        Get
            CurrentFolderStoreId = m_currentFolderStoreId
        End Get
    End Property
#End Region
#End Region
    ''' <summary>
    ''' m_list must exist before AddToList, IsOnList or any Find call.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'added 19july2011
        m_list = New Collection(Of CFolder)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    'ADDED 27JULY2011 (PURPOSELY SUBMITTING WITHOUT THESE RELEASES...
    Private Sub Class_Terminate_Renamed()
        m_myRDOSession = Nothing
        m_subscriber = Nothing
        m_itemsToBeProcessed = Nothing
        m_list = Nothing
    End Sub
    ''' <summary>
    ''' The order of addition is the order in which folders are scanned.
    ''' </summary>
    Public Function AddToList(ByVal folderToMap As CFolder) As Boolean
        ' No duplicate check is made. A folder added twice is scanned twice in each run.
        m_list.Add(folderToMap)
    End Function
    Private Sub WriteToLog(ByRef title As String, ByVal msg As String)
        Dim logger As New CLog
        logger.SaveMessage("Engine", title, msg, False)
    End Sub
    ''' <summary>
    ''' Returns False for an empty list, for no match, and after an error; the error also shows a
    ''' message.
    ''' </summary>
    Public Function IsOnList(ByRef folderEntryId As String, ByRef folderStoreId As String, ByVal olNamespace As Outlook.NameSpace) As Boolean
        'SAME AS MULTIPLE SUBSCRIBERS MODULE VERSION OF THIS METHOD, EXCEPT HERE WE CHECK ONLY ONE USING ENTRY IDS...in multiple subscribers
        'module it checks the given folder Object against all the subscribers associated with the current module...
        On Error GoTo L0
        Dim folder As CFolder
        For i As Integer = 0 To m_list.Count - 1
            folder = m_list.Item(i)
            ' Unusual ids are only logged here. The comparison below still runs with them.
            If folderEntryId.StartsWith("0") = False Then WriteToLog("IsOnList", "Error occurred.  Short Term Entry Id passed in and being compared: " & folderEntryId)
            If folder.EntryId.StartsWith("0") = False Then WriteToLog("IsOnList", "Error occurred.  Short Term Entry Id is being compared: " & folder.EntryId)

            ' Entry ids are compared through the namespace, not as plain strings, because two
            ' different strings can name the same folder. The store id is compared as plain text
            ' and must match exactly.
            If olNamespace.CompareEntryIDs(folder.EntryId, folderEntryId) AndAlso folder.StoreId = folderStoreId Then
                folder = Nothing
                IsOnList = True
                Exit Function
            End If
            folder = Nothing
        Next i
        Exit Function
L0:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, vbOKOnly, "Subscription.IsOnList")
    End Function
#Region "   FindFirstItem..."
    Private m_myRDOSession As Redemption.RDOSession
    ''' <summary>
    ''' Starts a run: it fixes the time window, resets the folder position, and returns the first
    ''' qualifying item in any subscribed folder, or Nothing.
    ''' </summary>
    Public Function FindFirstItem(ByRef olNamespace As Outlook.NameSpace) As Object
        On Error GoTo L0
        'NEW 17JAN2006...finds the first item in the first folder...must be called before calling Find next...for both basic AND multiple...
        'this works based on a couple things...the subscriber must maintain in the application registry a "lastReceivedTimeProcessed" entry ...
        'as this is the DateTime of the latest item encountered, we will be searching for items with a received time "on or after" that
        'to get every item, however, we also don't want any items COMING IN DURING our search of subfolders located after the item entry (because those will
        'be caught next check cycle).  this is determined with the first search and then saved as "LastCutoffTime".  this essentially becomes
        'the "latest possible DateCreated value" as we restrict our search for the next check cycle...also ensures we set the "LastChecked" time for next time
        '31OCT2010...subscriber's MAY have lastChecked time, though the lastCutoffTime would be more important...
        Dim nowDT As String = Now
        Dim lastCutoff As String = GetSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastCutoffTime", "")
        ' On the very first run there is no stored cutoff, so the window is only one second wide.
        ' Example: at 10:05:00 the lower bound is 10:04:59, so older items are never picked up.
        If lastCutoff = "" Then lastCutoff = DateAdd(DateInterval.Second, -1, CDate(nowDT))
        ' The order of these two writes matters. The old cutoff becomes the lower bound for this
        ' run, and the current time becomes the upper bound. The Fill methods read both values
        ' back from the registry, so both must be saved before GetNextFolderItem runs. Example: if
        ' the last cutoff was 10:00:00 and it is now 10:05:00, items from 10:00:00 to 10:05:00
        ' qualify, and the next run starts at 10:05:00.
        SaveSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastReceivedTimeProcessed", lastCutoff)
        SaveSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastCutoffTime", nowDT)
        ' Every run starts again from the first folder in m_list.
        m_folderToBeProcessedNextIndex = 0
        FindFirstItem = GetNextFolderItem(olNamespace)
        Exit Function
L0:
        Dim msg As String = "Error occurred while processing in " & m_currentFolderName & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.Subscription.FindFirstItem")
    End Function
    ''' <summary>
    ''' The subscriber calls this repeatedly after FindFirstItem, with the same namespace, until it
    ''' returns Nothing.
    ''' </summary>
    Public Function FindNextItem(ByRef olNamespace As Outlook.NameSpace) As Object
        '25JUL2007 - created for the purpose of retrieving the next qualifying item in the current subscriber's folder to be processed...
        FindNextItem = GetNextItem()  'returns Nothing if no more item in the current folder to be processed...
        ' When the current folder runs out, the scan moves on to the next subscribed folder.
        ' Nothing here means the whole run is finished.
        If FindNextItem Is Nothing Then FindNextItem = GetNextFolderItem(olNamespace)
    End Function
    ''' <summary>
    ''' Returns the next non-Nothing item of the current folder's list, or Nothing when the list is
    ''' exhausted or empty.
    ''' </summary>
    Private Function GetNextItem() As Object
        On Error GoTo L0
        Dim iErr As Integer = 2                                  'comment out on production releases
        GetNextItem = Nothing

        Dim olItem As Object = Nothing
        iErr = 4                                'comment out on production releases

        ' This needs m_itemsToBeProcessed to exist, so FindFirstItem must have run at least once.
        ' Otherwise the .Count raises an error, L0 shows a message, and Nothing is returned.
        WriteToLog("GetNextItem", "m_itemsToBeProcessedNextIndex: " & m_itemsToBeProcessedNextIndex & "; m_itemsToBeProcessed.Count: " & m_itemsToBeProcessed.Count)
        iErr = 5
        Dim contin As Boolean = False
        If m_itemsToBeProcessedNextIndex <= m_itemsToBeProcessed.Count - 1 Then contin = True
        iErr = 6
        ' Nothing entries are skipped with a message, and the search continues with the next slot.
        While contin = True
            olItem = m_itemsToBeProcessed.Item(m_itemsToBeProcessedNextIndex)
            iErr = 8                                'comment out on production releases
            ' The index is advanced before the item is returned, so the next call never returns
            ' the same slot again.
            m_itemsToBeProcessedNextIndex += 1
            contin = True
            If olItem Is Nothing Then
                Dim msg As String = "Error occurred fetching next item (m_itemsToBeProcessedNextIndex: " & m_itemsToBeProcessedNextIndex & ") to be processed: olItem Is Nothing"
                YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.GetNextItem")
            End If
            ' The index has already been incremented, so ">" Count means the last slot has been
            ' read.
            If olItem IsNot Nothing Or m_itemsToBeProcessedNextIndex > m_itemsToBeProcessed.Count Then contin = False
        End While

        iErr = 10                               'comment out on production releases
        If olItem Is Nothing Then
            Exit Function
        Else
            WriteToLog("GetNextItem", "Returning the next valid item: " & olItem.Subject)
            Return olItem
        End If

L0:
        Dim msg2 As String = "Error occurred at line " & iErr & ". Reason: " & Err.Description
        YSUtil_MsgBox(msg2, MsgBoxResult.Ok, "ElnetoSoftware.GetNextItem")
    End Function
    '    26JAN2018 ... comment no longer accurate...... because of the ii index loop (and the fact that GetMAPIFolder returns Nothing for CPU_Wasters with a bogus folder path) ...
    '    this will actually fetch the items from the LAST folder processed associated with the current module.
    Private Function GetNextFolderItem(ByRef olNamespace As Outlook.NameSpace) As Object
        '25JUL2007 - NOT USED IN BASIC VERSIONS...(yes it is in 2011)
        'this function really does two things...it GETs the next item in the next applicatble folder.  Because it sets this object as the object to be processed,
        'it also, in effect "FINDs the next item in the next applicable folder"...
        On Error GoTo L0
        Dim iErr As Integer = 2                                  'comment out on production releases
        GetNextFolderItem = Nothing

        'add loop, find first with proper type
        Dim olFolder As Outlook.MAPIFolder
        Dim nextItem As Object = Nothing

        If m_folderToBeProcessedNextIndex > m_list.Count - 1 Then Exit Function
        ' iErr records the last step reached. The error message reports it to show where the
        ' failure happened.
        Dim folder As CFolder
        ' The scan resumes where the previous successful folder left off. Folders that cannot be
        ' resolved, or that yield no items, are passed over.
        For ii As Integer = m_folderToBeProcessedNextIndex To m_list.Count - 1
            folder = m_list.Item(ii)
            iErr = 6                                'comment out on production releases
            olFolder = GetMAPIFolder(olNamespace, folder.EntryId, folder.StoreId)

            If olFolder IsNot Nothing Then          'should never happen...but did..something happened that our assembly never got deleted???
                iErr = 8                                'comment out on production releases
                ' These are set for every folder that resolves, even one with no qualifying items.
                ' After a fruitless scan they describe the last folder tried.
                m_currentFolderName = olFolder.Name
                m_currentFolderEntryId = olFolder.EntryID
                m_currentFolderStoreId = olFolder.StoreID

                iErr = 10                               'comment out on production releases

                ' Only one folder's items are held at a time. Filling the next folder discards any
                ' items of the previous one that were not fetched.
                m_itemsToBeProcessed = Nothing
                m_itemsToBeProcessed = New Collection(Of Object)
                FillItemsToBeProcessedBySubscriber(olFolder)

                iErr = 12                               'comment out on production releases
                If m_itemsToBeProcessed.Count > 0 Then
                    m_itemsToBeProcessedNextIndex = 0
                    nextItem = GetNextItem()
                    'we successfully found a folder with some unprocessed items, bail, but advance the "folderToBeProcessedNext" index so we won't do the ii indexeed item over again...
                    If nextItem Is Nothing = False Then
                        ' The index moves past this folder only when it actually produced an item.
                        ' If no folder does, the index is left unchanged and Nothing is returned.
                        m_folderToBeProcessedNextIndex = ii + 1
                        Exit For
                    End If
                End If
            End If
            olFolder = Nothing
            folder = Nothing
        Next
        iErr = 14
        If nextItem Is Nothing Then Exit Function
        olFolder = Nothing
        folder = Nothing

        Return nextItem

L0:
        Dim msg As String = "Error occurred at line " & iErr & " while processing folder " & m_currentFolderName & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.Subscription.GetNextFolderItem")
    End Function
#End Region
    'NOTE: patched 08JUN2013 ...you create a new folder in someones mailbox using ol 2007...then open the 2013...and add it as NEW...
    'not it always adds to the TOP of the hierarchy regardless of where it really is...
    'in PR this meant a subscriber to the "Completed 2000" folder...regardless of which mailbox was selected all of them got the SAME FOLDER IN THIER
    'SUBSCRIBERS COLLECTION...they were all mapped to the first mailbox.   all we have to do is invalidate the shortterm Entry id...
    Private m_itemsToBeProcessed As Collection(Of Object)
    Private Function GetMAPIFolder(ByRef olNamespace As Outlook.NameSpace, ByRef EntryId As String, ByRef StoreId As String) As Outlook.MAPIFolder
        ' Errors are swallowed and cleared, so the caller sees Nothing instead of an exception
        ' when the folder cannot be opened.
        On Error Resume Next
        'for some reason, at least sometimes, passing an invalid EntryId didn't result in an error...
        'BUT...we stil must check the results...if an error occurred, this will be NOthing(??...or maybe not..no error occured on my Win7 laptop)

        GetMAPIFolder = olNamespace.GetFolderFromID(EntryId)         'USE THIS UNDER WIN7...still works (and maybe other than Vista)
        ' The store id is tried only as a fallback, when the entry id alone did not resolve the
        ' folder, including when that call raised an error.
        If GetMAPIFolder Is Nothing Then GetMAPIFolder = olNamespace.GetFolderFromID(EntryId, StoreId)  'USE THIS UNDER VIsta

        Err.Clear()
        Exit Function

    End Function
    'REPLACED with the following on 22DEC2005 because...
    '   1. a mail-item hidden in a non-diplayed contact folder threw an error with the new, previous version when "received time" was retrieved...
    '   2. It simplifies things by avoiding multiple restricts
    Private Function FillItemsForTimedEmailOrganizerToBeProcessed(ByRef olFolder As Outlook.MAPIFolder) As Boolean

        'DID 25JUL2007 - documentation here...
        'what we seek to do, is build up a list of items to process...we'll call DoWork on that list.
        'So, how do we do this.  The list will start with the item found by "FindFirstItem"...
        '***the subscriber module then calls DoWork(olItem,olFolder)...which processes ONE item...and then it calls...***
        '***FindNextItem(olNamespace), with the same namespace object as originally passed in to subscriber module in the FindFirstItem()...***
        'FindFirstItem works as follows...
        ' 1. finds the "cutoff time"...the last time ALL the subscribers were run.  querries the registry for "LastCutoffTime" ...which is the latest
        '       possible DateCreated value to get a list of items to process...Because this is real time, we'll default the cutoff time to now...at the beginning of this module's run.
        ' 2. Finds all items since the last time THIS SUBSCRIBER was run (the latest DateCreated to retrieve)...stored in the registry with the LastReceivedTimeProcessed value, which it is changed to "lastCutoffTime" after it is assigned
        ' 3. restricts this to the FIRST subfolder...by calling DoWork(olItem)
        '23JUN2008 -
        'if reg value doesn't exist, create it and fill with cutoffTimeStr...
        'what happened in PR version 6.0 was...we had (can have) MULTIPLEFILINGS...and thus due to the name being the ENTRY ID...it was "Adding previous qualifying filing again"
        'too...so why caught the FIRST time...but then when the following statement hit, it replaced the key entry with TODAYS DATE...99% of the time, the FIRST ITEM TO BE
        'PROCESSED IN A NON-OPEN DEFAULT FOLDER U
        'I chose to use the property extension of the MAPIFolder ("Filing") as the key to identify the folder in the registry and so that is irrelevant now...
        '   and realized something that bumped me face first into my dilemma.  The property extension 'in its essence' for a specific folder
        '   is CONSTANT unless/until the folder is moved.  35 items down the line on this method I realized that the property extension was UNIQUE
        '   to the ACTUAL MAILBOX used...as it defines the criteria under which a FIlING is done...beautiful.  Clever and elegant.  (Still that darn
        '   code that creates the key and decodes it needs to eliminate specific folder name's once the dimension of ACTUAL MAILBOX STORE is taken
        '   into account...but we can't have it all.
        '   - then I realized that the "name" as described above could not just be added to FILINGS, as I first thought of and started doing...
        '   because then we run the real RISK of OVERWRITING reg entries...as the Key is TODAY"S CheckedDate...of an item we want to preserve..*/
        Dim criteria As String
        'DID 3AUG2007... 
        'OK, our method then is as follows..
        '   1. method build XML file again.
        '   2. samllest datetime of a QUALIFYING item is always remembered in the XML file for later comparision with the date/time of the LAST run of the module (which is also in the XML file)
        '   3. when module restarts...it first checks: anything after the last time run.  if so, it runs it again, and repeats until nothing else is found since the
        '       datetime of the smallest datetime of LAST batch of qualifying items found this last time
        '   4. only then does the module stop running for the day...

        'first, we get the datetime of the LAST qualifying item we processed.  We want to restrice on ANYTHING with a datecreated later than this (of course)
        On Error GoTo L2
        Dim iErr As Integer = 2
        Dim olItems As Outlook.Items 'used to contain all the items in the specified folder
        Dim log As New CLog

        Dim lastReceivedTimeStr As String = GetSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastReceivedTimeProcessed", "")
        Dim lastReceivedTime As Date
        ' FindFirstItem always writes this value first, so it is empty only if this method is
        ' reached without FindFirstItem. In that case Now is used and almost nothing qualifies.
        If lastReceivedTimeStr = "" Then
            lastReceivedTime = Now
        Else
            lastReceivedTime = CDate(lastReceivedTimeStr)
        End If
        iErr = 4

        Dim cutoffTimeStr As String = GetSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastCutoffTime", "")
        Dim cutoffTime As Date
        If cutoffTimeStr = "" Then
            cutoffTime = Now
        Else
            cutoffTime = CDate(cutoffTimeStr)
        End If
        iErr = 6

        'figure out if its email, contact, task etc...the AppointmentItem type uses lastModificationTime for creation time ...
        'actually creation time...it changes when the item get modified
        Dim useReceivedTime As Boolean
        ' Only folders whose default type is mail filter on ReceivedTime. Every other folder
        ' filters on LastModificationTime, so edits to an item make it qualify again.
        If olFolder.DefaultItemType = Outlook.OlItemType.olMailItem Then useReceivedTime = True Else useReceivedTime = False
        'we know these when ust added...considered "newly added...AND...the folder has only created, no modified times
        'actually not caught for appointmentitems but not going in there for now...
        If useReceivedTime = True Then
            ' The "ddddd h:mm tt" format is the short date plus hours and minutes with no seconds.
            ' The Restrict filter is therefore only as fine as a minute, and the full-precision
            ' tests in the loop below do the exact filtering. Example: if lastReceivedTime is
            ' 10:00:45, the filter is 10:00 AM. An item from 10:00:10 passes Restrict but fails
            ' the >= test.
            criteria = "[ReceivedTime] >= '" & Format(lastReceivedTime, "ddddd h:mm tt") & "'"
        Else
            'the problem with this is the fact distributed in PRtoOL
            criteria = "[LastModificationTime] >= '" & Format(lastReceivedTime, "ddddd h:mm tt") & "'"
        End If
        iErr = 8
        olItems = olFolder.Items.Restrict(criteria)
        iErr = 10


        iErr = 12           'comment out on production releases
        Dim ii As Integer
        Dim strType As String
        Dim olItem As Object
        ' Outlook's Items collection is one-based, unlike the zero-based Collection(Of T) used for
        ' m_itemsToBeProcessed.
        For ii = 1 To olItems.Count        'work with ALL items found in the current folder that QUALIFY...
            olItem = olItems.Item(ii)       'olItem MUST BE A LOOSE OBJECT FOR OBJECT VARIABLES WITH RDO...for 2007
            strType = CYSUtil.OutlookTypeName(olItem)  '09MAR2016...changed from TypeName() to OutlookTypeName() for Outlook 2016...

            Select Case strType
                Case "MailItem"
                    If olItem.ReceivedTime >= lastReceivedTime Then
                        If olItem.ReceivedTime <= cutoffTime Then
                            log.SaveMessage("Engine", "Subscription.FillItemsToBeProcessed", "Added " & strType, False)
                            m_itemsToBeProcessed.Add(olItem)
                        Else
                            ' An item newer than the cutoff flags another pass; the result is in
                            ' no order, so the items after it are still examined.
                            m_checkSubscriptionsAgain = True
                            olItem = Nothing
                        End If
                    End If
                ' Item types not listed here, or under "MailItem" above, are skipped silently.
                Case "AppointmentItem", "MeetingItem", "ContactItem", "TaskItem"
                    If olItem.LastModificationTime >= lastReceivedTime Then
                        If olItem.LastModificationTime <= cutoffTime Then
                            log.SaveMessage("Engine", "Subscription.FillItemsToBeProcessed", "Added " & strType, False)
                            m_itemsToBeProcessed.Add(olItem)
                        Else
                            m_checkSubscriptionsAgain = True
                            olItem = Nothing
                        End If
                    End If
            End Select
            olItem = Nothing
        Next ii
        olItems = Nothing
        log = Nothing
        Exit Function
L2:
        Dim msg2 As String = "Error occurred at line " & iErr & " while processing in " & m_currentFolderName & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg2, MsgBoxResult.Ok, "ElnetoSoftware.Subscription.FillItemsForTimedEmailOrganizerToBeProcessed")

    End Function
    Private Function FillMailItemsToBeProcessed(ByRef olFolder As Outlook.MAPIFolder) As Boolean

        'DID 25JUL2007 - documentation here...
        'what we seek to do, is build up a list of items to process...we'll call DoWork on that list.
        'So, how do we do this.  The list will start with the item found by "FindFirstItem"...
        '***the subscriber module then calls DoWork(olItem,olFolder)...which processes ONE item...and then it calls...***
        '***FindNextItem(olNamespace), with the same namespace object as originally passed in to subscriber module in the FindFirstItem()...***
        'FindFirstItem works as follows...
        ' 1. finds the "cutoff time"...the last time ALL the subscribers were run.  querries the registry for "LastCutoffTime" ...which is the latest
        '       possible DateCreated value to get a list of items to process...Because this is real time, we'll default the cutoff time to now...at the beginning of this module's run.
        ' 2. Finds all items since the last time THIS SUBSCRIBER was run (the latest DateCreated to retrieve)...stored in the registry with the LastReceivedTimeProcessed value, which it is changed to "lastCutoffTime" after it is assigned
        ' 3. restricts this to the FIRST subfolder...by calling DoWork(olItem)
        '23JUN2008 -
        'if reg value doesn't exist, create it and fill with cutoffTimeStr...
        'what happened in PR version 6.0 was...we had (can have) MULTIPLEFILINGS...and thus due to the name being the ENTRY ID...it was "Adding previous qualifying filing again"
        'too...so why caught the FIRST time...but then when the following statement hit, it replaced the key entry with TODAYS DATE...99% of the time, the FIRST ITEM TO BE
        'PROCESSED IN A NON-OPEN DEFAULT FOLDER U
        'I chose to use the property extension of the MAPIFolder ("Filing") as the key to identify the folder in the registry and so that is irrelevant now...
        '   and realized something that bumped me face first into my dilemma.  The property extension 'in its essence' for a specific folder
        '   is CONSTANT unless/until the folder is moved.  35 items down the line on this method I realized that the property extension was UNIQUE
        '   to the ACTUAL MAILBOX used...as it defines the criteria under which a FIlING is done...beautiful.  Clever and elegant.  (Still that darn
        '   code that creates the key and decodes it needs to eliminate specific folder name's once the dimension of ACTUAL MAILBOX STORE is taken
        '   into account...but we can't have it all.
        '   - then I realized that the "name" as described above could not just be added to FILINGS, as I first thought of and started doing...
        '   because then we run the real RISK of OVERWRITING reg entries...as the Key is TODAY"S CheckedDate...of an item we want to preserve..*/
        'DID 3AUG2007... 
        'OK, our method then is as follows..
        '   1. method build XML file again.
        '   2. samllest datetime of a QUALIFYING item is always remembered in the XML file for later comparision with the date/time of the LAST run of the module (which is also in the XML file)
        '   3. when module restarts...it first checks: anything after the last time run.  if so, it runs it again, and repeats until nothing else is found since the
        '       datetime of the smallest datetime of LAST batch of qualifying items found this last time
        '   4. only then does the module stop running for the day...

        'first, we get the datetime of the LAST qualifying item we processed.  We want to restrice on ANYTHING with a datecreated later than this (of course)
        On Error GoTo L0
        Dim iErr As Integer = 2
        Dim olItems As Outlook.Items 'used to contain all the items in the specified folder
        Dim log As New CLog

        Dim lastReceivedTimeStr As String = GetSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastReceivedTimeProcessed", "")
        Dim lastReceivedTime As Date
        If lastReceivedTimeStr = "" Then
            lastReceivedTime = Now
        Else
            lastReceivedTime = CDate(lastReceivedTimeStr)
        End If
        iErr = 4

        Dim cutoffTimeStr As String = GetSetting(YSUtil_GetAppTitle(), m_subscriber.RegistryName, "LastCutoffTime", "")
        Dim cutoffTime As Date
        If cutoffTimeStr = "" Then
            cutoffTime = Now
        Else
            cutoffTime = CDate(cutoffTimeStr)
        End If
        iErr = 6

        'NEW 08DEC2007...added uesr defined registry value toggled in settings manager for sub-mmodules in EO toberun to disgnate
        'wether modulem shuld run using REcevie time (as normlly does) OR created/modified Times...We do a restict of date ONLY!!!
        'then create a collection of olitems that qualify (created/modified >= last received time proccessed AND <=) cutoff time
        'then ON THAT COLLECTION, just like before...run the proveedure as normal that moves, files, sends, and even renames
        'if using ReceivedTime, then we know these when just added...considered "newly added...AND...the folder has only created, no modified times
        'if USING CREATED/MODIFIED...then we have JUNK
        'test by just filing using received...check rules off...then using MOD RESTRICT
        'actually not caught for appointmentitems but not going in there for now...  
        'WELL, this is a bit more complicated than I originally thought...what about: ValidateByFolder, one of my FAVORITE MODULES!!!
        'IT ("TYPICALLY") MOVES NOT ONLY NEW ITEMS, BUT MODIFIED ITEMS!!!  So, if we do a restricte by LastModifiedDate, we mess with the originartors intended purpose.
        'so, the solution...a new user defined registry entry that should be toggled to FALSE for modules where we want the orginal restict (created) to apply.
        'simply on mass mailings (and single email items), use toggle = TRUE...that's the new default and will apply for evberyhint else
        'SINCE OUTLOOK IS BEYOND STUPID, The default value for GetSetting returns as a string so we must convert it to a boolean...
        'we'll create the value first and set it to True, then any subsequent usage and it will not be in the registry, the resultof GetSetting will BE BOOLEAN
        'BUT WE MUST CONVERT IT BACK TO BOOLEAN...rats further, we HAVE to convert to string first, as it appears you can ONLY CBool(goodBOOL:=string)...dunno.
        'even if the value ends (up) being a string!!!
        Dim criteria As String
        ' This setting is read from the shared "ElnetoSoftware" section, not the subscriber's
        ' own section, so it applies to every subscriber. It defaults to True. A stored value that
        ' CBool cannot parse raises an error and ends up at L0.
        Dim useReceivedTime As Boolean = CBool(GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "UseReceivedTime", CStr(True)))
        If useReceivedTime = True Then
            ' The same minute-level rounding applies here. The loop below narrows it with exact
            ' times.
            criteria = "[ReceivedTime] >= '" & Format(lastReceivedTime, "ddddd h:mm tt") & "'"
        Else
            criteria = "[LastModificationTime] >= '" & Format(lastReceivedTime, "ddddd h:mm tt") & "'"
        End If
        iErr = 8
        olItems = olFolder.Items.Restrict(criteria)
        iErr = 10


        iErr = 12           'comment out on production releases
        Dim ii As Integer
        Dim olItem As Object
        For ii = 1 To olItems.Count        'work with ALL items found in the current folder that QUALIFY...
            olItem = olItems.Item(ii)       'olItem MUST BE A LOOSE OBJECT FOR OBJECT VARIABLES WITH RDO...for 2007
            ' Only mail items are collected here. Every other item type returned by Restrict is
            ' skipped.
            If CYSUtil.OutlookTypeName(olItem) = "MailItem" Then
                ' Both bounds are tested against the field used in the Restrict filter above.
                Dim itemTime As Date = If(useReceivedTime, olItem.ReceivedTime, olItem.LastModificationTime)
                If itemTime >= lastReceivedTime Then
                    If itemTime <= cutoffTime Then
                        log.SaveMessage("Engine", "Subscription.FillItemsToBeProcessed", "Added it", False)
                        m_itemsToBeProcessed.Add(olItem)
                    Else
                        ' An item past the cutoff makes the flag ask for another pass. The
                        ' Restrict result is in no order, so the items after it are still
                        ' examined in this run.
                        m_checkSubscriptionsAgain = True
                        olItem = Nothing
                    End If
                End If
            End If
            olItem = Nothing
        Next ii
        olItems = Nothing
        log = Nothing
        Exit Function
L0:
        Dim msg2 As String = "Error occurred at line " & iErr & " while processing in " & m_currentFolderName & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg2, MsgBoxResult.Ok, "ElnetoSoftware.Subscription.FillMailitemsToBeProcessed")

    End Function
    Private Function FillItemsToBeProcessedBySubscriber(ByRef olFolder As Outlook.MAPIFolder) As Boolean
        'THE SubModules Code MUST Implement this engine function and Fill the collection of items to be processed...
        'This should be a special case rather than the rule, there is the FillItemsForTimedEmailOrganizerToBeProcessed method for special cases...
        Dim moduleName As String = m_subscriber.RegistryName  'we now have to consider created or received time for mail. and created/modified or received time for other (nomial) items...
        ' This is an exact string match on the registry name. Only this module gets appointments,
        ' meetings, contacts and tasks; all others get mail only.
        If moduleName = "TimedEmailOrganizer" Then
            FillItemsForTimedEmailOrganizerToBeProcessed(olFolder)
        Else
            FillMailItemsToBeProcessed(olFolder)
        End If
    End Function
    Public Function IsItemInFolder(ByRef olItem As Object, ByRef olFolder As Outlook.MAPIFolder) As Boolean
        'RENAMED FROM IsOnCreatedList() on 12DEC2011.  becaus of its uncertainity.  the subscriber calls this to see if the current item in the current folder still qualifies (something about the environmet may have changed...)
        Dim PROCESS_AGAIN_DELAY As New TimeSpan(0, 1, 0)
        On Error GoTo L0
        ' Every path returns True, including the error path. Callers always treat the item as
        ' still being in the folder.
        IsItemInFolder = True
        WriteToLog("Subscription.IsItemInFolder", "Found it: " & IsItemInFolder.ToString())
        Exit Function
L0:
        Dim msg As String = "Error occurred processing type " & TypeName(olItem) & " at line " & Erl() & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.IsItemInFolder")
        IsItemInFolder = True                                       'we should assume, if error, that item still IS in the folder
    End Function
    ''' <summary>
    ''' The position in this list is tracked by m_folderToBeProcessedNextIndex across calls to
    ''' FindNextItem.
    ''' </summary>
    Public m_list As Collection(Of CFolder)
    Private m_folderToBeProcessedNextIndex As Integer
    Private m_itemsToBeProcessedNextIndex As Integer
End Class
