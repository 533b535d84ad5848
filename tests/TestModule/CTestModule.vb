Imports System.IO
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports HookLibrary
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' A plug-in module for the tests: the caller of the engine's module API. TestModule.txt beside
''' the DLL says which engine calls it makes when each of its entry points is reached, one
''' "trigger call arg|arg" a line (triggers: startup, explorer, inspector, button, buttonN, menu,
''' menuN, itemevent, itemeventN, message). Each entry point and each call's result
''' goes to the engine's log.
''' </summary>
Public Class CTestModule
    Implements IModuleAPI

    ''' <summary>
    ''' Set in YSStartup. Log and every engine call dereference it, so nothing may run before
    ''' startup.
    ''' </summary>
    Private m_engine As IEngineAPI
    ''' <summary>
    ''' Last explorer and inspector opened, used by the button and menu calls. The close handlers
    ''' don't clear them.
    ''' </summary>
    Private m_explorer As Outlook.Explorer
    Private m_inspector As Outlook.Inspector
    ''' <summary>
    ''' Set by a script "cancel" line and reset to False before each button, menu or item event. It
    ''' is then copied out through CancelDefault or Cancel after all of that event's lines have run.
    ''' </summary>
    Private m_cancel As Boolean

    Private ReadOnly Property Key() As String Implements IModuleAPI.Key
        Get
            Return "99"
        End Get
    End Property

    ''' <summary>
    ''' Also hashed into the queue GUID and put first in queue messages, so it must match what the
    ''' engine expects for this module.
    ''' </summary>
    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            Return "TestModule"
        End Get
    End Property

    Private ReadOnly Property FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            Return "Test Module"
        End Get
    End Property

    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            Return "Tester"
        End Get
    End Property

    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            Return "1.2.3.4"
        End Get
    End Property

    ''' <summary>
    ''' Passing Me lets the engine attribute the line to this module.
    ''' </summary>
    Private Sub Log(title As String, msg As String)
        m_engine.WriteToLog(Me, title, msg)
    End Sub

    ' Runs the script's lines for this trigger; item and its folder are those of an item event.
    Private Sub Run(trigger As String, Optional item As Object = Nothing, Optional folderEntryId As String = "")
        ' The script is re-read on every trigger. If no TestModule.txt sits beside the DLL, no
        ' calls are made.
        Dim script As String = Path.Combine(Path.GetDirectoryName(GetType(CTestModule).Assembly.Location), "TestModule.txt")
        If Not File.Exists(script) Then Exit Sub
        For Each line As String In File.ReadAllLines(script)
            ' Appending two spaces makes the 3-way split always give three parts. "startup" alone
            ' gives "startup", "", "", and "button7 message RandomQuotes|hi" gives "button7",
            ' "message" and "RandomQuotes|hi  ".
            Dim parts() As String = (line & "  ").Split(New Char() {" "c}, 3)
            ' The match is exact, so "button" lines don't fire for "button7". The callers run both
            ' triggers in turn.
            If parts(0) <> trigger Then Continue For
            Dim a() As String = parts(2).Trim().Split("|"c)
            Try
                ' Each line's result is logged under its call name, and a thrown exception is
                ' logged as failed, so one bad line doesn't stop the later ones.
                Log(parts(1), Trim(parts(1) & " " & parts(2)) & " -> " & CallEngine(parts(1), a, item, folderEntryId))
            Catch ex As Exception
                Log(parts(1), "failed: " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Resolves a name as a sibling of the default Inbox. Folders(name) throws for an unknown name,
    ''' and Run logs that.
    ''' </summary>
    Private Function Folder(name As String) As Outlook.MAPIFolder
        Return m_engine.olApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Parent.Folders(name)
    End Function

    ''' <summary>
    ''' Maps a script call name to one engine API call, with string arguments converted per call; an
    ''' unmatched name returns "unknown call". The return values are converted to String implicitly.
    ''' </summary>
    Private Function CallEngine(theCall As String, a() As String, item As Object, folderEntryId As String) As String
        Select Case theCall
            Case "addbuttonexplorer"
                ' a(0) is the numeric id and a(1) the caption; the other arguments are always 0
                ' and False.
                Return m_engine.YSAddButtonExplorer(Me, CInt(a(0)), 0, a(1), False, m_explorer)
            Case "addbuttoninspector"
                Return m_engine.YSAddButtonInspector(Me, CInt(a(0)), 0, a(1), False, m_inspector)
            Case "addmenuexplorer"
                Return m_engine.YSAddMenuExplorer(Me, CInt(a(0)), 0, a(1), a(2), m_explorer)
            Case "addmenuinspector"
                Return m_engine.YSAddMenuInspector(Me, CInt(a(0)), 0, a(1), a(2), m_inspector)
            Case "changebuttoninspector"
                Return m_engine.YSChangeButtonInspector(Me, a(0), m_inspector, "", a(1))
            Case "findbuttonexplorer"
                Dim button = m_engine.YSFindButtonExplorer(a(0))
                Return If(button Is Nothing, "Nothing", button.Caption & " (" & button.Id & ")")
            Case "findbuttoninspector"
                Dim button = m_engine.YSFindButtonInspector(a(0), m_inspector)
                Return If(button Is Nothing, "Nothing", button.Caption & " (" & button.Id & ")")
            Case "overridebuttonexplorer"
                Return m_engine.YSOverrideExplorerButton(Me, CInt(a(0)), a(1), m_explorer)
            Case "overridebuttoninspector"
                Return m_engine.YSOverrideInspectorButton(Me, CInt(a(0)), a(1), m_inspector)
            Case "removebuttonexplorer"
                Return m_engine.YSRemoveButtonExplorer(Me, a(0))
            Case "removebuttoninspector"
                Return m_engine.YSRemoveButtonInspector(Me, a(0))
            Case "removemenuexplorer"
                Return m_engine.YSRemoveMenuExplorer(Me, a(0))
            Case "removemenuinspector"
                Return m_engine.YSRemoveMenuInspector(Me, a(0))
            Case "subscribe"
                ' a(0) is parsed as an EventSelectorType name or number. One argument subscribes
                ' with no folder, and a second names the folder whose ids are passed.
                Dim selector = [Enum].Parse(GetType(EventSelectors.EventSelectorType), a(0))
                If a.Length = 1 Then Return m_engine.YSSubscribeToItemEvent(Me, selector)
                Return m_engine.YSSubscribeToItemEvent(Me, selector, Folder(a(1)).EntryID, Folder(a(1)).StoreID)
            Case "savefolder"
                ' The settings YSSubscribeToMultipleItemEvents reads: folder a(3) as number a(2).
                SaveSetting(a(0), a(1), "FolderCount", CInt(a(2)) + 1)
                SaveSetting(a(0), a(1), "FolderEntryId" & a(2), Folder(a(3)).EntryID)
                SaveSetting(a(0), a(1), "FolderStoreId" & a(2), Folder(a(3)).StoreID)
                Return "saved"
            Case "subscribemultiple"
                Return m_engine.YSSubscribeToMultipleItemEvents(Me, [Enum].Parse(GetType(EventSelectors.EventSelectorType), a(0)), a(1), a(2))
            Case "unsubscribeall"
                Return m_engine.YSUnsubscribeFromAllItemEvents(Me)
            Case "getfolder"
                Dim found = m_engine.YSGetFolder(Folder(a(0)).EntryID, Folder(a(0)).StoreID)
                Return If(found Is Nothing, "Nothing", found.FolderPath)
            Case "message"
                Return m_engine.YSSendMessageToModule(a(0), a(1))
            Case "queue"
                ' The engine queues a new mail under this GUID (ProcessEvent) and moves it on the
                ' module's "EngineQueue" status messages.
                Dim theGuid = CYSUtil.YSUtil_GetMD5FromStringConvertToGUID(RegistryName & folderEntryId & item.Subject & item.ReceivedTime.ToString & item.EntryID)
                ' Sends "TestModule;Status:<a0>;<guid>", with ";<a1>" appended when a second
                ' argument is given.
                Return m_engine.YSSendMessageToModule("EngineQueue", RegistryName & ";Status:" & a(0) & ";" & theGuid.ToString & If(a.Length > 1, ";" & a(1), ""))
            Case "sendemail"
                Return m_engine.YSSendEmail(a(0), a(1), a(2))
            Case "sendreceive"
                Return m_engine.YSPressSendReceiveButton()
            Case "delete"
                ' a(0) must be the numeric value of an OlDefaultFolders member.
                Return m_engine.YSDeleteFromOutlookFolder(CType(CInt(a(0)), Outlook.OlDefaultFolders), a(1))
            Case "version"
                ' CRLFs become "/" so the version text stays on one log line.
                Return m_engine.YSGetVersion(a(0)).Replace(vbCrLf, "/")
            Case "enable"
                Return m_engine.YSEnableModule(a(0))
            Case "disable"
                Return m_engine.YSDisableModule(a(0))
            Case "olapp"
                Return m_engine.olApp.ActiveExplorer.Caption
            Case "addhotkey"
                Return m_engine.YSAddHotkey(Me, CYSUtil.YSUtil_ConvertToHotkey(a(0)))
            Case "removehotkey"
                Return m_engine.YSRemoveHotkey(Me, CYSUtil.YSUtil_ConvertToHotkey(a(0)))
            Case "hotkeylist"
                Return m_engine.YSGetHotkeyList().Count
            Case "cancel"
                ' Only records the request; the handler running the script copies it out
                ' afterward.
                m_cancel = True
                Return "True"
        End Select
        Return "unknown call"
    End Function

    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup
        m_engine = CType(Engine, IEngineAPI)
        ' m_engine is stored before Run because the script's calls and Log need it. No value is
        ' returned, so the result is 0.
        Run("startup")
    End Function

    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        Log("YSShutdown", "stopping")
    End Function

    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage
        Log("YSSendMessage", theMessage)
        ' Logs first, so the message appears before any call its script lines make. The return
        ' text shows the round trip to the sender.
        Run("message")
        Return "TestModule got " & theMessage
    End Function

    Private Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerOpen
        m_explorer = explorer
        Run("explorer")
    End Function

    Private Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerClose
    End Function

    Private Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerActivate
    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate
    End Function

    Private Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorOpen
        m_inspector = inspector
        Run("inspector")
    End Function

    Private Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorClose
    End Function

    Private Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorActivate
    End Function

    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate
    End Function

    ''' <summary>
    ''' The "button" lines run for every button, then "buttonN" for this one; CancelDefault takes
    ''' m_cancel after both.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
        Log("YSButtonAction", "button " & buttonId)
        m_cancel = False
        Run("button")
        Run("button" & buttonId)
        CancelDefault = m_cancel
    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
        Log("YSMenuAction", "menu " & menuId)
        m_cancel = False
        Run("menu")
        Run("menu" & menuId)
        CancelDefault = m_cancel
    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction
        Log("YSHotkeyAction", theHotkey.ToString)
        Run("hotkey")
    End Function

    Private Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef Item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent
        ' The item may be an Explorer, which has a Caption but no Subject; both are read
        ' late-bound.
        Dim subject As String = If(TypeOf Item Is Outlook.Explorer, Item.Caption, Item.Subject)
        Log("YSItemEvent", CInt(EventSelector) & " '" & subject & "'")
        m_cancel = False
        Run("itemevent", Item, folderEntryId)
        ' Passes the item and its folder on so that "queue" lines can build the GUID.
        Run("itemevent" & CInt(EventSelector), Item, folderEntryId)
        Cancel = m_cancel
    End Function

End Class
