' Dispatches Outlook item events to subscribed add-in modules and serves a queue of pending
' ItemAdd events on a timer. ProcessEvent sends one event to each enabled subscription. ItemAdd
' events for items in a listed folder become CQueuedEvent records keyed by an MD5-derived GUID.
' Other events go straight to the module's YSItemEvent unless OkToProcess finds that GUID already
' recorded. Each 750 ms tick hands at most one queued event to its module, and
' ProcessSubscriptions feeds existing items of ItemAdd subscriptions into ProcessEvent. The module
' works on the shared lists m_listOfSubscribers, m_listOfQueuedEvents and m_listOfQueuedGuids and
' the m_shuttingDown flag, and uses m_ProcessingQueue and m_checkingSubscriptionsNow so its timer
' handler and subscription pass never run twice at once.
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine
Imports ElnetoTimers

Module EventTimer

#Region " Module Variables "

    ''' <summary>
    ''' This is the normal tick interval; the tick handler drops to 3000 ms while the queue is empty
    ''' and restores this value whenever an item is waiting.
    ''' </summary>
    Const m_refreshFrequency As Integer = 750                 ' Intervals for refresh of Timer in Milliseconds   7/17/2014

    ''' <summary>
    ''' The timer is created once by SetEventTimer and kept afterwards; WithEvents ties its
    ''' TimerTick event to m_QueueTimer_Tick.
    ''' </summary>
    Dim WithEvents m_QueueTimer As COutlookTimer
    Dim m_checkAgain As Boolean
    ''' <summary>
    ''' This is set while ProcessSubscriptions walks the subscriptions, so a second call returns at
    ''' once. It is cleared at the end of a pass, in that function's error handler, and by
    ''' StoreDefaultInbox.
    ''' </summary>
    Dim m_checkingSubscriptionsNow As Boolean
    Dim m_queuedItemsList As Collection(Of Object)
    ''' <summary>
    ''' This is the re-entry guard for the tick handler: while it is true, a further tick returns
    ''' without touching the queue.
    ''' </summary>
    Dim m_ProcessingQueue As Boolean
    Dim m_olApp As Outlook.Application

    ''' <summary>
    ''' Holds the entry and store ids of the default inbox, filled by StoreDefaultInbox and read by
    ''' IsDefaultInboxFolder; it stays Nothing until StoreDefaultInbox has run.
    ''' </summary>
    Dim m_defaultInbox As CFolder
    Dim m_lastProcessedEntryId As String = ""
    Dim m_lastProcessedModuleName As String = ""

#End Region


#Region " Public Subs and Functions "

    ''' <summary>
    ''' Keeps only the inbox ids, so later comparisons need no live folder object. It also clears
    ''' the subscription-pass flag, so a pass left marked as running cannot block the next
    ''' ProcessSubscriptions call.
    ''' </summary>
    Public Sub StoreDefaultInbox(theInboxFolder As Outlook.MAPIFolder)
        m_defaultInbox = New CFolder
        m_defaultInbox.EntryId = theInboxFolder.entryID
        m_defaultInbox.StoreId = theInboxFolder.storeID
        m_checkingSubscriptionsNow = False
    End Sub


    ''' <summary>
    ''' Entry ids are compared through the session's CompareEntryIDs because two entry ids for one
    ''' folder can differ as strings; the store ids must then match exactly as strings.
    ''' </summary>
    Private Function IsDefaultInboxFolder(ByVal olFolder As Outlook.MAPIFolder) As Boolean
        On Error Resume Next

        Dim retValue As Boolean = False

        With olFolder.Session
            If .CompareEntryIDs(m_defaultInbox.EntryId, olFolder.entryID) Then
                If m_defaultInbox.StoreId = olFolder.storeID Then
                    retValue = True
                End If
            End If
        End With

        Return retValue

    End Function

    ''' <summary>
    ''' This can be called again after KillApplicationTimer: the existing timer object is reused,
    ''' and only its interval is reset to m_refreshFrequency before it starts.
    ''' </summary>
    Public Sub SetEventTimer()

        If m_QueueTimer Is Nothing Then                                         ' 11/27/2017
            m_QueueTimer = New COutlookTimer
            m_QueueTimer.CallerSection = "BeldeVo"
            m_QueueTimer.CallerFriendlyName = "Elneto Software Add-Ins Engine"
        End If
        m_QueueTimer.Interval = m_refreshFrequency
        m_QueueTimer.StartTimer()

    End Sub

    ''' <summary>
    ''' Stops the timer but keeps the object, so SetEventTimer restarts the same instance; it does
    ''' nothing if the timer was never created.
    ''' </summary>
    Public Function KillApplicationTimer() As Boolean

        If m_QueueTimer IsNot Nothing Then                                      ' 11/27/2017
            m_QueueTimer.StopTimer()
        End If

    End Function

#End Region

#Region " Private Subs and Functions "

    ''' <summary>
    ''' Each tick handles at most one queued event. It reads the head of m_listOfQueuedEvents and
    ''' hands it to the owning module's YSItemEvent, unless that module's subscription reports Busy,
    ''' in which case it only logs.
    ''' </summary>
    Private Sub m_QueueTimer_Tick() Handles m_QueueTimer.TimerTick
        Dim queuedEvent As New CQueuedEvent
        ' i is only a progress marker; its last value is shown in the error message to tell which
        ' step failed.
        Dim i As Integer

        On Error GoTo L0

#Region " If I am busy processing queue, exit, and try again next time "
        ' A tick that arrives while an earlier tick is still inside this handler returns here, so
        ' two ticks never dispatch at the same time.
        If m_ProcessingQueue Then
            Exit Sub
        Else
            m_ProcessingQueue = True
        End If
#End Region

#Region " Process one item from queue "
        If m_listOfQueuedEvents IsNot Nothing Then
            If m_listOfQueuedEvents.Count > 0 Then
                ' With work waiting, the fast interval is restored in case an idle tick had slowed
                ' the timer to 3000 ms.
                m_QueueTimer.Interval = m_refreshFrequency                              '8/6/2014

                i = 4
                Call m_listOfQueuedEvents.TryPeek(queuedEvent)

                i = 6
                If queuedEvent IsNot Nothing Then
                    i = 8
                    ' Only the head is looked at, so while its module is busy, queued events for
                    ' other modules behind it also wait.
                    If Not IsModuleBusy(queuedEvent) Then
                        i = 10

                        Call WriteToLog("QueueTimer.TimerOccurred", _
                                        "Processing one item from queue : ", _
                                        "Engine")

                        ' The folder ids passed on are those captured when ProcessEvent queued the
                        ' item, not ones read from the item's current parent.
                        queuedEvent.moduleAPI.YSItemEvent(queuedEvent.MyEventSelector, _
                                                          queuedEvent.MyItem, _
                                                          queuedEvent.Cancel, _
                                                          queuedEvent.folderEntryId, _
                                                          queuedEvent.folderStoreId)

                        i = 12
                    Else
                        Call WriteToLog("m_QueueTimer.TimerOccurred", _
                                        "Addin " & queuedEvent.theModuleName & " busy", _
                                        "Engine")

                    End If

                End If

            Else
                ' An empty queue slows polling to 3000 ms; a queue that is Nothing leaves the
                ' interval unchanged.
                m_QueueTimer.Interval = 3000
            End If
        End If
#End Region

        queuedEvent = Nothing
        ' The guard must be cleared on this exit: if it stayed true, every later tick would return
        ' at once and the queue would no longer be served.
        m_ProcessingQueue = False

        Exit Sub
L0:
        Call YSUtil_MsgBox("Error occurred at line " & i & "!  Reason: " & Err.Description, _
                           , _
                           "EventTimer.TimerOccurred")

        Err.Clear()
        ' The error path releases the guard too, for the same reason as the normal exit.
        m_ProcessingQueue = False
    End Sub

    ''' <summary>
    ''' Walks the subscribers from last to first and decides on the first subscription whose
    ''' subscriber RegistryName equals the event's module name. It returns True only when that
    ''' subscription's Status is exactly "Busy". Other subscriptions for the same module are not
    ''' consulted, and a module with no subscription counts as not busy.
    ''' </summary>
    Private Function IsModuleBusy(ByVal queuedEvent As CQueuedEvent) As Boolean
        Dim moduleName As String
        Dim thisSubscription As CSubscription

        '                                                               '7/18/2014 count can change right after this loop started
        For i As Integer = m_listOfSubscribers.Count - 1 To 0 Step -1     '8/9/2012    instead of 0 to num
            thisSubscription = m_listOfSubscribers.Item(i)
            moduleName = thisSubscription.Subscriber.RegistryName

            If queuedEvent.theModuleName = moduleName Then
                If thisSubscription.Status = "Busy" Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Scans every enabled ItemAdd subscription with FindFirstItem and FindNextItem and passes each
    ''' item through ProcessEvent as an ItemAdd event, so these items take the normal queue and
    ''' duplicate checks. It returns the number of items handed on. It returns 0 when a pass is
    ''' already running or when the error handler ends the pass, because the result is only assigned
    ''' at the end.
    ''' </summary>
    Public Function ProcessSubscriptions(olNamespace As Outlook.NameSpace) As Integer
        On Error GoTo L0

        Dim ProcessItemDummy As Boolean
        Dim thisSubscription As CSubscription
        Dim subscriberIndex As Integer
        Dim moduleName As String
        Dim i As Integer
        Dim count As Integer = 0
        Dim olItem As Object
        Dim haveItem As Boolean

        i = 2

        ' This is the re-entry guard: a call made while a pass is under way logs and leaves
        ' without scanning.
        If m_checkingSubscriptionsNow Then
            Call WriteToLog("ProcessSubscriptions", _
                            "Already processing subscriptions, exiting early", _
                            "Engine")

            Exit Function
        Else
            m_checkingSubscriptionsNow = True
        End If

        m_checkSubscriptionsAgain = False        ' 11/16/2014           '12/20/2011 always reset the flag to false when starting processing

        ' A For loop evaluates its bounds once, so the descending index runs from the count taken
        ' at the start down to 0.
        For subscriberIndex = m_listOfSubscribers.Count - 1 To 0 Step -1     '8/9/2012    instead of 0 to num
            i = 4
            thisSubscription = m_listOfSubscribers.Item(subscriberIndex)

            i = 6
            With thisSubscription.Subscriber
                i = 8
                moduleName = .RegistryName
            End With

            ' Module switch stored under the app title, section "ElnetoSoftware", key = module
            ' name. A missing setting defaults to True, so new modules are enabled.
            If GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", moduleName, True) Then

                i = 10
                If thisSubscription IsNot Nothing Then
                    ' Only ItemAdd subscriptions are scanned; subscriptions for other events are
                    ' passed over.
                    If thisSubscription.EventSelector = EventSelectors.EventSelectorType.ItemAdd Then

                        i = 12
                        olItem = thisSubscription.FindFirstItem(olNamespace)
                        i = 12
                        haveItem = False
                        If olItem IsNot Nothing Then
                            haveItem = True
                        End If

                        ' The item walk ends when FindNextItem returns Nothing or shutdown starts;
                        ' shutdown ends only this subscription's walk, and the For loop still
                        ' moves on to the remaining subscriptions.
                        While haveItem
                            i = 14
                            Call WriteToLog("ProcessSubscriptions", _
                                            "Processing event ItemsAdd with " & olItem.subject, _
                                            "Engine")

                            If OutlookTypeName(olItem) = "MailItem" Then
                                Call YSUtil_GetMD5FromStringConvertToGUID(thisSubscription.Subscriber.RegistryName + _
                                    thisSubscription.CurrentFolderEntryId + _
                                    olItem.subject + _
                                    olItem.ReceivedTime.ToString + _
                                    olItem.EntryId)
                            Else
                                Call YSUtil_GetMD5FromStringConvertToGUID(thisSubscription.Subscriber.RegistryName + _
                                    thisSubscription.CurrentFolderEntryId + _
                                    olItem.subject + _
                                    olItem.EntryId)
                            End If

                            ' ProcessItemDummy is passed as the Cancel argument and its value is
                            ' never read afterwards; ProcessEvent takes the folder ids from the
                            ' item's parent itself.
                            Call ProcessEvent(EventSelectors.EventSelectorType.ItemAdd, _
                                              olItem, _
                                              ProcessItemDummy, _
                                              thisSubscription.CurrentFolderEntryId)       ' 8/16/2012


                            count += 1
                            olItem = Nothing
                            i = 16
                            olItem = thisSubscription.FindNextItem(olNamespace)

                            If olItem Is Nothing Then
                                haveItem = False
                            ElseIf m_shuttingDown Then
                                haveItem = False
                            End If
                        End While
                    End If
                End If
            End If
            thisSubscription = Nothing

        Next

        ProcessSubscriptions = count

        m_checkingSubscriptionsNow = False

        Exit Function
' On error the whole pass is abandoned and the guard is cleared so the next call can run. The
' message names the module being handled when the error occurred.
L0:
        Call YSUtil_MsgBox("Error occurred at line " & i & ".  Reason: " & Err.Description, _
                           , _
                           "TimerEvent.ProcessSubscriptions (" & moduleName & ")")

        Err.Clear()
        m_checkingSubscriptionsNow = False


        olItem = Nothing
        thisSubscription = Nothing
    End Function

    ''' <summary>
    ''' Returns True at once when the item is not header-only. For a header-only item it requests a
    ''' download, then polls DownloadState while pumping messages. The wait ends on any state change
    ''' or once DateDiff reports more than 3 seconds, and the result is True only if the item then
    ''' is a full item.
    ''' </summary>
    Private Function WaitForDownload(ByVal olItem As Object, Optional ByVal sectionAndFunctionName As String = "") As Boolean
        ' March 2, 2016
        On Error GoTo L0
        WriteToLog("WaitForDownload", "Entering", "Engine")

        WaitForDownload = True

        Dim needToWait As Boolean
        Dim startTime As DateTime
        Const OL_HEADER_ONLY As Integer = 0
        Const OL_FULL_ITEM As Integer = 1
        Const OL_MARKED_FOR_DOWNLOAD As Integer = 2

        If olItem.DownloadState = OL_HEADER_ONLY Then
            WaitForDownload = False
            olItem.MarkForDownload = OL_MARKED_FOR_DOWNLOAD
            needToWait = True
            startTime = Now

            WriteToLog("WaitForDownload", "Waiting for download to occur", "Engine")
            Do While needToWait
                If olItem.DownloadState = OL_HEADER_ONLY Then                                 ' not yet complete
                    ' Math.Abs keeps the elapsed count positive if the system clock moves back
                    ' during the wait, so the limit still applies.
                    If CInt(Math.Abs(DateDiff(DateInterval.Second, startTime, Now))) > 3 Then  ' have we been waiting more than 3 sec, most likely error or item has been deleted
                        needToWait = False
                    End If
                Else                                                                    ' it is down, can be used
                    WriteToLog("WaitForDownload", "Item downloaded normally", "Engine")
                    needToWait = False
                End If
                ' Pumping messages lets other events, including timer ticks, be raised while this
                ' loop spins.
                System.Windows.Forms.Application.DoEvents()
            Loop

            If olItem.DownloadState = OL_FULL_ITEM Then
                WaitForDownload = True
            Else
                ' Any final state other than a full item, including one that is neither
                ' header-only nor full, reaches this message, and the function returns the False
                ' set above.
                Call YSUtil_MsgBox("Error occurred: Item not downloaded within allocated time for " & sectionAndFunctionName, _
                                   MsgBoxResult.Ok, _
                                   "EventTimer.WaitForDownload")
            End If
        End If

        WriteToLog("WaitForDownload", "Leaving: " & WaitForDownload, "Engine")

        Exit Function
' On error the function returns whatever was last assigned: True if the failure came before the
' header-only check, False after it.
L0:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, _
                           MsgBoxResult.Ok, _
                           "EventTimer.WaitForDownload")
        Err.Clear()

    End Function


    ''' <summary>
    ''' Sends one Outlook event to each enabled subscription, highest index first. ItemAdd events
    ''' for ordinary items are queued for the timer when the item's folder is on the subscription's
    ''' list. All other events call the module's YSItemEvent directly unless OkToProcess reports a
    ''' duplicate. The loop stops early on shutdown, on any error, or once Cancel is true.
    ''' </summary>
    Public Sub ProcessEvent(EventSelector As EventSelectors.EventSelectorType, _
                            olItem As Object, _
                            Optional ByRef Cancel As Boolean = False, _
                            Optional ByVal olFolderEntryId As String = "")

        ' Called by each of the events (ItemsAdd, etc.)
        ' April 20, 2016    Send folderEntryId and folderStoreId to the module.
        On Error GoTo L0

        Dim thisSubscription As CSubscription
        Dim olNamespace As Outlook.NameSpace
        Dim subscriberIndex As Integer

        Dim folderEntryId As String = ""
        Dim folderStoreId As String = ""
        Dim i As Integer = 2
        Dim Subscriber As IModuleAPI
        Dim moduleName, fullFolderName As String

        ' The item's session is passed to IsOnList, which uses it with the folder ids.
        olNamespace = olItem.Session

        Call WriteToLog("ProcessEvent", _
                        "Processing event " & EventSelector.ToString & _
                        " for " & OutlookTypeName(olItem), _
                        "Engine")

        Call WriteToLog("ProcessEvent", _
                        "Processing this event for " & m_listOfSubscribers.Count & " subscriptions", _
                        "Engine")

        For subscriberIndex = m_listOfSubscribers.Count - 1 To 0 Step -1     '8/9/2012    instead of 0 to num
            ' Shutdown is checked twice per iteration, before and after reading the per-module
            ' setting.
            If m_shuttingDown Then Exit For

            i = 4
            fullFolderName = ""
            thisSubscription = m_listOfSubscribers.Item(subscriberIndex)

            i = 6
            Subscriber = thisSubscription.Subscriber
            i = 8
            moduleName = Subscriber.RegistryName

            ' This is the same per-module switch as in ProcessSubscriptions; a disabled module is
            ' skipped without any change to Cancel.
            If GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", moduleName, True) Then

                i = 10
                If m_shuttingDown Then Exit For


                ' This test depends only on the event and the item, so every iteration of one call
                ' takes the same side. As a result, folderEntryId and folderStoreId stay empty
                ' whenever the Else side runs.
                If EventSelector = EventSelectors.EventSelectorType.ItemAdd And _
                   olItem.Class <> Outlook.OlObjectClass.olExplorer And _
                   olItem.Class <> Outlook.OlObjectClass.olStorageItem And _
                   olItem.Class <> Outlook.OlObjectClass.olJournal Then

                    ' When the parent is not a folder the ids stay empty, and IsOnList is asked
                    ' about the empty ids.
                    If olItem.Parent.Class = Outlook.OlObjectClass.olFolder Then
                        i = 12
                        Dim olFolder As Outlook.Folder = olItem.Parent
                        folderEntryId = olFolder.entryID
                        folderStoreId = olFolder.storeID
                        fullFolderName = olFolder.FolderPath
                    End If

                    Dim isOnList As Boolean = thisSubscription.IsOnList(folderEntryId, folderStoreId, olNamespace)

                    i = 14
                    If isOnList Then
                        Call WriteToLog("ProcessEvent", _
                                        "Event " & EventSelector.ToString & " for " & Subscriber.FriendlyName & _
                                            " for folder '" & fullFolderName & "'", _
                                        "Engine")

                        Call WriteToLog("ProcessEvent", _
                                        "Subject: " & olItem.Subject, _
                                        "Engine")

                        Dim queuedEvent As New CQueuedEvent
                        queuedEvent.MyItem = olItem
                        queuedEvent.MyFolderEntryId = folderEntryId
                        queuedEvent.MyEventSelector = EventSelector
                        queuedEvent.Subject = olItem.subject
                        queuedEvent.Status = "Queued"
                        queuedEvent.theModuleName = moduleName
                        queuedEvent.folderEntryId = folderEntryId
                        queuedEvent.folderStoreId = folderStoreId
                        queuedEvent.Cancel = Cancel
                        queuedEvent.moduleAPI = Subscriber

                        i = 16
                        ' The GUID includes the module name and folder id, so one mail seen by two
                        ' modules gets two GUIDs and is queued once for each. For mail the
                        ' received time is part of it too, so the same subject and entry id with a
                        ' different received time give a new GUID.
                        If OutlookTypeName(olItem) = "MailItem" Then
                            queuedEvent.ReceivedTime = olItem.ReceivedTime
                            queuedEvent.EmailGUID = YSUtil_GetMD5FromStringConvertToGUID(moduleName + _
                                                                                         folderEntryId + _
                                                                                         olItem.subject + _
                                                                                         olItem.ReceivedTime.ToString + _
                                                                                         olItem.EntryId)
                        Else
                            queuedEvent.EmailGUID = YSUtil_GetMD5FromStringConvertToGUID(moduleName + _
                                                                                         folderEntryId + _
                                                                                         olItem.subject + _
                                                                                         olItem.EntryId)
                        End If

                        ' A GUID already in the list means this module already has this item
                        ' recorded, so a repeated ItemAdd is only logged and dropped.
                        If m_listOfQueuedGuids.Contains(queuedEvent.EmailGUID) Then
                            Call WriteToLog("ProcessEvent ", _
                                            "Email has not been Queued: " & _
                                            "; Subject: '" & olItem.subject & "'", _
                                            "Engine")
                        Else
                            i = 18
                            ' The queue and the GUID list are updated together; the GUID is what
                            ' this check and OkToProcess look for later.
                            m_listOfQueuedEvents.Enqueue(queuedEvent)
                            m_listOfQueuedGuids.Add(queuedEvent.EmailGUID)
                        End If
                        queuedEvent = Nothing
                    Else
                        Call WriteToLog("ProcessEvent", _
                                        "Event " & EventSelector.ToString & " for " & Subscriber.FriendlyName & _
                                            " email not found for folder '" & fullFolderName & "'", _
                                        "Engine")
                    End If
                Else
                    i = 20
                    ' On this side the module is called synchronously inside the event, with the
                    ' empty folder ids noted above.
                    If OkToProcess(EventSelector, _
                                   Subscriber.RegistryName, _
                                   olItem, _
                                   folderEntryId, _
                                   folderStoreId) Then

                        i = 22
                        If olItem.Class = Outlook.OlObjectClass.olExplorer Then
                            Call WriteToLog("ProcessEvent", _
                                            "Processing Event " & EventSelector.ToString & " with Explorer " & olItem.Caption, _
                                            "Engine")
                        Else
                            Call WriteToLog("ProcessEvent", _
                                            "Processing Event " & EventSelector.ToString & " with " & olItem.Subject, _
                                            "Engine")
                        End If


                        Subscriber.YSItemEvent(EventSelector, _
                                              olItem, _
                                              Cancel, _
                                              folderEntryId, _
                                              folderStoreId)

                    Else
                        i = 24
                        Call WriteToLog("ProcessEvent", _
                                        "Duplicate " & EventSelector.ToString & " detected for email with subject: " & olItem.Subject, _
                                        "Engine")

                        ' Only an ItemChange is cancelled when it is a duplicate; other duplicates
                        ' are just logged. Setting Cancel also ends the subscriber loop below, so
                        ' later subscribers do not see the event.
                        If EventSelector = EventSelectors.EventSelectorType.ItemChange Then
                            Cancel = True                                   ' 2/8/2017    If event is duplicate do not process it.
                        End If
                    End If
                End If
                Subscriber = Nothing
                thisSubscription = Nothing

                ' Cancel may have been set by a module's YSItemEvent, by the duplicate check, or
                ' by the caller; once it is true, no further subscriber is visited.
                If Cancel Then Exit For ' 8/23/2013
            End If
        Next

        olNamespace = Nothing
        Exit Sub
' An error abandons the whole loop, so subscribers not yet visited miss this event.
L0:
        Call YSUtil_MsgBox("Error occurred at line " & i & ". Class = " & OutlookTypeName(olItem) & " Reason: " & Err.Description, _
                           , _
                           "TimerEvent.ProcessEvent (" & moduleName & ")")

        Err.Clear()

        Subscriber = Nothing
        thisSubscription = Nothing
    End Sub

    ''' <summary>
    ''' Returns False only when the item's GUID is already in m_listOfQueuedGuids. Explorer objects
    ''' always pass, because they are accepted before any subject or entry id is read. An error also
    ''' leaves the result True, since that value is assigned first.
    ''' </summary>
    Private Function OkToProcess(ByVal currentEventSelector As EventSelectors.EventSelectorType, _
                                 ByVal currentModuleName As String, _
                                 ByVal currentItem As Object, _
                                 Optional ByVal currentFolderEntryId As String = "", _
                                 Optional ByVal currentFolderStoreId As String = "") As Boolean

        On Error GoTo L0

        OkToProcess = True

        If OutlookTypeName(currentItem) = "Explorer" Then
            Exit Function
        End If

        ' The hash is made as ProcessEvent makes it when queuing, with the received time for mail
        ' items.
        Dim emailGUID As Guid = YSUtil_GetMD5FromStringConvertToGUID(currentModuleName + _
                                                                     currentFolderEntryId + _
                                                                       currentItem.subject + _
                                                                       If(OutlookTypeName(currentItem) = "MailItem", currentItem.ReceivedTime.ToString, "") + _
                                                                       currentItem.EntryId)


        If m_listOfQueuedGuids.Contains(emailGUID) Then

            Call WriteToLog("OkToProcess", _
                            currentModuleName & " has already processed event " & currentEventSelector.ToString & " for : '" & currentItem.Subject & "'", _
                            "Engine")

            OkToProcess = False
        End If

        Exit Function
L0:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, _
                           , _
                           "ElnetoSoftware.OkToProcess")
    End Function

    ''' <summary>
    ''' Saves the item to a temporary .msg file and deletes the file straight away; the file's
    ''' content is not used. The result is True in every case, including a failed save, because
    ''' nothing changes the value assigned first.
    ''' </summary>
    Public Function DownloadIMAPItem(ByVal olItem As Object) As Boolean
        ' Added 3/2/2016

        On Error GoTo L0

        DownloadIMAPItem = True

        Dim msgFileName As String = YSUtil_GetTempFileName("TEMP")      ' create temporary file with .tmp extension

        ' For example, a name ending in abc.tmp becomes abc.msg, giving the file the extension
        ' that matches the olMSGUnicode format.
        msgFileName = msgFileName.Replace(".tmp", ".msg")

        olItem.SaveAs(msgFileName, Outlook.OlSaveAsType.olMSGUnicode)

        ' Newly Added on 11/13/2015
        MyDeleteFile(msgFileName)

        Exit Function
L0:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, _
                           MsgBoxResult.Ok, _
                           "EventTimer.DownloadIMAPItem")

        Err.Clear()

    End Function


    ''' <summary>
    ''' Deletes on a best-effort basis: errors are ignored and cleared, and a file still present
    ''' afterwards is only logged, so the caller is never stopped by a failed delete.
    ''' </summary>
    Private Function MyDeleteFile(ByVal myFileName As String) As Boolean

        ' Created 11/9/2015
        On Error Resume Next

        If My.Computer.FileSystem.FileExists(myFileName) Then
            My.Computer.FileSystem.DeleteFile(myFileName)

            Err.Clear() ' Added 3/7/2016
            If My.Computer.FileSystem.FileExists(myFileName) Then
                WriteToLog("MyDeleteFile", "Failed to remove " & myFileName, "Engine")
            End If

        End If

    End Function


    ''' <summary>
    ''' Logs an item's message class, or for a StorageItem its TypeName, then its subject, with the
    ''' folder name and the flag. i starts at 142 and serves only as a marker shown by the error
    ''' handler.
    ''' </summary>
    Private Sub ProtectedWriteToLog(ByVal olItem As Object, _
                                    ByVal sourceIt As Boolean, _
                                    ByVal olFolderName As String)

        On Error GoTo L0
        Dim i As Integer = 142

        If OutlookTypeName(olItem) = "StorageItem" Then
            Call WriteToLog("ProtectedWriteToLog", _
                     "Type: " & TypeName(olItem) & vbCrLf & _
                     "In folder: " & olFolderName & " => " & CStr(sourceIt), _
                     "Engine")
        Else
            Call WriteToLog("ProtectedWriteToLog", _
                            "MessageClass: " & olItem.MessageClass & vbCrLf & _
                            "In folder: " & _
                            olFolderName & " => " & CStr(sourceIt), _
                            "Engine")
        End If

        i = 143
        ' Mail items also log their received time; every other class logs the subject and folder
        ' only.
        If olItem.Class = Outlook.OlObjectClass.olMail Then
            i = 144
            Call WriteToLog("ProtectedWriteToLog", _
                            "Found Item with subject: " & olItem.subject & vbCrLf & _
                            "With Received Time: " & olItem.ReceivedTime & vbCrLf & _
                            "In folder: " & olFolderName & " => " & CStr(sourceIt), _
                            "Engine")
        Else
            i = 146

            Call WriteToLog("ProtectedWriteToLog", _
                            "Found Item with subject: " & olItem.subject & vbCrLf & _
                            "In folder: " & olFolderName & " => " & CStr(sourceIt), _
                            "Engine")
        End If

        Exit Sub
L0:
        Call YSUtil_MsgBox("Error occurred at line " & i & ".  Reason: " & Err.Description, _
                           , _
                           "TimerEvent.ProtectedWriteToLog")

        Err.Clear()
    End Sub

    ''' <summary>
    ''' Every log entry in this module goes through here; each call creates a new CLog and passes
    ''' the module name, title and message to SaveMessage, with "Engine" as the default module name.
    ''' </summary>
    Private Sub WriteToLog(ByVal title As String, ByVal msg As String, Optional ByVal moduleName As String = "Engine")
        Dim theLog As New CLog
        theLog.SaveMessage(moduleName, title, msg, False)
    End Sub

#End Region

End Module
