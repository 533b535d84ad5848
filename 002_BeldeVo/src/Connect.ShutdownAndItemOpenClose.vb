' Connects the add-in's shutdown and Outlook's item lifecycle to its loaded modules. Outlook's
' ItemLoad event puts each loading item into a typed WithEvents field chosen by its Class value.
' That field's Open handler then restarts a shared one-shot timer while m_waitingOnItemLoading is
' True. When the timer fires, it clears the flag and passes z_inspector to every enabled module in
' m_listOfAllModules, so a burst of opens produces one notification. Close handlers release and
' clear the matching field, and OnBeginShutdown sets the flag that OnDisconnection reads to decide
' whether to call Cleanup.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Collections.ObjectModel
Imports ElnetoInterfaceEngine
Imports ElnetoTimers
Imports Microsoft.VisualBasic.FileIO
Imports ElnetoShared

Partial Public Class Connect

    ''' <summary>
    ''' Disables every module in m_listOfAllModules in list order and then hides the main window.
    ''' Any error jumps to Err_Routine, which shows a message box. In that case the remaining
    ''' modules are skipped and the window stays visible. No path assigns the result, so callers
    ''' always receive 0.
    ''' </summary>
    Private Function DisableAllModules() As Integer


        On Error GoTo Err_Routine

        Dim i As Integer

        ' Holds the current module for one pass of the loop only. It is set to Nothing at the end
        ' of each pass and again in the error path.
        Dim theModuleInstance As ElnetoInterfaceEngine.IModuleAPI
        Dim moduleSettingEnabled As Boolean

        WriteToLog("DisableAllModules", "Disabling all modules...", "Engine")

        For i = 0 To m_listOfAllModules.Count - 1
            'Unload the module
            theModuleInstance = CType(m_listOfAllModules.Item(i), CModuleRecord).ModuleInstance

            ' Reads the module's saved enabled value before the disable call so it can be written
            ' back afterwards. A missing entry defaults to the text of False. CBool accepts "True"
            ' or "False" and raises an error for any other stored text, which sends control to
            ' Err_Routine.
            moduleSettingEnabled = CBool(GetSetting(YSUtil_GetAppTitle, _
                                                                "ElnetoSoftware", _
                                                                theModuleInstance.RegistryName, _
                                                                CStr(False)))

            ' The disable goes through this class's own IEngineAPI implementation, and its
            ' returned status is ignored. Whatever that step does to the stored setting, the
            ' SaveSetting call after it restores the value read above.
            Call IEngineAPI_YSDisableModule(theModuleInstance.RegistryName)

            '(so that we remember that if the state of the original module was enabled
            ' when the program shuts down so that we can enable it again when the program starts up.)
            SaveSetting(YSUtil_GetAppTitle, _
                        "ElnetoSoftware", _
                        theModuleInstance.RegistryName, _
                        CStr(moduleSettingEnabled))

            ' Releasing the local reference each pass means the error path never holds a module
            ' left over from an earlier iteration.
            theModuleInstance = Nothing
        Next

        ' m_mainWindowAvailable guards the Hide call, so no form is touched when the main window
        ' was never made available.
        If m_mainWindowAvailable Then
            m_frmMainWindow.Hide()
        End If
        Exit Function

Err_Routine:
        ' Only the first error is reported, since Err_Routine is never left to resume the loop;
        ' Err.Description carries the text of that failure.
        YSUtil_MsgBox("Error occured.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.DisableAllModules")


        theModuleInstance = Nothing
    End Function
    '########################################
    '
    '         Implementation of interface ElnetoInterfaceEngine     
    '######################################
#Region "ElnetoInterfaceEngine.IEngineAPI"

    ''' <summary>
    ''' Entry point of the engine interface that forwards the module name directly to
    ''' DisableOneModule and returns its result unchanged. The name is taken ByRef, as the interface
    ''' declares it.
    ''' </summary>
    Private Function IEngineAPI_YSDisableModule(ByRef theModuleName As String) As Integer Implements ElnetoInterfaceEngine.IEngineAPI.YSDisableModule

        IEngineAPI_YSDisableModule = DisableOneModule(theModuleName)

    End Function


#End Region

#Region "Implementation of IDTExtensibility2 interface"
    ''' <summary>
    ''' Runs before OnDisconnection when the host shuts down. The flag it sets on Global_Renamed
    ''' tells OnDisconnection to skip Cleanup.
    ''' </summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        Global_Renamed.m_shuttingDown = True
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        'This is called when the add-in is unloaded and shouldn't be confused with when the add-ins
        ' main window is closed. This event is fired when you close your application.
        'This is called automatically AFTER OnBeginShutdown

        On Error Resume Next

        ' Progress marker that is advanced as steps finish and is included in the error message
        ' text to show how far the routine got.
        Dim currentLineOfCodeNumber As Integer
        currentLineOfCodeNumber = 2

        WriteToLog("OnDisconnection", "ElnetoSoftware is stopping", "Engine")
        currentLineOfCodeNumber = 4


        ' Cleanup runs here only while m_shuttingDown is still False, meaning the add-in is
        ' disconnected without OnBeginShutdown having run first. During a host shutdown, only the
        ' log line is written. Under On Error Resume Next, an error from WriteToLog or Cleanup is
        ' passed over and execution continues.
        If Global_Renamed.m_shuttingDown = False Then
            Call Cleanup()
            Exit Sub

Err_Routine:
            YSUtil_MsgBox("Error occurred at line " & CStr(currentLineOfCodeNumber) & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.Disconnection")

            Err.Clear()
        End If
    End Sub
#End Region
#Region "event m_olApp_ItemLoad methods"
    ''' <summary>
    ''' Called by Outlook for each item as it loads. Item is late-bound under Option Strict Off, so
    ''' every comparison reads Item.Class through COM. The matching branch stores the item in its
    ''' WithEvents field, which attaches that field's Open and Close handlers. A later load of the
    ''' same class replaces the reference, so only the most recently loaded item of each class
    ''' raises events here.
    ''' </summary>
    Private Sub m_olApp_ItemLoad(ByVal Item As Object) Handles m_olApp.ItemLoad
        On Error GoTo Err_Routine

        WriteToLog("ItemLoad", "Item " & OutlookTypeName(Item) & " (" & Item.Class & ") starting to load", "Engine")

        If Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMail Then
            m_olMailItem = CType(Item, Microsoft.Office.Interop.Outlook.MailItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olPost Then
            m_olPostItem = CType(Item, Microsoft.Office.Interop.Outlook.PostItem)
        ElseIf Item.class = Microsoft.Office.Interop.Outlook.OlObjectClass.olAppointment Then
            m_olAppointmentItem = CType(Item, Microsoft.Office.Interop.Outlook.AppointmentItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingCancellation Or _
               Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingRequest Or _
               Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseNegative Or _
               Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponsePositive Or _
               Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseTentative Then
            ' All five meeting classes share the MeetingItem type and one field, so a request and
            ' a response loaded one after another overwrite each other. The conditions are joined
            ' with Or, so all five are evaluated even after one matches.
            m_olMeetingItem = CType(Item, Microsoft.Office.Interop.Outlook.MeetingItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olContact Then
            m_olContactItem = CType(Item, Microsoft.Office.Interop.Outlook.ContactItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olDistributionList Then
            m_olDistListItem = CType(Item, Microsoft.Office.Interop.Outlook.DistListItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olTask Then
            m_olTaskItem = CType(Item, Microsoft.Office.Interop.Outlook.TaskItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequest Then
            m_olTaskRequestItem = CType(Item, Microsoft.Office.Interop.Outlook.TaskRequestItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestAccept Then
            m_olTaskRequestAcceptItem = CType(Item, Microsoft.Office.Interop.Outlook.TaskRequestAcceptItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestDecline Then
            m_olTaskRequestDeclineItem = CType(Item, Microsoft.Office.Interop.Outlook.TaskRequestDeclineItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestUpdate Then
            m_olTaskRequestUpdateItem = CType(Item, Microsoft.Office.Interop.Outlook.TaskRequestUpdateItem)
        ElseIf Item.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olReport Then
            m_olReportItem = CType(Item, Microsoft.Office.Interop.Outlook.ReportItem)

        Else
            ' Items of any other class are only logged. Nothing is stored, so no Open or Close
            ' handler in this class fires for them.
            WriteToLog("ItemLoad", "Warning: Item " & OutlookTypeName(Item) & " (" & Item.Class & ") not requested to be mapped", "Engine")
        End If

        Exit Sub

Err_Routine:
        ' If the error came after an assignment, that field stays set and its handlers remain
        ' attached.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.olApp.ItemLoad")
    End Sub
    ''' <summary>
    ''' Fires when the shared timer runs out after the last Open event in a burst. Clearing
    ''' m_waitingOnItemLoading and stopping the timer first makes each tick one-shot: later Open
    ''' events return early until the flag is set True again.
    ''' </summary>
    Private Sub m_waitingOnItemLoadingTimer_TimerTick() Handles m_waitingOnItemLoadingTimer.TimerTick
        On Error GoTo Err_Routine

        m_waitingOnItemLoading = False
        m_waitingOnItemLoadingTimer.StopTimer()

        WriteToLog("WaitingOnItemLoadingTimerEvent", "Notifying " & m_listOfAllModules.Count & " modules of new inspector", "Engine")

        Dim i As Integer

        Dim theModuleRecord As CModuleRecord
        Dim theModuleInstance As ElnetoInterfaceEngine.IModuleAPI

        ' Modules are visited in list order, and disabled records are skipped. An exception thrown
        ' by a module jumps to Err_Routine, so the modules after it are not notified for this
        ' burst. Because the flag is already cleared, nothing retries them.
        For i = 0 To m_listOfAllModules.Count - 1
            theModuleRecord = CType(m_listOfAllModules(i), CModuleRecord)
            WriteToLog("WaitingOnItemLoadingTimerEvent", "Module " & i & " enabled: " & theModuleRecord.Enabled, "Engine")

            If theModuleRecord.Enabled Then
                theModuleInstance = theModuleRecord.ModuleInstance


                WriteToLog("WaitingOnItemLoadingTimerEvent", "Notifying " & theModuleInstance.RegistryName & " about new inspector", "Engine")

                ' Every enabled module receives the same z_inspector object; none of the item
                ' fields are passed along.
                theModuleInstance.YSInspectorOpen(z_inspector)
                theModuleInstance = Nothing
            End If
            theModuleRecord = Nothing
        Next
        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.WaitingOnItemLoadingTimerEvent")
    End Sub
    ''' <summary>
    ''' Open handler for the current MailItem. Cancel is never set, so the open always goes ahead.
    ''' The handler does nothing beyond logging unless m_waitingOnItemLoading is True.
    ''' </summary>
    Private Sub m_olMailItem_Open(ByRef Cancel As Boolean) Handles m_olMailItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "MailItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        ' The timer is created by the first Open that needs it and is kept in
        ' m_waitingOnItemLoadingTimer for reuse by the Open handler of every item type.
        ' CallerFriendlyName and CallerSection are set only at creation.
        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            ' Stopping a running timer and starting it again turns repeated opens into one tick.
            ' For example, with an Interval of 500, opens at 0 and 300 give a single tick near 800
            ' in the same units, not two ticks.
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        ' Interval is applied again on every start, so a change to
        ' m_waitingOnItemLoadingTimerInterval between opens takes effect at the next Open.
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        ' ourItemClass names the handler in both the log source and this error title.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Close handler for the current MailItem. The reference goes to YSUtil_DestroyComObject while
    ''' the field still holds it. Setting the WithEvents field to Nothing then detaches both
    ''' handlers, so the closed item raises nothing more here and the next mail ItemLoad can attach
    ''' a fresh one.
    ''' </summary>
    Private Sub m_olMailItem_Close() Handles m_olMailItem.Close
        Call YSUtil_DestroyComObject(m_olMailItem)
        m_olMailItem = Nothing

        WriteToLog("MailItem.CloseEvent", "Close Event called", "Engine")

        ' Forces a collection now, so managed objects left unreferenced by the release are
        ' gathered at once rather than at a later, unpredictable point.
        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' PostItem Open runs the same gate and timer steps against the same flag and timer. A post
    ''' opened shortly after a mail item therefore extends the same wait instead of starting a
    ''' second one.
    ''' </summary>
    Private Sub m_olPostItem_Open(ByRef Cancel As Boolean) Handles m_olPostItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "PostItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()
        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' PostItem Close has no On Error handler, so an exception from the release, logging or
    ''' collection propagates out of the event handler.
    ''' </summary>
    Private Sub m_olPostItem_Close() Handles m_olPostItem.Close
        Call YSUtil_DestroyComObject(m_olPostItem)
        m_olPostItem = Nothing

        WriteToLog("PostItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' Only the log text and error title set this handler apart from the other Open handlers. A
    ''' change to the gate or timer steps has to be made in every copy to keep all item types
    ''' behaving alike.
    ''' </summary>
    Private Sub m_olAppointmentItem_Open(ByRef Cancel As Boolean) Handles m_olAppointmentItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "AppointmentItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub


        ' Lazy creation here reuses the same shared timer, whichever item type opens first.
        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Closing clears only m_olAppointmentItem. The flag and the timer are untouched, so a pending
    ''' tick still notifies modules even if the item was closed before the timer ran out.
    ''' </summary>
    Private Sub m_olAppointmentItem_Close() Handles m_olAppointmentItem.Close
        Call YSUtil_DestroyComObject(m_olAppointmentItem)
        m_olAppointmentItem = Nothing

        WriteToLog("AppointmentItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' This one field covers requests, cancellations and all three response kinds. Opening any of
    ''' them while the flag is True restarts the shared timer.
    ''' </summary>
    Private Sub m_olMeetingItem_Open(ByRef Cancel As Boolean) Handles m_olMeetingItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "MeetingItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' After this runs, a meeting item of one of the five classes must be loaded again before any
    ''' meeting Open event is heard here.
    ''' </summary>
    Private Sub m_olMeetingItem_Close() Handles m_olMeetingItem.Close
        Call YSUtil_DestroyComObject(m_olMeetingItem)
        m_olMeetingItem = Nothing

        WriteToLog("MeetingItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' TaskItem Open follows the same gate: with the flag False it only logs and returns, leaving
    ''' the timer as it is.
    ''' </summary>
    Private Sub m_olTaskItem_Open(ByRef Cancel As Boolean) Handles m_olTaskItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "TaskItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Clearing the task field does not affect the separate task request fields, which keep their
    ''' own items and handlers.
    ''' </summary>
    Private Sub m_olTaskItem_Close() Handles m_olTaskItem.Close
        Call YSUtil_DestroyComObject(m_olTaskItem)
        m_olTaskItem = Nothing

        WriteToLog("TaskItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Accept responses to task requests have their own field and handler pair, separate from
    ''' TaskRequestItem.
    ''' </summary>
    Private Sub m_olTaskRequestAcceptItem_Open(ByRef Cancel As Boolean) Handles m_olTaskRequestAcceptItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "TaskRequestAcceptItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Release, clear, log and collect run in the same order as every other Close handler. The
    ''' clear must follow the release call, because the field is what passes the reference to it.
    ''' </summary>
    Private Sub m_olTaskRequestAcceptItem_Close() Handles m_olTaskRequestAcceptItem.Close
        Call YSUtil_DestroyComObject(m_olTaskRequestAcceptItem)
        m_olTaskRequestAcceptItem = Nothing

        WriteToLog("TaskRequestAcceptItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Decline responses restart the shared timer exactly as the other item types do.
    ''' </summary>
    Private Sub m_olTaskRequestDeclineItem_Open(ByRef Cancel As Boolean) Handles m_olTaskRequestDeclineItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "TaskREquestDeclineItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' After this handler runs, the decline field stays Nothing until the next decline item is
    ''' loaded.
    ''' </summary>
    Private Sub m_olTaskRequestDeclineItem_Close() Handles m_olTaskRequestDeclineItem.Close
        Call YSUtil_DestroyComObject(m_olTaskRequestDeclineItem)
        m_olTaskRequestDeclineItem = Nothing

        WriteToLog("TaskRequestDeclineItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' TaskRequestItem Open is reached only after ItemLoad matched olTaskRequest and stored the
    ''' item.
    ''' </summary>
    Private Sub m_olTaskRequestItem_Open(ByRef Cancel As Boolean) Handles m_olTaskRequestItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "TaskRequestItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Closing the request leaves any accept, decline or update item held in its own field
    ''' untouched.
    ''' </summary>
    Private Sub m_olTaskRequestItem_Close() Handles m_olTaskRequestItem.Close
        Call YSUtil_DestroyComObject(m_olTaskRequestItem)
        m_olTaskRequestItem = Nothing

        WriteToLog("TaskRequestItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' Update items share the flag and timer, so an update opened alongside other items joins the
    ''' same burst.
    ''' </summary>
    Private Sub m_olTaskRequestUpdateItem_Open(ByRef Cancel As Boolean) Handles m_olTaskRequestUpdateItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "TaskRequestUpdateItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' The log source text here is the literal given below, not built from a constant as in the
    ''' Open handlers.
    ''' </summary>
    Private Sub m_olTaskRequestUpdateItem_Close() Handles m_olTaskRequestUpdateItem.Close
        Call YSUtil_DestroyComObject(m_olTaskRequestUpdateItem)
        m_olTaskRequestUpdateItem = Nothing

        WriteToLog("TaskRequestUpdaetItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' ContactItem Open uses the same lazy timer creation and restart, so the first contact opened
    ''' may be the call that creates the timer.
    ''' </summary>
    Private Sub m_olContactItem_Open(ByRef Cancel As Boolean) Handles m_olContactItem.Open
        On Error GoTo Err_Routine

        Const ourItemClass As String = "ContactItem"

        WriteToLog(ourItemClass & ".OpenEvent", ourItemClass & " loading notification wanted: " & m_waitingOnItemLoading, "Engine")

        If m_waitingOnItemLoading = False Then Exit Sub

        If m_waitingOnItemLoadingTimer Is Nothing Then
            m_waitingOnItemLoadingTimer = New ElnetoTimers.COutlookTimer
            m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
            m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
        Else
            m_waitingOnItemLoadingTimer.StopTimer()
        End If
        m_waitingOnItemLoadingTimer.Interval = m_waitingOnItemLoadingTimerInterval
        m_waitingOnItemLoadingTimer.StartTimer()

        Exit Sub

Err_Routine:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware." & ourItemClass & ".OpenEvent")
    End Sub
    ''' <summary>
    ''' Once the contact field is cleared, a contact must be loaded again before its Open or Close
    ''' events reach this class.
    ''' </summary>
    Private Sub m_olContactItem_Close() Handles m_olContactItem.Close
        Call YSUtil_DestroyComObject(m_olContactItem)
        m_olContactItem = Nothing

        WriteToLog("ContactItem.CloseEvent", "Close Event called", "Engine")

        System.GC.Collect()
    End Sub
#End Region
End Class
