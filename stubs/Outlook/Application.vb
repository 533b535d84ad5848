' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the Application and its
' MAPI session (NameSpace), working on the stand-in's own data: one profile with one default store
' and one account whose name and address are settings of the stand-in (see Host.vb).
Imports System.Collections.Generic
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' The application's methods and data; its events are on Application, since a VB class cannot
    ''' hold an event and a method of one name (Quit). Call Quit through this type:
    ''' CType(app, _Application).Quit().
    ''' </summary>
    Public MustInherit Class _Application
        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_explorers As Explorers
        Private ReadOnly m_inspectors As Inspectors
        Private ReadOnly m_comAddIns As New COMAddIns()
        Private m_activeWindow As Object

        ''' <summary>What the host runs when Quit is called (closing the windows, then the add-ins).</summary>
        Friend QuitRequested As Action

        Protected Sub New(profileName As String, accountDisplayName As String, accountAddress As String)
            m_session = New [NameSpace](Me, profileName, accountDisplayName, accountAddress)
            m_explorers = New Explorers(Me)
            m_inspectors = New Inspectors(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return CType(Me, Application)
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olApplication
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return "Outlook"
            End Get
        End Property

        ''' <summary>The stand-in's own assembly version (the Outlook release it stands in for).</summary>
        Public ReadOnly Property Version As String
            Get
                ' Like the existing Version summary, this does not match what Outlook reports.
                Return GetType(Application).Assembly.GetName().Version.ToString()
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unknown namespace " & Type)
            Return m_session
        End Function

        Public ReadOnly Property Explorers As Explorers
            Get
                Return m_explorers
            End Get
        End Property

        Public ReadOnly Property Inspectors As Inspectors
            Get
                Return m_inspectors
            End Get
        End Property

        Public ReadOnly Property COMAddIns As COMAddIns
            Get
                Return m_comAddIns
            End Get
        End Property

        ''' <summary>Add-ins run inside the host's own process, so their calls are trusted.</summary>
        Public ReadOnly Property IsTrusted As Boolean
            Get
                ' This is a fixed True for every caller. Outlook answers False for a caller it
                ' does not trust.
                Return True
            End Get
        End Property

        Public Function ActiveExplorer() As Explorer
            If TypeOf m_activeWindow Is Explorer Then Return m_activeWindow
            If m_explorers.Count = 0 Then Return Nothing
            Return m_explorers.Item(m_explorers.Count)
        End Function

        ''' <summary>The active inspector, typed so that its Close method can be called.</summary>
        Public Function ActiveInspector() As _Inspector
            If TypeOf m_activeWindow Is Inspector Then Return m_activeWindow
            If m_inspectors.Count = 0 Then Return Nothing
            Return m_inspectors.Item(m_inspectors.Count)
        End Function

        ''' <summary>The window last activated that is still open: an Inspector or an Explorer.</summary>
        Public Function ActiveWindow() As Object
            If m_activeWindow IsNot Nothing Then Return m_activeWindow
            If m_inspectors.Count > 0 Then Return m_inspectors.Item(m_inspectors.Count)
            Return ActiveExplorer()
        End Function

        Public Function CreateItem(ItemType As OlItemType) As Object
            Dim item As OutlookItem
            Select Case ItemType
                Case OlItemType.olMailItem : item = New MailItem()
                Case OlItemType.olPostItem : item = New PostItem()
                Case OlItemType.olAppointmentItem : item = New AppointmentItem()
                Case OlItemType.olContactItem : item = New ContactItem()
                Case OlItemType.olDistributionListItem : item = New DistListItem()
                Case OlItemType.olTaskItem : item = New TaskItem()
                ' Journal and note items throw here, although Outlook's CreateItem also creates
                ' them.
                Case Else : Throw New ArgumentException("The stand-in creates no item of type " & ItemType.ToString())
            End Select
            item.Attach(Me, m_session.DefaultFolderFor(ItemType))
            OnItemLoad(item)
            Return item
        End Function

        ''' <summary>Closes the windows and ends the session, as the host's quit command does.</summary>
        Public Sub Quit()
            ' With no QuitRequested set, Quit does nothing in this stub, whereas Outlook shuts
            ' itself down.
            If QuitRequested IsNot Nothing Then QuitRequested()
        End Sub

        Friend Sub SetActiveWindow(window As Object)
            m_activeWindow = window
        End Sub

        Friend Sub WindowClosed(window As Object)
            If m_activeWindow Is window Then m_activeWindow = Nothing
        End Sub

        Friend MustOverride Sub OnStartup()
        Friend MustOverride Sub OnMAPILogonComplete()
        Friend MustOverride Sub OnQuit()
        Friend MustOverride Sub OnItemLoad(item As Object)
        Friend MustOverride Sub OnReminder(item As Object)
        ''' <summary>Raises ItemSend and answers whether a handler cancelled the send.</summary>
        Friend MustOverride Function OnItemSend(item As Object) As Boolean
    End Class

    ''' <summary>The Outlook application, with the events add-ins handle.</summary>
    Public Class Application
        Inherits _Application

        Public Event Startup()
        Public Event MAPILogonComplete()
        Public Shadows Event Quit()
        Public Event ItemLoad(Item As Object)
        Public Event ItemSend(Item As Object, ByRef Cancel As Boolean)
        Public Event Reminder(Item As Object)

        Public Sub New(profileName As String, accountDisplayName As String, accountAddress As String)
            MyBase.New(profileName, accountDisplayName, accountAddress)
        End Sub

        Friend Overrides Sub OnStartup()
            RaiseEvent Startup()
        End Sub

        Friend Overrides Sub OnMAPILogonComplete()
            RaiseEvent MAPILogonComplete()
        End Sub

        Friend Overrides Sub OnQuit()
            RaiseEvent Quit()
        End Sub

        Friend Overrides Sub OnItemLoad(item As Object)
            RaiseEvent ItemLoad(item)
        End Sub

        Friend Overrides Sub OnReminder(item As Object)
            RaiseEvent Reminder(item)
        End Sub

        Friend Overrides Function OnItemSend(item As Object) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent ItemSend(item, cancel)
            Return cancel
        End Function
    End Class

    ''' <summary>The MAPI session: the profile, its store and account.</summary>
    Public Class [NameSpace]
        Private ReadOnly m_application As Application
        Private ReadOnly m_stores As New Stores()
        Private ReadOnly m_folders As Folders
        Private ReadOnly m_accounts As New Accounts()
        Private ReadOnly m_profileName As String
        Private m_loggedOn As Boolean = True

        Friend Sub New(application As Application, profileName As String, accountDisplayName As String, accountAddress As String)
            m_application = application
            m_profileName = profileName
            m_folders = New Folders(Me)
            Dim account As New Account(Me, accountDisplayName, accountAddress)
            m_accounts.Add(account)
            Dim store As New Store(Me, accountAddress)
            m_stores.Add(store)
            m_folders.Insert(store.GetRootFolder())
            account.DeliveryStore = store
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olNamespace
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return "MAPI"
            End Get
        End Property

        Public ReadOnly Property CurrentProfileName As String
            Get
                Return m_profileName
            End Get
        End Property

        ''' <summary>The session's MAPI object, from which a Redemption session works on the same data.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                ' This gives the NameSpace object itself, not the MAPI session interface that
                ' Outlook returns.
                Return Me
            End Get
        End Property

        ''' <summary>The stand-in's one account is a plain internet account.</summary>
        Public ReadOnly Property ExchangeConnectionMode As OlExchangeConnectionMode
            Get
                Return OlExchangeConnectionMode.olNoExchange
            End Get
        End Property

        Public ReadOnly Property Offline As Boolean
            Get
                Return Not m_loggedOn
            End Get
        End Property

        Public ReadOnly Property Accounts As Accounts
            Get
                Return m_accounts
            End Get
        End Property

        Public ReadOnly Property CurrentUser As Recipient
            Get
                Dim account = m_accounts.Item(1)
                Return New Recipient(account.DisplayName, account.SmtpAddress)
            End Get
        End Property

        Public ReadOnly Property Stores As Stores
            Get
                Return m_stores
            End Get
        End Property

        Public ReadOnly Property DefaultStore As Store
            Get
                Return m_stores.Item(1)
            End Get
        End Property

        ''' <summary>The root folders of the stores.</summary>
        Public ReadOnly Property Folders As Folders
            Get
                Return m_folders
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return DefaultStore.GetDefaultFolder(FolderType)
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
            For Each store As Store In m_stores.All
                If EntryIDStore Is Nothing OrElse CStr(EntryIDStore) = "" OrElse CompareEntryIDs(store.StoreID, CStr(EntryIDStore)) Then
                    Dim found = store.FindFolder(EntryIDFolder)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Throw New ArgumentException("No folder with the entry ID " & EntryIDFolder)
        End Function

        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            For Each store As Store In m_stores.All
                If EntryIDStore Is Nothing OrElse CStr(EntryIDStore) = "" OrElse CompareEntryIDs(store.StoreID, CStr(EntryIDStore)) Then
                    Dim found = store.FindItem(EntryIDItem)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Throw New ArgumentException("No item with the entry ID " & EntryIDItem)
        End Function

        Public Function CompareEntryIDs(FirstEntryID As String, SecondEntryID As String) As Boolean
            ' The two ID strings are compared ignoring case. Outlook asks MAPI instead, which can
            ' match two different strings that name the same object.
            Return String.Equals(FirstEntryID, SecondEntryID, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Sub Logon(Optional Profile As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing)
            ' Profile, Password, ShowDialog and NewSession are all ignored. Logon only clears the
            ' offline state that Logoff sets.
            m_loggedOn = True
        End Sub

        Public Sub Logoff()
            m_loggedOn = False
        End Sub

        ''' <summary>The folder where a new item of the type is saved.</summary>
        Friend Function DefaultFolderFor(itemType As OlItemType) As MAPIFolder
            Select Case itemType
                Case OlItemType.olAppointmentItem : Return GetDefaultFolder(OlDefaultFolders.olFolderCalendar)
                Case OlItemType.olContactItem, OlItemType.olDistributionListItem : Return GetDefaultFolder(OlDefaultFolders.olFolderContacts)
                Case OlItemType.olTaskItem : Return GetDefaultFolder(OlDefaultFolders.olFolderTasks)
                Case OlItemType.olPostItem : Return GetDefaultFolder(OlDefaultFolders.olFolderInbox)
                Case Else : Return GetDefaultFolder(OlDefaultFolders.olFolderDrafts)
            End Select
        End Function

        ''' <summary>Sends what waits in the Outbox: each mail goes to Sent Items, or is dropped when DeleteAfterSubmit is set.</summary>
        Friend Sub SendOutbox()
            Dim outbox = GetDefaultFolder(OlDefaultFolders.olFolderOutbox)
            Dim sentItems = GetDefaultFolder(OlDefaultFolders.olFolderSentMail)
            For Each item As OutlookItem In outbox.Items.All.ToArray()
                Dim mail = TryCast(item, MailItem)
                If mail IsNot Nothing Then mail.MarkSent()
                If item.DeleteAfterSubmit Then
                    outbox.Items.Remove(item)
                Else
                    item.Move(sentItems)
                End If
            Next
        End Sub

        ''' <summary>A new entry ID, as MAPI gives one to each store, folder and saved item.</summary>
        Friend Shared Function NewEntryID() As String
            Return "00000000" & Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function
    End Class

    Public Class Accounts
        Inherits OutlookCollection(Of Account)

        Friend Sub Add(account As Account)
            m_list.Add(account)
        End Sub
    End Class

    ''' <summary>The profile's mail account (a plain SMTP/POP account of the stand-in).</summary>
    Public Class Account
        Friend Sub New(session As [NameSpace], displayName As String, smtpAddress As String)
            Me.Session = session
            Me.DisplayName = displayName
            Me.SmtpAddress = smtpAddress
            Me.UserName = displayName
        End Sub

        Public ReadOnly Property Session As [NameSpace]
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property SmtpAddress As String
        Public ReadOnly Property UserName As String
        Public Property DeliveryStore As Store
    End Class

End Namespace
