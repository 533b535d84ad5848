Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' What a plug-in module offers the engine. The engine loads each module DLL of its folder,
    ''' creates the module's class as an IModuleAPI and calls it through these members.
    ''' </summary>
    Public Interface IModuleAPI

        ''' <summary>
        ''' Key, RegistryName, FriendlyName, User and Version are read-only strings. The interface
        ''' gives the engine no way to set them, so each module fixes its own values.
        ''' </summary>
        ReadOnly Property Key() As String
        ReadOnly Property RegistryName() As String
        ReadOnly Property FriendlyName() As String
        ReadOnly Property User() As String
        ReadOnly Property Version() As String

        ''' <summary>
        ''' Engine is passed ByRef as a late-bound Object, so a module that assigns to the parameter
        ''' also changes the caller's variable.
        ''' </summary>
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String

        Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer

        Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer

        ''' <summary>
        ''' CancelDefault is ByRef, like Cancel in YSItemEvent, so the module's assignment reaches
        ''' the caller separately from the Integer result.
        ''' </summary>
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        ''' <summary>
        ''' The KeyStroke is the type that YSUtil_ConvertToHotkey in CYSUtil parses from text such
        ''' as "Ctrl+Alt+Q".
        ''' </summary>
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef Item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer

    End Interface

End Namespace
