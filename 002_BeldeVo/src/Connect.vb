' Holds the field state of Connect, a partial class that Outlook loads as a COM add-in by the GUID
' and ProgId on its declaration, and that Office drives through IDTExtensibility2 and the ribbon
' callbacks. The fields keep startup and shutdown flags, cached command bars, lists of modules,
' buttons, menus, hotkeys and folders, and the timing values that the class's members share. A
' Win32 SendMessage declaration lets the class pass data to another window with WM_COPYDATA.
' GetTickCount gives the millisecond clock used with the stored time fields.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports ElnetoShared
Imports ElnetoRegistration
Imports ElnetoTimers
Imports stdole
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports System.IO.Path
Imports ElnetoEngineInterface
Imports ElnetoInterfaceEngine

Imports C1.Win.C1Input

''' <summary>Provides Add-In methods that Outlook will call for connect, enable and disable.</summary>
<Guid("54015994-C260-4197-ADE7-D28DB6A5A8A7"),
    ProgId("BeldeVo.Connect")>
Partial Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements Office.IRibbonExtensibility
    Implements ElnetoInterfaceEngine.IEngineAPI
    Implements ElnetoEngineInterface.ITutis

#Region "VariableDeclarations"
    Private Const m_menuTypeId As Integer = 1
    Private Const m_buttonTypeId As Integer = 2
    Private m_currentUserSMTPAddress As String
    Private m_weCanRun As Boolean
    Private m_firstTimeRunUpgrade As Boolean
    Private m_mapNewExplorerItems As Boolean
    Private m_noExplorersWereActiveAtStartup As Boolean
    Private m_onBeginShutdownCalled As Boolean
    Private m_explorersCount As Integer
    Private m_firstTimeShowingPopupMenu As Boolean
    Private m_addInInstance As Office.COMAddIn
    Private m_connectMode As Extensibility.ext_ConnectMode
    Private m_fastShutdownSupported As Boolean
    ' Indicates whether MAPI logon has completed.
    Private m_mapiLogonComplete As Boolean
    Private m_waitingOnItemLoading As Boolean
    Private m_waitingOnItemLoadingTimerInterval As Integer
    Private m_itemsList As Collection(Of Object)
    Private m_timerWanted As Boolean
    Private m_sharedMailboxDefaultInboxEntryId As String
    Private m_sharedMailboxDefaultInboxStoreId As String
    Private m_lastInspectorReused As Boolean
    Private m_listOfAllModules As Collection(Of Object) ' All loaded modules (CModuleRecord items).
    Private m_listOfWordButtons As Collection(Of Object)
    Private m_listOfWordMenus As Collection(Of Object)
    Private m_listOfHotkeys As Collection(Of Object)
    Private m_listOfMappedFolders As Collection(Of ElnetoShared.CFolder)
    Private m_mainWindowAvailable As Boolean
    Private m_engineButtonId As Integer
    Private m_engineMenuId As Integer
    Private m_cachedExplorerToolbar As Office.CommandBar
    Private m_cachedExplorerMenu As Office.CommandBarPopup
    Private m_cachedInspectorToolbar As Office.CommandBar
    Private m_cachedInspectorMenu As Office.CommandBarPopup
    Private m_inCanRun As String
    ''' <summary>
    ''' Stored as Integer to match GetTickCount, so the values are milliseconds on the same clock as
    ''' m_lastHotkeyTime.
    ''' </summary>
    Private m_lastClickTime As Integer
    Private m_lastHotkeyTime As Integer
    Private m_lastHotkeyStroke As String
    ''' <summary>
    ''' Milliseconds, on the same scale as GetTickCount, which gives m_lastHotkeyTime and
    ''' m_lastClickTime their units.
    ''' </summary>
    Private Const m_hotkeyDuplicateIgnoreMs As Integer = 500
    ''' <summary>
    ''' This Ribbon variable is used to refresh the Ribbon.
    ''' Office supplies this object only through the customUI onLoad callback. It stays Nothing
    ''' until that callback has run.
    ''' </summary>
    Private m_ribbon As Office.IRibbonUI
    Private m_alwaysBCCIsPressed As Boolean
    Private m_lastOlItemEntryId As String
    Private m_lastEventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType
    Private m_hWnd As Integer
    Private m_sendWithHighImportance As Boolean
    Private m_deleteAfterSend As Boolean
    Private m_displayEmailWanted As Boolean
    Private m_frmMainWindow As frmMainWindow2
    ''' <summary>
    ''' This is the Windows WM_COPYDATA message number, which the SendMessage declaration below is
    ''' shaped to send.
    ''' </summary>
    Private Const WM_COPYDATA As Integer = 74

    ''' <summary>
    ''' Declared ByRef, so the COPYDATASTRUCT is passed by address, as WM_COPYDATA expects in
    ''' lParam, and the Ansi alias SendMessageA is called.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByRef lParam As COPYDATASTRUCT) As Integer
    ''' <summary>
    ''' Returns Environment.TickCount, the milliseconds since the system started, which wraps from
    ''' Integer.MaxValue to Integer.MinValue after about 24.9 days of uptime.
    ''' </summary>
    Private Shared Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function
#End Region

End Class
