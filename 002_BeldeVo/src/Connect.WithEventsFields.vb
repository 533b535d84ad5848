' Declares the event-receiving fields of the Connect class: the Outlook application, explorers,
' inspectors, folders and items, Redemption store and item collections, a keyboard hook, two
' timers and Office command bar buttons. Each field is marked WithEvents, so any method of Connect
' whose Handles clause names the field receives that object's events once an object is stored in
' it. It stops receiving them when the field is cleared or given another object. Every field
' starts as Nothing, so no handler fires until an object is assigned. The order that matters is
' assignment first, events second.
Imports Microsoft.Office.Interop
Imports System.Threading.Thread
Imports System.Net.Mail
Imports ElnetoInterfaceEngine.CommonConversions
Imports ElnetoShared
Imports ElnetoShared.CRC
Imports ElnetoInterfaceEngine.CommonShared
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoTimers
Imports XDMessaging
Imports ElnetoEngineInterface
Imports ElnetoInterfaceEngine
Imports ElnetoShared.ClassCommonShared
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports HookLibrary
Imports HookLibrary.Keys
Imports Redemption


Partial Public Class Connect
#Region "Private Variables"
  ''' <summary>
  ''' A timer kept apart from m_timer so that a handler can name this one alone in its Handles
  ''' clause. A WithEvents field wires handlers only to the single object it holds at that moment.
  ''' </summary>
  Private WithEvents m_waitingOnItemLoadingTimer As ElnetoTimers.COutlookTimer
  ''' <summary>
  ''' The Application object is held in a field rather than a local. A COM wrapper reachable only
  ''' from a local can be garbage-collected, and the events it was delivering then stop without any
  ''' error.
  ''' </summary>
  Private WithEvents m_olApp As Microsoft.Office.Interop.Outlook.Application
  ''' <summary>
  ''' The Explorers collection raises NewExplorer when a new Outlook window opens and passes the new
  ''' Explorer as the argument. That argument is what can be stored in one of the z_explorer slots
  ''' below.
  ''' </summary>
  Private WithEvents m_olExplorers As Microsoft.Office.Interop.Outlook.Explorers
  ''' <summary>
  ''' Watches one Folders collection at a time for folder add, change and remove events. Storing a
  ''' different collection here moves the handlers to it and leaves the previous one unwatched.
  ''' </summary>
  Private WithEvents m_olFolders As Microsoft.Office.Interop.Outlook.Folders
  ''' <summary>
  ''' The Inspectors collection raises NewInspector when an item window opens, passing the new
  ''' Inspector. Like the Application field, it must stay referenced for the event to keep arriving.
  ''' </summary>
  Private WithEvents z_inspectors As Microsoft.Office.Interop.Outlook.Inspectors
  ''' <summary>
  ''' There is one field per Outlook item kind because the item interfaces share no common
  ''' event-bearing type, so a MailItem cannot be stored in an AppointmentItem field. Each field
  ''' watches at most one item at a time. Assigning another item of the same kind detaches the
  ''' handlers from the previous item.
  ''' </summary>
  Private WithEvents m_olMailItem As Microsoft.Office.Interop.Outlook.MailItem
  Private WithEvents m_olAppointmentItem As Microsoft.Office.Interop.Outlook.AppointmentItem
  Private WithEvents m_olMeetingItem As Microsoft.Office.Interop.Outlook.MeetingItem
  Private WithEvents m_olPostItem As Microsoft.Office.Interop.Outlook.PostItem
  Private WithEvents m_olContactItem As Microsoft.Office.Interop.Outlook.ContactItem
  Private WithEvents m_olDistListItem As Microsoft.Office.Interop.Outlook.DistListItem
  Private WithEvents m_olDocumentItem As Microsoft.Office.Interop.Outlook.DocumentItem
  Private WithEvents m_olTaskItem As Microsoft.Office.Interop.Outlook.TaskItem
  Private WithEvents m_olTaskRequestAcceptItem As Microsoft.Office.Interop.Outlook.TaskRequestAcceptItem
  Private WithEvents m_olTaskRequestDeclineItem As Microsoft.Office.Interop.Outlook.TaskRequestDeclineItem
  Private WithEvents m_olTaskRequestItem As Microsoft.Office.Interop.Outlook.TaskRequestItem
  Private WithEvents m_olTaskRequestUpdateItem As Microsoft.Office.Interop.Outlook.TaskRequestUpdateItem
  Private WithEvents m_olNoteItem As Microsoft.Office.Interop.Outlook.NoteItem
  Private WithEvents m_olJournalItem As Microsoft.Office.Interop.Outlook.JournalItem
  Private WithEvents m_olRemoteItem As Microsoft.Office.Interop.Outlook.RemoteItem
  Private WithEvents m_olReportItem As Microsoft.Office.Interop.Outlook.ReportItem
  Private WithEvents m_olStorageItem As Microsoft.Office.Interop.Outlook.StorageItem
  Private WithEvents m_olSharingItem As Microsoft.Office.Interop.Outlook.SharingItem
  ''' <summary>
  ''' Raises item add, change and remove events only for the single Items collection stored here. A
  ''' separately fetched Items object of the same folder is a different wrapper and would not reach
  ''' these handlers.
  ''' </summary>
  Private WithEvents m_olItems As Microsoft.Office.Interop.Outlook.Items
  ''' <summary>
  ''' The keyboard hook's events reach handlers in this class only while an instance is held in this
  ''' field. Clearing the field disconnects them.
  ''' </summary>
  Private WithEvents m_hook As HookLibrary.KeyboardHook
  ''' <summary>
  ''' The Redemption store object whose events are routed to this class. As with the Outlook
  ''' objects, the field's reference is what keeps those events flowing.
  ''' </summary>
  Private WithEvents m_rdoStore As Redemption.RDOStore
  Private WithEvents m_timer As ElnetoTimers.COutlookTimer
  ''' <summary>
  ''' A command bar button's Click event passes the clicked control and a ByRef CancelDefault flag.
  ''' Setting that flag to True in a handler suppresses the button's built-in action.
  ''' </summary>
  Private WithEvents m_inspectorButtonSaveAndClose As Microsoft.Office.Core.CommandBarButton
  ''' <summary>
  ''' Ten separate RDOItems fields exist because Visual Basic does not allow a WithEvents field to
  ''' be an array. Each numbered field is its own slot, and a handler must list every slot it
  ''' serves, as in Handles m_rdoSharedItems1.X, m_rdoSharedItems2.X. Adding an eleventh collection
  ''' therefore means adding a field and naming it in the handlers.
  ''' </summary>
  Private WithEvents m_rdoSharedItems1 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems2 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems3 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems4 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems5 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems6 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems7 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems8 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems9 As Redemption.RDOItems
  Private WithEvents m_rdoSharedItems10 As Redemption.RDOItems
  ''' <summary>
  ''' Holds one inspector window at a time. Storing a newly opened inspector here detaches the
  ''' handlers from whichever inspector was held before.
  ''' </summary>
  Private WithEvents z_inspector As Microsoft.Office.Interop.Outlook.Inspector
  ''' <summary>
  ''' Ten explorer slots, numbered for the same reason as the RDOItems fields: WithEvents fields
  ''' cannot be arrays. Each Explorer that should raise events into this class needs its own slot,
  ''' and a handler serving several windows must list each slot in its Handles clause.
  ''' </summary>
  Private WithEvents z_explorer1 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer2 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer3 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer4 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer5 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer6 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer7 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer8 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer9 As Microsoft.Office.Interop.Outlook.Explorer
  Private WithEvents z_explorer10 As Microsoft.Office.Interop.Outlook.Explorer
  ''' <summary>
  ''' Seventy-nine button slots, each able to route one CommandBarButton's Click to this class. When
  ''' several slots share one handler, the Ctrl argument of Click identifies which button was
  ''' pressed. Reusing a slot for another button detaches the one it held before.
  ''' </summary>
  Private WithEvents z_explorerButton1 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton2 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton3 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton4 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton5 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton6 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton7 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton8 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton9 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton10 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton11 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton12 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton13 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton14 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton15 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton16 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton17 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton18 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton19 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton20 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton21 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton22 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton23 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton24 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton25 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton26 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton27 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton28 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton29 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton30 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton31 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton32 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton33 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton34 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton35 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton36 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton37 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton38 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton39 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton40 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton41 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton42 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton43 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton44 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton45 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton46 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton47 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton48 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton49 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton50 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton51 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton52 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton53 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton54 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton55 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton56 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton57 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton58 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton59 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton60 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton61 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton62 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton63 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton64 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton65 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton66 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton67 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton68 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton69 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton70 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton71 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton72 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton73 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton74 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton75 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton76 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton77 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton78 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerButton79 As Microsoft.Office.Core.CommandBarButton
  ''' <summary>
  ''' Thirteen menu slots declared with the same CommandBarButton type as the buttons above. Their
  ''' Click events therefore arrive with the same Ctrl and CancelDefault arguments and can be
  ''' handled the same way.
  ''' </summary>
  Private WithEvents z_explorerMenu1 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu2 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu3 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu4 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu5 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu6 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu7 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu8 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu9 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu10 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu11 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu12 As Microsoft.Office.Core.CommandBarButton
  Private WithEvents z_explorerMenu13 As Microsoft.Office.Core.CommandBarButton
  ''' <summary>
  ''' Remember whether add-in is initialized when Ribbon is called.
  ''' This flag starts as False for every new instance of the add-in. Dim at class level declares a
  ''' private field.
  ''' </summary>
  Dim m_initializedOutlook As Boolean = False
#End Region

End Class
