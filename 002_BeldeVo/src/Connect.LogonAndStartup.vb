' Handles Outlook item open and close events, application quit, and the staged startup that runs
' once MAPI logon completes. On logon, OnConnectionInitialize runs once to build the shared
' collections and per-profile settings key. InitializeFoldersAndLog then runs on every logon call,
' and OnMidPointInitialize and OnStartupCompleteInitialize run until both succeed, with
' m_mapiLogonComplete marking success. On quit, m_shuttingDown is raised and the timers and helper
' are stopped. Cleanup, which releases modules, UI caches, collections, the hook and the COM
' references in that order, runs from quit only when fast shutdown is unsupported and shutdown had
' not already begun.
#Region " Imports "
Imports Microsoft.Office.Core
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.IO

Imports ElnetoRibbons
Imports ElnetoInterfaceEngine
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared
Imports ElnetoTimers
Imports HookLibrary
#End Region
Partial Public Class Connect

#Region "Outlook Events"
    ''' <summary>
    ''' When a loading notification is wanted, each open restarts the shared item-loading timer, so
    ''' it runs its full interval again from the latest open. With the default interval of 100,
    ''' opens at 0 and 60 leave the timer due at about 160. When no notification is wanted, the open
    ''' is only logged.
    ''' </summary>
    Private Sub m_olDistListItem_Open(ByRef Cancel As Boolean) Handles m_olDistListItem.Open
        On Error GoTo LocalErrorHandler
        Dim sItemName As String = "DistListItem"
        WriteToLog(sItemName & ".OpenEvent", sItemName & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")
        If Not m_waitingOnItemLoading Then
            Exit Sub
        End If
        ' The timer is created on the first wanted open and reused afterward. The ReportItem open
        ' handler uses this same field, so opens of either item kind restart one shared countdown.
        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = c_csElnetoSoftware
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        ' The interval is reapplied on every start from m_waitingOnItemLoadingTimerInterval, which
        ' the logon handler reads from settings.
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()
        Exit Sub
LocalErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
            c_csElnetoSoftware & "." & sItemName & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Releases the item's COM object before clearing the field, because once the field is Nothing
    ''' nothing is left to release. The GC.Collect then finalizes any remaining runtime wrappers
    ''' promptly.
    ''' </summary>
    Private Sub m_olDistListItem_Close() Handles m_olDistListItem.Close
        YSUtil_DestroyComObject(m_olDistListItem)
        m_olDistListItem = Nothing
        WriteToLog("DistListItemItem.CloseEvent", "Close Event called", "Engine")
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Behaves the same as the distribution-list open handler and shares its timer field and
    ''' interval.
    ''' </summary>
    Private Sub m_olReportItem_Open(ByRef Cancel As Boolean) Handles m_olReportItem.Open
        On Error GoTo LocalErrorHandler
        Dim sItemName As String = "ReportItem"
        WriteToLog(sItemName & ".OpenEvent", sItemName & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")
        If Not m_waitingOnItemLoading Then
            Exit Sub
        End If
        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = c_csElnetoSoftware
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()
        Exit Sub
LocalErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
            c_csElnetoSoftware & "." & sItemName & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Behaves the same as the distribution-list close handler: release, clear, log, collect.
    ''' </summary>
    Private Sub m_olReportItem_Close() Handles m_olReportItem.Close
        YSUtil_DestroyComObject(m_olReportItem)
        m_olReportItem = Nothing
        WriteToLog("ReportItem.CloseEvent", "Close Event called", "Engine")
        GC.Collect()
    End Sub

    Private Sub m_olApp_Quit() Handles m_olApp.Quit
        On Error Resume Next
        ' Whether shutdown had already begun (Cleanup and OnBeginShutdown set the flag) is kept for
        ' the test below.
        Dim alreadyShuttingDown As Boolean = m_shuttingDown
        m_shuttingDown = True

        ' The timers and the helper are stopped before any release work, so none of them keeps
        ' running against objects that Cleanup clears.
        KillApplicationTimer()

        If m_timer IsNot Nothing Then
            m_timer.StopTimer()
            m_timer = Nothing
        End If

        ' The helper is only force-exited here and the field is kept. If Cleanup runs, it
        ' force-exits the helper again and clears the field.
        If m_tutis IsNot Nothing Then
            m_tutis.ForceExit()
        End If

        ' m_fastShutdownSupported comes from the Redemption session in OnMidPointInitialize. If it
        ' is True, nothing more happens here. If it is False and shutdown had already begun,
        ' nothing more happens either. Only the remaining case calls Cleanup.
        If Not m_fastShutdownSupported Then
            If Not alreadyShuttingDown Then
                WriteToLog("OnQuit", "Calling Cleanup", "Engine")
                Cleanup()
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Under Resume Next, every release step is attempted even when an earlier one fails, so a
    ''' failing form close does not stop the modules or the hook from being released.
    ''' </summary>
    Private Function Cleanup() As Boolean
        On Error Resume Next

        Dim lErrorLine As Integer = 2
        m_shuttingDown = True

        ' Records whether the queue window existed at shutdown. This is saved before any other
        ' step so the value reflects the state the user left.
        If m_frmQueueDisplay IsNot Nothing Then
            SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "ShowQueue", "True")
        Else
            SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "ShowQueue", "False")
        End If
        lErrorLine = 8

        KillApplicationTimer()

        If m_tutis IsNot Nothing Then
            WriteToLog("ExplorerClose", "Shutting down helper program", "Engine")
            m_tutis.ForceExit()
            m_tutis = Nothing
        End If
        WriteToLog("ExplorerClose", "Terminating MachineInformation", "Engine")

        TerminateInformation()

        ' A form is closed only if it is not already disposed, but its field is cleared in both
        ' cases.
        If m_frmPreferences IsNot Nothing Then
            If Not m_frmPreferences.IsDisposed Then
                WriteToLog("ExplorerClose", "Closing frmPreferences on behalf of the user", "Engine")
                m_frmPreferences.Close()
            End If
            m_frmPreferences = Nothing
        End If

        If m_frmMainWindow IsNot Nothing Then
            If Not m_frmMainWindow.IsDisposed Then
                WriteToLog("ExplorerClose", "Closing frmMainWindow on behalf of the user", "Engine")
                m_frmMainWindow.Close()
            End If
            m_frmMainWindow = Nothing
        End If

        lErrorLine = 20
        ' Only records that are non-null, enabled and hold an instance receive YSShutdown.
        ' Disabled modules are skipped entirely. The registry name is read before YSShutdown and
        ' then passed to UnloadOneModule.
        If m_listOfAllModules IsNot Nothing Then
            For i = 0 To m_listOfAllModules.Count - 1
                Dim oModuleRecord As CModuleRecord = CType(m_listOfAllModules(i), CModuleRecord)
                If oModuleRecord IsNot Nothing Then
                    If oModuleRecord.Enabled Then
                        Dim oModule As IModuleAPI = oModuleRecord.ModuleInstance
                        If oModule IsNot Nothing Then
                            lErrorLine = 24
                            Dim sRegistryName As String = oModule.RegistryName
                            lErrorLine = 26
                            oModule.YSShutdown()
                            UnloadOneModule(sRegistryName)
                        End If
                        oModule = Nothing
                    End If
                End If
                oModuleRecord = Nothing
            Next i
        End If
        WriteToLog("ExplorerClose", "Clearing all items", "Engine")

        ' The inspector and explorer caches are cleared after the modules have shut down.
        ' m_noExplorersWereActiveAtStartup goes back to True, the same starting value
        ' OnMidPointInitialize sets before it counts explorers.
        m_ribbon = Nothing
        m_inspectorButtonSaveAndClose = Nothing
        ClearOutAllInspectorItems()
        z_inspectors = Nothing
        m_cachedExplorerToolbar = Nothing
        lErrorLine = 40
        ClearOutAllExplorerItems()
        m_noExplorersWereActiveAtStartup = True
        m_olFolders = Nothing

        lErrorLine = 100
        SetFoldersToNothing()

        lErrorLine = 114
        m_listOfQueuedEvents = Nothing
        m_listOfQueueProcessing = Nothing
        m_listOfQueuedGuids = Nothing
        m_listOfSubscribers = Nothing
        m_listOfHotkeys = Nothing
        m_listOfWordMenus = Nothing
        m_listOfWordButtons = Nothing

        m_listOfInspectorMenus = Nothing
        m_listOfInspectorButtons = Nothing
        m_listOfExplorerButtons = Nothing
        m_listOfExplorerMenus = Nothing
        m_listOfAllModules = Nothing
        m_listOfMappedFolders = Nothing
        lErrorLine = 116
        ' The hook is uninstalled before it is disposed, and the field is cleared whether or not a
        ' hook existed.
        If m_hook IsNot Nothing Then
            m_hook.Uninstall()
            m_hook.Dispose()
        End If
        m_hook = Nothing

        ' The Outlook application and add-in references are cleared last, because the earlier
        ' steps still reach Outlook objects through them.
        m_olItems = Nothing
        m_olExplorers = Nothing
        m_olApp = Nothing
        m_addInInstance = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Runs the same sequence as the logon event. The two flags guard repeat calls, but
    ''' InitializeFoldersAndLog still runs on each call.
    ''' </summary>
    Public Sub OnMAPILogonComplete()
        m_olApp_MAPILogonComplete()
    End Sub

    Private Sub m_olApp_MAPILogonComplete() Handles m_olApp.MAPILogonComplete

        On Error GoTo LocalErrorHandler

        Const c_sProcName As String = "ElnetoSoftware.olApp.OnStartup"

        ' The return value of OnConnectionInitialize is not checked. The flag is set before the
        ' call, so a failed connection setup is not retried.
        If Not m_initializedOutlook Then
            m_initializedOutlook = True
            OnConnectionInitialize()
        End If

        ' Runs before the completion check, so every call truncates the log and clears the temp
        ' folder again, even after startup has finished.
        InitializeFoldersAndLog()

        If m_mapiLogonComplete Then
            Exit Sub
        End If
        ' CInt on a non-numeric setting raises an error into the handler. In that case
        ' m_mapiLogonComplete stays False, so a later call starts again from this line.
        m_waitingOnItemLoadingTimerInterval = CInt(GetSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "WaitingOnItemLoadingTimerInterval", "100"))

        ' If either stage returns False, the completion flag stays unset and the next logon call
        ' repeats both stages.
        If Not OnMidPointInitialize() Then
            Exit Sub
        End If
        If Not OnStartupCompleteInitialize() Then
            Exit Sub
        End If
        m_mapiLogonComplete = True

        Exit Sub
LocalErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, c_sProcName)
    End Sub

    ''' <summary>
    ''' Left empty; startup work waits for MAPI logon, when the profile and stores can be read.
    ''' </summary>
    Private Sub m_olApp_Startup() Handles m_olApp.Startup
    End Sub

#End Region

    ''' <summary>
    ''' Only initializes themes; everything else is deferred to MAPI logon completion.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        YSUtil_InitThemes()
    End Sub
    ''' <summary>
    ''' Creates every shared collection before anything else uses it; Cleanup and the not-allowed
    ''' branch of OnMidPointInitialize later set them back to Nothing. The function returns True
    ''' only when every step succeeds. After an error, the handler shows the failing stage number
    ''' and the function keeps the False assigned at its start.
    ''' </summary>
    Private Function OnConnectionInitialize() As Boolean
        On Error GoTo LocalErrorHandler
        Dim lErrorLine As Integer = 1

        OnConnectionInitialize = False
        m_listOfAllModules = New Collection(Of Object)
        m_listOfExplorerButtons = New Collection(Of Object)
        m_listOfExplorerMenus = New Collection(Of Object)
        m_listOfInspectorButtons = New Collection(Of Object)
        m_listOfInspectorMenus = New Collection(Of Object)
        m_listOfWordButtons = New Collection(Of Object)
        m_listOfWordMenus = New Collection(Of Object)
        m_listOfHotkeys = New Collection(Of Object)
        m_listOfSubscribers = New ObservableCollection(Of CSubscription)
        m_listOfMappedFolders = New Collection(Of CFolder)
        m_listOfQueuedEvents = New Concurrent.ConcurrentQueue(Of CQueuedEvent)
        m_listOfQueuedHistory = New Concurrent.ConcurrentStack(Of CQueuedEvent)
        m_listOfQueueProcessing = New ObservableCollection(Of CQueuedEvent)
        m_listOfQueuedGuids = New HashSet(Of Guid)

        lErrorLine = 2

        ' Attaches a Redemption session to Outlook's own MAPI session so the profile name can be
        ' read without a second logon.
        Dim olNS As Outlook.NameSpace = m_olApp.GetNamespace("MAPI")

        Dim myRDOSession As Redemption.RDOSession
        myRDOSession = CreateObject("SSOutlook.SSRDOSession")

        myRDOSession.MAPIOBJECT = olNS.MAPIOBJECT

        Dim strProfileName As String = myRDOSession.ProfileName
        ' Settings are kept per profile. For a profile named "Work", the key is "ElnetoSoftware
        ' - Work". A profile with no name gets "ElnetoSoftware - Default Outlook Profile".
        If strProfileName = "" Then
            strProfileName = "Default Outlook Profile"
        End If
        ' The profile key is stored under a fixed section so it is available regardless of which
        ' profile is active. The same key is then passed to YSUtil_Initialize.
        Call SaveSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - " & strProfileName)
        YSUtil_Initialize("ElnetoSoftware - " & strProfileName, "ElnetoSoftware")
        olNS = Nothing

        lErrorLine = 4

        m_lastOlItemEntryId = ""
        m_lastEventSelector = EventSelectorType.EventSelector_Unknown

        m_initializedOutlook = True
        Return True

LocalErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & lErrorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.OnConnectionInitialize")
    End Function
    ''' <summary>
    ''' Prepares the data folder, starts a fresh log with the version and connect-mode entries,
    ''' resets the temp folder and checks trust folders.
    ''' </summary>
    Private Sub InitializeFoldersAndLog()
        On Error GoTo LocalErrorHandler

        Dim strAppDataFolder As String
        ' Passing False means the folder is not created by this call. The next check creates
        ' it.
        strAppDataFolder = YSUtil_GetAppDataFolder(False)

        If Not My.Computer.FileSystem.DirectoryExists(strAppDataFolder) Then
            YSUtil_MakeFullPath(strAppDataFolder)
        End If

        ' The log is truncated before the first startup entries are written, so it starts with
        ' this session's entries.
        Dim theLog As CLog = New CLog
        theLog.Truncate()

        WriteToLog("Startup", "Outlook Version: " & m_olApp.Version, "Engine")
        WriteToLog("Startup", "Elneto Software Add-Ins version: " & GetVersion(), "Engine")

        ' Only ext_cm_Startup is logged as normal. The three other listed modes are logged as
        ' abnormal, and any other mode logs nothing.
        If m_connectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup Then
            WriteToLog("OnConnection", "ConnectMode: AfterStartup (abnormal)", "Engine")
        ElseIf m_connectMode = Extensibility.ext_ConnectMode.ext_cm_CommandLine Then
            WriteToLog("OnConnection", "ConnectMode: CommandLine (abnormal)", "Engine")
        ElseIf m_connectMode = Extensibility.ext_ConnectMode.ext_cm_External Then
            WriteToLog("OnConnection", "ConnectMode: External (abnormal)", "Engine")
        ElseIf m_connectMode = Extensibility.ext_ConnectMode.ext_cm_Startup Then
            WriteToLog("OnConnection", "ConnectMode: Startup (normal)", "Engine")
        End If

        Dim strTempFolder As String
        ' The temp folder is created if it is missing. Otherwise its contents are removed through
        ' YSUtil_RecursiveDeleteFolder, so each logon starts with an emptied temp folder.
        strTempFolder = YSUtil_GetUserTempFolder(True)

        If Not Directory.Exists(strTempFolder) Then
            Directory.CreateDirectory(strTempFolder)
        Else
            YSUtil_RecursiveDeleteFolder(strTempFolder, True)
        End If
        YSUtil_CheckAndSetTrustFolders(m_olApp.Version.Substring(0, 2))
        Exit Sub
LocalErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.InitializeFoldersAndLog")
    End Sub
    ''' <summary>
    ''' m_weCanRun is set True before the permission check, so it stays True even when the user is
    ''' not allowed to run.
    ''' </summary>
    Private Function OnMidPointInitialize() As Boolean
        On Error GoTo LocalErrorHandler
        Dim lErrorLine As Integer = 0
        Dim bAllowedToRun As Boolean = False

        Dim olFolder As Outlook.MAPIFolder
        IdentifyOutlookVersion(m_olApp)

        m_weCanRun = True
        ' This value is read with c_csElnetoSoftware as the application name, not the
        ' per-profile YSUtil_GetAppTitle. A missing value means the user may run.
        bAllowedToRun = CBool(GetSetting(c_csElnetoSoftware, c_csElnetoSoftware, "UserAllowedToRun", "True"))
        ' A False value releases the collections and Outlook references and sets the connect mode
        ' to AfterStartup. The function then exits returning False, so the caller stops and
        ' m_mapiLogonComplete stays unset.
        If Not bAllowedToRun Then
            m_listOfAllModules = Nothing
            m_listOfExplorerButtons = Nothing
            m_listOfExplorerMenus = Nothing
            m_listOfInspectorButtons = Nothing
            m_listOfInspectorMenus = Nothing
            m_listOfWordButtons = Nothing
            m_listOfWordMenus = Nothing
            m_listOfHotkeys = Nothing
            m_listOfSubscribers = Nothing
            m_listOfMappedFolders = Nothing
            m_listOfQueuedEvents = Nothing
            m_olApp = Nothing
            m_addInInstance.Object = Nothing
            m_addInInstance = Nothing
            m_connectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup
            m_olExplorers = Nothing
            z_inspectors = Nothing

            Exit Function
        End If

        lErrorLine = 8
        m_explorersCount = 0
        m_noExplorersWereActiveAtStartup = True

        WriteToLog("OnConnection", "ExplorersCount: " & m_olApp.Explorers.Count, "Engine")
        ' If an explorer already exists, the active one is passed to the NewExplorer handler as
        ' though it had just opened. If not, the state is only logged.
        If m_olApp.Explorers.Count > 0 Then
            m_noExplorersWereActiveAtStartup = False
            m_olExplorers_NewExplorer(m_olApp.ActiveExplorer)
        Else
            lErrorLine = 9
            If m_olApp.ActiveExplorer IsNot Nothing Then
                WriteToLog("OnConnection", "Explorer '" & m_olApp.ActiveExplorer.Caption & "' is now created", "Engine")
            Else
                WriteToLog("OnConnection", "Explorer has not been created (no visible window)", "Engine")
                WriteToLog("OnConnection", "Explorers.Count: " & m_olExplorers.Count, "Engine")
                WriteToLog("OnConnection", "Inspectors.Count: " & z_inspectors.Count, "Engine")
            End If
        End If

        lErrorLine = 10
        ' These values are reset on every logon, whatever was stored before.
        SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "MapInspector", CStr(True))

        SaveSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "YPTemporarilyDisabled", CStr(False))

        m_firstTimeShowingPopupMenu = True
        SaveSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "WindowPositionSetting", "0")

        lErrorLine = 16
        ' A missing value defaults to True, so the first logon on a profile disables the first-run
        ' modules and then stores False, and later logons skip this block.
        Dim bFirstTimeRun As Boolean = CBool(GetSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "FirstTimeRun", CStr(True)))
        If bFirstTimeRun Then
            EnsureFirstRunModulesDisabled()
            SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "ManifestWanted", CStr(False))
            SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "FirstTimeRun", CStr(False))
        End If

        Dim olNS As Outlook.NameSpace = m_olApp.GetNamespace("MAPI")
        m_olFolders = olNS.Folders
        m_itemsList = New Collection(Of Object)
        lErrorLine = 18
        olFolder = olNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        StoreDefaultInbox(olFolder)
        olFolder = Nothing

        ' Under Resume Next, store-mapping failures do not abort startup. A failed CreateObject
        ' leaves the session Nothing, which is checked next.
        On Error Resume Next
        Dim myRDOSession As Redemption.RDOSession
        myRDOSession = CreateObject("SSOutlook.SSRDOSession")
        If myRDOSession Is Nothing Then
            ' IntPtr.Size of 8 means a 64-bit process, which only changes the logged text. In both
            ' branches the user also sees a plain MsgBox, and the function returns False.
            If IntPtr.Size = 8 Then
                YSUtil_MsgBox("Error occurred creating SSOutlook64.dll objects.  Please reinstall as an Administrator.", MsgBoxResult.Ok, "ElnetoSoftware.OnMidPointInitialize")
                MsgBox("An error occurred referencing SSOutlook.dll objects.  Try reinstalling as an Administrator.", , "Elneto Software Add-Ins Error")
            Else
                YSUtil_MsgBox("Error occurred referencing SSOutlook.dll objects.  Please reinstall as an Administrator.", MsgBoxResult.Ok, "ElnetoSoftware.OnMidPointInitialize")
                MsgBox("An error occurred referencing SSOutlook.dll objects.  Try reinstalling as an Administrator.", , "Elneto Software Add-Ins Error")
            End If
            m_olApp = Nothing
            m_olExplorers = Nothing
            Return False
        End If

        myRDOSession.MAPIOBJECT = olNS.MAPIOBJECT

        ' Read here for the Quit handler, which skips Cleanup when this is True.
        m_fastShutdownSupported = myRDOSession.FastShutdownSupported

        CacheCurrentUsersEmailAddress(myRDOSession)

        Dim myStores As Redemption.RDOStores = myRDOSession.Stores
        m_rdoStore = myStores.DefaultStore
        WriteToLog("OnConnection", "Mapping default store: " & m_rdoStore.Name, "Engine")

        Dim myStore As Redemption.RDOStore
        ' Redemption store indexes start at 1. Only the first delegate Exchange mailbox has its
        ' inbox IDs stored, because of the Exit For. If no such store exists, both ID fields keep
        ' their earlier values.
        For i = 1 To myStores.Count
            myStore = myStores(i)
            If myStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox Then
                Dim oInbox As Redemption.RDOFolder2 = CType(myStore.GetDefaultFolder(Global.Redemption.rdoDefaultFolders.olFolderInbox), Redemption.RDOFolder2)
                WriteToLog("OnConnection", "Mapping shared mailbox: " & oInbox.FolderPath & " in store " & myStore.Name, "Engine")
                m_sharedMailboxDefaultInboxEntryId = oInbox.EntryID
                m_sharedMailboxDefaultInboxStoreId = oInbox.StoreID
                oInbox = Nothing
                Exit For
            End If
            myStore = Nothing
        Next
        myStore = Nothing
        myStores = Nothing
        myRDOSession = Nothing
        ' Clears any error skipped under Resume Next before the handler is switched back on.
        Err.Clear()

        On Error GoTo LocalErrorHandler

        lErrorLine = 16

        ' Modules load last, after the settings, inbox and shared-mailbox IDs they may read are in
        ' place.
        LoadModules()

        olNS = Nothing
        Return True

LocalErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & lErrorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.OnMidpointInitialize")
    End Function

    ''' <summary>
    ''' Caches the user's SMTP address and name only when the network is up and the session is
    ''' online. Once any value is stored, including "Unknown", later calls log and return without
    ''' querying.
    ''' </summary>
    Private Sub CacheCurrentUsersEmailAddress(ByVal myRDOSession As Redemption.RDOSession)
        On Error GoTo LocalErrorHandler
        Const c_sProcName As String = "CacheCurrentUsersEmailAddress"

        WriteToLog(c_sProcName, "Entering", "Engine")
        WriteToLog(c_sProcName, "Offline: " & myRDOSession.Offline, "Engine")
        WriteToLog(c_sProcName, "Network available: " & My.Computer.Network.IsAvailable, "Engine")

        If My.Computer.Network.IsAvailable AndAlso Not myRDOSession.Offline Then
            If GetSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "UserSMTPAddress", "") <> "" Then
                WriteToLog(c_sProcName, "Email address already cached", "Engine")
                Exit Sub
            Else
                Dim olAE As Redemption.RDOAddressEntry = myRDOSession.CurrentUser
                Dim sSMTPAddress As String = olAE.SMTPAddress
                Dim sName As String = olAE.Name
                ' If the current user has no SMTP address, the default store account's user is
                ' tried, and the name is taken from that same entry. For example, with "" from
                ' both entries, "Unknown" is cached along with the second entry's name.
                If sSMTPAddress = "" Then
                    Dim olAE2 As Redemption.RDOAddressEntry = myRDOSession.Stores.DefaultStore.StoreAccount.CurrentUser
                    sSMTPAddress = olAE2.SMTPAddress
                    If sSMTPAddress = "" Then
                        sSMTPAddress = "Unknown"
                    End If
                    sName = olAE2.Name
                End If
                SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "UserSMTPAddress", sSMTPAddress)
                SaveSetting(YSUtil_GetAppTitle, c_csElnetoSoftware, "UserName", sName)
            End If
        End If

        WriteToLog(c_sProcName, "Leaving", "Engine")
        Exit Sub
LocalErrorHandler:
        YSUtil_MsgBox("Error occurred. Reason: " & Err.Description, , c_csElnetoSoftware & "." & c_sProcName)
    End Sub

End Class
