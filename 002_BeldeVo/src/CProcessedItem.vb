' Keeps the record of one mail event that has been handled: the event selector that fired, the
' module that handled it, and the item's subject and entry ID, along with the folder entry and
' store IDs. Instances are plain property bags. The processed-items list fills them in and later
' compares them field by field to spot repeats.
#Region "Imports"
Imports ElnetoInterfaceEngine.EventSelectors
#End Region

Public Class CProcessedItem
    Private m_eventType As EventSelectorType
    Private m_moduleName As String
    Private m_olItemSubject As String
    ''' <summary>
    ''' Compared against the current item's entry ID only when that ID is non-empty.
    ''' </summary>
    Private m_olItemEntryId As String
    ''' <summary>
    ''' Compared only for created, changed or moved events, and only when the caller passes a folder
    ''' entry ID.
    ''' </summary>
    Private m_olFolderEntryId As String
    Private m_olFolderStoreId As String

    Public Property eventType() As EventSelectorType
        Get
            Return m_eventType
        End Get
        Set(ByVal Value As EventSelectorType)
            m_eventType = Value
        End Set
    End Property

    Public Property moduleName() As String
        Get
            Return m_moduleName
        End Get
        Set(ByVal Value As String)
            m_moduleName = Value
        End Set
    End Property

    Public Property olItemEntryId() As String
        Get
            Return m_olItemEntryId
        End Get
        Set(ByVal Value As String)
            m_olItemEntryId = Value
        End Set
    End Property

    Public Property olItemSubject() As String
        Get
            Return m_olItemSubject
        End Get
        Set(ByVal Value As String)
            m_olItemSubject = Value
        End Set
    End Property

    Public Property olFolderEntryId() As String
        Get
            Return m_olFolderEntryId
        End Get
        Set(ByVal Value As String)
            m_olFolderEntryId = Value
        End Set
    End Property

    Public Property olFolderStoreId() As String
        Get
            Return m_olFolderStoreId
        End Get
        Set(ByVal Value As String)
            m_olFolderStoreId = Value
        End Set
    End Property
End Class
