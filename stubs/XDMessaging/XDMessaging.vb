' Stand-in for the XDMessaging library (cross-process messages on named channels).
' Only the members that the engine and Tutis call are here. A message is a file in a channel's
' folder (see XDMessaging.Lite, XDFileTransport.vb); every listener
' that registered the channel, in this process or another, watches that folder and raises
' MessageReceived once for each message sent since its process started (so a program that is
' just starting still gets what was sent to it meanwhile).
Imports System.Threading

Namespace XDMessaging

    ''' <summary>
    ''' The ways a message can travel between processes. Each mode here uses the file transport.
    ''' </summary>
    Public Enum XDTransportMode
        Compatibility
    End Enum

    ''' <summary>
    ''' A message as received: the channel it was sent on and its text.
    ''' </summary>
    Public Class DataGram
        Private m_channel As String
        Private m_message As String

        Public Sub New(ByVal channel As String, ByVal message As String)
            m_channel = channel
            m_message = message
        End Sub

        Public ReadOnly Property Channel As String
            Get
                Return m_channel
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return m_message
            End Get
        End Property
    End Class

    Public Class XDMessageEventArgs
        Inherits EventArgs

        Private m_dataGram As DataGram

        Public Sub New(ByVal dataGram As DataGram)
            m_dataGram = dataGram
        End Sub

        Public ReadOnly Property DataGram As DataGram
            Get
                Return m_dataGram
            End Get
        End Property
    End Class

    Public Delegate Sub XDListenerEventHandler(ByVal sender As Object, ByVal e As XDMessageEventArgs)

    Public Interface IXDListener
        Inherits IDisposable

        ''' <summary>
        ''' Raised once for each message sent on a registered channel since this process started.
        ''' </summary>
        Event MessageReceived As XDListenerEventHandler

        Sub RegisterChannel(ByVal channelName As String)
    End Interface

    Public Interface IXDBroadcaster
        Sub SendToChannel(ByVal channelName As String, ByVal message As String)
    End Interface

    Public Class XDMessagingClient
        Private m_listeners As Listeners
        Private m_broadcasters As Broadcasters

        Public Sub New()
            m_listeners = New Listeners
            m_broadcasters = New Broadcasters
        End Sub

        Public ReadOnly Property Listeners As Listeners
            Get
                Return m_listeners
            End Get
        End Property

        Public ReadOnly Property Broadcasters As Broadcasters
            Get
                Return m_broadcasters
            End Get
        End Property
    End Class

    Public Class Listeners
        ''' <summary>
        ''' Messages are raised on the thread that calls this, when that thread runs a message loop
        ''' (WinForms); otherwise on a worker thread, one at a time.
        ''' </summary>
        Public Function GetListenerForMode(ByVal mode As XDTransportMode) As IXDListener
            Return New Lite.XDFileListener(SynchronizationContext.Current)
        End Function
    End Class

    Public Class Broadcasters
        Public Function GetBroadcasterForMode(ByVal mode As XDTransportMode) As IXDBroadcaster
            Return New Lite.XDFileBroadcaster
        End Function
    End Class

End Namespace
