' Carries one pending mail event between being queued and being dispatched to a module. It holds
' the mail item, event selector, subject, received time, status, target module name and API,
' folder IDs and a GUID for the email. Every member is a plain get/set property with no checks, so
' callers decide what each value means. The ProgId attribute gives the class a fixed COM name.
#Region "Imports"
Imports System.Runtime.InteropServices
#End Region

<ProgId("CQueuedEvent_NET.CQueuedEvent")>
Public Class CQueuedEvent
    Private m_myItem As Object
    Private m_myFolderEntryId As String
    Private m_myEventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType
    ''' <summary>
    ''' The received time is kept as text: the setter formats the Date with CStr and the getter
    ''' parses it back with CDate, both in the current culture. Fractional seconds are therefore
    ''' lost in the round trip.
    ''' </summary>
    Private m_ReceivedTime As String
    Private m_Status As String
    Private m_Subject As String
    Private m_theModuleName As String
    ''' <summary>
    ''' The flag is only stored here; nothing in this class acts on it.
    ''' </summary>
    Private m_Cancel As Boolean

    'Added 01072013
    Private m_folderEntryId As String
    Private m_folderStoreId As String
    Private m_moduleAPI As ElnetoInterfaceEngine.IModuleAPI
    Private m_GUID As Guid

    Private Sub Class_Terminate_Renamed()
        m_myItem = Nothing
    End Sub

    Public Property MyItem() As Object
        Get
            Return m_myItem
        End Get
        Set(ByVal Value As Object)
            m_myItem = Value
        End Set
    End Property

    ''' <summary>
    ''' This property and folderEntryId have separate backing fields, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Property MyFolderEntryId() As String
        Get
            Return m_myFolderEntryId
        End Get
        Set(ByVal Value As String)
            m_myFolderEntryId = Value
        End Set
    End Property

    Public Property MyEventSelector() As ElnetoInterfaceEngine.EventSelectors.EventSelectorType
        Get
            Return m_myEventSelector
        End Get
        Set(ByVal Value As ElnetoInterfaceEngine.EventSelectors.EventSelectorType)
            m_myEventSelector = Value
        End Set
    End Property

    Public Property ReceivedTime() As Date
        Get
            Return CDate(m_ReceivedTime)
        End Get
        Set(ByVal Value As Date)
            m_ReceivedTime = CStr(Value)
        End Set
    End Property

    Public Property Status() As String
        Get
            Return m_Status
        End Get
        Set(ByVal Value As String)
            m_Status = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

    Public Property theModuleName() As String
        Get
            Return m_theModuleName
        End Get
        Set(ByVal Value As String)
            m_theModuleName = Value
        End Set
    End Property

    Public Property Cancel() As Boolean
        Get
            Return m_Cancel
        End Get
        Set(ByVal Value As Boolean)
            m_Cancel = Value
        End Set
    End Property

    Public Property folderEntryId() As String
        Get
            Return m_folderEntryId
        End Get
        Set(ByVal Value As String)
            m_folderEntryId = Value
        End Set
    End Property

    Public Property folderStoreId() As String
        Get
            Return m_folderStoreId
        End Get
        Set(ByVal Value As String)
            m_folderStoreId = Value
        End Set
    End Property

    Public Property moduleAPI() As ElnetoInterfaceEngine.IModuleAPI
        Get
            Return m_moduleAPI
        End Get
        Set(ByVal Value As ElnetoInterfaceEngine.IModuleAPI)
            m_moduleAPI = Value
        End Set
    End Property

    Public Property EmailGUID() As Guid
        Get
            Return m_GUID
        End Get
        Set(ByVal Value As Guid)
            m_GUID = Value
        End Set
    End Property
End Class
