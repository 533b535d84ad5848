' Stand-in for the Redemption MAPI library (Interop.Redemption): a folder of the Outlook
' stand-in, its items (raising ItemAdd when a message arrives in the folder) and a message.
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Class RDOFolder2

        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_folder As Outlook.MAPIFolder

        Friend Sub New(ByVal session As RDOSession, ByVal theFolder As Outlook.MAPIFolder)
            m_session = session
            m_folder = theFolder
        End Sub

        Public ReadOnly Property FolderPath As String
            Get
                Return m_folder.FolderPath
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return m_folder.EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return m_folder.StoreID
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(m_session, m_folder.Items)
            End Get
        End Property

    End Class

    Public Class RDOItems

        Public Delegate Sub ItemAddEventHandler(ByVal Item As RDOMail)

        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_items As Outlook.Items
        Private m_itemAddHandlers As ItemAddEventHandler

        Friend Sub New(ByVal session As RDOSession, ByVal theItems As Outlook.Items)
            m_session = session
            m_items = theItems
        End Sub

        ''' <summary>A message arrived in the folder; the host's items are watched while a handler is attached.</summary>
        Public Custom Event ItemAdd As ItemAddEventHandler
            AddHandler(value As ItemAddEventHandler)
                If m_itemAddHandlers Is Nothing Then AddHandler m_items.ItemAdd, AddressOf Items_ItemAdd
                m_itemAddHandlers = CType([Delegate].Combine(m_itemAddHandlers, value), ItemAddEventHandler)
            End AddHandler
            RemoveHandler(value As ItemAddEventHandler)
                m_itemAddHandlers = CType([Delegate].Remove(m_itemAddHandlers, value), ItemAddEventHandler)
                If m_itemAddHandlers Is Nothing Then RemoveHandler m_items.ItemAdd, AddressOf Items_ItemAdd
            End RemoveHandler
            RaiseEvent(Item As RDOMail)
                If m_itemAddHandlers IsNot Nothing Then m_itemAddHandlers.Invoke(Item)
            End RaiseEvent
        End Event

        Private Sub Items_ItemAdd(ByVal Item As Object)
            RaiseEvent ItemAdd(New RDOMail(m_session, CType(Item, Outlook.OutlookItem)))
        End Sub

    End Class

    Public Class RDOMail

        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_item As Outlook.OutlookItem

        Friend Sub New(ByVal session As RDOSession, ByVal theItem As Outlook.OutlookItem)
            m_session = session
            m_item = theItem
        End Sub

        Public ReadOnly Property EntryID As String
            Get
                Return m_item.EntryID
            End Get
        End Property

        ''' <summary>The folder that holds the message.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return New RDOFolder2(m_session, CType(m_item.Parent, Outlook.MAPIFolder))
            End Get
        End Property

    End Class

End Namespace
