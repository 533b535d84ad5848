' Stand-in for the Outlook object model's stores, folders and item collections
' (Microsoft.Office.Interop.Outlook), holding the stand-in's own data in memory.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Public Class Stores
        Inherits OutlookCollection(Of Store)

        Friend Sub Add(store As Store)
            m_list.Add(store)
        End Sub
    End Class

    ''' <summary>A message store (the profile's one data file) with Outlook's default folders.</summary>
    Public Class Store
        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_root As Folder
        Private ReadOnly m_defaultFolders As New Dictionary(Of OlDefaultFolders, Folder)
        Private ReadOnly m_rules As New Rules()

        Friend Sub New(session As [NameSpace], displayName As String)
            m_session = session
            Me.DisplayName = displayName
            Me.StoreID = [NameSpace].NewEntryID()
            m_root = New Folder(Me, session, displayName, OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderInbox, "Inbox", OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderSentMail, "Sent Items", OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderOutbox, "Outbox", OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderDrafts, "Drafts", OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderDeletedItems, "Deleted Items", OlItemType.olMailItem)
            AddDefaultFolder(OlDefaultFolders.olFolderCalendar, "Calendar", OlItemType.olAppointmentItem)
            AddDefaultFolder(OlDefaultFolders.olFolderContacts, "Contacts", OlItemType.olContactItem)
            AddDefaultFolder(OlDefaultFolders.olFolderTasks, "Tasks", OlItemType.olTaskItem)
        End Sub

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property StoreID As String

        Public Function GetRootFolder() As MAPIFolder
            Return m_root
        End Function

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            ' The constructor adds no Journal or Notes folder, so asking for either of those
            ' Outlook default folders throws here.
            If Not m_defaultFolders.ContainsKey(FolderType) Then Throw New ArgumentException("The store has no default folder " & FolderType.ToString())
            Return m_defaultFolders(FolderType)
        End Function

        Public Function GetRules() As Rules
            Return m_rules
        End Function

        Friend Function FindFolder(entryId As String, Optional under As MAPIFolder = Nothing) As MAPIFolder
            If under Is Nothing Then under = m_root
            If m_session.CompareEntryIDs(under.EntryID, entryId) Then Return under
            For Each child As MAPIFolder In under.Folders.All
                Dim found = FindFolder(entryId, child)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Friend Function FindItem(entryId As String, Optional under As MAPIFolder = Nothing) As OutlookItem
            If under Is Nothing Then under = m_root
            For Each item As OutlookItem In under.Items.All
                If m_session.CompareEntryIDs(item.EntryID, entryId) Then Return item
            Next
            For Each child As MAPIFolder In under.Folders.All
                Dim found = FindItem(entryId, child)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Sub AddDefaultFolder(type As OlDefaultFolders, name As String, itemType As OlItemType)
            Dim folder As New Folder(Me, m_root, name, itemType)
            m_root.Folders.Insert(folder)
            m_defaultFolders(type) = folder
        End Sub
    End Class

    ''' <summary>The store's rules; the stand-in's store has none.</summary>
    Public Class Rules
        Inherits OutlookCollection(Of Object)
    End Class

    Public Class MAPIFolder
        Private ReadOnly m_store As Store
        Private ReadOnly m_parent As Object
        Private ReadOnly m_folders As Folders
        Private ReadOnly m_items As Items

        Friend Sub New(store As Store, parent As Object, name As String, defaultItemType As OlItemType)
            m_store = store
            m_parent = parent
            Me.Name = name
            Me.DefaultItemType = defaultItemType
            Me.EntryID = [NameSpace].NewEntryID()
            m_folders = New Folders(Me)
            m_items = New Items(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property EntryID As String
        Public ReadOnly Property DefaultItemType As OlItemType

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olFolder
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return m_store.StoreID
            End Get
        End Property

        Public ReadOnly Property Store As Store
            Get
                Return m_store
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_store.Session
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return m_store.Session.Application
            End Get
        End Property

        ''' <summary>The folder that holds this one; the NameSpace for a store's root folder.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return m_parent
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return m_folders
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return m_items
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                Dim parentFolder = TryCast(m_parent, MAPIFolder)
                If parentFolder Is Nothing Then Return "\\" & Name
                Return parentFolder.FolderPath & "\" & Name
            End Get
        End Property

        Public ReadOnly Property UnReadItemCount As Integer
            Get
                Dim count As Integer = 0
                For Each item As OutlookItem In m_items.All
                    If item.UnRead Then count += 1
                Next
                Return count
            End Get
        End Property

        ''' <summary>Shows the folder in the active explorer.</summary>
        Public Sub Display()
            Dim explorer = Application.ActiveExplorer()
            ' Outlook opens a new Explorer on the folder. This stub only points the active
            ' explorer at it, and does nothing when no explorer is open.
            If explorer IsNot Nothing Then explorer.CurrentFolder = Me
        End Sub
    End Class

    ''' <summary>Every folder of the stand-in is a Folder.</summary>
    Public Class Folder
        Inherits MAPIFolder

        Friend Sub New(store As Store, parent As Object, name As String, defaultItemType As OlItemType)
            MyBase.New(store, parent, name, defaultItemType)
        End Sub
    End Class

    Public Class Folders
        Inherits OutlookCollection(Of MAPIFolder)

        Public Event FolderAdd(Folder As MAPIFolder)
        Public Event FolderChange(Folder As MAPIFolder)
        Public Event FolderRemove()

        Friend Sub New(parent As Object)
            MyBase.New(Function(f) f.Name, "folder")
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As Object

        Friend Sub Insert(folder As MAPIFolder)
            ' This adds the folder without raising FolderAdd. Outlook's public Folders.Add creates
            ' a folder and fires that event, but the stub has no such method.
            m_list.Add(folder)
        End Sub

        Friend Sub Changed(folder As MAPIFolder)
            RaiseEvent FolderChange(folder)
        End Sub
    End Class

    ''' <summary>The items of a folder (or the result of a Restrict on them).</summary>
    Public Class Items
        Inherits OutlookCollection(Of OutlookItem)

        Public Event ItemAdd(Item As Object)
        Public Event ItemChange(Item As Object)
        Public Event ItemRemove()

        Friend Sub New(parent As MAPIFolder)
            MyBase.New(Function(i) i.Subject, "item")
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As MAPIFolder

        ''' <summary>
        ''' The items that pass a filter of the form "[Property] op 'value'" (op one of =, &lt;&gt;,
        ''' &lt;, &lt;=, &gt;, &gt;=); the value is compared as a date when it reads as one.
        ''' </summary>
        Public Function Restrict(Filter As String) As Items
            Dim match = Regex.Match(Filter, "^\s*\[(?<name>[^\]]+)\]\s*(?<op><>|<=|>=|=|<|>)\s*'(?<value>[^']*)'\s*$")
            ' Only a single bracketed comparison is read. And/Or filters and @SQL= DASL filters,
            ' which Outlook's Restrict accepts, throw here.
            If Not match.Success Then Throw New ArgumentException("The stand-in cannot read the filter " & Filter)
            Dim result As New Items(Parent)
            Dim text = match.Groups("value").Value
            Dim asDate As Date
            Dim isDate = Date.TryParse(text, asDate)
            For Each theItem As OutlookItem In m_list
                Dim value As Object = CallByName(theItem, match.Groups("name").Value, CallType.Get)
                Dim order As Integer
                If isDate AndAlso TypeOf value Is Date Then
                    order = Date.Compare(CDate(value), asDate)
                Else
                    order = String.Compare(CStr(value), text, StringComparison.OrdinalIgnoreCase)
                End If
                Dim passes As Boolean
                Select Case match.Groups("op").Value
                    Case "=" : passes = order = 0
                    Case "<>" : passes = order <> 0
                    Case "<" : passes = order < 0
                    Case "<=" : passes = order <= 0
                    Case ">" : passes = order > 0
                    Case ">=" : passes = order >= 0
                End Select
                If passes Then result.m_list.Add(theItem)
            Next
            Return result
        End Function

        ''' <summary>The item received (or last changed) most recently.</summary>
        Friend Function Newest() As OutlookItem
            Dim result As OutlookItem = Nothing
            For Each theItem As OutlookItem In m_list
                If result Is Nothing OrElse theItem.ReceivedTime >= result.ReceivedTime Then result = theItem
            Next
            Return result
        End Function

        Friend Sub Add(theItem As OutlookItem)
            m_list.Add(theItem)
            RaiseEvent ItemAdd(theItem)
        End Sub

        Friend Sub Changed(theItem As OutlookItem)
            RaiseEvent ItemChange(theItem)
        End Sub

        Friend Sub Remove(theItem As OutlookItem)
            If m_list.Remove(theItem) Then RaiseEvent ItemRemove()
        End Sub
    End Class

End Namespace
