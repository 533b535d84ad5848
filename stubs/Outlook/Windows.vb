' Stand-in for the Outlook object model's windows (Microsoft.Office.Interop.Outlook): explorers
' (folder windows) and inspectors (item windows) with their command bars and events.
Imports System.Collections.Generic
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Public Class Explorers
        Inherits OutlookCollection(Of Explorer)

        Public Event NewExplorer(Explorer As Explorer)

        Private ReadOnly m_application As Application

        Friend Sub New(application As Application)
            m_application = application
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        ''' <summary>A new explorer on the folder; it opens with Display.</summary>
        Public Function Add(Folder As MAPIFolder) As Explorer
            ' Outlook's Explorers.Add also takes a DisplayMode argument, which this stub lacks.
            Return New Explorer(m_application, Folder)
        End Function

        ''' <summary>NewExplorer is raised for a window opened later, not for the one Outlook opens with.</summary>
        Friend Sub Opened(explorer As Explorer, Optional raiseNewExplorer As Boolean = True)
            m_list.Add(explorer)
            If raiseNewExplorer Then RaiseEvent NewExplorer(explorer)
        End Sub

        Friend Sub Closed(explorer As Explorer)
            m_list.Remove(explorer)
        End Sub
    End Class

    ''' <summary>
    ''' A folder window, with the Standard bar and the Menu Bar of Outlook's explorer. Its methods
    ''' are here; its events are on Explorer, since a VB class cannot hold an event and a method
    ''' of one name (Close).
    ''' </summary>
    Public MustInherit Class _Explorer
        Private ReadOnly m_application As Application
        Private ReadOnly m_commandBars As CommandBars
        Private m_currentFolder As MAPIFolder

        Friend Sub New(application As Application, folder As MAPIFolder)
            m_application = application
            m_currentFolder = folder
            m_commandBars = New CommandBars(Me)
            Dim standard = m_commandBars.Add("Standard")
            AddBuiltInButton(standard, 354, "&Reply", Sub() ReplyToSelection(ReplyKind.Reply))
            AddBuiltInButton(standard, 355, "Reply to A&ll", Sub() ReplyToSelection(ReplyKind.ReplyAll))
            AddBuiltInButton(standard, 356, "For&ward", Sub() ReplyToSelection(ReplyKind.Forward))
            AddBuiltInButton(standard, 5488, "Send/Re&ceive", Sub() m_application.Session.SendOutbox())
            Dim menuBar = m_commandBars.Add("Menu Bar")
            AddBuiltInPopup(menuBar, 30007, "&Tools")
            Dim actions = AddBuiltInPopup(menuBar, 30131, "&Actions")
            AddBuiltInButton(actions.CommandBar, 354, "&Reply", Sub() ReplyToSelection(ReplyKind.Reply))
            AddBuiltInButton(actions.CommandBar, 355, "Reply to A&ll", Sub() ReplyToSelection(ReplyKind.ReplyAll))
            AddBuiltInButton(actions.CommandBar, 356, "For&ward", Sub() ReplyToSelection(ReplyKind.Forward))
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_application.Session
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olExplorer
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return m_currentFolder.Name & " - Outlook"
            End Get
        End Property

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return m_commandBars
            End Get
        End Property

        ''' <summary>Setting it shows the folder and raises FolderSwitch.</summary>
        Public Property CurrentFolder As MAPIFolder
            Get
                Return m_currentFolder
            End Get
            Set(value As MAPIFolder)
                m_currentFolder = value
                OnFolderSwitch()
            End Set
        End Property

        ''' <summary>The item the built-in Reply, Reply to All and Forward act on: the newest of the current folder.</summary>
        Public ReadOnly Property Selection As Object
            Get
                ' In Outlook, Selection is a Selection collection of the items the user has
                ' selected; here it is a single object, not a collection.
                Return m_currentFolder.Items.Newest()
            End Get
        End Property

        Public Sub Display()
            If Not m_application.Explorers.All.Contains(Me) Then m_application.Explorers.Opened(Me)
            Activate()
        End Sub

        Public Sub Activate()
            m_application.SetActiveWindow(Me)
        End Sub

        ''' <summary>Opens the window Outlook starts with, before any add-in is connected.</summary>
        Friend Sub DisplayAtStart()
            m_application.Explorers.Opened(Me, False)
            Activate()
        End Sub

        ''' <summary>Raises Close, then the window is gone.</summary>
        Public Sub Close()
            OnClose()
            m_application.Explorers.Closed(Me)
            m_application.WindowClosed(Me)
        End Sub

        Friend MustOverride Sub OnFolderSwitch()
        Friend MustOverride Sub OnClose()

        Private Sub ReplyToSelection(kind As ReplyKind)
            Dim mail = TryCast(Selection, MailItem)
            If mail IsNot Nothing Then mail.Respond(kind).Display()
        End Sub

        Friend Shared Function AddBuiltInButton(bar As CommandBar, id As Integer, caption As String, action As Action) As CommandBarButton
            Dim button As New CommandBarButton()
            button.Id = id
            button.Caption = caption
            button.BuiltIn = True
            button.DefaultAction = action
            bar.Controls.Insert(button, bar.Controls.Count)
            Return button
        End Function

        Friend Shared Function AddBuiltInPopup(bar As CommandBar, id As Integer, caption As String) As CommandBarPopup
            Dim popup As New CommandBarPopup()
            popup.Id = id
            popup.Caption = caption
            popup.BuiltIn = True
            bar.Controls.Insert(popup, bar.Controls.Count)
            Return popup
        End Function
    End Class

    ''' <summary>
    ''' Only FolderSwitch and Close are raised here; Outlook's Explorer also raises events such as
    ''' Activate, Deactivate, SelectionChange and BeforeFolderSwitch.
    ''' </summary>
    Public Class Explorer
        Inherits _Explorer

        Public Event FolderSwitch()
        Public Shadows Event Close()

        Friend Sub New(application As Application, folder As MAPIFolder)
            MyBase.New(application, folder)
        End Sub

        Friend Overrides Sub OnFolderSwitch()
            RaiseEvent FolderSwitch()
        End Sub

        Friend Overrides Sub OnClose()
            RaiseEvent Close()
        End Sub
    End Class

    Public Class Inspectors
        Inherits OutlookCollection(Of Inspector)

        Public Event NewInspector(Inspector As Inspector)

        Private ReadOnly m_application As Application

        ''' <summary>What the host does when a window opens (its ribbon), before the window's Activate.</summary>
        Friend WindowOpening As Action(Of Object)

        Friend Sub New(application As Application)
            m_application = application
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        ''' <summary>Opens the item in a new inspector: NewInspector, the item's Open, the ribbon, Activate.</summary>
        Public Function Add(Item As Object) As Inspector
            Dim theItem = CType(Item, OutlookItem)
            If theItem.Inspector IsNot Nothing Then
                theItem.Inspector.Activate()
                Return theItem.Inspector
            End If
            Dim inspector As New Inspector(m_application, theItem)
            theItem.Inspector = inspector
            m_list.Add(inspector)
            RaiseEvent NewInspector(inspector)
            m_application.SetActiveWindow(inspector)
            Dim window As _Inspector = inspector
            If theItem.OnOpen() Then
                window.Close(OlInspectorClose.olDiscard)
                Return Nothing
            End If
            If WindowOpening IsNot Nothing Then WindowOpening(inspector)
            window.Activate()
            Return inspector
        End Function

        Friend Sub Closed(inspector As Inspector)
            m_list.Remove(inspector)
        End Sub
    End Class

    ''' <summary>
    ''' An item window, with the Standard bar (Save and Close) and the Menu Bar (&amp;Tools,
    ''' &amp;Actions). Its methods are here; its events are on Inspector, since a VB class cannot
    ''' hold an event and a method of one name (Activate, Close).
    ''' </summary>
    Public MustInherit Class _Inspector
        Private ReadOnly m_application As Application
        Private ReadOnly m_item As OutlookItem
        Private ReadOnly m_commandBars As CommandBars

        Friend Sub New(application As Application, item As OutlookItem)
            m_application = application
            m_item = item
            m_commandBars = New CommandBars(Me)
            Dim standard = m_commandBars.Add("Standard")
            Explorer.AddBuiltInButton(standard, 1975, "&Save and Close", Sub() Close(OlInspectorClose.olSave))
            Dim menuBar = m_commandBars.Add("Menu Bar")
            Explorer.AddBuiltInPopup(menuBar, 30007, "&Tools")
            Dim actions = Explorer.AddBuiltInPopup(menuBar, ActionsMenuId(item), "&Actions")
            Dim mail = TryCast(item, MailItem)
            If mail IsNot Nothing Then
                Explorer.AddBuiltInButton(actions.CommandBar, 354, "&Reply", Sub() mail.Respond(ReplyKind.Reply).Display())
                Explorer.AddBuiltInButton(actions.CommandBar, 355, "Reply to A&ll", Sub() mail.Respond(ReplyKind.ReplyAll).Display())
                Explorer.AddBuiltInButton(actions.CommandBar, 356, "For&ward", Sub() mail.Respond(ReplyKind.Forward).Display())
            End If
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_application.Session
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olInspector
            End Get
        End Property

        Public ReadOnly Property CurrentItem As Object
            Get
                Return m_item
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Dim subject = m_item.Subject
                If subject = "" Then subject = "Untitled"
                Return subject & " - " & m_item.Kind
            End Get
        End Property

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return m_commandBars
            End Get
        End Property

        ''' <summary>The stand-in has no Word editor: the editor follows the item's body format.</summary>
        Public ReadOnly Property EditorType As OlEditorType
            Get
                Select Case m_item.BodyFormat
                    Case OlBodyFormat.olFormatHTML : Return OlEditorType.olEditorHTML
                    Case OlBodyFormat.olFormatRichText : Return OlEditorType.olEditorRTF
                    Case Else : Return OlEditorType.olEditorText
                End Select
            End Get
        End Property

        ''' <summary>The ribbon type Outlook names for this window.</summary>
        Public ReadOnly Property RibbonID As String
            Get
                Return m_item.RibbonID
            End Get
        End Property

        ''' <summary>
        ''' Outlook's Inspector.Display takes an optional Modal argument, which this stub lacks;
        ''' here it only activates the window.
        ''' </summary>
        Public Sub Display()
            Activate()
        End Sub

        Public Sub Activate()
            m_application.SetActiveWindow(Me)
            OnActivate()
        End Sub

        ''' <summary>Saves or discards the item, raises the item's Close, then the inspector's Close.</summary>
        Public Sub Close(SaveMode As OlInspectorClose)
            If SaveMode = OlInspectorClose.olSave Then m_item.Save()
            m_item.OnClose()
            m_item.Inspector = Nothing
            OnClose()
            m_application.Inspectors.Closed(Me)
            m_application.WindowClosed(Me)
        End Sub

        Private Shared Function ActionsMenuId(item As OutlookItem) As Integer
            If TypeOf item Is AppointmentItem OrElse TypeOf item Is MeetingItem Then Return 30122
            If TypeOf item Is TaskItem Then Return 30127
            If TypeOf item Is ContactItem Then Return 30130
            If TypeOf item Is DistListItem Then Return 31149
            Return 30131
        End Function

        Friend MustOverride Sub OnActivate()
        Friend MustOverride Sub OnClose()
    End Class

    ''' <summary>
    ''' Only Activate and Close are raised here; Outlook's Inspector also raises events such as
    ''' Deactivate, BeforeMaximize and BeforeMinimize.
    ''' </summary>
    Public Class Inspector
        Inherits _Inspector

        Public Shadows Event Activate()
        Public Shadows Event Close()

        Friend Sub New(application As Application, item As OutlookItem)
            MyBase.New(application, item)
        End Sub

        Friend Overrides Sub OnActivate()
            RaiseEvent Activate()
        End Sub

        Friend Overrides Sub OnClose()
            RaiseEvent Close()
        End Sub
    End Class

End Namespace
