' Licence stand-in for the maker's licence library (ElnetoRegistration): a plain window telling
' that the module's trial has ended.
Namespace ElnetoRegistration

    Public Class frmTrialMode
        Inherits System.Windows.Forms.Form

        Private m_addInId As Integer
        Private m_friendlyName As String
        Private m_appTitle As String
        Private m_section As String
        Private m_engine As Object
        Private m_activation As CActivation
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
            Get
                Return m_addInId
            End Get
            Set(value As Integer)
                m_addInId = value
            End Set
        End Property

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
            Get
                Return m_appTitle
            End Get
            Set(value As String)
                m_appTitle = value
            End Set
        End Property

        Public Property Section As String
            Get
                Return m_section
            End Get
            Set(value As String)
                m_section = value
            End Set
        End Property

        Public Property Engine As Object
            Get
                Return m_engine
            End Get
            Set(value As Object)
                m_engine = value
            End Set
        End Property

        Public Property Activation As CActivation
            Get
                Return m_activation
            End Get
            Set(value As CActivation)
                m_activation = value
            End Set
        End Property

    End Class

End Namespace
