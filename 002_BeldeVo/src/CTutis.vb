Imports XDMessaging
Imports System.Runtime.InteropServices
Imports ElnetoShared
Imports ElnetoShared.CYSUtil


''' <summary>
''' This class provides a wrapper for running Tutis in a separate process
''' </summary>
Public Class CTutis
    ''' <summary>
    ''' Command codes are single characters: the first character of every message sent or received
    ''' on the channels below selects the action, and the rest of the message carries its
    ''' parameters.
    ''' </summary>
    Private Const m_commandReady As String = "0"
    Private Const m_commandCheckForUpdates As String = "1"
    Private Const m_commandCheckForUpdatesShowProgress As String = "2"
    Private Const m_commandCheckSecurity As String = "3"
    Private Const m_commandCheckForSecurityThenUpdates As String = "4"
    Private Const m_commandExit As String = "5"
    Private Const m_commandOutlookDisableOneModule As String = "6"
    Private Const m_commandOutlookTakeFocusBack As String = "7"
    Private Const m_commandOutlookSendMessageToModule As String = "8"
    Private Const m_commandOutlookSendEmail As String = "9"
    Private Const m_sectionTutis As String = "CTutis"

    ''' <summary>
    ''' Add-in IDs are read from each module's AddInId setting; InternalCheckForSecurity skips 40
    ''' and -1 and routes 32 to CheckDuplicateEliminators, which also writes 32 for both bundle
    ''' names.
    ''' </summary>
    Private Const m_addInIdContactsSortOrder As Integer = 40
    Private Const m_addInIdInternal As Integer = -1
    Private Const m_addInIdDuplicateEliminators As Integer = 32

    ''' <summary>
    ''' m_listener is declared WithEvents so OnMessageReceived stays attached to whichever listener
    ''' InitializeMode last assigned; m_broadcast sends all outgoing commands.
    ''' </summary>
    Private m_broadcast As IXDBroadcaster
    Private m_client As XDMessagingClient
    Private WithEvents m_listener As IXDListener
    Private m_uniqueInstanceName As String

    Private m_engine As ElnetoEngineInterface.ITutis
    ''' <summary>
    ''' Holds commands waiting for a Ready message; each Ready dequeues and broadcasts at most one,
    ''' so commands go out in the order they were queued.
    ''' </summary>
    Private m_queue As Queue

    Private Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Instantiates a copy of Tutis and a means of communicating with it
    ''' </summary>
    Public Sub New()
        On Error GoTo BarfGracefully

        ' The queue is created before the listener is set up, so a Ready message handled straight
        ' away finds it ready to dequeue from.
        m_queue = New Queue
        ' The same Compatibility transport mode is used for both listening and broadcasting.
        InitializeMode(XDTransportMode.Compatibility)

        Exit Sub
BarfGracefully:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description + "(" + CStr(Err.LastDllError) + ")", vbOK, "ElnetoSoftware.CTutis.New")
    End Sub

    Public Property Engine As ElnetoEngineInterface.ITutis
        Get
            Return m_engine
        End Get
        Set(value As ElnetoEngineInterface.ITutis)
            m_engine = value
        End Set
    End Property
    Private Sub InitializeMode(ByVal mode As XDTransportMode)
        On Error GoTo BarfGracefully

        ' This progress marker is the "line" shown in the error message; it tells how far setup
        ' got, not a source position.
        Dim line As Integer = 2

        m_uniqueInstanceName = My.Application.Info.ProductName
        line = 4
        ' An existing listener is disposed first, so re-initialising does not leave an old
        ' listener on the same channels; assigning the WithEvents field then moves the
        ' MessageReceived handler to the new one.
        If Not m_listener Is Nothing Then
            m_listener.Dispose()
            m_listener = Nothing
        End If
        line = 6
        m_client = New XDMessagingClient
        With m_client.Listeners
            m_listener = .GetListenerForMode(mode)
        End With

        line = 12
        ' Only messages on these two channels reach OnMessageReceived.
        m_listener.RegisterChannel("OutlookCommand")
        m_listener.RegisterChannel("BinaryChannel1")

        m_broadcast = m_client.Broadcasters.GetBroadcasterForMode(mode)

        Exit Sub
BarfGracefully:

        YSUtil_MsgBox("Error occurred at line " & line & ".  Reason: " + Err.Description, vbOK, "ElnetoSoftware.InitializeMode")

    End Sub

    Private Sub OnMessageReceived(sender As Object, e As XDMessageEventArgs) Handles m_listener.MessageReceived
        Dim Delimiter() As String = {"; "}

        On Error GoTo BarfGracefully

        ' Every datagram is logged before parsing, so even malformed or unknown commands leave a
        ' trace.
        WriteToLog("MessageReceived", e.DataGram.Channel + vbTab + e.DataGram.Message)

        Dim message As String = e.DataGram.Message
        ' Example: '8engine; TakeFocusBack' gives command '8' and param {'engine',
        ' 'TakeFocusBack'}. An empty message makes Substring throw and ends in the error box.
        ' Empty entries are removed, so a blank field shifts later fields left. Too few fields
        ' raise an index error that is handled the same way.
        Dim command As String = message.Substring(0, 1)
        Dim param() As String = message.Substring(1).Split(Delimiter, StringSplitOptions.RemoveEmptyEntries)

        Select Case command
            Case m_commandOutlookDisableOneModule
                WriteToLog("MessageReceived", "Disable " + param(0))
                m_engine.DisableOneModule(param(0))
                Exit Sub
            Case m_commandOutlookTakeFocusBack
                Dim destination As String = "engine"
                WriteToLog("MessageReceived", "TakeFocusBack ")
                m_engine.SendMessageToModule(destination, "TakeFocusBack")
                Exit Sub
            Case m_commandOutlookSendMessageToModule
                Dim destination As String = param(0)
                Dim msg As String = param(1)
                WriteToLog("MessageReceived", "SendMessageToModule: " + destination + " => '" + msg + "'")
                m_engine.SendMessageToModule(destination, msg)
                Exit Sub
            Case m_commandOutlookSendEmail
                ' CBool accepts 'True'/'False' text or a number; anything else throws, and the
                ' email is not sent.
                Dim showUI As Boolean = CBool(param(0))
                Dim emailAddrs As String = param(1)
                Dim emailSubject As String = param(2)
                Dim emailHTMLBody As String = param(3)
                WriteToLog("MessageReceived", "Send Email: " + emailAddrs)
                m_engine.SendEmail(emailAddrs, emailSubject, emailHTMLBody, showUI)
                Exit Sub
            Case m_commandReady
                ' The Ready message carries the Tutis window handle. It is stored under TutisHwnd,
                ' where StartTutis reset it to '0' before launching.
                Dim tutisHWND As String = param(0)
                Dim nextCommand As String
                WriteToLog("MessageReceived", "Ready: " + tutisHWND)
                SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "TutisHwnd", tutisHWND)

                ' Only one queued command is sent per Ready message; any others stay queued until
                ' the next Ready arrives.
                If (m_queue.Count > 0) Then
                    nextCommand = CType(m_queue.Dequeue, String)
                    WriteToLog("MessageReceived", "Dequeuing and sending command: " + nextCommand)

                    m_broadcast.SendToChannel("TutisCommand", nextCommand)
                End If
                Exit Sub
            Case Else
                WriteToLog("MessageReceived", "Unknown command")
                Exit Sub
        End Select

        Exit Sub
BarfGracefully:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, vbOK, "ElnetoSoftware.OnMessageReceived")

    End Sub

    ''' <summary>
    ''' Appends the engine version to code '1' and queues it. It then makes sure Tutis is running so
    ''' the command can be sent on the next Ready.
    ''' </summary>
    Public Function CheckForUpdates() As Boolean
        Dim command As String = m_commandCheckForUpdates
        Dim version As String = m_engine.FetchEngineVersion

        m_queue.Enqueue(command + version)

        StartTutis()
    End Function

    Public Function CheckForUpdatesShowProgress() As Boolean
        Dim command As String = m_commandCheckForUpdatesShowProgress
        Dim version As String = m_engine.FetchEngineVersion

        m_queue.Enqueue(command + version)

        StartTutis()
    End Function

    ''' <summary>
    ''' The module details for the named module follow code '3' in the queued message; the module
    ''' name is empty by default.
    ''' </summary>
    Public Function CheckForSecurity(Optional ByVal moduleName As String = "") As Boolean
        Dim command As String = m_commandCheckSecurity
        Dim moduleDetails As String = m_engine.FetchModuleDetails(moduleName)

        m_queue.Enqueue(command + moduleDetails)

        StartTutis()
    End Function

    ''' <summary>
    ''' Queues the security check ahead of the update check. The queue is first in, first out, so
    ''' they are sent in that order, one per Ready message.
    ''' </summary>
    Public Function CheckForSecurityThenUpdates() As Boolean
        CheckForSecurity()
        CheckForUpdates()
    End Function

    ''' <summary>
    ''' Sends the exit code only when a process named Tutis is found. Nothing is queued, so the
    ''' command goes out at once instead of waiting for Ready.
    ''' </summary>
    Public Function ForceExit() As Boolean
        Dim pl As New CProcessList

        If pl.IsProcessRunning("Tutis") Then
            WriteToLog("ForceExit", "Tutis was already running")
            m_broadcast.SendToChannel("TutisCommand", m_commandExit.ToString)
        End If
    End Function

    ''' <summary>
    ''' Sends the Ready code to a Tutis process that is already running, or else launches Tutis.exe
    ''' hidden from the application folder. A missing file only shows a message; the launch is still
    ''' attempted, and the exception it throws reaches the error box.
    ''' </summary>
    Private Function StartTutis() As Boolean
        On Error GoTo BarfGracefully

        Dim file As String
        file = My.Application.Info.DirectoryPath + "\Tutis.exe"

        WriteToLog("StartTutis", "File Location: " + file)
        If Not My.Computer.FileSystem.FileExists(file) Then
            YSUtil_MsgBox("Error occurred.  Could not find Tutis.exe in the installation package.")
        End If

        Dim pl As New CProcessList

        If pl.IsProcessRunning("Tutis") Then
            WriteToLog("StartTutis", "Tutis was already running")
            m_broadcast.SendToChannel("TutisCommand", m_commandReady.ToString)
        Else
            WriteToLog("StartTutis", "Starting Tutis")
            Dim hwnd As String
            ' TutisHwnd is reset before launch, so a handle from an earlier run is not kept; the
            ' Ready handler writes the new one.
            SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "TutisHwnd", "0")

            Dim p As Process = Nothing

            p = Process.Start(New ProcessStartInfo() With {
                                .Arguments = "",
                                .FileName = My.Application.Info.DirectoryPath + "\Tutis.exe",
                                .UseShellExecute = True,
                                .WorkingDirectory = My.Application.Info.DirectoryPath,
                                .WindowStyle = ProcessWindowStyle.Hidden
                              })

            ' With UseShellExecute, Process.Start can return Nothing when no new process is
            ' created; that case is only logged.
            If p Is Nothing Then
                WriteToLog("StartTutis", "Failed to start")
                Exit Function
            End If

            ' Only the Process object is released; the started program keeps running.
            p.Dispose()
            WriteToLog("StartTutis", "Tutis started normally")
        End If
        Exit Function
BarfGracefully:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, vbOK, "ElnetoSoftware.StartTutis")

    End Function

    ''' <summary>
    ''' Iterate through the installed modules to see if they can run or not
    ''' </summary>
    Public Function InternalCheckForSecurity() As Boolean
        Dim Delimiter() As String = {"; "}
        Dim line As Integer
        On Error GoTo BarfGracefully

        WriteToLog("ICFS", "Entering")

        ' The result stays False unless the loop finishes; any error leaves it False after the
        ' message box.
        InternalCheckForSecurity = False

        Dim names As String = m_engine.FetchModuleDetails
        Dim values() As String
        Dim name As String
        Dim fullName As String
        Dim i As Integer
        Dim v As String
        Dim addInId As Integer
        line = 10
        line = 12
        ' FetchModuleDetails returns '; '-separated triples of section name, friendly name and a
        ' third value. For example, 'Mod1; Module One; x' gives one pass with i = 0. A count that
        ' is not a multiple of three puts values(i + 1) or values(i + 2) out of range and ends in
        ' the error box.
        values = names.Split(Delimiter, StringSplitOptions.RemoveEmptyEntries)

        WriteToLog("ICFS", "Names: " + names)

        For i = 0 To values.Length - 1 Step 3
            name = values(i)
            ' BeldeVo itself is never checked or disabled.
            If Not (name = "BeldeVo") Then
                fullName = values(i + 1)
                v = values(i + 2)

                ' The add-in ID comes from the module's own registry section and defaults to 0.
                ' AllowedToRun returns True for 0, so such a module is left enabled.
                addInId = CInt(GetSetting(YSUtil_GetAppTitle(), name, "AddInId", "0"))

                If (addInId = m_addInIdContactsSortOrder) Or (addInId = m_addInIdInternal) Then
                    ' skip. (non-licensable component)
                ElseIf addInId = m_addInIdDuplicateEliminators Then
                    line = 14
                    CheckDuplicateEliminators(fullName, name)
                Else
                    line = 16
                    ' A module that may not run is disabled in the engine right away, before the
                    ' next triple is checked.
                    If Not AllowedToRun(fullName, name, addInId) Then
                        line = 18
                        m_engine.DisableOneModule(name)
                    End If
                End If
            End If
        Next

        InternalCheckForSecurity = True
        WriteToLog("ICFS", "Leaving")
        Exit Function
BarfGracefully:
        YSUtil_MsgBox("Error occurred at line " & line & ".  Reason: " + Err.Description, vbOK, "CTutis.CheckForTutis")

    End Function

    Private Function AllowedToRun(ByVal friendlyName As String, ByVal section As String, ByVal addInId As Integer) As Boolean
        Dim activation As ElnetoRegistration.CActivation
        On Error GoTo BarfGracefully

        ' Starts as True, so the early exits below leave the module allowed. So does any error
        ' caught before a later assignment.
        AllowedToRun = True
        Dim isInVolLicx As Boolean

        If section = "" Then
            WriteToLog("CheckSecurity", "Warning: No valid section name")
            Exit Function
        End If
        If addInId = 0 Then
            WriteToLog("CheckSecurity", "Warning: No valid addInId for " + section)
            Exit Function
        End If

        WriteToLog("CheckSecurity", "Checking " + section)
        ' The per-module setting under ElnetoSoftware defaults to True when absent. True sends the
        ' module through the volume-licence and security-form path; False sends it through the
        ' activation trial check.
        If CBool(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", section, CStr(True))) Then
            isInVolLicx = False
            ' A module named in the volume licence's add-in list is allowed without showing the
            ' security form.
            If (Global_Renamed.m_HasVolLicx) AndAlso (Global_Renamed.m_VolLicx.LicensedAddins IsNot Nothing) Then
                For i As Integer = 0 To Global_Renamed.m_VolLicx.LicensedAddins.Count - 1
                    If (section = Global_Renamed.m_VolLicx.LicensedAddins(i)) Then
                        isInVolLicx = True
                    End If
                Next
            End If

            If (isInVolLicx) Then
            Else
                ' frmSecurity.ModuleCanRun supplies the result and is given the broadcaster, the
                ' friendly name and the section.
                With New ElnetoRegistration.frmSecurity
                    .AddInId = addInId
                    AllowedToRun = .ModuleCanRun(m_broadcast, friendlyName, section)
                End With
            End If
        Else
            If addInId Then
                WriteToLog("CheckSecurity", "Checking TM for " + section)
                activation = New ElnetoRegistration.CActivation(section, addInId)

                ' no need to check for trial mode if the addin is included in a volume license
                If (Global_Renamed.m_HasVolLicx) AndAlso (Global_Renamed.m_VolLicx.LicensedAddins IsNot Nothing) Then
                    For i As Integer = 0 To Global_Renamed.m_VolLicx.LicensedAddins.Count - 1
                        If (section = Global_Renamed.m_VolLicx.LicensedAddins(i)) Then
                            activation.IsInTrialMode()
                        End If
                    Next
                End If

                ' Only an expired trial blocks the module. A trial with zero days left shows the
                ' trial form, which is handed the broadcaster and the activation object, and
                ' returns False. A trial with days left, or no trial, keeps True.
                If activation.IsInTrialMode() Then
                    If activation.DaysLeftInTrial() = 0 Then
                        With New ElnetoRegistration.frmTrialMode
                            .AddInId = addInId
                            .friendlyName = friendlyName
                            .AppTitle = YSUtil_GetAppTitle()
                            .Section = section
                            .Engine = m_broadcast
                            .Activation = activation
                            .Show()
                            .TopLevel = True
                            .BringToFront()
                            .Refresh()
                            .Activate()
                        End With
                        ' disable the module
                        AllowedToRun = False
                    End If
                End If
            Else
                WriteToLog("CheckSecurity", "Warning: Invalid addInId found")
                AllowedToRun = False
            End If
        End If

        activation = Nothing

        Exit Function
BarfGracefully:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, vbOK, "CTutis.AllowedToRun")

    End Function

    ''' <summary>
    ''' Check if there are any 'Duplicate*.lic' files.  For each file found, generate an
    ''' unique entry in the autoretire section of the registry.
    ''' </summary>
    Private Function CheckDuplicateEliminators(ByVal originalFriendlyName As String,
                                               ByVal section As String) As Boolean

        Dim line As Integer
        On Error GoTo BarfGracefully

        CheckDuplicateEliminators = False

        line = 4
        Dim fl As New CFileList
        ' The mask limits the scan to Duplicate*.lic files in the application folder; each file is
        ' read for the friendly name of one eliminator.
        fl.FileNameMask = "Duplicate*.lic"
        fl.FolderName = My.Application.Info.DirectoryPath
        line = 20

        Dim friendlyName As String
        Dim dupname As String
        Dim addInId As Integer

        WriteToLog("CheckDuplicateEliminators", "Looking for " + My.Application.Info.DirectoryPath + "\*.lic")
        WriteToLog("CheckDuplicateEliminators", "Found " & fl.FileCount & " candidates")

        For i As Integer = 0 To fl.FileCount - 1
            WriteToLog("CheckDuplicateEliminators", "Checking " + fl.FileName(i))

            line = 22
            ' Drops the four-character extension, e.g. 'DuplicateTasks.lic' becomes
            ' 'DuplicateTasks'. That name is used as the module's registry section and as its name
            ' in the disable command.
            dupname = fl.FileName(i).Substring(0, Len(fl.FileName(i)) - 4)
            line = 24
            ' ReadContents strips a single trailing CRLF, so the text can compare exactly with the
            ' names below.
            friendlyName = ReadContents(My.Application.Info.DirectoryPath + "\" + fl.FileName(i))
            line = 26
            ' Each known product name maps to its add-in ID. Both bundle names map to 32, the same
            ' ID that routed InternalCheckForSecurity here.
            If (friendlyName = "Duplicate Appointments Eliminator") Then
                addInId = 8
            ElseIf (friendlyName = "Duplicate Contacts Eliminator") Then
                addInId = 9
            ElseIf (friendlyName = "Duplicate Email Eliminator") Then
                addInId = 10
            ElseIf (friendlyName = "Duplicate Email Eliminator Across Folders") Then
                addInId = 11
            ElseIf (friendlyName = "Duplicate Journals Eliminator") Then
                addInId = 12
            ElseIf (friendlyName = "Duplicate Notes Eliminator") Then
                addInId = 13
            ElseIf (friendlyName = "Duplicate Posts Eliminator") Then
                addInId = 14
            ElseIf (friendlyName = "Duplicate Tasks Eliminator") Then
                addInId = 15
            ElseIf (friendlyName = "Duplicate Eliminator Bundle") Or
                   (friendlyName = "Eliminator Bundle") Then
                addInId = m_addInIdDuplicateEliminators     ' elimination bundle turns them all on/off as a group
            End If
            line = 28
            ' The ID is saved under the module's own section, where InternalCheckForSecurity reads
            ' AddInId on later runs.
            SaveSetting(YSUtil_GetAppTitle(), dupname, "AddInId", addInId.ToString)

            line = 30

            ' A blocked eliminator is disabled by broadcasting code '6', the same code as
            ' m_commandOutlookDisableOneModule, with its name on OutlookCommand, rather than
            ' through the engine directly.
            If Not AllowedToRun(friendlyName, dupname, addInId) Then
                m_broadcast.SendToChannel("OutlookCommand", "6" + dupname)
            End If
        Next

        Exit Function
BarfGracefully:
        YSUtil_MsgBox("Error occurred at line " + CStr(line) + ". Reason: " + Err.Description, vbOK, "ElnetoSoftware.CheckDuplicateEliminators")
    End Function

    ''' <summary>
    ''' Returns the whole file text less one trailing CRLF. For example, 'Eliminator Bundle'
    ''' followed by CRLF becomes 'Eliminator Bundle', while text ending in two CRLFs keeps one. On
    ''' error the result is Nothing after the message box.
    ''' </summary>
    Private Function ReadContents(ByRef filePath As String) As String
        Dim file As IO.StreamReader

        On Error GoTo BarfGracefully

        file = My.Computer.FileSystem.OpenTextFileReader(filePath)

        Dim s As String = file.ReadToEnd
        If s.EndsWith(vbCrLf) Then
            ReadContents = s.Substring(0, Len(s) - 2)
        Else
            ReadContents = s
        End If

        file.Close()
        file.Dispose()

        Exit Function
BarfGracefully:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, vbOK, "ElnetoSoftware.ReadContacts (" + filePath + ")")
    End Function

    ''' <summary>
    ''' Write a message to the Tutis log
    ''' </summary>
    Private Sub WriteToLog(ByVal title As String, ByVal msg As String)
        ' A new CLog is created for every call. All entries go to the CTutis section, and the
        ' title names the calling step.
        With New CLog
            .SaveMessage(m_sectionTutis, title, msg, False)
        End With
    End Sub


End Class
