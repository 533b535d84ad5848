' Manages toolbar buttons and menu items that an Outlook add-in places in Explorer and Inspector
' windows, and decides when an update check is due. Module-level lists of UI elements are the
' shared state. Finder functions search these lists by tooltip. The position functions walk the
' live command bar controls and use the lists to slot a new module's button in order of registry
' name. The cleaning routines delete inspector toolbar or menu controls that no list entry claims.
' Toolbars and menus are found again on every call, by name or by a fixed control Id, and settings
' persist through GetSetting/SaveSetting under the app title.
Option Explicit On

Imports C1.Win.C1Command
Imports C1.Win.C1Input

Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports System.Collections.Generic
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports BeldeVo.Global_Renamed
Imports ElnetoInterfaceEngine

''' <summary>
''' The UI element lists must be assigned before any finder, counter or cleaner runs, because those
''' routines index them directly. Most routines report a missing list through their error handlers,
''' but CountOurExplorerButtons has no handler and throws.
''' </summary>
Friend Module Supplement
    ''' <summary>
    ''' Set from outside this module. PasteButtonFace reads it to choose the clipboard path for
    ''' button images.
    ''' </summary>
    Public m_isBeingDebugged As Boolean
    ''' <summary>
    ''' Set by IdentifyOutlookVersion when the major version is 16 or higher.
    ''' </summary>
    Public m_usingOutlook2016 As Boolean
    ''' <summary>
    ''' Set by IdentifyOutlookVersion only when the major version is exactly 15.
    ''' </summary>
    Public m_usingOutlook2013 As Boolean
    ''' <summary>
    ''' The ANSI variant of the Win32 call: it writes a module's path into a caller-supplied string
    ''' buffer of nSize characters and returns the number of characters written.
    ''' </summary>
    Private Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" ( _
        ByVal hModule As Integer, ByVal lpFileName As String, _
        ByVal nSize As Integer) As Integer
    Public Const m_menuName = "&Elneto Software"
    ''' <summary>
    ''' FindExplorerToolbar and FindInspectorToolbar match a command bar's Name against this exact
    ''' text.
    ''' </summary>
    Public Const m_toolbarName = "Elneto Software"
    Public Const m_explorerMenubarParentName = "&Tools"
    ''' <summary>
    ''' FindInspectorMenu always searches with this caption. FindExplorerMenu maps it to a fixed
    ''' popup Id instead of comparing captions.
    ''' </summary>
    Public Const m_menubarParentName = "&Actions"
    Public Const m_wordMenubarParentName = "&Tools"
    ''' <summary>
    ''' CleanInspectorToolbar deletes every remaining control on the inspector toolbar when this is
    ''' zero.
    ''' </summary>
    Public m_buttonsAddedToInspector As Integer
    Public m_menusAddedToInspector As Integer
    ''' <summary>
    ''' Holds CUIElement entries, as the finders cast them. Lookups take the first entry whose
    ''' tooltip matches, so order decides between duplicates.
    ''' </summary>
    Public m_listOfExplorerButtons As Collection(Of Object)
    Public m_listOfExplorerMenus As Collection(Of Object)
    Public m_listOfInspectorButtons As Collection(Of Object)
    Public m_listOfInspectorMenus As Collection(Of Object)
    Private m_langStrings As Collection(Of Object)
    Public m_tutis As CTutis

    ''' <summary>
    ''' Inserts before the first record whose FriendlyName sorts after the new one, so a record
    ''' whose name equals an existing one goes after it. With [Alpha, Delta], inserting Charlie
    ''' stops at index 1 and gives [Alpha, Charlie, Delta]. An empty list, or a name sorting last,
    ''' falls through to Add.
    ''' </summary>
    Public Sub AddToListInSortedOrder(theList As Collection(Of Object), moduleRecord As CModuleRecord)
        Dim listedRecord As CModuleRecord
        Dim idx As Integer
        Dim inserted As Boolean

        inserted = False
        For idx = 0 To theList.Count - 1
 
            listedRecord = theList.Item(idx)
            ' The strict less-than is what places equal names after the existing ones.
            If moduleRecord.ModuleInstance.FriendlyName < listedRecord.ModuleInstance.FriendlyName Then
                theList.Insert(idx, moduleRecord)
                listedRecord = Nothing
                inserted = True
                Exit For
            End If

            listedRecord = Nothing
        Next

        ' Reached when no listed name sorts after the new one, including when the list is empty.
        If Not inserted Then
            theList.Add(moduleRecord)
        End If

    End Sub

    ''' <summary>
    ''' The result is True on the run that finds "Never" stored and on a run once the interval has
    ''' passed. The very first run stores "Never" and returns False, so it never triggers a check.
    ''' Any error shows a message box and returns whatever was set by then.
    ''' </summary>
    Public Function AutoUpdateCheckWanted() As Boolean
        Dim lastCheck As String
        Dim daysBetweenChecks As Integer
        On Error GoTo Error_h

        AutoUpdateCheckWanted = False
        '
        '   Get date of last check for updates
        '
        lastCheck = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", "FirstTimeRun")
        ' The stored value is logged before it is interpreted, so the log shows the sentinel or
        ' date that drove the decision.
        WriteToLog("CheckForAutoUpdates", "Last update check: " & lastCheck, "Engine")
        ' "FirstTimeRun" is only the default that GetSetting returns when the key is absent, so
        ' this branch fires once per install.
        If lastCheck = "FirstTimeRun" Then
            SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", "Never")
            Return False
        ElseIf lastCheck = "Never" Then
            ' Today is stored and used as the last check, so the interval test below counts
            ' forward from today.
            SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", CStr(Date.Today))
            lastCheck = CStr(Date.Today)
            ' The result is set before the interval test. For any positive interval, today plus
            ' the interval is in the future, so the early exit below returns True.
            AutoUpdateCheckWanted = True
        End If

        '
        '   Get days between checks; check if it's time for automatic update check.
        '
        '   '90' is an arbitary default chosen to avoid immediate automatic updates.
        '
        daysBetweenChecks = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "UpdateFrequencyInDays", CStr(m_updateFrequencyInDays))

        ' Example: last check 30 days ago and an interval of 90 gives a date 60 days ahead, so the
        ' function exits with its current value. A stored date that cannot be parsed raises an
        ' error here instead.
        If DateAdd("d", daysBetweenChecks, lastCheck) > Date.Today Then
            '
            '   Auto update is still in the future; we're done
            '
            Exit Function
        End If

        ' Renewing the stamp restarts the interval from today, and the check is due now.
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", CStr(Date.Today))
        AutoUpdateCheckWanted = True

        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.AutoUpdateCheckWanted")
        Exit Function
    End Function

    ''' <summary>
    ''' The only input that affects behaviour is showProgress, which picks between the two m_tutis
    ''' calls. m_tutis must already be assigned; there is no error handler, so a missing instance
    ''' throws to the caller.
    ''' </summary>
    Public Sub CheckForUpdates(theEngine As IEngineAPI, listOfAllModules As Collection(Of Object), Optional showProgress As Boolean = False)
        If showProgress Then
            m_tutis.CheckForUpdatesShowProgress()
        Else
            m_tutis.CheckForUpdates()
        End If

    End Sub

    ''' <summary>
    ''' Linear search of m_listOfExplorerButtons for the first element whose Tooltip equals
    ''' withToolTip. A withButtonId of 0 accepts any ElementIndex; otherwise both must match.
    ''' Returns Nothing when nothing matches or on error, after showing a message box.
    ''' </summary>
    Public Function FindUIElementExplorer(ByRef withToolTip As String, Optional ByRef withButtonId As Integer = 0) As CUIElement
        On Error GoTo Error_h

        Dim idx As Integer
        Dim temp As CUIElement

        FindUIElementExplorer = Nothing
        For idx = 0 To m_listOfExplorerButtons.Count - 1
            temp = m_listOfExplorerButtons.Item(idx)
            If temp.Tooltip = withToolTip Then
                If withButtonId = 0 Then
                    FindUIElementExplorer = temp
                    temp = Nothing
                    Exit Function
                ElseIf temp.ElementIndex = withButtonId Then
                    FindUIElementExplorer = temp
                    temp = Nothing
                    Exit Function
                End If
            End If
            temp = Nothing
        Next
        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.FindUIElementExplorer")
        Exit Function
    End Function

    ''' <summary>
    ''' Scans the explorer's command bars, which are 1-based, for the first one whose Name equals
    ''' m_toolbarName. Errors are logged and cleared rather than shown, and the result is Nothing.
    ''' </summary>
    Public Function FindExplorerToolbar(ByRef olExplorer As Explorer) As CommandBar
        On Error GoTo FinalError_h

        Dim idx As Integer
        Dim temp As CommandBar

        FindExplorerToolbar = Nothing
        For idx = 1 To olExplorer.CommandBars.Count
            temp = olExplorer.CommandBars.Item(idx)
            If Not temp Is Nothing Then
                If temp.Name = m_toolbarName Then
                    FindExplorerToolbar = temp
                    Exit For
                End If
            End If
            temp = Nothing
        Next idx
        temp = Nothing

        Exit Function

FinalError_h:
        WriteToLog("ElnetoSoftware.FindExplorerToolbar", "Error occurred (hi priority).  Reason: " & Err.Description)
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Override buttons are excluded, so the count covers only the add-in's own buttons. Each list
    ''' entry must be a CUIElement, or the cast throws.
    ''' </summary>
    Public Function CountOurExplorerButtons() As Integer
        Dim idx As Integer
        Dim theCount As Integer

        theCount = 0
        For idx = 0 To m_listOfExplorerButtons.Count - 1
            If Not (CType(m_listOfExplorerButtons(idx), CUIElement).IsOverrideButton) Then
                theCount = theCount + 1
            End If
        Next idx

        CountOurExplorerButtons = theCount
    End Function

    ''' <summary>
    ''' Returns the 1-based toolbar index of the first of our buttons whose RegistryName sorts after
    ''' theModuleName. It returns 0 when the module is "ElnetoSoftware", is already present or
    ''' sorts last, when the toolbar is missing, or on error. With controls [marker, A, C] and
    ''' theModuleName B, the result is 3.
    ''' </summary>
    Public Function GetButtonPositionExplorer(ByRef theModuleName As String, ByRef olExplorer As Explorer) As Integer
        On Error GoTo Error_h

        Dim idx As Integer
        Dim ourToolbar As CommandBar
        Dim foundOurs As Boolean
        Dim cbrc As CommandBarControls
        Dim tempName As String
        Dim uiElement As CUIElement
        Dim moduleName As String

        ' Zero tells the caller to add the control without a position, which places it at the end
        ' of the toolbar.
        GetButtonPositionExplorer = 0
        If theModuleName = "ElnetoSoftware" Then
            'Put the 'I' button at the beginning
            Exit Function
        End If

        ' With no known explorer buttons, no toolbar tooltip could resolve to a module, so the
        ' scan is skipped.
        If m_listOfExplorerButtons.Count <= 0 Then Exit Function

        ourToolbar = FindExplorerToolbar(olExplorer)
        If Not ourToolbar Is Nothing Then
            foundOurs = False
            cbrc = ourToolbar.Controls
            For idx = 1 To cbrc.Count
                ' Only controls after the "Elneto Software Add-Ins" button are considered;
                ' anything before it is skipped.
                If cbrc.Item(idx).TooltipText = "Elneto Software Add-Ins" Then
                    foundOurs = True
                ElseIf foundOurs Then
                    tempName = cbrc.Item(idx).TooltipText
                    ' The lookup passes no button Id, so the first list entry with this tooltip
                    ' supplies the module.
                    uiElement = FindUIElementExplorer(tempName)
                    If Not uiElement Is Nothing Then
                        moduleName = uiElement.YSModuleAPI.RegistryName
                        ' Registry names are compared as strings. The first control whose module
                        ' sorts after the new one gives the insert index, so the new button lands
                        ' just before it.
                        If moduleName > theModuleName Then
                            GetButtonPositionExplorer = idx
                            uiElement = Nothing
                            Exit For
                        ElseIf moduleName = theModuleName Then
                            uiElement = Nothing
                            Exit For
                        End If
                    End If
                    uiElement = Nothing
                End If
            Next idx
            cbrc = Nothing
        End If

        ourToolbar = Nothing
        Exit Function

Error_h:
        ' Errors are cleared silently, and the result stays 0, meaning no particular position.
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the first popup on the active menu bar that matches, or Nothing. "&amp;Tools" and
    ''' m_menubarParentName map to fixed control Ids matched against cbrp.Id; any other name is
    ''' matched against the popup caption. lineNo records progress so that the error message shows
    ''' where a failure happened.
    ''' </summary>
    Public Function FindExplorerMenu(ByRef Explorer As Explorer, ByRef menuName As String) As CommandBarPopup
        'Find Elneto menu on Explorer menubar
        On Error GoTo Error_h
        Dim cbrss As CommandBars
        Dim cbr As CommandBar
        Dim cbc As Object
        Dim cbrp As CommandBarPopup
        Dim idx As Integer
        Dim lineNo As Integer
        Dim ourId As Integer

        ourId = 0
        If menuName = "&Tools" Then
            ourId = 30007
        ElseIf menuName = m_menubarParentName Then
            'Use 'Actions' menu because 'Tools' menu is very heavily used.
            'Who knows what we might do to other Add-Ins if we clobber 'Tools' ?
            ourId = 30131
        End If

        lineNo = 2
        ' A missing explorer returns Nothing without raising an error.
        If Explorer Is Nothing Then Exit Function

        cbrss = Explorer.CommandBars
        lineNo = 4
        If Not cbrss Is Nothing Then
            lineNo = 6
            cbr = cbrss.ActiveMenuBar
            lineNo = 8
            If Not cbr Is Nothing Then
                lineNo = 10
                For idx = 1 To cbr.Controls.Count
                    lineNo = 102
                    cbc = cbr.Controls.Item(idx)
                    lineNo = 104
                    ' Only popup controls can hold submenus, so plain buttons on the menu bar are
                    ' skipped.
                    If TypeName(cbc) = "CommandBarPopup" Then
                        lineNo = 106
                        cbrp = cbc
                        lineNo = 108
                        If Not cbrp Is Nothing Then
                            lineNo = 110
                            If ourId <> 0 Then
                                If cbrp.Id = ourId Then Exit For
                            ElseIf cbrp.Caption = menuName Then
                                Exit For
                            End If
                        End If
                        ' Clearing cbrp on each miss means a loop that ends without Exit For
                        ' returns Nothing. On Exit For, cbrp still holds the match.
                        cbrp = Nothing
                    End If
                    cbc = Nothing
                Next idx
            End If
        End If

        FindExplorerMenu = cbrp
        cbrss = Nothing
        cbr = Nothing
        cbc = Nothing
        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred at line " & CStr(lineNo) & ".  Reason: " & Err.Description, , "FindExplorerMenu")
        cbrss = Nothing
        cbr = Nothing
        cbc = Nothing
        Exit Function
    End Function

    Public Function FindInspectorToolbar(ByRef olInsp As Inspector) As CommandBar
        On Error GoTo Error_h
        Dim idx As Integer
        Dim cbrss As CommandBars
        Dim cbr As CommandBar
        Dim lineNo As Integer

        FindInspectorToolbar = Nothing
        If OutlookTypeName(olInsp.CurrentItem) = "NoteItem" Then
            'We do not customize the toolbar for Notes
            Exit Function
        End If

        lineNo = 2
        cbrss = olInsp.CommandBars
        lineNo = 4
        For idx = 1 To cbrss.Count
            lineNo = 6
            cbr = cbrss.Item(idx)
            lineNo = 8
            If cbr.Name = m_toolbarName Then
                FindInspectorToolbar = cbr
                Exit For
            End If

            cbr = Nothing
        Next idx

        cbr = Nothing
        cbrss = Nothing

        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred at line " & CStr(lineNo) & ".  Reason: " & Err.Description, , "ElnetoSoftware.FindInspectorToolbar")
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Same search as FindUIElementExplorer, run over m_listOfInspectorButtons.
    ''' </summary>
    Public Function FindUIElementInspector(ByRef withToolTip As String, Optional ByRef withButtonId As Integer = 0) As CUIElement
        On Error GoTo Error_h
        Dim idx As Integer
        Dim temp As CUIElement

        FindUIElementInspector = Nothing
        For idx = 0 To m_listOfInspectorButtons.Count - 1
            temp = m_listOfInspectorButtons.Item(idx)
            If temp.Tooltip = withToolTip Then
                If withButtonId = 0 Then
                    FindUIElementInspector = temp
                    temp = Nothing
                    Exit Function
                ElseIf temp.ElementIndex = withButtonId Then
                    FindUIElementInspector = temp
                    temp = Nothing
                    Exit Function
                End If
            End If

            temp = Nothing
        Next

        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.FindUIElementInspector")
        Exit Function
    End Function

    ''' <summary>
    ''' Returns -1 until the end and 0 on success. Images load from images\Toolbars under the app
    ''' directory: fileName &amp; ".bmp" and fileName &amp; "Mask.bmp". A missing button bitmap
    ''' returns -1; a missing mask is tolerated until the mask step. The route depends on the
    ''' inspector's editor and the debug flag.
    ''' </summary>
    Public Function PasteButtonFace(ByRef containerButton As CommandBarButton, ByRef fileName As String, ByRef newFaceId As Integer, Optional ByRef olInsp As Inspector = Nothing) As Integer
        On Error GoTo Error_h

        Dim buttonPathName As String
        Dim maskPathName As String
        Dim buttonImage As System.Drawing.Image
        Dim maskImage As System.Drawing.Image
        Dim axHost As CAxHost
        Dim iPictureDisp As stdole.IPictureDisp
        Dim useClipboard As Boolean
        Dim lineNo As Integer
        Dim theText As String
        Dim theImage As System.Drawing.Image
        Dim theCount As Integer

        lineNo = 2
        PasteButtonFace = -1

        ' For fileName "Send", these are ...\images\Toolbars\Send.bmp and
        ' ...\images\Toolbars\SendMask.bmp.
        buttonPathName = My.Application.Info.DirectoryPath & "\images\Toolbars\" & fileName & ".bmp"
        maskPathName = My.Application.Info.DirectoryPath & "\images\Toolbars\" & fileName & "Mask.bmp"

        WriteToLog("PasteButtonFace", "Button path name: " & buttonPathName, "Engine")

        lineNo = 4
        If My.Computer.FileSystem.FileExists(buttonPathName) Then
            buttonImage = System.Drawing.Image.FromFile(buttonPathName)
        End If

        If My.Computer.FileSystem.FileExists(maskPathName) Then
            maskImage = System.Drawing.Image.FromFile(maskPathName)
        End If

        lineNo = 6

        If buttonImage Is Nothing Then
            lineNo = 8
            Exit Function
        End If

        useClipboard = False
        If m_isBeingDebugged Then
            useClipboard = True
        End If

        lineNo = 12

        Dim isWord As Boolean = False
        ' The Word branch applies only when the button's Parameter begins with "Inspector" and an
        ' inspector using the Word editor is passed. Explorer buttons always take one of the other
        ' two paths.
        If Left(containerButton.Parameter, 9) = "Inspector" Then
            lineNo = 13
            If Not olInsp Is Nothing Then
                lineNo = 14
                If olInsp.EditorType = OlEditorType.olEditorWord Then
                    isWord = True
                End If
            End If
        End If

        WriteToLog("PasteButtonFace", "WordInspector: " & isWord & "; Clipboard: " & useClipboard & "; Filename: " & fileName, "Engine")
        lineNo = 16

        ' In this branch no image is applied to the button. The file name is only recorded under
        ' ElnetoSoftwareWord, keyed by the button's Parameter.
        If isWord Then
            '
            '   We need to keep track of related images; we do so in the Registry.
            '
            '   First get current count of button pictures stored
            '
            theCount = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", containerButton.Parameter & "Count", CStr(0))
            ' Example: Parameter "Inspector Button" with a stored count of 2 writes "Inspector
            ' ButtonFilename3", then saves a count of 3. GetWordModuleIndex reads "Inspector
            ' Button"/"Inspector Menu" & "Count" keys formed the same way.
            theCount = theCount + 1
            SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", containerButton.Parameter & "Filename" & CStr(theCount), fileName)
            SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", containerButton.Parameter & "Count", CStr(theCount))

            WriteToLog("PasteButtonFace", containerButton.Parameter & " Count: " & CStr(theCount), "Engine")

        ElseIf useClipboard Then

            'The following code for the first method never works when running under .NET.
            On Error Resume Next

            ' The user's clipboard text and image are saved first and restored after the paste, so
            ' that PasteFace can use the clipboard without losing its contents.
            theText = My.Computer.Clipboard.GetText
            theImage = My.Computer.Clipboard.GetImage

            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetImage(buttonImage)

            containerButton.PasteFace()
            My.Computer.Clipboard.Clear()

            If Not theImage Is Nothing Then
                My.Computer.Clipboard.SetImage(theImage)
                theImage = Nothing
            End If

            If theText <> "" Then
                My.Computer.Clipboard.SetText(theText)
            End If

        Else
            ' Clears any error left from loading the images, so the lineNo breadcrumbs below start
            ' clean.
            Err.Clear()

            lineNo = 18
            axHost = New CAxHost()
            ' The image is converted to an IPictureDisp because the command bar's Picture and Mask
            ' properties take COM pictures, not .NET images.
            iPictureDisp = axHost.IPictureDispFromImage(buttonImage)
            containerButton.Picture = iPictureDisp
            iPictureDisp = Nothing
            axHost = Nothing
            buttonImage = Nothing

            lineNo = 20
            axHost = New CAxHost()
            iPictureDisp = axHost.IPictureDispFromImage(maskImage)
            containerButton.Mask = iPictureDisp
            iPictureDisp = Nothing
            axHost = Nothing
            maskImage = Nothing
        End If

        maskImage = Nothing
        buttonImage = Nothing

        PasteButtonFace = 0

        Exit Function

Error_h:
        WriteToLog("ElnetoSoftware.PasteButtonFace", "Error occurred at line " & CStr(lineNo) & " (" & fileName & ").  Reason: " & Err.Description)
        Exit Function
    End Function

    ''' <summary>
    ''' Works like GetButtonPositionExplorer, but without a marker button. Only non-built-in
    ''' controls whose tag Id starts with "SS:" are examined. Returns 0 for "ElnetoSoftware", an
    ''' empty button list, a null toolbar, a name already present or sorting last, or any error.
    ''' </summary>
    Public Function GetButtonPositionInspector(ByRef theModuleName As String, ByRef cbrToolbar As CommandBar) As Integer
        On Error GoTo Error_h
        Dim cbrc As CommandBarControls
        Dim idx As Integer
        Dim tempName As String
        Dim uiElement As CUIElement
        Dim moduleName As String
        Dim cbcControl As CommandBarControl

        GetButtonPositionInspector = 0
        If theModuleName = "ElnetoSoftware" Then
            'Put the 'I' button at the beginning
            Exit Function
        End If

        If m_listOfInspectorButtons.Count <= 0 Then Exit Function
        If cbrToolbar Is Nothing Then Exit Function

        cbrc = cbrToolbar.Controls
        For idx = 1 To cbrc.Count
            If Not cbrc.Item(idx).BuiltIn Then
                cbcControl = cbrc.Item(idx)
                Dim tag As String = cbcControl.Tag
                Dim id As String = ExtractTagId(tag)
                cbcControl.Tag = tag
                ' Example: tag "Button;SS:Mod1" yields Id "SS:Mod1", so the control counts as one
                ' of the add-in's own.
                If Left(id, 3) = "SS:" Then
                    tempName = cbrc.Item(idx).TooltipText
                    uiElement = FindUIElementInspector(tempName)
                    If Not uiElement Is Nothing Then
                        moduleName = uiElement.YSModuleAPI.RegistryName
                        If moduleName > theModuleName Then
                            GetButtonPositionInspector = idx
                            uiElement = Nothing
                            Exit For
                        ElseIf moduleName = theModuleName Then
                            uiElement = Nothing
                            Exit For
                        End If
                    End If
                    uiElement = Nothing
                End If
            End If
        Next idx
        cbrc = Nothing

        Exit Function
Error_h:
        Err.Clear()
        Exit Function
    End Function

    ''' <summary>
    ''' Scans stored entries 1..Count under "Inspector Menu" or "Inspector Button" and returns the
    ''' first index whose Tooltip, or RegistryName when requested, equals withToolTipText. Returns 0
    ''' when no entry matches or the count is 0. A non-numeric stored count throws, since there is
    ''' no handler.
    ''' </summary>
    Public Function GetWordModuleIndex(ByRef withToolTipText As String, Optional ByRef menusWanted As Boolean = False, Optional ByRef RegistryNameWanted As Boolean = False) As Integer
        Dim numberStored As Integer
        Dim idx As Integer
        Dim theValue As String
        Dim where As String

        If menusWanted Then
            where = "Inspector Menu"
        Else
            where = "Inspector Button"
        End If

        numberStored = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", where & "Count", CStr(0))
        For idx = 1 To numberStored
            If RegistryNameWanted Then
                theValue = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", where & "RegistryName" & CStr(idx), "")
            Else
                theValue = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftwareWord", where & "Tooltip" & CStr(idx), "")
            End If
            If theValue = withToolTipText Then
                GetWordModuleIndex = idx
                Exit Function
            End If
        Next idx
    End Function

    Public Sub CleanInspectorToolbar(ByRef olInsp As Inspector)
        On Error GoTo Error_h
        Dim cbrToolbar As CommandBar
        Dim cbrc As CommandBarControls
        Dim idx As Integer
        Dim cbcb As CommandBarButton
        Dim tempOnList As Collection(Of Object)
        Dim tempName As String

        ' Controls are deleted from the highest index down, so each deletion leaves the indexes
        ' still to be visited unchanged.
        cbrToolbar = FindInspectorToolbar(olInsp)
        If Not cbrToolbar Is Nothing Then
            cbrc = cbrToolbar.Controls
            For idx = cbrc.Count To 1 Step -1
                cbcb = cbrc.Item(idx)
                If Not cbcb Is Nothing Then
                    ' Both optional arguments are passed unset, so the check uses
                    ' m_listOfInspectorButtons and accepts any module. A control whose tooltip
                    ' begins with a listed tooltip is kept.
                    If Not Supplement.IsOnButtonList(cbcb, tempOnList, tempName) Then
                        cbcb.Delete()
                    End If
                End If
                cbcb = Nothing
            Next

            ' When no buttons were added to inspectors, even controls that survived the first pass
            ' are removed, leaving the toolbar empty.
            If m_buttonsAddedToInspector = 0 Then
                'Delete ALL buttons
                For idx = cbrc.Count To 1 Step -1
                    cbrc.Item(idx).Delete()
                Next
            End If
            cbrc = Nothing
        End If
        cbrToolbar = Nothing

        Exit Sub
Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.CleanInspectorToolbar")
        Exit Sub

    End Sub

    ''' <summary>
    ''' A button counts as listed when its TooltipText begins with an element's
    ''' NaturalLanguageTooltip; "Send" matches a button titled "Send Later". An element with an
    ''' empty tooltip therefore matches every button. A nonempty moduleRegistryName additionally
    ''' requires that element's module RegistryName to match. Without onList,
    ''' m_listOfInspectorButtons is searched.
    ''' </summary>
    Public Function IsOnButtonList(ByVal cmdButton As CommandBarButton, Optional ByRef onList As Collection(Of Object) = Nothing, Optional ByRef moduleRegistryName As String = "") As Boolean
        On Error GoTo Error_h
        Dim returnValue As Boolean = False
        Dim idx As Integer
        Dim uiElement As CUIElement
        Dim theList As Collection(Of Object)
        Dim ModuleInstance As IModuleAPI

        If onList Is Nothing Then
            theList = m_listOfInspectorButtons
        Else
            theList = onList
        End If

        For idx = 0 To theList.Count - 1
            uiElement = theList.Item(idx)
            If uiElement.NaturalLanguageTooltip = Left(cmdButton.TooltipText, Len(uiElement.NaturalLanguageTooltip)) Then
                If moduleRegistryName = "" Then
                    returnValue = True
                    uiElement = Nothing
                    Exit For
                Else
                    ModuleInstance = uiElement.YSModuleAPI
                    If moduleRegistryName = ModuleInstance.RegistryName Then
                        returnValue = True
                        uiElement = Nothing
                        ModuleInstance = Nothing
                        Exit For
                    End If
                    ModuleInstance = Nothing
                End If
            End If
            uiElement = Nothing
        Next

        IsOnButtonList = returnValue
        theList = Nothing
        Exit Function
Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.IsOnButtonList")
        Exit Function

    End Function

    ''' <summary>
    ''' Returns everything from the first case-sensitive "SS" to the end of the tag, or an empty
    ''' string when there is none. "Button;SS:Mod1" gives "SS:Mod1".
    ''' </summary>
    Public Function ExtractTagId(ByRef cmdTag As String) As String
        'xxxx;SS:xxxxxxID
        Dim idx As Integer
        Dim theId As String = ""

        idx = InStr(1, cmdTag, "SS", vbBinaryCompare)
        If idx <> 0 Then theId = Mid(cmdTag, idx, Len(cmdTag) - idx + 1)

        ExtractTagId = theId
    End Function

    ''' <summary>
    ''' Returns the text before the first ";SS", or Nothing when that marker is absent.
    ''' "Button;SS:Mod1" gives "Button".
    ''' </summary>
    Public Function ExtractTagType(ByRef cmdTag As String) As String
        'xxxx;SS:xxxxxxID
        Dim idx As Integer
        Dim theType As String = Nothing

        idx = InStr(1, cmdTag, ";SS", vbBinaryCompare)
        If idx <> 0 Then theType = Mid(cmdTag, 1, idx - 1)

        ExtractTagType = theType
    End Function

    ''' <summary>
    ''' The search caption is always m_menubarParentName, so the control Id is chosen from the type
    ''' of the open item. An unlisted type, or a nonzero DisableMenuPreallocation setting, leaves
    ''' the Id at 0 and falls back to matching the caption. Returns the matching popup, or Nothing.
    ''' </summary>
    Public Function FindInspectorMenu(ByRef olInspector As Inspector) As CommandBarPopup
        On Error GoTo Error_h
        Dim cbrss As CommandBars
        Dim cbr As CommandBar
        Dim cbc As Object
        Dim cbrp As CommandBarPopup
        Dim idx As Integer
        Dim lineNo As Integer
        Dim theName As String
        Dim ourId As Integer
        Dim theType As String
        Dim disableMenuPreallocation As Integer

        WriteToLog("FindInspectorMenu", "Looking for commandbars", "Engine")
        cbrss = olInspector.CommandBars
        WriteToLog("FindInspectorMenu", "Typename: " & OutlookTypeName(cbrss), "Engine")
        If cbrss Is Nothing Then
            Exit Function
        End If

        theName = m_menubarParentName
        ' A nonzero value avoids reading CurrentItem and stores a placeholder text as the type,
        ' which matches none of the branches below.
        disableMenuPreallocation = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "DisableMenuPreallocation", CStr(0))

        lineNo = 10
        ourId = 0
        If theName = "&Tools" Then
            ourId = 30007
        ElseIf theName = m_menubarParentName Then
            If disableMenuPreallocation Then
                theType = "[DisableMenuPreallocation requested, unknown type]"
            Else
                theType = OutlookTypeName(olInspector.CurrentItem)
            End If
            ' Appointment and meeting items share one Id, and mail, post and report items share
            ' another.
            If theType = "AppointmentItem" Or theType = "MeetingItem" Then
                ourId = 30122
            ElseIf theType = "TaskItem" Then
                ourId = 30127
            ElseIf theType = "ContactItem" Then
                ourId = 30130
            ElseIf theType = "MailItem" Or theType = "PostItem" Or theType = "ReportItem" Then
                ourId = 30131
            ElseIf theType = "DistListItem" Then
                ourId = 31149
            Else
                WriteToLog("FindInspectorMenu", "Warning: Could not find Id for type " & theType, "Engine")
                ourId = 0
            End If
        End If

        cbrss = olInspector.CommandBars
        lineNo = 4
        If Not cbrss Is Nothing Then
            lineNo = 6
            cbr = cbrss.ActiveMenuBar
            lineNo = 8
            If Not cbr Is Nothing Then
                lineNo = 100
                For idx = 1 To cbr.Controls.Count
                    lineNo = 102
                    cbc = cbr.Controls.Item(idx)
                    lineNo = 104
                    If TypeName(cbc) = "CommandBarPopup" Then
                        lineNo = 106
                        cbrp = cbc
                        lineNo = 108
                        If Not cbrp Is Nothing Then
                            lineNo = 110
                            If ourId <> 0 Then
                                If cbrp.Id = ourId Then Exit For
                            ElseIf cbrp.Caption = theName Then
                                Exit For
                            End If
                        End If
                        ' A popup is cleared when it fails to match, so finishing the loop without
                        ' Exit For returns Nothing.
                        cbrp = Nothing
                    End If
                    cbc = Nothing
                Next idx
            End If
            cbr = Nothing
        End If

        FindInspectorMenu = cbrp
        cbrp = Nothing

        cbrss = Nothing
        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred at line " & CStr(lineNo) & ".  Reason: " & Err.Description, , "ElnetoSoftware.FindInspectorMenu")
        cbrss = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Walks the inspector menu from last to first so that deletions do not shift the controls
    ''' still to be visited. Only controls tagged with an "SS:" Id, not built in and missing from
    ''' m_listOfInspectorMenus are deleted; everything else on the menu is kept.
    ''' </summary>
    Public Sub CleanInspectorMenu(ByRef olInsp As Inspector)
        On Error GoTo Error_h
        Dim cbrMenu As CommandBarPopup
        Dim idx As Integer
        Dim cbc As Object
        Dim tempOnList As Collection(Of Object)
        Dim theTag As String
        Dim theId As String

        cbrMenu = FindInspectorMenu(olInsp)
        If Not cbrMenu Is Nothing Then
            For idx = cbrMenu.Controls.Count To 1 Step -1
                cbc = cbrMenu.Controls.Item(idx)
                If Not cbc Is Nothing Then
                    theTag = cbc.Tag
                    theId = ExtractTagId(theTag)
                    cbc.Tag = theTag
                    If Left(theId, 3) = "SS:" Then
                        If Not Supplement.IsOnMenuList(cbc, tempOnList) AndAlso cbc.BuiltIn = False Then
                            cbc.Delete()
                        End If
                    End If
                End If
                cbc = Nothing
            Next
        End If
        cbrMenu = Nothing
        Exit Sub
Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.CleanInspectorMenu")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Unlike IsOnButtonList, this requires exact tooltip equality. Without a list argument it
    ''' searches m_listOfInspectorMenus.
    ''' </summary>
    Public Function IsOnMenuList(ByRef cmdMenu As CommandBarButton, Optional ByRef list As Collection(Of Object) = Nothing) As Boolean
        On Error GoTo Error_h
        Dim returnValue As Boolean = False
        Dim idx As Integer
        Dim theList As Collection(Of Object)

        If list Is Nothing Then
            theList = m_listOfInspectorMenus
        Else
            theList = list
        End If

        For idx = 0 To theList.Count - 1
            If CType(theList.Item(idx), CUIElement).NaturalLanguageTooltip = cmdMenu.TooltipText Then
                returnValue = True
                Exit For
            End If
        Next

        IsOnMenuList = returnValue
        theList = Nothing
        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.IsOnMenuList")
        Exit Function

    End Function

    Public Function IsBeingDebugged() As Boolean
        On Error GoTo Error_h

        ' Any failure clears the error and returns the default False.
        IsBeingDebugged = System.Diagnostics.Debugger.IsAttached
        Exit Function

Error_h:
        Err.Clear()
    End Function

    ''' <summary>
    ''' Parses the first two characters of the version string: "16.0.x" gives 16 and "15.0.x" gives
    ''' 15. Both flags are reset first, so a major version below 15 leaves both False. The result is
    ''' set to True before parsing, so the function returns True even after an error.
    ''' </summary>
    Public Function IdentifyOutlookVersion(ByRef olApp As Microsoft.Office.Interop.Outlook.Application) As Boolean
        On Error GoTo Error_h
        Dim majorVersion As Integer

        IdentifyOutlookVersion = True
        majorVersion = CInt(Left(olApp.Version, 2))

        m_usingOutlook2013 = False
        m_usingOutlook2016 = False
        If majorVersion = 15 Then
            'version 2013
            m_usingOutlook2013 = True
        ElseIf majorVersion >= 16 Then
            m_usingOutlook2016 = True
        End If

        ' The full version text is stored, not just the parsed major number.
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "OutlookVersion", olApp.Version)

        Exit Function

Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.IdentifyOutlookVersion")

        Exit Function
    End Function

    Public Sub CheckForIncompatibleAddIns()
    End Sub

    ''' <summary>
    ''' Copies the ON/OFF manifest templates from the app directory to files beside the path that
    ''' GetEXEPathAndName returns. If the .OFFmanifest file already exists there, nothing is copied.
    ''' </summary>
    Public Sub InstallManifestFiles()
        Dim onManifest As String
        Dim offManifest As String

        On Error GoTo Error_h

        onManifest = GetEXEPathAndName() & ".manifest"
        offManifest = GetEXEPathAndName() & ".ONmanifest"
        offManifest = GetEXEPathAndName() & ".OFFmanifest"

        If My.Computer.FileSystem.FileExists(offManifest) Then
            '.OFFmanifest never goes away
            Exit Sub
        End If

        FileCopy(My.Application.Info.DirectoryPath & "\Outlook.exe.ONmanifest", onManifest)
        FileCopy(My.Application.Info.DirectoryPath & "\Outlook.exe.OFFmanifest", offManifest)

        Exit Sub
Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.InstallManifestFiles")
        Exit Sub
    End Sub

    Public Sub EnsureFirstRunModulesDisabled()
        On Error GoTo Error_h

        Exit Sub
Error_h:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.EnsureFirstRunModulesDisabled")
        Exit Sub
    End Sub

    Public Sub ReDoButtonsSlow()

    End Sub

    ''' <summary>
    ''' Restyles every control on the explorer toolbar. titlesWanted defaults to 1 when the setting
    ''' is absent.
    ''' </summary>
    Public Sub ReDoButtons(ByRef olApp As Microsoft.Office.Interop.Outlook.Application)
        Dim olExplorer As Explorer
        Dim cbrToolbar As CommandBar
        Dim cbcb As CommandBarButton
        Dim titlesWanted As Integer

        titlesWanted = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "ShowToolbarTitles", CStr(1))

        olExplorer = olApp.ActiveExplorer()
        If Not olExplorer Is Nothing Then
            cbrToolbar = FindExplorerToolbar(olExplorer)
            If Not cbrToolbar Is Nothing Then
                For idx As Integer = 1 To cbrToolbar.Controls.Count
                    cbcb = cbrToolbar.Controls.Item(idx)
                    ' Integer Or Boolean is bitwise; True is -1, so the test is nonzero when
                    ' titles are on or on control 1. With titles off, only the first control shows
                    ' its caption and only the second starts a group. With titles on, every
                    ' control shows icon and caption and starts a group.
                    If (titlesWanted Or (idx = 1)) Then
                        cbcb.Style = MsoButtonStyle.msoButtonIconAndCaption
                    Else
                        cbcb.Style = MsoButtonStyle.msoButtonIcon
                    End If
                    If (titlesWanted Or (idx = 2)) Then
                        cbcb.BeginGroup = True
                    Else
                        cbcb.BeginGroup = False
                    End If
                    cbcb = Nothing
                Next
                cbrToolbar = Nothing
            End If
        End If

        olExplorer = Nothing

    End Sub

    Public Sub FixupToolbarDividers()
    End Sub

    ''' <summary>
    ''' A new CLog is created for each message, and the entry is attributed to moduleName. If
    ''' logging fails, a plain MsgBox reports it.
    ''' </summary>
    Private Sub WriteToLog(ByRef title As String, ByRef msg As String, Optional ByRef moduleName As String = "Engine")
        On Error GoTo Error_h

        Dim lineNo As Integer = 2
        Dim log As New CLog()

        lineNo = 4
        log.SaveMessage(moduleName, title, msg, False)

        lineNo = 6
        Exit Sub

Error_h:
        MsgBox("Error occurred at line " & CStr(lineNo) & ".  Reason: " & Err.Description, , "ElnetoSoftware.WriteToLog")
        Exit Sub
    End Sub

End Module
