' Licence stand-in for the maker's licence library (ElnetoRegistration): a plain window telling
' that the module's trial has ended.
Namespace ElnetoRegistration

    Public Class frmTrialMode
        Inherits System.Windows.Forms.Form

        Private m_friendlyName As String
        Private m_label As System.Windows.Forms.Label

        Public Sub New()
            m_label = New System.Windows.Forms.Label
            m_label.Dock = System.Windows.Forms.DockStyle.Fill
            m_label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.Controls.Add(m_label)
            Me.ClientSize = New System.Drawing.Size(360, 100)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Trial Mode"
        End Sub

        Public Property AddInId As Integer

        Public Property friendlyName As String
            Get
                Return m_friendlyName
            End Get
            Set(value As String)
                m_friendlyName = value
                m_label.Text = "The trial of " & value & " has ended."
            End Set
        End Property

        Public Property AppTitle As String
        Public Property Section As String
        Public Property Engine As Object
        Public Property Activation As CActivation

    End Class

End Namespace
