Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks
Imports Xunit
Imports XDMessaging
Imports ElnetoShared

' Tutis.exe and its commands, and the licence checks, each of which refuses.
Public Class TutisTests
    <Fact>
    Public Sub CommandsOnOutlookCommandFromAnotherProcessReachTheEngine()
        Dim host As New HostRun()
        Dim run As Task(Of String) = Task.Run(Function() host.Run("wait 8000", "show Sent Items", "quit"))
        WaitForLog(host, "Check For Security")
        SendToHost(host, "8RandomQuotes; hello", "9False; someone@example.com; From Tutis; Sent by Tutis", "7", "6RandomQuotes")
        Dim output As String = run.Result
        Dim log As String = host.Log
        Assert.Contains("YSSendMessageToModule" & vbTab & "moduleRegistryName: RandomQuotes; Message: hello", log)
        Assert.Contains("""From Tutis"" from user@example.com to someone@example.com", output)
        Assert.Contains("TakeFocusBack" & vbTab & "Placing focus back on Outlook", log)
        Assert.Contains("Successfully disabled module RandomQuotes", log)
    End Sub

    ' Tutis is started for the start's checks: its security check refuses the module, its update
    ' check, and About's Check now, find no update; at quit it is told to exit. (No wait before a
    ' command that opens a modal window: the host would then run no command inside it.)
    <Fact>
    Public Sub StartChecksSecurityThenUpdatesThroughTutis()
        Dim host As New HostRun(withTutis:=True)
        host.SaveSetting("ElnetoSoftware", "LastUpdateCheck", "Never")
        WaitUntilNoTutisRuns()
        Dim output As String = host.Run("click Elneto Software Add-Ins", "click About...", "click Check For Updates...", "click OK", "wait 4000", "quit")
        Assert.Contains("StartTutis" & vbTab & "Tutis started normally", host.Log)
        Assert.Contains("Tutis: No licence for RandomQuotes", output)
        Assert.Contains("Tutis: Received TutisCommand: 1WindowsVersion=", output)
        Assert.Contains("Tutis: Received TutisCommand: 2WindowsVersion=", output)
        Assert.Equal(2, Regex.Matches(output, "No update found for: BeldeVo [0-9.]+, Random Quotes [0-9.]+").Count)
        Assert.Contains("Tutis: Exiting", output)
    End Sub

    <Fact>
    Public Sub ModuleTurnedOnAgainIsCheckedByTutisAgain()
        Dim host As New HostRun(withTutis:=True)
        ' The last update check is older than the interval (90 days): the start checks again.
        host.SaveSetting("ElnetoSoftware", "LastUpdateCheck", CStr(Date.Today.AddDays(-100)))
        WaitUntilNoTutisRuns()
        Dim output As String = host.Run("wait 5000", "click Elneto Software Add-Ins", "click Random Quotes > On/Off", "wait 3000", "quit")
        Assert.Contains("No update found for: BeldeVo", output)
        Dim log As String = host.Log
        Dim enabled As Integer = log.IndexOf("YSEnableModule" & vbTab & "Loaded Random Quotes")
        Assert.InRange(log.IndexOf("Successfully disabled module RandomQuotes"), 0, enabled)
        Assert.Contains("Disable RandomQuotes", log.Substring(enabled))
    End Sub

    ' A volume licence file that can't be read: the engine doesn't start. Its message box holds
    ' the host, which the time limit ends.
    <Fact>
    Public Sub VolumeLicenceFileIsRefused()
        Dim host As New HostRun()
        System.IO.File.WriteAllText(Path.Combine(host.AddInFolder, "Company.licx"), "<licence/>")
        Dim output As String = host.Run("show", "click OK", "quit")
        Assert.Contains("message: ""Error occurred.  Reason: Volume Licenses Expired", output)
        Assert.Contains("Volume Licenses Expired", host.Log)
        Assert.DoesNotContain("Loaded Random Quotes", host.Log)
    End Sub

    ' The check runs at the first show of each start, also after the module was turned on again
    ' (the log is written anew at each start).
    <Fact>
    Public Sub InProcessCheckAtTheMainWindowsFirstShowRefuses()
        Dim host As New HostRun()
        host.Run("click Elneto Software Add-Ins", "wait 1000", "click Random Quotes > On/Off", "click OK", "quit")
        Assert.Contains("CheckSecurity" & vbTab & "Checking RandomQuotes", host.Log)
        Assert.Contains("YSEnableModule" & vbTab & "Loaded Random Quotes", host.Log)
        host.Run("click Elneto Software Add-Ins", "wait 1000", "quit")
        Dim log As String = host.Log
        Assert.Contains("CheckSecurity" & vbTab & "Checking RandomQuotes", log)
        Assert.Contains("Successfully disabled module RandomQuotes", log)
    End Sub

    ' Sends as another process of the host's user: the XDMessaging stand-in keeps its channels
    ' under that user's local application data folder.
    Private Shared Sub SendToHost(host As HostRun, ParamArray messages() As String)
        Dim saved As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(host.HomeFolder, ".local", "share"))
        Try
            Dim broadcaster As IXDBroadcaster = New XDMessagingClient().Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility)
            For Each message As String In messages
                broadcaster.SendToChannel("OutlookCommand", message)
            Next
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", saved)
        End Try
    End Sub

    Private Shared Sub WaitForLog(host As HostRun, text As String)
        Dim deadline As Date = Now.AddMinutes(1)
        Do Until Now > deadline
            Try
                If host.Log.Contains(text) Then Return
            Catch ex As IOException
            End Try
            Thread.Sleep(200)
        Loop
    End Sub

    ' The engine finds Tutis machine-wide: a Tutis of another run would stand in for this run's.
    Private Shared Sub WaitUntilNoTutisRuns()
        Dim deadline As Date = Now.AddMinutes(2)
        Do While New CProcessList().IsProcessRunning("Tutis") AndAlso Now < deadline
            Thread.Sleep(500)
        Loop
    End Sub
End Class
