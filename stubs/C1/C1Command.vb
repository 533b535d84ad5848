' Stand-in for ComponentOne's C1.Win.C1Command components (C1DockingTab, C1DockingTabPage,
' C1CommandHolder), as plain WinForms subclasses with only the members that the engine's forms use.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    ''' <summary>
    ''' A TabControl; SelectedIndexChanged is the TabControl's.
    ''' </summary>
    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        Public Property TabsSpacing As Integer
        Public Property TabTextAlignment As StringAlignment = StringAlignment.Center

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub
    End Class

    ''' <summary>
    ''' A TabPage; its CaptionText is shown as the tab's tooltip.
    ''' </summary>
    Public Class C1DockingTabPage
        Inherits TabPage

        Public Property CaptionText As String
            Get
                Return ToolTipText
            End Get
            Set(value As String)
                ToolTipText = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the commands of a form; the forms here give it only its owner.
    ''' </summary>
    Public Class C1CommandHolder
        Inherits Component
        Implements ISupportInitialize

        Public Property Owner As Form

        ' There is nothing to defer while the designer sets the holder up.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
