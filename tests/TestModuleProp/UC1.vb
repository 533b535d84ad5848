Imports ElnetoInterfaceEngine
Imports HookLibrary

''' <summary>
''' The test module's settings panel: its button asks the main window (the host the panel gets)
''' for a hotkey through ChooseHotkey and shows the answer and the hotkey.
''' </summary>
Public Class UC1
    Inherits System.Windows.Forms.UserControl
    Implements IModulePropAPI

    Private m_host As Object
    Private m_hotkey As New KeyStroke
    Private WithEvents cmdChooseHotkey As New System.Windows.Forms.Button With {.Name = "cmdChooseHotkey", .Text = "Choose Hotkey...", .Width = 120}
    Private lblHotkey As New System.Windows.Forms.Label With {.Name = "lblHotkey", .Top = 30, .Width = 300}

    Public Sub New()
        Controls.AddRange(New System.Windows.Forms.Control() {cmdChooseHotkey, lblHotkey})
    End Sub

    Public Sub SetHost(ByVal host As Object) Implements IModulePropAPI.SetHost
        m_host = host
    End Sub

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
            Return False
        End Get
    End Property

    Public Sub LoadValues() Implements IModulePropAPI.LoadValues
    End Sub

    Public Sub Apply() Implements IModulePropAPI.Apply
    End Sub

    Public Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String Implements IModulePropAPI.SendPropMessage
        Return ""
    End Function

    Private Sub cmdChooseHotkey_Click(sender As Object, e As EventArgs) Handles cmdChooseHotkey.Click
        Dim answer = m_host.ChooseHotkey("TestModule", m_hotkey)
        lblHotkey.Text = answer.ToString() & " " & m_hotkey.ToString()
    End Sub
End Class
