Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit
Imports BeldeVo
Imports ElnetoInterfaceEngine.EventSelectors

' The engine's module API (IEngineAPI) with its caller, the test module (tests/TestModule), in a
' run of the host stand-in: TestModule.txt says which calls the module makes and when.
Public Class ModuleApiTests
    Private m_log As String

    Private Function RunWithModule(script As String, ParamArray commands() As String) As String
        Return RunWithModule(New HostRun(), script, commands)
    End Function

    Private Function RunWithModule(host As HostRun, script As String, ParamArray commands() As String) As String
        Dim moduleFolder As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "TestModule", "bin"))
        For Each name As String In {"TestModule.dll", "RibbonTestModule.xml", "RibbonExplorerTestModule.xml"}
            File.Copy(Path.Combine(moduleFolder, name), Path.Combine(host.AddInFolder, name))
        Next
        File.WriteAllText(Path.Combine(host.AddInFolder, "TestModule.txt"), script)
        Dim output As String = host.Run(commands)
        m_log = host.Log
        Return output
    End Function

    ' The test module logs an event's selector by its value.
    Private Shared Function Selector(value As EventSelectorType) As String
        Return CInt(value).ToString()
    End Function

    ' How many log lines of the test module have this title and message.
    Private Function Logged(title As String, msg As String) As Integer
        Return Regex.Matches(m_log, "\tTestModule\t" & Regex.Escape(title) & "\t" & Regex.Escape(msg) & "\r?\n").Count
    End Function

    <Fact>
    Public Sub ButtonsAndMenusReachTheModule()
        Dim output = RunWithModule(
            "explorer addbuttonexplorer 1|Test Explorer Button" & vbLf &
            "explorer overridebuttonexplorer 7|Reply to A&ll" & vbLf &
            "explorer overridebuttonexplorer 5|&Reply" & vbLf &
            "inspector addbuttoninspector 3|Test Inspector Button" & vbLf &
            "inspector addbuttoninspector 4|Second Inspector Button" & vbLf &
            "button3 removebuttoninspector Test Inspector Button" & vbLf &
            "button5 cancel" & vbLf & "menu5 removemenuexplorer &Reply" & vbLf,
            "deliver Inbox Mail one", "click Test Explorer Button", "click Reply", "show", "wait 300",
            "click Reply to All", "show", "wait 300", "click Actions > Reply", "show", "close", "click Actions > Reply", "close", "new mail",
            "wait 300", "click Test Inspector Button", "click Test Inspector Button", "quit")
        Assert.Equal(1, Logged("YSButtonAction", "button 1"))
        ' The module's ribbon button reaches its first entry; removed by its tooltip, that entry
        ' leaves the click to the next one.
        Assert.Equal(1, Logged("YSButtonAction", "button 3"))
        Assert.Equal(1, Logged("YSButtonAction", "button 4"))
        ' A click reaches each element whose tooltip starts the control's: Reply also gets the
        ' Reply to All click, and its CancelDefault stops both built-in actions.
        Assert.Equal(2, Logged("YSButtonAction", "button 5"))
        Assert.Equal(1, Logged("YSButtonAction", "button 7"))
        Assert.Equal(1, Logged("YSMenuAction", "menu 5"))
        Assert.Equal(2, Regex.Matches(output, "window: Inbox - Outlook").Count)
        Assert.Equal(1, Regex.Matches(output, "window: RE: Mail one - Message").Count)
    End Sub

    <Fact>
    Public Sub ItemSendReminderAndFolderSwitchReachTheSubscriber()
        ' Every subscription of the module is offered each event until one sets Cancel: the
        ' module subscribes three times and cancels, so it gets each event once, and the host gets
        ' Cancel back from ItemSend.
        Dim output = RunWithModule(
            "explorer subscribe olItemSend" & vbLf & "explorer subscribe ExpFolderSwitch" & vbLf &
            "explorer subscribe olItemReminder" & vbLf & "explorer subscribe olItemSend" & vbLf &
            "itemevent cancel" & vbLf & "explorer addbuttonexplorer 1|Test Explorer Button" & vbLf &
            "button1 unsubscribeall" & vbLf,
            "new mail", "set subject Hello", "set to someone@example.com", "send", "close",
            "new mail", "set subject Remind me", "set reminder 0", "close save", "wait 1500",
            "folder Sent Items", "click Test Explorer Button", "folder Inbox", "quit")
        Assert.Contains("send cancelled", output)
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.olItemSend) & " 'Hello'"))
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.olItemReminder) & " 'Remind me'"))
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.ExpFolderSwitch) & " 'Sent Items - Outlook'"))
        ' YSUnsubscribeFromAllItemEvents leaves the module none.
        Assert.Equal(0, Logged("YSItemEvent", Selector(EventSelectorType.ExpFolderSwitch) & " 'Inbox - Outlook'"))
    End Sub

    <Fact>
    Public Sub MessagesGetTheirAnswers()
        Dim output = RunWithModule(
            "explorer message engine|inCanRun" & vbLf & "explorer message engine|isInDemo" & vbLf &
            "explorer message engine|SendWithHighImportance" & vbLf & "explorer message TestModule|ping" & vbLf &
            "explorer message RandomQuotes|hello" & vbLf & "explorer message NoSuchModule|hi" & vbLf &
            "explorer olapp" & vbLf & "explorer disable RandomQuotes" & vbLf & "explorer enable RandomQuotes" & vbLf &
            "explorer message engine|ExitOutlook" & vbLf,
            "wait 1000", "show")
        Assert.Equal(1, Logged("message", "message engine|inCanRun -> yes"))
        Assert.Equal(1, Logged("message", "message engine|isInDemo -> no"))
        Assert.Equal(1, Logged("message", "message engine|SendWithHighImportance -> ok"))
        Assert.Equal(1, Logged("message", "message TestModule|ping -> TestModule got ping"))
        Assert.Equal(1, Logged("message", "message RandomQuotes|hello -> noerror"))
        Assert.Equal(1, Logged("message", "message NoSuchModule|hi -> error"))
        Assert.Equal(1, Logged("olapp", "olapp -> Inbox - Outlook"))
        Assert.Equal(1, Logged("disable", "disable RandomQuotes -> 0"))
        Assert.Contains("Successfully disabled module RandomQuotes", m_log)
        Assert.Equal(1, Logged("enable", "enable RandomQuotes -> 0"))
        Assert.Contains("YSEnableModule" & vbTab & "Loaded Random Quotes", m_log)
        ' ExitOutlook quits the host before its next command.
        Assert.DoesNotContain("> show", output)
    End Sub

    <Fact>
    Public Sub MailCallsWorkOnTheHostsFolders()
        Dim output = RunWithModule(
            "explorer addbuttonexplorer 1|Test Explorer Button" & vbLf & "button1 delete 6|mail ONE" & vbLf &
            "button1 message engine|SendWithHighImportance" & vbLf &
            "button1 sendemail a@example.com;b@example.com|Hello from the module|Body text" & vbLf &
            "button1 message engine|DeleteAfterSend" & vbLf & "button1 sendemail c@example.com|Gone|Body" & vbLf &
            "button1 sendreceive" & vbLf & "button1 version RandomQuotes" & vbLf,
            "deliver Inbox Mail one", "deliver Inbox Other", "deliver Outbox Waiting", "show Inbox",
            "click Test Explorer Button", "show Inbox", "show Sent Items", "open Sent Items 2", "show")
        Assert.Contains("Inbox: 1 item(s)", output)
        Assert.Contains("""Other""", output)
        Dim sent As String = output.Substring(output.IndexOf("> show Sent Items"))
        Assert.Contains("""Waiting""", sent)
        ' YSSendEmail sends through the Outbox, with high importance or deleted after sending
        ' when asked just before.
        Assert.Contains("""Hello from the module"" from user@example.com to a@example.com; b@example.com", sent)
        Assert.Contains("importance: olImportanceHigh", sent)
        Assert.DoesNotContain("""Gone""", sent)
        ' YSGetVersion with a name answers that module's block alone.
        Assert.Equal(1, Logged("version", "version RandomQuotes -> Add-In: Random Quotes/User: (Not Registered)/Version: 1.0.0.0//"))
    End Sub

    <Fact>
    Public Sub NewMailGoesThroughTheQueue()
        ' The module subscribes the Inbox (mapped) and the Contacts folder, holds the queue with
        ' Busy until its button says Ready, and moves each event on with Processing and Done.
        Dim host As New HostRun()
        host.SaveSetting("ElnetoSoftware", "SharedMailboxInterval", "1")
        Dim output = RunWithModule(host,
            "explorer subscribe olFolderMappedEmailReceived|Inbox" & vbLf &
            "explorer savefolder TestApp|TestSection|0|Contacts" & vbLf &
            "explorer subscribemultiple olFolderContactReceived|TestApp|TestSection" & vbLf &
            "explorer getfolder Contacts" & vbLf &
            "explorer addbuttonexplorer 1|Test Explorer Button" & vbLf &
            "explorer message EngineQueue|TestModule;Status:Busy" & vbLf &
            "button1 message EngineQueue|TestModule;Status:Ready" & vbLf &
            "itemevent queue Processing" & vbLf & "itemevent queue Done|Sent" & vbLf,
            "wait 1500", "deliver Inbox New one", "wait 3500", "click Test Explorer Button", "wait 2000",
            "deliver Contacts New contact", "wait 3500", "quit")
        Assert.Equal(1, Logged("getfolder", "getfolder Contacts -> \\user@example.com\Contacts"))
        Assert.Contains("Addin TestModule busy", m_log)
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.olFolderMappedEmailReceived) & " 'New one'"))
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.olFolderMappedEmailReceived) & " 'New contact'"))
        Assert.True(m_log.IndexOf("Processing one item from queue") < m_log.IndexOf(Selector(EventSelectorType.olFolderMappedEmailReceived) & " 'New one'"))
        ' The mapped folder's ItemAdd repeats the store's new-mail event, and the shared-mailbox
        ' poll finds the mail again: both are dropped.
        Assert.Contains("Duplicate event detected for 'New one'", m_log)
        Assert.Contains("Email has not been Queued: ; Subject: 'New one'", m_log)
    End Sub

    <Fact>
    Public Sub SharedMailboxPollTakesEachItemOfItsWindowOnTheChosenTime()
        ' With UseReceivedTime off the poll goes by the time an item was last changed: a mail
        ' received earlier and changed now is found, though a mail changed "later" comes first.
        Dim host As New HostRun()
        host.SaveSetting("ElnetoSoftware", "SharedMailboxInterval", "1")
        host.SaveSetting("ElnetoSoftware", "UseReceivedTime", "False")
        RunWithModule(host,
            "explorer subscribe olFolderMappedEmailReceived|Inbox" & vbLf &
            "itemevent queue Processing" & vbLf & "itemevent queue Done|Sent" & vbLf,
            "wait 1500", "deliver Inbox Future one", "deliver Inbox Old one",
            "open Inbox 1", "set LastModificationTime 2099-01-01", "close", "wait 4000",
            "open Inbox 2", "set subject Changed one", "close save", "wait 3500", "quit")
        Assert.Equal(1, Logged("YSItemEvent", Selector(EventSelectorType.olFolderMappedEmailReceived) & " 'Changed one'"))
    End Sub

End Class

' The rules under the module API that a run cannot reach alone.
Public Class ModuleApiRuleTests
    Public Class FakeItem
        Public Property EntryId As String
        Public Property Subject As String = "Fake"
    End Class

    ' ItemEvent passes on only an olItemAdd with an EntryID; it remembers that one to drop a
    ' repeat of it.
    <Fact>
    Public Sub ItemEventDropsChangesRemovesAndAddsWithoutEntryId()
        Dim engine As New Connect()
        Dim lastEntryId = GetType(Connect).GetField("m_lastOlItemEntryId", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        engine.ItemEvent(ElnetoInterfaceEngine.EventSelectors.EventSelectorType.olItemChange, New FakeItem With {.EntryId = "A"})
        engine.ItemEvent(ElnetoInterfaceEngine.EventSelectors.EventSelectorType.olItemRemove, New FakeItem With {.EntryId = "A"})
        engine.ItemEvent(ElnetoInterfaceEngine.EventSelectors.EventSelectorType.olItemAdd, New FakeItem With {.EntryId = ""})
        Assert.Null(lastEntryId.GetValue(engine))
        engine.ItemEvent(ElnetoInterfaceEngine.EventSelectors.EventSelectorType.olItemAdd, New FakeItem With {.EntryId = "A"})
        Assert.Equal("A", lastEntryId.GetValue(engine))
    End Sub

    ' A control's tag is "type;SS:n": ExtractTagType answers the type (Nothing without ";SS"),
    ' ExtractTagId the slot from the first "SS" on ("" without one).
    <Theory>
    <InlineData("Explorer Button;SS:12", "Explorer Button", "SS:12")>
    <InlineData("SS:3", Nothing, "SS:3")>
    <InlineData("Explorer Menu", Nothing, "")>
    <InlineData("ss;SS:4", "ss", "SS:4")>
    Public Sub TagsSplitIntoTypeAndSlot(tag As String, type As String, id As String)
        Dim supplement = GetType(Connect).Assembly.GetType("BeldeVo.Supplement")
        Assert.Equal(type, supplement.GetMethod("ExtractTagType").Invoke(Nothing, {tag}))
        Assert.Equal(id, supplement.GetMethod("ExtractTagId").Invoke(Nothing, {tag}))
    End Sub
End Class
