Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit
Imports BeldeVo

' The engine's module API (IEngineAPI) with its caller, the test module (tests/TestModule), in a
' run of the host stand-in: TestModule.txt says which calls the module makes and when.
Public Class ModuleApiTests
    Private m_log As String

    Private Function RunWithModule(script As String, ParamArray commands() As String) As String
        Dim host As New HostRun()
        Dim moduleFolder As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "TestModule", "bin"))
        For Each name As String In {"TestModule.dll", "RibbonTestModule.xml", "RibbonExplorerTestModule.xml"}
            File.Copy(Path.Combine(moduleFolder, name), Path.Combine(host.AddInFolder, name))
        Next
        File.WriteAllText(Path.Combine(host.AddInFolder, "TestModule.txt"), script)
        Dim output As String = host.Run(commands)
        m_log = File.ReadAllText(Path.Combine(host.HomeFolder, ".config", "ElnetoSoftware", "ElnetoSoftwareLog.txt"))
        Return output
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
            "button5 cancel" & vbLf,
            "deliver Inbox Mail one", "click Test Explorer Button", "click Reply", "show", "wait 300",
            "click Reply to All", "show", "wait 300", "click Actions > Reply", "show", "close", "new mail",
            "wait 300", "click Test Inspector Button", "quit")
        Assert.Equal(1, Logged("YSButtonAction", "button 1"))
        Assert.Equal(1, Logged("YSButtonAction", "button 3"))
        ' A click reaches each element whose tooltip starts the control's: Reply also gets the
        ' Reply to All click, and its CancelDefault stops both built-in actions.
        Assert.Equal(2, Logged("YSButtonAction", "button 5"))
        Assert.Equal(1, Logged("YSButtonAction", "button 7"))
        Assert.Equal(1, Logged("YSMenuAction", "menu 5"))
        Assert.Equal(2, Regex.Matches(output, "window: Inbox - Outlook").Count)
        Assert.Equal(1, Regex.Matches(output, "window: RE: Mail one - Message").Count)
    End Sub

End Class
