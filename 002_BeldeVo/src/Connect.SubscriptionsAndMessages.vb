' Dispatches global hotkeys to modules, keeps the list of module event subscriptions with their
' folders, and routes text messages between the engine, its email queue and the loaded modules.
' Modules call the IEngineAPI members here. A subscription request resolves its folder through
' YSGetFolder and records a CFolder both on the subscription and on m_listOfMappedFolders; it may
' then hand the folder to MapFolder, which keeps the folder's Redemption Items collection in one
' of ten shared slots. Status messages addressed to "EngineQueue" move queued events from
' m_listOfQueuedEvents to m_listOfQueueProcessing and then to m_listOfQueuedHistory, and the queue
' display form is handed the lists after each move. Runtime errors go to On Error handlers that
' show a message box and return a sentinel value.
#Region "Imports"
Imports System.CodeDom.Compiler
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports HookLibrary
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Redemption
Imports ElnetoEngineInterface
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports ElnetoTimers
Imports Outlook = Microsoft.Office.Interop.Outlook
#End Region ' Imports
Partial Public Class Connect

#Region "Methods"

#Region "Supporting"

    ''' <summary>
    ''' Reads the pressed stroke from the KeyStroke registry setting rather than from e. It drops
    ''' quick repeats, converts the stroke to a KeyStroke and passes it to the module of the first
    ''' registered UI element whose hotkey matches.
    ''' </summary>
    Private Sub m_hook_KeyPressed(
       sender As Object,
       e As KeyboardHookEventArgs
    ) Handles m_hook.KeyPressed
        On Error GoTo ErrorHandler
        Dim stroke As String
        Dim theKeyStroke As KeyStroke
        Dim theUIElement As CUIElement
        Dim theModule As IModuleAPI
        Dim i As Integer
        ' GetSetting reads the value saved under the ElnetoSoftware application and section; the
        ' default "Not Found" is the sentinel tested just below when nothing was saved.
        stroke = _
           GetSetting(
              "ElnetoSoftware",
              "ElnetoSoftware",
              "KeyStroke",
              "Not Found"
           )

        ' With no stored stroke the press is reported and dropped before the debounce state is
        ' touched.
        If stroke = "Not Found" Then
            YSUtil_MsgBox(
               "Error occurred.  Hotkey pressed but no keystroke found.  Exiting and continuing..."
            )
            Return
        End If

        ' A repeat of the same stroke inside m_hotkeyDuplicateIgnoreMs is dropped. Example: last
        ' stroke at tick 10000 with a window of 500; the same stroke at 10300 gives 300 < 500 and
        ' is ignored, while at 10600 it passes and becomes the new reference. A different stroke
        ' is never held back by this check.
        Dim currentTicks = GetTickCount()
        If stroke = m_lastHotkeyStroke _
           AndAlso currentTicks - m_lastHotkeyTime < m_hotkeyDuplicateIgnoreMs Then

            WriteToLog(
               "Hotkey",
               $"Ignoring duplicate hotkey {stroke} within {m_hotkeyDuplicateIgnoreMs}ms",
               "Engine"
            )
            Return
        End If

        ' Recorded only after the debounce check passes, so the window is measured from the last
        ' accepted stroke, not from an ignored one.
        m_lastHotkeyStroke = stroke
        m_lastHotkeyTime = currentTicks

        theKeyStroke = YSUtil_ConvertToHotkey(stroke)

        WriteToLog("Hotkey", "Received Hotkey: " & stroke, "Engine")
        ' The list is scanned in order and the method returns after the first match, so when two
        ' elements share a hotkey only the earlier one's module receives the action.
        For i = 0 To m_listOfHotkeys.Count - 1
            theUIElement = m_listOfHotkeys(i)
            If theUIElement.Hotkey.IsMatch(theKeyStroke) Then
                theModule = theUIElement.YSModuleAPI
                WriteToLog(
                   "Hotkey",
                   "Hotkey " & theKeyStroke.ToString & " received for " & _
                      theModule.RegistryName,
                   "Engine"
                )
                theModule.YSHotkeyAction(theKeyStroke)
                theModule = Nothing
                theUIElement = Nothing
                Return
            End If
            theUIElement = Nothing
        Next
        Return

' Errors from the conversion, the lookup or the module's own action all end here with a message
' box; by then the stroke has already been recorded for debouncing.
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
                      "ElnetoSoftware.Hotkey")

    End Sub

#End Region ' Supporting
#Region "Engine API"

    ''' <summary>
    ''' Hands modules the Outlook application object held in m_olApp, through the IEngineAPI
    ''' contract.
    ''' </summary>
    Private ReadOnly Property olApp() As _
         Outlook.Application _
      Implements ElnetoInterfaceEngine.IEngineAPI.olApp
        Get
            olApp = m_olApp
        End Get
    End Property

    ''' <summary>
    ''' Registers a module for an event selector. For the three folder selectors one subscription
    ''' per module and selector holds a list of CFolders, and each call can add a folder to it. For
    ''' any other selector a single subscription suffices, and repeating the request changes nothing
    ''' and returns 0.
    ''' </summary>
    Private Function YSSubscribeToItemEvent( _
       ByRef YSModule As Object, _
       ByRef eventSelector As EventSelectors.EventSelectorType, _
       Optional ByRef EntryId As String = "", _
       Optional ByRef StoreId As String = "" _
    ) As Integer _
       Implements ElnetoInterfaceEngine.IEngineAPI.YSSubscribeToItemEvent

        On Error GoTo ErrorHandler

        ' -1 is returned on an error or when a folder could not be mapped, and -2 when the folder ID
        ' could not be resolved to a folder.
        YSSubscribeToItemEvent = 0
        Dim theSubscription As CSubscription = Nothing
        Dim theOutlookFolder As Outlook.MAPIFolder = Nothing
        Dim theModuleAlreadySubscribed As Boolean = False
        Dim theEventAlreadySubscribed As Boolean = False
        Dim i As Integer
        Dim TheRegKey As String
        ' errorLine is a progress marker printed by the error handler, so its values show how far
        ' the method got before failing.
        Dim errorLine As Integer = 2
        Dim theFolderEntryId As String

        TheRegKey = DirectCast(YSModule, IModuleAPI).RegistryName

        errorLine = 4
        ' For folder selectors this is replaced by the EntryID that Outlook reports for the
        ' resolved folder, so the duplicate check and the stored CFolder both use that value.
        theFolderEntryId = EntryId
        'If we have a folder entry id, get the folder record
        If eventSelector = EventSelectors.EventSelectorType.olFolderMappedEmailReceived Or _
           eventSelector = EventSelectors.EventSelectorType.olFolderContactReceived Or _
           eventSelector = EventSelectors.EventSelectorType.olFolderCalendarItemReceived Then

            ' YSGetFolder returns Nothing when neither of its lookups succeeds, which produces the
            ' -2 result below before any list is touched.
            theOutlookFolder = YSGetFolder(EntryId, StoreId)
            If theOutlookFolder IsNot Nothing Then theFolderEntryId = theOutlookFolder.EntryID
            'Did we get anything?
            If theOutlookFolder Is Nothing Then
                WriteToLog(
                   "SubscribeToEvent",
                   "Error occurred.  Unable to retrieve folder object with EntryId: " & _
                      EntryId, "Engine"
                )
                Return -2
            End If

            WriteToLog(
               "SubscribeToEvent",
               "Preparing to map " & theOutlookFolder.FolderPath & " for " & _
                  TheRegKey,
               "Engine"
            )
            errorLine = 5

            ' check if the folder is not in the default store; if not, set the registry 
            ' value that allows the back propagation of actions
            Dim sharedStore As Outlook.Store = theOutlookFolder.Store
            ' A folder outside the default store turns on the AllowBackPropagation setting as soon
            ' as it is resolved, before the subscription is checked or the folder is mapped.
            If sharedStore IsNot Nothing AndAlso sharedStore.StoreID <> m_rdoStore.EntryID Then
                SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AllowBackPropagation", "1")
                WriteToLog(
                    "SubscribeToEvent",
                    "Turned on polling because folder is not in the default store",
                    "Engine"
                )
            End If
        End If

        errorLine = 6
        Dim theSession As Outlook.NameSpace = m_olApp.GetNamespace("MAPI")
        ' Searches for an existing subscription with this module and selector. Every matching
        ' branch leaves with Exit For before the reset at the end of the loop body, so
        ' theSubscription still refers to the match afterwards; the already-subscribed branch
        ' below uses it to add the new folder.
        For i = 0 To m_listOfSubscribers.Count - 1
            theSubscription = m_listOfSubscribers.Item(i)
            errorLine = 8
            'Is the module already subscribe?
            If theSubscription.Subscriber.RegistryName = TheRegKey _
         And theSubscription.EventSelector = eventSelector Then
                theModuleAlreadySubscribed = True
                'Yes is it subscribe for the same selector?
                If eventSelector = EventSelectors.EventSelectorType.olFolderMappedEmailReceived Or _
               eventSelector = EventSelectors.EventSelectorType.olFolderContactReceived Or _
               eventSelector = EventSelectors.EventSelectorType.olFolderCalendarItemReceived Then
                    'Yes is it already subscribed for this folder?
                    If theSubscription.IsOnList(theFolderEntryId, StoreId, theSession) = False Then
                        ' The folder is not yet on this subscription, so theEventAlreadySubscribed
                        ' stays False and the folder is added to the existing subscription further
                        ' down.
                        Exit For
                    Else
                        'Already subscribed
                        theEventAlreadySubscribed = True
                        Exit For
                    End If
                Else
                    'Already subscribed
                    theEventAlreadySubscribed = True
                    Exit For
                End If
            End If
            theSubscription = Nothing
        Next
        theSession = Nothing

        ' There are three outcomes. With no subscription yet, one is created. A subscription
        ' lacking this folder gains the folder. An exact repeat does nothing and returns 0.
        If theModuleAlreadySubscribed = False Then
            errorLine = 10
            'Create the Subscription object
            theSubscription = New CSubscription
            'Build the subscription
            theSubscription.Subscriber = DirectCast(YSModule, IModuleAPI)
            theSubscription.EventSelector = eventSelector

            If eventSelector = EventSelectors.EventSelectorType.olFolderMappedEmailReceived Or _
          eventSelector = EventSelectors.EventSelectorType.olFolderContactReceived Or _
          eventSelector = EventSelectors.EventSelectorType.olFolderCalendarItemReceived Then

                WriteToLog(
                   "SubscribeToEvent",
                   "Mapping " & theOutlookFolder.FolderPath & " for " & _
                      TheRegKey, "Engine"
                )
                ' The CFolder is added to the engine-wide mapped list and to the subscription
                ' before any mapping is attempted, so it stays recorded even when MapFolder fails
                ' and the result is -1.
                Dim cFolder As New CFolder
                cFolder.EntryId = theFolderEntryId
                cFolder.StoreId = StoreId
                cFolder.Name = theOutlookFolder.FolderPath

                m_listOfMappedFolders.Add(cFolder)
                theSubscription.AddToList(cFolder)

                ' check if folder is not in the default store (shared mailbox);
                ' if yes, map it, if not check if in offline or online mode
                If m_rdoStore.EntryID <> theOutlookFolder.StoreID Then
                    ' Folders outside the default store are always mapped through Redemption.
                    ' Folders in the default store are mapped only when Outlook is not connected
                    ' to Exchange, and a successful mapping there also turns on
                    ' AllowBackPropagation.
                    errorLine = 12
                    If MapFolder(TheRegKey, theOutlookFolder) = False Then
                        WriteToLog(
                            "SubscribeToEvent",
                            "Error occurred.  Could not map folder for " & TheRegKey,
                            "Engine"
                        )
                        YSSubscribeToItemEvent = -1
                    End If
                Else
                    ' check if online or offline
                    Dim exMAPIProperty As New CExtendedMAPIProperties
                    If exMAPIProperty.IsOutlookConnectedToExchange(m_olApp) = False Then
                        errorLine = 14
                        WriteToLog(
                            "SubscribeToEvent",
                            "Exchange not found mapping folder for " & TheRegKey,
                            "Engine"
                        )
                        If MapFolder(TheRegKey, theOutlookFolder) = False Then
                            WriteToLog(
                                "SubscribeToEvent",
                                "Error occurred.  Could not map folder for " & TheRegKey,
                                "Engine"
                            )
                            YSSubscribeToItemEvent = -1
                        Else
                            SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AllowBackPropagation", "1")
                            WriteToLog(
                                "SubscribeToEvent",
                                "Turned on polling because folder is not in the default store",
                                "Engine"
                            )
                        End If
                    Else
                        WriteToLog("SubscribeToEvent", "Exchange found ", "Engine")
                    End If
                End If

                cFolder = Nothing
            End If

            ' A new subscription starts as Ready; its status changes later through "EngineQueue"
            ' messages handled in YSSendMessageToModule.
            theSubscription.Status = "Ready"

            'Add the subscription to the collection
            m_listOfSubscribers.Add(theSubscription)

            'Free the extended object pointer
            theSubscription = Nothing
        Else
            'Previously subscribed
            errorLine = 16
            ' theSubscription still refers to the match found by the search loop. This branch
            ' repeats the folder recording and mapping steps of the new-subscription branch
            ' against that existing subscription.
            If theEventAlreadySubscribed = False Then
                If eventSelector = EventSelectors.EventSelectorType.olFolderMappedEmailReceived Or _
            eventSelector = EventSelectors.EventSelectorType.olFolderContactReceived Or _
            eventSelector = EventSelectors.EventSelectorType.olFolderCalendarItemReceived Then
                    Dim cFolder As New CFolder
                    cFolder.EntryId = theFolderEntryId
                    cFolder.StoreId = StoreId
                    cFolder.Name = theOutlookFolder.FolderPath
                    theSubscription.AddToList(cFolder)
                    m_listOfMappedFolders.Add(cFolder)
                    If m_rdoStore.EntryID <> theOutlookFolder.StoreID Then
                        errorLine = 18
                        If MapFolder(TheRegKey, theOutlookFolder) = False Then
                            WriteToLog(
                                "SubscribeToEvent",
                                "Error occurred.  Could not map folder for " & TheRegKey,
                                "Engine"
                            )
                            YSSubscribeToItemEvent = -1
                        End If
                    Else
                        ' check if online or offline
                        Dim exMAPIProperty As New CExtendedMAPIProperties
                        If exMAPIProperty.IsOutlookConnectedToExchange(m_olApp) = False Then
                            errorLine = 14
                            WriteToLog(
                                "SubscribeToEvent",
                                "Exchange not found mapping folder for " & TheRegKey,
                                "Engine"
                            )
                            If MapFolder(TheRegKey, theOutlookFolder) = False Then
                                WriteToLog(
                                    "SubscribeToEvent",
                                    "Error occurred.  Could not map folder for " & TheRegKey,
                                    "Engine"
                                )
                                YSSubscribeToItemEvent = -1
                            Else
                                SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AllowBackPropagation", "1")
                                WriteToLog(
                                    "SubscribeToEvent",
                                    "Turned on polling because folder is not in the default store",
                                    "Engine"
                                )
                            End If
                        Else
                            WriteToLog("SubscribeToEvent", "Exchange found ", "Engine")
                        End If
                    End If

                    cFolder = Nothing
                End If

            End If
        End If

        theSubscription = Nothing

        Return YSSubscribeToItemEvent

ErrorHandler:
        ' Whatever value was set before the error, the result from this path is -1.
        YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, , _
                      "ElnetoSoftware.SubscribeToEvent (" & TheRegKey & ")")
        Return -1

    End Function

    'HELP TAGS
    Private Function YSSubscribeToMultipleItemEvents( _
       ByRef YSModule As Object, _
       ByRef eventSelector As EventSelectors.EventSelectorType, _
       ByRef appTitle As String, _
       ByRef section As String _
    ) As Integer _
       Implements ElnetoInterfaceEngine.IEngineAPI.YSSubscribeToMultipleItemEvents

        ' Subscribes a module to one selector for each folder saved in the registry under appTitle
        ' and section. FolderCount gives n, and the keys FolderEntryId0 to FolderEntryId(n-1),
        ' with the matching FolderStoreId keys, supply the ids passed to YSSubscribeToItemEvent.
        On Error GoTo ErrorHandler

        ' Starts at -1 so the error handler has a value to return. It becomes -2 once any folder
        ' fails to resolve; otherwise the normal path returns 0.
        YSSubscribeToMultipleItemEvents = -1
        Dim i As Integer
        Dim folderCount As Integer
        Dim registryKey As String
        Dim folderName As String
        Dim folderEntryID As String
        Dim folderStoreID As String

        ' The string from GetSetting is converted to Integer. A missing key gives -1, which skips
        ' the loop, and a value that cannot be converted raises an error that the handler below
        ' reports.
        folderCount =
           GetSetting(appTitle, section, "FolderCount", "-1")

        If folderCount > 0 Then
            registryKey = DirectCast(YSModule, IModuleAPI).RegistryName

            For i = 0 To folderCount - 1
                ' A missing key reads as "Not Found", and that string is passed on as an id;
                ' YSGetFolder then finds no folder and the entry yields -2.
                folderName =
                   GetSetting(
                      appTitle,
                      section,
                      "FolderName" & i,
                      "Not Found"
                   )
                folderEntryID =
                   GetSetting(
                      appTitle,
                      section,
                      "FolderEntryId" & i,
                      "Not Found"
                   )
                folderStoreID =
                   GetSetting(
                      appTitle,
                      section,
                      "FolderStoreId" & i,
                      "Not Found"
                   )

                ' Only -2 is carried into the result. A -1 from one folder does not change it, and
                ' the loop continues with the remaining folders either way.
                If YSSubscribeToItemEvent(YSModule, eventSelector, folderEntryID, folderStoreID) = -2 Then
                    YSSubscribeToMultipleItemEvents = -2
                End If
            Next
        End If

        ' Exit Function returns the -2 held in the function name. Every other path reaching this
        ' point returns 0, including a folder count of zero or less.
        If YSSubscribeToMultipleItemEvents = -2 Then
            Exit Function
        End If

        Return 0

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
                      "ElnetoSoftware.SubscribeToMultipleItemEvents")
        Return YSSubscribeToMultipleItemEvents

    End Function

    Private Function YSUnsubscribeFromAllItemEvents( _
       ByRef YSModule As Object _
    ) As Integer _
       Implements ElnetoInterfaceEngine.IEngineAPI.YSUnsubscribeFromAllItemEvents

        ' Looks up the module's registry name and returns the 0 or -1 from
        ' UnsubscribeFromAllItemEvents. If the cast raises an error, a message box is shown and
        ' the function returns Integer's default value, 0, since no result was assigned.
        On Error GoTo ErrorHandler

        Dim theModuleName As String

        theModuleName = DirectCast(YSModule, IModuleAPI).RegistryName
        YSUnsubscribeFromAllItemEvents =
           UnsubscribeFromAllItemEvents(theModuleName)

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
         "ElnetoSoftware.YSUnsubscribeFromAllItemEvents")

    End Function

    Private Function UnsubscribeFromAllItemEvents( _
        ByVal theModuleName As String _
    ) As Integer

        On Error GoTo ErrorHandler

        ' -1 remains the result only when an error interrupts the removal; the handler returns it.
        UnsubscribeFromAllItemEvents = -1
        Dim i As Integer
        ' The loop runs backwards so RemoveAt cannot shift entries not yet visited. It removes
        ' every subscription of this module, and the mapped folder list and the shared item slots
        ' keep their entries.
        For i = m_listOfSubscribers.Count - 1 To 0 Step -1
            If m_listOfSubscribers.Item(i).Subscriber.RegistryName = theModuleName Then
                m_listOfSubscribers.RemoveAt(i)
            End If
        Next

        Return 0

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
                       "ElnetoSoftware.UnsubscribeFromAllItemEvents")
        Return UnsubscribeFromAllItemEvents

    End Function

    Private Function YSGetFolder( _
       ByRef EntryId As String, _
       ByRef StoreId As String _
    ) As Outlook.MAPIFolder Implements ElnetoInterfaceEngine.IEngineAPI.YSGetFolder

        ' Looks the folder up by entry id alone first and then with the store id. On Error Resume
        ' Next lets a failed first lookup fall through to the second, and Err.Clear keeps either
        ' failure from reaching the caller, which sees only Nothing.
        On Error Resume Next

        Dim theSession As Outlook.NameSpace
        Dim returnObject As _
           Outlook.MAPIFolder
        theSession = m_olApp.GetNamespace("MAPI")
        returnObject = theSession.GetFolderFromID(EntryId)
        If returnObject Is Nothing Then returnObject = theSession.GetFolderFromID(EntryId, StoreId)
        Err.Clear()

        YSGetFolder = returnObject

        returnObject = Nothing
        theSession = Nothing

    End Function

    Private Function MapFolder(ByVal callerName As String _
                                  , ByVal olFolder As Outlook.Folder) As Boolean
        ' Wraps an Outlook folder as a Redemption RDOFolder2 from a new session and keeps its
        ' Items collection in the first empty field among m_rdoSharedItems1 to m_rdoSharedItems10.
        ' Returns True when a slot was filled. With all ten slots in use it shows a message and
        ' returns False, and any error also returns False through the handler.
        On Error GoTo ErrorHandler
        MapFolder = False

        WriteToLog("MapFolder", "Mapping " & olFolder.FolderPath & " for " & callerName, "Engine")

        Dim theSession As RDOSession
        ' CreateObject builds the session from its registered ProgID; if that class cannot be
        ' created, the error goes to the handler and the mapping returns False.
        theSession =
           CreateObject("SSOutlook.SSRDOSession")
        Dim theRDOFolder As RDOFolder2
        theRDOFolder =
           theSession.GetRDOObjectFromOutlookObject(olFolder)
        'The last thing we do is set the item connection.  Incidentally this also forces us to be connected

        If m_rdoSharedItems1 Is Nothing Then
            ' Slots are filled in order, so while none has been cleared, the n-th successful
            ' mapping lands in slot n. The field keeps the Items collection referenced after
            ' theRDOFolder is released.
            m_rdoSharedItems1 = theRDOFolder.Items
        ElseIf m_rdoSharedItems2 Is Nothing Then
            m_rdoSharedItems2 = theRDOFolder.Items
        ElseIf m_rdoSharedItems3 Is Nothing Then
            m_rdoSharedItems3 = theRDOFolder.Items
        ElseIf m_rdoSharedItems4 Is Nothing Then
            m_rdoSharedItems4 = theRDOFolder.Items
        ElseIf m_rdoSharedItems5 Is Nothing Then
            m_rdoSharedItems5 = theRDOFolder.Items
        ElseIf m_rdoSharedItems6 Is Nothing Then
            m_rdoSharedItems6 = theRDOFolder.Items
        ElseIf m_rdoSharedItems7 Is Nothing Then
            m_rdoSharedItems7 = theRDOFolder.Items
        ElseIf m_rdoSharedItems8 Is Nothing Then
            m_rdoSharedItems8 = theRDOFolder.Items
        ElseIf m_rdoSharedItems9 Is Nothing Then
            m_rdoSharedItems9 = theRDOFolder.Items
        ElseIf m_rdoSharedItems10 Is Nothing Then
            m_rdoSharedItems10 = theRDOFolder.Items
        Else
            YSUtil_MsgBox("Error occurred.  Too many shared mailbox folders selected.", , _
                          "ElnetoSoftwareMapFolder")
            Return False
        End If

        theRDOFolder = Nothing

        Return True

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
                      "ElnetoSoftware.MapFolder (" & callerName & ")")

        Return MapFolder

    End Function

    Private Function IsFolderMapped(ByVal callerName As String _
                                  , ByVal olFolder As Outlook.MAPIFolder) As Boolean
        ' Reports whether a folder is already on m_listOfMappedFolders. CompareEntryIDs lets
        ' Outlook decide whether two entry ids name the same folder instead of comparing the
        ' strings, and Nothing entries are skipped. The result is False when nothing matches and
        ' also after an error.
        On Error GoTo ErrorHandler
        IsFolderMapped = False

        Dim theSession As Outlook.NameSpace
        Dim i As Integer
        Dim theCFolder As CFolder
        Dim theEntryId As String
        theSession = m_olApp.GetNamespace("MAPI")

        For i = 0 To m_listOfMappedFolders.Count - 1
            theCFolder = m_listOfMappedFolders.Item(i)
            If Not theCFolder Is Nothing Then
                theEntryId = theCFolder.EntryId
                If theSession.CompareEntryIDs(olFolder.EntryID, theEntryId) = True Then
                    WriteToLog("IsAlreadyMapped", "Folder " & olFolder.Name & _
                                  " has already been mapped", "Engine")
                    Return True
                End If
            End If
            theCFolder = Nothing
        Next

        theCFolder = Nothing
        theSession = Nothing

        ' Exit Function returns the False set at the start of the method.
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
                       "ElnetoSoftware.IsFolderMapped (" & callerName & ")")

    End Function

    Private Function YSSendMessageToModule(ByRef moduleRegistryName As String _
                                        , ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IEngineAPI.YSSendMessageToModule
        ' Routes a text message by target name. "engine" runs an engine command; "EngineQueue"
        ' updates subscription status and moves queue entries; any other name is forwarded to the
        ' loaded module whose RegistryName equals it, and that module's reply is returned.
        On Error GoTo ErrorHandler

        Dim errorLine As Integer = 2

        WriteToLog(
            "YSSendMessageToModule",
            "moduleRegistryName: " & moduleRegistryName & "; Message: " & theMessage,
            "Engine"
        )

        errorLine = 4
        If moduleRegistryName = "engine" Then
            ' "ok" is set before the command is matched, so an unrecognised engine message also
            ' returns "ok". Only the inCanRun and isInDemo queries return other fixed strings.
            YSSendMessageToModule = "ok"

            ' check for incoming message for engine
            If theMessage = "SendWithHighImportance" Then
                m_sendWithHighImportance = True
                Exit Function
            ElseIf theMessage = "DeleteAfterSend" Then
                m_deleteAfterSend = True
                Exit Function
            ElseIf theMessage = "TimerOccurred" Then
                ' do nothing
                Exit Function
            ElseIf theMessage = "RefreshExplorerButtons" Then
                ReDoButtons(m_olApp)
                Exit Function
            ElseIf theMessage = "shutEverythingOff" Then
                ' The m_weCanRun guard makes DisableAllModules run once; later shutdown messages
                ' just return "ok" until m_weCanRun is set again.
                If m_weCanRun Then
                    m_weCanRun = False
                    DisableAllModules()
                End If
                Exit Function
            ElseIf theMessage = "CheckForUpdates" Then
                CheckForUpdates(Me, m_listOfAllModules, False)
                Exit Function
            ElseIf theMessage = "CheckForUpdatesWithProgress" Then
                CheckForUpdates(Me, m_listOfAllModules, True)
                Exit Function
            ElseIf theMessage = "ExitOutlook" Then
                ExitOutlook()
                Exit Function
            ElseIf theMessage = "TakeFocusBack" Then
                TakeFocusBack()
                Exit Function
            ElseIf theMessage = "ShowPerformDialog" Then
                ShowPerformDialog("")
                Exit Function
            ElseIf theMessage = "inCanRunTrue" Then
                m_inCanRun = "True"
                Exit Function
            ElseIf theMessage = "inCanRunFalse" Then
                m_inCanRun = "False"
                Exit Function
            ElseIf theMessage = "inCanRun" Then
                Return "yes"
            ElseIf theMessage = "isInDemo" Then
                Return "no"
            ElseIf theMessage = "invalidate" Then
                m_ribbon.Invalidate()
                Return "ok"
            End If
            Exit Function
        End If

        Dim i As Integer
        Dim theSubscription As CSubscription

        ' Queue messages are separated by semicolons: registry name, status token, email GUID and,
        ' for Done or Error, a final status. Example: "ModA;Status:Done;g;Done", with g the
        ' email's GUID string, splits into four entries. arrStr(1) selects the case, arrStr(2)
        ' names the email and arrStr(3) becomes its history status.
        If moduleRegistryName = "EngineQueue" Then
            For i = 0 To m_listOfSubscribers.Count - 1
                theSubscription = m_listOfSubscribers.Item(i)
                errorLine = 8

                ' parse out registry name and status and update the status field
                ' in the subscriber
                Dim strSplit() As String =
                    New String() {";"}
                ' The message is split again for every subscription. RemoveEmptyEntries keeps
                ' doubled semicolons from shifting the indexes. A message with too few fields
                ' raises an error when a matching subscription reads the missing entry, and the
                ' handler reports errorLine 8.
                Dim arrStr() As String = theMessage.Split(strSplit,
                    StringSplitOptions.RemoveEmptyEntries)

                ' check if subscriber is this message
                If theMessage.Contains(theSubscription.Subscriber.RegistryName) = True Then
                    ' Contains tests the whole message, so every subscription whose registry name
                    ' appears anywhere in it is updated, including all selectors of one module,
                    ' and the queue move runs once per match.
                    Select Case arrStr(1).Trim
                        Case "Status:Processing"
                            theSubscription.Status = "Processing"
                            m_listOfSubscribers.Item(i) = theSubscription
                            MoveEmailQueuetoProcessing(arrStr(2).Trim)
                        Case "Status:Busy"
                            theSubscription.Status = "Busy"
                            m_listOfSubscribers.Item(i) = theSubscription
                        Case "Status:Ready"
                            theSubscription.Status = "Ready"
                            m_listOfSubscribers.Item(i) = theSubscription
                        Case "Status:Done"
                            theSubscription.Status = "Done"
                            m_listOfSubscribers.Item(i) = theSubscription
                            MoveEmailProcessingToHistory(arrStr(2).Trim, arrStr(3).Trim)
                        ' An error report still marks the subscription Done; the last field
                        ' carries the status recorded on the history entry.
                        Case "Status:Error"
                            theSubscription.Status = "Done"
                            m_listOfSubscribers.Item(i) = theSubscription
                            MoveEmailProcessingToHistory(arrStr(2).Trim, arrStr(3).Trim)
                    End Select
                End If

                ' DoEvents lets the UI, including the queue display form, handle pending messages
                ' between subscriptions.
                System.Windows.Forms.Application.DoEvents()
                theSubscription = Nothing
            Next

            Exit Function
        End If

        ' From here on the result is "error" unless a module with exactly this registry name is
        ' found. Records without a module instance are skipped, and the first match answers.
        YSSendMessageToModule = "error"
        errorLine = 40
        Dim theModule As CModuleRecord


        For i = 0 To m_listOfAllModules.Count - 1
            theModule = m_listOfAllModules.Item(i)
            If Not theModule Is Nothing Then
                If Not theModule.ModuleInstance Is Nothing Then
                    If theModule.ModuleInstance.RegistryName = moduleRegistryName Then
                        YSSendMessageToModule = theModule.ModuleInstance.YSSendMessage(theMessage)
                        theModule = Nothing
                        Exit Function
                    End If
                End If
            End If
            theModule = Nothing
        Next

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, , _
            "ElnetoSoftware.YSSendMessageToModule")

    End Function

    ' moves email from front of queue to processing status
    Private Function MoveEmailQueuetoProcessing(ByVal EmailGUIDStr As String) As Boolean
        ' Moves an event to m_listOfQueueProcessing only when it sits at the front of
        ' m_listOfQueuedEvents and its EmailGUID equals the given one; a matching event further
        ' back stays where it is. Returns False after a handled error, such as a GUID string that
        ' Guid.Parse rejects.
        Dim theQueuedEvent As CQueuedEvent
        theQueuedEvent = New CQueuedEvent
        On Error GoTo ErrorHandler

        ' look at front of queue
        m_listOfQueuedEvents.TryPeek(theQueuedEvent)

        ' check if anything there
        If Not theQueuedEvent Is Nothing Then
            ' check if its the correct email
            If theQueuedEvent.EmailGUID = Guid.Parse(EmailGUIDStr) Then
                ' take the one at the top of the queue and remove it
                If m_listOfQueuedEvents.TryDequeue(theQueuedEvent) Then

                    ' Only an event that TryDequeue actually removed is marked Processing and
                    ' added to the processing list.
                    theQueuedEvent.Status = "Processing"

                    ' push it onto the processing list
                    m_listOfQueueProcessing.Add(theQueuedEvent)
                End If
            End If
            ' update the display with current lists
            If Not m_frmQueueDisplay Is Nothing Then
                ' The display receives the current lists and an UpdateNeeded flag, and this
                ' happens only inside the branch where a front entry was found.
                m_frmQueueDisplay.ListOfSubscribers = m_listOfSubscribers
                m_frmQueueDisplay.ListOfQueuedEvents = m_listOfQueuedEvents
                m_frmQueueDisplay.ListOfQueuedHistory = m_listOfQueuedHistory
                m_frmQueueDisplay.ListOfQueueProcessing = m_listOfQueueProcessing
                m_frmQueueDisplay.UpdateNeeded = True
                System.Windows.Forms.Application.DoEvents()
            End If
        End If

        Return True

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
            "ElnetoSoftware.MoveEmailQueuetoProcessing")
        Return False
    End Function

    ' moves email from processing to Queued history and sets status to done
    Private Function MoveEmailProcessingToHistory(ByVal EmailGUIDStr As String,
                                                  ByVal Status As String) As Boolean
        Dim theQueuedEvent As CQueuedEvent
        theQueuedEvent = New CQueuedEvent
        ' Finds the first processing entry with the given GUID, stamps it with the given status,
        ' pushes it onto m_listOfQueuedHistory and removes it from processing. When nothing
        ' matches, no list changes. With an empty processing list the GUID string is never parsed.
        On Error GoTo ErrorHandler

        Dim i As Integer
        For i = 0 To m_listOfQueueProcessing.Count - 1
            theQueuedEvent = m_listOfQueueProcessing.Item(i)
            If theQueuedEvent.EmailGUID = Guid.Parse(EmailGUIDStr) Then
                theQueuedEvent.Status = Status

                ' push it onto the history queue
                m_listOfQueuedHistory.Push(theQueuedEvent)

                ' remove from processing queue
                m_listOfQueueProcessing.RemoveAt(i)

                ' RemoveAt runs immediately before Exit For, so the index shift it causes never
                ' reaches the loop.
                Exit For
            End If
        Next

        ' update the display with current lists
        If Not m_frmQueueDisplay Is Nothing Then
            ' Unlike MoveEmailQueuetoProcessing, this refresh runs whether or not an entry was
            ' moved.
            m_frmQueueDisplay.ListOfSubscribers = m_listOfSubscribers
            m_frmQueueDisplay.ListOfQueuedEvents = m_listOfQueuedEvents
            m_frmQueueDisplay.ListOfQueuedHistory = m_listOfQueuedHistory
            m_frmQueueDisplay.ListOfQueueProcessing = m_listOfQueueProcessing
            m_frmQueueDisplay.UpdateNeeded = True
            System.Windows.Forms.Application.DoEvents()
        End If

        Return True

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
            "ElnetoSoftware.MoveEmailProcessingToHistory")
        Return False
    End Function

    Private Sub TakeFocusBack()
        ' Runs for the "TakeFocusBack" engine message and acts only while m_showingMainWindow is
        ' True. It activates the main window when the window already reports focus and calls Focus
        ' otherwise.
        On Error GoTo ErrorHandler
        WriteToLog("TakeFocusBack", "Placing focus back on Outlook", "Engine")

        If m_showingMainWindow = True Then
            If m_frmMainWindow.Focused = True Then
                m_frmMainWindow.Activate()
                WriteToLog("TakeFocusBack", "Activating main window", "Engine")
            Else
                m_frmMainWindow.Focus()
                WriteToLog("TakeFocusBack", "Focusing main window", "Engine")
            End If
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , _
            "ElnetoSoftware.TakeFocusBack")

    End Sub


#End Region ' Engine API

#End Region ' Methods
End Class
