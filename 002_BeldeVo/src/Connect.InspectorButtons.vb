' Manages command bar buttons and menu entries on Outlook item windows (inspectors) for modules
' that call in through IEngineAPI. When an inspector opens, the NewInspector handler checks
' whether its item has finished loading, restarts a shared timer with a short or normal interval,
' and records the inspector in z_inspector. Modules register buttons by tooltip in
' m_listOfInspectorButtons, take over existing buttons and matching menu entries, change how a
' button looks, and remove buttons. Removal flows from the module's registry name down to the
' toolbars of every open inspector. Buttons are mostly found by tooltip prefix, several methods
' skip note items, and errors are shown through YSUtil_MsgBox with the last progress marker rather
' than thrown.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Resources

Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

Imports ElnetoInterfaceEngine
Imports ElnetoEngineInterface
Imports HookLibrary
Imports ElnetoShared

Imports ElnetoTimers

Imports XDMessaging
Imports System.ComponentModel
Imports C1.Win.C1Command

Imports System.Runtime.InteropServices.ComTypes

Partial Public Class Connect

    ''' <summary>
    ''' Runs for each newly opened inspector. It resets the per-window counters and probes the
    ''' current item to pick a timer interval. The probe runs under On Error Resume Next because an
    ''' item that is still loading can fail on any of these late-bound reads, and the result is kept
    ''' in m_waitingOnItemLoading. Note items get neither a timer nor a z_inspector mapping.
    ''' </summary>
    Private Sub z_inspectors_NewInspector(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles z_inspectors.NewInspector
        On Error GoTo EH

        Supplement.m_buttonsAddedToInspector = 0
        Supplement.m_menusAddedToInspector = 0

        ' lineNumber only marks progress so the EH message can report how far the method got; it
        ' is a marker, not a source line.
        Dim lineNumber As Integer = 2
        WriteToLog("NewInspector", "New inspector opened", "Engine")

        lineNumber = 4
        On Error Resume Next
        ' These reads are late-bound, which Option Strict Off permits. A failure in any of them
        ' leaves Err set. If the Class read fails, msgClass keeps its default value, so the item
        ' is still treated as a non-note.
        Dim item As Object = inspector.CurrentItem
        Dim msgClass As OlObjectClass = CType(CInt(item.Class), OlObjectClass)
        Dim itemString As String = CStr(item.MessageClass)
        Dim subjectLine As String = CStr(item.Subject)

        ' Example: if Subject cannot be read yet, Err.Number is nonzero, m_waitingOnItemLoading
        ' becomes True and the timer below is set to 1000 ms instead of
        ' m_waitingOnItemLoadingTimerInterval.
        If Err.Number <> 0 Then
            m_waitingOnItemLoading = True

        Else
            m_waitingOnItemLoading = False
        End If

        ' The item is handed to YSUtil_DestroyComObject and the local reference is dropped before
        ' the timer work. Err.Clear discards any probe error so it cannot be mistaken for a later
        ' failure once On Error GoTo EH is back in force.
        CYSUtil.YSUtil_DestroyComObject(item)
        item = Nothing
        Err.Clear()

        On Error GoTo EH

        lineNumber = 6
        ' msgClass comes from the probe above. Notes skip the timer and leave z_inspector pointing
        ' at the previous inspector.
        If msgClass <> OlObjectClass.olNote Then
            Dim notificationTimerInterval As Integer

            'If the item is not loaded then we wait a short period of time instead of the minimum interval.

            If m_waitingOnItemLoading Then
                notificationTimerInterval = 1000
            Else
                notificationTimerInterval = m_waitingOnItemLoadingTimerInterval
            End If

            ' One timer object is created on first use and then reused. If it already exists it is
            ' stopped first, so opening several inspectors in quick succession restarts a single
            ' countdown instead of running several.
            If m_waitingOnItemLoadingTimer Is Nothing Then
                m_waitingOnItemLoadingTimer = New COutlookTimer
                m_waitingOnItemLoadingTimer.CallerFriendlyName = "WaitingOnItemLoadingTimer"
                m_waitingOnItemLoadingTimer.CallerSection = "ElnetoSoftware"
            Else
                m_waitingOnItemLoadingTimer.StopTimer()
            End If

            ' The interval must be set before StartTimer so the new countdown uses the value
            ' chosen above.
            m_waitingOnItemLoadingTimer.Interval = notificationTimerInterval
            m_waitingOnItemLoadingTimer.StartTimer()
            WriteToLog("NewInspector", "Starting notification timer for " & CStr(notificationTimerInterval) & "mS", "Engine")

            ' z_inspector ends up holding the most recently opened non-note inspector; each new
            ' one replaces the previous reference.
            z_inspector = inspector
            WriteToLog("NewInspector", "Mapped z_inspector for " & itemString, "Engine")
        End If

        Exit Sub
' The error is reported with the last lineNumber marker and the handler returns; nothing is
' rethrown to the caller.
EH:
        Dim theMsg As String = "Error occurred at line " & CStr(lineNumber) & ".  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.NewInspector")
    End Sub

    ''' <summary>
    ''' Looks up the built-in button with control ID 1975 on the inspector's "Standard" toolbar and
    ''' stores it in m_inspectorButtonSaveAndClose, which the Handles clause below is wired to, so
    ''' its Click event reaches that handler. While the field is set, later calls do nothing.
    ''' </summary>
    Private Function OverrideSaveAndClose(ByVal olInsp As Inspector) As Boolean
        'ONE NOTE DOES NOT SUPPORT THE CONTROLS!!!
        On Error Resume Next

        If m_inspectorButtonSaveAndClose Is Nothing Then
            ' Resume Next is still in force for this lookup, so an inspector without a "Standard"
            ' toolbar leaves theInspectorToolbar as Nothing and the rest is skipped.
            Dim theInspectorToolbar As CommandBar = olInsp.CommandBars("Standard")

            Err.Clear()
            On Error GoTo EH2

            Dim theBtn As CommandBarButton
            If theInspectorToolbar IsNot Nothing Then
                ' FindControl returns Nothing when no such button exists. That leaves the field
                ' unset, so a later call tries again.
                theBtn = DirectCast(theInspectorToolbar.FindControl(Type:=MsoControlType.msoControlButton, ID:=1975), CommandBarButton)

                If theBtn IsNot Nothing Then
                    m_inspectorButtonSaveAndClose = theBtn
                End If
                theBtn = Nothing
            End If
            theInspectorToolbar = Nothing

            Exit Function
EH2:
            Dim theMsg As String = "Error occurred.  Reason: " & Err.Description
            YSUtil_MsgBox(theMsg, , "ElnetoSoftware.OverrideSaveAndClose")
            theBtn = Nothing
            theInspectorToolbar = Nothing
        End If
    End Function

    ''' <summary>
    ''' Setting CancelDefault stops Office from running the button's own action. In its place,
    ''' whichever inspector m_olApp reports as active is closed with olSave.
    ''' </summary>
    Private Sub m_inspectorButtonSaveAndClose_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles m_inspectorButtonSaveAndClose.Click
        On Error GoTo EH

        CancelDefault = True
        m_olApp.ActiveInspector.Close(OlInspectorClose.olSave)
        Exit Sub
EH:
        Dim theMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.InspectorButtonSaveAndClose")

    End Sub

    ''' <summary>
    ''' Finds a module's button on the toolbar from FindInspectorToolbar by tooltip prefix and
    ''' updates its state, caption and face. It returns 0 when it finishes, including for note items
    ''' and when no button matches. It returns -1 only after an error, for example when the first
    ''' matching control is not a CommandBarButton and the DirectCast fails.
    ''' </summary>
    Public Function YSChangeButtonInspector(ByRef YSModule As Object, ByRef toolTipText As String, ByRef inspector As Inspector, Optional ByRef buttonFileName As String = "", Optional ByRef buttonCaption As String = "", Optional ByRef buttonState As MsoButtonState = MsoButtonState.msoButtonUp) As Integer Implements IEngineAPI.YSChangeButtonInspector
        'Description: This function allows an Outlook module to change the image of a toolbar used in an opened item
        On Error GoTo EH

        Dim returnValue As Integer = -1
        Dim inspectorToolbar As CommandBar
        Dim i As Integer
        Dim iCount As Integer
        Dim lineNumber As Integer
        Dim blnFound As Boolean
        Dim matchedButton As CommandBarButton = Nothing
        Dim addToInspector As Boolean
        Dim currentItem As Object

        addToInspector = True
        ' The item is read only to test for a note and is released straight away.
        currentItem = inspector.CurrentItem

        If CYSUtil.OutlookTypeName(currentItem) = "NoteItem" Then
            addToInspector = False
        End If
        YSUtil_DestroyComObject(currentItem)

        If addToInspector Then
            blnFound = False

            lineNumber = 2
            inspectorToolbar = FindInspectorToolbar(inspector)

            If Not (inspectorToolbar Is Nothing) Then
                lineNumber = 4
                iCount = inspectorToolbar.Controls.Count
                For i = 1 To iCount
                    lineNumber = 6

                    ' This is a prefix match: a toolTipText of "Send" would match a control whose
                    ' tooltip is "Send Now". An empty toolTipText matches the first control,
                    ' because Left with length 0 returns an empty string.
                    If Left(inspectorToolbar.Controls(i).TooltipText, Len(toolTipText)) = toolTipText Then
                        lineNumber = 8

                        matchedButton = DirectCast(inspectorToolbar.Controls(i), CommandBarButton)
                        blnFound = True
                        Exit For
                    End If
                Next i

                If blnFound = True Then
                    lineNumber = 10

                    matchedButton.State = buttonState
                    matchedButton.Caption = buttonCaption
                    ' m_alwaysBCCIsPressed follows the caption exactly: it is False only when the
                    ' caption is "BCC On", and True for any other caption passed by any module.
                    If buttonCaption = "BCC On" Then
                        m_alwaysBCCIsPressed = False
                    Else
                        m_alwaysBCCIsPressed = True
                    End If
                    Dim ysModuleAPI As IModuleAPI = DirectCast(YSModule, IModuleAPI)
                    ' The face comes from buttonFileName when one is given, otherwise from the
                    ' module's RegistryName.
                    If buttonFileName <> "" Then
                        PasteButtonFace(matchedButton, buttonFileName, 0, inspector)
                    Else
                        PasteButtonFace(matchedButton, ysModuleAPI.RegistryName, 0, inspector)
                    End If
                    ysModuleAPI = Nothing

                    matchedButton = Nothing
                End If
            End If
        End If

        lineNumber = 14

        inspectorToolbar = Nothing

        Return 0
EH:
        Dim theMsg As String = "Error occurred adding button to inspector.  Last line number: " & CStr(lineNumber) & "; Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.YSChangeButtonInspector")
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the inspector button for a tooltip, or Nothing for a missing inspector, a note item,
    ''' no match or an error. It searches the "Standard" toolbar first and then the toolbar from
    ''' FindInspectorToolbar.
    ''' </summary>
    Private Function YSFindButtonInspector(ByRef toolTipText As String, ByRef olInspector As Microsoft.Office.Interop.Outlook.Inspector) As Microsoft.Office.Core.CommandBarButton Implements IEngineAPI.YSFindButtonInspector
        'Description: This procedure returns the button control on the Inspector item specified in the tooltiptext
        On Error GoTo EH
        Dim returnValue As CommandBarButton = Nothing

        WriteToLog("YSFindButtonInspector", "Looking for " & toolTipText, "Engine")

        Dim theToolbarButton As CommandBarButton
        Dim inspectorToolbar As CommandBar
        Dim buttonIdx As Integer
        Dim buttonFound As Boolean = False
        Dim controlId As Integer
        Dim currentItem As Object

        If Not (olInspector Is Nothing) Then
            currentItem = olInspector.CurrentItem

            If CYSUtil.OutlookTypeName(currentItem) <> "NoteItem" Then
                'on error resume next used because OneNote will return an error because it does not handle inspector toolbars (which some Elneto modules automatically check)
                On Error Resume Next      ' Defer error trapping
                ' If this fails, inspectorToolbar stays Nothing and the search moves on to the
                ' module toolbar.
                inspectorToolbar = olInspector.CommandBars("Standard")
                Err.Clear()
                On Error GoTo EH      ' Prevent runtime error; used to have 410 as error for OneNote

                If (inspectorToolbar IsNot Nothing) Then

                    'Look for the button in the built-in section first.  We search from most likely to least likely
                    controlId = 0
                    ' Reply, Reply to All and Forward are matched by built-in control ID instead
                    ' of by tooltip, so they are only recognised when the caller passes these
                    ' exact strings with their ampersands. Any other text uses the tooltip-prefix
                    ' test.
                    If toolTipText = "&Reply" Then
                        controlId = 354
                    ElseIf toolTipText = "Reply to A&ll" Then
                        controlId = 355
                    ElseIf toolTipText = "For&ward" Then
                        controlId = 356
                    End If

                    'First check on the standard commandbar
                    For buttonIdx = inspectorToolbar.Controls.Count To 1 Step -1
                        ' The loop runs from the last control to the first, so when several
                        ' controls match, the one nearest the end of the toolbar is returned.
                        ' Controls that are not CommandBarButton, such as popups, are passed over.
                        If TypeOf inspectorToolbar.Controls(buttonIdx) Is CommandBarButton Then
                            theToolbarButton = CType(inspectorToolbar.Controls(buttonIdx), CommandBarButton)

                            If controlId = 0 Then
                                'Assume that we are not looking for a native button
                                If Left(theToolbarButton.TooltipText, Len(toolTipText)) = toolTipText Then
                                    buttonFound = True
                                    returnValue = theToolbarButton
                                    Exit For
                                End If
                            Else
                                If theToolbarButton.Id = controlId Then
                                    buttonFound = True
                                    returnValue = theToolbarButton
                                    Exit For
                                End If

                            End If
                            theToolbarButton = Nothing
                        End If
                    Next buttonIdx

                    theToolbarButton = Nothing
                End If
                inspectorToolbar = Nothing

                ' The fallback on the module toolbar compares the whole tooltip rather than a
                ' prefix. For example, "Send" finds a control whose tooltip is exactly "Send" but
                ' not one whose tooltip is "Send Now".
                If buttonFound = False Then
                    inspectorToolbar = FindInspectorToolbar(olInspector)

                    If (inspectorToolbar IsNot Nothing) Then
                        For buttonIdx = inspectorToolbar.Controls.Count To 1 Step -1
                            If TypeOf inspectorToolbar.Controls(buttonIdx) Is CommandBarButton Then
                                theToolbarButton = CType(inspectorToolbar.Controls(buttonIdx), CommandBarButton)
                                If theToolbarButton.TooltipText = toolTipText Then
                                    buttonFound = True
                                    returnValue = theToolbarButton
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    theToolbarButton = Nothing
                End If
                inspectorToolbar = Nothing

            End If
            ' The item is released only after the searches, because the note test above needed it.
            CYSUtil.YSUtil_DestroyComObject(currentItem)
            currentItem = Nothing
        End If

        WriteToLog("YSFindButtonInspector", "Leaving (found: " & buttonFound & ")", "Engine")

        Return returnValue
EH:
        Dim theMsg As String = "Error occurred finding button with text '" & toolTipText & "'.  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "YSFindButtonInspector")
        Return returnValue
    End Function

    ''' <summary>
    ''' Lets a module take over an existing button on a non-Word inspector. It finds the button,
    ''' maps it once and prefixes its Tag with "Inspector Button;". It then registers a CUIElement
    ''' unless FindUIElementInspector already has one for this tooltip and buttonId, and does the
    ''' same for the first matching entry in the inspector menu. It returns 0 for any non-Word
    ''' inspector even if no button was found, and -1 for a Word-editor inspector or after an error.
    ''' </summary>
    Private Function YSOverrideInspectorButton(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newToolTipText As String, ByRef inspector As Inspector) As Integer Implements IEngineAPI.YSOverrideInspectorButton
        Dim returnValue As Integer = -1                       'Assume that we will not be successful

        On Error GoTo EH

        WriteToLog("YSOverrideInspectorButton", "Entering", "Engine")
        Dim theLineNumber As Integer = 2
        Dim foundButton As CommandBarButton
        Dim udtButton As CommandBarButton
        Dim udtUIElement As CUIElement
        Dim udtNewUIElement As CUIElement

        If inspector.EditorType <> OlEditorType.olEditorWord Then
            Dim YSModuleAPI As IModuleAPI = DirectCast(YSModule, IModuleAPI)

            WriteToLog("YSOverrideInspectorButton", "Calling YSFindButtonInspector", "Engine")
            foundButton = YSFindButtonInspector(newToolTipText, inspector)

            If Not foundButton Is Nothing Then
                ' Found a button
                WriteToLog("YSOverrideInspectorButton", "Overriding " & newToolTipText & " for " & YSModuleAPI.RegistryName, "Engine")

                theLineNumber = 4
                ' The membership test stops the Tag prefix from being added again when the same
                ' button is overridden more than once.
                If Not IsOnButtonList(foundButton, Supplement.m_listOfInspectorButtons, "") Then

                    MapInspectorButton(foundButton)
                    foundButton.Tag = "Inspector Button;" & foundButton.Tag
                End If

                theLineNumber = 5
                Dim elementAlreadyListed As Boolean = True
                ' elementAlreadyListed decides two things: whether a new CUIElement is built here
                ' and, further down, whether that element is also added to m_listOfInspectorMenus.
                ' When an element already exists, udtNewUIElement stays Nothing and neither list
                ' grows.
                udtUIElement = FindUIElementInspector(newToolTipText, buttonId)
                If udtUIElement Is Nothing Then
                    elementAlreadyListed = False
                    udtNewUIElement = New CUIElement

                    udtNewUIElement.YSModuleAPI = YSModuleAPI
                    udtNewUIElement.ElementIndex = buttonId
                    udtNewUIElement.Tooltip = newToolTipText
                    ' NaturalLanguageTooltip keeps the button's real tooltip, while Tooltip holds
                    ' the text the module asked for. These can differ, for example when "&Reply"
                    ' was found by control ID.
                    udtNewUIElement.NaturalLanguageTooltip = foundButton.TooltipText
                    udtNewUIElement.IsOverrideButton = True

                    m_listOfInspectorButtons.Add(udtNewUIElement)
                End If


                theLineNumber = 6
                ' Now see if there is a menu with the same name
                Dim theInspectMenu As CommandBarPopup = FindInspectorMenu(inspector)

                theLineNumber = 8
                WriteToLog("YSOverrideInspectorMenu", "Looking For Menu: " & newToolTipText, "Engine")

                If theInspectMenu Is Nothing Then
                    WriteToLog("YSOverrideInspectorMenu", "'Action' menu not found", "Engine")
                Else
                    Dim theMenuIndex As Integer
                    Dim iMenuCount As Integer
                    Dim nLen As Integer

                    theLineNumber = 10

                    iMenuCount = theInspectMenu.Controls.Count
                    ' Only the first menu button whose tooltip starts with newToolTipText is
                    ' handled; Exit For stops the scan once it has been processed.
                    For theMenuIndex = 1 To iMenuCount
                        theLineNumber = 12
                        nLen = Len(newToolTipText)

                        If TypeOf theInspectMenu.Controls(theMenuIndex) Is CommandBarButton Then
                            theLineNumber = 14

                            udtButton = DirectCast(theInspectMenu.Controls(theMenuIndex), Microsoft.Office.Core.CommandBarButton)
                            theLineNumber = 16
                            If Left(udtButton.TooltipText, nLen) = newToolTipText Then
                                theLineNumber = 18

                                If Not IsOnMenuList(udtButton, Supplement.m_listOfInspectorMenus) Then
                                    MapInspectorMenu(udtButton)
                                    udtButton.Tag = "Inspector Menu;" & udtButton.Tag
                                    WriteToLog("YSOverrideInspectorMenu", "Overriding menu " & newToolTipText & " for " & YSModuleAPI.RegistryName, "Engine")
                                End If

                                ' The menu list gets the same CUIElement object that was added to
                                ' m_listOfInspectorButtons, so both lists refer to one element.
                                If elementAlreadyListed = False Then
                                    theLineNumber = 20
                                    WriteToLog("YSOverrideInspectorMenu", "Found Menu: " & udtButton.TooltipText, "Engine")
                                    m_listOfInspectorMenus.Add(udtNewUIElement)
                                End If
                                udtButton = Nothing
                                Exit For
                            End If

                            udtButton = Nothing
                        End If
                    Next theMenuIndex
                    theInspectMenu = Nothing
                End If

            End If

            theLineNumber = 14
            returnValue = 0

            udtUIElement = Nothing
            udtNewUIElement = Nothing
            foundButton = Nothing

            YSModuleAPI = Nothing
        End If
        WriteToLog("YSOverrideInspectorButton", "Leaving", "Engine")
        Return returnValue
EH:
        Dim theMsg As String = "Error occurred adding button.  Last line number: " & CStr(theLineNumber) & "; Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.YSOverrideinspectorButton")
        Return returnValue
    End Function

    ''' <summary>
    ''' Registers a module's button in m_listOfInspectorButtons without touching any toolbar. The
    ''' duplicate check compares tooltips only, so if another module already registered the same
    ''' tooltip, this call only logs and the first registration stays. It returns 0 whether or not
    ''' anything was added, including for notes, and -1 after an error.
    ''' </summary>
    Private Function YSAddButtonInspector(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef newGroup As Boolean, ByRef inspector As Inspector, Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer Implements IEngineAPI.YSAddButtonInspector
        On Error GoTo EH

        Dim returnValue As Integer = -1   'Assume failure
        Dim uiElementIdx As Integer
        Dim elementAlreadyListed As Boolean
        Dim lineNumber As Integer

        Dim originalButton As CommandBarButton = Nothing      'Button to help duplicate on each inspector
        Dim addToInspector As Boolean
        Dim udtUIElement As CUIElement 'UIElement to hold key data
        Dim currentItem As Object

        WriteToLog("AddButtonInspector", "Adding button: " & newToolTipText, "Engine")
        addToInspector = True
        currentItem = inspector.CurrentItem

        If CYSUtil.OutlookTypeName(currentItem) = "NoteItem" Then
            addToInspector = False
        End If
        YSUtil_DestroyComObject(currentItem)

        lineNumber = 100

        If addToInspector Then
            elementAlreadyListed = False
            ' The scan stops at the first entry with the same tooltip, whichever module owns it.
            For uiElementIdx = 0 To m_listOfInspectorButtons.Count - 1
                udtUIElement = DirectCast(m_listOfInspectorButtons(uiElementIdx), CUIElement)

                If udtUIElement.Tooltip = newToolTipText Then
                    elementAlreadyListed = True
                    Exit For
                End If
                udtUIElement = Nothing
            Next

            udtUIElement = Nothing

            If elementAlreadyListed = False Then
                ' Insert a new UIElement object in the buttons array
                udtUIElement = New CUIElement
                udtUIElement.YSModuleAPI = DirectCast(YSModule, IModuleAPI)
                udtUIElement.ElementIndex = buttonId
                udtUIElement.Tooltip = newToolTipText

                If Not originalButton Is Nothing Then
                    udtUIElement.NaturalLanguageTooltip = originalButton.TooltipText
                Else
                    udtUIElement.NaturalLanguageTooltip = newToolTipText
                End If

                ' Caption and file name are stored with the element; this method does not apply
                ' them to any button.
                udtUIElement.ButtonCaption = ButtonCaption

                udtUIElement.ButtonFileName = ButtonFileName

                m_listOfInspectorButtons.Add(udtUIElement)

                udtUIElement = Nothing
            Else
                Dim ysModuleAPI As IModuleAPI = DirectCast(YSModule, IModuleAPI)
                WriteToLog("AddButtonInspector", "Found already on list of button click receivers '" & ysModuleAPI.RegistryName & "' with '" & newToolTipText & "'", "Engine")
            End If


        End If

        lineNumber = 14

        originalButton = Nothing
        Return 0
EH:
        Dim theMsg As String = "Error occurred adding button to inspector.  Last line number: " & CStr(lineNumber) & "; Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.YSAddButtonInspector")
        Err.Clear()
        originalButton = Nothing
        Return returnValue
    End Function

    ''' <summary>
    ''' Unmaps, and where possible deletes, every button on fromToolbar whose tooltip starts with
    ''' withToolTipText. An empty withToolTipText matches nothing, so it never clears a whole
    ''' toolbar. The loop walks backwards so that deleting a control does not shift the indexes
    ''' still to be visited.
    ''' </summary>
    Private Function RemoveToolbarButton(ByVal withToolTipText As String, ByVal fromToolbar As CommandBar, Optional ByVal fromExplorerToolbar As Boolean = True) As Boolean
        On Error GoTo EH
        Dim btnBar As CommandBarButton
        Dim iCount As Integer
        Dim i As Integer

        iCount = fromToolbar.Controls.Count
        For i = iCount To 1 Step -1

            If TypeOf fromToolbar.Controls(i) Is CommandBarButton Then
                Dim ok As Boolean
                btnBar = DirectCast(fromToolbar.Controls(i), CommandBarButton)

                ok = False
                If Not (withToolTipText = "") AndAlso Left(btnBar.TooltipText, Len(withToolTipText)) = withToolTipText Then
                    ok = True
                End If

                If ok Then
                    ' fromExplorerToolbar picks which mapping the button's Tag is removed from;
                    ' inspector callers pass False.
                    If fromExplorerToolbar Then
                        UnmapExplorerButton(btnBar.Tag)
                    Else
                        UnmapInspectorButton(btnBar.Tag)
                    End If

                    ' Built-in buttons are unmapped but left on the toolbar. Only added buttons
                    ' are deleted, and a toolbar left with no controls is deleted as well.
                    If btnBar.BuiltIn = False Then
                        btnBar.Delete()

                        If fromToolbar.Controls.Count = 0 Then
                            fromToolbar.Delete()
                        End If
                    End If
                End If

                btnBar = Nothing
            End If
        Next i
' An error simply ends the function; no message is shown here.
EH:
    End Function

    Private Function YSRemoveButtonInspector(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer Implements IEngineAPI.YSRemoveButtonInspector
        On Error GoTo EH

        Dim returnValue As Integer
        ' Resolves the module's RegistryName and hands off to RemoveButtonInspector, which does
        ' all the work.
        Return RemoveButtonInspector(DirectCast(YSModule, IModuleAPI).RegistryName, withToolTipText)
EH:
        Dim theMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.YSRemoveButtonInspector")
        Return returnValue
    End Function

    ''' <summary>
    ''' Removes a module's buttons from every open inspector. With a tooltip it handles the list
    ''' entry with that tooltip and stops. Without one it handles every entry of the module.
    ''' </summary>
    Private Function RemoveButtonInspector(ByVal theModuleName As String, Optional ByVal withToolTipText As String = "") As Integer
        Dim returnValue As Integer = -1
        Dim i As Integer
        Dim udtUIElement As CUIElement
        Dim lineNumber As Integer

        On Error GoTo EH

        lineNumber = 6
        'Search the inspector button for the button
        For i = m_listOfInspectorButtons.Count - 1 To 0 Step -1

            ' The list is walked from the end so that RemoveAt(i) does not move entries that have
            ' not been checked yet.
            lineNumber = 8
            udtUIElement = DirectCast(m_listOfInspectorButtons(i), CUIElement)

            Dim ysModuleAPI As IModuleAPI = udtUIElement.YSModuleAPI
            lineNumber = 10
            ' Example: module "A" has entries "X" then "Y", and no tooltip is given. "Y" is
            ' removed first and then "X", from every inspector and from the list. With tooltip
            ' "X", only the entry with that exact tooltip is handled.
            If ysModuleAPI.RegistryName = theModuleName AndAlso (withToolTipText = "" OrElse udtUIElement.Tooltip = withToolTipText) Then

                If Not (withToolTipText = "") Then
                    RemoveToolbarButtonInspectors(withToolTipText)
                    m_listOfInspectorButtons.RemoveAt(i)
                    Exit For
                Else
                    RemoveToolbarButtonInspectors(udtUIElement.Tooltip)
                    m_listOfInspectorButtons.RemoveAt(i)
                End If
            End If
            udtUIElement = Nothing

        Next i

        lineNumber = 100
        ' The Word button list is only read here: matching entries trigger toolbar removal but
        ' stay in m_listOfWordButtons. When a tooltip is given, the module's first entry from the
        ' end triggers removal with that tooltip, whatever the entry's own tooltip is.
        For i = m_listOfWordButtons.Count - 1 To 0 Step -1


            lineNumber = 102
            udtUIElement = DirectCast(m_listOfWordButtons(i), CUIElement)
            Dim ysModuleAPI As IModuleAPI = udtUIElement.YSModuleAPI

            lineNumber = 104
            If ysModuleAPI.RegistryName = theModuleName Then

                If Not (withToolTipText = "") Then
                    RemoveToolbarButtonInspectors(withToolTipText)
                    Exit For
                Else
                    RemoveToolbarButtonInspectors(udtUIElement.Tooltip)
                End If
            End If
            udtUIElement = Nothing
        Next i

        Return 0
EH:
        Dim theMsg As String = "Error occurred removing button.  Last line number: " & CStr(lineNumber) & "; Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.YSRemoveButtonInspector (" & theModuleName & ")")
        Return returnValue
    End Function

    ''' <summary>
    ''' Removes a button wherever it shows. For a tooltip that GetWordModuleIndex recognises it
    ''' writes settings first, and then it removes matching buttons from the module toolbar of every
    ''' open inspector.
    ''' </summary>
    Private Function RemoveToolbarButtonInspectors(ByVal withToolTipText As String) As Integer
        On Error GoTo EH

        Dim wordModuleIndex As Integer
        Dim moduleFound As Boolean = False
        Dim pictureFound As Boolean = False

        ' A nonzero index means the tooltip belongs to a Word module. The three SaveSetting calls
        ' record that the button at that index is no longer visible and that an inspector clean-up
        ' and a UI refresh are wanted.
        wordModuleIndex = GetWordModuleIndex(withToolTipText, moduleFound, pictureFound)
        If wordModuleIndex <> 0 Then
            WriteToLog("RemoveToolbarButtonInspectors", "Setting Inspector ButtonVisible" & CStr(wordModuleIndex) & " to False", "Engine")
            SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftwareWord", "Inspector ButtonVisible" & CStr(wordModuleIndex), CStr(False))
            SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftwareWord", "CleanInspectorWanted", CStr(True))
            SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftwareWord", "WordUIRefreshWanted", CStr(True))
        End If


        Dim openInspectors As Inspectors = m_olApp.Inspectors
        Dim currentInspector As Inspector
        Dim iCount As Integer
        Dim iIdx As Integer
        iCount = openInspectors.Count
        Dim inspectorToolbar As CommandBar
        ' The Inspectors collection is 1-based, so the loop runs from 1 to Count, and Count is
        ' read once before the loop.
        For iIdx = 1 To iCount
            currentInspector = openInspectors.Item(iIdx)
            If Not currentInspector Is Nothing Then

                inspectorToolbar = FindInspectorToolbar(currentInspector)

                If Not inspectorToolbar Is Nothing Then
                    ' Passing False sends the unmapping to the inspector mapping rather than the
                    ' explorer one.
                    RemoveToolbarButton(withToolTipText, inspectorToolbar, False)
                End If

                inspectorToolbar = Nothing
            End If
            currentInspector = Nothing
        Next iIdx
        openInspectors = Nothing

        Return 0
EH:
        Dim theMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, , "ElnetoSoftware.RemoveToolbarButtonInspectors")
    End Function

End Class
