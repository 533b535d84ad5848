Imports System.Collections.ObjectModel
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core

Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' What the engine offers its plug-in modules: buttons, menus, hotkeys, item events, messages,
    ''' mail and logging. The engine (Connect) implements it and hands itself to each module's
    ''' YSStartup.
    ''' </summary>
    Public Interface IEngineAPI

        ''' <summary>
        ''' Read-only, so a module can use the Outlook application but cannot replace the engine's
        ''' reference to it.
        ''' </summary>
        ReadOnly Property olApp() As Outlook.Application

        ''' <summary>
        ''' These two signatures match ITutis exactly, so a class implementing both interfaces can
        ''' serve each pair with one method.
        ''' </summary>
        Function FetchEngineVersion() As String
        Function FetchModuleDetails(Optional ByVal moduleName As String = "") As String

        ''' <summary>
        ''' Parameters here and below are ByRef. A caller that passes a literal or an expression
        ''' gets a temporary copy, so only a variable sees any change.
        ''' </summary>
        Function WriteToLog(ByRef YSModule As Object, ByRef functionName As String, ByRef msg As String) As Integer

        ''' <summary>
        ''' The explorer and inspector variants differ only in the window type they take.
        ''' ButtonFileName and ButtonCaption are optional in both.
        ''' </summary>
        Function YSAddButtonExplorer(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef newGroup As Boolean, ByRef Explorer As Outlook.Explorer, Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer
        Function YSAddButtonInspector(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef newGroup As Boolean, ByRef inspector As Outlook.Inspector, Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer
        Function YSAddMenuExplorer(ByRef YSModule As Object, ByRef menuId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef menuName As String, ByRef Explorer As Outlook.Explorer) As Integer
        Function YSAddMenuInspector(ByRef YSModule As Object, ByRef menuId As Integer, ByRef newFaceId As Integer, ByRef newToolTipText As String, ByRef menuName As String, ByRef inspector As Outlook.Inspector, Optional ByRef shortcutText As String = "", Optional ByRef ButtonFileName As String = "", Optional ByRef ButtonCaption As String = "") As Integer
        ''' <summary>
        ''' If buttonState is omitted, msoButtonUp is passed.
        ''' </summary>
        Function YSChangeButtonInspector(ByRef YSModule As Object, ByRef toolTipText As String, ByRef inspector As Outlook.Inspector, Optional ByRef buttonFileName As String = "", Optional ByRef buttonCaption As String = "", Optional ByRef buttonState As Office.MsoButtonState = Office.MsoButtonState.msoButtonUp) As Integer
        ''' <summary>
        ''' The lookup uses tooltip text alone and takes no YSModule. The inspector variant also
        ''' needs the inspector to search in.
        ''' </summary>
        Function YSFindButtonExplorer(ByRef toolTipText As String) As Office.CommandBarButton
        Function YSFindButtonInspector(ByRef toolTipText As String, ByRef olInspector As Outlook.Inspector) As Office.CommandBarButton
        Function YSOverrideExplorerButton(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newToolTipText As String, ByRef Explorer As Outlook.Explorer) As Integer
        Function YSOverrideInspectorButton(ByRef YSModule As Object, ByRef buttonId As Integer, ByRef newToolTipText As String, ByRef inspector As Outlook.Inspector) As Integer
        ''' <summary>
        ''' withToolTipText is optional in all four remove methods, so each can be called with only
        ''' the module.
        ''' </summary>
        Function YSRemoveButtonExplorer(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer
        Function YSRemoveButtonInspector(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer
        Function YSRemoveMenuExplorer(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer
        Function YSRemoveMenuInspector(ByRef YSModule As Object, Optional ByRef withToolTipText As String = "") As Integer

        Function YSAddHotkey(ByRef YSModule As Object, ByRef hotkey As HookLibrary.KeyStroke) As Integer
        Function YSRemoveHotkey(ByRef YSModule As Object, Optional ByRef hotkey As HookLibrary.KeyStroke = Nothing) As Integer
        ''' <summary>
        ''' Collection(Of Object) resolves through the System.Collections.ObjectModel import.
        ''' Microsoft.VisualBasic.Collection is not generic, so without that import this would not
        ''' compile.
        ''' </summary>
        Function YSGetHotkeyList() As Collection(Of Object)

        Function YSCheckForDuplicates(ByRef theRegistryName As String, ByRef theKey As String) As Boolean
        ''' <summary>
        ''' Returns Integer, unlike ITutis.DisableOneModule, which returns Boolean.
        ''' </summary>
        Function YSEnableModule(ByRef theModuleName As String) As Integer
        Function YSDisableModule(ByRef theModuleName As String) As Integer
        Function YSGetVersion(Optional ByRef RegistryName As String = "", Optional ByRef IncludeKeys As Boolean = False) As String
        Function YSShowPerformDialog(ByRef moduleName As String) As Integer

        ''' <summary>
        ''' Aliases in EventSelectorType share values. ItemAdd, olItemAdd,
        ''' olFolderMappedEmailReceived and ysEventSelectorOfCreatedItem all equal 1, so each of
        ''' them selects the same event.
        ''' </summary>
        Function YSSubscribeToItemEvent(ByRef YSModule As Object, ByRef eventSelector As EventSelectors.EventSelectorType, Optional ByRef EntryId As String = "", Optional ByRef StoreId As String = "") As Integer
        Function YSSubscribeToMultipleItemEvents(ByRef YSModule As Object, ByRef eventSelector As EventSelectors.EventSelectorType, ByRef appTitle As String, ByRef section As String) As Integer
        Function YSUnsubscribeFromAllItemEvents(ByRef YSModule As Object) As Integer
        ''' <summary>
        ''' A folder is found by its entry ID together with its store ID, the same pair that
        ''' YSSubscribeToItemEvent takes optionally.
        ''' </summary>
        Function YSGetFolder(ByRef EntryId As String, ByRef StoreId As String) As Outlook.MAPIFolder

        ''' <summary>
        ''' The ByRef parameters stop this from implementing ITutis.SendMessageToModule, because an
        ''' implementing method must match ByVal or ByRef.
        ''' </summary>
        Function YSSendMessageToModule(ByRef moduleRegistryName As String, ByRef theMessage As String) As String
        Function YSSendEmail(ByRef emailTo As String, ByRef emailSubject As String, ByRef emailBody As String) As Integer
        Function YSPressSendReceiveButton() As Integer
        ''' <summary>
        ''' outlookFolderId is an OlDefaultFolders value, so only Outlook's default folders can be
        ''' named here.
        ''' </summary>
        Function YSDeleteFromOutlookFolder(ByRef outlookFolderId As Outlook.OlDefaultFolders, ByRef subject As String) As Integer

    End Interface

End Namespace
