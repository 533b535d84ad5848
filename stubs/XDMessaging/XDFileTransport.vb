' Stand-in for the XDMessaging library: its file transport, which carries messages between the
' processes of this machine.
' A channel is a folder under XDMessaging in this user's local application data folder (under
' Mono $XDG_DATA_HOME or ~/.local/share; the temp folder where there is none), so that, as with
' window messages, the processes of one user on this machine share the channels, and a run given
' its own HOME has its own. A message is one file in a channel's folder, named
' <UTC ticks>-<process id>-<sequence>.msg so that names sort in the order sent, holding the channel
' name, a line feed and the message text (UTF-8). A file is written under another name and then
' renamed, so a listener never reads half a message. Files older than two minutes are removed by
' the next sender on that channel.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports XDMessaging

Namespace XDMessaging.Lite

    Friend NotInheritable Class XDFileChannels
        Public Const MessageExtension As String = ".msg"
        Public Shared ReadOnly MaxAge As TimeSpan = TimeSpan.FromMinutes(2)

        Private Sub New()
        End Sub

        Public Shared Function RootFolder() As String
            Dim userFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            If userFolder = "" Then
                userFolder = Path.GetTempPath()
            End If
            Return Path.Combine(userFolder, "XDMessaging")
        End Function

        ''' <summary>
        ''' The folder of a channel. Channel names are matched without regard to case.
        ''' </summary>
        Public Shared Function ChannelFolder(ByVal channelName As String) As String
            Dim folderName As New StringBuilder
            For Each c As Char In channelName.ToLowerInvariant()
                If Char.IsLetterOrDigit(c) OrElse c = "-"c OrElse c = "."c Then
                    folderName.Append(c)
                Else
                    folderName.Append("_"c)
                End If
            Next
            Return Path.Combine(RootFolder(), folderName.ToString())
        End Function

        ''' <summary>
        ''' The time a message was sent, read from its file name; -1 for a name of another form.
        ''' </summary>
        Public Shared Function SentTicks(ByVal fileName As String) As Long
            Dim dash As Integer = fileName.IndexOf("-"c)
            Dim ticks As Long
            If dash > 0 AndAlso Long.TryParse(fileName.Substring(0, dash), ticks) Then
                Return ticks
            End If
            Return -1
        End Function
    End Class

    ''' <summary>
    ''' Sends a message by writing it into the channel's folder.
    ''' </summary>
    Public Class XDFileBroadcaster
        Implements IXDBroadcaster

        Private Shared m_sequence As Integer

        Public Sub SendToChannel(ByVal channelName As String, ByVal message As String) Implements IXDBroadcaster.SendToChannel
            If String.IsNullOrEmpty(channelName) Then
                Throw New ArgumentException("A channel name is required.", "channelName")
            End If
            Dim folder As String = XDFileChannels.ChannelFolder(channelName)
            Directory.CreateDirectory(folder)
            Dim sequence As Integer = Interlocked.Increment(m_sequence)
            Dim name As String = DateTime.UtcNow.Ticks.ToString("D19") & "-" &
                Process.GetCurrentProcess().Id.ToString() & "-" & sequence.ToString("D8")
            Dim tempPath As String = Path.Combine(folder, name & ".tmp")
            File.WriteAllText(tempPath, channelName & vbLf & If(message, ""), New UTF8Encoding(False))
            File.Move(tempPath, Path.Combine(folder, name & XDFileChannels.MessageExtension))
            RemoveOldMessages(folder)
        End Sub

        Private Shared Sub RemoveOldMessages(ByVal folder As String)
            Dim oldest As Long = DateTime.UtcNow.Subtract(XDFileChannels.MaxAge).Ticks
            For Each filePath As String In Directory.GetFiles(folder)
                Dim ticks As Long = XDFileChannels.SentTicks(Path.GetFileName(filePath))
                If ticks >= 0 AndAlso ticks < oldest Then
                    Try
                        File.Delete(filePath)
                    Catch ex As IOException
                        ' Another process removed or holds it; the next sender tries again.
                    Catch ex As UnauthorizedAccessException
                    End Try
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Watches the folders of its channels (a FileSystemWatcher, and a scan every half second for
    ''' what the watcher misses) and raises MessageReceived once for each new message, in the
    ''' order sent.
    ''' </summary>
    Public Class XDFileListener
        Implements IXDListener

        Private Class ChannelWatch
            Public Folder As String
            Public RegisteredTicks As Long
            Public Watcher As FileSystemWatcher
            Public Seen As New HashSet(Of String)(StringComparer.Ordinal)
        End Class

        Private Const m_scanInterval As Integer = 500

        Private ReadOnly m_lock As New Object
        Private ReadOnly m_channels As New Dictionary(Of String, ChannelWatch)(StringComparer.Ordinal)
        Private ReadOnly m_context As SynchronizationContext
        Private m_timer As Timer
        Private m_disposed As Boolean

        Public Event MessageReceived As XDListenerEventHandler Implements IXDListener.MessageReceived

        ''' <summary>
        ''' With a context (a WinForms thread), messages are raised through it; without, on the
        ''' scanning thread.
        ''' </summary>
        Public Sub New(ByVal context As SynchronizationContext)
            If context IsNot Nothing AndAlso context.GetType() IsNot GetType(SynchronizationContext) Then
                m_context = context
            End If
            m_timer = New Timer(AddressOf OnTimer, Nothing, m_scanInterval, m_scanInterval)
        End Sub

        Public Sub RegisterChannel(ByVal channelName As String) Implements IXDListener.RegisterChannel
            If String.IsNullOrEmpty(channelName) Then
                Throw New ArgumentException("A channel name is required.", "channelName")
            End If
            SyncLock m_lock
                If m_disposed Then
                    Throw New ObjectDisposedException("XDFileListener")
                End If
                Dim folder As String = XDFileChannels.ChannelFolder(channelName)
                If m_channels.ContainsKey(folder) Then
                    Exit Sub
                End If
                Directory.CreateDirectory(folder)
                Dim watch As New ChannelWatch
                watch.Folder = folder
                watch.RegisteredTicks = Process.GetCurrentProcess().StartTime.ToUniversalTime().Ticks
                Try
                    watch.Watcher = New FileSystemWatcher(folder, "*" & XDFileChannels.MessageExtension)
                    AddHandler watch.Watcher.Created, AddressOf OnFolderChanged
                    AddHandler watch.Watcher.Renamed, AddressOf OnFolderChanged
                    watch.Watcher.EnableRaisingEvents = True
                Catch ex As Exception
                    ' Without a watcher the timer's scan still finds each message.
                    watch.Watcher = Nothing
                End Try
                m_channels.Add(folder, watch)
            End SyncLock
        End Sub

        Private Sub OnFolderChanged(ByVal sender As Object, ByVal e As FileSystemEventArgs)
            ScanAll()
        End Sub

        Private Sub OnTimer(ByVal state As Object)
            ScanAll()
        End Sub

        Private Sub ScanAll()
            Dim found As New List(Of DataGram)
            SyncLock m_lock
                If m_disposed Then
                    Exit Sub
                End If
                For Each watch As ChannelWatch In m_channels.Values
                    ScanChannel(watch, found)
                Next
                ' Raised inside the lock when there is no context, so that messages come one at a
                ' time and in order.
                For Each dataGram As DataGram In found
                    If m_context Is Nothing Then
                        RaiseEvent MessageReceived(Me, New XDMessageEventArgs(dataGram))
                    Else
                        Try
                            m_context.Post(AddressOf RaiseOnContext, dataGram)
                        Catch ex As InvalidOperationException
                            ' The thread that listens has no message loop any more: nobody is
                            ' left to receive the message.
                        End Try
                    End If
                Next
            End SyncLock
        End Sub

        Private Sub RaiseOnContext(ByVal state As Object)
            If m_disposed Then
                Exit Sub
            End If
            RaiseEvent MessageReceived(Me, New XDMessageEventArgs(CType(state, DataGram)))
        End Sub

        Private Shared Sub ScanChannel(ByVal watch As ChannelWatch, ByVal found As List(Of DataGram))
            Dim names As New List(Of String)
            Try
                For Each filePath As String In Directory.GetFiles(watch.Folder, "*" & XDFileChannels.MessageExtension)
                    names.Add(Path.GetFileName(filePath))
                Next
            Catch ex As DirectoryNotFoundException
                Directory.CreateDirectory(watch.Folder)
            End Try
            names.Sort(StringComparer.Ordinal)
            For Each name As String In names
                If watch.Seen.Contains(name) Then
                    Continue For
                End If
                If XDFileChannels.SentTicks(name) < watch.RegisteredTicks Then
                    Continue For
                End If
                Dim content As String
                Try
                    content = File.ReadAllText(Path.Combine(watch.Folder, name), Encoding.UTF8)
                Catch ex As FileNotFoundException
                    Continue For
                Catch ex As IOException
                    ' Read again on the next scan.
                    Continue For
                End Try
                watch.Seen.Add(name)
                Dim lineEnd As Integer = content.IndexOf(vbLf, StringComparison.Ordinal)
                If lineEnd >= 0 Then
                    found.Add(New DataGram(content.Substring(0, lineEnd), content.Substring(lineEnd + 1)))
                End If
            Next
            ' Names removed from the folder are no longer remembered.
            watch.Seen.IntersectWith(names)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock m_lock
                If m_disposed Then
                    Exit Sub
                End If
                m_disposed = True
                m_timer.Dispose()
                m_timer = Nothing
                For Each watch As ChannelWatch In m_channels.Values
                    If watch.Watcher IsNot Nothing Then
                        watch.Watcher.EnableRaisingEvents = False
                        watch.Watcher.Dispose()
                    End If
                Next
                m_channels.Clear()
            End SyncLock
        End Sub
    End Class

End Namespace
