' Removes the add-in's own buttons and menu items from Outlook inspector windows, and routes
' clicks on those controls to the module objects that registered them. Controls count as the
' add-in's own when the id extracted from their Tag starts with "SS:", and each one found is
' passed to UnmapInspectorButton. Clicks are matched against the shared lists
' m_listOfInspectorButtons and m_listOfInspectorMenus by tooltip prefix, and the matching
' element's module receives the click. RemoveMenuInspector prunes m_listOfInspectorMenus, clears
' the matching controls from every open inspector and sets registry flags under
' "ElnetoSoftwareWord".
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports ElnetoEngineInterface
Imports ElnetoInterfaceEngine
Imports ElnetoRegistration
Imports ElnetoShared
Imports ElnetoTimers
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Partial Public Class Connect

#Region "Private Synch Calls"

    ''' <summary>
    ''' Unmaps the add-in's buttons on the inspector's built-in "Standard" toolbar and returns True
    ''' once the scan completes. It does not delete the controls; it only hands their tags to
    ''' UnmapInspectorButton. If the toolbar is missing it still returns True, because the lookup
    ''' failure is swallowed.
    ''' </summary>
    Private Function RemoveButtonsFromStandard(ByVal olInspector As Outlook.Inspector) As Boolean
        Dim lLine As Integer = 2
        RemoveButtonsFromStandard = False
        Const MODULE_ID_STRING As String = "SS:"

        WriteToLog("RemoveButtonsFromStandard", "Removing buttons from Standard", "Engine")

        ' The toolbar lookup may raise when "Standard" is absent. The error is ignored and
        ' cleared, leaving barCommand as Nothing so the If below skips the scan.
        On Error Resume Next

        Dim barCommand As CommandBar
        Dim barControls As Object
        Dim barCommandButton As CommandBarButton
        Dim indx As Integer
        Dim tempTagString As String

        barCommand = olInspector.CommandBars("Standard")
        Err.Clear()

        WriteToLog("RemoveButtonsFromStandard", "Standard toolbar type: '" & CYSUtil.OutlookTypeName(barCommand) & "'", "Engine")

        ' Only after the tolerant lookup do errors jump to the handler, so failures inside the
        ' scan are reported instead of silently skipped.
        On Error GoTo standardToolbar_Error

        If Not barCommand Is Nothing Then
            lLine = 4
            barControls = barCommand.Controls
            If barControls Is Nothing Then
                WriteToLog("RemoveButtonsFromStandard", "Warning: Could not obtain any toolbar controls", "Engine")
            Else
                WriteToLog("RemoveButtonsFromStandard", "Standard toolbar count: " & barControls.count, "Engine")

                ' Walks the controls from the last index down to 1; COM command bar collections
                ' are 1-based.
                For indx = barControls.count To 1 Step -1
                    lLine = 6
                    ' Popups and other control kinds are skipped, so only CommandBarButton items
                    ' are checked for the module id.
                    If TypeOf barControls.Item(indx) Is CommandBarButton Then
                        barCommandButton = barControls.Item(indx)
                        If Not barCommandButton Is Nothing Then
                            lLine = 8

                            Dim tempModuleIdString As String

                            tempTagString = barCommandButton.Tag
                            tempModuleIdString = ExtractTagId(tempTagString)

                            ' Only the first three characters of the extracted id are compared, so
                            ' an id beginning "SS:" qualifies whatever follows, while any other
                            ' prefix leaves the button alone.
                            If Left(tempModuleIdString, 3) = MODULE_ID_STRING Then

                                Dim strButtonTag As String
                                Dim strToolTip As String

                                lLine = 10

                                strButtonTag = barCommandButton.Tag
                                strToolTip = barCommandButton.TooltipText

                                lLine = 12
                                UnmapInspectorButton(strButtonTag)

                                WriteToLog("RemoveButtonsFromStandard", "Unmapping button " & strButtonTag & " (" & strToolTip & ")", "Engine")
                            End If
                            barCommandButton = Nothing
                        End If
                    End If
                Next indx
                barControls = Nothing
            End If
        End If
        barCommand = Nothing

        ' True is reached only when no error interrupts the scan; the handler path leaves the
        ' initial False.
        RemoveButtonsFromStandard = True
        Exit Function

' Shows the failure with the last progress marker and returns False; the error is not rethrown.
standardToolbar_Error:
        Dim MsgText As String
        MsgText = "Error occurred at line " & CStr(lLine) & ".  Reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(MsgText, MsgBoxResult.Ok, "ElnetoSoftware.RemoveButtonsFromStandard")

    End Function

    ''' <summary>
    ''' Same unmapping scan as for the Standard toolbar, but on the add-in's own inspector toolbar
    ''' located by FindInspectorToolbar. Afterwards it stores that toolbar's visibility. Unlike the
    ''' Standard variant, an error while locating the toolbar goes straight to the handler.
    ''' </summary>
    Private Function RemoveButtonsFromCustom(ByVal olInspector As Outlook.Inspector) As Boolean
        On Error GoTo customToolbar_Error
        Dim lLine As Integer = 2
        RemoveButtonsFromCustom = False

        WriteToLog("RemoveButtonsFromCustom", "Removing buttons from Elneto Software", "Engine")

        Const MODULE_ID_STRING As String = "SS:"

        Dim barCommand As CommandBar
        Dim barControls As Object
        Dim barCommandButton As CommandBarButton
        Dim indx As Integer

        Dim tempTagString As String

        ' Nothing here skips both the scan and the visibility save, yet the function still returns
        ' True.
        barCommand = FindInspectorToolbar(olInspector)
        If Not barCommand Is Nothing Then
            lLine = 4
            barControls = barCommand.Controls
            If barControls Is Nothing Then
                WriteToLog("RemoveButtonsFromCustom", "Warning: Could not obtain any toolbar controls", "Engine")
            Else
                WriteToLog("RemoveButtonsFromCustom", "Custom toolbar count: " & barControls.count, "Engine")

                For indx = barControls.count To 1 Step -1
                    lLine = 6
                    If TypeOf barControls.Item(indx) Is CommandBarButton Then
                        barCommandButton = barControls.Item(indx)

                        If Not barCommandButton Is Nothing Then
                            lLine = 8

                            Dim tempModuleIdString As String

                            tempTagString = barCommandButton.Tag
                            tempModuleIdString = ExtractTagId(tempTagString)

                            If Left(tempModuleIdString, 3) = MODULE_ID_STRING Then

                                Dim strButtonTag As String
                                Dim strToolTip As String

                                lLine = 10

                                strButtonTag = barCommandButton.Tag
                                strToolTip = barCommandButton.TooltipText

                                lLine = 12
                                UnmapInspectorButton(strButtonTag)

                                WriteToLog("CloseInspector", "Unmapping button " & strButtonTag & " (" & strToolTip & ")", "Engine")

                            End If
                            barCommandButton = Nothing
                        End If
                    End If
                Next indx
                barControls = Nothing
            End If
        End If

        ' Persists Visible as "True" or "False" under the application title, section
        ' "ElnetoSoftware", key "InspectorToolbarVisible". This happens only when the toolbar
        ' exists.
        If Not barCommand Is Nothing Then
            VB.Interaction.SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "InspectorToolbarVisible", CStr(barCommand.Visible))
        End If
        barCommand = Nothing

        RemoveButtonsFromCustom = True
        Exit Function

customToolbar_Error:
        Dim MsgText As String
        MsgText = "Error occurred at line " & CStr(lLine) & ".  Reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(MsgText, MsgBoxResult.Ok, "ElnetoSoftware.RemoveButtonsFromCustom")

    End Function

    Private Function RemoveMenuFromStandard() As Boolean
        RemoveMenuFromStandard = False
        'All of the YS menu items have been moved to the custom toolbar.
        'We may need to remove YS menu items from custom toolbars at a later date,
        ' but this isn't possible now because the command bar names vary by language.
        'Therefore there is no advantage to performing the additional searches that
        ' would otherwise be required.
    End Function

    ''' <summary>
    ''' Unmaps the add-in's items in the inspector menu popup returned by FindInspectorMenu. It uses
    ''' the same "SS:" prefix test as the toolbar scans and returns True unless an error reaches the
    ''' handler.
    ''' </summary>
    Private Function RemoveMenuFromCustom(ByVal olInspector As Outlook.Inspector) As Boolean
        On Error GoTo customMenu_Error
        Dim lLine As Integer = 2
        RemoveMenuFromCustom = False
        Const MODULE_ID_STRING As String = "SS:"

        Dim barPopup As CommandBarPopup
        Dim barControls As Object
        Dim barCommandButton As CommandBarButton
        Dim indx As Integer

        Dim tempTagString As String

        barPopup = FindInspectorMenu(olInspector)
        If Not barPopup Is Nothing Then
            lLine = 4
            barControls = barPopup.Controls
            If barControls Is Nothing Then
                WriteToLog("RemoveMenuFromCustom", "Warning: Could not obtain any menu controls", "Engine")
            Else
                WriteToLog("RemoveMenuFromCustom", "Custom menu count: " & barControls.count, "Engine")
                ' The marker stays at 6 for the whole loop, since it is set before the For rather
                ' than inside it as in the toolbar scans.
                lLine = 6
                For indx = barControls.count To 1 Step -1
                    If TypeOf barControls.Item(indx) Is CommandBarButton Then
                        barCommandButton = barControls.Item(indx)

                        If Not barCommandButton Is Nothing Then
                            lLine = 8

                            Dim tempModuleIdString As String

                            tempTagString = barCommandButton.Tag
                            tempModuleIdString = ExtractTagId(tempTagString)

                            If Left(tempModuleIdString, 3) = MODULE_ID_STRING Then
                                Dim strButtonTag As String
                                Dim strToolTip As String

                                lLine = 10

                                strButtonTag = barCommandButton.Tag()
                                strToolTip = barCommandButton.TooltipText

                                lLine = 12
                                UnmapInspectorButton(strButtonTag)

                                WriteToLog("RemoveMenuFromCustom", "Unmapping menu " & strButtonTag & " (" & strToolTip & ")", "Engine")

                            End If

                        End If
                        barCommandButton = Nothing

                    End If

                Next indx
                barControls = Nothing
            End If
        End If
        barPopup = Nothing

        RemoveMenuFromCustom = True
        Exit Function

customMenu_Error:
        Dim MsgText As String
        MsgText = "Error occurred at line " & CStr(lLine) & ".  Reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(MsgText, MsgBoxResult.Ok, "ElnetoSoftware.RemoveMenuFromCustom")

    End Function

    ''' <summary>
    ''' Click handler for inspector toolbar buttons. It first confirms the control belongs to the
    ''' add-in, then dispatches the click to every registered button element whose tooltip prefixes
    ''' the control's tooltip.
    ''' </summary>
    Private Sub InspectorButtonClick(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        On Error GoTo InspectorButtonClick_Error

        WriteToLog("InspectorButtonClick", "'" & Ctrl.TooltipText & "' clicked..." &
                   "in " & VB.TypeName(Ctrl.Parent.Parent) & " (Built In: " & Ctrl.BuiltIn & ")", "Engine")

        Dim YSControl As CUIElement
        Dim indx As Integer
        Dim ourButtonClicked As Boolean = False
        ' For built-in controls the Parameter check alone is not relied on; a Tag whose type part
        ' reads "Inspector Button" also marks the click as the add-in's.
        If Ctrl.BuiltIn Then
            Dim strTag As String
            strTag = Ctrl.Tag
            If ExtractTagType(strTag) = "Inspector Button" Then
                ourButtonClicked = True
            End If
        End If

        ' Clicks on any other control return immediately, leaving CancelDefault untouched so the
        ' default action proceeds.
        If Not (Ctrl.Parameter = "Inspector Button" Or ourButtonClicked) Then Exit Sub

        Dim YSModule As IModuleAPI
        Dim moduleHandledClick As Boolean
        moduleHandledClick = False

        WriteToLog("InspectorButtonClick", "'" & Ctrl.TooltipText & "' clicked", "Engine")

        ' The umbrella button opens the perform dialog with an empty argument and is not forwarded
        ' to any module.
        If Ctrl.TooltipText = "Elneto Software Add-Ins" Then
            ShowPerformDialog("")
            Exit Sub
        End If

        For indx = 0 To m_listOfInspectorButtons.Count - 1
            YSControl = m_listOfInspectorButtons.Item(indx)

            Dim correctButton As Boolean
            correctButton = False
            ' Prefix match: an element tooltip "Send" matches a clicked tooltip "Send Later",
            ' because Left takes the first 4 characters. An empty element tooltip matches every
            ' click.
            If YSControl.NaturalLanguageTooltip = VB.Left(Ctrl.TooltipText, VB.Len(YSControl.NaturalLanguageTooltip)) Then correctButton = True

            If correctButton Then
                YSModule = YSControl.YSModuleAPI

                WriteToLog("InspectorButtonClick", "Sending click to '" & YSModule.RegistryName & "'", "Engine")
                ' The loop does not stop at the first match, so several elements sharing a prefix
                ' each receive the click with their own ElementIndex.
                YSModule.YSButtonAction(YSControl.ElementIndex, moduleHandledClick)
                ' CancelDefault is only ever raised, never lowered. Once any module reports
                ' handling the click, the built-in action stays cancelled, even if a later module
                ' does not report handling it.
                If moduleHandledClick Then CancelDefault = True
                YSModule = Nothing
            End If
            YSControl = Nothing
        Next indx

        Exit Sub

InspectorButtonClick_Error:
        ' Any error during dispatch ends the handler with a message box, so elements after the
        ' failing one get no click.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.InspectorButtonClick")

    End Sub

#End Region

#Region "Interface ElnetoInterfaceEngine.IEngineAPI        (API for Modules)"

#Disable Warning BC42417

    Private Function ElnetoInterfaceEngine_IEngineAPI_YSAddMenuInspector(ByRef YSModule As Object, ByRef menuId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef menuName As String, ByRef inspector As Outlook.Inspector, Optional ByRef shortcutText As String = "", Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer Implements IEngineAPI.YSAddMenuInspector

        On Error GoTo inspectoraddmenu_error
        Dim menuCtl As CommandBarButton = Nothing
        Dim lLine As Integer
        Exit Function

inspectoraddmenu_error:
        WriteToLog("ElnetoSoftware.YSAddMenuInspector", "Error occurred adding menu item.  Last line number: " & CStr(lLine) & "; Reason: " & Err.Description, "Engine")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Module-facing entry point. It casts the caller to IModuleAPI to obtain its registry name; a
    ''' caller that is not IModuleAPI raises a cast error, which lands in the handler.
    ''' </summary>
    Private Function ElnetoInterfaceEngine_IEngineAPI_YSRemoveMenuInspector(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer Implements IEngineAPI.YSRemoveMenuInspector
        On Error GoTo removeMenuInspector_error
        ElnetoInterfaceEngine_IEngineAPI_YSRemoveMenuInspector = RemoveMenuInspector(CType(YSModule, IModuleAPI).RegistryName, withToolTipText)
        Exit Function

removeMenuInspector_error:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.YSRemoveMenuInspector")
    End Function

#Enable Warning BC42417

    ''' <summary>
    ''' Drops inspector menu entries registered by the named module, either all of them or only the
    ''' one with withToolTipText, and clears their controls from every open inspector. It returns 0
    ''' whether or not an error occurs, so failures show only through the message box.
    ''' </summary>
    Private Function RemoveMenuInspector(ByVal theModuleName As String, Optional ByVal withToolTipText As String = "") As Integer
        On Error GoTo removeMenu_error

        Dim indx As Integer
        Dim elem As CUIElement

        Dim wordModuleIndex As Integer
        If withToolTipText <> "" Then
            'The idx returned at this point is the same as the worddoc module
            'So once index is found, appropriate customizations to be done
            wordModuleIndex = GetWordModuleIndex(withToolTipText, True, False)
        Else
            ' Without a tooltip the module name itself is the lookup key, with a different third
            ' flag than the tooltip lookup above.
            wordModuleIndex = GetWordModuleIndex(theModuleName, True, True)
        End If

        ' A nonzero index records three settings: the menu at that index as not visible, and
        ' requests for an inspector clean-up and a Word UI refresh. A zero index writes nothing.
        If wordModuleIndex <> 0 Then
            VB.Interaction.SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftwareWord", "Inspector MenuVisible" & CStr(wordModuleIndex), CStr(False))
            VB.Interaction.SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftwareWord", "CleanInspectorWanted", CStr(True))
            VB.Interaction.SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftwareWord", "WordUIRefreshWanted", CStr(True))
        End If

        ' Iterates backwards because RemoveAt shifts later entries down. Going from the end keeps
        ' every index not yet visited pointing at an unchecked entry.
        For indx = m_listOfInspectorMenus.Count - 1 To 0 Step -1
            elem = m_listOfInspectorMenus.Item(indx)
            If elem.YSModuleAPI.RegistryName = theModuleName AndAlso (withToolTipText = "" OrElse elem.Tooltip = withToolTipText) Then
                ' With a tooltip, only the entry with that tooltip is removed and the loop ends.
                ' Without one, every entry of the module is removed and each tooltip's menu is
                ' cleared from all open inspectors.
                If withToolTipText <> "" Then
                    RemoveCommandBarMenuInspectors(withToolTipText)
                    m_listOfInspectorMenus.RemoveAt(indx)
                    elem = Nothing
                    Exit For
                Else
                    RemoveCommandBarMenuInspectors(elem.Tooltip)
                End If

                m_listOfInspectorMenus.RemoveAt(indx)
            End If

            elem = Nothing
        Next indx

        'Word UI is not maintained when an inspector is reopened, so we need to mark for later cleanup
        'This is done above

        'Excel is more polite --- if you close and reopen the window --- your customizations are still visible
        'Powerpoint will maintain UI as well, no problems there

        'Outlook too --- UI is fine across close and reopen...So there is no need to mark Title

        RemoveMenuInspector = 0
        Exit Function

removeMenu_error:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.RemoveMenuInspector")

    End Function

    ''' <summary>
    ''' Applies RemoveCommandBarMenuInspector to each open Outlook inspector, using the 1-based
    ''' Inspectors collection, and returns 0.
    ''' </summary>
    Private Function RemoveCommandBarMenuInspectors(ByVal withToolTipText As String) As Integer
        On Error GoTo removeInspectorMenus_error

        Dim indx As Integer
        Dim count As Integer
        Dim insp As Outlook.Inspector

        Dim inspectors As Outlook.Inspectors
        inspectors = m_olApp.Inspectors

        ' The count is taken once before the loop.
        count = inspectors.Count
        For indx = 1 To count
            insp = inspectors.Item(indx)
            If Not insp Is Nothing Then
                RemoveCommandBarMenuInspector(insp, withToolTipText)
            End If
            insp = Nothing
        Next indx
        inspectors = Nothing
        RemoveCommandBarMenuInspectors = 0
        Exit Function

removeInspectorMenus_error:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.RemoveCommandBarMenuInspectors")
    End Function

    ''' <summary>
    ''' Removes the menu items whose tooltip equals withToolTipText exactly from one inspector's
    ''' add-in menu popup. Unlike the click handlers, it does not use prefix matching.
    ''' </summary>
    Private Function RemoveCommandBarMenuInspector(ByVal insp As Outlook.Inspector, ByVal withToolTipText As String) As Integer
        On Error GoTo removeInspectorMenu_error

        Dim barPopup As CommandBarPopup
        Dim indx As Integer

        Dim isMyWantedItem As Boolean
        isMyWantedItem = True
        Dim myItem As Object
        myItem = insp.CurrentItem
        ' Inspectors showing a NoteItem are left untouched and the function returns its default 0.
        If CYSUtil.OutlookTypeName(myItem) = "NoteItem" Then
            isMyWantedItem = False
        End If
        ' The current item is released before the early exit, so the NoteItem path does not keep
        ' it referenced.
        CYSUtil.YSUtil_DestroyComObject(myItem)
        If Not isMyWantedItem Then Exit Function

        barPopup = FindInspectorMenu(insp)
        If barPopup Is Nothing Then Exit Function

        ' Runs from the end because Delete removes the control and shifts higher indices down.
        For indx = barPopup.Controls.Count To 1 Step -1
            If barPopup.Controls(indx).TooltipText = withToolTipText Then
                UnmapInspectorMenu(barPopup.Controls(indx).Tag)
                ' Matching built-in controls are unmapped but never deleted; only custom controls
                ' are physically removed.
                If Not barPopup.Controls(indx).BuiltIn Then barPopup.Controls(indx).Delete()
            End If
        Next indx

        barPopup = Nothing
        RemoveCommandBarMenuInspector = 0
        Exit Function

removeInspectorMenu_error:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.RemoveCommandBarMenuInspector")
    End Function

    ''' <summary>
    ''' Menu counterpart of InspectorButtonClick. It uses the Tag type or Parameter "Inspector Menu"
    ''' and dispatches through m_listOfInspectorMenus with YSMenuAction. The log reads the type four
    ''' parents up from the control.
    ''' </summary>
    Private Sub InspectorMenuClick(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        On Error GoTo InspectorMenuClick_Error
        WriteToLog("InspectorMenuClick", "Menu clicked: " & Ctrl.TooltipText & " in " & VB.TypeName(Ctrl.Parent.Parent.Parent.Parent) & " (Built In: " & Ctrl.BuiltIn & ")", "Engine")
        Dim YSControl As CUIElement
        Dim indx As Integer
        Dim ourButtonClicked As Boolean = False
        ' As with buttons, a built-in control qualifies when its Tag type is "Inspector Menu",
        ' even if its Parameter differs.
        If Ctrl.BuiltIn Then
            Dim strTag As String
            strTag = Ctrl.Tag
            If ExtractTagType(strTag) = "Inspector Menu" Then
                ourButtonClicked = True
            End If
        End If

        If Not (Ctrl.Parameter = "Inspector Menu" Or ourButtonClicked) Then Exit Sub

        Dim YSModule As IModuleAPI
        Dim moduleHandledClick As Boolean
        moduleHandledClick = False

        WriteToLog("InspectorMenuClick", "'" & Ctrl.TooltipText & "' clicked from " & Ctrl.Parent.Name, "Engine")

        If Ctrl.TooltipText = "Elneto Software Add-Ins" Then
            ShowPerformDialog("")
            Exit Sub
        End If

        For indx = 0 To m_listOfInspectorMenus.Count - 1
            YSControl = m_listOfInspectorMenus.Item(indx)
            ' Same prefix rule as for buttons: an element tooltip "Print" matches a clicked "Print
            ' Preview", and each matching element is invoked.
            If YSControl.NaturalLanguageTooltip = VB.Left(Ctrl.TooltipText, VB.Len(YSControl.NaturalLanguageTooltip)) Then

                YSModule = YSControl.YSModuleAPI

                WriteToLog("InspectorMenuClick", "Sending menu click to " & YSModule.RegistryName, "Engine")
                YSModule.YSMenuAction(YSControl.ElementIndex, moduleHandledClick)
                ' Assigning only when True keeps an earlier module's cancellation from being reset
                ' by a later non-handling module.
                If moduleHandledClick Then CancelDefault = moduleHandledClick
                YSModule = Nothing
            End If
            YSControl = Nothing

        Next indx

        Exit Sub

InspectorMenuClick_Error:
        ' The error ends the dispatch loop; elements not yet reached receive no click.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, Nothing, "ElnetoSoftware.InspectorMenuClick")
    End Sub

#End Region

End Class
