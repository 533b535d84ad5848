' Stand-in for Tutis.exe, the maker's separate updater and licence-check program that the engine
' starts from the add-in folder and talks to over XDMessaging. There is no update source and no
' licence server here: an update check always finds no update, and a security check, standing in
' for a licence server, always refuses.
'
' Channel TutisCommand (from the engine), the first character being the command:
'   "0"            ready again: answers "0<process id>" on OutlookCommand.
'   "1<versions>"  update check, quiet: no update is found.
'   "2<versions>"  update check with a visible answer: a message box telling that no update was
'                  found, with the versions the engine sent; then "7" (take focus back).
'                  <versions> is "Key=Value; ..." as the engine's FetchEngineVersion writes it.
'   "3<modules>"   security check: "RegistryName; Friendly Name; Version; ..." for each module.
'                  Each licensable module is refused with "6<RegistryName>" on OutlookCommand.
'                  The engine itself (BeldeVo) and the modules whose AddInId setting marks them
'                  as not licensable (40 and -1) are not licensable. As the engine's own check
'                  does, the AddInId is read under the settings title of the current profile,
'                  which the engine saves as ("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile").
'   "5"            exit.
' Channel OutlookCommand (to the engine): "0<process id>" once listening, and again after each
' check, so that the engine sends the next command it has queued.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports XDMessaging

Module Program
    ''' <summary>
    ''' Libraries are loaded from the program's own folder. The engine starts this program by a
    ''' path written with "\" (folder &amp; "\Tutis.exe"); under Mono the folder of such a path is
    ''' not taken to be the program's, so XDMessaging.dll would not be found beside it. Nothing of
    ''' XDMessaging is named in Main, so that it is loaded only once this is in place.
    ''' </summary>
    Public Sub Main()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveFromProgramFolder
        RunTutis()
    End Sub

    ' Compiled only when called, after the handler above is in place.
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub RunTutis()
        Tutis.Run()
    End Sub

    Private Function ResolveFromProgramFolder(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        Dim location As String = GetType(Program).Assembly.Location
        Dim folder As String = location.Substring(0, Math.Max(0, location.LastIndexOfAny({"/"c, "\"c})))
        Dim candidate As String = Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
        If File.Exists(candidate) Then
            Return Assembly.LoadFrom(candidate)
        End If
        Return Nothing
    End Function
End Module

Module Tutis
    Private Const m_commandReady As String = "0"
    Private Const m_commandCheckForUpdates As String = "1"
    Private Const m_commandCheckForUpdatesShowProgress As String = "2"
    Private Const m_commandCheckSecurity As String = "3"
    Private Const m_commandExit As String = "5"
    Private Const m_commandOutlookDisableOneModule As String = "6"
    Private Const m_commandOutlookTakeFocusBack As String = "7"
    Private Const m_channelTutis As String = "TutisCommand"
    Private Const m_channelOutlook As String = "OutlookCommand"
    Private Const m_section As String = "ElnetoSoftware"
    Private Const m_engineName As String = "BeldeVo"
    Private Const m_addInIdContactsSortOrder As Integer = 40
    Private Const m_addInIdInternal As Integer = -1

    Private m_listener As IXDListener
    Private m_broadcast As IXDBroadcaster

    Public Sub Run()
        ' Messages are handled on this thread, through its message loop.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim client As New XDMessagingClient
        m_listener = client.Listeners.GetListenerForMode(XDTransportMode.Compatibility)
        AddHandler m_listener.MessageReceived, AddressOf OnMessageReceived
        m_listener.RegisterChannel(m_channelTutis)
        m_broadcast = client.Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility)
        WriteToLog("Started")
        SendReady()
        Application.Run()
    End Sub

    Private Sub OnMessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs)
        Dim message As String = e.DataGram.Message
        WriteToLog("Received " & e.DataGram.Channel & ": " & message)
        If message = "" Then
            Exit Sub
        End If
        Dim command As String = message.Substring(0, 1)
        Dim param As String = message.Substring(1)
        Try
            Select Case command
                Case m_commandReady
                    SendReady()
                Case m_commandCheckForUpdates
                    CheckForUpdates(param, False)
                    SendReady()
                Case m_commandCheckForUpdatesShowProgress
                    CheckForUpdates(param, True)
                    SendReady()
                Case m_commandCheckSecurity
                    CheckSecurity(param)
                    SendReady()
                Case m_commandExit
                    ' Ends the process even from inside an open message box.
                    m_listener.Dispose()
                    WriteToLog("Exiting")
                    Environment.Exit(0)
                Case Else
                    WriteToLog("Unknown command: " & message)
            End Select
        Catch ex As Exception
            WriteToLog("Error occurred.  Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub SendReady()
        Send(m_commandReady & Process.GetCurrentProcess().Id.ToString())
    End Sub

    Private Sub Send(ByVal message As String)
        WriteToLog("Sending " & m_channelOutlook & ": " & message)
        m_broadcast.SendToChannel(m_channelOutlook, message)
    End Sub

    ''' <summary>
    ''' With no update source, the answer is always that no update was found.
    ''' </summary>
    Private Sub CheckForUpdates(ByVal versionInfo As String, ByVal showAnswer As Boolean)
        Dim details As Dictionary(Of String, String) = ReadVersionInfo(versionInfo)
        Dim installed As New List(Of String)
        Dim count As Integer
        If details.ContainsKey("AddInCount") Then
            Integer.TryParse(details("AddInCount"), count)
        End If
        For i As Integer = 1 To count
            Dim friendlyName As String = ""
            Dim version As String = ""
            details.TryGetValue("AddInFriendlyName" & i, friendlyName)
            details.TryGetValue("AddInVersion" & i, version)
            installed.Add(friendlyName & " " & version)
        Next
        WriteToLog("No update found for: " & String.Join(", ", installed))
        If showAnswer Then
            MessageBox.Show("No update was found." & vbCrLf & vbCrLf &
                            "Installed:" & vbCrLf & String.Join(vbCrLf, installed),
                            "Check For Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Send(m_commandOutlookTakeFocusBack)
        End If
    End Sub

    ''' <summary>
    ''' "Key=Value; Key=Value; ..." as pairs.
    ''' </summary>
    Private Function ReadVersionInfo(ByVal versionInfo As String) As Dictionary(Of String, String)
        Dim details As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each item As String In versionInfo.Split(New String() {"; "}, StringSplitOptions.RemoveEmptyEntries)
            Dim equals As Integer = item.IndexOf("="c)
            If equals > 0 Then
                details(item.Substring(0, equals).Trim()) = item.Substring(equals + 1).Trim()
            End If
        Next
        Return details
    End Function

    ''' <summary>
    ''' As a licence server's stand-in, refuses every licensable module it is asked about.
    ''' </summary>
    Private Sub CheckSecurity(ByVal moduleDetails As String)
        Dim values() As String = moduleDetails.Split(New String() {"; "}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To values.Length - 1 Step 3
            Dim name As String = values(i).Trim()
            If IsLicensable(name) Then
                WriteToLog("No licence for " & name)
                Send(m_commandOutlookDisableOneModule & name)
            End If
        Next
    End Sub

    Private Function IsLicensable(ByVal name As String) As Boolean
        If name = "" OrElse name = m_engineName Then
            Return False
        End If
        Dim appTitle As String = GetSetting(m_section, m_section, "CurrentProfile", m_section)
        Dim addInId As Integer
        Integer.TryParse(GetSetting(appTitle, name, "AddInId", "0"), addInId)
        Return addInId <> m_addInIdContactsSortOrder AndAlso addInId <> m_addInIdInternal
    End Function

    Private Sub WriteToLog(ByVal msg As String)
        Console.WriteLine("Tutis: " & msg)
    End Sub
End Module
