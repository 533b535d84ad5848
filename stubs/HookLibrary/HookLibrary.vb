' Stand-in for HookLibrary, the keyboard hook library the engine uses for module hotkeys.
' This hook is in-process: an IMessageFilter on the WinForms key messages of this program's own
' windows, not a system-wide hook. The modifiers of a stroke are those Control.ModifierKeys gives
' and those whose key-down message the hook saw without their key-up. Only the members that the engine and the modules call are here.
'
' The stroke text. When a key press matches a filter, the hook saves the pressed stroke with
' SaveSetting("ElnetoSoftware", "ElnetoSoftware", "KeyStroke", text) and then raises KeyPressed;
' the engine's handler reads the stroke back from there and turns it into a KeyStroke with
' ElnetoShared's YSUtil_ConvertToHotkey. The text is what KeyStroke.ToString gives:
'   the modifiers that are down, in the order Ctrl, Alt, Shift, then the key's name as
'   System.Windows.Forms.Keys names it, joined by "+".
'   Examples: "Ctrl+Alt+Q", "Shift+F7", "Ctrl+Alt+Shift+D1", "F5".
' HookLibrary.Keys.KeyStrokeText.Format writes that form and KeyStrokeText.Parse reads it.
Imports System.Windows.Forms

Namespace HookLibrary

    ''' <summary>
    ''' A key with the Ctrl, Alt and Shift modifiers that go with it.
    ''' </summary>
    Public Class KeyStroke
        Private m_keyCode As System.Windows.Forms.Keys
        Private m_ctrl As Boolean
        Private m_alt As Boolean
        Private m_shift As Boolean

        Public Property KeyCode As System.Windows.Forms.Keys
            Get
                Return m_keyCode
            End Get
            Set(value As System.Windows.Forms.Keys)
                m_keyCode = value
            End Set
        End Property

        Public Property Ctrl As Boolean
            Get
                Return m_ctrl
            End Get
            Set(value As Boolean)
                m_ctrl = value
            End Set
        End Property

        Public Property Alt As Boolean
            Get
                Return m_alt
            End Get
            Set(value As Boolean)
                m_alt = value
            End Set
        End Property

        Public Property Shift As Boolean
            Get
                Return m_shift
            End Get
            Set(value As Boolean)
                m_shift = value
            End Set
        End Property

        ''' <summary>
        ''' True when other is the same key with the same modifiers.
        ''' </summary>
        Public Function IsMatch(ByVal other As KeyStroke) As Boolean
            If other Is Nothing Then
                Return False
            End If
            Return m_keyCode = other.KeyCode AndAlso m_ctrl = other.Ctrl AndAlso
                m_alt = other.Alt AndAlso m_shift = other.Shift
        End Function

        ''' <summary>
        ''' The stroke text described at the top of this file, e.g. "Ctrl+Alt+Q".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return HookLibrary.Keys.KeyStrokeText.Format(Me)
        End Function
    End Class

    Public Class KeyboardHookEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Watches the key presses that reach this program's windows and raises KeyPressed for those
    ''' that match a filter. Install adds it to the application's message filters on the calling
    ''' thread's message loop; Uninstall removes it.
    ''' </summary>
    Public Class KeyboardHook
        Implements IMessageFilter
        Implements IDisposable

        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_SYSKEYDOWN As Integer = &H104
        Private Const WM_KEYUP As Integer = &H101
        Private Const WM_SYSKEYUP As Integer = &H105
        Private Const m_settingsApp As String = "ElnetoSoftware"
        Private Const m_settingsSection As String = "ElnetoSoftware"
        Private Const m_settingsKey As String = "KeyStroke"

        Private m_filters As New List(Of KeyStroke)
        Private m_installed As Boolean
        ''' <summary>The modifier keys whose key-down message came through and whose key-up has not yet.</summary>
        Private m_modifiersDown As System.Windows.Forms.Keys
        Private m_disposed As Boolean

        Public Event KeyPressed(ByVal sender As Object, ByVal e As KeyboardHookEventArgs)

        ''' <summary>
        ''' Adds a stroke to watch for.
        ''' </summary>
        Public Sub AddFilter(ByVal keyCode As System.Windows.Forms.Keys, ByVal ctrl As Boolean, ByVal alt As Boolean, ByVal shift As Boolean)
            Dim filter As New KeyStroke
            filter.KeyCode = keyCode
            filter.Ctrl = ctrl
            filter.Alt = alt
            filter.Shift = shift
            SyncLock m_filters
                m_filters.Add(filter)
            End SyncLock
        End Sub

        Public Sub Install()
            If m_disposed Then
                Throw New ObjectDisposedException("KeyboardHook")
            End If
            If Not m_installed Then
                Application.AddMessageFilter(Me)
                m_installed = True
            End If
        End Sub

        Public Sub Uninstall()
            If m_installed Then
                Application.RemoveMessageFilter(Me)
                m_installed = False
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Uninstall()
            SyncLock m_filters
                m_filters.Clear()
            End SyncLock
            m_disposed = True
        End Sub

        ''' <summary>
        ''' A key press that matches a filter is saved as the stroke text, KeyPressed is raised, and
        ''' the key goes no further.
        ''' </summary>
        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim key As System.Windows.Forms.Keys = CType(CInt(m.WParam.ToInt64() And &HFFFF), System.Windows.Forms.Keys)
            Dim modifier As System.Windows.Forms.Keys = ModifierOf(key)
            If m.Msg = WM_KEYUP OrElse m.Msg = WM_SYSKEYUP Then
                m_modifiersDown = m_modifiersDown And Not modifier
                Return False
            End If
            If m.Msg <> WM_KEYDOWN AndAlso m.Msg <> WM_SYSKEYDOWN Then
                Return False
            End If
            m_modifiersDown = m_modifiersDown Or modifier
            Dim pressed As New KeyStroke
            pressed.KeyCode = key
            Dim modifiers As System.Windows.Forms.Keys = Control.ModifierKeys Or m_modifiersDown
            pressed.Ctrl = (modifiers And System.Windows.Forms.Keys.Control) <> 0
            pressed.Alt = (modifiers And System.Windows.Forms.Keys.Alt) <> 0
            pressed.Shift = (modifiers And System.Windows.Forms.Keys.Shift) <> 0
            Dim matched As Boolean = False
            SyncLock m_filters
                For Each filter As KeyStroke In m_filters
                    If filter.IsMatch(pressed) Then
                        matched = True
                        Exit For
                    End If
                Next
            End SyncLock
            If Not matched Then
                Return False
            End If
            SaveSetting(m_settingsApp, m_settingsSection, m_settingsKey, pressed.ToString())
            RaiseEvent KeyPressed(Me, New KeyboardHookEventArgs)
            Return True
        End Function

        Private Shared Function ModifierOf(ByVal key As System.Windows.Forms.Keys) As System.Windows.Forms.Keys
            Select Case key
                Case System.Windows.Forms.Keys.ControlKey, System.Windows.Forms.Keys.LControlKey, System.Windows.Forms.Keys.RControlKey
                    Return System.Windows.Forms.Keys.Control
                Case System.Windows.Forms.Keys.Menu, System.Windows.Forms.Keys.LMenu, System.Windows.Forms.Keys.RMenu
                    Return System.Windows.Forms.Keys.Alt
                Case System.Windows.Forms.Keys.ShiftKey, System.Windows.Forms.Keys.LShiftKey, System.Windows.Forms.Keys.RShiftKey
                    Return System.Windows.Forms.Keys.Shift
            End Select
            Return System.Windows.Forms.Keys.None
        End Function
    End Class

End Namespace

Namespace HookLibrary.Keys

    ''' <summary>
    ''' Writes and reads the stroke text described at the top of this file.
    ''' </summary>
    Public NotInheritable Class KeyStrokeText
        Private Sub New()
        End Sub

        Public Shared Function Format(ByVal stroke As KeyStroke) As String
            Dim parts As New List(Of String)
            If stroke.Ctrl Then parts.Add("Ctrl")
            If stroke.Alt Then parts.Add("Alt")
            If stroke.Shift Then parts.Add("Shift")
            parts.Add(stroke.KeyCode.ToString())
            Return String.Join("+", parts)
        End Function

        ''' <summary>
        ''' Reads a stroke text; throws an ArgumentException when the key name is not a Keys name.
        ''' </summary>
        Public Shared Function Parse(ByVal text As String) As KeyStroke
            Dim stroke As New KeyStroke
            Dim parts() As String = text.Split("+"c)
            For i As Integer = 0 To parts.Length - 2
                Select Case parts(i).Trim().ToLowerInvariant()
                    Case "ctrl", "control"
                        stroke.Ctrl = True
                    Case "alt"
                        stroke.Alt = True
                    Case "shift"
                        stroke.Shift = True
                    Case Else
                        Throw New ArgumentException("Unknown modifier '" & parts(i) & "' in '" & text & "'.", "text")
                End Select
            Next
            stroke.KeyCode = CType([Enum].Parse(GetType(System.Windows.Forms.Keys), parts(parts.Length - 1).Trim(), True), System.Windows.Forms.Keys)
            Return stroke
        End Function
    End Class

End Namespace
