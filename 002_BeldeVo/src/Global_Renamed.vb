' Holds application-wide constants and shared state, along with helpers for version strings, the
' host executable path and converting between local time and UTC. Subscriber, queue, history and
' processing collections are public fields that other code fills. Whenever the subscriber list
' changes, the handler here passes every collection reference to the queue display form and flags
' it for a refresh. When that form closes it is disposed and the field is cleared, so later list
' changes skip the refresh until a new form is assigned.
Option Strict Off
Option Explicit On
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ElnetoRegistration
Imports ElnetoShared

Friend Module Global_Renamed
    Public Const m_section = "ElnetoSoftware"
    Public Const c_csElnetoSoftware = m_section
    Public Const m_sectionWord = "ElnetoSoftwareWord"
    Public Const m_friendlyName = "Elneto Software Add-Ins"
    Public Const m_logFileName = "ElnetoSoftwareLog.txt"

    ''' <summary>
    ''' Status codes: 0 means success and -1 means failure.
    ''' </summary>
    Public Const m_success As Integer = 0
    Public Const m_failure As Integer = -1
    Public Const ONE_OFF_MODULENAME = "Elneto Software"

    Public Const m_oemVerticalAdjustment As Integer = 0

    ' Setup Licensing
    Public Const m_licensingRegistryKey = "ElnetoSoftware"
    Public Const m_licensingName = "Elneto Software Add-Ins"
    Public Const m_topperName = ""
    Public Const m_websiteBuyURL As String = "https://www.addins.example/Outlook/products.asp"
    Public Const m_websitePrivacyURL As String = "https://www.addins.example/Outlook/Privacy.asp"
    Public Const m_websiteLandingURL As String = "https://www.addins.example"
    Public Const m_websiteContactURL As String = "https://www.addins.example/Outlook/ContactUs.asp"
    Public Const m_websiteUpdateURL As String = "https://www.addins.example/Outlook/Updates.asp"
    Public Const m_websiteKnowledgeBaseURL As String = "https://www.addins.example/KB"

    Public Const m_prefFrontTabPreamble = "FrontTabPreamble"

    ''' <summary>
    ''' Splits a 64-bit file time into low and high 32-bit halves, laid out as Win32 expects so it
    ''' can be passed ByRef to the kernel32 calls below.
    ''' </summary>
    Private Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure

    ''' <summary>
    ''' The eight 16-bit fields are in Win32 order, and the kernel32 calls depend on that layout.
    ''' </summary>
    Private Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    Public m_frmPreferences As frmPreferences
    Public m_frmAbout As frmAbout
    Public m_showingMainWindow As Boolean

    ''' <summary>
    ''' Cache for GetEXEPathAndName. It stays empty until the first successful lookup.
    ''' </summary>
    Private m_exeName As String

    Public Const m_updateFrequencyInDays As Integer = 90
    Public Const m_sharedMailboxIntervalDefault As Integer = 10

    Public WithEvents m_listOfSubscribers As ObservableCollection(Of CSubscription)
    Public m_shuttingDown As Boolean
    Public m_checkSubscriptionsAgain As Boolean

    ''' <summary>
    ''' The concurrent types allow queued events and history to be read and written from more than
    ''' one thread without outside locking.
    ''' </summary>
    Public m_listOfQueuedEvents As ConcurrentQueue(Of CQueuedEvent)
    Public m_listOfQueuedHistory As ConcurrentStack(Of CQueuedEvent)
    Public m_listOfQueueProcessing As ObservableCollection(Of CQueuedEvent)
    Public m_listOfQueuedGuids As HashSet(Of Guid)
    Public WithEvents m_frmQueueDisplay As frmQueue

    Public m_VolLicx As CVolumeLicenses.XML_Settings
    Public m_HasVolLicx As Boolean
    Public m_licenseModuleInitialized As Boolean

    ''' <summary>
    ''' The Ansi declarations pass String arguments as ANSI character buffers, matching the "A"
    ''' entry points named in the aliases.
    ''' </summary>
    Private Declare Ansi Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As IntPtr
    Private Declare Ansi Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As IntPtr, ByVal lpFileName As String, ByVal nSize As Integer) As Integer
    Private Declare Ansi Function FileTimeToSystemTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer
    Private Declare Ansi Function SystemTimeToFileTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME, ByRef lpFileTime As FILETIME) As Integer
    Private Declare Ansi Function LocalFileTimeToFileTime Lib "kernel32" (ByRef lpLocalFileTime As FILETIME, ByRef lpFileTime As FILETIME) As Integer
    Private Declare Ansi Function FileTimeToLocalFileTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpLocalFileTime As FILETIME) As Integer

    Public Function GetVersion() As String
        Return My.Application.Info.Version.ToString
    End Function

    Public Function GetMajorMinorPlusVersion() As String
        ' Keeps major and minor and forces the last part to zero. For example, 8.2.6543.1200
        ' becomes "8.2.0".
        Return My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & ".0"
    End Function

    Public Function GetMajorVersion() As String
        ' Major is an Integer. It becomes a String through implicit conversion, which Option
        ' Strict Off permits.
        Return My.Application.Info.Version.Major
    End Function

    Public Function GetEXEPathAndName() As String
        ' Retrieves the current exe name.
        ' Example: C:\Program Files\...
        On Error GoTo L0
        ' The lookup runs only while the cache is empty, so repeat calls return the stored path
        ' without calling kernel32 again.
        If m_exeName = "" Then
            Dim lpFileName As String
            Dim nbrCharacters As Integer
            Dim hModule As IntPtr
            Dim lpModuleName As String

            lpModuleName = "Outlook.exe" ' Interesting fact: On Windows 7, BackStage View calls itself Outlook.exe but has a process name of outlook.exe.disolve
            ' Gets the handle of the Outlook.exe module loaded in the current process.
            hModule = GetModuleHandle(lpModuleName)
            ' The buffer is 255 null characters. GetModuleFileName writes the path into it and
            ' returns how many characters it copied, and Left trims off the unused padding.
            lpFileName = New String(Chr(0), 255)
            nbrCharacters = GetModuleFileName(hModule, lpFileName, 255)
            m_exeName = Left(lpFileName, nbrCharacters)
        End If
        Return m_exeName
' On error, the message is shown and the error cleared. The Return above is never reached, so the
' function returns Nothing.
L0:
        Dim message As String
        message = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, MsgBoxStyle.OkOnly, "ElnetoSoftware.GetEXEPathAndName")
        Err.Clear()
    End Function
    Private Sub DateToSystemTime(ByVal theDate As Date, ByRef theSystemTime As SYSTEMTIME)
        ' Take care in using this function, it doesn't fill in the entire SYSTEMTIME structure.  Only the 1-6 values.
        theSystemTime.wYear = Year(theDate)
        theSystemTime.wMonth = Month(theDate)
        theSystemTime.wDay = DateAndTime.Day(theDate)
        theSystemTime.wHour = Hour(theDate)
        theSystemTime.wMinute = Minute(theDate)
        theSystemTime.wSecond = Second(theDate)
    End Sub
    Private Sub SystemTimeToDate(ByRef theSystemTime As SYSTEMTIME, ByRef theDate As Date)
        ' Raises an exception if the fields do not form a valid date.
        theDate = New Date(theSystemTime.wYear, theSystemTime.wMonth, theSystemTime.wDay, theSystemTime.wHour, theSystemTime.wMinute, theSystemTime.wSecond)
    End Sub
    ''' <summary>
    ''' The date goes to a SYSTEMTIME, then to a FILETIME read as local time, is shifted to UTC, and
    ''' is turned back into a Date. For example, 14:30 local in a zone at UTC+2 gives 12:30. The
    ''' return values of the API calls are not checked.
    ''' </summary>
    Public Function LocalTimeToUTC(ByVal theDate As Date) As Date
        Dim theSystemTime As SYSTEMTIME
        DateToSystemTime(theDate, theSystemTime)
        Dim myFileTime As FILETIME
        Call SystemTimeToFileTime(theSystemTime, myFileTime)
        Dim myUTCFileTime As FILETIME
        Call LocalFileTimeToFileTime(myFileTime, myUTCFileTime)
        Call FileTimeToSystemTime(myUTCFileTime, theSystemTime)
        Dim theUTCDate As Date
        Call SystemTimeToDate(theSystemTime, theUTCDate)
        LocalTimeToUTC = theUTCDate
    End Function
    ''' <summary>
    ''' Mirrors LocalTimeToUTC in the other direction. For example, 12:30 UTC in a zone at UTC+2
    ''' gives 14:30 local.
    ''' </summary>
    Public Function UTCToLocalTime(ByVal theDate As Date) As Date
        Dim theSystemTime As SYSTEMTIME
        DateToSystemTime(theDate, theSystemTime)
        Dim myLocalFileTime As FILETIME
        Dim myFileTime As FILETIME
        Call SystemTimeToFileTime(theSystemTime, myFileTime)
        Call FileTimeToLocalFileTime(myFileTime, myLocalFileTime)
        Call FileTimeToSystemTime(myLocalFileTime, theSystemTime)
        Dim theLocalDate As Date
        Call SystemTimeToDate(theSystemTime, theLocalDate)
        UTCToLocalTime = theLocalDate
    End Function

    ''' <summary>
    ''' Runs on every add, remove, replace or reset of the subscriber list. All four references are
    ''' assigned again each time, so the form always holds the current collection instances.
    ''' DoEvents then lets pending window messages run, including the form's redraw.
    ''' </summary>
    Private Sub m_listOfSubscribers_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles m_listOfSubscribers.CollectionChanged
        If m_frmQueueDisplay IsNot Nothing Then
            m_frmQueueDisplay.ListOfSubscribers = m_listOfSubscribers
            m_frmQueueDisplay.ListOfQueuedEvents = m_listOfQueuedEvents
            m_frmQueueDisplay.ListOfQueuedHistory = m_listOfQueuedHistory
            m_frmQueueDisplay.ListOfQueueProcessing = m_listOfQueueProcessing
            m_frmQueueDisplay.UpdateNeeded = True
            Application.DoEvents()
        End If
    End Sub

    Private Sub m_frmQueueDisplay_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_frmQueueDisplay.FormClosed
        ' The field is set to Nothing after Dispose, so the IsNot Nothing check in the collection
        ' handler stops it from updating a disposed form.
        m_frmQueueDisplay.Dispose()
        m_frmQueueDisplay = Nothing
    End Sub

    Public m_skipInspectorCheck As Boolean
End Module
