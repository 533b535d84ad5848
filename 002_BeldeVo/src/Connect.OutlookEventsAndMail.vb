' Receives Outlook, folder and Redemption store events, filters them, and forwards the ones that
' matter to EventTimer through ItemEvent. It also implements engine API calls for add-ins: listing
' add-in versions, sending an email, and pressing Send/Receive. Store and shared-folder handlers
' turn a raw entry ID into an Outlook item and pass it on as an olItemAdd event. ItemEvent keeps
' the last entry ID and selector it queued so it can drop an immediate repeat. Most methods catch
' their own errors and show them in a message box, so a failure does not reach Outlook. Several
' routines set a lineNumber marker as they go, and the error text reports the last marker reached.
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports Redemption
Imports System.Runtime.InteropServices
Imports XDMessaging.Lite
Imports ElnetoShared.CYSUtil
Imports ElnetoShared.CExtendedMAPIProperties
Imports ElnetoTimers
Imports ElnetoShared
Imports System.Runtime.Versioning
Imports ElnetoInterfaceEngine

Partial Public Class Connect

#Region "Outlook-Specific Functions"


#Region "Close Outlook"

    ''' <summary>
    ''' Logs off the MAPI session before quitting Outlook. Returns True on success. On error it
    ''' shows a message and leaves through Exit Function without setting a value, so the result is
    ''' False.
    ''' </summary>
    Private Function ExitOutlook() As Boolean
        On Error GoTo CatchException

        Dim nsTemp As Outlook.NameSpace

        nsTemp = m_olApp.GetNamespace("MAPI")
        WriteToLog("ExitOutlook", "Closing Outlook windows", "Engine")
        nsTemp.Logoff()
        ' The cast to _Application is the usual interop way to reach the Quit method, because on
        ' Application it clashes with the Quit event.
        CType(m_olApp, Outlook._Application).Quit()

        Return True

' The error path returns the default value False.
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.ExitOutlook")
        Exit Function
    End Function

#End Region

#Region "m_olApp Events"

    ''' <summary>
    ''' Reminders skip the add, change and remove branch in ItemEvent and go straight to EventTimer.
    ''' Cancel is fixed at False.
    ''' </summary>
    Private Sub m_olApp_Reminder(ByVal Item As Object) Handles m_olApp.Reminder
        ItemEvent(EventSelectors.EventSelectorType.olItemReminder, Item, False)
    End Sub

    ''' <summary>
    ''' Cancel is ByRef both here and in ItemEvent, so a value set further down the chain can reach
    ''' Outlook and stop the send.
    ''' </summary>
    Private Sub m_olApp_ItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Handles m_olApp.ItemSend
        ItemEvent(EventSelectors.EventSelectorType.olItemSend, Item, Cancel)
    End Sub

#End Region

#Region "Folder Events"

    ''' <summary>
    ''' Any folder add, change or removal writes the string "True" to both cache-flush settings
    ''' under the application title. Nothing in this class clears them.
    ''' </summary>
    Private Sub m_olFolders_FolderAdd(ByVal Folder As Outlook.MAPIFolder) Handles m_olFolders.FolderAdd
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCache", CStr(True))
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCacheSIO", CStr(True))
    End Sub

    Private Sub m_olFolders_FolderChange(ByVal Folder As Outlook.MAPIFolder) Handles m_olFolders.FolderChange
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCache", CStr(True))
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCacheSIO", CStr(True))
    End Sub

    Private Sub m_olFolders_FolderRemove() Handles m_olFolders.FolderRemove
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCache", CStr(True))
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "FlushOutlookFolderCacheSIO", CStr(True))
    End Sub

#End Region

#Region "m_rdoStore Events"

    ''' <summary>
    ''' Runs for items created anywhere in the default store. Only items whose parent folder the
    ''' user has mapped become add events.
    ''' </summary>
    Private Sub m_rdoStore_OnMessageCreatedEx(ByVal EntryID As String, ByVal ParentEntryID As String) Handles m_rdoStore.OnMessageCreatedEx
        On Error GoTo CatchException

        ' The folder is checked before fetching the item, so items created in unmapped folders
        ' cost no item lookup.
        If Not IsWatchedFolder(ParentEntryID) Then Exit Sub

        WriteToLog("OnMessageCreatedEx", "New item created in default store", "Engine")

        ' GetOutlookItem returns Nothing rather than raising when the item cannot be found, so
        ' this case is skipped without an error.
        Dim olItem As Object = GetOutlookItem(EntryID, ParentEntryID)
        If Not olItem Is Nothing Then
            WriteToLog("OnMessageCreatedEx", "New item: " & olItem.subject, "Engine")
            ItemEvent(EventSelectors.EventSelectorType.olItemAdd, olItem, False, ParentEntryID)
        End If

        olItem = Nothing

        Exit Sub

CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "OnMessageCreatedEx")
        Exit Sub
    End Sub

    ''' <summary>
    ''' A move into a watched folder counts as a new arrival there, so it is queued as olItemAdd.
    ''' Moves into unmapped folders are only logged.
    ''' </summary>
    Private Sub m_rdoStore_OnMessageMoved3(ByVal EntryID As String, ByVal OldParentEntryId As String, ByVal NewParentEntryID As String, ByVal OldEntryID As String) Handles m_rdoStore.OnMessageMoved3
        On Error GoTo CatchException

        WriteToLog("OnMessageMovedEx", "Item moved in default store", "Engine")

        ' Only the destination folder is tested. Whether the item came from a watched folder plays
        ' no part.
        If IsWatchedFolder(NewParentEntryID) Then
            Dim rdoFolder As RDOFolder2 = m_rdoStore.Session.GetFolderFromID(NewParentEntryID)
            WriteToLog("OnMessageMovedEx", "Item moved to " & rdoFolder.FolderPath, "Engine")
            Dim olItem As Object = GetOutlookItem(EntryID, NewParentEntryID)
            If Not olItem Is Nothing Then
                WriteToLog("OnMessageMovedEx", "Item moved: " & olItem.subject, "Engine")
                ItemEvent(EventSelectors.EventSelectorType.olItemAdd, olItem, False, NewParentEntryID)
            Else
                WriteToLog("OnMessageMovedEx", "Error: could not obtain item", "Engine")
            End If
            olItem = Nothing
            rdoFolder = Nothing
        Else
            WriteToLog("OnMessageMovedEx", "Item moved to a non-mapped folder", "Engine")
        End If

        Exit Sub

CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "OnMessageMovedEx")
        Exit Sub
    End Sub

#End Region

#Region "m_rdoSharedItems Events"

    ''' <summary>
    ''' One handler serves all ten shared-folder item collections. The folder is read from the
    ''' item's parent, so each collection reports the folder it belongs to.
    ''' </summary>
    Private Sub m_rdoSharedItems_ItemAdd(ByVal Item As RDOMail) Handles m_rdoSharedItems1.ItemAdd, m_rdoSharedItems2.ItemAdd, m_rdoSharedItems3.ItemAdd, m_rdoSharedItems4.ItemAdd, m_rdoSharedItems5.ItemAdd, m_rdoSharedItems6.ItemAdd, m_rdoSharedItems7.ItemAdd, m_rdoSharedItems8.ItemAdd, m_rdoSharedItems9.ItemAdd, m_rdoSharedItems10.ItemAdd
        On Error GoTo CatchException

        Dim rdoFolder As RDOFolder2 = Item.Parent
        Dim itemEntryId As String = Item.EntryID
        Dim strBoxEntryId As String = rdoFolder.EntryID
        Dim strBoxStoreId As String = rdoFolder.StoreID

        ' The Redemption item is mapped to an Outlook object-model item using its entry ID plus
        ' the store ID of its folder. Without the store ID, items in non-default stores may not
        ' resolve.
        Dim olItem As Object = m_olApp.GetNamespace("MAPI").GetItemFromID(itemEntryId, strBoxStoreId)
        If olItem Is Nothing Then
            YSUtil_MsgBox("Error occurred.  Could not obtain olItem reference.", MsgBoxStyle.OkOnly, "ElnetoSoftware.SharedItems_ItemAdd")
            Exit Sub
        End If

        WriteToLog("SharedItems_ItemsAdd", "ItemAdd event received in non default folder " & rdoFolder.FolderPath, "Engine")

        ' DownloadIMAPItem runs before the event is queued, so that step is finished before
        ' EventTimer sees the item.
        EventTimer.DownloadIMAPItem(olItem)
        ItemEvent(EventSelectors.EventSelectorType.olItemAdd, olItem, False, strBoxEntryId)

        olItem = Nothing
        rdoFolder = Nothing

        Exit Sub

CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.SharedItems_ItemAdd")
        Exit Sub
    End Sub

#End Region

#End Region

#Region "Outlook-Specific Public Methods.  These routines are often shared with OutlookShared and ModuleEngine.vb"

    ''' <summary>
    ''' Returns Nothing when neither lookup succeeds. On Error Resume Next keeps a failing
    ''' GetItemFromID from raising. The assignment is then skipped and olItem stays Nothing, which
    ''' triggers the second attempt.
    ''' </summary>
    Private Function GetOutlookItem(ByVal itemEntryId As String, Optional ByVal itemStoreId As String = "") As Object
        On Error Resume Next

        Dim nsTemp As Outlook.NameSpace = m_olApp.Session

        'first, try using itemEntryId only to obtain the Outlook item
        Dim olItem As Object = nsTemp.GetItemFromID(itemEntryId)

        'second, if that doesn't work, try using both itemEntryId and itemStoreId to get Outlook item
        If olItem Is Nothing Then olItem = nsTemp.GetItemFromID(itemEntryId, itemStoreId)

        ' The return value is set before the local is cleared, so clearing olItem afterwards does
        ' not affect what the caller receives.
        GetOutlookItem = olItem

        nsTemp = Nothing
        olItem = Nothing

        Exit Function
    End Function

    ''' <summary>
    ''' Returns True only if some non-Nothing entry in m_listOfMappedFolders refers to the same
    ''' folder. A Nothing list gives False. An error shows a message and also returns False.
    ''' </summary>
    Private Function IsWatchedFolder(ByVal folderEntryId As String) As Boolean
        'checks to see if the subject folder has been mapped by the user
        On Error GoTo CatchException

        IsWatchedFolder = False

        Dim i As Integer
        Dim cfTemp As CFolder
        Dim strBoxEntryId As String
        ' lineNumber is a step marker that appears in the error message. It is not a source line
        ' number.
        Dim lineNumber As Integer = 4

        Dim ns As Outlook.NameSpace = m_olApp.GetNamespace("MAPI")

        If Not m_listOfMappedFolders Is Nothing Then
            lineNumber = 6
            For i = 0 To m_listOfMappedFolders.Count - 1
                lineNumber = 8
                cfTemp = m_listOfMappedFolders.Item(i)
                lineNumber = 10
                If Not cfTemp Is Nothing Then
                    lineNumber = 12
                    strBoxEntryId = cfTemp.EntryId
                    lineNumber = 14
                    ' CompareEntryIDs is used instead of string equality because two different
                    ' entry ID strings can identify the same MAPI object. The loop stops at the
                    ' first match.
                    If ns.CompareEntryIDs(folderEntryId, strBoxEntryId) = True Then
                        IsWatchedFolder = True
                        Exit For
                    End If
                End If
                cfTemp = Nothing
            Next i
            cfTemp = Nothing
        End If

        ns = Nothing

        Exit Function

CatchException:
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ElnetoSoftware.IsWatchedFolder")
        Exit Function
    End Function

    ''' <summary>
    ''' The single entry point that sends item events to EventTimer. Add, change and remove go
    ''' through duplicate suppression. Every other selector, such as send or reminder, is passed on
    ''' directly. olFolderEntryId is accepted but not forwarded: ProcessEvent always gets "".
    ''' </summary>
    Public Sub ItemEvent(ByVal EventSelector As EventSelectors.EventSelectorType, ByVal olItem As Object, Optional ByRef Cancel As Boolean = False, Optional ByVal olFolderEntryId As String = "")
        On Error GoTo CatchException

        Dim strEntryId As String
        Dim lineNumber As Integer = 2

        ' Once shutdown has started, events are dropped instead of being queued.
        If m_shuttingDown Then Exit Sub

        ' Or rather than OrElse is used, but each part is a plain comparison, so evaluating all
        ' three has no side effects.
        If EventSelector = EventSelectors.EventSelectorType.olItemAdd Or EventSelector = EventSelectors.EventSelectorType.olItemChange Or EventSelector = EventSelectors.EventSelectorType.olItemRemove Then
            strEntryId = olItem.EntryId
            ' Only olItemAdd events with a non-empty entry ID continue. Change and remove events,
            ' and adds for items with no entry ID yet, return here silently.
            If Not (strEntryId <> "" And EventSelector = EventSelectors.EventSelectorType.olItemAdd) Then Exit Sub

            ' Duplicate suppression looks back only one event. For example, adds for items A, A,
            ' B, A queue A, B, A: only the second A is dropped, because it matches the stored
            ' pair.
            If strEntryId = m_lastOlItemEntryId And EventSelector = m_lastEventSelector Then
                WriteToLog("ItemEvent", "Duplicate event detected for '" & olItem.subject & "'", "Engine")
                WriteToLog("ItemEvent", "Duplicate event info A: " & EventSelector.ToString() & " for " & strEntryId, "Engine")
                WriteToLog("ItemEvent", "Duplicate event info B: " & m_lastEventSelector.ToString() & " for " & m_lastOlItemEntryId, "Engine")
                m_lastOlItemEntryId = strEntryId
                m_lastEventSelector = EventSelector
                Exit Sub
            End If

            ' The pair is recorded before ProcessEvent runs. If processing fails, a repeat of the
            ' same event is still treated as a duplicate.
            m_lastOlItemEntryId = strEntryId
            m_lastEventSelector = EventSelector
            lineNumber = 4
            WriteToLog("ItemEvent", "Queueing new event: " & EventSelector.ToString() & "; Subject: '" & olItem.subject & "'", "Engine")
            lineNumber = 6
            EventTimer.ProcessEvent(EventSelector, olItem, Cancel, "")
            lineNumber = 10
            Exit Sub
        End If

        lineNumber = 20
        ' Non-item selectors such as olItemSend bypass duplicate tracking and leave the stored
        ' pair unchanged.
        EventTimer.ProcessEvent(EventSelector, olItem, Cancel, "")

        Exit Sub

CatchException:
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ElnetoSoftware.ItemEvent")
    End Sub

#End Region

#Region "Local Utility Functions"

    ''' <summary>
    ''' Polls shared-folder subscriptions on each tick. A tick is skipped entirely while any queued
    ''' event is pending.
    ''' </summary>
    Private Sub m_timer_Elapsed() Handles m_timer.TimerTick
        On Error GoTo CatchException

        ' The Count is used as a Boolean, so any nonzero count exits. The timer was not stopped in
        ' that case, so it keeps ticking.
        If Not m_listOfQueuedEvents Is Nothing Then
            If m_listOfQueuedEvents.Count Then Exit Sub
        End If

        ' The timer is stopped during ProcessSubscriptions so a slow pass cannot overlap with the
        ' next tick.
        m_timer.StopTimer()

        Dim intCount As Integer = EventTimer.ProcessSubscriptions(m_olApp.GetNamespace("MAPI"))
        If intCount > 0 Then
            WriteToLog("SharedFoldersTimers", "Processed " & intCount & " items", "Engine")
        End If

        m_timer.StartTimer()

        Exit Sub

CatchException:
        ' The timer is restarted before the message box, so polling resumes even while the error
        ' dialog is open.
        m_timer.StartTimer()
        YSUtil_MsgBox("Error occurred:  Reason: " & Err.Description, , "ElnetoSoftware.m_timer_Elapsed")
        Exit Sub
    End Sub

#End Region

#Region "Protected Interface (Engine API).  These routine are accessible by Add-Ins"

    ''' <summary>
    ''' Builds a text block of add-in name, user, optional key and version. With an empty
    ''' RegistryName it covers every module; otherwise it covers only modules whose RegistryName
    ''' matches. Each entry ends with an extra vbCrLf, so entries are separated by a blank line. On
    ''' error it returns Nothing.
    ''' </summary>
    Private Function IEngineAPI_YSGetVersion(Optional ByRef RegistryName As String = "", Optional ByRef IncludeKeys As Boolean = False) As String Implements IEngineAPI.YSGetVersion
        On Error GoTo CatchException

        Dim i As Integer
        Dim cmrTemp As CModuleRecord
        Dim strLine As String = ""
        Dim strList As String = ""
        Dim strUserTemp As String
        Dim strUserLast As String = ""
        Dim strUserBackup As String
        Dim strRegName As String
        Dim lineNumber As Integer = 2

        ' Only this branch tries fallback user names. The filtered branch below simply shows "(Not
        ' Registered)".
        If RegistryName = "" Then
            lineNumber = 4
            For i = 0 To m_listOfAllModules.Count - 1
                lineNumber = 6
                cmrTemp = m_listOfAllModules(i)
                lineNumber = 8
                strUserTemp = ""
                If cmrTemp.ModuleInstance.User = "" Then
                    'possibly an old add-in with registered license key...add the unregistered user name
                    strRegName = cmrTemp.ModuleInstance.RegistryName
                    WriteToLog("YSGetVersion", "User not registered for " & strRegName, "Engine")
                    ' "Not Found" is a sentinel default that separates a missing stored name from
                    ' a stored one.
                    strUserBackup = GetSetting(strRegName, strRegName, "UserName", "Not Found")
                    If strUserBackup <> "Not Found" Then
                        WriteToLog("YSGetVersion", "Using old user name of " & strUserBackup, "Engine")
                        strUserTemp = strUserBackup
                    ElseIf strUserLast <> "" Then
                        'if user name was not registered while using last add-in, use the last user name that was used
                        WriteToLog("YSGetVersion", "Using prev user name of " & strUserLast, "Engine")
                        strUserTemp = strUserLast
                    End If
                    ' The fallback order is: stored UserName, then the last fallback name used by
                    ' an earlier module, then the profile's SMTP address. For example, if module 1
                    ' has a stored name and module 2 has none, module 2 shows module 1's name.
                    ' Module order therefore matters.
                    If strUserTemp = "" Then
                        'if still not found, user the user name of the Outlook profile in use
                        If m_currentUserSMTPAddress = "" Then
                            ' The SMTP address is looked up once and cached in
                            ' m_currentUserSMTPAddress for later modules and later calls.
                            Dim cExt As CExtendedMAPIProperties = New CExtendedMAPIProperties
                            m_currentUserSMTPAddress = cExt.GetCurrentUserSMTPAddress(m_olApp)
                            cExt = Nothing
                        End If
                        ' The SMTP fallback is not copied into strUserLast. Only names found in
                        ' settings or carried from earlier modules are passed on.
                        strUserTemp = m_currentUserSMTPAddress
                    Else
                        'store last good user name value that was used
                        strUserLast = strUserTemp
                    End If
                Else
                    'user is registered for this add-in
                    strUserTemp = cmrTemp.ModuleInstance.User
                End If
                lineNumber = 10
                ' Keys appear only when the caller asks for them. The two formats differ only by
                ' the Key line.
                If IncludeKeys Then
                    strLine = "Add-In: " & cmrTemp.ModuleInstance.FriendlyName & vbCrLf & "User: " & strUserTemp & vbCrLf & "Key: " & cmrTemp.ModuleInstance.Key & vbCrLf & "Version: " & cmrTemp.ModuleInstance.Version & vbCrLf
                Else
                    strLine = "Add-In: " & cmrTemp.ModuleInstance.FriendlyName & vbCrLf & "User: " & strUserTemp & vbCrLf & "Version: " & cmrTemp.ModuleInstance.Version & vbCrLf
                End If
                lineNumber = 12
                ' Text is built by repeated concatenation, so the cost grows with the number of
                ' modules.
                strList = strList & strLine & vbCrLf
                cmrTemp = Nothing
            Next i
        Else
            ' The filter is applied inside the loop, so several modules sharing one RegistryName
            ' each add an entry.
            lineNumber = 14
            For i = 0 To m_listOfAllModules.Count - 1
                lineNumber = 16
                cmrTemp = m_listOfAllModules(i)
                lineNumber = 18
                If cmrTemp.ModuleInstance.User = "" Then
                    strUserTemp = "(Not Registered)"
                Else
                    strUserTemp = cmrTemp.ModuleInstance.User
                End If
                lineNumber = 20
                If cmrTemp.ModuleInstance.RegistryName = RegistryName Then
                    lineNumber = 22
                    If IncludeKeys Then
                        strLine = "Add-In: " & cmrTemp.ModuleInstance.FriendlyName & vbCrLf & "User: " & strUserTemp & vbCrLf & "Key: " & cmrTemp.ModuleInstance.Key & vbCrLf & "Version: " & cmrTemp.ModuleInstance.Version & vbCrLf
                    Else
                        strLine = "Add-In: " & cmrTemp.ModuleInstance.FriendlyName & vbCrLf & "User: " & strUserTemp & vbCrLf & "Version: " & cmrTemp.ModuleInstance.Version & vbCrLf
                    End If
                    strList = strList & strLine & vbCrLf
                End If
                cmrTemp = Nothing
            Next i
        End If

        ' Returned directly, so the error label below is reached only through On Error.
        Return strList

CatchException:
        ' The function leaves without assigning a result, so the caller receives Nothing.
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ElnetoSoftware.GetVersions")
        Exit Function
    End Function

    Private Sub IEngineAPI_YSShowSpecificProp(ByRef moduleRegistryName As String)
        ' no code needed
    End Sub

    ''' <summary>
    ''' Returns 0 after Send or Display, or -1 after any error. The item is created in Outlook but
    ''' filled and sent through the object created from "SSOutlook.SSSafeMailItem", which wraps it.
    ''' </summary>
    Private Function IEngineAPI_YSSendEmail(ByRef emailTo As String, ByRef emailSubject As String, ByRef emailBody As String) As Integer Implements IEngineAPI.YSSendEmail
        On Error GoTo CatchException

        WriteToLog("SendEmail", "Preparing to send email", "Engine")

        Dim olItem As Outlook.MailItem = m_olApp.CreateItem(OlItemType.olMailItem)

        Dim lineNumber As Integer = 2
        Dim comObject As Object
        Dim i As Integer
        Dim lngPosThis As Integer
        Dim lngPosNext As Integer
        Dim Recipients As Object
        Dim strName As String
        Dim recipient As Object

        ' m_sendWithHighImportance is a one-shot flag. It is cleared here, so it affects only the
        ' next email.
        If m_sendWithHighImportance Then
            WriteToLog("SendEmail", "Preparing to send email with high importance", "Engine")
            olItem.Importance = Outlook.OlImportance.olImportanceHigh
            m_sendWithHighImportance = False
        End If

        lineNumber = 4
        ' The wrapper object's Recipients, subject, Body, DeleteAfterSubmit, Display and Send are
        ' used in place of the Outlook item's own members.
        comObject = CreateObject("SSOutlook.SSSafeMailItem")
        lineNumber = 5
        comObject.Item = olItem
        lineNumber = 6
        If emailTo <> "" Then
            Recipients = comObject.Recipients
            ' A trailing semicolon is dropped first, so "a;b;" is read as "a;b" and the last piece
            ' is never empty.
            If Right(emailTo, 1) = ";" Then emailTo = Left(emailTo, Len(emailTo) - 1)
            lngPosThis = 1
            lngPosNext = InStr(lngPosThis, emailTo, ";", vbBinaryCompare)
            ' Splits on semicolons. For "a;b;c": the first search finds ";" at 2, so it adds "a"
            ' and sets the start to 3. The next search finds 4, so it adds "b" and sets the start
            ' to 5. The search then returns 0 and the loop ends.
            Do While lngPosNext
                strName = Mid(emailTo, lngPosThis, lngPosNext - lngPosThis)
                lngPosThis = lngPosNext + 1
                lineNumber = 8
                recipient = Recipients.Add(strName)
                lineNumber = 9
                If recipient.Resolve Then
                    WriteToLog("SendEmail", "Successfully added " & strName & " as a recipient", "Engine")
                Else
                    WriteToLog("SendEmail", "Failed to resolve address '" & strName & "'...sending message anyway", "Engine")
                End If
                lineNumber = 10
                lngPosNext = InStr(lngPosThis, emailTo, ";", vbBinaryCompare)
            Loop
            ' With no semicolon the start is still 1, so the whole string is one recipient.
            ' Otherwise the remainder is taken: for "a;b;c", Mid from 5 with length 5-5+1=1 gives
            ' "c".
            If lngPosThis = 1 Then
                strName = emailTo
            Else
                strName = Mid(emailTo, lngPosThis, Len(emailTo) - lngPosThis + 1)
            End If
            lineNumber = 12
            recipient = Recipients.Add(strName)
            lineNumber = 13
            ' An unresolved recipient stays on the message. It is only logged, and the send goes
            ' ahead.
            If recipient.Resolve Then
                WriteToLog("SendEmail", "Successfully added " & strName & " as a recipient", "Engine")
            Else
                WriteToLog("SendEmail", "Failed to resolve address '" & strName & "'...sending message anyway", "Engine")
            End If
            lineNumber = 14
            lineNumber = 16
            Recipients = Nothing
        End If

        lineNumber = 18
        comObject.subject = emailSubject
        lineNumber = 20
        comObject.Body = emailBody

        lineNumber = 22
        ' Like the importance flag, m_deleteAfterSend applies once and is then cleared.
        ' m_displayEmailWanted is not cleared and stays in force.
        If m_deleteAfterSend Then
            WriteToLog("SendEmail", "Setting DeleteAfterSubmit to true", "Engine")
            comObject.DeleteAfterSubmit = True
            m_deleteAfterSend = False
        End If
        lineNumber = 24
        ' Display shows the message to the user without sending it. Send submits it immediately.
        If m_displayEmailWanted Then
            comObject.Display()
            WriteToLog("SendEmail", "Displaying email", "Engine")
        Else
            comObject.Send()
            WriteToLog("SendEmail", "Sending email", "Engine")
        End If
        lineNumber = 26

        'Forces Outlook to send the email
        Dim extMAPIProps As CExtendedMAPIProperties = New CExtendedMAPIProperties
        ' Without an Exchange connection, a Send/Receive press is triggered so the message leaves
        ' the Outbox. Its return value is ignored.
        If Not extMAPIProps.IsOutlookConnectedToExchange(m_olApp) Then
            'no server present, give the user the ability to press Send/Receive
            IEngineAPI_YSPressSendReceiveButton()
            WriteToLog("SendEmail", "Pressing Send/Receive button", "Engine")
        Else
            WriteToLog("SendEmail", "Exchange server present...exiting", "Engine")
        End If
        lineNumber = 28

        olItem = Nothing
        comObject = Nothing

        Return 0

CatchException:
        YSUtil_MsgBox("Error sending email: " & Err.Description & "; LastLineNumber: " & lineNumber, , "ElnetoSoftware.SendEmail")
        Err.Clear()
        ' Err.Clear resets the error state before returning -1 to the calling add-in.
        Return -1
    End Function

    ''' <summary>
    ''' Looks in the active explorer's "Standard" command bar for the control with id 5488 and
    ''' executes the first match. Returns 0 if it was run, or -1 if no match was found or an error
    ''' occurred. An error here includes there being no active explorer.
    ''' </summary>
    Private Function IEngineAPI_YSPressSendReceiveButton() As Integer Implements IEngineAPI.YSPressSendReceiveButton
        On Error GoTo CatchException

        Dim cbTemp As Office.CommandBar = m_olApp.ActiveExplorer.CommandBars.Item("Standard")
        Dim ctrlTemp As Object

        ' CommandBar controls are indexed from 1, so the loop runs from 1 to Count.
        For i As Integer = 1 To cbTemp.Controls.Count
            ctrlTemp = cbTemp.Controls.Item(i)
            If ctrlTemp.id() = 5488 Then
                'Send/Receive button was found
                ctrlTemp.Execute()
                Return 0
            End If
            ctrlTemp = Nothing
        Next i

        cbTemp = Nothing

        ' Reached only when no control matched, which is reported the same way as a failure.
        Return -1

CatchException:
        ' Failures are only logged, not shown, so a failed press during SendEmail does not raise a
        ' second message box.
        WriteToLog("PressSendReceiveButton", "Failed to execute Send/Receive: " & Err.Description, "Engine")
        Return -1
    End Function

#End Region

End Class
