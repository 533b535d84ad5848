' Stand-in for the Outlook object model's items (Microsoft.Office.Interop.Outlook): mail and the
' other item types, their recipients and attachments, holding the stand-in's own data.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Friend Enum ReplyKind
        Reply
        ReplyAll
        Forward
    End Enum

    ''' <summary>What every item type shares: its data, its place in a folder, its Open and Close events.</summary>
    Public MustInherit Class OutlookItem
        Public Event Open(ByRef Cancel As Boolean)
        Public Event Close()

        Private m_application As Application
        Private m_parent As MAPIFolder
        Private m_text As String = ""
        Private m_html As String
        Private m_rtf As String
        Private m_inFolder As Boolean

        Protected Sub New(itemClass As OlObjectClass, messageClass As String, kind As String, ribbonId As String)
            Me.Class = itemClass
            Me.MessageClass = messageClass
            Me.Kind = kind
            m_ribbonId = ribbonId
            Me.EntryID = ""
            Me.Subject = ""
            Me.BodyFormat = OlBodyFormat.olFormatHTML
            Me.Importance = OlImportance.olImportanceNormal
            Me.CreationTime = Now
            Me.LastModificationTime = Me.CreationTime
            Me.ReceivedTime = Me.CreationTime
            Me.DownloadState = OlDownloadState.olFullItem
            Me.MarkForDownload = OlRemoteStatus.olRemoteStatusNone
        End Sub

        Private ReadOnly m_ribbonId As String

        Public ReadOnly Property [Class] As OlObjectClass
        Public Property MessageClass As String
        Public Property EntryID As String
        Public Property Subject As String
        Public Property BodyFormat As OlBodyFormat
        Public Property Importance As OlImportance
        Public Property CreationTime As Date
        Public Property LastModificationTime As Date
        Public Property ReceivedTime As Date
        Public Property UnRead As Boolean
        Public Property Saved As Boolean
        Public Property DeleteAfterSubmit As Boolean
        Public Property DownloadState As OlDownloadState
        Public Property MarkForDownload As OlRemoteStatus
        Public Property ReminderSet As Boolean
        Public Property ReminderTime As Date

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

        ''' <summary>The folder that holds the item (for a new item, the folder it is saved to).</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return m_parent
            End Get
        End Property

        Public ReadOnly Property Attachments As New Attachments(Me)

        ''' <summary>The item's text; setting it keeps the body format.</summary>
        Public Property Body As String
            Get
                Select Case BodyFormat
                    Case OlBodyFormat.olFormatHTML : If m_html IsNot Nothing Then Return HtmlToText(m_html)
                    Case OlBodyFormat.olFormatRichText : If m_rtf IsNot Nothing Then Return RtfToText(m_rtf)
                End Select
                Return m_text
            End Get
            Set(value As String)
                m_text = If(value, "")
                m_html = Nothing
                m_rtf = Nothing
            End Set
        End Property

        ''' <summary>The HTML of the item; setting it makes the item HTML.</summary>
        Public Property HTMLBody As String
            Get
                If BodyFormat = OlBodyFormat.olFormatHTML AndAlso m_html IsNot Nothing Then Return m_html
                Return "<html><body>" & System.Net.WebUtility.HtmlEncode(Body).Replace(vbCrLf, "<br>" & vbCrLf) & "</body></html>"
            End Get
            Set(value As String)
                m_html = If(value, "")
                m_rtf = Nothing
                BodyFormat = OlBodyFormat.olFormatHTML
            End Set
        End Property

        ''' <summary>The RTF of the item; setting it makes the item rich text.</summary>
        Public Property RTFBody As String
            Get
                If BodyFormat = OlBodyFormat.olFormatRichText AndAlso m_rtf IsNot Nothing Then Return m_rtf
                Dim text = Body.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par" & vbCrLf)
                Return "{\rtf1\ansi " & text & "}"
            End Get
            Set(value As String)
                m_rtf = If(value, "")
                m_html = Nothing
                BodyFormat = OlBodyFormat.olFormatRichText
            End Set
        End Property

        ''' <summary>Opens the item in an inspector.</summary>
        Public Sub Display(Optional Modal As Object = Nothing)
            ' The Modal argument is ignored in this stub, unlike Outlook, where True opens the
            ' inspector as a modal window.
            m_application.Inspectors.Add(Me)
        End Sub

        ''' <summary>Stores the item in its folder (a new item gets its entry ID), or tells the folder it changed.</summary>
        Public Sub Save()
            LastModificationTime = Now
            Saved = True
            If m_inFolder Then
                m_parent.Items.Changed(Me)
            Else
                EntryID = [NameSpace].NewEntryID()
                m_inFolder = True
                m_parent.Items.Add(Me)
            End If
        End Sub

        ''' <summary>Writes the item's text to a file.</summary>
        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            Dim content As String
            ' Every save type except olHTML and olRTF gets a plain text file of the subject and
            ' body in this stub. That includes the default olMSG, for which Outlook writes an
            ' Outlook message file instead.
            Select Case If(Type Is Nothing, OlSaveAsType.olMSG, CType(CInt(Type), OlSaveAsType))
                Case OlSaveAsType.olHTML : content = HTMLBody
                Case OlSaveAsType.olRTF : content = RTFBody
                Case Else : content = "Subject: " & Subject & vbCrLf & vbCrLf & Body
            End Select
            System.IO.File.WriteAllText(Path, content)
        End Sub

        ''' <summary>Moves the item to the folder; it gets a new entry ID there.</summary>
        Public Function Move(DestFldr As MAPIFolder) As Object
            If m_inFolder Then m_parent.Items.Remove(Me)
            m_parent = DestFldr
            m_inFolder = False
            Save()
            Return Me
        End Function

        ''' <summary>Moves the item to Deleted Items; from there it is removed for good.</summary>
        Public Sub Delete()
            Dim deletedItems = Session.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            If m_parent Is deletedItems Then
                If m_inFolder Then m_parent.Items.Remove(Me)
                m_inFolder = False
            Else
                Move(deletedItems)
            End If
        End Sub

        ''' <summary>The word Outlook puts in the window caption ("Message", "Appointment"...).</summary>
        Friend ReadOnly Property Kind As String

        Friend Overridable ReadOnly Property RibbonID As String
            Get
                Return m_ribbonId
            End Get
        End Property

        Friend Property Inspector As _Inspector

        Friend ReadOnly Property IsInFolder As Boolean
            Get
                Return m_inFolder
            End Get
        End Property

        Friend Sub Attach(application As Application, parent As MAPIFolder)
            m_application = application
            m_parent = parent
        End Sub

        ''' <summary>Raises Open and answers whether a handler cancelled it.</summary>
        Friend Function OnOpen() As Boolean
            Dim cancel As Boolean = False
            RaiseEvent Open(cancel)
            Return cancel
        End Function

        Friend Sub OnClose()
            RaiseEvent Close()
        End Sub

        Private Shared Function HtmlToText(html As String) As String
            ' In this stub only br, closing p and closing div tags become line breaks, and every
            ' other tag is simply dropped. The text that results is plainer than what Outlook
            ' derives from HTML.
            Dim text = Regex.Replace(html, "<(br|/p|/div)[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
            text = Regex.Replace(text, "<[^>]*>", "")
            Return System.Net.WebUtility.HtmlDecode(text).Trim()
        End Function

        Private Shared Function RtfToText(rtf As String) As String
            Dim text = Regex.Replace(rtf, "\\par[d]?\s?", vbCrLf)
            text = Regex.Replace(text, "\\[a-z]+-?\d* ?", "")
            text = text.Replace("\{", ChrW(1)).Replace("\}", ChrW(2)).Replace("{", "").Replace("}", "")
            Return text.Replace(ChrW(1), "{").Replace(ChrW(2), "}").Replace("\\", "\").Trim()
        End Function
    End Class

    Public Class MailItem
        Inherits OutlookItem

        Public Sub New()
            MyBase.New(OlObjectClass.olMail, "IPM.Note", "Message", "Microsoft.Outlook.Mail.Compose")
            Recipients = New Recipients(Me)
        End Sub

        Public ReadOnly Property Recipients As Recipients
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property Sent As Boolean
        Public Property SentOn As Date

        ''' <summary>The To recipients, separated by "; "; setting it replaces them.</summary>
        Public Property [To] As String
            Get
                Return Recipients.Names(OlMailRecipientType.olTo)
            End Get
            Set(value As String)
                Recipients.SetNames(OlMailRecipientType.olTo, value)
            End Set
        End Property

        Public Property CC As String
            Get
                Return Recipients.Names(OlMailRecipientType.olCC)
            End Get
            Set(value As String)
                Recipients.SetNames(OlMailRecipientType.olCC, value)
            End Set
        End Property

        Public Property BCC As String
            Get
                Return Recipients.Names(OlMailRecipientType.olBCC)
            End Get
            Set(value As String)
                Recipients.SetNames(OlMailRecipientType.olBCC, value)
            End Set
        End Property

        ''' <summary>
        ''' Refuses a mail without recipients, as Outlook does; else raises ItemSend and, unless
        ''' cancelled, closes the item's window and sends it through the Outbox.
        ''' </summary>
        Public Sub Send()
            If Recipients.Count = 0 Then Throw New System.Runtime.InteropServices.COMException("There must be at least one name in the To, Cc or Bcc box.")
            If Application.OnItemSend(Me) Then Exit Sub
            If Inspector IsNot Nothing Then Inspector.Close(OlInspectorClose.olDiscard)
            SenderName = Session.Accounts.Item(1).DisplayName
            SenderEmailAddress = Session.Accounts.Item(1).SmtpAddress
            Move(Session.GetDefaultFolder(OlDefaultFolders.olFolderOutbox))
            Session.SendOutbox()
        End Sub

        Public Function Reply() As MailItem
            Return Respond(ReplyKind.Reply)
        End Function

        Public Function ReplyAll() As MailItem
            Return Respond(ReplyKind.ReplyAll)
        End Function

        Public Function Forward() As MailItem
            Return Respond(ReplyKind.Forward)
        End Function

        ''' <summary>A sent or received mail opens in the read window, a new one in the compose window.</summary>
        Friend Overrides ReadOnly Property RibbonID As String
            Get
                If Sent OrElse (IsInFolder AndAlso SenderEmailAddress <> "") Then Return "Microsoft.Outlook.Mail.Read"
                Return MyBase.RibbonID
            End Get
        End Property

        Friend Sub MarkSent()
            Sent = True
            SentOn = Now
            ReceivedTime = SentOn
        End Sub

        ''' <summary>A new mail answering this one, with Outlook's subject prefix and the original below a marker.</summary>
        Friend Function Respond(kind As ReplyKind) As MailItem
            ' Nothing from Attachments is copied into the answer in this stub, unlike Outlook's
            ' Forward, which carries the original's attachments over.
            Dim answer As MailItem = Application.CreateItem(OlItemType.olMailItem)
            answer.Subject = If(kind = ReplyKind.Forward, "FW: ", "RE: ") & Subject
            If kind <> ReplyKind.Forward Then
                answer.To = SenderEmailAddress
                If kind = ReplyKind.ReplyAll Then
                    For Each recipient As Recipient In Recipients.All
                        If recipient.Type <> OlMailRecipientType.olBCC AndAlso Not String.Equals(recipient.Address, Session.Accounts.Item(1).SmtpAddress, StringComparison.OrdinalIgnoreCase) Then
                            answer.Recipients.Add(recipient.Address).Type = OlMailRecipientType.olCC
                        End If
                    Next
                End If
            End If
            Dim original = "-----Original Message-----" & vbCrLf & "From: " & SenderName & " <" & SenderEmailAddress & ">" & vbCrLf &
                "Sent: " & SentOn.ToString() & vbCrLf & "To: " & [To] & vbCrLf & "Subject: " & Subject & vbCrLf & vbCrLf & Body
            If BodyFormat = OlBodyFormat.olFormatHTML Then
                answer.HTMLBody = "<html><body><br><br>" & System.Net.WebUtility.HtmlEncode(original).Replace(vbCrLf, "<br>" & vbCrLf) & "</body></html>"
            Else
                answer.BodyFormat = BodyFormat
                answer.Body = vbCrLf & vbCrLf & original
            End If
            Return answer
        End Function
    End Class

    Public Class PostItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olPost, "IPM.Post", "Post", "Microsoft.Outlook.Post.Compose")
        End Sub
    End Class

    Public Class AppointmentItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olAppointment, "IPM.Appointment", "Appointment", "Microsoft.Outlook.Appointment")
        End Sub
    End Class

    Public Class MeetingItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olMeetingRequest, "IPM.Schedule.Meeting.Request", "Meeting", "Microsoft.Outlook.MeetingRequest.Read")
        End Sub
    End Class

    Public Class ContactItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olContact, "IPM.Contact", "Contact", "Microsoft.Outlook.Contact")
        End Sub
    End Class

    Public Class DistListItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olDistributionList, "IPM.DistList", "Contact Group", "Microsoft.Outlook.DistributionList")
        End Sub
    End Class

    Public Class DocumentItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olDocument, "IPM.Document", "Document", "Microsoft.Outlook.Document")
        End Sub
    End Class

    Public Class TaskItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olTask, "IPM.Task", "Task", "Microsoft.Outlook.Task")
        End Sub
    End Class

    Public Class TaskRequestAcceptItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olTaskRequestAccept, "IPM.TaskRequest.Accept", "Task Accepted", "Microsoft.Outlook.Task")
        End Sub
    End Class

    Public Class TaskRequestDeclineItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olTaskRequestDecline, "IPM.TaskRequest.Decline", "Task Declined", "Microsoft.Outlook.Task")
        End Sub
    End Class

    Public Class TaskRequestItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olTaskRequest, "IPM.TaskRequest", "Task Request", "Microsoft.Outlook.Task")
        End Sub
    End Class

    Public Class TaskRequestUpdateItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olTaskRequestUpdate, "IPM.TaskRequest.Update", "Task Update", "Microsoft.Outlook.Task")
        End Sub
    End Class

    Public Class NoteItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olNote, "IPM.StickyNote", "Note", "")
        End Sub
    End Class

    Public Class JournalItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olJournal, "IPM.Activity", "Journal Entry", "Microsoft.Outlook.Journal")
        End Sub
    End Class

    Public Class RemoteItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olRemote, "IPM.Remote", "Remote", "Microsoft.Outlook.Mail.Read")
        End Sub
    End Class

    Public Class ReportItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olReport, "REPORT.IPM.Note.NDR", "Report", "Microsoft.Outlook.Report")
        End Sub
    End Class

    Public Class StorageItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olStorageItem, "IPM.Storage", "Storage", "")
        End Sub
    End Class

    Public Class SharingItem : Inherits OutlookItem
        Public Sub New()
            MyBase.New(OlObjectClass.olSharing, "IPM.Sharing", "Sharing", "Microsoft.Outlook.Sharing.Read")
        End Sub
    End Class

    Public Class Recipients
        Inherits OutlookCollection(Of Recipient)

        Friend Sub New(parent As Object)
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As Object

        ''' <summary>A To recipient with the name (or address).</summary>
        Public Function Add(Name As String) As Recipient
            ' In this stub the name also becomes the address. In Outlook the address is filled in
            ' only when the name resolves against the address book.
            Dim recipient As New Recipient(Name, Name)
            m_list.Add(recipient)
            Return recipient
        End Function

        Public Sub Remove(Index As Integer)
            m_list.RemoveAt(Index - 1)
        End Sub

        Public Function ResolveAll() As Boolean
            Dim all As Boolean = True
            For Each recipient As Recipient In m_list
                If Not recipient.Resolve() Then all = False
            Next
            Return all
        End Function

        Friend Function Names(type As OlMailRecipientType) As String
            Dim result As New List(Of String)
            For Each recipient As Recipient In m_list
                If recipient.Type = type Then result.Add(recipient.Name)
            Next
            Return String.Join("; ", result)
        End Function

        Friend Sub SetNames(type As OlMailRecipientType, names As String)
            m_list.RemoveAll(Function(r) r.Type = type)
            For Each name As String In If(names, "").Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If name.Trim() <> "" Then Add(name.Trim()).Type = type
            Next
        End Sub
    End Class

    Public Class Recipient
        Friend Sub New(name As String, address As String)
            Me.Name = name
            Me.Address = address
            Me.Type = OlMailRecipientType.olTo
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        Public Property Type As OlMailRecipientType
        Public Property Resolved As Boolean

        ''' <summary>The stand-in has no address book: a recipient resolves when it is an SMTP address.</summary>
        Public Function Resolve() As Boolean
            Resolved = Regex.IsMatch(Address, "^[^@\s]+@[^@\s]+$")
            Return Resolved
        End Function
    End Class

    Public Class Attachments
        Inherits OutlookCollection(Of Attachment)

        Friend Sub New(parent As Object)
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As Object

        ''' <summary>Attaches a copy of the file.</summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            ' Type and Position are ignored in this stub, and Source is always read as a file
            ' path. Outlook also accepts an Outlook item as Source, attaching it as an embedded
            ' item, but here such an item can't be attached.
            Dim attachment As New Attachment(Me, CStr(Source), If(DisplayName Is Nothing, System.IO.Path.GetFileName(CStr(Source)), CStr(DisplayName)))
            m_list.Add(attachment)
            Return attachment
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly m_content As Byte()

        Friend Sub New(parent As Attachments, source As String, displayName As String)
            Me.Parent = parent
            Me.FileName = System.IO.Path.GetFileName(source)
            Me.DisplayName = displayName
            m_content = System.IO.File.ReadAllBytes(source)
        End Sub

        Public ReadOnly Property Parent As Attachments
        Public ReadOnly Property FileName As String
        Public ReadOnly Property DisplayName As String

        Public ReadOnly Property Size As Integer
            Get
                Return m_content.Length
            End Get
        End Property

        Public Sub SaveAsFile(Path As String)
            System.IO.File.WriteAllBytes(Path, m_content)
        End Sub
    End Class

    ''' <summary>The attachments selected in a window.</summary>
    Public Class AttachmentSelection
        Inherits OutlookCollection(Of Attachment)
    End Class

End Namespace
