' Handles the engine's startup, its tracking of Outlook windows and the helper services it offers
' to hosted modules. At startup, OnStartupCompleteInitialize applies the StartUpEnableAddins and
' StartUpDisableAddins lists and opens each enabled module against the active explorer. It then
' runs the security or update check, and may start a shared mailbox timer and a queue display
' window. New explorers are tracked in ten fixed slots, and closing the last explorer while no
' inspector is open triggers Cleanup. Other members report module details as "; "-separated
' strings, disable modules, wrap e-mail and message sending, and find existing explorer menu
' buttons for modules. They all share m_listOfAllModules, whose order sets module numbering and
' notification order.
Imports System.Convert
Imports System.Text
Imports ElnetoEngineInterface
Imports ElnetoEngineInterface.TutisConstants
Imports ElnetoInterfaceEngine
Imports System.Threading
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports ElnetoRegistration
Imports ElnetoShared

Partial Public Class Connect

#Region "Methods"
    ''' <summary>
    ''' Runs once Outlook has finished starting. iLineNumber is a breadcrumb updated before each
    ''' stage, so the error handler can report which stage failed. The result is set to True only
    ''' near the end, so an error raised before that leaves it False.
    ''' </summary>
    Private Function OnStartupCompleteInitialize() As Boolean
        On Error GoTo L0
        Dim iLineNumber As Integer = 4
        Dim oModuleRecord As CModuleRecord
        Dim oYSModule As IModuleAPI
        Dim x As Integer
        Dim iStopIndex As Integer
        Dim iModuleIndex As Integer
        Dim iInterval As Integer

        ' Without an application object, every stage here is skipped except the event timer and
        ' the optional queue window.
        If m_olApp IsNot Nothing Then
            iLineNumber = 100
            WriteToLog("OnStartupComplete", "ExplorersCount: " & CStr(m_olApp.Explorers.Count), "Engine")

            If m_olApp.ActiveExplorer IsNot Nothing Then
                If m_HasVolLicx Then
                    If m_VolLicx.StartUpEnableAddins IsNot Nothing Then
                        ' Each name in the enable list is written as "True" under its own registry
                        ' value. Each name in the disable list is written as "False" and disabled
                        ' at once. Because this runs before the module loop, a matching module
                        ' already has Enabled set to False and is not opened below.
                        iStopIndex = m_VolLicx.StartUpEnableAddins.Count - 1
                        For iModuleIndex = 0 To iStopIndex
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", m_VolLicx.StartUpEnableAddins(iModuleIndex), "True")
                        Next
                    End If

                    If m_VolLicx.StartUpDisableAddins IsNot Nothing Then
                        iStopIndex = m_VolLicx.StartUpDisableAddins.Count - 1
                        For iModuleIndex = 0 To iStopIndex
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", m_VolLicx.StartUpDisableAddins(iModuleIndex), "False")
                            DisableOneModule(m_VolLicx.StartUpDisableAddins(iModuleIndex))
                        Next
                    End If
                End If

                iLineNumber = 6
                ' Only enabled records get YSExplorerOpen with the current active explorer. The
                ' startup window therefore reaches modules through the same call used for any
                ' explorer, in list order.
                For x = 0 To m_listOfAllModules.Count - 1 Step 1
                    oModuleRecord = m_listOfAllModules(x)
                    oYSModule = oModuleRecord.ModuleInstance
                    WriteToLog("OnStartupComplete", "Preparing " & oYSModule.FriendlyName, "Engine")
                    If oModuleRecord.Enabled Then
                        iLineNumber = 60
                        If "success" = "success" Then
                            WriteToLog("LoadOneModule", "Started " & oYSModule.FriendlyName & " (v" & oYSModule.Version & ")", "Engine")
                            oYSModule.YSExplorerOpen(m_olApp.ActiveExplorer)
                        Else
                            CYSUtil.YSUtil_MsgBox("Error occurred.  Module " & oYSModule.FriendlyName & " failed to startup", MsgBoxStyle.OkOnly, "")
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", oYSModule.RegistryName, CStr(False))
                            oModuleRecord.Enabled = False
                        End If
                    End If
                    oYSModule = Nothing
                    oModuleRecord = Nothing
                Next x
                iLineNumber = 7
            End If

            iLineNumber = 10

            Dim sLogFileWanted As String
            ' The setting is parsed with CInt. A non-numeric value raises an error, which reaches
            ' the handler with breadcrumb 10.
            sLogFileWanted = GetSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "LogFileWanted", "0")
            If CInt(sLogFileWanted) <> 0 Then
                LogMachineInformation(m_olApp)
            End If

            ' The CTutis helper is created only once and given this engine as its Engine property.
            ' Later runs reuse the existing instance.
            If m_tutis Is Nothing Then
                m_tutis = New CTutis
                m_tutis.Engine = Me
            End If

            WriteToLog("OnStartupCompleteInitialize", "Check For Security", "Engine")
            ' AutoUpdateCheckWanted decides whether a combined security-then-update check runs, or
            ' only the security check with an empty argument.
            If AutoUpdateCheckWanted() Then
                m_tutis.CheckForSecurityThenUpdates()
            Else
                m_tutis.CheckForSecurity("")
            End If

            iLineNumber = 16
            Dim sAllowBackPropagation As String
            sAllowBackPropagation = GetSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "AllowBackPropagation", "0")
            ' A timer is created only when AllowBackPropagation is non-zero, no timer exists yet
            ' and the interval is non-zero. The setting is in seconds, so the default "10" becomes
            ' an Interval of 10000 ms. A value of 0 counts as False in the If and leaves no timer.
            If CInt(sAllowBackPropagation) <> 0 Then
                If m_timer Is Nothing Then
                    Dim sSharedMailboxInterval As String
                    sSharedMailboxInterval = GetSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "SharedMailboxInterval", "10")
                    iInterval = CInt(sSharedMailboxInterval)
                    If iInterval Then
                        m_timer = New ElnetoTimers.COutlookTimer
                        m_timer.CallerSection = "ElnetoSoftwareSharedMailboxTimer"
                        m_timer.CallerFriendlyName = "Elneto Software Add-Ins Shared Mailbox Timer"
                        m_timer.Interval = iInterval * 1000
                        m_timer.StartTimer()
                        WriteToLog("OnStartupComplete", "Enabling timer with a " & CStr(iInterval) & " second interval", "Engine")
                    End If
                End If
            End If

            iLineNumber = 18
            WriteToLog("OnStartupCompleteInitialize", "Explorers.Count: " & CStr(m_olExplorers.Count) & "; Inspectors.Count: " & CStr(z_inspectors.Count), "Engine")
            ' When Outlook opens straight into an item window (no explorers and exactly one
            ' inspector), modules received no explorer at startup. They are told about that
            ' inspector instead.
            If m_olExplorers.Count = 0 And z_inspectors.Count = 1 Then
                NotifyModulesOfNewInspector()
            End If
        End If

        OnStartupCompleteInitialize = True
        ' The event timer starts whether or not m_olApp was present.
        EventTimer.SetEventTimer()

        ' The ShowQueue string is converted implicitly to Boolean, so "True" and "False" both
        ' work. The form receives the engine's own subscriber and queue lists, not copies made
        ' here.
        If GetSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "ShowQueue", "False") Then
            m_frmQueueDisplay = New frmQueue
            m_frmQueueDisplay.ListOfSubscribers = m_listOfSubscribers
            m_frmQueueDisplay.ListOfQueuedEvents = m_listOfQueuedEvents
            m_frmQueueDisplay.ListOfQueuedHistory = m_listOfQueuedHistory
            m_frmQueueDisplay.ListOfQueueProcessing = m_listOfQueueProcessing
            m_frmQueueDisplay.Show()
        End If

        Exit Function

L0:
        MsgBox("Error occurred at line " & CStr(iLineNumber) & ".  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.OnStartupCompleteInitialize")
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(iLineNumber) & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.OnStartupCompleteInitialize")
    End Function

    'Notifies modules that they should populate some interface items of the an explorer
    Private Function NotifyModulesOfNewInspector() As Boolean
        ' Calls YSInspectorOpen with the active inspector on each enabled module in list order and
        ' skips disabled records. An error stops the loop at that module, reports it and leaves
        ' the result False, so later modules are not notified.
        On Error GoTo L0

        Dim oModuleRecord As CModuleRecord
        Dim oYSModule As IModuleAPI
        Dim x As Integer

        WriteToLog("NotifyModulesOfNewInspector", "Preparing to notify " & CStr(m_listOfAllModules.Count) & " modules", "Engine")
        For x = 0 To m_listOfAllModules.Count - 1
            oModuleRecord = m_listOfAllModules(x)
            oYSModule = oModuleRecord.ModuleInstance
            If oModuleRecord.Enabled Then
                WriteToLog("NotifyModulesOfNewInspector", "Notifying " & oYSModule.FriendlyName, "Engine")
                oYSModule.YSInspectorOpen(m_olApp.ActiveInspector)
            End If
            oYSModule = Nothing
        Next x

        Return True
L0:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.NotifyModulesOfNewInspector")
    End Function

    ''' <summary>
    ''' Reverses EncryptBase64. A leading "X64" is stripped if present, otherwise the whole key is
    ''' treated as Base64, and the decoded bytes are read as UTF-8. For example, "X64YWI=" gives
    ''' "ab". Input that is not valid Base64 raises an exception to the caller, because this method
    ''' has no handler.
    ''' </summary>
    Public Function DecryptBase64(ByVal key As String) As String _
    Implements ITutis.DecryptBase64

        Dim varBytes As Byte()
        Dim strReturn As String
        Dim decryptMe As String

        If key.StartsWith("X64") Then
            decryptMe = key.Substring(3, key.Length - 3)
        Else
            decryptMe = key
        End If

        varBytes = FromBase64String(decryptMe)
        strReturn = Encoding.UTF8.GetString(varBytes)
        Return strReturn

    End Function

    ''' <summary>
    ''' Encodes the UTF-8 bytes of rawKey as Base64 and adds "X64" in front, which lets
    ''' DecryptBase64 recognise the format. For example, "ab" becomes "X64YWI=", and an empty string
    ''' gives just "X64".
    ''' </summary>
    Public Function EncryptBase64(ByVal rawKey As String) As String _
   Implements ITutis.EncryptBase64

        Dim varBytes As Byte()
        Dim strReturn As String

        varBytes = Encoding.UTF8.GetBytes(rawKey)
        strReturn = "X64" & ToBase64String(varBytes)
        Return strReturn

    End Function
    ''' <summary>
    ''' Builds one "key=value; " string with the OS name, Outlook version, process bitness, culture
    ''' tag, user address and every add-in. The engine is always entry 1 and modules follow from 2
    ''' in list order. With two modules, AddInCount=3 and their keys are AddInName2 and AddInName3.
    ''' Under On Error Resume Next a failing step is skipped and the rest of the string is still
    ''' built.
    ''' </summary>
    Public Function FetchEngineVersion() As String _
    Implements IEngineAPI.FetchEngineVersion, ITutis.FetchEngineVersion
        On Error Resume Next
        Dim strVersionInfo As String
        strVersionInfo = "WindowsVersion=" & My.Computer.Info.OSFullName
        ' An empty OSFullName is replaced with "Unknown" so the WindowsVersion value is never
        ' blank.
        If strVersionInfo = "" Then
            WriteToLog("FetchEngineVersion", "Error occurred.  Missing component WMI on this machine.", "Engine")
            strVersionInfo = "WindowsVersion=Unknown"
            Err.Clear()
        End If

        'Outlook Version
        strVersionInfo = strVersionInfo & "; " & "OutlookVersion=" & m_olApp.Version

        'Bitness
        If Environment.Is64BitProcess Then
            strVersionInfo = strVersionInfo & "; " & "Bitness=64bit"
        Else
            strVersionInfo = strVersionInfo & "; " & "Bitness=32bit"
        End If

        'Country Code
        strVersionInfo = strVersionInfo & "; " & "CountryCode=" & Globalization.CultureInfo.CurrentCulture.IetfLanguageTag

        'Email Address
        strVersionInfo = strVersionInfo & "; " & "EmailAddress=" & m_currentUserSMTPAddress

        'Engine
        strVersionInfo = strVersionInfo & "; " & "AddInCount=" & CStr(m_listOfAllModules.Count + 1)
        strVersionInfo = strVersionInfo & "; " & "AddInName1=BeldeVo"
        strVersionInfo = strVersionInfo & "; " & "AddInFriendlyName1=BeldeVo"
        strVersionInfo = strVersionInfo & "; " & "AddInVersion1=" & My.Application.Info.Version.ToString & "; "

        Dim oModuleRecord As CModuleRecord
        Dim oYSModule As IModuleAPI
        Dim oActivation As CActivation
        Dim x As Integer
        Dim strName As String
        Dim strFriendlyName As String
        Dim strVersion As String
        Dim strKey As String
        Dim strNoCodeWanted As String
        For x = 1 To m_listOfAllModules.Count
            oModuleRecord = m_listOfAllModules(x - 1)
            oYSModule = oModuleRecord.ModuleInstance
            ' Each module's install key comes from a CActivation built from the module's
            ' RegistryName and its Key converted with CInt.
            oActivation = New CActivation(oYSModule.RegistryName, CInt(oYSModule.Key))
            strName = "AddInName" & CStr(x + 1) & "=" & oYSModule.RegistryName
            strFriendlyName = "AddInFriendlyName" & CStr(x + 1) & "=" & oYSModule.FriendlyName
            strVersion = "AddInVersion" & CStr(x + 1) & "=" & oYSModule.Version
            strNoCodeWanted = ""
            strKey = "InstallKey" & CStr(x + 1) & "=" & oActivation.FetchInstallKey(strNoCodeWanted)
            ' Each module block ends with "; ", matching the separator placed after the engine's
            ' AddInVersion1.
            strVersionInfo = strVersionInfo & strName & "; " & strFriendlyName & "; " & strVersion & "; " & strKey & "; "
            oActivation = Nothing
            oYSModule = Nothing
            oModuleRecord = Nothing
        Next
        Return strVersionInfo
L0:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, CType(0, MsgBoxResult), "ElnetoSoftware.FetchEngineVersion")
    End Function

    Public Function FetchModuleDetails(Optional ByVal moduleName As String = "") As String _
         Implements IEngineAPI.FetchModuleDetails, ITutis.FetchModuleDetails
        ' Produces a string in the form RegistryName;Friendly Name;Version for the requested module.  If
        ' no argument is passed in the module name, then a semicolon delimited string for all known modules
        ' is passed back in a similar format.  The modules are
        ' added to the list in the exact order that they were identified by this engine.  In other words, the
        ' order of the list may not be alphabetical order or any other predictable order.

        On Error GoTo L1

        FetchModuleDetails = ""
        Dim x As Integer
        Dim oYSModule As IModuleAPI
        Dim moduleNameRequested = ""

        ' A given name returns only the first module whose RegistryName equals it; an unknown name
        ' gives an empty string. The full list takes no account of Enabled, so disabled modules
        ' appear too.
        If moduleName <> "" Then
            WriteToLog("FetchEnabledModuleDetails", "Fetching module " & moduleName, "Engine")
            For x = 0 To m_listOfAllModules.Count - 1
                oYSModule = CType(m_listOfAllModules(x), CModuleRecord).ModuleInstance
                If oYSModule.RegistryName = moduleName Then
                    moduleNameRequested = oYSModule.RegistryName & "; " & oYSModule.FriendlyName & "; " & oYSModule.Version
                    Exit For
                End If
                oYSModule = Nothing
            Next
        Else
            WriteToLog("FetchEnabledModuleDetails", "Fetching list of modules", "Engine")
            For x = 0 To m_listOfAllModules.Count - 1
                oYSModule = CType(m_listOfAllModules(x), CModuleRecord).ModuleInstance
                ' The first module starts the string and later ones are added after "; ". Two
                ' modules therefore give "A; Alpha; 1.0; B; Beta; 2.0", with every three fields
                ' describing one module.
                If (x = 0) Then
                    moduleNameRequested = oYSModule.RegistryName & "; " & oYSModule.FriendlyName & "; " & oYSModule.Version
                Else
                    moduleNameRequested = moduleNameRequested & "; " & oYSModule.RegistryName & "; " & oYSModule.FriendlyName & "; " & oYSModule.Version
                End If
                oYSModule = Nothing
            Next
        End If

        WriteToLog("FetchEnabledModuleDetails", "Returning: " & moduleNameRequested, "Engine")
        Return moduleNameRequested

L1:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.FetchEnabledModuleDetails")
    End Function

    ''' <summary>
    ''' Writes the "False" setting before searching, so the name is recorded as disabled even when
    ''' no loaded module matches. A matching module is marked not enabled and removed from the main
    ''' window if that window is showing. It is then asked to shut down and unloaded. A non-zero
    ''' result from either step is only logged and does not stop the other step.
    ''' </summary>
    Public Function DisableOneModule(theModuleName As String) As Boolean Implements ITutis.DisableOneModule
        Dim oModuleRecord As CModuleRecord = Nothing
        Dim oYSModule As IModuleAPI = Nothing
        ' Disables a single addin.
        On Error GoTo L0

        Dim x As Integer
        Dim bFound = False

        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", theModuleName, CStr(False))
        For x = 0 To m_listOfAllModules.Count - 1 Step 1
            oModuleRecord = CType(m_listOfAllModules(x), CModuleRecord)
            oYSModule = oModuleRecord.ModuleInstance
            If theModuleName = oYSModule.RegistryName Then
                bFound = True
                Exit For
            End If
            ' Clearing both references on a miss means that after the loop they hold the matching
            ' record only when bFound is True.
            oYSModule = Nothing
            oModuleRecord = Nothing
        Next
        If bFound Then
            oModuleRecord.Enabled = False
            If m_showingMainWindow Then
                m_frmMainWindow.DisableOnePropModule(theModuleName)
            End If
            If oYSModule.YSShutdown <> 0 Then
                WriteToLog("YSDisableModule", "YSShutdown failed for " & theModuleName, "Engine")
            Else
                WriteToLog("YSDisableModule", "Successfully shutdown module " & theModuleName, "Engine")
            End If

            If Me.UnloadOneModule(theModuleName) <> 0 Then
                WriteToLog("YSDisableModule", "UnloadOneModule failed", "Engine")
            Else
                WriteToLog("YSDisableModule", "Successfully disabled module " & theModuleName, "Engine")
            End If
            oYSModule = Nothing
            oModuleRecord = Nothing
        End If

        Exit Function
L0:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.YSDisableModule")
    End Function

    ''' <summary>
    ''' This method will send an email.
    ''' </summary>
    ''' <param name="emailTo">The email to send this email to</param>
    ''' <param name="emailSubject">The subject for the email.</param>
    ''' <param name="emailBody">This is the body of the email.</param>
    ''' <param name="displayWanted">Optional, defaulted to false. If it is marked as true, the email will be left open to manually inspect and potentially modify.</param>
    Public Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, ByVal emailBody As String, _
                              Optional ByVal displayWanted As Boolean = False) As Boolean Implements ITutis.SendEmail
        ' Wrapper for the IEngineAPI_YSSendEmail subroutine using parameters suited for the ITutis interface.
        m_displayEmailWanted = displayWanted
        ' m_displayEmailWanted holds the caller's choice only for the length of this call. It is
        ' reset to False afterwards, so later sends start from False.
        IEngineAPI_YSSendEmail(emailTo, emailSubject, emailBody)
        m_displayEmailWanted = False

    End Function

    Public Function SendMessageToModule(ByVal moduleRegistryName As String, ByVal theMessage As String) As String Implements ITutis.SendMessageToModule
        ' This function passes the module registry name and the message off to the IEngineAPI_YSSendMessageToModule
        ' function for handling. The response from the other modules passed back to the caller of this function.
        ' This is a wrapper function.
        Dim sResponse As String
        sResponse = YSSendMessageToModule(moduleRegistryName, theMessage)
        Return sResponse
    End Function

    ''' <summary>
    ''' Both ByRef flags are ignored and left unchanged.
    ''' </summary>
    Public Function YSCanRun(ByRef forceDemoFromAboutRegisterButton As Boolean, ByRef forceRegisteredFromShowPerformDialog As Boolean) As Boolean
        ' Changed 9/12/2006 to always return TRUE
        YSCanRun = True
    End Function

    Public Sub YSUnregisterApp(ByRef inUnregister As Boolean)
        ' Placeholder function required by the IModuleAPI
    End Sub

    ''' <summary>
    ''' Each new explorer goes into the first empty slot from z_explorer1 to z_explorer10, and
    ''' m_mapNewExplorerItems is set to True. When all ten are taken, slot 10 is overwritten and
    ''' logged as an error. m_explorersCount goes up in every case, including a null Explorer.
    ''' </summary>
    Private Sub m_olExplorers_NewExplorer(ByVal Explorer As Outlook.Explorer) Handles m_olExplorers.NewExplorer
        If Explorer IsNot Nothing Then
            WriteToLog("NewExplorer", "New Explorer with caption: " & Explorer.Caption, "Engine")
        End If

        m_explorersCount += 1
        Dim explorerSlot As Integer
        m_mapNewExplorerItems = True
        If z_explorer1 Is Nothing Then
            z_explorer1 = Explorer
            explorerSlot = 1
        ElseIf z_explorer2 Is Nothing Then
            z_explorer2 = Explorer
            explorerSlot = 2
        ElseIf z_explorer3 Is Nothing Then
            z_explorer3 = Explorer
            explorerSlot = 3
        ElseIf z_explorer4 Is Nothing Then
            z_explorer4 = Explorer
            explorerSlot = 4
        ElseIf z_explorer5 Is Nothing Then
            z_explorer5 = Explorer
            explorerSlot = 5
        ElseIf z_explorer6 Is Nothing Then
            z_explorer6 = Explorer
            explorerSlot = 6
        ElseIf z_explorer7 Is Nothing Then
            z_explorer7 = Explorer
            explorerSlot = 7
        ElseIf z_explorer8 Is Nothing Then
            z_explorer8 = Explorer
            explorerSlot = 8
        ElseIf z_explorer9 Is Nothing Then
            z_explorer9 = Explorer
            explorerSlot = 9
        ElseIf z_explorer10 Is Nothing Then
            z_explorer10 = Explorer
            explorerSlot = 10
        Else
            z_explorer10 = Explorer
            explorerSlot = 10
            WriteToLog("NewExplorer", "Error occurred: Reason: Explorer 10 had to be reused", "Engine")
        End If

        WriteToLog("NewExplorer", "New Explorer assigned to slot " & CStr(explorerSlot), "Engine")

    End Sub

    ''' <summary>
    ''' Lowers the explorer count and calls Cleanup only when no explorer and no inspector remains.
    ''' If an explorer closes while an item window is still open, everything keeps running. Errors
    ''' are swallowed and logged as low priority at the end.
    ''' </summary>
    Private Sub ExplorerClose(ByVal olExplorer As Outlook.Explorer)
        On Error Resume Next
        WriteToLog("ExplorerClose", "Close called for explorer with caption '" & olExplorer.Caption & "'", "Engine")
        m_explorersCount -= 1
        WriteToLog("ExplorerClose", CStr(m_explorersCount) & " explorers left", "Engine")
        Dim noWindowsRemain As Boolean
        noWindowsRemain = False
        Dim inspectors As Outlook.Inspectors
        inspectors = m_olApp.Inspectors
        If m_explorersCount = 0 And inspectors.Count = 0 Then
            noWindowsRemain = True
        End If
        inspectors = Nothing
        If noWindowsRemain = True Then
            WriteToLog("ExplorerClose", "Calling cleanup", "Engine")
            Cleanup()
        End If

        If Err.Number Then
            WriteToLog("ElnetoSoftware.ExplorerClose", "Error occurred (low priority).  Reason: " & Err.Description, "Engine")
        End If

    End Sub

    Private Sub UnmapExplorerButtons(olExplorer As Outlook.Explorer)
        ' The "Standard" toolbar may be missing. Resume Next then leaves ExplorerToolbar as
        ' Nothing, and normal error handling takes over on the next line.
        On Error Resume Next
        Dim ExplorerToolbar As Office.CommandBar
        ExplorerToolbar = olExplorer.CommandBars("Standard")
        Err.Clear()
        On Error GoTo L0
        Dim cbExplorer As Office.CommandBarButton
        Dim tagId As String
        Dim y As Integer
        If Not (ExplorerToolbar Is Nothing) Then
            ' Walking from the last control to the first keeps lower indexes valid if unmapping
            ' removes a control. Only controls whose extracted tag starts with "SS:" are unmapped
            ' in this pass.
            For y = ExplorerToolbar.Controls.Count To 1 Step -1
                tagId = ExtractTagId(ExplorerToolbar.Controls(y).Tag)
                If Left(tagId, 3) = "SS:" Then
                    cbExplorer = ExplorerToolbar.Controls(y)
                    UnmapExplorerButton(cbExplorer.Tag)
                    cbExplorer = Nothing
                End If
            Next
        End If
        ExplorerToolbar = Nothing
        ' On the toolbar found by FindExplorerToolbar, visibility is saved as "True" or "False"
        ' first. Then every control is unmapped, whatever its tag.
        ExplorerToolbar = FindExplorerToolbar(olExplorer)
        If Not (ExplorerToolbar Is Nothing) Then
            Call SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "ExplorerToolbarVisible", CStr(ExplorerToolbar.Visible))
            WriteToLog("ExplorerClose", "Saving toolbar settings: " & CStr(ExplorerToolbar.Visible), "Engine")
            For y = ExplorerToolbar.Controls.Count To 1 Step -1
                cbExplorer = ExplorerToolbar.Controls(y)
                UnmapExplorerButton(cbExplorer.Tag)
                cbExplorer = Nothing
            Next
        End If

        ExplorerToolbar = Nothing
        Exit Sub

L0:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.UnmapExplorerButtons")
    End Sub

    ''' <summary>
    ''' Records a module's menu item for an explorer. AddMenuExplorer looks for an existing button
    ''' in the named menu, and a CUIElement links the module to menuId and the tooltip. A null
    ''' explorer returns at once and records nothing.
    ''' </summary>
    Private Function IEngineAPI_YSAddMenuExplorer(ByRef YSModule As Object, ByRef menuId As Integer, ByRef newFaceId As Integer,
      ByRef newToolTipText As String, ByRef menuName As String, ByRef Explorer As Outlook.Explorer) As Integer _
      Implements IEngineAPI.YSAddMenuExplorer
        On Error GoTo L0
        Dim newButton As Office.CommandBarButton
        'First make sure a realistic explorer was passed in
        If Explorer Is Nothing Then
            Exit Function
        End If

        ' Save the information about this menu item
        Dim theModule As IModuleAPI
        Dim theModuleName As String

        theModule = YSModule
        theModuleName = theModule.RegistryName
        newButton = AddMenuExplorer(newFaceId, newToolTipText, False, menuName, Explorer, theModuleName, "", "")

        Dim x As Integer
        Dim newElement As CUIElement
        Dim found As Boolean

        ' When a button is found, its displayed TooltipText is stored as the natural-language
        ' text. That text may differ from the requested tooltip.
        If Not (newButton Is Nothing) Then
            newElement = New CUIElement
            newElement.YSModuleAPI = CType(YSModule, IModuleAPI)
            newElement.ElementIndex = menuId
            newElement.Tooltip = newToolTipText
            newElement.NaturalLanguageTooltip = newButton.TooltipText
            m_listOfExplorerMenus.Add(newElement)
            newElement = Nothing
        End If

        ' Check to see if this element already exists in the list
        found = False
        For x = 0 To m_listOfExplorerMenus.Count - 1
            newElement = CType(m_listOfExplorerMenus(x), CUIElement)
            If newElement.Tooltip = newToolTipText Then
                found = True
                Exit For
            End If
            newElement = Nothing
        Next x

        newElement = Nothing

        If Not (found) Then
            newElement = New CUIElement
            newElement.YSModuleAPI = CType(YSModule, IModuleAPI)
            newElement.ElementIndex = menuId
            newElement.Tooltip = newToolTipText
            newElement.NaturalLanguageTooltip = newToolTipText
            m_listOfExplorerMenus.Add(newElement)
            newElement = Nothing
        End If

        newButton = Nothing
        Exit Function
L0:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.YSAddMenuExplorer")

    End Function

    ''' <summary>
    ''' Creates no controls. It searches the named explorer menu for an existing button and returns
    ''' it, or Nothing when the menu or button is absent.
    ''' </summary>
    Private Function AddMenuExplorer(ByVal newFaceId As Integer, ByVal newToolTipText As String, ByVal newGroup As Boolean,
      ByVal menuName As String, ByVal Explorer As Outlook.Explorer, ByVal theModuleName As String, Optional ByVal ButtonFileName As String = "",
      Optional ByVal ButtonCaption As String = "") As Office.CommandBarButton
        ' Handles buttons which already exist and cause an error in AddMenuExplorer

        On Error GoTo L0
        AddMenuExplorer = Nothing
        If Explorer Is Nothing Then
            Exit Function
        End If
        Dim x As Integer
        Dim subMenu As Office.CommandBarPopup

        Dim iLine As Integer
        Dim controlId As Integer
        iLine = 2
        subMenu = FindExplorerMenu(Explorer, menuName)

        iLine = 12
        If Not subMenu Is Nothing Then
            iLine = 14
            controlId = 0       ' Handles localized versions
            ' Reply, Reply to All and Forward are matched by fixed control Id, which leaves their
            ' text free to vary by language. Any other item matches when its tooltip begins with
            ' newToolTipText, so a requested "Print" would match "Print (Ctrl+P)". The first match
            ' wins.
            Select Case newToolTipText
                Case "&Reply"
                    controlId = 354 'Office 2010
                Case "Reply to A&ll"
                    controlId = 355 'Office 2010
                Case "For&ward"
                    controlId = 356 'Office 2010
            End Select
            For x = 1 To subMenu.Controls.Count
                iLine = 16
                If controlId Then
                    If subMenu.Controls(x).Id = controlId Then
                        AddMenuExplorer = CType(subMenu.Controls(x), Office.CommandBarButton)
                        Exit For
                    End If
                Else
                    If (Left$(subMenu.Controls(x).TooltipText, Len(newToolTipText)) = newToolTipText) Then
                        AddMenuExplorer = CType(subMenu.Controls(x), Office.CommandBarButton)
                        Exit For
                    End If
                End If
            Next x
        End If

        subMenu = Nothing

        Exit Function

L0:
        ' The error is shown and logged with the iLine breadcrumb, then cleared, so the caller
        ' receives Nothing instead of an error.
        Dim sErr As String
        sErr = Err.Description
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & sErr, MsgBoxStyle.OkOnly, "ElnetoSoftware.AddMenuExplorer")
        WriteToLog("ElnetoSoftware.AddMenuExplorer", "Error occurred adding menu item.  Last line number: " & CStr(iLine) & "; Reason: " & sErr, "Engine")
        Err.Clear()
        subMenu = Nothing
        AddMenuExplorer = Nothing

    End Function

#End Region 'Methods

End Class
