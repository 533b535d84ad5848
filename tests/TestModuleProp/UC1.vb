Imports ElnetoInterfaceEngine
Imports HookLibrary

''' <summary>
''' The test module's settings panel: its button asks the main window (the host the panel gets)
''' for a hotkey through ChooseHotkey and shows the answer and the hotkey; its note is a setting
''' that Apply saves.
''' </summary>
Public Class UC1
    Inherits System.Windows.Forms.UserControl
    Implements IModulePropAPI

    ''' <summary>
    ''' Late-bound and must provide OnStatusChange and ChooseHotkey. SetHost must come before any
    ''' edit or click.
    ''' </summary>
    Private m_host As Object
    ''' <summary>
    ''' Passed to the host's ChooseHotkey, and its value is shown in the label after the call.
    ''' </summary>
    Private m_hotkey As New KeyStroke
    Private WithEvents cmdChooseHotkey As New System.Windows.Forms.Button With {.Name = "cmdChooseHotkey", .Text = "Choose Hotkey...", .Width = 120}
    Private lblHotkey As New System.Windows.Forms.Label With {.Name = "lblHotkey", .Top = 30, .Width = 300}
    Private WithEvents txtNote As New System.Windows.Forms.TextBox With {.Name = "txtNote", .Top = 60, .Width = 300}
    Private m_dirty As Boolean
    ''' <summary>
    ''' True only while LoadValues sets the text, so the resulting TextChanged isn't taken as an
    ''' edit.
    ''' </summary>
    Private m_loading As Boolean

    Public Sub New()
        Controls.AddRange(New System.Windows.Forms.Control() {cmdChooseHotkey, lblHotkey, txtNote})
    End Sub

    Public Sub SetHost(ByVal host As Object) Implements IModulePropAPI.SetHost
        m_host = host
    End Sub

    ''' <summary>
    ''' Shadows lets the interface's Enabled map onto the control's own Enabled.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean Implements IModulePropAPI.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    Public ReadOnly Property Dirty() As Boolean Implements IModulePropAPI.Dirty
        Get
            Return m_dirty
        End Get
    End Property

    Public Sub LoadValues() Implements IModulePropAPI.LoadValues
        m_loading = True
        txtNote.Text = GetSetting("TestModule", "TestModule", "Note", "")
        m_loading = False
        ' Cleared after loading, so a panel just loaded is never dirty.
        m_dirty = False
    End Sub

    Public Sub Apply() Implements IModulePropAPI.Apply
        SaveSetting("TestModule", "TestModule", "Note", txtNote.Text)
        m_dirty = False
    End Sub

    Private Sub txtNote_TextChanged(sender As Object, e As EventArgs) Handles txtNote.TextChanged
        If m_loading Then Return
        ' Each user edit marks the panel dirty and tells the host, which can then offer Apply.
        m_dirty = True
        m_host.OnStatusChange()
    End Sub

    Public Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String Implements IModulePropAPI.SendPropMessage
        ' No messages are handled; every message gets an empty answer.
        Return ""
    End Function

    Private Sub cmdChooseHotkey_Click(sender As Object, e As EventArgs) Handles cmdChooseHotkey.Click
        Dim answer = m_host.ChooseHotkey("TestModule", m_hotkey)
        lblHotkey.Text = answer.ToString() & " " & m_hotkey.ToString()
    End Sub
End Class
