' Stand-in for the Redemption MAPI library (Interop.Redemption): the stores of the Outlook
' stand-in's profile. A store raises OnMessageCreatedEx when a message arrives in one of its
' folders (a delivery, a new saved item) and OnMessageMoved3 when a message it holds moves to
' another of its folders (a sent mail going from the Outbox to Sent Items).
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Class RDOStores

        Private ReadOnly m_session As RDOSession

        Friend Sub New(ByVal session As RDOSession)
            m_session = session
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_session.LoggedOnNamespace.Stores.Count
            End Get
        End Property

        ''' <summary>1-based, as Outlook's collections.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOStore
            Get
                Return RDOStore.FromOutlookStore(m_session, m_session.LoggedOnNamespace.Stores.Item(Index))
            End Get
        End Property

        Public ReadOnly Property DefaultStore As RDOStore
            Get
                Return RDOStore.FromOutlookStore(m_session, m_session.LoggedOnNamespace.DefaultStore)
            End Get
        End Property

    End Class

    Public Class RDOStore

        Public Delegate Sub OnMessageCreatedExEventHandler(ByVal EntryID As String, ByVal ParentEntryID As String)
        Public Delegate Sub OnMessageMoved3EventHandler(ByVal EntryID As String, ByVal OldParentEntryId As String, ByVal NewParentEntryID As String, ByVal OldEntryID As String)

        ''' <summary>Where a message of the store was last seen: its entry ID and its folder's.</summary>
        Private Structure MessagePlace
            Public EntryID As String
            Public ParentEntryID As String
        End Structure

        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_store As Outlook.Store
        Private m_createdHandlers As OnMessageCreatedExEventHandler
        Private m_movedHandlers As OnMessageMoved3EventHandler
        ' The host's item collections watched while a handler is attached, and where each message was.
        Private m_watchedItems As List(Of Outlook.Items)
        Private m_places As Dictionary(Of Object, MessagePlace)

        Friend Sub New(ByVal session As RDOSession, ByVal theStore As Outlook.Store)
            m_session = session
            m_store = theStore
        End Sub

        ''' <summary>The RDO store for an Outlook store: an Exchange mailbox gets its own type.</summary>
        Friend Shared Function FromOutlookStore(ByVal session As RDOSession, ByVal theStore As Outlook.Store) As RDOStore
            If KindOf(session, theStore) = TxStoreKind.skPstUnicode Then
                Return New RDOStore(session, theStore)
            End If
            Return New RDOExchangeMailboxStore(session, theStore)
        End Function

        ''' <summary>
        ''' Without Exchange every store of the profile is a data file; with it, the default store is
        ''' the user's mailbox and any other one a delegate's.
        ''' </summary>
        Private Shared Function KindOf(ByVal session As RDOSession, ByVal theStore As Outlook.Store) As TxStoreKind
            If Not session.UsesExchange Then Return TxStoreKind.skPstUnicode
            If IsDefaultStore(session, theStore) Then Return TxStoreKind.skPrimaryExchangeMailbox
            Return TxStoreKind.skDelegateExchangeMailbox
        End Function

        Private Shared Function IsDefaultStore(ByVal session As RDOSession, ByVal theStore As Outlook.Store) As Boolean
            Dim theNamespace As Outlook.NameSpace = session.LoggedOnNamespace
            Return theNamespace.CompareEntryIDs(theNamespace.DefaultStore.StoreID, theStore.StoreID)
        End Function

        Public Custom Event OnMessageCreatedEx As OnMessageCreatedExEventHandler
            AddHandler(value As OnMessageCreatedExEventHandler)
                StartWatching()
                m_createdHandlers = CType([Delegate].Combine(m_createdHandlers, value), OnMessageCreatedExEventHandler)
            End AddHandler
            RemoveHandler(value As OnMessageCreatedExEventHandler)
                m_createdHandlers = CType([Delegate].Remove(m_createdHandlers, value), OnMessageCreatedExEventHandler)
                StopWatchingWhenUnused()
            End RemoveHandler
            RaiseEvent(EntryID As String, ParentEntryID As String)
                If m_createdHandlers IsNot Nothing Then m_createdHandlers.Invoke(EntryID, ParentEntryID)
            End RaiseEvent
        End Event

        Public Custom Event OnMessageMoved3 As OnMessageMoved3EventHandler
            AddHandler(value As OnMessageMoved3EventHandler)
                StartWatching()
                m_movedHandlers = CType([Delegate].Combine(m_movedHandlers, value), OnMessageMoved3EventHandler)
            End AddHandler
            RemoveHandler(value As OnMessageMoved3EventHandler)
                m_movedHandlers = CType([Delegate].Remove(m_movedHandlers, value), OnMessageMoved3EventHandler)
                StopWatchingWhenUnused()
            End RemoveHandler
            RaiseEvent(EntryID As String, OldParentEntryId As String, NewParentEntryID As String, OldEntryID As String)
                If m_movedHandlers IsNot Nothing Then m_movedHandlers.Invoke(EntryID, OldParentEntryId, NewParentEntryID, OldEntryID)
            End RaiseEvent
        End Event

        Public ReadOnly Property Name As String
            Get
                Return m_store.DisplayName
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return m_store.StoreID
            End Get
        End Property

        Public ReadOnly Property StoreKind As TxStoreKind
            Get
                Return KindOf(m_session, m_store)
            End Get
        End Property

        Public ReadOnly Property [Default] As Boolean
            Get
                Return IsDefaultStore(m_session, m_store)
            End Get
        End Property

        ''' <summary>The account whose mail is delivered to this store, or Nothing.</summary>
        Public ReadOnly Property StoreAccount As RDOAccount
            Get
                Dim theAccount As Outlook.Account = m_session.AccountOfStore(m_store)
                If theAccount Is Nothing Then Return Nothing
                Return RDOAccount.FromOutlookAccount(m_session, theAccount)
            End Get
        End Property

        Public ReadOnly Property IPMRootFolder As RDOFolder2
            Get
                Return New RDOFolder2(m_session, m_store.GetRootFolder())
            End Get
        End Property

        Public ReadOnly Property Session As RDOSession
            Get
                Return m_session
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder2
            Return New RDOFolder2(m_session, m_store.GetDefaultFolder(CType(FolderType, Outlook.OlDefaultFolders)))
        End Function

        ''' <summary>On the first handler: note every message of the store and watch the items of each of its folders.</summary>
        Private Sub StartWatching()
            If m_watchedItems IsNot Nothing Then Exit Sub
            m_watchedItems = New List(Of Outlook.Items)
            m_places = New Dictionary(Of Object, MessagePlace)
            WatchFolder(m_store.GetRootFolder())
        End Sub

        Private Sub WatchFolder(ByVal theFolder As Outlook.MAPIFolder)
            Dim theItems As Outlook.Items = theFolder.Items
            For i As Integer = 1 To theItems.Count
                NotePlace(theItems.Item(i), theFolder)
            Next
            AddHandler theItems.ItemAdd, AddressOf Items_ItemAdd
            m_watchedItems.Add(theItems)
            For i As Integer = 1 To theFolder.Folders.Count
                WatchFolder(theFolder.Folders.Item(i))
            Next
        End Sub

        Private Sub StopWatchingWhenUnused()
            If m_createdHandlers IsNot Nothing OrElse m_movedHandlers IsNot Nothing Then Exit Sub
            If m_watchedItems Is Nothing Then Exit Sub
            For Each theItems As Outlook.Items In m_watchedItems
                RemoveHandler theItems.ItemAdd, AddressOf Items_ItemAdd
            Next
            m_watchedItems = Nothing
            m_places = Nothing
        End Sub

        Private Sub NotePlace(ByVal theItem As Object, ByVal theFolder As Outlook.MAPIFolder)
            Dim place As MessagePlace
            place.EntryID = CType(theItem, Outlook.OutlookItem).EntryID
            place.ParentEntryID = theFolder.EntryID
            m_places(theItem) = place
        End Sub

        ''' <summary>
        ''' A message added to a folder of the store: moved when it was last seen in another of its
        ''' folders (the host gives a moved item a new entry ID), created otherwise.
        ''' </summary>
        Private Sub Items_ItemAdd(ByVal Item As Object)
            Dim theFolder As Outlook.MAPIFolder = CType(CType(Item, Outlook.OutlookItem).Parent, Outlook.MAPIFolder)
            Dim before As MessagePlace
            Dim wasHere As Boolean = m_places.TryGetValue(Item, before)
            NotePlace(Item, theFolder)
            Dim after As MessagePlace = m_places(Item)
            If wasHere AndAlso Not m_session.LoggedOnNamespace.CompareEntryIDs(before.ParentEntryID, after.ParentEntryID) Then
                RaiseEvent OnMessageMoved3(after.EntryID, before.ParentEntryID, after.ParentEntryID, before.EntryID)
            Else
                RaiseEvent OnMessageCreatedEx(after.EntryID, after.ParentEntryID)
            End If
        End Sub

    End Class

    Public Class RDOExchangeMailboxStore
        Inherits RDOStore

        Friend Sub New(ByVal session As RDOSession, ByVal theStore As Outlook.Store)
            MyBase.New(session, theStore)
        End Sub

        ''' <summary>The Exchange server of the profile, as Outlook's session names it.</summary>
        Public ReadOnly Property ServerName As String
            Get
                Dim theNamespace As Object = Session.LoggedOnNamespace
                Return CStr(theNamespace.ExchangeMailboxServerName)
            End Get
        End Property

        Public ReadOnly Property ServerVersion As String
            Get
                Dim theNamespace As Object = Session.LoggedOnNamespace
                Return CStr(theNamespace.ExchangeMailboxServerVersion)
            End Get
        End Property

        ''' <summary>Whether Outlook keeps a local copy of the mailbox (a cached Exchange mode).</summary>
        Public ReadOnly Property IsCached As Boolean
            Get
                Select Case Session.LoggedOnNamespace.ExchangeConnectionMode
                    Case Outlook.OlExchangeConnectionMode.olCachedOffline,
                         Outlook.OlExchangeConnectionMode.olCachedDisconnected,
                         Outlook.OlExchangeConnectionMode.olCachedConnectedHeaders,
                         Outlook.OlExchangeConnectionMode.olCachedConnectedDrizzle,
                         Outlook.OlExchangeConnectionMode.olCachedConnectedFull
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>The user of the account whose mail comes to this mailbox, or Nothing.</summary>
        Public ReadOnly Property Owner As RDOAddressEntry
            Get
                Dim theAccount As RDOAccount = StoreAccount
                If theAccount Is Nothing Then Return Nothing
                Return theAccount.CurrentUser
            End Get
        End Property

    End Class

    Public Class RDOEASStore
        Inherits RDOStore

        Friend Sub New(ByVal session As RDOSession, ByVal theStore As Outlook.Store)
            MyBase.New(session, theStore)
        End Sub

        ''' <summary>The user of the account whose mail comes to this store, or Nothing.</summary>
        Public ReadOnly Property Owner As RDOAddressEntry
            Get
                Dim theAccount As RDOAccount = StoreAccount
                If theAccount Is Nothing Then Return Nothing
                Return theAccount.CurrentUser
            End Get
        End Property

    End Class

End Namespace
