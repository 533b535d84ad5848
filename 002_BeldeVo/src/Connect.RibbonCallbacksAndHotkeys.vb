' Ribbon callbacks and hotkey registration for an Outlook add-in, all working on state shared
' across the Connect class. The getVisible, getEnabled, getImage and getLabel callbacks build each
' control's state from stored settings, from image files beside the add-in, and from
' m_listOfAllModules. Click callbacks scan m_listOfExplorerButtons or m_listOfInspectorButtons for
' the element whose module matches the control's Tag or Id, then call that module's
' YSButtonAction. Attachment clicks pass each selected file name through a setting before the
' action runs. Hotkeys are kept as CUIElement entries in m_listOfHotkeys, and one KeyboardHook in
' m_hook is created on the first add; removal edits only the list.
Imports Microsoft.Office.Core
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic.CallType
Imports Office = Microsoft.Office.Core
Imports HookLibrary
Imports System.Windows.Forms
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared

Partial Public Class Connect

#Region "  Button Click Event Notifications  "

    ''' <summary>
    ''' Decides visibility for numbered module buttons and for the group itself, and logs each
    ''' decision; any control not matched below keeps the True set first.
    ''' </summary>
    Public Function ElnetoGroup_GetVisible(ByVal Control As Office.IRibbonControl) As Boolean
        On Error GoTo ErrorHandler

        ElnetoGroup_GetVisible = True
        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI
        Dim theElementIndex As Integer

        ' Select Case True takes the first Case whose condition holds, so both Id prefixes are
        ' tested before the module-list case, which only ever sees other Ids.
        Select Case True
            Case Control.Id.StartsWith("SendIndividually")
                Dim showContactButtonsValue As String
                ' GetSetting returns the default "True" when the key is absent, and the string is
                ' then compared as a Boolean against Case True.
                showContactButtonsValue = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SendIndividually", "ShowOutlookContactsButtons", "True")
                Select Case showContactButtonsValue
                    Case True
                        ' The numeric suffix becomes the index, so "SendIndividually-12" gives 12
                        ' and is hidden while the setting is True. Indices up to 10 show. An Id
                        ' with no numeric suffix fails this conversion and goes to ErrorHandler.
                        theElementIndex = Control.Id.Replace("SendIndividually-", "")
                        If theElementIndex > 10 Then
                            ElnetoGroup_GetVisible = False
                        Else
                            ElnetoGroup_GetVisible = True
                        End If
                    ' Any value other than True reverses the split, so here only indices above 10
                    ' are visible.
                    Case Else
                        theElementIndex = Control.Id.Replace("SendIndividually-", "")
                        If theElementIndex > 10 Then
                            ElnetoGroup_GetVisible = True
                        Else
                            ElnetoGroup_GetVisible = False
                        End If
                End Select
                WriteToLog("ElnetoGroup_GetVisible", Control.Id & " visible: " & ElnetoGroup_GetVisible, "Engine")

            Case Control.Id.StartsWith("RecurringEmailPro")
                ' With no stored key, GetSetting without a default returns an empty string and
                ' every RecurringEmailPro button is hidden. The "True" default below therefore
                ' never applies, since the key already exists.
                If GetSetting(CYSUtil.YSUtil_GetAppTitle, "RecurringEmailPro", "ShowOutlookContactsButtons") = "" Then
                    ElnetoGroup_GetVisible = False
                Else
                    Dim showContactButtonsValue As String
                    showContactButtonsValue = GetSetting(CYSUtil.YSUtil_GetAppTitle, "RecurringEmailPro", "ShowOutlookContactsButtons", "True")
                    Select Case showContactButtonsValue
                        Case True
                            theElementIndex = Control.Id.Replace("RecurringEmailPro-", "")
                            If theElementIndex > 10 Then
                                ElnetoGroup_GetVisible = False
                            Else
                                ElnetoGroup_GetVisible = True
                            End If
                        Case Else
                            theElementIndex = Control.Id.Replace("RecurringEmailPro-", "")
                            If theElementIndex > 10 Then
                                ElnetoGroup_GetVisible = True
                            Else
                                ElnetoGroup_GetVisible = False
                            End If
                    End Select
                End If
                WriteToLog("ElnetoGroup_GetVisible", Control.Id & " visible: " & ElnetoGroup_GetVisible, "Engine")

            ' The group is hidden only when exactly one module is loaded and it is
            ' TimedEmailOrganizer. With several modules, or a control other than ElnetoGroup, the
            ' group stays visible.
            Case Not m_listOfAllModules Is Nothing
                If _
                    m_listOfAllModules.Count = 1 AndAlso _
                    Control.Id = "ElnetoGroup" Then
                    YSModuleAPI = CType(m_listOfAllModules.Item(0), CModuleRecord).ModuleInstance
                    If YSModuleAPI.RegistryName = "TimedEmailOrganizer" Then
                        ElnetoGroup_GetVisible = False
                    End If
                    WriteToLog("ElnetoGroup_GetVisible", "ModuleName: " & YSModuleAPI.RegistryName & "; Control.Id: " & Control.Id & "; Visible: " & ElnetoGroup_GetVisible, "Engine")
                    YSModuleAPI = Nothing
                End If

        End Select

        WriteToLog("ElnetoGroup_GetVisible", "Value: " & Control.Id & "; Visible: " & ElnetoGroup_GetVisible, "Engine")
        Return ElnetoGroup_GetVisible

' After the message box the function ends and returns the value set so far, which is True unless a
' branch had already changed it.
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.ElnetoGroup_GetVisible")
    End Function

    ''' <summary>
    ''' Buttons whose Tag contains ApprovalWorkflows follow the ButtonsEnabled setting, which
    ''' defaults to disabled; every other control is enabled. There is no error handler, so a stored
    ''' value CBool cannot convert raises to the caller.
    ''' </summary>
    Public Function ElnetoGroup_GetEnabled(ByVal control As Office.IRibbonControl) As Boolean
        If control.Tag.Contains("ApprovalWorkflows") Then
            Return CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ApprovalWorkflows", "ButtonsEnabled", "False"))
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Looks in images\Toolbars under the add-in folder, trying Tag+"Big.png", then Tag+".bmp",
    ''' then Id+"Big.png", then Id+".bmp", and uses the first file that exists.
    ''' </summary>
    Public Function ElnetoGroup_GetImage(ByVal Control As Office.IRibbonControl) As System.Drawing.Image
        On Error GoTo ErrorHandler

        ElnetoGroup_GetImage = Nothing

        WriteToLog("ElnetoGroup_GetImage", "Value: " & Control.Tag, "Engine")

        Dim buttonFileName As String = My.Application.Info.DirectoryPath & "\images\Toolbars\" & Control.Tag & "Big.png"
        If Not My.Computer.FileSystem.FileExists(buttonFileName) Then
            buttonFileName = My.Application.Info.DirectoryPath & "\images\Toolbars\" & Control.Tag & ".bmp"
            If Not My.Computer.FileSystem.FileExists(buttonFileName) Then
                buttonFileName = My.Application.Info.DirectoryPath & "\images\Toolbars\" & Control.Id & "Big.png"
                If Not My.Computer.FileSystem.FileExists(buttonFileName) Then
                    buttonFileName = My.Application.Info.DirectoryPath & "\images\Toolbars\" & Control.Id & ".bmp"
                    If Not My.Computer.FileSystem.FileExists(buttonFileName) Then
                        ' When none of the four files exists, both message boxes name the last
                        ' path tried (Id+".bmp") and the control gets no image.
                        CYSUtil.YSUtil_MsgBox("Error: Missing button file " & buttonFileName, vbOK, Control.Tag)
                        MsgBox("Error: Missing button file " & buttonFileName, MsgBoxStyle.OkOnly, Control.Tag)
                        Return Nothing
                    End If
                End If
            End If
        End If

        WriteToLog("ElnetoGroup_GetImage", "Button path name: " & buttonFileName, "Engine")

        ' The file is read through the file system, which finds it as FileExists did, and the
        ' image is made from its bytes.
        Return System.Drawing.Image.FromStream(New IO.MemoryStream(My.Computer.FileSystem.ReadAllBytes(buttonFileName)))

' On any failure the function returns the Nothing assigned at the start, after the message box.
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.GetImage")
    End Function

    ''' <summary>
    ''' Routes a click from an explorer ribbon control to the first matching element in
    ''' m_listOfExplorerButtons; if nothing matches, the click is dropped without a message.
    ''' </summary>
    Public Sub ElnetoGroup_ExplorerButtonClick(ByVal Control As Office.IRibbonControl)
        On Error GoTo ErrorHandler

        ' theErrorLine is advanced at checkpoints so the error message can tell which step failed.
        Dim theErrorLine As Integer = 4

        WriteToLog("ElnetoGroup_ExplorerButtonClick", "Button click received from " & Control.Tag, "Engine")
        WriteToLog("ElnetoGroup_ExplorerButtonClick", "which is " & Control.Id, "Engine")

        ' The ElnetoSoftware tag is reserved for the main dialog and never reaches a module.
        If Control.Tag = "ElnetoSoftware" Then
            ShowPerformDialog("")
            Return
        End If

        Dim theUIElement As CUIElement
        Dim theIndex As Integer
        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI
        Dim cancelDefault As Boolean

        For theIndex = 0 To m_listOfExplorerButtons.Count - 1
            theErrorLine = 6
            theUIElement = CType(m_listOfExplorerButtons.Item(theIndex), CUIElement)
            theErrorLine = 8
            YSModuleAPI = theUIElement.YSModuleAPI

            theErrorLine = 10

            WriteToLog("ElnetoGroup_ExplorerButtonClick", "Comparing to '" & YSModuleAPI.RegistryName & "'", "Engine")
            WriteToLog("ElnetoGroup_ExplorerButtonClick", "Also comparing to '" & theUIElement.ButtonCaption & "'", "Engine")
            WriteToLog("ElnetoGroup_ExplorerButtonClick", "Also comparing to '" & theUIElement.ButtonFileName & "'", "Engine")
            WriteToLog("ElnetoGroup_ExplorerButtonClick", "Also comparing to '" & theUIElement.ElementIndex & "'", "Engine")
            WriteToLog("ElnetoGroup_ExplorerButtonClick", "Also comparing to '" & theUIElement.Tooltip & "'", "Engine")

            ' An element matches on its module's registry name (by Tag or Id), its button file
            ' name or its caption. The loop stops at the first match, so element order in the list
            ' decides ties.
            If Control.Tag = YSModuleAPI.RegistryName Or _
               Control.Id = YSModuleAPI.RegistryName Or _
               Control.Tag = theUIElement.ButtonFileName Or _
               Control.Tag = theUIElement.ButtonCaption Then

                WriteToLog("ElnetoGroup_ExplorerButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                WriteToLog("ElnetoGroup_ExplorerButtonClick", "with element index: " & theUIElement.ElementIndex, "Engine")
                theErrorLine = 11
                ' RenameAttachments is first given the control's context as an item-open event. It
                ' then still falls into the Else branch below, which runs its button action.
                If YSModuleAPI.RegistryName = "RenameAttachments" Then
                    Dim watch As Boolean = False
                    Dim objectToWatch As String = ""
                    Dim objectIDToWatch As String = ""
                    If Not (Control.Context Is Nothing) Then _
                        YSModuleAPI.YSItemEvent(EventSelectorType.EventSelectorItemisOpen, Control.Context, watch, objectToWatch, objectIDToWatch)
                End If
                If YSModuleAPI.RegistryName = "AlwaysBCC" Then
                    WriteToLog("ElnetoGroup_ExplorerButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                    WriteToLog("ElnetoGroup_ExplorerButtonClick", "with button toggle: " & m_alwaysBCCIsPressed, "Engine")
                    YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)

                    WriteToLog("ElnetoGroup_ExplorerButtonClick", "Control.Tag: " & Control.Tag, "Engine")

                    If Control.Tag = "AlwaysBCC" Then
                        WriteToLog("ElnetoGroup_ExplorerButtonClick", "Invalidating control", "Engine")

                        ' Invalidating makes the ribbon call this control's callbacks again, so
                        ' ElnetoGroup_GetLabel can refresh the BCC caption after the module has
                        ' acted.
                        m_ribbon.InvalidateControl(Control.Id)
                    End If
                    Exit For
                Else
                    theErrorLine = 12
                    YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)
                    Exit For
                End If
            End If
            YSModuleAPI = Nothing
            theUIElement = Nothing
        Next
        YSModuleAPI = Nothing
        theUIElement = Nothing

        Return


ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & theErrorLine & ".  Reason: " & Err.Description, vbOK, "ElnetoSoftware.ElnetoGroup_ExplorerButtonClick")
        YSModuleAPI = Nothing
        theUIElement = Nothing
    End Sub

    ''' <summary>
    ''' Routes a click from an inspector ribbon control through m_listOfInspectorButtons. It matches
    ''' like the explorer handler, except that the caption is not compared.
    ''' </summary>
    Public Sub ElnetoGroup_ButtonClick(ByVal Control As Office.IRibbonControl)
        On Error GoTo ErrorHandler

        WriteToLog("ElnetoGroup_ButtonClick", "Button click received from " & Control.Tag, "Engine")
        WriteToLog("ElnetoGroup_ButtonClick", "which is " & Control.Id, "Engine")

        If Control.Tag = "ElnetoSoftware" Then
            ShowPerformDialog("")
            Return
        End If

        Dim theUIElement As CUIElement
        Dim theIndex As Integer
        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI
        Dim cancelDefault As Boolean

        For theIndex = 0 To m_listOfInspectorButtons.Count - 1
            theUIElement = CType(m_listOfInspectorButtons.Item(theIndex), CUIElement)
            YSModuleAPI = theUIElement.YSModuleAPI

            WriteToLog("ElnetoGroup_ButtonClick", "Comparing to '" & YSModuleAPI.RegistryName & "'", "Engine")
            WriteToLog("ElnetoGroup_ButtonClick", "Also comparing to '" & theUIElement.ButtonCaption & "'", "Engine")
            WriteToLog("ElnetoGroup_ButtonClick", "Also comparing to '" & theUIElement.ButtonFileName & "'", "Engine")
            WriteToLog("ElnetoGroup_ButtonClick", "Also comparing to '" & theUIElement.ElementIndex & "'", "Engine")
            WriteToLog("ElnetoGroup_ButtonClick", "Also comparing to '" & theUIElement.Tooltip & "'", "Engine")

            If Control.Tag = YSModuleAPI.RegistryName Or _
               Control.Id = YSModuleAPI.RegistryName Or _
               Control.Tag = theUIElement.ButtonFileName Then

                WriteToLog("ElnetoGroup_ButtonClick", "SI Initial Compare: " & YSModuleAPI.RegistryName, "Engine")

                ' These modules own several numbered buttons, so a match on the name alone is not
                ' enough: the exact element is chosen by the control Id.
                If YSModuleAPI.RegistryName = "SendIndividually" Or _
                   YSModuleAPI.RegistryName = "RecurringEmailPro" Or _
                   YSModuleAPI.RegistryName = "QuickTextHotkeys" Or _
                   YSModuleAPI.RegistryName = "QuickTextHotkeysPro" Then

                    ' For ElementIndex 3 of SendIndividually this gives "SendIndividually-3". Trim
                    ' turns the integer into its text without padding.
                    Dim theControlName As String = YSModuleAPI.RegistryName & "-" & Trim(theUIElement.ElementIndex)

                    WriteToLog("ElnetoGroup_ButtonClick", "SI Compare: " & Control.Id & " vs " & theControlName, "Engine")

                    ' When the Id differs, the loop moves on to the module's next element instead
                    ' of stopping, so every numbered element is tried in turn.
                    If Control.Id = theControlName Then
                        WriteToLog("ElnetoGroup_ButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                        WriteToLog("ElnetoGroup_ButtonClick", "with element index: " & theUIElement.ElementIndex, "Engine")

                        YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)
                        Exit For
                    End If

                ElseIf YSModuleAPI.RegistryName = "AlwaysBCC" Then
                    WriteToLog("ElnetoGroup_ButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                    WriteToLog("ElnetoGroup_ButtonClick", "with button toggle: " & m_alwaysBCCIsPressed, "Engine")
                    YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)

                    WriteToLog("ElnetoGroup_ButtonClick", "Control.Tag: " & Control.Tag, "Engine")

                    If Control.Tag = "AlwaysBCC" Then
                        WriteToLog("ElnetoGroup_ButtonClick", "Invalidating control", "Engine")

                        ' The refresh is limited to the control tagged AlwaysBCC, and GetLabel
                        ' then reads BCCButtonCaption again.
                        m_ribbon.InvalidateControl(Control.Id)
                    End If
                    Exit For


                ElseIf YSModuleAPI.RegistryName = "RenameAttachments" Then
                    Dim watch As Boolean = False
                    Dim objectToWatch As String = ""
                    Dim objectIDToWatch As String = ""
                    ' The open item in the control's context is handed to the module before its
                    ' button action, as the explorer handler also does.
                    If Not (Control.Context Is Nothing) Then _
                        YSModuleAPI.YSItemEvent(EventSelectorType.EventSelectorItemisOpen, Control.Context, watch, objectToWatch, objectIDToWatch)
                    WriteToLog("ElnetoGroup_ButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                    WriteToLog("ElnetoGroup_ButtonClick", "with element index: " & theUIElement.ElementIndex, "Engine")
                    YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)
                    Exit For
                Else
                    WriteToLog("ElnetoGroup_ButtonClick", "Sending click to '" & YSModuleAPI.RegistryName & "'", "Engine")
                    WriteToLog("ElnetoGroup_ButtonClick", "with element index: " & theUIElement.ElementIndex, "Engine")

                    YSModuleAPI.YSButtonAction(theUIElement.ElementIndex, cancelDefault)
                    Exit For
                End If
            End If
            YSModuleAPI = Nothing
            theUIElement = Nothing
        Next
        YSModuleAPI = Nothing
        theUIElement = Nothing

        Return


ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.ButtonClick")
        YSModuleAPI = Nothing
        theUIElement = Nothing
    End Sub

    ''' <summary>
    ''' Only the AlwaysBCC control gets a caption, taken from the BCCButtonCaption setting with "BCC
    ''' On" as the default. Every other tag, and any failure, returns an empty string.
    ''' </summary>
    Public Function ElnetoGroup_GetLabel(ByVal Control As Office.IRibbonControl) As String
        On Error GoTo ErrorHandler

        ElnetoGroup_GetLabel = ""

        WriteToLog("ElnetoGroup_GetLabel", "Value: " & Control.Tag, "Engine")

        Select Case Control.Tag
            Case "AlwaysBCC"
                Dim theLabelText = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "AlwaysBCC", "BCCButtonCaption", "BCC On")
                WriteToLog("ElnetoGroup_GetLabel", "BCCButtonCaption: " & theLabelText, "Engine")
                ElnetoGroup_GetLabel = theLabelText
                Return ElnetoGroup_GetLabel
        End Select

        Exit Function


ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.ElnetoGroup_GetLabel")
    End Function

    ''' <summary>
    ''' Toggle presses stop here, and no module is told about them.
    ''' </summary>
    Public Sub ElnetoGroup_ButtonClickToggle(ByVal Control As Office.IRibbonControl, ByVal isPressed As Boolean)
        Return
    End Sub

    ''' <summary>
    ''' Handles an attachment command on a contextual tab by reading the selection from Outlook's
    ''' active window instead of from the control.
    ''' </summary>
    Public Sub ElnetoGroup_ContextualTabsClick(ByVal Control As Office.IRibbonControl)
        On Error GoTo ErrorHandler

        WriteToLog("ElnetoGroup_ContextualTabsClick", "Click: " & _
                   "Control.Id: " & Control.Id & "; " & _
                   "Typename(Control.Context): " & TypeName(Control.Context), "Engine")
        Dim myAttachmentSelection As AttachmentSelection = Nothing

        ' ActiveWindow is late-bound, and TryCast yields Nothing rather than failing when the
        ' result is not an AttachmentSelection. The click is then only logged.
        myAttachmentSelection = TryCast(m_olApp.ActiveWindow.AttachmentSelection, AttachmentSelection)
        If myAttachmentSelection Is Nothing Then
            WriteToLog("ElnetoGroup_ContextualTabsClick", "AttachmentSelector is nothing", "Engine")
            Return
        Else
            WriteToLog("ElnetoGroup_ContextualTabsClick", "AttachmentSelector is valid", "Engine")
        End If

        MenuAttachmentsClick(myAttachmentSelection)
        Return

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.ContextualTabsClick")
    End Sub

    ''' <summary>
    ''' Handles the attachment context menu, where the ribbon passes the selected attachments as the
    ''' control's context.
    ''' </summary>
    Public Sub ElnetoGroup_ContextMenuAttachmentsClick(ByVal Control As Office.IRibbonControl)
        WriteToLog("ElnetoGroup_ContextMenuAttachmentsClick", "Click: " & _
                   "Control.Id: " & Control.Id & "; " & _
                   "Typename(Control.Context): " & TypeName(Control.Context), "Engine")
        ' There is no error handler in this method, so a context that is not an
        ' AttachmentSelection raises the cast failure to the caller.
        Dim myAttachmentSelection As AttachmentSelection = CType(Control.Context, AttachmentSelection)

        MenuAttachmentsClick(myAttachmentSelection)
    End Sub

    ''' <summary>
    ''' Shared by both attachment handlers. It finds the first module registered as
    ''' AttachmentRenamer and runs its action 3 once for each selected attachment.
    ''' </summary>
    Public Sub MenuAttachmentsClick(ByVal myAttachmentSelection As AttachmentSelection)
        On Error GoTo ErrorHandler

        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI

        ' Returns quietly when no modules are loaded.
        If m_listOfAllModules Is Nothing Then
            Return
        End If

        Dim theIndex As Integer
        For theIndex = 0 To m_listOfAllModules.Count - 1
            YSModuleAPI = (CType(m_listOfAllModules.Item(theIndex), CModuleRecord)).ModuleInstance
            If YSModuleAPI.RegistryName = "AttachmentRenamer" Then
                Dim theErrorLine As Integer = 0
                Dim cancelDefault As Boolean
                WriteToLog("ElnetoGroup_ContextMenuAttachmentsClick", "ModuleName: " & YSModuleAPI.RegistryName, "Engine")
                WriteToLog("ElnetoGroup_ContextMenuAttachmentsClick", "AttachmentSelectionCount: " & myAttachmentSelection.Count, "Engine")

                Dim theAttachment As Microsoft.Office.Interop.Outlook.Attachment
                Dim attachmentIndex As Integer
                ' The Outlook selection is indexed from 1, so two selected attachments mean two
                ' passes, each with its own file name.
                For attachmentIndex = 1 To myAttachmentSelection.Count
                    theAttachment = myAttachmentSelection.Item(attachmentIndex)
                    WriteToLog("ElnetoGroup_ContextMenuAttachmentsClick", "AttachmentSelectionName: " & theAttachment.FileName, "Engine")
                    theErrorLine = 3
                    ' The file name reaches the module only through the AttachmentName setting in
                    ' its section, so it must be saved before YSButtonAction runs. Each pass
                    ' overwrites the name from the previous one.
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, YSModuleAPI.RegistryName, "AttachmentName", theAttachment.FileName)
                    YSModuleAPI.YSButtonAction(3, cancelDefault)
                    theAttachment = Nothing
                Next
                YSModuleAPI = Nothing
                Exit For
            End If
            YSModuleAPI = Nothing
        Next

        Return

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.ElnetoGroup_ContextMenuAttachmentsClick")
    End Sub

#End Region

#Region " Hotkey Code "

    ''' <summary>
    ''' Returns the hotkey collection itself, so callers see later additions and removals.
    ''' </summary>
    Private Function IEngineAPI_YSGetHotkeyList() As System.Collections.ObjectModel.Collection(Of Object) Implements ElnetoInterfaceEngine.IEngineAPI.YSGetHotkeyList

        Return m_listOfHotkeys

    End Function

    ''' <summary>
    ''' Registers a hotkey for a module: a CUIElement entry is appended to m_listOfHotkeys and a
    ''' matching filter is added to the keyboard hook. Duplicates are not checked, so adding the
    ''' same keystroke twice gives two entries and two filters.
    ''' </summary>
    Private Function IEngineAPI_YSAddHotkey(ByRef YSModule As Object, ByRef hotkey As HookLibrary.KeyStroke) As Integer Implements ElnetoInterfaceEngine.IEngineAPI.YSAddHotkey
        On Error GoTo ErrorHandler

        Dim aHotkey As New CUIElement
        aHotkey.Hotkey = hotkey
        aHotkey.YSModuleAPI = CType(YSModule, ElnetoInterfaceEngine.IModuleAPI)
        ' Hotkey entries always use element index 0.
        aHotkey.ElementIndex = 0
        m_listOfHotkeys.Add(aHotkey)

        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI = CType(YSModule, ElnetoInterfaceEngine.IModuleAPI)

        WriteToLog("YSAddHotkey", "Adding hotkey " & CYSUtil.YSUtil_GetHotkeyDisplayText(hotkey) & " for " & YSModuleAPI.RegistryName, "Engine")

        ' The first hotkey creates and installs the single hook. Later hotkeys only add a filter
        ' to the hook that is already installed.
        If m_hook Is Nothing Then
            m_hook = New KeyboardHook
            m_hook.AddFilter(hotkey.KeyCode, hotkey.Ctrl, hotkey.Alt, hotkey.Shift)
            m_hook.Install()
            WriteToLog("YSAddHotkey", "Also hooked hotkey " & CYSUtil.YSUtil_GetHotkeyDisplayText(hotkey) & " for " & YSModuleAPI.RegistryName, "Engine")

        Else
            m_hook.AddFilter(hotkey.KeyCode, hotkey.Ctrl, hotkey.Alt, hotkey.Shift)
        End If

        YSModuleAPI = Nothing
        aHotkey = Nothing
        Exit Function

' The return value is never assigned, so the caller gets 0 both on success and after an error.
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "ElnetoSoftware.YSAddHotkey")
    End Function


    ''' <summary>
    ''' Removes hotkeys by the module's registry name and returns RemoveHotkey's result.
    ''' </summary>
    Private Function IEngineAPI_YSRemoveHotkey(ByRef YSModule As Object, Optional ByRef hotkey As HookLibrary.KeyStroke = Nothing) As Integer Implements ElnetoInterfaceEngine.IEngineAPI.YSRemoveHotkey
        On Error GoTo ErrorHandler
        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI = CType(YSModule, ElnetoInterfaceEngine.IModuleAPI)
        IEngineAPI_YSRemoveHotkey = RemoveHotkey(YSModuleAPI.RegistryName, hotkey)
        WriteToLog("YSAddHotkey", "Removing hotkey for " & YSModuleAPI.RegistryName, "Engine")
        YSModuleAPI = Nothing
        Return IEngineAPI_YSRemoveHotkey

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.YSRemoveHotkey")
    End Function
    ''' <summary>
    ''' Returns 0 after the scan, or the initial -1 if an error sends control to ErrorHandler. Only
    ''' m_listOfHotkeys changes here.
    ''' </summary>
    Private Function RemoveHotkey(ByVal theModuleName As String, Optional ByRef hotkey As HookLibrary.KeyStroke = Nothing) As Integer
        On Error GoTo ErrorHandler
        RemoveHotkey = -1
        Dim hotkeyToRemove As CUIElement
        Dim RegistryName As String
        Dim hotkeyIndex As Integer
        Dim aKeyStroke As KeyStroke
        ' Walking backwards keeps RemoveAt from shifting entries that have not been visited yet.
        For hotkeyIndex = m_listOfHotkeys.Count - 1 To 0 Step -1
            hotkeyToRemove = m_listOfHotkeys(hotkeyIndex)
            RegistryName = hotkeyToRemove.YSModuleAPI.RegistryName
            If theModuleName = RegistryName Then
                aKeyStroke = hotkeyToRemove.Hotkey
                If Not aKeyStroke Is Nothing Then
                    ' With no keystroke given, every entry of the module is removed. For example,
                    ' with [A:Ctrl+1, B:Ctrl+2, A:Ctrl+3], removing A leaves only [B].
                    If hotkey Is Nothing Then
                        m_listOfHotkeys.RemoveAt(hotkeyIndex)
                        aKeyStroke = Nothing
                    Else
                        ' With a keystroke given, only the last matching entry of the module is
                        ' removed, and the scan then stops.
                        If aKeyStroke.IsMatch(hotkey) Then
                            m_listOfHotkeys.RemoveAt(hotkeyIndex)
                            hotkeyToRemove = Nothing
                            aKeyStroke = Nothing
                            Exit For
                        End If
                    End If
                Else
                    ' An entry of this module with no keystroke is removed whether or not a
                    ' keystroke was passed, as long as the scan reaches it before stopping.
                    m_listOfHotkeys.RemoveAt(hotkeyIndex)
                End If
            End If
            aKeyStroke = Nothing
            hotkeyToRemove = Nothing
        Next
        Return 0

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.RemoveHotkey")
    End Function

#End Region

End Class
