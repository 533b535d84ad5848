Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

' The engine's windows in runs of the host stand-in, opened from their buttons, with the test
' module (tests/TestModule) and its settings panel (tests/TestModuleProp) in the add-in folder.
' Tutis.exe is left out; the main window's first show runs the in-process licence check, which
' turns Random Quotes off.
Public Class WindowTests
    Private m_host As HostRun

    Private Function RunWithModule(script As String, ParamArray commands() As String) As String
        If m_host Is Nothing Then m_host = New HostRun()
        For Each pair In {({"TestModule", "TestModule.dll"}), ({"TestModuleProp", "TestModuleProp.dll"})}
            File.Copy(Path.Combine(AppContext.BaseDirectory, "..", pair(0), "bin", pair(1)), Path.Combine(m_host.AddInFolder, pair(1)))
        Next
        File.WriteAllText(Path.Combine(m_host.AddInFolder, "TestModule.txt"), script)
        Return m_host.Run(commands)
    End Function

    ' The text that the n-th "show" (from 1) printed.
    Private Shared Function Shown(output As String, n As Integer) As String
        Return Regex.Split(output, "^> show\r?$", RegexOptions.Multiline)(n).Split(New String() {vbLf & "> "}, StringSplitOptions.None)(0)
    End Function

    <Fact>
    Public Sub MainWindowSwitchesModulesAsksToSaveAndAboutSavesItsOptions()
        ' Test Module, shown last time, is the selected row when the licence check refuses Random Quotes.
        m_host = New HostRun()
        m_host.SaveSetting("ElnetoSoftware", "LastModuleDisplay", "TestModule")
        Dim output = RunWithModule("",
            "click Elneto Software Add-Ins", "show",
            "click Test Module > On/Off", "show", "click Test Module > On/Off", "show",
            "click Test Module", "set txtNote one", "click Random Quotes", "show", "click Cancel", "show",
            "click Random Quotes", "click No", "click Test Module", "show",
            "set txtNote two", "click Random Quotes", "click Yes",
            "click About...", "show", "click chkAutoUpdates", "set txtUpdateFrequencyInDays 30", "click OK",
            "click About...", "show", "close", "quit")
        ' The first show: both modules with their boxes, the licence check has turned Random Quotes' own row off.
        Assert.Contains("1. [ ] | Random Quotes", Shown(output, 1))
        Assert.Contains("2. [x] | Test Module", Shown(output, 1))
        ' Off and on through grid column 1.
        Assert.Contains("2. [ ] | Test Module", Shown(output, 2))
        Assert.Contains("Successfully disabled module TestModule", m_host.Log)
        Assert.Contains("2. [x] | Test Module", Shown(output, 3))
        Assert.Contains("YSEnableModule" & vbTab & "Loaded Test Module", m_host.Log)
        ' ModuleSaveCheck: Cancel keeps the edited panel, No drops the edit, Yes saves it.
        Assert.Contains("Do you want to save the changes?", Shown(output, 4))
        Assert.Contains("txtNote ""one""", Shown(output, 5))
        Assert.Contains("txtNote """"", Shown(output, 6))
        Assert.Matches("name=""Note""\s+type=""string"">two<", SettingsText())
        ' About: the versions of both modules; the update options are saved.
        Assert.Contains("Add-In: Test Module\nUser: Tester\nVersion: 1.2.3.4", Shown(output, 7))
        Assert.Contains("check chkAutoUpdates ""Auto check for updates every"" checked", Shown(output, 7))
        Assert.Contains("text txtUpdateFrequencyInDays ""30""", Shown(output, 8))
        Assert.DoesNotContain("every"" checked", Shown(output, 8))
    End Sub

    ' All settings the runs saved (Mono keeps them as values.xml files).
    Private Function SettingsText() As String
        Return String.Join(vbLf, Directory.GetFiles(Path.Combine(m_host.HomeFolder, ".mono"), "values.xml", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    <Fact>
    Public Sub PreferencesCheckTheIntervalAndFolderSaveAndSendToSupport()
        Dim folder = Path.Combine(Path.GetTempPath(), "beldevo-data-" & Guid.NewGuid().ToString("N"))
        Dim output = RunWithModule("",
            "click Elneto Software Add-Ins", "click Options...", "show",
            "set nudSharedMailboxInterval 5", "click OK", "show", "click No",
            "set nudSharedMailboxInterval 20", "set txtAppDataFolder " & folder, "set txtLogFilePathName " & folder & "/my.log", "click OK", "show", "click Cancel",
            "click OK", "click Yes",
            "click Options...", "show", "click Send To Support...", "show", "close",
            "click View Queue...", "show", "quit")
        ' The default theme is among those offered: the ones whose colors the engine knows.
        Assert.Contains("list cmbThemePicker ""ElnetoOffice2013Gray"" items: (No Theme) | ElnetoOffice2013Gray | Office2010Blue", Shown(output, 1))
        Assert.Contains("text nudSharedMailboxInterval ""10""", Shown(output, 1))
        Assert.Contains("should be at least 10 seconds", Shown(output, 2))
        Assert.Contains("cannot be found", Shown(output, 3))
        ' Yes creates the folder and OK saves the settings; Preferences shows them the next time.
        Assert.Contains("text nudSharedMailboxInterval ""20""", Shown(output, 4))
        Assert.Contains(folder, Shown(output, 4))
        Assert.True(Directory.Exists(folder))
        ' The log path typed with "/" is split into its folder and file name, and that file is the log from then on.
        Assert.Contains("text txtLogFilePathName """ & folder & "/my.log""", Shown(output, 4))
        ' Send to support: the machine information is logged, and a mail to support is displayed with the log.
        Assert.Contains("MachineInformation" & vbTab & "Account Name: ", File.ReadAllText(Path.Combine(folder, "my.log")))
        Assert.Contains("to: TechSupport@helpdesk.example", Shown(output, 5))
        Assert.Contains("attachment: my.log", Shown(output, 5))
        ' View queue.
        Assert.Contains("form: Engine Queue (frmQueue)", Shown(output, 6))
        Assert.Contains("tabs DockingTabQueue: [Queue], Queue History, Add-in Status", Shown(output, 6))
    End Sub

    <Fact>
    Public Sub QueueWindowShownAtStartFollowsTheQueue()
        ' The module subscribes the Inbox and holds the queue with Busy until its hotkey says Ready.
        m_host = New HostRun()
        m_host.SaveSetting("ElnetoSoftware", "ShowQueue", "True")
        Dim output = RunWithModule(
            "startup addhotkey Ctrl+Alt+Q" & vbLf & "explorer subscribe olFolderMappedEmailReceived|Inbox" & vbLf &
            "explorer message EngineQueue|TestModule;Status:Busy" & vbLf & "hotkey message EngineQueue|TestModule;Status:Ready" & vbLf &
            "itemevent queue Processing" & vbLf & "itemevent queue Done|Sent" & vbLf,
            "wait 1500", "click Add-in Status", "wait 700", "show", "deliver Inbox New one", "wait 3500",
            "click Queue", "wait 700", "show", "click Queue History", "wait 700", "show",
            "press Ctrl+Alt+Q", "wait 2000", "show", "close", "quit")
        Assert.Contains("TestModule | Busy | 1 | \\user@example.com\Inbox; ", Shown(output, 1))
        Assert.Matches("1\. TestModule \| [^|]+ \| Queued \| New one \| ", Shown(output, 2))
        ' The history tab, selected before the module goes on, is refreshed by the engine's move.
        Assert.DoesNotContain("New one", Shown(output, 3))
        Assert.Matches("1\. TestModule \| [^|]+ \| Sent \| New one \| ", Shown(output, 4))
        ' Closed by the user: not shown at the next start.
        Assert.Matches("name=""ShowQueue""\s+type=""string"">False<", SettingsText())
    End Sub

    <Fact>
    Public Sub ChooseHotkeyChecksAndAHotkeyReachesItsModule()
        Dim output = RunWithModule(
            "startup addhotkey Ctrl+Alt+Q" & vbLf & "hotkey hotkeylist" & vbLf &
            "hotkey removehotkey Ctrl+Alt+Q" & vbLf & "hotkey hotkeylist" & vbLf,
            "click Elneto Software Add-Ins", "click Test Module", "click cmdChooseHotkey", "show",
            "set cboHotkey Q", "click OK", "show", "click OK",
            "click chkCtrl", "click chkAlt", "click OK", "show", "click OK",
            "set cboHotkey F12", "click OK", "show", "click cmdChooseHotkey", "show", "click Cancel",
            "press Ctrl+Q", "press Ctrl+Alt+Q", "wait 600", "press Ctrl+Alt+Q", "quit")
        Assert.Contains("form: Choose Hotkey (frmChooseHotkey, modal)", Shown(output, 1))
        ' A bare letter, then a key already taken, are refused; F12 with Ctrl+Alt comes back to the panel.
        Assert.Contains("A letter alone cannot be a hotkey", Shown(output, 2))
        Assert.Contains("This hotkey is already in use", Shown(output, 3))
        Assert.Contains("label lblHotkey ""Ok Ctrl+Alt+F12""", Shown(output, 4))
        ' Opened again, the dialog shows that hotkey: its modifiers are ticked before its key is chosen.
        Assert.Contains("list cboHotkey ""F12""", Shown(output, 5))
        Assert.Contains("check chkCtrl ""Ctrl"" checked", Shown(output, 5))
        ' Only the registered stroke reaches the module, once; it removes its hotkey then.
        Assert.Contains("pressed Ctrl+Q in Elneto Software Add-Ins" & vbLf, output.Replace(vbCr, ""))
        Assert.Equal(1, Regex.Matches(m_host.Log, "TestModule\tYSHotkeyAction\tCtrl\+Alt\+Q").Count)
        Assert.Contains("hotkeylist -> 1", m_host.Log)
        Assert.Contains("removehotkey Ctrl+Alt+Q -> 0", m_host.Log)
        Assert.Contains("hotkeylist -> 0", m_host.Log)
    End Sub
End Class
