' Routes clicks on Outlook explorer toolbar buttons and menu items to registered modules, and
' keeps the two CUIElement lists that map a tooltip to a module and an element index. Modules
' register through the IEngineAPI members: a plain add appends a button entry, while an override
' finds a built-in control by tooltip, prefixes its Tag with a type marker, and adds one shared
' entry to both the button list and the menu list. The click handlers recognize qualifying
' controls by Parameter or Tag type, match the clicked tooltip by prefix against each entry, and
' call the module's YSButtonAction or YSMenuAction, passing any cancel request back to Outlook.
' The remove members walk the lists backward, keyed by the module's RegistryName, and the add-in's
' own entry opens the main window instead of dispatching.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Resources
Imports System.Collections.ObjectModel
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports ElnetoEngineInterface
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Drawing
Imports office = Microsoft.Office.Core

Partial Public Class Connect

#Region "Public member methods"

#Region "Explorer"
    ''' <summary>
    ''' Only controls whose Parameter is "Explorer Menu", or built-in controls whose Tag type is
    ''' "Explorer Menu", go further. Every list entry whose tooltip matches receives the click, so
    ''' more than one module can act on one control.
    ''' </summary>
    Private Sub ExplorerMenuClick(Ctrl As office.CommandBarButton, ByRef CancelDefault As Boolean)
        On Error GoTo ErrHandler

        Dim UIElement As CUIElement
        Dim iPos As Integer

        Dim theModule As IModuleAPI
        Dim CancelExecution As Boolean
        Dim menuMatchFound As Boolean
        ' iLine is a step marker shown in the error message, telling how far the handler got
        ' before failing.
        Dim iLine As Integer = 2
        WriteToLog("ExplorerMenuClick", "Menu clicked: " & Ctrl.TooltipText & " in " & Ctrl.Parent.Parent.Parent.Name & " (Built In: " & Ctrl.BuiltIn & ")", "Engine")
        iLine = 4
        Dim tempTagType As String
        Dim isDefaultMenuAction As Boolean = False
        ' Overridden built-in controls are recognized by the type prefix that
        ' YSOverrideExplorerButton puts in front of their Tag, e.g. "Explorer Menu;..." gives the
        ' type "Explorer Menu".
        If Ctrl.BuiltIn Then
            tempTagType = ExtractTagType(Ctrl.Tag)
            If tempTagType = "Explorer Menu" Then
                isDefaultMenuAction = True
            End If
        End If
        iLine = 6
        If Not (Ctrl.Parameter = "Explorer Menu" Or isDefaultMenuAction) Then
            Exit Sub
        End If

        CancelExecution = False

        iLine = 8
        WriteToLog("ExplorerMenuClick", "'" & Ctrl.TooltipText & "' clicked from " & Ctrl.Parent.Name & "", "Engine")
        ' The add-in's own menu entry opens the main dialog and is not dispatched to any module.
        If Ctrl.TooltipText = "&Elneto Software" Then
            iLine = 10
            ShowPerformDialog()
        ElseIf Ctrl.Parent.Name = "Tools" Or isDefaultMenuAction Then
            iLine = 12
            For iPos = 0 To m_listOfExplorerMenus.Count - 1
                UIElement = m_listOfExplorerMenus.Item(iPos)
                iLine = 14
                menuMatchFound = False
                ' Prefix match: an entry "Send" matches controls with tooltip "Send" and
                ' "Send/Receive". An entry with an empty tooltip matches every control, since
                ' Left(x, 0) is "".
                If UIElement.NaturalLanguageTooltip = Left(Ctrl.TooltipText, Len(UIElement.NaturalLanguageTooltip)) Then
                    menuMatchFound = True
                End If
                iLine = 16
                If menuMatchFound Then
                    theModule = UIElement.YSModuleAPI
                    iLine = 20
                    WriteToLog("ExplorerMenuClick", "Sending menu click to " & theModule.RegistryName, "Engine")
                    ' CancelExecution is not reset between entries, so once a module sets it, it
                    ' is still True for later entries. It is copied to CancelDefault so Outlook
                    ' skips the built-in action.
                    theModule.YSMenuAction(UIElement.ElementIndex, CancelExecution)
                    If CancelExecution Then
                        CancelDefault = CancelExecution
                    End If
                    theModule = Nothing
                    UIElement = Nothing
                End If
                UIElement = Nothing
            Next iPos
        End If
        Exit Sub
' Errors are shown in a message box and swallowed, so a failure never sets CancelDefault.
ErrHandler:
        Dim sErrString = "Error occurred at line " & iLine & ".  Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.ExplorerMenuClick")
    End Sub

    ''' <summary>
    ''' The module object must implement IModuleAPI; its RegistryName is the key for the removal.
    ''' </summary>
    Private Function IEngineAPI_YSRemoveMenuExplorer(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer Implements IEngineAPI.YSRemoveMenuExplorer
        On Error GoTo ErrHandler
        Return RemoveMenuExplorer(CType(YSModule, IModuleAPI).RegistryName, withToolTipText)
ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.YSRemoveMenuExplorer")
    End Function

    ''' <summary>
    ''' Takes the module's entries off the explorer menu list, so their menus no longer reach it:
    ''' with a tooltip only the module's entry with that tooltip, without one every entry. The built-in
    ''' controls they override stay.
    ''' </summary>
    Private Function RemoveMenuExplorer(ByRef theModuleName As String, Optional ByRef withToolTipText As String = "") As Integer
        RemoveMenuExplorer = -1
        On Error GoTo ErrHandler
        Dim iPos As Integer
        ' Walking from the end keeps the indices of unvisited entries valid after RemoveAt.
        For iPos = m_listOfExplorerMenus.Count - 1 To 0 Step -1
            ' Here the tooltip is compared exactly, unlike the prefix match used for clicks.
            If CType(m_listOfExplorerMenus.Item(iPos), CUIElement).YSModuleAPI.RegistryName = theModuleName AndAlso (withToolTipText = "" OrElse CType(m_listOfExplorerMenus.Item(iPos), CUIElement).Tooltip = withToolTipText) Then
                m_listOfExplorerMenus.RemoveAt(iPos)
                ' With a tooltip, the walk stops at the first match met from the end, which is the
                ' match with the highest index.
                If withToolTipText <> "" Then Exit For
            End If
        Next
        ' 0 means done; the -1 set at the start remains only when an error sends control to the
        ' handler.
        Return 0
ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.RemoveMenuExplorer (" & theModuleName & ")")
    End Function

    ''' <summary>
    ''' Registers a module button by appending a CUIElement to m_listOfExplorerButtons. No toolbar
    ''' control is created or looked up here, so the entry acts only when a control whose tooltip
    ''' starts with the given text is clicked. A Nothing Explorer returns 0 without registering
    ''' anything.
    ''' </summary>
    Private Function IEngineAPI_YSAddButtonExplorer(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef newGroup As Boolean, ByRef Explorer As Outlook.Explorer, Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer Implements IEngineAPI.YSAddButtonExplorer
        On Error GoTo ErrHandler
        Dim retVal = 0
        Dim theModule As IModuleAPI
        Dim button As office.CommandBarButton

        Dim iLine As Integer = 2
        If Explorer Is Nothing Then
            Return retVal
        End If

        iLine = 4
        ' The Object is converted to IModuleAPI on assignment; an object not implementing it
        ' raises an error and reaches the handler.
        theModule = YSModule
        Dim theModuleName As String
        iLine = 6
        theModuleName = theModule.RegistryName
        Dim theCaption As String
        iLine = 8
        If ButtonCaption = "" Then
            theCaption = theModule.FriendlyName
        Else
            theCaption = ButtonCaption
        End If

        button = Nothing

        WriteToLog("YSAddButtonExplorer", "Adding explorer button to the list", "Engine")

        iLine = 14
        Dim UIElement As New CUIElement
        UIElement.YSModuleAPI = theModule
        UIElement.ElementIndex = buttonId
        UIElement.Tooltip = newToolTipText
        ' button was set to Nothing just above, so the natural-language tooltip is newToolTipText,
        ' the text clicks are compared against.
        If button Is Nothing Then
            UIElement.NaturalLanguageTooltip = newToolTipText
        Else
            UIElement.NaturalLanguageTooltip = button.TooltipText
        End If
        UIElement.ButtonCaption = ButtonCaption
        UIElement.ButtonFileName = ButtonFileName
        ' False marks an entry for a button of the add-in's own, as opposed to a built-in control
        ' taken over by YSOverrideExplorerButton.
        UIElement.IsOverrideButton = False
        iLine = 16
        m_listOfExplorerButtons.Add(UIElement)
        iLine = 20
        retVal = 0

        UIElement = Nothing
        button = Nothing
        theModule = Nothing

        ' 0 is returned on success, when Explorer is Nothing, and after an error alike.
        Return retVal

ErrHandler:
        Dim sErrString = "Error occurred adding button.  Last line number: " & iLine & "; Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.YSAddButtonExplorer")
        Return retVal
    End Function

    ''' <summary>
    ''' Looks up the first control on the toolbar from FindExplorerToolbar whose tooltip equals
    ''' newToolTipText and returns it. It creates no control, and returns Nothing when there is no
    ''' toolbar or no match.
    ''' </summary>
    Private Function AddButtonExplorer(ByVal newFaceId As Integer, ByVal newToolTipText As String, ByVal newGroup As Boolean, ByVal Explorer As Outlook.Explorer, ByVal theModuleName As String, Optional ByVal ButtonFileName As String = "", Optional ByVal ButtonCaption As String = "") As office.CommandBarButton
        On Error GoTo ErrHandler

        Dim XPButton As office.CommandBarButton = Nothing
        Dim currentToolbar As office.CommandBar
        Dim iPos As Integer
        Dim iLine As Integer

        AddButtonExplorer = Nothing

        currentToolbar = FindExplorerToolbar(Explorer)

        If currentToolbar Is Nothing Then
            Exit Function
        End If

        iLine = 4
        ' Office control collections are 1-based.
        For iPos = 1 To currentToolbar.Controls.Count
            iLine = 6
            If currentToolbar.Controls.Item(iPos).TooltipText = newToolTipText Then
                iLine = 8
                XPButton = currentToolbar.Controls.Item(iPos)
                Exit For
            End If
        Next

        AddButtonExplorer = XPButton

        XPButton = Nothing
        currentToolbar = Nothing

        Exit Function

ErrHandler:
        Dim sErrString = "Error occurred at line " & iLine & ".  Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.AddButtonExplorer")
    End Function

    ''' <summary>
    ''' Returns RemoveButtonExplorer's result: 0 on success, -1 on an error inside it.
    ''' </summary>
    Private Function IEngineAPI_YSRemoveButtonExplorer(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer Implements IEngineAPI.YSRemoveButtonExplorer
        On Error GoTo ErrHandler

        IEngineAPI_YSRemoveButtonExplorer = RemoveButtonExplorer(CType(YSModule, IModuleAPI).RegistryName, withToolTipText)
        Exit Function
ErrHandler:
        Dim sErrString = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.YSRemoveButtonExplorer")
    End Function

    ''' <summary>
    ''' Deletes a module's controls from the active explorer's add-in toolbar and its "Standard" bar
    ''' by tooltip, then removes the module's list entries. Without withToolTipText, every entry of
    ''' the module goes, each control found by the entry's own Tooltip. With it, controls with that
    ''' text are removed and the loop stops after the first module entry met from the end.
    ''' </summary>
    Private Function RemoveButtonExplorer(ByVal theModuleName As String, Optional ByVal withToolTipText As String = "") As Integer
        RemoveButtonExplorer = -1
        On Error GoTo ErrHandler

        Dim theModule As IModuleAPI
        Dim iPos As Integer
        Dim UIElement As CUIElement
        Dim explorer As Outlook.Explorer
        Dim currentToolbar As office.CommandBar
        Dim iLine As Integer
        iLine = 6

        For iPos = m_listOfExplorerButtons.Count - 1 To 0 Step -1
            iLine = 8
            UIElement = m_listOfExplorerButtons.Item(iPos)
            theModule = Nothing
            theModule = UIElement.YSModuleAPI
            iLine = 10
            ' Entries without a module are skipped and kept.
            If Not theModule Is Nothing Then
                If theModule.RegistryName = theModuleName Then
                    iLine = 12
                    ' Only the active explorer's command bars are visited; other open explorers
                    ' are not.
                    explorer = m_olApp.ActiveExplorer
                    If Not explorer Is Nothing Then
                        currentToolbar = FindExplorerToolbar(explorer)
                        If Not currentToolbar Is Nothing Then
                            iLine = 14
                            If Not withToolTipText = "" Then
                                RemoveToolbarButton(withToolTipText, currentToolbar, True)
                            Else
                                RemoveToolbarButton(UIElement.Tooltip, currentToolbar, True)
                            End If
                        End If
                        currentToolbar = Nothing

                        ' If there is no 'View' tab in the ribbon the toolbar will not be found
                        On Error Resume Next
                        ' Resume Next turns a missing "Standard" bar into a Nothing result instead
                        ' of a jump to ErrHandler; Err.Clear and restoring the handler right after
                        ' keep later errors reported.
                        currentToolbar = explorer.CommandBars.Item("Standard")
                        Err.Clear()
                        On Error GoTo ErrHandler
                        If Not currentToolbar Is Nothing Then
                            iLine = 16
                            If Not withToolTipText = "" Then
                                RemoveToolbarButton(withToolTipText, currentToolbar, True)
                            Else
                                RemoveToolbarButton(UIElement.Tooltip, currentToolbar, True)
                            End If
                        End If
                        currentToolbar = Nothing
                    End If
                    explorer = Nothing
                    iLine = 18
                    ' The entry is removed even when no explorer is active, in which case no
                    ' control is deleted.
                    m_listOfExplorerButtons.RemoveAt(iPos)
                    iLine = 20
                    theModule = Nothing
                    UIElement = Nothing
                    If Not withToolTipText = "" Then
                        Exit For
                    End If
                End If
            End If
            theModule = Nothing
            UIElement = Nothing
        Next

        ' An error keeps -1 and stops the loop, so entries already removed stay removed.
        RemoveButtonExplorer = 0
        Exit Function

ErrHandler:
        Dim sErrString = "Error occurred removing button at index " & iPos & ".  Last line number: " & iLine & "; Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.RemoveButtonExplorer (" & theModuleName & ")")
    End Function

    ''' <summary>
    ''' Searches the active explorer first on "Standard" and then on the add-in toolbar. Returns
    ''' Nothing when there is no active explorer or no match.
    ''' </summary>
    Private Function IEngineAPI_YSFindButtonExplorer(ByRef toolTipText As String) As office.CommandBarButton Implements IEngineAPI.YSFindButtonExplorer
        On Error GoTo ErrHandler

        IEngineAPI_YSFindButtonExplorer = Nothing

        Dim button As office.CommandBarButton
        Dim tempCommandBar As office.CommandBar
        Dim iPos As Integer
        Dim explorer As Outlook.Explorer
        explorer = m_olApp.ActiveExplorer()

        Dim fndBtn As Boolean

        If Not explorer Is Nothing Then
            fndBtn = False

            'on the mail item, the reply, reply all and forward buttons are not part of a commandbar
            'instead use the Command IDs to find those specfic buttons, otherwise
            'search the commandbar buttons for the button that begins with the tooltiptext
            ' If there is no 'View' tab in the ribbon the toolbar will not be found
            On Error Resume Next
            tempCommandBar = explorer.CommandBars.Item("Standard")
            Err.Clear()
            On Error GoTo ErrHandler
            If Not tempCommandBar Is Nothing Then
                ' controlId stays 0 for any other tooltip, which switches the search below to text
                ' matching.
                Dim controlId As Integer = 0
                If toolTipText = "&Reply" Then
                    controlId = 354
                ElseIf toolTipText = "Reply to A&ll" Then
                    controlId = 355
                ElseIf toolTipText = "For&ward" Then
                    controlId = 356
                End If
                ' Searching from the last control means that, among several prefix matches, the
                ' one latest in collection order is returned.
                For iPos = tempCommandBar.Controls.Count To 1 Step -1
                    If TypeOf tempCommandBar.Controls.Item(iPos) Is Microsoft.Office.Core.CommandBarButton Then
                        button = tempCommandBar.Controls.Item(iPos)
                        ' For an Integer, Nothing is 0, so the Id is compared only for the three
                        ' tooltips mapped above.
                        If controlId <> Nothing Then
                            If button.Id = controlId Then
                                IEngineAPI_YSFindButtonExplorer = button
                                fndBtn = True
                                Exit For
                            End If
                        ElseIf Left(button.TooltipText, Len(toolTipText)) = toolTipText Then
                            IEngineAPI_YSFindButtonExplorer = button
                            fndBtn = True
                            Exit For
                        End If

                        button = Nothing
                    End If
                Next
                button = Nothing
            End If
            tempCommandBar = Nothing

            ' The add-in toolbar is searched only if "Standard" gave no match.
            If Not fndBtn Then
                tempCommandBar = Nothing
                tempCommandBar = FindExplorerToolbar(explorer)

                'to other buttons that are direct children of the ribbon add-in tab
                If Not tempCommandBar Is Nothing Then
                    For iPos = tempCommandBar.Controls.Count To 1 Step -1
                        If TypeOf tempCommandBar.Controls.Item(iPos) Is office.CommandBarButton Then
                            button = tempCommandBar.Controls.Item(iPos)
                            ' Here the tooltip must match exactly, unlike the prefix search on
                            ' "Standard".
                            If button.TooltipText = toolTipText Then
                                IEngineAPI_YSFindButtonExplorer = button
                                fndBtn = True
                                Exit For
                            End If
                            button = Nothing
                        End If
                    Next
                    button = Nothing
                End If
                tempCommandBar = Nothing
            End If

        End If
        explorer = Nothing
        Exit Function

ErrHandler:
        Dim sErrString = "Error occurred finding button with text '" & toolTipText & "'.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.YSFindButtonExplorer")
    End Function

    ''' <summary>
    ''' Takes over a built-in explorer button and its matching "&amp;Actions" menu item for a
    ''' module. One CUIElement is shared by the button list and the menu list, so both click
    ''' handlers dispatch the same ElementIndex. Returns 0 even when no button is found, and -1 on
    ''' error.
    ''' </summary>
    Private Function IEngineAPI_YSOverrideExplorerButton(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newToolTipText As String, ByRef Explorer As Outlook.Explorer) As Integer Implements IEngineAPI.YSOverrideExplorerButton
        IEngineAPI_YSOverrideExplorerButton = -1
        On Error GoTo ErrHandler
        Dim theModule As IModuleAPI
        Dim iLine As Integer = 2
        ' Both branches end with an IModuleAPI reference; an object not implementing it raises an
        ' error.
        If TypeName(YSModule) <> "IModuleAPI" Then
            theModule = CType(YSModule, IModuleAPI)
        Else
            theModule = YSModule
        End If

        Dim button As office.CommandBarButton
        Dim UIElement As CUIElement
        button = IEngineAPI_YSFindButtonExplorer(newToolTipText)
        If Not button Is Nothing Then
            WriteToLog("YSOverrideExplorerButton", "Overriding " & newToolTipText & " for " & theModule.RegistryName, "Engine")
            iLine = 4
            ' The "Explorer Button;" prefix is what ExtractTagType reads in ExplorerButtonClick.
            ' It is added only when IsOnButtonList reports the control as not yet listed.
            If Not IsOnButtonList(button, m_listOfExplorerButtons, "") Then
                MapExplorerButton(button)
                button.Tag = "Explorer Button;" & button.Tag
            End If
            iLine = 5
            Dim elementAlreadyListed As Boolean = True
            'the shortcut used to associate the state of the button
            '(checked, enabled, pushed) in the toolbar with the state
            ' of the explorer menu entry for this button is the
            'keyboard associated with the button, but not with the
            'explorer menu itself.  To get the button, you have to
            'match it to the tooltiptext manually (first time only)
            UIElement = FindUIElementExplorer(newToolTipText, buttonId)
            ' A new entry is created only when FindUIElementExplorer finds none for this tooltip
            ' and id. elementAlreadyListed then also keeps an existing entry from being added to
            ' the menu list a second time.
            If UIElement Is Nothing Then
                elementAlreadyListed = False
                UIElement = New CUIElement
                UIElement.YSModuleAPI = theModule
                UIElement.ElementIndex = buttonId
                UIElement.Tooltip = newToolTipText
                ' The control's own tooltip becomes the text that later clicks are prefix-matched
                ' against.
                UIElement.NaturalLanguageTooltip = button.TooltipText
                UIElement.IsOverrideButton = True
                m_listOfExplorerButtons.Add(UIElement)
            End If
            iLine = 6
            Dim popup As office.CommandBarPopup
            popup = FindExplorerMenu(Explorer, "&Actions")
            iLine = 8
            WriteToLog("YSOverrideExplorerMenu", "Looking For Menu: " & newToolTipText, "Engine")
            iLine = 10
            ' Without an "&Actions" popup, only the button is taken over and a log line records
            ' it.
            If popup Is Nothing Then
                WriteToLog("YSOverrideExplorerMenu", "Explorer menu '&Actions' not found", "Engine")
            Else
                Dim iPos As Integer
                Dim iLen As Integer
                Dim bFound As Boolean = False
                Dim item As office.CommandBarButton

                Dim controlId As Integer = 0
                If newToolTipText = "&Reply" Then
                    controlId = 354
                ElseIf newToolTipText = "Reply to A&ll" Then
                    controlId = 355
                ElseIf newToolTipText = "For&ward" Then
                    controlId = 356
                End If
                For iPos = 1 To popup.Controls.Count
                    iLine = 12
                    iLen = Len(newToolTipText)
                    If TypeOf popup.Controls.Item(iPos) Is office.CommandBarButton Then
                        item = popup.Controls.Item(iPos)
                        iLine = 14
                        iLine = 16
                        ' Uses the same Id mapping as YSFindButtonExplorer; other tooltips match
                        ' by prefix.
                        If controlId <> Nothing Then
                            If item.Id = controlId Then
                                bFound = True
                            End If
                        ElseIf Left(item.TooltipText, iLen) = newToolTipText Then
                            bFound = True
                        End If
                        ' Only the first matching item in the popup is used.
                        If bFound Then
                            iLine = 18
                            If Not IsOnMenuList(item, m_listOfExplorerMenus) Then
                                'the menu item was not in the list
                                'update buttons tag now that we know it is explorer menu as opposed to an inspector menu
                                MapExplorerMenu(item)
                                item.Tag = "Explorer Menu;" & item.Tag
                                WriteToLog("YSOverrideExplorerMenu", "Overriding menu " & newToolTipText & " for " & theModule.RegistryName, "Engine")
                            End If
                            ' A newly made element also goes to the menu list, so
                            ' ExplorerMenuClick dispatches the same ElementIndex through
                            ' YSMenuAction.
                            If elementAlreadyListed = False Then
                                iLine = 20
                                WriteToLog("YSOverrideExplorerMenu", "Found Menu: " & item.TooltipText, "Engine")
                                m_listOfExplorerMenus.Add(UIElement)
                            End If
                            item = Nothing
                            Exit For
                        End If
                        item = Nothing
                    End If
                Next
            End If
            popup = Nothing
        End If
        iLine = 14
        ' This is also reached when no button was found, so the caller gets 0 then too.
        IEngineAPI_YSOverrideExplorerButton = 0

        UIElement = Nothing
        button = Nothing
        theModule = Nothing

        Exit Function

ErrHandler:
        Dim sErrString = "Error occurred adding button.  Last line number: " & iLine & "; Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.YSOverrideExplorerButton")
        Return -1
    End Function

    ''' <summary>
    ''' Handles explorer button clicks. Only controls with Parameter "Explorer Button", or
    ''' overridden built-in controls, are dispatched, and repeated clicks are debounced first.
    ''' </summary>
    Private Sub ExplorerButtonClick(Ctrl As office.CommandBarButton, ByRef CancelDefault As Boolean)
        On Error GoTo ErrHandler

        Dim sErrString As String
        WriteToLog("ExplorerButtonClick", "Button clicked: " & Ctrl.TooltipText & " in " & TypeName(Ctrl.Parent.Parent) & " (Built In: " & CStr(Ctrl.BuiltIn) & ")", "Engine")
        Dim tempTagType As String
        Dim isDefaultButtonAction As Boolean = False
        If Ctrl.BuiltIn Then
            tempTagType = ExtractTagType(Ctrl.Tag)
            If tempTagType = "Explorer Button" Then
                isDefaultButtonAction = True
            End If
        End If

        Dim UIElement As CUIElement
        Dim iPos As Integer
        If Ctrl.Parameter = "Explorer Button" Or isDefaultButtonAction Then
            Dim theModule As IModuleAPI
            Dim CancelExecution As Boolean = False
            Dim buttonMatchFound As Boolean
            Dim clickOK As Boolean
            clickOK = False
            ' GetTickCount counts milliseconds. With a last click at 10000 and now 10120, the gap
            ' of 120 is under 250, so the click is ignored. The time is stored at the end of every
            ' call, even for ignored or non-qualifying clicks, so a burst with gaps under 250 ms
            ' keeps being ignored.
            If Math.Abs(GetTickCount() - m_lastClickTime) < 250 Then
                WriteToLog("ExplorerButtonClick", "'" & Ctrl.TooltipText & "' click sent again, ignoring", "Engine")
            Else
                clickOK = True
            End If
            If clickOK Then
                WriteToLog("ExplorerButtonClick", "'" & Ctrl.TooltipText & "' clicked", "Engine")
                ' The add-in's own button opens the main dialog instead of dispatching.
                If Ctrl.TooltipText = "Elneto Software Add-Ins" Then
                    ShowPerformDialog()
                Else
                    For iPos = 0 To m_listOfExplorerButtons.Count - 1
                        UIElement = m_listOfExplorerButtons.Item(iPos)
                        buttonMatchFound = False
                        If UIElement.NaturalLanguageTooltip = Left(Ctrl.TooltipText, Len(UIElement.NaturalLanguageTooltip)) Then
                            buttonMatchFound = True
                        End If
                        If buttonMatchFound Then
                            theModule = UIElement.YSModuleAPI
                            WriteToLog("ExplorerButtonClick", "Sending click to '" & theModule.RegistryName & "'", "Engine")
                            ' The cancel flag works as in ExplorerMenuClick: it is not reset
                            ' between entries, and a True value is copied to CancelDefault.
                            theModule.YSButtonAction(UIElement.ElementIndex, CancelExecution)
                            If CancelExecution Then
                                CancelDefault = CancelExecution
                            End If
                            theModule = Nothing
                        End If
                        UIElement = Nothing
                    Next iPos
                End If
            End If
        End If
        m_lastClickTime = GetTickCount()
        Exit Sub
ErrHandler:
        sErrString = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrString, vbOKOnly, "ElnetoSoftware.ExplorerButtonClick")
        ' The time is stored after an error too, so the next click is measured from this one.
        m_lastClickTime = GetTickCount()
    End Sub

    ''' <summary>
    ''' Shows the main window, creating it on first use or when it has been disposed, and returns 0.
    ''' The first creation enables auto-update, while a re-creation disables it and does not show it
    ''' through the first branch.
    ''' </summary>
    Private Function ShowPerformDialog(Optional ByVal moduleName As String = "") As Integer
        If m_frmMainWindow Is Nothing Then
            'create main window dialog
            m_frmMainWindow = New frmMainWindow2
            If m_frmMainWindow.IsDisposed Then
                m_frmMainWindow = Nothing
                m_frmMainWindow = New frmMainWindow2
            End If
            m_frmMainWindow.Engine = Me
            m_frmMainWindow.OutlookApplication = m_olApp
            m_frmMainWindow.SetAllModules(m_listOfAllModules)
            m_frmMainWindow.SetInitialModule = moduleName
            m_frmMainWindow.SetRegistrationEnabled = False
            m_frmMainWindow.SetAutoUpdateEnabled = True
            m_frmMainWindow.Show()
            Dim savedTutisHwnd As String
            ' GetSetting reads the per-user VB settings area with "0" as the default. After the
            ' security check the value becomes "1", so the check runs once for that setting, not
            ' once per session.
            savedTutisHwnd = GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "TutisHwnd", "0")
            If CInt(savedTutisHwnd) = 0 Then
                If m_tutis Is Nothing Then
                    m_tutis = New CTutis
                    m_tutis.Engine = Me
                End If
                ' DoEvents handles pending window messages, letting the window just shown paint
                ' before the check runs.
                System.Windows.Forms.Application.DoEvents()
                m_tutis.InternalCheckForSecurity()
                SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "TutisHwnd", "1")
            End If
        Else
            'just show
            If m_frmMainWindow.IsDisposed Then
                'apparently on some occassions the MainWindow got disposed of accidentally
                'so let us re-create it
                m_frmMainWindow = Nothing
                m_frmMainWindow = New frmMainWindow2
                m_frmMainWindow.Engine = Me
                m_frmMainWindow.OutlookApplication = m_olApp
                m_frmMainWindow.SetAllModules(m_listOfAllModules)
                m_frmMainWindow.SetInitialModule = moduleName
                m_frmMainWindow.SetRegistrationEnabled = False
                m_frmMainWindow.SetAutoUpdateEnabled = False
            End If
            ' A hidden window is shown; a visible one is brought to the front and activated.
            If m_frmMainWindow.Visible = False Then
                m_frmMainWindow.Show()
            Else
                m_frmMainWindow.TopLevel = True
                m_frmMainWindow.Refresh()
                m_frmMainWindow.Activate()
            End If
        End If
        ' The flag is set on every path, whether the window was created, re-created or only shown.
        m_mainWindowAvailable = True
        ShowPerformDialog = 0
    End Function

    ''' <summary>
    ''' Passes moduleName through; it becomes SetInitialModule only when the window is created or
    ''' re-created.
    ''' </summary>
    Private Function IEngineAPI_YSShowPerformDialog(ByRef moduleName As String) As Integer Implements IEngineAPI.YSShowPerformDialog
        Return ShowPerformDialog(moduleName)
    End Function


#End Region
#End Region

#Region "Private methods"
    ''' <summary>
    ''' The inspector events only write log lines.
    ''' </summary>
    Private Sub InspectorActivate(ByVal olInsp As Outlook.Inspector)
        WriteToLog("EventInspectorActive", "Inspector with caption '" & olInsp.Caption & "' activated", "Engine")
    End Sub

    Private Sub InspectorClose(ByVal olInsp As Outlook.Inspector)
        WriteToLog("EventInspectorActive", "Inspector with caption '" & olInsp.Caption & "' Close", "Engine")
    End Sub
#End Region

End Class
