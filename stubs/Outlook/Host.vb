' Stand-in for the Outlook host program (Outlook.exe): starts the add-ins named on its command line
' in their own AppDomain as Outlook does, plays Outlook's start and end, and runs the commands it
' reads from standard input (one a line) on the UI thread while WinForms and timers keep running.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Threading
Imports System.Xml.Linq
Imports Extensibility
Imports Microsoft.Office.Core
Imports Forms = System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Module Host

    ''' <summary>
    ''' Runs the session in a new AppDomain: there GetEntryAssembly is Nothing, so My.Application.Info
    ''' in an add-in describes the add-in's own assembly, as under Outlook.
    ''' </summary>
    Public Sub Main(args As String())
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: Outlook.exe ProgId [ProgId ...]  (commands are read from standard input)")
            Environment.Exit(2)
        End If
        Dim domain = AppDomain.CreateDomain("Outlook add-ins", Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("ProgIds", args)
        domain.DoCallBack(AddressOf RunSession)
        Environment.Exit(CInt(domain.GetData("ExitCode")))
    End Sub

    Private Sub RunSession()
        Dim session As New HostSession(CType(AppDomain.CurrentDomain.GetData("ProgIds"), String()))
        AppDomain.CurrentDomain.SetData("ExitCode", session.Run())
    End Sub

End Module

''' <summary>One run of the stand-in: the Outlook objects, the add-ins, their ribbons and the command loop.</summary>
Friend Class HostSession
    Private ReadOnly m_progIds As String()
    Private ReadOnly m_addIns As New List(Of Object)
    Private ReadOnly m_ribbonUIs As New List(Of RibbonUI)
    ''' <summary>The customUI document each add-in gave for each ribbon type (Nothing when it gave none).</summary>
    Private ReadOnly m_ribbons As New Dictionary(Of String, XDocument)
    Private ReadOnly m_pressed As New HashSet(Of String)
    Private ReadOnly m_commands As New ConcurrentQueue(Of String)
    Private m_app As Outlook.Application
    Private m_marshal As Forms.Control
    Private m_reminderTimer As Forms.Timer
    Private ReadOnly m_waitTimer As New Forms.Timer()
    Private ReadOnly m_retryTimer As New Forms.Timer()
    ''' <summary>The modal dialogs open when the running command began; -1 when no command runs.</summary>
    Private m_dialogsAtCommand As Integer = -1
    ''' <summary>The program's own (WinForms) windows that are shown, in the order they came on top.</summary>
    Private ReadOnly m_forms As New List(Of Forms.Form)
    Private m_lastOutlookWindow As Object
    Private m_outlookOnTop As Boolean = True
    Private m_quitting As Boolean
    Private m_exitCode As Integer

    Public Sub New(progIds As String())
        m_progIds = progIds
    End Sub

    Public Function Run() As Integer
        m_app = New Outlook.Application(Setting("ProfileName", "OUTLOOK_PROFILE"), Setting("AccountDisplayName", "OUTLOOK_ACCOUNT_NAME"), Setting("AccountAddress", "OUTLOOK_ACCOUNT_ADDRESS"))
        m_app.QuitRequested = Sub() m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Shutdown))
        m_app.Inspectors.WindowOpening = AddressOf LoadRibbons
        m_marshal = New Forms.Control()
        m_marshal.CreateControl()
        m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Start))
        Forms.Application.Run()
        Return m_exitCode
    End Function

    Private Shared Function Setting(name As String, environmentName As String) As String
        Dim value = Environment.GetEnvironmentVariable(environmentName)
        If String.IsNullOrEmpty(value) Then value = ConfigurationManager.AppSettings(name)
        Return value
    End Function

#Region "Outlook's start and end"

    ''' <summary>
    ''' Outlook's start: the explorer is open on the Inbox (Outlook raises no NewExplorer for it),
    ''' each add-in is created and connected, the explorer loads its ribbon, then Startup,
    ''' MAPILogonComplete and OnStartupComplete.
    ''' </summary>
    Private Sub Start()
        Dim custom As Array = New Object() {}
        AddHandler m_waitTimer.Tick, AddressOf WaitOver
        m_retryTimer.Interval = 50
        AddHandler m_retryTimer.Tick, AddressOf WaitOver
        ' The start runs as a command does: a message box it shows (the volume licence's) takes
        ' the commands read meanwhile.
        m_dialogsAtCommand = 0
        Dim reader As New Thread(AddressOf ReadCommands)
        reader.IsBackground = True
        reader.Start()
        Try
            Dim inbox = m_app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            Dim explorer As Outlook._Explorer = m_app.Explorers.Add(inbox)
            explorer.DisplayAtStart()
            For Each progId As String In m_progIds
                Dim addIn As Object = CreateObject(progId)
                Dim comAddIn As New COMAddIn()
                comAddIn.ProgId = progId
                comAddIn.Description = progId
                comAddIn.Guid = addIn.GetType().GUID.ToString("B").ToUpperInvariant()
                comAddIn.Connect = True
                m_app.COMAddIns.Add(comAddIn)
                m_addIns.Add(addIn)
                m_ribbonUIs.Add(New RibbonUI())
                CType(addIn, IDTExtensibility2).OnConnection(m_app, ext_ConnectMode.ext_cm_Startup, comAddIn, custom)
            Next
            For Each addIn As Object In m_addIns
                CType(addIn, IDTExtensibility2).OnAddInsUpdate(custom)
            Next
            LoadRibbons(explorer)
            m_app.OnStartup()
            m_app.OnMAPILogonComplete()
            For Each addIn As Object In m_addIns
                CType(addIn, IDTExtensibility2).OnStartupComplete(custom)
            Next
        Catch ex As Exception
            Console.WriteLine("! start failed: " & Describe(ex))
            m_exitCode = 1
            Forms.Application.ExitThread()
            Return
        End Try
        m_reminderTimer = New Forms.Timer()
        m_reminderTimer.Interval = 1000
        AddHandler m_reminderTimer.Tick, AddressOf RaiseDueReminders
        m_reminderTimer.Start()
        Console.WriteLine("Outlook started with " & String.Join(", ", m_progIds))
        m_dialogsAtCommand = -1
        m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Pump))
    End Sub

    ''' <summary>Outlook's end: its windows close, then Quit, OnBeginShutdown and OnDisconnection.</summary>
    Private Sub Shutdown()
        If m_quitting Then Return
        m_quitting = True
        Dim custom As Array = New Object() {}
        Try
            While m_app.Inspectors.Count > 0
                CType(m_app.Inspectors.Item(m_app.Inspectors.Count), Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
            End While
            While m_app.Explorers.Count > 0
                CType(m_app.Explorers.Item(m_app.Explorers.Count), Outlook._Explorer).Close()
            End While
            m_app.OnQuit()
            For Each addIn As Object In m_addIns
                CType(addIn, IDTExtensibility2).OnBeginShutdown(custom)
            Next
            For Each addIn As Object In m_addIns
                CType(addIn, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
            Next
        Catch ex As Exception
            Console.WriteLine("! shutdown failed: " & Describe(ex))
            m_exitCode = 1
        End Try
        m_reminderTimer?.Stop()
        m_waitTimer.Stop()
        Console.WriteLine("Outlook closed")
        Forms.Application.ExitThread()
    End Sub

    ''' <summary>Raises Reminder for each item whose reminder time has come.</summary>
    Private Sub RaiseDueReminders(sender As Object, e As EventArgs)
        For Each item As Outlook.OutlookItem In AllItems()
            If item.ReminderSet AndAlso item.ReminderTime <= Now Then
                item.ReminderSet = False
                m_app.OnReminder(item)
            End If
        Next
    End Sub

    ''' <summary>Every folder of the session, each before its subfolders.</summary>
    Private Iterator Function AllFolders() As IEnumerable(Of Outlook.MAPIFolder)
        Dim folders As New Stack(Of Outlook.MAPIFolder)
        For Each root As Outlook.MAPIFolder In m_app.Session.Folders.All
            folders.Push(root)
        Next
        While folders.Count > 0
            Dim folder = folders.Pop()
            Yield folder
            For Each child As Outlook.MAPIFolder In folder.Folders.All
                folders.Push(child)
            Next
        End While
    End Function

    Private Function AllItems() As List(Of Outlook.OutlookItem)
        Dim result As New List(Of Outlook.OutlookItem)
        For Each folder In AllFolders()
            result.AddRange(folder.Items.All)
        Next
        For i As Integer = 1 To m_app.Inspectors.Count
            Dim item As Outlook.OutlookItem = m_app.Inspectors.Item(i).CurrentItem
            If Not result.Contains(item) Then result.Add(item)
        Next
        Return result
    End Function

#End Region

#Region "Ribbons"

    Private Shared Function RibbonType(window As Object) As String
        If TypeOf window Is Outlook._Explorer Then Return "Microsoft.Outlook.Explorer"
        Return CType(window, Outlook._Inspector).RibbonID
    End Function

    ''' <summary>
    ''' The first window of a ribbon type asks each add-in for that ribbon's XML, and calls the
    ''' customUI's onLoad with the add-in's IRibbonUI.
    ''' </summary>
    Private Sub LoadRibbons(window As Object)
        Dim ribbonId = RibbonType(window)
        If ribbonId = "" Then Return
        For i As Integer = 0 To m_addIns.Count - 1
            Dim key = i & "|" & ribbonId
            If m_ribbons.ContainsKey(key) Then Continue For
            m_ribbons(key) = Nothing
            Dim extensibility = TryCast(m_addIns(i), IRibbonExtensibility)
            If extensibility Is Nothing Then Continue For
            Dim xml = extensibility.GetCustomUI(ribbonId)
            If String.IsNullOrEmpty(xml) Then Continue For
            Dim document As XDocument
            Try
                document = XDocument.Parse(xml)
            Catch ex As Exception
                Console.WriteLine("! " & m_progIds(i) & " gave invalid ribbon XML for " & ribbonId & ": " & ex.Message)
                Continue For
            End Try
            m_ribbons(key) = document
            Dim onLoad = CStr(document.Root.Attribute("onLoad"))
            If onLoad IsNot Nothing Then CallByName(m_addIns(i), onLoad, CallType.Method, m_ribbonUIs(i))
        Next
    End Sub

    Private Shared ReadOnly s_controlKinds As String() = {"tab", "group", "button", "toggleButton", "checkBox", "menu", "splitButton", "dropDown", "comboBox", "editBox", "gallery", "dynamicMenu", "labelControl"}

    ''' <summary>The add-ins' ribbon controls of the window: add-in index and element.</summary>
    Private Function RibbonControls(window As Object) As List(Of KeyValuePair(Of Integer, XElement))
        Dim result As New List(Of KeyValuePair(Of Integer, XElement))
        Dim ribbonId = RibbonType(window)
        For i As Integer = 0 To m_addIns.Count - 1
            Dim document As XDocument = Nothing
            If Not m_ribbons.TryGetValue(i & "|" & ribbonId, document) OrElse document Is Nothing Then Continue For
            For Each element As XElement In document.Descendants()
                If element.Attribute("id") Is Nothing OrElse Array.IndexOf(s_controlKinds, element.Name.LocalName) < 0 Then Continue For
                If element.Ancestors().Any(Function(a) a.Name.LocalName = "ribbon") Then result.Add(New KeyValuePair(Of Integer, XElement)(i, element))
            Next
        Next
        Return result
    End Function

    ''' <summary>An attribute's answer: its get... callback when there is one, else its fixed value.</summary>
    Private Function Answer(addIn As Integer, element As XElement, window As Object, name As String, fallback As Object) As Object
        Dim callback = CStr(element.Attribute("get" & Char.ToUpperInvariant(name(0)) & name.Substring(1)))
        If callback IsNot Nothing Then Return CallByName(m_addIns(addIn), callback, CallType.Method, New RibbonControl(element, window))
        Dim value = CStr(element.Attribute(name))
        If value Is Nothing Then Return fallback
        If TypeOf fallback Is Boolean Then Return String.Equals(value, "true", StringComparison.OrdinalIgnoreCase) OrElse value = "1"
        Return value
    End Function

    Private Function Shown(addIn As Integer, element As XElement, window As Object) As Boolean
        For Each node As XElement In element.AncestorsAndSelf()
            If node.Attribute("id") IsNot Nothing AndAlso Array.IndexOf(s_controlKinds, node.Name.LocalName) >= 0 Then
                If Not CBool(Answer(addIn, node, window, "visible", True)) OrElse Not CBool(Answer(addIn, node, window, "enabled", True)) Then Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region "Commands"

    ''' <summary>Reads standard input; each line is queued for the UI thread. The end of input quits.</summary>
    Private Sub ReadCommands()
        Do
            Dim line = Console.In.ReadLine()
            If line Is Nothing Then line = "quit"
            m_commands.Enqueue(line)
            m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Pump))
            If String.Equals(line.Trim(), "quit", StringComparison.OrdinalIgnoreCase) Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Runs the next queued command, then lets the message loop (WinForms, timers) run before the
    ''' one after. A command that pumps messages (DoEvents) does not start the next one; the loop
    ''' of a modal dialog that it opened does, so that the session goes on inside the dialog.
    ''' wait N holds the queue for N milliseconds.
    ''' </summary>
    Private Sub Pump()
        If m_quitting OrElse m_waitTimer.Enabled Then Return
        If m_dialogsAtCommand >= 0 AndAlso ModalDialogs() <= m_dialogsAtCommand Then
            If Not m_commands.IsEmpty Then m_retryTimer.Start()
            Return
        End If
        Dim outerDialogs = m_dialogsAtCommand
        m_dialogsAtCommand = ModalDialogs()
        Try
            Dim line As String = Nothing
            If Not m_commands.TryDequeue(line) Then Return
            ' Should the command open a dialog, the timer starts the next one inside its loop.
            If Not m_commands.IsEmpty Then m_retryTimer.Start()
            RunCommand(line)
        Finally
            m_dialogsAtCommand = outerDialogs
        End Try
        If Not m_commands.IsEmpty Then m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Pump))
    End Sub

    ''' <summary>wait N: no command runs for N milliseconds while the message loop goes on.</summary>
    Private Sub Wait(milliseconds As String)
        m_waitTimer.Interval = Math.Max(1, CInt(milliseconds))
        m_waitTimer.Start()
    End Sub

    ''' <summary>A timer's tick posts the pump, so that a command opening a dialog does not hold the timer.</summary>
    Private Sub WaitOver(sender As Object, e As EventArgs)
        CType(sender, Forms.Timer).Stop()
        m_marshal.BeginInvoke(New Forms.MethodInvoker(AddressOf Pump))
    End Sub

    Private Shared Function ModalDialogs() As Integer
        Return Forms.Application.OpenForms.Cast(Of Forms.Form)().Count(Function(form) form.Modal AndAlso form.Visible AndAlso form.DialogResult = Forms.DialogResult.None)
    End Function

    Private Sub RunCommand(line As String)
        line = line.Trim()
        If line = "" OrElse line.StartsWith("#") Then Return
        Console.WriteLine("> " & line)
        Dim words = line.Split(New Char() {" "c}, 2)
        Dim verb = words(0).ToLowerInvariant()
        Dim rest = If(words.Length > 1, words(1).Trim(), "")
        Try
            Select Case verb
                Case "new" : NewItem(rest)
                Case "open" : OpenItem(rest)
                Case "set" : SetField(rest)
                Case "click" : Click(rest)
                Case "press" : Press(rest)
                Case "send" : SendItem()
                Case "close" : CloseItem(rest)
                Case "deliver" : Deliver(rest)
                Case "folder" : SwitchFolder(rest)
                Case "show" : Show(rest)
                Case "wait" : Wait(rest)
                Case "quit" : Shutdown()
                Case Else : Console.WriteLine("! unknown command " & verb & " (new, open, set, click, press, send, close, deliver, folder, show, wait, quit)")
            End Select
        Catch ex As Exception
            Console.WriteLine("! " & Describe(ex))
        End Try
    End Sub

    Private Shared Function Describe(ex As Exception) As String
        While ex.InnerException IsNot Nothing AndAlso (TypeOf ex Is Reflection.TargetInvocationException OrElse TypeOf ex Is TypeInitializationException)
            ex = ex.InnerException
        End While
        Return ex.GetType().Name & ": " & ex.Message
    End Function

    Private Shared ReadOnly s_itemTypes As New Dictionary(Of String, Outlook.OlItemType)(StringComparer.OrdinalIgnoreCase) From {
        {"mail", Outlook.OlItemType.olMailItem}, {"post", Outlook.OlItemType.olPostItem},
        {"appointment", Outlook.OlItemType.olAppointmentItem}, {"contact", Outlook.OlItemType.olContactItem},
        {"distlist", Outlook.OlItemType.olDistributionListItem}, {"task", Outlook.OlItemType.olTaskItem}}

    ''' <summary>new mail|post|appointment|contact|distlist|task: a new item in a new inspector.</summary>
    Private Sub NewItem(kind As String)
        If Not s_itemTypes.ContainsKey(kind) Then Throw New ArgumentException("new takes one of " & String.Join(", ", s_itemTypes.Keys))
        Dim item As Outlook.OutlookItem = m_app.CreateItem(s_itemTypes(kind))
        item.Display()
    End Sub

    ''' <summary>open FOLDER N: the folder's Nth item in an inspector.</summary>
    Private Sub OpenItem(text As String)
        Dim rest As String = Nothing
        Dim folder = FindFolder(text, rest)
        Dim item As Outlook.OutlookItem = folder.Items.Item(CInt(rest))
        m_app.OnItemLoad(item)
        item.Display()
    End Sub

    Private Function OpenItemOrFail() As Outlook.OutlookItem
        Dim inspector = m_app.ActiveInspector()
        If inspector Is Nothing Then Throw New InvalidOperationException("no item is open")
        Return inspector.CurrentItem
    End Function

    ''' <summary>set FIELD VALUE on the open item, or set NAME VALUE on the active program window; \n in the value is a line break.</summary>
    Private Sub SetField(text As String)
        Dim words = text.Split(New Char() {" "c}, 2)
        Dim form = ActiveForm()
        If form IsNot Nothing AndAlso SetControl(form, words(0), If(words.Length > 1, words(1), "")) Then Return
        Dim item = OpenItemOrFail()
        Dim field = words(0).ToLowerInvariant()
        Dim value = If(words.Length > 1, words(1), "").Replace("\n", vbCrLf)
        Select Case field
            Case "text" : item.Body = value
            Case "html" : item.HTMLBody = value
            Case "rtf" : item.RTFBody = value
            Case "format"
                Select Case value.ToLowerInvariant()
                    Case "text", "plain" : item.BodyFormat = Outlook.OlBodyFormat.olFormatPlain
                    Case "html" : item.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                    Case "rtf" : item.BodyFormat = Outlook.OlBodyFormat.olFormatRichText
                    Case Else : Throw New ArgumentException("format is text, html or rtf")
                End Select
            Case "importance"
                item.Importance = CType([Enum].Parse(GetType(Outlook.OlImportance), "olImportance" & value, True), Outlook.OlImportance)
            Case "reminder"
                item.ReminderTime = Now.AddSeconds(CDbl(value))
                item.ReminderSet = True
            Case Else
                CallByName(item, words(0), CallType.Let, value)
        End Select
        Console.WriteLine(words(0) & " set")
    End Sub

    ''' <summary>
    ''' click NAME: a control of the active program window, else a ribbon control (by id or label)
    ''' or a CommandBar control (by caption or tooltip) of the active Outlook window, else a control
    ''' of another program window that no modal dialog blocks (that window comes on top).
    ''' </summary>
    Private Sub Click(name As String)
        Dim form = ActiveForm()
        If form IsNot Nothing AndAlso ClickControl(form, name) Then Return
        If form Is Nothing OrElse Not form.Modal Then
            If ClickOutlook(name) Then Return
            For i As Integer = m_forms.Count - 1 To 0 Step -1
                form = m_forms(i)
                If ClickControl(form, name) Then
                    If m_forms.Remove(form) Then m_forms.Add(form)
                    m_outlookOnTop = False
                    Return
                End If
            Next
        End If
        Throw New ArgumentException("no control " & name & " in " & If(form IsNot Nothing, form.Text, CStr(CallByName(m_app.ActiveWindow(), "Caption", CallType.Get))))
    End Sub

    Private Function ClickOutlook(name As String) As Boolean
        Dim window = m_app.ActiveWindow()
        For Each control In RibbonControls(window)
            Dim element = control.Value
            Dim onAction = CStr(element.Attribute("onAction"))
            If onAction Is Nothing Then Continue For
            If Not SameName(CStr(element.Attribute("id")), name) AndAlso Not SameName(CStr(Answer(control.Key, element, window, "label", "")), name) Then Continue For
            If Not Shown(control.Key, element, window) Then Throw New InvalidOperationException(name & " is hidden or disabled")
            Dim ribbonControl As New RibbonControl(element, window)
            Select Case element.Name.LocalName
                Case "toggleButton", "checkBox"
                    Dim key = control.Key & "|" & ribbonControl.Id
                    Dim pressed = Not m_pressed.Contains(key)
                    If pressed Then m_pressed.Add(key) Else m_pressed.Remove(key)
                    CallByName(m_addIns(control.Key), onAction, CallType.Method, ribbonControl, pressed)
                Case Else
                    CallByName(m_addIns(control.Key), onAction, CallType.Method, ribbonControl)
            End Select
            Console.WriteLine("clicked ribbon " & ribbonControl.Id)
            Return True
        Next
        Dim bars As CommandBars = CallByName(window, "CommandBars", CallType.Get)
        For i As Integer = 1 To bars.Count
            ' "MENU > CONTROL" names a control inside a menu of the bars.
            Dim parts = name.Split(New String() {" > "}, 2, StringSplitOptions.None)
            Dim found = FindBarControl(bars.Item(i), parts(0))
            If parts.Length = 2 Then found = If(TypeOf found Is CommandBarPopup, FindBarControl(CType(found, CommandBarPopup).CommandBar, parts(1)), Nothing)
            If found IsNot Nothing Then
                If Not found.Visible OrElse Not found.Enabled Then Throw New InvalidOperationException(name & " is hidden or disabled")
                found.Execute()
                Console.WriteLine("clicked " & bars.Item(i).Name & " " & found.Caption & " (" & found.Id & ")")
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function FindBarControl(bar As CommandBar, name As String) As CommandBarControl
        For i As Integer = 1 To bar.Controls.Count
            Dim control = bar.Controls.Item(i)
            If SameName(control.Caption, name) OrElse SameName(control.TooltipText, name) Then Return control
            Dim popup = TryCast(control, CommandBarPopup)
            If popup IsNot Nothing Then
                Dim found = FindBarControl(popup.CommandBar, name)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function SameName(a As String, b As String) As Boolean
        Return a IsNot Nothing AndAlso String.Equals(a.Replace("&", ""), b.Replace("&", ""), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>send: sends the open mail.</summary>
    Private Sub SendItem()
        Dim mail = TryCast(OpenItemOrFail(), Outlook.MailItem)
        If mail Is Nothing Then Throw New InvalidOperationException("only a mail can be sent")
        mail.Send()
        If mail.Sent Then Console.WriteLine("sent to " & mail.To) Else Console.WriteLine("send cancelled")
    End Sub

    ''' <summary>close [save|discard]: closes the active program window, else the active inspector (discarding unless save is asked).</summary>
    Private Sub CloseItem(mode As String)
        Dim form = ActiveForm()
        If form IsNot Nothing Then
            form.Close()
            Console.WriteLine("closed " & form.Text)
            Return
        End If
        Dim inspector = m_app.ActiveInspector()
        If inspector Is Nothing Then Throw New InvalidOperationException("no item is open")
        inspector.Close(If(String.Equals(mode, "save", StringComparison.OrdinalIgnoreCase), Outlook.OlInspectorClose.olSave, Outlook.OlInspectorClose.olDiscard))
        Console.WriteLine("closed")
    End Sub

    ''' <summary>deliver FOLDER SUBJECT [| BODY [| FROM]]: a new mail arrives in the folder (from the account unless FROM is given).</summary>
    Private Sub Deliver(text As String)
        Dim rest As String = Nothing
        Dim folder = FindFolder(text, rest)
        Dim parts = rest.Split("|"c)
        Dim account = m_app.Session.Accounts.Item(1)
        Dim mail As New Outlook.MailItem()
        mail.Subject = parts(0).Trim()
        mail.Body = If(parts.Length > 1, parts(1).Trim().Replace("\n", vbCrLf), "")
        mail.BodyFormat = Outlook.OlBodyFormat.olFormatPlain
        mail.SenderEmailAddress = If(parts.Length > 2, parts(2).Trim(), account.SmtpAddress)
        mail.SenderName = If(parts.Length > 2, parts(2).Trim(), account.DisplayName)
        mail.To = account.SmtpAddress
        mail.MarkSent()
        mail.UnRead = True
        mail.Attach(m_app, folder)
        mail.Save()
        Console.WriteLine("delivered to " & folder.Name & ": " & mail.Subject)
    End Sub

    ''' <summary>folder NAME: the explorer shows the folder (FolderSwitch).</summary>
    Private Sub SwitchFolder(text As String)
        Dim rest As String = Nothing
        Dim folder = FindFolder(text, rest)
        Dim explorer = m_app.ActiveExplorer()
        If explorer Is Nothing Then Throw New InvalidOperationException("no explorer is open")
        explorer.CurrentFolder = folder
        CType(explorer, Outlook._Explorer).Activate()
        Console.WriteLine("explorer shows " & folder.FolderPath)
    End Sub

    ''' <summary>The folder whose name (or path) starts the text; the words after it come back in rest.</summary>
    Private Function FindFolder(text As String, ByRef rest As String) As Outlook.MAPIFolder
        Dim best As Outlook.MAPIFolder = Nothing
        Dim bestLength As Integer = -1
        For Each folder In AllFolders()
            For Each name As String In {folder.Name, folder.FolderPath}
                If name.Length > bestLength AndAlso text.StartsWith(name, StringComparison.OrdinalIgnoreCase) AndAlso (text.Length = name.Length OrElse text(name.Length) = " "c) Then
                    best = folder
                    bestLength = name.Length
                End If
            Next
        Next
        If best Is Nothing Then Throw New ArgumentException("no folder " & text)
        rest = text.Substring(bestLength).Trim()
        Return best
    End Function

    ''' <summary>show [FOLDER]: the folder, or the active window: its item or folder, its bars and its ribbon controls.</summary>
    Private Sub Show(text As String)
        If text <> "" Then
            Dim rest As String = Nothing
            ShowFolder(FindFolder(text, rest))
            Return
        End If
        Dim form = ActiveForm()
        If form IsNot Nothing Then
            ShowForm(form)
            Return
        End If
        Dim window = m_app.ActiveWindow()
        Console.WriteLine("window: " & CStr(CallByName(window, "Caption", CallType.Get)))
        Dim inspector = TryCast(window, Outlook._Inspector)
        If inspector IsNot Nothing Then
            ShowItem(inspector.CurrentItem)
        Else
            ShowFolder(CType(window, Outlook._Explorer).CurrentFolder)
        End If
        Dim bars As CommandBars = CallByName(window, "CommandBars", CallType.Get)
        For i As Integer = 1 To bars.Count
            Dim names As New List(Of String)
            For j As Integer = 1 To bars.Item(i).Controls.Count
                Dim control = bars.Item(i).Controls.Item(j)
                names.Add(control.Caption.Replace("&", "") & " (" & control.Id & ")")
            Next
            Console.WriteLine("bar " & bars.Item(i).Name & ": " & String.Join(", ", names))
        Next
        For Each control In RibbonControls(window)
            Dim element = control.Value
            Dim image = If(element.Attribute("getImage") IsNot Nothing, TryCast(Answer(control.Key, element, window, "image", Nothing), System.Drawing.Image), Nothing)
            Console.WriteLine("ribbon " & element.Name.LocalName & " " & CStr(element.Attribute("id")) &
                              ": label=""" & CStr(Answer(control.Key, element, window, "label", "")) & """" &
                              " visible=" & CStr(Answer(control.Key, element, window, "visible", True)) &
                              " enabled=" & CStr(Answer(control.Key, element, window, "enabled", True)) &
                              If(element.Attribute("getImage") IsNot Nothing, " image=" & If(image IsNot Nothing, image.Width & "x" & image.Height, "none"), "") &
                              If(element.Attribute("tag") IsNot Nothing, " tag=" & CStr(element.Attribute("tag")), "") &
                              If(element.Attribute("onAction") IsNot Nothing, " onAction=" & CStr(element.Attribute("onAction")), ""))
        Next
    End Sub

    Private Shared Sub ShowFolder(folder As Outlook.MAPIFolder)
        Console.WriteLine("folder " & folder.FolderPath & ": " & folder.Items.Count & " item(s)")
        For i As Integer = 1 To folder.Items.Count
            Dim item As Outlook.OutlookItem = folder.Items.Item(i)
            Dim mail = TryCast(item, Outlook.MailItem)
            Console.WriteLine("  " & i & ". " & item.MessageClass & " """ & item.Subject & """" &
                              If(mail IsNot Nothing, " from " & mail.SenderEmailAddress & " to " & mail.To, "") &
                              " " & item.ReceivedTime.ToString("yyyy-MM-dd HH:mm:ss"))
        Next
    End Sub

    Private Shared Sub ShowItem(item As Outlook.OutlookItem)
        Console.WriteLine("item: " & item.MessageClass & " (" & item.Class.ToString() & ")")
        Console.WriteLine("subject: " & item.Subject)
        Dim mail = TryCast(item, Outlook.MailItem)
        If mail IsNot Nothing Then Console.WriteLine("to: " & mail.To & If(mail.CC <> "", "; cc: " & mail.CC, ""))
        For i As Integer = 1 To item.Attachments.Count
            Console.WriteLine("attachment: " & item.Attachments.Item(i).DisplayName & " (" & item.Attachments.Item(i).Size & " bytes)")
        Next
        Console.WriteLine("format: " & item.BodyFormat.ToString() & "; importance: " & item.Importance.ToString())
        Select Case item.BodyFormat
            Case Outlook.OlBodyFormat.olFormatHTML : Console.WriteLine("html: " & item.HTMLBody)
            Case Outlook.OlBodyFormat.olFormatRichText : Console.WriteLine("rtf: " & item.RTFBody)
            Case Else : Console.WriteLine("text: " & item.Body)
        End Select
    End Sub

#End Region

#Region "The program's windows"

    ''' <summary>
    ''' The program's own window that is active, or Nothing when an Outlook window is: the last
    ''' modal dialog open, else the window shown last (or last clicked by name), unless an Outlook
    ''' window was activated after it.
    ''' </summary>
    Private Function ActiveForm() As Forms.Form
        Dim window = m_app.ActiveWindow()
        If window IsNot m_lastOutlookWindow Then
            m_lastOutlookWindow = window
            m_outlookOnTop = True
        End If
        m_forms.RemoveAll(Function(form) form.IsDisposed OrElse Not form.Visible)
        For Each form As Forms.Form In Forms.Application.OpenForms
            If form.Visible AndAlso Not m_forms.Contains(form) Then
                m_forms.Add(form)
                m_outlookOnTop = False
            End If
        Next
        Dim dialog = m_forms.LastOrDefault(Function(form) form.Modal)
        If dialog IsNot Nothing Then Return dialog
        If m_outlookOnTop Then Return Nothing
        Return m_forms.LastOrDefault()
    End Function

    ''' <summary>The form's controls that can be seen (and the pages of its tabs), children after their parent.</summary>
    Private Shared Iterator Function AllControls(parent As Forms.Control) As IEnumerable(Of Forms.Control)
        For Each control As Forms.Control In parent.Controls
            If Not control.Visible AndAlso Not TypeOf control Is Forms.TabPage Then Continue For
            Yield control
            If Not control.Visible OrElse TypeOf control Is Forms.DataGridView OrElse TypeOf control Is Forms.UpDownBase Then Continue For
            For Each child In AllControls(control)
                Yield child
            Next
        Next
    End Function

    ''' <summary>
    ''' Clicks a control of the form: by name, or a button, check box or tab by its text, or a
    ''' grid row by the text of one of its cells ("ROW > COLUMN" clicks the row's cell in that
    ''' column). The grid's current cell moves there first, as under the mouse.
    ''' </summary>
    Private Shared Function ClickControl(form As Forms.Form, name As String) As Boolean
        Dim parts = name.Split(New String() {" > "}, 2, StringSplitOptions.None)
        For Each control In AllControls(form)
            Dim grid = TryCast(control, Forms.DataGridView)
            If grid IsNot Nothing Then
                For Each row As Forms.DataGridViewRow In grid.Rows
                    Dim cell = row.Cells.Cast(Of Forms.DataGridViewCell)().FirstOrDefault(Function(c) c.Visible AndAlso SameName(TryCast(c.Value, String), parts(0)))
                    If cell Is Nothing Then Continue For
                    If parts.Length = 2 Then cell = row.Cells.Cast(Of Forms.DataGridViewCell)().First(Function(c) SameName(c.OwningColumn.HeaderText, parts(1)) OrElse SameName(c.OwningColumn.Name, parts(1)))
                    If Not grid.Enabled Then Throw New InvalidOperationException(grid.Name & " is disabled")
                    grid.CurrentCell = cell
                    RaiseClick(grid)
                    Console.WriteLine("clicked " & grid.Name & " row " & (row.Index + 1) & " " & cell.OwningColumn.HeaderText)
                    Return True
                Next
            End If
            If parts.Length = 2 OrElse Not (SameName(control.Name, name) OrElse ((TypeOf control Is Forms.ButtonBase OrElse TypeOf control Is Forms.TabPage) AndAlso SameName(control.Text, name))) Then Continue For
            Dim page = TryCast(control, Forms.TabPage)
            If page IsNot Nothing Then
                CType(page.Parent, Forms.TabControl).SelectedTab = page
            Else
                If Not control.Enabled Then Throw New InvalidOperationException(name & " is disabled")
                RaiseClick(control)
            End If
            Console.WriteLine("clicked " & If(control.Name <> "", control.Name, control.Text))
            Return True
        Next
        Return False
    End Function

    ''' <summary>A click as the mouse gives it: the control's OnClick (a check box turns, a button raises Click).</summary>
    Private Shared Sub RaiseClick(control As Forms.Control)
        GetType(Forms.Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>set NAME VALUE: a text box's text, or the list item with that text.</summary>
    Private Shared Function SetControl(form As Forms.Form, name As String, value As String) As Boolean
        Dim control = AllControls(form).FirstOrDefault(Function(c) SameName(c.Name, name))
        If control Is Nothing Then Return False
        If Not control.Enabled Then Throw New InvalidOperationException(name & " is disabled")
        Dim list = TryCast(control, Forms.ListControl)
        If TypeOf control Is Forms.NumericUpDown Then
            CType(control, Forms.NumericUpDown).Value = CDec(value)
        ElseIf list IsNot Nothing Then
            Dim index = If(TypeOf list Is Forms.ComboBox, CType(list, Forms.ComboBox).FindStringExact(value), CType(list, Forms.ListBox).FindStringExact(value))
            If index < 0 AndAlso (TypeOf list Is Forms.ListBox OrElse CType(list, Forms.ComboBox).DropDownStyle = Forms.ComboBoxStyle.DropDownList) Then Throw New ArgumentException("no item " & value & " in " & name)
            If index >= 0 Then list.SelectedIndex = index Else list.Text = value
        Else
            control.Text = value.Replace("\n", vbCrLf)
        End If
        Console.WriteLine(name & " set")
        Return True
    End Function

    ''' <summary>
    ''' press KEYS: a key stroke such as Ctrl+Alt+Q or F5 in the active program window. Its key
    ''' messages (modifiers down, the key down and up, modifiers up) go to the focused control
    ''' through the program's message filters, as the message loop hands them on; a message that
    ''' no filter takes is preprocessed by the control (dialog keys such as Escape).
    ''' </summary>
    Private Sub Press(keys As String)
        Dim form = ActiveForm()
        If form Is Nothing Then Throw New InvalidOperationException("no window of the program is active")
        Dim target As Forms.Control = If(form.ActiveControl, form)
        Dim names = keys.Split("+"c)
        Dim strokes As New List(Of Forms.Keys)
        For i As Integer = 0 To names.Length - 2
            Select Case names(i).Trim().ToLowerInvariant()
                Case "ctrl", "control" : strokes.Add(Forms.Keys.ControlKey)
                Case "alt" : strokes.Add(Forms.Keys.Menu)
                Case "shift" : strokes.Add(Forms.Keys.ShiftKey)
                Case Else : Throw New ArgumentException("unknown modifier " & names(i))
            End Select
        Next
        strokes.Add(CType([Enum].Parse(GetType(Forms.Keys), names(names.Length - 1).Trim(), True), Forms.Keys))
        Dim alt = strokes.Contains(Forms.Keys.Menu)
        Dim taken As Boolean = False
        For Each stroke In strokes
            taken = taken Or SendKey(target, stroke, If(alt, &H104, &H100), 1)
        Next
        For i As Integer = strokes.Count - 1 To 0 Step -1
            SendKey(target, strokes(i), If(alt AndAlso strokes(i) <> Forms.Keys.Menu, &H105, &H101), &HC0000001L)
        Next
        Console.WriteLine("pressed " & keys & " in " & form.Text & If(taken, " (taken by a message filter)", ""))
    End Sub

    Private Shared Function SendKey(target As Forms.Control, key As Forms.Keys, message As Integer, lParam As Long) As Boolean
        Dim m = Forms.Message.Create(target.Handle, message, New IntPtr(CInt(key)), New IntPtr(lParam))
        If Forms.Application.FilterMessage(m) Then Return True
        If message = &H100 Then target.PreProcessMessage(m)
        Return False
    End Function

    ''' <summary>show, when a program window is active: its caption and its controls with their state.</summary>
    Private Shared Sub ShowForm(form As Forms.Form)
        Console.WriteLine("form: " & form.Text & " (" & form.Name & If(form.Modal, ", modal", "") & ")")
        ' A message box draws its message; Mono's keeps it in this field.
        Dim message = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If message IsNot Nothing Then Console.WriteLine("  message: " & Quoted(CStr(message.GetValue(form))))
        For Each control In AllControls(form)
            Dim line = ControlLine(control)
            If line IsNot Nothing Then Console.WriteLine("  " & line & If(control.Enabled, "", " (disabled)"))
        Next
    End Sub

    Private Shared Function Quoted(text As String) As String
        Return """" & If(text, "").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n") & """"
    End Function

    Private Shared Function ControlLine(control As Forms.Control) As String
        Dim name = If(control.Name = "", "", control.Name & " ") & Quoted(control.Text)
        Select Case True
            Case TypeOf control Is Forms.CheckBox : Return "check " & name & If(CType(control, Forms.CheckBox).Checked, " checked", "")
            Case TypeOf control Is Forms.RadioButton : Return "option " & name & If(CType(control, Forms.RadioButton).Checked, " checked", "")
            Case TypeOf control Is Forms.ButtonBase : Return "button " & name
            Case TypeOf control Is Forms.TextBoxBase, TypeOf control Is Forms.UpDownBase : Return "text " & name
            Case TypeOf control Is Forms.Label : Return If(control.Text = "", Nothing, "label " & name)
            Case TypeOf control Is Forms.ComboBox
                Dim items = CType(control, Forms.ComboBox).Items.Cast(Of Object)().Select(Function(item) CType(control, Forms.ComboBox).GetItemText(item))
                Return "list " & name & " items: " & String.Join(" | ", items)
            Case TypeOf control Is Forms.ListBox
                Dim box = CType(control, Forms.ListBox)
                Return "list " & control.Name & " " & Quoted(box.Text) & " items: " & String.Join(" | ", box.Items.Cast(Of Object)().Select(Function(item) box.GetItemText(item)))
            Case TypeOf control Is Forms.TabControl
                Dim tabs = CType(control, Forms.TabControl)
                Return "tabs " & control.Name & ": " & String.Join(", ", tabs.TabPages.Cast(Of Forms.TabPage)().Select(Function(page) If(page Is tabs.SelectedTab, "[" & page.Text & "]", page.Text)))
            Case TypeOf control Is Forms.DataGridView
                Dim grid = CType(control, Forms.DataGridView)
                Dim columns = grid.Columns.Cast(Of Forms.DataGridViewColumn)().Where(Function(c) c.Visible AndAlso Not TypeOf c Is Forms.DataGridViewImageColumn).ToList()
                Dim lines As New List(Of String) From {"grid " & control.Name & ": " & String.Join(" | ", columns.Select(Function(c) c.HeaderText))}
                For Each row As Forms.DataGridViewRow In grid.Rows
                    lines.Add("    " & If(grid.CurrentCell IsNot Nothing AndAlso grid.CurrentCell.RowIndex = row.Index, "*", " ") & (row.Index + 1) & ". " & String.Join(" | ", columns.Select(Function(c) CellText(row.Cells(c.Index).Value))))
                Next
                Return String.Join(vbCrLf, lines)
        End Select
        Return Nothing
    End Function

    Private Shared Function CellText(value As Object) As String
        If TypeOf value Is Boolean Then Return If(CBool(value), "[x]", "[ ]")
        Return Convert.ToString(value)
    End Function

#End Region

End Class

''' <summary>The ribbon control handed to an add-in's callbacks; its Context is the window.</summary>
Friend Class RibbonControl
    Implements IRibbonControl

    Public Sub New(element As XElement, window As Object)
        Id = CStr(element.Attribute("id"))
        Tag = If(CStr(element.Attribute("tag")), "")
        Context = window
    End Sub

    Public ReadOnly Property Id As String Implements IRibbonControl.Id
    Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    Public ReadOnly Property Context As Object Implements IRibbonControl.Context
End Class

''' <summary>
''' The ribbon handed to an add-in's onLoad. The host asks the callbacks again each time it shows
''' or clicks a control, so an invalidation is only counted.
''' </summary>
Friend Class RibbonUI
    Implements IRibbonUI

    Public ReadOnly Property Invalidations As Integer

    Public Sub Invalidate() Implements IRibbonUI.Invalidate
        _Invalidations += 1
    End Sub

    Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
        _Invalidations += 1
    End Sub
End Class
